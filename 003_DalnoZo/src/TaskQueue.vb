''' <summary>
''' Runs queued actions, in order, on the thread of an owner control (its UI thread). While paused,
''' actions wait in the queue.
''' </summary>
Public Class TaskQueue
#Region "Variablen"
    Private ReadOnly Owner As Control
    Private ReadOnly Tasks As New Queue(Of Action)
    Private Paused As Boolean = False
#End Region
#Region "Constructor"
    ''' <param name="Owner">A control with a handle, e.g. WebRequests.GetMessageForm().</param>
    Public Sub New(ByVal Owner As Control)
        Me.Owner = Owner
    End Sub
#End Region
#Region "Methodes"
    ''' <summary>
    ''' Queues an action; it runs on the owner's thread unless the queue is paused. Any thread may
    ''' call this.
    ''' </summary>
    Public Sub Enqueue(ByVal Task As Action)
        SyncLock Tasks
            Tasks.Enqueue(Task)
            If Paused Then Return
        End SyncLock
        Owner.BeginInvoke(New MethodInvoker(AddressOf Process))
    End Sub

    ''' <summary>
    ''' Holds queued actions back until Resume.
    ''' </summary>
    Public Sub Pause()
        SyncLock Tasks
            Paused = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Lets queued actions run again.
    ''' </summary>
    ''' <param name="Process">True to run the waiting actions now, on this thread (the owner's);
    ''' False to leave them to the owner's message loop.</param>
    Public Sub [Resume](Optional ByVal Process As Boolean = True)
        SyncLock Tasks
            Paused = False
        End SyncLock
        If Process Then Me.Process() Else Owner.BeginInvoke(New MethodInvoker(AddressOf Me.Process))
    End Sub

    ''' <summary>
    ''' Runs the queued actions until the queue is empty or paused.
    ''' </summary>
    Private Sub Process()
        Do
            Dim Task As Action
            SyncLock Tasks
                If Paused OrElse Tasks.Count = 0 Then Return
                Task = Tasks.Dequeue()
            End SyncLock
            Task()
        Loop
    End Sub
#End Region
End Class
