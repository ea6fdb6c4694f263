Imports System.IO
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    ''' <summary>
    ''' Owns a Direct3D texture decoded from the data of its image chunk.
    ''' </summary>
    Public Class LoadedTexture
        Inherits LoadedNamedChunk
        Implements IDisposable

        ' object fields
        Public Texture As Texture

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal TextureChunk As P3D.TextureChunk)
            MyBase.New(LoadedFile, Parent, TextureChunk.Name)
            ' Both the image child and the image data child are required. Each is found without a
            ' name filter.
            Dim ImageChunk As P3D.ImageChunk = TextureChunk.GetChildOfType(Of P3D.ImageChunk)(P3D.Chunk.Identifier.Image, Nothing)
            Dim ImageDataChunk As P3D.ImageDataChunk = ImageChunk.GetChildOfType(Of P3D.ImageDataChunk)(P3D.Chunk.Identifier.ImageData, Nothing)
            Using MemoryStream As New MemoryStream(ImageDataChunk.ImageData)
                ' Pool.Managed keeps a system-memory copy, so the texture survives a device reset.
                ' The Using block closes the stream once the texture is created.
                Me.Texture = New Texture(LoadedFile.Pure3DControl.D3DDevice, MemoryStream, Usage.None, Pool.Managed)
            End Using
        End Sub

#Region " IDisposable Support "
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    Texture.Dispose()
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Class
End Namespace
