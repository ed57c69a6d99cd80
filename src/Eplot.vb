''' <summary>
''' Opens plot windows for field data stored on two-dimensional grids whose first index is radial
''' and second is axial. The Profile routines cut one line out of each grid and copy it into
''' one-dimensional arrays: the middle axial column for radial profiles, or the middle radial row
''' for the "t" variants. They then hand those arrays to the matching Eplot routine. Each Eplot
''' routine builds a new FormSPlot, assigns its data arrays, sets the flag that enables each extra
''' series or the 2D view, turns on auto ranging and a title, and calls Show. Nothing is shared
''' between calls, so every call gives its own plot.
''' </summary>
Module Eplot
''''''''''''''''''''''''''''''''''''''''''''''''''
''' Plot 1D Zarr and Zarr2 (z = zone boundary) '''
''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub Profile1(ByVal xarr() As Single, ByVal zarr(,) As Single, ByVal title As String)
        Dim i As Integer
        Dim i1 = UBound(zarr, 1) 'radial zone
        Dim k1 = UBound(zarr, 2) 'axial   zone
        ' In VB, Dim yarr(i1) sets the upper bound, so the array holds i1+1 values, one for each
        ' radial index of zarr. Nothing here checks that xarr has the same length.
        Dim yarr(i1) As Single
        For i = 0 To UBound(yarr)
            ' k1 / 2 is a floating-point division, and the result is rounded to an Integer index
            ' using banker's rounding. For k1=5 the result 2.5 becomes column 2, and for k1=7 the
            ' result 3.5 becomes column 4. An even k1 gives the exact middle column.
            yarr(i) = zarr(i, k1 / 2)
        Next i
        Eplot1(xarr, yarr, title)
    End Sub
    ''' <summary>
    ''' This is the axial counterpart of Profile1. It takes the middle radial row, and the yarr
    ''' argument becomes the horizontal axis. The row values from the grid are plotted against it.
    ''' </summary>
    Public Sub Profile1t(ByVal yarr() As Single, ByVal zarr(,) As Single, ByVal title As String)
        Dim i As Integer
        Dim i1 = UBound(zarr, 1) 'radial zone
        Dim k1 = UBound(zarr, 2) 'axial   zone
        Dim xarr(k1) As Single
        For i = 0 To UBound(xarr)
            xarr(i) = zarr(i1 / 2, i)
        Next i
        ' The argument order is swapped on purpose. The axial coordinates given as yarr go in as
        ' Eplot1's x data, and the extracted row goes in as its y data.
        Eplot1(yarr, xarr, title)
    End Sub
    ''' <summary>
    ''' Both grids are read at the same middle column, and that column is computed from zarr's
    ''' bounds only. Zarr2 must therefore have at least as many radial and axial entries as zarr, or
    ''' the indexing throws.
    ''' </summary>
    Public Sub Profile2(ByVal xarr() As Single, ByVal zarr(,) As Single, ByVal Zarr2(,) As Single, ByVal title As String)
        Dim i As Integer
        Dim i1 = UBound(zarr, 1) 'radial zone
        Dim k1 = UBound(zarr, 2) 'axial   zone
        Dim yarr(i1) As Single, yarr2(i1) As Single
        For i = 0 To UBound(yarr)
            yarr(i) = zarr(i, k1 / 2)
            yarr2(i) = Zarr2(i, k1 / 2)
        Next i
        Eplot2(xarr, yarr, yarr2, title)
    End Sub
    ''' <summary>
    ''' Unlike Profile2, each grid has its own size and its own middle column, k1/2 for zarr and
    ''' k2/2 for Zarr2. For that reason each cut is paired with its own x array.
    ''' </summary>
    Public Sub Profile2X(ByVal xarr() As Single, ByVal zarr(,) As Single, ByVal xarr2() As Single, ByVal Zarr2(,) As Single, ByVal title As String)
        Dim i As Integer
        Dim i1 = UBound(zarr, 1) 'radial zone
        Dim i2 = UBound(Zarr2, 1) 'radial zone ion
        Dim k1 = UBound(zarr, 2) 'axial   zone
        Dim k2 = UBound(Zarr2, 2) 'axial   zone ion
        Dim yarr(i1) As Single, yarr2(i2) As Single
        For i = 0 To UBound(yarr)
            yarr(i) = zarr(i, k1 / 2)
        Next i
        For i = 0 To UBound(yarr2)
            yarr2(i) = Zarr2(i, k2 / 2)
        Next i
        Eplot2X(xarr, yarr, xarr2, yarr2, title)
    End Sub
    ''' <summary>
    ''' Both rows are taken at zarr's middle radial index, i1/2, over k1+1 axial points. Zarr2
    ''' therefore needs at least zarr's dimensions.
    ''' </summary>
    Public Sub Profile2t(ByVal yarr() As Single, ByVal zarr(,) As Single, ByVal Zarr2(,) As Single, ByVal title As String)
        Dim i As Integer
        Dim i1 = UBound(zarr, 1) 'radial zone
        Dim k1 = UBound(zarr, 2) 'axial   zone
        Dim xarr(k1) As Single, xarr2(k1) As Single
        For i = 0 To UBound(xarr)
            xarr(i) = zarr(i1 / 2, i)
            xarr2(i) = Zarr2(i1 / 2, i)
        Next i
        Eplot2(yarr, xarr, xarr2, title)
    End Sub
    ''' <summary>
    ''' psiext and psijphi are added point by point to form a total, and that total is plotted next
    ''' to psi. All four cuts use psiext's bounds and middle column.
    ''' </summary>
    Public Sub Profile(ByVal xarr() As Single, ByVal psiext(,) As Single, ByVal psijphi(,) As Single, ByVal psi(,) As Single, ByVal title As String)
        Dim i As Integer
        Dim i1 = UBound(psiext, 1) 'radial zone
        Dim k1 = UBound(psiext, 2) 'axial   zone
        Dim psiextarr(i1) As Single, psijphiarr(i1) As Single, psitotarr(i1) As Single, psiarr(i1) As Single
        For i = 0 To UBound(psiextarr)
            psiextarr(i) = psiext(i, k1 / 2)
            psijphiarr(i) = psijphi(i, k1 / 2)
            psitotarr(i) = psiextarr(i) + psijphiarr(i)
            psiarr(i) = psi(i, k1 / 2)
        Next i
        ' The series are passed to Eplot4 in the order psijphi, psiext, total, psi, so psijphi
        ' fills the first series slot, not psiext.
        Eplot4(xarr, psijphiarr, psiextarr, psitotarr, psiarr, title)
    End Sub
    Public Sub Eplot1(ByVal xarr() As Single, ByVal yarr() As Single, ByVal title As String)

        ' A fresh form is made on each call, so repeated calls open separate plots instead of
        ' updating an existing one.
        Dim f = New FormSPlot
        With f
            .Xdata = xarr
            .Ydata = yarr
            .AutoRange = True
            .Grid = True
            .FlagTitle = True
            .Title = title
            .Show()
        End With
    End Sub
    ''' <summary>
    ''' This routine sets error-bar data and FlagErrorbar but leaves Grid unset, unlike Eplot1.
    ''' </summary>
    Public Sub Eplot1Error(ByVal xarr() As Single, ByVal yarr() As Single, ByVal dyarr() As Single, ByVal title As String)

        Dim f = New FormSPlot
        With f
            .Xdata = xarr
            .Ydata = yarr
            .dYdata = dyarr
            .AutoRange = True
            .FlagErrorbar = True
            .FlagTitle = True
            .Title = title
            .Show()
        End With

    End Sub
    ''' <summary>
    ''' Both series share the x array, and each series carries its own error array.
    ''' </summary>
    Public Sub Eplot2Error(ByVal xarr() As Single, ByVal yarr() As Single, ByVal dyarr() As Single, ByVal yarr2() As Single, ByVal dyarr2() As Single, ByVal title As String)

        Dim f = New FormSPlot
        With f
            .Xdata = xarr
            .Ydata = yarr
            .dYdata = dyarr
            .FlagYdata2 = True
            .Xdata2 = xarr
            .Ydata2 = yarr2
            .dYdata2 = dyarr2
            .AutoRange = True
            .FlagErrorbar = True
            .FlagTitle = True
            .Title = title
            .Show()
        End With

    End Sub
    ''' <summary>
    ''' xarr is assigned to both Xdata and Xdata2, so the two curves are plotted over the same x
    ''' points.
    ''' </summary>
    Public Sub Eplot2(ByVal xarr() As Single, ByVal yarr() As Single, ByVal yarr2() As Single, ByVal title As String)

        Dim f = New FormSPlot
        With f
            .Xdata = xarr
            .Ydata = yarr
            .FlagYdata2 = True
            .Xdata2 = xarr
            .Ydata2 = yarr2
            .AutoRange = True
            .Grid = True
            .FlagTitle = True
            .Title = title
            .Show()
        End With
    End Sub
    ''' <summary>
    ''' This differs from Eplot2 only in giving the second series its own x array. That is needed
    ''' when the two curves come from grids of different sizes, as in Profile2X.
    ''' </summary>
    Public Sub Eplot2X(ByVal xarr() As Single, ByVal yarr() As Single, ByVal xarr2() As Single, ByVal yarr2() As Single, ByVal title As String)

        Dim f = New FormSPlot
        With f
            .Xdata = xarr
            .Ydata = yarr
            .FlagYdata2 = True
            .Xdata2 = xarr2
            .Ydata2 = yarr2
            .AutoRange = True
            .Grid = True
            .FlagTitle = True
            .Title = title
            .Show()
        End With
    End Sub
    Public Sub Eplot3(ByVal xarr() As Single, ByVal yarr() As Single, ByVal yarr2() As Single, ByVal yarr3() As Single, ByVal title As String)

        ' Each added series needs its FlagYdataN set in addition to its XdataN and YdataN arrays.
        ' Here the third series reuses xarr.
        Dim f = New FormSPlot
        With f
            .Xdata = xarr
            .Ydata = yarr
            .FlagYdata2 = True
            .Xdata2 = xarr
            .Ydata2 = yarr2
            .FlagYdata3 = True
            .Xdata3 = xarr
            .Ydata3 = yarr3
            .AutoRange = True
            .Grid = True
            .FlagTitle = True
            .Title = title
            .Show()
        End With
    End Sub
    Public Sub Eplot4(ByVal xarr() As Single, ByVal yarr() As Single, ByVal yarr2() As Single, ByVal yarr3() As Single, ByVal yarr4() As Single, ByVal title As String)

        Dim f = New FormSPlot
        With f
            .Xdata = xarr
            .Ydata = yarr
            .FlagYdata2 = True
            .Xdata2 = xarr
            .Ydata2 = yarr2
            .FlagYdata3 = True
            .Xdata3 = xarr
            .Ydata3 = yarr3
            .FlagYdata4 = True
            .Xdata4 = xarr
            .Ydata4 = yarr4
            .AutoRange = True
            .Grid = True
            .FlagTitle = True
            .Title = title
            .Show()
        End With
    End Sub
    ''' <summary>
    ''' Setting Flag2D together with Zdata and AutoRange2D switches the form to its two-dimensional
    ''' view of zarr over the xarr and yarr axes.
    ''' </summary>
    Public Sub Eplot2D1(ByVal xarr() As Single, ByVal yarr() As Single, ByVal zarr(,) As Single, ByVal title As String)

        Dim f = New FormSPlot
        With f
            .Xdata = xarr
            .Ydata = yarr
            .Zdata = zarr
            .Flag2D = True
            .AutoRange = True
            .AutoRange2D = True
            .Grid = True
            .FlagTitle = True
            .Show()
            .Title = title
            .Show()
        End With
    End Sub
    Public Sub Eplot2D2D1(ByVal xarr() As Single, ByVal yarr() As Single, ByVal zarr(,) As Single, ByVal xarr2() As Single, ByVal yarr2() As Single, ByVal zarr2(,) As Single, ByVal title As String)
        'plot 2D zarr, zarr2 including x,y beyond z boundary (zarr2,xarr2,yarr2)

        Dim f = New FormSPlot
        ' The second grid is enabled through FlagZdata2 and is given its own coordinate arrays,
        ' xarr2 and yarr2. These can reach past the boundary of the first grid. nlevels is fixed
        ' at 20 here.
        With f
            .Xdata = xarr
            .Ydata = yarr
            .Zdata = zarr
            .FlagZdata2 = True
            .Zdata2 = zarr2
            .Xdata2 = xarr2
            .Ydata2 = yarr2
            .Flag2D = True
            .AutoRange = True
            .AutoRange2D = True
            .nlevels = 20
            .Grid = True
            .FlagTitle = True
            .Show()
            .Title = title
            .Show()
        End With
    End Sub
    Public Sub Eplot2D2D2(ByVal xarr() As Single, ByVal yarr() As Single, ByVal zarr(,) As Single, ByVal xarr2() As Single, ByVal yarr2() As Single, ByVal zarr2(,) As Single, _
    ByVal xarr3() As Single, ByVal yarr3() As Single, ByVal title As String)
        'plot 2D zarr, zarr2 including x,y beyond z boundary (zarr2,xarr2,yarr2)

        Dim f = New FormSPlot
        ' This repeats Eplot2D2D1 but gives each grid its own Lfactor value. It also adds a third
        ' x,y pair through Flag2DYdata3, drawn over the 2D view.
        With f
            .Xdata = xarr
            .Ydata = yarr
            .Zdata = zarr
            .Lfactor1 = 0.46
            .FlagZdata2 = True
            .Zdata2 = zarr2
            .Xdata2 = xarr2
            .Ydata2 = yarr2
            .Lfactor2 = 0.6
            .Flag2D = True
            .AutoRange = True
            .AutoRange2D = True
            .nlevels = 20
            .Flag2DYdata3 = True
            .Xdata3 = xarr3
            .Ydata3 = yarr3
            .Grid = True
            .FlagTitle = True
            .Show()
            .Title = title
            .Show()
        End With
    End Sub
    Public Sub Eplot2D2(ByVal xarr() As Single, ByVal yarr() As Single, ByVal zarr(,) As Single, _
    ByVal xarr2() As Single, ByVal yarr2() As Single, ByVal title As String)
        'plot 2D zarr, with x,y beyond z boundary(xarr2,yarr2)

        Dim f = New FormSPlot
        ' Flag2DYdata2 is set here rather than FlagZdata2, so xarr2 and yarr2 go in as an x,y data
        ' set with no second z grid.
        With f
            .Xdata = xarr
            .Ydata = yarr
            .Zdata = zarr
            .Flag2D = True '2D
            .Flag2DYdata2 = True '2D Ydata
            .Xdata2 = xarr2 '2D
            .Ydata2 = yarr2 '2D
            .AutoRange = True
            .AutoRange2D = True
            .Grid = True
            .FlagTitle = True
            .Title = title
            .Show()
        End With
    End Sub
    Public Sub Eplot2D3(ByVal xarr() As Single, ByVal yarr() As Single, ByVal zarr(,) As Single, ByVal xarr2() As Single, ByVal yarr2() As Single, _
           ByVal xarr3() As Single, ByVal yarr3() As Single, ByVal title As String)
        'plot 2D zarr, with x,y beyond z boundary(xarr2,yarr2), xarr3,yarr3 line

        Dim f = New FormSPlot
        ' This extends Eplot2D2 with a third x,y line and an Lfactor1 value. It uses 15 levels
        ' instead of 20 and turns the grid off.
        With f
            .Xdata = xarr
            .Ydata = yarr
            .Zdata = zarr
            .Lfactor1 = 0.7
            .Flag2D = True '2D
            .Flag2DYdata2 = True '2D Ydata
            .Xdata2 = xarr2 '2D
            .Ydata2 = yarr2 '2D
            .Flag2DYdata3 = True
            .Xdata3 = xarr3
            .Ydata3 = yarr3
            .AutoRange = True
            .nlevels = 15
            .AutoRange2D = True
            .Grid = False
            .FlagTitle = True
            .Title = title
            .Show()
        End With
    End Sub
End Module
