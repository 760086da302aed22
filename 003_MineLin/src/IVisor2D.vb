' Write-only contracts for 2D viewers. One takes undefined-form complexes and the other binomial
' complexes, each as a whole vector, a single indexed element or an IStorage source.
#Region "Visor XY Interface definitoion"

#Region "Visor2D Interfaces Undefinied Complexes"
Public Interface IVisor2DComplexU
    Inherits IVisorBase
    WriteOnly Property InputVector() As ComplexUndefinied()
    ''' <summary>
    ''' The default indexer only sets one element by Index; nothing can be read back through this
    ''' interface.
    ''' </summary>
    Default WriteOnly Property Input(ByVal Index As Integer) As ComplexUndefinied
    WriteOnly Property InputStorage() As IStorage


End Interface

#End Region

#End Region

#Region "Visor for Complexes Implementation"

#Region "Visor2D Interfaces Binomical Complexes"
Public Interface IVisor2DComplexB
    Inherits IVisorBase
    WriteOnly Property InputVector() As ComplexBinomical()
    Default WriteOnly Property Input(ByVal Index As Integer) As ComplexBinomical


    WriteOnly Property InputStorage() As IStorage
End Interface
#End Region

#End Region
