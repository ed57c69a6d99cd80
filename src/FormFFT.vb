' Holds a developer window whose DoTest handler sums a discrete Fourier transform of sine samples
' for seven sample counts, while ButtonCamacSheet reads a table from the start directory and
' searches it for one key.
Option Strict On

''' <summary>
''' Developer test window: DoTest transforms a sampled sine wave, and ButtonCamacSheet looks up
''' one table entry.
''' </summary>
Public Class FormFFT

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        startdir = CurDir()
    End Sub

    Private Const conPi As Double = 3.14159265358979
    Private startdir As String
    Private Sub DoTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DoTest.Click
        Dim ex(100), fx(100), ey(100), fy(100) As Single
        Dim arg, xdeg, ffximp As Single
        Dim f(200), ffx(200), ffy(200), ppx(200), ppy(200), ftresp(200) As Single
        Dim thet, pabs As Single
        Dim i, j, k, cov2(10), ipr, im1, n, l, ip1, nn As Int32
        Dim ffxrep As Single
        Dim ffrep As Single
        Dim p(2000) As Single
        ' Index 0 is unused; the loop reads entries 1 through nn, so nn must match the number of
        ' entries filled.
        cov2(1) = 120
        cov2(2) = 54
        cov2(3) = 49
        cov2(4) = 32
        cov2(5) = 4
        cov2(6) = 3
        cov2(7) = 2
        pabs = CType(Math.Sqrt(2), Single)
        nn = 7
        j = 1
        Do
            n = cov2(j)
            k = n Mod 2
            ffrep = n
            ip1 = n + 1
            im1 = n - 1
            For i = 1 To ip1
                ppx(i) = i
                ppy(i) = CType(Math.Sin(i * pabs), Single)
                ffx(i) = ppy(i)
                ftresp(i) = ppy(i)
            Next
            Eplot.Eplot1(ppx, ppy, "  ")
            thet = CType(2 * conPi / ffrep, Single)
            ' CInt rounds halves to even, so n=4 gives 2.5 → 2 and n=120 gives 60.5 → 60;
            ' harmonics then run from l=2 to ipr.
            ipr = CInt((n + 1) / 2)
            If ipr >= 2 Then
                For l = 2 To ipr
                    ffxrep = 0
                    ffximp = 0
                    arg = (l - 1) * thet
                    For i = 1 To n
                        xdeg = (i - 1) * arg
                        ffxrep = CType(ffxrep + ppy(i) * Math.Cos(xdeg), Single)
                        ffximp = CType(ffximp + ppy(i) * Math.Sin(xdeg), Single)
                    Next
                    ' The cosine sum goes to ffx(2l-2) and the negated sine sum to ffx(2l-1); for
                    ' n=4, l=2 uses arg=π/2 and fills ffx(2) and ffx(3).
                    ffx(2 * l - 2) = ffxrep
                    ffx(2 * l - 1) = -ffximp
                Next
            End If
            j = j + 1
        Loop Until j > nn
    End Sub

    Private Sub ButtonCamacSheet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCamacSheet.Click
        Dim answer As Int32
        Dim m2info(100) As ModuleStructure.MagInfo
        ' The file name is appended to startdir unchanged, so it supplies its own leading
        ' backslash.
        camac_sheet.read_camac_sheet(startdir, m2info, "\camac_sheet.dat")
        camac_sheet.search_camac("OP8", m2info, answer)
    End Sub
End Class
