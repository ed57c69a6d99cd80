Partial Public Class FormTimeSlice

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents TextTitle As System.Windows.Forms.TextBox
    Friend WithEvents LabelMarker As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DText1 As System.Windows.Forms.TextBox
    Friend WithEvents DText2 As System.Windows.Forms.TextBox
    Friend WithEvents DText3 As System.Windows.Forms.TextBox
    Friend WithEvents DText4 As System.Windows.Forms.TextBox
    Friend WithEvents DText5 As System.Windows.Forms.TextBox
    Friend WithEvents LabelD1 As System.Windows.Forms.Label
    Friend WithEvents LabelD2 As System.Windows.Forms.Label
    Friend WithEvents LabelD3 As System.Windows.Forms.Label
    Friend WithEvents LabelD4 As System.Windows.Forms.Label
    Friend WithEvents LabelD5 As System.Windows.Forms.Label
    Friend WithEvents LabelD6 As System.Windows.Forms.Label
    Friend WithEvents DText6 As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TextTitle = New System.Windows.Forms.TextBox
        Me.LabelMarker = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.DText1 = New System.Windows.Forms.TextBox
        Me.DText2 = New System.Windows.Forms.TextBox
        Me.DText3 = New System.Windows.Forms.TextBox
        Me.DText4 = New System.Windows.Forms.TextBox
        Me.DText5 = New System.Windows.Forms.TextBox
        Me.LabelD1 = New System.Windows.Forms.Label
        Me.LabelD2 = New System.Windows.Forms.Label
        Me.LabelD3 = New System.Windows.Forms.Label
        Me.LabelD4 = New System.Windows.Forms.Label
        Me.LabelD5 = New System.Windows.Forms.Label
        Me.LabelD6 = New System.Windows.Forms.Label
        Me.DText6 = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'TextTitle
        '
        Me.TextTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TextTitle.Location = New System.Drawing.Point(0, 24)
        Me.TextTitle.Multiline = True
        Me.TextTitle.Name = "TextTitle"
        Me.TextTitle.Size = New System.Drawing.Size(88, 176)
        Me.TextTitle.TabIndex = 0
        Me.TextTitle.Text = "TextBox1"
        Me.TextTitle.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelMarker
        '
        Me.LabelMarker.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelMarker.ForeColor = System.Drawing.Color.Magenta
        Me.LabelMarker.Location = New System.Drawing.Point(0, 8)
        Me.LabelMarker.Name = "LabelMarker"
        Me.LabelMarker.Size = New System.Drawing.Size(64, 16)
        Me.LabelMarker.TabIndex = 2
        Me.LabelMarker.Text = "Marker"
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.Magenta
        Me.Label1.Location = New System.Drawing.Point(64, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "[ms]"
        '
        'DText1
        '
        Me.DText1.Location = New System.Drawing.Point(96, 32)
        Me.DText1.Multiline = True
        Me.DText1.Name = "DText1"
        Me.DText1.Size = New System.Drawing.Size(0, 19)
        Me.DText1.TabIndex = 4
        Me.DText1.Text = "TextBox1"
        '
        'DText2
        '
        Me.DText2.Location = New System.Drawing.Point(104, 32)
        Me.DText2.Multiline = True
        Me.DText2.Name = "DText2"
        Me.DText2.Size = New System.Drawing.Size(0, 19)
        Me.DText2.TabIndex = 5
        Me.DText2.Text = "TextBox1"
        '
        'DText3
        '
        Me.DText3.Location = New System.Drawing.Point(128, 32)
        Me.DText3.Multiline = True
        Me.DText3.Name = "DText3"
        Me.DText3.Size = New System.Drawing.Size(0, 19)
        Me.DText3.TabIndex = 6
        Me.DText3.Text = "TextBox1"
        '
        'DText4
        '
        Me.DText4.Location = New System.Drawing.Point(104, 90)
        Me.DText4.Multiline = True
        Me.DText4.Name = "DText4"
        Me.DText4.Size = New System.Drawing.Size(0, 19)
        Me.DText4.TabIndex = 7
        Me.DText4.Text = "TextBox1"
        '
        'DText5
        '
        Me.DText5.Location = New System.Drawing.Point(176, 98)
        Me.DText5.Multiline = True
        Me.DText5.Name = "DText5"
        Me.DText5.Size = New System.Drawing.Size(0, 19)
        Me.DText5.TabIndex = 8
        Me.DText5.Text = "TextBox1"
        '
        'LabelD1
        '
        Me.LabelD1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelD1.ForeColor = System.Drawing.Color.Magenta
        Me.LabelD1.Location = New System.Drawing.Point(104, 8)
        Me.LabelD1.Name = "LabelD1"
        Me.LabelD1.Size = New System.Drawing.Size(0, 16)
        Me.LabelD1.TabIndex = 9
        Me.LabelD1.Text = "Label2"
        '
        'LabelD2
        '
        Me.LabelD2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelD2.ForeColor = System.Drawing.Color.Magenta
        Me.LabelD2.Location = New System.Drawing.Point(104, 24)
        Me.LabelD2.Name = "LabelD2"
        Me.LabelD2.Size = New System.Drawing.Size(0, 16)
        Me.LabelD2.TabIndex = 10
        Me.LabelD2.Text = "Label2"
        '
        'LabelD3
        '
        Me.LabelD3.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelD3.ForeColor = System.Drawing.Color.Magenta
        Me.LabelD3.Location = New System.Drawing.Point(104, 40)
        Me.LabelD3.Name = "LabelD3"
        Me.LabelD3.Size = New System.Drawing.Size(0, 16)
        Me.LabelD3.TabIndex = 11
        Me.LabelD3.Text = "Label2"
        '
        'LabelD4
        '
        Me.LabelD4.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelD4.ForeColor = System.Drawing.Color.Magenta
        Me.LabelD4.Location = New System.Drawing.Point(104, 56)
        Me.LabelD4.Name = "LabelD4"
        Me.LabelD4.Size = New System.Drawing.Size(0, 16)
        Me.LabelD4.TabIndex = 12
        Me.LabelD4.Text = "Label2"
        '
        'LabelD5
        '
        Me.LabelD5.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelD5.ForeColor = System.Drawing.Color.Magenta
        Me.LabelD5.Location = New System.Drawing.Point(120, 72)
        Me.LabelD5.Name = "LabelD5"
        Me.LabelD5.Size = New System.Drawing.Size(0, 16)
        Me.LabelD5.TabIndex = 13
        Me.LabelD5.Text = "Label2"
        '
        'LabelD6
        '
        Me.LabelD6.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelD6.ForeColor = System.Drawing.Color.Magenta
        Me.LabelD6.Location = New System.Drawing.Point(96, 91)
        Me.LabelD6.Name = "LabelD6"
        Me.LabelD6.Size = New System.Drawing.Size(0, 16)
        Me.LabelD6.TabIndex = 14
        Me.LabelD6.Text = "Label2"
        '
        'DText6
        '
        Me.DText6.Location = New System.Drawing.Point(96, 90)
        Me.DText6.Multiline = True
        Me.DText6.Name = "DText6"
        Me.DText6.Size = New System.Drawing.Size(0, 19)
        Me.DText6.TabIndex = 15
        Me.DText6.Text = "TextBox1"
        '
        'FormTimeSlice
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(192, 198)
        Me.Controls.Add(Me.DText6)
        Me.Controls.Add(Me.LabelD6)
        Me.Controls.Add(Me.LabelD5)
        Me.Controls.Add(Me.LabelD4)
        Me.Controls.Add(Me.LabelD3)
        Me.Controls.Add(Me.LabelD2)
        Me.Controls.Add(Me.LabelD1)
        Me.Controls.Add(Me.DText5)
        Me.Controls.Add(Me.DText4)
        Me.Controls.Add(Me.DText3)
        Me.Controls.Add(Me.DText2)
        Me.Controls.Add(Me.DText1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LabelMarker)
        Me.Controls.Add(Me.TextTitle)
        Me.Name = "FormTimeSlice"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "FormTimeSlice"
        Me.ResumeLayout(False)

    End Sub
End Class
