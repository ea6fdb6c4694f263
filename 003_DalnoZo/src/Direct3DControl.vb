''' <summary>
''' A UserControl that owns a Direct3D device drawing into it. The device is created with the window
''' handle, reset when the control is resized and released when the control is disposed; subclasses
''' set their device resources and states up in OnDeviceReset and free them in OnDeviceLost.
''' </summary>
Public Class Direct3DControl
    Inherits UserControl

#Region "Variablen"
    Public D3DDevice As Direct3D.Device
    Private PresentParameters As New Direct3D.PresentParameters With {.Windowed = True, .SwapEffect = Direct3D.SwapEffect.Discard, .EnableAutoDepthStencil = True, .AutoDepthStencilFormat = Direct3D.DepthFormat.D16}
#End Region
#Region "Device"
    ''' <summary>
    ''' Called with True once after the device is created, and with False after each reset, which
    ''' returns the render states to their defaults.
    ''' </summary>
    Protected Overridable Sub OnDeviceReset(ByVal Initialise As Boolean)
    End Sub

    ''' <summary>
    ''' Called with False before each reset, and with True before the device is disposed.
    ''' </summary>
    Protected Overridable Sub OnDeviceLost(ByVal Uninitialise As Boolean)
    End Sub

    ''' <summary>
    ''' True when a frame can be drawn: the device exists and the control has an area.
    ''' </summary>
    Public Function Process() As Boolean
        Return D3DDevice IsNot Nothing AndAlso ClientSize.Width > 0 AndAlso ClientSize.Height > 0
    End Function

    Public Sub Present()
        D3DDevice.Present()
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        If D3DDevice Is Nothing Then
            D3DDevice = New Direct3D.Device(0, Direct3D.DeviceType.Hardware, Me, Direct3D.CreateFlags.SoftwareVertexProcessing, PresentParameters)
            OnDeviceReset(True)
        End If
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' The back buffer takes the new client size on reset.
        If Process() Then
            OnDeviceLost(False)
            D3DDevice.Reset(PresentParameters)
            OnDeviceReset(False)
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso D3DDevice IsNot Nothing Then
            OnDeviceLost(True)
            D3DDevice.Dispose()
            D3DDevice = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region
End Class
