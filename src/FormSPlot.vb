' A Windows form that plots up to four X-Y series, optionally with vertical error bars, or the
' contour lines of one or two gridded Z arrays, and lets the user zoom with the mouse. On every
' paint, Plot0 settles the range: from the data when AutoRange is set, otherwise from the Range
' fields. It rounds that range outward with RangeAdj, writes it into the four range boxes and
' draws the grid and frame, and the same range then goes to Plot1D0, Plot1D0plus or Plot2D0. All
' drawing uses one linear map: the x range runs across the form from 1/8 of its width over 5/6 of
' it, and the y range runs upward from 0.8 of its height over 2/3 of it. Painting and the mouse
' share state through the range boxes. Clicks are turned back into data coordinates from the box
' values, and Replot, Expand and Back copy the boxes into the Range fields, clear AutoRange and
' call Refresh to repaint. The public data arrays and flags are only read here, so they must be
' set before the form paints.
Option Explicit On 
Imports System.Math

Public Class FormSPlot
    '
    Private FlagExpand As Integer
    '
    Private boxx0old As Single
    Private boxx1old As Single
    Private boxy0old As Single
    Private boxy1old As Single

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    '

    'Data
    Public Xdata() As Single
    ''' <summary>
    ''' Each XdataN is paired with YdataN point by point, and conversion indexes Y by the X index,
    ''' so every Y array must be at least as long as its X array.
    ''' </summary>
    Public Xdata2() As Single
    Public Xdata3() As Single
    Public Xdata4() As Single
    Public Ydata() As Single
    Public Ydata2() As Single
    Public Ydata3() As Single
    Public Ydata4() As Single
    ''' <summary>
    ''' These are error-bar half-widths, one per Y point. Plot1D0plus draws a bar from Y+dY to Y-dY,
    ''' so each dY array needs at least the length of its Y array.
    ''' </summary>
    Public dYdata() As Single
    Public dYdata2() As Single
    Public dYdata3() As Single
    Public dYdata4() As Single

    ''' <summary>
    ''' In 2D mode Zdata(i, k) is the value at (Xdata(i), Ydata(k)), and Zdata2 works the same way
    ''' on Xdata2 and Ydata2. The first bound must reach UBound of the X array and the second that
    ''' of the Y array.
    ''' </summary>
    Public Zdata(,) As Single
    Public Zdata2(,) As Single
    '

    'Option
    '1D
    Public FlagYdata2 As Boolean  'Second Y data
    Public FlagYdata3 As Boolean  'Third Y data
    Public FlagYdata4 As Boolean  'Fourth Y data
    '2D 
    Public FlagZdata2 As Boolean  'Second Z data
    '
    Public AutoRange As Boolean   'Auto Range flag
    Public Grid As Boolean        'Grid flag
    Public FlagTitle As Boolean   'Title Label
    '
    Public Flag2D As Boolean      '2D Plot flag
    ''' <summary>
    ''' In 2D mode these flags draw Xdata2/Ydata2 (red) and Xdata3/Ydata3 (black) as polylines over
    ''' the contours.
    ''' </summary>
    Public Flag2DYdata2 As Boolean
    Public Flag2DYdata3 As Boolean
    Public AutoRange2D As Boolean   'Auto Range flag
    'Error bar
    Public FlagErrorbar As Boolean  'Error bar
    '
    Public Rangex0 As Single      'x range is Rangex0 -- Rangex1
    Public Rangex1 As Single
    Public Rangey0 As Single      'y range is Rangey0 -- Rangey1
    Public Rangey1 As Single

    Public Title As String
    Public Xtitle As String
    Public Ytitle As String
    ''' <summary>
    ''' Set to the x text of the first zoom corner picked with the mouse.
    ''' </summary>
    Public Xpoint As String


    ''' <summary>
    ''' Number of contour intervals: Plot2D0 draws nlevels + 1 levels, and Paint replaces 0 with 30.
    ''' Lfactor1 and Lfactor2 are the fractions of the Z span covered by the levels for Zdata and
    ''' Zdata2; values outside (0, 1] are reset to 1.
    ''' </summary>
    Public nlevels As Integer
    Public Lfactor1 As Single
    Public Lfactor2 As Single
    '
    Private Sub FormSPlot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim graphicsOne As System.Drawing.Graphics
        '
        Dim x0 As Single
        Dim x1 As Single
        Dim y0 As Single
        Dim y1 As Single
        '
        Dim xw As Integer
        Dim yw As Integer

        '
        'Screen area
        graphicsOne = Me.CreateGraphics()
        '
        ' Constants:  
        ' .125 * xw is the left border.
        ' .7999999 * yw is the bottom border.
        ' General formulas:  px = LfBd + wd*(x - xmn)/(xmx - xmn)
        '                   py = BtBd + h*(y - ymn)/(ymn - ymx)
        ' where: px,py is the screen position on the form,
        ' x,y is the logical position in the points,
        ' LfBd = left border, BtBd = bottom border, wd = plot width, h = plot height.
        '
        xw = Width
        yw = Height
        '
        Call Plot0(xw, yw, x0, x1, y0, y1, graphicsOne)

        ' Error bars are drawn only in 1D mode.
        If Flag2D = False Then
            If FlagErrorbar = False Then
                Call Plot1D0(xw, yw, x0, x1, y0, y1, graphicsOne)
            Else
                Call Plot1D0plus(xw, yw, x0, x1, y0, y1, graphicsOne)
            End If
        ElseIf Flag2D = True Then
            ' For an Integer, Nothing is 0, so an unset level count becomes 30.
            If nlevels = Nothing Then nlevels = 30
            Call Plot2D0(xw, yw, x0, x1, y0, y1, graphicsOne)
        End If
        '
        If FlagTitle = True Then
            LabTitle.Text = Title
        Else
            LabTitle.Text = ""
        End If
        ' The Graphics came from CreateGraphics rather than from the event arguments, so it is
        ' disposed here.
        graphicsOne.Dispose()
    End Sub
    '

    Private Sub Plot0(ByVal xw As Integer, ByVal yw As Integer, ByRef x0 As Single, ByRef x1 As Single, _
 ByRef y0 As Single, ByRef y1 As Single, ByRef graphicsOne As System.Drawing.Graphics)
        '
        Dim j As Integer
        Dim range1 As Single
        Dim range2 As Single
        Dim xnew(), ynew() As Integer

        Dim pen1 As Pen
        Dim Xframe() As Single
        Dim Yframe() As Single

        Dim Xgrid(), Ygrid() As Single
        Dim NGrid As Integer
        '
        'Range
        If AutoRange = True Then
            ' Only Xdata and Ydata are read, so series 2 to 4 never widen an automatic range. In
            ' 2D mode this gives the span of the grid.
            x0 = Findmin(Xdata)
            x1 = Findmax(Xdata)
            y0 = Findmin(Ydata)
            y1 = Findmax(Ydata)
        Else
            x0 = Rangex0
            x1 = Rangex1
            y0 = Rangey0
            y1 = Rangey1
        End If

        ' RangeAdj puts each pair in order and widens it in place, and it returns the grid step
        ' for that axis.
        range1 = RangeAdj(x0, x1)
        range2 = RangeAdj(y0, y1)
        boxx0.Text = x0
        boxx1.Text = x1
        boxy0.Text = y0
        boxy1.Text = y1
        boxx0.Refresh()
        boxx1.Refresh()
        boxy0.Refresh()
        boxy1.Refresh()

        ' MakeFrameData reallocates Xframe and Yframe to ten points. The 101-entry xnew/ynew
        ' buffers must hold every grid and frame point.
        ReDim Xframe(10)
        ReDim Yframe(10)
        ReDim Xgrid(100)
        ReDim Ygrid(100)

        pen1 = New Pen(Color.Red)
        pen1.Width() = 1
        ReDim xnew(100)
        ReDim ynew(100)
        'Draw Grid and Frame
        'ConvCoodinate converts xold (input) -> xnew (output) for the screen.
        'ConvCoodinate1 calculates two values. 

        If Grid = True Then
            ' The grid comes back as one connected polyline, so drawing point j to j+1 for j up to
            ' NGrid-1 traces every grid line.
            Call MakeGridData(x0, x1, range1, y0, y1, range2, Xgrid, Ygrid, NGrid)
            Call ConvCoodinate(xw, yw, x0, x1, y0, y1, Xgrid, Ygrid, NGrid, xnew, ynew)
            pen1.Color = System.Drawing.Color.Gray
            For j = 0 To NGrid - 1
                graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
            Next j
        End If
        '
        pen1.Color = System.Drawing.Color.Black
        Call MakeFrameData(x0, x1, y0, y1, Xframe, Yframe)
        ' After MakeFrameData, UBound(Xframe) is 9, and ConvCoodinate converts indexes 0 through
        ' that bound.
        Call ConvCoodinate(xw, yw, x0, x1, y0, y1, Xframe, Yframe, UBound(Xframe), xnew, ynew)
        For j = 0 To UBound(Xframe) - 1
            graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
        Next j
        pen1.Dispose()
    End Sub
    '
    Private Sub Plot1D0(ByVal xw As Integer, ByVal yw As Integer, ByVal x0 As Single, ByVal x1 As Single, _
    ByVal y0 As Single, ByVal y1 As Single, ByRef graphicsOne As System.Drawing.Graphics)
        '
        Dim j As Integer
        Dim xnew() As Integer
        Dim ynew() As Integer
        Dim pen1 As Pen
        Dim NPoint As Integer
        '
        pen1 = New Pen(Color.Red)
        pen1.Width() = 1
        '
        'Y data 1 (Blue)
        pen1.Color = System.Drawing.Color.Blue
        Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata, Ydata, xnew, ynew, NPoint)
        ' calstep is 1 for up to 50000 points. Above that only every calstep-th segment is drawn,
        ' for example every 2nd for 120000 points.
        For j = 0 To NPoint - 1 Step calstep(NPoint)
            graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
        Next j

        'Y data 2 (Magenta)
        If FlagYdata2 = True Then
            pen1.Color = System.Drawing.Color.Magenta
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata2, Ydata2, xnew, ynew, NPoint)
            For j = 0 To NPoint - 1 Step calstep(NPoint)
                graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
            Next j
        End If
        '
        'Y data 3 (Green)
        If FlagYdata3 = True Then
            pen1.Color = System.Drawing.Color.Green
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata3, Ydata3, xnew, ynew, NPoint)
            For j = 0 To NPoint - 1 Step calstep(NPoint)
                graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
            Next j
        End If
        '
        'Y data 4 (Gray)
        If FlagYdata4 = True Then
            pen1.Color = System.Drawing.Color.Gray
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata4, Ydata4, xnew, ynew, NPoint)
            For j = 0 To NPoint - 1 Step calstep(NPoint)
                graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
            Next j
        End If
        pen1.Dispose()
    End Sub
    '

    Private Sub Plot1D0plus(ByVal xw As Integer, ByVal yw As Integer, ByVal x0 As Single, ByVal x1 As Single, _
    ByVal y0 As Single, ByVal y1 As Single, ByRef graphicsOne As System.Drawing.Graphics)
        '
        Dim j As Integer
        Dim xnew(), ynew(), ynew1(), ynew2() As Integer
        Dim YdataPlus(), YdataMinus() As Single
        Dim pen1 As Pen
        Dim NPoint As Integer
        '
        pen1 = New Pen(Color.Red)
        ' These arrays are sized from Ydata here, and each later series reallocates them to its
        ' own Y length before filling them.
        ReDim YdataPlus(UBound(Ydata))
        ReDim YdataMinus(UBound(Ydata))
        pen1.Width() = 1
        'Y data 1 (Blue)
        pen1.Color = System.Drawing.Color.Blue
        Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata, Ydata, xnew, ynew, NPoint)
        For j = 0 To NPoint - 1 Step calstep(NPoint)
            graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
        Next j
        'Blue Error bars
        For j = 0 To UBound(Ydata)
            YdataPlus(j) = Ydata(j) + dYdata(j)
            YdataMinus(j) = Ydata(j) - dYdata(j)
        Next j
        Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata, YdataPlus, xnew, ynew1, NPoint)
        Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata, YdataMinus, xnew, ynew2, NPoint)
        ' NPoint is the last kept index, so this loop runs to NPoint inclusive to give every point
        ' a bar. The curve loops stop one short because they draw j to j+1.
        For j = 0 To NPoint Step calstep(NPoint)
            graphicsOne.DrawLine(pen1, xnew(j), ynew1(j), xnew(j), ynew2(j))
        Next j
        '
        '
        'Y data 2 (Magenta)
        If FlagYdata2 = True Then
            pen1.Color = System.Drawing.Color.Magenta
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata2, Ydata2, xnew, ynew, NPoint)
            For j = 0 To NPoint - 1 Step calstep(NPoint)
                graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
            Next j
            'Magenta Error bars
            ReDim YdataPlus(UBound(Ydata2)) : ReDim YdataMinus(UBound(Ydata2))
            For j = 0 To UBound(Ydata2)
                YdataPlus(j) = Ydata2(j) + dYdata2(j)
                YdataMinus(j) = Ydata2(j) - dYdata2(j)
            Next j
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata2, YdataPlus, xnew, ynew1, NPoint)
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata2, YdataMinus, xnew, ynew2, NPoint)
            For j = 0 To NPoint Step calstep(NPoint)
                graphicsOne.DrawLine(pen1, xnew(j), ynew1(j), xnew(j), ynew2(j))
            Next j
        End If
        '
        'Y data 3 (Green)
        If FlagYdata3 = True Then
            pen1.Color = System.Drawing.Color.Green
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata3, Ydata3, xnew, ynew, NPoint)
            For j = 0 To NPoint - 1 Step calstep(NPoint)
                graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
            Next j
            'Green Error bars
            ReDim YdataPlus(UBound(Ydata3)) : ReDim YdataMinus(UBound(Ydata3))
            For j = 0 To UBound(Ydata3)
                YdataPlus(j) = Ydata3(j) + dYdata3(j)
                YdataMinus(j) = Ydata3(j) - dYdata3(j)
            Next j
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata3, YdataPlus, xnew, ynew1, NPoint)
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata3, YdataMinus, xnew, ynew2, NPoint)
            For j = 0 To NPoint Step calstep(NPoint)
                graphicsOne.DrawLine(pen1, xnew(j), ynew1(j), xnew(j), ynew2(j))
            Next j
        End If
        '
        'Y data 4 (Gray)
        If FlagYdata4 = True Then
            pen1.Color = System.Drawing.Color.Gray
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata4, Ydata4, xnew, ynew, NPoint)
            For j = 0 To NPoint - 1 Step calstep(NPoint)
                graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
            Next j
            'Gray Error bars
            ReDim YdataPlus(UBound(Ydata4)) : ReDim YdataMinus(UBound(Ydata4))
            For j = 0 To UBound(Ydata4)
                YdataPlus(j) = Ydata4(j) + dYdata4(j)
                YdataMinus(j) = Ydata4(j) - dYdata4(j)
            Next j
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata4, YdataPlus, xnew, ynew1, NPoint)
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata4, YdataMinus, xnew, ynew2, NPoint)
            For j = 0 To NPoint Step calstep(NPoint)
                graphicsOne.DrawLine(pen1, xnew(j), ynew1(j), xnew(j), ynew2(j))
            Next j
        End If
        pen1.Dispose()
    End Sub

    '
    Private Sub Plot2D0(ByVal xw As Integer, ByVal yw As Integer, ByVal x0 As Single, ByVal x1 As Single, _
    ByVal y0 As Single, ByVal y1 As Single, ByRef graphicsOne As System.Drawing.Graphics)
        '
        Dim isw As Boolean
        Dim i, j, k, NPOINT, NPOINT2 As Integer
        Dim Ldata() As Single
        Dim level As Single
        Dim pen1 As Pen
        Dim xnew() As Integer
        Dim ynew() As Integer
        Dim Xline(), Yline() As Single
        '
        pen1 = New Pen(Color.Red)
        pen1.Width() = 1
        ReDim Xline(3)
        ReDim Yline(3)

        ' Keeps each level fraction in (0, 1]; an unset field is 0, which becomes the full Z span.
        If Lfactor1 <= 0 Or Lfactor1 > 1.0 Then
            Lfactor1 = 1.0
        End If
        If Lfactor2 <= 0 Or Lfactor2 > 1.0 Then
            Lfactor2 = 1.0
        End If

        ' Ldata gets nlevels + 1 entries, because Callevel fills indexes 0 through UBound.
        ReDim Ldata(nlevels)
        Call Callevel(Zdata, Ldata, Lfactor1)

        For j = 0 To UBound(Ldata)
            level = Ldata(j)

            ' The loops stop one short of each axis end because every cell reads nodes i+1 and
            ' k+1.
            For i = 0 To UBound(Xdata) - 1
                For k = 0 To UBound(Ydata) - 1
                    isw = contour0(Xdata(i), Xdata(i + 1), Ydata(k), Ydata(k + 1), Zdata(i, k), Zdata(i + 1, k), _
                                    Zdata(i, k + 1), Zdata(i + 1, k + 1), level, Xline, Yline, NPOINT)

                    If isw = True Then
                        pen1.Color = System.Drawing.Color.Blue
                        Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xline, Yline, xnew, ynew, NPOINT2)
                        ' A segment is drawn only when both of its ends lie inside the plot box,
                        ' so after a zoom the contours stop at the frame.
                        If CheckRange2(x0, x1, y0, y1, Xline(0), Yline(0), Xline(1), Yline(1)) = True Then
                            graphicsOne.DrawLine(pen1, xnew(0), ynew(0), xnew(1), ynew(1))
                        End If

                        If NPOINT = 4 Then
                            If CheckRange2(x0, x1, y0, y1, Xline(2), Yline(2), Xline(3), Yline(3)) = True Then
                                graphicsOne.DrawLine(pen1, xnew(2), ynew(2), xnew(3), ynew(3))
                            End If
                        End If
                    End If
                Next k
            Next i
        Next j
        If FlagZdata2 = True Then
            ' Ldata keeps its size and is refilled from Zdata2's own minimum and maximum using
            ' Lfactor2.
            Call Callevel(Zdata2, Ldata, Lfactor2)

            For j = 0 To UBound(Ldata)
                level = Ldata(j)

                For i = 0 To UBound(Xdata2) - 1
                    For k = 0 To UBound(Ydata2) - 1
                        isw = contour0(Xdata2(i), Xdata2(i + 1), Ydata2(k), Ydata2(k + 1), Zdata2(i, k), Zdata2(i + 1, k), _
                                        Zdata2(i, k + 1), Zdata2(i + 1, k + 1), level, Xline, Yline, NPOINT)

                        If isw = True Then
                            pen1.Color = System.Drawing.Color.Magenta
                            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xline, Yline, xnew, ynew, NPOINT2)
                            If CheckRange2(x0, x1, y0, y1, Xline(0), Yline(0), Xline(1), Yline(1)) = True Then
                                graphicsOne.DrawLine(pen1, xnew(0), ynew(0), xnew(1), ynew(1))
                            End If

                            If NPOINT = 4 Then
                                If CheckRange2(x0, x1, y0, y1, Xline(2), Yline(2), Xline(3), Yline(3)) = True Then
                                    graphicsOne.DrawLine(pen1, xnew(2), ynew(2), xnew(3), ynew(3))
                                End If
                            End If
                        End If
                    Next k
                Next i
            Next j
        End If

        'Option at 2D
        If Flag2DYdata2 = True Then
            pen1.Color = System.Drawing.Color.Red
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata2, Ydata2, xnew, ynew, NPOINT2)
            For j = 0 To NPOINT2 - 1 Step calstep(NPOINT2)
                graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
            Next j
        End If

        If Flag2DYdata3 = True Then
            pen1.Color = System.Drawing.Color.Black
            Call ConvCoodinateC(xw, yw, x0, x1, y0, y1, Xdata3, Ydata3, xnew, ynew, NPOINT2)
            ' Unlike the other overlays, this one draws every segment with no calstep thinning.
            For j = 0 To NPOINT2 - 1
                graphicsOne.DrawLine(pen1, xnew(j), ynew(j), xnew(j + 1), ynew(j + 1))
            Next j
        End If
        pen1.Dispose()
    End Sub
    '
    Private Sub Callevel(ByVal Zdata(,) As Single, ByRef Ldata() As Single, ByRef Lfactor As Single)
        '
        Dim j As Integer
        ' Spaces UBound(Ldata)+1 levels evenly upward from the Z minimum across Lfactor of the
        ' span, each raised by 0.001 of a step. For min 0, max 10, UBound 30 and Lfactor 1, the
        ' levels are 0.00033, 0.33367, ..., 10.00033. UBound must be at least 1.
        Dim dataxmax As Single
        Dim dataxmin As Single
        '
        dataxmax = Findmax2(Zdata)
        dataxmin = Findmin2(Zdata)
        '
        For j = 0 To UBound(Ldata)
            Ldata(j) = dataxmin + (Lfactor * (dataxmax - dataxmin) * (j + 0.001)) / (UBound(Ldata))
        Next j
        '
    End Sub
    '
    Private Sub MakeGridData(ByVal x0 As Single, ByVal x1 As Single, ByVal unitx As Single, _
    ByVal y0 As Single, ByVal y1 As Single, ByVal unity As Single, _
    ByRef XGrid() As Single, ByRef YGrid() As Single, ByRef NGrid As Integer)
        'Grid data calulate
        '
        Dim j, k, jend As Integer
        k = 0
        jend = Round((x1 - x0) / unitx) - 1
        For j = 1 To jend
            XGrid(k) = x0 + unitx * j
            YGrid(k) = y0
            k = k + 1
            XGrid(k) = XGrid(k - 1)
            YGrid(k) = y1
            k = k + 1
            XGrid(k) = XGrid(k - 1)
            YGrid(k) = y0
            k = k + 1
        Next j
        XGrid(k) = x0
        YGrid(k) = y0
        k = k + 1

        jend = Round((y1 - y0) / unity) - 1
        For j = 1 To jend
            XGrid(k) = x0
            YGrid(k) = y0 + unity * j
            k = k + 1
            XGrid(k) = x1
            YGrid(k) = YGrid(k - 1)
            k = k + 1
            XGrid(k) = x0
            YGrid(k) = YGrid(k - 1)
            k = k + 1
        Next j
        NGrid = k - 1
    End Sub
    '
    Private Sub MakeFrameData(ByVal x0 As Single, ByVal x1 As Single, _
    ByVal y0 As Single, ByVal y1 As Single, ByRef Xframe() As Single, ByRef Yframe() As Single)
        'Frame kwaku data

        ReDim Xframe(9)
        ReDim Yframe(9)
        Xframe(0) = x0
        Yframe(0) = y0
        Xframe(1) = x1
        Yframe(1) = y0
        Xframe(2) = x1
        Yframe(2) = y1
        Xframe(3) = x0
        Yframe(3) = y1
        Xframe(4) = x0
        Yframe(4) = y0
        'Upper
        Xframe(5) = 0
        Yframe(5) = y0
        Xframe(6) = 0
        Yframe(6) = y1
        'Center
        Xframe(7) = 0
        Yframe(7) = 0
        '
        Xframe(8) = x1
        Yframe(8) = 0
        Xframe(9) = x0
        Yframe(9) = 0
    End Sub
    '
    Private Sub ConvCoodinate1(ByVal xw As Integer, ByVal yw As Integer, _
    ByVal x0 As Single, ByVal x1 As Single, ByVal y0 As Single, ByVal y1 As Single, _
    ByVal xold As Single, ByVal yold As Single, ByRef xnew As Integer, ByRef ynew As Integer)
        '
        Dim xb0, xb1, yb0, yb1 As Integer
        Dim wrangex, wrangey As Single
        wrangex = x1 - x0
        wrangey = y1 - y0
        xb0 = xw * 0.125
        yb0 = yw * 0.7999999999999999
        xb1 = xw * (5.0 / 6.0)
        yb1 = -yw * (2.0 / 3.0)
        xnew = xb0 + xb1 * (xold - x0) / wrangex
        ynew = yb0 + yb1 * (yold - y0) / wrangey

    End Sub

    '
    Private Sub ConvCoodinate(ByVal xw As Integer, ByVal yw As Integer, ByVal x0 As Single, ByVal x1 As Single, _
     ByVal y0 As Single, ByVal y1 As Single, ByVal xold() As Single, ByVal yold() As Single, ByVal npoint As Integer, _
     ByRef xnew() As Integer, ByRef ynew() As Integer)
        '
        Dim j As Integer
        Dim xb0, xb1, yb0, yb1 As Integer
        Dim wrangex, wrangey As Single
        '
        wrangex = x1 - x0
        wrangey = y1 - y0
        xb0 = xw * 0.125
        yb0 = yw * 0.7999999999999999
        xb1 = xw * (5.0 / 6.0)
        yb1 = -yw * (2.0 / 3.0)

        For j = 0 To npoint
            xnew(j) = xb0 + xb1 * (xold(j) - x0) / wrangex
            ynew(j) = yb0 + yb1 * (yold(j) - y0) / wrangey
        Next j

    End Sub
    '
    Public Function CheckRange2(ByVal x0 As Single, ByVal x1 As Single, _
 ByVal y0 As Single, ByVal y1 As Single, ByVal xtest0 As Single, ByVal ytest0 As Single, _
    ByVal xtest1 As Single, ByVal ytest1 As Single) As Boolean
        '
        'Check the data xtest in the valid range x0 - x1.
        'CheckRange2=TRUE means xtest is in the range.
        '
        CheckRange2 = True

        If ((xtest0 - x0) * (x1 - xtest0) < 0) Then
            CheckRange2 = False
            Exit Function
        End If

        If ((ytest0 - y0) * (y1 - ytest0) < 0) Then
            CheckRange2 = False
            Exit Function
        End If

        If ((xtest1 - x0) * (x1 - xtest1) < 0) Then
            CheckRange2 = False
            Exit Function
        End If

        If ((ytest1 - y0) * (y1 - ytest1) < 0) Then
            CheckRange2 = False
            Exit Function
        End If

    End Function
    '
    Private Sub ConvCoodinateC(ByVal xw As Integer, ByVal yw As Integer, _
     ByVal x0 As Single, ByVal x1 As Single, ByVal y0 As Single, ByVal y1 As Single, _
     ByVal xold() As Single, ByVal yold() As Single, ByRef xnew() As Integer, ByRef ynew() As Integer, ByRef j As Integer)

        ' Unlike ConvCoodinate, this drops points whose x lies outside [x0, x1] and packs the rest
        ' to the front. It converts y with no check, so values beyond the y range map above or
        ' below the frame.
        Dim i As Integer
        Dim xb0, xb1, yb0, yb1 As Integer
        Dim wrangex, wrangey As Single
        '
        wrangex = x1 - x0
        wrangey = y1 - y0
        xb0 = xw * 0.125
        yb0 = yw * 0.7999999999999999
        xb1 = xw * (5.0 / 6.0)
        yb1 = -yw * (2.0 / 3.0)
        ' On return j is the index of the last point kept, not the count. It is -1 when no point
        ' lies in the x range, and callers' loops from 0 to j-1 then draw nothing. The buffers
        ' take the size of the input, so every point in the x range has its place.
        ReDim xnew(UBound(xold)) : ReDim ynew(UBound(xold))
        j = 0
        For i = 0 To UBound(xold)

            If xold(i) >= x0 And xold(i) <= x1 Then
                xnew(j) = xb0 + xb1 * (xold(i) - x0) / wrangex
                ynew(j) = yb0 + yb1 * (yold(i) - y0) / wrangey
                j = j + 1
            End If
        Next i
        j = j - 1
    End Sub

    '
    Private Function RangeAdj(ByRef x0 As Single, ByRef x1 As Single) As Single

        'Range adjust
        Dim x0hold As Single
        Dim Deltax0 As Single

        ' Puts the pair in order, then makes a zero span nonzero: it grows by 10% of |x0|, or
        ' becomes 0..1 when both values are 0. For example, 5,5 becomes 5..5.5.
        If x1 < x0 Then
            x0hold = x0
            x0 = x1
            x1 = x0hold
        End If
        'Deltax0 is input delta

        If x1 = x0 Then
            If x0 <> 0.0 Then
                x1 = x0 + Abs(x0) * 0.1
            Else
                x1 = 1
            End If
        End If
        '
        Deltax0 = x1 - x0
        Dim aread As Single
        ' The fractional part of log10 of the span chooses the step as 0.2, 0.5, 1 or 2 times the
        ' decade. Int floors, so a span of 0.03 has log -1.52, decade 10^-2 and fraction 0.48,
        ' which gives a step of 0.005.
        aread = Math.Log(Deltax0, 10)
        Dim areadecia As Single
        areadecia = aread - Int(aread)

        Dim areadsignif As Single
        If areadecia <= Log(1.5, 10) Then
            areadsignif = 0.2 * 10 ^ Int(aread)
        ElseIf areadecia <= Log(4.0, 10) Then
            areadsignif = 0.5 * 10 ^ Int(aread)
        ElseIf areadecia <= Log(8.0, 10) Then
            areadsignif = 1.0 * 10 ^ Int(aread)
        Else
            areadsignif = 2.0 * 10 ^ Int(aread)
        End If

        'Adjust x0 and x1
        x1 = areadsignif * Int((x1 / areadsignif) + 0.99999)
        x0 = areadsignif * Int(x0 / areadsignif)
        RangeAdj = areadsignif
        '
    End Function
    '
    Private Sub Replot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Replot.Click
        '
        Rangex0 = boxx0.Text
        Rangex1 = boxx1.Text
        Rangey0 = boxy0.Text
        Rangey1 = boxy1.Text
        AutoRange = False
        '
        Me.Refresh()
        '
    End Sub
    '
    Public Function calstep(ByRef j As Integer) As Integer
        ' The quotient is rounded to the nearest Integer on assignment, so 120000 points give a
        ' step of 2 and 180000 give 4.
        If j <= 50000 Then
            calstep = 1
        Else
            calstep = j / 50000 '1 or 2 or 3......
        End If
    End Function
    '

    Private Sub Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Save.Click
        '
        Dim i As Integer
        ' Writes the x limits from the boxes on the first line, then each Xdata/Ydata pair whose x
        ' lies in that range. The file is named after the title label in a fixed folder. If
        ' FileOpen throws, a message shows the path and nothing is written.
        Dim x0range As Single
        Dim x1range As Single
        Dim filenames As String
        x0range = boxx0.Text
        x1range = boxx1.Text
        filenames = "C:\Documents and Settings\plotuser\デスクトップ\" + LabTitle.Text + ".txt"
        Try
            FileOpen(1, filenames, OpenMode.Output)
        Catch ex As Exception
            MessageBox.Show("Cannot save " + filenames)
            Exit Sub
        End Try
        PrintLine(1, x0range, x1range)
        For i = 0 To UBound(Xdata)
            If Xdata(i) >= x0range And Xdata(i) <= x1range Then
                PrintLine(1, Xdata(i), Ydata(i))
            End If
        Next i
        FileClose(1)
        '
    End Sub

    Private Sub FormSPlot_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        '
        'Lebel output

        Dim x, y As Single
        Dim mx, my As Single
        Dim RangeXMIN, RangeXMAX, RangeYMIN, RangeYMAX As Single 'Range
        mx = e.X()
        my = e.Y()
        ' The range limits come back from the boxes, so the inside test and the conversion both
        ' use the range last drawn.
        Call CalCoordinateRxy(mx, my, x, y, RangeXMIN, RangeXMAX, RangeYMIN, RangeYMAX)
        If (x >= RangeXMIN And x <= RangeXMAX) Then
            If (y >= RangeYMIN And y <= RangeYMAX) Then
                FlagExpand = FlagExpand + 1
            Else
                FlagExpand = 0
                BoxXnew.Text() = ""
                BoxXnew.Refresh()
                BoxYnew.Text() = ""
                BoxYnew.Refresh()
            End If
        Else
            FlagExpand = 0
            BoxXnew.Text() = ""
            BoxXnew.Refresh()
            BoxYnew.Text() = ""
            BoxYnew.Refresh()
        End If
        If (FlagExpand = 1) Then
            BoxXnew.Text() = x
            BoxXnew.Refresh()
            BoxYnew.Text() = y
            BoxYnew.Refresh()
            Xpoint = BoxXnew.Text
        ElseIf (FlagExpand = 2) Then
            Dim xold As Single
            Dim yold As Single
            xold = BoxXnew.Text
            yold = BoxYnew.Text
            Call Expand(xold, x, yold, y)
            FlagExpand = 0
        End If
        '
    End Sub

    Private Sub Expand(ByVal xold As Single, ByVal xnew As Single, ByVal yold As Single, ByVal ynew As Single)
        '
        boxx0old = boxx0.Text
        boxx1old = boxx1.Text
        boxy0old = boxy0.Text
        boxy1old = boxy1.Text
        If (xold < xnew) Then
            boxx0.Text() = xold
            boxx1.Text() = xnew
        Else
            boxx0.Text() = xnew
            boxx1.Text() = xold
        End If
        If (yold < ynew) Then
            boxy0.Text() = yold
            boxy1.Text() = ynew
        Else
            boxy0.Text() = ynew
            boxy1.Text() = yold
        End If
        boxx0.Refresh()
        boxx1.Refresh()
        boxy0.Refresh()
        boxy1.Refresh()
        Rangex0 = boxx0.Text
        Rangex1 = boxx1.Text
        Rangey0 = boxy0.Text
        Rangey1 = boxy1.Text
        AutoRange = False
        Me.Refresh()
    End Sub

    Private Sub CalCoordinateRxy(ByVal mx As Single, ByVal my As Single, ByRef xnew As Single, ByRef ynew As Single, _
                                ByRef x0 As Single, ByRef x1 As Single, ByRef y0 As Single, ByRef y1 As Single)
        '
        Dim wsizex, wsizey As Single
        Dim xb0, xb1, yb0, yb1 As Single
        Dim Xold, Yold As Single

        wsizex = Me.Width()
        wsizey = Me.Height()

        'Screen
        xb0 = wsizex * 0.125
        yb0 = wsizey * 0.7999999999999999
        xb1 = wsizex * (5.0 / 6.0)
        yb1 = -wsizey * (2.0 / 3.0)
        Xold = (mx - xb0) / xb1
        Yold = (my - yb0) / yb1

        boxx0.Refresh()
        boxx1.Refresh()
        boxy0.Refresh()
        boxy1.Refresh()
        x0 = boxx0.Text
        x1 = boxx1.Text
        y0 = boxy0.Text
        y1 = boxy1.Text
        '
        xnew = Xold * (x1 - x0) + x0
        ynew = Yold * (y1 - y0) + y0
        '
    End Sub
    '
    Private Sub Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Back.Click
        '
        If (boxx0old = Nothing And boxx1old = Nothing) Or (boxy0old = Nothing And boxy1old = Nothing) Then
            Dim x0 As Single
            Dim x1 As Single
            Dim y0 As Single
            Dim y1 As Single

            x0 = boxx0.Text
            x1 = boxx1.Text
            y0 = boxy0.Text
            y1 = boxy1.Text
            boxx0.Text() = x0 * (3 / 2.0) - x1 * (1 / 2.0)
            boxx1.Text() = x1 * (3 / 2.0) - x0 * (1 / 2.0)
            boxy0.Text() = y0 * (3 / 2.0) - y1 * (1 / 2.0)
            boxy1.Text() = y1 * (3 / 2.0) - y0 * (1 / 2.0)
        Else
            boxx0.Text() = boxx0old
            boxx1.Text() = boxx1old
            boxy0.Text() = boxy0old
            boxy1.Text() = boxy1old
        End If
        boxx0.Refresh()
        boxx1.Refresh()
        boxy0.Refresh()
        boxy1.Refresh()
        Rangex0 = boxx0.Text
        Rangex1 = boxx1.Text
        Rangey0 = boxy0.Text
        Rangey1 = boxy1.Text
        AutoRange = False
        Me.Refresh()

    End Sub

    Private Sub FormSPlot_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

    End Sub

End Class
