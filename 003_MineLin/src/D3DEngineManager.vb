Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Joins a window to the renderer: creates a windowed Direct3D device with a depth buffer on a
''' control, hands it to the visor, feeds the visor the mouse while a button is held on that
''' control, and presents each frame the visor draws.
''' </summary>
Public Class D3DEngineManager
    Public Event SendMessage(ByVal sender As Object, ByVal message As String)
    Public ShowInitializeMessage As Boolean = True

    Private device As Device
    Private visor As D3DVisor3DBaseWithImplements
    Private WithEvents renderTarget As Control
    Private state As EngineState = EngineState.ENotInitilized
    Private frames As Integer
    Private statsStart As DateTime

    ''' <summary>
    ''' Creates the device on target and binds the visor to it. A visor that already had its data
    ''' keeps it: its buffers are made again on the new device. Returns False, with a message,
    ''' when no device can be made.
    ''' </summary>
    Public Function CreateNewGraphics(ByVal target As Control, ByVal objVisor As D3DVisor3DBaseWithImplements) As Boolean
        state = EngineState.EInitializing
        Dim presentParams As New PresentParameters
        presentParams.Windowed = True
        presentParams.SwapEffect = SwapEffect.Discard
        presentParams.EnableAutoDepthStencil = True
        presentParams.AutoDepthStencilFormat = DepthFormat.D16
        Try
            device = New Device(0, DeviceType.Hardware, target, CreateFlags.SoftwareVertexProcessing, presentParams)
        Catch ex As Exception
            state = EngineState.EError
            RaiseEvent SendMessage(Me, New NoCompatibleDevicesException().Message)
            Return False
        End Try
        renderTarget = target
        visor = objVisor
        Dim hadData As Boolean = visor.EngineState = EEngineState.EReady
        visor.InitializeDeviceObjects(device)
        visor.RestoreDeviceObjects()
        If hadData Then
            visor.EngineState = EEngineState.EReady
            visor.InitializeVertex()
            visor.RedrawAll()
        End If
        visor.DeviceStats = "HAL, software vertex processing, D16 depth: " & target.Width & "x" & target.Height
        frames = 0
        statsStart = DateTime.Now
        state = EngineState.ERunning
        If ShowInitializeMessage Then RaiseEvent SendMessage(Me, "Direct3D device created on " & target.Name)
        Return True
    End Function

    ''' <summary>
    ''' One pass of the program's loop: the visor draws its scene and the device presents it.
    ''' FrameStats gives the frames per second of the last second.
    ''' </summary>
    Public Sub Refresh()
        If state <> EngineState.ERunning Then Exit Sub
        visor.Refresh()
        device.Present()
        frames += 1
        Dim elapsed As Double = (DateTime.Now - statsStart).TotalSeconds
        If elapsed >= 1 Then
            visor.FrameStats = Format(frames / elapsed, "0.00") & " fps"
            frames = 0
            statsStart = DateTime.Now
        End If
    End Sub

    Public Sub GotoIdleMode()
        state = EngineState.EIdle
    End Sub

    Private Sub OnRenderTargetMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles renderTarget.MouseMove
        If e.Button <> MouseButtons.None Then visor.MousePosition = e.Location
    End Sub
End Class
