''' <summary>
''' Computes the next value for each stepping scheme of an up/down control: every Friend function
''' takes the current value and a direction flag and returns the stepped value, leaving range limits
''' to the caller. The schemes are layered. IncPosOrNegExp and LowExpPosNeg run IncExp or LowExp on
''' the magnitude and swap direction for negatives. The IncPosToFromNeg wrappers on top add the snap
''' to zero and the jump out of zero. Power-of-two, RoundLog and Order come from the shared
''' BVMathFunc helper, while the 45-degree, same-order and 1-2-5 steps are worked out here.
''' </summary>
Public Class BVControlsMath

    Dim BVMathFunc As New BraleBex.BVMathFunctions

    ''' <summary>
    ''' Chooses BVMathFunc's next or previous power-of-two routine by Up; the result is handed back
    ''' as Long.
    ''' </summary>
    Friend Function GetPowerOf2(ByVal value As Single, ByVal Up As Boolean) As Long
        If Up Then
            Return BVMathFunc.GetNextPowerOfTwo(value)
        Else
            Return BVMathFunc.GetPreviousPowerOfTwo(value)
        End If
    End Function

    Const DegreesStep As Integer = 45

    ''' <summary>
    ''' Snaps to a multiple of 45, then moves one full step. The \ operator rounds Valor to a whole
    ''' number and divides truncating toward zero, so 100 becomes 90 and then 135 up or 45 down, and
    ''' -100 becomes -90 and then -45 up or -135 down. A value already on a multiple, such as 90,
    ''' goes straight to 135 or 45. Nothing wraps at 360.
    ''' </summary>
    Friend Function UpDown45Degrees(ByRef Valor As Single, ByVal blnUp As Boolean) As Single
        Dim sglValor As Single

        sglValor = DegreesStep * CLng(Valor \ DegreesStep)
        If blnUp Then
            sglValor = sglValor + DegreesStep
        Else
            sglValor = sglValor - DegreesStep
        End If
        Return sglValor

    End Function

    ''' <summary>
    ''' Rounds through RoundLog against the direction of the step, then doubles or halves and
    ''' rounds in the direction of the step: 3 goes up to 5 and down to 2.
    ''' </summary>
    Friend Function IncExp(ByRef Valor As Single, ByVal blnInc As Boolean) As Single
        Dim sglTmp, sglValor As Single
        sglTmp = BVMathFunc.RoundLog(Valor, Not blnInc)
        If blnInc Then
            sglValor = 2 * sglTmp
            Return BVMathFunc.RoundLog(sglValor, True)
        Else
            sglValor = 0.5 * sglTmp
            Return BVMathFunc.RoundLog(sglValor, False)
        End If
    End Function

    ''' <summary>
    ''' Works on the magnitude and restores the sign at the end. For a negative value the direction
    ''' passed to IncExp is swapped, so increasing -4 shrinks the magnitude toward zero and up
    ''' always means numerically larger. Zero never reaches here from IncPosToFromNegExp, which
    ''' handles it first.
    ''' </summary>
    Friend Function IncPosOrNegExp(ByRef Valor As Single, ByVal blnInc As Boolean) As Single
        Dim sglTmp, sglValor As Single
        sglTmp = Math.Abs(Valor)
        If Valor > 0 Then
            If blnInc Then
                sglValor = IncExp(sglTmp, True)
            Else
                sglValor = IncExp(sglTmp, False)
            End If
        Else
            If blnInc Then
                sglValor = IncExp(sglTmp, False)
            Else
                sglValor = IncExp(sglTmp, True)
            End If
            sglValor = -sglValor
        End If
        Return sglValor

    End Function

    ''' <summary>
    ''' Lets the exponential step cross zero. From 0 the result is +LimitToChange or -LimitToChange,
    ''' and any step whose magnitude falls below LimitToChange becomes 0. A value heading to the
    ''' other sign therefore stops at 0 on one press and jumps to the limit on the next: with limit
    ''' 0.1, going down runs ..., 0, -0.1, and then grows negatively.
    ''' </summary>
    Friend Function IncPosToFromNegExp(ByRef Valor As Single, ByVal blnInc As Boolean, _
        ByVal LimitToChange As Single) As Single

        Dim sglValor As Single
        If Valor = 0 Then
            If blnInc Then
                Return LimitToChange
            Else
                Return -LimitToChange
            End If
        End If
        sglValor = IncPosOrNegExp(Valor, blnInc)
        If Math.Abs(sglValor) < LimitToChange Then
            sglValor = 0
        End If
        Return sglValor

    End Function

    Friend Function IncSameOrder(ByRef Valor As Single, ByVal Arriba As Boolean, ByVal blnSmall As Boolean) As Single
        'Incrementa o decrementa en 1 orden del mismo signo del valor correspondiente
        'i.e. si el valor es del orden de ...xxx.x , k es del orden de cientos

        Dim sglTmp As Single
        Dim sglIncremento As Single

        ' The step comes from the decade of the absolute value: between exact powers of ten it is
        ' 10^floor(log10), so 150 and 999 both step by 100.
        If Valor <> 0 Then
            sglTmp = Math.Log10(Math.Abs(Valor))
            If sglTmp > 0 Then
                If Int(sglTmp) < sglTmp And Arriba = False Then
                    sglIncremento = 10 ^ Int(sglTmp)
                ElseIf Int(sglTmp) < sglTmp And Arriba = True Then
                    sglIncremento = 10 ^ Int(sglTmp)
                ElseIf Int(sglTmp) = sglTmp And Arriba = True Then
                    If Valor < 0 Then
                        sglIncremento = 10 ^ (sglTmp - 1)
                    Else
                        sglIncremento = 10 ^ sglTmp
                    End If
                ElseIf Int(sglTmp) = sglTmp And Arriba = False Then
                    If Valor < 0 Then
                        sglIncremento = 10 ^ sglTmp
                    Else
                        sglIncremento = 10 ^ (sglTmp - 1)
                    End If
                End If
                ' blnSmall takes the step one decade finer, but not below 1.
                If blnSmall And sglIncremento >= 10 Then sglIncremento = sglIncremento / 10
            Else
                ' Magnitudes up to 1, including exactly 1, step by 1.
                sglTmp = 0
                sglIncremento = 1
            End If
            If Arriba Then
                ' Rounds Valor to a whole number, truncates it to a multiple of the step and adds
                ' one step: 150 up gives 100 + 100 = 200, and 0.4 up gives 0 + 1 = 1.
                Return sglIncremento * (CLng(Valor) \ CLng(sglIncremento)) + sglIncremento
            ElseIf Arriba = False And Valor = 1 Then
                Return sglIncremento * (CLng(Valor) \ CLng(sglIncremento)) - sglIncremento
            ElseIf Arriba = False Then
                ' When Valor lies between the step and twice the step, the result is the step itself:
                ' 150 down gives 100.
                If Valor > sglIncremento And Valor < 2 * sglIncremento Then
                    Return sglIncremento
                Else
                    ' Same truncation, one step lower: 300 down gives 300 - 100 = 200, and 0.4
                    ' down gives 0 - 1 = -1.
                    Return sglIncremento * (CLng(Valor) \ CLng(sglIncremento)) - sglIncremento
                End If
            Else
                If Valor = 0 And Arriba Then Return 1 Else Return -1
            End If
        Else 'el valor de la celda es cero = 0
            If Arriba Then Return 1 Else Return -1
        End If

    End Function

    ''' <summary>
    ''' Same zero handling as IncPosToFromNegExp, with LowExp's finer steps in place of IncExp.
    ''' </summary>
    Friend Function IncPosToFromNegLowExp(ByRef Valor As Single, ByVal blnInc As Boolean, _
        ByVal LimitToChange As Single) As Single

        Dim sglValor As Single
        If Valor = 0 Then
            If blnInc Then
                Return LimitToChange
            Else
                Return -LimitToChange
            End If
        End If
        sglValor = LowExpPosNeg(Valor, blnInc)
        If Math.Abs(sglValor) < LimitToChange Then
            sglValor = 0
        End If
        Return sglValor

    End Function

    ''' <summary>
    ''' Built like IncPosOrNegExp: direction swapped and sign restored for negatives, so up is
    ''' always numerically larger.
    ''' </summary>
    Friend Function LowExpPosNeg(ByRef Valor As Single, ByVal blnInc As Boolean) As Single
        Dim sglTmp, sglValor As Single
        sglTmp = Math.Abs(Valor)
        If Valor > 0 Then
            If blnInc Then
                sglValor = LowExp(sglTmp, True)
            Else
                sglValor = LowExp(sglTmp, False)
            End If
        Else
            If blnInc Then
                sglValor = LowExp(sglTmp, False)
            Else
                sglValor = LowExp(sglTmp, True)
            End If
            sglValor = -sglValor
        End If
        Return sglValor

    End Function

    ''' <summary>
    ''' Steps the mantissa, Valor divided by 10^Order(Valor), by an amount set by its band: below
    ''' 1.6 by 0.1, below 3 by 0.2, below 5 by 0.5, otherwise by 1.
    ''' </summary>
    Friend Function LowExp(ByRef Valor As Single, ByVal blnInc As Boolean) As Single
        Dim sglRound, sglValorOrden, sglTmp, sglValor As Single

        sglValorOrden = BVMathFunc.Order(Valor)
        sglRound = Valor / (10 ^ sglValorOrden)
        If sglRound < 1.6 Then
            sglTmp = 0.1
        ElseIf sglRound < 3 Then
            sglTmp = 0.2
        ElseIf sglRound < 5 Then
            sglTmp = 0.5
        Else
            sglTmp = 1
        End If
        If Not blnInc Then
            sglTmp = -sglTmp
        End If
        ' The mantissa is rounded to tenths up to 5 and floored above 5, so 2.46 becomes 2.5 and
        ' 7.3 becomes 7 before the step.
        If sglRound <= 5 Then
            sglRound = CInt(sglRound * 10!) / 10
        Else
            sglRound = Math.Floor(sglRound)
        End If
        ' The band is taken from the value before rounding, so a mantissa of 2.5 goes to 2.7 up
        ' and 2.3 down, and 7.3 goes to 8 up and 6 down. The down result is rounded once more to a
        ' tenth of the mantissa.
        If blnInc Then
            sglValor = (sglRound + sglTmp) * (10 ^ sglValorOrden)
        Else
            sglValor = CInt((sglRound + sglTmp) * 10!) * (10 ^ (sglValorOrden - 1))
        End If
        Return sglValor

    End Function
    Private Function LikeResistorStep(ByRef Valor As Single) As Single
        Dim sglRound, sglValorOrden, sglTmp As Single

        sglValorOrden = BVMathFunc.Order(Valor)
        sglRound = sglRound / (10 ^ sglValorOrden)
        'Según norma de resistencias
        If sglRound <= 1.6 Then
            sglTmp = 0.1
        ElseIf sglRound <= 2.4 Then
            sglTmp = 0.2
        ElseIf sglRound <= 3.9 Then
            sglTmp = 0.3
        ElseIf sglRound <= 5.6 Then
            sglTmp = 0.4
        ElseIf sglRound <= 6.8 Then
            sglTmp = 0.6
        ElseIf sglRound <= 6.2 Then
            sglTmp = 0.6
        ElseIf sglRound < 10 Then
            sglTmp = 0.1
        End If
        If sglRound <= 1.5 Then
            sglRound = Math.Ceiling(sglRound * 10) / 10
            Return sglRound * (10 ^ sglValorOrden)
        ElseIf sglRound < 241 Then
            Return 0.25 * (10 ^ sglValorOrden)
        ElseIf sglRound < 3 Then
            sglTmp = 0.1
            Return 0.5 * (10 ^ sglValorOrden)
        ElseIf sglRound < 6 Then
            sglTmp = 0.1
            Return 1 * (10 ^ sglValorOrden)
        ElseIf sglRound < 10 Then
            sglTmp = 0.1
            Return 2 * (10 ^ sglValorOrden)
        Else
            Stop
            Return 10 * (10 ^ sglValorOrden)
        End If

    End Function

    ''' <summary>
    ''' Moves along the 1-2-5 sequence. The base is 10^floor(log10 of the absolute value), and the
    ''' mantissa is Valor over the base truncated to tenths. Up takes the next of 2, 5 or 10 times
    ''' the base (15 gives 20, 30 gives 50, 70 gives 100). Down takes the previous of 0.5, 1, 2 or 5
    ''' times it (30 gives 20, 20 gives 10, 10 gives 5). Zero counts as decade 0, so it goes to 1 up
    ''' and 0.5 down.
    ''' </summary>
    Friend Function UpDwnOctavas(ByVal Valor As Single, ByVal Arriba As Boolean) As Single

        Dim sglValorOrden, sglValor As Single

        If Valor <> 0 Then
            sglValorOrden = Math.Log10(Math.Abs(Valor))
        Else
            sglValorOrden = 0
        End If
        If Arriba Then
            sglValor = 10 ^ (Int(sglValorOrden))
            sglValorOrden = Int(Valor * 10 / sglValor) / 10
            If sglValorOrden >= 5 Then
                sglValor = 10 * sglValor
            ElseIf sglValorOrden >= 2 Then
                sglValor = 5 * sglValor
            ElseIf sglValorOrden >= 1 Then
                sglValor = 2 * sglValor
            End If
        Else
            sglValor = 10 ^ (Int(sglValorOrden))
            sglValorOrden = Int(Valor * 10 / sglValor) / 10
            If sglValorOrden <= 1 Then
                sglValor = sglValor / 2
            ElseIf sglValorOrden <= 2 Then
                sglValor = sglValor
            ElseIf sglValorOrden <= 5 Then
                sglValor = 2 * sglValor
            ElseIf sglValorOrden <= 10 Then
                sglValor = 5 * sglValor
            Else
                Stop
            End If
        End If

        Return sglValor

    End Function

End Class
