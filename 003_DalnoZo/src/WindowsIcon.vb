Imports System.IO

''' <summary>
''' A Windows icon (.ico) or cursor (.cur) file: a directory of images, each stored as PNG data or
''' as icon bitmap data (a BITMAPINFOHEADER, the colour pixels and the AND mask).
''' </summary>
Public Class WindowsIcon
#Region "Enums"
    ''' <summary>
    ''' The file type as the directory header stores it.
    ''' </summary>
    Public Enum ImageTypes As UShort
        Icon = 1
        Cursor = 2
    End Enum
#End Region
#Region "Classes"
    ''' <summary>
    ''' One image of the directory.
    ''' </summary>
    Public Class Entry
        ''' <summary>Width and height in pixels; 0 stands for 256.</summary>
        Public Width, Height As Byte
        ''' <summary>Colours in the palette; 0 for none.</summary>
        Public ColourCount As Byte
        ''' <summary>Colour planes and bits per pixel for an icon (hotspot X and Y for a cursor).</summary>
        Public Planes, BitCount As UShort
        ''' <summary>The image data: PNG or icon bitmap data.</summary>
        Public Data As Byte()

        Public Sub New(ByVal Width As Byte, ByVal Height As Byte, ByVal ColourCount As Byte, ByVal Planes As UShort, ByVal BitCount As UShort, ByVal Data As Byte())
            Me.Width = Width
            Me.Height = Height
            Me.ColourCount = ColourCount
            Me.Planes = Planes
            Me.BitCount = BitCount
            Me.Data = Data
        End Sub
    End Class
#End Region
#Region "Variablen"
    Public ImageType As ImageTypes
    Public ReadOnly Entries As New List(Of Entry)
#End Region
#Region "Constructor"
    Public Sub New(ByVal ImageType As ImageTypes)
        Me.ImageType = ImageType
    End Sub
#End Region
#Region "Methodes"
    ''' <summary>
    ''' Writes the file: the 6-byte header, a 16-byte record for each entry, then the entries' data.
    ''' </summary>
    Public Sub Save(ByVal Path As String)
        Using Writer As New BinaryWriter(File.Create(Path))
            Writer.Write(CUShort(0))
            Writer.Write(CUShort(ImageType))
            Writer.Write(CUShort(Entries.Count))
            Dim Offset As Integer = 6 + 16 * Entries.Count
            For Each Item In Entries
                Writer.Write(Item.Width)
                Writer.Write(Item.Height)
                Writer.Write(Item.ColourCount)
                Writer.Write(CByte(0))
                Writer.Write(Item.Planes)
                Writer.Write(Item.BitCount)
                Writer.Write(Item.Data.Length)
                Writer.Write(Offset)
                Offset += Item.Data.Length
            Next
            For Each Item In Entries
                Writer.Write(Item.Data)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes an image as 32-bit icon bitmap data: a BITMAPINFOHEADER of double height, the BGRA
    ''' rows bottom-up, then the 1-bit AND mask (set where the pixel is fully transparent), its rows
    ''' padded to 4 bytes.
    ''' </summary>
    Public Shared Sub Write32BitIconData(ByVal Image As Image, ByVal Stream As Stream)
        Using Bitmap As New Bitmap(Image)
            Dim Width As Integer = Bitmap.Width, Height As Integer = Bitmap.Height
            Dim MaskStride As Integer = ((Width + 31) \ 32) * 4
            Dim Writer As New BinaryWriter(Stream)
            Writer.Write(40)
            Writer.Write(Width)
            Writer.Write(Height * 2)
            Writer.Write(CUShort(1))
            Writer.Write(CUShort(32))
            Writer.Write(0)
            Writer.Write(Width * Height * 4 + MaskStride * Height)
            Writer.Write(0)
            Writer.Write(0)
            Writer.Write(0)
            Writer.Write(0)
            Dim Mask(MaskStride * Height - 1) As Byte
            For Y As Integer = Height - 1 To 0 Step -1
                For X As Integer = 0 To Width - 1
                    Dim Pixel As Color = Bitmap.GetPixel(X, Y)
                    Writer.Write(Pixel.B)
                    Writer.Write(Pixel.G)
                    Writer.Write(Pixel.R)
                    Writer.Write(Pixel.A)
                    If Pixel.A = 0 Then Mask((Height - 1 - Y) * MaskStride + X \ 8) = Mask((Height - 1 - Y) * MaskStride + X \ 8) Or CByte(&H80 >> (X Mod 8))
                Next
            Next
            Writer.Write(Mask)
            Writer.Flush()
        End Using
    End Sub
#End Region
End Class
