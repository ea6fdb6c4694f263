' The Direct3D control that owns every loaded file and draws the scene. LoadFile adds a file and
' feeds its top-level chunks to LoadedFile.LoadChunk; loaded objects then find each other by name
' through the Get functions, which search all files and throw when nothing matches. Each paint
' runs Process: the frame is begun, the background is drawn, every view point renders its world
' through its camera, and the frame is presented. SetStates maps a loaded shader to fixed-function
' device state, mouse input goes to ControlledCamera, and warnings from other threads are queued
' and raised on the UI thread.
Imports DalnoZo
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Inherits Direct3DControl

    ' object constructors
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' A resize invalidates the whole control, and the resulting Paint redraws it at the new
        ' size.
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    ' object fields
    Public LoadedFiles As New List(Of LoadedFile)

    ' object fields - background
    Public BackgroundShader As LoadedShader = Nothing
    ''' <summary>
    ''' Background texture coordinates: a rectangle given by this corner and the width and height
    ''' below, in texture space. The defaults span the whole texture.
    ''' </summary>
    Public BackgroundSourcePosX As Single = 0
    Public BackgroundSourcePosY As Single = 0
    Public BackgroundSourcePosWidth As Single = 1
    Public BackgroundSourcePosHeight As Single = 1
    ''' <summary>
    ''' When all four colours match, the background is a plain clear; otherwise each colour goes to
    ''' one corner of a gradient quad.
    ''' </summary>
    Public BackgroundColour As Drawing.Color = Drawing.Color.Black
    Public BackgroundColour2 As Drawing.Color = Drawing.Color.Black, BackgroundColour3 As Drawing.Color = Drawing.Color.Black, BackgroundColour4 As Drawing.Color = Drawing.Color.Black ' clockwise from top left

    ' object events
    Public Event FileUnload(ByVal LoadedFile As LoadedFile)

    ' object subs
    Public Sub UnloadFile(ByVal LoadedFile As LoadedFile)
        SyncLock LoadedFiles
            ' The event is raised before Dispose, so handlers can still read the file's chunks.
            RaiseEvent FileUnload(LoadedFile)
            ' Disposing unloads all of the file's chunks, releasing textures and vertex buffers.
            LoadedFile.Dispose()
            LoadedFiles.Remove(LoadedFile)
        End SyncLock
    End Sub

    Public Sub UnloadFiles(ByVal CheckCallback As Func(Of LoadedFile, Boolean))
        SyncLock LoadedFiles
            Dim LoadedFileIndex As Integer
            LoadedFileIndex = 0
            Do While LoadedFileIndex < LoadedFiles.Count
                ' Same index pattern as LoadedFile.UnloadChunks: the index stays put after a
                ' removal.
                If CheckCallback(LoadedFiles(LoadedFileIndex)) Then
                    RaiseEvent FileUnload(LoadedFiles(LoadedFileIndex))
                    LoadedFiles(LoadedFileIndex).Dispose()
                    LoadedFiles.RemoveAt(LoadedFileIndex)
                Else
                    LoadedFileIndex += 1
                End If
            Loop
        End SyncLock
    End Sub

    Public Sub UnloadFiles()
        SyncLock LoadedFiles
            ' Always takes the first file, so files are unloaded oldest first.
            Do While LoadedFiles.Count > 0
                RaiseEvent FileUnload(LoadedFiles(0))
                LoadedFiles(0).Dispose()
                LoadedFiles.RemoveAt(0)
            Loop
        End SyncLock
    End Sub

    ' object functions
    Public Function GetLoadedShader(ByVal Name As String) As LoadedShader
        SyncLock LoadedFiles
            SyncLock LoadedFiles
                Dim i As Integer = LoadedFiles.Count
                ' Searches from the newest file back, so a shader loaded later hides an older one
                ' with the same name.
                Do While i > 0
                    i -= 1
                    Dim Shader As LoadedShader = LoadedFiles(i).TryGetLoadedShader(Name)
                    If Shader IsNot Nothing Then Return Shader
                Loop
            End SyncLock
        End SyncLock
        ' Shader lookups from primitive groups and billboard groups catch this and warn.
        Throw New Exception("No shader named '" + Name + "' could be found.")
    End Function

    Public Function GetLoadedTexture(ByVal Name As String) As LoadedTexture
        ' An empty name means no texture, so it returns Nothing instead of throwing.
        If Name = "" Then Return Nothing
        SyncLock LoadedFiles
            Dim i As Integer = LoadedFiles.Count
            ' Newest file first, as for shaders.
            Do While i > 0
                i -= 1
                Dim Texture As LoadedTexture = LoadedFiles(i).TryGetLoadedTexture(Name)
                If Texture IsNot Nothing Then Return Texture
            Loop
        End SyncLock
        Throw New Exception("No texture named '" + Name + "' could be found.")
    End Function

    Public Function GetLoadedDrawable(ByVal Name As String) As LoadedDrawable
        ' Drawables built inside props and world meshes are not in any file's list, so they cannot
        ' be found here.
        SyncLock LoadedFiles
            ' Unlike shaders and textures, drawables are searched oldest file first, so with
            ' duplicate names the earliest loaded one wins.
            For Each LoadedFile As LoadedFile In LoadedFiles
                Dim Drawable As LoadedDrawable = LoadedFile.TryGetLoadedDrawable(Name)
                If Drawable IsNot Nothing Then Return Drawable
            Next
        End SyncLock
        Throw New Exception("No drawable named '" + Name + "' could be found.")
    End Function

    Public Function GetLoadedSkeleton(ByVal Name As String) As LoadedSkeleton
        SyncLock LoadedFiles
            ' Oldest file first, as for drawables; LoadedSkin relies on this lookup.
            For Each LoadedFile As LoadedFile In LoadedFiles
                Dim Skeleton As LoadedSkeleton = LoadedFile.TryGetLoadedSkeleton(Name)
                If Skeleton IsNot Nothing Then Return Skeleton
            Next
        End SyncLock
        Throw New Exception("No skeleton named '" + Name + "' could be found.")
    End Function

    Public Function GetLoadedLocator(ByVal Name As String) As LoadedLocator
        SyncLock LoadedFiles
            For Each LoadedFile As LoadedFile In LoadedFiles
                Dim Locator As LoadedLocator = LoadedFile.TryGetLoadedLocator(Name)
                If Locator IsNot Nothing Then Return Locator
            Next
        End SyncLock
        Throw New Exception("No locator named '" + Name + "' could be found.")
    End Function

    Public Function GetLoadedScenegraph(ByVal Name As String) As LoadedScenegraph
        SyncLock LoadedFiles
            For Each LoadedFile As LoadedFile In LoadedFiles
                Dim Scenegraph As LoadedScenegraph = LoadedFile.TryGetLoadedScenegraph(Name)
                If Scenegraph IsNot Nothing Then Return Scenegraph
            Next
        End SyncLock
        Throw New Exception("No scenegraph named '" + Name + "' could be found.")
    End Function

    Public Function LoadFile(ByVal RootChunk As P3D.Chunk, ByVal Tag As Object, ByVal Path As String) As LoadedFile
        Dim LoadedFile As New LoadedFile(Me, Tag, Path)
        SyncLock LoadedFiles
            ' The file is listed before its chunks load, so lookups made during loading already
            ' see its earlier chunks. A chunk can therefore only use names loaded before it.
            LoadedFiles.Add(LoadedFile)
        End SyncLock
        For Each Chunk As P3D.Chunk In RootChunk.Children
            ' An exception from a chunk leaves this loop with the file already listed and only
            ' partly loaded.
            LoadedFile.LoadChunk(Chunk)
        Next
        Return LoadedFile
    End Function

    ' overridden object functions
    Protected Overrides Sub OnDeviceReset(ByVal Initialise As Boolean)
        ' In the designer no device work is done, but the base class still runs.
        If Not DesignMode Then
            If Initialise Then
                ' Offsets 0, 12, 24 and 28 mirror the fields of LoadedMesh.OldPrimGroup.Vertex, so
                ' changing one requires changing the other.
                OldPrimGroupVertexDeclaration = New VertexDeclaration(D3DDevice, New VertexElement() {New VertexElement(0, 0, DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Position, 0), _
                                                                                                      New VertexElement(0, 12, DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Normal, 0), _
                                                                                                      New VertexElement(0, 24, DeclarationType.Color, DeclarationMethod.Default, DeclarationUsage.Color, 0), _
                                                                                                      New VertexElement(0, 28, DeclarationType.Float2, DeclarationMethod.Default, DeclarationUsage.TextureCoordinate, 0), _
                                                                                                      VertexElement.VertexDeclarationEnd})
                ' Position, then a texture coordinate at byte 12, for 20 bytes per vertex.
                BillboardVertexDeclaration = New VertexDeclaration(D3DDevice, New VertexElement() {New VertexElement(0, 0, DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Position, 0), _
                                                                                                   New VertexElement(0, 12, DeclarationType.Float2, DeclarationMethod.Default, DeclarationUsage.TextureCoordinate, 0), _
                                                                                                   VertexElement.VertexDeclarationEnd})
            End If
            ' These states are set on every reset, not only the first, because Direct3D discards
            ' render and sampler state when the device is reset.
            D3DDevice.RenderState.NormalizeNormals = True
            ' With culling off, both faces of every triangle are drawn.
            D3DDevice.RenderState.CullMode = Cull.None
            D3DDevice.SamplerState(0).MinFilter = TextureFilter.Linear
            D3DDevice.SamplerState(0).MagFilter = TextureFilter.Linear
        End If
        MyBase.OnDeviceReset(Initialise)
    End Sub

    Protected Overrides Sub OnDeviceLost(ByVal Uninitialise As Boolean)
        If Not DesignMode Then
            ' On full uninitialise all files are unloaded first, so their textures and buffers are
            ' released before the declarations and before the base class runs.
            If Uninitialise Then UnloadFiles()
            If Uninitialise Then
                OldPrimGroupVertexDeclaration.Dispose()
                BillboardVertexDeclaration.Dispose()
            End If
        End If
        MyBase.OnDeviceLost(Uninitialise)
    End Sub

    Public Sub RenderBackground(ByVal Width As Single, ByVal Height As Single)
        ' Pre-transformed coordinates are in pixels. Shifting by half a pixel lines pixel centres
        ' up with texel centres in Direct3D's pixel convention, so the quad covers exactly Width
        ' by Height pixels.
        Dim x = -0.5F, y = -0.5F
        If BackgroundShader IsNot Nothing Then
            ' Only depth is cleared here, because the quad drawn below covers the colour buffer.
            D3DDevice.Clear(ClearFlags.ZBuffer, 0, 1.0F, 0)
            ' The background shader's texture, blend and alpha settings apply to the quad.
            SetStates(BackgroundShader, Drawing.Color.White)
            ' Transformed vertices with Rhw 1 are already in screen space, so the view, projection
            ' and world transforms are skipped.
            D3DDevice.VertexFormat = VertexFormats.Transformed Or VertexFormats.Texture1
            Dim Vertices(3) As CustomVertex.TransformedTextured
            Vertices(0).Tu = BackgroundSourcePosX
            Vertices(0).Tv = BackgroundSourcePosY
            ' Example: for 640 by 480 the corners are (-0.5, -0.5), (639.5, -0.5), (639.5, 479.5)
            ' and (-0.5, 479.5), clockwise from top left.
            Vertices(0).X = x
            Vertices(0).Y = y
            Vertices(0).Z = 0
            Vertices(0).Rhw = 1
            Vertices(1).Tu = BackgroundSourcePosX + BackgroundSourcePosWidth
            Vertices(1).Tv = BackgroundSourcePosY
            Vertices(1).X = x + Width
            Vertices(1).Y = y
            Vertices(1).Z = 0
            Vertices(1).Rhw = 1
            Vertices(2).Tu = BackgroundSourcePosX + BackgroundSourcePosWidth
            Vertices(2).Tv = BackgroundSourcePosY + BackgroundSourcePosHeight
            Vertices(2).X = x + Width
            Vertices(2).Y = y + Height
            Vertices(2).Z = 0
            Vertices(2).Rhw = 1
            Vertices(3).Tu = BackgroundSourcePosX
            Vertices(3).Tv = BackgroundSourcePosY + BackgroundSourcePosHeight
            Vertices(3).X = x
            Vertices(3).Y = y + Height
            Vertices(3).Z = 0
            Vertices(3).Rhw = 1
            ' Depth testing and writes are off so the background never hides scene geometry;
            ' primitive groups turn ZBufferEnable back on when they draw.
            D3DDevice.RenderState.ZBufferWriteEnable = False
            D3DDevice.RenderState.ZBufferEnable = False
            D3DDevice.RenderState.CullMode = Cull.None
            ' Four vertices as a triangle fan give two triangles, 0-1-2 and 0-2-3.
            D3DDevice.DrawUserPrimitives(PrimitiveType.TriangleFan, 2, Vertices)
        ElseIf BackgroundColour = BackgroundColour2 AndAlso BackgroundColour = BackgroundColour3 AndAlso BackgroundColour = BackgroundColour4 Then
            ' With one colour, the clear fills the target directly and no quad is drawn.
            D3DDevice.Clear(ClearFlags.ZBuffer Or ClearFlags.Target, BackgroundColour.ToArgb, 1.0F, 0)
        Else
            D3DDevice.Clear(ClearFlags.ZBuffer, 0, 1.0F, 0)
            ' Untextured state with a white factor, so the vertex colours pass through unchanged.
            SetStates(Drawing.Color.White)
            D3DDevice.VertexFormat = VertexFormats.Transformed Or VertexFormats.Diffuse
            Dim Vertices(3) As CustomVertex.TransformedColored
            Vertices(0).Color = BackgroundColour.ToArgb
            Vertices(0).X = x
            Vertices(0).Y = y
            Vertices(0).Z = 0
            Vertices(0).Rhw = 1
            Vertices(1).Color = BackgroundColour2.ToArgb
            Vertices(1).X = x + Width
            Vertices(1).Y = y
            Vertices(1).Z = 0
            Vertices(1).Rhw = 1
            Vertices(2).Color = BackgroundColour3.ToArgb
            Vertices(2).X = x + Width
            Vertices(2).Y = y + Height
            Vertices(2).Z = 0
            Vertices(2).Rhw = 1
            Vertices(3).Color = BackgroundColour4.ToArgb
            Vertices(3).X = x
            Vertices(3).Y = y + Height
            Vertices(3).Z = 0
            Vertices(3).Rhw = 1
            D3DDevice.RenderState.ZBufferWriteEnable = False
            D3DDevice.RenderState.ZBufferEnable = False
            D3DDevice.RenderState.CullMode = Cull.None
            D3DDevice.DrawUserPrimitives(PrimitiveType.TriangleFan, 2, Vertices)
        End If
    End Sub

    ' object subs
    Public Sub Render(ByVal Width As Integer, ByVal Height As Integer)
        RenderBackground(Width, Height)
        ' View points draw in list order into their own viewports, so a later one that overlaps an
        ' earlier one draws over it.
        For Each ViewPoint As ViewPoint In ViewPoints
            ViewPoint.Render(Width, Height)
        Next
    End Sub

    Public Sub Process()
        ' When the base Process returns False, the frame is skipped entirely.
        If Not MyBase.Process Then Exit Sub
        D3DDevice.BeginScene()
        Render(Width, Height)
        D3DDevice.EndScene()
        Present()
    End Sub

    Public Sub SetStates(ByVal Shader As LoadedShader, ByVal Colour As Drawing.Color)
        If Shader IsNot Nothing Then
            D3DDevice.RenderState.Lighting = Shader.Lit
            ' Each channel is the product of the shader's diffuse and the given colour. A diffuse
            ' red of 200 with a colour red of 128 gives 200/255 * 128/255 * 255, about 100.4,
            ' which CByte rounds to 100.
            D3DDevice.RenderState.TextureFactor = Drawing.Color.FromArgb(CByte(Shader.Diffuse.A / 255.0R * (Colour.A / 255.0R) * 255), CByte(Shader.Diffuse.R / 255.0R * (Colour.R / 255.0R) * 255), CByte(Shader.Diffuse.G / 255.0R * (Colour.G / 255.0R) * 255), CByte(Shader.Diffuse.B / 255.0R * (Colour.B / 255.0R) * 255)).ToArgb
            ' A shader whose texture was not found binds no texture.
            D3DDevice.SetTexture(0, If(Shader.Texture Is Nothing, Nothing, Shader.Texture.Texture))
            D3DDevice.RenderState.AlphaTestEnable = Shader.AlphaTest
            If Shader.AlphaTest Then
                ' Pixels pass the alpha test when their alpha is at least 127.
                D3DDevice.RenderState.AlphaFunction = Compare.GreaterEqual
                D3DDevice.RenderState.ReferenceAlpha = 127
            End If

            ' Mode 2 adds the source to the destination, mode 1 mixes them by source alpha, and
            ' any other value draws opaque with blending off.
            If Shader.BlendMode = 2 Then
                D3DDevice.RenderState.SourceBlend = Blend.One
                D3DDevice.RenderState.DestinationBlend = Blend.One
                D3DDevice.RenderState.BlendOperation = BlendOperation.Add
                D3DDevice.RenderState.AlphaBlendEnable = True
            ElseIf Shader.BlendMode = 1 Then
                D3DDevice.RenderState.SourceBlend = Blend.SourceAlpha
                D3DDevice.RenderState.DestinationBlend = Blend.InvSourceAlpha
                D3DDevice.RenderState.BlendOperation = BlendOperation.Add
                D3DDevice.RenderState.AlphaBlendEnable = True
            Else 'blendmode=0
                D3DDevice.RenderState.SourceBlend = Blend.One
                D3DDevice.RenderState.DestinationBlend = Blend.Zero
                D3DDevice.RenderState.BlendOperation = BlendOperation.Add
                D3DDevice.RenderState.AlphaBlendEnable = False
            End If

            If Shader.Texture Is Nothing Then ' no textures
                ' Without a texture, stage 0 colour is vertex diffuse times the texture factor,
                ' and stage 1 is off.
                D3DDevice.SetTextureStageState(0, TextureStageStates.ColorArgument1, CInt(TextureArgument.Diffuse))
                D3DDevice.SetTextureStageState(0, TextureStageStates.ColorArgument2, CInt(TextureArgument.TFactor))
                D3DDevice.SetTextureStageState(0, TextureStageStates.ColorOperation, CInt(TextureOperation.Modulate))
                D3DDevice.SetTextureStageState(1, TextureStageStates.ColorOperation, CInt(TextureOperation.Disable))
                ' Alpha is computed in the stages only when the shader blends or alpha-tests;
                ' otherwise it is disabled.
                If Shader.BlendMode = 2 OrElse Shader.BlendMode = 1 OrElse Shader.AlphaTest Then ' this is a transparent mesh or alpha being used
                    D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaArgument1, CInt(TextureArgument.Diffuse))
                    D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaArgument2, CInt(TextureArgument.TFactor))
                    D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaOperation, CInt(TextureOperation.Modulate))
                    D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaOperation, CInt(TextureOperation.Disable))
                Else
                    D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaOperation, CInt(TextureOperation.Disable))
                    D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaOperation, CInt(TextureOperation.Disable))
                End If
            Else ' texture
                ' With a texture, stage 0 is texture times factor, and stage 1 multiplies that by
                ' vertex diffuse.
                D3DDevice.SetTextureStageState(0, TextureStageStates.ColorArgument1, CInt(TextureArgument.TextureColor))
                D3DDevice.SetTextureStageState(0, TextureStageStates.ColorArgument2, CInt(TextureArgument.TFactor))
                D3DDevice.SetTextureStageState(0, TextureStageStates.ColorOperation, CInt(TextureOperation.Modulate))
                D3DDevice.SetTextureStageState(1, TextureStageStates.ColorArgument1, CInt(TextureArgument.Current))
                D3DDevice.SetTextureStageState(1, TextureStageStates.ColorArgument2, CInt(TextureArgument.Diffuse))
                D3DDevice.SetTextureStageState(1, TextureStageStates.ColorOperation, CInt(TextureOperation.Modulate))
                If Shader.BlendMode = 2 OrElse Shader.BlendMode = 1 OrElse Shader.AlphaTest Then ' this is a transparent mesh or alpha being used
                    D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaArgument1, CInt(TextureArgument.TextureColor))
                    D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaArgument2, CInt(TextureArgument.TFactor))
                    D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaOperation, CInt(TextureOperation.Modulate))
                    D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaArgument1, CInt(TextureArgument.Current))
                    D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaArgument2, CInt(TextureArgument.Diffuse))
                    D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaOperation, CInt(TextureOperation.Modulate))
                Else
                    D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaOperation, CInt(TextureOperation.Disable))
                    D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaOperation, CInt(TextureOperation.Disable))
                End If
            End If
        Else
            ' Without a shader, lighting, texture and blending are off, and SelectArg2 outputs the
            ' factor alone. Geometry therefore draws flat in the colour set next (red 255, green
            ' 128, blue 255), and Colour is ignored.
            D3DDevice.RenderState.Lighting = False
            D3DDevice.RenderState.TextureFactor = Drawing.Color.FromArgb(255, 128, 255).ToArgb
            D3DDevice.SetTexture(0, CType(Nothing, BaseTexture))
            D3DDevice.RenderState.AlphaTestEnable = False
            D3DDevice.RenderState.AlphaBlendEnable = False
            D3DDevice.RenderState.SourceBlend = Blend.One
            D3DDevice.RenderState.BlendOperation = BlendOperation.Add
            D3DDevice.RenderState.DestinationBlend = Blend.Zero
            D3DDevice.SetTextureStageState(0, TextureStageStates.ColorArgument2, CInt(TextureArgument.TFactor))
            D3DDevice.SetTextureStageState(0, TextureStageStates.ColorOperation, CInt(TextureOperation.SelectArg2))
            D3DDevice.SetTextureStageState(1, TextureStageStates.ColorOperation, CInt(TextureOperation.Disable))
            D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaOperation, CInt(TextureOperation.Disable))
            D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaOperation, CInt(TextureOperation.Disable))
        End If
    End Sub

    ''' <summary>
    ''' Plain untextured state for flat or vertex-coloured drawing: vertex diffuse times Colour,
    ''' with no lighting, blending or alpha test. The bound texture is left in place, but stage 0
    ''' reads neither its colour nor its alpha.
    ''' </summary>
    Public Sub SetStates(ByVal Colour As Drawing.Color)
        D3DDevice.RenderState.Lighting = False
        D3DDevice.RenderState.TextureFactor = Colour.ToArgb
        D3DDevice.RenderState.AlphaTestEnable = False
        D3DDevice.RenderState.AlphaBlendEnable = False
        D3DDevice.RenderState.SourceBlend = Blend.One
        D3DDevice.RenderState.DestinationBlend = Blend.Zero
        D3DDevice.RenderState.BlendOperation = BlendOperation.Add
        D3DDevice.SetTextureStageState(0, TextureStageStates.ColorArgument1, CInt(TextureArgument.Diffuse))
        D3DDevice.SetTextureStageState(0, TextureStageStates.ColorArgument2, CInt(TextureArgument.TFactor))
        D3DDevice.SetTextureStageState(0, TextureStageStates.ColorOperation, CInt(TextureOperation.Modulate))
        D3DDevice.SetTextureStageState(0, TextureStageStates.AlphaOperation, CInt(TextureOperation.Disable))
        D3DDevice.SetTextureStageState(1, TextureStageStates.ColorOperation, CInt(TextureOperation.Disable))
        D3DDevice.SetTextureStageState(1, TextureStageStates.AlphaOperation, CInt(TextureOperation.Disable))
    End Sub

    Private Sub _3DView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' Screen coordinates from the cursor, matching those read in MouseMove, so the difference
        ' between two reads is the drag distance.
        Dim CursorPos As Drawing.Point = Windows.Forms.Cursor.Position
        ' Slots 0 to 4 stand for the left, right, middle, first extra and second extra buttons;
        ' MouseUp and MouseMove use the same slots.
        If e.Button = Windows.Forms.MouseButtons.Left Then OldCursorPos(0) = CursorPos : Dragging(0) = True
        If e.Button = Windows.Forms.MouseButtons.Right Then OldCursorPos(1) = CursorPos : Dragging(1) = True
        If e.Button = Windows.Forms.MouseButtons.Middle Then OldCursorPos(2) = CursorPos : Dragging(2) = True
        If e.Button = Windows.Forms.MouseButtons.XButton1 Then OldCursorPos(3) = CursorPos : Dragging(3) = True
        If e.Button = Windows.Forms.MouseButtons.XButton2 Then OldCursorPos(4) = CursorPos : Dragging(4) = True
    End Sub

    Private Sub _3DView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then Dragging(0) = False
        If e.Button = Windows.Forms.MouseButtons.Right Then Dragging(1) = False
        If e.Button = Windows.Forms.MouseButtons.Middle Then Dragging(2) = False
        If e.Button = Windows.Forms.MouseButtons.XButton1 Then Dragging(3) = False
        If e.Button = Windows.Forms.MouseButtons.XButton2 Then Dragging(4) = False
    End Sub

    Private Sub _3DView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim CursorPos As Drawing.Point = Windows.Forms.Cursor.Position
        ' Each held button sends its own delta and then updates its own last position: previous
        ' (100, 50) and now (104, 47) give (4, -3).
        If Dragging(0) Then
            If ControlledCamera IsNot Nothing Then ControlledCamera.OnMouseDrag(CursorPos - New Drawing.Size(OldCursorPos(0)), Windows.Forms.MouseButtons.Left)
            OldCursorPos(0) = CursorPos
        End If
        If Dragging(1) Then
            If ControlledCamera IsNot Nothing Then ControlledCamera.OnMouseDrag(CursorPos - New Drawing.Size(OldCursorPos(1)), Windows.Forms.MouseButtons.Right)
            OldCursorPos(1) = CursorPos
        End If
        If Dragging(2) Then
            If ControlledCamera IsNot Nothing Then ControlledCamera.OnMouseDrag(CursorPos - New Drawing.Size(OldCursorPos(2)), Windows.Forms.MouseButtons.Middle)
            OldCursorPos(2) = CursorPos
        End If
        If Dragging(3) Then
            If ControlledCamera IsNot Nothing Then ControlledCamera.OnMouseDrag(CursorPos - New Drawing.Size(OldCursorPos(3)), Windows.Forms.MouseButtons.XButton1)
            OldCursorPos(3) = CursorPos
        End If
        If Dragging(4) Then
            If ControlledCamera IsNot Nothing Then ControlledCamera.OnMouseDrag(CursorPos - New Drawing.Size(OldCursorPos(4)), Windows.Forms.MouseButtons.XButton2)
            OldCursorPos(4) = CursorPos
        End If
    End Sub

    Private Sub _3DView_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Every paint draws and presents a full frame.
        Process()
    End Sub

    Private Sub _3DView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Process()
    End Sub

    Private Sub _3DView_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseWheel
        ' Delta is passed on as Windows Forms gives it, 120 per notch on standard wheels.
        If ControlledCamera IsNot Nothing Then ControlledCamera.OnMouseWheel(e.Delta)
    End Sub

    ''' <summary>
    ''' Five entries each, one per button slot; OldCursorPos(4) declares an upper bound of 4.
    ''' </summary>
    Private Dragging() As Boolean = {False, False, False, False, False}, OldCursorPos(4) As Drawing.Point
    Public OldPrimGroupVertexDeclaration, BillboardVertexDeclaration As VertexDeclaration
    ''' <summary>
    ''' Render draws the view points in this order.
    ''' </summary>
    Public ViewPoints As New List(Of ViewPoint)
    ''' <summary>
    ''' May be Nothing, in which case mouse drags and wheel turns are ignored.
    ''' </summary>
    Public ControlledCamera As Camera

    ' warnings
    Public Event Warning(ByVal Chunk As LoadedChunk, ByVal Message As String)
    Private PendingWarnings As New Queue(Of PendingWarning)
    Public Sub ForgetPendingWarnings()
        ' Drops warnings that are queued but not yet raised; ones already raised are unaffected.
        SyncLock PendingWarnings
            PendingWarnings.Clear()
        End SyncLock
    End Sub
    Private Sub ProcessPendingWarnings()
        Do
            Dim Warning As PendingWarning
            SyncLock PendingWarnings
                ' The lock is held only to dequeue, so handlers run without it and may queue more
                ' warnings.
                If PendingWarnings.Count <= 0 Then Exit Sub
                ' Each queued BeginInvoke drains the whole queue, so later ones can find it empty
                ' and return at once.
                Warning = PendingWarnings.Dequeue
            End SyncLock
            ' This runs on the UI thread, so OnWarning raises the event directly.
            OnWarning(Warning.Chunk, Warning.Message)
        Loop
    End Sub
    Protected Sub OnWarning(ByVal Chunk As LoadedChunk, ByVal Message As String)
        ' Warnings from a loading thread are queued and marshalled to the UI thread, so Warning
        ' handlers always run there.
        If InvokeRequired Then
            SyncLock PendingWarnings
                PendingWarnings.Enqueue(New PendingWarning(Chunk, Message))
            End SyncLock
            BeginInvoke(New Action(AddressOf ProcessPendingWarnings))
        Else
            RaiseEvent Warning(Chunk, Message)
        End If
    End Sub
    Private Class PendingWarning
        Public Chunk As LoadedChunk
        Public Message As String
        Public Sub New(ByVal Chunk As LoadedChunk, ByVal Message As String)
            Me.Chunk = Chunk
            Me.Message = Message
        End Sub
    End Class

End Class
End Namespace
