<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SoundPreview
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Bar1 = New DalnoZo.LegacyBar()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.Bar3 = New DalnoZo.LegacyBar()
        Me.Bar2 = New DalnoZo.LegacyBar()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 15
        '
        'Bar1
        '
        Me.Bar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Bar1.Disabled = False
        Me.Bar1.Location = New System.Drawing.Point(3, 3)
        Me.Bar1.Name = "Bar1"
        Me.Bar1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.Bar1.Peak = 0.0!
        Me.Bar1.PeakVisible = False
        Me.Bar1.Size = New System.Drawing.Size(369, 23)
        Me.Bar1.TabIndex = 9
        Me.Bar1.Value = 0.0!
        Me.Bar1.ValueRed = False
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.Controls.Add(Me.Button1)
        Me.FlowLayoutPanel1.Controls.Add(Me.CheckBox1)
        Me.FlowLayoutPanel1.Controls.Add(Me.CheckBox2)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 32)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(335, 36)
        Me.FlowLayoutPanel1.TabIndex = 8
        '
        'Button1
        '
        Me.Button1.Enabled = False
        Me.Button1.Location = New System.Drawing.Point(3, 3)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Play"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(84, 3)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(75, 23)
        Me.CheckBox1.TabIndex = 3
        Me.CheckBox1.Text = "Auto-play"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(165, 3)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(57, 23)
        Me.CheckBox2.TabIndex = 4
        Me.CheckBox2.Text = "Loop"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'Bar3
        '
        Me.Bar3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Bar3.Disabled = False
        Me.Bar3.Location = New System.Drawing.Point(344, 32)
        Me.Bar3.Name = "Bar3"
        Me.Bar3.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.Bar3.Peak = 0.0!
        Me.Bar3.PeakVisible = True
        Me.Bar3.Size = New System.Drawing.Size(11, 36)
        Me.Bar3.TabIndex = 11
        Me.Bar3.Value = 0.0!
        Me.Bar3.ValueRed = True
        '
        'Bar2
        '
        Me.Bar2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Bar2.Disabled = False
        Me.Bar2.Location = New System.Drawing.Point(361, 32)
        Me.Bar2.Name = "Bar2"
        Me.Bar2.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.Bar2.Peak = 0.0!
        Me.Bar2.PeakVisible = True
        Me.Bar2.Size = New System.Drawing.Size(11, 36)
        Me.Bar2.TabIndex = 10
        Me.Bar2.Value = 0.0!
        Me.Bar2.ValueRed = True
        '
        'Timer2
        '
        Me.Timer2.Interval = 15
        '
        'SoundPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Bar1)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.Bar3)
        Me.Controls.Add(Me.Bar2)
        Me.Name = "SoundPreview"
        Me.Size = New System.Drawing.Size(375, 71)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Bar1 As DalnoZo.LegacyBar
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Bar3 As DalnoZo.LegacyBar
    Friend WithEvents Bar2 As DalnoZo.LegacyBar
    Friend WithEvents Timer2 As System.Windows.Forms.Timer

End Class
