' Reads digitized waveforms from binary shot files and turns them into calibrated time series held
' in an ADCChannel. Check_CSCtext classifies a channel text, and GetData routes it either to the
' generic path or to GetData_custom. The generic path resolves crate, station and channel, then
' runs ReadHeader and ReadData. GetData_custom picks a special handler by the text's prefix.
' ReadHeader walks the file's fixed-width ASCII header to fill the channel's sample count, time
' base, scaling and byte address, and ReadData must follow it on the same ADCChannel to decode,
' smooth and offset-correct the samples. Special handlers read one or more such channels and
' combine them through the Cal routines: phase unwrapping, pickup corrections, power calibrations
' and saddle-loop flux combinations. Times are held in seconds inside ADCChannel, while offset,
' smoothing and window times arrive in milliseconds.
Imports System.Math
Imports System.Array

Module DataAccess

#Region "'Functions returning Time array'"

    ''' <summary>
    ''' Builds the time axis in milliseconds from the stime and timestep that ReadHeader stored in
    ''' seconds. For example, stime -0.1 and timestep 0.0001 give -100 ms at index 0 and 0 ms at
    ''' index 1000. The array has exactly ADCC.samples entries, the same length ReadData gives
    ''' ADCC.data.
    ''' </summary>
    Public Function MakeTime(ByVal ADCC As ADCChannel) As Single()
        Dim itime(0 To ADCC.samples - 1) As Single
        Dim itemp As Integer
        For itemp = 0 To ADCC.samples - 1
            itime(itemp) = (ADCC.stime + itemp * ADCC.timestep) * 1000 'ms
        Next
        Return itime
    End Function
#End Region

#Region "Functions related to CSC text: can be independent of camac.cd"

    ''' <summary>
    ''' Classifies a channel text into four codes that GetData and Ana_CSCtext branch on: 0 for a
    ''' literal crate_station_channel text, 1 when search_camac finds it in MInfo, 2 for other texts
    ''' starting with an underscore, and 3 otherwise. The digit test runs first, so a text beginning
    ''' with 1 to 9 is never looked up in MInfo.
    ''' </summary>
    Public Function Check_CSCtext(ByVal CSCtext As String, ByVal MInfo() As MagInfo) As Integer
        'CSCtext type or camac.cfg
        Dim firstchar As Char
        firstchar = CChar(Mid(CSCtext, 1, 1))
        ' Text-mode StrComp on the single first character accepts only 1 through 9; a text
        ' starting with 0 falls through to the table lookup.
        If StrComp(firstchar, "1", CompareMethod.Text) >= 0 And StrComp(firstchar, "9", CompareMethod.Text) <= 0 Then 'camac.cfg
            Return 0
        End If
        'check camac.cd
        Dim ir As Integer
        ' The table lookup comes before the underscore test, so an underscore text that
        ' search_camac matches is classified 1 and takes the generic path rather than
        ' GetData_custom.
        If search_camac(CSCtext, MInfo, ir) Then
            Return 1 ' information is in camac.cd.
        ElseIf firstchar = "_" Then
            Return 2 ' information is in menual entering under _
        Else
            Return 3 ' no information (not defined yet)
        End If
    End Function

    ''' <summary>
    ''' Resolves a channel text to crate, station and channel through the ByRef outputs. For a
    ''' literal text such as "3_5_2" it splits on underscores and leaves gain as the caller passed
    ''' it. For a table match it copies the MInfo entry at the position search_camac returns and
    ''' sets gain to that entry's Gain times Sensitivity. Returns False, changing nothing, when
    ''' neither applies.
    ''' </summary>
    Public Function Ana_CSCtext(ByVal MInfo() As MagInfo, ByVal CSCtext As String, ByRef crate As Integer, ByRef station As Integer, ByRef channel As Integer, ByRef gain As Single) As Boolean
        'camac.cd
        Dim mpos As Integer
        Dim CTextarr(2) As String
        If Check_CSCtext(CSCtext, MInfo) = 0 Then 'camac.cfg
            ' The literal form needs at least three underscore-separated integer fields; CInt
            ' raises on a non-numeric field, and fewer than three fields leaves index 2 out of
            ' range.
            CTextarr = CSCtext.Split("_"c)
            crate = CInt(CTextarr(0))
            station = CInt(CTextarr(1))
            channel = CInt(CTextarr(2))
            Return True
        ElseIf search_camac(CSCtext, MInfo, mpos) Then 'camac.cd
            crate = MInfo(mpos).Crate
            station = MInfo(mpos).Station
            channel = MInfo(mpos).Channel
            ' gain is overwritten only on this branch, which is why GetData_camac passes its own
            ' ByVal gain through and then stores whatever comes back.
            gain = MInfo(mpos).Gain * MInfo(mpos).Sensitivity
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Get Data"

    ''' <summary>
    ''' Entry point for one channel. Codes 0 and 1 go to GetData_camac and code 2 to GetData_custom;
    ''' code 3 matches neither case, so the function ends with its default False. gain, offsettiming
    ''' (ms) and smoothingtime (ms) are forwarded unchanged, and ADCC is filled in place.
    ''' </summary>
    Public Function GetData(ByVal filename As String, ByVal CSCtext As String, ByVal gain As Single, ByVal offsettiming As Single, ByVal smoothingtime As Single, ByVal MInfo() As MagInfo, ByRef ADCC As ADCChannel) As Boolean
        'camac.cfg or camac.cd (CSCtext type)
        Select Case Check_CSCtext(CSCtext, MInfo)
            Case Is <= 1
                Return GetData_camac(filename, CSCtext, gain, offsettiming, smoothingtime, MInfo, ADCC)
            Case 2
                Return GetData_custom(filename, CSCtext, gain, offsettiming, smoothingtime, MInfo, ADCC)
        End Select
    End Function

    ''' <summary>
    ''' Generic path: fills crate, station and channel on ADCC and records gain, offset time and
    ''' smoothing time. ReadHeader must then locate the channel before ReadData decodes it. Whatever
    ''' Ana_CSCtext leaves in crate, station and channel is exactly what ReadHeader searches for.
    ''' </summary>
    Public Function GetData_camac(ByVal filename As String, ByVal CSCtext As String, ByVal gain As Single, ByVal offsettiming As Single, ByVal smoothingtime As Single, ByVal MInfo() As MagInfo, ByRef ADCC As ADCChannel) As Boolean
        'camac.cfg or camac.cd
        Ana_CSCtext(MInfo, CSCtext, ADCC.crate, ADCC.station, ADCC.channel, gain)
        ' These three fields must be set before ReadData, which divides by gain, smooths over
        ' smoothingtime and applies Offset_Correction at offsettiming.
        ADCC.gain = gain : ADCC.offsettiming = offsettiming : ADCC.smoothingtime = smoothingtime
        If Not ReadHeader(filename, ADCC) Then
            Return False 'header info not found
        Else
            Return ReadData(filename, ADCC)
        End If
    End Function

    ''' <summary>
    ''' Parses the optional window written after an "off" suffix: three characters from cstart give
    ''' the start time and the next three the stop time, both in ms. Example: "_NL104off020110" with
    ''' cstart 10 gives Ts "020" and Te "110", so 20 and 110. With nothing after "off", Mid returns
    ''' empty strings and the defaults 0 and 130 apply. A start with no stop still gets the stop
    ''' default of 130.
    ''' </summary>
    Private Sub cal_t_start_stop(ByVal CSCtext As String, ByVal cstart As Integer, ByRef tstart As Single, ByRef tstop As Single)
        Dim Ts As String
        Dim Te As String
        Ts = Mid(CSCtext, cstart, 3) 'starting from where crate info is
        Te = Mid(CSCtext, cstart + 3, 3)
        If Ts = "" Then
            tstart = 0
        Else
            tstart = CSng(Ts)
        End If
        If Te = "" Then
            tstop = 130
        Else
            tstop = CSng(Te)
        End If
    End Sub


    ''' <summary>
    ''' Decodes the NL family of texts into a frequency, a channel set and an optional baseline
    ''' window. The forms are "_NL&lt;f&gt;", "_NL1&lt;f&gt;" and "_NL2&lt;f&gt;", with f of 104,
    ''' 140 or 50. The 1 or 2 selects SetNLdata or SetNLdata2, and the bare form uses set 1. An
    ''' "off" suffix routes to Get_NL104off with a window parsed from just after the suffix; any
    ''' other text returns False.
    ''' </summary>
    Public Function GetData_NL(ByVal filename As String, ByVal CSCtext As String, ByRef ADCC As ADCChannel) As Boolean
        'NL (calculate phase) camac.cfg or camac.cd
        Dim length As Integer
        Dim tstart As Single
        Dim tstop As Single

        CSCtext = CSCtext.Trim()
        length = CSCtext.Length()

        'NL method 1
        If Mid(CSCtext, 2, length - 1) = "NL104" Then
            ' The exact forms compare the whole text after the leading character, so each one is
            ' tested before its "off" prefix form; "_NL104off" fails the exact test and is caught
            ' by the next branch.
            Return Get_NL104(filename, 104, 1, ADCC)
        ElseIf Mid(CSCtext, 2, 8) = "NL104off" Then
            ' Position 10 is the first character after the nine characters of "_NL104off"; the
            ' other branches use 9 or 11 for their shorter or longer forms.
            Call cal_t_start_stop(CSCtext, 10, tstart, tstop)
            Return Get_NL104off(filename, 104, 1, ADCC, tstart, tstop)
        ElseIf Mid(CSCtext, 2, length - 1) = "NL140" Then
            Return Get_NL104(filename, 140, 1, ADCC)
        ElseIf Mid(CSCtext, 2, 8) = "NL140off" Then
            Call cal_t_start_stop(CSCtext, 10, tstart, tstop)
            Return Get_NL104off(filename, 140, 1, ADCC, tstart, tstop)
        ElseIf Mid(CSCtext, 2, length - 1) = "NL50" Then
            Return Get_NL104(filename, 50, 1, ADCC)
        ElseIf Mid(CSCtext, 2, 7) = "NL50off" Then
            Call cal_t_start_stop(CSCtext, 9, tstart, tstop)
            Return Get_NL104off(filename, 50, 1, ADCC, tstart, tstop)

        ElseIf Mid(CSCtext, 2, length - 1) = "NL1104" Then
            Return Get_NL104(filename, 104, 1, ADCC)
        ElseIf Mid(CSCtext, 2, 9) = "NL1104off" Then
            Call cal_t_start_stop(CSCtext, 11, tstart, tstop)
            Return Get_NL104off(filename, 104, 1, ADCC, tstart, tstop)
        ElseIf Mid(CSCtext, 2, length - 1) = "NL1140" Then
            Return Get_NL104(filename, 140, 1, ADCC)
        ElseIf Mid(CSCtext, 2, 9) = "NL1140off" Then
            Call cal_t_start_stop(CSCtext, 11, tstart, tstop)
            Return Get_NL104off(filename, 140, 1, ADCC, tstart, tstop)
        ElseIf Mid(CSCtext, 2, length - 1) = "NL150" Then
            ' Here the 1 is the channel-set digit, so "_NL150" means frequency 50 with set 1, not
            ' 150.
            Return Get_NL104(filename, 50, 1, ADCC)
        ElseIf Mid(CSCtext, 2, 8) = "NL150off" Then
            Call cal_t_start_stop(CSCtext, 10, tstart, tstop)
            Return Get_NL104off(filename, 50, 1, ADCC, tstart, tstop)

        ElseIf Mid(CSCtext, 2, length - 1) = "NL2104" Then
            ' Set 2 reads its C and S channels through SetNLdata2 instead of SetNLdata.
            Return Get_NL104(filename, 104, 2, ADCC)
        ElseIf Mid(CSCtext, 2, 9) = "NL2104off" Then
            Call cal_t_start_stop(CSCtext, 11, tstart, tstop)
            Return Get_NL104off(filename, 104, 2, ADCC, tstart, tstop)

        ElseIf Mid(CSCtext, 2, length - 1) = "NL2140" Then
            Return Get_NL104(filename, 140, 2, ADCC)
        ElseIf Mid(CSCtext, 2, 9) = "NL2140off" Then
            Call cal_t_start_stop(CSCtext, 11, tstart, tstop)
            Return Get_NL104off(filename, 140, 2, ADCC, tstart, tstop)
        ElseIf Mid(CSCtext, 2, length - 1) = "NL250" Then
            Return Get_NL104(filename, 50, 2, ADCC)
        ElseIf Mid(CSCtext, 2, 8) = "NL250off" Then
            Call cal_t_start_stop(CSCtext, 10, tstart, tstop)
            Return Get_NL104off(filename, 50, 2, ADCC, tstart, tstop)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Handles underscore texts by their prefix after the first character, tested in a fixed order:
    ''' NL, Ipcorrect, the reference-phase text, RF, LHP, LHI/LHT/LHS, EC82, GR, then rout and zout.
    ''' Earlier prefixes win, so a new prefix must not start with an earlier one. Texts matching
    ''' none of them return False.
    ''' </summary>
    Public Function GetData_custom(ByVal filename As String, ByVal CSCtext As String, ByVal gain As Single, ByVal offsettiming As Single, ByVal smoothingtime As Single, ByVal MInfo() As MagInfo, ByRef ADCC As ADCChannel) As Boolean
        'camac.cd (CSCtext type)
        Dim length As Integer

        ' Stored first so every handler sees the caller's gain, offset time and smoothing time,
        ' though several Set routines overwrite some of them with fixed values.
        ADCC.gain = gain : ADCC.offsettiming = offsettiming : ADCC.smoothingtime = smoothingtime
        CSCtext = CSCtext.Trim()
        length = CSCtext.Length()

        'NL
        If Mid(CSCtext, 2, 2) = "NL" Then
            Return GetData_NL(filename, CSCtext, ADCC)
        End If

        'Ip OK
        If Mid(CSCtext, 2, length - 1) = "Ipcorrect" Then
            Return Get_Ipcorrect(filename, ADCC)
        End If

        'Ref 20070713
        If Mid(CSCtext, 2, length - 1) = "Ref20070713" Then
            Return Get_Ref20070713(filename, ADCC)
        End If

        'RF
        If Mid(CSCtext, 2, 2) = "RF" Then
            Return Get_RF(filename, ADCC, CSCtext)
        ElseIf Mid(CSCtext, 2, 3) = "LHP" Then
            Return Get_RF200(filename, ADCC, CSCtext)
        ElseIf Mid(CSCtext, 2, 3) = "LHI" Then
            ' These three prefixes share Get_RF200_camac, where the five-character code from
            ' position 4 (for example INFWD, SAREF or TRFWD) chooses the channel.
            Return Get_RF200_camac(filename, ADCC, CSCtext)
        ElseIf Mid(CSCtext, 2, 3) = "LHT" Then
            Return Get_RF200_camac(filename, ADCC, CSCtext)
        ElseIf Mid(CSCtext, 2, 3) = "LHS" Then
            Return Get_RF200_camac(filename, ADCC, CSCtext)
        End If

        'EC
        If Mid(CSCtext, 2, 4) = "EC82" Then
            Return Get_EC82(filename, ADCC, CSCtext)
        End If

        'GRIL
        If Mid(CSCtext, 2, 2) = "GR" Then
            Return Get_GRIL0(filename, ADCC, CSCtext)
        End If

        ' Compared case-insensitively, unlike the prefixes above; the offset and smoothing times
        ' passed on are the ones just stored on ADCC.
        If Mid(CSCtext, 2, 4).ToLower() = "rout" Then
            Return Get_Rout(filename, CSCtext, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC)
        End If

        If Mid(CSCtext, 2, 4).ToLower() = "zout" Then
            Return Get_Zout(filename, CSCtext, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC)
        End If
        Return False
    End Function

#End Region


#Region "Individual Get Data"

    ''' <summary>
    ''' Takes the shot number from the end of the path. When the sixth character from the end is N,
    ''' the last five characters are parsed; otherwise the last six are. For example, "d/N49000"
    ''' (length 8, position 3 is N) gives 49000, and "d/123456" gives 123456. CInt raises if those
    ''' characters are not numeric. The result drives the shot-range branches in Get_Ipcorrect and
    ''' the GRIL routines.
    ''' </summary>
    Private Function ExtractShotNumber(ByVal filename As String) As Integer
        'filename must have format -> "x/xxxxxxxxx.xxx" ex, "N049000.004"
        Dim length As Integer
        Dim ishot As Integer
        length = filename.Length
        If Mid(filename, length - 5, 1) = "N" Then
            ishot = CInt(Mid(filename, length - 4, 5))
        Else
            ishot = CInt(Mid(filename, length - 5, 6))
        End If
        Return ishot
    End Function

#Region "Read Header and Data"

    ''' <summary>
    ''' Reads one fixed-width text field: converts ilength bytes from istart with Chr and advances
    ''' the ByRef cursor istart by ilength, so consecutive calls walk the header fields in order.
    ''' Header numbers are stored as ASCII digits, hence the CInt around most calls.
    ''' </summary>
    Private Function BytetoString(ByVal bytearr() As Byte, ByRef istart As Integer, ByVal ilength As Integer) As String
        Dim ipos As Integer
        Dim str As String = ""
        For ipos = istart To istart + ilength - 1
            str = str & Chr(bytearr(ipos))
        Next
        istart = istart + ilength
        Return str
    End Function

    ''' <summary>
    ''' Parses one station's block: channeln 48-byte channel records (32-byte name, 8-digit byte
    ''' address, 8-digit byte count) followed by a 20-byte clock record (4-character field, 8-digit
    ''' frequency, 8-digit trigger index). Returns the target channel's address, or 0 when the
    ''' 1-based targetchannel is not in this block. Returns -100 as soon as any record has a zero
    ''' byte count. Only a nonzero address writes the time base, offset, volts-per-bit and address
    ''' into ADCC.
    ''' </summary>
    Private Function ana_EC6900(ByVal filenumber As Integer, ByVal channeln As Integer, ByVal targetchannel As Integer, ByRef ADCC As ADCChannel) As Integer
        Dim ihead As Integer
        Dim clocktemp() As Byte
        Dim chname As String
        Dim channeltemp(0 To 47) As Byte
        Dim ipoint, ich, chaddress, itrigger, isamples, ifreq As Integer
        Dim chsamples As Integer = 0
        Dim iaddress As Integer = 0
        For ich = 0 To channeln - 1
            ' Each FileGet reads the next 48 bytes from the current file position, so the caller
            ' must leave the position at the start of this block.
            FileGet(filenumber, channeltemp)
            ipoint = 0
            chname = BytetoString(channeltemp, ipoint, 32)
            chaddress = CInt(BytetoString(channeltemp, ipoint, 8))
            chsamples = CInt(BytetoString(channeltemp, ipoint, 8))
            If chsamples = 0 Then Return -100
            ' Channel numbers count from 1 against the 0-based loop index.
            If targetchannel = ich + 1 Then iaddress = chaddress
        Next
        ' Two bytes per sample. The count comes from the last record read in the loop, not the
        ' target's, and CInt rounds halves to even, so 4097 bytes give 2048 samples.
        isamples = CInt(chsamples / 2)
        ReDim clocktemp(0 To 19)
        ' The clock record is read even when the target is absent, which leaves the file position
        ' at the next station record for ReadHeader's loop.
        FileGet(filenumber, clocktemp)
        ipoint = 0
        ihead = CInt(BytetoString(clocktemp, ipoint, 4))
        ifreq = CInt(BytetoString(clocktemp, ipoint, 8))
        itrigger = CInt(BytetoString(clocktemp, ipoint, 8))
        If iaddress <> 0 Then
            ADCC.channel = targetchannel
            ADCC.samples = isamples
            ADCC.timestep = 1 / ifreq
            ' Start time in seconds, chosen so that index isamples - itrigger falls at t = 0.
            ' Example: ifreq 10000, isamples 4096 and itrigger 1024 give timestep 0.0001 and stime
            ' -0.3072, so sample 3072 is at 0.
            ADCC.stime = -ADCC.timestep * (isamples - itrigger)
            ' Raw code that ReadData maps to zero; ReadData also derives its high-byte mask from
            ' it, and 2048 keeps the low 4 bits of the high byte.
            ADCC.offset = 2048
            ADCC.voltperbit = 0.00244140625
            ADCC.address = iaddress
        End If
        Return iaddress
    End Function

    ''' <summary>
    ''' Same record layout and logic as the parser above; only voltperbit differs, and offset stays
    ''' 2048.
    ''' </summary>
    Private Function ana_TUSB(ByVal filenumber As Integer, ByVal channeln As Integer, ByVal targetchannel As Integer, ByRef ADCC As ADCChannel) As Integer
        Dim ihead As Integer
        Dim clocktemp() As Byte
        Dim chname As String
        Dim channeltemp(0 To 47) As Byte
        Dim ipoint, ich, chaddress, itrigger, isamples, ifreq As Integer
        Dim chsamples As Integer = 0
        Dim iaddress As Integer = 0
        For ich = 0 To channeln - 1
            FileGet(filenumber, channeltemp)
            ipoint = 0
            chname = BytetoString(channeltemp, ipoint, 32)
            chaddress = CInt(BytetoString(channeltemp, ipoint, 8))
            chsamples = CInt(BytetoString(channeltemp, ipoint, 8))
            If chsamples = 0 Then Return -100
            If targetchannel = ich + 1 Then iaddress = chaddress
        Next
        isamples = CInt(chsamples / 2)
        ReDim clocktemp(0 To 19)
        FileGet(filenumber, clocktemp)
        ipoint = 0
        ihead = CInt(BytetoString(clocktemp, ipoint, 4))
        ifreq = CInt(BytetoString(clocktemp, ipoint, 8))
        itrigger = CInt(BytetoString(clocktemp, ipoint, 8))
        If iaddress <> 0 Then
            ADCC.channel = targetchannel
            ADCC.samples = isamples
            ADCC.timestep = 1 / ifreq
            ADCC.stime = -ADCC.timestep * (isamples - itrigger)
            ADCC.offset = 2048
            ADCC.voltperbit = 0.00048828125
            ADCC.address = iaddress
        End If
        Return iaddress
    End Function

    ''' <summary>
    ''' Same layout again, but offset 32768 makes ReadData's mask 255, so all 16 bits of each sample
    ''' are kept, with its own voltperbit.
    ''' </summary>
    Private Function ana_EC6910(ByVal filenumber As Integer, ByVal channeln As Integer, ByVal targetchannel As Integer, ByRef ADCC As ADCChannel) As Integer
        Dim ihead As Integer
        Dim clocktemp() As Byte
        Dim chname As String
        Dim channeltemp(0 To 47) As Byte
        Dim ipoint, ich, chaddress, itrigger, isamples, ifreq As Integer
        Dim chsamples As Integer = 0
        Dim iaddress As Integer = 0
        For ich = 0 To channeln - 1
            FileGet(filenumber, channeltemp)
            ipoint = 0
            chname = BytetoString(channeltemp, ipoint, 32)
            chaddress = CInt(BytetoString(channeltemp, ipoint, 8))
            chsamples = CInt(BytetoString(channeltemp, ipoint, 8))
            If chsamples = 0 Then Return -100
            If targetchannel = ich + 1 Then iaddress = chaddress
        Next
        isamples = CInt(chsamples / 2)
        ReDim clocktemp(0 To 19)
        FileGet(filenumber, clocktemp)
        ipoint = 0
        ihead = CInt(BytetoString(clocktemp, ipoint, 4))
        ifreq = CInt(BytetoString(clocktemp, ipoint, 8))
        itrigger = CInt(BytetoString(clocktemp, ipoint, 8))
        If iaddress <> 0 Then
            ADCC.channel = targetchannel
            ADCC.samples = isamples
            ADCC.timestep = 1 / ifreq
            ADCC.stime = -ADCC.timestep * (isamples - itrigger)
            ADCC.offset = 32768
            ADCC.voltperbit = 0.000152587890625
            ADCC.address = iaddress
        End If
        Return iaddress
    End Function

    ''' <summary>
    ''' Same channel records, but with no zero-count check and a 108-byte clock record. That record
    ''' holds a 4-character field, 8-digit frequency, 8-digit trigger, 4-character name, 4-character
    ''' mode, 8-character range, six 8-digit fields and six 4-digit fields (4+8+8+4+4+8+48+24). The
    ''' start time uses fixed thresholds rather than isamples.
    ''' </summary>
    Private Function ana_Aurora14(ByVal filenumber As Integer, ByVal channeln As Integer, ByVal targetchannel As Integer, ByRef ADCC As ADCChannel) As Integer
        Dim ihead As Integer
        Dim clocktemp() As Byte
        Dim chname As String
        Dim channeltemp(0 To 47) As Byte
        Dim clockmode As String
        Dim ipoint, ich As Integer
        Dim clockname As String
        Dim igain, chaddress, itrigger, ioffset, isamples, ifreq As Integer
        Dim chsamples As Integer = 0
        Dim iaddress As Integer = 0
        Dim clockrange As String
        For ich = 0 To channeln - 1
            FileGet(filenumber, channeltemp)
            ipoint = 0
            chname = BytetoString(channeltemp, ipoint, 32)
            chaddress = CInt(BytetoString(channeltemp, ipoint, 8))
            chsamples = CInt(BytetoString(channeltemp, ipoint, 8))
            If targetchannel = ich + 1 Then iaddress = chaddress
        Next
        isamples = CInt(chsamples / 2)
        ReDim clocktemp(0 To 107)
        FileGet(filenumber, clocktemp)
        ipoint = 0
        ihead = CInt(BytetoString(clocktemp, ipoint, 4))
        ifreq = CInt(BytetoString(clocktemp, ipoint, 8))
        itrigger = CInt(BytetoString(clocktemp, ipoint, 8))
        clockname = BytetoString(clocktemp, ipoint, 4)
        clockmode = BytetoString(clocktemp, ipoint, 4)
        clockrange = BytetoString(clocktemp, ipoint, 8)
        ' These loops move the cursor across the twelve trailing fields; CInt still raises if any
        ' of them is not numeric.
        For ich = 0 To 5
            ioffset = CInt(BytetoString(clocktemp, ipoint, 8))
        Next
        For ich = 0 To 5
            igain = CInt(BytetoString(clocktemp, ipoint, 4))
        Next
        If iaddress <> 0 Then
            ADCC.channel = targetchannel
            ADCC.samples = isamples
            ADCC.timestep = 1 / ifreq
            ' Below 131072 the start time is -timestep*(131072 - itrigger); otherwise 524288
            ' replaces 131072. Example: itrigger 100000 at timestep 0.0001 gives stime -3.1072 s.
            If itrigger < 131072 Then
                ADCC.stime = -ADCC.timestep * (131072 - itrigger)
            Else
                ADCC.stime = -ADCC.timestep * (524288 - itrigger)
            End If
            ADCC.offset = 2048
            ADCC.voltperbit = 0.00244140625
            ADCC.address = iaddress
        End If
        Return iaddress
    End Function

    'for camac.cfg and camac.cd
    Public Function ReadHeader(ByVal Filename As String, ByRef ADCC As ADCChannel) As Boolean
        ' Read header file to determine the record and channel information
        Dim FileN As Integer
        Dim Headertemp As Boolean
        Dim idate As String
        Dim itime As String
        Dim isummary As String
        Dim ititle As String
        Dim iname As String
        Dim hnumber As Integer

        ' Locates ADCC's crate, station and channel in the file header and fills the channel's
        ' time base, scaling and byte address through the block parsers. Returns True only when
        ' the station matching crate and station yields a positive address. Returns False for a
        ' missing or unopenable file, four zero leading bytes, an unknown block type, a -100 from
        ' the matching station, or no match. Must run before ReadData on the same ADCChannel.
        If Not My.Computer.FileSystem.FileExists(Filename) Then
            ReadHeader = False : Exit Function
        End If
        FileN = FreeFile()
        Try
            FileOpen(FileN, Filename, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
            'append "Shared" on the last line for parallel read, Feb 06, 2007
            'Note: Shared is no enough and returns error if the file is being written
        Catch ex As Exception
            ' FileClose with no argument closes every file opened with FileOpen, not only this
            ' one.
            FileClose()     ' close all open files
            ReadHeader = False : Exit Function
        End Try

        ' The 208-byte main header holds a 4-digit line count, an 8-digit number, a 16-character
        ' field, a 32-character name, a 4-digit station count, an 8-digit field, an 8-character
        ' title and two 64-character text fields.
        Dim temparray(0 To 207) As Byte
        FileGet(FileN, temparray)
        ' The four bytes are non-negative, so the sum is 0 only when all are zero; Exit Function
        ' then leaves the default False.
        If temparray(0) + temparray(1) + temparray(2) + temparray(3) = 0 Then
            FileClose(FileN)
            Exit Function
        End If

        Dim temp As Integer
        Dim itemp As Integer
        Dim jstp As Integer
        Dim jsn As Integer
        itemp = 0
        temp = CInt(BytetoString(temparray, itemp, 4)) 'effective lines of header
        hnumber = CInt(BytetoString(temparray, itemp, 8))
        idate = BytetoString(temparray, itemp, 16)
        iname = BytetoString(temparray, itemp, 32)
        ' jstp is the number of 48-byte station records that follow, each immediately followed by
        ' its own block, which the parser chosen below reads.
        jstp = CInt(BytetoString(temparray, itemp, 4))
        jsn = CInt(BytetoString(temparray, itemp, 8))
        ititle = BytetoString(temparray, itemp, 8)
        isummary = BytetoString(temparray, itemp, 64)
        itime = BytetoString(temparray, itemp, 64)

        Dim channeltemp(0 To 47) As Byte
        Headertemp = False
        For itemp = 0 To jstp - 1
            FileGet(FileN, channeltemp)
            Dim ipoint As Integer
            ipoint = 0
            Dim isampcont As Integer
            Dim isamp As Integer
            Dim hostname As String
            Dim chnumber As Integer
            Dim ifirst As Integer
            Dim ntime As Integer
            ' Station record layout: 4-digit crate, 4-digit station, 4-digit type code,
            ' 32-character host name and 4-digit channel count.
            chnumber = CInt(BytetoString(channeltemp, ipoint, 4))
            isampcont = CInt(BytetoString(channeltemp, ipoint, 4))
            ntime = CInt(BytetoString(channeltemp, ipoint, 4))
            hostname = BytetoString(channeltemp, ipoint, 32)
            isamp = CInt(BytetoString(channeltemp, ipoint, 4))
            ' Every station's block is parsed, matching or not, because parsing is how the file
            ' position reaches the next station record. A parser may therefore write into ADCC for
            ' a non-matching station whose block holds the same channel number. The matching
            ' station's call runs last and overwrites those values.
            Select Case ntime
                Case 6
                    ifirst = ana_Aurora14(FileN, isamp, ADCC.channel, ADCC)
                Case 10
                    ifirst = ana_EC6900(FileN, isamp, ADCC.channel, ADCC)
                Case 13
                    ifirst = ana_EC6910(FileN, isamp, ADCC.channel, ADCC)
                Case 12
                    ifirst = ana_TUSB(FileN, isamp, ADCC.channel, ADCC)
                Case Else
                    ' An unknown type code ends the search, since there is no parser to step over
                    ' its block and reach later stations.
                    MessageBox.Show("Unsupported Type =" & ntime & ":" & hostname & "at " & chnumber & "_" & isampcont)
                    FileClose(FileN)
                    Return Headertemp 'type not understood -> quit
            End Select
            ' A matching crate and station whose block returns 0 keeps scanning for another block
            ' with the same pair. A -100 is nonzero, so it passes the If and is then turned into
            ' False.
            If chnumber = ADCC.crate And isampcont = ADCC.station Then 'target station is found
                If ifirst Then
                    Headertemp = True
                    ' Close file
                    FileClose(FileN)
                    If ifirst = -100 Then Headertemp = False
                    Return Headertemp
                End If
            End If
        Next itemp
        ' Close file
        FileClose(FileN)
        Return Headertemp
    End Function


    ''' <summary>
    ''' Copies the per-signal gain, offset time and smoothing time at index isignal from AnaInfo's
    ''' parallel arrays into ADCC; these are the same three fields GetData_camac sets from its
    ''' arguments.
    ''' </summary>
    Public Sub AInfo_to_ADCC(ByVal isignal As Integer, ByRef AInfo As AnaInfo, ByRef ADCC As ADCChannel)
        ADCC.gain = AInfo.garr(isignal) : ADCC.offsettiming = AInfo.oarr(isignal) : ADCC.smoothingtime = AInfo.sarr(isignal)
    End Sub

    ''' <summary>
    ''' False when the file cannot be opened, for example while it is being written.
    ''' </summary>
    Public Function ReadData(ByVal Filename As String, ByRef ADCC As ADCChannel) As Boolean
        ' Decodes ADCC.samples big-endian 16-bit values starting at ADCC.address. ReadHeader must
        ' first have set address, samples, offset, voltperbit and timestep. Each value becomes
        ' (raw - offset) / gain * voltperbit, followed by an optional centered moving average and
        ' then Offset_Correction.
        Dim itemp As Integer
        Dim temp As Byte
        Dim a As Single
        Dim temparray(0 To 2 * ADCC.samples - 1) As Byte
        ADCC.data = New Single(0 To ADCC.samples - 1) {}

        Dim tempfilenumber As Integer
        tempfilenumber = FreeFile()
        Try
            FileOpen(tempfilenumber, Filename, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
            'append "Shared" on the last line for parallel read, Feb 06, 2007
            ' Note: Shared is no enough and returns error if the file is being written
        Catch ex As Exception
            FileClose()     ' close all open files
            Return False
        End Try
        ' VB binary file positions count from 1 while the header address counts from 0, hence the
        ' +1.
        Seek(tempfilenumber, ADCC.address + 1) 'address comes from "ReadHeader" 
        FileGet(tempfilenumber, temparray)
        FileClose(tempfilenumber)

        a = ADCC.gain
        ' High-byte mask: offset 2048 gives 15, keeping 12-bit codes, and 32768 gives 255. Example
        ' with offset 2048 and gain 1: bytes 15 and 255 give 4095, so the value is 2047 times
        ' voltperbit, and bytes 8 and 0 give exactly 0.
        temp = CByte(ADCC.offset / 128 - 1)
        For itemp = 0 To 2 * ADCC.samples - 2 Step 2
            temparray(itemp) = temparray(itemp) And temp
            ADCC.data(itemp \ 2) = ((CInt(temparray(itemp)) * 256 + temparray(itemp + 1) - ADCC.offset) / a) * ADCC.voltperbit
        Next
        '	smoothing
        Dim points_smoothingwidth As Integer
        Dim inorm As Integer
        Dim temp2 As Double
        Dim temparray2(0 To ADCC.samples - 1) As Single
        ' Converts the half-width from ms to points. For example, smoothingtime 1 with timestep
        ' 0.0001 gives 0.001/0.0001/2 = 5, a window of 11 points. Small times round to 0 and skip
        ' smoothing entirely.
        points_smoothingwidth = CInt(ADCC.smoothingtime / 1000 / ADCC.timestep / 2) 'time width (msec) -> # of points
        If points_smoothingwidth > 0 Then
            inorm = 2 * points_smoothingwidth + 1
            ' Running sum: the first full window is summed once, then each step adds the new right
            ' point and drops the old left one. It reads unsmoothed ADCC.data because the results
            ' go to temparray2. The first and last half-width points stay unsmoothed, and samples
            ' must be at least 2*halfwidth+1.
            temp2 = 0
            For itemp = 0 To inorm - 1
                temp2 = temp2 + ADCC.data(itemp)
            Next
            temparray2(points_smoothingwidth) = temp2 / inorm
            For itemp = points_smoothingwidth + 1 To ADCC.samples - points_smoothingwidth - 1
                temp2 = temp2 + ADCC.data(itemp + points_smoothingwidth) - ADCC.data(itemp - points_smoothingwidth - 1)
                temparray2(itemp) = temp2 / inorm
            Next
            For itemp = points_smoothingwidth To ADCC.samples - points_smoothingwidth - 1
                ADCC.data(itemp) = temparray2(itemp)
            Next
        End If

        '	taking care of offset time
        Offset_Correction(ADCC)
        Return True
    End Function
#End Region

#Region "Get_NL104 new ver."

    ''' <summary>
    ''' Like Get_NL104, but first removes a straight-line baseline from both raw channels over the
    ''' window tstart to tstop (ms) before the phase is computed. After the correction, both ends of
    ''' the window equal each channel's value at t = 0. Samples after the window are shifted down by
    ''' the channel's original value at the window end, and samples before tstart are untouched.
    ''' </summary>
    Public Function Get_NL104off(ByVal Filename As String, ByVal Freq As Integer, ByVal ich As Integer, ByRef ADCC As ADCChannel, ByVal tstart As Single, ByVal tstop As Single) As Boolean
        'NL (calculate phase) camac.cfg or camac.cd
	'Freq   [Hz]
	'_NL140 [Hz] etc. Essential in CAMAC.cfg
    'tstart [msec], tstop [msec]

        Dim ADCC_C As ADCChannel
        Dim ADCC_S As ADCChannel
        Dim bconst, aslope, xx, xx2 As Single
        Dim bconst2, aslope2, yy, yy2 As Single
        Dim ipstart, ipstop, ipzero, i As Integer

        If ich = 1 Then Call SetNLdata(ADCC_C, ADCC_S, ADCC)
        If ich = 2 Then Call SetNLdata2(ADCC_C, ADCC_S, ADCC)
        If ReadHeader(Filename, ADCC_C) And ReadHeader(Filename, ADCC_S) Then
            If Not ReadData(Filename, ADCC_C) Then Return False
            If Not ReadData(Filename, ADCC_S) Then Return False
        Else
            Return False 'header info not found
        End If

        ' Milliseconds to sample index on the C channel's time base, used for both channels.
        ' Example: stime -0.1, timestep 0.0001 and tstart 20 give (0.02+0.1)/0.0001 = 1200; the
        ' default tstop 130 gives 2300, and ipzero is 1000.
        ipstart = CInt((tstart / 1000 - ADCC_C.stime) / ADCC_C.timestep)
        ipstop = CInt((tstop / 1000 - ADCC_C.stime) / ADCC_C.timestep)
        ipzero = CInt(-ADCC_C.stime / ADCC_C.timestep)

        ' Keeps the stop index at most one below the last sample, so the shift loop after the
        ' window always has a defined end.
        If ipstop >= UBound(ADCC_C.data) Then
            ipstop = UBound(ADCC_C.data) - 1
        End If


        bconst = ADCC_C.data(ipstart) - ADCC_C.data(ipzero)
        xx = ADCC_C.data(ipstart)
        xx2 = ADCC_C.data(ipstop)

        bconst2 = ADCC_S.data(ipstart) - ADCC_S.data(ipzero)
        yy = ADCC_S.data(ipstart)
        yy2 = ADCC_S.data(ipstop)

        ' Per-point slope of each channel across the window, used to subtract a linear ramp.
        aslope = (xx2 - xx) / (ipstop - ipstart)
        aslope2 = (yy2 - yy) / (ipstop - ipstart)

        For i = ipstart To ipstop
            ADCC_C.data(i) = ADCC_C.data(i) - aslope * (i - ipstart) - bconst
            ADCC_S.data(i) = ADCC_S.data(i) - aslope2 * (i - ipstart) - bconst2
        Next i
        For i = ipstop + 1 To UBound(ADCC_C.data)
            ADCC_C.data(i) = ADCC_C.data(i) - xx2
            ADCC_S.data(i) = ADCC_S.data(i) - yy2
        Next i

        ' The result takes the C channel's time base. ADCC.data is sized here because CalNL104
        ' writes into it by index without allocating it.
        ADCC.samples = ADCC_C.samples
        ADCC.stime = ADCC_C.stime
        ADCC.timestep = ADCC_C.timestep
        ReDim ADCC.data(0 To ADCC.samples - 1)
        Call CalNL104(Freq, ADCC_C, ADCC_S, ADCC)
        Return True
    End Function


    ''' <summary>
    ''' Convolves y with an nhist-tap kernel, where nhist = dtmax/deltat. Tap 0 is
    ''' exp(-deltat/(2rc)), and tap k is exp(-k*deltat/rc) times (exp(-deltat/(2rc)) -
    ''' exp(deltat/(2rc))), which is negative. Outputs exist only from index nhist-1 to UBound(y)-1;
    ''' earlier entries and the last one stay 0 from ReDim. deltat, rc and dtmax share one unit, ms
    ''' in every caller, and deltat 0.1 with dtmax 2 gives 20 taps.
    ''' </summary>
    Private Sub rcfilter(ByVal deltat As Single, ByVal y() As Single, ByVal rc As Single, ByVal dtmax As Single, ByRef ynew() As Single)
        'assume the past data are all zeros
        Dim i, ihist, nhist As Integer
        Dim hist() As Single
        Dim yhist As Double
        ReDim ynew(0 To UBound(y))
        nhist = CInt(dtmax / deltat)
        ReDim hist(0 To nhist - 1)
        hist(0) = Exp(-deltat / rc / 2)
        For ihist = 1 To nhist - 1
            hist(ihist) = Exp(-ihist * deltat / rc) * (Exp(-deltat / rc / 2) - Exp(deltat / rc / 2))
        Next
        For i = nhist - 1 To UBound(y) - 1
            yhist = 0
            For ihist = 0 To nhist - 1
                yhist = yhist + y(i - ihist) * hist(ihist)
            Next
            ynew(i) = yhist
        Next
    End Sub
    ''' <summary>
    ''' Subtracts (-2.26*itf + 3.8*filtered itf)/10 from ip, using rc 1.56 ms over 2 ms. deltat is
    ''' converted from s to ms first. ipnew must already be sized like ip, since it is written by
    ''' index.
    ''' </summary>
    Private Sub correctip_by_TF(ByVal deltat As Single, ByVal ip() As Single, ByVal itf() As Single, ByRef ipnew() As Single)
        Dim i As Integer
        Dim a() As Single
        deltat = deltat * 1000
        Call rcfilter(deltat, itf, 1.56, 2, a)
        For i = 0 To UBound(ip)
            ipnew(i) = ip(i) - (-2.26 * itf(i) + 3.8 * a(i)) / 10
        Next
    End Sub
    ''' <summary>
    ''' Cascades two filters, the second applied to the first's output, and subtracts (0.55*a -
    ''' 1.75*b)/10.
    ''' </summary>
    Private Sub correctip_by_PF1(ByVal deltat As Single, ByVal ip() As Single, ByVal ipf1() As Single, ByRef ipnew() As Single)
        Dim i As Integer
        Dim a(), b() As Single
        deltat = deltat * 1000
        Call rcfilter(deltat, ipf1, 3, 15, a)
        Call rcfilter(deltat, a, 0.18, 5, b)
        For i = 0 To UBound(ip)
            ipnew(i) = ip(i) - (0.55 * a(i) - 1.75 * b(i)) / 10
        Next
    End Sub
    ''' <summary>
    ''' Uses the same two-stage filter as correctip_by_PF1, with weights -0.55 and -0.5.
    ''' </summary>
    Private Sub correctip_by_PF1_reverse(ByVal deltat As Single, ByVal ip() As Single, ByVal ipf1() As Single, ByRef ipnew() As Single)
        Dim i As Integer
        Dim a(), b() As Single
        deltat = deltat * 1000
        Call rcfilter(deltat, ipf1, 3, 15, a)
        Call rcfilter(deltat, a, 0.18, 5, b)
        For i = 0 To UBound(ip)
            ipnew(i) = ip(i) - (-0.55 * a(i) - 0.5 * b(i)) / 10
        Next
    End Sub
    ''' <summary>
    ''' Single filter with rc 5.3 ms over 10 ms, weights -2.7 and 9.2, divided by 10.
    ''' </summary>
    Private Sub correctip_by_PF25(ByVal deltat As Single, ByVal ip() As Single, ByVal ipf2() As Single, ByRef ipnew() As Single)
        Dim i As Integer
        Dim a() As Single
        deltat = deltat * 1000
        Call rcfilter(deltat, ipf2, 5.3, 10, a)
        For i = 0 To UBound(ip)
            ipnew(i) = ip(i) - (-2.7 * ipf2(i) + 9.2 * a(i)) / 10
        Next
    End Sub
    ''' <summary>
    ''' Identical to correctip_by_PF25 except that the correction is divided by 100, so it is one
    ''' tenth as large.
    ''' </summary>
    Private Sub correctip_by_PF25_gain_adj(ByVal deltat As Single, ByVal ip() As Single, ByVal ipf2() As Single, ByRef ipnew() As Single)
        Dim i As Integer
        Dim a() As Single
        deltat = deltat * 1000
        Call rcfilter(deltat, ipf2, 5.3, 10, a)
        For i = 0 To UBound(ip)
            ipnew(i) = ip(i) - (-2.7 * ipf2(i) + 9.2 * a(i)) / 100
        Next
    End Sub
    ''' <summary>
    ''' Unlike correctip_by_PF1, both filters here act on the raw ipf2, in parallel rather than in
    ''' series.
    ''' </summary>
    Private Sub correctip_by_PF2(ByVal deltat As Single, ByVal ip() As Single, ByVal ipf2() As Single, ByRef ipnew() As Single)
        Dim i As Integer
        Dim a(), b() As Single
        deltat = deltat * 1000
        Call rcfilter(deltat, ipf2, 5, 10, a)
        Call rcfilter(deltat, ipf2, 0.1, 5, b)
        For i = 0 To UBound(ip)
            ipnew(i) = ip(i) - (-1.6 * ipf2(i) + 6 * a(i) + 5 * b(i)) / 10
        Next
    End Sub
    ''' <summary>
    ''' Single filter with rc 5.7 ms over 15 ms, subtracting (0.32*ipf3 - 0.9*filtered)/10.
    ''' </summary>
    Private Sub correctip_by_PF3(ByVal deltat As Single, ByVal ip() As Single, ByVal ipf3() As Single, ByRef ipnew() As Single)
        Dim i As Integer
        Dim a() As Single
        deltat = deltat * 1000
        Call rcfilter(deltat, ipf3, 5.7, 15, a)
        For i = 0 To UBound(ip)
            ipnew(i) = ip(i) - (0.32 * ipf3(i) - 0.9 * a(i)) / 10
        Next
    End Sub

    ''' <summary>
    ''' Builds a corrected signal from five fixed channels. The channel-6 signal always gets the
    ''' correction from channel 1, then the shot number picks further corrections from channels 3, 4
    ''' or 5. Every header must be found and every data read must succeed before any output is
    ''' written. Ranges overlap in places: shots 42747 to 42754 get the channel-4 stage and then the
    ''' channel-5 stage.
    ''' </summary>
    Public Function Get_Ipcorrect(ByVal Filename As String, ByRef ADCC As ADCChannel) As Boolean
        Dim ishot As Integer
        Dim ADCC_TF As ADCChannel
        Dim ADCC_Ip As ADCChannel
        Dim ADCC_PF1 As ADCChannel
        Dim ADCC_PF2 As ADCChannel
        Dim ADCC_pf3 As ADCChannel
        Dim fileread_tf As Boolean
        Dim fileread_ip As Boolean
        Dim fileread_pf1 As Boolean
        Dim fileread_pf2 As Boolean
        Dim fileread_pf3 As Boolean
        Dim temparray1() As Single
        Dim temparray2() As Single

        ishot = ExtractShotNumber(Filename)

        ' All five channels get offset time -0.5 ms, so ReadData zeroes each one at -0.5 ms; they
        ' also share the caller's smoothing time.
        Call SetIpcorrectdata(ADCC_Ip, ADCC_TF, ADCC_PF1, ADCC_PF2, ADCC_pf3, ADCC)
        fileread_ip = ReadHeader(Filename, ADCC_Ip)
        fileread_tf = ReadHeader(Filename, ADCC_TF)
        fileread_pf1 = ReadHeader(Filename, ADCC_PF1)
        fileread_pf2 = ReadHeader(Filename, ADCC_PF2)
        fileread_pf3 = ReadHeader(Filename, ADCC_pf3)
        If fileread_ip And fileread_tf And fileread_pf1 And fileread_pf2 And fileread_pf3 Then
            If Not ReadData(Filename, ADCC_Ip) Then Return False
            If Not ReadData(Filename, ADCC_TF) Then Return False
            If Not ReadData(Filename, ADCC_PF1) Then Return False
            If Not ReadData(Filename, ADCC_PF2) Then Return False
            If Not ReadData(Filename, ADCC_pf3) Then Return False
        Else
            Return False 'header info not found
        End If

        ADCC.samples = ADCC_Ip.samples
        ADCC.stime = ADCC_Ip.stime
        ADCC.timestep = ADCC_Ip.timestep
        ' ADCC.data must exist before correctip_by_TF writes into it by index. temparray1 receives
        ' each later stage's output, and copyv is called with it and ADCC.data before the next
        ' stage reads ADCC.data.
        ReDim ADCC.data(0 To ADCC.samples - 1)
        ReDim temparray1(0 To ADCC.samples - 1)
        ReDim temparray2(0 To ADCC.samples - 1)
        Call correctip_by_TF(ADCC.timestep, ADCC_Ip.data, ADCC_TF.data, ADCC.data)
        If ishot >= 43279 And ishot <= 43323 Then
            Call correctip_by_PF1(ADCC.timestep, ADCC.data, ADCC_PF1.data, temparray1)
            Call copyv(temparray1, ADCC.data)
        End If
        If ishot >= 43324 And ishot <= 43329 Then
            Call correctip_by_PF1_reverse(ADCC.timestep, ADCC.data, ADCC_PF1.data, temparray1)
            Call copyv(temparray1, ADCC.data)
        End If
        If (ishot >= 42747 And ishot <= 42886) Or (ishot >= 43330 And ishot <= 43357) Then
            Call correctip_by_PF25(ADCC.timestep, ADCC.data, ADCC_PF2.data, temparray1)
            Call copyv(temparray1, ADCC.data)
        End If
        If ishot >= 42887 And ishot <= 42915 Then
            Call correctip_by_PF25_gain_adj(ADCC.timestep, ADCC.data, ADCC_PF2.data, temparray1)
            Call copyv(temparray1, ADCC.data)
        End If 'gain adjustment  : Feb 06, 2007
        If ishot >= 43930 And ishot <= 43956 Then
            Call correctip_by_PF25(ADCC.timestep, ADCC.data, ADCC_PF2.data, temparray1)
            Call copyv(temparray1, ADCC.data)
        End If
        If ishot >= 43358 And ishot <= 43407 Then
            Call correctip_by_PF2(ADCC.timestep, ADCC.data, ADCC_PF2.data, temparray1)
            Call copyv(temparray1, ADCC.data)
        End If
        ' And binds tighter than Or, so this condition reads as two separate shot ranges.
        If ishot >= 42705 And ishot <= 42754 Or ishot >= 43893 And ishot <= 43927 Then
            Call correctip_by_PF3(ADCC.timestep, ADCC.data, ADCC_pf3.data, temparray1)
            Call copyv(temparray1, ADCC.data)
        End If
        '	taking care of offset time
        Offset_Correction(ADCC)
        Return True
    End Function

    ''' <summary>
    ''' Fills the five channel descriptors, all on crate 1 station 1, with fixed channels and gains;
    ''' only the smoothing time comes from ADCC.
    ''' </summary>
    Private Sub SetIpcorrectdata(ByRef ADCC_Ip As ADCChannel, ByRef ADCC_TF As ADCChannel, ByRef ADCC_PF1 As ADCChannel, ByRef ADCC_PF2 As ADCChannel, ByRef ADCC_PF3 As ADCChannel, ByVal ADCC As ADCChannel)
        ADCC_TF.crate = 1 : ADCC_TF.station = 1 : ADCC_TF.channel = 1 : ADCC_TF.gain = -0.15 : ADCC_TF.offsettiming = -0.5 : ADCC_TF.smoothingtime = ADCC.smoothingtime
        ADCC_Ip.crate = 1 : ADCC_Ip.station = 1 : ADCC_Ip.channel = 6 : ADCC_Ip.gain = 0.174 : ADCC_Ip.offsettiming = -0.5 : ADCC_Ip.smoothingtime = ADCC.smoothingtime
        ADCC_PF1.crate = 1 : ADCC_PF1.station = 1 : ADCC_PF1.channel = 3 : ADCC_PF1.gain = 0.115 : ADCC_PF1.offsettiming = -0.5 : ADCC_PF1.smoothingtime = ADCC.smoothingtime
        ADCC_PF2.crate = 1 : ADCC_PF2.station = 1 : ADCC_PF2.channel = 4 : ADCC_PF2.gain = 0.4 : ADCC_PF2.offsettiming = -0.5 : ADCC_PF2.smoothingtime = ADCC.smoothingtime
        ADCC_PF3.crate = 1 : ADCC_PF3.station = 1 : ADCC_PF3.channel = 5 : ADCC_PF3.gain = 0.024 : ADCC_PF3.offsettiming = -0.5 : ADCC_PF3.smoothingtime = ADCC.smoothingtime
    End Sub


    ''' <summary>
    ''' Reads the C and S channels of set ich, where 1 and 2 are the only values that configure
    ''' them. CalNL104 then turns the two channels into a scaled phase on ADCC, using the C
    ''' channel's time base.
    ''' </summary>
    Public Function Get_NL104(ByVal Filename As String, ByVal Freq As Integer, ByVal ich As Integer, ByRef ADCC As ADCChannel) As Boolean
        'NL (calculate phase) camac.cfg or camac.cd
	    'Freq   [Hz]
	    '_NL140 [Hz] etc. Essential in CAMAC.cfg

        Dim ADCC_C As ADCChannel
        Dim ADCC_S As ADCChannel
        If ich = 1 Then Call SetNLdata(ADCC_C, ADCC_S, ADCC)
        If ich = 2 Then Call SetNLdata2(ADCC_C, ADCC_S, ADCC)
        ' And does not short-circuit, so both headers are read even when the first one fails.
        If ReadHeader(Filename, ADCC_C) And ReadHeader(Filename, ADCC_S) Then
            If Not ReadData(Filename, ADCC_C) Then Return False
            If Not ReadData(Filename, ADCC_S) Then Return False
        Else
            Return False 'header info not found
        End If
        ADCC.samples = ADCC_C.samples
        ADCC.stime = ADCC_C.stime
        ADCC.timestep = ADCC_C.timestep
        ReDim ADCC.data(0 To ADCC.samples - 1)
        Call CalNL104(Freq, ADCC_C, ADCC_S, ADCC)
        Return True
    End Function

    ''' <summary>
    ''' Same flow as Get_NL104, but with the fixed SetRefdata channels on crate 6 and CalRef2585 for
    ''' the phase.
    ''' </summary>
    Public Function Get_Ref20070713(ByVal Filename As String, ByRef ADCC As ADCChannel) As Boolean
        'NL based method camac.cfg or camac.cd
        Dim ADCC_C As ADCChannel
        Dim ADCC_S As ADCChannel

        Call SetRefdata(ADCC_C, ADCC_S, ADCC)
        If ReadHeader(Filename, ADCC_C) And ReadHeader(Filename, ADCC_S) Then
            If Not ReadData(Filename, ADCC_C) Then Return False
            If Not ReadData(Filename, ADCC_S) Then Return False
        Else
            Return False 'header info not found
        End If
        ADCC.samples = ADCC_C.samples
        ADCC.stime = ADCC_C.stime
        ADCC.timestep = ADCC_C.timestep
        ReDim ADCC.data(0 To ADCC.samples - 1)
        Call CalRef2585(ADCC_C, ADCC_S, ADCC)
        Return True
    End Function

#End Region

#Region "Get_RF200, EC82, GRIL and saddle flux"

    ''' <summary>
    ''' Maps the six-character code at position 4 to a channel on crate 9 station 3: "_LHPHAF1T"
    ''' gives channel 49, up to "_LHPOWR2A" at 64. An unrecognized code leaves channel as the caller
    ''' had it, and gain is forced to 1.
    ''' </summary>
    Private Sub SetRF200data(ByVal CSCText As String, ByRef ADCC As ADCChannel)
        ADCC.crate = 9 : ADCC.station = 3
        If Mid(CSCText, 4, 6) = "PHAF1T" Then ADCC.channel = 49
        If Mid(CSCText, 4, 6) = "PHAR1T" Then ADCC.channel = 50
        If Mid(CSCText, 4, 6) = "PHAF1A" Then ADCC.channel = 51
        If Mid(CSCText, 4, 6) = "PHAR1A" Then ADCC.channel = 52
        If Mid(CSCText, 4, 6) = "PHAF2T" Then ADCC.channel = 53
        If Mid(CSCText, 4, 6) = "PHAR2T" Then ADCC.channel = 54
        If Mid(CSCText, 4, 6) = "PHAF2A" Then ADCC.channel = 55
        If Mid(CSCText, 4, 6) = "PHAR2A" Then ADCC.channel = 56
        If Mid(CSCText, 4, 6) = "POWF1T" Then ADCC.channel = 57
        If Mid(CSCText, 4, 6) = "POWR1T" Then ADCC.channel = 58
        If Mid(CSCText, 4, 6) = "POWF1A" Then ADCC.channel = 59
        If Mid(CSCText, 4, 6) = "POWR1A" Then ADCC.channel = 60
        If Mid(CSCText, 4, 6) = "POWF2T" Then ADCC.channel = 61
        If Mid(CSCText, 4, 6) = "POWR2T" Then ADCC.channel = 62
        If Mid(CSCText, 4, 6) = "POWF2A" Then ADCC.channel = 63
        If Mid(CSCText, 4, 6) = "POWR2A" Then ADCC.channel = 64
        ADCC.gain = 1
    End Sub

    ''' <summary>
    ''' Configures, reads and calibrates in that order; the calibration works on data that ReadData
    ''' has already scaled and offset-corrected.
    ''' </summary>
    Public Function Get_RF200(ByVal Filename As String, ByRef ADCC As ADCChannel, ByVal CSCText As String) As Boolean
        Call SetRF200data(CSCText, ADCC)
        If ReadHeader(Filename, ADCC) Then
            If Not ReadData(Filename, ADCC) Then Return False
        Else
            Return False 'header info not found
        End If
        Call CalRF200(CSCText, ADCC)
        Return True
    End Function

    ''' <summary>
    ''' Crate 1 station 6 mapping for the IN and TR codes only, channels 1 to 4.
    ''' </summary>
    Private Sub SetRF200_camac_old(ByVal CSCText As String, ByRef ADCC As ADCChannel)
        ADCC.crate = 1 : ADCC.station = 6
        If Mid(CSCText, 4, 5) = "INFWD" Then ADCC.channel = 1
        If Mid(CSCText, 4, 5) = "INREF" Then ADCC.channel = 2
        If Mid(CSCText, 4, 5) = "TRFWD" Then ADCC.channel = 3
        If Mid(CSCText, 4, 5) = "TRREF" Then ADCC.channel = 4
        ADCC.gain = 1
    End Sub

    ''' <summary>
    ''' Five-character codes on crate 1 station 6 (INFWD 1, INREF 2, TRFWD 3, TRREF 4, SAFWD 5),
    ''' except SAREF, which moves to station 5 channel 6.
    ''' </summary>
    Private Sub SetRF200_camac(ByVal CSCText As String, ByRef ADCC As ADCChannel)
        ADCC.crate = 1 : ADCC.station = 6
        If Mid(CSCText, 4, 5) = "INFWD" Then ADCC.channel = 1
        If Mid(CSCText, 4, 5) = "INREF" Then ADCC.channel = 2
        If Mid(CSCText, 4, 5) = "SAFWD" Then ADCC.channel = 5
        If Mid(CSCText, 4, 5) = "SAREF" Then
            ADCC.channel = 6
            ADCC.station = 5
        End If
        If Mid(CSCText, 4, 5) = "TRFWD" Then ADCC.channel = 3
        If Mid(CSCText, 4, 5) = "TRREF" Then ADCC.channel = 4
        ADCC.gain = 1
    End Sub

    Public Function Get_RF200_camac(ByVal Filename As String, ByRef ADCC As ADCChannel, ByVal CSCText As String) As Boolean
        Call SetRF200_camac(CSCText, ADCC)
        If ReadHeader(Filename, ADCC) Then
            If Not ReadData(Filename, ADCC) Then Return False
        Else
            Return False 'header info not found
        End If
        Call CalRF200_camac(CSCText, ADCC)
        Return True
    End Function

    ''' <summary>
    ''' Maps "_RFF1", "_RFR1", "_RFF2" and "_RFR2" to station 12 or 6 on crate 1; the same
    ''' four-character code later selects wave_detector_info's coefficients.
    ''' </summary>
    Private Sub SetRFdata(ByVal CSCText As String, ByRef ADCC As ADCChannel)
        ADCC.crate = 1
        If Mid(CSCText, 2, 4) = "RFF1" Then
            ADCC.station = 12 : ADCC.channel = 4
        End If
        If Mid(CSCText, 2, 4) = "RFR1" Then
            ADCC.station = 6 : ADCC.channel = 2
        End If
        If Mid(CSCText, 2, 4) = "RFF2" Then
            ADCC.station = 12 : ADCC.channel = 5
        End If
        If Mid(CSCText, 2, 4) = "RFR2" Then
            ADCC.station = 6 : ADCC.channel = 3
        End If
        ADCC.gain = 1
    End Sub

    Public Function Get_RF(ByVal Filename As String, ByRef ADCC As ADCChannel, ByVal CSCText As String) As Boolean
        Call SetRFdata(CSCText, ADCC)
        If ReadHeader(Filename, ADCC) Then
            If Not ReadData(Filename, ADCC) Then Return False
        Else
            Return False 'header info not found
        End If
        Call CalRF(CSCText, ADCC)
        Return True
    End Function

    ''' <summary>
    ''' Codes follow "_EC82": FWD and REF on station 9, FOLD and ROLD on station 5. offsettiming is
    ''' forced to -100, so neither ReadData nor Cal_EC82 applies Offset_Correction.
    ''' </summary>
    Private Sub SetEC82(ByVal CSCText As String, ByRef ADCC As ADCChannel)
        ADCC.crate = 1
        ADCC.offsettiming = -100
        ' A three-character compare cannot match FOLD or ROLD, because Mid gives FOL or ROL, so
        ' the two groups never collide.
        If Mid(CSCText, 6, 3) = "FWD" Then
            ADCC.station = 9 : ADCC.channel = 3
        End If
        If Mid(CSCText, 6, 3) = "REF" Then
            ADCC.station = 9 : ADCC.channel = 4
        End If
        If Mid(CSCText, 6, 4) = "FOLD" Then
            ADCC.station = 5 : ADCC.channel = 1
        End If
        If Mid(CSCText, 6, 4) = "ROLD" Then
            ADCC.station = 5 : ADCC.channel = 2
        End If
        ADCC.gain = 1
    End Sub

    Public Function Get_EC82(ByVal Filename As String, ByRef ADCC As ADCChannel, ByVal CSCText As String) As Boolean
        Call SetEC82(CSCText, ADCC)
        If ReadHeader(Filename, ADCC) Then
            If Not ReadData(Filename, ADCC) Then Return False
        Else
            Return False 'header info not found
        End If
        Call Cal_EC82(CSCText, ADCC)
        Return True
    End Function

    ''' <summary>
    ''' Shot numbers below 99253 use the crate 1 mapping and others the crate 9 station 3 mapping.
    ''' Cal_GRIL uses the same threshold to pick its coefficient set, so the two must change
    ''' together.
    ''' </summary>
    Private Sub SetGRIL(ByVal Filename As String, ByVal CSCText As String, ByRef ADCC As ADCChannel)
        Dim ishot As Integer
        ishot = ExtractShotNumber(Filename)
        If ishot < 99253 Then
            Call SetGRIL_camac(CSCText, ADCC)
        Else
            Call SetGRIL_elmec(CSCText, ADCC)
        End If
    End Sub

    ''' <summary>
    ''' Seven-character code at position 4, compared case-insensitively: "_GR1FWDPOW" gives
    ''' "1FWDPOW" on station 6 channel 1. Grill 4 sits on station 11, and the phase codes of grills
    ''' 1 to 3 on station 10.
    ''' </summary>
    Private Sub SetGRIL_camac(ByVal CSCText As String, ByRef ADCC As ADCChannel)
        ADCC.crate = 1
        ADCC.offsettiming = -100
        If Mid(CSCText, 4, 7).ToUpper() = "1FWDPOW" Then
            ADCC.station = 6 : ADCC.channel = 1
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "1REFPOW" Then
            ADCC.station = 6 : ADCC.channel = 2
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "2FWDPOW" Then
            ADCC.station = 6 : ADCC.channel = 3
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "2REFPOW" Then
            ADCC.station = 6 : ADCC.channel = 4
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "3FWDPOW" Then
            ADCC.station = 6 : ADCC.channel = 5
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "3REFPOW" Then
            ADCC.station = 6 : ADCC.channel = 6
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "4FWDPOW" Then
            ADCC.station = 11 : ADCC.channel = 1
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "4REFPOW" Then
            ADCC.station = 11 : ADCC.channel = 2
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "1FWDPHA" Then
            ADCC.station = 10 : ADCC.channel = 1
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "1REFPHA" Then
            ADCC.station = 10 : ADCC.channel = 2
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "2FWDPHA" Then
            ADCC.station = 10 : ADCC.channel = 3
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "2REFPHA" Then
            ADCC.station = 10 : ADCC.channel = 4
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "3FWDPHA" Then
            ADCC.station = 10 : ADCC.channel = 5
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "3REFPHA" Then
            ADCC.station = 10 : ADCC.channel = 6
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "4FWDPHA" Then
            ADCC.station = 11 : ADCC.channel = 3
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "4REFPHA" Then
            ADCC.station = 11 : ADCC.channel = 4
        End If
        ADCC.gain = 1
    End Sub

    ''' <summary>
    ''' Same codes, all on crate 9 station 3: powers on channels 77 to 84 and phases on 87 to 94.
    ''' </summary>
    Private Sub SetGRIL_elmec(ByVal CSCText As String, ByRef ADCC As ADCChannel)
        ADCC.crate = 9
        ADCC.station = 3
        ADCC.offsettiming = -100
        If Mid(CSCText, 4, 7).ToUpper() = "1FWDPOW" Then ADCC.channel = 77
        If Mid(CSCText, 4, 7).ToUpper() = "1REFPOW" Then ADCC.channel = 78
        If Mid(CSCText, 4, 7).ToUpper() = "2FWDPOW" Then ADCC.channel = 79
        If Mid(CSCText, 4, 7).ToUpper() = "2REFPOW" Then ADCC.channel = 80
        If Mid(CSCText, 4, 7).ToUpper() = "3FWDPOW" Then ADCC.channel = 81
        If Mid(CSCText, 4, 7).ToUpper() = "3REFPOW" Then ADCC.channel = 82
        If Mid(CSCText, 4, 7).ToUpper() = "4FWDPOW" Then ADCC.channel = 83
        If Mid(CSCText, 4, 7).ToUpper() = "4REFPOW" Then ADCC.channel = 84
        If Mid(CSCText, 4, 7).ToUpper() = "1FWDPHA" Then ADCC.channel = 87
        If Mid(CSCText, 4, 7).ToUpper() = "1REFPHA" Then ADCC.channel = 88
        If Mid(CSCText, 4, 7).ToUpper() = "2FWDPHA" Then ADCC.channel = 89
        If Mid(CSCText, 4, 7).ToUpper() = "2REFPHA" Then ADCC.channel = 90
        If Mid(CSCText, 4, 7).ToUpper() = "3FWDPHA" Then ADCC.channel = 91
        If Mid(CSCText, 4, 7).ToUpper() = "3REFPHA" Then ADCC.channel = 92
        If Mid(CSCText, 4, 7).ToUpper() = "4FWDPHA" Then ADCC.channel = 93
        If Mid(CSCText, 4, 7).ToUpper() = "4REFPHA" Then ADCC.channel = 94
        ADCC.gain = 1
    End Sub

    ''' <summary>
    ''' Converts a reading to power through a cubic in L = log10|x - Offset|, giving 10^((c3 L^3 +
    ''' c2 L^2 + c1 L + c0 + Adj)/10). Because of Abs, a reading below Offset is treated like one
    ''' the same distance above it.
    ''' </summary>
    Private Function Cal_Gril_Power(ByVal Offset As Single, ByVal Coeff0 As Single, ByVal Coeff1 As Single, ByVal Coeff2 As Single, ByVal Coeff3 As Single, ByVal Adj As Single, ByVal x As Single) As Single
        Dim logx As Single
        logx = Log10(Abs(x - Offset))
        Return 10 ^ ((Coeff3 * logx ^ 3 + Coeff2 * logx ^ 2 + Coeff1 * logx + Coeff0 + Adj) / 10)
    End Function

    ''' <summary>
    ''' Same formula, but readings below Offset give 0 instead of being mirrored. Example for grill
    ''' 1 forward in the second table: x = Offset + 1 gives L = 0 and 10^((-13.634 + 19.912)/10),
    ''' about 4.24.
    ''' </summary>
    Private Function Cal_Gril_Power_elmec(ByVal Offset As Single, ByVal Coeff0 As Single, ByVal Coeff1 As Single, ByVal Coeff2 As Single, ByVal Coeff3 As Single, ByVal Adj As Single, ByVal x As Single) As Single
        If x < Offset Then Return 0
        Dim logx As Single
        logx = Log10(Abs(x - Offset))
        Return 10 ^ ((Coeff3 * logx ^ 3 + Coeff2 * logx ^ 2 + Coeff1 * logx + Coeff0 + Adj) / 10)
    End Function

    ''' <summary>
    ''' Linear map to degrees, wrapped by Mod 360. Example: Offset 0.083, Amp 5.163 and p 2.5 give
    ''' 360*(2.583/5.163 + 1), about 540.1, so about 180.1. VB Mod keeps the sign of the dividend,
    ''' so a negative product stays negative.
    ''' </summary>
    Private Function Cal_Gril_Phase(ByVal Offset As Single, ByVal Amp As Single, ByVal p As Single) As Single
        Return (360.0 * ((p + Offset) / Amp + 1)) Mod 360
    End Function

    ''' <summary>
    ''' Decreasing map plus a per-grill angle Adj, then Mod 360; p + Offset equal to Amp gives 360 +
    ''' Adj before wrapping.
    ''' </summary>
    Private Function Cal_Gril_Phase_elmec(ByVal Offset As Single, ByVal Amp As Single, ByVal Adj As Single, ByVal p As Single) As Single
        Return (360.0 * (2 - (p + Offset) / Amp) + Adj) Mod 360
    End Function

    ''' <summary>
    ''' Same selection logic as Cal_GRIL, but with a single fixed coefficient table and no
    ''' shot-number switch, using Cal_Gril_Power and Cal_Gril_Phase.
    ''' </summary>
    Private Sub Cal_GRIL_OLD(ByVal CSCtext As String, ByRef ADCC As ADCChannel)
        Dim adj, amp, coeff0, coeff1, coeff2, coeff3 As Single
        Dim itemp, igrill As Integer
        Dim offset As Single
        Dim x As Single
        Dim offsetF() As Single = {0.165, 0.119, 0.005, 0.169}
        Dim c0F() As Single = {-13.407, -13.363, -12.918, -13.581}
        Dim c1F() As Single = {19.728, 20.581, 19.559, 19.885}
        Dim c2F() As Single = {0.6245, -0.1489, 0.9023, 0.7648}
        Dim c3F() As Single = {-0.896, -0.3656, -0.7791, -0.7357}
        Dim adjF() As Single = {20, 20, 20, 20, 20}
        Dim offsetR() As Single = {0.181, 0.156, 0.183, 0.194}
        Dim c0R() As Single = {-13.378, -12.717, -13.341, -13.439}
        Dim c1R() As Single = {19.829, 19.381, 19.814, 19.873}
        Dim c2R() As Single = {0.6134, 0.8569, 0.6329, 0.5962}
        Dim c3R() As Single = {-0.7283, -0.5139, -0.8146, -0.821}
        Dim adjR() As Single = {20, 20, 20, 20, 20}
        Dim phaoffsetF() As Single = {0.085, 0, 0, 0}
        Dim phaoffsetR() As Single = {0, 0, -0.5, -0.416}
        Dim ampF() As Single = {4.75, 5.08, 5.08, 5.16}
        Dim ampR() As Single = {5, 5, 5.33, 5.33}

        igrill = CInt(Mid(CSCtext, 4, 1)) - 1
        If Mid(CSCtext, 8, 3).ToUpper() = "POW" Then
            If Mid(CSCtext, 5, 3).ToUpper() = "FWD" Then
                offset = offsetF(igrill)
                coeff0 = c0F(igrill)
                coeff1 = c1F(igrill)
                coeff2 = c2F(igrill)
                coeff3 = c3F(igrill)
                adj = adjF(igrill)
            End If
            If Mid(CSCtext, 5, 3).ToUpper() = "REF" Then
                offset = offsetR(igrill)
                coeff0 = c0R(igrill)
                coeff1 = c1R(igrill)
                coeff2 = c2R(igrill)
                coeff3 = c3R(igrill)
                adj = adjR(igrill)
            End If
            For itemp = 0 To UBound(ADCC.data)
                x = ADCC.data(itemp)
                ADCC.data(itemp) = 0
                ADCC.data(itemp) = Cal_Gril_Power(offset, coeff0, coeff1, coeff2, coeff3, adj, x)
            Next
        End If
        If Mid(CSCtext, 8, 3).ToUpper() = "PHA" Then
            If Mid(CSCtext, 5, 3).ToUpper() = "FWD" Then
                offset = phaoffsetF(igrill)
                amp = ampF(igrill)
            End If
            If Mid(CSCtext, 5, 3).ToUpper() = "REF" Then
                offset = phaoffsetR(igrill)
                amp = ampR(igrill)
            End If
            For itemp = 0 To UBound(ADCC.data)
                x = ADCC.data(itemp)
                ADCC.data(itemp) = 0
                ADCC.data(itemp) = Cal_Gril_Phase(offset, amp, x)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Converts GRIL readings in place. The shot number picks one of two coefficient tables and the
    ''' matching power or phase formula. The digit at position 4 picks the grill (1 to 4 become
    ''' index 0 to 3), positions 5 to 7 pick FWD or REF, and positions 8 to 10 pick POW or PHA.
    ''' </summary>
    Private Sub Cal_GRIL(ByVal Filename As String, ByVal CSCtext As String, ByRef ADCC As ADCChannel)
        Dim adj, amp, coeff0, coeff1, coeff2, coeff3 As Single
        Dim itemp As Integer
        Dim ishot As Integer
        ishot = ExtractShotNumber(Filename)
        Dim igrill As Integer
        Dim offset As Single
        Dim phaadjF(), ampF(), phaoffsetF(), phaadjR(), ampR(), phaoffsetR() As Single
        Dim adjF(), c0F(), c1F(), c2F(), c3F(), offsetF() As Single
        Dim adjR(), c0R(), c1R(), c2R(), c3R(), offsetR() As Single
        Dim x As Single

        If ishot < 99253 Then
            offsetF = New Single() {0.0102, 0.0104, 0.0123, 0.0118}
            c0F = New Single() {6.5901, 6.723, 6.7165, 6.6958}
            c1F = New Single() {19.611, 19.607, 19.708, 19.715}
            c2F = New Single() {2.0243, 1.7261, 1.7835, 1.7939}
            c3F = New Single() {0.5871, 0.9846, 0.7931, 0.8114}
            adjF = New Single() {0, 0, 0, 0}
            offsetR = New Single() {0.0111, 0.0112, 0.0099, 0.0115}
            c0R = New Single() {6.8244, 6.7948, 6.6504, 6.6811}
            c1R = New Single() {19.566, 19.725, 19.883, 19.741}
            c2R = New Single() {1.7783, 1.7779, 1.5485, 1.7225}
            c3R = New Single() {0.976, 0.7462, 1.0554, 0.6976}
            adjR = New Single() {3.1, 3.1, 3.1, 3.1}
            phaoffsetF = New Single() {0.083, 0.083, 0.083, 0.125}
            phaoffsetR = New Single() {0.083, 0.125, 0.083, 0.083}
            ampF = New Single() {5.163, 5.163, 5.163, 5.285}
            ampR = New Single() {5.163, 5.205, 5.163, 5.163}
            phaadjF = New Single() {0, 0, 0, 0}
            phaadjR = New Single() {0, 0, 0, 0}
        Else
            offsetF = New Single() {0.0102, 0.0104, 0.0123, 0.0118}
            c0F = New Single() {-13.634, -13.766, -13.825, -13.742}
            c1F = New Single() {19.676, 19.768, 19.781, 19.788}
            c2F = New Single() {0.1232, 0.1818, 0.1556, 0.1259}
            c3F = New Single() {-0.3677, -0.2478, -0.2871, -0.261}
            adjF = New Single() {19.912, 19.965, 19.846, 19.856}
            offsetR = New Single() {0.0111, 0.0112, 0.0099, 0.0115}
            c0R = New Single() {-13.795, -13.705, -13.725, -13.834}
            c1R = New Single() {19.796, 19.776, 19.817, 19.806}
            c2R = New Single() {0.1185, 0.1529, 0.1131, 0.1307}
            c3R = New Single() {-0.2223, -0.2987, -0.2914, -0.3105}
            adjR = New Single() {19.735, 19.882, 19.919, 19.779}
            phaoffsetF = New Single() {0.083, 0.083, 0.083, 0.125}
            phaoffsetR = New Single() {0.083, 0.125, 0.083, 0.083}
            ampF = New Single() {5.163, 5.163, 5.163, 5.285}
            ampR = New Single() {5.163, 5.205, 5.163, 5.163}
            phaadjF = New Single() {0, 15.2322, 210.121, 167.678}
            phaadjR = New Single() {311.54, 336.139, 152.942, 167.678}
        End If

        ' Grill digit minus one; "_GR3REFPHA" gives index 2 with REF and PHA.
        igrill = CInt(Mid(CSCtext, 4, 1)) - 1
        If Mid(CSCtext, 8, 3).ToUpper() = "POW" Then
            If Mid(CSCtext, 5, 3).ToUpper() = "FWD" Then
                offset = offsetF(igrill)
                coeff0 = c0F(igrill)
                coeff1 = c1F(igrill)
                coeff2 = c2F(igrill)
                coeff3 = c3F(igrill)
                adj = adjF(igrill)
            End If
            If Mid(CSCtext, 5, 3).ToUpper() = "REF" Then
                offset = offsetR(igrill)
                coeff0 = c0R(igrill)
                coeff1 = c1R(igrill)
                coeff2 = c2R(igrill)
                coeff3 = c3R(igrill)
                adj = adjR(igrill)
            End If
            If ishot < 99253 Then
                For itemp = 0 To UBound(ADCC.data)
                    x = ADCC.data(itemp)
                    ADCC.data(itemp) = 0
                    ADCC.data(itemp) = Cal_Gril_Power(offset, coeff0, coeff1, coeff2, coeff3, adj, x)
                Next
            Else
                For itemp = 0 To UBound(ADCC.data)
                    x = ADCC.data(itemp)
                    ADCC.data(itemp) = 0
                    ADCC.data(itemp) = Cal_Gril_Power_elmec(offset, coeff0, coeff1, coeff2, coeff3, adj, x)
                Next
                itemp = 0
            End If
        End If
        If Mid(CSCtext, 8, 3).ToUpper() = "PHA" Then
            If Mid(CSCtext, 5, 3).ToUpper() = "FWD" Then
                offset = phaoffsetF(igrill)
                amp = ampF(igrill)
                adj = phaadjF(igrill)
            End If
            If Mid(CSCtext, 5, 3).ToUpper() = "REF" Then
                offset = phaoffsetR(igrill)
                amp = ampR(igrill)
                adj = phaadjR(igrill)
            End If
            If ishot < 99253 Then
                For itemp = 0 To UBound(ADCC.data)
                    x = ADCC.data(itemp)
                    ADCC.data(itemp) = 0
                    ADCC.data(itemp) = Cal_Gril_Phase(offset, amp, x)
                Next
            Else
                For itemp = 0 To UBound(ADCC.data)
                    x = ADCC.data(itemp)
                    ADCC.data(itemp) = 0
                    ADCC.data(itemp) = Cal_Gril_Phase_elmec(offset, amp, adj, x)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Configures by shot number, reads, then calibrates using the same shot threshold.
    ''' </summary>
    Public Function Get_GRIL(ByVal Filename As String, ByRef ADCC As ADCChannel, ByVal CSCText As String) As Boolean
        Call SetGRIL(Filename, CSCText, ADCC)
        If ReadHeader(Filename, ADCC) Then
            If Not ReadData(Filename, ADCC) Then Return False
        Else
            Return False 'header info not found
        End If
        Call Cal_GRIL(Filename, CSCText, ADCC)
        Return True
    End Function

    ''' <summary>
    ''' "_GRAFWDPOW" and "_GRAREFPOW" sum the calibrated power of grills 1 to 4 point by point;
    ''' other texts go straight to Get_GRIL. Each Get_GRIL call reconfigures ADCC and replaces its
    ''' data, so the running sum lives in a separate array and is copied back at the end.
    ''' </summary>
    Public Function Get_GRIL0(ByVal Filename As String, ByRef ADCC As ADCChannel, ByVal CSCText As String) As Boolean
        Dim ishot As Integer
        Dim i As Integer
        Dim sumfwd(), sumref() As Single
        ishot = ExtractShotNumber(Filename)
        If Mid(CSCText, 4, 7).ToUpper() = "AFWDPOW" Then
            Get_GRIL(Filename, ADCC, "_GR1FWDPOW")
            ' The sum array is sized from grill 1's data, while later loops run to the current
            ' data's upper bound, so all four reads are expected to have equal length.
            ReDim sumfwd(0 To UBound(ADCC.data))
            For i = 0 To UBound(ADCC.data)
                sumfwd(i) = ADCC.data(i)
            Next
            Get_GRIL(Filename, ADCC, "_GR2FWDPOW")
            For i = 0 To UBound(ADCC.data)
                sumfwd(i) = sumfwd(i) + ADCC.data(i)
            Next
            Get_GRIL(Filename, ADCC, "_GR3FWDPOW")
            For i = 0 To UBound(ADCC.data)
                sumfwd(i) = sumfwd(i) + ADCC.data(i)
            Next
            Get_GRIL(Filename, ADCC, "_GR4FWDPOW")
            For i = 0 To UBound(ADCC.data)
                sumfwd(i) = sumfwd(i) + ADCC.data(i)
            Next
            For i = 0 To UBound(ADCC.data)
                ADCC.data(i) = sumfwd(i)
            Next
            Return True
        End If
        If Mid(CSCText, 4, 7).ToUpper() = "AREFPOW" Then
            Get_GRIL(Filename, ADCC, "_GR1REFPOW")
            ReDim sumref(0 To UBound(ADCC.data))
            For i = 0 To UBound(ADCC.data)
                sumref(i) = ADCC.data(i)
            Next
            Get_GRIL(Filename, ADCC, "_GR2REFPOW")
            For i = 0 To UBound(ADCC.data)
                sumref(i) = sumref(i) + ADCC.data(i)
            Next
            Get_GRIL(Filename, ADCC, "_GR3REFPOW")
            For i = 0 To UBound(ADCC.data)
                sumref(i) = sumref(i) + ADCC.data(i)
            Next
            Get_GRIL(Filename, ADCC, "_GR4REFPOW")
            For i = 0 To UBound(ADCC.data)
                sumref(i) = sumref(i) + ADCC.data(i)
            Next
            For i = 0 To UBound(ADCC.data)
                ADCC.data(i) = sumref(i)
            Next
            Return True
        End If
        Return Get_GRIL(Filename, ADCC, CSCText)
    End Function

    ''' <summary>
    ''' Reads eight table channels through GetData_camac, each with gain 0, which Ana_CSCtext
    ''' replaces with the table's Gain*Sensitivity; the offset and smoothing times are taken from
    ''' ADCC. It then forms five cumulative fluxes: fluxd25 = O2 - SO6, and each next one subtracts
    ''' one more of SO5, SO4, SO3 and SO2. The ByRef arrays are reallocated to the O2 sample count,
    ''' and ADCC gets O2's time base with zeroed data for the caller to fill.
    ''' </summary>
    Public Function Get_saddle_flux(ByVal Filename As String, ByVal CSCText As String, ByVal offsettiming As Single, ByVal smoothingtime As Single, ByVal MInfo() As MagInfo, ByRef ADCC As ADCChannel, ByRef c6() As Single, ByRef op6() As Single, ByRef fluxu25() As Single, ByRef fluxu15() As Single, ByRef fluxm() As Single, ByRef fluxd15() As Single, ByRef fluxd25() As Single) As Boolean
        Dim ADCC_C6 As ADCChannel
        Dim ADCC_O2 As ADCChannel
        Dim ADCC_OP6 As ADCChannel
        Dim ADCC_SO2 As ADCChannel
        Dim ADCC_SO3 As ADCChannel
        Dim ADCC_SO4 As ADCChannel
        Dim ADCC_SO5 As ADCChannel
        Dim ADCC_SO6 As ADCChannel

        ' A sixth character of 8, as in "_rout8", reads OP8 in place of OP6; either way the result
        ' lands in ADCC_OP6.
        If Mid(CSCText, 6, 1).ToLower() = "8" Then
            If Not GetData_camac(Filename, "OP8", 0, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC_OP6) Then Return False
        Else
            If Not GetData_camac(Filename, "OP6", 0, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC_OP6) Then Return False
        End If
        If Not GetData_camac(Filename, "O2", 0, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC_O2) Then Return False
        If Not GetData_camac(Filename, "C6", 0, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC_C6) Then Return False
        If Not GetData_camac(Filename, "SO2", 0, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC_SO2) Then Return False
        If Not GetData_camac(Filename, "SO3", 0, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC_SO3) Then Return False
        If Not GetData_camac(Filename, "SO4", 0, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC_SO4) Then Return False
        If Not GetData_camac(Filename, "SO5", 0, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC_SO5) Then Return False
        If Not GetData_camac(Filename, "SO6", 0, ADCC.offsettiming, ADCC.smoothingtime, MInfo, ADCC_SO6) Then Return False

        Dim i As Integer
        Dim nsamples As Integer
        nsamples = ADCC_O2.samples
        ReDim fluxu25(0 To nsamples - 1)
        ReDim fluxu15(0 To nsamples - 1)
        ReDim fluxm(0 To nsamples - 1)
        ReDim fluxd15(0 To nsamples - 1)
        ReDim fluxd25(0 To nsamples - 1)
        ReDim c6(0 To nsamples - 1)
        ReDim op6(0 To nsamples - 1)
        ' Every channel is indexed up to O2's sample count, so each must be at least that long.
        For i = 0 To nsamples - 1
            c6(i) = ADCC_C6.data(i)
            op6(i) = ADCC_OP6.data(i)
            fluxd25(i) = ADCC_O2.data(i) - ADCC_SO6.data(i)
            fluxd15(i) = fluxd25(i) - ADCC_SO5.data(i)
            fluxm(i) = fluxd15(i) - ADCC_SO4.data(i)
            fluxu15(i) = fluxm(i) - ADCC_SO3.data(i)
            fluxu25(i) = fluxu15(i) - ADCC_SO2.data(i)
        Next

        ADCC.samples = ADCC_O2.samples
        ADCC.stime = ADCC_O2.stime
        ADCC.timestep = ADCC_O2.timestep
        ReDim ADCC.data(0 To ADCC.samples - 1)
        Return True
    End Function

    ''' <summary>
    ''' Computes one value per sample: 0.7 - (fluxm - c6)/op6 * 0.68/0.7/(2*pi)/0.7, where pi
    ''' resolves case-insensitively to Math.PI. Samples where op6 is exactly 0 give 0.
    ''' Get_saddle_flux replaces the 1001-element arrays, so the loop runs over the real sample
    ''' count.
    ''' </summary>
    Public Function Get_Rout(ByVal Filename As String, ByVal CSCText As String, ByVal offsettiming As Single, ByVal smoothingtime As Single, ByVal MInfo() As MagInfo, ByRef ADCC As ADCChannel) As Boolean
        Dim i As Integer
        Dim nmax As Integer = 1000
        Dim c6(0 To nmax) As Single
        Dim op6(0 To nmax) As Single
        Dim fluxu25(0 To nmax) As Single
        Dim fluxu15(0 To nmax) As Single
        Dim fluxm(0 To nmax) As Single
        Dim fluxd15(0 To nmax) As Single
        Dim fluxd25(0 To nmax) As Single
        If Not Get_saddle_flux(Filename, CSCText, offsettiming, smoothingtime, MInfo, ADCC, c6, op6, fluxu25, fluxu15, fluxm, fluxd15, fluxd25) Then
            Return False
        End If
        For i = 0 To UBound(c6)
            If op6(i) <> 0 Then
                ADCC.data(i) = 0.7 - (fluxm(i) - c6(i)) / op6(i) * 0.68 / 0.7 / 2 / pi / 0.7
            Else
                ADCC.data(i) = 0
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Forms the zeroth, first and second moments of the five fluxes over z positions -0.247 to
    ''' 0.247. Multiplying them by the fixed symmetric matrix minv gives r0, r1 and r2, and the
    ''' result is -r1/(2*r2), the z of the extremum of r0 + r1*z + r2*z^2. When r2 is exactly 0 the
    ''' sample is set to -0.5.
    ''' </summary>
    Public Function Get_Zout(ByVal Filename As String, ByVal CSCText As String, ByVal offsettiming As Single, ByVal smoothingtime As Single, ByVal MInfo() As MagInfo, ByRef ADCC As ADCChannel) As Boolean
        Dim r0, r1, r2 As Single
        Dim i As Integer
        Dim nmax As Integer = 1000
        Dim c6(0 To nmax) As Single
        Dim op6(0 To nmax) As Single
        Dim fluxu25(0 To nmax) As Single
        Dim fluxu15(0 To nmax) As Single
        Dim fluxm(0 To nmax) As Single
        Dim fluxd15(0 To nmax) As Single
        Dim fluxd25(0 To nmax) As Single
        If Not Get_saddle_flux(Filename, CSCText, offsettiming, smoothingtime, MInfo, ADCC, c6, op6, fluxu25, fluxu15, fluxm, fluxd15, fluxd25) Then
            Return False
        End If
        Dim minv(2, 2) As Single
        minv(0, 0) = 0.574332
        minv(1, 0) = 0
        minv(2, 0) = -11.3272
        minv(0, 1) = 0
        minv(1, 1) = 6.05195
        minv(2, 1) = 0
        minv(0, 2) = -11.3272
        minv(1, 2) = 0
        minv(2, 2) = 342.75
        Dim zpos() As Single = {-0.247, -0.147, 0, 0.147, 0.247}
        Dim fmom(2) As Single
        For i = 0 To UBound(c6)
            fmom(0) = fluxd25(i) + fluxd15(i) + fluxm(i) + fluxu15(i) + fluxu25(i)
            fmom(1) = fluxd25(i) * zpos(0) + fluxd15(i) * zpos(1) + fluxm(i) * zpos(2) + fluxu15(i) * zpos(3) + fluxu25(i) * zpos(4)
            fmom(2) = fluxd25(i) * zpos(0) ^ 2 + fluxd15(i) * zpos(1) ^ 2 + fluxm(i) * zpos(2) ^ 2 + fluxu15(i) * zpos(3) ^ 2 + fluxu25(i) * zpos(4) ^ 2
            r0 = minv(0, 0) * fmom(0) + minv(0, 1) * fmom(1) + minv(0, 2) * fmom(2)
            r1 = minv(1, 0) * fmom(0) + minv(1, 1) * fmom(1) + minv(1, 2) * fmom(2)
            r2 = minv(2, 0) * fmom(0) + minv(2, 1) * fmom(1) + minv(2, 2) * fmom(2)
            If r2 <> 0 Then
                ADCC.data(i) = -r1 / 2 / r2
            Else
                ADCC.data(i) = -0.5
            End If
        Next
        Return True
    End Function

#End Region

#Region "Set channel information for special case"

    ''' <summary>
    ''' Channel set 1 on crate 1: C on station 7 channel 5, S on station 7 channel 6. offsettiming
    ''' -100 stops ReadData from offset-correcting the raw channels, so the only offset correction
    ''' is the one CalNL104 applies to the phase at the caller's offset time.
    ''' </summary>
    Private Sub SetNLdata(ByRef ADCC_C As ADCChannel, ByRef ADCC_S As ADCChannel, ByVal ADCC As ADCChannel)
        ADCC_C.crate = 1 : ADCC_C.station = 7 : ADCC_C.channel = 5 : ADCC_C.gain = 1 : ADCC_C.offsettiming = -100 : ADCC_C.smoothingtime = ADCC.smoothingtime
        ADCC_S.crate = 1 : ADCC_S.station = 7 : ADCC_S.channel = 6 : ADCC_S.gain = 1 : ADCC_S.offsettiming = -100 : ADCC_S.smoothingtime = ADCC.smoothingtime
    End Sub
    ''' <summary>
    ''' Set 2: C on station 11 channel 5 and S on station 12 channel 6, with the same sentinel
    ''' offset time.
    ''' </summary>
    Private Sub SetNLdata2(ByRef ADCC_C As ADCChannel, ByRef ADCC_S As ADCChannel, ByVal ADCC As ADCChannel)
        ADCC_C.crate = 1 : ADCC_C.station = 11 : ADCC_C.channel = 5 : ADCC_C.gain = 1 : ADCC_C.offsettiming = -100 : ADCC_C.smoothingtime = ADCC.smoothingtime
        ADCC_S.crate = 1 : ADCC_S.station = 12 : ADCC_S.channel = 6 : ADCC_S.gain = 1 : ADCC_S.offsettiming = -100 : ADCC_S.smoothingtime = ADCC.smoothingtime
    End Sub

    ''' <summary>
    ''' Crate 6 station 1, channels 3 and 4, with the same sentinel offset time.
    ''' </summary>
    Private Sub SetRefdata(ByRef ADCC_C As ADCChannel, ByRef ADCC_S As ADCChannel, ByVal ADCC As ADCChannel)
        ADCC_C.crate = 6 : ADCC_C.station = 1 : ADCC_C.channel = 3 : ADCC_C.gain = 1 : ADCC_C.offsettiming = -100 : ADCC_C.smoothingtime = ADCC.smoothingtime
        ADCC_S.crate = 6 : ADCC_S.station = 1 : ADCC_S.channel = 4 : ADCC_S.gain = 1 : ADCC_S.offsettiming = -100 : ADCC_S.smoothingtime = ADCC.smoothingtime
    End Sub

#End Region

#Region "Cal methods"

    ''' <summary>
    ''' Turns the C and S channels into a scaled phase: Atan2(C, S) per sample, unwrapping,
    ''' Offset_Correction at the caller's offset time, then -phase/(2*pi)*0.77*Freq/104. At Freq 104
    ''' one full turn becomes -0.77; at Freq 50 it becomes about -0.370. ADCC.data must already be
    ''' sized, because the loop writes into it.
    ''' </summary>
    Private Sub CalNL104(ByVal Freq As Integer, ByRef ADCC_C As ADCChannel, ByRef ADCC_S As ADCChannel, ByVal ADCC As ADCChannel)
        Dim i As Integer
        Dim culmphase As Single
        For i = 0 To UBound(ADCC_C.data)
            ADCC.data(i) = Atan2(ADCC_C.data(i), ADCC_S.data(i))
        Next
        For i = 1 To UBound(ADCC.data)
            ' Unwraps against the already corrected previous point, so jumps accumulate. Example:
            ' previous 3.0 and raw -3.0 give -6.0/(2*pi), about -0.955, which rounds to -1, so the
            ' point becomes -3.0 + 2*pi, about 3.283. Math.Round rounds halves to even.
            culmphase = (ADCC.data(i) - ADCC.data(i - 1)) / 2 / pi
            culmphase = Math.Round(culmphase)
            ADCC.data(i) = ADCC.data(i) - culmphase * 2 * pi
        Next
        Call Offset_Correction(ADCC)
        For i = 0 To UBound(ADCC_C.data)
            ADCC.data(i) = (-ADCC.data(i) / 2 / pi * 0.77) * Freq / 104
        Next
    End Sub

    ''' <summary>
    ''' Same unwrap-and-offset sequence as CalNL104, but both channels get +0.032 before Atan2, and
    ''' the final scale is -phase/(2*pi)*0.096 with no frequency term.
    ''' </summary>
    Private Sub CalRef2585(ByRef ADCC_C As ADCChannel, ByRef ADCC_S As ADCChannel, ByVal ADCC As ADCChannel)
        Dim i As Integer
        Dim bphase As Single
        For i = 0 To UBound(ADCC_C.data)
            ADCC.data(i) = Atan2(ADCC_C.data(i) + 0.032, ADCC_S.data(i) + 0.032)
        Next
        For i = 1 To UBound(ADCC.data)
            bphase = (ADCC.data(i) - ADCC.data(i - 1)) / 2 / pi
            bphase = Math.Round(bphase)
            ADCC.data(i) = ADCC.data(i) - bphase * 2 * pi
        Next
        Call Offset_Correction(ADCC)
        For i = 0 To UBound(ADCC_C.data)
            ADCC.data(i) = (-ADCC.data(i) / 2 / pi * 0.096)
        Next
    End Sub

#End Region

#Region "Get_RF"

    ''' <summary>
    ''' Applies the quartic c0 + c1x + ... + c4x^4 from wave_detector_info, then multiplies by
    ''' 10^(-0.1*att)/1000. att is negative, so for RFF1 the factor is 10^7.127/1000, about 13,400.
    ''' An unknown code leaves every coefficient at 0 and the data at 0. Offset_Correction then
    ''' subtracts the converted value at the offset time, separately from the correction ReadData
    ''' already applied to the raw values.
    ''' </summary>
    Private Sub CalRF(ByVal CSCtext As String, ByRef ADCC As ADCChannel)
        Dim x As Double, xx As Double
        Dim c0 As Double, c1 As Double, c2 As Double, c3 As Double, c4 As Double, att As Double
        Dim itemp As Integer
        Call wave_detector_info(CSCtext, c0, c1, c2, c3, c4, att)
        For itemp = 0 To UBound(ADCC.data)
            x = ADCC.data(itemp)
            xx = c0 + c1 * x + c2 * x ^ 2 + c3 * x ^ 3 + c4 * x ^ 4
            ADCC.data(itemp) = xx * 10 ^ (-0.1 * att) / 1000 ' peak power converted to mW
        Next itemp
        Call Offset_Correction(ADCC) 'Cal_RF corrected by offset setting
    End Sub

    ''LHD RF200

    Private Sub CalRF200(ByVal CSCtext As String, ByRef ADCC As ADCChannel)

        ' Calibrates with the four coefficients from the lookup just below (m, b, b0, b1). PHA
        ' gives (m*x + b) degrees converted to radians: for PHAF1T, x = 3.5 gives -509.6 + 578.29
        ' = 68.69 degrees, about 1.199 rad. POW gives a = m*ln(|x|/b) + b0 + b1 and then
        ' 10^(a/10)*1e-6: for POWF1T, |x| = 9.9 gives a = 91.28 and about 1343. Zero power
        ' readings stay 0.
        Dim m As Double, b As Double, b0 As Double, b1 As Double               ' coeficient for power calibrate phase0 = 11.538 /deg on Oct 29, 2006
        Dim itemp As Integer
        Dim a As Double, x As Double, xx As Double
        Call Thamway_power_info200(CSCtext, m, b, b0, b1)
        If Mid(CSCtext, 4, 3) = "PHA" Then

            For itemp = 0 To UBound(ADCC.data)
                x = ADCC.data(itemp)
                xx = (m * x + b) * pi / 180
                ADCC.data(itemp) = xx
            Next
        End If

        If Mid(CSCtext, 4, 3) = "POW" Then
            For itemp = 0 To UBound(ADCC.data)
                x = Abs(ADCC.data(itemp))
                ADCC.data(itemp) = 0
                If x > 0 Then
                    a = m * Log(x / b) + b0 + b1
                    ADCC.data(itemp) = (10 ^ (a / 10)) * 0.000001
                End If
            Next itemp
        End If

    End Sub

    ''' <summary>
    ''' Converts |x| to 10^((m*ln|x| + b)/10 - b0) with per-code m, b and b0. It then applies a
    ''' per-code power law (INFWD, TRFWD) or a constant factor (INREF, TRREF). Zero readings stay 0.
    ''' </summary>
    Private Sub CalRF200_camac_old(ByVal CSCtext As String, ByRef ADCC As ADCChannel) ' five channels Dec 2010


        Dim m As Double, b As Double, b0 As Double                 ' coeficient for power calibrate
        Dim itemp As Integer
        Dim x As Double

        If Mid(CSCtext, 4, 6) = "INFWD" Then
            'V-->W conversion
            m = 7.19
            b = 75.55 '75.99-0.44 
            b0 = 6
        End If                       ' limiter-- [Watt]

        If Mid(CSCtext, 4, 6) = "INREF" Then
            'V-->W conversion
            m = 7.48
            b = 75.78 ' 76.22-0.44
            b0 = 6
        End If                       ' limiter-- [Watt]
        If Mid(CSCtext, 4, 6) = "TRFWD" Then
            'V-->W conversion
            m = 4.84
            b = 74.98 '76.12-1.14
            b0 = 6
        End If                       ' Thamway attenuator -- [Watt]
        If Mid(CSCtext, 4, 6) = "TRREF" Then
            'V-->W conversion
            m = 6.8
            b = 77.17 '76.12-1.14
            b0 = 6
        End If                       ' Thamway attenuator -- [Watt]
        For itemp = 0 To UBound(ADCC.data)
            x = Abs(ADCC.data(itemp))
            ADCC.data(itemp) = 0
            If x > 0 Then
                ADCC.data(itemp) = 10 ^ ((m * Log(x) + b) / 10 - b0)
            End If
        Next

        If Mid(CSCtext, 4, 6) = "INFWD" Then
            For itemp = 0 To UBound(ADCC.data)
                ADCC.data(itemp) = 1.8713 * ADCC.data(itemp) ^ 0.9673
            Next
        End If

        If Mid(CSCtext, 4, 6) = "INREF" Then
            For itemp = 0 To UBound(ADCC.data)
                ADCC.data(itemp) = 40.2 * ADCC.data(itemp)
            Next
        End If

        If Mid(CSCtext, 4, 6) = "TRFWD" Then
            For itemp = 0 To UBound(ADCC.data)
                ADCC.data(itemp) = 0.11263 * ADCC.data(itemp) ^ 1.4023
            Next
        End If

        If Mid(CSCtext, 4, 6) = "TRREF" Then
            For itemp = 0 To UBound(ADCC.data)
                ADCC.data(itemp) = 0.158 * ADCC.data(itemp)
            Next
        End If

    End Sub 'Rev 4/10/09


    ''' <summary>
    ''' Evaluates the cubic m1*x + m2*x^2 + m3*x^3 with per-code coefficients for positive readings;
    ''' zero or negative readings become 0. Example INFWD at x = 0.5: 5.284 + 7.856 + 0.428, about
    ''' 13.57. An unknown code keeps all coefficients at 0.
    ''' </summary>
    Private Sub CalRF200_camac(ByVal CSCtext As String, ByRef ADCC As ADCChannel) 'Camac module 'Rev 6/18/10 ' I-V


        Dim m1 As Double, m2 As Double, m3 As Double                ' coeficient for power calibrate
        Dim itemp As Integer
        Dim x As Double

        If Mid(CSCtext, 4, 5) = "INFWD" Then
            m1 = 10.568 : m2 = 31.422 : m3 = 3.4219
        End If
        If Mid(CSCtext, 4, 5) = "INREF" Then
            m1 = 10.184 : m2 = 32.528 : m3 = 2.8604
        End If
        If Mid(CSCtext, 4, 5) = "SAFWD" Then
            m1 = 12.039 : m2 = 43.532 : m3 = 0.102
        End If
        If Mid(CSCtext, 4, 5) = "SAREF" Then
            m1 = 12.212 : m2 = 43.184 : m3 = 0.0
        End If
        If Mid(CSCtext, 4, 5) = "TRFWD" Then
            m1 = 9.82 : m2 = 32.324 : m3 = 1.7947
        End If
        If Mid(CSCtext, 4, 5) = "TRREF" Then
            m1 = 10.465 : m2 = 31.238 : m3 = 2.2892
        End If

        For itemp = 0 To UBound(ADCC.data)
            x = ADCC.data(itemp)
            ADCC.data(itemp) = 0
            If x > 0 Then
                ADCC.data(itemp) = m1 * x + m2 * x ^ 2 + m3 * x ^ 3
            End If
        Next
    End Sub 'Relation Thamway

    'Relation Thamway: Old Camac SEEC

    Private Sub Cal_EC82(ByVal CSCtext As String, ByRef ADCC As ADCChannel)
        ' F in position 6 (FWD or FOLD) or R (REF or ROLD) picks the coefficients. Only negative
        ' readings convert, through 10^((As1*ln(((y + 0.023)*1000 - As2)/As3) + As4 +
        ' As5)/10)/1e6; others become 0. Example F, y = -0.1: (-77 - 43)/-269.2 is about 0.4458,
        ' its ln about -0.808, times 8.72 plus 61.2 about 54.16, giving about 0.260. The trailing
        ' Offset_Correction does nothing because SetEC82 sets offsettiming to -100.
        Dim itemp As Integer
        Dim As1 As Single, As2 As Single, As3 As Single, As4 As Single
        Dim y As Single

        If Mid(CSCtext, 6, 1) = "F" Then
            As1 = 8.72
            As2 = 43
            As3 = -269.2
            As4 = 9.8
        End If '[W]
        If Mid(CSCtext, 6, 1) = "R" Then
            As1 = 8.47
            As2 = 35
            As3 = -248.86
            As4 = 0
        End If '[W]

        Dim As5 As Single = 51.4 ' 64dB-12.6 Feb 09
        For itemp = 0 To UBound(ADCC.data)
            y = ADCC.data(itemp)
            ADCC.data(itemp) = 0
            If y < 0 Then
                ADCC.data(itemp) = 10 ^ ((As1 * Log(((y + 0.023) * 1000 - As2) / As3) + As4 + As5) / 10) / 1000000
            End If
        Next
        Call Offset_Correction(ADCC) 'Cal_RF corrected by offset setting
    End Sub

    ''' <summary>
    ''' Subtracts the sample at offsettiming (ms) from every sample; a value of -100, or anything
    ''' below -99.999, switches this off. The index is (offsettiming/1000 - stime)/timestep, clamped
    ''' at 0 from below: stime -0.1, timestep 0.0001 and offsettiming -0.5 give 995. The loop runs
    ''' over ADCC.samples, so data must be at least that long.
    ''' </summary>
    Private Sub Offset_Correction(ByRef ADCC As ADCChannel)
        Dim i As Integer
        Dim ioffset As Integer
        Dim yoffset As Single

        If ADCC.offsettiming >= -99.999 Then
            'offset time of -100 (default) means no offset correction.
            ioffset = CInt((ADCC.offsettiming / 1000 - ADCC.stime) / ADCC.timestep)
            If ioffset < 0 Then ioffset = 0

            yoffset = ADCC.data(ioffset)    'offsettime -> offset value

            For i = 0 To ADCC.samples - 1
                ADCC.data(i) = ADCC.data(i) - yoffset
            Next
        End If
    End Sub

    'RF200_wave detector type

    Private Sub wave_detector_info(ByVal CSCText As String, ByRef c0 As Double, ByRef c1 As Double, ByRef c2 As Double, ByRef c3 As Double, ByRef c4 As Double, ByRef att As Double)
        ' Sets the quartic coefficients and attenuation for the four RF codes at positions 2 to 5;
        ' any other code leaves the ByRef values as the caller passed them.
        Dim wavename As String
        wavename = Mid(CSCText, 2, 4)
        Select Case wavename
            Case ("RFF1")
                c0 = -0.000062465 : c1 = 0.011249 : c2 = 0.0091971 : c3 = 0.026956 : c4 = -0.015812 : att = -71.27000000000001
            Case ("RFR1")
                c0 = -0.000053044 : c1 = 0.010265 : c2 = 0.013962 : c3 = 0.018792 : c4 = -0.011754 : att = -71.71000000000001
            Case ("RFF2")
                c0 = 0.000016172 : c1 = 0.007585 : c2 = 0.029274 : c3 = -0.0054597 : c4 = -0.00077031 : att = -70.57
            Case ("RFR2")
                c0 = 0.0000048797 : c1 = 0.0079748 : c2 = 0.028898 : c3 = -0.0074002 : c4 = 0.00094185 : att = -76.42
        End Select
    End Sub

    'RF200_Thamway function

    Private Sub Thamway_power_info200(ByVal CSCText As String, ByRef c0 As Double, ByRef c1 As Double, ByRef c2 As Double, ByRef c3 As Double) 'attentation dB
        ' Zeroes all four outputs, then fills them for the six-character code at position 4. PHA
        ' codes set only the first two, the slope and intercept in degrees. POW codes set all
        ' four, which the logarithmic power formula uses.
        Dim opt As String
        c0 = 0 : c1 = 0 : c2 = 0 : c3 = 0
        opt = Mid(CSCText, 4, 6)
        Select Case opt
            Case "PHAF1T" : c0 = -145.6 : c1 = 578.29 ' post test 15/08/2010
            Case "PHAR1T" : c0 = -146 : c1 = 366.07
            Case "PHAF1A" : c0 = -146.9 : c1 = 680
            Case "PHAR1A" : c0 = -146.7 : c1 = 520.41
            Case "PHAF2T" : c0 = -146.1 : c1 = 569.86
            Case "PHAR2T" : c0 = -146.1 : c1 = 561.6
            Case "PHAF2A" : c0 = -146.1 : c1 = 704.49
            Case "PHAR2A" : c0 = -144.9 : c1 = 368.5 'bug fix 6/18/10 

                ' replaced 25 Nov 2010
            Case "POWF1T" : c0 = 8.6717 : c1 = 9.9 : c2 = 41.28 : c3 = 50 ' correspond to power -a
            Case "POWR1T" : c0 = 8.6621 : c1 = 9.9 : c2 = 41.16 : c3 = 50 ' 25/10/2010

            Case "POWF1A" : c0 = 8.6774 : c1 = 9.93 : c2 = 44.62 : c3 = 50
            Case "POWR1A" : c0 = 8.6777 : c1 = 9.93 : c2 = 41.13 : c3 = 50
            Case "POWF2T" : c0 = 8.6781 : c1 = 9.92 : c2 = 41.2 : c3 = 50
            Case "POWR2T" : c0 = 8.6786 : c1 = 9.88 : c2 = 41.14 : c3 = 50
            Case "POWF2A" : c0 = 8.6766 : c1 = 9.91 : c2 = 44.57 : c3 = 50
            Case "POWR2A" : c0 = 8.6783 : c1 = 9.98 : c2 = 41.16 : c3 = 50
        End Select
    End Sub


#End Region

#End Region

End Module
