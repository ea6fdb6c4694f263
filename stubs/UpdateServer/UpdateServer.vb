Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' Stand-in for the launcher's update server (UpdateChecker's default URL): an HTTP server on
''' 127.0.0.1 that answers UpdateChecker's GET "?version=2[&amp;downloadURL]" in the LSU1 layout (or the
''' legacy LSUC one) that UpdateChecker.OnOver reads. It takes the client's version from the User-Agent
''' ("...ModLauncher/&lt;version&gt; ...") and answers "up to date" (1) or, when Latest is newer,
''' "update available" (2) with the fields below.
''' </summary>
Public Class UpdateServer
    ''' <summary>The newest launcher version.</summary>
    Public Latest As Version
    ''' <summary>Sent with either answer; Nothing is sent as no edition.</summary>
    Public Edition As String = Nothing
    ''' <summary>1: no version shown, 2: no message shown.</summary>
    Public Flags As Integer = 0
    Public DownloadsURL As String = Nothing
    Public DownloadSize As Integer = -1
    ''' <summary>Sent only when the request asks for it (downloadURL in the query).</summary>
    Public DownloadURL As String = Nothing
    Public Title As String = Nothing
    Public ChangelogURL As String = Nothing
    ''' <summary>Answers in the legacy LSUC layout: no format version, edition, flags or later fields.</summary>
    Public Legacy As Boolean = False
    ''' <summary>The status code of each answer; the body is sent whatever it is.</summary>
    Public StatusCode As Integer = 200
    ''' <summary>When 0 or more, each body is cut after that many bytes (an answer broken off).</summary>
    Public Length As Integer = -1

    Private Listener As HttpListener = Nothing

    Public Sub New(ByVal Latest As Version)
        Me.Latest = Latest
    End Sub

#Region "Methodes"
    ''' <summary>
    ''' Listens on http://127.0.0.1:Port/ (any path) on a background thread.
    ''' </summary>
    Public Sub Start(ByVal Port As Integer)
        Listener = New HttpListener()
        Listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        Listener.Start()
        Dim Thread As New Thread(AddressOf Listen)
        Thread.IsBackground = True
        Thread.Start(Listener)
    End Sub

    Public Sub [Stop]()
        If Listener Is Nothing Then Return
        Listener.Close()
        Listener = Nothing
    End Sub

    Private Sub Listen(ByVal State As Object)
        Dim Listener = DirectCast(State, HttpListener)
        Do
            Dim Context As HttpListenerContext
            Try
                Context = Listener.GetContext()
            Catch ex As Exception ' Stopped.
                Return
            End Try
            Try
                Dim Answer As Byte() = GetAnswer(Context.Request.UserAgent, Context.Request.Url.Query)
                If Answer Is Nothing Then
                    Context.Response.StatusCode = 400
                Else
                    Context.Response.StatusCode = StatusCode
                    Context.Response.ContentType = "application/octet-stream"
                    Context.Response.OutputStream.Write(Answer, 0, If(Length >= 0, Math.Min(Length, Answer.Length), Answer.Length))
                End If
            Catch ex As Exception
                Context.Response.StatusCode = 500
            Finally
                Context.Response.Close()
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' The answer body for a request, or Nothing when the User-Agent holds no launcher version.
    ''' </summary>
    Private Function GetAnswer(ByVal UserAgent As String, ByVal Query As String) As Byte()
        Dim Match = Regex.Match(If(UserAgent, ""), "ModLauncher/(\d+(\.\d+)*)")
        If Not Match.Success Then Return Nothing
        Dim Client As Version = Version.Parse(If(Match.Groups(2).Success, Match.Groups(1).Value, Match.Groups(1).Value & ".0"))
        ' Missing parts count as 0, so 1.26 is the same version as 1.26.0.
        Client = New Version(Client.Major, Client.Minor, Math.Max(Client.Build, 0), Math.Max(Client.Revision, 0))
        Dim Latest As New Version(Me.Latest.Major, Me.Latest.Minor, Math.Max(Me.Latest.Build, 0), Math.Max(Me.Latest.Revision, 0))
        Dim WantsDownloadURL As Boolean = Array.IndexOf(Query.TrimStart("?"c).Split("&"c), "downloadURL") >= 0

        Using Stream As New MemoryStream(), Writer As New BinaryWriter(Stream)
            If Legacy Then
                Writer.Write(Encoding.ASCII.GetBytes("LSUC"))
                Writer.Write(CByte(If(Client >= Latest, 1, 2)))
                If Client < Latest Then WriteString(Writer, Format(Latest)) : WriteString(Writer, DownloadsURL)
                Writer.Flush()
                Return Stream.ToArray()
            End If
            Writer.Write(Encoding.ASCII.GetBytes("LSU1"))
            Writer.Write(2UI)
            If Client >= Latest Then
                Writer.Write(CByte(1))
                WriteString(Writer, Edition)
            Else
                Writer.Write(CByte(2))
                WriteString(Writer, Edition)
                Writer.Write(Flags)
                WriteString(Writer, Format(Latest))
                WriteString(Writer, DownloadsURL)
                Writer.Write(DownloadSize)
                WriteString(Writer, If(WantsDownloadURL, DownloadURL, Nothing))
                WriteString(Writer, Title)
                WriteString(Writer, ChangelogURL)
            End If
            Writer.Flush()
            Return Stream.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' An Int32 byte count (-1 for Nothing), then the UTF-8 text.
    ''' </summary>
    Private Shared Sub WriteString(ByVal Writer As BinaryWriter, ByVal Text As String)
        If Text Is Nothing Then Writer.Write(-1) : Return
        Dim Bytes = Encoding.UTF8.GetBytes(Text)
        Writer.Write(Bytes.Length)
        Writer.Write(Bytes)
    End Sub

    ''' <summary>
    ''' "1.26", "1.26.1": as the launcher shows versions, trailing zero parts dropped.
    ''' </summary>
    Private Shared Function Format(ByVal Version As Version) As String
        Dim Parts = New Integer() {Version.Major, Version.Minor, Math.Max(Version.Build, 0), Math.Max(Version.Revision, 0)}
        Dim Count As Integer = 4
        While Count > 2 AndAlso Parts(Count - 1) = 0
            Count -= 1
        End While
        Return String.Join(".", Parts.Take(Count))
    End Function
#End Region
End Class
