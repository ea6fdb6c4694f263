' A camera with a perspective projection built from a field of view and near and far planes.
Imports Microsoft.DirectX

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class PerspectiveCamera
        Inherits Camera

        Public FOV, Near, Far As Single

        Public Overrides Sub Process(ByVal Width As Integer, ByVal Height As Integer)
            View = Matrix.Invert(Matrix)
            ' The aspect ratio is the viewport's pixel ratio: an 800 by 600 control with a view
            ' point 0.5 wide and 1 high gives 400 / 600, about 0.67.
            Projection = Matrix.PerspectiveFovLH(FOV, CSng(ViewPoint.Width * Width / (ViewPoint.Height * Height)), Near, Far)
            MyBase.Process(Width, Height)
        End Sub

        Public Sub New(ByVal Pure3DControl As Pure3DControl, ByVal ViewPoint As ViewPoint, ByVal FOV As Single, ByVal Near As Single, ByVal [Far] As Single)
            MyBase.New(Pure3DControl, ViewPoint)
            Me.FOV = FOV
            Me.Near = Near
            Me.Far = [Far]
        End Sub

    End Class
End Class
End Namespace
