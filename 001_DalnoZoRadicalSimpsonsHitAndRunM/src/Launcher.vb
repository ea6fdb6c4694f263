' Loads hack packages from disk and manages the loaded mods: it finds conflicts between mods,
' checks which hacks and mods support a game version, gathers the hacks and mods that must run
' together, and turns mod settings into one delimited string. LoadHacks walks a folder tree and
' calls LoadHack for each .lmlh file. LoadHack reads the file as a PE image, checks the OS version
' and mounts the file's DATA folder for the rest of the load. Conflict queries all run over
' LoadedMods, with CanModsConflict guarding both file conflicts (GetModConflicts) and rule
' conflicts (DoModsConflict). AddRequiredMod uses these checks to reject a mod, then adds its
' dependencies before the mod itself.
Imports DalnoZo.PortableExecutable
Imports DalnoZo.Radical.Simpsons.HitAndRun.Util

Partial Public Class Launcher
    Implements IDisposable

    ''' <summary>
    ''' Shared by every Launcher; when True, LoadHack skips the check that the file's subsystem
    ''' version is no newer than the running OS version.
    ''' </summary>
    Public Shared IgnoreRequiredSystem As Boolean
    ''' <summary>
    ''' When True, LoadHack breaks into the debugger for files whose subsystem version is below 6.0
    ''' and whose data directory at index 9 has a non-zero size.
    ''' </summary>
    Public Shared Testing As Boolean
    ''' <summary>
    ''' Keyed case-insensitively, so lookups such as "Multiplayer" in IsHackRequiredByLauncher match
    ''' any casing of the key.
    ''' </summary>
    Public LoadedMods As New Dictionary(Of String, [Mod])(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' GetModSettings reads these six callbacks; each returns the user's value, or Nothing to use
    ''' the setting's default. A callback must be assigned before GetModSettings reaches a setting
    ''' of its type, because it is invoked without a null check.
    ''' </summary>
    Public GetModMultipleChoiceSettingCallback As Func(Of [Mod].MultipleChoiceSetting, Integer?)
    Public GetModTickBoxSettingCallback As Func(Of [Mod].TickBoxSetting, Boolean?)
    Public GetModNumberSettingCallback As Func(Of [Mod].NumberSetting, Double?)
    Public GetModIntegerSettingCallback As Func(Of [Mod].IntegerSetting, Long?)
    Public GetModTextSettingCallback As Func(Of [Mod].TextSetting, String)
    Public GetModColourSettingCallback As Func(Of [Mod].ColourSetting, System.Drawing.Color?)

    ''' <summary>
    ''' Errors are added to Errors rather than thrown, so one bad file does not stop the LoadHacks
    ''' loop. A file that needs a newer OS is skipped and adds no error.
    ''' </summary>
    Public Sub LoadHack(ByVal Name As String, ByVal Path As String, ByVal Errors As List(Of ResourceLoadError), _
                        ByVal BeforeLoadCallback As Action(Of String), OldMode As OldMode, ByVal DLLsPath As String)

        Dim e As New PortableExecutable
        Try
            ' The stream is only needed while LoadFile parses; e keeps the parsed header after the
            ' Using block closes the file.
            Using st = System.IO.File.OpenRead(Path)
                e.LoadFile(st)
            End Using
        Catch ex As Exception
            Errors.Add(New ResourceLoadError(LanguageLocalisation.ApplyFormat("Could not load the hack '{0}'. {1}", Name, ex.Message), Path, False))
            Return
        End Try

        ' Builds the required version from the major and minor subsystem numbers. For example,
        ' Version(6,1) is below an OS version of 6.1.7601 because the missing build number
        ' compares as lower, so the file loads. A file that needs 10.0 on that OS returns here
        ' with no error.
        If Not (IgnoreRequiredSystem OrElse New Version(e._Header._OptionalHeader.MajorSubsystemVersion, e._Header._OptionalHeader.MinorSubsystemVersion) <= Environment.OSVersion.Version) Then Return

        If Testing AndAlso New Version(e._Header._OptionalHeader.MajorSubsystemVersion, e._Header._OptionalHeader.MinorSubsystemVersion) < New Version(6, 0) AndAlso e._Header._OptionalHeader._DataDirectories(9).Size > 0 Then _
            Debugger.Break()

        ' DataFileSystem is built over LibraryFileSystem with "DATA", so LibraryFileSystem must
        ' stay mounted while DataFileSystem is in use. The nested Using blocks dispose
        ' DataFileSystem first.
        Using LibraryFileSystem = New DalnoZo.FileSystem
            Try
                ' Mounts the hack file itself as the root of a library file system. A mount
                ' failure is reported the same way as a read failure.
                LibraryFileSystem.MountWindowsLibrary("", True, IO.FileAttributes.Directory, False, Path, False)
            Catch ex As Exception
                Errors.Add(New ResourceLoadError(LanguageLocalisation.ApplyFormat("Could not load the hack '{0}'. {1}", Name, ex.Message), Path, False))
                Return
            End Try

            Using DataFileSystem = New DalnoZo.FileSystem
                ' Roots a second file system at the library's "DATA" folder, so later loading sees
                ' paths relative to that folder.
                DataFileSystem.MountVirtualDirectory("", True, IO.FileAttributes.Directory, False, LibraryFileSystem, "DATA", False)

                ' The LoadHacks overload gets the data file system and parsed image. If it returns
                ' False, loading falls back to reading "Meta.ini" from the same data file system.
                If Not LoadHacks(Name, Path, Errors, BeforeLoadCallback, OldMode, DataFileSystem, e, DLLsPath) Then _
                    LoadHack(Name, Path, Errors, OldMode, DataFileSystem, DLLsPath, "Meta.ini", False, Nothing)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Searches depth-first: each folder's .lmlh files come first, then its subfolders. A path that
    ''' does not exist returns True. A False result anywhere passes up through every level of
    ''' recursion, so the top call returns False and loads nothing more.
    ''' </summary>
    Public Function LoadHacks(ByVal Path As String, ByVal Errors As List(Of ResourceLoadError), _
                              ByVal BeforeLoadCallback As Func(Of String, Boolean), ByVal BeforeLoadCallback2 As Action(Of String), ByVal OldMode As OldMode, ByVal DLLsPath As String) As Boolean

        If IO.Directory.Exists(Path) Then
            For Each p In IO.Directory.GetFiles(Path, "*.lmlh")
                Dim Name = System.IO.Path.GetFileNameWithoutExtension(p)
                ' The callback gets the file name without its extension before loading begins.
                ' Returning False stops all remaining files and folders, including those in parent
                ' folders.
                If Not BeforeLoadCallback(Name) Then Return False

                LoadHack(Name, p, Errors, BeforeLoadCallback2, OldMode, DLLsPath)
            Next

            For Each FolderPath In IO.Directory.GetDirectories(Path)
                If Not LoadHacks(FolderPath, Errors, BeforeLoadCallback, BeforeLoadCallback2, OldMode, DLLsPath) Then Return False
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' The check is symmetric. Two mods can conflict only if neither ignores conflicts and neither
    ''' lists the other as required, supported or a required framework. The name checks compare only
    ''' each mod's InternalName and ignore case.
    ''' </summary>
    Public Function CanModsConflict(ByVal Mod1 As [Mod], ByVal Mod2 As [Mod]) As Boolean
        Return Not Mod1.ShouldIgnoreConflicts() AndAlso Not Mod2.ShouldIgnoreConflicts() AndAlso _
            Not Mod1.RequiredMods.Contains(Mod2.InternalName, StringComparer.OrdinalIgnoreCase) AndAlso _
            Not Mod2.RequiredMods.Contains(Mod1.InternalName, StringComparer.OrdinalIgnoreCase) AndAlso _
            Not Mod1.SupportedMods.Contains(Mod2.InternalName, StringComparer.OrdinalIgnoreCase) AndAlso _
            Not Mod2.SupportedMods.Contains(Mod1.InternalName, StringComparer.OrdinalIgnoreCase) AndAlso _
            Not Mod1.RequiredFrameworks.Contains(Mod2) AndAlso _
            Not Mod2.RequiredFrameworks.Contains(Mod1)
    End Function

    ''' <summary>
    ''' Returns Nothing, never an empty array, when the mods cannot conflict or share nothing.
    ''' Callers such as GetConflictingMods rely on that to skip the mod.
    ''' </summary>
    Public Function GetModConflicts(ByVal Mod1 As [Mod], ByVal Mod2 As [Mod]) As String()
        If CanModsConflict(Mod1, Mod2) Then
            Dim Conflicts As New List(Of String)

            For Each FilePath In Mod1.CustomFiles
                Dim OtherFilePath As String = Nothing
                ' HasCustomFile outputs Mod2's matching path, which may be written differently
                ' from Mod1's.
                If Mod2.HasCustomFile(FilePath, OtherFilePath) Then
                    ' Slashes are normalised and case is ignored before comparing. "art/car.p3d"
                    ' and "ART\car.p3d" count as the same and get the short message; otherwise
                    ' both paths are reported.
                    If String.Compare(FilePath.Replace("/", "\"), OtherFilePath.Replace("/", "\"), True, Globalization.CultureInfo.InvariantCulture) = 0 Then
                        Conflicts.Add(LanguageLocalisation.ApplyFormat("The file '{0}'.", OtherFilePath))
                    Else
                        Conflicts.Add(LanguageLocalisation.ApplyFormat("The file '{0}' (with the file '{1}').", OtherFilePath, FilePath))
                    End If
                End If
            Next

            For Each CarName In Mod1.CustomCarNames
                If Mod2.CustomCarNames.Contains(CarName) Then _
                    Conflicts.Add(LanguageLocalisation.ApplyFormat("The custom car name '{0}'.", CarName))
            Next

            For Each CarIndex In Mod1.CustomCarIndices
                If Mod2.CustomCarIndices.Contains(CarIndex) Then _
                    Conflicts.Add(LanguageLocalisation.ApplyFormat("The custom car index {0}.", CarIndex.ToString()))
            Next

            For Each Level In Mod1.CustomSkinPreviewAnimationLevels
                If Mod2.CustomSkinPreviewAnimationLevels.Contains(Level) Then _
                    Conflicts.Add(LanguageLocalisation.ApplyFormat("The skin preview animation for {0}.", DalnoZo.Radical.Simpsons.HitAndRun.Util.FormatLevel(Level, False)))
            Next

            For Each Level In Mod1.CustomTerraFileLevels
                If Mod2.CustomTerraFileLevels.Contains(Level) Then _
                    Conflicts.Add(LanguageLocalisation.ApplyFormat("The terra file for {0}.", DalnoZo.Radical.Simpsons.HitAndRun.Util.FormatLevel(Level, False)))
            Next

            ' Only one mod can supply the screenshot sound, so two mods that both set
            ' ScreenshotTaken conflict.
            If Mod1.ScreenshotTaken AndAlso Mod2.ScreenshotTaken Then _
                Conflicts.Add(LanguageLocalisation.Apply("The screenshot taken sound."))

            If Conflicts.Count > 0 Then Return Conflicts.ToArray()
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Compares NewMod against every other enabled loaded mod, skipping NewMod itself by reference.
    ''' Each result holds the other mod and its conflict messages.
    ''' </summary>
    Public Function GetConflictingMods(ByVal NewMod As [Mod]) As ConflictingMod()
        Dim Conflicting As New List(Of ConflictingMod)

        For Each kvp In LoadedMods
            If kvp.Value IsNot NewMod AndAlso kvp.Value.IsEnabled() Then
                Dim Conflicts = GetModConflicts(NewMod, kvp.Value)
                If Conflicts IsNot Nothing Then _
                    Conflicting.Add(New ConflictingMod(kvp.Value, Conflicts))
            End If
        Next

        Return Conflicting.ToArray()
    End Function

    ''' <summary>
    ''' Limit -1 means no limit. Swap comes from DoModsConflict and records which of the two mods
    ''' declared the conflict. DoModsConflict sets Swap whenever it returns True, so the value
    ''' stored with each entry is never stale.
    ''' </summary>
    Public Function GetUnsupportedMods(ByVal NewMod As [Mod], Optional ByVal Limit As Integer = -1) As UnsupportedMod()
        Dim Swap As Boolean
        Dim Unsupported As New List(Of UnsupportedMod)

        For Each kvp In LoadedMods
            If kvp.Value IsNot NewMod AndAlso kvp.Value.IsEnabled() AndAlso CanModsConflict(NewMod, kvp.Value) AndAlso DoModsConflict(NewMod, kvp.Value, Swap) Then
                Unsupported.Add(New UnsupportedMod(kvp.Value, Swap))
                ' The limit is checked after adding, so the loop stops as soon as the count
                ' reaches Limit.
                If Limit <> -1 AndAlso Unsupported.Count >= Limit Then Exit For
            End If
        Next

        Return Unsupported.ToArray()
    End Function

    Public Function GetFirstUnsupportedMod(ByVal NewMod As [Mod]) As UnsupportedMod
        Dim Unsupported = GetUnsupportedMods(NewMod, 1)
        ' A Limit of 1 gives at most one entry, so an empty array means no enabled mod conflicts
        ' with NewMod.
        If Unsupported.Count() < 1 Then Return Nothing
        Return Unsupported(0)
    End Function

    ''' <summary>
    ''' Returns Nothing and leaves Swap unchanged when there is no conflict.
    ''' </summary>
    Public Function GetFirstUnsupportedMod(ByVal NewMod As [Mod], ByRef Swap As Boolean) As [Mod]
        Dim Unsupported = GetFirstUnsupportedMod(NewMod)
        If Unsupported Is Nothing Then Return Nothing

        Swap = Unsupported.Swap
        Return Unsupported.Mod
    End Function

    ''' <summary>
    ''' IsIncludedCallback runs first, for every loaded mod, before the enabled and Main checks.
    ''' </summary>
    Public Function GetCurrentMainMods(ByVal IsIncludedCallback As Func(Of [Mod], Boolean), Optional ByVal Limit As Integer = -1) As [Mod]()
        Dim MainMods As New List(Of [Mod])

        For Each kvp In LoadedMods
            If IsIncludedCallback(kvp.Value) AndAlso kvp.Value.IsEnabled() AndAlso kvp.Value.Main Then
                MainMods.Add(kvp.Value)
                If Limit <> -1 AndAlso MainMods.Count >= Limit Then Exit For
            End If
        Next

        Return MainMods.ToArray()
    End Function

    ''' <summary>
    ''' Each enabled setting whose conditions are met adds "mod|name|type|value|", with every '|'
    ''' inside a field escaped by '\'. For example, a ticked TickBox "Fast" in mod "Cars" gives
    ''' "Cars|Fast|TickBox|1|". A setting of none of the six types still adds "mod|name|" with no
    ''' type or value.
    ''' </summary>
    Public Function GetModSettings(ByVal RequiredMods As List(Of [Mod]), ByVal GameEXEPath As String) As String
        Dim Settings As String = ""
        Dim m As [Mod]

        For Each m In RequiredMods
            For Each kvp In m.Settings
                If kvp.Value.IsEnabled() AndAlso Util.AreConditionsMet(kvp.Value, Me, GameEXEPath) Then
                    Settings = Settings & DalnoZo.Util.EscapeCharacters(m.InternalName, New Char() {"|"c}, "\"c) & "|" & DalnoZo.Util.EscapeCharacters(kvp.Value.Name, New Char() {"|"c}, "\"c) & "|"

                    ' IsAssignableFrom also matches derived types, so the first branch whose type
                    ' matches wins for a subclass.
                    If GetType([Mod].MultipleChoiceSetting).IsAssignableFrom(kvp.Value.GetType()) Then
                        Dim MultipleChoice = DirectCast(kvp.Value, [Mod].MultipleChoiceSetting)
                        ' Index comes from the callback or from the default for this game
                        ' executable. It selects both the option text and the Options2 value.
                        Dim Index As Integer = If(GetModMultipleChoiceSettingCallback(MultipleChoice), MultipleChoice.GetDefaultValue(GameEXEPath))

                        ' Text mode writes the chosen option's text under type "Text". Otherwise
                        ' the value comes from Options2, labelled "Integer" when Options2 has
                        ' values and "MultipleChoice" when it does not.
                        If MultipleChoice.Text Then
                            Settings = Settings & DalnoZo.Util.EscapeCharacters("Text", New Char() {"|"c}, "\"c) & "|"
                            Settings = Settings & DalnoZo.Util.EscapeCharacters(MultipleChoice.Options(Index), New Char() {"|"c}, "\"c) & "|"
                        Else
                            Settings = Settings & DalnoZo.Util.EscapeCharacters(If(MultipleChoice.Options2.HasValues(), "Integer", "MultipleChoice"), New Char() {"|"c}, "\"c) & "|"
                            ' Invariant culture keeps the output the same whatever the user's
                            ' locale.
                            Settings = Settings & DalnoZo.Util.EscapeCharacters(MultipleChoice.Options2.GetValue(Index).ToString(Globalization.CultureInfo.InvariantCulture), New Char() {"|"c}, "\"c) & "|"
                        End If
                    ElseIf GetType([Mod].TickBoxSetting).IsAssignableFrom(kvp.Value.GetType()) Then
                        Settings = Settings & DalnoZo.Util.EscapeCharacters("TickBox", New Char() {"|"c}, "\"c) & "|"
                        Dim TickBox = DirectCast(kvp.Value, [Mod].TickBoxSetting)
                        Dim Ticked As Boolean = If(GetModTickBoxSettingCallback(TickBox), TickBox.DefaultValue)
                        Settings = Settings & DalnoZo.Util.EscapeCharacters(If(Ticked, "1", "0"), New Char() {"|"c}, "\"c) & "|"
                    ElseIf GetType([Mod].NumberSetting).IsAssignableFrom(kvp.Value.GetType()) Then
                        Settings = Settings & DalnoZo.Util.EscapeCharacters("Number", New Char() {"|"c}, "\"c) & "|"
                        Dim Number = DirectCast(kvp.Value, [Mod].NumberSetting)
                        ' The invariant culture gives a '.' decimal point, so 1.5 is written "1.5"
                        ' and never "1,5".
                        Dim NumberValue As Double = If(GetModNumberSettingCallback(Number), Number.DefaultValue)
                        Settings = Settings & DalnoZo.Util.EscapeCharacters(NumberValue.ToString(Globalization.CultureInfo.InvariantCulture), New Char() {"|"c}, "\"c) & "|"
                    ElseIf GetType([Mod].IntegerSetting).IsAssignableFrom(kvp.Value.GetType()) Then
                        Settings = Settings & DalnoZo.Util.EscapeCharacters("Integer", New Char() {"|"c}, "\"c) & "|"
                        Dim Int = DirectCast(kvp.Value, [Mod].IntegerSetting)
                        Dim IntValue As Long = If(GetModIntegerSettingCallback(Int), Int.DefaultValue)
                        Settings = Settings & DalnoZo.Util.EscapeCharacters(IntValue.ToString(Globalization.CultureInfo.InvariantCulture), New Char() {"|"c}, "\"c) & "|"
                    ElseIf GetType([Mod].TextSetting).IsAssignableFrom(kvp.Value.GetType()) Then
                        Settings = Settings & DalnoZo.Util.EscapeCharacters("Text", New Char() {"|"c}, "\"c) & "|"
                        Dim Text = DirectCast(kvp.Value, [Mod].TextSetting)
                        Dim TextValue As String = If(GetModTextSettingCallback(Text), Text.DefaultValue)
                        Settings = Settings & DalnoZo.Util.EscapeCharacters(TextValue, New Char() {"|"c}, "\"c) & "|"
                    ElseIf GetType([Mod].ColourSetting).IsAssignableFrom(kvp.Value.GetType()) Then
                        ' Colours are written under the "Integer" type.
                        Settings = Settings & DalnoZo.Util.EscapeCharacters("Integer", New Char() {"|"c}, "\"c) & "|"
                        Dim Colour = DirectCast(kvp.Value, [Mod].ColourSetting)
                        Dim ColourValue As System.Drawing.Color = If(GetModColourSettingCallback(Colour), Colour.DefaultValue)
                        ' ToArgb returns a signed Int32; passing its bytes through ToUInt32 writes
                        ' the same bits as an unsigned number. Opaque white is -1 from ToArgb and
                        ' is written as 4294967295.
                        Settings = Settings & DalnoZo.Util.EscapeCharacters(BitConverter.ToUInt32(BitConverter.GetBytes(ColourValue.ToArgb()), 0).ToString(Globalization.CultureInfo.InvariantCulture), New Char() {"|"c}, "\"c) & "|"
                    End If
                End If
            Next
        Next

        Return Settings
    End Function

    ''' <summary>
    ''' Returns False only when GameVersion is one of the four listed versions and the resource does
    ''' not support it. Any other GameVersion value passes.
    ''' </summary>
    Public Shared Function CheckSupport(ByVal GameVersion As GameVersion, ByVal Resource As Resource) As Boolean
        If Not Resource.SupportsDemo AndAlso GameVersion = GameVersion.Demo Then Return False
        If Not Resource.SupportsEnglish AndAlso GameVersion = GameVersion.English Then Return False
        If Not Resource.SupportsInternational AndAlso GameVersion = GameVersion.International Then Return False
        If Not Resource.SupportsBestSellerSeries AndAlso GameVersion = GameVersion.BestSellerSeries Then Return False

        CheckSupport = True
    End Function

    ''' <summary>
    ''' Fills the two output lists with the hacks and mods that do not support GameVersion. An
    ''' unsupported hack named "HackSupport" throws at once, leaving the lists partly filled and the
    ''' mods unchecked.
    ''' </summary>
    Public Sub CheckSupport(ByVal GameVersion As GameVersion, _
                            ByVal RequiredHacks As List(Of Hack), ByVal RequiredMods As List(Of [Mod]), _
                            ByVal UnsupportingHacks As List(Of Hack), ByVal UnsupportingMods As List(Of [Mod]))

        'Check if hacks are running on the wrong version
        For Each h In RequiredHacks
            If Not CheckSupport(GameVersion, h) Then
                If h.HasInternalName("HackSupport") Then
                    Throw New Exception(LanguageLocalisation.ApplyFormat("The {0} is not supported.", DalnoZo.Radical.Simpsons.HitAndRun.Util.GetVersionName(GameVersion)))
                Else
                    UnsupportingHacks.Add(h)
                End If
            End If
        Next

        'Check if mods are running on the wrong version
        For Each m In RequiredMods
            ' Mods pass through the same Resource check as hacks.
            If Not CheckSupport(GameVersion, m) Then _
                UnsupportingMods.Add(m)
        Next
    End Sub

    ''' <summary>
    ''' Framework mods are never returned. ExcludedMods must not be Nothing, because Contains is
    ''' called on it. Results follow LoadedMods enumeration order, so AddRequiredMod's choice of the
    ''' first enabled candidate depends on that order.
    ''' </summary>
    Public Function GetModsFromInternalName(ByVal InternalName As String, ByVal ExcludedMods As [Mod](), ByVal IncludeNonEnabled As Boolean) As [Mod]()
        Dim Mods As New List(Of [Mod])

        For Each kvp In LoadedMods
            If Not kvp.Value.Framework Then
                If IncludeNonEnabled OrElse kvp.Value.IsEnabled() Then
                    If kvp.Value.HasInternalName(InternalName) AndAlso Not ExcludedMods.Contains(kvp.Value) Then _
                        Mods.Add(kvp.Value)
                End If
            End If
        Next

        Return Mods.ToArray()
    End Function

    ''' <summary>
    ''' Returns the first framework with the name, skipping IgnoredFramework by reference, or
    ''' Nothing if no framework matches.
    ''' </summary>
    Public Function GetFrameworkFromInternalName(ByVal InternalName As String, ByVal IgnoredFramework As [Mod]) As [Mod]
        For Each kvp In LoadedMods
            If kvp.Value.Framework Then
                If IgnoredFramework Is Nothing OrElse kvp.Value IsNot IgnoredFramework Then
                    If kvp.Value.HasInternalName(InternalName) Then Return kvp.Value
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' The three named-hack rules apply only when LauncherRequire is set.
    ''' CommandLineArgumentRequires is checked either way. Argument matching uses List.Contains, so
    ''' it is case-sensitive, and UnknownArguments must not be Nothing.
    ''' </summary>
    Public Function IsHackRequiredByLauncher(ByVal Hack As Hack, ByVal ScreenshotsPath As String, ByVal CustomSavedGamesPath As String, ByVal CustomSettingsPath As String, _
                                             ByVal CrashesPath As String, ByVal DPIAware As Boolean, ByVal VisualStyles As Boolean, ByVal UnknownArguments As List(Of String)) As Boolean
        If Hack.LauncherRequire Then
            If Hack.HasInternalName("CustomFiles") Then
                If CustomSavedGamesPath IsNot Nothing OrElse CustomSettingsPath IsNot Nothing Then Return True
            End If

            If Hack.HasInternalName("HackSupport") Then
                If CrashesPath IsNot Nothing Then Return True
                If DPIAware Then Return True
                If VisualStyles Then Return True
            End If

            ' Multiplayer super sprint needs this hack only while a mod keyed "Multiplayer" is
            ' loaded and enabled.
            If Hack.HasInternalName("UnlockBonusGame") AndAlso UnknownArguments.Contains("-multiplayersupersprint") Then
                Dim Multiplayer As [Mod] = Nothing
                If LoadedMods.TryGetValue("Multiplayer", Multiplayer) AndAlso Multiplayer.IsEnabled() Then Return True
            End If
        End If

        For Each Argument In Hack.CommandLineArgumentRequires
            If UnknownArguments.Contains(Argument) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Adds prerequisites before the hack that needs them. If A requires B and B requires C, the
    ''' list becomes C, B, A. A hack already in the list is skipped together with its requirements.
    ''' </summary>
    Private Sub AddRequiredHack(ByVal RequiredHacks As List(Of Hack), ByVal Hack As Hack)
        If Not RequiredHacks.Contains(Hack) Then
            For Each h In Hack.RequiredHacks
                AddRequiredHack(RequiredHacks, h)
            Next

            RequiredHacks.Add(Hack)
        End If
    End Sub

    ''' <summary>
    ''' Swap False means ThisMod caused the conflict; True means OtherMod did. The order of checks
    ''' decides which side is reported when both apply. Swap is only assigned when returning True.
    ''' </summary>
    Public Function DoModsConflict(ByVal ThisMod As [Mod], ByVal OtherMod As [Mod], ByRef Swap As Boolean) As Boolean
        For Each Name In ThisMod.ConflictingMods
            If OtherMod.HasInternalName(Name) Then
                Swap = False
                Return True
            End If
        Next

        For Each Name In OtherMod.ConflictingMods
            If ThisMod.HasInternalName(Name) Then
                Swap = True
                Return True
            End If
        Next

        ' Two mods that share any internal name conflict, and ThisMod is reported first.
        For Each Name In ThisMod.InternalNames
            If OtherMod.HasInternalName(Name) Then
                Swap = False
                Return True
            End If
        Next

        ' An exclusive mod conflicts with every mod it does not list as supported or required,
        ' checked by the other mod's InternalName with case ignored.
        If ThisMod.Exclusive AndAlso Not ThisMod.SupportedMods.Contains(OtherMod.InternalName, StringComparer.OrdinalIgnoreCase) AndAlso Not ThisMod.RequiredMods.Contains(OtherMod.InternalName, StringComparer.OrdinalIgnoreCase) Then
            Swap = False
            Return True
        ElseIf OtherMod.Exclusive AndAlso Not OtherMod.SupportedMods.Contains(ThisMod.InternalName, StringComparer.OrdinalIgnoreCase) AndAlso Not OtherMod.RequiredMods.Contains(ThisMod.InternalName, StringComparer.OrdinalIgnoreCase) Then
            Swap = True
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Unless IgnoreModConflicts is set, the mod is first checked against the list, then against
    ''' enabled loaded mods. Then its frameworks, required mods and supported mods are added
    ''' recursively, and finally the mod itself, so dependencies always come before dependants. With
    ''' IgnoreModConflicts, missing required mods are skipped silently.
    ''' </summary>
    Private Sub AddRequiredMod(ByVal RequiredMods As List(Of [Mod]), ByVal [Mod] As [Mod], ByVal IgnoreModConflicts As Boolean, ByVal IsEnabledCallback As Func(Of [Mod], Boolean))
        If Not RequiredMods.Contains([Mod]) Then
            If Not IgnoreModConflicts Then
                Dim Swap As Boolean
                For Each RequiredMod In RequiredMods
                    ' Swap puts the mod that declared the conflict first in the exception.
                    If DoModsConflict([Mod], RequiredMod, Swap) Then
                        Dim FirstMod, SecondMod As [Mod]
                        If Swap Then
                            FirstMod = RequiredMod
                            SecondMod = [Mod]
                        Else
                            FirstMod = [Mod]
                            SecondMod = RequiredMod
                        End If
                        Throw New ModConflictException(FirstMod, SecondMod)
                    End If
                Next

                ' This checks file and name clashes against loaded mods that are enabled by their
                ' own IsEnabled, not by IsEnabledCallback. It checks only this mod; each
                ' dependency is checked in its own recursive call.
                Dim Conflicting = GetConflictingMods([Mod])
                If Conflicting.Length > 0 Then _
                    Throw New ModConflictException([Mod], Conflicting(0).Mod)
            End If

            For Each Framework In [Mod].RequiredFrameworks
                AddRequiredMod(RequiredMods, Framework, IgnoreModConflicts, IsEnabledCallback)
            Next

            For Each Name In [Mod].RequiredMods
                ' Disabled mods are included so that a requirement that exists but is switched off
                ' gets its own error message.
                Dim Mods = GetModsFromInternalName(Name, New [Mod]() {}, True)
                If Mods.Count() > 0 Then
                    Dim EnabledMods As New List(Of [Mod])
                    For Each Candidate In Mods
                        If IsEnabledCallback(Candidate) Then EnabledMods.Add(Candidate)
                    Next

                    If EnabledMods.Count > 0 Then
                        AddRequiredMod(RequiredMods, EnabledMods(0), IgnoreModConflicts, IsEnabledCallback)
                    ElseIf Not IgnoreModConflicts Then
                        ' Names the first candidate found, even when several mods share the
                        ' internal name.
                        Throw New ModLaunchException(LanguageLocalisation.ApplyFormat("'{0}' requires the mod '{1}' to be enabled.", [Mod].ToString(), Mods(0).ToString()))
                    End If
                ElseIf Not IgnoreModConflicts Then
                    Throw New ModLaunchException(LanguageLocalisation.ApplyFormat("'{0}' requires the mod '{1}'.", [Mod].ToString(), Name))
                End If
            Next

            ' Supported mods are added only if an enabled one exists; a missing or disabled
            ' supported mod never throws.
            For Each Name In [Mod].SupportedMods
                Dim Mods = GetModsFromInternalName(Name, New [Mod]() {}, True)
                If Mods.Count() > 0 Then
                    Dim EnabledMods As New List(Of [Mod])
                    For Each Candidate In Mods
                        If IsEnabledCallback(Candidate) Then EnabledMods.Add(Candidate)
                    Next

                    If EnabledMods.Count > 0 Then _
                        AddRequiredMod(RequiredMods, EnabledMods(0), IgnoreModConflicts, IsEnabledCallback)
                End If
            Next

            ' Added last, so a mod met again while its dependencies are being added is not yet in
            ' the list and passes the Contains check.
            RequiredMods.Add([Mod])
        End If
    End Sub

End Class
