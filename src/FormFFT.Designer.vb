Partial Class FormFFT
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
    Friend WithEvents DoTest As System.Windows.Forms.Button
    Friend WithEvents ButtonCamacSheet As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.DoTest = New System.Windows.Forms.Button
        Me.ButtonCamacSheet = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'DoTest
        '
        Me.DoTest.Location = New System.Drawing.Point(16, 16)
        Me.DoTest.Name = "DoTest"
        Me.DoTest.Size = New System.Drawing.Size(64, 24)
        Me.DoTest.TabIndex = 0
        Me.DoTest.Text = "Do Test"
        '
        'ButtonCamacSheet
        '
        Me.ButtonCamacSheet.Location = New System.Drawing.Point(24, 56)
        Me.ButtonCamacSheet.Name = "ButtonCamacSheet"
        Me.ButtonCamacSheet.Size = New System.Drawing.Size(96, 23)
        Me.ButtonCamacSheet.TabIndex = 1
        Me.ButtonCamacSheet.Text = "camac_sheet"
        '
        'FormFFT
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.ButtonCamacSheet)
        Me.Controls.Add(Me.DoTest)
        Me.Name = "FormFFT"
        Me.Text = "FormFFT"
        Me.ResumeLayout(False)

    End Sub

End Class
