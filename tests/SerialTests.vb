' L12: samples that arrive one at a time, drawn in a window of the last WindowSize samples.
Public Class SerialTests
    Inherits Visor2DFixture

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
        Assert.Equal(15.0F, f.FrameCalcX.Min)
        Assert.Equal(24.0F, f.FrameCalcX.Max)
        Using bmp = CType(V.GetImage(), Bitmap)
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
        g.Add(30.0F, True)
        V.Redraw()
        Dim ys = Curve(CType(g, GraphOfVisor2D)).Select(Function(p) Math.Round(p.Y, 2)).ToArray()
        Assert.Equal({1.0, 2.0, 3.0, 30.0}, ys)
    End Sub

    <Fact>
    Public Sub L12_AnArrayOfSamplesGoesInOneByOne()
        Dim g = NewSerial(4)
        CType(g, GraphOfVisor2DSerial).Add(New Single() {5, 6, 7, 8, 9}, True)
        V.Redraw()
        Assert.Equal({6.0, 7.0, 8.0, 9.0}, Curve(CType(g, GraphOfVisor2D)).Select(Function(p) Math.Round(p.Y, 2)).ToArray())
        Assert.Equal(5, CType(g, GraphOfVisor2DSerial).SampleCount)
    End Sub

    <Fact>
    Public Sub L12_APlainGraphTakesAnArrayOfSamplesAsOneLine()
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
