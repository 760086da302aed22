' Evaluates a parsed text expression over a rectangular grid and caches the results as binomial
' complex numbers. x comes from intScaleX and y from StartY..EndY. Storage feeds each point as z =
' x + i·y, while StorageFunctionXY3D passes x and y as two real arguments. Setting the expression
' or changing parameters marks the cache stale, and DataArray recomputes on its next read. The
' interface's scale and sub-graph members have empty bodies here.
Imports BVUpDownH
Imports System.Math
Public Class Storage3DParseB
    Inherits Storage3D
    Implements IStorageOut, IStorage3DBin, IInternalParse

#Region "Declaraciones de variables protegidas"
    Public Event OnDataChanged As IStorageOut.OnDataChangedEventHandler Implements IStorageOut.OnDataChanged
    ' Array de datos
    Protected objParse As New BVParse
    ''' <summary>
    ''' Indexed (x, y): the first index runs over NumberOfPoints columns, the second over
    ''' intNumberOfPointsY rows.
    ''' </summary>
    Protected ArrayValue(,) As ComplexBinomical

#End Region

#Region "Comunication with parent"
    Public Event SendMessage As IisComunicable.SendMessageEventHandler Implements IisComunicable.SendMessage
#End Region

#Region "constructor y destructor"
    Public Sub New()
        MyBase.New()
        ' The base constructor runs Storage3D's Reset, which allocates nothing, so this class's
        ' Reset sizes ArrayValue to the default grid and marks it stale.
        Reset()
    End Sub
#End Region

#Region "añadidos a la interfaz privada"

#Region "Metodos privados añadidos a la interfaz"
#End Region

#End Region

#Region "añadidos a la interfaz publica"

#Region "Metodos publicos añadidos a la interfaz"
    ''' <summary>
    ''' Reallocates the grid at the current counts, dropping all values, and marks it stale. It
    ''' raises no event.
    ''' </summary>
    Public Shadows Sub Reset()
        intScaleReal.Reset()
        intScaleImag.Reset()
        PCondition = TypeOfCondition.CReady
        ReDim ArrayValue(intScaleX.NumberOfPoints - 1, intNumberOfPointsY - 1)
        intDataChanged = True
    End Sub
    Public Shadows Sub Reset(ByVal PointsX As Single, ByVal PointsY As Single)
        If intScaleX.NumberOfPoints <> PointsX Then intScaleX.NumberOfPoints = PointsX
        If intNumberOfPointsY <> PointsY Then intNumberOfPointsY = PointsY
        ' The grid is allocated here and again, at the same sizes, by the Reset() below.
        Erase ArrayValue
        ReDim ArrayValue(intScaleX.NumberOfPoints - 1, intNumberOfPointsY - 1)
        Reset()
    End Sub

    Public ReadOnly Property DataChanged() As Boolean Implements IStorageOut.DataChanged
        Get
            Return intDataChanged
        End Get
    End Property

    Public ReadOnly Property DataArray() As ComplexBinomical(,) Implements IStorage3DBin.DataArray
        Get
            If intDataChanged Then Storage()
            Return ArrayValue
        End Get
    End Property
    ''' <summary>
    ''' Evaluates one point directly and leaves the grid and the stale flag untouched.
    ''' </summary>
    Public Function Calc(ByRef z As ComplexBinomical) As ComplexBinomical Implements IInternalParse.Calc
        Return objParse.Calc(z)
    End Function

    ReadOnly Property ParseResult() As TypeOfParseError Implements IInternalParse.ParseResult
        Get
            Return objParse.ParseResult
        End Get
    End Property

    Public Property StrToParse() As String Implements IInternalParse.StrToParse
        Get
            Return objParse.strToParse
        End Get
        Set(ByVal Value As String)
            objParse.strToParse = Value
            intDataChanged = True
            RaiseEvent OnDataChanged(Me, New System.EventArgs)

        End Set
    End Property

    Public ReadOnly Property CalcResult() As TypeOfCalcError Implements IInternalParse.CalcResult
        Get
            Return objParse.CalcResult
        End Get
    End Property

    Public Function addParam(ByVal newParam As Parameters) As AddParamResult Implements IInternalParse.addParam
        Dim LocalResult As AddParamResult
        LocalResult = objParse.addParam(newParam)
        ' Added or Changed marks the grid stale, but no OnDataChanged is raised here; listeners
        ' see the change through DataChanged.
        If LocalResult = AddParamResult.Added Or LocalResult = AddParamResult.Changed Then intDataChanged = True
        Return LocalResult
    End Function

    Public Overloads Function ModifyParam(ByVal ModParam As Parameters) As AddParamResult Implements IInternalParse.ModifyParam
        Dim LocalResult As AddParamResult
        ' The parser's Boolean success maps to Changed, and failure maps to NoAvailable.
        If objParse.ModifyParam(ModParam) Then LocalResult = AddParamResult.Changed Else LocalResult = AddParamResult.NoAvailable
        If LocalResult = AddParamResult.Changed Then intDataChanged = True
        Return LocalResult
    End Function
    ''' <summary>
    ''' Uses objParse's two-argument Calc with x and y as separate reals. y steps by span/(count-1):
    ''' -10..10 over 50 rows gives 20/49 ≈ 0.408, so row 49 lands on 10.
    ''' </summary>
    Public Sub StorageFunctionXY3D()
        If intDataChanged = False Then Exit Sub

        Dim dX As Single
        Dim dY As Single
        Dim i As Short
        Dim dIniX As Single
        dIniX = intScaleX.GetMin
        Dim j As Short
        Dim intMaxX As Short
        Dim intMaxY As Short

        intMaxX = intScaleX.NumberOfPoints - 1
        intMaxY = intNumberOfPointsY - 1
        dX = CType(intScaleX.GetDiscreteDY, Single)
        dY = CType((intEndY - intStartY) / intMaxY, Single)
        For i = 0 To intMaxX
            Dim dGetX As Single
            dGetX = dX * i + dIniX
            For j = 0 To intMaxY
                Dim dLocalY As Single
                dLocalY = dY * j + intStartY
                ArrayValue(i, j) = objParse.Calc(dGetX, dLocalY)
                intScaleReal.StorageMax(ArrayValue(i, j).Real)
                intScaleImag.StorageMax(ArrayValue(i, j).Imaginario)
            Next j
        Next i

        intDataChanged = False
    End Sub

    ''' <summary>
    ''' The IStorage entry point, also called by DataArray. Each grid point is passed as the complex
    ''' z = x + i·y.
    ''' </summary>
    Public Sub Storage() Implements IStorage.Storage
        If intDataChanged Then
            Dim dX As Single
            Dim i As Short
            Dim dIniX As Single
            Dim j As Short
            Dim intMaxX As Short
            Dim intMaxY As Short

            dIniX = intScaleX.GetMin
            intMaxX = intScaleX.NumberOfPoints - 1
            intMaxY = intNumberOfPointsY - 1
            dX = CType(intScaleX.GetDiscreteDY, Single)
            Dim dY As Single

            ' A single row has no step to divide into, so dY = 0 puts that row at StartY.
            If intMaxY > 0 Then
                dY = CType((intEndY - intStartY) / intMaxY, Single)
            Else
                dY = 0
            End If
            Dim CompNumber As ComplexBinomical
            For i = 0 To intMaxX
                ' CompNumber is reused: its real part is set once per column, and only its
                ' imaginary part changes inside the row loop.
                CompNumber.Real = dX * i + dIniX
                For j = 0 To intMaxY
                    CompNumber.Imaginario = dY * j + intStartY
                    ArrayValue(i, j) = objParse.Calc(CompNumber)
                    ' Real and imaginary extremes are gathered as the grid fills.
                    intScaleReal.StorageMax(ArrayValue(i, j).Real)
                    intScaleImag.StorageMax(ArrayValue(i, j).Imaginario)
                Next j
            Next i

            intDataChanged = False
        End If
    End Sub
#End Region
#End Region

#Region "Deleagates of Methods"

#End Region

#Region "Caso vacio añadido a la interfaz"

    ''' <summary>
    ''' These getters have no body, so each returns Nothing. The SubGraphMode setter discards its
    ''' value, and its getter returns the enum's default.
    ''' </summary>
    Public ReadOnly Property ScaleX() As BVScaleDiscrete Implements IStorage.ScaleX
        Get
        End Get
    End Property

    Public ReadOnly Property ScaleY() As BVScale Implements IStorage.ScaleY
        Get
        End Get
    End Property

    Public Overloads Property SubGraphMode() As SubGraphType Implements IStorage.SubGraphMode
        Get
        End Get
        Set(ByVal Value As SubGraphType)
        End Set
    End Property

    Public ReadOnly Property ScaleI() As BVScale Implements IStorage.ScaleI
        Get
        End Get
    End Property

    Public ReadOnly Property ScaleR() As BVScale Implements IStorage.ScaleR
        Get
        End Get
    End Property
#End Region

End Class
