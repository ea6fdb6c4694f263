' The content of a view point: sky drawables and a list of entities. Render draws the sky first,
' then every visible entity in list order with an identity parent matrix and depth writes on.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class World

        ' object fields
        Protected Pure3DControl As Pure3DControl
        Public SkyDrawables As New List(Of LoadedDrawable)
        Public SkyVisible As Boolean
        Public Entities As New List(Of Entity)

        ' object subs
        Public Overridable Sub Render(ByVal ViewPoint As ViewPoint)
            If SkyVisible AndAlso SkyDrawables IsNot Nothing Then
                For Each Drawable As LoadedDrawable In SkyDrawables
                    ' Translating by the camera's position, the matrix's fourth row, keeps the sky
                    ' centred on the camera. Depth writes are off so that later geometry draws
                    ' over it.
                    Drawable.Render(Matrix.Translation(New Vector3(ViewPoint.Camera.Matrix.M41, ViewPoint.Camera.Matrix.M42, ViewPoint.Camera.Matrix.M43)), ViewPoint, False)
                Next
            End If
            For Each Entity As Entity In Entities
                If Entity.Visible Then
                    Entity.Render(Matrix.Identity, ViewPoint, True)
                End If
            Next
        End Sub

        ' object constructors
        Public Sub New(ByVal Pure3DControl As Pure3DControl, ByVal SkyVisible As Boolean)
            MyBase.New()
            Me.Pure3DControl = Pure3DControl
            Me.SkyVisible = SkyVisible
        End Sub

    End Class
End Class
End Namespace
