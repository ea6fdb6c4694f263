' Stand-in for the device half of Managed DirectX 9 (Microsoft.DirectX.Direct3D), which cannot be
' had here. The device keeps the states it is given and records each draw call in DrawCalls; it
' never draws anything. Only the members the code calls; enum values are those of Direct3D 9.

Namespace Direct3D

    Public Enum DeviceType
        Hardware = 1
    End Enum

    <Flags()> Public Enum CreateFlags
        SoftwareVertexProcessing = &H20
    End Enum

    Public Enum SwapEffect
        Discard = 1
    End Enum

    Public Enum DepthFormat
        D16 = 80
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
    End Enum

    Public Enum PrimitiveType
        LineList = 2
        LineStrip = 3
        TriangleList = 4
        TriangleStrip = 5
        TriangleFan = 6
    End Enum

    Public Enum Cull
        None = 1
    End Enum

    Public Enum Compare
        GreaterEqual = 7
    End Enum

    Public Enum Blend
        Zero = 1
        One = 2
        SourceAlpha = 5
        InvSourceAlpha = 6
    End Enum

    Public Enum BlendOperation
        Add = 1
    End Enum

    Public Enum TextureFilter
        Linear = 2
    End Enum

    Public Enum TextureStageStates
        ColorOperation = 1
        ColorArgument1 = 2
        ColorArgument2 = 3
        AlphaOperation = 4
        AlphaArgument1 = 5
        AlphaArgument2 = 6
    End Enum

    Public Enum TextureArgument
        Diffuse = 0
        Current = 1
        TextureColor = 2
        TFactor = 3
    End Enum

    Public Enum TextureOperation
        Disable = 1
        SelectArg2 = 3
        Modulate = 4
    End Enum

    <Flags()> Public Enum VertexFormats
        None = 0
        Transformed = &H4
        Diffuse = &H40
        Texture1 = &H100
    End Enum

    <Flags()> Public Enum Usage
        None = 0
        [WriteOnly] = 8
    End Enum

    Public Enum Pool
        Managed = 1
    End Enum

    <Flags()> Public Enum LockFlags
        None = 0
    End Enum

    Public Enum DeclarationType
        Float2 = 1
        Float3 = 2
        Color = 4
        Unused = 17
    End Enum

    Public Enum DeclarationMethod
        [Default] = 0
    End Enum

    Public Enum DeclarationUsage
        Position = 0
        Normal = 3
        TextureCoordinate = 5
        Color = 10
    End Enum

    Public Class PresentParameters
        Public Windowed As Boolean
        Public SwapEffect As SwapEffect
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
    End Class

    Public Structure Viewport
        Public X, Y, Width, Height As Integer
        Public MinZ, MaxZ As Single
    End Structure

    Public Class RenderStates
        Public NormalizeNormals, Lighting, ZBufferEnable, ZBufferWriteEnable As Boolean
        Public AlphaTestEnable, AlphaBlendEnable As Boolean
        Public CullMode As Cull
        Public TextureFactor, ReferenceAlpha As Integer
        Public AlphaFunction As Compare
        Public SourceBlend, DestinationBlend As Blend
        Public BlendOperation As BlendOperation
    End Class

    Public Class SamplerStates
        Public MinFilter, MagFilter As TextureFilter
    End Class

    Public Class Transforms
        Public World, View, Projection As Matrix
    End Class

    ''' <summary>
    ''' One draw call as the stand-in device saw it.
    ''' </summary>
    Public Structure DrawCall
        Public PrimitiveType As PrimitiveType
        Public PrimitiveCount As Integer
    End Structure

    Public Class Device
        Implements IDisposable

        Public RenderState As New RenderStates
        Public Transform As New Transforms
        Public Viewport As Viewport
        Public VertexFormat As VertexFormats
        Public VertexDeclaration As VertexDeclaration
        ''' <summary>
        ''' Every DrawPrimitives and DrawUserPrimitives call, in order.
        ''' </summary>
        Public ReadOnly DrawCalls As New List(Of DrawCall)
        Private Samplers(15) As SamplerStates

        Public Sub New(ByVal Adapter As Integer, ByVal DeviceType As DeviceType, ByVal RenderWindow As Windows.Forms.Control, ByVal BehaviorFlags As CreateFlags, ByVal ParamArray PresentationParameters As PresentParameters())
            ' The adapter, device type, window and flags are ignored and Viewport stays all zero
            ' in this stub, whereas a real Direct3D 9 device sets the viewport to the whole back
            ' buffer when it is created or reset.
            Reset(PresentationParameters)
        End Sub

        Public ReadOnly Property SamplerState(ByVal Sampler As Integer) As SamplerStates
            Get
                Return Samplers(Sampler)
            End Get
        End Property

        ''' <summary>
        ''' Like the real device, a reset returns the render and sampler states to their defaults.
        ''' </summary>
        Public Sub Reset(ByVal ParamArray PresentationParameters As PresentParameters())
            ' A new RenderStates has every field False or zero, unlike a real Direct3D 9 device,
            ' which starts with lighting and depth writes on, counter-clockwise culling, and
            ' One/Zero blending with Add.
            RenderState = New RenderStates
            For i As Integer = 0 To Samplers.Length - 1
                Samplers(i) = New SamplerStates
            Next
        End Sub

        ''' <summary>
        ''' Clear, BeginScene, EndScene, Present, SetTexture, SetTextureStageState and
        ''' SetStreamSource have empty bodies in this stub, so nothing reaches the window, while the
        ''' real device acts on each call.
        ''' </summary>
        Public Sub Clear(ByVal Flags As ClearFlags, ByVal Color As Integer, ByVal ZDepth As Single, ByVal Stencil As Integer)
        End Sub

        Public Sub BeginScene()
        End Sub

        Public Sub EndScene()
        End Sub

        Public Sub Present()
        End Sub

        Public Sub SetTexture(ByVal Stage As Integer, ByVal Texture As BaseTexture)
        End Sub

        Public Sub SetTextureStageState(ByVal Stage As Integer, ByVal State As TextureStageStates, ByVal Value As Integer)
        End Sub

        Public Sub SetStreamSource(ByVal StreamNumber As Integer, ByVal StreamData As VertexBuffer, ByVal OffsetInBytes As Integer)
        End Sub

        Public Sub DrawPrimitives(ByVal PrimitiveType As PrimitiveType, ByVal StartVertex As Integer, ByVal PrimitiveCount As Integer)
            ' Only the primitive type and count are recorded here; StartVertex is ignored.
            DrawCalls.Add(New DrawCall With {.PrimitiveType = PrimitiveType, .PrimitiveCount = PrimitiveCount})
        End Sub

        Public Sub DrawUserPrimitives(ByVal PrimitiveType As PrimitiveType, ByVal PrimitiveCount As Integer, ByVal VertexStreamZeroData As Object)
            DrawCalls.Add(New DrawCall With {.PrimitiveType = PrimitiveType, .PrimitiveCount = PrimitiveCount})
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Structure VertexElement
        Public Stream, Offset As Short
        Public DeclarationType As DeclarationType
        Public DeclarationMethod As DeclarationMethod
        Public DeclarationUsage As DeclarationUsage
        Public UsageIndex As Byte

        Public Sub New(ByVal Stream As Short, ByVal Offset As Short, ByVal DeclarationType As DeclarationType, ByVal DeclarationMethod As DeclarationMethod, ByVal DeclarationUsage As DeclarationUsage, ByVal UsageIndex As Byte)
            Me.Stream = Stream
            Me.Offset = Offset
            Me.DeclarationType = DeclarationType
            Me.DeclarationMethod = DeclarationMethod
            Me.DeclarationUsage = DeclarationUsage
            Me.UsageIndex = UsageIndex
        End Sub

        Public Shared ReadOnly VertexDeclarationEnd As New VertexElement(255, 0, DeclarationType.Unused, DeclarationMethod.Default, DeclarationUsage.Position, 0)
    End Structure

    Public Class VertexDeclaration
        Implements IDisposable

        Public Sub New(ByVal Device As Device, ByVal Elements As VertexElement())
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class VertexBuffer
        Implements IDisposable

        Public Sub New(ByVal TypeVertexType As Type, ByVal NumVerts As Integer, ByVal Device As Device, ByVal Usage As Usage, ByVal VertexFormat As VertexFormats, ByVal Pool As Pool)
        End Sub

        ''' <summary>
        ''' The data is not stored in this stub, unlike a real vertex buffer, which holds it for
        ''' later draws.
        ''' </summary>
        Public Sub SetData(ByVal Data As Object, ByVal LockAtOffset As Integer, ByVal Flags As LockFlags)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class BaseTexture
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Texture
        Inherits BaseTexture

        ''' <summary>
        ''' The stream is never read in this stub, so any stream gives a texture, whereas Direct3D
        ''' loads the image from it.
        ''' </summary>
        Public Sub New(ByVal Device As Device, ByVal Data As IO.Stream, ByVal Usage As Usage, ByVal Pool As Pool)
        End Sub
    End Class

    Public Class CustomVertex
        Public Structure TransformedColored
            Public X, Y, Z, Rhw As Single
            Public Color As Integer
        End Structure

        Public Structure TransformedTextured
            Public X, Y, Z, Rhw As Single
            Public Tu, Tv As Single
        End Structure
    End Class

End Namespace
