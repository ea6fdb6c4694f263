' Turns a composite drawable chunk into a list of parts, each pointing at a drawable already
' loaded under its name: props, which may be fixed to a skeleton joint, and skins. Rendering draws
' opaque parts at once in list order, then sorts the translucent parts with RenderableComparer and
' draws them. Each part's own matrix is multiplied in front of the matrix passed down, so a
' skeleton pose moves props at the next draw.
Imports Microsoft.DirectX

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedCompositeDrawable
        Inherits LoadedDrawable

        ' object fields
        Public Skeleton As LoadedSkeleton
        ''' <summary>
        ''' Props come before skins, each in chunk order, and the opaque pass follows this order.
        ''' </summary>
        Public Drawables As New List(Of Drawable)

        ' object subs
        Public Overrides Sub Render(ByVal Matrix As Microsoft.DirectX.Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean)
            ' Translucent parts are collected and drawn after every opaque part, so they land on
            ' top of geometry already in the depth buffer.
            Dim TranslucentList As New List(Of IRenderable)
            For Each Drawable As Drawable In Drawables
                If Drawable.IsTranslucent Then
                    TranslucentList.Add(Drawable)
                Else
                    Drawable.Render(Matrix, ViewPoint, ZBufferWriteEnable)
                End If
            Next
            ' Parts have no render order, so the comparer puts a higher SortOrder first and, on
            ' equal SortOrder, the part whose centre is farther along the camera's z axis. Part
            ' centres come from GetMatrix only, without the Matrix passed to Render.
            TranslucentList.Sort(New RenderableComparer(ViewPoint))
            For Each Drawable As IRenderable In TranslucentList
                Drawable.Render(Matrix, ViewPoint, ZBufferWriteEnable)
            Next
        End Sub

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal CompositeDrawableChunk As P3D.CompositeDrawableChunk)
            MyBase.New(LoadedFile, Parent, CompositeDrawableChunk.Name)
            ' Only this file is searched. With no match Skeleton is Nothing, and props stay at
            ' identity.
            Skeleton = LoadedFile.TryGetLoadedSkeleton(CompositeDrawableChunk.SkeletonName)

            ' load props
            Dim CompositeDrawablePropListChunk As P3D.CompositeDrawablePropListChunk = CompositeDrawableChunk.GetChildOfType(Of P3D.CompositeDrawablePropListChunk)(P3D.Chunk.Identifier.CompositeDrawablePropList, Nothing)
            For Each CompositeDrawablePropChunk As P3D.CompositeDrawablePropChunk In CompositeDrawablePropListChunk.GetChildrenOfType(Of P3D.CompositeDrawablePropChunk)(P3D.Chunk.Identifier.CompositeDrawableProp, Nothing)
                Try
                    ' A prop whose drawable cannot be found throws from GetLoadedDrawable. It is
                    ' reported as a warning and left out, and loading goes on.
                    Drawables.Add(New Prop(Me, CompositeDrawablePropChunk))
                Catch ex As Exception
                    LoadedFile.Pure3DControl.OnWarning(Me, ex.Message)
                End Try
            Next

            ' load skins
            Dim CompositeDrawableSkinListChunk As P3D.CompositeDrawableSkinListChunk = CompositeDrawableChunk.GetChildOfType(Of P3D.CompositeDrawableSkinListChunk)(P3D.Chunk.Identifier.CompositeDrawableSkinList, Nothing)
            For Each CompositeDrawableSkinChunk As P3D.CompositeDrawableSkinChunk In CompositeDrawableSkinListChunk.GetChildrenOfType(Of P3D.CompositeDrawableSkinChunk)(P3D.Chunk.Identifier.CompositeDrawableSkin, Nothing)
                ' Skins have no such guard, so a failing skin stops the constructor and the
                ' exception reaches the caller.
                Drawables.Add(New Skin(Me, CompositeDrawableSkinChunk))
            Next

        End Sub

        Public Overrides Function GetCentre() As Microsoft.DirectX.Vector3
            ' The composite reports its local origin as its centre, whatever its parts are.
            Return New Microsoft.DirectX.Vector3(0, 0, 0)
        End Function

        ''' <summary>
        ''' One part of the composite: a shared drawable, a translucency flag and a sort key for the
        ''' translucent pass. GetMatrix is the part's local placement; Drawable returns identity and
        ''' Prop overrides it.
        ''' </summary>
        Public Class Drawable
            Implements IRenderable
            Implements ISortOrdered

            ' object fields
            Protected CompositeDrawable As LoadedCompositeDrawable
            Public Mesh As LoadedDrawable
            Public IsTranslucent As Boolean
            Public SortOrder As Single

            ' object subs
            Public Overridable Function GetMatrix() As Matrix
                Return Matrix.Identity
            End Function

            Public Sub New(ByVal CompositeDrawable As LoadedCompositeDrawable, ByVal Name As String, ByVal IsTranslucent As Boolean)
                MyBase.New()
                Me.CompositeDrawable = CompositeDrawable
                ' Resolved by name across every loaded file, oldest first, so the drawable must be
                ' loaded before this composite. If none is found, the lookup throws.
                Mesh = CompositeDrawable.LoadedFile.Pure3DControl.GetLoadedDrawable(Name)
                Me.IsTranslucent = IsTranslucent
            End Sub

            Public Overridable Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean) Implements IRenderable.Render
                ' GetMatrix is read on every draw and applied before the matrix passed down.
                Mesh.Render(GetMatrix() * Matrix, ViewPoint, ZBufferWriteEnable)
            End Sub

            Public Function GetSortOrder() As Single Implements ISortOrdered.GetSortOrder
                Return SortOrder
            End Function

            Public Function GetCentre() As Microsoft.DirectX.Vector3 Implements IRenderable.GetCentre
                Return Vector3.TransformCoordinate(Mesh.GetCentre, GetMatrix)
            End Function

        End Class

        Public Class Prop
            Inherits Drawable

            ' object fields
            Public SkeletonJoint As UInteger

            ' object subs
            Public Overrides Function GetMatrix() As Matrix
                ' The joint matrix is read on every call. Pose changes therefore show on the next
                ' draw, once SetAbsoluteMatrices has run. Without a skeleton the prop stays at identity.
                If CompositeDrawable.Skeleton Is Nothing Then Return MyBase.GetMatrix()
                ' Joints is indexed by position in the skeleton chunk, and an index past the end
                ' throws from the list.
                Return CompositeDrawable.Skeleton.Joints(SkeletonJoint).AbsoluteMatrix
            End Function

            Public Sub New(ByVal CompositeDrawable As LoadedCompositeDrawable, ByVal CompositeDrawablePropChunk As P3D.CompositeDrawablePropChunk)
                ' A non-zero translucency value in the chunk makes the part translucent.
                MyBase.New(CompositeDrawable, CompositeDrawablePropChunk.Name, CompositeDrawablePropChunk.IsTranslucent <> 0)
                SkeletonJoint = CompositeDrawablePropChunk.SkeletonJointID
                Dim CompositeDrawableSortOrderChunk As P3D.CompositeDrawableSortOrderChunk = CompositeDrawablePropChunk.GetChildOfType(Of P3D.CompositeDrawableSortOrderChunk)(P3D.Chunk.Identifier.CompositeDrawableSortOrder, Nothing)
                ' A higher value is drawn earlier in the translucent pass.
                SortOrder = CompositeDrawableSortOrderChunk.SortOrder
            End Sub

        End Class

        Public Class Skin
            Inherits Drawable

            ' object subs
            Public Sub New(ByVal CompositeDrawable As LoadedCompositeDrawable, ByVal CompositeDrawableSkinChunk As P3D.CompositeDrawableSkinChunk)
                MyBase.New(CompositeDrawable, CompositeDrawableSkinChunk.Name, CompositeDrawableSkinChunk.IsTranslucent <> 0)
                Dim CompositeDrawableSortOrderChunk As P3D.CompositeDrawableSortOrderChunk = CompositeDrawableSkinChunk.GetChildOfType(Of P3D.CompositeDrawableSortOrderChunk)(P3D.Chunk.Identifier.CompositeDrawableSortOrder, Nothing)
                ' Skins read the same sort key as props but take no joint, so they keep the
                ' identity placement from Drawable.
                SortOrder = CompositeDrawableSortOrderChunk.SortOrder
            End Sub

        End Class

    End Class
End Class
End Namespace
