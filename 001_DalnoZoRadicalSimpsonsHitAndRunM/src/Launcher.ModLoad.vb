' Loads a mod's metadata and then works out its runtime details from the mod's files: timestamps
' and size, checks that declared required hacks match the files present, a Language setting built
' from CustomText INI files, the custom-file list, level and car lists, and icons. Load is the
' entry point, and it does nothing further when LoadMeta reports failure. The CustomFiles list it
' fills is what HasCustomFile later matches paths against, using the owning Launcher's extension
' redirections. Icons live in the Icons dictionary keyed by pixel width. GetIcon picks from it,
' GenerateRecommendedIconSizes adds scaled copies, and Dispose releases them.
Imports System.Drawing
Imports System.Globalization
Imports System.Text
Imports System.Windows.Forms
Imports DalnoZo.Radical.Simpsons.HitAndRun

Partial Public Class Launcher
    Implements IDisposable

    Partial Public Class [Mod]
        Inherits Resource
        Implements IDisposable

        ''' <summary>
        ''' Returns False only when LoadMeta fails. Every consistency problem is raised as an
        ''' exception with a localised message instead, so the first failing check stops the load.
        ''' </summary>
        Public Function Load(ByVal FileSystem As FileSystem, ByVal MetaFile As INIFile, ByVal MiscellaneousSection As INIFile.Section, ByVal IgnoreDisabled As Boolean, ByVal IgnoreRequiredHacks As Boolean, ByVal ScanFilesMode As ScanFilesMode) As Boolean
            ' Cleared before anything else so a repeated call does not keep values from an earlier
            ' load.
            NewestFilePath = Nothing
            Size = 0
            If LoadMeta(MetaFile, MiscellaneousSection, IgnoreDisabled, IgnoreRequiredHacks) Then
                ' Compiled mods and hacks are a single file at Path, so their timestamp and length
                ' come from that file. A folder mod is either scanned file by file or just given
                ' the directory's write time.
                If Compiled OrElse Hack IsNot Nothing Then
                    DateModified = IO.File.GetLastWriteTime(Path)
                    Size = FileLen(Path)
                ElseIf ScanFilesMode <> Launcher.ScanFilesMode.None Then
                    ' Cleared here so the scan can fill it in. ScanModFiles gets True only for
                    ' ScanFilesMode.All.
                    DateModified = Nothing
                    ScanModFiles(ScanFilesMode = Launcher.ScanFilesMode.All, MainCompileSection)
                Else
                    DateModified = IO.Directory.GetLastWriteTime(Path)
                End If

                ' With IgnoreRequiredHacks set, the whole block is skipped: no file checks,
                ' language setting, custom files, levels or cars.
                If Not IgnoreRequiredHacks Then
                    Dim Optional_ As Boolean
                    Dim RequiredCustomFiles As Boolean = RequiresHackOrMod("CustomFiles")
                    ' Optional_ comes back True when Screenshots is only a supported mod rather
                    ' than a required one. It is read again further down when deciding
                    ' ScreenshotTaken.
                    Dim RequiredCustomScreenshots As Boolean = RequiresHackOrMod("Screenshots", Optional_)
                    Dim RequiredCustomHeadlights As Boolean = RequiresHackOrMod("CustomHeadlights")
                    Dim RequiredCustomSkinPreviewAnimations As Boolean = RequiresHackOrMod("CustomSkinPreviewAnimations")
                    Dim RequiredCustomTerraFiles As Boolean = RequiresHackOrMod("CustomTerraFiles")
                    Dim RequiredCustomText As Boolean = RequiresHackOrMod("CustomText")
                    Dim RequiredLuaScriptSupport As Boolean = RequiresHackOrMod("LuaScriptSupport")
                    Dim RequiredCustomCarSupport As Boolean = RequiresHackOrMod("CustomCarSupport")
                    ' The file-versus-declaration checks run only on uncompiled mods.
                    If Not Compiled Then
                        If Hack Is Nothing Then Launcher.CheckModFileConditions(FileSystem, Me)
                        ' A Resources folder is allowed only if CustomFiles or LuaScriptSupport is
                        ' required, the mod is a framework, or it requires at least one mod or
                        ' framework.
                        If Not RequiredCustomFiles AndAlso Not RequiredLuaScriptSupport AndAlso Not Framework AndAlso RequiredMods.Count < 1 AndAlso RequiredFrameworks.Count < 1 AndAlso FileSystem.Exists("Resources", False, True, False, False) Then Throw New Exception(LanguageLocalisation.ApplyFormat("A folder named '{0}' exists but '{1}' is not specified as a required hack, the mod is not a framework and the mod does not require other mods.", "Resources", "CustomFiles"))
                        If Not RequiredCustomHeadlights AndAlso FileSystem.Exists("CustomHeadlights.ini", True, False, False, False) Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' exists but '{1}' is not specified as a required hack.", "CustomHeadlights.ini", "CustomHeadlights"))
                        If Not RequiredCustomText AndAlso FileSystem.Exists("CustomText.ini", True, False, False, False) Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' exists but '{1}' is not specified as a required hack.", "CustomText.ini", "CustomText"))
                        ' A mod may supply CustomText as a single INI or as a folder of
                        ' per-language INIs, but not both.
                        If FileSystem.Exists("CustomText.ini", True, False, False, False) AndAlso FileSystem.Exists("CustomText", False, True, False, False) Then Throw New Exception(LanguageLocalisation.ApplyFormat("Both '{0}' and a folder named '{1}' exist.", "CustomText.ini", "CustomText"))
                        ' Requiring CustomFiles needs at least one of these four entries to exist.
                        If RequiredCustomFiles AndAlso Not FileSystem.Exists("CustomFiles.ini", True, False, False, False) AndAlso Not FileSystem.Exists("CustomFiles.lua", True, False, False, False) AndAlso Not FileSystem.Exists("CustomFiles", False, True, False, False) AndAlso Not FileSystem.Exists("AdditionalFiles", False, True, False, False) Then Throw New Exception(LanguageLocalisation.ApplyFormat("Neither '{0}', '{1}', a folder named '{2}' or a folder named '{3}' exist but '{4}' is specified as a required hack.", "CustomFiles.ini", "CustomFiles.lua", "CustomFiles", "AdditionalFiles", "CustomFiles"))
                        ' Exempt when the mod is LuaScriptSupport itself or requires it.
                        If InternalName <> "LuaScriptSupport" AndAlso Not RequiredLuaScriptSupport AndAlso RequiredCustomHeadlights AndAlso Not FileSystem.Exists("CustomHeadlights.ini", True, False, False, False) Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' does not exist but '{1}' is specified as a required hack.", "CustomHeadlights.ini", "CustomHeadlights"))
                        ' Throws only when all of these hold: CustomText is required,
                        ' CustomText.ini is missing, the mod has no TextNames internal name, and
                        ' there is no CustomText folder.
                        If (RequiredCustomText AndAlso Not FileSystem.Exists("CustomText.ini", True, False, False, False) AndAlso Not HasInternalName("TextNames")) And Not FileSystem.Exists("CustomText", False, True, False, False) Then Throw New Exception(LanguageLocalisation.ApplyFormat("Neither '{0}' or a folder named '{1}' exist but '{2}' is specified as a required hack.", "CustomText.ini", "CustomText", "CustomText"))
                    End If
                    If RequiredCustomText Then
                        ' Each CustomText/<name>.ini becomes one option of a Language setting. The
                        ' extension test ignores case, so "EN.INI" gives the option "EN".
                        If FileSystem.Exists("CustomText", False, True, False, False) Then
                            Dim Setting As New [Mod].LanguageSetting(Me, DefaultLanguage, DefaultLanguageFrench, DefaultLanguageGerman, DefaultLanguageSpanish)
                            Setting.Title = LanguageLocalisation.ApplyControl("Language")
                            Setting.ToolTip = Nothing
                            Dim I As Int32 = 0
                            For Each Entry As String In FileSystem.GetEntries("CustomText", False, False)
                                If String.Compare(IO.Path.GetExtension(Entry), ".ini", True, CultureInfo.InvariantCulture) = 0 Then
                                    Entry = IO.Path.GetFileNameWithoutExtension(Entry)
                                    Setting.Options.Add(Entry)
                                    Dim Meta As New INIFile
                                    Using Reader As New IO.StreamReader(FileSystem.Open("CustomText/" + Entry + ".ini", True, False, False, False), Encoding.Default)
                                        Meta.Load(Reader, INIFile.DuplicatePropertyKeyAction.Duplicate, INIFile.DuplicateSectionNameAction.Duplicate, False, False, True, False, True, True, True, True)
                                    End Using
                                    Dim MetaMiscellaneousSection As INIFile.Section = Meta.GetSection("Miscellaneous", False, False)
                                    If MetaMiscellaneousSection IsNot Nothing Then
                                        Dim TitleProperty As INIFile.Section.Property = MetaMiscellaneousSection.GetProperty("Title", False, False)
                                        If TitleProperty IsNot Nothing Then
                                            ' An optional Title in the language file's
                                            ' Miscellaneous section is kept as that option's
                                            ' display title.
                                            LanguageTitles.Add(Entry, TitleProperty.Value)
                                        End If
                                    End If
                                    I += 1
                                End If
                            Next
                            If Setting.Options.Count <= 0 Then
                                Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' folder contains no INI files.", "CustomText"))
                            End If
                            ' Each declared default language must name one of the INI files,
                            ' ignoring case. For example, DefaultLanguageFrench=fr matches
                            ' CustomText/FR.ini.
                            If DefaultLanguage IsNot Nothing AndAlso Not Setting.Options.Contains(DefaultLanguage, StringComparer.OrdinalIgnoreCase) Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section has '{1}' property value not matching the name of any INI file in the '{2}' folder.", "Miscellaneous", "DefaultLanguage", "CustomText"))
                            If DefaultLanguageFrench IsNot Nothing AndAlso Not Setting.Options.Contains(DefaultLanguageFrench, StringComparer.OrdinalIgnoreCase) Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section has '{1}' property value not matching the name of any INI file in the '{2}' folder.", "Miscellaneous", "DefaultLanguageFrench", "CustomText"))
                            If DefaultLanguageGerman IsNot Nothing AndAlso Not Setting.Options.Contains(DefaultLanguageGerman, StringComparer.OrdinalIgnoreCase) Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section has '{1}' property value not matching the name of any INI file in the '{2}' folder.", "Miscellaneous", "DefaultLanguageGerman", "CustomText"))
                            If DefaultLanguageSpanish IsNot Nothing AndAlso Not Setting.Options.Contains(DefaultLanguageSpanish, StringComparer.OrdinalIgnoreCase) Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section has '{1}' property value not matching the name of any INI file in the '{2}' folder.", "Miscellaneous", "DefaultLanguageSpanish", "CustomText"))
                            ' Registered by name and also inserted at position 0 of the first
                            ' group on the first settings page, so Language is listed first.
                            Settings.Add(Setting.Name, Setting)
                            GetFirstSettingPage(True).GetGroup(Nothing, True, True).Settings.Insert(0, Setting)
                        ElseIf Not Compiled Then
                            If DefaultLanguage IsNot Nothing Then Throw New Exception(LanguageLocalisation.ApplyFormat("A folder named '{0}' does not exist but '{1}' section has '{2}' property.", "CustomText", "Miscellaneous", "DefaultLanguage"))
                            If DefaultLanguageFrench IsNot Nothing Then Throw New Exception(LanguageLocalisation.ApplyFormat("A folder named '{0}' does not exist but '{1}' section has '{2}' property.", "CustomText", "Miscellaneous", "DefaultLanguageFrench"))
                            If DefaultLanguageGerman IsNot Nothing Then Throw New Exception(LanguageLocalisation.ApplyFormat("A folder named '{0}' does not exist but '{1}' section has '{2}' property.", "CustomText", "Miscellaneous", "DefaultLanguageGerman"))
                            If DefaultLanguageSpanish IsNot Nothing Then Throw New Exception(LanguageLocalisation.ApplyFormat("A folder named '{0}' does not exist but '{1}' section has '{2}' property.", "CustomText", "Miscellaneous", "DefaultLanguageSpanish"))
                        End If
                    Else
                        If DefaultLanguage IsNot Nothing Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section has '{1}' property but '{2}' is not specified as a required hack.", "Miscellaneous", "DefaultLanguage", "CustomText"))
                        If DefaultLanguageFrench IsNot Nothing Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section has '{1}' property but '{2}' is not specified as a required hack.", "Miscellaneous", "DefaultLanguageFrench", "CustomText"))
                        If DefaultLanguageGerman IsNot Nothing Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section has '{1}' property but '{2}' is not specified as a required hack.", "Miscellaneous", "DefaultLanguageGerman", "CustomText"))
                        If DefaultLanguageSpanish IsNot Nothing Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section has '{1}' property but '{2}' is not specified as a required hack.", "Miscellaneous", "DefaultLanguageSpanish", "CustomText"))
                    End If
                    If RequiredCustomFiles Then
                        ' This local Path hides the mod's own Path property until the end of the
                        ' block, so here it holds only relative names.
                        Dim Path As String = "CustomFiles"
                        ' The CustomFiles folder is walked only when the mod is compiled or file
                        ' scanning is on. CustomFiles.ini below is read either way.
                        If Compiled OrElse ScanFilesMode <> Launcher.ScanFilesMode.None Then
                            If FileSystem.Exists(Path, False, True, False, False) Then AddCustomFiles(FileSystem, Path, Nothing, FileSystem.Exists("CustomText", False, True, False, False), ScanFilesMode = Launcher.ScanFilesMode.All OrElse Compiled, MainCompileSection)
                        End If
                        Path = "CustomFiles.ini"
                        If FileSystem.Exists(Path, True, False, False, False) Then
                            Dim Meta As New INIFile
                            Using Reader As New IO.StreamReader(FileSystem.Open(Path, True, False, False, False), Encoding.Default)
                                Meta.Load(Reader, INIFile.DuplicatePropertyKeyAction.Duplicate, INIFile.DuplicateSectionNameAction.Duplicate, False, False, True, False, True, True, True, True)
                            End Using
                            Dim MetaMiscellaneousSection As INIFile.Section = Meta.GetSection("Miscellaneous", False, False)
                            If MetaMiscellaneousSection IsNot Nothing Then
                                Dim CustomFileProperty As INIFile.Section.Property = MetaMiscellaneousSection.GetProperty("OccludedPath", False, False)
                                ' OccludedPath and ReadOnly may repeat. The loop follows the chain
                                ' of duplicate keys so every value lands in CustomFiles.
                                Do While CustomFileProperty IsNot Nothing
                                    CustomFiles.Add(CustomFileProperty.Value)
                                    CustomFileProperty = CustomFileProperty.GetNextDuplicateProperty(False)
                                Loop
                                Dim ReadOnlyPathProperty As INIFile.Section.Property = MetaMiscellaneousSection.GetProperty("ReadOnly", False, False)
                                Do While ReadOnlyPathProperty IsNot Nothing
                                    CustomFiles.Add(ReadOnlyPathProperty.Value)
                                    ReadOnlyPathProperty = ReadOnlyPathProperty.GetNextDuplicateProperty(False)
                                Loop
                            End If
                            Dim PathRedirectionSection As INIFile.Section = Meta.GetSection("PathRedirections", False, False)
                            If PathRedirectionSection IsNot Nothing Then
                                ' For redirections and handlers, the property keys (not the
                                ' values) are the paths recorded as custom files.
                                For Each CustomFileProperty As INIFile.Section.Property In PathRedirectionSection.Properties
                                    CustomFiles.Add(CustomFileProperty.Key)
                                Next
                            End If
                            Dim PathHandlerSection As INIFile.Section = Meta.GetSection("PathHandlers", False, False)
                            If PathHandlerSection IsNot Nothing Then
                                For Each CustomFileProperty As INIFile.Section.Property In PathHandlerSection.Properties
                                    CustomFiles.Add(CustomFileProperty.Key)
                                Next
                            End If
                        End If
                    End If
                    ' Only a strict requirement counts. A mod that merely supports Screenshots
                    ' never sets ScreenshotTaken, even if the sound file is present.
                    If RequiredCustomScreenshots AndAlso Not Optional_ Then
                        If FileSystem.Exists("ScreenshotTaken.wav", True, False, False, False) Then ScreenshotTaken = True
                    End If
                    ' Skipped for the mod whose internal name is CustomCharacterSupport, compared
                    ' ignoring case.
                    If RequiredCustomSkinPreviewAnimations AndAlso Not String.Equals(InternalName, "CustomCharacterSupport", StringComparison.OrdinalIgnoreCase) Then
                        Dim Meta As New INIFile
                        Using Reader As New IO.StreamReader(FileSystem.Open("CustomSkinPreviewAnimations.ini", True, False, False, False), Encoding.Default)
                            Meta.Load(Reader, INIFile.DuplicatePropertyKeyAction.Duplicate, INIFile.DuplicateSectionNameAction.Duplicate, False, False, True, False, True, True, True, True)
                        End Using
                        Dim MetaMiscellaneousSection As INIFile.Section = Meta.GetSection("Miscellaneous", False, False)
                        If MetaMiscellaneousSection IsNot Nothing Then
                            Dim Value As Int32
                            For Each Element As INIFile.Section.Property In MetaMiscellaneousSection.Properties
                                ' Only keys that parse as invariant-culture integers are recorded
                                ' as levels. Other keys and all values are ignored.
                                If Int32.TryParse(Element.Key, NumberStyles.Integer, CultureInfo.InvariantCulture, Value) Then CustomSkinPreviewAnimationLevels.Add(Value)
                            Next
                        End If
                    End If
                    If RequiredCustomTerraFiles Then
                        Dim Meta As New INIFile
                        Using Reader As New IO.StreamReader(FileSystem.Open("CustomTerraFiles.ini", True, False, False, False), Encoding.Default)
                            Meta.Load(Reader, INIFile.DuplicatePropertyKeyAction.Duplicate, INIFile.DuplicateSectionNameAction.Duplicate, False, False, True, False, True, True, True, True)
                        End Using
                        Dim MetaMiscellaneousSection As INIFile.Section = Meta.GetSection("Miscellaneous", False, False)
                        If MetaMiscellaneousSection IsNot Nothing Then
                            Dim Value As Int32
                            For Each Element As INIFile.Section.Property In MetaMiscellaneousSection.Properties
                                If Int32.TryParse(Element.Key, NumberStyles.Integer, CultureInfo.InvariantCulture, Value) Then CustomTerraFileLevels.Add(Value)
                            Next
                        End If
                    End If
                    If RequiredCustomCarSupport Then
                        Dim Meta As New INIFile
                        Using Reader As New IO.StreamReader(FileSystem.Open("CustomCarSupport.ini", True, False, False, False), Encoding.Default)
                            Meta.Load(Reader, INIFile.DuplicatePropertyKeyAction.Duplicate, INIFile.DuplicateSectionNameAction.Duplicate, False, False, True, False, True, True, True, True)
                        End Using
                        ' Each section is one car. A name outside Util.CarModels counts as a
                        ' custom car.
                        For Each Section As INIFile.Section In Meta.Sections
                            If Not DalnoZo.Radical.Simpsons.HitAndRun.Util.CarModels.Contains(Section.Name) Then CustomCarNames.Add(Section.Name)
                            Dim IndexProperty As INIFile.Section.Property = Section.GetProperty("Index", False, False)
                            Dim Value As Int32
                            ' An index counts as custom only if it parses, is not in
                            ' Util.CarIndices and is not Util.UnknownCarIndex.
                            If IndexProperty IsNot Nothing AndAlso IndexProperty.GetValue(Value) AndAlso Not DalnoZo.Radical.Simpsons.HitAndRun.Util.CarIndices.Contains(Value) AndAlso Value <> DalnoZo.Radical.Simpsons.HitAndRun.Util.UnknownCarIndex Then CustomCarIndices.Add(Value)
                            Section = Section.GetNextDuplicateSection(False)
                        Next
                    End If
                End If
                ' Hacks are single files, so their icon is taken from that file. Folder mods
                ' supply PNG images instead.
                If Hack IsNot Nothing Then
                    Dim SmallHandles(0) As IntPtr
                    Dim LargeHandles(0) As IntPtr
                    ' Asks for one icon at index 0 in both small and large sizes. A result of at
                    ' least 1 means something was extracted.
                    If ExtractIconEx(Path, 0, LargeHandles, SmallHandles, 1) >= 1 Then
                        Dim SmallIcon As Icon = Icon.FromHandle(SmallHandles(0))
                        Dim LargeIcon As Icon = Icon.FromHandle(LargeHandles(0))
                        ' ToBitmap copies the images into bitmaps keyed by the system's small and
                        ' large icon widths, so the native handles can be destroyed straight
                        ' after.
                        Icons.Add(SystemInformation.SmallIconSize.Width, New ModIcon(SystemInformation.SmallIconSize.Width, SmallIcon.ToBitmap, Nothing))
                        Icons.Add(SystemInformation.IconSize.Width, New ModIcon(SystemInformation.IconSize.Width, LargeIcon.ToBitmap, Nothing))
                        DestroyIcon(SmallIcon.Handle)
                        DestroyIcon(LargeIcon.Handle)
                    ElseIf Authors.Count = 1 AndAlso Authors(0).Name = "Morgan Tate" Then
                        Icons.Add(16, New ModIcon(16, My.Resources._16, Nothing))
                        Icons.Add(24, New ModIcon(24, My.Resources._24, Nothing))
                        Icons.Add(32, New ModIcon(32, My.Resources._32, Nothing))
                        Icons.Add(48, New ModIcon(48, My.Resources._48, Nothing))
                        Icons.Add(64, New ModIcon(64, My.Resources._64, Nothing))
                        Icons.Add(256, New ModIcon(256, My.Resources._256, Nothing))
                    End If
                Else
                    If FileSystem.Exists("Icons", False, True, False, False) Then
                        ' Entries must be files named "<N>.png" where N parses as an integer, and
                        ' that number is the icon's key. For example, "32.png" becomes key 32 and
                        ' must be 32×32 pixels. Other entries are skipped.
                        For Each Entry As String In FileSystem.GetEntries("Icons", False, False)
                            ' This local Size hides the mod's Size property inside the loop.
                            Dim Size As Int32
                            If FileSystem.Exists("Icons/" + Entry, True, False, False, False) AndAlso Entry.EndsWith(".png", True, CultureInfo.InvariantCulture) AndAlso Int32.TryParse(IO.Path.ChangeExtension(Entry, Nothing), NumberStyles.Integer, CultureInfo.InvariantCulture, Size) Then
                                Dim ImageObject As Image
                                ' The decoded image is copied into a new Bitmap so both the stream
                                ' and the source image can be closed. A GDI+ image loaded from a
                                ' stream otherwise needs that stream kept open.
                                Using iStream As IO.Stream = FileSystem.Open("Icons/" + Entry, True, False, False, False), Source As Image = Image.FromStream(iStream)
                                    ImageObject = New Bitmap(Source)
                                End Using
                                If ImageObject.Width <> Size OrElse ImageObject.Height <> Size Then ImageObject.Dispose() : Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' must have a width of {1} and a height of {2}.", "Icons/" + Entry, Size.ToString, Size.ToString))
                                ' The on-disk source path is kept only for uncompiled mods.
                                Icons.Add(Size, New ModIcon(Size, ImageObject, If(Compiled, Nothing, Path + "\Icons\" + Entry)))
                            End If
                        Next
                    ElseIf FileSystem.Exists("Icon.png", True, False, False, False) Then
                        Dim ImageObject As Image
                        Using iStream As IO.Stream = FileSystem.Open("Icon.png", True, False, False, False), Source As Image = Image.FromStream(iStream)
                            ImageObject = New Bitmap(Source)
                        End Using
                        If ImageObject.Width <> ImageObject.Height Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' must have the same width and height.", "Icon.png"))
                        Icons.Add(ImageObject.Width, New ModIcon(ImageObject.Width, ImageObject, If(Compiled, Nothing, Path + "\Icon.png")))
                    End If
                    ' Adds 16- and 32-pixel variants only when at least one icon was loaded,
                    ' because GenerateRecommendedIconSizes relies on GetIcon returning something.
                    If HasIcon() Then GenerateRecommendedIconSizes(False)
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Compile=True covers six sizes and Compile=False only 32 and 16. Icons must not be empty,
        ''' since GetIcon then returns Nothing.
        ''' </summary>
        Public Sub GenerateRecommendedIconSizes(ByVal Compile As Boolean)
            For Each Size As Int32 In If(Compile, {256, 64, 48, 32, 24, 16}, {32, 16})
                Dim Resource As ModIcon = GetIcon(Size)
                ' Any size is added by downscaling when the chosen icon is larger. Upscaling
                ' happens only for 16 and 32. For example, with just a 16 icon, GetIcon(32)
                ' returns it and a 32×32 copy is drawn. With just a 64 icon, GetIcon(32) returns
                ' it and a smaller 32×32 copy is drawn.
                If ((Size = 16 OrElse Size = 32) AndAlso Resource.Size < Size) OrElse Resource.Size > Size Then
                    Dim Bitmap As New Bitmap(Size, Size)
                    Using Canvas As Graphics = Graphics.FromImage(Bitmap)
                        Canvas.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
                        Canvas.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                        ' SourceCopy overwrites the fresh bitmap's pixels, alpha included, instead
                        ' of blending with them.
                        Canvas.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                        Canvas.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                        Canvas.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                        Canvas.DrawImage(Resource.Image, New RectangleF(0, 0, Size, Size))
                    End Using
                    Icons.Add(Size, New ModIcon(Size, Bitmap, Nothing))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the first entry, in the dictionary's enumeration order, whose key is at least
        ''' Size. If none qualifies it returns the last entry, and it returns Nothing when there are
        ''' no icons.
        ''' </summary>
        Public Function GetIcon(ByVal Size As Int32) As ModIcon
            If Icons.Values.Count > 0 Then
                For Each Element As KeyValuePair(Of Int32, ModIcon) In Icons
                    If Element.Key >= Size Then Return Element.Value
                Next
                Return Icons.Values.Last
            Else
                Return Nothing
            End If
        End Function

        Public Function HasIcon() As Boolean
            Return Icons.Count > 0
        End Function

        Private Function HasUnredirectedCustomFile(ByVal RelativePath As String, ByRef Found As String) As Boolean
            For Each CustomFile As String In CustomFiles
                If CustomFile.ToLower(CultureInfo.InvariantCulture).Replace("/", "\") Like RelativePath.ToLower(CultureInfo.InvariantCulture).Replace("/", "\") OrElse RelativePath.ToLower(CultureInfo.InvariantCulture).Replace("/", "\") Like CustomFile.ToLower(CultureInfo.InvariantCulture).Replace("/", "\") Then
                    Found = CustomFile
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Tries the path as given first. Then it tries the extensions its extension is redirected
        ''' to, the extensions that redirect to it, and those sources' other targets. For example,
        ''' if ".x" redirects to ".y" and ".z", a query for "f.y" also tries "f.x" and "f.z". Found
        ''' is set by the first match.
        ''' </summary>
        Public Function HasCustomFile(ByVal RelativePath As String, ByRef Found As String) As Boolean
            If HasUnredirectedCustomFile(RelativePath, Found) Then
                Return True
            Else
                Dim Extension As String = IO.Path.GetExtension(RelativePath)
                Dim List As List(Of String) = Nothing
                If Me.Launcher.RedirectedExtensionsBySource.TryGetValue(Extension, List) Then
                    For Each TargetExtension As String In List
                        If HasUnredirectedCustomFile(IO.Path.ChangeExtension(RelativePath, TargetExtension), Found) Then Return True
                    Next
                End If
                If Me.Launcher.RedirectedExtensionsByTarget.TryGetValue(Extension, List) Then
                    For Each SourceExtension As String In List
                        If HasUnredirectedCustomFile(IO.Path.ChangeExtension(RelativePath, SourceExtension), Found) Then Return True
                        Dim SourceTargetList As List(Of String) = Nothing
                        If Me.Launcher.RedirectedExtensionsBySource.TryGetValue(SourceExtension, SourceTargetList) Then
                            For Each SourceTargetExtension As String In SourceTargetList
                                ' Skips the query's own extension, which the first check already
                                ' tried.
                                If Not String.Equals(SourceTargetExtension, Extension, StringComparison.OrdinalIgnoreCase) AndAlso HasUnredirectedCustomFile(IO.Path.ChangeExtension(RelativePath, SourceTargetExtension), Found) Then Return True
                            Next
                        End If
                    Next
                End If
                Return False
            End If
        End Function

        ''' <summary>
        ''' AlwaysEnabled short-circuits, so the launcher's callback is consulted only for ordinary
        ''' mods.
        ''' </summary>
        Public Function IsEnabled() As Boolean
            Return AlwaysEnabled OrElse Launcher.IsModEnabledCallback.Invoke(Me)
        End Function

        ''' <summary>
        ''' The base class is checked first. After that, a listed required mod reports Optional
        ''' False and a listed supported mod reports Optional True. Both lists are compared ignoring
        ''' case.
        ''' </summary>
        Public Overrides Function RequiresHackOrMod(ByVal InternalName As String, ByRef [Optional] As Boolean) As Boolean
            If MyBase.RequiresHackOrMod(InternalName, [Optional]) Then
                Return True
            ElseIf RequiredMods.Contains(InternalName, StringComparer.OrdinalIgnoreCase) Then
                [Optional] = False
                Return True
            ElseIf SupportedMods.Contains(InternalName, StringComparer.OrdinalIgnoreCase) Then
                [Optional] = True
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Passes a literal for the ByRef flag, so the optional/required distinction is discarded.
        ''' </summary>
        Public Overloads Function RequiresHackOrMod(ByVal InternalName As String) As Boolean
            Return RequiresHackOrMod(InternalName, False)
        End Function

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Each icon is released only on an explicit Dispose, not from a finaliser
                    ' path. The flag is set either way, so repeat calls do nothing.
                    For Each Element As KeyValuePair(Of Int32, ModIcon) In Icons
                        Element.Value.Dispose()
                    Next
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' True only when a required launcher version is declared and it is at least Version. No
        ''' declaration yields False.
        ''' </summary>
        Public Function RequiresLauncher(ByVal Version As Version) As Boolean
            If RequiredLauncher Is Nothing Then
                Return False
            Else
                Return RequiredLauncher >= Version
            End If
        End Function

        ''' <summary>
        ''' For example, a declared requirement of 1.22, or none at all, makes
        ''' RequiresLauncher(1.23) False, so legacy mod requirements are ignored.
        ''' </summary>
        Protected Overrides Function ShouldIgnoreLegacyModRequire() As Boolean
            Return Not RequiresLauncher(New Version(1, 23))
        End Function

        ''' <summary>
        ''' Pairs a name with a flag marking it as excluded rather than included.
        ''' </summary>
        Public Class NameRule
            Public Exclude As Boolean
            Public Name As String

            Public Sub New(ByVal Exclude As Boolean, ByVal Name As String)
                Me.Exclude = Exclude
                Me.Name = Name
            End Sub
        End Class
    End Class
End Class
