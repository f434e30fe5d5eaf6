Option Explicit On
Imports System.Threading
Imports System.Runtime.InteropServices
Imports pRS232
Imports System.Drawing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " SetParent Function "
    ''' <summary>
    ''' Win32 call that makes the window with handle hWndChild a child of hWndNewParent, so it is
    ''' drawn inside and moves with its new parent. Friend lets other types in this assembly call
    ''' it.
    ''' </summary>
    Friend Declare Function SetParent Lib "user32.dll" (ByVal hWndChild As Integer, _
                                                         ByVal hWndNewParent As Integer) As Boolean
#End Region

#Region " Number of Child Forms "
    ''' <summary>
    ''' Instance field, so each frmMain keeps its own count starting at 0.
    ''' </summary>
    Private m_ChildFormNumber As Integer
#End Region

    ''' <summary>
    ''' Class-level Dim is Private, so only frmMain code can reach this field. It is Nothing until a
    ''' bitmap is assigned. A Bitmap keeps its GDI+ image memory until Dispose is called, so
    ''' replacing the reference without disposing the old object leaves that memory waiting for the
    ''' finalizer.
    ''' </summary>
    Dim bmpScreen As Bitmap
    ''' <summary>
    ''' Public Boolean fields start as False, and any form holding this instance can read or change
    ''' setupFlag directly.
    ''' </summary>
    Public setupFlag As Boolean
    ''' <summary>
    ''' Nothing until a process is assigned. A Process object holds an operating system handle until
    ''' it is disposed.
    ''' </summary>
    Public myProcess As System.Diagnostics.Process
    ''' <summary>
    ''' One form type, frmGrid, serves the fuel, ignition and desired lambda tables, so a change to
    ''' frmGrid affects all three.
    ''' </summary>
    Public frmFuelGrid As frmGrid
    ''' <summary>
    ''' This is a separate reference from frmFuelGrid even though both have type frmGrid. Only the
    ''' field that holds an instance tells the tables apart, so code must pick the field rather than
    ''' test the type.
    ''' </summary>
    Public frmIgnitionGrid As frmGrid
    ''' <summary>
    ''' Closing a form shown with Show disposes it but leaves this field pointing at the disposed
    ''' object. Code that reopens the table has to test the field for Nothing and for IsDisposed
    ''' before reusing it.
    ''' </summary>
    Public frmDesiredLambdaGrid As frmGrid
    ''' <summary>
    ''' Declared without bounds, so this array and the other form arrays below stay Nothing until
    ''' allocated with ReDim or assigned. Indexing or looping over one before then throws
    ''' NullReferenceException.
    ''' </summary>
    Public frmDisplayArray() As frmDisplay
    ''' <summary>
    ''' Fuel and ignition factors share frmFactors the same way.
    ''' </summary>
    Public frmFuelFactors As frmFactors
    ''' <summary>
    ''' This has the same type as frmFuelFactors, but state kept in instance fields of frmFactors
    ''' belongs to each object. The two fields share that state only if both are assigned the same
    ''' instance.
    ''' </summary>
    Public frmIgnitionFactors As frmFactors
    ''' <summary>
    ''' After ReDim frmPwmArray(7) the array has eight slots, indexes 0 through 7, and each slot
    ''' stays Nothing until a form is created for it. ReDim without Preserve discards every
    ''' reference already stored in the array.
    ''' </summary>
    Public frmPwmArray() As frmPwm
    ''' <summary>
    ''' frmCompA and frmCompB are distinct types, so an element of this array cannot be stored in
    ''' frmCompBArray, or the other way round. Code that walks both needs a separate loop for each.
    ''' </summary>
    Public frmCompArray() As frmCompA
    ''' <summary>
    ''' Allocating the array creates no forms, so each element must be tested for Nothing before
    ''' use, as with the other form arrays.
    ''' </summary>
    Public frmCompBArray() As frmCompB
    ''' <summary>
    ''' Assigning one array variable to another copies the reference, not the elements. Two fields
    ''' set that way see and change the same slots.
    ''' </summary>
    Public frmUserArray() As frmUser
    ''' <summary>
    ''' UBound on an array that is still Nothing throws ArgumentNullException, so a loop bound taken
    ''' from this field needs the same guard as indexing does.
    ''' </summary>
    Public frmHbridgeArray() As frmHbridge
    ''' <summary>
    ''' These counters start at 0. Visual Basic checks Integer overflow by default, so an increment
    ''' past 2,147,483,647 without a reset throws OverflowException.
    ''' </summary>
    Private Timer3Count As Integer
    ''' <summary>
    ''' As a field rather than a local, the value survives between calls. Whatever method increments
    ''' it sees the running total from all earlier calls until something sets it back to 0.
    ''' </summary>
    Private Timer2Count As Integer
    ''' <summary>
    ''' Timer Tick events and other form events all run on the UI thread. If only UI-thread code
    ''' changes these counters, they need no locking.
    ''' </summary>
    Private Timer1Count As Integer
    ''' <summary>
    ''' Like the timer counters, it starts at 0 and keeps its value across calls, and the field
    ''' itself has no upper bound.
    ''' </summary>
    Private animationLoopCounter As Integer
    ''' <summary>
    ''' This field is Public and Nothing until assigned, so any type holding this form can read or
    ''' replace it. A member call through it before assignment throws NullReferenceException.
    ''' </summary>
    Public myHelp As MyHelpProvider

    ''' <summary>
    ''' Declared without WithEvents, so no Handles clause can bind to this control. Its events must
    ''' be attached with AddHandler, and assigning a new object to the field does not move those
    ''' handlers to it.
    ''' </summary>
    Public toolStripGradientEnable As MyToolStripCheckBox
    ''' <summary>
    ''' This Boolean is False at construction and reachable only from frmMain, unlike the Public
    ''' toolStripGradientEnable declared beside it.
    ''' </summary>
    Private toolStripGradientCheckedChangeFlag As Boolean

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets Handles clauses elsewhere in this class bind to these controls' events.
    ''' Assigning a new object to one of these fields detaches the handlers from the old object and
    ''' attaches them to the new one. Renaming a field breaks every Handles clause that names it.
    ''' </summary>
    Friend WithEvents menuHelpManual As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Friend lets other types in this assembly reach these controls through a frmMain reference,
    ''' for example to change a menu item's Enabled or Checked state. That ties those types to these
    ''' field names as tightly as the Handles clauses are.
    ''' </summary>
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A separator only draws a divider between its neighbours and takes no input. Removing or
    ''' adding one shifts the index of every later item in its Items collection, which breaks any
    ''' code that finds items by position.
    ''' </summary>
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintToolStripButton As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Inside frmMain the bare name ToolStrip binds to this field rather than to the framework
    ''' type. A declaration that needs the type has to qualify it, as these declarations do.
    ''' </summary>
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents OpenToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Like ToolStrip above, this field hides the MenuStrip type name inside the class, so the type
    ''' must be written with its namespace.
    ''' </summary>
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents EngineMenu As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' System.Windows.Forms.Timer, like Timer2 and Timer3, raises Tick on the UI thread. Tick
    ''' handlers can touch controls directly and ticks never overlap, but long work inside a handler
    ''' freezes the form until it returns.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    ''' <summary>
    ''' MenuFindEcu and menuFindEcuQuick are separate items. They need separate handlers, or one
    ''' handler that lists both in its Handles clause.
    ''' </summary>
    Friend WithEvents MenuFindEcu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSetup As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A StatusStrip lays out its items from left to right. A label whose Spring property is True
    ''' takes whatever width the other items leave.
    ''' </summary>
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' A status label's Text should be set on the UI thread. A change made from another thread has
    ''' to be passed through the form's Invoke or BeginInvoke.
    ''' </summary>
    Friend WithEvents StatusBarLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusBarLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MenuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu3dFuel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu3dIgnition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBarLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents UpdateFirmware As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Tick is raised only while Enabled is True. Interval is in milliseconds, and setting it below
    ''' 1 throws ArgumentOutOfRangeException.
    ''' </summary>
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuStopEngine As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A ToolStripContainer has top, bottom, left, right and content panels. Tool strips placed in
    ''' its side panels can be dragged between panels at run time, so the layout a user ends with
    ''' can differ from the designed one.
    ''' </summary>
    Friend WithEvents ToolStripContainer1 As System.Windows.Forms.ToolStripContainer
    Friend WithEvents MenuSetupTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuFuelFactors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuIgnitionFactor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBarLabel4 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusBarLabel5 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' One handler can serve several marker buttons by listing each in its Handles clause and
    ''' comparing the sender argument to tell which one was pressed.
    ''' </summary>
    Friend WithEvents MarkerButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MarkerButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MarkerButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MarkerButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripAddButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSubButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMultButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripDivideButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSmoothButton As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' OpenFuelMenu and menuOpenFuelTable are two separate items. Each raises its own Click, so any
    ''' shared action must be wired to both.
    ''' </summary>
    Friend WithEvents OpenFuelMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenIgnitionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenDesiredLambdaMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FuelButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents IgnitionButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' A menu item that has sub-items still raises its own Click when its drop-down is opened by
    ''' clicking. A handler on this parent item would therefore run in addition to the handler of
    ''' the child that is then chosen.
    ''' </summary>
    Friend WithEvents ExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportFuelMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportIgnitionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportDesiredLambdaMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportFuelMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportIgnitionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportDesiredLambdaMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ResetEepromMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRealTimePlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBarLabel6 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Menu3dLambdaDesired As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu3dLambdaCorrection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuTuning As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFuel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuIgnition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDesiredLambda As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuLambdaArray As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuAWBcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAccelComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCylinderComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuIac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuLambdaControl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuUserCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDigitalInputs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDigitalOutputs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuSaveEcuData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPassword As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuDiagnostics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuOutputDiagnostics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuInputDiagnostics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuTriggerDiagnostics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStatus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuSetupSensors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUserData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDataAcqusition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDataAcq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuSystemColors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPeakAndHold As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBasic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' The eight numbered PWM items below are separate fields. Nothing in these declarations ties
    ''' their count to the length of frmPwmArray, which is set only when that array is allocated.
    ''' </summary>
    Friend WithEvents MenuPwm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuResetWindowPositions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCloseAllWindows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator26 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' This is a plain status label like the others, with the same rule that its Text is changed on
    ''' the UI thread.
    ''' </summary>
    Friend WithEvents ecuNotesLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripSeparator27 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuEcuNotes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents menuSetupUserSensors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDataAcqChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAFcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCFcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAIcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCIcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuExtra As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFuelAngle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuWireDiagram As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripAddSubText As welmeLin.MyToolStripTextBox
    Friend WithEvents ToolStripMultDivideText As welmeLin.MyToolStripTextBox
    Friend WithEvents menuTractionControl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSecondaryTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCopyToClipboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFindEcuQuick As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSystemInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOnOff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwmTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu2DGraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu3dGraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEthernetSetup As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' WM_TIMER messages are merged rather than queued. With Interval set to 100 and a Tick handler
    ''' that takes 250 ms, ticks arrive about every 250 ms without a backlog, and the missed ticks
    ''' are simply lost.
    ''' </summary>
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    ''' <summary>
    ''' Images added to an ImageList are stored at its ImageSize, 16 by 16 pixels by default, so
    ''' larger images are scaled down when added. Images are looked up by zero-based index or by
    ''' key.
    ''' </summary>
    Friend WithEvents myImageList As System.Windows.Forms.ImageList
    ''' <summary>
    ''' A ToolStripLabel shows text or an image but cannot take focus, so it can display a value but
    ''' cannot collect input.
    ''' </summary>
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    ''' <summary>
    ''' As with the PWM items, the eight menuUser items are fixed fields, independent of the length
    ''' given to frmUserArray.
    ''' </summary>
    Friend WithEvents menuUser As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSetupLight As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCylinderCompFuel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDigitalNames As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCloseCurrentWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDebug As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuStatus1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDataExpander As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDataExpanderSetup As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' These three display items are fixed fields, while frmDisplayArray has no size until it is
    ''' allocated. Matching an item to an array slot depends on that array having been allocated
    ''' large enough.
    ''' </summary>
    Friend WithEvents menuDisplay0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDisplay1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDisplay2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTuningSlider As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuStartingComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPrintClipBoard As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' PrintDialog1 needs a Document or PrinterSettings before ShowDialog, otherwise it throws
    ''' ArgumentException. PrintDocument1 raises PrintPage once per page for as long as the handler
    ''' sets HasMorePages to True.
    ''' </summary>
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    ''' <summary>
    ''' ShowDialog returns DialogResult.OK only when the user confirms. Any other result means the
    ''' dialog was cancelled and nothing should be printed.
    ''' </summary>
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents menuHelpChm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCanBus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuLaunchControl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripAfrText As welmeLin.MyToolStripTextBox
    Friend WithEvents menuUav As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuResetStartup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator28 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripAfrLabel As System.Windows.Forms.ToolStripLabel
    ''' <summary>
    ''' This WithEvents button is distinct from the toolStripGradientEnable field, which lacks
    ''' WithEvents. This one can be bound with Handles, while that one needs AddHandler.
    ''' </summary>
    Friend WithEvents toolStripGradientButton As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' TuningSliderButton and menuTuningSlider are separate items, so each raises its own Click.
    ''' </summary>
    Friend WithEvents TuningSliderButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents menuSpeedLimit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuChargeTime As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMapCompFuelNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBaroCompFuel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTpsQuickCal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuKnock As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuReBoot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAntiLagControl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFuelCompensation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuIgnitionComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUserDigitalInputs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOpenFuelTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOpenIgnitionTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOpenDesiredLambdaTable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEtc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUpdateEtcFirmware As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTpsAutoCal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuImportFromDataAcq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator29 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuFileCompare As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOilInjection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSpeedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator30 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuViewer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSpecialDiagnostics As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The four numbered H-bridge items below are separate fields. Their count is not tied by these
    ''' declarations to the length of frmHbridgeArray.
    ''' </summary>
    Friend WithEvents menuHbridge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHbridge1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHbridge2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHbridge3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHbridge4 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Like every WithEvents field, this is Nothing until a control is assigned to it. Handlers
    ''' named in Handles clauses attach only at that assignment.
    ''' </summary>
    Friend WithEvents menuVvc As System.Windows.Forms.ToolStripMenuItem

End Class
