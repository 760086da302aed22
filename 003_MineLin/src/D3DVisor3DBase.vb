' Holds the shared state and setup for a Direct3D 3D graph viewer: an abstract base keeps the
' device, vertex buffers and change flags, and an abstract subclass implements the viewer
' interfaces on top of it. The constructor fills in default angles, scales, camera position,
' colors and flags. InitializeDeviceObjects must be given a device before RestoreDeviceObjects
' runs, because the latter sets render states on it and then moves EngineState to
' waiting-for-data. Rotation is kept in radians in xAngle and yAngle. It is set from degrees
' through XRotation and YRotation, or stepped from mouse moves by RotatePlane. Drawing and the
' scale properties are MustOverride and are left to subclasses.
#Region " Declarations "

Option Explicit On 
Imports System.Math
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports BVD3DBase
#End Region

#Region " Classes "

Public MustInherit Class D3DVisor3DBase
    '***************************************
    'D3DVisor3DBase
    'Uses
    'Microsoft.DirectX.Direct3D
    'Microsoft.DirectX.Direct3DX  'Now is not necessary
    '***************************************
    Protected intDevice As Microsoft.DirectX.Direct3D.Device
    Protected vertexBufferValue As Microsoft.DirectX.Direct3D.VertexBuffer
    Protected vertexBufferAxis As Microsoft.DirectX.Direct3D.VertexBuffer


    Protected blnAutoUpdate, blnAutoResize As Boolean
    Protected blnUseExternalData As Boolean
    Protected blnExternalDataChanged As Boolean
    ''' <summary>
    ''' The constructor sets this and blnGraphTypeChanged to True, so the first draw starts with
    ''' both marked as changed.
    ''' </summary>
    Protected blnScaleChanged As Boolean
    Protected blnGraphTypeChanged As Boolean
    Protected blnSubGraphTypeChanged As Boolean
    Protected blnResetOldScale As Boolean 'Used to reset old scale values
    Protected blnExternalScaleSeted As Boolean

    ''' <summary>
    ''' Picks the Z-axis label in SetUpScaleAndAxisLabels; the constructor starts it at TReal.
    ''' </summary>
    Protected TypeOfSubGraph As SubGraphType
End Class

Partial Public MustInherit Class D3DVisor3DBaseWithImplements
    '***************************************************************
    'D3DVisor3DBaseWithImplements
    'This class has the implements methods that are need it
    'to one ever can be have all visor functions of D3DVisor.ocx
    '***************************************************************
    Inherits D3DVisor3DBase
    Implements ID3DVisor, IVisor3D


#Region " Declarations "

    ''' <summary>
    ''' Bitmap names handed to RGBFunctions: the default is loaded by the constructor and whenever
    ''' angle coloring is turned off, the angle file only while ShowAngleColor is True.
    ''' </summary>
    Public Const ColorFileDefault As String = "ColorEscale.bmp"
    Public Const ColorFileAngleDefault As String = "ColorAngle.bmp"

    Protected drawingFont As GraphicsFont 'Fuente propia de dibujar sobre 
    Protected AxisValuesFont As GraphicsFont
    Public BVArrayColor As BVSystemColors

    Protected objRGBValue As RGBFunctions

    Friend Property ImageColorMode() As GraphColorMode
        Get
            Return intGraphColorMode
        End Get
        Set(ByVal Value As GraphColorMode)
            intGraphColorMode = Value
            SetDefaultColors()
        End Set
    End Property

    Protected intGraphColorMode As GraphColorMode
    Protected mathObject As BVMathFunctions


    Protected indexBuffer As IndexBuffer
    Protected indices As Integer()

    Protected objectXLabel As Matrix
    Protected objectYLabel As Matrix
    Protected objectZLabel As Matrix

#End Region

    ''' <summary>
    ''' Abstract drawing entry points; the ColorGradient setter calls RedrawAll right away, so a
    ''' subclass must tolerate that call at any time.
    ''' </summary>
    Public MustOverride Sub RedrawAll() Implements ID3DVisor.RedrawAll
    Public MustOverride Sub Refresh() Implements ID3DVisor.Refresh, IVisorBase.Refresh
    Public MustOverride Sub InitializeVertex() Implements ID3DVisor.InitializeVertex

    Public MustOverride Property ScaleGral() As Single Implements IVisor3D.ScaleGral
    Public MustOverride Property ScaleX() As Single Implements IVisor3D.ScaleX
    Public MustOverride Property OffsetY() As Single Implements IVisorBase.OffsetY
    Public MustOverride Property ScaleY() As Single Implements IVisorBase.ScaleY

    'Engine States
    Public EngineState As EEngineState = EEngineState.EInicializing

    Protected objScale As BVScale

    Public Property ResetScale() As Boolean
        Get
            Return blnResetOldScale
        End Get
        Set(ByVal Value As Boolean)
            blnResetOldScale = Value
        End Set
    End Property

    Public WriteOnly Property Scale() As BVScale
        Set(ByVal Value As BVScale)
            If Value Is Nothing Then
                blnExternalScaleSeted = False
            Else
                objScale = Value
                blnExternalScaleSeted = True
            End If
        End Set
    End Property

    Public Property XRotation() As Integer
        Get
            ' Converts the stored radian angle to degrees and casts it to Integer, so fractional
            ' degrees are rounded away on read.
            Return CType(mathObject.Rad2Degree(xAngle, False), Integer)
        End Get
        Set(ByVal Value As Integer)
            ' While rotation is disabled, the assignment is silently ignored; otherwise the degree
            ' value is first passed through ShrinkAngleDegree, then stored in radians.
            If EnableRotation Then
                xAngle = mathObject.Degree2Rad(mathObject.ShrinkAngleDegree(Value, False), False)
            End If
        End Set
    End Property

    Public Property YRotation() As Integer
        Get
            Return CType(mathObject.Rad2Degree(yAngle, False), Integer)
        End Get
        Set(ByVal Value As Integer)
            If EnableRotation Then
                yAngle = mathObject.Degree2Rad(mathObject.ShrinkAngleDegree(Value, False), False)
            End If
        End Set
    End Property


    Protected EnableRotation As Boolean
    Protected EnableMouseRotation As Boolean
    Protected TypeOfGraph As GraphType

    Public Sub New()
        mathObject = New BVMathFunctions
        AxisValuesFont = New GraphicsFont("Arial", FontStyle.Bold, 10)
        drawingFont = New GraphicsFont("Arial", FontStyle.Bold)
        Vector3Tmp = New Vector3(0.0F, 0.0F, 0.0F)
        Vector3Angle = New Vector3(0.0F, 0.0F, 0.0F)
        BVArrayColor = New BVSystemColors(BVSisColorType.S3D)
        objectXLabel = New Matrix
        objectYLabel = New Matrix
        objectZLabel = New Matrix
        objXYFactor = New clsXYFactor
        objRGBValue = New RGBFunctions(ColorFileDefault)
        TypeOfGraph = GraphType.Complex
        TypeOfSubGraph = SubGraphType.TReal
        ShowStats = True
        ' Initial view angles in radians; in the ×50 units that RotatePlane works in, these are 14
        ' and -38.5.
        xAngle = 0.28F
        yAngle = -0.77F
        EnableMouseRotation = True
        EnableRotation = True
        ' The field is assigned directly and SetDefaultColors is called explicitly, which matches
        ' what the ImageColorMode setter would do.
        intGraphColorMode = GraphColorMode.CScreen
        SetDefaultColors()
        blnScaleChanged = True
        blnGraphTypeChanged = True
        blnUseExternalData = False
        blnAutoResize = True
        blnShowAxis = True
        blnShowAngleColor = False
        blnPlaneXYProportional = False
        blnResetOldScale = True
        AxisLenght = 50
        MaxBufferValue = 40
        MinBufferValue = 0
        intPlaneXYZScale = 0.3F
        intXScale = 1.0F
        intYScale = 1.0F
        intGrlAxisZScale = 1.0F
        cameraPosX = 0
        cameraPosY = 0
        ' The camera starts 70 units back along negative Z from the origin.
        cameraPosZ = -70
        vertexBufferValue = Nothing
        vertexBufferAxis = Nothing
        ' The initial X and Y range is -10 to 10 on both axes.
        objXYFactor.Reset(-10, 10, -10, 10)
    End Sub

#Region " Semi-generic drawing code "

    Protected ShowStats As Boolean
    Public DeviceStats As String
    Public FrameStats As String
    Public CustomMessage As String

    Protected Vector3Angle As Microsoft.DirectX.Vector3

    Public MousePosition As Point
    Protected MouseOldPosition As Point

    Protected xAngle As Single
    Protected yAngle As Single
    Protected zAngle As Single

    Public Sub InitializeDeviceObjects(ByVal ObjDevice As Device) Implements ID3DVisor.InitializeDeviceObjects
        ' The device is kept for later render-state calls and handed to both fonts, so this must
        ' run before RestoreDeviceObjects, which dereferences intDevice.
        intDevice = ObjDevice
        drawingFont.InitializeDeviceObjects(intDevice)
        AxisValuesFont.InitializeDeviceObjects(intDevice)
    End Sub

    Public Sub RestoreDeviceObjects() Implements ID3DVisor.RestoreDeviceObjects
        ' Culling is off, so both faces of the surface are drawn. The depth buffer is on so nearer
        ' parts hide farther ones, and lighting is off so no lighting pass is applied.
        intDevice.RenderState.CullMode = Cull.None
        intDevice.RenderState.ZBufferEnable = True
        intDevice.RenderState.Lighting = False
        EngineState = EEngineState.EWaitingForData
    End Sub
#End Region

#Region " Drawing helper routines "

    Protected blnPlaneXYProportional As Boolean
    Protected blnShowAngleColor As Boolean
    Public Property ShowAngleColor() As Boolean
        Get
            Return blnShowAngleColor
        End Get
        Set(ByVal Value As Boolean)
            blnShowAngleColor = Value
            If Value Then
                ' Only the color file is reloaded here; unlike ColorGradient, no redraw is
                ' triggered.
                objRGBValue.loadFileColor(ColorFileAngleDefault)
            Else
                objRGBValue.loadFileColor(ColorFileDefault)
            End If
        End Set
    End Property

    Protected intPlaneXYZScale, intXScale, intYScale, intGrlAxisZScale As Single
    Protected intYOffset As Single
    Protected objXYFactor As clsXYFactor

    Protected MaxBufferValue As Integer
    Protected MinBufferValue As Integer
    Protected vert_size As Integer
    Protected blnShowAxis As Boolean
    Protected LblXAxis As String
    Protected LblYAxis As String
    Protected LblZAxis As String
    Protected AxisLenght As Integer
    Protected LabelRadio As Single
    Protected LabelRadioY As Single
    Protected XAxisLenght As Integer
    Protected YAxisLenght As Integer
    Protected ZAxisLenght As Integer
    Protected Vector3Tmp As Microsoft.DirectX.Vector3
    Protected cameraPosX As Integer
    Protected cameraPosY As Integer
    Protected cameraPosZ As Integer

    Public Property ColorGradient() As EColorGradient
        Get
            Return objRGBValue.ColorGradient
        End Get
        Set(ByVal Value As EColorGradient)
            objRGBValue.ColorGradient = Value
            RedrawAll()
        End Set
    End Property
    ' Rotates the plane following the mouse movement
    Protected Sub RotatePlane()
        ' Angles are handled in units of 1/50 radian, so each step of 1 changes the angle by 0.02
        ' rad. Each call moves at most one step per axis, however far the mouse travelled.
        ' Example: xAngle 0.28 becomes 14, a leftward move makes it 15, and xAngle becomes 0.30.
        If Me.EnableRotation Then
            If EnableMouseRotation Then
                ' The drag steps on from the current view, whatever set it.
                Vector3Angle = New Vector3(xAngle * 50.0F, yAngle * 50.0F, 0.0F)
                ' If X did not move, the X angle and its stored mouse position stay untouched; the
                ' same holds for Y below.
                If MousePosition.X <> MouseOldPosition.X Then
                    If MousePosition.X < MouseOldPosition.X Then
                        ' X wraps around: past 157 units (about π radians) it jumps to -157, and
                        ' the reverse happens at the other end.
                        If Vector3Angle.X < 157.0F Then
                            Vector3Angle.X += 1.0F
                        Else
                            Vector3Angle.X = -157.0F
                        End If
                    ElseIf MousePosition.X > MouseOldPosition.X Then
                        If Vector3Angle.X > -157.0F Then
                            Vector3Angle.X -= 1.0F
                        Else
                            Vector3Angle.X = 157.0F
                        End If
                    End If
                    Me.xAngle = Vector3Angle.X / 50.0F
                    MouseOldPosition.X = MousePosition.X
                End If
                If MousePosition.Y <> MouseOldPosition.Y Then
                    ' Y only clamps at ±157 with no wrap, so at a limit the angle stays put while
                    ' the old mouse position is still updated.
                    If MousePosition.Y < MouseOldPosition.Y Then
                        If Vector3Angle.Y < 157.0F Then
                            Vector3Angle.Y += 1.0F
                        End If
                    ElseIf MousePosition.Y > MouseOldPosition.Y Then
                        If Vector3Angle.Y > -157.0F Then
                            Vector3Angle.Y -= 1.0F
                        End If
                    End If
                    MouseOldPosition.Y = MousePosition.Y
                    Me.yAngle = Vector3Angle.Y / 50.0F
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets a Tomato material for both diffuse and ambient, plus white ambient light. The material
    ''' only affects output while device lighting is on, which RestoreDeviceObjects turns off.
    ''' </summary>
    Protected Sub SetupLights()
        Dim objMaterial As New Material
        Dim clrDiffuse As System.Drawing.Color

        clrDiffuse = Color.Tomato
        objMaterial.Diffuse = clrDiffuse
        objMaterial.Ambient = clrDiffuse

        intDevice.Material = objMaterial

        intDevice.RenderState.Ambient = System.Drawing.Color.White
    End Sub

#End Region

#Region " Axis labels "

    ''' <summary>
    ''' The X label is always "x". The Y label follows TypeOfGraph ("y" for two variables, "jy" for
    ''' complex), and the Z label follows TypeOfSubGraph.
    ''' </summary>
    Protected Sub SetUpScaleAndAxisLabels()
        'Prepare ScaleAxis Text
        LblXAxis = "x"

        If TypeOfGraph = GraphType.TwoVariablesXY Then
            LblYAxis = "y"
        ElseIf TypeOfGraph = GraphType.Complex Then
            LblYAxis = "jy"
        Else 'Not used values
            ' Halts in an attached debugger and leaves LblYAxis as it was before.
            Debugger.Break()
        End If

        If TypeOfSubGraph = SubGraphType.TReal Then
            LblZAxis = "Re(z)"
        ElseIf TypeOfSubGraph = SubGraphType.TImag Then
            LblZAxis = "Im(z)"
        Else 'Not used values
            If TypeOfSubGraph = SubGraphType.TModule Then
                LblZAxis = "|z|"
            Else
                ' Any sub-graph type other than TReal, TImag or TModule ends up labelled "Arg(z)".
                LblZAxis = "Arg(z)"
            End If
        End If
    End Sub

#End Region

End Class

#End Region
