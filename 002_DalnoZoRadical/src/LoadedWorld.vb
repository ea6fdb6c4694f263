' Abstract base for the objects in a file's LoadedWorld list. It names the object after its world
' chunk and copies the chunk's render order, leaving Render and GetCentre to subclasses.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public MustInherit Class LoadedWorld
        Inherits LoadedNamedChunk
        Implements IRenderable

        Public RenderOrder As UInteger

        Public MustOverride Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean) Implements IRenderable.Render

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal WorldChunk As P3D.WorldChunk)
            MyBase.New(LoadedFile, Parent, WorldChunk.Name)
            RenderOrder = WorldChunk.RenderOrder
        End Sub

        Public MustOverride Function GetCentre() As Vector3 Implements IRenderable.GetCentre

    End Class
End Class
End Namespace
