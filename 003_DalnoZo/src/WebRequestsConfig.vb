''' <summary>
''' Settings for WebRequests.
''' </summary>
Public NotInheritable Class WebRequestsConfig
    ''' <summary>
    ''' When True, Request.Perform does the whole request on the calling thread and raises its
    ''' events there.
    ''' </summary>
    Public Shared NoAsync As Boolean = False
End Class
