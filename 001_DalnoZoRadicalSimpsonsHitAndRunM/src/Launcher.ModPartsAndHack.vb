Imports DalnoZo
Imports System.IO
Imports System.Xml.Serialization
Imports System.Drawing
Imports System.Security.Cryptography

Partial Public Class Launcher
    Implements IDisposable

#Region "Misc"
    Partial Public Class [Mod]
        Inherits Launcher.Resource
        Implements IDisposable

#Region "Structures"
        Partial Public Class SettingGroup
#Region "Methods"
            ''' <summary>
            ''' A group is visible when at least one of its settings is. An empty group is never
            ''' visible, and the loop stops at the first visible setting.
            ''' </summary>
            Public Function IsVisible() As Boolean
                For Each S As Setting In Me.Settings
                    If S.IsVisible() Then Return True
                Next S
                Return False
            End Function
#End Region
        End Class

        ''' <summary>
        ''' A named page of setting groups. ToString returns the name, so the page can be shown
        ''' directly in lists.
        ''' </summary>
        Public Class SettingPage
            Public Name As String
            Public Groups As New List(Of SettingGroup)

            Public Overrides Function ToString() As String
                Return Name
            End Function

            Public Sub New(ByVal Name As String)
                Me.Name = Name
            End Sub

            ''' <summary>
            ''' Visibility bubbles up: a page is visible when any group is, and a group needs a
            ''' visible setting. A page whose groups are all empty reports False.
            ''' </summary>
            Public Function IsVisible() As Boolean
                For Each G As SettingGroup In Groups
                    If G.IsVisible() Then Return True
                Next G
                Return False
            End Function

            ''' <summary>
            ''' Only one end of the list is checked. Start picks the first group, otherwise the
            ''' last, and a name match there is returned. Groups further in are never searched, so
            ''' with groups A then B, GetGroup("A", True, False) compares against B, finds no match
            ''' and appends a second group named A. A created group is always appended at the end,
            ''' even when Start is True. With Create False, a miss returns Nothing.
            ''' </summary>
            Public Function GetGroup(ByVal Name As String, ByVal Create As Boolean, ByVal Start As Boolean) As SettingGroup
                ' Guards First and Last, which throw on an empty list. With no groups the call
                ' goes straight to creation or Nothing.
                If Groups.Count > 0 Then
                    If Extensions.NullAwareCompare(If(Start, Groups.First(), Groups.Last()).Name, Name, False) Then
                        Return If(Start, Groups.First(), Groups.Last())
                    End If
                End If
                If Create Then
                    Dim Group As New SettingGroup(Name)
                    Groups.Add(Group)
                    Return Group
                Else
                    Return Nothing
                End If
            End Function
        End Class

        ''' <summary>
        ''' Pairs an image with its size and source path. The icon owns the image, so disposing the
        ''' icon disposes the image and callers must not use it afterwards.
        ''' </summary>
        Public Class ModIcon
            Implements IDisposable

            Public Size As Integer
            Public Image As Image
            Public Path As String
            Private disposedValue As Boolean

            Public Sub New(ByVal Size As Integer, ByVal Image As Image, ByVal Path As String)
                Me.Size = Size
                Me.Image = Image
                Me.Path = Path
            End Sub

            ''' <summary>
            ''' disposedValue makes repeat calls do nothing. The image is disposed only on the
            ''' explicit path (disposing True), not during finalization, where managed objects may
            ''' already be gone.
            ''' </summary>
            Protected Overridable Sub Dispose(ByVal disposing As Boolean)
                If Not disposedValue Then
                    If disposing Then
                        Image.Dispose()
                    End If
                End If
                disposedValue = True
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                Dispose(True)
                ' Standard dispose pattern: the public call disposes managed state and tells the
                ' runtime no finalization is needed.
                GC.SuppressFinalize(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Compile options for building a mod into an .lmlm output: which files and folders go in,
        ''' what is minified, what metadata is kept, and which files are encrypted. Load fills it
        ''' from an INI section, and SetDefaults fills it without one.
        ''' </summary>
        Public Class CompileSection
            Public OutputPath As String
            Public Decompilable As Boolean
            ''' <summary>
            ''' NameRule's first argument is True for the Excluded… properties and False for the
            ''' Included… ones. Rules are appended in file order, with excluded ones before included
            ''' ones.
            ''' </summary>
            Public FileNameRules As New List(Of NameRule)
            Public FolderNameRules As New List(Of NameRule)
            Public MinifyArt As Boolean
            Public MinifyPNGs As Boolean
            Public MinifyXMLs As Boolean
            Public RewriteMetaINI As Boolean
            Public IncludeEmptyFolders As Boolean
            Public IncludeHidden As Boolean
            Public IncludeModifiedDates As Boolean
            Public Encryption As Boolean
            Public EncryptionNameRules As New List(Of NameRule)
            Public EncryptionMaximumSize As Long?

            Private Function GetEncryptionDefault(ByVal RequiredLauncher As Version) As Boolean
                Return Not Decompilable AndAlso RequiredLauncher IsNot Nothing AndAlso RequiredLauncher >= Launcher.Mod.EncryptionRequiredLauncher
            End Function

            ''' <summary>
            ''' Appends the seven built-in patterns as non-excluding rules. It never clears the
            ''' list, so every call adds another seven entries, and the user's rules from Load come
            ''' after these.
            ''' </summary>
            Private Sub AddDefaultEncryptionNameRules()
                EncryptionNameRules.Add(New NameRule(False, "*.ini"))
                EncryptionNameRules.Add(New NameRule(False, "*.xml"))
                EncryptionNameRules.Add(New NameRule(False, "*.lua"))
                EncryptionNameRules.Add(New NameRule(False, "*.con"))
                EncryptionNameRules.Add(New NameRule(False, "*.mfk"))
                EncryptionNameRules.Add(New NameRule(False, "*.cho"))
                EncryptionNameRules.Add(New NameRule(False, "*.spt"))
            End Sub

            Public Sub Load(ByVal Section As DalnoZo.INIFile.Section, ByVal RequiredLauncher As Version)
                Dim OutputPathProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("OutputPath", False, False)
                If OutputPathProperty IsNot Nothing Then
                    ' Environment variables are expanded before the check, so "%TEMP%\Out.lmlm"
                    ' passes once expanded. The suffix check is case sensitive, so a path ending
                    ' ".LMLM" is rejected with an exception.
                    OutputPath = Environment.ExpandEnvironmentVariables(OutputPathProperty.Value)
                    If Not OutputPath.EndsWith(".lmlm", StringComparison.InvariantCulture) Then
                        Throw New Exception(LanguageLocalisation.ApplyFormat("The value of the '{0}' property must end with '{1}'.", {"OutputPath", ".lmlm"}))
                    End If
                Else
                    ' With no OutputPath property the path is Nothing, not an empty string.
                    OutputPath = Nothing
                End If

                Dim DecompilableProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("Decompilable", False, False)
                If DecompilableProperty Is Nothing OrElse Not DecompilableProperty.GetValue(Decompilable) Then
                    Decompilable = False
                End If

                Dim ExcludedFileNameProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("ExcludedFileName", False, False)
                ' Each duplicate ExcludedFileName property becomes one excluding rule. The loop
                ' walks them with GetNextDuplicateProperty until it returns Nothing, and the same
                ' walk is used for the other repeated properties below.
                Do Until ExcludedFileNameProperty Is Nothing
                    FileNameRules.Add(New NameRule(True, ExcludedFileNameProperty.Value))
                    ExcludedFileNameProperty = ExcludedFileNameProperty.GetNextDuplicateProperty(False)
                Loop

                Dim IncludedFileNameProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("IncludedFileName", False, False)
                Do Until IncludedFileNameProperty Is Nothing
                    FileNameRules.Add(New NameRule(False, IncludedFileNameProperty.Value))
                    IncludedFileNameProperty = IncludedFileNameProperty.GetNextDuplicateProperty(False)
                Loop

                Dim ExcludedFolderNameProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("ExcludedFolderName", False, False)
                Do Until ExcludedFolderNameProperty Is Nothing
                    FolderNameRules.Add(New NameRule(True, ExcludedFolderNameProperty.Value))
                    ExcludedFolderNameProperty = ExcludedFolderNameProperty.GetNextDuplicateProperty(False)
                Loop

                Dim IncludedFolderNameProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("IncludedFolderName", False, False)
                Do Until IncludedFolderNameProperty Is Nothing
                    FolderNameRules.Add(New NameRule(False, IncludedFolderNameProperty.Value))
                    IncludedFolderNameProperty = IncludedFolderNameProperty.GetNextDuplicateProperty(False)
                Loop

                Dim MinifyArtProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("MinifyArt", False, False)
                If MinifyArtProperty Is Nothing OrElse Not MinifyArtProperty.GetValue(MinifyArt) Then
                    MinifyArt = Not Decompilable
                End If

                Dim MinifyPNGsProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("MinifyPNGs", False, False)
                If MinifyPNGsProperty Is Nothing OrElse Not MinifyPNGsProperty.GetValue(MinifyPNGs) Then
                    MinifyPNGs = Not Decompilable
                End If

                Dim MinifyXMLsProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("MinifyXMLs", False, False)
                If MinifyXMLsProperty Is Nothing OrElse Not MinifyXMLsProperty.GetValue(MinifyXMLs) Then
                    MinifyXMLs = Not Decompilable
                End If

                Dim IncludeHiddenProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("IncludeHidden", False, False)
                If IncludeHiddenProperty Is Nothing OrElse Not IncludeHiddenProperty.GetValue(IncludeHidden) Then
                    IncludeHidden = Decompilable
                End If

                Dim IncludeModifiedDatesProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("IncludeModifiedDates", False, False)
                If IncludeModifiedDatesProperty Is Nothing OrElse Not IncludeModifiedDatesProperty.GetValue(IncludeModifiedDates) Then
                    IncludeModifiedDates = Decompilable
                End If

                Dim IncludeEmptyFoldersProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("IncludeEmptyFolders", False, False)
                If IncludeEmptyFoldersProperty Is Nothing OrElse Not IncludeEmptyFoldersProperty.GetValue(IncludeEmptyFolders) Then
                    IncludeEmptyFolders = Decompilable
                End If

                Dim RewriteMetaINIProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("RewriteMetaINI", False, False)
                If RewriteMetaINIProperty Is Nothing OrElse Not RewriteMetaINIProperty.GetValue(RewriteMetaINI) Then
                    RewriteMetaINI = Not Decompilable
                End If

                Dim EncryptionProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("Encryption", False, False)
                If EncryptionProperty Is Nothing OrElse Not EncryptionProperty.GetValue(Me.Encryption) Then
                    Me.Encryption = GetEncryptionDefault(RequiredLauncher)
                End If

                ' The built-in patterns go in before the user's rules, so NonencryptedFileName and
                ' EncryptedFileName entries come after them in the list.
                AddDefaultEncryptionNameRules()

                Dim NonencryptedFileNameProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("NonencryptedFileName", False, False)
                Do Until NonencryptedFileNameProperty Is Nothing
                    ' Nonencrypted names become excluding rules (True) and encrypted names become
                    ' non-excluding ones (False). This matches the convention of the file and
                    ' folder rules.
                    EncryptionNameRules.Add(New NameRule(True, NonencryptedFileNameProperty.Value))
                    NonencryptedFileNameProperty = NonencryptedFileNameProperty.GetNextDuplicateProperty(False)
                Loop

                Dim EncryptedFileNameProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("EncryptedFileName", False, False)
                Do Until EncryptedFileNameProperty Is Nothing
                    EncryptionNameRules.Add(New NameRule(False, EncryptedFileNameProperty.Value))
                    EncryptedFileNameProperty = EncryptedFileNameProperty.GetNextDuplicateProperty(False)
                Loop

                Dim EncryptionMaximumSizeProperty As DalnoZo.INIFile.Section.Property = Section.GetProperty("EncryptionMaximumSize", False, False)
                Dim MaximumSize As Long
                ' A missing or unreadable size leaves EncryptionMaximumSize as Nothing. Only a
                ' value GetValue reads as a Long is stored.
                If EncryptionMaximumSizeProperty IsNot Nothing AndAlso EncryptionMaximumSizeProperty.GetValue(MaximumSize) Then
                    EncryptionMaximumSize = MaximumSize
                Else
                    EncryptionMaximumSize = Nothing
                End If
            End Sub

            Public Sub SetDefaults(ByVal RequiredLauncher As Version)
                OutputPath = Nothing
                Decompilable = False
                MinifyArt = True
                MinifyPNGs = True
                MinifyXMLs = True
                RewriteMetaINI = True
                IncludeHidden = False
                IncludeModifiedDates = False
                IncludeEmptyFolders = False
                Me.Encryption = GetEncryptionDefault(RequiredLauncher)
                AddDefaultEncryptionNameRules()
                EncryptionMaximumSize = Nothing
            End Sub
        End Class

        Public Class MountStep
            Public [Type] As Types

            Public Overrides Function ToString() As String
                ' Any "|" in the type name is escaped with a backslash, and a "|" is appended as a
                ' terminator. EncryptedModData becomes "EncryptedModData|", so each step's text
                ' ends in an unescaped pipe.
                Return DalnoZo.Util.EscapeCharacters(Me.Type.ToString(), {"|"c}, "\"c) & "|"
            End Function

            Public Sub New(ByVal [Type] As Types)
                Me.Type = [Type]
            End Sub

            Public Enum Types As Integer
                EncryptedModData = 0
            End Enum
        End Class
#End Region

        ''' <summary>
        ''' Writes the archive with its directory encrypted and its file data unencrypted after it.
        ''' Data2Copyable instead encrypts the whole archive.
        ''' </summary>
        Private Class Data1Copyable
            Inherits LSPArchiveCopyable

            Public Sub New(ByVal Archive As DalnoZo.LSPArchive)
                MyBase.New(Archive)
            End Sub

            Public Overrides Sub CopyTo(ByVal Stream As System.IO.Stream)
                ' With Launcher.DummyEncryption set, the plain base copy is used and nothing is
                ' encrypted.
                If Launcher.DummyEncryption Then
                    MyBase.CopyTo(Stream)
                    Return
                End If
                Using ArchiveStream As New SubStream(Stream)
                    Dim Position As Long = ArchiveStream.Position
                    Archive.SetDataPositions(Position)
                    ' Data positions are set from the start offset before anything is written,
                    ' because the directory goes out first and must already reflect them.
                    ' ArchiveStream is written to again after this encryption stream is disposed, so
                    ' the encryption stream must leave it open.
                    Using EncryptionStream As New Encryption.Stream(ArchiveStream, CryptoStreamMode.Write, False)
                        Archive.SaveDirectory(EncryptionStream)
                    End Using
                    ' The data goes to ArchiveStream directly, after the encrypted directory, so
                    ' only the directory passes through encryption.
                    Archive.SaveData(ArchiveStream)
                End Using
            End Sub
        End Class

        Private Class Data2Copyable
            Inherits LSPArchiveCopyable

            Public Sub New(ByVal Archive As DalnoZo.LSPArchive)
                MyBase.New(Archive)
            End Sub

            ''' <summary>
            ''' Unlike Data1Copyable, the entire archive, directory and data together, is written
            ''' through one encryption stream, and no data positions are set beforehand.
            ''' </summary>
            Public Overrides Sub CopyTo(ByVal Stream As System.IO.Stream)
                ' Same bypass as Data1Copyable: DummyEncryption writes the archive unencrypted.
                If Launcher.DummyEncryption Then
                    MyBase.CopyTo(Stream)
                    Return
                End If
                Using ArchiveStream As New SubStream(Stream)
                    Using EncryptionStream As New Encryption.Stream(ArchiveStream, CryptoStreamMode.Write, False)
                        Archive.Save(EncryptionStream)
                    End Using
                End Using
            End Sub
        End Class

        Public Enum Directory As Integer
            Root = 0
            CustomFiles = 1
            Icons = 2
            Resources = 3
            AdditionalFiles = 4
            CustomText = 5
        End Enum

    End Class
    ''' <summary>
    ''' A hack resource read from its meta INI. LoadMeta fills the fields, and the query methods
    ''' decide whether a mod, hack or the launcher may require it, which launcher versions it
    ''' targets, and whether it is forwards compatible.
    ''' </summary>
    Public Class Hack
        Inherits Launcher.Resource

        ''' <summary>
        ''' Filled from each RequiredLauncher property. LoadMeta requires at least one entry, and
        ''' the first entry supplies the default Version.
        ''' </summary>
        Public RequiredLaunchers As New List(Of Version)
        Public Version As String
        ''' <summary>
        ''' ResourceRequire lets mods and hacks require this hack, while HackRequire lets only hacks
        ''' do so. Both are private and reach callers only through CanBeRequired.
        ''' </summary>
        Private ResourceRequire As Boolean
        Public LauncherRequire As Boolean
        Private HackRequire As Boolean
        Public IgnoreLegacyModRequire As Boolean
        ''' <summary>
        ''' A non-empty list lets the launcher require the hack even when LauncherRequire is False.
        ''' </summary>
        Public CommandLineArgumentRequires As New List(Of String)
        Public Advanced As Boolean
        Public Mod2 As Launcher.Mod
        Public RequiredLicenses As New List(Of String)
        Public SupportingHacks As New List(Of String)
        Public ModFileConditions As New List(Of Launcher.ModFileCondition)
        Public ModFolderConditions As New List(Of Launcher.ModFileCondition)
        ''' <summary>
        ''' The set ignores case, so ".txt" and ".TXT" count as one extension and repeats are
        ''' dropped.
        ''' </summary>
        Public SupportedExtensions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Kept as ordered key/value pairs rather than a dictionary, so repeated keys and section
        ''' order are kept.
        ''' </summary>
        Public RedirectedExtensions As New List(Of KeyValuePair(Of String, String))
        Public RequiredSystem As Version
        Public OldMode As Launcher.OldMode
        Public RequiredDLLs As New List(Of String)

        ''' <summary>
        ''' Checks run in order. A requiring mod or hack succeeds when ResourceRequire is set, a
        ''' requiring hack also succeeds with HackRequire, and the launcher succeeds with
        ''' LauncherRequire or any command-line argument requirement. Example: with HackRequire True
        ''' and ResourceRequire False, (False, True, False) gives True and (True, False, False)
        ''' gives False.
        ''' </summary>
        Public Function CanBeRequired(ByVal [Mod] As Boolean, ByVal Hack As Boolean, ByVal Launcher As Boolean) As Boolean
            If ([Mod] Or Hack) AndAlso ResourceRequire Then
                Return True
            ElseIf Hack AndAlso HackRequire Then
                Return True
            ElseIf Launcher AndAlso (LauncherRequire OrElse CommandLineArgumentRequires.Count > 0) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The flags come from the runtime type of the requiring resource. Launcher is always
        ''' passed as False, so the launcher-related flags are never consulted here.
        ''' </summary>
        Public Function CanBeRequired(ByVal RequiringResource As Launcher.Resource) As Boolean
            Return CanBeRequired(TypeOf RequiringResource Is Launcher.Mod, TypeOf RequiringResource Is Launcher.Hack, False)
        End Function

        ''' <summary>
        ''' Returns True at the first entry in RequiredLaunchers for which Util.CompareVersion
        ''' reports LessThan against the given version. An empty list gives False.
        ''' </summary>
        Public Function HasRequiredLauncher(ByVal RequiredLauncher As Version) As Boolean
            For Each Current As Version In RequiredLaunchers
                If Util.CompareVersion(RequiredLauncher, Current, Util.VersionComparisonType.LessThan) Then Return True
            Next Current
            Return False
        End Function

        ''' <summary>
        ''' True when any version in the given list passes the single-version check, and False for
        ''' an empty list. The parameter shadows the field of the same name, so the loop walks the
        ''' argument.
        ''' </summary>
        Public Function HasRequiredLauncher(ByVal RequiredLaunchers As IList(Of Version)) As Boolean
            For Each Current As Version In RequiredLaunchers
                If HasRequiredLauncher(Current) Then Return True
            Next Current
            Return False
        End Function

        ''' <summary>
        ''' RequiredLaunchers may be Nothing, which leaves the list empty. Otherwise the given
        ''' versions are added to this hack's own list.
        ''' </summary>
        Public Sub New(ByVal Launcher As Launcher, ByVal Name As String, ByVal Path As String, ByVal Combined As Boolean, ByVal RequiredLaunchers As IEnumerable(Of Version), ByVal OldMode As Launcher.OldMode)
            MyBase.New(Launcher, Name, Path, Combined)
            Me.Mod2 = Nothing
            If RequiredLaunchers IsNot Nothing Then
                Me.RequiredLaunchers.AddRange(RequiredLaunchers)
            End If
            Me.OldMode = OldMode
        End Sub

#Region "Load"
        ''' <summary>
        ''' Parses each RequiredLauncher property, duplicates included, into a Version appended to
        ''' the caller's list. New Version throws on text it cannot parse. With Launcher.Testing
        ''' set, a version already in the list breaks into the debugger but is still added.
        ''' </summary>
        Public Shared Sub LoadRequiredLaunchers(ByVal MiscellaneousSection As DalnoZo.INIFile.Section, ByVal RequiredLaunchers As List(Of Version))
            Dim Version As Version
            Dim RequiredLauncherProperty As DalnoZo.INIFile.Section.Property

            RequiredLauncherProperty = MiscellaneousSection.GetProperty("RequiredLauncher", False, False)
            Do Until RequiredLauncherProperty Is Nothing
                Version = New Version(RequiredLauncherProperty.Value)
                If Launcher.Testing AndAlso RequiredLaunchers.Contains(Version) Then
                    System.Diagnostics.Debugger.Break()
                End If
                RequiredLaunchers.Add(Version)
                RequiredLauncherProperty = RequiredLauncherProperty.GetNextDuplicateProperty(False)
            Loop
        End Sub
        Private Sub LoadRequiredLaunchers(ByVal MiscellaneousSection As DalnoZo.INIFile.Section)
            Hack.LoadRequiredLaunchers(MiscellaneousSection, Me.RequiredLaunchers)
            ' At least one RequiredLauncher is mandatory. LoadMeta relies on this when it reads
            ' RequiredLaunchers(0).
            If Me.RequiredLaunchers.Count < 1 Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' section missing '{1}' property.", {"Miscellaneous", "RequiredLauncher"}))
        End Sub
        ''' <summary>
        ''' Runs the base meta load first and returns False, without touching this hack's fields,
        ''' when that fails. RequiredLaunchers must then load before Version, since the default
        ''' version is built from its first entry. The repeated-property lists are appended to,
        ''' never cleared, so loading twice into one instance would double them.
        ''' </summary>
        Public Overrides Function LoadMeta(ByVal MetaFile As DalnoZo.INIFile, ByVal MiscellaneousSection As DalnoZo.INIFile.Section, ByVal IgnoreDisabled As Boolean, ByVal IgnoreRequiredHacks As Boolean) As Boolean
            Dim VersionProperty As DalnoZo.INIFile.Section.Property
            Dim SupportsEnglishProperty As DalnoZo.INIFile.Section.Property
            Dim SupportsDemoProperty As DalnoZo.INIFile.Section.Property
            Dim SupportsInternationalProperty As DalnoZo.INIFile.Section.Property
            Dim SupportsBestSellerSeriesProperty As DalnoZo.INIFile.Section.Property
            Dim ResourceRequireProperty As DalnoZo.INIFile.Section.Property
            Dim LauncherRequireProperty As DalnoZo.INIFile.Section.Property
            Dim HackRequireProperty As DalnoZo.INIFile.Section.Property
            Dim IgnoreLegacyModRequireProperty As DalnoZo.INIFile.Section.Property
            Dim CommandLineArgumentRequireProperty As DalnoZo.INIFile.Section.Property
            Dim AdvancedProperty As DalnoZo.INIFile.Section.Property
            Dim ModProperty As DalnoZo.INIFile.Section.Property
            Dim RequiredLicenseProperty As DalnoZo.INIFile.Section.Property
            Dim SupportingHackProperty As DalnoZo.INIFile.Section.Property
            Dim SupportedFileProperties As List(Of String)
            Dim SupportedFolderProperties As List(Of String)
            Dim RequiredFileProperties As List(Of String)
            Dim RequiredFolderProperties As List(Of String)
            Dim AllowedFileProperties As List(Of String)
            Dim AllowedFolderProperties As List(Of String)
            Dim SupportedFileProperty As DalnoZo.INIFile.Section.Property
            Dim SupportedFolderProperty As DalnoZo.INIFile.Section.Property
            Dim RequiredFileProperty As DalnoZo.INIFile.Section.Property
            Dim RequiredFolderProperty As DalnoZo.INIFile.Section.Property
            Dim AllowedFileProperty As DalnoZo.INIFile.Section.Property
            Dim AllowedFolderProperty As DalnoZo.INIFile.Section.Property
            Dim ModFileConditionSection As DalnoZo.INIFile.Section
            Dim ModFolderConditionSection As DalnoZo.INIFile.Section
            Dim FileHackProperty As DalnoZo.INIFile.Section.Property
            Dim FileNameProperty As DalnoZo.INIFile.Section.Property
            Dim FileHackRequiredProperty As DalnoZo.INIFile.Section.Property
            Dim HackRequired As Boolean
            Dim FileRequired As Boolean
            Dim ModFileCondition As Launcher.ModFileCondition
            Dim FolderHackProperty As DalnoZo.INIFile.Section.Property
            Dim FolderNameProperty As DalnoZo.INIFile.Section.Property
            Dim FolderHackRequiredProperty As DalnoZo.INIFile.Section.Property
            Dim FolderHackRequired As Boolean
            Dim FolderFileRequired As Boolean
            Dim ModFolderCondition As Launcher.ModFileCondition
            Dim RedirectedExtensionsSection As DalnoZo.INIFile.Section
            Dim SupportedExtensionProperty As DalnoZo.INIFile.Section.Property
            Dim RequiredSystemProperty As DalnoZo.INIFile.Section.Property
            Dim RequiredDLLProperty As DalnoZo.INIFile.Section.Property

            If Not MyBase.LoadMeta(MetaFile, MiscellaneousSection, IgnoreDisabled, IgnoreRequiredHacks) Then Return False

            ' In testing builds with no public testing configuration, an unreleased hack breaks
            ' into the debugger.
            If Launcher.Testing AndAlso LauncherConfig.PublicTesting Is Nothing AndAlso Me.IsUnreleased(False, True) Then System.Diagnostics.Debugger.Break()

            Me.LoadRequiredLaunchers(MiscellaneousSection)
            VersionProperty = MiscellaneousSection.GetProperty("Version", False, False)
            If VersionProperty IsNot Nothing Then
                Me.Version = VersionProperty.Value
            Else
                ' The two-argument If() takes LauncherConfig.PublicTesting when it is not Nothing.
                ' Otherwise it takes the formatted first required launcher version.
                Me.Version = If(LauncherConfig.PublicTesting, Util.FormatVersion(Me.RequiredLaunchers(0)))
            End If

            SupportsEnglishProperty = MiscellaneousSection.GetProperty("SupportsEnglish", False, False)
            If SupportsEnglishProperty IsNot Nothing Then
                ' The result of GetValue is ignored when the property is present, so an unreadable
                ' value leaves the field as it was. Only a missing property forces False. The same
                ' holds for each flag below.
                SupportsEnglishProperty.GetValue(Me.SupportsEnglish)
            Else
                Me.SupportsEnglish = False
            End If

            SupportsDemoProperty = MiscellaneousSection.GetProperty("SupportsDemo", False, False)
            If SupportsDemoProperty IsNot Nothing Then
                SupportsDemoProperty.GetValue(Me.SupportsDemo)
            Else
                Me.SupportsDemo = False
            End If

            SupportsInternationalProperty = MiscellaneousSection.GetProperty("SupportsInternational", False, False)
            If SupportsInternationalProperty IsNot Nothing Then
                SupportsInternationalProperty.GetValue(Me.SupportsInternational)
            Else
                Me.SupportsInternational = False
            End If

            SupportsBestSellerSeriesProperty = MiscellaneousSection.GetProperty("SupportsBestSellerSeries", False, False)
            If SupportsBestSellerSeriesProperty IsNot Nothing Then
                SupportsBestSellerSeriesProperty.GetValue(Me.SupportsBestSellerSeries)
            Else
                Me.SupportsBestSellerSeries = False
            End If

            ResourceRequireProperty = MiscellaneousSection.GetProperty("ResourceRequire", False, False)
            If ResourceRequireProperty IsNot Nothing Then
                ResourceRequireProperty.GetValue(Me.ResourceRequire)
            Else
                Me.ResourceRequire = False
            End If

            LauncherRequireProperty = MiscellaneousSection.GetProperty("LauncherRequire", False, False)
            If LauncherRequireProperty IsNot Nothing Then
                LauncherRequireProperty.GetValue(Me.LauncherRequire)
            Else
                Me.LauncherRequire = False
            End If

            HackRequireProperty = MiscellaneousSection.GetProperty("HackRequire", False, False)
            If HackRequireProperty IsNot Nothing Then
                HackRequireProperty.GetValue(Me.HackRequire)
            Else
                Me.HackRequire = False
            End If

            IgnoreLegacyModRequireProperty = MiscellaneousSection.GetProperty("IgnoreLegacyModRequire", False, False)
            If IgnoreLegacyModRequireProperty IsNot Nothing Then
                IgnoreLegacyModRequireProperty.GetValue(Me.IgnoreLegacyModRequire)
            Else
                Me.IgnoreLegacyModRequire = False
            End If

            CommandLineArgumentRequireProperty = MiscellaneousSection.GetProperty("CommandLineArgumentRequire", False, False)
            Do Until CommandLineArgumentRequireProperty Is Nothing
                Me.CommandLineArgumentRequires.Add(CommandLineArgumentRequireProperty.Value)
                CommandLineArgumentRequireProperty = CommandLineArgumentRequireProperty.GetNextDuplicateProperty(False)
            Loop

            AdvancedProperty = MiscellaneousSection.GetProperty("Advanced", False, False)
            If AdvancedProperty IsNot Nothing Then
                AdvancedProperty.GetValue(Me.Advanced)
            Else
                Me.Advanced = False
            End If

            ModProperty = MiscellaneousSection.GetProperty("Mod", False, False)
            If ModProperty IsNot Nothing Then
                ModProperty.GetValue(Me.IsMod)
            Else
                Me.IsMod = False
            End If

            RequiredLicenseProperty = MiscellaneousSection.GetProperty("RequiredLicense", False, False)
            Do Until RequiredLicenseProperty Is Nothing
                Me.RequiredLicenses.Add(RequiredLicenseProperty.Value)
                RequiredLicenseProperty = RequiredLicenseProperty.GetNextDuplicateProperty(False)
            Loop

            SupportingHackProperty = MiscellaneousSection.GetProperty("SupportingHack", False, False)
            Do Until SupportingHackProperty Is Nothing
                Me.SupportingHacks.Add(SupportingHackProperty.Value)
                SupportingHackProperty = SupportingHackProperty.GetNextDuplicateProperty(False)
            Loop

            ' The hack whose internal name is HackSupport must also be named HackSupport, compared
            ' ignoring case. Every other hack gets HackSupport added to its required hacks.
            If HasInternalName("HackSupport") Then
                If String.Compare(Me.Name, "HackSupport", True, System.Globalization.CultureInfo.InvariantCulture) <> 0 Then
                    Throw New Exception(LanguageLocalisation.ApplyFormat("The '{0}' hack must be named '{1}'.", {"HackSupport", "HackSupport"}))
                End If
            Else
                Me.RequiredHackNames.Add("HackSupport")
            End If

            ' All six lists are gathered first and turned into conditions afterwards. Conditions
            ' therefore end up grouped by kind: supported, then required, then allowed, then those
            ' from ModFileCondition sections.
            SupportedFileProperties = New List(Of String)
            SupportedFolderProperties = New List(Of String)
            RequiredFileProperties = New List(Of String)
            RequiredFolderProperties = New List(Of String)
            AllowedFileProperties = New List(Of String)
            AllowedFolderProperties = New List(Of String)

            SupportedFileProperty = MiscellaneousSection.GetProperty("SupportedFile", False, False)
            Do Until SupportedFileProperty Is Nothing
                SupportedFileProperties.Add(SupportedFileProperty.Value)
                SupportedFileProperty = SupportedFileProperty.GetNextDuplicateProperty(False)
            Loop

            SupportedFolderProperty = MiscellaneousSection.GetProperty("SupportedFolder", False, False)
            Do Until SupportedFolderProperty Is Nothing
                SupportedFolderProperties.Add(SupportedFolderProperty.Value)
                SupportedFolderProperty = SupportedFolderProperty.GetNextDuplicateProperty(False)
            Loop

            RequiredFileProperty = MiscellaneousSection.GetProperty("RequiredFile", False, False)
            Do Until RequiredFileProperty Is Nothing
                RequiredFileProperties.Add(RequiredFileProperty.Value)
                RequiredFileProperty = RequiredFileProperty.GetNextDuplicateProperty(False)
            Loop

            RequiredFolderProperty = MiscellaneousSection.GetProperty("RequiredFolder", False, False)
            Do Until RequiredFolderProperty Is Nothing
                RequiredFolderProperties.Add(RequiredFolderProperty.Value)
                RequiredFolderProperty = RequiredFolderProperty.GetNextDuplicateProperty(False)
            Loop

            AllowedFileProperty = MiscellaneousSection.GetProperty("AllowedFile", False, False)
            Do Until AllowedFileProperty Is Nothing
                AllowedFileProperties.Add(AllowedFileProperty.Value)
                AllowedFileProperty = AllowedFileProperty.GetNextDuplicateProperty(False)
            Loop

            AllowedFolderProperty = MiscellaneousSection.GetProperty("AllowedFolder", False, False)
            Do Until AllowedFolderProperty Is Nothing
                AllowedFolderProperties.Add(AllowedFolderProperty.Value)
                AllowedFolderProperty = AllowedFolderProperty.GetNextDuplicateProperty(False)
            Loop

            For Each _File As String In SupportedFileProperties
                ' The two Boolean arguments are HackRequired and FileRequired, in the order the
                ' named locals are passed below. Supported gives (True, False), required (True,
                ' True) and allowed (False, True), all tied to this hack's internal name.
                Me.ModFileConditions.Add(New Launcher.ModFileCondition(Me.InternalName, _File, True, False))
            Next _File
            For Each Folder As String In SupportedFolderProperties
                Me.ModFolderConditions.Add(New Launcher.ModFileCondition(Me.InternalName, Folder, True, False))
            Next Folder
            For Each _File As String In RequiredFileProperties
                Me.ModFileConditions.Add(New Launcher.ModFileCondition(Me.InternalName, _File, True, True))
            Next _File
            For Each Folder As String In RequiredFolderProperties
                Me.ModFolderConditions.Add(New Launcher.ModFileCondition(Me.InternalName, Folder, True, True))
            Next Folder
            For Each _File As String In AllowedFileProperties
                Me.ModFileConditions.Add(New Launcher.ModFileCondition(Me.InternalName, _File, False, True))
            Next _File
            For Each Folder As String In AllowedFolderProperties
                Me.ModFolderConditions.Add(New Launcher.ModFileCondition(Me.InternalName, Folder, False, True))
            Next Folder

            ' Each ModFileCondition section adds one condition naming its own hack. The section
            ' must contain Hack, Name, HackRequired and FileRequired properties.
            ModFileConditionSection = MetaFile.GetSection("ModFileCondition", False, False)
            Do Until ModFileConditionSection Is Nothing
                FileHackProperty = ModFileConditionSection.GetProperty("Hack", False, False)
                FileNameProperty = ModFileConditionSection.GetProperty("Name", False, False)
                FileHackRequiredProperty = ModFileConditionSection.GetProperty("HackRequired", False, False)
                With ModFileConditionSection.GetProperty("FileRequired", False, False)
                    ' The With block targets the FileRequired property, while HackRequired is read
                    ' through its own variable inside it.
                    FileHackRequiredProperty.GetValue(HackRequired)
                    .GetValue(FileRequired)
                End With
                ModFileCondition = New Launcher.ModFileCondition(FileHackProperty.Value, FileNameProperty.Value, HackRequired, FileRequired)
                Me.ModFileConditions.Add(ModFileCondition)
                ModFileConditionSection = ModFileConditionSection.GetNextDuplicateSection(False)
            Loop

            ' Folder conditions repeat the file logic with separate variables and go into
            ' ModFolderConditions.
            ModFolderConditionSection = MetaFile.GetSection("ModFolderCondition", False, False)
            Do Until ModFolderConditionSection Is Nothing
                FolderHackProperty = ModFolderConditionSection.GetProperty("Hack", False, False)
                FolderNameProperty = ModFolderConditionSection.GetProperty("Name", False, False)
                FolderHackRequiredProperty = ModFolderConditionSection.GetProperty("HackRequired", False, False)
                With ModFolderConditionSection.GetProperty("FileRequired", False, False)
                    FolderHackRequiredProperty.GetValue(FolderHackRequired)
                    .GetValue(FolderFileRequired)
                End With
                ModFolderCondition = New Launcher.ModFileCondition(FolderHackProperty.Value, FolderNameProperty.Value, FolderHackRequired, FolderFileRequired)
                Me.ModFolderConditions.Add(ModFolderCondition)
                ModFolderConditionSection = ModFolderConditionSection.GetNextDuplicateSection(False)
            Loop

            SupportedExtensionProperty = MiscellaneousSection.GetProperty("SupportedExtension", False, False)
            Do Until SupportedExtensionProperty Is Nothing
                Me.SupportedExtensions.Add(SupportedExtensionProperty.Value)
                SupportedExtensionProperty = SupportedExtensionProperty.GetNextDuplicateProperty(False)
            Loop
            RedirectedExtensionsSection = MetaFile.GetSection("RedirectedExtensions", False, False)
            If RedirectedExtensionsSection IsNot Nothing Then
                ' Every property in the section becomes one key-to-value pair, in section order.
                For Each RedirectedExtensionProperty As DalnoZo.INIFile.Section.Property In RedirectedExtensionsSection.Properties
                    Me.RedirectedExtensions.Add(New KeyValuePair(Of String, String)(RedirectedExtensionProperty.Key, RedirectedExtensionProperty.Value))
                Next RedirectedExtensionProperty
            End If

            RequiredSystemProperty = MiscellaneousSection.GetProperty("RequiredSystem", False, False)
            If RequiredSystemProperty IsNot Nothing Then
                ' New Version throws on malformed text. With no property, RequiredSystem is
                ' Nothing.
                Me.RequiredSystem = New Version(RequiredSystemProperty.Value)
            Else
                Me.RequiredSystem = Nothing
            End If

            RequiredDLLProperty = MiscellaneousSection.GetProperty("RequiredDLL", False, False)
            Do Until RequiredDLLProperty Is Nothing
                Me.RequiredDLLs.Add(RequiredDLLProperty.Value)
                RequiredDLLProperty = RequiredDLLProperty.GetNextDuplicateProperty(False)
            Loop

            ' True means the meta was accepted and all the fields above are set.
            Return True
        End Function
#End Region

#Region "Properties"
        ''' <summary>
        ''' Gets if the hack is forwards compatible.
        ''' </summary>
        Public Function IsForwardsCompatible() As Boolean
            ' Applies only when the running assembly's version compares LessThan 1.22.1 and the
            ' hack passes HasRequiredLauncher for 1.22.0; otherwise the result is False. Within
            ' that case, nine internal names, matched case-sensitively, are reported as not
            ' forwards compatible, and every other hack as forwards compatible.
            If Util.CompareVersion(System.Reflection.Assembly.GetExecutingAssembly().GetName().Version, New Version(1, 22, 1), Util.VersionComparisonType.LessThan) AndAlso HasRequiredLauncher(New Version(1, 22, 0)) Then
                If Me.InternalName.Equals("HackSupport", StringComparison.InvariantCulture) Then
                    Return False
                ElseIf Me.InternalName.Equals("3DPhoneBoothPreviewSupport", StringComparison.InvariantCulture) Then
                    Return False
                ElseIf Me.InternalName.Equals("CustomBonusMissionSupport", StringComparison.InvariantCulture) Then
                    Return False
                ElseIf Me.InternalName.Equals("CustomDialogueCharacterCodes", StringComparison.InvariantCulture) Then
                    Return False
                ElseIf Me.InternalName.Equals("CustomFiles", StringComparison.InvariantCulture) Then
                    Return False
                ElseIf Me.InternalName.Equals("CustomInteriorSupport", StringComparison.InvariantCulture) Then
                    Return False
                ElseIf Me.InternalName.Equals("CustomLimits", StringComparison.InvariantCulture) Then
                    Return False
                ElseIf Me.InternalName.Equals("CustomText", StringComparison.InvariantCulture) Then
                    Return False
                ElseIf Me.InternalName.Equals("CustomTriggerActions", StringComparison.InvariantCulture) Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function
#End Region

#Region "MountSteps"

        ''' <summary>
        ''' Returns the IgnoreLegacyModRequire flag read in LoadMeta, which is False when the
        ''' property is absent.
        ''' </summary>
        Protected Overrides Function ShouldIgnoreLegacyModRequire() As Boolean
            Return IgnoreLegacyModRequire
        End Function
#End Region

    End Class
#End Region

#Region "Structures"
    ''' <summary>
    ''' One failure met while loading resources, with the path involved. Delete is False when
    ''' omitted.
    ''' </summary>
    Public Class ResourceLoadError
        Public [Error] As String
        Public Path As String
        Public Delete As Boolean

        Public Sub New(ByVal [Error] As String, ByVal Path As String, Optional ByVal Delete As Boolean = False)
            Me.Error = [Error]
            Me.Path = Path
            Me.Delete = Delete
        End Sub
    End Class
    ''' <summary>
    ''' A mod queued by name and path. The constructor leaves [Mod] as Nothing for the caller to
    ''' fill.
    ''' </summary>
    Public Class ModToLoad
        Public Name As String
        Public Path As String
        Public [Mod] As Launcher.Mod

        Public Sub New(ByVal Name As String, ByVal Path As String)
            Me.Name = Name
            Me.Path = Path
        End Sub
    End Class
    Partial Public Class ConflictingMod
#Region "Properties"
        ''' <summary>
        ''' A mod together with its conflicts, held as strings.
        ''' </summary>
        Public [Mod] As Launcher.Mod
        Public Conflicts As String()
#End Region

    End Class
#End Region

End Class
