Option Explicit On 
Option Strict On
Imports System.Math ' incluimos la librería de funciones para usarla con más comodidad

''' <summary>
''' Holds the gain constant K and a list of singularities (poles and zeros). It evaluates the
''' transfer function at a point of the s-plane for both the ICalcU and the ICalcB interface.
''' </summary>
Public Class LaplaceSystemCalc
    Implements MineLin.ICalcU
    Implements MineLin.ICalcB

#Region "Events"
    ''' <summary>
    ''' Raised after each change to K and after each change to the singularity list.
    ''' </summary>
    Event OnEcuationChanged(ByVal sender As Object, ByVal e As EventArgs)


#End Region

#Region "variables privadas"
    Private objMath As New BVMathFunctions
    Private ArrSing As New ArrayList
    Private LTools As New LaplaceTools()

    Private ctek As ComplexUndefinied
    Private cteKprima As ComplexUndefinied

#End Region
    Public Property K() As ComplexUndefinied
        Get
            Return ctek
        End Get
        Set(ByVal Value As ComplexUndefinied)
            ctek = Value
            RaiseEvent OnEcuationChanged(Me, New EventArgs)
        End Set
    End Property
    ''' <summary>
    ''' Builds a new array from the current count on every read. With no singularities the bound
    ''' is -1, so the result is an empty array, not Nothing.
    ''' </summary>
    Public ReadOnly Property ReadConstelation() As Singularity()
        Get
            Dim ArrayOfSing(ArrSing.Count - 1) As Singularity
            ArrSing.CopyTo(ArrayOfSing)
            Return ArrayOfSing
        End Get
    End Property
    Public Property ErrorMargin() As Single
        Get
            Return LTools.ErrorMargin
        End Get
        Set(ByVal Value As Single)
            LTools.ErrorMargin = Value
        End Set
    End Property
    Public Property ErrorMarginIsPorcentual() As Boolean
        Get
            Return LTools.ErrorMarginIsPorcentual
        End Get
        Set(ByVal Value As Boolean)
            LTools.ErrorMarginIsPorcentual = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults are a 5 percent margin for matching singularities in Remove, and K = 1 + 0j.
    ''' </summary>
    Public Sub New()
        LTools.ErrorMarginIsPorcentual = True
        LTools.ErrorMargin = 5
        ctek.real = 1
        ctek.imaginario = 0
        ' ComplexUndefinied is a Structure, so cteKprima receives a copy of K; later changes
        ' to ctek do not reach it.
        cteKprima = ctek
    End Sub

#Region "Métodos Públicos"

    ''' <summary>
    ''' A point is matched only when it is of the same type (pole or zero) and its real and
    ''' imaginary parts are exactly equal, with no tolerance. The loop stops at the first match, and the event is raised whether or not
    ''' anything is appended.
    ''' </summary>
    Public Sub Add(ByVal SingValue As Singularity)
        Dim ArrayOfSing(ArrSing.Count - 1) As Singularity
        ArrSing.CopyTo(ArrayOfSing)
        For sing As Integer = 0 To ArrSing.Count - 1 ' Transversse all Sing
            If ArrayOfSing(sing).SingularitieType = SingValue.SingularitieType And ArrayOfSing(sing).Real = SingValue.Real And ArrayOfSing(sing).Imaginary = SingValue.Imaginary Then
                ArrayOfSing(sing).Order += 1 'We Add a 1 to Order Propertie.
                RaiseEvent OnEcuationChanged(Me, New EventArgs)
                Exit Sub ' Submit Sing and exit of Sub.
            End If
        Next
        ArrSing.Add(SingValue) ' We add Othjerwise
        RaiseEvent OnEcuationChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' First tries an exact match through ArrayList.Contains. Only if that fails and
    ''' ErrorMargin &gt; 0 does it take the first entry of the same kind (pole or zero) that
    ''' LTools.CompareRange accepts. At
    ''' most one entry is removed. When nothing matches it returns False and raises no event.
    ''' </summary>
    Public Function Remove(ByVal SingValue As MineLin.Singularity) As Boolean
        If (ArrSing.Contains(SingValue)) Then
            ArrSing.Remove(SingValue)
            RaiseEvent OnEcuationChanged(Me, New EventArgs)
            Return True
        Else
            If LTools.ErrorMargin > 0 Then
                For sing As Integer = 0 To ArrSing.Count - 1
                    Dim Sing2Compare As MineLin.Singularity = CType(ArrSing(sing), MineLin.Singularity)
                    If Sing2Compare.SingularitieType = SingValue.SingularitieType And LTools.CompareRange(Sing2Compare, SingValue) Then
                        ' Removing inside the For loop is only sound because the method
                        ' returns straight after.
                        ArrSing.Remove(Sing2Compare)
                        RaiseEvent OnEcuationChanged(Me, New EventArgs)
                        Return True
                    End If
                Next
            End If
            Return False
        End If
    End Function

    Public Function Update(ByVal SingValue As Singularity) As Boolean
        System.Diagnostics.Debugger.Break()

        RaiseEvent OnEcuationChanged(Me, New EventArgs)
    End Function

#End Region

#Region "calculators"
    ''' <summary>
    ''' Multiplies the distance s - z for every zero and divides by s - p for every pole, each
    ''' raised to its order, in polar form: moduli multiply or divide, angles add or subtract.
    ''' The result is scaled by K. Example: one zero at -1, one pole at -2, s = 0 gives
    ''' 1 / 2 = 0.5 at angle 0.
    ''' </summary>
    Public Function Calc(ByVal S As MineLin.ComplexUndefinied) As MineLin.ComplexUndefinied Implements MineLin.ICalcU.Calc
        ' Gz ^ -1 * ... This point aproximate to 1 (0ยบ to W=0 )
        ' Gz * (s/z) * ... We change of ZP for S , This point aproximate to s (S-Z+Z) => we apply propietary of the Cero 
        ' Gz * (s-z) Y (s-p) ... This point gives us just what we compare.


        Dim obComp As ComplexPolar ' Current Singularity
        ' Starts at the identity 1∠0, so an empty list evaluates to gain 1 at angle 0.
        Dim objComSum As ComplexPolar 'Sum of the angle of each ZP
        With objComSum
            .Modulo = 1
            .Angulo = 0
        End With

        For sing As Integer = 0 To ArrSing.Count - 1  ' We run every singularity

            Dim objSing As Singularity = CType(ArrSing(sing), MineLin.Singularity) ' Current Singularity
            obComp = objMath.ComplexBin2Pol(S.real - objSing.SingValue.real, S.imaginario - objSing.SingValue.imaginario)
            ' Each factor's angle is taken in (-pi, pi], so the summed phase runs continuously.
            If obComp.Angulo > PI Then obComp.Angulo = CSng(obComp.Angulo - 2 * PI)
            ' We follow the plan of change of coordenats of S-Z (s-Sing)

            ' Along this example, we need to ponder every angle, those values are when we read them, Angulo = 0
            If objSing.SingularitieType = SingType.Zero Then
                objComSum.Modulo *= CSng(obComp.Modulo ^ objSing.Order)
                objComSum.Angulo += obComp.Angulo * objSing.Order
            Else
                ' When s lies exactly on a pole, the division is skipped. The modulo is
                ' replaced by 1e30, dropping the factors gathered so far, and later factors
                ' still scale it.
                If obComp.Modulo <> 0 Then
                    objComSum.Modulo /= CSng(obComp.Modulo ^ objSing.Order)
                Else
                    objComSum.Modulo = 1.0E+30F 'We aproximate this to 1 and also we do not devide by zero
                End If
                objComSum.Angulo -= obComp.Angulo * objSing.Order
            End If

        Next
        objComSum.Modulo *= ctek.modulo
        objComSum.Angulo += ctek.angulo

        ' Kept in polar form, so the angle is the summed phase.
        Return New ComplexUndefinied(objComSum)
    End Function

    ''' <summary>
    ''' Wraps the rectangular input, evaluates it, and hands the result back in rectangular
    ''' form.
    ''' </summary>
    Public Function Calc(ByVal s As MineLin.ComplexBinomical) As MineLin.ComplexBinomical Implements MineLin.ICalcB.Calc
        Return Calc(New ComplexUndefinied(s)).binomical
    End Function

#End Region


End Class
