''' <summary>
''' A virtual file system: a union of mounts (real folders, archive folders, empty folders, parts of
''' other file systems). Paths use "/", "" is the root, and names are compared ignoring case. A
''' later mount at a path lies over the earlier ones there; a mount made with Replace hides them.
''' The Boolean arguments not named for a behaviour are taken from the callers and not used.
''' </summary>
Public Class FileSystem : Implements IDisposable
#Region "Variablen"
    ''' <summary>
    ''' Mounts are kept in the order they were made; Resolve walks the list from the end, so later
    ''' mounts come first, and Dispose disposes each one.
    ''' </summary>
    Private ReadOnly Mounts As New List(Of Mount)
#End Region
#Region "Mounting"
    Private Sub AddMount(ByVal Path As String, ByVal Replace As Boolean, ByVal Mount As Mount)
        ' Normalising here lets Resolve compare mount paths directly, so "\Data\" is stored as
        ' "Data".
        Mount.Path = Normalise(Path)
        Mount.Replace = Replace
        Mounts.Add(Mount)
    End Sub

    Public Sub MountPhysicalDirectory(ByVal Path As String, ByVal Replace As Boolean, ByVal Attributes As IO.FileAttributes, ByVal Flag As Boolean, ByVal Directory As String, ByVal Flag2 As Boolean)
        ' Directory is used as given; names below it are matched ignoring case on every lookup, so
        ' the folder is read as it is at that moment rather than listed when mounted.
        AddMount(Path, Replace, New PhysicalMount(Directory))
    End Sub

    ''' <param name="DisposeArchive">Whether disposing this file system disposes Entry's archive.</param>
    Public Sub MountLSPArchive(ByVal Path As String, ByVal Replace As Boolean, ByVal Attributes As IO.FileAttributes, ByVal Flag As Boolean, ByVal Entry As LSPArchive.LSPEntry, ByVal DisposeArchive As Boolean, ByVal Flag2 As Boolean, ByVal Flag3 As Boolean)
        AddMount(Path, Replace, New LSPMount(Entry, DisposeArchive))
    End Sub

    ''' <summary>
    ''' An empty folder; with Replace it hides everything mounted at Path before.
    ''' </summary>
    Public Sub MountNull(ByVal Path As String, ByVal Replace As Boolean, ByVal Attributes As IO.FileAttributes, ByVal Flag As Boolean, ByVal Flag2 As Boolean)
        ' The mount owns the new archive, so disposing this file system disposes it too.
        AddMount(Path, Replace, New LSPMount(New LSPArchive().Root, True))
    End Sub

    ''' <summary>
    ''' The Win32 resources of the PE file at LibraryPath: a folder for each resource type (such as
    ''' "DATA") holding a file for each of its resources, named as PortableExecutable.Resource.ToString.
    ''' A "/" or "\" in a resource name makes folders: "Inner/Meta.ini" is Meta.ini in the folder Inner.
    ''' </summary>
    Public Sub MountWindowsLibrary(ByVal Path As String, ByVal Replace As Boolean, ByVal Attributes As IO.FileAttributes, ByVal Flag As Boolean, ByVal LibraryPath As String, ByVal Flag2 As Boolean)
        Dim Resources As List(Of PortableExecutable.Resource)
        ' The PE file is closed once this block ends, so every resource must already be in memory;
        ' each one's Data is wrapped in a MemoryStream below.
        Using Stream As New IO.FileStream(LibraryPath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim Library As New PortableExecutable()
            Library.LoadFile(Stream)
            Resources = Library.ReadResources(Stream)
        End Using
        Dim Archive As New LSPArchive()
        For Each Type As PortableExecutable.Resource In Resources
            ' Makes one folder per resource type, named by the type's ToString.
            Dim Folder As New LSPArchive.DirectoryLSPEntry(Archive, False, Nothing, Type.ToString())
            ' Resources without Data get no file.
            For Each Resource As PortableExecutable.Resource In Type.Entries.Where(Function(Entry) Entry.Data IsNot Nothing)
                Dim Data As New Releasable(Of IO.Stream)(New IO.MemoryStream(Resource.Data))
                ' Splits "Inner/Meta.ini" into Inner and Meta.ini; because empty entries are
                ' removed, a leading or doubled separator creates no folder with an empty name.
                Dim Names As String() = Resource.ToString().Split({"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim Parent As LSPArchive.DirectoryLSPEntry = Folder
                ' Finds or creates a folder for each name except the last, so resources sharing a
                ' prefix end up in the same folder.
                For I As Integer = 0 To Names.Length - 2
                    Dim Child As LSPArchive.DirectoryLSPEntry = DirectCast(LSPUT.FindEntry(Parent, Names(I), False, False, True), LSPArchive.DirectoryLSPEntry)
                    If Child Is Nothing Then
                        Child = New LSPArchive.DirectoryLSPEntry(Archive, False, Nothing, Names(I))
                        Parent.Entries.Add(Child)
                    End If
                    Parent = Child
                Next
                Parent.Entries.Add(New LSPArchive.FileLSPEntry(Archive, False, False, False, False, Nothing, Names.Last(), New StreamStreamable(Data)))
                Data.Release()
            Next
            ' The type folder is added to the root only after it has been filled.
            Archive.Root.Entries.Add(Folder)
        Next
        ' The mount owns the archive built here, so disposing this file system disposes it.
        AddMount(Path, Replace, New LSPMount(Archive.Root, True))
    End Sub

    ''' <summary>
    ''' SourcePath of Source, as it is when read; Source stays owned by the caller.
    ''' </summary>
    Public Sub MountVirtualDirectory(ByVal Path As String, ByVal Replace As Boolean, ByVal Attributes As IO.FileAttributes, ByVal Flag As Boolean, ByVal Source As FileSystem, ByVal SourcePath As String, ByVal Flag2 As Boolean)
        ' SourcePath is normalised once here. Source is queried on every lookup, so mounts added
        ' to it later show through, and this mount never disposes it.
        AddMount(Path, Replace, New VirtualMount(Source, Normalise(SourcePath)))
    End Sub
#End Region
#Region "Methodes"
    Private Shared Function Normalise(ByVal Path As String) As String
        ' Turns "\Data\Maps\" into "Data/Maps"; "/" and "" both become "", the root.
        Return Path.Replace("\"c, "/"c).Trim("/"c)
    End Function

    Private Shared Function Combine(ByVal Path As String, ByVal Name As String) As String
        ' Treats an empty part as the root: ("", "a") gives "a", ("x", "") gives "x", and ("x",
        ' "a") gives "x/a".
        Return If(Path = "", Name, If(Name = "", Path, Path & "/" & Name))
    End Function

    ''' <summary>
    ''' The mounts that hold Path, newest first, each with Path relative to it; stops after a mount
    ''' made with Replace.
    ''' </summary>
    Private Iterator Function Resolve(ByVal Path As String) As IEnumerable(Of KeyValuePair(Of Mount, String))
        Path = Normalise(Path)
        For I As Integer = Mounts.Count - 1 To 0 Step -1
            Dim Mount As Mount = Mounts(I)
            Dim Relative As String = Nothing
            ' A mount at the root holds every path unchanged.
            If Mount.Path = "" Then
                Relative = Path
            ElseIf String.Equals(Path, Mount.Path, StringComparison.OrdinalIgnoreCase) Then
                Relative = ""
            ElseIf Path.StartsWith(Mount.Path & "/", StringComparison.OrdinalIgnoreCase) Then
                Relative = Path.Substring(Mount.Path.Length + 1)
            End If
            If Relative IsNot Nothing Then
                Yield New KeyValuePair(Of Mount, String)(Mount, Relative)
                ' The replacing mount itself is still yielded, but every older mount is hidden at
                ' this path, even when the replacing mount lacks the entry.
                If Mount.Replace Then Return
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns True when any visible mount holds Path as a kind that was asked for; with both File
    ''' and Directory False, it is always False.
    ''' </summary>
    Public Function Exists(ByVal Path As String, ByVal File As Boolean, ByVal Directory As Boolean, ByVal Flag As Boolean, ByVal Flag2 As Boolean) As Boolean
        For Each Item As KeyValuePair(Of Mount, String) In Resolve(Path)
            Dim Kind As EntryKind = Item.Key.GetKind(Item.Value)
            If (Kind = EntryKind.File AndAlso File) OrElse (Kind = EntryKind.Directory AndAlso Directory) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Opens the file for reading from the newest mount that has it.
    ''' </summary>
    Public Function Open(ByVal Path As String, ByVal Flag As Boolean, ByVal Flag2 As Boolean, ByVal Flag3 As Boolean, ByVal Flag4 As Boolean) As IO.Stream
        For Each Item As KeyValuePair(Of Mount, String) In Resolve(Path)
            ' A newer mount holding a folder at this path does not stop the search; older mounts
            ' are still checked for a file.
            If Item.Key.GetKind(Item.Value) = EntryKind.File Then Return Item.Key.Open(Item.Value)
        Next
        ' Also thrown when no mount covers Path at all.
        Throw New IO.FileNotFoundException(String.Format("Could not find '{0}'.", Path), Path)
    End Function

    ''' <summary>
    ''' The names directly under the folder Path, in every mount that holds it, sorted ignoring case.
    ''' </summary>
    Public Function GetEntries(ByVal Path As String, ByVal Flag As Boolean, ByVal Flag2 As Boolean) As IEnumerable(Of String)
        ' Because the set ignores case, a name found in several mounts appears once, spelled as in
        ' the newest mount, since UnionWith keeps an item already present.
        Dim Result As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each Item As KeyValuePair(Of Mount, String) In Resolve(Path)
            ' Mounts where Path is a file or missing add nothing, so a path that is no folder
            ' anywhere gives an empty set.
            If Item.Key.GetKind(Item.Value) = EntryKind.Directory Then Result.UnionWith(Item.Key.GetEntries(Item.Value))
        Next
        Return Result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Mounts are disposed in the order they were made; the Clear below makes a second Dispose
        ' do nothing.
        For Each Mount As Mount In Mounts
            Mount.Dispose()
        Next
        Mounts.Clear()
    End Sub
#End Region

#Region "Mounts"
    Private Enum EntryKind
        None
        File
        Directory
    End Enum

    ''' <summary>
    ''' Path and Replace are filled in by AddMount; the methods below take paths relative to Path,
    ''' where "" means the mount's own root.
    ''' </summary>
    Private MustInherit Class Mount : Implements IDisposable
        Public Path As String
        Public Replace As Boolean

        Public MustOverride Function GetKind(ByVal Path As String) As EntryKind
        Public MustOverride Function Open(ByVal Path As String) As IO.Stream
        Public MustOverride Function GetEntries(ByVal Path As String) As IEnumerable(Of String)

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Private Class PhysicalMount : Inherits Mount
        Private ReadOnly Directory As String

        Public Sub New(ByVal Directory As String)
            Me.Directory = Directory
        End Sub

        ''' <summary>
        ''' The real path of Path, each name matched ignoring case; Nothing when there is none.
        ''' </summary>
        Private Function GetRealPath(ByVal Path As String) As String
            ' Starts at the real folder itself, so the relative path "" resolves to Directory.
            Dim Result As String = Directory
            For Each Name As String In Path.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
                ' A name under a file, or under a folder that no longer exists, resolves to
                ' Nothing.
                If Not IO.Directory.Exists(Result) Then Return Nothing
                ' If several entries differ only in case, the first one listed wins.
                Result = IO.Directory.GetFileSystemEntries(Result).FirstOrDefault(Function(Entry) String.Equals(IO.Path.GetFileName(Entry), Name, StringComparison.OrdinalIgnoreCase))
                If Result Is Nothing Then Return Nothing
            Next
            Return Result
        End Function

        Public Overrides Function GetKind(ByVal Path As String) As EntryKind
            Dim RealPath As String = GetRealPath(Path)
            If RealPath Is Nothing Then Return EntryKind.None
            Return If(IO.Directory.Exists(RealPath), EntryKind.Directory, If(IO.File.Exists(RealPath), EntryKind.File, EntryKind.None))
        End Function

        Public Overrides Function Open(ByVal Path As String) As IO.Stream
            ' FileSystem.Open only calls this after GetKind has returned File, so the real path
            ' exists.
            Return New IO.FileStream(GetRealPath(Path), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        End Function

        Public Overrides Function GetEntries(ByVal Path As String) As IEnumerable(Of String)
            ' Returns bare names, not full real paths.
            Return IO.Directory.GetFileSystemEntries(GetRealPath(Path)).Select(Function(Entry) IO.Path.GetFileName(Entry))
        End Function
    End Class

    Private Class LSPMount : Inherits Mount
        Private ReadOnly Root As LSPArchive.LSPEntry
        Private ReadOnly DisposeArchive As Boolean

        Public Sub New(ByVal Root As LSPArchive.LSPEntry, ByVal DisposeArchive As Boolean)
            Me.Root = Root
            Me.DisposeArchive = DisposeArchive
        End Sub

        Private Function Find(ByVal Path As String) As LSPArchive.LSPEntry
            Dim Result As LSPArchive.LSPEntry = Root
            For Each Name As String In Path.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
                ' A name below a file entry cannot be found, so the path resolves to Nothing.
                If Not TypeOf Result Is LSPArchive.DirectoryLSPEntry Then Return Nothing
                Result = LSPUT.FindEntry(DirectCast(Result, LSPArchive.DirectoryLSPEntry), Name, False, True, True)
                If Result Is Nothing Then Return Nothing
            Next
            Return Result
        End Function

        Public Overrides Function GetKind(ByVal Path As String) As EntryKind
            Dim Entry As LSPArchive.LSPEntry = Find(Path)
            Return If(Entry Is Nothing, EntryKind.None, If(TypeOf Entry Is LSPArchive.DirectoryLSPEntry, EntryKind.Directory, EntryKind.File))
        End Function

        Public Overrides Function Open(ByVal Path As String) As IO.Stream
            ' The cast holds because FileSystem.Open checks GetKind first; GetEntries is likewise
            ' only reached for folders.
            Return DirectCast(Find(Path), LSPArchive.FileLSPEntry).Open()
        End Function

        Public Overrides Function GetEntries(ByVal Path As String) As IEnumerable(Of String)
            Return DirectCast(Find(Path), LSPArchive.DirectoryLSPEntry).Entries.Select(Function(Entry) Entry.Name)
        End Function

        Public Overrides Sub Dispose()
            ' Disposes the archive the root entry belongs to, which for MountLSPArchive may be
            ' larger than the mounted entry.
            If DisposeArchive Then Root.Archive.Dispose()
        End Sub
    End Class

    Private Class VirtualMount : Inherits Mount
        Private ReadOnly Source As FileSystem
        Private ReadOnly SourcePath As String

        Public Sub New(ByVal Source As FileSystem, ByVal SourcePath As String)
            Me.Source = Source
            Me.SourcePath = SourcePath
        End Sub

        Public Overrides Function GetKind(ByVal Path As String) As EntryKind
            Path = Combine(SourcePath, Path)
            ' The folder test comes first, so a path that is a folder in one of Source's mounts
            ' and a file in another counts as a folder; the lookup goes through Source's own
            ' Resolve, so its order and Replace rules apply.
            Return If(Source.Exists(Path, False, True, False, False), EntryKind.Directory, If(Source.Exists(Path, True, False, False, False), EntryKind.File, EntryKind.None))
        End Function

        Public Overrides Function Open(ByVal Path As String) As IO.Stream
            ' Open still searches Source's mounts for a file even when GetKind answered Directory
            ' for a newer mount.
            Return Source.Open(Combine(SourcePath, Path), True, False, False, False)
        End Function

        Public Overrides Function GetEntries(ByVal Path As String) As IEnumerable(Of String)
            Return Source.GetEntries(Combine(SourcePath, Path), False, False)
        End Function
    End Class
#End Region
End Class
