Imports DalnoZo.Radical
Imports DalnoZo.Radical.Simpsons.HitAndRun.ModLauncherSupport
Imports ModUtil = DalnoZo.Radical.Simpsons.HitAndRun.ModLauncherSupport.Util

''' <summary>
''' Mods compiled into .lmlm archives as a host does it (load the folder, then Compile), and the archives loaded back as
''' compiled mods, plain and encrypted.
''' </summary>
Public Class CompileTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own GUID-named temp folder, so tests do not share files; Dispose
    ''' deletes it with everything compiled into it.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "CompileTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Launcher As New Launcher()

    Public Sub New()
        Directory.CreateDirectory(Root)
        Launcher.IsModEnabledCallback = Function(M) True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The encryption theory sets this flag, so it is put back before the launcher is disposed.
        Launcher.DummyEncryption = False
        Launcher.Dispose()
        Directory.Delete(Root, True)
    End Sub

#Region "Helpers"
    Private Sub WriteFile(ByVal RelativePath As String, ByVal Text As String)
        Dim FullPath As String = Path.Combine(Root, RelativePath)
        Directory.CreateDirectory(Path.GetDirectoryName(FullPath))
        ' In the test texts "|" stands for a line feed, so whole INI files fit on one line.
        File.WriteAllText(FullPath, Text.Replace("|", vbLf))
    End Sub

    ''' <summary>
    ''' The CustomFiles hack, loaded as the host does from a combined hack file's tree; it claims the CustomFiles folder.
    ''' </summary>
    Private Sub LoadCustomFilesHack()
        WriteFile("hacks/Meta.ini", "[Miscellaneous]|RequiredLauncher=1.25.2")
        WriteFile("hacks/CustomFiles/Meta.ini", "[Miscellaneous]|InternalName=CustomFiles|ResourceRequire=1|SupportedFolder=CustomFiles")
        Dim Errors As New List(Of Launcher.ResourceLoadError)
        Using FileSystem As New DalnoZo.FileSystem
            ' The hacks folder is mounted as the root of a file system, so LoadHacks reads it as a
            ' combined hack's tree: the root Meta.ini gives RequiredLauncher and
            ' CustomFiles/Meta.ini becomes the CustomFiles hack.
            FileSystem.MountPhysicalDirectory("", True, FileAttributes.Directory, False, Path.Combine(Root, "hacks"), False)
            Launcher.LoadHacks("hacks", Path.Combine(Root, "hacks"), Errors, Nothing, Launcher.OldMode.Error, FileSystem, Nothing, Nothing)
        End Using
        Assert.Empty(Errors)
    End Sub

    Private Function LoadMod(ByVal Name As String, ByVal ModPath As String, ByVal Compiled As Boolean) As Launcher.Mod
        Dim Result As New Launcher.Mod(Launcher, Name, Path.Combine(Root, ModPath), Nothing, Compiled)
        ' A load that returns False fails the test here, before anything else is checked.
        Assert.True(Result.Load(False, False, Launcher.ScanFilesMode.Compiled))
        Return Result
    End Function

    Private Shared Function OpenArchive(ByVal FilePath As String) As LSPArchive
        Dim Archive As New LSPArchive
        ' The whole file is read into memory, so the archive does not keep the file open and
        ' Dispose can delete the folder.
        Dim Data As New Releasable(Of Stream)(New MemoryStream(File.ReadAllBytes(FilePath)))
        Archive.Load(Data)
        Data.Release()
        Return Archive
    End Function

    Private Shared Function Names(ByVal Archive As LSPArchive) As String()
        ' Names are sorted ordinally, so uppercase comes before lowercase: "Meta.ini" sorts before
        ' "art.p3d", and ".hidden" comes first of all.
        Return Archive.Root.Entries.Select(Function(E) E.Name).OrderBy(Function(N) N, StringComparer.Ordinal).ToArray()
    End Function

    Private Shared Function Read(ByVal Archive As LSPArchive, ByVal Name As String) As Byte()
        Return LSPArchiveTests.ReadAll(DirectCast(LSPUT.FindEntry(Archive.Root, Name, False, True, False), LSPArchive.FileLSPEntry).Open())
    End Function

    Private Shared Function ReadText(ByVal Archive As LSPArchive, ByVal Name As String) As String
        ' A UTF-8 byte order mark is dropped, and both CRLF and LF become "|", so archive text can
        ' be compared in the notation WriteFile uses.
        Return Text.Encoding.UTF8.GetString(Read(Archive, Name)).TrimStart(ChrW(&HFEFF)).Replace(vbCrLf, "|").Replace(vbLf, "|")
    End Function

    ''' <summary>
    ''' A P3D file with history chunks at the top and inside another chunk.
    ''' </summary>
    Private Sub WriteP3D(ByVal RelativePath As String)
        Dim File As New P3D.Pure3DFileChunk(Nothing)
        Dim Inner As New P3D.DataChunk(File, CType(&H7777777UI, P3D.Chunk.Identifier), {1, 2, 3})
        Inner.Children.Add(New P3D.HistoryChunk(Inner) With {.History = {"made by hand"}, ._Identifier = P3D.Chunk.Identifier.History})
        ' History chunks sit both at the top and inside the data chunk, so CountHistory can show
        ' that MinifyArt removes them at every depth.
        File.Children.Add(New P3D.HistoryChunk(File) With {.History = {"a", "b"}, ._Identifier = P3D.Chunk.Identifier.History})
        File.Children.Add(Inner)
        Using Output As New FileStream(Path.Combine(Root, RelativePath), FileMode.Create)
            File.Write(Output)
        End Using
    End Sub

    Private Shared Function CountHistory(ByVal Chunk As P3D.Chunk) As Integer
        ' Counts history chunks at every depth under Chunk by recursion; Chunk itself is not
        ' counted.
        Return Chunk.Children.Sum(Function(C) If(C._Identifier = P3D.Chunk.Identifier.History, 1, 0) + CountHistory(C))
    End Function
#End Region

    <Fact>
    Public Sub CompilesModFolderAndLoadsArchive()
        LoadCustomFilesHack()
        ' OutputPath "%CompileTestsOut%.lmlm" expands with this variable, so the archive is
        ' written as A/Out.lmlm, inside the mod folder.
        Environment.SetEnvironmentVariable("CompileTestsOut", "Out")
        ' The compiled Meta.ini checked further down keeps only Title, RequiredHack and the
        ' Setting section, so Main, Disabled, the Compile section and the empty section are left
        ' out.
        WriteFile("A/Meta.ini", "[Miscellaneous]|Title=Mod A|RequiredHack=CustomFiles|Main=0|Disabled=0|[Setting]|Type=TickBox|Name=Tick|Default=1|" &
                                "[Compile]|OutputPath=%CompileTestsOut%.lmlm|ExcludedFileName=*.lua|IncludedFileName=keep.lua|ExcludedFolderName=work|[Empty]")
        WriteFile("A/CustomFiles/art/a.p3d", "P3DZ compressed")
        WriteFile("A/CustomFiles/art/a.lua", "")
        WriteFile("A/CustomFiles/art/keep.lua", "")
        WriteFile("A/CustomFiles/art/readme.txt", "")
        WriteFile("A/CustomFiles/work/w.p3d", "")
        WriteFile("A/notes.txt", "")
        Using Image As New Bitmap(32, 32)
            Directory.CreateDirectory(Path.Combine(Root, "A/Icons"))
            ' Only a 32-pixel image is written, yet both the folder mod and the compiled one list
            ' icon sizes 16, 24 and 32.
            Image.Save(Path.Combine(Root, "A/Icons/32.png"), Imaging.ImageFormat.Png)
        End Using
        Dim Folder = LoadMod("A", "A", False)
        ' The name callback accepts every entry and the save callback lets the save go on;
        ' CallbacksCancelCompile shows that False from either one stops the compile.
        Assert.True(Folder.Compile(Folder.MainCompileSection, Function(P, N) True, Function() True))

        Using Archive = OpenArchive(Path.Combine(Root, "A/Out.lmlm"))
            ' Only these three entries are at the archive root; notes.txt from the mod root is not
            ' among them.
            Assert.Equal({"CustomFiles", "Icons", "Meta.ini"}, Names(Archive))
            Assert.Equal("[Miscellaneous]|Title=Mod A|RequiredHack=CustomFiles|[Setting]|Type=TickBox|Name=Tick|Default=1|", ReadText(Archive, "Meta.ini"))
        End Using
        Dim Compiled = LoadMod("A", "A/Out.lmlm", True)
        Assert.Equal("Mod A", Compiled.Title)
        Assert.Equal({"Tick"}, Compiled.Settings.Keys)
        ' CustomFiles paths are relative to that folder and use backslashes; a.lua and the work
        ' folder are dropped by the rules, and readme.txt is not listed either.
        Assert.Equal({"art\a.p3d", "art\keep.lua"}, Compiled.CustomFiles)
        Assert.Equal(Folder.CustomFiles, Compiled.CustomFiles)
        Assert.Equal({16, 24, 32}, Compiled.Icons.Keys)
        Assert.Equal(Folder.Icons.Keys, Compiled.Icons.Keys)
        Assert.False(Compiled.Encryption)

        Dim HasOutputPath As Boolean
        ' For the folder mod the out argument reports that its Compile section has an OutputPath;
        ' a mod loaded from an archive is not compilable.
        Assert.True(ModUtil.IsModCompilable(Folder, HasOutputPath) AndAlso HasOutputPath)
        Assert.False(ModUtil.IsModCompilable(Compiled, HasOutputPath))
        WriteFile("NoOutput/Meta.ini", "[Miscellaneous]")
        ' One mod whose Meta.ini has no Compile section makes the whole set not compilable.
        Assert.False(ModUtil.AreModsCompilable({Folder, LoadMod("NoOutput", "NoOutput", False)}, HasOutputPath))
        Assert.False(ModUtil.IsModDecompilable(Compiled))
        Assert.False(ModUtil.AreModsDecompilable({Folder}))
    End Sub

    <Fact>
    Public Sub AppliesCompileRules()
        WriteFile("B/Meta.ini", "[Miscellaneous]|Title=B|[Compile]|Decompilable=1|ExcludedFileName=*.bak|ExcludedFolderName=work|IncludeHidden=0|MinifyArt=1|MinifyPNGs=1|MinifyXMLs=1")
        WriteFile("B/readme.txt", "")
        WriteFile("B/old.bak", "")
        WriteFile("B/work/x.txt", "")
        WriteFile("B/.hidden", "")
        ' An empty folder: the first compile keeps it as the entry "empty", and it is gone once
        ' IncludeEmptyFolders is set to False.
        Directory.CreateDirectory(Path.Combine(Root, "B/empty"))
        WriteFile("B/data.xml", "<a>|  <!-- note --><b/>|</a>")
        WriteP3D("B/art.p3d")
        WriteFile("B/packed.p3d", "P3DZ compressed")
        Using Image As New Bitmap(4, 4)
            ' pic.png holds BMP data; with MinifyPNGs the archive copy starts with the first four
            ' bytes of the PNG signature, as checked below.
            Image.Save(Path.Combine(Root, "B/pic.png"), Imaging.ImageFormat.Bmp)
        End Using
        Dim B = LoadMod("B", "B", False)
        Dim Section = B.MainCompileSection
        Using Archive As New LSPArchive
            ' This overload fills an in-memory archive, with no output file and no save callback.
            Assert.True(B.Compile(Archive, Nothing, Section, Function(P, N) True))
            ' old.bak, the work folder and .hidden are left out by the Compile section's rules.
            Assert.Equal({"Meta.ini", "art.p3d", "data.xml", "empty", "packed.p3d", "pic.png", "readme.txt"}, Names(Archive))
            Assert.True(LSPUT.FindEntry(Archive.Root, "readme.txt", False, True, False).ModifiedDate.HasValue)
            ' Minifying the XML drops the whitespace between elements and the comment, and <b/>
            ' comes back as <b />.
            Assert.Equal("<a><b /></a>", ReadText(Archive, "data.xml"))
            Dim Art As P3D.Chunk = P3D.LoadFile(New MemoryStream(Read(Archive, "art.p3d")))
            ' Both history chunks are gone while the data chunk stays as the only child.
            Assert.Equal(0, CountHistory(Art))
            Assert.Equal(&H7777777UI, CUInt(Art.Children.Single()._Identifier))
            ' packed.p3d, which starts with "P3DZ", is stored unchanged by MinifyArt.
            Assert.Equal("P3DZ compressed", ReadText(Archive, "packed.p3d"))
            Assert.Equal({&H89, &H50, &H4E, &H47}, Read(Archive, "pic.png").Take(4).Select(Function(X) CInt(X)))
            ' Without RewriteMetaINI the archive's Meta.ini is the mod's own file, Compile section
            ' included.
            Assert.Equal(File.ReadAllText(Path.Combine(Root, "B/Meta.ini")).Replace(vbLf, "|"), ReadText(Archive, "Meta.ini"))
        End Using
        ' The second compile turns each of these options the other way: .hidden is now included,
        ' dates are dropped, the empty folder is left out, art is copied as is and Meta.ini is
        ' rewritten.
        Section.IncludeHidden = True
        Section.IncludeModifiedDates = False
        Section.IncludeEmptyFolders = False
        Section.MinifyArt = False
        Section.RewriteMetaINI = True
        Assert.True(B.Compile(Path.Combine(Root, "B.lmlm"), Section, Function(P, N) True, Function() True))
        Using Archive = OpenArchive(Path.Combine(Root, "B.lmlm"))
            Assert.Equal({".hidden", "Meta.ini", "art.p3d", "data.xml", "packed.p3d", "pic.png", "readme.txt"}, Names(Archive))
            Assert.False(LSPUT.FindEntry(Archive.Root, "readme.txt", False, True, False).ModifiedDate.HasValue)
            Assert.Equal(File.ReadAllBytes(Path.Combine(Root, "B/art.p3d")), Read(Archive, "art.p3d"))
            ' A decompilable mod keeps its first Compile section with only the Decompilable key.
            Assert.Equal("[Miscellaneous]|Title=B|[Compile]|Decompilable=1|", ReadText(Archive, "Meta.ini"))
        End Using
        Dim Compiled = LoadMod("B", "B.lmlm", True)
        Assert.True(ModUtil.IsModDecompilable(Compiled) AndAlso ModUtil.AreModsDecompilable({Compiled}))
    End Sub

    <Fact>
    Public Sub CallbacksCancelCompile()
        WriteFile("C/Meta.ini", "[Miscellaneous]|[Compile]|OutputPath=C.lmlm|NonencryptedFileName=Meta.ini")
        Dim C = LoadMod("C", "C", False)
        Dim Output As String = Path.Combine(Root, "C/C.lmlm")
        ' The name callback refuses Meta.ini, which is enough to make the compile return False.
        Assert.False(C.Compile(Output, C.MainCompileSection, Function(P, N) N <> "Meta.ini", Function() True))
        ' Here every name is accepted but the save callback answers False, which also makes the
        ' compile return False.
        Assert.False(C.Compile(Output, C.MainCompileSection, Function(P, N) True, Function() False))
        ' With encryption the save callback runs again once the entries are in the first data layer.
        Launcher.ForceEncryption = True
        Dim Calls As Integer = 0
        ' The first save call returns True (1 < 2) and the second False (2 < 2 fails), so the
        ' compile stops after the data layer is filled.
        Assert.False(C.Compile(Output, C.MainCompileSection, Function(P, N) True, Function()
                                                                                       Calls += 1
                                                                                       Return Calls < 2
                                                                                   End Function))
        ' After the three cancelled compiles no output file is left at the path they all used.
        Assert.False(File.Exists(Output))
    End Sub

    <Theory>
    <InlineData(True, False)>
    <InlineData(False, True)>
    Public Sub CompilesAndLoadsEncryptedMod(ByVal Dummy As Boolean, ByVal Force As Boolean)
        ' The theory runs twice: once with the dummy cipher and Encryption=1 in Meta.ini, once
        ' with encryption forced and no Encryption key.
        LoadCustomFilesHack()
        Launcher.DummyEncryption = Dummy
        Launcher.ForceEncryption = Force
        ' RequiredLauncher=1.8 comes out as 1.22.2 in the compiled Meta.ini, and EncryptionSupport
        ' is added as a required hack.
        WriteFile("E/Meta.ini", "[Miscellaneous]|Title=Mod E|RequiredHack=CustomFiles|RequiredLauncher=1.8|[Compile]|OutputPath=E.lmlm" & If(Force, "", "|Encryption=1"))
        WriteFile("E/CustomFiles/a.p3d", "P3DZ compressed")
        WriteFile("E/CustomFiles/b.spt", "script")
        Dim Folder = LoadMod("E", "E", False)
        Assert.True(Folder.Compile(Folder.MainCompileSection, Function(P, N) True, Function() True))

        Using Archive = OpenArchive(Path.Combine(Root, "E/E.lmlm"))
            ' The mod's files go into the layers Data1 and Data2; Meta.ini stays readable beside
            ' them.
            Assert.Equal({"Data1", "Data2", "Meta.ini"}, Names(Archive))
            Assert.Equal("[Miscellaneous]|Title=Mod E|RequiredHack=CustomFiles|RequiredHack=EncryptionSupport|RequiredLauncher=1.22.2|", ReadText(Archive, "Meta.ini"))
            ' Only the cipher hides the layers' own archive headers.
            Assert.Equal(Dummy, ReadText(Archive, "Data1").StartsWith("LSPA"))
            Assert.Equal(Dummy, ReadText(Archive, "Data2").StartsWith("LSPA"))
        End Using
        Dim Compiled = LoadMod("E", "E/E.lmlm", True)
        Assert.Equal("Mod E", Compiled.Title)
        Assert.True(Compiled.Encryption)
        ' The loaded mod mounts its files through a single EncryptedModData step.
        Assert.Equal("EncryptedModData|End|", Launcher.Mod.MountStepsToString(Compiled.MountSteps))
        ' EncryptionSupport, though written into the compiled Meta.ini, is not among the required
        ' hack names reported.
        Assert.Equal({"CustomFiles"}, Compiled.RequiredHackNames)
        ' The custom files are still found inside the encrypted layers, named relative to
        ' CustomFiles.
        Assert.Equal({"a.p3d", "b.spt"}, Compiled.CustomFiles)
        Assert.False(ModUtil.IsModDecompilable(Compiled))
    End Sub
End Class
