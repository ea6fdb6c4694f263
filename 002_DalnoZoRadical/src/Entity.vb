' Places a renderable in a world. An entity holds its own transform, a visibility flag, two
' ordering keys and the file it came from. It forwards drawing and centre queries to the wrapped
' renderable after applying its transform, and exposes its ordering both through CompareTo and
' through the two order interfaces that RenderableComparer reads.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class Entity
        Implements IRenderable
        Implements IComparable(Of Entity)
        Implements IRenderOrdered
        Implements IHardCodedRenderOrdered

        ' object fields
        Protected Pure3DControl As Pure3DControl
        Public Matrix As Matrix
        Public RenderOrder As UInteger
        Public HardCodedRenderOrder As UInteger
        Public Visible As Boolean
        Public LoadedFile As LoadedFile
        Public Renderable As IRenderable

        ' object constructors
        Public Sub New(ByVal Pure3DControl As Pure3DControl, ByVal Matrix As Matrix, ByVal RenderOrder As UInteger, ByVal HardCodedRenderOrder As UInteger, ByVal Renderable As IRenderable, ByVal Visible As Boolean, ByVal LoadedFile As LoadedFile)
            Me.Pure3DControl = Pure3DControl
            Me.Matrix = Matrix
            Me.RenderOrder = RenderOrder
            Me.HardCodedRenderOrder = HardCodedRenderOrder
            Me.Renderable = Renderable
            Me.Visible = Visible
            Me.LoadedFile = LoadedFile
        End Sub

        ' object subs
        Public Sub Render(ByVal Matrix As Matrix, ByVal ViewPoint As ViewPoint, ByVal ZBufferWriteEnable As Boolean) Implements IRenderable.Render
            ' The entity matrix comes first in the product, so with row vectors the renderable is
            ' placed by the entity and then by the parent matrix. World passes identity, which
            ' makes Me.Matrix the whole world transform.
            Renderable.Render(Me.Matrix * Matrix, ViewPoint, ZBufferWriteEnable)
        End Sub

        Public Function GetCentre() As Vector3 Implements IRenderable.GetCentre
            ' The wrapped renderable's centre is in its own space, so the entity matrix moves it
            ' to a position that depth sorting can compare.
            Return Vector3.TransformCoordinate(Renderable.GetCentre, Matrix)
        End Function

        ' object functions
        Public Function CompareTo(ByVal other As Entity) As Integer Implements System.IComparable(Of Entity).CompareTo
            Dim Result As Integer
            ' RenderOrder decides first and HardCodedRenderOrder only breaks ties. Orders (1, 9)
            ' sort before (2, 0), while (3, 4) sorts before (3, 5).
            Result = RenderOrder.CompareTo(other.RenderOrder)
            If Result <> 0 Then Return Result
            Result = HardCodedRenderOrder.CompareTo(other.HardCodedRenderOrder)
            If Result <> 0 Then Return Result
            Return 0
        End Function

        Public Function GetRenderOrder() As UInteger Implements IRenderOrdered.GetRenderOrder
            Return RenderOrder
        End Function

        Public Function GetHardCodedRenderOrder() As UInteger Implements IHardCodedRenderOrdered.GetHardCodedRenderOrder
            Return HardCodedRenderOrder
        End Function

    End Class
End Class
End Namespace
