' Reads and writes the headers of several kinds of P3D chunk: particle and emitter records, frame
' and multi controllers with their track lists, light groups, history text, shaders with typed
' parameter children, and meshes. Each chunk pairs WriteHeader with ReadHeader, and the two must
' walk the same fields in the same order and byte widths. Strings are BinaryWriter/BinaryReader
' length-prefixed strings, tags are fixed four-byte ASCII fields cut at the first NUL, and numbers
' are little-endian. Shader chunks keep their parameters as child chunks and offer typed get/set
' lookups over Children. Mesh chunks rebuild prim-group children from an OBJ model and then
' regenerate bounding box and sphere children from the prim-group positions.
Imports Microsoft.DirectX
Imports System.Drawing
Imports System.IO
Imports System.Text

Namespace DalnoZo.Radical
Partial Public NotInheritable Class P3D
    Partial Public Class OldParticleSystemChunk
        Inherits Chunk
        ''' <summary>
        ''' Writes the same fields in the order ReadHeader reads them; each value's width comes from
        ''' its field type, which must match the reader, for instance CycleAnim and EnableSorting
        ''' are read back as UInt16.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Version)
            BWriter.Write(Me.Name)
            BWriter.Write(Me.FrameRate)
            BWriter.Write(Me.NumAnimFrames)
            BWriter.Write(Me.NumOLFrames)
            BWriter.Write(Me.CycleAnim)
            BWriter.Write(Me.EnableSorting)
            BWriter.Write(Me.NumEmitters)
        End Sub
        ''' <summary>
        ''' The Length argument (the chunk size) is not used; the reader stays aligned only through
        ''' the fixed field order.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Version = BReader.ReadUInt32
            ' ReadString takes the length-prefixed string that BinaryWriter.Write(String) emits;
            ' splitting on Chr(0) keeps only the text before the first embedded NUL, so a string
            ' starting with NUL yields "".
            Me.Name = BReader.ReadString.Split(Chr(0))(0)
            Me.FrameRate = BReader.ReadSingle
            Me.NumAnimFrames = BReader.ReadUInt32
            Me.NumOLFrames = BReader.ReadUInt32
            Me.CycleAnim = BReader.ReadUInt16
            Me.EnableSorting = BReader.ReadUInt16
            Me.NumEmitters = BReader.ReadUInt32
        End Sub
    End Class
    ''' <summary>
    ''' Emitter header mixing length-prefixed strings with two fixed four-byte ASCII tag fields.
    ''' </summary>
    Public Class OldSpriteEmitterChunk
        Inherits Chunk
        Public Version As UInt32
        Public Name As String
        Public ShaderName As String
        Public AngleMode As String
        Public Angle As Single
        Public TextureAnimMode As String
        Public NumTextureFrames As UInt32
        Public TextureFrameRate As UInt32
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Version)
            BWriter.Write(Me.Name)
            BWriter.Write(Me.ShaderName)
            ' ReadHeader takes exactly four bytes for this field, so whatever this three-argument
            ' overload writes must be four bytes long to keep Angle and the later fields aligned.
            BWriter.Write(Me.AngleMode, 4, Encoding.ASCII)
            BWriter.Write(Me.Angle)
            BWriter.Write(Me.TextureAnimMode, 4, Encoding.ASCII)
            BWriter.Write(Me.NumTextureFrames)
            BWriter.Write(Me.TextureFrameRate)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Version = BReader.ReadUInt32
            Me.Name = BReader.ReadString.Split(Chr(0))(0)
            Me.ShaderName = BReader.ReadString.Split(Chr(0))(0)
            ' Four raw bytes, ASCII-decoded and cut at the first NUL, so a three-letter tag padded
            ' with one zero byte comes back as three characters.
            Me.AngleMode = Encoding.ASCII.GetString(BReader.ReadBytes(4)).Split(Chr(0))(0)
            Me.Angle = BReader.ReadSingle
            Me.TextureAnimMode = Encoding.ASCII.GetString(BReader.ReadBytes(4)).Split(Chr(0))(0)
            Me.NumTextureFrames = BReader.ReadUInt32
            Me.TextureFrameRate = BReader.ReadUInt32
        End Sub
    End Class
    ''' <summary>
    ''' Base emitter header: a version, a name string, two four-byte tags, then fixed-size numeric
    ''' settings.
    ''' </summary>
    Public Class OldBaseEmitterChunk
        Inherits Chunk
        Public Version As UInt32
        Public Name As String
        Public ParticleType As String
        Public GeneratorType As String
        Public ZTest As UInt32
        Public ZWrite As UInt32
        Public Fog As UInt32
        Public MaxParticles As UInt32
        Public InfiniteLife As UInt32
        Public RotationalCohesion As Single
        Public TranslationalCohesion As Single

        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Version)
            BWriter.Write(Me.Name)
            ' ParticleType and GeneratorType are each a fixed four-byte field on read, so they sit
            ' back to back straight after the Name string.
            BWriter.Write(Me.ParticleType, 4, Encoding.ASCII)
            BWriter.Write(Me.GeneratorType, 4, Encoding.ASCII)
            BWriter.Write(Me.ZTest)
            BWriter.Write(Me.ZWrite)
            BWriter.Write(Me.Fog)
            BWriter.Write(Me.MaxParticles)
            BWriter.Write(Me.InfiniteLife)
            BWriter.Write(Me.RotationalCohesion)
            BWriter.Write(Me.TranslationalCohesion)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Version = BReader.ReadUInt32
            Me.Name = BReader.ReadString.Split(Chr(0))(0)
            Me.ParticleType = Encoding.ASCII.GetString(BReader.ReadBytes(4)).Split(Chr(0))(0)
            Me.GeneratorType = Encoding.ASCII.GetString(BReader.ReadBytes(4)).Split(Chr(0))(0)
            ' The five UInt32 values and two Singles that follow are four bytes each, 28 bytes in
            ' total after the two tags.
            Me.ZTest = BReader.ReadUInt32
            Me.ZWrite = BReader.ReadUInt32
            Me.Fog = BReader.ReadUInt32
            Me.MaxParticles = BReader.ReadUInt32
            Me.InfiniteLife = BReader.ReadUInt32
            Me.RotationalCohesion = BReader.ReadSingle
            Me.TranslationalCohesion = BReader.ReadSingle
        End Sub

    End Class
    ''' <summary>
    ''' Header of a version number and two length-prefixed strings, the second kept uninterpreted in
    ''' Unknown.
    ''' </summary>
    Public Class UnknownGroundEffectsChunk
        Inherits Chunk
        Public Version As UInt32
        Public Name As String
        Public Unknown As String
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Version)
            BWriter.Write(Me.Name)
            BWriter.Write(Me.Unknown)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Version = BReader.ReadUInt32
            Me.Name = BReader.ReadString.Split(Chr(0))(0)
            Me.Unknown = BReader.ReadString.Split(Chr(0))(0)
        End Sub
    End Class
    ''' <summary>
    ''' Controller header whose Type is a four-byte tag between the Name string and a Single frame
    ''' offset, followed by two more length-prefixed strings.
    ''' </summary>
    Public Class OldFrameControllerChunk
        Inherits Chunk
        Public Version As UInt32
        Public Name As String
        Public Type As String
        Public FrameOffset As Single
        Public HierarchyName As String
        Public AnimationName As String
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Version)
            BWriter.Write(Me.Name)
            BWriter.Write(Me.Type, 4, Encoding.ASCII)
            BWriter.Write(Me.FrameOffset)
            BWriter.Write(Me.HierarchyName)
            BWriter.Write(Me.AnimationName)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Version = BReader.ReadUInt32
            Me.Name = BReader.ReadString.Split(Chr(0))(0)
            Me.Type = Encoding.ASCII.GetString(BReader.ReadBytes(4)).Split(Chr(0))(0)
            Me.FrameOffset = BReader.ReadSingle
            Me.HierarchyName = BReader.ReadString.Split(Chr(0))(0)
            Me.AnimationName = BReader.ReadString.Split(Chr(0))(0)
        End Sub
    End Class
    ''' <summary>
    ''' Unlike the other headers here, Name comes before Version, so both methods must keep the
    ''' order Name, Version, Length, Framerate, NumTracks.
    ''' </summary>
    Public Class MultiControllerChunk
        Inherits Chunk
        Public Name As String
        Public Version As UInt32
        Public Length As Single
        Public Framerate As Single
        Public NumTracks As UInt32
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Name)
            BWriter.Write(Me.Version)
            BWriter.Write(Me.Length)
            BWriter.Write(Me.Framerate)
            ' NumTracks is a plain field written as stored, not computed from any track list.
            BWriter.Write(Me.NumTracks)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Name = BReader.ReadString.Split(Chr(0))(0)
            Me.Version = BReader.ReadUInt32
            ' Me. is required: inside this method the bare name Length is the Long chunk-size
            ' parameter, which shadows the Single field.
            Me.Length = BReader.ReadSingle
            Me.Framerate = BReader.ReadSingle
            Me.NumTracks = BReader.ReadUInt32
        End Sub
    End Class
    ''' <summary>
    ''' Holds a count-prefixed list of tracks, each a name string and three Singles, written and
    ''' read inline in the header.
    ''' </summary>
    Public Class MultiControllerTracksChunk
        Inherits Chunk
        Public Tracks As New List(Of Track)
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        ''' <summary>
        ''' Derived from Tracks on every call, so writing always emits the current list size.
        ''' </summary>
        Public ReadOnly Property NumTracks() As UInt32
            Get
                Return Me.Tracks.Count
            End Get
        End Property
        Public Class Track
            Public Name As String
            Public StartTime As Single
            Public EndTime As Single
            Public Scale As Single
            ''' <summary>
            ''' One track is a length-prefixed name, then StartTime, EndTime and Scale as four-byte
            ''' Singles.
            ''' </summary>
            Public Sub Write(ByVal Stream As System.IO.Stream)
                Dim BWriter As New BinaryWriter(Stream)
                BWriter.Write(Me.Name)
                BWriter.Write(Me.StartTime)
                BWriter.Write(Me.EndTime)
                BWriter.Write(Me.Scale)
            End Sub
            Public Sub Read(ByVal Stream As System.IO.Stream)
                Dim BReader As New BinaryReader(Stream)
                Me.Name = BReader.ReadString.Split(Chr(0))(0)
                Me.StartTime = BReader.ReadSingle
                Me.EndTime = BReader.ReadSingle
                Me.Scale = BReader.ReadSingle
            End Sub
        End Class
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            ' The count goes first so ReadHeader knows how many Track records follow; each track
            ' then writes through its own writer on the same stream, right after the count.
            BWriter.Write(Me.NumTracks)
            For Each Track As Track In Me.Tracks
                Track.Write(Stream)
            Next
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Dim fdsa As UInt32
            ' UInt32 minus the Integer literal is evaluated as Long, so a count of zero gives an
            ' upper bound of -1 and the loop adds nothing; new tracks are appended to whatever
            ' Tracks already holds.
            fdsa = BReader.ReadUInt32
            For i As Integer = 0 To fdsa - 1
                Dim Track As New Track
                Track.Read(Stream)
                Me.Tracks.Add(Track)
            Next
        End Sub
    End Class
    ''' <summary>
    ''' Light group header: a name, a UInt32 count, then that many length-prefixed light names.
    ''' </summary>
    Public Class LightGroupChunk
        Inherits Chunk
        Public Name As String
        ''' <summary>
        ''' Counted from the Lights array, so Lights must be assigned before NumLights or
        ''' WriteHeader is used.
        ''' </summary>
        ReadOnly Property NumLights() As UInt32
            Get
                Return (Me.Lights.Count)
            End Get
        End Property
        Public Lights() As String
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Name)
            BWriter.Write(Me.NumLights)
            ' The loop bound comes from the same array that is written, so the stored count and
            ' the names that follow agree.
            For i As Integer = 0 To Me.NumLights - 1
                BWriter.Write(Me.Lights(i))
            Next
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Name = BReader.ReadString.Split(Chr(0))(0)
            Dim LightList As New List(Of String)
            Dim NumLights As UInt32
            ' As with the track count, a zero count makes the loop bound -1 and leaves Lights as
            ' an empty array rather than Nothing.
            NumLights = BReader.ReadUInt32()
            For i As Integer = 0 To NumLights - 1
                LightList.Add(BReader.ReadString.Split(Chr(0))(0))
            Next
            Me.Lights = LightList.ToArray
        End Sub
    End Class
    ''' <summary>
    ''' History lines are stored with a UInt16 line count and a one-byte length per line, not the
    ''' variable-length string prefix used elsewhere in this file.
    ''' </summary>
    Public Class HistoryChunk
        Inherits Chunk
        ''' <summary>
        ''' The array length is narrowed to UInt16, so more than 65535 lines cannot be converted and
        ''' throws OverflowException.
        ''' </summary>
        ReadOnly Property NumLines() As UInt16
            Get
                Return Me.History.Count
            End Get
        End Property
        Public History() As String
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.NumLines)
            For i As Integer = 0 To Me.NumLines - 1
                ' One length byte, then the ASCII text, as ReadHeader reads it.
                BWriter.Write(CByte(Me.History(i).Length))
                ' ASCII encoding turns every character into one byte (characters outside ASCII
                ' become '?'), so the byte count equals the length just written; CByte throws for
                ' lines longer than 255 characters.
                BWriter.Write(Encoding.ASCII.GetBytes(Me.History(i)))
            Next
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Dim HistoryList As New List(Of String)
            Dim NumLines As UInt16
            NumLines = BReader.ReadUInt16
            For i As Integer = 0 To NumLines - 1
                ' The inner ReadByte runs first and supplies the byte count for ReadBytes; any
                ' text after the first NUL in a line is dropped.
                HistoryList.Add(Encoding.ASCII.GetString(BReader.ReadBytes(BReader.ReadByte)).Split(Chr(0))(0))
            Next
            Me.History = HistoryList.ToArray
        End Sub
    End Class
    ''' <summary>
    ''' Shader header plus lookup helpers over its parameter child chunks, keyed both by the
    ''' four-byte parameter name and by the concrete parameter type.
    ''' </summary>
    Public Class ShaderChunk
        Inherits Chunk
        Public Name As String
        Public Version As UInt32
        Public PddiShaderName As String
        Public HasTranslucency As UInt32
        Public VertexNeeds As UInt32
        Public VertexMask As UInt32
        ''' <summary>
        ''' Equals the number of all children, not only parameter children, and is what WriteHeader
        ''' stores as the count.
        ''' </summary>
        ReadOnly Property NumParams() As UInt32
            Get
                Return Me.Children.Count
            End Get
        End Property
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Name)
            BWriter.Write(Me.Version)
            BWriter.Write(Me.PddiShaderName)
            BWriter.Write(Me.HasTranslucency)
            BWriter.Write(Me.VertexNeeds)
            BWriter.Write(Me.VertexMask)
            BWriter.Write(Me.NumParams)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Name = BReader.ReadString.Split(Chr(0))(0)
            Me.Version = BReader.ReadUInt32
            Me.PddiShaderName = BReader.ReadString.Split(Chr(0))(0)
            Me.HasTranslucency = BReader.ReadUInt32
            Me.VertexNeeds = BReader.ReadUInt32
            Me.VertexMask = BReader.ReadUInt32
            ' The stored count is read only to move the stream past it; it is not kept, and
            ' NumParams is recomputed from Children when needed.
            Dim NumParams = BReader.ReadUInt32
        End Sub
        ''' <summary>
        ''' Linear scan of Children returning the first texture parameter whose Param matches
        ''' exactly; the type test is exact, so a subclass would not match. Example: with children
        ''' [IntParam "TEX"=3, TextureParam "TEX"="a"], the int child is skipped and "a" is
        ''' returned; with no match the caller's Default is returned.
        ''' </summary>
        Public Function GetTextureParam(ByVal Param As String, ByVal [Default] As String) As String
            Dim i As Integer = 0
            Do While i < Me.Children.Count
                Dim Child As Object = Me.Children(i)
                If Child.GetType Is GetType(ShaderTextureParamChunk) Then
                    If CType(Child, ShaderTextureParamChunk).Param = Param Then
                        Return CType(Child, ShaderTextureParamChunk).Value
                    End If
                End If
                i += 1
            Loop

            Return [Default]
        End Function
        ''' <summary>
        ''' Updates the first matching texture parameter in place, or else appends a new child with
        ''' this name and value, so repeated calls with one name do not add a second child.
        ''' </summary>
        Public Sub SetTextureParam(ByVal Param As String, ByVal Value As String)
            Dim i As Integer = 0
            Do While i < Me.Children.Count
                Dim Child As Object = Me.Children(i)
                If Child.GetType Is GetType(ShaderTextureParamChunk) Then
                    If CType(Child, ShaderTextureParamChunk).Param = Param Then
                        CType(Child, ShaderTextureParamChunk).Value = Value
                        Exit Sub
                    End If
                End If
                i += 1
            Loop
            Children.Add(New ShaderTextureParamChunk(Me, Param, Value))
        End Sub
        ''' <summary>
        ''' Same exact-type scan as GetTextureParam but over int parameters; a texture or float
        ''' parameter with the same name is ignored.
        ''' </summary>
        Public Function GetIntParam(ByVal Param As String, ByVal [Default] As UInt32) As UInt32
            Dim i As Integer = 0
            Do While i < Me.Children.Count
                Dim Child As Object = Me.Children(i)
                If Child.GetType Is GetType(ShaderIntParamChunk) Then
                    If CType(Child, ShaderIntParamChunk).Param = Param Then
                        Return CType(Child, ShaderIntParamChunk).Value
                    End If
                End If
                i += 1
            Loop

            Return [Default]
        End Function
        ''' <summary>
        ''' Update-or-append like SetTextureParam; a newly created child gets the ShaderIntParam
        ''' identifier through its constructor.
        ''' </summary>
        Public Sub SetIntParam(ByVal Param As String, ByVal Value As UInt32)
            Dim i As Integer = 0
            Do While i < Me.Children.Count
                Dim Child As Object = Me.Children(i)
                If Child.GetType Is GetType(ShaderIntParamChunk) Then
                    If CType(Child, ShaderIntParamChunk).Param = Param Then
                        CType(Child, ShaderIntParamChunk).Value = Value
                        Exit Sub
                    End If
                End If
                i += 1
            Loop

            Children.Add(New ShaderIntParamChunk(Me, Param, Value))
        End Sub
        ''' <summary>
        ''' Float version of the lookup, returning Default when no float parameter has this name.
        ''' </summary>
        Public Function GetFloatParam(ByVal Param As String, ByVal [Default] As Single) As Single
            Dim i As Integer = 0
            Do While i < Me.Children.Count
                Dim Child As Object = Me.Children(i)
                If Child.GetType Is GetType(ShaderFloatParamChunk) Then
                    If CType(Child, ShaderFloatParamChunk).Param = Param Then
                        Return CType(Child, ShaderFloatParamChunk).Value
                    End If
                End If
                i += 1
            Loop

            Return [Default]
        End Function
        ''' <summary>
        ''' Update-or-append for float parameters; a name used by another parameter type still gets
        ''' its own float child.
        ''' </summary>
        Public Sub SetFloatParam(ByVal Param As String, ByVal Value As Single)
            Dim i As Integer = 0
            Do While i < Me.Children.Count
                Dim Child As Object = Me.Children(i)
                If Child.GetType Is GetType(ShaderFloatParamChunk) Then
                    If CType(Child, ShaderFloatParamChunk).Param = Param Then
                        CType(Child, ShaderFloatParamChunk).Value = Value
                        Exit Sub
                    End If
                End If
                i += 1
            Loop

            Children.Add(New ShaderFloatParamChunk(Me, Param, Value))
        End Sub
        ''' <summary>
        ''' Colour lookup, returning the Color held by the first matching colour parameter.
        ''' </summary>
        Public Function GetColourParam(ByVal Param As String, ByVal [Default] As Color) As Color
            Dim i As Integer = 0
            Do While i < Me.Children.Count
                Dim Child As Object = Me.Children(i)
                If Child.GetType Is GetType(ShaderColourParamChunk) Then
                    If CType(Child, ShaderColourParamChunk).Param = Param Then
                        Return CType(Child, ShaderColourParamChunk).Value
                    End If
                End If
                i += 1
            Loop

            Return [Default]
        End Function
        ''' <summary>
        ''' Update-or-append for colour parameters, matched only against ShaderColourParamChunk
        ''' children.
        ''' </summary>
        Public Sub SetColourParam(ByVal Param As String, ByVal Value As Color)
            Dim i As Integer = 0
            Do While i < Me.Children.Count
                Dim Child As Object = Me.Children(i)
                If Child.GetType Is GetType(ShaderColourParamChunk) Then
                    If CType(Child, ShaderColourParamChunk).Param = Param Then
                        CType(Child, ShaderColourParamChunk).Value = Value
                        Exit Sub
                    End If
                End If
                i += 1
            Loop

            Children.Add(New ShaderColourParamChunk(Me, Param, Value))
        End Sub
        ''' <summary>
        ''' Collects children whose immediate base type is ShaderParamChunk, which covers the four
        ''' typed parameter classes but not any class derived from one of them; the order follows
        ''' Children.
        ''' </summary>
        Public Function GetParams() As ShaderParamChunk()
            Dim i As Integer = 0
            Dim ReturnList As New List(Of ShaderParamChunk)
            Do While i < Me.Children.Count
                Dim Child As Chunk = Me.Children(i)
                If Child.GetType.BaseType Is GetType(ShaderParamChunk) Then
                    ReturnList.Add(Child)
                End If
                i += 1
            Loop
            Return ReturnList.ToArray
        End Function
    End Class
    ''' <summary>
    ''' Common base for typed shader parameters; Param is the four-byte ASCII name at the start of
    ''' every parameter header.
    ''' </summary>
    Public MustInherit Class ShaderParamChunk
        Inherits Chunk
        Public Param As String
        ''' <summary>
        ''' Sets _Identifier from the caller so a parameter built in code carries its kind; the
        ''' one-argument constructor leaves _Identifier as the base Chunk constructor sets it.
        ''' </summary>
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Param As String, ByVal Type As Chunk.Identifier)
            MyBase.New(ParentChunk)
            Me._Identifier = Type
            Me.Param = Param
        End Sub
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        ''' <summary>
        ''' Each typed subclass overrides both methods and writes Param itself before its value, so
        ''' this base pair covers only the name field.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Param, 4, Encoding.ASCII)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Param = Encoding.ASCII.GetString(BReader.ReadBytes(4)).Split(Chr(0))(0)
        End Sub
    End Class
    ''' <summary>
    ''' Texture parameter: the four-byte name followed by a length-prefixed string value.
    ''' </summary>
    Public Class ShaderTextureParamChunk
        Inherits ShaderParamChunk
        Public Value As String
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Param As String, ByVal Value As String)
            MyBase.New(ParentChunk, Param, Chunk.Identifier.ShaderTextureParam)
            Me.Value = Value
        End Sub
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Param, 4, Encoding.ASCII)
            BWriter.Write(Me.Value)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As System.IO.Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Param = Encoding.ASCII.GetString(BReader.ReadBytes(4)).Split(Chr(0))(0)
            Me.Value = BReader.ReadString.Split(Chr(0))(0)
        End Sub
    End Class
    ''' <summary>
    ''' Int parameter: the four-byte name followed by a UInt32, eight bytes in all.
    ''' </summary>
    Public Class ShaderIntParamChunk
        Inherits ShaderParamChunk
        Public Value As UInt32
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Param As String, ByVal Value As UInt32)
            MyBase.New(ParentChunk, Param, Chunk.Identifier.ShaderIntParam)
            Me.Value = Value
        End Sub
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Param, 4, Encoding.ASCII)
            BWriter.Write(Me.Value)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Param = Encoding.ASCII.GetString(BReader.ReadBytes(4)).Split(Chr(0))(0)
            Me.Value = BReader.ReadUInt32
        End Sub
    End Class
    ''' <summary>
    ''' Float parameter: the four-byte name followed by a four-byte Single.
    ''' </summary>
    Public Class ShaderFloatParamChunk
        Inherits ShaderParamChunk
        Public Value As Single
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Param As String, ByVal Value As Single)
            MyBase.New(ParentChunk, Param, Chunk.Identifier.ShaderFloatParam)
            Me.Value = Value
        End Sub
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Param, 4, Encoding.ASCII)
            BWriter.Write(Me.Value)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Param = Encoding.ASCII.GetString(BReader.ReadBytes(4)).Split(Chr(0))(0)
            Me.Value = BReader.ReadSingle
        End Sub
    End Class
    ''' <summary>
    ''' Colour parameter: the four-byte name followed by the colour packed into one Int32.
    ''' </summary>
    Public Class ShaderColourParamChunk
        Inherits ShaderParamChunk
        Public Value As Color
        Public Sub New(ByVal ParentChunk As Chunk, ByVal Param As String, ByVal Value As Color)
            MyBase.New(ParentChunk, Param, Chunk.Identifier.ShaderColourParam)
            Me.Value = Value
        End Sub
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Param, 4, Encoding.ASCII)
            ' ToArgb packs alpha, red, green and blue from the high byte to the low byte, and
            ' BinaryWriter stores the Int32 little-endian, so opaque red (&HFFFF0000) is written
            ' as bytes 00 00 FF FF.
            BWriter.Write(Me.Value.ToArgb)
        End Sub
        Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
            Dim BReader As New BinaryReader(Stream)
            Me.Param = Encoding.ASCII.GetString(BReader.ReadBytes(4)).Split(Chr(0))(0)
            ' FromArgb rebuilds the same four channels from the Int32, so the channel values
            ' survive a round trip.
            Me.Value = Color.FromArgb(BReader.ReadInt32)
        End Sub
    End Class
    Partial Public Class MeshChunk
        Inherits Chunk
        Public Name As String
        Public Version As UInt32
        Public Sub New(ByVal ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        ''' <summary>
        ''' Replaces any bounding box and sphere children with new ones computed from the positions
        ''' of all prim groups; the sphere is centred on the box centre, and its radius is the
        ''' distance to the farthest position from that centre.
        ''' </summary>
        Public Sub UpdateBounds()
            Dim r As Integer = 0
            Do While r < Me.Children.Count
                ' The index only advances when nothing is removed, because Remove shifts later
                ' children down into the current slot.
                If Me.Children(r).GetType Is GetType(BoundingBoxChunk) Or Me.Children(r).GetType Is GetType(BoundingSphereChunk) Then
                    Me.Children.Remove(Me.Children(r))
                Else
                    r += 1
                End If
            Loop

            Dim MinVec As New Vector3(0, 0, 0)
            Dim MaxVec As New Vector3(0, 0, 0)
            Dim CenterVec As New Vector3(0, 0, 0)
            Dim Radius As Single = 0
            ' First makes the first position seed both corners, so a mesh lying wholly away from
            ' the origin is not stretched toward it by the zero start vectors.
            Dim First As Boolean = True
            Dim PrimGroups = GetOldPrimGroups()
            For Each PrimGroup In PrimGroups
                Dim PositionList = PrimGroup.GetPositionList
                For Each Position In PositionList.Positions
                    If First OrElse Position.X < MinVec.X Then
                        MinVec.X = Position.X
                    End If
                    If First OrElse Position.Y < MinVec.Y Then
                        MinVec.Y = Position.Y
                    End If
                    If First OrElse Position.Z < MinVec.Z Then
                        MinVec.Z = Position.Z
                    End If
                    If First OrElse Position.X > MaxVec.X Then
                        MaxVec.X = Position.X
                    End If
                    If First OrElse Position.Y > MaxVec.Y Then
                        MaxVec.Y = Position.Y
                    End If
                    If First OrElse Position.Z > MaxVec.Z Then
                        MaxVec.Z = Position.Z
                    End If
                    First = False
                Next
            Next
            ' Example: positions (0,0,0), (2,0,0) and (0,4,0) give min (0,0,0), max (2,4,0) and
            ' centre (1,2,0).
            CenterVec.X = (MinVec.X + MaxVec.X) / 2
            CenterVec.Y = (MinVec.Y + MaxVec.Y) / 2
            CenterVec.Z = (MinVec.Z + MaxVec.Z) / 2
            For Each PrimGroup In PrimGroups
                Dim PositionList = PrimGroup.GetPositionList
                For Each Position In PositionList.Positions
                    ' In that example every point is sqrt(1+4), about 2.236, from the centre, so
                    ' Radius is about 2.236; a sphere centred on the box can be larger than the
                    ' tightest enclosing sphere.
                    Dim dRadius As Single = (Position - CenterVec).Length
                    If dRadius > Radius Then
                        Radius = dRadius
                    End If
                Next
            Next
            ' With no positions at all, First stays True and the mesh is left with no bounds
            ' children, since the old ones were already removed.
            If Not First Then
                Me.Children.Add(New BoundingBoxChunk(Me, MinVec, MaxVec))
                Me.Children.Add(New BoundingSphereChunk(Me, CenterVec, Radius))
            End If
        End Sub
        ''' <summary>
        ''' Rebuilds the mesh geometry from an OBJ model: existing prim groups of both kinds are
        ''' removed, one OldPrimGroupChunk is created per material, and bounds are recomputed last
        ''' because they are read from the new prim groups.
        ''' </summary>
        Public Sub LoadFromOBJ(ByVal OBJ As Model)
            Dim d As Integer = 0
            Do While d < Me.Children.Count
                ' Matching here is by exact runtime type, while GetOldPrimGroups matches by
                ' identifier.
                If Me.Children(d).GetType Is GetType(OldPrimGroupChunk) Or Me.Children(d).GetType Is GetType(PrimGroupChunk) Then
                    Me.Children.Remove(Me.Children(d))
                Else
                    d += 1
                End If
            Loop

            For Each Mat In OBJ.GetMaterials(True)
                ' Concatenating with "" turns a Nothing material name into an empty string before
                ' it reaches the constructor.
                Dim PrimGroup As New OldPrimGroupChunk(Me, 0, Mat & "", 0)
                PrimGroup.LoadFromOBJ(OBJ, True, Mat)
                Me.Children.Add(PrimGroup)
            Next
            Me.UpdateBounds()
        End Sub
        ''' <summary>
        ''' Selects children by identifier, either OldPrimGroup or PrimGroup; each such child must
        ''' be an OldPrimGroupChunk instance for the implicit conversion into the list to succeed.
        ''' </summary>
        Public Function GetOldPrimGroups() As OldPrimGroupChunk()
            Dim Pos As Integer = 0
            Dim MyList As New List(Of OldPrimGroupChunk)
            Do While Pos < Me.Children.Count
                If Me.Children(Pos)._Identifier = Chunk.Identifier.OldPrimGroup OrElse Me.Children(Pos)._Identifier = Chunk.Identifier.PrimGroup Then
                    MyList.Add(Me.Children(Pos))
                End If

                Pos += 1
            Loop
            Return MyList.ToArray
        End Function
        ''' <summary>
        ''' Recounted from Children on every access, so WriteHeader always writes the number of prim
        ''' groups present at that moment.
        ''' </summary>
        Public ReadOnly Property NumPrimGroups() As UInt32
            Get
                Return Me.GetOldPrimGroups.Length
            End Get
        End Property
        ''' <summary>
        ''' Each prim group adds its data to the same model and receives this mesh's Name in a
        ''' one-element array.
        ''' </summary>
        Public Sub ConvertToOBJ(ByVal OBJ As Model)
            For Each PrimGroup In Me.GetOldPrimGroups
                PrimGroup.ConvertToOBJ(OBJ, {Me.Name})
            Next
        End Sub

        ''' <summary>
        ''' The header is the name, the version and the derived prim-group count, in that order.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As System.IO.Stream)
            Dim BWriter As New BinaryWriter(Stream)
            BWriter.Write(Me.Name)
            BWriter.Write(Me.Version)
            BWriter.Write(Me.NumPrimGroups)
        End Sub
    End Class
End Class
End Namespace
