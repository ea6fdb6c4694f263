' A world object that wraps a single mesh read from the chunk's mesh child; drawing, centre and
' disposal all pass to that mesh.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedStaticWorldMesh
        Inherits LoadedWorld
        Implements IDisposable

        ' object fields
        Public Mesh As LoadedMesh

        Public Overrides Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean)
            ' The caller's matrix is passed on unchanged, and the mesh does its frustum culling
            ' with it.
            Mesh.Render(Matrix, ViewPoint, ZBufferWriteEnable)
        End Sub

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal StaticWorldMeshChunk As P3D.WorldChunk)
            MyBase.New(LoadedFile, Parent, StaticWorldMeshChunk)
            ' The mesh is built with this object as parent and is not put in LoadedDrawables.
            Mesh = New LoadedMesh(LoadedFile, Me, StaticWorldMeshChunk.GetChildOfType(Of P3D.MeshChunk)(P3D.Chunk.Identifier.Mesh, Nothing))
        End Sub

#Region "IDisposable Support"

        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Releases the mesh's vertex buffers; UnloadChunks reaches this because the
                    ' class implements IDisposable.
                    Mesh.Dispose()
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#End Region

        Public Overrides Function GetCentre() As Microsoft.DirectX.Vector3
            ' Mesh-space bounding-sphere centre, not transformed.
            Return Mesh.GetCentre
        End Function

    End Class
End Class
End Namespace
