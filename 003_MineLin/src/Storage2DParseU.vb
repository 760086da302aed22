' Samples a parsed expression y = f(x) over an X grid and keeps the value ranges needed to draw
' it. Storage2DParseU passes each X through a BVParse and stores the complex results. It feeds
' them to two BVScale objects whose minimum and maximum only widen, while a BVScaleDiscrete holds
' the X range and point count. Any change to the expression, range, view or point count sets a
' shared stale flag, and the samples are computed again only when DataArray, IndependientVarArray
' or Storage is next used. clsXYFactor and clsXYZFactor stand apart, turning axis spans into
' ratios that keep a drawing from being stretched.
Imports MineLin.ParseEventArgs

''' <summary>
''' Each StorageMax-style call compares one value against the current extremes and moves any
''' replaced extreme into the matching second value, so a run of calls ends with the widest range
''' seen since the last reset. Every call also sets the condition to running, whether or not
''' anything changed.
''' </summary>
Public Class BVScale
    Inherits BVScaleBase
    Implements ICloneable
    Public Event OnMaxDetected(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnMinDetected(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Returns True only when the value set a new maximum or minimum; otherwise the unassigned
    ''' result stays False. Example: Max 3, Min 1 and a value of 5 give Max 5, a second max of 3 and
    ''' True.
    ''' </summary>
    Public Function StorageMax(ByRef intFx As Single) As Boolean
        If MaxValue < intFx Then
            intSecondMaxValue = MaxValue
            MaxValue = intFx
            StorageMax = True
            blnIsCalculated = False
            RaiseEvent OnMaxDetected(Me, New System.EventArgs)
        End If
        If MinValue > intFx Then
            intSecondMinValue = MinValue
            MinValue = intFx
            StorageMax = True
            RaiseEvent OnMinDetected(Me, New System.EventArgs)
            blnIsCalculated = False
        End If
        PCondition = TypeOfCondition.CRunning
    End Function
    ''' <summary>
    ''' Tracks the magnitude of a binomial value, computed through clsBVMathFunc.Modulo, instead of
    ''' its separate parts.
    ''' </summary>
    Public Sub StorageMaxModule(ByRef intFx As ComplexBinomical)
        Dim Modulo As Single
        Modulo = clsBVMathFunc.Modulo(intFx)
        If MaxValue < Modulo Then
            intSecondMaxValue = MaxValue
            MaxValue = Modulo
            RaiseEvent OnMaxDetected(Me, New System.EventArgs)
        End If
        If MinValue > Modulo Then
            intSecondMinValue = MinValue
            MinValue = Modulo
            RaiseEvent OnMinDetected(Me, New System.EventArgs)
        End If
        PCondition = TypeOfCondition.CRunning
    End Sub
    ''' <summary>
    ''' Same widening test on the modulo the ComplexUndefinied value already carries, so no
    ''' conversion happens here.
    ''' </summary>
    Public Sub StorageMaxModule(ByRef intFx As ComplexUndefinied)
        If MaxValue < intFx.modulo Then
            intSecondMaxValue = MaxValue
            MaxValue = intFx.modulo
            RaiseEvent OnMaxDetected(Me, New System.EventArgs)
        End If
        If MinValue > intFx.modulo Then
            intSecondMinValue = MinValue
            MinValue = intFx.modulo
            RaiseEvent OnMinDetected(Me, New System.EventArgs)
        End If
        PCondition = TypeOfCondition.CRunning
    End Sub
    ''' <summary>
    ''' For each extreme the real part is tested first, and the imaginary part counts only when the
    ''' real part did not move that extreme. Example: Max 3 with real 5 and imaginary 7 leaves Max
    ''' at 5, not 7.
    ''' </summary>
    Public Sub StorageMax(ByRef intFx As ComplexUndefinied)
        If MaxValue < intFx.real Then
            intSecondMaxValue = MaxValue
            MaxValue = intFx.real
            RaiseEvent OnMaxDetected(Me, New System.EventArgs)
        ElseIf MaxValue < intFx.imaginario Then
            intSecondMaxValue = MaxValue
            MaxValue = intFx.imaginario
            RaiseEvent OnMinDetected(Me, New System.EventArgs)
        End If
        If MinValue > intFx.real Then
            intSecondMinValue = MinValue
            MinValue = intFx.real
            RaiseEvent OnMaxDetected(Me, New System.EventArgs)
        ElseIf MinValue > intFx.imaginario Then
            intSecondMinValue = MinValue
            MinValue = intFx.imaginario
            RaiseEvent OnMinDetected(Me, New System.EventArgs)
        End If
        PCondition = TypeOfCondition.CRunning
    End Sub
    ''' <summary>
    ''' Polar counterpart of the modulo overloads, reading Modulo straight from the value.
    ''' </summary>
    Public Sub StorageMaxModule(ByRef intFx As ComplexPolar)
        If MaxValue < intFx.Modulo Then
            intSecondMaxValue = MaxValue
            MaxValue = intFx.Modulo
            RaiseEvent OnMaxDetected(Me, New System.EventArgs)
        End If
        If MinValue > intFx.Modulo Then
            intSecondMinValue = MinValue
            MinValue = intFx.Modulo
            RaiseEvent OnMinDetected(Me, New System.EventArgs)
        End If
        PCondition = TypeOfCondition.CRunning
    End Sub
    ''' <summary>
    ''' Tracks the angle of a polar value instead of its size.
    ''' </summary>
    Public Sub StorageMaxFase(ByRef intFx As ComplexPolar)
        If MaxValue < intFx.Angulo Then
            intSecondMaxValue = MaxValue
            MaxValue = intFx.Angulo
            RaiseEvent OnMaxDetected(Me, New System.EventArgs)
        End If
        If MinValue > intFx.Angulo Then
            intSecondMinValue = MinValue
            MinValue = intFx.Angulo
            RaiseEvent OnMinDetected(Me, New System.EventArgs)
        End If
        PCondition = TypeOfCondition.CRunning
    End Sub
    ''' <summary>
    ''' The angle is derived with clsBVMathFunc.CalcAngle before the same widening test.
    ''' </summary>
    Public Sub StorageMaxFase(ByRef intFx As ComplexBinomical)
        Dim intAngle As Single
        intAngle = clsBVMathFunc.CalcAngle(intFx, False)
        If MaxValue < intAngle Then
            intSecondMaxValue = MaxValue
            MaxValue = intAngle
            RaiseEvent OnMaxDetected(Me, New System.EventArgs)
        End If
        If MinValue > intAngle Then
            intSecondMinValue = MinValue
            MinValue = intAngle
            RaiseEvent OnMinDetected(Me, New System.EventArgs)
        End If
        PCondition = TypeOfCondition.CRunning
    End Sub
    ''' <summary>
    ''' The copy is built from the current Min, Max, ScreenMin and ScreenMax only; event handlers
    ''' stay attached to the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim NewScale As New BVScale
        NewScale.Reset(Min, Max, ScreenMin, ScreenMax)
        Return NewScale
    End Function
End Class

''' <summary>
''' Adds a point count to the scale, so the range is split into evenly spaced grid positions indexed
''' from zero.
''' </summary>
Public Class BVScaleDiscrete
    Inherits BVScale
    ''' <summary>
    ''' Default of 100; StorageBase sets 50 for its X scale.
    ''' </summary>
    Protected intNumberOfPoints As Integer = 100
    Public Property NumberOfPoints() As Integer
        Get
            NumberOfPoints = intNumberOfPoints
        End Get
        Set(ByVal Value As Integer)
            ' Counts below one are rejected; Stop breaks into a debugger before the exception is
            ' thrown. Setting the current value again changes nothing.
            If Value > 0 Then
                If Not intNumberOfPoints = Value Then
                    intNumberOfPoints = Value
                End If
            Else
                Stop
                Throw New Exception("number of points must be greater than Zero")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Default property, so scale(i) gives grid position i: i steps of GetDiscreteDY above
    ''' MinValue. With a span of 20 over 50 points, index 49 is MinValue plus 49 × 20/49, that is
    ''' MinValue + 20.
    ''' </summary>
    Default Public ReadOnly Property GetIndependentVar(ByVal Index As Integer) As Single
        Get
            Return Index * GetDiscreteDY + MinValue
        End Get
    End Property
    ''' <summary>
    ''' Maps grid position i to screen units through the inherited Scale and OriginOrdinate.
    ''' </summary>
    Public Overridable ReadOnly Property GetIndependentVarScaled(ByVal Index As Integer) As Single
        Get
            Return GetIndependentVar(Index) * Scale + OriginOrdinate
        End Get
    End Property
    Public ReadOnly Property GetDiscreteDY() As Single
        Get
            ' Step between grid positions: N points make N − 1 gaps, so -10 to 10 with 50 points
            ' gives 20/49 ≈ 0.408. With one point the divisor is zero and floating-point division
            ' yields infinity or NaN instead of an error.
            Return (GetMax - GetMin) / (intNumberOfPoints - 1)
        End Get
    End Property
    ''' <summary>
    ''' Copies the point count as well as the range, so the clone yields the same grid.
    ''' </summary>
    Public Function Clone() As Object
        Dim NewScale As New BVScaleDiscrete
        NewScale.Reset(Min, Max, ScreenMin, ScreenMax)
        NewScale.NumberOfPoints = intNumberOfPoints
        Return NewScale
    End Function
End Class

''' <summary>
''' Converts axis spans into scale ratios so a plot keeps its proportions; every setter and Reset
''' recomputes the factors at once.
''' </summary>
Public Class clsXYFactor
    Protected MaxValueX As Single
    Protected MinValueX As Single
    Protected MaxValueY As Single
    Protected MinValueY As Single
    Protected Dx As Single
    Protected Dy As Single
    Public blnAutoResize As Boolean
    Protected FactorX As Single
    Protected FactorY As Single
    'Modifica la escena para que el dibujo no se deforme
    Public ReadOnly Property XFactor() As Single
        Get
            XFactor = FactorX
        End Get
    End Property
    Public ReadOnly Property YFactor() As Single
        Get
            YFactor = FactorY
        End Get
    End Property
    Public Property MaxX() As Single
        Get
            MaxX = MaxValueX
        End Get
        Set(ByVal Value As Single)
            MaxValueX = Value
            CalculateFactor()
        End Set
    End Property
    Public Property MinX() As Single
        Get
            MinX = MinValueX
        End Get
        Set(ByVal Value As Single)
            MinValueX = Value
            CalculateFactor()
        End Set
    End Property
    Public Property MaxY() As Single
        Get
            MaxY = MaxValueY
        End Get
        Set(ByVal Value As Single)
            MaxValueY = Value
            CalculateFactor()
        End Set
    End Property
    Public Property MinY() As Single
        Get
            MinY = MinValueY
        End Get
        Set(ByVal Value As Single)
            MinValueY = Value
            CalculateFactor()
        End Set
    End Property
    ''' <summary>
    ''' Changes only the Y range; the X range keeps its last values.
    ''' </summary>
    Public Overridable Sub Reset(ByVal MinY As Single, ByVal MaxY As Single)
        MaxValueY = MaxY
        MinValueY = MinY
        CalculateFactor()
    End Sub
    Public Overridable Sub Reset(ByVal MinX As Single, ByVal MaxX As Single, ByVal MinY As Single, ByVal MaxY As Single)
        MaxValueX = MaxX
        MinValueX = MinX
        MaxValueY = MaxY
        MinValueY = MinY
        CalculateFactor()
    End Sub

    ''' <summary>
    ''' Y is scaled relative to X: X from -10 to 10 and Y from 0 to 5 give Dx 20, Dy 5, FactorY 4
    ''' and FactorX 1. A zero Y span sets FactorY to 1 and leaves FactorX as it was.
    ''' </summary>
    Protected Overridable Sub CalculateFactor()
        Dy = MaxValueY - MinValueY
        Dx = MaxValueX - MinValueX
        If Dy = 0 Then
            FactorY = 1
        Else
            FactorY = Dx / Dy
            FactorX = 1
        End If
    End Sub
End Class

''' <summary>
''' Adds a Z axis; the factors are then measured against whichever of the three spans is largest.
''' </summary>
Public Class clsXYZFactor
    Inherits clsXYFactor
    Protected MaxValueZ As Single
    Protected MinValueZ As Single
    Private Dz As Single
    Private FactorZ As Single
    'modifica la escena para que el dibujo no se deforme
    Public ReadOnly Property ZFactor() As Single
        Get
            ZFactor = FactorZ
        End Get
    End Property
    Public Property Maxz() As Single
        Get
            Maxz = MaxValueZ
        End Get
        Set(ByVal Value As Single)
            MaxValueZ = Value
            CalculateFactor()
        End Set
    End Property
    Public Property Minz() As Single
        Get
            Minz = MinValueZ
        End Get
        Set(ByVal Value As Single)
            MinValueZ = Value
            CalculateFactor()
        End Set
    End Property
    ''' <summary>
    ''' Overrides the two-argument Y reset, so on this class, even through a clsXYFactor reference,
    ''' the pair sets the Z range and leaves Y untouched.
    ''' </summary>
    Public Overloads Overrides Sub Reset(ByVal MinZ As Single, ByVal MaxZ As Single)
        MaxValueZ = MaxZ
        MinValueZ = MinZ
        CalculateFactor()
    End Sub
    Public Overloads Overrides Sub Reset(ByVal MinX As Single, ByVal MaxX As Single, ByVal MinY As Single, ByVal MaxY As Single)
        MaxValueX = MaxX
        MaxValueY = MaxY
        MinValueX = MinX
        MinValueY = MinY
        CalculateFactor()
    End Sub


    ''' <summary>
    ''' Sets all six limits before a single recalculation, instead of the intermediate factors each
    ''' setter would compute.
    ''' </summary>
    Overloads Sub Reset(ByVal MinX As Single, ByVal MaxX As Single, ByVal MinY As Single, ByVal MaxY As Single, ByVal MinZ As Single, ByVal MaxZ As Single)
        MaxValueX = MaxX
        MinValueX = MinX
        MaxValueY = MaxY
        MinValueY = MinY
        MaxValueZ = MaxZ
        MinValueZ = MinZ
        CalculateFactor()
    End Sub
    Protected Overrides Sub CalculateFactor()
        Dy = MaxValueY - MinValueY
        Dx = MaxValueX - MinValueX
        Dz = MaxValueZ - MinValueZ
        ' The largest span gets factor 1 and the others become fractions of it. Example: Dx 20, Dy
        ' 10, Dz 5 takes the outer else, then Dx > Dz, giving FactorX 1, FactorY 0.5, FactorZ
        ' 0.25. Ties go to X over Y and to Z over the other two.
        If Dy > Dx Then
            '0y1,x2
            If Dy > Dz Then
                'si y z,x menos dimension 
                FactorY = 1
                FactorZ = Dz / Dy
                FactorX = Dx / Dy
            Else
                FactorY = Dy / Dz
                FactorZ = 1
                FactorX = Dx / Dz
            End If
        Else
            ' 0x1,y2
            If Dx > Dz Then
                'si y z,y menos dimension 
                FactorY = Dy / Dx
                FactorZ = Dz / Dx
                FactorX = 1
            Else
                FactorY = Dy / Dz
                FactorZ = 1
                FactorX = Dx / Dz
            End If
        End If
        'problema con zfactor 
        If Dz = 0 Then
            ' A zero Z span would otherwise leave FactorZ at 0 when another span is largest, so it
            ' is forced to 1. When all spans are zero, the X and Y factors come from 0/0 and are
            ' NaN.
            FactorZ = 1
        End If
    End Sub
End Class

''' <summary>
''' Holds what every storage shares: an instance id, the X grid scale, the real and imaginary value
''' scales, a stale flag and the readiness condition.
''' </summary>
Public MustInherit Class StorageBase
    Implements IIdentificable, IScreen
    ''' <summary>
    ''' Shared across every storage type, so Count reports how many instances have been created in
    ''' total rather than anything about this object.
    ''' </summary>
    Protected Shared GralId As Integer
    Protected intId As Integer
    Protected objBVMath As BVMathFunctions
    Protected intScaleX As BVScaleDiscrete
    Protected intScaleReal As BVScale
    Protected intScaleImag As BVScale
    Protected PCondition As TypeOfCondition = TypeOfCondition.CNotReady
    Public Event OnDataChanged(ByVal Sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Stale flag: True means the stored samples no longer match the range, expression or view and
    ''' must be computed again before use.
    ''' </summary>
    Protected intDataChanged As Boolean
    Protected blnResetOldScale As Boolean
    Public ReadOnly Property Id() As Integer Implements IIdentificable.Id
        Get
            Id = intId
        End Get
    End Property
    Public ReadOnly Property Count() As Integer Implements IIdentificable.Count
        Get
            Count = GralId
        End Get
    End Property
    'Cuidado, cuando se modifica el valor se dispara el evento
    Property StartX() As Single
        Get
            StartX = intScaleX.Min
        End Get
        Set(ByVal Value As Single)
            ' Through a StorageBase reference this setter runs and raises the base OnDataChanged,
            ' not the event Storage2DParseU declares with Shadows.
            intScaleX.Min = Value
            RaiseDataChanged()
        End Set
    End Property
    'Cuidado, cuando se modifica el valor se dispara el evento        
    Public Property EndX() As Single
        Get
            EndX = intScaleX.Max
        End Get
        Set(ByVal Value As Single)
            intScaleX.Max = Value
            RaiseDataChanged()
        End Set
    End Property
    ''' <summary>
    ''' Marks the samples stale and raises OnDataChanged, for the range setters of this class and
    ''' of the 3D grid.
    ''' </summary>
    Protected Sub RaiseDataChanged()
        intDataChanged = True
        RaiseEvent OnDataChanged(Me, New EventArgs)
    End Sub
    Public ReadOnly Property DX() As Single
        Get
            Return intScaleX.GetDY
        End Get
    End Property
    Public ReadOnly Property CenterX() As Single
        Get
            Return 0.5 * (intScaleX.Max + intScaleX.Min)
        End Get
    End Property
    ''' <summary>
    ''' Declared without a type, so callers receive the TypeOfCondition value as Object.
    ''' </summary>
    Public ReadOnly Property Condition()
        Get
            Condition = PCondition
        End Get
    End Property
    Public Property ScreenRect() As System.Drawing.Rectangle Implements IScreen.ScreenRect
        Get
            ' Screen Y grows downward, so the top edge is the real scale's ScreenMax and the
            ' bottom its ScreenMin; the imaginary scale is not read here.
            ScreenRect = System.Drawing.Rectangle.FromLTRB(intScaleX.ScreenMin, intScaleReal.ScreenMax, intScaleX.ScreenMax, intScaleReal.ScreenMin)
        End Get
        Set(ByVal Value As System.Drawing.Rectangle)
            ' Both value scales get the same vertical span with the top mapped to ScreenMax, so
            ' real and imaginary views draw in the same rectangle.
            intScaleX.ScreenMax = Value.Right
            intScaleX.ScreenMin = Value.X
            intScaleReal.ScreenMax = Value.Y
            intScaleReal.ScreenMin = Value.Bottom
            intScaleImag.ScreenMax = Value.Y
            intScaleImag.ScreenMin = Value.Bottom
        End Set
    End Property
    Public Property ResetScaleOnChange() As Boolean
        Get
            Return blnResetOldScale
        End Get
        Set(ByVal Value As Boolean)
            blnResetOldScale = Value
        End Set
    End Property
    ''' <summary>
    ''' Each new storage takes the next id; X starts at -10 to 10 with 50 points, a count the
    ''' derived constructor matches when sizing its arrays.
    ''' </summary>
    Public Sub New()
        intId = GralId
        GralId += 1
        objBVMath = New BVMathFunctions
        intScaleReal = New BVScale
        intScaleImag = New BVScale
        intScaleX = New BVScaleDiscrete
        intScaleReal.Reset()
        intScaleImag.Reset()
        intScaleX.Reset(-10, 10)
        intScaleX.NumberOfPoints = 50
        ' By default the old extremes are cleared before every recomputation.
        blnResetOldScale = True
    End Sub
End Class

''' <summary>
''' Adds the sample arrays and how X is chosen: generated from the grid or taken from a caller's
''' vector.
''' </summary>
Public MustInherit Class Storage2D
    Inherits StorageBase
    Protected TypeOfSubGraph As SubGraphType
    Protected intScanMode As EScanType
    ''' <summary>
    ''' The real part of each element holds the X value; both arrays must hold at least
    ''' NumberOfPoints elements because Storage loops over that count.
    ''' </summary>
    Protected ArrayX() As ComplexUndefinied
    Protected ArrayValue() As ComplexUndefinied
    Public Sub New()
        Reset()
    End Sub
    ''' <summary>
    ''' Runs from the constructor; being non-virtual it does not reach the derived class's Reset, so
    ''' array sizing is left to the derived constructor.
    ''' </summary>
    Protected Overloads Sub Reset()
        intScaleReal.Reset()
        intScaleImag.Reset()
        intScanMode = EScanType.Linear
        PCondition = TypeOfCondition.CReady
    End Sub
    ''' <summary>
    ''' The Single value is rounded to Integer by banker's rounding, so 2.5 becomes 2. A derived
    ''' storage overrides this to resize its arrays.
    ''' </summary>
    Overloads Overridable Sub Reset(ByVal Points As Single)
        intScaleX.NumberOfPoints = Points
        Reset()
    End Sub
    ''' <summary>
    ''' The range is set first, then the virtual Reset(Points), which in Storage2DParseU resizes the
    ''' arrays and raises OnDataChanged.
    ''' </summary>
    Overloads Sub Reset(ByVal XStart As Single, ByVal XEnd As Single, ByVal Points As Single)
        intScaleX.Min = XStart
        intScaleX.Max = XEnd
        Reset(Points)
    End Sub
    Property ScanMode() As EScanType
        Get
            Return intScanMode
        End Get
        Set(ByVal Value As EScanType)
            ' Custom can only be entered through ScanVector, which also supplies the X values; any
            ' other mode set later makes Storage generate X from the grid again.
            If Value <> EScanType.Custom Then
                intScanMode = Value
            Else
                Stop
            End If
        End Set
    End Property
    ''' <summary>
    ''' The caller's array itself is kept, not a copy. The samples follow its length and are
    ''' taken again at its X values on the next read.
    ''' </summary>
    Sub ScanVector(ByVal v() As ComplexUndefinied)
        ' An empty array makes the point count setter throw after ArrayX and the mode have already
        ' changed. OnDataChanged is not raised here; only the stale flag is set.
        ArrayX = v
        intScanMode = EScanType.Custom
        intScaleX.NumberOfPoints = v.Length
        ReDim ArrayValue(v.GetUpperBound(0))
        intDataChanged = True
    End Sub
    ''' <summary>
    ''' Switches each stored value to the form the view reads: binomial for real and imaginary
    ''' views, polar for the rest.
    ''' </summary>
    Protected Sub ConvertTo()
        Dim Index As Integer
        For Index = 0 To ArrayValue.GetUpperBound(0)
            ArrayValue(Index).ConvertTo(If(TypeOfSubGraph = SubGraphType.TReal Or TypeOfSubGraph = SubGraphType.TImag, ETypeOfComplex.Binomical, ETypeOfComplex.Polar), True)
        Next
    End Sub

End Class


''' <summary>
''' Storage for one expression of x parsed by BVParse. Reads of DataArray or IndependientVarArray
''' run Storage while the stale flag is set, so callers see samples computed after the latest change
''' unless parsing fails.
''' </summary>
Public Class Storage2DParseU
    Inherits Storage2D
    Implements IStorageOut, IStorage2DUnd, IisComunicable, ICalcU, ICalcPointF
    Public Event SendMessage As IisComunicable.SendMessageEventHandler Implements IisComunicable.SendMessage
    ''' <summary>
    ''' WithEvents lets OnParseChanged mark the samples stale when the parser reports an expression
    ''' or parameter change.
    ''' </summary>
    Protected WithEvents objParse As New BVParse
    ''' <summary>
    ''' Shadows the base event: this class's setters raise this one, while RaiseDataChanged in
    ''' StorageBase raises the base event, so a handler must attach to the one it expects.
    ''' </summary>
    Public Shadows Event OnDataChanged As IStorageOut.OnDataChangedEventHandler Implements IStorageOut.OnDataChanged
    ''' <summary>
    ''' The base constructors have already reset the scales and set X to 50 points; an upper bound
    ''' of 49 gives the matching 50 elements.
    ''' </summary>
    Public Sub New()
        intDataChanged = True
        ' y = f(x) is plotted as its real part unless the caller picks another view.
        TypeOfSubGraph = SubGraphType.TReal
        ReDim ArrayValue(49)
        ReDim ArrayX(49)
    End Sub
    Public Sub OnParseChanged(ByVal sender As Object, ByVal e As ParseEventArgs) Handles objParse.OnEcuationChanged, objParse.OnParamsChanged
        intDataChanged = True
        RaiseEvent OnDataChanged(Me, New System.EventArgs)
    End Sub
    'Cuidado, cuando se modifica el valor se dispara ambos eventos
    Public Shadows Property StartX() As Single
        Get
            StartX = intScaleX.Min
        End Get
        Set(ByVal Value As Single)
            ' Shadows the base property and raises only this class's OnDataChanged; through a
            ' StorageBase reference the base setter and base event run instead.
            intScaleX.Min = Value
            intDataChanged = True
            RaiseEvent OnDataChanged(Me, New System.EventArgs)
        End Set
    End Property
    'Cuidado, cuando se modifica el valor se dispara ambos eventos
    Public Shadows Property EndX() As Single
        Get
            EndX = intScaleX.Max
        End Get
        Set(ByVal Value As Single)
            intScaleX.Max = Value
            intDataChanged = True
            RaiseEvent OnDataChanged(Me, New System.EventArgs)
        End Set
    End Property
    Public ReadOnly Property DataChanged() As Boolean Implements IStorageOut.DataChanged
        Get
            Return intDataChanged
        End Get
    End Property

    ''' <summary>
    ''' Index is untyped and passed on as Object. The X in the point comes from the scale's grid
    ''' through its default property, not from ArrayX, so after ScanVector it does not show the
    ''' scanned X values.
    ''' </summary>
    Default Public ReadOnly Property GetPoint(ByVal index) As PointComplexUndefinied2D
        Get
            Return New PointComplexUndefinied2D(DataArray(index), intScaleX(index))
        End Get
    End Property

    Public ReadOnly Property GetIndependentVar(ByVal Index) As Single
        Get
            Return intScaleX.GetIndependentVar(Index)
        End Get
    End Property
    Public ReadOnly Property GetIndependentVarScaled(ByVal Index) As Single
        Get
            Return intScaleX.GetIndependentVarScaled(Index)
        End Get
    End Property
    ''' <summary>
    ''' Returns the internal array itself, so changes a caller makes persist until the next
    ''' recomputation overwrites them.
    ''' </summary>
    ReadOnly Property DataArray() As ComplexUndefinied() Implements IStorage2DUnd.DataArray
        Get
            If intDataChanged Then Storage()
            Return ArrayValue
        End Get
    End Property
    ReadOnly Property IndependientVarArray() As ComplexUndefinied() Implements IStorage2DUnd.IndependientVarArray
        Get
            If intDataChanged Then Storage()
            Return ArrayX
        End Get
    End Property
    ''' <summary>
    ''' Results of the last calculation and parse, read straight from the parser.
    ''' </summary>
    ReadOnly Property CalcResult() As TypeOfCalcError
        Get
            Return objParse.CalcResult
        End Get
    End Property
    ReadOnly Property ParseResult() As TypeOfParseError
        Get
            Return objParse.ParseResult
        End Get
    End Property
    Property StrToParse() As String
        Get
            Return objParse.strToParse
        End Get
        Set(ByVal Value As String)
            objParse.strToParse = Value
        End Set
    End Property
    ''' <summary>
    ''' The parameter goes straight to the parser; this method does not set the stale flag itself.
    ''' </summary>
    Function addParam(ByVal newParam As Parameters) As AddParamResult
        Dim ParamResult As AddParamResult = objParse.addParam(newParam)
        Return ParamResult
    End Function
    'cambia el tipo de grafica a mostrar 
    Property SubGraphMode() As SubGraphType Implements IStorage.SubGraphMode
        Get
            SubGraphMode = TypeOfSubGraph
        End Get
        Set(ByVal Value As SubGraphType)
            ' Stored values are converted at once to the form the new view reads, then the stale
            ' flag forces fresh samples on the next read.
            If Not TypeOfSubGraph = Value Then
                TypeOfSubGraph = Value
                ConvertTo()
                ' The scales follow the view, so the samples are taken again.
                intDataChanged = True
                RaiseEvent OnDataChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property
    Overloads ReadOnly Property ScaleX() As BVScaleDiscrete Implements IStorage.ScaleX
        Get
            ScaleX = intScaleX
        End Get
    End Property
    ''' <summary>
    ''' Imaginary and angle views read the imaginary scale; every other view reads the real scale,
    ''' which in polar views holds the modulo.
    ''' </summary>
    Overloads ReadOnly Property ScaleY() As BVScale Implements IStorage.ScaleY
        Get
            'Caso complejo incluir la fase
            If TypeOfSubGraph = SubGraphType.TImag Or TypeOfSubGraph = SubGraphType.TAngle Then
                ScaleY = intScaleImag
            Else
                ScaleY = intScaleReal
            End If
        End Get
    End Property
    Public ReadOnly Property ScaleR() As BVScale Implements IStorage.ScaleR
        Get
            ScaleR = intScaleReal
        End Get
    End Property
    Public ReadOnly Property ScaleI() As BVScale Implements IStorage.ScaleI
        Get
            ScaleI = intScaleImag
        End Get
    End Property

    Public Function Calc(ByRef z As ComplexBinomical) As ComplexBinomical
        Return objParse.Calc(z)
    End Function
    ''' <summary>
    ''' Evaluates at the binomial form of s and wraps the result as a ComplexUndefinied.
    ''' </summary>
    Public Function Calc(ByVal s As ComplexUndefinied) As ComplexUndefinied Implements ICalcU.Calc
        Return New ComplexUndefinied(objParse.Calc(s.binomical))
    End Function

    Public Function Calc(ByVal p As System.Drawing.PointF) As System.Drawing.PointF Implements MineLin.ICalcPointF.Calc
        Stop
    End Function

    Overloads Function ModifyParam(ByVal ModParam As Parameters) As AddParamResult
        ' The parser's Boolean becomes Changed or NoAvailable, and the samples are marked stale
        ' either way. OnDataChanged is not raised here.
        Dim ParamResult As AddParamResult = If(objParse.ModifyParam(ModParam), AddParamResult.Changed, AddParamResult.NoAvailable)
        If ParamResult = AddParamResult.Changed Then
            intDataChanged = True
        End If
        intDataChanged = True
        Return ParamResult
    End Function
    ''' <summary>
    ''' ReDim without Preserve drops the old samples and any vector from ScanVector, while the scan
    ''' mode stays as it is. Sizing from NumberOfPoints keeps Storage's loop in bounds.
    ''' </summary>
    Public Overloads Sub Reset()
        'esta funcion sirve para el reset
        intScaleReal.Reset()
        intScaleImag.Reset()
        ReDim ArrayValue(intScaleX.NumberOfPoints - 1)
        ReDim ArrayX(intScaleX.NumberOfPoints - 1)
        PCondition = TypeOfCondition.CReady
        intDataChanged = True
        RaiseEvent OnDataChanged(Me, New System.EventArgs)
    End Sub
    Public Overloads Overrides Sub Reset(ByVal Points As Single)
        Reset(Points, Points)
    End Sub
    ''' <summary>
    ''' PointsX is rounded to an Integer count before Reset resizes the arrays to it.
    ''' </summary>
    Public Overloads Sub Reset(ByVal PointsX As Single, ByVal PointsY As Single)
        'No utilizo la segunda dimencion
        intScaleX.NumberOfPoints = PointsX
        ArrayValue = Nothing
        Reset()
    End Sub
    Protected Sub ResetScale()
        'Reset de intScaleReal e Imaginarios
        If blnResetOldScale Then
            ' With the flag off, the old extremes stay, and since StorageMax only widens, the
            ' range can grow across recomputations but never shrink.
            intScaleImag.Reset(False)
            intScaleReal.Reset(False)
        End If
    End Sub
    ''' <summary>
    ''' Recomputes only when stale. If parsing reports an error, the arrays keep their earlier
    ''' values and the flag stays set, so the next read tries again.
    ''' </summary>
    Public Sub Storage() Implements IStorage.Storage
        Dim DY As Single
        Dim Min As Single
        Dim NPoints As Integer
        If intDataChanged Then
            If objParse.Parse() <> BVParse.TypeOfFunction.fError Then
                ResetScale()
                Min = intScaleX.Min
                ' The loop bound is the last index, NumberOfPoints − 1.
                NPoints = intScaleX.NumberOfPoints - 1
                DY = intScaleX.GetDiscreteDY
                Dim i As Integer
                ' Real and imaginary views store binomial results and track each part on its own
                ' scale. Other views store polar results, with the modulo tracked on the real
                ' scale and the angle on the imaginary one.
                If TypeOfSubGraph = SubGraphType.TReal Or TypeOfSubGraph = SubGraphType.TImag Then
                    For i = 0 To NPoints
                        ' Grid X: with Min -10 and a step of 20/49, i = 49 gives -10 + 49 × 20/49
                        ' = 10.
                        If intScanMode <> EScanType.Custom Then ArrayX(i).real = DY * i + Min
                        'Calculo el y(x) para los valores calculados
                        ArrayValue(i).binomical = objParse.Calc(ArrayX(i).binomical)
                        'Veo si los valor calculados son los mayores 
                        intScaleReal.StorageMax(ArrayValue(i).real)
                        intScaleImag.StorageMax(ArrayValue(i).imaginario)
                    Next
                Else
                    ' One Complex is reused to convert each result to polar form.
                    Dim CTemp As New Complex
                    For i = 0 To NPoints
                        If intScanMode <> EScanType.Custom Then ArrayX(i).real = DY * i + Min
                        'Calculo el y(x) para los valores calculados
                        CTemp.binomical = objParse.Calc(ArrayX(i).binomical)
                        'Veo si los valor calculados son los mayores 
                        ArrayValue(i).polar = CTemp.polar
                        intScaleReal.StorageMax(CTemp.modulo)
                        intScaleImag.StorageMax(CTemp.angulo)
                    Next
                End If
                ' Cleared only after every point is stored.
                intDataChanged = False
            End If
        End If
    End Sub
End Class
