' L8: several graphs and frames; L9: zoom, axis types, scale, cursors; L10: images and clipboard.
Public Class Frames2DTests
    Inherits Visor2DFixture

    ''' <summary>
    ''' Each call builds a new storage, so a test that must add the same storage twice keeps the
    ''' returned object instead of calling this again.
    ''' </summary>
    Private Function Storage(ByVal formula As String) As Storage2DParseU
        Return New Storage2DParseU With {.StrToParse = formula}
    End Function

    ''' <summary>
    ''' The current frame is cast to IFrameXY to reach its X and Y axis calculators; the cast throws
    ''' if the current frame does not implement that interface.
    ''' </summary>
    Private Function Frame() As IFrameXY
        Return CType(V.CurrentFrame, IFrameXY)
    End Function

    <Fact>
    Public Sub L8_TwoStoragesShareAFrameAndASecondFrameTakesAThird()
        Dim a = Storage("x"), b = Storage("2*x"), c = Storage("x*x")
        ' Adding to an empty visor makes the new graph current, so its id can be read straight
        ' after.
        Assert.True(V.Add(a, True))
        Dim ga = V.CurrentGraphId
        Assert.True(V.Add(b, Visor2DMultiGraph.FramePos.Current, True))
        Dim gb = V.CurrentGraphId
        Assert.NotEqual(ga, gb)
        Assert.Equal(2, V.CurrentFrame.ArrGraphs.Count)
        ' With x running from -10 to 10, as the full-zoom test shows, y = x peaks at 10 and y =
        ' 2*x at 20; the shared frame's Y range covers both graphs, so its maximum is 20.
        Assert.Equal(20.0F, Frame().FrameCalcY.Max, 2)
        V.CurrentGraphId = ga
        AllOnCurve(Curve(V.CurrentGraph), Function(x) x)
        V.CurrentGraphId = gb
        AllOnCurve(Curve(V.CurrentGraph), Function(x) 2 * x)
        Dim first = V.CurrentFrame.Id
        ' NewFrame creates a frame and makes it current; x*x reaches 100 at x = ±10, so this
        ' frame's Y maximum is 100 and is not tied to the first frame's 20.
        Assert.True(V.Add(c, Visor2DMultiGraph.FramePos.NewFrame, True))
        Assert.Equal(2, V.FrameCount)
        Assert.NotEqual(first, V.CurrentFrame.Id)
        Assert.Equal(100.0F, Frame().FrameCalcY.Max, 1)
        ' Adding a storage that is already shown is expected to fail even with a valid position;
        ' the remove test shows it can be added again once its graph is gone.
        Assert.False(V.Add(a, Visor2DMultiGraph.FramePos.Last, True))
    End Sub

    <Fact>
    Public Sub L8_FramePositionsPickTheFrame()
        V.Add(Storage("x"), True)
        Dim first = V.CurrentFrame.Id
        ' CreateNewFrame makes the second frame current, so every position below is read from a
        ' known current frame.
        V.CreateNewFrame()
        Dim second = V.CurrentFrame.Id
        ' First adds to the first frame and makes it current; that frame now holds x and 1.
        Assert.True(V.Add(Storage("1"), Visor2DMultiGraph.FramePos.First, True))
        Assert.Equal(first, V.CurrentFrame.Id)
        Assert.Equal(2, V.CurrentFrame.ArrGraphs.Count)
        ' PreviousFrame from the first frame stays on the first frame and still returns True,
        ' since there is no earlier frame.
        Assert.True(V.Add(Storage("2"), Visor2DMultiGraph.FramePos.PreviousFrame, True))
        Assert.Equal(first, V.CurrentFrame.Id)
        ' NextFrame moves from the first frame to the second.
        Assert.True(V.Add(Storage("3"), Visor2DMultiGraph.FramePos.NextFrame, True))
        Assert.Equal(second, V.CurrentFrame.Id)
        ' Last is the second frame, which now holds 3 and 4, hence two graphs.
        Assert.True(V.Add(Storage("4"), Visor2DMultiGraph.FramePos.Last, True))
        Assert.Equal(second, V.CurrentFrame.Id)
        Assert.Equal(2, V.CurrentFrame.ArrGraphs.Count)
        ' The integer overload adds by the value of first; the first frame then holds x, 1, 2 and
        ' 5, so four graphs.
        Assert.True(V.Add(Storage("5"), first, True))
        Assert.Equal(first, V.CurrentFrame.Id)
        Assert.Equal(4, V.CurrentFrame.ArrGraphs.Count)
    End Sub

    <Fact>
    Public Sub L8_UnknownFramesAndGraphsAreRefused()
        Dim said As New List(Of String)
        ' Messages are collected so the text of a refusal can be checked as well as the returned
        ' False.
        AddHandler V.SendMessage, Sub(s, m) said.Add(m)
        V.Add(Storage("x"), True)
        ' 1000 is outside the frame range, so Add returns False and sends the range message.
        Assert.False(V.Add(Storage("x"), 1000, True))
        Assert.Contains("Frame number exceded o small than zero", said)
        ' Unknown graph and frame numbers return False and leave both frames in place.
        Assert.False(V.RemoveGraph(99999))
        V.CreateNewFrame()
        Assert.False(V.RemoveFrame(99999))
        Assert.Equal(2, V.FrameCount)
    End Sub

    <Fact>
    Public Sub L8_RemoveAndClearFrames()
        Dim a = Storage("x")
        V.Add(a, True)
        Dim first = V.CurrentFrame.Id
        V.Add(Storage("x*x"), Visor2DMultiGraph.FramePos.NewFrame, True)
        Dim second = V.CurrentFrame.Id
        ' Removing the current second frame makes the first frame current again.
        Assert.True(V.RemoveFrame(second))
        Assert.Equal(1, V.FrameCount)
        Assert.Equal(first, V.CurrentFrame.Id)
        Dim g = V.CurrentGraph.Id
        ' Removing the only graph leaves the frame in place, empty.
        Assert.True(V.RemoveGraph(g))
        Assert.Equal(0, V.CurrentFrame.ArrGraphs.Count)
        Assert.True(V.Add(a, True))
        V.ClearFrame(first)
        Assert.Equal(0, V.CurrentFrame.ArrGraphs.Count)
        ' The last remaining frame cannot be removed, and the following Add shows it still accepts
        ' graphs.
        Assert.False(V.RemoveFrame(first))
        Assert.True(V.Add(a, True))
    End Sub

    <Fact>
    Public Sub L9_ZoomInAndBack()
        V.Add(Storage("x"), True)
        ' A rectangle zoom sets the Y range to 0..5 directly; the curve points must still lie on y
        ' = x.
        V.Zoom(New RectangleF(0, 0, 5, 5))
        Assert.Equal(0.0F, Frame().FrameCalcY.Min)
        Assert.Equal(5.0F, Frame().FrameCalcY.Max)
        AllOnCurve(Curve(V.CurrentGraph), Function(x) x)
        ' A two-point zoom takes (1, 1) and (3, 2) as corners, giving X from 1 and Y up to 2.
        V.Zoom(New PointF(1, 1), New PointF(3, 2))
        Assert.Equal(1.0F, Frame().FrameCalcX.Min)
        Assert.Equal(2.0F, Frame().FrameCalcY.Max)
        ' Previous restores the zoom before the last one, the 0..5 rectangle, so X reaches 5
        ' again.
        V.Zoom(EZoomBack.Previous)
        Assert.Equal(5.0F, Frame().FrameCalcX.Max, 3)
        V.Zoom(0.5F, New PointF(0, 0))
        ' The expected -1.25 matches halving the 5-wide X range to 2.5 and centring it on x = 0.
        Assert.Equal(-1.25F, Frame().FrameCalcX.Min, 3)
        V.Zoom(EZoomBack.Full)
        ' Full returns to the range the data gives, -10..10 for y = x.
        Assert.Equal(-10.0F, Frame().FrameCalcX.Min, 3)
        Assert.Equal(10.0F, Frame().FrameCalcY.Max, 3)
    End Sub

    <Fact>
    Public Sub L9_ASymmetricFrameIsSquareAndAxisLinesStayInTheirRange()
        V.Add(Storage("x"), True)
        ' IsSimetrical belongs to Frame2DXYBase, so the frame is cast to it; setting it must leave
        ' the frame rectangle square.
        Dim f = CType(V.CurrentFrame, Frame2DXYBase)
        f.IsSimetrical = True
        Assert.Equal(f.FrameRectangle.Width, f.FrameRectangle.Height)
        ' Auto-adjust takes zero into the range; the lines stay between its ends.
        Dim y = Frame().FrameCalcY
        For Each r In {(10.0F, 70.0F), (-70.0F, -5.0F)}
            ' CalcLinearValues is private and is called by reflection; its results are read from
            ' private fields for the line count, the first line and the step between lines.
            CallMethod(y, "CalcLinearValues", r.Item1, r.Item2)
            Dim n = CInt(GetField(y, "intNumberOfAxis")), first = CSng(GetField(y, "subAxisOffsetValue")), stp = CSng(GetField(y, "intSubAxisLblIncrement"))
            Assert.InRange(first, Math.Min(r.Item1, 0), 0)
            ' The last line, first + (n - 1) * step, must not pass the top of the range after zero
            ' is taken in; for (10, 70) the range becomes 0..70 and the first line must sit at 0.
            Assert.InRange(first + (n - 1) * stp, first, Math.Max(r.Item2, 0))
        Next
        Using bmp As New Bitmap(400, 300), g = Graphics.FromImage(bmp)
            ' A standalone axis on a 400 x 300 bitmap; horizontal orientation must map its screen
            ' ends to the drawing rectangle's left and right edges.
            Dim x As New BVFrameCalcXYNew(New Rectangle(0, 0, 400, 300), g, New Pen(Color.Black), SystemFonts.DefaultFont, New SolidBrush(Color.Black), New BVSystemColors(BVSisColorType.S2D))
            x.IsHorizontal = True
            Assert.Equal(CSng(x.DrawingRectangle.Left), x.ScreenMin)
            Assert.Equal(CSng(x.DrawingRectangle.Right), x.ScreenMax)
        End Using
    End Sub

    <Fact>
    Public Sub L9_EachAxisTypePlacesTheCurve()
        Dim s = Storage("x*x")
        ' A start of 1 keeps every x above zero, so a logarithmic X axis is allowed; y = x*x then
        ' spans 1 to 10000.
        s.StartX = 1
        s.EndX = 100
        V.Add(s, True)
        Dim f = Frame()
        V.XAxisType = EAxisType.Logarithmic
        Assert.Equal(EAxisType.Logarithmic, V.XAxisType)
        Dim p1 = f.FrameCalcX.Calc(10), p2 = f.FrameCalcX.Calc(100), p0 = f.FrameCalcX.Calc(1)
        ' On a log axis equal ratios give equal pixel steps: 1 to 10 and 10 to 100 must differ by
        ' under one pixel.
        Assert.Equal(p1 - p0, p2 - p1, 1)
        V.YAxisType = EAxisType.Decibell
        Assert.Equal(EAxisType.Decibell, V.YAxisType)
        Dim y100 = f.FrameCalcY.Calc(100), y1000 = f.FrameCalcY.Calc(1000), y10000 = f.FrameCalcY.Calc(10000)
        ' On the decibel axis 100, 1000 and 10000 are also equal ratios, so the two steps must
        ' match.
        Assert.Equal(y1000 - y100, y10000 - y1000, 1)
        AllOnCurve(Curve(V.CurrentGraph), Function(x) x * x)
        V.YAxisType = EAxisType.Logarithmic
        Dim yLog = CType(f.FrameCalcY, BVFrameCalcXYNew), at100 As Single = yLog.Calc(100)
        ' CalcInvToString returns text; read back as Single it must give 100 to whole units.
        Assert.Equal(100.0F, CSng(yLog.CalcInvToString(at100)), 0)
        V.YAxisType = EAxisType.Linear
        ' Back on a linear axis, Calc followed by CalcInv must return 10000.
        Assert.Equal(10000.0F, f.FrameCalcY.CalcInv(f.FrameCalcY.Calc(10000)), 0)
        ' A small log range from a non-round start puts its first major line at 240 on either axis.
        For Each horizontal In {True, False}
            Using bmp As New Bitmap(300, 200), g = Graphics.FromImage(bmp)
                Dim colours As New BVSystemColors(BVSisColorType.S2D)
                colours.SetDefaultColors(GraphColorMode.CScreen)
                Dim a As New BVFrameCalcXYNew(New Rectangle(0, 0, 300, 200), g, New Pen(Color.Black), SystemFonts.DefaultFont, New SolidBrush(Color.Black), colours)
                a.IsHorizontal = horizontal
                ' Reset sets the axis limits to 235..280 before the log type is set; no separate
                ' draw call is made, so the test expects the line to be on the bitmap by now.
                a.Reset(235, 280)
                a.AxisType = EAxisType.Logarithmic
                Dim at240 = CInt(Math.Floor(a.Calc(240))), axis = a.UsedPen.Color.ToArgb
                ' A window of three pixels around the floored position of 240 absorbs rounding;
                ' the middle row (y 100) or middle column (x 150) is searched for the axis pen
                ' colour.
                Dim onLine = Enumerable.Range(at240 - 1, 3).Any(Function(p) If(horizontal, bmp.GetPixel(p, 100), bmp.GetPixel(150, p)).ToArgb = axis)
                Assert.True(onLine, If(horizontal, "horizontal", "vertical"))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub L9_ALogAxisOverZeroOrLessSaysSoAndStaysLinear()
        Dim said As New List(Of String)
        AddHandler V.SendMessage, Sub(s, m) said.Add(m)
        V.Add(Storage("x"), True)
        ' x from -10 to 10 has a minimum of at most zero, so the log type is refused, the axis
        ' stays linear and the message is sent.
        V.YAxisType = EAxisType.Logarithmic
        Assert.Equal(EAxisType.Linear, V.YAxisType)
        Assert.Contains("In Logaritmic Scales Minimum value must be grater than 0", said)
        Dim positive = Storage("x")
        positive.StartX = 1
        positive.EndX = 100
        ' A new frame with x from 1 to 100 lets the log X axis be set without a message.
        V.Add(positive, Visor2DMultiGraph.FramePos.NewFrame, True)
        V.XAxisType = EAxisType.Logarithmic
        said.Clear()
        ' No further call follows this assignment; the test expects the edit to the shown storage
        ' alone to trigger the log check and its message.
        positive.StartX = -5
        Assert.Contains("In Logaritmic Scales Minimum value must be grater than 0", said)
    End Sub

    <Fact>
    Public Sub L9_ScaleAndOriginMoveTheYAxis()
        V.Add(Storage("x"), True)
        ' AutoScale is turned off so the Scale set below is kept and not recomputed from the data.
        V.AutoScale = False
        Dim y = Frame().FrameCalcY
        ' Locals: a property passed ByRef to CalcInv would be written back and reset the axis.
        Dim top As Single = y.ScreenMax, bottom As Single = y.ScreenMin
        ' The linear Y range -10..10 gives a span of 20 between the two screen ends.
        Assert.Equal(20.0F, y.CalcInv(top) - y.CalcInv(bottom), 2)
        ' Doubling Scale halves the visible span from 20 to 10, and AutoScale must stay off.
        V.Scale = V.Scale * 2
        Assert.False(V.AutoScale)
        Assert.Equal(10.0F, y.CalcInv(top) - y.CalcInv(bottom), 2)
        AllOnCurve(Curve(V.CurrentGraph), Function(x) x)
        ' A new scale takes the limits it is given, Max first or Min first.
        Dim fresh As New BVScale
        fresh.Max = 10
        fresh.Min = 0
        Assert.Equal({0.0F, 10.0F}, {fresh.Min, fresh.Max})
    End Sub

    <Fact>
    Public Sub L9_MouseButtonsMoveTheCursorsAndRaiseTheEvents()
        V.Add(Storage("x"), True)
        Dim moved = 0
        AddHandler V.OnRenderControlMouseMove, Sub(s, e) moved += 1
        Dim f = Frame()
        ' Pixel positions of x = 2 and y = -3, used to feed mouse events at known data values.
        Dim px = f.FrameCalcX.Calc(2), py = f.FrameCalcY.Calc(-3)
        ' OnMouseMove is protected and is called by reflection; with the left button down, cursor
        ' 1 must follow to (2, -3) to whole units.
        CallMethod(Panel, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, CInt(px), CInt(py), 0))
        Assert.Equal(2.0F, V.Cursor1Position.X, 0)
        Assert.Equal(-3.0F, V.Cursor1Position.Y, 0)
        ' A right-button press moves cursor 2 to x = -4; moved stays at 1, so the mouse-move event
        ' came only from the move call.
        CallMethod(Panel, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, CInt(f.FrameCalcX.Calc(-4)), CInt(py), 0))
        Assert.Equal(-4.0F, V.Cursor2Position.X, 0)
        Assert.Equal(1, moved)
    End Sub

    <Fact>
    Public Sub L10_ImagesShowTheFrameOrOneGraphAtAnySize()
        Dim a = Storage("x"), b = Storage("-x")
        V.Add(a, True)
        Dim ga = V.CurrentGraphId
        V.Add(b, Visor2DMultiGraph.FramePos.Current, True)
        ' The frame is redrawn before pixel positions are taken from its axes.
        V.Redraw()
        Dim f = Frame()
        ' At x = 3, y = x gives 3 (on a), -x gives -3 (on b), and -7 lies on neither curve.
        Dim onA As New Point(CInt(f.FrameCalcX.Calc(3)), CInt(f.FrameCalcY.Calc(3)))
        Dim onB As New Point(CInt(f.FrameCalcX.Calc(3)), CInt(f.FrameCalcY.Calc(-3)))
        Dim empty As New Point(CInt(f.FrameCalcX.Calc(3)), CInt(f.FrameCalcY.Calc(-7)))
        Dim white = Color.White.ToArgb()
        ' The whole-frame image must show both curves.
        Using whole = CType(V.GetImage(), Bitmap)
            Assert.NotEqual(white, whole.GetPixel(onA.X, onA.Y).ToArgb())
            Assert.NotEqual(white, whole.GetPixel(onB.X, onB.Y).ToArgb())
        End Using
        ' GetImage with a graph id draws only that graph, so b's point stays white.
        Using one = CType(V.GetImage(ga), Bitmap)
            Assert.NotEqual(white, one.GetPixel(onA.X, onA.Y).ToArgb())
            Assert.Equal(white, one.GetPixel(onB.X, onB.Y).ToArgb())
        End Using
        ' The pixel checks halve the full-size coordinates, so the test takes the default image to
        ' be twice this size each way; alpha 255 means an opaque background.
        Using small = CType(V.GetImage(New Size(320, 240)), Bitmap)
            Assert.Equal(New Size(320, 240), small.Size)
            Assert.NotEqual(white, small.GetPixel(onA.X \ 2, onA.Y \ 2).ToArgb())
            Assert.Equal(white, small.GetPixel(empty.X \ 2, empty.Y \ 2).ToArgb())
            Assert.Equal(255, small.GetPixel(5, 5).A)
        End Using
        ' After a new frame becomes current, GetImage(ga) must still draw graph a at the positions
        ' of its own frame, read through f.
        V.Add(Storage("x*x"), Visor2DMultiGraph.FramePos.NewFrame, True)
        Using one = CType(V.GetImage(ga), Bitmap)
            Assert.NotEqual(white, one.GetPixel(CInt(f.FrameCalcX.Calc(3)), CInt(f.FrameCalcY.Calc(3))).ToArgb())
        End Using
    End Sub
End Class
