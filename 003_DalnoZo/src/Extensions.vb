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
End Module
