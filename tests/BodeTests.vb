' L11: Bode plot of a transfer function and its pole/zero map; LaplaceSystemCalc's rules.
Imports System.Numerics

Public Class BodeTests
    Inherits Visor2DFixture

    Private Shared Function Bode(ByVal ParamArray sings() As Singularity) As Storage2DBodeU
        Dim b As New Storage2DBodeU
        For Each s In sings
            b.Constelation.Add(s)
        Next
        Return b
    End Function

    ''' <summary>The sample nearest to w, as (w, value).</summary>
    Private Shared Function At(ByVal b As Storage2DBodeU, ByVal w As Double) As (Double, ComplexUndefinied)
        Dim x = b.IndependientVarArray, d = b.DataArray
        Dim i = Enumerable.Range(0, x.Length).OrderBy(Function(k) Math.Abs(x(k).real - w)).First()
        Return (x(i).real, d(i))
    End Function

    <Fact>
    Public Sub L11_BodeOfFirstAndSecondOrderSystemsOnLogAndDecibelAxes()
        ' A single pole at -1 (the fourth argument True makes a pole, as the Laplace test shows),
        ' so H(s) = 1/(s+1); at w = 1, |H| = 1/sqrt(2), about 0.7071, and the phase is -pi/4.
        Dim b = Bode(New Singularity(-1, 0, 1, True))
        b.ScanMode = EScanType.Logarithmic
        b.ScanRange(0.1, 10)
        V.Add(b, True)
        V.XAxisType = EAxisType.Logarithmic
        V.YAxisType = EAxisType.Decibell
        Dim s = At(b, 1)
        Dim h = 1 / (New Complex(1, s.Item1))
        Assert.Equal(h.Magnitude, s.Item2.modulo, 3)
        AllOnCurve(Curve(V.CurrentGraph), Function(w) 1 / Math.Sqrt(1 + w * w))
        ' Switching SubGraphMode to TAngle must move the graph from showing the real part to
        ' showing the imaginary part, which is where the angle is kept.
        Assert.Equal(GraphShow.Real, V.CurrentGraph.Show)
        b.SubGraphMode = SubGraphType.TAngle
        Assert.Equal(h.Phase, At(b, 1).Item2.angulo, 3)
        Assert.Equal(GraphShow.Imaginary, V.CurrentGraph.Show)

        ' Pole of order 2 at -2 with K = 4: H = 4/(s+2)^2; at w = 2, (2+2j)^2 = 8j, so H = -0.5j,
        ' with magnitude 0.5 and phase -pi/2.
        Dim b2 = Bode(New Singularity(-2, 0, 2, True))
        b2.Constelation.K = New ComplexUndefinied(4, 0)
        b2.ScanRange(0.5, 8)
        Dim s2 = At(b2, 2)
        Dim h2 = 4 / (New Complex(2, s2.Item1) * New Complex(2, s2.Item1))
        Assert.Equal(h2.Magnitude, s2.Item2.modulo, 3)
        b2.SubGraphMode = SubGraphType.TAngle
        Assert.Equal(h2.Phase, At(b2, 2).Item2.angulo, 3)
    End Sub

    <Fact>
    Public Sub L11_ThePhaseIsTheSumOfTheFactorsAnglesAndRunsOnWithoutJumps()
        ' The conjugate pair -1±3j multiplies out to s^2+2s+10, so with K = 10 the gain at s = 0
        ' is 1; at w = 3.162, close to sqrt(10), the real part of the denominator cancels and the
        ' phase is about -pi/2.
        Dim b = Bode(New Singularity(-1, 3, 1, True), New Singularity(-1, -3, 1, True))
        b.Constelation.K = New ComplexUndefinied(10, 0)
        b.ScanMode = EScanType.Logarithmic
        b.ScanRange(0.1, 10)
        b.SubGraphMode = SubGraphType.TAngle
        For Each w In {0.1, 3.162, 10}
            Dim s = At(b, w)
            Dim jw As New Complex(0, s.Item1)
            Assert.Equal((10 / (jw * jw + 2 * jw + 10)).Phase, s.Item2.angulo, 2)
        Next
        ' A zero at -0.1 and poles at -1 and -10 sweep the phase over four decades; every step
        ' must change by less than 0.5 rad, so a wrap of 2*pi between two samples fails the test.
        Dim c = Bode(New Singularity(-0.1F, 0, 1, False), New Singularity(-1, 0, 1, True), New Singularity(-10, 0, 1, True))
        c.ScanMode = EScanType.Logarithmic
        c.ScanRange(0.01, 100)
        c.SubGraphMode = SubGraphType.TAngle
        Dim d = c.DataArray
        For i = 1 To d.GetUpperBound(0)
            Assert.True(Math.Abs(d(i).angulo - d(i - 1).angulo) < 0.5, $"jump at sample {i}")
        Next
    End Sub

    <Fact>
    Public Sub L11_ThePoleZeroMapShowsEachSingularityWhereItIs()
        Dim b = Bode(New Singularity(-1, 2, 1, True), New Singularity(-1, -2, 1, True), New Singularity(-3, 0, 1, False))
        ' SetRanges takes 1.25 times the largest real or imaginary part, here 3 from the zero, so
        ' both axes run from -3.75 to 3.75.
        V.CreateNewFrame(Visor2DMultiGraph.TypeofFrame.ComplexPlain)
        V.CreateGraph(Visor2DMultiGraph.TypeOfGraph.ComplexPlain)
        Assert.True(V.Add(b, True))
        V.Redraw()
        Dim f = CType(V.CurrentFrame, Frame2DComplexPlain)
        Assert.True(f.FrameCalcX.Min <= -3 And f.FrameCalcY.Max >= 2 And f.FrameCalcY.Min <= -2)
        Using bmp = CType(V.GetImage(), Bitmap)
            ' A pole is drawn as a cross, whose strokes pass through its centre pixel, so that
            ' pixel must not be white.
            For Each p In {New PointF(-1, 2), New PointF(-1, -2)}
                Dim x = CInt(f.FrameCalcX.Calc(p.X)), y = CInt(f.FrameCalcY.Calc(p.Y))
                Assert.NotEqual(Color.White.ToArgb(), bmp.GetPixel(x, y).ToArgb())
            Next
            ' A zero is a circle: its centre stays clear, its rim is drawn.
            Dim zx = CInt(f.FrameCalcX.Calc(-3)), zy = CInt(f.FrameCalcY.Calc(1))
            Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(zx, zy).ToArgb())
        End Using
        ' The frame reads ArraySings again on each Redraw, so a pole added after Add is drawn and
        ' widens the range to ±5 (1.25 times 4).
        b.Constelation.Add(New Singularity(-4, 0, 1, True))
        V.Redraw()
        Assert.True(f.FrameCalcX.Min <= -4 And f.FrameCalcY.Min <= -2)
        Using bmp = CType(V.GetImage(), Bitmap)
            Dim x = CInt(f.FrameCalcX.Calc(-4)), y = CInt(f.FrameCalcY.Calc(0))
            Assert.NotEqual(Color.White.ToArgb(), bmp.GetPixel(x, y).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub L11_LaplaceRulesForKOrderAddRemoveAndZerosOnPoles()
        Dim l As New LaplaceSystemCalc
        Dim s As New ComplexUndefinied(0, 0)
        ' Two equal poles merge into one entry of order 2, so at s = 0, |1/(s+2)^2| = 0.25, and K
        ' = 5 makes it 1.25.
        l.Add(New Singularity(-2, 0, 1, True))
        l.Add(New Singularity(-2, 0, 1, True))
        Assert.Single(l.ReadConstelation)
        Assert.Equal(2, l.ReadConstelation(0).Order)
        Assert.Equal(0.25F, l.Calc(s).modulo, 4)
        l.K = New ComplexUndefinied(5, 0)
        Assert.Equal(1.25F, l.Calc(s).modulo, 4)
        ' A zero at -2 puts (s+2) in the numerator: 5*2/4 = 2.5.
        l.Add(New Singularity(-2, 0, 1, False))
        Assert.Equal(2, l.ReadConstelation.Length)
        Assert.Equal(2.5F, l.Calc(s).modulo, 4)
        ' Remove finds the zero at -2 when given -2.05, so matching allows some distance; a pole
        ' at -3 is not there, so it gives False.
        Assert.True(l.Remove(New Singularity(-2.05F, 0, 1, False)))
        Assert.False(l.Remove(New Singularity(-3, 0, 1, True)))
        Assert.Single(l.ReadConstelation)
        Assert.Equal(SingType.Polo, l.ReadConstelation(0).SingularitieType)
        Dim zero As New Singularity(1, 1, 2, False)
        ' Clone keeps the kind and the order of the singularity.
        Assert.Equal(SingType.Zero, CType(zero.Clone(), Singularity).SingularitieType)
        Assert.Equal(2, CType(zero.Clone(), Singularity).Order)
    End Sub
End Class
