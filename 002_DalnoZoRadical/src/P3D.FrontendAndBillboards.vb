' Serializes the header fields of many P3D chunk types: frontend layout items, a localized string
' table, resource references, animation headers and older billboard and particle records. Each
' class keeps its fields as public members and overrides WriteHeader and ReadHeader from the
' shared Chunk base. Both overrides wrap the caller's stream and walk the same fields in one fixed
' order, so they must stay in step. List counts are derived from the lists when writing and used
' only to drive the read loops. The two drawable subclasses call the base overrides first, so the
' shared drawable fields always come before their own.
Namespace DalnoZo.Radical
    Partial Public NotInheritable Class P3D
        Partial Public Class FrontendStringHardCodedChunk
            Inherits P3D.Chunk

            ''' <summary>
            ''' Written as a length-prefixed string, so it must not be Nothing when WriteHeader
            ''' runs, because BinaryWriter.Write throws on a null string.
            ''' </summary>
            Public [String] As String

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.String)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                Dim Reader As New System.IO.BinaryReader(Stream)
                Dim StartPos As Long = Stream.Position
                ' ReadString consumes the length prefix and the whole stored text. Splitting on
                ' ChrW(0) keeps only what comes before the first NUL, so a stored "abc" followed
                ' by NUL and "pad" reads back as "abc". The stream still ends up past the full
                ' stored string.
                Me.String = Reader.ReadString.Split(ChrW(0))(0)
            End Sub
        End Class
        Partial Public Class FrontendProjectChunk
            Inherits P3D.Chunk

            ''' <summary>
            ''' Name, Platform and the three path fields start as Nothing and must each be set
            ''' before WriteHeader, since writing a null string throws.
            ''' </summary>
            Public Name As String
            Public Version As UInt32
            Public ResolutionX As UInt32
            Public ResolutionY As UInt32
            Public Platform As String
            Public PagePath As String
            Public ResourcePath As String
            Public ScreenPath As String

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            ''' <summary>
            ''' Writes the name, three UInt32 values and four strings in exactly the order
            ''' ReadHeader consumes them. Each UInt32 takes four little-endian bytes.
            ''' </summary>
            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Name)
                Writer.Write(Version)
                Writer.Write(ResolutionX)
                Writer.Write(ResolutionY)
                Writer.Write(Platform)
                Writer.Write(PagePath)
                Writer.Write(ResourcePath)
                Writer.Write(ScreenPath)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                Dim Reader As New System.IO.BinaryReader(Stream)
                Dim StartPos As Long = Stream.Position
                ' Strings and fixed-width UInt32 reads alternate here. Any change to the field
                ' order in WriteHeader must be repeated here, or every later field is read from
                ' the wrong bytes.
                Me.Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Version = Reader.ReadUInt32
                Me.ResolutionX = Reader.ReadUInt32
                Me.ResolutionY = Reader.ReadUInt32
                Me.Platform = Reader.ReadString.Split(ChrW(0))(0)
                Me.PagePath = Reader.ReadString.Split(ChrW(0))(0)
                Me.ResourcePath = Reader.ReadString.Split(ChrW(0))(0)
                Me.ScreenPath = Reader.ReadString.Split(ChrW(0))(0)
            End Sub
        End Class
        Partial Public Class FrontendPageChunk
            Inherits P3D.Chunk

            ''' <summary>
            ''' Same leading layout as the project chunk (name, version, two resolution values) but
            ''' without the trailing path strings.
            ''' </summary>
            Public Name As String
            Public Version As UInt32
            Public ResolutionX As UInt32
            Public ResolutionY As UInt32

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Name)
                Writer.Write(Version)
                Writer.Write(ResolutionX)
                Writer.Write(ResolutionY)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                Dim Reader As New System.IO.BinaryReader(Stream)
                Dim StartPos As Long = Stream.Position
                Me.Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Version = Reader.ReadUInt32
                Me.ResolutionX = Reader.ReadUInt32
                Me.ResolutionY = Reader.ReadUInt32
            End Sub
        End Class
        Partial Public Class FrontendScreenChunk
            Inherits P3D.Chunk

            Public Name As String
            Public Version As UInt32
            ''' <summary>
            ''' Derived from PageNames rather than stored, so the count written always matches the
            ''' number of names that follow it.
            ''' </summary>
            Public ReadOnly Property NumberOfPages() As UInt32
                Get
                    Return PageNames.Count
                End Get
            End Property
            ''' <summary>
            ''' Created empty in the constructor. ReadHeader appends to it, one entry per name read.
            ''' </summary>
            Public PageNames As List(Of String)

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
                PageNames = New List(Of String)()
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Name)
                Writer.Write(Version)
                ' The count goes ahead of the names so ReadHeader knows how many strings to
                ' consume.
                Writer.Write(NumberOfPages)
                For Each PageName As String In PageNames
                    Writer.Write(PageName)
                Next
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                Dim Reader As New System.IO.BinaryReader(Stream)
                ' This local NumberOfPages shadows the property, so the loop below uses the count
                ' read from the stream, not PageNames.Count.
                Dim i As Integer, NumberOfPages As UInt32
                Dim StartPos As Long = Stream.Position
                Me.Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Version = Reader.ReadUInt32
                NumberOfPages = Reader.ReadUInt32
                ' NumberOfPages - 1 mixes UInt32 and Integer, which Visual Basic evaluates as
                ' Long. A count of 0 gives -1 and reads nothing, while a count of 3 reads names at
                ' i = 0, 1 and 2.
                For i = 0 To NumberOfPages - 1
                    Me.PageNames.Add(Reader.ReadString.Split(ChrW(0))(0))
                Next
            End Sub
        End Class
        Partial Public Class FrontendTextBibleChunk
            Inherits P3D.Chunk

            Public Name As String
            Public Languages As String
            ''' <summary>
            ''' Returns the character count of Languages, so "abc" yields 3. Reading it while
            ''' Languages is Nothing throws a NullReferenceException.
            ''' </summary>
            Public ReadOnly Property NumLanguages() As UInt32
                Get
                    Return Languages.Length
                End Get
            End Property

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Name)
                ' The derived count is written ahead of the Languages string, which carries its
                ' own length prefix as well.
                Writer.Write(NumLanguages)
                Writer.Write(Languages)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                Dim Reader As New System.IO.BinaryReader(Stream)
                Dim NumLanguages As UInt32
                Dim StartPos As Long = Stream.Position
                Me.Name = Reader.ReadString.Split(ChrW(0))(0)
                ' The stored count is read only to move past it. Both Languages and its derived
                ' count come from the string that follows.
                NumLanguages = Reader.ReadUInt32
                Me.Languages = Reader.ReadString.Split(ChrW(0))(0)
            End Sub
        End Class
        Partial Public Class FrontendLanguageChunk
            Inherits P3D.Chunk
            Public Name As String
            Public Language As Byte
            ''' <summary>
            ''' Taken from Hashes. WriteHeader writes this count once and ReadHeader uses it for
            ''' both the hash and the offset arrays, so Offsets must hold exactly as many entries as
            ''' Hashes.
            ''' </summary>
            Public ReadOnly Property NumStrings() As UInt32
                Get
                    Return Me.Hashes.Count
                End Get
            End Property
            ''' <summary>
            ''' Divisor used by GetNameHash. It must equal the value the stored hashes were built
            ''' with, and a value of 0 makes GetNameHash throw DivideByZeroException for any
            ''' non-empty name.
            ''' </summary>
            Public Modulo As UInt32
            ''' <summary>
            ''' Byte length of Buffer in UTF-16 little-endian, two bytes per UTF-16 code unit, so a
            ''' 10-character Buffer reports 20.
            ''' </summary>
            Public ReadOnly Property SizeOfBuffer() As UInt32
                Get
                    Return System.Text.Encoding.Unicode.GetByteCount(Me.Buffer)
                End Get
            End Property
            ''' <summary>
            ''' Hashes(i) and Offsets(i) describe the same entry: the hash of the entry's name and
            ''' the byte offset of its text inside Buffer.
            ''' </summary>
            Public Hashes As List(Of UInt32)
            Public Offsets As List(Of UInt32)
            ''' <summary>
            ''' Holds all entry texts back to back in one string. LookupString expects each entry to
            ''' end with a NUL character.
            ''' </summary>
            Public Buffer As String

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
                Hashes = New List(Of UInt32)
                Offsets = New List(Of UInt32)
            End Sub
            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Name)
                Writer.Write(Me.Language)
                Writer.Write(Me.NumStrings)
                Writer.Write(Me.Modulo)
                ' The buffer size is written in bytes because the buffer itself is written raw,
                ' with no length prefix, and ReadHeader needs the size to know how much to read.
                Writer.Write(Me.SizeOfBuffer)
                Dim Hash As UInt32, _Offset As UInt32 'Prevent stupid name collision
                ' All hashes are written before all offsets, matching the two separate loops in
                ' ReadHeader.
                For Each Hash In Hashes
                    Writer.Write(Hash)
                Next
                For Each _Offset In Offsets
                    Writer.Write(_Offset)
                Next
                ' The raw byte count equals the SizeOfBuffer written above, because both come from
                ' the same UTF-16 encoding of Buffer.
                Writer.Write(System.Text.Encoding.Unicode.GetBytes(Me.Buffer))
            End Sub
            ''' <summary>
            ''' Folds each UTF-16 code unit into a running value: shift left six bits, add the code,
            ''' then take the remainder by Modulo. With Modulo = 1000 and the name "AB", A (65)
            ''' gives 65; B (66) then gives (66 + 65 * 64) Mod 1000 = 4226 Mod 1000 = 226. An empty
            ''' name returns 0, and for a positive Modulo the result is always below Modulo.
            ''' </summary>
            Public Function GetNameHash(ByVal Name As String) As UInt32
                'Variables
                Dim Hash As UInt32 = 0
                'Routine
                Dim c As Integer
                Dim i As Char
                Dim ascii As Integer
                For c = 0 To Name.Length - 1
                    i = Name.Chars(c)
                    ascii = AscW(i)
                    ' Hash << 6 works on a UInt32, so bits shifted past bit 31 are dropped rather
                    ' than raising an overflow. The Integer plus UInt32 sum is computed as Long,
                    ' so the addition cannot overflow before Mod.
                    Hash = (ascii + (Hash << 6)) Mod Modulo
                Next
                Return Hash
            End Function
            ''' <summary>
            ''' Linear search for the first entry whose hash equals Hash. Returns that index, or -1
            ''' when nothing matches. Names whose hashes collide resolve to the same first entry.
            ''' </summary>
            Public Function GetStringIndex(ByVal Hash As UInt32) As Integer
                'Variables
                Dim HashIndex As Integer
                'Routine
                For HashIndex = 0 To Me.NumStrings - 1
                    ' The loop bound NumStrings - 1 is computed as Long. With no entries it is -1,
                    ' so this test never runs and the function falls through to return -1.
                    If (Me.Hashes(HashIndex) = Hash) Then Return HashIndex
                Next
                Return -1
            End Function
            ''' <summary>
            ''' Hashes the name with the current Modulo, then searches for that hash. A name absent
            ''' from the table can still match if another name shares its hash.
            ''' </summary>
            Public Function GetStringIndex(ByVal Name As String) As Integer
                Return GetStringIndex(GetNameHash(Name))
            End Function
            ''' <summary>
            ''' Returns the text of the entry whose hash matches Name's hash, or Nothing when no
            ''' entry matches.
            ''' </summary>
            Public Function LookupString(ByVal Name As String) As String
                'Variables
                Dim StringLength As Integer, StartPosition As Integer, StringIndex As Integer
                'Routine
                StringIndex = GetStringIndex(Name)
                If StringIndex = -1 Then Return Nothing
                ' Offsets are byte positions in the UTF-16 buffer, so halving gives the character
                ' index: an offset of 20 starts at character 10. The / operator yields a Double
                ' that is rounded when converted to Integer, so an odd offset such as 7 lands on
                ' 4.
                StartPosition = Me.Offsets.Item(StringIndex) / 2
                ' The entry runs up to the next NUL at or after its start. If no NUL follows,
                ' IndexOf returns -1, the length becomes negative and Substring throws
                ' ArgumentOutOfRangeException.
                StringLength = Me.Buffer.IndexOf(ChrW(0), StartPosition) - StartPosition
                Return Me.Buffer.Substring(StartPosition, StringLength)
            End Function

            ''' <summary>
            ''' Reads the layout WriteHeader produces: name, language byte, entry count, modulo,
            ''' buffer byte size, all hashes, all offsets, then the raw buffer. Hashes and offsets
            ''' are appended to the lists created by the constructor.
            ''' </summary>
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                'Variables
                Dim Reader As New System.IO.BinaryReader(Stream)
                ' These locals shadow the properties of the same names. The stored count and size
                ' drive the reads, and the properties recompute from the lists and Buffer
                ' afterward.
                Dim NumStrings As UInt32
                Dim SizeOfBuffer As UInt32
                Dim c As Integer
                Dim _Hash As UInt32, _Offset As UInt32 'Prevent stupid name collision
                'Routine
                Dim StartPos As Long = Stream.Position
                Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Language = Reader.ReadByte
                NumStrings = Reader.ReadUInt32
                Me.Modulo = Reader.ReadUInt32
                SizeOfBuffer = Reader.ReadUInt32
                ' NumStrings - 1 is evaluated as Long, so a count of 0 skips both loops. A count
                ' of 2 reads two hashes here and then two offsets below.
                For c = 0 To NumStrings - 1
                    _Hash = Reader.ReadUInt32
                    Me.Hashes.Add(_Hash)
                Next
                For c = 0 To NumStrings - 1
                    _Offset = Reader.ReadUInt32
                    Me.Offsets.Add(_Offset)
                Next
                ' ReadBytes returns SizeOfBuffer bytes, or fewer if the stream ends first, and the
                ' result is decoded as UTF-16 little-endian.
                Me.Buffer = System.Text.Encoding.Unicode.GetString(Reader.ReadBytes(SizeOfBuffer))
            End Sub
        End Class
        Partial Public Class FrontendImageResourceChunk
            Inherits P3D.Chunk
            ''' <summary>
            ''' Name, version and file name are written and read in that order, and both strings
            ''' must be non-Nothing to write.
            ''' </summary>
            Public Name As String
            Public Version As UInt32
            Public Filename As String

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Name)
                Writer.Write(Me.Version)
                Writer.Write(Me.Filename)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                'Variables
                Dim Reader As New System.IO.BinaryReader(Stream)
                'Routine
                Dim StartPos As Long = Stream.Position
                Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Version = Reader.ReadUInt32
                Me.Filename = Reader.ReadString.Split(ChrW(0))(0)
            End Sub
        End Class
        Partial Public Class FrontendTextStyleResourceChunk
            Inherits P3D.Chunk
            ''' <summary>
            ''' Same layout as the image resource chunk plus one more string, InventoryName, after
            ''' Filename.
            ''' </summary>
            Public Name As String
            Public Version As UInt32
            Public Filename As String
            Public InventoryName As String

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Name)
                Writer.Write(Me.Version)
                Writer.Write(Me.Filename)
                Writer.Write(Me.InventoryName)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                'Variables
                Dim Reader As New System.IO.BinaryReader(Stream)
                'Routine
                Dim StartPos As Long = Stream.Position
                Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Version = Reader.ReadUInt32
                Me.Filename = Reader.ReadString.Split(ChrW(0))(0)
                Me.InventoryName = Reader.ReadString.Split(ChrW(0))(0)
            End Sub
        End Class
        Partial Public Class FrontendTextBibleResourceChunk
            Inherits P3D.Chunk
            ''' <summary>
            ''' Same field layout as the text style resource chunk: name, version, file name, then
            ''' inventory name.
            ''' </summary>
            Public Name As String
            Public Version As UInt32
            Public Filename As String
            Public InventoryName As String

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Name)
                Writer.Write(Me.Version)
                Writer.Write(Me.Filename)
                Writer.Write(Me.InventoryName)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                'Variables
                Dim Reader As New System.IO.BinaryReader(Stream)
                'Routine
                Dim StartPos As Long = Stream.Position
                Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Version = Reader.ReadUInt32
                Me.Filename = Reader.ReadString.Split(ChrW(0))(0)
                Me.InventoryName = Reader.ReadString.Split(ChrW(0))(0)
            End Sub
        End Class
        Partial Public Class FrontendLayerChunk
            Inherits P3D.Chunk
            Public Name As String
            Public Version As UInt32
            ''' <summary>
            ''' Visible and Editable are each stored as a full four-byte UInt32, not a single byte,
            ''' and round-trip unchanged.
            ''' </summary>
            Public Visible As UInt32
            Public Editable As UInt32
            Public Alpha As UInt32

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Name)
                Writer.Write(Me.Version)
                Writer.Write(Me.Visible)
                Writer.Write(Me.Editable)
                Writer.Write(Me.Alpha)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                'Variables
                Dim Reader As New System.IO.BinaryReader(Stream)
                'Routine
                Dim StartPos As Long = Stream.Position
                Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Version = Reader.ReadUInt32
                Me.Visible = Reader.ReadUInt32
                Me.Editable = Reader.ReadUInt32
                Me.Alpha = Reader.ReadUInt32
            End Sub
        End Class
        Partial Public Class FrontendGroupChunk
            Inherits P3D.Chunk
            Public Name As String
            Public Version As UInt32
            ''' <summary>
            ''' Only name, version and alpha are stored. Alpha is a four-byte UInt32 here, as in the
            ''' layer chunk.
            ''' </summary>
            Public Alpha As UInt32

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Name)
                Writer.Write(Me.Version)
                Writer.Write(Me.Alpha)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                'Variables
                Dim Reader As New System.IO.BinaryReader(Stream)
                'Routine
                Dim StartPos As Long = Stream.Position
                Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Version = Reader.ReadUInt32
                Me.Alpha = Reader.ReadUInt32
            End Sub
        End Class
        Partial Public Class FrontendBoundedDrawableChunk
            Inherits P3D.Chunk
            ''' <summary>
            ''' Base layout for the multi-text and multi-sprite chunks, which call these overrides
            ''' first. Any field added here shifts all of their own fields in the stream.
            ''' </summary>
            Public Name As String
            Public Version As UInt32
            ''' <summary>
            ''' Positions are read and written as signed Int32, unlike the unsigned dimension and
            ''' justification fields that follow.
            ''' </summary>
            Public PositionX As Int32
            Public PositionY As Int32
            Public DimensionX As UInt32
            Public DimensionY As UInt32
            Public JustificationX As UInt32
            Public JustificationY As UInt32
            ''' <summary>
            ''' Stored as one signed 32-bit ARGB value through ToArgb and rebuilt with
            ''' Color.FromArgb. A named colour therefore comes back as an unnamed colour with the
            ''' same ARGB value.
            ''' </summary>
            Public Colour As System.Drawing.Color
            Public Translucency As UInt32
            ''' <summary>
            ''' Written and read as a four-byte Single, last in the base layout.
            ''' </summary>
            Public RotationValue As Single

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Name)
                Writer.Write(Me.Version)
                Writer.Write(Me.PositionX)
                Writer.Write(Me.PositionY)
                Writer.Write(Me.DimensionX)
                Writer.Write(Me.DimensionY)
                Writer.Write(Me.JustificationX)
                Writer.Write(Me.JustificationY)
                Writer.Write(Me.Colour.ToArgb)
                Writer.Write(Me.Translucency)
                Writer.Write(Me.RotationValue)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                'Variables
                Dim Reader As New System.IO.BinaryReader(Stream)
                'Routine
                Dim StartPos As Long = Stream.Position
                Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Version = Reader.ReadUInt32
                Me.PositionX = Reader.ReadInt32
                Me.PositionY = Reader.ReadInt32
                Me.DimensionX = Reader.ReadUInt32
                Me.DimensionY = Reader.ReadUInt32
                Me.JustificationX = Reader.ReadUInt32
                Me.JustificationY = Reader.ReadUInt32
                Me.Colour = System.Drawing.Color.FromArgb(Reader.ReadInt32)
                Me.Translucency = Reader.ReadUInt32
                Me.RotationValue = Reader.ReadSingle
            End Sub
        End Class
        Partial Public Class FrontendMultiTextChunk
            Inherits P3D.FrontendBoundedDrawableChunk
            ''' <summary>
            ''' Appended after the bounded drawable fields. TextStyleName must be non-Nothing before
            ''' writing.
            ''' </summary>
            Public TextStyleName As String
            ''' <summary>
            ''' Takes one byte in the stream, unlike the four-byte flags elsewhere in this file.
            ''' </summary>
            Public ShadowEnabled As Byte
            Public ShadowColour As System.Drawing.Color
            Public ShadowOffsetX As Int32
            Public ShadowOffsetY As Int32
            Public CurrentText As UInt32

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                ' Base fields are written first, and ReadHeader reads them first too, so the two
                ' overrides stay aligned.
                MyBase.WriteHeader(Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.TextStyleName)
                Writer.Write(Me.ShadowEnabled)
                Writer.Write(Me.ShadowColour.ToArgb)
                Writer.Write(Me.ShadowOffsetX)
                Writer.Write(Me.ShadowOffsetY)
                Writer.Write(Me.CurrentText)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                ' Consumes the bounded drawable fields from the same stream position before
                ' reading this class's own fields, mirroring WriteHeader.
                MyBase.ReadHeader(Stream, Length)
                'Variables
                Dim Reader As New System.IO.BinaryReader(Stream)
                'Routine
                Dim StartPos As Long = Stream.Position
                Me.TextStyleName = Reader.ReadString.Split(ChrW(0))(0)
                Me.ShadowEnabled = Reader.ReadByte
                Me.ShadowColour = System.Drawing.Color.FromArgb(Reader.ReadInt32)
                Me.ShadowOffsetX = Reader.ReadInt32
                Me.ShadowOffsetY = Reader.ReadInt32
                Me.CurrentText = Reader.ReadUInt32
            End Sub
        End Class
        Partial Public Class FrontendMultiSpriteChunk
            Inherits P3D.FrontendBoundedDrawableChunk
            ''' <summary>
            ''' Derived from ImageNames, so the written count matches the names that follow.
            ''' </summary>
            Public ReadOnly Property NumberOfImages() As UInt32
                Get
                    Return ImageNames.Count
                End Get
            End Property
            Public ImageNames As List(Of String)

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
                ImageNames = New List(Of String)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                MyBase.WriteHeader(Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                ' The count sits after the base drawable fields and before the image names.
                Writer.Write(Me.NumberOfImages)
                For Each ImageName As String In Me.ImageNames
                    Writer.Write(ImageName)
                Next
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                MyBase.ReadHeader(Stream, Length)
                'Variables
                Dim i As Integer, NumberOfImages As UInt32
                Dim Reader As New System.IO.BinaryReader(Stream)
                'Routine
                Dim StartPos As Long = Stream.Position
                ' The local NumberOfImages shadows the property, so the count read here drives the
                ' loop. A count of 0 reads no names, because the bound evaluates to -1 as Long.
                NumberOfImages = Reader.ReadUInt32
                For i = 0 To NumberOfImages - 1
                    Me.ImageNames.Add(Reader.ReadString.Split(ChrW(0))(0))
                Next
            End Sub
        End Class
        Partial Public Class FrontendPolygonChunk
            Inherits P3D.Chunk
            Public Name As String
            Public Version As UInt32
            Public Translucency As UInt32
            Public ReadOnly Property NumPoints() As UInt32
                Get
                    Return Points.Count
                End Get
            End Property
            ''' <summary>
            ''' Points and Colours are parallel lists. WriteHeader takes NumPoints from Points.Count
            ''' and ReadHeader reads that many colours, so Colours must have exactly as many entries
            ''' as Points to read back correctly.
            ''' </summary>
            Public Points As List(Of Microsoft.DirectX.Vector3)
            Public Colours As List(Of System.Drawing.Color)

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
                Points = New List(Of Microsoft.DirectX.Vector3)
                Colours = New List(Of System.Drawing.Color)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Name)
                Writer.Write(Me.Version)
                Writer.Write(Me.Translucency)
                Writer.Write(Me.NumPoints)
                Dim Point As Microsoft.DirectX.Vector3, Colour As System.Drawing.Color
                For Each Point In Me.Points
                    ' Each point is three four-byte Singles in X, Y, Z order, the same order
                    ' ReadHeader reads them.
                    Writer.Write(Point.X)
                    Writer.Write(Point.Y)
                    Writer.Write(Point.Z)
                Next
                For Each Colour In Me.Colours
                    Writer.Write(Colour.ToArgb)
                Next
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                'Variables
                Dim i As Integer, NumPoints As UInt32
                Dim Reader As New System.IO.BinaryReader(Stream)
                'Routine
                Dim StartPos As Long = Stream.Position
                Me.Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Version = Reader.ReadUInt32
                Me.Translucency = Reader.ReadUInt32
                NumPoints = Reader.ReadUInt32
                ' All points are read before any colour, because WriteHeader writes them in two
                ' separate runs. With 2 points that is 24 bytes of coordinates followed by 8 bytes
                ' of ARGB colours.
                For i = 0 To NumPoints - 1
                    Dim X As Single, Y As Single, Z As Single
                    X = Reader.ReadSingle
                    Y = Reader.ReadSingle
                    Z = Reader.ReadSingle
                    Me.Points.Add(New Microsoft.DirectX.Vector3(X, Y, Z))
                Next
                For i = 0 To NumPoints - 1
                    Me.Colours.Add(System.Drawing.Color.FromArgb(Reader.ReadInt32))
                Next
            End Sub
        End Class
        Partial Public Class AnimationChunk
            Inherits P3D.Chunk
            ''' <summary>
            ''' This chunk and the ones after it store Version before Name, unlike the frontend
            ''' chunks, which start with Name.
            ''' </summary>
            Public Version As UInt32
            Public Name As String
            Public AnimationType As String
            Public NumFrames As Single
            Public FrameRate As Single
            Public Cyclic As UInt32

            Public Sub New(ByVal ParentChunk As P3D.Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Version)
                Writer.Write(Me.Name)
                ' AnimationType takes a fixed four-byte ASCII field rather than a length-prefixed
                ' string, and ReadHeader reads exactly four bytes back.
                Writer.Write(Me.AnimationType, 4, System.Text.Encoding.ASCII)
                Writer.Write(Me.NumFrames)
                Writer.Write(Me.FrameRate)
                Writer.Write(Me.Cyclic)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                Dim Reader As New System.IO.BinaryReader(Stream)
                Me.Version = Reader.ReadUInt32
                Me.Name = Reader.ReadString.Split(ChrW(0))(0)
                ' The four bytes are decoded as ASCII and cut at the first NUL, so a type stored
                ' as "ab" followed by two NUL bytes reads back as "ab".
                Me.AnimationType = System.Text.Encoding.ASCII.GetString(Reader.ReadBytes(4)).Split(ChrW(0))(0)
                Me.NumFrames = Reader.ReadSingle
                Me.FrameRate = Reader.ReadSingle
                Me.Cyclic = Reader.ReadUInt32
            End Sub
        End Class
        Partial Public Class AnimationGroupChunk
            Inherits P3D.Chunk
            ''' <summary>
            ''' Stored in the order version, name, group id, channel count. NumChannels is kept as
            ''' given rather than derived from any list.
            ''' </summary>
            Public Version As UInt32
            Public Name As String
            Public GroupId As UInt32
            Public NumChannels As UInt32

            Public Sub New(ByVal ParentChunk As P3D.Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Version)
                Writer.Write(Me.Name)
                Writer.Write(Me.GroupId)
                Writer.Write(Me.NumChannels)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                Dim Reader As New System.IO.BinaryReader(Stream)
                Me.Version = Reader.ReadUInt32
                Me.Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.GroupId = Reader.ReadUInt32
                Me.NumChannels = Reader.ReadUInt32
            End Sub
        End Class
        Partial Public Class OldBillboardQuadGroupChunk
            Inherits P3D.Chunk

            ''' <summary>
            ''' Version, name, shader name, three UInt32 flags and a quad count are read back in the
            ''' order they are written. NumQuads is stored as given.
            ''' </summary>
            Public Version As UInt32
            Public Name As String
            Public Shader As String
            Public ZTest As UInt32
            Public ZWrite As UInt32
            Public Fog As UInt32
            Public NumQuads As UInt32

            Public Sub New(ByVal ParentChunk As P3D.Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Version)
                Writer.Write(Me.Name)
                Writer.Write(Me.Shader)
                Writer.Write(Me.ZTest)
                Writer.Write(Me.ZWrite)
                Writer.Write(Me.Fog)
                Writer.Write(Me.NumQuads)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                Dim Reader As New System.IO.BinaryReader(Stream)
                Me.Version = Reader.ReadUInt32
                Me.Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.Shader = Reader.ReadString.Split(ChrW(0))(0)
                Me.ZTest = Reader.ReadUInt32
                Me.ZWrite = Reader.ReadUInt32
                Me.Fog = Reader.ReadUInt32
                Me.NumQuads = Reader.ReadUInt32

            End Sub
        End Class
        Partial Public Class OldBillboardQuadChunk
            Inherits P3D.Chunk
            Public Version As UInt32
            Public Name As String
            ''' <summary>
            ''' A four-byte ASCII field, read back and cut at the first NUL in the same way as
            ''' AnimationType.
            ''' </summary>
            Public BillboardMode As String
            Public Translation As Microsoft.DirectX.Vector3
            Public Colour As System.Drawing.Color
            Public Uv0 As Microsoft.DirectX.Vector2
            Public Uv1 As Microsoft.DirectX.Vector2
            Public Uv2 As Microsoft.DirectX.Vector2
            Public Uv3 As Microsoft.DirectX.Vector2
            Public Width As Single
            Public Height As Single
            Public Distance As Single
            Public UVOffset As Microsoft.DirectX.Vector2

            Public Sub New(ByVal ParentChunk As P3D.Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Version)
                Writer.Write(Me.Name)
                Writer.Write(Me.BillboardMode, 4, System.Text.Encoding.ASCII)
                ' Vector and quaternion fields go through Write overloads for the DirectX types
                ' and come back through ReadVector3, ReadVector2 and ReadQuaternion, so each pair
                ' must agree on byte layout.
                Writer.Write(Me.Translation)
                Writer.Write(Me.Colour.ToArgb)
                Writer.Write(Me.Uv0)
                Writer.Write(Me.Uv1)
                Writer.Write(Me.Uv2)
                Writer.Write(Me.Uv3)
                Writer.Write(Me.Width)
                Writer.Write(Me.Height)
                Writer.Write(Me.Distance)
                Writer.Write(Me.UVOffset)

            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                Dim Reader As New System.IO.BinaryReader(Stream)
                Me.Version = Reader.ReadUInt32
                Me.Name = Reader.ReadString.Split(ChrW(0))(0)
                Me.BillboardMode = System.Text.Encoding.ASCII.GetString(Reader.ReadBytes(4)).Split(ChrW(0))(0)
                ' Follows the exact order of WriteHeader: translation, ARGB colour, four UV pairs,
                ' width, height, distance, then the UV offset.
                Me.Translation = Reader.ReadVector3
                Me.Colour = System.Drawing.Color.FromArgb(Reader.ReadInt32)
                Me.Uv0 = Reader.ReadVector2
                Me.Uv1 = Reader.ReadVector2
                Me.Uv2 = Reader.ReadVector2
                Me.Uv3 = Reader.ReadVector2
                Me.Width = Reader.ReadSingle
                Me.Height = Reader.ReadSingle
                Me.Distance = Reader.ReadSingle
                Me.UVOffset = Reader.ReadVector2

            End Sub
        End Class
        Partial Public Class OldBillboardDisplayInfoChunk
            Inherits P3D.Chunk
            ''' <summary>
            ''' Has no name field. The layout is Version, a quaternion rotation, a four-byte ASCII
            ''' cut-off mode, a UV range and two Singles.
            ''' </summary>
            Public Version As UInt32
            Public Rotation As Microsoft.DirectX.Quaternion
            Public CutOffMode As String
            Public UVOffsetRange As Microsoft.DirectX.Vector2
            Public SourceRange As Single
            Public EdgeRange As Single

            Public Sub New(ByVal ParentChunk As P3D.Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Version)
                Writer.Write(Me.Rotation)
                Writer.Write(Me.CutOffMode, 4, System.Text.Encoding.ASCII)
                Writer.Write(Me.UVOffsetRange)
                Writer.Write(Me.SourceRange)
                Writer.Write(Me.EdgeRange)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                Dim Reader As New System.IO.BinaryReader(Stream)
                Me.Version = Reader.ReadUInt32
                Me.Rotation = Reader.ReadQuaternion
                ' Four bytes cut at the first NUL, matching the fixed-width write of CutOffMode.
                Me.CutOffMode = System.Text.Encoding.ASCII.GetString(Reader.ReadBytes(4)).Split(ChrW(0))(0)
                Me.UVOffsetRange = Reader.ReadVector2
                Me.SourceRange = Reader.ReadSingle
                Me.EdgeRange = Reader.ReadSingle
            End Sub
        End Class
        Partial Public Class OldBillboardPerspectiveInfoChunk
            Inherits P3D.Chunk
            Public Version As UInt32
            ''' <summary>
            ''' Stored as a four-byte UInt32 directly after Version.
            ''' </summary>
            Public Perspective As UInt32

            Public Sub New(ByVal ParentChunk As P3D.Chunk)
                MyBase.New(ParentChunk)
            End Sub

            Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
                Dim Writer As New System.IO.BinaryWriter(Stream)
                Writer.Write(Me.Version)
                Writer.Write(Me.Perspective)
            End Sub
            Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
                Dim Reader As New System.IO.BinaryReader(Stream)
                Me.Version = Reader.ReadUInt32
                Me.Perspective = Reader.ReadUInt32
            End Sub
        End Class
        Partial Public Class OldParticleSystemChunk
            Inherits P3D.Chunk

            Public Version As UInt32
            Public Name As String
            Public FrameRate As Single
            Public NumAnimFrames As UInt32
            Public NumOLFrames As UInt32
            ''' <summary>
            ''' CycleAnim and EnableSorting are 16-bit fields, while the frame and emitter counts
            ''' are 32-bit.
            ''' </summary>
            Public CycleAnim As UInt16
            Public EnableSorting As UInt16
            Public NumEmitters As UInt32

            Public Sub New(ByVal ParentChunk As Chunk)
                MyBase.New(ParentChunk)
            End Sub

        End Class
    End Class
End Namespace
