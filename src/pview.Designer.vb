<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class pview
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextShot As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextData As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextTime0 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextTime1 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextStep As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextSignals As System.Windows.Forms.TextBox
    Friend WithEvents ButtonPlot As System.Windows.Forms.Button
    Friend WithEvents ButtonOption As System.Windows.Forms.Button
    Friend WithEvents CheckAuto As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonFFT As System.Windows.Forms.Button
    Friend WithEvents TimerShot As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextShot = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextData = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextTime0 = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.TextTime1 = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TextStep = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.TextSignals = New System.Windows.Forms.TextBox
        Me.ButtonPlot = New System.Windows.Forms.Button
        Me.ButtonOption = New System.Windows.Forms.Button
        Me.CheckAuto = New System.Windows.Forms.CheckBox
        Me.ButtonFFT = New System.Windows.Forms.Button
        Me.TimerShot = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Shot"
        '
        'TextShot
        '
        Me.TextShot.Location = New System.Drawing.Point(80, 8)
        Me.TextShot.Name = "TextShot"
        Me.TextShot.Size = New System.Drawing.Size(240, 19)
        Me.TextShot.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Data"
        '
        'TextData
        '
        Me.TextData.Location = New System.Drawing.Point(80, 32)
        Me.TextData.Name = "TextData"
        Me.TextData.Size = New System.Drawing.Size(240, 19)
        Me.TextData.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Time [ms]"
        '
        'TextTime0
        '
        Me.TextTime0.Location = New System.Drawing.Point(80, 56)
        Me.TextTime0.Name = "TextTime0"
        Me.TextTime0.Size = New System.Drawing.Size(56, 19)
        Me.TextTime0.TabIndex = 5
        Me.TextTime0.Text = "0"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(140, 60)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(24, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "to"
        '
        'TextTime1
        '
        Me.TextTime1.Location = New System.Drawing.Point(164, 56)
        Me.TextTime1.Name = "TextTime1"
        Me.TextTime1.Size = New System.Drawing.Size(56, 19)
        Me.TextTime1.TabIndex = 7
        Me.TextTime1.Text = "25"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(224, 60)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(40, 16)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "step"
        '
        'TextStep
        '
        Me.TextStep.Location = New System.Drawing.Point(264, 56)
        Me.TextStep.Name = "TextStep"
        Me.TextStep.Size = New System.Drawing.Size(56, 19)
        Me.TextStep.TabIndex = 9
        Me.TextStep.Text = "0.01"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 84)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(312, 16)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Signals: code, gain, smoothing [ms], offset time [ms], column, row"
        '
        'TextSignals
        '
        Me.TextSignals.Location = New System.Drawing.Point(8, 104)
        Me.TextSignals.Multiline = True
        Me.TextSignals.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextSignals.Name = "TextSignals"
        Me.TextSignals.Size = New System.Drawing.Size(312, 160)
        Me.TextSignals.TabIndex = 11
        '
        'ButtonPlot
        '
        Me.ButtonPlot.Location = New System.Drawing.Point(8, 272)
        Me.ButtonPlot.Name = "ButtonPlot"
        Me.ButtonPlot.Size = New System.Drawing.Size(72, 24)
        Me.ButtonPlot.TabIndex = 12
        Me.ButtonPlot.Text = "Plot"
        '
        'ButtonOption
        '
        Me.ButtonOption.Location = New System.Drawing.Point(88, 272)
        Me.ButtonOption.Name = "ButtonOption"
        Me.ButtonOption.Size = New System.Drawing.Size(72, 24)
        Me.ButtonOption.TabIndex = 13
        Me.ButtonOption.Text = "Option"
        '
        'CheckAuto
        '
        Me.CheckAuto.Location = New System.Drawing.Point(168, 276)
        Me.CheckAuto.Name = "CheckAuto"
        Me.CheckAuto.Size = New System.Drawing.Size(64, 16)
        Me.CheckAuto.TabIndex = 14
        Me.CheckAuto.Text = "Auto"
        '
        'ButtonFFT
        '
        Me.ButtonFFT.Location = New System.Drawing.Point(240, 272)
        Me.ButtonFFT.Name = "ButtonFFT"
        Me.ButtonFFT.Size = New System.Drawing.Size(80, 24)
        Me.ButtonFFT.TabIndex = 15
        Me.ButtonFFT.Text = "FFT Test"
        '
        'TimerShot
        '
        Me.TimerShot.Interval = 30000
        '
        'pview
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(328, 304)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextShot)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextData)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextTime0)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextTime1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextStep)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TextSignals)
        Me.Controls.Add(Me.ButtonPlot)
        Me.Controls.Add(Me.ButtonOption)
        Me.Controls.Add(Me.CheckAuto)
        Me.Controls.Add(Me.ButtonFFT)
        Me.Name = "pview"
        Me.Text = "Pocket Viewer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
