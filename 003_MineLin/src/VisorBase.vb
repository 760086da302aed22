' Base for the graph viewers. It holds the drawing state its subclasses share: the target control,
' the Graphics, pens, font, brush, a frame bitmap, the helper objects and the engine state,
' several of these exposed through IGraphics. The constants give the space kept for X labels, Y
' labels and frame borders. Each public setter shown ignores Nothing, so a held object is replaced
' but never cleared through these properties.
Imports System.Drawing.Graphics
Public MustInherit Class VisorBase
    Implements IGraphics

    Public Const XLabelsWidth As Integer = 50
    Public Const YLabelsHeight As Integer = 30
    Public Const FrameBorders As Integer = 10

    ''' <summary>
    ''' WithEvents lets subclasses handle this control's events with Handles clauses.
    ''' </summary>
    Protected WithEvents objRender As System.Windows.Forms.Control

    Protected objGraphColorMode As GraphColorMode
    Protected BVArrayColor As BVSystemColors
    Protected ArrayPoints() As PointF
    Protected GUtil As GraphicUtilities
    Protected objMath As BVMathFunctions
    Protected objStrMath As BraleBex

    Protected intGraph As System.Drawing.Graphics
    Protected PenAxis As System.Drawing.Pen
    Protected PenValue As System.Drawing.Pen
    Protected drawFont As System.Drawing.Font
    Protected drawBrush As System.Drawing.SolidBrush

    Protected BmpFrame As System.Drawing.Bitmap
    Protected intEngineState As EEngineState

    Protected DefaultPenWidth As Integer = 2
    Protected wasResized As Boolean = True

    Public Property EngineState() As EEngineState
        Get
            EngineState = intEngineState
        End Get
        Set(ByVal Value As EEngineState)
            ' From outside, the state only switches between EReady and EExternalSetedToIdle, and
            ' each move happens only from the other of the two. Any other request or current state
            ' is ignored, so other states are set through intEngineState directly.
            If Value = EEngineState.EExternalSetedToIdle Then
                If intEngineState = EEngineState.EReady Then
                    intEngineState = Value
                End If
            ElseIf Value = EEngineState.EReady Then
                If intEngineState = EEngineState.EExternalSetedToIdle Then
                    intEngineState = Value
                End If
            End If
        End Set
    End Property

    Public Property UsedFont() As System.Drawing.Font Implements IGraphics.UsedFont
        Get
            UsedFont = drawFont
        End Get
        Set(ByVal Value As System.Drawing.Font)
            If Not Value Is Nothing Then
                drawFont = Value
            End If
        End Set
    End Property
    Public Property UsedGraph() As System.Drawing.Graphics Implements IGraphics.UsedGraph
        Get
            UsedGraph = intGraph
        End Get
        Set(ByVal Value As Graphics)
            If Not Value Is Nothing Then
                intGraph = Value
            End If
        End Set
    End Property
    Public Property UsedPen() As System.Drawing.Pen Implements IGraphics.UsedPen
        Get
            UsedPen = PenValue
        End Get
        Set(ByVal Value As System.Drawing.Pen)
            If Not Value Is Nothing Then
                PenValue = Value
            End If
        End Set
    End Property

    Public Property RenderControl() As System.Windows.Forms.Control
        Get
            RenderControl = objRender
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            If Not Value Is Nothing Then
                objRender = Value
            End If
        End Set
    End Property

End Class
