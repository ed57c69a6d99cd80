''' <summary>
''' Main window. Reads every signal of the Signals box from the shot files of the Shot box,
''' resamples them onto one time base and shows them in a Multi Plot window.
''' </summary>
Public Class pview
    ''' <summary>
    ''' Folder the program runs from, found at load; the CAMAC sheet and signal.txt are read from it
    ''' and the default data folder lies under it.
    ''' </summary>
    Private startdir As String
    ''' <summary>
    ''' Filled once by read_camac_sheet at load and handed to every GetData call, so it must be
    ''' loaded before any plot.
    ''' </summary>
    Private MInfo(1000) As MagInfo
    ''' <summary>
    ''' Seconds between checks for the next shot file; CheckAuto_CheckedChanged turns it into
    ''' milliseconds for TimerShot.
    ''' </summary>
    Private IntervalShot As Integer = 30 '[s]
    ''' <summary>
    ''' Seconds handed to each new Multi Plot window, which turns it into its own TimerPlot interval
    ''' and closes itself on the tick.
    ''' </summary>
    Private IntervalPlot As Integer = 600 '[s]
    ''' <summary>
    ''' Number of automatic plots after which the Auto box is cleared.
    ''' </summary>
    Private MaxAutoShot As Integer = 10 '[-]
    ''' <summary>
    ''' Automatic plots since the Auto box last changed; every change of the box sets it back to
    ''' zero.
    ''' </summary>
    Private NoofAutoShot As Integer

    Private Sub pview_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Only DirectoryNotFoundException is caught, so the second folder is tried only when
            ' the first does not exist.
            ChDir("C:\Program Files (x86)\pview")
        Catch ex As IO.DirectoryNotFoundException
            ChDir("C:\Program Files\pview")
        End Try
        startdir = CurDir()
        Call read_camac_sheet(startdir, MInfo, "\camac_sheet.dat")
        ' With no signal.txt the Signals box keeps whatever text it already holds.
        If My.Computer.FileSystem.FileExists(startdir & "\signal.txt") Then
            TextSignals.Text = My.Computer.FileSystem.ReadAllText(startdir & "\signal.txt")
        End If
        ' ShotFile reads this box again on every call, so editing it redirects later plots and the
        ' auto check.
        TextData.Text = startdir & "\data"
    End Sub

    Private Sub ButtonPlot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPlot.Click
        Call PlotShots()
    End Sub

    ''' <summary>
    ''' A signal line is "code, gain, smoothing [ms], offset time [ms], column, row"; blank lines
    ''' and lines starting with ";" are skipped.
    ''' </summary>
    Private Function IsSignalLine(ByVal line As String) As Boolean
        ' Trimming first means a line of only spaces, or "  ; note", is skipped as well.
        Return line.Trim <> "" AndAlso Not line.Trim.StartsWith(";")
    End Function

    ''' <summary>
    ''' The shot file of the data folder, named as ExtractShotNumber reads it back: N00123.
    ''' </summary>
    Private Function ShotFile(ByVal shot As Integer) As String
        ' "00000" pads to five digits, e.g. shot 123 gives N00123; a shot above 99999 gives more
        ' digits rather than being cut.
        Return TextData.Text & "\N" & Format(shot, "00000")
    End Function

    ''' <summary>
    ''' Parses the Shot and Signals boxes, builds one time base, lays the signals out in panels,
    ''' reads and resamples each shot and signal, then hands every array to a new Multi Plot window.
    ''' Every signal line must hold six comma-separated fields, with numbers in the last five.
    ''' </summary>
    Private Sub PlotShots()
        Dim PInfo As PlotInfo
        Dim DInfo As DataInfo
        Dim AInfo As AnaInfo
        Dim ADCC As ADCChannel
        Dim shots(), signals(), fields(), filename As String
        Dim yarr() As Single
        Dim nshot, nsig, is1, ip, jp, ix As Integer

        If TextShot.Text.Trim = "" Then
            MessageBox.Show("Enter the shot numbers")
            Exit Sub
        End If
        shots = TextShot.Text.Split(","c)
        ' Splitting on CR and LF separately leaves an empty string between each CR LF pair;
        ' IsSignalLine drops those along with blank and comment lines.
        signals = Array.FindAll(TextSignals.Text.Split(New Char() {vbCr, vbLf}), AddressOf IsSignalLine)
        nshot = shots.Length : nsig = signals.Length

        With PInfo
            .Noofshot = nshot
            ReDim .ShotArr(0, nshot - 1)
            .Nplot = nsig
            .x0std = CDbl(TextTime0.Text) : .x1std = CDbl(TextTime1.Text) : .dt = CDbl(TextStep.Text)
            ' Adding 0.5 before Int rounds the step count and the + 1 keeps both ends, e.g. 0 to
            ' 25 ms in 0.01 ms steps gives 2500 + 1 = 2501 samples.
            .nsample = CInt(Int((.x1std - .x0std) / .dt + 0.5)) + 1
            ReDim .Xdata(.nsample - 1)
            For ix = 0 To .nsample - 1
                ' Each point is computed from x0 and its index, so rounding does not build up
                ' across the array.
                .Xdata(ix) = .x0std + ix * .dt
            Next
            .xmargin0 = 0.15 : .xmargin1 = 0.05 : .ymargin0 = 0.1 : .ymargin1 = 0.1
            .Grid = True : .FlagTitle = True : .charsize = 8 : .flagGrid = True : .flagZero = True
        End With
        With DInfo
            ReDim .y0(nsig - 1), .y1(nsig - 1), .Nx(nsig - 1), .Ny(nsig - 1)
            ReDim .PlotOrder(nsig - 1), .PlotBase(nsig - 1), .Title(nsig - 1), .TitleP(nsig - 1)
            ReDim .FlagPlot(nsig - 1), .AutoYRange(nsig - 1)
            ' Indexed as (shot, signal, sample); entries of a shot or signal that cannot be read
            ' stay zero.
            ReDim .Ydata(nshot - 1, nsig - 1, PInfo.nsample - 1)
        End With
        ReDim AInfo.garr(nsig - 1), AInfo.sarr(nsig - 1), AInfo.oarr(nsig - 1)

        For ip = 0 To nsig - 1
            fields = signals(ip).Split(","c)
            DInfo.Title(ip) = fields(0).Trim
            AInfo.garr(ip) = CSng(fields(1))
            AInfo.sarr(ip) = CSng(fields(2))
            AInfo.oarr(ip) = CSng(fields(3))
            DInfo.Nx(ip) = CInt(fields(4))
            DInfo.Ny(ip) = CInt(fields(5))
            DInfo.FlagPlot(ip) = True
            DInfo.AutoYRange(ip) = True
            ' Signals in one panel: the first is the base, the later ones overlay it in turn.
            DInfo.PlotBase(ip) = ip
            DInfo.TitleP(ip) = DInfo.Title(ip)
            ' Searching backwards finds the nearest earlier signal in the same column and row,
            ' which already belongs to that panel's group, so one match gives the base and the
            ' next overlay number. With panels (1,0), (0,0), (1,0), PlotBase is {0, 1, 0},
            ' PlotOrder {0, 0, 1} and panel title 0 becomes "1_1_1, 1_1_2".
            For jp = ip - 1 To 0 Step -1
                If DInfo.Nx(jp) = DInfo.Nx(ip) And DInfo.Ny(jp) = DInfo.Ny(ip) Then
                    DInfo.PlotBase(ip) = DInfo.PlotBase(jp)
                    DInfo.PlotOrder(ip) = DInfo.PlotOrder(jp) + 1
                    DInfo.TitleP(DInfo.PlotBase(ip)) = DInfo.TitleP(DInfo.PlotBase(ip)) & ", " & DInfo.Title(ip)
                    Exit For
                End If
            Next jp
            ' The grid is one more than the largest column and row used, e.g. columns 0 and 1 in
            ' row 0 give 2 by 1.
            PInfo.Nxplot = Math.Max(PInfo.Nxplot, DInfo.Nx(ip) + 1)
            PInfo.Nyplot = Math.Max(PInfo.Nyplot, DInfo.Ny(ip) + 1)
        Next ip

        For is1 = 0 To nshot - 1
            PInfo.ShotArr(0, is1) = CInt(shots(is1))
            filename = ShotFile(PInfo.ShotArr(0, is1))
            For ip = 0 To nsig - 1
                ' A fresh channel for each shot and signal, filled from that signal's gain,
                ' smoothing and offset.
                ADCC = New ADCChannel
                Call AInfo_to_ADCC(ip, AInfo, ADCC)
                If GetData(filename, DInfo.Title(ip), ADCC.gain, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC) Then
                    ' Moves the samples from the channel's own times onto the common base; interp
                    ' sets points outside the source times to zero.
                    Call interp(PInfo.x0std, PInfo.dt, PInfo.nsample, MakeTime(ADCC), ADCC.data, yarr)
                    For ix = 0 To PInfo.nsample - 1
                        DInfo.Ydata(is1, ip, ix) = yarr(ix)
                    Next ix
                Else
                    ' The loop goes on with the next signal, so one missing file gives one message
                    ' per signal.
                    MessageBox.Show("Cannot read " & DInfo.Title(ip) & " from " & filename)
                End If
            Next ip
        Next is1

        ' Every Plot click opens another window; earlier ones stay open until closed or their
        ' timer ends them.
        Dim FMPlot As New FormMPlot
        With FMPlot
            ReDim .shotnumber(nshot - 1)
            For is1 = 0 To nshot - 1
                .shotnumber(is1) = PInfo.ShotArr(0, is1)
            Next
            .NoofShot = nshot : .Nplot = nsig
            .Nxplot = PInfo.Nxplot : .Nyplot = PInfo.Nyplot
            .xmargin0 = PInfo.xmargin0 : .xmargin1 = PInfo.xmargin1
            .ymargin0 = PInfo.ymargin0 : .ymargin1 = PInfo.ymargin1
            .x0init = PInfo.x0std : .x1init = PInfo.x1std
            ReDim .x0(nsig - 1), .x1(nsig - 1), .dx(nsig - 1), .dy(nsig - 1)
            For ip = 0 To nsig - 1
                .x0(ip) = .x0init : .x1(ip) = .x1init : .dx(ip) = .x1init - .x0init
                ' dy comes from y0 and y1, which this routine never sets, so it starts at zero.
                .dy(ip) = DInfo.y1(ip) - DInfo.y0(ip)
            Next
            ' Arrays are reference types, so the window and DInfo share these arrays.
            .y0 = DInfo.y0 : .y1 = DInfo.y1
            .Nx = DInfo.Nx : .Ny = DInfo.Ny
            .PlotOrder = DInfo.PlotOrder : .PlotBase = DInfo.PlotBase
            .Xdata = PInfo.Xdata : .Ydata = DInfo.Ydata
            .FlagPlot = DInfo.FlagPlot : .AutoYRange = DInfo.AutoYRange
            .Title = DInfo.Title : .TitleP = DInfo.TitleP
            .charsize = PInfo.charsize
            .Grid = PInfo.Grid : .FlagTitle = PInfo.FlagTitle
            .flagGrid = PInfo.flagGrid : .flagZero = PInfo.flagZero
            .IntervalPlot = IntervalPlot
            ' Opens the plot just right of the main window, level with its top.
            .locationx = Left + Width : .locationy = Top
            .Show()
        End With
    End Sub

    Private Sub ButtonOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOption.Click
        Dim FMOption As New FormOption
        FMOption.IntervalShot = IntervalShot
        FMOption.IntervalPlot = IntervalPlot
        FMOption.MaxAutoShot = MaxAutoShot
        ' The three values are read back only on OK; any other result keeps the current ones.
        If FMOption.ShowDialog(Me) = DialogResult.OK Then
            Dim FormOpt As FormOption.FormOptions = FMOption.FormOpt
            IntervalShot = FormOpt.IntervalShot
            IntervalPlot = FormOpt.IntervalPlot
            MaxAutoShot = FormOpt.MaxAutoShot
        End If
    End Sub

    Private Sub CheckAuto_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckAuto.CheckedChanged
        NoofAutoShot = 0
        ' The interval is read only here, so a new shot interval from the options takes effect
        ' when the Auto box is next toggled.
        TimerShot.Interval = IntervalShot * 1000
        TimerShot.Enabled = CheckAuto.Checked
    End Sub

    ''' <summary>
    ''' Plots the shot after the last one in the Shot box once its file is in the data folder.
    ''' </summary>
    Private Sub TimerShot_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerShot.Tick
        Dim shots() As String = TextShot.Text.Split(","c)
        ' The last entry of the Shot box plus one, e.g. "101,102" looks for shot 103.
        Dim nextshot As Integer = CInt(shots(UBound(shots))) + 1
        ' While the file is absent nothing changes and the timer keeps ticking.
        If Not My.Computer.FileSystem.FileExists(ShotFile(nextshot)) Then Exit Sub
        ' The box is left holding only the new shot, so the next tick looks for the shot after it
        ' and the plot shows that shot alone.
        TextShot.Text = CStr(nextshot)
        Call PlotShots()
        NoofAutoShot = NoofAutoShot + 1
        ' Clearing the box raises CheckedChanged, which resets the count and stops the timer; with
        ' a maximum of 1 the first automatic plot ends auto mode.
        If NoofAutoShot >= MaxAutoShot Then CheckAuto.Checked = False
    End Sub

    Private Sub ButtonFFT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFFT.Click
        Dim FMFFT As New FormFFT
        FMFFT.Show()
    End Sub
End Class
