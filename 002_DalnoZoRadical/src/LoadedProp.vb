' A world prop holds one drawable, built from the prop's own mesh or composite child, and a Type
' recording which kind of prop chunk it came from. It also holds a list of instance matrices
' gathered from an optional scenegraph under the prop. Render and GetCentre go to the drawable.
Imports Microsoft.DirectX

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedProp
        Inherits LoadedWorld

        ' object fields
        Public Drawable As LoadedDrawable
        ''' <summary>
        ''' One matrix per scenegraph drawable node, in the order the tree is walked.
        ''' </summary>
        Public Instances As New List(Of Matrix)
        Public _Type As Type

        ' object subs
        Public Sub LoadScenegraph(ByVal RootChunk As P3D.Chunk, ByVal Matrix As Matrix)
            For Each Chunk As P3D.Chunk In RootChunk.Children
                If Chunk._Identifier = P3D.Chunk.Identifier.OldScenegraphTransform Then
                    Dim TransformChunk As P3D.OldScenegraphTransformChunk = Chunk
                    ' Each transform is multiplied in front of the inherited matrix, so with row
                    ' vectors the child transform applies first: a drawable under T2 under T1 gets
                    ' T2 * T1.
                    LoadScenegraph(Chunk, TransformChunk.Transform * Matrix)
                ElseIf Chunk._Identifier = P3D.Chunk.Identifier.OldScenegraphDrawable Then
                    Dim DrawableChunk As P3D.OldScenegraphDrawableChunk = Chunk
                    ' Only the accumulated matrix is stored; the drawable node just marks where an
                    ' instance goes.
                    Instances.Add(Matrix)
                End If
            Next
        End Sub

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal PropChunk As P3D.WorldChunk, ByVal Type As LoadedProp.Type)
            MyBase.New(LoadedFile, Parent, PropChunk)
            Dim UnknownPropInstancesChunk As P3D.Chunk = PropChunk.GetChildOfType(Of P3D.Chunk)(P3D.Chunk.Identifier.UnknownPropInstanceList, Nothing)
            If UnknownPropInstancesChunk IsNot Nothing Then
                Dim Scenegraph As P3D.NamedDataChunk = UnknownPropInstancesChunk.GetChildOfType(Of P3D.NamedDataChunk)(P3D.Chunk.Identifier.Scenegraph, Nothing)
                Dim RootChunk As P3D.Chunk = Scenegraph.GetChildOfType(Of P3D.Chunk)(P3D.Chunk.Identifier.OldScenegraphRoot, Nothing)
                ' The walk starts at the branch named root under the scenegraph's root chunk, with
                ' identity.
                Dim Branch As P3D.OldScenegraphBranchChunk = RootChunk.GetChildOfType(Of P3D.OldScenegraphBranchChunk)(P3D.Chunk.Identifier.OldScenegraphBranch, "root")
                LoadScenegraph(Branch, Matrix.Identity)
            End If
            Me._Type = Type
        End Sub

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal PropChunk As P3D.WorldChunk, ByVal Type As LoadedProp.Type, ByVal MeshChunk As P3D.MeshChunk)
            Me.New(LoadedFile, Parent, PropChunk, Type)
            ' Built with the prop as parent and kept only here, not in the file's LoadedDrawables,
            ' so name lookups cannot reach it.
            Drawable = New LoadedMesh(LoadedFile, Me, MeshChunk)
        End Sub

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal PropChunk As P3D.WorldChunk, ByVal Type As LoadedProp.Type, ByVal CompositeDrawableChunk As P3D.CompositeDrawableChunk)
            Me.New(LoadedFile, Parent, PropChunk, Type)
            Drawable = New LoadedCompositeDrawable(LoadedFile, Me, CompositeDrawableChunk)
        End Sub

        Public Overrides Sub Render(ByVal Matrix As Microsoft.DirectX.Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean)
            Drawable.Render(Matrix, ViewPoint, ZBufferWriteEnable)
        End Sub

        Public Overrides Function GetCentre() As Microsoft.DirectX.Vector3
            Return Drawable.GetCentre
        End Function

        Public Enum Type
            [Static]
            Breakable
            Breakable2
        End Enum

    End Class
End Class
End Namespace
