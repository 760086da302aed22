''' <summary>
''' Selects between binomial and polar representation of a complex number.
''' </summary>
Public Enum ETypeOfComplex
    Binomical
    Polar
End Enum
