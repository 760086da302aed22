' Contracts for viewers that hold one or several graphs. IVisorBase and ISimpleVisorBase share a
' vertical offset, a scale and Refresh. IMultiVisor adds graph management by GraphId on top of
' ISimpleVisorBase. ID3DVisor defines the Direct3D device set-up and redraw calls.
Imports Microsoft.DirectX.Direct3D

#Region "Visor Base Values"

Public Interface IVisorBase

    Property OffsetY() As Single

    Property ScaleY() As Single
    Sub Refresh()
End Interface

''' <summary>
''' Like IVisorBase but also able to Clear all its content.
''' </summary>
Public Interface ISimpleVisorBase

    Sub Clear()


    Property OffsetY() As Single

    Property ScaleY() As Single


    Sub Refresh()
End Interface

Public Interface IMultiVisor
    Inherits ISimpleVisorBase

    Sub Add(ByVal g As GraphOfVisor2D)

    ''' <summary>
    ''' CurrentGraph selects a graph by integer; GetGraph and the removal methods take a GraphId.
    ''' </summary>
    Property CurrentGraph() As Integer

    ReadOnly Property GraphCount() As Integer

    Default ReadOnly Property GetGraph(ByVal GraphId As Integer) As GraphOfVisor2D

    Function RemoveGraph(ByVal GraphId As Integer) As Boolean

    ''' <summary>
    ''' Overloads the inherited parameterless Clear, so a caller can clear one graph by GraphId or
    ''' everything.
    ''' </summary>
    Overloads Sub Clear(ByVal GraphId As Integer)

    Function RemovePoint(ByVal GraphId As Integer, ByVal VectorIndex As Integer, ByVal Index As Integer) As Boolean

    Function RemoveVector(ByVal GraphId As Integer, ByVal Index As Integer) As Boolean
End Interface

#Region "2D Visor Interfaz Definitions"

''' <summary>
''' Device is the Direct3D device type from the imported namespace; device objects are set up
''' through InitializeDeviceObjects and restored with RestoreDeviceObjects.
''' </summary>
Public Interface ID3DVisor
    Sub InitializeDeviceObjects(ByVal ObjDevice As Device)
    Sub RestoreDeviceObjects()
    Sub InitializeVertex()

    Sub Refresh()
    Sub RedrawAll()

End Interface

''' <summary>
''' Declared Friend, so it is visible only inside this assembly.
''' </summary>
Friend Enum SerialState
    Ready
    Busy
End Enum


#End Region

#End Region
