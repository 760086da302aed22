Imports System.Math

''' <summary>
''' A pole or zero with its complex value, its order (at least 1) and a gain K.
''' </summary>
Public Class Singularity
    Implements System.ICloneable
    ''' <summary>
    ''' Real, Imaginary, Modulo, Angle, Binomic and Polar all read and write members of this one
    ''' object, so they are views of a single value.
    ''' </summary>
    Protected intSingValue As ComplexUndefinied
    ''' <summary>
    ''' Kept positive by the Order setter. It can still be 0 when the four-argument constructors
    ''' receive a non-positive order.
    ''' </summary>
    Protected intOrder As Integer
    ''' <summary>
    ''' A public field with no checks. The constructors set it to Polo, or to Zero when IsPole is
    ''' False.
    ''' </summary>
    Public SingularitieType As SingType
    ''' <summary>
    ''' The gain. It is 0 + 0i after every constructor and is set only through K.
    ''' </summary>
    Protected intK As ComplexUndefinied
    Public Property K() As ComplexUndefinied
        Get
            Return intK
        End Get
        Set(ByVal Value As ComplexUndefinied)
            intK = Value
        End Set
    End Property
    Public Property SingValue() As ComplexUndefinied
        Get
            Return intSingValue
        End Get
        Set(ByVal Value As ComplexUndefinied)
            intSingValue = Value
        End Set
    End Property
    Public Property Order() As Integer
        Get
            Return intOrder
        End Get
        Set(ByVal Value As Integer)
            ' Only positive orders are accepted. Zero or negative values leave the order
            ' unchanged.
            If Value > 0 Then
                intOrder = Value
            Else
                ' Pauses an attached debugger before leaving the old value in place.
                System.Diagnostics.Debugger.Break()
            End If
        End Set
    End Property
    Public Property Real() As Single
        Get
            Return intSingValue.real
        End Get
        Set(ByVal Value As Single)
            intSingValue.real = Value
        End Set
    End Property
    Public Property Imaginary() As Single
        Get
            Return intSingValue.imaginario
        End Get
        Set(ByVal Value As Single)
            intSingValue.imaginario = Value
        End Set
    End Property
    Public Property Modulo() As Single
        Get
            Return intSingValue.modulo
        End Get
        Set(ByVal Value As Single)
            intSingValue.modulo = Value
        End Set
    End Property
    Public Property Angle() As Single
        Get
            Return intSingValue.angulo
        End Get
        Set(ByVal Value As Single)
            intSingValue.angulo = Value
        End Set
    End Property
    Public Property Binomic() As ComplexBinomical
        Get
            Return intSingValue.binomical
        End Get
        Set(ByVal Value As ComplexBinomical)
            intSingValue.binomical = Value
        End Set
    End Property
    Public Property Polar() As ComplexPolar
        Get
            Return intSingValue.polar
        End Get
        Set(ByVal Value As ComplexPolar)
            intSingValue.polar = Value
        End Set
    End Property

    ''' <summary>
    ''' The value comes from the parameterless ComplexUndefinied constructor.
    ''' </summary>
    Public Sub New()
        intSingValue = New ComplexUndefinied
        intOrder = 1
        SingularitieType = SingType.Polo
        ' The shorter constructors make a first-order pole with K = 0 + 0i.
        intK = New ComplexUndefinied(0, 0)
    End Sub

    ''' <summary>
    ''' For example, New Singularity(-2, 1) gives a first-order pole at -2 + 1i.
    ''' </summary>
    Public Sub New(ByVal Real As Single, ByVal Imaginary As Single)
        intSingValue = New ComplexUndefinied(Real, Imaginary)
        intOrder = 1
        SingularitieType = SingType.Polo
        intK = New ComplexUndefinied(0, 0)
    End Sub

    Public Sub New(ByVal Value As ComplexUndefinied)
        ' The given object is stored as is.
        intSingValue = Value
        intOrder = 1
        SingularitieType = SingType.Polo
        intK = New ComplexUndefinied(0, 0)
    End Sub
    Public Sub New(ByVal Value As ComplexUndefinied, ByVal order As Integer, ByVal IsPole As Boolean)
        intSingValue = Value
        ' Assigned through the property so the positivity rule applies. A non-positive order
        ' leaves intOrder at its default 0.
        Me.Order = order
        ' True makes a Polo and False makes a Zero.
        If IsPole Then
            SingularitieType = SingType.Polo
        Else
            SingularitieType = SingType.Zero
        End If
        intK = New ComplexUndefinied(0, 0)
    End Sub
    Public Sub New(ByVal Real As Single, ByVal Imaginary As Single, ByVal order As Integer, ByVal IsPole As Boolean)
        ' Builds its value from the real and imaginary parts, then follows the same order and type
        ' rules as the constructor above.
        intSingValue = New ComplexUndefinied(Real, Imaginary)
        Me.Order = order
        If IsPole Then
            SingularitieType = SingType.Polo
        Else
            SingularitieType = SingType.Zero
        End If
        intK = New ComplexUndefinied(0, 0)
    End Sub
    ''' <summary>
    ''' The value, order and type are carried over. The order goes through the Order setter again,
    ''' so an order of 0 breaks into the debugger and the clone also keeps 0.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' K is not passed, so the clone gets K = 0 + 0i.
        Return New Singularity(Me.intSingValue, Me.intOrder, SingularitieType = SingType.Polo)
    End Function
End Class
