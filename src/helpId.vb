''' <summary>
''' Help topic IDs. Every value is unique, but the numbers do not follow declaration order and the
''' range has gaps, so check a new ID against the whole list, not just its neighbours.
''' </summary>
Module helpId

    Public Const HELP_ID_LegalDisclaimer As Integer = 10002
    Public Const HELP_ID_UpdatesToTheManual As Integer = 10003
    Public Const HELP_ID_Warning As Integer = 10014 'frmAbout.lbl2
    ''' <summary>
    ''' Trailing comments name the control each ID is attached to. IDs without one carry no such
    ''' note.
    ''' </summary>
    Public Const HELP_ID_EngineControlBasics As Integer = 10001     'frmManual RTF box
    Public Const HELP_ID_AbbreviationsAndDefinitions As Integer = 10004 'frmManual RTF box
    Public Const HELP_ID_OverviewOfEngineManagement As Integer = 10005 'frmManual RTF box
    Public Const HELP_ID_EngineControlHardware As Integer = 10016      'frmManual RTF box
    Public Const HELP_ID_HardwreDiagram As Integer = 10134 'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_EngineReferenceFrame As Integer = 10138
    Public Const HELP_ID_LoadCalculationMethods As Integer = 10139
    Public Const HELP_ID_FuelMetering As Integer = 10007 'frmManual RTF box
    Public Const HELP_ID_IgnitionControl As Integer = 10008 'frmManual RTF box
    Public Const HELP_ID_TableInterpolation As Integer = 10126 'frmManual RTF box
    ''' <summary>
    ''' All wiring topics are tied to frmWireDiagramView.PictureBox1. Example pages (10130, 10132,
    ''' 10133) are interleaved with the 100xx entries they belong to.
    ''' </summary>
    Public Const HELP_ID_WiringTheEDGE As Integer = 10009  'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_ConnectingPowerToTheEDGE As Integer = 10019  'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_ConnectingSensorsToTheEDGE As Integer = 10020  'frmWireDiagramView.PictureBox1
    'HELP_ID_WiringDigitalInputs currently used for Tilt Sensor, Neutral/Clutch switch
    Public Const HELP_ID_WiringDigitalInputs As Integer = 10026  'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_ConnectingInjectors As Integer = 10023 'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_ExampleWireDiagramsForInjectors As Integer = 10130 'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_ConnectingIgnitionCoils As Integer = 10024 'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_WiringExamplesForIgnitionCoils As Integer = 10132 'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_ControllingAuxilaryDevicesWithDigitalOutputs As Integer = 10124 'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_UsingAnIdleControlMotor As Integer = 10125  'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_WiringExamplesForIdleControlMotors As Integer = 10133  'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_UsingAnExternalTachometer As Integer = 10025  'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_WiringAndUsingACANDevice As Integer = 10034  'frmWireDiagramView.PictureBox1
    Public Const HELP_ID_TuuningTheSystem As Integer = 10011 'frmManual RTF box
    Public Const HELP_ID_EstablishingCommunicationWithTheEDGE As Integer = 10018  'frmManual RTF box
    Public Const HELP_ID_EngineDataHeader As Integer = 10027
    Public Const HELP_ID_ChangingAndModifyingParameters As Integer = 10137
    ''' <summary>
    ''' Import uses 10116, outside the 10056 to 10061 run held by the rest of the File menu.
    ''' </summary>
    Public Const HELP_ID_FileDropDownMenu As Integer = 10056 'frmManual RTF box
    Public Const HELP_ID_Open As Integer = 10057 'frmManual RTF box
    Public Const HELP_ID_OpenFuelTable As Integer = 10058 'frmManual RTF box
    Public Const HELP_ID_OpenIgnitionTable As Integer = 10059 'frmManual RTF box
    Public Const HELP_ID_Save As Integer = 10060 'frmManual RTF box
    Public Const HELP_ID_Export As Integer = 10061 'frmManual RTF box
    Public Const HELP_ID_Import As Integer = 10116 'frmManual RTF box
    Public Const HELP_ID_EngineDropDownMenu As Integer = 10062 'frmManual RTF box
    Public Const HELP_ID_FindECU As Integer = 10063 'frmManual RTF box
    Public Const HELP_ID_QuickFindECU As Integer = 10064 'frmManual RTF box
    ''' <summary>
    ''' SetupEngine1 (10117) and SetupEngine (10065) are different topics told apart only by the
    ''' suffix, as are EngineDataHeader (10027) and EngineDataHeader1 (10042).
    ''' </summary>
    Public Const HELP_ID_SetupEngine1 As Integer = 10117
    Public Const HELP_ID_SetupEngine As Integer = 10065 'frmManual RTF box
    ''' <summary>
    ''' The setup tabs take the consecutive IDs 10118 to 10122.
    ''' </summary>
    Public Const HELP_ID_FuelTab As Integer = 10118 'frmManual RTF box
    Public Const HELP_ID_IgnitionTab As Integer = 10119 'frmManual RTF box
    Public Const HELP_ID_EnablesTab As Integer = 10120 'frmManual RTF box
    Public Const HELP_ID_DefineTDCTab As Integer = 10121 'frmManual RTF box
    Public Const HELP_ID_RevLimitTab As Integer = 10122 'frmManual RTF box
    Public Const HELP_ID_SetupSensors As Integer = 10066 'frmManual RTF box
    Public Const HELP_ID_SetupUserData As Integer = 10067 'frmManual RTF box
    Public Const HELP_ID_SetupDigitalNames As Integer = 10068 'frmManual RTF box
    Public Const HELP_ID_SetupTables As Integer = 10069 'frmManual RTF box
    Public Const HELP_ID_InfoLightConfig As Integer = 10070 'frmManual RTF box
    Public Const HELP_ID_StopEngine As Integer = 10071 'frmManual RTF box
    ''' <summary>
    ''' 10073 is the Diagnostics menu itself, and its entries run 10077 to 10081.
    ''' </summary>
    Public Const HELP_ID_DiagnosticsDropDownMenu As Integer = 10073 'frmManual RTF box
    Public Const HELP_ID_Output As Integer = 10077 'frmManual RTF box
    Public Const HELP_ID_Input As Integer = 10078 'frmManual RTF box
    Public Const HELP_ID_TriggerSync As Integer = 10079 'frmManual RTF box
    Public Const HELP_ID_Injector As Integer = 10080 'frmManual RTF box
    Public Const HELP_ID_SystemStatus As Integer = 10081 'frmManual RTF box
    ''' <summary>
    ''' From 10091 to 10115 the Tuning entries rise by one in declaration order. OnOffControl and
    ''' TableBasedPWM (10127, 10128) are inserted after DigitalOutputs (10106) instead.
    ''' </summary>
    Public Const HELP_ID_TuningDropDownMenu As Integer = 10074 'frmManual RTF box
    Public Const HELP_ID_FuelTable As Integer = 10091 'frmManual RTF box
    Public Const HELP_ID_FuelAngle As Integer = 10092 'frmManual RTF box
    Public Const HELP_ID_IgnitionTable As Integer = 10093
    Public Const HELP_ID_TargetLambdaTable As Integer = 10094
    Public Const HELP_ID_LongTermFactorTable As Integer = 10095
    Public Const HELP_ID_ClosedLoopLambdaControl As Integer = 10096
    Public Const HELP_ID_AirTempCompensationFuel As Integer = 10097
    Public Const HELP_ID_CoolantTempCompensationFuel As Integer = 10098
    Public Const HELP_ID_CylinderCompensationFuel As Integer = 10099
    Public Const HELP_ID_AirTempCompensationIgnition As Integer = 10100
    Public Const HELP_ID_CoolantTempCompensationIgnition As Integer = 10101
    Public Const HELP_ID_CylinderCompensationIgnition As Integer = 10102
    Public Const HELP_ID_MAPCompensation As Integer = 10103
    Public Const HELP_ID_BatteryBarometerCompensation As Integer = 10104
    Public Const HELP_ID_StartingAccelDecelCompensation As Integer = 10105
    Public Const HELP_ID_DigitalOutputs As Integer = 10106
    Public Const HELP_ID_OnOffControl As Integer = 10127
    Public Const HELP_ID_TableBasedPWM As Integer = 10128
    Public Const HELP_ID_IdleAirControl As Integer = 10107
    Public Const HELP_ID_UserInputsModifyFuelIgnition As Integer = 10108
    Public Const HELP_ID_UserInputsCutFuelIgnition As Integer = 10109
    Public Const HELP_ID_DigitalInputs As Integer = 10110
    Public Const HELP_ID_TractionControl As Integer = 10111
    Public Const HELP_ID_SecondaryTables As Integer = 10112
    Public Const HELP_ID_ECUNotes As Integer = 10113
    Public Const HELP_ID_SaveSettingsToECU As Integer = 10114
    Public Const HELP_ID_PasswordProtectECU As Integer = 10115
    ''' <summary>
    ''' Display topics use 10040 to 10055 except 10044 to 10046, which appear nowhere in this
    ''' module.
    ''' </summary>
    Public Const HELP_ID_DisplayDropDownMenu As Integer = 10041 'frmManual RTF box
    Public Const HELP_ID_EngineDataHeader1 As Integer = 10042
    Public Const HELP_ID_AdditionalDisplayScreens As Integer = 10040 'frmManual RTF box
    Public Const HELP_ID_3DFuelPlot As Integer = 10043 'frmManual RTF box
    Public Const HELP_ID_2DParameterPlot As Integer = 10047 'frmManual RTF box
    Public Const HELP_ID_3DParameterPlot As Integer = 10048 'frmManual RTF box
    Public Const HELP_ID_RealTimePlot As Integer = 10049 'frmManual RTF box
    Public Const HELP_ID_FuelCompensationFactors As Integer = 10050 'frmManual RTF box
    Public Const HELP_ID_IgnitionCompensationFactors As Integer = 10051 'frmManual RTF box
    Public Const HELP_ID_SystemColors As Integer = 10052 'frmManual RTF box
    Public Const HELP_ID_ResetWindowPosition As Integer = 10053 'frmManual RTF box
    Public Const HELP_ID_CloseAllWindows As Integer = 10054 'frmManual RTF box
    Public Const HELP_ID_CopyDisplayToClipboard As Integer = 10055 'frmManual RTF box
    Public Const HELP_ID_DataAcquisitionDropDownMenu As Integer = 10075 'frmManual RTF box
    Public Const HELP_ID_ChannelSelection As Integer = 10082 'frmManual RTF box
    Public Const HELP_ID_SetupAndControl As Integer = 10083 'frmManual RTF box
    ''' <summary>
    ''' The Help menu is 10076, and its entries run 10084 to 10090 in order, ending with
    ''' EthernetSetup.
    ''' </summary>
    Public Const HELP_ID_HelpDropDownMenu As Integer = 10076 'frmManual RTF box
    Public Const HELP_ID_Manual As Integer = 10084          'frmManual RTF box
    Public Const HELP_ID_WireDiagram As Integer = 10085     'frmManual RTF box
    Public Const HELP_ID_About As Integer = 10086           'frmManual RTF box
    Public Const HELP_ID_SystemInfo As Integer = 10087      'frmManual RTF box
    Public Const HELP_ID_UpdateFirmware As Integer = 10088  'frmManual RTF box
    Public Const HELP_ID_ECUDiagnosticReset As Integer = 10089 'frmManual RTF box
    Public Const HELP_ID_EthernetSetup As Integer = 10090 'Ethernet
    Public Const HELP_ID_MonitorHotkeys As Integer = 10017  'frmManual RTF box
    Public Const HELP_ID_InstallingTheHardware As Integer = 10010   'frmManual RTF box
    Public Const HELP_ID_TuningProcecdureAndStartingForTheFirstTime As Integer = 10012 'frmManual RTF box
    Public Const HELP_ID_TheEDGETechnicalSpecifications As Integer = 10013  'frmManual RTF box
    Public Const HELP_ID_TheEDGEWiringDiagram As Integer = 10039    'frmManual RTF box

    Public Const HELP_ID_FrequentlyAskedQuestions As Integer = 10015    'frmManual RTF box

    ''' <summary>
    ''' Topics passed as help strings; an enum converts to its number. Both are the Data
    ''' Acquisition Setup page, there being no frequency page of its own.
    ''' </summary>
    Public Enum helpTopic
        DataAcquisitionSetup = HELP_ID_SetupUserData      'frmSetupUserData analog frames
        DataAcquisitionFrequency = HELP_ID_SetupUserData  'frmSetupUserData frequency frames
    End Enum

End Module
