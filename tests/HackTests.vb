Imports DalnoZo.Radical.Simpsons.HitAndRun.ModLauncherSupport

''' <summary>
''' Hacks loaded as a host loads them: Launcher.LoadHacks over a folder of .lmlh files (small PE files made with PEBuilder,
''' their Meta.ini files as DATA resources), and what the loaded hacks change for mods.
''' </summary>
Public Class HackTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance uses its own GUID-named temp folder, removed in Dispose.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "HackTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Launcher As New Launcher()

    Public Sub New()
        Directory.CreateDirectory(Root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Launcher.Dispose()
        Directory.Delete(Root, True)
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' Writes a hack file whose DATA resources are the given name and text pairs ("|" is a line break).
    ''' </summary>
    Private Function WriteHack(ByVal RelativePath As String, ByVal SubsystemVersion As Version, ByVal ParamArray Files As String()) As String
        Dim Data As New Dictionary(Of String, Byte())
        ' Files holds name and text pairs; with an odd count the last name has no text and Files(I
        ' + 1) throws.
        For I As Integer = 0 To Files.Length - 1 Step 2
            Data.Add(Files(I), Text.Encoding.ASCII.GetBytes(Files(I + 1).Replace("|", vbLf)))
        Next
        ' SubsystemVersion goes into the PE header; ReportsBadHacksAndGoesOn shows a hack with
        ' 99.0 is skipped unless IgnoreRequiredSystem is set.
        Dim Builder As New PEBuilder With {.SubsystemVersion = SubsystemVersion}
        ' Every given file becomes a resource of type DATA, named by its path within the hack.
        Builder.Resources = New Dictionary(Of String, Dictionary(Of String, Byte())) From {{"DATA", Data}}
        Return WriteFile(RelativePath, Builder.Build())
    End Function

    Private Function WriteHack(ByVal RelativePath As String, ByVal Meta As String) As String
        ' The plain case: subsystem 4.0 and a single Meta.ini.
        Return WriteHack(RelativePath, New Version(4, 0), "Meta.ini", Meta)
    End Function

    Private Function WriteFile(ByVal RelativePath As String, ByVal Data As Byte()) As String
        Dim FullPath As String = Path.Combine(Root, RelativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(FullPath))
        File.WriteAllBytes(FullPath, Data)
        Return FullPath
    End Function

    Private Function LoadHacks(ByVal Folder As String, Optional ByVal OldMode As Launcher.OldMode = Launcher.OldMode.Error, Optional ByVal DLLsPath As String = Nothing) As List(Of Launcher.ResourceLoadError)
        Dim Errors As New List(Of Launcher.ResourceLoadError)
        ' Every hack name is accepted; LoadHacks returns False only when the callback stops the
        ' walk, as in LoadsSingleAndCombinedHackFiles.
        Assert.True(Launcher.LoadHacks(Path.Combine(Root, Folder), Errors, Function(Name) True, Nothing, OldMode, DLLsPath))
        Return Errors
    End Function

    Private Function LoadMod(ByVal Name As String, ByVal ParamArray Files As String()) As Launcher.Mod
        For I As Integer = 0 To Files.Length - 1 Step 2
            WriteFile(Name & "/" & Files(I), Text.Encoding.ASCII.GetBytes(Files(I + 1).Replace("|", vbLf)))
        Next
        Dim NewMod As New Launcher.Mod(Launcher, Name, Path.Combine(Root, Name), Nothing, False)
        Assert.True(NewMod.Load(False, False, Launcher.ScanFilesMode.All))
        ' Registering the mod lets the launcher compare it with other loaded mods, as
        ' GetModConflicts does.
        Launcher.LoadedMods.Add(Name, NewMod)
        Return NewMod
    End Function
#End Region

    <Fact>
    Public Sub LoadsSingleAndCombinedHackFiles()
        ' HackRequire=1 makes this hack a requirement of every other hack loaded.
        WriteHack("hacks/HackSupport.lmlh", "[Miscellaneous]|InternalName=HackSupport|RequiredLauncher=1.25.2|HackRequire=1")
        ' Pack has a root Meta.ini and two inner hacks; "Text\Meta.ini" written with a backslash
        ' is still read as the folder Text.
        Dim Pack As String = WriteHack("hacks/more/Pack.lmlh", New Version(4, 0), "Meta.ini", "[Miscellaneous]|RequiredLauncher=1.25.2",
                                       "Lights/Meta.ini", "[Miscellaneous]|InternalName=CustomHeadlights|HackRequire=1|[LegacyResource]|InternalName=OldHeadlights", "Text\Meta.ini", "[Miscellaneous]|RequiredLauncher=1.24")
        ' notes.txt is not a hack file, so the callback is never called with it and no error is
        ' reported.
        WriteFile("hacks/notes.txt", {})
        Dim Names As New List(Of String), InnerNames As New List(Of String)
        Dim Errors As New List(Of Launcher.ResourceLoadError)
        Dim Callback = Function(ByVal Name As String) As Boolean
                           Names.Add(Name)
                           Return True
                       End Function
        ' The callback receives each hack file's name without extension, and InnerNames.Add
        ' receives the names of the inner hacks of a combined file.
        Assert.True(Launcher.LoadHacks(Path.Combine(Root, "hacks"), Errors, Callback, AddressOf InnerNames.Add, Launcher.OldMode.Error, Nothing))
        Assert.Empty(Errors)
        Assert.Equal({"HackSupport", "Pack"}, Names)
        Assert.Equal({"Lights", "Text"}, InnerNames)
        ' A combined file adds only its inner hacks to LoadedHacks, never an entry for Pack
        ' itself.
        Assert.Equal({"HackSupport", "Lights", "Text"}, Launcher.LoadedHacks.Keys)
        ' An inner hack is named after its folder, belongs to the whole file and gets the root's RequiredLauncher.
        Dim Lights = Launcher.LoadedHacks("Lights"), TextHack = Launcher.LoadedHacks("Text")
        Assert.True(Lights.Combined AndAlso Not Launcher.LoadedHacks("HackSupport").Combined)
        Assert.Equal(Pack, Lights.Path)
        Assert.Equal("CustomHeadlights", Lights.InternalName)
        Assert.Equal({New Version(1, 25, 2)}, Lights.RequiredLaunchers)
        ' Lights has only the root's RequiredLauncher; Text keeps the root's 1.25.2 first and then
        ' adds its own 1.24.
        Assert.Equal({New Version(1, 25, 2), New Version(1, 24)}, TextHack.RequiredLaunchers)
        ' Every hack but HackSupport requires it.
        Assert.Empty(Launcher.LoadedHacks("HackSupport").RequiredHackNames)
        ' RequiredHacks is filled only after ResolveRequiredHacks, which turns the required names
        ' into loaded hacks.
        Lights.ResolveRequiredHacks()
        Assert.Equal({Launcher.LoadedHacks("HackSupport")}, Lights.RequiredHacks)
        ' A hack with IgnoreLegacyModRequire drops a required name that only Lights' legacy resource has.
        Launcher.LoadHack("Legacy", WriteHack("legacy/Legacy.lmlh", "[Miscellaneous]|RequiredLauncher=1.25.2|RequiredHack=OldHeadlights|IgnoreLegacyModRequire=1"), Errors, Nothing, Launcher.OldMode.Error, Nothing)
        Launcher.LoadedHacks("Legacy").ResolveRequiredHacks()
        Assert.Equal({Launcher.LoadedHacks("HackSupport")}, Launcher.LoadedHacks("Legacy").RequiredHacks)

        ' The callback stops the walk; without HackSupport loaded, resolving an inner hack's requirements throws.
        Using Other As New Launcher()
            ' The callback refuses Pack, so LoadHacks returns False and keeps only what was loaded
            ' before it.
            Assert.False(Other.LoadHacks(Path.Combine(Root, "hacks"), Errors, Function(Name) Name <> "Pack", Nothing, Launcher.OldMode.Error, Nothing))
            Assert.Equal({"HackSupport"}, Other.LoadedHacks.Keys)
        End Using
        Using Other As New Launcher()
            Assert.True(Other.LoadHacks(Path.Combine(Root, "hacks/more"), Errors, Function(Name) True, Nothing, Launcher.OldMode.Error, Nothing))
            ' Loading only the subfolder leaves Lights' requirement of HackSupport unmet, and
            ' resolving throws a plain Exception with this message.
            Assert.Equal("The required hack 'HackSupport' is not loaded.", Assert.Throws(Of Exception)(Sub() Other.LoadedHacks("Lights").ResolveRequiredHacks()).Message)
        End Using
    End Sub

    <Fact>
    Public Sub ReadsHackMetaAndAppliesItToMods()
        ' One hack touching most Meta.ini keys: file and folder rules, a supported extension,
        ' system and DLL requirements, and redirected extensions.
        WriteHack("hacks/CustomFiles.lmlh", "[Miscellaneous]|Title=Files|InternalName=CustomFiles|RequiredLauncher=1.25.2|Version=3.1|SupportsEnglish=1|SupportsDemo=0|ResourceRequire=1|" &
                  "SupportingHack=Other|SupportedFile=A.ini|RequiredFolder=B|AllowedFile=C.ini|SupportedExtension=.ogg|RequiredSystem=1.0|RequiredDLL=x.dll|" &
                  "[ModFileCondition]|Hack=CustomFiles|Name=D.ini|HackRequired=1|FileRequired=0|" &
                  "[ModFolderCondition]|Hack=Other|Name=E|HackRequired=0|FileRequired=1|" &
                  "[RedirectedExtensions]|.ogg=.rsd|.mp3=.rsd")
        Assert.Empty(LoadHacks("hacks"))
        Dim Hack = Launcher.LoadedHacks("CustomFiles")
        Assert.Equal({"Files", "3.1"}, {Hack.Title, Hack.Version})
        Assert.True(Hack.SupportsEnglish AndAlso Not Hack.SupportsDemo AndAlso Hack.CanBeRequired(True, False, False))
        Assert.Equal({"Other"}, Hack.SupportingHacks)
        ' SupportedFile gives a condition with HackRequired True and FileRequired False,
        ' AllowedFile the reverse, and the explicit ModFileCondition follows them.
        Assert.Equal({"A.ini|True|False", "C.ini|False|True", "D.ini|True|False"}, Hack.ModFileConditions.Select(Function(C) C.Name & "|" & C.HackRequired & "|" & C.FileRequired))
        ' RequiredFolder B is recorded under CustomFiles, before the folder condition E from its
        ' own section.
        Assert.Equal({"CustomFiles:B", "Other:E"}, Hack.ModFolderConditions.Select(Function(C) C.Hack & ":" & C.Name))
        Assert.Equal(New Version(1, 0), Hack.RequiredSystem)
        Assert.Equal({"x.dll"}, Hack.RequiredDLLs)
        ' The extension is kept in upper case; "a.ini" matching "A.ini" shows file names are
        ' compared without regard to case.
        Assert.Contains(".OGG", Launcher.SupportedExtensions)
        Assert.True(Launcher.IsModFileIncluded("a.ini", True) AndAlso Launcher.IsModFileIncluded("E", False))
        ' B is only a folder condition, so as a file it is not included.
        Assert.False(Launcher.IsModFileIncluded("B", True))
        Assert.Equal({".rsd"}, Launcher.RedirectedExtensionsBySource(".ogg"))
        ' The target lookup ignores case and lists the sources in the order Meta.ini gives them.
        Assert.Equal({".ogg", ".mp3"}, Launcher.RedirectedExtensionsByTarget(".RSD"))

        ' A file of one mod conflicts with the same file of another under an extension a hack redirects it to.
        Dim A = LoadMod("A", "Meta.ini", "[Miscellaneous]|RequiredHack=CustomFiles", "C.ini", "", "CustomFiles/sound/a.ogg", "")
        Dim B = LoadMod("B", "Meta.ini", "[Miscellaneous]|RequiredHack=CustomFiles", "B/x", "", "CustomFiles/sound/a.rsd", "")
        ' A's a.ogg is redirected to a.rsd, so it conflicts with B's a.rsd; the message names the
        ' redirected path first.
        Assert.Equal({"The file 'sound\a.rsd' (with the file 'sound\a.ogg')."}, Launcher.GetModConflicts(A, B))
        ' A root file or folder that needs the hack, and a required hack none of whose files is there.
        Assert.Equal("'A.ini' exists but 'CustomFiles' is not specified as a required hack.", Assert.Throws(Of Exception)(Function() LoadMod("M0", "Meta.ini", "[Miscellaneous]", "A.ini", "")).Message)
        Assert.Equal("A folder named 'B' exists but 'CustomFiles' is not specified as a required hack.", Assert.Throws(Of Exception)(Function() LoadMod("M1", "Meta.ini", "[Miscellaneous]", "B/x", "")).Message)
        ' M2 requires CustomFiles but has neither C.ini nor folder B, and both names appear in one
        ' message.
        Assert.Equal("'C.ini', 'B' does not exist but 'CustomFiles' is specified as a required hack.", Assert.Throws(Of Exception)(Function() LoadMod("M2", "Meta.ini", "[Miscellaneous]|RequiredHack=CustomFiles", "CustomFiles/a", "")).Message)
    End Sub

    <Fact>
    Public Sub ReportsBadHacksAndGoesOn()
        ' Each file in bad fails in its own way: not a PE, no DATA resource, no Miscellaneous
        ' section, a too-new launcher, a missing DLL, a too-new system, disabled, and one that
        ' loads.
        WriteFile("bad/Text.lmlh", Text.Encoding.ASCII.GetBytes("not a PE"))
        Dim NoData As New PEBuilder()
        NoData.AddSection(".text", &H1000, {0})
        WriteFile("bad/NoData.lmlh", NoData.Build())
        WriteHack("bad/NoMisc.lmlh", "[Other]")
        WriteHack("bad/Old.lmlh", "[Miscellaneous]|RequiredLauncher=1.25.3")
        WriteHack("bad/DLL.lmlh", "[Miscellaneous]|RequiredLauncher=1.25.2|RequiredDLL=missing.dll")
        WriteHack("bad/NewPE.lmlh", New Version(99, 0), "Meta.ini", "[Miscellaneous]|RequiredLauncher=1.25.2")
        WriteHack("bad/NewSystem.lmlh", "[Miscellaneous]|RequiredLauncher=1.25.2|RequiredSystem=99.0")
        WriteHack("bad/Off.lmlh", "[Miscellaneous]|RequiredLauncher=1.25.2|Disabled=1")
        WriteHack("bad/Good.lmlh", "[Miscellaneous]|RequiredLauncher=1.25.2")
        ' Root is given as the DLL folder, and missing.dll is not in it.
        Dim Errors = LoadHacks("bad", Launcher.OldMode.Error, Root)
        ' Errors are sorted before comparing, so the order in which hacks are loaded does not
        ' matter to the test.
        Assert.Equal({"Could not load the hack 'DLL'. Could not find 'missing.dll'.",
                      "Could not load the hack 'NoData'. Could not find 'Meta.ini'.",
                      "Could not load the hack 'NoMisc'. Could not find 'Miscellaneous' section in 'Meta.ini'.",
                      "Could not load the hack 'Old'. This hack requires at least version 1.25.3 of the launcher.",
                      "Could not load the hack 'Text'. The file is not a portable executable."}, Errors.Select(Function(E) E.Error).OrderBy(Function(E) E))
        ' In Error mode no error asks for its file to be deleted, and each names a path under bad.
        Assert.True(Errors.All(Function(E) Not E.Delete AndAlso E.Path.StartsWith(Path.Combine(Root, "bad"))))
        ' A system too old for the hack, by its PE header or its RequiredSystem, skips it silently.
        Assert.Equal({"Good"}, Launcher.LoadedHacks.Keys)

        ' OldMode: the error asks for the file to be deleted, or there is none.
        Dim Old As String = Path.Combine(Root, "bad/Old.lmlh")
        ' With OldMode.Delete the too-new launcher error is flagged for deletion.
        Launcher.LoadHack("Old", Old, Errors, Nothing, Launcher.OldMode.Delete, Nothing)
        Assert.True(Errors.Last().Delete)
        Errors.Clear()
        ' With OldMode.Ignore the too-new hack adds no error at all.
        Launcher.LoadHack("Old", Old, Errors, Nothing, Launcher.OldMode.Ignore, Nothing)
        Assert.Empty(Errors)

        Launcher.IgnoreRequiredSystem = True
        Try
            Launcher.LoadHack("NewPE", Path.Combine(Root, "bad/NewPE.lmlh"), Errors, Nothing, Launcher.OldMode.Error, Nothing)
            Launcher.LoadHack("NewSystem", Path.Combine(Root, "bad/NewSystem.lmlh"), Errors, Nothing, Launcher.OldMode.Error, Nothing)
        Finally
            Launcher.IgnoreRequiredSystem = False
        End Try
        Assert.Equal({"Good", "NewPE", "NewSystem"}, Launcher.LoadedHacks.Keys)
    End Sub

    <Fact>
    Public Sub LoadsTheModThatComesWithAHack()
        ' A combined hack whose Music folder has Mod=1 becomes a hack with a mod of its own.
        Dim Pack As String = WriteHack("hacks/Pack.lmlh", New Version(4, 0), "Meta.ini", "[Miscellaneous]|RequiredLauncher=1.25.2",
                                       "Music/Meta.ini", "[Miscellaneous]|Title=Music|Version=2.0|Mod=1|RequiredHack=CustomText|SupportsDemo=0",
                                       "Music/CustomText/English.ini", "[Miscellaneous]|Title=English")
        Assert.Empty(LoadHacks("hacks"))
        Dim Hack = Launcher.LoadedHacks("Music")
        Dim HackMod As Launcher.Mod = Hack.Mod2
        Assert.Same(Hack, HackMod.Hack)
        ' SupportsDemo is True here even though the Music Meta.ini says SupportsDemo=0.
        Assert.True(HackMod.Combined AndAlso HackMod.IsMod AndAlso HackMod.SupportsDemo)
        Assert.Equal({"Music", "2.0", Pack}, {HackMod.Title, HackMod.Version, HackMod.Path})
        ' The mod's size is the length of the whole hack file.
        Assert.Equal(New FileInfo(Pack).Length, HackMod.Size)
        ' Its files are the hack's folder; the file has no icon group, so it has no icons.
        Assert.Equal({"English"}, DirectCast(HackMod.Settings("Language"), Launcher.Mod.LanguageSetting).Options)
        Assert.Empty(HackMod.Icons)
    End Sub

    <Fact>
    Public Sub TakesTheIconsOfAHackModFromItsFile()
        ' An icon group (RT_GROUP_ICON 14) of a red 16 and a blue 32 image (RT_ICON 3, IDs 1 and 2).
        Dim Images As New Dictionary(Of String, Byte()) From {{"#1", IconImage(16, Color.Red)}, {"#2", IconImage(32, Color.Blue)}}
        Dim Group As New MemoryStream(), W As New BinaryWriter(Group)
        ' Icon group header: reserved 0, type 1, then the entry count 2.
        W.Write(0US) : W.Write(1US) : W.Write(2US)
        For Each Image In Images
            ' Width and height come from byte 4 of the image, the low byte of the Size IconImage
            ' writes after the 40, so 16 or 32; then colours 0, reserved 0, planes 1, 32 bits,
            ' byte length and the ID parsed from "#1" or "#2".
            W.Write(New Byte() {Image.Value(4), Image.Value(4), 0, 0}) : W.Write(1US) : W.Write(32US) : W.Write(Image.Value.Length) : W.Write(UShort.Parse(Image.Key.Substring(1)))
        Next
        Dim Builder As New PEBuilder With {.Resources = New Dictionary(Of String, Dictionary(Of String, Byte())) From {
            {"DATA", New Dictionary(Of String, Byte()) From {{"Meta.ini", Text.Encoding.ASCII.GetBytes("[Miscellaneous]" & vbLf & "RequiredLauncher=1.25.2" & vbLf & "Mod=1")}}},
            {"#3", Images}, {"#14", New Dictionary(Of String, Byte()) From {{"#1", Group.ToArray()}}}}}
        WriteFile("hacks/Icons.lmlh", Builder.Build())
        Assert.Empty(LoadHacks("hacks"))
        Dim Icons = Launcher.LoadedHacks("Icons").Mod2.Icons
        Assert.Equal({16, 32}, Icons.Keys.OrderBy(Function(K) K))
        ' A pixel from the middle of each image shows the red image went to 16 and the blue one to
        ' 32.
        Assert.Equal({16, Color.Red.ToArgb()}, {Icons(16).Image.Width, DirectCast(Icons(16).Image, Bitmap).GetPixel(8, 8).ToArgb()})
        Assert.Equal({32, Color.Blue.ToArgb()}, {Icons(32).Image.Width, DirectCast(Icons(32).Image, Bitmap).GetPixel(16, 16).ToArgb()})
    End Sub

    ''' <summary>
    ''' An RT_ICON image of one colour: a 32-bit bitmap, its height doubled for the AND mask, which is clear.
    ''' </summary>
    Private Shared Function IconImage(ByVal Size As Integer, ByVal Colour As Color) As Byte()
        Dim MS As New MemoryStream(), W As New BinaryWriter(MS)
        ' A 40-byte bitmap header: 4 + 4 + 4 + 2 + 2, then 24 zero bytes for the remaining fields.
        W.Write(40) : W.Write(Size) : W.Write(Size * 2) : W.Write(1US) : W.Write(32US) : W.Write(New Byte(23) {})
        ' One 32-bit pixel of the given colour for each of the Size × Size pixels.
        For I As Integer = 1 To Size * Size
            W.Write(Colour.ToArgb())
        Next
        ' The AND mask has one bit per pixel with rows padded to 4 bytes, so a 16 or 32 wide image
        ' needs 4 bytes a row, Size × 4 in all; zeros keep every pixel visible.
        W.Write(New Byte(Size * 4 - 1) {})
        Return MS.ToArray()
    End Function
End Class
