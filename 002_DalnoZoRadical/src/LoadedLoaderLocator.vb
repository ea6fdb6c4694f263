' Specialises a locator so that, besides name and position, it keeps the chunk's raw data read as
' one string.
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX
Imports System.IO

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedLoaderLocator
        Inherits LoadedLocator

        'Object fields
        Public DynaLoadData As String

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal LocatorChunk As P3D.HitAndRunLocatorChunk)
            MyBase.New(LoadedFile, Parent, LocatorChunk)
            Dim DynaLoadDataStream As MemoryStream = New MemoryStream(LocatorChunk.Data)
            Dim DynaLoadDataReader As BinaryReader = New BinaryReader(DynaLoadDataStream)
            ' The read length passed is the full length of the chunk data.
            DynaLoadData = DynaLoadDataReader.ReadAlignedString(DynaLoadDataStream.Length)
            DynaLoadDataStream.Close()
            DynaLoadDataStream.Dispose()
        End Sub

    End Class
End Class
End Namespace
