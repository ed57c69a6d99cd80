Module BasicModule
    Const conPi As Double = 3.14159265358979

    Public Sub CountSystime(ByRef systimestart As Date, ByVal title As String)

        Dim elapsed As TimeSpan
        Dim sysdatetimc As Date
        Dim systime As Integer
        sysdatetimc = Now
        elapsed = sysdatetimc.Subtract(systimestart)
        systime = elapsed.Seconds * 1000 + elapsed.Milliseconds

        ' The start is reset, so the next call times the following interval.
        systimestart = Now
    End Sub
    Public Sub interp(ByVal x0 As Single, ByVal deltat As Double, ByVal nx As Integer, ByVal x2() As Single, ByVal y2() As Single, ByRef y2mod() As Single)
        'given a data array x, lin interp y2 data to y2mod at position x0+deltat  nx points long.
        Dim indexstart As Integer
        Dim indexleft As Integer
        Dim imin As Integer
        Dim x As Double
        Dim i As Integer
        Dim n As Integer
        Dim x1 As Double, x2a As Double
        Dim y1 As Double, y2a As Double
        Dim t As Double
        Dim x14 As Double, x24 As Double

        ' x2 must ascend; its first and last values bound the range.
        n = UBound(x2) + 1
        x14 = x2(0)
        x24 = x2(UBound(x2))
        ReDim y2mod(nx - 1)

        indexstart = 0
        For i = 0 To nx - 1
            x = x0 + (deltat * i)
            ' Positions outside the data range give 0.
            If x < x14 Or x > x24 Then
                y2mod(i) = 0.0#
                GoTo Iterate

            End If

            ' The search resumes from the last bracket, so positions that never decrease (deltat
            ' >= 0) are found in one pass over x2.
            For indexleft = indexstart To n - 2
                If ((x2(indexleft) - x) * (x2(indexleft + 1) - x)) <= 0.0 Then
                    imin = indexleft
                    Exit For
                End If
            Next indexleft

            'Test to see if this is earlier than the first index.
            indexstart = imin
            If indexstart < 0 Then indexstart = 0

            x1 = x2(imin)
            x2a = x2(imin + 1)
            t = x2a - x1
            y1 = y2(imin)
            y2a = y2(imin + 1)
            ' Example: x1=1, x2a=3, y1=10, y2a=20 and x=2 give 15.
            y2mod(i) = ((x2a - x) * y1 + (x - x1) * y2a) / t

Iterate:
        Next i


    End Sub
    ''' <summary>
    ''' Returns True only when the contour through the start point closes inside the grid and every
    ''' r on it lies within [rmin, rmax].
    ''' </summary>
    Public Function CheckClosed(ByVal rarr() As Single, ByVal zarr() As Single, ByVal psiarr(,) As Single, ByVal rstart As Single, ByVal zstart As Single, ByVal rmin As Single, ByVal rmax As Single) As Boolean
        Dim istop As Integer
        Dim npointsmax As Integer
        npointsmax = 10 * (UBound(rarr) + UBound(zarr))
        Dim rl(npointsmax) As Single
        Dim zl(npointsmax) As Single
        Call TraceContour(rarr, zarr, psiarr, rstart, zstart, rl, zl, istop)
        If istop = -1 Then
            CheckClosed = False
            Exit Function
        End If
        ' Trims to the compacted contour points, so the min and max see nothing beyond them.
        ReDim Preserve rl(istop)
        If (Findmin(rl) >= rmin) And (Findmax(rl) <= rmax) Then
            CheckClosed = True
        Else
            CheckClosed = False
        End If

    End Function
    Public Sub TraceContour(ByVal Xdata() As Single, ByVal Ydata() As Single, ByVal Zdata(,) As Single, ByVal xstart As Single, ByVal ystart As Single, ByRef xc() As Single, ByRef yc() As Single, ByRef istop As Integer)

        Dim i As Integer, j As Integer
        Dim icontount As Integer
        Dim n As Integer
        Dim x0 As Single, x1 As Single, y0 As Single, y1 As Single
        Dim xmat(3) As Single
        Dim level As Single
        Dim ymat(3) As Single
        ' The level is the field interpolated at the start point. A start on or outside the grid
        ' boundary gives level 0.
        level = Interp2D(Xdata, Ydata, Zdata, xstart, ystart)
        icontount = 0
        For i = 0 To UBound(Xdata) - 1


            For j = 0 To UBound(Ydata) - 1

                ' Every cell the level crosses adds one segment as two consecutive entries: the
                ' start at an even index and the end at an odd one. xc and yc must be large enough
                ' to hold them all.
                If contour0(Xdata(i), Xdata(i + 1), Ydata(j), _
                                Ydata(j + 1), Zdata(i, j), Zdata(i + 1, j), _
                                Zdata(i, j + 1), Zdata(i + 1, j + 1), level, _
                                xmat, ymat, n) = True Then

                    'One contour plotted.
                    xc(icontount) = xmat(0)
                    xc(icontount + 1) = xmat(1)
                    yc(icontount) = ymat(0)
                    yc(icontount + 1) = ymat(1)

                    icontount = icontount + 2

                    If n = 4 Then
                        'Two contours plotted.
                        xc(icontount) = xmat(0)
                        xc(icontount + 1) = xmat(1)
                        yc(icontount) = ymat(0)
                        yc(icontount + 1) = ymat(1)
                        icontount = icontount + 2
                    End If

                    'Four answers and must find which points to join.
                    Continue For

                End If

                'No contour for this element.

Iterate:
            Next j
        Next i
        x0 = Xdata(0)
        x1 = Xdata(UBound(Xdata))
        y0 = Ydata(0)
        y1 = Ydata(UBound(Ydata))
        ' icontount-1 is the last filled index, and it always ends a start/end pair.
        If Connectcontour(x0, x1, y0, y1, xstart, ystart, xc, yc, icontount - 1, istop) = False Then
            istop = -1
            Exit Sub

        End If
        j = 0
        ' After chaining, each segment's end equals the next segment's start, so only the odd
        ' (end) entries are kept after point 0. Example: istop=5 moves entries 1, 3 and 5 into
        ' slots 1 to 3 and returns istop=3.
        For i = 1 To istop Step 2
            j = j + 1
            xc(j) = xc(i)
            yc(j) = yc(i)
        Next i
        istop = j


    End Sub
    Public Function Connectcontour(ByVal x0 As Single, ByVal x1 As Single, ByVal y0 As Single, ByVal y1 As Single, ByVal xstart As Single, ByVal ystart As Single, ByRef xarr() As Single, ByRef yarr() As Single, ByVal kstop As Integer, ByRef istop As Integer) As Boolean
        'Starting from a random point on the curve xarr,yarr return the index istop in ti which the curve closes on itself.
        'This function is called only with the level is known to exist in Cellcontour for a rectangle between x0,x1,y0 and y1
        Dim k As Integer
        Dim Toperror As Single
        Dim Tcloseerror As Single
        Dim Nposition As Integer

        ' Tolerances are 1% of the grid span in each direction. For r from 0.2 to 1.2 that is
        ' 0.01.
        Toperror = Math.Abs(((x1) - (x0))) / 100.0!
        Tcloseerror = Math.Abs(((y1) - (y0))) / 100.0!
        ' The chain starts from the segment end point nearest the start point. It fails when no
        ' point lies within tolerance.
        Nposition = Closest2D(xstart, ystart, 0, kstop, Toperror, Tcloseerror, xarr, yarr)
        If Nposition = -1 Then
            Connectcontour = False
            Exit Function
        End If
        Call Exchangefirst2(Nposition, 0, xarr, yarr)
        ' Each pass searches the unused entries from k on for the point matching the end of the
        ' previous segment, then moves its segment into slots k and k+1.
        For k = 2 To kstop - 1 Step 2
            'Walk through kstop array elements and return the element to which xarr(k-1),yarr(k-1) is closest.
            Nposition = Closest2D(xarr(k - 1), yarr(k - 1), k, kstop, Toperror, Tcloseerror, xarr, yarr)
            If Nposition = -1 Then
                Connectcontour = False
                Exit Function
            End If

            'Exchange closest element with first element.
            Call Exchangefirst2(Nposition, k, xarr, yarr)

            'If the new point is on the box perimeter and not the same as the first
            'object then we conclude that the contour runs off the screen.

            If ((xarr(k + 1) - x0) * (xarr(k + 1) - x1) * (yarr(k + 1) - y0) * (yarr(k + 1) - y1)) = 0.0# Then
                Connectcontour = False
                Exit Function
                'Exit the 10 so kstop = index to the end of the objects with the contour
            End If

            ' The contour is closed once a segment ends within tolerance of point 0. istop is the
            ' index of that end point.
            If (Math.Abs(xarr(k + 1) - xarr(0)) < Toperror) And (Math.Abs(yarr(k + 1) - yarr(0)) < Tcloseerror) Then
                istop = k + 1
                Connectcontour = True
                Exit Function
            End If
        Next k
        ' Running out of segments without closing also counts as failure.
        Connectcontour = False
        'If the conour is not closed.

    End Function
    Public Sub Exchangefirst2(ByVal itarget As Integer, ByVal istart As Integer, ByVal xarr() As Single, ByVal yarr() As Single)
        'Exchange the current closest element with the first unused one.
        'This is a little tricky since we must keep the counter-clockwise sense
        'of the contour for graphical reasons.
        Dim ioffset As Integer
        Dim temp As Single, temp2 As Single, temp3 As Single, temp4 As Single

        ' An even itarget is a segment start, so its partner follows it. An odd itarget is a
        ' segment end, so the pair is moved reversed and the matched point leads. Example:
        ' itarget=5, istart=2 puts point 5 in slot 2 and point 4 in slot 3.
        If (itarget Mod 2) = 0 Then
            ioffset = 1
        Else
            ioffset = -1
        End If

        ' This also works when itarget is istart or istart+1, because the final writes rebuild the
        ' pair in the right order. Arrays are reference types, so the swaps reach the caller even
        ' though they are passed ByVal.
        temp = xarr(istart)
        temp2 = xarr(istart + 1)
        temp3 = yarr(istart)
        temp4 = yarr(istart + 1)
        xarr(istart) = xarr(itarget)
        xarr(istart + 1) = xarr(itarget + ioffset)
        yarr(istart) = yarr(itarget)
        yarr(istart + 1) = yarr(itarget + ioffset)
        xarr(itarget) = temp
        xarr(itarget + ioffset) = temp2
        yarr(itarget) = temp3
        yarr(itarget + ioffset) = temp4

    End Sub
    Public Function Closest2D(ByVal xtarget As Single, ByVal ytarget As Single, ByVal istart As Integer, _
    ByVal istop As Integer, ByVal epsilonx As Single, ByVal epsilony As Single, _
    ByVal xarr() As Single, ByVal yarr() As Single) As Integer
        'Find index for point y array xarr which is closest to xtarget,ytarget within distnace
        'epsilon returned from start to istop.
        Dim dbase As Single
        Dim distance As Single
        Dim i As Integer
        Dim epsilone2 As Single
        Dim epsilonz2 As Single
        epsilone2 = (epsilonx) ^ 2.0#
        epsilonz2 = (epsilony) ^ 2.0#
        ' Each distance is scaled by its tolerance, so a value below 1 means inside the ellipse
        ' with semi-axes epsilonx and epsilony. The range includes istop, and ties keep the lower
        ' index.
        dbase = Math.Pow((xtarget - xarr(istart)), 2.0#) / epsilone2 + Math.Pow((ytarget - yarr(istart)), 2.0#) / epsilonz2
        Closest2D = istart

        For i = istart To istop
            distance = Math.Pow((xtarget - xarr(i)), 2.0#) / epsilone2 + Math.Pow((ytarget - yarr(i)), 2.0#) / epsilonz2
            If distance < dbase Then
                Closest2D = i
                dbase = distance

            End If
        Next i
        ' Only a match inside that ellipse is returned; otherwise the result is -1.
        If dbase < 1.0# Then
            Exit Function
        End If
        Closest2D = -1

    End Function
    Public Function contour0(ByVal x0 As Single, ByVal x1 As Single, ByVal y0 As Single, ByVal y1 As Single, ByVal z00 As Single, ByVal z10 As Single, ByVal z01 As Single, ByVal z11 As Single, ByVal level As Single, ByRef xp() As Single, ByRef yp() As Single, ByRef i As Integer) As Boolean


        Dim x As Single, y As Single
        i = 0
        ' Edges are walked counterclockwise: bottom left to right, right bottom to top, top right
        ' to left, then left top to bottom. findlevel accepts a corner only at the start of an
        ' edge, so each corner on the level is counted once.
        If findlevel(x0, x1, z00, z10, level, x) Then
            xp(i) = x
            yp(i) = y0
            i = i + 1
        End If
        If findlevel(y0, y1, z10, z11, level, y) Then
            xp(i) = x1
            yp(i) = y
            i = i + 1

        End If
        If findlevel(x1, x0, z11, z01, level, x) Then
            xp(i) = x
            yp(i) = y1
            i = i + 1

        End If
        If findlevel(y1, y0, z01, z00, level, y) Then
            xp(i) = x0
            yp(i) = y
            i = i + 1

        End If
        ' xp and yp need room for four points, because i can reach 4 before this check.
        If i < 2 Then
            contour0 = False
            Exit Function
        End If

        'i must equal 2,3 or 4
        If i = 2 Then
            contour0 = True
            Exit Function
        End If

        'If one of four corners is equal to the level and two corners line is broken.

        If i = 3 Then

            'could pick give two overlapping contours do to discontinuity.
            'For contourplot check for the equal levels on an edge.

            If z00 = level And z10 = level Then
                ' The bottom edge lies on the level. The cell is kept, with that edge as its
                ' segment, only when neither top corner is on the level.
                If (z11 = level) Or (z01 = level) Then
                    contour0 = False
                    Exit Function
                Else
                    contour0 = True
                    Exit Function
                End If
            End If
            If z10 = level And z11 = level Then
                If (z01 = level) Or (z00 = level) Then
                    contour0 = False
                    Exit Function
                Else
                    contour0 = True
                    Exit Function

                End If
            End If
            If z11 = level And z01 = level Then
                If (z00 = level) Or (z10 = level) Then
                    contour0 = False
                    Exit Function
                Else
                    contour0 = True
                    Exit Function

                End If
            End If
            If z01 = level And z00 = level Then
                If (z10 = level) Or (z11 = level) Then
                    contour0 = False
                    Exit Function
                Else
                    contour0 = True
                    Exit Function

                End If
            End If
            ' Three crossings with no whole edge on the level are dropped.
            contour0 = False
            Exit Function

        End If
        'The two contours crossing one another so no contour allowed.
        If i = 4 Then
            ' A saddle cell with four crossings is dropped rather than split into two segments, so
            ' it adds nothing to the contour.
            contour0 = False
            Exit Function

        End If
        'Make the i an explicit breakpoint when debugging.
        i = i
        contour0 = False
    End Function
    Public Function findlevel(ByVal x0 As Single, ByVal x1 As Single, ByVal z0 As Single, ByVal z1 As Single, ByVal level As Single, ByRef xm As Single) As Boolean
        'Determine if level lies between x0,x1.
        If (((z0 - level) * (z1 - level)) > 0.0#) Then
            findlevel = False
            Exit Function
        End If
        If (z0 = level) Then
            xm = x0
            findlevel = True

        ElseIf (z1 = level) Then
            findlevel = False
        Else
            ' This cannot divide by zero. If z0 = z1 and the level lies between them, both equal
            ' the level, and the first branch already caught that. Example: x0=0, x1=1, z0=2,
            ' z1=4, level=3 gives xm=0.5.
            xm = ((((x1) * (z0 - level)) + ((x0) * (level - z1))) / (z0 - z1))
            findlevel = True
        End If
        Exit Function

    End Function
    Public Function Interp2D(ByVal xarr() As Single, ByVal yarr() As Single, ByVal zarr(,) As Single, ByVal x As Single, ByVal y As Single) As Single
        'Given a 2d array bilinear interpolate to find the answer at point x,y

        Dim deltax As Single, deltay As Single
        Dim ix As Integer, iy As Integer

        Dim x0 As Single, x1 As Single, y0 As Single, y1 As Single
        Dim z1 As Single, z2 As Single
        x0 = xarr(0)
        x1 = xarr(UBound(xarr))
        y0 = yarr(0)
        y1 = yarr(UBound(yarr))


        'Brute force 

        If (((x - x0) * (x - x1) >= 0.0#) Or ((y - y0) * (y - y1) >= 0.0#)) Then
            Interp2D = 0.0#
            Exit Function
        End If
        ' The cell index and the final division by deltax*deltay both assume evenly spaced xarr
        ' and yarr. Example: xarr from 0 to 4 in 5 points gives deltax=1, and x=2.5 falls in cell
        ' 2.
        deltax = (x1 - x0) / UBound(xarr)
        deltay = (y1 - y0) / UBound(yarr)
        ix = Fix((x - x0) / deltax)
        iy = Fix((y - y0) / deltay)
        z1 = (x - xarr(ix)) * zarr(ix + 1, iy) + (xarr(ix + 1) - x) * zarr(ix, iy)
        z2 = (x - xarr(ix)) * zarr(ix + 1, iy + 1) + (xarr(ix + 1) - x) * zarr(ix, iy + 1)
        Interp2D = ((y - yarr(iy)) * z2 + (yarr(iy + 1) - y) * z1) / deltax / deltay

    End Function
    Public Function FindDelta(ByVal arr() As Single) As Single

        ' Mean spacing: end points 0 and 10 over 6 elements give 2.
        FindDelta = (arr(UBound(arr)) - arr(0)) / UBound(arr)
    End Function
    Public Function Closest(ByVal targetv As Single, ByVal arr() As Single) As Integer
        Dim i As Integer
        Dim v As Single
        Dim dbase As Single
        dbase = Math.Abs(targetv - arr(0))
        Closest = 0
        For i = 1 To UBound(arr)
            v = Math.Abs(targetv - arr(i))
            If v < dbase Then
                Closest = i
                dbase = v
            End If

        Next i

    End Function
    Public Function Findmax(ByVal arr() As Single) As Single
        Dim i As Integer
        Findmax = arr(0)
        For i = 0 To UBound(arr)
            If arr(i) > Findmax Then Findmax = arr(i)
        Next i

    End Function
    Public Function Findmaxindex(ByVal arr() As Single, ByRef i0 As Integer) As Single
        Dim i As Integer
        Findmaxindex = arr(0)
        i0 = 0
        For i = 0 To UBound(arr)
            If arr(i) > Findmaxindex Then
                Findmaxindex = arr(i)
                i0 = i
            End If
        Next i

    End Function
    Public Function Findmax2(ByVal arr(,) As Single) As Single
        Dim i As Integer, j As Integer
        Findmax2 = arr(0, 0)
        For i = 0 To UBound(arr)
            For j = 0 To UBound(arr, 2)
                If arr(i, j) > Findmax2 Then Findmax2 = arr(i, j)
            Next j
        Next i

    End Function

    Public Function Findmax2element(ByVal a As Single, ByVal b As Single) As Single
        If a > b Then
            Findmax2element = a
        Else
            Findmax2element = b
        End If
    End Function
    Public Function Findmax2elementI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a > b Then
            Findmax2elementI = a
        Else
            Findmax2elementI = b
        End If
    End Function
    Public Function Findmin2element(ByVal a As Single, ByVal b As Single) As Single
        If a < b Then
            Findmin2element = a
        Else
            Findmin2element = b
        End If
    End Function
    Public Function Findmin2elementI(ByVal a As Integer, ByVal b As Integer) As Integer
        If a < b Then
            Findmin2elementI = a
        Else
            Findmin2elementI = b
        End If
    End Function

    Public Function Findmin(ByVal arr() As Single) As Single
        Dim i As Integer
        Findmin = arr(0)
        For i = 0 To UBound(arr)
            If arr(i) < Findmin Then Findmin = arr(i)
        Next i

    End Function

    Public Function Findminindex(ByVal arr() As Single, ByRef i0 As Integer) As Single
        Dim i As Integer
        Findminindex = arr(0)
        i0 = 0
        For i = 0 To UBound(arr)
            If arr(i) < Findminindex Then
                Findminindex = arr(i)
                i0 = i
            End If
        Next i

    End Function

    Public Function Findmin2(ByVal arr(,) As Single) As Single
        Dim i As Integer, j As Integer
        Findmin2 = arr(0, 0)
        For i = 0 To UBound(arr)
            For j = 0 To UBound(arr, 2)
                If arr(i, j) < Findmin2 Then Findmin2 = arr(i, j)
            Next j
        Next i

    End Function
    Public Function Findmin2index(ByVal arr(,) As Single, ByRef i0 As Integer, _
    ByRef j0 As Integer) As Single
        Dim i As Integer, j As Integer
        Findmin2index = arr(0, 0)
        i0 = 0
        j0 = 0
        For i = 0 To UBound(arr)
            For j = 0 To UBound(arr, 2)
                If arr(i, j) < Findmin2index Then
                    Findmin2index = arr(i, j)
                    i0 = i
                    j0 = j
                End If
            Next j
        Next i

    End Function

    Public Function FindgenN(ByVal points As Integer) As Single()
        Dim delta As Single
        Dim i As Integer
        Dim result() As Single
        ReDim result(points)
        ' Gives points+1 values from 0 to 1 inclusive; points=4 gives 0, 0.25, 0.5, 0.75, 1.
        delta = 1.0# / CDbl(points)
        For i = 0 To points
            result(i) = i * delta
        Next i
        Return result

    End Function

    Public Function Findgen(ByVal points As Integer) As Single()
        Dim i As Integer
        Dim result() As Single
        ReDim result(points)
        For i = 0 To points
            result(i) = CDbl(i)
        Next i
        Return result

    End Function

    ''' <summary>
    ''' This is an in-place radix-2 transform, so N must be a power of two and x and y at least N
    ''' long. The sign of id sets the direction, and id&lt;0 also divides by N. The butterflies run
    ''' first and the bit-reversal reorder comes last.
    ''' </summary>
    Public Sub fftCalc(ByRef x() As Double, ByRef y() As Double, ByVal N As Integer, ByVal id As Double)
        'Calculates the Fast Fourier Transform of x() and y().
        Dim j As Integer, i As Integer
        Dim ih As Integer, itheta As Double, c As Double, s As Double, tempr As Double, _
        tempi As Double, iu As Integer, ka As Integer, k0 As Integer, k1 As Integer

        ' N/2 is floating division assigned to an Integer, which is exact for powers of two.
        ih = N / 2 : itheta = 6.283185307 / N

        'This program performs the actual FFT:
        'Since the principle behind the FFT was to do multiple small DFTs rather thansingle
        'large DFT's this routine uses the level of the FFTto act as a controlloop in beginning
        'the first set of smaller DFT's.  Once that is complete the programuses the next level
        'to begin the loop the next smaller set of DFT's.  This prevents doingunnecessary multiplications
        'and additions that are present when using a single large DFT.Therefore the first loop
        'must be once for each level of FFTto be performed.  The number of levels is calculated
        'outside the FFT and the variabled is the number of resulting levels.  The next loop variable
        'we have to do within each level is the different DFT which are contained within that level.
        'One level/loop should give us muliple smaller DFT's or block of data with multiple data points(we'll
        'call this 'ip'ip = 2*ke.
        'Now that we know both of our loop counters,D, then we can start our small DFT's.

        'set j=Dand start the first loop (this will do the first FFT level that requires)multiplications
        '(all others within that level don't require multiplication)loopp2min1 times (1 to25 times)(an
        'even power of 2).Next calculate the number of data pointsfor the next DFT using the level we
        'are at i=p/2^j+1.Next since the di'sare gettingsmaller, ke goes by ke= ke/2(1,2,4,8,16,so on.
        'Once ke becomes greater than p/2we are entering the next level of FFT main loop.

        While ih >= 1
            ka = 0 'Reorder x and y into order for radix-2 DIF forward transform. Mix cosines and sines

            For iu = 0 To N - 1 Step 2 * ih

                k1 = N / 4
                ' ka steps through the twiddle indices in bit-reversed order; the Do loop below is
                ' a bit-reversed increment.
                c = Math.Cos(itheta * ka) : s = Math.Sin(id * itheta * ka)
                For j = iu To iu + ih - 1

                    'Radix-2 algorithm to create new arrays
                    k0 = j + ih
                    tempr = x(k0) * c - y(k0) * s : tempi = y(k0) * c + x(k0) * s
                    x(k0) = x(j) - tempr : y(k0) = y(j) - tempi
                    x(j) = x(j) + tempr : y(j) = y(j) + tempi

                Next j

                Do While k1 <= ka
                    ka = ka - k1

                    ' k1=1 halves to 0 here, so this exit keeps the loop from running forever.
                    k1 = k1 / 2 : If k1 = 0 Then Exit Do
                Loop
                ka = ka + k1
            Next iu
            ' When ih is 1, the result 0.5 rounds to 0 under banker's rounding on conversion to
            ' Integer, which ends the stages.
            ih = ih / 2
        End While
        If id < 0 Then
            For i = 0 To N - 1
                x(i) = x(i) / N : y(i) = y(i) / N
            Next i
        End If

        'The FFT algorithm converts real and imaginary values into our result.
        'In the loop that reorders the calculated values we converted real,R,and imaginary,M,
        'values into the transformed R and M values.  Once complete, the array contains the
        'transformed results that are represented as a frequency spectrum of the original
        'FFT levels of the values in the array contain frequency information and not the
        'magnitude of specific frequency.

        j = 0
        ' The last index maps to itself, so the loop stops at N-2. Stepping j on from N-1 (all
        ' bits set) would halve k1 to zero and spin in the While.
        For i = 0 To N - 2
            If (i <= j) Then
                tempr = x(i) : x(i) = x(j) : x(j) = tempr : tempi = y(i) : y(i) = y(j) : y(j) = tempi
            End If : k1 = N / 2 : While k1 < j + 1 : j = j - k1 : k1 = k1 / 2 : End While : j = j + k1
        Next i

    End Sub
    Public Sub fftHanning(ByVal x() As Double, ByVal y() As Double, ByVal N As Integer)
        Dim i As Integer, itheta As Double
        itheta = 6.283185307 / N
        ' The caller's arrays are changed in place, since ByVal copies only the reference. The
        ' weights are 0.5·(1-cos).
        For i = 0 To N - 1
            x(i) = 0.5 * x(i) * (1.0# - Math.Cos(itheta * (i - 1)))
            y(i) = 0.5 * y(i) * (1.0# - Math.Cos(itheta * (i - 1)))
        Next i


    End Sub
    Public Sub fftHamming(ByVal x() As Double, ByVal y() As Double, ByVal N As Integer)
        Dim i As Integer, itheta As Double
        itheta = 6.283185307 / N
        For i = 0 To N - 1
            ' The weights are 0.54-0.46·cos, which never fall below 0.08.
            x(i) = x(i) * (0.54 - (0.46 * Math.Cos(itheta * (i - 1))))
            y(i) = y(i) * (0.54 - (0.46 * Math.Cos(itheta * (i - 1))))
        Next i


    End Sub

    ''' <summary>
    ''' Solves a·x=b by elimination without pivoting, then back substitution. b is overwritten with
    ''' the solution, and the caller's a is left upper triangular. Every pivot a(j,j) must stay
    ''' nonzero.
    ''' </summary>
    Public Sub GaussJordan(ByVal a(,) As Single, ByRef b() As Single)
        Dim i As Integer, j As Integer
        Dim Ndim As Integer
        Dim k As Integer
        Dim sum As Double, R1 As Double
        Ndim = UBound(b)


        'Triangularize the matrix.
        For j = 0 To Ndim - 1
            For i = j + 1 To Ndim
                R1 = a(i, j) / a(j, j)
                R1 = R1
                For k = j To Ndim
                    a(i, k) = a(i, k) - (a(j, k) * R1)
                Next k
                b(i) = b(i) - b(j) * R1


            Next i

        Next j
        'Arrive here with b(i) inthe form c(i)-Sum which is used to determine the
        'x vector.
        b(Ndim) = b(Ndim) / a(Ndim, Ndim)


        For j = Ndim - 1 To 0 Step -1
            sum = 0.0#
            For k = j + 1 To Ndim
                sum = sum + a(j, k) * b(k)


            Next k
            b(j) = (b(j) - sum) / a(j, j)


        Next j

    End Sub
    Public Sub Copy2D(ByVal psiarr0(,) As Single, ByRef psiarr1(,) As Single)
        Dim i As Integer, j As Integer

        For i = 0 To UBound(psiarr0)
            For j = 0 To UBound(psiarr0, 2)
                psiarr1(i, j) = psiarr0(i, j)

            Next j


        Next i

    End Sub
    Public Sub GaussJordanP(ByRef aa(,) As Single, ByRef b() As Single)
        Dim a(,) As Single
        Dim sum As Double
        Dim i As Integer, j As Integer, isave As Integer
        Dim ichanges(UBound(aa)) As Integer
        Dim k As Integer, m As Integer
        Dim sum2 As Double
        Dim dbase As Single
        Dim Ndim As Integer
        Dim save As Double
        'In this version we first diagonalize the matrix after finding that 
        'rows to exchange.
        Ndim = UBound(b)
        ReDim a(UBound(aa), UBound(aa, 2))
        ' Elimination works on a copy, so aa keeps its values. b is overwritten with the solution.
        Copy2D(aa, a)
        For j = 0 To Ndim
            ichanges(j) = j
        Next j
        For i = 0 To Ndim - 1

            'Find the pivot row.
            dbase = Math.Abs(a(i, i))
            k = i
            For j = i To Ndim

                If Math.Abs(a(j, i)) > dbase Then
                    dbase = Math.Abs(a(j, i))

                    k = j

                End If
            Next j

            'Arrive here with k = largest row in column i.
            For m = i To Ndim
                save = a(i, m)
                a(i, m) = a(k, m)
                a(k, m) = save


            Next m
            save = b(i)
            b(i) = b(k)
            b(k) = save
            isave = ichanges(i)
            ichanges(i) = ichanges(k)
            ichanges(k) = isave
            For j = i + 1 To Ndim
                sum2 = a(j, i) / a(i, i)
                sum2 = sum2
                For k = i To Ndim
                    a(j, k) = a(j, k) - (a(i, k) * sum2)
                Next k
                b(j) = b(j) - b(i) * sum2


            Next j

        Next i
        b(Ndim) = b(Ndim) / a(Ndim, Ndim)
        For i = Ndim - 1 To 0 Step -1
            sum = 0.0#
            For k = i + 1 To Ndim
                sum = sum + a(i, k) * b(k)


            Next k
            b(i) = (b(i) - sum) / a(i, i)


        Next i

    End Sub
    Public Sub InvMatrix(ByRef a(,) As Single, ByRef b(,) As Single)
        'Given an nxn matrix a and array 0-n use the Gauss-Jordan algorithm to devise
        ' b() so x(i)=b(i)c(i) the c(i) are the 0-n elements of array c.
        Dim i As Integer, j As Integer, k As Integer
        Dim R1 As Double
        Dim Ndim As Integer
        Ndim = UBound(a)
        For i = 0 To Ndim
            For j = 0 To Ndim
                b(i, j) = 0.0#

            Next j


            b(i, i) = 1.0#
        Next i
        ' Gauss-Jordan without pivoting: a is reduced to the identity in place and b becomes its
        ' inverse. Loops on a start at column i because earlier columns are already reduced. Every
        ' a(i,i) reached must be nonzero.
        For i = 0 To Ndim
            R1 = a(i, i)
            For j = i To Ndim
                a(i, j) = a(i, j) / R1


            Next j
            For j = 0 To Ndim
                b(i, j) = b(i, j) / R1

            Next
            For j = 0 To Ndim
                If j <> i Then
                    R1 = a(j, i)
                    For k = i To Ndim
                        a(j, k) = a(j, k) - a(i, k) * R1
                    Next k

                    For k = 0 To Ndim
                        b(j, k) = b(j, k) - b(i, k) * R1
                    Next k
                End If

            Next j

        Next i

    End Sub
    Public Sub InvMatrixP(ByRef a(,) As Single, ByRef b(,) As Single)
        'Based on GaussJordand3 in the PHASER program simultaneouply diagonalize
        ' to form a(i,i)=1 then eliminate.

        Dim i As Integer, j As Integer, k As Integer, isave As Integer
        Dim ichanges(UBound(a)) As Integer
        Dim dbase As Single
        Dim Ndim As Integer
        Dim save As Double
        Dim denom As Double


        'In this version we first diagonalize the matrix after finding that 
        'rows to exchange.
        Ndim = UBound(a)
        For i = 0 To Ndim
            ichanges(i) = i
        Next i
        For i = 0 To Ndim
            For j = 0 To Ndim
                b(i, j) = 0.0#

            Next j


            b(i, i) = 1.0#
        Next i


        For i = 0 To Ndim

            'Find the pivot row.
            dbase = Math.Abs(a(i, i))
            k = i
            For j = i To Ndim

                If Math.Abs(a(j, i)) > dbase Then
                    dbase = Math.Abs(a(j, i))

                    k = j

                End If
            Next j

            'Arrive here with k = largest row in column i.

            For j = i To Ndim
                save = a(i, j)
                a(i, j) = a(k, j)
                a(k, j) = save


            Next j
            For j = 0 To Ndim
                save = b(i, j)
                b(i, j) = b(k, j)
                b(k, j) = save


            Next j
            isave = ichanges(i)
            ichanges(i) = ichanges(k)
            ichanges(k) = isave
            denom = a(i, i)
            For j = i To Ndim
                a(i, j) = a(i, j) / denom
            Next j

            For j = 0 To Ndim
                b(i, j) = b(i, j) / denom
            Next j

            For j = 0 To Ndim
                If j <> i Then

                    denom = a(j, i)

                    For k = i To Ndim
                        a(j, k) = a(j, k) - (a(i, k) * denom)
                    Next k
                    For k = 0 To Ndim
                        b(j, k) = b(j, k) - (b(i, k) * denom)
                    Next k
                End If
            Next j

        Next i

    End Sub


    Public Function EllipK(ByVal k As Single) As Single
        'Calculate the elliptic intergral K.
        'K. Well known but we use the double precision routine.
        Dim p As Single
        'Calculate the comlpementary elliptic intergral.
        p = 1.0# - (k ^ 2)
        ' A polynomial-plus-log approximation in p. k=0 gives p=1 and 1.5707963 (pi/2). k=1 makes
        ' p zero and the log infinite.
        EllipK = 1.3862944 + p * (0.1119723 + p * 0.0725296) _
        + (0.5 + p * (0.1213478 + p * 0.0288729)) * Math.Log(1.0! / p)

    End Function
    Public Function EllipE(ByVal k As Single) As Single
        Dim p As Single
        'Return the value of the elliptic intergral E.
        'E(k)

        p = 1.0# - (k ^ 2)

        ' At k=0 the terms also sum to 1.5707963 (pi/2).
        EllipE = 1.0 + p * (0.4630151 + p * 0.1077812) _
        + p * (0.2452727 + p * 0.0412496) * Math.Log(1.0! / p)
    End Function

    Public Function ccflux(ByVal r_c As Single, ByVal z_c As Single, ByVal r_m As Single, ByVal z_m As Single) As Single
        'Return the flux in tesla at r_m,_zm coils at ro_c,z_c
        Dim k As Single
        Dim capk As Single, ce As Single
        Dim p As Single
        Dim plog As Single
        'Since the  mu0/4pi is already in the capacitors.
        k = Math.Sqrt((4.0! * r_c * r_m) / (((r_m + r_c) ^ 2) + ((z_c - z_m) ^ 2)))


        ' Only an exact k=1 is moved off, since it would make p zero and the log infinite.
        If k = 1.0# Then
            k = 0.99999
        End If

        'mu0/pi with mu0 = 1.2566*10^-6.
        ccflux = 1.2566E-06 / conPi / k * Math.Sqrt(r_m * r_c)

        p = 1.0# - (k ^ 2)

        plog = Math.Log(1.0! / p)
        ' These are the same approximations as EllipK and EllipE, written inline so the log is
        ' taken once.
        capk = 1.3862944 + p * (0.1119723 + p * 0.0725296) _
        + (0.5 + p * (0.1213478 + p * 0.0288729)) * plog
        ce = 1.0 + p * (0.4630151 + p * 0.1077812) _
        + p * (0.2452727 + p * 0.0412496) * plog

        ccflux = ccflux * ((1.0# - (k ^ 2 / 2.0#)) * capk - ce)


    End Function

    Public Function total2d(ByVal array(,) As Single) As Single
        Dim i As Integer, j As Integer
        For i = 0 To UBound(array)
            For j = 0 To UBound(array, 2)
                total2d += array(i, j)
            Next j
        Next i
    End Function

    ''' <summary>
    ''' The argument order is (x, y), the reverse of Math.Atan2, and the result lies in (-pi, pi].
    ''' Example: x=-1, y=1 gives atan(-1) = -pi/4, plus pi = 3pi/4. x=0, y=0 gives pi/2.
    ''' </summary>
    Public Function Atan2(ByVal x As Single, ByVal y As Single) As Single
        Dim tatan As Single
        If x > 0.0# Then
            Atan2 = Math.Atan(y / x)
            Exit Function
        Else
            If x = 0.0# Then
                If y >= 0.0# Then
                    Atan2 = Math.PI / 2.0#
                Else
                    Atan2 = -Math.PI / 2.0#
                End If
                Exit Function
            End If
        End If
        tatan = Math.Atan(y / x)
        If y >= 0.0# Then
            Atan2 = tatan + conPi
        Else
            Atan2 = tatan - conPi
        End If

    End Function
    Public Sub shiftarr(ByRef arr() As Single, ByVal ishift As Integer)
        'shift a digital array given a value ishift and replace old values with new value.
        Dim i As Integer, j As Integer, n As Integer

        Dim arr2(UBound(arr)) As Single
        n = UBound(arr) + 1
        For i = 0 To UBound(arr)
            ' Left circular shift: n=5 and ishift=2 put old element 2 in slot 0. Adding n keeps j
            ' nonnegative only for ishift >= -n.
            j = (i + ishift + n) Mod n
            arr2(i) = arr(j)
        Next i
        For i = 0 To UBound(arr)
            arr(i) = arr2(i)
        Next i

    End Sub

    Public Sub copyv(ByVal v1() As Single, ByRef v2() As Single)
        'copy vectors size of v2 assumed detected already.
        Dim i As Integer
        ' v2 must already be at least as long as v1.
        For i = 0 To UBound(v1)
            v2(i) = v1(i)

        Next i


    End Sub
    Public Sub sumvector(ByVal v1() As Single, ByVal v2() As Single, ByRef vout() As Single)
        Dim i As Integer
        For i = 0 To UBound(v1)
            vout(i) = v1(i) + v2(i)

        Next i


    End Sub
    Public Sub diffvector(ByVal v1() As Single, ByVal v2() As Single, ByRef vout() As Single)
        Dim i As Integer
        For i = 0 To UBound(v1)
            vout(i) = v1(i) - v2(i)

        Next i


    End Sub
    ''' <summary>
    ''' c = a·b is written into the caller's c. UBound(a,2) must equal UBound(b,1).
    ''' </summary>
    Public Sub Productm(ByVal a(,) As Single, ByVal b(,) As Single, ByVal c(,) As Single)

        Dim i As Integer, j As Integer, k As Integer
        Dim sum As Double
        For i = 0 To UBound(a)
            For j = 0 To UBound(b, 2)
                sum = 0.0#
                For k = 0 To UBound(a, 2)
                    sum = sum + (a(i, k) * b(k, j))
                Next k
                c(i, j) = sum
            Next j
        Next i
    End Sub
    Public Sub summsm(ByVal a(,) As Single, ByVal coeff As Single, ByVal b(,) As Single, _
    ByVal c(,) As Single)
        'c(i,j)=a(i,j)+coeff*b(i,j)
        Dim i As Integer, j As Integer
        For i = 0 To UBound(a)
            For j = 0 To UBound(a, 2)
                c(i, j) = a(i, j) + coeff * b(i, j)
            Next j
        Next i
    End Sub
    Public Sub averagematrix(ByVal a(,) As Single, ByVal b(,) As Single, ByVal c(,) As Single)
        Dim i As Integer, j As Integer
        For i = 0 To UBound(a)
            For j = 0 To UBound(a, 2)
                c(i, j) = 0.5 * a(i, j) + 0.5 * b(i, j)
            Next j
        Next i
    End Sub
    Public Sub CalDiag(ByVal a(,) As Single, ByRef D(,) As Single)
        'Fill out the n x n D matrix with diagonal elements (1+sum(a_ji a_ji)).
        'And 0 for off diagonal matrix.
        Dim i As Integer, j As Integer
        Dim sum As Double

        For i = 0 To UBound(a, 2)
            For j = 0 To UBound(a, 2)
                D(i, j) = 0.0#
            Next j
        Next i
        For i = 0 To UBound(a, 2)
            sum = 0.0#
            For j = 0 To UBound(a, 1)
                sum = sum + a(j, i) * a(j, i)
            Next j
            D(i, i) = 1.0# + sum
        Next i
    End Sub
    Public Function CalTrace(ByVal a(,) As Single) As Single
        Dim i As Integer
        Dim sum As Double
        For i = 0 To UBound(a)
            sum = sum + a(i, i)

        Next i
        CalTrace = sum
    End Function
    Public Function CalFrobenius(ByVal a(,) As Single) As Single
        Dim i As Integer, j As Integer
        Dim sum As Double
        For i = 0 To UBound(a)
            For j = 0 To UBound(a, 2)
                sum = sum + a(i, j) ^ 2
            Next j
        Next i
        ' Returns the sum of squares; no square root is taken.
        CalFrobenius = sum
    End Function

    Public Function calchisq(ByVal y() As Single, ByVal dy() As Single, _
    ByVal yfit() As Single) As Single
        Dim i As Integer
        For i = 0 To UBound(y)
            ' Every dy(i) must be nonzero, and yfit and dy must be at least as long as y.
            calchisq += ((y(i) - yfit(i)) / dy(i)) ^ 2

        Next i
    End Function
    Public Sub ExtendA(ByVal A(,) As Single, ByVal lambda As Single, _
    ByVal Aext(,) As Single)
        Dim i As Integer, j As Integer
        Dim D(,) As Single
        For i = 0 To UBound(A)
            For j = 0 To UBound(A, 2)
                Aext(i, j) = A(i, j)
            Next j

        Next i

        ReDim D(UBound(A, 2), UBound(A, 2))
        Call CalDiag(A, D)

        ' The rows below the copied A get sqrt(lambda*D(j,j)) on the diagonal. Solving Aext·dx =
        ' [dy; 0] by least squares then gives (AᵀA + lambda·D)·dx = Aᵀ·dy. The other entries of
        ' those rows are never written, so they must stay zero from allocation.
        For i = (UBound(A, 1) + 1) To UBound(Aext)
            j = i - (UBound(A, 1) + 1)
            Aext(i, j) = Math.Sqrt(lambda * D(j, j))
        Next i


    End Sub

    Public Sub Extendb(ByVal b() As Single, ByVal bext() As Single)
        Dim i As Integer
        For i = 0 To UBound(b)
            bext(i) = b(i)

        Next i
        For i = (UBound(b) + 1) To UBound(bext)
            bext(i) = 0.0#
        Next i
    End Sub

    Public Sub calmatrixb(ByVal a(,) As Single, ByVal y() As Single, ByRef smallb() As Single)

        Dim sum As Double
        Dim j As Integer, i As Integer
        For j = 0 To UBound(a, 2)
            sum = 0.0#
            For i = 0 To UBound(a, 1)
                ' smallb = aᵀy.
                sum = sum + a(i, j) * y(i)
            Next i
            smallb(j) = sum
        Next j

    End Sub
    Public Sub calmatrixaa(ByVal a(,) As Single, ByRef largeb(,) As Single)
        Dim j As Integer, k As Integer, i As Integer
        Dim sum As Double
        For j = 0 To UBound(a, 2)

            For k = 0 To UBound(a, 2)
                sum = 0.0#
                For i = 0 To UBound(a, 1)
                    ' largeb = aᵀa. Built from Aext, it carries lambda·D on the diagonal.
                    sum = sum + a(i, j) * a(i, k)


                Next i
                largeb(j, k) = sum
            Next k

        Next j
    End Sub

    Public Function caldeltaS(ByVal a(,) As Single, ByVal dx() As Single, _
    ByVal lambda As Single) As Single
        Dim i As Integer, j As Integer
        Dim sum As Double
        Dim sum1 As Double, sum2 As Double
        sum2 = 0.0#
        For i = 0 To UBound(a, 1)
            sum = 0.0#
            For j = 0 To UBound(a, 2)
                sum = sum + a(i, j) * dx(j)
            Next j


            sum2 = sum2 + sum * dx(i)

        Next i
        sum1 = 0.0#
        For i = 0 To UBound(a, 2)
            sum1 = sum1 + (dx(i) * dx(i))

        Next i
        ' This is the predicted chi-square change for step dx: -dxᵀ·a·dx - lambda·|dx|². a must be
        ' square.
        caldeltaS = -sum2 - (lambda * sum1)

    End Function
    Public Sub CorrectWm(ByRef a(,) As Single, ByRef sigmay() As Single)
        Dim i As Integer, j As Integer
        For i = 0 To UBound(a)
            For j = 0 To UBound(a, 2)
                ' Dividing each row by |sigma| weights the Jacobian; every sigma must be nonzero.
                a(i, j) = a(i, j) / Math.Abs(sigmay(i))
            Next j

        Next i
    End Sub

    Public Sub CorrectWv(ByRef b() As Single, ByRef sigmay() As Single)
        Dim i As Integer
        For i = 0 To UBound(b)
            b(i) = b(i) / Math.Abs(sigmay(i))


        Next i
    End Sub

    Public Sub TestMatrix()
        Const nmatrixdim = 3

        Dim i As Integer, j As Integer, k As Integer, m As Integer
        Dim y(10) As Single
        Dim x(10) As Single
        Dim Y1(,) As Single, y2(,) As Single, y3(,) As Single, a(,) As Single
        Dim sum As Single

        ' nmatrixdim=3 gives 4x4 matrices.
        ReDim Y1(nmatrixdim, nmatrixdim)
        ReDim y2(nmatrixdim, nmatrixdim)
        ReDim y3(nmatrixdim, nmatrixdim)

        ReDim a(nmatrixdim, nmatrixdim)


        sum = 0.0#
        For m = 0 To 100

            For j = 0 To nmatrixdim
                For i = 0 To nmatrixdim
                    Y1(j, i) = Rnd() - 0.5#
                    a(j, i) = 0.0#
                Next i

            Next j
            ' InvMatrixP reduces Y1 to the identity, so the check multiplies the saved copy by the
            ' inverse.
            Call Copy2D(Y1, y2)
            Call InvMatrixP(Y1, y3)
            For j = 0 To nmatrixdim
                For i = 0 To nmatrixdim
                    For k = 0 To nmatrixdim
                        a(j, i) = a(j, i) + (y2(j, k) * y3(k, i))


                    Next k
                    If j <> i Then
                        sum = sum + Math.Abs(a(j, i))
                    Else
                        sum = sum + Math.Abs(a(j, i) - 1.0!)
                    End If
                Next i
            Next j

        Next m

        sum = sum * 100000
        'Result expected is sum < 1.0 with many trials.

    End Sub

    Public Sub Caltesty(ByVal q() As Single, ByVal x() As Single, ByRef ynew() As Single)
        ' y=exp(-x0*x)-exp(-x1*x)
        Dim j As Integer
        For j = 0 To UBound(q)
            ynew(j) = Math.Exp(-x(0) * q(j)) - Math.Exp(-x(1) * q(j))


        Next j

    End Sub
    Public Sub testjacobi(ByVal q() As Single, ByVal x() As Single, _
    ByVal deltax() As Single, ByRef a(,) As Single)
        ' Compute partial derivatives a(j,i).
        Dim i As Integer, j As Integer
        Dim y1() As Single
        Dim y2() As Single
        Dim x2() As Single
        ReDim y1(UBound(q))
        ReDim y2(UBound(q))
        ReDim x2(UBound(x))

        Call copyv(x, x2)
        Call Caltesty(q, x, y1)
        For i = 0 To UBound(a, 2)
            x2(i) = x(i) + deltax(i)
            Call Caltesty(q, x2, y2)
            For j = 0 To UBound(q)
                a(j, i) = (y2(j) - y1(j)) / deltax(i)
            Next j

            ' The parameter is restored so each column perturbs only one parameter. Every deltax
            ' must be nonzero.
            x2(i) = x(i)

        Next i
    End Sub

    ''' <summary>
    ''' Damped least-squares fit of the Caltesty model. x holds the starting guess and receives the
    ''' result, and yfit receives the fitted curve; both are the caller's arrays, changed in place.
    ''' Each step solves the extended system built by ExtendA, so lambda is the damping weight on D.
    ''' </summary>
    Public Sub MarquartMod(ByVal q() As Single, ByVal x() As Single, ByVal deltax() As Single, ByVal y() As Single, _
    ByVal sigmay() As Single, ByVal yfit() As Single)
        Dim num_terms As Integer, iter As Integer
        Dim A(,) As Single, b(,) As Single, C(,) As Single, D(,) As Single
        Dim e(,) As Single
        Dim Aext(,) As Single
        Dim chisqold As Single, lambda As Single, chisq As Single
        Dim ma(,) As Single
        Dim rho As Single

        Dim i As Integer
        Dim last As Boolean
        Dim converged As Boolean
        Dim max_iter As Integer
        Dim delta_y() As Single
        Dim num_points As Integer
        Dim oldy() As Single
        Dim yt() As Single, smallb() As Single
        Dim smallxt() As Single, xnew() As Single, DS As Single
        Dim TA As Single
        Dim d0inv As Single, lambdam As Single, lambdac As Single
        Dim tolx As Single, tolf As Single
        Dim badlam As Boolean
        Dim l_lambda As Single, chisqk As Single

        num_points = UBound(q) + 1
        num_terms = UBound(x) + 1
        max_iter = 30
        ReDim delta_y(num_points - 1)
        ReDim oldy(num_points - 1)
        ReDim yt(num_points + num_terms - 1)
        ReDim smallxt(num_terms - 1)
        ReDim smallb(num_terms - 1)
        ReDim xnew(num_terms - 1)
        ReDim A(num_points - 1, num_terms - 1)
        ReDim ma(num_terms - 1, num_terms - 1)
        ReDim b(num_terms - 1, num_terms - 1)
        ReDim e(num_terms - 1, num_terms - 1)
        ReDim C(num_terms - 1, num_terms - 1)
        ReDim D(num_terms - 1, num_terms - 1)
        ReDim Aext(num_points + num_terms - 1, num_terms - 1)


        lambdam = 50.0#
        tolx = 0.000001
        tolf = 0.001
        Call copyv(x, xnew)

        ' Evaluate chisq in fitting function.

        Call Caltesty(q, xnew, yfit)

        chisq = calchisq(y, sigmay, yfit)

        ' Find the difference between array y and yfit (</delta y>).

        Call diffvector(y, yfit, delta_y)

        last = True

        If last = True Then

            ' lambda starts at zero, which gives a plain Gauss-Newton step; it only grows after a
            ' poor step.
            lambda = 0.0#
        Else

            lambda = 0.01


        End If
        For iter = 0 To max_iter

            ' If badlam is true then jump into iterating the sequence.

            If badlam = False Then
                ' xnew keeps the point the step is taken from. After a rejected step it is left
                ' alone, so the retry starts from the same place.
                Call copyv(x, xnew)

                'Save delta-y.

                Call copyv(delta_y, oldy)
                chisqold = chisq

                ' Calculate the A--jacobian approximating the derivarives.

                Call testjacobi(q, x, deltax, A)

                'Correct matrix A and delta-y.

                Call CorrectWm(A, sigmay)
                Call CorrectWv(delta_y, sigmay)
            End If

            ' Calculate extended A.

            Call ExtendA(A, lambda, Aext)

            ' Calculate extended b.

            Call Extendb(delta_y, yt)


            ' Calculate B  A is not yet required so use temp storage.

            Call calmatrixaa(Aext, b)

            ' Calculate b.

            Call calmatrixb(Aext, yt, smallb)

            ' Invert matrix.

            Call GaussJordanP(b, smallb)

            Call copyv(smallb, smallxt)

            ' Calculate x=xnew+smallxt.

            Call sumvector(xnew, smallxt, x)

            ' Call the funciton look at p. 527

            Call Caltesty(q, x, yfit)

            ' Calculate statistic be sure to keep weight conventions as in F90
            ' code page 522 for four expressions for chisq.

            chisq = calchisq(y, sigmay, yfit)

            ' Correct delta-y by the weights.

            Call diffvector(y, yfit, delta_y)

            ' For deltaS to make sense we must have a positive definite Aused only if lambda is zero.

            DS = caldeltaS(b, smallxt, lambda)


            ' rho is the actual chi-square change divided by the change DS that caldeltaS
            ' predicts.
            rho = (chisq - chisqold) / DS

            If last = True Then
                If rho < 0.25 Then

                    ' rho=0.1 gives TA=1.9, so the factor is 2 and lambda doubles. rho=-1 gives 3;
                    ' lambda is then reset to lambdac and multiplied by 1.5. A zero lambda stays
                    ' zero when 0<=rho<0.25. DS is reused here as scratch.
                    TA = 2.0! - rho
                    DS = Findmin2element(10.0#, TA)

                    d0inv = Findmax2element(2.0#, DS)
                    If rho < 0.0# Then

                        Call Copy2D(b, C)
                        Call InvMatrix(C, D)
                        Call CalDiag(A, ma)
                        Call Productm(D, ma, e)
                        DS = CalTrace(e)

                        ' lambdac = 1/trace(inv(B)·diag(A)). It serves as the restart damping and
                        ' as the floor below which lambda drops to zero.
                        lambdac = 1.0! / DS

                        lambda = lambdac
                        d0inv = d0inv / 2.0#
                    End If

                    lambda = lambda * d0inv
                    ' When lambda exceeds lambdam the fit ends, with x at the last trial step and
                    ' yfit computed from it.
                    If lambda > lambdam Then Exit Sub
                ElseIf rho < 0.75 Then

                    lambda = lambda

                Else

                    lambda = 0.5 * lambda
                    If (lambda < lambdac) Then lambda = 0.0#

                End If
                ' When chi-square rose, the next pass keeps A and xnew and retries with the new
                ' lambda.
                If chisq > chisqold Then

                    badlam = True

                    ' oldy was saved before weighting, so the restored residuals are divided by
                    ' sigma again.
                    Call copyv(oldy, delta_y)

                    Call CorrectWv(delta_y, sigmay)
                Else
                    badlam = False

                End If

            Else

                ' Not last.

                If chisq > chisqold Then

                    badlam = True

                    Call copyv(oldy, delta_y)

                    Call CorrectWv(delta_y, sigmay)
                    lambda = 10.0! * lambda

                Else

                    badlam = False

                    lambda = 0.1 * lambda


                End If

            End If

            l_lambda = Math.Abs(chisq - chisqold)

            ' Example: chisq=100 gives a threshold of 1.01e-4.
            chisqk = (1.0! + chisq) * tolx

            If l_lambda < chisqk Then

                Call Copy2D(b, C)
                Call InvMatrix(C, D)

                ' Are the last statistic and old terms within displacement limits?

                converged = Math.Abs(smallxt(0)) < Findmax2element((tolf * Math.Sqrt(D(0, 0))), (tolx * x(0)))
                For i = 1 To UBound(x)

                    converged = converged And (Math.Abs(smallxt(i)) < Findmax2element((tolf * Math.Sqrt(D(i, i))), (tolx * x(i))))
                Next i
                If converged = True Then

                    Call Caltesty(q, x, yfit)

                    Exit Sub

                End If
            End If

        Next iter
        ' After max_iter+1 passes without convergence, yfit is refreshed from the final x.
        Call Caltesty(q, x, yfit)

    End Sub

    Public Sub SortArr(ByVal x() As Single)
        Dim i As Integer, j As Integer
        Dim temp As Single
        ' An exchange sort, O(n²). The caller's array changes despite ByVal.
        For i = 0 To UBound(x) - 1
            For j = i + 1 To UBound(x)
                If x(j) < x(i) Then
                    'Interchange
                    temp = x(i)
                    x(i) = x(j)
                    x(j) = temp
                End If


            Next j
        Next i

    End Sub
    Public Sub SortArrIndex(ByVal x() As Single, ByRef Iorder() As Integer)
        Dim i As Integer, j As Integer
        Dim temp As Integer
        ' x is left untouched. Iorder receives indices such that x(Iorder(k)) ascends, and it must
        ' be as long as x.
        For i = 0 To UBound(x)
            Iorder(i) = i


        Next i
        For i = 0 To UBound(x) - 1
            For j = i + 1 To UBound(x)
                If x(Iorder(j)) < x(Iorder(i)) Then
                    'Interchange
                    temp = Iorder(i)
                    Iorder(i) = Iorder(j)
                    Iorder(j) = temp
                End If


            Next j
        Next i
    End Sub
    Public Sub SortArrs(ByRef x() As Single, ByRef y1() As Single)

        Dim Iorder(UBound(x)) As Integer
        Dim temparr(UBound(x)) As Single
        Dim i As Integer
        Call SortArrIndex(x, Iorder)

        ' Only y1 is reordered; x keeps its original order.
        For i = 0 To UBound(x)
            temparr(i) = y1(Iorder(i))


        Next i
        For i = 0 To UBound(x)
            y1(i) = temparr(i)
        Next i


    End Sub
    Public Sub CalStat(ByRef x() As Single, ByRef average As Single, ByRef sigma As Single)
        Dim i As Integer
        average = 0.0#
        For i = 0 To UBound(x)
            average = average + x(i)

        Next i
        average = average / (UBound(x) + 1)

        sigma = 0.0#
        For i = 0 To UBound(x)
            sigma = sigma + ((x(i) - average) ^ 2)

        Next i
        ' Divides by n, not n-1: 1, 2, 3 give an average of 2 and sigma sqrt(2/3) = 0.816.
        sigma = Math.Sqrt(sigma / (UBound(x) + 1))
    End Sub
    Public Function RndN() As Single
        Dim i As Integer
        Dim sum As Single
        sum = 0.0#
        For i = 0 To 5
            sum = sum + Rnd()

        Next i
        ' Six uniforms sum to mean 3 with variance 0.5. Subtracting 3 and scaling by sqrt(2) gives
        ' unit variance, with results bounded by ±4.24.
        RndN = Math.Sqrt(2) * (sum - 3.0!)

    End Function


End Module
