' Reads and writes a tree of binary chunks. Each chunk starts with a 32-bit identifier, a
' header-section size and a total size, and texture, image, sprite and font chunks get typed
' access to their fields and pixels. LoadFile and LoadSubChunk pick a class for each identifier
' through GetChunkType and build it by reflection. Its Read then fills the header through
' ReadHeader and recurses into children through ReadChildren. Write reverses this, writing
' placeholder sizes and patching them once WriteHeader and the children are out, and Clone reuses
' that round trip. TextureChunk and SpriteChunk hold ImageChunk children, which hold an
' ImageDataChunk with the encoded bytes, so bitmap get and set calls travel down that chain.
Imports System.IO

Namespace DalnoZo.Radical
    Partial Public NotInheritable Class P3D
        ''' <summary>
        ''' Peeks the first four bytes to reject the compressed signature, then rewinds so the root
        ''' chunk is parsed from its own identifier. The stream must be seekable and positioned at
        ''' the start of the file data, and the returned root has no parent.
        ''' </summary>
        Public Shared Function LoadFile(ByVal Stream As Stream) As Chunk
            Dim BR As New BinaryReader(Stream)

            Dim Header As UInteger = BR.ReadUInt32()
            If Header = &H5A443350 Then
                Throw New Exception("Compressed P3D files are not supported.")
            End If

            Stream.Seek(-4, SeekOrigin.Current)
            Return LoadSubChunk(Nothing, Stream)
        End Function

        ''' <summary>
        ''' Parses one chunk, with all of its children, from the current stream position. The
        ''' identifier is only peeked and the stream rewound, because Read reads it again as part of
        ''' the 12-byte prefix. When GetChunkType yields no class, Nothing is returned and the
        ''' stream is left at the chunk start.
        ''' </summary>
        Public Shared Function LoadSubChunk(ByVal ParentChunk As Chunk, ByVal Stream As Stream) As Chunk
            Dim BR As New BinaryReader(Stream)

            Dim ChunkID As Chunk.Identifier = BR.ReadUInt32()
            Stream.Seek(-4, SeekOrigin.Current)

            Dim ChunkType As Type = GetChunkType(ChunkID)
            If ChunkType Is Nothing Then Return Nothing

            ' Every chunk class needs a public constructor taking only the parent Chunk. The
            ' parent is handed in so each node keeps a link back up the tree.
            Dim Info As Reflection.ConstructorInfo = ChunkType.GetConstructor(New Type() {GetType(Chunk)})
            Dim Result As Chunk = Info.Invoke(New Object() {ParentChunk})
            Dim ChunkStart As Long = Stream.Position

            ' If the typed parse throws, including the position check in Read, the typed instance
            ' is discarded. The chunk is then parsed again from its start as a DataChunk, so
            ' loading continues past a header this class cannot read.
            Try
                Result.Read(Stream)
            Catch ex As Exception
                Stream.Seek(ChunkStart, SeekOrigin.Begin)
                Result = New DataChunk(ParentChunk)
                Result.Read(Stream)
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Base of every chunk, holding the identifier, the parent link and the ordered child list,
        ''' and doing the shared framing in Read and Write. Subclasses normally override only
        ''' ReadHeader and WriteHeader, which must agree on field order.
        ''' </summary>
        Public MustInherit Class Chunk
            Implements ICloneable
            Implements IChunk

            ''' <summary>
            ''' Values are the raw 32-bit words found at the start of each chunk. LoadSubChunk
            ''' passes the word it reads to GetChunkType to choose a class, and Write emits the
            ''' member's value unchanged.
            ''' </summary>
            Public Enum Identifier As UInteger
                Texture = &H19000
                TextureGlyphList = &H22001
                Image = &H19001
                ImageData = &H19002
                TextureGroup = &H3000110
                LightGroup = &H2380
                Shader = &H11000
                Scenegraph = &H120100
                Camera = &H2200
                Mesh = &H10000
                StaticWorldMesh = &H3F00000
                StaticMeshCollision = &H3F00001
                WorldSky = &H3F0000B
                WorldInfo = &H3F00004

                ExportInfo = &H7030
                ExportInfoNamedString = &H7031
                ExportInfoNamedInt = &H7032

                Light = &H13000
                GameAttr = &H12000
                GameAttrIntParam = &H12001
                ParticleSystem = &H1580C
                OldParticleSystem = &H15800
                FrontendProject = &H18000
                Sprite = &H19005
                TextureFont = &H22000
                ExpressionGroup = &H21001
                ExpressionMixer = &H21002
                Animation = &H121000
                AnimationGroupList = &H121002
                AnimationGroup = &H121001
                Skeleton = &H4500
                Skeleton2 = &H23000
                FrameController = &H121201
                OldFrameController = &H121200
                MultiController = &H48A0
                MultiControllerTracks = &H48A1
                MultiController2 = &H121202
                TristripAnimation = &H3001001
                CompositeDrawable = &H4512
                CompositeDrawable2 = &H123000
                CompositeDrawableProp = &H4516
                CompositeDrawableSkin = &H4515
                CompositeDrawableSkinList = &H4513
                CompositeDrawablePropList = &H4514
                CompositeDrawableSortOrder = &H4519
                CompositeDrawableEffectList = &H4517
                CompositeDrawableEffect = &H4518
                Skin = &H10001
                Locator = &H14000
                HitAndRunLocator = &H3000005
                Trigger = &H3000006
                Locator2Matrix = &H300000C
                PhysicsObject = &H7011000
                CollisionObject = &H7010000
                CollisionVolumeOwner = &H7010021
                CollisionVolumeOwnerName = &H7010022
                CollisionVolume = &H7010001
                CollisionAABB = &H7010006
                CollisionOBB = &H7010004
                CollisionVector = &H7010007
                CollisionCylinder = &H7010003
                CollisionSphere = &H7010002
                CollisionObjectAttribute = &H7010023
                FrontendTextBible = &H1800D
                FrontendLanguage = &H1800E
                OldSpriteEmitter = &H15806
                OldBaseEmitter = &H15805
                OldParticleAnimation = &H15808
                OldEmitterAnimation = &H15809
                OldGeneratorAnimation = &H1580A
                BillboardQuadGroup = &H17006
                OldBillboardQuadGroup = &H17002
                History = &H7000
                MeshStats = &H1001D
                WallCollisionContainer = &H3F00007
                GroundCollision = &H3F00003
                WallCollision = &H3000000
                UnknownObjectEffects = &H3001000
                WorldMesh = &H3F0000C
                DynamicMesh = &H3F00008
                StaticWorldProp = &H3F0000A
                BreakableWorldProp = &H3F00002
                BreakableWorldProp2 = &H3F0000E
                PathNode = &H300000B
                RoadNode = &H3000003
                CarCameraData = &H3000100
                UnknownPropInstanceList = &H3000008
                UnknownGroundEffects = &H15801
                UnknownCollisionEffect = &H3000600

                OldPrimGroup = &H10002
                PrimGroup = &H10020
                BBox = &H10003
                BSphere = &H10004
                RenderStatus = &H10017
                VertexShader = &H10011
                PositionList = &H10005
                PackedNormalList = &H10010
                NormalList = &H10006
                ColourList = &H10008
                UVList = &H10007
                IndexList = &H1000A
                MatrixList = &H1000B
                WeightList = &H1000C
                MatrixPalette = &H1000D

                OldScenegraphRoot = &H120101
                OldScenegraphBranch = &H120102
                OldScenegraphTransform = &H120103
                OldScenegraphDrawable = &H120107
                OldScenegraphSortOrder = &H12010A
                SortOrder = &H122000

                ShaderTextureParam = &H11002
                ShaderIntParam = &H11003
                ShaderFloatParam = &H11004
                ShaderColourParam = &H11005

                SkeletonJoint = &H4501
                SkeletonJointMirrorMap = &H4503
                SkeletonJointBonePreserve = &H4504

                OldBillboardQuad = &H17001
                OldBillboardDisplayInfo = &H17003
                OldBillboardPerspectiveInfo = &H17004

                PhysicsJoint = &H7011020
                PhysicsVector = &H7011002
                PhysicsInertiaMatrix = &H7011001

                AnimatedObject = &H20001

                StatePropDataV1 = &H8020000
                StatePropStateDataV1 = &H8020001
                StatePropEventData = &H8020004
                StatePropCallbackData = &H8020005
                StatePropVisibilitiesData = &H8020002
                StatePropFrameControllerData = &H8020003

                OldVertexAnimKeyFrame = &H121304
                OldVectorOffsetList = &H121301
                OldParticleInstancingInfo = &H1580B

                AnimationSize = &H121004

                IntChannel = &H12110E
                Float1Channel = &H121100
                ChannelInterpolationMode = &H121110
                Vector2DOFChannel = &H121103
                Vector3DOFChannel = &H121104
                QuaternionChannel = &H121105

                ''' <summary>
                ''' The UI suffix is required because this value is above the signed 32-bit range
                ''' and could not otherwise be a UInteger constant.
                ''' </summary>
                Pure3DFile = &HFF443350UI

                FrontendPage = &H18002
                FrontendLayer = &H18003
                FrontendPolygon = &H18009
                FrontendImageResource = &H18100
                FrontendPure3DResource = &H18101
                FrontendScreen = &H18001
                FrontendTextBibleResource = &H18105
                FrontendTextStyleResource = &H18104
                FrontendPure3DObject = &H18008
                FrontendGroup = &H18004
                FrontendMultiText = &H18007
                FrontendMultiSprite = &H18006
                FrontendStringTextBible = &H1800B
                FrontendStringHardCoded = &H1800C
            End Enum

            ''' <summary>
            ''' Set once by the constructor, and Nothing for a root loaded by LoadFile and for the
            ''' copy returned by Clone.
            ''' </summary>
            Public ParentChunk As Chunk
            Public Tag As Object
            ''' <summary>
            ''' Filled from the stream by Read or set by a subclass constructor, and emitted first
            ''' by Write. The child lookups compare against this value rather than the .NET type.
            ''' </summary>
            Public _Identifier As Identifier

            ''' <summary>
            ''' Kept in stream order: ReadChildren appends children as they are found and
            ''' WriteChildren writes them back in list order.
            ''' </summary>
            Public Children As New List(Of Chunk)

            Public Function GetChildren() As Chunk() Implements IChunk.GetChildren
                Return Me.Children.ToArray()
            End Function

            ''' <summary>
            ''' Collects each direct child whose identifier equals Type and, when Name is not
            ''' Nothing, whose GetName equals Name. Only direct children are searched, and each
            ''' match is converted to T as it is added, so the result keeps the order of Children.
            ''' </summary>
            Public Function GetChildrenOfType(Of T As Chunk)(ByVal Type As Identifier, Optional ByVal Name As String = Nothing) As T() Implements IChunk.GetChildrenOfType
                Dim Index As Integer = 0
                Dim Result As New List(Of T)

                While Index < Children.Count
                    Dim Child As Chunk = Children(Index)
                    If Child._Identifier = Type Then
                        If Name Is Nothing OrElse Name = Child.GetName() Then
                            Result.Add(Child)
                        End If
                    End If

                    Index += 1
                End While

                Return Result.ToArray()
            End Function

            ''' <summary>
            ''' Applies the same test as GetChildrenOfType but returns the first match in list
            ''' order. It returns Nothing when none matches, which callers such as GetImageData use
            ''' to detect a missing child.
            ''' </summary>
            Public Function GetChildOfType(Of T As Chunk)(ByVal Type As Identifier, Optional ByVal Name As String = Nothing) As T Implements IChunk.GetChildOfType
                Dim Index As Integer = 0
                While Index < Children.Count
                    Dim Child As Chunk = Children(Index)
                    If Child._Identifier = Type Then
                        If Name Is Nothing OrElse Name = Child.GetName() Then
                            Return Child
                        End If
                    End If

                    Index += 1
                End While

                Return Nothing
            End Function

            ''' <summary>
            ''' Loads sibling chunks until the stream reaches ChunkEnd, the absolute end offset
            ''' computed by Read. Each LoadSubChunk call consumes one whole child with its
            ''' descendants, so the position advances by that child's total size.
            ''' </summary>
            Public Overridable Sub ReadChildren(ByVal Stream As Stream, ByVal ChunkEnd As Long)
                While Stream.Position < ChunkEnd
                    Dim ChildChunk As Chunk = LoadSubChunk(Me, Stream)
                    Me.Children.Add(ChildChunk)
                End While
            End Sub

            ''' <summary>
            ''' The prefix holds the identifier, then the size up to the end of the header section,
            ''' then the total size including children, both counted from the chunk start.
            ''' ReadHeader gets the header size minus the 12 prefix bytes. A chunk at 100 with sizes
            ''' 40 and 200 has a 28-byte header that must end at 140, and its children are read from
            ''' 140 up to 300.
            ''' </summary>
            Public Overridable Sub Read(ByVal Stream As Stream)
                Dim BR As New BinaryReader(Stream)

                Dim ChunkStart As Long = Stream.Position
                Me._Identifier = BR.ReadUInt32()
                Dim Length As UInteger = BR.ReadUInt32()
                Dim ChildrenStart As UInteger = BR.ReadUInt32()

                ReadHeader(Stream, Length - 12)

                ' A ReadHeader that consumed more or fewer bytes than the declared header size
                ' makes this throw. LoadSubChunk turns that into the DataChunk fallback.
                If Stream.Position <> ChunkStart + Length Then
                    Throw New Exception("Stream position differs from expected.")
                End If

                Dim ChunkEnd As Long = ChunkStart + ChildrenStart
                ReadChildren(Stream, ChunkEnd)
            End Sub

            ''' <summary>
            ''' Chunk types share no Name member, so reflection looks for a public field called Name
            ''' first and a public property second. It returns Nothing when the type has neither,
            ''' and the child lookups use this for their name filter.
            ''' </summary>
            Public Function GetName() As String
                Dim Type As Type = Me.GetType()
                Dim nameFld As Reflection.FieldInfo = Type.GetField("Name")

                If nameFld IsNot Nothing Then
                    Return CStr(nameFld.GetValue(Me))
                Else
                    Dim nameProp As Reflection.PropertyInfo = Type.GetProperty("Name")

                    If nameProp IsNot Nothing Then
                        Return CStr(nameProp.GetValue(Me, New Object() {}))
                    Else
                        Return Nothing
                    End If
                End If
            End Function

            ''' <summary>
            ''' Unlike GetName, this writes both the field and the property when both exist. A type
            ''' with neither is left unchanged without error.
            ''' </summary>
            Public Sub SetName(ByVal Name As String)
                Dim Type As Type = Me.GetType()
                Dim nameFld As Reflection.FieldInfo = Type.GetField("Name")

                If nameFld IsNot Nothing Then
                    nameFld.SetValue(Me, Name)
                End If

                Dim nameProp As Reflection.PropertyInfo = Type.GetProperty("Name")

                If nameProp IsNot Nothing Then
                    nameProp.SetValue(Me, Name, New Object() {})
                End If
            End Sub

            Public Sub New(ByVal ParentChunk As Chunk)
                Me.ParentChunk = ParentChunk
                Me.Tag = Nothing
            End Sub

            ''' <summary>
            ''' Each child's Write appends it directly after the parent's header in list order. The
            ''' bytes written become part of the parent's total size, which the parent's Write
            ''' patches afterwards.
            ''' </summary>
            Public Sub WriteChildren(ByVal Stream As Stream)
                For i As Integer = 0 To Me.Children.Count - 1
                    Me.Children(i).Write(Stream)
                Next
            End Sub

            ''' <summary>
            ''' The base header section is empty. Overrides write their fields after the 12-byte
            ''' prefix and must match their ReadHeader byte for byte.
            ''' </summary>
            Public Overridable Sub WriteHeader(ByVal Stream As Stream)

            End Sub

            ''' <summary>
            ''' Length is the header section size without the 12-byte prefix. The base consumes
            ''' nothing, so a type without an override passes the position check in Read only when
            ''' that size is zero.
            ''' </summary>
            Public Overridable Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)

            End Sub

            ''' <summary>
            ''' Writes the identifier and two zero placeholders, then the header and the children,
            ''' and then seeks back to store the real sizes, so the stream must support seeking. The
            ''' first size is header end minus chunk start and the second is children end minus
            ''' chunk start: a 28-byte header and 160 bytes of children written at 100 store 40 and
            ''' 200. The final seek leaves the position after the chunk, where a parent's
            ''' WriteChildren continues with the next sibling.
            ''' </summary>
            Public Overridable Sub Write(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                Dim ChunkStart As Long = Stream.Position
                BW.Write(CUInt(Me._Identifier))
                ' Two Int32 zeros reserve the size fields until the sizes are known.
                BW.Write(0)
                BW.Write(0)

                WriteHeader(Stream)

                Dim ChildrenStart As Long = Stream.Position

                WriteChildren(Stream)

                Dim ChunkEnd As Long = Stream.Position
                Stream.Seek(ChunkStart + 4, SeekOrigin.Begin)

                BW.Write(CInt(ChildrenStart - ChunkStart))
                BW.Write(CInt(ChunkEnd - ChunkStart))

                Stream.Seek(ChunkEnd, SeekOrigin.Begin)
            End Sub

            ''' <summary>
            ''' Makes a deep copy by serialising this chunk and its children into memory and parsing
            ''' them back. Fields survive only if WriteHeader and ReadHeader round-trip them, and
            ''' the copy has no parent and no Tag.
            ''' </summary>
            Public Function Clone() As Object Implements System.ICloneable.Clone
                Dim MS As New MemoryStream
                Write(MS)
                MS.Seek(0, SeekOrigin.Begin)
                Clone = LoadSubChunk(Nothing, MS)
                MS.Close()
                MS.Dispose()
            End Function
        End Class

        ''' <summary>
        ''' Root container with no header fields of its own; its children are the top-level chunks
        ''' of a file.
        ''' </summary>
        Public Class Pure3DFileChunk
            Inherits Chunk

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)

                MyBase._Identifier = Identifier.Pure3DFile
            End Sub
        End Class

        ''' <summary>
        ''' Holds the encoded image bytes of an ImageChunk as a length-prefixed blob.
        ''' </summary>
        Public Class ImageDataChunk
            Inherits Chunk

            ''' <summary>
            ''' Encoded image file bytes that GetBitmap decodes and SetBitmap replaces.
            ''' </summary>
            Public ImageData As Byte()

            ''' <summary>
            ''' Peeks the first four bytes and rewinds. Data starting with the signature DDS.Load
            ''' handles goes to that loader; anything else goes to Image.FromStream, which detects
            ''' the format itself.
            ''' </summary>
            Public Function GetBitmap() As Bitmap
                Dim MS As New MemoryStream(Me.ImageData)
                Dim BR As New BinaryReader(MS)

                Dim Signature As UInteger = BR.ReadUInt32()
                MS.Seek(-4, SeekOrigin.Current)

                If Signature = &H20534444 Then
                    GetBitmap = DDS.Load(MS)
                    MS.Close()
                    Return GetBitmap
                Else
                    ' The image reads its stream as long as it lives, so it gets one of its own.
                    GetBitmap = Image.FromStream(New MemoryStream(Me.ImageData))
                    MS.Close()
                    Return GetBitmap
                End If
            End Function

            ''' <summary>
            ''' Encodes the bitmap as PNG into memory and rewinds that stream so PNGUtil.Optimise
            ''' reads it from the start. It keeps whatever Optimise writes to the second stream, and
            ''' the bitmap is neither kept nor disposed here.
            ''' </summary>
            Public Sub SetBitmap(ByVal Bitmap As Bitmap)
                Dim IS1 As New MemoryStream
                Bitmap.Save(IS1, Imaging.ImageFormat.Png)
                Dim OS As New MemoryStream

                IS1.Seek(0, SeekOrigin.Begin)

                PNGUtil.Optimise(IS1, OS)

                IS1.Close()
                IS1.Dispose()

                Me.ImageData = OS.ToArray()
                OS.Close()
                OS.Dispose()
            End Sub

            ''' <summary>
            ''' Writes the byte count as a 32-bit integer followed by the bytes, the layout
            ''' ReadHeader reads back.
            ''' </summary>
            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.ImageData.Length)
                BW.Write(ImageData)
            End Sub

            ''' <summary>
            ''' Reads the size word and that many bytes, ignoring the Length argument. A header
            ''' section that is not exactly 4 bytes plus that size therefore fails the position
            ''' check in Read.
            ''' </summary>
            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Dim ImageSize As UInteger = BR.ReadUInt32()
                Me.ImageData = BR.ReadBytes(ImageSize)
            End Sub

            ''' <summary>
            ''' SetBitmap encodes the bitmap into bytes right away, so the caller may dispose it
            ''' once this returns.
            ''' </summary>
            Public Sub New(ByVal ParentChunk As Chunk, ByVal Bitmap As Bitmap)
                MyBase.New(ParentChunk)
                SetBitmap(Bitmap)
                MyBase._Identifier = Identifier.ImageData
            End Sub

            ''' <summary>
            ''' Used by LoadSubChunk; the identifier comes from the stream in Read.
            ''' </summary>
            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub
        End Class

        ''' <summary>
        ''' Describes one image by name, size, pixel flags and Format, with the encoded bytes held
        ''' in an ImageDataChunk child.
        ''' </summary>
        Public Class ImageChunk
            Inherits Chunk
            Implements IImageChunk

            Public Name As String

            Public Version As UInteger
            Public Width As UInteger
            Public Height As UInteger
            Public Bpp As UInteger
            Public Palettized As UInteger
            Public HasAlpha As UInteger
            ''' <summary>
            ''' GetBitmap decodes only the values 1, 6, 8 and 10, and SetBitmap and the bitmap
            ''' constructor both store 1.
            ''' </summary>
            Public Format As UInteger

            ''' <summary>
            ''' Any bitmap can be stored, since SetBitmap re-encodes it and rewrites Format.
            ''' </summary>
            Public Function CanSetBitmap() As Boolean Implements IImageChunk.CanSetBitmap
                Return True
            End Function

            ''' <summary>
            ''' True only when an image data child exists and Format is one GetBitmap decodes. It
            ''' mirrors the checks in GetBitmap, so the two must change together.
            ''' </summary>
            Public Function CanGetBitmap() As Boolean Implements IImageChunk.CanGetBitmap
                If Me.GetImageData() Is Nothing Then Return False
                If Format = 1 Then Return True
                If Format = 6 Then Return True
                If Format = 8 Then Return True
                If Format = 10 Then Return True

                Return False
            End Function

            ''' <summary>
            ''' Replaces the image data child and rewrites the header from the bitmap, keeping Name.
            ''' The PixelFormat helpers supply the depth and the alpha and palette flags as 1 or 0,
            ''' and Version gets the same value the constructor uses.
            ''' </summary>
            Public Sub SetBitmap(ByVal Bitmap As Bitmap) Implements IImageChunk.SetBitmap
                ' remove all child images as only one is expected
                Dim Index As Integer = 0

                While Index < Me.Children.Count
                    ' This matches the identifier, so image data that fell back to DataChunk on
                    ' load goes too.
                    If Me.Children(Index)._Identifier = Identifier.ImageData Then
                        ' Remove shifts the later children down, so Index advances only when
                        ' nothing was removed. Otherwise an adjacent image data child would be
                        ' skipped.
                        Me.Children.Remove(Me.Children(Index))
                    Else
                        Index += 1
                    End If
                End While

                Dim ImageDataChunk As New ImageDataChunk(Me, Bitmap)
                Me.Children.Add(ImageDataChunk)

                ' update the image chunk header
                Me.Bpp = Bitmap.PixelFormat.GetBpp()
                Me.Format = 1
                Me.HasAlpha = If(Bitmap.PixelFormat.HasAlpha(), 1, 0)
                Me.Height = Bitmap.Height
                Me.Palettized = If(Bitmap.PixelFormat.IsPalettised(), 1, 0)
                Me.Version = 14000
                Me.Width = Bitmap.Width
            End Sub

            ''' <summary>
            ''' Returns Nothing for a Format outside the accepted four or when there is no image
            ''' data child. Otherwise the result depends only on the stored bytes, which
            ''' ImageDataChunk.GetBitmap inspects itself.
            ''' </summary>
            Public Function GetBitmap() As Bitmap Implements IImageChunk.GetBitmap
                If Format = 1 OrElse Format = 6 OrElse Format = 8 OrElse Format = 10 Then
                    Dim imageDataChunk As ImageDataChunk = GetImageData()
                    If imageDataChunk IsNot Nothing Then Return imageDataChunk.GetBitmap()
                End If

                Return Nothing
            End Function

            ''' <summary>
            ''' Builds a complete image from a bitmap with the same assignments as SetBitmap, minus
            ''' the removal of existing children.
            ''' </summary>
            Public Sub New(ByVal ParentChunk As Chunk, ByVal Bitmap As Bitmap, ByVal Name As String)
                MyBase.New(ParentChunk)
                Me.Children.Add(New P3D.ImageDataChunk(Me, Bitmap))
                Me.Bpp = Bitmap.PixelFormat.GetBpp()
                Me.Format = 1
                Me.HasAlpha = If(Bitmap.PixelFormat.HasAlpha(), 1, 0)
                Me.Height = Bitmap.Height
                Me.Palettized = If(Bitmap.PixelFormat.IsPalettised(), 1, 0)
                Me.Version = 14000
                Me.Width = Bitmap.Width
                MyBase._Identifier = Identifier.Image
                Me.Name = Name
            End Sub

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            ''' <summary>
            ''' Returns the first child with the image data identifier, or Nothing. CanGetBitmap and
            ''' GetBitmap use this to detect missing pixel data.
            ''' </summary>
            Public Function GetImageData() As ImageDataChunk
                Return Me.GetChildOfType(Of ImageDataChunk)(Identifier.ImageData)
            End Function

            ''' <summary>
            ''' Name goes out as a length-prefixed string through BinaryWriter, then the seven
            ''' UInteger fields in the order ReadHeader reads them.
            ''' </summary>
            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Name)
                BW.Write(Me.Version)
                BW.Write(Me.Width)
                BW.Write(Me.Height)
                BW.Write(Me.Bpp)
                BW.Write(Me.Palettized)
                BW.Write(Me.HasAlpha)
                BW.Write(Me.Format)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                ' BinaryReader.ReadString reads the same length-prefixed form. Splitting on NUL
                ' keeps only the text before the first NUL, dropping any padding stored inside the
                ' string.
                Me.Name = BR.ReadString().Split(ChrW(0))(0)
                Me.Version = BR.ReadUInt32()
                Me.Width = BR.ReadUInt32()
                Me.Height = BR.ReadUInt32()
                Me.Bpp = BR.ReadUInt32()
                Me.Palettized = BR.ReadUInt32()
                Me.HasAlpha = BR.ReadUInt32()
                Me.Format = BR.ReadUInt32()
            End Sub
        End Class

        ''' <summary>
        ''' Texture header whose pixels live in ImageChunk children; bitmap reads go to the first
        ''' child with the image identifier.
        ''' </summary>
        Public Class TextureChunk
            Inherits Chunk
            Implements IImageChunk

            Public Name As String

            Public Version As UInteger
            Public Width As UInteger
            Public Height As UInteger
            Public Bpp As UInteger
            Public AlphaDepth As UInteger
            Public TextureType As UInteger
            Public Usage As UInteger
            Public Priority As UInteger

            ''' <summary>
            ''' Requires an existing image child; since ImageChunk.CanSetBitmap always returns True,
            ''' the result depends only on that child being present.
            ''' </summary>
            Public Function CanSetBitmap() As Boolean Implements IImageChunk.CanSetBitmap
                Dim ImageChunk As ImageChunk = Me.GetChildOfType(Of ImageChunk)(Identifier.Image)
                If ImageChunk Is Nothing OrElse Not ImageChunk.CanSetBitmap() Then Return False

                Return True
            End Function

            Public Function CanGetBitmap() As Boolean Implements IImageChunk.CanGetBitmap
                Dim ImageChunk As ImageChunk = Me.GetChildOfType(Of ImageChunk)(Identifier.Image)
                If ImageChunk Is Nothing OrElse Not ImageChunk.CanGetBitmap() Then Return False

                Return True
            End Function

            ''' <summary>
            ''' Unlike ImageChunk.SetBitmap, this removes children by exact .NET type, so children
            ''' with the image identifier that loaded as another class stay in the list. The new
            ''' image takes this texture's Name. The bitmap is disposed at the end, after ImageChunk
            ''' has encoded it, so the caller must not use it afterwards.
            ''' </summary>
            Public Sub SetBitmap(ByVal Bitmap As Bitmap) Implements IImageChunk.SetBitmap
                ' remove all child images as only one is expected
                Dim Index As Integer = 0

                While Index < Me.Children.Count
                    If Me.Children(Index).GetType() Is GetType(P3D.ImageChunk) Then
                        Me.Children.Remove(Me.Children(Index))
                    Else
                        Index += 1
                    End If
                End While

                Me.Children.Add(New P3D.ImageChunk(Me, Bitmap, Me.Name))

                ' update the texture chunk header
                Me.Bpp = Bitmap.PixelFormat.GetBpp()
                Me.Height = Bitmap.Height
                Me.Version = 14000
                Me.Width = Bitmap.Width
                Me.AlphaDepth = Bitmap.PixelFormat.GetAlphaDepth()

                Bitmap.Dispose()
            End Sub

            Public Function GetBitmap() As Bitmap Implements IImageChunk.GetBitmap
                Dim imageChunk As ImageChunk = Me.GetChildOfType(Of ImageChunk)(Identifier.Image)

                If imageChunk IsNot Nothing Then
                    Return imageChunk.GetBitmap()
                Else
                    Return Nothing
                End If
            End Function

            ''' <summary>
            ''' Unlike SetBitmap, this does not dispose the bitmap. TextureType, Usage and Priority
            ''' are left at zero.
            ''' </summary>
            Public Sub New(ByVal ParentChunk As Chunk, ByVal Bitmap As Bitmap)
                MyBase.New(ParentChunk)
                Me._Identifier = Identifier.Texture
                ' Name is not set yet here, so the image is named "" to be writable.
                Me.Children.Add(New ImageChunk(Me, Bitmap, ""))
                Me.Bpp = Bitmap.PixelFormat.GetBpp()
                Me.Height = Bitmap.Height
                Me.Version = 14000
                Me.Width = Bitmap.Width
                Me.AlphaDepth = Bitmap.PixelFormat.GetAlphaDepth()
            End Sub

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            ''' <summary>
            ''' Counted from the image children on each call, so WriteHeader always stores the
            ''' current count; a texture with one image writes 1.
            ''' </summary>
            Public ReadOnly Property NumMipMaps() As UInteger
                Get
                    Return Me.GetChildrenOfType(Of Chunk)(Identifier.Image).Count
                End Get
            End Property

            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Name)
                BW.Write(Me.Version)
                BW.Write(Me.Width)
                BW.Write(Me.Height)
                BW.Write(Me.Bpp)
                BW.Write(Me.AlphaDepth)
                BW.Write(Me.NumMipMaps)
                BW.Write(Me.TextureType)
                BW.Write(Me.Usage)
                BW.Write(Me.Priority)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Me.Name = BR.ReadString().Split(ChrW(0))(0)

                Me.Version = BR.ReadUInt32()
                Me.Width = BR.ReadUInt32()
                Me.Height = BR.ReadUInt32()
                Me.Bpp = BR.ReadUInt32()
                Me.AlphaDepth = BR.ReadUInt32()
                ' The stored count is read only to advance the stream, since NumMipMaps is derived
                ' from the children.
                Dim NumMipMaps As UInteger = BR.ReadUInt32()
                Me.TextureType = BR.ReadUInt32()
                Me.Usage = BR.ReadUInt32()
                Me.Priority = BR.ReadUInt32()
            End Sub
        End Class

        ''' <summary>
        ''' Sprite whose picture may be split into several ImageChunk tiles on an ImageWidth by
        ''' ImageHeight canvas, with BlitBorder pixels of overlap on each edge.
        ''' </summary>
        Public Class SpriteChunk
            Inherits Chunk
            Implements IImageChunk

            Public Name As String

            Public NativeX As UInteger
            Public NativeY As UInteger
            Public Shader As String
            Public ImageWidth As UInteger
            Public ImageHeight As UInteger
            Public BlitBorder As UInteger

            ''' <summary>
            ''' Always True, because SetBitmap builds the image child itself.
            ''' </summary>
            Public Function CanSetBitmap() As Boolean Implements IImageChunk.CanSetBitmap
                Return True
            End Function

            Public Function CanGetBitmap() As Boolean Implements IImageChunk.CanGetBitmap
                Dim ImageChunk As ImageChunk = Me.GetChildOfType(Of ImageChunk)(Identifier.Image)
                If ImageChunk Is Nothing OrElse Not ImageChunk.CanGetBitmap() Then Return False

                Return True
            End Function

            ''' <summary>
            ''' Replaces every ImageChunk child with one tile of the whole bitmap and sets the
            ''' canvas to its size with no border, so GetBitmap then draws that single tile at the
            ''' origin. Removal is by exact type, as in TextureChunk.SetBitmap, and the bitmap is
            ''' not disposed here.
            ''' </summary>
            Public Sub SetBitmap(ByVal Bitmap As Bitmap) Implements IImageChunk.SetBitmap
                ' remove all child images as only one is expected
                Dim Index As Integer = 0

                While Index < Me.Children.Count
                    If Me.Children(Index).GetType() Is GetType(P3D.ImageChunk) Then
                        Me.Children.Remove(Me.Children(Index))
                    Else
                        Index += 1
                    End If
                End While

                Me.Children.Add(New P3D.ImageChunk(Me, Bitmap, Me.Name))
                Me.ImageHeight = Bitmap.Height
                Me.ImageWidth = Bitmap.Width
                Me.BlitBorder = 0
            End Sub

            ''' <summary>
            ''' With a non-zero canvas size, this composites each ImageChunk child in list order
            ''' onto a new bitmap, left to right. It starts a new row once the X offset reaches the
            ''' canvas width, and each step advances by the tile size minus twice BlitBorder. A
            ''' 100-pixel canvas with 60-pixel tiles and a border of 2 places tiles at X 0 and 56,
            ''' then wraps to X 0 with Y lowered by the tile height minus 4.
            ''' </summary>
            Public Function GetBitmap() As Bitmap Implements IImageChunk.GetBitmap
                If Me.ImageWidth > 0 And Me.ImageHeight > 0 Then
                    Dim Bitmap As New Bitmap(CInt(Me.ImageWidth), CInt(Me.ImageHeight))

                    Dim XOffset As Integer = 0
                    Dim YOffset As Integer = 0

                    Dim Graphics As Graphics = Graphics.FromImage(Bitmap)
                    ' SourceCopy writes tile pixels, alpha included, instead of blending them over
                    ' what is already on the canvas.
                    Graphics.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy

                    For i As Integer = 0 To Me.Children.Count - 1
                        If Me.Children(i).GetType() Is GetType(P3D.ImageChunk) Then
                            Dim imgBitmap As Bitmap = CType(Me.Children(i), P3D.ImageChunk).GetBitmap()
                            ' A child whose data GetBitmap cannot decode is skipped without moving
                            ' the offsets.
                            If imgBitmap IsNot Nothing Then
                                ' The clip keeps the copy to the tile: libgdiplus clears the rest of the surface.
                                Graphics.SetClip(New Rectangle(XOffset, YOffset, imgBitmap.Width, imgBitmap.Height))
                                Graphics.DrawImage(imgBitmap, New Rectangle(XOffset, YOffset, imgBitmap.Width, imgBitmap.Height))
                                XOffset += imgBitmap.Width - (Me.BlitBorder * 2)

                                ' The wrap is tested only after a tile is placed, and the row
                                ' height comes from that last tile.
                                If XOffset >= Bitmap.Width Then
                                    XOffset = 0
                                    YOffset += imgBitmap.Height - (Me.BlitBorder * 2)
                                End If

                                imgBitmap.Dispose()
                            End If
                        End If
                    Next

                    Graphics.Dispose()

                    Return Bitmap
                Else
                    ' A zero width or height falls back to the bitmap of the first image child
                    ' alone.
                    Dim imageChunk As ImageChunk = Me.GetChildOfType(Of ImageChunk)(Identifier.Image)
                    If imageChunk IsNot Nothing Then Return imageChunk.GetBitmap()
                End If
                Return Nothing
            End Function

            ''' <summary>
            ''' The canvas matches the bitmap and BlitBorder is 0, the same layout SetBitmap
            ''' produces; NativeX, NativeY and Shader are not set.
            ''' </summary>
            Public Sub New(ByVal ParentChunk As Chunk, ByVal Bitmap As Bitmap)
                MyBase.New(ParentChunk)
                ' Name is not set yet here, so the image is named "" to be writable.
                Me.Children.Add(New P3D.ImageChunk(Me, Bitmap, ""))
                Me.ImageHeight = Bitmap.Height
                Me.ImageWidth = Bitmap.Width
                Me.BlitBorder = 0
                MyBase._Identifier = Identifier.Sprite
            End Sub

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            ''' <summary>
            ''' Derived from the image children each time WriteHeader runs.
            ''' </summary>
            Public ReadOnly Property ImageCount() As UInteger
                Get
                    Return Me.GetChildrenOfType(Of Chunk)(Identifier.Image).Count
                End Get
            End Property

            ''' <summary>
            ''' The field order must match ReadHeader: name, native size, shader name, canvas size,
            ''' image count and border.
            ''' </summary>
            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Name)
                BW.Write(Me.NativeX)
                BW.Write(Me.NativeY)
                BW.Write(Me.Shader)
                BW.Write(Me.ImageWidth)
                BW.Write(Me.ImageHeight)
                BW.Write(Me.ImageCount)
                BW.Write(Me.BlitBorder)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Me.Name = BR.ReadString().Split(ChrW(0))(0)
                Me.NativeX = BR.ReadUInt32()
                Me.NativeY = BR.ReadUInt32()
                Me.Shader = BR.ReadString().Split(ChrW(0))(0)
                Me.ImageWidth = BR.ReadUInt32()
                Me.ImageHeight = BR.ReadUInt32()
                ' Read only to advance the stream, since ImageCount is recomputed from the
                ' children.
                Dim ImageCount As UInteger = BR.ReadUInt32()
                Me.BlitBorder = BR.ReadUInt32()
            End Sub
        End Class

        ''' <summary>
        ''' Font header whose glyph textures are Texture children. The constructor leaves the
        ''' identifier for Read to fill in.
        ''' </summary>
        Public Class TextureFontChunk
            Inherits Chunk

            Public Version As UInteger
            Public Name As String
            Public Shader As String
            Public FontSize As Single
            Public FontWidth As Single
            Public FontHeight As Single
            Public FontBaseLine As Single

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            ''' <summary>
            ''' Counts direct children with the texture identifier for WriteHeader; the count read
            ''' from the file is discarded.
            ''' </summary>
            Public ReadOnly Property NumTextures() As UInteger
                Get
                    Return GetChildrenOfType(Of Chunk)(Identifier.Texture).Count
                End Get
            End Property

            ''' <summary>
            ''' Version comes before Name here, unlike the other header types, and ReadHeader uses
            ''' the same order.
            ''' </summary>
            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim BW As New BinaryWriter(Stream)
                BW.Write(Me.Version)
                BW.Write(Me.Name)
                BW.Write(Me.Shader)
                BW.Write(Me.FontSize)
                BW.Write(Me.FontWidth)
                BW.Write(Me.FontHeight)
                BW.Write(Me.FontBaseLine)
                BW.Write(Me.NumTextures)
            End Sub

            Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
                Dim BR As New BinaryReader(Stream)
                Me.Version = BR.ReadUInt32()
                Me.Name = BR.ReadString().Split(ChrW(0))(0)
                Me.Shader = BR.ReadString().Split(ChrW(0))(0)
                Me.FontSize = BR.ReadSingle()
                Me.FontWidth = BR.ReadSingle()
                Me.FontHeight = BR.ReadSingle()
                Me.FontBaseLine = BR.ReadSingle()
                Dim NumTextures As UInteger = BR.ReadUInt32()
            End Sub
        End Class

        Partial Public Class TextureGlyphListChunk
            Inherits Chunk

            ''' <summary>
            ''' Glyph entries keyed by an integer. The key itself is not written, only each entry's
            ''' fields, in the dictionary's enumeration order.
            ''' </summary>
            Public Glyphs As New Dictionary(Of Integer, Glyph)

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
                MyBase._Identifier = Identifier.TextureGlyphList
            End Sub

            ''' <summary>
            ''' Written ahead of the entries so a reader knows how many follow.
            ''' </summary>
            Public ReadOnly Property NumGlyphs As UInteger
                Get
                    Return Glyphs.Count
                End Get
            End Property

            ''' <summary>
            ''' After the count, each glyph is written as texture number, bottom-left and top-right
            ''' corners, left and right bearing, width, advance and code. The byte size of each
            ''' field follows from the Glyph member types.
            ''' </summary>
            Public Overrides Sub WriteHeader(ByVal Stream As Stream)
                Dim writer As New BinaryWriter(Stream)

                writer.Write(Me.NumGlyphs)

                For Each entry As KeyValuePair(Of Integer, Glyph) In Glyphs
                    writer.Write(entry.Value.TextureNum)
                    writer.Write(entry.Value.BottomLeft.X)
                    writer.Write(entry.Value.BottomLeft.Y)
                    writer.Write(entry.Value.TopRight.X)
                    writer.Write(entry.Value.TopRight.Y)
                    writer.Write(entry.Value.LeftBearing)
                    writer.Write(entry.Value.RightBearing)
                    writer.Write(entry.Value.Width)
                    writer.Write(entry.Value.Advance)
                    writer.Write(entry.Value.Code)
                Next
            End Sub
        End Class
    End Class
End Namespace
