Public Class BVMathFunctions

    Public Const PiSobre2 As Double = Math.PI / 2
    Public Const Pi2 As Double = Math.PI * 2
    ''' <summary>
    ''' Degrees to radians: 30·Pi1 ≈ 0.5236. Pi10 is ten degrees in radians.
    ''' </summary>
    Public Const Pi1 As Double = Math.PI / 180
    Public Const Pi10 As Double = Math.PI / 18
    Public Const Neper As Double = 2.718281828459045

    'Contantes para los problemas de exceso de capacidad
    Public Const intOverflow As Double = 1.0E+30

#Region " Campos Privados de la Clase "

    ''' <summary>
    ''' These are set by CalcAngle, the log helpers and the power-of-two helpers, and no method here
    ''' resets them. After any call they still hold the last error set by an earlier call.
    ''' </summary>
    Friend MathError As TypeOfMathError = TypeOfMathError.ENone
    Friend PointResult As PointDescriptor = PointDescriptor.pNormal

#End Region 'Campos Privados de la Clase

#Region " Campos Privados para Complejos de Precisión Extendida "

    'Campos Auxiliares para operaciones Trigonometricas
    '**********************************************************************
    Public Const cteLn10 As Decimal = 2.3025850929940456840179914547D
    Public Const cteLn2 As Decimal = 0.6931471805599453094172321215D
    Public Const cteInvLn2 As Decimal = 1.442695040888963407359924681D
    ''' <summary>
    ''' 2^63, one more than Long.MaxValue.
    ''' </summary>
    Public Const cte2Pow63 As Decimal = 9223372036854775808D

#End Region

#Region " Funciones de Complejos Binomicos "

#Region " Funciones de Comparación "

    ''' <summary>
    ''' Compara dos números complejos binomicos y devuelve verdadero
    ''' si son iguales o no
    ''' </summary>
    ''' <param name="z1">Primer número Complejo</param>
    ''' <param name="z2">Segundo número Complejo</param>
    ''' <returns>Si son iguales</returns>
    ''' <remarks>
    ''' - Revisado el 12/05/2007 Error en los intelicense
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function IsEqual(ByRef z1 As ComplexBinomical, ByRef z2 As ComplexBinomical) As Boolean
        ' Exact comparison with no tolerance. PointDescription is not compared.
        If z1.Real <> z2.Real Then Return False
        If z1.Imaginario <> z2.Imaginario Then Return False
        Return True
    End Function

#Region " Funciones de Comparación de Módulos "

    ''' <summary>
    ''' Compara los módulos de dos números complejos polares
    ''' devuelve Verdadero si el módulo de z1 es mayor que el de z2
    ''' </summary>
    ''' <param name="z1">Primer número polar</param>
    ''' <param name="z2">Segundo número polar</param>
    ''' <returns>Si el valor absoluto de z1 es más grande que el de
    ''' z2</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function IsModuleMajor(ByRef z1 As ComplexPolar, ByRef z2 As ComplexPolar) As Boolean
        ' Only the moduli are compared. 1∠0 and 1∠π are neither major nor minor.
        If z1.Modulo > z2.Modulo Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Compara los módulos de dos números complejos polares
    ''' devuelve Verdadero si el módulo de z1 es menor que el de z2
    ''' </summary>
    ''' <param name="z1">Primer número polar</param>
    ''' <param name="z2">Segundo número polar</param>
    ''' <returns>Si el valor absoluto de z1 es más pequeño que el de
    ''' z2</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function IsModuleMinus(ByRef z1 As ComplexPolar, ByRef z2 As ComplexPolar) As Boolean
        If z1.Modulo < z2.Modulo Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Compara los módulos de dos números complejos polares
    ''' devuelve Verdadero si el módulo de z1 es menor o igual que el de z2
    ''' </summary>
    ''' <param name="z1">Primer número polar</param>
    ''' <param name="z2">Segundo número polar</param>
    ''' <returns>Si el valor absoluto de z1 es mas pequeño o igual a z2</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function IsModuleMinusOrEqual(ByRef z1 As ComplexPolar, ByRef z2 As ComplexPolar) As Boolean
        If z1.Modulo <= z2.Modulo Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Compara los módulos de dos números complejos polares
    ''' devuelve Verdadero si el módulo de z1 es mayor o igual que el de z2
    ''' </summary>
    ''' <param name="z1">Primer número polar</param>
    ''' <param name="z2">Segundo número polar</param>
    ''' <returns>Si el valor absoluto de z1 es mas grande o igual que
    ''' el de z2</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function IsModuleMajorOrEqual(ByRef z1 As ComplexPolar, ByRef z2 As ComplexPolar) As Boolean
        If z1.Modulo >= z2.Modulo Then Return True
        Return False
    End Function

#End Region

#End Region

#End Region

#Region " Funciones Matemáticas de Información "

#Region " Funciones Combinatorias, Factorial y Combinatoria "
    ''' <summary>
    ''' Función Combinatoria
    ''' </summary>
    ''' <param name="n">El número de elementos del set</param>
    ''' <param name="m">El número de items que se escogen</param>
    ''' <returns>Cuantos grupos de m items se pueden formar</returns>
    Public Function vbCombinatory(ByVal n As Integer, ByVal m As Integer) As Single
        ' C(n, m) = exp(ln n! − ln m! − ln (n − m)!), then adding 0.5 and Int round to the nearest
        ' whole number. For n = 5 and m = 2 the exponent is ln 120 − ln 2 − ln 6 = ln 10. If m >
        ' n, vbFactLn gets a negative argument and shows its message.
        Dim sglOut As Single
        sglOut = CSng(0.5 + Math.Exp(vbFactLn(n) - vbFactLn(m) - vbFactLn(n - m)))
        sglOut = Int(sglOut)
        Return sglOut
    End Function

    ''' <summary>
    ''' Calcula el Gamma o funcion integral que pasaria
    ''' por el punto (n, vbFactLn(n))
    ''' basado en el Libro de Numerical recipes in C
    ''' a rutine for the gamma function coded in c by Lanczos, and printed in
    ''' numerical recipes in C
    ''' </summary>
    ''' <param name="n">El valor del Factorial menos uno</param>
    ''' <returns>un valor double del factorial</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function GammaLn(ByVal n As Integer) As Single
        ' Series approximation of the log-gamma function. vbFactLn passes n + 1 and takes the
        ' result as ln(n!). n must be above 0, because the last step divides by y and takes a
        ' logarithm.
        Static cof(5) As Double

        cof(0) = 76.1800917294715
        cof(1) = -86.5053203294168
        cof(2) = 24.0140982408309
        cof(3) = -1.23173957245015
        cof(4) = 0.001208650973866179
        cof(5) = -0.000005395239384953
        'For precision just add coefficients into the cof array.

        Dim j As Integer
        Dim ser As Double
        Dim tmp As Double
        Dim y As Double
        Dim x As Double

        x = n : y = n : tmp = y + 5.5
        tmp -= ((y) + 0.5) * Math.Log(tmp)
        ser = 1.00000000019001
        For j = 0 To 5 ' by 1
            x += 1
            ser += cof(j) / x
        Next j

        Return CSng(-tmp + Math.Log(2.506628274631 * ser / y))
    End Function

    ''' <summary>
    ''' Devuelve el valor del logaritmo natural del factorial de un numero entero
    ''' </summary>
    ''' <param name="n">Un entero mayor o igual a cero</param>
    ''' <returns>El valor Log(entero).</returns>
    ''' <remarks>
    ''' - Revisado el 15/03/2007
    ''' </remarks>
    Public Function vbFactLn(ByVal n As Integer) As Double
        Const cteSup As Integer = 100
        ' Cache of ln(n!) for n from 2 to 100, kept in a Static array per instance. An entry of 0
        ' means not yet computed, which works because ln(n!) > 0 for every n ≥ 2.
        Static LnFactCache(cteSup + 1) As Double

        If n < 0 Then
            ' A negative n shows a modal message and the function returns 0.
            MsgBox("Negative Factorial in Routine vbFactLn", MsgBoxStyle.Critical, "Error")
        ElseIf n <= 1 Then
            vbFactLn = 0
        ElseIf n <= cteSup Then
            If LnFactCache(n) <> 0 Then
                vbFactLn = LnFactCache(n)
            Else
                'Este valor de ser calculado la primera vez que se use
                LnFactCache(n) = GammaLn(n + 1)
                vbFactLn = LnFactCache(n)
            End If
        Else
            ' Above 100 the value is recomputed on every call.
            vbFactLn = GammaLn(n + 1)
        End If

    End Function

    ''' <summary>
    ''' Devuelve el valor del factorial de números pequeños
    ''' </summary>
    ''' <param name="n">Un entero mayor o igual a cero</param>
    ''' <returns>El valor factorial del entero.</returns>
    ''' <remarks>
    ''' - Revisado el 15/03/2007
    ''' </remarks>
    Public Function vbFactorial(ByVal n As Integer) As Single
        Const cteSup As Integer = 32
        ' Table of factorials that grows lazily, kept per instance in Static locals. intMaxIdx is
        ' the highest index computed so far, so later calls only extend the table.
        Static Listvector() As Single = {1, 1, 2, 6, 24}
        Static intMaxIdx As Integer ' Objetivo real tener todos los factoriales guardados
        Dim Idx As Integer

        If n < 0 Then
            ' A negative n shows a message and the function returns 0.
            MsgBox("Error", MsgBoxStyle.Critical)
        ElseIf n > cteSup Then
            ' Above 32 the function returns 1 and never a factorial. 32! is about 2.63e35, which
            ' still fits in a Single.
            vbFactorial = 1
        Else
            ' The array has to grow before the loop, because the loop writes up to index n.
            If n > UBound(Listvector) Then ReDim Preserve Listvector(cteSup)
            ' Each entry is built from the one before it: Listvector(k) = Listvector(k − 1)·k.
            ' Entries 1 to 4 are recomputed once and come out equal to the seeds.
            Do While intMaxIdx < n
                Idx = intMaxIdx
                intMaxIdx += 1
                Listvector(intMaxIdx) = Listvector(Idx) * intMaxIdx
            Loop
            vbFactorial = Listvector(n)
        End If
    End Function

#End Region

#End Region

#Region " Funciones Trigonometricas, Logaritmicas y Exp. para Complejos Descritos en Polar "

    ''' <summary>
    ''' Función Escalón Unitario
    ''' </summary>
    ''' <param name="Z1">El desfase del escalón</param>
    ''' <returns>Un escalón de una unidad</returns>
    Public Function ComplexEsc(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        ' A unit step on the real part. The imaginary part is ignored.
        If Z1.Real >= 0 Then
            ComplexEsc.Real = 1
        Else
            ComplexEsc.Real = 0
        End If
    End Function

    ''' <summary>
    ''' Función Escalón Unitario
    ''' </summary>
    ''' <param name="Z1">El desfase del escalón</param>
    ''' <returns>Un escalón de una unidad</returns>
    Public Function ComplexEsc(ByRef Z1 As ComplexPolar) As ComplexPolar
        Dim Z2 As ComplexPolar
        ' An angle in [−π/2, π/2] puts the point in the right half-plane, so the step is 1 there.
        If Z1.Angulo <= PiSobre2 And Z1.Angulo >= -PiSobre2 Then
            ComplexEsc.Modulo = 1
        ElseIf Z1.Angulo <= Math.PI And Z1.Angulo >= -Math.PI Then
            ComplexEsc.Modulo = 0
        Else
            Z2.Angulo = ShrinkAngle(Z1.Angulo, False)
            Z2.Modulo = Z1.Modulo
            ComplexEsc = ComplexEsc(Z2)
        End If
    End Function

    ''' <summary>
    ''' Función Rampa
    ''' </summary>
    ''' <param name="Z1">El desfase de la rampa</param>
    ''' <returns>Un función rampa</returns>
    Public Function ComplexRamp(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Real >= 0 Then
            ComplexRamp.Real = Z1.Real
        Else
            ComplexRamp.Real = 0
        End If
    End Function

    ''' <summary>
    ''' Función Rampa
    ''' </summary>
    ''' <param name="Z1">El desfase de la rampa</param>
    ''' <returns>Un función rampa</returns>
    Public Function ComplexRamp(ByRef Z1 As ComplexPolar) As ComplexBinomical
        Return ComplexRamp(ComplexPol2Bin(Z1))
    End Function

    ''' <summary>
    ''' Función Pulso
    ''' </summary>
    ''' <param name="Z1">El desfase del Pulso</param>
    ''' <returns>Una función Pulso</returns>
    Public Function ComplexPulse(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        ' Open interval: a Real part of exactly ±0.5 gives 0.
        If Z1.Real > -0.5 And Z1.Real < 0.5 Then
            ComplexPulse.Real = 1
        Else
            ComplexPulse.Real = 0
        End If
    End Function

    ''' <summary>
    ''' Función Pulso
    ''' </summary>
    ''' <param name="Z1">El desfase de la Pulso</param>
    ''' <returns>Un función Pulso</returns>
    Public Function ComplexPulse(ByRef Z1 As ComplexPolar) As ComplexBinomical
        Return ComplexPulse(ComplexPol2Bin(Z1))
    End Function

#Region " Funciones Trigonometricas "

    ''' <summary>
    ''' Devuelve el Seno de un valor complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo compuesto por dos numeros
    ''' auea/ laube</param>
    ''' <returns>Un número complejo con su Seno, incluidas las Hiperbólicas</returns>
    Public Function ComplexSin(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Imaginario = 0 Then
            ' With no imaginary part, this skips Cosh and Sinh. Otherwise sin(x + iy) = sin x·cosh
            ' y + i·cos x·sinh y.
            ComplexSin.Real = CSng(Math.Sin(Z1.Real))
            ComplexSin.Imaginario = 0
        Else
            ComplexSin.Real = CSng(Math.Sin(Z1.Real) * Math.Cosh(Z1.Imaginario))
            ComplexSin.Imaginario = CSng(Math.Cos(Z1.Real) * Math.Sinh(Z1.Imaginario))
        End If
    End Function

    ''' <summary>
    ''' Devuelve el Seno de un valor complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo compuesto por dos numeros
    ''' auea/ laube</param>
    ''' <returns>Un número complejo con su Seno, incluidas las Hiperbólicas</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexSin(ByRef Z1 As ComplexPolar) As ComplexBinomical
        Dim Z2 As ComplexBinomical
        Z2 = ComplexPol2Bin(Z1)
        Return ComplexSin(Z2)
    End Function

    ''' <summary>
    ''' Devuelve el Coseno de un valor complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo compuesto por dos numeros
    ''' auea/ laube</param>
    ''' <returns>Un número complejo con su Coseno, incluidas las Hiperbólicas</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexCos(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Imaginario = 0 Then
            ' cos(x + iy) = cos x·cosh y − i·sin x·sinh y.
            ComplexCos.Real = CSng(Math.Cos(Z1.Real))
            ComplexCos.Imaginario = 0
        Else
            ComplexCos.Real = CSng(Math.Cos(Z1.Real) * Math.Cosh(Z1.Imaginario))
            ComplexCos.Imaginario = CSng(-Math.Sin(Z1.Real) * Math.Sinh(Z1.Imaginario))
        End If
    End Function

    ''' <summary>
    ''' Devuelve el Coseno de un valor complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo compuesto por dos numeros
    ''' auea/ laube</param>
    ''' <returns>Un número complejo con su Coseno, incluidas las Hiperbólicas</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexCos(ByRef Z1 As ComplexPolar) As ComplexBinomical
        Dim Z2 As ComplexBinomical
        Z2 = ComplexPol2Bin(Z1)
        Return ComplexCos(Z2)
    End Function

    ''' <summary>
    ''' Devuelve la Tangente de un valor complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo compuesto por dos numeros
    ''' auea/ laube</param>
    ''' <returns>Un número complejo con su Tangente, incluidas las Hiperbólicas</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexTan(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        Dim Z2 As ComplexBinomical
        Dim Z3 As ComplexBinomical
        If Z1.Imaginario = 0 Then
            Z2.Real = Math.Cos(Z1.Real)
            If Z2.Real = 0 Then
                ' The tangent is undefined when the cosine is exactly 0. intOverflow is returned
                ' with pOverflow set so callers can check PointDescription.
                ComplexTan.Real = intOverflow 'Se usa para informar que esto da un overflow
                ComplexTan.Imaginario = 0
                ComplexTan.PointDescription = PointDescriptor.pOverflow
            Else
                Z3.Real = Math.Sin(Z1.Real)
                ComplexTan.Real = Z3.Real / Z2.Real
            End If
            ComplexTan.Imaginario = 0
        Else
            Z2 = ComplexCos(Z1)
            ' A complex cosine of exactly 0 returns the sentinel in both parts instead of
            ' dividing.
            If Z2.Real = 0 And Z2.Imaginario = 0 Then 'Esto para evitar overflow
                ComplexTan.Real = intOverflow
                ComplexTan.Imaginario = intOverflow
                ComplexTan.PointDescription = PointDescriptor.pOverflow
            Else
                Z3 = ComplexSin(Z1)
                ComplexTan = ComplexDivision(Z3, Z2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Devuelve la Tangente de un valor complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo compuesto por dos numeros
    ''' auea/ laube</param>
    ''' <returns>Un número complejo con su Tangente, incluidas las Hiperbólicas</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexTan(ByRef Z1 As ComplexPolar) As ComplexPolar
        Dim Z2 As ComplexBinomical
        Z2 = ComplexPol2Bin(Z1)
        Z2 = ComplexTan(Z2)
        Return ComplexBin2Pol(Z2)
    End Function

    ''' <summary>
    ''' Devuelve la Tangente de un valor complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo compuesto por dos numeros
    ''' auea/ laube</param>
    ''' <returns>Un número complejo con su Tangente, incluidas las Hiperbólicas</returns>
    Public Function ComplexTanOld(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Imaginario = 0 Then
            ComplexTanOld.Real = Math.Tan(Z1.Real)
            ComplexTanOld.Imaginario = 0
        Else
            Dim ec1, ec2, ec3, ec4, cp As Single
            ec1 = Math.Cos(Z1.Real)
            ec3 = Math.Sin(Z1.Real)
            ec2 = Math.Cosh(Z1.Imaginario)
            ec4 = Math.Sinh(Z1.Imaginario)
            cp = Math.Pow(ec1 * ec2, 2) + Math.Pow(ec3 * ec4, 2)
            ComplexTanOld.Real = (ec1 * ec3) / (cp)
            ComplexTanOld.Imaginario = (ec2 * ec4) / (cp)
        End If
    End Function

    ''' <summary>
    ''' Devuelve cosecante acotado
    ''' </summary>
    ''' <param name="Z1">Un número complejo compuesto por dos numeros
    ''' auea/ laube</param>
    ''' <returns>Un número complejo con su Cosecante, incluidas las Hiperbólicas</returns>
    Public Function ComplexCosec(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        Dim Z3 As ComplexBinomical
        Dim Z2 As ComplexBinomical
        If Z1.Imaginario = 0 Then
            Z3.Real = Math.Sin(Z1.Real)
            ' The cosecant is undefined when the sine is exactly 0, so the sentinel and pOverflow
            ' are returned.
            If Z3.Real = 0 Then
                Z2.Real = intOverflow 'Se usa para informar que esto da un overflow
                Z2.Imaginario = 0
                Z2.PointDescription = PointDescriptor.pOverflow
            Else
                Z2.Real = 1 / Z3.Real
            End If
            Z2.Imaginario = 0
        Else
            Z3 = ComplexSin(Z1)
            If Z3.Real = 0 And Z3.Imaginario = 0 Then 'Esto para evitar overflow
                Z2.Real = intOverflow
                Z2.Imaginario = intOverflow
                Z2.PointDescription = PointDescriptor.pOverflow
            Else
                Z2 = ComplexInverse(Z3)
            End If
        End If
        Return Z2
    End Function

    ''' <summary>
    ''' Devuelve secante acotado
    ''' </summary>
    ''' <param name="Z1">Un número complejo compuesto por dos numeros
    ''' auea/ laube</param>
    ''' <returns>Un número complejo con su Secante, incluidas las Hiperbólicas</returns>
    Public Function ComplexSec(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        Dim Z3 As ComplexBinomical
        Dim Z2 As ComplexBinomical
        If Z1.Imaginario = 0 Then
            Z2.Real = Math.Cos(Z1.Real)
            ' The secant is undefined when the cosine is exactly 0, so the sentinel and pOverflow
            ' are returned.
            If Z2.Real = 0 Then
                Z3.Real = intOverflow 'Se usa para informar que esto da un overflow
                Z3.Imaginario = 0
                Z3.PointDescription = PointDescriptor.pOverflow
            Else
                Z3.Real = 1 / Z2.Real
            End If
            Z3.Imaginario = 0
        Else
            Z2 = ComplexCos(Z1)
            If Z2.Real = 0 And Z2.Imaginario = 0 Then 'Esto para evitar overflow
                Z3.Real = intOverflow
                Z3.Imaginario = intOverflow
                Z3.PointDescription = PointDescriptor.pOverflow
            Else
                Z3 = ComplexInverse(Z2)
            End If
        End If
        Return Z3
    End Function

    ''' <summary>
    ''' Devuelve Cotangente acotado
    ''' </summary>
    ''' <param name="Z1">Un número complejo compuesto por dos numeros
    ''' auea/ laube</param>
    ''' <returns>Un número complejo con su Cotangente, incluidas las Hiperbólicas</returns>
    Public Function ComplexCoTan(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        Dim Z2 As ComplexBinomical
        Dim Z3, Z4 As ComplexBinomical
        If Z1.Imaginario = 0 Then
            Z3.Real = Math.Sin(Z1.Real)
            ' The cotangent is undefined when the sine is exactly 0, so the sentinel and pOverflow
            ' are returned.
            If Z3.Real = 0 Then
                Z2.Real = intOverflow 'Se usa para informar que esto da un overflow
                Z2.Imaginario = 0
                Z2.PointDescription = PointDescriptor.pOverflow
            Else
                Z4.Real = Math.Cos(Z1.Real)
                Z2.Real = Z4.Real / Z3.Real
            End If
            Z2.Imaginario = 0
        Else
            Z3 = ComplexSin(Z1)
            If Z3.Real = 0 And Z3.Imaginario = 0 Then 'Esto para evitar overflow
                Z2.Real = intOverflow
                Z2.Imaginario = intOverflow
                Z2.PointDescription = PointDescriptor.pOverflow
            Else
                Z4 = ComplexCos(Z1)
                Z2 = ComplexDivision(Z4, Z3)
            End If
        End If
        Return Z2
    End Function

    Public Function ComplexTanh(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Imaginario = 0 Then
            ComplexTanh.Real = CSng(Math.Sinh(Z1.Real) / Math.Cosh(Z1.Real))
        Else
            ComplexTanh = ComplexDivision(ComplexSinh(Z1), ComplexCosh(Z1))
        End If
    End Function

    Public Function ComplexSinh(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Imaginario = 0 Then
            ComplexSinh.Real = CSng(Math.Sinh(Z1.Real))
            ComplexSinh.Imaginario = 0
        Else
            ComplexSinh.Real = CSng(Math.Cos(Z1.Imaginario) * Math.Sinh(Z1.Real))
            ' −sin(−y) equals sin y, so the imaginary part is cosh x·sin y.
            ComplexSinh.Imaginario = CSng(-Math.Sin(-Z1.Imaginario) * Math.Cosh(Z1.Real))
        End If
    End Function

    Public Function ComplexSinc(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        ' sin z / z is computed as sin z · conj(z) / |z|². ec4 and ec3 are the real and imaginary
        ' parts of sin z.
        Dim ec3, ec4 As Single
        If Z1.Real <> 0 Then
            If Z1.Imaginario <> 0 Then
                ec3 = Math.Sinh(Z1.Imaginario) * Math.Cos(Z1.Real)
                ec4 = Math.Sin(Z1.Real) * Math.Cosh(Z1.Imaginario)
                Dim cp As Single
                cp = Math.Pow(Z1.Real, 2) + Math.Pow(Z1.Imaginario, 2)
                ComplexSinc.Real = (Z1.Real * ec4 + Z1.Imaginario * ec3) / cp
                ComplexSinc.Imaginario = (Z1.Real * ec3 - Z1.Imaginario * ec4) / cp
            Else
                ComplexSinc.Real = Math.Sin(Z1.Real) / (Z1.Real)
                ComplexSinc.Imaginario = 0
            End If
        ElseIf Z1.Imaginario <> 0 Then
            ' For z = iy, sin(iy)/(iy) = sinh y / y, which is real.
            ComplexSinc.Real = Math.Sinh(Z1.Imaginario) / (Z1.Imaginario)
            ComplexSinc.Imaginario = 0
        Else
            ' The limit of sin z / z at 0 is 1.
            ComplexSinc.Real = 1
            ComplexSinc.Imaginario = 0
        End If
    End Function

    Public Function ComplexCosh(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Imaginario = 0 Then
            ComplexCosh.Real = CSng(Math.Cosh(Z1.Real))
            ComplexCosh.Imaginario = 0
        Else
            ComplexCosh.Real = CSng(Math.Cos(Z1.Imaginario) * Math.Cosh(Z1.Real))
            ComplexCosh.Imaginario = CSng(Math.Sin(Z1.Imaginario) * Math.Sinh(Z1.Real))
        End If
    End Function

#End Region

#Region " Exponenciales y Logaritmicos "

    ''' <summary>
    ''' Implementa la funcion Exponencial de un Complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo</param>
    ''' <param name="Z2">Un número complejo binomical</param>
    ''' <returns>Z1 elevado a Z2</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexExp(ByRef Z1 As ComplexBinomical, ByRef Z2 As ComplexBinomical) As ComplexBinomical
        ' Z1^Z2 = exp(Z2·ln Z1). ln Z1 = Exponente + i·Angle, Real becomes the log of the result's
        ' modulus, and Z2.Imaginario·Exponente + Z2.Real·Angle becomes its angle. For i²,
        ' Exponente = 0, Angle = π/2, and the result is modulus 1 at angle π, that is −1.
        Dim Real, Angle, Exponente As Single
        Dim Auxn As ComplexPolar

        If Z1.Imaginario = 0 Then
            If Z1.Real = 0 Then
                If Z2.Imaginario = 0 Then
                    If Z2.Real = 0 Then
                        'Cero exponente Cero
                        ComplexExp.Real = 1
                        ComplexExp.Imaginario = 0
                        ' 0^0 is flagged with pZeroExpZero so callers can tell it apart from a
                        ' computed value.
                        ComplexExp.PointDescription = PointDescriptor.pZeroExpZero
                    Else
                        'Z1 = 0 Y Z2 real
                        ComplexExp.Real = 0
                        ComplexExp.Imaginario = 0
                    End If
                Else
                    'Z1 = 0
                    ComplexExp.Real = 0
                    ComplexExp.Imaginario = 0
                End If
            ElseIf Z2.Imaginario = 0 And (Z1.Real > 0 Or Z2.Real = Int(Z2.Real)) Then
                ' A negative base with a non-integer exponent takes the general case below.
                If Z2.Real = 0 Then
                    ComplexExp.Real = 1
                    ComplexExp.Imaginario = 0
                Else
                    ComplexExp.Real = Math.Pow(Z1.Real, Z2.Real)
                    ComplexExp.Imaginario = 0
                End If
            ElseIf Z2.Imaginario = 0 And Z2.Real = 0 Then
                ComplexExp.Real = 1
                ComplexExp.Imaginario = 0
            Else
                'Exponentes grandes generan cálculos enormes!
                Exponente = 0.5 * Math.Log(Math.Pow(Z1.Real, 2) + Math.Pow(Z1.Imaginario, 2))
                ' CalcAngle with True gives an angle in [0, 2π), so the result's angle follows
                ' that range.
                Angle = CalcAngle(Z1, True)
                Real = Z2.Real * Exponente - Z2.Imaginario * Angle
                ' The cap of 80 keeps e^Real near 5.5e34 at most, inside the Single range of about
                ' 3.4e38. Above it the overflow sentinel and pOverflow are returned.
                If Real > 80 Then
                    ComplexExp.Real = intOverflow
                    ComplexExp.Imaginario = intOverflow
                    ComplexExp.PointDescription = PointDescriptor.pOverflow
                Else
                    Auxn.Modulo = Math.Exp(Real)
                    Auxn.Angulo = Z2.Imaginario * Exponente + Z2.Real * Angle
                    ComplexExp = ComplexPol2Bin(Auxn)
                End If
            End If
        Else
            'Z1.im <> 0
            If Z2.Imaginario = 0 And Z2.Real = 0 Then
                ComplexExp.Real = 1
                ComplexExp.Imaginario = 0
            Else
                'Exponentes grandes generan cálculos enormes!
                Exponente = 0.5 * Math.Log(Math.Pow(Z1.Real, 2) + Math.Pow(Z1.Imaginario, 2))
                Angle = CalcAngle(Z1, True)
                Real = Z2.Real * Exponente - Z2.Imaginario * Angle
                If Real > 80 Then
                    ComplexExp.Real = intOverflow
                    ComplexExp.Imaginario = intOverflow
                    ComplexExp.PointDescription = PointDescriptor.pOverflow
                Else
                    Auxn.Modulo = Math.Exp(Real)
                    Auxn.Angulo = Z2.Imaginario * Exponente + Z2.Real * Angle
                    ComplexExp = ComplexPol2Bin(Auxn)
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Implementa la funcion Logaritmica de un Complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo</param>
    ''' <returns>Z1 en base e</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexLn(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Real <> 0 Or Z1.Imaginario <> 0 Then
            ComplexLn.Real = CSng(0.5 * Math.Log(Math.Pow(Z1.Real, 2) + _
                                Math.Pow(Z1.Imaginario, 2)))
            ' The imaginary part comes from CalcAngle with False, so it lies in (−π, π]: Ln(−i) has
            ' imaginary part −π/2.
            ComplexLn.Imaginario = CalcAngle(Z1, False)
        Else
            'indeterminado
            ComplexLn.Real = -intOverflow
            ComplexLn.PointDescription = PointDescriptor.pOverflow
        End If
    End Function

    ''' <summary>
    ''' Implementa la funcion Logaritmica de un Complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo</param>
    ''' <returns>Z1 en base e</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexLn(ByRef Z1 As ComplexPolar) As ComplexBinomical
        If Z1.Modulo > 0 Then ' Dudas Indeterminado
            ComplexLn.Real = Math.Log(Z1.Modulo)
        Else
            'indeterminado
            ComplexLn.Real = -intOverflow
            ComplexLn.PointDescription = PointDescriptor.pOverflow
        End If
        ' The angle is copied as it stands, with no reduction to a range.
        ComplexLn.Imaginario = Z1.Angulo
    End Function

    ''' <summary>
    ''' Implementa la funcion Logaritmica en Base 10 de un Complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo</param>
    ''' <returns>Z1 en base 10</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexLog10(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        If Z1.Real <> 0 Or Z1.Imaginario <> 0 Then
            ' 2.302585092994046 is the value of cteLn10, so this converts the natural log of the
            ' modulus to base 10.
            ComplexLog10.Real = CSng(0.5 * Math.Log(Math.Pow(Z1.Real, 2) + _
                                Math.Pow(Z1.Imaginario, 2)) / 2.302585092994046)
        Else
            'indeterminado
            ComplexLog10.Real = -intOverflow
            ComplexLog10.PointDescription = PointDescriptor.pOverflow
        End If
        ComplexLog10.Imaginario = CalcAngle(Z1, True) / 2.302585092994046
    End Function

    ''' <summary>
    ''' Implementa la funcion Logaritmica en Base 10 de un Complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo</param>
    ''' <returns>Z1 en base 10</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexLog10(ByRef Z1 As ComplexPolar) As ComplexBinomical
        If Z1.Modulo > 0 Then ' Dudas Indeterminado
            ComplexLog10.Real = Math.Log(Z1.Modulo) / 2.302585092994046
        Else
            'indeterminado
            ComplexLog10.Real = -intOverflow
            ComplexLog10.PointDescription = PointDescriptor.pOverflow
        End If
        ComplexLog10.Imaginario = Z1.Angulo / 2.302585092994046
    End Function

    ''' <summary>
    ''' Implementa la funcion exponencial de un Complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo polar</param>
    ''' <param name="Z2">Un número complejo binomical</param>
    ''' <returns>Z1 elevado a Z2</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexExp(ByRef Z1 As ComplexPolar, ByRef Z2 As ComplexBinomical) As ComplexPolar
        If Z1.Modulo > 0 Then ' Dudas Indeterminado
            ' For Z1 = r∠θ and Z2 = a + ib, the result has modulus exp(a·ln r − b·θ) and angle
            ' b·ln r + a·θ. The branches drop the terms that are zero. 2∠0 raised to 3 gives
            ' modulus exp(3·ln 2) = 8.
            Dim LnModulo As Single ' exponente en polares
            If Z2.Imaginario = 0 Then
                ' A zero exponent leaves the angle at 0 and the modulus at 1.
                If Z2.Real = 0 Then
                    'UnoExponenteCero
                    ComplexExp.Modulo = 1
                Else
                    LnModulo = Z2.Real * Math.Log(Z1.Modulo)
                    If LnModulo > 80 Then
                        ComplexExp.Modulo = intOverflow
                        ComplexExp.PointDescription = PointDescriptor.pOverflow
                    Else
                        ComplexExp.Modulo = Math.Exp(LnModulo)
                    End If
                    ComplexExp.Angulo = Z2.Real * Z1.Angulo
                End If
            ElseIf Z2.Real = 0 Then
                LnModulo = -Z2.Imaginario * Z1.Angulo
                If LnModulo > 80 Then
                    ComplexExp.Modulo = intOverflow
                    ComplexExp.PointDescription = PointDescriptor.pOverflow
                Else
                    ComplexExp.Modulo = Math.Exp(LnModulo)
                End If
                ComplexExp.Angulo = Z2.Imaginario * Math.Log(Z1.Modulo)
            Else
                Dim x As Single
                x = Math.Log(Z1.Modulo)
                LnModulo = Z2.Real * x - Z2.Imaginario * Z1.Angulo
                If LnModulo > 80 Then
                    ComplexExp.Modulo = intOverflow
                    ComplexExp.PointDescription = PointDescriptor.pOverflow
                Else
                    ComplexExp.Modulo = Math.Exp(LnModulo)
                End If
                ComplexExp.Angulo = Z2.Imaginario * x + Z2.Real * Z1.Angulo
            End If
        Else
            'Indeterminado
            If Z2.Real <> 0 Or Z2.Imaginario <> 0 Then
                ComplexExp.Modulo = 0
            Else
                ComplexExp.Modulo = 1
                ComplexExp.PointDescription = PointDescriptor.pZeroExpZero
            End If
        End If
    End Function

    ''' <summary>
    ''' Implementa la funcion exponencial de un Complejo
    ''' Es probable que esta no procede
    ''' </summary>
    ''' <param name="Z1">Un número complejo polar</param>
    ''' <param name="Z2">Un número complejo polar</param>
    ''' <returns>Z1 elevado a Z2</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexExp(ByRef Z1 As ComplexPolar, ByRef Z2 As ComplexPolar) As ComplexPolar

        '******** Alerta
        'http://mathworld.wolfram.com/ComplexExponentiation.html
        'Calculation of principal complex exponentiation 
        System.Diagnostics.Debugger.Break()

        If Z1.Modulo > 0 Then ' Dudas Indeterminado
            If Z2.Modulo > 80 Then
                ComplexExp.Modulo = intOverflow
            Else
                ComplexExp.Modulo = Math.Pow(Z1.Modulo, Z2.Modulo)
            End If
            ComplexExp.Angulo = Z1.Angulo * Z2.Modulo
        Else
            'Indeterminado
            ComplexExp.Modulo = 0
        End If
    End Function

#End Region

#Region " Funciones Hipergeometricas "

    Public Function ComplexArcTan(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        '  http://mathworld.wolfram.com/InverseTangent.html
        ' tan ^ -1(z) = ln((1 + i * z) / (1 - i * z)) * (-1 / 2) * i
        Dim Z2, Z3, Z4 As ComplexBinomical

        ' This builds 1 + i·z = (1 − y) + i·x and 1 − i·z = (1 + y) − i·x for z = x + iy. For z =
        ' 1 the quotient is i, Ln(i) = iπ/2, and multiplying by −i/2 gives π/4.
        Z2.Real = 1 - Z1.Imaginario
        Z2.Imaginario = Z1.Real
        Z3.Real = 1 + Z1.Imaginario
        Z3.Imaginario = -Z1.Real
        Z4 = ComplexDivision(Z2, Z3)
        Z3 = ComplexLn(Z4)
        ' The −i/2 factor from the formula above.
        Z2.Real = 0
        Z2.Imaginario = -1 / 2
        Return ComplexProduct(Z3, Z2)
    End Function

    Public Function ComplexArcTanh(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        'http://mathworld.wolfram.com/InverseHyperbolicTangent.html
        Dim Z2, Z3, Z4 As ComplexBinomical

        ' artanh z = ½·ln((1 + z)/(1 − z)). For z = 0.5 the quotient is 3 and the result is about
        ' 0.5493. At z = 1 the divisor is zero and ComplexDivision returns its 1.0E+30 sentinel.
        Z2.Real = 1 + Z1.Real
        Z2.Imaginario = Z1.Imaginario
        Z3.Real = 1 - Z1.Real
        Z3.Imaginario = -Z1.Imaginario
        Z4 = ComplexDivision(Z2, Z3)
        Z3 = ComplexLn(Z4)
        Z2.Real = 1 / 2
        Z2.Imaginario = 0
        Return ComplexProduct(Z3, Z2)
    End Function

#End Region

#Region " Otras Funciones de Complejos "

    ''' <summary>
    ''' Devuelve el Inverso de un complejo Z1 (1 / Z1)
    ''' </summary>
    ''' <param name="Z1">Un número complejo compuesto
    ''' por dos</param>
    ''' <returns>1 / Z1</returns>
    ''' <remarks>Los valores extremos no son controlados</remarks>
    Public Function ComplexInverse(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        Dim ec3 As Single
        ' 1/z = conj(z)/|z|². For 3 + 4i, ec3 = 25 and the result is 0.12 − 0.16i.
        ec3 = Math.Pow(Z1.Real, 2) + Math.Pow(Z1.Imaginario, 2)
        If ec3 <> 0 Then
            ComplexInverse.Real = Z1.Real / ec3
            ComplexInverse.Imaginario = -Z1.Imaginario / ec3
        Else
            ComplexInverse.Real = 1.0E+30
            ComplexInverse.Imaginario = 1.0E+30
            ComplexInverse.PointDescription = PointDescriptor.pOverflow
        End If
    End Function

#End Region

#End Region

#Region " Cambios de Paradigma para Complejos "

#Region " Extraer las proyecciones de Real e Imaginario "

    ''' <summary>
    ''' Esta funcion calcula la proyección horizontal del complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo polar</param>
    ''' <returns>La proyección Real</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexReal(ByRef Z1 As ComplexPolar) As ComplexBinomical
        ComplexReal.Real = CSng(Z1.Modulo * Math.Cos(Z1.Angulo))
        ComplexReal.Imaginario = 0
    End Function

    ''' <summary>
    ''' Esta funcion calcula la proyección horizontal del complejo
    ''' </summary>
    ''' <param name="Modulo"> </param>
    ''' <param name="Angulo"></param>
    ''' <returns>La proyección Real</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexReal(ByRef Modulo As Single, ByRef Angulo As Single) As Single
        Return CSng(Modulo * Math.Cos(Angulo))
    End Function

    ''' <summary>
    ''' Esta función calcula la proyección vertical del complejo
    ''' </summary>
    ''' <param name="Modulo"> </param>
    ''' <param name="Angulo"></param>
    ''' <returns>La proyección Imaginaria</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexImaginary(ByRef Modulo As Single, ByRef Angulo As Single) As Single
        Return CSng(Modulo * Math.Sin(Angulo))
    End Function

#End Region

#Region " Módulo de un Complejo "

    ''' <summary>
    ''' Función que calcula el módulo de un complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo descrito en Binomical</param>
    ''' <returns>El módulo del complejo</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexModule(ByRef Z1 As ComplexBinomical) As Single
        If Z1.Real = 0 Then Return Math.Abs(Z1.Imaginario)
        If Z1.Imaginario = 0 Then Return Math.Abs(Z1.Real)
        ' Factoring out one component avoids squaring a large value. For (3, 4) this branch is
        ' skipped and the result is 4·sqrt(1 + 0.75²) = 5.
        If Z1.Real > Z1.Imaginario Then
            'Se busca evitar desbordamientos: "Wise programming is doing
            'roundoff error analisis"
            Return CSng(Math.Abs(Z1.Real) * Math.Sqrt(1 + Math.Pow(Z1.Imaginario / Z1.Real, 2)))
        End If
        Return CSng(Math.Abs(Z1.Imaginario) * Math.Sqrt(1 + Math.Pow(Z1.Real / Z1.Imaginario, 2)))
    End Function

    ''' <summary>
    ''' Función que calcula el módulo de un complejo
    ''' </summary>
    ''' <param name="real"></param>
    ''' <param name="imaginario">Un número complejo descrito en Binomical</param>
    ''' <returns>El módulo del complejo</returns>
    ''' <remarks>
    ''' - Revisado el 03/03/2007
    ''' </remarks>
    Public Function ComplexModule(ByRef real As Single, ByRef imaginario As Single) As Single
        If real = 0 Then Return Math.Abs(imaginario)
        If imaginario = 0 Then Return Math.Abs(real)
        ' Same scaled form as the ComplexBinomical overload. For (3, 4) the result is 5.
        If real > imaginario Then
            'Se busca evitar desbordamientos: "Wise programming is doing
            'roundoff error analisis"

            Return CSng(Math.Abs(real) * Math.Sqrt(1 + Math.Pow(imaginario / real, 2)))
        End If
        Return CSng(Math.Abs(imaginario) * Math.Sqrt(1 + Math.Pow(real / imaginario, 2)))
    End Function

    ''' <summary>
    ''' Calcula la distancia entre dos complejos
    ''' </summary>
    ''' <param name="Z1">Primer número complejo</param>
    ''' <param name="Z2">Segundo número complejo</param>
    ''' <returns>La distancia entre los dos complejos</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexModule(ByRef Z1 As ComplexBinomical, ByRef Z2 As ComplexBinomical) As Single
        Return ComplexModule(ComplexSub(Z1, Z2))
    End Function


#End Region

#Region " Conversión de Paradigma "

    ''' <summary>
    ''' Conversión de un número complejo descrito en paradigma Binomial
    ''' a un número complejo en paradigma polar
    ''' </summary>
    ''' <param name="Z1">Un número complejo descrito en Binomial</param>
    ''' <returns>El valor complejo descrito en Polares</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexBin2Pol(ByRef Z1 As ComplexBinomical) As ComplexPolar
        ComplexBin2Pol.Modulo = ComplexModule(Z1)
        ' The angle comes from CalcAngle with True, so every polar value built here has an angle
        ' in [0, 2π). (0, −1) gives 3π/2.
        ComplexBin2Pol.Angulo = CalcAngle(Z1.Real, Z1.Imaginario, True)
    End Function

    Public Function ComplexBin2Pol(ByRef real As Single, ByRef imaginario As Single) As ComplexPolar
        ComplexBin2Pol.Modulo = ComplexModule(real, imaginario)
        ComplexBin2Pol.Angulo = CalcAngle(real, imaginario, True)
    End Function

    ''' <summary>
    ''' Conversión de un número complejo descrito en paradigma Polar
    ''' a un número complejo en paradigma binomial
    ''' </summary>
    ''' <param name="Z1">Un número complejo descrito en Polares</param>
    ''' <returns>El valor complejo descrito en paradigma binomial</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexPol2Bin(ByRef Z1 As ComplexPolar) As ComplexBinomical
        ComplexPol2Bin.Real = Z1.Modulo * Math.Cos(Z1.Angulo)
        ComplexPol2Bin.Imaginario = Z1.Modulo * Math.Sin(Z1.Angulo)
    End Function

#End Region

#End Region

#Region " Operaciones Matemáticas entre Complejos "

#Region " Adición y Sustracciones de complejos "

    ''' <summary>
    ''' Adición de dos complejos binomicos
    ''' </summary>
    ''' <param name="Z1">Primer sumando</param>
    ''' <param name="Z2">Segundo sumando</param>
    ''' <returns>El complejo binomical</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexAdd(ByRef Z1 As ComplexBinomical, ByRef Z2 As ComplexBinomical) As ComplexBinomical

        ComplexAdd.Real = Z1.Real + Z2.Real
        ComplexAdd.Imaginario = Z1.Imaginario + Z2.Imaginario
    End Function

    ''' <summary>
    ''' Adición de dos complejos polares
    ''' </summary>
    ''' <param name="Z1">Primer sumando</param>
    ''' <param name="Z2">Segundo sumando</param>
    ''' <returns>El complejo en polares</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexAdd(ByRef Z1 As ComplexPolar, ByRef Z2 As ComplexPolar) As ComplexPolar
        ' Polar addition goes through rectangular form, so the sum's angle is again in [0, 2π)
        ' whatever range the inputs used.
        Dim zt, zp As ComplexBinomical
        zt = ComplexPol2Bin(Z1)
        zp = ComplexPol2Bin(Z2)
        zp.Real = zt.Real + zp.Real
        zp.Imaginario = zt.Imaginario + zp.Imaginario
        Return ComplexBin2Pol(zp)
    End Function

    ''' <summary>
    ''' Adición de dos complejos flotantes binomicos
    ''' </summary>
    ''' <param name="Z1">Primer sumando</param>
    ''' <param name="Z2">Segundo sumando</param>
    ''' <returns>El complejo binomical</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexAdd(ByRef Z1 As Complex, ByRef Z2 As Complex) As ComplexBinomical
        ComplexAdd.Real = Z1.real + Z2.real
        ComplexAdd.Imaginario = Z1.imaginario + Z2.imaginario
    End Function

    ''' <summary>
    ''' Sustracción de dos números complejos binomicos
    ''' </summary>
    ''' <param name="Z1">Parte positiva de la resta</param>
    ''' <param name="Z2">Parte negativa de la resta</param>
    ''' <returns>El binomical con la sustracción</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexSub(ByRef Z1 As ComplexBinomical, ByRef Z2 As ComplexBinomical) As ComplexBinomical
        ComplexSub.Real = Z1.Real - Z2.Real
        ComplexSub.Imaginario = Z1.Imaginario - Z2.Imaginario
    End Function

    ''' <summary>
    ''' Sustracción de dos números complejos binomicos flotantes
    ''' </summary>
    ''' <param name="Z1">Parte positiva de la resta</param>
    ''' <param name="Z2">Parte negativa de la resta</param>
    ''' <returns>El binomical con la sustracción</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexSub(ByRef Z1 As Complex, ByRef Z2 As Complex) As ComplexBinomical
        ComplexSub.Real = Z1.real - Z2.real
        ComplexSub.Imaginario = Z1.imaginario - Z2.imaginario
    End Function

#End Region

#Region " Multiplicación y División de Complejos "

    ''' <summary>
    ''' Multiplicación de dos complejos en paradigma binomico
    ''' </summary>
    ''' <param name="Z1">Factor uno</param>
    ''' <param name="Z2">Factor dos</param>
    ''' <returns>El complejo binomico producto</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexProduct(ByRef Z1 As ComplexBinomical, ByRef Z2 As ComplexBinomical) As ComplexBinomical
        ComplexProduct.Real = Z1.Real * Z2.Real - Z1.Imaginario * Z2.Imaginario
        ComplexProduct.Imaginario = Z1.Imaginario * Z2.Real + Z1.Real * Z2.Imaginario
    End Function

    ''' <summary>
    ''' Multiplicacion de dos complejos en formato polar
    ''' </summary>
    ''' <param name="Z1">Factor uno</param>
    ''' <param name="Z2">Factor dos</param>
    ''' <returns>El producto en paradigma polar</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexProduct(ByRef Z1 As ComplexPolar, ByRef Z2 As ComplexPolar) As ComplexPolar
        ' Angles are added without reduction, so π + π gives 2π.
        ComplexProduct.Modulo = Z1.Modulo * Z2.Modulo
        ComplexProduct.Angulo = Z1.Angulo + Z2.Angulo
    End Function

    ''' <summary>
    ''' División de dos complejos en paradigma polar
    ''' </summary>
    ''' <param name="Z1">Dividendo</param>
    ''' <param name="Z2">Divisor</param>
    ''' <returns>El complejo dividido</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexDivision(ByRef Z1 As ComplexPolar, ByRef Z2 As ComplexPolar) As ComplexPolar
        ' A zero divisor modulus returns 1.0E+30 as both modulus and angle.
        If Z2.Modulo <> 0 Then
            ComplexDivision.Modulo = Z1.Modulo / Z2.Modulo
            ComplexDivision.Angulo = Z1.Angulo - Z2.Angulo
        Else
            ComplexDivision.Modulo = 1.0E+30
            ComplexDivision.Angulo = 1.0E+30
        End If
    End Function

    ''' <summary>
    ''' División de dos complejos en paradigma binomico
    ''' </summary>
    ''' <param name="Z1">Dividendo</param>
    ''' <param name="Z2">Divisor</param>
    ''' <returns>El número complejo dividido</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexDivision(ByRef Z1 As ComplexBinomical, ByRef Z2 As ComplexBinomical) As ComplexBinomical
        ' Division that avoids forming |Z2|². ec3 is the ratio of the divisor's parts and ec4
        ' equals |Z2|² divided by the larger part. For (1 + 2i)/(3 + i): ec3 = 1/3, ec4 = 10/3,
        ' result 0.5 + 0.5i.
        Dim ec3, ec4 As Single
        If Z2.Real > Z2.Imaginario Then
            If Z2.Real <> 0 Then
                ec3 = Z2.Imaginario / Z2.Real
            Else
                ' When the divisor is zero, ec4 becomes 0 and both parts return 1.0E+30. This
                ' overload sets no PointDescription, unlike ComplexInverse.
                ec3 = 1.0E+30
            End If
            ec4 = Z2.Real + Z2.Imaginario * ec3
            If ec4 = 0 Then
                ComplexDivision.Real = 1.0E+30
                ComplexDivision.Imaginario = 1.0E+30
            Else
                ComplexDivision.Real = (Z1.Real + Z1.Imaginario * ec3) / ec4
                ComplexDivision.Imaginario = (Z1.Imaginario - Z1.Real * ec3) / ec4
            End If
        Else
            ' Mirror branch with the roles of the real and imaginary parts swapped. The ratio is
            ' again the smaller part over the larger one when the parts are positive.
            If Z2.Imaginario <> 0 Then
                ec3 = Z2.Real / Z2.Imaginario
            Else
                ec3 = 1.0E+30
            End If
            ec4 = Z2.Real * ec3 + Z2.Imaginario
            If ec4 = 0 Then
                ComplexDivision.Real = 1.0E+30
                ComplexDivision.Imaginario = 1.0E+30
            Else
                ComplexDivision.Real = (Z1.Real * ec3 + Z1.Imaginario) / ec4
                ComplexDivision.Imaginario = (Z1.Imaginario * ec3 - Z1.Real) / ec4
            End If
        End If
    End Function

#End Region

#End Region

#Region " Raíz Cuadrada "

    ''' <summary>
    ''' Devuelve la raíz cuadrada de un complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo en paradigma polar</param>
    ''' <returns>Z1 ^ (1/2)</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexSqr(ByRef Z1 As ComplexPolar) As ComplexPolar
        ' Halving an angle in [0, 2π) gives a root with its angle in [0, π).
        ComplexSqr.Modulo = Math.Sqrt(Z1.Modulo)
        ComplexSqr.Angulo = Z1.Angulo / 2
    End Function

    ''' <summary>
    ''' Devuelve la raíz cuadrada de un complejo
    ''' </summary>
    ''' <param name="Z1">Un número complejo en paradigma complejo</param>
    ''' <returns>Z1 ^ (1/2)</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function ComplexSqr(ByRef Z1 As ComplexBinomical) As ComplexBinomical
        ' Square root through w = sqrt((|a| + |z|)/2), taken with ratios so that a and b are never
        ' squared directly. For 3 + 4i, Z3 = 0.75 and cp = 2, giving 2 + i.
        Dim cp As Single
        Dim Z3 As Single ' Evita redondeos y errores de calculo
        If Z1.Real = 0 And Z1.Imaginario = 0 Then
            cp = 0
        ElseIf Math.Abs(Z1.Real) >= Math.Abs(Z1.Imaginario) Then
            Z3 = Z1.Imaginario / Z1.Real
            cp = Math.Sqrt(Math.Abs(Z1.Real)) * _
                 Math.Sqrt((1 + Math.Sqrt(1 + Math.Pow(Z3, 2))) / 2)
        Else
            Z3 = Z1.Real / Z1.Imaginario
            cp = Math.Sqrt(Math.Abs(Z1.Imaginario)) * _
                  Math.Sqrt((Math.Abs(Z3) + Math.Sqrt(1 + Math.Pow(Z3, 2))) / 2)
        End If
        If cp = 0 Then
            ComplexSqr.Real = 0
            ComplexSqr.Imaginario = 0
        ElseIf Z1.Real >= 0 Then
            ComplexSqr.Real = cp
            ComplexSqr.Imaginario = Z1.Imaginario / (2 * cp)
        ElseIf Z1.Real < 0 And Z1.Imaginario >= 0 Then
            ComplexSqr.Real = Math.Abs(Z1.Imaginario) / (2 * cp)
            ComplexSqr.Imaginario = cp
        Else
            ComplexSqr.Real = Math.Abs(Z1.Imaginario) / (2 * cp)
            ComplexSqr.Imaginario = -cp
        End If
    End Function

#End Region

#Region " Funciones Modulares "

    ''' <summary>
    ''' Devuelve el Modulo de un Complejo Binomial
    ''' </summary>
    ''' <param name="SValue">Complejo para obtener el Modulo</param>
    ''' <returns>El modulo del Complejo</returns>
    ''' <remarks>
    ''' - Revisado el 14/03/2007
    ''' </remarks>
    Public Function Modulo(ByRef SValue As ComplexBinomical) As Single
        Modulo = CSng(Math.Sqrt(Math.Pow(SValue.Real, 2) + Math.Pow(SValue.Imaginario, 2)))
    End Function

    ''' <summary>
    ''' Funcion de Modulo de la Parte Real e Imaginaria de un Complejo Binomial
    ''' </summary>
    ''' <param name="Real">Parte Real</param>
    ''' <param name="Imag">Parte imaginaria del Complejo</param>
    ''' <returns>El Modulo de un Complejo</returns>
    ''' <remarks>
    ''' - Revisado el 03/03/2007
    ''' </remarks>
    Public Function Modulo(ByRef Real As Single, ByRef Imag As Single) As Single
        Modulo = CSng(Math.Sqrt(Math.Pow(Real, 2) + Math.Pow(Imag, 2)))
    End Function

#End Region

#Region " Funciones de Angulos "

    ''' <summary>
    ''' Calcula el Angulo de un Vector con coordenadas
    ''' en función de las componentes de seno y coseno
    ''' </summary>
    ''' <param name="Real">Componente real</param>
    ''' <param name="Imag">Componente imaginaria</param>
    ''' <param name="Bln360">Si se quiere el angulo entre 0 - 360 o entre -180 - + 180</param>
    ''' <returns>El Angulo del vector en radianes</returns>
    ''' <remarks>
    ''' - Revisado el 03/03/2007
    ''' </remarks>
    Public Function CalcAngle(ByRef Real As Single, _
                           ByRef Imag As Single, _
                           ByVal Bln360 As Boolean) As Single

        ' Reglas para calcular Angulos
        ' Si No hay parte real
        '       estamos o en 90 o en 270
        '           si no hay imaginario puede ser cualquiera
        ' Si hay parte real
        '       Atan del valor absoluto de imaginario / real
        '       desplazado al cuadrante que corresponda

        Dim Auxn As Single

        ' Verifico componente real
        If Real <> 0 Then
            ' Auxn is the reference angle in [0, π/2], and the branches below place it in its
            ' quadrant. For (−1, −1) Auxn = π/4, giving 5π/4 with Bln360 and −3π/4 without.
            Auxn = CSng(Math.Atan(Math.Abs(Imag / Real)))
        ElseIf Imag <> 0 Then
            Auxn = CSng(PiSobre2)
        Else
            ' The origin has no angle. This returns 0 and sets EUndeterminate and
            ' pAngleRZeroIZero.
            CalcAngle = 0
            MathError = TypeOfMathError.EUndeterminate
            PointResult = PointDescriptor.pAngleRZeroIZero
            Exit Function
        End If

        ' With Bln360 the range is [0, 2π). Otherwise it is (−π, π], where (−1, 0) gives π.
        If Bln360 Then
            'Ahora decidimos el cuadrante
            If Real >= 0 And Imag >= 0 Then
                CalcAngle = Auxn
            ElseIf Real < 0 And Imag >= 0 Then
                CalcAngle = Math.PI - Auxn
            ElseIf Real >= 0 And Imag < 0 Then
                CalcAngle = Pi2 - Auxn
            ElseIf Real < 0 And Imag < 0 Then
                CalcAngle = Auxn + Math.PI
            End If
        Else
            'Ahora decidimos el cuadrante
            If Real >= 0 And Imag >= 0 Then
                CalcAngle = Auxn
            ElseIf Real < 0 And Imag >= 0 Then
                CalcAngle = Math.PI - Auxn
            ElseIf Real >= 0 And Imag < 0 Then
                CalcAngle = -Auxn
            ElseIf Real < 0 And Imag < 0 Then
                CalcAngle = Auxn - Math.PI
            End If
        End If
    End Function

    ''' <summary>
    ''' Calcula el Angulo de un Vector con coordenadas
    ''' en función de las componentes de seno y coseno
    ''' </summary>
    ''' <param name="SValue">Valor Complejo del que se obtendra el Angulo</param>
    ''' <returns>El Angulo del vector en radianes</returns>
    ''' <remarks>
    ''' - Revisado el 03/03/2007
    ''' </remarks>
    Public Function CalcAngle(ByRef SValue As ComplexBinomical, ByVal Bln360 As Boolean) As Single
        ' Unlike the overload that takes two values, this sets no error flags. At the origin, Auxn
        ' = π/2 and the first branch returns π/2.
        Dim Auxn As Single

        If SValue.Real <> 0 Then
            Auxn = CSng(Math.Atan(Math.Abs(SValue.Imaginario / SValue.Real)))
        Else
            Auxn = CSng(PiSobre2)
        End If

        If Bln360 Then
            'Ahora decidimos el cuadrante
            If SValue.Real >= 0 And SValue.Imaginario >= 0 Then
                CalcAngle = Auxn
            ElseIf SValue.Real < 0 And SValue.Imaginario >= 0 Then
                CalcAngle = Math.PI - Auxn
            ElseIf SValue.Real >= 0 And SValue.Imaginario < 0 Then
                CalcAngle = Pi2 - Auxn
            ElseIf SValue.Real < 0 And SValue.Imaginario < 0 Then
                CalcAngle = Auxn + Math.PI
            End If
        Else
            'Ahora decidimos el cuadrante
            If SValue.Real >= 0 And SValue.Imaginario >= 0 Then
                CalcAngle = Auxn
            ElseIf SValue.Real < 0 And SValue.Imaginario >= 0 Then
                CalcAngle = Math.PI - Auxn
            ElseIf SValue.Real >= 0 And SValue.Imaginario < 0 Then
                CalcAngle = -Auxn
            ElseIf SValue.Real < 0 And SValue.Imaginario < 0 Then
                CalcAngle = Auxn - Math.PI
            End If
        End If
    End Function

    ''' <summary>
    ''' Convierte un Angulo en Sexagesimales a Radianes
    ''' </summary>
    ''' <param name="DegreeAngle">Valor Sexagesimal del Angulo a 
    ''' convertir</param>
    ''' <returns>El Angulo convertido a Radianes</returns>
    ''' <remarks>
    ''' - Revisado el 03/03/2007
    ''' </remarks>
    Public Function Degree2Rad(ByRef DegreeAngle As Single, ByVal BlnBetween360 As Boolean) As Single
        Dim Auxn As Single
        ' Fix truncates toward zero, so the reduction keeps the sign. 450° becomes 90° (π/2 rad)
        ' and −450° becomes −90°.
        Auxn = ShrinkAngleDegree(DegreeAngle, True)
        Return CSng(Auxn * Math.PI / 180)
    End Function

    ''' <summary>
    ''' Convierte un Angulo de Radianes a Grados Sexagesimales
    ''' </summary>
    ''' <param name="RadAngle">Valor en Radianes del Angulo a 
    ''' convertir</param>
    ''' <returns>El Angulo en grados Sexagesimales</returns>
    ''' <remarks>
    ''' - Revisado el 03/03/2007
    ''' </remarks>
    Public Function Rad2Degree(ByRef RadAngle As Single, ByVal BlnBetween360 As Boolean) As Single
        Dim Auxn As Single
        Auxn = ShrinkAngle(RadAngle, True)
        Return CSng(Auxn * 180 / Math.PI)
    End Function

    ''' <summary>
    ''' Devuelve el ángulo correspondiente dentro de una rotación 
    ''' de 360 grados
    ''' </summary>
    ''' <param name="DegreeAngle">Valor del Angulo en grados</param>
    ''' <param name="BlnBetween360">Valor lógico que indica si el rango es
    ''' abierto o cerrado</param>
    ''' <returns>El Angulo en grados Sexagesimales simplificado</returns>
    ''' <remarks>
    ''' - Revisado el 03/03/2007
    ''' </remarks>
    Public Function ShrinkAngleDegree(ByRef DegreeAngle As Single, ByVal BlnBetween360 As Boolean) As Single
        ' Only magnitudes above 360 are reduced, so 360 stays 360 and 720 becomes 0.
        If Math.Abs(DegreeAngle) > 360 Then
            Dim intTurns As Integer
            'Reducir el total de las revoluciones
            intTurns = CInt(Fix(DegreeAngle / 360))
            ShrinkAngleDegree = DegreeAngle - intTurns * 360
        Else : ShrinkAngleDegree = DegreeAngle
        End If
        If Not BlnBetween360 Then
            If ShrinkAngleDegree > 180 Then
                ShrinkAngleDegree = ShrinkAngleDegree - 360
            ElseIf ShrinkAngleDegree < -180 Then
                ShrinkAngleDegree = ShrinkAngleDegree + 360
            End If
        End If
    End Function

    ''' <summary>
    ''' Devuelve el ángulo correspondiente dentro de una rotación
    ''' de 180 grados
    ''' </summary>
    ''' <param name="Angle">Valor del Angulo en radianes</param>
    ''' <param name="BlnBetween360">Valor lógico que indica si el rango es
    ''' abierto o cerrado</param>
    ''' <returns>El Angulo en radianes simplificado</returns>
    ''' <remarks>
    ''' - Revisado el 03/03/2007
    ''' </remarks>
    Public Function ShrinkAngle(ByRef Angle As Single, ByVal BlnBetween360 As Boolean) As Single
        ' Only magnitudes above 2π are reduced, with the sign kept. 7 rad becomes about 0.717.
        If Math.Abs(Angle) > Pi2 Then
            Dim intTurns As Integer
            'reducir el total de las revoluciones
            intTurns = CInt(Fix(Angle / Pi2))
            ShrinkAngle = CSng(Angle - intTurns * Pi2)
        Else : ShrinkAngle = Angle
        End If
        If Not BlnBetween360 Then
            If ShrinkAngle > Math.PI Then
                ShrinkAngle = CSng(ShrinkAngle - Pi2)
            ElseIf ShrinkAngle < -Math.PI Then
                ShrinkAngle = CSng(ShrinkAngle + Pi2)
            End If
        End If
    End Function

#End Region

#Region " Funciones Logaritmicas "

    ''' <summary>
    ''' Devuelve el Log10 de un valor
    ''' </summary>
    ''' <param name="Valor">Valor del que se necesita el log10</param>
    ''' <returns>El valor de log(Valor) en base 10</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function Log10(ByRef Valor As Single) As Single
        If Valor > 0 Then
            ' Zero or a negative value returns −intOverflow and sets ECantBeNegative.
            Log10 = CSng(Math.Log(Valor) / 2.302585092994046)
        Else
            Log10 = -intOverflow
            MathError = TypeOfMathError.ECantBeNegative
        End If
    End Function

    ''' <summary>
    ''' Devuelve el Log en Base 2
    ''' </summary>
    ''' <param name="Value">El valor del que se necesita su Log(2)</param>
    ''' <returns>El valor de Log(Value) en base 2</returns>
    ''' <remarks>
    ''' - Revisado el 07/03/2007
    ''' </remarks>
    Public Function Log2(ByVal Value As Single) As Single
        If Value > 0 Then
            ' 1.4426950408889634 is the value of cteInvLn2 (1/ln 2). For 8, ln 8·1.4427 gives 3.
            Log2 = CSng(Math.Log(Value) * 1.4426950408889634)
        Else
            Log2 = -intOverflow
            MathError = TypeOfMathError.ECantBeNegative
        End If
    End Function

    ''' <summary>
    ''' Devuelve el Log en Decibelios
    ''' </summary>
    ''' <param name="Value">El valor para el que se necesita en decibelios</param>
    ''' <returns>El valor de Log(Valor) en dB</returns>
    ''' <remarks>
    ''' - Revisado el 08/03/2007
    ''' </remarks>
    Public Function DeciBell(ByRef Value As Single) As Single
        If Value > 0 Then
            ' This is 20·log10(Value), cut to two decimals by Int, which rounds toward minus
            ' infinity. 2 gives 6.02 and 0.5 gives −6.03.
            DeciBell = CSng(Int(2000 * Math.Log10(Value)) / 100)
        Else
            DeciBell = -intOverflow
            MathError = TypeOfMathError.ECantBeNegative
        End If
    End Function

#End Region

#Region " Presición de Cifras y Decimales "

    ''' <summary>
    ''' Devuelve el número truncado a una o más cifras
    ''' </summary>
    ''' <param name="Valor">Valor a redondear</param>
    ''' <param name="NroDec">Número de cifras a truncar</param>
    ''' <returns>Devuelve el valor redondeado a truncar</returns>
    ''' <remarks>
    ''' - Revisado el 08/03/2007
    ''' </remarks>
    Public Function RoundNumber(ByRef Valor As Single, ByRef NroDec As Integer) As Single
        'http://www.mcu.es/docs/calculo.htm
        Dim AbsValue As Double, DigitsScale, OrderScale As Single

        If Valor = 0 Then
            RoundNumber = 0
        Else
            ' Calcula el Módulo del número y la potencia a la que llevarlo

            ' A Single holds seven digits: 4.7 is 4.6999998 as a Single and keeps its decimal.
            AbsValue = CDbl(CStr(Math.Abs(Valor)))
            ' DigitsScale = 10^NroDec scales the kept digits. For 3666.8 with NroDec 2, OrderScale
            ' becomes 1000, Int(366.68) = 366, and the result is 3660.
            DigitsScale = CSng(Math.Pow(10, NroDec))

            ' A partir de aquí, le calcula los decimales a truncar o el redondeo necesario
            OrderScale = Log10(CSng(AbsValue))
            If OrderScale < 0 Then
                OrderScale = -Fix(OrderScale)
                OrderScale = CSng(Math.Pow(10, OrderScale))
                RoundNumber = CSng(Int(AbsValue * OrderScale * DigitsScale) / OrderScale / DigitsScale)
            Else
                OrderScale = Int(OrderScale)
                OrderScale = CSng(Math.Pow(10, OrderScale))
                RoundNumber = CSng(Int(AbsValue * DigitsScale / OrderScale) * OrderScale / DigitsScale)
            End If

            ' Digits are cut on the absolute value and the sign is put back after, so negative
            ' values are cut toward zero.
            If Valor < 0 Then RoundNumber = -RoundNumber
        End If
    End Function

    ''' <summary>
    ''' Devuelve los decimales que se necesiten truncar
    ''' a los que le falten (1/x ?)
    ''' </summary>
    ''' <param name="Valor">Valor del que se quieren obtener los decimales</param>
    ''' <param name="NroDec">Número de cifras a obtener</param>
    ''' <returns>Devuelve los decimales truncados indicados</returns>
    ''' <remarks>
    ''' - Revisado el 08/03/2007
    ''' </remarks>
    Public Function Decimales(ByRef Valor As Single, ByVal NroDec As Integer) As Single
        Dim DigitsScale As Single
        DigitsScale = CSng(Math.Pow(10, NroDec))
        Decimales = Int(Valor * DigitsScale) / DigitsScale
    End Function

#End Region

#Region " Funciones de Orden "

    ''' <summary>
    ''' Devuelve el Orden de un valor expresado en 10(^a)
    ''' </summary>
    ''' <param name="Valor">Valor para el que se desea obtener el orden</param>
    ''' <returns>Devuelve el Valor de el Orden (a)</returns>
    ''' <remarks>
    ''' - Revisado el 08/03/2007
    ''' </remarks>
    Public Function Order(ByRef Valor As Single) As Single
        If Valor <> 0 Then
            Dim LogValue As Single
            LogValue = Math.Abs(Valor)
            LogValue = CSng(Math.Log10(LogValue))
            ' Int rounds down, so 250 gives 2 and 0.03 gives −2.
            Return Int(LogValue)
        End If
        ' A value of 0 has no order, and 1 is returned.
        Order = 1
    End Function

    ''' <summary>
    ''' Devuelve el Incremento Entre el último escalón truncado que
    ''' se escogio en la función equivalente a Log (truncar a 1 cifra)
    ''' por ejemplo se pide el primer valor despues del 25
    ''' </summary>
    ''' <param name="Valor">Valor anterior y actual</param>
    ''' <param name="blnInc">Si se quiere incrementar o Decrementar
    ''' el escalón.</param>
    ''' <returns>El escalon siguiente</returns>
    Public Function IncrementEsc(ByRef Valor As Single, ByRef blnInc As Boolean) As Single
        Dim StepValue As Single
        ' This goes one step on the series and rounds the result up again. 25 goes up to 100 and
        ' down to 10.
        StepValue = RoundLog(Valor, blnInc)
        If blnInc Then
            StepValue = 2 * StepValue
        Else : StepValue = CSng(0.5 * StepValue)
        End If
        Return RoundLog(StepValue, True)
    End Function

    ''' <summary>
    ''' Devuelve un valor truncado a un número de cifras significativas
    ''' 3666.8?? => 3660 or 3670 if number digits 2
    ''' </summary>
    ''' <param name="Value">Valor que se desea truncar</param>
    ''' <param name="NumberDigits">Número de cifras significativas</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' - Revisado el 08/03/2007
    ''' </remarks>
    Public Function RoundMoreClose(ByRef Value As Single, ByVal NumberDigits As Integer) As Single
        Dim AbsValue, ValueOrder As Single
        AbsValue = Math.Abs(Value)
        ValueOrder = Order(AbsValue)
        AbsValue = CSng(Int(AbsValue / Math.Pow(10, ValueOrder - NumberDigits)))
        RoundMoreClose = CSng(AbsValue * Math.Pow(10, ValueOrder - NumberDigits))
        If Value < 0 Then RoundMoreClose = -RoundMoreClose
    End Function

    ''' <summary>
    ''' Devuelve el número truncado que se utilizaria para marcar
    ''' cifras en una escala logarítmica
    ''' Si los numeros a truncar son 0.5, 1, 2, 5 y 10
    ''' ( order growing coeficients )
    ''' </summary>
    ''' <param name="Value">El valor para el que se desea obtener el truncamiento logarítmico</param>
    ''' <param name="blnRoundUp">Si es verdadero el valor superior truncado logaritmicamente</param>
    ''' <returns> </returns>
    ''' <remarks>
    ''' - Revisado el 08/03/2007
    ''' </remarks>
    Public Function RoundLog(ByRef Value As Single, ByVal blnRoundUp As Boolean) As Single
        Dim Mantissa, ValueOrder As Single
        Mantissa = Value : ValueOrder = Order(Mantissa) ' Only want order of magnitude
        ' Mantissa is in [1, 10), and the branches below pick the next step in the 0.5, 1, 2, 5, 10
        ' series. 347 gives 500 rounding up and 200 rounding down. 0 has order 1, giving
        ' 5 up and 2 down.
        Mantissa = CSng(Mantissa / Math.Pow(10, ValueOrder))

        If blnRoundUp Then
            If Mantissa <= 0.5 Then
                Return CSng(0.5 * Math.Pow(10, ValueOrder))
            ElseIf Mantissa <= 1 Then
                Return CSng(1 * Math.Pow(10, ValueOrder))
            ElseIf Mantissa <= 2 Then
                Return CSng(2 * Math.Pow(10, ValueOrder))
            ElseIf Mantissa <= 5 Then
                Return CSng(5 * Math.Pow(10, ValueOrder))
            ElseIf Mantissa <= 10 Then
                Return CSng(10 * Math.Pow(10, ValueOrder))
            Else
                System.Diagnostics.Debugger.Break()
                Return 1000 'error
            End If
        Else
            If Mantissa < 0.5 Then
                Return CSng(0.2 * Math.Pow(10, ValueOrder))
            ElseIf Mantissa < 1 Then
                Return CSng(0.5 * Math.Pow(10, ValueOrder))
            ElseIf Mantissa < 2 Then
                Return CSng(1 * Math.Pow(10, ValueOrder))
            ElseIf Mantissa < 5 Then
                Return CSng(2 * Math.Pow(10, ValueOrder))
            ElseIf Mantissa < 10 Then
                Return CSng(5 * Math.Pow(10, ValueOrder))
            Else
                System.Diagnostics.Debugger.Break()
                Return 1000 'error
            End If
        End If
    End Function

#End Region

#Region " Funciones Exclusivas Para Mapear los bits en la Transformada de Fourier "

    ''' <summary>
    ''' Calcula el número de bits necesarios para representar
    ''' el numero total de muestras (transformada rápida de fourier)
    ''' </summary>
    ''' <param name="PowerOfTwo">Número de muestras en la que se
    ''' quiere saber el numero de bits que hacen falta para 
    ''' representarla.</param>
    ''' <returns>El número de bits necesarios para representar el
    ''' número de muestras (15 para 32768)</returns>
    ''' <remarks>
    ''' - Revisado el 08/03/2007
    ''' </remarks>
    Public Function NumberOfBitsNeeded(ByVal PowerOfTwo As Long) As Byte
        ' This function will assume PowerOfTwo will have only one Bit activated
        Dim BitIndex As Byte
        For BitIndex = 0 To 16
            ' Returns the lowest set bit among bits 0 through 16, so the result is only right for
            ' powers of two up to 65536. 32768 gives 15, 12 gives 2, and a value with none of
            ' those bits set gives 0.
            If (PowerOfTwo And CLng(Math.Pow(2, BitIndex))) <> 0 Then
                NumberOfBitsNeeded = BitIndex
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Busca si un entero positivo es potencia de dos; Útil para
    ''' saber si la transformada de Fourier podrá funcionar.
    ''' </summary>
    ''' <param name="X"></param>
    ''' <returns>Verdadero si el número en cuestión es potencia de dos
    ''' (32768 = 2 ^ 15)</returns>
    ''' <remarks>
    ''' - Revisado el 08/03/2007
    ''' </remarks>
    Public Function IsPowerOfTwo(ByVal X As Long) As Boolean
        ' 1 = 2^0 is rejected, so the smallest size accepted is 2.
        If X < 2 Then
            Return False
        End If

        '32 = 100000
        '31 = 011111  => X And (X - 1) es cero solo si hay un único bit activo
        If (X And (X - 1)) = 0 Then
            IsPowerOfTwo = True
        End If
    End Function

    ''' <summary>
    ''' Busca la potencia de dos superior a un número dado (no necesariamente entero)
    ''' </summary>
    ''' <param name="Value">Número decimal mayor a 1</param>
    ''' <returns>Devuelve el valor de la potencia superior buscada</returns>
    ''' <remarks>
    ''' - Revisado el 08/03/2007
    ''' </remarks>
    Public Function GetNextPowerOfTwo(ByVal Value As Single) As Long
        Try
            If Value > 0 Then
                Dim lngAux As Long
                ' floor(log2) + 1 gives the power strictly above: 5 gives 8 and 8 gives 16.
                lngAux = CLng(Math.Floor(Log2(Value)))
                ' 2^63 does not fit in a Long, so exponents from 63 up return Long.MinValue and
                ' set EOverFlow.
                If lngAux < 63 Then
                    Return CLng(Math.Pow(2, (lngAux + 1)))
                End If
                GetNextPowerOfTwo = Long.MinValue
                MathError = TypeOfMathError.EOverFlow
            Else
                ' For Value ≤ 0 the result stays 0 and ECantBeNegative is set. Any exception
                ' returns −1.
                MathError = TypeOfMathError.ECantBeNegative
            End If
        Catch ex As Exception
            'El mensaje de excepcion se pierde, ¿hay que usarlo en algo?
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Busca la potencia de dos anterior a un número dado (no necesariamente entero)
    ''' </summary>
    ''' <param name="Value">Número decimal mayor a 1</param>
    ''' <returns>Devuelve el valor de la potencia anterior buscada</returns>
    ''' <remarks>
    ''' - Revisado el 08/03/2007
    ''' </remarks>
    Public Function GetPreviousPowerOfTwo(ByVal Value As Single) As Long

        Try
            If Value > 0 Then
                If Value > 1 Then
                    Dim lngAux As Long
                    ' ceil(log2) − 1 gives the power strictly below: 5 gives 4, 8 gives 4 and 3
                    ' gives 2. The smallest result is 2.
                    lngAux = CLng(Math.Ceiling(Log2(Value)))
                    If lngAux > 1 Then
                        If lngAux < 64 Then
                            Return CLng(Math.Pow(2, (lngAux - 1)))
                        End If

                        GetPreviousPowerOfTwo = Long.MinValue
                        MathError = TypeOfMathError.EOverFlow
                    Else
                        Return 2
                    End If
                Else
                    ' Values in (0, 1] return 2 and set ECantBeNegative. Values ≤ 0 return 0 and
                    ' set EThisIsLowerValue.
                    GetPreviousPowerOfTwo = 2
                    MathError = TypeOfMathError.ECantBeNegative
                End If
            Else
                MathError = TypeOfMathError.EThisIsLowerValue
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Inverso bit a bit un Entero Largo
    ''' </summary>
    ''' <param name="Index">Entero que se quiere transformar en su inverso</param>
    ''' <param name="NumBits">Valor que es requerido como log2(2^n)</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' - Revisado el 14/03/2007
    ''' </remarks>
    Public Function ReverseBits(ByVal Index As Long, ByVal NumBits As Byte) As Long
        Dim j As Byte
        Dim Result As Long

        For j = 0 To NumBits - 1
            ' Takes the low NumBits bits of Index in reverse order and drops the higher bits. 6
            ' with 3 bits (110) gives 3 (011).
            Result = (Result * 2) Or (Index And 1)
            Index = Index \ 2
        Next j

        Return Result
    End Function

    ''' <summary>
    ''' Calcula el valor Frecuencial que representa el índice 
    ''' Indices muy pequeños generam frecuencias bajas
    ''' Indices muy altos cercanos a la frecuencia de Nyquist generan
    ''' frecuencias altas
    ''' </summary>
    ''' <param name="NumberOfSamples">La frecuencia de muestreo elevada
    ''' a 2^ M. Es decir, 64 ( 2^6 ), 32768 ( 2^15 ), 1048576 ( 2^20 )</param>
    ''' <param name="Index">Indice frecuencial para encontrar el Valor Real</param>
    ''' <returns></returns>
    Public Function FrequencyOfIndex(ByVal NumberOfSamples As Long, ByVal Index As Long) As Double
        If Index >= NumberOfSamples Then
            FrequencyOfIndex = 0.0
            Exit Function
        End If

        ' Cycles per sample. Indices above half map to negative frequencies. For 8 samples, 3
        ' gives 0.375, 4 gives 0.5 and 6 gives −0.25. An index of NumberOfSamples or more gives 0.
        If Index <= NumberOfSamples / 2 Then
            FrequencyOfIndex = Index / NumberOfSamples
            Exit Function
        End If
        FrequencyOfIndex = -(NumberOfSamples - Index) / NumberOfSamples
    End Function

    ''' <summary>
    ''' This is a subroutine to perform a slow Fourier transform
    ''' Calcula las contribuciones de Seno y cosenos que
    ''' se producen a esta frecuencia.
    ''' </summary>
    ''' <param name="NumberOfSamples">Numero de Muestras tomadas</param>
    ''' <param name="FrequencyIndex">Valor del Indice de Frecuenia
    ''' en la transformada de Fourier usado para calcular los valores.</param>
    ''' <param name="RealIn">Valor del componente real de Entrada</param>
    ''' <param name="ImagIn">Valor del componente imaginario de Entrada</param>
    ''' <param name="RealOut">Variable donde se deposita la sumatoria de
    ''' Componentes reales que se conjuntan sumativamente</param>
    ''' <param name="ImagOut">Variable donde se deposita la sumatoria de
    ''' Componentes imaginarias que se conjuntan sumativamente, con los angulos</param>
    Public Sub CalcFrequency(ByVal NumberOfSamples As Long, ByVal FrequencyIndex As Long, _
                             ByVal RealIn() As Double, ByVal ImagIn() As Double, _
                             ByRef RealOut As Double, ByRef ImagOut As Double)
        ' Direct DFT term for a single frequency index, summed sample by sample. It uses a sine
        ' and cosine recurrence instead of calling Sin and Cos for every sample.
        Dim AMulti As Double
        Dim CosTwo, CosOne, CosZero As Double
        Dim ISample As Long
        Dim SinTwo, SinOne, SinZero As Double
        Dim AVal As Double

        ' Calcula el Angulo de movimiento para esta frecuencia
        ' para periodos horizontales de 0 a 2 Pi
        AVal = Pi2 * FrequencyIndex / NumberOfSamples

        ' Recurrence Relationship for Oscilation a 2 valores sucesivos
        SinTwo = Math.Sin(-2.0 * AVal)
        ' The seeds are the angles −2a and −a, so the first pass of the loop gives sin 0 = 0 and
        ' cos 0 = 1, and sample k gets angle k·a.
        SinOne = Math.Sin(-AVal)
        CosTwo = Math.Cos(-2.0 * AVal)
        CosOne = Math.Cos(-AVal)
        AMulti = 2.0 * CosOne

        ' Angle addition relationship for cosine and sine
        For ISample = 0 To NumberOfSamples - 1
            ' Recurrence sin(x + a) = 2·cos a·sin x − sin(x − a), and the same form for cosine.
            ' Each step moves the pair one angle step forward.
            SinZero = AMulti * SinOne - SinTwo
            SinTwo = SinOne
            SinOne = SinZero
            CosZero = AMulti * CosOne - CosTwo
            CosTwo = CosOne
            CosOne = CosZero

            ' Calculate Components
            RealOut += RealIn(ISample) * CosZero - _
                       ImagIn(ISample) * SinZero

            ImagOut += ImagIn(ISample) * CosZero + _
                       RealIn(ISample) * SinZero
        Next ISample

    End Sub

    ''' <summary>
    ''' Procesa la información obtenida del Conversor Estereofónico
    ''' MMDAS-1 (FO420PP)
    ''' </summary>
    ''' <param name="NumSamples">Número total de Muestras</param>
    ''' <param name="RealIn">Array con la parte Real de Entrada</param>
    ''' <param name="ImageIn">Array con la parte Imaginaria de Entrada</param>
    ''' <param name="RealOut">Array de salida con la parte Real transformada</param>
    ''' <param name="ImagOut">Array de salida con la parte Imaginaria transformada</param>
    ''' <param name="InverseTransform">Indica si se quiere obtener la Transformada de Fourier
    ''' o su Inversa (Por defecto que devuelva la transformada)</param>
    ''' <remarks>
    ''' - Revisado el 14/03/2007
    ''' </remarks>
    Public Sub FourierTransform(ByVal NumSamples As Long, ByVal RealIn() As Double, _
                             ByVal ImageIn() As Double, ByVal RealOut() As Double, _
                             ByVal ImagOut() As Double, Optional ByVal InverseTransform As Boolean = False)

        ' Fast Fourier transform on separate real and imaginary arrays, using radix-2 and bit
        ' reversal. RealOut and ImagOut are filled in place, because ByVal only stops the array
        ' references from being replaced. All four arrays need at least NumSamples elements.
        ' RealOut must not be the same array as RealIn, since the bit-reversal copy writes entries
        ' that have not been read yet.
        Dim BlnOmegaImag, BlnTwo, BlnAlfa As Double

        'InverseTransform defines if the argument is + or -.
        'By default is positive
        If InverseTransform Then
            'Sign for calculate the Inverse or direct Fft
            BlnAlfa = -6.283185307179586
        Else
            ' The forward pass turns the twiddle factor by +2π/BlockSize per butterfly and the
            ' inverse by −2π/BlockSize. The constant on the inverse branch is −Pi2 written as a
            ' Double.
            BlnAlfa = Pi2
        End If

        'This code don`t work if NumSamples not is a Exponential of Two.
        If Not IsPowerOfTwo(NumSamples) Or NumSamples < 2 Then
            ' On a size that is not a power of two, a modal message is shown and the sub returns.
            ' RealOut and ImagOut are then left untouched.
            MsgBox("Error in procedure Fourier:" & vbCrLf & _
                   " NumSamples is " & NumSamples & ", which is not a positive" & _
                   " integer power of two.", MsgBoxStyle.OkOnly, "Error!")
            Exit Sub
        End If

        Dim BlnOmegaReal, BlnOne As Double
        Dim BlockEnd, BlockSize As Long
        Dim DeltaAngle, BlnSum As Double
        Dim FirstPosition, SecondPosition, Partner, MidIndex As Long
        ' NumBits is the exponent of NumSamples, for example 3 for 8 samples. ReverseBits uses it
        ' to know how many low bits to mirror.
        Dim NumBits As Byte = NumberOfBitsNeeded(NumSamples)
        Dim BlnImagOut, BlnRealOut As Double

        ' Bit reversal Section
        For FirstPosition = 0 To NumSamples - 1
            ' Each input lands at its bit-reversed index, so the butterflies below can run in
            ' place. For 8 samples, index 1 (001) goes to 4 (100) and index 3 (011) goes to 6
            ' (110).
            SecondPosition = ReverseBits(FirstPosition, NumBits)
            RealOut(SecondPosition) = RealIn(FirstPosition)
            ImagOut(SecondPosition) = ImageIn(FirstPosition)
        Next FirstPosition

        ' Transform section
        ' a Successive doubling of sample length from 2 to NumSamples
        BlockEnd = 1
        BlockSize = 2
        ' Stages double the block size from 2 up to NumSamples, so 8 samples run the stages 2, 4
        ' and 8. BlockEnd is always half the current block.
        Do While BlockSize <= NumSamples

            DeltaAngle = BlnAlfa / BlockSize  'Este valor se multiplica dentro del seno

            ' BlnTwo holds 2·sin²(δ/2), which equals 1 − cos δ without the cancellation of
            ' subtracting two numbers near 1. For BlockSize 1024, δ is about 0.0061 and 1 − cos δ
            ' is about 1.9e-5.
            BlnTwo = Math.Sin(0.5 * DeltaAngle)
            BlnTwo = 2.0 * BlnTwo * BlnTwo

            ' BlnOne is sin δ. Together with BlnTwo it forms e^(iδ) = (1 − BlnTwo) + i·BlnOne,
            ' which the twiddle is multiplied by after each butterfly.
            BlnOne = Math.Sin(DeltaAngle)
            FirstPosition = 0
            Do While FirstPosition < NumSamples
                ' The twiddle restarts at 1 + 0i for every block, because each block starts at
                ' angle 0. Otherwise the angles would keep adding up across blocks.
                BlnOmegaReal = 1.0 : BlnOmegaImag = 0.0
                SecondPosition = FirstPosition

                For MidIndex = 0 To BlockEnd - 1
                    ' Partner is the other half of the butterfly. With BlockSize 4 and BlockEnd 2
                    ' the pairs are (0,2), (1,3), (4,6) and (5,7).
                    Partner = SecondPosition + BlockEnd
                    BlnRealOut = BlnOmegaReal * RealOut(Partner) - _
                                 BlnOmegaImag * ImagOut(Partner)

                    BlnImagOut = BlnOmegaImag * RealOut(Partner) + _
                                 BlnOmegaReal * ImagOut(Partner)

                    ' Partner has to be written before SecondPosition. Both lines need the old
                    ' value at SecondPosition, and the lines below overwrite it.
                    RealOut(Partner) = RealOut(SecondPosition) - BlnRealOut
                    ImagOut(Partner) = ImagOut(SecondPosition) - BlnImagOut

                    RealOut(SecondPosition) = RealOut(SecondPosition) + BlnRealOut
                    ImagOut(SecondPosition) = ImagOut(SecondPosition) + BlnImagOut

                    'If you just add a constant value, you can get a fast growing
                    'roundoff error, a well-known floating point precision problem
                    BlnSum = BlnTwo * BlnOmegaReal + BlnOne * BlnOmegaImag
                    BlnOmegaImag -= BlnTwo * BlnOmegaImag - BlnOne * BlnOmegaReal
                    BlnOmegaReal -= BlnSum
                    SecondPosition += 1
                Next MidIndex
                FirstPosition += BlockSize
            Loop
            BlockEnd = BlockSize
            BlockSize *= 2
        Loop

        ' Only the inverse is scaled by 1/NumSamples, after all stages have run, so a forward and
        ' then an inverse pass return the input.
        If InverseTransform Then
            For FirstPosition = 0 To NumSamples - 1
                RealOut(FirstPosition) = RealOut(FirstPosition) / NumSamples
                ImagOut(FirstPosition) = ImagOut(FirstPosition) / NumSamples
            Next FirstPosition
        End If

    End Sub

    ''' <summary>
    ''' Procesa la información obtenida del Conversor Estereofónico
    ''' MMDAS-1 (FO420PP)
    ''' </summary>
    ''' <param name="NumSamples">Número total de Muestras</param>
    ''' <param name="fIn">Array de entrada de complejos en formato Double</param>
    ''' <param name="fOut">Array de Salida de complejos en formato Double</param>
    ''' <param name="InverseTransform">Indica si se quiere obtener la Transformada de Fourier
    ''' o su Inversa (Por defecto que devuelva la transformada)</param>
    ''' <remarks>
    ''' - Revisado el 14/03/2007
    ''' </remarks>
    Public Sub FourierTransform(ByVal NumSamples As Long, ByVal fIn() As ComplexBinomicalD, _
                             ByVal fOut() As ComplexBinomicalD, Optional ByVal InverseTransform As Boolean = False)

        ' Same steps as the overload with separate arrays, but applied to the Real and Imaginario
        ' fields of fIn and fOut. fOut needs NumSamples elements and must not be the same array as
        ' fIn.
        Dim BlnOmegaImag, BlnTwo, BlnAlfa As Double

        'Signo para calcular la inversa de la transformada de Fourier
        If InverseTransform Then
            BlnAlfa = -6.283185307179586
        Else
            BlnAlfa = Pi2
        End If

        'Este algoritmo solo funciona con muestras que son potencia de dos
        If Not IsPowerOfTwo(NumSamples) Or NumSamples < 2 Then
            MsgBox("Error in procedure Fourier:" & vbCrLf & _
                   " NumSamples is " & NumSamples & ", which is not a positive" & _
                   " integer power of two.", MsgBoxStyle.OkOnly, "Error!")
            Exit Sub
        End If

        Dim BlnOmegaReal, BlnOne As Double
        Dim BlockEnd, BlockSize As Long
        Dim DeltaAngle, BlnSum As Double
        Dim FirstPosition, SecondPosition, Partner, MidIndex As Long
        Dim NumBits As Byte = NumberOfBitsNeeded(NumSamples)
        Dim BlnImagOut, BlnRealOut As Double

        ' Bit reversal Section
        For FirstPosition = 0 To NumSamples - 1
            ' Bit-reversed copy. For 8 samples, index 6 (110) goes to 3 (011).
            SecondPosition = ReverseBits(FirstPosition, NumBits)
            fOut(SecondPosition).Real = fIn(FirstPosition).Real
            fOut(SecondPosition).Imaginario = fIn(FirstPosition).Imaginario
        Next FirstPosition

        ' Transform section
        ' a Successive doubling of sample length from 2 to NumSamples
        BlockEnd = 1
        BlockSize = 2
        Do While BlockSize <= NumSamples

            ' δ per butterfly step. For BlockSize 2 the forward pass uses δ = π.
            DeltaAngle = BlnAlfa / BlockSize  'Este valor se multiplica dentro del seno

            BlnTwo = Math.Sin(0.5 * DeltaAngle)
            BlnTwo = 2.0 * BlnTwo * BlnTwo

            BlnOne = Math.Sin(DeltaAngle)
            FirstPosition = 0
            Do While FirstPosition < NumSamples
                ' The twiddle restarts at angle 0 for each block.
                BlnOmegaReal = 1.0 : BlnOmegaImag = 0.0
                SecondPosition = FirstPosition

                For MidIndex = 0 To BlockEnd - 1
                    Partner = SecondPosition + BlockEnd
                    BlnRealOut = BlnOmegaReal * fOut(Partner).Real - _
                                 BlnOmegaImag * fOut(Partner).Imaginario

                    BlnImagOut = BlnOmegaImag * fOut(Partner).Real + _
                                 BlnOmegaReal * fOut(Partner).Imaginario

                    ' The partner must be written before SecondPosition, since both read its value
                    ' from before the update.
                    fOut(Partner).Real = fOut(SecondPosition).Real - BlnRealOut
                    fOut(Partner).Imaginario = fOut(SecondPosition).Imaginario - BlnImagOut

                    fOut(SecondPosition).Real = fOut(SecondPosition).Real + BlnRealOut
                    fOut(SecondPosition).Imaginario = _
                                    fOut(SecondPosition).Imaginario + BlnImagOut

                    'Recuperamos el Signo y la magnitud del valor
                    BlnSum = BlnTwo * BlnOmegaReal + BlnOne * BlnOmegaImag
                    BlnOmegaImag -= BlnTwo * BlnOmegaImag - BlnOne * BlnOmegaReal
                    BlnOmegaReal -= BlnSum
                    SecondPosition += 1
                Next MidIndex
                FirstPosition += BlockSize
            Loop
            BlockEnd = BlockSize
            BlockSize *= 2
        Loop

        If InverseTransform Then
            For FirstPosition = 0 To NumSamples - 1
                ' Only the inverse is divided by NumSamples.
                fOut(FirstPosition).Real = fOut(FirstPosition).Real / NumSamples
                fOut(FirstPosition).Imaginario = fOut(FirstPosition).Imaginario / NumSamples
            Next FirstPosition
        End If

    End Sub

#End Region

End Class
