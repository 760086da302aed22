''' <summary>
''' Holds the y range and y point count for 3D storages; the x side lives in the inherited
''' intScaleX. Setting StartY or EndY through the properties calls RaiseDataChanged, while writing
''' the fields directly does not. The constructor sets a 50 by 50 grid over -10..10 on both axes and
''' leaves it not ready.
''' </summary>
Public MustInherit Class Storage3DBase
    Inherits StorageBase
#Region "Declaraciones de variables privadas"
    'protected white squares for can be acces from derived classes
    Protected intStartY As Single
    Protected intEndY As Single
    Protected intNumberOfPointsY As Int16
#End Region

#Region "Componentes añadidos a la interfaz publica"
    Public Property StartY() As Single
        Get
            Return intStartY
        End Get
        Set(ByVal Value As Single)
            intStartY = Value
            RaiseDataChanged()
        End Set
    End Property

    Property EndY() As Single
        Get
            Return intEndY
        End Get
        Set(ByVal Value As Single)
            intEndY = Value
            RaiseDataChanged()
        End Set
    End Property

    Public ReadOnly Property DY() As Single
        Get
            Return intEndY - intStartY
        End Get
    End Property

    ReadOnly Property CenterY() As Single
        Get
            ' Half of the span rather than the midpoint: -10..10 gives 10, and 0..10 gives 5.
            Return 0.5 * (intEndY - intStartY)
        End Get
    End Property
#End Region

#Region "constructor y destructor"
    Public Sub New()
        MyBase.New()
        intScaleImag = New BVScale
        intScaleX.Min = -10
        intScaleX.Max = 10
        intStartY = -10
        intEndY = 10
        intScaleX.NumberOfPoints = 50
        intNumberOfPointsY = 50
        intScaleImag.Reset()
        ' Stays not ready until a derived class's Reset sets CReady.
        PCondition = TypeOfCondition.CNotReady
    End Sub
#End Region
End Class
