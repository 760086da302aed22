' Draws several data graphs on an XY frame. It maps data values to pixels through two axis
' calculators, one horizontal for X and one vertical for Y, and paints into an off-screen bitmap
' that Refresh, Paint, the preview methods and the clipboard copy from. The two rectangle setters
' keep the outer frame rectangle and the inner plotting rectangle in step, and push the pixel
' bounds into both calculators and every scale. Zoom, SetRanges and the graph-scale methods reset
' the value ranges of the calculators. Most changes clear wasRedrawed, so the next Refresh does a
' full Redraw instead of reusing the cached bitmap. Mouse handlers use the inverse mapping to turn
' pixel positions into data positions for two cursors.
Imports MineLin.GraphOfVisor2D

Public MustInherit Class Frame2DXYBase : Inherits Frame2DBase : Implements IFrameXY

    ''' <summary>
    ''' Vertical axis calculator. AutoScale, Scale and OrdOrigin read and write it directly, and its
    ''' SendMessage event is forwarded through RaiseMessage.
    ''' </summary>
    Protected WithEvents intFrameCalcY As IFrameAxisXY
    ''' <summary>
    ''' Horizontal axis calculator, built with AutoAdjustScale off. Zoom and UseGraphScale reset its
    ''' range, and mouse handlers call CalcInv on it to turn a pixel X into a data X.
    ''' </summary>
    Protected WithEvents intFrameCalcX As IFrameAxisXY
    ''' <summary>
    ''' X scale whose screen range runs from the plotting rectangle's left edge to its right edge.
    ''' CreateGraph(ScaleX, ScaleY) and UpdateGraph replace it with the caller's object.
    ''' </summary>
    Public intUsedScaleX As BVScaleDiscrete
    ''' <summary>
    ''' Y scale with ScreenMax set to the top pixel and ScreenMin to the bottom pixel, so larger
    ''' values are drawn higher on screen.
    ''' </summary>
    Public intUsedScaleY As BVScale

#Region " Properties - Propiedades "

    ''' <summary>
    ''' Returns the calculator object itself, so changes made through it affect this frame's
    ''' drawing.
    ''' </summary>
    ReadOnly Property FrameCalcX() As IFrameAxisXY Implements IFrameXY.FrameCalcX
        Get
            Return Me.intFrameCalcX
        End Get
    End Property

    ReadOnly Property FrameCalcY() As IFrameAxisXY Implements IFrameXY.FrameCalcY
        Get
            Return Me.intFrameCalcY
        End Get
    End Property


    ReadOnly Property UsedScaleX() As BVScaleDiscrete Implements IFrameXY.UsedScaleX
        Get
            Return Me.intUsedScaleX
        End Get
    End Property

    ReadOnly Property UsedScaleY() As BVScale Implements IFrameXY.UsedScaleY
        Get
            Return Me.intUsedScaleY
        End Get
    End Property

    Property XAxisType() As EAxisType Implements IFrameXY.XAxisType
        Get
            Return Me.intFrameCalcX.AxisType
        End Get
        Set(ByVal Value As EAxisType)
            ' The comparison means that assigning the current type again does not force a full
            ' redraw.
            If Not (Me.intFrameCalcX.AxisType = Value) Then
                Me.intFrameCalcX.AxisType = Value
                Me.wasRedrawed = False
            End If
        End Set
    End Property

    Property YAxisType() As EAxisType Implements IFrameXY.YAxisType
        Get
            Return Me.intFrameCalcY.AxisType
        End Get
        Set(ByVal Value As EAxisType)
            If Not (Me.intFrameCalcY.AxisType = Value) Then
                Me.intFrameCalcY.AxisType = Value
                Me.wasRedrawed = False
            End If
        End Set
    End Property


    Public Overrides Property FrameRectangle() As System.Drawing.Rectangle
        Get
            Return Me.RectWorld
        End Get

        Set(ByVal Value As System.Drawing.Rectangle)
            Me.RectWorld = Value

            ' The left margin is XLabelsWidth, the top and right margins are FrameBorders, and the
            ' bottom margin is YLabelsHeight. With XLabelsWidth 40, FrameBorders 10 and
            ' YLabelsHeight 20, a world rectangle of (0,0,400,300) gives (40,10,350,270), which
            ' has Right 390 and Bottom 280.
            Me.RectPoints = New Rectangle(Me.RectWorld.Left + XLabelsWidth, Me.RectWorld.Y + FrameBorders, Me.RectWorld.Width - FrameBorders - XLabelsWidth, Me.RectWorld.Height - YLabelsHeight - FrameBorders)
            ' The calculators receive the whole frame here, and the plotting rectangle in the
            ' DrawingRectangle setter.
            Me.intFrameCalcX.FrameRectangle = Me.RectWorld
            Me.intFrameCalcY.FrameRectangle = Me.RectWorld
            Me.intUsedScaleX.ScreenMax = Me.RectPoints.Right
            Me.intUsedScaleX.ScreenMin = Me.RectPoints.X
            Me.intUsedScaleY.ScreenMax = Me.RectPoints.Y
            Me.intUsedScaleY.ScreenMin = Me.RectPoints.Bottom

            ' The real and imaginary scales use the same inverted vertical mapping as the Y scale.
            Me.UsedScaleR.ScreenMax = Me.RectPoints.Y
            Me.UsedScaleR.ScreenMin = Me.RectPoints.Bottom
            Me.UsedScaleI.ScreenMax = Me.RectPoints.Y
            Me.UsedScaleI.ScreenMin = Me.RectPoints.Bottom

            Me.wasRedrawed = False
        End Set
    End Property

    ''' <summary>
    ''' This is the inverse of the FrameRectangle setter. The same margins are added back, so
    ''' (40,10,350,270) gives (0,0,400,300) again.
    ''' </summary>
    Public Overrides Property DrawingRectangle() As System.Drawing.Rectangle
        Get
            Return Me.RectPoints
        End Get

        Set(ByVal Value As System.Drawing.Rectangle)
            Me.RectPoints = Value
            Me.RectWorld = New Rectangle(Me.RectPoints.Left - XLabelsWidth, Me.RectPoints.Y - FrameBorders, Me.RectPoints.Width + FrameBorders + XLabelsWidth, Me.RectPoints.Height + YLabelsHeight + FrameBorders)
            Me.intFrameCalcX.DrawingRectangle = Me.RectPoints
            Me.intFrameCalcY.DrawingRectangle = Me.RectPoints
            Me.intUsedScaleX.ScreenMax = Me.RectPoints.Right
            Me.intUsedScaleX.ScreenMin = Me.RectPoints.X
            Me.intUsedScaleY.ScreenMax = Me.RectPoints.Y
            Me.intUsedScaleY.ScreenMin = Me.RectPoints.Bottom

            Me.UsedScaleR.ScreenMax = Me.RectPoints.Y
            Me.UsedScaleR.ScreenMin = Me.RectPoints.Bottom
            Me.UsedScaleI.ScreenMax = Me.RectPoints.Y
            Me.UsedScaleI.ScreenMin = Me.RectPoints.Bottom

            Me.wasRedrawed = False
        End Set
    End Property

    ''' <summary>
    ''' When set to True, the frame is resized to a square at the origin whose side is the smaller
    ''' of its width and height; 400x300 becomes 300x300. Setting it to False keeps the current
    ''' size.
    ''' </summary>
    Property IsSimetrical() As Boolean
        Get
            Return Me.intIsSimetrical
        End Get
        Set(ByVal Value As Boolean)
            Me.intIsSimetrical = Value
            If Value Then
                If Me.RectWorld.Height < Me.RectWorld.Width Then
                    ' Resize(Rectangle) also replaces the bitmap and the Graphics, so anything
                    ' drawn earlier is lost.
                    Me.Resize(New Rectangle(0, 0, Me.RectWorld.Height, Me.RectWorld.Height))
                Else
                    Me.Resize(New Rectangle(0, 0, Me.RectWorld.Width, Me.RectWorld.Width))
                End If
            End If
            Me.wasRedrawed = False
        End Set
    End Property


#Region " Methods for updating the system when the user changes the scale - Metodos para para actualizar el el sistema cuando el usuario modifica la escala "

    ''' <summary>
    ''' Auto scaling applies only to the vertical calculator; the X range changes only through Reset
    ''' calls.
    ''' </summary>
    Public Overrides Property AutoScale() As Boolean
        Get
            Return Me.intFrameCalcY.AutoScale
        End Get

        Set(ByVal Value As Boolean)
            Me.intFrameCalcY.AutoScale = Value
            Me.wasRedrawed = False
        End Set
    End Property

    ''' <summary>
    ''' The value is the Y calculator's normalized scale; X has no counterpart here.
    ''' </summary>
    Public Overrides Property Scale() As Single
        Get
            Return Me.intFrameCalcY.ScaleNormalized
        End Get

        Set(ByVal Value As Single)
            Me.intFrameCalcY.ScaleNormalized = Value
            Me.wasRedrawed = False
        End Set
    End Property


    Public Overrides Property OrdOrigin() As Single
        Get
            Return Me.intFrameCalcY.OrdOriginNormalized
        End Get

        Set(ByVal Value As Single)
            Me.intFrameCalcY.OrdOriginNormalized = Value
            Me.wasRedrawed = False
        End Set
    End Property

#End Region

#Region " Methods for updating Cursors - Metodos para para actualizar Cursors "

#Region " Metodos de Ajuste - Adjustment Methods "

    ''' <summary>
    ''' Before resetting, the current ranges are saved as (minX, minY, spanX, spanY) so that
    ''' Zoom(EZoomBack.Previous) can restore them. The corners may come in any order and are sorted
    ''' so that Reset always gets the smaller value first.
    ''' </summary>
    Public Overrides Sub Zoom(ByVal Corner1 As PointF, ByVal Corner2 As PointF)
        Me.intZoomPreviousRect = New RectangleF(Me.intFrameCalcX.Min, Me.intFrameCalcY.Min, Me.intFrameCalcX.GetDY, Me.intFrameCalcY.GetDY)
        If Corner1.X < Corner2.X Then : Me.intFrameCalcX.Reset(Corner1.X, Corner2.X)
        Else : Me.intFrameCalcX.Reset(Corner2.X, Corner1.X) : End If
        If Corner1.Y < Corner2.Y Then : Me.intFrameCalcY.Reset(Corner1.Y, Corner2.Y)
        Else : Me.intFrameCalcY.Reset(Corner2.Y, Corner1.Y) : End If
        Me.wasRedrawed = False
    End Sub

    ''' <summary>
    ''' A rectangle with a negative width or height is handled by swapping its edges, so each
    ''' calculator still gets min before max.
    ''' </summary>
    Public Overrides Sub Zoom(ByVal Rect As RectangleF)
        Me.intZoomPreviousRect = New RectangleF(Me.intFrameCalcX.Min, Me.intFrameCalcY.Min, Me.intFrameCalcX.GetDY, Me.intFrameCalcY.GetDY)
        If Rect.Left < Rect.Right Then : Me.intFrameCalcX.Reset(Rect.Left, Rect.Right)
        Else : Me.intFrameCalcX.Reset(Rect.Right, Rect.Left) : End If
        If Rect.Top < Rect.Bottom Then : Me.intFrameCalcY.Reset(Rect.Top, Rect.Bottom)
        Else : Me.intFrameCalcY.Reset(Rect.Bottom, Rect.Top) : End If
        Me.wasRedrawed = False
    End Sub

    ''' <summary>
    ''' Scales the span of each axis by factor around Center, given in data units. With an X span of
    ''' 10, a factor of 0.5 and Center.X 3, the half span is 2.5 and the new X range is 0.5 to 5.5.
    ''' A factor below 1 zooms in and a factor above 1 zooms out.
    ''' </summary>
    Public Overrides Sub Zoom(ByVal factor As Single, ByVal Center As PointF)
        Dim tmp As Single
        Dim tmp1 As Single
        Dim tmp2 As Single

        Me.intZoomPreviousRect = New RectangleF(Me.intFrameCalcX.Min, Me.intFrameCalcY.Min, Me.intFrameCalcX.GetDY, Me.intFrameCalcY.GetDY)

        tmp = Me.intFrameCalcX.GetDY
        tmp = tmp * factor * 0.5
        tmp1 = Center.X - tmp
        tmp2 = Center.X + tmp
        Me.intFrameCalcX.Reset(tmp1, tmp2)

        tmp = Me.intFrameCalcY.GetDY
        tmp = tmp * factor * 0.5
        tmp1 = Center.Y - tmp
        tmp2 = Center.Y + tmp
        Me.intFrameCalcY.Reset(tmp1, tmp2)

        Me.wasRedrawed = False
    End Sub

    ''' <summary>
    ''' Previous restores only the single rectangle saved by the last Zoom, because each zoom
    ''' overwrites it. Full restores the rectangle recorded by SetRanges, UseGraphScale or
    ''' UpdateGraphScale. Any other value only marks the frame for redraw. For a RectangleF, Top is
    ''' the minimum and Bottom is Y plus Height.
    ''' </summary>
    Public Overrides Sub Zoom(ByVal Back As EZoomBack)
        If Back = EZoomBack.Previous Then
            Me.intFrameCalcX.Reset(Me.intZoomPreviousRect.Left, Me.intZoomPreviousRect.Right)
            Me.intFrameCalcY.Reset(Me.intZoomPreviousRect.Top, Me.intZoomPreviousRect.Bottom)
        ElseIf Back = EZoomBack.Full Then
            Me.intFrameCalcX.Reset(Me.intZoomInitialRect.Left, Me.intZoomInitialRect.Right)
            Me.intFrameCalcY.Reset(Me.intZoomInitialRect.Top, Me.intZoomInitialRect.Bottom)
        End If
        Me.wasRedrawed = False
    End Sub

#End Region

#End Region

#End Region

#Region " Class Construction and Destruction - Construcción y destrucción de la Clase "

    ''' <summary>
    ''' Order matters here. The scales must exist before FrameRectangle is assigned, because its
    ''' setter writes into them. The calculators are built after CreateDrawingObjects, because they
    ''' take the pen, font, brush and colours it creates.
    ''' </summary>
    Sub New(ByVal FrameDimension As Rectangle, ByVal DataBmp As Bitmap)
        MyBase.New(FrameDimension)
        Me.FrameManaged = EFrameCreation.External

        Me.intUsedScaleX = New BVScaleDiscrete()
        Me.intUsedScaleY = New BVScale()

        Me.intUsedScaleR = Me.intUsedScaleY.Clone
        Me.intUsedScaleI = Me.intUsedScaleY.Clone

        Me.BmpValues = DataBmp

        Me.intGraph = Graphics.FromImage(Me.BmpValues)
        ' SourceCopy makes drawn pixels replace the bitmap's pixels, alpha included, instead of
        ' blending with them.
        Me.intGraph.CompositingMode = Drawing2D.CompositingMode.SourceCopy

        Me.CreateDrawingObjects()
        Me.PenAxis.DashStyle = Drawing2D.DashStyle.Dash

        Me.intFrameCalcX = New BVFrameCalcXYNew(FrameDimension, Me.intGraph, Me.PenAxis, Me.drawFont, Me.drawBrush, Me.BVArrayColor)
        Me.intFrameCalcY = New BVFrameCalcXYNew(FrameDimension, Me.intGraph, Me.PenAxis, Me.drawFont, Me.drawBrush, Me.BVArrayColor)
        intFrameCalcX.AutoAdjustScale = False
        intFrameCalcY.AutoAdjustScale = True
        Me.intFrameCalcX.IsHorizontal = True
        Me.intFrameCalcY.IsHorizontal = False

        ' Assigning the property runs its setter, which fills RectPoints and gives every scale and
        ' calculator its first pixel bounds.
        Me.FrameRectangle = FrameDimension

        AddHandler Me.intFrameCalcY.SendMessage, AddressOf RaiseMessage
        AddHandler Me.intFrameCalcX.SendMessage, AddressOf RaiseMessage

    End Sub

    ''' <summary>
    ''' Sets the disposing state first, detaches the message handlers before dropping the
    ''' calculators, then disposes the GDI objects, including the bitmap that the constructor's
    ''' caller passed in.
    ''' </summary>
    Sub Dispose()
        Me.EngineState = EEngineState.EDisposing

        RemoveHandler Me.intFrameCalcY.SendMessage, AddressOf RaiseMessage
        RemoveHandler Me.intFrameCalcX.SendMessage, AddressOf RaiseMessage

        Me.intFrameCalcX = Nothing
        Me.intFrameCalcY = Nothing

        Me.intUsedScaleX = Nothing
        Me.intUsedScaleY = Nothing
        Me.intUsedScaleR = Nothing
        Me.intUsedScaleI = Nothing

        Me.GUtil = Nothing

        Me.intGraph.Dispose()
        Me.BmpValues.Dispose()
        Me.PenAxis.Dispose()
        Me.PenValue.Dispose()
        Me.drawFont.Dispose()
        Me.drawBrush.Dispose()
        Me.BVArrayColor = Nothing

        MyBase.Dispose()
    End Sub

#End Region

#Region " Methods for Computing - Metodos para el Cálculo "

#Region " Drawing Support Methods - Metodos de Soporte para el Dibujo "

    ''' <summary>
    ''' Resets both calculators and records these ranges as the target for Zoom(Full). Switching to
    ''' EReady is required because RefreshValues draws only in EReady or EWaitingForData. Since
    ''' wasRedrawed is now False, the Refresh call performs a full Redraw.
    ''' </summary>
    Public Overrides Sub SetRanges(ByVal Xmin As Single, ByVal Xmax As Single, ByVal Ymin As Single, ByVal Ymax As Single) Implements IFrameXY.SetRanges
        Me.intFrameCalcX.Reset(Xmin, Xmax)
        Me.intFrameCalcY.Reset(Ymin, Ymax)
        Me.intZoomInitialRect = New RectangleF(Xmin, Ymin, Xmax - Xmin, Ymax - Ymin)
        Me.EngineState = EEngineState.EReady
        Me.wasRedrawed = False
        Me.Refresh()
    End Sub

    Public Overrides Function Calc(ByVal s As ComplexUndefinied) As ComplexUndefinied
        ' The real part goes through the X calculator and the imaginary part through the Y
        ' calculator, the forward direction of the CalcInv mapping used for mouse pixels.
        Return New ComplexUndefinied(Me.intFrameCalcX.Calc(s.real), Me.intFrameCalcY.Calc(s.imaginario))
    End Function

    Public Overrides Function Calc(ByVal p As PointF) As PointF
        Return New PointF(Me.intFrameCalcX.Calc(p.X), Me.intFrameCalcY.Calc(p.Y))
    End Function

    ''' <summary>
    ''' Removes every graph and the current selection; the Add methods then find no graph to fall
    ''' back on.
    ''' </summary>
    Public Overrides Sub Clear()
        Me.intArrGraphs.Clear()
        Me.intCurrentGraph = Nothing
        GC.Collect()
    End Sub

#End Region

#Region " Methods for working with the internal Array of Graphs - Metodos para para manejar el Arreglo Interno de Graficas "

    Public Function CreateGraph(ByVal ScaleX As BVScaleDiscrete, ByVal ScaleY As BVScale) As Integer
        Me.intCurrentGraph = New GraphOfVisor2D(0, PenValue, SubGraphType.TReal)
        Me.intCurrentGraph.ScaleX = ScaleX
        Me.intCurrentGraph.ScaleY = ScaleY
        Me.intCurrentGraph.ScaleUsage = GraphOfVisor2D.EGraphCreation.ExternalScale
        Me.intUsedScaleX = ScaleX
        Me.intUsedScaleY = ScaleY
        Me.intUsedScaleR = Me.intUsedScaleY
        Me.intUsedScaleI = Me.intUsedScaleY
        Me.intArrGraphs.Add(Me.intCurrentGraph.Id, Me.intCurrentGraph)
        Return Me.intCurrentGraph.Id
    End Function

    ''' <summary>
    ''' Builds a graph on the frame's current scales, stores it under its Id and makes it current.
    ''' </summary>
    Public Function CreateGraph() As Integer
        Me.intCreateGraph()
        Me.intArrGraphs.Add(Me.intCurrentGraph.Id, Me.intCurrentGraph)
        Return Me.intCurrentGraph.Id
    End Function

    Protected Sub intCreateGraph()
        Me.intCurrentGraph = New GraphOfVisor2D(0, PenValue, SubGraphType.TReal)
        Me.intCurrentGraph.ScaleX = Me.intUsedScaleX
        Me.intCurrentGraph.ScaleY = Me.intUsedScaleY
        ' InternalScale marks the scales as the frame's own, unlike the ExternalScale case in
        ' CreateGraph(ScaleX, ScaleY).
        Me.intCurrentGraph.ScaleUsage = GraphOfVisor2D.EGraphCreation.InternalScale
    End Sub

    Protected Sub intCreateGraph(ByVal TypeofGraph As Integer)
        Debugger.Break()
    End Sub

    ''' <summary>
    ''' Makes a graph current. With no current graph it takes the first value in the collection's
    ''' order, or creates one if the collection is empty. Otherwise it switches only when the Id
    ''' differs, and GraphById yields Nothing for an unknown Id.
    ''' </summary>
    Protected Sub GetGraph(ByVal GraphId As Integer)
        If Me.intCurrentGraph Is Nothing Then
            If Me.intArrGraphs.Count > 0 Then
                Dim v(Me.intArrGraphs.Count - 1) As GraphOfVisor2D
                Me.intArrGraphs.Values.CopyTo(v, 0)
                Me.intCurrentGraph = v(0)
            Else
                Debugger.Break()
                Me.CreateGraph()
            End If
        ElseIf Not (Me.intCurrentGraph.Id = GraphId) Then
            Me.intCurrentGraph = Me.GraphById(GraphId)
        End If
    End Sub

    ''' <summary>
    ''' The graph with this Id, whatever key it is stored under (the visor keys its graphs by
    ''' storage id), or Nothing.
    ''' </summary>
    Public Function GraphById(ByVal GraphId As Integer) As GraphOfVisor2D
        ' Scans a copy of the values and compares each Id, so the search is linear. With an empty
        ' collection the array has upper bound -1, the loop does not run and the result is
        ' Nothing.
        Dim A(Me.intArrGraphs.Count - 1) As GraphOfVisor2D
        Me.intArrGraphs.Values.CopyTo(A, 0)
        For i As Integer = 0 To A.GetUpperBound(0)
            If A(i).Id = GraphId Then Return A(i)
        Next i
        Return Nothing
    End Function

    ''' <summary>
    ''' Makes the stored graph current and replaces the frame's used X and Y scales. The graph's own
    ''' ScaleX and ScaleY are left as they are, and the same object is stored again under its Id.
    ''' Returns False for an unknown Id without changing anything.
    ''' </summary>
    Public Function UpdateGraph(ByVal GraphId As Integer, ByVal ScaleX As BVScaleDiscrete, ByVal ScaleY As BVScale) As Boolean
        If Me.intArrGraphs.Contains(GraphId) Then
            Me.intCurrentGraph = CType(Me.intArrGraphs.Item(GraphId), GraphOfVisor2D)
            Me.intUsedScaleX = ScaleX
            Me.intUsedScaleY = ScaleY
            Me.intArrGraphs.UpdateValue(Me.intCurrentGraph.Id, Me.intCurrentGraph)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Acts only when GraphId differs from the current graph's Id, so intCurrentGraph must already
    ''' be set. It then resets both calculators to the graph's scale Min and Max and records that
    ''' range as the new Zoom(Full) target.
    ''' </summary>
    Public Sub UseGraphScale(ByVal GraphId As Integer)
        If Not (Me.intCurrentGraph.Id = GraphId) Then
            If Me.intArrGraphs.Contains(GraphId) Then
                Me.intCurrentGraph = CType(Me.intArrGraphs.Item(GraphId), GraphOfVisor2D)
                Me.intFrameCalcX.Reset(Me.intCurrentGraph.ScaleX.Min, Me.intCurrentGraph.ScaleX.Max)
                Me.intFrameCalcY.Reset(Me.intCurrentGraph.ScaleY.Min, Me.intCurrentGraph.ScaleY.Max)
                Me.intZoomInitialRect.Y = Me.intFrameCalcY.Min
                Me.intZoomInitialRect.Height = Me.intFrameCalcY.GetDY
                Me.intZoomInitialRect.X = Me.intFrameCalcX.Min
                Me.intZoomInitialRect.Width = Me.intFrameCalcX.GetDY
            Else
                Debugger.Break()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates only the Y range and the Y part of the Zoom(Full) rectangle from the current graph,
    ''' so any X zoom is kept.
    ''' </summary>
    Public Sub UpdateGraphScale()
        Me.intFrameCalcY.Reset(Me.intCurrentGraph.ScaleY.Min, Me.intCurrentGraph.ScaleY.Max)
        Me.intZoomInitialRect.Y = Me.intFrameCalcY.Min
        Me.intZoomInitialRect.Height = Me.intFrameCalcY.GetDY
    End Sub

#End Region

#Region " Methods for Adding Data to the current Graph - Metodos para para anadir datos a la Grafica actual "

    ''' <summary>
    ''' Falls back to Item(0) when no graph is current. The points are appended to the current
    ''' graph, then UseGraphScale and a full redraw follow.
    ''' </summary>
    Public Sub Add(ByVal v() As PointF)
        If Me.intCurrentGraph Is Nothing Then
            If Me.intArrGraphs.Count > 0 Then
                Me.intCurrentGraph = CType(Me.intArrGraphs.Item(0), GraphOfVisor2D)
            Else
                Debugger.Break()
            End If
        End If

        Me.intCurrentGraph.Add(v, True)
        Me.UseGraphScale(Me.intCurrentGraph.Id)
        Me.wasRedrawed = False
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Each sample's index becomes its X value. Feeding the values through RetrieveScale first lets
    ''' the Y scale take in the new data before the points are converted. An empty array gives upper
    ''' bound -1, so u has no elements.
    ''' </summary>
    Public Sub Add(ByVal v() As Single)
        If Me.intCurrentGraph Is Nothing Then
            If Me.intArrGraphs.Count > 0 Then
                Debugger.Break()
                Me.intCurrentGraph = CType(Me.intArrGraphs.Item(0), GraphOfVisor2D)
            Else
                Debugger.Break()
            End If
        End If
        Dim u(v.GetUpperBound(0)) As PointF

        Me.RetrieveScale(v)
        Me.ConstructVectorFromSingle(v, u)
        Me.intCurrentGraph.Add(u, True)
        ' The calculator's Y range is pulled from the graph's Y scale only after that scale has
        ' seen the new data.
        Me.UpdateGraphScale()
        Me.intArrGraphs.UpdateValue(Me.intCurrentGraph.Id, Me.intCurrentGraph, True)
        Me.wasRedrawed = False
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Dest must have at least as many elements as Orig. Because arrays are reference types, the
    ''' writes reach the caller's array even though it is passed ByVal. For Orig {2, 5}, Dest
    ''' becomes (ScaleX.Calc(0), ScaleY.Calc(2)) and (ScaleX.Calc(1), ScaleY.Calc(5)).
    ''' </summary>
    Protected Sub ConstructVectorFromSingle(ByVal Orig() As Single, ByVal Dest() As PointF)
        Dim Index As Integer
        For Index = 0 To Orig.GetUpperBound(0)
            Dest(Index).Y = Me.intCurrentGraph.ScaleY.Calc(Orig(Index))
            Dest(Index).X = Me.intCurrentGraph.ScaleX.Calc(Index)
        Next
    End Sub

    ''' <summary>
    ''' Passes every value to the graph's Y scale through StorageMax, one call per sample, in array
    ''' order.
    ''' </summary>
    Protected Sub RetrieveScale(ByVal s() As Single)
        Dim Index As Integer
        For Index = 0 To s.GetUpperBound(0)
            Me.intCurrentGraph.ScaleY.StorageMax(s(Index))
        Next
    End Sub

#End Region

#Region " Methods for the manipulation of Cursors - Metodos para la manipulacion de los Cursores "

    ''' <summary>
    ''' Dragging with the left button moves cursor 1 and dragging with the right button moves cursor
    ''' 2, both converted to data units. Moves with any other button, or with no button, are
    ''' ignored.
    ''' </summary>
    Public Overrides Sub OnRenderControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RenderControl.MouseMove
        If e.Button = MouseButtons.Left Then
            Me.Cursor1Position.X = Me.intFrameCalcX.CalcInv(e.X)
            Me.Cursor1Position.Y = Me.intFrameCalcY.CalcInv(e.Y)
        ElseIf e.Button = MouseButtons.Right Then
            Me.Cursor2Position.X = Me.intFrameCalcX.CalcInv(e.X)
            Me.Cursor2Position.Y = Me.intFrameCalcY.CalcInv(e.Y)
        End If
    End Sub

    ''' <summary>
    ''' The press sets the same cursor as the drag, so a click alone also places a cursor.
    ''' </summary>
    Public Overrides Sub OnRenderControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RenderControl.MouseDown
        If e.Button = MouseButtons.Left Then
            Me.Cursor1Position.X = Me.intFrameCalcX.CalcInv(e.X)
            Me.Cursor1Position.Y = Me.intFrameCalcY.CalcInv(e.Y)
        ElseIf e.Button = MouseButtons.Right Then
            Me.Cursor2Position.X = Me.intFrameCalcX.CalcInv(e.X)
            Me.Cursor2Position.Y = Me.intFrameCalcY.CalcInv(e.Y)
        End If
    End Sub

    ''' <summary>
    ''' The release stores the final position in the same way.
    ''' </summary>
    Public Overrides Sub OnRenderControl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RenderControl.MouseUp
        If e.Button = MouseButtons.Left Then
            Me.Cursor1Position.X = Me.intFrameCalcX.CalcInv(e.X)
            Me.Cursor1Position.Y = Me.intFrameCalcY.CalcInv(e.Y)
        ElseIf e.Button = MouseButtons.Right Then
            Me.Cursor2Position.X = Me.intFrameCalcX.CalcInv(e.X)
            Me.Cursor2Position.Y = Me.intFrameCalcY.CalcInv(e.Y)
        End If
    End Sub



#End Region

#Region " Redrawing Methods - Metodos de Redibujo "

    ''' <summary>
    ''' Checks by the key the graph is stored under, which CreateGraph sets to the graph's Id.
    ''' </summary>
    Function ContainsGraph(ByVal IdValue As Integer) As Boolean
        Return Me.intArrGraphs.Contains(IdValue)
    End Function

    ''' <summary>
    ''' Removing a graph does not clear intCurrentGraph when that graph is current, and no redraw is
    ''' requested.
    ''' </summary>
    Function RemoveGraph(ByVal IdValue As Integer) As Boolean
        If Me.intArrGraphs.Contains(IdValue) Then
            Me.intArrGraphs.Remove(IdValue)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The getter needs a current graph. The setter changes the selection only for an Id that is
    ''' already stored.
    ''' </summary>
    Public Property CurrentGraph() As Integer
        Get
            Return Me.intCurrentGraph.Id
        End Get
        Set(ByVal Value As Integer)
            If Me.intArrGraphs.Contains(Value) Then
                Me.intCurrentGraph = CType(Me.intArrGraphs.Item(Value), GraphOfVisor2D)
            Else
                Debugger.Break()
            End If
        End Set
    End Property

    Public Property Graph() As GraphOfVisor2D
        Get
            ' Returns the current graph, which is Nothing when none is selected.
            If Not (Me.intCurrentGraph Is Nothing) Then
                Return Me.intCurrentGraph
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As GraphOfVisor2D)
            Me.intCurrentGraph = Value
        End Set
    End Property

    Public ReadOnly Property GraphCount() As Integer
        Get
            Return Me.intArrGraphs.Count
        End Get
    End Property

    ''' <summary>
    ''' On the first missing pen, font or brush, it sets the error state and returns False, and
    ''' RefreshScale then skips clearing and drawing the axes.
    ''' </summary>
    Protected Overloads Function CheckObjects() As Boolean
        If Me.PenAxis Is Nothing Then Me.EngineState = EEngineState.EError : Return False
        If Me.PenValue Is Nothing Then Me.EngineState = EEngineState.EError : Return False
        If Me.drawFont Is Nothing Then Me.EngineState = EEngineState.EError : Return False
        If Me.drawBrush Is Nothing Then Me.EngineState = EEngineState.EError : Return False
        Return True
    End Function

    ''' <summary>
    ''' Axes and labels are drawn with the clip set to the whole frame, so they can fill the
    ''' margins. Values are drawn with the clip set to the plotting rectangle, so lines outside the
    ''' range do not cover the labels.
    ''' </summary>
    Public Overrides Sub Redraw()
        'Redibuja Completa la Grafica
        Me.intGraph.Clip = New Region(Me.RectWorld)
        Me.RefreshScale()
        Me.intGraph.Clip = New Region(Me.RectPoints)
        Me.RefreshValues()
        Me.wasRedrawed = True
        ' Only a frame that manages its own control refreshes it here; the constructor marks this
        ' one External.
        If Me.FrameManaged = Frame2DBase.EFrameCreation.Internal Then Me.RenderControl.Refresh()
    End Sub

    Public Overrides Sub Refresh()
        ' The cached bitmap is copied only when a target Graphics exists and nothing has changed;
        ' otherwise a full Redraw rebuilds it.
        If Not (Me.intGraphCtl Is Nothing) And Me.wasRedrawed Then
            Me.intGraphCtl.DrawImage(Me.BmpValues, 0, 0)
        Else
            Me.Redraw()
        End If
    End Sub

    Private Sub RefreshScale()
        If Me.CheckObjects Then
            ' Clear fills only the current clip, which Redraw has just set to the world rectangle.
            Me.intGraph.Clear(Me.BVArrayColor(BV2DColors.CImageBack))
            Me.intFrameCalcX.Draw()
            Me.intFrameCalcY.Draw()
        End If
    End Sub

    ''' <summary>
    ''' The state guard, together with the busy state during the loop, keeps drawing from starting
    ''' unless the engine is ready or waiting for data. Each graph becomes current while it is
    ''' drawn, so afterwards intCurrentGraph is the last graph in the collection. Show selects the
    ''' real lines, the imaginary lines or both, and each polyline is drawn separately.
    ''' </summary>
    Private Sub RefreshValues()
        Dim v() As GraphOfVisor2D
        Dim Index As Integer

        If Me.EngineState = EEngineState.EReady Or Me.EngineState = EEngineState.EWaitingForData Then
            Me.EngineState = EEngineState.EBusy
            ReDim v(Me.intArrGraphs.Count - 1)
            Me.intArrGraphs.Values.CopyTo(v, 0)

            For Index = 0 To v.GetUpperBound(0)
                Me.intCurrentGraph = v(Index)
                ' The frame's pen is replaced by the graph's own pen, which DrawValues then uses.
                Me.PenValue = Me.intCurrentGraph.intPen

                If Me.intCurrentGraph.Show = GraphShow.Real Or Me.intCurrentGraph.Show = GraphShow.Both Then
                    Dim ArrP() As PointF
                    For Each ArrP In Me.intCurrentGraph.ArrayLines
                        Me.DrawValues(ArrP)
                    Next
                End If
                If Me.intCurrentGraph.Show = GraphShow.Imaginary Or Me.intCurrentGraph.Show = GraphShow.Both Then
                    Dim ArrP() As PointF
                    For Each ArrP In Me.intCurrentGraph.ArrayLinesI
                        Me.DrawValues(ArrP)
                    Next
                End If


            Next
            Me.EngineState = EEngineState.EReady
        End If
        ' The control is refreshed even when the state guard skipped drawing.
        If Not (Me.RenderControl Is Nothing) Then Me.RenderControl.Refresh()
    End Sub

    ''' <summary>
    ''' Solid draws lines only, and SolidWithCalculatedPoints adds round markers. Any other line
    ''' type draws markers only. A marker is pen width plus 2, so a 1-pixel pen gives a 3-pixel
    ''' marker.
    ''' </summary>
    Protected Sub DrawValues(ByVal ArrP() As PointF)
        If Me.intCurrentGraph.LineType = TypeOfVisorLine.Solid Then
            Me.GUtil.DrawLines(Me.PenValue, ArrP)
        ElseIf Me.intCurrentGraph.LineType = TypeOfVisorLine.SolidWithCalculatedPoints Then
            Me.GUtil.DrawLines(Me.PenValue, ArrP, GraphicUtilities.ETypeOfPoint.Round, Me.PenValue.Width + 2)
        Else
            Me.GUtil.DrawPoints(Me.PenValue, ArrP, GraphicUtilities.ETypeOfPoint.Round, Me.PenValue.Width + 2)
        End If
    End Sub

    ''' <summary>
    ''' Scales pixel positions in place, measured from the plotting origin: X from XLabelsWidth and
    ''' Y from FrameBorders. With XLabelsWidth 40 and a factor of 2, X 50 becomes 60.
    ''' </summary>
    Protected Sub ResizePoints(ByVal v() As PointF, ByVal ScaleFactorX As Single, ByVal ScaleFactorY As Single)
        Dim Index As Integer
        For Index = 0 To v.GetUpperBound(0)
            v(Index).X = ((v(Index).X - XLabelsWidth) * ScaleFactorX) + XLabelsWidth
            v(Index).Y = ((v(Index).Y - FrameBorders) * ScaleFactorY) + FrameBorders
        Next
    End Sub

    ''' <summary>
    ''' The old world size is captured before FrameRectangle changes and divided into the new size
    ''' afterwards; a width going from 400 to 800 gives FactorX 2. A new bitmap and Graphics replace
    ''' the old ones and are given to both calculators and to GUtil. Only ArrayLines(0) of the
    ''' current graph is rescaled.
    ''' </summary>
    Protected Overloads Sub Resize()
        Dim FactorX As Single = Me.RectWorld.Width
        Dim FactorY As Single = Me.RectWorld.Height
        Me.FrameRectangle = New Rectangle(0, 0, Me.RenderControl.Width, Me.RenderControl.Height)
        FactorX = Me.RectWorld.Width / FactorX
        FactorY = Me.RectWorld.Height / FactorY

        Me.BmpValues = New Bitmap(Me.RenderControl.Width, Me.RenderControl.Height)
        Me.intGraph = Graphics.FromImage(Me.BmpValues)
        Me.intGraph.Clip = New Region(Me.RectWorld)
        Me.intFrameCalcX.UsedGraph = Me.intGraph
        Me.intFrameCalcY.UsedGraph = Me.intGraph

        Me.GUtil = New GraphicUtilities(Me.PenValue, Me.intGraph)

        If Not (Me.intCurrentGraph Is Nothing) Then
            Dim v() As PointF
            v = CType(Me.intCurrentGraph.ArrayLines(0), PointF())
            Me.ResizePoints(v, FactorX, FactorY)
        End If
        Me.wasResized = False

    End Sub

    ''' <summary>
    ''' Replaces the bitmap with a blank one the size of newSize, then sets FrameRectangle, which
    ''' clears wasRedrawed so the next Refresh redraws.
    ''' </summary>
    Overloads Sub Resize(ByVal newSize As System.Drawing.Rectangle)
        Me.BmpValues = New Bitmap(newSize.Width, newSize.Height)
        Me.intGraph = Graphics.FromImage(Me.BmpValues)
        Me.intFrameCalcX.UsedGraph = Me.intGraph
        Me.intFrameCalcY.UsedGraph = Me.intGraph

        Me.GUtil = New GraphicUtilities(Me.PenValue, Me.intGraph)
        Me.FrameRectangle = newSize
        Me.wasResized = False
    End Sub

    ''' <summary>
    ''' Draws into the caller's bitmap instead of creating one, and clips it to newSize.
    ''' </summary>
    Overrides Sub Resize(ByVal newSize As Rectangle, ByVal FrameBmp As Bitmap)
        Me.BmpValues = FrameBmp
        Me.intGraph = Graphics.FromImage(Me.BmpValues)
        Me.intGraph.Clip = New Region(newSize)
        Me.intFrameCalcX.UsedGraph = Me.intGraph
        Me.intFrameCalcY.UsedGraph = Me.intGraph

        Me.GUtil = New GraphicUtilities(Me.PenValue, Me.intGraph)
        Me.FrameRectangle = newSize
        Me.wasResized = False
    End Sub

#End Region

#Region " Methods for the export of the content - Metodos para exportar el Contenido "

    Public Function GetImage() As Image
        ' Returns a copy, so later redraws do not change an image the caller holds.
        Return CType(Me.BmpValues.Clone, Image)
    End Function

    Overrides Function GetPreviewImage(ByVal GraphId As Integer) As Image
        ' Selects the requested graph, then redraws the axes and only that graph before copying
        ' the bitmap.
        Me.GetGraph(GraphId)
        Me.RefreshSelectedGraph(Me.intCurrentGraph.Id)
        Return CType(Me.BmpValues.Clone, Image)
    End Function

    ''' <summary>
    ''' Falls back to the first stored graph. With no graphs, the bitmap is returned as it stands.
    ''' </summary>
    Overrides Function GetPreviewImage() As Image
        If Me.intCurrentGraph Is Nothing Then
            If Me.intArrGraphs.Count > 0 Then
                Dim v(Me.intArrGraphs.Count - 1) As GraphOfVisor2D
                Me.intArrGraphs.Values.CopyTo(v, 0)
                Me.intCurrentGraph = v(0)
            End If
        End If
        If Me.intCurrentGraph IsNot Nothing Then Me.RefreshSelectedGraph(Me.intCurrentGraph.Id)
        Return CType(Me.BmpValues.Clone, Image)
    End Function

    ''' <summary>
    ''' The whole frame, background, axes and graphs, redrawn and scaled to ImageSize.
    ''' </summary>
    Overrides Function GetPreviewImage(ByVal ImageSize As System.Drawing.Size) As System.Drawing.Image
        Me.Redraw()
        Dim bmp As New System.Drawing.Bitmap(ImageSize.Width, ImageSize.Height)
        Using G As Graphics = System.Drawing.Graphics.FromImage(bmp)
            ' Stretches the world rectangle to the requested size without keeping its proportions,
            ' so a 400x300 frame drawn into 200x200 is squeezed horizontally.
            G.DrawImage(Me.BmpValues, New Rectangle(0, 0, ImageSize.Width, ImageSize.Height), Me.RectWorld, GraphicsUnit.Pixel)
        End Using
        Return bmp
    End Function

    Public Overrides Sub CopyToClippboard()
        ' Puts a copy of the bitmap on the clipboard.
        Clipboard.SetDataObject(Me.GetImage)
    End Sub

    Protected Sub RefreshSelectedGraph(ByVal GraphId As Integer)
        Dim ArrP() As PointF
        ' Draws nothing unless the engine is ready or waiting for data and the Id exists. After
        ' that check passes, the state always ends as EReady, whether or not the graph was found.
        If Me.EngineState = EEngineState.EReady Or Me.EngineState = EEngineState.EWaitingForData Then
            'Si Esta lista o Esperando datos
            If Me.GraphById(GraphId) IsNot Nothing Then
                'Si contiene la Grafica Seleccionada
                Me.EngineState = EEngineState.EBusy
                ' Clears with whatever clip the Graphics currently has, then draws the axes before
                ' the selected graph's lines.
                Me.intGraph.Clear(Me.BVArrayColor(BV2DColors.CImageBack))
                Me.intFrameCalcX.Draw()
                Me.intFrameCalcY.Draw()
                If Not Me.intCurrentGraph.Id = GraphId Then
                    Me.intCurrentGraph = Me.GraphById(GraphId)
                End If
                Me.PenValue = Me.intCurrentGraph.intPen

                If Me.intCurrentGraph.Show = GraphShow.Real Or Me.intCurrentGraph.Show = GraphShow.Both Then
                    For Each ArrP In Me.intCurrentGraph.ArrayLines
                        Me.DrawValues(ArrP)
                    Next
                End If

                If Me.intCurrentGraph.Show = GraphShow.Imaginary Or Me.intCurrentGraph.Show = GraphShow.Both Then
                    For Each ArrP In Me.intCurrentGraph.ArrayLinesI
                        Me.DrawValues(ArrP)
                    Next
                End If

            End If
            Me.EngineState = EEngineState.EReady
        End If
    End Sub

    ''' <summary>
    ''' Like RefreshSelectedGraph but for the current graph. The final state is set whenever a
    ''' current graph exists, whatever the state was before.
    ''' </summary>
    Private Sub RefreshCurrentGraph()
        Dim ArrP() As PointF
        If Not (Me.intCurrentGraph Is Nothing) Then
            If Me.EngineState = EEngineState.EReady Or Me.EngineState = EEngineState.EWaitingForData Then
                'Si Esta lista o Esperando datos
                Me.EngineState = EEngineState.EBusy
                Me.intGraph.Clear(Me.BVArrayColor(BV2DColors.CImageBack))
                Me.intFrameCalcX.Draw()
                Me.intFrameCalcY.Draw()
                Me.PenValue = Me.intCurrentGraph.intPen

                If Me.intCurrentGraph.Show = GraphShow.Real Or Me.intCurrentGraph.Show = GraphShow.Both Then
                    For Each ArrP In Me.intCurrentGraph.ArrayLines
                        Me.DrawValues(ArrP)
                    Next
                End If

                If Me.intCurrentGraph.Show = GraphShow.Imaginary Or Me.intCurrentGraph.Show = GraphShow.Both Then
                    For Each ArrP In Me.intCurrentGraph.ArrayLinesI
                        Me.DrawValues(ArrP)
                    Next
                End If
            End If
            Me.EngineState = EEngineState.EReady
        End If
    End Sub

#End Region

#End Region

#Region " Events and Interaction with the user - Eventos e Interaccion con el usuario "

    ''' <summary>
    ''' Only sets flags here; the bitmap is rebuilt later, in the next Paint.
    ''' </summary>
    Protected Overloads Sub OnResize(ByVal sender As Object, ByVal e As EventArgs) Handles RenderControl.Resize
        Me.wasResized = True
        Me.wasRedrawed = False
    End Sub

    ''' <summary>
    ''' After a resize, the bitmap is rebuilt from the control's size and fully redrawn (wasRedrawed
    ''' is False) before it is copied onto the control's paint surface.
    ''' </summary>
    Protected Overloads Sub OnPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles RenderControl.Paint
        If Me.wasResized Then
            Me.Resize()
            Me.Refresh()
        End If
        e.Graphics.DrawImage(Me.BmpValues, 0, 0)
    End Sub

#End Region

End Class
