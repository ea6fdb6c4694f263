' Holds a shared path-to-file lookup that AddFile fills and GetFile reads.
Namespace DalnoZo.Radical.Simpsons.HitAndRun
    Partial Public Class OriginalFiles

        Public Shared Files As Dictionary(Of String, File)

        Public Shared Function GetFile(ByVal Path As String) As File
            Try
                ' Slashes become backslashes; any lookup failure, including a missing path,
                ' returns Nothing.
                Return Files(Path.Replace("/", "\"))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Private Shared Sub AddFile(ByVal Path As String, ByVal Hash As UInteger, ByVal FullInstallOnly As Boolean, ByVal FileSize As Long)
            ' Duplicate paths throw.
            Files.Add(Path, New File(Path, Hash, FullInstallOnly, FileSize))
        End Sub


    End Class
End Namespace
