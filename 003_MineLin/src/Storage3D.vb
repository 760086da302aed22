''' <summary>
''' Adds the sub-graph and graph-type fields and a family of Reset overloads for 3D storages. The
''' overloads set ranges, then point counts, then call the parameterless Reset, which clears both
''' value scales and marks the condition ready. The constructor runs that Reset and starts in
''' complex graph mode.
''' </summary>
Public MustInherit Class Storage3D
    Inherits Storage3DBase
#Region "Declaraciones de variables protegidas"
    Protected TypeOfSubGraph As SubGraphType
    Protected TypeOfGraph As GraphType

#End Region

#Region "Declaraciones de variables privadas"
#End Region

#Region "Constructor y destructor"
    Public Sub New()
        MyBase.New()
        Reset()
        TypeOfGraph = GraphType.Complex
    End Sub
#End Region

#Region "componentes añadidos a la interfaz privada"

#Region "Metodos privados añadidos a la interfaz"
#End Region

#End Region

#Region "Componentes añadidos a la interfaz pública"

#Region "Metodos public añadidos a la interfaz"
    Protected Sub Reset()
        intScaleReal.Reset()
        intScaleImag.Reset()
        PCondition = TypeOfCondition.CReady
    End Sub

    Public Sub Reset(ByVal Points As Single)
        Reset(Points, Points)
    End Sub

    Public Sub Reset(ByVal PointsX As Single, ByVal PointsY As Single)
        If intScaleX.NumberOfPoints <> PointsX Then intScaleX.NumberOfPoints = PointsX
        If intNumberOfPointsY <> PointsY Then intNumberOfPointsY = PointsY
        ' This call binds to this class's own Reset, because it is not overridable, even when a
        ' derived class shadows Reset.
        Reset()
    End Sub

    Public Sub Reset(ByVal XStart As Single, ByVal XEnd As Single, ByVal YStart As Single, ByVal YEnd As Single, ByVal Points As Single)
        Reset(XStart, XEnd, YStart, YEnd, Points, Points)
    End Sub

    Public Sub Reset(ByVal XStart As Single, ByVal XEnd As Single, ByVal YStart As Single, ByVal YEnd As Single, ByVal PointsX As Single, ByVal PointsY As Single)
        ' The ranges go straight to fields, so these writes raise no data-changed notification
        ' themselves.
        intScaleX.Min = XStart
        intScaleX.Max = XEnd
        intStartY = YStart
        intEndY = YEnd
        Reset(PointsX, PointsY)
    End Sub
#End Region

#End Region

End Class
