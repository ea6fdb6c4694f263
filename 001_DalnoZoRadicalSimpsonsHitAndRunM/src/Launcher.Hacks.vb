Imports System.IO
Imports System.Text

Partial Public Class Launcher
    Implements IDisposable

    ''' <summary>
    ''' Like IgnoreRequiredSystem: turns off the RequiredLauncher and UnsupportedLauncher checks.
    ''' </summary>
    Public Shared IgnoreRequiredLauncher As Boolean
    ''' <summary>
    ''' With DummyEncryption the encrypted layers of a .lmlm are written and read as they are, without the cipher.
    ''' </summary>
    Public Shared DummyEncryption As Boolean
    ''' <summary>
    ''' Compiles every mod with encryption, whatever its Compile section says.
    ''' </summary>
    Public ForceEncryption As Boolean
    ''' <summary>
    ''' The hacks loaded by LoadHacks and LoadHack, keyed by name like LoadedMods.
    ''' </summary>
    Public LoadedHacks As New Dictionary(Of String, Hack)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' The host's answer to whether a mod is enabled. Mods that are AlwaysEnabled never reach it.
    ''' </summary>
    Public IsModEnabledCallback As Func(Of [Mod], Boolean)

    ''' <summary>
    ''' The root entry names of the two encrypted layers of a compiled mod.
    ''' </summary>
    Public Const EncryptionData1Name As String = "Data1"
    Public Const EncryptionData2Name As String = "Data2"
    ''' <summary>
    ''' The length of the buffers an error message is written into.
    ''' </summary>
    Public Const MaxError As Integer = 1024

#Region "Hacks"
    ''' <summary>
    ''' A hack file is combined when the root of its DATA tree holds one folder per inner hack, each with its Meta.ini; the
    ''' folder's name is the hack's name. The RequiredLauncher keys of a Meta.ini at that root count for every inner hack.
    ''' Returns False for a single hack, which the caller loads from the root Meta.ini.
    ''' </summary>
    Public Function LoadHacks(ByVal Name As String, ByVal Path As String, ByVal Errors As List(Of ResourceLoadError), ByVal BeforeLoadCallback As Action(Of String), _
                              ByVal OldMode As OldMode, ByVal FileSystem As DalnoZo.FileSystem, ByVal PortableExecutable As DalnoZo.PortableExecutable, ByVal DLLsPath As String) As Boolean
        Dim Folders As List(Of String) = FileSystem.GetEntries("", False, False).Where(Function(Entry) FileSystem.Exists(Entry & "/Meta.ini", True, False, False, False)).ToList()
        If Folders.Count = 0 Then Return False

        Dim RequiredLaunchers As New List(Of Version)
        Try
            If FileSystem.Exists("Meta.ini", True, False, False, False) Then
                Dim MetaFile As New INIFile
                Using Reader As New StreamReader(FileSystem.Open("Meta.ini", True, False, False, False), Encoding.Default)
                    MetaFile.Load(Reader, INIFile.DuplicatePropertyKeyAction.Duplicate, INIFile.DuplicateSectionNameAction.Duplicate, False, False, True, False, True, True, True, True)
                End Using
                Dim MiscellaneousSection As INIFile.Section = MetaFile.GetSection("Miscellaneous", False, False)
                If MiscellaneousSection IsNot Nothing Then Hack.LoadRequiredLaunchers(MiscellaneousSection, RequiredLaunchers)
            End If
        Catch ex As Exception
            Errors.Add(New ResourceLoadError(LanguageLocalisation.ApplyFormat("Could not load the hack '{0}'. {1}", Name, ex.Message), Path, False))
            Return True
        End Try
        For Each Folder As String In Folders
            If BeforeLoadCallback IsNot Nothing Then BeforeLoadCallback(Folder)
            LoadHack(Folder, Path, Errors, OldMode, FileSystem, DLLsPath, Folder & "/Meta.ini", True, RequiredLaunchers)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Loads one hack from MetaPath in the file system and stores it in LoadedHacks. A disabled hack is skipped, and a hack
    ''' the running system is too old for is skipped unless IgnoreRequiredSystem is set. Every failure becomes an error.
    ''' A hack that needs a newer launcher is handled as OldMode says: an error, an error that asks for the file to be
    ''' deleted, or nothing.
    ''' </summary>
    Public Sub LoadHack(ByVal Name As String, ByVal Path As String, ByVal Errors As List(Of ResourceLoadError), ByVal OldMode As OldMode, ByVal FileSystem As DalnoZo.FileSystem, _
                        ByVal DLLsPath As String, ByVal MetaPath As String, ByVal Combined As Boolean, ByVal RequiredLaunchers As IEnumerable(Of Version))
        Try
            Dim MetaFile As New INIFile
            Using Reader As New StreamReader(FileSystem.Open(MetaPath, True, False, False, False), Encoding.Default)
                MetaFile.Load(Reader, INIFile.DuplicatePropertyKeyAction.Duplicate, INIFile.DuplicateSectionNameAction.Duplicate, False, False, True, False, True, True, True, True)
            End Using
            Dim MiscellaneousSection As INIFile.Section = MetaFile.GetSection("Miscellaneous", False, False)
            If MiscellaneousSection Is Nothing Then Throw New Exception(LanguageLocalisation.ApplyFormat("Could not find '{0}' section in '{1}'.", "Miscellaneous", "Meta.ini"))

            Dim NewHack As New Hack(Me, Name, Path, Combined, RequiredLaunchers, OldMode)
            If Not NewHack.LoadMeta(MetaFile, MiscellaneousSection, False, False) Then Return

            If Not IgnoreRequiredLauncher AndAlso NewHack.HasRequiredLauncher(Reflection.Assembly.GetExecutingAssembly().GetName().Version) AndAlso Not NewHack.IsForwardsCompatible() Then
                Dim RequiredLauncher As Version = NewHack.RequiredLaunchers.Max()
                Select Case OldMode
                    Case OldMode.Error
                        Errors.Add(New ResourceLoadError(LanguageLocalisation.ApplyFormat("Could not load the hack '{0}'. {1}", Name, LanguageLocalisation.ApplyFormat("This hack requires at least version {0} of the launcher.", Util.FormatVersion(RequiredLauncher))), Path, False))
                    Case OldMode.Delete
                        Errors.Add(New ResourceLoadError(LanguageLocalisation.ApplyFormat("Could not load the hack '{0}'. {1}", Name, LanguageLocalisation.ApplyFormat("This hack requires at least version {0} of the launcher.", Util.FormatVersion(RequiredLauncher))), Path, True))
                End Select
                Return
            End If

            If Not IgnoreRequiredSystem AndAlso NewHack.RequiredSystem IsNot Nothing AndAlso NewHack.RequiredSystem > Environment.OSVersion.Version Then Return

            If DLLsPath IsNot Nothing Then
                For Each DLL As String In NewHack.RequiredDLLs
                    If Not File.Exists(System.IO.Path.Combine(DLLsPath, DLL)) Then Throw New FileNotFoundException(LanguageLocalisation.ApplyFormat("Could not find '{0}'.", DLL), DLL)
                Next
            End If

            ' A hack that is also shown as a mod gets its mod, loaded from the same tree.
            If NewHack.IsMod Then
                Dim HackMod As New [Mod](Me, Name, Path, NewHack, False)
                Dim Folder As String = System.IO.Path.GetDirectoryName(MetaPath).Replace("\", "/")
                Using ModFileSystem As New DalnoZo.FileSystem
                    ModFileSystem.MountVirtualDirectory("", True, FileAttributes.Directory, False, FileSystem, Folder, False)
                    If HackMod.Load(ModFileSystem, MetaFile, MiscellaneousSection, False, False, ScanFilesMode.None) Then NewHack.Mod2 = HackMod
                End Using
            End If

            LoadedHacks.Add(Name, NewHack)
        Catch ex As Exception
            Errors.Add(New ResourceLoadError(LanguageLocalisation.ApplyFormat("Could not load the hack '{0}'. {1}", Name, ex.Message), Path, False))
        End Try
    End Sub

    ''' <summary>
    ''' Finds a loaded hack by internal name, or Nothing.
    ''' </summary>
    Private Function GetHackFromInternalName(ByVal InternalName As String) As Hack
        For Each kvp In LoadedHacks
            If kvp.Value.HasInternalName(InternalName) Then Return kvp.Value
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The extensions any loaded hack lets the game read, ignoring case.
    ''' </summary>
    Public ReadOnly Property SupportedExtensions As HashSet(Of String)
        Get
            Dim Result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each kvp In LoadedHacks
                Result.UnionWith(kvp.Value.SupportedExtensions)
            Next
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Each source extension with the extensions the loaded hacks redirect it to.
    ''' </summary>
    Public ReadOnly Property RedirectedExtensionsBySource As Dictionary(Of String, List(Of String))
        Get
            Return GetRedirectedExtensions(False)
        End Get
    End Property

    ''' <summary>
    ''' Each target extension with the extensions the loaded hacks redirect to it.
    ''' </summary>
    Public ReadOnly Property RedirectedExtensionsByTarget As Dictionary(Of String, List(Of String))
        Get
            Return GetRedirectedExtensions(True)
        End Get
    End Property

    Private Function GetRedirectedExtensions(ByVal ByTarget As Boolean) As Dictionary(Of String, List(Of String))
        Dim Result As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        For Each kvp In LoadedHacks
            For Each Pair In kvp.Value.RedirectedExtensions
                Dim Key As String = If(ByTarget, Pair.Value, Pair.Key)
                Dim Value As String = If(ByTarget, Pair.Key, Pair.Value)
                Dim List As List(Of String) = Nothing
                If Not Result.TryGetValue(Key, List) Then
                    List = New List(Of String)
                    Result.Add(Key, List)
                End If
                If Not List.Contains(Value, StringComparer.OrdinalIgnoreCase) Then List.Add(Value)
            Next
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Whether a loaded hack has a condition on this root file (File True) or folder (File False), so it belongs in the mod.
    ''' </summary>
    Public Function IsModFileIncluded(ByVal Name As String, ByVal File As Boolean) As Boolean
        For Each kvp In LoadedHacks
            For Each Condition In If(File, kvp.Value.ModFileConditions, kvp.Value.ModFolderConditions)
                If String.Compare(Condition.Name, Name, True, Globalization.CultureInfo.InvariantCulture) = 0 Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks the mod's root files and folders against the loaded hacks' conditions. A file or folder whose condition has
    ''' HackRequired needs its hack to be required by the mod. A hack the mod requires needs at least one of its
    ''' FileRequired files or folders.
    ''' </summary>
    Public Sub CheckModFileConditions(ByVal FileSystem As DalnoZo.FileSystem, ByVal [Mod] As [Mod])
        Dim Missing As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        Dim Found As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each kvp In LoadedHacks
            For Each File As Boolean In {True, False}
                For Each Condition In If(File, kvp.Value.ModFileConditions, kvp.Value.ModFolderConditions)
                    Dim Exists As Boolean = FileSystem.Exists(Condition.Name, File, Not File, False, False)
                    Dim [Optional] As Boolean
                    Dim Required As Boolean = [Mod].RequiresHackOrMod(Condition.Hack, [Optional])
                    If Exists AndAlso Condition.HackRequired AndAlso Not Required Then
                        If File Then
                            Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' exists but '{1}' is not specified as a required hack.", Condition.Name, Condition.Hack))
                        Else
                            Throw New Exception(LanguageLocalisation.ApplyFormat("A folder named '{0}' exists but '{1}' is not specified as a required hack.", Condition.Name, Condition.Hack))
                        End If
                    End If
                    If Condition.FileRequired AndAlso Required AndAlso Not [Optional] Then
                        If Exists Then
                            Found.Add(Condition.Hack)
                        ElseIf Missing.ContainsKey(Condition.Hack) Then
                            Missing(Condition.Hack).Add(Condition.Name)
                        Else
                            Missing.Add(Condition.Hack, New List(Of String) From {Condition.Name})
                        End If
                    End If
                Next
            Next
        Next
        For Each kvp In Missing
            If Not Found.Contains(kvp.Key) Then Throw New Exception(LanguageLocalisation.ApplyFormat("'{0}' does not exist but '{1}' is specified as a required hack.", String.Join("', '", kvp.Value), kvp.Key))
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Disposes the loaded mods and the mods of the loaded hacks.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each kvp In LoadedMods
            kvp.Value.Dispose()
        Next
        For Each kvp In LoadedHacks
            If kvp.Value.Mod2 IsNot Nothing Then kvp.Value.Mod2.Dispose()
        Next
        GC.SuppressFinalize(Me)
    End Sub

#Region "Classes"
    ''' <summary>
    ''' A person who made a resource.
    ''' </summary>
    Public Class Author
        Public Groups As List(Of String)
        Public Name As String
        Public Title As String
        Public Website As String
        Public Notes As String
        Public Credits As Boolean

        Public Sub New(ByVal Groups As List(Of String), ByVal Name As String, ByVal Title As String, ByVal Website As String, ByVal Notes As String, ByVal Credits As Boolean)
            Me.Groups = If(Groups, New List(Of String))
            Me.Name = Name
            Me.Title = Title
            Me.Website = Website
            Me.Notes = Notes
            Me.Credits = Credits
        End Sub

        ''' <summary>
        ''' The title, with the notes in brackets when there are any.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Notes IsNot Nothing Then Return LanguageLocalisation.ApplyFormat("{0} ({1})", Title, Notes)
            Return Title
        End Function
    End Class

    ''' <summary>
    ''' A hack's rule for a root file or folder of a mod (see CheckModFileConditions).
    ''' </summary>
    Public Class ModFileCondition
        Public Hack As String
        Public Name As String
        Public HackRequired As Boolean
        Public FileRequired As Boolean

        Public Sub New(ByVal Hack As String, ByVal Name As String, ByVal HackRequired As Boolean, ByVal FileRequired As Boolean)
            Me.Hack = Hack
            Me.Name = Name
            Me.HackRequired = HackRequired
            Me.FileRequired = FileRequired
        End Sub
    End Class
#End Region

End Class
