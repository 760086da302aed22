' Builds a Windows Forms window that plots formulas in 3D through Direct3D, in either x-y mode or
' complex-variable mode, and can animate a formula that depends on a parameter k. The formula text
' goes from CboString2Parse into objStorage3D, which parses and samples it; objVisor3D draws that
' storage, and Engine3D binds the visor to Panel1 or to a full-screen form. Shared Main creates
' the form, starts 3D mode, then runs a loop that steps the demo barrier, refreshes the engine and
' pumps window messages until the form closes. blnAllowEvents is False while code writes to
' controls, so their change handlers do not write the values back into the visor or storage.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.Win32
Imports UpDwnH = BVUpDownH
Public Class BVFrm
    Private Enum GraphRuning
        None = 0
        Normal2D = 1
        Normal3D = 2
    End Enum
    Private Enum DemoRuning
        None = 0
        Normal2D = 1
        Normal3D = 2
        Demo1 = 3
        Demo2 = 4
        Demo3 = 5
    End Enum

    ''' <summary>
    ''' The values line up by position with the entries of InitParseStrC: 0 is the sine formula, 1
    ''' the parabola, 2 the tangent, 3 the natural log and 4 the Gaussian.
    ''' </summary>
    Private Enum UsedFunctions
        USeno = 0
        UParabola = 1
        UTangente = 2
        ULogNat = 3
        UGauss = 4
    End Enum

#Region " Variables definiciones "
    Public WithEvents barrier As BVRealBarrier
    Private WithEvents objStorage3D As Storage3DParseU
    Private WithEvents objVisor3D As D3DVisor3DU

    ''' <summary>
    ''' Default formulas in the complex variable z, offered when objStorage3D.GraphMode is Complex.
    ''' Index 0 is the formula first drawn on start-up.
    ''' </summary>
    Dim InitParseStrC() As String = {"sin(0.3*z)", "z^2+40", "tan(0.1*pi*z)", "ln(0.3*z)", "e^(-0.1*mod(z)^2)"}
    ''' <summary>
    ''' Default formulas in x and y, offered when the XY menu item is checked.
    ''' </summary>
    Dim InitParseStrXY() As String = {"sinc(sqr(x^2+y^2))", "sqr(40 - x ^ 2 - y ^ 2)"}
    ''' <summary>
    ''' Formulas that use the parameter k, offered while Demo1 or Demo2 runs. Entry 1 is drawn by
    ''' Demo1 and entry 2 by Demo2.
    ''' </summary>
    Dim InitParseStrParam() As String = {"k*e^(-0.1*mod(z)^2)", "sinc(mod(z+k))+sinc(mod(z-k+20))", _
    "e^(-0.1*mod(z+k)^2)", "sinc(mod(z+k))*esc(z+10)", "sinc(mod(z+k+5))*esc(z+5)"}

    Dim Engine3D As D3DEngineManager
    Public ParamParse As BVParse
    ''' <summary>
    ''' The single parameter named "k" that SetupParametricDemos registers with objStorage3D.
    ''' ReCalcParamDem1 overwrites its value on each demo step and passes it back through
    ''' ModifyParam.
    ''' </summary>
    Public p As New Parameters
    Dim frmFS As FrmFullScreen
    ''' <summary>
    ''' Starts as Normal3D because Main only initialises the plot in that mode. Most handlers act
    ''' only when this is Normal3D, Demo1 or Demo2.
    ''' </summary>
    Dim RunningDemo As DemoRuning = DemoRuning.Normal3D
    Dim SecondPanelEnable As Boolean = False
    ''' <summary>
    ''' While False, the control change handlers skip writing into the visor or storage and
    ''' RefreshControls does nothing. Main sets it to True only after the first Run3DMode.
    ''' </summary>
    Dim blnAllowEvents As Boolean = False
    Dim Panel1Selected As Boolean = True
    ''' <summary>
    ''' True while the demo toolbar and the barrier are active. The Main loop and the toolbar's Case
    ''' Else read it before they touch barrier.
    ''' </summary>
    Dim EnableDemos As Boolean = False
#End Region


#Region " Inicializaciones "

    Public Sub New()
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()
        ' The engine, visor and storage must exist before Main calls CreateNewGraphics and
        ' Run3DMode.
        InitEngine()
    End Sub

    ''' <summary>
    ''' Inicializa las clases de objVisor3D y Storage3D para la manipulación y visualización de la grafica 3D
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitEngine()
        ' Creates the three 3D objects and routes the SendMessage event of each one to the status
        ' bar. blnAllowEvents is left False, so no control handler reaches these objects until
        ' Main finishes the first set-up.
        blnAllowEvents = False
        MenuItemC.Checked = True
        Engine3D = New D3DEngineManager
        Engine3D.ShowInitializeMessage = False
        objVisor3D = New D3DVisor3DU
        objStorage3D = New Storage3DParseU
        AddHandler Engine3D.SendMessage, AddressOf MessagesReicived
        AddHandler objVisor3D.SendMessage, AddressOf MessagesReicived
        AddHandler objStorage3D.SendMessage, AddressOf MessagesReicived
        blnAllowEvents = False
    End Sub

    ''' <summary>
    ''' Inicializa los elementos del propertyGrid a lo necesario para la grafica 3D
    ''' </summary>
    ''' <remarks>usualmente esta función es llamada por el menu al seleccionar el modo de 3dGraph,
    ''' soporta que el objVisor3d no se instanciado, la instancia si carga los principales elementos
    ''' que se modificar cuando se dibuja la grafica en el modo de 3d</remarks>
    Public Sub InitPropertyGrid()
        ' Shows the visor's properties in the grid so the user can edit how the plot is drawn.
        PropertyGrid1.SelectedObject = objVisor3D
        PropertyGrid1.CommandsVisibleIfAvailable = True
    End Sub

    ''' <summary>
    ''' Carga los valores iniciales del combobox que despliega la cadena String que contiene la formula a dibujar
    ''' </summary>
    ''' <remarks>Esta función se usa principalmente cuando se deseas inicializar GRAPH 3D</remarks>
    Public Sub InitCboString2Parse()
        ' Refills the formula list to match the current mode. Demo1 and Demo2 get the k formulas,
        ' Complex mode gets the z formulas and any other mode gets the x-y formulas. The combo
        ' text is taken from objStorage3D, so the formula being drawn stays shown.
        CboString2Parse.Items.Clear()
        CboString2Parse.Text = objStorage3D.StrToParse
        If RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
            For i As Integer = 0 To InitParseStrParam.GetUpperBound(0)
                CboString2Parse.Items.Add(InitParseStrParam(i))
            Next
        Else
            If objStorage3D.GraphMode = GraphType.Complex Then
                For i As Integer = 0 To InitParseStrParam.GetUpperBound(0)
                    CboString2Parse.Items.Add(InitParseStrC(i))
                Next
            Else
                For i As Integer = 0 To InitParseStrXY.GetUpperBound(0)
                    CboString2Parse.Items.Add(InitParseStrXY(i))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Establece los componentes necesarios para la visualización de GraphX en modo 3D
    ''' </summary>
    ''' <remarks>Lee el estado de Graph para saber que si debe dibujar en x-y o variable compleja, de acuerdo a su estado
    ''' establece los elementos de la clase storage3D y objVisor3D y si es necesario inicializa los objetos que hay que 
    ''' aun no los hubiesen hecho. Este método se llamada siempre que se selecciona el modo 3d en el menu de graph</remarks>
    Private Sub Run3DMode()
        ' Resets the formula list and text to the defaults for the checked graph type. It
        ' re-creates the visor or storage if either was set to Nothing, as Dispose3DObjects does.
        ' It then sets GraphMode before StrToParse so the formula is parsed in the right mode.
        ' InputStorage is linked before RedrawAll, and the call to the parameterless
        ' ChkAutoScale_CheckedChanged overload ends by updating the controls from the new state.
        CboString2Parse.Items.Clear()
        If MenuItemXY.Checked Then
            CboString2Parse.Text = InitParseStrXY(0)
            CboString2Parse.Items.Add(InitParseStrXY(0))
            CboString2Parse.Items.Add(InitParseStrXY(1))
        Else
            CboString2Parse.Text = InitParseStrC(0)
            CboString2Parse.Items.Add(InitParseStrC(0))
            CboString2Parse.Items.Add(InitParseStrC(1))
            CboString2Parse.Items.Add(InitParseStrC(2))
            CboString2Parse.Items.Add(InitParseStrC(3))
            CboString2Parse.Items.Add(InitParseStrC(4))
        End If
        If objVisor3D Is Nothing Then
            'No fué instanciado
            objVisor3D = New D3DVisor3DU
            AddHandler objVisor3D.SendMessage, AddressOf MessagesReicived
        End If
        If objStorage3D Is Nothing Then
            objStorage3D = New Storage3DParseU
            AddHandler objStorage3D.SendMessage, AddressOf MessagesReicived
        End If

        If MenuItemXY.Checked Then
            objStorage3D.GraphMode = GraphType.TwoVariablesXY
        Else
            objStorage3D.GraphMode = GraphType.Complex
        End If
        objStorage3D.StrToParse = CboString2Parse.Text
        objStorage3D.SubGraphMode = SubGraphType.TReal
        objVisor3D.InputStorage = objStorage3D
        objVisor3D.AutoScale = True
        objVisor3D.AutoUpdate = True
        objVisor3D.ResetScale = True
        objVisor3D.ScaleGral = 0.6
        objVisor3D.RedrawAll()
        objVisor3D.CustomMessage = CboString2Parse.Text
        ChkAutoScale_CheckedChanged()
    End Sub

    Public Sub RunDemo1()
        ' Sets the camera and scale for a demo and sets up the barrier that produces the value of
        ' k. The barrier is set to FExternal and paused, so nothing advances until the user
        ' presses Play or steps by hand. Demo1 evaluates "x" over -20 to 10 and reverses at each
        ' end. Demo2 evaluates the circle formula over 0 to 2π and starts again at 0. RunningDemo
        ' must be set before the call because it picks the branch.
        blnAllowEvents = False
        objStorage3D.SubGraphMode = SubGraphType.TReal
        objVisor3D.ResetScale = False
        ChkAutoScale.Checked = False
        objVisor3D.ScaleGral = 0.8
        objVisor3D.XRotation = 0
        objVisor3D.YRotation = -115
        barrier.FireType = FireTypes.FExternal
        barrier.State = BarrierState.BPaused
        Dim strDemo As String
        If RunningDemo = DemoRuning.Demo1 Then
            barrier.EndValue = 10
            barrier.InitValue = -20
            barrier.RunType = BarrierRunTypes.BRunGoAndCome
            ParamParse.strToParse = "x"
            strDemo = InitParseStrParam(1)
        ElseIf RunningDemo = DemoRuning.Demo2 Then
            barrier.EndValue = 2 * Math.PI
            barrier.InitValue = 0
            barrier.RunType = BarrierRunTypes.BRunAndReStart
            ParamParse.strToParse = "4*(sin(z)+j*cos(z))"
            strDemo = InitParseStrParam(2)
        Else
            System.Diagnostics.Debugger.Break()
        End If
        ' The barrier formula is parsed once here. ReCalcParamDem1 then only calls Calc for each
        ' new barrier value.
        ParamParse.Parse()
        objStorage3D.StrToParse = strDemo
        ' RunningDemo is already Demo1 or Demo2 at this point, so the list is filled with the k
        ' formulas. Run then parses the text the combo shows.
        InitCboString2Parse()
        Run()
        blnAllowEvents = True
    End Sub

    Public Sub RunDemo2()
    End Sub

    ''' <summary>
    ''' Called from the Main loop on each pass while the barrier is running, so k moves one step
    ''' forward per pass.
    ''' </summary>
    Public Sub RunDemo()
        If RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
            ReCalcParamDem1(True)
        End If
    End Sub

    ''' <summary>
    ''' Moves the barrier one step, forward or back. It evaluates the barrier formula at the new
    ''' position and stores the complex result in p. It then shows k in the visor message and hands
    ''' p to the storage to recompute the surface. For example, in Demo1 the formula is "x", so k
    ''' takes the barrier value itself.
    ''' </summary>
    Public Sub ReCalcParamDem1(ByVal Forward As Boolean)
        p.Value.binomical = ParamParse.Calc(barrier.StepForward(Forward))
        objVisor3D.CustomMessage = "K = " & p.Value.real & " +j " & p.Value.imaginario
        objStorage3D.ModifyParam(p)
    End Sub

    Public Sub SetupParametricDemos()
        ' Switches the demo mode. Turning it off stops the barrier timer, drops the barrier and
        ' its parser, and hides the demo buttons and the grid. Turning it on shows those buttons,
        ' forces the real part of a complex plot, creates the parser and a paused, externally
        ' fired barrier over 0 to 2π, and registers k with its starting value of 0.3. The off
        ' branch leaves RunningDemo at None, and the toolbar handler then sets it to Normal3D.
        If EnableDemos Then
            EnableDemos = False
            RunningDemo = DemoRuning.None
            barrier.stopTimer()
            barrier = Nothing
            ParamParse = Nothing
            btnShowParseBarrierProp.Visible = False
            btnShowBarrierProp.Visible = False
            btnRunDemo.Visible = False
            btnStpFwdDemo.Visible = False
            btnStpBwdDemo.Visible = False
            TlBrBtnDemo1.Visible = False
            TlBrBtnDemo2.Visible = False
            objVisor3D.ResetScale = True
            PropertyGrid1.Visible = False
        Else
            RunningDemo = DemoRuning.None
            btnShowParseBarrierProp.ToolTipText = "Show Barrier Ecuation Properties"
            btnShowBarrierProp.ToolTipText = "Show Barrier Properties"
            btnRunDemo.ToolTipText = "Play"
            btnStpFwdDemo.ToolTipText = "Step Forward"
            btnStpBwdDemo.ToolTipText = "Step backward"
            TlBrBtnDemo1.ToolTipText = "Run Demo 1" & vbCrLf & "This demo show a symbolic wave moving direction left" & vbCrLf & "This is reflected at x = -20, and then an interference pattern happen"
            TlBrBtnDemo2.ToolTipText = "Run Demo 2" & vbCrLf & "This demo show a function moving over a circle"
            btnShowParseBarrierProp.Visible = True
            btnShowBarrierProp.Visible = True
            btnRunDemo.Visible = True
            btnStpFwdDemo.Visible = True
            btnStpBwdDemo.Visible = True
            TlBrBtnDemo1.Visible = True
            TlBrBtnDemo2.Visible = True
            PropertyGrid1.Visible = True
            objStorage3D.SubGraphMode = SubGraphType.TReal
            objStorage3D.GraphMode = GraphType.Complex
            ' Keeps the current scale while k changes. Run sets ResetScale to True only while a
            ' new formula is assigned.
            objVisor3D.ResetScale = False
            p.Name = "k"
            p.Value.real = 0.3
            p.Value.imaginario = 0
            ParamParse = New BVParse("sin(x)")
            ParamParse.Parse()
            barrier = New BVRealBarrier
            barrier.RunType = BarrierRunTypes.BRunAndReStart
            barrier.EndValue = 2 * Math.PI
            barrier.InitValue = 0
            barrier.FireType = FireTypes.FExternal
            barrier.State = BarrierState.BPaused
            objStorage3D.addParam(p)
            RunningDemo = DemoRuning.Demo1
            EnableDemos = True
        End If
        MnuItmRunDemo.Checked = EnableDemos
        ' Fills the list for the mode that was just set: the k formulas when demos turn on, or the
        ' list for the graph mode when they turn off.
        InitCboString2Parse()
    End Sub

    Public Sub UpdateUpDwn()
        ' Copies the storage and visor ranges into the up-down controls. blnAllowEvents is False
        ' during the copy so the TextChanged handlers do not write the values straight back.
        blnAllowEvents = False
        If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
            BvUpDwnNPoints.Value = objStorage3D.ScaleX.NumberOfPoints
            BvUpDwnYScale.Value = objVisor3D.ScaleY
            BvUpDwnXStart.Value = objStorage3D.StartX
            BvUpDwnXEnd.Value = objStorage3D.EndX
            BvUpDwnYStart.Value = objStorage3D.StartY
            BvUpDwnYEnd.Value = objStorage3D.EndY
        End If
        blnAllowEvents = True
    End Sub

    <STAThread()> Public Shared Sub Main()
        ' The form is shown and painted before CreateNewGraphics binds the engine to Panel1. If
        ' that binding fails, the program ends right away.
        Dim frm3D As New BVFrm
        frm3D.Show()
        frm3D.Refresh()
        frm3D.SttsBrPnl1.Text = "Loading..."
        If Not frm3D.Engine3D.CreateNewGraphics(frm3D.Panel1, frm3D.objVisor3D) Then
            MessageBox.Show("Could not initialize Direct3D.  This Aplication will exit.")
            Exit Sub
        End If
        'Establece el modo de graphicx para uso comun de parseo
        If frm3D.RunningDemo = DemoRuning.Normal3D Then
            frm3D.Run3DMode()
            frm3D.RefreshSubMenu()
            frm3D.blnAllowEvents = True
            frm3D.RefreshControls()
        Else
            System.Diagnostics.Debugger.Break()
        End If

        ' This render loop lasts for the life of the form. It advances a running demo, redraws
        ' through Engine3D and processes window messages with DoEvents, so the UI responds between
        ' frames.
        Do While frm3D.Created
            If frm3D.EnableDemos Then
                If frm3D.barrier.State = BarrierState.BRunning Then
                    frm3D.RunDemo()
                End If
            End If
            If frm3D.RunningDemo = DemoRuning.Normal3D Or frm3D.RunningDemo = DemoRuning.Demo1 Or frm3D.RunningDemo = DemoRuning.Demo2 Then
                frm3D.Engine3D.Refresh()
            End If
            Application.DoEvents()
        Loop

    End Sub

    ''' <summary>
    ''' Ejecuta la ecuacion que se muestra en el cbostring2parse (stringtoparse). funciona tanto solo evaluar
    ''' una nueva expresión compatible con parse, pues en caso de error se avisa del error
    ''' </summary>
    ''' <remarks>Recalcula la ecuacion para luego hacer refresh, internamente llama a updatecontrols
    ''' y Updatesub menu cuando varios elementos cambia dinamicamente de valor</remarks>
    Private Sub Run()
        ' Parses the combo text into the storage and reports the result in the status bar. A
        ' formula that parses is added to the history list by CboStr2ParseUpdate; on failure the
        ' panel shows the name of the TypeOfParseError value. In demo modes ResetScale is True
        ' only while the formula is assigned, so a new formula gets a new scale and the later k
        ' steps keep it.
        If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
            If RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then objVisor3D.ResetScale = True
            Try
                objStorage3D.StrToParse = CboString2Parse.Text
            Catch ex As Exception
                ' An empty formula throws once the parser has set ENoString, which is shown below.
            End Try
            If RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then objVisor3D.ResetScale = False

            If objStorage3D.ParseResult = TypeOfParseError.ParseOk Then
                CboStr2ParseUpdate()
                SttsBrMain.Panels(0).Text = "OK"
            Else
                SttsBrMain.Panels(0).Text = "Error " & [Enum].GetName(GetType(TypeOfParseError), objStorage3D.ParseResult)
            End If
            ' In demo modes the visor message is left alone, because ReCalcParamDem1 uses it to
            ' show k.
            If RunningDemo = DemoRuning.Normal3D Then
                objVisor3D.CustomMessage = CboString2Parse.Text
            End If
            RefreshControls()
            RefreshSubMenu()
        End If
    End Sub

    Public Sub RefreshSubMenu()
        ' Checks the one sub-graph menu item that matches the visor's SubGraphMode. If the visor
        ' reports none of the four, the items keep their current check state.
        If objVisor3D.SubGraphMode = SubGraphType.TModule Then
            MenuItemM.Checked = True
            MenuItemA.Checked = False
            MenuItemR.Checked = False
            MenuItemI.Checked = False
        ElseIf objVisor3D.SubGraphMode = SubGraphType.TAngle Then
            MenuItemM.Checked = False
            MenuItemA.Checked = True
            MenuItemR.Checked = False
            MenuItemI.Checked = False
        ElseIf objVisor3D.SubGraphMode = SubGraphType.TReal Then
            MenuItemM.Checked = False
            MenuItemA.Checked = False
            MenuItemR.Checked = True
            MenuItemI.Checked = False

        ElseIf objVisor3D.SubGraphMode = SubGraphType.TImag Then
            MenuItemM.Checked = False
            MenuItemA.Checked = False
            MenuItemR.Checked = False
            MenuItemI.Checked = True
        End If
    End Sub

    Public Sub RefreshControls()
        ' Copies the visor and storage state into the controls. It runs only while blnAllowEvents
        ' is True, because each control's change handler calls it again.
        If blnAllowEvents Then
            If Panel1Selected Or Not SecondPanelEnable Then
                BvUpDwnGralScale.Value = objVisor3D.ScaleGral
                BvUpDwnYScale.Value = objVisor3D.ScaleY
                BvUpDwnNPoints.Value = objStorage3D(True)
                CboString2Parse.Text = objStorage3D.StrToParse
                ChkXYProportional.Checked = objVisor3D.PlaneXYIsProportional
                ChkAutoScale.Checked = objVisor3D.AutoScale
            End If
        End If
    End Sub

#End Region

    Public Sub MenuItemAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAbout.Click
        ' The about form is modeless, but this loop pumps messages until it closes, so the handler
        ' only returns after the about form is gone.
        Dim aboutForm As New FrmAbout
        aboutForm.Show()
        While aboutForm.Created
            Application.DoEvents()
        End While
    End Sub

    Private Sub CboStr2ParseUpdate()
        ' Found ends True when the text already appears in the list. Only a text not found is
        ' appended.
        Dim Found As Boolean = False
        If CboString2Parse.Items.Count > 0 Then

            For i As Integer = 0 To CboString2Parse.Items.Count - 1
                If CboString2Parse.Text = CboString2Parse.Items(i) Then
                    Found = True
                    Exit For
                End If
            Next

        End If
        If Not Found Then
            Dim strNew As String = CboString2Parse.Text
            ' Caps the history at six entries and keeps item 0. For example, with 6 items and a
            ' new formula, item 1 is removed, leaving 5, and the new text is added to make 6
            ' again.
            If CboString2Parse.Items.Count > 5 Then
                CboString2Parse.Items.RemoveAt(1)
                ' Mono keeps the last selected index under typed text and moves the text with it.
                CboString2Parse.Text = strNew
            End If
            CboString2Parse.Items.Add(CboString2Parse.Text)
        End If
    End Sub

    Private Sub Dispose3DObjects()
        ' Detaches the handlers before dropping the references, so the released objects no longer
        ' post to the status bar. Run3DMode re-creates both objects when it finds them set to
        ' Nothing.
        RemoveHandler objStorage3D.SendMessage, AddressOf MessagesReicived
        RemoveHandler objVisor3D.SendMessage, AddressOf MessagesReicived
        Engine3D.GotoIdleMode()
        objVisor3D = Nothing
        objStorage3D = Nothing
    End Sub

    Private Sub MenuGraph_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemX.Click, MenuItemXY.Click, MenuItemC.Click
        ' Items are identified by their Index in the parent menu. The X item has no plot mode and
        ' stops in the debugger. XY and complex call Run3DMode only when they are not already
        ' checked, so clicking the active mode does not reset the formula to its default.
        Dim senderSubGraph As MenuItem = CType(sender, MenuItem)
        If senderSubGraph.Index = MenuItemX.Index Then

            System.Diagnostics.Debugger.Break()
        ElseIf senderSubGraph.Index = MenuItemXY.Index Then
            If Not MenuItemXY.Checked Then
                UnCheckGraph()
                MenuItemXY.Checked = True
                Run3DMode()
            End If
        Else
            If Not MenuItemC.Checked Then
                UnCheckGraph()
                MenuItemC.Checked = True
                Run3DMode()
            End If
        End If
    End Sub

    Private Sub MenuSubGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemR.Click, MenuItemM.Click, MenuItemI.Click, MenuItemA.Click
        ' The clicked item sets the storage's SubGraphMode. The menu check marks then follow what
        ' the visor reports through RefreshSubMenu, not the clicked item directly.
        UnCheckSubGraph()
        Dim senderSubGraph As MenuItem = CType(sender, MenuItem)
        If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
            If senderSubGraph.Index = MenuItemR.Index Then
                objStorage3D.SubGraphMode = SubGraphType.TReal
            ElseIf senderSubGraph.Index = MenuItemI.Index Then
                objStorage3D.SubGraphMode = SubGraphType.TImag
            ElseIf senderSubGraph.Index = MenuItemM.Index Then
                objStorage3D.SubGraphMode = SubGraphType.TModule
            Else
                objStorage3D.SubGraphMode = SubGraphType.TAngle
            End If
        End If
        RefreshSubMenu()
    End Sub

    Private Sub UnCheckSubGraph()
        MenuItemR.Checked = False
        MenuItemI.Checked = False
        MenuItemM.Checked = False
        MenuItemA.Checked = False
    End Sub

    Private Sub UnCheckGraph()
        MenuItemX.Checked = False
        MenuItemXY.Checked = False
        MenuItemC.Checked = False
    End Sub
    Private Sub UpdateFormInfo()
        ' Rebuilds both menu groups from the storage state. Any sub-graph other than real, module
        ' or angle checks the imaginary item, and any graph type other than complex or XY checks
        ' the X item.
        UnCheckSubGraph()
        UnCheckGraph()
        If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
            If objStorage3D.SubGraphMode = SubGraphType.TReal Then
                MenuItemR.Checked = True
            ElseIf objStorage3D.SubGraphMode = SubGraphType.TModule Then
                MenuItemM.Checked = True
            ElseIf objStorage3D.SubGraphMode = SubGraphType.TAngle Then
                MenuItemA.Checked = True
            Else
                MenuItemI.Checked = True
            End If

            If objStorage3D.GraphMode = GraphType.Complex Then
                MenuItemC.Checked = True
            ElseIf objStorage3D.GraphMode = GraphType.TwoVariablesXY Then
                MenuItemXY.Checked = True
            Else
                MenuItemX.Checked = True
            End If
        End If
    End Sub

    Private Sub ToolBarMain_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBarMain.ButtonClick
        ' Buttons 0 to 3 are handled by position. All other buttons are compared by reference and
        ' act only while demos are enabled, because only then do barrier and ParamParse exist.
        Dim index As Integer = ToolBarMain.Buttons.IndexOf(e.Button)
        Select Case index
            Case 0 'Redbuja la grafica
                Run()
            Case 1
            Case 2 'Esta el boton de animación
                SetupParametricDemos()
                ' When the animation button comes up unpushed, the demos have just been turned off
                ' and the form returns to normal 3D plotting.
                If e.Button.Pushed = True Then
                Else
                    RunningDemo = DemoRuning.Normal3D
                End If
            Case 3
            Case Else
                If EnableDemos Then
                    If e.Button Is btnShowBarrierProp Then
                        PropertyGrid1.SelectedObject = barrier
                        PropertyGrid1.CommandsVisibleIfAvailable = True
                    ElseIf e.Button Is btnShowParseBarrierProp Then
                        PropertyGrid1.SelectedObject = ParamParse
                        PropertyGrid1.CommandsVisibleIfAvailable = True
                    ElseIf e.Button Is btnRunDemo Then
                        ' Switches the barrier between running and paused, and swaps the button's
                        ' image and tooltip to match. The Main loop advances k only while the
                        ' barrier is running.
                        If barrier.State = BarrierState.BRunning Then
                            barrier.State = BarrierState.BPaused
                            e.Button.ImageIndex = 3
                            e.Button.ToolTipText = "Play"
                        Else
                            barrier.State = BarrierState.BRunning
                            e.Button.ImageIndex = 5
                            e.Button.ToolTipText = "Pause"
                        End If
                    ElseIf e.Button Is TlBrBtnDemo1 Then
                        RunningDemo = DemoRuning.Demo1
                        RunDemo1()
                    ElseIf e.Button Is TlBrBtnDemo2 Then
                        RunningDemo = DemoRuning.Demo2
                        RunDemo1()
                    Else
                        If e.Button Is btnStpFwdDemo Then
                            ReCalcParamDem1(True)
                        ElseIf e.Button Is btnStpBwdDemo Then
                            ReCalcParamDem1(False)
                        End If
                        ' With the barrier paused, a manual step does not pass through the Main
                        ' loop's demo check, so the visor is redrawn here after k changes.
                        objVisor3D.Refresh()
                    End If
                End If
        End Select
    End Sub

    Private Sub CboString2Parse_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CboString2Parse.KeyPress, Me.KeyPress
        ' Pressing Enter, character 13, in the combo box or on the form parses and draws the
        ' current text.
        If e.KeyChar = ChrW(13) Then
            Run()
        End If
    End Sub

    ''' <summary>
    ''' Runs when the visor reports that its scale changed internally, for example through
    ''' auto-scale, so the up-down controls show the new values.
    ''' </summary>
    Private Sub ChkAutoScale_CheckedChanged() Handles objVisor3D.OnInternalScaleChanged
        RefreshControls()
    End Sub

    Private Sub ChkAutoScale_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkAutoScale.CheckedChanged
        ' Each handler below writes its control's value into the visor or storage only when
        ' blnAllowEvents is True and a 3D mode is active. Each then calls RefreshControls so every
        ' control shows the state that resulted.
        If blnAllowEvents Then
            If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
                objVisor3D.AutoScale = ChkAutoScale.Checked
            End If
        End If
        RefreshControls()
    End Sub

    Private Sub ChkXYProportional_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkXYProportional.CheckedChanged
        If blnAllowEvents Then
            If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
                objVisor3D.PlaneXYIsProportional = ChkXYProportional.Checked
            End If
        End If
        RefreshControls()
    End Sub

    Private Sub BVUpDwnYScale_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BvUpDwnYScale.TextChanged
        If blnAllowEvents Then
            If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
                objVisor3D.ScaleY = BvUpDwnYScale.Value
            End If
        End If
        RefreshControls()
    End Sub
    Private Sub BVUpDwnGralScale_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BvUpDwnGralScale.TextChanged
        If blnAllowEvents Then
            If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
                objVisor3D.ScaleGral = BvUpDwnGralScale.Value
            End If
        End If
        RefreshControls()
    End Sub

    Private Sub BVUpDwnNPoints_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BvUpDwnNPoints.TextChanged
        If blnAllowEvents Then
            If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
                ' Changing the point count goes through Reset on the storage, not through a
                ' property.
                objStorage3D.Reset(BvUpDwnNPoints.Value)
            End If
        End If
        RefreshControls()
    End Sub
    Private Sub BvUpDwnXStart_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BvUpDwnXStart.TextChanged
        If blnAllowEvents Then
            If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
                objStorage3D.StartX = BvUpDwnXStart.Value
            End If
        End If
        RefreshControls()
    End Sub
    Private Sub BvUpDwnXEnd_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BvUpDwnXEnd.TextChanged
        If blnAllowEvents Then
            If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
                objStorage3D.EndX = BvUpDwnXEnd.Value
            End If
        End If
        RefreshControls()
    End Sub
    Private Sub BvUpDwnYEnd_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BvUpDwnYEnd.TextChanged
        If blnAllowEvents Then
            If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
                objStorage3D.EndY = BvUpDwnYEnd.Value
            End If
        End If
        RefreshControls()
    End Sub
    Private Sub BvUpDwnYStart_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BvUpDwnYStart.TextChanged
        If blnAllowEvents Then
            If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
                objStorage3D.StartY = BvUpDwnYStart.Value
            End If
        End If
        RefreshControls()
    End Sub

    Private Sub OnPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.Click
        ' Clicking the drawing area puts the visor back in the property grid, replacing the
        ' barrier or parser that the demo buttons may have shown there.
        If sender Is Panel1 Then
            If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
                PropertyGrid1.SelectedObject = objVisor3D
            End If
            Panel1Selected = True
        End If
    End Sub

    Public Sub OnFormResize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Panel1 takes the space left over by the tab control, the status bar, the toolbar and a
        ' fixed 95-pixel margin. For example, a 1000 by 700 form with a 250-wide tab control, a
        ' 22-high status bar and a 28-high toolbar gives a 730 by 555 panel. The combo matches the
        ' panel's width, and the property grid fills the tab page below the X-start control.
        Panel1.Size = New Size(Width - TabCtlMain.Width - 20, Height - SttsBrMain.Height - ToolBarMain.Height - 95)
        CboString2Parse.Width = Panel1.Width
        TabCtlMain.Height = Panel1.Height + CboString2Parse.Height + 10
        PropertyGrid1.Height = TabPage1.Height - (BvUpDwnXStart.Top + BvUpDwnXStart.Height + 40)
    End Sub

    Private Sub UnCheckModeMenus()
        MenuItemScreenMode.Checked = False
        MenuItemUserMode.Checked = False
        MenuItemPrinterMode.Checked = False
    End Sub

    Private Sub MenuItemPrinterMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemPrinterMode.Click
        UnCheckModeMenus()
        MenuItemPrinterMode.Checked = True
        If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
            ' The color mode is sent to the visor only in a 3D mode, but the menu check mark moves
            ' in every mode.
            objVisor3D.ImageColorMode = GraphColorMode.CPrinter
        End If
    End Sub

    Private Sub MenuItemUserMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemUserMode.Click
        UnCheckModeMenus()
        MenuItemUserMode.Checked = True
        If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
            objVisor3D.ImageColorMode = GraphColorMode.CUser
        End If
    End Sub

    Private Sub MenuItemScreenMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemScreenMode.Click
        UnCheckModeMenus()
        MenuItemScreenMode.Checked = True
        If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
            objVisor3D.ImageColorMode = GraphColorMode.CScreen
        End If
    End Sub

    Private Sub MnuItmColorFire_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuItmColorFire.Click
        ' The value is read back after it is set, so the check mark moves only if the visor
        ' accepted the gradient.
        objVisor3D.ColorGradient = EColorGradient.Fire
        If objVisor3D.ColorGradient = EColorGradient.Fire Then
            DeselectOptionColor()
            MnuItmColorFire.Checked = True
        End If
    End Sub

    Private Sub MnuItmColorEmerald_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuItmColorEmerald.Click
        objVisor3D.ColorGradient = EColorGradient.Emerald
        If objVisor3D.ColorGradient = EColorGradient.Emerald Then
            DeselectOptionColor()
            MnuItmColorEmerald.Checked = True
        End If
    End Sub

    Private Sub MnuItmColorNViolet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuItmColorNViolet.Click
        objVisor3D.ColorGradient = EColorGradient.NewViolet
        If objVisor3D.ColorGradient = EColorGradient.NewViolet Then
            DeselectOptionColor()
            MnuItmColorNViolet.Checked = True
        End If
    End Sub

    Private Sub MnuItmColorCustom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuItmColorCustom.Click
        objVisor3D.ColorGradient = EColorGradient.Custom
        If objVisor3D.ColorGradient = EColorGradient.Custom Then
            DeselectOptionColor()
            MnuItmColorCustom.Checked = True
        End If
    End Sub

    Private Sub DeselectOptionColor()
        MnuItmColorCustom.Checked = False
        MnuItmColorEmerald.Checked = False
        MnuItmColorFire.Checked = False
        MnuItmColorNViolet.Checked = False
    End Sub

    Private Sub Copy() Handles MenuItemCopy.Click
        If RunningDemo = DemoRuning.Normal3D Or RunningDemo = DemoRuning.Demo1 Or RunningDemo = DemoRuning.Demo2 Then
            SttsBrPnl1.Text = "Copy Does Not implemented in 3D Graph"
        End If
    End Sub

    ''' <summary>
    ''' Moves the drawing between a full-screen FrmFullScreen and Panel1. Closing the full-screen
    ''' window (Esc) comes back here and returns to Panel1.
    ''' </summary>
    Private Sub MnuItmFullScreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuItmFullScreen.Click
        ' The same method handles both the menu click and the full-screen form's FormClosed event.
        ' The field is cleared and the handler removed before Close, so the Close call cannot
        ' re-enter this method. Close is skipped when the form is already closing, and the engine
        ' is bound to Panel1 again.
        If frmFS Is Nothing Then
            frmFS = New FrmFullScreen
            AddHandler frmFS.FormClosed, AddressOf MnuItmFullScreen_Click
            frmFS.Show()
            MnuItmFullScreen.Checked = Engine3D.CreateNewGraphics(frmFS, objVisor3D)
        Else
            Dim frmClosing As FrmFullScreen = frmFS
            frmFS = Nothing
            RemoveHandler frmClosing.FormClosed, AddressOf MnuItmFullScreen_Click
            If sender IsNot frmClosing Then frmClosing.Close()
            MnuItmFullScreen.Checked = False
            Engine3D.CreateNewGraphics(Panel1, objVisor3D)
        End If
    End Sub

    Private Sub MessagesReicived(ByVal sender As Object, ByVal e As String)
        ' The single handler for the SendMessage events of the engine, visor and storage. Each
        ' message replaces the text in the first status bar panel.
        SttsBrPnl1.Text = e
    End Sub

End Class
