Public Class FormOption
    Public IntervalShot As Integer '[s]
    Public IntervalPlot As Integer '[s]
    Public MaxAutoShot As Integer '[-]

    Public Class FormOptions
        Public IntervalShot As Integer '[s]
        Public IntervalPlot As Integer '[s]
        Public MaxAutoShot As Integer '[-]
    End Class

    Public ReadOnly Property FormOpt() As FormOptions
        Get
            ' Parses anew on each read; CInt rounds halves to even, so "2.5" gives 2. Empty or
            ' non-numeric text keeps the value the form was shown with.
            FormOpt = New FormOptions
            FormOpt.IntervalShot = If(IsNumeric(TextShotTimer.Text), CInt(TextShotTimer.Text), IntervalShot)
            FormOpt.IntervalPlot = If(IsNumeric(TextPlotTimer.Text), CInt(TextPlotTimer.Text), IntervalPlot)
            FormOpt.MaxAutoShot = If(IsNumeric(TextMaxAutoShot.Text), CInt(TextMaxAutoShot.Text), MaxAutoShot)
        End Get
    End Property


    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Close()
    End Sub

    Private Sub ButtonSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSet.Click
        Close()
    End Sub

    ''' <summary>
    ''' Set the public fields before showing the form, since they fill the boxes only here.
    ''' </summary>
    Private Sub FormOption_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextShotTimer.Text = CStr(IntervalShot)
        TextPlotTimer.Text = CStr(IntervalPlot)
        TextMaxAutoShot.Text = CStr(MaxAutoShot)
    End Sub
End Class
