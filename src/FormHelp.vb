Public Class FormHelp
    Public filename As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Reads the whole file into the read-only box, one line at a time.
    ''' </summary>
    Private Sub FormHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim line As String
        Dim totline As String = ""
        Dim fnumber As Int32
        fnumber = FreeFile()
        FileOpen(fnumber, filename, OpenMode.Input, OpenAccess.Read, OpenShare.Default, -1)
        While (EOF(fnumber) = False)
            line = LineInput(fnumber)
            ' LineInput drops line ends, so CR LF is added back to break lines in the multiline
            ' box.
            totline = totline + line + Chr(13) + Chr(10)
        End While
        FileClose(fnumber)
        TextHelp0.Text = totline
        TextHelp0.Refresh()
    End Sub
End Class
