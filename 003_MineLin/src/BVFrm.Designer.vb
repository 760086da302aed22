Imports UpDwnH = BVUpDownH
Partial Class BVFrm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public WithEvents SttsBrMain As System.Windows.Forms.StatusBar
    Public WithEvents TabCtlMain As System.Windows.Forms.TabControl
    Public WithEvents ImgLstTlBrMain As System.Windows.Forms.ImageList
    Public WithEvents ToolBarMain As System.Windows.Forms.ToolBar
    Public WithEvents MenuItemNew As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemOptions As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemEdit As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemOpen As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemView As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemSave As System.Windows.Forms.MenuItem
    Public WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemSaveAs As System.Windows.Forms.MenuItem
    Public WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemPrinterMode As System.Windows.Forms.MenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Public WithEvents MenuItemScreenMode As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemCopy As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemConfig As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemHelp As System.Windows.Forms.MenuItem
    Public WithEvents TlBarBtnSep2 As System.Windows.Forms.ToolBarButton
    Public WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Public WithEvents MenuItem17 As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemM As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemA As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemR As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemI As System.Windows.Forms.MenuItem
    Public WithEvents TlBarBtnRun As System.Windows.Forms.ToolBarButton
    Public WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemShowStats As System.Windows.Forms.MenuItem
    Public WithEvents MenuItem19 As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemShowFunc As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemAngColor As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemC As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemXY As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemView0 As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemView1 As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemX As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemAbout As System.Windows.Forms.MenuItem
    Public WithEvents MenuItemShow3DAxis As System.Windows.Forms.MenuItem
    Public WithEvents Panel2 As System.Windows.Forms.Panel
    Public WithEvents MenuItemUserMode As System.Windows.Forms.MenuItem
    Public WithEvents TabPage1 As System.Windows.Forms.TabPage
    Public WithEvents ChkAutoScale As System.Windows.Forms.CheckBox
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents TlBarBtnSep3 As System.Windows.Forms.ToolBarButton
    Public WithEvents BvUpDwnXStart As UpDwnH.BVUpDwnHeredado
    Public WithEvents BvUpDwnNPoints As UpDwnH.BVUpDwnHeredado
    Friend WithEvents MnuItmColorCustom As System.Windows.Forms.MenuItem
    Friend WithEvents MnuItmColorNViolet As System.Windows.Forms.MenuItem
    Public WithEvents BvUpDwnYStart As UpDwnH.BVUpDwnHeredado
    Public WithEvents BvUpDwnXEnd As UpDwnH.BVUpDwnHeredado
    Public WithEvents BvUpDwnYEnd As UpDwnH.BVUpDwnHeredado
    Public WithEvents BvUpDwnGralScale As UpDwnH.BVUpDwnHeredado
    Public WithEvents BvUpDwnYScale As UpDwnH.BVUpDwnHeredado
    Public WithEvents LblYScale As System.Windows.Forms.Label
    Public WithEvents LblEndY As System.Windows.Forms.Label
    Public WithEvents LblStartY As System.Windows.Forms.Label
    Public WithEvents MenuItemEnEngRefresh As System.Windows.Forms.MenuItem
    Public WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents MenuItemNewGraph As System.Windows.Forms.MenuItem
    Public WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
    Public WithEvents MnuItmRunDemo As System.Windows.Forms.MenuItem
    Friend WithEvents TlBrBtnDemo2 As System.Windows.Forms.ToolBarButton
    Public WithEvents ChkXYProportional As System.Windows.Forms.CheckBox
    Public WithEvents CboString2Parse As System.Windows.Forms.ComboBox
    Public WithEvents LblGralScale As System.Windows.Forms.Label
    Public WithEvents ImageList1 As System.Windows.Forms.ImageList
    Public WithEvents SttsBrPnl1 As System.Windows.Forms.StatusBarPanel
    Public WithEvents MnuItmFullScreen As System.Windows.Forms.MenuItem
    Public WithEvents MnuItmSepn As System.Windows.Forms.MenuItem
    Public WithEvents TlBarBtnAnimatMode As System.Windows.Forms.ToolBarButton
    Public WithEvents btnShowBarrierProp As System.Windows.Forms.ToolBarButton
    Public WithEvents btnShowParseBarrierProp As System.Windows.Forms.ToolBarButton
    Public WithEvents btnRunDemo As System.Windows.Forms.ToolBarButton
    Public WithEvents btnStpFwdDemo As System.Windows.Forms.ToolBarButton
    Public WithEvents btnStpBwdDemo As System.Windows.Forms.ToolBarButton
    Friend WithEvents MnuItmColorEmerald As System.Windows.Forms.MenuItem
    Public WithEvents TlBrBtnDemo1 As System.Windows.Forms.ToolBarButton
    Public WithEvents TlBrbtnSep2 As System.Windows.Forms.ToolBarButton
    Public WithEvents TlBrbtnSep1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents MnuItmColorFire As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(BVFrm))
        Me.TabCtlMain = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.ChkXYProportional = New System.Windows.Forms.CheckBox
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid
        Me.BvUpDwnYScale = New BVUpDownH.BVUpDwnHeredado
        Me.BvUpDwnGralScale = New BVUpDownH.BVUpDwnHeredado
        Me.BvUpDwnYEnd = New BVUpDownH.BVUpDwnHeredado
        Me.BvUpDwnXEnd = New BVUpDownH.BVUpDwnHeredado
        Me.BvUpDwnYStart = New BVUpDownH.BVUpDwnHeredado
        Me.BvUpDwnNPoints = New BVUpDownH.BVUpDwnHeredado
        Me.BvUpDwnXStart = New BVUpDownH.BVUpDwnHeredado
        Me.Label6 = New System.Windows.Forms.Label
        Me.LblYScale = New System.Windows.Forms.Label
        Me.ChkAutoScale = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.LblEndY = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.LblStartY = New System.Windows.Forms.Label
        Me.LblGralScale = New System.Windows.Forms.Label
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItemNew = New System.Windows.Forms.MenuItem
        Me.MenuItemOpen = New System.Windows.Forms.MenuItem
        Me.MenuItemSave = New System.Windows.Forms.MenuItem
        Me.MenuItemSaveAs = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItemView = New System.Windows.Forms.MenuItem
        Me.MenuItemScreenMode = New System.Windows.Forms.MenuItem
        Me.MenuItemPrinterMode = New System.Windows.Forms.MenuItem
        Me.MenuItemUserMode = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItemShowStats = New System.Windows.Forms.MenuItem
        Me.MenuItemShowFunc = New System.Windows.Forms.MenuItem
        Me.MenuItemShow3DAxis = New System.Windows.Forms.MenuItem
        Me.MenuItemEnEngRefresh = New System.Windows.Forms.MenuItem
        Me.MnuItmSepn = New System.Windows.Forms.MenuItem
        Me.MnuItmFullScreen = New System.Windows.Forms.MenuItem
        Me.MenuItemEdit = New System.Windows.Forms.MenuItem
        Me.MenuItemCopy = New System.Windows.Forms.MenuItem
        Me.MenuItemOptions = New System.Windows.Forms.MenuItem
        Me.MnuItmRunDemo = New System.Windows.Forms.MenuItem
        Me.MenuItemNewGraph = New System.Windows.Forms.MenuItem
        Me.MenuItemConfig = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.MnuItmColorFire = New System.Windows.Forms.MenuItem
        Me.MnuItmColorEmerald = New System.Windows.Forms.MenuItem
        Me.MnuItmColorNViolet = New System.Windows.Forms.MenuItem
        Me.MenuItemHelp = New System.Windows.Forms.MenuItem
        Me.MenuItemAbout = New System.Windows.Forms.MenuItem
        Me.SttsBrMain = New System.Windows.Forms.StatusBar
        Me.SttsBrPnl1 = New System.Windows.Forms.StatusBarPanel
        Me.ToolBarMain = New System.Windows.Forms.ToolBar
        Me.TlBarBtnRun = New System.Windows.Forms.ToolBarButton
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.MenuItemC = New System.Windows.Forms.MenuItem
        Me.MenuItemX = New System.Windows.Forms.MenuItem
        Me.MenuItemXY = New System.Windows.Forms.MenuItem
        Me.MenuItemView0 = New System.Windows.Forms.MenuItem
        Me.MenuItemM = New System.Windows.Forms.MenuItem
        Me.MenuItemA = New System.Windows.Forms.MenuItem
        Me.MenuItemR = New System.Windows.Forms.MenuItem
        Me.MenuItemI = New System.Windows.Forms.MenuItem
        Me.MenuItemView1 = New System.Windows.Forms.MenuItem
        Me.MenuItemAngColor = New System.Windows.Forms.MenuItem
        Me.TlBarBtnSep2 = New System.Windows.Forms.ToolBarButton
        Me.TlBarBtnAnimatMode = New System.Windows.Forms.ToolBarButton
        Me.TlBarBtnSep3 = New System.Windows.Forms.ToolBarButton
        Me.btnStpBwdDemo = New System.Windows.Forms.ToolBarButton
        Me.btnRunDemo = New System.Windows.Forms.ToolBarButton
        Me.btnStpFwdDemo = New System.Windows.Forms.ToolBarButton
        Me.TlBrbtnSep1 = New System.Windows.Forms.ToolBarButton
        Me.btnShowBarrierProp = New System.Windows.Forms.ToolBarButton
        Me.btnShowParseBarrierProp = New System.Windows.Forms.ToolBarButton
        Me.TlBrbtnSep2 = New System.Windows.Forms.ToolBarButton
        Me.TlBrBtnDemo1 = New System.Windows.Forms.ToolBarButton
        Me.TlBrBtnDemo2 = New System.Windows.Forms.ToolBarButton
        Me.ImgLstTlBrMain = New System.Windows.Forms.ImageList(Me.components)
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CboString2Parse = New System.Windows.Forms.ComboBox
        Me.MnuItmColorCustom = New System.Windows.Forms.MenuItem
        Me.TabCtlMain.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.SttsBrPnl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabCtlMain
        '
        Me.TabCtlMain.Controls.Add(Me.TabPage1)
        Me.TabCtlMain.Location = New System.Drawing.Point(0, 48)
        Me.TabCtlMain.Multiline = True
        Me.TabCtlMain.Name = "TabCtlMain"
        Me.TabCtlMain.SelectedIndex = 0
        Me.TabCtlMain.Size = New System.Drawing.Size(248, 424)
        Me.TabCtlMain.TabIndex = 22
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.ChkXYProportional)
        Me.TabPage1.Controls.Add(Me.PropertyGrid1)
        Me.TabPage1.Controls.Add(Me.BvUpDwnYScale)
        Me.TabPage1.Controls.Add(Me.BvUpDwnGralScale)
        Me.TabPage1.Controls.Add(Me.BvUpDwnYEnd)
        Me.TabPage1.Controls.Add(Me.BvUpDwnXEnd)
        Me.TabPage1.Controls.Add(Me.BvUpDwnYStart)
        Me.TabPage1.Controls.Add(Me.BvUpDwnNPoints)
        Me.TabPage1.Controls.Add(Me.BvUpDwnXStart)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.LblYScale)
        Me.TabPage1.Controls.Add(Me.ChkAutoScale)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.LblEndY)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.LblStartY)
        Me.TabPage1.Controls.Add(Me.LblGralScale)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(240, 398)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Graph Control"
        '
        'ChkXYProportional
        '
        Me.ChkXYProportional.Location = New System.Drawing.Point(128, 96)
        Me.ChkXYProportional.Name = "ChkXYProportional"
        Me.ChkXYProportional.Size = New System.Drawing.Size(104, 16)
        Me.ChkXYProportional.TabIndex = 50
        Me.ChkXYProportional.Text = "XY Proportional"
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.CommandsVisibleIfAvailable = True
        Me.PropertyGrid1.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.PropertyGrid1.HelpVisible = False
        Me.PropertyGrid1.LargeButtons = False
        Me.PropertyGrid1.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.PropertyGrid1.Location = New System.Drawing.Point(8, 168)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(224, 216)
        Me.PropertyGrid1.TabIndex = 49
        Me.PropertyGrid1.Text = "PropertyGrid1"
        Me.PropertyGrid1.ToolbarVisible = False
        Me.PropertyGrid1.ViewBackColor = System.Drawing.SystemColors.Window
        Me.PropertyGrid1.ViewForeColor = System.Drawing.SystemColors.WindowText
        Me.PropertyGrid1.Visible = False
        '
        'BvUpDwnYScale
        '
        Me.BvUpDwnYScale.Increment = "1"
        Me.BvUpDwnYScale.Location = New System.Drawing.Point(8, 24)
        Me.BvUpDwnYScale.Maximum = "100M"
        Me.BvUpDwnYScale.Minimum = "1p"
        Me.BvUpDwnYScale.MinValToSignChange = "1p"
        Me.BvUpDwnYScale.Name = "BvUpDwnYScale"
        Me.BvUpDwnYScale.Size = New System.Drawing.Size(104, 20)
        Me.BvUpDwnYScale.StepType = BVUpDownH.BVUpDwnHeredado.TypeOfIncrement.Linear
        Me.BvUpDwnYScale.TabIndex = 48
        Me.BvUpDwnYScale.Text = "5"
        Me.BvUpDwnYScale.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.BvUpDwnYScale.Value = 5
        '
        'BvUpDwnGralScale
        '
        Me.BvUpDwnGralScale.Increment = "1"
        Me.BvUpDwnGralScale.Location = New System.Drawing.Point(136, 24)
        Me.BvUpDwnGralScale.Maximum = "100K"
        Me.BvUpDwnGralScale.Minimum = "1p"
        Me.BvUpDwnGralScale.MinValToSignChange = "1p"
        Me.BvUpDwnGralScale.Name = "BvUpDwnGralScale"
        Me.BvUpDwnGralScale.Size = New System.Drawing.Size(96, 20)
        Me.BvUpDwnGralScale.StepType = BVUpDownH.BVUpDwnHeredado.TypeOfIncrement.Linear
        Me.BvUpDwnGralScale.TabIndex = 47
        Me.BvUpDwnGralScale.Text = "5"
        Me.BvUpDwnGralScale.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.BvUpDwnGralScale.Value = 5
        '
        'BvUpDwnYEnd
        '
        Me.BvUpDwnYEnd.Increment = "1"
        Me.BvUpDwnYEnd.Location = New System.Drawing.Point(128, 144)
        Me.BvUpDwnYEnd.Maximum = "1G"
        Me.BvUpDwnYEnd.Minimum = "-1G"
        Me.BvUpDwnYEnd.MinValToSignChange = "100m"
        Me.BvUpDwnYEnd.Name = "BvUpDwnYEnd"
        Me.BvUpDwnYEnd.Size = New System.Drawing.Size(72, 20)
        Me.BvUpDwnYEnd.StepType = BVUpDownH.BVUpDwnHeredado.TypeOfIncrement.Exponential
        Me.BvUpDwnYEnd.TabIndex = 46
        Me.BvUpDwnYEnd.Text = "10"
        Me.BvUpDwnYEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.BvUpDwnYEnd.Value = 10
        '
        'BvUpDwnXEnd
        '
        Me.BvUpDwnXEnd.Increment = "1"
        Me.BvUpDwnXEnd.Location = New System.Drawing.Point(128, 120)
        Me.BvUpDwnXEnd.Maximum = "1G"
        Me.BvUpDwnXEnd.Minimum = "-1G"
        Me.BvUpDwnXEnd.MinValToSignChange = "100m"
        Me.BvUpDwnXEnd.Name = "BvUpDwnXEnd"
        Me.BvUpDwnXEnd.Size = New System.Drawing.Size(72, 20)
        Me.BvUpDwnXEnd.StepType = BVUpDownH.BVUpDwnHeredado.TypeOfIncrement.Exponential
        Me.BvUpDwnXEnd.TabIndex = 45
        Me.BvUpDwnXEnd.Text = "10"
        Me.BvUpDwnXEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.BvUpDwnXEnd.Value = 10
        '
        'BvUpDwnYStart
        '
        Me.BvUpDwnYStart.Increment = "1"
        Me.BvUpDwnYStart.Location = New System.Drawing.Point(8, 144)
        Me.BvUpDwnYStart.Maximum = "1G"
        Me.BvUpDwnYStart.Minimum = "-1G"
        Me.BvUpDwnYStart.MinValToSignChange = "100m"
        Me.BvUpDwnYStart.Name = "BvUpDwnYStart"
        Me.BvUpDwnYStart.Size = New System.Drawing.Size(72, 20)
        Me.BvUpDwnYStart.StepType = BVUpDownH.BVUpDwnHeredado.TypeOfIncrement.Exponential
        Me.BvUpDwnYStart.TabIndex = 44
        Me.BvUpDwnYStart.Text = "-10"
        Me.BvUpDwnYStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.BvUpDwnYStart.Value = -10
        '
        'BvUpDwnNPoints
        '
        Me.BvUpDwnNPoints.Increment = "1"
        Me.BvUpDwnNPoints.Location = New System.Drawing.Point(8, 64)
        Me.BvUpDwnNPoints.Maximum = "500"
        Me.BvUpDwnNPoints.Minimum = "20"
        Me.BvUpDwnNPoints.MinValToSignChange = "100m"
        Me.BvUpDwnNPoints.Name = "BvUpDwnNPoints"
        Me.BvUpDwnNPoints.Size = New System.Drawing.Size(88, 20)
        Me.BvUpDwnNPoints.StepType = BVUpDownH.BVUpDwnHeredado.TypeOfIncrement.Linear
        Me.BvUpDwnNPoints.TabIndex = 43
        Me.BvUpDwnNPoints.Text = "50"
        Me.BvUpDwnNPoints.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.BvUpDwnNPoints.Value = 50
        '
        'BvUpDwnXStart
        '
        Me.BvUpDwnXStart.Increment = "1"
        Me.BvUpDwnXStart.Location = New System.Drawing.Point(8, 120)
        Me.BvUpDwnXStart.Maximum = "1G"
        Me.BvUpDwnXStart.Minimum = "-1G"
        Me.BvUpDwnXStart.MinValToSignChange = "100m"
        Me.BvUpDwnXStart.Name = "BvUpDwnXStart"
        Me.BvUpDwnXStart.Size = New System.Drawing.Size(72, 20)
        Me.BvUpDwnXStart.StepType = BVUpDownH.BVUpDwnHeredado.TypeOfIncrement.Exponential
        Me.BvUpDwnXStart.TabIndex = 41
        Me.BvUpDwnXStart.Text = "-10"
        Me.BvUpDwnXStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.BvUpDwnXStart.Value = -10
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(96, 16)
        Me.Label6.TabIndex = 40
        Me.Label6.Text = "Number of Points"
        '
        'LblYScale
        '
        Me.LblYScale.Location = New System.Drawing.Point(8, 8)
        Me.LblYScale.Name = "LblYScale"
        Me.LblYScale.Size = New System.Drawing.Size(104, 16)
        Me.LblYScale.TabIndex = 38
        Me.LblYScale.Text = "Y Scale"
        Me.LblYScale.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ChkAutoScale
        '
        Me.ChkAutoScale.Checked = True
        Me.ChkAutoScale.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkAutoScale.Location = New System.Drawing.Point(8, 96)
        Me.ChkAutoScale.Name = "ChkAutoScale"
        Me.ChkAutoScale.Size = New System.Drawing.Size(88, 16)
        Me.ChkAutoScale.TabIndex = 36
        Me.ChkAutoScale.Text = "Auto Scale"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(200, 120)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 16)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "End X"
        '
        'LblEndY
        '
        Me.LblEndY.Location = New System.Drawing.Point(200, 144)
        Me.LblEndY.Name = "LblEndY"
        Me.LblEndY.Size = New System.Drawing.Size(40, 16)
        Me.LblEndY.TabIndex = 34
        Me.LblEndY.Text = "End Y"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(80, 120)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 16)
        Me.Label2.TabIndex = 31
        Me.Label2.Text = "Start X"
        '
        'LblStartY
        '
        Me.LblStartY.Location = New System.Drawing.Point(80, 144)
        Me.LblStartY.Name = "LblStartY"
        Me.LblStartY.Size = New System.Drawing.Size(40, 16)
        Me.LblStartY.TabIndex = 30
        Me.LblStartY.Text = "Start Y"
        '
        'LblGralScale
        '
        Me.LblGralScale.Location = New System.Drawing.Point(144, 8)
        Me.LblGralScale.Name = "LblGralScale"
        Me.LblGralScale.Size = New System.Drawing.Size(88, 16)
        Me.LblGralScale.TabIndex = 24
        Me.LblGralScale.Text = "Grl Scale"
        Me.LblGralScale.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(64, 64)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItemView, Me.MenuItemEdit, Me.MenuItemOptions, Me.MenuItemHelp})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemNew, Me.MenuItemOpen, Me.MenuItemSave, Me.MenuItemSaveAs, Me.MenuItem9})
        Me.MenuItem1.Text = "File"
        '
        'MenuItemNew
        '
        Me.MenuItemNew.Index = 0
        Me.MenuItemNew.Text = "New"
        '
        'MenuItemOpen
        '
        Me.MenuItemOpen.Index = 1
        Me.MenuItemOpen.Text = "Open"
        '
        'MenuItemSave
        '
        Me.MenuItemSave.Index = 2
        Me.MenuItemSave.Text = "Save"
        '
        'MenuItemSaveAs
        '
        Me.MenuItemSaveAs.Index = 3
        Me.MenuItemSaveAs.Text = "Save As..."
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 4
        Me.MenuItem9.Text = "-"
        '
        'MenuItemView
        '
        Me.MenuItemView.Index = 1
        Me.MenuItemView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemScreenMode, Me.MenuItemPrinterMode, Me.MenuItemUserMode, Me.MenuItem19, Me.MenuItemShowStats, Me.MenuItemShowFunc, Me.MenuItemShow3DAxis, Me.MenuItemEnEngRefresh, Me.MnuItmSepn, Me.MnuItmFullScreen})
        Me.MenuItemView.Text = "View"
        '
        'MenuItemScreenMode
        '
        Me.MenuItemScreenMode.Checked = True
        Me.MenuItemScreenMode.Index = 0
        Me.MenuItemScreenMode.Text = "Screen Mode"
        '
        'MenuItemPrinterMode
        '
        Me.MenuItemPrinterMode.Index = 1
        Me.MenuItemPrinterMode.Text = "Printer Mode"
        '
        'MenuItemUserMode
        '
        Me.MenuItemUserMode.Index = 2
        Me.MenuItemUserMode.Text = "User Mode"
        '
        'MenuItem19
        '
        Me.MenuItem19.Index = 3
        Me.MenuItem19.Text = "-"
        '
        'MenuItemShowStats
        '
        Me.MenuItemShowStats.Checked = True
        Me.MenuItemShowStats.Index = 4
        Me.MenuItemShowStats.Text = "Show Statistics"
        '
        'MenuItemShowFunc
        '
        Me.MenuItemShowFunc.Checked = True
        Me.MenuItemShowFunc.Index = 5
        Me.MenuItemShowFunc.Text = "Show Function"
        '
        'MenuItemShow3DAxis
        '
        Me.MenuItemShow3DAxis.Checked = True
        Me.MenuItemShow3DAxis.Index = 6
        Me.MenuItemShow3DAxis.Text = "Show 3D Axis"
        '
        'MenuItemEnEngRefresh
        '
        Me.MenuItemEnEngRefresh.Checked = True
        Me.MenuItemEnEngRefresh.Index = 7
        Me.MenuItemEnEngRefresh.Text = "Enable Engine Refresh"
        '
        'MnuItmSepn
        '
        Me.MnuItmSepn.Index = 8
        Me.MnuItmSepn.Text = "-"
        '
        'MnuItmFullScreen
        '
        Me.MnuItmFullScreen.Index = 9
        Me.MnuItmFullScreen.Text = "Toggle Full Screen"
        '
        'MenuItemEdit
        '
        Me.MenuItemEdit.Index = 2
        Me.MenuItemEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemCopy})
        Me.MenuItemEdit.Text = "Edit"
        '
        'MenuItemCopy
        '
        Me.MenuItemCopy.Index = 0
        Me.MenuItemCopy.Text = "Copy To ClipBoard"
        '
        'MenuItemOptions
        '
        Me.MenuItemOptions.Index = 3
        Me.MenuItemOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MnuItmRunDemo, Me.MenuItemNewGraph, Me.MenuItemConfig, Me.MenuItem18, Me.MnuItmColorFire, Me.MnuItmColorEmerald, Me.MnuItmColorNViolet, Me.MnuItmColorCustom})
        Me.MenuItemOptions.Text = "Options"
        '
        'MnuItmRunDemo
        '
        Me.MnuItmRunDemo.Index = 0
        Me.MnuItmRunDemo.Text = "Run Demo"
        '
        'MenuItemNewGraph
        '
        Me.MenuItemNewGraph.Index = 1
        Me.MenuItemNewGraph.Text = "Create New Graph"
        '
        'MenuItemConfig
        '
        Me.MenuItemConfig.Index = 2
        Me.MenuItemConfig.Text = "Configurations..."
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 3
        Me.MenuItem18.Text = "-"
        '
        'MnuItmColorFire
        '
        Me.MnuItmColorFire.Checked = True
        Me.MnuItmColorFire.Index = 4
        Me.MnuItmColorFire.Text = "Color Fire"
        '
        'MnuItmColorEmerald
        '
        Me.MnuItmColorEmerald.Index = 5
        Me.MnuItmColorEmerald.Text = "Color Emerald"
        '
        'MnuItmColorNViolet
        '
        Me.MnuItmColorNViolet.Index = 6
        Me.MnuItmColorNViolet.Text = "New Violet"
        '
        'MenuItemHelp
        '
        Me.MenuItemHelp.Index = 4
        Me.MenuItemHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemAbout})
        Me.MenuItemHelp.Text = "Help"
        '
        'MenuItemAbout
        '
        Me.MenuItemAbout.Index = 0
        Me.MenuItemAbout.Text = "ABout"
        '
        'SttsBrMain
        '
        Me.SttsBrMain.Location = New System.Drawing.Point(0, 435)
        Me.SttsBrMain.Name = "SttsBrMain"
        Me.SttsBrMain.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.SttsBrPnl1})
        Me.SttsBrMain.ShowPanels = True
        Me.SttsBrMain.Size = New System.Drawing.Size(800, 22)
        Me.SttsBrMain.TabIndex = 28
        '
        'SttsBrPnl1
        '
        Me.SttsBrPnl1.Width = 200
        '
        'ToolBarMain
        '
        Me.ToolBarMain.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ToolBarMain.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.TlBarBtnRun, Me.TlBarBtnSep2, Me.TlBarBtnAnimatMode, Me.TlBarBtnSep3, Me.btnStpBwdDemo, Me.btnRunDemo, Me.btnStpFwdDemo, Me.TlBrbtnSep1, Me.btnShowBarrierProp, Me.btnShowParseBarrierProp, Me.TlBrbtnSep2, Me.TlBrBtnDemo1, Me.TlBrBtnDemo2})
        Me.ToolBarMain.ButtonSize = New System.Drawing.Size(23, 23)
        Me.ToolBarMain.DropDownArrows = True
        Me.ToolBarMain.ImageList = Me.ImgLstTlBrMain
        Me.ToolBarMain.Location = New System.Drawing.Point(0, 0)
        Me.ToolBarMain.Name = "ToolBarMain"
        Me.ToolBarMain.ShowToolTips = True
        Me.ToolBarMain.Size = New System.Drawing.Size(800, 44)
        Me.ToolBarMain.TabIndex = 29
        '
        'TlBarBtnRun
        '
        Me.TlBarBtnRun.DropDownMenu = Me.ContextMenu1
        Me.TlBarBtnRun.ImageIndex = 0
        Me.TlBarBtnRun.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.TlBarBtnRun.ToolTipText = "Redraw Function"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemC, Me.MenuItemX, Me.MenuItemXY, Me.MenuItemView0, Me.MenuItemM, Me.MenuItemA, Me.MenuItemR, Me.MenuItemI, Me.MenuItemView1, Me.MenuItemAngColor})
        '
        'MenuItemC
        '
        Me.MenuItemC.Checked = True
        Me.MenuItemC.Index = 0
        Me.MenuItemC.Text = "Complex"
        '
        'MenuItemX
        '
        Me.MenuItemX.Index = 1
        Me.MenuItemX.Text = "F(x) function"
        Me.MenuItemX.Visible = False
        '
        'MenuItemXY
        '
        Me.MenuItemXY.Index = 2
        Me.MenuItemXY.Text = "F(x,y) Function"
        '
        'MenuItemView0
        '
        Me.MenuItemView0.Index = 3
        Me.MenuItemView0.Text = "-"
        '
        'MenuItemM
        '
        Me.MenuItemM.Checked = True
        Me.MenuItemM.Index = 4
        Me.MenuItemM.Text = "Module"
        '
        'MenuItemA
        '
        Me.MenuItemA.Index = 5
        Me.MenuItemA.Text = "Angle"
        '
        'MenuItemR
        '
        Me.MenuItemR.Index = 6
        Me.MenuItemR.Text = "Real Part"
        '
        'MenuItemI
        '
        Me.MenuItemI.Index = 7
        Me.MenuItemI.Text = "Imaginary Part"
        '
        'MenuItemView1
        '
        Me.MenuItemView1.Index = 8
        Me.MenuItemView1.Text = "-"
        '
        'MenuItemAngColor
        '
        Me.MenuItemAngColor.Index = 9
        Me.MenuItemAngColor.Text = "Show Angle Color"
        '
        'TlBarBtnSep2
        '
        Me.TlBarBtnSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'TlBarBtnAnimatMode
        '
        Me.TlBarBtnAnimatMode.ImageIndex = 1
        Me.TlBarBtnAnimatMode.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.TlBarBtnAnimatMode.ToolTipText = "Toggle Animation Mode"
        '
        'TlBarBtnSep3
        '
        Me.TlBarBtnSep3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnStpBwdDemo
        '
        Me.btnStpBwdDemo.ImageIndex = 2
        Me.btnStpBwdDemo.Visible = False
        '
        'btnRunDemo
        '
        Me.btnRunDemo.ImageIndex = 3
        Me.btnRunDemo.Visible = False
        '
        'btnStpFwdDemo
        '
        Me.btnStpFwdDemo.ImageIndex = 4
        Me.btnStpFwdDemo.Visible = False
        '
        'TlBrbtnSep1
        '
        Me.TlBrbtnSep1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'btnShowBarrierProp
        '
        Me.btnShowBarrierProp.ImageIndex = 7
        Me.btnShowBarrierProp.Visible = False
        '
        'btnShowParseBarrierProp
        '
        Me.btnShowParseBarrierProp.ImageIndex = 8
        Me.btnShowParseBarrierProp.Visible = False
        '
        'TlBrbtnSep2
        '
        Me.TlBrbtnSep2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'TlBrBtnDemo1
        '
        Me.TlBrBtnDemo1.ImageIndex = 9
        Me.TlBrBtnDemo1.Visible = False
        '
        'TlBrBtnDemo2
        '
        Me.TlBrBtnDemo2.ImageIndex = 10
        Me.TlBrBtnDemo2.Visible = False
        '
        'ImgLstTlBrMain
        '
        Me.ImgLstTlBrMain.ColorDepth = System.Windows.Forms.ColorDepth.Depth16Bit
        Me.ImgLstTlBrMain.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImgLstTlBrMain.ImageStream = CType(resources.GetObject("ImgLstTlBrMain.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstTlBrMain.TransparentColor = System.Drawing.Color.Transparent
        '
        'MenuItem17
        '
        Me.MenuItem17.Index = -1
        Me.MenuItem17.Text = ""
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(256, 80)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(536, 384)
        Me.Panel1.TabIndex = 33
        '
        'CboString2Parse
        '
        Me.CboString2Parse.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboString2Parse.Location = New System.Drawing.Point(256, 48)
        Me.CboString2Parse.Name = "CboString2Parse"
        Me.CboString2Parse.Size = New System.Drawing.Size(536, 24)
        Me.CboString2Parse.TabIndex = 34
        '
        'MnuItmColorCustom
        '
        Me.MnuItmColorCustom.Index = 7
        Me.MnuItmColorCustom.Text = "Custom"
        '
        'BVFrm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(800, 457)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolBarMain)
        Me.Controls.Add(Me.SttsBrMain)
        Me.Controls.Add(Me.TabCtlMain)
        Me.Controls.Add(Me.CboString2Parse)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "BVFrm"
        Me.Text = "Bode Viewer XP"
        Me.TabCtlMain.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.SttsBrPnl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
