' Builds a drawable from a scenegraph tree. Walking down from the root branch, it multiplies
' transform matrices and, at each drawable node, records the named drawable together with the
' accumulated matrix. Render draws opaque nodes in tree order, then sorts the translucent ones
' with RenderableComparer and draws them, each with its own matrix in front of the caller's.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedScenegraph
        Inherits LoadedDrawable

        ' object fields
        Public Drawables As New List(Of Drawable)

        ' object subs
        Public Sub LoadScenegraph(ByVal RootChunk As P3D.Chunk, ByVal Matrix As Matrix)
            For Each Chunk As P3D.Chunk In RootChunk.Children
                If Chunk._Identifier = P3D.Chunk.Identifier.OldScenegraphTransform Then
                    Dim TransformChunk As P3D.OldScenegraphTransformChunk = Chunk
                    ' The child transform goes in front, so deeper transforms apply first: a
                    ' node's matrix is innermost * ... * outermost.
                    LoadScenegraph(Chunk, TransformChunk.Transform * Matrix)
                ElseIf Chunk._Identifier = P3D.Chunk.Identifier.OldScenegraphDrawable Then
                    Dim DrawableChunk As P3D.OldScenegraphDrawableChunk = Chunk
                    Try
                        ' The drawable is resolved by name during the walk. When it is not found,
                        ' the node is reported as a warning and skipped, and the walk continues
                        ' with the next sibling.
                        Dim NewDrawable As New Drawable(Me, DrawableChunk, Matrix)
                        Drawables.Add(NewDrawable)
                    Catch ex As Exception
                        LoadedFile.Pure3DControl.OnWarning(Me, ex.Message)
                    End Try
                End If
            Next
        End Sub

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal ScenegraphChunk As P3D.NamedDataChunk)
            MyBase.New(LoadedFile, Parent, ScenegraphChunk.Name)
            Dim RootChunk As P3D.Chunk = ScenegraphChunk.GetChildOfType(Of P3D.Chunk)(P3D.Chunk.Identifier.OldScenegraphRoot, Nothing)
            ' The root chunk and then its branch named root are read, and the walk starts there
            ' with identity.
            Dim Branch As P3D.OldScenegraphBranchChunk = RootChunk.GetChildOfType(Of P3D.OldScenegraphBranchChunk)(P3D.Chunk.Identifier.OldScenegraphBranch, "root")
            LoadScenegraph(Branch, Matrix.Identity)
        End Sub

        Public Overrides Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean)
            Dim TranslucentList As New List(Of IRenderable)
            For Each Drawable As Drawable In Drawables
                If Drawable.IsTranslucent Then
                    TranslucentList.Add(Drawable)
                Else
                    Drawable.Render(Matrix, ViewPoint, ZBufferWriteEnable)
                End If
            Next
            ' Scenegraph drawables have no render order, so translucent ones sort by higher
            ' SortOrder first, then by centre depth, farthest first.
            TranslucentList.Sort(New RenderableComparer(ViewPoint))
            For Each Drawable As IRenderable In TranslucentList
                Drawable.Render(Matrix, ViewPoint, ZBufferWriteEnable)
            Next
        End Sub

        Public Overrides Function GetCentre() As Microsoft.DirectX.Vector3
            ' Reports the scenegraph's local origin as its centre.
            Return New Microsoft.DirectX.Vector3(0, 0, 0)
        End Function

        Public Class Drawable
            Implements IRenderable
            Implements ISortOrdered

            ' object fields
            Private Scenegraph As LoadedScenegraph
            Public Mesh As LoadedDrawable
            Public Matrix As Matrix
            Public IsTranslucent As Boolean
            Public SortOrder As Single

            ' object subs
            Public Sub New(ByVal Scenegraph As LoadedScenegraph, ByVal OldScenegraphDrawableChunk As P3D.OldScenegraphDrawableChunk, ByVal Matrix As Matrix)
                Me.Scenegraph = Scenegraph
                ' Throws when no loaded file has the drawable, and LoadScenegraph catches that.
                Mesh = Scenegraph.LoadedFile.Pure3DControl.GetLoadedDrawable(OldScenegraphDrawableChunk.DrawableName)
                Me.Matrix = Matrix
                IsTranslucent = (OldScenegraphDrawableChunk.IsTranslucent <> 0)
                ' The sort order comes from the drawable's sort order child, 0 when it has none.
                Dim SortOrderChunk As P3D.OldScenegraphSortOrderChunk = OldScenegraphDrawableChunk.GetChildOfType(Of P3D.OldScenegraphSortOrderChunk)(P3D.Chunk.Identifier.OldScenegraphSortOrder, Nothing)
                If SortOrderChunk IsNot Nothing Then Me.SortOrder = SortOrderChunk.SortOrder
            End Sub

            Public Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean) Implements IRenderable.Render
                ' The node matrix applies first, then the caller's.
                Mesh.Render(Me.Matrix * Matrix, ViewPoint, ZBufferWriteEnable)
            End Sub

            Public Function GetSortOrder() As Single Implements ISortOrdered.GetSortOrder
                Return SortOrder
            End Function

            Public Function GetCentre() As Microsoft.DirectX.Vector3 Implements IRenderable.GetCentre
                ' The centre is in scenegraph space; the caller's matrix is not applied, so depth
                ' sorting compares nodes within this scenegraph.
                Return Vector3.TransformCoordinate(Mesh.GetCentre, Matrix)
            End Function

        End Class

    End Class
End Class
End Namespace
