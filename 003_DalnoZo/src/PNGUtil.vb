''' <summary>
''' PNG helpers.
''' </summary>
Public NotInheritable Class PNGUtil
#Region "Methodes"
    ''' <summary>
    ''' Reads an image from Input and writes it to Output as PNG.
    ''' </summary>
    Public Shared Sub Optimise(ByVal Input As IO.Stream, ByVal Output As IO.Stream)
        Using Image As Image = Image.FromStream(Input)
            Optimise(Image, Output)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the image to Output as PNG.
    ''' </summary>
    Public Shared Sub Optimise(ByVal Image As Image, ByVal Output As IO.Stream)
        Image.Save(Output, Imaging.ImageFormat.Png)
    End Sub
#End Region
End Class
