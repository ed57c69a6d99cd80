' Loads a comma-separated sheet of named entries into a caller-supplied MagInfo array and finds
' entries by name. read_camac_sheet skips to the "!Data" marker line and the line after it. It
' parses each remaining row with Extract_camac_info into consecutive slots, then shrinks the array
' to the rows read, so MInfo must already be large enough.
Option Strict Off
Option Explicit On

Module camac_sheet
    ' search the data name in camac_sheet to find data info
    Public Function search_camac(ByVal data_name As String, ByRef MInfo() As MagInfo, ByRef index As Integer) As Boolean
        Dim i As Integer

        For i = 0 To UBound(MInfo)
            ' The match ignores case, and with duplicate names the first one wins. When nothing
            ' matches, index is left unchanged.
            If (StrComp(data_name, MInfo(i).name, CompareMethod.Text) = 0) Then
                index = i
                Return True
            End If
        Next
        Return False ' not found
    End Function

    'Read data from camac_sheet.txt 
    Public Function read_camac_sheet(ByVal startdir As String, ByRef MInfo() As MagInfo, ByVal camac_sheetname As String) As Boolean
        Dim tempstr As String
        Dim camsheet_path As String
        Dim texttemp() As String
        Dim i As Integer
        Dim ifile As Integer


        camsheet_path = startdir & camac_sheetname
        ifile = FreeFile()

        Try
            FileOpen(ifile, camsheet_path, OpenMode.Input, OpenAccess.Read)
        Catch ex As Exception
            MessageBox.Show("camac_sheet File Open Error")
            FileClose()
            Return False
        End Try

        Try
            'Find !Data line
            tempstr = LineInput(ifile)
            ' Spaces around the marker are allowed. A sheet without the marker is not read.
            Do While tempstr.Trim <> "!Data"
                ' If the marker is never found, the function returns False and Finally still
                ' closes the file.
                If EOF(ifile) Then Return False
                tempstr = LineInput(ifile)
            Loop

            'first blank line
            tempstr = LineInput(ifile)

            i = 0
            Do While (Not EOF(ifile))
                tempstr = LineInput(ifile)

                'get first character; blank lines are skipped
                texttemp = tempstr.Split(",")
                ' Only a semicolon in the very first column marks a comment, so a line " ;x" is
                ' parsed as data.
                If (Mid(texttemp(0), 1, 1) <> ";") And tempstr.Trim <> "" Then

                    Call Extract_camac_info(texttemp, MInfo(i))
                    i = i + 1
                End If
            Loop
        Finally
            FileClose(ifile)
        End Try

        ' With zero data rows, i is 0 and this yields an empty array.
        ReDim Preserve MInfo(i - 1)
        Return True
    End Function

    Private Sub Extract_camac_info(ByVal texttemp() As String, ByRef MInfo As MagInfo)
        ' A row needs at least twelve fields, given in this order. Any non-numeric field throws
        ' out of read_camac_sheet.
        MInfo.name = Trim(texttemp(0))
        MInfo.type = CInt(texttemp(1))
        MInfo.R = CSng(texttemp(2))
        MInfo.Z = CSng(texttemp(3))
        MInfo.angle = CSng(texttemp(4))
        MInfo.Crate = CInt(texttemp(5))
        MInfo.Station = CInt(texttemp(6))
        MInfo.Channel = CInt(texttemp(7))
        MInfo.Gain = CSng(texttemp(8))
        MInfo.Sensitivity = CSng(texttemp(9))
        MInfo.R2 = CSng(texttemp(10))
        MInfo.Z2 = CSng(texttemp(11))
    End Sub

End Module
