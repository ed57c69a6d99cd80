' Draws a grid of line plots for several shots on one form and lets the user zoom, undo zooms,
' move a time marker and open time-slice and statistics windows. The caller fills the public
' fields (counts, cell layout, ranges, data, titles) before the form loads. Load then builds the
' zoom history from the initial ranges and creates the Graphics object that every drawing routine
' uses. Paint lays out the cells and calls DrawAPlot for each plot in index order. DrawAPlot draws
' the grid, frame and tick labels for base plots, then draws every shot's curve through PlotCurve,
' which maps data to pixels and clips to the plot window. Mouse, key and menu handlers change the
' per-plot ranges and redraw only the affected cell through ClearAPlot and DrawMPlot.
Imports System.Math
Imports VB = Microsoft.VisualBasic
Public Class FormMPlot
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shot identifiers, one per curve set; shot i is drawn in the colour ChangePenColor gives
    ''' index i.
    ''' </summary>
    Public shotnumber() As Integer
    Public NoofShot As Integer
    ''' <summary>
    ''' Nplot is the number of plots; Nxplot and Nyplot are the number of cell columns and rows that
    ''' MakePlotArea divides the client area into.
    ''' </summary>
    Public Nplot As Integer
    Public Nxplot As Integer
    Public Nyplot As Integer
    ''' <summary>
    ''' Margins are fractions of one cell: xmargin0 is the left gap, xmargin1 the right, ymargin0
    ''' the bottom gap below the window and ymargin1 the top.
    ''' </summary>
    Public xmargin0 As Single
    Public xmargin1 As Single
    Public ymargin0 As Single
    Public ymargin1 As Single
    ''' <summary>
    ''' Full x range of the data, used as the reset target for the R key, the bound for the marker
    ''' and the limit for new ranges from the options dialog.
    ''' </summary>
    Public x0init As Single
    Public x1init As Single
    ''' <summary>
    ''' Current data range shown by each plot; dx and dy hold the spans that PlotCurve, PlotGrid and
    ''' Findxy divide by, so they must be refreshed whenever x0, x1, y0 or y1 change.
    ''' </summary>
    Public x0() As Single
    Public x1() As Single
    Public y0() As Single
    Public y1() As Single
    Public dx() As Single
    Public dy() As Single
    ''' <summary>
    ''' Column and row of the cell each plot occupies; several plots may share a cell and are then
    ''' drawn on top of each other.
    ''' </summary>
    Public Nx(), Ny() As Integer
    ''' <summary>
    ''' Zero marks a base plot that draws its own grid, frame and labels; any other value marks an
    ''' overlay that copies the range of PlotBase(i) and uses it to choose a dash style.
    ''' </summary>
    Public PlotOrder() As Integer
    Public PlotBase() As Integer
    ''' <summary>
    ''' Xdata holds the shared sample positions; Ydata is indexed (shot, plot, sample) and must have
    ''' as many samples as Xdata.
    ''' </summary>
    Public Xdata() As Single
    Public Ydata(,,) As Single
    Public FlagPlot() As Boolean
    Public AutoYRange() As Boolean
    Public Grid As Boolean
    Public FlagTitle As Boolean
    Public Title(), Xtitle(), Ytitle(), TitleP() As String
    Public charsize As Single
    Public flagGrid, flagZero As Boolean
    ''' <summary>
    ''' Timer interval in seconds, converted to milliseconds in Load.
    ''' </summary>
    Public IntervalPlot As Integer
    Public locationx As Integer
    Public locationy As Integer

    ''' <summary>
    ''' Pixel size of one cell (xarea, yarea) and of the inner plot window after the margins (xwind,
    ''' ywind), all set by MakePlotArea.
    ''' </summary>
    Private xarea As Single
    Private yarea As Single
    Private xwind As Single
    Private ywind As Single
    ''' <summary>
    ''' Per column and row pixel offsets: xaoffset is the left edge of the cell, xwoffset the left
    ''' edge of the window, yaoffset the bottom of the cell and ywoffset the bottom of the window.
    ''' </summary>
    Private xwoffset() As Integer
    Private ywoffset() As Integer
    Private xaoffset() As Integer
    Private yaoffset() As Integer

    Private mdata(,) As Single
    Private xmarker As Single
    Private flagxmarker As Boolean
    Private flagTimeSlice As Boolean
    Private flagstat As Boolean
    Private flagclosing As Boolean
    ''' <summary>
    ''' Colour names in the same order as the pens in ChangePenColor, so the window title and the
    ''' colour message match the drawn curves.
    ''' </summary>
    Private colorarr() As String = New String() {"Black", "Red", "Blue", "D.Green", "Orange", "SkyBlue"}
    Private startdir As String

    ''' <summary>
    ''' Mouse-down position and the plot and data point under it; xmouse0 and ymouse0 are reset to
    ''' zero after use, so MouseUp ignores a release that has no matching press.
    ''' </summary>
    Private xmouse0, ymouse0, iplot0 As Integer
    Private xpoint0, ypoint0 As Single
    Private graphicsOne As Graphics

    Private FMTS As New FormTimeSlice
    Private FMSTAT As New FormTimeSlice

    ''' <summary>
    ''' Zoom history indexed (plot, which limit 0=x0 1=x1 2=y0 3=y1, depth), with the newest entry
    ''' at depth 0; Load redimensions it to Nplot plots and nhist levels.
    ''' </summary>
    Private xyhist(11, 3, 5) As Single
    Private nhist As Integer = 5
    Private flagMouse As Boolean = False

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ''' <summary>
    ''' Splits the given pixel size into equal cells and places the inner window in each. Example:
    ''' width 800, Nxplot 2, xmargin0 0.1, xmargin1 0.05 gives xarea 400, xwind 340, xaoffset 0 and
    ''' 400, and xwoffset 40 and 440.
    ''' </summary>
    Private Sub MakePlotArea(ByVal xwidth As Integer, ByVal ywidth As Integer)
        xarea = Round(xwidth / Nxplot)
        yarea = Round(ywidth / Nyplot)
        xwind = xarea * (1 - xmargin0 - xmargin1)
        ywind = yarea * (1 - ymargin0 - ymargin1)
        ReDim xwoffset(Nxplot - 1), ywoffset(Nyplot - 1)
        ReDim xaoffset(Nxplot - 1), yaoffset(Nyplot - 1)
        Dim ixx, iyy As Integer
        For ixx = 0 To Nxplot - 1
            xaoffset(ixx) = CInt(ixx * xarea)
            xwoffset(ixx) = CInt(xaoffset(ixx) + xarea * xmargin0)
        Next
        For iyy = 0 To Nyplot - 1
            ' The y offsets point to the bottom of each cell, because screen y grows downward and
            ' data y is drawn upward from there.
            yaoffset(iyy) = CInt((iyy + 1) * yarea)
            ywoffset(iyy) = CInt(yaoffset(iyy) - yarea * ymargin0)
        Next
    End Sub

    ''' <summary>
    ''' Builds the window title from each shot and its colour, recomputes the layout from the
    ''' visible area of graphicsOne, and redraws every plot in index order so that base plots
    ''' refresh their ranges before later overlays copy them.
    ''' </summary>
    Private Sub FormMPlot_Paint(ByVal sender As Object, ByVal e As _
            System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Set in OnClosing so that a paint arriving while the form closes does not draw.
        If flagclosing Then Exit Sub
        Dim text1 As String = CStr(shotnumber(0)) + "(" + colorarr(0) + ")"
        Dim i, ixwidth, iywidth As Integer
        For i = 1 To NoofShot - 1
            text1 = text1 + ", " + CStr(shotnumber(i)) + "(" + colorarr(i Mod 6) + ")"
        Next i
        Text = "View " + text1
        ixwidth = graphicsOne.VisibleClipBounds.Width
        iywidth = graphicsOne.VisibleClipBounds.Height
        MakePlotArea(ixwidth, iywidth)
        For i = 0 To Nplot - 1
            DrawAPlot(i)
        Next i
    End Sub

    ''' <summary>
    ''' Draws one polyline in plot iplot. A data point (x, y) maps to pixel x0plot + xwind*(x-x0)/dx
    ''' and y0plot - ywind*(y-y0)/dy. XClip only limits the sample indices to those CheckXrange
    ''' finds in the x range; YClip clips each segment against the window's top (ymin) and bottom
    ''' (y0plot).
    ''' </summary>
    Private Sub PlotCurve(ByVal iplot As Integer, ByVal xarr() As Single, ByVal _
                          yarr() As Single, ByVal XClip As Boolean, ByVal _
                          YClip As Boolean, ByVal myPen As Pen, _
                          ByRef graphicsOne As Graphics)
        '--- XClip is true if we check xclipping
        '---PlotRangeの中でもっとも簡単なものを作る　bounce no tameni

        myPen.Width = 1
        Dim ix, ix0, ix1 As Integer
        Dim x0plot As Single = xwoffset(Nx(iplot))
        Dim y0plot As Single = ywoffset(Ny(iplot))
        ' ymin is the top pixel row of the window, because screen y decreases upward.
        Dim ymin As Single = y0plot - ywind
        Dim x0p0, xu_dx, dx0, dy0, xp_, xyp, xyp_ As Single
        Dim y1p0, yp_, y0p0, xp0, yp0 As Single
        Dim n1, n2 As Single
        Dim ds, ys, us_ds As Single
        Dim us1, usp As Single
        Dim flagout0, flagout As Boolean

        x0p0 = x0(iplot)
        dx0 = dx(iplot)
        y0p0 = y0(iplot)
        dy0 = dy(iplot)
        y1p0 = y0p0 + dy0
        xu_dx = xwind / dx0
        us_ds = ywind / dy0

        ' Without x clipping every point of xarr is used, which DrawFrame needs for its
        ' five-corner outline.
        If XClip = False Then
            ix0 = 0
            ix1 = UBound(xarr)
        Else
            If CheckXrange(iplot, xarr, ix0, ix1) = False Then Exit Sub
        End If


        ' xp_ and xyp carry the previous pixel point; the first segment starts and ends on the
        ' same point, so it draws nothing visible.
        xp_ = x0plot + xu_dx * (xarr(ix0) - x0p0)
        xyp = y0plot - us_ds * (yarr(ix0) - y0p0)
        If xyp <= y0plot And xyp >= ymin Then
            flagout0 = False
        Else
            flagout0 = True
        End If
        If YClip = False Then
            For ix = ix0 To ix1
                xp0 = x0plot + xu_dx * (xarr(ix) - x0p0)
                yp0 = y0plot - us_ds * (yarr(ix) - y0p0)            '---system coodunate
                graphicsOne.DrawLine(myPen, xp_, xyp, xp0, yp0)
                xp_ = xp0
                xyp = yp0
            Next
        Else

            ' Each segment falls into one of four cases: both ends inside (draw), entering (move
            ' the previous end onto the crossed edge first), leaving (draw to the crossed edge) or
            ' both outside. In the last case only a segment that crosses from below the window to
            ' above it, or the reverse, is drawn.
            For ix = ix0 To ix1
                xp0 = x0plot + xu_dx * (xarr(ix) - x0p0)
                yp0 = y0plot - us_ds * (yarr(ix) - y0p0)      '---system coodunate
                If yp0 <= y0plot And yp0 >= ymin Then
                    flagout = False
                    If flagout0 Then
                        ' Entering: the previous point lay below the bottom edge if its pixel y is
                        ' larger, so the crossing is on y0plot; otherwise it is on ymin. Example:
                        ' previous (10,120), current (20,100), y0plot 110 gives us1 10, usp 10 and
                        ' x = (10*10+20*10)/20 = 15.
                        If xyp > yp0 Then
                            us1 = xyp - y0plot
                            usp = y0plot - yp0
                            xp_ = (xp_ * usp + xp0 * us1) / (xyp - yp0)
                            xyp = y0plot
                        Else
                            us1 = ymin - xyp
                            usp = yp0 - ymin
                            xp_ = (xp_ * usp + xp0 * us1) / (yp0 - xyp)
                            xyp = ymin
                        End If
                    End If
                    graphicsOne.DrawLine(myPen, xp_, xyp, xp0, yp0)
                Else
                    flagout = True

                    If flagout0 Then
                        n1 = 0
                        n2 = 0
                        ' Both ends outside on opposite sides: yp_/n1 take the point above the
                        ' window and xyp_/n2 the point below, so both crossings can be
                        ' interpolated. n1 and n2 stay zero when both ends lie on the same side,
                        ' and then nothing is drawn.
                        If xyp > y0plot And yp0 < ymin Then
                            yp_ = yp0
                            n1 = xp0
                            xyp_ = xyp
                            n2 = xp_
                        ElseIf yp0 > y0plot And xyp < ymin Then
                            yp_ = xyp
                            n1 = xp_
                            xyp_ = yp0
                            n2 = xp0
                        End If

                        If n1 <> 0 And n2 <> 0 Then
                            us1 = xyp_ - y0plot
                            usp = y0plot - yp_
                            n2 = (n2 * usp + n1 * us1) / (xyp_ - yp_)
                            xyp_ = y0plot
                            us1 = ymin - yp_
                            usp = xyp_ - ymin
                            n1 = (n1 * usp + n2 * us1) / (xyp_ - yp_)
                            yp_ = ymin
                            graphicsOne.DrawLine(myPen, n1, yp_, n2, xyp_)
                        End If
                    Else
                        n1 = 0 : n2 = 0

                        ' Leaving: the current point is below the window when its pixel y exceeds
                        ' y0plot, and above it when its pixel y is less than ymin. The segment is
                        ' cut at that edge by the same linear interpolation.
                        If yp0 > y0plot Then
                            usp = yp0 - y0plot
                            us1 = y0plot - xyp
                            ds = (xp_ * usp + xp0 * us1) / (yp0 - xyp)
                            ys = y0plot
                            graphicsOne.DrawLine(myPen, xp_, xyp, ds, ys)

                        ElseIf yp0 < ymin Then
                            usp = ymin - yp0
                            us1 = xyp - ymin
                            ds = (xp_ * usp + xp0 * us1) / (xyp - yp0)
                            ys = ymin
                            graphicsOne.DrawLine(myPen, xp_, xyp, ds, ys)
                        End If
                    End If
                End If

                ' The current point becomes the previous one, and its inside/outside state carries
                ' into the next segment.
                xp_ = xp0
                xyp = yp0
                flagout0 = flagout
            Next
        End If
    End Sub

    ''' <summary>
    ''' Draws light grey grid lines at each interior tick of both axes. The end points come from
    ''' MakeGridData as consecutive pairs, which are mapped to pixels the same way PlotCurve maps
    ''' data.
    ''' </summary>
    Private Sub PlotGrid(ByVal iplot As Integer, ByVal unitx As Single, ByVal unity As Single, ByRef graphicsOne As Graphics)
        Dim i, ic, xp, xp1, yp, yp1 As Integer
        Dim x0p, xu_dx, dx0, y0p, dy0, yp_dy As Single
        ' Fixed buffers of 201 values, so the x and y grid lines together must fit in 100 pairs.
        ' MakeGridData shrinks the buffers to the points it actually wrote.
        Dim gridx(200), gridy(200) As Single
        Dim npGrid As Integer

        Dim myPen As New Pen(Color.LightGray)
        myPen.Width = 1
        myPen.Color = Color.LightGray

        Dim x0plot As Integer = xwoffset(Nx(iplot))
        Dim y0plot As Integer = ywoffset(Ny(iplot))

        x0p = x0(iplot) : dx0 = dx(iplot) : y0p = y0(iplot) : dy0 = dy(iplot)

        npGrid = MakeGridData(x0(iplot), x1(iplot), y0(iplot), y1(iplot), unitx, unity, gridx, gridy)
        i = 0
        ' npGrid is the last index, not the count. For k pairs it is 2k-1, so the loop runs k
        ' times.
        For ic = 0 To (npGrid - 1) / 2
            xu_dx = (gridx(i) - x0p) / dx0
            yp_dy = (gridy(i) - y0p) / dy0
            xp = x0plot + xwind * xu_dx
            yp = y0plot - ywind * yp_dy
            i += 1
            xu_dx = (gridx(i) - x0p) / dx0
            yp_dy = (gridy(i) - y0p) / dy0
            xp1 = x0plot + xwind * xu_dx
            yp1 = y0plot - ywind * yp_dy
            graphicsOne.DrawLine(myPen, xp, yp, xp1, yp1)
            i += 1
        Next
    End Sub


    ''' <summary>
    ''' Draws a dashed horizontal line across the whole window at data y = 0, only when 0 lies
    ''' between y0 and y0 + dy.
    ''' </summary>
    Private Sub PlotZero(ByVal iplot As Integer, ByRef graphicsOne As Graphics)
        Dim xp, xp1, yp, yp1 As Integer
        Dim xu_dx, y0p, dy0, yp_dy As Single

        Dim myPen As New Pen(Color.Black)
        myPen.Width = 1
        myPen.Color = Color.Black
        myPen.DashStyle = Drawing2D.DashStyle.Dash

        Dim x0plot As Integer = xwoffset(Nx(iplot))
        Dim y0plot As Integer = ywoffset(Ny(iplot))

        y0p = y0(iplot) : dy0 = dy(iplot)
        xu_dx = 0.0 : yp_dy = -y0p / dy0
        If y0p > 0.0 Or y0p / dy0 < -1 Then Exit Sub
        xp = x0plot + xwind * xu_dx
        yp = y0plot - ywind * yp_dy
        xu_dx = 1.0 : yp_dy = -y0p / dy0
        xp1 = x0plot + xwind * xu_dx
        yp1 = y0plot - ywind * yp_dy
        graphicsOne.DrawLine(myPen, xp, yp, xp1, yp1)

    End Sub


    ''' <summary>
    ''' Draws a dotted magenta vertical line at xmarker on the form's own Graphics, skipping plots
    ''' whose x range does not contain the marker.
    ''' </summary>
    Private Sub Plotxmarker(ByVal iplot As Integer)
        Dim xp, xp1, yp, yp1 As Integer
        Dim x0p, xu_dx, dx0 As Single

        Dim myPen As New Pen(Color.Black)
        myPen.Width = 1
        myPen.Color = Color.Magenta
        myPen.DashStyle = Drawing2D.DashStyle.Dot

        Dim x0plot As Integer = xwoffset(Nx(iplot))
        Dim y0plot As Integer = ywoffset(Ny(iplot))

        x0p = x0(iplot) : dx0 = dx(iplot)
        xu_dx = (xmarker - x0p) / dx0
        If xu_dx < 0.0 Or xu_dx > 1.0 Then Exit Sub
        xp = x0plot + xwind * xu_dx : yp1 = y0plot
        xp1 = xp : yp = y0plot - ywind
        graphicsOne.DrawLine(myPen, xp, yp1, xp1, yp)

    End Sub

    ''' <summary>
    ''' Converts the plot's x range into sample indices, assuming evenly spaced samples with step
    ''' (last - first) / (count - 1). Example: 101 samples from 0 to 100 and a range of 10.4 to 50
    ''' give istart 11 and istop 50. Returns False when the range lies entirely after or before the
    ''' data.
    ''' </summary>
    Private Function CheckXrange(ByVal iplot As Integer, ByVal xarr() As Single, _
                ByRef istart As Integer, ByRef istop As Integer) As Boolean

        Dim ix1 As Integer
        Dim ydouble As Double

        ix1 = UBound(xarr) : ydouble = (xarr(ix1) - xarr(0)) / ix1
        istart = (x0(iplot) - xarr(0)) / ydouble + 1
        If istart < 0 Then istart = 0
        If istart > ix1 Then Return False
        istop = (x1(iplot) - xarr(0)) / ydouble
        If istop < 0 Then Return False
        If istop > ix1 Then istop = ix1
        Return True
    End Function

    ''' <summary>
    ''' Draws the window outline as a closed five-point path in data coordinates. The path goes
    ''' through PlotCurve without clipping, so it lands exactly on the window edges.
    ''' </summary>
    Private Sub DrawFrame(ByVal iplot As Integer, ByRef graphicsOne As Graphics)

        Dim mPen As Pen
        Dim xarr() As Single = New Single() {x0(iplot), x1(iplot), x1(iplot), x0(iplot), x0(iplot)}
        Dim yarr() As Single = New Single() {y0(iplot), y0(iplot), y1(iplot), y1(iplot), y0(iplot)}
        mPen = New Pen(Color.Black)   '--- if necessary graph frame
        Call PlotCurve(iplot, xarr, yarr, False, False, mPen, graphicsOne)
    End Sub

    ''' <summary>
    ''' Finds the y extremes over every shot and sample of all plots whose PlotBase is iplot. This
    ''' is how auto range makes a base plot fit its overlays too.
    ''' </summary>
    Private Sub Findminmax2(ByVal iplot As Integer, ByRef ymin As Single, _
                                                    ByRef ymax As Single)
        Dim ip, iy, ix As Integer

        ymin = Ydata(0, iplot, 0) : ymax = ymin
        For ip = 0 To Nplot - 1

            If PlotBase(ip) <> iplot Then Continue For
            For iy = 0 To NoofShot - 1
                For ix = 0 To UBound(Xdata)

                    If ymin > Ydata(iy, ip, ix) Then ymin = Ydata(iy, ip, ix)
                    If ymax < Ydata(iy, ip, ix) Then ymax = Ydata(iy, ip, ix)
                Next ix
            Next iy
        Next ip
    End Sub

    ''' <summary>
    ''' Draws one plot. A base plot may first set its y range from the data, then rounds both ranges
    ''' to tick units with RangeAdj and draws its decorations. An overlay instead copies the range
    ''' of its base. Each shot's curve is then drawn with its shot colour and the plot's dash style.
    ''' </summary>
    Private Sub DrawAPlot(ByVal iplot As Integer)
        If FlagPlot(iplot) = False Then Exit Sub
        Dim ix, i As Integer
        Dim unitx, unity As Single
        Dim yarr(UBound(Xdata)) As Single
        Dim myPen As New Pen(Color.Empty)

        If PlotOrder(iplot) = 0 Then

            For ix = 0 To UBound(Xdata)
                yarr(ix) = Ydata(0, iplot, ix)
            Next
            ' Auto range also overwrites every y history slot, so a later undo cannot bring back a
            ' y range from before the refit.
            If AutoYRange(iplot) = True Then
                Dim ymax, ymin As Single
                Call Findminmax2(iplot, ymin, ymax)
                y0(iplot) = ymin
                y1(iplot) = ymax
                For i = 0 To nhist - 1
                    xyhist(iplot, 2, i) = y0(iplot)
                    xyhist(iplot, 3, i) = y1(iplot)
                Next
            End If
            ' RangeAdj widens x0..x1 and y0..y1 in place to whole tick units, so dx and dy must be
            ' recomputed after it.
            unitx = RangeAdj(x0(iplot), x1(iplot))
            dx(iplot) = x1(iplot) - x0(iplot)
            unity = RangeAdj(y0(iplot), y1(iplot))
            dy(iplot) = y1(iplot) - y0(iplot)
            If flagGrid Then Call PlotGrid(iplot, unitx, unity, graphicsOne)
            If flagZero Then Call PlotZero(iplot, graphicsOne)
            If flagxmarker Then Call Plotxmarker(iplot)
            Call DrawFrame(iplot, graphicsOne)
            Call DrawTitle(iplot, graphicsOne)
            Call DrawYnumber(iplot, unity, graphicsOne)
            Call DrawXnumber(iplot, unitx, graphicsOne)
        Else
            x0(iplot) = x0(PlotBase(iplot))
            x1(iplot) = x1(PlotBase(iplot))
            dx(iplot) = dx(PlotBase(iplot))
            y0(iplot) = y0(PlotBase(iplot))
            y1(iplot) = y1(PlotBase(iplot))
            dy(iplot) = dy(PlotBase(iplot))
        End If
        For i = 0 To NoofShot - 1
            For ix = 0 To UBound(Xdata)
                yarr(ix) = Ydata(i, iplot, ix)
            Next
            Call ChangePenColor(i, myPen)
            Call ChangePenDash(PlotOrder(iplot), myPen)
            Call PlotCurve(iplot, Xdata, yarr, True, True, myPen, graphicsOne)
        Next
        myPen.Dispose()
    End Sub

    ''' <summary>
    ''' Redraws a plot and every other plot in the same cell, so that overlays reappear after
    ''' ClearAPlot has erased the cell.
    ''' </summary>
    Private Sub DrawMPlot(ByVal iplot As Integer)
        Dim i As Integer

        Call DrawAPlot(iplot)
        If Nplot = 1 Then Exit Sub
        For i = 0 To Nplot - 1
            If i = iplot Then Continue For
            If Nx(i) = Nx(iplot) And Ny(i) = Ny(iplot) Then
                Call DrawAPlot(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the whole cell white, margins and labels included. yaoffset is the cell bottom, so
    ''' subtracting yarea gives its top.
    ''' </summary>
    Private Sub ClearAPlot(ByVal iplot As Integer)
        Dim x0p, y0p, xsize, ysize As Single

        Dim myBrush As New SolidBrush(Color.White)
        x0p = xaoffset(Nx(iplot))
        y0p = yaoffset(Ny(iplot)) - yarea
        xsize = xarea : ysize = yarea
        graphicsOne.FillRectangle(myBrush, x0p, y0p, xsize, ysize)
    End Sub

    ''' <summary>
    ''' The index wraps every six shots. The order matches colorarr.
    ''' </summary>
    Private Sub ChangePenColor(ByVal i As Integer, ByRef mypen As Pen)
        Select Case i Mod 6
            Case 0
                mypen.Color = Color.Black
            Case 1
                mypen.Color = Color.Red
            Case 2
                mypen.Color = Color.Blue
            Case 3
                mypen.Color = Color.DarkGreen
            Case 4
                mypen.Color = Color.Orange
            Case 5
                mypen.Color = Color.SkyBlue
            Case Else
                mypen.Color = Color.Black
        End Select
    End Sub

    ''' <summary>
    ''' Chooses the dash style from the plot's PlotOrder, wrapping every five, so a base plot (order
    ''' 0) is solid.
    ''' </summary>
    Private Sub ChangePenDash(ByVal iy As Integer, ByRef mypen As Pen)
        Select Case iy Mod 5
            Case 0
                mypen.DashStyle = Drawing2D.DashStyle.Solid
            Case 1
                mypen.DashStyle = Drawing2D.DashStyle.Dot
            Case 2
                mypen.DashStyle = Drawing2D.DashStyle.Dash
            Case 3
                mypen.DashStyle = Drawing2D.DashStyle.DashDot
            Case 4
                mypen.DashStyle = Drawing2D.DashStyle.DashDotDot
            Case Else
                mypen.DashStyle = Drawing2D.DashStyle.Solid
        End Select
    End Sub

    ''' <summary>
    ''' Writes the plot title at the window's left edge, a fixed 12 * 1.4 pixels above its top.
    ''' </summary>
    Private Sub DrawTitle(ByVal iplot As Integer, ByRef graphicsOne As Graphics)
        Dim ixx, iyy As Integer
        Dim ixp, iyp As Integer
        Dim mfont As New Font("Arial", charsize * 1.5)
        Dim mBrush As New SolidBrush(Color.Black)

        ixx = Nx(iplot) : iyy = Ny(iplot)
        Dim ycor As Single = 1.4
        ixp = xwoffset(ixx) + xwind * 0#
        iyp = CInt(ywoffset(iyy) - ywind - 12 * ycor)
        graphicsOne.DrawString(TitleP(iplot), mfont, mBrush, ixp, iyp)
    End Sub

    ''' <summary>
    ''' Writes one y label per tick in the cell's left margin, from y0 up to y1 in steps of unity.
    ''' Example: range 0..1 with unity 0.2 gives no = 5 and labels 0, 0.2, ... 1, placed every
    ''' ywind/5 pixels.
    ''' </summary>
    Private Sub DrawYnumber(ByVal iplot As Integer, ByVal unity As Single, ByRef graphicsOne As Graphics)
        Dim mfont As New Font("Arial", charsize)
        Dim mBrush As New SolidBrush(Color.Black)
        Dim ixp, iyp, ip, no As Integer
        Dim ixx, iyy As Integer
        Dim yval As Single
        Dim ycor As Single = 1.1

        ixx = Nx(iplot) : iyy = Ny(iplot)
        ixp = xaoffset(ixx) + charsize * 0.8 * ycor
        no = Round((y1(iplot) - y0(iplot)) / unity)
        For ip = 0 To no
            iyp = ywoffset(iyy) - Round(ywind / no * ip) - charsize * 0.5 * ycor
            yval = y0(iplot) + unity * ip
            ' Rounds each label to a thousandth of the tick unit, which removes the error built up
            ' by adding unity repeatedly in single precision.
            yval = unity / 1000 * Round(yval / unity * 1000)
            yval = AdjCharLength(yval)
            graphicsOne.DrawString(yval, mfont, mBrush, ixp, iyp)
        Next
    End Sub

    ''' <summary>
    ''' Tries to shorten the printed form of a Single to fewer than 8 characters. It first
    ''' multiplies by 1.0000001 up to five times, then, starting again from the input, divides up to
    ''' five times. The first value whose text is short enough is returned. Text of exactly 8
    ''' characters is left alone, and if neither direction succeeds the value divided five times is
    ''' returned.
    ''' </summary>
    Private Function AdjCharLength(ByVal value As Single) As Single
        Dim str1 As String
        Dim counterX, meantl As Integer
        Dim factor As Double
        Dim value1 As Single
        counterX = 0
        str1 = CStr(value)
        meantl = 8
        factor = 1.0000001
        value1 = value
        If str1.Length > meantl Then
            For counterX = 0 To 4
                value1 = value1 * factor
                str1 = CStr(value1)
                If str1.Length < meantl Then GoTo 10
            Next counterX
        End If
        value1 = value
        If str1.Length > meantl Then
            For counterX = 0 To 4
                value1 = value1 / factor
                str1 = CStr(value1)
                If str1.Length < meantl Then GoTo 10
            Next counterX
        End If
10:     Return value1
    End Function

    ''' <summary>
    ''' Writes one x label per tick just above the cell bottom, from x0 to x1 in steps of unitx,
    ''' with the same rounding and shortening as the y labels.
    ''' </summary>
    Private Sub DrawXnumber(ByVal iplot As Integer, ByVal unitx As Single, ByRef graphicsOne As Graphics)
        Dim mfont As New Font("Arial", charsize)
        Dim mBrush As New SolidBrush(Color.Black)
        Dim ixp, iyp, ip, no As Integer
        Dim ixx, iyy As Integer
        Dim xval As Single
        Dim ycor As Single = 1.1

        ixx = Nx(iplot) : iyy = Ny(iplot)
        iyp = yaoffset(iyy) - charsize * 1.2 * ycor
        no = Round((x1(iplot) - x0(iplot)) / unitx)

        For ip = 0 To no
            ixp = xwoffset(ixx) + Round(xwind / no * ip) - charsize * 1 * ycor
            xval = x0(iplot) + unitx * ip
            xval = unitx / 1000 * Round(xval / unitx * 1000)
            xval = AdjCharLength(xval)
            graphicsOne.DrawString(xval, mfont, mBrush, ixp, iyp)
        Next ip
    End Sub

    ''' <summary>
    ''' Rounds the range x0..x1 in place outward to a tick unit and returns that unit. The unit is
    ''' 0.2, 0.5, 1 or 2 times a power of ten, chosen from the fractional part of log10 of the span.
    ''' Example: 3..28 has span 25, whose mantissa 2.5 is at most 3, so the unit is 5 and the range
    ''' becomes 0..30.
    ''' </summary>
    Private Function RangeAdj(ByRef x0 As Single, ByRef x1 As Single) As Single
        Dim xd, xwork, xE, unitx As Single
        ' Reversed limits are swapped, so a zoom dragged right-to-left or bottom-to-top still
        ' gives a valid range.
        If x1 < x0 Then
            xwork = x0
            x0 = x1
            x1 = xwork
        End If
        ' A zero span would make the logarithm fail, so it is widened by 10% of |x0|, or to 0..1
        ' when x0 is 0.
        If x1 = x0 Then
            If x0 <> 0.0 Then
                x1 = x0 + Abs(x0) * 0.1
            Else
                x1 = 1.0
            End If
        End If
        xd = x1 - x0
        xE = Log(xd, 10)
        xwork = xE - Int(xE)
        If xwork <= Log(1.2, 10) Then
            unitx = 0.2 * 10 ^ Int(xE)
        ElseIf xwork <= Log(3.0, 10) Then
            unitx = 0.5 * 10 ^ Int(xE)
        ElseIf xwork <= Log(6.0, 10) Then
            unitx = 10 ^ Int(xE)
        Else
            unitx = 2.0 * 10 ^ Int(xE)
        End If
        ' Adding 0.99 before Int rounds the top limit up unless it lies within 0.01 unit above a
        ' multiple. Int floors the bottom limit, negative values included.
        x1 = unitx * Int(x1 / unitx + 0.99)
        x0 = unitx * Int(x0 / unitx)
        Return unitx
    End Function

    ''' <summary>
    ''' Writes only the first shot to a text file: three header lines, a column header of plot
    ''' titles, then one line per sample with the x value followed by each plot's value in "E"
    ''' format.
    ''' </summary>
    Private Sub MenuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSave.Click
        Dim stri As String
        MessageBox.Show("Save only SN" + CStr(shotnumber(0)))
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then

            Dim fname As String = SaveFileDialog1.FileName
            Dim filenumber As Integer = FreeFile()
            Dim ix, iy, i As Integer
            FileOpen(filenumber, fname, OpenMode.Output)
            PrintLine(filenumber, CStr(shotnumber(0)))
            PrintLine(filenumber, CStr(Nplot) + " singals")
            PrintLine(filenumber, _
            CStr(UBound(Xdata) + 1) + " points from " + _
            CStr(x0init) + "-" + _
            CStr(x1init) + "ms")
            stri = "Time "
            For i = 0 To Nplot - 1
                stri = stri + "," + Title(i)
            Next i
            PrintLine(filenumber, stri)
            For ix = 0 To UBound(Xdata)
                stri = ", "
                For iy = 0 To Nplot - 1
                    stri = stri + VB.Format(Ydata(0, iy, ix), "E") + ", "
                Next iy
                PrintLine(filenumber, CStr(Xdata(ix)) + stri)
            Next ix
            FileClose(filenumber)

        End If
    End Sub

    ''' <summary>
    ''' Builds end-point pairs for the grid: one vertical line at each interior x tick from y0 to
    ''' y1, then one horizontal line at each interior y tick from x0 to x1. Returns the last index
    ''' written, which is -1 when there are no interior ticks.
    ''' </summary>
    Private Function MakeGridData(ByVal x0 As Single, ByVal x1 As Single, ByVal y0 As Single, ByVal _
y1 As Single, ByVal unitx As Single, ByVal unity As Single, ByRef XGrid() As Single, ByRef YGrid() As Single) As Integer

        Dim i As Integer
        Dim ix As Integer = 0
        For i = 1 To CInt(Round((x1 - x0) / unitx) - 1)
            XGrid(ix) = x0 + unitx * i : YGrid(ix) = y0
            ix += 1
            XGrid(ix) = XGrid(ix - 1) : YGrid(ix) = y1
            ix += 1
        Next i
        For i = 1 To CInt(Round((y1 - y0) / unity) - 1)
            XGrid(ix) = x0 : YGrid(ix) = y0 + unity * i
            ix += 1
            XGrid(ix) = x1 : YGrid(ix) = YGrid(ix - 1)
            ix += 1
        Next i
        Dim ipoint As Integer = ix - 1
        ReDim Preserve XGrid(ipoint)
        ReDim Preserve YGrid(ipoint)
        Return ipoint
    End Function

    Private Sub FormMPlot_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        TimerPlot.Start()
    End Sub



    ''' <summary>
    ''' Opens the options dialog with the current settings and data. On OK it applies font size,
    ''' margins, grid, zero line and marker. All plots are reset to the chosen x range, which is
    ''' accepted only if both ends lie inside the current full range.
    ''' </summary>
    Private Sub MenuOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOption.Click
        Dim PlotOpt As FormPlotOption.PlotOption

        Dim fmPlotOpt As New FormPlotOption
        fmPlotOpt.x0old = x0init
        fmPlotOpt.x1old = x1init
        fmPlotOpt.charsizeold = charsize
        fmPlotOpt.xm0old = xmargin0 : fmPlotOpt.xm1old = xmargin1
        fmPlotOpt.ym0old = ymargin0 : fmPlotOpt.ym1old = ymargin1
        fmPlotOpt.flagGridold = flagGrid
        fmPlotOpt.flagZeroold = flagZero
        fmPlotOpt.flagxmarkerold = flagxmarker
        fmPlotOpt.xmarkerold = xmarker

        fmPlotOpt.shotnumber = shotnumber
        fmPlotOpt.NoofShot = NoofShot
        fmPlotOpt.Nplot = Nplot
        fmPlotOpt.Xdata = Xdata
        fmPlotOpt.Ydata = Ydata
        fmPlotOpt.FlagPlot = FlagPlot
        fmPlotOpt.Title = Title

        Dim reply As DialogResult = fmPlotOpt.ShowDialog(Me)
        If reply = DialogResult.Cancel Then Exit Sub

        If reply = DialogResult.OK Then
            Dim i As Integer
            Dim ix As Integer
            PlotOpt = fmPlotOpt.PlotOpt
            charsize = PlotOpt.charsize
            If PlotOpt.x0 >= x0init And PlotOpt.x0 <= x1init Then
                If PlotOpt.x1 >= x0init And PlotOpt.x1 <= x1init Then
                    x0init = PlotOpt.x0
                    x1init = PlotOpt.x1
                End If
            End If
            For i = 0 To Nplot - 1
                x0(i) = x0init : x1(i) = x1init : dx(i) = x1init - x0init
            Next i
            xmargin0 = PlotOpt.xmargin0
            xmargin1 = PlotOpt.xmargin1
            ymargin0 = PlotOpt.ymargin0
            ymargin1 = PlotOpt.ymargin1
            ix = Width
            Dim iy As Integer = Height
            ' The layout is rebuilt here from the form size. Paint recomputes it again from the
            ' visible clip bounds.
            MakePlotArea(ix, iy)
            flagGrid = PlotOpt.flagGrid
            flagZero = PlotOpt.flagZero
            flagxmarker = PlotOpt.flagxmarker
            xmarker = PlotOpt.xmarker
        End If

    End Sub

    ''' <summary>
    ''' Runs after the caller has set the public fields. It needs Nplot, NoofShot and the x0..y1
    ''' arrays to size and fill the zoom history, and it creates graphicsOne, which Paint and every
    ''' drawing routine use.
    ''' </summary>
    Private Sub FormMPlot_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ChDir("C:\Program Files (x86)\pview")
        Catch ex As IO.DirectoryNotFoundException
            ChDir("C:\Program Files\pview")
        End Try
        ' startdir is where the help-menu handlers look for their text files.
        startdir = CurDir()

        xmouse0 = 0
        ymouse0 = 0

        ReDim xyhist(Nplot - 1, 3, nhist - 1)

        ReDim mdata(NoofShot - 1, Nplot - 1)
        Call SetHist()

        graphicsOne = CreateGraphics()
        Me.Location = New Point(locationx, locationy)
        xmarker = x0init
        flagTimeSlice = False
        flagstat = False
        flagclosing = False
        ' IntervalPlot is in seconds; the timer takes milliseconds.
        TimerPlot.Interval = IntervalPlot * 1000
        MenuZoom.Text = "Zoom is Off"
    End Sub

    ''' <summary>
    ''' Returns the lowest-index plot whose cell contains the given form point, or -1 when no plot
    ''' occupies that cell.
    ''' </summary>
    Private Function FindPlotWindow(ByVal xmouse As Integer, ByVal ymouse As Integer) As Integer
        Dim ix, ixx, iyy As Integer
        ixx = CInt((Int(xmouse / xarea)))
        iyy = CInt((Int(ymouse / yarea)))

        For ix = 0 To Nplot - 1
            If ixx = Nx(ix) And iyy = Ny(ix) Then Return ix
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns the plot under the point and, when the point lies in its window or within 5% of the
    ''' window size outside it, sets xpoint and ypoint to the data coordinates there. Otherwise
    ''' xpoint and ypoint keep the caller's values while the plot index is still returned.
    ''' </summary>
    Private Function Findxy(ByVal xmouse As Integer, _
                            ByVal ymouse As Integer, _
                            ByRef xpoint As Single, _
                            ByRef ypoint As Single) As Integer

        Dim ixx, iyy, iplot, ix, iy As Integer
        Dim xp, yp, xFW, yFW As Single
        ixx = CInt((Int(xmouse / xarea)))
        iyy = CInt((Int(ymouse / yarea)))
        iplot = FindPlotWindow(xmouse, ymouse)
        ix = Width : iy = Height
        If iplot >= 0 Then
            xp = xmouse - xwoffset(ixx) : yp = ywoffset(iyy) - ymouse
            xFW = xp / xwind : yFW = yp / ywind
            If xFW >= -0.05 And xFW <= 1.05 And yFW >= -0.05 And yFW <= 1.05 Then
                xpoint = x0(iplot) + xFW * dx(iplot)
                ypoint = y0(iplot) + yFW * dy(iplot)
            End If
        End If
        Return iplot

    End Function

    Private Sub Menucolor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menucolor.Click
        Dim i As Integer
        Dim messa As String = ""
        For i = 0 To NoofShot - 1
            messa = messa + vbCrLf + CStr(shotnumber(i)) + ":" + colorarr(i Mod 6)
        Next
        MessageBox.Show(messa, "Color")

    End Sub

    Private Sub TimerPlot_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerPlot.Tick
        Call Close()
    End Sub

    Private Sub MenuFileClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFileClose.Click
        Call Close()
    End Sub

    ''' <summary>
    ''' When zoom is on, records the start corner of a zoom box and marks it with a violet cross.
    ''' The screen position is converted with the same fixed offsets used in MouseUp, DoubleClick
    ''' and KeyDown, so all of them agree with Findxy.
    ''' </summary>
    Private Sub FormMPlot_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If MenuZoom.Text = "Zoom is On" Then
            xmouse0 = sender.MousePosition.X - Left - 3
            ymouse0 = sender.MousePosition.Y - Top - 45

            iplot0 = Findxy(xmouse0, ymouse0, xpoint0, ypoint0)
            If iplot0 >= 0 Then
                Dim zoomPen As New Pen(Color.Violet)
                With Me
                    graphicsOne.DrawLine(zoomPen, xmouse0 - 10, ymouse0, xmouse0 + 10, ymouse0)
                    graphicsOne.DrawLine(zoomPen, xmouse0, ymouse0 - 10, xmouse0, ymouse0 + 10)
                    flagMouse = True
                End With
            Else
                MenuZoom.Text = "Zoom is On"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Completes a zoom when the release lands in the same plot as the press and at least 2 pixels
    ''' away (horizontal plus vertical). The old range is pushed onto the history, the two corners
    ''' become the new range, and the cell is redrawn.
    ''' </summary>
    Private Sub FormMPlot_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If MenuZoom.Text = "Zoom is Off" Then Exit Sub
        If xmouse0 <= 0 Or ymouse0 <= 0 Or iplot0 < 0 Then Exit Sub
        Dim xmouse, ymouse As Integer
        Dim iplot As Integer
        Dim xpoint, ypoint As Single

        xmouse = sender.MousePosition.X - Left - 3
        ymouse = sender.MousePosition.Y - Top - 45
        iplot = Findxy(xmouse, ymouse, xpoint, ypoint)
        ' Releasing over a different plot cancels the drag and switches zoom off.
        If iplot0 <> iplot Then
            MenuZoom.Text = "Zoom is Off"
            Exit Sub
        End If

        Dim zoomPen As New Pen(Color.Magenta)
        With Me
            graphicsOne.DrawLine(zoomPen, xmouse - 10, ymouse, xmouse + 10, ymouse)
            graphicsOne.DrawLine(zoomPen, xmouse, ymouse - 10, xmouse, ymouse + 10)
        End With
        If iplot0 = iplot And _
           Abs(xmouse - xmouse0) + Abs(ymouse - ymouse0) >= 2 Then

            Call PutHist("x0", iplot0, x0(iplot0))
            Call PutHist("x1", iplot0, x1(iplot0))
            Call PutHist("y0", iplot0, y0(iplot0))
            Call PutHist("y1", iplot0, y1(iplot0))

            x0(iplot0) = xpoint0
            x1(iplot0) = xpoint
            y0(iplot0) = ypoint0
            y1(iplot0) = ypoint
            xmouse0 = 0 : ymouse0 = 0
            ' Auto range is turned off so DrawAPlot keeps the dragged y limits instead of
            ' refitting them.
            AutoYRange(iplot0) = False
            Call ClearAPlot(iplot0)
            Call DrawMPlot(iplot0)

        End If

    End Sub

    ''' <summary>
    ''' Undoes one zoom step for the plot under the cursor. It pops each limit from the history,
    ''' rounds it with RangeAdj and redraws the cell with its overlays.
    ''' </summary>
    Private Sub FormMPlot_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        Dim ix, iy As Single

        xmouse0 = sender.MousePosition.X - Left - 3
        ymouse0 = sender.MousePosition.Y - Top - 45
        iplot0 = Findxy(xmouse0, ymouse0, xpoint0, ypoint0)

        xmouse0 = 0 : ymouse0 = 0
        If iplot0 < 0 Then Exit Sub

        Call GetHist("x0", iplot0, x0(iplot0))
        Call GetHist("x1", iplot0, x1(iplot0))
        ix = RangeAdj(x0(iplot0), x1(iplot0))
        dx(iplot0) = x1(iplot0) - x0(iplot0)
        AutoYRange(iplot0) = False
        Call GetHist("y0", iplot0, y0(iplot0))
        Call GetHist("y1", iplot0, y1(iplot0))
        iy = RangeAdj(y0(iplot0), y1(iplot0))
        dy(iplot0) = y1(iplot0) - y0(iplot0)
        Call ClearAPlot(iplot0)
        Call DrawMPlot(iplot0)
    End Sub

    ''' <summary>
    ''' Pushes a value onto the history of one limit. Older entries move one slot deeper and the
    ''' oldest is dropped. A name other than x0, x1 or y0 is stored as y1.
    ''' </summary>
    Private Sub PutHist(ByVal dataname As String, ByVal iplot As Integer, ByVal data As Single)
        Dim ip, id As Integer
        If dataname.Trim = "x0" Then
            id = 0
        ElseIf dataname.Trim = "x1" Then
            id = 1
        ElseIf dataname.Trim = "y0" Then
            id = 2
        Else
            id = 3
        End If
        For ip = nhist - 1 To 1 Step -1
            xyhist(iplot, id, ip) = xyhist(iplot, id, ip - 1)
        Next ip
        xyhist(iplot, id, 0) = data
    End Sub

    ''' <summary>
    ''' Pops the newest value of one limit and shifts the rest up. The deepest slot keeps its value,
    ''' so with five levels, repeated undos stop changing once they reach the oldest stored range.
    ''' </summary>
    Private Sub GetHist(ByVal dataname As String, ByVal iplot As Integer, ByRef data As Single)
        Dim ip, id As Integer
        If dataname.Trim = "x0" Then
            id = 0
        ElseIf dataname.Trim = "x1" Then
            id = 1
        ElseIf dataname.Trim = "y0" Then
            id = 2
        Else
            id = 3
        End If
        data = xyhist(iplot, id, 0)
        For ip = 1 To nhist - 1
            xyhist(iplot, id, ip - 1) = xyhist(iplot, id, ip)
        Next ip
    End Sub

    ''' <summary>
    ''' Fills every history level with the current ranges, so an undo before any zoom returns to the
    ''' starting range.
    ''' </summary>
    Private Sub SetHist()
        Dim ip, id As Integer
        For ip = 0 To Nplot - 1
            For id = 0 To nhist - 1
                xyhist(ip, 0, id) = x0(ip)
                xyhist(ip, 1, id) = x1(ip)
                xyhist(ip, 2, id) = y0(ip)
                xyhist(ip, 3, id) = y1(ip)
            Next id
        Next ip
    End Sub

    Private Sub MenuHelpZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpZoom.Click
        Dim FMHelp As New FormHelp
        FMHelp.filename = startdir + "\HelpZoom.txt"
        FMHelp.ShowDialog(Me)
    End Sub


    ''' <summary>
    ''' Opens the time-slice window once and fills it with every shot's value of every plot at the
    ''' sample nearest the marker. The sample index is the marker's offset from Xdata(0) divided by
    ''' FindDelta(Xdata) and rounded. The window grows by 104 pixels per shot and 17 per plot.
    ''' </summary>
    Private Sub MenuTimeSlice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTimeSlice.Click
        Dim x, i, it As Integer

        If flagTimeSlice = True Then Exit Sub
        flagxmarker = True
        With FMTS
            .SetBounds(Left + Width, Top, 96 + 104 * NoofShot, 56 + 17 * Nplot)
            .Noofshot = NoofShot
            .Nplot = Nplot
            .FormTitle = "Time Slice"
            ReDim .shotnumber(NoofShot - 1)
            ReDim .mdata(NoofShot - 1, Nplot - 1)
            ReDim .title(Nplot - 1)
            For it = 0 To NoofShot - 1
                .shotnumber(it) = shotnumber(it)
            Next it
            x = Round((xmarker - Xdata(0)) / FindDelta(Xdata))
            For i = 0 To Nplot - 1
                Call Plotxmarker(i)
                .title(i) = Title(i)
                For it = 0 To NoofShot - 1
                    .mdata(it, i) = Ydata(it, i, x)
                Next
            Next i
            .Show() : .WriteData(xmarker) : flagTimeSlice = True
            Focus()
        End With
    End Sub

    ''' <summary>
    ''' Left and Right move the marker by 2% of the full x range, Shift makes the step five times
    ''' larger and Control one fifth (Control wins when both are held). The marker is clamped to the
    ''' full range, every plot is redrawn, and the time-slice values are refreshed. M or S shows
    ''' statistics for the plot under the cursor; R resets that plot to the full x range with auto
    ''' y.
    ''' </summary>
    Private Sub FormMPlot_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim xinc As Single
        Dim i, it, ip, xgpos, ygpos, iplot, ipoint As Integer
        Dim xpoint, ypoint As Single

        If e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then

            xinc = 1
            If e.Shift = True Then xinc = 5.0
            If e.Control = True Then xinc = 0.2
            If e.KeyCode = Keys.Right Then
                xmarker = xmarker + (x1init - x0init) * 0.02 * xinc
            End If
            If e.KeyCode = Keys.Left Then
                xmarker = xmarker - (x1init - x0init) * 0.02 * xinc
            End If
            If xmarker < x0init Then xmarker = x0init
            If xmarker > x1init Then xmarker = x1init
            flagxmarker = True
            For i = 0 To Nplot - 1
                ' Only base plots clear their cell, so overlays are drawn on top of their freshly
                ' drawn base instead of erasing it.
                If PlotOrder(i) = 0 Then Call ClearAPlot(i)
                Call DrawAPlot(i)
                Plotxmarker(i)
            Next i
            If flagTimeSlice = True Then
                it = Round((xmarker - Xdata(0)) / FindDelta(Xdata))
                For i = 0 To Nplot - 1
                    For ip = 0 To NoofShot - 1
                        FMTS.mdata(ip, i) = Ydata(ip, i, it)
                    Next ip
                Next i
                FMTS.ReWriteData(xmarker) : Me.Focus()
            End If
        End If

        If e.KeyCode = Keys.M Or e.KeyCode = Keys.S Then
            xgpos = sender.MousePosition.X - Left - 3
            ygpos = sender.MousePosition.Y - Top - 45

            iplot = Findxy(xgpos, ygpos, xpoint, ypoint)
            If iplot >= 0 Then Call ShowMStatistics(iplot)

        End If
        If e.KeyCode = Keys.R Then
            xgpos = sender.MousePosition.X - Left - 3
            ygpos = sender.MousePosition.Y - Top - 45
            ipoint = Findxy(xgpos, ygpos, xpoint, ypoint)
            xmouse0 = 0 : ymouse0 = 0
            If ipoint < 0 Then Exit Sub
            AutoYRange(ipoint) = True
            x0(ipoint) = x0init : x1(ipoint) = x1init
            dx(ipoint) = x1init - x0init
            Call ClearAPlot(ipoint)
            Call DrawMPlot(ipoint)
        End If
    End Sub

    ''' <summary>
    ''' Shows statistics for a plot and then for each other plot in the same cell.
    ''' </summary>
    Private Sub ShowMStatistics(ByVal iplot As Integer)
        Dim ip As Integer
        Call ShowStatistics(iplot)
        For ip = 0 To Nplot - 1
            If ip = iplot Then Continue For
            If Nx(iplot) = Nx(ip) And Ny(iplot) = Ny(ip) Then
                Call ShowStatistics(ip)
            End If
        Next ip
    End Sub

    ''' <summary>
    ''' Computes statistics for the plot's visible x range and loads them into the shared statistics
    ''' window, one column per shot and one row per quantity. Each plot's window is offset by 6
    ''' pixels per plot index.
    ''' </summary>
    Private Sub ShowStatistics(ByVal iplot As Integer)
        Dim ip, nelements As Integer
        nelements = 8
        Dim sdata(NoofShot - 1, nelements - 1) As Single
        Dim titlea(nelements - 1) As String

        If flagstat = True Then
            FMSTAT.Hide()
        End If

        If CalStatistics(iplot, nelements, titlea, sdata) = False Then Exit Sub

        With FMSTAT
            .SetBounds(Left + Width + iplot * 6, Top + iplot * 6, _
               96 + 104 * NoofShot, 56 + 17 * nelements)
            .Noofshot = NoofShot
            .Nplot = Nplot
            .FormTitle = "Statistics " + Title(iplot)
            ReDim .shotnumber(NoofShot - 1)
            ReDim .mdata(NoofShot - 1, nelements - 1)
            ReDim .title(nelements - 1)
            For ip = 0 To NoofShot - 1
                .shotnumber(ip) = shotnumber(ip)
            Next
            ' iplot is reused here as the row index; the plot index has already been used for the
            ' bounds and the title.
            For iplot = 0 To nelements - 1
                .title(iplot) = titlea(iplot)
                For ip = 0 To NoofShot - 1
                    .mdata(ip, iplot) = sdata(ip, iplot)
                Next
            Next
            .Show() : .WriteData(0) : flagstat = True
            Focus()
        End With
    End Sub

    ''' <summary>
    ''' Fills titlea and sdata with eight rows per shot: range limits, number of samples, average,
    ''' rms, standard deviation, maximum and minimum over the samples CheckXrange finds in the
    ''' plot's x range. Returns False when that range has no samples.
    ''' </summary>
    Private Function CalStatistics(ByVal iplot As Integer, _
              ByVal nelements As Integer, _
              ByRef titlea() As String, _
              ByRef sdata(,) As Single) As Boolean

        Dim ymax, ymin, yar, yave, yrms As Single
        Dim yarr() As Single
        Dim ip, ix, ix0, ix1 As Integer

        If CheckXrange(iplot, Xdata, ix0, ix1) = False Then Return False
        ReDim yarr(ix1 - ix0)
        ReDim sdata(NoofShot - 1, nelements - 1)
        ReDim titlea(nelements - 1)
        titlea(0) = "Start[ms]"
        titlea(1) = "Stop[ms]"
        titlea(2) = "Points"
        titlea(3) = "Average"
        titlea(4) = "rms"
        titlea(5) = "std. dev."
        titlea(6) = "Max Value"
        titlea(7) = "Min Value"

        For ip = 0 To NoofShot - 1
            For ix = ix0 To ix1
                yarr(ix - ix0) = Ydata(ip, iplot, ix)
            Next ix
            Call Statistics(yarr, yave, yrms, yar, ymax, ymin)
            sdata(ip, 0) = x0(iplot)
            sdata(ip, 1) = x1(iplot)
            sdata(ip, 2) = ix1 - ix0 + 1
            sdata(ip, 3) = yave
            sdata(ip, 4) = yrms
            sdata(ip, 5) = yar
            sdata(ip, 6) = ymax
            sdata(ip, 7) = ymin
        Next ip

        Return True

    End Function

    ''' <summary>
    ''' Uses the population forms: rms = sqrt(mean of y^2) and standard deviation = sqrt(mean of y^2
    ''' - mean^2), with the difference clamped at 0 so rounding cannot give a negative square root.
    ''' Example: 1, 2, 3 gives average 2, rms 2.160 and standard deviation 0.816.
    ''' </summary>
    Private Sub Statistics(ByVal yarr() As Single, _
        ByRef ave As Single, _
        ByRef rms As Single, _
        ByRef stdev As Single, _
        ByRef maxv As Single, _
        ByRef minv As Single)
        '=======================================================================
        'ydata の配列データの統計処理を行う
        Dim i As Integer
        Dim n As Integer = UBound(yarr) + 1
        Dim yarr_sum, yarr2_sum As Double
        yarr_sum = 0.0
        yarr2_sum = 0.0
        For i = 0 To n - 1
            yarr_sum = yarr_sum + yarr(i)
            yarr2_sum = yarr2_sum + yarr(i) ^ 2
        Next i
        ave = yarr_sum / n
        rms = Sqrt(yarr2_sum / n)
        stdev = Sqrt(Max(yarr2_sum / n - ave ^ 2, 0))
        maxv = yarr(0) : minv = maxv
        ' ElseIf is enough because max and min both start at the first sample, so a new sample can
        ' raise only one of them.
        For i = 1 To n - 1
            If yarr(i) > maxv Then
                maxv = yarr(i)
            ElseIf yarr(i) < minv Then
                minv = yarr(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Marks the form as closing so Paint stops drawing, and closes any time-slice or statistics
    ''' window it opened.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        flagclosing = True
        If flagTimeSlice = True Then FMTS.Close()
        If flagstat = True Then FMSTAT.Close()
    End Sub

    Private Sub MenuHelpTimeSlice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpTimeSlice.Click
        Dim FMHelp As New FormHelp
        FMHelp.filename = startdir + "\HelpTimeSlice.txt"
        FMHelp.ShowDialog(Me)
    End Sub

    Private Sub MenuHelpStatistics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpStatistics.Click
        Dim FMHelp As New FormHelp
        FMHelp.filename = startdir + "\HelpStatistics.txt"
        FMHelp.ShowDialog(Me)
    End Sub
    Private Sub MenuHelpKeys_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpKeys.Click
        Dim FMHelp As New FormHelp
        FMHelp.filename = startdir + "\HelpPlotKeys.txt"
        FMHelp.ShowDialog(Me)
    End Sub

    Private Sub MenuReplot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuReplot.Click
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' The menu text itself is the zoom state; MouseDown and MouseUp compare it against these exact
    ''' strings.
    ''' </summary>
    Private Sub MenuZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuZoom.Click
        If MenuZoom.Text = "Zoom is On" Then
            MenuZoom.Text = "Zoom is Off"
        Else
            MenuZoom.Text = "Zoom is On"
        End If

    End Sub
End Class
