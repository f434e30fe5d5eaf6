Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    '*****************************************************************************************************************
    '* Required by the Windows Form Designer
    '*****************************************************************************************************************
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFuelMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenIgnitionMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenDesiredLambdaMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportFuelMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportIgnitionMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportDesiredLambdaMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportFuelMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportIgnitionMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportDesiredLambdaMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuOpenFuelTable = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuOpenIgnitionTable = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuOpenDesiredLambdaTable = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuImportFromDataAcq = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuFileCompare = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EngineMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFindEcu = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFindEcuQuick = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuChargeTime = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSetupSensors = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTpsQuickCal = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTpsAutoCal = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSetupUserSensors = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDigitalNames = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuSetupTables = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSetupLight = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUav = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuStopEngine = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuDiagnostics = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuOutputDiagnostics = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuInputDiagnostics = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTriggerDiagnostics = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPeakAndHold = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator26 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuStatus = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuStatus1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuTuning = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuBasic = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuFuel = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuFuelAngle = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuIgnition = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator25 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuLambdaControl = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuDesiredLambda = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuLambdaArray = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuFuelCompensation = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAFcomp = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCFcomp = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCylinderCompFuel = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuMapCompFuelNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuBaroCompFuel = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuAWBcomp = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuIgnitionComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAIcomp = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCIcomp = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuCylinderComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuAccelComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuStartingComp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuDigitalOutputs = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuOnOff = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuPwm = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPwm1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPwm2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPwm3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPwm4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPwm5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPwm6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPwm7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPwm8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHbridge = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHbridge1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHbridge2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHbridge3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHbridge4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuIac = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuUser = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUser0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUser1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUser2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUser3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUser4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUser5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUser6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUser7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUserDigitalInputs = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUserCut = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuDigitalInputs = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuOilInjection = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSpeedo = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSpeedLimit = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuLaunchControl = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuAntiLagControl = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTractionControl = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuKnock = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuEtc = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSecondaryTables = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuTuningSlider = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator27 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuEcuNotes = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuSaveEcuData = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuPassword = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuData = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUserData = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDisplay0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDisplay1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDisplay2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator24 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu3dFuel = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu3dIgnition = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu3dLambdaDesired = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu3dLambdaCorrection = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator()
        Me.menu2DGraph = New System.Windows.Forms.ToolStripMenuItem()
        Me.menu3dGraph = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuRealTimePlot = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuFuelFactors = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuIgnitionFactor = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.MenuSystemColors = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuResetWindowPositions = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCloseAllWindows = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCloseCurrentWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCopyToClipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPrintClipBoard = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDataAcqusition = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDataAcqChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDataAcq = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDataExpander = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDataExpanderSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCanBus = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelpManual = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuHelpChm = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuWireDiagram = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSystemInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator()
        Me.UpdateFirmware = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuUpdateEtcFirmware = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator()
        Me.ResetEepromMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSpecialDiagnostics = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuReBoot = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuEthernetSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuExtra = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuDebug = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuResetStartup = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator30 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuViewer = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.FuelButton = New System.Windows.Forms.ToolStripButton()
        Me.IgnitionButton = New System.Windows.Forms.ToolStripButton()
        Me.TuningSliderButton = New System.Windows.Forms.ToolStripButton()
        Me.SaveButton = New System.Windows.Forms.ToolStripButton()
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusBarLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusBarLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusBarLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusBarLabel4 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusBarLabel6 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ecuNotesLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusBarLabel5 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripAddButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripAddSubText = New MyToolStripTextBox()
        Me.ToolStripSubButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMultButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripMultDivideText = New MyToolStripTextBox()
        Me.ToolStripDivideButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSmoothButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator28 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripAfrLabel = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripAfrText = New MyToolStripTextBox()
        Me.toolStripGradientButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.MarkerButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.MarkerButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.MarkerButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.MarkerButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator29 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.menuPwmTable = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.myImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.menuVvc = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.EngineMenu, Me.MenuDiagnostics, Me.MenuTuning, Me.MenuView, Me.menuDataAcqusition, Me.HelpMenu})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(1408, 24)
        Me.MenuStrip.TabIndex = 5
        Me.MenuStrip.Text = "MenuStrip"
        '
        'FileMenu
        '
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.OpenFuelMenu, Me.OpenIgnitionMenu, Me.OpenDesiredLambdaMenu, Me.ToolStripSeparator3, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ToolStripSeparator6, Me.ExportMenuItem, Me.ImportMenuItem, Me.ToolStripSeparator4, Me.menuFileCompare, Me.ExitToolStripMenuItem})
        Me.FileMenu.ImageTransparentColor = System.Drawing.SystemColors.ActiveBorder
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.Size = New System.Drawing.Size(37, 20)
        Me.FileMenu.Text = "&File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Image = CType(resources.GetObject("OpenToolStripMenuItem.Image"), System.Drawing.Image)
        Me.OpenToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Black
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.OpenToolStripMenuItem.Text = "&Open Tuning File from PC"
        '
        'OpenFuelMenu
        '
        Me.OpenFuelMenu.Name = "OpenFuelMenu"
        Me.OpenFuelMenu.Size = New System.Drawing.Size(255, 22)
        Me.OpenFuelMenu.Text = "Open Fuel Table"
        Me.OpenFuelMenu.Visible = False
        '
        'OpenIgnitionMenu
        '
        Me.OpenIgnitionMenu.Name = "OpenIgnitionMenu"
        Me.OpenIgnitionMenu.Size = New System.Drawing.Size(255, 22)
        Me.OpenIgnitionMenu.Text = "Open Ignition Table"
        Me.OpenIgnitionMenu.Visible = False
        '
        'OpenDesiredLambdaMenu
        '
        Me.OpenDesiredLambdaMenu.Name = "OpenDesiredLambdaMenu"
        Me.OpenDesiredLambdaMenu.Size = New System.Drawing.Size(255, 22)
        Me.OpenDesiredLambdaMenu.Text = "Open Desired Lambda Table"
        Me.OpenDesiredLambdaMenu.Visible = False
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(252, 6)
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Image = CType(resources.GetObject("SaveToolStripMenuItem.Image"), System.Drawing.Image)
        Me.SaveToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Black
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.SaveToolStripMenuItem.Text = "&Save Tuning File to PC"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save Tuning File to PC &As"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(252, 6)
        '
        'ExportMenuItem
        '
        Me.ExportMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportFuelMenu, Me.ExportIgnitionMenu, Me.ExportDesiredLambdaMenu})
        Me.ExportMenuItem.Name = "ExportMenuItem"
        Me.ExportMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.ExportMenuItem.Text = "Export"
        '
        'ExportFuelMenu
        '
        Me.ExportFuelMenu.Name = "ExportFuelMenu"
        Me.ExportFuelMenu.Size = New System.Drawing.Size(245, 22)
        Me.ExportFuelMenu.Text = "Fuel Table to csv File"
        '
        'ExportIgnitionMenu
        '
        Me.ExportIgnitionMenu.Name = "ExportIgnitionMenu"
        Me.ExportIgnitionMenu.Size = New System.Drawing.Size(245, 22)
        Me.ExportIgnitionMenu.Text = "Ignition Table to csv File"
        '
        'ExportDesiredLambdaMenu
        '
        Me.ExportDesiredLambdaMenu.Name = "ExportDesiredLambdaMenu"
        Me.ExportDesiredLambdaMenu.Size = New System.Drawing.Size(245, 22)
        Me.ExportDesiredLambdaMenu.Text = "Desired Lambda Table to csv File"
        '
        'ImportMenuItem
        '
        Me.ImportMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportFuelMenu, Me.ImportIgnitionMenu, Me.ImportDesiredLambdaMenu, Me.menuOpenFuelTable, Me.menuOpenIgnitionTable, Me.menuOpenDesiredLambdaTable, Me.menuImportFromDataAcq})
        Me.ImportMenuItem.Name = "ImportMenuItem"
        Me.ImportMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.ImportMenuItem.Text = "Import"
        '
        'ImportFuelMenu
        '
        Me.ImportFuelMenu.Name = "ImportFuelMenu"
        Me.ImportFuelMenu.Size = New System.Drawing.Size(281, 22)
        Me.ImportFuelMenu.Text = "Fuel Table from csv File"
        '
        'ImportIgnitionMenu
        '
        Me.ImportIgnitionMenu.Name = "ImportIgnitionMenu"
        Me.ImportIgnitionMenu.Size = New System.Drawing.Size(281, 22)
        Me.ImportIgnitionMenu.Text = "Igntion Table from csv File"
        '
        'ImportDesiredLambdaMenu
        '
        Me.ImportDesiredLambdaMenu.Name = "ImportDesiredLambdaMenu"
        Me.ImportDesiredLambdaMenu.Size = New System.Drawing.Size(281, 22)
        Me.ImportDesiredLambdaMenu.Text = "Desired Lambda Table from csv File"
        '
        'menuOpenFuelTable
        '
        Me.menuOpenFuelTable.Name = "menuOpenFuelTable"
        Me.menuOpenFuelTable.Size = New System.Drawing.Size(281, 22)
        Me.menuOpenFuelTable.Text = "Fuel Table from Tuning File (ped)"
        '
        'menuOpenIgnitionTable
        '
        Me.menuOpenIgnitionTable.Name = "menuOpenIgnitionTable"
        Me.menuOpenIgnitionTable.Size = New System.Drawing.Size(281, 22)
        Me.menuOpenIgnitionTable.Text = "Ignition Table from Tuning File (ped)"
        '
        'menuOpenDesiredLambdaTable
        '
        Me.menuOpenDesiredLambdaTable.Name = "menuOpenDesiredLambdaTable"
        Me.menuOpenDesiredLambdaTable.Size = New System.Drawing.Size(281, 22)
        Me.menuOpenDesiredLambdaTable.Text = "Desired Lambda Table from Tuning File"
        '
        'menuImportFromDataAcq
        '
        Me.menuImportFromDataAcq.Name = "menuImportFromDataAcq"
        Me.menuImportFromDataAcq.Size = New System.Drawing.Size(281, 22)
        Me.menuImportFromDataAcq.Text = "From Data Acquisition csv File"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(252, 6)
        '
        'menuFileCompare
        '
        Me.menuFileCompare.Name = "menuFileCompare"
        Me.menuFileCompare.Size = New System.Drawing.Size(255, 22)
        Me.menuFileCompare.Text = "Tuning File Compare"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(255, 22)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'EngineMenu
        '
        Me.EngineMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuFindEcu, Me.menuFindEcuQuick, Me.MenuSetup, Me.menuChargeTime, Me.MenuSetupSensors, Me.menuTpsQuickCal, Me.menuTpsAutoCal, Me.menuSetupUserSensors, Me.menuDigitalNames, Me.MenuSetupTables, Me.menuSetupLight, Me.menuUav, Me.ToolStripSeparator11, Me.MenuStopEngine})
        Me.EngineMenu.Name = "EngineMenu"
        Me.EngineMenu.Size = New System.Drawing.Size(55, 20)
        Me.EngineMenu.Text = "&Engine"
        '
        'MenuFindEcu
        '
        Me.MenuFindEcu.Name = "MenuFindEcu"
        Me.MenuFindEcu.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.U), System.Windows.Forms.Keys)
        Me.MenuFindEcu.Size = New System.Drawing.Size(199, 22)
        Me.MenuFindEcu.Text = "Find ECU"
        '
        'menuFindEcuQuick
        '
        Me.menuFindEcuQuick.Name = "menuFindEcuQuick"
        Me.menuFindEcuQuick.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.menuFindEcuQuick.Size = New System.Drawing.Size(199, 22)
        Me.menuFindEcuQuick.Text = "Quick Find ECU"
        '
        'MenuSetup
        '
        Me.MenuSetup.Name = "MenuSetup"
        Me.MenuSetup.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.MenuSetup.Size = New System.Drawing.Size(199, 22)
        Me.MenuSetup.Text = "Setup Engine"
        '
        'menuChargeTime
        '
        Me.menuChargeTime.Name = "menuChargeTime"
        Me.menuChargeTime.Size = New System.Drawing.Size(199, 22)
        Me.menuChargeTime.Text = "Setup Coil Charge Time"
        '
        'MenuSetupSensors
        '
        Me.MenuSetupSensors.Name = "MenuSetupSensors"
        Me.MenuSetupSensors.Size = New System.Drawing.Size(199, 22)
        Me.MenuSetupSensors.Text = "Setup Sensors"
        '
        'menuTpsQuickCal
        '
        Me.menuTpsQuickCal.Name = "menuTpsQuickCal"
        Me.menuTpsQuickCal.Size = New System.Drawing.Size(199, 22)
        Me.menuTpsQuickCal.Text = "TPS Quick Calibrate"
        '
        'menuTpsAutoCal
        '
        Me.menuTpsAutoCal.Name = "menuTpsAutoCal"
        Me.menuTpsAutoCal.Size = New System.Drawing.Size(199, 22)
        Me.menuTpsAutoCal.Text = "TPS Auto Cal"
        '
        'menuSetupUserSensors
        '
        Me.menuSetupUserSensors.Name = "menuSetupUserSensors"
        Me.menuSetupUserSensors.Size = New System.Drawing.Size(199, 22)
        Me.menuSetupUserSensors.Text = "Setup User Data"
        '
        'menuDigitalNames
        '
        Me.menuDigitalNames.Name = "menuDigitalNames"
        Me.menuDigitalNames.Size = New System.Drawing.Size(199, 22)
        Me.menuDigitalNames.Text = "Setup Digital Names"
        '
        'MenuSetupTables
        '
        Me.MenuSetupTables.Name = "MenuSetupTables"
        Me.MenuSetupTables.Size = New System.Drawing.Size(199, 22)
        Me.MenuSetupTables.Text = "Setup Tables"
        '
        'menuSetupLight
        '
        Me.menuSetupLight.Name = "menuSetupLight"
        Me.menuSetupLight.Size = New System.Drawing.Size(199, 22)
        Me.menuSetupLight.Text = "Info Light Config"
        '
        'menuUav
        '
        Me.menuUav.Name = "menuUav"
        Me.menuUav.Size = New System.Drawing.Size(199, 22)
        Me.menuUav.Text = "Setup UAV"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(196, 6)
        '
        'MenuStopEngine
        '
        Me.MenuStopEngine.Name = "MenuStopEngine"
        Me.MenuStopEngine.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.MenuStopEngine.Size = New System.Drawing.Size(199, 22)
        Me.MenuStopEngine.Text = "Stop Engine"
        '
        'MenuDiagnostics
        '
        Me.MenuDiagnostics.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuOutputDiagnostics, Me.MenuInputDiagnostics, Me.MenuTriggerDiagnostics, Me.menuPeakAndHold, Me.ToolStripSeparator26, Me.MenuStatus, Me.menuStatus1})
        Me.MenuDiagnostics.Name = "MenuDiagnostics"
        Me.MenuDiagnostics.Size = New System.Drawing.Size(80, 20)
        Me.MenuDiagnostics.Text = "Diagnostics"
        '
        'MenuOutputDiagnostics
        '
        Me.MenuOutputDiagnostics.Name = "MenuOutputDiagnostics"
        Me.MenuOutputDiagnostics.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.MenuOutputDiagnostics.Size = New System.Drawing.Size(243, 22)
        Me.MenuOutputDiagnostics.Text = "Output"
        '
        'MenuInputDiagnostics
        '
        Me.MenuInputDiagnostics.Name = "MenuInputDiagnostics"
        Me.MenuInputDiagnostics.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.MenuInputDiagnostics.Size = New System.Drawing.Size(243, 22)
        Me.MenuInputDiagnostics.Text = "Input"
        '
        'MenuTriggerDiagnostics
        '
        Me.MenuTriggerDiagnostics.Name = "MenuTriggerDiagnostics"
        Me.MenuTriggerDiagnostics.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.MenuTriggerDiagnostics.Size = New System.Drawing.Size(243, 22)
        Me.MenuTriggerDiagnostics.Text = "Trigger/Sync"
        '
        'menuPeakAndHold
        '
        Me.menuPeakAndHold.Name = "menuPeakAndHold"
        Me.menuPeakAndHold.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.menuPeakAndHold.Size = New System.Drawing.Size(243, 22)
        Me.menuPeakAndHold.Text = "Injector"
        '
        'ToolStripSeparator26
        '
        Me.ToolStripSeparator26.Name = "ToolStripSeparator26"
        Me.ToolStripSeparator26.Size = New System.Drawing.Size(240, 6)
        '
        'MenuStatus
        '
        Me.MenuStatus.Name = "MenuStatus"
        Me.MenuStatus.ShortcutKeys = CType(((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.MenuStatus.Size = New System.Drawing.Size(243, 22)
        Me.MenuStatus.Text = "System Status"
        '
        'menuStatus1
        '
        Me.menuStatus1.Name = "menuStatus1"
        Me.menuStatus1.ShortcutKeys = CType(((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.menuStatus1.Size = New System.Drawing.Size(243, 22)
        Me.menuStatus1.Text = "System Information"
        '
        'MenuTuning
        '
        Me.MenuTuning.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuBasic, Me.MenuFuel, Me.menuFuelAngle, Me.MenuIgnition, Me.ToolStripSeparator25, Me.MenuLambdaControl, Me.MenuDesiredLambda, Me.MenuLambdaArray, Me.ToolStripSeparator10, Me.menuFuelCompensation, Me.menuIgnitionComp, Me.ToolStripSeparator12, Me.MenuAccelComp, Me.menuStartingComp, Me.ToolStripSeparator13, Me.MenuDigitalOutputs, Me.MenuIac, Me.ToolStripSeparator16, Me.menuUser, Me.menuUserCut, Me.MenuDigitalInputs, Me.menuOilInjection, Me.menuSpeedo, Me.menuSpeedLimit, Me.menuLaunchControl, Me.menuAntiLagControl, Me.menuTractionControl, Me.menuKnock, Me.menuEtc, Me.menuVvc, Me.menuSecondaryTables, Me.ToolStripSeparator23, Me.menuTuningSlider, Me.ToolStripSeparator27, Me.menuEcuNotes, Me.ToolStripSeparator14, Me.MenuSaveEcuData, Me.MenuPassword})
        Me.MenuTuning.Name = "MenuTuning"
        Me.MenuTuning.Size = New System.Drawing.Size(57, 20)
        Me.MenuTuning.Text = "&Tuning"
        '
        'menuBasic
        '
        Me.menuBasic.Name = "menuBasic"
        Me.menuBasic.Size = New System.Drawing.Size(320, 22)
        Me.menuBasic.Text = "Basic Configuration"
        '
        'MenuFuel
        '
        Me.MenuFuel.Name = "MenuFuel"
        Me.MenuFuel.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.MenuFuel.Size = New System.Drawing.Size(320, 22)
        Me.MenuFuel.Text = "Fuel Table"
        '
        'menuFuelAngle
        '
        Me.menuFuelAngle.Name = "menuFuelAngle"
        Me.menuFuelAngle.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.menuFuelAngle.Size = New System.Drawing.Size(320, 22)
        Me.menuFuelAngle.Text = "Fuel Angle"
        '
        'MenuIgnition
        '
        Me.MenuIgnition.Name = "MenuIgnition"
        Me.MenuIgnition.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.MenuIgnition.Size = New System.Drawing.Size(320, 22)
        Me.MenuIgnition.Text = "Ignition Table"
        '
        'ToolStripSeparator25
        '
        Me.ToolStripSeparator25.Name = "ToolStripSeparator25"
        Me.ToolStripSeparator25.Size = New System.Drawing.Size(317, 6)
        '
        'MenuLambdaControl
        '
        Me.MenuLambdaControl.Name = "MenuLambdaControl"
        Me.MenuLambdaControl.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.MenuLambdaControl.Size = New System.Drawing.Size(320, 22)
        Me.MenuLambdaControl.Text = "Closed  Loop Lambda/AFR Control"
        '
        'MenuDesiredLambda
        '
        Me.MenuDesiredLambda.Name = "MenuDesiredLambda"
        Me.MenuDesiredLambda.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.MenuDesiredLambda.Size = New System.Drawing.Size(320, 22)
        Me.MenuDesiredLambda.Text = "Closed Loop Target Lambda/AFR Table"
        '
        'MenuLambdaArray
        '
        Me.MenuLambdaArray.Name = "MenuLambdaArray"
        Me.MenuLambdaArray.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.MenuLambdaArray.Size = New System.Drawing.Size(320, 22)
        Me.MenuLambdaArray.Text = "Closed Loop Long Term Factor Table "
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(317, 6)
        '
        'menuFuelCompensation
        '
        Me.menuFuelCompensation.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuAFcomp, Me.menuCFcomp, Me.menuCylinderCompFuel, Me.menuMapCompFuelNew, Me.menuBaroCompFuel, Me.MenuAWBcomp})
        Me.menuFuelCompensation.Name = "menuFuelCompensation"
        Me.menuFuelCompensation.Size = New System.Drawing.Size(320, 22)
        Me.menuFuelCompensation.Text = "Fuel Compensation"
        '
        'menuAFcomp
        '
        Me.menuAFcomp.Name = "menuAFcomp"
        Me.menuAFcomp.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.menuAFcomp.Size = New System.Drawing.Size(304, 22)
        Me.menuAFcomp.Text = "Air Temp Compensation"
        '
        'menuCFcomp
        '
        Me.menuCFcomp.Name = "menuCFcomp"
        Me.menuCFcomp.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.menuCFcomp.Size = New System.Drawing.Size(304, 22)
        Me.menuCFcomp.Text = "Coolant Temp Compensation"
        '
        'menuCylinderCompFuel
        '
        Me.menuCylinderCompFuel.Name = "menuCylinderCompFuel"
        Me.menuCylinderCompFuel.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.menuCylinderCompFuel.Size = New System.Drawing.Size(304, 22)
        Me.menuCylinderCompFuel.Text = "Cylinder Compensation"
        '
        'menuMapCompFuelNew
        '
        Me.menuMapCompFuelNew.Name = "menuMapCompFuelNew"
        Me.menuMapCompFuelNew.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.menuMapCompFuelNew.Size = New System.Drawing.Size(304, 22)
        Me.menuMapCompFuelNew.Text = "MAP Compensation"
        '
        'menuBaroCompFuel
        '
        Me.menuBaroCompFuel.Name = "menuBaroCompFuel"
        Me.menuBaroCompFuel.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.menuBaroCompFuel.Size = New System.Drawing.Size(304, 22)
        Me.menuBaroCompFuel.Text = "Barometer Compensation"
        '
        'MenuAWBcomp
        '
        Me.MenuAWBcomp.Name = "MenuAWBcomp"
        Me.MenuAWBcomp.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.MenuAWBcomp.Size = New System.Drawing.Size(304, 22)
        Me.MenuAWBcomp.Text = "Battery Compensation"
        '
        'menuIgnitionComp
        '
        Me.menuIgnitionComp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuAIcomp, Me.menuCIcomp, Me.MenuCylinderComp})
        Me.menuIgnitionComp.Name = "menuIgnitionComp"
        Me.menuIgnitionComp.Size = New System.Drawing.Size(320, 22)
        Me.menuIgnitionComp.Text = "Ignition Compensation"
        '
        'menuAIcomp
        '
        Me.menuAIcomp.Name = "menuAIcomp"
        Me.menuAIcomp.ShortcutKeys = CType(((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.menuAIcomp.Size = New System.Drawing.Size(300, 22)
        Me.menuAIcomp.Text = "Air Temp Compensation"
        '
        'menuCIcomp
        '
        Me.menuCIcomp.Name = "menuCIcomp"
        Me.menuCIcomp.ShortcutKeys = CType(((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.menuCIcomp.Size = New System.Drawing.Size(300, 22)
        Me.menuCIcomp.Text = "Coolant Temp Compensation"
        '
        'MenuCylinderComp
        '
        Me.MenuCylinderComp.Name = "MenuCylinderComp"
        Me.MenuCylinderComp.ShortcutKeys = CType(((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.MenuCylinderComp.Size = New System.Drawing.Size(300, 22)
        Me.MenuCylinderComp.Text = "Cylinder Compensation"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(317, 6)
        '
        'MenuAccelComp
        '
        Me.MenuAccelComp.Name = "MenuAccelComp"
        Me.MenuAccelComp.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.MenuAccelComp.Size = New System.Drawing.Size(320, 22)
        Me.MenuAccelComp.Text = "Accel/Decel Compensation"
        '
        'menuStartingComp
        '
        Me.menuStartingComp.Name = "menuStartingComp"
        Me.menuStartingComp.Size = New System.Drawing.Size(320, 22)
        Me.menuStartingComp.Text = "Starting Compensation"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(317, 6)
        '
        'MenuDigitalOutputs
        '
        Me.MenuDigitalOutputs.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuOnOff, Me.MenuPwm, Me.menuHbridge})
        Me.MenuDigitalOutputs.Name = "MenuDigitalOutputs"
        Me.MenuDigitalOutputs.Size = New System.Drawing.Size(320, 22)
        Me.MenuDigitalOutputs.Text = "Digital Outputs"
        '
        'menuOnOff
        '
        Me.menuOnOff.Name = "menuOnOff"
        Me.menuOnOff.Size = New System.Drawing.Size(168, 22)
        Me.menuOnOff.Text = "On/Off Control"
        '
        'MenuPwm
        '
        Me.MenuPwm.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuPwm1, Me.menuPwm2, Me.menuPwm3, Me.menuPwm4, Me.menuPwm5, Me.menuPwm6, Me.menuPwm7, Me.menuPwm8})
        Me.MenuPwm.Name = "MenuPwm"
        Me.MenuPwm.Size = New System.Drawing.Size(168, 22)
        Me.MenuPwm.Text = "Table Based PWM"
        '
        'menuPwm1
        '
        Me.menuPwm1.Name = "menuPwm1"
        Me.menuPwm1.Size = New System.Drawing.Size(236, 22)
        Me.menuPwm1.Text = "Digital Output #1 - PWM Table"
        '
        'menuPwm2
        '
        Me.menuPwm2.Name = "menuPwm2"
        Me.menuPwm2.Size = New System.Drawing.Size(236, 22)
        Me.menuPwm2.Text = "Digital Output #2 - PWM Table"
        '
        'menuPwm3
        '
        Me.menuPwm3.Name = "menuPwm3"
        Me.menuPwm3.Size = New System.Drawing.Size(236, 22)
        Me.menuPwm3.Text = "Digital Output #3 - PWM Table"
        '
        'menuPwm4
        '
        Me.menuPwm4.Name = "menuPwm4"
        Me.menuPwm4.Size = New System.Drawing.Size(236, 22)
        Me.menuPwm4.Text = "Digital Output #4 - PWM Table"
        '
        'menuPwm5
        '
        Me.menuPwm5.Name = "menuPwm5"
        Me.menuPwm5.Size = New System.Drawing.Size(236, 22)
        Me.menuPwm5.Text = "Digital Output #5 - PWM Table"
        '
        'menuPwm6
        '
        Me.menuPwm6.Name = "menuPwm6"
        Me.menuPwm6.Size = New System.Drawing.Size(236, 22)
        Me.menuPwm6.Text = "Digital Output #6 - PWM Table"
        '
        'menuPwm7
        '
        Me.menuPwm7.Name = "menuPwm7"
        Me.menuPwm7.Size = New System.Drawing.Size(236, 22)
        Me.menuPwm7.Text = "Digital Output #7 - PWM Table"
        '
        'menuPwm8
        '
        Me.menuPwm8.Name = "menuPwm8"
        Me.menuPwm8.Size = New System.Drawing.Size(236, 22)
        Me.menuPwm8.Text = "Digital Output #8 - PWM Table"
        '
        'menuHbridge
        '
        Me.menuHbridge.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuHbridge1, Me.menuHbridge2, Me.menuHbridge3, Me.menuHbridge4})
        Me.menuHbridge.Name = "menuHbridge"
        Me.menuHbridge.Size = New System.Drawing.Size(168, 22)
        Me.menuHbridge.Text = "H-Bridge"
        '
        'menuHbridge1
        '
        Me.menuHbridge1.Name = "menuHbridge1"
        Me.menuHbridge1.Size = New System.Drawing.Size(149, 22)
        Me.menuHbridge1.Text = "H-Bridge #1/2"
        '
        'menuHbridge2
        '
        Me.menuHbridge2.Name = "menuHbridge2"
        Me.menuHbridge2.Size = New System.Drawing.Size(149, 22)
        Me.menuHbridge2.Text = "H-Bridge #3/4"
        '
        'menuHbridge3
        '
        Me.menuHbridge3.Name = "menuHbridge3"
        Me.menuHbridge3.Size = New System.Drawing.Size(149, 22)
        Me.menuHbridge3.Text = "H-Bridge #5/6"
        '
        'menuHbridge4
        '
        Me.menuHbridge4.Name = "menuHbridge4"
        Me.menuHbridge4.Size = New System.Drawing.Size(149, 22)
        Me.menuHbridge4.Text = "H-Bridge #6/7"
        '
        'MenuIac
        '
        Me.MenuIac.Name = "MenuIac"
        Me.MenuIac.Size = New System.Drawing.Size(320, 22)
        Me.MenuIac.Text = "Idle Air Control"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(317, 6)
        '
        'menuUser
        '
        Me.menuUser.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuUser0, Me.menuUser1, Me.menuUser2, Me.menuUser3, Me.menuUser4, Me.menuUser5, Me.menuUser6, Me.menuUser7, Me.menuUserDigitalInputs})
        Me.menuUser.Name = "menuUser"
        Me.menuUser.Size = New System.Drawing.Size(320, 22)
        Me.menuUser.Text = "User Inputs Modify Fuel/Ignition"
        '
        'menuUser0
        '
        Me.menuUser0.Name = "menuUser0"
        Me.menuUser0.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D1), System.Windows.Forms.Keys)
        Me.menuUser0.Size = New System.Drawing.Size(153, 22)
        Me.menuUser0.Text = "User #1"
        '
        'menuUser1
        '
        Me.menuUser1.Name = "menuUser1"
        Me.menuUser1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D2), System.Windows.Forms.Keys)
        Me.menuUser1.Size = New System.Drawing.Size(153, 22)
        Me.menuUser1.Text = "User #2"
        '
        'menuUser2
        '
        Me.menuUser2.Name = "menuUser2"
        Me.menuUser2.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D3), System.Windows.Forms.Keys)
        Me.menuUser2.Size = New System.Drawing.Size(153, 22)
        Me.menuUser2.Text = "User #3"
        '
        'menuUser3
        '
        Me.menuUser3.Name = "menuUser3"
        Me.menuUser3.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D4), System.Windows.Forms.Keys)
        Me.menuUser3.Size = New System.Drawing.Size(153, 22)
        Me.menuUser3.Text = "User #4"
        '
        'menuUser4
        '
        Me.menuUser4.Name = "menuUser4"
        Me.menuUser4.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D5), System.Windows.Forms.Keys)
        Me.menuUser4.Size = New System.Drawing.Size(153, 22)
        Me.menuUser4.Text = "User #5"
        '
        'menuUser5
        '
        Me.menuUser5.Name = "menuUser5"
        Me.menuUser5.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D6), System.Windows.Forms.Keys)
        Me.menuUser5.Size = New System.Drawing.Size(153, 22)
        Me.menuUser5.Text = "User #6"
        '
        'menuUser6
        '
        Me.menuUser6.Name = "menuUser6"
        Me.menuUser6.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D7), System.Windows.Forms.Keys)
        Me.menuUser6.Size = New System.Drawing.Size(153, 22)
        Me.menuUser6.Text = "User #7"
        '
        'menuUser7
        '
        Me.menuUser7.Name = "menuUser7"
        Me.menuUser7.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D8), System.Windows.Forms.Keys)
        Me.menuUser7.Size = New System.Drawing.Size(153, 22)
        Me.menuUser7.Text = "User #8"
        '
        'menuUserDigitalInputs
        '
        Me.menuUserDigitalInputs.Name = "menuUserDigitalInputs"
        Me.menuUserDigitalInputs.Size = New System.Drawing.Size(153, 22)
        Me.menuUserDigitalInputs.Text = "Digital Inputs"
        '
        'menuUserCut
        '
        Me.menuUserCut.Name = "menuUserCut"
        Me.menuUserCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.menuUserCut.Size = New System.Drawing.Size(320, 22)
        Me.menuUserCut.Text = "User Inputs Cut Fuel/Ignition"
        '
        'MenuDigitalInputs
        '
        Me.MenuDigitalInputs.Name = "MenuDigitalInputs"
        Me.MenuDigitalInputs.Size = New System.Drawing.Size(320, 22)
        Me.MenuDigitalInputs.Text = "Digital Inputs"
        '
        'menuOilInjection
        '
        Me.menuOilInjection.Name = "menuOilInjection"
        Me.menuOilInjection.Size = New System.Drawing.Size(320, 22)
        Me.menuOilInjection.Text = "Oil Injection"
        '
        'menuSpeedo
        '
        Me.menuSpeedo.Name = "menuSpeedo"
        Me.menuSpeedo.Size = New System.Drawing.Size(320, 22)
        Me.menuSpeedo.Text = "Speedometer "
        '
        'menuSpeedLimit
        '
        Me.menuSpeedLimit.Name = "menuSpeedLimit"
        Me.menuSpeedLimit.Size = New System.Drawing.Size(320, 22)
        Me.menuSpeedLimit.Text = "Speed Limiter"
        '
        'menuLaunchControl
        '
        Me.menuLaunchControl.Name = "menuLaunchControl"
        Me.menuLaunchControl.Size = New System.Drawing.Size(320, 22)
        Me.menuLaunchControl.Text = "Launch Control"
        '
        'menuAntiLagControl
        '
        Me.menuAntiLagControl.Name = "menuAntiLagControl"
        Me.menuAntiLagControl.Size = New System.Drawing.Size(320, 22)
        Me.menuAntiLagControl.Text = "Anti-Lag Control"
        '
        'menuTractionControl
        '
        Me.menuTractionControl.Name = "menuTractionControl"
        Me.menuTractionControl.Size = New System.Drawing.Size(320, 22)
        Me.menuTractionControl.Text = "Traction Control"
        '
        'menuKnock
        '
        Me.menuKnock.Name = "menuKnock"
        Me.menuKnock.Size = New System.Drawing.Size(320, 22)
        Me.menuKnock.Text = "Knock Control"
        '
        'menuEtc
        '
        Me.menuEtc.Name = "menuEtc"
        Me.menuEtc.Size = New System.Drawing.Size(320, 22)
        Me.menuEtc.Text = "Electronic Throttle Control"
        '
        'menuSecondaryTables
        '
        Me.menuSecondaryTables.Name = "menuSecondaryTables"
        Me.menuSecondaryTables.Size = New System.Drawing.Size(320, 22)
        Me.menuSecondaryTables.Text = "Secondary Tables"
        '
        'ToolStripSeparator23
        '
        Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
        Me.ToolStripSeparator23.Size = New System.Drawing.Size(317, 6)
        '
        'menuTuningSlider
        '
        Me.menuTuningSlider.Name = "menuTuningSlider"
        Me.menuTuningSlider.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.menuTuningSlider.Size = New System.Drawing.Size(320, 22)
        Me.menuTuningSlider.Text = "Tuning Slider"
        '
        'ToolStripSeparator27
        '
        Me.ToolStripSeparator27.Name = "ToolStripSeparator27"
        Me.ToolStripSeparator27.Size = New System.Drawing.Size(317, 6)
        '
        'menuEcuNotes
        '
        Me.menuEcuNotes.Name = "menuEcuNotes"
        Me.menuEcuNotes.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.menuEcuNotes.Size = New System.Drawing.Size(320, 22)
        Me.menuEcuNotes.Text = "ECU Notes"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(317, 6)
        '
        'MenuSaveEcuData
        '
        Me.MenuSaveEcuData.Name = "MenuSaveEcuData"
        Me.MenuSaveEcuData.ShortcutKeyDisplayString = ""
        Me.MenuSaveEcuData.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.MenuSaveEcuData.Size = New System.Drawing.Size(320, 22)
        Me.MenuSaveEcuData.Text = "Save Settings to ECU"
        '
        'MenuPassword
        '
        Me.MenuPassword.Name = "MenuPassword"
        Me.MenuPassword.Size = New System.Drawing.Size(320, 22)
        Me.MenuPassword.Text = "Password Protect ECU"
        '
        'MenuView
        '
        Me.MenuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuData, Me.menuUserData, Me.menuDisplay0, Me.menuDisplay1, Me.menuDisplay2, Me.ToolStripSeparator24, Me.Menu3dFuel, Me.Menu3dIgnition, Me.Menu3dLambdaDesired, Me.Menu3dLambdaCorrection, Me.ToolStripSeparator22, Me.menu2DGraph, Me.menu3dGraph, Me.MenuRealTimePlot, Me.ToolStripSeparator15, Me.MenuFuelFactors, Me.MenuIgnitionFactor, Me.ToolStripSeparator5, Me.MenuSystemColors, Me.menuResetWindowPositions, Me.menuCloseAllWindows, Me.menuCloseCurrentWindow, Me.menuCopyToClipboard, Me.menuPrintClipBoard})
        Me.MenuView.Name = "MenuView"
        Me.MenuView.Size = New System.Drawing.Size(57, 20)
        Me.MenuView.Text = "&Display"
        '
        'MenuData
        '
        Me.MenuData.Name = "MenuData"
        Me.MenuData.Size = New System.Drawing.Size(270, 22)
        Me.MenuData.Text = "&Data"
        '
        'menuUserData
        '
        Me.menuUserData.Name = "menuUserData"
        Me.menuUserData.Size = New System.Drawing.Size(270, 22)
        Me.menuUserData.Text = "&User Data"
        '
        'menuDisplay0
        '
        Me.menuDisplay0.Name = "menuDisplay0"
        Me.menuDisplay0.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.menuDisplay0.Size = New System.Drawing.Size(270, 22)
        Me.menuDisplay0.Text = "Engine &Data"
        '
        'menuDisplay1
        '
        Me.menuDisplay1.Name = "menuDisplay1"
        Me.menuDisplay1.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.menuDisplay1.Size = New System.Drawing.Size(270, 22)
        Me.menuDisplay1.Text = "Data Display &A"
        '
        'menuDisplay2
        '
        Me.menuDisplay2.Name = "menuDisplay2"
        Me.menuDisplay2.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.menuDisplay2.Size = New System.Drawing.Size(270, 22)
        Me.menuDisplay2.Text = "Data Display &B"
        '
        'ToolStripSeparator24
        '
        Me.ToolStripSeparator24.Name = "ToolStripSeparator24"
        Me.ToolStripSeparator24.Size = New System.Drawing.Size(267, 6)
        '
        'Menu3dFuel
        '
        Me.Menu3dFuel.Name = "Menu3dFuel"
        Me.Menu3dFuel.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F1), System.Windows.Forms.Keys)
        Me.Menu3dFuel.Size = New System.Drawing.Size(270, 22)
        Me.Menu3dFuel.Text = "3D Fuel Plot"
        '
        'Menu3dIgnition
        '
        Me.Menu3dIgnition.Name = "Menu3dIgnition"
        Me.Menu3dIgnition.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F2), System.Windows.Forms.Keys)
        Me.Menu3dIgnition.Size = New System.Drawing.Size(270, 22)
        Me.Menu3dIgnition.Text = "3D Ignition Plot"
        '
        'Menu3dLambdaDesired
        '
        Me.Menu3dLambdaDesired.Name = "Menu3dLambdaDesired"
        Me.Menu3dLambdaDesired.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F3), System.Windows.Forms.Keys)
        Me.Menu3dLambdaDesired.Size = New System.Drawing.Size(270, 22)
        Me.Menu3dLambdaDesired.Text = "3D Target Lambda Plot"
        '
        'Menu3dLambdaCorrection
        '
        Me.Menu3dLambdaCorrection.Name = "Menu3dLambdaCorrection"
        Me.Menu3dLambdaCorrection.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
        Me.Menu3dLambdaCorrection.Size = New System.Drawing.Size(270, 22)
        Me.Menu3dLambdaCorrection.Text = "3D Long Term Factor Plot"
        '
        'ToolStripSeparator22
        '
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        Me.ToolStripSeparator22.Size = New System.Drawing.Size(267, 6)
        '
        'menu2DGraph
        '
        Me.menu2DGraph.Name = "menu2DGraph"
        Me.menu2DGraph.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D2), System.Windows.Forms.Keys)
        Me.menu2DGraph.Size = New System.Drawing.Size(270, 22)
        Me.menu2DGraph.Text = "2D Parameter Plot"
        '
        'menu3dGraph
        '
        Me.menu3dGraph.Name = "menu3dGraph"
        Me.menu3dGraph.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.D3), System.Windows.Forms.Keys)
        Me.menu3dGraph.Size = New System.Drawing.Size(270, 22)
        Me.menu3dGraph.Text = "3D Parameter Plot"
        '
        'MenuRealTimePlot
        '
        Me.MenuRealTimePlot.Name = "MenuRealTimePlot"
        Me.MenuRealTimePlot.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.MenuRealTimePlot.Size = New System.Drawing.Size(270, 22)
        Me.MenuRealTimePlot.Text = "&Real Time Plot"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(267, 6)
        '
        'MenuFuelFactors
        '
        Me.MenuFuelFactors.Name = "MenuFuelFactors"
        Me.MenuFuelFactors.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.MenuFuelFactors.Size = New System.Drawing.Size(270, 22)
        Me.MenuFuelFactors.Text = "&Fuel Compensation Factors"
        '
        'MenuIgnitionFactor
        '
        Me.MenuIgnitionFactor.Name = "MenuIgnitionFactor"
        Me.MenuIgnitionFactor.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.MenuIgnitionFactor.Size = New System.Drawing.Size(270, 22)
        Me.MenuIgnitionFactor.Text = "&Ignition Compensation Factors"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(267, 6)
        '
        'MenuSystemColors
        '
        Me.MenuSystemColors.Name = "MenuSystemColors"
        Me.MenuSystemColors.Size = New System.Drawing.Size(270, 22)
        Me.MenuSystemColors.Text = "System Colors"
        '
        'menuResetWindowPositions
        '
        Me.menuResetWindowPositions.Name = "menuResetWindowPositions"
        Me.menuResetWindowPositions.Size = New System.Drawing.Size(270, 22)
        Me.menuResetWindowPositions.Text = "Reset Window Positions"
        '
        'menuCloseAllWindows
        '
        Me.menuCloseAllWindows.Name = "menuCloseAllWindows"
        Me.menuCloseAllWindows.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.menuCloseAllWindows.Size = New System.Drawing.Size(270, 22)
        Me.menuCloseAllWindows.Text = "Close All Windows"
        '
        'menuCloseCurrentWindow
        '
        Me.menuCloseCurrentWindow.Name = "menuCloseCurrentWindow"
        Me.menuCloseCurrentWindow.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.menuCloseCurrentWindow.Size = New System.Drawing.Size(270, 22)
        Me.menuCloseCurrentWindow.Text = "Close Current Window"
        '
        'menuCopyToClipboard
        '
        Me.menuCopyToClipboard.Name = "menuCopyToClipboard"
        Me.menuCopyToClipboard.Size = New System.Drawing.Size(270, 22)
        Me.menuCopyToClipboard.Text = "Copy Display to Clipboard"
        '
        'menuPrintClipBoard
        '
        Me.menuPrintClipBoard.Name = "menuPrintClipBoard"
        Me.menuPrintClipBoard.Size = New System.Drawing.Size(270, 22)
        Me.menuPrintClipBoard.Text = "Print Clipboard"
        Me.menuPrintClipBoard.Visible = False
        '
        'menuDataAcqusition
        '
        Me.menuDataAcqusition.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuDataAcqChannel, Me.menuDataAcq, Me.menuDataExpander, Me.menuDataExpanderSetup, Me.menuCanBus})
        Me.menuDataAcqusition.Name = "menuDataAcqusition"
        Me.menuDataAcqusition.Size = New System.Drawing.Size(164, 20)
        Me.menuDataAcqusition.Text = "Data &Acquisition / CAN Bus"
        '
        'menuDataAcqChannel
        '
        Me.menuDataAcqChannel.Name = "menuDataAcqChannel"
        Me.menuDataAcqChannel.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F5), System.Windows.Forms.Keys)
        Me.menuDataAcqChannel.Size = New System.Drawing.Size(245, 22)
        Me.menuDataAcqChannel.Text = "&Channel Selection"
        '
        'menuDataAcq
        '
        Me.menuDataAcq.Name = "menuDataAcq"
        Me.menuDataAcq.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F6), System.Windows.Forms.Keys)
        Me.menuDataAcq.Size = New System.Drawing.Size(245, 22)
        Me.menuDataAcq.Text = "&Setup and Control"
        '
        'menuDataExpander
        '
        Me.menuDataExpander.Name = "menuDataExpander"
        Me.menuDataExpander.Size = New System.Drawing.Size(245, 22)
        Me.menuDataExpander.Text = "Data Expander"
        '
        'menuDataExpanderSetup
        '
        Me.menuDataExpanderSetup.Name = "menuDataExpanderSetup"
        Me.menuDataExpanderSetup.Size = New System.Drawing.Size(245, 22)
        Me.menuDataExpanderSetup.Text = "Data Expander Setup/Calibration"
        '
        'menuCanBus
        '
        Me.menuCanBus.Name = "menuCanBus"
        Me.menuCanBus.Size = New System.Drawing.Size(245, 22)
        Me.menuCanBus.Text = "CAN Bus Setup"
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuHelpManual, Me.menuHelpChm, Me.menuWireDiagram, Me.ToolStripSeparator8, Me.AboutToolStripMenuItem, Me.menuSystemInfo, Me.ToolStripSeparator21, Me.UpdateFirmware, Me.menuUpdateEtcFirmware, Me.ToolStripSeparator20, Me.ResetEepromMenu, Me.menuSpecialDiagnostics, Me.menuReBoot, Me.menuEthernetSetup, Me.menuExtra, Me.menuTest, Me.menuDebug, Me.menuResetStartup, Me.ToolStripSeparator30, Me.menuViewer})
        Me.HelpMenu.Name = "HelpMenu"
        Me.HelpMenu.Size = New System.Drawing.Size(44, 20)
        Me.HelpMenu.Text = "&Help"
        '
        'menuHelpManual
        '
        Me.menuHelpManual.Name = "menuHelpManual"
        Me.menuHelpManual.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F1), System.Windows.Forms.Keys)
        Me.menuHelpManual.Size = New System.Drawing.Size(223, 22)
        Me.menuHelpManual.Text = "&Manual - PDF File"
        '
        'menuHelpChm
        '
        Me.menuHelpChm.Name = "menuHelpChm"
        Me.menuHelpChm.Size = New System.Drawing.Size(223, 22)
        Me.menuHelpChm.Text = "Manual - Windows Help File"
        '
        'menuWireDiagram
        '
        Me.menuWireDiagram.Name = "menuWireDiagram"
        Me.menuWireDiagram.Size = New System.Drawing.Size(223, 22)
        Me.menuWireDiagram.Text = "&Wire Diagram - PDF File"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(220, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(223, 22)
        Me.AboutToolStripMenuItem.Text = "&About"
        '
        'menuSystemInfo
        '
        Me.menuSystemInfo.Name = "menuSystemInfo"
        Me.menuSystemInfo.Size = New System.Drawing.Size(223, 22)
        Me.menuSystemInfo.Text = "System Diagnostics"
        '
        'ToolStripSeparator21
        '
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        Me.ToolStripSeparator21.Size = New System.Drawing.Size(220, 6)
        '
        'UpdateFirmware
        '
        Me.UpdateFirmware.Name = "UpdateFirmware"
        Me.UpdateFirmware.ShortcutKeys = System.Windows.Forms.Keys.F12
        Me.UpdateFirmware.Size = New System.Drawing.Size(223, 22)
        Me.UpdateFirmware.Text = "&Update Firmware"
        '
        'menuUpdateEtcFirmware
        '
        Me.menuUpdateEtcFirmware.Name = "menuUpdateEtcFirmware"
        Me.menuUpdateEtcFirmware.Size = New System.Drawing.Size(223, 22)
        Me.menuUpdateEtcFirmware.Text = "Update ETC Firmware"
        '
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        Me.ToolStripSeparator20.Size = New System.Drawing.Size(220, 6)
        '
        'ResetEepromMenu
        '
        Me.ResetEepromMenu.Name = "ResetEepromMenu"
        Me.ResetEepromMenu.Size = New System.Drawing.Size(223, 22)
        Me.ResetEepromMenu.Text = "ECU Diagnostics/Reset"
        '
        'menuSpecialDiagnostics
        '
        Me.menuSpecialDiagnostics.Name = "menuSpecialDiagnostics"
        Me.menuSpecialDiagnostics.Size = New System.Drawing.Size(223, 22)
        Me.menuSpecialDiagnostics.Text = "Special Diagnostics"
        '
        'menuReBoot
        '
        Me.menuReBoot.Name = "menuReBoot"
        Me.menuReBoot.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.menuReBoot.Size = New System.Drawing.Size(223, 22)
        Me.menuReBoot.Text = "Re-Boot ECU"
        '
        'menuEthernetSetup
        '
        Me.menuEthernetSetup.Name = "menuEthernetSetup"
        Me.menuEthernetSetup.Size = New System.Drawing.Size(223, 22)
        Me.menuEthernetSetup.Text = "Ethernet Setup"
        '
        'menuExtra
        '
        Me.menuExtra.Name = "menuExtra"
        Me.menuExtra.Size = New System.Drawing.Size(223, 22)
        Me.menuExtra.Text = "Extra"
        '
        'menuTest
        '
        Me.menuTest.Name = "menuTest"
        Me.menuTest.Size = New System.Drawing.Size(223, 22)
        Me.menuTest.Text = "Test"
        '
        'menuDebug
        '
        Me.menuDebug.Name = "menuDebug"
        Me.menuDebug.ShortcutKeys = CType((((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) Or System.Windows.Forms.Keys.Alt) Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.menuDebug.Size = New System.Drawing.Size(223, 22)
        Me.menuDebug.Text = "Debug"
        '
        'menuResetStartup
        '
        Me.menuResetStartup.Name = "menuResetStartup"
        Me.menuResetStartup.Size = New System.Drawing.Size(223, 22)
        Me.menuResetStartup.Text = "Reset Startup Screens"
        '
        'ToolStripSeparator30
        '
        Me.ToolStripSeparator30.Name = "ToolStripSeparator30"
        Me.ToolStripSeparator30.Size = New System.Drawing.Size(220, 6)
        '
        'menuViewer
        '
        Me.menuViewer.Name = "menuViewer"
        Me.menuViewer.Size = New System.Drawing.Size(223, 22)
        Me.menuViewer.Text = "peViewer"
        '
        'ToolStrip
        '
        Me.ToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripButton, Me.SaveToolStripButton, Me.ToolStripSeparator1, Me.PrintToolStripButton, Me.ToolStripSeparator2, Me.FuelButton, Me.IgnitionButton, Me.TuningSliderButton, Me.SaveButton, Me.HelpToolStripButton})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(208, 25)
        Me.ToolStrip.TabIndex = 6
        Me.ToolStrip.Text = "ToolStrip"
        '
        'OpenToolStripButton
        '
        Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenToolStripButton.Image = CType(resources.GetObject("OpenToolStripButton.Image"), System.Drawing.Image)
        Me.OpenToolStripButton.ImageTransparentColor = System.Drawing.Color.Black
        Me.OpenToolStripButton.Name = "OpenToolStripButton"
        Me.OpenToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.OpenToolStripButton.Text = "Open"
        '
        'SaveToolStripButton
        '
        Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveToolStripButton.Image = CType(resources.GetObject("SaveToolStripButton.Image"), System.Drawing.Image)
        Me.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Black
        Me.SaveToolStripButton.Name = "SaveToolStripButton"
        Me.SaveToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.SaveToolStripButton.Text = "Save"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'PrintToolStripButton
        '
        Me.PrintToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PrintToolStripButton.Image = CType(resources.GetObject("PrintToolStripButton.Image"), System.Drawing.Image)
        Me.PrintToolStripButton.ImageTransparentColor = System.Drawing.Color.Black
        Me.PrintToolStripButton.Name = "PrintToolStripButton"
        Me.PrintToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.PrintToolStripButton.Text = "Print"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'FuelButton
        '
        Me.FuelButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FuelButton.Image = CType(resources.GetObject("FuelButton.Image"), System.Drawing.Image)
        Me.FuelButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FuelButton.Name = "FuelButton"
        Me.FuelButton.Size = New System.Drawing.Size(23, 22)
        Me.FuelButton.Text = "Fuel Table"
        '
        'IgnitionButton
        '
        Me.IgnitionButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.IgnitionButton.Image = CType(resources.GetObject("IgnitionButton.Image"), System.Drawing.Image)
        Me.IgnitionButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.IgnitionButton.Name = "IgnitionButton"
        Me.IgnitionButton.Size = New System.Drawing.Size(23, 22)
        Me.IgnitionButton.Text = "Ignition Table"
        '
        'TuningSliderButton
        '
        Me.TuningSliderButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TuningSliderButton.Image = CType(resources.GetObject("TuningSliderButton.Image"), System.Drawing.Image)
        Me.TuningSliderButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TuningSliderButton.Name = "TuningSliderButton"
        Me.TuningSliderButton.Size = New System.Drawing.Size(23, 22)
        Me.TuningSliderButton.Text = "Tuning Slider"
        '
        'SaveButton
        '
        Me.SaveButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveButton.Image = CType(resources.GetObject("SaveButton.Image"), System.Drawing.Image)
        Me.SaveButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(23, 22)
        Me.SaveButton.Text = "Save ECU Data"
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpToolStripButton.Image = CType(resources.GetObject("HelpToolStripButton.Image"), System.Drawing.Image)
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Black
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.HelpToolStripButton.Text = "Help"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusBarLabel1, Me.StatusBarLabel2, Me.StatusBarLabel3, Me.StatusBarLabel4, Me.StatusBarLabel6, Me.ecuNotesLabel, Me.StatusBarLabel5})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 619)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1408, 22)
        Me.StatusStrip1.TabIndex = 12
        Me.StatusStrip1.Text = "StatusBar"
        '
        'StatusBarLabel1
        '
        Me.StatusBarLabel1.Name = "StatusBarLabel1"
        Me.StatusBarLabel1.Size = New System.Drawing.Size(90, 17)
        Me.StatusBarLabel1.Text = "StatusBarLabel1"
        '
        'StatusBarLabel2
        '
        Me.StatusBarLabel2.Name = "StatusBarLabel2"
        Me.StatusBarLabel2.Size = New System.Drawing.Size(90, 17)
        Me.StatusBarLabel2.Text = "StatusBarLabel2"
        '
        'StatusBarLabel3
        '
        Me.StatusBarLabel3.Name = "StatusBarLabel3"
        Me.StatusBarLabel3.Size = New System.Drawing.Size(92, 17)
        Me.StatusBarLabel3.Text = "StatusBArLabel3"
        '
        'StatusBarLabel4
        '
        Me.StatusBarLabel4.Name = "StatusBarLabel4"
        Me.StatusBarLabel4.Size = New System.Drawing.Size(90, 17)
        Me.StatusBarLabel4.Text = "StatusBarLabel4"
        '
        'StatusBarLabel6
        '
        Me.StatusBarLabel6.Name = "StatusBarLabel6"
        Me.StatusBarLabel6.Size = New System.Drawing.Size(90, 17)
        Me.StatusBarLabel6.Text = "StatusBarLabel6"
        '
        'ecuNotesLabel
        '
        Me.ecuNotesLabel.Name = "ecuNotesLabel"
        Me.ecuNotesLabel.Size = New System.Drawing.Size(63, 17)
        Me.ecuNotesLabel.Text = "Ecu Notes:"
        '
        'StatusBarLabel5
        '
        Me.StatusBarLabel5.Name = "StatusBarLabel5"
        Me.StatusBarLabel5.Size = New System.Drawing.Size(90, 17)
        Me.StatusBarLabel5.Text = "StatusBarLabel5"
        '
        'ToolStripContainer1
        '
        '
        'ToolStripContainer1.ContentPanel
        '
        Me.ToolStripContainer1.ContentPanel.Size = New System.Drawing.Size(1408, 25)
        Me.ToolStripContainer1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ToolStripContainer1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        Me.ToolStripContainer1.Size = New System.Drawing.Size(1408, 50)
        Me.ToolStripContainer1.TabIndex = 14
        Me.ToolStripContainer1.Text = "ToolStripContainer1"
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripAddButton, Me.ToolStripAddSubText, Me.ToolStripSubButton, Me.ToolStripSeparator7, Me.ToolStripMultButton, Me.ToolStripMultDivideText, Me.ToolStripDivideButton, Me.ToolStripSeparator9, Me.ToolStripSmoothButton, Me.ToolStripSeparator28, Me.ToolStripAfrLabel, Me.ToolStripAfrText, Me.toolStripGradientButton})
        Me.ToolStrip2.Location = New System.Drawing.Point(324, 24)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(476, 25)
        Me.ToolStrip2.TabIndex = 8
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ToolStripAddButton
        '
        Me.ToolStripAddButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripAddButton.Image = CType(resources.GetObject("ToolStripAddButton.Image"), System.Drawing.Image)
        Me.ToolStripAddButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripAddButton.Name = "ToolStripAddButton"
        Me.ToolStripAddButton.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripAddButton.Text = "+"
        Me.ToolStripAddButton.ToolTipText = "Add"
        '
        'ToolStripAddSubText
        '
        Me.ToolStripAddSubText.Name = "ToolStripAddSubText"
        Me.ToolStripAddSubText.Size = New System.Drawing.Size(50, 25)
        Me.ToolStripAddSubText.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ToolStripSubButton
        '
        Me.ToolStripSubButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripSubButton.Image = CType(resources.GetObject("ToolStripSubButton.Image"), System.Drawing.Image)
        Me.ToolStripSubButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSubButton.Name = "ToolStripSubButton"
        Me.ToolStripSubButton.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripSubButton.Text = "-"
        Me.ToolStripSubButton.ToolTipText = "Subtract"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripMultButton
        '
        Me.ToolStripMultButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripMultButton.Image = CType(resources.GetObject("ToolStripMultButton.Image"), System.Drawing.Image)
        Me.ToolStripMultButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripMultButton.Name = "ToolStripMultButton"
        Me.ToolStripMultButton.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripMultButton.Text = "*"
        Me.ToolStripMultButton.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolStripMultButton.ToolTipText = "Multiply"
        '
        'ToolStripMultDivideText
        '
        Me.ToolStripMultDivideText.Name = "ToolStripMultDivideText"
        Me.ToolStripMultDivideText.Size = New System.Drawing.Size(50, 25)
        Me.ToolStripMultDivideText.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ToolStripDivideButton
        '
        Me.ToolStripDivideButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDivideButton.Image = CType(resources.GetObject("ToolStripDivideButton.Image"), System.Drawing.Image)
        Me.ToolStripDivideButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDivideButton.Name = "ToolStripDivideButton"
        Me.ToolStripDivideButton.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripDivideButton.Text = "/"
        Me.ToolStripDivideButton.ToolTipText = "Divide"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSmoothButton
        '
        Me.ToolStripSmoothButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripSmoothButton.Image = CType(resources.GetObject("ToolStripSmoothButton.Image"), System.Drawing.Image)
        Me.ToolStripSmoothButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripSmoothButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSmoothButton.Name = "ToolStripSmoothButton"
        Me.ToolStripSmoothButton.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripSmoothButton.Text = "Smooth"
        '
        'ToolStripSeparator28
        '
        Me.ToolStripSeparator28.Name = "ToolStripSeparator28"
        Me.ToolStripSeparator28.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripAfrLabel
        '
        Me.ToolStripAfrLabel.Name = "ToolStripAfrLabel"
        Me.ToolStripAfrLabel.Size = New System.Drawing.Size(76, 22)
        Me.ToolStripAfrLabel.Text = "Lambda/AFR"
        '
        'ToolStripAfrText
        '
        Me.ToolStripAfrText.Name = "ToolStripAfrText"
        Me.ToolStripAfrText.Size = New System.Drawing.Size(50, 25)
        Me.ToolStripAfrText.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'toolStripGradientButton
        '
        Me.toolStripGradientButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.toolStripGradientButton.Image = CType(resources.GetObject("toolStripGradientButton.Image"), System.Drawing.Image)
        Me.toolStripGradientButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripGradientButton.Margin = New System.Windows.Forms.Padding(0, 1, 10, 2)
        Me.toolStripGradientButton.Name = "toolStripGradientButton"
        Me.toolStripGradientButton.Size = New System.Drawing.Size(89, 22)
        Me.toolStripGradientButton.Text = "Setup Gradient"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MarkerButton1, Me.ToolStripSeparator17, Me.MarkerButton2, Me.ToolStripSeparator19, Me.MarkerButton3, Me.ToolStripSeparator18, Me.MarkerButton4})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(180, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(102, 25)
        Me.ToolStrip1.TabIndex = 7
        '
        'MarkerButton1
        '
        Me.MarkerButton1.AutoSize = False
        Me.MarkerButton1.BackColor = System.Drawing.Color.FromArgb(192, 255, 255)
        Me.MarkerButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MarkerButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.MarkerButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MarkerButton1.Name = "MarkerButton1"
        Me.MarkerButton1.Size = New System.Drawing.Size(18, 18)
        Me.MarkerButton1.Tag = "1"
        Me.MarkerButton1.Text = "Marker #1"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(6, 25)
        '
        'MarkerButton2
        '
        Me.MarkerButton2.AutoSize = False
        Me.MarkerButton2.BackColor = System.Drawing.Color.FromArgb(128, 255, 255)
        Me.MarkerButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MarkerButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MarkerButton2.Name = "MarkerButton2"
        Me.MarkerButton2.Size = New System.Drawing.Size(18, 18)
        Me.MarkerButton2.Tag = "2"
        Me.MarkerButton2.Text = "Marker #2"
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripSeparator19.Size = New System.Drawing.Size(6, 25)
        '
        'MarkerButton3
        '
        Me.MarkerButton3.AutoSize = False
        Me.MarkerButton3.BackColor = System.Drawing.Color.Cyan
        Me.MarkerButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MarkerButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MarkerButton3.Name = "MarkerButton3"
        Me.MarkerButton3.Size = New System.Drawing.Size(18, 18)
        Me.MarkerButton3.Tag = "3"
        Me.MarkerButton3.Text = "Marker #3"
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(6, 25)
        '
        'MarkerButton4
        '
        Me.MarkerButton4.AutoSize = False
        Me.MarkerButton4.BackColor = System.Drawing.Color.FromArgb(0, 192, 192)
        Me.MarkerButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MarkerButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MarkerButton4.Name = "MarkerButton4"
        Me.MarkerButton4.Size = New System.Drawing.Size(18, 18)
        Me.MarkerButton4.Tag = "4"
        Me.MarkerButton4.Text = "Marker #4"
        '
        'ToolStrip3
        '
        Me.ToolStrip3.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.ToolStripButton2, Me.ToolStripSeparator29, Me.ToolStripButton1})
        Me.ToolStrip3.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip3.Location = New System.Drawing.Point(1112, 0)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(231, 52)
        Me.ToolStrip3.TabIndex = 0
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.AutoSize = False
        Me.ToolStripLabel1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(32, 32)
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.AutoSize = False
        Me.ToolStripButton2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton2.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolStripButton2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripButton2.Size = New System.Drawing.Size(96, 49)
        Me.ToolStripButton2.Text = "TELNOVO"
        '
        'ToolStripSeparator29
        '
        Me.ToolStripSeparator29.Name = "ToolStripSeparator29"
        Me.ToolStripSeparator29.Size = New System.Drawing.Size(6, 23)
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.AutoSize = False
        Me.ToolStripButton1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton1.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.ToolStripButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.ToolStripButton1.Size = New System.Drawing.Size(96, 49)
        Me.ToolStripButton1.Text = "Save Data To Ecu"
        '
        'menuPwmTable
        '
        Me.menuPwmTable.Name = "menuPwmTable"
        Me.menuPwmTable.Size = New System.Drawing.Size(159, 22)
        Me.menuPwmTable.Text = "Table Based PWM"
        '
        'myImageList
        '
        Me.myImageList.ImageStream = CType(resources.GetObject("myImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.myImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.myImageList.Images.SetKeyName(0, "i8.ico")
        Me.myImageList.Images.SetKeyName(1, "i7.ico")
        Me.myImageList.Images.SetKeyName(2, "i6.ico")
        Me.myImageList.Images.SetKeyName(3, "i5.ico")
        Me.myImageList.Images.SetKeyName(4, "i4.ico")
        Me.myImageList.Images.SetKeyName(5, "i3.ico")
        Me.myImageList.Images.SetKeyName(6, "i2.ico")
        Me.myImageList.Images.SetKeyName(7, "i1.ico")
        Me.myImageList.Images.SetKeyName(8, "i9.ico")
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'menuVvc
        '
        Me.menuVvc.Name = "menuVvc"
        Me.menuVvc.Size = New System.Drawing.Size(320, 22)
        Me.menuVvc.Text = "Variable Valve Control"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1408, 641)
        Me.Controls.Add(Me.ToolStrip3)
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.ToolStrip)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.ToolStripContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip
        Me.Name = "frmMain"
        Me.Text = "MDIParent1"
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class
