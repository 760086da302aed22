' Contracts for 3D viewers. IVisor3D adds X and general scale factors to the base viewer's Y
' offset and scale. The two variants feed a two-dimensional complex array, either undefined-form
' or binomial, whole or one vector at a time through InsertVector.
#Region "Visor XY Interface definitoion"

#Region "Visor xy base implementation"

Public Interface IVisor3D
    Inherits IVisorBase

    Property ScaleX() As Single
    Property ScaleGral() As Single
End Interface

''' <summary>
''' This variant can also take its data from an IStorage source, which the binomial variant below
''' cannot.
''' </summary>
Public Interface IVisor3DComplexU
    Inherits IVisor3D
    WriteOnly Property InputArray() As ComplexUndefinied(,)
    Sub InsertVector(ByVal Index As Integer, ByVal vector() As ComplexUndefinied, ByVal IntoRow As Boolean)

    WriteOnly Property InputStorage() As IStorage

End Interface

#End Region
#End Region

#Region "Visor3D Interfaces Binomical Complexes"
''' <summary>
''' Unlike the undefined-form variant, this one also has a two-index default setter for single
''' cells.
''' </summary>
Public Interface IVisor3DB
    Inherits IVisor3D
    WriteOnly Property InputArray() As ComplexBinomical(,)

    Default WriteOnly Property Input(ByVal IndexX As Integer, ByVal IndexY As Integer) As ComplexBinomical


    Sub InsertVector(ByVal Index As Integer, ByVal vector() As ComplexBinomical, ByVal IntoRow As Boolean)
End Interface


#End Region
