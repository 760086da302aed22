' L7: y = f(x) on a Visor2DMultiGraph, as a caller builds it; the storage's rules.

''' <summary>A visor on a 640x480 panel, and the drawn points read back as data values.</summary>
Public MustInherit Class Visor2DFixture
    Implements IDisposable
    ''' <summary>
    ''' Each test gets a fresh 640x480 panel with a visor made on it.
    ''' </summary>
    Protected ReadOnly Panel As New Panel
    Protected ReadOnly V As Visor2DMultiGraph

    Public Sub New()
        Panel.SetBounds(0, 0, 640, 480)
        V = New Visor2DMultiGraph(Panel)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Panel.Dispose()
    End Sub

    ''' <summary>The drawn points of a graph's real lines, back in data values.</summary>
    Protected Function Curve(ByVal g As GraphOfVisor2D, Optional ByVal imaginary As Boolean = False) As PointF()
        ' CalcInv undoes the frame's screen mapping, so the drawn points come back as data values.
        Dim f = CType(V.CurrentFrame, IFrameXY)
        Dim lines = If(imaginary, g.ArrayLinesI, g.ArrayLines)
        ' Each untyped entry is cast to a PointF array and all lines are joined in stored order,
        ' so the first and last points are the ends of the sampled range.
        Return lines.Cast(Of PointF()).SelectMany(Function(a) a).Select(Function(p) New PointF(f.FrameCalcX.CalcInv(p.X), f.FrameCalcY.CalcInv(p.Y))).ToArray()
    End Function

    Protected Shared Sub AllOnCurve(ByVal pts As PointF(), ByVal f As Func(Of Double, Double))
        Assert.NotEmpty(pts)
        For Each p In pts
            ' The tolerance is 0.02 plus 2% of the expected value: at y = 100 a point may miss by
            ' 2.02, but near y = 0 only by 0.02.
            Assert.True(Math.Abs(f(p.X) - p.Y) < 0.02 * (1 + Math.Abs(f(p.X))), $"({p.X}, {p.Y}) is off the curve")
        Next
    End Sub
End Class

Public Class Plot2DTests
    Inherits Visor2DFixture

    <Fact>
    Public Sub L7_ACallerPlotsYEqualsXSquaredWithAxes()
        Dim s As New Storage2DParseU With {.StrToParse = "x*x"}
        ' Over the default range -10..10 the parabola spans 0..100, which the frame's Y range must
        ' match.
        Assert.True(V.Add(s, True))
        V.Redraw()
        Dim pts = Curve(V.CurrentGraph)
        AllOnCurve(pts, Function(x) x * x)
        Assert.Equal(-10, pts.First().X, 1)
        Assert.Equal(10, pts.Last().X, 1)
        Dim f = CType(V.CurrentFrame, IFrameXY)
        Assert.Equal(0.0F, f.FrameCalcY.Min, 1)
        Assert.Equal(100.0F, f.FrameCalcY.Max, 1)
        Using bmp = CType(V.GetImage(), Bitmap)
            ' This is the screen row of y = 0; a black pixel there at column 200 shows the X axis
            ' drawn through zero.
            Dim axis = f.FrameCalcY.Calc(0)
            Assert.Equal(Color.Black.ToArgb(), bmp.GetPixel(200, CInt(axis)).ToArgb())
        End Using
        ' A second redraw leaves the samples where they were.
        V.Redraw()
        ' Sample 0 is x = -10, so it still holds 100.
        Assert.Equal(100.0F, s.DataArray(0).real, 3)
    End Sub

    <Fact>
    Public Sub L7_TheVisorsSubGraphModeShowsThatPartThroughTheStorage()
        Dim s As New Storage2DParseU With {.StrToParse = "x*j-3"}
        V.Add(s, True)
        V.SubGraphMode = SubGraphType.TModule
        V.Redraw()
        Assert.Equal(SubGraphType.TModule, s.SubGraphMode)
        ' -3 + jx has modulus sqrt(9 + x*x), for example 5 at x = 4.
        AllOnCurve(Curve(V.CurrentGraph), Function(x) Math.Sqrt(9 + x * x))
    End Sub

    <Fact>
    Public Sub L7_ChangesToTheStorageRedrawByThemselves()
        Dim s As New Storage2DParseU With {.StrToParse = "x"}
        V.Add(s, True)
        AllOnCurve(Curve(V.CurrentGraph), Function(x) x)
        ' No Redraw is called: the curve and the frame follow the storage as soon as it is added.
        Assert.Equal(-10.0F, CType(V.CurrentFrame, IFrameXY).FrameCalcY.Min, 2)
        s.StrToParse = "3-x"
        AllOnCurve(Curve(V.CurrentGraph), Function(x) 3 - x)
        s.StartX = -2.5
        Assert.Equal(-2.5, Curve(V.CurrentGraph).First().X, 2)
    End Sub

    <Fact>
    Public Sub L7_RealAndImaginaryPartsAreDrawnApart()
        Dim s As New Storage2DParseU With {.StrToParse = "sqr(x)"}
        V.Add(s, True)
        Assert.Equal(GraphShow.Both, V.CurrentGraph.Show)
        ' Left of zero the root is imaginary: x = -4 gives 0 on the real lines and 2 on the
        ' imaginary ones.
        AllOnCurve(Curve(V.CurrentGraph), Function(x) If(x >= 0, Math.Sqrt(x), 0))
        AllOnCurve(Curve(V.CurrentGraph, True), Function(x) If(x < 0, Math.Sqrt(-x), 0))
    End Sub

    <Fact>
    Public Sub L7_RefreshBeforeAnyGraphDoesNotThrow()
        V.Refresh()
        Assert.Null(Record.Exception(Sub() V.Refresh()))
    End Sub

    <Fact>
    Public Sub L7_StorageSamplesItsRangeInEveryPart()
        Dim s As New Storage2DParseU With {.StrToParse = "x*j-1"}
        s.StartX = -2.5
        s.EndX = 2.5
        ' Six samples over -2.5..2.5 are 1.0 apart, so sample 4 is x = 1.5, where x*j-1 = -1 +
        ' 1.5j.
        s.Reset(6)
        Dim d = s.DataArray, x = s.IndependientVarArray
        Assert.Equal(6, d.Length)
        Assert.Equal(-2.5F, x(0).real, 4)
        Assert.Equal(1.5F, x(4).real, 4)
        Assert.Equal(1.5F, d(4).imaginario, 4)
        s.SubGraphMode = SubGraphType.TModule
        ' Changing the part recomputes the values and the Y scale, whose maximum comes from the
        ' ends x = ±2.5.
        Assert.Equal(Math.Sqrt(1 + 1.5 * 1.5), s.DataArray(4).modulo, 4)
        Assert.Equal(Math.Sqrt(1 + 2.5 * 2.5), s.ScaleY.Max, 3)
        ' 200 samples over -5..5 step by 10/199, so the last one lands on 5.
        s.Reset(-5, 5, 200)
        Assert.Equal(200, s.DataArray.Length)
        Assert.Equal(5.0F, s.IndependientVarArray(199).real, 3)
        ' A vector of X values of the caller's own is sampled as it is.
        s.SubGraphMode = SubGraphType.TImag
        s.ScanVector({New ComplexUndefinied(0.5F, 0), New ComplexUndefinied(3, 0)})
        Assert.Equal({0.5F, 3.0F}, s.DataArray.Select(Function(c) c.imaginario).ToArray())
        s.ScreenRect = New Rectangle(10, 20, 300, 200)
        Assert.Equal(New Rectangle(10, 20, 300, 200), s.ScreenRect)
    End Sub

    <Fact>
    Public Sub L7_AVerticalRectangleReachesItsBase()
        Using bmp As New Bitmap(60, 60), g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            ' A vertical bar 50 high, cut off at the bottom, must be drawn at row 45 and leave row
            ' 55 white.
            Call New GraphicUtilities(Pens.Black, g).DrawRectangle(Pens.Black, New PointF(10, 20), New PointF(30, 20), 50, True, GraphicUtilities.ETypeOfCutOff.Bottom)
            Assert.Equal(Color.Black.ToArgb(), bmp.GetPixel(10, 45).ToArgb())
            Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(10, 55).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub L7_ADisposedVisorNoLongerHearsItsStorage()
        Dim s As New Storage2DParseU With {.StrToParse = "x"}
        V.Add(s, True)
        ' Changing the formula after Dispose must not throw.
        V.Dispose()
        Assert.Null(Record.Exception(Sub() s.StrToParse = "2*x"))
    End Sub

    <Fact>
    Public Sub L7_AWiderVectorMovesTheLinesAlreadyStored()
        Dim g As New GraphOfVisor2D(0, Pens.Black, SubGraphType.TReal) With {.ScaleUsage = GraphOfVisor2D.EGraphCreation.InternalScale, .ScaleX = New BVScaleDiscrete, .ScaleY = New BVScale}
        g.ScaleY.ScreenMin = 100
        g.ScaleY.ScreenMax = 0
        g.Add({New PointF(0, 0), New PointF(1, 10)}, True)
        Dim before = g.ScaleY.Clone, y = CType(g.ArrayLines(0), PointF())(1).Y
        ' The Y range widens from 0..10 to -10..30, so the stored point must move to where its
        ' data value 10 falls on the new scale; that value is recovered through the clone of the
        ' old scale.
        g.Add({New PointF(0, -10), New PointF(1, 30)}, True)
        Assert.Equal(g.ScaleY.Calc(before.CalcInv(y)), CType(g.ArrayLines(0), PointF())(1).Y, 3)
        ' A list of lines made without a size keeps what it is given.
        Assert.Equal(0, New BVArrayList().Add(1))
    End Sub

    <Fact>
    Public Sub L7_ABadFormulaKeepsTheOldSamplesAndParametersAnswerWhatHappened()
        Dim s As New Storage2DParseU With {.StrToParse = "k*x"}
        Dim k As New Parameters With {.Name = "k"}
        k.Value.real = 2
        Assert.Equal(AddParamResult.Added, s.addParam(k))
        ' Index 49 is the last default sample, x = 10, so k = 2 gives 20.
        Assert.Equal(20.0F, s.DataArray(49).real, 3)
        k.Value.real = 3
        Assert.Equal(AddParamResult.Changed, s.ModifyParam(k))
        Assert.Equal(30.0F, s.DataArray(49).real, 3)
        Assert.Equal(AddParamResult.NoAvailable, s.ModifyParam(New Parameters With {.Name = "q"}))
        s.StrToParse = "sin(x"
        Assert.NotEqual(TypeOfParseError.ParseOk, s.ParseResult)
        ' The failed parse leaves the samples from k = 3.
        Assert.Equal(30.0F, s.DataArray(49).real, 3)
    End Sub
End Class
