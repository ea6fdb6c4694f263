Public Class LegacyAudioTests
    Private Shared Function MakeWAV(ByVal Channels As Short, ByVal Data As Byte()) As Byte()
        Dim MS As New MemoryStream()
        Dim W As New BinaryWriter(MS)
        W.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : W.Write(Data.Length + 36)
        W.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : W.Write(16)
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
        Assert.Equal(New Byte() {1, 2, 1, 2, 3, 4, 3, 4}, Audio.Data)
        Assert.Equal(2, Audio.NumChannels)
    End Sub
End Class
