''' <summary>
''' A reference-counted owner of a value. The creator holds the first reference; a holder that keeps
''' the value takes its own with AddReference, and every holder calls Release once. The value is
''' disposed when the last reference is released.
''' </summary>
Public Class Releasable(Of T)
#Region "Variablen"
    Public ReadOnly Value As T
    Private References As Integer = 1
#End Region
#Region "Constructor"
    Public Sub New(ByVal Value As T)
        Me.Value = Value
    End Sub
#End Region
#Region "Methodes"
    Public Function AddReference() As Releasable(Of T)
        Threading.Interlocked.Increment(References)
        Return Me
    End Function

    Public Sub Release()
        If Threading.Interlocked.Decrement(References) = 0 AndAlso TypeOf Value Is IDisposable Then DirectCast(Value, IDisposable).Dispose()
    End Sub
#End Region
End Class
