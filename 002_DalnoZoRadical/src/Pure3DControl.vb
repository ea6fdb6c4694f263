' Base of every loaded object. It records the owning file and the parent object, which is Nothing
' at top level, and ToString gives a backslash path of type names up the parent chain.
Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedChunk

        Public LoadedFile As LoadedFile
        Public Parent As LoadedChunk

        Public Overrides Function ToString() As String
            If Parent IsNot Nothing Then
                Return Parent.ToString + "\" + Me.GetType.Name
            Else
                Return Me.GetType.Name
            End If
        End Function

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk)
            Me.LoadedFile = LoadedFile
            Me.Parent = Parent
        End Sub

    End Class
End Class
End Namespace
