' Builds a 3D surface from a parsed text expression and stores each grid result as a
' ComplexUndefinied. GraphMode picks how points reach the parser: Complex passes z = x + i·y, and
' other modes pass x and y as two reals. SubGraphMode picks the stored form. Real and imaginary
' views keep the binomial result; the other views write modulus and angle into the real and
' imaginary slots. Changes to the expression, parameters or modes mark the grid stale and raise
' OnDataChanged, and DataArray then recomputes through Storage.
Imports BVUpDownH
Imports System.Math
Imports Microsoft.DirectX

Public Class Storage3DParseU
    Inherits Storage3D
    Implements IStorageOut, IStorage3DUnd, IInternalParse, IisComunicable

#Region "Comunication with parent"
    Public Event SendMessage As IisComunicable.SendMessageEventHandler Implements IisComunicable.SendMessage
#End Region

#Region "Declaraciones de variables protegidas"
    Public Event OnDataChanged As IStorageOut.OnDataChangedEventHandler Implements IStorageOut.OnDataChanged
    ' Array de datos
    Protected ArrayValue(,) As ComplexUndefinied
    Protected objParse As New BVParse
#End Region

#Region "constructor y destructor"
    ''' <summary>
    ''' Storage3D's constructor calls its own Reset, which sizes no array. The 50 by 50 grid,
    ''' matching Storage3DBase's default counts, is therefore allocated here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        intDataChanged = True
        ReDim ArrayValue(49, 49)
    End Sub
#End Region

#Region "añadidos a la interfaz privada"

#Region "Metodos privados añadidos a la interfaz"
#End Region

#End Region

#Region "Añadidos a la interfaz publica"

#Region "Methods"
    Public ReadOnly Property DataChanged() As Boolean Implements IStorageOut.DataChanged
        Get
            Return intDataChanged
        End Get
    End Property

    Public ReadOnly Property DataArray() As ComplexUndefinied(,) Implements IStorage3DUnd.DataArray
        Get
            ' Runs Storage first when the grid is stale.
            If intDataChanged Then Storage()
            Return ArrayValue
        End Get
    End Property

    ReadOnly Property CalcResult() As TypeOfCalcError Implements IInternalParse.CalcResult
        Get
            Return objParse.CalcResult
        End Get
    End Property

    ReadOnly Property ParseResult() As TypeOfParseError Implements IInternalParse.ParseResult
        Get
            Return objParse.ParseResult
        End Get
    End Property

    Property StrToParse() As String Implements IInternalParse.StrToParse
        Get
            Return objParse.strToParse
        End Get
        Set(ByVal Value As String)
            objParse.strToParse = Value
            intDataChanged = True
            RaiseEvent OnDataChanged(Me, New System.EventArgs)
        End Set
    End Property

    Function addParam(ByVal newParam As Parameters) As AddParamResult Implements IInternalParse.addParam
        Dim LocalResult As AddParamResult
        LocalResult = objParse.addParam(newParam)
        ' Added or Changed marks the grid stale and notifies listeners. Other results change
        ' nothing.
        If LocalResult = AddParamResult.Added Or LocalResult = AddParamResult.Changed Then
            intDataChanged = True
            RaiseEvent OnDataChanged(Me, New System.EventArgs)
        End If
        Return LocalResult
    End Function

    Property SubGraphMode() As SubGraphType Implements IStorage.SubGraphMode
        Get
            Return TypeOfSubGraph
        End Get
        Set(ByVal Value As SubGraphType)
            ' Only records the view and marks the grid stale. Stored values are not converted; the
            ' next Storage rebuilds them in the new form.
            If TypeOfSubGraph <> Value Then
                TypeOfSubGraph = Value
                intDataChanged = True
                RaiseEvent OnDataChanged(Me, New System.EventArgs)
            End If
        End Set
    End Property

    Property GraphMode() As GraphType
        Get
            Return TypeOfGraph
        End Get
        Set(ByVal Value As GraphType)
            ' One-variable graphs are refused with a message, and the mode is kept. Any other new
            ' mode marks the grid stale.
            If Value = GraphType.OneVariableX Then
                RaiseEvent SendMessage(Me, "One Variable is an Unsupported 3D format")
            Else
                If TypeOfGraph <> Value Then
                    intDataChanged = True
                    TypeOfGraph = Value
                    RaiseEvent OnDataChanged(Me, New System.EventArgs)
                End If
            End If
        End Set
    End Property

    ReadOnly Property ScaleX() As BVScaleDiscrete Implements IStorage.ScaleX
        Get
            Return intScaleX
        End Get
    End Property

    Public ReadOnly Property ScaleY() As BVScale Implements IStorage.ScaleY
        Get
            ' Real and modulus views plot against intScaleReal. Imaginary, angle and any other
            ' view use intScaleImag.
            Return If((TypeOfSubGraph = SubGraphType.TReal Or TypeOfSubGraph = SubGraphType.TModule), intScaleReal, intScaleImag)
        End Get
    End Property

    ''' <summary>
    ''' Default property: obj(True) gives the x count and obj(False) the y count. Both are read from
    ''' the array as last allocated, not from the scales.
    ''' </summary>
    Default ReadOnly Property NumberOfPoints(ByVal X As Boolean) As Int32
        Get
            If X Then
                Return ArrayValue.GetLength(0)
            Else
                Return ArrayValue.GetLength(1)
            End If
        End Get
    End Property
    Public Function Calc(ByRef z As ComplexBinomical) As ComplexBinomical Implements IInternalParse.Calc
        Return objParse.Calc(z)
    End Function

    Function ModifyParam(ByVal ModParam As Parameters) As AddParamResult Implements IInternalParse.ModifyParam
        If objParse.ModifyParam(ModParam) Then
            intDataChanged = True
            ' The result is returned by assigning to the function name.
            ModifyParam = AddParamResult.Changed
            RaiseEvent OnDataChanged(Me, New System.EventArgs)
        Else
            ModifyParam = AddParamResult.NoAvailable
        End If
    End Function

    ''' <summary>
    ''' Converts every stored value in place. CType maps the sub-graph value to ETypeOfComplex by
    ''' its numeric value.
    ''' </summary>
    Protected Sub ConvertTo()
        Dim i As Int32
        Dim j As Int32
        For i = 0 To ArrayValue.GetUpperBound(0)
            For j = 0 To ArrayValue.GetUpperBound(1)
                ArrayValue(i, j).ConvertTo(CType(TypeOfSubGraph, ETypeOfComplex), True)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Reallocates the grid at the current counts, discarding all values, and marks it stale
    ''' without raising an event.
    ''' </summary>
    Sub Reset()
        intScaleReal.Reset()
        intScaleImag.Reset()
        ReDim ArrayValue(intScaleX.NumberOfPoints - 1, intNumberOfPointsY - 1)
        PCondition = TypeOfCondition.CReady
        intDataChanged = True
    End Sub

    Sub Reset(ByVal Points As Single)
        Reset(Points, Points)
    End Sub

    Sub Reset(ByVal PointsX As Single, ByVal PointsY As Single)
        If intScaleX.NumberOfPoints <> PointsX Then intScaleX.NumberOfPoints = PointsX
        If intNumberOfPointsY <> PointsY Then intNumberOfPointsY = PointsY
        Erase ArrayValue
        Reset()
        ' Unlike the parameterless Reset, this also notifies, through the same RaiseDataChanged
        ' call that the StartY and EndY setters make.
        RaiseDataChanged()
    End Sub

    ''' <summary>
    ''' The range setters of the base classes raise the base event; listeners hear this one.
    ''' </summary>
    Private Sub OnRangeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.OnDataChanged
        RaiseEvent OnDataChanged(Me, e)
    End Sub

    Public Sub Storage() Implements IStorage.Storage
        ' Both paths return at once when the grid is current, so repeated calls cost nothing until
        ' something changes.
        If TypeOfGraph = GraphType.Complex Then
            StorageFunctionComplex3D()
        Else
            StorageFunctionXY3D()
        End If
    End Sub
#End Region
#End Region

#Region "Methods complex public but not inside the interface"

    Protected Sub StorageFunctionXY3D()
        If intDataChanged = False Then Exit Sub
        Dim dX As Single
        Dim dY As Single
        Dim i As Short
        Dim j As Short

        ' A failed parse returns with intDataChanged still set. Each later DataArray read tries
        ' again and meanwhile returns the old values.
        If objParse.Parse = BVParse.TypeOfFunction.fError Then Exit Sub
        Dim intMaxX As Short = intScaleX.NumberOfPoints - 1
        Dim intMaxY As Short = intNumberOfPointsY - 1
        ' Steps divide the span by count-1 so the last index lands on the end. x over -10..10 with
        ' 50 points steps 20/49 ≈ 0.408.
        dX = (intScaleX.Max - intScaleX.Min) / intMaxX
        dY = (intEndY - intStartY) / intMaxY

        If TypeOfSubGraph = SubGraphType.TReal Or TypeOfSubGraph = SubGraphType.TImag Then
            For i = 0 To intMaxX
                Dim dLocalX As Single
                dLocalX = dX * i + intScaleX.Min
                For j = 0 To intMaxY
                    Dim dLocalY As Single
                    dLocalY = dY * j + intStartY
                    ' Only the binomial part of the element is written.
                    ArrayValue(i, j).binomical = objParse.Calc(dLocalX, dLocalY)
                    intScaleReal.StorageMax(ArrayValue(i, j).real)
                    intScaleImag.StorageMax(ArrayValue(i, j).imaginario)
                Next j
            Next i
        Else
            ' Polar views store modulus and angle in the real and imaginary slots, as the complex
            ' branch does, and track them on the two scales.
            Dim C As New Complex
            ' C is one scratch value reused for every point. Its polar form is read right after
            ' each evaluation.
            For i = 0 To intMaxX
                Dim dLocalX As Single
                dLocalX = dX * i + intScaleX.Min
                For j = 0 To intMaxY
                    Dim dLocalY As Single
                    dLocalY = dY * j + intStartY
                    C.binomical = objParse.Calc(dLocalX, dLocalY)
                    ArrayValue(i, j).real = C.polar.Modulo
                    ArrayValue(i, j).imaginario = C.polar.Angulo
                    intScaleReal.StorageMax(C.modulo)
                    intScaleImag.StorageMax(C.angulo)
                Next j
            Next i
        End If
        intDataChanged = False
    End Sub
    ''' <summary>
    ''' Complex-mode fill: each point z = x + i·y is evaluated as one complex argument. dX spreads
    ''' intScaleX.GetDY over intMaxX steps.
    ''' </summary>
    Protected Sub StorageFunctionComplex3D()
        If intDataChanged = False Then Exit Sub

        Dim dX As Single
        Dim dY As Single
        Dim i As Short
        Dim j As Short
        Dim CompNumber As ComplexBinomical
        Dim intMaxX As Short
        Dim intMaxY As Short

        If objParse.Parse = BVParse.TypeOfFunction.fError Then Exit Sub
        intMaxX = intScaleX.NumberOfPoints - 1
        intMaxY = intNumberOfPointsY - 1
        ' A single column or row has no step to divide into. Its step is 0, so it sits at the
        ' range start.
        If intMaxX > 0 Then
            dX = intScaleX.GetDY / intMaxX
        Else
            dX = 0
        End If
        If intMaxY > 0 Then
            dY = (intEndY - intStartY) / intMaxY
        Else
            dY = 0
        End If
        ' Uses the same two storage forms as StorageFunctionXY3D, chosen by SubGraphMode.
        If TypeOfSubGraph = SubGraphType.TReal Or TypeOfSubGraph = SubGraphType.TImag Then
            For i = 0 To intMaxX
                CompNumber.Real = dX * i + intScaleX.Min
                For j = 0 To intMaxY
                    CompNumber.Imaginario = dY * j + intStartY
                    ArrayValue(i, j).binomical = objParse.Calc(CompNumber)
                    intScaleReal.StorageMax(ArrayValue(i, j).real)
                    intScaleImag.StorageMax(ArrayValue(i, j).imaginario)
                Next j
            Next i
        Else
            Dim C As New Complex
            For i = 0 To intMaxX
                CompNumber.Real = dX * i + intScaleX.Min
                For j = 0 To intMaxY
                    CompNumber.Imaginario = dY * j + intStartY
                    C.binomical = objParse.Calc(CompNumber)
                    ArrayValue(i, j).real = C.polar.Modulo
                    ArrayValue(i, j).imaginario = C.polar.Angulo
                    intScaleReal.StorageMax(C.modulo)
                    intScaleImag.StorageMax(C.angulo)
                Next j
            Next i
        End If
        intDataChanged = False
    End Sub
#End Region

#Region "Caso vacio añadido a la interfaz"
    ''' <summary>
    ''' Getters with no body return Nothing.
    ''' </summary>
    ReadOnly Property ScaleI() As BVScale Implements IStorage.ScaleI
        Get
        End Get
    End Property

    ReadOnly Property ScaleR() As BVScale Implements IStorage.ScaleR
        Get
        End Get
    End Property
#End Region

End Class
