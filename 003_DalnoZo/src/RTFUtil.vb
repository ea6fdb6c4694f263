''' <summary>
''' Building blocks for rich text (RTF): Start & escaped text & [End] is a whole document.
''' </summary>
Public NotInheritable Class RTFUtil
    ''' <summary>
    ''' The document header: RTF 1, ANSI, one font.
    ''' </summary>
    Public Const Start As String = "{\rtf1\ansi\deff0{\fonttbl{\f0 Microsoft Sans Serif;}}\fs17 "
    ''' <summary>
    ''' Closes the document opened by Start.
    ''' </summary>
    Public Const [End] As String = "}"

    ''' <summary>
    ''' Escapes plain text for RTF: \, { and } get a backslash, a line break (CR LF, CR or LF)
    ''' becomes \par and a character outside ASCII becomes \uN?.
    ''' </summary>
    Public Shared Function Escape(ByVal Text As String) As String
        Dim Result As New Text.StringBuilder()
        For i As Integer = 0 To Text.Length - 1
            Dim C As Char = Text(i)
            Select Case C
                Case "\"c, "{"c, "}"c : Result.Append("\"c).Append(C)
                Case ControlChars.Cr, ControlChars.Lf
                    ' CR LF is one break.
                    If C = ControlChars.Cr AndAlso i + 1 < Text.Length AndAlso Text(i + 1) = ControlChars.Lf Then i += 1
                    Result.Append("\par ")
                Case ControlChars.Tab : Result.Append("\tab ")
                Case Else
                    If AscW(C) < 128 Then Result.Append(C) Else Result.Append("\u").Append(CShort(AscW(C) - If(AscW(C) > Short.MaxValue, 65536, 0))).Append("?"c)
            End Select
        Next
        Return Result.ToString()
    End Function
End Class
