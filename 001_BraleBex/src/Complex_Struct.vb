''' <summary>
'''  Complex Number Struct. Representation of Complex Value in terms of Modulus and argument.
''' </summary>
''' <remarks>
''' Structure ComplexPolar representate a Complex number in Polar form.<br></br> 
'''   Other way you can think this number as value=Modulo*Exp(ImUnit*Angulo).
''' </remarks>
Public Structure ComplexPolar
    ''' <summary>
    '''  Modulo angular value (Radius)
    ''' </summary>
    ''' <remarks>
    ''' Modulo Value, isn't limitated. 
    '''  In order to return to Complex Value you must do the next: <br></br>Modulo *Exp(i*Angulo)
    ''' </remarks>
    Dim Modulo As Single
    ''' <summary>
    ''' Angle or  Argument Angular value 
    ''' </summary>
    ''' <remarks>
    '''    Arguments Angular value, Should be in range between [-Pi,Pi] 
    ''' </remarks>
    Dim Angulo As Single
    ''' <summary>
    '''      Identifier of Point characteristics 
    ''' </summary>
    Dim PointDescription As PointDescriptor
End Structure
''' <summary>
''' Structure for Complex Number representation.
''' </summary>
''' <remarks>
''' Structure ComplexBinomical represent a Complex number in Binomial form<br></br> 
'''   Other way you must think this number as value=Real + i* Imaginario.
''' </remarks>
Public Structure ComplexBinomical
    ''' <summary>
    ''' Real part of Complex Value 
    ''' </summary>
    ''' <remarks>
    '''   Real part of some complex value
    ''' </remarks>
    Public Real As Single
    ''' <summary>
    '''    Imaginary Part of Complex Value, The word Imaginary should be thinking that means.
    ''' </summary>
    ''' <remarks>
    ''' The word from Imaginary is sometimes confuse, therefore think in this definite valued.
    ''' </remarks>
    Public Imaginario As Single
    ''' <summary>
    '''      Identify the Point description 
    ''' </summary>
    ''' <remarks> 
    ''' Identify the Point description. This Value identify the point behaviour in some kind of 
    '''      consideration. Normally the Normal definition, it's consider as Finite normal point  
    ''' </remarks>
    Public PointDescription As PointDescriptor
End Structure
''' <summary>
''' Dim fields in a Structure are Public. This double form carries no PointDescription.
''' </summary>
Public Structure ComplexPolarD
    Dim Modulo As Double
    Dim Angulo As Double
End Structure
''' <summary>
''' Unlike ComplexBinomical, no point classification travels with this value.
''' </summary>
Public Structure ComplexBinomicalD
    Public Real As Double
    Public Imaginario As Double
End Structure

''' <summary>
''' Only Warning has an explicit value. So ENone is 0 and NoError is 1, and the two are
''' different codes. The errors then run from EUnknownError at 3 to EUndeterminate at 10. Adding
''' a member before the end shifts every later code.
''' </summary>
Public Enum TypeOfMathError As Integer
    ENone
    NoError
    Warning = 2
    EUnknownError
    EOverFlow
    ENoImplemented
    EDividedForZero
    ECantBeNegative
    EThisIsLowerValue
    EThisIsBiggerValue
    EUndeterminate
End Enum
''' <summary>
''' Each value is set explicitly, so reordering members keeps the stored codes. pNormal is 0,
''' which a new structure's PointDescription field holds by default.
''' </summary>
Public Enum PointDescriptor As Integer
    pNormal = 0
    pPolo = 1
    pCero = 2
    pIndeterminated = 3
    pUnknow = 4
    pAngleRZeroIZero = 5
    pZeroExpZero = 6
    pOverflow = 7
    pBranch = 8
End Enum
