Partial Module frmGlobal

    '-----------------------------------------------------------------------------
    ' Names for values that already stand in frmGlobal.vb. Window numbers are the saveWindow
    ' slots (the *WindowNumber constants), so every name below is defined from one of them.
    '-----------------------------------------------------------------------------

    ' Window numbers of the 3D plot sources (frm3dPlot).
    Public Const wFuelArrayThree As Integer = frm3dFuelPlotWindowNumber
    Public Const wIgnitionArrayThree As Integer = frm3dIgnitionPlotWindowNumber
    Public Const wLambdaCorrection As Integer = frm3dLambdaCorrectionWindowNumber
    ''' <summary>
    ''' The 3D desired lambda plot (slot 28).
    ''' </summary>
    Public Const wDesiredLambdaArrayThree As Integer = frm3dLambdaDesiredWindowNumber
    Public Const wGraph As Integer = frm3dGraphWindowNumber
    ''' <summary>
    ''' windowWithFocus - wPWM1 is the PWM index 0 to 7, so wPWM1 to wPWM8 must stay consecutive.
    ''' </summary>
    Public Const wPWM1 As Integer = frmPwm0WindowNumber
    Public Const wPWM8 As Integer = frmPwm7WindowNumber
    ''' <summary>
    ''' windowWithFocus - wWNewCompFuel is the comp index 0 to 3 (temp comp windows A0 to A3).
    ''' </summary>
    Public Const wWNewCompFuel As Integer = frmCompA0WindowNumber
    Public Const wWNewCompCoolantFuel As Integer = frmCompA1WindowNumber
    Public Const wWNewCompIgnition As Integer = frmCompA2WindowNumber
    Public Const wWNewCompCoolantIgnition As Integer = frmCompA3WindowNumber
    Public Const wTCDesiredT As Integer = frmTractionControlWindowNumber

    ' MAP and barometer compensation windows (frmCompB 0 and 1).
    Public Const SAVE_WINDOW_COMP_A_FUEL As Integer = frmCompB0WindowNumber
    Public Const SAVE_WINDOW_COMP_B_FUEL As Integer = frmCompB1WindowNumber
    ' windowWithFocus when no form has the focus.
    Public Const NO_FORM_WITH_FOCUS As Integer = 0

    Public Enum eWindow
        [Nothing] = NO_FORM_WITH_FOCUS
        sliderNum = frmSliderWindowNumber
    End Enum

    Public Enum FormEnum
        Lambda = frmLambdaWindowNumber
    End Enum

    ''' <summary>
    ''' Values of windowWithFocus that frm2dGraph plots. user1 to user8 must stay consecutive.
    ''' </summary>
    Public Enum engineChoice
        batteryFuelComp = frmCompWindowNumber
        fuelAngle = frmFuelAngleWindowNumber
        mapCompensation = frmCompMapWindowNumber
        user1 = frmUser0WindowNumber
        user2 = frmUser1WindowNumber
        user3 = frmUser2WindowNumber
        user4 = frmUser3WindowNumber
        user5 = frmUser4WindowNumber
        user6 = frmUser5WindowNumber
        user7 = frmUser6WindowNumber
        user8 = frmUser7WindowNumber
    End Enum

    ''' <summary>
    ''' Windows reopened by SetupAllWindows. Each member is its window number plus one, and both
    ''' offsets are 0, so FormNames.X - 1 (and X + MIN_FORM_INDEX + CUSTOM_FORM_INDEX - 1) is the
    ''' saveWindow slot of X. Members with no window of their own lie above every slot.
    ''' </summary>
    Public Enum FormNames
        MIN_FORM_INDEX = 0
        CUSTOM_FORM_INDEX = 0
        frmFuelGrid = frmFuelWindowNumber + 1
        frmIgnitionGrid = frmIgnitionWindowNumber + 1
        frmDataGrid = frmDataWindowNumber + 1
        frmSetup = frmSetupWindowNumber + 1
        Form3dFuelPlot = frm3dFuelPlotWindowNumber + 1
        Form3dIgnitionPlot = frm3dIgnitionPlotWindowNumber + 1
        frmOutputDiagnostics = frmOutputDiagnosticsWindowNumber + 1
        frmTriggerDiagnostics = frmTriggerDiagnosticsWindowNumber + 1
        frmComp = frmCompWindowNumber + 1
        frmAccel = frmAccelWindowNumber + 1
        frmCylinder = frmCylinderIgnitionWindowNumber + 1
        frmLight = frmLightWindowNumber + 1
        frmDigitalInput = frmDigitalInputWindowNumber + 1
        frmDigitalOutput = frmDigitalOutputWindowNumber + 1
        frmFuelFactors = frmFuelFactorsWindowNumber + 1
        frmIgnitionFactors = frmIgnitionFactorsWindowNumber + 1
        frmStatus = frmStatusWindowNumber + 1
        frmDesiredLambdaGrid = frmDesiredLambdaWindowNumber + 1
        frmSystemColors = frmSystemColorsWindowNumber + 1
        frmDataAcquisition = frmDataAcquisitionWindowNumber + 1
        frmInputDiagnostics = frmInputDiagnosticsWindowNumber + 1
        frmIac = frmIacWindowNumber + 1
        frmYFZ = frmYfzWindowNumber + 1
        frmLambda = frmLambdaWindowNumber + 1
        frmRealTimePlot = frmRealTimePlotWindowNumber + 1
        frmLambdaArray = frmLambdaArrayWindowNumber + 1
        Form3dLambdaDesiredPlot = frm3dLambdaDesiredWindowNumber + 1
        Form3dLambdaCorrectionPlot = frm3dLambdaCorrectionWindowNumber + 1
        ' Slot 30, which SetupAllWindows also skips by its literal Case 30.
        frmData3dPlot = frmDataAcquisitionChannelWindowNumber + 1
        frmSensor = frmSensorWindowNUmber + 1
        frmDataUser = frmDataUserWindowNumber + 1
        frmDataAcquisitionSetup = frmDataAcquisitionSetupWindowNumber + 1
        frmPeakAndHold = frmPeakAndHoldWindowNumber + 1
        frmBasic = frmBasicWindowNumber + 1
        frmPwm0 = frmPwm0WindowNumber + 1
        frmPwm1 = frmPwm1WindowNumber + 1
        frmPwm2 = frmPwm2WindowNumber + 1
        frmPwm3 = frmPwm3WindowNumber + 1
        frmPwm4 = frmPwm4WindowNumber + 1
        frmPwm5 = frmPwm5WindowNumber + 1
        frmPwm6 = frmPwm6WindowNumber + 1
        frmPwm7 = frmPwm7WindowNumber + 1
        frmNotes = frmNotesWindowNumber + 1
        frmComp0 = frmCompA0WindowNumber + 1
        frmComp1 = frmCompA1WindowNumber + 1
        frmComp2 = frmCompA2WindowNumber + 1
        frmComp3 = frmCompA3WindowNumber + 1
        frmFuelAngle = frmFuelAngleWindowNumber + 1
        frmAnalog1 = frmAnalog1WindowNumber + 1
        frmTraction = frmTractionControlWindowNumber + 1
        ' Its Case reopens the secondary tables (slot 54); frmTables itself is modal.
        frmTables = frmSecondaryTablesWindowNumber + 1
        frmExtra = frmExtraWindowNumber + 1
        frm2dGraph = frm2dGraphWindowNumber + 1
        frm3dGraph = frm3dGraphWindowNumber + 1
        frmEthernetSetup = frmEthernetSetupWindowNumber + 1
        ' The display members reopen the user windows (openUser).
        frmDisplay0 = frmUser0WindowNumber + 1
        frmDisplay1 = frmUser1WindowNumber + 1
        frmDisplay2 = frmUser2WindowNumber + 1
        frmDisplay3 = frmUser3WindowNumber + 1
        frmDisplay4 = frmUser4WindowNumber + 1
        frmDisplay5 = frmUser5WindowNumber + 1
        frmDisplay6 = frmUser6WindowNumber + 1
        frmDisplay7 = frmUser7WindowNumber + 1
        frmCylinderFuel = frmCylinderFuelWindowNumber + 1
        frmDigitalNames = frmDigitalNamesWindowNumber + 1
        frmStatus1 = frmStatus1WindowNumber + 1
        frmDataExpander = frmDataExpanderWindowNumber + 1
        frmSlider = frmSliderWindowNumber + 1
        frmStart = frmStartWindowNumber + 1
        frmEtc = frmEtcWindowNumber + 1
        frmCanBus = frmCanBusWindowNumber + 1
        frmLaunchControl = frmLaunchControlWindowNumber + 1
        frmUav = frmUavWindowNumber + 1
        frmSpeedLimit = frmSpeedLimitWindowNumber + 1
        frmChargeTime = frmChargeTimeWindowNumber + 1
        frmCompB0 = frmCompB0WindowNumber + 1
        frmCompB1 = frmCompB1WindowNumber + 1
        frmKnock = frmKnockwindowNumber + 1
        frmAntiLagControl = frmAntiLagControlWindowNumber + 1
        frmDigitalInputModify = frmDigitalInputModifyWindowNumber + 1
        frmTelnovo = frmTelnovoWindowNumber + 1
        frmOilInjection = frmOilInjectionWindowNumber + 1
        frmSpeedo = frmSpeedoWindowNumber + 1
        frmHbridge0 = frmHbridge0WindowNumber + 1
        frmHbridge1 = frmHbridge1WindowNumber + 1
        frmHbridge2 = frmHbridge2WindowNumber + 1
        frmHbridge3 = frmHbridge3WindowNumber + 1
        frmVvc = frmVvcWindowNumber + 1
        frmDigitalOutputModify = NUMBER_OF_WINDOWS + 1
        frmDisplay = NUMBER_OF_WINDOWS + 2
        frmPasswords = NUMBER_OF_WINDOWS + 3
    End Enum

    ' frm3dPlot data types (the windowType constants).
    Public Const WT_FUEL_TABLE As Integer = FUEL_TYPE
    Public Const WT_IGNITION_TABLE As Integer = IGNITION_TYPE
    Public Const WT_TARGET_LAMBDA_TABLE As Integer = LAMBDA_DESIRED_TYPE
    Public Const WT_LAMBDA_CORRECTION As Integer = LAMBDA_CORRECTION_TYPE
    Public Const WT_GRAPH As Integer = GRAPH_TYPE

    ' frmCompB index, the pComp index: MAP is 0, barometer is 1.
    Public Const COMP_MAP_TYPE As Integer = MAP_COMP_FUEL
    Public Const COMP_BARO_TYPE As Integer = BARO_COMP_FUEL

    ' English units: temperature in F and pressure in psi are both 0.
    Public Const UNITS_ENGLISH As Integer = TEMPERATURE_TYPE_F
    Public Const SYSTEM_PRESSURE_TYPE_ENGLISH As Integer = PRESSURE_TYPE_PSI

    ' Enable bytes as stored in engineData and sent to the ECU.
    Public Const DISABLE As Byte = 0
    Public Const ENABLE As Byte = 1
    Public Const DISABLED As Byte = 0
    Public Const ENABLED As Byte = 1

    ''' <summary>
    ''' Input n is index n - 1 into the per-input arrays decoded from the real-time packet, and
    ''' bit n - 1 of frequencyChannelEnable.
    ''' </summary>
    Public Const BELLETO_INPUT_1_INDEX As Integer = 0
    Public Const BELLETO_INPUT_2_INDEX As Integer = 1
    Public Const BELLETO_INPUT_3_INDEX As Integer = 2
    Public Const BELLETO_INPUT_4_INDEX As Integer = 3
    Public Const BELLETO_INPUT_5_INDEX As Integer = 4
    Public Const BELLETO_INPUT_6_INDEX As Integer = 5
    Public Const BELLETO_INPUT_7_INDEX As Integer = 6
    Public Const BELLETO_INPUT_8_INDEX As Integer = 7
    Public Const BELLETO_INPUT_1_BIT As Integer = 1
    Public Const BELLETO_INPUT_2_BIT As Integer = 2
    Public Const BELLETO_INPUT_3_BIT As Integer = 4
    Public Const BELLETO_INPUT_4_BIT As Integer = 8
    ' User n + 1, PWM n + 1 and traction wheel n + 1 are array index n.
    Public Const BELLETO_USER_INDEX_0 As Integer = 0
    Public Const BELLETO_USER_INDEX_1 As Integer = 1
    Public Const BELLETO_USER_INDEX_2 As Integer = 2
    Public Const BELLETO_USER_INDEX_3 As Integer = 3
    Public Const BELLETO_USER_INDEX_4 As Integer = 4
    Public Const BELLETO_USER_INDEX_5 As Integer = 5
    Public Const BELLETO_USER_INDEX_6 As Integer = 6
    Public Const BELLETO_USER_INDEX_7 As Integer = 7
    Public Const BELLETO_PWM_INDEX_0 As Integer = 0
    Public Const BELLETO_PWM_INDEX_1 As Integer = 1
    Public Const BELLETO_PWM_INDEX_2 As Integer = 2
    Public Const BELLETO_PWM_INDEX_3 As Integer = 3
    Public Const BELLETO_PWM_INDEX_4 As Integer = 4
    Public Const BELLETO_PWM_INDEX_5 As Integer = 5
    Public Const BELLETO_PWM_INDEX_6 As Integer = 6
    Public Const BELLETO_PWM_INDEX_7 As Integer = 7
    Public Const BELLETO_TC_INDEX_0 As Integer = 0
    Public Const BELLETO_TC_INDEX_1 As Integer = 1
    Public Const BELLETO_TC_INDEX_2 As Integer = 2

    ''' <summary>
    ''' Values of mapCompWindowFocusFlag. none (0) is the Byte default: nothing loaded.
    ''' </summary>
    Public Enum compMap As Byte
        none = 0
        ignition = 1
        fuel = 2
    End Enum

    ''' <summary>
    ''' Values of monitorModeFlag that have their own splash screen.
    ''' </summary>
    Public Enum MonitorMode As Byte
        Zentadex_V1 = MONITOR_MODE_TORTEVIK
        Fenmedor_V1 = MONITOR_MODE_FENMEDOR
    End Enum

    Public Enum TempType As Byte
        F = TEMPERATURE_TYPE_F
        C = TEMPERATURE_TYPE_C
    End Enum

    Public Enum FileLoadTypes As Byte
        etc = FILE_LOAD_TYPE_ETC
        vvc = FILE_LOAD_TYPE_VVC
    End Enum

    ''' <summary>
    ''' ETC loader commands, the payload byte of sendEtcCommand. Only etcStatus (106) gets the
    ''' status reply that updates etcStatusCounter.
    ''' </summary>
    Public Enum Commands As Byte
        etcCommand = ETC_COMMAND_HELL0
        etcProgramMode = ETC_COMMAND_STATUS
        etcJumpCommand = ETC_COMMAND_REBOOT
        etcProgramModeErase = ETC_COMMAND_ERASE_FLASH
        etcProgramFlashSetup = ETC_COMMAND_WRITE_FLASH_SETUP
        etcStatus = ETC_COMMAND_STATUS_RESPONSE
    End Enum

End Module
