Imports System.IO
Imports System.Text

Public Class UpdateChecker
    Public Const DefaultURL As String = "https://dalnozo.com/external/update.php"

    Private ReadOnly UserAgent As String
    Private ReadOnly UpdateURL As String
    ''' <summary>
    ''' When True, Start appends a bare "downloadURL" flag to the query string.
    ''' </summary>
    Private ReadOnly DownloadURL As Boolean
    ''' <summary>
    ''' Request is non-Nothing only while a check is in flight, which is what IsChecking reports.
    ''' TaskQueue is created on first use.
    ''' </summary>
    Private Request As WebRequests.Request = Nothing, TaskQueue As TaskQueue = Nothing

    Public Event Completed(ByVal Info As Info, ByVal Info2 As Info2)
    Public Event Over()

    Private Function GetTaskQueue() As TaskQueue
        ' Lazy creation means Pause or Resume called before Start act on the same queue that Start
        ' later hands to the request.
        If TaskQueue Is Nothing Then TaskQueue = New TaskQueue(WebRequests.GetMessageForm())
        Return TaskQueue
    End Function

    Public Sub New(ByVal UserAgent As String, Optional ByVal UpdateURL As String = DefaultURL, Optional ByVal DownloadURL As Boolean = False)
        Me.UserAgent = UserAgent
        Me.UpdateURL = UpdateURL
        Me.DownloadURL = DownloadURL
    End Sub

    ''' <summary>
    ''' Reads a signed 32-bit length, then that many bytes as UTF-8. A length of -1 returns Nothing;
    ''' for example, a prefix of 3 consumes the next 3 bytes.
    ''' </summary>
    Private Shared Function ReadString(ByVal Reader As BinaryReader) As String
        Dim L = Reader.ReadInt32()
        If L = -1 Then Return Nothing Else Return Encoding.UTF8.GetString(Reader.ReadBytes(L))
    End Function

    ''' <summary>
    ''' Runs when the request ends. It returns early on cancellation, a non-OK status, an unknown
    ''' signature or truncated data. The Finally block still disposes the stream and raises Over on
    ''' every path, so Over always follows, whereas Completed fires only for a parsed version type 1
    ''' or 2.
    ''' </summary>
    Private Sub OnOver(ByVal Stream As MemoryStream, ByVal Request As WebRequests.Request, ByVal Completed As Boolean, ByVal Exception As Exception)
        Try
            ' Cleared first so IsChecking is False even when parsing bails out.
            Me.Request = Nothing
            If Not Completed Then Return
            If Request.GetCode() <> Net.HttpStatusCode.OK Then Return

            ' The response was written into the stream, leaving its position at the end, so it
            ' must be rewound before reading.
            Stream.Seek(0, SeekOrigin.Begin)
            Dim Reader = New BinaryReader(Stream)

            Dim FormatVersion As UInteger, VersionType As Byte, Edition As String = Nothing
            Try
                Dim Sig = Encoding.ASCII.GetString(Reader.ReadBytes(4))
                ' "LSUC" means format 0 with no version field. "LSU1" is followed by a UInt32
                ' format number; for example, format 2 adds the edition string below.
                If Sig = "LSUC" Then FormatVersion = 0 _
                Else If Sig = "LSU1" Then FormatVersion = Reader.ReadUInt32() _
                Else Return
                VersionType = Reader.ReadByte()
                ' An edition is present only for version types 1 and 2 and only from format 2 on.
                If VersionType = 1 OrElse VersionType = 2 Then
                    If FormatVersion >= 2 Then Edition = ReadString(Reader) Else Edition = Nothing
                End If
            Catch ex As Exception : Return
            End Try

            Dim Info2 = New Info2(Edition)

            If VersionType = 2 Then
                Dim Flags, DownloadSize As Integer, Version, DownloadsURL, DownloadURL, Title, ChangelogURL As String
                Try
                    ' Format 0 carries no flags, download size, download URL, title or changelog
                    ' URL, so the defaults are 0, -1 and Nothing.
                    If FormatVersion >= 1 Then Flags = Reader.ReadInt32() Else Flags = 0
                    Version = ReadString(Reader)
                    DownloadsURL = ReadString(Reader)
                    If FormatVersion >= 1 Then
                        DownloadSize = Reader.ReadInt32()
                        DownloadURL = ReadString(Reader)
                        Title = ReadString(Reader)
                        ChangelogURL = ReadString(Reader)
                    Else
                        DownloadSize = -1
                        DownloadURL = Nothing
                        Title = Nothing
                        ChangelogURL = Nothing
                    End If
                Catch ex As Exception : Return
                End Try
                ' Bit 0 sets NoVersion and bit 1 sets NoMessage; for example, Flags = 3 sets both,
                ' and Flags = 2 sets only NoMessage.
                Dim NoVersion As Boolean = Flags And 1, NoMessage As Boolean = Flags And 2
                RaiseEvent Completed(New Info(Version, DownloadsURL, DownloadSize, DownloadURL, Title, ChangelogURL, NoVersion, NoMessage), Info2)
            ElseIf VersionType = 1 Then
                ' Type 1 reports completion with no update details, only the edition.
                RaiseEvent Completed(Nothing, Info2)
            ElseIf VersionType = 0 Then
                If LauncherConfig.PublicTesting IsNot Nothing Then
                End If
            End If
        Finally
            Stream.Dispose()
            RaiseEvent Over()
        End Try
    End Sub

    Public Sub Start()
        Dim Stream = New MemoryStream()
        ' The response layout parsed in OnOver is requested via version=2.
        Dim URL = UpdateURL & "?version=2"
        If DownloadURL Then URL &= "&downloadURL"
        Dim Request = New WebRequests.Request(URL, UserAgent, Stream)
        Me.Request = Request
        ' Unless async is disabled, the request's event callbacks are passed to the queue's
        ' Enqueue, so Pause and Resume govern when they run.
        If Not WebRequestsConfig.NoAsync Then Request.EventCallback = AddressOf GetTaskQueue().Enqueue
        ' The lambda captures this call's own stream and request, so OnOver disposes the right
        ' stream even if Me.Request is replaced or cleared.
        AddHandler Request.Over, Sub(Completed, Exception) OnOver(Stream, Request, Completed, Exception)
        Request.Perform()
    End Sub

    Public Sub Cancel()
        If Request IsNot Nothing Then
            Request.Cancel()
            Request = Nothing
        End If
    End Sub

    Public Function IsChecking() As Boolean
        Return Request IsNot Nothing
    End Function

    Public Sub Pause()
        GetTaskQueue().Pause()
    End Sub

    Public Sub [Resume](Optional ByVal Process As Boolean = True)
        GetTaskQueue().Resume(Process)
    End Sub

    ''' <summary>
    ''' Holds the fields parsed for version type 2. DownloadSize is -1 and the later strings are
    ''' Nothing for format 0 responses.
    ''' </summary>
    Public Class Info
        Public Version As String
        Public DownloadsURL As String
        Public DownloadSize As Integer
        Public DownloadURL As String
        Public Title As String
        Public ChangelogURL As String
        Public NoVersion, NoMessage As Boolean

        Public Sub New(ByVal Version As String, ByVal DownloadsURL As String, ByVal DownloadSize As Integer, ByVal DownloadURL As String, ByVal Title As String, ByVal ChangelogURL As String, ByVal NoVersion As Boolean, ByVal NoMessage As Boolean)
            Me.Version = Version
            Me.DownloadsURL = DownloadsURL
            Me.DownloadSize = DownloadSize
            Me.DownloadURL = DownloadURL
            Me.Title = Title
            Me.ChangelogURL = ChangelogURL
            Me.NoVersion = NoVersion
            Me.NoMessage = NoMessage
        End Sub
    End Class

    ''' <summary>
    ''' Edition is Nothing unless the response is format 2 or later with version type 1 or 2.
    ''' </summary>
    Public Class Info2
        Public Edition As String

        Public Sub New(ByVal Edition As String)
            Me.Edition = Edition
        End Sub
    End Class
End Class
