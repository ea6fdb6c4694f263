' Reads and writes the fixed-layout headers of several Pure3D chunk types: collision attributes,
' road nodes, cube shapes, intersection locators, road segments, static world meshes and old-style
' prim groups. Each class pairs a WriteHeader with a ReadHeader that handle the same fields in the
' same order, so the two must always be changed together. Named chunks let the base class handle
' its part of the header before their own fields. OldPrimGroupChunk also converts between an OBJ
' Model and its child vertex-list chunks in both directions. After its children change,
' UpdateVertexType and UpdateCounts must run before writing so the header agrees with the lists.
Imports System.IO

Imports SlimDX
Imports Matrix = SlimDX.Matrix

Namespace DalnoZo.Radical
Partial Public NotInheritable Class Pure3D

#Region "Chunks"

#Region "Collision Object Attribute Chunk"
    Partial Public Class CollisionObjectAttributeChunk
        Inherits Pure3D.Chunk

        ''' <summary>
        ''' No base header is written, so no name comes before these fields. The field order must
        ''' match ReadHeader, since the reader consumes values strictly in sequence.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)

            Writer.Write(StaticAttribute)
            Writer.Write(DefaultArea)
            Writer.Write(CanRoll)
            Writer.Write(CanSlide)
            Writer.Write(CanSpin)
            Writer.Write(CanBounce)
            Writer.Write(ExtraAttribute1)
            Writer.Write(ExtraAttribute2)
            Writer.Write(ExtraAttribute3)
        End Sub
        ''' <summary>
        ''' Reads 26 bytes in total: 2 for StaticAttribute, 4 for DefaultArea, 2 each for the four
        ''' Can flags, and 4 each for the three extra attributes. Length is not consulted, so the
        ''' stream must already be positioned at the start of this header.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
            Dim Reader As New BinaryReader(Stream)

            StaticAttribute = Reader.ReadUInt16
            DefaultArea = Reader.ReadUInt32
            CanRoll = Reader.ReadUInt16
            CanSlide = Reader.ReadUInt16
            CanSpin = Reader.ReadUInt16
            CanBounce = Reader.ReadUInt16
            ExtraAttribute1 = Reader.ReadUInt32
            ExtraAttribute2 = Reader.ReadUInt32
            ExtraAttribute3 = Reader.ReadUInt32
        End Sub
    End Class
#End Region

#Region "Road Node Chunk"
    ''' <summary>
    ''' A named road chunk. After the name, the header holds a UInt32, two locator names, a maximum
    ''' car count and four single bytes, in that order.
    ''' </summary>
    Public Class RoadNodeChunk
        Inherits NamedChunk

        Public Unknown As UInt32
        <ReflectionUtil.DisplayName("Start Intersection Locator Node")> Public StartIntersectionLocatorNode As String
        <ReflectionUtil.DisplayName("End Intersection Locator Node")> Public EndIntersectionLocatorNode As String
        <ReflectionUtil.DisplayName("Maximum Cars")> Public MaximumCars As UInt32
        <ReflectionUtil.DisplayName("Unknown 2")> Public Unknown2 As Byte
        <ReflectionUtil.DisplayName("Unknown 3")> Public Unknown3 As Byte
        <ReflectionUtil.DisplayName("No Reset")> Public NoReset As Byte
        <ReflectionUtil.DisplayName("Unknown 4")> Public Unknown4 As Byte

        ''' <summary>
        ''' Takes the chunk type from the caller and leaves every field at its default value.
        ''' </summary>
        Public Sub New(ByVal File As Pure3D.File, ByVal Identifier As Pure3D.Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub
        ''' <summary>
        ''' Builds a new chunk in memory with the type fixed to RoadNode and the given name. The
        ''' last four arguments fill the four trailing byte fields in order.
        ''' </summary>
        Public Sub New(ByVal File As Pure3D.File, ByVal Name As String, ByVal Unknown As UInt32, ByVal StartIntersectionLocatorNode As String, ByVal EndIntersectionLocatorNode As String, ByVal MaximumCars As UInt32, ByVal Unknown2 As Byte, ByVal Unknown3 As Byte, ByVal Unknown4 As Byte, ByVal Unknown5 As Byte)
            MyBase.New(File, Types.RoadNode, Name)

            Me.Unknown = Unknown
            Me.StartIntersectionLocatorNode = StartIntersectionLocatorNode
            Me.EndIntersectionLocatorNode = EndIntersectionLocatorNode
            Me.MaximumCars = MaximumCars
            Me.Unknown2 = Unknown2
            Me.Unknown3 = Unknown3
            Me.NoReset = Unknown4
            Me.Unknown4 = Unknown5
        End Sub

        ''' <summary>
        ''' The base header is written first, so the name comes before the road fields. Strings go
        ''' through WriteString so that ReadString can read them back.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            MyBase.WriteHeader(Stream)

            Writer.Write(Unknown)
            WriteString(Writer, StartIntersectionLocatorNode)
            WriteString(Writer, EndIntersectionLocatorNode)
            Writer.Write(MaximumCars)
            Writer.Write(Unknown2)
            Writer.Write(Unknown3)
            Writer.Write(NoReset)
            Writer.Write(Unknown4)
        End Sub
        ''' <summary>
        ''' Mirrors WriteHeader: after the base header it reads a UInt32, two strings, a UInt32 and
        ''' four bytes. The Messages collection is handed to ReadString each time a string is read.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
            Dim Reader As New BinaryReader(Stream)
            MyBase.ReadHeader(Stream, Length)

            Unknown = Reader.ReadUInt32
            StartIntersectionLocatorNode = ReadString(Reader, Messages)
            EndIntersectionLocatorNode = ReadString(Reader, Messages)
            MaximumCars = Reader.ReadUInt32
            Unknown2 = Reader.ReadByte
            Unknown3 = Reader.ReadByte
            NoReset = Reader.ReadByte
            Unknown4 = Reader.ReadByte
        End Sub
    End Class
#End Region

#Region "Cube Shape Chunk"
    ''' <summary>
    ''' A named chunk holding three UInt32 values followed by three Vector3 values. Position,
    ''' Position2 and Position3 are serialized in that fixed order.
    ''' </summary>
    Public Class CubeShapeChunk
        Inherits NamedChunk

        Public Unknown As UInt32
        Public Lanes As UInt32
        <ReflectionUtil.DisplayName("Unknown 2")> Public Unknown2 As UInt32
        <ReflectionUtil.DisplayName("Position")> Public Position As Vector3
        <ReflectionUtil.DisplayName("Position 2")> Public Position2 As Vector3
        <ReflectionUtil.DisplayName("Position 3")> Public Position3 As Vector3

        Public Sub New(ByVal File As Pure3D.File, ByVal Identifier As Pure3D.Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub
        Public Sub New(ByVal File As Pure3D.File, ByVal Name As String, ByVal Unknown As UInt32, ByVal Lanes As UInt32, ByVal Unknown2 As UInt32, ByVal Position As Vector3, ByVal Position2 As Vector3, ByVal Position3 As Vector3)
            MyBase.New(File, Types.CubeShape, Name)

            Me.Unknown = Unknown
            Me.Lanes = Lanes
            Me.Unknown2 = Unknown2
            Me.Position = Position
            Me.Position2 = Position2
            Me.Position3 = Position3
        End Sub

        ''' <summary>
        ''' Writes the base header first, then the fields in the same order that ReadHeader reads
        ''' them.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            MyBase.WriteHeader(Stream)

            Writer.Write(Unknown)
            Writer.Write(Lanes)
            Writer.Write(Unknown2)
            Writer.Write(Position)
            Writer.Write(Position2)
            Writer.Write(Position3)
        End Sub
        ''' <summary>
        ''' Reads back exactly the sequence that WriteHeader produces: three UInt32 values, then
        ''' three vectors.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
            Dim Reader As New BinaryReader(Stream)
            MyBase.ReadHeader(Stream, Length)

            Unknown = Reader.ReadUInt32
            Lanes = Reader.ReadUInt32
            Unknown2 = Reader.ReadUInt32
            Position = Reader.ReadVector3
            Position2 = Reader.ReadVector3
            Position3 = Reader.ReadVector3
        End Sub
    End Class
#End Region

#Region "Intersection Locator Node Chunk"
    ''' <summary>
    ''' A named point with a radius and a UInt32 traffic behaviour value.
    ''' </summary>
    Public Class IntersectionLocatorNodeChunk
        Inherits NamedChunk

        Public Position As Vector3
        Public Radius As Single
        <ReflectionUtil.DisplayName("Traffic Behaviour")> Public TrafficBehaviour As UInt32

        Public Sub New(ByVal File As Pure3D.File, ByVal Identifier As Pure3D.Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub
        Public Sub New(ByVal File As Pure3D.File, ByVal Name As String, ByVal Position As Vector3, ByVal Radius As Single, ByVal TrafficBehaviour As UInt32)
            MyBase.New(File, Types.IntersectionLocatorNode, Name)

            Me.Position = Position
            Me.Radius = Radius
            Me.TrafficBehaviour = TrafficBehaviour
        End Sub

        ''' <summary>
        ''' The layout after the base header is a position vector, a single-precision radius, and
        ''' then the behaviour value.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            MyBase.WriteHeader(Stream)

            Writer.Write(Position)
            Writer.Write(Radius)
            Writer.Write(TrafficBehaviour)
        End Sub
        ''' <summary>
        ''' The read order must match WriteHeader: position, radius, behaviour.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
            Dim Reader As New BinaryReader(Stream)
            MyBase.ReadHeader(Stream, Length)

            Position = Reader.ReadVector3
            Radius = Reader.ReadSingle
            TrafficBehaviour = Reader.ReadUInt32
        End Sub
    End Class
#End Region

#Region "Road Node Segment Chunk"
    ''' <summary>
    ''' A named segment that refers to a cube shape by its name string and carries two matrices.
    ''' </summary>
    Public Class RoadNodeSegmentChunk
        Inherits NamedChunk

        <ReflectionUtil.DisplayName("Cube Shape")> Public CubeShape As String
        <ReflectionUtil.DisplayName("Transform")> Public Transform As Matrix
        <ReflectionUtil.DisplayName("Unknown")> Public Unknown As Matrix

        Public Sub New(ByVal File As Pure3D.File, ByVal Identifier As Pure3D.Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub
        Public Sub New(ByVal File As Pure3D.File, ByVal Name As String, ByVal CubeShape As String, ByVal Transform As Matrix, ByVal Unknown As Matrix)
            MyBase.New(File, Types.RoadNodeSegment, Name)

            Me.CubeShape = CubeShape
            Me.Transform = Transform
            Me.Unknown = Unknown
        End Sub

        ''' <summary>
        ''' After the base header, the cube shape name is written, then Transform, then the second
        ''' matrix.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            MyBase.WriteHeader(Stream)

            WriteString(Writer, CubeShape)
            Writer.Write(Transform)
            Writer.Write(Me.Unknown)
        End Sub
        ''' <summary>
        ''' Reads the string first and then the two matrices, in the same order WriteHeader uses.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
            Dim Reader As New BinaryReader(Stream)
            MyBase.ReadHeader(Stream, Length)

            CubeShape = ReadString(Reader, Messages)
            Transform = Reader.ReadMatrix
            Me.Unknown = Reader.ReadMatrix
        End Sub
    End Class
#End Region

#Region "Static World Mesh Chunk"
    ''' <summary>
    ''' A named chunk whose header, after the name, is two UInt32 values: 8 bytes.
    ''' </summary>
    Public Class StaticWorldMeshChunk
        Inherits NamedChunk

        Public Unknown As UInt32
        <ReflectionUtil.DisplayName("Render Order")> Public RenderOrder As UInt32

        Public Sub New(ByVal File As Pure3D.File, ByVal Identifier As Pure3D.Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub
        Public Sub New(ByVal File As Pure3D.File, ByVal Name As String, ByVal Unknown As UInt32, ByVal RenderOrder As UInt32)
            MyBase.New(File, Types.StaticWorldMesh, Name)

            Me.Unknown = Unknown
            Me.RenderOrder = RenderOrder
        End Sub

        ''' <summary>
        ''' The base header comes first, then Unknown, then RenderOrder.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)
            MyBase.WriteHeader(Stream)

            Writer.Write(Unknown)
            Writer.Write(RenderOrder)
        End Sub
        ''' <summary>
        ''' Reads the two UInt32 values back in the order they were written.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
            Dim Reader As New BinaryReader(Stream)
            MyBase.ReadHeader(Stream, Length)

            Unknown = Reader.ReadUInt32
            RenderOrder = Reader.ReadUInt32
        End Sub
    End Class
#End Region

#Region "Old Prim Group Chunk"
    Partial Public Class OldPrimGroupChunk
        Inherits Chunk

        ''' <summary>
        ''' VertexType and the three counts describe the child list chunks. LoadFromOBJ keeps them
        ''' in step by calling UpdateVertexType and UpdateCounts. If children are edited any other
        ''' way, those two methods must be called before writing.
        ''' </summary>
        Public Version As UInt32
        <ReflectionUtil.DisplayName("Shader Name")> Public ShaderName As String
        <ReflectionUtil.DisplayName("Primitive Type")> Public PrimitiveType As OldPrimGroupChunk.PrimitiveTypes
        <ReflectionUtil.DisplayName("Vertex Type")> Public VertexType As OldPrimGroupChunk.VertexTypes
        <ReflectionUtil.DisplayName("Number of Vertices")> Public NumVertices As UInt32
        <ReflectionUtil.DisplayName("Number of Indices")> Public NumIndices As UInt32
        <ReflectionUtil.DisplayName("Number of Matrices")> Public NumMatrices As UInt32

        Public Sub New(ByVal File As Pure3D.File, ByVal Identifier As Pure3D.Chunk.Types)
            MyBase.New(File, Identifier)
        End Sub
        ''' <summary>
        ''' Sets only the version, shader name and primitive type. VertexType and the counts stay
        ''' zero until UpdateVertexType and UpdateCounts run.
        ''' </summary>
        Public Sub New(ByVal File As Pure3D.File, ByVal Version As UInt32, ByVal ShaderName As String, ByVal PrimitiveType As OldPrimGroupChunk.PrimitiveTypes)
            MyBase.New(File, Types.OldPrimGroup)

            Me.Version = Version
            Me.ShaderName = ShaderName
            Me.PrimitiveType = PrimitiveType
        End Sub

        ''' <summary>
        ''' In Indexed mode, this searches Vertices linearly for an entry matching all four indices
        ''' and, if it finds one, returns it with its position in Index. For example, a match at the
        ''' second entry gives Index 1. In every other mode, and whenever no match is found, a new
        ''' entry is appended.
        ''' </summary>
        Public Shared Function GetVertexIndices(ByVal IndexMode As IndexModes, ByVal Vertices As List(Of VertexIndices), ByVal Position As UInt32, ByVal Normal As Nullable(Of UInt32), ByVal UV As Nullable(Of UInt32), ByVal Colour As Nullable(Of UInt32), ByRef Index As UInt32) As VertexIndices
            If IndexMode = IndexModes.Indexed Then
                Dim I As UInt32 = 0
                For Each Vertex As VertexIndices In Vertices
                    If Vertex.IsVertex(Position, Normal, UV, Colour) Then
                        Index = I
                        Return Vertex
                    End If
                    I += 1UI
                Next
            End If

            ' Index is set to the count before the Add, so it is the zero-based slot of the new
            ' entry. With three entries present, the new vertex gets Index 3.
            Dim NewVertex As New VertexIndices(Position, Normal, UV, Colour)
            Index = CUInt(Vertices.Count)
            Vertices.Add(NewVertex)
            Return NewVertex
        End Function

        ''' <summary>
        ''' Either takes every face when SingleMaterial is set, or only the faces whose material
        ''' equals Material.
        ''' </summary>
        Public Sub LoadFromOBJ(ByVal Model As Model, ByVal SingleMaterial As Boolean, ByVal Material As String, ByVal IndexMode As IndexModes, ByVal Reason As Nullable(Of ChangeReasons))
            LoadFromOBJ(Model, Function(Face As Model.Face) SingleMaterial OrElse Face.Material = Material, IndexMode, Reason)
        End Sub
        ''' <summary>
        ''' Replaces this group's vertex data with the faces that Callback accepts. Old list chunks
        ''' are removed, the model's vertices are gathered into a vertex table, and new position,
        ''' UV, normal, colour and index lists are added. Finally the header fields are refreshed,
        ''' and a change is raised only when Reason has a value.
        ''' </summary>
        Public Sub LoadFromOBJ(ByVal Model As Model, ByVal Callback As Func(Of Model.Face, Boolean), ByVal IndexMode As IndexModes, ByVal Reason As Nullable(Of ChangeReasons))
            Dim Index As UInt32

            ' Runs before anything else because the second pass below reads exactly three vertices
            ' per face.
            Model.ConvertFacesToTriangles()

            ' Remove any existing vertex data
            Dim I As Integer = 0
            ' The index advances only when the child is kept, so after a removal the same position
            ' is checked again. That position now holds whatever child followed the removed one.
            Do While I < Children.Count
                If Children(I).GetType() Is GetType(ColourListChunk) OrElse Children(I).GetType() Is GetType(IndexListChunk) OrElse Children(I).GetType() Is GetType(MatrixListChunk) OrElse Children(I).GetType() Is GetType(MatrixPaletteChunk) OrElse Children(I).GetType() Is GetType(NormalListChunk) OrElse Children(I).GetType() Is GetType(PositionListChunk) OrElse Children(I).GetType() Is GetType(UVListChunk) OrElse Children(I).Type = Chunk.Types.PackedNormalList OrElse Children(I).Type = Chunk.Types.WeightList OrElse Children(I).Type = Chunk.Types.PrimGroupMemoryImageIndex OrElse Children(I).Type = Chunk.Types.PrimGroupMemoryImageVertex OrElse Children(I).Type = Chunk.Types.PrimGroupMemoryImageVertexDescription Then
                    Children(I).Remove(ChangeReasons.Delete)
                Else
                    I += 1
                End If
            Loop

            ' Each attribute starts as present and is dropped for the whole group if any selected
            ' vertex lacks it. For example, a single vertex with UV index 0 means no UV list is
            ' built at all.
            Dim HasNormals As Boolean = True
            Dim HasUVs As Boolean = True
            Dim HasColours As Boolean = True

            Dim Vertices As New List(Of VertexIndices)
            Dim Indices As New List(Of UInt32)
            Dim NumFaces As Integer = 0
            ' This first pass only sets the attribute flags and counts the selected faces. It does
            ' not build any vertices.
            For Each Face As Model.Face In Model.Faces
                If Callback(Face) Then
                    For Each Vertex As Model.Vertex In Face.Vertices
                        If Vertex.TextureCoordinateIndex = 0 Then
                            HasUVs = False
                        End If
                        If Vertex.NormalIndex = 0 Then
                            HasNormals = False
                        End If
                        If Vertex.ColourIndex = 0 Then
                            HasColours = False
                        End If
                    Next
                    NumFaces += 1
                End If
            Next

            ' The second pass walks each triangle's vertices in reverse, from 2 down to 0. A face
            ' with corners a, b, c therefore adds c, b, a. This reversal goes together with the
            ' FlipZ applied to positions and normals below.
            For Each Face As Model.Face In Model.Faces
                If Callback(Face) Then
                    Dim V As Integer = 3
                    Do While V > 0
                        V -= 1
                        ' A dropped attribute is passed as 0, so vertex matching ignores it. Two
                        ' corners that differ only in a dropped UV then still merge in Indexed
                        ' mode.
                        GetVertexIndices(IndexMode, Vertices, Face.Vertices(V).PositionIndex, If(HasNormals, Face.Vertices(V).NormalIndex, 0UI), If(HasUVs, Face.Vertices(V).TextureCoordinateIndex, 0UI), If(HasColours, Face.Vertices(V).ColourIndex, 0UI), Index)
                        Indices.Add(Index)
                    Loop
                End If
            Next

            ' Each selected face contributes three indices. For example, 4 faces give 12 indices.
            Dim IndexCount As UInt32 = CUInt(NumFaces * 3)
            ' The output is always a triangle list, whatever PrimitiveType was before.
            PrimitiveType = PrimitiveTypes.TriangleList

            Dim Positions As New List(Of Vector3)
            For Each Vertex As VertexIndices In Vertices
                ' The model's indices are 1-based, so 1 is subtracted. A stored index of 5 reads
                ' VertexPositions(4).
                Positions.Add(Model.VertexPositions(CInt(Vertex.Position) - 1).Position.FlipZ)
            Next
            Dim PositionList As New PositionListChunk(Me.File, Positions.ToArray)
            PositionList.Add(Me, -1, ChangeReasons.Create)

            ' The UV, normal and colour lists are built only when their flag survived the first
            ' pass. Each list has one entry per vertex in the table, in the same order as the
            ' positions.
            If HasUVs Then
                Dim UVs As New List(Of Vector2)
                For Each Vertex As VertexIndices In Vertices
                    UVs.Add(Model.VertexTextureCoordinates(CInt(Vertex.UV) - 1))
                Next
                Dim UVList As New UVListChunk(Me.File, 0UI, UVs.ToArray)
                UVList.Add(Me, -1, ChangeReasons.Create)
            End If

            If HasNormals Then
                Dim Normals As New List(Of Vector3)
                For Each Vertex As VertexIndices In Vertices
                    Normals.Add(Model.VertexNormals(CInt(Vertex.Normal) - 1).FlipZ)
                Next
                Dim NormalList As New NormalListChunk(Me.File, Normals.ToArray)
                NormalList.Add(Me, -1, ChangeReasons.Create)
            End If

            If HasColours Then
                Dim Colours As New List(Of System.Drawing.Color)
                For Each Vertex As VertexIndices In Vertices
                    Colours.Add(Model.VertexColours(CInt(Vertex.Colour) - 1))
                Next
                Dim ColourList As New ColourListChunk(Me.File, Colours.ToArray)
                ColourList.Add(Me, -1, ChangeReasons.Create)
            End If

            ' With IndexModes.None, no index list is added, and the vertex table order alone
            ' defines the triangles.
            If IndexMode <> IndexModes.None Then
                Dim IndexArray() As UInt32
                If IndexMode = IndexModes.Indexed Then
                    IndexArray = Indices.ToArray
                Else
                    ' Outside Indexed mode, every corner became its own vertex, so the indices run
                    ' 0 to IndexCount - 1. Two faces give 0 through 5.
                    IndexArray = New UInt32(CInt(IndexCount) - 1) {}
                    Dim J As Integer = 0
                    Do While J < IndexCount
                        IndexArray(J) = CUInt(J)
                        J += 1
                    Loop
                End If
                Dim IndexList As New IndexListChunk(Me.File, IndexArray)
                IndexList.Add(Me, -1, ChangeReasons.Create)
            End If

            ' This must run after the new lists are attached, because both methods read the
            ' current children.
            UpdateVertexType()
            UpdateCounts()

            If Reason.HasValue Then
                OnDataChanged(Reason.Value)
            End If
        End Sub

        ''' <summary>
        ''' Appends this group's vertex data and triangles to Model, tagging every face with Groups
        ''' and using ShaderName as its material. New entries are numbered after whatever the model
        ''' already holds, so several groups can be written into one model in turn.
        ''' </summary>
        Public Sub ConvertToOBJ(ByVal Model As Model, ByVal Groups() As String)
            ' Bases are the current counts plus one, because OBJ indices are 1-based and new
            ' entries follow the existing ones. A model holding 10 positions gives PositionBase
            ' 11.
            Dim PositionBase As UInteger = Model.VertexPositions.Count + 1
            Dim UVBase As UInteger = Model.VertexTextureCoordinates.Count + 1
            Dim NormalBase As UInteger = Model.VertexNormals.Count + 1
            Dim ColourBase As UInteger = Model.VertexColours.Count + 1

            Dim PositionList As PositionListChunk = GetPositionList()
            Dim UVList As UVListChunk = GetUVList()
            Dim NormalList As NormalListChunk = GetNormalList()
            Dim IndexList As IndexListChunk = GetIndexList()
            Dim ColourList As ColourListChunk = GetColourList

            ' Triangles are read from the index list when there is one. Otherwise consecutive
            ' positions are read directly.
            Dim VertexMax As Integer = If(IndexList IsNot Nothing, IndexList.Indices.Length, PositionList.Positions.Length)
            ' Positions are flipped back on the Z axis as they are appended. This mirrors the flip
            ' done in LoadFromOBJ.
            For J As Int32 = 0 To PositionList.Positions.Length - 1
                Model.VertexPositions.Add(New Model.VertexPosition(PositionList.Positions(J).FlipZ))
            Next

            If UVList IsNot Nothing Then
                For J As Int32 = 0 To UVList.UVs.Length - 1
                    Model.VertexTextureCoordinates.Add(UVList.UVs(J))
                Next
            End If

            If NormalList IsNot Nothing Then
                For J As Int32 = 0 To NormalList.Normals.Length - 1
                    Model.VertexNormals.Add(NormalList.Normals(J).FlipZ)
                Next
            End If

            If ColourList IsNot Nothing Then
                For J As Int32 = 0 To ColourList.Colours.Length - 1
                    Model.VertexColours.Add(ColourList.Colours(J))
                Next
            End If

            Dim I As Integer = 0
            Do While I < VertexMax
                Dim P1, P2, P3 As UInt32
                ' Each triangle is emitted in reverse order, I+2, I+1, I. This undoes the reversal
                ' applied in LoadFromOBJ.
                If PrimitiveType = OldPrimGroupChunk.PrimitiveTypes.TriangleList Then
                    P1 = If(IndexList IsNot Nothing, IndexList.Indices(I + 2), I + 2)
                    P2 = If(IndexList IsNot Nothing, IndexList.Indices(I + 1), I + 1)
                    P3 = If(IndexList IsNot Nothing, IndexList.Indices(I + 0), I + 0)
                    I += 3 ' Skip to the next triangle
                ElseIf PrimitiveType = OldPrimGroupChunk.PrimitiveTypes.TriangleStrip Then
                    ' After the first strip triangle, each new vertex closes a triangle with the
                    ' two before it, and the order alternates. At I = 3 the triangle is 1, 2, 3;
                    ' at I = 4 it is 3, 2, 4.
                    If I > 0 Then
                        ' Use the first vertex of the next triangle
                        P3 = If(IndexList IsNot Nothing, IndexList.Indices(I), I)

                        ' Swizzle the other two vertices if the odd indices are out of order
                        If (I - 3) Mod 2 = 0 Then
                            P1 = If(IndexList IsNot Nothing, IndexList.Indices(I - 2), I - 2)
                            P2 = If(IndexList IsNot Nothing, IndexList.Indices(I - 1), I - 1)
                        Else
                            P1 = If(IndexList IsNot Nothing, IndexList.Indices(I - 1), I - 1)
                            P2 = If(IndexList IsNot Nothing, IndexList.Indices(I - 2), I - 2)
                        End If

                        I += 1
                    Else
                        ' The first strip triangle takes three vertices at once, reversed like the
                        ' list case. It is 2, 1, 0 for I = 0.
                        P1 = If(IndexList IsNot Nothing, IndexList.Indices(I + 2), I + 2)
                        P2 = If(IndexList IsNot Nothing, IndexList.Indices(I + 1), I + 1)
                        P3 = If(IndexList IsNot Nothing, IndexList.Indices(I + 0), I + 0)
                        I += 3
                    End If

                    ' If the any two points are equal the triangle is zero area
                    If P1 = P2 OrElse P1 = P3 OrElse P2 = P3 Then
                        Continue Do
                    End If
                Else
                    ' Only triangle lists and triangle strips can be converted.
                    Throw New NotSupportedException("Unsupported primitive type.")
                End If
                ' Strip or list indices are zero-based, so adding the base gives the 1-based model
                ' index. With PositionBase 11, P1 = 0 maps to position 11.
                Dim PP1 As UInt32 = PositionBase + P1
                Dim PP2 As UInt32 = PositionBase + P2
                Dim PP3 As UInt32 = PositionBase + P3
                ' UVs, normals and colours use the same vertex number as the positions, and 0
                ' marks an attribute that is missing from this group.
                Dim UV1 As UInt32 = If(UVList IsNot Nothing, UVBase + P1, 0UI)
                Dim UV2 As UInt32 = If(UVList IsNot Nothing, UVBase + P2, 0UI)
                Dim UV3 As UInt32 = If(UVList IsNot Nothing, UVBase + P3, 0UI)
                Dim N1 As UInt32 = If(NormalList IsNot Nothing, NormalBase + P1, 0UI)
                Dim N2 As UInt32 = If(NormalList IsNot Nothing, NormalBase + P2, 0UI)
                Dim N3 As UInt32 = If(NormalList IsNot Nothing, NormalBase + P3, 0UI)
                Dim C1 As UInt32 = If(ColourList IsNot Nothing, ColourBase + P1, 0UI)
                Dim C2 As UInt32 = If(ColourList IsNot Nothing, ColourBase + P2, 0UI)
                Dim C3 As UInt32 = If(ColourList IsNot Nothing, ColourBase + P3, 0UI)
                ' Each triangle becomes its own face, with three vertices added in the P1, P2, P3
                ' order.
                Dim F As New Model.Face(Model, Groups, ShaderName)
                F.Vertices.Add(New Model.Vertex(F, PP1, UV1, N1, C1))
                F.Vertices.Add(New Model.Vertex(F, PP2, UV2, N2, C2))
                F.Vertices.Add(New Model.Vertex(F, PP3, UV3, N3, C3))
                Model.Faces.Add(F)
            Loop
        End Sub

        ''' <summary>
        ''' Rebuilds VertexType from scratch using the direct child chunks. Each attribute's flag is
        ''' set only if a chunk of that kind is present.
        ''' </summary>
        Public Sub UpdateVertexType()
            VertexType = 0

            ' One to four UV lists select the matching UV flag. Zero lists, or more than four, set
            ' no UV flag.
            Dim NumUVs As Integer = GetChildrenOfType(Of Chunk)(Chunk.Types.UVList, False).Length
            If NumUVs = 1 Then
                VertexType = VertexType Or VertexTypes.UVs
            ElseIf NumUVs = 2 Then
                VertexType = VertexType Or VertexTypes.UVs2
            ElseIf NumUVs = 3 Then
                VertexType = VertexType Or VertexTypes.UVs3
            ElseIf NumUVs = 4 Then
                VertexType = VertexType Or VertexTypes.UVs4
            End If
            If GetChildOfType(Of Chunk)(Pure3D.Chunk.Types.PackedNormalList, False) IsNot Nothing Or GetChildOfType(Of Chunk)(Pure3D.Chunk.Types.NormalList, False) IsNot Nothing Then
                VertexType = VertexType Or VertexTypes.Normals
            End If
            If GetChildOfType(Of Chunk)(Pure3D.Chunk.Types.ColourList, False) IsNot Nothing Then
                VertexType = VertexType Or VertexTypes.Colours
            End If
            If GetChildOfType(Of Chunk)(Pure3D.Chunk.Types.MatrixList, False) IsNot Nothing Or GetChildOfType(Of Chunk)(Pure3D.Chunk.Types.MatrixPalette, False) IsNot Nothing Then
                VertexType = VertexType Or VertexTypes.Matrices
            End If
            If GetChildOfType(Of Chunk)(Pure3D.Chunk.Types.WeightList, False) IsNot Nothing Then
                VertexType = VertexType Or VertexTypes.Weights
            End If
            ' This bit is set on every call, regardless of which children exist.
            VertexType = VertexType Or VertexTypes.Unknown
        End Sub
        ''' <summary>
        ''' Each count is taken from the matching child list, and a missing list gives 0.
        ''' </summary>
        Public Sub UpdateCounts()
            Dim PositionList As PositionListChunk = GetPositionList()
            Dim IndexList As IndexListChunk = GetIndexList()
            Dim MatrixPalette As MatrixPaletteChunk = GetMatrixPalette()

            NumVertices = If(PositionList Is Nothing, 0UI, PositionList.Positions.Length)
            NumIndices = If(IndexList Is Nothing, 0UI, IndexList.Indices.Length)
            NumMatrices = If(MatrixPalette Is Nothing, 0UI, MatrixPalette.Matrices.Count)
        End Sub

        ''' <summary>
        ''' Each getter returns the first direct child of the given chunk type.
        ''' </summary>
        Public Function GetVertexShader() As VertexShaderChunk
            Return GetChildOfType(Of VertexShaderChunk)(Pure3D.Chunk.Types.VertexShader, False)
        End Function
        Public Function GetPositionList() As PositionListChunk
            Return GetChildOfType(Of PositionListChunk)(Pure3D.Chunk.Types.PositionList, False)
        End Function
        Public Function GetUVList() As UVListChunk
            Return GetChildOfType(Of UVListChunk)(Pure3D.Chunk.Types.UVList, False)
        End Function
        Public Function GetColourList() As ColourListChunk
            Return GetChildOfType(Of ColourListChunk)(Pure3D.Chunk.Types.ColourList, False)
        End Function
        Public Function GetIndexList() As IndexListChunk
            Return GetChildOfType(Of IndexListChunk)(Pure3D.Chunk.Types.IndexList, False)
        End Function
        Public Function GetNormalList() As NormalListChunk
            Return GetChildOfType(Of NormalListChunk)(Pure3D.Chunk.Types.NormalList, False)
        End Function
        Public Function GetMatrixList() As MatrixListChunk
            Return GetChildOfType(Of MatrixListChunk)(Pure3D.Chunk.Types.MatrixList, False)
        End Function
        Public Function GetMatrixPalette() As MatrixPaletteChunk
            Return GetChildOfType(Of MatrixPaletteChunk)(Pure3D.Chunk.Types.MatrixPalette, False)
        End Function
        Public Function GetWeightList() As WeightListChunk
            Return GetChildOfType(Of WeightListChunk)(Pure3D.Chunk.Types.WeightList, False)
        End Function

        ''' <summary>
        ''' Writes the header in the order ReadHeader expects, with the two enums written as UInt32
        ''' values.
        ''' </summary>
        Public Overrides Sub WriteHeader(ByVal Stream As Stream)
            Dim Writer As New BinaryWriter(Stream)

            Writer.Write(Version)
            WriteString(Writer, ShaderName)
            Writer.Write(CUInt(PrimitiveType))
            Writer.Write(CUInt(VertexType))
            Writer.Write(NumVertices)
            Writer.Write(NumIndices)
            Writer.Write(NumMatrices)
        End Sub
        ''' <summary>
        ''' Reads the fields in the same order WriteHeader writes them. The counts are taken as
        ''' stored and are not checked against the child lists.
        ''' </summary>
        Public Overrides Sub ReadHeader(ByVal Stream As Stream, ByVal Length As Long)
            Dim Reader As New BinaryReader(Stream)

            Version = Reader.ReadUInt32
            ShaderName = ReadString(Reader, Messages)
            PrimitiveType = Reader.ReadUInt32
            VertexType = Reader.ReadUInt32
            NumVertices = Reader.ReadUInt32
            NumIndices = Reader.ReadUInt32
            NumMatrices = Reader.ReadUInt32
        End Sub

        Partial Public Class VertexIndices
            ''' <summary>
            ''' Holds 1-based indices into the model's position, normal, UV and colour lists, with 0
            ''' standing for an absent attribute.
            ''' </summary>
            Public Position As UInt32
            Public Normal As UInt32
            Public UV As UInt32
            Public Colour As UInt32
        End Class

    End Class
#End Region

#End Region

End Class
End Namespace
