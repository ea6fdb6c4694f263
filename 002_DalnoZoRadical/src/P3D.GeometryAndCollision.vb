Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.DirectX

Namespace DalnoZo.Radical
Partial Public NotInheritable Class P3D
    Partial Public Class OldPrimGroupChunk
        Inherits Chunk
        Public Version As UInt32
        Public ShaderName As String
        Public PrimitiveType As UInt32
        Public Overrides Sub ReadHeader(Stream As IO.Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            Version = bin.ReadUInt32
            ' ReadString takes a length-prefixed string, and splitting on Chr(0) keeps only the
            ' text before the first NUL, so any padding bytes stored inside the string are
            ' dropped.
            ShaderName = bin.ReadString.Split(Chr(0))(0)
            PrimitiveType = bin.ReadUInt32
            ' The vertex type and the three counts are read only to move the stream past them.
            ' They are locals and are not kept on the chunk; the geometry itself comes from the
            ' child list chunks.
            Dim VertexType As UInt32 = bin.ReadUInt32
            Dim NumVertices As UInt32 = bin.ReadUInt32
            Dim NumIndices As UInt32 = bin.ReadUInt32
            Dim NumMatrices As UInt32 = bin.ReadUInt32
        End Sub
        ''' <summary>
        ''' Appends this primitive group to OBJ. Positions, UVs and normals from the child list
        ''' chunks go into the model's shared lists, then faces are built that point at them. OBJ
        ''' indices are 1-based and global, so every index is offset by how many entries the model
        ''' held before this call. That lets several groups be converted into one model in turn.
        ''' </summary>
        Public Sub ConvertToOBJ(OBJ As Model, Groups As String())
            ' The counts are taken before anything is added, because they are the offsets for this
            ' group's indices.
            Dim NumVertices As Integer = OBJ.VertexPositions.Count
            Dim NumVertexTextureCoordinates As Integer = OBJ.VertexTextureCoordinates.Count
            Dim NumVertexNormals As Integer = OBJ.VertexNormals.Count
            ' The position list is used without a null check, so it must be present; the UV,
            ' normal and index lists are optional.
            Dim PositionList As P3D.PositionListChunk = GetPositionList()
            Dim UVList As P3D.UVListChunk = GetUVList()
            Dim NormalList As P3D.NormalListChunk = GetNormalList()
            Dim IndexList As P3D.IndexListChunk = GetIndexList()
            ' X is mirrored on every position and normal (FlipX), so the vertex order of each face
            ' is reversed below to keep the faces turned the same way after mirroring.
            For Each Position As Vector3 In PositionList.Positions
                OBJ.VertexPositions.Add(New Model.VertexPosition(Position.FlipX))
            Next

            If UVList IsNot Nothing Then
                For Each UV As Vector2 In UVList.UVs
                    OBJ.VertexTextureCoordinates.Add(UV)
                Next
            End If
            If NormalList IsNot Nothing Then
                For Each Normal As Vector3 In NormalList.Normals
                    OBJ.VertexNormals.Add(Normal.FlipX)
                Next
            End If

            ' With an index list, faces are built from its entries. Without one, positions are
            ' used in order, so entry n of the stream is vertex n.
            Dim NumFaceVertices As Integer
            If IndexList IsNot Nothing Then NumFaceVertices = IndexList.Indices.Count Else NumFaceVertices = PositionList.Positions.Count
            Select Case PrimitiveType
                Case 0 'TriList
                    ' Each step of 3 makes one triangle from three consecutive entries.
                    For i As Integer = 0 To NumFaceVertices - 1 Step 3
                        Dim Face As New Model.Face(OBJ, Groups, ShaderName)
                        For v As Integer = 0 To 2
                            ' Vertices are taken in the order i+2, i+1, i. For example, with index
                            ' entries 7, 8, 9 at i=0, the face gets 9, 8, 7.
                            Dim PositionIndex As Integer = If(IndexList IsNot Nothing, IndexList.Indices(i + (2 - v)), i + (2 - v))
                            ' The position index is offset by the model's earlier count and made
                            ' 1-based. With 10 positions already present and PositionIndex 4, the
                            ' vertex points at 15.
                            Dim Vertex As New Model.Vertex(Face, NumVertices + PositionIndex + 1, 0, 0, 0)
                            ' UVs and normals are indexed with the same PositionIndex, so their
                            ' lists are taken to run parallel to the positions, one entry per
                            ' vertex.
                            If UVList IsNot Nothing Then Vertex.TextureCoordinateIndex = NumVertexTextureCoordinates + PositionIndex + 1
                            If NormalList IsNot Nothing Then Vertex.NormalIndex = NumVertexNormals + PositionIndex + 1
                            Face.Vertices.Add(Vertex)
                        Next
                        OBJ.Faces.Add(Face)
                    Next

                Case 1 'TriStrip
                    ' Holds every triangle's unreversed vertex values in order; its last two
                    ' entries are the shared edge for the next triangle of the strip.
                    Dim VertexIndices As New List(Of UInteger)
                    Dim t = 0
                    While t < NumFaceVertices
                        Dim a(2) As UInteger

                        ' The first triangle takes three entries at once. Every later entry adds
                        ' one triangle formed with the previous two vertices.
                        If t = 0 Then
                            If IndexList IsNot Nothing Then
                                a(0) = IndexList.Indices(t)
                                a(1) = IndexList.Indices(t + 1)
                                a(2) = IndexList.Indices(t + 2)
                            Else
                                a(0) = t
                                a(1) = t + 1
                                a(2) = t + 2
                            End If
                            t += 3
                        Else
                            Dim Vertex As UInteger
                            If IndexList IsNot Nothing Then Vertex = IndexList.Indices(t) Else Vertex = t
                            Dim LastVertex As UInteger = VertexIndices(VertexIndices.Count - 1)
                            Dim SecondLastVertex As UInteger = VertexIndices(VertexIndices.Count - 2)
                            a(0) = SecondLastVertex
                            a(1) = LastVertex
                            a(2) = Vertex
                            t += 1
                        End If

                        ' The triangle is recorded before any reversal, so the next triangle
                        ' always continues from the strip's own vertex order.
                        VertexIndices.AddRange(a)
                        ' Winding alternates along a strip. Traced without an index list: t=0
                        ' gives (0,1,2) and t becomes 3, which is odd, so the face is (2,1,0).
                        ' Next, (1,2,3) with t=4 stays as is. Then (2,3,4) with t=5 becomes
                        ' (4,3,2).
                        If t Mod 2 = 1 Then Array.Reverse(a)

                        Dim Face As New Model.Face(OBJ, Groups, ShaderName)
                        For v As Integer = 0 To 2
                            ' Same 1-based offsetting as the list case, applied to the strip's
                            ' vertex values.
                            Dim Vertex As New Model.Vertex(Face, NumVertices + a(v) + 1, 0, 0, 0)
                            If UVList IsNot Nothing Then Vertex.TextureCoordinateIndex = NumVertexTextureCoordinates + a(v) + 1
                            If NormalList IsNot Nothing Then Vertex.NormalIndex = NumVertexNormals + a(v) + 1
                            Face.Vertices.Add(Vertex)
                        Next
                        OBJ.Faces.Add(Face)
                    End While
                Case Else
                    ' Only primitive types 0 and 1 produce faces. Any other value throws, after
                    ' positions, UVs and normals have already been appended to OBJ.
                    Throw New Exception("Unsupported primitive type.")
            End Select
        End Sub
    End Class
    ''' <summary>
    ''' Extends the older header with four more UInt32 fields that follow the older layout in the
    ''' stream.
    ''' </summary>
    Public Class PrimGroupChunk
        Inherits OldPrimGroupChunk
        Public MemoryImaged As UInt32
        Public Optimized As UInt32
        Public VertexAnimated As UInteger
        Public VertexAnimatedMask As UInt32
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        ''' <summary>
        ''' Writes fields in the same order ReadHeader reads them. Write(String) emits a length
        ''' prefix followed by the characters and adds no NUL after the name.
        ''' </summary>
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New IO.BinaryWriter(Stream)
            Writer.Write(Version)
            Writer.Write(ShaderName)
            Writer.Write(PrimitiveType)
            Writer.Write(VertexType)
            Writer.Write(NumVertices)
            Writer.Write(NumIndices)
            Writer.Write(NumMatrices)
            Writer.Write(MemoryImaged)
            Writer.Write(Optimized)
            Writer.Write(VertexAnimated)
            Writer.Write(VertexAnimatedMask)
        End Sub
        ''' <summary>
        ''' Same layout as the older header through the matrix count, then the four extra fields.
        ''' </summary>
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            Version = bin.ReadUInt32
            ShaderName = bin.ReadString.Split(Chr(0))(0)
            PrimitiveType = bin.ReadUInt32
            Dim VertexType As UInt32 = bin.ReadUInt32
            Dim NumVertices As UInt32 = bin.ReadUInt32
            Dim NumIndices As UInt32 = bin.ReadUInt32
            Dim NumMatrices As UInt32 = bin.ReadUInt32
            MemoryImaged = bin.ReadUInt32
            Optimized = bin.ReadUInt32
            VertexAnimated = bin.ReadUInt32
            VertexAnimatedMask = bin.ReadUInt32
        End Sub
    End Class
    ''' <summary>
    ''' Holds only a shader name, carried in the stream as a length-prefixed string.
    ''' </summary>
    Public Class VertexShaderChunk
        Inherits Chunk
        Public VertexShaderName As String
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(VertexShaderName)
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            ' Text after the first NUL is discarded, as in the prim group header.
            VertexShaderName = bin.ReadString.Split(Chr(0))(0)
        End Sub
    End Class
    ''' <summary>
    ''' Stored as a count followed by that many Vector3 values.
    ''' </summary>
    Public Class PositionListChunk
        Inherits Chunk
        Public Positions As Vector3()
        ''' <summary>
        ''' Sets the identifier so a chunk built in code is tagged as a position list. The
        ''' parent-only constructor leaves _Identifier as it is.
        ''' </summary>
        Public Sub New(ParentChunk As Chunk, Positions As Vector3())
            MyBase.New(ParentChunk)
            _Identifier = Identifier.PositionList
            Me.Positions = Positions
        End Sub
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            ' Length is an Integer, so the count is written as four bytes, the same size
            ' ReadHeader reads back as UInt32.
            Writer.Write(Positions.Length)
            For p = 0 To Positions.Length - 1
                Writer.Write(Positions(p))
            Next
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            Dim NumPositions As UInt32 = bin.ReadUInt32
            Dim PositionList As New List(Of Vector3)
            ' UInt32 minus an Integer literal widens to Long. A count of zero therefore gives a
            ' bound of -1 and an empty array rather than wrapping to a huge value.
            For i = 0 To NumPositions - 1
                PositionList.Add(bin.ReadVector3)
            Next
            Positions = PositionList.ToArray
        End Sub
    End Class
    ''' <summary>
    ''' Same layout as the position list: a count, then that many Vector3 normals.
    ''' </summary>
    Public Class NormalListChunk
        Inherits Chunk
        Public Normals As Vector3()
        Public Sub New(ParentChunk As Chunk, Normals As Vector3())
            MyBase.New(ParentChunk)
            _Identifier = Identifier.NormalList
            Me.Normals = Normals
        End Sub
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(Normals.Length)
            For p = 0 To Normals.Length - 1
                Writer.Write(Normals(p))
            Next
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            Dim NumNormals As UInt32 = bin.ReadUInt32
            Dim NormalList As New List(Of Vector3)
            For i = 0 To NumNormals - 1
                NormalList.Add(bin.ReadVector3)
            Next
            Normals = NormalList.ToArray
        End Sub
    End Class
    ''' <summary>
    ''' The layout is the UV count, then the channel number, then X and Y as Single for each entry.
    ''' </summary>
    Public Class UVListChunk
        Inherits Chunk
        Public Channel As UInt32
        Public UVs As Vector2()
        Public Sub New(ParentChunk As Chunk, Channel As UInt32, UVs As Vector2())
            MyBase.New(ParentChunk)
            _Identifier = Identifier.UVList
            Me.Channel = Channel
            Me.UVs = UVs
        End Sub
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(UVs.Length)
            ' Channel goes after the count, matching the read order below.
            Writer.Write(Channel)
            For i = 0 To UVs.Length - 1
                Dim UV As Vector2 = UVs(i)
                Writer.Write(UV.X)
                Writer.Write(UV.Y)
            Next
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            Dim NumUVs As UInt32 = bin.ReadUInt32
            Channel = bin.ReadUInt32
            Dim UVList As New List(Of Vector2)
            For i = 0 To NumUVs - 1
                ' Arguments are evaluated left to right, so the first Single becomes X and the
                ' second Y.
                UVList.Add(New Vector2(bin.ReadSingle, bin.ReadSingle))
            Next
            UVs = UVList.ToArray
        End Sub
    End Class
    ''' <summary>
    ''' Each colour takes four bytes, stored as B, G, R, A.
    ''' </summary>
    Public Class ColourListChunk
        Inherits Chunk
        Public Colours As System.Drawing.Color()
        Public Sub New(ParentChunk As Chunk, Colours As System.Drawing.Color())
            MyBase.New(ParentChunk)
            _Identifier = Identifier.ColourList
            Me.Colours = Colours
        End Sub
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(Colours.Length)
            For i = 0 To Colours.Length - 1
                Dim Colour As Color = Colours(i)
                Writer.Write(Colour.B)
                Writer.Write(Colour.G)
                Writer.Write(Colour.R)
                Writer.Write(Colour.A)
            Next
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            Dim NumColours As UInt32 = bin.ReadUInt32
            Dim ColourList As New List(Of Color)
            For i = 0 To NumColours - 1
                Dim B As Byte = bin.ReadByte
                Dim G As Byte = bin.ReadByte
                Dim R As Byte = bin.ReadByte
                Dim A As Byte = bin.ReadByte
                ' FromArgb takes alpha first, so the stored B, G, R, A bytes are passed as A, R,
                ' G, B. Writing emits B, G, R, A again, so a read followed by a write keeps the
                ' bytes.
                ColourList.Add(Color.FromArgb(A, R, G, B))
            Next
            Colours = ColourList.ToArray
        End Sub
    End Class
    ''' <summary>
    ''' Entries use the same four-byte B, G, R, A layout as the colour list and are kept as Color
    ''' values.
    ''' </summary>
    Public Class MatrixListChunk
        Inherits Chunk
        Public Matrices As Drawing.Color()
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(Matrices.Length)
            For i = 0 To Matrices.Length - 1
                Dim Colour As Color = Matrices(i)
                Writer.Write(Colour.B)
                Writer.Write(Colour.G)
                Writer.Write(Colour.R)
                Writer.Write(Colour.A)
            Next
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            Dim NumMatrices As UInt32 = bin.ReadUInt32
            Dim MatrixList As New List(Of Color)
            For i = 0 To NumMatrices - 1
                Dim B As Byte = bin.ReadByte
                Dim G As Byte = bin.ReadByte
                Dim R As Byte = bin.ReadByte
                Dim A As Byte = bin.ReadByte
                MatrixList.Add(Color.FromArgb(A, R, G, B))
            Next
            Matrices = MatrixList.ToArray
        End Sub
    End Class
    ''' <summary>
    ''' A count followed by UInt32 indices. The prim group's ConvertToOBJ reads these as offsets
    ''' into the group's own position, UV and normal lists.
    ''' </summary>
    Public Class IndexListChunk
        Inherits Chunk
        Public Indices As UInt32()
        Public Sub New(ParentChunk As Chunk, Indices As UInt32())
            MyBase.New(ParentChunk)
            _Identifier = Identifier.IndexList
            Me.Indices = Indices
        End Sub
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(Indices.Length)
            For i = 0 To Indices.Length - 1
                Dim Index As UInt32 = Indices(i)
                Writer.Write(Index)
            Next
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            Dim NumIndices As UInt32 = bin.ReadUInt32
            Dim IndexList As New List(Of UInt32)
            For i = 0 To NumIndices - 1
                IndexList.Add(bin.ReadUInt32)
            Next
            Indices = IndexList.ToArray
        End Sub
    End Class
    ''' <summary>
    ''' A count followed by UInt32 entries, which are written back unchanged.
    ''' </summary>
    Public Class MatrixPaletteChunk
        Inherits Chunk
        Public Matrices As UInt32()
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(Matrices.Length)
            For i = 0 To Matrices.Length - 1
                Dim Matrix As UInt32 = Matrices(i)
                Writer.Write(Matrix)
            Next
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            Dim NumMatrices As UInt32 = bin.ReadUInt32
            Dim MatrixPaletteList As New List(Of UInt32)
            For i = 0 To NumMatrices - 1
                MatrixPaletteList.Add(bin.ReadUInt32)
            Next
            Matrices = MatrixPaletteList.ToArray
        End Sub
    End Class
    ''' <summary>
    ''' Same layout as the position list, with each weight a Vector3.
    ''' </summary>
    Public Class WeightListChunk
        Inherits Chunk
        Public Weights As Vector3()
        Public Sub New(ParentChunk As Chunk, Weights As Vector3())
            MyBase.New(ParentChunk)
            _Identifier = Identifier.WeightList
            Me.Weights = Weights
        End Sub
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(Weights.Length)
            For i = 0 To Weights.Length - 1
                Dim Weight As Vector3 = Weights(i)
                Writer.Write(Weight)
            Next
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            Dim NumPositions As UInt32 = bin.ReadUInt32
            Dim PositionList As New List(Of Vector3)
            For i = 0 To NumPositions - 1
                PositionList.Add(bin.ReadVector3)
            Next
            Weights = PositionList.ToArray
        End Sub
    End Class
    ''' <summary>
    ''' Holds a triangle mesh in three count-prefixed arrays, in this order for both reading and
    ''' writing: indices, then positions, then normals.
    ''' </summary>
    Public Class GroundCollisionChunk
        Inherits Chunk
        Public Indices As UInt32()
        Public Positions As Vector3()
        Public Normals As Vector3()
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(Indices.Length)
            For i = 0 To Indices.Length - 1
                Writer.Write(Indices(i))
            Next
            Writer.Write(Positions.Length)
            For i = 0 To Positions.Length - 1
                Writer.Write(Positions(i))
            Next
            Writer.Write(Normals.Length)
            For i = 0 To Normals.Length - 1
                Writer.Write(Normals(i))
            Next
        End Sub
        ''' <summary>
        ''' Appends the mesh to OBJ with no material. Positions are added as stored, without the X
        ''' flip used for prim groups, and faces keep the index order i, i+1, i+2.
        ''' </summary>
        Public Sub ConvertToOBJ(OBJ As Model, Groups As String())
            Dim NumVertices As Integer = OBJ.VertexPositions.Count
            Dim NumVertexNormals As Integer = OBJ.VertexNormals.Count
            For Each Position As Vector3 In Positions
                OBJ.VertexPositions.Add(New Model.VertexPosition(Position))
            Next
            For Each Normal As Vector3 In Normals
                OBJ.VertexNormals.Add(Normal)
            Next

            ' Each step of 3 indices makes one triangle; the normals list is indexed per triangle,
            ' not per vertex.
            For i = 0 To Indices.Length - 1 Step 3
                Dim Face As New Model.Face(OBJ, Groups, Nothing)
                For v = 0 To 2
                    ' The normal index is NumVertexNormals + i/3 + 1. For i = 6, the third
                    ' triangle, with 5 normals already in the model, it points at normal 8. i is
                    ' always a multiple of 3, so the division is exact.
                    Face.Vertices.Add(New Model.Vertex(Face, NumVertices + Indices(i + v) + 1, 0, NumVertexNormals + i / 3 + 1, 0))
                Next
                OBJ.Faces.Add(Face)
            Next
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)

            Dim NumIndices As UInt32 = bin.ReadUInt32
            Dim IndexList As New List(Of UInt32)
            For i = 0 To NumIndices - 1
                IndexList.Add(bin.ReadUInt32)
            Next
            Indices = IndexList.ToArray

            Dim NumPositions As UInt32 = bin.ReadUInt32
            Dim PositionList As New List(Of Vector3)
            For i = 0 To NumPositions - 1
                PositionList.Add(bin.ReadVector3)
            Next
            Positions = PositionList.ToArray

            Dim NumNormals As UInt32 = bin.ReadUInt32
            Dim NormalList As New List(Of Vector3)
            For i = 0 To NumNormals - 1
                NormalList.Add(bin.ReadVector3)
            Next
            Normals = NormalList.ToArray
        End Sub
    End Class
    ''' <summary>
    ''' Wraps a single wall segment. The data constructor creates its WallCollisionChunk child, and
    ''' GetWallCollision fetches a child of that type without a name filter.
    ''' </summary>
    Public Class WallCollisionContainerChunk
        Inherits Chunk
        Public Function GetWallCollision() As WallCollisionChunk
            Return GetChildOfType(Of WallCollisionChunk)(Identifier.WallCollision, Nothing)
        End Function
        Public Sub New(ParentChunk As Chunk, Start As Vector3, [End] As Vector3, Normal As Vector3)
            MyBase.New(ParentChunk)
            ' The child is given Me as its parent, so it is attached to this container when
            ' created.
            Children.Add(New WallCollisionChunk(Me, Start, [End], Normal))
            _Identifier = Identifier.WallCollisionContainer
        End Sub
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
    End Class
    ''' <summary>
    ''' A wall segment stored as three Vector3 values: start point, end point and normal, written
    ''' and read in that order.
    ''' </summary>
    Public Class WallCollisionChunk
        Inherits Chunk
        Public Start As Vector3
        Public [End] As Vector3
        Public Normal As Vector3
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write([Start])
            Writer.Write(Me.[End])
            Writer.Write(Me.Normal)
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            [Start] = bin.ReadVector3
            [End] = bin.ReadVector3
            Normal = bin.ReadVector3
        End Sub
        ''' <summary>
        ''' Setting _Identifier here tags a segment built in code; the parent-only constructor
        ''' leaves it as it is.
        ''' </summary>
        Public Sub New(ParentChunk As Chunk, Start As Vector3, [End] As Vector3, Normal As Vector3)
            MyBase.New(ParentChunk)
            Me.Start = Start
            Me.End = [End]
            Me.Normal = Normal
            _Identifier = Identifier.WallCollision
        End Sub
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
    End Class
    ''' <summary>
    ''' Keeps a chunk's payload as raw bytes, so chunks without a typed class can be read and
    ''' written back byte for byte.
    ''' </summary>
    Public Class DataChunk
        Inherits Chunk
        Public Unknown As Byte()
        Public Overrides Sub WriteHeader(Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(Unknown)
        End Sub
        Public Overrides Sub ReadHeader(Stream As Stream, Length As Long)
            Dim bin As New BinaryReader(Stream)
            ' Length is the payload size given by the caller, and all of it is taken without
            ' parsing.
            Unknown = bin.ReadBytes(Length)
        End Sub
        ''' <summary>
        ''' Type sets the identifier directly, so any chunk kind can be built from raw bytes.
        ''' </summary>
        Public Sub New(ParentChunk As Chunk, Type As Identifier, Unknown As Byte())
            MyBase.New(ParentChunk)
            _Identifier = Type
            Me.Unknown = Unknown
        End Sub
        Public Sub New(ParentChunk As Chunk)
            MyBase.New(ParentChunk)
        End Sub
    End Class
    ''' <summary>
    ''' Collects loaded chunk trees in named groups and answers child queries across all of them.
    ''' Each group holds its root chunks in load order. Lookups walk groups in the dictionary's
    ''' enumeration order and, within a group, roots in order.
    ''' </summary>
    Public Class Environment
        Implements IChunk
        ''' <summary>
        ''' Keys compare ignoring case (see the constructor), so "Car.p3d" and "car.P3D" name the
        ''' same group.
        ''' </summary>
        Private LoadedGroups As Dictionary(Of String, List(Of Chunk))
        Public Function GetRoots(Group As String) As Chunk()
            ' The dictionary indexer throws KeyNotFoundException for a group that was never loaded
            ' or has been reset.
            Return LoadedGroups(Group).ToArray
        End Function
        ''' <summary>
        ''' Returns the direct children of each root in the group, not the roots themselves. An
        ''' unknown group throws through GetRoots.
        ''' </summary>
        Public Function GetChildren(Group As String) As Chunk()
            Dim Roots As Chunk() = GetRoots(Group)
            Dim Children As New List(Of Chunk)
            For i = 0 To Roots.Count - 1
                Children.AddRange(Roots(i).Children)
            Next
            Return Children.ToArray
        End Function
        ''' <summary>
        ''' Adds an already built chunk to a group, creating the group on first use. The same chunk
        ''' can be added twice and is then searched twice.
        ''' </summary>
        Public Function LoadChunk(Chunk As Chunk, Group As String) As Chunk
            Dim LoadedChunks As List(Of Chunk)
            If LoadedGroups.ContainsKey(Group) Then
                LoadedChunks = LoadedGroups(Group)
            Else
                LoadedChunks = New List(Of Chunk)
                LoadedGroups.Add(Group, LoadedChunks)
            End If
            LoadedChunks.Add(Chunk)
            Return Chunk
        End Function
        Public Function LoadChunk(Path As String, Group As String) As Chunk
            ' The file is opened read-only and closed in the Finally block even if parsing throws.
            ' In that case nothing is added to any group.
            Dim FileStream As New IO.FileStream(Path, IO.FileMode.Open, IO.FileAccess.Read)
            ' The root is a Pure3DFileChunk with no parent; Read fills it from the stream.
            Dim Chunk As New Pure3DFileChunk(Nothing)
            Try
                Chunk.Read(FileStream)
            Finally
                FileStream.Close()
                FileStream.Dispose()
            End Try
            Return LoadChunk(Chunk, Group)
        End Function
        Public Function LoadChunk(Path As String) As Chunk
            ' GetName returns the last path part with its extension, so "models\car.p3d" is loaded
            ' into group "car.p3d". Loading another file with the same name adds to that group.
            Return LoadChunk(Path, Global.My.Computer.FileSystem.GetName(Path))
        End Function
        ''' <summary>
        ''' Flattens the direct children of every root in every group.
        ''' </summary>
        Public Function GetChildren() As Chunk() Implements IChunk.GetChildren
            Dim Children As New List(Of Chunk)
            For iChunk = 0 To LoadedGroups.Count - 1
                For j = 0 To LoadedGroups.Values(iChunk).Count - 1
                    Children.AddRange(LoadedGroups.Values(iChunk)(j).Children)
                Next
            Next
            Return Children.ToArray
        End Function
        ''' <summary>
        ''' Removing a group that does not exist does nothing.
        ''' </summary>
        Public Sub Reset(Group As String)
            If LoadedGroups.ContainsKey(Group) Then LoadedGroups.Remove(Group)
        End Sub
        Public Sub Reset()
            LoadedGroups.Clear()
        End Sub
        ''' <summary>
        ''' Returns the first match found by the roots' own GetChildOfType, searching group by
        ''' group, or Nothing when no root has one.
        ''' </summary>
        Public Function GetChildOfType(Of T As Chunk)(Type As Chunk.Identifier, Optional Name As String = Nothing) As T Implements IChunk.GetChildOfType
            For iChunk = 0 To LoadedGroups.Count - 1
                For j = 0 To LoadedGroups.Values(iChunk).Count - 1
                    Dim Child As P3D.Chunk = LoadedGroups.Values(iChunk)(j).GetChildOfType(Of T)(Type, Name)
                    If Child IsNot Nothing Then Return Child
                Next
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same search as the IChunk version, but a match sets Group to the key of the group that
        ''' held it. With no match, Group keeps the value passed in.
        ''' </summary>
        Public Function GetChildOfType(Of T As Chunk)(ByRef Group As String, Type As Chunk.Identifier, Optional Name As String = Nothing) As T
            For iChunk = 0 To LoadedGroups.Count - 1
                For j = 0 To LoadedGroups.Values(iChunk).Count - 1
                    Dim Child As P3D.Chunk = LoadedGroups.Values(iChunk)(j).GetChildOfType(Of T)(Type, Name)
                    If Child IsNot Nothing Then
                        Group = LoadedGroups.Keys(iChunk)
                        Return Child
                    End If
                Next
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Gathers matches from every root of every group, keeping the search order.
        ''' </summary>
        Public Function GetChildrenOfType(Of T As Chunk)(Type As Chunk.Identifier, Optional Name As String = Nothing) As T() Implements IChunk.GetChildrenOfType
            Dim Children As New List(Of T)
            For iChunk = 0 To LoadedGroups.Count - 1
                For j = 0 To LoadedGroups.Values(iChunk).Count - 1
                    Children.AddRange(LoadedGroups.Values(iChunk)(j).GetChildrenOfType(Of T)(Type, Name))
                Next
            Next
            Return Children.ToArray
        End Function
        Public Sub New()
            LoadedGroups = New Dictionary(Of String, List(Of Chunk))(StringComparer.OrdinalIgnoreCase)
        End Sub
    End Class
    ''' <summary>
    ''' Implemented by Environment, so callers can query all loaded files with the same calls used
    ''' on a single chunk.
    ''' </summary>
    Public Interface IChunk
        Function GetChildrenOfType(Of T As Chunk)(Type As Chunk.Identifier, Optional Name As String = Nothing) As T()
        Function GetChildOfType(Of T As Chunk)(Type As Chunk.Identifier, Optional Name As String = Nothing) As T
        Function GetChildren() As Chunk()
    End Interface

    ''' <summary>
    ''' Adds bitmap access to the chunk lookup contract, with separate checks for whether getting
    ''' and setting a bitmap are supported.
    ''' </summary>
    Public Interface IImageChunk
        Inherits IChunk
        Function GetBitmap() As Bitmap
        Sub SetBitmap(Bitmap As Bitmap)
        Function CanSetBitmap() As Boolean
        Function CanGetBitmap() As Boolean
    End Interface
End Class
End Namespace
