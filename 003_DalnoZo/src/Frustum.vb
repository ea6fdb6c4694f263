''' <summary>
''' The six planes of a view frustum, taken from a row-vector view-projection matrix (Direct3D
''' conventions, depth 0 to 1). Each plane's normal points inwards.
''' </summary>
Public Class Frustum
#Region "Variablen"
    Private Normals(5) As Vector3
    Private Distances(5) As Single
#End Region
#Region "Methodes"
    ''' <summary>
    ''' Sets the planes from a combined world/view/projection matrix.
    ''' </summary>
    Public Sub SetModelViewProj(ByVal M As Matrix)
        SetPlane(0, M.M14 + M.M11, M.M24 + M.M21, M.M34 + M.M31, M.M44 + M.M41) ' left
        SetPlane(1, M.M14 - M.M11, M.M24 - M.M21, M.M34 - M.M31, M.M44 - M.M41) ' right
        SetPlane(2, M.M14 + M.M12, M.M24 + M.M22, M.M34 + M.M32, M.M44 + M.M42) ' bottom
        SetPlane(3, M.M14 - M.M12, M.M24 - M.M22, M.M34 - M.M32, M.M44 - M.M42) ' top
        SetPlane(4, M.M13, M.M23, M.M33, M.M43) ' near
        SetPlane(5, M.M14 - M.M13, M.M24 - M.M23, M.M34 - M.M33, M.M44 - M.M43) ' far
    End Sub

    Private Sub SetPlane(ByVal Index As Integer, ByVal A As Single, ByVal B As Single, ByVal C As Single, ByVal D As Single)
        ' Normalised, so that a point's distance to the plane compares with a radius.
        Dim Length As Single = New Vector3(A, B, C).Length
        Normals(Index) = New Vector3(A / Length, B / Length, C / Length)
        Distances(Index) = D / Length
    End Sub

    ''' <summary>
    ''' False only when the sphere lies wholly outside one of the planes.
    ''' </summary>
    Public Function ContainsSphere(ByVal Centre As Vector3, ByVal Radius As Single) As Boolean
        For i As Integer = 0 To 5
            If Vector3.Dot(Normals(i), Centre) + Distances(i) < -Radius Then Return False
        Next
        Return True
    End Function
#End Region
End Class
