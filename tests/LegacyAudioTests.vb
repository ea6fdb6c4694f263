''' <summary>
''' Exercises the legacy audio classes against hand-built byte streams. MakeWAV writes a minimal
''' 16-bit PCM WAV at 8000 Hz. The tests feed it to LegacyPCMWAVAudio.FromStream to check a
''' byte-exact save, mono-to-stereo conversion and rejection of damaged input. Other tests check the
''' big-endian VAG header and the byte-count rule of the raw loaders.
''' </summary>
Public Class LegacyAudioTests
    Private Shared Function MakeWAV(ByVal Channels As Short, ByVal Data As Byte()) As Byte()
        Dim MS As New MemoryStream()
        Dim W As New BinaryWriter(MS)
        ' The RIFF size is the data length plus 36: "WAVE" (4), the fmt header (8), the fmt body
        ' (16) and the data header (8).
        W.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : W.Write(Data.Length + 36)
        W.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : W.Write(16)
        ' Format tag 1 is plain PCM. The byte rate is 8000 samples × 2 bytes × channels, so one
        ' channel gives 16000.
        W.Write(CShort(1)) : W.Write(Channels) : W.Write(8000) : W.Write(8000 * 2 * Channels)
        W.Write(CShort(2 * Channels)) : W.Write(CShort(16))
        W.Write(Text.Encoding.ASCII.GetBytes("data")) : W.Write(Data.Length) : W.Write(Data)
        Return MS.ToArray()
    End Function

    <Fact> Public Sub WAVLoadsSavesAndGoesStereo()
        Dim Bytes As Byte() = MakeWAV(1, {1, 2, 3, 4})
        Dim Audio As LegacyPCMWAVAudio = LegacyPCMWAVAudio.FromStream(New MemoryStream(Bytes))
        Assert.Equal(8000, Audio.SampleRate)
        Dim Saved As New MemoryStream()
        Audio.Save(Saved)
        Assert.Equal(Bytes, Saved.ToArray())
        Audio.SetChannels(2)
        ' Four mono bytes are two 16-bit samples, (1,2) and (3,4). Going stereo copies each sample
        ' into both channels.
        Assert.Equal(New Byte() {1, 2, 1, 2, 3, 4, 3, 4}, Audio.Data)
        Assert.Equal(2, Audio.NumChannels)
    End Sub

    <Fact> Public Sub WAVWithWrongTagOrShortStreamIsNothing()
        Dim Bytes As Byte() = MakeWAV(1, {1, 2, 3, 4})
        ' Byte 8 is the first letter of "WAVE", so the format tag no longer matches.
        Bytes(8) = AscW("X"c)
        Assert.Null(LegacyPCMWAVAudio.FromStream(New MemoryStream(Bytes)))
        Bytes = MakeWAV(1, {1, 2, 3, 4})
        ' Dropping two bytes leaves less data than the header promises.
        Assert.Null(LegacyPCMWAVAudio.FromStream(New MemoryStream(Bytes, 0, Bytes.Length - 2)))
    End Sub

    <Fact> Public Sub VAGSaveWritesBigEndianHeader()
        Dim Saved As New MemoryStream()
        Call New LegacyVAGAudio(3, 22050, "voice", {9, 8}).Save(Saved)
        Dim Bytes As Byte() = Saved.ToArray()
        Assert.Equal(64 + 2, Bytes.Length)
        Assert.Equal("VAGp", Text.Encoding.ASCII.GetString(Bytes, 0, 4))
        ' The header fields are big-endian: 3 at offset 4, the data size 2 at offset 12, and 22050
        ' = &H5622 at offset 16.
        Assert.Equal(New Byte() {0, 0, 0, 3}, Bytes.Skip(4).Take(4).ToArray())
        Assert.Equal(New Byte() {0, 0, 0, 2}, Bytes.Skip(12).Take(4).ToArray())
        Assert.Equal(New Byte() {0, 0, &H56, &H22}, Bytes.Skip(16).Take(4).ToArray())
        Assert.Equal("voice" & New String(ChrW(0), 11), Text.Encoding.ASCII.GetString(Bytes, 32, 16))
    End Sub

    <Fact> Public Sub RawAudioLoadNeedsLengthBytes()
        ' Asking for three bytes from a two-byte stream yields Nothing, while reading two of three
        ' keeps only the first two.
        Assert.Null(LegacyADPCMAudio.Load(New MemoryStream({1, 2}), 3))
        Assert.Null(LegacyPCMAudio.Load(New MemoryStream({1, 2}), 3))
        Assert.Equal(New Byte() {1, 2}, LegacyPCMAudio.Load(New MemoryStream({1, 2, 3}), 2).Data)
    End Sub
End Class
