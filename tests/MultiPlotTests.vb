Imports camacstub

''' <summary>
''' The Multi Plot window's jobs, on the window the main window opens for one shot: the signal
''' 0.1 t [V] in the upper panel and a constant 2 V in the lower one.
''' </summary>
Public Class MultiPlotTests
    ''' <summary>
    ''' The window that the constructor opens for shot 301; xUnit builds a new instance, and so a
    ''' new window, for every test.
    ''' </summary>
    Private ReadOnly plot As FormMPlot

    Public Sub New()
        ProgramFolder.Enter()
        ' A 16-bit module whose step is about 0.00015 V, well within the 0.001 default of Near.
        ShotWriter.WriteShot(Path.Combine(Data, "N00301"), 301, {New ShotWriter.AdcModule(1, 1, 13, 2)}, Function(c, s, ch, t) If(ch = 1, 0.1 * t, 2))
        Dim main As New pview
        main.Show()
        main.TextShot.Text = "301"
        main.TextSignals.Text = "1_1_1, 1, 0, -100, 0, 0" & vbLf & "1_1_2, 1, 0, -100, 0, 1"
        main.ButtonPlot.PerformClick()
        plot = OpenPlots().Single()
        ' Lets the window handle its pending messages before the tests read its fields.
        Application.DoEvents()
    End Sub

    Private Shared Sub Near(ByVal expected As Double, ByVal actual As Double, Optional ByVal tolerance As Double = 0.001)
        Assert.InRange(actual, expected - tolerance, expected + tolerance)
    End Sub

    Private Function Field(Of T)(ByVal name As String) As T
        ' A private instance field read by name; a wrong name makes GetField return Nothing and
        ' the call throw.
        Return DirectCast(GetType(FormMPlot).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(plot), T)
    End Function

    ''' <summary>
    ''' Puts the mouse where the window's handlers read the point (x, y) of panel iplot.
    ''' </summary>
    Private Sub PointAt(ByVal iplot As Integer, ByVal x As Single, ByVal y As Single)
        ' The panel's column offset plus the fraction of its x range times the panel width, e.g. x
        ' = 10 on 0 to 25 ms lies 0.4 of the width in.
        Dim px = Field(Of Integer())("xwoffset")(plot.Nx(iplot)) + (x - plot.x0(iplot)) / plot.dx(iplot) * Field(Of Single)("xwind")
        ' Screen y grows downward, so the fraction of the y range is taken away from the row
        ' offset.
        Dim py = Field(Of Integer())("ywoffset")(plot.Ny(iplot)) - (y - plot.y0(iplot)) / plot.dy(iplot) * Field(Of Single)("ywind")
        Cursor.Position = New Point(plot.Left + 3 + CInt(px), plot.Top + 45 + CInt(py))
    End Sub

    <Fact>
    Public Sub SaveWritesTheFirstShotAsText()
        Dim file = Path.Combine(Root, "saved.txt")
        plot.SaveFileDialog1.FileName = file
        Dim texts = WithDialogs(Sub() plot.MenuSave.PerformClick(),
                                Sub(f)
                                    If f.GetType().Name.Contains("MessageBox") Then f.Close() Else PressButton(f, "Save")
                                End Sub)
        ' A message that only the first shot is saved comes before the Save As dialog.
        Assert.Equal({"Save only SN301", "Save As"}, texts)
        Dim lines = IO.File.ReadAllLines(file)
        ' The header is kept exactly as the window writes it, "singals" included.
        Assert.Equal({"301", "2 singals", "2501 points from 0-25ms", "Time ,1_1_1,1_1_2"}, lines.Take(4))
        Assert.Equal(4 + 2501, lines.Length)
        Dim row = lines(4 + 1250).Split(","c)
        Assert.Equal(4, row.Length)
        Assert.Equal("12.5", row(0))
        Near(1.25, CDbl(row(1)))
        Near(2, CDbl(row(2)))
    End Sub

    <Fact>
    Public Sub CloseAndThePlotTimerCloseTheWindow()
        plot.MenuFileClose.PerformClick()
        Assert.True(plot.IsDisposed)

        Dim again As New FormMPlot
        ' A window with no panels; IntervalPlot 2 s must become a 2000 ms timer whose tick closes
        ' it.
        again.NoofShot = 1 : again.Nplot = 0 : again.IntervalPlot = 2
        again.Show()
        Assert.Equal(2000, again.TimerPlot.Interval)
        Raise(again, "TimerPlot_Tick")
        Assert.True(again.IsDisposed)
    End Sub

    <Fact>
    Public Sub ShowColorNamesEachShotsColour()
        ' One line per shot, each starting with CRLF.
        Assert.Equal({vbCrLf & "301:Black"}, WithDialogs(Sub() plot.Menucolor.PerformClick()))
    End Sub

    <Fact>
    Public Sub OptionSetNarrowsTheRangeRefusesAWiderOneAndKeepsTheMarker()
        Dim shown As String = Nothing
        WithDialogs(Sub() plot.MenuOption.PerformClick(),
                    Sub(f)
                        Dim o = DirectCast(f, FormPlotOption)
                        o.Textx0.Text = "5" : o.Textx1.Text = "20" : o.Textcharsize.Text = "10"
                        o.Textmargin.Text = "0.1, 0.05, 0.2, 0.05"
                        o.CheckGrid.Checked = False : o.CheckZero.Checked = False
                        o.Checkxmarker.Checked = True : o.Textxmarker.Text = "7"
                        o.ButtonSet.PerformClick()
                    End Sub)
        ' The narrower range reaches the start values and each panel, panel 1 included.
        Assert.Equal({5.0F, 20.0F, 5.0F, 20.0F, 10.0F}, {plot.x0init, plot.x1init, plot.x0(1), plot.x1(1), plot.charsize})
        Assert.Equal({0.1F, 0.05F, 0.2F, 0.05F}, {plot.xmargin0, plot.xmargin1, plot.ymargin0, plot.ymargin1})
        Assert.False(plot.flagGrid Or plot.flagZero)
        Assert.Equal(7.0F, Field(Of Single)("xmarker"))

        WithDialogs(Sub() plot.MenuOption.PerformClick(),
                    Sub(f)
                        Dim o = DirectCast(f, FormPlotOption)
                        shown = o.Textxmarker.Text
                        o.Textx0.Text = "0" : o.Textx1.Text = "25"
                        o.ButtonSet.PerformClick()
                    End Sub)
        ' The marker typed in the first dialog is shown again when the dialog next opens.
        Assert.Equal("7", shown)
        ' 0 to 25 is wider than 5 to 20, so the range stays.
        Assert.Equal({5.0F, 20.0F}, {plot.x0init, plot.x1init})

        ' Boxes that are not numbers keep what the window had.
        Dim typed = False
        Dim texts = WithDialogs(Sub() plot.MenuOption.PerformClick(),
                                Sub(f)
                                    If TypeOf f IsNot FormPlotOption Then
                                        f.Close()
                                    ElseIf Not typed Then
                                        ' The flag makes the boxes get filled only once, even if
                                        ' the callback sees the dialog again.
                                        typed = True
                                        Dim o = DirectCast(f, FormPlotOption)
                                        o.Textx0.Text = "" : o.Textcharsize.Text = "big" : o.Textmargin.Text = "a, b, c, d"
                                        ' BeginInvoke runs the click after the callback returns,
                                        ' so the error box opens as a form of its own, which the
                                        ' callback then closes.
                                        o.BeginInvoke(New Action(AddressOf o.ButtonSet.PerformClick))
                                    End If
                                End Sub)
        Assert.Contains("Error in margin ", texts)
        Assert.Equal({5.0F, 20.0F, 10.0F}, {plot.x0init, plot.x1init, plot.charsize})
        Assert.Equal({0.1F, 0.05F, 0.2F, 0.05F}, {plot.xmargin0, plot.xmargin1, plot.ymargin0, plot.ymargin1})
    End Sub

    <Fact>
    Public Sub PickUpListsTheSampleAtTheMarker()
        Dim rows As New List(Of String)
        WithDialogs(Sub() plot.MenuOption.PerformClick(),
                    Sub(f)
                        Dim o = DirectCast(f, FormPlotOption)
                        For Each t In {"5", "25"}
                            o.Textxmarker.Text = t
                            o.ButtonPickUp.PerformClick()
                            rows.Add(o.TextData.Text.Split({vbCrLf}, StringSplitOptions.None)(1))
                        Next
                        o.ButtonCancel.PerformClick()
                    End Sub)
        ' Marker 5 ms is sample 5 / 0.01 = 500, where 0.1 t gives 0.5; marker 25 ms is sample
        ' 2500.
        Near(0.5, plot.Ydata(0, 0, 500))
        Assert.Equal("301, 5, " & plot.Ydata(0, 0, 500) & ", " & plot.Ydata(0, 1, 500), rows(0))
        Assert.Equal("301, 25, " & plot.Ydata(0, 0, 2500) & ", " & plot.Ydata(0, 1, 2500), rows(1))
    End Sub

    <Fact>
    Public Sub TimeSliceShowsTheValuesAtTheMarkerAndFollowsTheArrowKeys()
        plot.MenuTimeSlice.PerformClick()
        Dim slice = Field(Of FormTimeSlice)("FMTS")
        Assert.True(slice.Visible)
        Near(0, slice.mdata(0, 0))
        Near(2, slice.mdata(0, 1))
        ' 2 % of 25 ms, then 10 % with Shift.
        Raise(plot, "FormMPlot_KeyDown", New KeyEventArgs(Keys.Right))
        ' 2 % of 25 ms is 0.5 ms, where 0.1 t gives 0.05.
        Near(0.05, slice.mdata(0, 0))
        Raise(plot, "FormMPlot_KeyDown", New KeyEventArgs(Keys.Right Or Keys.Shift))
        ' Shift moves another 2.5 ms to 3 ms, giving 0.3.
        Near(0.3, slice.mdata(0, 0))
    End Sub

    <Fact>
    Public Sub StatisticsOfAPanelOverItsRange()
        ' Puts the mouse in panel 0, so the key works on 1_1_1.
        PointAt(0, 10, 1)
        Raise(plot, "FormMPlot_KeyDown", New KeyEventArgs(Keys.M))
        Dim stat = Field(Of FormTimeSlice)("FMSTAT")
        Assert.Equal("Statistics 1_1_1", stat.FormTitle)
        ' 0.1 t at the 2500 samples after the range start, 0.01 to 25 ms: mean 0.0005 * 2501 and
        ' mean square 2501 * 5001 / 6 * 1e-6.
        Dim square = 2501 * 5001 / 6 * 0.000001
        ' Compared in order: range start, range end, sample count, mean, root of mean square,
        ' deviation, largest and smallest value.
        Dim values() As Double = {0, 25, 2500, 0.0005 * 2501, Math.Sqrt(square), Math.Sqrt(square - (0.0005 * 2501) ^ 2), 2.5, 0.001}
        For i = 0 To 7
            Near(values(i), stat.mdata(0, i), 0.002)
        Next
        PointAt(1, 10, 2)
        Raise(plot, "FormMPlot_KeyDown", New KeyEventArgs(Keys.S))
        Assert.Equal("Statistics 1_1_2", stat.FormTitle)
        Near(2, stat.mdata(0, 4))
        ' A constant 2 V gives root mean square 2 and deviation 0.
        Near(0, stat.mdata(0, 5))
    End Sub

    <Fact>
    Public Sub ZoomStepsBackOnDoubleClickAndRResetsThePanel()
        plot.MenuZoom.PerformClick()
        Assert.Equal("Zoom is On", plot.MenuZoom.Text)
        Dim mouse As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
        PointAt(0, 5.5, 0.5)
        Raise(plot, "FormMPlot_MouseDown", mouse)
        PointAt(0, 9.5, 0.9)
        Raise(plot, "FormMPlot_MouseUp", mouse)
        ' The dragged range 5.5 to 9.5 ends up as 5 to 10, only in panel 0, and its y range stops
        ' being automatic.
        Assert.Equal({5.0F, 10.0F}, {plot.x0(0), plot.x1(0)})
        Assert.False(plot.AutoYRange(0))
        Assert.Equal({0.0F, 25.0F}, {plot.x0(1), plot.x1(1)})

        Raise(plot, "FormMPlot_DoubleClick")
        ' A double click steps back to the full 0 to 25 ms.
        Assert.Equal({0.0F, 25.0F}, {plot.x0(0), plot.x1(0)})

        PointAt(0, 5.5, 0.5)
        Raise(plot, "FormMPlot_MouseDown", mouse)
        PointAt(0, 9.5, 0.9)
        Raise(plot, "FormMPlot_MouseUp", mouse)
        Raise(plot, "FormMPlot_KeyDown", New KeyEventArgs(Keys.R))
        Assert.Equal({0.0F, 25.0F}, {plot.x0(0), plot.x1(0)})
        ' R restores the full range and the automatic y range.
        Assert.True(plot.AutoYRange(0))

        ' A zoom in the margin right of the frame lies wholly after the last sample. The window
        ' moves left so that the margin is on the screen.
        plot.Left = -400
        PointAt(0, 25.3, 0.5)
        Raise(plot, "FormMPlot_MouseDown", mouse)
        PointAt(0, 26, 0.9)
        Raise(plot, "FormMPlot_MouseUp", mouse)
        Assert.True(plot.x0(0) > plot.Xdata(2500))
    End Sub

    <Fact>
    Public Sub HelpMenusShowTheirFiles()
        Dim menus = {plot.MenuHelpZoom, plot.MenuHelpTimeSlice, plot.MenuHelpStatistics, plot.MenuHelpKeys}
        Dim names = {"HelpZoom.txt", "HelpTimeSlice.txt", "HelpStatistics.txt", "HelpPlotKeys.txt"}
        For i = 0 To 3
            Dim shown As String = Nothing
            WithDialogs(Sub() menus(i).PerformClick(), Sub(f)
                                                            shown = DirectCast(f, FormHelp).TextHelp0.Text
                                                            f.Close()
                                                        End Sub)
            ' Each help window shows its file from the program folder, lines joined by CRLF with
            ' one after the last.
            Assert.Equal(String.Join(vbCrLf, File.ReadAllLines(Path.Combine(Prog, names(i)))) & vbCrLf, shown)
        Next
    End Sub
End Class
