''' <summary>
''' The frame for serial data: samples that arrive one at a time, drawn in a window of the last
''' WindowSize samples. Its axes follow the window: X runs over the numbers of the samples in
''' it, Y over the values seen.
''' </summary>
Public Class Frame2DXYSerial
    Inherits Frame2DXYBase

    Public Sub New(ByVal FrameDimension As Rectangle, ByVal DataBmp As Bitmap)
        MyBase.New(FrameDimension, DataBmp)
        ' The samples are placed by the used Y scale, so the Y axis keeps exactly its range.
        Me.intFrameCalcY.AutoAdjustScale = False
    End Sub

    Public Overrides Sub Redraw()
        Dim A(Me.intArrGraphs.Count - 1) As GraphOfVisor2D
        Me.intArrGraphs.Values.CopyTo(A, 0)
        For i As Integer = 0 To A.GetUpperBound(0)
            If TypeOf A(i) Is GraphOfVisor2DSerial AndAlso A(i).ArrayLines.Count > 0 Then
                Dim g As GraphOfVisor2DSerial = CType(A(i), GraphOfVisor2DSerial)
                Dim first As Integer = g.SampleCount - CType(g.ArrayLines(g.ArrayLines.Count - 1), PointF()).Length
                Me.intFrameCalcX.Reset(first, first + g.WindowSize - 1)
                Me.intFrameCalcY.Reset(g.ScaleY.Min, g.ScaleY.Max)
            End If
        Next i
        MyBase.Redraw()
    End Sub
End Class
