''' <summary>
''' Pairs a ComplexUndefinied Z with a Single X. Every complex property and ConvertTo forwards to Z,
''' so the storage form and any conversion on read or write belong to Z. Writing a part that is not
''' stored directly converts the pair, changes that part and stores the pair back. X is set only by
''' the constructors.
''' </summary>
Public Structure PointComplexUndefinied2D
    Private Z As ComplexUndefinied
    Private X As Single

    Private Shared objMath As New BVMathFunctions
#Region "Declarations"
    Public ReadOnly Property TypeOfComplex() As ETypeOfComplex
        Get
            Return Z.TypeOfComplex
        End Get
    End Property
    Public Property real() As Single
        Get
            Return Z.real
        End Get
        Set(ByVal Value As Single)
            Z.real = Value
        End Set
    End Property
    Public Property imaginario() As Single
        Get
            Return Z.imaginario
        End Get
        Set(ByVal Value As Single)
            Z.imaginario = Value
        End Set
    End Property
    Public Property modulo() As Single
        Get
            Return Z.modulo
        End Get
        Set(ByVal Value As Single)
            Z.modulo = Value
        End Set
    End Property
    Public Property angulo() As Single
        Get
            Return Z.angulo
        End Get
        Set(ByVal Value As Single)
            Z.angulo = Value
        End Set
    End Property

#End Region

#Region "Accessors"

    Public Property binomical() As ComplexBinomical
        Get
            Return Z.binomical
        End Get
        Set(ByVal Value As ComplexBinomical)
            Z.binomical = Value
        End Set
    End Property
    Public Property polar() As ComplexPolar
        Get
            Return Z.polar
        End Get
        Set(ByVal Value As ComplexPolar)
            Z.polar = Value
        End Set
    End Property

#End Region

#Region "Constructors"
    Shared Sub New()
        Dim Init2DPoint As PointComplexUndefinied2D
        Init2DPoint.Z.real = 0.0 : Init2DPoint.Z.imaginario = 0.0 ' Inicializamos al cero real por defecto
        Init2DPoint.X = 0.0
    End Sub

    ''' <summary>
    ''' Both parts go through Z's setters, so they land in whatever form Z's default type selects.
    ''' In polar form each setter converts using the part already held.
    ''' </summary>
    Public Sub New(ByVal initReal As Single, ByVal initImaginary As Single, ByVal initX As Single)
        Z.real = initReal : Z.imaginario = initImaginary ' Tratado como un número Binomical
        X = initX
    End Sub

    Public Sub New(ByVal initBinomic As ComplexBinomical, ByVal initX As Single)
        Z.real = initBinomic.Real : Z.imaginario = initBinomic.Imaginario
        X = initX
    End Sub

    ''' <summary>
    ''' Z.polar stores the value directly only when Z is polar; otherwise the value is converted and
    ''' kept in rectangular form.
    ''' </summary>
    Public Sub New(ByVal initPolar As ComplexPolar, ByVal initX As Single)
        Z.polar = initPolar
        X = initX
    End Sub

    ''' <summary>
    ''' The test reads Z's own type, which is still its default here, not the type of initComplexU.
    ''' The chosen accessor converts initComplexU into that form, so the point keeps its default
    ''' storage form.
    ''' </summary>
    Public Sub New(ByVal initComplexU As ComplexUndefinied, ByVal initX As Single)
        If Z.TypeOfComplex = ETypeOfComplex.Binomical Then
            Z.binomical = initComplexU.binomical
        Else
            Z.polar = initComplexU.polar
        End If
        X = initX
    End Sub

    ''' <summary>
    ''' With Convert True the stored pair is recomputed in the new form. With False only the type
    ''' tag changes, and the same two numbers are then read in the other form.
    ''' </summary>
    Public Sub ConvertTo(ByVal TypeOfComplex As ETypeOfComplex, ByVal Convert As Boolean)
        Z.ConvertTo(TypeOfComplex, Convert)
    End Sub
#End Region
End Structure
