' Orders renderables for drawing: render order ascending, then sort order descending, then depth
' descending so farther centres come first, then hard-coded render order ascending. Each step
' applies only when both items implement the relevant interface, or, for depth, when a view point
' is set. Equal results fall through to the next step.
Imports System.Collections.Generic
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class RenderableComparer
        Implements IComparer(Of IRenderable)
        Implements IComparer(Of Entity)

        ' object fields
        Public ViewPoint As ViewPoint

        ' object constructors
        Public Sub New(ByVal ViewPoint As ViewPoint)
            MyBase.New()
            Me.ViewPoint = ViewPoint
        End Sub

        ' object functions
        Public Function Compare(ByVal x As IRenderable, ByVal y As IRenderable) As Integer Implements System.Collections.Generic.IComparer(Of IRenderable).Compare

            ' render order
            Dim Result As Integer

            If GetType(IRenderOrdered).IsAssignableFrom(x.GetType) AndAlso GetType(IRenderOrdered).IsAssignableFrom(y.GetType) Then
                Result = CType(x, IRenderOrdered).GetRenderOrder.CompareTo(CType(y, IRenderOrdered).GetRenderOrder)
                If Result <> 0 Then Return Result
            End If

            ' sort order
            If GetType(ISortOrdered).IsAssignableFrom(x.GetType) AndAlso GetType(ISortOrdered).IsAssignableFrom(y.GetType) Then
                ' y is compared with x, so a sort order of 2 comes before 1.
                Result = CType(y, ISortOrdered).GetSortOrder.CompareTo(CType(x, ISortOrdered).GetSortOrder)
                If Result <> 0 Then Return Result
            End If

            ' depth to camera
            If ViewPoint IsNot Nothing Then
                ' Reversed in the same way: a centre at depth 30 is drawn before one at depth 10.
                Result = ViewPoint.Camera.GetDepth(y.GetCentre).CompareTo(ViewPoint.Camera.GetDepth(x.GetCentre))
                If Result <> 0 Then Return Result
            End If

            ' hard coded render order
            If GetType(IHardCodedRenderOrdered).IsAssignableFrom(x.GetType) AndAlso GetType(IHardCodedRenderOrdered).IsAssignableFrom(y.GetType) Then
                Result = CType(x, IHardCodedRenderOrdered).GetHardCodedRenderOrder.CompareTo(CType(y, IHardCodedRenderOrdered).GetHardCodedRenderOrder)
                If Result <> 0 Then Return Result
            End If

            Return 0

        End Function

        Public Function Compare1(ByVal x As Entity, ByVal y As Entity) As Integer Implements System.Collections.Generic.IComparer(Of Entity).Compare
            ' Entities implement render order and hard-coded render order but not sort order, so
            ' that step is skipped for them.
            Return Compare(x, y)
        End Function

    End Class
End Class
End Namespace
