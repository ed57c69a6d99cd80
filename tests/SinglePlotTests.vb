''' <summary>
''' The FFT test window that the main window's FFT Test button opens, the Single Plot window and
''' the Eplot helpers that open it.
''' </summary>
Public Class SinglePlotTests
    Public Sub New()
        ' Windows from earlier tests are closed here, so the OpenForms lookups below find only
        ' this test's windows.
        ProgramFolder.Enter()
    End Sub

    Private Shared Function OpenFFT() As FormFFT
        Dim main As New pview
        main.Show()
        main.ButtonFFT.PerformClick()
        ' Single fails the test if the click opened no FFT window or more than one.
        Return Application.OpenForms.OfType(Of FormFFT).Single()
    End Function

    Private Shared Function Splot() As FormSPlot
        ' Last takes the plot opened most recently; Refresh and DoEvents let the pending paint run
        ' before the test reads its state.
        Dim f = Application.OpenForms.OfType(Of FormSPlot).Last()
        f.Refresh()
        Application.DoEvents()
        Return f
    End Function

    <Fact>
    Public Sub CamacSheetButtonReadsTheShippedSheet()
        Dim fft = OpenFFT()
        ' The button must read the sheet without showing any dialog.
        Assert.Empty(WithDialogs(Sub() fft.ButtonCamacSheet.PerformClick()))

        Dim sheet(100) As MagInfo
        Dim index As Integer = -1
        Assert.True(read_camac_sheet(Prog, sheet, "\camac_sheet.dat"))
        ' The search ignores case: op8 finds the entry named OP8.
        Assert.True(search_camac("op8", sheet, index))
        Assert.Equal({2, 1, 2}, {sheet(index).Crate, sheet(index).Station, sheet(index).Channel})
        Assert.False(search_camac("OP7", sheet, index))
        ' A failed search leaves index at the previous match.
        Assert.Equal("OP8", sheet(index).name)

        ' A blank line in the data part is passed over.
        File.WriteAllLines(Path.Combine(Root, "blank.dat"), {"!Data", "", "A,0,0,0,0,1,2,3,1,1,0,0", "", "B,0,0,0,0,4,5,6,1,1,0,0", ""})
        Assert.True(read_camac_sheet(Root, sheet, "/blank.dat"))
        ' The assertion covers the whole array, so after the read it holds exactly the two data
        ' lines and no blank ones.
        Assert.Equal({"A", "B"}, sheet.Select(Function(m) m.name))
    End Sub

    <Fact>
    Public Sub DoTestShowsTheSampledSine()
        OpenFFT().DoTest.PerformClick()
        Dim f = Splot()
        Assert.True(f.Visible)
        Assert.Equal(121.0F, f.Xdata(121))
        ' Each value is computed in single precision, with the same casts as the plot.
        Assert.Equal(CSng(Math.Sin(121 * CSng(Math.Sqrt(2)))), f.Ydata(121))
    End Sub

    <Fact>
    Public Sub ReplotSaveZoomAndBackUseTheRangeBoxes()
        Dim x = Enumerable.Range(0, 11).Select(Function(i) CSng(i)).ToArray()
        Eplot1(x, x.Select(Function(v) v * v).ToArray(), "square")
        Dim f = Splot()
        Assert.Equal({"0", "10", "0", "100"}, {f.boxx0.Text, f.boxx1.Text, f.boxy0.Text, f.boxy1.Text})

        f.boxx0.Text = "2" : f.boxx1.Text = "6" : f.boxy0.Text = "0" : f.boxy1.Text = "40"
        f.Replot.PerformClick()
        ' Replot turns AutoRange off and takes the four boxes as the range.
        Assert.False(f.AutoRange)
        Assert.Equal({2.0F, 6.0F, 0.0F, 40.0F}, {f.Rangex0, f.Rangex1, f.Rangey0, f.Rangey1})

        f.Save.PerformClick()
        Dim desktop = Path.Combine(Root, "C:", "Documents and Settings", "plotuser", "デスクトップ")
        Dim lines = File.ReadAllLines(Path.Combine(desktop, "square.txt"))
        Dim numbers = lines.Select(Function(l) l.Split({" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries).Select(Function(v) CSng(v)).ToArray()).ToArray()
        Assert.Equal({2.0F, 6.0F}, numbers(0))
        ' After the range line come only the points with x from 2 to 6, each with its square.
        Assert.Equal(Enumerable.Range(2, 5).Select(Function(i) New Single() {i, i * i}), numbers.Skip(1))
        ' Without the Desktop folder Save says so.
        Directory.Delete(desktop, True)
        Assert.StartsWith("Cannot save ", Assert.Single(WithDialogs(Sub() f.Save.PerformClick())))
        Directory.CreateDirectory(desktop)

        ' Two clicks at a quarter and at three quarters of the box zoom to 3..5 and 10..30.
        For Each fraction In {0.25, 0.75}
            ' Maps the fraction onto the plot box: 0.25 lands on x = 2 + 0.25 * 4 = 3 and y = 0.25
            ' * 40 = 10; 0.75 lands on 5 and 30.
            Dim e As New MouseEventArgs(MouseButtons.Left, 1, CInt(f.Width * (0.125 + fraction * 5 / 6)), CInt(f.Height * (0.8 - fraction * 2 / 3)), 0)
            Raise(f, "FormSPlot_MouseDown", e)
        Next
        ' Pixel positions are rounded to integers, so the range is compared after rounding.
        Assert.Equal({3.0F, 5.0F, 10.0F, 30.0F}, {f.Rangex0, f.Rangex1, f.Rangey0, f.Rangey1}.Select(Function(v) CSng(Math.Round(v))))
        f.Back.PerformClick()
        Assert.Equal({2.0F, 6.0F, 0.0F, 40.0F}, {f.Rangex0, f.Rangex1, f.Rangey0, f.Rangey1})

        Eplot1(x, x, "line")
        Dim g = Splot()
        g.Back.PerformClick()
        ' Back without an earlier zoom widens 0..10 by half its span on each side.
        Assert.Equal({-5.0F, 15.0F}, {g.Rangex0, g.Rangex1})

        ' A series of more than 50001 points is drawn.
        Dim many = Enumerable.Range(0, 60000).Select(Function(i) CSng(i)).ToArray()
        Eplot1(many, many, "many")
        Dim h = Splot()
        ' Painting 60000 points must complete without an exception.
        Raise(h, "FormSPlot_Paint", New PaintEventArgs(h.CreateGraphics(), h.ClientRectangle))
    End Sub

    <Fact>
    Public Sub HelpersLeaveTheirArraysAndFlagsInASinglePlot()
        Dim x() As Single = {0, 1, 2, 3}
        Dim y() As Single = {1, 2, 3, 4}
        Dim z(3, 4) As Single
        For i = 0 To 3
            For k = 0 To 4
                ' The values form a bowl with its lowest point at i = 1.5, k = 2.
                z(i, k) = (i - 1.5F) ^ 2 + (k - 2) ^ 2
            Next
        Next

        Eplot3(x, y, x, y, "curves")
        Dim f = Splot()
        Assert.True(f.FlagYdata2 And f.FlagYdata3 And Not f.FlagYdata4)
        ' Same checks that the plot keeps the caller's array, not a copy.
        Assert.Same(x, f.Ydata2)

        Eplot2Error(x, y, x, x, y, "errors")
        f = Splot()
        Assert.True(f.FlagErrorbar And f.FlagYdata2)
        Assert.Same(x, f.dYdata)
        ' A second series with error bars may be shorter than the first.
        Dim shorter() As Single = {0, 1}
        f.Xdata2 = shorter : f.Ydata2 = shorter : f.dYdata2 = shorter
        ' The paint handler must cope with the shorter second series.
        Raise(f, "FormSPlot_Paint", New PaintEventArgs(f.CreateGraphics(), f.ClientRectangle))

        Profile1(x, z, "cut")
        f = Splot()
        ' The cut is the middle column k = 2, so the values are (i - 1.5)^2: 2.25, 0.25, 0.25,
        ' 2.25.
        Assert.Equal({2.25F, 0.25F, 0.25F, 2.25F}, f.Ydata)

        Eplot2D1(x, y, z, "contour")
        f = Splot()
        Assert.True(f.Flag2D And f.AutoRange2D)
        Assert.Same(z, f.Zdata)
        ' A contour plot is set to 30 levels.
        Assert.Equal(30, f.nlevels)
    End Sub
End Class
