' Declares a partial Windows Forms form class. Its shown part holds numbered constants for fuel
' and ignition enable positions, unsized arrays of labels, text boxes and check boxes, several
' frame and combo fields, and the controls that the designer manages. Those designer controls are
' declared WithEvents so that handlers in the class can bind to them through Handles clauses.
' Dispose releases the designer's component container before passing control to the base Form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSetup
    Inherits System.Windows.Forms.Form

#Region "Code"
    '******************************Declarations & Constants**********************************
#Region "Declarations & Constants"


#Region "Constants"

    ' fuel enable constants
    Const FUEL_ENABLE As Integer = 0
    ''' <summary>
    ''' Fuel enable positions run consecutively from FUEL_ENABLE at 0 to FUEL_ENABLE_IDLE at 19,
    ''' which gives twenty distinct values. Inserting a name in the middle shifts every value after
    ''' it.
    ''' </summary>
    Const FUEL_ENABLE_AIR As Integer = 1
    Const FUEL_ENABLE_WATER As Integer = 2
    Const FUEL_ENABLE_MAP As Integer = 3
    Const FUEL_ENABLE_BAROMETER As Integer = 4
    Const FUEL_ENABLE_BATTERY As Integer = 5
    Const FUEL_ENABLE_STARTING As Integer = 6
    Const FUEL_ENABLE_ACCEL As Integer = 7
    Const FUEL_ENABLE_DECEL As Integer = 8
    Const FUEL_ENABLE_LAMBDA As Integer = 9
    Const FUEL_ENABLE_CYLINDER As Integer = 10
    Const FUEL_ENABLE_USER_1 As Integer = 11
    Const FUEL_ENABLE_USER_2 As Integer = 12
    Const FUEL_ENABLE_USER_3 As Integer = 13
    Const FUEL_ENABLE_USER_4 As Integer = 14
    Const FUEL_ENABLE_USER_5 As Integer = 15
    Const FUEL_ENABLE_USER_6 As Integer = 16
    Const FUEL_ENABLE_USER_7 As Integer = 17
    Const FUEL_ENABLE_USER_8 As Integer = 18
    Const FUEL_ENABLE_IDLE As Integer = 19

    ' ignition enable constants
    Const IGNITION_ENABLE As Integer = 0
    ''' <summary>
    ''' Ignition positions form their own 0-based sequence of fourteen values. The same number can
    ''' mean different things in the two lists: 5 is TRACTION here but BATTERY in the fuel list.
    ''' </summary>
    Const IGNITION_ENABLE_AIR As Integer = 1
    Const IGNITION_ENABLE_WATER As Integer = 2
    Const IGNITION_ENABLE_STARTING As Integer = 3
    Const IGNITION_ENABLE_CYLINDER As Integer = 4
    Const IGNITION_ENABLE_TRACTION As Integer = 5
    Const IGNITION_ENABLE_USER_1 As Integer = 6
    Const IGNITION_ENABLE_USER_2 As Integer = 7
    Const IGNITION_ENABLE_USER_3 As Integer = 8
    Const IGNITION_ENABLE_USER_4 As Integer = 9
    Const IGNITION_ENABLE_USER_5 As Integer = 10
    Const IGNITION_ENABLE_USER_6 As Integer = 11
    Const IGNITION_ENABLE_USER_7 As Integer = 12
    Const IGNITION_ENABLE_USER_8 As Integer = 13

#End Region

#Region "variables"

    ''' <summary>
    ''' Neither field has an initializer, so windowNumber starts at 0 and setupFlag starts at False.
    ''' </summary>
    Dim windowNumber As Integer

    Dim setupFlag As Boolean

    ''' <summary>
    ''' These arrays are declared without bounds, so each one is Nothing until it is allocated with
    ''' ReDim or New. Indexing one before that raises a NullReferenceException.
    ''' </summary>
    Dim cylinderTitle() As Label
    Dim cylinderLabel() As Label
    Dim cylinderToothText() As MyTextBox
    Dim cylinderAngleText() As MyTextBox
    Dim cylinderOrderButton As Button
#End Region

#Region "FrameBoxes"


    ' enable controls
    Dim fuelEnableFrame As MyFrameBox
    Dim ignitionEnableFrame As MyFrameBox

#End Region

#Region "CheckBoxes"

    ''' <summary>
    ''' Like the cylinder arrays, these check box arrays have no size until they are allocated.
    ''' </summary>
    Dim fuelEnableCheckBox() As CheckBox
    Dim ignitionEnableCheckBox() As CheckBox

#End Region

#Region "Report2Sync"

    Dim p2sChannel As MyComboBox
    Dim p2sTextBox() As MyTextBox
    Dim p2sLabel() As Label
    Dim p2sCheckBox As CheckBox

#End Region

#End Region
#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes MyBase.Dispose run even if releasing the components throws, so
        ' the base form's resources are still freed.
        Try
            ' When disposing is False, the call comes from finalization and managed objects must
            ' not be touched, so only the base cleanup runs. The Nothing check covers a form that
            ' never created a component container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these controls. Assigning a different control to
    ''' one of these fields moves its handlers to the new control.
    ''' </summary>
    Friend WithEvents syncToothLabel As System.Windows.Forms.Label
    Friend WithEvents smartCoilCheck As System.Windows.Forms.CheckBox
    Friend WithEvents EnableTab As System.Windows.Forms.TabPage
    Friend WithEvents CheckBox21 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox20 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents fuelEnableBox As MyFrameBox
    Friend WithEvents ignitionEnableBox As MyFrameBox
    Friend WithEvents PeakAndHoldAdaptiveEnable As System.Windows.Forms.CheckBox
    Friend WithEvents everyOtherFrame As MyFrameBox
    Friend WithEvents EveryOtherRevEnable As System.Windows.Forms.CheckBox
    Friend WithEvents EveryOtherRevLabel As System.Windows.Forms.Label
    Friend WithEvents EveryOtherRevText As MyTextBox
    Friend WithEvents modelButton As System.Windows.Forms.Button
    Friend WithEvents TriggerFilterCombo As MyComboBox
    Friend WithEvents triggerLabel As System.Windows.Forms.Label
    Friend WithEvents primeFrame As MyFrameBox
    Friend WithEvents primeTextBox As MyTextBox
    Friend WithEvents run2SyncCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ChargeTimeButton As System.Windows.Forms.Button
    Friend WithEvents sensitivityCombo As MyComboBox
    Friend WithEvents sensitivityLabel As System.Windows.Forms.Label
    Friend WithEvents tachDutyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents random2SyncCheckBox As System.Windows.Forms.CheckBox
End Class
