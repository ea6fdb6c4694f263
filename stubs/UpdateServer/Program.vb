''' <summary>
''' Starts the update server stand-in: UpdateServer Port LatestVersion [Name=Value ...], where Name is
''' Edition, Flags, DownloadsURL, DownloadSize, DownloadURL, Title or ChangelogURL. Runs until Enter.
''' </summary>
Module Program
    Function Main(ByVal Args As String()) As Integer
        If Args.Length < 2 Then
            Console.Error.WriteLine("Usage: UpdateServer Port LatestVersion [Edition|Flags|DownloadsURL|DownloadSize|DownloadURL|Title|ChangelogURL=Value ...]")
            Return 1
        End If
        Dim Server As New UpdateServer(Version.Parse(Args(1)))
        For Each Arg In Args.Skip(2)
            Dim Pair = Arg.Split({"="c}, 2)
            Select Case Pair(0).ToLowerInvariant()
                Case "edition" : Server.Edition = Pair(1)
                Case "flags" : Server.Flags = CInt(Pair(1))
                Case "downloadsurl" : Server.DownloadsURL = Pair(1)
                Case "downloadsize" : Server.DownloadSize = CInt(Pair(1))
                Case "downloadurl" : Server.DownloadURL = Pair(1)
                Case "title" : Server.Title = Pair(1)
                Case "changelogurl" : Server.ChangelogURL = Pair(1)
                Case Else : Console.Error.WriteLine("Unknown field: " & Pair(0)) : Return 1
            End Select
        Next
        Server.Start(CInt(Args(0)))
        Console.WriteLine("Listening on http://127.0.0.1:" & Args(0) & "/ (latest " & Args(1) & "); Enter stops.")
        Console.ReadLine()
        Server.Stop()
        Return 0
    End Function
End Module
