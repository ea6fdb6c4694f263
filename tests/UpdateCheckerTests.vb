Imports System.Threading
Imports DalnoZo.Radical.Simpsons.HitAndRun.ModLauncherSupport

''' <summary>
''' UpdateChecker as a host uses it, with the launcher's own User-Agent (version 1.25.2), against the update server
''' stand-in (stubs/UpdateServer) on a free loopback port. The background route hands the events to this thread
''' through the TaskQueue, so the tests run its message loop while they wait.
''' </summary>
Public Class UpdateCheckerTests
    Implements IDisposable

    ''' <summary>
    ''' The server reports 1.26.1, newer than the launcher's 1.25.2, so the first check must find an
    ''' update. The tests compare the info they get against each of these fields.
    ''' </summary>
    Private ReadOnly Server As New UpdateServer(New Version(1, 26, 1)) With {.Edition = "Standard", .Flags = 2, .Title = "Faster loading",
        .DownloadsURL = "http://127.0.0.1/downloads", .DownloadSize = 1234, .DownloadURL = "http://127.0.0.1/setup.exe", .ChangelogURL = "http://127.0.0.1/changes"}
    Private ReadOnly URL As String
    Private ReadOnly Results As New List(Of Tuple(Of UpdateChecker.Info, UpdateChecker.Info2))
    ''' <summary>
    ''' Overs counts Over events, and OverThread records the thread that raised the last one, so a
    ''' test can prove the events came back to its own thread.
    ''' </summary>
    Private Overs As Integer = 0, OverThread As Thread = Nothing

    Public Sub New()
        ' Port 0 makes the system pick a free loopback port. The listener is stopped at once so
        ' that the server can bind that port.
        Dim Free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Free.Start()
        Dim Port As Integer = CType(Free.LocalEndpoint, Net.IPEndPoint).Port
        Free.Stop()
        Server.Start(Port)
        URL = "http://127.0.0.1:" & Port & "/update.php"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
    End Sub

#Region "Helpers"
    Private Function NewChecker(Optional ByVal DownloadURL As Boolean = False) As UpdateChecker
        Dim Checker As New UpdateChecker(Util.GetUserAgent(), URL, DownloadURL)
        ' Each Completed event adds one pair. A check that finds no update still adds a pair, with
        ' Nothing as Info but Info2 filled.
        AddHandler Checker.Completed, Sub(Info, Info2) Results.Add(Tuple.Create(Info, Info2))
        AddHandler Checker.Over, Sub()
                                     Overs += 1
                                     OverThread = Thread.CurrentThread
                                 End Sub
        Return Checker
    End Function

    ''' <summary>
    ''' Runs this thread's message loop until Over was raised Count times, or for at most Milliseconds.
    ''' </summary>
    Private Sub WaitOver(ByVal Count As Integer, Optional ByVal Milliseconds As Integer = 10000)
        Dim Timer = Stopwatch.StartNew()
        ' WaitOver returns on timeout without failing, and the caller asserts afterwards. DoEvents
        ' lets queued events be raised on this thread, and Sleep keeps the loop from spinning.
        While Overs < Count AndAlso Timer.ElapsedMilliseconds < Milliseconds
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' A check as a host with WebRequestsConfig.NoAsync runs it: the whole request in Start.
    ''' </summary>
    Private Sub CheckNoAsync(ByVal Checker As UpdateChecker)
        ' NoAsync is shared state, so it is reset in Finally. Without that, a Start that throws
        ' would leave later tests running synchronously.
        WebRequestsConfig.NoAsync = True
        Try
            Checker.Start()
        Finally
            WebRequestsConfig.NoAsync = False
        End Try
    End Sub
#End Region

    <Fact> Public Sub OlderClientGetsUpdateCurrentOneNothing()
        Dim Checker = NewChecker()
        Checker.Start()
        ' The request runs in the background, so the checker is still busy right after Start.
        Assert.True(Checker.IsChecking())
        WaitOver(1)
        Assert.False(Checker.IsChecking())
        Assert.Same(Thread.CurrentThread, OverThread)
        Dim Info = Results.Single().Item1
        ' DownloadURL is Nothing because the checker was made without asking for it. NoMessage is
        ' True because the server sends no message.
        Assert.Equal({"1.26.1", "http://127.0.0.1/downloads", Nothing, "Faster loading", "http://127.0.0.1/changes"}, {Info.Version, Info.DownloadsURL, Info.DownloadURL, Info.Title, Info.ChangelogURL})
        Assert.Equal(1234, Info.DownloadSize)
        Assert.False(Info.NoVersion)
        Assert.True(Info.NoMessage)
        Assert.Equal("Standard", Results(0).Item2.Edition)

        ' With the server's latest version equal to the client's, the next check gives Nothing as
        ' Info but still reports the edition.
        Server.Latest = New Version(1, 25, 2)
        Checker.Start()
        WaitOver(2)
        Assert.Null(Results(1).Item1)
        Assert.Equal("Standard", Results(1).Item2.Edition)
    End Sub

    <Fact> Public Sub DownloadURLWhenAsked()
        ' No WaitOver is needed, because with NoAsync both events have been raised by the time
        ' Start returns.
        CheckNoAsync(NewChecker(True))
        Assert.Equal("http://127.0.0.1/setup.exe", Results.Single().Item1.DownloadURL)
        Assert.Equal(1, Overs)
    End Sub

    <Fact> Public Sub LegacyAnswer()
        ' A legacy answer carries only the version and downloads URL. The other fields come back
        ' as Nothing, the size as -1 and the edition as Nothing, and NoMessage is False.
        Server.Legacy = True
        CheckNoAsync(NewChecker(True))
        Dim Info = Results.Single().Item1
        Assert.Equal({"1.26.1", "http://127.0.0.1/downloads", Nothing, Nothing, Nothing}, {Info.Version, Info.DownloadsURL, Info.DownloadURL, Info.Title, Info.ChangelogURL})
        Assert.Equal(-1, Info.DownloadSize)
        Assert.False(Info.NoMessage)
        Assert.Null(Results(0).Item2.Edition)
    End Sub

    <Fact> Public Sub BadAnswersGiveOverOnly()
        ' A 503 status, and then a server with Length set to 30, must each raise Over once and
        ' never raise Completed.
        Server.StatusCode = 503
        CheckNoAsync(NewChecker())
        Server.StatusCode = 200
        Server.Length = 30
        CheckNoAsync(NewChecker())
        Assert.Equal(2, Overs)
        Assert.Empty(Results)
    End Sub

    <Fact> Public Sub PauseHoldsEvents()
        Dim Checker = NewChecker()
        Checker.Pause()
        Checker.Start()
        ' While paused, the answer's events are held back. The 500 ms wait times out with no Over
        ' raised, and the checker still counts as checking.
        WaitOver(1, 500)
        Assert.Equal(0, Overs)
        Assert.True(Checker.IsChecking())
        Checker.Resume()
        WaitOver(1)
        Assert.Single(Results)
        Assert.False(Checker.IsChecking())
    End Sub

    <Fact> Public Sub CancelGivesOverOnly()
        Dim Checker = NewChecker()
        Checker.Start()
        ' Cancel ends the check at once, yet Over is still raised once afterwards.
        Checker.Cancel()
        Assert.False(Checker.IsChecking())
        WaitOver(1)
        ' Cancelled after the answer came, while its events wait in the paused queue.
        Checker.Pause()
        Checker.Start()
        WaitOver(2, 500)
        ' Cancelling while the events wait in the paused queue means that Resume delivers only
        ' Over, never Completed.
        Checker.Cancel()
        Checker.Resume()
        WaitOver(2)
        Assert.Equal(2, Overs)
        Assert.Empty(Results)
    End Sub
End Class
