' Stand-in for the math types of Managed DirectX 9 (Microsoft.DirectX.dll), which cannot be had
' here. D3D conventions: row vectors, left-handed, translation in M41-M43. Only the members the
' code calls, computing for real.

''' <summary>
''' A two-component vector.
''' </summary>
Public Structure Vector2
    Public X As Single
    Public Y As Single

    Public Sub New(ByVal X As Single, ByVal Y As Single)
        Me.X = X
        Me.Y = Y
    End Sub
End Structure

''' <summary>
''' A three-component vector.
''' </summary>
Public Structure Vector3
    Public X As Single
    Public Y As Single
    Public Z As Single

    Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Me.X = X
        Me.Y = Y
        Me.Z = Z
    End Sub

    Public Shared Operator -(ByVal A As Vector3, ByVal B As Vector3) As Vector3
        Return New Vector3(A.X - B.X, A.Y - B.Y, A.Z - B.Z)
    End Operator

    Public Function Length() As Single
        Return CSng(Math.Sqrt(X * X + Y * Y + Z * Z))
    End Function

    Public Shared Function Dot(ByVal A As Vector3, ByVal B As Vector3) As Single
        Return A.X * B.X + A.Y * B.Y + A.Z * B.Z
    End Function

    ''' <summary>
    ''' (X, Y, Z, 1) times the matrix, divided by the resulting W.
    ''' </summary>
    Public Shared Function TransformCoordinate(ByVal V As Vector3, ByVal M As Matrix) As Vector3
        Dim W As Single = V.X * M.M14 + V.Y * M.M24 + V.Z * M.M34 + M.M44
        Return New Vector3((V.X * M.M11 + V.Y * M.M21 + V.Z * M.M31 + M.M41) / W,
                           (V.X * M.M12 + V.Y * M.M22 + V.Z * M.M32 + M.M42) / W,
                           (V.X * M.M13 + V.Y * M.M23 + V.Z * M.M33 + M.M43) / W)
    End Function
End Structure

''' <summary>
''' A rotation quaternion.
''' </summary>
Public Structure Quaternion
    Public X As Single
    Public Y As Single
    Public Z As Single
    Public W As Single

    Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal W As Single)
        Me.X = X
        Me.Y = Y
        Me.Z = Z
        Me.W = W
    End Sub
End Structure

''' <summary>
''' A 4x4 matrix acting on row vectors.
''' </summary>
Public Structure Matrix
    Public M11 As Single, M12 As Single, M13 As Single, M14 As Single
    Public M21 As Single, M22 As Single, M23 As Single, M24 As Single
    Public M31 As Single, M32 As Single, M33 As Single, M34 As Single
    Public M41 As Single, M42 As Single, M43 As Single, M44 As Single

    Private Function ToArray() As Single()
        Return New Single() {M11, M12, M13, M14, M21, M22, M23, M24, M31, M32, M33, M34, M41, M42, M43, M44}
    End Function

    Private Shared Function FromArray(ByVal A As Single()) As Matrix
        Dim M As New Matrix
        M.M11 = A(0) : M.M12 = A(1) : M.M13 = A(2) : M.M14 = A(3)
        M.M21 = A(4) : M.M22 = A(5) : M.M23 = A(6) : M.M24 = A(7)
        M.M31 = A(8) : M.M32 = A(9) : M.M33 = A(10) : M.M34 = A(11)
        M.M41 = A(12) : M.M42 = A(13) : M.M43 = A(14) : M.M44 = A(15)
        Return M
    End Function

    Public Shared ReadOnly Property Identity As Matrix
        Get
            Return FromArray(New Single() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
        End Get
    End Property

    Public Shared Operator *(ByVal A As Matrix, ByVal B As Matrix) As Matrix
        Dim X As Single() = A.ToArray(), Y As Single() = B.ToArray(), R(15) As Single
        For Row As Integer = 0 To 3
            For Col As Integer = 0 To 3
                For K As Integer = 0 To 3
                    R(Row * 4 + Col) += X(Row * 4 + K) * Y(K * 4 + Col)
                Next
            Next
        Next
        Return FromArray(R)
    End Operator

    ''' <summary>
    ''' The inverse, by Gauss-Jordan elimination with partial pivoting; throws when singular.
    ''' </summary>
    Public Shared Function Invert(ByVal Source As Matrix) As Matrix
        Dim A As Single() = Source.ToArray(), R As Single() = Identity.ToArray()
        For Col As Integer = 0 To 3
            Dim Pivot As Integer = Col
            For Row As Integer = Col + 1 To 3
                If Math.Abs(A(Row * 4 + Col)) > Math.Abs(A(Pivot * 4 + Col)) Then Pivot = Row
            Next
            If A(Pivot * 4 + Col) = 0 Then Throw New InvalidOperationException("The matrix cannot be inverted.")
            For K As Integer = 0 To 3
                Dim T As Single = A(Col * 4 + K) : A(Col * 4 + K) = A(Pivot * 4 + K) : A(Pivot * 4 + K) = T
                T = R(Col * 4 + K) : R(Col * 4 + K) = R(Pivot * 4 + K) : R(Pivot * 4 + K) = T
            Next
            Dim D As Single = A(Col * 4 + Col)
            For K As Integer = 0 To 3
                A(Col * 4 + K) /= D
                R(Col * 4 + K) /= D
            Next
            For Row As Integer = 0 To 3
                If Row = Col Then Continue For
                Dim F As Single = A(Row * 4 + Col)
                For K As Integer = 0 To 3
                    A(Row * 4 + K) -= F * A(Col * 4 + K)
                    R(Row * 4 + K) -= F * R(Col * 4 + K)
                Next
            Next
        Next
        Return FromArray(R)
    End Function

    ''' <summary>
    ''' Left-handed perspective projection from a vertical field of view in radians.
    ''' </summary>
    Public Shared Function PerspectiveFovLH(ByVal FieldOfViewY As Single, ByVal AspectRatio As Single, ByVal ZNearPlane As Single, ByVal ZFarPlane As Single) As Matrix
        Dim YScale As Single = CSng(1 / Math.Tan(FieldOfViewY / 2))
        Dim M As New Matrix
        M.M11 = YScale / AspectRatio
        M.M22 = YScale
        M.M33 = ZFarPlane / (ZFarPlane - ZNearPlane)
        M.M34 = 1
        M.M43 = -ZNearPlane * ZFarPlane / (ZFarPlane - ZNearPlane)
        Return M
    End Function

    Public Shared Function Translation(ByVal Offset As Vector3) As Matrix
        Dim M As Matrix = Identity
        M.M41 = Offset.X
        M.M42 = Offset.Y
        M.M43 = Offset.Z
        Return M
    End Function
End Structure
