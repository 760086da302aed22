' Shared enumerations and interface contracts for the viewer layer. It covers axis, graph, colour
' and point classification enums, then small single-purpose interfaces for identification,
' messaging, drawing surfaces, scaling, calculation, zoom and bitmap export. Larger contracts such
' as IFrameOfVisor, IFrameXY and IFrameAxis combine these pieces by multiple interface
' inheritance, so an implementer must supply every member of each piece. Axes expose a forward
' Calc and an inverse CalcInv on Single values, with read-only limits returned as Object.
#Region "General Enumerations"

#Region "For Visor Namespace"
''' <summary>
''' How values along an axis are spaced or labelled, including angle units for phase plots.
''' </summary>
Public Enum EAxisType
    Linear
    Logarithmic
    Decibell
    Degree
    Radians
End Enum

Public Enum ApplicationMessage
    None
    ApplicationMustExit
    WarnSwitchToRef
End Enum


''' <summary>
''' Whether the viewer drives itself internally or is driven manually from outside.
''' </summary>
Public Enum VisorMode
    InternalAuto
    ExternalManual
End Enum

Public Enum GraphType
    OneVariableX
    Complex
    TwoVariablesXY
End Enum

Public Enum TypeOfInputFase
    NonInverter
    Inverter
End Enum

''' <summary>
''' Which part of a complex value a graph shows; None hides the graph.
''' </summary>
Public Enum GraphShow
    Real
    Imaginary
    Both
    None
End Enum

Public Enum FireTypes
    FInternal
    FExternal
End Enum
#End Region

#End Region

#Region "Graphics related enumerations"

''' <summary>
''' Picks which colour table is meant: 2D, 3D or system colours.
''' </summary>
Public Enum BVSisColorType
    S2D
    S3D
    SSistem
End Enum

Public Enum BV3DColors
    CStats
    CFunctionName
    CImageBack
    CAxis
    CSubAxis
    CMainAxisLabels
    CMainAxisValue
    CSubAxisValue
End Enum

''' <summary>
''' Explicit values 50 and 51 sit outside the integer ranges of BV2DColors (0 to 18) and BV3DColors
''' (0 to 7), so a system colour index never coincides with a 2D or 3D one.
''' </summary>
Public Enum BVSisColors
    CStats = 50
    CFunctionName = 51
End Enum

''' <summary>
''' Function colours are pinned to 0 through 9 so a graph index can be used directly as its colour;
''' the members after CFunc9 continue implicitly, CStats = 10 through CFrame = 18.
''' </summary>
Public Enum BV2DColors
    CFunc0 = 0
    CFunc1 = 1
    CFunc2 = 2
    CFunc3 = 3
    CFunc4 = 4
    CFunc5 = 5
    CFunc6 = 6
    CFunc7 = 7
    CFunc8 = 8
    CFunc9 = 9

    CStats
    CFunctionName
    CImageBack
    CAxis
    CSubAxis
    CMainAxisLabels
    CMainAxisValue
    CSubAxisValue
    CFrame
End Enum

''' <summary>
''' Colour set for screen display, printing or user choice.
''' </summary>
Public Enum GraphColorMode
    CScreen
    CPrinter
    CUser
End Enum

#End Region


''' <summary>
''' Unlike TypeOfError, whose zero value is NoError, the zero value here is ENone; an unassigned
''' TypeOfMathError therefore reads ENone.
''' </summary>
Public Enum TypeOfMathError
    ENone
    NoError
    Warning
    EUnknownError
    EOverFlow
    ENoImplemented
    EDividedForZero
    ECantBeNegative
    EThisIsLowerValue
    EThisIsBiggerValue
    EUndeterminate
End Enum

''' <summary>
''' Classifies a calculated point, separating normal values from poles, zeros, undetermined cases,
''' overflow and branch points.
''' </summary>
Public Enum PointDescriptor
    pNormal
    pPolo
    pCero
    pIndeterminated
    pUnknow
    pAngleRZeroIZero
    pZeroExpZero
    pOverflow
    pBranch
End Enum

#Region "Visualization Enumerations"
''' <summary>
''' Component of a complex value to plot: modulus, angle, real, imaginary, or modulus and angle
''' together.
''' </summary>
Public Enum SubGraphType
    TModule
    TAngle
    TReal
    TImag
    TModAndAngle
End Enum


Public Enum EColorGradient
    Fire
    Emerald
    NewViolet
    Custom
End Enum

#End Region

#Region "Interfaces Definition"

#Region "Multiple Inherit Object Definition"
''' <summary>
''' Lets any object raise a text message with itself as sender.
''' </summary>
Public Interface IisComunicable

    Event SendMessage(ByVal sender As Object, ByVal S As String)
End Interface

''' <summary>
''' Exposes an Id together with a Count.
''' </summary>
Public Interface IIdentificable
    ReadOnly Property Id() As Integer
    ReadOnly Property Count() As Integer
End Interface

''' <summary>
''' Drawing resources shared by frames and axes; both inherit this so they use the same Font,
''' Graphics and Pen properties.
''' </summary>
Public Interface IGraphics
    Property UsedFont() As Font
    Property UsedGraph() As Graphics
    Property UsedPen() As Pen
End Interface

Public Interface IFrameArea
    Property FrameRectangle() As Rectangle
    Property DrawingRectangle() As Rectangle
End Interface

Public Interface IAutoScalable
    Property AutoScale() As Boolean
End Interface

Public Interface IScalable
    Property Scale() As Single
    Property OrdOrigin() As Single
End Interface

''' <summary>
''' Separate scales for the real and imaginary parts.
''' </summary>
Public Interface IFrameScale
    ReadOnly Property UsedScaleR() As BVScale
    ReadOnly Property UsedScaleI() As BVScale
End Interface

''' <summary>
''' Editable limits of a scale; Reset comes through IBVScaleReset, so a scale can be re-ranged in
''' one call.
''' </summary>
Public Interface IBVScale
    Inherits IBVScaleReset
    Property MinimalDiference() As Single
    Property ShiftLimitsOnOverLap() As Boolean
    Property Max() As Single
    Property Min() As Single
End Interface

Public Interface IBVScaleScreen
    Property ScreenMax() As Single
    Property ScreenMin() As Single
    ReadOnly Property ScreenDY() As Single
End Interface

''' <summary>
''' Limits, offset and condition come back as Object, so callers must cast to the concrete type they
''' expect; only GetDY is typed.
''' </summary>
Public Interface IBVScaleReadOnly
    ReadOnly Property GetMax() As Object
    ReadOnly Property GetMin() As Object
    ReadOnly Property ScaledOffset() As Object
    ReadOnly Property Condition() As Object
    ReadOnly Property GetDY() As Single
End Interface

#End Region

#Region "Interfaces for universal objects"
''' <summary>
''' ICalcB, ICalcU and ICalcPointF all name their method Calc but take different parameter types, so
''' one class can implement several as overloads, as IFrameOfVisor does with ICalcU and ICalcPointF.
''' </summary>
Public Interface ICalcB
    Function Calc(ByVal s As ComplexBinomical) As ComplexBinomical
End Interface
Public Interface ICalcU
    Function Calc(ByVal s As ComplexUndefinied) As ComplexUndefinied
End Interface

Public Interface ICalcPointF
    Function Calc(ByVal p As PointF) As PointF
End Interface

#End Region

#Region "GDI Frames (Visors)"

Public Enum EZoomBack
    Full
    Previous
End Enum

''' <summary>
''' The three GetPreviewImage overloads are told apart only by parameter type: none, a Size, or an
''' Integer Id.
''' </summary>
Public Interface IGetBitmap
    Function GetPreviewImage() As System.Drawing.Image
    Function GetPreviewImage(ByVal ImageSize As Size) As System.Drawing.Image
    Function GetPreviewImage(ByVal Id As Integer) As System.Drawing.Image
    Sub CopyToClippboard()
End Interface
''' <summary>
''' Four Zoom forms: a factor about a centre, a rectangle, two opposite corners, or a step back to
''' full view or the previous view.
''' </summary>
Public Interface IZoomable
    Sub Zoom(ByVal factor As Single, ByVal Center As PointF)
    Sub Zoom(ByVal Rect As RectangleF)
    Sub Zoom(ByVal Corner1 As PointF, ByVal Corner2 As PointF)
    Sub Zoom(ByVal Back As EZoomBack)
End Interface

''' <summary>
''' Aggregates the frame contracts, some of them (IFrameResize, IFrameEvents) declared further down,
''' which VB allows. An implementer must provide all inherited members plus the graph table and the
''' Clear, Refresh and Redraw operations.
''' </summary>
Public Interface IFrameOfVisor
    Inherits IIdentificable, IisComunicable

    Inherits ICalcU, ICalcPointF

    Inherits IZoomable

    Inherits IFrameEvents


    Inherits IFrameArea, IAutoScalable
    Inherits IScalable, IFrameResize, IGetBitmap


    Inherits IGraphics, IFrameScale
    ReadOnly Property ArrGraphs() As BVHashTable
    Sub Clear()
    Sub Refresh()
    Sub Redraw()
End Interface

''' <summary>
''' Adds explicit X and Y ranges and per-axis types; the X scale is typed BVScaleDiscrete while the
''' Y scale is a plain BVScale.
''' </summary>
Public Interface IFrameXY
    Inherits IFrameOfVisor

    Sub SetRanges(ByVal Xmin As Single, ByVal Xmax As Single, ByVal Ymin As Single, ByVal Ymax As Single)
    ReadOnly Property FrameCalcX() As IFrameAxisXY
    ReadOnly Property FrameCalcY() As IFrameAxisXY
    ReadOnly Property UsedScaleX() As BVScaleDiscrete
    ReadOnly Property UsedScaleY() As BVScale
    Property XAxisType() As EAxisType
    Property YAxisType() As EAxisType
End Interface

''' <summary>
''' Scale and origin expressed in normalized units, alongside the auto-scale flag.
''' </summary>
Public Interface IScalableNormalized
    Inherits IAutoScalable

    Property ScaleNormalized() As Single
    Property OrdOriginNormalized() As Single
End Interface

Public Interface IScreen
    Property ScreenRect() As Rectangle

End Interface
''' <summary>
''' Resize receives both the new rectangle and the bitmap the frame should draw into.
''' </summary>
Public Interface IFrameResize
    Sub Resize(ByVal newSize As Rectangle, ByVal FrameBmp As Bitmap)
End Interface
Public Interface IFrameEvents
    'Called when mouse Up
    Event OnRenderControlMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    'Called when mouse button is pressed down.
    Event OnRenderControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    'Called when mouse is moved.
    Event OnRenderControlMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
End Interface


''' <summary>
''' An axis that draws itself with the inherited font, graphics and pen.
''' </summary>
Public Interface IFrameAxisDraw
    Inherits IGraphics

    Sub Draw()
End Interface
Public Interface IFrameAxisAutoAdjust
    Property AutoAdjustScale() As Boolean
End Interface

Public Interface IBVScaleReset
    Sub Reset(ByVal Min As Single, ByVal Max As Single)
End Interface

''' <summary>
''' Value is passed ByRef, so an implementation may change the caller's variable besides returning
''' the mapped value; CalcInv is the inverse mapping of Calc.
''' </summary>
Public Interface IBVScaleCalc
    Function Calc(ByRef Value As Single) As Single
    Function CalcInv(ByRef Value As Single) As Single
End Interface

''' <summary>
''' IBVScaleReset arrives both directly and through IBVScale; VB merges the two, so Reset is
''' implemented once.
''' </summary>
Public Interface IFrameAxis

    Inherits IBVScale, IBVScaleReset, IBVScaleScreen, IBVScaleReadOnly, IBVScaleCalc
    Inherits IScalableNormalized, IFrameAxisDraw, IFrameArea, IFrameAxisAutoAdjust
    Inherits IisComunicable
    Property AxisType() As EAxisType
End Interface

''' <summary>
''' The same axis contract serves both directions, selected by IsHorizontal.
''' </summary>
Public Interface IFrameAxisXY
    Inherits IFrameAxis
    Property IsHorizontal() As Boolean
End Interface

#End Region

#Region "Graph Frames"
''' <summary>
''' The Real flag on Add says whether the data goes to the real or the imaginary trace.
''' </summary>
Public Interface IGraphOfVisor2D
    Inherits IIdentificable, IisComunicable

    Sub Add(ByVal s() As Single, ByVal Real As Boolean)
    Sub Add(ByVal v() As PointF, ByVal Real As Boolean)
End Interface


''' <summary>
''' Adds point-by-point input on top of whole-vector input, with a WindowSize for the running
''' series.
''' </summary>
Public Interface IGraphOfVisorSerial
    Inherits IGraphOfVisor2D

    Sub Add(ByVal s As Single, ByVal Real As Boolean)
    Sub Add(ByVal p As PointF, ByVal Real As Boolean)

    Property WindowSize() As Integer

End Interface

''' <summary>
''' Complex graphs also accept singularities, singly or as a branch array.
''' </summary>
Public Interface IGraphOfVisorComplex
    Inherits IGraphOfVisor2D
    Sub Add(ByVal s As Singularity)
    Sub Add(ByVal branch() As Singularity)
End Interface
#End Region

#Region "Vectors Inputs"
#Region "Insert Vectors"
''' <summary>
''' Positional edits return Boolean, so a caller can tell whether VectorIndex and Index referred to
''' an existing point.
''' </summary>
Public Interface IInputSerial
    Sub Add(ByVal p As PointF)
    Function Insert(ByVal p As PointF, ByVal VectorIndex As Integer, ByVal Index As Integer) As Boolean
    Function SetValue(ByVal p As PointF, ByVal VectorIndex As Integer, ByVal Index As Integer) As Boolean
    Function RemovePoint(ByVal VectorIndex As Integer, ByVal Index As Integer) As Boolean
End Interface


''' <summary>
''' Whole-vector input: one vector, a two-dimensional array of points, or an insertion at Index;
''' RemoveVector reports success as Boolean.
''' </summary>
Public Interface IInputParallel
    Sub Add(ByVal v() As PointF)
    Sub Add(ByVal a(,) As PointF)
    Sub Insert(ByVal v() As PointF, ByVal Index As Integer)

    Function RemoveVector(ByVal Index As Integer) As Boolean
End Interface

''' <summary>
''' Vector is overloaded by its parameter list: the parameterless form reads and writes Single
''' values, and the write-only form takes complexes and uses RealPart to choose which part to keep.
''' </summary>
Public Interface IVectorSingle
    Property Vector() As Single()

    WriteOnly Property Vector(ByVal RealPart As Boolean) As ComplexBinomical()
End Interface

''' <summary>
''' A serial buffer that accepts single values and exposes them as a PointF vector; WindowWidth
''' sizes the buffer, and the events report each addition and a full buffer.
''' </summary>
Public Interface ISerial2Vector
    Inherits ISerialAddSingle
    Event OnDataAdded(ByVal sender As Object, ByVal e As EventArgs)
    Event OnBufferFull(ByVal sender As Object, ByVal e As EventArgs)

    Property WindowWidth() As Integer
    ReadOnly Property GetVector() As PointF()
End Interface

Public Interface ISerialAddSingle
    Sub Add(ByVal s As Single)
End Interface


#End Region

#End Region

#Region "Vector Methods Interfaces"

''' <summary>
''' Whole-vector access in binomial or polar form, one- or two-dimensional.
''' </summary>
Public Interface IVectorComplexB
    Property Vector() As ComplexBinomical()
End Interface

Public Interface IVectorComplexP
    Property Vector() As ComplexPolar()
End Interface

Public Interface IVector3DComplexB
    Property Vector() As ComplexBinomical(,)
End Interface

Public Interface IVector3DComplexP
    Property Vector() As ComplexPolar(,)
End Interface

#End Region

#Region "BarrierValues Properties and methods"

''' <summary>
''' How a moving barrier behaves on reaching its end: stop, reverse, or restart.
''' </summary>
Public Enum BarrierRunTypes
    BRunToTheEnd
    BRunGoAndCome
    BRunAndReStart
End Enum

Public Enum BarrierState
    BStopped
    BRunning
    BPaused
End Enum

#End Region

#Region "Line Visualization Properties and Methods"

''' <summary>
''' Draw a line, only the calculated points, or both.
''' </summary>
Public Enum TypeOfVisorLine
    Solid
    OnlyCalculatedPoints
    SolidWithCalculatedPoints
End Enum

#End Region

#End Region
