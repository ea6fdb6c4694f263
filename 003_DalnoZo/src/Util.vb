''' <summary>
''' General helpers shared by the DalnoZo libraries.
''' </summary>
Public Module Util
#Region "Enums"
    ''' <summary>
    ''' Picks the comparison CompareValue makes; any value other than the first five acts as
    ''' LessThan there.
    ''' </summary>
    Public Enum [Operator]
        EqualTo
        NotEqualTo
        GreaterThanOrEqualTo
        LessThanOrEqualTo
        GreaterThan
        LessThan
    End Enum
#End Region
#Region "Methodes"
    ''' <summary>
    ''' Puts Escape before each of Chars and before Escape itself.
    ''' </summary>
    Public Function EscapeCharacters(ByVal Text As String, ByVal Chars As Char(), ByVal Escape As Char) As String
        Dim Result As New Text.StringBuilder()
        For Each C As Char In Text
            ' Escape is tested first, so it gets one escape even if Chars holds it too; with Chars
            ' {";"} and Escape "\", "a;b\" becomes "a\;b\\".
            If C = Escape OrElse Array.IndexOf(Chars, C) >= 0 Then Result.Append(Escape)
            Result.Append(C)
        Next
        Return Result.ToString()
    End Function

    ''' <summary>
    ''' Value Op Target.
    ''' </summary>
    Public Function CompareValue(Of T As IComparable(Of T))(ByVal Value As T, ByVal Target As T, ByVal Op As [Operator]) As Boolean
        ' Only the sign of CompareTo counts; a Nothing Value of a reference type throws here.
        Dim Result As Integer = Value.CompareTo(Target)
        Select Case Op
            Case [Operator].EqualTo : Return Result = 0
            Case [Operator].NotEqualTo : Return Result <> 0
            Case [Operator].GreaterThanOrEqualTo : Return Result >= 0
            Case [Operator].LessThanOrEqualTo : Return Result <= 0
            Case [Operator].GreaterThan : Return Result > 0
            Case Else : Return Result < 0
        End Select
    End Function

    Public Function Clamp(ByVal Value As Integer, ByVal Min As Integer, ByVal Max As Integer) As Integer
        ' When Min is above Max, Min wins: Clamp(5, 10, 3) gives Math.Min(3, 5) = 3, then
        ' Math.Max(10, 3) = 10.
        Return Math.Max(Min, Math.Min(Max, Value))
    End Function
#End Region
End Module
