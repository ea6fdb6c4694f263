' Holds a camera's world matrix, the view and projection matrices built from it, and a frustum
' refreshed from them. Subclasses fill View and Projection in Process and then call the base
' Process, which rebuilds the frustum. The mouse hooks do nothing until a subclass overrides them.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class Camera

        ' object fields
        Protected Pure3DControl As Pure3DControl
        Public Matrix, View, Projection As Matrix
        Public Frustum As New Frustum
        Public ViewPoint As ViewPoint

        ' object events
        Public Overridable Sub OnMouseWheel(ByVal Delta As Integer)
        End Sub

        Public Overridable Sub OnMouseDrag(ByVal Delta As Drawing.Point, ByVal Button As Windows.Forms.MouseButtons)
        End Sub

        ' object subs
        Public Overridable Sub Process(ByVal Width As Integer, ByVal Height As Integer)
            Frustum.SetModelViewProj(View * Projection)
        End Sub

        ' object constructors
        Public Sub New(ByVal Pure3DControl As Pure3DControl, ByVal ViewPoint As ViewPoint)
            MyBase.New()
            Me.Pure3DControl = Pure3DControl
            Me.ViewPoint = ViewPoint
        End Sub

        Public Function GetDepth(ByVal Position As Microsoft.DirectX.Vector3) As Single
            ' The third row of the view point's camera matrix is its local z axis, and depth is
            ' the position projected onto it. No camera offset is subtracted, but that offset
            ' shifts every depth equally, so comparing two depths gives the same answer.
            Dim CameraPosition As New Microsoft.DirectX.Vector3(ViewPoint.Camera.Matrix.M31, ViewPoint.Camera.Matrix.M32, ViewPoint.Camera.Matrix.M33)
            Return Microsoft.DirectX.Vector3.Dot(Position, CameraPosition)
        End Function
    End Class
End Class
End Namespace
