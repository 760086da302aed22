Imports System.Math

Public Class BraleBex
    ''' <summary>
    ''' TCifrasSignificativas rounds the value with RoundNumber before formatting; with TDecimales
    ''' it is only truncated to CifrasSign decimals.
    ''' </summary>
    Public Enum TypeOfDecimales
        TDecimales = 0
        TCifrasSignificativas = 1
    End Enum

    Public BVMathFunc As New BVMathFunctions

    ''' <summary>
    ''' Set when DecodeMultiplos returns -1 for unreadable text. The text "-1" also decodes to -1,
    ''' so callers must check this flag, not the result.
    ''' </summary>
    Public BlnError As Boolean = False ' Variable para obtener el error


    Sub ResetError()
        BlnError = False
    End Sub


    ' Decodifica la cadena de texto para obtener un numero según los multiplos estandar y para los dígitos por defecto
    ' Entrada: ALLOCHAR$ -> Cadena de texto en formato "NUM(separador)NUM DECIMAL(multiplo)
    '       o: ALLOCHAR$ -> String beginig in NUM following by the digits and the multiple factor.
    '                       El separador puede ser "." o ","
    ' Salida: NUM -> Número leído
    Public Function DecodeMultiplos(ByRef Valor As String) As Single
        Dim i As Integer, cifra As String, decimales As String, StrTmp As String
        Try
            ' Cleared on every call, so the flag only reflects the last decode.
            BlnError = False
            ' Text with no digit ("-", "x", "k", "xk") is no number.
            If Not Valor Like "*#*" Then Throw New FormatException
            StrTmp = CStr(Val(Valor))
            ' Val reads only the leading number. Equal lengths mean the whole text was a plain
            ' number with no multiplier.
            If Len(StrTmp) = Len(Valor) Then
                DecodeMultiplos = CSng(StrTmp)
                Exit Function
            End If

            ' Trata signo negativo
            If Valor Like "-*" Then StrTmp = Right(Valor, Len(Valor) - 1)

            ' Momentaneo hasta rretornar string devido
            If Left(Valor, Len(Valor) - 1) Like "*#" And Not (Valor Like "*,*") Then
                ' A digit before the last character makes that character the multiplier
                ' letter: "4.7K" and "4.70K" leave "K".
                StrTmp = Right(Valor, 1)
            ElseIf Len(StrTmp) + 3 = Len(Valor) And Not (Valor Like "*,*") Then
                ' A three-character remainder is compared whole and matches no single multiplier
                ' letter, so it goes to the separator checks below.
                StrTmp = Right(Valor, 3)
            Else
                StrTmp = Valor
            End If

            ' "m" is milli and "M" is mega, so those two are case-sensitive. "u" is accepted only
            ' in lower case and "T" only in upper case.
            Select Case StrTmp
                Case "m"
                    DecodeMultiplos = CSng(Val(Valor) * 1.0E-03!)
                Case "u"
                    DecodeMultiplos = CSng(Val(Valor) * 1.0E-06!)
                Case "n", "N"
                    DecodeMultiplos = CSng(Val(Valor) * 1.0E-09!)
                Case "p", "P"
                    DecodeMultiplos = CSng(Val(Valor) * 1.0E-12!)
                Case "K", "k"
                    DecodeMultiplos = CSng(Val(Valor) * 1.0E+03!)
                Case "M"
                    DecodeMultiplos = CSng(Val(Valor) * 1.0E+06!)
                Case "G", "g"
                    DecodeMultiplos = CSng(Val(Valor) * 1.0E+09!)
                Case "T"
                    DecodeMultiplos = CSng(Val(Valor) * 1.0E+12!)
                Case Else
                    ' A comma is rewritten as a point and the text is decoded again, so "4,7K"
                    ' becomes "4.7K" and then 4700.
                    If Valor Like "*,*" Then
                        ' Coma separadora
                        i = InStr(1, Valor, ",", CompareMethod.Text)
                        cifra = Left(Valor, i - 1)
                        decimales = Right(Valor, Len(Valor) - i)
                        StrTmp = CStr(DecodeMultiplos(cifra & "." & decimales))
                        DecodeMultiplos = CSng(StrTmp)
                    ElseIf Valor Like "*.*" Then
                        ' Punto separador
                        DecodeMultiplos = CSng(Valor)
                    Else
                        DecodeMultiplos = -1
                        BlnError = True
                    End If
            End Select
        Catch
            ' Any conversion failure gives the same -1 and flag as unreadable text.
            DecodeMultiplos = -1
            BlnError = True
        End Try
    End Function

    ' Obtenemos la cadena de texto pasada
    ' Entrada: NUM -> Número punto flotante a multiplicar por su factor
    '          CifrasSign -> Cifras significativas (con decimales)
    '       o: CifrasSign -> Decimals numbers(with decimals)
    '          (entero) Numero de cifras significativas
    ' Salida: Numero formato ALLOCHAR$ en forma simplificada
    '       o: ALLOCHAR$ -> String with multiples factors
    Public Function Multiplos(ByRef Valor As Double, ByVal CifrasSign As Integer, ByVal TypeOfCifres As TypeOfDecimales) As String
        Dim K As Single, NumeroOrden As Single, StrNumber As String
        Dim NumeroAbs As Double
        Dim RetStr As String
        NumeroAbs = Math.Abs(Valor)
        ' The order is taken before rounding, so the prefix band is chosen from the unrounded
        ' magnitude.
        NumeroOrden = BVMathFunc.Order(NumeroAbs)
        If TypeOfCifres = TypeOfDecimales.TCifrasSignificativas Then NumeroAbs = BVMathFunc.RoundNumber(NumeroAbs, CifrasSign)
        ' A Single holds seven digits: 4.7 is 4.6999998 as a Single and shows as 4.7.
        NumeroAbs = CDbl(CStr(CSng(NumeroAbs)))
        If CifrasSign > 0 Then
            ' K scales the mantissa so that Int keeps CifrasSign decimals by truncating, not
            ' rounding. In the K band, 4700 with CifrasSign 2 gives Int(4700*100/1000)/100 = 4.7,
            ' shown as "4.7K".
            K = 10 ^ CifrasSign
        Else
            ' With zero or negative CifrasSign, only whole units of the chosen prefix are kept.
            K = 1
        End If

        If NumeroAbs < 1! Then
            If NumeroOrden < -9! Then
                StrNumber = Int(Abs(NumeroAbs) * K * 1.0E+12) / K
                RetStr = StrNumber & "p"
            ElseIf NumeroOrden < -6! Then
                StrNumber = Int(Abs(NumeroAbs) * K * 1.0E+09!) / K
                RetStr = StrNumber & "n"
            ElseIf NumeroOrden < -3! Then
                StrNumber = Int(Abs(NumeroAbs) * K * 1.0E+06!) / K
                RetStr = StrNumber & "u"
            ElseIf NumeroOrden < 0! Then
                StrNumber = Int(Abs(NumeroAbs) * K * 1000!) / K
                RetStr = StrNumber & "m"
            Else
                RetStr = CStr(NumeroAbs)
            End If
        ElseIf NumeroOrden < 3! Then
            If CifrasSign > 0 Then
                StrNumber = Int(NumeroAbs * K) / K
            Else
                StrNumber = NumeroAbs * 10 / 10
            End If
            RetStr = StrNumber
        ElseIf NumeroOrden < 6! Then
            StrNumber = Int(NumeroAbs * K / 1000!) / K
            RetStr = StrNumber & "K"
        ElseIf NumeroOrden < 9! Then
            StrNumber = Int(NumeroAbs * K / 1.0E+06!) / K
            RetStr = StrNumber & "M"
        ElseIf NumeroOrden < 12! Then
            StrNumber = Int(NumeroAbs * K / 1.0E+09!) / K
            RetStr = StrNumber & "G"
        ElseIf NumeroOrden < 15! Then
            StrNumber = Int(NumeroAbs * K / 1.0E+12!) / K
            RetStr = StrNumber & "T"
        Else
            ' Orders of 15 and above get no prefix letter.
            If CifrasSign > 0 Then
                StrNumber = Int(NumeroAbs * 10 ^ CifrasSign) / 10 ^ CifrasSign
                RetStr = StrNumber
            Else
                StrNumber = NumeroAbs * 10 / 10
                RetStr = StrNumber
            End If
        End If
        ' Only the sign of Valor is restored here; every band above works on the absolute value.
        If Valor < 0 Then RetStr = "-" & RetStr
        Return RetStr
    End Function

    ' Función que corta una cadena a la izquierda o a la derecha de la primera aparición de CahrTmp
    ' en la cadena StrTmp
    ' Entrada : STRTMP$ -> Cadena a recortar
    '           CHARTMP$ -> Cadena que indica el corte
    '           BLNLORR -> TRUE corte por izquierda, FALSE corte por derecha
    ' Salida : STRTMP$ -> Cadena recortada según parámetros de entrada
    '
    Public Function TrimString(ByVal StrTmp As String, ByVal CharTmp As String, ByVal blnLOrR As Boolean) As String
        Dim Pos As Integer
        ' Text comparison makes the marker match regardless of case.
        Pos = InStr(1, StrTmp, CharTmp, CompareMethod.Text)
        If Pos > 0 Then
            If blnLOrR = True Then ' CORTE POR IZQUIERDA
                ' Pos is 1-based, so the left cut keeps the first character of the marker:
                ' "abc=def" with "=" gives "abc=".
                Return StrTmp.Substring(0, Pos)
            Else ' CORTE POR DERECHA
                ' The right cut drops only the first marker character: "abc=def" gives "def", but
                ' a two-character marker leaves its second character in front.
                Return StrTmp.Substring(Pos, StrTmp.Length - Pos)
            End If
        Else
            ' Without the marker, the text comes back unchanged.
            Return StrTmp
        End If
    End Function

    ' Función que calcula las cifras significativas que se desea dar a una medida en función
    ' de su máximo y su mínimo y de las cifras por defecto
    ' Entrada : MAX! -> Valor máximo que puede tomar la medida
    '           MIN! -> Valor minimo que puede tomar la medida
    '           NDEFAULT% -> Cifras significativas por defecto
    ' Salida : CIFRASSIGN% -> Cifras significativas
    '
    Public Function CifrasSign(ByVal max As Single, ByVal min As Single, ByVal NDefault As Integer) As Integer
        Dim Orden As Integer
        ' The level over the span grows as the range narrows: max 10, min 9 gives 10/1 = 10. For a
        ' negative range, min is used as the level.
        If min > 0 Then
            Orden = BVMathFunc.Order(max / (max - min))
        ElseIf max < 0 Then
            Orden = BVMathFunc.Order(min / (max - min))
        End If
        ' A range that touches or crosses zero leaves Orden at 0, so NDefault is returned. The
        ' result is never below NDefault.
        If Orden < NDefault Then Orden = NDefault
        Return Orden
    End Function

End Class
