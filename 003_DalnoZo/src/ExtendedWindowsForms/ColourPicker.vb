Namespace ExtendedWindowsForms
    ''' <summary>
    ''' A button showing a colour; clicking it lets the user choose another.
    ''' </summary>
    Public Class ColourPicker
        Inherits Button

        Private _Colour As Color = Color.FromArgb(Color.Black.ToArgb())

        ''' <summary>
        ''' The chosen colour, always held as a plain ARGB value (never a named colour).
        ''' </summary>
        Public Property Colour As Color
            Get
                Return _Colour
            End Get
            Set(ByVal Value As Color)
                _Colour = Color.FromArgb(Value.ToArgb())
                ' A button cannot show a transparent background, so it shows the colour opaque.
                BackColor = Color.FromArgb(255, _Colour)
            End Set
        End Property

        Protected Overrides Sub OnClick(ByVal e As EventArgs)
            MyBase.OnClick(e)
            Using Dialog As New ColorDialog()
                Dialog.Color = Colour
                If Dialog.ShowDialog(Me) = DialogResult.OK Then Colour = Dialog.Color
            End Using
        End Sub
    End Class
End Namespace
