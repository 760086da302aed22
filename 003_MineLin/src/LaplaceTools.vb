' Decides whether two singularities lie close enough together. The tolerance is either a fixed
' amount or a percentage of the reference singularity's Modulo.
Imports System.Math

Public Class LaplaceTools
    Private intErrorMargin As Single
    Private intErrorMarginIsPorcentual As Boolean
    Dim objMath As BVMathFunctions

    Public Sub New()
        objMath = New BVMathFunctions
        intErrorMargin = 0
        intErrorMarginIsPorcentual = True
    End Sub
    Public Property ErrorMargin() As Single
        Get
            Return intErrorMargin
        End Get
        Set(ByVal Value As Single)
            ' Negative values are ignored without error, so the margin keeps its previous value;
            ' the default is 0.
            If Value >= 0 Then intErrorMargin = Value
        End Set
    End Property
    Public Property ErrorMarginIsPorcentual() As Boolean
        Get
            Return intErrorMarginIsPorcentual
        End Get
        Set(ByVal Value As Boolean)
            intErrorMarginIsPorcentual = Value
        End Set
    End Property
    ''' <summary>
    ''' S is the reference: the percentage is taken of S.Modulo, not S1's, so swapping the arguments
    ''' can change the result.
    ''' </summary>
    Public Function CompareRange(ByVal S1 As Singularity, ByVal S As Singularity) As Boolean
        If ErrorMarginIsPorcentual Then
            ' With margin 5 and S.Modulo 20, the tolerance is 5 * 20 * 0.01 = 1.
            Return objMath.CompareRange(S1.SingValue, S.SingValue, intErrorMargin * S.Modulo * 0.01F)
        Else
            Return objMath.CompareRange(S1.SingValue, S.SingValue, intErrorMargin)
        End If
    End Function
End Class
