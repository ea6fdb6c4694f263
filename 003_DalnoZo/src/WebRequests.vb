Imports System.IO
Imports System.Net
Imports System.Threading

''' <summary>
''' HTTP requests done in the background, with their events handed to the caller's thread.
''' </summary>
Public NotInheritable Class WebRequests
    Private Shared MessageForm As Form = Nothing

    ''' <summary>
    ''' A hidden form, created with its handle on the first call (on the UI thread), that a
    ''' TaskQueue uses to run work on that thread.
    ''' </summary>
    Public Shared Function GetMessageForm() As Form
        If MessageForm Is Nothing Then
            MessageForm = New Form()
            MessageForm.CreateControl()
            Dim Handle As IntPtr = MessageForm.Handle
        End If
        Return MessageForm
    End Function

    ''' <summary>
    ''' An HTTP GET whose response body is copied to Output.
    ''' </summary>
    Public Class Request
        Private ReadOnly URL As String, UserAgent As String, Output As Stream
        Private HttpRequest As HttpWebRequest = Nothing
        Private Cancelled As Boolean = False
        Private Code As HttpStatusCode = 0

        ''' <summary>
        ''' When set, each event is handed to it as an action to run (e.g. TaskQueue.Enqueue);
        ''' else events are raised on the thread that does the request.
        ''' </summary>
        Public EventCallback As Action(Of Action) = Nothing

        ''' <summary>
        ''' Raised once when the request ends. Completed is True when a response was read (whatever
        ''' its status code: see GetCode), False when it failed (Exception) or was cancelled.
        ''' </summary>
        Public Event Over(ByVal Completed As Boolean, ByVal Exception As Exception)

        Public Sub New(ByVal URL As String, ByVal UserAgent As String, ByVal Output As Stream)
            Me.URL = URL
            Me.UserAgent = UserAgent
            Me.Output = Output
        End Sub

#Region "Methodes"
        ''' <summary>
        ''' Starts the request: on a background thread, or on this one with WebRequestsConfig.NoAsync.
        ''' </summary>
        Public Sub Perform()
            If WebRequestsConfig.NoAsync Then
                Run()
            Else
                Dim Thread As New Thread(AddressOf Run)
                Thread.IsBackground = True
                Thread.Start()
            End If
        End Sub

        ''' <summary>
        ''' Stops the request; Over is raised with Completed False.
        ''' </summary>
        Public Sub Cancel()
            Cancelled = True
            Dim Current = HttpRequest
            If Current IsNot Nothing Then Current.Abort()
        End Sub

        ''' <summary>
        ''' The status code of the response; 0 before one was read.
        ''' </summary>
        Public Function GetCode() As HttpStatusCode
            Return Code
        End Function

        Private Sub Run()
            Dim Completed As Boolean = False, Failure As Exception = Nothing
            Try
                HttpRequest = DirectCast(WebRequest.Create(URL), HttpWebRequest)
                HttpRequest.UserAgent = UserAgent
                If Cancelled Then Throw New WebException("The request was cancelled.", WebExceptionStatus.RequestCanceled)
                Dim Response As HttpWebResponse
                Try
                    Response = DirectCast(HttpRequest.GetResponse(), HttpWebResponse)
                Catch ex As WebException When ex.Status = WebExceptionStatus.ProtocolError AndAlso ex.Response IsNot Nothing
                    Response = DirectCast(ex.Response, HttpWebResponse)
                End Try
                Using Response
                    Code = Response.StatusCode
                    Response.GetResponseStream().CopyTo(Output)
                End Using
                Completed = Not Cancelled
            Catch ex As Exception
                If Not Cancelled Then Failure = ex
            End Try
            Dim Raise As Action = Sub() RaiseEvent Over(Completed AndAlso Not Cancelled, Failure)
            If EventCallback IsNot Nothing Then EventCallback(Raise) Else Raise()
        End Sub
#End Region
    End Class
End Class
