Imports DalnoZo.Radical.Simpsons.HitAndRun.ModLauncherSupport

''' <summary>
''' 001's Util (information text, user agent, authors), the mod icon cache and PROPVARIANT, over mods and hacks loaded
''' from Meta.ini files written here; the Windows calls go to the stand-in stubs/winapi.
''' </summary>
Public Class UtilTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temporary folder, which Dispose deletes recursively.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "UtilTests" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The callback reports every mod as enabled.
    ''' </summary>
    Private ReadOnly Launcher As New Launcher() With {.IsModEnabledCallback = Function(M) True}

    Public Sub New()
        Directory.CreateDirectory(Root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Launcher.Dispose()
        ' Resetting the icon cache folder returns ModIconFiles to its starting state, where Get
        ' gives Nothing.
        ModIconFiles.Init(Nothing)
        Directory.Delete(Root, True)
    End Sub

#Region "Helpers"
    Private Sub WriteMeta(ByVal Name As String, ByVal Meta As String)
        Directory.CreateDirectory(Path.Combine(Root, Name))
        ' In test text, "|" stands for a line break so that a whole Meta.ini fits in one string.
        File.WriteAllText(Path.Combine(Root, Name, "Meta.ini"), Meta.Replace("|", vbLf))
    End Sub

    Private Function LoadMod(ByVal Name As String, ByVal Meta As String) As Launcher.Mod
        WriteMeta(Name, Meta)
        Dim NewMod As New Launcher.Mod(Launcher, Name, Path.Combine(Root, Name), Nothing, False)
        ' Loading must succeed. Adding the mod to LoadedMods lets GetInformation resolve
        ' RequiredMod names against it.
        Assert.True(NewMod.Load(False, False, Launcher.ScanFilesMode.All))
        Launcher.LoadedMods.Add(Name, NewMod)
        Return NewMod
    End Function

    ''' <summary>
    ''' Loads a hack from the Meta.ini in the folder Name.
    ''' </summary>
    Private Function LoadHack(ByVal Name As String, ByVal Meta As String) As Launcher.Hack
        ' Every hack gets the RequiredLauncher line first, with the same 1.25.2 the user agent
        ' reports.
        WriteMeta(Name, "[Miscellaneous]|RequiredLauncher=1.25.2|" & Meta)
        Dim Errors As New List(Of Launcher.ResourceLoadError)
        Using FileSystem As New DalnoZo.FileSystem
            ' The hack's folder is mounted as the root of the virtual file system, so LoadHack
            ' finds the file simply as "Meta.ini".
            FileSystem.MountPhysicalDirectory("", True, FileAttributes.Directory, False, Path.Combine(Root, Name), False)
            Launcher.LoadHack(Name, Path.Combine(Root, Name), Errors, Launcher.OldMode.Error, FileSystem, Nothing, "Meta.ini", False, Nothing)
        End Using
        ' Any load error fails the test.
        Assert.Empty(Errors)
        Return Launcher.LoadedHacks(Name)
    End Function
#End Region

    <Fact>
    Public Sub GetsInformation()
        Dim H = LoadHack("H", "Title=Hack H|InternalName=H|ResourceRequire=1|Author=Dee|Description=Fixes {things}")
        LoadMod("Z", "[Miscellaneous]|Title=Mod Z|InternalName=Shared")
        ' Both mods share the internal name "Shared", so the requirement lists them together as
        ' "Mod Z/Mod W". The unresolved name "Missing" is listed as written.
        LoadMod("W", "[Miscellaneous]|Title=Mod W|InternalName=Shared")
        ' The second [Author] section has Credits=1 and appears nowhere in the expected text. The
        ' first is shown under its group with its notes in parentheses.
        Dim A = LoadMod("A", "[Miscellaneous]|Title=Mod A|Description=One|Author=Ann|Category=Cars|RequiredHack=H|RequiredMod=Shared|RequiredMod=Missing|" &
                             "[Author]|Name=Bob|Notes=art|Group=Team|[Author]|Name=Cy|Credits=1")
        A.Descriptions.Add(New Launcher.Resource.Description("Usage", "Run it"))
        Assert.Equal(String.Join(vbCrLf, "Description:", "One", "", "Usage:", "Run it", "", "Author:", "Ann", "", "Team:", "Bob (art)", "", "Categories:", "Cars", "",
                                 "Required Hacks:", "Hack H", "", "Required Mods:", "Mod Z/Mod W", "Missing"), Util.GetInformation({A}, Launcher, False, False, False, False))

        ' Several mods give their count; an author in both is listed once, with the spelling of the later copy.
        Dim B = LoadMod("B", "[Miscellaneous]|Title=Mod B|Author=ANN|Author=Alex Sample|Category=cars|Category=Boats")
        ' B is made one day newer, so its spelling "ANN" wins when the matching authors are
        ' merged.
        B.DateModified = A.DateModified.Value.AddDays(1)
        ' With two mods the header gives the count. "cars" merges into the earlier "Cars"
        ' regardless of case, and the author header becomes plural.
        Assert.Equal(String.Join(vbCrLf, "Mods:", "2", "", "Authors:", "ANN", "Alex Sample", "", "Team:", "Bob (art)", "", "Categories:", "Cars", "Boats"),
                     Util.GetInformation({A, B}, Launcher, False, False, True, False))
        ' With the settings the categories and one author are left out.
        Assert.Equal(String.Join(vbCrLf, "Mods:", "2", "", "Author:", "ANN", "", "Team:", "Bob (art)"), Util.GetInformation({A, B}, Launcher, False, False, True, True))

        ' Hacks list no authors; RTF escapes the text and makes headers bold.
        Assert.Equal(RTFUtil.Start & "\b Description:\b0 \par Fixes \{things\}\par \par \b Required Hacks:\b0 \par None" & RTFUtil.End, Util.GetInformation({H}, Launcher, True, True, False, False))
        ' A mod with an empty [Miscellaneous] section yields only the fallback sentence.
        Assert.Equal("No information provided.", Util.GetInformation({LoadMod("E", "[Miscellaneous]")}, Launcher, False, False, True, False))

        ' Each conflict is shown as the mod title, then its lines, with a blank line between mods.
        Assert.Equal(String.Join(vbCrLf, "Mod A:", "x", "", "Mod B:", "y"), Util.FormatConflicts({New Launcher.ConflictingMod(A, {"x"}), New Launcher.ConflictingMod(B, {"y"})}))
    End Sub

    <Fact>
    Public Sub CombinesAuthors()
        Dim Day As New Date(2020, 1, 1)
        Dim Author As New Util.Author(Nothing, "Ann", "Ann", "a.example", "Code", Day, False)
        ' A copy that is not later keeps the title and website; notes that differ only in case stay.
        Author.Combine(New Launcher.Author(Nothing, "Ann", "ANN", "b.example", "code", False), Day)
        Author.Combine(New Launcher.Author(Nothing, "Ann", "ANN", "b.example", "code", False), Nothing)
        Assert.Equal({"Ann", "a.example", "Code"}, {Author.Title, Author.Website, Author.Notes})
        ' A later copy replaces the title and website, clears notes that differ, and moves
        ' DateModified forward.
        Author.Combine(New Launcher.Author(Nothing, "Ann", "ANN", "b.example", "art", False), Day.AddDays(1))
        Assert.Equal({"ANN", "b.example", Nothing}, {Author.Title, Author.Website, Author.Notes})
        Assert.Equal(Day.AddDays(1), Author.DateModified.Value)
    End Sub

    <Fact>
    Public Sub GetsUserAgent()
        Dim OS As Version = Environment.OSVersion.Version
        ' The "; Win64; x64" part appears only on an x64 operating system.
        Dim Architecture As String = If(Runtime.InteropServices.RuntimeInformation.OSArchitecture = Runtime.InteropServices.Architecture.X64, "; Win64; x64", "")
        Assert.EndsWith("/1.25.2 (Windows NT " & OS.Major & "." & OS.Minor & Architecture & ") (NotPublicTesting)", Util.GetUserAgent())
        Try
            Launcher.Testing = True
            Assert.EndsWith(") (NotPublicTesting) (Testing)", Util.GetUserAgent())
            ' An override replaces the whole user agent, including the Testing suffix.
            Util.OverrideUserAgent = "Agent/1"
            Assert.Equal("Agent/1", Util.GetUserAgent())
        Finally
            ' Testing and OverrideUserAgent are shared state, so both are reset even if an
            ' assertion fails.
            Launcher.Testing = False
            Util.OverrideUserAgent = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub CachesModIcons()
        Dim M = LoadMod("M", "[Miscellaneous]")
        For Each Size As Integer In {16, 256}
            M.Icons.Add(Size, New Launcher.Mod.ModIcon(Size, New Bitmap(Size, Size), Nothing))
        Next
        ' Until Init sets a folder, Get writes nothing and returns Nothing.
        Assert.Null(ModIconFiles.Get(M))

        ModIconFiles.Init(Root)
        Dim IconPath As String = ModIconFiles.Get(M)
        ' The icon directory: a 6-byte header with the count, then 16 bytes an image, its width first (0 for 256).
        Dim Data As Byte() = File.ReadAllBytes(IconPath)
        Assert.Equal(M.Icons.Keys, Enumerable.Range(0, BitConverter.ToUInt16(Data, 4)).Select(Function(I) If(Data(6 + 16 * I) = 0, 256, CInt(Data(6 + 16 * I)))))
        ' A mod without icons has its cached file removed.
        M.Icons.Clear()
        Assert.Null(ModIconFiles.Get(M))
        Assert.False(File.Exists(IconPath))

        M.Icons.Add(16, New Launcher.Mod.ModIcon(16, New Bitmap(16, 16), Nothing))
        ModIconFiles.Get(M)
        File.WriteAllText(Path.Combine(Root, "ModIcons", "keep.txt"), "")
        ModIconFiles.Delete()
        ' Delete removes only the cached icons. DeleteEmptyFolder keeps the folder while it still
        ' holds keep.txt.
        ModIconFiles.DeleteEmptyFolder()
        Assert.Equal({"keep.txt"}, Directory.GetFiles(Path.Combine(Root, "ModIcons")).Select(Function(F) Path.GetFileName(F)))
        File.Delete(Path.Combine(Root, "ModIcons", "keep.txt"))
        ' Once the folder is empty, DeleteEmptyFolder removes it.
        ModIconFiles.DeleteEmptyFolder()
        Assert.False(Directory.Exists(Path.Combine(Root, "ModIcons")))
    End Sub

    <Fact>
    Public Sub ClearsPropVariants()
        Dim Text As New PROPVARIANT("Text")
        Assert.Equal("Text", Text.GetString())
        Text.Dispose()
        ' Dispose resets the type to 0 (VT_EMPTY) and clears the string pointer.
        Assert.Equal(0US, Text.vt)
        Assert.Equal(IntPtr.Zero, Text.pwszVal)
        Dim Flag As New PROPVARIANT(True)
        ' A Boolean is stored as type 11 (VT_BOOL) with -1 (VARIANT_TRUE). GetString gives Nothing
        ' for a value that is not a string.
        Assert.Equal({11S, -1S}, {CShort(Flag.vt), Flag.boolVal})
        Assert.Null(Flag.GetString())
    End Sub
End Class
