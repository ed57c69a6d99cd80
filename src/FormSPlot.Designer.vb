Partial Class FormSPlot
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents boxx0 As System.Windows.Forms.TextBox
    Friend WithEvents boxx1 As System.Windows.Forms.TextBox
    Friend WithEvents boxy0 As System.Windows.Forms.TextBox
    Friend WithEvents boxy1 As System.Windows.Forms.TextBox
    Friend WithEvents LabTitle As System.Windows.Forms.Label
    Friend WithEvents Replot As System.Windows.Forms.Button
    Friend WithEvents Save As System.Windows.Forms.Button
    Friend WithEvents BoxXnew As System.Windows.Forms.TextBox
    Friend WithEvents BoxYnew As System.Windows.Forms.TextBox
    Friend WithEvents Back As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.boxx0 = New System.Windows.Forms.TextBox
        Me.boxx1 = New System.Windows.Forms.TextBox
        Me.boxy0 = New System.Windows.Forms.TextBox
        Me.boxy1 = New System.Windows.Forms.TextBox
        Me.LabTitle = New System.Windows.Forms.Label
        Me.Replot = New System.Windows.Forms.Button
        Me.Save = New System.Windows.Forms.Button
        Me.BoxXnew = New System.Windows.Forms.TextBox
        Me.BoxYnew = New System.Windows.Forms.TextBox
        Me.Back = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'boxx0
        '
        Me.boxx0.Anchor = (CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles))
        Me.boxx0.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.boxx0.Location = New System.Drawing.Point(16, 248)
        Me.boxx0.Name = "boxx0"
        Me.boxx0.Size = New System.Drawing.Size(32, 12)
        Me.boxx0.TabIndex = 0
        Me.boxx0.Text = "TextBox1"
        '
        'boxx1
        '
        Me.boxx1.Anchor = (CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
        Me.boxx1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.boxx1.Location = New System.Drawing.Point(368, 248)
        Me.boxx1.Name = "boxx1"
        Me.boxx1.Size = New System.Drawing.Size(32, 12)
        Me.boxx1.TabIndex = 1
        Me.boxx1.Text = "TextBox1"
        '
        'boxy0
        '
        Me.boxy0.Anchor = (CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles))
        Me.boxy0.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.boxy0.Location = New System.Drawing.Point(8, 216)
        Me.boxy0.Name = "boxy0"
        Me.boxy0.Size = New System.Drawing.Size(48, 12)
        Me.boxy0.TabIndex = 2
        Me.boxy0.Text = "TextBox1"
        '
        'boxy1
        '
        Me.boxy1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.boxy1.Location = New System.Drawing.Point(8, 24)
        Me.boxy1.Name = "boxy1"
        Me.boxy1.Size = New System.Drawing.Size(48, 12)
        Me.boxy1.TabIndex = 3
        Me.boxy1.Text = "TextBox1"
        '
        'LabTitle
        '
        Me.LabTitle.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabTitle.Location = New System.Drawing.Point(80, 8)
        Me.LabTitle.Name = "LabTitle"
        Me.LabTitle.Size = New System.Drawing.Size(128, 16)
        Me.LabTitle.TabIndex = 4
        Me.LabTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Replot
        '
        Me.Replot.Anchor = (CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles))
        Me.Replot.Location = New System.Drawing.Point(168, 248)
        Me.Replot.Name = "Replot"
        Me.Replot.Size = New System.Drawing.Size(48, 24)
        Me.Replot.TabIndex = 5
        Me.Replot.Text = "RePlot"
        '
        'Save
        '
        Me.Save.Anchor = (CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles))
        Me.Save.Location = New System.Drawing.Point(352, 8)
        Me.Save.Name = "Save"
        Me.Save.Size = New System.Drawing.Size(48, 24)
        Me.Save.TabIndex = 6
        Me.Save.Text = "Save"
        '
        'BoxXnew
        '
        Me.BoxXnew.Location = New System.Drawing.Point(224, 8)
        Me.BoxXnew.Name = "BoxXnew"
        Me.BoxXnew.Size = New System.Drawing.Size(40, 19)
        Me.BoxXnew.TabIndex = 7
        Me.BoxXnew.Text = "TextBox1"
        '
        'BoxYnew
        '
        Me.BoxYnew.Location = New System.Drawing.Point(272, 8)
        Me.BoxYnew.Name = "BoxYnew"
        Me.BoxYnew.Size = New System.Drawing.Size(40, 19)
        Me.BoxYnew.TabIndex = 8
        Me.BoxYnew.Text = "TextBox2"
        '
        'Back
        '
        Me.Back.Anchor = (CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles))
        Me.Back.Location = New System.Drawing.Point(224, 248)
        Me.Back.Name = "Back"
        Me.Back.Size = New System.Drawing.Size(48, 24)
        Me.Back.TabIndex = 9
        Me.Back.Text = "Back"
        '
        'FormSPlot
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(416, 270)
        Me.Controls.Add(Me.Back)
        Me.Controls.Add(Me.BoxYnew)
        Me.Controls.Add(Me.BoxXnew)
        Me.Controls.Add(Me.Save)
        Me.Controls.Add(Me.Replot)
        Me.Controls.Add(Me.LabTitle)
        Me.Controls.Add(Me.boxy1)
        Me.Controls.Add(Me.boxy0)
        Me.Controls.Add(Me.boxx1)
        Me.Controls.Add(Me.boxx0)
        Me.Name = "FormSPlot"
        Me.Text = "SIngle Plot"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
