Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports BVD3DBase

Public Class D3DVisor3DU
    'Z is the range, X and Y are domain
    '(mayo 2009)los vertices van donde el valor de Z es negativo
    '(mayo 2009) No Sigma la formula inv: sen(x) dado sen(x) solo me da soluciones entre 1 y -1
    '(mayo 2009) No Sigma la formula para el modulo de un complejo, sale de Pitagoras y toma valores entre 0 y infinito
    '(mayo 2009) No se respeta intensidad de color minima por estar saturado como el Google cuando se busca la A (mayuscula)
    Inherits D3DVisor3DBaseWithImplements
    Implements IVisor3DComplexU, IisComunicable
#Region "Atributos"
    Protected points(,) As ComplexUndefinied
    ''' <summary>
    ''' No storage has been loaded yet, so the first InputStorage with an Id other than -1 always
    ''' loads.
    ''' </summary>
    Protected CurrentObjectId As Int32 = -1

    Public Event SendMessage(ByVal sender As Object, ByVal EventMessage As String) Implements IisComunicable.SendMessage
    Protected WithEvents SU As Storage3DParseU

    Public Event OnInternalScaleChanged()

#End Region 'Fin de Atributos

#Region "Propiedades"
    'Sobrecargo Propiedades que se manejan solamente aqui
#Region "Propiedades Implementadas"
    Public Overrides Property OffsetY() As Single
        Get
            Return intYOffset
        End Get
        Set(ByVal value As Single)
            intYOffset = value
        End Set
    End Property
    Public Overrides Property ScaleGral() As Single
        Get
            Return intPlaneXYZScale
        End Get
        Set(ByVal value As Single)
            ' Zero and negative scales are refused with a message, not an exception. Axes are
            ' rebuilt only on a change because LabelRadio depends on this value.
            If value > 0 Then
                If intPlaneXYZScale <> value Then
                    intPlaneXYZScale = value
                    UpdateAxis()
                End If
            Else
                RaiseEvent SendMessage(Me, "Scale must be grow zero")
            End If
        End Set
    End Property
    Public Overrides Property ScaleX() As Single
        Get
            Return intXScale
        End Get
        Set(ByVal value As Single)
            ' A manual X scale turns AutoScale off so later refreshes do not replace it.
            If value > 0 Then
                If intXScale <> value Then
                    intXScale = value
                    blnScaleChanged = True
                    blnAutoResize = False
                End If
            Else
                RaiseEvent SendMessage(Me, "Scale must be grow zero")
            End If
        End Set
    End Property
    Public Overrides Property ScaleY() As Single
        Get
            Return intYScale
        End Get
        Set(ByVal value As Single)
            If value > 0 Then
                If intYScale <> value Then
                    intYScale = value
                    UpdateAxisY()
                    blnScaleChanged = True
                    blnAutoResize = False
                End If
            Else
                RaiseEvent SendMessage(Me, "Scale must be grow zero")
            End If
        End Set
    End Property
#End Region 'Fin de Propiedades Implementadas
#Region "Propiedades no Implementadas"
    ''' <summary>
    ''' Each single write refreshes values and axes, so filling a grid this way repeats that work
    ''' for every element.
    ''' </summary>
    Public WriteOnly Property Input(ByVal IndexX As Int32, ByVal IndexY As Int32) As ComplexUndefinied
        Set(ByVal Value As ComplexUndefinied)
            points(IndexX, IndexY) = Value
            RefreshInternalValues()
            EngineState = EEngineState.EReady
            UpdateAxis()
        End Set
    End Property

    ''' <summary>
    ''' Local arrays turn off external data. points must be set before RefreshInternalValues, which
    ''' reads them for new extremes when AutoScale is on.
    ''' </summary>
    Public WriteOnly Property InputArray() As ComplexUndefinied(,) Implements IVisor3DComplexU.InputArray
        Set(ByVal Value As ComplexUndefinied(,))
            blnUseExternalData = False
            points = Value
            blnExternalDataChanged = True
            RefreshInternalValues()
            ' Six indices, or two triangles, per cell. An upper bound of 10 in both dimensions
            ' gives 10 * 6 * 10 = 600. InitializeVertex sizes the index buffer and Indices from
            ' this value.
            vert_size = points.GetUpperBound(0) * 6 * points.GetUpperBound(1)
            UpdateAxis()
            EngineState = EEngineState.EReady
        End Set
    End Property

    Public Sub InsertVector(ByVal Index As Int32, ByVal vector() As ComplexUndefinied, ByVal IntoRow As Boolean) Implements IVisor3DComplexU.InsertVector
        'no esta implementado, pues no lo necesito realmete
        Debugger.Break()
        Rem "lo que hay que hacer es dejar a la velocidad en un valor minimo, asi la onda casi no se ve"
        Rem "o quizas conviene que se distribuya en el tiempo a ver cual queda mejor"
        RefreshInternalValues()
        EngineState = EEngineState.EReady
    End Sub

    Public WriteOnly Property InputStorage() As IStorage Implements IVisor3DComplexU.InputStorage
        Set(ByVal Value As IStorage)
            ' CType throws InvalidCastException for any other storage type, so the Else branch is
            ' reached only when Value is Nothing. A storage that is replaced is no longer heard.
            If SU IsNot Nothing AndAlso SU IsNot Value Then RemoveHandler SU.OnDataChanged, AddressOf OnDataChanged
            SU = CType(Value, Storage3DParseU)
            If Not SU Is Nothing Then
                ' Setting the same storage Id again does nothing, so OnDataChanged is attached
                ' once per new Id. Later data arrives through that handler.
                If SU.Id = CurrentObjectId Then
                Else
                    CurrentObjectId = SU.Id
                    blnUseExternalData = True
                    points = SU.DataArray
                    'Scale
                    SU.ScaleY.ScreenMax = MaxBufferValue
                    SU.ScaleY.ScreenMin = MinBufferValue
                    objScale = SU.ScaleY
                    intYScale = objScale.Scale
                    objXYFactor.Reset(SU.StartX, SU.EndX, SU.StartY, SU.EndY)
                    'Subgraph
                    SubGraphMode = SU.SubGraphMode
                    TypeOfGraph = SU.GraphMode
                    'Thus
                    vert_size = points.GetUpperBound(0) * 6 * points.GetUpperBound(1)
                    RefreshInternalValues()
                    UpdateAxis()
                    EngineState = EEngineState.EReady
                    AddHandler SU.OnDataChanged, AddressOf OnDataChanged
                End If
            Else
                Debugger.Break()
                RaiseEvent SendMessage(Me, "No Supported Storage Object")
                Throw New Exception
            End If
        End Set
    End Property

    Public Property SubGraphMode() As SubGraphType
        Get
            Return TypeOfSubGraph
        End Get
        Set(ByVal Value As SubGraphType)
            ' A change redraws only when the engine is ready and AutoUpdate is on. Otherwise the
            ' flag waits for the next RedrawAll.
            If TypeOfSubGraph <> Value Then
                ' A storage computes the part itself, and its OnDataChanged redraws.
                If blnUseExternalData Then SU.SubGraphMode = Value : Exit Property
                TypeOfSubGraph = Value
                blnSubGraphTypeChanged = True
                If EngineState = EEngineState.EReady Then
                    If blnAutoUpdate Then
                        RedrawAll()
                    End If
                End If
            End If
        End Set
    End Property

    Public Property AutoUpdate() As Boolean
        Get
            Return blnAutoUpdate
        End Get
        Set(ByVal Value As Boolean)
            blnAutoUpdate = Value
            ' Extremes are recalculated here only with AutoScale on, data present and a change
            ' pending. Only blnScaleChanged is cleared; the other flags are left for
            ' RefreshInternalValues.
            If blnAutoResize Then
                If EngineState <> EEngineState.EWaitingForData Then
                    If blnSubGraphTypeChanged Or blnScaleChanged Or blnExternalDataChanged Then
                        FindMaxAndMin()
                        intYScale = objScale.Scale
                        blnScaleChanged = False
                    End If
                End If
            End If
        End Set
    End Property

    Public Property AutoScale() As Boolean
        Get
            Return blnAutoResize
        End Get
        Set(ByVal value As Boolean)
            blnAutoResize = value
            If blnAutoResize Then
                If EngineState <> EEngineState.EWaitingForData Then
                    If blnSubGraphTypeChanged Or blnScaleChanged Or blnExternalDataChanged Then
                        FindMaxAndMin()
                        blnScaleChanged = False
                    End If
                    ' The scale fits the data shown, whatever set the scale before.
                    intYScale = objScale.Scale
                    UpdateAxisY()
                End If
            End If
        End Set
    End Property

    'No voy a poner la propiedad AngleX y AngleY EN UN PRIMER MOMENTO 
    Public Property PlaneXYIsProportional() As Boolean
        Get
            Return blnPlaneXYProportional
        End Get
        Set(ByVal value As Boolean)
            blnPlaneXYProportional = value
            ' Ticked, the plane keeps the proportion of the storage's X and Y ranges (YFactor is
            ' their quotient); unticked it is square.
            intGrlAxisZScale = intXScale
            If blnPlaneXYProportional Then intGrlAxisZScale = intXScale / objXYFactor.YFactor
        End Set
    End Property
#End Region 'Fin de Propiedades no Implementadas

#End Region 'Fin de Propiedades

#Region "Constructores"
    Public Sub New()
        MyBase.New()
        ' points is still Nothing here, so the default axis length of 50 applies.
        UpdateAxis()
    End Sub
#End Region 'Fin de Constructores

#Region "Metodos Privados"
    Protected Sub OnDataChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' sender must be a Storage3DParseU; any other type makes CType throw.
        SU = CType(sender, Storage3DParseU)
        If Not SU Is Nothing Then
            ' A formula that does not parse leaves the last surface and its scale as they were.
            If SU.ParseResult <> TypeOfParseError.ParseOk Then Exit Sub
            If blnResetOldScale Then SU.Reset()
            points = SU.DataArray
            blnExternalDataChanged = True
            'Scale
            SU.ScaleY.ScreenMax = MaxBufferValue
            SU.ScaleY.ScreenMin = MinBufferValue
            objScale = SU.ScaleY
            If blnAutoResize Then intYScale = objScale.Scale
            ' The plane's proportion follows the storage's ranges.
            objXYFactor.Reset(SU.StartX, SU.EndX, SU.StartY, SU.EndY) : PlaneXYIsProportional = blnPlaneXYProportional
            'SubGraph
            ' A part change reaches no up-down handler, so the up-downs are told of its scale.
            Dim blnNewPart As Boolean = TypeOfSubGraph <> SU.SubGraphMode
            TypeOfSubGraph = SU.SubGraphMode
            TypeOfGraph = SU.GraphMode
            'Form
            vert_size = points.GetUpperBound(0) * 6 * points.GetUpperBound(1)
            ' The subgraph mode above is written to the field, not the property.
            ' blnSubGraphTypeChanged keeps its value, so ConvertTo runs only if that flag was
            ' already set, and the property's own redraw is not triggered.
            UpdateAxis()
            RedrawAll()
            If blnNewPart Then RaiseEvent OnInternalScaleChanged()
        Else
            Debugger.Break()
            RaiseEvent SendMessage(Me, "no deberia pasar, no se saco el EventHandler!!!")
        End If
    End Sub

    Protected Sub UpdateAxis()

        ' AxisLenght follows the grid size, and LabelRadio is 1.1 times it times ScaleGral, so
        ' labels sit just past the axis ends. An upper bound of 100 with ScaleGral 2 gives 60 and
        ' 132. With no data the length is 50.
        If points Is Nothing Then
            AxisLenght = 50
        Else
            AxisLenght = CInt(0.6 * points.GetUpperBound(0)) 'para poder usar el vertice interno
        End If
        'FDLaberRadio tiene que ser calculado para que siempre se lo vea
        LabelRadio = CSng(1.1 * AxisLenght * intPlaneXYZScale)
        UpdateAxisY()
    End Sub

    Protected Sub UpdateAxisY()
        LabelRadioY = LabelRadio
        ' The vertical axis' half length is AxisLenght / intYScale.
        If Not vertexBufferAxis Is Nothing Then CreateVertexBufferAxis(vertexBufferAxis)
    End Sub
    Private Sub SetMaxMinValues()

        If TypeOfSubGraph = SubGraphType.TReal Or _
            TypeOfSubGraph = SubGraphType.TImag Then
            ' Real and imaginary parts can be negative, so these views get a range centred on
            ' zero. The modulus is never negative and keeps the full MinBufferValue to
            ' MaxBufferValue range.
            objScale.ScreenMax = CSng(MaxBufferValue / 2)
            objScale.ScreenMin = CSng(-MaxBufferValue / 2)
        Else
            objScale.ScreenMax = MaxBufferValue
            objScale.ScreenMin = MinBufferValue
        End If
    End Sub
    Protected Sub RefreshInternalValues()
        'Calculo los datos para el visor segun el tipo de Subgraph, y si se usa data externa o no
        If Not blnUseExternalData Then
            'Cuando se cambia el tipo de Subgraph, o el modo de Scale, etc
            '' si no usamos datos externos
            ''trabajamos sin importar el tipo de SubGraph en un interval definido por defecto
            If objScale Is Nothing Then objScale = New BVScale
            '1. Reset()
            If blnResetOldScale And _
        (blnSubGraphTypeChanged Or _
        blnGraphTypeChanged Or blnScaleChanged Or blnExternalDataChanged) _
    Then
                objScale.Reset()
            End If
            '2. Determinamos los limites del visor

            If blnSubGraphTypeChanged Then
                ' Debe ser definido por el programador
            End If
            '3. Extremes()
            If blnAutoResize And _
        (blnSubGraphTypeChanged Or _
        blnGraphTypeChanged Or blnScaleChanged Or blnExternalDataChanged) Then
                FindMaxAndMin()
            End If
        Else
            ' With external data, only a subgraph change recomputes anything. ConvertTo must run
            ' first because FindMaxAndMin reads the converted points.
            If blnSubGraphTypeChanged Then
                '1. llevamos los valores a su parte correspondiente
                ConvertTo()
                '2. hacemos un reset y obtenemos un nuevo intervalo de la parte que nos interesa
                If blnAutoResize Then
                    objScale.Reset()
                    'busco un intervalo
                    FindMaxAndMin()
                End If
                '3. y asignamos los valores correspondientes
                SetMaxMinValues()
            End If
        End If
        ' The colour map follows the scale's Min and Max and is reset only when something changed.
        ' The flags are then cleared, so the next call does no work until a setter raises one
        ' again.
        If blnSubGraphTypeChanged Or _
        blnGraphTypeChanged Or blnScaleChanged Or blnExternalDataChanged Then
            objRGBValue.Reset(objScale.Min, objScale.Max)
        End If
        blnSubGraphTypeChanged = False
        blnGraphTypeChanged = False
        blnScaleChanged = False
        blnExternalDataChanged = False
    End Sub
    Protected Sub ConvertTo()
        Dim u, v As Int32
        ' Real and imaginary views need binomial form; every other view needs polar form.
        For u = 0 To points.GetUpperBound(0)
            For v = 0 To points.GetUpperBound(1)
                If TypeOfSubGraph = SubGraphType.TReal Then
                    points(u, v).ConvertTo(ETypeOfComplex.Binomical, True)
                ElseIf TypeOfSubGraph = SubGraphType.TImag Then
                    points(u, v).ConvertTo(ETypeOfComplex.Binomical, True)
                ElseIf TypeOfSubGraph = SubGraphType.TModule Then
                    points(u, v).ConvertTo(ETypeOfComplex.Polar, True)
                Else
                    points(u, v).ConvertTo(ETypeOfComplex.Polar, True)
                End If
            Next v
        Next u
    End Sub
    ''' <summary>
    ''' Every point is passed to objScale.StorageMax, then listeners are told the scale changed.
    ''' points must not be Nothing here.
    ''' </summary>
    Protected Sub FindMaxAndMin()
        Dim u, v As Int32
        For u = 0 To points.GetUpperBound(0)
            For v = 0 To points.GetUpperBound(1)
                objScale.StorageMax(points(u, v))
            Next v
        Next u
        RaiseEvent OnInternalScaleChanged()
    End Sub
#End Region 'Fin de Metodos Privados

#Region "Metodos Protegidos Implementados"

#Region "Subs"
    ''' <summary>
    ''' The axis buffer holds six vertices: three line segments, one per axis.
    ''' </summary>
    Public Overrides Sub InitializeVertex()
        vertexBufferAxis = New VertexBuffer(GetType(CustomVertex.PositionColored), 6, intDevice, _
                                       0, _
                                       CustomVertex.PositionColored.Format, _
                                       Pool.Default)

        vertexBufferValue = New VertexBuffer(GetType(CustomVertex.PositionColored), _
                                       (points.GetUpperBound(0) + 1) * (points.GetUpperBound(1) + 1), _
                                       intDevice, _
                                       Usage.WriteOnly, _
                                       CustomVertex.PositionColored.Format, _
                                       Pool.Default)

        indexBuffer = New IndexBuffer(GetType(Int32), vert_size, intDevice, Usage.WriteOnly, Pool.Default)
        ' Indices gets the same vert_size length as the index buffer that SetData copies it into.
        ReDim Indices(vert_size - 1)
    End Sub

    ''' <summary>
    ''' Nothing is built until EngineState is EReady. RefreshInternalValues runs before the buffers
    ''' are filled because vertex colours come from objRGBValue, which it resets to the new scale.
    ''' Buffers are made again whenever the grid size changes.
    ''' </summary>
    Public Overrides Sub RedrawAll()
        If EngineState <> EEngineState.EReady Then Exit Sub
        RefreshInternalValues()
        SetUpScaleAndAxisLabels()
        If vertexBufferAxis Is Nothing OrElse indices.Length <> vert_size Then InitializeVertex()
        CreateVertexBufferAxis(vertexBufferAxis)
        CreateVertexBufferValue(vertexBufferValue)
        CreateIndexBuffer(indexBuffer)
        'reset the changes
        blnGraphTypeChanged = False
        blnSubGraphTypeChanged = False
        blnScaleChanged = False
        blnExternalDataChanged = False
    End Sub
    ''' <summary>
    ''' Requires EngineState EReady and buffers already built by RedrawAll. Axes are drawn first,
    ''' then the surface, then the labels and the 2D text.
    ''' </summary>
    Public Overrides Sub Refresh()
        'http://msdn.microsoft.com/en-us/library/microsoft.directx.direct3d.indexbuffer.setdata.aspx
        If EngineState <> EEngineState.EReady Then Exit Sub
        SetupLights()
        RotatePlane()
        SetupMatrices(New Vector3(xAngle, yAngle, 0))
        ' Clears to the CFunc2 colour, with depth 1 (the far plane) and stencil 0.
        intDevice.Clear(ClearFlags.Target Or ClearFlags.ZBuffer, BVArrayColor(BV2DColors.CFunc2), 1, 0)
        intDevice.BeginScene()

        intDevice.SetStreamSource(0, vertexBufferAxis, 0)
        intDevice.VertexFormat = CustomVertex.PositionColored.Format
        intDevice.DrawPrimitives(PrimitiveType.LineList, 0, 3)

        intDevice.VertexFormat = CustomVertex.PositionColored.Format
        intDevice.SetStreamSource(0, vertexBufferValue, 0, VertexInformation.GetFormatSize(CustomVertex.PositionColored.Format))
        intDevice.RenderState.FillMode = FillMode.Solid
        intDevice.Indices = indexBuffer
        ' The last argument counts triangles: vert_size holds three indices per triangle, so 600
        ' indices draw 200 triangles.
        intDevice.DrawIndexedPrimitives(PrimitiveType.TriangleList, _
                                        0, _
                                        0, _
                                        (points.GetUpperBound(0) + 1) * (points.GetUpperBound(1) + 1), _
                                        0, _
                                        CInt(vert_size / 3))

        'Drawing the Label X
        intDevice.Transform.World = objectXLabel
        drawingFont.Render3DText(LblXAxis, GraphicsFont.RenderFlags.LeftToRight Or GraphicsFont.RenderFlags.TopToBottom Or GraphicsFont.RenderFlags.Center)
        'Drawing the Label Y
        intDevice.Transform.World = objectYLabel
        drawingFont.Render3DText(LblYAxis, GraphicsFont.RenderFlags.LeftToRight Or GraphicsFont.RenderFlags.TopToBottom Or GraphicsFont.RenderFlags.Center)
        'Drawing the Label Z
        intDevice.Transform.World = objectZLabel
        drawingFont.Render3DText(LblZAxis, GraphicsFont.RenderFlags.LeftToRight Or GraphicsFont.RenderFlags.TopToBottom Or GraphicsFont.RenderFlags.Center)

        ' Each text line sits 20 pixels below the previous one, starting at y = 1.
        Dim yTextLocation As Int32 = 1
        If ShowStats Then
            drawingFont.DrawText(2, yTextLocation, BVArrayColor(BV2DColors.CFunc0), FrameStats)
            yTextLocation += 20
            drawingFont.DrawText(2, yTextLocation, BVArrayColor(BV2DColors.CFunc0), DeviceStats)
            yTextLocation += 20
        End If
        If CustomMessage <> "" Then
            drawingFont.DrawText(2, yTextLocation, BVArrayColor(BV2DColors.CFunc1), CustomMessage)
            yTextLocation += 20
        End If
        intDevice.EndScene()
    End Sub
#End Region 'Fin de los Subs

#Region "Functions"
    Protected Sub SetupMatrices(ByVal VectorAngle As Vector3)
        ' Set up the world transformation matrix, translating the grid so that its center lies at the origin.
        Dim objectMatrix As Matrix = Matrix.Translation(-points.GetUpperBound(0) * 0.5!, 0, -points.GetUpperBound(0) * 0.5!)
        ' We apply a scale operation so that we can enlarge the view magnification of the grid.
        Dim factorX As Single = intPlaneXYZScale * intXScale
        Dim factorY As Single = intPlaneXYZScale * intYScale
        Dim factorZ As Single = intPlaneXYZScale * intGrlAxisZScale
        objectMatrix = Matrix.Multiply(objectMatrix, Matrix.Scaling(factorX, factorY, factorZ))
        intDevice.Transform.World = objectMatrix
        ' We are concatenating the translation with scale and rotation matrices to obtain the final transformation matrix.
        ' Setting the World Matrix like this will operate in the order: translate->scale->rotate
        objectMatrix = Matrix.Multiply(objectMatrix, Matrix.RotationAxis(New Vector3(0, 1, 0), VectorAngle.X))
        intDevice.Transform.World = Matrix.Multiply(objectMatrix, Matrix.RotationAxis(New Vector3(1, 0, 0), VectorAngle.Y))

        ' Label positions are points on a sphere of radius LabelRadio, turned by the same two
        ' angles as the grid. With both angles 0, the Y label sits at (0, 0, LabelRadio), the X
        ' label at (LabelRadio, 0, 0) and the Z label on the vertical value axis at (0,
        ' LabelRadioY, 0).
        objectYLabel = Matrix.Translation(CSng(LabelRadio * Math.Sin(VectorAngle.X)), CSng(-LabelRadio * Math.Cos(VectorAngle.X) * Math.Sin(VectorAngle.Y)), CSng(LabelRadio * Math.Cos(VectorAngle.X) * Math.Cos(VectorAngle.Y)))
        objectXLabel = Matrix.Translation(CSng(LabelRadio * Math.Cos(VectorAngle.X)), CSng(LabelRadio * Math.Sin(VectorAngle.X) * Math.Sin(VectorAngle.Y)), CSng(-LabelRadio * Math.Sin(VectorAngle.X) * Math.Cos(VectorAngle.Y)))
        objectZLabel = Matrix.Translation(0, CSng(LabelRadioY * Math.Cos(VectorAngle.Y)), CSng(LabelRadioY * Math.Sin(VectorAngle.Y)))

        ' Set up our view matrix. A view matrix can be defined given an eye point,
        ' a point to lookat, and a direction for which way is up. Here, we set the
        ' eye at the camera position, look at the
        ' origin, and define "up" to be in the y-direction.
        intDevice.Transform.View = Matrix.LookAtLH(New Vector3(CSng(cameraPosX), CSng(cameraPosY), CSng(cameraPosZ)), _
                                    New Vector3(0, 0, 0), New Vector3(0, 1, 0))
        ' Set the projection matrix.
        intDevice.Transform.Projection = Matrix.PerspectiveFovLH(CSng(Math.PI / 4), 1, 1, 100)
    End Sub

    ''' <summary>
    ''' Builds two triangles per grid cell. The row stride is the number of samples in a row,
    ''' the same stride CreateVertexBufferValue uses. With stride 11, the cell at latestU = latestV
    ''' = 1 gets indices 0, 11, 1 and 1, 11, 12 from slot 0, and the next cell along latestU starts
    ''' at slot 6.
    ''' </summary>
    Protected Sub CreateIndexBuffer(ByRef iB As IndexBuffer)
        Dim latestU, latestV As Int32, indexCounter As Int32
        Dim stride As Int32 = points.GetUpperBound(1) + 1
        For latestV = 1 To points.GetUpperBound(0)
            For latestU = 1 To points.GetUpperBound(1)
                indexCounter = 6 * (latestU - 1 + (latestV - 1) * points.GetUpperBound(1))
                ' Indices are Int32, so the 500 x 500 grid that the points up-down allows fits.
                Indices(indexCounter) = CInt((latestV - 1) * stride + (latestU - 1))
                Indices(indexCounter + 1) = CInt((latestV - 0) * stride + (latestU - 1))
                Indices(indexCounter + 2) = CInt((latestV - 1) * stride + (latestU - 0))
                Indices(indexCounter + 3) = CInt((latestV - 1) * stride + (latestU - 0))
                Indices(indexCounter + 4) = CInt((latestV - 0) * stride + (latestU - 1))
                Indices(indexCounter + 5) = CInt((latestV - 0) * stride + (latestU - 0))
            Next latestU
        Next latestV
        iB.SetData(Indices, 0, LockFlags.None)
    End Sub

    Protected Sub CreateVertexBufferAxis(ByRef vb As VertexBuffer)
        Dim vertexBufferData As CustomVertex.PositionColored() = _
     CType(vb.Lock(0, LockFlags.None), CustomVertex.PositionColored())
        Dim x As Int32
        'x es el punto en el cruce de los ejes cartesianos x y
        x = CInt(points.GetUpperBound(0) / 2)
        ' The axes cross at the grid centre. An upper bound of 10 gives x = 5, so the X axis runs
        ' from 5 - AxisLenght to 5 + AxisLenght at depth 5.
        vertexBufferData(0).SetPosition(New Vector3(-AxisLenght + x, 0, x))
        vertexBufferData(0).Color = BVArrayColor.intSisColor(BV2DColors.CFunc3)
        vertexBufferData(1).SetPosition(New Vector3(AxisLenght + x, 0, x))
        vertexBufferData(1).Color = BVArrayColor.intSisColor(BV2DColors.CFunc3)
        vertexBufferData(4).SetPosition(New Vector3(x, 0, -AxisLenght + x))
        vertexBufferData(4).Color = BVArrayColor.intSisColor(BV2DColors.CFunc3)
        vertexBufferData(5).SetPosition(New Vector3(x, 0, AxisLenght + x))
        vertexBufferData(5).Color = BVArrayColor.intSisColor(BV2DColors.CFunc3)
        ' The vertical half length is divided by intYScale because the world matrix scales Y by
        ' ScaleGral * intYScale. The quotient cancels ScaleY, so the value axis keeps its length.
        vertexBufferData(2).SetPosition(New Vector3(x, -AxisLenght / intYScale, x))
        vertexBufferData(2).Color = BVArrayColor.intSisColor(BV2DColors.CFunc3)
        vertexBufferData(3).SetPosition(New Vector3(x, AxisLenght / intYScale, x))
        vertexBufferData(3).Color = BVArrayColor.intSisColor(BV2DColors.CFunc3)
        vb.Unlock()
    End Sub

    ''' <summary>
    ''' The vertex at latestV + latestU * stride (the samples in a row) gets its height and colour
    ''' from the same value. Real and modulus views read .real, the modulus after ConvertTo has
    ''' turned the points to polar form; the other views read .imaginario.
    ''' </summary>
    Protected Sub CreateVertexBufferValue(ByRef vb As VertexBuffer)
        Dim vertexBufferData As CustomVertex.PositionColored() = CType(vb.Lock(0, LockFlags.None), CustomVertex.PositionColored())
        'atencion en este codigo se recorre por columnas y no por filas
        'no se respeta intensidad minima del color
        Dim latestU, latestV As Int32
        Dim stride As Int32 = points.GetUpperBound(1) + 1
        If TypeOfSubGraph = SubGraphType.TReal Or TypeOfSubGraph = SubGraphType.TModule Then
            For latestU = 0 To points.GetUpperBound(0)
                For latestV = 0 To points.GetUpperBound(1)
                    vertexBufferData(latestV + latestU * stride).SetPosition(New Vector3(latestU, points(latestU, latestV).real, latestV))
                    vertexBufferData(latestV + latestU * stride).Color = CInt(objRGBValue.RGBEscPictColor(points(latestU, latestV).real))
                Next latestV
            Next latestU
        Else
            For latestU = 0 To points.GetUpperBound(0)
                For latestV = 0 To points.GetUpperBound(1)
                    vertexBufferData(latestV + latestU * stride).SetPosition(New Vector3(latestU, points(latestU, latestV).imaginario, latestV))
                    vertexBufferData(latestV + latestU * stride).Color = CInt(objRGBValue.RGBEscPictColor(points(latestU, latestV).imaginario))
                Next latestV
            Next latestU
        End If
        vb.Unlock()
    End Sub
#End Region 'Fin de las Funciones

#End Region 'Fin de Metodos Protegidos

End Class
