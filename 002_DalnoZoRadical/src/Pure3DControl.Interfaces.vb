' The contracts the sorter and renderers rely on: drawing with a parent matrix, a centre for depth
' sorting, and three optional ordering keys that RenderableComparer checks in turn.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl

    Public Interface IRenderable
        Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean)
        Function GetCentre() As Vector3
    End Interface

    Public Interface IRenderOrdered
        Function GetRenderOrder() As UInteger
    End Interface

    Public Interface IHardCodedRenderOrdered
        Function GetHardCodedRenderOrder() As UInteger
    End Interface

    Public Interface ISortOrdered
        Function GetSortOrder() As Single
    End Interface

End Class
End Namespace
