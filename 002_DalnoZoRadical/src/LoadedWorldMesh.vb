' A world object drawn as one composite drawable read from the chunk's composite child. The
' composite's parts must name drawables that are already loaded, and LoadChunk arranges this by
' loading the other children first.
Imports Microsoft.DirectX

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedWorldMesh
        Inherits LoadedWorld

        ' object fields
        Public CompositeDrawable As LoadedCompositeDrawable

        Public Overrides Sub Render(ByVal Matrix As Microsoft.DirectX.Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean)
            CompositeDrawable.Render(Matrix, ViewPoint, ZBufferWriteEnable)
        End Sub

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal WorldMeshChunk As P3D.WorldChunk)
            MyBase.New(LoadedFile, Parent, WorldMeshChunk)
            CompositeDrawable = New LoadedCompositeDrawable(LoadedFile, Me, WorldMeshChunk.GetChildOfType(Of P3D.CompositeDrawableChunk)(P3D.Chunk.Identifier.CompositeDrawable, Nothing))
        End Sub

        Public Overrides Function GetCentre() As Microsoft.DirectX.Vector3
            ' The composite always reports the origin, so this does too.
            Return CompositeDrawable.GetCentre
        End Function

    End Class
End Class
End Namespace
