''' <summary>
''' A Wavefront OBJ model held in memory. Face vertices refer to the lists by 1-based index, as in
''' the file format; 0 means none.
''' </summary>
Public Class Model
#Region "Variablen"
    Public VertexPositions As New List(Of VertexPosition)
    Public VertexTextureCoordinates As New List(Of Vector2)
    Public VertexNormals As New List(Of Vector3)
    Public Faces As New List(Of Face)
#End Region
#Region "Types"
    Public Class VertexPosition
        Public Position As Vector3

        Public Sub New(ByVal Position As Vector3)
            Me.Position = Position
        End Sub
    End Class

    Public Class Face
        Public Model As Model
        Public Groups As String()
        Public Material As String
        Public Vertices As New List(Of Vertex)

        Public Sub New(ByVal Model As Model, ByVal Groups As String(), ByVal Material As String)
            Me.Model = Model
            Me.Groups = Groups
            Me.Material = Material
        End Sub
    End Class

    Public Class Vertex
        Public Face As Face
        Public PositionIndex As Integer
        Public TextureCoordinateIndex As Integer
        Public NormalIndex As Integer
        ''' <summary>
        ''' A fourth index that callers pass as 0; taken and kept, nothing depends on it.
        ''' </summary>
        Public Reserved As Integer

        Public Sub New(ByVal Face As Face, ByVal PositionIndex As Integer, ByVal TextureCoordinateIndex As Integer, ByVal NormalIndex As Integer, ByVal Reserved As Integer)
            Me.Face = Face
            Me.PositionIndex = PositionIndex
            Me.TextureCoordinateIndex = TextureCoordinateIndex
            Me.NormalIndex = NormalIndex
            Me.Reserved = Reserved
        End Sub
    End Class
#End Region
#Region "Methodes"
    ''' <summary>
    ''' Splits every face of more than three vertices into a fan of triangles around its first
    ''' vertex, keeping the face order, groups and material.
    ''' </summary>
    Public Sub ConvertFacesToTriangles()
        Dim Result As New List(Of Face)
        For Each Face As Face In Faces
            If Face.Vertices.Count <= 3 Then
                Result.Add(Face)
                Continue For
            End If
            For i As Integer = 1 To Face.Vertices.Count - 2
                Dim Triangle As New Face(Me, Face.Groups, Face.Material)
                For Each Vertex As Vertex In New Vertex() {Face.Vertices(0), Face.Vertices(i), Face.Vertices(i + 1)}
                    Triangle.Vertices.Add(New Vertex(Triangle, Vertex.PositionIndex, Vertex.TextureCoordinateIndex, Vertex.NormalIndex, Vertex.Reserved))
                Next
                Result.Add(Triangle)
            Next
        Next
        Faces = Result
    End Sub

    ''' <summary>
    ''' The faces to look at: all, or with SingleMaterial those of Material (ignoring case).
    ''' </summary>
    Private Function GetFaces(ByVal SingleMaterial As Boolean, ByVal Material As String) As IEnumerable(Of Face)
        Return Faces.Where(Function(Face) Not SingleMaterial OrElse NullAwareCompare(Face.Material, Material, True))
    End Function

    ''' <summary>
    ''' True when any vertex of the faces looked at has a normal. Reserved and Reserved2 are taken
    ''' and kept; nothing depends on them.
    ''' </summary>
    Public Function HasVertexNormals(ByVal Reserved As Boolean, ByVal Reserved2 As Boolean, ByVal SingleMaterial As Boolean, ByVal Material As String) As Boolean
        Return GetFaces(SingleMaterial, Material).Any(Function(Face) Face.Vertices.Any(Function(Vertex) Vertex.NormalIndex <> 0))
    End Function

    ''' <summary>
    ''' True when any vertex of the faces looked at has a texture coordinate. Reserved is taken and
    ''' kept; nothing depends on it.
    ''' </summary>
    Public Function HasTextureCoordinates(ByVal Reserved As Boolean, ByVal SingleMaterial As Boolean, ByVal Material As String) As Boolean
        Return GetFaces(SingleMaterial, Material).Any(Function(Face) Face.Vertices.Any(Function(Vertex) Vertex.TextureCoordinateIndex <> 0))
    End Function

    ''' <summary>
    ''' The faces' material names in order of first use, each once (ignoring case); Nothing for faces
    ''' without a material only when IncludeNone is True.
    ''' </summary>
    Public Function GetMaterials(ByVal IncludeNone As Boolean) As List(Of String)
        Dim Result As New List(Of String)
        For Each Face As Face In Faces
            If Face.Material Is Nothing AndAlso Not IncludeNone Then Continue For
            If Not Result.Any(Function(Material) NullAwareCompare(Material, Face.Material, True)) Then Result.Add(Face.Material)
        Next
        Return Result
    End Function
#End Region
End Class
