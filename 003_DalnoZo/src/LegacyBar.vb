''' <summary>
''' Draws a level meter: a bar filled from the left, or from the bottom when vertical, by the
''' fraction in Value, plus an optional one-pixel peak marker at the fraction in Peak. Value and
''' Peak setters repaint only the area that changed. Disabled suppresses drawing and shows a silver
''' background instead of black. Resizing repaints everything because both rectangles scale with the
''' control size.
''' </summary>
Public Class LegacyBar
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub
#Region "Variablen"
    Private _Value As Single = 0.0F
    Private _Peak As Single = 0.0F
    Private _Orientation As System.Windows.Forms.Orientation = Windows.Forms.Orientation.Horizontal
    Private _PeakVisible As Boolean = False
    Private _ValueRed As Boolean = False
    Private _Disabled As Boolean = False
#End Region
#Region "Addbroperties"
    Public Property Disabled As Boolean
        Get
            Return _Disabled
        End Get
        Set(ByVal val As Boolean)
            _Disabled = val
            Me.Invalidate()
        End Set
    End Property
    Public Property Value As Single
        Get
            Return _Value
        End Get
        Set(ByVal val As Single)
            If Not Disabled Then
                ' Old area XOR new area leaves only the strip that changed, e.g. width 200 with
                ' Value going 0.5 to 0.6 repaints x 100 to 120 rather than the whole bar.
                Dim Re As New Region(ValueRectangle)
                _Value = val
                Re.Xor(ValueRectangle)
                Me.Invalidate(Re)
            Else
                ' While disabled nothing is drawn, so the value is only stored for later.
                _Value = val
            End If
        End Set
    End Property
    Public Property Peak As Single
        Get
            Return _Peak
        End Get
        Set(ByVal val As Single)
            If PeakVisible AndAlso Not Disabled Then
                ' Both the old and the new one-pixel marker lines repaint, erasing the old one and
                ' drawing the new one.
                Dim Re As New Region(PeakRectangle)
                _Peak = val
                Re.Xor(PeakRectangle)
                Me.Invalidate(Re)
            Else
                _Peak = val
            End If
        End Set
    End Property
    Public Property Orientation As System.Windows.Forms.Orientation
        Get
            Return _Orientation
        End Get
        Set(ByVal val As System.Windows.Forms.Orientation)
            _Orientation = val
            If Not Disabled Then Me.Invalidate()
        End Set
    End Property
    Public Property PeakVisible As Boolean
        Get
            Return _PeakVisible
        End Get
        Set(ByVal val As Boolean)
            _PeakVisible = val
            Me.Invalidate(PeakRectangle)
        End Set
    End Property
    Public Property ValueRed As Boolean
        Get
            Return _ValueRed
        End Get
        Set(ByVal val As Boolean)
            _ValueRed = val
            Me.Invalidate(ValueRectangle)
        End Set
    End Property
    Public ReadOnly Property ValueRectangle As Rectangle
        Get
            If _Orientation = Windows.Forms.Orientation.Horizontal Then
                ' Value scales the width: 0 gives an empty bar and 1 fills the control.
                Return New Rectangle(0, 0, Value * Me.Width, Me.Height)
            Else
                ' Vertical bars grow upward, so the top edge moves down as Value shrinks.
                Return New Rectangle(0, Me.Height - Value * Me.Height, Me.Width, Value * Me.Height)
            End If
        End Get
    End Property
    Public ReadOnly Property PeakRectangle As Rectangle
        Get
            If _Orientation = Windows.Forms.Orientation.Horizontal Then
                Return New Rectangle(Peak * Me.Width, 0, 1, Me.Height)
            Else
                ' Measured from the bottom like the vertical value bar, one pixel high.
                Return New Rectangle(0, Me.Height - (Me.Height * Peak), Me.Width, 1)
            End If
        End Get
    End Property
#End Region
#Region "Methods"
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Not Disabled Then
            ' Red replaces lime when ValueRed is set, e.g. to flag an overload.
            e.Graphics.FillRectangle(If(ValueRed, Brushes.Red, Brushes.Lime), ValueRectangle)
            If PeakVisible Then e.Graphics.FillRectangle(Brushes.White, PeakRectangle)
        End If
    End Sub
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' The background alone shows the disabled state, since OnPaint draws nothing then.
        If Disabled Then pevent.Graphics.Clear(Color.Silver) Else pevent.Graphics.Clear(Color.Black)
    End Sub
#End Region
#Region "Events"
    Private Sub Bar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.Invalidate()
    End Sub

    Private Sub Bar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
#End Region
End Class
