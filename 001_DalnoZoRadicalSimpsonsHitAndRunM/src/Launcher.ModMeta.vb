' Reads a mod's Meta.ini into the mod's fields and settings. It mounts the mod's files, either a
' compiled archive or a folder, together with any encrypted data layered on top, and it walks the
' mod's files to list custom files and to measure total size and newest change. The flag-based
' Load picks the source from Compiled, builds a FileSystem, calls MountEncryptedData, and then the
' FileSystem overload parses Meta.ini and passes it on with its Miscellaneous section. LoadMeta
' runs the base loader first, then reads Miscellaneous and the Compile,
' MultipleChoiceSettingOptions, Setting, SettingCondition and SettingWarning sections in that
' order, because conditions and warnings look up settings already registered by name. Repeated
' keys and sections are read by following duplicate links, which works because Meta.ini is parsed
' with both duplicate actions set to Duplicate.
#Region "Options"

Option Explicit On
Option Strict On

#End Region

#Region "Imports"

Imports Microsoft.Win32
Imports System.Collections.Generic

Imports System.IO
Imports System.Text

Imports System.Drawing
Imports System.Drawing.Design
Imports System.Web
Imports System.Linq.Enumerable
Imports System.Security.Cryptography
Imports System.Windows.Forms

Imports DalnoZo.ExtendedMath
Imports DalnoZo.ExtendedWindowsForms

Imports DalnoZo.ExclusiveFormWindowHandler.ExclusiveWindowTypes
Imports DalnoZo.Radical.Simpsons.HitAndRun
Imports DalnoZo.Radical.Simpsons.HitAndRun.Archives

Imports ContentAlignment = System.Drawing.ContentAlignment
Imports Cursor = System.Windows.Forms.Cursor
Imports Cursors = System.Windows.Forms.Cursors
Imports DialogResult = System.Windows.Forms.DialogResult
Imports FileDialog = System.Windows.Forms.FileDialog
Imports FileDialogButtonEventArgs = System.Windows.Forms.FileDialogButtonEventArgs
Imports FileDialogCancelEventArgs = System.Windows.Forms.FileDialogCancelEventArgs
Imports Keys = System.Windows.Forms.Keys
Imports SortOrder = System.Windows.Forms.SortOrder

#End Region

Partial Public Class Launcher
    Implements IDisposable
    Partial Public Class [Mod]
        Inherits Resource
        Implements IDisposable

#Region "Meta"

#End Region


        ''' <summary>
        ''' Fills this mod's fields from the parsed meta file. It returns False only when the base
        ''' loader does, returns True otherwise, and throws an exception for a malformed Setting,
        ''' SettingCondition or SettingWarning section.
        ''' </summary>
        Public Overrides Function LoadMeta(ByVal MetaFile As INIFile, ByVal MiscellaneousSection As INIFile.Section, ByVal IgnoreDisabled As Boolean, ByVal IgnoreRequiredHacks As Boolean) As Boolean

            ' If the base loader rejects the file, the method returns before any field below is
            ' touched.
            If Not MyBase.LoadMeta(MetaFile, MiscellaneousSection, IgnoreDisabled, IgnoreRequiredHacks) Then Return False

            ' A mod tied to a hack has all four edition flags forced on and takes its version from
            ' the hack, so the SupportsX and Version keys in Meta.ini are ignored for it.
            If Me.Hack IsNot Nothing Then
                Me.SupportsEnglish = True
                Me.SupportsDemo = True
                Me.SupportsInternational = True
                Me.SupportsBestSellerSeries = True
                Me.Version = Me.Hack.Version

            Else
                ' Required hacks are resolved only for mods without a hack, and only when the
                ' caller has not asked to skip them.
                If Not IgnoreRequiredHacks Then Me.ResolveRequiredHacks()

                ' Each SupportsX key falls back to its own default when absent: English,
                ' International and BestSellerSeries default to True, and Demo to False. When the
                ' key is present, the Boolean that GetValue returns is not consulted here, unlike
                ' the Main and Framework lookups below.
                Dim SupportsEnglishProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("SupportsEnglish", False, False)
                If SupportsEnglishProperty IsNot Nothing Then
                    SupportsEnglishProperty.GetValue(Me.SupportsEnglish)
                Else
                    Me.SupportsEnglish = True
                End If
                Dim SupportsDemoProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("SupportsDemo", False, False)
                If SupportsDemoProperty IsNot Nothing Then
                    SupportsDemoProperty.GetValue(Me.SupportsDemo)
                Else
                    Me.SupportsDemo = False
                End If
                Dim SupportsInternationalProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("SupportsInternational", False, False)
                If SupportsInternationalProperty IsNot Nothing Then
                    SupportsInternationalProperty.GetValue(Me.SupportsInternational)
                Else
                    Me.SupportsInternational = True
                End If
                Dim SupportsBestSellerSeriesProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("SupportsBestSellerSeries", False, False)
                If SupportsBestSellerSeriesProperty IsNot Nothing Then
                    SupportsBestSellerSeriesProperty.GetValue(Me.SupportsBestSellerSeries)
                Else
                    Me.SupportsBestSellerSeries = True
                End If

                ' Version is kept as the raw string, and is Nothing when the key is absent.
                Dim VersionProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Version", False, False)
                If VersionProperty IsNot Nothing Then
                    Me.Version = VersionProperty.Value
                Else
                    Me.Version = Nothing
                End If
            End If

            ' These keys may repeat. Each loop starts at the first occurrence and follows
            ' GetNextDuplicateProperty until it yields Nothing, appending values in file order.
            ' For example, two ConflictingMod lines naming A and B add A and then B. With no such
            ' line the list is left as it was.
            Dim ConflictingModProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("ConflictingMod", False, False)
            Do While ConflictingModProperty IsNot Nothing
                Me.ConflictingMods.Add(ConflictingModProperty.Value)
                ConflictingModProperty = ConflictingModProperty.GetNextDuplicateProperty(False)
            Loop
            Dim ConflictingHackProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("ConflictingHack", False, False)
            Do While ConflictingHackProperty IsNot Nothing
                Me.ConflictingHacks.Add(ConflictingHackProperty.Value)
                ConflictingHackProperty = ConflictingHackProperty.GetNextDuplicateProperty(False)
            Loop
            Dim RequiredModProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("RequiredMod", False, False)
            Do While RequiredModProperty IsNot Nothing
                Me.RequiredMods.Add(RequiredModProperty.Value)
                RequiredModProperty = RequiredModProperty.GetNextDuplicateProperty(False)
            Loop
            Dim SupportedModProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("SupportedMod", False, False)
            Do While SupportedModProperty IsNot Nothing
                Me.SupportedMods.Add(SupportedModProperty.Value)
                SupportedModProperty = SupportedModProperty.GetNextDuplicateProperty(False)
            Loop
            Dim RequiredFrameworkProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("RequiredFramework", False, False)
            Do While RequiredFrameworkProperty IsNot Nothing
                Me.RequiredFrameworkNames.Add(RequiredFrameworkProperty.Value)
                RequiredFrameworkProperty = RequiredFrameworkProperty.GetNextDuplicateProperty(False)
            Loop
            Dim OptionalFrameworkProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("OptionalFramework", False, False)
            Do While OptionalFrameworkProperty IsNot Nothing
                Me.OptionalFrameworkNames.Add(OptionalFrameworkProperty.Value)
                OptionalFrameworkProperty = OptionalFrameworkProperty.GetNextDuplicateProperty(False)
            Loop

            ' OrElse skips GetValue when the key is absent. A value that GetValue cannot convert
            ' makes it return False, which also sets the flag to False.
            Dim MainProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Main", False, False)
            If MainProperty Is Nothing OrElse Not MainProperty.GetValue(Me.Main) Then Me.Main = False

            Dim FrameworkProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Framework", False, False)
            If FrameworkProperty Is Nothing OrElse Not FrameworkProperty.GetValue(Me.Framework) Then Me.Framework = False

            Dim ForceOverrideProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("ForceOverride", False, False)
            If ForceOverrideProperty Is Nothing OrElse Not ForceOverrideProperty.GetValue(Me.ForceOverride) Then Me.ForceOverride = False

            Dim IgnoreConflictsProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("IgnoreConflicts", False, False)
            If IgnoreConflictsProperty Is Nothing OrElse Not IgnoreConflictsProperty.GetValue(Me.IgnoreConflicts) Then Me.IgnoreConflicts = False

            ' The value is parsed into a local first, so the field is assigned only a successfully
            ' parsed Integer. A missing or unparsable value sets it to Nothing.
            Dim SettingsWidth As Integer
            Dim SettingsWidthProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("SettingsWidth", False, False)
            If SettingsWidthProperty IsNot Nothing AndAlso SettingsWidthProperty.GetValue(SettingsWidth) Then
                Me.SettingsWidth = SettingsWidth
            Else
                Me.SettingsWidth = Nothing
            End If
            Dim SettingsHeight As Integer
            Dim SettingsHeightProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("SettingsHeight", False, False)
            If SettingsHeightProperty IsNot Nothing AndAlso SettingsHeightProperty.GetValue(SettingsHeight) Then
                Me.SettingsHeight = SettingsHeight
            Else
                Me.SettingsHeight = Nothing
            End If

            ' The default language keys are stored as raw strings, each Nothing when absent.
            Dim DefaultLanguageProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("DefaultLanguage", False, False)
            If DefaultLanguageProperty IsNot Nothing Then
                Me.DefaultLanguage = DefaultLanguageProperty.Value
            Else
                Me.DefaultLanguage = Nothing
            End If
            Dim DefaultLanguageFrenchProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("DefaultLanguageFrench", False, False)
            If DefaultLanguageFrenchProperty IsNot Nothing Then
                Me.DefaultLanguageFrench = DefaultLanguageFrenchProperty.Value
            Else
                Me.DefaultLanguageFrench = Nothing
            End If
            Dim DefaultLanguageGermanProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("DefaultLanguageGerman", False, False)
            If DefaultLanguageGermanProperty IsNot Nothing Then
                Me.DefaultLanguageGerman = DefaultLanguageGermanProperty.Value
            Else
                Me.DefaultLanguageGerman = Nothing
            End If
            Dim DefaultLanguageSpanishProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("DefaultLanguageSpanish", False, False)
            If DefaultLanguageSpanishProperty IsNot Nothing Then
                Me.DefaultLanguageSpanish = DefaultLanguageSpanishProperty.Value
            Else
                Me.DefaultLanguageSpanish = Nothing
            End If

            ' An explicit Mod key takes precedence over the Hack-based default below.
            Dim ModProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Mod", False, False)
            If ModProperty IsNot Nothing Then
                ModProperty.GetValue(Me.IsMod)
            Else
                ' don't allow hacks to be mods
                Me.IsMod = (Me.Hack Is Nothing)
            End If

            ' Uses the same rule as Main: a missing or unparsable value gives False.
            Dim HideFromPlayHistoryProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("HideFromPlayHistory", False, False)
            If HideFromPlayHistoryProperty Is Nothing OrElse Not HideFromPlayHistoryProperty.GetValue(Me.HideFromPlayHistory) Then Me.HideFromPlayHistory = False

            ' Only the first Compile section is loaded, because the loop exits after one pass and
            ' never follows duplicate sections.
            Dim CompileSection As INIFile.Section = MetaFile.GetSection("Compile", False, False)
            Do While CompileSection IsNot Nothing
                Dim NewCompileSection As New CompileSection
                ' The section is loaded with RequiredLauncher passed in, as is the default section
                ' below.
                NewCompileSection.Load(CompileSection, Me.RequiredLauncher)
                Me.CompileSections.Add(NewCompileSection)
                Exit Do
            Loop
            ' When no Compile section was added, a default one built from RequiredLauncher is
            ' added, so the list holds at least one entry after this step.
            If Me.CompileSections.Count < 1 Then
                Dim NewCompileSection As New CompileSection
                NewCompileSection.SetDefaults(Me.RequiredLauncher)
                Me.CompileSections.Add(NewCompileSection)
            ElseIf Me.CompileSections.Count > 1 Then
            End If

            ' Option sets are keyed by their own Name and are loaded before any Setting section is
            ' read.
            Dim MultipleChoiceSettingOptionsSection As INIFile.Section = MetaFile.GetSection("MultipleChoiceSettingOptions", False, False)
            Do While MultipleChoiceSettingOptionsSection IsNot Nothing
                Dim NewMultipleChoiceSettingOptions As New MultipleChoiceSettingOptions(MultipleChoiceSettingOptionsSection)
                Me.MultipleChoiceSettingOptions2.Add(NewMultipleChoiceSettingOptions.Name, NewMultipleChoiceSettingOptions)
                MultipleChoiceSettingOptionsSection = MultipleChoiceSettingOptionsSection.GetNextDuplicateSection(False)
            Loop

            ' Each Setting section becomes one setting object. Named settings are registered in
            ' Settings by name, and every setting is also placed in its page and group. A section
            ' with UncompiledOnly set is skipped only when the mod is Compiled: Compiled=True with
            ' UncompiledOnly=True skips, and every other combination loads.
            Dim SettingSection As INIFile.Section = MetaFile.GetSection("Setting", False, False)
            Do While SettingSection IsNot Nothing
                Dim UncompiledOnlyProperty As INIFile.Section.Property = SettingSection.GetProperty("UncompiledOnly", False, False)
                Dim UncompiledOnly As Boolean
                If UncompiledOnlyProperty Is Nothing OrElse Not UncompiledOnlyProperty.GetValue(UncompiledOnly) Then UncompiledOnly = False
                If Not Me.Compiled OrElse Not UncompiledOnly Then
                    Dim TypeProperty As INIFile.Section.Property = SettingSection.GetProperty("Type", False, False)
                    ' Type is mandatory, and a missing Type aborts the whole load with an
                    ' exception.
                    If TypeProperty Is Nothing Then Throw New Exception(ApplyFormat("'{0}' section missing '{1}' property.", "Setting", "Type"))
                    ' Page and Group fall back to Nothing when absent and are passed on as Nothing
                    ' to GetSettingPage and GetGroup.
                    Dim PageName As String
                    Dim PageNameProperty As INIFile.Section.Property = SettingSection.GetProperty("Page", False, False)
                    If PageNameProperty IsNot Nothing Then
                        PageName = PageNameProperty.Value
                    Else
                        PageName = Nothing
                    End If
                    Dim GroupName As String
                    Dim GroupNameProperty As INIFile.Section.Property = SettingSection.GetProperty("Group", False, False)
                    If GroupNameProperty IsNot Nothing Then
                        GroupName = GroupNameProperty.Value
                    Else
                        GroupName = Nothing
                    End If
                    ' Type names are compared with InvariantCulture, which is case-sensitive, so a
                    ' value such as 'tickbox' falls through to the unrecognised-value exception.
                    If TypeProperty.Value.Equals("MultipleChoice", StringComparison.InvariantCulture) Then
                        Dim NameProperty As INIFile.Section.Property = SettingSection.GetProperty("Name", False, False)
                        If NameProperty Is Nothing Then Throw New Exception(ApplyFormat("'{0}' section with '{1}' property value '{2}' missing '{3}' property.", "Setting", "Type", "MultipleChoice", "Name"))
                        Dim NewSetting As New MultipleChoiceSetting2(Me, NameProperty.Value, SettingSection)
                        Me.Settings.Add(NewSetting.Name, NewSetting)
                        Me.GetSettingPage(PageName, True).GetGroup(GroupName, True, False).Settings.Add(NewSetting)
                    ElseIf TypeProperty.Value.Equals("TickBox", StringComparison.InvariantCulture) Then
                        Dim NameProperty As INIFile.Section.Property = SettingSection.GetProperty("Name", False, False)
                        If NameProperty Is Nothing Then Throw New Exception(ApplyFormat("'{0}' section with '{1}' property value '{2}' missing '{3}' property.", "Setting", "Type", "TickBox", "Name"))
                        Dim NewSetting As New TickBoxSetting(Me, NameProperty.Value, SettingSection)
                        Me.Settings.Add(NewSetting.Name, NewSetting)
                        Me.GetSettingPage(PageName, True).GetGroup(GroupName, True, False).Settings.Add(NewSetting)
                    ElseIf TypeProperty.Value.Equals("Number", StringComparison.InvariantCulture) Then
                        Dim NameProperty As INIFile.Section.Property = SettingSection.GetProperty("Name", False, False)
                        If NameProperty Is Nothing Then Throw New Exception(ApplyFormat("'{0}' section with '{1}' property value '{2}' missing '{3}' property.", "Setting", "Type", "Number", "Name"))
                        ' Number settings split on the optional Integer flag. Integer=True builds
                        ' an IntegerSetting, while an absent, False or unparsable value builds a
                        ' NumberSetting.
                        Dim IntegerProperty As INIFile.Section.Property = SettingSection.GetProperty("Integer", False, False)
                        Dim IsInteger As Boolean
                        If IntegerProperty Is Nothing OrElse Not IntegerProperty.GetValue(IsInteger) Then IsInteger = False
                        If IsInteger Then
                            Dim NewSetting As New IntegerSetting(Me, NameProperty.Value, SettingSection)
                            Me.Settings.Add(NewSetting.Name, NewSetting)
                            Me.GetSettingPage(PageName, True).GetGroup(GroupName, True, False).Settings.Add(NewSetting)
                        Else
                            Dim NewSetting As New NumberSetting(Me, NameProperty.Value, SettingSection)
                            Me.Settings.Add(NewSetting.Name, NewSetting)
                            Me.GetSettingPage(PageName, True).GetGroup(GroupName, True, False).Settings.Add(NewSetting)
                        End If
                    ElseIf TypeProperty.Value.Equals("Text", StringComparison.InvariantCulture) Then
                        Dim NameProperty As INIFile.Section.Property = SettingSection.GetProperty("Name", False, False)
                        If NameProperty Is Nothing Then Throw New Exception(ApplyFormat("'{0}' section with '{1}' property value '{2}' missing '{3}' property.", "Setting", "Type", "Text", "Name"))
                        Dim NewSetting As New TextSetting(Me, NameProperty.Value, SettingSection)
                        Me.Settings.Add(NewSetting.Name, NewSetting)
                        Me.GetSettingPage(PageName, True).GetGroup(GroupName, True, False).Settings.Add(NewSetting)
                    ElseIf TypeProperty.Value.Equals("Label", StringComparison.InvariantCulture) Then
                        ' Label settings need no Name and are not added to Settings, so
                        ' SettingCondition and SettingWarning sections cannot refer to them by
                        ' name.
                        Dim NewSetting As New LabelSetting(Me, SettingSection)
                        Me.GetSettingPage(PageName, True).GetGroup(GroupName, True, False).Settings.Add(NewSetting)
                    ElseIf TypeProperty.Value.Equals("Colour", StringComparison.InvariantCulture) Then
                        Dim NameProperty As INIFile.Section.Property = SettingSection.GetProperty("Name", False, False)
                        If NameProperty Is Nothing Then Throw New Exception(ApplyFormat("'{0}' section with '{1}' property value '{2}' missing '{3}' property.", "Setting", "Type", "Colour", "Name"))
                        Dim NewSetting As New ColourSetting(Me, NameProperty.Value, SettingSection)
                        Me.Settings.Add(NewSetting.Name, NewSetting)
                        Me.GetSettingPage(PageName, True).GetGroup(GroupName, True, False).Settings.Add(NewSetting)
                    Else
                        Throw New Exception(ApplyFormat("Unrecognised '{0}' section '{1}' property value '{2}'.", "Setting", "Type", TypeProperty.Value))
                    End If
                End If
                SettingSection = SettingSection.GetNextDuplicateSection(False)
            Loop
            ' Conditions are read only after all settings are registered, because both Setting and
            ' ConditionSetting are looked up by name in Settings. Only Type=Setting is accepted;
            ' any other value throws an exception.
            Dim SettingConditionSection As INIFile.Section = MetaFile.GetSection("SettingCondition", False, False)
            Do While SettingConditionSection IsNot Nothing
                Dim TypeProperty As INIFile.Section.Property = SettingConditionSection.GetProperty("Type", False, False)
                If TypeProperty Is Nothing Then Throw New Exception(ApplyFormat("'{0}' section missing '{1}' property.", "SettingCondition", "Type"))
                If TypeProperty.Value.Equals("Setting", StringComparison.InvariantCulture) Then
                    Dim SettingProperty As INIFile.Section.Property = SettingConditionSection.GetProperty("Setting", False, False)
                    If SettingProperty Is Nothing Then Throw New Exception(ApplyFormat("'{0}' section missing '{1}' property.", "SettingCondition", "Setting"))
                    Dim Setting As Setting
                    Try
                        ' Any exception from the lookup is replaced by a 'not found' message
                        ' carrying the requested name, and the original exception is dropped.
                        Setting = Me.Settings(SettingProperty.Value)
                    Catch ex As Exception
                        Throw New Exception(ApplyFormat("Setting '{0}' not found.", SettingProperty.Value))
                    End Try
                    Dim ConditionSettingProperty As INIFile.Section.Property = SettingConditionSection.GetProperty("ConditionSetting", False, False)
                    If ConditionSettingProperty Is Nothing Then Throw New Exception(ApplyFormat("'{0}' section with '{1}' property value '{2}' missing '{3}' property.", "SettingCondition", "Type", "Setting", "ConditionSetting"))
                    Dim ConditionSetting As Setting
                    Try
                        ConditionSetting = Me.Settings(ConditionSettingProperty.Value)
                    Catch ex As Exception
                        Throw New Exception(ApplyFormat("Setting '{0}' not found.", ConditionSettingProperty.Value))
                    End Try
                    ' The condition class follows the type of ConditionSetting, not the type of
                    ' the setting being conditioned. IsAssignableFrom also matches subclasses, so
                    ' the first matching branch in this order wins. A setting matching none of
                    ' these types gets no condition, and the section has no further effect.
                    If GetType(MultipleChoiceSetting).IsAssignableFrom(ConditionSetting.GetType()) Then
                        Setting.Conditions.Add(New Setting.MultipleChoiceSettingCondition(ConditionSetting, SettingConditionSection))
                    ElseIf GetType(TickBoxSetting).IsAssignableFrom(ConditionSetting.GetType()) Then
                        Setting.Conditions.Add(New Setting.TickBoxSettingCondition(ConditionSetting, SettingConditionSection))
                    ElseIf GetType(NumberSetting).IsAssignableFrom(ConditionSetting.GetType()) Then
                        Setting.Conditions.Add(New Setting.NumberSettingCondition(ConditionSetting, SettingConditionSection))
                    ElseIf GetType(IntegerSetting).IsAssignableFrom(ConditionSetting.GetType()) Then
                        Setting.Conditions.Add(New Setting.IntegerSettingCondition(ConditionSetting, SettingConditionSection))
                    ElseIf GetType(TextSetting).IsAssignableFrom(ConditionSetting.GetType()) Then
                        Setting.Conditions.Add(New Setting.TextSettingCondition(ConditionSetting, SettingConditionSection))
                    ElseIf GetType(ColourSetting).IsAssignableFrom(ConditionSetting.GetType()) Then
                        Setting.Conditions.Add(New Setting.ColourSettingCondition(ConditionSetting, SettingConditionSection))
                    End If
                Else
                    Throw New Exception(ApplyFormat("Unrecognised '{0}' section '{1}' property value '{2}'.", "SettingCondition", "Type", TypeProperty.Value))
                End If
                SettingConditionSection = SettingConditionSection.GetNextDuplicateSection(False)
            Loop

            ' Each warning is attached to the named setting and carries a condition built from the
            ' same section, chosen by that setting's own type.
            Dim SettingWarningSection As INIFile.Section = MetaFile.GetSection("SettingWarning", False, False)
            Do While SettingWarningSection IsNot Nothing
                Dim SettingProperty As INIFile.Section.Property = SettingWarningSection.GetProperty("Setting", False, False)
                If SettingProperty Is Nothing Then Throw New Exception(ApplyFormat("'{0}' section missing '{1}' property.", "SettingWarning", "Setting"))
                Dim Setting As Setting
                Try
                    Setting = Me.Settings(SettingProperty.Value)
                Catch ex As Exception
                    Throw New Exception(ApplyFormat("Setting '{0}' not found.", SettingProperty.Value))
                End Try
                ' Condition starts as Nothing and stays Nothing when the setting matches none of
                ' the branches; the warning is then added with a Nothing condition.
                Dim Condition As Setting.SettingCondition = Nothing
                If GetType(MultipleChoiceSetting).IsAssignableFrom(Setting.GetType()) Then
                    Condition = New Setting.MultipleChoiceSettingCondition(Setting, SettingWarningSection)
                ElseIf GetType(TickBoxSetting).IsAssignableFrom(Setting.GetType()) Then
                    Condition = New Setting.TickBoxSettingCondition(Setting, SettingWarningSection)
                ElseIf GetType(NumberSetting).IsAssignableFrom(Setting.GetType()) Then
                    Condition = New Setting.NumberSettingCondition(Setting, SettingWarningSection)
                ElseIf GetType(IntegerSetting).IsAssignableFrom(Setting.GetType()) Then
                    Condition = New Setting.IntegerSettingCondition(Setting, SettingWarningSection)
                ElseIf GetType(TextSetting).IsAssignableFrom(Setting.GetType()) Then
                    Condition = New Setting.TextSettingCondition(Setting, SettingWarningSection)
                ElseIf GetType(ColourSetting).IsAssignableFrom(Setting.GetType()) Then
                    Condition = New Setting.ColourSettingCondition(Setting, SettingWarningSection)
                End If
                Setting.Warnings.Add(New Setting.Warning(SettingWarningSection, Condition))
                SettingWarningSection = SettingWarningSection.GetNextDuplicateSection(False)
            Loop

            ' The remaining Boolean flags in Miscellaneous each default to False when the key is
            ' absent. When the key is present, the Boolean returned by GetValue is not checked.
            Dim HiddenProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Hidden", False, False)
            If HiddenProperty IsNot Nothing Then
                HiddenProperty.GetValue(Me.Hidden)
            Else
                Me.Hidden = False
            End If

            Dim EnabledProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Enabled", False, False)
            If EnabledProperty IsNot Nothing Then
                EnabledProperty.GetValue(Me.Enabled)
            Else
                Me.Enabled = False
            End If

            ' The warning texts are stored raw, and Nothing means no text.
            Dim DisableWarningProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("DisableWarning", False, False)
            If DisableWarningProperty IsNot Nothing Then
                Me.DisableWarning = DisableWarningProperty.Value
            Else
                Me.DisableWarning = Nothing
            End If

            Dim EnableWarningProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("EnableWarning", False, False)
            If EnableWarningProperty IsNot Nothing Then
                Me.EnableWarning = EnableWarningProperty.Value
            Else
                Me.EnableWarning = Nothing
            End If

            Dim ExclusiveProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Exclusive", False, False)
            If ExclusiveProperty IsNot Nothing Then
                ExclusiveProperty.GetValue(Me.Exclusive)
            Else
                Me.Exclusive = False
            End If

            Dim EditionProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Edition", False, False)
            If EditionProperty IsNot Nothing Then
                Me.Edition = EditionProperty.Value
            Else
                Me.Edition = Nothing
            End If

            ' This key is named Setting, like the sections above, but it is looked up in
            ' Miscellaneous and stored in Setting2.
            Dim Setting2Property As INIFile.Section.Property = MiscellaneousSection.GetProperty("Setting", False, False)
            If Setting2Property IsNot Nothing Then
                Setting2Property.GetValue(Me.Setting2)
            Else
                Me.Setting2 = False
            End If

            Dim DeveloperProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Developer", False, False)
            If DeveloperProperty IsNot Nothing Then
                DeveloperProperty.GetValue(Me.Developer)
            Else
                Me.Developer = False
            End If

            Dim GeneralProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("General", False, False)
            If GeneralProperty IsNot Nothing Then
                GeneralProperty.GetValue(Me.General)
            Else
                Me.General = False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Checks the mounted tree for the two encryption data entries. If either exists, it loads
        ''' each one into an LSPArchive, mounts that archive's root over the same file system, and
        ''' then calls itself on the result. Recursion continues while the newly mounted view still
        ''' holds either entry and passes the hack check, so each call unwraps one layer.
        ''' </summary>
        Private Sub MountEncryptedData(ByVal FileSystem As FileSystem)
            Dim HasData1 As Boolean = FileSystem.Exists(EncryptionData1Name, True, False, False, False)
            Dim HasData2 As Boolean = FileSystem.Exists(EncryptionData2Name, True, False, False, False)
            If HasData1 OrElse HasData2 Then
                Dim Archive1, Archive2 As LSPArchive
                ' When Meta.ini is present with a Miscellaneous section, the data is mounted only
                ' if EncryptionSupport appears among the required or optional hacks; otherwise the
                ' method returns and the data entries stay unmounted. After that check the name is
                ' removed from both lists. Without Meta.ini or that section, mounting goes ahead
                ' with no check.
                If FileSystem.Exists("Meta.ini", True, False, False, False) Then
                    Dim MetaFile As New INIFile
                    Dim MiscellaneousSection As INIFile.Section
                    Using Reader As New StreamReader(FileSystem.Open("Meta.ini", True, False, False, False), Encoding.Default)
                        MetaFile.Load(Reader, INIFile.DuplicatePropertyKeyAction.Duplicate, INIFile.DuplicateSectionNameAction.Duplicate, False, False, True, False, True, True, True, True)
                    End Using
                    MiscellaneousSection = MetaFile.GetSection("Miscellaneous", False, False)
                    If MiscellaneousSection IsNot Nothing Then
                        ' Title, launcher requirement and hack names are loaded here so the hack
                        ' lists can be checked before the full meta load.
                        Me.LoadTitle(MiscellaneousSection)
                        Me.LoadRequiredLauncher(MiscellaneousSection)
                        Me.LoadHackNames(MiscellaneousSection)
                        If Not Me.RequiredHackNames.Contains("EncryptionSupport") AndAlso Not Me.OptionalHackNames.Contains("EncryptionSupport") Then Return
                        Me.RequiredHackNames.Remove("EncryptionSupport")
                        Me.OptionalHackNames.Remove("EncryptionSupport")
                    End If
                End If
                ' From here on the mod is marked as encrypted, and an EncryptedModData mount step
                ' is recorded for each layer unwrapped.
                Me.Encryption = True
                Me.MountSteps.Add(New MountStep(MountStep.Types.EncryptedModData))
                If HasData1 Then
                    Archive1 = New LSPArchive
                    Dim Data1Stream As Stream = FileSystem.Open(EncryptionData1Name, True, False, False, False)
                    ' The file stream is wrapped in a Releasable and handed to Archive1.Load along
                    ' with the read stream. The read stream is disposed in the inner Finally and
                    ' the Releasable is released in the outer one, so both run whether or not Load
                    ' throws.
                    Dim Data1Releasable As New Releasable(Of Stream)(Data1Stream)
                    Try
                        Dim Data1ReadStream As Stream = New DalnoZo.BufferedStream(New UnclosableStream(Data1Releasable.Value), MaxError)
                        Try
                            ' When DummyEncryption is set, the Encryption.Stream layer is skipped
                            ' and the buffered stream is given to Load directly.
                            If Not DummyEncryption Then
                                Data1ReadStream = New Encryption.Stream(Data1ReadStream, CryptoStreamMode.Read, True)
                            End If
                            Archive1.Load(Data1ReadStream, Data1Releasable)
                        Finally
                            Data1ReadStream.Dispose()
                        End Try
                    Finally
                        Data1Releasable.Release()
                    End Try
                Else
                    Archive1 = Nothing
                End If
                If HasData2 Then
                    Archive2 = New LSPArchive
                    Dim Data2Stream As Stream = FileSystem.Open(EncryptionData2Name, True, False, False, False)
                    ' The second entry is handled differently: the decrypting stream wraps the
                    ' file stream directly with no buffer, and the Releasable holds that outer
                    ' stream and is the only argument passed to Load.
                    If Not DummyEncryption Then
                        Data2Stream = New Encryption.Stream(Data2Stream, CryptoStreamMode.Read, True)
                    End If
                    Dim Data2Releasable As New Releasable(Of Stream)(Data2Stream)
                    Try
                        Archive2.Load(Data2Releasable)
                    Finally
                        Data2Releasable.Release()
                    End Try
                Else
                    Archive2 = Nothing
                End If
                ' A null mount at the root goes first. Each loaded archive's root is then mounted
                ' at the same path, Archive1 before Archive2.
                FileSystem.MountNull("", True, FileAttributes.Directory, False, False)
                If Archive1 IsNot Nothing Then
                    FileSystem.MountLSPArchive("", False, FileAttributes.Directory, False, Archive1.Root, True, True, False)
                End If
                If Archive2 IsNot Nothing Then
                    FileSystem.MountLSPArchive("", False, FileAttributes.Directory, False, Archive2.Root, True, True, False)
                End If
                ' The two names, and Meta.ini, are read again from the view just mounted, so the
                ' EncryptionSupport check is applied to each layer in turn.
                Me.MountEncryptedData(FileSystem)
            End If
        End Sub

        ''' <summary>
        ''' Builds a FileSystem over the mod at Path, using an LSPArchive file when Compiled and a
        ''' physical folder otherwise. It layers any encrypted data on top, then loads the meta
        ''' through the FileSystem overload. It returns False when that overload does, and an
        ''' archive read failure is rethrown with the original message appended.
        ''' </summary>
        Public Function Load(ByVal IgnoreDisabled As Boolean, ByVal IgnoreRequiredHacks As Boolean, ByVal ScanFilesMode As ScanFilesMode) As Boolean
            If Me.Compiled Then
                Dim Archive As New LSPArchive
                ' The archive is read from a FileStream opened for shared reading, and the
                ' Releasable is released in Finally whether Load succeeds or throws.
                Dim ArchiveStream As New Releasable(Of Stream)(New FileStream(Me.Path, FileMode.Open, FileAccess.Read, FileShare.Read))
                Try
                    Archive.Load(ArchiveStream)
                Catch ex As Exception
                    Throw New Exception(ApplyFormat("Unable to load compiled mod file. {0}", ex.Message))
                Finally
                    ArchiveStream.Release()
                End Try
                Using FileSystem As New FileSystem
                    FileSystem.MountLSPArchive("", True, FileAttributes.Directory, False, Archive.Root, True, True, False)
                    Me.MountEncryptedData(FileSystem)
                    ' A False from the inner load returns False immediately, and the Using block
                    ' still disposes the FileSystem.
                    If Not Me.Load(FileSystem, IgnoreDisabled, IgnoreRequiredHacks, ScanFilesMode) Then Return False
                End Using
            Else
                Using FileSystem As New FileSystem
                    FileSystem.MountPhysicalDirectory("", True, FileAttributes.Directory, False, Me.Path, False)
                    Me.MountEncryptedData(FileSystem)
                    If Not Me.Load(FileSystem, IgnoreDisabled, IgnoreRequiredHacks, ScanFilesMode) Then Return False
                End Using
            End If
            Return True
        End Function

        ''' <summary>
        ''' Parses Meta.ini keeping duplicate keys and sections, which the duplicate-following loops
        ''' in LoadMeta depend on. Encoding.Default decodes text with the system's default code
        ''' page.
        ''' </summary>
        Public Function Load(ByVal FileSystem As FileSystem, ByVal IgnoreDisabled As Boolean, ByVal IgnoreRequiredHacks As Boolean, ByVal ScanFilesMode As ScanFilesMode) As Boolean
            Dim MetaFile As New INIFile
            Dim MiscellaneousSection As INIFile.Section
            Using Reader As New StreamReader(FileSystem.Open("Meta.ini", True, False, False, False), Encoding.Default)
                MetaFile.Load(Reader, INIFile.DuplicatePropertyKeyAction.Duplicate, INIFile.DuplicateSectionNameAction.Duplicate, False, False, True, False, True, True, True, True)
            End Using
            MiscellaneousSection = MetaFile.GetSection("Miscellaneous", False, False)
            ' A compiled mod may lack a Miscellaneous section, in which case an empty one is
            ' created so every key takes its default. An uncompiled mod without that section
            ' throws an exception.
            If MiscellaneousSection Is Nothing Then
                If Me.Compiled Then
                    MiscellaneousSection = New INIFile.Section(MetaFile, "Miscellaneous")
                Else
                    Throw New Exception(ApplyFormat("Could not find '{0}' section in '{1}'.", "Miscellaneous", "Meta.ini"))
                End If
            End If
            Return Me.Load(FileSystem, MetaFile, MiscellaneousSection, IgnoreDisabled, IgnoreRequiredHacks, ScanFilesMode)
        End Function

        ''' <summary>
        ''' Walks Path in the file system and appends every non-excluded file to CustomFiles as a
        ''' path relative to the starting folder; All bypasses exclusion. Traversal joins with '/',
        ''' while stored names join with '\'. For example, starting with CustomFilesPath set to
        ''' Nothing, a folder A holding b.txt adds 'A\b.txt'.
        ''' </summary>
        Public Sub AddCustomFiles(ByVal FileSystem As FileSystem, ByVal Path As String, ByVal CustomFilesPath As String, ByVal HasCustomTextFolder As Boolean, ByVal All As Boolean, ByVal CompileSection As CompileSection)
            For Each EntryName As String In FileSystem.GetEntries(Path, False, False)
                ' Entries passing this Exists check are recursed into as folders, and
                ' IsNameExcluded is passed False for them. Every other entry is treated as a file
                ' and passed True. Each level passes Directory.CustomFiles.
                If FileSystem.Exists(Path & "/" & EntryName, False, True, False, False) Then
                    If All OrElse Not Me.IsNameExcluded(EntryName, False, Directory.CustomFiles, HasCustomTextFolder, CompileSection) Then
                        Me.AddCustomFiles(FileSystem, Path & "/" & EntryName, If(CustomFilesPath Is Nothing, EntryName, CustomFilesPath & "\" & EntryName), HasCustomTextFolder, All, CompileSection)
                    End If
                ElseIf All OrElse Not Me.IsNameExcluded(EntryName, True, Directory.CustomFiles, HasCustomTextFolder, CompileSection) Then
                    Me.CustomFiles.Add(If(CustomFilesPath Is Nothing, EntryName, CustomFilesPath & "\" & EntryName))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Recursively walks a physical folder. It adds the size of every non-excluded file to Size
        ''' and tracks the newest write time in DateModified, with that file's path in
        ''' NewestFilePath. System.IO is spelled out because Directory here names the parameter's
        ''' type.
        ''' </summary>
        Private Sub ScanModFiles(ByVal Path As String, ByVal Directory As Directory, ByVal HasCustomTextFolder As Boolean, ByVal All As Boolean, ByVal CompileSection As CompileSection)
            Dim FilePath, FileName As String
            Dim LastWriteTime As Date
            For Each FilePath In System.IO.Directory.GetFiles(Path, "*", SearchOption.TopDirectoryOnly)
                FileName = System.IO.Path.GetFileName(FilePath)
                If All OrElse Not Me.IsNameExcluded(FileName, True, Directory, HasCustomTextFolder, CompileSection) Then
                    ' The Hidden test guards only the date tracking; the size line below sits
                    ' outside it, so hidden files still count toward Size. For example, visible
                    ' files written at 10:00 and 11:00 leave DateModified at 11:00, and a hidden
                    ' file written at 12:00 does not change it.
                    If (System.IO.File.GetAttributes(FilePath) And FileAttributes.Hidden) = 0 Then
                        LastWriteTime = System.IO.File.GetLastWriteTime(FilePath)
                        ' The first file seen, or any file with a strictly later time, replaces
                        ' the record; on a tie the file found first is kept.
                        If Not Me.DateModified.HasValue OrElse LastWriteTime > Me.DateModified.Value Then
                            Me.DateModified = LastWriteTime
                            Me.NewestFilePath = FilePath
                        End If
                    End If
                    Me.Size += FileLen(FilePath)
                End If
            Next
            For Each DirectoryPath As String In System.IO.Directory.GetDirectories(Path, "*", SearchOption.TopDirectoryOnly)
                Dim DirectoryName As String = System.IO.Path.GetFileName(DirectoryPath)
                If All OrElse Not Me.IsNameExcluded(DirectoryName, False, Directory, HasCustomTextFolder, CompileSection) Then
                    ' Each subfolder gets its matching node from GetDirectory, so exclusion below
                    ' that point is judged against that node.
                    Dim SubDirectory As Directory = Me.GetDirectory(Directory, DirectoryName)
                    Me.ScanModFiles(DirectoryPath, SubDirectory, HasCustomTextFolder, All, CompileSection)
                End If
            Next
        End Sub

        Private Sub ScanModFiles(ByVal All As Boolean, ByVal CompileSection As CompileSection)
            ' Checks once for a CustomText folder under Path, passes that flag down unchanged
            ' through the whole walk, and starts at Directory.Root.
            Dim HasCustomTextFolder As Boolean = System.IO.Directory.Exists(Me.Path & "\CustomText")
            Me.ScanModFiles(Me.Path, Directory.Root, HasCustomTextFolder, All, CompileSection)
        End Sub

    End Class

End Class
