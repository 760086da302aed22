' Storage contract that also exposes a LaplaceSystemCalc through the read-only Constelation
' property.
#Region "Three dimensional Interfaces definitoions"

#Region "Input array definitions"
Public Interface IStorageSing
    Inherits IStorage
    ReadOnly Property Constelation() As LaplaceSystemCalc
End Interface

#End Region
#End Region
