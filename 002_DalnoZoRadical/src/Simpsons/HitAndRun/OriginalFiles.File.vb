' Holds one file entry, nested in OriginalFiles, with a path, a CRC value, a full-install-only
' flag and a size, all set by the constructor and left as public fields.
Namespace DalnoZo.Radical.Simpsons.HitAndRun
    Partial Public Class OriginalFiles
        Public Class File
            Public Path As String
            Public CRC As UInteger
            Public FullInstallOnly As Boolean
            Public FileSize As Long

            ''' <summary>
            ''' Returns just the path, so the object shows as its path when converted to text.
            ''' </summary>
            Public Overrides Function ToString() As String
                Return Path
            End Function

            Public Sub New(ByVal Path As String, ByVal CRC As UInteger, ByVal FullInstallOnly As Boolean, ByVal FileSize As Long)
                Me.Path = Path
                Me.CRC = CRC
                Me.FullInstallOnly = FullInstallOnly
                Me.FileSize = FileSize
            End Sub
        End Class
    End Class
End Namespace
