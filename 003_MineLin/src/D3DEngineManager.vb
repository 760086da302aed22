Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Joins a window to the renderer: creates a windowed Direct3D device with a depth buffer on a
''' control, hands it to the visor, feeds the visor the mouse while a button is held on that
''' control, and presents each frame the visor draws.
''' </summary>
Public Class D3DEngineManager
    Public Event SendMessage(ByVal sender As Object, ByVal message As String)
    Public ShowInitializeMessage As Boolean = True

    Private intDevice As Device
    Private objVisor3D As D3DVisor3DBaseWithImplements
    Private WithEvents objRenderTarget As Control
    Private intState As EngineState = EngineState.ENotInitilized
    Private intFrames As Integer
    Private intStatsStart As DateTime

    ''' <summary>
    ''' Creates the device on target and binds the visor to it. A visor that already had its data
    ''' keeps it: its buffers are made again on the new device. Returns False, with a message,
    ''' when no device can be made.
    ''' </summary>
    Public Function CreateNewGraphics(ByVal target As Control, ByVal objVisor As D3DVisor3DBaseWithImplements) As Boolean
        intState = EngineState.EInitializing
        Dim presentParams As New PresentParameters
        presentParams.Windowed = True
        presentParams.SwapEffect = SwapEffect.Discard
        presentParams.EnableAutoDepthStencil = True
        presentParams.AutoDepthStencilFormat = DepthFormat.D16
        Try
            intDevice = New Device(0, DeviceType.Hardware, target, CreateFlags.SoftwareVertexProcessing, presentParams)
        Catch ex As Exception
            intState = EngineState.EError
            RaiseEvent SendMessage(Me, New NoCompatibleDevicesException().Message)
            Return False
        End Try
        objRenderTarget = target
        objVisor3D = objVisor
        Dim hadData As Boolean = objVisor3D.EngineState = EEngineState.EReady
        objVisor3D.InitializeDeviceObjects(intDevice)
        objVisor3D.RestoreDeviceObjects()
        If hadData Then
            objVisor3D.EngineState = EEngineState.EReady
            objVisor3D.InitializeVertex()
            objVisor3D.RedrawAll()
        End If
        objVisor3D.DeviceStats = "HAL, software vertex processing, D16 depth: " & target.Width & "x" & target.Height
        intFrames = 0
        intStatsStart = DateTime.Now
        intState = EngineState.ERunning
        If ShowInitializeMessage Then RaiseEvent SendMessage(Me, "Direct3D device created on " & target.Name)
        Return True
    End Function

    ''' <summary>
    ''' One pass of the program's loop: the visor draws its scene and the device presents it.
    ''' FrameStats gives the frames per second of the last second.
    ''' </summary>
    Public Sub Refresh()
        If intState <> EngineState.ERunning Then Exit Sub
        objVisor3D.Refresh()
        intDevice.Present()
        intFrames += 1
        Dim elapsed As Double = (DateTime.Now - intStatsStart).TotalSeconds
        If elapsed >= 1 Then
            objVisor3D.FrameStats = Format(intFrames / elapsed, "0.00") & " fps"
            intFrames = 0
            intStatsStart = DateTime.Now
        End If
    End Sub

    Public Sub GotoIdleMode()
        intState = EngineState.EIdle
    End Sub

    Private Sub OnRenderTargetMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles objRenderTarget.MouseMove
        If e.Button <> MouseButtons.None Then objVisor3D.MousePosition = e.Location
    End Sub
End Class
