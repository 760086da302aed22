Imports System.Math

''' <summary>
''' Draws point markers, polylines and thumbnails on the Graphics given at construction or through
''' Graph.
''' </summary>
Public Class GraphicUtilities
    Enum EOrientation
        Vertical
        Horizontal
        Custom
    End Enum
    ''' <summary>
    ''' Selects the marker shape in DrawPoint and DrawPoints. Round, Rectangle and Cross each have
    ''' their own branch, and the four triangle values share the last branch.
    ''' </summary>
    Enum ETypeOfPoint
        Round
        Cross
        UpTriangle
        DownTriangle
        LeftTriangle
        RightTriangle
        Rectangle
    End Enum
    ''' <summary>
    ''' Chooses which Y value DrawRectangle uses as the cut-off edge of a vertical bar: Top uses
    ''' X2.Y, Bottom uses X1.Y, and Middle uses the average of the two.
    ''' </summary>
    Enum ETypeOfCutOff
        Top
        Middle
        Bottom
    End Enum
    ''' <summary>
    ''' Passed to DrawComplexLine as the joint style.
    ''' </summary>
    Enum ETypeOfComplexLine
        Lines
        Rectangles
        CuttedRectangles
    End Enum

    ''' <summary>
    ''' Used by the DrawPoint and DrawPoints overloads that take no pen. Only the constructors set
    ''' it.
    ''' </summary>
    Private penValue As System.Drawing.Pen
    ''' <summary>
    ''' Every drawing call targets this surface. Graph can replace it after construction, so one
    ''' instance can draw onto several surfaces in turn.
    ''' </summary>
    Private intGraph As System.Drawing.Graphics

    ''' <summary>
    ''' Keeps a reference to UsedGraph for all later drawing. Nothing in the class disposes it, so
    ''' the caller stays responsible for it.
    ''' </summary>
    Public Sub New(ByVal UsedGraph As System.Drawing.Graphics)
        intGraph = UsedGraph
        ' The default pen is black. The overloads without a pen argument use it.
        penValue = New System.Drawing.Pen(System.Drawing.Color.Black)
    End Sub
    ''' <summary>
    ''' The given pen is stored by reference. Later changes to its colour or width show up in the
    ''' pen-less overloads.
    ''' </summary>
    Public Sub New(ByVal UsedPen As System.Drawing.Pen, ByVal UsedGraph As System.Drawing.Graphics)
        penValue = UsedPen
        intGraph = UsedGraph
    End Sub
    ''' <summary>
    ''' Has no getter, so callers must keep their own reference to the current surface.
    ''' </summary>
    Public WriteOnly Property Graph() As System.Drawing.Graphics
        Set(ByVal Value As System.Drawing.Graphics)
            intGraph = Value
        End Set
    End Property
    ''' <summary>
    ''' Width is the marker's full size in the surface's units, and every shape is centred on
    ''' PointValue. Round, Rectangle and the triangles fit inside a Width by Width box, while Cross
    ''' reaches further out.
    ''' </summary>
    Public Overloads Sub DrawPoint(ByVal UsedPen As System.Drawing.Pen, ByVal PointValue As System.Drawing.PointF, ByVal TypeOfPoint As ETypeOfPoint, ByVal Width As Single)
        Dim Radio As Single
        ' Half the width centres round and square markers on the point. Width 6 spans X - 3 to X +
        ' 3.
        Radio = Width / 2
        If TypeOfPoint = ETypeOfPoint.Round Then
            ' DrawEllipse takes the top-left corner of the bounding box, so subtracting Radio from
            ' both coordinates centres the circle.
            intGraph.DrawEllipse(UsedPen, _
                PointValue.X - Radio, _
                PointValue.Y - Radio, _
                Width, Width)
        ElseIf TypeOfPoint = ETypeOfPoint.Rectangle Then
            intGraph.DrawRectangle(UsedPen, _
                PointValue.X - Radio, _
                PointValue.Y - Radio, _
                Width, Width)
        ElseIf TypeOfPoint = ETypeOfPoint.Cross Then
            ' Cross arms reach 0.8 * Width from the centre. Width 6 gives 4.8 each side, 9.6
            ' across, wider than a circle of the same width.
            Radio = Width * 0.8
            ' The first diagonal runs from top-left to bottom-right, and the next call draws the
            ' other diagonal, forming an X.
            intGraph.DrawLine(UsedPen, _
                PointValue.X - Radio, _
                PointValue.Y - Radio, _
                PointValue.X + Radio, _
                PointValue.Y + Radio)
            intGraph.DrawLine(UsedPen, _
                PointValue.X - Radio, _
                PointValue.Y + Radio, _
                PointValue.X + Radio, _
                PointValue.Y - Radio)
        Else
            ' DrawLines joins the three points without closing the figure, so two sides are drawn.
            Dim ArrP(2) As System.Drawing.PointF
            ' Screen Y grows downward, so the apex at Y - Radio points up.
            If TypeOfPoint = ETypeOfPoint.UpTriangle Then
                ' For point (10, 10) with Width 6, Radio is 3, so the vertices are (7, 13), (13,
                ' 13) and apex (10, 7).
                ArrP(0) = New System.Drawing.PointF(PointValue.X - Radio, PointValue.Y + Radio)
                ArrP(1) = New System.Drawing.PointF(PointValue.X + Radio, PointValue.Y + Radio)
                ArrP(2) = New System.Drawing.PointF(PointValue.X, PointValue.Y - Radio)
                intGraph.DrawLines(UsedPen, ArrP)
            ElseIf TypeOfPoint = ETypeOfPoint.RightTriangle Then
                ' The vertical edge sits at X - Radio and the apex at X + Radio on the centre
                ' line, so the marker points right.
                ArrP(0) = New System.Drawing.PointF(PointValue.X - Radio, PointValue.Y - Radio)
                ArrP(1) = New System.Drawing.PointF(PointValue.X - Radio, PointValue.Y + Radio)
                ArrP(2) = New System.Drawing.PointF(PointValue.X + Radio, PointValue.Y)
                intGraph.DrawLines(UsedPen, ArrP)
            ElseIf TypeOfPoint = ETypeOfPoint.LeftTriangle Then
                ' Mirror of RightTriangle: the apex is at X - Radio and the vertical edge is at X
                ' + Radio.
                ArrP(0) = New System.Drawing.PointF(PointValue.X - Radio, PointValue.Y)
                ArrP(1) = New System.Drawing.PointF(PointValue.X + Radio, PointValue.Y - Radio)
                ArrP(2) = New System.Drawing.PointF(PointValue.X + Radio, PointValue.Y + Radio)
                intGraph.DrawLines(UsedPen, ArrP)
            Else
                ' DownTriangle and any unlisted value fall here, with the apex at Y + Radio.
                ArrP(0) = New System.Drawing.PointF(PointValue.X - Radio, PointValue.Y - Radio)
                ArrP(1) = New System.Drawing.PointF(PointValue.X + Radio, PointValue.Y - Radio)
                ArrP(2) = New System.Drawing.PointF(PointValue.X, PointValue.Y + Radio)
                intGraph.DrawLines(UsedPen, ArrP)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The shapes match DrawPoint. An empty array has upper bound -1, so nothing is drawn.
    ''' </summary>
    Public Overloads Sub DrawPoints(ByVal UsedPen As System.Drawing.Pen, ByVal ArrP() As System.Drawing.PointF, ByVal TypeOfPoint As ETypeOfPoint, ByVal Width As Single)
        ' Radio is worked out once and reused for every point.
        Dim Radio As Single, I As Integer
        Radio = Width / 2
        ' The shape is tested once, and then one loop handles all points with that shape.
        If TypeOfPoint = ETypeOfPoint.Round Then
            For I = 0 To ArrP.GetUpperBound(0)
                intGraph.DrawEllipse(UsedPen, _
                                        ArrP(I).X - Radio, _
                                        ArrP(I).Y - Radio, _
                                        Width, Width)
            Next I
        ElseIf TypeOfPoint = ETypeOfPoint.Rectangle Then
            For I = 0 To ArrP.GetUpperBound(0)
                intGraph.DrawRectangle(UsedPen, _
                                        ArrP(I).X - Radio, _
                                        ArrP(I).Y - Radio, _
                                        Width, Width)
            Next I
        ElseIf TypeOfPoint = ETypeOfPoint.Cross Then
            ' Uses the same 0.8 factor as DrawPoint, so single and batched crosses match in size.
            Radio = Width * 0.8
            For I = 0 To ArrP.GetUpperBound(0)
                intGraph.DrawLine(UsedPen, _
                    ArrP(I).X - Radio, _
                    ArrP(I).Y - Radio, _
                    ArrP(I).X + Radio, _
                    ArrP(I).Y + Radio)
                intGraph.DrawLine(UsedPen, _
                    ArrP(I).X - Radio, _
                    ArrP(I).Y + Radio, _
                    ArrP(I).X + Radio, _
                    ArrP(I).Y - Radio)
            Next I
        Else
            ' One three-point buffer is reused for every marker and refilled before each DrawLines
            ' call.
            Dim ArrPoint(2) As System.Drawing.PointF, J As Integer
            If TypeOfPoint = ETypeOfPoint.UpTriangle Then
                For J = 0 To ArrP.GetUpperBound(0)
                    ArrPoint(0) = New System.Drawing.PointF(ArrP(J).X - Radio, ArrP(J).Y + Radio)
                    ArrPoint(1) = New System.Drawing.PointF(ArrP(J).X + Radio, ArrP(J).Y + Radio)
                    ArrPoint(2) = New System.Drawing.PointF(ArrP(J).X, ArrP(J).Y - Radio)
                    intGraph.DrawLines(UsedPen, ArrPoint)
                Next
            ElseIf TypeOfPoint = ETypeOfPoint.RightTriangle Then
                For J = 0 To ArrP.GetUpperBound(0)
                    ArrPoint(0) = New System.Drawing.PointF(ArrP(J).X - Radio, ArrP(J).Y - Radio)
                    ArrPoint(1) = New System.Drawing.PointF(ArrP(J).X - Radio, ArrP(J).Y + Radio)
                    ArrPoint(2) = New System.Drawing.PointF(ArrP(J).X + Radio, ArrP(J).Y)
                    intGraph.DrawLines(UsedPen, ArrPoint)
                Next
            ElseIf TypeOfPoint = ETypeOfPoint.LeftTriangle Then
                For J = 0 To ArrP.GetUpperBound(0)
                    ArrPoint(0) = New System.Drawing.PointF(ArrP(J).X - Radio, ArrP(J).Y)
                    ArrPoint(1) = New System.Drawing.PointF(ArrP(J).X + Radio, ArrP(J).Y - Radio)
                    ArrPoint(2) = New System.Drawing.PointF(ArrP(J).X + Radio, ArrP(J).Y + Radio)
                    intGraph.DrawLines(UsedPen, ArrPoint)
                Next
            Else
                For J = 0 To ArrP.GetUpperBound(0)
                    ArrPoint(0) = New System.Drawing.PointF(ArrP(J).X - Radio, ArrP(J).Y - Radio)
                    ArrPoint(1) = New System.Drawing.PointF(ArrP(J).X + Radio, ArrP(J).Y - Radio)
                    ArrPoint(2) = New System.Drawing.PointF(ArrP(J).X, ArrP(J).Y + Radio)
                    intGraph.DrawLines(UsedPen, ArrPoint)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns a new 48 by 48 bitmap, which the caller owns. masterImage is only read. A 96 by 48
    ''' source, for example, comes out squashed to half its width.
    ''' </summary>
    Public Function GenerateThumbnail48(ByVal masterImage As System.Drawing.Image, _
                        ByVal BackColor As System.Drawing.Color) As System.Drawing.Image
        Dim thumbImage As System.Drawing.Graphics
        ' 24 bpp has no alpha channel. The source is stretched to 48x48 without keeping its aspect
        ' ratio.
        Dim destination As New System.Drawing.Bitmap(48, 48, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        ' Graphics.FromImage points the following fill and draw calls at the new bitmap rather
        ' than at intGraph.
        thumbImage = System.Drawing.Graphics.FromImage(destination)
        ' The fill goes first so transparent parts of the source show BackColor.
        thumbImage.FillRectangle(New System.Drawing.SolidBrush(BackColor), _
           0, 0, 48, 48)
        ' Bicubic interpolation smooths the downscale, trading speed for quality.
        thumbImage.InterpolationMode = _
        Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        thumbImage.DrawImage(masterImage, 0, 0, 48, 48)
        ' Assigning to the function name sets the value returned.
        GenerateThumbnail48 = destination
    End Function
    'Overloaded versions
    Public Overloads Sub DrawPoint(ByVal PointValue As System.Drawing.PointF, ByVal TypeOfPoint As ETypeOfPoint, ByVal Width As Single)
        ' Delegates to the pen overload using the constructor's pen.
        DrawPoint(penValue, PointValue, TypeOfPoint, Width)
    End Sub
    Public Overloads Sub DrawPoints(ByVal ArrP() As System.Drawing.PointF, ByVal TypeOfPoint As ETypeOfPoint, ByVal Width As Single)
        ' Delegates to the pen overload using the constructor's pen.
        DrawPoints(penValue, ArrP, TypeOfPoint, Width)
    End Sub
    ''' <summary>
    ''' With two or more points, draws an open polyline through them in array order. The last point
    ''' is not joined back to the first.
    ''' </summary>
    Public Overloads Sub DrawLines(ByVal UsedPen As System.Drawing.Pen, ByVal ArrP() As System.Drawing.PointF)
        ' DrawLines needs at least two points, so a single point is drawn as a 0.1-pixel stub. An
        ' empty array fails at ArrP(0).
        If ArrP.GetUpperBound(0) > 0 Then
            intGraph.DrawLines(UsedPen, ArrP)
        Else
            intGraph.DrawLine(UsedPen, ArrP(0).X, ArrP(0).Y, ArrP(0).X + 0.1F, ArrP(0).Y + 0.1F)
        End If
    End Sub
    ''' <summary>
    ''' Draws the line following the same one-point rule as the other overload, then puts a
    ''' TypeOfPoint marker of the given Width on every vertex with the same pen.
    ''' </summary>
    Public Overloads Sub DrawLines(ByVal UsedPen As System.Drawing.Pen, ByVal ArrP() As System.Drawing.PointF, ByVal TypeOfPoint As ETypeOfPoint, ByVal Width As Single)
        If ArrP.GetUpperBound(0) > 0 Then
            intGraph.DrawLines(UsedPen, ArrP)
        Else
            intGraph.DrawLine(UsedPen, ArrP(0).X, ArrP(0).Y, ArrP(0).X + 0.1F, ArrP(0).Y + 0.1F)
        End If
        ' Markers are drawn after the line so they sit on top of it.
        DrawPoints(UsedPen, ArrP, TypeOfPoint, Width)
    End Sub
    ''' <summary>
    ''' The rectangle always starts at X1.X and is Abs(X1.X - X2.X) wide. Its other horizontal edge
    ''' is at Base, and Min and Abs let Base lie either above or below the cut-off.
    ''' </summary>
    Public Sub DrawRectangle(ByVal UsedPen As System.Drawing.Pen, _
                                        ByVal X1 As System.Drawing.PointF, _
                                        ByVal X2 As System.Drawing.PointF, _
                                        ByVal Base As Single, _
                                        ByVal IsVertical As Boolean, _
                                        ByVal Top As ETypeOfCutOff)
        ' A vertical rectangle runs from its cut-off height down to Base.
        If IsVertical Then
            ' Example: X1 = (10, 40), X2 = (20, 60) and Base 100 give MiddleY 50, so the rectangle
            ' is drawn at (10, 50) with width 10 and height 50.
            If Top = ETypeOfCutOff.Middle Then
                Dim MiddleY As Single
                MiddleY = 0.5F * (X2.Y + X1.Y)
                intGraph.DrawRectangle( _
                                            UsedPen, _
                                            X1.X, _
                                            Min(MiddleY, Base), _
                                            Abs(X1.X - X2.X), _
                                            Abs(Base - MiddleY))
            ElseIf Top = ETypeOfCutOff.Bottom Then
                ' With X1.Y = 40 and Base = 100, the top edge is at 40 and the height is 60.
                intGraph.DrawRectangle(UsedPen, X1.X, Min(X1.Y, Base), Abs(X1.X - X2.X), Abs(Base - X1.Y))
            ElseIf Top = ETypeOfCutOff.Top Then
                ' Same as Bottom, but with X2.Y as the cut-off height.
                intGraph.DrawRectangle(UsedPen, X1.X, Min(X2.Y, Base), Abs(X1.X - X2.X), Abs(Base - X2.Y))
            End If
        Else

        End If
    End Sub
    Public Sub DrawComplexLine(ByVal UsedPen As System.Drawing.Pen, _
                                ByVal ArrP() As System.Drawing.PointF, _
                                ByVal Base As Single, _
                                    ByVal TypeOfJoint As ETypeOfComplexLine, _
                                    ByVal Width As Single)
        ' Arrays with one point, or empty arrays with upper bound -1, fail this test and go to the
        ' Else branch.
        If ArrP.GetUpperBound(0) > 0 Then
            If TypeOfJoint = ETypeOfComplexLine.Lines Then

            ElseIf TypeOfJoint = ETypeOfComplexLine.CuttedRectangles Then

            ElseIf TypeOfJoint = ETypeOfComplexLine.Rectangles Then

            End If
        Else
            ' Pauses an attached debugger here, and nothing is drawn.
            System.Diagnostics.Debugger.Break()
        End If
    End Sub
End Class
