''' <summary>
''' Maps a data range onto a screen range for one frame axis through a linear scale (PEscale) and
''' origin (POriginOrdinate), and holds the graphics, pens, brushes and font a derived axis draws
''' with. Derived classes draw, supply the frame rectangles, call CalcValues to fit a range and
''' implement CalcValuesFromExternal, which runs when the scale or origin is set as a percentage.
''' Reset stores a new data range and advances the engine state. Text reaches listeners through
''' RaiseMessage and the SendMessage event.
''' </summary>
Public MustInherit Class BVFrameCalcBase
    Inherits BVScaleBase
    Implements IisComunicable, IFrameAxis

#Region "Declaraciones"
    Public Const XLabelsWidth As Int32 = 50
    Public Const YLabelsHeight As Int32 = 30
    Public Const FrameBorders As Int32 = 10
    Public Enum LocalEngineState
        EInitializing = 0
        EScreenReady = 1
        ERangeReady = 2
        EReady = 3
        EError = 4
    End Enum
#End Region

#Region "Declaraciones de Variables"
    ''' <summary>
    ''' Public and writable, so code outside Reset can also move the state.
    ''' </summary>
    Public intEngineState As LocalEngineState = LocalEngineState.EInitializing

    Protected intAutoAdjustLimits, intAutoScale As Boolean
    Protected PenAxis, PenSubAxis As Pen
    Protected intGraph As Graphics
    Protected drawFont As Font

    Protected SubAxisBrush As SolidBrush
    Protected drawBrush As Brush

    Protected BVArrayColor As BVSystemColors
    Protected RectWorld, RectPoints As Rectangle

    Protected objStrMath As BraleBex 'Cast
    ''' <summary>
    ''' The constructor sets both ScreenMax values to 100, so the two normalized properties read and
    ''' write PEscale and POriginOrdinate as 0 to 100 figures.
    ''' </summary>
    Protected SclNorm As New BVScaleBase, OrdNorm As New BVScaleBase
    ''' <summary>
    ''' ExtChange is True only while ScaleNormalized's setter runs CalcValuesFromExternal, so an
    ''' override can tell that call apart from the origin setter's.
    ''' </summary>
    Protected ExtChange As Boolean, intUseExtScalePorcentual As Boolean = True
    Protected intAxisType As EAxisType
#End Region

#Region "Eventos"
    Public Event SendMessage(ByVal sender As Object, ByVal EventMessage As String) Implements IisComunicable.SendMessage

    Protected Sub RaiseMessage(ByVal EventMessage As String)
        RaiseEvent SendMessage(Me, EventMessage)
    End Sub
#End Region

#Region "Metodos Mustoverrided"
    Public MustOverride Property AxisType() As EAxisType Implements IFrameAxis.AxisType
    Public MustOverride Sub Draw() Implements IFrameAxis.Draw
    Public MustOverride Property FrameRectangle() As Rectangle Implements IFrameAxis.FrameRectangle
    Public MustOverride Property DrawingRectangle() As Rectangle Implements IFrameAxis.DrawingRectangle
    Protected MustOverride Sub CalcValuesFromExternal(ByVal MinTmp As Single, ByVal MaxTmp As Single)
#End Region

#Region "Propiedades Implementadas "
    Public ReadOnly Property EngineState() As LocalEngineState
        Get
            Return intEngineState
        End Get
    End Property
    Public Property AutoScale() As Boolean Implements IFrameAxis.AutoScale
        Get
            Return intAutoScale
        End Get
        Set(ByVal Value As Boolean)
            intAutoScale = Value
            ' Turning autoscale on recomputes at once through CalcInternalValues; turning it off
            ' keeps the current scale and origin.
            If intAutoScale Then CalcInternalValues()
        End Set
    End Property

#Region "Propiedades Implementadas Porcentuales"
    Public Property ScaleNormalized() As Single Implements IFrameAxis.ScaleNormalized
        Set(ByVal Value As Single)
            ' A zero percentage is ignored, leaving the scale unchanged.
            If Not (Value = 0.0F) Then
                PEscale = SclNorm.CalcInv(Value)
                intAutoScale = False
                ExtChange = True
                ' Autoscale is switched off first, then the override receives the data values
                ' found at both screen ends under the new scale.
                CalcValuesFromExternal(CalcInv(intScreenMin), CalcInv(intScreenMax))
                ExtChange = False
            End If
        End Set
        Get
            Return SclNorm.Calc(PEscale)
        End Get
    End Property
    Public Property OrdOriginNormalized() As Single Implements IFrameAxis.OrdOriginNormalized
        Set(ByVal Value As Single)
            ' Unlike the scale setter, any value is accepted here, zero included.
            POriginOrdinate = OrdNorm.CalcInv(Value)
            intAutoScale = False
            CalcValuesFromExternal(CalcInv(intScreenMin), CalcInv(intScreenMax))
        End Set
        Get
            Return OrdNorm.Calc(POriginOrdinate)
        End Get
    End Property
#End Region 'Fin de las Propiedades Implementadas Porcentuales
#Region "Propiedades Implementadas Compartidas"


    Public Property UsedGraph() As Graphics Implements IFrameAxis.UsedGraph
        Set(ByVal Value As Graphics)
            intGraph = Value
        End Set
        Get
            Return intGraph
        End Get
    End Property
    Public Property UsedFont() As Font Implements IFrameAxis.UsedFont
        Set(ByVal Value As Font)
            drawFont = Value
        End Set
        Get
            Return drawFont
        End Get
    End Property
    Public Property UsedPen() As Pen Implements IFrameAxis.UsedPen
        Set(ByVal Value As Pen)
            PenAxis = Value
        End Set
        Get
            Return PenAxis
        End Get
    End Property
#End Region 'Fin de las Propiedades Implementadas Compartidas
#End Region

#Region "Clonados"
    Public Property AutoAdjustScale() As Boolean Implements IFrameAxis.AutoAdjustScale
        Get
            Return intAutoAdjustLimits
        End Get
        Set(ByVal Value As Boolean)
            intAutoAdjustLimits = Value
        End Set
    End Property
#End Region

#Region "Metodos Publicos"
    Public Sub New(ByVal DrawingRectangle As Rectangle, ByVal UsedGraph As Graphics, _
                    ByVal UsedPen As Pen, ByVal UsedFont As Font, ByVal UsedBrush As Brush, ByVal ArrayColors As BVSystemColors)
        MyBase.New()
        If intUseExtScalePorcentual Then
            SclNorm.ScreenMax = 100
            OrdNorm.ScreenMax = 100
        End If
        intGraph = UsedGraph
        PenAxis = UsedPen
        ' Cloned before any colour is set, so the sub-axis pen takes its own colour and dot style;
        ' PenAxis is the caller's own pen and is recoloured in place.
        PenSubAxis = CType(UsedPen.Clone, Pen)
        drawFont = UsedFont
        drawBrush = UsedBrush
        ' UsedBrush must be a SolidBrush, since its clone is cast to one.
        SubAxisBrush = CType(UsedBrush.Clone, SolidBrush)
        BVArrayColor = ArrayColors
        SubAxisBrush.Color = BVArrayColor(BV2DColors.CSubAxis)


        objStrMath = New BraleBex
        PenAxis.Color = BVArrayColor(BV2DColors.CAxis)
        PenSubAxis.Color = BVArrayColor(BV2DColors.CSubAxis)
        PenSubAxis.DashStyle = Drawing.Drawing2D.DashStyle.Dot

        intAutoScale = True
        intAutoAdjustLimits = False
    End Sub
    ''' <summary>
    ''' The scale and origin form the line through (MinTmp, intScreenMin) and (MaxTmp,
    ''' intScreenMax). With screen 0 to 100 and data -5 to 5, PEscale = 100 / 10 = 10 and origin =
    ''' (5 * 0 - (-5) * 100) / 10 = 50, so a value of 0 lands at 50.
    ''' </summary>
    Protected Sub CalcValues(ByVal MinTmp As Single, ByVal MaxTmp As Single)
        ' An empty range would divide by zero, so scale 1 with the value itself as origin is used.
        If MaxTmp = MinTmp Then
            PEscale = 1
            POriginOrdinate = MaxTmp
        Else
            PEscale = (intScreenMax - intScreenMin) / (MaxTmp - MinTmp)
            POriginOrdinate = (MaxTmp * intScreenMin - MinTmp * intScreenMax) / (MaxTmp - MinTmp)
        End If
        blnIsCalculated = True
    End Sub
    Public Overrides Sub Reset(ByVal Min As Single, ByVal Max As Single) Implements IBVScaleReset.Reset
        MaxValue = Max
        intSecondMaxValue = Max
        MinValue = Min
        intSecondMinValue = Min
        ' Cleared so the scale counts as not yet computed for the new range; CalcValues sets it
        ' again.
        blnIsCalculated = False
        PCondition = TypeOfCondition.CReady
        ' Only two steps are taken: EScreenReady becomes EReady and EInitializing becomes
        ' ERangeReady; ERangeReady, EReady and EError stay as they are.
        If EngineState = LocalEngineState.EScreenReady Then
            intEngineState = LocalEngineState.EReady
        ElseIf intEngineState = LocalEngineState.EInitializing Then
            intEngineState = LocalEngineState.ERangeReady
        End If
    End Sub
#End Region
End Class 'Fin de la clase BVFrameCalcBase
