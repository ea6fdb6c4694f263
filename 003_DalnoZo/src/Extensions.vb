Imports System.Runtime.CompilerServices

''' <summary>
''' Extension methods shared by the DalnoZo libraries.
''' </summary>
Public Module Extensions
#Region "BinaryWriter"
    ''' <summary>
    ''' Writes a 4-byte integer, big-endian when BigEndian is True.
    ''' </summary>
    <Extension()> Public Sub Write(ByVal Writer As IO.BinaryWriter, ByVal Value As Integer, ByVal BigEndian As Boolean)
        Dim Bytes As Byte() = BitConverter.GetBytes(Value)
        If BigEndian = BitConverter.IsLittleEndian Then Array.Reverse(Bytes)
        Writer.Write(Bytes)
    End Sub

    ''' <summary>
    ''' Writes exactly Length bytes: the encoded text, cut or padded with NUL bytes.
    ''' </summary>
    <Extension()> Public Sub Write(ByVal Writer As IO.BinaryWriter, ByVal Value As String, ByVal Length As Integer, ByVal Encoding As Text.Encoding)
        Dim Bytes(Length - 1) As Byte
        Dim Text As Byte() = Encoding.GetBytes(If(Value, ""))
        Array.Copy(Text, Bytes, Math.Min(Length, Text.Length))
        Writer.Write(Bytes)
    End Sub
#End Region
#Region "BinaryReader"
    ''' <summary>
    ''' Reads Length bytes and returns the text up to the first NUL.
    ''' </summary>
    <Extension()> Public Function ReadString(ByVal Reader As IO.BinaryReader, ByVal Length As Integer, ByVal Encoding As Text.Encoding) As String
        Return Encoding.GetString(Reader.ReadBytes(Length)).Split(ChrW(0))(0)
    End Function
#End Region
#Region "Imaging"
    <Extension()> Public Function GetBpp(ByVal Format As Imaging.PixelFormat) As Integer
        Return Image.GetPixelFormatSize(Format)
    End Function

    <Extension()> Public Function HasAlpha(ByVal Format As Imaging.PixelFormat) As Boolean
        Return Image.IsAlphaPixelFormat(Format)
    End Function

    <Extension()> Public Function IsPalettised(ByVal Format As Imaging.PixelFormat) As Boolean
        Return (Format And Imaging.PixelFormat.Indexed) <> 0
    End Function

    ''' <summary>
    ''' Bits of alpha per pixel: 1 for 16-bit ARGB 1555, 16 for 64-bit formats, 8 for the others
    ''' with alpha, else 0.
    ''' </summary>
    <Extension()> Public Function GetAlphaDepth(ByVal Format As Imaging.PixelFormat) As Integer
        If Not Format.HasAlpha() Then Return 0
        If Format = Imaging.PixelFormat.Format16bppArgb1555 Then Return 1
        If Format.GetBpp() = 64 Then Return 16
        Return 8
    End Function
#End Region
#Region "Strings"
    ''' <summary>
    ''' Index of the first item equal to Value, or -1.
    ''' </summary>
    <Extension()> Public Function IndexOf(ByVal Items As IEnumerable(Of String), ByVal Value As String, ByVal IgnoreCase As Boolean) As Integer
        Dim Index As Integer = 0
        For Each Item As String In Items
            If String.Equals(Item, Value, If(IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)) Then Return Index
            Index += 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' True when both are Nothing, False when only one is, else the comparison of the two.
    ''' </summary>
    Public Function NullAwareCompare(ByVal A As String, ByVal B As String, ByVal IgnoreCase As Boolean) As Boolean
        If A Is Nothing OrElse B Is Nothing Then Return A Is B
        Return String.Equals(A, B, If(IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal))
    End Function
#End Region
#Region "DirectX"
    <Extension()> Public Function ReadVector2(ByVal Reader As IO.BinaryReader) As Vector2
        Return New Vector2(Reader.ReadSingle(), Reader.ReadSingle())
    End Function

    <Extension()> Public Function ReadVector3(ByVal Reader As IO.BinaryReader) As Vector3
        Return New Vector3(Reader.ReadSingle(), Reader.ReadSingle(), Reader.ReadSingle())
    End Function

    <Extension()> Public Function ReadQuaternion(ByVal Reader As IO.BinaryReader) As Quaternion
        Return New Quaternion(Reader.ReadSingle(), Reader.ReadSingle(), Reader.ReadSingle(), Reader.ReadSingle())
    End Function

    ''' <summary>
    ''' Reads sixteen Singles, M11 to M44 row by row.
    ''' </summary>
    <Extension()> Public Function ReadMatrix(ByVal Reader As IO.BinaryReader) As Matrix
        Dim M As New Matrix
        M.M11 = Reader.ReadSingle() : M.M12 = Reader.ReadSingle() : M.M13 = Reader.ReadSingle() : M.M14 = Reader.ReadSingle()
        M.M21 = Reader.ReadSingle() : M.M22 = Reader.ReadSingle() : M.M23 = Reader.ReadSingle() : M.M24 = Reader.ReadSingle()
        M.M31 = Reader.ReadSingle() : M.M32 = Reader.ReadSingle() : M.M33 = Reader.ReadSingle() : M.M34 = Reader.ReadSingle()
        M.M41 = Reader.ReadSingle() : M.M42 = Reader.ReadSingle() : M.M43 = Reader.ReadSingle() : M.M44 = Reader.ReadSingle()
        Return M
    End Function

    <Extension()> Public Sub Write(ByVal Writer As IO.BinaryWriter, ByVal Value As Vector2)
        Writer.Write(Value.X) : Writer.Write(Value.Y)
    End Sub

    <Extension()> Public Sub Write(ByVal Writer As IO.BinaryWriter, ByVal Value As Vector3)
        Writer.Write(Value.X) : Writer.Write(Value.Y) : Writer.Write(Value.Z)
    End Sub

    <Extension()> Public Sub Write(ByVal Writer As IO.BinaryWriter, ByVal Value As Quaternion)
        Writer.Write(Value.X) : Writer.Write(Value.Y) : Writer.Write(Value.Z) : Writer.Write(Value.W)
    End Sub

    <Extension()> Public Sub Write(ByVal Writer As IO.BinaryWriter, ByVal Value As Matrix)
        For Each Item As Single In New Single() {Value.M11, Value.M12, Value.M13, Value.M14, Value.M21, Value.M22, Value.M23, Value.M24,
                                                 Value.M31, Value.M32, Value.M33, Value.M34, Value.M41, Value.M42, Value.M43, Value.M44}
            Writer.Write(Item)
        Next
    End Sub

    ''' <summary>
    ''' The vector mirrored in X (X negated).
    ''' </summary>
    <Extension()> Public Function FlipX(ByVal Value As Vector3) As Vector3
        Return New Vector3(-Value.X, Value.Y, Value.Z)
    End Function
#End Region
#Region "Aligned strings"
    ''' <summary>
    ''' Reads NUL-terminated text stored in 4-byte words, at most MaxLength bytes: whole words up to
    ''' and including the one holding the NUL; returns the text before the NUL.
    ''' </summary>
    <Extension()> Public Function ReadAlignedString(ByVal Reader As IO.BinaryReader, ByVal MaxLength As Long) As String
        Dim Bytes As New List(Of Byte)
        Do While Bytes.Count < MaxLength
            Dim Word As Byte() = Reader.ReadBytes(CInt(Math.Min(4, MaxLength - Bytes.Count)))
            Bytes.AddRange(Word)
            If Word.Length < 4 OrElse Array.IndexOf(Word, CByte(0)) >= 0 Then Exit Do
        Loop
        Return Text.Encoding.ASCII.GetString(Bytes.ToArray).Split(ChrW(0))(0)
    End Function
#End Region
End Module
