''' <summary>
''' A counted lock that keeps handlers from acting while a form is still being set up: it is locked
''' until Unlock has been called as many times as the count it was created with.
''' </summary>
Public Class UpdateLock
#Region "Variablen"
    Private Count As Integer
#End Region
#Region "Constructor"
    ''' <param name="Count">How many Unlock calls it takes to unlock.</param>
    Public Sub New(ByVal Count As Integer)
        Me.Count = Count
    End Sub
#End Region
#Region "Methodes"
    Public Sub Unlock()
        If Count > 0 Then Count -= 1
    End Sub

    Public Function IsLocked() As Boolean
        Return Count > 0
    End Function
#End Region
End Class
