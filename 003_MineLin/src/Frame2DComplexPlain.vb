''' <summary>
''' The complex s-plane frame: X is the real part, Y the imaginary part, both on linear axes. It
''' shows the poles (crosses) and zeros (circles) that GraphOfVisor2DwSing graphs hold, on a
''' square range around the origin that holds them all.
''' </summary>
Public Class Frame2DComplexPlain
    Inherits Frame2DXYBase

    Public Sub New(ByVal FrameDimension As Rectangle, ByVal DataBmp As Bitmap)
        MyBase.New(FrameDimension, DataBmp)
    End Sub

    ''' <summary>Every singularity of the frame's graphs; ArraySings holds single ones and branches.</summary>
    Public Function Singularities() As Singularity()
        Dim found As New List(Of Singularity)
        Dim A(Me.intArrGraphs.Count - 1) As GraphOfVisor2D
        Me.intArrGraphs.Values.CopyTo(A, 0)
        For i As Integer = 0 To A.GetUpperBound(0)
            If TypeOf A(i) Is GraphOfVisor2DwSing Then
                For Each item As Object In CType(A(i), GraphOfVisor2DwSing).ArraySings
                    If TypeOf item Is Singularity Then found.Add(CType(item, Singularity)) Else found.AddRange(CType(item, Singularity()))
                Next
            End If
        Next i
        Return found.ToArray()
    End Function

    Public Overrides Sub SetRanges(ByVal Xmin As Single, ByVal Xmax As Single, ByVal Ymin As Single, ByVal Ymax As Single)
        Dim sings As Singularity() = Me.Singularities()
        If sings.Length = 0 Then
            MyBase.SetRanges(Xmin, Xmax, Ymin, Ymax)
        Else
            Dim extent As Single = 1
            For Each s As Singularity In sings
                extent = Math.Max(extent, Math.Max(Math.Abs(s.Real), Math.Abs(s.Imaginary)))
            Next
            MyBase.SetRanges(-1.25F * extent, 1.25F * extent, -1.25F * extent, 1.25F * extent)
        End If
    End Sub

    ''' <summary>
    ''' The axes, then a cross for each pole and a circle for each zero. A storage's curve has no
    ''' place in the s-plane, so the graphs' lines are not drawn.
    ''' </summary>
    Public Overrides Sub Redraw()
        For Each g As GraphOfVisor2D In Me.intArrGraphs.Values
            g.Show = GraphShow.None
        Next
        MyBase.Redraw()
        For Each s As Singularity In Me.Singularities()
            Dim p As New PointF(Me.intFrameCalcX.Calc(s.Real), Me.intFrameCalcY.Calc(s.Imaginary))
            Me.GUtil.DrawPoint(Me.PenValue, p, If(s.SingularitieType = SingType.Polo, GraphicUtilities.ETypeOfPoint.Cross, GraphicUtilities.ETypeOfPoint.Round), 8)
        Next
    End Sub
End Class
