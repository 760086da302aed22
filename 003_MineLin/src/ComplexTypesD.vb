' Double-precision structures that hold a complex number in binomial or polar form.
#Region "Complex Types"

Public Structure ComplexBinomicalD
    Public Real As Double
    Public Imaginario As Double
End Structure

Public Structure ComplexPolarD
    Public Modulo As Double
    Public Angulo As Double
End Structure

#End Region
