' L2: complex arithmetic and functions, rounding, angles, FFT, gamma and power-of-two helpers, in
' 001 (BraleBex) and in 003's copy that the parser uses.
Imports System.Numerics
Imports B = BraleBex

Public Class MathTests
    ''' <summary>
    ''' The points lie in the fourth, second and first quadrants, so branch handling is exercised on
    ''' both sides of the axes.
    ''' </summary>
    Private Shared ReadOnly Zs As Complex() = {New Complex(1.5, -0.7), New Complex(-2, 0.5), New Complex(0.3, 2)}

    ''' <summary>
    ''' The library works in Single, so each part is compared with an absolute tolerance of 0.001,
    ''' and the message names the function and the input.
    ''' </summary>
    Private Shared Sub Near(ByVal expected As Complex, ByVal re As Single, ByVal im As Single, ByVal what As String)
        Assert.True(Math.Abs(expected.Real - re) < 0.001 AndAlso Math.Abs(expected.Imaginary - im) < 0.001, $"{what}: expected {expected}, got ({re}, {im})")
    End Sub

    ''' <summary>
    ''' Each library function against System.Numerics: directly, or for the inverse functions by
    ''' going back to z, since their branches may differ from System.Numerics'.
    ''' </summary>
    Private Shared Sub CheckFunctions(ByVal direct As (String, Func(Of Complex, Complex), Func(Of Complex, Complex))(), ByVal inverses As (String, Func(Of Complex, Complex), Func(Of Complex, Complex))())
        For Each z In Zs
            For Each f In direct
                ' Direct functions compare the library result with System.Numerics at the same z.
                Dim r = f.Item2(z)
                Near(f.Item3(z), CSng(r.Real), CSng(r.Imaginary), f.Item1 & z.ToString())
            Next
            For Each f In inverses
                ' For inverses Item3 is the forward function; applying it to the library result
                ' must give z back, so any branch that is a true inverse passes.
                Dim back = f.Item3(f.Item2(z))
                Near(z, CSng(back.Real), CSng(back.Imaginary), f.Item1 & z.ToString())
            Next
        Next
    End Sub

    <Fact>
    Public Sub L2_ComplexFunctionsOf001MatchKnownValues()
        Dim m As New B.BVMathFunctions
        ' lib1 adapts a library function on ComplexBinomical to Complex -> Complex, passing values
        ' through Single as the library stores them.
        Dim lib1 = Function(f As Func(Of B.ComplexBinomical, B.ComplexBinomical)) New Func(Of Complex, Complex)(
            Function(z)
                Dim r = f(New B.ComplexBinomical With {.Real = CSng(z.Real), .Imaginario = CSng(z.Imaginary)})
                Return New Complex(r.Real, r.Imaginario)
            End Function)
        CheckFunctions({("sin", lib1(Function(z) m.ComplexSin(z)), AddressOf Complex.Sin), ("cos", lib1(Function(z) m.ComplexCos(z)), AddressOf Complex.Cos),
                        ("tan", lib1(Function(z) m.ComplexTan(z)), AddressOf Complex.Tan)},
                       {("ln", lib1(Function(z) m.ComplexLn(z)), AddressOf Complex.Exp), ("log", lib1(Function(z) m.ComplexLog10(z)), Function(w) Complex.Pow(10, w)),
                        ("arctan", lib1(Function(z) m.ComplexArcTan(z)), AddressOf Complex.Tan), ("sqr", lib1(Function(z) m.ComplexSqr(z)), Function(w) w * w)})
        ' For arctan at the first point the branch must also match System.Numerics directly, to
        ' three decimals.
        Assert.Equal(CSng(Complex.Atan(Zs(0)).Real), m.ComplexArcTan(New B.ComplexBinomical With {.Real = 1.5, .Imaginario = -0.7}).Real, 3)
        Dim a As New B.ComplexBinomical With {.Real = 3, .Imaginario = 4}, b As New B.ComplexBinomical With {.Real = 1, .Imaginario = -2}
        ' (3 + 4i)(1 - 2i) = 11 - 2i and (3 + 4i)/(1 - 2i) = (-5 + 10i)/5 = -1 + 2i.
        Dim p = m.ComplexProduct(a, b), q = m.ComplexDivision(a, b)
        Near(New Complex(3, 4) * New Complex(1, -2), p.Real, p.Imaginario, "product")
        Near(New Complex(3, 4) / New Complex(1, -2), q.Real, q.Imaginario, "division")
        ' 3 + 4i has modulus 5; converting back to rectangular form must return 3 + 4i.
        Dim pol = m.ComplexBin2Pol(a)
        Assert.Equal(5.0F, pol.Modulo, 4)
        Dim bin = m.ComplexPol2Bin(pol)
        Near(New Complex(3, 4), bin.Real, bin.Imaginario, "polar round trip")
    End Sub

    <Fact>
    Public Sub L2_ComplexFunctionsOf003MatchKnownValues()
        Dim m As New BVMathFunctions
        Dim lib3 = Function(f As Func(Of ComplexBinomical, ComplexBinomical)) New Func(Of Complex, Complex)(
            Function(z)
                ' This library's ComplexBinomical is built with its (real, imaginary) constructor
                ' instead of property initialisers.
                Dim r = f(New ComplexBinomical(CSng(z.Real), CSng(z.Imaginary)))
                Return New Complex(r.Real, r.Imaginario)
            End Function)
        CheckFunctions({("sin", lib3(Function(z) m.ComplexSin(z)), AddressOf Complex.Sin), ("cos", lib3(Function(z) m.ComplexCos(z)), AddressOf Complex.Cos),
                        ("tan", lib3(Function(z) m.ComplexTan(z)), AddressOf Complex.Tan)},
                       {("ln", lib3(Function(z) m.ComplexLn(z)), AddressOf Complex.Exp), ("log", lib3(Function(z) m.ComplexLog10(z)), Function(w) Complex.Pow(10, w)),
                        ("log of polar", lib3(Function(z) m.ComplexLog10(m.ComplexBin2Pol(z))), Function(w) Complex.Pow(10, w)),
                        ("arctan", lib3(Function(z) m.ComplexArcTan(z)), AddressOf Complex.Tan)})
    End Sub

    <Fact>
    Public Sub L2_ComplexClassesKeepBothFormsInStep()
        Dim c As New B.Complex(1, 0)
        ' Setting the modulus keeps the angle 0, giving 2 + 0i; then setting the angle to pi/2
        ' keeps modulus 2, giving 0 + 2i.
        c.modulo = 2
        Near(New Complex(2, 0), c.real, c.imaginario, "001 modulo")
        c.angulo = CSng(Math.PI / 2)
        Near(New Complex(0, 2), c.real, c.imaginario, "001 angulo")
        Dim d As New MineLin.Complex(3, 4)
        Assert.Equal(5.0F, d.modulo, 4)
        ' 3 + 4i has modulus 5; setting it to 10 keeps the angle atan2(4, 3) and gives 6 + 8i.
        d.modulo = 10
        Near(New Complex(6, 8), d.real, d.imaginario, "003 modulo")
        Dim e As New MineLin.Complex(3, 4)
        e.modulo = 10
        Near(New Complex(6, 8), e.real, e.imaginario, "003 modulo of a rectangular value")
        Dim f As New MineLin.Complex(New ComplexPolar With {.Modulo = 2, .Angulo = CSng(Math.PI / 2)})
        ' 2 at angle pi/2 is 0 + 2i; setting the real part to 1 keeps the imaginary 2, giving 1 +
        ' 2i.
        f.real = 1
        Near(New Complex(1, 2), f.real, f.imaginario, "003 real of a polar value")
    End Sub

    <Fact>
    Public Sub L2_PowersWithExponentZeroOrANegativeRealBase()
        Dim m As New B.BVMathFunctions, m3 As New BVMathFunctions
        ' Each triple is base real, base imaginary, exponent: (2 + 3i)^0 = 1; 0^0 is expected as
        ' 1; (-4)^0.5 = 2i; (-8)^(1/3) is the principal root 1 + 1.732i, not -2.
        For Each zw In {({2.0F, 3.0F, 0.0F}), ({0.0F, 0.0F, 0.0F}), ({-4.0F, 0.0F, 0.5F}), ({-8.0F, 0.0F, 1.0F / 3})}
            Dim expected = If(zw(0) = 0, Complex.One, Complex.Pow(New Complex(zw(0), zw(1)), zw(2)))
            Dim r1 = m.ComplexExp(New B.ComplexBinomical With {.Real = zw(0), .Imaginario = zw(1)}, New B.ComplexBinomical With {.Real = zw(2)})
            Dim r3 = m3.ComplexExp(New ComplexBinomical(zw(0), zw(1)), New ComplexBinomical(zw(2), 0))
            Near(expected, r1.Real, r1.Imaginario, "001 power " & zw(0))
            Near(expected, r3.Real, r3.Imaginario, "003 power " & zw(0))
        Next
        ' 0^0 is also flagged with pZeroExpZero in the point description.
        Assert.Equal(B.PointDescriptor.pZeroExpZero, m.ComplexExp(New B.ComplexBinomical, New B.ComplexBinomical).PointDescription)
        ' Both base and exponent are polar here, and the result is checked as modulus and angle
        ' against System.Numerics.
        Dim zp = m3.ComplexExp(New ComplexPolar With {.Modulo = 2, .Angulo = CSng(Math.PI / 3)}, New ComplexPolar With {.Modulo = 1.5, .Angulo = CSng(Math.PI / 4)})
        Dim e = Complex.Pow(Complex.FromPolarCoordinates(2, Math.PI / 3), Complex.FromPolarCoordinates(1.5, Math.PI / 4))
        Assert.Equal(e.Magnitude, zp.Modulo, 3)
        Assert.Equal(e.Phase, zp.Angulo, 3)
    End Sub

    <Fact>
    Public Sub L2_DifferencesGiveTheDerivativeWithItsSign()
        Dim m As New BVMathFunctions
        ' Each part of the difference is divided by the matching part of the step: (0.2 + 0.3i)
        ' over (0.1 + 0.1i) gives 2 + 3i, not the complex quotient 2.5 + 0.5i.
        Dim d = m.complexDerivade(New ComplexBinomical(1, 1), New ComplexBinomical(1.2, 1.3), New ComplexBinomical(0.1, 0.1))
        Near(New Complex(2, 3), d.Real, d.Imaginario, "complex")
        ' The real difference 1.5 - 1 = 0.5 over step parts 0.5 and 0.25 gives 1 + 2i.
        Dim r = m.RealDerivade(1, 1.5, New ComplexBinomical(0.5, 0.25))
        Near(New Complex(1, 2), r.Real, r.Imaginario, "real")
    End Sub

    <Fact>
    Public Sub L2_UnitStepOfAPolarValueInEveryQuadrant()
        Dim m As New B.BVMathFunctions, m3 As New BVMathFunctions
        ' cos is positive at 0.3 and 7*pi/4, negative at 2.0, -2.5 and 3*pi/4 + 2*pi, so the step
        ' gives 1, 0, 0, 1, 0; the last angle lies beyond one turn.
        For Each a In {0.3, 2.0, -2.5, 7 * Math.PI / 4, 3 * Math.PI / 4 + 2 * Math.PI}
            Dim expected = If(Math.Cos(a) >= 0, 1.0F, 0.0F)
            Assert.Equal(expected, m.ComplexEsc(New B.ComplexPolar With {.Modulo = 1, .Angulo = CSng(a)}).Modulo)
            Assert.Equal(expected, m3.ComplexEsc(New ComplexPolar With {.Modulo = 1, .Angulo = CSng(a)}).Modulo)
        Next
    End Sub

    <Fact>
    Public Sub L2_ComplexUndefiniedSettersKeepTheOtherPartInEitherForm()
        ' 5 at angle atan2(4, 3) is 3 + 4i; setting the real part to 6 keeps the imaginary 4.
        Dim u As New ComplexUndefinied(New ComplexPolar With {.Modulo = 5, .Angulo = CSng(Math.Atan2(4, 3))})
        u.real = 6
        Near(New Complex(6, 4), u.real, u.imaginario, "real of a polar value")
        u.imaginario = -1
        Near(New Complex(6, -1), u.real, u.imaginario, "imaginary of a polar value")
        Dim w As New ComplexUndefinied(3, 4)
        ' 3 + 4i with modulus 10 becomes 6 + 8i; angle pi then keeps modulus 10, giving -10 + 0i.
        w.modulo = 10
        Near(New Complex(6, 8), w.real, w.imaginario, "modulo of a binomial value")
        w.angulo = CSng(Math.PI)
        Near(New Complex(-10, 0), w.real, w.imaginario, "angle of a binomial value")
        Dim s As New BVScale
        ' A property passed ByRef is written back after the call; the value must come back
        ' unchanged.
        s.StorageMax(w.real)
        Near(New Complex(-10, 0), w.real, w.imaginario, "passed ByRef")
    End Sub

    <Fact>
    Public Sub L2_FactorialsGammaAndCombinations()
        Dim m As New B.BVMathFunctions, m3 As New BVMathFunctions
        ' Gamma(5) = 4! = 24, so both GammaLn results must be ln 24.
        Assert.Equal(Math.Log(24), m.GammaLn(5), 4)
        Assert.Equal(Math.Log(24), m3.GammaLn(5), 4)
        Assert.Equal(120.0F, m.vbFactorial(5))
        Assert.Equal(Math.Log(3628800), m.vbFactLn(10), 3)
        ' C(5, 2) = 10 and C(10, 5) = 252.
        Assert.Equal(10.0F, m.vbCombinatory(5, 2))
        Assert.Equal(252.0F, m.vbCombinatory(10, 5))
    End Sub

    <Fact>
    Public Sub L2_RoundingOrderLogAndDecibels()
        Dim m As New B.BVMathFunctions
        ' Order is the floored decimal exponent: log10 4700 = 3.67 gives 3, log10 0.002 = -2.7
        ' gives -3.
        Assert.Equal(3.0F, m.Order(4700))
        Assert.Equal(-3.0F, m.Order(0.002))
        ' Two digits are kept after the first significant one: 1.2345 gives 1.23, and 4.7 stays
        ' 4.7 in both libraries.
        Assert.Equal(1.23F, m.RoundNumber(1.2345, 2), 4)
        Assert.Equal(4.7F, m.RoundNumber(4.7F, 2))
        Assert.Equal(4.7F, New BVMathFunctions().RoundNumber(4.7F, 2))
        Assert.Equal(1.23F, m.Decimales(1.234, 2), 4)
        ' As RoundNumber, the digits after the first: 3666.8 keeps 366.
        Assert.Equal(3660.0F, m.RoundMoreClose(3666.8F, 2))
        ' -123.45 keeps its first digit and two more, giving -123.
        Assert.Equal(-123.0F, New BVMathFunctions().RoundMoreClose(-123.45F, 2))
        ' Decibels are truncated to two decimals.
        Assert.Equal(20.0F, m.DeciBell(10))
        ' 20 * log10(0.5) = -6.0206, which gives -6.02.
        Assert.Equal(-6.02F, m.DeciBell(0.5), 1)
    End Sub

    <Fact>
    Public Sub L2_AnglesConvertAndShrinkIntoOneTurn()
        ' Both libraries are called late-bound through Object, since they are separate types with
        ' the same method names.
        For Each m In New Object() {New B.BVMathFunctions, New BVMathFunctions}
            Assert.Equal(CSng(Math.PI), CSng(m.Degree2Rad(180.0F, True)), 4)
            Assert.Equal(90.0F, CSng(m.Rad2Degree(CSng(Math.PI / 2), True)), 3)
            ' With the flag True, 450 degrees are reduced to 90 before conversion, giving pi/2.
            Assert.Equal(CSng(Math.PI / 2), CSng(m.Degree2Rad(450.0F, True)), 4)
            ' Results lie between -180 and 180: 270 gives -90, 725 gives 5, -200 gives 160, and
            ' 100 is unchanged.
            For Each d In {({270.0F, -90.0F}), ({725.0F, 5.0F}), ({-200.0F, 160.0F}), ({100.0F, 100.0F})}
                Assert.Equal(d(1), CSng(m.ShrinkAngleDegree(d(0), False)), 3)
            Next
            ' Radian angles are reduced the same way: 7 gives 7 - 2*pi = 0.717, and 4, being above
            ' pi, gives 4 - 2*pi = -2.28.
            Assert.Equal(CSng(7 - 2 * Math.PI), CSng(m.ShrinkAngle(7.0F, False)), 4)
            Assert.Equal(CSng(4 - 2 * Math.PI), CSng(m.ShrinkAngle(4.0F, False)), 4)
        Next
        Dim m1 As New B.BVMathFunctions
        ' -1 + i lies in the second quadrant, so its angle is 3*pi/4, not the -pi/4 of a plain
        ' arctan of im/re.
        Assert.Equal(CSng(3 * Math.PI / 4), m1.CalcAngle(New B.ComplexBinomical With {.Real = -1, .Imaginario = 1}, True), 4)
        ' Logarithms take the principal angle, so arctan(-1) is -pi/4 and arctan(1) pi/4.
        Assert.Equal(CSng(-Math.PI / 4), m1.ComplexArcTan(New B.ComplexBinomical With {.Real = -1}).Real, 4)
        Assert.Equal(CSng(-Math.PI / 4), New BVMathFunctions().ComplexArcTan(New ComplexBinomical(-1, 0)).Real, 4)
        Assert.Equal(CSng(Math.PI / 4), New BVMathFunctions().ComplexArcTan(New ComplexBinomical(1, 0)).Real, 4)
    End Sub

    <Fact>
    Public Sub L2_FourierTransformAndOneFrequencyAgreeWithTheDefinition()
        Dim m As New B.BVMathFunctions
        ' Eight samples indexed 0..7: one cosine cycle plus a 0.5 ramp, with the imaginary input
        ' left at zero.
        Dim n = 8, re(7) As Double, im(7) As Double, ro(7) As Double, io(7) As Double
        For i = 0 To n - 1
            re(i) = Math.Cos(2 * Math.PI * i / n) + 0.5 * i
        Next
        m.FourierTransform(n, re, im, ro, io)
        For k = 0 To n - 1
            Dim sum = Complex.Zero
            For i = 0 To n - 1
                ' The forward transform turns by +2*pi*k/N, as FourierTransform documents.
                sum += re(i) * Complex.Exp(New Complex(0, 2 * Math.PI * k * i / n))
            Next
            Near(sum, CSng(ro(k)), CSng(io(k)), "fft " & k)
            Dim r1 As Double = 0, i1 As Double = 0
            ' CalcFrequency computes the single bin k; only its magnitude is compared, so its
            ' phase convention may differ from FourierTransform's.
            m.CalcFrequency(n, k, re, im, r1, i1)
            Assert.Equal(Math.Sqrt(sum.Real ^ 2 + sum.Imaginary ^ 2), Math.Sqrt(r1 * r1 + i1 * i1), 3)
        Next
        ' Index 2 of 8 points is 2/8 = 0.25 of the sample rate.
        Assert.Equal(0.25, m.FrequencyOfIndex(8, 2), 6)
    End Sub

    <Fact>
    Public Sub L2_PowerOfTwoHelpers()
        Dim m As New B.BVMathFunctions
        ' 64 = 2^6 needs 6 bits; 48 is no power of two; 40 lies between 32 and 64; 001 reversed in
        ' 3 bits is 100, which is 4.
        Assert.True(m.IsPowerOfTwo(64))
        Assert.False(m.IsPowerOfTwo(48))
        Assert.Equal(6, CInt(m.NumberOfBitsNeeded(64)))
        Assert.Equal(64L, m.GetNextPowerOfTwo(40))
        Assert.Equal(32L, m.GetPreviousPowerOfTwo(40))
        Assert.Equal(4L, m.ReverseBits(1, 3))
    End Sub
End Class
