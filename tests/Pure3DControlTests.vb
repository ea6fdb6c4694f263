Imports DalnoZo.Radical
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Id = DalnoZo.Radical.P3D.Chunk.Identifier

Public Class Pure3DControlTests
    ''' <summary>
    ''' Make sets the identifier and appends the children in order, then returns the same chunk
    ''' typed as given so builders nest in one expression.
    ''' </summary>
    Private Shared Function Make(Of T As P3D.Chunk)(ByVal Chunk As T, ByVal Identifier As Id, ByVal ParamArray Children As P3D.Chunk()) As T
        Chunk._Identifier = Identifier
        Chunk.Children.AddRange(Children)
        Return Chunk
    End Function

    ''' <summary>
    ''' Mesh gives the chunk one OldPrimGroup with the shader name and primitive type code, its
    ''' positions and, unless Indices is Nothing, an index list. It then recomputes bounds from the
    ''' positions. The tests expect type 0 to load as a triangle list and type 1 as a triangle
    ''' strip.
    ''' </summary>
    Private Shared Function Mesh(Of T As P3D.MeshChunk)(ByVal Chunk As T, ByVal Shader As String, ByVal Type As UInteger, ByVal Positions As Vector3(), ByVal Indices As UInteger()) As T
        Dim Prims As New P3D.OldPrimGroupChunk(Chunk, 0, Shader, Type)
        Prims.Children.Add(New P3D.PositionListChunk(Prims, Positions))
        If Indices IsNot Nothing Then Prims.Children.Add(New P3D.IndexListChunk(Prims, Indices))
        Chunk.Children.Add(Prims)
        Chunk.UpdateBounds()
        Return Chunk
    End Function

    ''' <summary>
    ''' Composite builds a composite on skeleton "skel" with one prop and, when SkinName is not
    ''' Nothing, one skin, each holding a sort order chunk.
    ''' </summary>
    Private Shared Function Composite(ByVal Name As String, ByVal PropName As String, ByVal SkinName As String) As P3D.CompositeDrawableChunk
        Dim Skins As P3D.Chunk = Make(New P3D.CompositeDrawableSkinListChunk(Nothing), Id.CompositeDrawableSkinList)
        If SkinName IsNot Nothing Then Skins.Children.Add(Make(New P3D.CompositeDrawableSkinChunk(Nothing) With {.Name = SkinName}, Id.CompositeDrawableSkin, Make(New P3D.CompositeDrawableSortOrderChunk(Nothing), Id.CompositeDrawableSortOrder)))
        Dim Prop As P3D.Chunk = Make(New P3D.CompositeDrawablePropChunk(Nothing) With {.Name = PropName}, Id.CompositeDrawableProp, Make(New P3D.CompositeDrawableSortOrderChunk(Nothing), Id.CompositeDrawableSortOrder))
        Return Make(New P3D.CompositeDrawableChunk(Nothing) With {.Name = Name, .SkeletonName = "skel"}, Id.CompositeDrawable, Skins, Make(New P3D.CompositeDrawablePropListChunk(Nothing), Id.CompositeDrawablePropList, Prop))
    End Function

    ''' <summary>
    ''' A file of each kind the viewer loads, written with the chunk classes: a textured shader, a
    ''' triangle mesh "tri", a skin (a strip, its shader missing) on skeleton "skel", a composite, a
    ''' scenegraph placing "tri" at y = 9, a world mesh, a locator and a loader locator.
    ''' </summary>
    Private Shared Function WriteFile() As Byte()
        ' The texture is not built through Make, so its identifier is set here.
        Dim Texture As New P3D.TextureChunk(Nothing) With {.Name = "tex", ._Identifier = Id.Texture}
        Texture.SetBitmap(New Bitmap(1, 1))
        Dim Shader As P3D.ShaderChunk = Make(New P3D.ShaderChunk(Nothing) With {.Name = "shd", .PddiShaderName = "simple"}, Id.Shader)
        ' Loading resolves this parameter to the "tex" texture object, which the test later checks
        ' by identity.
        Shader.SetTextureParam("TEX", "tex")
        ' Indices 0, 2, 1 swap the last two vertices, so the expanded Y values read 0, 1, 0.
        Dim Tri As P3D.MeshChunk = Mesh(Make(New P3D.MeshChunk(Nothing) With {.Name = "tri"}, Id.Mesh), "shd", 0, {New Vector3(0, 0, 0), New Vector3(1, 0, 0), New Vector3(0, 1, 0)}, {0UI, 2UI, 1UI})
        Dim Skeleton As P3D.Chunk = Make(New P3D.SkeletonChunk(Nothing) With {.Name = "skel"}, Id.Skeleton, Make(New P3D.SkeletonJointChunk(Nothing) With {.Name = "j", .RestPose = Matrix.Identity}, Id.SkeletonJoint))
        ' The skin has four strip vertices and no index list, and its shader name matches nothing,
        ' which produces the single expected warning.
        Dim Skin As P3D.SkinChunk = Mesh(Make(New P3D.SkinChunk(Nothing) With {.Name = "skin", .SkeletonName = "skel"}, Id.Skin), "missing", 1, {New Vector3(0, 0, 0), New Vector3(1, 0, 0), New Vector3(0, 1, 0), New Vector3(1, 1, 0)}, Nothing)
        Dim SortOrder As P3D.Chunk = Make(New P3D.OldScenegraphSortOrderChunk(Nothing) With {.SortOrder = 2.5}, Id.OldScenegraphSortOrder)
        Dim Placed As P3D.Chunk = Make(New P3D.OldScenegraphDrawableChunk(Nothing) With {.Name = "d", .DrawableName = "tri"}, Id.OldScenegraphDrawable, SortOrder)
        Dim Transform As P3D.Chunk = Make(New P3D.OldScenegraphTransformChunk(Nothing) With {.Name = "t", .Transform = Matrix.Translation(New Vector3(0, 9, 0))}, Id.OldScenegraphTransform, Placed)
        Dim Branch As P3D.Chunk = Make(New P3D.OldScenegraphBranchChunk(Nothing) With {.Name = "root"}, Id.OldScenegraphBranch, Transform)
        Dim Scenegraph As P3D.Chunk = Make(New P3D.NamedDataChunk(Nothing) With {.Name = "sg", .Unknown = {1, 0, 0, 0}}, Id.Scenegraph, New P3D.DataChunk(Nothing, Id.OldScenegraphRoot, {}))
        ' The branch hangs under the root data chunk, the scenegraph's only child.
        Scenegraph.Children(0).Children.Add(Branch)
        Dim WorldMesh As P3D.Chunk = Make(New P3D.WorldChunk(Nothing) With {.Name = "wm"}, Id.WorldMesh, Composite("wcd", "tri", Nothing))
        Dim Locator As P3D.Chunk = Make(New P3D.HitAndRunLocatorChunk(Nothing) With {.Name = "loc", .Data = {}, .Position = New Vector3(1, 2, 3)}, Id.HitAndRunLocator)
        ' Locator type 5 carries a NUL-terminated file name followed by more bytes, and the test
        ' expects only the text before the first NUL.
        Dim Loader As P3D.Chunk = Make(New P3D.HitAndRunLocatorChunk(Nothing) With {.Name = "load", .LocatorType = 5, .Data = Text.Encoding.ASCII.GetBytes("l1.p3d" & ChrW(0) & ChrW(0) & "more")}, Id.HitAndRunLocator)
        ' Child order sets the order of the loaded lists, such as tri, skin, cd for drawables.
        Dim Root As P3D.Chunk = Make(New P3D.Pure3DFileChunk(Nothing), Id.Pure3DFile, Texture, Shader, Tri, Skeleton, Skin, Composite("cd", "tri", "skin"), Scenegraph, WorldMesh, Locator, Loader)
        Dim Stream As New MemoryStream()
        Root.Write(Stream)
        ' Every call builds new chunks, so loading these bytes twice gives two separate sets of
        ' objects.
        Return Stream.ToArray()
    End Function

    <Fact> Public Sub LoadFileHoldsTheLoadedObjectsByName()
        ' The handlers record each warning as chunk, colon, message, and each file as the control
        ' unloads it.
        Dim Warnings As New List(Of String), Unloaded As New List(Of Pure3DControl.LoadedFile)
        Dim First, Second As Pure3DControl.LoadedFile
        Using Form As New Form(), View As New Pure3DControl()
            Form.Controls.Add(View)
            Form.Show()
            AddHandler View.Warning, Sub(Chunk, Message) Warnings.Add(Chunk.ToString & ": " & Message)
            AddHandler View.FileUnload, Sub(File) Unloaded.Add(File)
            ' P3D.LoadFile parses the bytes into chunks, and the control's LoadFile returns a
            ' record of the objects each chunk produced.
            First = View.LoadFile(P3D.LoadFile(New MemoryStream(WriteFile())), Nothing, "a.p3d")
            Assert.Equal({"shd"}, First.LoadedShaders.Select(Function(x) x.Name))
            Assert.Same(First.LoadedTextures.Single(Function(x) x.Name = "tex"), First.LoadedShaders(0).Texture)
            Assert.Equal({"tri", "skin", "cd"}, First.LoadedDrawables.Select(Function(x) x.Name))
            Assert.Equal({"wm"}, First.LoadedWorld.Select(Function(x) x.Name))
            Assert.Equal({"skel"}, First.LoadedSkeletons.Select(Function(x) x.Name))
            Assert.Equal({"loc", "load"}, First.LoadedLocators.Select(Function(x) x.Name))
            Assert.Equal({"sg"}, First.LoadedScenegraphs.Select(Function(x) x.Name))
            ' The chunk is named by its path below the skin, and the strip's missing shader is the
            ' only problem reported.
            Assert.Equal({"skin\OldPrimGroup: No shader named 'missing' could be found."}, Warnings)

            ' The triangle's vertices are expanded through its indices, white without colours.
            Dim Prims As Pure3DControl.LoadedMesh.OldPrimGroup = CType(View.GetLoadedDrawable("tri"), Pure3DControl.LoadedMesh).OldPrimGroups.Single()
            Assert.Same(First.LoadedShaders(0), Prims.Shader)
            Assert.Equal({0.0F, 1.0F, 0.0F}, Prims.Vertices.Select(Function(x) x.Position.Y))
            Assert.Equal(Color.White.ToArgb(), Prims.Vertices(2).Colour)
            Assert.Equal(1, Prims.PrimitiveCount)
            Dim Skin As Pure3DControl.LoadedSkin = View.GetLoadedDrawable("skin")
            Assert.Same(View.GetLoadedSkeleton("skel"), Skin.Skeleton)
            Assert.Equal(PrimitiveType.TriangleStrip, Skin.OldPrimGroups(0).PrimitiveType)
            ' A strip of n vertices draws n - 2 triangles, so 4 vertices give 2.
            Assert.Equal(2, Skin.OldPrimGroups(0).PrimitiveCount)
            Assert.Equal(3.0F, View.GetLoadedLocator("loc").Position.Z)
            Assert.Equal("l1.p3d", CType(View.GetLoadedLocator("load"), Pure3DControl.LoadedLoaderLocator).DynaLoadData)
            Dim Placed As Pure3DControl.LoadedScenegraph.Drawable = View.GetLoadedScenegraph("sg").Drawables.Single()
            ' M42 holds the Y translation in a DirectX matrix, so the transform's y = 9 reaches
            ' the placed drawable.
            Assert.Equal(9.0F, Placed.Matrix.M42)
            Assert.Equal(2.5F, Placed.SortOrder)
            ' Unknown names throw rather than return Nothing.
            Assert.Throws(Of Exception)(Sub() View.GetLoadedDrawable("none"))
            Assert.Throws(Of Exception)(Sub() View.GetLoadedTexture("none"))

            ' Shaders and textures are found newest file first, the rest oldest first.
            Second = View.LoadFile(P3D.LoadFile(New MemoryStream(WriteFile())), Nothing, "b.p3d")
            Assert.Same(Second.LoadedShaders(0), View.GetLoadedShader("shd"))
            Assert.Same(First.LoadedDrawables(0), View.GetLoadedDrawable("tri"))
            ' An unload on another thread waits while the list is locked.
            Dim Unload As Threading.Tasks.Task
            ' Holding the LoadedFiles lock makes UnloadFile on the worker thread block. Wait(200)
            ' returning False shows it has not finished within 200 ms, and it completes only once
            ' the lock is released.
            SyncLock View.LoadedFiles
                Unload = Threading.Tasks.Task.Run(Sub() View.UnloadFile(First))
                Assert.False(Unload.Wait(200))
            End SyncLock
            Unload.Wait()
            ' FileUnload fired once, for First, and First's drawable list was emptied.
            Assert.Equal({First}, Unloaded)
            Assert.Empty(First.LoadedDrawables)
            ' With First gone, "tri" resolves to Second's copy.
            Assert.Same(Second.LoadedDrawables(0), View.GetLoadedDrawable("tri"))
        End Using
        ' Disposing the control releases the device, which unloads the files left.
        Assert.Equal({First, Second}, Unloaded)
    End Sub

    <Fact> Public Sub ProcessDrawsTheMeshInViewAndCullsTheOneOutside()
        Using Form As New Form(), View As New Pure3DControl() With {.Dock = DockStyle.Fill}
            Form.Controls.Add(View)
            Form.Show()
            View.LoadFile(P3D.LoadFile(New MemoryStream(WriteFile())), Nothing, "a.p3d")
            Dim World As New Pure3DControl.World(View, False)
            ' The scenegraph places the same triangle at y = 9, above what the camera sees.
            For Each Name As String In {"tri", "sg"}
                Dim Drawable As Pure3DControl.IRenderable = If(Name = "sg", View.GetLoadedScenegraph(Name), View.GetLoadedDrawable(Name))
                World.Entities.Add(New Pure3DControl.Entity(View, Matrix.Identity, 0, 0, Drawable, True, Nothing))
            Next
            Dim Point As New Pure3DControl.ViewPoint(View, 0, 0, 1, 1, World)
            ' The camera sits at z = -5. With a quarter-pi field angle, its view at the origin
            ' reaches about 5 × tan(π/8) ≈ 2.07 units from the axis, so the triangle at y 0 to 1
            ' is inside and the copy at y = 9 falls outside.
            Point.Camera = New Pure3DControl.PerspectiveCamera(View, Point, CSng(Math.PI / 4), 0.1, 100) With {.Matrix = Matrix.Translation(New Vector3(0, 0, -5))}
            View.ViewPoints.Add(Point)
            ' The list is cleared so only this Process call counts. A single triangle-list draw
            ' means the scenegraph copy was culled.
            View.D3DDevice.DrawCalls.Clear()
            View.Process()
            Dim Drawn As DrawCall = View.D3DDevice.DrawCalls.Single()
            Assert.Equal(PrimitiveType.TriangleList, Drawn.PrimitiveType)
            Assert.Equal(1, Drawn.PrimitiveCount)

            ' A composite whose skeleton is not in its own file keeps its prop at identity.
            Dim Lone As Pure3DControl.LoadedCompositeDrawable = View.LoadFile(Make(New P3D.Pure3DFileChunk(Nothing), Id.Pure3DFile, Composite("lone", "tri", Nothing)), Nothing, "b.p3d").LoadedDrawables.Single()
            Assert.Equal(View.GetLoadedDrawable("tri").GetCentre(), Lone.Drawables.Single().GetCentre())
        End Using
    End Sub

    ''' <summary>
    ''' RecordingCamera writes each drag and wheel event down as text instead of moving a view.
    ''' </summary>
    Private Class RecordingCamera
        Inherits Pure3DControl.Camera
        Public Seen As New List(Of String)
        Public Sub New(ByVal View As Pure3DControl)
            MyBase.New(View, Nothing)
        End Sub
        Public Overrides Sub OnMouseDrag(ByVal Delta As Point, ByVal Button As MouseButtons)
            Seen.Add(Button.ToString & " " & Delta.ToString)
        End Sub
        Public Overrides Sub OnMouseWheel(ByVal Delta As Integer)
            Seen.Add("wheel " & Delta)
        End Sub
    End Class

    ''' <summary>
    ''' Mouse calls Control's protected mouse handler by reflection. The event position is always 0,
    ''' 0, so any drag distance must come from Cursor.Position, which the test sets before each
    ''' call.
    ''' </summary>
    Private Shared Sub Mouse(ByVal View As Control, ByVal Handler As String, ByVal Button As MouseButtons, ByVal Delta As Integer)
        GetType(Control).GetMethod(Handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(View, {New MouseEventArgs(Button, 1, 0, 0, Delta)})
    End Sub

    <Fact> Public Sub MouseDragAndWheelReachTheControlledCamera()
        Using Form As New Form(), View As New Pure3DControl() With {.Dock = DockStyle.Fill}
            Form.Controls.Add(View)
            Form.Show()
            Dim Camera As New RecordingCamera(View)
            View.ControlledCamera = Camera
            Cursor.Position = New Point(100, 50)
            Mouse(View, "OnMouseDown", MouseButtons.Right, 0)
            ' A right drag from (100, 50) to (103, 48) gives the expected delta of 3, -2.
            Cursor.Position = New Point(103, 48)
            Mouse(View, "OnMouseMove", MouseButtons.Right, 0)
            Mouse(View, "OnMouseUp", MouseButtons.Right, 0)
            ' This move comes after the button was released and carries no button, so it must add
            ' no drag record.
            Cursor.Position = New Point(120, 48)
            Mouse(View, "OnMouseMove", MouseButtons.None, 0)
            Mouse(View, "OnMouseWheel", MouseButtons.None, 120)
            Assert.Equal({"Right {X=3,Y=-2}", "wheel 120"}, Camera.Seen)
        End Using
    End Sub
End Class
