Imports camacstub
Imports camacstub.ShotWriter

''' <summary>
''' Each code family of GetData on a shot file written by the stand-in's writer with a known
''' waveform.
''' </summary>
Public Class SignalCodeTests
    ''' <summary>
    ''' Sheet entries that every GetData call in these tests looks codes up in; the constructor
    ''' fills it, so each test starts from the shipped sheet.
    ''' </summary>
    Private ReadOnly MInfo(1000) As MagInfo

    Public Sub New()
        ' xUnit builds a new instance for every test, so the folder and working directory are set
        ' up again, and windows left by the previous test are closed, before each test runs.
        ProgramFolder.Enter()
        Assert.True(read_camac_sheet(Prog, MInfo, "\camac_sheet.dat"))
    End Sub

    Private Shared Function Shot(ByVal number As Integer, ByVal wave As Func(Of Integer, Integer, Integer, Double, Double), ParamArray mods() As AdcModule) As String
        ' The shot file name is N plus the number padded to five digits, e.g. 201 gives N00201,
        ' inside the data folder.
        Dim file = Path.Combine(Data, "N" & Format(number, "00000"))
        WriteShot(file, number, mods, wave)
        Return file
    End Function

    ''' <summary>
    ''' A step at t = 0 to the volts that volts gives for (crate, station, channel).
    ''' </summary>
    Private Shared Function StepTo(ByVal volts As Func(Of Integer, Integer, Integer, Double)) As Func(Of Integer, Integer, Integer, Double, Double)
        ' Gives 0 for any t below 0 and the channel's constant from t = 0 on; e.g. t = -1 reads 0.
        Return Function(c, s, ch, t) If(t >= 0, volts(c, s, ch), 0)
    End Function

    Private Function Read(ByVal file As String, ByVal code As String, Optional ByVal gain As Single = 1, Optional ByVal offset As Single = -100) As ADCChannel
        Dim ADCC As ADCChannel
        ' The code is the assertion message, so a failed read names the code that failed; gain 1
        ' and offset -100 are the defaults when a test gives none.
        Assert.True(GetData(file, code, gain, offset, 0, MInfo, ADCC), code)
        Return ADCC
    End Function

    Private Function ValueAt(ByVal file As String, ByVal code As String, ByVal t As Double, Optional ByVal gain As Single = 1, Optional ByVal offset As Single = -100) As Single
        Dim ADCC = Read(file, code, gain, offset)
        ' Converts t in milliseconds to seconds, subtracts the series start and divides by the
        ' step; e.g. with stime -0.005 and timestep 0.00001, t = 10 gives (0.01 + 0.005) / 0.00001
        ' = 1500.
        Return ADCC.data(CInt((t / 1000 - ADCC.stime) / ADCC.timestep))
    End Function

    Private Shared Sub Near(ByVal expected As Double, ByVal actual As Double, Optional ByVal tolerance As Double = 0.002)
        ' The range is inclusive on both ends, with 0.002 either side by default.
        Assert.InRange(actual, expected - tolerance, expected + tolerance)
    End Sub

    <Fact>
    Public Sub AddressCodeReadsItsChannelWithTheTypedGainAndOffset()
        ' The wave depends on both channel and time, so a read of the wrong channel or the wrong
        ' sample gives a different value.
        Dim file = Shot(201, Function(c, s, ch, t) 0.1 * ch + 0.05 * t, New AdcModule(1, 7, 6, 6), New AdcModule(1, 8, 12, 3))
        Dim ADCC = Read(file, "1_7_5", 2, 0)
        Near(-5, ADCC.stime * 1000, 0.000001)
        Near(0.5 * 0.05 * 10, ADCC.data(1500), 0.003)
        ' The value read is multiplied back by the typed gain 2 before it is compared with the
        ' wave at channel 3 and 10 ms, 0.3 + 0.5 = 0.8.
        Near(0.3 + 0.05 * 10, ValueAt(file, "1_8_3", 10, 2) * 2, 0.003)
    End Sub

    <Fact>
    Public Sub SheetNameReadsItsChannelWithTheSheetGain()
        Dim file = Shot(202, Function(c, s, ch, t) 0.087 * ch, New AdcModule(1, 1, 13, 6))
        ' The typed gain 7 does not appear in the expected value, which is 0.522 / 0.174 = 3; for
        ' a sheet name the gain comes from the sheet.
        Near(0.087 * 6 / (0.5 * 0.348), ValueAt(file, "Ip", 10, gain:=7))
    End Sub

    <Fact>
    Public Sub InterferometerCodesGiveTheDensityOfThePhaseRamp()
        ' One turn every 10 ms on the C and S pairs of both interferometers.
        Dim ramp = Function(c As Integer, s As Integer, ch As Integer, t As Double) As Double
                       Dim phase = 2 * Math.PI * Math.Max(t, 0) / 10
                       ' Channel 5 carries the cosine and every other channel the sine, both of
                       ' amplitude 0.8, with the phase held at 0 before t = 0.
                       Return 0.8 * If(ch = 5, Math.Cos(phase), Math.Sin(phase))
                   End Function
        Dim file = Shot(203, ramp, New AdcModule(1, 7, 6, 6), New AdcModule(1, 11, 10, 5), New AdcModule(1, 12, 10, 6))
        ' The expected density scales with the turns completed: two at 20 ms and 1.5 at 15 ms,
        ' with the 150 and 2140 codes scaled by 50/104 and 140/104 against 104.
        Near(-2 * 0.77, ValueAt(file, "_NL104", 20, offset:=0), 0.01)
        Near(-2 * 0.77 * 50 / 104, ValueAt(file, "_NL150", 20, offset:=0), 0.01)
        Near(-1.5 * 0.77 * 140 / 104, ValueAt(file, "_NL2140", 15, offset:=0), 0.01)
        ' Before the start time of an off code the phase is that of the plain code.
        Near(ValueAt(file, "_NL104", 5, offset:=0), ValueAt(file, "_NL104off010120", 5, offset:=0), 0.0001)
        ' The off code keeps the series length of its plain code.
        Assert.Equal(Read(file, "_NL104").data.Length, Read(file, "_NL104off010120").data.Length)
    End Sub

    <Fact>
    Public Sub IpcorrectCorrectsByTfAlwaysAndByPfInTheirShotRanges()
        ' TF, Ip, PF2 and PF3 step to 1 after their gains -0.15, 0.174, 0.4 and 0.024; PF1 stays 0.
        Dim volts = StepTo(Function(c, s, ch) If(ch = 1, -0.15, If(ch = 6, 0.174, If(ch = 4, 0.4, If(ch = 5, 0.024, 0)))))
        Dim tf = Math.Exp(-199.5 * 0.01 / 1.56)
        Dim pf2 = Math.Exp(-999.5 * 0.01 / 5.3)
        Dim pf3 = Math.Exp(-1499.5 * 0.01 / 5.7)
        ' Expected value when only the TF term applies; shot 50000 expects just this, while 43940
        ' and 43900 also subtract a PF2 or a PF3 term.
        Dim outside = 1 - (-2.26 + 3.8 * tf) / 10
        Near(outside, ValueAt(Shot(50000, volts, New AdcModule(1, 1, 13, 6)), "_Ipcorrect", 15))
        Near(outside - (-2.7 + 9.2 * pf2) / 10, ValueAt(Shot(43940, volts, New AdcModule(1, 1, 13, 6)), "_Ipcorrect", 15))
        Near(outside - (0.32 - 0.9 * pf3) / 10, ValueAt(Shot(43900, volts, New AdcModule(1, 1, 13, 6)), "_Ipcorrect", 15))
    End Sub

    <Fact>
    Public Sub RefCodeGivesThePhaseOfItsPair()
        Dim ramp = Function(c As Integer, s As Integer, ch As Integer, t As Double) As Double
                       Dim phase = 2 * Math.PI * Math.Max(t, 0) / 10
                       ' Channel 3 carries the cosine; both channels sit 0.032 below zero.
                       Return 0.5 * If(ch = 3, Math.Cos(phase), Math.Sin(phase)) - 0.032
                   End Function
        Near(-2 * 0.096, ValueAt(Shot(204, ramp, New AdcModule(6, 1, 10, 4)), "_Ref20070713", 20, offset:=0))
    End Sub

    <Fact>
    Public Sub RfAndLhCodesCalibrateTheirChannels()
        ' On crate 9, channel 49 steps to 1 and the other channels to 0.99; every channel on the
        ' other crates steps to 0.5.
        Dim file = Shot(205, StepTo(Function(c, s, ch) If(c = 9, If(ch = 49, 1, 0.99), 0.5)),
                        New AdcModule(1, 12, 12, 6), New AdcModule(1, 6, 12, 6), New AdcModule(1, 5, 13, 6), New AdcModule(9, 3, 13, 64))
        Dim x = 0.5
        Near((-0.000062465 + 0.011249 * x + 0.0091971 * x ^ 2 + 0.026956 * x ^ 3 - 0.015812 * x ^ 4) * 10 ^ 7.127 / 1000, ValueAt(file, "_RFF1", 10), 0.02)
        Near((-145.6 + 578.29) * Math.PI / 180, ValueAt(file, "_LHPHAF1T", 10), 0.002)
        Near(10 ^ ((8.6717 * Math.Log(0.99 / 9.9) + 41.28 + 50) / 10) * 0.000001, ValueAt(file, "_LHPOWF1T", 10), 0.01)
        Near(10.568 * x + 31.422 * x ^ 2 + 3.4219 * x ^ 3, ValueAt(file, "_LHINFWD", 10), 0.02)
        Near(12.212 * x + 43.184 * x ^ 2, ValueAt(file, "_LHSAREF", 10), 0.02)
        ' At t = -1 the reading is still 0, and the polynomial has no constant term, so the result
        ' is exactly 0.
        Assert.Equal(0, ValueAt(file, "_LHINFWD", -1))
    End Sub

    <Fact>
    Public Sub Ec82CodesConvertOnlyNegativeReadings()
        ' Only channel 3 goes negative; every other channel steps to +0.3.
        Dim file = Shot(206, StepTo(Function(c, s, ch) If(ch = 3, -0.5, 0.3)), New AdcModule(1, 9, 13, 4), New AdcModule(1, 5, 13, 2))
        Near(10 ^ ((8.72 * Math.Log((-477 - 43) / -269.2) + 9.8 + 51.4) / 10) / 1000000, ValueAt(file, "_EC82FWD", 10))
        ' The positive readings give exactly 0, as the test name requires.
        Assert.Equal(0, ValueAt(file, "_EC82REF", 10))
        Assert.Equal(0, ValueAt(file, "_EC82FOLD", 10))
    End Sub

    <Fact>
    Public Sub GrillCodesUseTheShotMapAndSumAllFourGrills()
        ' One volt above each grill's offset, so the power is 10^((c0 + adj)/10).
        Dim older = Shot(43301, StepTo(Function(c, s, ch) 1.0102), New AdcModule(1, 6, 10, 6), New AdcModule(1, 10, 10, 6), New AdcModule(1, 11, 10, 4))
        Near(10 ^ (6.5901 / 10), ValueAt(older, "_GR1FWDPOW", 10), 0.01)
        ' Mod binds looser than *, so this is (360 * 1.2117) Mod 360: (1.0102 + 0.083) / 5.163 =
        ' 0.2117, plus 1 gives 1.2117, times 360 gives 436.2, so 76.2 degrees.
        Near(360 * ((1.0102 + 0.083) / 5.163 + 1) Mod 360, ValueAt(older, "_GR1FWDPHA", 10), 0.2)
        Dim offsets() As Double = {0.0102, 0.0104, 0.0123, 0.0118}
        ' Channels 77 to 80 step to 1 plus the matching offset, e.g. channel 79 to 1.0123; all
        ' other channels step to 0.5.
        Dim newer = Shot(99302, StepTo(Function(c, s, ch) If(ch >= 77 And ch <= 80, 1 + offsets(ch - 77), 0.5)), New AdcModule(9, 3, 13, 94))
        Near(10 ^ ((-13.634 + 19.912) / 10), ValueAt(newer, "_GR1FWDPOW", 10), 0.01)
        ' Before the step the power is exactly 0.
        Assert.Equal(0, ValueAt(newer, "_GR1FWDPOW", -1))
        Dim sum = 0.0
        For Each code In {"_GR1FWDPOW", "_GR2FWDPOW", "_GR3FWDPOW", "_GR4FWDPOW"}
            sum += ValueAt(newer, code, 10)
        Next
        Near(sum, ValueAt(newer, "_GRAFWDPOW", 10), 0.0001)
    End Sub

    <Fact>
    Public Sub RoutAndZoutFollowTheSaddleFluxes()
        ' Fluxes on the parabola 1 - 4 (z - 0.05)^2 at the five heights, SO6 = 0.
        Dim f = Function(z As Double) 1 - 4 * (z - 0.05) ^ 2
        ' Indexed by channel minus one; channels 5 to 8 hold the change of the parabola between
        ' neighbouring heights, so adding them one by one to channel 3's value gives the flux at
        ' each height in turn.
        Dim volts() As Double = {1, 0.5, f(-0.247), 0.7, f(0.147) - f(0.247), f(0) - f(0.147), f(-0.147) - f(0), f(-0.247) - f(-0.147), 0}
        Dim file = Shot(207, StepTo(Function(c, s, ch) volts(ch - 1)), New AdcModule(2, 1, 13, 9))
        ' f(0) = 1 - 4 * 0.0025 = 0.99.
        Dim fluxm = f(0)
        Near(0.7 - (fluxm - 0.7) / 1 * 0.68 / 0.7 / 2 / Math.PI / 0.7, ValueAt(file, "_Rout", 10))
        ' Halving channel 2 against channel 1 doubles the shift: _Rout expects about 0.636, _Rout8
        ' about 0.572.
        Near(0.7 - (fluxm - 0.7) / 0.5 * 0.68 / 0.7 / 2 / Math.PI / 0.7, ValueAt(file, "_Rout8", 10))
        ' The parabola peaks at z = 0.05, which is the expected Zout.
        Near(0.05, ValueAt(file, "_Zout", 10), 0.003)
    End Sub

    <Fact>
    Public Sub UnreadableCodesAndModulesReturnFalse()
        Dim ADCC As ADCChannel
        Dim file = Shot(208, Function(c, s, ch, t) 0.1, New AdcModule(1, 1, 10, 2))
        Assert.False(GetData(file, "XYZ", 1, -100, 0, MInfo, ADCC))
        Assert.False(GetData(file, "5_5_1", 1, -100, 0, MInfo, ADCC))
        ' Appending x names a file that does not exist.
        Assert.False(GetData(file & "x", "1_1_1", 1, -100, 0, MInfo, ADCC))
        Assert.False(ReadData(Path.Combine(Data, "missing", "N00208"), ADCC))

        Dim empty = New AdcModule(1, 1, 10, 2) With {.Samples = 0}
        ' A module with no samples makes the read fail.
        Assert.False(GetData(Shot(209, Function(c, s, ch, t) 0.1, empty), "1_1_1", 1, -100, 0, MInfo, ADCC))

        ' A module of type 99 is written ahead of a readable one; the read fails with one dialog,
        ' which WithDialogs closes and records.
        Dim texts = WithDialogs(Sub() Assert.False(GetData(Shot(210, Function(c, s, ch, t) 0.1, New AdcModule(1, 2, 99, 1), New AdcModule(1, 1, 10, 2)), "1_1_1", 1, -100, 0, MInfo, ADCC)))
        Assert.StartsWith("Unsupported Type =99", Assert.Single(texts))
    End Sub
End Class
