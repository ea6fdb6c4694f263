''' <summary>
''' Decodes DirectDraw Surface images: uncompressed RGB(A) by bit masks, and DXT1, DXT3 and DXT5.
''' Only the first surface (the top mip level) is read.
''' </summary>
Public NotInheritable Class DDS
#Region "Methodes"
    ''' <summary>
    ''' Reads the magic number, the 124-byte header and then the pixel data of the top surface, and
    ''' copies the pixels into a new 32-bit ARGB bitmap. The reader is never disposed, so the stream
    ''' is left open and stays positioned after the data it read.
    ''' </summary>
    Public Shared Function Load(ByVal Stream As IO.Stream) As Bitmap
        Dim Reader As New IO.BinaryReader(Stream)
        If Reader.ReadUInt32() <> &H20534444UI Then Throw New IO.InvalidDataException("Not a DDS image.")
        ' Header(0) is the header's own size field and Header(1) its flags, which is why height
        ' sits at index 2.
        Dim Header As UInteger() = New UInteger(30) {}
        For i As Integer = 0 To 30
            Header(i) = Reader.ReadUInt32()
        Next
        ' Offsets in the 124-byte header: 2 height, 3 width, 19 pixel format flags, 20 FourCC,
        ' 21 bit count, 22-25 R, G, B, A masks.
        Dim Height As Integer = CInt(Header(2)), Width As Integer = CInt(Header(3))
        Dim Flags As UInteger = Header(19), FourCC As UInteger = Header(20)
        ' Holds one Integer per pixel, row-major from the top left, in the ARGB layout of
        ' Format32bppArgb; any pixel never written stays 0, which is transparent black.
        Dim Pixels(Width * Height - 1) As Integer

        ' Bit 4 of the pixel format flags marks a FourCC code, meaning block-compressed data;
        ' otherwise the data is read as uncompressed pixels split by bit masks.
        If (Flags And 4UI) <> 0 Then
            ' Turns the FourCC value back into its four ASCII characters so it can be compared by
            ' name.
            Dim Format As String = Text.Encoding.ASCII.GetString(BitConverter.GetBytes(FourCC))
            If Format <> "DXT1" AndAlso Format <> "DXT3" AndAlso Format <> "DXT5" Then Throw New NotSupportedException("DDS format " & Format & " is not supported.")
            ' Blocks cover 4x4 pixels and the counts round up, so a 5x3 image has 2 columns and 1
            ' row of blocks.
            For BY As Integer = 0 To (Height + 3) \ 4 - 1
                For BX As Integer = 0 To (Width + 3) \ 4 - 1
                    Dim Alpha As Integer() = Nothing
                    ' In DXT3 and DXT5 the 8-byte alpha block comes before the 8-byte colour
                    ' block, so it must be read first.
                    If Format = "DXT3" Then
                        Dim Bits As ULong = Reader.ReadUInt64()
                        Alpha = New Integer(15) {}
                        For p As Integer = 0 To 15
                            ' Holds sixteen 4-bit alphas with pixel 0 in the lowest bits;
                            ' multiplying by 17 maps 0-15 onto 0-255, so 15 becomes 255 and 8
                            ' becomes 136.
                            Alpha(p) = CInt((Bits >> (p * 4)) And &HFUL) * 17
                        Next
                    ElseIf Format = "DXT5" Then
                        Alpha = ReadDXT5Alpha(Reader)
                    End If
                    Dim Colours As Integer() = ReadColourBlock(Reader, Format = "DXT1")
                    For p As Integer = 0 To 15
                        ' Pixels in a block run row by row, so p = 6 is column 2, row 1.
                        Dim X As Integer = BX * 4 + (p Mod 4), Y As Integer = BY * 4 + p \ 4
                        ' Edge blocks are read whole even where they hang past the image, which
                        ' keeps the stream aligned; only their outside pixels are dropped.
                        If X >= Width OrElse Y >= Height Then Continue For
                        Dim Colour As Integer = Colours(p)
                        ' The separate alpha replaces the colour block's alpha, which is opaque
                        ' for DXT3 and DXT5 because they always use the four-colour palette.
                        If Alpha IsNot Nothing Then Colour = (Colour And &HFFFFFF) Or (Alpha(p) << 24)
                        Pixels(Y * Width + X) = Colour
                    Next
                Next
            Next
        Else
            ' Converts bits per pixel to bytes: 24 gives 3, 32 gives 4.
            Dim BytesPerPixel As Integer = CInt(Header(21)) \ 8
            Dim HasAlpha As Boolean = (Flags And 1UI) <> 0
            For i As Integer = 0 To Pixels.Length - 1
                Dim Bytes As Byte() = Reader.ReadBytes(BytesPerPixel)
                Dim Value As UInteger = 0
                ' Pixel bytes are little-endian, so the bytes 56 34 12 become &H123456.
                For b As Integer = Bytes.Length - 1 To 0 Step -1
                    Value = (Value << 8) Or Bytes(b)
                Next
                ' Without the alpha pixels flag, the alpha mask is ignored and every pixel is
                ' opaque.
                Dim A As Integer = If(HasAlpha, Channel(Value, Header(25)), 255)
                Pixels(i) = (A << 24) Or (Channel(Value, Header(22)) << 16) Or (Channel(Value, Header(23)) << 8) Or Channel(Value, Header(24))
            Next
        End If

        Dim Bitmap As New Bitmap(Width, Height, Imaging.PixelFormat.Format32bppArgb)
        Dim Data As Imaging.BitmapData = Bitmap.LockBits(New Rectangle(0, 0, Width, Height), Imaging.ImageLockMode.WriteOnly, Imaging.PixelFormat.Format32bppArgb)
        For Y As Integer = 0 To Height - 1
            ' Rows are copied one at a time because Stride can be wider than Width * 4 bytes.
            Runtime.InteropServices.Marshal.Copy(Pixels, Y * Width, Data.Scan0 + Y * Data.Stride, Width)
        Next
        Bitmap.UnlockBits(Data)
        Return Bitmap
    End Function

    ''' <summary>
    ''' The masked bits of Value scaled to 0-255; 0 for an empty mask.
    ''' </summary>
    Private Shared Function Channel(ByVal Value As UInteger, ByVal Mask As UInteger) As Integer
        ' An empty mask has no set bit, so the loop below would never end.
        If Mask = 0 Then Return 0
        Dim Shift As Integer = 0
        ' Shift ends at the position of the mask's lowest set bit.
        While ((Mask >> Shift) And 1UI) = 0
            Shift += 1
        End While
        ' The field is scaled by its own maximum: mask &H7C00 has shift 10 and maximum 31, so a
        ' field of 16 gives 16 * 255 \ 31 = 131. ULong keeps the product from overflowing for
        ' 32-bit masks.
        Return CInt(CULng((Value And Mask) >> Shift) * 255UL \ (Mask >> Shift))
    End Function

    Private Shared Function Expand565(ByVal Value As Integer) As Integer()
        ' Scales red (5 bits), green (6 bits) and blue (5 bits) to 0-255 with truncation: 31 gives
        ' 255, 16 gives 131, and a green of 32 gives 129.
        Return New Integer() {((Value >> 11) And 31) * 255 \ 31, ((Value >> 5) And 63) * 255 \ 63, (Value And 31) * 255 \ 31}
    End Function

    ''' <summary>
    ''' Decodes one 8-byte colour block into 16 ARGB values. With DXT1 and the first colour not above
    ''' the second, the third colour is the midpoint and the fourth transparent black.
    ''' </summary>
    Private Shared Function ReadColourBlock(ByVal Reader As IO.BinaryReader, ByVal DXT1 As Boolean) As Integer()
        ' The end points are compared as unsigned 16-bit values, since ReadUInt16 never yields a
        ' negative Integer.
        Dim C0 As Integer = Reader.ReadUInt16(), C1 As Integer = Reader.ReadUInt16()
        Dim Indices As UInteger = Reader.ReadUInt32()
        Dim A As Integer() = Expand565(C0), B As Integer() = Expand565(C1)
        Dim Palette(3) As Integer
        Palette(0) = &HFF000000 Or (A(0) << 16) Or (A(1) << 8) Or A(2)
        Palette(1) = &HFF000000 Or (B(0) << 16) Or (B(1) << 8) Or B(2)
        ' DXT1 uses four opaque colours only when C0 > C1; DXT3 and DXT5 always use four.
        If C0 > C1 OrElse Not DXT1 Then
            ' Places two colours at thirds between the end points, so reds of 255 and 0 give 170
            ' and then 85.
            Palette(2) = &HFF000000 Or (((2 * A(0) + B(0)) \ 3) << 16) Or (((2 * A(1) + B(1)) \ 3) << 8) Or ((2 * A(2) + B(2)) \ 3)
            Palette(3) = &HFF000000 Or (((A(0) + 2 * B(0)) \ 3) << 16) Or (((A(1) + 2 * B(1)) \ 3) << 8) Or ((A(2) + 2 * B(2)) \ 3)
        Else
            Palette(2) = &HFF000000 Or (((A(0) + B(0)) \ 2) << 16) Or (((A(1) + B(1)) \ 2) << 8) Or ((A(2) + B(2)) \ 2)
            ' Zero is transparent black, with alpha 0.
            Palette(3) = 0
        End If
        Dim Result(15) As Integer
        For p As Integer = 0 To 15
            ' Uses two bits per pixel with pixel 0 lowest, so Indices = &HE4 gives pixels 0 to 3
            ' the palette entries 0, 1, 2 and 3.
            Result(p) = Palette(CInt((Indices >> (p * 2)) And 3UI))
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Decodes a DXT5 alpha block: two end points and sixteen 3-bit indices.
    ''' </summary>
    Private Shared Function ReadDXT5Alpha(ByVal Reader As IO.BinaryReader) As Integer()
        Dim A0 As Integer = Reader.ReadByte(), A1 As Integer = Reader.ReadByte()
        ' The six index bytes form a 48-bit little-endian value holding 3 bits for each of the 16
        ' pixels.
        Dim Bits As ULong = 0
        For b As Integer = 0 To 5
            Bits = Bits Or (CULng(Reader.ReadByte()) << (b * 8))
        Next
        Dim Palette(7) As Integer
        Palette(0) = A0 : Palette(1) = A1
        ' With A0 > A1, six values lie evenly between the end points: 255 and 0 give 218, 182,
        ' 145, 109, 72 and 36.
        If A0 > A1 Then
            For i As Integer = 1 To 6
                Palette(i + 1) = ((7 - i) * A0 + i * A1) \ 7
            Next
        Else
            ' Otherwise four values lie between the end points and entries 6 and 7 are fixed at 0
            ' and 255, so 0 and 255 give 51, 102, 153 and 204.
            For i As Integer = 1 To 4
                Palette(i + 1) = ((5 - i) * A0 + i * A1) \ 5
            Next
            Palette(6) = 0 : Palette(7) = 255
        End If
        Dim Result(15) As Integer
        For p As Integer = 0 To 15
            ' Pixel p takes its index from bits 3p to 3p + 2.
            Result(p) = Palette(CInt((Bits >> (p * 3)) And 7UL))
        Next
        Return Result
    End Function
#End Region
End Class
