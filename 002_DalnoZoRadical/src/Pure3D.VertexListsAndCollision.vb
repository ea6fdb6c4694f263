' Declares the vertex-list, index-list, surface-type and collision chunk types of the Pure3D
' format, each nested in Pure3D and each reading and writing its own header through BinaryReader
' and BinaryWriter. Most headers are a UInt32 count followed by that many fixed-size records, so
' each ReadHeader must consume fields in exactly the order its WriteHeader emits them.
' GroundCollisionChunk also converts to and from an OBJ-style Model. ConvertToOBJ emits positions,
' per-face normals and faces grouped by surface type. LoadFromOBJ rebuilds the arrays, an optional
' SurfaceTypeListChunk child, and fresh bounding sphere and box children through UpdateBounds.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Globalization
Imports SlimDX

Namespace DalnoZo.Radical
Partial Public NotInheritable Class Pure3D

#Region "Chunk Types"
    Partial Public Class OldPrimGroupChunk
        Inherits Pure3D.Chunk

        Partial Public Class VertexIndices

            ''' <summary>
            ''' Only Position is required; a Nothing Normal, UV or Colour argument leaves that field
            ''' untouched, so callers can build a vertex from whichever attribute indices the
            ''' primitive group carries.
            ''' </summary>
            Public Sub New(ByVal Position As UInt32, ByVal Normal As UInt32?, ByVal UV As UInt32?, ByVal Colour As UInt32?)
                Me.Position = Position
                If Normal.HasValue Then
                    Me.Normal = Normal.Value
                End If
                If UV.HasValue Then
                    Me.UV = UV.Value
                End If
                If Colour.HasValue Then
                    Me.Colour = Colour.Value
                End If
            End Sub

            ''' <summary>
            ''' Nothing arguments act as wildcards: only attributes actually supplied are compared,
            ''' so IsVertex(5, Nothing, 2, Nothing) matches any entry with Position 5 and UV 2
            ''' whatever its normal or colour.
            ''' </summary>
            Public Function IsVertex(ByVal Position As UInt32, ByVal Normal As UInt32?, ByVal UV As UInt32?, ByVal Colour As UInt32?) As Boolean
                If Me.Position <> Position Then Return False
                If Normal.HasValue AndAlso Me.Normal <> Normal.Value Then Return False
                If UV.HasValue AndAlso Me.UV <> UV.Value Then Return False
                If Colour.HasValue AndAlso Me.Colour <> Colour.Value Then Return False
                Return True
            End Function
        End Class

        ''' <summary>
        ''' Bit flags that are OR-ed together to describe which per-vertex streams a primitive group
        ''' has, e.g. UVs Or Normals gives &amp;H11; values are written to the header as a raw
        ''' UInt32 by the primitive group header code.
        ''' </summary>
        <Flags()>
        Public Enum VertexTypes As UInt32
            UVs = &H1
            <ReflectionUtil.DisplayName("UVs 2")> UVs2 = &H2
            <ReflectionUtil.DisplayName("UVs 3")> UVs3 = &H4
            <ReflectionUtil.DisplayName("UVs 4")> UVs4 = &H8
            Normals = &H10
            Colours = &H20
            Matrices = &H80
            Weights = &H100
            Unknown = &H2000
        End Enum

        ''' <summary>
        ''' Stored in the primitive group header as a UInt32, so the numeric values must stay as
        ''' they are for existing files to read correctly.
        ''' </summary>
        Public Enum PrimitiveTypes As UInt32
            <ReflectionUtil.DisplayName("Triangle List")> TriangleList = 0
            <ReflectionUtil.DisplayName("Triangle Strip")> TriangleStrip = 1
            <ReflectionUtil.DisplayName("Line List")> LineList = 2
            <ReflectionUtil.DisplayName("Line Strip")> LineStrip = 3
        End Enum

        ''' <summary>
        ''' Selects how vertices are laid out when a primitive group is built: None, one entry per
        ''' corner (Sequential), or shared vertices referenced by an index list (Indexed).
        ''' </summary>
        Public Enum IndexModes
            None
            Sequential
            Indexed
        End Enum

    End Class

    ''' <summary>
    ''' Extends the old primitive group header with four extra UInt32 fields appended after the
    ''' matrix count.
    ''' </summary>
    Public Class PrimGroupChunk
        Inherits Pure3D.OldPrimGroupChunk

        ''' <summary>
        ''' Stored and re-emitted verbatim; nothing in this class interprets these four values.
        ''' </summary>
        <ReflectionUtil.DisplayName("Memory Imaged")> Public MemoryImaged As UInt32
        <ReflectionUtil.DisplayName("Optimised")> Public Optimized As UInt32
        <ReflectionUtil.DisplayName("Vertex Animated")> Public VertexAnimated As UInt32
        <ReflectionUtil.DisplayName("Vertex Animated Mask")> Public VertexAnimatedMask As UInt32

        Public Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        ''' <summary>
        ''' Field order here is the on-disk layout: version, shader name, primitive type, vertex
        ''' type, vertex, index and matrix counts, then the four extra fields; ReadHeader mirrors it
        ''' exactly.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(Version)
            WriteString(fs, ShaderName)
            fs.Write(CUInt(Me.PrimitiveType))
            fs.Write(CUInt(Me.VertexType))
            fs.Write(NumVertices)
            fs.Write(NumIndices)
            fs.Write(NumMatrices)
            fs.Write(MemoryImaged)
            fs.Write(Optimized)
            fs.Write(VertexAnimated)
            fs.Write(VertexAnimatedMask)
        End Sub

        ''' <summary>
        ''' Enum fields are read as raw UInt32 and cast, so unknown primitive or vertex type values
        ''' are kept rather than rejected.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Me.Version = fs.ReadUInt32
            Me.ShaderName = ReadString(fs, Me.Messages)
            Me.PrimitiveType = CType(fs.ReadUInt32, OldPrimGroupChunk.PrimitiveTypes)
            Me.VertexType = CType(fs.ReadUInt32, OldPrimGroupChunk.VertexTypes)
            Me.NumVertices = fs.ReadUInt32
            Me.NumIndices = fs.ReadUInt32
            Me.NumMatrices = fs.ReadUInt32
            Me.MemoryImaged = fs.ReadUInt32
            Me.Optimized = fs.ReadUInt32
            Me.VertexAnimated = fs.ReadUInt32
            Me.VertexAnimatedMask = fs.ReadUInt32
        End Sub

    End Class

    ''' <summary>
    ''' Its header is a single string written with the shared WriteString helper and read back with
    ''' ReadString.
    ''' </summary>
    Public Class VertexShaderChunk
        Inherits Pure3D.Chunk

        <ReflectionUtil.DisplayName("Vertex Shader Name")> Public VertexShaderName As String

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            WriteString(fs, VertexShaderName)
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Me.VertexShaderName = ReadString(fs, Me.Messages)
        End Sub

    End Class

    ''' <summary>
    ''' Header is a UInt32 count followed by one Vector3 per position.
    ''' </summary>
    Public Class PositionListChunk
        Inherits Chunk

        Public Positions() As Vector3

        ''' <summary>
        ''' Used when building a chunk from existing data; the array is stored as given, not copied.
        ''' </summary>
        Sub New(ByVal File As File, ByVal Positions() As Vector3)
            MyBase.New(File, Types.PositionList)
            Me.Positions = Positions
        End Sub

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            ' Positions must not be Nothing here; an empty array writes just a zero count.
            fs.Write(Positions.Length)
            For Each Pos As Vector3 In Positions
                fs.Write(Pos)
            Next
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            ' Count is UInt32, so Count - 1 is evaluated as a Long: a zero count gives -1 and the
            ' loop reads nothing instead of wrapping to a huge bound.
            Dim Count As UInt32 = fs.ReadUInt32
            Dim NewPositions As New List(Of Vector3)
            For i As Integer = 0 To Count - 1
                NewPositions.Add(fs.ReadVector3)
            Next
            Me.Positions = NewPositions.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Same layout as PositionListChunk: a UInt32 count then one Vector3 per normal.
    ''' </summary>
    Public Class NormalListChunk
        Inherits Chunk

        Public Normals() As Vector3

        Sub New(ByVal File As File, ByVal Normals() As Vector3)
            MyBase.New(File, Types.NormalList)
            Me.Normals = Normals
        End Sub

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(Normals.Length)
            For Each Norm As Vector3 In Normals
                fs.Write(Norm)
            Next
        End Sub

        ''' <summary>
        ''' As with positions, a zero count yields an empty array rather than Nothing.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Dim Count As UInt32 = fs.ReadUInt32
            Dim NewNormals As New List(Of Vector3)
            For i As Integer = 0 To Count - 1
                NewNormals.Add(fs.ReadVector3)
            Next
            Me.Normals = NewNormals.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Normals are kept as opaque packed bytes; the count written is the byte length, not a number
    ''' of vectors.
    ''' </summary>
    Public Class PackedNormalListChunk
        Inherits Chunk

        Public Normals() As Byte

        Sub New(ByVal File As File, ByVal Normals() As Byte)
            MyBase.New(File, Types.PackedNormalList)
            Me.Normals = Normals
        End Sub

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(Normals.Length)
            fs.Write(Normals)
        End Sub

        ''' <summary>
        ''' BinaryReader.ReadBytes returns fewer bytes than requested if the stream ends early, so
        ''' Normals may be shorter than the stored count.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Dim Count As UInt32 = fs.ReadUInt32
            Me.Normals = fs.ReadBytes(Count)
        End Sub

    End Class

    ''' <summary>
    ''' Holds one texture-coordinate set; Channel identifies which set this list belongs to.
    ''' </summary>
    Public Class UVListChunk
        Inherits Chunk

        Public Channel As UInt32
        Public UVs() As Vector2

        Sub New(ByVal File As File, ByVal Channel As UInt32, ByVal UVs() As Vector2)
            MyBase.New(File, Types.UVList)
            Me.Channel = Channel
            Me.UVs = UVs
        End Sub

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        ''' <summary>
        ''' The count is written before the channel, and each UV as two Singles, X then Y;
        ''' ReadHeader reads in the same order.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(UVs.Length)
            fs.Write(Channel)
            For Each UV As Vector2 In UVs
                fs.Write(UV.X)
                fs.Write(UV.Y)
            Next
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Dim Count As UInt32 = fs.ReadUInt32
            Me.Channel = fs.ReadUInt32
            Dim NewUVs As New List(Of Vector2)
            For i As Integer = 0 To Count - 1
                Dim X As Single = fs.ReadSingle
                Dim Y As Single = fs.ReadSingle
                NewUVs.Add(New Vector2(X, Y))
            Next
            Me.UVs = NewUVs.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Each colour is stored as four bytes in B, G, R, A order.
    ''' </summary>
    Public Class ColourListChunk
        Inherits Chunk

        Public Colours() As System.Drawing.Color

        Sub New(ByVal File As File, ByVal Colours() As System.Drawing.Color)
            MyBase.New(File, Types.ColourList)
            Me.Colours = Colours
        End Sub

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(Colours.Length)
            For Each Colour As System.Drawing.Color In Colours
                fs.Write(Colour.B)
                fs.Write(Colour.G)
                fs.Write(Colour.R)
                fs.Write(Colour.A)
            Next
        End Sub

        ''' <summary>
        ''' Bytes come back in B, G, R, A order and are reassembled with FromArgb(a, r, g, b), so a
        ''' write then read gives the same colour.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Dim Count As UInt32 = fs.ReadUInt32
            Dim Colours As New List(Of System.Drawing.Color)
            For i As Integer = 0 To Count - 1
                Dim b As Byte = fs.ReadByte
                Dim g As Byte = fs.ReadByte
                Dim r As Byte = fs.ReadByte
                Dim a As Byte = fs.ReadByte
                Colours.Add(System.Drawing.Color.FromArgb(a, r, g, b))
            Next
            Me.Colours = Colours.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Entries are stored as four bytes each, in the same B, G, R, A layout as ColourListChunk,
    ''' after a UInt32 count.
    ''' </summary>
    Public Class MatrixListChunk
        Inherits Chunk

        Public Matrices() As System.Drawing.Color

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        Sub New(ByVal File As File, ByVal Matrices() As System.Drawing.Color)
            MyBase.New(File, Types.MatrixList)
            Me.Matrices = Matrices

        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(Matrices.Length)
            For Each Matrice As System.Drawing.Color In Matrices
                fs.Write(Matrice.B)
                fs.Write(Matrice.G)
                fs.Write(Matrice.R)
                fs.Write(Matrice.A)
            Next
        End Sub

        ''' <summary>
        ''' Mirrors WriteHeader byte for byte, so values written are read back unchanged.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Dim UVcount As UInt32 = fs.ReadUInt32
            Dim Matrices As New List(Of System.Drawing.Color)
            For i As Integer = 0 To UVcount - 1
                Dim b As Byte = fs.ReadByte
                Dim g As Byte = fs.ReadByte
                Dim r As Byte = fs.ReadByte
                Dim a As Byte = fs.ReadByte
                Matrices.Add(System.Drawing.Color.FromArgb(a, r, g, b))
            Next
            Me.Matrices = Matrices.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Header is a UInt32 count followed by that many UInt32 indices.
    ''' </summary>
    Public Class IndexListChunk
        Inherits Pure3D.Chunk

        Public Indices() As UInt32

        Sub New(ByVal File As File, ByVal Indices() As UInt32)
            MyBase.New(File, Types.IndexList)
            Me.Indices = Indices
        End Sub

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(Indices.Length)
            For Each Value As UInt32 In Indices
                fs.Write(Value)
            Next
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Dim Count As UInt32 = fs.ReadUInt32
            Dim Indices As New List(Of UInteger)
            For i As Integer = 0 To Count - 1
                Indices.Add(fs.ReadUInt32)
            Next
            Me.Indices = Indices.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Header is a UInt32 count followed by that many UInt32 values, the same layout as
    ''' IndexListChunk.
    ''' </summary>
    Public Class MatrixPaletteChunk
        Inherits Chunk

        Public Matrices() As UInt32

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        Sub New(ByVal File As File, ByVal Matrices() As UInt32)
            MyBase.New(File, Types.MatrixPalette)
            Me.Matrices = Matrices
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(Matrices.Length)
            For Each Value As UInt32 In Matrices
                fs.Write(Value)
            Next
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Dim Count As UInt32 = fs.ReadUInt32
            Dim Matrices As New List(Of UInteger)
            For i As Integer = 0 To Count - 1
                Matrices.Add(fs.ReadUInt32)
            Next
            Me.Matrices = Matrices.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Header is a UInt32 count followed by one Vector3 per vertex weight entry.
    ''' </summary>
    Public Class WeightListChunk
        Inherits Pure3D.Chunk

        Public Weights() As Vector3

        Sub New(ByVal File As File, ByVal Weights() As Vector3)
            MyBase.New(File, Types.WeightList)
            Me.Weights = Weights
        End Sub

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(Weights.Length)
            For Each Weight As Vector3 In Weights
                fs.Write(Weight)
            Next
        End Sub

        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Dim Count As UInt32 = fs.ReadUInt32
            Dim NewWeights As New List(Of Vector3)
            For i As Integer = 0 To Count - 1
                NewWeights.Add(fs.ReadVector3)
            Next
            Me.Weights = NewWeights.ToArray
        End Sub

    End Class

    ''' <summary>
    ''' Collision mesh: Indices holds three entries per triangle into Positions, and Normals holds
    ''' one normal per triangle, not per vertex.
    ''' </summary>
    Public Class GroundCollisionChunk
        Inherits Chunk

        Public Indices() As UInt32
        Public Positions() As Vector3
        Public Normals() As Vector3
        Sub New(ByVal File As File, ByVal Indices() As UInt32, ByVal Positions() As Vector3, ByVal Normals() As Vector3)
            MyBase.New(File, Types.GroundCollision)
            Me.Indices = Indices
            Me.Positions = Positions
            Me.Normals = Normals
        End Sub

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        ''' <summary>
        ''' Three count-prefixed arrays in the order indices, positions, normals; ReadHeader reads
        ''' them back in the same order.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(Indices.Length)
            For Each i As UInt32 In Indices
                fs.Write(i)
            Next
            fs.Write(Positions.Length)
            For Each Pos As Vector3 In Positions
                fs.Write(Pos)
            Next
            fs.Write(Normals.Length)
            For Each Norm As Vector3 In Normals
                fs.Write(Norm)
            Next
        End Sub

        ''' <summary>
        ''' Appends to Model rather than replacing it; vertex and normal numbering here assumes the
        ''' model starts empty, since indices are offset only by the OBJ 1-based shift.
        ''' </summary>
        Public Sub ConvertToOBJ(ByVal Model As Model)
            ' Integer division, so trailing indices that do not form a full triangle are ignored.
            Dim FaceCount As Integer = (Indices.Count \ 3)
            ' An optional SurfaceTypeList child supplies one surface type byte per triangle;
            ' without it every face goes to group "0".
            Dim SurfaceType As SurfaceTypeListChunk = GetChildOfType(Of SurfaceTypeListChunk)(Types.SurfaceTypeList, False)
            For Each Vertex As Vector3 In Me.Positions
                ' Z is mirrored between chunk space and model space; LoadFromOBJ applies the same
                ' flip on the way back.
                Model.VertexPositions.Add(New Model.VertexPosition(Vertex.FlipZ))
            Next
            For i As Integer = 0 To FaceCount - 1
                ' One normal per face, and all three corners of face i reference normal i + 1.
                Model.VertexNormals.Add(Me.Normals(i).FlipZ)
                ' Corners are taken in reverse order (2, 1, 0) because mirroring Z flips triangle
                ' handedness; reversing the order keeps the winding facing the same way.
                ' LoadFromOBJ reverses again.
                Dim P1 As UInteger = Me.Indices((i * 3) + 2)
                Dim P2 As UInteger = Me.Indices((i * 3) + 1)
                Dim P3 As UInteger = Me.Indices((i * 3) + 0)
                Dim Groups As String()
                If SurfaceType IsNot Nothing Then
                    ' The surface type byte becomes the face's group name, e.g. type 3 gives group
                    ' "3", which LoadFromOBJ parses back into the same byte.
                    Groups = {SurfaceType.SurfaceTypes(i).ToString(CultureInfo.InvariantCulture)}
                Else 'old style
                    Groups = {"0"}
                End If
                Dim Face As New Model.Face(Model, Groups, Nothing)
                ' Chunk indices are 0-based while the model's position and normal indices are
                ' 1-based, hence the +1 here and the -1 in LoadFromOBJ.
                Face.Vertices.Add(New Model.Vertex(Face, P1 + 1, 0, i + 1, 0))
                Face.Vertices.Add(New Model.Vertex(Face, P2 + 1, 0, i + 1, 0))
                Face.Vertices.Add(New Model.Vertex(Face, P3 + 1, 0, i + 1, 0))
                Model.Faces.Add(Face)
            Next

        End Sub

        ''' <summary>
        ''' Returns the entry for Position and sets Index to its slot in Vertices. In Indexed mode
        ''' an existing entry with the same position is reused by linear search; in Sequential mode,
        ''' or when none matches, a new entry is always appended.
        ''' </summary>
        Public Shared Function GetVertexIndices(ByVal IndexMode As IndexModes, ByVal Vertices As List(Of VertexIndices), ByVal Position As UInt32, ByRef Index As UInteger) As VertexIndices

            If IndexMode = IndexModes.Indexed Then
                Dim IndexCounter As UInt32 = 0
                For Each Vertex As VertexIndices In Vertices
                    If Vertex.IsVertex(Position) Then
                        Index = IndexCounter
                        Return Vertex
                    End If
                    IndexCounter += 1
                Next
            End If

            Dim NewVertex As New VertexIndices(Position)
            ' The new entry's index is the count before adding, i.e. the slot it is about to
            ' occupy.
            Index = Vertices.Count
            Vertices.Add(NewVertex)
            Return NewVertex

        End Function

        ''' <summary>
        ''' Rebuilds Positions, Indices and Normals from Model, replaces any surface-type child, and
        ''' regenerates bounds; Reason, when supplied, is raised through OnDataChanged before the
        ''' bounds are rebuilt.
        ''' </summary>
        Public Sub LoadFromOBJ(ByVal Model As Model, ByVal IndexMode As IndexModes, ByVal Reason As ChangeReasons?)
            ' Faces must be triangles before the loop below, which reads exactly three vertices
            ' per face; face normals are needed because the chunk stores one normal per face.
            Model.ConvertFacesToTriangles()
            Model.UpdateFaceNormals()

            Dim ChunkIndex As Integer
            Dim i As Integer = 0
            ' The index advances only when nothing was removed, so a child that moves into slot i
            ' after a removal is still checked.
            While i < Me.Children.Count
                If Me.Children(i).IsType(Types.SurfaceTypeList, GetType(Chunk)) Then
                    Me.Children(i).Remove(ChangeReasons.Delete)
                Else
                    i += 1
                End If
            End While

            Dim NewVerticesList As New List(Of VertexIndices)
            ' Holds three entries per face; in Indexed mode these reference deduplicated vertices,
            ' in Sequential mode they are discarded and replaced by 0, 1, 2, and so on.
            Dim NewIndices As New List(Of UInt32) 'an index for each vertice      (count should = model.face.verticecount * 3)

            Dim NewNormalList As New List(Of Vector3)

            Dim NewSurfaceTypes As New List(Of Byte)
            Dim UseTypeList As Boolean = False
            For Each Face As Model.Face In Model.Faces
                Dim VerticeIndex As Integer = 3
                Dim VerticeIndices As UInt32
                ' Walks corners 2, 1, 0 to undo the reversed winding used by ConvertToOBJ. Example
                ' (Indexed): faces (1,2,3) and (1,3,4) give new vertices for positions 3, 2, 1
                ' with indices 0, 1, 2, then position 4 as index 3, with 3 and 1 reused, so
                ' indices 3, 0, 2.
                While VerticeIndex > 0 'vertices count should never be > 3 (model has been converted to tris)
                    VerticeIndex -= 1
                    GetVertexIndices(IndexMode, NewVerticesList, Face.Vertices(VerticeIndex).PositionIndex, VerticeIndices)
                    NewIndices.Add(VerticeIndices)
                End While
                ' Face normal is mirrored in Z to match the positions, giving exactly one normal
                ' per face.
                NewNormalList.Add(Face.Normal.FlipZ)

                Dim Mesh As Byte
                ' The first group name is the surface type; a face with no groups, a non-numeric
                ' name, or a value outside 0 to 255 such as "300" falls back to 0.
                If Face.Groups.Count < 1 OrElse Byte.TryParse(Face.Groups(0), NumberStyles.Integer, CultureInfo.InvariantCulture, Mesh) = False Then
                    Mesh = 0
                End If
                NewSurfaceTypes.Add(Mesh)
                ' The surface type list is only created when at least one face is non-zero,
                ' matching ConvertToOBJ, which treats a missing list as all zeros.
                If Mesh <> 0 Then UseTypeList = True
            Next

            ' Despite its name this is the number of triangle corners, faces times three, which in
            ' Sequential mode equals the number of vertex entries.
            Dim TriangleCount As UInt32 = Model.Faces.Count * 3
            Dim NewPositions As New List(Of Vector3)
            For Each VertexIndex As VertexIndices In NewVerticesList
                ' VertexIndices.Position holds the model's 1-based position index, so 1 is
                ' subtracted before looking it up, then Z is mirrored back.
                NewPositions.Add(Model.VertexPositions(VertexIndex.Position - 1).Position.FlipZ)
            Next
            Me.Positions = NewPositions.ToArray
            Me.Normals = NewNormalList.ToArray

            Dim vA() As UInt32
            If IndexMode = IndexModes.Indexed Then
                vA = NewIndices.ToArray
            Else
                ' In Sequential mode each corner has its own vertex entry, so the indices are
                ' simply 0 to corners - 1; two triangles give 0 through 5.
                ReDim vA(TriangleCount - 1)
                For j As Integer = 0 To TriangleCount - 1
                    vA(j) = j
                Next
            End If
            Me.Indices = vA
            ' New children are inserted from slot 0: the surface type list first if present, then
            ' the bounding sphere and box at the following slots.
            ChunkIndex = 0

            If UseTypeList Then
                Dim SurfaceTypes As New SurfaceTypeListChunk(Me.File, 0, NewSurfaceTypes.ToArray)
                SurfaceTypes.Add(Me, ChunkIndex, ChangeReasons.Create)
                ChunkIndex += 1
            End If


            ' Notification is raised before UpdateBounds, so bounding children are still being
            ' rebuilt when it fires.
            If Reason IsNot Nothing Then OnDataChanged(Reason.Value)
            ' ChunkIndex is passed ByRef and comes back advanced past the inserted bounding
            ' chunks.
            UpdateBounds(ChunkIndex)

        End Sub

        ''' <summary>
        ''' Replaces any bounding box and sphere children with an axis-aligned box and a sphere
        ''' centred on that box, both computed from Positions; ChunkIndex gives their insertion slot
        ''' and is advanced for each insert unless it is -1.
        ''' </summary>
        Public Sub UpdateBounds(ByRef ChunkIndex As Integer)
            Dim i As Integer = 0
            While i < Me.Children.Count
                ' Matches exact types only, so subclasses of these bounding chunk types are left
                ' in place.
                If Me.Children(i).GetType Is GetType(BoundingBoxChunk) Or Me.Children(i).GetType Is GetType(BoundingSphereChunk) Then
                    Me.Children(i).Remove(ChangeReasons.Delete)
                Else
                    i = i + 1
                End If
            End While

            ' These start at zero but FirstUpdate makes the first position overwrite every
            ' component, so a mesh entirely at positive coordinates still gets its true minimum.
            Dim boundMin As New Vector3(0.0F, 0.0F, 0.0F)
            Dim boundMax As New Vector3(0.0F, 0.0F, 0.0F)
            Dim boundOrigin As New Vector3(0.0F, 0.0F, 0.0F)
            Dim boundRadius As Single = 0.0F
            Dim FirstUpdate As Boolean = True

            For Each P As Vector3 In Me.Positions
                ' Example: positions (0,0,0) and (2,4,-2) give boundMin (0,0,-2) and boundMax
                ' (2,4,0).
                If FirstUpdate OrElse P.X < boundMin.X Then
                    boundMin.X = P.X
                End If
                If FirstUpdate OrElse P.Y < boundMin.Y Then
                    boundMin.Y = P.Y
                End If
                If FirstUpdate OrElse P.Z < boundMin.Z Then
                    boundMin.Z = P.Z
                End If

                If FirstUpdate OrElse P.X > boundMax.X Then
                    boundMax.X = P.X
                End If
                If FirstUpdate OrElse P.Y > boundMax.Y Then
                    boundMax.Y = P.Y
                End If
                If FirstUpdate OrElse P.Z > boundMax.Z Then
                    boundMax.Z = P.Z
                End If
                FirstUpdate = False
            Next

            'And we have our AABB

            boundOrigin.X = (boundMin.X + boundMax.X) / 2
            ' The origin is the box centre, not the vertex average; the example gives origin
            ' (1,2,-1).
            boundOrigin.Y = (boundMin.Y + boundMax.Y) / 2
            boundOrigin.Z = (boundMin.Z + boundMax.Z) / 2

            ' Radius is the largest distance from the box centre to any position; the example
            ' gives sqrt(1+4+1), about 2.449.
            For Each P As Vector3 In Me.Positions
                Dim Vertexv As New Vector3
                Vertexv = P - boundOrigin

                Dim rad As Single = Vertexv.Length
                If (rad > boundRadius) Then
                    boundRadius = rad
                End If
            Next

            'And now the Radius

            If Not FirstUpdate Then
                ' FirstUpdate is still True only when Positions is empty, in which case old bounds
                ' are removed and none are added.
                Dim BVSphere As New BoundingSphereChunk(Me.File, boundOrigin, boundRadius)
                Dim BVBox As New BoundingBoxChunk(Me.File, boundMin, boundMax)

                BVSphere.Add(Me, ChunkIndex, ChangeReasons.Create)
                ' A ChunkIndex of -1 is passed unchanged to both Add calls; any other value is
                ' advanced so the box lands right after the sphere.
                If ChunkIndex <> -1 Then ChunkIndex += 1
                BVBox.Add(Me, ChunkIndex, ChangeReasons.Create)
                If ChunkIndex <> -1 Then ChunkIndex += 1

            End If
        End Sub

        ''' <summary>
        ''' Lighter variant of the primitive group's vertex record: collision vertices are
        ''' identified by position index alone.
        ''' </summary>
        Public Class VertexIndices
            Public Position As UInteger
            Public Sub New(ByVal Position As UInt32)
                Me.Position = Position
            End Sub
            ''' <summary>
            ''' Two entries are the same vertex exactly when their position indices are equal, which
            ''' is what lets Indexed mode share corners.
            ''' </summary>
            Public Function IsVertex(ByVal Position As UInteger) As Boolean

                If Me.Position <> Position Then Return False
                Return True

            End Function
        End Class

        ''' <summary>
        ''' A zero count in any of the three sections produces an empty array, because Count - 1 is
        ''' computed as a Long and the loop body never runs.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Dim vAcount As UInt32 = fs.ReadUInt32
            Dim vA As New List(Of UInteger)
            For i As Integer = 0 To vAcount - 1
                vA.Add(fs.ReadUInt32)
            Next
            Me.Indices = vA.ToArray

            Dim m_vCount As UInt32 = fs.ReadUInt32
            Dim m_v As New List(Of Vector3)
            For i As Integer = 0 To m_vCount - 1
                m_v.Add(fs.ReadVector3)
            Next
            Me.Positions = m_v.ToArray

            Dim m_nCount As UInt32 = fs.ReadUInt32
            Dim m_n As New List(Of Vector3)
            For i As Integer = 0 To m_nCount - 1
                m_n.Add(fs.ReadVector3)
            Next
            Me.Normals = m_n.ToArray
        End Sub

        ''' <summary>
        ''' Has no None member, unlike the primitive group's IndexModes; any value other than
        ''' Indexed behaves as Sequential in LoadFromOBJ and GetVertexIndices.
        ''' </summary>
        Public Enum IndexModes
            Sequential
            Indexed
        End Enum
    End Class

    ''' <summary>
    ''' One byte per collision triangle, consumed by GroundCollisionChunk as the face group name.
    ''' </summary>
    Public Class SurfaceTypeListChunk
        Inherits Chunk

        ''' <summary>
        ''' Carried through reads and writes unchanged; LoadFromOBJ always creates it as 0.
        ''' </summary>
        Public Unknown As UInt32
        ''' <summary>
        ''' Derived from the array length, so the written count can never disagree with the bytes
        ''' that follow it.
        ''' </summary>
        <ReflectionUtil.DisplayName("Surface Type Count")> Public ReadOnly Property SurfaceTypeCount As UInt32
            Get
                Return SurfaceTypes.Length
            End Get
        End Property
        <ReflectionUtil.DisplayName("Surface Types")> Public SurfaceTypes() As Byte

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        Sub New(ByVal File As File, ByVal Unknown As UInt32, ByVal SurfaceTypes() As Byte)
            MyBase.New(File, Types.SurfaceTypeList)
            Me.Unknown = Unknown
            Me.SurfaceTypes = SurfaceTypes
        End Sub

        ''' <summary>
        ''' Layout is the Unknown value, the UInt32 count, then the raw surface type bytes.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(Unknown)
            fs.Write(SurfaceTypeCount)
            fs.Write(SurfaceTypes)
        End Sub

        ''' <summary>
        ''' The stored count is only used to size ReadBytes; afterwards SurfaceTypeCount reflects
        ''' the bytes actually read.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
            Dim fs As New BinaryReader(Stream)
            Me.Unknown = fs.ReadUInt32
            Dim Count As UInt32 = fs.ReadUInt32
            Me.SurfaceTypes = fs.ReadBytes(Count)
        End Sub

    End Class

    ''' <summary>
    ''' Has no header data of its own; its content is a WallCollisionChunk child.
    ''' </summary>
    Public Class WallCollisionContainerChunk
        Inherits Chunk

        Public Function GetWallCollision() As WallCollisionChunk
            ' Searches this container's children for the WallCollision child.
            Return GetChildOfType(Of WallCollisionChunk)(Types.WallCollision, False)
        End Function

        ''' <summary>
        ''' Creates the container together with its single wall child, added with index -1.
        ''' </summary>
        Sub New(ByVal File As File, ByVal Start As Vector3, ByVal [End] As Vector3, ByVal Normal As Vector3)
            MyBase.New(File, Types.WallCollisionContainer)
            Dim ChunkData As New WallCollisionChunk(File, Start, [End], Normal)
            ChunkData.Add(Me, -1, ChangeReasons.Create)
        End Sub

        Sub New(ByVal File As File, ByVal Identifier As Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub

        ''' <summary>
        ''' Both header methods are empty because the container stores nothing beyond its children.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As IO.Stream, Length As Long)
        End Sub

        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
        End Sub

    End Class

    Partial Public Class WallCollisionChunk
        Inherits Chunk

        ''' <summary>
        ''' A wall segment from Start to End with its facing normal.
        ''' </summary>
        Public Start As Vector3
        Public [End] As Vector3
        Public Normal As Vector3

        ''' <summary>
        ''' Three Vector3 values written in the order Start, End, Normal.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As IO.Stream)
            Dim fs As New BinaryWriter(Stream)
            fs.Write(Start)
            fs.Write([End])
            fs.Write(Normal)
        End Sub

    End Class

#End Region

End Class
End Namespace
