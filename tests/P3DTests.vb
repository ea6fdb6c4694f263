Imports DalnoZo.Radical
Imports Microsoft.DirectX

Public Class P3DTests
    ''' <summary>
    ''' Serializes a chunk and its children to bytes. The result is both the input for LoadFile and
    ''' the reference for the rewrite comparison.
    ''' </summary>
    Private Shared Function WriteChunk(ByVal Chunk As P3D.Chunk) As Byte()
        Dim MS As New MemoryStream()
        Chunk.Write(MS)
        Return MS.ToArray()
    End Function

    ''' <summary>
    ''' Every pixel has the same colour, so any coordinate a test reads must match it.
    ''' </summary>
    Private Shared Function Solid(ByVal Colour As Color) As Bitmap
        Dim Bitmap As New Bitmap(2, 2)
        For Each P As Point In {New Point(0, 0), New Point(1, 0), New Point(0, 1), New Point(1, 1)}
            Bitmap.SetPixel(P.X, P.Y, Colour)
        Next
        Return Bitmap
    End Function

    ''' <summary>
    ''' A file of every chunk kind the viewer reads, made with the chunk classes themselves.
    ''' </summary>
    Private Shared Function BuildFile() As P3D.Pure3DFileChunk
        Dim Root As New P3D.Pure3DFileChunk(Nothing)
        ' Each typed chunk is given its identifier explicitly, and the loader must map that tag
        ' back to the same class, as the casts in the load test check.
        Dim Texture As New P3D.TextureChunk(Root) With {.Name = "tex", ._Identifier = P3D.Chunk.Identifier.Texture}
        Texture.SetBitmap(Solid(Color.Red))
        Dim Shader As New P3D.ShaderChunk(Root) With {.Name = "shd", .PddiShaderName = "simple", ._Identifier = P3D.Chunk.Identifier.Shader}
        Shader.SetTextureParam("TEX", "tex")
        Dim Glyphs As New P3D.TextureGlyphListChunk(Root)
        ' The dictionary key is the glyph code, which is how the test later finds it with
        ' Glyphs(65).
        Glyphs.Glyphs.Add(65, New P3D.TextureGlyphListChunk.Glyph With {.Code = 65, .Width = 8, .TopRight = New Vector2(1, 1)})

        Dim Mesh As New P3D.MeshChunk(Root) With {.Name = "mesh", ._Identifier = P3D.Chunk.Identifier.Mesh}
        ' The last argument is 0 here and 1 for the triangle strip built in the OBJ test.
        Dim Prims As New P3D.OldPrimGroupChunk(Mesh, 0, "shd", 0)
        ' The highest Y among these positions is 2, which the load test expects as the bounding
        ' box's High.Y.
        Prims.Children.Add(New P3D.PositionListChunk(Prims, {New Vector3(0, 0, 0), New Vector3(1, 0, 0), New Vector3(0, 2, 0)}))
        Prims.Children.Add(New P3D.IndexListChunk(Prims, {0UI, 1UI, 2UI}))
        Mesh.Children.Add(Prims)
        ' Bounds are computed only after the prim group is attached, so the box covers these three
        ' positions.
        Mesh.UpdateBounds()

        Dim Skeleton As New P3D.SkeletonChunk(Root) With {.Name = "skel", ._Identifier = P3D.Chunk.Identifier.Skeleton}
        ' DirectX matrices keep translation in the fourth row, so Z = 3 is read back from M43.
        Skeleton.Children.Add(New P3D.SkeletonJointChunk(Skeleton) With {.Name = "j", .TwistAxis = 2, .RestPose = Matrix.Translation(New Vector3(1, 2, 3)), ._Identifier = P3D.Chunk.Identifier.SkeletonJoint})

        Dim Drawable As New P3D.CompositeDrawableChunk(Root) With {.Name = "cd", .SkeletonName = "skel", ._Identifier = P3D.Chunk.Identifier.CompositeDrawable}
        Dim Skins As New P3D.CompositeDrawableSkinListChunk(Drawable) With {._Identifier = P3D.Chunk.Identifier.CompositeDrawableSkinList}
        ' The skin is named after the mesh chunk "mesh".
        Dim Skin As New P3D.CompositeDrawableSkinChunk(Skins) With {.Name = "mesh", .IsTranslucent = 1, ._Identifier = P3D.Chunk.Identifier.CompositeDrawableSkin}
        Skin.Children.Add(New P3D.CompositeDrawableSortOrderChunk(Skin) With {.SortOrder = 0.5, ._Identifier = P3D.Chunk.Identifier.CompositeDrawableSortOrder})
        Skins.Children.Add(Skin)
        Dim Props As New P3D.CompositeDrawablePropListChunk(Drawable) With {._Identifier = P3D.Chunk.Identifier.CompositeDrawablePropList}
        Props.Children.Add(New P3D.CompositeDrawablePropChunk(Props) With {.Name = "hat", .SkeletonJointID = 7, ._Identifier = P3D.Chunk.Identifier.CompositeDrawableProp})
        Drawable.Children.AddRange({Skins, Props})

        ' "l1.p3d" is six characters plus two nulls, which is the eight-byte Data length the load
        ' test checks.
        Dim Locator As New P3D.HitAndRunLocatorChunk(Root) With {.Name = "loc", .LocatorType = 5, .Data = Text.Encoding.ASCII.GetBytes("l1.p3d" & ChrW(0) & ChrW(0)), .Position = New Vector3(4, 5, 6), ._Identifier = P3D.Chunk.Identifier.HitAndRunLocator}

        Dim Scenegraph As New P3D.NamedDataChunk(Root) With {.Name = "sg", .Unknown = {1, 0, 0, 0}, ._Identifier = P3D.Chunk.Identifier.Scenegraph}
        ' This root carries no payload of its own and holds the branch. The load test reaches it
        ' as Scenegraph.Children(0).
        Dim SgRoot As New P3D.DataChunk(Scenegraph, P3D.Chunk.Identifier.OldScenegraphRoot, {})
        Dim Branch As New P3D.OldScenegraphBranchChunk(SgRoot) With {.Name = "root", ._Identifier = P3D.Chunk.Identifier.OldScenegraphBranch}
        ' The translation Y of 9 lands in M42.
        Dim Transform As New P3D.OldScenegraphTransformChunk(Branch) With {.Name = "t", .Transform = Matrix.Translation(New Vector3(0, 9, 0)), ._Identifier = P3D.Chunk.Identifier.OldScenegraphTransform}
        Transform.Children.Add(New P3D.OldScenegraphDrawableChunk(Transform) With {.Name = "d", .DrawableName = "cd", .IsTranslucent = 1, ._Identifier = P3D.Chunk.Identifier.OldScenegraphDrawable})
        Branch.Children.Add(Transform)
        SgRoot.Children.Add(Branch)
        Scenegraph.Children.Add(SgRoot)

        ' No chunk class handles this identifier, so after loading it must come back as a plain
        ' DataChunk with its three bytes intact.
        Dim Unknown As New P3D.DataChunk(Root, CType(&H7777777UI, P3D.Chunk.Identifier), {1, 2, 3})
        ' This order fixes the indexes C(0) to C(8) that the load test reads.
        Root.Children.AddRange({Texture, Shader, Glyphs, Mesh, Skeleton, Drawable, Locator, Scenegraph, Unknown})
        Return Root
    End Function

    <Fact> Public Sub LoadFileGivesTypedTreeAndWritesSameBytes()
        Dim Bytes As Byte() = WriteChunk(BuildFile())
        Dim Root As P3D.Chunk = P3D.LoadFile(New MemoryStream(Bytes))
        Assert.IsType(Of P3D.Pure3DFileChunk)(Root)
        Dim C As P3D.Chunk() = Root.GetChildren()
        ' TextureChunk.SetBitmap created an ImageChunk child carrying the texture's name.
        Assert.Equal("tex", CType(C(0), P3D.TextureChunk).GetChildOfType(Of P3D.ImageChunk)(P3D.Chunk.Identifier.Image).Name)
        Assert.Equal("tex", CType(C(1), P3D.ShaderChunk).GetTextureParam("TEX", Nothing))
        Assert.Equal(8.0F, CType(C(2), P3D.TextureGlyphListChunk).Glyphs(65).Width)
        Dim Prims As P3D.OldPrimGroupChunk = CType(C(3), P3D.MeshChunk).GetOldPrimGroups().Single()
        Assert.Equal(3UI, Prims.NumVertices)
        Assert.Equal(2.0F, C(3).GetChildOfType(Of P3D.BoundingBoxChunk)(P3D.Chunk.Identifier.BBox).High.Y)
        Dim Joint As P3D.SkeletonJointChunk = C(4).GetChildOfType(Of P3D.SkeletonJointChunk)(P3D.Chunk.Identifier.SkeletonJoint, "j")
        Assert.Equal(3.0F, Joint.RestPose.M43)
        Assert.Equal(2, Joint.TwistAxis)
        ' This is an implicit narrowing from Chunk, so it fails at run time if the loader built
        ' any other class.
        Dim Drawable As P3D.CompositeDrawableChunk = C(5)
        Assert.Equal("skel", Drawable.SkeletonName)
        Dim Skin As P3D.CompositeDrawableSkinChunk = Drawable.GetChildOfType(Of P3D.CompositeDrawableSkinListChunk)(P3D.Chunk.Identifier.CompositeDrawableSkinList).Children(0)
        Assert.Equal(0.5F, Skin.GetChildOfType(Of P3D.CompositeDrawableSortOrderChunk)(P3D.Chunk.Identifier.CompositeDrawableSortOrder).SortOrder)
        Dim Prop As P3D.CompositeDrawablePropChunk = Drawable.GetChildOfType(Of P3D.CompositeDrawablePropListChunk)(P3D.Chunk.Identifier.CompositeDrawablePropList).Children(0)
        Assert.Equal(7UI, Prop.SkeletonJointID)
        Dim Locator As P3D.HitAndRunLocatorChunk = C(6)
        Assert.Equal(5UI, Locator.LocatorType)
        Assert.Equal(8, Locator.Data.Length)
        Assert.Equal(6.0F, Locator.Position.Z)
        Dim Scenegraph As P3D.NamedDataChunk = C(7)
        Assert.Equal("sg", Scenegraph.Name)
        Dim Branch As P3D.OldScenegraphBranchChunk = Scenegraph.Children(0).GetChildOfType(Of P3D.OldScenegraphBranchChunk)(P3D.Chunk.Identifier.OldScenegraphBranch, "root")
        Dim Transform As P3D.OldScenegraphTransformChunk = Branch.Children(0)
        Assert.Equal(9.0F, Transform.Transform.M42)
        Assert.Equal("cd", CType(Transform.Children(0), P3D.OldScenegraphDrawableChunk).DrawableName)
        Assert.IsType(Of P3D.DataChunk)(C(8))
        Assert.Equal(New Byte() {1, 2, 3}, CType(C(8), P3D.DataChunk).Unknown)
        ' Rewriting the loaded tree must reproduce the original bytes exactly, so every chunk
        ' class has to read back every field it writes.
        Assert.Equal(Bytes, WriteChunk(Root))
    End Sub

    <Fact> Public Sub LoadFileRefusesCompressedHeader()
        Dim Bytes As Byte() = {&H50, &H33, &H44, &H5A, 0, 0, 0, 0}
        ' xUnit's Assert.Throws requires the exact type Exception, not a subclass of it.
        Assert.Throws(Of Exception)(Sub() P3D.LoadFile(New MemoryStream(Bytes)))
    End Sub

    <Fact> Public Sub ImageTextureAndSpriteGetAndSetBitmaps()
        Dim Image As New P3D.ImageChunk(Nothing, Solid(Color.Red), "img")
        Assert.Equal(Color.Red.ToArgb(), Image.GetBitmap().GetPixel(1, 1).ToArgb())
        Image.SetBitmap(Solid(Color.Blue))
        Assert.Equal(Color.Blue.ToArgb(), Image.GetBitmap().GetPixel(0, 0).ToArgb())
        ' An 8bpp indexed bitmap sets Palettized to 1, both through the constructor and through
        ' SetBitmap.
        Dim Indexed As New Bitmap(2, 2, Imaging.PixelFormat.Format8bppIndexed)
        Assert.Equal(1UI, New P3D.ImageChunk(Nothing, Indexed, "p").Palettized)
        Image.SetBitmap(Indexed)
        Assert.Equal(1UI, Image.Palettized)

        ' One DXT1 block: colour 0 red, colour 1 blue; pixel (1, 0) takes colour 1.
        Dim DDS As New MemoryStream()
        Dim W As New BinaryWriter(DDS)
        ' DDS magic, header size 124, flags, then height 4 and width 4. The next 56 zero bytes
        ' cover the remaining header fields up to the pixel format.
        W.Write(&H20534444UI) : W.Write(124) : W.Write(&H1007) : W.Write(4) : W.Write(4)
        ' The pixel format is 32 bytes long, with flag 4 marking a FourCC code.
        W.Write(New Byte(55) {}) : W.Write(32) : W.Write(4) : W.Write(Text.Encoding.ASCII.GetBytes("DXT1"))
        ' In 5-6-5 form, &HF800 is pure red and &H1F is pure blue. The index word 4 is binary 100:
        ' pixel (0,0) gets index 0 and pixel (1,0) gets index 1.
        W.Write(New Byte(39) {}) : W.Write(CUShort(&HF800)) : W.Write(CUShort(&H1F)) : W.Write(4UI)
        Dim DDSImage As New P3D.ImageChunk(Nothing) With {.Format = 10}
        DDSImage.Children.Add(New P3D.ImageDataChunk(DDSImage) With {.ImageData = DDS.ToArray(), ._Identifier = P3D.Chunk.Identifier.ImageData})
        Dim Decoded As Bitmap = DDSImage.GetBitmap()
        Assert.Equal(Color.Red.ToArgb(), Decoded.GetPixel(0, 0).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), Decoded.GetPixel(1, 0).ToArgb())

        Dim Texture As New P3D.TextureChunk(Nothing) With {.Name = "tex"}
        Texture.SetBitmap(Solid(Color.Lime))
        Assert.Equal(Color.Lime.ToArgb(), Texture.GetBitmap().GetPixel(1, 0).ToArgb())
        ' The width comes from the 2×2 bitmap.
        Assert.Equal(2UI, Texture.Width)
        Dim Made As New P3D.TextureChunk(Nothing, Solid(Color.Lime)) With {.Name = "made"}
        ' The clone keeps the image data, so the copy still decodes to lime.
        Assert.Equal(Color.Lime.ToArgb(), CType(Made.Clone(), P3D.TextureChunk).GetBitmap().GetPixel(0, 1).ToArgb())

        Dim Sprite As New P3D.SpriteChunk(Nothing) With {.Name = "spr"}
        Sprite.SetBitmap(Solid(Color.Red))
        ' A second SetBitmap replaces the image instead of adding one, so ImageCount stays 1.
        Sprite.SetBitmap(Solid(Color.Blue))
        Assert.Equal(1UI, Sprite.ImageCount)
        Assert.Equal(Color.Blue.ToArgb(), Sprite.GetBitmap().GetPixel(1, 1).ToArgb())
        Dim MadeSprite As New P3D.SpriteChunk(Nothing, Solid(Color.Red)) With {.Name = "made", .Shader = "shd"}
        Assert.Equal(Color.Red.ToArgb(), CType(MadeSprite.Clone(), P3D.SpriteChunk).GetBitmap().GetPixel(1, 0).ToArgb())

        ' Two 2x2 images tile a 4x2 sprite left to right; each keeps its place.
        Sprite.Children.Clear()
        Sprite.Children.Add(New P3D.ImageChunk(Sprite, Solid(Color.Red), "a"))
        Sprite.Children.Add(New P3D.ImageChunk(Sprite, Solid(Color.Blue), "b"))
        Sprite.ImageWidth = 4
        Dim Tiled As Bitmap = Sprite.GetBitmap()
        ' Pixel (0,1) lies in the first 2-wide tile and pixel (3,0) in the second.
        Assert.Equal(Color.Red.ToArgb(), Tiled.GetPixel(0, 1).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), Tiled.GetPixel(3, 0).ToArgb())
    End Sub

    <Fact> Public Sub ParametersAndStringsSurviveAWriteAndReload()
        Dim Shader As New P3D.ShaderChunk(Nothing) With {.Name = "s", .PddiShaderName = "simple", ._Identifier = P3D.Chunk.Identifier.Shader}
        Shader.SetIntParam("BLMD", 1)
        ' Setting the same name again overwrites the value. The final assertion therefore counts
        ' three parameters, not four.
        Shader.SetIntParam("BLMD", 3)
        Shader.SetFloatParam("SHIN", 1.5)
        Shader.SetColourParam("DIFF", Color.Red)
        Shader = Shader.Clone()
        Assert.Equal(3UI, Shader.GetIntParam("BLMD", 0))
        Assert.Equal(1.5F, Shader.GetFloatParam("SHIN", 0))
        Assert.Equal(Color.Red.ToArgb(), Shader.GetColourParam("DIFF", Color.Empty).ToArgb())
        ' A parameter that is not present returns the supplied default.
        Assert.Equal(9UI, Shader.GetIntParam("NONE", 9))
        Assert.Equal(3, Shader.Children.Count)

        Dim Attributes As New P3D.GameAttrChunk(Nothing) With {.Name = "a", ._Identifier = P3D.Chunk.Identifier.GameAttr}
        Attributes.SetIntParam("Lives", 4)
        Assert.Equal(4UI, CType(Attributes.Clone(), P3D.GameAttrChunk).GetIntParam("Lives"))

        Dim Language As New P3D.FrontendLanguageChunk(Nothing) With {.Name = "E", .Modulo = 1000, .Buffer = "Hi" & ChrW(0) & "Yo" & ChrW(0), ._Identifier = P3D.Chunk.Identifier.FrontendLanguage}
        ' Hashes(i) pairs with Offsets(i). The hashes come from the chunk's own GetNameHash, so a
        ' lookup by name finds the matching offset.
        Language.Hashes.AddRange({Language.GetNameHash("A"), Language.GetNameHash("B")})
        ' Offset 6 is where "Yo" starts if each character takes two bytes, since "Hi" plus its
        ' terminator is three characters.
        Language.Offsets.AddRange({0UI, 6UI})
        Language = Language.Clone()
        Assert.Equal("Yo", Language.LookupString("B"))
        Assert.Equal("Hi", Language.LookupString("A"))
        ' A name whose hash is not listed gives Nothing.
        Assert.Null(Language.LookupString("C"))

        ' Both the entry longer than 128 characters and the short one must come back unchanged.
        Dim History As New P3D.HistoryChunk(Nothing) With {.History = {New String("h"c, 130), "end"}, ._Identifier = P3D.Chunk.Identifier.History}
        Assert.Equal(History.History, CType(History.Clone(), P3D.HistoryChunk).History)
        ' The clone keeps its concrete type.
        Assert.IsType(Of P3D.WeightListChunk)(New P3D.WeightListChunk(Nothing, {New Vector3(1, 0, 0)}).Clone())
    End Sub

    <Fact> Public Sub MeshesAndCollisionConvertToAndFromOBJ()
        Dim OBJ As New Model()
        For Each P As Vector3 In {New Vector3(1, 0, 0), New Vector3(2, 0, 0), New Vector3(2, 1, 0), New Vector3(1, 1, 0)}
            OBJ.VertexPositions.Add(New Model.VertexPosition(P))
        Next
        OBJ.VertexNormals.Add(New Vector3(1, 0, 0))
        Dim Quad As New Model.Face(OBJ, {"g"}, "m")
        For i As Integer = 1 To 4
            Quad.Vertices.Add(New Model.Vertex(Quad, i, 0, 1, 0))
        Next
        OBJ.Faces.Add(Quad)

        Dim Mesh As New P3D.MeshChunk(Nothing) With {.Name = "mesh"}
        Mesh.LoadFromOBJ(OBJ)
        Dim Prims As P3D.OldPrimGroupChunk = Mesh.GetOldPrimGroups().Single()
        Assert.Equal("m", Prims.ShaderName)
        ' The quad is split into two triangles, giving six vertices.
        Assert.Equal(6UI, Prims.NumVertices)
        ' Loading negates X, so OBJ positions 1 to 2 become -1 to -2, and the normal's X of 1
        ' becomes -1.
        Assert.Equal(-1.0F, Prims.GetPositionList().Positions.Max(Function(P) P.X))
        Assert.Equal(-1.0F, Prims.GetNormalList().Normals(0).X)
        ' The OBJ has no texture coordinates, so no UV list is created.
        Assert.Null(Prims.GetUVList())
        Assert.NotNull(Mesh.GetChildOfType(Of P3D.BoundingSphereChunk)(P3D.Chunk.Identifier.BSphere))

        Dim Back As New Model()
        Mesh.ConvertToOBJ(Back)
        ' Converting back flips X again, so the maximum is 2. The two faces are grouped under the
        ' mesh name.
        Assert.Equal(2, Back.Faces.Count)
        Assert.Equal("mesh", Back.Faces(0).Groups.Single())
        Assert.Equal(2.0F, Back.VertexPositions.Max(Function(P) P.Position.X))

        ' A triangle strip of four vertices gives two faces.
        Dim Strip As New P3D.OldPrimGroupChunk(Nothing, 0, "s", 1)
        ' Four positions in strip order yield triangles (0,1,2) and (1,2,3).
        Strip.Children.Add(New P3D.PositionListChunk(Strip, OBJ.VertexPositions.Select(Function(P) P.Position).ToArray()))
        Dim StripOBJ As New Model()
        Strip.ConvertToOBJ(StripOBJ, {"s"})
        Assert.Equal(2, StripOBJ.Faces.Count)

        ' Two triangles, (0,1,2) and (0,2,3), with one normal for each face.
        Dim Ground As New P3D.GroundCollisionChunk(Nothing) With {.Indices = {0UI, 1UI, 2UI, 0UI, 2UI, 3UI}, .Positions = StripOBJ.VertexPositions.Select(Function(P) P.Position).ToArray(), .Normals = {New Vector3(0, 0, 1), New Vector3(0, 0, -1)}}
        Dim GroundOBJ As New Model()
        Ground.ConvertToOBJ(GroundOBJ, {"ground"})
        ' OBJ indexes are 1-based. The second face uses normal 2, and its third vertex is position
        ' 3 in 0-based terms, written as 4.
        Assert.Equal(2, GroundOBJ.Faces(1).Vertices(0).NormalIndex)
        Assert.Equal(4, GroundOBJ.Faces(1).Vertices(2).PositionIndex)
    End Sub

    <Fact> Public Sub EnvironmentFindsChunksAcrossGroups()
        ' A unique temporary folder keeps runs apart, and the Finally block removes it.
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "P3DTests" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Try
            For Each Name As String In {"one", "two"}
                Dim File As New P3D.Pure3DFileChunk(Nothing)
                File.Children.Add(New P3D.ShaderChunk(File) With {.Name = Name, .PddiShaderName = "simple", ._Identifier = P3D.Chunk.Identifier.Shader})
                IO.File.WriteAllBytes(Path.Combine(Folder, Name & ".p3d"), WriteChunk(File))
            Next
            Dim Environment As New P3D.Environment()
            Environment.LoadChunk(Path.Combine(Folder, "one.p3d"), "first")
            ' With no group name given, the group becomes the file name, as the check on Group
            ' shows.
            Environment.LoadChunk(Path.Combine(Folder, "two.p3d"))
            Dim Group As String = Nothing
            ' Group is passed by reference and receives the name of the group the chunk was found
            ' in.
            Dim Found As P3D.ShaderChunk = Environment.GetChildOfType(Of P3D.ShaderChunk)(Group, P3D.Chunk.Identifier.Shader, "two")
            Assert.Equal("simple", Found.PddiShaderName)
            Assert.Equal("two.p3d", Group)
            Assert.Equal(2, Environment.GetChildrenOfType(Of P3D.ShaderChunk)(P3D.Chunk.Identifier.Shader).Length)
            ' The group was loaded as "first" and reset as "FIRST", so names match
            ' case-insensitively, and shader "one" disappears with its group.
            Environment.Reset("FIRST")
            Assert.Null(Environment.GetChildOfType(Of P3D.ShaderChunk)(P3D.Chunk.Identifier.Shader, "one"))
        Finally
            Directory.Delete(Folder, True)
        End Try
    End Sub
End Class
