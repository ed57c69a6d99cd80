Imports camacstub

''' <summary>
''' Drives the main window through its controls and checks the windows and dialogs that result;
''' every test first calls ProgramFolder.Enter.
''' </summary>
Public Class MainWindowTests
    Public Sub New()
        ProgramFolder.Enter()
    End Sub

    Private Shared Function Ramp(ByVal shot As Integer) As Func(Of Integer, Integer, Integer, Double, Double)
        ' Volts (shot - 100) × 0.1 + 0.02 × channel × t for every crate and station, so shot 101
        ' starts at 0.1 and 102 at 0.2.
        Return Function(crate, station, channel, t) (shot - 100) * 0.1 + 0.02 * channel * t
    End Function

    Private Shared Sub WriteRamp(ByVal shot As Integer)
        ' One module in crate 1, station 1 with two channels, read back under the codes 1_1_1 and
        ' 1_1_2.
        ShotWriter.WriteShot(Path.Combine(Data, "N" & Format(shot, "00000")), shot, {New ShotWriter.AdcModule(1, 1, 10, 2)}, Ramp(shot))
    End Sub

    Private Shared Function OpenMain(ByVal shots As String, ByVal signals As String) As pview
        Dim main As New pview
        main.Show()
        main.TextShot.Text = shots
        main.TextSignals.Text = signals
        Return main
    End Function

    Private Shared Sub Near(ByVal expected As Double, ByVal actual As Double, ByVal tolerance As Double)
        Assert.InRange(actual, expected - tolerance, expected + tolerance)
    End Sub

    <Fact>
    Public Sub PlotReadsEveryShotAndSignalOntoOneTimeBase()
        WriteRamp(101) : WriteRamp(102)
        ' The comment and blank lines are skipped, leaving two signals; the second has gain 2.
        Dim main = OpenMain("101,102", "; comment" & vbLf & "1_1_1, 1, 0, -100, 0, 0" & vbLf & vbLf & "1_1_2, 2, 0, -100, 0, 1")
        ' No message box may appear on a good plot.
        Assert.Empty(WithDialogs(Sub() main.ButtonPlot.PerformClick()))
        Dim plot = OpenPlots().Single()
        Assert.Equal({101, 102}, plot.shotnumber)
        Assert.Equal(2, plot.Nplot)
        Assert.Equal({1, 2}, {plot.Nxplot, plot.Nyplot})
        Assert.Equal({0, 1}, plot.Ny)
        Assert.Equal(2501, plot.Xdata.Length)
        ' The default time boxes give 0 to 25 ms in 0.01 ms steps: 2501 samples, 12.5 ms at index
        ' 1250.
        Near(12.5, plot.Xdata(1250), 0.0001)
        For is1 = 0 To 1
            For Each ix In {0, 1250, 2500}
                ' 0.002 covers the 12-bit step of 0.00244 V, whose rounding error is up to 0.0012.
                Near((is1 + 1) * 0.1 + 0.02 * plot.Xdata(ix), plot.Ydata(is1, 0, ix), 0.002)
                ' Gain 2 halves the reading of 1_1_2.
                Near(((is1 + 1) * 0.1 + 0.04 * plot.Xdata(ix)) / 2, plot.Ydata(is1, 1, ix), 0.002)
            Next
        Next
    End Sub

    <Fact>
    Public Sub SignalsOfOnePanelOverlayTheFirst()
        WriteRamp(101)
        Dim main = OpenMain("101", "1_1_1, 1, 0, -100, 1, 0" & vbLf & "1_1_2, 1, 0, -100, 0, 0" & vbLf & "1_1_2, 2, 0, -100, 1, 0")
        WithDialogs(Sub() main.ButtonPlot.PerformClick())
        Dim plot = OpenPlots().Single()
        Assert.Equal({2, 1}, {plot.Nxplot, plot.Nyplot})
        Assert.Equal({0, 0, 1}, plot.PlotOrder)
        Assert.Equal({0, 1, 0}, plot.PlotBase)
        Assert.Equal("1_1_1, 1_1_2", plot.TitleP(0))
    End Sub

    <Fact>
    Public Sub PlotReportsAnEmptyShotBoxAndAMissingShotFile()
        Dim main = OpenMain("", "1_1_1, 1, 0, -100, 0, 0")
        ' An empty Shot box gives only this message and opens no window.
        Assert.Equal({"Enter the shot numbers"}, WithDialogs(Sub() main.ButtonPlot.PerformClick()))
        Assert.Empty(OpenPlots())

        File.Delete(Path.Combine(Data, "N00109"))
        main.TextShot.Text = "109"
        Dim texts = WithDialogs(Sub() main.ButtonPlot.PerformClick())
        ' The one message names both the signal code and the missing file.
        Assert.Contains("1_1_1", Assert.Single(texts))
        Assert.Contains("N00109", texts(0))
    End Sub

    <Fact>
    Public Sub AutoPlotsTheNextShotOnceItsFileIsThere()
        WriteRamp(103)
        File.Delete(Path.Combine(Data, "N00104"))
        Dim main = OpenMain("103", "1_1_1, 1, 0, -100, 0, 0")
        WithDialogs(Sub() main.ButtonOption.PerformClick(),
                    Sub(f)
                        Dim opt = DirectCast(f, FormOption)
                        Assert.Equal({"30", "600", "10"}, {opt.TextShotTimer.Text, opt.TextPlotTimer.Text, opt.TextMaxAutoShot.Text})
                        ' A blank plot timer box leaves 600 s, as the later check shows, and a
                        ' maximum of 1 ends auto mode after one plot.
                        opt.TextShotTimer.Text = "5" : opt.TextPlotTimer.Text = "" : opt.TextMaxAutoShot.Text = "1"
                        opt.ButtonSet.PerformClick()
                    End Sub)
        main.CheckAuto.Checked = True
        Assert.Equal(5000, main.TimerShot.Interval)
        Assert.True(main.TimerShot.Enabled)

        ' Calls the handler directly instead of waiting five seconds.
        Raise(main, "TimerShot_Tick")
        Assert.Equal("103", main.TextShot.Text)
        ' File N00104 does not exist yet, so the tick must change nothing.
        Assert.Empty(OpenPlots())

        WriteRamp(104)
        Raise(main, "TimerShot_Tick")
        Assert.Equal("104", main.TextShot.Text)
        Assert.Equal({104}, OpenPlots().Single().shotnumber)
        Assert.Equal(600, OpenPlots().Single().IntervalPlot)
        ' Reaching the maximum clears the box, which also stops the timer.
        Assert.False(main.CheckAuto.Checked)
        Assert.False(main.TimerShot.Enabled)
    End Sub
End Class
