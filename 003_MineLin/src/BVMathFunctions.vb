''' <summary>
''' Implements complex-number arithmetic and functions in rectangular (ComplexBinomical) and polar
''' (ComplexPolar) form, plus scalar helpers for logarithms, snapping to 1-2-5 plot steps, angle
''' wrapping, factorials and a Gauss-Jordan solver. Polar overloads mostly convert through
''' ComplexPol2Bin or ComplexBin2Pol and reuse the rectangular versions. Tangent, secant, cotangent,
''' arctangent and powers are built from sine, cosine, ComplexDivision, ComplexLn and
''' ComplexProduct. Poles, zero divisors and large exponents return intOverflow, often with a
''' PointDescription flag; only the derivative helpers throw. The angle and log helpers also write
''' MathError and PointResult, and the factorial routines keep Static caches per instance.
''' </summary>
Public Class BVMathFunctions    'Math Error
    ''' <summary>
    ''' MathError and PointResult are per-instance state written by CalcAngle, Log10, Log2 and
    ''' DeciBell. No method here sets them back, so clear them before any call whose outcome is to
    ''' be read.
    ''' </summary>
    Public MathError As TypeOfMathError = TypeOfMathError.ENone
    Public PointResult As PointDescriptor = PointDescriptor.pNormal   'Para Definir casos indefinidos

    ''' <summary>
    ''' Right angle in radians. CalcAngle uses it as the reference angle when the real part is zero,
    ''' and ComplexEsc uses it as the half-plane limit.
    ''' </summary>
    Public Const PiSobre2 As Double = Math.PI / 2
    ''' <summary>
    ''' Full turn in radians. ShrinkAngle removes whole multiples of it, and CalcAngle subtracts
    ''' from it for fourth-quadrant angles in the [0, 2π) mode.
    ''' </summary>
    Public Const Pi2 As Double = 2 * Math.PI
    ''' <summary>
    ''' One degree in radians (π/180); Pi10 on the next line is ten degrees (π/18).
    ''' </summary>
    Public Const Pi1 As Double = Math.PI / 180
    Public Const Pi10 As Double = Math.PI / 18
    Public Const Neper As Double = 2.718281828459045
    ''' <summary>
    ''' Magnitude returned in place of infinite or undefined results: poles of tan, sec, cosec and
    ''' cot, zero divisors, logarithms of zero and powers whose exponent passes 80. Many of those
    ''' results also set PointDescription to pOverflow.
    ''' </summary>
    Public Const intOverflow = 1.0E+30
    ''' <summary>
    ''' Added to Single.MaxValue (and taken from Single.MinValue) it gives the bound at
    ''' intOverflow, so a scale limit that holds the overflow marker is skipped.
    ''' </summary>
    Public Const OverFlowRange As Double = intOverflow - Single.MaxValue
    ''' <summary>
    ''' Threshold below which ComplexLn treats both parts of its input as zero.
    ''' </summary>
    Public Const intInfinitecimal = 1.0E-30

    ''' <summary>
    ''' True when x1 lies in the closed band [x - Dx, x + Dx]. Otherwise control falls out of the
    ''' function and the Boolean default False is returned. Example: x1 = 2.05, x = 2 and Dx = 0.1
    ''' gives True.
    ''' </summary>
    Public Function CompareRange(ByVal x1 As Single, ByVal x As Single, ByVal Dx As Single) As Boolean
        If x1 <= x + Dx Then
            If x1 >= x - Dx Then
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Tests each coordinate separately, so the match area is a square of side 2r centred on p, not
    ''' a circle. For example, (2.09, 2.09) matches (2, 2) with r = 0.1 although it lies about 0.127
    ''' away.
    ''' </summary>
    Public Function CompareRange(ByVal p1 As PointF, ByVal p As PointF, ByVal r As Single) As Boolean
        If CompareRange(p1.X, p.X, r) Then
            If CompareRange(p1.Y, p.Y, r) Then
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Same per-part tolerance test for ComplexUndefinied values, applied to real and imaginario.
    ''' </summary>
    Public Function CompareRange(ByVal z1 As ComplexUndefinied, ByVal z As ComplexUndefinied, ByVal r As Single) As Boolean
        If CompareRange(z1.real, z.real, r) Then
            If CompareRange(z1.imaginario, z.imaginario, r) Then
                Return True
            End If
        End If
    End Function
   ''' <summary>
   ''' Difference quotient taken part by part: the real change is divided by Dz.Real and the
   ''' imaginary change by Dz.Imaginario, not by a full complex division. A zero component of Dz
   ''' gives intOverflow in that part. Dz = 0 reaches Stop, which acts as a breakpoint, and then
   ''' throws. Example: z1 = 1+1j, Z1plusDz = 1.2+1.5j and Dz = 0.1+0.25j gives 2+2j.
   ''' </summary>
   Public Function complexDerivade(ByVal z1 As ComplexBinomical, ByVal Z1plusDz As ComplexBinomical, ByVal Dz As ComplexBinomical) As ComplexBinomical
        If Dz.Real <> 0 Or Dz.Imaginario <> 0 Then
            If Dz.Real <> 0 Then complexDerivade.Real = (Z1plusDz.Real - z1.Real) / Dz.Real Else complexDerivade.Real = BVMathFunctions.intOverflow
            If Dz.Imaginario <> 0 Then complexDerivade.Imaginario = (Z1plusDz.Imaginario - z1.Imaginario) / Dz.Imaginario Else complexDerivade.Imaginario = BVMathFunctions.intOverflow
        Else
            Stop
            Throw New Exception("Dz can't be Zero")
        End If
    End Function
    ''' <summary>
    ''' Same part-by-part quotient for a real function: the single real change x1plusDx - x1 is
    ''' divided by each part of Dz separately. With a change of 1 and Dz = 0.5+0.25j the result is
    ''' 2+4j.
    ''' </summary>
    Public Function RealDerivade(ByVal x1 As Single, ByVal x1plusDx As Single, ByVal Dz As ComplexBinomical) As ComplexBinomical
        If Dz.Real <> 0 Or Dz.Imaginario <> 0 Then
            If Dz.Real <> 0 Then RealDerivade.Real = (x1plusDx - x1) / Dz.Real Else RealDerivade.Real = BVMathFunctions.intOverflow
            If Dz.Imaginario <> 0 Then RealDerivade.Imaginario = (x1plusDx - x1) / Dz.Imaginario Else RealDerivade.Imaginario = BVMathFunctions.intOverflow
        Else
            Stop
            Throw New Exception("Dz can't be Zero")
        End If
    End Function
    ''' <summary>
    ''' Exact comparison of both parts with no tolerance; CompareRange is the tolerant form for
    ''' computed values.
    ''' </summary>
    Public Function IsEqual(ByVal z1 As ComplexBinomical, ByVal z2 As ComplexBinomical) As Boolean
        If z1.Real = z2.Real Then
            If z1.Imaginario = z2.Imaginario Then Return True Else Return False
        Else : Return False
        End If
    End Function
    ''' <summary>
    ''' This and the next three comparisons look only at Modulo; the angles play no part.
    ''' </summary>
    Public Function IsModuleMajor(ByVal z1 As ComplexPolar, ByVal z2 As ComplexPolar) As Boolean
        If z1.Modulo > z2.Modulo Then Return True Else Return False
    End Function
    Public Function IsModuleMinus(ByVal z1 As ComplexPolar, ByVal z2 As ComplexPolar) As Boolean
        If z1.Modulo < z2.Modulo Then Return True Else Return False
    End Function
    Public Function IsModuleMinusOrEqual(ByVal z1 As ComplexPolar, ByVal z2 As ComplexPolar) As Boolean
        If z1.Modulo <= z2.Modulo Then Return True Else Return False
    End Function
    Public Function IsModuleMajorOrEqual(ByVal z1 As ComplexPolar, ByVal z2 As ComplexPolar) As Boolean
        If z1.Modulo >= z2.Modulo Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Binomial coefficient n over m computed as exp(ln n! - ln m! - ln (n-m)!) from vbFactLn, so
    ''' the factorials themselves never have to fit a number. Adding 0.5 before Int rounds to the
    ''' nearest whole number. Example: n = 5, m = 2 gives exp(ln 10) ≈ 10, then 10.5, then 10. An m
    ''' greater than n sends a negative argument to vbFactLn, which shows its error message.
    ''' </summary>
    Public Function vbCombinatory(ByVal n As Integer, ByVal m As Integer) As Single
        vbCombinatory = 0.5 + Math.Exp(vbFactLn(n) - vbFactLn(m) - vbFactLn(n - m))
        vbCombinatory = Int(vbCombinatory)
    End Function
    ''' <summary>
    ''' Returns ln Γ(n) from a fixed six-term series. With x = n it sets tmp = x + 5.5 - (x +
    ''' 0.5)·ln(x + 5.5), adds each coefficient divided by x + 1 through x + 6 to ser, and returns
    ''' ln(constant·ser/x) - tmp. vbFactLn calls it with n + 1, so it yields ln n!. The last step
    ''' divides by x, so n must be positive.
    ''' </summary>
    Public Function GammaLn(ByVal n As Integer) As Single
        ' Static keeps the array between calls, but it is refilled on every call, so the
        ' coefficients never change.
        Static cof(5) As Double
        cof(0) = 76.1800917294715
        cof(1) = -86.5053203294168
        cof(2) = 24.0140982408309
        cof(3) = -1.23173957245015
        cof(4) = 0.001208650973866179
        cof(5) = -0.000005395239384953
        Dim j As Integer, ser As Double, tmp As Double, x As Double, y As Double
        y = n
        x = n
        tmp = x + 5.5
        tmp = tmp - (x + 0.5) * Math.Log(tmp)
        ser = 1.00000000019001
        For j = 0 To 5
            y = y + 1
            ser = ser + cof(j) / y
        Next j
        GammaLn = -tmp + Math.Log(2.506628274631 * ser / x)
    End Function
    ''' <summary>
    ''' Natural log of n!. Results for 2 ≤ n ≤ 100 are cached in the Static array a, where 0 means
    ''' not yet computed; this works because ln n! &gt; 0 for n ≥ 2. Larger n are computed on every
    ''' call. For n &lt; 0 a message box is shown and 0 is returned.
    ''' </summary>
    Public Function vbFactLn(ByVal n As Integer) As Double
        Static a(101) As Double
        If (n < 0) Then
            MsgBox("Negative Factorial in Routine vbFactLn", MsgBoxStyle.Critical, "Error")
        ElseIf (n <= 1) Then
            vbFactLn = 0.0
        ElseIf (n <= 100) Then
            If a(n) <> 0 Then
                vbFactLn = a(n)
            Else
                a(n) = GammaLn(n + 1)
                vbFactLn = a(n)
            End If
        Else
            vbFactLn = GammaLn(n + 1)
        End If
    End Function
    ''' <summary>
    ''' n! from a Static table that grows on demand. j is the highest index filled so far, and the
    ''' While loop extends the table from j up to n, each entry being the previous one times its
    ''' index. Later calls with a smaller n read the table directly. n &gt; 32 returns 1, and n &lt;
    ''' 0 shows a message and returns 0. Single holds about seven digits, so large entries are
    ''' approximate. Example: a first call with n = 5 fills a(1) to a(5) and returns 120.
    ''' </summary>
    Public Function vbFactorial(ByVal n As Integer) As Single    'Rutina de NumeRecipes
        ' Returns the value n! as a floating-point number
        Static a() As Single = {1, 1, 2, 6, 24}   'static: Combierte a variables estaticas ante las llamadas sucesivas
        Static j As Integer
        Dim i As Integer
        If (n < 0) Then
            MsgBox("Error", MsgBoxStyle.Critical, Nothing)
        ElseIf (n > 32) Then
            vbFactorial = 1      'returns this value for any odd code, so as not to blow up computer
        Else
            ' The initial table holds only 0! to 4!. It is widened once to 33 entries, which
            ' covers every n the previous test lets through.
            If a.Length <= n Then ReDim Preserve a(32)
            While (j < n) : i = j : j += 1 : a(j) = a(i) * j
            End While
            vbFactorial = a(n)
        End If
    End Function
   'Funciones fuera de las ecuaciones de Cauchy Riemann: 
    Public Function ComplexEsc(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        ' Unit step on the real part: 1 for Real ≥ 0, else 0. The imaginary part stays 0.
        If Z1.Real >= 0 Then ComplexEsc.Real = 1 Else ComplexEsc.Real = 0
    End Function
    ''' <summary>
    ''' Step function judged by angle. Angles in [-π/2, π/2] give Modulo 1, and other angles within
    ''' ±π give 0. Anything outside ±π is first wrapped by ShrinkAngle into [-π, π] and tested
    ''' again. Example: Angulo = 5 becomes 5 - 2π ≈ -1.28, giving 1. The result's Angulo stays 0.
    ''' </summary>
    Public Function ComplexEsc(ByVal Z1 As ComplexPolar) As ComplexPolar
        Dim Z As ComplexPolar
        If Z1.Angulo <= BVMathFunctions.PiSobre2 And Z1.Angulo >= -BVMathFunctions.PiSobre2 Then
            ComplexEsc.Modulo = 1
        Else
            If Z1.Angulo <= Math.PI And Z1.Angulo >= -Math.PI Then
                ComplexEsc.Modulo = 0
            Else
                Z.Angulo = ShrinkAngle(Z1.Angulo, False)
                Z.Modulo = Z1.Modulo
                ComplexEsc = ComplexEsc(Z)
            End If
        End If
    End Function
    ''' <summary>
    ''' Ramp on the real part: Real when it is non-negative, else 0. The imaginary part is dropped.
    ''' </summary>
    Public Function ComplexRamp(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Real >= 0 Then ComplexRamp.Real = Z1.Real Else ComplexRamp.Real = 0
    End Function
    ''' <summary>
    ''' Polar input is converted to rectangular first, so the ramp is judged on Modulo·cos(Angulo).
    ''' </summary>
    Public Function ComplexRamp(ByVal Z1 As ComplexPolar) As ComplexBinomical
        Return ComplexRamp(ComplexPol2Bin(Z1))
    End Function
    ''' <summary>
    ''' Rectangular pulse of width 1 centred at 0: a Real strictly inside (-0.5, 0.5) gives 1, and
    ''' the edges themselves give 0.
    ''' </summary>
    Public Function ComplexPulse(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Real > -0.5 And Z1.Real < 0.5 Then ComplexPulse.Real = 1 Else ComplexPulse.Real = 0
    End Function
    Public Function ComplexPulse(ByVal Z1 As ComplexPolar) As ComplexBinomical
        Return ComplexPulse(ComplexPol2Bin(Z1))
    End Function
    ''' <summary>
    ''' Uses sin(x + jy) = sin x·cosh y + j·cos x·sinh y. When y = 0 only Math.Sin is needed.
    ''' Example: x = 0, y = 1 gives 0 + 1.1752j.
    ''' </summary>
    Public Function ComplexSin(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Imaginario = 0 Then
            ComplexSin.Real = Math.Sin(Z1.Real) : ComplexSin.Imaginario = 0
        Else
            ComplexSin.Real = Math.Sin(Z1.Real) * Math.Cosh(Z1.Imaginario)
            ComplexSin.Imaginario = Math.Cos(Z1.Real) * Math.Sinh(Z1.Imaginario)
        End If
    End Function
    ''' <summary>
    ''' The polar overloads of sine and cosine go through ComplexPol2Bin and return rectangular
    ''' form.
    ''' </summary>
    Public Function ComplexSin(ByVal Z1 As ComplexPolar) As ComplexBinomical
        Dim Z As ComplexBinomical = ComplexPol2Bin(Z1)
        Return ComplexSin(Z)
    End Function
    ''' <summary>
    ''' Uses cos(x + jy) = cos x·cosh y - j·sin x·sinh y, with the same real-axis shortcut.
    ''' </summary>
    Public Function ComplexCos(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Imaginario = 0 Then
            ComplexCos.Real = Math.Cos(Z1.Real) : ComplexCos.Imaginario = 0
        Else
            ComplexCos.Real = Math.Cos(Z1.Real) * Math.Cosh(Z1.Imaginario)
            ComplexCos.Imaginario = -Math.Sin(Z1.Real) * Math.Sinh(Z1.Imaginario)
        End If
    End Function
    Public Function ComplexCos(ByVal Z1 As ComplexPolar) As ComplexBinomical
        Dim Z As ComplexBinomical = ComplexPol2Bin(Z1)
        Return ComplexCos(Z)
    End Function
    ''' <summary>
    ''' On the real axis the tangent is Math.Sin over Math.Cos; otherwise ComplexSin is divided by
    ''' ComplexCos through ComplexDivision. Only an exactly zero cosine counts as a pole and returns
    ''' intOverflow with pOverflow. Math.Cos(π/2) is a tiny non-zero number in floating point, so
    ''' points near a pole come back as very large finite values.
    ''' </summary>
    Public Function ComplexTan(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        Dim Num, Den As ComplexBinomical
        If Z1.Imaginario = 0 Then
            Den.Real = Math.Cos(Z1.Real)
            If Den.Real = 0 Then
                ComplexTan.Real = BVMathFunctions.intOverflow
                ComplexTan.Imaginario = 0
                ComplexTan.PointDescription = PointDescriptor.pOverflow
                Exit Function
            Else
                Num.Real = Math.Sin(Z1.Real)
                ComplexTan.Real = Num.Real / Den.Real
            End If
            ComplexTan.Imaginario = 0
        Else
            Den = ComplexCos(Z1)
            If Den.Real = 0 And Den.Imaginario = 0 Then
                ComplexTan.Real = BVMathFunctions.intOverflow
                ComplexTan.Imaginario = BVMathFunctions.intOverflow
                ComplexTan.PointDescription = PointDescriptor.pOverflow
                Exit Function
            Else
                Num = ComplexSin(Z1)
                ComplexTan = ComplexDivision(Num, Den)
            End If
        End If
    End Function
    ''' <summary>
    ''' Converts to rectangular, evaluates the tangent and converts back, so the result angle lies
    ''' in [0, 2π).
    ''' </summary>
    Public Function ComplexTan(ByVal Z1 As ComplexPolar) As ComplexPolar
        Dim Z As ComplexBinomical = ComplexPol2Bin(Z1)
        Z = ComplexTan(Z)
        Return ComplexBin2Pol(Z)
    End Function
    ''' <summary>
    ''' Closed-form tangent. Den = cos²x·cosh²y + sin²x·sinh²y, which equals |cos z|². The real part
    ''' is sin x·cos x/Den and the imaginary part sinh y·cosh y/Den, with all intermediates held as
    ''' Single. Example: z = j gives Den ≈ 2.381 and 0 + 0.7616j.
    ''' </summary>
    Public Function ComplexTanOld(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        Dim coshx, cosx, sinhx, sinx, Den As Single
        If Z1.Imaginario = 0 Then   'Tan pura es la esta funcion
            ComplexTanOld.Real = Math.Tan(Z1.Real)
            ComplexTanOld.Imaginario = 0
        Else
            cosx = Math.Cos(Z1.Real)
            sinx = Math.Sin(Z1.Real)
            coshx = Math.Cosh(Z1.Imaginario)
            sinhx = Math.Sinh(Z1.Imaginario)
            Den = Math.Pow(cosx * coshx, 2) + Math.Pow(sinx * sinhx, 2)

            ComplexTanOld.Real = (cosx * sinx) / Den
            ComplexTanOld.Imaginario = (coshx * sinhx) / Den
        End If
    End Function
    ''' <summary>
    ''' Cosecant as the reciprocal of the sine: real inputs use 1/Math.Sin, and others use
    ''' ComplexInverse(ComplexSin). An exactly zero sine gives pOverflow, with intOverflow in the
    ''' real part only on the real axis and in both parts off it.
    ''' </summary>
    Public Function ComplexCosec(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        Dim Den As ComplexBinomical
        If Z1.Imaginario = 0 Then
            'Cosec pura
            Den.Real = Math.Sin(Z1.Real)
            If Den.Real = 0 Then
                ComplexCosec.Real = BVMathFunctions.intOverflow
                ComplexCosec.Imaginario = 0
                ComplexCosec.PointDescription = PointDescriptor.pOverflow
                Exit Function
            Else    'Inverso del Seno
                ComplexCosec.Real = 1 / Den.Real
            End If
            ComplexCosec.Imaginario = 0
        Else
            Den = ComplexSin(Z1)
            If Den.Real = 0 And Den.Imaginario = 0 Then
                ComplexCosec.Real = BVMathFunctions.intOverflow
                ComplexCosec.Imaginario = BVMathFunctions.intOverflow
                ComplexCosec.PointDescription = PointDescriptor.pOverflow
                Exit Function   'No hay IsZeros
            Else
                ComplexCosec = ComplexInverse(Den)
            End If
        End If
    End Function
    ''' <summary>
    ''' Mirrors ComplexCosec using the cosine. The Exit Function after the real branch only leaves
    ''' early, because the result is already set.
    ''' </summary>
    Public Function ComplexSec(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        Dim Den As ComplexBinomical
        If Z1.Imaginario = 0 Then
            Den.Real = Math.Cos(Z1.Real)
            If Den.Real = 0 Then
                ComplexSec.Real = BVMathFunctions.intOverflow
                ComplexSec.Imaginario = 0
                ComplexSec.PointDescription = PointDescriptor.pOverflow
                Exit Function
            Else    'Inverso del Coseno
                ComplexSec.Real = 1 / Den.Real
            End If
            ComplexSec.Imaginario = 0
            Exit Function   'No hay IsZeros
        Else
            Den = ComplexCos(Z1)
            If Den.Real = 0 And Den.Imaginario = 0 Then
                ComplexSec.Real = BVMathFunctions.intOverflow
                ComplexSec.Imaginario = BVMathFunctions.intOverflow
                ComplexSec.PointDescription = PointDescriptor.pOverflow
                Exit Function   'No hay IsZeros
            Else
                ComplexSec = ComplexInverse(Den)
            End If
        End If
    End Function
    ''' <summary>
    ''' Cotangent is cosine over sine, so its poles are the zeros of the sine. The overflow handling
    ''' is the same as in ComplexTan.
    ''' </summary>
    Public Function ComplexCoTan(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        Dim Num, Den As ComplexBinomical
        If Z1.Imaginario = 0 Then
            Den.Real = Math.Sin(Z1.Real)
            If Den.Real = 0 Then
                ComplexCoTan.Real = BVMathFunctions.intOverflow
                ComplexCoTan.Imaginario = 0
                ComplexCoTan.PointDescription = PointDescriptor.pOverflow
                Exit Function
            Else
                Num.Real = Math.Cos(Z1.Real)
                ComplexCoTan.Real = Num.Real / Den.Real
            End If
            ComplexCoTan.Imaginario = 0
        Else
            Den = ComplexSin(Z1)
            If Den.Real = 0 And Den.Imaginario = 0 Then
                ComplexCoTan.Real = BVMathFunctions.intOverflow
                ComplexCoTan.Imaginario = BVMathFunctions.intOverflow
                ComplexCoTan.PointDescription = PointDescriptor.pOverflow
                Exit Function   'No hay IsZeros
            Else
                Num = ComplexCos(Z1)
                ComplexCoTan = ComplexDivision(Num, Den)
            End If
        End If
    End Function
    ''' <summary>
    ''' Real inputs use Math.Sinh over Math.Cosh with the imaginary part left 0; complex inputs
    ''' divide ComplexSinh by ComplexCosh. No overflow flag is set here.
    ''' </summary>
    Public Function ComplexTanh(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Imaginario = 0 Then
            'Tangente Hiperbolica
            ComplexTanh.Real = Math.Sinh(Z1.Real) / Math.Cosh(Z1.Real)
        Else
            ComplexTanh = ComplexDivision(ComplexSinh(Z1), ComplexCosh(Z1))
        End If
    End Function
    ''' <summary>
    ''' Uses sinh(x + jy) = cos y·sinh x + j·sin y·cosh x; the expression -Math.Sin(-y) equals sin
    ''' y.
    ''' </summary>
    Public Function ComplexSinh(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Imaginario = 0 Then
            'Seno Hiperbolica
            ComplexSinh.Real = Math.Sinh(Z1.Real) : ComplexSinh.Imaginario = 0
        Else
            ComplexSinh.Real = Math.Cos(Z1.Imaginario) * Math.Sinh(Z1.Real)    'Frank Ayres
            ComplexSinh.Imaginario = -Math.Sin(-Z1.Imaginario) * Math.Cosh(Z1.Real)
        End If
    End Function
    ''' <summary>
    ''' sinc z = sin z / z. The general case forms sin z = iNum + j·rNum and multiplies it by the
    ''' conjugate of z over |z|², so ComplexDivision is not needed. A zero real part reduces to sinh
    ''' y / y, a zero imaginary part to sin x / x, and z = 0 returns the limit 1. Example: z = 2j
    ''' gives sinh 2 / 2 ≈ 1.8134.
    ''' </summary>
    Public Function ComplexSinc(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        Dim rNum, rDen As Single
        Dim iNum As Single
        If Not Z1.Real = 0 Then
            If Not Z1.Imaginario = 0 Then
                rNum = Math.Sinh(Z1.Imaginario) * Math.Cos(Z1.Real)
                iNum = Math.Sin(Z1.Real) * Math.Cosh(Z1.Imaginario)
                rDen = Math.Pow(Z1.Real, 2) + Math.Pow(Z1.Imaginario, 2)
                ComplexSinc.Real = (Z1.Real * iNum + Z1.Imaginario * rNum) / rDen
                ComplexSinc.Imaginario = (Z1.Real * rNum - Z1.Imaginario * iNum) / rDen
            Else    'Sin Imaginario
                ComplexSinc.Real = Math.Sin(Z1.Real) / Z1.Real
                ComplexSinc.Imaginario = 0
            End If
        Else    'Sin Real Real = 0
            If Not Z1.Imaginario = 0 Then
                ComplexSinc.Real = Math.Sinh(Z1.Imaginario) / Z1.Imaginario
                ComplexSinc.Imaginario = 0
            Else   'Imaginario =0
                ComplexSinc.Real = 1
                ComplexSinc.Imaginario = 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Uses cosh(x + jy) = cos y·cosh x + j·sin y·sinh x, with a real-only shortcut.
    ''' </summary>
    Public Function ComplexCosh(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Imaginario = 0 Then
            'Coseno Hiperbolico
            ComplexCosh.Real = Math.Cosh(Z1.Real)
            ComplexCosh.Imaginario = 0
        Else
            ComplexCosh.Real = Math.Cos(Z1.Imaginario) * Math.Cosh(Z1.Real)
            ComplexCosh.Imaginario = Math.Sin(Z1.Imaginario) * Math.Sinh(Z1.Real)
        End If
    End Function
    ''' <summary>
    ''' Power Z1^Z2. A zero base gives 0, except 0^0, which returns 1 flagged pZeroExpZero. A real
    ''' base with a real exponent uses Math.Pow when the base is positive or the exponent is a whole
    ''' number. Every other case goes through logarithms: it takes ln|Z1| and an angle θ in [0, 2π),
    ''' then builds modulus exp(Re·ln|Z1| - Im·θ) and angle Im·ln|Z1| + Re·θ. Example: (-8)^(1/3)
    ''' has ln|Z1| = ln 8 and θ = π, giving modulus 2, angle π/3 and 1 + 1.732j.
    ''' </summary>
    Public Function ComplexExp(ByVal Z1 As ComplexBinomical, ByVal Z2 As ComplexBinomical) As ComplexBinomical
        Dim AngExp, lnArg, lnMod As Single
        Dim ZExp As ComplexPolar
        If Z1.Imaginario = 0 Then
            If Z1.Real = 0 Then
                If Z2.Imaginario = 0 Then
                    If Z2.Real = 0 Then
                        ComplexExp.Real = 1 : ComplexExp.Imaginario = 0
                        ComplexExp.PointDescription = PointDescriptor.pZeroExpZero
                    Else
                        ComplexExp.Real = 0 : ComplexExp.Imaginario = 0
                    End If
                Else
                    ComplexExp.Real = 0 : ComplexExp.Imaginario = 0
                End If
            Else    'Real Z2.real
                ' A negative base with a non-integer exponent takes the general case below.
                If Z2.Imaginario = 0 And (Z1.Real > 0 Or Z2.Real = Int(Z2.Real)) Then
                    If Z2.Real = 0 Then
                        ComplexExp.Real = 1 : ComplexExp.Imaginario = 0
                    Else
                        ComplexExp.Real = Math.Pow(Z1.Real, Z2.Real)
                        ComplexExp.Imaginario = 0
                    End If
                Else    'Real Z2.Imag
                    If Z2.Imaginario = 0 And Z2.Real = 0 Then
                        ComplexExp.Real = 1 : ComplexExp.Imaginario = 0
                    Else    'Caso General
                        lnMod = 0.5 * Math.Log(Math.Pow(Z1.Real, 2) + Math.Pow(Z1.Imaginario, 2))
                        ' The angle comes from the [0, 2π) mode, so a base below the real axis
                        ' uses θ between π and 2π. For non-integer exponents this gives a
                        ' different branch than the (-π, π] convention would.
                        lnArg = CalcAngle(Z1, True)
                        AngExp = Z2.Real * lnMod - Z2.Imaginario * lnArg    'Este AngExp es en Realidad Exp^ln(Mod)
                        ' The modulus exponent is capped at 80. exp(80) ≈ 5.5e34 still fits a
                        ' Single; anything larger returns intOverflow with pOverflow.
                        If AngExp > 80 Then
                            ComplexExp.Real = BVMathFunctions.intOverflow
                            ComplexExp.Imaginario = BVMathFunctions.intOverflow
                            ComplexExp.PointDescription = PointDescriptor.pOverflow
                            Exit Function
                        Else
                            ZExp.Modulo = Math.Exp(AngExp)
                            ZExp.Angulo = Z2.Imaginario * lnMod + Z2.Real * lnArg
                        End If
                        ComplexExp = (ComplexPol2Bin(ZExp))
                    End If
                End If
            End If
        Else                'Imaginary Z1.Imag
            ' Complex base: takes the same logarithmic route, with Z2 = 0 returning 1 directly.
            If Z2.Imaginario = 0 And Z2.Real = 0 Then
                ComplexExp.Real = 1 : ComplexExp.Imaginario = 0
            Else    'Caso General
                lnMod = 0.5 * Math.Log(Math.Pow(Z1.Real, 2) + Math.Pow(Z1.Imaginario, 2))
                lnArg = CalcAngle(Z1, True)
                AngExp = Z2.Real * lnMod - Z2.Imaginario * lnArg    'Este AngExp es en Realidad Exp^ln(Mod)
                If AngExp > 80 Then
                    ComplexExp.Real = BVMathFunctions.intOverflow
                    ComplexExp.Imaginario = BVMathFunctions.intOverflow
                    ComplexExp.PointDescription = PointDescriptor.pOverflow
                    Exit Function
                Else
                    ZExp.Modulo = Math.Exp(AngExp)
                    ZExp.Angulo = Z2.Imaginario * lnMod + Z2.Real * lnArg
                End If
                ComplexExp = (ComplexPol2Bin(ZExp))
            End If
        End If
    End Function
    ''' <summary>
    ''' If both parts lie within ±1e-30 the input counts as zero and gives -intOverflow with
    ''' pOverflow, leaving Imaginario unset. Otherwise the angle is in (-π, π].
    ''' </summary>
    Public Function ComplexLn(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        If System.Math.Abs(Z1.Real) > intInfinitecimal Or System.Math.Abs(Z1.Imaginario) > intInfinitecimal Then
            ' 0.5·ln(x² + y²) equals ln|z| and avoids a square root.
            ComplexLn.Real = 0.5 * Math.Log(Math.Pow(Z1.Real, 2) + Math.Pow(Z1.Imaginario, 2))
            ComplexLn.Imaginario = CalcAngle(Z1, False)
        Else
            ComplexLn.Real = -BVMathFunctions.intOverflow
            ComplexLn.PointDescription = PointDescriptor.pOverflow
        End If
    End Function
    ''' <summary>
    ''' Polar input gives ln Modulo directly and passes Angulo through unchanged, so the imaginary
    ''' part is not wrapped into any range. A Modulo of 0 or less gives -intOverflow with pOverflow.
    ''' </summary>
    Public Function ComplexLn(ByVal Z1 As ComplexPolar) As ComplexBinomical
        If Z1.Modulo > 0 Then
            ComplexLn.Real = Math.Log(Z1.Modulo)
        Else
            ComplexLn.Real = -BVMathFunctions.intOverflow
            ComplexLn.PointDescription = PointDescriptor.pOverflow
        End If
        ComplexLn.Imaginario = Z1.Angulo
    End Function
    ''' <summary>
    ''' Base-10 log as ln z divided by ln 10. The real part is log10|z|, and the imaginary part is
    ''' the [0, 2π) angle from CalcAngle over ln 10; the imaginary part is computed even for z = 0.
    ''' Example: z = -10 gives 1 + 1.3644j.
    ''' </summary>
    Public Function ComplexLog10(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Real <> 0 Or Z1.Imaginario <> 0 Then
            ComplexLog10.Real = 0.5 * (Math.Log(Math.Pow(Z1.Real, 2) + Math.Pow(Z1.Imaginario, 2))) / cteLn10
        Else
            ComplexLog10.Real = -BVMathFunctions.intOverflow
            ComplexLog10.PointDescription = PointDescriptor.pOverflow   'Undefinied
        End If
        ComplexLog10.Imaginario = CalcAngle(Z1, True) / cteLn10
    End Function
    ''' <summary>
    ''' Polar form: log10 of Modulo, plus Angulo/ln 10 with Angulo taken as given.
    ''' </summary>
    Public Function ComplexLog10(ByVal Z1 As ComplexPolar) As ComplexBinomical
        If Z1.Modulo > 0 Then
            ComplexLog10.Real = ((Math.Log(Z1.Modulo)) / cteLn10)
        Else
            ComplexLog10.Real = -BVMathFunctions.intOverflow
            ComplexLog10.PointDescription = PointDescriptor.pOverflow   'Undefinied
        End If
        ComplexLog10.Imaginario = Z1.Angulo / cteLn10 'Angulo No es Infinito se puede definir
    End Function
    ''' <summary>
    ''' Raises a polar base r∠θ to a rectangular exponent a + jb, giving modulus exp(a·ln r - b·θ)
    ''' and angle b·ln r + a·θ; terms that vanish when a or b is zero are left out. An exponent over
    ''' 80 sets intOverflow and pOverflow on Modulo but the angle is still computed. Example: 2∠0
    ''' raised to 3 gives exp(3 ln 2) = 8 at angle 0. A Modulo of 0 or less counts as a zero base: 0
    ''' for any non-zero exponent, and 1 with pZeroExpZero for 0^0.
    ''' </summary>
    Public Function ComplexExp(ByVal Z1 As ComplexPolar, ByVal Z2 As ComplexBinomical) As ComplexPolar
        'Mod^Esc =a^Esc*e^jArg^Esc
        'Arg= ArcTan(Im/Re)' | PiSobre2 si Re=0 |0
        Dim xAngulo As Single
        If Z1.Modulo > 0 Then
           If Z2.Imaginario = 0 Then
                If Z2.Real = 0 Then
                    ' An exponent of 0 gives 1∠0.
                    ComplexExp.Modulo = 1
                Else              'Este si tiene solucion real (Imag=0)
                    xAngulo = Z2.Real * Math.Log(Z1.Modulo)
                    If xAngulo > 80 Then
                        ComplexExp.Modulo = BVMathFunctions.intOverflow
                        ComplexExp.PointDescription = PointDescriptor.pOverflow
                    Else
                        ComplexExp.Modulo = Math.Exp(xAngulo)
                    End If
                    ComplexExp.Angulo = Z2.Real * Z1.Angulo
                End If
            Else    'Hay Imaginario
                If Z2.Real = 0 Then 'Solo es Imaginario
                    xAngulo = -Z2.Imaginario * Z1.Angulo
                    If xAngulo > 80 Then
                        ComplexExp.Modulo = BVMathFunctions.intOverflow
                        ComplexExp.PointDescription = PointDescriptor.pOverflow
                    Else
                        ComplexExp.Modulo = Math.Exp(xAngulo)
                    End If
                    ComplexExp.Angulo = Z2.Imaginario * Math.Log(Z1.Modulo)
                Else
                    'Si hay Real y Imaginary
                    Dim xLn As Single = Math.Log(Z1.Modulo)
                    xAngulo = Z2.Real * xLn - Z2.Imaginario * Z1.Angulo
                    If xAngulo > 80 Then
                        ComplexExp.Modulo = BVMathFunctions.intOverflow
                        ComplexExp.PointDescription = PointDescriptor.pOverflow
                    Else
                        ComplexExp.Modulo = Math.Exp(xAngulo)
                    End If
                    ComplexExp.Angulo = Z2.Imaginario * xLn + Z2.Real * Z1.Angulo
                End If
            End If
        Else
            If Z2.Real <> 0 Or Z2.Imaginario <> 0 Then
                ComplexExp.Modulo = 0
            Else
                ComplexExp.Modulo = 1
                ComplexExp.PointDescription = PointDescriptor.pZeroExpZero
            End If
        End If
    End Function
    ''' <summary>
    ''' The exponent arrives as Modulo∠Angulo, so its real part is Modulo·cos Angulo and its
    ''' imaginary part Modulo·sin Angulo, as expanded below. A base with Modulo of 0 or less returns
    ''' 0 whatever the exponent.
    ''' </summary>
    Public Function ComplexExp(ByVal Z1 As ComplexPolar, ByVal Z2 As ComplexPolar) As ComplexPolar
        ' z^w=exp^ln(z)^w =Mod^ Exp^ Arg =exp^ln(Mod)w*exp^jArg*w=
        '(Mod1^(Mod2*cos Ang2))*e^(-Mod2*sin Ang2*Ang1)*e^j(Ang1*Mod2*cos Ang2+Mod2*sin Ang2*ln Mod1)
        If Z1.Modulo > 0 Then
            ' This guard tests the exponent's Modulo against 80, not the final exponent, and sets
            ' no PointDescription.
            If Z2.Modulo > 80 Then  'Para Evitar error en ComplexExp
                ComplexExp.Modulo = intOverflow
            Else
                ComplexExp.Modulo = Math.Pow(Z1.Modulo, Z2.Modulo * Math.Cos(Z2.Angulo)) * Math.Exp(-Z2.Modulo * Math.Sin(Z2.Angulo) * Z1.Angulo)
            End If
            ComplexExp.Angulo = Z1.Angulo * Z2.Modulo * Math.Cos(Z2.Angulo) + Z2.Modulo * Math.Sin(Z2.Angulo) * Math.Log(Z1.Modulo)
        Else
            ComplexExp.Modulo = 0
        End If
    End Function
   ''' <summary>
   ''' Inverse tangent through the logarithm, built from ComplexDivision, ComplexLn and
   ''' ComplexProduct.
   ''' </summary>
   Public Function ComplexArcTan(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        Dim a, b, z2 As ComplexBinomical
        'w=(1/2 j)* ln((1-jz)/(1+jz))
        a.Real = 1 - Z1.Imaginario : a.Imaginario = Z1.Real
        b.Real = 1 + Z1.Imaginario : b.Imaginario = -Z1.Real
        z2 = ComplexDivision(a, b)
        b = ComplexLn(z2)
        a.Real = 0 : a.Imaginario = -0.5
        Return ComplexProduct(b, a)
    End Function
    ''' <summary>
    ''' Inverse hyperbolic tangent as half of ln((1 + z)/(1 - z)), using the same helpers. Example:
    ''' z = 0.5 gives ln 3 / 2 ≈ 0.5493.
    ''' </summary>
    Public Function ComplexArcTanh(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        Dim a, b, z2 As ComplexBinomical
        'w=(1/2)* ln((1+z)/(1-z))
        a.Real = 1 + Z1.Real : a.Imaginario = Z1.Imaginario
        b.Real = 1 - Z1.Real : b.Imaginario = -Z1.Imaginario
        z2 = ComplexDivision(a, b)
        b = ComplexLn(z2)
        a.Real = 0.5 : a.Imaginario = 0
        Return ComplexProduct(b, a)
    End Function
    ''' <summary>
    ''' Computes 1/z as conj(z)/|z|². Example: 3 + 4j gives Den = 25 and 0.12 - 0.16j. Den = 0
    ''' returns intOverflow in both parts with pOverflow.
    ''' </summary>
    Public Function ComplexInverse(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        Dim Den As Single
        Den = Math.Pow(Z1.Real, 2) + Math.Pow(Z1.Imaginario, 2)
        If Not Den = 0 Then
            ComplexInverse.Real = Z1.Real / Den
            ComplexInverse.Imaginario = -Z1.Imaginario / Den
        Else
            ComplexInverse.Real = BVMathFunctions.intOverflow 'Indefinido( Real and Imaginario)
            ComplexInverse.Imaginario = BVMathFunctions.intOverflow
            ComplexInverse.PointDescription = PointDescriptor.pOverflow
        End If
    End Function
    ''' <summary>
    ''' Real projection of a polar value; the imaginary part is set to 0.
    ''' </summary>
    Public Function ComplexReal(ByVal Z1 As ComplexPolar) As ComplexBinomical
        ComplexReal.Real = Z1.Modulo * Math.Cos(Z1.Angulo)
        ComplexReal.Imaginario = 0
    End Function
    ''' <summary>
    ''' The scalar forms return Modulo·cos Angulo here and Modulo·sin Angulo in ComplexImaginary.
    ''' </summary>
    Public Function ComplexReal(ByVal Modulo As Single, ByVal Angulo As Single) As Single
        ComplexReal = Modulo * Math.Cos(Angulo)
    End Function
    Public Function ComplexImaginary(ByVal Modulo As Single, ByVal Angulo As Single) As Single
        ComplexImaginary = Modulo * Math.Sin(Angulo)
    End Function
    ''' <summary>
    ''' Computes |z| without squaring both parts directly. A zero part returns the absolute value of
    ''' the other; otherwise one part p is factored out as |p|·sqrt(1 + (q/p)²). Example: 3 + 4j
    ''' takes the second branch, giving 4·sqrt(1 + 0.5625) = 5.
    ''' </summary>
    Public Function ComplexModule(ByVal Z1 As ComplexBinomical) As Single
        If Z1.Real = 0 Then      ' Caso de la División por Z
            Return System.Math.Abs(Z1.Imaginario)
        ElseIf Z1.Imaginario = 0 Then
            Return System.Math.Abs(Z1.Real)
        ElseIf Z1.Real > Z1.Imaginario Then
            Return Math.Abs(Z1.Real) * Math.Sqrt(1 + Math.Pow(Z1.Imaginario / Z1.Real, 2))
        Else
            Return Math.Abs(Z1.Imaginario) * Math.Sqrt(1 + Math.Pow(Z1.Real / Z1.Imaginario, 2))
        End If
    End Function

    ''' <summary>
    ''' Same computation on separate real and imaginary values.
    ''' </summary>
    Public Function ComplexModule(ByVal real As Single, ByVal imaginario As Single) As Single
        If real = 0 Then      ' Caso de la División por Z
            Return System.Math.Abs(imaginario)
        ElseIf imaginario = 0 Then
            Return System.Math.Abs(real)
        ElseIf real > imaginario Then
            Return Math.Abs(real) * Math.Sqrt(1 + Math.Pow(imaginario / real, 2))
        Else
            Return Math.Abs(imaginario) * Math.Sqrt(1 + Math.Pow(real / imaginario, 2))
        End If
    End Function
    ''' <summary>
    ''' Distance between two points, taken as the modulus of Z1 - Z2.
    ''' </summary>
    Public Function ComplexModule(ByVal Z1 As ComplexBinomical, ByVal Z2 As ComplexBinomical) As Single
        Dim Z As ComplexBinomical = ComplexSub(Z1, Z2)
        Return ComplexModule(Z)
    End Function
    ''' <summary>
    ''' Rectangular to polar, with the angle from the (Real, Imag) CalcAngle in [0, 2π). Example: 0
    ''' - 2j gives Modulo 2 and Angulo 3π/2. For 0 + 0j the angle is 0 and CalcAngle sets MathError
    ''' and PointResult.
    ''' </summary>
    Public Function ComplexBin2Pol(ByVal Z1 As ComplexBinomical) As ComplexPolar
        ComplexBin2Pol.Modulo = ComplexModule(Z1)
        ComplexBin2Pol.Angulo = CalcAngle(Z1.Real, Z1.Imaginario, True)
    End Function
    Public Function ComplexBin2Pol(ByVal real As Single, ByVal imaginario As Single) As ComplexPolar
        ComplexBin2Pol.Modulo = ComplexModule(real, imaginario)
        ComplexBin2Pol.Angulo = CalcAngle(real, imaginario, True)
    End Function
    ''' <summary>
    ''' Polar to rectangular as Modulo·cos Angulo and Modulo·sin Angulo; the angle may have any
    ''' value.
    ''' </summary>
    Public Function ComplexPol2Bin(ByVal Z1 As ComplexPolar) As ComplexBinomical
        ComplexPol2Bin.Real = Z1.Modulo * Math.Cos(Z1.Angulo)
        ComplexPol2Bin.Imaginario = Z1.Modulo * Math.Sin(Z1.Angulo)
    End Function
    Public Function ComplexPol2Bin(ByVal Modulo As Single, ByVal Angulo As Single) As ComplexBinomical
        ComplexPol2Bin.Real = Modulo * Math.Cos(Angulo)
        ComplexPol2Bin.Imaginario = Modulo * Math.Sin(Angulo)
    End Function
    Public Function ComplexAdd(ByVal Z1 As ComplexBinomical, ByVal Z2 As ComplexBinomical) As ComplexBinomical
        ComplexAdd.Real = Z1.Real + Z2.Real
        ComplexAdd.Imaginario = Z1.Imaginario + Z2.Imaginario
    End Function
    ''' <summary>
    ''' The polar sum goes through rectangular form, so the result angle comes back in [0, 2π).
    ''' </summary>
    Public Function ComplexAdd(ByVal Z1 As ComplexPolar, ByVal Z2 As ComplexPolar) As ComplexPolar
        '(Modulo1*cosAngulo1)+(Modulo2*cosAngulo2)=M1+M2 cosArg1+cosArg2
        '   +(Modulo1*sinAngulo1)+(Modulo2*sinAngulo2)	=j(M1+M2 sinA1+sinA2)
        '   |Z|=(Real^2+Img^2)^1/2
        'Arg=ArcTan(Img/Real)'' | PiSobre2 si Z.real=0 |0
        Dim z, w As ComplexBinomical
        z = (ComplexPol2Bin(Z1))
        w = ComplexPol2Bin(Z2)
        w.Real = z.Real + w.Real
        w.Imaginario = z.Imaginario + w.Imaginario
        Return ComplexBin2Pol(w)
    End Function
    ''' <summary>
    ''' Adds two Complex values by their real and imaginario fields into a ComplexBinomical; the
    ''' Complex overload of ComplexSub does the same for differences.
    ''' </summary>
    Public Function ComplexAdd(ByVal Z1 As Complex, ByVal Z2 As Complex) As ComplexBinomical
        ComplexAdd.Real = Z1.real + Z2.real
        ComplexAdd.Imaginario = Z1.imaginario + Z2.imaginario
    End Function
    Public Function ComplexSub(ByVal Z1 As ComplexBinomical, ByVal Z2 As ComplexBinomical) As ComplexBinomical
        ComplexSub.Real = Z1.Real - Z2.Real
        ComplexSub.Imaginario = Z1.Imaginario - Z2.Imaginario
    End Function
    Public Function ComplexSub(ByVal Z1 As Complex, ByVal Z2 As Complex) As ComplexBinomical
        ComplexSub.Real = Z1.real - Z2.real
        ComplexSub.Imaginario = Z1.imaginario - Z2.imaginario
    End Function
    ''' <summary>
    ''' Uses (a + jb)(c + jd) = (ac - bd) + j(bc + ad).
    ''' </summary>
    Public Function ComplexProduct(ByVal Z1 As ComplexBinomical, ByVal Z2 As ComplexBinomical) As ComplexBinomical
        ComplexProduct.Real = Z1.Real * Z2.Real - Z1.Imaginario * Z2.Imaginario
        ComplexProduct.Imaginario = Z1.Imaginario * Z2.Real + Z1.Real * Z2.Imaginario
    End Function
    ''' <summary>
    ''' Moduli multiply and angles add. The sum is not wrapped, so it can pass 2π.
    ''' </summary>
    Public Function ComplexProduct(ByVal Z1 As ComplexPolar, ByVal Z2 As ComplexPolar) As ComplexPolar
        ComplexProduct.Modulo = Z1.Modulo * Z2.Modulo
        ComplexProduct.Angulo = Z1.Angulo + Z2.Angulo
    End Function
    ''' <summary>
    ''' A divisor with zero Modulo gives intOverflow in both Modulo and Angulo. Angles are
    ''' subtracted without wrapping.
    ''' </summary>
    Public Function ComplexDivision(ByVal Z1 As ComplexPolar, ByVal Z2 As ComplexPolar) As ComplexPolar
        If Not Z2.Modulo = 0 Then
            ComplexDivision.Modulo = Z1.Modulo / Z2.Modulo
            ComplexDivision.Angulo = Z1.Angulo - Z2.Angulo
        Else
            ComplexDivision.Modulo = BVMathFunctions.intOverflow
            ComplexDivision.Angulo = BVMathFunctions.intOverflow
        End If
    End Function
    ''' <summary>
    ''' Divides by the ratio method shown above. The divisor is reduced to r, the ratio of one of
    ''' its parts to the other, and den, which equals |Z2|² divided by the part that was kept.
    ''' Example: (1 + j)/(1 - j) takes the first branch with r = -1 and den = 2, giving 0 + 1j.
    ''' </summary>
    Public Function ComplexDivision(ByVal Z1 As ComplexBinomical, ByVal Z2 As ComplexBinomical) As ComplexBinomical
        '(Real1*real2-img1*img2)  (img1*real2-real1*img2)
        '___________________   +j	________________________			r=e2/f2      s=f2/e2		[Frank.A]
        '	(real2^2+img2^2)	(real2^2+img2^2)
        '	num = e1 * r + f1              num = e1 * s + f1
        '		Res.x = ----------          Res.y = ----------
        '		num = e2 * r + f2              num = e2 * s + f2
        'Res.x = e1 + f1
        '		       ---                          ----
        '		        e1                           e1
        '		Res.y = f1 - e1
        '		       ---                          ----
        '		        e1                           e1
        'Este Metodo esta sujeto a DownFlow en Valores Muy Pequeños (pe: denominador=19 E-39)
        Dim r, den As Single
        If Z2.Real > Z2.Imaginario Then
            If Not Z2.Real = 0 Then
                r = Z2.Imaginario / Z2.Real
            Else
                r = BVMathFunctions.intOverflow
            End If
            den = Z2.Real + (Z2.Imaginario * r)
            ' A zero den returns intOverflow in both parts. Unlike ComplexInverse, no
            ' PointDescription is set here.
            If den = 0 Then
                ComplexDivision.Real = BVMathFunctions.intOverflow
                ComplexDivision.Imaginario = BVMathFunctions.intOverflow
            Else
                ComplexDivision.Real = (Z1.Real + Z1.Imaginario * r) / den
                ComplexDivision.Imaginario = (Z1.Imaginario - (Z1.Real * r)) / den
            End If
        Else
            ' When Real is not greater than Imaginario the roles swap, with r = Real/Imaginario.
            ' Example: 1/(0 + 1j) gives r = 0, den = 1 and 0 - 1j.
            If Not Z2.Imaginario = 0 Then
                r = Z2.Real / Z2.Imaginario
            Else
                r = BVMathFunctions.intOverflow
            End If
            den = (Z2.Real * r) + Z2.Imaginario
            If den = 0 Then
                ComplexDivision.Real = BVMathFunctions.intOverflow
                ComplexDivision.Imaginario = BVMathFunctions.intOverflow
            Else
                ComplexDivision.Real = ((Z1.Real * r) + Z1.Imaginario) / den
                ComplexDivision.Imaginario = ((Z1.Imaginario * r) - Z1.Real) / den
            End If
        End If
    End Function
    ''' <summary>
    ''' Takes the square root of Modulo and half the angle. With Angulo in (-π, π] this is the root
    ''' with a non-negative real part.
    ''' </summary>
    Public Function ComplexSqr(ByVal Z1 As ComplexPolar) As ComplexPolar
        ComplexSqr.Modulo = Math.Sqrt(Z1.Modulo)
        ComplexSqr.Angulo = Z1.Angulo / 2
    End Function
    ''' <summary>
    ''' Principal square root. q is sqrt((|x| + |z|)/2), computed by factoring out |x| or |y| so
    ''' that neither is squared directly. For x ≥ 0 the root is q + j·y/(2q); for x &lt; 0 it is
    ''' |y|/(2q) ± jq, with the sign of y. Examples: 3 + 4j gives q = 2 and 2 + 1j; -4 gives q = 2
    ''' and 0 + 2j.
    ''' </summary>
    Public Function ComplexSqr(ByVal Z1 As ComplexBinomical) As ComplexBinomical
        Dim q As Single
        Dim Res As ComplexBinomical
        'Sqrt u =+/- U+J V donde r=re^j<
        'A =1/2 sqrt(1/2(r+ x) v = 1/2 sqrt( 1/2(r - x), si y> 0 V=-V
        'Modulus (With Rotation)
        If Z1.Real = 0 And Z1.Imaginario = 0 Then
            q = 0
        ElseIf Math.Abs(Z1.Real) >= Math.Abs(Z1.Imaginario) Then
            Dim Z As Single = Z1.Imaginario / Z1.Real
            q = Math.Sqrt(Math.Abs(Z1.Real)) * Math.Sqrt((1 + Math.Sqrt(1 + Math.Pow(Z, 2))) / 2)
        Else
            Dim z As Single = Z1.Real / Z1.Imaginario
            q = Math.Sqrt(Math.Abs(Z1.Imaginario)) * Math.Sqrt((System.Math.Abs(z) + Math.Sqrt(1 + Math.Pow(z, 2))) / 2)
        End If
        ' A zero input gives q = 0 and returns 0, which skips the divisions by 2q.
        If q = 0 Then
            Res.Real = 0
            Res.Imaginario = 0
        ElseIf (Z1.Real >= 0) Then
            Res.Real = q
            Res.Imaginario = Z1.Imaginario / (2 * q)
        ElseIf Z1.Real < 0 And Z1.Imaginario >= 0 Then
            Res.Real = Math.Abs(Z1.Imaginario) / (2 * q)
            Res.Imaginario = q
        Else
            Res.Real = Math.Abs(Z1.Imaginario) / (2 * q)
            Res.Imaginario = -q
        End If
        Return Res
    End Function
    ''' <summary>
    ''' Plain sqrt(x² + y²) with no scaling; ComplexModule is the scaled form.
    ''' </summary>
    Public Function Modulo(ByVal SValue As ComplexBinomical) As Single   'Se usa MathPointF
        Modulo = Math.Sqrt(Math.Pow(SValue.Real, 2) + Math.Pow(SValue.Imaginario, 2))
    End Function
    Public Function Modulo(ByVal Real As Single, ByVal Imag As Single) As Single   'Se usa MathPointF
        Return Math.Sqrt(Math.Pow(Real, 2) + Math.Pow(Imag, 2))
    End Function
    ''' <summary>
    ''' Bln360 True gives angles in [0, 2π), False gives (-π, π]. Example: -1 - 1j gives 5π/4 or
    ''' -3π/4. For 0 + 0j it returns 0 and sets MathError and PointResult.
    ''' </summary>
    Public Function CalcAngle(ByVal Real As Single, ByVal Imag As Single, ByVal Bln360 As Boolean) As Single
        'Angulo=ComplexAcr Tan(Img/Re)' | Pi/2 si the Real=0 |0
        Dim Arc As Single
        ' Math.Atan of |Imag/Real| gives a reference angle in [0, π/2]. A zero real part gives π/2
        ' directly, and 0 + 0j leaves early.
        If Not Real = 0 Then
            Arc = Math.Atan(Math.Abs(Imag / Real))
        Else
            If Not Imag = 0 Then
                Arc = BVMathFunctions.PiSobre2
            Else
                CalcAngle = 0
                MathError = TypeOfMathError.EUndeterminate
                PointResult = PointDescriptor.pAngleRZeroIZero
                Exit Function
            End If
        End If
        ' Places the reference angle in its quadrant. Imag = 0 with Real < 0 counts as the upper
        ' half-plane and returns π in both modes. Real = 0 with Imag < 0 gives 3π/2 or -π/2.
        If Bln360 Then
            If Real >= 0 And Imag >= 0 Then
                CalcAngle = Arc
            ElseIf Real < 0 And Imag >= 0 Then
                CalcAngle = Math.PI - Arc
            ElseIf Real >= 0 And Imag < 0 Then
                CalcAngle = BVMathFunctions.Pi2 - Arc
            ElseIf Real < 0 And Imag < 0 Then
                CalcAngle = Arc + Math.PI
            End If
        Else
            If Real >= 0 And Imag >= 0 Then
                CalcAngle = Arc
            ElseIf Real < 0 And Imag >= 0 Then
                CalcAngle = Math.PI - Arc
            ElseIf Real >= 0 And Imag < 0 Then
                CalcAngle = -Arc
            ElseIf Real < 0 And Imag < 0 Then
                CalcAngle = Arc - Math.PI
            End If
        End If
    End Function
    ''' <summary>
    ''' Same quadrant mapping for a ComplexBinomical, but with no zero test: Real = 0 always uses
    ''' π/2, and MathError and PointResult are not written.
    ''' </summary>
    Public Function CalcAngle(ByVal SValue As ComplexBinomical, ByVal Bln360 As Boolean) As Single
        'Angulo=ComplexAcr Tan(Img/Re)' | Pi/2 si the Real=0 |0
        Dim Arc As Single
        If Not SValue.Real = 0 Then
            Arc = Math.Atan(Math.Abs(SValue.Imaginario / SValue.Real))
        Else
            Arc = BVMathFunctions.PiSobre2
        End If
        If Bln360 Then
            If SValue.Real >= 0 And SValue.Imaginario >= 0 Then
                CalcAngle = Arc
            ElseIf SValue.Real < 0 And SValue.Imaginario >= 0 Then
                CalcAngle = Math.PI - Arc
            ElseIf SValue.Real >= 0 And SValue.Imaginario < 0 Then
                CalcAngle = BVMathFunctions.Pi2 - Arc
            ElseIf SValue.Real < 0 And SValue.Imaginario < 0 Then
                CalcAngle = Arc + Math.PI
            End If
        Else
            If SValue.Real >= 0 And SValue.Imaginario >= 0 Then
                CalcAngle = Arc
            ElseIf SValue.Real < 0 And SValue.Imaginario >= 0 Then
                CalcAngle = Math.PI - Arc
            ElseIf SValue.Real >= 0 And SValue.Imaginario < 0 Then
                CalcAngle = -Arc
            ElseIf SValue.Real < 0 And SValue.Imaginario < 0 Then
                CalcAngle = Arc - Math.PI
            End If
        End If
    End Function
    ''' <summary>
    ''' Wraps the angle with ShrinkAngleDegree in its 0-360 mode before converting, so the result
    ''' lies within ±2π. Example: 400° becomes 40° and then about 0.698 rad.
    ''' </summary>
    Public Function Degree2Rad(ByVal DegreeAngle As Single, ByVal BlnBetween360 As Boolean) As Single
        Dim x As Single = ShrinkAngleDegree(DegreeAngle, True)
        Return (x * Math.PI) / (180)
    End Function
    ''' <summary>
    ''' Wraps the angle with ShrinkAngle in its 0-2π mode before converting. Example: 7 rad becomes
    ''' 7 - 2π ≈ 0.717 rad and then about 41.1°.
    ''' </summary>
    Public Function Rad2Degree(ByVal RadAngle As Single, ByVal BlnBetween360 As Boolean) As Single
        Dim x As Single = ShrinkAngle(RadAngle, True)
        Return (x * 180) / Math.PI
    End Function
    ''' <summary>
    ''' Only magnitudes above 360 are reduced. Whole turns are removed with Fix, which truncates
    ''' toward zero, so the remainder keeps the input's sign: -400 gives -40, and exactly 360 stays
    ''' 360. With BlnBetween360 False one more turn is added or removed to bring the value into
    ''' [-180, 180], so 300 gives -60.
    ''' </summary>
    Public Function ShrinkAngleDegree(ByVal DegreeAngle As Single, ByVal BlnBetween360 As Boolean) As Single
        Dim w As Integer
        Dim ValueZ As Single
        If Math.Abs(DegreeAngle) > 360 Then
            w = Fix(DegreeAngle / 360)
            ValueZ = DegreeAngle - w * 360
        Else
            ValueZ = DegreeAngle
        End If
        If Not BlnBetween360 Then
            If ValueZ > 180 Then
                ValueZ = ValueZ - 360
            ElseIf ValueZ < -180 Then
                ValueZ = ValueZ + 360
            End If
        End If
        Return ValueZ
    End Function
    ''' <summary>
    ''' Radian version of ShrinkAngleDegree using 2π turns; with BlnBetween360 False the result lies
    ''' in [-π, π]. Example: -7 gives -7 + 2π ≈ -0.717.
    ''' </summary>
    Public Function ShrinkAngle(ByVal Angle As Single, ByVal BlnBetween360 As Boolean) As Single
        Dim w As Integer
        Dim ValueZ As Single
        If Math.Abs(Angle) > Pi2 Then
            w = Fix(Angle / Pi2)
            ValueZ = Angle - w * Pi2
        Else
            ValueZ = Angle
        End If
        If Not BlnBetween360 Then
            If ValueZ > Math.PI Then
                ValueZ = ValueZ - Pi2
            ElseIf ValueZ < -Math.PI Then
                ValueZ = ValueZ + Pi2
            End If
        End If
        Return ValueZ
    End Function
    ''' <summary>
    ''' Computed as ln divided by ln 10. Input of 0 or below returns -intOverflow and sets MathError
    ''' to ECantBeNegative.
    ''' </summary>
    Public Function Log10(ByVal Valor As Single) As Single
        If Valor > 0 Then
            Log10 = Math.Log(Valor) / cteLn10
        Else
            Log10 = -BVMathFunctions.intOverflow
            MathError = TypeOfMathError.ECantBeNegative
        End If
    End Function
    ''' <summary>
    ''' Base-2 log computed as ln times 1/ln 2, with the same error handling as Log10. Example: 8
    ''' gives 3.
    ''' </summary>
    Public Function Log2(ByVal Value As Single) As Single
        If Value > 0 Then
            Log2 = Math.Log(Value) * cteInvLn2
        Else
            Log2 = -BVMathFunctions.intOverflow
            MathError = TypeOfMathError.ECantBeNegative
        End If
    End Function
   ''' <summary>
   ''' Amplitude-ratio decibels, 20·log10 of the value: 10 gives 20 and 0.5 about -6.02. Input of 0
   ''' or below is handled as in Log10.
   ''' </summary>
   Public Function DeciBell(ByVal Value As Single) As Single
        If Value > 0 Then
            DeciBell = 20 * Math.Log10(Value)
        Else
            DeciBell = -BVMathFunctions.intOverflow
            MathError = TypeOfMathError.ECantBeNegative
        End If
    End Function
    ''' <summary>
    ''' Truncates rather than rounds. For |v| ≥ 1, with k = Int(log10 |v|), it keeps
    ''' Int(|v|·10^(NroDec - k))·10^(k - NroDec): 24.468 with NroDec = 1 gives k = 1 and 24. Below 1
    ''' the exponent comes from Fix, which truncates toward zero: 0.0123 with NroDec = 2 uses a
    ''' factor of 1000 and gives 0.012. The sign is removed first and restored at the end, and 0
    ''' returns 0.
    ''' </summary>
    Public Function RoundNumber(ByVal Valor As Single, ByVal NroDec As Integer) As Single
        Dim Num, Den, w As Single, Val1 As Double
        If Valor = 0 Then
            RoundNumber = 0 : Exit Function
        End If
        ' A Single holds seven digits: 4.7 is 4.6999998 as a Single and keeps its decimal.
        Val1 = CDbl(CStr(Math.Abs(Valor)))
        Den = Math.Pow(10, NroDec)
        ' Valor is non-zero here, so Val1 > 0 and the class's Log10 does not take its error
        ' branch.
        w = Log10(Val1)
        If w < 0 Then
            w = -Fix(w)
            w = Math.Pow(10, w)
            Num = Int(Val1 * w * Den) / w / Den
            RoundNumber = Num
        Else
            'Int Error for int(24.468, 1)=24.4
            w = Int(w)
            w = Math.Pow(10, w)
            Num = Int(Val1 * Den / w) * w / Den
            RoundNumber = Num
        End If
        If Valor < 0 Then
            RoundNumber = -RoundNumber
        End If
    End Function
    ''' <summary>
    ''' Fractional part of log10 v, which places v inside its decade from 0 up to but not including
    ''' 1: 200 gives log10 200 - 2 ≈ 0.301. A v of 0 or below reaches Stop and returns 0.
    ''' </summary>
    Public Function BetweenDecadePercent(ByVal v As Single) As Single
        Dim Log, DecadeMin As Single
        If v > 0 Then
            Log = Log10(v)
            DecadeMin = Math.Floor(Log)
            BetweenDecadePercent = Log - DecadeMin
        Else
            Stop
        End If
    End Function
    ''' <summary>
    ''' Cuts to NroDec decimals with Int, which rounds toward negative infinity: 1.239 with 2 gives
    ''' 1.23, but -1.234 gives -1.24.
    ''' </summary>
    Public Function Decimales(ByVal Valor As Single, _
    ByVal NroDec As Integer) As Single      'no calcula el redondeo
        Dim Den As Single = Math.Pow(10, NroDec)
        Decimales = Int(Valor * Den) / Den
    End Function
    ''' <summary>
    ''' Decimal exponent taken as Int(log10 |v|), which floors: 123.45 gives 2 and 0.05 gives -2.
    ''' Zero returns 1.
    ''' </summary>
    Public Function Order(ByVal Valor As Single) As Single
        'Return the Deciamal Position of a Single Number e.j.: Order(123.45)=2
        If Not Valor = 0 Then
            Dim Val1 As Single = Math.Abs(Valor)
            Val1 = Math.Log10(Val1)
            Return Int(Val1)
        Else : Return 1
        End If
    End Function
  ''' <summary>
  ''' Moves to the next or previous step on a 1-2-5 scale. The value is first snapped with RoundLog,
  ''' up for an increment and down for a decrement, then doubled or halved and snapped up again.
  ''' Examples: 3 up goes 5, then 10, then 10; 3 down goes 2, then 1, then 1.
  ''' </summary>
  Public Function IncrementEsc(ByVal Valor As Single, ByVal blnInc As Boolean) As Single
        'OJO OJO , No incluye 2*0.2
        Dim w As Single
        w = RoundLog(Valor, blnInc)
        If blnInc Then
            w = 2 * w
        Else
            w = 0.5 * w
        End If
        Return RoundLog(w, True)
    End Function
    ''' <summary>
    ''' Truncates |Value| to a multiple of 10^(Order - NumberDigits), which keeps NumberDigits + 1
    ''' significant digits, then restores the sign. Examples: 123.45 with 2 gives 123; 0.0567 with 1
    ''' has Order -2 and step 0.001, giving 0.056.
    ''' </summary>
    Public Function RoundMoreClose(ByVal Value As Single, ByVal NumberDigits As Integer) As Single
        'Return a the significant number of digits of a number
        Dim z, t, w As Single
        t = System.Math.Abs(Value)
        w = Order(t)
        t = Int(t / 10 ^ (w - NumberDigits))
        z = t * 10 ^ (w - NumberDigits)
        If Value < 0 Then z = -z
        Return z
    End Function
    ''' <summary>
    ''' Snaps a value to the 1-2-5 series of its decade. Order floors the exponent, so a positive
    ''' value gives ValueTenPart in [1, 10). Rounding up returns the smallest step not below the
    ''' value (3 gives 5, 20 gives 20, 0.7 gives 1). Rounding down returns the largest step not
    ''' above it (3 gives 2, 2 gives 2). Zero has Order 1 and part 0, giving 5 up or 2 down.
    ''' </summary>
    Public Function RoundLog(ByVal Value As Single, ByVal blnRoundUp As Boolean) As Single
        Dim z, ValueTenPart, w As Single
        z = Value
        w = Order(z)
        ValueTenPart = z / (10 ^ w)
        If blnRoundUp Then 'Operacion de Redondeo
            If ValueTenPart <= 0.5 Then
                Return 0.5 * (10 ^ w)
            ElseIf ValueTenPart <= 1 Then
                Return 1 * (10 ^ w)
            ElseIf ValueTenPart <= 2 Then
                Return 2 * (10 ^ w)
            ElseIf ValueTenPart <= 5 Then
                Return 5 * (10 ^ w)
            ElseIf ValueTenPart <= 10 Then
                Return 10 * (10 ^ w)
            Else
                Stop
                Return 1000
            End If
        Else
            If ValueTenPart < 0.5 Then
                Return 0.2 * (10 ^ w)
            ElseIf ValueTenPart < 1 Then
                Return 0.5 * (10 ^ w)
            ElseIf ValueTenPart < 2 Then
                Return 1 * (10 ^ w)
            ElseIf ValueTenPart < 5 Then
                Return 2 * (10 ^ w)
            ElseIf ValueTenPart < 10 Then
                Return 5 * (10 ^ w)
            Else
                Stop
                Return 1000
            End If
        End If
    End Function
    ''' <summary>
    ''' Gauss-Jordan elimination with full pivoting on zero-based arrays: a is n×n, and each row
    ''' b(i) holds m right-hand-side values. Arrays are reference types, so although a and b are
    ''' passed ByVal, the caller's a ends as its inverse and b as the solutions. Example: n = 1, a =
    ''' {{2}} and b = {{4}} leave a = 0.5 and b = 2.
    ''' </summary>
    Public Sub gaussj(ByVal a(,) As Single, ByVal n As Integer, ByVal b As Single()(), ByVal m As Integer) 'I,J,K
        'Linear equation solution by Gauss-Jordan elimination, equation. The input matrix,
        '	a(1..n,1..n) it's input as a matric, b(1..n, 1..m) is ininput as M right-hand sides.
        ' On output, a is replaced by its matrix inverse, and b is replaced by
        ' the corresponding set of solution vectors.
        Dim big, dum As Single
        Dim i, j, k, l, ll, icol, irow As Integer
        ' ipiv counts how often each column has served as pivot. For each step, indxr and indxc
        ' record the row where the pivot was found and the column it was used for, so the column
        ' order can be undone at the end.
        Dim ipiv(n), indxr(n), indxc(n) As Integer
        irow = 0 : icol = 0
        For j = 0 To n - 1 Step 1
            ipiv(j) = 0
        Next
        For i = 0 To n - 1 Step 1 ' Loop over columns of reduction
            ' Searches rows whose index has not yet been a pivot column, and columns with ipiv 0,
            ' for the largest |a(j, k)|. Because big starts at 0 and the test is >=, any remaining
            ' element, even a zero one, sets irow and icol.
            big = 0 '
            For j = 0 To n - 1 Step 1
                If (ipiv(j) <> 1) Then  ' ipiv(j)=1 cuando detecta que esta linea ya fue reducida
                    For k = 0 To n - 1  ' Busca en toda la linea no reducida el mayor elemento y su par
                        If (ipiv(k) = 0) Then
                            If (System.Math.Abs(a(j, k)) >= big) Then
                                big = System.Math.Abs(a(j, k))
                                irow = j
                                icol = k
                            End If
                        End If
                    Next k  'cuarto loop
                End If ' tercer if
            Next j   'lazo tercer loop
            ipiv(icol) = ipiv(icol) + 1 ' Una vez reducido los ipiv(new_irow) = 1
            ' Swapping rows irow and icol of a and b puts the pivot on the diagonal at (icol,
            ' icol).
            If irow <> icol Then ' Cambia las columnas y lineas
                For l = 0 To n - 1
                    SwapSingle(a(irow, l), a(icol, l))
                Next l
                For l = 0 To m - 1
                    SwapSingle(b(irow)(l), b(icol)(l))
                Next l
            End If
            indxr(i) = irow ' Linea de reduccion
            indxc(i) = icol ' Columna de reduccion
            If (a(icol, icol) = 0.0) Then System.Windows.Forms.MessageBox.Show("gaussj: Singular Matrix")
            dum = 1 / a(icol, icol)  'calcula valor del pivote
            ' Setting the pivot slot to 1 before scaling the row turns it into 1/pivot. The
            ' inverse builds up in a, in the places the identity matrix would occupy.
            a(icol, icol) = 1  ' Como el pivote a(icol,icol)=1
            For l = 0 To n - 1
                'Reduce el pivote de la columna y vuelve a llamar a la funcion
                a(icol, l) = a(icol, l) * dum  ' pivote / pivote = 1
            Next l
            For l = 0 To m - 1
                'Equivalente b()= (b()={n,n})pivote() / pivote(); Reduce las columnas
                b(icol)(l) = b(icol)(l) * dum ' pivote( ) / pivote( ) = 1
            Next l
            ' Eliminates column icol from every other row. Zeroing a(ll, icol) before the row
            ' update leaves it holding -dum·a(icol, icol), which is again the inverse's entry
            ' rather than 0.
            For ll = 0 To n - 1
                ' Fin de la reduccion, empieza el bule de los calculos de las filas y columnas
                If (ll <> icol) Then
                    dum = a(ll, icol) 'captura el valor de la columna a reducir
                    a(ll, icol) = 0 'Elimina ese valor de la fila
                    For l = 0 To n - 1
                        'Reduce todas las filas donde ya esta el pivote,  pivote = pivote - pivote * dum  
                        a(ll, l) = a(ll, l) - a(icol, l) * dum
                    Next l
                    For l = 0 To m - 1
                        ' Vector b()-tilt each column
                        b(ll)(l) = b(ll)(l) - b(icol)(l) * dum
                    Next l
                End If 'if (l<> icol)
            Next ll ' Se repite el loop para las otras filas
        Next i  'i loop do it to n columns
        ' At this point, the matrix is reducced, Now makes the las calculation
        ' This is the interchange order in reverse, acconplish for each pair of interchanged columns
        l = n - 1
        ' Row swaps during elimination act as column swaps of the inverse. They are undone in
        ' reverse order by swapping columns indxr(l) and indxc(l) of a.
        Do While (l >= 0)
            If (indxr(l) <> indxc(l)) Then
                For k = 0 To n - 1
                    SwapSingle(a(k, indxr(l)), a(k, indxc(l)))
                Next k
            End If 'if
            l = l - 1
        Loop
    End Sub
    ''' <summary>
    ''' Exchanges two Single variables by reference. gaussj passes array elements directly, so the
    ''' arrays themselves change.
    ''' </summary>
    Private Sub SwapSingle(ByRef x As Single, ByRef y As Single)
        Dim temp As Single = x
        x = y
        y = temp
    End Sub
    Public Sub SWAP(ByVal a As Object, ByVal b As Object)
        ' Using of Temp var
        Dim temp As Object
        temp = a
        a = b
        b = temp
        ' Not possible in VB, procedures always copy parameters
    End Sub
    ''' <summary>
    ''' Logarithm constants held as Decimal; Log10 and ComplexLog10 divide by cteLn10, and Log2
    ''' multiplies by cteInvLn2.
    ''' </summary>
    Public Const cteLn10 As Decimal = 2.3025850929940456840179914547D
    Public Const cteLn2 As Decimal = 0.6931471805599453094172321215D
    Public Const cteInvLn2 As Decimal = 1.442695040888963407359924681D
End Class
