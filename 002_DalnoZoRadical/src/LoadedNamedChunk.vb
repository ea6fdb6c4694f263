' Adds a name to a loaded chunk and makes ToString build a backslash-separated path from the
' parents' ToString.
Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedNamedChunk
        Inherits LoadedChunk

        Public Name As String

        Public Overrides Function ToString() As String
            If Parent IsNot Nothing Then
                ' Example: a joint named hip under a skeleton named rig prints rig\hip.
                Return Parent.ToString + "\" + Name
            Else
                Return Name
            End If
        End Function

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal Name As String)
            MyBase.New(LoadedFile, Parent)
            Me.Name = Name
        End Sub

    End Class
End Class
End Namespace
