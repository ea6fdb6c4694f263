' A named point read from a locator chunk; only the name and position are kept, and subclasses add
' type-specific data.
Imports Microsoft.DirectX

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedLocator
        Inherits LoadedNamedChunk

        Public Position As Vector3

        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal LocatorChunk As P3D.HitAndRunLocatorChunk)
            MyBase.New(LoadedFile, Parent, LocatorChunk.Name)
            Position = LocatorChunk.Position
        End Sub

    End Class
End Class
End Namespace
