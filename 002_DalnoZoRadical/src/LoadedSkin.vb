' A mesh that also records the skeleton named in the skin chunk. The skeleton is looked up across
' all loaded files, and if none matches, the lookup throws out of the constructor.
Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedSkin
        Inherits LoadedMesh

        ' object fields
        Public Skeleton As LoadedSkeleton

        ' object subs
        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal SkinChunk As P3D.SkinChunk)
            MyBase.New(LoadedFile, Parent, SkinChunk)
            Skeleton = LoadedFile.Pure3DControl.GetLoadedSkeleton(SkinChunk.SkeletonName)
        End Sub

    End Class
End Class
End Namespace
