''' <summary>
''' Samples a Laplace-domain system along the imaginary axis to produce Bode data. Each x value
''' becomes the imaginary part, with zero real part, of the point that LaplaceSystemCalc evaluates.
''' The results and the x samples sit in two arrays that are filled lazily. Any change to the range,
''' sub-graph mode, point count or the system's equation sets intDataChanged and raises
''' OnDataChanged, and the next read of DataArray or IndependientVarArray runs Storage. Storage
''' picks linear or logarithmic spacing by intScanMode and widens the real and imaginary scales to
''' the values it sees. Ranges that cannot be scanned are refused with a SendMessage text, and the
''' old range stays.
''' </summary>
Public Class Storage2DBodeU
    Inherits Storage2D
    Implements IStorageOut, IStorage2DUnd, IisComunicable, IStorageSing


#Region "Declaraciones de Variables protegidas"
    ''' <summary>
    ''' Raised whenever the cached samples go stale. A listener that then reads DataArray gets
    ''' freshly computed values.
    ''' </summary>
    Public Event OnDataChanged As IStorageOut.OnDataChangedEventHandler Implements IStorageOut.OnDataChanged
#End Region

#Region "Comunication with parent"
    Public Event SendMessage As IisComunicable.SendMessageEventHandler Implements IisComunicable.SendMessage
#End Region

#Region "Declaraciones de variables privadas"
    ''' <summary>
    ''' WithEvents lets OnEcuationChanged hear equation edits. Constelation hands out this same
    ''' instance, so edits made through it also invalidate the samples.
    ''' </summary>
    Protected WithEvents objConstelation As New LaplaceSystemCalc
#End Region

#Region "Metodos añadidos a la interfaz privada"
    ''' <summary>
    ''' Only marks the data stale and forwards the event. The evaluation waits until DataArray or
    ''' IndependientVarArray is read.
    ''' </summary>
    Public Sub OnEcuationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles objConstelation.OnEcuationChanged
        intDataChanged = True
        RaiseEvent OnDataChanged(Me, e)
    End Sub
#End Region

#Region "Constructor y destructor"
    Public Sub New()

        ' Fifty samples until Reset sizes both arrays from intScaleX.NumberOfPoints.
        ReDim ArrayValue(49)
        ReDim ArrayX(49)
        intDataChanged = True
        intScanMode = EScanType.Logarithmic
        ' Runs after the logarithmic mode is set, so ScanRange's start > 0 check applies. The
        ' range 1 to 1000 spans three decades.
        ScanRange(1, 1000)


    End Sub
#End Region

#Region "añadidos a la interfaz publica"

#Region "Properties"
    Public ReadOnly Property StartX() As Single
        Get
            Return intScaleX.Min
        End Get
    End Property

    Public ReadOnly Property EndX() As Single
        Get
            Return intScaleX.Max
        End Get
    End Property

    Public ReadOnly Property DataChanged() As Boolean Implements IStorageOut.DataChanged
        Get
            Return intDataChanged
        End Get
    End Property

    ''' <summary>
    ''' Default property: obj(i) gives the x value of sample i as the discrete scale computes it,
    ''' without running Storage.
    ''' </summary>
    Default Public Overloads ReadOnly Property GetIndependentVar(ByVal Index) As Single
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
    ''' Runs Storage first when stale. The returned array is the one Storage fills in place on later
    ''' recomputes.
    ''' </summary>
    Public ReadOnly Property DataArray() As ComplexUndefinied() Implements IStorage2DUnd.DataArray
        Get
            If intDataChanged Then Storage()
            Return ArrayValue
        End Get
    End Property
    Public ReadOnly Property IndependientVarArray() As ComplexUndefinied() Implements IStorage2DUnd.IndependientVarArray
        Get
            If intDataChanged Then Storage()
            Return ArrayX
        End Get
    End Property

    Public ReadOnly Property Constelation() As LaplaceSystemCalc Implements IStorageSing.Constelation
        Get
            Return objConstelation
        End Get
    End Property
    Public Overloads Property SubGraphMode() As SubGraphType Implements IStorage.SubGraphMode
        Get
            Return TypeOfSubGraph
        End Get
        Set(ByVal Value As SubGraphType)
            ' Setting the same mode again is a no-op. The scales follow the view, so a different
            ' mode takes the samples again and tells the listeners.
            If TypeOfSubGraph <> Value Then
                TypeOfSubGraph = Value
                ConvertTo()
                intDataChanged = True
                RaiseEvent OnDataChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Public ReadOnly Property ScaleX() As BVScaleDiscrete Implements IStorage.ScaleX
        Get
            Return intScaleX
        End Get
    End Property

    Public ReadOnly Property ScaleY() As BVScale Implements IStorage.ScaleY
        Get
            ' Imaginary and angle views plot against intScaleImag. Real, modulus and any other
            ' view use intScaleReal.
            Return If((TypeOfSubGraph = SubGraphType.TImag Or TypeOfSubGraph = SubGraphType.TAngle), intScaleImag, intScaleReal)
        End Get
    End Property

    Public ReadOnly Property ScaleR() As BVScale Implements IStorage.ScaleR
        Get
            Return intScaleReal
        End Get
    End Property

    Public ReadOnly Property ScaleI() As BVScale Implements IStorage.ScaleI
        Get
            Return intScaleImag
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Resizes both arrays from the scale's point count, discarding every sample, and raises
    ''' OnDataChanged even when nothing else changed.
    ''' </summary>
    Public Overloads Sub Reset()
        intScaleReal.Reset()
        intScaleImag.Reset()
        ReDim ArrayValue(intScaleX.NumberOfPoints - 1)
        ReDim ArrayX(intScaleX.NumberOfPoints - 1)
        PCondition = TypeOfCondition.CReady
        intDataChanged = True
        RaiseEvent OnDataChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' The count is set first so the parameterless Reset sizes the arrays from it. For example,
    ''' Reset(100) leaves indices 0 to 99.
    ''' </summary>
    Public Overloads Overrides Sub Reset(ByVal Points As Single)
        intScaleX.NumberOfPoints = Points
        Erase ArrayValue
        Reset()
    End Sub
    ''' <summary>
    ''' The checks run in order: start must be below end, then a log scan needs start &gt; 0. (0,
    ''' 100) in log mode sends the log message and keeps the old range. (5, 5) sends the end-point
    ''' message. Only an actual change of Min or Max marks the data stale and raises the event.
    ''' </summary>
    Public Sub ScanRange(ByVal XStart As Single, ByVal XEnd As Single)
        If XStart < XEnd Then
            Dim DataChangedLocal As Boolean = False

            If intScanMode = EScanType.Logarithmic AndAlso XStart <= 0 Then
                RaiseEvent SendMessage(Me, "In Bode analisys with logarithmic axis Start point must be greater than 0")
                Exit Sub
            End If
            If intScaleX.Min <> XStart Then
                DataChangedLocal = True
                intScaleX.Min = XStart
            End If
            If intScaleX.Max <> XEnd Then
                DataChangedLocal = True
                intScaleX.Max = XEnd
            End If
            If DataChangedLocal Then
                intDataChanged = True
                RaiseEvent OnDataChanged(Me, New System.EventArgs)
            End If
        Else
            RaiseEvent SendMessage(Me, "End point must be greater than Start Point")
        End If
    End Sub

    ''' <summary>
    ''' Recomputes only when stale. ResetScale runs first so that, when blnResetOldScale is set, the
    ''' current view's scale starts clean before StorageMax gathers the new extremes.
    ''' </summary>
    Public Sub Storage() Implements IStorage.Storage
        If intDataChanged = False Then Exit Sub

        ResetScale()
        If intScanMode = EScanType.Linear Then
            StorageLin()
        ElseIf intScanMode = EScanType.Logarithmic Then
            StorageLog()
        Else
            ' A scan mode other than linear or logarithmic breaks into an attached debugger. The
            ' flag below is still cleared, so the arrays keep their old contents.
            Diagnostics.Debugger.Break()
        End If
        intDataChanged = False

    End Sub

#End Region

#Region "Deleagates of Methods"

#End Region

#End Region

#Region "métodos de la interfaz privada"
    Protected Sub ResetScale()
        ' Only the scale of the current view is reset. The other scale keeps its old extremes.
        If blnResetOldScale Then ScaleY.Reset(False)
    End Sub

#End Region

#Region "Stirage Method"
    Private Sub StorageLin()
        Dim i As Int32
        Dim intLocalMin As Single
        Dim intNumberOfPoints As Integer
        Dim dY As Single
        intLocalMin = intScaleX.Min
        intNumberOfPoints = intScaleX.NumberOfPoints - 1

        ' x_i = Min + i·dY, with the step taken from the discrete scale, for i from 0 to
        ' NumberOfPoints-1.
        dY = intScaleX.GetDiscreteDY

        ' H is taken at s = jw. Real and imaginary views keep the binomial result. Other views
        ' track modulus and angle on the scales.
        If TypeOfSubGraph = SubGraphType.TReal Or TypeOfSubGraph = SubGraphType.TImag Then
            For i = 0 To intNumberOfPoints
                ArrayX(i).real = dY * i + intLocalMin
                ' ComplexBinomical(0, x) puts x on the imaginary axis. Only the binomial part of
                ' the element is written.
                ArrayValue(i).binomical = objConstelation.Calc(New ComplexBinomical(0, ArrayX(i).real))
                intScaleReal.StorageMax(ArrayValue(i).real)
                intScaleImag.StorageMax(ArrayValue(i).imaginario)
            Next
        Else
            For i = 0 To intNumberOfPoints
                ArrayX(i).real = dY * i + intLocalMin
                ' The polar result keeps the phase that Calc summed.
                ArrayValue(i) = objConstelation.Calc(New ComplexUndefinied(0, ArrayX(i).real))
                intScaleReal.StorageMax(ArrayValue(i).modulo)
                intScaleImag.StorageMax(ArrayValue(i).angulo)
            Next i
        End If
    End Sub
    Private Sub StorageLog()
        Dim i As Int32
        Dim intLocalMin As Double
        Dim dY As Single
        Dim intLocalMax As Double
        intLocalMin = intScaleX.Min
        intLocalMax = intScaleX.Max
        ' Spaces the samples evenly in log10. For Min 1, Max 1000 and 50 points, dY = 3/49 ≈
        ' 0.0612, so x_0 = 1, each step multiplies by about 1.151, and x_49 = 1000.
        dY = Math.Log10(intLocalMax / intScaleX.Min)
        dY = dY / (intScaleX.NumberOfPoints - 1)
        If TypeOfSubGraph = SubGraphType.TReal Or TypeOfSubGraph = SubGraphType.TImag Then
            ' The loop follows ArrayX's upper bound while dY uses NumberOfPoints. Reset keeps the
            ' two equal, which is what puts the last sample on Max.
            For i = 0 To ArrayX.GetUpperBound(0)
                ArrayX(i).real = intLocalMin * Math.Pow(10, (dY * i))
                ArrayValue(i).binomical = objConstelation.Calc(New ComplexBinomical(0, ArrayX(i).real))
                intScaleReal.StorageMax(ArrayValue(i).real)
                intScaleImag.StorageMax(ArrayValue(i).imaginario)
            Next
        Else
            For i = 0 To ArrayX.GetUpperBound(0)
                ArrayX(i).real = intLocalMin * Math.Pow(10, (dY * i))
                ArrayValue(i) = objConstelation.Calc(New ComplexUndefinied(0, ArrayX(i).real))
                intScaleReal.StorageMax(ArrayValue(i).modulo)
                intScaleImag.StorageMax(ArrayValue(i).angulo)
            Next i
        End If
    End Sub
#End Region

End Class
