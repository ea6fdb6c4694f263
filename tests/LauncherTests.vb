Imports DalnoZo.Radical.Simpsons.HitAndRun.ModLauncherSupport
Imports DalnoZo.Radical.Simpsons.HitAndRun.Util

''' <summary>
''' The launcher as a host uses it: hacks and mods loaded from folders with Meta.ini files made here, the loaded mods
''' added to LoadedMods, the enabled state and the setting values answered by the host's callbacks.
''' </summary>
Public Class LauncherTests
    Implements IDisposable

    ''' <summary>
    ''' Created in the constructor; Dispose deletes it with every hack and mod folder a test wrote.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "LauncherTests" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Launcher As New Launcher()
    ''' <summary>
    ''' Folder names that the enabled callback reports as disabled; tests add and clear names, and
    ''' the launcher reads them live through the callback.
    ''' </summary>
    Private ReadOnly Disabled As New HashSet(Of String)
    ''' <summary>
    ''' Setting name to value; each settings callback returns Nothing for a missing name, so the
    ''' launcher falls back to the setting's default.
    ''' </summary>
    Private ReadOnly Values As New Dictionary(Of String, Object)

    Public Sub New()
        Directory.CreateDirectory(Root)
        ' The enabled state is keyed on the mod's Name, the folder name given to its constructor,
        ' not its InternalName.
        Launcher.IsModEnabledCallback = Function(M) Not Disabled.Contains(M.Name)
        Launcher.GetModMultipleChoiceSettingCallback = Function(S) If(Values.ContainsKey(S.Name), CType(Values(S.Name), Integer?), Nothing)
        Launcher.GetModTickBoxSettingCallback = Function(S) If(Values.ContainsKey(S.Name), CType(Values(S.Name), Boolean?), Nothing)
        Launcher.GetModNumberSettingCallback = Function(S) If(Values.ContainsKey(S.Name), CType(Values(S.Name), Double?), Nothing)
        Launcher.GetModIntegerSettingCallback = Function(S) If(Values.ContainsKey(S.Name), CType(Values(S.Name), Long?), Nothing)
        Launcher.GetModTextSettingCallback = Function(S) If(Values.ContainsKey(S.Name), CStr(Values(S.Name)), Nothing)
        Launcher.GetModColourSettingCallback = Function(S) If(Values.ContainsKey(S.Name), CType(Values(S.Name), Color?), Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Launcher.Dispose()
        Directory.Delete(Root, True)
    End Sub

#Region "Helpers"
    Private Sub WriteFile(ByVal RelativePath As String, ByVal Text As String)
        ' Backslashes become forward slashes, so callers may write paths with either separator.
        Dim FullPath As String = Path.Combine(Root, RelativePath.Replace("\", "/"))
        Directory.CreateDirectory(Path.GetDirectoryName(FullPath))
        File.WriteAllText(FullPath, Text)
    End Sub

    Private Sub WritePNG(ByVal RelativePath As String, ByVal Size As Integer)
        ' A blank square image of Size pixels; icon loading checks the real width and height
        ' against the file name.
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Root, RelativePath)))
        Using Image As New Bitmap(Size, Size)
            Image.Save(Path.Combine(Root, RelativePath), Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>
    ''' Loads hacks as the DATA tree of one combined hack file; the extra Meta.ini lines go to every hack.
    ''' </summary>
    Private Function LoadHacks(ByVal Hacks As String(), Optional ByVal Extra As String = "") As List(Of Launcher.ResourceLoadError)
        ' The combined hack file's own Meta.ini states the required launcher version, and each
        ' hack gets a folder whose InternalName is the folder name.
        WriteFile("hacks/Meta.ini", Lines("[Miscellaneous]|RequiredLauncher=1.25.2"))
        For Each Name As String In Hacks
            ' Extra is added after ResourceRequire=1 before the '|' separators turn into line
            ' breaks, so its lines land in the Miscellaneous section of every hack.
            WriteFile("hacks/" & Name & "/Meta.ini", Lines("[Miscellaneous]|InternalName=" & Name & "|ResourceRequire=1|" & Extra))
        Next
        Dim Errors As New List(Of Launcher.ResourceLoadError)
        Using FileSystem As New DalnoZo.FileSystem
            ' The hacks folder is mounted at the root of the virtual file system, which LoadHacks
            ' then reads.
            FileSystem.MountPhysicalDirectory("", True, FileAttributes.Directory, False, Path.Combine(Root, "hacks"), False)
            ' Load problems are gathered into Errors rather than thrown, and the call itself must
            ' succeed; callers check the list with Assert.Empty.
            Assert.True(Launcher.LoadHacks("hacks", Path.Combine(Root, "hacks"), Errors, Nothing, Launcher.OldMode.Error, FileSystem, Nothing, Nothing))
        End Using
        Return Errors
    End Function

    Private Function LoadMod(ByVal Name As String, ByVal Meta As String) As Launcher.Mod
        WriteFile(Name & "/Meta.ini", Meta)
        Dim NewMod As New Launcher.Mod(Launcher, Name, Path.Combine(Root, Name), Nothing, False)
        ' Only a mod whose Load returns True joins LoadedMods, under its folder name; a False
        ' result gives Nothing, and an exception reaches the test for Assert.Throws.
        If NewMod.Load(False, False, Launcher.ScanFilesMode.All) Then Launcher.LoadedMods.Add(Name, NewMod) Else NewMod = Nothing
        Return NewMod
    End Function

    Private Shared Function Lines(ByVal Text As String) As String
        ' Lets a whole INI file be written on one line, with '|' standing for each line break.
        Return Text.Replace("|", vbLf)
    End Function
#End Region

    ''' <summary>
    ''' Writes one Meta.ini that sets every Miscellaneous, Author and Compile property and checks
    ''' how each one is read.
    ''' </summary>
    <Fact>
    Public Sub LoadsModFolder()
        ' The first InternalName becomes the name and the second an alias; HasInternalName matches
        ' aliases without regard to case.
        Dim A = LoadMod("A", Lines("[Miscellaneous]|Title=Mod A|InternalName=ModA|InternalName=AliasA|SupportsEnglish=0|SupportsDemo=1|Version=1.2|RequiredLauncher=1.25.2|" &
                                   "ConflictingMod=B|RequiredMod=C|SupportedMod=D|RequiredFramework=F|OptionalFramework=G|Main=1|Exclusive=1|Description=One\nTwo|" &
                                   "[Author]|Name=Ann|Notes=code|Group=Team|[Compile]|OutputPath=Out.lmlm|Decompilable=1"))
        Assert.Equal("Mod A", A.ToString())
        Assert.Equal("ModA", A.InternalName)
        Assert.True(A.HasInternalName("aliasa"))
        ' Only SupportsEnglish is turned off, while International and the best-seller edition are
        ' supported without being declared.
        Assert.Equal({False, True, True, True}, {A.SupportsEnglish, A.SupportsDemo, A.SupportsInternational, A.SupportsBestSellerSeries})
        Assert.Equal("1.2", A.Version)
        Assert.Equal({"B", "C", "D", "F", "G"}, {A.ConflictingMods.Single(), A.RequiredMods.Single(), A.SupportedMods.Single(), A.RequiredFrameworkNames.Single(), A.OptionalFrameworkNames.Single()})
        ' IsMod is True and Framework False because no Framework=1 line is given.
        Assert.True(A.Main AndAlso A.Exclusive AndAlso A.IsMod AndAlso Not A.Framework)
        ' A literal "\n" in Description becomes CRLF.
        Assert.Equal("One" & vbCrLf & "Two", A.Descriptions.Single().Text)
        ' An author prints as "Name (Notes)".
        Assert.Equal("Ann (code)", A.NonCreditsAuthors.Single().ToString())
        Assert.Equal("Team", A.Authors.Single().Groups.Single())
        Assert.Equal("Out.lmlm", A.MainCompileSection.OutputPath)
        ' MinifyArt is False when the Compile section does not set it.
        Assert.True(A.MainCompileSection.Decompilable AndAlso Not A.MainCompileSection.MinifyArt)
        ' Size and DateModified come from scanning the mod folder.
        Assert.True(A.Size > 0 AndAlso A.DateModified.HasValue)
    End Sub

    <Fact>
    Public Sub LoadRefusesDisabledAndUnsupportedMods()
        ' The Disabled check comes before the launcher version: RequiredLauncher=99.0 would throw,
        ' yet Load only returns False.
        Assert.Null(LoadMod("Off", Lines("[Miscellaneous]|Disabled=1|RequiredLauncher=99.0")))
        Assert.Equal("Could not find 'Miscellaneous' section in 'Meta.ini'.", Assert.Throws(Of Exception)(Function() LoadMod("NoMisc", "[Other]")).Message)
        ' The running launcher is 1.25.2, so a requirement of 1.25.3 fails, and an
        ' UnsupportedLauncher equal to 1.25.2 fails as well.
        Assert.Equal("This mod requires at least version 1.25.3 of the launcher.", Assert.Throws(Of Exception)(Function() LoadMod("New", Lines("[Miscellaneous]|RequiredLauncher=1.25.3"))).Message)
        Assert.Equal("This mod does not support version 1.25.2 of the launcher.", Assert.Throws(Of Exception)(Function() LoadMod("Old", Lines("[Miscellaneous]|UnsupportedLauncher=1.25.2"))).Message)
        ' No hacks are loaded in this test, so any RequiredHack fails.
        Assert.Equal("The required hack 'CustomFiles' is not loaded.", Assert.Throws(Of Exception)(Function() LoadMod("NoHack", Lines("[Miscellaneous]|RequiredHack=CustomFiles"))).Message)
    End Sub

    <Fact>
    Public Sub LoadsSettings()
        ' CustomText has to be loaded for RequiredHack to pass, and its presence adds the Language
        ' setting.
        LoadHacks({"CustomText"})
        WriteFile("S/CustomText/English.ini", Lines("[Miscellaneous]|Title=English"))
        WriteFile("S/CustomText/French.ini", Lines("[Miscellaneous]|Title=Français"))
        ' Only the .ini files become languages; notes.txt is ignored.
        WriteFile("S/CustomText/notes.txt", "")
        ' DefaultLanguage=french matches the French file without regard to case, which gives
        ' default index 1.
        Dim S = LoadMod("S", Lines("[Miscellaneous]|RequiredHack=CustomText|DefaultLanguage=french|" &
                                   "[MultipleChoiceSettingOptions]|Name=Sizes|Title=Small|Title=Big|Value=10|Value=20|" &
                                   "[Setting]|Type=MultipleChoice|Name=Size|Options=Sizes|Default=20|Page=P|" &
                                   "[Setting]|Type=TickBox|Name=Tick|Default=1|" &
                                   "[Setting]|Type=Number|Name=Speed|Min=0|Max=2|Default=1.5|" &
                                   "[Setting]|Type=Number|Integer=1|Name=Count|Default=3|" &
                                   "[Setting]|Type=Text|Name=Nick|Default=x|Option=x|Option=y|" &
                                   "[Setting]|Type=Colour|Name=Col|Default=0xFF00FF00|" &
                                   "[Setting]|Type=Label|Title=Read me|URL=https://example.invalid|" &
                                   "[SettingCondition]|Type=Setting|Setting=Speed|ConditionSetting=Tick|Value=1|" &
                                   "[SettingWarning]|Setting=Count|Operator=GreaterThan|Value=5|Message=Too many"))
        ' The Label has no Name and is not a key; OrderBy puts Language first (False sorts before
        ' True) and keeps the rest in declaration order.
        Assert.Equal({"Language", "Size", "Tick", "Speed", "Count", "Nick", "Col"}, S.Settings.Keys.OrderBy(Function(K) K <> "Language").ToArray())
        Dim Size = DirectCast(S.Settings("Size"), Launcher.Mod.MultipleChoiceSetting2)
        ' Default=20 names a value, not an index: among the values {10, 20} it maps to index 1.
        Assert.Equal({1, 20}, {Size.DefaultValue, Size.Options2.GetValue(Size.DefaultValue)})
        ' Options with values turn the multiple-choice setting into an Integer setting.
        Assert.Equal(Launcher.Mod.Setting.Types.Integer, Size.Type)
        Assert.True(DirectCast(S.Settings("Tick"), Launcher.Mod.TickBoxSetting).DefaultValue)
        Assert.Equal(1.5, DirectCast(S.Settings("Speed"), Launcher.Mod.NumberSetting).DefaultValue)
        Assert.Equal(3L, DirectCast(S.Settings("Count"), Launcher.Mod.IntegerSetting).DefaultValue)
        Assert.Equal({"x", "y"}, DirectCast(S.Settings("Nick"), Launcher.Mod.TextSetting).Options)
        ' The hex default is read as ARGB: 0xFF00FF00 is opaque green.
        Assert.Equal(Color.FromArgb(&HFF00FF00), DirectCast(S.Settings("Col"), Launcher.Mod.ColourSetting).DefaultValue)
        ' The condition's type follows the setting it tests: Tick is a tick box, so Speed gets a
        ' tick-box condition.
        Assert.IsType(Of Launcher.Mod.Setting.TickBoxSettingCondition)(S.Settings("Speed").Conditions.Single())
        Dim Warning = S.Settings("Count").Warnings.Single()
        Assert.Equal("Too many", Warning.Message)
        ' GreaterThan 5 is strict: 6 meets it and 5 does not.
        Assert.True(Warning.Condition.IsMet(CObj(6L)) AndAlso Not Warning.Condition.IsMet(CObj(5L)))
        ' The Language setting comes first on the first page, its options from the INI files of CustomText.
        Dim Language = DirectCast(S.Settings("Language"), Launcher.Mod.LanguageSetting)
        ' Language is inserted ahead of every declared setting, on the first page.
        Assert.Same(Language, S.GetFirstSettingPage(False).Groups(0).Settings(0))
        Assert.Equal({"English", "French"}, Language.Options)
        Assert.Equal(1, Language.GetDefaultValue(Nothing))
        ' Each language's title comes from the Title in its own INI file.
        Assert.Equal("Français", S.LanguageTitles("French"))
        Assert.True(S.HasSettingsPages())
        ' Page P holds one group, with Language followed by Size, the only setting placed on P.
        Assert.Equal({Language, Size}, S.GetSettingPage("P", False).Groups.Single().Settings)
    End Sub

    <Theory>
    <InlineData("[Setting]|Name=X", "'Setting' section missing 'Type' property.")>
    <InlineData("[Setting]|Type=tickbox|Name=X", "Unrecognised 'Setting' section 'Type' property value 'tickbox'.")>
    <InlineData("[Setting]|Type=Number|Name=N|Min=5|Max=1", "'Setting' section with 'Type' property value 'Number' has 'Max' property value less than 'Min' property.")>
    <InlineData("[Setting]|Type=Number|Name=N|Min=5", "'Setting' section with 'Type' property value 'Number' has 'Default' property value less than 'Min' property.")>
    <InlineData("[Setting]|Type=MultipleChoice|Name=M", "'Setting' section with 'Type' property value 'MultipleChoice' has no 'Option' properties.")>
    <InlineData("[Setting]|Type=MultipleChoice|Name=M|Option=a|Default=1", "'Setting' section with 'Type' property value 'MultipleChoice' has 'Default' property value higher than or equal to amount of 'Option' properties.")>
    <InlineData("[MultipleChoiceSettingOptions]|Name=O|Title=a|Value=1|Value=2", "'MultipleChoiceSettingOptions' section with 'Value' properties has an amount of 'Value' properties not matching the amount of 'Title' properties.")>
    <InlineData("[Setting]|Type=TickBox|Name=T|[SettingCondition]|Type=Setting|Setting=Missing|ConditionSetting=T", "Setting 'Missing' not found.")>
    <InlineData("[Setting]|Type=TickBox|Name=T|[SettingWarning]|Setting=T|Operator=Above|Message=m", "Unrecognised 'SettingWarning' section with 'Type' property value 'Setting' 'Operator' property value 'Above'.")>
    <InlineData("[Setting]|Type=TickBox|Name=T|[SettingWarning]|Setting=T|Operator=GreaterThan|Message=m", "'SettingWarning' section with 'Type' property value 'Setting' and condition setting with 'Type' property value 'TickBox' 'Operator' property value must be 'EqualTo'.")>
    <InlineData("[Setting]|Type=TickBox|Name=T|[SettingWarning]|Setting=T", "'SettingWarning' section has no 'Message' property.")>
    <InlineData("[Setting]|Type=Label|URL=ftp://x", "The value of the 'URL' property must start with 'http://' or 'https://'.")>
    Public Sub MalformedSettingsThrow(ByVal Sections As String, ByVal Message As String)
        ' Each case loads a Miscellaneous section followed by its own sections, and Load has to
        ' throw with exactly the given message; for instance "tickbox" fails because the Type
        ' value is matched with its case.
        Assert.Equal(Message, Assert.Throws(Of Exception)(Function() LoadMod("M", Lines("[Miscellaneous]|" & Sections))).Message)
    End Sub

    ''' <summary>
    ''' A mod with one of each kind of custom file, claimed through the hacks it requires.
    ''' </summary>
    Private Function LoadFullMod(ByVal Name As String) As Launcher.Mod
        ' A file under CustomFiles is listed by its path below that folder, with backslashes:
        ' "art\cars\a.p3d".
        WriteFile(Name & "/CustomFiles/art/cars/a.p3d", "")
        ' The OccludedPath and the redirected source path both count as custom files, but the
        ' target z.p3d does not.
        WriteFile(Name & "/CustomFiles.ini", Lines("[Miscellaneous]|OccludedPath=sound\x.rsd|[PathRedirections]|art\y.p3d=z.p3d"))
        ' Both section names become car names, but only the numeric Index 200 becomes an index;
        ' "x" is skipped.
        WriteFile(Name & "/CustomCarSupport.ini", Lines("[mycar]|Index=200|[other]|Index=x"))
        ' Only numeric keys are levels: "3" gives level 3 and "foo" is ignored.
        WriteFile(Name & "/CustomSkinPreviewAnimations.ini", Lines("[Miscellaneous]|3=a|foo=b"))
        WriteFile(Name & "/CustomTerraFiles.ini", Lines("[Miscellaneous]|5=t"))
        ' The mere presence of this file sets ScreenshotTaken.
        WriteFile(Name & "/ScreenshotTaken.wav", "")
        ' Each RequiredHack must already be loaded, so callers run LoadHacks first.
        Return LoadMod(Name, Lines("[Miscellaneous]|RequiredHack=CustomFiles|RequiredHack=CustomCarSupport|RequiredHack=CustomSkinPreviewAnimations|RequiredHack=CustomTerraFiles|RequiredHack=Screenshots"))
    End Function

    <Fact>
    Public Sub ReadsCustomFilesAndIcons()
        Assert.Empty(LoadHacks({"CustomFiles", "CustomCarSupport", "CustomSkinPreviewAnimations", "CustomTerraFiles", "Screenshots"}))
        WritePNG("A/Icons/32.png", 32)
        WriteFile("A/Icons/readme.txt", "")
        Dim A = LoadFullMod("A")
        Assert.Equal({"art\cars\a.p3d", "sound\x.rsd", "art\y.p3d"}, A.CustomFiles)
        Assert.Equal({"mycar", "other"}, A.CustomCarNames)
        Assert.Equal({200}, A.CustomCarIndices)
        Assert.Equal({3}, A.CustomSkinPreviewAnimationLevels)
        Assert.Equal({5}, A.CustomTerraFileLevels)
        Assert.True(A.ScreenshotTaken)
        ' A 16 entry appears alongside 32 even though the folder holds only a 32 pixel image.
        Assert.Equal({16, 32}, A.Icons.Keys)
        ' The stored path joins the mod folder and "\Icons\32.png" with a backslash.
        Assert.Equal(Path.Combine(Root, "A") & "\Icons\32.png", A.Icons(32).Path)

        WritePNG("B/Icon.png", 48)
        ' A root Icon.png of 48 pixels adds 48 to the 16 and 32 entries.
        Assert.Equal({16, 32, 48}, LoadMod("B", "[Miscellaneous]").Icons.Keys)
        WritePNG("C/Icons/24.png", 32)
        ' The file name sets the size expected, so a 32 pixel image named 24.png throws.
        Assert.Equal("'Icons/24.png' must have a width of 24 and a height of 24.", Assert.Throws(Of Exception)(Function() LoadMod("C", "[Miscellaneous]")).Message)
    End Sub

    <Fact>
    Public Sub FindsConflicts()
        LoadHacks({"CustomFiles", "CustomCarSupport", "CustomSkinPreviewAnimations", "CustomTerraFiles", "Screenshots"})
        ' A and B claim identical resources, and C claims none.
        Dim A = LoadFullMod("A"), B = LoadFullMod("B"), C = LoadMod("C", "[Miscellaneous]")
        Dim Conflicts = Launcher.GetModConflicts(A, B)
        ' 3 files + 2 car names + 1 car index + 1 skin preview level + 1 terra level + 1
        ' screenshot sound = 9.
        Assert.Equal(9, Conflicts.Length)
        Assert.Equal("The file 'art\cars\a.p3d'.", Conflicts(0))
        Assert.Contains("The custom car name 'mycar'.", Conflicts)
        Assert.Contains("The custom car index 200.", Conflicts)
        ' Level 3 from the INI is shown one-based, as level 4.
        Assert.Contains("The skin preview animation for level 4.", Conflicts)
        Assert.Equal("The screenshot taken sound.", Conflicts.Last())
        ' With nothing shared the result is Nothing, not an empty array.
        Assert.Null(Launcher.GetModConflicts(A, C))
        Dim Conflicting = Launcher.GetConflictingMods(A).Single()
        Assert.Same(B, Conflicting.Mod)
        ' FormatConflicts writes the mod name, a colon and CRLF, then its conflicts.
        Assert.StartsWith("B:" & vbCrLf & "The file", Util.FormatConflicts({Conflicting}))
        ' A disabled mod, or a pair that requires, supports or ignores the other, cannot conflict.
        Disabled.Add("B")
        Assert.Empty(Launcher.GetConflictingMods(A))
        Disabled.Clear()
        ' The lower-case "a" still matches mod A.
        B.SupportedMods.Add("a")
        Assert.False(Launcher.CanModsConflict(A, B))
        B.SupportedMods.Clear()
        A.IgnoreConflicts = True
        ' IgnoreConflicts on either mod suppresses conflicts, whichever order the mods are passed
        ' in.
        Assert.Null(Launcher.GetModConflicts(B, A))
    End Sub

    <Fact>
    Public Sub FindsUnsupportedModsAndRequirements()
        Dim X = LoadMod("X", Lines("[Miscellaneous]|InternalName=X|ConflictingMod=Y|Main=1"))
        Dim Y = LoadMod("Y", Lines("[Miscellaneous]|InternalName=Y|Main=1"))
        Dim Z = LoadMod("Z", Lines("[Miscellaneous]|InternalName=Shared"))
        Dim W = LoadMod("W", Lines("[Miscellaneous]|InternalName=Shared|Framework=1"))
        Dim E = LoadMod("E", Lines("[Miscellaneous]|InternalName=E|Exclusive=1|SupportedMod=X"))
        Dim Swap As Boolean
        ' X declares the conflict, so Swap is False with X first and True with X second; the
        ' Exclusive E is second against Y, so Swap comes back True there too.
        Assert.True(Launcher.DoModsConflict(X, Y, Swap) AndAlso Not Swap)
        Assert.True(Launcher.DoModsConflict(Y, X, Swap) AndAlso Swap)
        ' Z and W conflict because they share the InternalName "Shared".
        Assert.True(Launcher.DoModsConflict(Z, W, Swap) AndAlso Not Swap)
        Assert.True(Launcher.DoModsConflict(Y, E, Swap) AndAlso Swap)
        ' E supports X, which overrides E's exclusivity.
        Assert.False(Launcher.DoModsConflict(X, E, Swap))
        ' Y is unsupported by X through X's ConflictingMod and by E through Exclusive.
        Assert.Equal({X, E}, Launcher.GetUnsupportedMods(Y).Select(Function(U) U.Mod))
        Disabled.Add("X")
        ' With X disabled, E is the first mod left that does not support Y.
        Assert.Same(E, Launcher.GetFirstUnsupportedMod(Y, Swap))
        ' Both X and Y are Main, but X is disabled, so only Y is current.
        Assert.Equal({Y}, Launcher.GetCurrentMainMods(Function(M) True))
        Disabled.Clear()
        Assert.Equal({X}, Launcher.GetCurrentMainMods(Function(M) True, 1))
        ' W shares Z's InternalName.
        Assert.Same(W, Launcher.GetFirstUnsupportedMod(Z).Mod)

        ' Frameworks are only found by GetFrameworkFromInternalName.
        Assert.Equal({Z}, Launcher.GetModsFromInternalName("shared", {}, False))
        Assert.Empty(Launcher.GetModsFromInternalName("Shared", {Z}, False))
        Assert.Same(W, Launcher.GetFrameworkFromInternalName("Shared", Nothing))
        ' Passing W as the second argument makes the lookup return Nothing.
        Assert.Null(Launcher.GetFrameworkFromInternalName("Shared", W))
        Dim R = LoadMod("R", Lines("[Miscellaneous]|RequiredFramework=Shared|OptionalFramework=None"))
        ' Required names resolve to the loaded framework W, and the optional "None" that is not
        ' loaded raises no error.
        R.ResolveRequiredFrameworks()
        Assert.Equal({W}, R.RequiredFrameworks)
        ' A mod cannot conflict with a framework it requires.
        Assert.False(Launcher.CanModsConflict(R, W))
        Dim R2 = LoadMod("R2", Lines("[Miscellaneous]|RequiredFramework=Missing"))
        Assert.Equal("The required framework 'Missing' is not loaded.", Assert.Throws(Of Exception)(Sub() R2.ResolveRequiredFrameworks()).Message)
    End Sub

    <Fact>
    Public Sub WritesModSettings()
        ' Lines turns every '|' into a line break, so the two Replace calls put back the literal
        ' '|' in the InternalName "S|1" and in the text "a|b".
        Dim S = LoadMod("S", Lines("[Miscellaneous]|InternalName=S|1|" &
                                   "[MultipleChoiceSettingOptions]|Name=Sizes|Title=Small|Title=Big|Value=10|Value=20|" &
                                   "[Setting]|Type=MultipleChoice|Name=Size|Options=Sizes|Default=20|" &
                                   "[Setting]|Type=MultipleChoice|Name=Word|Text=1|Option=x|Option=y|" &
                                   "[Setting]|Type=TickBox|Name=Tick|Default=1|" &
                                   "[Setting]|Type=Number|Name=Speed|Default=1.5|" &
                                   "[Setting]|Type=Number|Integer=1|Name=Count|Default=3|" &
                                   "[Setting]|Type=Text|Name=Nick|Default=a|b|" &
                                   "[Setting]|Type=Colour|Name=Col|Default=0xFFFFFFFF|" &
                                   "[Setting]|Type=TickBox|Name=D1|[SettingCondition]|Type=Setting|Setting=D1|ConditionSetting=Size|Value=20|" &
                                   "[Setting]|Type=TickBox|Name=D2|[SettingCondition]|Type=Setting|Setting=D2|ConditionSetting=Tick|Value=0|" &
                                   "[Setting]|Type=TickBox|Name=D3|[SettingCondition]|Type=Setting|Setting=D3|ConditionSetting=Speed|Operator=GreaterThan|Value=1|" &
                                   "[Setting]|Type=TickBox|Name=D4|[SettingCondition]|Type=Setting|Setting=D4|ConditionSetting=Count|Operator=LessThan|Value=5|" &
                                   "[Setting]|Type=TickBox|Name=D5|[SettingCondition]|Type=Setting|Setting=D5|ConditionSetting=Nick|Value=a|b|" &
                                   "[Setting]|Type=TickBox|Name=D6|[SettingCondition]|Type=Setting|Setting=D6|ConditionSetting=Col|Value=0xFFFFFFFF|" &
                                   "[Setting]|Type=TickBox|Name=D7|[SettingCondition]|Type=Setting|Setting=D7|ConditionSetting=Word|Operator=NotEqualTo|Value=1").Replace("S" & vbLf & "1", "S|1").Replace("a" & vbLf & "b", "a|b"))
        ' The callback value 7 replaces Count's default of 3.
        Values("Count") = 7L
        Dim Result = Launcher.GetModSettings(New List(Of Launcher.Mod) From {S}, Nothing)
        ' Each record has four fields (internal name, setting, type, value), each ending in '|',
        ' with a '|' inside a field escaped as "\|"; a colour is written as its unsigned ARGB,
        ' 0xFFFFFFFF = 4294967295, and a dependent tick box appears only when its condition holds,
        ' so D2 (Tick is 1, not 0) and D4 (Count 7 is not below 5) are left out.
        Assert.Equal("S\|1|Size|Integer|20|S\|1|Word|Text|x|S\|1|Tick|TickBox|1|S\|1|Speed|Number|1.5|S\|1|Count|Integer|7|S\|1|Nick|Text|a\|b|S\|1|Col|Integer|4294967295|" &
                     "S\|1|D1|TickBox|0|S\|1|D3|TickBox|0|S\|1|D5|TickBox|0|S\|1|D6|TickBox|0|S\|1|D7|TickBox|0|", Result)
        ' Callback values replace the defaults, for the values written and for the conditions.
        Values("Tick") = False
        ' An index 0 gives Size the value 10.
        Values("Size") = 0
        Values("Word") = 1
        Values("Count") = 4L
        Values("Nick") = "c"
        Values("Col") = Color.FromArgb(1, 2, 3)
        Result = Launcher.GetModSettings(New List(Of Launcher.Mod) From {S}, Nothing)
        Assert.StartsWith("S\|1|Size|Integer|10|S\|1|Word|Text|y|S\|1|Tick|TickBox|0|", Result)
        ' FromArgb(1, 2, 3) is opaque, 0xFF010203 = 4278256131; only D2 (Tick 0), D3 (1.5 > 1) and
        ' D4 (4 < 5) still hold, while D1, D5, D6 and D7 drop out.
        Assert.EndsWith("S\|1|Col|Integer|4278256131|S\|1|D2|TickBox|0|S\|1|D3|TickBox|0|S\|1|D4|TickBox|0|", Result)
    End Sub

    <Fact>
    Public Sub ChecksEditionSupportAndLauncherRequirements()
        ' Every hack gets these lines, so all support English and all declare the launcher
        ' requirements used below.
        Assert.Empty(LoadHacks({"HackSupport", "CustomFiles", "UnlockBonusGame", "Extra"}, "SupportsEnglish=1|LauncherRequire=1|CommandLineArgumentRequire=-x"))
        Dim M = LoadMod("M", Lines("[Miscellaneous]|SupportsInternational=0"))
        ' Demo support is not declared, so it is off by default.
        Assert.False(Launcher.CheckSupport(GameVersion.Demo, M))
        Assert.True(Launcher.CheckSupport(GameVersion.English, M))
        Dim Hacks = Launcher.LoadedHacks.Values.ToList()
        Dim UnsupportingHacks As New List(Of Launcher.Hack), UnsupportingMods As New List(Of Launcher.Mod)
        Launcher.CheckSupport(GameVersion.English, Hacks, New List(Of Launcher.Mod) From {M}, UnsupportingHacks, UnsupportingMods)
        Assert.Empty(UnsupportingHacks)
        ' Without HackSupport, the other three hacks and M (SupportsInternational=0) are listed as
        ' unsupporting instead of causing a throw.
        Launcher.CheckSupport(GameVersion.International, Hacks.Where(Function(H) H.Name <> "HackSupport").ToList(), New List(Of Launcher.Mod) From {M}, UnsupportingHacks, UnsupportingMods)
        Assert.Equal(3, UnsupportingHacks.Count)
        Assert.Equal({M}, UnsupportingMods)
        ' With HackSupport in the list, the International version is refused with an exception.
        Assert.Equal("The International version is not supported.", Assert.Throws(Of Exception)(Sub() Launcher.CheckSupport(GameVersion.International, Hacks, New List(Of Launcher.Mod), UnsupportingHacks, UnsupportingMods)).Message)

        Dim None As New List(Of String)
        ' Passing the third argument makes CustomFiles required, while the flags of the next call
        ' do not.
        Assert.True(Launcher.IsHackRequiredByLauncher(Launcher.LoadedHacks("CustomFiles"), Nothing, "saves", Nothing, Nothing, False, False, None))
        Assert.False(Launcher.IsHackRequiredByLauncher(Launcher.LoadedHacks("CustomFiles"), Nothing, Nothing, Nothing, Nothing, True, False, None))
        ' HackSupport is required even with the flags that leave CustomFiles unrequired.
        Assert.True(Launcher.IsHackRequiredByLauncher(Launcher.LoadedHacks("HackSupport"), Nothing, Nothing, Nothing, Nothing, True, False, None))
        Dim SuperSprint As New List(Of String) From {"-multiplayersupersprint"}
        ' The super sprint argument alone does not require UnlockBonusGame.
        Assert.False(Launcher.IsHackRequiredByLauncher(Launcher.LoadedHacks("UnlockBonusGame"), Nothing, Nothing, Nothing, Nothing, False, False, SuperSprint))
        LoadMod("Multiplayer", "[Miscellaneous]")
        ' Once a mod folder named Multiplayer is loaded, the same arguments require
        ' UnlockBonusGame.
        Assert.True(Launcher.IsHackRequiredByLauncher(Launcher.LoadedHacks("UnlockBonusGame"), Nothing, Nothing, Nothing, Nothing, False, False, SuperSprint))
        ' Extra declares CommandLineArgumentRequire=-x, so the argument "-x" makes it required.
        Assert.True(Launcher.IsHackRequiredByLauncher(Launcher.LoadedHacks("Extra"), Nothing, Nothing, Nothing, Nothing, False, False, New List(Of String) From {"-x"}))
    End Sub
End Class
