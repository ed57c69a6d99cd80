''' <summary>
''' The numerical routines of BasicModule, each on input whose answer is known independently.
''' </summary>
Public Class BasicModuleTests
    ''' <summary>
    ''' Passes when actual lies within plus or minus tolerance of expected, 1e-4 unless given.
    ''' </summary>
    Private Shared Sub Near(ByVal expected As Double, ByVal actual As Double, Optional ByVal tolerance As Double = 0.0001)
        Assert.InRange(actual, expected - tolerance, expected + tolerance)
    End Sub

    <Fact>
    Public Sub InterpolationOnALineAndAPlane()
        Dim x2() As Single = {0, 1, 2, 4, 10}
        Dim y2 = x2.Select(Function(v) 2 * v + 1).ToArray()
        Dim y() As Single = Nothing
        ' Sixteen points from -1 in 0.75 steps reach 10.25; points 2 to 14 (0.5 to 9.5) lie inside
        ' 0 to 10, while point 0 at -1 and point 15 at 10.25 lie outside and must come out zero.
        interp(-1, 0.75, 16, x2, y2, y)
        Assert.Equal(16, y.Length)
        Assert.Equal(0.0F, y(0))
        For i = 2 To 14
            Near(2 * (-1 + 0.75 * i) + 1, y(i))
        Next
        Assert.Equal(0.0F, y(15))

        Dim gx() As Single = {0, 0.5, 1, 1.5, 2}
        Dim gy() As Single = {-1, 0, 1}
        Dim plane(4, 2) As Single
        For i = 0 To 4
            For j = 0 To 2
                plane(i, j) = 3 * gx(i) - 2 * gy(j) + 1
            Next
        Next
        ' On the plane 3x - 2y + 1 bilinear interpolation is exact, giving 3.1 at (1.3, 0.4).
        Near(3 * 1.3 - 2 * 0.4 + 1, Interp2D(gx, gy, plane, 1.3, 0.4))
        ' x = 2 is the last grid value, yet the answer there is expected to be zero.
        Assert.Equal(0.0F, Interp2D(gx, gy, plane, 2, 0))

        Dim xm As Single
        ' Between 2 and 4 the level 3 lies halfway, so xm is 0.5; level 5 lies outside 2 to 4 and
        ' is not found.
        Assert.True(findlevel(0, 1, 2, 4, 3, xm))
        Near(0.5, xm)
        Assert.False(findlevel(0, 1, 2, 4, 5, xm))
    End Sub

    <Fact>
    Public Sub ContourOfACircleClosesInsideTheGridOnly()
        ' Twenty-one points from -1 to 1 in 0.1 steps on both axes, with psi = r² + z², so each
        ' level is a circle about the origin.
        Dim r = Enumerable.Range(0, 21).Select(Function(i) CSng(-1 + 0.1 * i)).ToArray()
        Dim z = r.ToArray()
        Dim psi(20, 20) As Single
        For i = 0 To 20
            For j = 0 To 20
                psi(i, j) = r(i) ^ 2 + z(j) ^ 2
            Next
        Next
        Dim rc(400) As Single, zc(400) As Single
        Dim istop As Integer
        ' The level through (0.5, 0) is the circle of radius 0.5; rc and zc receive its points and
        ' istop the last index filled.
        TraceContour(r, z, psi, 0.5, 0, rc, zc, istop)
        Assert.True(istop > 8)
        For i = 0 To istop
            ' The 0.02 allowance covers straight-line interpolation across grid cells 0.1 wide.
            Near(0.5, Math.Sqrt(rc(i) ^ 2 + zc(i) ^ 2), 0.02)
        Next
        Assert.True(CheckClosed(r, z, psi, 0.5, 0, -0.6, 0.6))
        ' The circle reaches z = 0.5, beyond the bound 0.4, so it is not counted as closed.
        Assert.False(CheckClosed(r, z, psi, 0.5, 0, -0.6, 0.4))
        ' The level through (0.95, 0.95) is a circle of radius 1.34, which leaves the grid.
        Assert.False(CheckClosed(r, z, psi, 0.95, 0.95, -2, 2))
    End Sub

    <Fact>
    Public Sub FftOfAPureToneAndItsInverseAndWindows()
        Const N As Integer = 64
        Dim x(N - 1) As Double, y(N - 1) As Double
        For i = 0 To N - 1
            ' Five whole periods over 64 samples, so all the energy falls in bins 5 and 59.
            x(i) = Math.Cos(2 * Math.PI * 5 * i / N)
        Next
        ' Copied first because fftCalc transforms x and y in place.
        Dim input = x.ToArray()
        fftCalc(x, y, N, 1)
        For k = 0 To N - 1
            ' The forward transform with direction 1 is not scaled: a unit cosine gives N/2 = 32
            ' in bins 5 and N - 5.
            Near(If(k = 5 Or k = N - 5, N / 2, 0), Math.Sqrt(x(k) ^ 2 + y(k) ^ 2), 0.0001)
        Next
        fftCalc(x, y, N, -1)
        For i = 0 To N - 1
            ' The inverse with direction -1 restores the input, so the 1/N scaling sits in the
            ' inverse.
            Near(input(i), x(i), 0.000001)
            Near(0, y(i), 0.000001)
        Next

        ' A full period of the Hanning window sums to N/2 and of the Hamming window to 0.54 N.
        Dim hx = Enumerable.Repeat(1.0, N).ToArray(), hy = Enumerable.Repeat(1.0, N).ToArray()
        fftHanning(hx, hy, N)
        Near(N / 2, hx.Sum(), 0.00001)
        Near(1, hy.Max(), 0.00001)
        hx = Enumerable.Repeat(1.0, N).ToArray()
        fftHamming(hx, hy, N)
        Near(0.54 * N, hx.Sum(), 0.00001)
    End Sub

    <Fact>
    Public Sub LinearSolversAndInverses()
        ' 2x + y = 5 and x + 3y = 10 give x = 1, y = 3.
        Dim a(,) As Single = {{2, 1}, {1, 3}}
        Dim b() As Single = {5, 10}
        GaussJordan(a, b)
        Near(1, b(0)) : Near(3, b(1))

        ' A zero first pivot needs a row exchange: the solution is (1, 2, 3).
        Dim p(,) As Single = {{0, 2, 1}, {1, 1, 1}, {2, 0, 3}}
        Dim pb() As Single = {7, 6, 11}
        GaussJordanP(p, pb)
        Near(1, pb(0)) : Near(2, pb(1)) : Near(3, pb(2))
        ' p(0, 0) is expected to read 0 afterwards as well.
        Assert.Equal(0.0F, p(0, 0))

        For Each pivoting In {False, True}
            Dim m(,) As Single = If(pivoting, New Single(,) {{0, 2, 1}, {1, 1, 1}, {2, 0, 3}}, New Single(,) {{4, 1, 0}, {1, 3, 1}, {0, 1, 2}})
            ' The product is taken with this clone, so the check holds whatever the routines do to
            ' m.
            Dim original = DirectCast(m.Clone(), Single(,))
            Dim inv(2, 2) As Single
            If pivoting Then InvMatrixP(m, inv) Else InvMatrix(m, inv)
            For i = 0 To 2
                For j = 0 To 2
                    Dim sum = 0.0
                    For k = 0 To 2
                        sum += original(i, k) * inv(k, j)
                    Next
                    Near(If(i = j, 1, 0), sum, 0.00001)
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub EllipticIntegralsAndCoilFlux()
        ' At zero modulus both complete integrals equal π/2.
        Near(Math.PI / 2, EllipK(0), 0.000001)
        Near(Math.PI / 2, EllipE(0), 0.000001)
        ' K(0.5) and E(0.5) for modulus k = 0.5, within the approximations' 3e-5.
        Near(1.685750355, EllipK(0.5), 0.00003)
        Near(1.467462209, EllipE(0.5), 0.00003)

        ' Flux per radian of a coil of radius 0.5 at a point of radius 0.6, 0.1 above it, from the
        ' Neumann integral mu0/4pi R r Integral cos(phi)/d dphi with mu0 = 1.2566e-6.
        Dim sum = 0.0
        ' Midpoint rule over 100000 steps; the square of the distance is R² + r² - 2Rr cos φ + Δz²
        ' = 0.25 + 0.36 - 0.6 cos φ + 0.01.
        For i = 0 To 99999
            Dim phi = 2 * Math.PI * (i + 0.5) / 100000
            sum += Math.Cos(phi) / Math.Sqrt(0.25 + 0.36 - 0.6 * Math.Cos(phi) + 0.01)
        Next
        ' Here R r = 0.5 × 0.6 = 0.3 and dφ = 2π / 100000.
        Dim expected = 0.0000012566 / 4 / Math.PI * 0.3 * sum * 2 * Math.PI / 100000
        Near(expected, ccflux(0.5, 0, 0.6, 0.1), expected * 0.0005)
        ' Swapping coil and field point must give the same flux.
        Near(ccflux(0.5, 0, 0.6, 0.1), ccflux(0.6, 0.1, 0.5, 0), expected * 0.0001)
    End Sub

    <Fact>
    Public Sub MarquartModRecoversTheRatesOfItsModel()
        Dim q = Enumerable.Range(0, 41).Select(Function(i) CSng(0.1 * i)).ToArray()
        Dim y() As Single = New Single(40) {}
        Caltesty(q, {1.0F, 3.0F}, y)
        Dim x() As Single = {0.8, 3.5}
        Dim yfit(40) As Single
        ' Starting from 0.8 and 3.5 with steps of 1e-4 and every point given 0.01, the fit must
        ' return to the rates 1 and 3 used to make the data.
        MarquartMod(q, x, {0.0001, 0.0001}, y, Enumerable.Repeat(0.01F, 41).ToArray(), yfit)
        Near(1, x(0), 0.001)
        Near(3, x(1), 0.003)
        Near(y(5), yfit(5), 0.0001)
    End Sub

    <Fact>
    Public Sub SortingOrdersAnArrayItsIndexAndASecondArray()
        Dim x() As Single = {3, 1, 2, 0}
        Dim order(3) As Integer
        SortArrIndex(x, order)
        ' Ascending order of {3, 1, 2, 0} takes index 3 (value 0), then 1, 2 and 0.
        Assert.Equal({3, 1, 2, 0}, order)
        Dim y() As Single = {30, 10, 20, 0}
        SortArrs(x, y)
        Assert.Equal({0.0F, 10, 20, 30}, y)
        ' SortArrs reorders y by ascending x yet leaves x as it was; only SortArr sorts x itself.
        Assert.Equal({3.0F, 1, 2, 0}, x)
        SortArr(x)
        Assert.Equal({0.0F, 1, 2, 3}, x)
    End Sub

    <Fact>
    Public Sub StatisticsAndNoise()
        Dim average, sigma As Single
        CalStat({1, 2, 3}, average, sigma)
        Near(2, average)
        ' Population deviation, dividing by n: ((1 + 0 + 1) / 3)^0.5 = (2/3)^0.5.
        Near(Math.Sqrt(2 / 3), sigma)

        ' Rnd(-1) before Randomize(7) makes the sequence repeat on every run, so the bounds below
        ' do not vary.
        Rnd(-1) : Randomize(7)
        Dim samples = Enumerable.Range(0, 20000).Select(Function(i) CDbl(RndN())).ToArray()
        Near(0, samples.Average(), 0.03)
        Near(1, samples.Select(Function(v) v * v).Average(), 0.03)
        ' Among 20000 normal samples the largest size should exceed 2.5 yet stay below 4.25.
        Assert.InRange(samples.Max(Function(v) Math.Abs(v)), 2.5, 4.25)
    End Sub

    <Fact>
    Public Sub SearchesGridsAndAngles()
        Dim a() As Single = {3, -1, 7, 2}
        Dim i0 As Integer
        Assert.Equal({-1.0F, 7.0F}, {Findmin(a), Findmax(a)})
        Assert.Equal(7.0F, Findmaxindex(a, i0)) : Assert.Equal(2, i0)
        Assert.Equal(-1.0F, Findminindex(a, i0)) : Assert.Equal(1, i0)
        Dim m(,) As Single = {{1, 5}, {-2, 4}}
        Dim j0 As Integer
        Assert.Equal({-2.0F, 5.0F}, {Findmin2(m), Findmax2(m)})
        Assert.Equal(-2.0F, Findmin2index(m, i0, j0)) : Assert.Equal({1, 0}, {i0, j0})
        ' 7, at index 2, is the value nearest 6.
        Assert.Equal(2, Closest(6, a))
        Assert.Equal(2.0F, FindDelta(Findgen(5).Select(Function(v) 2 * v).ToArray()))
        ' Four intervals give five points from 0 to 1.
        Assert.Equal({0.0F, 0.25F, 0.5F, 0.75F, 1.0F}, FindgenN(4))
        Dim s() As Single = {0, 1, 2, 3, 4}
        shiftarr(s, 2)
        ' Rotates left by two, moving the first two values to the end.
        Assert.Equal({2.0F, 3, 4, 0, 1}, s)
        ' x comes first and y second: x = -1, y = 1 lies in the second quadrant at 3π/4.
        Near(3 * Math.PI / 4, Atan2(-1, 1), 0.000001)
        Near(-3 * Math.PI / 4, Atan2(-1, -1), 0.000001)
        Near(Math.PI / 6, Atan2(Math.Sqrt(3), 1), 0.000001)
    End Sub
End Class
