' Abstract base for everything that can be drawn and found by name in a file's drawable list.
' Subclasses supply Render, which takes the parent matrix, and GetCentre, which is used for depth
' sorting.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public MustInherit Class LoadedDrawable
        Inherits LoadedNamedChunk
        Implements IRenderable

        Public MustOverride Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean) Implements IRenderable.Render

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal Name As String)
            MyBase.New(LoadedFile, Parent, Name)
            Me.Name = Name
        End Sub

        Public MustOverride Function GetCentre() As Vector3 Implements IRenderable.GetCentre

    End Class
End Class
End Namespace
