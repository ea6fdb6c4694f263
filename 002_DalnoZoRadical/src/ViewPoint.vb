' A rectangle of the control, given as fractions of its size, drawn with one camera and one world;
' both must be set before the first render.
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class ViewPoint

        ' object fields
        Private Pure3DControl As Pure3DControl
        Public Camera As Camera = Nothing
        Public World As World = Nothing
        Public X, Y, Width, Height As Single

        ' object subs
        Public Sub Render(ByVal Width As Integer, ByVal Height As Integer)
            Dim Viewport As New Viewport
            ' Example: X 0.5 and Width 0.5 on an 800-pixel-wide control give a viewport starting
            ' at pixel 400 and 400 pixels wide.
            Viewport.X = CInt(X * Width)
            Viewport.Y = CInt(Y * Height)
            Viewport.Width = CInt(Me.Width * Width)
            Viewport.Height = CInt(Me.Height * Height)
            Viewport.MinZ = 0
            Viewport.MaxZ = 1
            Pure3DControl.D3DDevice.Viewport = Viewport
            ' Process must come first, because it builds the projection and view read right after
            ' and refreshes the frustum used for culling.
            Camera.Process(Width, Height)
            Pure3DControl.D3DDevice.Transform.Projection = Camera.Projection
            Pure3DControl.D3DDevice.Transform.View = Camera.View
            World.Render(Me)
        End Sub

        ' constructors
        Public Sub New(ByVal Pure3DControl As Pure3DControl, ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single, ByVal World As World)
            MyBase.New()
            Me.Pure3DControl = Pure3DControl
            Me.X = X
            Me.Y = Y
            Me.Width = Width
            Me.Height = Height
            Me.World = World
        End Sub

    End Class
End Class
End Namespace
