<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormOption
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextMaxAutoShot As System.Windows.Forms.TextBox
    'Form は dispose をオーバーライドしてコンポーネント一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer
    Friend WithEvents TextShotTimer As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextPlotTimer As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSet As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TextShotTimer = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextPlotTimer = New System.Windows.Forms.TextBox
        Me.ButtonSet = New System.Windows.Forms.Button
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextMaxAutoShot = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'TextShotTimer
        '
        Me.TextShotTimer.Location = New System.Drawing.Point(80, 8)
        Me.TextShotTimer.Name = "TextShotTimer"
        Me.TextShotTimer.Size = New System.Drawing.Size(48, 19)
        Me.TextShotTimer.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(0, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Shot Timer[s]"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(-2, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Plot Timer[s]"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TextPlotTimer
        '
        Me.TextPlotTimer.Location = New System.Drawing.Point(80, 32)
        Me.TextPlotTimer.Name = "TextPlotTimer"
        Me.TextPlotTimer.Size = New System.Drawing.Size(48, 19)
        Me.TextPlotTimer.TabIndex = 2
        '
        'ButtonSet
        '
        Me.ButtonSet.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ButtonSet.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonSet.Location = New System.Drawing.Point(8, 86)
        Me.ButtonSet.Name = "ButtonSet"
        Me.ButtonSet.Size = New System.Drawing.Size(48, 24)
        Me.ButtonSet.TabIndex = 4
        Me.ButtonSet.Text = "Set"
        Me.ButtonSet.UseVisualStyleBackColor = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(80, 86)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(48, 24)
        Me.ButtonCancel.TabIndex = 5
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(-6, 61)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(101, 24)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Max. Auto Shots"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TextMaxAutoShot
        '
        Me.TextMaxAutoShot.Location = New System.Drawing.Point(96, 56)
        Me.TextMaxAutoShot.Name = "TextMaxAutoShot"
        Me.TextMaxAutoShot.Size = New System.Drawing.Size(31, 19)
        Me.TextMaxAutoShot.TabIndex = 6
        '
        'FormOption
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.ClientSize = New System.Drawing.Size(144, 118)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextMaxAutoShot)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.ButtonSet)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextPlotTimer)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextShotTimer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "FormOption"
        Me.Text = "Option"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
