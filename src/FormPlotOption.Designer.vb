<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPlotOption
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents Textcharsize As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSet As System.Windows.Forms.Button
    Friend WithEvents Textx0 As System.Windows.Forms.TextBox
    Friend WithEvents Textx1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Textmargin As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CheckGrid As System.Windows.Forms.CheckBox
    Friend WithEvents CheckZero As System.Windows.Forms.CheckBox
    Friend WithEvents Textxmarker As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Checkxmarker As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextData As System.Windows.Forms.TextBox
    Friend WithEvents ButtonPickUp As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.Textcharsize = New System.Windows.Forms.TextBox
        Me.ButtonSet = New System.Windows.Forms.Button
        Me.Textx0 = New System.Windows.Forms.TextBox
        Me.Textx1 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Textmargin = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.CheckGrid = New System.Windows.Forms.CheckBox
        Me.CheckZero = New System.Windows.Forms.CheckBox
        Me.Checkxmarker = New System.Windows.Forms.CheckBox
        Me.Textxmarker = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.TextData = New System.Windows.Forms.TextBox
        Me.ButtonPickUp = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ButtonCancel
        '
        Me.ButtonCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(72, 0)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(48, 24)
        Me.ButtonCancel.TabIndex = 4
        Me.ButtonCancel.Text = "Cancel"
        '
        'Textcharsize
        '
        Me.Textcharsize.Location = New System.Drawing.Point(56, 88)
        Me.Textcharsize.Name = "Textcharsize"
        Me.Textcharsize.Size = New System.Drawing.Size(40, 19)
        Me.Textcharsize.TabIndex = 2
        Me.Textcharsize.Text = "12"
        '
        'ButtonSet
        '
        Me.ButtonSet.BackColor = System.Drawing.Color.Lime
        Me.ButtonSet.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonSet.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonSet.Location = New System.Drawing.Point(16, 0)
        Me.ButtonSet.Name = "ButtonSet"
        Me.ButtonSet.Size = New System.Drawing.Size(48, 24)
        Me.ButtonSet.TabIndex = 1
        Me.ButtonSet.Text = "Set"
        '
        'Textx0
        '
        Me.Textx0.Location = New System.Drawing.Point(16, 32)
        Me.Textx0.Name = "Textx0"
        Me.Textx0.Size = New System.Drawing.Size(40, 19)
        Me.Textx0.TabIndex = 4
        Me.Textx0.Text = "0"
        '
        'Textx1
        '
        Me.Textx1.Location = New System.Drawing.Point(80, 32)
        Me.Textx1.Name = "Textx1"
        Me.Textx1.Size = New System.Drawing.Size(40, 19)
        Me.Textx1.TabIndex = 5
        Me.Textx1.Text = "25"
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.Label1.Location = New System.Drawing.Point(-8, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(24, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "x0"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.Label2.Location = New System.Drawing.Point(56, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(24, 16)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "x1"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.Label3.Location = New System.Drawing.Point(-8, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Font Size"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Textmargin
        '
        Me.Textmargin.Location = New System.Drawing.Point(56, 64)
        Me.Textmargin.Name = "Textmargin"
        Me.Textmargin.Size = New System.Drawing.Size(96, 19)
        Me.Textmargin.TabIndex = 9
        Me.Textmargin.Text = "0.15, 0.05, 0.1, 0.1"
        '
        'Label4
        '
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.Label4.Location = New System.Drawing.Point(8, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 16)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Margin"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CheckGrid
        '
        Me.CheckGrid.Checked = True
        Me.CheckGrid.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckGrid.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.CheckGrid.Location = New System.Drawing.Point(168, 72)
        Me.CheckGrid.Name = "CheckGrid"
        Me.CheckGrid.Size = New System.Drawing.Size(48, 24)
        Me.CheckGrid.TabIndex = 15
        Me.CheckGrid.Text = "Grid"
        '
        'CheckZero
        '
        Me.CheckZero.Checked = True
        Me.CheckZero.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckZero.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.CheckZero.Location = New System.Drawing.Point(168, 88)
        Me.CheckZero.Name = "CheckZero"
        Me.CheckZero.Size = New System.Drawing.Size(48, 24)
        Me.CheckZero.TabIndex = 16
        Me.CheckZero.Text = "Zero"
        '
        'Checkxmarker
        '
        Me.Checkxmarker.Checked = True
        Me.Checkxmarker.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Checkxmarker.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.Checkxmarker.Location = New System.Drawing.Point(168, 56)
        Me.Checkxmarker.Name = "Checkxmarker"
        Me.Checkxmarker.Size = New System.Drawing.Size(64, 16)
        Me.Checkxmarker.TabIndex = 17
        Me.Checkxmarker.Text = "Marker"
        '
        'Textxmarker
        '
        Me.Textxmarker.Location = New System.Drawing.Point(168, 32)
        Me.Textxmarker.Name = "Textxmarker"
        Me.Textxmarker.Size = New System.Drawing.Size(56, 19)
        Me.Textxmarker.TabIndex = 18
        Me.Textxmarker.Text = ""
        '
        'Label5
        '
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.Label5.Location = New System.Drawing.Point(240, 32)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(24, 16)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "ms"
        '
        'Label6
        '
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.Label6.Location = New System.Drawing.Point(120, 32)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(24, 16)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "ms"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.Label7.Location = New System.Drawing.Point(0, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(48, 16)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "L,R,B,T"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextData
        '
        Me.TextData.Location = New System.Drawing.Point(0, 112)
        Me.TextData.Multiline = True
        Me.TextData.Name = "TextData"
        Me.TextData.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextData.Size = New System.Drawing.Size(264, 112)
        Me.TextData.TabIndex = 22
        Me.TextData.Text = "Data Sheet"
        '
        'ButtonPickUp
        '
        Me.ButtonPickUp.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ButtonPickUp.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ButtonPickUp.Location = New System.Drawing.Point(168, 0)
        Me.ButtonPickUp.Name = "ButtonPickUp"
        Me.ButtonPickUp.Size = New System.Drawing.Size(56, 24)
        Me.ButtonPickUp.TabIndex = 23
        Me.ButtonPickUp.Text = "PickUp"
        '
        'FormPlotOption
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.ClientSize = New System.Drawing.Size(266, 224)
        Me.ControlBox = False
        Me.Controls.Add(Me.ButtonPickUp)
        Me.Controls.Add(Me.TextData)
        Me.Controls.Add(Me.Textxmarker)
        Me.Controls.Add(Me.Checkxmarker)
        Me.Controls.Add(Me.CheckZero)
        Me.Controls.Add(Me.CheckGrid)
        Me.Controls.Add(Me.Textmargin)
        Me.Controls.Add(Me.Textx1)
        Me.Controls.Add(Me.Textx0)
        Me.Controls.Add(Me.Textcharsize)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButtonSet)
        Me.Controls.Add(Me.ButtonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FormPlotOption"
        Me.Text = "Plot Option"
        Me.ResumeLayout(False)

    End Sub

End Class
