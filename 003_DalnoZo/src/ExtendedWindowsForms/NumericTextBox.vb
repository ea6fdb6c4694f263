Imports System.Globalization

Namespace ExtendedWindowsForms
    ''' <summary>
    ''' A text box holding a number.
    ''' </summary>
    Public Class NumericTextBox
        Inherits TextBox

        ''' <summary>
        ''' The number in the text (current culture); 0 when the text is not a number.
        ''' </summary>
        Public Property Value As Double
            Get
                Dim Result As Double
                If Double.TryParse(Text, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, Result) Then Return Result
                Return 0
            End Get
            Set(ByVal Value As Double)
                Text = Value.ToString(CultureInfo.CurrentCulture)
            End Set
        End Property
    End Class
End Namespace
