' Shows a table of values read at one marker position for up to six shots: one text column per
' shot, beside a column of row titles. The caller fills the public fields, then shows the form so
' the Load handler can size and place each column and its shot label. WriteData then fills the
' titles and every column, and ReWriteData later redraws only the marker and the values. Both
' write paths build each column's text through WriteOneshot, which walks the same title indices so
' that values and titles line up row for row.
Imports VB = Microsoft.VisualBasic
Partial Public Class FormTimeSlice
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Number of shots to display. Only indices 0 to 5 have a column, so shots beyond six are
    ''' ignored, and zero leaves every column untouched.
    ''' </summary>
    Public Noofshot As Integer
    ''' <summary>
    ''' Row count used for column height: each row gets 17 pixels, so 9 rows give a box 153 pixels
    ''' tall.
    ''' </summary>
    Public Nplot As Integer
    ''' <summary>
    ''' Shot labels indexed from 0; must hold at least min(Noofshot, 6) entries, or Load fails on
    ''' the index.
    ''' </summary>
    Public shotnumber() As Integer
    ''' <summary>
    ''' Values indexed as (shot, row). The row range must cover every index of title, because
    ''' WriteOneshot uses title's bounds as the second index.
    ''' </summary>
    Public mdata(,) As Single
    Public title() As String
    Public FormTitle As String

    ''' <summary>
    ''' Sets the caption, the marker readout, the title column and every shot column; the public
    ''' fields must be filled before calling.
    ''' </summary>
    Public Sub WriteData(ByVal xmarker As Single)
        Dim ishot As Integer, i As Integer
        Dim tstring As String
        Me.Text = FormTitle
        ' The Single is converted implicitly to its text for the label.
        Me.LabelMarker.Text = xmarker
        Me.LabelMarker.Refresh()
        tstring = ""
        Dim dstring As String
        dstring = ""

        ' A blank line follows every third title (indices 2, 5, 8 ...), grouping rows in threes.
        ' WriteOneshot applies the same rule, so the value columns stay aligned with the titles.
        For i = LBound(title) To UBound(title)
            tstring = tstring & title(i) & vbCrLf
            If i Mod 3 = 2 Then
                tstring = tstring & vbCrLf
            End If
        Next
        Me.TextTitle.Text = tstring
        Me.TextTitle.Refresh()

        ' Each shot index goes to its own fixed text box; WriteOneshot clears and rebuilds the
        ' shared dstring before each use.
        For ishot = 0 To Noofshot - 1
            If ishot = 0 Then
                WriteOneshot(ishot, dstring)
                Me.DText1.Text = dstring
                Me.DText1.Refresh()
            End If
            If ishot = 1 Then
                WriteOneshot(ishot, dstring)
                Me.DText2.Text = dstring
                Me.DText2.Refresh()
            End If
            If ishot = 2 Then
                WriteOneshot(ishot, dstring)
                Me.DText3.Text = dstring
                Me.DText3.Refresh()
            End If
            If ishot = 3 Then
                WriteOneshot(ishot, dstring)
                Me.DText4.Text = dstring
                Me.DText4.Refresh()
            End If
            If ishot = 4 Then
                WriteOneshot(ishot, dstring)
                Me.DText5.Text = dstring
                Me.DText5.Refresh()
            End If
            If ishot = 5 Then
                WriteOneshot(ishot, dstring)
                Me.DText6.Text = dstring
                Me.DText6.Refresh()
            End If
        Next ishot
    End Sub
    ''' <summary>
    ''' Overwrites dstring with one shot's column. With six titles it gives values 0, 1 and 2, a
    ''' blank line, values 3, 4 and 5, then a blank line.
    ''' </summary>
    Private Sub WriteOneshot(ByVal ishot As Integer, ByRef dstring As String)
        Dim i As Integer
        dstring = ""
        For i = LBound(title) To UBound(title)
            dstring = dstring & mdata(ishot, i) & vbCrLf
            If i Mod 3 = 2 Then
                dstring = dstring & vbCrLf
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Lighter update for a moved marker: rewrites only the marker label and the value columns. The
    ''' caption and title column keep what WriteData set, so WriteData must have run first for
    ''' titles to show.
    ''' </summary>
    Public Sub ReWriteData(ByVal xmarker As Single)
        Dim ishot As Integer
        Me.LabelMarker.Text = xmarker
        Me.LabelMarker.Refresh()
        Dim dstring As String
        dstring = ""
        For ishot = 0 To Noofshot - 1
            If ishot = 0 Then
                WriteOneshot(ishot, dstring)
                Me.DText1.Text = dstring
                Me.DText1.Refresh()
            End If
            If ishot = 1 Then
                WriteOneshot(ishot, dstring)
                Me.DText2.Text = dstring
                Me.DText2.Refresh()
            End If
            If ishot = 2 Then
                WriteOneshot(ishot, dstring)
                Me.DText3.Refresh()
                Me.DText3.Text = dstring
            End If
            If ishot = 3 Then
                WriteOneshot(ishot, dstring)
                Me.DText4.Refresh()
                Me.DText4.Text = dstring
            End If
            If ishot = 4 Then
                WriteOneshot(ishot, dstring)
                Me.DText5.Refresh()
                Me.DText5.Text = dstring
            End If
            If ishot = 5 Then
                WriteOneshot(ishot, dstring)
                Me.DText6.Refresh()
                Me.DText6.Text = dstring
            End If
        Next ishot

    End Sub

    Private Sub FormTimeSlice_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ishot As Integer
        ' Columns are 100 pixels wide and start every 104 pixels from x = 92, leaving a 4-pixel
        ' gap; shot 2 starts at 92 + 208 = 300. Each label sits above its column at the same Left,
        ' in a colour of its own.
        For ishot = 0 To Noofshot - 1
            If ishot = 0 Then
                Me.DText1.Width = 100
                Me.DText1.Height = Nplot * 17
                Me.DText1.Left = 92 + 104 * ishot
                Me.DText1.Top = 24
                Me.LabelD1.ForeColor = Color.Black
                Me.LabelD1.Width = 100
                Me.LabelD1.Left = DText1.Left
                Me.LabelD1.Top = 8
                Me.LabelD1.Text = shotnumber(ishot)
                Me.LabelD1.Refresh()

            End If
            If ishot = 1 Then
                Me.DText2.Width = 100
                Me.DText2.Height = Nplot * 17
                Me.DText2.Left = 92 + 104 * ishot
                Me.DText2.Top = 24
                Me.LabelD2.ForeColor = Color.Red
                Me.LabelD2.Width = 100
                Me.LabelD2.Left = DText2.Left
                Me.LabelD2.Top = 8
                Me.LabelD2.Text = shotnumber(ishot)
                Me.LabelD2.Refresh()

            End If
            If ishot = 2 Then
                Me.DText3.Width = 100
                Me.DText3.Height = Nplot * 17
                Me.DText3.Left = 92 + 104 * ishot
                Me.DText3.Top = 24
                Me.LabelD3.ForeColor = Color.Blue
                Me.LabelD3.Width = 100
                Me.LabelD3.Left = DText3.Left
                Me.LabelD3.Top = 8
                Me.LabelD3.Text = shotnumber(ishot)
                Me.LabelD3.Refresh()


            End If
            If ishot = 3 Then
                Me.DText4.Width = 100
                Me.DText4.Height = Nplot * 17
                Me.DText4.Left = 92 + 104 * ishot
                Me.DText4.Top = 24

                Me.LabelD4.ForeColor = Color.DarkGreen
                Me.LabelD4.Width = 100
                LabelD4.Left = DText4.Left
                LabelD4.Top = 8
                Me.LabelD4.Text = shotnumber(ishot)
                Me.LabelD3.Refresh()


            End If
            If ishot = 4 Then
                Me.DText5.Width = 100
                Me.DText5.Height = Nplot * 17
                Me.DText5.Left = 92 + 104 * ishot
                Me.DText5.Top = 24
                Me.LabelD5.ForeColor = Color.Orange
                Me.LabelD5.Width = 100
                Me.LabelD5.Left = DText5.Left
                Me.LabelD5.Top = 8
                Me.LabelD5.Text = shotnumber(ishot)
                Me.LabelD5.Refresh()
            End If
            If ishot = 5 Then
                Me.DText6.Width = 100
                Me.DText6.Height = Nplot * 17
                Me.DText6.Left = 92 + 104 * ishot
                Me.DText6.Top = 24
                Me.LabelD6.ForeColor = Color.SkyBlue
                Me.LabelD6.Width = 100
                Me.LabelD6.Left = DText6.Left
                Me.LabelD6.Top = 8
                Me.LabelD6.Text = shotnumber(ishot)
                Me.LabelD6.Refresh()

            End If

        Next ishot
    End Sub
End Class
