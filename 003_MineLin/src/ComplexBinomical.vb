''' <summary>
''' Rectangular complex value with a PointDescription label; ToPolar converts it through one
''' BVMathFunctions instance shared by all values.
''' </summary>
Public Structure ComplexBinomical
    Public Real As Single
    Public Imaginario As Single
    Public PointDescription As PointDescriptor
    Private Shared objMath As New BVMathFunctions
    Public Sub New(ByVal newReal As Single, ByVal newImag As Single)
        Real = newReal
        Imaginario = newImag
    End Sub
    Public Function ToPolar() As ComplexPolar
        Return objMath.ComplexBin2Pol(Me)
    End Function
End Structure
