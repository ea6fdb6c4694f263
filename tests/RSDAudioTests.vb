''' <summary>
''' The tests round-trip RSD audio of each encoding through Save and FromStream: Bytes saves to an
''' array and Load parses it back using the full length. PCM audio must keep its header fields, save
''' back identically and convert to WAV unchanged. VAG and RADP audio are checked through their
''' conversions, with RADP's decoded samples compared to values worked out by hand. A wrong tag or a
''' length too short to read gives Nothing rather than an exception.
''' </summary>
Public Class RSDAudioTests
    Private Shared Function Bytes(ByVal Audio As Radical.RSDAudio) As Byte()
        Dim Stream As New MemoryStream()
        Audio.Save(Stream)
        Return Stream.ToArray()
    End Function

    Private Shared Function Load(ByVal Data As Byte()) As Radical.RSDAudio
        Return Radical.RSDAudio.FromStream(New MemoryStream(Data), Data.Length)
    End Function

    <Fact> Public Sub LoadsSavesAndConverts()
        Dim File As Byte() = Bytes(New Radical.PCMRSDAudio(2, 16, 22050, {1, 2, 3, 4}))
        ' &H804 is &H800 bytes ahead of the four data bytes.
        Assert.Equal(&H804, File.Length)
        Dim PCM = DirectCast(Load(File), Radical.PCMRSDAudio)
        Assert.Equal({2, 16, 22050}, {PCM.NumChannels, PCM.BitsPerSample, PCM.SampleRate})
        Assert.Equal(File, Bytes(PCM))
        Assert.Equal(New Byte() {1, 2, 3, 4}, PCM.ConvertToPCMWAVAudio().Data)

        Dim VAG = DirectCast(Load(Bytes(New Radical.VAGRSDAudio(1, 4, 22050, Enumerable.Range(0, 36).Select(Function(I) CByte(I)).ToArray()))), Radical.VAGRSDAudio)
        Assert.Equal(New Byte() {32, 33, 34, 35}, VAG.ConvertToADPCMAudio().Data)

        Dim Block(19) As Byte
        Block(2) = 100 : Block(4) = &H74 : Block(5) = &HC : Block(19) = &H77
        Dim RADP = DirectCast(Load(Bytes(New Radical.RADPRSDAudio(1, 4, 22050, Block))), Radical.RADPRSDAudio)
        Dim WAV As LegacyPCMWAVAudio = RADP.ConvertToPCMWAVAudio()
        ' The 20-byte block decodes to 32 16-bit samples.
        Assert.Equal(64, WAV.Data.Length)
        Assert.Equal(New Short() {107, 123, 102, 104}, Enumerable.Range(0, 4).Select(Function(I) BitConverter.ToInt16(WAV.Data, I * 2)))
        ' The quiet run of zero codes leaves the index at 0 (step 7, sample 119), so the last two
        ' codes 7 add 7 + 3 + 1 and then, at index 8 (step 16), 2 + 16 + 8 + 4.
        Assert.Equal(New Short() {119, 130, 160}, Enumerable.Range(29, 3).Select(Function(I) BitConverter.ToInt16(WAV.Data, I * 2)))
        Block(0) = 89
        ' Changing only the first byte makes the conversion return Nothing.
        Assert.Null(New Radical.RADPRSDAudio(1, 4, 22050, Block).ConvertToPCMWAVAudio())
    End Sub

    <Fact> Public Sub AWrongTagOrShortLengthGivesNothing()
        Dim File As Byte() = Bytes(New Radical.PCMRSDAudio(1, 16, 8000, {}))
        Text.Encoding.ASCII.GetBytes("RSD4XADP").CopyTo(File, 0)
        Assert.Null(Load(File))
        Assert.Null(Radical.RSDAudio.FromStream(New MemoryStream(File), 4))
    End Sub
End Class
