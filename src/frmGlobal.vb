Imports System.Net

Partial Module frmGlobal

    ' Monitor version number.
    Public Const versionMajor As Integer = 3      ' Version number
    Public Const versionMinor As Integer = 6      ' Version number
    Public Const versionBuild As Integer = 3      ' For bug fixes
    Public Const versionBuildSub As Integer = 0  ' For sub fixes

    ''' <summary>
    ''' Outgoing and incoming UDP traffic use two different ports, 54323 to send and 54322 to
    ''' receive. Each must match the device at the other end, so neither can be changed on this side
    ''' alone.
    ''' </summary>
    Public Const UDP_SENDING_PORT As Integer = 54323
    Public Const UDP_RECEIVING_PORT As Integer = 54322

    Public singleProcessorFlag As Boolean       ' Use to flag single processor control
    Public Const ECU_TEXT_BELLETO As String = "BELLETO-SPxxx ECU"
    ''' <summary>
    ''' ECU_TEXT_BELLETO and ECU_TEXT_SP are the same string, so the displayed text cannot tell the two
    ''' apart. Decide the ECU kind from other state, never by comparing these texts.
    ''' </summary>
    Public Const ECU_TEXT_SP As String = "BELLETO-SPxxx ECU"
    Public Const ECU_TEXT_IG As String = "BELLETO-IG Ignition Only ECU"
    Public Const ECU_TEXT_SMART_COILS As String = "BELLETO-8405 Smart Coil ECU"

    ''' <summary>
    ''' Declared without As, so under Option Strict Off this is an Object holding Nothing until it
    ''' is assigned. The same is true of every untyped Public below, whatever an upper-case name
    ''' suggests. Unlike Const values, these can change at run time.
    ''' </summary>
    Public HELP_FILE_NAME_PDF
    Public HELP_FILE_WIRE_DIAGRAM
    Public HELP_FILE_NAME_CHM

    ' File name for monitor setting file.
    Public Const MONITOR_MODE_FILE_NAME As String = "pe3Monitor.mm"

    Public helpFileExists As Boolean            ' Flag to indicate that the PDF file exists.

    ' File load types
    Public FileLoadType As Byte
    ''' <summary>
    ''' FileLoadType is a Byte and these codes are Integer. Assigning one narrows it implicitly,
    ''' which works only while the codes stay within 0 to 255.
    ''' </summary>
    Public Const FILE_LOAD_TYPE_ETC As Integer = 0
    Public Const FILE_LOAD_TYPE_VVC As Integer = 1

    Public versionString As String          ' Version string used for display.

    Public CFG_FILE_NAME              ' Configuration file.

    ' Global font settings.
    Public fontSize8
    Public fontSize9
    Public fontSize10
    Public fontSize12
    Public LabelToTextBoxOffset

    'set pi to a global constant for accuracy
    Public Const PI As Double = 3.14159

    ' File versions for opening files.
    Public Const PED_FILE_VERSION_MAJOR As Integer = 5
    ''' <summary>
    ''' With PED_FILE_VERSION_MAJOR this gives file version 5.6.
    ''' </summary>
    Public Const PED_FILE_VERSION_MINOR As Integer = 6
    ''' <summary>
    ''' Codes for recognised file versions: 5.x maps to x + 1, so 5.3 is 4 and 5.5 is 6. 0 is for a
    ''' file whose version matches none of them.
    ''' </summary>
    Public Const PED_FILE_VERSION_UNKNOWN As Integer = 0
    Public Const PED_FILE_VERSION_5_0 As Integer = 1
    Public Const PED_FILE_VERSION_5_1 As Integer = 2
    Public Const PED_FILE_VERSION_5_2 As Integer = 3
    Public Const PED_FILE_VERSION_5_3 As Integer = 4
    Public Const PED_FILE_VERSION_5_4 As Integer = 5
    Public Const PED_FILE_VERSION_5_5 As Integer = 6

    ' Processor modes
    Public etcProcessorMode As Byte

    ' Processor modes
    Public Const ETC_PROCESSOR_MODE_WAITING_FOR_RESPONSE As Integer = 99
    ''' <summary>
    ''' All four processor mode values fit etcProcessorMode, a Byte. 255 is the largest value a Byte
    ''' can hold, and 99 stands well apart from the 1 and 2 states.
    ''' </summary>
    Public Const ETC_PROCESSOR_MODE_BOOTLOADER As Integer = 1
    Public Const ETC_PROCESSOR_MODE_OK As Integer = 2
    Public Const ETC_PROCESSOR_MODE_UNKNOWN As Integer = 255

    ' ETC ECU Constants
    Public Const ETC_COMMAND_ERASE_BOOT_SECTOR As Integer = 100
    ''' <summary>
    ''' Command codes 100 to 107 lie above every ETC_INPUT_ index (0 to 20 and 30 to 33), so a
    ''' command and an input index never share a number.
    ''' </summary>
    Public Const ETC_COMMAND_ERASE_FLASH As Integer = 101
    Public Const ETC_COMMAND_WRITE_FLASH_SETUP As Integer = 102
    Public Const ETC_COMMAND_WRITE_FLASH As Integer = 103
    Public Const ETC_COMMAND_REBOOT As Integer = 104
    Public Const ETC_COMMAND_STATUS As Integer = 105
    Public Const ETC_COMMAND_STATUS_RESPONSE As Integer = 106
    Public Const ETC_COMMAND_HELL0 As Integer = 107
    ''' <summary>
    ''' Input indexes 0 to 20 run without gaps. Each throttle and pedal sensor takes two
    ''' neighbouring entries, _0 followed by _1.
    ''' </summary>
    Public Const ETC_INPUT_CONFIG_1 As Integer = 0
    Public Const ETC_INPUT_CONFIG_2 As Integer = 1
    Public Const ETC_INPUT_TPS_A1_0 As Integer = 2
    Public Const ETC_INPUT_TPS_A1_1 As Integer = 3
    Public Const ETC_INPUT_TPS_B1_0 As Integer = 4
    Public Const ETC_INPUT_TPS_B1_1 As Integer = 5
    Public Const ETC_INPUT_TPS_A2_0 As Integer = 6
    Public Const ETC_INPUT_TPS_A2_1 As Integer = 7
    Public Const ETC_INPUT_TPS_B2_0 As Integer = 8
    Public Const ETC_INPUT_TPS_B2_1 As Integer = 9
    Public Const ETC_INPUT_PPS_A_0 As Integer = 10
    Public Const ETC_INPUT_PPS_A_1 As Integer = 11
    Public Const ETC_INPUT_PPS_B_0 As Integer = 12
    Public Const ETC_INPUT_PPS_B_1 As Integer = 13
    Public Const ETC_INPUT_PPS_DESIRED_1 As Integer = 14
    Public Const ETC_INPUT_PPS_DESIRED_2 As Integer = 15
    Public Const ETC_INPUT_TPS_PRI_DESIRED_1 As Integer = 16
    Public Const ETC_INPUT_TPS_PRI_DESIRED_2 As Integer = 17
    Public Const ETC_INPUT_TPS_SEC_DESIRED_1 As Integer = 18
    Public Const ETC_INPUT_TPS_SEC_DESIRED_2 As Integer = 19
    Public Const ETC_INPUT_CONFIG_3 As Integer = 20

    ''' <summary>
    ''' A separate block starting at 30. It leaves 21 to 29 unused and stays below the command codes
    ''' at 100.
    ''' </summary>
    Public Const ETC_INPUT_VERIFY_CHECKSUM As Integer = 30
    Public Const ETC_INPUT_CLEAR_ERRORS As Integer = 31
    Public Const ETC_INPUT_ERROR_CHECK_ON As Integer = 32
    Public Const ETC_INPUT_ERROR_CHECK_OFF As Integer = 33

    ' IAC States
    Public Const IAC_STATE_DISABLED As Integer = 0
    ''' <summary>
    ''' IAC states run 0 to 10 without gaps, and 0 is the disabled state.
    ''' </summary>
    Public Const IAC_STATE_MANUAL As Integer = 1
    Public Const IAC_STATE_START As Integer = 2
    Public Const IAC_STATE_PARK As Integer = 3
    Public Const IAC_STATE_RPM_CONTROL As Integer = 4
    Public Const IAC_STATE_HOME As Integer = 5
    Public Const IAC_STATE_RPM_IN_RANGE As Integer = 6
    Public Const IAC_STATE_START_DELAY As Integer = 7
    Public Const IAC_STATE_PARK_TO_CONTROL As Integer = 8
    Public Const IAC_STATE_START_TO_CONTROL As Integer = 9
    Public Const IAC_STATE_BUMP As Integer = 10

    ''' <summary>
    ''' Boolean fields start as False, so every option gated by these flags stays off until
    ''' something sets it.
    ''' </summary>
    Public superUserFlag As Boolean             ' User is a super user so all options are available.
    Public experimentalUserFlag As Boolean      ' Users is an experimental user so all options are available.
    Public uavUserFlag As Boolean               ' Users is an UAV user so all options are available.
    Public launchControlEnableFlag As Boolean   ' Disable all items that are for development only.
    Public tractionControlEnableFlag As Boolean ' Enable Traction Control Options
    Public pwmClosedLoopEnableFlag As Boolean   ' Enable PWM Closed Loop
    Public antiLagControlEnableFlag As Boolean  ' Enable Anti Lag Control
    Public etcEnablFlag As Boolean
    Public oilInjectionEnableFlag As Boolean    ' Enable oil injection control 
    Public speedoEnableFlag As Boolean          ' Enable speedometer


    ''' <summary>
    ''' A Byte holding one MONITOR_MODE_ code, 0 to 4. 0 is the PE monitor, which is also what an
    ''' unassigned Byte reads as.
    ''' </summary>
    Public monitorModeFlag As Byte               ' Set software to operate as PE, C, L, U
    Public Const MONITOR_MODE_PE As Integer = 0              ' Set software to operate as PE monitor.
    Public Const MONITOR_MODE_TORTEVIK As Integer = 1         ' Set software to operate as Tortevik monitor.
    Public Const MONITOR_MODE_FENMEDOR As Integer = 2         ' Set software to operate as Fenmedor monitor.
    Public Const MONITOR_MODE_PRIVOTRO As Integer = 3           ' Set software to operate as PRIVOTRO monitor.
    Public Const MONITOR_MODE_TELNOVO_SRF As Integer = 4        ' Set software to operate as TELNOVO monitor.

    ''' <summary>
    ''' Untyped, so these sizes are Objects holding Nothing until assigned. Used in arithmetic
    ''' before then, they behave as 0 rather than raising an error.
    ''' </summary>
    Public SMALL_TABLE_RPM_INDEX_MAX              ' Maximum array size for small tables.
    Public SMALL_TABLE_LOAD_INDEX_MAX             ' Maximum array size for small tables.
    Public RPM_INDEX_MAX              ' Maximum array size for rpm.
    Public LOAD_INDEX_MAX              ' Maximum array size for load. 

    ' Create a byte array.
    Public myArray() As Byte

    ' Characters
    Public myDegChar                   ' Degree sign
    Public myOhmsChar                  ' Ohms sign


    ' Create an arrayStruct array.
    Public arrayData As arrayDataType

    Public realTimeData As RealTimeDataType     ' Real time data.

    Public realTimeLambda As realTimeLambdaType
    Public engineData As engineDataType

    ' Constants for max RPM.
    Public maxRpmArray() As UInt16               ' value for the maximum RPM (Express).

    ' Constants for number of tach pulses.
    Public numberOfTachPulsesArray() As String

    Public loadControlArray() As String



    ' Daughter board IDs
    Public daughterBoardID As Byte               ' Daughter board ID.
    ''' <summary>
    ''' Each ID is the number in its name: SP_002 is 2 and IG_003 is 3. No board is named for 8 to
    ''' 11.
    ''' </summary>
    Public Const DAUGHTER_BOARD_ID_SP_000 As Byte = 0              ' Daughter board is stock pn 0102-1003
    Public Const DAUGHTER_BOARD_ID_IG_001 As Byte = 1              ' Daughter board is ignition only pn 0102-1012
    Public Const DAUGHTER_BOARD_ID_SP_002 As Byte = 2              ' Daughter board is stock pn 0102-1031
    Public Const DAUGHTER_BOARD_ID_IG_003 As Byte = 3              ' Daughter board is ignition only pn 0102-1032
    Public Const DAUGHTER_BOARD_ID_SP_004 As Byte = 4              ' Daughter board is stock pn 0102-1050
    Public Const DAUGHTER_BOARD_ID_SP_005 As Byte = 5              ' Daughter board is stock pn 0102-1060
    Public Const DAUGHTER_BOARD_ID_SP_006 As Byte = 6              ' Daughter board is stock pn 0102-1077
    Public Const DAUGHTER_BOARD_ID_SP_007 As Byte = 7              ' Daughter board is stock pn 0102-1123
    Public Const DAUGHTER_BOARD_ID_SP_012 As Byte = 12              ' Daughter board is stock pn 0102-1034
    Public Const DAUGHTER_BOARD_ID_SP_013 As Byte = 13              ' Daughter board is stock pn 0102-1138
    Public Const DAUGHTER_BOARD_ID_SP_014 As Byte = 14              ' Daughter board is stock pn 0102-1091
    Public Const DAUGHTER_BOARD_ID_SP_015 As Byte = 15              ' Daughter board is stock pn 0102-1173
    Public Const DAUGHTER_BOARD_ID_SP_016 As Byte = 16              ' Daughter board is stock pn 0102-1176

    Public ignitionOnlyFlag As Boolean

    ''' <summary>
    ''' A Byte index, so it can reach at most element 255 of myFeatures.
    ''' </summary>
    Public myFeaturesIndex As Byte              ' Index for myFeatures.
    Public myFeatures() As featureStruct             ' Structure for myFeatures (RPM and Load).
    ''' <summary>
    ''' The same numbers as frmOffline's buttons (MAX 0, smart coils 1, SP 2, coil-only 3), the
    ''' order every Select Case on myFeaturesIndex uses. 0 is the default and the fallback.
    ''' </summary>
    Public Const MY_FEATURES_INDEX_MAX As Byte = 0              ' Maximum value of myFeatures.
    Public Const MY_FEATURES_INDEX_SP As Byte = 2              ' Index of myFeatures for SP.
    Public Const MY_FEATURES_INDEX_SP_COIL_ONLY As Byte = 3              ' Index of myFeatures for Coil Only SP
    Public Const MY_FEATURES_INDEX_SMART_COILS As Byte = 1              ' Index of myFeatures for Smart Coil.
    Public Const MY_FEATURES_INDEX_LAST As Byte = 3              ' Index of last myFeature (this one must be defined here, for looping counters).


    ' Constants for Priming Fuel Type
    Public Const PRIMING_FUEL_TYPE_FIRST_RPM As Byte = 0              ' Constant for Fuel first rpm type.
    Public Const PRIMING_FUEL_TYPE_POWER_ON As Byte = 1              ' Constant for fuel at power on.

    ' Constants for Missing Tooth Sensitivity Types.
    Public missingToothSensitivityArray() As String      ' Names for Missing Tooth Sensitivity.
    Public Const MISSING_TOOTH_SENSITIVITY_HIGH As Byte = 0              ' Constant for Missing Tooth Sensitivity High.
    Public Const MISSING_TOOTH_SENSITIVITY_NORMAL As Byte = 1              ' Constant for Missing Tooth Sensitivity Normal.
    Public Const MISSING_TOOTH_SENSITIVITY_LOW_1 As Byte = 2              ' Constant for Missing Tooth Sensitivity Low 1.
    Public Const MISSING_TOOTH_SENSITIVITY_LOW_2 As Byte = 3              ' Constant for Missing Tooth Sensitivity Low 2.

    Public tpsSensorArray() As String               ' TPS sensor array.

    ' Define temperature sensor types.
    Public tempSensorChannelArray()
    Public tempSensorArray() As String
    ''' <summary>
    ''' Sensor type codes run 0 to 10 without gaps. 0 means no sensor and 1 is the user type, so the
    ''' named makes start at 2.
    ''' </summary>
    Public Const TEMP_SENSOR_TYPE_NONE As Integer = 0
    Public Const TEMP_SENSOR_TYPE_USER As Integer = 1
    Public Const TEMP_SENSOR_TYPE_GM_1 As Integer = 2
    Public Const TEMP_SENSOR_TYPE_GM_2 As Integer = 3
    Public Const TEMP_SENSOR_TYPE_GM_3 As Integer = 4
    Public Const TEMP_SENSOR_TYPE_HONDA_1 As Integer = 5
    Public Const TEMP_SENSOR_TYPE_HONDA_2 As Integer = 6
    Public Const TEMP_SENSOR_TYPE_YAMAHA_1 As Integer = 7
    Public Const TEMP_SENSOR_TYPE_YAMAHA_2 As Integer = 8
    Public Const TEMP_SENSOR_TYPE_KAWASAKI_1 As Integer = 9
    Public Const TEMP_SENSOR_TYPE_KAWASAKI_2 As Integer = 10

    ' Constants for temperature sensor channels
    Public Const TEMP_SENSOR_CHANNEL_NONE As Integer = 0
    ''' <summary>
    ''' NONE is 0, DEFAULT is 1, and user channel n is n + 1, so user 5 is 6 and user 8 is 9.
    ''' </summary>
    Public Const TEMP_SENSOR_CHANNEL_DEFAULT As Integer = 1
    Public Const TEMP_SENSOR_CHANNEL_USER_1 As Integer = 2
    Public Const TEMP_SENSOR_CHANNEL_USER_2 As Integer = 3
    Public Const TEMP_SENSOR_CHANNEL_USER_3 As Integer = 4
    Public Const TEMP_SENSOR_CHANNEL_USER_4 As Integer = 5
    Public Const TEMP_SENSOR_CHANNEL_USER_5 As Integer = 6
    Public Const TEMP_SENSOR_CHANNEL_USER_6 As Integer = 7
    Public Const TEMP_SENSOR_CHANNEL_USER_7 As Integer = 8
    Public Const TEMP_SENSOR_CHANNEL_USER_8 As Integer = 9

    Public triggerSensorTypeArray() As String       ' Array for which trigger sensors can be used.
    Public syncSensorTypeArray() As String          ' Array for which sync sensor can be used.

    Public uavFuelResetArray() As String            ' Array for UAV fuel reset types.
    Public uavTempArray() As String                 ' Array for UAV fan temperature types.

    Public Const SYNC_SENSOR_NOT_USED As Integer = 0             ' Value for the sync sensor NOT USED.
    ''' <summary>
    ''' Sync codes run 0 to 4. 0 means the sync sensor is not used, so a zero value never selects a
    ''' sensor type.
    ''' </summary>
    Public Const SYNC_SENSOR_TWO_WIRE As Integer = 1             ' Value for the sync sensor 2 wire.
    Public Const SYNC_SENSOR_HALL As Integer = 2             ' Value for the sync sensor HALL.
    Public Const SYNC_SENSOR_OPPOSITE As Integer = 3             ' Value for the sync sensor OPPOSITE.
    Public Const SYNC_SENSOR_PULSE_2_SYNC As Integer = 4             ' Value for the sync sensor PULSE 2 SYNC.

    ''' <summary>
    ''' For the same sensor kind, the trigger and sync codes differ by one. Two-wire is 0 here but 1
    ''' as a sync sensor, because the sync list keeps 0 for NOT_USED. A trigger code passed where a
    ''' sync code is expected selects the wrong sensor.
    ''' </summary>
    Public Const TRIGGER_SENSOR_TWO_WIRE As Integer = 0             ' Value for the trigger sensor 2 wire.
    Public Const TRIGGER_SENSOR_HALL As Integer = 1             ' Value for the trigger sensor HALL.

    ' Thermistor calibration indexes.
    Public thermistorCalIndex As Byte
    ''' <summary>
    ''' The first four thermistor calibration indexes; thermistorCalIndex is a Byte holding one of
    ''' them. The analog cut channels for the same four sensors are these values plus 9.
    ''' </summary>
    Public Const AIR_TEMP_SENSOR_ARRAY_NUMBER As Integer = 0       ' Index of the thermistorCalIndex for the air temp sensor.
    Public Const WATER_TEMP_SENSOR_ARRAY_NUMBER As Integer = 1       ' Index of the thermistorCalIndex for the water temp sensor.
    Public Const USER_1_TEMP_SENSOR_ARRAY_NUMBER As Integer = 2       ' Index of the thermistorCalIndex for the user 1 temp sensor.
    Public Const USER_2_TEMP_SENSOR_ARRAY_NUMBER As Integer = 3       ' Index of the thermistorCalIndex for the user 2 temp sensor.


    ' Constants for Cylinder Type
    Public numberOfCylindersArray() As UInt16            ' Index of number of cylinders.

    ' Pulse to Sync on channel
    Public pulse2SyncChannelArray() As String
    ''' <summary>
    ''' Code 0 selects the MAP sensor, not an off setting. This list has no value for no channel,
    ''' and analog n is n.
    ''' </summary>
    Public Const PULSE_2_SYNC_CHANNEL_MAP As Integer = 0      ' Pulse to Sync on channel is the map sensor.
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_1 As Integer = 1      ' Pulse to Sync on channel is analog 1.
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_2 As Integer = 2      ' Pulse to Sync on channel is analog 2.
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_3 As Integer = 3      ' Pulse to Sync on channel is analog 3.
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_4 As Integer = 4      ' Pulse to Sync on channel is analog 4.
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_5 As Integer = 5      ' Pulse to Sync on channel is analog 5.
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_6 As Integer = 6      ' Pulse to Sync on channel is analog 6.
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_7 As Integer = 7      ' Pulse to Sync on channel is analog 7.


    ' Crank Wheel Type
    Public Const CRANK_WHEEL_TYPE_2_0 As Byte = 0              ' Crank trigger wheel is 2 tooth without tooth missing. 0102-1003
    ''' <summary>
    ''' Wheel codes are positions in triggerWheelTypeArray, in the order declared here; the ECU
    ''' gets the code as one byte of the setup block.
    ''' </summary>
    Public Const CRANK_WHEEL_TYPE_3_0 As Byte = 1              ' Crank trigger wheel is 3 tooth without tooth missing. 
    Public Const CRANK_WHEEL_TYPE_4_0 As Byte = 2              ' Crank trigger wheel is 4 tooth without tooth missing.
    Public Const CRANK_WHEEL_TYPE_8_0 As Byte = 3              ' Crank trigger wheel is 8 tooth without tooth missing.
    Public Const CRANK_WHEEL_TYPE_12_0 As Byte = 4              ' Crank trigger wheel is 12 tooth without tooth missing.
    Public Const CRANK_WHEEL_TYPE_12_1 As Byte = 5              ' Crank trigger wheel is 12 tooth with tooth missing.
    Public Const CRANK_WHEEL_TYPE_18_PLUS_1 As Byte = 6              ' Crank trigger wheel is 18 tooth with tooth missing.
    Public Const CRANK_WHEEL_TYPE_24_0 As Byte = 7              ' Crank trigger wheel is 24 tooth without tooth missing.
    Public Const CRANK_WHEEL_TYPE_24_1 As Byte = 8              ' Crank trigger wheel is 24 tooth with tooth missing.  
    Public Const CRANK_WHEEL_TYPE_24_2 As Byte = 9              ' Crank trigger wheel is 24 tooth with tooth missing.  
    Public Const CRANK_WHEEL_TYPE_24_PLUS_1 As Byte = 10              ' Crank trigger wheel is 24 tooth with tooth missing.  
    Public Const CRANK_WHEEL_TYPE_30_2 As Byte = 11              ' Crank trigger wheel is 30 tooth with tooth missing.  
    Public Const CRANK_WHEEL_TYPE_32_2 As Byte = 12              ' Crank trigger wheel is 32 tooth with tooth missing.  
    Public Const CRANK_WHEEL_TYPE_36_2 As Byte = 13              ' Crank trigger wheel is 36 tooth with tooth missing.
    Public Const CRANK_WHEEL_TYPE_60_0 As Byte = 14              ' Crank trigger wheel is 60 tooth without tooth missing.
    Public Const CRANK_WHEEL_TYPE_60_2 As Byte = 15              ' Crank trigger wheel is 60 tooth with tooth missing.
    Public Const CRANK_WHEEL_TYPE_MERC As Byte = 16              ' Crank trigger wheel is for 88.5 Merc. 
    Public Const CRANK_WHEEL_TYPE_SUBARU As Byte = 17              ' Crank trigger wheel is for subaru.
    Public Const CRANK_WHEEL_TYPE_36_1 As Byte = 18              ' Crank trigger wheel is 36 tooth with tooth missing.
    Public Const CRANK_WHEEL_TYPE_9_0 As Byte = 19              ' Crank trigger wheel is 9 tooth without tooth missing.
    Public Const CRANK_WHEEL_TYPE_6_PLUS_1 As Byte = 20              ' Crank trigger wheel is 6 + 1 tooth.
    Public Const CRANK_WHEEL_TYPE_4_0_A As Byte = 21              ' Crank trigger wheel is 4 tooth without tooth missing.
    Public Const CRANK_WHEEL_TYPE_1_0 As Byte = 22              ' Crank trigger wheel is 1 tooth without tooth missing.
    Public Const CRANK_WHEEL_TYPE_24_X As Byte = 23              ' Crank trigger wheel is 24 tooth with many tooth missing.
    Public Const CRANK_WHEEL_TYPE_V10 As Byte = 24              ' Crank trigger wheel is 20 tooth with tooth missing and phase encoder like ducatti.
    Public Const CRANK_WHEEL_TYPE_24_2_2 As Byte = 25              ' Crank trigger wheel is 24 tooth with tooth missing.  
    Public Const CRANK_WHEEL_TYPE_12_3 As Byte = 26              ' Crank trigger wheel is 12 tooth with tooth missing.
    Public Const CRANK_WHEEL_TYPE_15_2 As Byte = 27              ' Crank trigger wheel is 15 tooth with tooth missing.
    Public Const CRANK_WHEEL_TYPE_24_2_KTM As Byte = 28          ' Crank trigger wheel is 24 tooth with tooth missing.

    Public triggerWheelTypeArray() As String         ' Array of crank trigger wheel types.

    ' Cam Wheel type.
    Public Const CAM_WHEEL_TYPE_1 As Byte = 0              ' Cam trigger is 1 tooth.
    Public Const CAM_WHEEL_TYPE_HONDA_Y As Byte = 1      ' Cam trigger is honda 4 cylinder.
    Public Const CAM_WHEEL_TYPE_SUBARU As Byte = 2      ' Cam trigger is subaru.
    Public Const CAM_WHEEL_TYPE_ECOTEC As Byte = 3      ' Cam trigger is ecotec.
    Public Const CAM_WHEEL_TYPE_MAZDA_Y_A As Byte = 4      ' Cam trigger is Mazda Y.
    Public Const CAM_WHEEL_TYPE_MAZDA_Y_B As Byte = 5      ' Cam trigger is Mazda Y.
    Public Const CAM_WHEEL_TYPE_COYOTE As Byte = 6      ' Cam trigger is Ford 5.0. 
    Public Const CAM_WHEEL_TYPE_LS3 As Byte = 7      ' Cam trigger is GM LS3. 

    ' Sync Pulses index
    Public syncPulsesArray() As String

    ' Constants for Fuel Injection System Types.
    Public Const FUEL_SYSTEM_TYPE_NONE As Byte = 0              ' Constant for fuel system type none
    Public Const FUEL_SYSTEM_TYPE_SEQUENTIAL As Byte = 2              ' Constant for fuel system type sequential
    Public Const FUEL_SYSTEM_TYPE_THROTTLE_BODY_DP As Byte = 5              ' Constant for fuel system type throttle body
    Public injectionTypeArray() As String

    Public openTimeRangeArray() As String

    ' Constants for Ignition System Types
    Public Const IGNITION_SYSTEM_TYPE_NONE As Byte = 0              ' Constant for ignition not used

    Public ignitionTypeArray() As String

    ' Constants for Distance Types.
    Public Const DISTANCE_TYPE_IN As Integer = 0             ' Display distance in inches.
    Public Const DISTANCE_TYPE_CM As Integer = 1             ' Display distance in cm.

    Public systemDistanceTypeArray() As String

    ' Constants for Temperature Types.
    Public Const TEMPERATURE_TYPE_F As Integer = 0             ' Display temperature in fahrenheit.
    ''' <summary>
    ''' Each unit pair uses only 0 and 1, so a stored Byte such as dataAcquisitionTemperatureType
    ''' outside that range matches neither unit.
    ''' </summary>
    Public Const TEMPERATURE_TYPE_C As Integer = 1             ' Display temperature in celsius.
    Public systemTemperatureTypeArray() As String

    ' Constants for Pressure Types.
    Public Const PRESSURE_TYPE_PSI As Integer = 0             ' Display pressure in psi.
    Public Const PRESSURE_TYPE_KPA As Integer = 1             ' Display pressure in kpa.
    Public systemPressureTypeArray() As String

    ' Constants for lambda Types.
    Public lambdaDisplayTypeArray() As String        ' Display units for all forms.
    ''' <summary>
    ''' Only 0 and 1 are defined. A dataAcquisitionLambdaDisplayType holding any other value matches
    ''' neither.
    ''' </summary>
    Public Const DISPLAY_LAMBDA As Integer = 0             ' Display AFR as lambda.
    Public Const DISPLAY_AFR As Integer = 1             ' Display AFR.

    ' Digital input types.
    ''' <summary>
    ''' Codes 0 to 14 are positions in digitalInputTypeArray. The fixed-function codes, which
    ''' frmDigitalInput shows only above 200, are DIGITAL_INPUT_TYPE_SPEED further down, not usable,
    ''' starter and clutch.
    ''' </summary>
    Public Const DIGITAL_INPUT_TYPE_CUT_FUEL As Byte = 1              ' Digital input type is Cut Fuel
    Public Const DIGITAL_INPUT_TYPE_CUT_IGNITION As Byte = 2              ' Digital input type is Cut Ignition
    Public Const DIGITAL_INPUT_TYPE_CUT_ENGINE As Byte = 3              ' Digital input type is cutting engine.
    Public Const DIGITAL_INPUT_TYPE_SECONDARY_REV_LIMIT_ENABLE As Byte = 4              ' Enable secondary rev limit input.
    Public Const DIGITAL_INPUT_TYPE_IDLE_BUMP As Byte = 5              ' Enable IAC Bump control.
    Public Const DIGITAL_INPUT_TYPE_SECONDARY_ARRAY As Byte = 6              ' Digital input to select secondary maps.
    Public Const DIGITAL_INPUT_TYPE_DISABLE_LAMBDA As Byte = 7              ' Digital input to disable lambda control.
    Public Const DIGITAL_INPUT_TYPE_SHIFT_CUT As Byte = 8              ' Digital input for shift cut.
    Public Const DIGITAL_INPUT_TYPE_TRACTION_CONTROL As Byte = 9              ' Digital input for traction control.
    Public Const DIGITAL_INPUT_TYPE_FIXED_ADVANCE As Byte = 10              ' Digital input for fixed ignition advance (generates 10 degree advance).
    Public Const DIGITAL_INPUT_TYPE_CLOSE_IAC As Byte = 11              ' Digital input for IAC position closed.
    Public Const DIGITAL_INPUT_TYPE_CUT_FUEL_PUMP As Byte = 12              ' Digital input for cut fuel pump.
    Public Const DIGITAL_INPUT_TYPE_CUT_FUEL_AND_IGNITION_AND_FUEL_PUMP As Byte = 13              ' Digital input for cut fuel and ignition and fuel pump.
    Public Const DIGITAL_INPUT_TYPE_FREQUENCY As Byte = 14              ' Digital input for frequency.

    Public digitalInputTypeArray() As String
    Public digitalInputTypeArray_IGN() As String

    ' Constants for filter input types.
    Public filterTypeArray() As String               ' Filter types used for filters on input channels.

    Public analogInputTypeArray() As String          ' Analog input types.

    Public chargeMethodTypeArray() As String         ' Charge method types.

    ' Constants for lambda sensor types.
    Public lambdaSensorTypeArray() As String         ' Lambda sensor types.
    Public lambdaSensorChannelArray() As String

    ' Constants for frequency output channels.
    Public pwmFrequencyArray() As Single
    Public baroChannelArray() As String
    ''' <summary>
    ''' After NONE and MAP, analog n is n + 1 (analog 8 is 9) and digital n is n + 9 (digital 7 is
    ''' 16). These numbers differ from the lambda, pulse-to-sync and analog cut lists, where analog
    ''' n is n.
    ''' </summary>
    Public Const BAROMETER_CHANNEL_NONE As Integer = 0
    Public Const BAROMETER_CHANNEL_MAP As Integer = 1
    Public Const BAROMETER_CHANNEL_ANALOG_1 As Integer = 2
    Public Const BAROMETER_CHANNEL_ANALOG_2 As Integer = 3
    Public Const BAROMETER_CHANNEL_ANALOG_3 As Integer = 4
    Public Const BAROMETER_CHANNEL_ANALOG_4 As Integer = 5
    Public Const BAROMETER_CHANNEL_ANALOG_5 As Integer = 6
    Public Const BAROMETER_CHANNEL_ANALOG_6 As Integer = 7
    Public Const BAROMETER_CHANNEL_ANALOG_7 As Integer = 8
    Public Const BAROMETER_CHANNEL_ANALOG_8 As Integer = 9
    Public Const BAROMETER_CHANNEL_DIGITAL_1 As Integer = 10
    Public Const BAROMETER_CHANNEL_DIGITAL_2 As Integer = 11
    Public Const BAROMETER_CHANNEL_DIGITAL_3 As Integer = 12
    Public Const BAROMETER_CHANNEL_DIGITAL_4 As Integer = 13
    Public Const BAROMETER_CHANNEL_DIGITAL_5 As Integer = 14
    Public Const BAROMETER_CHANNEL_DIGITAL_6 As Integer = 15
    Public Const BAROMETER_CHANNEL_DIGITAL_7 As Integer = 16

    ' Constants for lambda from data channels.
    Public Const LAMBDA_CHANNEL_NONE As Integer = 0
    ''' <summary>
    ''' Here analog n is n, and the list ends at analog 7. The same input is one higher as a
    ''' barometer channel, so analog 3 is 3 here but 4 there.
    ''' </summary>
    Public Const LAMBDA_CHANNEL_ANALOG_1 As Integer = 1
    Public Const LAMBDA_CHANNEL_ANALOG_2 As Integer = 2
    Public Const LAMBDA_CHANNEL_ANALOG_3 As Integer = 3
    Public Const LAMBDA_CHANNEL_ANALOG_4 As Integer = 4
    Public Const LAMBDA_CHANNEL_ANALOG_5 As Integer = 5
    Public Const LAMBDA_CHANNEL_ANALOG_6 As Integer = 6
    Public Const LAMBDA_CHANNEL_ANALOG_7 As Integer = 7
    ''' <summary>
    ''' Each unit string starts with a space so it can follow a number directly: "12.5" &amp;
    ''' UNIT_TIME_MSEC gives "12.5 ms".
    ''' </summary>
    Public Const UNIT_TIME_SEC As String = " s"
    Public Const UNIT_TIME_MSEC As String = " ms"
    Public Const UNIT_PECENT As String = " %"
    Public Const UNIT_PERCENT_PER_TIME As String = " %/s"


    ' Constants for MAP Sensor Types.
    Public mapSensorArray() As String        ' Pressure sensor array.
    Public baroSensorArray() As String       ' Barrometric pressure sensor array.

    Public Const MAP_SENSOR_TYPE_FREQ_5 As Byte = 12              ' Constant for MAP sensor faster version of type 3.
    Public Const MAP_SENSOR_TYPE_FREQ_6 As Byte = 13              ' Constant for MAP sensor faster version of type 4.
    Public Const MAP_SENSOR_TYPE_FREQ_7 As Byte = 14              ' Constant for MAP sensor faster version of type 5.

    Public mafSensorTypeArray() As String
    Public Const MAF_SENSOR_TYPE_USER_DEFINED As Byte = 0              ' Constant for MAF sensor type for user defined.
    Public Const MAF_SENSOR_TYPE_MUSTANG As Byte = 1              ' Constant for MAF sensor type for Mustang.
    Public Const MAF_SENSOR_TYPE_ECOTEC As Byte = 2              ' Constant for MAF sensor type for GM ecotec 5 wire.

    ' MAF channel
    Public mafSensorChannelArray() As String
    ''' <summary>
    ''' Positions in mafSensorChannelArray: NONE 0, analog n is n, and digital (frequency) n is n + 7,
    ''' so every code from MAF_CHANNEL_DIGITAL_1 up is a frequency input.
    ''' </summary>
    Public Const MAF_CHANNEL_NONE As Byte = 0
    Public Const MAF_CHANNEL_ANALOG_1 As Byte = 1              ' Constant for the MAF on Analog 1 channel.
    Public Const MAF_CHANNEL_ANALOG_2 As Byte = 2              ' Constant for the MAF on Analog 2 channel.
    Public Const MAF_CHANNEL_ANALOG_3 As Byte = 3              ' Constant for the MAF on Analog 3 channel.
    Public Const MAF_CHANNEL_ANALOG_4 As Byte = 4              ' Constant for the MAF on Analog 4 channel.
    Public Const MAF_CHANNEL_ANALOG_5 As Byte = 5              ' Constant for the MAF on Analog 5 channel.
    Public Const MAF_CHANNEL_ANALOG_6 As Byte = 6              ' Constant for the MAF on Analog 6 channel.
    Public Const MAF_CHANNEL_ANALOG_7 As Byte = 7              ' Constant for the MAF on Analog 7 channel.
    Public Const MAF_CHANNEL_DIGITAL_1 As Byte = 8              ' Constant for the MAF on frequency 1 channel.
    Public Const MAF_CHANNEL_DIGITAL_2 As Byte = 9              ' Constant for the MAF on frequency 2 channel.
    Public Const MAF_CHANNEL_DIGITAL_3 As Byte = 10              ' Constant for the MAF on frequency 3 channel.
    Public Const MAF_CHANNEL_DIGITAL_4 As Byte = 11              ' Constant for the MAF on frequency 4 channel.
    Public Const MAF_CHANNEL_DIGITAL_5 As Byte = 12              ' Constant for the MAF on frequency 5 channel.
    Public Const MAF_CHANNEL_DIGITAL_6 As Byte = 13              ' Constant for the MAF on frequency 6 channel.
    Public Const MAF_CHANNEL_DIGITAL_7 As Byte = 14              ' Constant for the MAF on frequency 7 channel.

    ' Constants for the analog channel ranges.
    Public Const ANALOG_CHANNEL_RANGE_4 As Integer = 0           ' Constant for the analog channel range -4 to 4 volts.
    ''' <summary>
    ''' Each step doubles the span. Code n covers plus and minus 4 × 2^n, so code 5 is 128 and code
    ''' 10 is 4096.
    ''' </summary>
    Public Const ANALOG_CHANNEL_RANGE_8 As Integer = 1           ' Constant for the analog channel range -8 to 8 volts.
    Public Const ANALOG_CHANNEL_RANGE_16 As Integer = 2           ' Constant for the analog channel range -16 to 16 volts.
    Public Const ANALOG_CHANNEL_RANGE_32 As Integer = 3           ' Constant for the analog channel range -32 to 32 volts.
    Public Const ANALOG_CHANNEL_RANGE_64 As Integer = 4           ' Constant for the analog channel range -64 to 64 volts.
    Public Const ANALOG_CHANNEL_RANGE_128 As Integer = 5           ' Constant for the analog channel range -128 to 1238 volts.
    Public Const ANALOG_CHANNEL_RANGE_256 As Integer = 6           ' Constant for the analog channel range -256 to 256 volts.
    Public Const ANALOG_CHANNEL_RANGE_512 As Integer = 7           ' Constant for the analog channel range -512 to 512 volts.
    Public Const ANALOG_CHANNEL_RANGE_1024 As Integer = 8           ' Constant for the analog channel range -1024 to 1024 volts.
    Public Const ANALOG_CHANNEL_RANGE_2048 As Integer = 9           ' Constant for the analog channel range -2048 to 2048 volts.
    Public Const ANALOG_CHANNEL_RANGE_4096 As Integer = 10          ' Constant for the analog channel range -4096 to 4096 volts.
    ''' <summary>
    ''' The _PM codes repeat the first eleven ranges with 11 added: ANALOG_CHANNEL_RANGE_64 is 4 and
    ''' ANALOG_CHANNEL_RANGE_64_PM is 15. 21 is the highest code.
    ''' </summary>
    Public Const ANALOG_CHANNEL_RANGE_4_PM As Integer = 11          ' Constant for the analog channel range -4 to 4 volts.
    Public Const ANALOG_CHANNEL_RANGE_8_PM As Integer = 12          ' Constant for the analog channel range -8 to 8 volts.
    Public Const ANALOG_CHANNEL_RANGE_16_PM As Integer = 13          ' Constant for the analog channel range -16 to 16 volts.
    Public Const ANALOG_CHANNEL_RANGE_32_PM As Integer = 14          ' Constant for the analog channel range -32 to 32 volts.
    Public Const ANALOG_CHANNEL_RANGE_64_PM As Integer = 15          ' Constant for the analog channel range -64 to 64 volts.
    Public Const ANALOG_CHANNEL_RANGE_128_PM As Integer = 16          ' Constant for the analog channel range -128 to 1238 volts.
    Public Const ANALOG_CHANNEL_RANGE_256_PM As Integer = 17          ' Constant for the analog channel range -256 to 256 volts.
    Public Const ANALOG_CHANNEL_RANGE_512_PM As Integer = 18          ' Constant for the analog channel range -512 to 512 volts.
    Public Const ANALOG_CHANNEL_RANGE_1024_PM As Integer = 19          ' Constant for the analog channel range -1024 to 1024 volts.
    Public Const ANALOG_CHANNEL_RANGE_2048_PM As Integer = 20          ' Constant for the analog channel range -2048 to 2048 volts.
    Public Const ANALOG_CHANNEL_RANGE_4096_PM As Integer = 21          ' Constant for the analog channel range -4096 to 4096 volts.
    Public analogChannelRangeArray() As String            ' Array for the type of analog channel range.

    Public triggerFilterTypeArray() As String        ' Flat filter types.

    ' Engine types.
    Public Const ENGINE_TYPE_EVEN As Integer = 0      ' Even fire engine.
    ''' <summary>
    ''' Engine type codes run 0 to 2, and 0 is even fire.
    ''' </summary>
    Public Const ENGINE_TYPE_ODD As Integer = 1      ' Odd fire in either a 4 cycle or 2 cycle engine.
    Public Const ENGINE_TYPE_TWO_STROKE As Integer = 2      ' 2 stroke engine.
    Public engineTypeArray() As String      ' Engine types.

    ' Analog and frequency cut types.
    Public Const ANALOG_CUT_TYPE_OFF As Integer = 0      ' Analog cut type is off.
    ''' <summary>
    ''' Cut types build up from single cuts to combined ones: 3 is fuel and ignition together, and 5
    ''' adds the fuel pump to that.
    ''' </summary>
    Public Const ANALOG_CUT_TYPE_FUEL As Integer = 1      ' Analog cut type is fuel.
    Public Const ANALOG_CUT_TYPE_IGNITION As Integer = 2      ' Analog cut type is ignition.
    Public Const ANALOG_CUT_TYPE_FUEL_AND_IGNITION As Integer = 3      ' Analog cut type is fuel and ignition.
    Public Const ANALOG_CUT_TYPE_FUEL_PUMP As Integer = 4      ' Analog cut type is fuel pump.
    Public Const ANALOG_CUT_TYPE_FUEL_AND_IGNITION_AND_FUEL_PUMP As Integer = 5      ' Analog cut type is fuel and ignition and fuel pump.
    Public analogCutTypeArray() As String

    ' Analog and frequency cut channel
    Public Const ANALOG_CUT_CHANNEL_NONE As Integer = 0      ' Analog cut channel is none.
    ''' <summary>
    ''' Analog inputs 1 to 8 keep their own numbers here, and 0 means no cut channel.
    ''' </summary>
    Public Const ANALOG_CUT_CHANNEL_ANALOG_1 As Integer = 1      ' Analog cut channel is analog 1.
    Public Const ANALOG_CUT_CHANNEL_ANALOG_2 As Integer = 2      ' Analog cut channel is analog 2.
    Public Const ANALOG_CUT_CHANNEL_ANALOG_3 As Integer = 3      ' Analog cut channel is analog 3.
    Public Const ANALOG_CUT_CHANNEL_ANALOG_4 As Integer = 4      ' Analog cut channel is analog 4.
    Public Const ANALOG_CUT_CHANNEL_ANALOG_5 As Integer = 5      ' Analog cut channel is analog 5.
    Public Const ANALOG_CUT_CHANNEL_ANALOG_6 As Integer = 6      ' Analog cut channel is analog 6.
    Public Const ANALOG_CUT_CHANNEL_ANALOG_7 As Integer = 7      ' Analog cut channel is analog 7.
    Public Const ANALOG_CUT_CHANNEL_ANALOG_8 As Integer = 8      ' Analog cut channel is analog 8.
    ''' <summary>
    ''' The four temperature channels take 9 to 12, in the same order as the thermistor indexes
    ''' (air, water, user 1, user 2), each 9 higher. User 2 is index 3 there and channel 12 here.
    ''' </summary>
    Public Const ANALOG_CUT_CHANNEL_AIR_TEMP As Integer = 9      ' Analog cut channel is using air temperature.
    Public Const ANALOG_CUT_CHANNEL_WATER_TEMP As Integer = 10      ' Analog cut channel is using water temperature.
    Public Const ANALOG_CUT_CHANNEL_USER_1_TEMP As Integer = 11
    Public Const ANALOG_CUT_CHANNEL_USER_2_TEMP As Integer = 12
    ''' <summary>
    ''' Frequency channel n is n + 12, so frequency 4 is 16, the highest cut channel.
    ''' </summary>
    Public Const ANALOG_CUT_CHANNEL_FREQ_1 As Integer = 13      ' Analog cut channel is frequency 1
    Public Const ANALOG_CUT_CHANNEL_FREQ_2 As Integer = 14      ' Analog cut channel is frequency 2
    Public Const ANALOG_CUT_CHANNEL_FREQ_3 As Integer = 15      ' Analog cut channel is frequency 3
    Public Const ANALOG_CUT_CHANNEL_FREQ_4 As Integer = 16      ' Analog cut channel is frequency 4
    Public analogCutChannelArray() As String

    ' Digital output types.
    Public digitalOutputTypeArray() As String            ' Digital output types.
    Public Const DIGITAL_OUTPUT_TYPE_AIR As Byte = 1              ' Digital output following the set AIR temperature.
    Public Const DIGITAL_OUTPUT_TYPE_WATER As Byte = 2              ' Digital output following the set WATER temperature.
    Public Const DIGITAL_OUTPUT_TYPE_RPM As Byte = 3              ' Digital output following the set rpm value.
    Public Const DIGITAL_OUTPUT_TYPE_MAP As Byte = 4              ' Digital output following the set MAP value.
    Public Const DIGITAL_OUTPUT_TYPE_TPS As Byte = 5              ' Digital output following the set TPS value.
    Public Const DIGITAL_OUTPUT_TYPE_FUEL_PUMP As Byte = 6              ' Digital output for fuel pump.
    Public Const DIGITAL_OUTPUT_TYPE_TACH As Byte = 7              ' Digital output for tach output.
    Public Const DIGITAL_OUTPUT_TYPE_INFO_LIGHT As Byte = 8              ' Digital output is info light.
    Public Const DIGITAL_OUTPUT_TYPE_ANALOG_1 As Byte = 9              ' Digital output using analog 1.
    Public Const DIGITAL_OUTPUT_TYPE_ANALOG_2 As Byte = 10              ' Digital output using analog 2.
    Public Const DIGITAL_OUTPUT_TYPE_ANALOG_3 As Byte = 11              ' Digital output using analog 3.
    Public Const DIGITAL_OUTPUT_TYPE_ANALOG_4 As Byte = 12              ' Digital output using analog 4.
    Public Const DIGITAL_OUTPUT_TYPE_ANALOG_5 As Byte = 13              ' Digital output using analog 5.
    Public Const DIGITAL_OUTPUT_TYPE_ANALOG_6 As Byte = 14              ' Digital output using analog 6.
    Public Const DIGITAL_OUTPUT_TYPE_ANALOG_7 As Byte = 15              ' Digital output using analog 7.
    Public Const DIGITAL_OUTPUT_TYPE_ANALOG_8 As Byte = 16              ' Digital output using analog 8.
    Public Const DIGITAL_OUTPUT_TYPE_USER_TEMP_1 As Byte = 17
    Public Const DIGITAL_OUTPUT_TYPE_USER_TEMP_2 As Byte = 18
    Public Const DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_1 As Byte = 19              ' Digital output using digital input 1.
    Public Const DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_2 As Byte = 20              ' Digital output using digital input 2
    Public Const DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_3 As Byte = 21              ' Digital output using digital input 3
    Public Const DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_4 As Byte = 22              ' Digital output using digital input 4.
    Public Const DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_5 As Byte = 23              ' Digital output using digital input 5.
    Public Const DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_6 As Byte = 24              ' Digital output using digital input 6.
    Public Const DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_7 As Byte = 25              ' Digital output using digital input 7.
    Public Const DIGITAL_OUTPUT_TYPE_ALWAYS_ON As Byte = 26              ' Digital output is always on.
    Public Const DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE As Byte = 27              ' Digital output is Battery voltage.
    Public Const DIGITAL_OUTPUT_TYPE_FREQUENCY_1 As Byte = 28
    Public Const DIGITAL_OUTPUT_TYPE_FREQUENCY_2 As Byte = 29
    Public Const DIGITAL_OUTPUT_TYPE_FREQUENCY_3 As Byte = 30
    Public Const DIGITAL_OUTPUT_TYPE_FREQUENCY_4 As Byte = 31
    Public Const DIGITAL_OUTPUT_TYPE_COOLANT_LIGHT As Byte = 32
    Public Const DIGITAL_OUTPUT_TYPE_STEPPER As Byte = 33
    Public Const DIGITAL_OUTPUT_TYPE_IDLE_PWM As Byte = 34
    Public Const DIGITAL_OUTPUT_TYPE_TABLE_PWM As Byte = 35
    Public Const DIGITAL_OUTPUT_TYPE_NOT_USABLE As Byte = 36
    Public Const DIGITAL_OUTPUT_TYPE_REVERSE_LIGHT As Byte = 37
    Public Const DIGITAL_OUTPUT_TYPE_STAR_IAC As Byte = 38
    Public Const DIGITAL_OUTPUT_TYPE_ETC_PWM As Byte = 39
    Public Const DIGITAL_OUTPUT_TYPE_ETC_DIRECTION As Byte = 40
    Public Const DIGITAL_OUTPUT_TYPE_THREE_WIRE_IAC As Byte = 41
    Public Const DIGITAL_OUTPUT_TYPE_IAC_BUMP As Byte = 42
    Public Const DIGITAL_OUTPUT_TYPE_OIL_INJECTION As Byte = 43
    Public Const DIGITAL_OUTPUT_TYPE_SPEEDO As Byte = 44
    Public Const DIGITAL_OUTPUT_TYPE_HBRIDGE_PWM As Byte = 45
    Public Const DIGITAL_OUTPUT_TYPE_HBRIDGE_DIRECTION As Byte = 46

    ' Define digital input types.
    Public Const DIGITAL_INPUT_TYPE_SPEED As Byte = 201              ' Used to program the digital input as speed for internal speed governor.
    Public Const DIGITAL_INPUT_TYPE_NOT_USABLE As Byte = 202              ' Digital input channel is not usable.

    ' Define analog input types.
    Public Const ANALOG_INPUT_TYPE_OFF As Byte = 0              ' Used to indicate that the analog input is an analog input.
    Public Const ANALOG_INPUT_TYPE_FUEL As Byte = 1              ' Used to blink the fuel light
    Public Const ANALOG_INPUT_TYPE_IGNITION As Byte = 2              ' Used to blink the ignition light.
    Public Const ANALOG_INPUT_TYPE_WB_SENSOR As Byte = 3              ' Used to indicate that this input is for the Wide Band Sensor.
    Public Const ANALOG_INPUT_TYPE_NB_SENSOR As Byte = 4              ' Used to indicate that this input is for the Narrow Band Sensor.
    Public Const ANALOG_INPUT_TYPE_FUEL_SENDER As Byte = 5              ' Input for a fuel sender.
    Public Const ANALOG_INPUT_TYPE_TILT_SENSOR As Byte = 6              ' Used to indicate that this input is for a tilt sensor.
    Public Const ANALOG_INPUT_TYPE_VOLTAGE As Byte = 7           ' Used to indicate that pin 18 is used as a voltage input and no checking will be done.

    ' Define PWM types.
    Public pwmTypeArray() As String            ' Type of PWM.
    ''' <summary>
    ''' Positions in pwmTypeArray, in the order declared here: ANALOG_1 to _7 and FREQ_1 to _4 are
    ''' Case ranges.
    ''' </summary>
    Public Const PWM_TYPE_RPM As Byte = 0
    Public Const PWM_TYPE_TPS As Byte = 1
    Public Const PWM_TYPE_MAP As Byte = 2
    Public Const PWM_TYPE_AIR_TEMP As Byte = 3
    Public Const PWM_TYPE_WATER_TEMP As Byte = 4
    Public Const PWM_TYPE_BATTERY_VOLT As Byte = 5
    Public Const PWM_TYPE_ANALOG_1 As Byte = 6
    Public Const PWM_TYPE_ANALOG_2 As Byte = 7
    Public Const PWM_TYPE_ANALOG_3 As Byte = 8
    Public Const PWM_TYPE_ANALOG_4 As Byte = 9
    Public Const PWM_TYPE_ANALOG_5 As Byte = 10
    Public Const PWM_TYPE_ANALOG_6 As Byte = 11
    Public Const PWM_TYPE_ANALOG_7 As Byte = 12
    Public Const PWM_TYPE_ANALOG_8 As Byte = 13
    Public Const PWM_TYPE_USER_1_TEMP As Byte = 14
    Public Const PWM_TYPE_USER_2_TEMP As Byte = 15
    Public Const PWM_TYPE_FREQ_1 As Byte = 16
    Public Const PWM_TYPE_FREQ_2 As Byte = 17
    Public Const PWM_TYPE_FREQ_3 As Byte = 18
    Public Const PWM_TYPE_FREQ_4 As Byte = 19
    Public Const PWM_TYPE_TIME As Byte = 20
    Public Const PWM_TYPE_TRACTION_CONTROL_IGNITION As Byte = 21
    Public Const PWM_TYPE_IAC As Byte = 22
    Public Const PWM_TYPE_BAROMETER As Byte = 23

    ' Define PWM closed loop types.
    Public pwmClosedLoopTypeArray() As String      ' Closed Loop type array.
    Public Const PWM_CLOSED_LOOP_TYPE_ANALOG_1 As Byte = 0
    Public Const PWM_CLOSED_LOOP_TYPE_ANALOG_2 As Byte = 1
    Public Const PWM_CLOSED_LOOP_TYPE_ANALOG_3 As Byte = 2
    Public Const PWM_CLOSED_LOOP_TYPE_ANALOG_4 As Byte = 3
    Public Const PWM_CLOSED_LOOP_TYPE_ANALOG_5 As Byte = 4
    Public Const PWM_CLOSED_LOOP_TYPE_ANALOG_6 As Byte = 5
    Public Const PWM_CLOSED_LOOP_TYPE_ANALOG_7 As Byte = 6
    Public Const PWM_CLOSED_LOOP_TYPE_ANALOG_8 As Byte = 7
    Public Const PWM_CLOSED_LOOP_TYPE_USER_1 As Byte = 8              ' Set User 1 type as closed loop type.
    Public Const PWM_CLOSED_LOOP_TYPE_USER_2 As Byte = 9              ' Set User 2 type as closed loop type.
    Public Const PWM_CLOSED_LOOP_TYPE_USER_3 As Byte = 10              ' Set User 3 type as closed loop type.
    Public Const PWM_CLOSED_LOOP_TYPE_USER_4 As Byte = 11              ' Set User 4 type as closed loop type.
    Public Const PWM_CLOSED_LOOP_TYPE_USER_5 As Byte = 12              ' Set User 5 type as closed loop type.
    Public Const PWM_CLOSED_LOOP_TYPE_USER_6 As Byte = 13              ' Set User 6 type as closed loop type.
    Public Const PWM_CLOSED_LOOP_TYPE_USER_7 As Byte = 14              ' Set User 7 type as closed loop type.
    Public Const PWM_CLOSED_LOOP_TYPE_USER_8 As Byte = 15              ' Set User 8 type as closed loop type.
    Public Const PWM_CLOSED_LOOP_TYPE_TPS As Byte = 16              ' Set TPS as closed loop type.
    Public Const PWM_CLOSED_LOOP_TYPE_MAP As Byte = 17
    Public Const PWM_CLOSED_LOOP_TYPE_WATER As Byte = 18
    Public Const PWM_CLOSED_LOOP_TYPE_AIR As Byte = 19
    Public Const PWM_CLOSED_LOOP_TYPE_RPM As Byte = 20

    ' Define PWM Arm Start selections
    Public pwmArmStartTypeArray() As String              ' PWM arm start array.

    Public Const PWM_ARM_START_TYPE_ALWAYS As Byte = 0        ' PWM arm start for always.
    Public Const PWM_ARM_START_TYPE_RPM As Byte = 1        ' PWM arm start for RPM.
    Public Const PWM_ARM_START_TYPE_TPS As Byte = 2        ' PWM arm start for TPS.
    Public Const PWM_ARM_START_TYPE_MAP As Byte = 3        ' PWM arm start for MAP.
    Public Const PWM_ARM_START_TYPE_AIR As Byte = 4        ' PWM arm start for Air temp.
    Public Const PWM_ARM_START_TYPE_WATER As Byte = 5        ' PWM arm start for water temp.
    Public Const PWM_ARM_START_TYPE_BAT As Byte = 6        ' PWM arm start for battery.
    Public Const PWM_ARM_START_TYPE_ANALOG_1 As Byte = 7        ' PWM arm start for Analog 0.
    Public Const PWM_ARM_START_TYPE_ANALOG_2 As Byte = 8        ' PWM arm start for Analog 1.
    Public Const PWM_ARM_START_TYPE_ANALOG_3 As Byte = 9        ' PWM arm start for Analog 2.
    Public Const PWM_ARM_START_TYPE_ANALOG_4 As Byte = 10        ' PWM arm start for Analog 3.
    Public Const PWM_ARM_START_TYPE_ANALOG_5 As Byte = 11        ' PWM arm start for Analog 4.
    Public Const PWM_ARM_START_TYPE_ANALOG_6 As Byte = 12        ' PWM arm start for Analog 5.
    Public Const PWM_ARM_START_TYPE_ANALOG_7 As Byte = 13        ' PWM arm start for Analog 6.
    Public Const PWM_ARM_START_TYPE_ANALOG_8 As Byte = 14        ' PWM arm start for Analog 7.
    Public Const PWM_ARM_START_TYPE_USER_TEMP_1 As Byte = 15
    Public Const PWM_ARM_START_TYPE_USER_TEMP_2 As Byte = 16
    Public Const PWM_ARM_START_TYPE_FREQ_1 As Byte = 17        ' PWM arm start for frequency 0.
    Public Const PWM_ARM_START_TYPE_FREQ_2 As Byte = 18        ' PWM arm start for frequency 1.
    Public Const PWM_ARM_START_TYPE_FREQ_3 As Byte = 19        ' PWM arm start for frequency 2.
    Public Const PWM_ARM_START_TYPE_FREQ_4 As Byte = 20        ' PWM arm start for frequency 3.
    Public Const PWM_ARM_START_TYPE_DIGITAL_IN_1 As Byte = 21
    Public Const PWM_ARM_START_TYPE_DIGITAL_IN_2 As Byte = 22
    Public Const PWM_ARM_START_TYPE_DIGITAL_IN_3 As Byte = 23
    Public Const PWM_ARM_START_TYPE_DIGITAL_IN_4 As Byte = 24
    Public Const PWM_ARM_START_TYPE_DIGITAL_IN_5 As Byte = 25
    Public Const PWM_ARM_START_TYPE_DIGITAL_IN_6 As Byte = 26
    Public Const PWM_ARM_START_TYPE_DIGITAL_IN_7 As Byte = 27
    ''' <summary>
    ''' The PWM state names share the PWM_ prefix but are a separate set from the arm start types
    ''' above.
    ''' </summary>
    Public Const PWM_STATE_OFF As Byte = 0
    Public Const PWM_STATE_ARMED As Byte = 1
    Public Const PWM_STATE_START As Byte = 2
    Public Const PWM_STATE_ON As Byte = 3
    Public pwmDirectionArray() As String            ' PWM direction selection.

    ' H-Bridge constants
    Public Const HBRIDGE_TYPE_OFF As Byte = 0
    Public Const HBRIDGE_TYPE_RPM As Byte = 1
    Public Const HBRIDGE_TYPE_TPS As Byte = 2
    Public Const HBRIDGE_TYPE_MAP As Byte = 3
    Public hbridgeTypeArray() As String            ' Type of H-Bridge.

    Public Const HBRIDGE_LOGIC_GREATER As Byte = 0
    Public Const HBRIDGE_LOGIC_LESS As Byte = 1
    Public hbridgeLogicArray() As String

    ' IAC Type
    Public Const IAC_TYPE_PWM_0 As Byte = 0              ' IAC set for normal pwm 0 type.
    Public Const IAC_TYPE_PWM_1 As Byte = 1              ' IAC set for normal pwm 1 type.
    Public Const IAC_TYPE_PWM_2 As Byte = 2              ' IAC set for normal pwm 2 type.
    Public Const IAC_TYPE_PWM_3 As Byte = 3              ' IAC set for normal pwm 3 type.
    Public Const IAC_TYPE_PWM_4 As Byte = 4              ' IAC set for normal pwm 4 type.
    Public Const IAC_TYPE_PWM_5 As Byte = 5              ' IAC set for normal pwm 5 type.
    Public Const IAC_TYPE_PWM_6 As Byte = 6              ' IAC set for normal pwm 6 type.
    Public Const IAC_TYPE_PWM_7 As Byte = 7              ' IAC set for normal pwm 7 type.
    Public Const IAC_TYPE_STEPPER As Byte = 8              ' IAC set for stepper type.
    Public Const IAC_TYPE_STAR As Byte = 9              ' IAC set for star type.
    Public Const IAC_TYPE_THREE_WIRE As Byte = 10              ' IAC set for three wire type.
    Public Const IAC_TYPE_NOT_USED As Byte = 11              ' IAC not used.

    Public iacOutputTypeArray() As String            ' IAC output type.

    ' IAC Direction type.
    Public Const IAC_SPEED_INCREASE As Byte = 0              ' Value to increase the speed of the motor.
    Public Const IAC_SPEED_DECREASE As Byte = 1              ' Value to decrease the speed of the motor.
    Public iacDirectionTypeArray() As String         ' IAC Direction type.

    ' IAC Temp Type
    Public Const IAC_TEMP_TYPE_WATER As Byte = 0            ' IAC temperature for water temperature sensor.
    Public Const IAC_TEMP_TYPE_AIR As Byte = 1              ' IAC temperature for air temperature sensor.
    Public Const IAC_TEMP_TYPE_USER_1 As Byte = 2           ' IAC temperature for user defined temperature sensor.
    Public Const IAC_TEMP_TYPE_USER_2 As Byte = 3           ' IAC temperature for user defined temperature sensor.
    Public Const IAC_TEMP_TYPE_USER_3 As Byte = 4           ' IAC temperature for user defined temperature sensor.
    Public Const IAC_TEMP_TYPE_USER_4 As Byte = 5           ' IAC temperature for user defined temperature sensor.
    Public Const IAC_TEMP_TYPE_USER_5 As Byte = 6           ' IAC temperature for user defined temperature sensor.
    Public Const IAC_TEMP_TYPE_USER_6 As Byte = 7           ' IAC temperature for user defined temperature sensor.
    Public Const IAC_TEMP_TYPE_USER_7 As Byte = 8           ' IAC temperature for user defined temperature sensor.
    Public Const IAC_TEMP_TYPE_USER_8 As Byte = 9           ' IAC temperature for user defined temperature sensor.
    Public iacTempTypeArray() As String

    ' IAC Load Type
    Public Const IAC_LOAD_TYPE_TPS As Byte = 0              ' IAC load type is tps.
    Public Const IAC_LOAD_TYPE_MAP As Byte = 1              ' IAC load type is map.
    Public Const IAC_LOAD_TYPE_MAF As Byte = 2              ' IAC load type is maf.
    Public iacLoadTypeArray() As String

    ' IAC Mode
    Public Const IAC_MODE_MANUAL As Byte = 0              ' IAC mode is manual.
    Public Const IAC_MODE_RPM_CONTROL As Byte = 1              ' IAC mode is rpm control.
    Public iacModeTypeArray() As String

    ' IAC Power Level
    Public Const IAC_POWER_LEVEL_ON As Byte = 0              ' IAC is always on
    Public Const IAC_POWER_LEVEL_OFF_AFTER_100_MS As Byte = 1              ' IAC power is off after 100 ms.
    Public Const IAC_POWER_LEVEL_OFF_AFTER_1000_MS As Byte = 2              ' IAC power is off after 1000 ms.
    Public iacPowerLevelArray() As String            ' IAC Power Level array.

    ' IAC Step Rate
    Public Const IAC_STEP_RATE_400 As Byte = 0              ' 400 steps per second are used for zeroing the IAC 
    Public Const IAC_STEP_RATE_200 As Byte = 1              ' 200 steps per second are used for zeroing the IAC 
    Public Const IAC_STEP_RATE_100 As Byte = 2              ' 100 steps per second are used for zeroing the IAC 
    Public Const IAC_STEP_RATE_050 As Byte = 3              ' 50 steps per second are used for zeroing the IAC 
    Public Const IAC_STEP_RATE_025 As Byte = 4              ' 25 steps per second are used for zeroing the IAC 
    Public iacStepRateArray() As String              ' IAC Step Rate array.

    Public Const IAC_DISABLE_CHANNEL_NONE As Byte = 0              ' IAC disable channel is not used.
    Public Const IAC_DISABLE_CHANNEL_DIGITAL_IN_1 As Byte = 1   ' IAC disable channel is digital input 0.
    Public Const IAC_DISABLE_CHANNEL_DIGITAL_IN_2 As Byte = 2   ' IAC disable channel is digital input 1.
    Public Const IAC_DISABLE_CHANNEL_DIGITAL_IN_3 As Byte = 3   ' IAC disable channel is digital input 2.
    Public Const IAC_DISABLE_CHANNEL_DIGITAL_IN_4 As Byte = 4   ' IAC disable channel is digital input 3.
    Public Const IAC_DISABLE_CHANNEL_DIGITAL_IN_5 As Byte = 5   ' IAC disable channel is digital input 4.
    Public Const IAC_DISABLE_CHANNEL_DIGITAL_IN_6 As Byte = 6   ' IAC disable channel is digital input 5.
    Public Const IAC_DISABLE_CHANNEL_DIGITAL_IN_7 As Byte = 7   ' IAC disable channel is digital input 6.
    Public Const IAC_DISABLE_CHANNEL_ANALOG_1 As Byte = 8       ' IAC disable channel is analog 0.
    Public Const IAC_DISABLE_CHANNEL_ANALOG_2 As Byte = 9       ' IAC disable channel is analog 1.
    Public Const IAC_DISABLE_CHANNEL_ANALOG_3 As Byte = 10       ' IAC disable channel is analog 2.
    Public Const IAC_DISABLE_CHANNEL_ANALOG_4 As Byte = 11       ' IAC disable channel is analog 3.
    Public Const IAC_DISABLE_CHANNEL_ANALOG_5 As Byte = 12       ' IAC disable channel is analog 4.
    Public Const IAC_DISABLE_CHANNEL_ANALOG_6 As Byte = 13       ' IAC disable channel is analog 5.
    Public Const IAC_DISABLE_CHANNEL_ANALOG_7 As Byte = 14       ' IAC disable channel is analog 6.
    Public Const IAC_DISABLE_CHANNEL_ANALOG_8 As Byte = 15       ' IAC disable channel is analog 7.
    Public Const IAC_DISABLE_CHANNEL_FREQ_1 As Byte = 16         ' IAC disable channel is frequency 0.
    Public Const IAC_DISABLE_CHANNEL_FREQ_2 As Byte = 17         ' IAC disable channel is frequence 1.
    Public Const IAC_DISABLE_CHANNEL_FREQ_3 As Byte = 18         ' IAC disable channel is frequency 2.
    Public Const IAC_DISABLE_CHANNEL_FREQ_4 As Byte = 19         ' IAC disable channel is frequency 3.
    Public iacDisableChannelArray() As String        ' IAC disable channels.

    ' IAC Range Extender
    Public Const IAC_RANGE_ENTENDER_OFF As Byte = 0              ' IAC range extender is off.
    Public Const IAC_RANGE_ENTENDER_LOW As Byte = 1              ' IAC range extender is low.
    Public Const IAC_RANGE_ENTENDER_HIGH As Byte = 2              ' IAC range extender is high.
    Public iacRangeExtenderArray() As String         ' IAC range extender types.

    ' IAC Bump Input
    Public Const IAC_BUMP_INPUT_NONE As Byte = 0              ' IAC bump input is not used.
    Public Const IAC_BUMP_INPUT_DIGITAL_1 As Byte = 1              ' IAC bump input is digital input 0.
    Public Const IAC_BUMP_INPUT_DIGITAL_2 As Byte = 2              ' IAC bump input is digital input 1.
    Public Const IAC_BUMP_INPUT_DIGITAL_3 As Byte = 3              ' IAC bump input is digital input 2.
    Public Const IAC_BUMP_INPUT_DIGITAL_4 As Byte = 4              ' IAC bump input is digital input 3.
    Public Const IAC_BUMP_INPUT_DIGITAL_5 As Byte = 5              ' IAC bump input is digital input 4.
    Public Const IAC_BUMP_INPUT_DIGITAL_6 As Byte = 6              ' IAC bump input is digital input 5.
    Public Const IAC_BUMP_INPUT_DIGITAL_7 As Byte = 7              ' IAC bump input is digital input 6.
    Public Const IAC_BUMP_INPUT_ANALOG_1 As Byte = 8              ' IAC bump input is analog 1.
    Public Const IAC_BUMP_INPUT_ANALOG_2 As Byte = 9              ' IAC bump input is analog 2.
    Public Const IAC_BUMP_INPUT_ANALOG_3 As Byte = 10              ' IAC bump input is analog 3.
    Public Const IAC_BUMP_INPUT_ANALOG_4 As Byte = 11              ' IAC bump input is analog 4.
    Public Const IAC_BUMP_INPUT_ANALOG_5 As Byte = 12              ' IAC bump input is analog 5.
    Public Const IAC_BUMP_INPUT_ANALOG_6 As Byte = 13              ' IAC bump input is analog 6.
    Public Const IAC_BUMP_INPUT_ANALOG_7 As Byte = 14              ' IAC bump input is analog 7.
    Public Const IAC_BUMP_INPUT_ANALOG_8 As Byte = 15              ' IAC bump input is analog 8.
    Public IacBumpInputArray() As String

    ' IAC Bump Output
    Public Const IAC_BUMP_OUTPUT_DIGITAL_1 As Byte = 0              ' IAC bump output is digital output 1.
    Public Const IAC_BUMP_OUTPUT_DIGITAL_2 As Byte = 1              ' IAC bump output is digital output 2.
    Public Const IAC_BUMP_OUTPUT_DIGITAL_3 As Byte = 2              ' IAC bump output is digital output 3.
    Public Const IAC_BUMP_OUTPUT_DIGITAL_4 As Byte = 3              ' IAC bump output is digital output 4.
    Public Const IAC_BUMP_OUTPUT_DIGITAL_5 As Byte = 4              ' IAC bump output is digital output 5.
    Public Const IAC_BUMP_OUTPUT_DIGITAL_6 As Byte = 5              ' IAC bump output is digital output 6.
    Public Const IAC_BUMP_OUTPUT_DIGITAL_7 As Byte = 6              ' IAC bump output is digital output 7.
    Public Const IAC_BUMP_OUTPUT_DIGITAL_8 As Byte = 7              ' IAC bump output is digital output 8.
    Public Const IAC_BUMP_OUTPUT_DIGITAL_9 As Byte = 8              ' IAC bump output is digital output 9.
    Public Const IAC_BUMP_OUTPUT_DIGITAL_10 As Byte = 9             ' IAC bump output is digital output 10.
    Public Const IAC_BUMP_OUTPUT_NONE As Byte = 10              ' IAC bump output is none active.
    Public IacBumpOutputArray() As String

    ' Starting Temp Type
    Public Const STARTING_TEMP_TYPE_WATER As Byte = 0            ' Starting temperature for water temperature sensor.
    Public Const STARTING_TEMP_TYPE_AIR As Byte = 1              ' Starting temperature for air temperature sensor.
    Public Const STARTING_TEMP_TYPE_USER_1 As Byte = 2           ' Starting temperature for user defined temperature sensor.
    Public Const STARTING_TEMP_TYPE_USER_2 As Byte = 3           ' Starting temperature for user defined temperature sensor.
    Public Const STARTING_TEMP_TYPE_USER_3 As Byte = 4           ' Starting temperature for user defined temperature sensor.
    Public Const STARTING_TEMP_TYPE_USER_4 As Byte = 5           ' Starting temperature for user defined temperature sensor.
    Public Const STARTING_TEMP_TYPE_USER_5 As Byte = 6           ' Starting temperature for user defined temperature sensor.
    Public Const STARTING_TEMP_TYPE_USER_6 As Byte = 7           ' Starting temperature for user defined temperature sensor.
    Public Const STARTING_TEMP_TYPE_USER_7 As Byte = 8           ' Starting temperature for user defined temperature sensor.
    Public Const STARTING_TEMP_TYPE_USER_8 As Byte = 9           ' Starting temperature for user defined temperature sensor.
    Public startingTempTypeArray() As String

    ' Accel Temp Type
    Public Const ACCEL_TEMP_TYPE_WATER As Byte = 0            ' Accel temperature for water temperature sensor.
    Public Const ACCEL_TEMP_TYPE_AIR As Byte = 1              ' Accel temperature for air temperature sensor.
    Public Const ACCEL_TEMP_TYPE_USER_1 As Byte = 2           ' Accel temperature for user defined temperature sensor.
    Public Const ACCEL_TEMP_TYPE_USER_2 As Byte = 3           ' Accel temperature for user defined temperature sensor.
    Public Const ACCEL_TEMP_TYPE_USER_3 As Byte = 4           ' Accel temperature for user defined temperature sensor.
    Public Const ACCEL_TEMP_TYPE_USER_4 As Byte = 5           ' Accel temperature for user defined temperature sensor.
    Public Const ACCEL_TEMP_TYPE_USER_5 As Byte = 6           ' Accel temperature for user defined temperature sensor.
    Public Const ACCEL_TEMP_TYPE_USER_6 As Byte = 7           ' Accel temperature for user defined temperature sensor.
    Public Const ACCEL_TEMP_TYPE_USER_7 As Byte = 8           ' Accel temperature for user defined temperature sensor.
    Public Const ACCEL_TEMP_TYPE_USER_8 As Byte = 9           ' Accel temperature for user defined temperature sensor.
    Public accelTempTypeArray() As String

    ' Acceleration Type constants
    Public Const ACCEL_TYPE_TPS As Byte = 0              ' Acceleration correction uses the TPS input
    Public Const ACCEL_TYPE_MAP As Byte = 1              ' Acceleration correction uses the MAP value
    Public accelTypeArray() As String        ' Acceleration correction type array

    ' Lambda Temp Type
    Public Const LAMBDA_TEMP_TYPE_NONE As Byte = 0            ' Lambda temperature for no lambda control.
    Public Const LAMBDA_TEMP_TYPE_WATER As Byte = 1            ' Lambda temperature for water temperature sensor.
    Public Const LAMBDA_TEMP_TYPE_AIR As Byte = 2              ' Lambda temperature for air temperature sensor.
    Public Const LAMBDA_TEMP_TYPE_USER_1 As Byte = 3           ' Lambda temperature for user defined temperature sensor.
    Public Const LAMBDA_TEMP_TYPE_USER_2 As Byte = 4           ' Lambda temperature for user defined temperature sensor.
    Public Const LAMBDA_TEMP_TYPE_USER_3 As Byte = 5           ' Lambda temperature for user defined temperature sensor.
    Public Const LAMBDA_TEMP_TYPE_USER_4 As Byte = 6           ' Lambda temperature for user defined temperature sensor.
    Public Const LAMBDA_TEMP_TYPE_USER_5 As Byte = 7           ' Lambda temperature for user defined temperature sensor.
    Public Const LAMBDA_TEMP_TYPE_USER_6 As Byte = 8           ' Lambda temperature for user defined temperature sensor.
    Public Const LAMBDA_TEMP_TYPE_USER_7 As Byte = 9           ' Lambda temperature for user defined temperature sensor.
    Public Const LAMBDA_TEMP_TYPE_USER_8 As Byte = 10           ' Lambda temperature for user defined temperature sensor.
    Public lambdaTempTypeArray() As String

    ' Oil Injection Outpuy Type
    Public Const OIL_INJECTION_OUTPUT_DIGITAL_1 As Byte = 0           ' Oil Injection output is digital output 1.
    Public Const OIL_INJECTION_OUTPUT_DIGITAL_2 As Byte = 1           ' Oil Injection output is digital output 2.
    Public Const OIL_INJECTION_OUTPUT_DIGITAL_3 As Byte = 2           ' Oil Injection output is digital output 3.
    Public Const OIL_INJECTION_OUTPUT_DIGITAL_4 As Byte = 3           ' Oil Injection output is digital output 4.
    Public Const OIL_INJECTION_OUTPUT_DIGITAL_5 As Byte = 4           ' Oil Injection output is digital output 5.
    Public Const OIL_INJECTION_OUTPUT_DIGITAL_6 As Byte = 5           ' Oil Injection output is digital output 6.
    Public Const OIL_INJECTION_OUTPUT_DIGITAL_7 As Byte = 6           ' Oil Injection output is digital output 7.
    Public Const OIL_INJECTION_OUTPUT_DIGITAL_8 As Byte = 7           ' Oil Injection output is digital output 8.
    Public Const OIL_INJECTION_OUTPUT_DIGITAL_9 As Byte = 8           ' Oil Injection output is digital output 9.
    Public Const OIL_INJECTION_OUTPUT_DIGITAL_10 As Byte = 9          ' Oil Injection output is digital output 10.
    Public Const OIL_INJECTION_OUTPUT_NONE As Byte = 10                ' Oil Injection output is none active.
    Public OilInjectionOutputArray() As String

    ' Speedometer Output Type
    Public Const SPEEDO_OUTPUT_DIGITAL_1 As Byte = 0                  ' Speedo output is digital output 1.
    Public Const SPEEDO_OUTPUT_DIGITAL_2 As Byte = 1                  ' Speedo injection output is digital output 2.
    Public Const SPEEDO_OUTPUT_DIGITAL_3 As Byte = 2                  ' Speedo injection output is digital output 3.
    Public Const SPEEDO_OUTPUT_DIGITAL_4 As Byte = 3                  ' Speedo injection output is digital output 4.
    Public Const SPEEDO_OUTPUT_DIGITAL_5 As Byte = 4                  ' Speedo injection output is digital output 5.
    Public Const SPEEDO_OUTPUT_DIGITAL_6 As Byte = 5                  ' Speedo injection output is digital output 6.
    Public Const SPEEDO_OUTPUT_DIGITAL_7 As Byte = 6                  ' Speedo injection output is digital output 7.
    Public Const SPEEDO_OUTPUT_DIGITAL_8 As Byte = 7                  ' Speedo injection output is digital output 8.
    Public Const SPEEDO_OUTPUT_DIGITAL_9 As Byte = 8                  ' Speedo injection output is digital output 9.
    Public Const SPEEDO_OUTPUT_DIGITAL_10 As Byte = 9                 ' Speedo injection output is digital output 10.
    Public Const SPEEDO_OUTPUT_NONE As Byte = 10                       ' Speedo injection output is none active.
    Public speedoOutputArray() As String

    ' Speedometer Rate type constants
    Public speedoFrequencyTypeArray() As String

    Public Const SPEEDO_CHANNEL_OFF As Byte = 0
    Public Const SPEEDO_CHANNEL_1 As Byte = 1
    Public Const SPEEDO_CHANNEL_2 As Byte = 2
    Public Const SPEEDO_CHANNEL_3 As Byte = 3
    Public Const SPEEDO_CHANNEL_4 As Byte = 4

    ' Constants for analog index's
    Public Const AIR_TEMP_HIGH_INDEX As Byte = 0              ' Constant for the index of the air temperature high byte.
    ''' <summary>
    ''' Each HIGH and LOW pair locates the two bytes of one 16-bit reading. The reading is high ×
    ''' 256 + low, so high 3 with low 232 gives 1000.
    ''' </summary>
    Public Const AIR_TEMP_LOW_INDEX As Byte = 1              ' Constant for the index of the air temperature low byte.
    Public Const WATER_TEMP_HIGH_INDEX As Byte = 2              ' Constant for the index of the water temperature high byte.
    Public Const WATER_TEMP_LOW_INDEX As Byte = 3              ' Constant for the index of the water temperature low byte.
    Public Const TPS_HIGH_INDEX As Byte = 4              ' Constant for the index of the TPS high byte.
    Public Const TPS_LOW_INDEX As Byte = 5              ' Constant for the index of the TPS low byte.
    Public Const MAP_HIGH_INDEX As Byte = 6              ' Constant for the index of the MAP high byte.
    Public Const MAP_LOW_INDEX As Byte = 7              ' Constant for the index of the MAP low byte.
    Public Const BAROMETER_HIGH_INDEX As Byte = 8              ' Constant for the index of the barometer high byte.
    Public Const BAROMETER_LOW_INDEX As Byte = 9              ' Constant for the index of the barometer low byte.
    Public Const LAMBDA1_HIGH_INDEX As Byte = 10              ' Constant for the index of the lambda 1 high byte.
    Public Const LAMBDA1_LOW_INDEX As Byte = 11              ' Constant for the index of the lambda 1 low byte.
    Public Const LAMBDA2_HIGH_INDEX As Byte = 12              ' Constant for the index of the lambda 2 high byte.
    Public Const LAMBDA2_LOW_INDEX As Byte = 13              ' Constant for the index of the lambda 2 low byte.
    Public Const MAF_HIGH_INDEX As Byte = 14              ' Constant for the index of the maf high byte.
    Public Const MAF_LOW_INDEX As Byte = 15              ' Constant for the index of the maf low byte.

    ''' <summary>
    ''' One bit each of the sensor high and low status bytes, in the order of the indexes above.
    ''' </summary>
    Public Const AIR_TEMP_BIT As Byte = 1              ' Constant for the bit position of the air temperature sensor range flag.
    Public Const WATER_TEMP_BIT As Byte = 2              ' Constant for the bit position of the water temperature sensor range flag.
    Public Const TPS_BIT As Byte = 4              ' Constant for the bit position of the tps sensor range flag.
    Public Const MAP_BIT As Byte = 8              ' Constant for the bit position of the map sensor range flag.
    Public Const BAROMETER_BIT As Byte = 16              ' Constant for the bit position of the barometer sensor range flag.
    Public Const LAMBDA1_BIT As Byte = 32              ' Constant for the bit position of lambda 1 valid flag.
    Public Const LAMBDA2_BIT As Byte = 64              ' Constant for the bit position of lambda 2 valid flag.
    Public Const MAF_BIT As Byte = 128              ' Constant for the bit position of the maf sensor range flag.

    ' Constant for the user type.
    Public Const USER_TYPE_MODIFY_FUEL As Byte = 0              ' Constant for the user type to modify fuel.
    Public Const USER_TYPE_MODIFY_IGNITION As Byte = 1              ' Constant for the user type to modify ignition.
    Public Const USER_TYPE_CUT_IGNITION_PERCENT As Byte = 2              ' Constant for the user type to cut ignition by percent.
    Public userInputTypeArray() As String            ' Array for displaying the user input types.
    Public userInputChannelArray() As String         ' Array for storing the string names for the different user input channels.
    Public userInputChannelArrayShort() As String    ' Array for storing the string names for the different user input channels.
    Public Const USER_CHANNEL_TPS As Byte = 1              ' User channel is TPS.
    Public Const USER_CHANNEL_IAC_POSITION As Byte = 2              ' User channel is IAC position.
    Public Const USER_CHANNEL_ANALOG_1 As Byte = 3              ' User channel is analog 1.
    Public Const USER_CHANNEL_ANALOG_2 As Byte = 4              ' User channel is analog 2.
    Public Const USER_CHANNEL_ANALOG_3 As Byte = 5              ' User channel is analog 3.
    Public Const USER_CHANNEL_ANALOG_4 As Byte = 6              ' User channel is analog 4.
    Public Const USER_CHANNEL_ANALOG_5 As Byte = 7              ' User channel is analog 5.
    Public Const USER_CHANNEL_ANALOG_6 As Byte = 8              ' User channel is analog 6.
    Public Const USER_CHANNEL_ANALOG_7 As Byte = 9              ' User channel is analog 7.
    Public Const USER_CHANNEL_ANALOG_8 As Byte = 10              ' User channel is analog 8.
    Public Const USER_CHANNEL_USER_TEMP_1 As Byte = 11           ' User channel is user temp 1.
    Public Const USER_CHANNEL_USER_TEMP_2 As Byte = 12           ' User channel is user temp 2.
    Public Const USER_CHANNEL_PWM_DUTY_1 As Byte = 13            ' User channel is PWM duty 1.
    Public Const USER_CHANNEL_PWM_DUTY_2 As Byte = 14            ' User channel is PWM duty 2.
    Public Const USER_CHANNEL_PWM_DUTY_3 As Byte = 15            ' User channel is PWM duty 3.
    Public Const USER_CHANNEL_PWM_DUTY_4 As Byte = 16            ' User channel is PWM duty 4.
    Public Const USER_CHANNEL_PWM_DUTY_5 As Byte = 17            ' User channel is PWM duty 5.
    Public Const USER_CHANNEL_PWM_DUTY_6 As Byte = 18            ' User channel is PWM duty 6.
    Public Const USER_CHANNEL_PWM_DUTY_7 As Byte = 19            ' User channel is PWM duty 7.
    Public Const USER_CHANNEL_PWM_DUTY_8 As Byte = 20            ' User channel is PWM duty 8.
    Public Const USER_CHANNEL_FREQUENCY_1 As Byte = 21           ' User channel is frequency 1.
    Public Const USER_CHANNEL_FREQUENCY_2 As Byte = 22           ' User channel is frequency 2.
    Public Const USER_CHANNEL_FREQUENCY_3 As Byte = 23           ' User channel is frequency 3.
    Public Const USER_CHANNEL_FREQUENCY_4 As Byte = 24           ' User channel is frequency 4.
    Public Const USER_CHANNEL_MAP As Byte = 25              ' User channel is map.
    Public Const USER_CHANNEL_BARO As Byte = 26              ' User channel is baro.
    Public Const USER_CHANNEL_RPM As Byte = 27              ' User channel is rpm.

    ' Constants for information light types.
    Public Const INFO_LIGHT_INJECTOR_OC As Integer = 0      ' Information light for injector open circuit.
    ''' <summary>
    ''' Light codes are consecutive, 0 to 8, not powers of two, so they cannot be combined with Or.
    ''' </summary>
    Public Const INFO_LIGHT_COIL_OC As Integer = 1      ' Information light for coil open circuit.
    Public Const INFO_LIGHT_DIGITAL_OC As Integer = 2      ' Information light for digital output open circuit.
    Public Const INFO_LIGHT_AIR_RANGE As Integer = 3      ' Information light for air temperature out of range.
    Public Const INFO_LIGHT_WATER_RANGE As Integer = 4      ' Information light for water temperature out of range.
    Public Const INFO_LIGHT_TPS_RANGE As Integer = 5      ' Information light for TPS out of range.
    Public Const INFO_LIGHT_MAP_RANGE As Integer = 6      ' Information light for MAP out of range.
    Public Const INFO_LIGHT_BAROMETER_RANGE As Integer = 7      ' Information light for Barometeric pressure out of range.
    Public Const INFO_LIGHT_DATA_ACQ_RUNNING As Integer = 8      ' Information light for data acquisition running.
    Public infoLightArray() As String                    ' Array of information lights.

    ' Constants for reading or writing data.
    Public Const READ_ALL_DATA As Integer = 0       ' Indicate that all data should be read from or written to the ECU.
    ''' <summary>
    ''' The FILE_TYPE_ codes below repeat these numbers in the same order. Fuel table only is 1,
    ''' ignition only is 2 and desired lambda only is 3 in both lists.
    ''' </summary>
    Public Const READ_FUEL_TABLE_ONLY As Integer = 1       ' Indicate that fuel table data should be read from or written to the ECU.
    Public Const READ_IGNITION_TABLE_ONLY As Integer = 2       ' Indicate that ignition table data should be read from or written to the ECU.
    Public Const READ_DESIRED_LAMBDA_TABLE_ONLY As Integer = 3       ' Indicate that Desired Lambda table data should be read from or written to the ECU.

    ' Constants for the file types.
    Public Const FILE_TYPE_ALL_DATA As Integer = 0       ' Indicate the file is total data.
    Public Const FILE_TYPE_FUEL_TABLE_ONLY As Integer = 1       ' Indicate the file is fuel table data.
    Public Const FILE_TYPE_IGNITION_TABLE_ONLY As Integer = 2       ' Indicate the file is ignition table data.
    Public Const FILE_TYPE_DESIRED_LAMBDA_TABLE_ONLY As Integer = 3       ' Indicate the file is Desired Lambda table data.

    ' Temperature Compensation types for the compensation tables.
    Public Const AIR_TEMP_COMP_FUEL As Integer = 0       ' Air Temp compensation type for open loop fuel.
    ''' <summary>
    ''' Fuel compensations take 0 and 1 and ignition ones take 2 and 3, with air before water in
    ''' each pair.
    ''' </summary>
    Public Const WATER_TEMP_COMP_FUEL As Integer = 1       ' Water Temp compensation type for open loop fuel.
    Public Const AIR_TEMP_COMP_IGNITION As Integer = 2
    Public Const WATER_TEMP_COMP_IGNITION As Integer = 3

    ' MAP and Baro Comp types.
    Public Const MAP_COMP_FUEL As Integer = 0
    ''' <summary>
    ''' MAP compensation is 0 and barometer compensation is 1.
    ''' </summary>
    Public Const BARO_COMP_FUEL As Integer = 1

    ' Knock Control Types
    Public knockAnalogChannelArray() As String
    Public Const KNOCK_CHANNEL_NOT_USED As Integer = 0      ' Analog channel is not used.
    ''' <summary>
    ''' Analog knock channel n is n, up to 8.
    ''' </summary>
    Public Const KNOCK_CHANNEL_ANALOG_1 As Integer = 1      ' Analog channel is input on channel 1.
    Public Const KNOCK_CHANNEL_ANALOG_2 As Integer = 2      ' Analog channel is input on channel 2.
    Public Const KNOCK_CHANNEL_ANALOG_3 As Integer = 3      ' Analog channel is input on channel 3.
    Public Const KNOCK_CHANNEL_ANALOG_4 As Integer = 4      ' Analog channel is input on channel 4.
    Public Const KNOCK_CHANNEL_ANALOG_5 As Integer = 5      ' Analog channel is input on channel 5.
    Public Const KNOCK_CHANNEL_ANALOG_6 As Integer = 6      ' Analog channel is input on channel 6.
    Public Const KNOCK_CHANNEL_ANALOG_7 As Integer = 7      ' Analog channel is input on channel 7.
    Public Const KNOCK_CHANNEL_ANALOG_8 As Integer = 8      ' Analog channel is input on channel 8.
    Public knockDigitalChannelArray() As String
    ''' <summary>
    ''' Digital knock channels start at 0 and have no not-used code, unlike the analog list above,
    ''' where 0 means not used. Digital n is n − 1, so digital 10 is 9. A value of 0 here is digital
    ''' channel 1, never off.
    ''' </summary>
    Public Const KNOCK_CHANNEL_DIGITAL_1 As Integer = 0     ' Knock digitial input channel 1
    Public Const KNOCK_CHANNEL_DIGITAL_2 As Integer = 1     ' Knock digitial input channel 2
    Public Const KNOCK_CHANNEL_DIGITAL_3 As Integer = 2     ' Knock digitial input channel 3
    Public Const KNOCK_CHANNEL_DIGITAL_4 As Integer = 3     ' Knock digitial input channel 4
    Public Const KNOCK_CHANNEL_DIGITAL_5 As Integer = 4     ' Knock digitial input channel 5
    Public Const KNOCK_CHANNEL_DIGITAL_6 As Integer = 5     ' Knock digitial input channel 6
    Public Const KNOCK_CHANNEL_DIGITAL_7 As Integer = 6     ' Knock digitial input channel 7
    Public Const KNOCK_CHANNEL_DIGITAL_8 As Integer = 7     ' Knock digitial input channel 8
    Public Const KNOCK_CHANNEL_DIGITAL_9 As Integer = 8     ' Knock digitial input channel 9
    Public Const KNOCK_CHANNEL_DIGITAL_10 As Integer = 9     ' Knock digitial input channel 10
    Public knockGainArray() As String
    Public knockFreqArray() As String

    ' Launch Control Parameters
    Public Const LC_STATE_ARMED As Byte = 1
    ''' <summary>
    ''' LC_STATE_ codes are bits of the launch control state; LC_CHANNEL_ and LC_TYPE_ codes are
    ''' list positions. The three are separate sets that only share a prefix.
    ''' </summary>
    Public Const LC_STATE_START As Byte = 2
    Public Const LC_STATE_RUNNING As Byte = 4
    Public Const LC_CHANNEL_DIGITAL_INPUT_1 As Byte = 0
    Public Const LC_CHANNEL_DIGITAL_INPUT_2 As Byte = 1
    Public Const LC_CHANNEL_DIGITAL_INPUT_3 As Byte = 2
    Public Const LC_CHANNEL_DIGITAL_INPUT_4 As Byte = 3
    Public Const LC_CHANNEL_DIGITAL_INPUT_5 As Byte = 4
    Public Const LC_CHANNEL_DIGITAL_INPUT_6 As Byte = 5
    Public Const LC_CHANNEL_DIGITAL_INPUT_7 As Byte = 6
    Public Const LC_CHANNEL_ANALOG_1 As Byte = 7
    Public Const LC_CHANNEL_ANALOG_2 As Byte = 8
    Public Const LC_CHANNEL_ANALOG_3 As Byte = 9
    Public Const LC_CHANNEL_ANALOG_4 As Byte = 10
    Public Const LC_CHANNEL_ANALOG_5 As Byte = 11
    Public Const LC_CHANNEL_ANALOG_6 As Byte = 12
    Public Const LC_CHANNEL_ANALOG_7 As Byte = 13
    Public Const LC_CHANNEL_ANALOG_8 As Byte = 14
    Public Const LC_CHANNEL_TPS As Byte = 15
    Public Const LC_CHANNEL_MAP As Byte = 16
    Public Const LC_CHANNEL_MAF As Byte = 17
    Public Const LC_CHANNEL_RPM As Byte = 18
    Public lcChannelArray() As String
    Public Const LC_TYPE_IGNITION As Byte = 0
    Public Const LC_TYPE_FUEL As Byte = 1
    Public Const LC_TYPE_FUEL_IGNITION As Byte = 2
    Public lcTypeArray() As String

    ' Anti-Lag Control Parameters
    Public Const AL_STATE_ARMED As Byte = 1
    Public Const AL_STATE_START As Byte = 2
    Public Const AL_STATE_RUNNING As Byte = 4
    Public Const AL_TEMP_NOT_USED As Byte = 0
    Public Const AL_TEMP_TYPE_WATER As Byte = 1
    Public Const AL_TEMP_TYPE_AIR As Byte = 2
    Public Const AL_TEMP_TYPE_USER_1 As Byte = 3
    Public Const AL_TEMP_TYPE_USER_2 As Byte = 4
    Public alTempTypeArray() As String

    ' Traction Control
    Public tcFrequencyTypeArray() As String
    Public Const TC_CHANNEL_OFF As Byte = 0
    Public Const TC_CHANNEL_1 As Byte = 1
    Public Const TC_CHANNEL_2 As Byte = 2
    Public Const TC_CHANNEL_3 As Byte = 3
    Public Const TC_CHANNEL_4 As Byte = 4
    Public tcTypeArray() As String
    Public Const TC_TYPE_RATE As Byte = 0
    Public Const TC_TYPE_SLIP As Byte = 1
    Public Const TC_STATE_ARMED As Byte = 1
    Public tcDesiredTypeArray() As String
    Public Const TC_DESIRED_TYPE_RPM As Byte = 0
    Public Const TC_DESIRED_TYPE_TPS As Byte = 1
    Public Const TC_DESIRED_TYPE_MAP As Byte = 2
    Public Const TC_DESIRED_TYPE_DRIVEN_WHEEL As Byte = 3
    Public Const TC_DESIRED_TYPE_NON_DRIVEN_WHEEL As Byte = 4
    Public Const TC_DESIRED_TYPE_ANALOG_1 As Byte = 5
    Public Const TC_DESIRED_TYPE_ANALOG_2 As Byte = 6
    Public Const TC_DESIRED_TYPE_ANALOG_3 As Byte = 7
    Public Const TC_DESIRED_TYPE_ANALOG_4 As Byte = 8
    Public Const TC_DESIRED_TYPE_ANALOG_5 As Byte = 9
    Public Const TC_DESIRED_TYPE_ANALOG_6 As Byte = 10
    Public Const TC_DESIRED_TYPE_ANALOG_7 As Byte = 11
    Public Const TC_DESIRED_TYPE_ANALOG_8 As Byte = 12


    ' Speed Limiter Parameters
    Public Const SL_CHANNEL_DIGITAL_INPUT_1 As Byte = 0
    Public Const SL_CHANNEL_DIGITAL_INPUT_2 As Byte = 1
    Public Const SL_CHANNEL_DIGITAL_INPUT_3 As Byte = 2
    Public Const SL_CHANNEL_DIGITAL_INPUT_4 As Byte = 3
    Public Const SL_CHANNEL_DIGITAL_INPUT_5 As Byte = 4
    Public Const SL_CHANNEL_DIGITAL_INPUT_6 As Byte = 5
    Public Const SL_CHANNEL_DIGITAL_INPUT_7 As Byte = 6
    Public Const SL_CHANNEL_ANALOG_1 As Byte = 7
    Public Const SL_CHANNEL_ANALOG_2 As Byte = 8
    Public Const SL_CHANNEL_ANALOG_3 As Byte = 9
    Public Const SL_CHANNEL_ANALOG_4 As Byte = 10
    Public Const SL_CHANNEL_ANALOG_5 As Byte = 11
    Public Const SL_CHANNEL_ANALOG_6 As Byte = 12
    Public Const SL_CHANNEL_ANALOG_7 As Byte = 13
    Public Const SL_CHANNEL_ANALOG_8 As Byte = 14
    Public slChannelArray() As String
    Public Const SL_TYPE_IGNITION As Byte = 0
    Public Const SL_TYPE_FUEL As Byte = 1
    Public Const SL_TYPE_FUEL_IGNITION As Byte = 2
    Public Const SL_TYPE_IGNITION_CUT As Byte = 3
    Public Const SL_TYPE_IGNITION_CUT_FUEL As Byte = 4
    Public slTypeArray() As String
    Public slFrequencyTypeArray() As String
    Public Const SL_CHANNEL_NOT_DEFINED As Byte = 0
    Public Const SL_CHANNEL_1 As Byte = 1
    Public Const SL_CHANNEL_2 As Byte = 2
    Public Const SL_CHANNEL_3 As Byte = 3
    Public Const SL_CHANNEL_4 As Byte = 4

    ' ETC Parameters
    Public etcSensorTypeArray() As String
    Public Const ETC_SENSOR_TYPE_NOT_DEFINED As Byte = 0
    Public Const ETC_SENSOR_TYPE_ANALOG As Byte = 1
    Public Const ETC_SENSOR_TYPE_PWM As Byte = 2

    Public etcPriSecTypeArray() As String
    Public Const ETC_PRI_SEC_CHANNEL_NOT_DEFINED As Byte = 0
    Public Const ETC_PRI_SEC_CHANNEL_1 As Byte = 1
    Public Const ETC_PRI_SEC_CHANNEL_2 As Byte = 2
    Public Const ETC_PRI_SEC_CHANNEL_3 As Byte = 3
    Public Const ETC_PRI_SEC_CHANNEL_4 As Byte = 4
    Public Const ETC_PRI_SEC_CHANNEL_5 As Byte = 5
    Public Const ETC_PRI_SEC_CHANNEL_6 As Byte = 6
    Public Const ETC_PRI_SEC_CHANNEL_7 As Byte = 7

    ' CE Parameters
    Public Const CAN_BUS_RATE_OFF As Byte = 0
    Public Const CAN_BUS_RATE_125_K As Byte = 1
    Public Const CAN_BUS_RATE_250_K As Byte = 2
    Public Const CAN_BUS_RATE_500_K As Byte = 3
    Public Const CAN_BUS_RATE_1000_K As Byte = 4
    Public canBusRateArray() As String

    Public canBusChannelArray() As String
    Public Const CAN_BUS_CHANNAL_NONE As Byte = 0
    Public Const CAN_BUS_CHANNAL_USER_1 As Byte = 1
    Public Const CAN_BUS_CHANNAL_USER_2 As Byte = 2
    Public Const CAN_BUS_CHANNAL_USER_3 As Byte = 3
    Public Const CAN_BUS_CHANNAL_USER_4 As Byte = 4
    Public Const CAN_BUS_CHANNAL_USER_5 As Byte = 5
    Public Const CAN_BUS_CHANNAL_USER_6 As Byte = 6
    Public Const CAN_BUS_CHANNAL_USER_7 As Byte = 7
    Public Const CAN_BUS_CHANNAL_USER_8 As Byte = 8

    ' Password Setup Selections list
    Public Const PW_SETUP_ENGINE As Integer = 0
    Public passwordFeatureArray() As String

    ' ETC mode for IAC like systems.
    Public etcModeArray() As String
    Public Const ETC_MODE_MANUAL As Byte = 0
    Public Const ETC_MODE_CLOSED_LOOP As Byte = 1

    ' Selected load list for VVC
    Public vvcLoadTypeArray() As String
    Public Const VVC_LOAD_TYPE_TPS As Integer = 0
    ''' <summary>
    ''' The VVC load codes are Const 0 and 1, the same numbers as LOAD_TYPE_TPS and LOAD_TYPE_MAP.
    ''' </summary>
    Public Const VVC_LOAD_TYPE_MAP As Integer = 1

    ' Cylinder Compensation Fuel and Ignition Types
    Public Const CYLINDER_COMP_FUEL_TYPE_RPM As Byte = 0
    Public Const CYLINDER_COMP_FUEL_TYPE_TPS As Byte = 1
    Public Const CYLINDER_COMP_FUEL_TYPE_MAP As Byte = 2
    Public cylinderCompFuelTypeArray() As String
    Public Const CYLINDER_COMP_IGNITION_TYPE_RPM As Byte = 0
    Public Const CYLINDER_COMP_IGNITION_TYPE_TPS As Byte = 1
    Public Const CYLINDER_COMP_IGNITION_TYPE_MAP As Byte = 2
    Public cylinderCompIgnitionTypeArray() As String

    ' Conditions for starting a data acquisition.
    Public dataAcqStartConditionArray() As String
    Public Const DATA_ACQ_START_CONDITION_NOTHING As Byte = 0
    Public Const DATA_ACQ_START_CONDITION_RPM As Byte = 1
    Public Const DATA_ACQ_START_CONDITION_TPS As Byte = 2
    Public Const DATA_ACQ_START_CONDITION_MAP As Byte = 3
    Public Const DATA_ACQ_START_CONDITION_AIR As Byte = 4
    Public Const DATA_ACQ_START_CONDITION_WATER As Byte = 5
    Public Const DATA_ACQ_START_CONDITION_ANALOG_1 As Byte = 6
    Public Const DATA_ACQ_START_CONDITION_ANALOG_2 As Byte = 7
    Public Const DATA_ACQ_START_CONDITION_ANALOG_3 As Byte = 8
    Public Const DATA_ACQ_START_CONDITION_ANALOG_4 As Byte = 9
    Public Const DATA_ACQ_START_CONDITION_ANALOG_5 As Byte = 10
    Public Const DATA_ACQ_START_CONDITION_ANALOG_6 As Byte = 11
    Public Const DATA_ACQ_START_CONDITION_ANALOG_7 As Byte = 12
    Public Const DATA_ACQ_START_CONDITION_ANALOG_8 As Byte = 13
    Public Const DATA_ACQ_START_CONDITION_FREQ_1 As Byte = 14
    Public Const DATA_ACQ_START_CONDITION_FREQ_2 As Byte = 15
    Public Const DATA_ACQ_START_CONDITION_FREQ_3 As Byte = 16
    Public Const DATA_ACQ_START_CONDITION_FREQ_4 As Byte = 17

    ' Ethernet time out array used for configuring UDP timeout for P1 network communication.
    Public ethernetTimeOutArray() As String
    ''' <summary>
    ''' Whole milliseconds, so 1.5 s is stored as 1500. It reads 0 until assigned.
    ''' </summary>
    Public ethernetTimeOutValue As Integer          ' Time in ms that UDP will wait for messages to come in on the network.

    ' Constants used in the tables.
    Public Const FUEL_TABLE_TITLE_STRING As String = "Fuel Table (ms)"     ' Fuel table title string.
    Public Const IGNITION_TABLE_TITLE_STRING As String = "Ignition Table (deg)"     ' Ignition table title string.
    Public Const DESIRED_LAMBDA_TABLE_TITLE_STRING As String = "Desired Lambda Table"     ' Desired Lambda table title string.
    Public Const DESIRED_LAMBDA_AFR_STRING As String = "Units AFR"       ' Desired Lambda table AFR string.
    Public Const DESIRED_LAMBDA_LAMBDA_STRING As String = "Units Lambda"       ' Lesired Lambda table Lambda string.
    Public Const LOAD_TYPE_MAP_PSI_STRING As String = "MAP Psi"      ' Load type for MAP selected is set to MAP PSI.
    Public Const LOAD_TYPE_MAP_KPA_STRING As String = "MAP Kpa"      ' Load type for MAP selected is set to MAP KPA.
    Public Const LOAD_TYPE_TPS_STRING As String = "TPS Percent"      ' Load type for TPS selected is set to TPS Percent.
    Public Const LOAD_TYPE_MAF_STRING As String = "MAF LOAD g/rev"   ' Load type for MAF selected is set to MAF load.

    ' Ports that can be monitored.
    Public Const PORT_LOCAL As Integer = 2      ' The local port has been selected.
    ''' <summary>
    ''' Port selection codes are 0 undefined, 1 network and 2 local, so the local port has the
    ''' higher number.
    ''' </summary>
    Public Const PORT_NETWORK As Integer = 1      ' The network port has been selected.
    Public Const PORT_NOT_DEFINED As Integer = 0      ' The port has not been defined.

    ' Global variable for board type.
    Public boardId As Byte              ' Board ID number.
    ''' <summary>
    ''' boardId is a Byte, so every code in this list must stay between 0 and 255. 0 is kept for
    ''' failure, and a Byte that was never assigned also reads 0 and so matches it.
    ''' </summary>
    Public Const BOARD_ID_FAILURE As Integer = 0             ' Something didn't tigger in the code.
    Public Const BOARD_ID_REV_3 As Integer = 1             ' Board ID is board revision 3 (BELLETO-000 board).
    Public Const BOARD_ID_REV_4 As Integer = 2             ' Board ID is board revision 4.
    Public Const BOARD_ID_REV_5 As Integer = 3             ' Board ID is board revision 5.
    ''' <summary>
    ''' REV_2 is 10, out of revision order. Revisions 3 to 11 map to the revision minus 2 (REV_5 is
    ''' 3), and 12 to 15 map to the revision minus 1 (REV_12 is 11). Compare board IDs only for
    ''' equality: a test such as boardId &gt;= BOARD_ID_REV_4 is also true for REV_2.
    ''' </summary>
    Public Const BOARD_ID_REV_2 As Integer = 10             ' Board ID is board revision 2.
    Public Const BOARD_ID_REV_6 As Integer = 4             ' Board ID is board revision 6.
    Public Const BOARD_ID_REV_7 As Integer = 5             ' Board ID is board revision 7.
    Public Const BOARD_ID_REV_8 As Integer = 6             ' Board ID is board revision 8.
    Public Const BOARD_ID_REV_9 As Integer = 7             ' Board ID is board revision 9.
    Public Const BOARD_ID_REV_10 As Integer = 8             ' Board ID is board revision 10.
    Public Const BOARD_ID_REV_11 As Integer = 9             ' Board ID is board revision 11.
    Public Const BOARD_ID_REV_12 As Integer = 11             ' Board ID is board revision 12.
    Public Const BOARD_ID_REV_13 As Integer = 12             ' Board ID is board revision 13.
    Public Const BOARD_ID_REV_14 As Integer = 13             ' Board ID is board revision 14.
    Public Const BOARD_ID_REV_15 As Integer = 14             ' Board ID is board revision 15.

    ' Vehicle models.
    Public Const MODEL_CONFIG_NOT_SPECIFIED As Integer = 0     ' Model is not specified.
    ''' <summary>
    ''' Model codes run 0 to 5 without gaps, and 0 means no model is specified.
    ''' </summary>
    Public Const MODEL_CONFIG_YFZ450 As Integer = 1     ' Model is YMH YFZ450.
    Public Const MODEL_CONFIG_KFX450 As Integer = 2     ' Model is Kawasaki KFX450.
    Public Const MODEL_CONFIG_LTR450 As Integer = 3     ' Model is Suzuki LTR450
    Public Const MODEL_CONFIG_DS450 As Integer = 4     ' Model is Suzuki DS450.
    Public Const MODEL_CONFIG_YFM700R As Integer = 5     ' Model is Yamaha YFM700R
    Public modelConfigArray() As String                  ' Name of the model.

    ' Global variable to store the order of the cylinders.
    Public hardwareId As Byte              ' Hardware id.
    Public Const HARDWARE_ID_STANDARD As Integer = 0      ' Hardware is standard.
    Public Const HARDWARE_ID_ONE_CYLINDER_SPECIAL As Integer = 1      ' Hardware is for One cyclinder special (pulse to sync).
    Public Const HARDWARE_ID_ONE_CYLINDER As Integer = 2      ' Hardware is for One cylinder  (sync input is Primary Injector).
    Public Const HARDWARE_ID_TWO_CYLINDER As Integer = 3      ' Hardware is for Two cylinder  (Map is aways 101.3, fuel is zeroed out).
    Public Const HARDWARE_ID_TWO_CYLINDER_SPECIAL As Integer = 4      ' Hardware is for suzuki quad racer (Map is Digital input, TPS input is used for Barometric pressure.)
    Public Const HARDWARE_ID_SMART_COIL As Integer = 5      ' Hardware is for Smart Ignition Coil.
    ''' <summary>
    ''' Codes 6 to 14 are not used in this list. The special and UAV IDs sit apart at 15 and 16, so
    ''' a range test over the 0 to 5 block does not include them.
    ''' </summary>
    Public Const HARDWARE_ID_SPECIAL As Integer = 15     ' Hardware is special
    Public Const HARDWARE_ID_UAV As Integer = 16     ' Hardware is UAV
    ''' <summary>
    ''' 255 is the largest value the Byte hardwareId can hold, so no hardware code can be placed
    ''' above the offline one.
    ''' </summary>
    Public Const HARDWARE_ID_OFFLINE As Integer = 255    ' Hardware is unknown, so use default parameters for offline programming.

    ''' <summary>
    ''' Each of these is one bit of a byte, so they combine with Or and are tested with And. Starter
    ''' plus fuel pump is 1 Or 8 = 9, and all eight set is 255.
    ''' </summary>
    Public Const MODEL_SPECIFIC_SETUP_STARTER As Integer = 1
    Public Const MODEL_SPECIFIC_SETUP_CLUTCH As Integer = 2
    Public Const MODEL_SPECIFIC_SETUP_TILT As Integer = 4
    Public Const MODEL_SPECIFIC_SETUP_FUEL_PUMP As Integer = 8
    Public Const MODEL_SPECIFIC_SETUP_REVERSE_LIMIT As Integer = 16
    Public Const MODEL_SPECIFIC_SETUP_FUEL_SENDER As Integer = 32
    Public Const MODEL_SPECIFIC_SETUP_TBD_1 As Integer = 64
    Public Const MODEL_SPECIFIC_SETUP_TBD_2 As Integer = 128


    ' Function for PE data channel for displays.
    Public dataExpander() As dataExpanderType
    Public smartAddFlag As Boolean                        ' Indicates that a smart addition button has been pressed 
    Public myIpPort As Byte                   ' Indicates what port (local or network) are we using and the type of ECU (PE or SP).

    ' Global variable for diagnostics.
    Public diagnosticDigitalOutputOnTime As UInt16          ' On time for digital output
    ''' <summary>
    ''' Int16, so negative values can be held, in the range −32768 to 32767.
    ''' </summary>
    Public diagnosticFixedAdvance As Int16              ' Amount of advance
    Public diagnosticFixedAdvanceEnable As Byte         ' Condition to enable Fixed Advance
    Public diagnosticDisableInjector As Byte            ' Flags used to turn off the injectors, coils and digital outputs. 
    Public diagnosticDisableCoil As Byte                ' ..
    Public diagnosticFireInjector As Byte               ' ..
    Public diagnosticFireCoil As Byte                   ' ..
    Public diagnosticFireDigital1 As Byte               ' ..
    Public diagnosticFireDigital2 As Byte               ' ..
    Public diagnosticFireDigital1Override As Byte       ' Flags used to turn on digital outputs.
    Public diagnosticFireDigital2Override As Byte       ' ..
    Public overrideCheckStatusFlag As Boolean           ' Don't poll for data / check for errors.

    ' Properties for the color of the labels and data.
    Public foreColorLabel As Color
    Public backColorLabel As Color
    Public foreColorData As Color
    Public backColorData As Color
    Public foreColorDataError As Color
    Public backColorDataError As Color
    Public foreColorDataWarning As Color
    Public backColorDataWarning As Color
    Public foreColorDataInfo As Color
    Public backColorDataInfo As Color

    ' Colors for tables.
    Public FuelArrayMarkerColor() As Color
    Public IgnitionArrayMarkerColor() As Color
    Public DesiredLambdaArrayMarkerColor() As Color


    ' Window settings.
    Public Const NUMBER_OF_WINDOWS As Integer = 96              ' Number of windows used in the system (to override paint in windows).
    Public Const frmMainWindowNumber As Integer = 0             ' Main window form.
    Public Const frmFuelWindowNumber As Integer = 1             ' Fuel tbl window form.
    Public Const frmIgnitionWindowNumber As Integer = 2             ' Ignition tbl window form.
    Public Const frmDataWindowNumber As Integer = 3             ' Data window form.
    Public Const frmSetupWindowNumber As Integer = 4             ' Setup window form.
    Public Const frm3dFuelPlotWindowNumber As Integer = 5             ' 3d Plot window form.
    Public Const frm3dIgnitionPlotWindowNumber As Integer = 6             ' 3d Plot window form.
    Public Const frmOutputDiagnosticsWindowNumber As Integer = 7             ' Output Diagnostic window form.
    Public Const frmTriggerDiagnosticsWindowNumber As Integer = 8             ' Trigger Diagnostic window form.
    Public Const frmCompWindowNumber As Integer = 9             ' Comp tbl window form.
    Public Const frmAccelWindowNumber As Integer = 10            ' Accel window form.
    Public Const frmCylinderIgnitionWindowNumber As Integer = 11            ' Cylinder Ignition Comp window form.
    Public Const frmLightWindowNumber As Integer = 12            ' Information Light window form.
    Public Const frmDigitalInputWindowNumber As Integer = 13            ' Digital Input window form.
    Public Const frmDigitalOutputWindowNumber As Integer = 14            ' Digital Output window form.
    Public Const frmTablesWindowNumber As Integer = 15            ' Tables window form used for symbol table.
    Public Const frmFuelFactorsWindowNumber As Integer = 16            ' Fuel factors window form.
    Public Const frmIgnitionFactorsWindowNumber As Integer = 17            ' Ignition factors window form.
    Public Const frmStatusWindowNumber As Integer = 18            ' Status window form.
    Public Const frmDesiredLambdaWindowNumber As Integer = 19            ' Desired Lambda window form.
    Public Const frmSystemColorsWindowNumber As Integer = 20            ' System Colors window form.
    Public Const frmDataAcquisitionWindowNumber As Integer = 21            ' Data Acquisition window form.
    Public Const frmInputDiagnosticsWindowNumber As Integer = 22            ' Input diagnostics window form.
    Public Const frmIacWindowNumber As Integer = 23            ' Idle Air Control window form.
    Public Const frmYfzWindowNumber As Integer = 24            ' YFZ window form.
    Public Const frmLambdaWindowNumber As Integer = 25            ' Lambda digital data window form.
    Public Const frmRealTimePlotWindowNumber As Integer = 26            ' Real Time plot window.
    Public Const frmLambdaArrayWindowNumber As Integer = 27            ' Number of wide band sensor counts.
    Public Const frm3dLambdaDesiredWindowNumber As Integer = 28            ' 3d Lambda Desired window number.
    Public Const frm3dLambdaCorrectionWindowNumber As Integer = 29            ' 3d Lambda Correction window number.
    Public Const frmDataAcquisitionChannelWindowNumber As Integer = 30            ' Data Acquisition Channel window number for setup analog channels.
    Public Const frmBrowserHelpFileWindowNumber As Integer = 31            ' Data Help file using dot net win browser.
    Public Const frmSensorWindowNUmber As Integer = 32            ' Sensor tbl window form.
    Public Const frmDataUserWindowNumber As Integer = 33            ' User Data window form.
    Public Const frmDataAcquisitionSetupWindowNumber As Integer = 34            ' Data Acquisitio setup.
    Public Const frmPeakAndHoldWindowNumber As Integer = 35            ' Peak and hold.
    Public Const frmBasicWindowNumber As Integer = 36            ' Basic Window form.
    ''' <summary>
    ''' The PWM windows are consecutive, so PWM form n is window 37 + n: PWM 5 is 42.
    ''' </summary>
    Public Const frmPwm0WindowNumber As Integer = 37            ' PWM 0 window form.
    Public Const frmPwm1WindowNumber As Integer = 38            ' PWM 1 window form.
    Public Const frmPwm2WindowNumber As Integer = 39            ' PWM 2 window form.
    Public Const frmPwm3WindowNumber As Integer = 40            ' PWM 3 window form.
    Public Const frmPwm4WindowNumber As Integer = 41            ' PWM 4 window form.
    Public Const frmPwm5WindowNumber As Integer = 42            ' PWM 5 window form.
    Public Const frmPwm6WindowNumber As Integer = 43            ' PWM 6 window form.
    Public Const frmPwm7WindowNumber As Integer = 44            ' PWM 7 window form.
    Public Const frmNotesWindowNumber As Integer = 45            ' Notes window notes.
    ''' <summary>
    ''' The temp comp windows A0 to A3 are 46 + n, so A2 is 48.
    ''' </summary>
    Public Const frmCompA0WindowNumber As Integer = 46            ' Temp Comp A0 window form.
    Public Const frmCompA1WindowNumber As Integer = 47            ' Temp Comp A1 window form.
    Public Const frmCompA2WindowNumber As Integer = 48            ' Temp Comp A2 window form.
    Public Const frmCompA3WindowNumber As Integer = 49            ' Temp Comp A3 window form.
    Public Const frmFuelAngleWindowNumber As Integer = 50            ' Fuel Control On Time and Engle window form.
    Public Const frmBrowserWireDiagramWindowNumber As Integer = 51            ' Wire Diagram help file using dot net win browser.
    Public Const frmAnalog1WindowNumber As Integer = 52            ' Analog data for the current power and DV (FT) data.
    Public Const frmTractionControlWindowNumber As Integer = 53            ' Traction Control.
    Public Const frmSecondaryTablesWindowNumber As Integer = 54            ' Secondary Tables.
    Public Const frmExtraWindowNumber As Integer = 55            ' Extra Window.
    Public Const frm2dGraphWindowNumber As Integer = 56            ' 2D Graph.
    Public Const frm3dGraphWindowNumber As Integer = 57            ' 3D Graph.
    Public Const frmEthernetSetupWindowNumber As Integer = 58            ' Ethernet setup.
    Public Const frmCompMapWindowNumber As Integer = 59            ' Compensation for MAP using the Barometer.
    ''' <summary>
    ''' User window n is 60 + n, so user 7 is 67.
    ''' </summary>
    Public Const frmUser0WindowNumber As Integer = 60            ' User 0.
    Public Const frmUser1WindowNumber As Integer = 61            ' User 1.
    Public Const frmUser2WindowNumber As Integer = 62            ' User 2.
    Public Const frmUser3WindowNumber As Integer = 63            ' User 3.
    Public Const frmUser4WindowNumber As Integer = 64            ' User 4.
    Public Const frmUser5WindowNumber As Integer = 65            ' User 5.
    Public Const frmUser6WindowNumber As Integer = 66            ' User 6.
    Public Const frmUser7WindowNumber As Integer = 67            ' User 7.
    Public Const frmCylinderFuelWindowNumber As Integer = 68            ' Cylinder Fuel Comp window form.
    Public Const frmDigitalNamesWindowNumber As Integer = 69            ' Digital Names window form.
    Public Const frmStatus1WindowNumber As Integer = 70            ' Status 1 for the limp home mode.
    Public Const frmDataExpanderWindowNumber As Integer = 71            ' Data Expander.
    ''' <summary>
    ''' Display window n is 72 + n, so display 2 is 74.
    ''' </summary>
    Public Const frmDisplay0WindowNumber As Integer = 72            ' Display 0.
    Public Const frmDisplay1WindowNumber As Integer = 73            ' Display 1.
    Public Const frmDisplay2WindowNumber As Integer = 74            ' Display 2.
    Public Const frmSliderWindowNumber As Integer = 75            ' Slider Control
    Public Const frmStartWindowNumber As Integer = 76            ' Start Control
    Public Const frmEtcWindowNumber As Integer = 77            ' ETC Control
    Public Const frmCanBusWindowNumber As Integer = 78            ' CAN Bus Dialog
    Public Const frmLaunchControlWindowNumber As Integer = 79            ' Launch Control
    Public Const frmUavWindowNumber As Integer = 80            ' UAV Control
    Public Const frmSpeedLimitWindowNumber As Integer = 81
    Public Const frmChargeTimeWindowNumber As Integer = 82            ' Compensation for charge time
    ''' <summary>
    ''' Comp B0 and B1 take 83 and 84, apart from the A group at 46 to 49.
    ''' </summary>
    Public Const frmCompB0WindowNumber As Integer = 83            ' Compensation for Fuel
    Public Const frmCompB1WindowNumber As Integer = 84            ' Compensation for Ignition
    Public Const frmKnockwindowNumber As Integer = 85            ' Knock control
    Public Const frmAntiLagControlWindowNumber As Integer = 86            ' Anti Lag Control
    Public Const frmDigitalInputModifyWindowNumber As Integer = 87            ' Modify digital input
    Public Const frmTelnovoWindowNumber As Integer = 88            ' TELNOVO
    Public Const frmOilInjectionWindowNumber As Integer = 89            ' Oil Injection 
    Public Const frmSpeedoWindowNumber As Integer = 90            ' Speedometer Control
    ''' <summary>
    ''' H-bridge window n is 91 + n, so H-bridge 3 is 94.
    ''' </summary>
    Public Const frmHbridge0WindowNumber As Integer = 91            ' H Bridge 0
    Public Const frmHbridge1WindowNumber As Integer = 92            ' H Bridge 1
    Public Const frmHbridge2WindowNumber As Integer = 93            ' H Bridge 2
    Public Const frmHbridge3WindowNumber As Integer = 94            ' H Bridge 3
    ''' <summary>
    ''' Highest window number; it must stay equal to NUMBER_OF_WINDOWS minus one.
    ''' </summary>
    Public Const frmVvcWindowNumber As Integer = 95

    ' Constants for data display.
    Public displayFontArray() As String
    Public displaySizeArray() As String

    ''' <summary>
    ''' Size codes are consecutive across all groups, so a code cannot be worked out from its two
    ''' numbers with a fixed stride: 2x6 is 11 while 3x1 is 12. The 1 and 2 groups have six entries
    ''' each, 3 has four, 4 has three, and 5 and 6 have two.
    ''' </summary>
    Public Const DISPLAY_SIZE_1x1 As Integer = 0
    Public Const DISPLAY_SIZE_1x2 As Integer = 1
    Public Const DISPLAY_SIZE_1x3 As Integer = 2
    Public Const DISPLAY_SIZE_1x4 As Integer = 3
    Public Const DISPLAY_SIZE_1x5 As Integer = 4
    Public Const DISPLAY_SIZE_1x6 As Integer = 5

    Public Const DISPLAY_SIZE_2x1 As Integer = 6
    Public Const DISPLAY_SIZE_2x2 As Integer = 7
    Public Const DISPLAY_SIZE_2x3 As Integer = 8
    Public Const DISPLAY_SIZE_2x4 As Integer = 9
    Public Const DISPLAY_SIZE_2x5 As Integer = 10
    Public Const DISPLAY_SIZE_2x6 As Integer = 11

    ''' <summary>
    ''' The 3 group stops at x4, so 3x4 (15) is followed directly by 4x1 (16).
    ''' </summary>
    Public Const DISPLAY_SIZE_3x1 As Integer = 12
    Public Const DISPLAY_SIZE_3x2 As Integer = 13
    Public Const DISPLAY_SIZE_3x3 As Integer = 14
    Public Const DISPLAY_SIZE_3x4 As Integer = 15

    Public Const DISPLAY_SIZE_4x1 As Integer = 16
    Public Const DISPLAY_SIZE_4x2 As Integer = 17
    Public Const DISPLAY_SIZE_4x3 As Integer = 18

    Public Const DISPLAY_SIZE_5x1 As Integer = 19
    Public Const DISPLAY_SIZE_5x2 As Integer = 20

    Public Const DISPLAY_SIZE_6x1 As Integer = 21
    Public Const DISPLAY_SIZE_6x2 As Integer = 22

    ''' <summary>
    ''' 0 means the cell shows nothing. The codes from here run without gaps up to 105.
    ''' </summary>
    Public Const DISPLAY_NAME_NOTHING As Integer = 0
    Public Const DISPLAY_NAME_RPM As Integer = 1
    Public Const DISPLAY_NAME_RPM_RATE As Integer = 2
    Public Const DISPLAY_NAME_FUEL As Integer = 3
    Public Const DISPLAY_NAME_DUTY As Integer = 4
    Public Const DISPLAY_NAME_IGNITION As Integer = 5
    Public Const DISPLAY_NAME_TPS As Integer = 6
    Public Const DISPLAY_NAME_TPS_RATE As Integer = 7
    Public Const DISPLAY_NAME_MAP As Integer = 8
    Public Const DISPLAY_NAME_MAP_RATE As Integer = 9
    Public Const DISPLAY_NAME_MAF As Integer = 10
    Public Const DISPLAY_NAME_MAF_LOAD As Integer = 11
    Public Const DISPLAY_NAME_MAF_LOAD_RATE As Integer = 12
    Public Const DISPLAY_NAME_BARO As Integer = 13
    Public Const DISPLAY_NAME_AIR As Integer = 14
    Public Const DISPLAY_NAME_WATER As Integer = 15
    Public Const DISPLAY_NAME_BATTERY As Integer = 16
    Public Const DISPLAY_NAME_LAMBDA_1 As Integer = 17
    Public Const DISPLAY_NAME_LAMBDA_2 As Integer = 18
    Public Const DISPLAY_NAME_DESIRED_LAMBDA As Integer = 19

    Public Const DISPLAY_NAME_ANALOG_1 As Integer = 20
    Public Const DISPLAY_NAME_ANALOG_2 As Integer = 21
    Public Const DISPLAY_NAME_ANALOG_3 As Integer = 22
    Public Const DISPLAY_NAME_ANALOG_4 As Integer = 23
    Public Const DISPLAY_NAME_ANALOG_5 As Integer = 24
    Public Const DISPLAY_NAME_ANALOG_6 As Integer = 25
    Public Const DISPLAY_NAME_ANALOG_7 As Integer = 26
    Public Const DISPLAY_NAME_ANALOG_8 As Integer = 27

    ''' <summary>
    ''' The voltage codes sit 8 above the scaled analog codes: ANALOG_3 is 22 and ANALOG_3_V is 30.
    ''' </summary>
    Public Const DISPLAY_NAME_ANALOG_1_V As Integer = 28
    Public Const DISPLAY_NAME_ANALOG_2_V As Integer = 29
    Public Const DISPLAY_NAME_ANALOG_3_V As Integer = 30
    Public Const DISPLAY_NAME_ANALOG_4_V As Integer = 31
    Public Const DISPLAY_NAME_ANALOG_5_V As Integer = 32
    Public Const DISPLAY_NAME_ANALOG_6_V As Integer = 33
    Public Const DISPLAY_NAME_ANALOG_7_V As Integer = 34
    Public Const DISPLAY_NAME_ANALOG_8_V As Integer = 35

    ''' <summary>
    ''' The Hz codes for frequency 1 to 7 take 36 to 42, and the plain frequency codes for channels
    ''' 1 to 4 follow from 43. FREQ_1_HZ (36) and FREQ_1 (43) are different display names.
    ''' </summary>
    Public Const DISPLAY_NAME_FREQ_1_HZ As Integer = 36
    Public Const DISPLAY_NAME_FREQ_2_HZ As Integer = 37
    Public Const DISPLAY_NAME_FREQ_3_HZ As Integer = 38
    Public Const DISPLAY_NAME_FREQ_4_HZ As Integer = 39

    Public Const DISPLAY_NAME_FREQ_5_HZ As Integer = 40
    Public Const DISPLAY_NAME_FREQ_6_HZ As Integer = 41
    Public Const DISPLAY_NAME_FREQ_7_HZ As Integer = 42

    Public Const DISPLAY_NAME_FREQ_1 As Integer = 43
    Public Const DISPLAY_NAME_FREQ_2 As Integer = 44
    Public Const DISPLAY_NAME_FREQ_3 As Integer = 45
    Public Const DISPLAY_NAME_FREQ_4 As Integer = 46

    Public Const DISPLAY_NAME_FUEL_FACTOR_ACCEL As Integer = 47
    Public Const DISPLAY_NAME_FUEL_FACTOR_STARTING As Integer = 48
    Public Const DISPLAY_NAME_FUEL_FACTOR_AIR As Integer = 49
    Public Const DISPLAY_NAME_FUEL_FACTOR_WATER As Integer = 50
    Public Const DISPLAY_NAME_FUEL_FACTOR_BARO As Integer = 51
    Public Const DISPLAY_NAME_FUEL_FACTOR_MAP As Integer = 52

    ''' <summary>
    ''' User fuel factors 1 to 8 take 53 to 60, so user n is 52 + n. The ignition user factors below
    ''' use 67 + n.
    ''' </summary>
    Public Const DISPLAY_NAME_FUEL_FACTOR_USER_1 As Integer = 53
    Public Const DISPLAY_NAME_FUEL_FACTOR_USER_2 As Integer = 54
    Public Const DISPLAY_NAME_FUEL_FACTOR_USER_3 As Integer = 55
    Public Const DISPLAY_NAME_FUEL_FACTOR_USER_4 As Integer = 56
    Public Const DISPLAY_NAME_FUEL_FACTOR_USER_5 As Integer = 57
    Public Const DISPLAY_NAME_FUEL_FACTOR_USER_6 As Integer = 58
    Public Const DISPLAY_NAME_FUEL_FACTOR_USER_7 As Integer = 59
    Public Const DISPLAY_NAME_FUEL_FACTOR_USER_8 As Integer = 60

    Public Const DISPLAY_NAME_FUEL_FACTOR_STF_1 As Integer = 61
    Public Const DISPLAY_NAME_FUEL_FACTOR_STF_2 As Integer = 62
    Public Const DISPLAY_NAME_FUEL_FACTOR_LTF As Integer = 63

    Public Const DISPLAY_NAME_IGN_FACTOR_AIR As Integer = 64
    Public Const DISPLAY_NAME_IGN_FACTOR_WATER As Integer = 65
    Public Const DISPLAY_NAME_IGN_FACTOR_BARO As Integer = 66
    Public Const DISPLAY_NAME_IGN_FACTOR_MAP As Integer = 67

    Public Const DISPLAY_NAME_IGN_FACTOR_USER_1 As Integer = 68
    Public Const DISPLAY_NAME_IGN_FACTOR_USER_2 As Integer = 69
    Public Const DISPLAY_NAME_IGN_FACTOR_USER_3 As Integer = 70
    Public Const DISPLAY_NAME_IGN_FACTOR_USER_4 As Integer = 71
    Public Const DISPLAY_NAME_IGN_FACTOR_USER_5 As Integer = 72
    Public Const DISPLAY_NAME_IGN_FACTOR_USER_6 As Integer = 73
    Public Const DISPLAY_NAME_IGN_FACTOR_USER_7 As Integer = 74
    Public Const DISPLAY_NAME_IGN_FACTOR_USER_8 As Integer = 75

    Public Const DISPLAY_NAME_IAC_RPM As Integer = 76
    Public Const DISPLAY_NAME_IAC_POSITION As Integer = 77

    ''' <summary>
    ''' The PWM duty names count from 1, while the PWM window constants count from 0. PWM_n_DUTY is
    ''' 77 + n, so PWM_1_DUTY is 78.
    ''' </summary>
    Public Const DISPLAY_NAME_PWM_1_DUTY As Integer = 78
    Public Const DISPLAY_NAME_PWM_2_DUTY As Integer = 79
    Public Const DISPLAY_NAME_PWM_3_DUTY As Integer = 80
    Public Const DISPLAY_NAME_PWM_4_DUTY As Integer = 81
    Public Const DISPLAY_NAME_PWM_5_DUTY As Integer = 82
    Public Const DISPLAY_NAME_PWM_6_DUTY As Integer = 83
    Public Const DISPLAY_NAME_PWM_7_DUTY As Integer = 84
    Public Const DISPLAY_NAME_PWM_8_DUTY As Integer = 85

    Public Const DISPLAY_NAME_TC_DRIVEN_1 As Integer = 86
    Public Const DISPLAY_NAME_TC_DRIVEN_2 As Integer = 87
    Public Const DISPLAY_NAME_TC_DRIVEN As Integer = 88
    Public Const DISPLAY_NAME_TC_NON_DRIVEN_1 As Integer = 89
    Public Const DISPLAY_NAME_TC_NON_DRIVEN_2 As Integer = 90
    Public Const DISPLAY_NAME_TC_NON_DRIVEN As Integer = 91
    Public Const DISPLAY_NAME_TC_DESIRED As Integer = 92
    Public Const DISPLAY_NAME_TC_MEASURED As Integer = 93
    Public Const DISPLAY_NAME_TC_IGN_COMP As Integer = 94
    Public Const DISPLAY_NAME_TC_IGN_CUT As Integer = 95
    Public Const DISPLAY_NAME_SL_SPEED As Integer = 96
    ''' <summary>
    ''' TOTAL_IGN_CUT_PERCENT is 97 and user n's cut percent is 97 + n, so user 8 is 105, the last
    ''' code.
    ''' </summary>
    Public Const DISPLAY_NAME_TOTAL_IGN_CUT_PERCENT As Integer = 97
    Public Const DISPLAY_NAME_USER_1_IGN_CUT_PERCENT As Integer = 98
    Public Const DISPLAY_NAME_USER_2_IGN_CUT_PERCENT As Integer = 99
    Public Const DISPLAY_NAME_USER_3_IGN_CUT_PERCENT As Integer = 100
    Public Const DISPLAY_NAME_USER_4_IGN_CUT_PERCENT As Integer = 101
    Public Const DISPLAY_NAME_USER_5_IGN_CUT_PERCENT As Integer = 102
    Public Const DISPLAY_NAME_USER_6_IGN_CUT_PERCENT As Integer = 103
    Public Const DISPLAY_NAME_USER_7_IGN_CUT_PERCENT As Integer = 104
    Public Const DISPLAY_NAME_USER_8_IGN_CUT_PERCENT As Integer = 105

    ''' <summary>
    ''' Must equal the highest DISPLAY_NAME_ code above, which is 105 at present. A new name
    ''' numbered beyond it lies outside the range that ends at LAST.
    ''' </summary>
    Public Const DISPLAY_NAME_LAST As Integer = 105

    ' Global variables used for displays.
    Public myDisplaySize() As Byte        ' Defines the display state arrays.
    ''' <summary>
    ''' One Byte per display, so a font choice is one of at most 256 values. The Byte myDisplaySize
    ''' above likewise holds a DISPLAY_SIZE_ code from 0 to 22.
    ''' </summary>
    Public myDisplayFont() As Byte
    Public myDisplayIncludeDigital() As Boolean
    ''' <summary>
    ''' Each element holds a DISPLAY_NAME_ code. Because the elements are Byte, codes are capped at
    ''' 255, which leaves room above DISPLAY_NAME_LAST.
    ''' </summary>
    Public myDisplayNames(,) As Byte     ' The dispay names

    ' Declare the slide control and control variable.
    Public sliderFuelComp As Short     ' Fuel compensation control.
    ''' <summary>
    ''' Short, so the compensation slider values are limited to −32768 to 32767.
    ''' </summary>
    Public sliderIgnitionComp As Short     ' Ignition compensation control.

    ' Constants for Add/Subtract/Multiply/Divide tables
    Public AddSubFactor() As Single        ' A lookup table for the add/subtract of the factors, value stored in the factors array is divided by 10
    Public MultDivideFactor() As Single        ' A lookup table for the multiply/divude of the factors, value stored is in this array.
    Public afrMultFactor() As Single        ' A lookup table for the multiply/divude of the factors, value stored is in this array.

    ' Map Compensation Window form which has the focus
    Public mapCompWindowFocusFlag As Byte

    ' Constants for the type in the windowType
    Public Const FUEL_TYPE As Integer = 1      ' Fuel tbl type.
    ''' <summary>
    ''' Window type codes start at 1, so a value of 0 matches none of them.
    ''' </summary>
    Public Const IGNITION_TYPE As Integer = 2      ' Ignition tbl type.
    Public Const LAMBDA_DESIRED_TYPE As Integer = 3      ' Desired Lamdda type.
    Public Const LAMBDA_CORRECTION_TYPE As Integer = 4      ' Lambda Correction type.
    Public Const GRAPH_TYPE As Integer = 5 

    ' Constants for the Add/Subtract/Mulitiply/Divide
    Public Const AddIndex As Integer = 1      ' AddIndex.
    ''' <summary>
    ''' Operation codes start at 1, in the order add, subtract, multiply, divide.
    ''' </summary>
    Public Const SubtractIndex As Integer = 2      ' SubtractIndex.
    Public Const MultiplyIndex As Integer = 3      ' MultiplyIndex.
    Public Const DivideIndex As Integer = 4      ' DivideIndex.

    ' Array to store the upda window.
    Public saveWindow() As windowType
    Public useFuelOrIgnitionArrayFlag As Boolean        ' Flag which states to use the fuel or ignition array windows.
    Public OverridePaintFlag As Boolean                 ' Flag which is set to stop the paint window.
    Public windowWithFocus As Integer                   ' Variale that holds the last window with focus.
    Public overrideDisposeFlag As Boolean               ' Don't allow a dispose on the window.

    ' Used to store the start up path for the *.pwb file.
    Public startUpDirectory As String       ' Startup directory   
    Public iniDirectory As String           ' Initialization file directory
    Public directoryForCsv As String        ' Directory for csv files.
    Public directoryForPed As String        ' Directory for ped files.
    Public directoryForPeb As String        ' Directory for peb files.
    Public directoryForPeDiag As String         ' Directory for pdiag file.
    Public directoryForPeDisp As String         ' Directory for pdisp file.
    Public currentSaveFilename As String        ' Current file name of the data in memory.
    Public firmwareUpdateFileName As String         ' Filename for the belleto_update.ped file.
    Public etcFirmwareUpdateFileName As String         ' Filename for the belleto_etc_update.ped file.
    Public vvcFirmwareUpdateFileName As String         ' Filename for the belleto_vvc_update.ped file.

    Public displaySplashScreenFlag As Boolean               ' Flag which indicates that the splash screen should be display ......
    Public displayOfflineScreenFlag As Boolean              ' Flag which indicates that the offline screen should be display.

    ' Global for Main Legend and Data Form
    Public mainWindowLabel As String        ' Label for the main window.
    Public msgBoxTitle As String            ' Public message box variable.
    Public dataWindowLabel As String        ' Label for data window.
    Public setupWindowLabel As String       ' Label for setup window.

    ' Flag for ethernet ok.
    Public ethernetOkFlag As Boolean        ' Ethernet port corrent.

    ' Public variable which is true when ECU online and false when ECU not online.
    Public ecuOnline As Boolean        ' The ECU is connected to the monitor and is on line.
    Public ecuOnlineOld As Boolean     ' The ECU is connected to the monitor found by the monitor and is on line.
    Public ecuUpdateCodeFlag As Boolean     ' Indicates that the firmware is being update in the ECU.
    Public overRideEcuOnlineFlag As Boolean     ' Override the ecu online flag.
    Public passwordValidFlag As Boolean         ' Used to indicate if the password is valid.

    ' Global variables for 3d fuel and ignition plots.
    Public frm3DFuelPlot As frm3dPlot           ' Global for the 3d Fuel Plot Form.
    Public frm3DIgnitionPlot As frm3dPlot           ' Global for the 3d Fuel Plot Form.
    Public frm3DLambdaDesired As frm3dPlot           ' Global for the 3d Lambda Desired Plot Form.
    Public frm3DLambdaCorrection As frm3dPlot           ' Global for the 3d Lambda Correction plot form.
    Public frm3dGraph As frm3dPlot           ' Global for the 3d plot form.

    ' Variables for the sampling rates of the zero rpm and valid rpm.
    Public zeroRpmSampleRate As Byte
    Public validRpmSampleRate As Byte

    ' Variables to store data for the trigger and sync diagnostic routine.
    Public triggerDiagnosticsSampleTime As Single
    Public triggerDiagnosticsTmpArray() As Byte
    Public triggerDiagnosticsTmpArrayP1() As Byte
    Public triggerDiagnosticsArrayCrank() As Byte
    Public triggerDiagnosticsArrayCam() As Byte
    Public triggerDiagnosticsArrayInjector() As Byte
    Public triggerDiagnosticsArrayCoil() As Byte
    Public triggerDiagnosticsArrayStatus() As Byte
    Public triggerDiagnosticsArrayTooth() As Byte
    ''' <summary>
    ''' UInt16 per sample, so recorded rpm values run from 0 to 65535.
    ''' </summary>
    Public triggerDiagnosticArrayRpm() As UInt16
    Public triggerDiagnosticsCount As Integer
    Public triggerDiagnosticeTmpCount As Long

    ' Defines the compensation factors for the EtheNet tables.
    Public compFactors As FactorsDataType

    ' Defines for the system status varible.
    Public Const SYSTEM_STATUS_BOOT_BIT As Integer = 1         ' Bit in the system status varible, when set then system in in boot mode, when clear the boot mode has not been entered.
    ''' <summary>
    ''' The system status masks from BOOT_BIT to MIN_OPEN_TIME use 1 to 32, the low six bits. With
    ''' all of them set, status And 63 is 63.
    ''' </summary>
    Public Const SYSTEM_STATUS_P2_FOUND_BIT As Integer = 2         ' Bit in the system status varible, when set then system has a P2 detected.
    Public Const SYSTEM_STATUS_ARRAY_SWAP_BIT As Integer = 4         ' Bit in the system status varible, when set then secondary array is swapped with the primary.
    Public Const SYSTEM_STATUS_SECONDARY_ARRAY_BIT As Integer = 8         ' Bit in the system status to indicate that the secondary array is being used.
    Public Const SYSTEM_STATUS_FUEL_CLIP_BIT As Integer = 16        ' Bit in the system status varible, when set fuel array length is larger than required.
    Public Const SYSTEM_STATUS_MIN_OPEN_TIME As Integer = 32        ' Bit in the system status when set then array min open/charge time exceeded.
    ''' <summary>
    ''' Same value as SYSTEM_STATUS_P2_FOUND_BIT (2). Which condition a set bit means depends only
    ''' on which status value is being masked.
    ''' </summary>
    Public Const CONFIG_STATUS_CYLINDER_ORDER As Integer = 2         ' Bit in the system status varible, when set then cylinder order has been detected.

    Public Const SYSTEM_STATUS_P2_CHARGE_TIME_CLIP_BIT As Integer = 32         ' Bit in the system status varible, when set the p2 charge time requested was clipped to the maximum time available.
    Public Const SYSTEM_STATUS_P2_OVERCURRENT As Integer = 128        ' Bit in the system status when set then over current has been detected on a cylinder.

    ' Bits for the p2 system status variable
    Public Const P2_SYSTEM_STATUS_VALID_CONFIG_BIT As Integer = 1          ' Bit in the P2 system status varible, when set the config data is valid.
    Public Const P2_SYSTEM_STATUS_VALID_COMMAND_BIT As Integer = 2          ' Bit in the P2 system status varible, when set the command data from the P1 is valid.
    Public Const P2_SYSTEM_STATUS_VALID_STATE_BIT As Integer = 4          ' Bit in the P2 system status varible, when set the p2 has calculated the state machine and checksum is okay.
    Public Const P2_SYSTEM_STATUS_VALID_CRANK_BIT As Integer = 8          ' Bit in the P2 system status varible, when set the p2 has synced to the crank.

    ' Defines for various bits.
    Public Const REV_LIMIT_PRIMARY_BIT As Integer = 1         ' Bit in the engine status varible, when set then tach indicates that the rev limit setpoint has been reached.
    ''' <summary>
    ''' Every mask from REV_LIMIT_PRIMARY_BIT down to TPS_CAL_BIT is a single power of two, so
    ''' several can be checked in one step. status And (DECEL_BIT Or MONITOR_BIT) is non-zero when
    ''' either bit is set, and 24 when both are.
    ''' </summary>
    Public Const REV_LIMIT_SECONDARY_BIT As Integer = 2         ' Bit in the secondary rev limit value.
    Public Const DIGITAL_INPUTS_BIT As Integer = 4         ' Bit in the digital input status byte, when set the digital input 0 status is ON and when clear the status is OFF.
    Public Const DECEL_BIT As Integer = 8         ' Bit in the fuel status byte, when set the system is in a deceleration condition.
    Public Const MONITOR_BIT As Integer = 16        ' Bit in the digital input status byte, when set the monitor is connected and polling the system.
    Public Const LAUNCH_CONTROL_BIT As Integer = 32        ' Bit in the system status byte, when set the launch control is active
    Public Const STOP_ENGINE_BIT As Integer = 64        ' Bit in the system status byte, when set the engine is no longer running.
    Public Const FLOOD_CLEAR_BIT As Integer = 128       ' Bit in the system status byte, when set the flood clear is active
    ''' <summary>
    ''' From this mask on the values are above 255, so the status they are tested against cannot be
    ''' a Byte. A Byte And REV_LIMIT_BOOST_BIT is always 0.
    ''' </summary>
    Public Const REV_LIMIT_BOOST_BIT As Integer = 256              ' Bit in the system status byte, when set the Rev limit boost is active.
    Public Const ANALOG_CUT_1_BIT As Integer = 512              ' Bit in the system status byte, when set the primary lambda control is running
    Public Const ANALOG_CUT_2_BIT As Integer = 1024       ' Bit in the system status byte, when set the secondary lambda control is running
    Public Const ANALOG_CUT_3_BIT As Integer = 2048              ' Bit in the system status byte, when set the primary temp comp is clipped.
    Public Const ANALOG_CUT_4_BIT As Integer = 4096       ' Bit in the system status byte, when set the secondary temp comp is clipped.
    Public Const MODEL_CUT_BIT As Integer = 8192              ' Bit in the system status byte, when set the model cut false has tripped.
    ''' <summary>
    ''' The value 16384 (bit 14) has no name in this list. SPEED_LIMIT_BIT is 32768, bit 15, the top
    ''' bit of a 16-bit value. As an Integer it stays positive, so status And SPEED_LIMIT_BIT is
    ''' either 0 or exactly 32768.
    ''' </summary>
    Public Const SPEED_LIMIT_BIT As Integer = 32768           ' Bit in the launch control status when set Speed limit is active.
    ''' <summary>
    ''' TPS_CAL_BIT is 65536, which is bit 16. No 16-bit value can hold it, so the status it is
    ''' tested against must be at least 32 bits wide, as Integer is. Tested against a UInt16 or a
    ''' Short it always gives 0.
    ''' </summary>
    Public Const TPS_CAL_BIT As Integer = 65536             ' Bit in the launch control status bit 2 when set TPS calibration is active.

    ''' <summary>
    ''' The config status masks start again at 1 and reuse numbers from the engine status list:
    ''' EVERY_OTHER_REV_BIT and REV_LIMIT_PRIMARY_BIT are both 1. A mask gives a meaningful answer
    ''' only against its own status value.
    ''' </summary>
    Public Const EVERY_OTHER_REV_BIT As Integer = 1           ' Bit in the config status byte, when set the tuning file indicates every other rev operation.
    Public Const FRAM_OK_BIT As Integer = 2           ' Bit in the config status byte, when set the FRAM is initialized.
    Public Const WRONG_FIRMWARE_BIT As Integer = 4           ' Bit in the config status byte, when set the wrong firmware is found for this board.
    Public Const STACK_OVERRUN_BIT As Integer = 8           ' Bit in the config status byte, when set the stack has been overrun.
    ''' <summary>
    ''' Values 16 and 32 have no name in the config group. The two ignition clip masks take the top
    ''' two bits of a byte, so with both set the masked value is 192.
    ''' </summary>
    Public Const IGNITION_CLIPPED_HIGH_BIT As Integer = 64          ' Bit in the system status varible, when set ignition ICT is clipped high to 90 degrees.
    Public Const IGNITION_CLIPPED_LOW_BIT As Integer = 128         ' Bit in the system status varible, when set ignition ICT is clipped to low (min ignition is off).

    ''' <summary>
    ''' Inhibit reasons take one bit each from 1 to 128, filling a byte. A masked value of 3 means
    ''' both the water temperature and the TPS rate conditions are set.
    ''' </summary>
    Public Const LAMBDA_CONTROL_WATER_TEMP_BIT As Integer = 1         ' Bit in the lambda control status varible, when set indicate that inhibit lambda if WATER temp less than setpoint.
    Public Const LAMBDA_CONTROL_TPS_RATE_BIT As Integer = 2         ' Bit in the lambda control status varible, when set indicate that inhibit lambda if TPS is changing too quickly.
    Public Const LAMBDA_CONTROL_ACCEL_BIT As Integer = 4         ' Bit in the lambda control status varible, when set indicate that inhibit lambda if non zero acceleration fuel correction.
    Public Const LAMBDA_CONTROL_STARTUP_BIT As Integer = 8         ' Bit in the lambda control status varible, when set indicate that inhibit lambda if engine is in start up mode.
    Public Const LAMBDA_CONTROL_CRANKING_BIT As Integer = 16        ' Bit in the lambda control status varible, when set indicate that inhibit lambda if engine is cranking.
    Public Const LAMBDA_CONTROL_FUEL_DISABLE_BIT As Integer = 32        ' Bit in the lambda control status varible, when set indicate that inhibit lambda if injectors are disabled.
    Public Const LAMBDA_CONTROL_USER_BIT As Integer = 64        ' Bit in the lambda control status varible, when set indicate that inhibit lambda if user input is greater than set point.
    Public Const LAMBDA_CONTROL_DIGITAL_INPUT_BIT As Integer = 128        ' Bit in the lambda control status varible, when set indicate that got a high input to disable lambda control.

    ''' <summary>
    ''' This set starts again at 1, so the same number stands for different conditions: 1 is
    ''' LAMBDA_CONTROL_WATER_TEMP_BIT above and SENSOR1_LOW here. Apply each set only to the status
    ''' value it belongs to. All eight fit in one byte, 255 with every bit set.
    ''' </summary>
    Public Const LAMBDA_CONTROL_SENSOR1_LOW_BIT As Integer = 1         ' Sensor is out of range low
    Public Const LAMBDA_CONTROL_SENSOR1_HIGH_BIT As Integer = 2         ' Sensor is out of range high
    Public Const LAMBDA_CONTROL_LOAD_RANGE_BIT As Integer = 4         ' Load is out of range
    Public Const LAMBDA_CONTROL_RPM_RANGE_BIT As Integer = 8         ' RPM is our of range
    Public Const LAMBDA_CONTROL_SENSOR2_LOW_BIT As Integer = 16          ' Sensor is out of range low
    Public Const LAMBDA_CONTROL_SENSOR2_HIGH_BIT As Integer = 32         ' Sensor is out of range high
    Public Const LAMBDA_CONTROL_IGNITION_BIT As Integer = 64        ' Ignition error
    Public Const LAMBDA_CONTROL_DELAY_TIME_BIT As Integer = 128        ' Delay time greater than 40 ms

    Public Const OTHER_OPEN_TIME_CLIP_BIT As Byte = 1      ' Open Time is greater than allowed value.
    ''' <summary>
    ''' Bits of the other status byte, separate from the status masks above.
    ''' </summary>
    Public Const OTHER_CHARGE_TIME_CLIP_BIT As Byte = 2      ' Charge Time is greater than allowed value.

    ' Frammed missed  counte 
    Public frameMissedCount As Single        ' Keep track of the number of missed data frames between sample intervals.

    ' Global variables used for data acquisition.
    Public dataChangedFlag As Boolean            ' Flag which is used to indicate a data acquisition update of the
    Public dataChangedFlagOld As Boolean         ' Flag which is used to indicate a data acquisition update of the
    ''' <summary>
    ''' Directory entries are UInt16, so each holds 0 to 65535.
    ''' </summary>
    Public dataAcquisitionDirectory() As UInt16       ' Directory of the data acquisition files.
    Public dataAcquisitionPage() As Byte              ' Page of the data acquisition file to store or read data starts at zero.
    Public dataAcquisitionFileNumber As Byte              ' The file number that is currently loaded into the data acquisition engine.
    Public dataAcquisitionDataExpander() As dataExpanderType     ' Function for PE data channel for displays.
    Public dataAcquisitionAnalogName() As analogNameType          ' Names for the analog sensors.
    Public dataAcquisitionAnalogOffset() As analogCalType         ' Calibration values to convert the analog input to voltage.
    Public dataAcquisitionAnalogScale() As analogCalType          ' ..
    Public dataAcquisitionAnalogRange() As Byte               ' Values indicating the analog range for this channel.
    Public dataAcquisitionFrequencyName() As analogNameType       ' Names for the frequency sensors.
    Public dataAcquisitionFrequencyScale() As analogCalType       ' Calibration values to convert the frequency input to Hz.
    Public dataAcquisitionUserChannel() As Byte               ' Values indicating the input type for this channel.
    Public dataAcquisitionUserType() As Byte               ' Values indicating how to use the channel, modify fuel, modify spark, frequency out, analog output.
    Public dataAcquisitionLambdaDisplayType As Byte            ' Display the lambda in AFR or Lambda
    Public dataAcquisitionLambdaPrimaryStochRatio As Single        ' Stochometric air to fuel ratio
    Public dataAcquisitionLambdaSecondaryStochRatio As Single        ' Stochometric air to fuel ratio
    Public dataAcquisitionUseSecondaryTables As Byte
    Public dataAcquisitionUserInputName() As analogNameType       ' Names used for output frequencies.
    Public dataAcquisitionUserInputType() As Byte               ' Values indicating if the input value is use for output frequency, input affecting spark, input affecting fuel.
    Public dataAcquisitionClosedLoopType() As Byte              ' Values indicating the type of input value 
    Public dataAcquisitionClosedLoopFlag() As Byte              ' Values indicating if closed loop should be used for this pwm.
    ''' <summary>
    ''' One Byte mask, so it covers at most eight analog channels, one per bit.
    ''' </summary>
    Public dataAcquisitionAnalogEnable As Byte             ' Mask to indicate which analog channels are enabled for the current data acquistion.
    ''' <summary>
    ''' A Byte mask for the frequency channels, eight bits at most.
    ''' </summary>
    Public dataAcquisitionFrequencyEnable As Byte             ' Mask to indicate which frequency channels are enabled for the current data acquistion.
    Public dataAcquisitionSaveList() As Byte              ' List used to link the number of data acquistion channels enabled with the actual channel numbers.
    Public dataAcquisitionPressureType As Byte              ' What type of pressure units
    Public dataAcquisitionTemperatureType As Byte              ' What type of temperature units
    Public dataAcquisitionDistanceType As Byte              ' What type of engineering units distance (cm or in)
    ''' <summary>
    ''' A Byte, so at most 255 channels can be counted.
    ''' </summary>
    Public dataAcquisitionListCount As Byte              ' Number of data acquistion channels enabled.
    Public dataAcquisitionSfmStatus As Byte              ' Status of the mirco SD Flash Memory module.
    Public dataAcquisitionSfmDevice As Byte              ' If a flash device is found to be in the system what type is it (SD=0, MMC=1, CF=2)
    Public dataAcquisitionEvent As Byte              ' Which event has been tiggered.
    ''' <summary>
    ''' A Single keeps about seven significant digits. At a value of 100000 the smallest step is
    ''' 0.0078125, so small differences between the old and current times are lost on long runs.
    ''' </summary>
    Public dataAcquisitionTimeOld As Single        ' Time of the last data acquistion
    Public dataAcquisitionTime As Single        ' Time of the current data acquistion
    ''' <summary>
    ''' The same limit applies to these counts. A Single stays exact only up to 16,777,216; past
    ''' that, adding 1 no longer changes it.
    ''' </summary>
    Public dataAcquisitionTcntOld As Single        ' Time of the last data acquistion
    Public dataAcquisitionTcnt As Single        ' Time of the current data acquistion
    ''' <summary>
    ''' UInt16 addresses cap at 65535, so no band can start or end beyond it.
    ''' </summary>
    Public dataAcquisitionFileStart() As UInt16       ' Start address of the band of files.
    Public dataAcquisitionFileEnd() As UInt16       ' End address of the band of files.
    Public dataAcquisitionChannelsChangedFlag As Boolean        ' Variable to indicate that the ADC channels have been changed.


    Public manualStartEnableFlag As Boolean         ' Flag used to indicated that manual start is active or not
    Public manualStartFlag As Boolean         ' Flag used to indicate if the starter is on or off.

    ' Global variable and constant used for data acquisition and real time plotting.
    Public Const MAX_RPM As Integer = 30000     ' Maximum RPM to be used for data acquisition.
    Public ONLINE_COLOR As Drawing.Color        ' Color used for zooming in and out.
    Public OFFLINE_COLOR As Drawing.Color       ' Color used for showing the state of data acquisition.
    Public DISABLE_COLOR As Drawing.Color       ' Color used for hiding seems when displaying the 3d plot of the data.

    ' Setup for the zooming and rotation of the 3d Fuel plot.
    Public zoomAxisFuel As Single
    Public zoomFrameFuel As Single
    Public xRotationAngleFuel As Single
    Public yRotationAngleFuel As Single
    Public zRotationAngleFuel As Single
    Public showMarkerFlagFuel As Boolean

    ' Setup for the zooming and rotation of the 3d Ignition plot.
    Public zoomAxisIgnition As Single
    Public zoomFrameIgnition As Single
    Public xRotationAngleIgnition As Single
    Public yRotationAngleIgnition As Single
    Public zRotationAngleIgnition As Single
    Public showMarkerFlagIgnition As Boolean

    ' Setup for the zooming and rotation of the Desired Lambda plot.
    Public zoomAxisLambdaDesired As Single
    Public zoomFrameLambdaDesired As Single
    Public xRotationAngleLambdaDesired As Single
    Public yRotationAngleLambdaDesired As Single
    Public zRotationAngleLambdaDesired As Single
    Public showMarkerFlagLambdaDesired As Boolean

    ' Setup for the zooming and rotation of the Lambda Correction plot.
    Public zoomAxisLambdaCorrection As Single
    Public zoomFrameLambdaCorrection As Single
    Public xRotationAngleLambdaCorrection As Single
    Public yRotationAngleLambdaCorrection As Single
    Public zRotationAngleLambdaCorrection As Single
    Public showMarkerFlagLambdaCorrection As Boolean

    ' Setup for the zooming and rotation of the Graph plot.
    Public zoomAxisGraph As Single
    Public zoomFrameGraph As Single
    Public xRotationAngleGraph As Single
    Public yRotationAngleGraph As Single
    Public zRotationAngleGraph As Single

    ' Version numbers for the P1 and P2 software.
    Public p1VersionMajor As Byte             ' P1 version number for major.
    Public p1VersionMinor As Byte             ' P2 version number for minor.
    Public p1VersionBuild As Byte             ' P1 version number for build.
    Public p1VersionBuildSub As Byte             ' P2 version number for build sub your first beta, then bug fix.
    Public p2VersionMajor As Byte             ' P2 version number for major.
    Public p2VersionMinor As Byte             ' P2 version number for minor.
    Public p2VersionBuild As Byte             ' P2 version number for major.
    Public p2VersionBuildSub As Byte             ' P2 version number for build sub (0 is your first beta, then bug fix).
    Public p1BootVersionMajor As Byte             ' Boot version number for major.
    ''' <summary>
    ''' Version parts are Bytes, so each one runs from 0 to 255.
    ''' </summary>
    Public p1BootVersionMinor As Byte             ' Boot version number for minor.
    Public p1BootVersionBuild As Byte             ' Boot version number for build.
    Public etcVersionMajor As Byte             ' P2 version number for major.
    Public etcVersionMinor As Byte             ' P2 version number for minor.
    Public etcVersionBuild As Byte             ' P2 version number for major.
    Public etcVersionBuildSub As Byte             ' P2 version number for build sub (0 is your first beta, then bug fix).
    Public vvcVersionMajor As Byte             ' P2 version number for major.
    Public vvcVersionMinor As Byte             ' P2 version number for minor.
    Public vvcVersionBuild As Byte             ' P2 version number for major.
    Public vvcVersionBuildSub As Byte             ' P2 version number for build sub (0 is your first beta, then bug fix).
    Public p1VersionString As String            ' Version string for the label with build minor and point.
    Public p2VersionString As String            ' Version string for the label with build minor and point.
    Public p1BootVersionString As String            ' Boot version string for the label with build minor and point.
    Public etcVersionString As String            ' Version string for the label with build minor and point.
    Public vvcVersionString As String            ' Version string for the label with build minor and point.


    ' Global variables used for display on multiple windows.
    Public realTimePlotChannel() As Int16                 ' Holds the channel number for real time data acquisition and realtime plot form
    Public realTimePlotMax() As Single        ' Hold the Max values for the analog sensors.
    Public realTimePlotMin() As Single        ' Hold the Min values for the analog sensors.

    ' Flag for configuring the ECU.
    Public bootLoadModeFlag As Boolean      ' Software is in boot load mode (Can not change to other modes).
    Public etcBootLoadModeFlag As Boolean      ' Software is in boot load mode (Can not change to other modes).
    Public etcFoundFlag As Boolean
    Public vvcBootLoadModeFlag As Boolean      ' Software is in boot load mode (Can not change to other modes).
    Public vvcFoundFlag As Boolean
    Public incorrectVersionModeFlag As Boolean

    ' Text for the MAC Address and IP Address.
    Public myMacAddressNoDashes As String       ' MAC address stored as a string with no dashes; it is only valid stored this. way.
    ''' <summary>
    ''' The dashed form of myMacAddressNoDashes. A MAC address has six bytes, written as 12 hex
    ''' digits without dashes or as 17 characters with the five dashes.
    ''' </summary>
    Public myMacAddress As String           ' MAC address with dashes for the display on the setup screen.
    Public myIpAddress As String            ' IP address for this monitor.

    ' Image Index for tach image type.
    Public tachImageIndex As Short

    ' Boolean to for using either the help file or the start up screen.
    Public useHelpFileFlag As Boolean

    ' Trace variables for the fuel and ignition factos forms.
    Public frmFuelFactorsIndex As Short
    Public frmIgnitionFactorsIndex As Short

    ' Global array used for the temperature conversion (-40 to 120 Deg C) Kelvin * 10.
    Public temperatureArray() As Short

    ' Color for the traces in fuel and ignition tables.
    Public FuelFormsBackGroundColor As Color        ' Background color of fuel tables.
    Public IgnitionFormsBackGroundColor As Color        ' Background color of ignition tables.
    Public FuelTracerColor As Color        ' Tracer color used in the fuel forms.
    Public IgnitionTracerColor As Color        ' Tracer color used in the ignition forms.
    Public DesiredLambdaTracerColor As Color        ' Tracer color used in the ignition forms.
    Public FuelTracerEnable As Boolean      ' Flag which indicates to turn the trace on and off in the fuel tables.
    Public IgnitionTracerEnable As Boolean      ' Flag which indicates to turn the trace on and off in the ignition tables.
    Public DesiredLambdaTracerEnable As Boolean      ' Flag which indicates to turn the trace on and off in the Desired Lambda tables.

    ' Set the gradient amount for the FAST motor.
    Public fuelGradient As myGradientStruct
    Public ignitionGradient As myGradientStruct
    Public desiredLambdaGradient As myGradientStruct

    ' Flags for the reformatting the fuel and ignition tables.
    Public Const GRADIENT_TYPE_MAGNITUDE As Byte = 0            ' Gradient geager type on the u/d graph.

    ' Tracer types used for drawing the tables
    Public Const TRACER_TYPE_REAL_TIME As Byte = 0
    Public Const TRACER_TYPE_AFR As Byte = 1
    Public Const TRACER_TYPE_DRIVE_2_TUNE As Byte = 2

    ' Global variable for the configuration error string.
    Public configErrorString As String
    Public configErrorStringOld As String

    ' Flag used to indicate that the secondary tables should be used.
    Public usingSecondaryTablesFlag As Boolean

    ''' <summary>
    ''' The only swap action code declared here.
    ''' </summary>
    Public Const SWAPPED_ARRAY_ACTION_SWAP As Integer = 1      ' Flag to indicate to swap the array back to the original array.

    ' The number of injectors and coils in the system is either 2 or 4.
    Public numberOfCoilsAndInjectors As Integer

    ' Status of the ECU
    Public realTimeDataCounter As Byte

    ' Wait for the response from the ECU.
    Public waitingOnRealTimeDataFlag As Boolean

    ' Basic mode flag
    Public basicModeFlag As Boolean

    ' Create a global variable for the password.
    Public getPasswordText As String

    ' OK to check for errors.
    Public okToCheckForErrorsFlag As Boolean

    ' IP host information.
    Public myIPHost As IPHostEntry

    ' Structure for storing the undo information for the fuel array.
    Public undoFuelArrayCounter As Byte
    Public undoFuelArrayFlag() As Boolean
    ''' <summary>
    ''' Byte cells, so each saved table value must fit in 0 to 255.
    ''' </summary>
    Public undoFuelArray(,,) As Byte

    ' Structure for storing the undo information for the igntion array.
    Public undoIgnitionArrayCounter As Byte
    Public undoIgnitionArrayFlag() As Boolean
    Public undoIgnitionArray(,,) As Byte

    ' Structure for storing the undo information for the Lambda Array array.
    Public undoLambdaArrayCounter As Byte
    Public undoLambdaArrayFlag() As Boolean
    Public undoLambdaArray(,,) As Byte

    ' Global variables for computing the most and least lean areas of the engine.
    Public lambdaArray(,) As Single
    Public lambdaArrayTotal(,) As Single
    Public lambdaArrayCounts(,) As Long
    Public lambdaArrayFactor(,) As Single

    ' Global variable to display the status of the Map (Fuel).
    Public fuelStatusString As String
    Public fuelStatusBackColor As Color
    Public fuelStatusForeColor As Color
    Public fuelStatusDisplayFlag As Boolean

    ' Flag which indicates that the config file contains an error.
    Public configFileErrorFlag As Boolean

    ' From Microsoft: If the set bDrawing parameter is nonzero, the content of the client area is 
    ' allowed to be drawn on screen; otherwise, it is not. While an application is making updates to 
    ' client area, it should set bDrawing to FALSE so that the target window is not updated on the
    ' screen. After the application has completed its updates, set bDrawing to TRUE and cause the 
    ' updated window to be repainted.
    ' Windows 95/98/Me: WM_SETREDRAW marks the client area of the target window as valid, regardless
    ' of the state of bDrawing, if the target window does not have the WS_CLIPCHILDREN window style.
    ' To prevent this from happening, before WM_SETREDRAW is sent, the window's parent window should be
    ' made temporarily invisible; this can be done by calling SetWindowPos with 
    ' uFlags = SWP_HIDEWINDOW | SWP_NOZORDER | SWP_NOMOVE | SWP_NOSIZE | SWP_DEFERERASE.
    ' After the message, reverse the process by calling SetWindowPos with 
    ' uFlags = SWP_SHOWWINDOW | SWP_DEFERERASE | SWP_NOZORDER | SWP_NOMOVE | SWP_NOSIZE .
    Public Const WM_SETREDRAW As Integer = 11

End Module
