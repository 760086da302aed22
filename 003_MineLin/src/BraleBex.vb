' Converts between numbers and text that carries an SI multiplier letter, in both directions.
' DecodeMultiplos reads strings such as "5.6u", "-108.6K" or "2,345" into a Single. Multiplos
' writes a Double back with a p, n, u, m, K, M, G or T suffix, using BVMathFunc for the order band
' and rounding. BlnError is shared state: DecodeMultiplos clears it on entry and sets it on
' failure, so callers read it right after a decode.
Imports System.Math

Public Class BraleBex
    Public BVMathFunc As New BVMathFunctions
    ''' <summary>
    ''' A failed decode returns -1 and sets this flag. "-1" itself also decodes to -1, but with the
    ''' flag False, so the flag is what tells the two cases apart.
    ''' </summary>
    Public BlnError As Boolean = False

    Public Sub w()
        BlnError = False
    End Sub

    '*******************************************************************************************
    'DecodeMultiplos: devuelve un single tomando como argumento una cadena de texto en cualquier
    'formato numérico (por ejemplo "1m" "2,345" "5.6u" o "-108.6K)".
    '*******************************************************************************************
    Public Function DecodeMultiplos(ByRef Valor As String) As Single
        Dim VTmp As String
        Dim intPos As Integer
        Dim StrINTTmp, StrDECTmp As String

        Try
            BlnError = False
            ' Text with no digit ("-", "x", "k", "xk") is no number.
            If Not Valor Like "*#*" Then Throw New FormatException

            ' Val reads the leading numeric part with "." as the decimal point, and its result is
            ' held as text so the lengths can be compared. A bare "2" matches in length and
            ' returns at once, while "5.6u" gives "5.6", one character short.
            VTmp = Val(Valor)
            If Len(VTmp) = Len(Valor) Then
                DecodeMultiplos = CType(VTmp, Single)
                Exit Function
            End If
            ' A digit before the last character makes that character the prefix: "4.70K" leaves
            ' "K".
            If Valor Like "-*" Then VTmp = Right(Valor, Len(Valor) - 1)
            If Left(Valor, Len(Valor) - 1) Like "*#" And Not (Valor Like "*,*") Then
                VTmp = Right(Valor, 1)
            ElseIf (Len(VTmp) + 3) = Len(Valor) And Not (Valor Like "*,*") Then
                VTmp = Right(Valor, 3)
            Else
                ' Comma text is kept whole so that no suffix test matches it and it reaches the
                ' comma branch below.
                VTmp = Valor
            End If

            'm
            If VTmp = "m" Then : DecodeMultiplos = CType(Val(Valor) * 0.001F, Single) : Exit Function
            'u
            ElseIf VTmp = "u" Then : DecodeMultiplos = CType(Val(Valor) * 0.000001F, Single) : Exit Function
            'n
            ElseIf VTmp = "n" Or VTmp = "N" Then : DecodeMultiplos = CType(Val(Valor) * 0.000000001F, Single) : Exit Function
            'p
            ElseIf VTmp = "p" Or VTmp = "P" Then : DecodeMultiplos = CType(Val(Valor) * 0.000000000001F, Single) : Exit Function
            'K
            ElseIf VTmp = "K" Or VTmp = "k" Then : DecodeMultiplos = CType(Val(Valor) * 1000, Single) : Exit Function
            'M
            ElseIf VTmp = "M" Then : DecodeMultiplos = CType(Val(Valor) * 1000000, Single) : Exit Function
            'G
            ElseIf VTmp = "G" Or VTmp = "g" Then : DecodeMultiplos = CType(Val(Valor) * 1000000000, Single) : Exit Function
            'T
            ElseIf VTmp = "T" Then : DecodeMultiplos = CType(Val(Valor) * 1000000000000.0F, Single) : Exit Function
            Else
                ' The first comma becomes a decimal point and the text is decoded again. "1,5K"
                ' goes on as "1.5K" and gives 1500, and the recursive call resets BlnError itself.
                If Valor Like "*,*" Then
                    intPos = InStr(1, Valor, ",", CompareMethod.Text)
                    StrINTTmp = Left(Valor, intPos - 1)
                    StrDECTmp = Right(Valor, Len(Valor) - intPos)
                    VTmp = DecodeMultiplos(StrINTTmp & "." & StrDECTmp)
                    DecodeMultiplos = CType(VTmp, Single)
                ElseIf Valor Like "*.*" Then
                    DecodeMultiplos = CType(Valor, Single)
                Else
                    ' With no suffix, comma or point, the text is rejected with the -1 and
                    ' BlnError pair.
                    DecodeMultiplos = -1.0
                    BlnError = True
                End If
            End If

        Catch exc As Exception

            ' The FormatException for text without a digit also lands here.
            DecodeMultiplos = -1.0
            BlnError = True

        End Try

    End Function

    '********************************************************************************************
    'Multiplos: devuelve un string tomando como argumento un numero real y devolviendo dicho
    'numero con un formato Númerico apropiado para los distintos multiplos (u, m, K, M, G ...)
    '********************************************************************************************
    Public Enum TypeOfDecimales

        TDecimales = 0
        TCifrasSignificativas = 1

    End Enum
    Public Function Multiplos(ByRef Valor As Double, ByVal CifrasSign As Integer, ByVal TypeOfCifres As TypeOfDecimales) As String

        Dim Cifras, CifrasTemp As Single
        Dim Orden As Single
        Dim Abs_Valor As Double
        Dim StrTemp As String

        Abs_Valor = CType(System.Math.Abs(Valor), Single)

        ' Orden is taken from the value before rounding, so the band follows the unrounded
        ' magnitude.
        Orden = BVMathFunc.Order(Abs_Valor)
        'redondeo para cifras significativas
        If TypeOfCifres = TypeOfDecimales.TCifrasSignificativas Then
            Abs_Valor = BVMathFunc.RoundNumber(Abs_Valor, CifrasSign)
        End If
        ' A Single holds seven digits: 4.7 is 4.6999998 as a Single and shows as 4.7.
        Abs_Valor = CDbl(CStr(CSng(Abs_Valor)))

        ' Cifras is 10 to the power CifrasSign and sets how many decimals survive after scaling.
        ' For zero or negative CifrasSign it is 1, so a prefixed value keeps only its whole part.
        If CifrasSign > 0 Then
            Cifras = CType(System.Math.Pow(10, CifrasSign), Single)
            CifrasTemp = Cifras / 10
        Else
            CifrasTemp = 1000.0
            Cifras = 1.0
        End If

        ' Below 1, an Orden of 0 or more falls to the plain number with no prefix.
        If Abs_Valor < 1 Then
            If Orden < -9 Then
                StrTemp = CStr(Int(System.Math.Abs(Abs_Valor) * Cifras * 1000000000000.0) / Cifras)
                Multiplos = StrTemp & "p"
            ElseIf Orden < -6 Then
                StrTemp = CStr(Int(System.Math.Abs(Abs_Valor) * Cifras * 1000000000.0F) / Cifras)
                Multiplos = StrTemp & "n"
            ElseIf Orden < -3 Then
                StrTemp = CStr(Int(System.Math.Abs(Abs_Valor) * Cifras * 1000000.0F) / Cifras)
                Multiplos = StrTemp & "u"
            ElseIf Orden < 0 Then
                StrTemp = CStr(Int(System.Math.Abs(Abs_Valor) * Cifras * 1000) / Cifras)
                Multiplos = StrTemp & "m"
            Else
                Multiplos = Abs_Valor
            End If
        Else
            If Orden < 3 Then
                If CifrasSign > 0 Then
                    StrTemp = CStr(Int(Abs_Valor * Cifras) / Cifras)
                Else
                    StrTemp = CStr(Abs_Valor * 10 / 10)
                End If
                Multiplos = StrTemp
            ElseIf Orden < 6 Then
                ' Int cuts digits instead of rounding them. 4567 with CifrasSign 1 gives Int(45670
                ' / 1000) / 10 = 4.5, shown as "4.5K".
                StrTemp = CStr(Int(Abs_Valor * Cifras / 1000) / Cifras)
                Multiplos = StrTemp & "K"
            ElseIf Orden < 9 Then
                StrTemp = CStr(Int(Abs_Valor * Cifras / 1000000) / Cifras)
                Multiplos = StrTemp & "M"
            ElseIf Orden < 12 Then
                StrTemp = CStr(Int(Abs_Valor * Cifras / 1000000000) / Cifras)
                Multiplos = StrTemp & "G"
            ElseIf Orden < 15 Then
                StrTemp = CStr(Int(Abs_Valor * Cifras / 1000000000000) / Cifras)
                Multiplos = StrTemp & "T"
            Else
                ' From Orden 15 up there is no larger prefix, so the whole number is printed, cut
                ' to CifrasSign decimals.
                If CifrasSign > 0 Then
                    StrTemp = CStr(Int(Abs_Valor * System.Math.Pow(10, CifrasSign)) / System.Math.Pow(10, CifrasSign))
                    Multiplos = StrTemp
                Else
                    StrTemp = CStr(Abs_Valor * 10 / 10)
                    Multiplos = StrTemp
                End If
            End If
        End If
        ' Everything above worked on the magnitude, so the sign is taken from the original Valor.
        If Valor < 0.0 Then Multiplos = "-" & Multiplos

    End Function
    '***************************************************************************************************
    'TrimString: devuelve la parte izquierda o derecha de una cadena tomando como referencia el 
    'carácter "CharTmp" dentro de la cadena "StrTmp". Por ejemplo StrTmp="3.14V" , CharTmp=".",
    'blnLOrR=True, Devuelve: "3." y si blnLOrR=False devolvería "14V"
    '***************************************************************************************************
    Public Function TrimString(ByVal StrTmp As String, ByVal CharTmp As String, ByVal blnLOrR As Boolean) As String
        Dim intPos As Integer

        ' Compare mode 1 is text comparison, so a letter separator matches either case. The
        ' separator stays on the left part, and text without it comes back whole.
        intPos = InStr(1, StrTmp, CharTmp, 1)
        If intPos > 0 Then
            If blnLOrR Then
                TrimString = Left(StrTmp, intPos)
                Exit Function
            Else
                TrimString = Right(StrTmp, Len(StrTmp) - intPos)
                Exit Function
            End If
        End If
        TrimString = StrTmp
    End Function

    '************************************************************************************************
    'CifrasSign: Devuelve el Número de cifras significativas para representar un eje (cifras 
    'significativas entre valores máximo y mínimo limitando a la Default)
    '************************************************************************************************
    Public Function CifrasSign(ByVal max As Single, ByVal min As Single, ByVal NDefault As Integer) As Integer
        Dim intCifras As Integer

        ' Equal limits leave no span to measure. If min is 0 or less and max is 0 or more, neither
        ' branch runs and intCifras stays 0.
        If min <> max Then
            If min > 0.0 Then
                ' For example, 10 to 10.5 gives 10.5 / 0.5 = 21.
                intCifras = BVMathFunc.Order(max / (max - min))
            ElseIf max < 0.0 Then
                intCifras = BVMathFunc.Order(min / (max - min))
            End If
            ' NDefault is a lower bound, not a cap: a larger count is kept.
            If intCifras < NDefault Then intCifras = NDefault
        Else
            intCifras = NDefault
        End If

        CifrasSign = intCifras

    End Function
End Class
