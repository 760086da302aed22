' Abstract base for a 2D plotting frame that holds the drawing rectangles, the collection of
' graphs, the scales, the color table and the GDI+ drawing objects, while derived classes supply
' calculation, zooming, redrawing, resizing and image export. The constructor takes an id from a
' shared counter and sets up the graph collection and both rectangles. UsedGraph must be set
' before CreateDrawingObjects is called, because that method builds the pens, brush, font and
' GraphicUtilities from that Graphics and moves EngineState from initializing to waiting for data.
' Mouse events from RenderControl go to abstract handlers, and text messages leave through
' SendMessage via RaiseMessage.
Partial Public MustInherit Class Frame2DBase
    Implements System.IDisposable
    Implements IFrameOfVisor
    Implements ICalcU
    Implements ICalcPointF
    Implements IZoomable
    Implements IisComunicable
    Implements IGraphics

    ''' <summary>
    ''' Declared WithEvents so the MouseMove, MouseDown and MouseUp handlers below attach to
    ''' whatever control is assigned here, and move to a new control when this field is reassigned.
    ''' </summary>
    Protected WithEvents RenderControl As Control
    Public Event OnRenderControlMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements IFrameEvents.OnRenderControlMouseDown
    Public Event OnRenderControlMouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements IFrameEvents.OnRenderControlMouseMove
    Public Event OnRenderControlMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Implements IFrameEvents.OnRenderControlMouseUp
    Public Event OnGraphChange As OnGraphChangeEventHandler

    Public Const XLabelsWidth As Integer = 50
    Public Const YLabelsHeight As Integer = 30
    Public Const FrameBorders As Integer = 10

    Public Enum EFrameCreation
        None = 0
        Internal = 1
        External = 2
    End Enum

    Protected FrameManaged As EFrameCreation

#Region "Variables..."

    ''' <summary>
    ''' Shared by every instance; the constructor increments it and Dispose does not decrement it.
    ''' </summary>
    Protected Shared gralId As Integer 'cantidad de objetos disponibles
    ''' <summary>
    ''' Set to the counter's value at construction, so the first frame gets 0, the next 1, and so
    ''' on.
    ''' </summary>
    Protected intId As Integer 'el id del objeto.
    Protected EngineState As EEngineState = EEngineState.EInicializing
    ''' <summary>
    ''' RectPoints and RectWorld both start as the constructor's rectangle; Dispose resets both to
    ''' an empty rectangle.
    ''' </summary>
    Protected RectPoints As Rectangle
    Protected RectWorld As Rectangle
    Protected intIsSimetrical As Boolean

    Protected intArrGraphs As BVHashTable
    Protected intCurrentGraph As GraphOfVisor2D
    Protected intUsedScaleR As BVScale
    Protected intUsedScaleI As BVScale

    Public Show As Boolean
    Protected wasResized As Boolean
    Protected wasRedrawed As Boolean

    Protected objGraphColorMode As GraphColorMode
    Protected BVArrayColor As BVSystemColors

    Protected intGraph As Graphics
    Protected intGraphCtl As Graphics
    Protected PenAxis As Pen
    Protected PenValue As Pen

    Protected BmpValues As Bitmap
    Protected drawFont As Font
    Protected drawBrush As SolidBrush
    Public GUtil As GraphicUtilities

#End Region

    ''' <summary>
    ''' Derived classes supply the mapping for complex values and for points.
    ''' </summary>
    Public MustOverride Function Calc(ByVal s As ComplexUndefinied) As ComplexUndefinied Implements ICalcU.Calc
    Public MustOverride Function Calc(ByVal p As System.Drawing.PointF) As System.Drawing.PointF Implements ICalcPointF.Calc
    Public MustOverride Sub OnRenderControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RenderControl.MouseMove
    Public MustOverride Sub OnRenderControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RenderControl.MouseDown
    Public MustOverride Sub OnRenderControl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RenderControl.MouseUp
    Public MustOverride Sub Zoom(ByVal factor As Single, ByVal Center As PointF) Implements IZoomable.Zoom
    Public MustOverride Sub Zoom(ByVal Rect As System.Drawing.RectangleF) Implements IZoomable.Zoom
    Public MustOverride Sub Zoom(ByVal Corner1 As PointF, ByVal Corner2 As PointF) Implements IZoomable.Zoom
    Public MustOverride Sub Zoom(ByVal Back As EZoomBack) Implements IZoomable.Zoom
    Public MustOverride Sub SetRanges(ByVal Xmin As Single, ByVal Xmax As Single, ByVal Ymin As Single, ByVal Ymax As Single)
    Public MustOverride Sub Clear() Implements IFrameOfVisor.Clear
    Public MustOverride Sub Refresh() Implements IFrameOfVisor.Refresh
    Public MustOverride Sub Redraw() Implements IFrameOfVisor.Redraw
    Public MustOverride Sub Resize(ByVal newSize As System.Drawing.Rectangle, ByVal FrameBmp As System.Drawing.Bitmap) Implements IFrameResize.Resize
    Public MustOverride Sub CopyToClippboard() Implements IGetBitmap.CopyToClippboard
    Public MustOverride Function GetPreviewImage() As System.Drawing.Image Implements IGetBitmap.GetPreviewImage
    Public MustOverride Function GetPreviewImage(ByVal Id As Integer) As System.Drawing.Image Implements IGetBitmap.GetPreviewImage
    Public MustOverride Function GetPreviewImage(ByVal ImageSize As System.Drawing.Size) As System.Drawing.Image Implements IGetBitmap.GetPreviewImage
    Public Event SendMessage(ByVal sender As Object, ByVal S As String) Implements IisComunicable.SendMessage

    ''' <summary>
    ''' Raises SendMessage with this frame as the sender, whatever is passed in sender.
    ''' </summary>
    Protected Sub RaiseMessage(ByVal sender As Object, ByVal s As String)
        RaiseEvent SendMessage(Me, s)
    End Sub
    Public MustOverride Property FrameRectangle() As Rectangle Implements IFrameArea.FrameRectangle
    Public MustOverride Property DrawingRectangle() As Rectangle Implements IFrameArea.DrawingRectangle
    Public MustOverride Property AutoScale() As Boolean Implements IAutoScalable.AutoScale
    Public MustOverride Property Scale() As Single Implements IScalable.Scale
    Public MustOverride Property OrdOrigin() As Single Implements IScalable.OrdOrigin

#Region "Properties..."

    'Tomado del Frame
    Public ReadOnly Property Count() As Integer Implements IFrameOfVisor.Count
        Get
            ' Reads the shared counter, so every instance returns the same value.
            Count = gralId
        End Get
    End Property

    Public ReadOnly Property Id() As Integer Implements IFrameOfVisor.Id
        Get
            Id = intId
        End Get
    End Property

    Public ReadOnly Property ArrGraphs() As BVHashTable Implements IFrameOfVisor.ArrGraphs
        Get
            ArrGraphs = intArrGraphs
        End Get
    End Property

    Public Property ArrayColor() As BVSystemColors
        Get
            ArrayColor = BVArrayColor
        End Get
        Set(ByVal Value As BVSystemColors)
            ' CreateDrawingObjects must have run first, or drawBrush, PenValue and PenAxis are
            ' Nothing here. The brush and axis pen take the CAxis color and the value pen takes
            ' CFunc0, the same mapping CreateDrawingObjects uses.
            BVArrayColor = Value
            drawBrush.Color = BVArrayColor(BV2DColors.CAxis)
            PenValue.Color = BVArrayColor(BV2DColors.CFunc0)
            PenAxis.Color = BVArrayColor(BV2DColors.CAxis)
        End Set
    End Property

    Public Property UsedFont() As Font Implements IGraphics.UsedFont
        Get
            UsedFont = drawFont
        End Get
        Set(ByVal Value As Font)
            ' Nothing is ignored and the previous font is kept.
            If Value IsNot Nothing Then
                drawFont = Value
            End If
        End Set
    End Property

    Public Property UsedGraph() As Graphics Implements IGraphics.UsedGraph
        Get
            UsedGraph = intGraph
        End Get
        Set(ByVal Value As Graphics)
            ' CreateDrawingObjects reads this Graphics, so it must be set before that call;
            ' Nothing is ignored.
            If Value IsNot Nothing Then
                intGraph = Value
            End If
        End Set
    End Property

    Public Property UsedPen() As Pen Implements IGraphics.UsedPen
        Get
            UsedPen = PenValue
        End Get
        Set(ByVal Value As Pen)
            ' Nothing is ignored; a later ArrayColor assignment recolors whichever pen is held
            ' here.
            If Value IsNot Nothing Then
                PenValue = Value
            End If
        End Set
    End Property

    Public ReadOnly Property UsedScaleR() As BVScale Implements IFrameScale.UsedScaleR
        Get
            UsedScaleR = intUsedScaleR
        End Get
    End Property

    Public ReadOnly Property UsedScaleI() As BVScale Implements IFrameScale.UsedScaleI
        Get
            UsedScaleI = intUsedScaleI
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Claims the next id before anything else, so ids follow construction order. Drawing objects
    ''' are not created here; CreateDrawingObjects does that once a Graphics is available.
    ''' </summary>
    Sub New(ByVal FrameDimension As Rectangle)
        MyBase.New()
        intId = gralId
        gralId = gralId + 1
        Show = True
        intArrGraphs = New BVHashTable
        RectPoints = FrameDimension
        RectWorld = FrameDimension
        Me.wasResized = False
        Me.wasRedrawed = False
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Empties the graph collection and both rectangles.
        intArrGraphs.Clear()
        Me.RectPoints = New Rectangle
        Me.RectWorld = New Rectangle
    End Sub

    Public Sub CreateDrawingObjects()
        ' The pens, brush, font and GUtil all depend on a Graphics having been assigned through
        ' UsedGraph.
        If intGraph IsNot Nothing Then

            ' A fresh color table in printer mode. SetDefaultColors runs before the pens and brush
            ' are built, so they take the default colors it sets.
            Me.BVArrayColor = New BVSystemColors(BVSisColorType.S2D)
            Me.objGraphColorMode = GraphColorMode.CPrinter

            Me.SetDefaultColors()

            PenAxis = New Pen(Me.BVArrayColor(BV2DColors.CAxis))
            PenValue = New Pen(Me.BVArrayColor(BV2DColors.CFunc0))
            drawFont = New Font("Arial", 10)
            drawBrush = New SolidBrush(Me.BVArrayColor(BV2DColors.CAxis))

            ' GUtil receives the value pen and the current Graphics, so this must come after both
            ' exist.
            GUtil = New GraphicUtilities(PenValue, intGraph)

            EngineState = EEngineState.EWaitingForData
        Else
            ' Without a Graphics, an attached debugger pauses here and the state becomes EError.
            ' No drawing objects are created, so a later ArrayColor assignment would fail.
            System.Diagnostics.Debugger.Break()
            EngineState = EEngineState.EError

        End If
    End Sub
#Region "Calcs..."

    Public Cursor1Position As PointF
    Public Cursor2Position As PointF

#End Region

#Region "Zoom"

    ''' <summary>
    ''' Zoom rectangles for derived Zoom implementations; nothing in this class sets them.
    ''' </summary>
    Protected intZoomPreviousRect As RectangleF
    Protected intZoomInitialRect As RectangleF

#End Region

    ''' <summary>
    ''' Signature for OnGraphChange, which passes a sender and plain EventArgs.
    ''' </summary>
    Public Delegate Sub OnGraphChangeEventHandler(ByVal sender As System.Object, ByVal e As System.EventArgs)

End Class
