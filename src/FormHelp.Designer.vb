Partial Class FormHelp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents TextHelp0 As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.TextHelp0 = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'TextHelp0
        '
        Me.TextHelp0.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.TextHelp0.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextHelp0.Location = New System.Drawing.Point(0, 0)
        Me.TextHelp0.Multiline = True
        Me.TextHelp0.Name = "TextHelp0"
        Me.TextHelp0.ReadOnly = True
        Me.TextHelp0.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextHelp0.Size = New System.Drawing.Size(528, 240)
        Me.TextHelp0.TabIndex = 0
        Me.TextHelp0.Text = "TextBox1"
        '
        'FormHelp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(528, 242)
        Me.Controls.Add(Me.TextHelp0)
        Me.Name = "FormHelp"
        Me.Text = "Help for Pocket Viewer"
        Me.ResumeLayout(False)

    End Sub

End Class
