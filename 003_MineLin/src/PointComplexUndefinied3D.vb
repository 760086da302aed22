''' <summary>
''' Pairs a ComplexUndefinied Z with a Point XY. Every complex property and ConvertTo forwards to Z,
''' so the storage form and the conversions belong to Z. The constructors fill only Z, through its
''' setters, so a value built from parts is kept in Z's default form.
''' </summary>
Public Structure PointComplexUndefinied3D
    Private Z As ComplexUndefinied
    Private XY As Point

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
        Dim Init2DPoint As PointComplexUndefinied3D
        Init2DPoint.Z.real = 0.0 : Init2DPoint.Z.imaginario = 0.0 ' Inicializamos al cero real por defecto
    End Sub

    Public Sub New(ByVal initReal As Single, ByVal initImaginary As Single)
        ' Each part passes through Z's setter, which converts with the part already held when Z's
        ' default form is polar.
        Z.real = initReal : Z.imaginario = initImaginary ' Tratado como un número Binomical
    End Sub

    Public Sub New(ByVal initBinomic As ComplexBinomical)
        Z.real = initBinomic.Real : Z.imaginario = initBinomic.Imaginario
    End Sub

    Public Sub New(ByVal initPolar As ComplexPolar)
        ' Stored in rectangular form unless Z is already polar.
        Z.polar = initPolar
    End Sub

    ''' <summary>
    ''' Convert True recomputes the pair into the new form; False only relabels the same two
    ''' numbers.
    ''' </summary>
    Public Sub ConvertTo(ByVal TypeOfComplex As ETypeOfComplex, ByVal Convert As Boolean)
        Z.ConvertTo(TypeOfComplex, Convert)
    End Sub
#End Region
End Structure
