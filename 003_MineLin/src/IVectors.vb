#Region "Input Storages Interfaces"
Public Interface IStorageOut
    
    ''' <summary>
    ''' This read-only flag comes paired with OnDataChanged, so callers can either poll it or
    ''' subscribe.
    ''' </summary>
    ReadOnly Property DataChanged() As Boolean
    
    ''' <summary>
    ''' Follows the usual .NET sender and EventArgs shape, so handlers learn that data changed but
    ''' not what changed.
    ''' </summary>
    Event OnDataChanged(ByVal Sender As Object, ByVal e As EventArgs)
    
End Interface

''' <summary>
''' Combines identification, screen, communication and change notification with four scales; only
''' ScaleX is discrete.
''' </summary>
Public Interface IStorage
    Inherits IIdentificable
    Inherits IStorageOut, IScreen, IisComunicable
    ReadOnly Property ScaleX() As BVScaleDiscrete
    ReadOnly Property ScaleY() As BVScale
    ReadOnly Property ScaleR() As BVScale
    ReadOnly Property ScaleI() As BVScale
    Property SubGraphMode() As SubGraphType
    Sub Storage()

End Interface

Public Interface IStorage2DUnd
    Inherits IStorage

    ''' <summary>
    ''' Unlike the 3D variants, the 2D undefined storage also exposes an independent-variable array
    ''' beside its one-dimensional data.
    ''' </summary>
    ReadOnly Property DataArray() As ComplexUndefinied()
    ReadOnly Property IndependientVarArray() As ComplexUndefinied()
End Interface

Public Interface IStorage3DBin
    Inherits IStorage

    ''' <summary>
    ''' The 3D variants differ only in element type; both return two-dimensional arrays.
    ''' </summary>
    ReadOnly Property DataArray() As ComplexBinomical(,)
End Interface

Public Interface IStorage3DUnd
    Inherits IStorage

    ReadOnly Property DataArray() As ComplexUndefinied(,)
End Interface
#End Region


''' <summary>
''' Members have no explicit values, so they are numbered 0, 1 and 2 in order, and reordering them
''' changes any stored number.
''' </summary>
Public Enum EScanType
    Linear
    Logarithmic
    Custom


End Enum
