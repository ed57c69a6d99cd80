' Stand-in for the CAMAC data acquisition host, which cannot be had here. It writes shot files in
' the layout that pview's ReadHeader, ana_ routines and ReadData read: a 208-byte ASCII header,
' then per module a 48-byte module record, 48-byte channel records and the clock block, then the
' samples, two bytes each, high byte first.
Public Module ShotWriter
    Public Const Frequency As Integer = 100000 '[Hz]
    Public Const Samples As Integer = 3500
    Public Const PreTrigger As Integer = 500 'samples before t = 0, so t runs from -5 to 30 ms

    Public Structure AdcModule
        Dim Crate As Integer
        Dim Station As Integer
        Dim Type As Integer '6 Aurora14, 10 EC6900, 12 TUSB, 13 EC6910
        Dim Channels As Integer
        Dim Samples As Integer
        Public Sub New(ByVal crate As Integer, ByVal station As Integer, ByVal type As Integer, ByVal channels As Integer)
            Me.Crate = crate : Me.Station = station : Me.Type = type : Me.Channels = channels
            Me.Samples = ShotWriter.Samples
        End Sub
    End Structure

    ''' <summary>
    ''' The modules that the signal codes, signal.txt and camac_sheet.dat read.
    ''' </summary>
    Public Function Modules() As AdcModule()
        Return New AdcModule() {
            New AdcModule(1, 1, 10, 6), New AdcModule(1, 5, 13, 6), New AdcModule(1, 6, 12, 6),
            New AdcModule(1, 7, 6, 6), New AdcModule(1, 9, 13, 4), New AdcModule(1, 10, 10, 6),
            New AdcModule(1, 11, 10, 5), New AdcModule(1, 12, 10, 6), New AdcModule(2, 1, 10, 9),
            New AdcModule(6, 1, 10, 4), New AdcModule(9, 3, 13, 94)}
    End Function

    Private Function Field(ByVal value As String, ByVal width As Integer) As String
        Return value.PadRight(width).Substring(0, width)
    End Function

    Private Function Number(ByVal value As Integer, ByVal width As Integer) As String
        Return CStr(value).PadLeft(width, "0"c)
    End Function

    Private Function ClockBlock(ByVal type As Integer, ByVal nsamples As Integer) As String
        If type = 6 Then
            ' Aurora14 counts its trigger from a 131072-sample ring.
            Return Number(1, 4) & Number(Frequency, 8) & Number(131072 - PreTrigger, 8) & Field("INT", 4) & Field("PRE", 4) &
                Field("10V", 8) & Number(0, 48) & Replace(Space(6), " ", Number(1, 4))
        End If
        Return Number(1, 4) & Number(Frequency, 8) & Number(nsamples - PreTrigger, 8)
    End Function

    ''' <summary>
    ''' Writes one shot file. wave gives the volts of (crate, station, channel) at time t [ms].
    ''' </summary>
    Public Sub WriteShot(ByVal path As String, ByVal shot As Integer, ByVal mods() As AdcModule, ByVal wave As Func(Of Integer, Integer, Integer, Double, Double))
        Dim head As New Text.StringBuilder
        Dim records As New Text.StringBuilder
        Dim data As New IO.MemoryStream
        Dim address, im, ich, i, raw, offset, full As Integer
        Dim voltperbit As Double

        head.Append(Number(4, 4) & Number(shot, 8) & Field(Format(Now, "yyyy/MM/dd HH:mm"), 16) & Field("camacstub", 32))
        head.Append(Number(mods.Length, 4) & Number(shot, 8) & Field("shot", 8) & Field("stand-in shot file", 64) & Field("", 64))
        address = head.Length
        For im = 0 To UBound(mods)
            address += 48 + 48 * mods(im).Channels + ClockBlock(mods(im).Type, mods(im).Samples).Length
        Next
        For Each m In mods
            records.Append(Number(m.Crate, 4) & Number(m.Station, 4) & Number(m.Type, 4) & Field("host" & m.Crate, 32) & Number(m.Channels, 4))
            If m.Type = 13 Then
                offset = 32768 : full = 65535 : voltperbit = 0.000152587890625
            ElseIf m.Type = 12 Then
                offset = 2048 : full = 4095 : voltperbit = 0.00048828125
            Else
                offset = 2048 : full = 4095 : voltperbit = 0.00244140625
            End If
            For ich = 1 To m.Channels
                records.Append(Field(m.Crate & "_" & m.Station & "_" & ich, 32) & Number(address + CInt(data.Length), 8) & Number(2 * m.Samples, 8))
                For i = 0 To m.Samples - 1
                    raw = CInt(Math.Round(wave(m.Crate, m.Station, ich, (i - PreTrigger) * 1000.0 / Frequency) / voltperbit)) + offset
                    raw = Math.Max(0, Math.Min(full, raw))
                    data.WriteByte(CByte(raw \ 256))
                    data.WriteByte(CByte(raw Mod 256))
                Next
            Next
            records.Append(ClockBlock(m.Type, m.Samples))
        Next
        Using f As New IO.FileStream(path, IO.FileMode.Create)
            Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(head.ToString & records.ToString)
            f.Write(bytes, 0, bytes.Length)
            data.WriteTo(f)
        End Using
    End Sub

    ''' <summary>
    ''' Synthetic discharge of 20 ms: a half sine whose height differs by channel and by shot,
    ''' cos/sin pairs on the interferometer channels and negative readings on the EC channels.
    ''' </summary>
    Public Function SyntheticWave(ByVal shot As Integer) As Func(Of Integer, Integer, Integer, Double, Double)
        Return Function(crate As Integer, station As Integer, channel As Integer, t As Double) As Double
                   Dim env As Double = 0
                   If t > 0 And t < 20 Then env = Math.Sin(Math.PI * t / 20)
                   Dim scale As Double = 1 + 0.1 * (shot Mod 5)
                   Dim phase As Double = 2 * Math.PI * (1 + 0.5 * (shot Mod 3)) * env
                   Select Case crate * 10000 + station * 100 + channel
                       Case 10705, 11105, 60103
                           Return 0.8 * Math.Cos(phase)
                       Case 10706, 11206, 60104
                           Return 0.8 * Math.Sin(phase)
                       Case 10903, 10904, 10501, 10502
                           Return -0.5 * scale * env
                   End Select
                   Return (0.2 + 0.05 * (channel Mod 10)) * scale * env
               End Function
    End Function

    ''' <summary>
    ''' camacstub FOLDER SHOT [SHOT ...]: writes FOLDER/Nxxxxx for each shot.
    ''' </summary>
    Public Sub Main(ByVal args() As String)
        For i As Integer = 1 To UBound(args)
            Dim shot As Integer = CInt(args(i))
            WriteShot(IO.Path.Combine(args(0), "N" & Format(shot, "00000")), shot, Modules(), SyntheticWave(shot))
        Next
    End Sub
End Module
