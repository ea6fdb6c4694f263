Imports HitAndRun = DalnoZo.Radical.Simpsons.HitAndRun

Public Class HitAndRunUtilTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own uniquely named temp
    ''' folder, and Dispose deletes it together with every image MakeGame wrote there.
    ''' </summary>
    Private ReadOnly Folder As String = Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "HitAndRunUtilTests" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    ' A small i386 image with the two probe words DetectVersion reads, at RVAs &H195BFF and &H9520.
    Private Function MakeGame(ByVal Probe As UInteger, ByVal Probe2 As UInteger, Optional ByVal Dll As Boolean = False) As String
        Dim Builder As New PEBuilder()
        ' &H2102 sets the PE DLL characteristic (&H2000) along with the executable-image and
        ' 32-bit flags, so the image is a DLL rather than a program.
        If Dll Then Builder.Characteristics = &H2102
        ' Text holds &H104 bytes, so the four probe bytes at offset &HFF fit: with .text at RVA
        ' &H195B00, Probe lands at &H195BFF, and Probe2 at &H20 into .data lands at &H9500 + &H20
        ' = &H9520.
        Dim Text(&H103) As Byte, Data(&H23) As Byte
        BitConverter.GetBytes(Probe).CopyTo(Text, &HFF)
        BitConverter.GetBytes(Probe2).CopyTo(Data, &H20)
        Builder.AddSection(".data", &H9500, Data)
        Builder.AddSection(".text", &H195B00, Text)
        ' Both probe words and the DLL flag are part of the file name, so the images built in one
        ' test never overwrite each other.
        Dim Path As String = IO.Path.Combine(Folder, String.Format("Game{0:X8}{1:X8}{2}.exe", Probe, Probe2, Dll))
        File.WriteAllBytes(Path, Builder.Build())
        Return Path
    End Function

    <Fact> Public Sub DetectVersionReadsTheEdition()
        Dim SubVersion As HitAndRun.GameSubVersionFrenchOrGerman = HitAndRun.GameSubVersionFrenchOrGerman.Unknown
        Assert.Equal(HitAndRun.GameVersion.English, HitAndRun.DetectVersion(MakeGame(&H4B89F00CUI, 0), SubVersion))
        Assert.Equal(HitAndRun.GameVersion.Unknown, HitAndRun.DetectVersion(MakeGame(&H12345678UI, 0), SubVersion))
        ' The second probe word picks the sub-edition, which is written back into SubVersion.
        Assert.Equal(HitAndRun.GameVersion.International, HitAndRun.DetectVersion(MakeGame(&HC980F363UI, &HF7E4C528UI), SubVersion))
        Assert.Equal(HitAndRun.GameSubVersionFrenchOrGerman.German, SubVersion)
        Dim International As HitAndRun.GameSubVersionInternational = HitAndRun.GameSubVersionInternational.Unknown
        ' The overload taking a GameSubVersionInternational and a Boolean reads the same two words
        ' and reports Final for this second probe.
        Assert.Equal(HitAndRun.GameVersion.International, HitAndRun.DetectVersion(MakeGame(&HC980F363UI, &HF982CC98UI), International, True))
        Assert.Equal(HitAndRun.GameSubVersionInternational.Final, International)
        Dim Dll As String = MakeGame(&H4B89F00CUI, 0, True)
        Assert.Equal("The file is a DLL.", Assert.Throws(Of Exception)(Function() HitAndRun.DetectVersion(Dll, SubVersion)).Message)
        ' For a DLL, the Boolean decides the outcome: with True the call throws, with False it
        ' returns Unknown.
        Assert.Throws(Of Exception)(Function() HitAndRun.DetectVersion(Dll, International, True))
        Assert.Equal(HitAndRun.GameVersion.Unknown, HitAndRun.DetectVersion(Dll, International, False))
        Assert.Equal("English version", HitAndRun.GetVersionName(HitAndRun.GameVersion.English))
    End Sub

    <Fact> Public Sub FormatsLevelsAndChecksGamePaths()
        ' The level index is zero-based; True gives the capitalised form, and index 8 maps to the
        ' first bonus game level.
        Assert.Equal("Level 4", HitAndRun.FormatLevel(3, True))
        Assert.Equal("bonus game level 1", HitAndRun.FormatLevel(8, False))
        ' An existing file is accepted, while a path under a folder that does not exist is
        ' rejected.
        Assert.True(HitAndRun.IsValidGamePath(GetType(HitAndRunUtilTests).Assembly.Location))
        Assert.False(HitAndRun.IsValidGamePath(IO.Path.Combine(IO.Path.GetTempPath(), "missing", "Simpsons.exe")))
    End Sub

    <Fact> Public Sub SimpsonsINILoadsAndSaves()
        ' Sections are headed with '#', a value keeps any later '=' ("B=x=y" gives "x=y"), and the
        ' blank line has to survive the round trip.
        Dim Text As String = "#Cars" & vbLf & "A=1" & vbLf & "B=x=y" & vbLf & vbLf & "#Other" & vbLf & "C=2" & vbLf
        Dim INI As New INIFile()
        HitAndRun.LoadSimpsonsINI(INI, New StreamReader(New MemoryStream(System.Text.Encoding.ASCII.GetBytes(Text))))
        ' Section lookup ignores case: "cars" finds the section written as "#Cars".
        Assert.Equal("x=y", INI.GetSection("cars", False, False).GetProperty("B", False, False).Value)
        Dim Stream As New MemoryStream(), Writer As New StreamWriter(Stream)
        HitAndRun.SaveSimpsonsINI(INI, Writer)
        Writer.Flush()
        ' Carriage returns are stripped so the writer's line endings compare equal to the LF-only
        ' input.
        Assert.Equal(Text, System.Text.Encoding.ASCII.GetString(Stream.ToArray()).Replace(vbCr, ""))
    End Sub
End Class
