' Supporting types for the launcher. These include a conflict record that prints a mod with its
' conflict lines, an unsupported-mod record, launch exceptions, and the marshalled signatures of a
' native game-start routine and its wait routine, with a holder for the handles, result and error
' buffer passed between them. An archive wrapper saves an archive through a sub-stream.
' ModIconFiles keeps one cached .ico per mod under an app-data folder and must be given that
' folder through Init first. Until then every path lookup yields Nothing, so Get returns Nothing
' and the deletions do nothing.
Imports System.Runtime.InteropServices
Partial Public Class Launcher
    Partial Public Class ConflictingMod
        Public Sub New(ByVal ConflictingMod As [Mod], ByVal Conflicts() As String)
            [Mod] = ConflictingMod
            Me.Conflicts = Conflicts
        End Sub
        Public Overrides Function ToString() As String
            ' The heading is the mod's text formatted with a trailing colon. Each conflict string
            ' is then appended on its own line, so conflicts "x" and "y" give the heading, then
            ' "x", then "y".
            Dim Result As String = LanguageLocalisation.ApplyFormat("{0}:", [Mod].ToString)
            For Each Item As String In Conflicts
                Result &= vbNewLine & Item
            Next
            Return Result
        End Function
    End Class
    Public Class UnsupportedMod
        Public [Mod] As [Mod]
        Public Swap As Boolean
        Public Sub New(ByVal [Mod] As [Mod], ByVal Swap As Boolean)
            Me.[Mod] = [Mod]
            Me.Swap = Swap
        End Sub
    End Class
    Public Class ModLaunchException : Inherits Exception
        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class
    Public Class ModConflictException : Inherits ModLaunchException
        Public Sub New(ByVal [Mod] As [Mod], ByVal Mod2 As [Mod])
            MyBase.New(LanguageLocalisation.ApplyFormat("'{0}' does not support the mod '{1}'.", [Mod].ToString, Mod2.ToString))
        End Sub
    End Class
    Private Class WaitForGameToStartThreadData
        Public InjectThread, MainThread, Process As IntPtr
        Public _WaitForGameToStart2 As WaitForGameToStartDelegate
        Public Result As Boolean
        ''' <summary>
        ''' The buffer is created with MaxError capacity so the native wait routine has a fixed
        ''' space to write its message into.
        ''' </summary>
        Public Error2 As New Text.StringBuilder(MaxError)
        Public Error3 As Boolean
    End Class
    Public Enum OldMode As Integer
        [Error] = 0
        Delete = 1
        Ignore = 2
    End Enum
    ''' <summary>
    ''' pbError is marshalled as a single byte. phInjectThread and phMainThread receive the thread
    ''' handles that the wait delegate later takes. The error text comes back through pszError,
    ''' bounded by ErrorLength.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl, CharSet:=CharSet.Unicode)> Private Delegate Function BeginStartingGameDelegate(ByVal pszGamePath As String, ByVal pszGameEXEPath As String, ByVal pszGameCommandLine As String, ByVal pszModPaths As String, ByVal pszCustomSavedGamesPath As String, ByVal pszScreenshotsPath As String, ByVal pszHackPaths As String, ByVal pszModSettings As String, ByVal pszCustomSettingsPath As String, ByVal pszCrashesPath As String, <MarshalAs(UnmanagedType.I1)> ByRef pbError As Boolean, ByVal pszError As Text.StringBuilder, ByVal ErrorLength As Integer, ByVal hMainWindow As IntPtr, ByRef phInjectThread As IntPtr, ByRef phMainThread As IntPtr, ByVal bTerminateOnCrash As Boolean, ByVal bClose As Boolean, ByVal pszDebugPath As String, ByVal pszVersion As String, ByVal bIgnoreCompatibilityLayers As Boolean, ByVal pszWindowTitle As String, ByVal bDPIAware As Boolean, ByVal bVisualStyles As Boolean, ByVal pszMainMod As String, ByVal bHideFromPlayHistory As Boolean, ByVal pszDLLsPath As String, ByVal bCrashMessage As Boolean, ByVal bSuspend As Boolean, ByVal bTesting As Boolean, ByVal uiDefaultWidth As UInteger, ByVal uiDefaultHeight As UInteger, ByVal bLimitToSingleCore As Boolean, ByVal pszUnknownArguments As String, ByVal pszIconPath As String, ByVal pszAppId As String, ByVal pszLanguagePath As String, ByVal bBreak As Boolean, ByVal pszLauncherCommandLine As String) As IntPtr
    ''' <summary>
    ''' Uses the same error pattern as the start routine: a one-byte flag plus a caller-sized
    ''' StringBuilder whose capacity is passed as ErrorLength.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl, CharSet:=CharSet.Unicode)> Private Delegate Function WaitForGameToStartDelegate(ByVal hInjectThread As IntPtr, ByVal hMainThread As IntPtr, ByVal hProcess As IntPtr, <MarshalAs(UnmanagedType.I1)> ByRef pbError As Boolean, ByVal pszError As Text.StringBuilder, ByVal ErrorLength As Integer) As Boolean
    Enum ScanFilesMode
        None = 0
        Compiled = 1
        All = 2
    End Enum
End Class
Public Class LSPArchiveCopyable
    Implements ICopyable
    Public ReadOnly Archive As LSPArchive
    ''' <summary>
    ''' Creates a new copyable object to copy an archive to a stream.
    ''' </summary>
    ''' <param name="Archive">The archive to copy.</param>
    Sub New(ByVal Archive As LSPArchive)
        Me.Archive = Archive
    End Sub
    ''' <summary>
    ''' Copies the archive to a stream.
    ''' </summary>
    ''' <param name="Stream">The stream to copy the archive to.</param>
    Public Overridable Sub CopyTo(ByVal Stream As IO.Stream) Implements ICopyable.CopyTo
        ' The archive is written through a SubStream over the target rather than directly to it.
        ' The wrapper is disposed as soon as Save finishes.
        Using ArchiveStream = New SubStream(Stream)
            Archive.Save(ArchiveStream)
        End Using
    End Sub
    ''' <summary>
    ''' Gets the size of the archive.
    ''' </summary>
    ''' <returns>Returns the size of the archive.</returns>
    Public Function GetSize() As Long Implements ICopyable.GetSize
        Return Archive.GetSize(0L)
    End Function
    Public Function Open() As IO.Stream Implements ICopyable.Open
        Throw New NotImplementedException
    End Function
End Class
Public Class ModIconFiles
    ''' <summary>
    ''' Stays Nothing until Init runs; every GetPath overload checks this first.
    ''' </summary>
    Private Shared AppDataPath As String = Nothing
    Public Shared Sub Init(ByVal AppDataPath As String)
        ModIconFiles.AppDataPath = AppDataPath
    End Sub
    Private Shared Function GetPath(ByVal Create As Boolean) As String
        If AppDataPath Is Nothing Then Return Nothing
        ' The cache folder is a fixed subfolder of the app-data path, so "X" gives "X\ModIcons".
        Dim Return_ As String = AppDataPath & "\ModIcons"
        If Not IO.Directory.Exists(Return_) Then
            ' Only callers passing Create=True make the folder. Lookups and deletions pass False
            ' and get Nothing when it is missing, so they never create it.
            If Create Then
                IO.Directory.CreateDirectory(Return_)
            Else
                Return Nothing
            End If
        End If
        Return Return_
    End Function
    Private Shared Function GetPath(ByVal [Mod] As Launcher.[Mod], ByVal Create As Boolean) As String
        Dim Path As String = GetPath(Create)
        If Path Is Nothing Then Return Nothing
        ' The file is named after the mod's Name, so two mods with the same Name share one cached
        ' icon.
        Dim Return_ As String = Path & "\" & [Mod].Name & ".ico"
        ' With Create=True the path is returned even if no file exists yet, so Get can write it
        ' there. With False, a missing file yields Nothing.
        If Not Create AndAlso Not IO.File.Exists(Return_) Then Return Nothing
        Return Return_
    End Function
    Public Shared Sub Delete()
        Dim Path = GetPath(Create:=False)
        If Path Is Nothing Then Return
        ' Only .ico files are removed. Any other file left in the folder makes DeleteEmptyFolder's
        ' delete fail.
        For Each Item As String In IO.Directory.GetFiles(Path, "*.ico")
            IO.File.Delete(Item)
        Next
    End Sub
    Public Shared Sub DeleteEmptyFolder()
        Dim Path = GetPath(Create:=False)
        If Path Is Nothing Then Return
        Try
            ' A non-recursive delete throws IOException when the folder still holds files. That
            ' exception is swallowed, so a non-empty folder is simply kept.
            IO.Directory.Delete(Path)
        Catch ex As IO.IOException
        End Try
    End Sub
    Public Shared Sub Delete(ByVal [Mod] As Launcher.[Mod])
        Dim Path As String = GetPath([Mod], Create:=False)
        If Path Is Nothing Then Return
        IO.File.Delete(Path)
    End Sub
    Public Shared Function [Get](ByVal [Mod] As Launcher.[Mod]) As String
        If [Mod] Is Nothing Then Return Nothing
        ' A mod without an icon has any stale cached file removed, so a later Get cannot return an
        ' outdated icon.
        If Not [Mod].HasIcon Then
            Delete([Mod])
            Return Nothing
        End If
        Dim Path As String = GetPath([Mod], Create:=True)
        If Path Is Nothing Then Return Nothing
        ' An existing file is returned as is and never rebuilt from the mod's current icons.
        If Not IO.File.Exists(Path) Then
            Dim File As New WindowsIcon(WindowsIcon.ImageTypes.Icon)
            For Each Item In [Mod].Icons.Values
                ' Sizes above 256 are skipped because an icon directory entry stores width and
                ' height in one byte each.
                If Item.Size > 256 Then Continue For
                Using MemoryStream As New IO.MemoryStream
                    ' 256-pixel images are embedded as PNG. Smaller ones are written as 32-bit
                    ' icon bitmap data.
                    If Item.Size = 256 Then
                        Item.Image.Save(MemoryStream, Drawing.Imaging.ImageFormat.Png)
                    Else
                        WindowsIcon.Write32BitIconData(Item.Image, MemoryStream)
                    End If
                    MemoryStream.Seek(0, IO.SeekOrigin.Begin)
                    ' A width or height of 256 is stored as 0, so 48 stays 48 and 256 becomes 0.
                    ' The remaining fields are 0 palette colours, 1 plane and 32 bits per pixel.
                    File.Entries.Add(New WindowsIcon.Entry(CByte(If(Item.Size = 256, 0, Item.Size)), CByte(If(Item.Size = 256, 0, Item.Size)), CByte(0), CUShort(1), CUShort(32), MemoryStream.ToArray))
                End Using
            Next Item
            File.Save(Path)
        End If
        Return Path
    End Function
End Class
