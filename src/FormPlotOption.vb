Public Class FormPlotOption


    Public x0old, x1old, xmarkerold, charsizeold As Single
    Public xm0old, xm1old, ym0old, ym1old As Single
    Public flagGridold, flagZeroold, flagxmarkerold As Boolean
    Public shotnumber() As Integer
    Public NoofShot, Nplot As Integer
    Public Xdata() As Single
    Public Ydata(,,) As Single
    Public FlagPlot() As Boolean
    Public Title() As String
    Public Class PlotOption
        Public charsize As Single
        Public x0, x1, xmarker As Single
        Public xmargin0, xmargin1, ymargin0, ymargin1 As Single
        Public flagGrid, flagZero, flagxmarker As Boolean
    End Class

    ''' <summary>
    ''' x0, x1 and charsize come from the text boxes, or stay as shown when a box is not a number,
    ''' while the margins, flags and marker come from the fields that Set stores.
    ''' </summary>
    ReadOnly Property PlotOpt() As PlotOption
        Get
            Dim op As New PlotOption
            op.charsize = If(IsNumeric(Textcharsize.Text), CSng(Textcharsize.Text), charsizeold)
            op.x0 = If(IsNumeric(Textx0.Text), CSng(Textx0.Text), x0old)
            op.x1 = If(IsNumeric(Textx1.Text), CSng(Textx1.Text), x1old)
            op.xmargin0 = xm0old
            op.xmargin1 = xm1old
            op.ymargin0 = ym0old
            op.ymargin1 = ym1old
            op.flagGrid = flagGridold
            op.flagZero = flagZeroold
            op.flagxmarker = flagxmarkerold
            op.xmarker = xmarkerold
            PlotOpt = op
        End Get

    End Property

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub ButtonSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSet.Click
        Dim margin As String = Textmargin.Text
        Dim data() As String = margin.Split(",")
        ' At least four comma-separated numbers are needed, and any extra parts are ignored.
        If UBound(data) > 2 AndAlso IsNumeric(data(0)) AndAlso IsNumeric(data(1)) AndAlso IsNumeric(data(2)) AndAlso IsNumeric(data(3)) Then
            xm0old = data(0)
            xm1old = data(1)
            ym0old = data(2)
            ym1old = data(3)
        Else
            MessageBox.Show("Error in margin ")
        End If
        If CheckGrid.CheckState = CheckState.Checked Then
            flagGridold = True
        Else
            flagGridold = False
        End If
        If CheckZero.CheckState = CheckState.Checked Then
            flagZeroold = True
        Else
            flagZeroold = False
        End If
        If Checkxmarker.CheckState = CheckState.Checked Then
            ' The marker time is stored only when checked and a number, so unchecking keeps the
            ' previous xmarkerold.
            flagxmarkerold = True
            If IsNumeric(Textxmarker.Text) Then xmarkerold = Textxmarker.Text
        Else
            flagxmarkerold = False
        End If
        Me.Close()
    End Sub

    Private Sub FormPlotOption_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Textx0.Text = x0old
        Textx1.Text = x1old
        Textcharsize.Text = charsizeold
        Textmargin.Text = xm0old & ", " & xm1old & ", " & ym0old & ", " & ym1old
        If flagGridold Then
            CheckGrid.CheckState = CheckState.Checked
        Else
            CheckGrid.CheckState = CheckState.Unchecked
        End If
        If flagZeroold Then
            CheckZero.CheckState = CheckState.Checked
        Else
            CheckZero.CheckState = CheckState.Unchecked
        End If
        If flagxmarkerold Then
            Checkxmarker.CheckState = CheckState.Checked
            Textxmarker.Text = xmarkerold
        Else
            Checkxmarker.CheckState = CheckState.Unchecked
            Textxmarker.Text = x0old
        End If
        Textxmarker.Refresh()
    End Sub

    Private Sub ButtonPickUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPickUp.Click
        Dim xmarker As Single
        xmarker = Textxmarker.Text
        Checkxmarker.CheckState = CheckState.Checked
        Dim denom As Double
        Dim ip, is1, kx1, kx0 As Integer
        Dim value As String
        kx1 = UBound(Xdata)
        denom = Xdata(kx1) - Xdata(0)
        denom = denom / kx1
        ' Xdata is assumed evenly spaced with at least two samples. The step is the mean spacing:
        ' with Xdata from 0 to 25 and kx1 = 250, the step is 0.1, and a marker at 5 gives (5 - 0)
        ' / 0.1 = 50, the sample TimeSlice picks. Assigning to Integer rounds to nearest, with ties
        ' going to even.
        kx0 = (xmarker - Xdata(0)) / denom
        value = "Shot,  Time[ms], "
        ' Only plots with FlagPlot set get a header, matching the row loop below so the columns
        ' line up.
        For ip = 0 To Nplot - 1
            If FlagPlot(ip) Then value = value & Title(ip) & ", "
        Next ip
        value = value & vbCrLf
        For is1 = 0 To NoofShot - 1
            ' The time column repeats the typed marker text, not Xdata(kx0).
            value = value & shotnumber(is1) & ", " & Textxmarker.Text
            For ip = 0 To Nplot - 1
                If FlagPlot(ip) Then value = value & ", " & Ydata(is1, ip, kx0)
            Next ip
            value = value & vbCrLf
        Next is1
        TextData.Text = value
        value = value
    End Sub
End Class
