''' <summary>
''' Polar complex value with a PointDescription label; ToBinomical converts it through one
''' BVMathFunctions instance shared by all values.
''' </summary>
Public Structure ComplexPolar
    Public Modulo As Single
    Public Angulo As Single
    Public PointDescription As PointDescriptor
    Private Shared objMath As New BVMathFunctions
    Public Sub New(ByVal newModulo As Single, ByVal newAngulo As Single)
        Modulo = newModulo
        Angulo = newAngulo
    End Sub
    Public Function ToBinomical() As ComplexBinomical
        Return objMath.ComplexPol2Bin(Me)
    End Function
End Structure
