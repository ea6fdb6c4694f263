''' <summary>
''' How this build of the launcher is configured.
''' </summary>
Public Module LauncherConfig
    ''' <summary>
    ''' Whether this is the multiplayer build.
    ''' </summary>
    Public Multiplayer As Boolean = False
    ''' <summary>
    ''' The public testing version this build is, or Nothing for a release.
    ''' </summary>
    Public PublicTesting As String = Nothing
End Module
