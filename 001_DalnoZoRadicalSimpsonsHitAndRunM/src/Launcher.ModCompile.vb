' Loads a mod's launcher version limits and turns its source folder into an LSP archive file.
' Compile(CompileSection) resolves the output path, Compile(OutputPath, …) creates the archives,
' and Compile(Archive, EncryptedArchive, …) fills them through the recursive AddEntries/AddEntry
' pair. AddEntry can rewrite files on the way in: it minifies P3D, PNG and XML files and strips
' INI files. It also routes each file to a plain or an encrypted tree. When encryption is on, the
' plain tree is wrapped as a Data1 entry and the encrypted tree as a Data2 entry, and a stub
' Meta.ini is added if none is left at the archive root. BeforeLoadCallback and BeforeSaveCallback
' can veto the build, which returns False without writing the file.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports DalnoZo
Imports DalnoZo.LSPArchive
Imports DalnoZo.LSPUT

Partial Public Class Launcher
    Implements IDisposable

#Region "Mod"
    Partial Public Class [Mod]
        Inherits Resource
        Implements IDisposable

        Public CustomFiles As New List(Of String)
        Public CustomCarNames As New List(Of String)
        Public CustomCarIndices As New List(Of Integer)
        Public CustomSkinPreviewAnimationLevels As New List(Of Integer)
        Public CustomTerraFileLevels As New List(Of Integer)
        Public CompileSections As New List(Of CompileSection)
        ''' <summary>
        ''' Keyed by integer, so Compile visits icons in ascending key order, but each icon's file
        ''' name comes from its Size, not from the key.
        ''' </summary>
        Public Icons As New SortedList(Of Integer, ModIcon)
        Public Settings As New Dictionary(Of String, Setting)
        ''' <summary>
        ''' Setting page keys compare case-insensitively, like LanguageTitles and
        ''' MultipleChoiceSettingOptions2 below.
        ''' </summary>
        Public SettingPages As New Dictionary(Of String, SettingPage)(StringComparer.OrdinalIgnoreCase)
        Public ConflictingMods As New List(Of String)
        Public ConflictingHacks As New List(Of String)
        Public RequiredMods As New List(Of String)
        Public SupportedMods As New List(Of String)
        Public RequiredFrameworkNames As New List(Of String)
        Public OptionalFrameworkNames As New List(Of String)
        Public RequiredFrameworks As New List(Of [Mod])
        Public LanguageTitles As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Filled by LoadRequiredLauncher from every UnsupportedLauncher property; each one blocks
        ''' only an exactly equal launcher version.
        ''' </summary>
        Public UnsupportedLaunchers As New List(Of System.Version)
        Public ScreenshotTaken As Boolean = False
        Public Encryption As Boolean = False
        Public MountSteps As New List(Of MountStep)
        Public MultipleChoiceSettingOptions2 As New Dictionary(Of String, MultipleChoiceSettingOptions)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal Launcher As Launcher, ByVal Name As String, ByVal Path As String, ByVal Hack As Launcher.Hack, ByVal Compiled As Boolean)
            ' A relative Path is resolved against the process's current directory, while
            ' Path.Combine keeps a rooted Path as it is; the base is told the mod is Combined only
            ' when a Hack is given.
            MyBase.New(Launcher, Name, If(Path IsNot Nothing, System.IO.Path.Combine(Environment.CurrentDirectory, Path), Nothing), If(Hack IsNot Nothing, Hack.Combined, False))
            Me.Hack = Hack
            Me.Compiled = Compiled
        End Sub

#Region "Methods"
#Region "Load"
        ''' <summary>
        ''' Reads the minimum launcher version and the list of blocked versions from the
        ''' Miscellaneous section, then throws with a localised message if the running assembly is
        ''' blocked or too old. For example, launcher 1.25.0 with UnsupportedLauncher=1.25.0 fails
        ''' on the first check, even when RequiredLauncher is lower. A malformed version string
        ''' makes the System.Version constructor throw.
        ''' </summary>
        Private Sub LoadRequiredLauncher(ByVal MiscellaneousSection As INIFile.Section)
            Dim RequiredLauncherProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("RequiredLauncher", False, False)
            If RequiredLauncherProperty IsNot Nothing Then
                RequiredLauncher = New System.Version(RequiredLauncherProperty.Value)
            Else
                RequiredLauncher = Nothing
            End If

            Dim UnsupportedLauncherProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("UnsupportedLauncher", False, False)
            ' Cleared first so that loading the same mod again does not pile up old entries.
            UnsupportedLaunchers.Clear()
            While UnsupportedLauncherProperty IsNot Nothing
                UnsupportedLaunchers.Add(New System.Version(UnsupportedLauncherProperty.Value))
                UnsupportedLauncherProperty = UnsupportedLauncherProperty.GetNextDuplicateProperty(False)
            End While

            ' Both checks are skipped entirely when the launcher is set to ignore required
            ' versions, but the parsed values are still kept.
            If Not Launcher.IgnoreRequiredLauncher Then
                For Each UnsupportedLauncher As System.Version In UnsupportedLaunchers
                    If Util.CompareVersion(Assembly.GetExecutingAssembly().GetName().Version, UnsupportedLauncher, Util.VersionComparisonType.Equal) Then
                        Throw New Exception(LanguageLocalisation.ApplyFormat("This mod does not support version {0} of the launcher.", New Object() {UnsupportedLauncher.ToString()}))
                    End If
                Next

                If Not Util.CompareVersion(Assembly.GetExecutingAssembly().GetName().Version, RequiredLauncher, Util.VersionComparisonType.GreaterThanOrEqual) Then
                    Throw New Exception(LanguageLocalisation.ApplyFormat("This mod requires at least version {0} of the launcher.", New Object() {RequiredLauncher.ToString()}))
                End If
            End If
        End Sub

        Protected Overrides Sub OnBeforeLoadDescriptions(ByVal MiscellaneousSection As INIFile.Section)
            MyBase.OnBeforeLoadDescriptions(MiscellaneousSection)
            ' Only mods without a Hack carry launcher version limits; hacks skip this step.
            If Me.Hack Is Nothing Then
                LoadRequiredLauncher(MiscellaneousSection)
            End If
        End Sub

        Protected Overrides Function GetDescriptionPropertyValue(ByVal [Property] As INIFile.Section.Property) As String
            ' A standalone mod that does not require launcher 1.25.2 gets its description text
            ' raw, and only hacks or newer mods get the base class's processing.
            If Me.Hack Is Nothing AndAlso Not RequiresLauncher(New System.Version(1, 25, 2)) Then
                Return [Property].Value
            Else
                Return MyBase.GetDescriptionPropertyValue([Property])
            End If
        End Function
#End Region

#Region "Compile"
        ''' <summary>
        ''' Adds one file or folder to the archive trees. It returns False only when
        ''' BeforeLoadCallback vetoes this path or something beneath it, and the caller must stop
        ''' the whole compile. It returns True both when an item was added and when it was skipped
        ''' (hidden, excluded or an empty folder).
        ''' </summary>
        Private Function AddEntry(ByVal Parent As DirectoryLSPEntry, ByVal EncryptedParent As DirectoryLSPEntry, ByVal Path As String, ByVal Name As String, ByVal Directory As Directory, ByVal CustomFilesPath As String, ByVal HasCustomTextFolder As Boolean, ByVal CompileSection As CompileSection, ByVal BeforeLoadCallback As Func(Of String, String, Boolean)) As Boolean
            If Not BeforeLoadCallback(Path, Name) Then
                Return False
            End If

            ' GetAttributes works for folders as well as files, so a hidden folder is skipped here
            ' together with everything in it.
            Dim Attributes As FileAttributes = System.IO.File.GetAttributes(Path)
            If Not CompileSection.IncludeHidden AndAlso (Attributes And FileAttributes.Hidden) <> 0 Then
                Return True
            End If

            ' File.Exists is False for a folder, so the Else branch handles folders.
            If System.IO.File.Exists(Path) Then
                If IsNameExcluded(Name, True, Directory, HasCustomTextFolder, CompileSection) Then
                    Return True
                End If

                Dim Streamable As IStreamable
                Dim Extension As String = System.IO.Path.GetExtension(Name)

                ' Branch order matters: a .p3d file is only minified here, and a root Meta.ini is
                ' only rewritten when RewriteMetaINI is set. Every other file falls through to the
                ' general INI, PNG and XML handling below.
                If CompileSection.MinifyArt AndAlso String.Compare(Extension, ".p3d", True, CultureInfo.InvariantCulture) = 0 Then
                    Try
                        Dim RootChunk As P3D.Chunk = Nothing
                        Using Input As New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.Read)
                            ' The first four bytes are checked against the Pure3D file identifier
                            ' before parsing. A file that does not match is copied unchanged. A
                            ' file shorter than four bytes makes ReadUInt32 throw, which is
                            ' reported as a minify failure below.
                            If New BinaryReader(Input).ReadUInt32() = P3D.Chunk.Identifier.Pure3DFile Then Input.Seek(0, SeekOrigin.Begin) : RootChunk = P3D.LoadFile(Input)
                        End Using
                        If RootChunk IsNot Nothing Then
                            ' The rewritten chunk tree is serialised only when MinifyChunk returns
                            ' True; otherwise the original file is streamed from disk.
                            If MinifyChunk(RootChunk) Then
                                Dim P3DStream As New MemoryStream()
                                RootChunk.Write(P3DStream)
                                Dim P3DReleasable As New Releasable(Of Stream)(P3DStream)
                                Streamable = New StreamStreamable(P3DReleasable)
                                ' Release is called once StreamStreamable has been given the
                                ' stream, the same order used below for PNG, icon and Meta.ini
                                ' streams.
                                P3DReleasable.Release()
                            Else
                                Streamable = New StreamableFile(Path)
                            End If
                        Else
                            Streamable = New StreamableFile(Path)
                        End If
                    Catch ex As Exception
                        Throw New Exception(LanguageLocalisation.ApplyFormat("Unable to minify P3D '{0}'. {1}", New Object() {Path, ex.Message}))
                    End Try
                ElseIf CompileSection.RewriteMetaINI AndAlso Directory = [Mod].Directory.Root AndAlso String.Compare(Name, "Meta.ini", True, CultureInfo.InvariantCulture) = 0 Then
                    Dim INI As New INIFile()
                    Using Reader As New StreamReader(Path)
                        ' Duplicate keys and duplicate sections are allowed so that repeated
                        ' properties such as RequiredHack and repeated Setting sections survive
                        ' the load.
                        INI.Load(Reader, INIFile.DuplicatePropertyKeyAction.Allow, INIFile.DuplicateSectionNameAction.Allow, False, False, True, False, True, True, True, True)
                    End Using

                    Dim CompileINISection As INIFile.Section = INI.GetSection("Compile", False, False)
                    Dim First As Boolean = True
                    While CompileINISection IsNot Nothing
                        If CompileSection.Decompilable AndAlso First Then
                            Dim PropertyIndex As Integer = 0
                            While PropertyIndex < CompileINISection.Properties.Count
                                If String.Compare(CompileINISection.Properties(PropertyIndex).Key, "Decompilable", True, CultureInfo.InvariantCulture) <> 0 Then
                                    CompileINISection.Properties.RemoveAt(PropertyIndex)
                                Else
                                    PropertyIndex += 1
                                End If
                            End While
                        Else
                            INI.Sections.Remove(CompileINISection)
                        End If
                        CompileINISection = CompileINISection.GetNextDuplicateSection(False)
                        First = False
                    End While

                    ' Disabled is always dropped from the shipped Meta.ini, while Main is dropped
                    ' only when it parses as False, so Main=true or a value that does not parse is
                    ' left in place.
                    Dim MiscellaneousSection As INIFile.Section = INI.GetSection("Miscellaneous", False, False)
                    Dim DisabledProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Disabled", False, False)
                    If DisabledProperty IsNot Nothing Then
                        MiscellaneousSection.Properties.Remove(DisabledProperty)
                    End If

                    Dim MainValue As Boolean
                    Dim MainProperty As INIFile.Section.Property = MiscellaneousSection.GetProperty("Main", False, False)
                    If MainProperty IsNot Nothing AndAlso MainProperty.GetValue(MainValue) AndAlso Not MainValue Then
                        MiscellaneousSection.Properties.Remove(MainProperty)
                    End If

                    Dim UncompiledOnly As Boolean
                    Dim SectionIndex As Integer = 0
                    While SectionIndex < INI.Sections.Count
                        If String.Compare(INI.Sections(SectionIndex).Name, "Setting", True, CultureInfo.InvariantCulture) = 0 Then
                            Dim UncompiledOnlyProperty As INIFile.Section.Property = INI.Sections(SectionIndex).GetProperty("UncompiledOnly", False, False)
                            If UncompiledOnlyProperty IsNot Nothing AndAlso UncompiledOnlyProperty.GetValue(UncompiledOnly) AndAlso UncompiledOnly Then
                                INI.Sections.RemoveAt(SectionIndex)
                                ' Continue skips the index increment, because RemoveAt has moved
                                ' the next section into this slot.
                                Continue While
                            End If
                        End If

                        If INI.Sections(SectionIndex).Properties.Count <= 0 Then
                            INI.Sections.RemoveAt(SectionIndex)
                        Else
                            SectionIndex += 1
                        End If
                    End While

                    Streamable = CreateINIFileStreamable(INI, CompileSection)
                Else
                    If Not CompileSection.Decompilable AndAlso (Directory = [Mod].Directory.Root OrElse Directory = [Mod].Directory.CustomText) AndAlso String.Compare(Extension, ".ini", True, CultureInfo.InvariantCulture) = 0 Then
                        Dim INI As New INIFile()
                        Using Reader As New StreamReader(Path)
                            INI.Load(Reader, INIFile.DuplicatePropertyKeyAction.Allow, INIFile.DuplicateSectionNameAction.Allow, False, False, True, False, True, True, True, True)
                        End Using

                        Dim SectionIndex As Integer = 0
                        While SectionIndex < INI.Sections.Count
                            If INI.Sections(SectionIndex).Properties.Count <= 0 Then
                                INI.Sections.RemoveAt(SectionIndex)
                            Else
                                SectionIndex += 1
                            End If
                        End While

                        Streamable = CreateINIFileStreamable(INI, CompileSection)
                    ElseIf CompileSection.MinifyPNGs AndAlso String.Compare(Extension, ".png", True, CultureInfo.InvariantCulture) = 0 Then
                        ' Optimise writes the compressed PNG into the memory stream. If it throws,
                        ' the error is wrapped with the path, and the Finally block still calls
                        ' Release.
                        Dim PNGReleasable As New Releasable(Of Stream)(New MemoryStream())
                        Try
                            Using Input As New FileStream(Path, FileMode.Open, FileAccess.Read, FileShare.Read)
                                PNGUtil.Optimise(Input, PNGReleasable.Value)
                            End Using
                            Streamable = New StreamStreamable(PNGReleasable)
                        Catch ex As Exception
                            Throw New Exception(LanguageLocalisation.ApplyFormat("Unable to minify PNG '{0}'. {1}", New Object() {Path, ex.Message}))
                        Finally
                            PNGReleasable.Release()
                        End Try
                    ElseIf CompileSection.MinifyXMLs AndAlso String.Compare(Extension, ".xml", True, CultureInfo.InvariantCulture) = 0 Then
                        Dim XML As New XmlDocument()
                        ' A null resolver stops XmlDocument from fetching external DTDs or
                        ' entities while loading.
                        XML.XmlResolver = Nothing
                        XML.Load(Path)
                        RemoveXMLComments(XML)
                        Streamable = CreateXMLDocumentStreamable(XML)
                    Else
                        Streamable = New StreamableFile(Path)
                    End If
                End If

                ' When modified dates are excluded, entries carry no date at all rather than a
                ' fixed placeholder.
                Dim ModifiedDate As DateTime?
                If CompileSection.IncludeModifiedDates Then
                    ModifiedDate = System.IO.File.GetLastWriteTimeUtc(Path)
                Else
                    ModifiedDate = Nothing
                End If

                ' A file goes into the encrypted tree only when an encrypted tree exists and
                ' ShouldEncryptFile accepts it given its name, folder and the size of the possibly
                ' minified content. Otherwise it stays in the plain tree.
                Dim EntryParent As DirectoryLSPEntry = If(EncryptedParent IsNot Nothing AndAlso ShouldEncryptFile(CompileSection, Name, Directory, Streamable.GetSize(False)), EncryptedParent, Parent)
                ' The Hidden, ReadOnly, Compressed and System flags of the source file are copied
                ' onto the archive entry.
                Dim Entry As New FileLSPEntry(EntryParent.Archive, (Attributes And FileAttributes.Hidden) <> 0, (Attributes And FileAttributes.ReadOnly) <> 0, (Attributes And FileAttributes.Compressed) <> 0, (Attributes And FileAttributes.System) <> 0, ModifiedDate, Name, Streamable)
                EntryParent.Entries.Add(Entry)
            Else
                If IsNameExcluded(Name, False, Directory, HasCustomTextFolder, CompileSection) Then
                    Return True
                End If

                Dim ModifiedDate As DateTime?
                If CompileSection.IncludeModifiedDates Then
                    ModifiedDate = System.IO.Directory.GetLastWriteTimeUtc(Path)
                Else
                    ModifiedDate = Nothing
                End If

                ' Matching folder entries are built for the plain and encrypted trees, so a
                ' folder's files can be split between the two archives while keeping the same
                ' relative path in each.
                Dim Entry As New DirectoryLSPEntry(Parent.Archive, (Attributes And FileAttributes.Hidden) <> 0, ModifiedDate, Name)
                Dim EncryptedEntry As DirectoryLSPEntry = If(EncryptedParent IsNot Nothing, New DirectoryLSPEntry(EncryptedParent.Archive, (Attributes And FileAttributes.Hidden) <> 0, ModifiedDate, Name), Nothing)
                ' The category comes from this folder's name only at the root; deeper folders
                ' inherit the parent's category.
                Dim SubDirectory As Directory = GetDirectory(Directory, Name)

                ' CustomFilesPath gathers the relative path inside CustomFiles or AdditionalFiles.
                ' For example, root folder CustomFiles passes Nothing, its subfolder art passes
                ' "art", and art\cars passes "art\cars". Outside those folders it is reset to
                ' Nothing. On a veto both new folder entries are disposed and False is passed up.
                If Not AddEntries(Entry, EncryptedEntry, Path, SubDirectory, If(Directory = [Mod].Directory.CustomFiles OrElse Directory = [Mod].Directory.AdditionalFiles, If(CustomFilesPath Is Nothing, Name, CustomFilesPath & "\" & Name), Nothing), HasCustomTextFolder, CompileSection, BeforeLoadCallback) Then
                    Entry.Dispose()
                    If EncryptedEntry IsNot Nothing Then
                        EncryptedEntry.Dispose()
                    End If
                    Return False
                End If

                ' An empty folder is dropped unless IncludeEmptyFolders is set. The exception is
                ' an empty root-level CustomFiles, AdditionalFiles or CustomText folder, which is
                ' kept when RequiredLauncher is Nothing or below 1.8.1. For example, an empty root
                ' CustomText is kept for 1.7.0 and dropped for 1.8.1.
                If Not CompileSection.IncludeEmptyFolders AndAlso Entry.Entries.Count <= 0 AndAlso (Directory <> [Mod].Directory.Root OrElse (RequiredLauncher IsNot Nothing AndAlso RequiredLauncher >= New System.Version(1, 8, 1)) OrElse (String.Compare(Name, "CustomFiles", True, CultureInfo.InvariantCulture) <> 0 AndAlso String.Compare(Name, "AdditionalFiles", True, CultureInfo.InvariantCulture) <> 0 AndAlso String.Compare(Name, "CustomText", True, CultureInfo.InvariantCulture) <> 0)) Then
                    Entry.Dispose()
                Else
                    Parent.Entries.Add(Entry)
                End If

                ' The encrypted twin is kept only if some file was routed into it;
                ' IncludeEmptyFolders does not apply to the encrypted tree.
                If EncryptedEntry IsNot Nothing Then
                    If EncryptedEntry.Entries.Count <= 0 Then
                        EncryptedEntry.Dispose()
                    Else
                        EncryptedParent.Entries.Add(EncryptedEntry)
                    End If
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Maps the four special top-level folder names, compared case-insensitively, to their
        ''' categories. The mapping happens only at Root, so a CustomFiles folder inside Resources
        ''' stays in Resources.
        ''' </summary>
        Private Shared Function GetDirectory(ByVal Directory As Directory, ByVal Name As String) As Directory
            If Directory = [Mod].Directory.Root AndAlso String.Compare(Name, "CustomFiles", True, CultureInfo.InvariantCulture) = 0 Then
                Return [Mod].Directory.CustomFiles
            ElseIf Directory = [Mod].Directory.Root AndAlso String.Compare(Name, "Resources", True, CultureInfo.InvariantCulture) = 0 Then
                Return [Mod].Directory.Resources
            ElseIf Directory = [Mod].Directory.Root AndAlso String.Compare(Name, "AdditionalFiles", True, CultureInfo.InvariantCulture) = 0 Then
                Return [Mod].Directory.AdditionalFiles
            ElseIf Directory = [Mod].Directory.Root AndAlso String.Compare(Name, "CustomText", True, CultureInfo.InvariantCulture) = 0 Then
                Return [Mod].Directory.CustomText
            Else
                Return Directory
            End If
        End Function

        ''' <summary>
        ''' Passes every file-system entry under Path down one at a time and stops at the first
        ''' veto, leaving the entries already added in place for the caller to dispose.
        ''' </summary>
        Private Function AddEntries(ByVal Parent As DirectoryLSPEntry, ByVal EncryptedParent As DirectoryLSPEntry, ByVal Path As String, ByVal Directory As Directory, ByVal CustomFilesPath As String, ByVal HasCustomTextFolder As Boolean, ByVal CompileSection As CompileSection, ByVal BeforeLoadCallback As Func(Of String, String, Boolean)) As Boolean
            For Each EntryPath As String In System.IO.Directory.GetFileSystemEntries(Path)
                If Not AddEntry(Parent, EncryptedParent, EntryPath, Directory, CustomFilesPath, HasCustomTextFolder, CompileSection, BeforeLoadCallback) Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Fills the given archives from the mod folder and then appends generated icons. Meta.ini
        ''' must exist at the mod root or a FileNotFoundException is thrown before anything is
        ''' added. EncryptedArchive may be Nothing, in which case every file goes to Archive.
        ''' </summary>
        Public Function Compile(ByVal Archive As LSPArchive, ByVal EncryptedArchive As LSPArchive, ByVal CompileSection As CompileSection, ByVal BeforeLoadCallback As Func(Of String, String, Boolean)) As Boolean
            If Not System.IO.File.Exists(Path & "\Meta.ini") Then
                Throw New FileNotFoundException(LanguageLocalisation.ApplyFormat("Could not find '{0}'.", New Object() {Path & "\Meta.ini"}), Path & "\Meta.ini")
            End If

            ' Checked once here and passed down so that IsNameExcluded can take the presence of a
            ' CustomText folder into account.
            Dim HasCustomTextFolder As Boolean = System.IO.Directory.Exists(Path & "\CustomText")
            If Not AddEntries(Archive.Root, If(EncryptedArchive IsNot Nothing, EncryptedArchive.Root, Nothing), Path, [Mod].Directory.Root, Nothing, HasCustomTextFolder, CompileSection, BeforeLoadCallback) Then
                Return False
            End If

            If Not CompileSection.Decompilable AndAlso HasIcon() Then
                GenerateRecommendedIconSizes(True)
                Dim IconsEntry As New DirectoryLSPEntry(Archive, False, Nothing, "Icons")
                For Each Icon As KeyValuePair(Of Integer, ModIcon) In Icons
                    If Icon.Value.Path IsNot Nothing Then
                        ' Icons backed by a file go through AddEntry with no encrypted parent, so
                        ' they stay in the plain tree and are still subject to PNG minifying and
                        ' the load callback.
                        If Not AddEntry(IconsEntry, Nothing, Icon.Value.Path, CStr(Icon.Value.Size) & ".png", [Mod].Directory.Icons, Nothing, HasCustomTextFolder, CompileSection, BeforeLoadCallback) Then
                            IconsEntry.Dispose()
                            Return False
                        End If
                    Else
                        ' Icons without a file path are held as in-memory images, so they are
                        ' optimised straight into a PNG stream.
                        Dim IconStream As New MemoryStream()
                        PNGUtil.Optimise(Icon.Value.Image, IconStream)
                        Dim IconReleasable As New Releasable(Of Stream)(IconStream)
                        Dim IconStreamable As New StreamStreamable(IconReleasable)
                        IconReleasable.Release()
                        Dim IconEntry As New FileLSPEntry(Archive, False, False, False, False, Nothing, CStr(Icon.Value.Size) & ".png", IconStreamable)
                        IconsEntry.Entries.Add(IconEntry)
                    End If
                Next
                Archive.Root.Entries.Add(IconsEntry)
            End If

            Return True
        End Function

        Public Function Compile(ByVal OutputPath As String, ByVal CompileSection As CompileSection, ByVal BeforeLoadCallback As Func(Of String, String, Boolean), ByVal BeforeSaveCallback As Func(Of Boolean)) As Boolean
            ' Both archives are always created, and the Using blocks dispose them on every return
            ' path, including a veto.
            Using Archive As New LSPArchive(5, False, False, 0, 512, LSPArchive.NameFormats.None)
                Using EncryptedArchive As New LSPArchive(5, False, False, 0, 512, LSPArchive.NameFormats.None)
                    If Not Compile(Archive, EncryptedArchive, CompileSection, BeforeLoadCallback) Then
                        Return False
                    End If

                    ' The callback runs after the folder tree is gathered and before anything is
                    ' written; returning False leaves no output file.
                    If Not BeforeSaveCallback() Then
                        Return False
                    End If

                    Using Data1Archive As New LSPArchive(5, False, False, 0, 512, LSPArchive.NameFormats.None)
                        ' With encryption, every plain root entry except empty top-level folders
                        ' is moved into Data1Archive, and Archive is rebuilt to hold only the
                        ' Data1 and Data2 wrapper entries. The callback is asked again before the
                        ' wrappers are added.
                        If Launcher.ForceEncryption OrElse CompileSection.Encryption Then
                            If Archive.Root.Entries.Count > 0 Then
                                For Each Entry As LSPEntry In Archive.Root.Entries
                                    If GetType(DirectoryLSPEntry).IsAssignableFrom(Entry.GetType()) Then
                                        Dim DirectoryEntry As DirectoryLSPEntry = DirectCast(Entry, DirectoryLSPEntry)
                                        If DirectoryEntry.Entries.Count < 1 Then
                                            DirectoryEntry.Dispose()
                                            Continue For
                                        End If
                                    End If
                                    Data1Archive.Root.Entries.Add(Entry)
                                Next
                                ' The moved entries now belong to Data1Archive; clearing stops
                                ' them from also staying listed at Archive's root.
                                Archive.Root.Entries.Clear()

                                If Not BeforeSaveCallback() Then
                                    Return False
                                End If

                                Dim Data1Entry As New FileLSPEntry(Archive, False, False, False, False, Nothing, EncryptionData1Name, New Data1Copyable(Data1Archive))
                                Archive.Root.Entries.Add(Data1Entry)
                            End If

                            If EncryptedArchive.Root.Entries.Count > 0 Then
                                Dim Data2Entry As New FileLSPEntry(Archive, False, False, False, False, Nothing, EncryptionData2Name, New Data2Copyable(EncryptedArchive))
                                Archive.Root.Entries.Add(Data2Entry)
                            End If
                        ElseIf EncryptedArchive.Root.Entries.Count > 0 Then
                            Debugger.Break()
                        End If

                        ' Once encryption has moved the real Meta.ini into Data1, the root has
                        ' none, so a stub is written. It holds the title, each required hack, an
                        ' extra RequiredHack=EncryptionSupport, and a RequiredLauncher of at least
                        ' EncryptionRequiredLauncher. A mod that asks for a lower version, or
                        ' none, gets EncryptionRequiredLauncher instead, and a higher one is kept.
                        If LSPUT.FindEntry(Archive.Root, "Meta.ini", False, True, True) Is Nothing Then
                            Dim MetaStream As New MemoryStream()
                            Dim Writer As New StreamWriter(MetaStream)
                            Dim INI As New INIFile()
                            Dim MiscellaneousSection As INIFile.Section = INI.GetSection("Miscellaneous", False, True)
                            If Title2 IsNot Nothing Then
                                MiscellaneousSection.GetProperty("Title", False, True).Value = Title2
                            End If

                            For Each RequiredHackName As String In RequiredHackNames
                                Dim RequiredHackProperty As New INIFile.Section.Property(MiscellaneousSection, "RequiredHack")
                                RequiredHackProperty.Value = RequiredHackName
                                MiscellaneousSection.Properties.Add(RequiredHackProperty)
                            Next

                            Dim EncryptionSupportProperty As New INIFile.Section.Property(MiscellaneousSection, "RequiredHack")
                            EncryptionSupportProperty.Value = "EncryptionSupport"
                            MiscellaneousSection.Properties.Add(EncryptionSupportProperty)

                            Dim MetaRequiredLauncher As System.Version = RequiredLauncher
                            If MetaRequiredLauncher Is Nothing OrElse MetaRequiredLauncher < EncryptionRequiredLauncher Then
                                MetaRequiredLauncher = EncryptionRequiredLauncher
                            End If
                            If MetaRequiredLauncher IsNot Nothing Then
                                MiscellaneousSection.GetProperty("RequiredLauncher", False, True).Value = Util.FormatVersion(MetaRequiredLauncher)
                            End If

                            INI.Save(Writer, False, False, True, False, False, True, True)
                            ' Flush pushes the StreamWriter's buffered text into MetaStream before
                            ' the stream is wrapped; without it the stub Meta.ini could be empty
                            ' or cut short.
                            Writer.Flush()

                            Dim MetaReleasable As New Releasable(Of Stream)(MetaStream)
                            Dim MetaStreamable As New StreamStreamable(MetaReleasable)
                            MetaReleasable.Release()
                            Dim MetaEntry As New FileLSPEntry(Archive, False, False, False, False, Nothing, "Meta.ini", MetaStreamable)
                            Archive.Root.Entries.Add(MetaEntry)
                        End If

                        ' FileMode.Create replaces any existing file at OutputPath.
                        Using Output As New FileStream(OutputPath, FileMode.Create, FileAccess.Write, FileShare.None)
                            Archive.Save(Output)
                        End Using
                    End Using
                End Using
            End Using

            Return True
        End Function

        ''' <summary>
        ''' The output path in the compile section is relative to the mod folder.
        ''' </summary>
        Public Function Compile(ByVal CompileSection As CompileSection, ByVal BeforeLoadCallback As Func(Of String, String, Boolean), ByVal BeforeSaveCallback As Func(Of Boolean)) As Boolean
            Return Compile(System.IO.Path.Combine(Path, CompileSection.OutputPath), CompileSection, BeforeLoadCallback, BeforeSaveCallback)
        End Function
#End Region

#Region "Encryption"
#End Region
#End Region
    End Class
#End Region
End Class
