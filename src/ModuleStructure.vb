' Declares data structures with no logic of their own: plot layout and range settings, analysis
' arrays, per-plot data and titles, magnetic sensor placement and wiring, and ADC channel
' acquisition settings. Their array fields start as Nothing, so the code that fills them must
' ReDim each array before use. Option Strict Off lets the module's code use implicit narrowing
' conversions.
Option Strict Off
Option Explicit On 
Imports System.Math
Module ModuleStructure
    Structure PlotInfo
        Dim Noofshot As Integer
        ''' <summary>
        ''' Two-dimensional; its bounds are set by whatever code allocates it, not here.
        ''' </summary>
        Dim ShotArr(,) As Integer
        Dim Nplot As Integer 'Noofshot * Nmarker
        Dim Nxplot As Integer 'number of the x axis
        Dim Nyplot As Integer 'number of the y
        Dim nsample As Integer
        Dim xmargin0 As Single, xmargin1 As Single
        Dim ymargin0 As Single, ymargin1 As Single
        Dim x0std As Double, x1std As Double
        Dim dt As Double
        Dim Xdata() As Single
        Dim Grid As Boolean
        Dim FlagTitle As Boolean
        Dim charsize As Single
        Dim flagGrid As Boolean
        Dim flagZero As Boolean
    End Structure
    Structure AnaInfo
        Dim garr() As Single
        Dim sarr() As Single
        Dim oarr() As Single
        Dim offshotgain() As Single
    End Structure
    Structure DataInfo
        Dim y0() As Single
        Dim y1() As Single

        Dim Nx() As Integer
        Dim Ny() As Integer
        Dim PlotOrder() As Integer
        Dim PlotBase() As Integer
        ''' <summary>
        ''' Three-dimensional array whose bounds are set by the loading code.
        ''' </summary>
        Dim Ydata(,,) As Single
        Dim Title() As String
        Dim XTitle() As String
        Dim Ytitle() As String
        Dim TitleP() As String
        Dim FlagPlot() As Boolean
        Dim AutoYRange() As Boolean
    End Structure
    Structure MagInfo
        Dim name As String
        Dim type As Integer '0;radial 1;poloidal
        Dim R As Single
        Dim Z As Single
        Dim angle As Single
        Dim Crate As Integer
        Dim Station As Integer
        Dim Channel As Integer
        Dim Gain As Single
        Dim Sensitivity As Single
        Dim R2 As Single
        Dim Z2 As Single
    End Structure
    ''' <summary>
    ''' ADC情報
    ''' </summary>
    Structure ADCChannel
        Dim crate As Integer
        Dim station As Integer
        Dim channel As Integer
        Dim samples As Integer '取り込みサンプル数
        Dim typen As Integer
        Dim stime As Double
        Dim timestep As Double
        Dim offset As Integer
        Dim voltperbit As Single
        Dim gain As Single
        Dim smoothingtime As Single
        Dim offsettiming As Single
        Dim address As Integer
        ''' <summary>
        ''' Dynamic array whose length is not tied to samples unless the filling code makes them
        ''' match.
        ''' </summary>
        Dim data() As Single '取り込みデータ(縮約されるか不明）
    End Structure
End Module
