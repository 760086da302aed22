' L12: samples that arrive one at a time, drawn in a window of the last WindowSize samples.
Public Class SerialTests
    Inherits Visor2DFixture

    ''' <summary>
    ''' Every test starts here: it creates a serial-input frame and then a serial-input graph, and
    ''' sets the window size through the serial interface. The graph's window size limits how many
    ''' samples stay drawn.
    ''' </summary>
    Private Function NewSerial(ByVal size As Integer) As IGraphOfVisorSerial
        V.CreateNewFrame(Visor2DMultiGraph.TypeofFrame.SerialInput)
        V.CreateGraph(Visor2DMultiGraph.TypeOfGraph.SerialInput)
        Dim g = CType(V.CurrentGraph, IGraphOfVisorSerial)
        g.WindowSize = size
        Return g
    End Function

    <Fact>
    Public Sub L12_TheWindowMovesAndShowsTheLastSamples()
        Dim g = NewSerial(10)
        Assert.IsType(Of Frame2DXYSerial)(V.CurrentFrame)
        ' Twenty-five samples go into a window of 10, so only samples 15 to 24 remain. Point i
        ' therefore has X = 15 + i, the sample index, and Y = sin((15 + i) / 3).
        For n = 0 To 24
            g.Add(CSng(Math.Sin(n / 3.0)), True)
        Next
        V.Redraw()
        Dim pts = Curve(CType(g, GraphOfVisor2D))
        Assert.Equal(10, pts.Length)
        For i = 0 To 9
            Assert.Equal(15 + i, pts(i).X, 1)
            Assert.Equal(Math.Sin((15 + i) / 3.0), pts(i).Y, 2)
        Next
        Dim f = CType(V.CurrentFrame, IFrameXY)
        ' The frame's X range follows the window, from the oldest kept index to the newest.
        Assert.Equal(15.0F, f.FrameCalcX.Min)
        Assert.Equal(24.0F, f.FrameCalcX.Max)
        Using bmp = CType(V.GetImage(), Bitmap)
            ' Sample 20 is mapped to a pixel through the frame's X and Y calculators. A pixel that
            ' isn't white shows that the curve was actually drawn there.
            Dim p = New Point(CInt(f.FrameCalcX.Calc(20)), CInt(f.FrameCalcY.Calc(CSng(Math.Sin(20 / 3.0)))))
            Assert.NotEqual(Color.White.ToArgb(), bmp.GetPixel(p.X, p.Y).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub L12_AWiderValueRescalesTheSamplesAlreadyDrawn()
        Dim g = NewSerial(5)
        For Each s In {1.0F, 2.0F, 3.0F}
            g.Add(s, True)
        Next
        ' The value 30 lies far outside the earlier range of 1 to 3. The earlier samples must
        ' still read back as 1, 2 and 3 after the redraw.
        g.Add(30.0F, True)
        V.Redraw()
        Dim ys = Curve(CType(g, GraphOfVisor2D)).Select(Function(p) Math.Round(p.Y, 2)).ToArray()
        Assert.Equal({1.0, 2.0, 3.0, 30.0}, ys)
    End Sub

    <Fact>
    Public Sub L12_ImaginarySamplesGrowTheirOwnLine()
        Dim g = NewSerial(10)
        g.Add(0.0F, True)
        g.Add(5.0F, True)
        ' Samples added with False go to a separate line. ArrayLines(0) holds only these two
        ' points, and Curve(gr, True) reads them back as 2 and 3.
        g.Add(2.0F, False)
        g.Add(3.0F, False)
        V.Redraw()
        Dim gr = CType(g, GraphOfVisor2D)
        Assert.Equal(2, CType(gr.ArrayLines(0), PointF()).Length)
        Assert.Equal({2.0, 3.0}, Curve(gr, True).Select(Function(p) Math.Round(p.Y, 2)).ToArray())
    End Sub

    <Fact>
    Public Sub L12_AnArrayOfSamplesGoesInOneByOne()
        Dim g = NewSerial(4)
        ' Five samples go into a window of 4, one at a time. The first sample, 5, is pushed out,
        ' leaving 6 to 9.
        CType(g, GraphOfVisor2DSerial).Add(New Single() {5, 6, 7, 8, 9}, True)
        V.Redraw()
        Assert.Equal({6.0, 7.0, 8.0, 9.0}, Curve(CType(g, GraphOfVisor2D)).Select(Function(p) Math.Round(p.Y, 2)).ToArray())
    End Sub

    <Fact>
    Public Sub L12_APointAddsItsYAndARefusedWindowSizeKeepsTheWindow()
        Dim g = NewSerial(4)
        ' Only the Y of each point is used. X becomes the sample position, so 100 and 200 turn
        ' into 0 and 1.
        g.Add(New PointF(100, 2), True)
        g.Add(New PointF(200, 5), True)
        ' A window size of 0 throws, and the size stays at 4. The frame's X maximum is then 3, the
        ' last index of a four-sample window.
        Assert.Throws(Of Exception)(Sub() g.WindowSize = 0)
        Assert.Equal(4, g.WindowSize)
        V.Redraw()
        Assert.Equal({New PointF(0, 2), New PointF(1, 5)}, Curve(CType(g, GraphOfVisor2D)).Select(Function(p) New PointF(CSng(Math.Round(p.X, 2)), CSng(Math.Round(p.Y, 2)))).ToArray())
        Assert.Equal(3.0F, CType(V.CurrentFrame, IFrameXY).FrameCalcX.Max)
    End Sub

    <Fact>
    Public Sub L12_ASerialGraphIsRemovedAndItsFrameClearedOrRemoved()
        ' A non-serial frame is created first and must survive to the end. Each later step handles
        ' a serial frame in a different way: its graph is removed, the frame is cleared, or the
        ' frame is removed.
        V.Add(New Storage2DParseU With {.StrToParse = "x"}, True)
        Dim g = NewSerial(5)
        g.Add(1.0F, True)
        Assert.True(V.RemoveGraph(CType(g, GraphOfVisor2D).Id))
        Assert.Equal(0, V.CurrentFrame.ArrGraphs.Count)
        NewSerial(5).Add(2.0F, True)
        Dim serialFrame = V.CurrentFrame.Id
        V.ClearFrame(serialFrame)
        Assert.Equal(0, V.CurrentFrame.ArrGraphs.Count)
        NewSerial(5).Add(3.0F, True)
        Assert.True(V.RemoveFrame(V.CurrentFrame.Id))
        Assert.True(V.RemoveFrame(serialFrame))
        ' The first frame and the one whose graph was removed are left.
        Assert.Equal(2, V.FrameCount)
    End Sub

    <Fact>
    Public Sub L12_APlainGraphTakesAnArrayOfSamplesAsOneLine()
        ' The discrete X scale spreads 3 points over pixels 0 to 200. The Y scale maps 0 to 10
        ' onto 100 down to 0. Samples 0, 5 and 10 therefore land at (0,100), (100,50) and (200,0).
        Dim p As New GraphOfVisor2D(0, Pens.Black, SubGraphType.TReal)
        p.ScaleX = New BVScaleDiscrete
        p.ScaleX.Reset(0, 2, 0, 200)
        p.ScaleX.NumberOfPoints = 3
        p.ScaleY = New BVScale
        p.ScaleY.Reset(0, 10, 100, 0)
        p.Add(New Single() {0, 5, 10}, True)
        Dim line = CType(p.ArrayLines(0), PointF())
        Assert.Equal({New PointF(0, 100), New PointF(100, 50), New PointF(200, 0)}, line)
    End Sub
End Class
