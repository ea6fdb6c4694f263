Imports System.Windows.Forms
Imports DalnoZo

''' <summary>
''' A collection of subs and functions of general purpose. 
''' </summary>
Public Module Util

    <Runtime.InteropServices.DllImport("ntdll", SetLastError:=True)>
    Private Sub RtlGetVersion(ByRef lpVersionInformation As OSVERSIONINFOW)
    End Sub

    ''' <summary>
    ''' The field order, sequential layout and Unicode 128-character buffer must match the
    ''' native OSVERSIONINFOW, or RtlGetVersion writes past or into the wrong fields.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Unicode)>
    Private Structure OSVERSIONINFOW

        Public dwOSVersionInfoSize As UInt32

        Public dwMajorVersion As UInt32

        Public dwMinorVersion As UInt32

        Public dwBuildNumber As UInt32

        Public dwPlatformId As UInt32

        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=128)>
        Public szCSDVersion As String

    End Structure

    ''' <summary>
    ''' The values are the Windows PROCESSOR_ARCHITECTURE_* constants, held as Short to fit the
    ''' native WORD field.
    ''' </summary>
    Private Enum PROCESSOR_ARCHITECTURE As Short
        INTEL = 0
        MIPS = 1
        ALPHA = 2
        PPC = 3
        SHX = 4
        ARM = 5
        IA64 = 6
        ALPHA64 = 7
        MSIL = 8
        AMD64 = 9
        IA32_ON_WIN64 = 10
    End Enum

    ''' <summary>
    ''' The field order and sizes must match the native SYSTEM_INFO. The architecture and
    ''' reserved fields are the two WORD halves of the native union, and the pointer-sized
    ''' fields follow the process bitness.
    ''' </summary>
    Private Structure SYSTEM_INFO
        Public wProcessorArchitecture As PROCESSOR_ARCHITECTURE
        Public wReserved As Short
        Public dwPageSize As Integer
        Public lpMinimumApplicationAddress As IntPtr
        Public lpMaximumApplicationAddress As IntPtr
        Public dwActiveProcessorMask As IntPtr
        Public dwNumberOfProcessors As Integer
        Public dwProcessorType As Integer
        Public dwAllocationGranularity As Integer
        Public wProcessorLevel As Short
        Public wProcessorRevision As Short
    End Structure

    <Runtime.InteropServices.DllImport("kernel32", SetLastError:=True)>
    Private Sub GetNativeSystemInfo(ByRef lpSystemInfo As SYSTEM_INFO)
    End Sub

    <Runtime.InteropServices.DllImport("kernel32", SetLastError:=True)>
    Private Sub GetSystemInfo(ByRef lpSystemInfo As SYSTEM_INFO)
    End Sub

    ''' <summary>
    ''' The user-agent override in cases where the user-agent would otherwise change as the program is used due to a change in information. 
    ''' </summary>
    Public OverrideUserAgent As String = Nothing

    ''' <summary>
    ''' Gets the display name of a required mod. 
    ''' </summary>
    ''' <param name="Launcher">The launcher to which the required mod belongs. </param>
    ''' <param name="RequiredMod">The internal name of the required mod. </param>
    ''' <returns>The display name of the required mod. </returns>
    Public Function GetRequiredModDisplayName(Launcher As Launcher, RequiredMod As String) As String
        ' Several mods can share an internal name. They are joined with "/", e.g. "ModA/ModB".
        Dim Mods() As Launcher.Mod = Launcher.GetModsFromInternalName(RequiredMod, New Launcher.Mod() {}, True)
        If Mods.Count >= 1 Then
            GetRequiredModDisplayName = Mods(0).ToString
            For i = 1 To Mods.Count - 1
                GetRequiredModDisplayName &= "/" & Mods(i).ToString
            Next i
        Else
            ' With no matching mod, the internal name itself is shown.
            GetRequiredModDisplayName = RequiredMod
        End If
    End Function

    ''' <summary>
    ''' Escapes text for RTF when needed. In RTF a header is wrapped in bold on and off. Plain
    ''' text ignores Header.
    ''' </summary>
    Public Function Escape(Text As String, RTF As Boolean, Optional Header As Boolean = False) As String
        Escape = ""
        If RTF Then
            If Header Then
                ' The trailing space ends the RTF control word and is not shown as text.
                Escape &= "\b "
            End If
        End If
        Escape &= If(RTF, RTFUtil.Escape(Text), Text)
        If RTF Then
            If Header Then
                Escape &= "\b0 "
            End If
        End If
    End Function

    ''' <summary>
    ''' Gets various information about one or more mods or hacks, usually to show the user. This function supports multiple languages. 
    ''' </summary>
    ''' <param name="Resources">The mods or hacks whose information is being requested. </param>
    ''' <param name="Launcher">The launcher to which the mods or hacks belong. </param>
    ''' <param name="Hacks">Whether to get the information of hacks rather than mods. </param>
    ''' <param name="RTF">Whether to format the information as RTF. </param>
    ''' <param name="About">Whether to leave out the required hacks, mods and frameworks. </param>
    ''' <param name="Settings">Whether the information is shown with the settings, which leaves out the categories. </param>
    ''' <returns>The information the mods or hacks have, in the specified format. </returns>
    Public Function GetInformation(Resources As IList(Of Launcher.Resource), Launcher As Launcher, Hacks As Boolean, RTF As Boolean, About As Boolean, Settings As Boolean) As String
        GetInformation = ""

        ' Every section after the first is preceded by a blank line. FirstPart tracks whether
        ' anything has been written yet.
        Dim FirstPart As Boolean = True

        ' Several resources show only a count, e.g. "Mods:" then "3", instead of their
        ' descriptions.
        If Resources.Count > 1 Then
            If FirstPart Then
                FirstPart = False
            Else
                GetInformation &= Escape(vbCrLf & vbCrLf, RTF)
            End If

            GetInformation &= Escape(If(Hacks, LanguageLocalisation.Apply("Hacks:"), LanguageLocalisation.Apply("Mods:")), RTF, True)
            GetInformation &= Escape(vbCrLf & Resources.Count.ToString, RTF)
        End If

        If Resources.Count = 1 Then
            Dim Resource = Resources(0)

            For Each Description In Resource.Descriptions
                If FirstPart Then
                    FirstPart = False
                Else
                    GetInformation &= Escape(vbCrLf & vbCrLf, RTF)
                End If

                If Description.Title IsNot Nothing Then
                    GetInformation &= Escape(LanguageLocalisation.ApplyFormat("{0}:", Description.Title), RTF, True)
                Else
                    GetInformation &= Escape(LanguageLocalisation.Apply("Description:"), RTF, True)
                End If

                GetInformation &= Escape(vbCrLf & Description.Text, RTF)
            Next Description
        End If

        ' Author names are matched ignoring case. An author with groups is listed under each
        ' of its groups and not in the ungrouped list.
        Dim Authors As New Dictionary(Of String, Author)(StringComparer.OrdinalIgnoreCase)
        Dim AuthorGroups As New Dictionary(Of String, Dictionary(Of String, Author))(StringComparer.OrdinalIgnoreCase)

        Dim Categories As List(Of String) = Nothing
        If Not Hacks Then
            Categories = New List(Of String)
        End If

        Dim RequiredHacks As New List(Of Launcher.Hack)
        Dim RequiredMods As New List(Of String)
        Dim RequiredFrameworks As New List(Of Launcher.Mod)

        For Each Resource In Resources
            If Not Hacks Then
                ' Groups declared by the resource are created even when empty. Groups without
                ' authors are skipped when writing the output.
                For Each AuthorGroup In Resource.AuthorGroups
                    Dim CurrentAuthorGroup As Dictionary(Of String, Author) = Nothing

                    If Not AuthorGroups.TryGetValue(AuthorGroup, CurrentAuthorGroup) Then
                        ' Inside a group, author names are matched with the default comparer,
                        ' which is case-sensitive.
                        CurrentAuthorGroup = New Dictionary(Of String, Author)
                        AuthorGroups.Add(AuthorGroup, CurrentAuthorGroup)
                    End If
                Next AuthorGroup

                For Each Author In Resource.NonCreditsAuthors
                    ' When shown with the settings, one specific author name is left out of
                    ' the listing.
                    If Settings AndAlso Author.Name = "Alex Sample" Then
                        Continue For
                    End If

                    Dim Dictionaries As New List(Of Dictionary(Of String, Author))

                    If Author.Groups.Count > 0 Then
                        For Each AuthorGroup In Author.Groups
                            Dim CurrentAuthorGroup As Dictionary(Of String, Author) = Nothing

                            If Not AuthorGroups.TryGetValue(AuthorGroup, CurrentAuthorGroup) Then
                                CurrentAuthorGroup = New Dictionary(Of String, Author)
                                AuthorGroups.Add(AuthorGroup, CurrentAuthorGroup)
                            End If

                            Dictionaries.Add(CurrentAuthorGroup)
                        Next AuthorGroup
                    Else
                        Dictionaries.Add(Authors)
                    End If

                    For Each Dictionary In Dictionaries
                        Dim FoundAuthor As Author = Nothing

                        ' Repeat appearances of the same author across resources are merged
                        ' rather than listed twice.
                        If Dictionary.TryGetValue(Author.Name, FoundAuthor) Then
                            FoundAuthor.Combine(Author)
                        Else
                            ' A copy is stored so that merging never changes the resource's
                            ' own author object.
                            Dictionary.Add(Author.Name, New Author(Author))
                        End If
                    Next Dictionary
                Next Author

                For Each Category In Resource.Categories
                    If Not Categories.Contains(Category, StringComparer.OrdinalIgnoreCase) Then
                        Categories.Add(Category)
                    End If
                Next Category
            End If

            For Each RequiredHack In Resource.RequiredHacks
                If Not RequiredHacks.Contains(RequiredHack) Then
                    RequiredHacks.Add(RequiredHack)
                End If
            Next RequiredHack

            If TypeOf Resource Is Launcher.Mod Then
                Dim Mod_ = DirectCast(Resource, Launcher.Mod)

                ' A mod tied to a hack also inherits that hack's required hacks.
                If Mod_.Hack IsNot Nothing Then
                    For Each RequiredHack In Mod_.Hack.RequiredHacks
                        If Not RequiredHacks.Contains(RequiredHack) Then
                            RequiredHacks.Add(RequiredHack)
                        End If
                    Next RequiredHack
                End If

                For Each RequiredMod In Mod_.RequiredMods
                    ' Required mod names are deduplicated ignoring case. The first spelling
                    ' seen is the one displayed.
                    If Not RequiredMods.Contains(RequiredMod, StringComparer.OrdinalIgnoreCase) Then
                        RequiredMods.Add(RequiredMod)
                    End If
                Next RequiredMod

                For Each RequiredFramework In Mod_.RequiredFrameworks
                    If Not RequiredFrameworks.Contains(RequiredFramework) Then
                        RequiredFrameworks.Add(RequiredFramework)
                    End If
                Next RequiredFramework
            End If
        Next Resource

        If Authors.Count > 0 Then
            If FirstPart Then
                FirstPart = False
            Else
                GetInformation &= Escape(vbCrLf & vbCrLf, RTF)
            End If

            GetInformation &= Escape(If(Authors.Count = 1, LanguageLocalisation.Apply("Author:"), LanguageLocalisation.Apply("Authors:")), RTF, True)

            For Each Pair In Authors
                GetInformation &= Escape(vbCrLf & Pair.Value.ToString, RTF)
            Next Pair
        End If

        For Each Pair In AuthorGroups
            If Pair.Value.Count > 0 Then
                If FirstPart Then
                    FirstPart = False
                Else
                    GetInformation &= Escape(vbCrLf & vbCrLf, RTF)
                End If

                GetInformation &= Escape(LanguageLocalisation.ApplyFormat("{0}:", Pair.Key), RTF, True)

                For Each Author In Pair.Value
                    GetInformation &= Escape(vbCrLf & Author.Value.ToString, RTF)
                Next Author
            End If
        Next Pair

        ' Not Hacks must be tested before Categories.Count, because Categories is Nothing for
        ' hacks and AndAlso skips the rest of the test once Hacks is True.
        If Not Settings AndAlso Not Hacks AndAlso Categories.Count > 0 Then
            If FirstPart Then
                FirstPart = False
            Else
                GetInformation &= Escape(vbCrLf & vbCrLf, RTF)
            End If

            GetInformation &= Escape(LanguageLocalisation.Apply("Categories:"), RTF, True)

            If Categories.Count > 0 Then
                For Each Category In Categories
                    GetInformation &= Escape(vbCrLf & Category, RTF)
                Next Category
            Else
                GetInformation &= Escape(vbCrLf & "Miscellaneous", RTF)
            End If
        End If

        ' The Required Hacks heading is always shown, with "None" when the list is empty.
        ' Required mods and frameworks appear only when there are any.
        If About = False Then
            If FirstPart Then
                FirstPart = False
            Else
                GetInformation &= Escape(vbCrLf & vbCrLf, RTF)
            End If

            GetInformation &= Escape(LanguageLocalisation.Apply("Required Hacks:"), RTF, True)

            If RequiredHacks.Count > 0 Then
                For Each RequiredHack In RequiredHacks
                    GetInformation &= Escape(vbCrLf & RequiredHack.Title, RTF)
                Next RequiredHack
            Else
                GetInformation &= Escape(vbCrLf & LanguageLocalisation.Apply("None"), RTF)
            End If

            If RequiredMods.Count > 0 Then
                If FirstPart Then
                    FirstPart = False
                Else
                    GetInformation &= Escape(vbCrLf & vbCrLf, RTF)
                End If

                GetInformation &= Escape(LanguageLocalisation.Apply("Required Mods:"), RTF, True)

                For Each RequiredMod In RequiredMods
                    GetInformation &= Escape(vbCrLf & GetRequiredModDisplayName(Launcher, RequiredMod), RTF)
                Next RequiredMod
            End If

            If RequiredFrameworks.Count > 0 Then
                If FirstPart Then
                    FirstPart = False
                Else
                    GetInformation &= Escape(vbCrLf & vbCrLf, RTF)
                End If

                GetInformation &= Escape(LanguageLocalisation.Apply("Required Frameworks:"), RTF, True)

                For Each RequiredFramework In RequiredFrameworks
                    GetInformation &= Escape(vbCrLf & RequiredFramework.Title, RTF)
                Next RequiredFramework
            End If
        End If

        ' Output can only be empty when About is True, since otherwise the Required Hacks
        ' section is always written.
        If GetInformation = "" Then
            GetInformation = Escape("", RTF, True) & Escape(LanguageLocalisation.Apply("No information provided."), RTF)
        End If

        ' The RTF start and end are added once, around the whole text, after all pieces are
        ' escaped.
        If RTF Then
            GetInformation = RTFUtil.Start & GetInformation & RTFUtil.End
        End If
    End Function

    ''' <summary>
    ''' Decides whether the conditions of a setting are met. 
    ''' </summary>
    ''' <param name="Setting">The setting. </param>
    ''' <param name="Launcher">The launcher to which the mod belongs. </param>
    ''' <param name="GameEXEPath">The path of the game EXE. </param>
    ''' <returns>Whether the conditions of the setting are met. </returns>
    Public Function AreConditionsMet(Setting As Launcher.Mod.Setting, Launcher As Launcher, GameEXEPath As String) As Boolean
        ' All conditions must hold. An empty list gives True, and conditions of any other type
        ' are not checked.
        For Each Condition In Setting.Conditions
            If GetType(Launcher.Mod.Setting.MultipleChoiceSettingCondition).IsAssignableFrom(Condition.GetType) Then
                ' The current value comes from the launcher callback. When the callback gives
                ' Nothing, the setting's default is used instead.
                If Not CompareValue(DirectCast(Condition.ConditionSetting, Launcher.Mod.MultipleChoiceSetting).Options2.GetValue(If(Launcher.GetModMultipleChoiceSettingCallback(DirectCast(Condition.ConditionSetting, Launcher.Mod.MultipleChoiceSetting)), DirectCast(Condition.ConditionSetting, Launcher.Mod.MultipleChoiceSetting).GetDefaultValue(GameEXEPath))), _
                    DirectCast(Condition, Launcher.Mod.Setting.MultipleChoiceSettingCondition).Value, DirectCast(Condition, Launcher.Mod.Setting.MultipleChoiceSettingCondition).Operator) Then
                    Return False
                End If
            ElseIf GetType(Launcher.Mod.Setting.TickBoxSettingCondition).IsAssignableFrom(Condition.GetType) Then
                If Not (If(Launcher.GetModTickBoxSettingCallback(DirectCast(Condition.ConditionSetting, Launcher.Mod.TickBoxSetting)), DirectCast(Condition.ConditionSetting, Launcher.Mod.TickBoxSetting).DefaultValue) = _
                    DirectCast(Condition, Launcher.Mod.Setting.TickBoxSettingCondition).Value) Then
                    Return False
                End If
            ElseIf GetType(Launcher.Mod.Setting.NumberSettingCondition).IsAssignableFrom(Condition.GetType) Then
                If Not CompareValue(If(Launcher.GetModNumberSettingCallback(DirectCast(Condition.ConditionSetting, Launcher.Mod.NumberSetting)), DirectCast(Condition.ConditionSetting, Launcher.Mod.NumberSetting).DefaultValue), _
                    DirectCast(Condition, Launcher.Mod.Setting.NumberSettingCondition).Value, DirectCast(Condition, Launcher.Mod.Setting.NumberSettingCondition).Operator) Then
                    Return False
                End If
            ElseIf GetType(Launcher.Mod.Setting.IntegerSettingCondition).IsAssignableFrom(Condition.GetType) Then
                ' The integer value is rounded and converted to Double before being compared
                ' with the condition value.
                If Not CompareValue(CDbl(Math.Round(If(Launcher.GetModIntegerSettingCallback(DirectCast(Condition.ConditionSetting, Launcher.Mod.IntegerSetting)), DirectCast(Condition.ConditionSetting, Launcher.Mod.IntegerSetting).DefaultValue))), _
                    DirectCast(Condition, Launcher.Mod.Setting.IntegerSettingCondition).Value, DirectCast(Condition, Launcher.Mod.Setting.IntegerSettingCondition).Operator) Then
                    Return False
                End If
            ElseIf GetType(Launcher.Mod.Setting.TextSettingCondition).IsAssignableFrom(Condition.GetType) Then
                ' Text and colour conditions only test equality. They have no operator.
                If Not (If(Launcher.GetModTextSettingCallback(DirectCast(Condition.ConditionSetting, Launcher.Mod.TextSetting)), DirectCast(Condition.ConditionSetting, Launcher.Mod.TextSetting).DefaultValue) = _
                    DirectCast(Condition, Launcher.Mod.Setting.TextSettingCondition).Value) Then
                    Return False
                End If
            ElseIf GetType(Launcher.Mod.Setting.ColourSettingCondition).IsAssignableFrom(Condition.GetType) Then
                If Not (If(Launcher.GetModColourSettingCallback(DirectCast(Condition.ConditionSetting, Launcher.Mod.ColourSetting)), DirectCast(Condition.ConditionSetting, Launcher.Mod.ColourSetting).DefaultValue) = _
                    DirectCast(Condition, Launcher.Mod.Setting.ColourSettingCondition).Value) Then
                    Return False
                End If
            End If
        Next Condition
        Return True
    End Function

    ''' <summary>
    ''' Decides whether a mod can be compiled with the only-compile section editor. 
    ''' </summary>
    ''' <param name="Mod">The mod. </param>
    ''' <param name="HasOutputPath">Returns whether the mod has an output path. It is only set if the mod can be compiled. </param>
    ''' <returns>Whether the mod can be compiled with the only-compile section editor. </returns>
    Public Function IsModCompilable([Mod] As Launcher.Mod, ByRef HasOutputPath As Boolean) As Boolean
        ' Compiled mods and mods tied to a hack are refused. HasOutputPath is left untouched
        ' in that case.
        If [Mod].Compiled Then
            Return False
        ElseIf [Mod].Hack IsNot Nothing Then
            Return False
        Else
            HasOutputPath = ([Mod].OnlyCompileSection.OutputPath IsNot Nothing)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Decides whether mods can be compiled with the only-compile section editor. 
    ''' </summary>
    ''' <param name="Mods">The mods. </param>
    ''' <param name="HaveOutputPaths">Returns whether the mods have output paths. It is only set if the mods can be compiled. </param>
    ''' <returns>Whether the mods can be compiled with the only-compile section editor, which requires them all to have output paths or all to have none. </returns>
    Public Function AreModsCompilable(Mods As Launcher.Mod(), ByRef HaveOutputPaths As Boolean) As Boolean
        ' Mixing mods with and without output paths is refused. Every mod must match the first
        ' one.
        Dim HaveOutputPath As Boolean, HaveOutputPaths_ As Boolean

        For Each Mod_ In Mods
            If Not IsModCompilable(Mod_, HaveOutputPath) Then
                Return False
            ElseIf Mod_ Is Mods.First Then
                HaveOutputPaths_ = HaveOutputPath
            ElseIf HaveOutputPath <> HaveOutputPaths_ Then
                Return False
            End If
        Next Mod_

        ' With an empty array the loop never runs, so this returns True with HaveOutputPaths
        ' False. On any refusal HaveOutputPaths is not written.
        HaveOutputPaths = HaveOutputPaths_
        Return True
    End Function

    ''' <summary>
    ''' Decides whether a mod can be decompiled. 
    ''' </summary>
    ''' <param name="Mod">The mod. </param>
    ''' <returns>Whether the mod can be decompiled. </returns>
    Public Function IsModDecompilable([Mod] As Launcher.Mod) As Boolean
        Return [Mod].Compiled AndAlso [Mod].OnlyCompileSection.Decompilable AndAlso Not [Mod].Encryption
    End Function

    ''' <summary>
    ''' Decides whether mods can be decompiled. 
    ''' </summary>
    ''' <param name="Mods">The mods. </param>
    ''' <returns>Whether the mods can be decompiled. </returns>
    Public Function AreModsDecompilable(Mods As Launcher.Mod()) As Boolean
        ' An empty array returns True.
        For Each Mod_ In Mods
            If Not IsModDecompilable(Mod_) Then
                Return False
            End If
        Next Mod_

        Return True
    End Function

    ''' <summary>
    ''' Joins the conflicts with a blank line between each. An empty array gives "".
    ''' </summary>
    Public Function FormatConflicts(Conflicts As Launcher.ConflictingMod()) As String
        FormatConflicts = ""

        For Each Conflict In Conflicts
            ' The check compares references with the first element, so only the first element
            ' has no separator before it.
            If Conflict IsNot Conflicts.First Then
                FormatConflicts &= vbCrLf
                FormatConflicts &= vbCrLf
            End If

            FormatConflicts &= Conflict.ToString
        Next Conflict
    End Function

    ''' <summary>
    ''' The user-agent in cases where it would generally be constant. 
    ''' </summary>
    ''' <returns>The user-agent. </returns>
    Public Function GetUserAgent() As String
        ' An override is returned as it is, without the OS, multiplayer or testing tags.
        If OverrideUserAgent IsNot Nothing Then
            Return OverrideUserAgent
        End If

        Dim Version = Reflection.Assembly.GetExecutingAssembly.GetName.Version
        GetUserAgent = "MeldaraSimpsonsHitAndRunModLauncher/" & FormatVersion(Version)

        Dim OSVersionInfo As New OSVERSIONINFOW
        ' RtlGetVersion reads dwOSVersionInfoSize to know which structure it was given, so the
        ' size must be set before the call. Unlike GetVersionEx, it reports the real OS
        ' version regardless of the application manifest.
        OSVersionInfo.dwOSVersionInfoSize = CUInt(Runtime.InteropServices.Marshal.SizeOf(OSVersionInfo))
        RtlGetVersion(OSVersionInfo)

        ' Example on 64-bit Windows 10 in a 64-bit process: " (Windows NT 10.0; Win64; x64)".
        ' In a WOW64 process it is " (Windows NT 10.0; WOW64)" instead.
        GetUserAgent &= " (Windows NT " & OSVersionInfo.dwMajorVersion & "." & OSVersionInfo.dwMinorVersion
        If IsWow64Process() Then
            GetUserAgent &= "; WOW64"
        Else
            Dim SystemInfo As New SYSTEM_INFO
            ' A missing entry point or DLL only shows up when the method is first called, so
            ' the call is wrapped and falls back to GetSystemInfo.
            Try
                GetNativeSystemInfo(SystemInfo)
            Catch ex As Exception When TypeOf ex Is EntryPointNotFoundException OrElse TypeOf ex Is DllNotFoundException
                GetSystemInfo(SystemInfo)
            End Try
            ' Only 64-bit architectures add a token. x86, ARM and the rest leave just the OS
            ' version, e.g. " (Windows NT 10.0)".
            If SystemInfo.wProcessorArchitecture = PROCESSOR_ARCHITECTURE.AMD64 Then
                GetUserAgent &= "; Win64; x64"
            ElseIf SystemInfo.wProcessorArchitecture = PROCESSOR_ARCHITECTURE.IA64 Then
                GetUserAgent &= "; Win64; IA64"
            End If
        End If
        GetUserAgent &= ")"

        If LauncherConfig.Multiplayer Then
            GetUserAgent &= " (Multiplayer)"
        End If

        If LauncherConfig.PublicTesting IsNot Nothing Then
            GetUserAgent &= " (PublicTesting/" & LauncherConfig.PublicTesting & ")"
        ElseIf LauncherConfig.Multiplayer = False AndAlso CompareVersion(Version, New Version(1, 23, 2), VersionComparisonType.LaterNotSame) Then
            GetUserAgent &= " (NotPublicTesting)"
        End If

        If Launcher.Testing Then
            GetUserAgent &= " (Testing)"
        End If
    End Function

    ''' <summary>
    ''' Gets a Boolean configuration value, or, if it isn't set as a Boolean, true if the flag is set or the default value is true.  
    ''' </summary>
    ''' <param name="Settings">The settings. </param>
    ''' <param name="Section">The section. </param>
    ''' <param name="Name">The name. </param>
    ''' <param name="DefaultValue">The default value. </param>
    Public Function GetBooleanOrFlag(Settings As Settings, Section As String, Name As String, DefaultValue As Boolean) As Boolean
        ' An explicit Boolean value wins, even False over a True default. Otherwise a True
        ' default gives True whatever the flag. Example: unset, default False, flag present
        ' gives True.
        Dim Value = Settings.GetBoolean(Section, Name)
        If Value IsNot Nothing Then
            Return Value.Value
        Else
            Return DefaultValue OrElse Settings.GetFlag(Section, Name)
        End If
    End Function

    ''' <summary>
    ''' A tag containing information on a mod setting. 
    ''' </summary>
    Public Class ModSettingTag

        ''' <summary>
        ''' The setting control. 
        ''' </summary>
        Public Control As Control

        ''' <summary>
        ''' The setting control's label. 
        ''' </summary>
        Public Label As Label

        ''' <summary>
        ''' Creates a tag containing information on a mod setting. 
        ''' </summary>
        ''' <param name="Control">The setting control. </param>
        ''' <param name="Label">The setting control's label. </param>
        Public Sub New(Control As Control, Label As Label)
            Me.Control = Control
            Me.Label = Label
        End Sub

    End Class

    ''' <summary>
    ''' An author with a date modified. 
    ''' </summary>
    Public Class Author
        Inherits Launcher.Author

        ''' <summary>
        ''' The date modified. 
        ''' </summary>
        Public DateModified As Date? = Nothing

        ''' <summary>
        ''' Creates an author. 
        ''' </summary>
        ''' <param name="Groups">The groups to which this author belongs. </param>
        ''' <param name="Name">The name. </param>
        ''' <param name="Title">The title. </param>
        ''' <param name="Website">The website. </param>
        ''' <param name="Notes">The notes. </param>
        ''' <param name="DateModified">The date modified. </param>
        ''' <param name="Credits">Whether the author is credited. </param>
        Public Sub New(Groups As List(Of String), Name As String, Title As String, Website As String, Notes As String, DateModified As Date?, Credits As Boolean)
            MyBase.New(Groups, Name, Title, Website, Notes, Credits)


            Me.DateModified = DateModified
        End Sub

        ''' <summary>
        ''' Creates an author from any launcher author, with the given date modified.
        ''' </summary>
        Public Sub New(Author As Launcher.Author, DateModified As Date?)
            Me.New(Author.Groups, Author.Name, Author.Title, Author.Website, Author.Notes, DateModified, Author.Credits)
        End Sub

        ''' <summary>
        ''' Creates an author from a resource author, taking the date modified from the resource. 
        ''' </summary>
        ''' <param name="Author">The resource author whose data is to be preserved. </param>
        Public Sub New(Author As Launcher.Resource.Author)
            ' The date modified comes from the resource that owns the author.
            Me.New(DirectCast(Author, Launcher.Author), Author.Resource.DateModified)
        End Sub

        ''' <summary>
        ''' Combines another copy of an author with this one, taking the title, website and date modified of the later copy and dropping notes that differ. 
        ''' </summary>
        ''' <param name="Author">The other copy of the author. </param>
        ''' <param name="DateModified">The other modified date. </param>
        Public Overloads Sub Combine(Author As Launcher.Author, DateModified As Date?)
            ' The title and website are replaced only when both dates are set and the incoming
            ' one is strictly later. If either date is Nothing, or the dates are equal, the
            ' values already held are kept.
            If DateModified IsNot Nothing AndAlso Me.DateModified IsNot Nothing AndAlso DateModified > Me.DateModified Then
                Title = Author.Title
                Website = Author.Website
                Me.DateModified = DateModified
            End If

            ' Notes survive only while every copy has the same notes, compared ignoring case.
            ' Once dropped they stay Nothing, because a Nothing Notes is never filled again.
            If Notes IsNot Nothing AndAlso (Author.Notes Is Nothing OrElse String.Compare(Notes, Author.Notes, ignoreCase:=True) <> 0) Then
                Notes = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Combines another copy of an author from a resource with this one, using the date modified of the resource. 
        ''' </summary>
        ''' <param name="Author">The other copy of the author. </param>
        Public Overloads Sub Combine(Author As Launcher.Resource.Author)
            ' Uses the date modified of the resource that owns the incoming author.
            Me.Combine(DirectCast(Author, Launcher.Author), Author.Resource.DateModified)
        End Sub

    End Class

    ''' <summary>
    ''' How CompareVersion compares its first version with its second.
    ''' </summary>
    Public Enum VersionComparisonType
        Equal
        GreaterThanOrEqual
        LessThan
        LaterNotSame
    End Enum

    ''' <summary>
    ''' Compares two versions. Missing components count as 0, and so does a missing version: any version is greater
    ''' than or equal to Nothing.
    ''' </summary>
    Public Function CompareVersion(A As Version, B As Version, Type As VersionComparisonType) As Boolean
        Dim Result As Integer = GetVersionParts(A).Zip(GetVersionParts(B), Function(X, Y) X.CompareTo(Y)).FirstOrDefault(Function(C) C <> 0)
        Select Case Type
            Case VersionComparisonType.Equal
                Return Result = 0
            Case VersionComparisonType.GreaterThanOrEqual
                Return Result >= 0
            Case VersionComparisonType.LessThan
                Return Result < 0
            Case Else
                Return Result > 0
        End Select
    End Function

    Private Function GetVersionParts(Version As Version) As Integer()
        If Version Is Nothing Then Return {0, 0, 0, 0}
        Return {Version.Major, Version.Minor, Math.Max(Version.Build, 0), Math.Max(Version.Revision, 0)}
    End Function

    ''' <summary>
    ''' Formats a version as major.minor with build and revision only when they are not 0, e.g. "1.22.2" or "1.23".
    ''' </summary>
    Public Function FormatVersion(Version As Version) As String
        Dim Parts As List(Of Integer) = GetVersionParts(Version).ToList()
        While Parts.Count > 2 AndAlso Parts.Last() = 0
            Parts.RemoveAt(Parts.Count - 1)
        End While
        Return String.Join(".", Parts)
    End Function

    ''' <summary>
    ''' Whether this is a 32-bit process on a 64-bit system.
    ''' </summary>
    Public Function IsWow64Process() As Boolean
        Return Not Environment.Is64BitProcess AndAlso Environment.Is64BitOperatingSystem
    End Function

End Module
