''' <summary>
''' The tests build raw sound files as a magic string, 32-bit header integers, padding and three
''' data bytes. SoundFile must load and save each one back byte for byte before its fields are
''' checked. A magic string with an unsupported version or encoding must throw FormatException.
''' </summary>
Public Class SoundFileTests
    Private Shared Function Make(ByVal Magic As String, ByVal Header As Integer(), ByVal Padding As Byte()) As Byte()
        Dim Stream As New MemoryStream(), Writer As New BinaryWriter(Stream)
        Writer.Write(Text.Encoding.ASCII.GetBytes(Magic))
        For Each Value As Integer In Header : Writer.Write(Value) : Next
        Writer.Write(Padding) : Writer.Write(New Byte() {5, 6, 7})
        Return Stream.ToArray()
    End Function

    Private Shared Function RoundTrip(ByVal File As Byte()) As Radical.SoundFile
        Dim Sound As New Radical.SoundFile()
        Sound.Load(New MemoryStream(File))
        Dim Saved As New MemoryStream()
        Sound.Save(Saved)
        Assert.Equal(File, Saved.ToArray())
        Return Sound
    End Function

    <Fact> Public Sub LoadsAndSavesRSD2AndRSD4()
        ' Eight magic bytes, five header integers and 36 padding bytes put the data at 64, which
        ' is the Start read back.
        Dim RSD2 As Radical.SoundFile = RoundTrip(Make("RSD2VAG ", {1, 4, 22050, 16, 64}, Enumerable.Repeat(CByte(42), 36).ToArray()))
        Assert.Equal({2UI, 1UI, 4UI, 22050UI, 16UI, 64UI}, {CUInt(RSD2.Version), RSD2.AudioFormatChannels, RSD2.AudioFormatBitResolution, RSD2.AudioFormatSamplingRate, RSD2.InterleaveBlockSize, RSD2.Start})
        Assert.Equal(Radical.AudioFormatEncodings.VAG, RSD2.AudioFormatEncoding)
        ' RSD4 has three header integers, so 8 + 12 + 108 + 1920 puts the data at 2048, and Data
        ' is the three bytes after it.
        Dim RSD4 As Radical.SoundFile = RoundTrip(Make("RSD4RADP", {2, 4, 32000}, Enumerable.Repeat(CByte(42), 108).Concat(Enumerable.Repeat(CByte(45), 1920)).ToArray()))
        Assert.Equal({4, 2048}, {RSD4.Version, CInt(RSD4.Start)})
        Assert.Equal(Radical.AudioFormatEncodings.RADP, RSD4.AudioFormatEncoding)
        Assert.Equal(New Byte() {5, 6, 7}, RSD4.Data)
    End Sub

    <Fact> Public Sub AnUnknownMagicOrEncodingThrows()
        Assert.Throws(Of FormatException)(Sub() RoundTrip(Make("RSD3PCM ", {1, 16, 8000}, {})))
        Assert.Throws(Of FormatException)(Sub() RoundTrip(Make("RSD4MP3 ", {1, 16, 8000}, {})))
    End Sub
End Class
