''' <summary>
''' Shows the P3D file given on the command line in Pure3DControl: every drawable and world entry
''' of the file is placed at the origin and seen through one perspective camera 5 units back.
''' </summary>
Module Program
    Function Main(ByVal Args As String()) As Integer
        If Args.Length < 1 Then
            Console.WriteLine("Usage: P3DViewerExample.exe File.p3d")
            Return 1
        End If
        Dim Root As P3D.Chunk
        Try
            Using Stream As New IO.FileStream(Args(0), IO.FileMode.Open, IO.FileAccess.Read)
                Root = P3D.LoadFile(Stream)
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return 1
        End Try
        Dim Form As New Form() With {.Text = Args(0), .Width = 640, .Height = 480}
        Dim View As New Pure3DControl() With {.Dock = DockStyle.Fill}
        Form.Controls.Add(View)
        AddHandler View.Warning, Sub(Chunk, Message) Console.WriteLine("Warning: " & Chunk.ToString & ": " & Message)
        ' The device exists once the control's handle does, so the file is loaded when the form shows.
        AddHandler Form.Shown,
            Sub()
                Dim File As Pure3DControl.LoadedFile = View.LoadFile(Root, Nothing, Args(0))
                Dim World As New Pure3DControl.World(View, False)
                For Each Renderable As Pure3DControl.IRenderable In File.LoadedDrawables.Cast(Of Pure3DControl.IRenderable).Concat(File.LoadedWorld)
                    World.Entities.Add(New Pure3DControl.Entity(View, Matrix.Identity, 0, 0, Renderable, True, File))
                Next
                Dim ViewPoint As New Pure3DControl.ViewPoint(View, 0, 0, 1, 1, World)
                ViewPoint.Camera = New Pure3DControl.PerspectiveCamera(View, ViewPoint, CSng(Math.PI / 4), 0.1, 1000) With {.Matrix = Matrix.Translation(New Vector3(0, 0, -5))}
                View.ViewPoints.Add(ViewPoint)
                View.ControlledCamera = ViewPoint.Camera
                Console.WriteLine("Loaded {0} shaders, {1} textures, {2} drawables, {3} world entries, {4} skeletons, {5} locators, {6} scenegraphs.",
                                  File.LoadedShaders.Count, File.LoadedTextures.Count, File.LoadedDrawables.Count, File.LoadedWorld.Count,
                                  File.LoadedSkeletons.Count, File.LoadedLocators.Count, File.LoadedScenegraphs.Count)
                View.Invalidate()
            End Sub
        Application.Run(Form)
        Return 0
    End Function
End Module
