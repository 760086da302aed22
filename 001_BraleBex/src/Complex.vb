''' <summary>
''' Holds one complex number in two forms at once: a binomial pair of real and imaginary parts and a
''' polar pair of modulus and angle. Every setter writes one form and at once rebuilds the other
''' through BVMathFunctions, so either form can be read without conversion. Setting one component
''' keeps the stored other component of the same form.
''' </summary>
Public Class Complex
    Inherits System.Object

    Private objBin As ComplexBinomical
    Private objPol As ComplexPolar
    Private objMath As New BVMathFunctions

#Region "Property"
    Public Property real() As Single
        Get
            Return objBin.Real
        End Get
        Set(ByVal Value As Single)
            objBin.Real = Value
            ' Both polar fields are rebuilt from the current real and imaginary parts, so a later
            ' modulo or angulo read matches the new value.
            objPol.Modulo = objMath.ComplexModule(objBin.Real, objBin.Imaginario)
            objPol.Angulo = objMath.CalcAngle(objBin.Real, objBin.Imaginario, False)
        End Set
    End Property

    Public Property imaginario() As Single
        Get
            Return objBin.Imaginario
        End Get
        Set(ByVal Value As Single)
            objBin.Imaginario = Value
            objPol.Modulo = objMath.ComplexModule(objBin.Real, objBin.Imaginario)
            objPol.Angulo = objMath.CalcAngle(objBin.Real, objBin.Imaginario, False)
        End Set
    End Property

    Public Property modulo() As Single
        Get
            Return objPol.Modulo
        End Get
        Set(ByVal Value As Single)
            objPol.Modulo = Value
            ' Only the modulus changes and the stored angle is kept, so the point is rescaled
            ' along the same direction before both parts are rebuilt.
            objBin.Real = objMath.ComplexReal(objPol.Modulo, objPol.Angulo)
            objBin.Imaginario = objMath.ComplexImaginary(objPol.Modulo, objPol.Angulo)
        End Set
    End Property

    Public Property angulo() As Single
        Get
            Return objPol.Angulo
        End Get
        Set(ByVal Value As Single)
            objPol.Angulo = Value
            objBin.Real = objMath.ComplexReal(objPol.Modulo, objPol.Angulo)
            objBin.Imaginario = objMath.ComplexImaginary(objPol.Modulo, objPol.Angulo)
        End Set
    End Property

    Public Property binomical() As ComplexBinomical
        Get
            Return objBin
        End Get
        Set(ByVal Value As ComplexBinomical)
            objBin = Value
            objPol = objMath.ComplexBin2Pol(Value)
        End Set
    End Property

    Public Property polar() As ComplexPolar
        Get
            Return objPol
        End Get
        Set(ByVal Value As ComplexPolar)
            objPol = Value
            ' Whole-form setters replace one form and derive the other with a single conversion
            ' call.
            objBin = objMath.ComplexPol2Bin(Value)
        End Set
    End Property
#End Region

    Sub New()
    End Sub

    Sub New(ByVal initReal As Single, ByVal initImaginary As Single)
        ' The polar form computed here uses the imaginary part held before. The next line
        ' recomputes it from both new parts.
        real = initReal
        imaginario = initImaginary
    End Sub

    Sub New(ByVal initBinomic As ComplexBinomical)
        binomical = initBinomic
    End Sub

    Sub New(ByVal initPolar As ComplexPolar)
        polar = initPolar
    End Sub

End Class
