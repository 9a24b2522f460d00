Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Partial Module frmGlobal
    ''' <summary>
    ''' Every member of a Module is shared, so each value here exists once per process. A change
    ''' made by any form is seen by all the others.
    ''' </summary>
    Public Const versionMajor As Integer = 4 'current version
    Public Const versionMinor As Integer = 0
    Public Const versionBuild As Integer = 13
    Public Const versionBuildSub As Integer = 0
    Public singleProcessorFlag As Boolean
    Public Const MONITOR_MODE_FILE_NAME As String = "quateTra.mm"
    Public helpFileExists As Boolean
    'Constant Definitions
    Public Const PI As Double = 3.14159
    'define the version of PED files saved and loaded
    Public Const PED_FILE_VERSION_MAJOR As Integer = 5
    Public Const PED_FILE_VERSION_MINOR As Integer = 4
    ''' <summary>
    ''' Index for a 5.x file version is its minor number plus 1 (5.3 is 4), and 0 stays reserved for
    ''' an unknown version. PED_FILE_VERSION_MAJOR and MINOR give 5.4, which has no index constant
    ''' here.
    ''' </summary>
    Public Const PED_FILE_VERSION_UNKNOWN As Integer = 0  'dash5 or prior
    Public Const PED_FILE_VERSION_5_0 As Integer = 1
    Public Const PED_FILE_VERSION_5_1 As Integer = 2
    Public Const PED_FILE_VERSION_5_2 As Integer = 3
    Public Const PED_FILE_VERSION_5_3 As Integer = 4  'first file version with sign bytes
    'secret codes for features 
    Public superUserFlag As Boolean
    Public experimentalUserFlag As Boolean
    Public uavUserFlag As Boolean
    Public launchControlEnableFlag As Boolean
    Public tractionControlEnableFlag As Boolean
    Public pwmClosedLoopEnableFlag As Boolean
    Public antiLagControlEnableFlag As Boolean
    Public monitorModeFlag As Byte
    Public Const MONITOR_MODE_PE As Integer = 0
    Public Const MONITOR_MODE_TORTEVIK As Integer = 1
    Public Const MONITOR_MODE_FENMEDOR As Integer = 2
    Public Const MONITOR_MODE_PRIVOTRO As Integer = 3
    'Define Array Index Limits
    Public arrayData As arrayDataType
    Public realTimeData As RealTimeDataType
    Public realTimeLambda As realTimeLambdaType
    Public engineData As engineDataType
    'reference array cell
    'daughter board ID
    Public daughterBoardID As Byte
    'Define Daughter board ID bytes
    ' ignition only add daughter board special operations
    Public ignitionOnlyFlag As Boolean
    'myFeatures flag and table array
    Public myFeaturesIndex As Byte
    Public myFeatures() As featureStruct

    'priming fuel types
    'Define TPS Input Types
    ''' <summary>
    ''' 0 means no sensor and 1 a user-defined sensor. The named sensor types run from 2 to 10.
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
    ''' <summary>
    ''' NONE and DEFAULT take 0 and 1, so user channel n is n + 1, e.g. USER_8 = 9.
    ''' </summary>
    Public Const TEMP_SENSOR_CHANNEL_NONE As Integer = 0
    Public Const TEMP_SENSOR_CHANNEL_DEFAULT As Integer = 1
    Public Const TEMP_SENSOR_CHANNEL_USER_1 As Integer = 2
    Public Const TEMP_SENSOR_CHANNEL_USER_2 As Integer = 3
    Public Const TEMP_SENSOR_CHANNEL_USER_3 As Integer = 4
    Public Const TEMP_SENSOR_CHANNEL_USER_4 As Integer = 5
    Public Const TEMP_SENSOR_CHANNEL_USER_5 As Integer = 6
    Public Const TEMP_SENSOR_CHANNEL_USER_6 As Integer = 7
    Public Const TEMP_SENSOR_CHANNEL_USER_7 As Integer = 8
    Public Const TEMP_SENSOR_CHANNEL_USER_8 As Integer = 9
    'Define trigger and sync types
    ''' <summary>
    ''' Sync numbering keeps 0 for NOT_USED, so two-wire and Hall are one higher than the trigger
    ''' values below: Hall is 1 as a trigger sensor and 2 as a sync sensor. The trigger list has no
    ''' "not used" value, so 0 there is two-wire.
    ''' </summary>
    Public Const SYNC_SENSOR_NOT_USED As Integer = 0
    Public Const SYNC_SENSOR_TWO_WIRE As Integer = 1
    Public Const SYNC_SENSOR_HALL As Integer = 2
    Public Const SYNC_SENSOR_OPPOSITE As Integer = 3
    Public Const SYNC_SENSOR_PULSE_2_SYNC As Integer = 4
    Public Const TRIGGER_SENSOR_TWO_WIRE As Integer = 0
    Public Const TRIGGER_SENSOR_HALL As Integer = 1
    'define thermistor array indexes
    Public Const AIR_TEMP_SENSOR_ARRAY_NUMBER As Integer = 0
    Public Const WATER_TEMP_SENSOR_ARRAY_NUMBER As Integer = 1
    Public Const USER_1_TEMP_SENSOR_ARRAY_NUMBER As Integer = 2
    Public Const USER_2_TEMP_SENSOR_ARRAY_NUMBER As Integer = 3
    Public thermistorCalIndex As Byte
    'Cylinder types
    'Pulse 2 Sync Analog input channels
    ''' <summary>
    ''' MAP takes 0 here, so there is no "none" choice, and analog channel n has value n.
    ''' </summary>
    Public Const PULSE_2_SYNC_CHANNEL_MAP As Integer = 0
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_1 As Integer = 1
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_2 As Integer = 2
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_3 As Integer = 3
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_4 As Integer = 4
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_5 As Integer = 5
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_6 As Integer = 6
    Public Const PULSE_2_SYNC_CHANNEL_ANALOG_7 As Integer = 7
    'Trigger wheel types
    Public CRANK_WHEEL_TYPE_24_2_2
    'define sync pulses arrays
    'fuel system types
    'ignition system types
    'system distance Types
    Public Const DISTANCE_TYPE_IN As Integer = 0
    Public Const DISTANCE_TYPE_CM As Integer = 1
    'System Temperature Types
    Public Const TEMPERATURE_TYPE_F As Integer = 0
    Public Const TEMPERATURE_TYPE_C As Integer = 1
    'System Pressure Types
    Public Const PRESSURE_TYPE_PSI As Integer = 0
    Public Const PRESSURE_TYPE_KPA As Integer = 1
    'lamda display types
    Public Const DISPLAY_LAMBDA As Integer = 0
    Public Const DISPLAY_AFR As Integer = 1
    'digital input types
    'digital and analogfilter types
    'analog input types
    'charge meethod control modes
    'lambda sensor types
    'lambda channel types
    'pwm frequency array
    'barometer channel types
    ''' <summary>
    ''' NONE is 0 and MAP is 1, so analog channel n is n + 1 (ANALOG_5 = 6) and digital channel n is
    ''' n + 9 (DIGITAL_3 = 12).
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
    'Lambda Channel Types
    Public Const LAMBDA_CHANNEL_NONE As Integer = 0
    Public Const LAMBDA_CHANNEL_ANALOG_1 As Integer = 1
    Public Const LAMBDA_CHANNEL_ANALOG_2 As Integer = 2
    Public Const LAMBDA_CHANNEL_ANALOG_3 As Integer = 3
    Public Const LAMBDA_CHANNEL_ANALOG_4 As Integer = 4
    Public Const LAMBDA_CHANNEL_ANALOG_5 As Integer = 5
    Public Const LAMBDA_CHANNEL_ANALOG_6 As Integer = 6
    Public Const LAMBDA_CHANNEL_ANALOG_7 As Integer = 7
    'units strings
    Public Const UNIT_TIME_SEC As String = " s"
    Public Const UNIT_TIME_MSEC As String = " ms"
    Public Const UNIT_PECENT As String = " %"
    Public Const UNIT_PERCENT_PER_TIME As String = " %/s"
    'map sensor types
    'maf sensor types
    'maf sensor channels
    'analog channel ranges
    Public Const ANALOG_CHANNEL_RANGE_4 As Integer = 0
    Public Const ANALOG_CHANNEL_RANGE_8 As Integer = 1
    Public Const ANALOG_CHANNEL_RANGE_16 As Integer = 2
    Public Const ANALOG_CHANNEL_RANGE_32 As Integer = 3
    Public Const ANALOG_CHANNEL_RANGE_64 As Integer = 4
    Public Const ANALOG_CHANNEL_RANGE_128 As Integer = 5
    Public Const ANALOG_CHANNEL_RANGE_256 As Integer = 6
    Public Const ANALOG_CHANNEL_RANGE_512 As Integer = 7
    Public Const ANALOG_CHANNEL_RANGE_1024 As Integer = 8
    Public Const ANALOG_CHANNEL_RANGE_2048 As Integer = 9
    Public Const ANALOG_CHANNEL_RANGE_4096 As Integer = 10
    'analog channel filter ranges
    Public Const ANALOG_CHANNEL_RANGE_4_PM As Integer = 11
    Public Const ANALOG_CHANNEL_RANGE_8_PM As Integer = 12
    Public Const ANALOG_CHANNEL_RANGE_16_PM As Integer = 13
    Public Const ANALOG_CHANNEL_RANGE_32_PM As Integer = 14
    Public Const ANALOG_CHANNEL_RANGE_64_PM As Integer = 15
    Public Const ANALOG_CHANNEL_RANGE_128_PM As Integer = 16
    Public Const ANALOG_CHANNEL_RANGE_256_PM As Integer = 17
    Public Const ANALOG_CHANNEL_RANGE_512_PM As Integer = 18
    Public Const ANALOG_CHANNEL_RANGE_1024_PM As Integer = 19
    Public Const ANALOG_CHANNEL_RANGE_2048_PM As Integer = 20
    Public Const ANALOG_CHANNEL_RANGE_4096_PM As Integer = 21
    ' trigger filter types
    'engine types
    Public Const ENGINE_TYPE_EVEN As Integer = 0
    Public Const ENGINE_TYPE_ODD As Integer = 1
    Public Const ENGINE_TYPE_TWO_STROKE As Integer = 2
    'analog cut types
    Public Const ANALOG_CUT_TYPE_OFF As Integer = 0
    Public Const ANALOG_CUT_TYPE_FUEL As Integer = 1
    Public Const ANALOG_CUT_TYPE_IGNITION As Integer = 2
    Public Const ANALOG_CUT_TYPE_FUEL_AND_IGNITION As Integer = 3
    Public Const ANALOG_CUT_TYPE_FUEL_PUMP As Integer = 4
    Public Const ANALOG_CUT_TYPE_FUEL_AND_IGNITION_AND_FUEL_PUMP As Integer = 5
    'analog cut channels
    Public Const ANALOG_CUT_CHANNEL_NONE As Integer = 0
    Public Const ANALOG_CUT_CHANNEL_ANALOG_1 As Integer = 1
    Public Const ANALOG_CUT_CHANNEL_ANALOG_2 As Integer = 2
    Public Const ANALOG_CUT_CHANNEL_ANALOG_3 As Integer = 3
    Public Const ANALOG_CUT_CHANNEL_ANALOG_4 As Integer = 4
    Public Const ANALOG_CUT_CHANNEL_ANALOG_5 As Integer = 5
    Public Const ANALOG_CUT_CHANNEL_ANALOG_6 As Integer = 6
    Public Const ANALOG_CUT_CHANNEL_ANALOG_7 As Integer = 7
    Public Const ANALOG_CUT_CHANNEL_ANALOG_8 As Integer = 8
    Public Const ANALOG_CUT_CHANNEL_AIR_TEMP As Integer = 9
    Public Const ANALOG_CUT_CHANNEL_WATER_TEMP As Integer = 10
    Public Const ANALOG_CUT_CHANNEL_USER_1_TEMP As Integer = 11
    Public Const ANALOG_CUT_CHANNEL_USER_2_TEMP As Integer = 12
    Public Const ANALOG_CUT_CHANNEL_FREQ_1 As Integer = 13
    Public Const ANALOG_CUT_CHANNEL_FREQ_2 As Integer = 14
    Public Const ANALOG_CUT_CHANNEL_FREQ_3 As Integer = 15
    Public Const ANALOG_CUT_CHANNEL_FREQ_4 As Integer = 16
    'digital output types
    'digital input types
    'analog input types
    'pwm types
    'pwmclosed loop types
    'pwm arm types
    'pwm state strings
    'pwmDirection arr   ay
    'oil injection output pins 
    'iac types
    'close Direction options
    'iacTempType options
    'iacLoadType
    'iacMode 
    'iac power level
    'iac stepperRate
    'iac disable channel
    'iac reset home channel 
    'iacRangeExtender options
    'startingTemp Options 
    'accelerator temp Options 
    'lambda temp Options 
    '
    ' define LSB location in range arrays for analog inputs for ranges array.
    ' low byte low nibble = 0, low byte high nibble = 1,
    ' high byte low nibble = 2, high byte high nible = 3
    ' actual ranges packed into a nibble, 5 = 0-5V, 3 3.3V, 1 is 1.024V etc.
    '
    '
    '
    ' user input types
    '
    '
    'Info light Types 
    Public Const INFO_LIGHT_INJECTOR_OC As Integer = 0
    Public Const INFO_LIGHT_COIL_OC As Integer = 1
    Public Const INFO_LIGHT_DIGITAL_OC As Integer = 2
    Public Const INFO_LIGHT_AIR_RANGE As Integer = 3
    Public Const INFO_LIGHT_WATER_RANGE As Integer = 4
    Public Const INFO_LIGHT_TPS_RANGE As Integer = 5
    Public Const INFO_LIGHT_MAP_RANGE As Integer = 6
    Public Const INFO_LIGHT_BAROMETER_RANGE As Integer = 7
    Public Const INFO_LIGHT_DATA_ACQ_RUNNING As Integer = 8
    'table Read and Save types
    Public Const READ_ALL_DATA As Integer = 0
    Public Const READ_FUEL_TABLE_ONLY As Integer = 1
    Public Const READ_IGNITION_TABLE_ONLY As Integer = 2
    Public Const READ_DESIRED_LAMBDA_TABLE_ONLY As Integer = 3
    'file types
    Public Const FILE_TYPE_ALL_DATA As Integer = 0
    Public Const FILE_TYPE_FUEL_TABLE_ONLY As Integer = 1
    Public Const FILE_TYPE_IGNITION_TABLE_ONLY As Integer = 2
    Public Const FILE_TYPE_DESIRED_LAMBDA_TABLE_ONLY As Integer = 3
    'temp compensation constants
    Public Const AIR_TEMP_COMP_FUEL As Integer = 0
    Public Const WATER_TEMP_COMP_FUEL As Integer = 1
    Public Const AIR_TEMP_COMP_IGNITION As Integer = 2
    Public Const WATER_TEMP_COMP_IGNITION As Integer = 3
    Public Const MAP_COMP_FUEL = 0
    Public Const BARO_COMP_FUEL = 1
    ' knock analog channels
    ''' <summary>
    ''' Analog knock channel n has value n, and 0 means not used.
    ''' </summary>
    Public Const KNOCK_CHANNEL_NOT_USED As Integer = 0
    Public Const KNOCK_CHANNEL_ANALOG_1 As Integer = 1
    Public Const KNOCK_CHANNEL_ANALOG_2 As Integer = 2
    Public Const KNOCK_CHANNEL_ANALOG_3 As Integer = 3
    Public Const KNOCK_CHANNEL_ANALOG_4 As Integer = 4
    Public Const KNOCK_CHANNEL_ANALOG_5 As Integer = 5
    Public Const KNOCK_CHANNEL_ANALOG_6 As Integer = 6
    Public Const KNOCK_CHANNEL_ANALOG_7 As Integer = 7
    Public Const KNOCK_CHANNEL_ANALOG_8 As Integer = 8
    ' knock digital channels
    ''' <summary>
    ''' Digital knock channels start at 0 and have no "not used" entry, so 0 selects digital 1 and
    ''' digital n is n - 1 (DIGITAL_10 = 9).
    ''' </summary>
    Public Const KNOCK_CHANNEL_DIGITAL_1 As Integer = 0
    Public Const KNOCK_CHANNEL_DIGITAL_2 As Integer = 1
    Public Const KNOCK_CHANNEL_DIGITAL_3 As Integer = 2
    Public Const KNOCK_CHANNEL_DIGITAL_4 As Integer = 3
    Public Const KNOCK_CHANNEL_DIGITAL_5 As Integer = 4
    Public Const KNOCK_CHANNEL_DIGITAL_6 As Integer = 5
    Public Const KNOCK_CHANNEL_DIGITAL_7 As Integer = 6
    Public Const KNOCK_CHANNEL_DIGITAL_8 As Integer = 7
    Public Const KNOCK_CHANNEL_DIGITAL_9 As Integer = 8
    Public Const KNOCK_CHANNEL_DIGITAL_10 As Integer = 9
    ' launch control constants 
    ' anti-lag fueling and ignition constants
    '
    ' traction control constants 
    '
    ' Speed limit channel names and type array
    ' Speed Limit frequency channel arrays
    ' Electronic Throttle Control Sensor Types
    ' ETC PWM Channel types
    ' ETC driver status channel types
    '
    'CAN BUS
    '
    ' Define Password array indexes
    Public Const PW_SETUP_ENGINE As Integer = 0
    ' define etc modes 
    ' define cylinder compensation types
    ' define datat acquistion start conditions
    ' Define ethernet time outs
    Public ethernetTimeOutValue As Integer
    'tables
    'table Title Names
    Public Const FUEL_TABLE_TITLE_STRING As String = "Fuel Table (ms)"
    Public Const IGNITION_TABLE_TITLE_STRING As String = "Ignition Table (deg)"
    Public Const DESIRED_LAMBDA_TABLE_TITLE_STRING As String = "Desired Lambda Table"
    Public Const DESIRED_LAMBDA_AFR_STRING As String = "Units AFR"
    Public Const DESIRED_LAMBDA_LAMBDA_STRING As String = "Units Lambda"
    'load Type Names
    Public Const LOAD_TYPE_MAP_PSI_STRING As String = "MAP Psi"
    Public Const LOAD_TYPE_MAP_KPA_STRING As String = "MAP Kpa"
    Public Const LOAD_TYPE_TPS_STRING As String = "TPS Percent"
    Public Const LOAD_TYPE_MAF_STRING As String = "MAF LOAD g/rev"
    '
    'port defines
    '
    Public Const PORT_LOCAL As Integer = 2
    Public Const PORT_NETWORK As Integer = 1
    Public Const PORT_NOT_DEFINED As Integer = 0
    '
    ' board ID constants
    '
    Public boardId As Byte 'one byte
    ''' <summary>
    ''' Board revisions are not in step with these numbers. REV_2 takes 10 out of order, so REV_3 to
    ''' REV_11 are the revision minus 2 (REV_9 = 7) and REV_12 to REV_15 are the revision minus 1
    ''' (REV_14 = 13). A new revision needs a value that REV_2 does not already use.
    ''' </summary>
    Public Const BOARD_ID_FAILURE As Integer = 0
    Public Const BOARD_ID_REV_3 As Integer = 1
    Public Const BOARD_ID_REV_4 As Integer = 2
    Public Const BOARD_ID_REV_5 As Integer = 3
    Public Const BOARD_ID_REV_2 As Integer = 10 ' this board doesn't exist has the same as REV_3
    Public Const BOARD_ID_REV_6 As Integer = 4
    Public Const BOARD_ID_REV_7 As Integer = 5
    Public Const BOARD_ID_REV_8 As Integer = 6
    Public Const BOARD_ID_REV_9 As Integer = 7
    Public Const BOARD_ID_REV_10 As Integer = 8
    Public Const BOARD_ID_REV_11 As Integer = 9
    Public Const BOARD_ID_REV_12 As Integer = 11 ' no how does the third bit work
    Public Const BOARD_ID_REV_13 As Integer = 12
    Public Const BOARD_ID_REV_14 As Integer = 13
    Public Const BOARD_ID_REV_15 As Integer = 14
    ' model config constants
    Public Const MODEL_CONFIG_NOT_SPECIFIED As Integer = 0
    ''' <summary>
    ''' 0 means no model is specified; named models run from 1 to 5.
    ''' </summary>
    Public Const MODEL_CONFIG_YFZ450 As Integer = 1
    Public Const MODEL_CONFIG_KFX450 As Integer = 2
    Public Const MODEL_CONFIG_LTR450 As Integer = 3
    Public Const MODEL_CONFIG_DS450 As Integer = 4
    Public Const MODEL_CONFIG_YFM700R As Integer = 5
    'hardware ID Constants
    Public hardwareId As Byte
    Public Const HARDWARE_ID_STANDARD As Integer = 0
    Public Const HARDWARE_ID_ONE_CYLINDER_SPECIAL As Integer = 1
    Public Const HARDWARE_ID_ONE_CYLINDER As Integer = 2
    Public Const HARDWARE_ID_TWO_CYLINDER As Integer = 3
    Public Const HARDWARE_ID_TWO_CYLINDER_SPECIAL As Integer = 4
    Public Const HARDWARE_ID_SMART_COIL As Integer = 5
    Public Const HARDWARE_ID_SPECIAL As Integer = 15
    Public Const HARDWARE_ID_UAV As Integer = 16
    ''' <summary>
    ''' OFFLINE uses 255, the largest value the Byte hardwareId can hold. Values 6 to 14 have no
    ''' name here.
    ''' </summary>
    Public Const HARDWARE_ID_OFFLINE As Integer = 255
    'model specific setup definitions
    'bit def in model specific setup word
    Public Const MODEL_SPECIFIC_SETUP_STARTER As Integer = 1
    Public Const MODEL_SPECIFIC_SETUP_CLUTCH As Integer = 2
    Public Const MODEL_SPECIFIC_SETUP_TILT As Integer = 4
    Public Const MODEL_SPECIFIC_SETUP_FUEL_PUMP As Integer = 8
    Public Const MODEL_SPECIFIC_SETUP_REVERSE_LIMIT As Integer = 16
    Public Const MODEL_SPECIFIC_SETUP_FUEL_SENDER As Integer = 32
    Public Const MODEL_SPECIFIC_SETUP_TBD_1 As Integer = 64
    Public Const MODEL_SPECIFIC_SETUP_TBD_2 As Integer = 128
    '
    ' data expander settings
    '
    Public smartAddFlag As Boolean  'used to detect the smart connector
    '
    Public myIpPort As Byte
    '
    Public diagnosticDigitalOutputOnTime As UInt16
    ''' <summary>
    ''' Short is signed, so a fixed advance can be negative; its range is -32768 to 32767.
    ''' </summary>
    Public diagnosticFixedAdvance As Short
    Public diagnosticFixedAdvanceEnable As Byte
    Public diagnosticDisableInjector As Byte
    Public diagnosticDisableCoil As Byte
    Public diagnosticFireInjector As Byte
    Public diagnosticFireCoil As Byte
    Public diagnosticFireDigital1 As Byte
    Public diagnosticFireDigital2 As Byte
    Public diagnosticFireDigital1Override As Byte
    Public diagnosticFireDigital2Override As Byte
    Public overrideCheckStatusFlag As Boolean
    '
    ' input and output diagnostics
    '
    Public foreColorLabel As System.Drawing.Color
    Public backColorLabel As System.Drawing.Color
    Public foreColorData As System.Drawing.Color
    Public backColorData As System.Drawing.Color
    Public foreColorDataError As System.Drawing.Color
    Public backColorDataError As System.Drawing.Color
    Public foreColorDataWarning As System.Drawing.Color
    Public backColorDataWarning As System.Drawing.Color
    Public foreColorDataInfo As System.Drawing.Color
    Public backColorDataInfo As System.Drawing.Color
    '
    ' 3d plot fields
    '
    '
    ' form settings and constants
    '
    'NOTE this constant MUST be changed when forms are added or removed
    '
    Public Const NUMBER_OF_WINDOWS As Integer = 89
    ' note the values are the windowWithFocus indexes 
    Public Const frmMainWindowNumber As Integer = 0
    Public Const frmFuelWindowNumber As Integer = 1
    Public Const frmIgnitionWindowNumber As Integer = 2
    Public Const frmDataWindowNumber As Integer = 3
    Public Const frmSetupWindowNumber As Integer = 4
    Public Const frm3dFuelPlotWindowNumber As Integer = 5
    Public Const frm3dIgnitionPlotWindowNumber As Integer = 6
    Public Const frmOutputDiagnosticsWindowNumber As Integer = 7
    Public Const frmTriggerDiagnosticsWindowNumber As Integer = 8
    Public Const frmCompWindowNumber As Integer = 9
    Public Const frmAccelWindowNumber As Integer = 10
    Public Const frmCylinderIgnitionWindowNumber As Integer = 11
    Public Const frmLightWindowNumber As Integer = 12
    Public Const frmDigitalInputWindowNumber As Integer = 13
    Public Const frmDigitalOutputWindowNumber As Integer = 14
    Public Const frmTablesWindowNumber As Integer = 15
    Public Const frmFuelFactorsWindowNumber As Integer = 16
    Public Const frmIgnitionFactorsWindowNumber As Integer = 17
    Public Const frmStatusWindowNumber As Integer = 18
    Public Const frmDesiredLambdaWindowNumber As Integer = 19
    Public Const frmSystemColorsWindowNumber As Integer = 20
    Public Const frmDataAcquisitionWindowNumber As Integer = 21
    Public Const frmInputDiagnosticsWindowNumber As Integer = 22
    Public Const frmIacWindowNumber As Integer = 23
    Public Const frmYfzWindowNumber As Integer = 24
    Public Const frmLambdaWindowNumber As Integer = 25
    Public Const frmRealTimePlotWindowNumber As Integer = 26
    Public Const frmLambdaArrayWindowNumber As Integer = 27
    Public Const frm3dLambdaDesiredWindowNumber As Integer = 28
    Public Const frm3dLambdaCorrectionWindowNumber As Integer = 29
    Public Const frmDataAcquisitionChannelWindowNumber As Integer = 30
    Public Const frmBrowserHelpFileWindowNumber As Integer = 31
    Public Const frmSensorWindowNUmber As Integer = 32
    Public Const frmDataUserWindowNumber As Integer = 33
    Public Const frmDataAcquisitionSetupWindowNumber As Integer = 34
    Public Const frmPeakAndHoldWindowNumber As Integer = 35
    Public Const frmBasicWindowNumber As Integer = 36
    ''' <summary>
    ''' PWM window n is 37 + n (frmPwm5 = 42). The user windows follow the same pattern as 60 + n
    ''' and the display windows as 72 + n.
    ''' </summary>
    Public Const frmPwm0WindowNumber As Integer = 37
    Public Const frmPwm1WindowNumber As Integer = 38
    Public Const frmPwm2WindowNumber As Integer = 39
    Public Const frmPwm3WindowNumber As Integer = 40
    Public Const frmPwm4WindowNumber As Integer = 41
    Public Const frmPwm5WindowNumber As Integer = 42
    Public Const frmPwm6WindowNumber As Integer = 43
    Public Const frmPwm7WindowNumber As Integer = 44
    Public Const frmNotesWindowNumber As Integer = 45
    Public Const frmCompA0WindowNumber As Integer = 46
    Public Const frmCompA1WindowNumber As Integer = 47
    Public Const frmCompA2WindowNumber As Integer = 48
    Public Const frmCompA3WindowNumber As Integer = 49
    Public Const frmFuelAngleWindowNumber As Integer = 50
    Public Const frmBrowserWireDiagramWindowNumber As Integer = 51
    Public Const frmAnalog1WindowNumber As Integer = 52
    Public Const frmTractionControlWindowNumber As Integer = 53
    Public Const frmSecondaryTablesWindowNumber As Integer = 54
    Public Const frmExtraWindowNumber As Integer = 55
    Public Const frm2dGraphWindowNumber As Integer = 56
    Public Const frm3dGraphWindowNumber As Integer = 57
    Public Const frmEthernetSetupWindowNumber As Integer = 58
    Public Const frmCompMapWindowNumber As Integer = 59
    Public Const frmUser0WindowNumber As Integer = 60
    Public Const frmUser1WindowNumber As Integer = 61
    Public Const frmUser2WindowNumber As Integer = 62
    Public Const frmUser3WindowNumber As Integer = 63
    Public Const frmUser4WindowNumber As Integer = 64
    Public Const frmUser5WindowNumber As Integer = 65
    Public Const frmUser6WindowNumber As Integer = 66
    Public Const frmUser7WindowNumber As Integer = 67
    Public Const frmCylinderFuelWindowNumber As Integer = 68
    Public Const frmDigitalNamesWindowNumber As Integer = 69
    Public Const frmStatus1WindowNumber As Integer = 70
    Public Const frmDataExpanderWindowNumber As Integer = 71
    Public Const frmDisplay0WindowNumber As Integer = 72
    Public Const frmDisplay1WindowNumber As Integer = 73
    Public Const frmDisplay2WindowNumber As Integer = 74
    Public Const frmSliderWindowNumber As Integer = 75
    Public Const frmStartWindowNumber As Integer = 76
    Public Const frmEtcWindowNumber As Integer = 77
    Public Const frmCanBusWindowNumber As Integer = 78
    Public Const frmLaunchControlWindowNumber As Integer = 79
    Public Const frmUavWindowNumber As Integer = 80
    Public Const frmSpeedLimitWindowNumber As Integer = 81
    Public Const frmChargeTimeWindowNumber As Integer = 82
    Public Const frmCompB0WindowNumber As Integer = 83
    Public Const frmCompB1WindowNumber As Integer = 84
    Public Const frmKnockwindowNumber As Integer = 85
    Public Const frmAntiLagControlWindowNumber As Integer = 86
    Public Const frmDigitalInputModifyWindowNumber As Integer = 87
    ''' <summary>
    ''' A window added after this one takes 89, and NUMBER_OF_WINDOWS then becomes 90.
    ''' </summary>
    Public Const frmOilInjectionWindowNumber As Integer = 88
    '
    ' display fields for Display 0, 1 and 2
    ' eachpage can now have 6 fields of data
    ' each of the 6 can have their own font, size and name
    ' myDisplayNames array contains the string index into the appropriate name array, 
    ' if it equals zero then the name goes into the digital grouping 
    ' fonts, string indexes and box sizes are now parameters
    '
    ' display size array look up 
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
    ' display name look up table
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
    ''' Each voltage entry is its analog entry plus 8, e.g. ANALOG_3 = 22 and ANALOG_3_V = 30.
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
    ''' Seven _HZ frequency entries (36 to 42) come before only four plain frequency entries (43 to
    ''' 46). FREQ_n and FREQ_n_HZ are therefore not a fixed distance apart: FREQ_1_HZ = 36 but
    ''' FREQ_1 = 43.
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
    ''' DISPLAY_NAME_LAST repeats the value of the final entry (SL_SPEED = 96) and is not a count,
    ''' so it must be raised whenever a name is appended. Entries 0 to 96 fit in the Byte cells of
    ''' myDisplayNames.
    ''' </summary>
    Public Const DISPLAY_NAME_LAST As Integer = 96
    ' define the size of the page, font size of the page, digital names, analog names groups
    '
    ' slider bar values
    '
    Public sliderFuelComp As Short
    Public sliderIgnitionComp As Short
    '
    'used to speed up multiply and divide, some cycles can be saved.
    'gets reset after the multiplies or divides are done.
    'This is done here in a simple way because the methods within the form seems to scramble
    'both imagecache together for both forms if they are both open!
    '
    Public mapCompWindowFocusFlag As Byte
    ' values for fuel/ignition arrays and lambda type
    Public Const FUEL_TYPE As Integer = 1
    Public Const IGNITION_TYPE As Integer = 2
    Public Const LAMBDA_DESIRED_TYPE As Integer = 3
    Public Const LAMBDA_CORRECTION_TYPE As Integer = 4
    Public Const GRAPH_TYPE As Integer = 5
    ' values for add subtract multiply and divide via scrollbar
    Public Const AddIndex As Integer = 1
    Public Const SubtractIndex As Integer = 2
    Public Const MultiplyIndex As Integer = 3
    Public Const DivideIndex As Integer = 4
    ' other global variables 
    Public useFuelOrIgnitionArrayFlag As Boolean
    Public OverridePaintFlag As Boolean	' value is updated in the drawing update event to prevent background flicker
    Public windowWithFocus As Integer
    Public overrideDisposeFlag As Boolean
    Public startUpDirectory As String
    Public iniDirectory As String
    Public directoryForCsv As String
    Public directoryForPed As String
    Public directoryForPeb As String
    Public directoryForPeDiag As String
    Public directoryForPeDisp As String
    Public currentSaveFilename As String
    Public firmwareUpdateFileName As String
    Public displaySplashScreenFlag As Boolean
    Public displayOfflineScreenFlag As Boolean
    '
    ' pre-built titles for messages of messagebox conversion
    '
    Public mainWindowLabel As String
    Public msgBoxTitle As String
    Public dataWindowLabel As String
    Public setupWindowLabel As String
    Public ethernetOkFlag As Boolean
    '
    ' data and flags
    '
    Public ecuOnline As Boolean
    Public ecuOnlineOld As Boolean
    Public ecuUpdateCodeFlag As Boolean  ' will be toggled to update Ecu online
    Public overRideEcuOnlineFlag As Boolean
    Public passwordValidFlag As Boolean	 'updated from setup parameters command
    '
    ' 3d plot structure arrays
    '
    '
    ' trigger diagnostic variables 
    '
    Public zeroRpmSampleRate As Byte
    Public validRpmSampleRate As Byte
    Public triggerDiagnosticsSampleTime As Single
    Public triggerDiagnosticsCount As Integer
    Public triggerDiagnosticeTmpCount As Long
    '
    ' error and warning flags and arrays
    '
    Public compFactors As FactorsDataType
    '
    ' System Status Flags and Arrays 
    '
    ' System Status bits
    Public Const SYSTEM_STATUS_BOOT_BIT As Integer = 1
    Public Const SYSTEM_STATUS_P2_FOUND_BIT As Integer = 2
    Public Const SYSTEM_STATUS_ARRAY_SWAP_BIT As Integer = 4
    Public Const SYSTEM_STATUS_SECONDARY_ARRAY_BIT As Integer = 8
    Public Const SYSTEM_STATUS_FUEL_CLIP_BIT As Integer = 16
    Public Const SYSTEM_STATUS_MIN_OPEN_TIME As Integer = 32
    ' Config status bits
    Public Const CONFIG_STATUS_CYLINDER_ORDER As Integer = 2
    Public Const SYSTEM_STATUS_P2_CHARGE_TIME_CLIP_BIT As Integer = 32
    Public Const SYSTEM_STATUS_P2_OVERCURRENT As Integer = 128
    ' p2 System status bytes
    Public Const P2_SYSTEM_STATUS_VALID_CONFIG_BIT As Integer = 1
    Public Const P2_SYSTEM_STATUS_VALID_COMMAND_BIT As Integer = 2
    Public Const P2_SYSTEM_STATUS_VALID_STATE_BIT As Integer = 4
    Public Const P2_SYSTEM_STATUS_VALID_CRANK_BIT As Integer = 8
    ' P2 CUT ARRAY BITS
    Public Const REV_LIMIT_PRIMARY_BIT As Integer = 1
    Public Const REV_LIMIT_SECONDARY_BIT As Integer = 2
    Public Const DIGITAL_INPUTS_BIT As Integer = 4
    Public Const DECEL_BIT As Integer = 8
    Public Const MONITOR_BIT As Integer = 16
    Public Const LAUNCH_CONTROL_BIT As Integer = 32
    Public Const STOP_ENGINE_BIT As Integer = 64
    Public Const FLOOD_CLEAR_BIT As Integer = 128
    Public Const REV_LIMIT_BOOST_BIT As Integer = 256
    Public Const ANALOG_CUT_1_BIT As Integer = 512
    Public Const ANALOG_CUT_2_BIT As Integer = 1024
    Public Const ANALOG_CUT_3_BIT As Integer = 2048
    Public Const ANALOG_CUT_4_BIT As Integer = 4096
    Public Const MODEL_CUT_BIT As Integer = 8192
    ''' <summary>
    ''' 32768 is one more than the largest Short (32767). A cut word held in a Short cannot test
    ''' this bit as a positive number, so keep it in an Integer or UInt16.
    ''' </summary>
    Public Const SPEED_LIMIT_BIT As Integer = 32768
    '
    ' eventStatus bits 
    Public Const EVERY_OTHER_REV_BIT As Integer = 1
    '
    ' daughter board status bits
    '
    Public Const FRAM_OK_BIT As Integer = 2
    Public Const WRONG_FIRMWARE_BIT As Integer = 4
    Public Const STACK_OVERRUN_BIT As Integer = 8
    '
    'trigger counter status bits
    '
    Public Const IGNITION_CLIPPED_HIGH_BIT As Integer = 64
    Public Const IGNITION_CLIPPED_LOW_BIT As Integer = 128
    '
    'lambda bits
    '
    Public Const LAMBDA_CONTROL_WATER_TEMP_BIT As Integer = 1
    Public Const LAMBDA_CONTROL_TPS_RATE_BIT As Integer = 2
    Public Const LAMBDA_CONTROL_ACCEL_BIT As Integer = 4
    Public Const LAMBDA_CONTROL_STARTUP_BIT As Integer = 8
    Public Const LAMBDA_CONTROL_CRANKING_BIT As Integer = 16
    Public Const LAMBDA_CONTROL_FUEL_DISABLE_BIT As Integer = 32
    Public Const LAMBDA_CONTROL_USER_BIT As Integer = 64
    Public Const LAMBDA_CONTROL_DIGITAL_INPUT_BIT As Integer = 128
    ''' <summary>
    ''' Second LAMBDA_CONTROL byte, with values starting again at 1. Sensor 1 flags are 1 and 2 and
    ''' sensor 2 flags are 16 and 32, so the bit cannot be worked out from the sensor number alone.
    ''' </summary>
    Public Const LAMBDA_CONTROL_SENSOR1_LOW_BIT As Integer = 1
    Public Const LAMBDA_CONTROL_SENSOR1_HIGH_BIT As Integer = 2
    Public Const LAMBDA_CONTROL_LOAD_RANGE_BIT As Integer = 4
    Public Const LAMBDA_CONTROL_RPM_RANGE_BIT As Integer = 8
    Public Const LAMBDA_CONTROL_SENSOR2_LOW_BIT As Integer = 16
    Public Const LAMBDA_CONTROL_SENSOR2_HIGH_BIT As Integer = 32
    Public Const LAMBDA_CONTROL_IGNITION_BIT As Integer = 64
    Public Const LAMBDA_CONTROL_DELAY_TIME_BIT As Integer = 128

    ' charge and fuel time clip bits

    '
    ' Error frame missed arrays
    '
    Public frameMissedCount As Single
    '
    ' data changed flags and 
    '
    Public dataChangedFlag As Boolean
    Public dataChangedFlagOld As Boolean
    '
    ' data acquisition fields
    '
    Public dataAcquisitionFileNumber As Byte
    Public dataAcquisitionLambdaDisplayType As Byte
    ''' <summary>
    ''' Lambda times the stoichiometric ratio gives AFR: with a ratio of 14.7, lambda 0.85 is about
    ''' 12.5 AFR.
    ''' </summary>
    Public dataAcquisitionLambdaPrimaryStochRatio As Single
    Public dataAcquisitionLambdaSecondaryStochRatio As Single
    Public dataAcquisitionUseSecondaryTables As Byte
    Public dataAcquisitionUser1Enable As Byte
    Public dataAcquisitionUser2enable As Byte
    Public dataAcquisitionFrequencyEnable As Byte
    Public dataAcquisitionPressureType As Byte
    Public dataAcquisitionTemperatureType As Byte
    Public dataAcquisitionDistanceType As Byte
    Public dataAcquisitionListCount As Byte
    Public dataAcquisitionSfmStatus As Byte
    Public dataAcquisitionSfmDevice As Byte
    Public dataAcquisitionEvent As Byte
    Public dataAcquisitionTimeOld As Single
    Public dataAcquisitionTime As Single
    ''' <summary>
    ''' Single stores whole counts exactly only up to 16,777,216; beyond that, adding 1 no longer
    ''' changes the value.
    ''' </summary>
    Public dataAcquisitionTcntOld As Single
    Public dataAcquisitionTcnt As Single
    Public dataAcquisitionChannelsChangedFlag As Boolean

    '
    ' other global fields 
    '
    Public manualStartEnableFlag As Boolean
    Public manualStartFlag As Boolean
    ''' <summary>
    ''' 30000 fits in UInt16 (up to 65535), the element type of maxRpmArray and
    ''' triggerDiagnosticArrayRpm.
    ''' </summary>
    Public Const MAX_RPM As Integer = 30000
    '
    ' 3D plot values
    '
    ' fuel
    Public zoomAxisFuel As Single
    Public zoomFrameFuel As Single
    Public xRotationAngleFuel As Single
    Public yRotationAngleFuel As Single
    Public zRotationAngleFuel As Single
    Public showMarkerFlagFuel As Boolean
    'ignition
    Public zoomAxisIgnition As Single
    Public zoomFrameIgnition As Single
    Public xRotationAngleIgnition As Single
    Public yRotationAngleIgnition As Single
    Public zRotationAngleIgnition As Single
    Public showMarkerFlagIgnition As Boolean
    ' desired lambda
    Public zoomAxisLambdaDesired As Single
    Public zoomFrameLambdaDesired As Single
    Public xRotationAngleLambdaDesired As Single
    Public yRotationAngleLambdaDesired As Single
    Public zRotationAngleLambdaDesired As Single
    Public showMarkerFlagLambdaDesired As Boolean
    ' lambda correction
    Public zoomAxisLambdaCorrection As Single
    Public zoomFrameLambdaCorrection As Single
    Public xRotationAngleLambdaCorrection As Single
    Public yRotationAngleLambdaCorrection As Single
    Public zRotationAngleLambdaCorrection As Single
    Public showMarkerFlagLambdaCorrection As Boolean
    ' 3d graph
    Public zoomAxisGraph As Single
    Public zoomFrameGraph As Single
    Public xRotationAngleGraph As Single
    Public yRotationAngleGraph As Single
    Public zRotationAngleGraph As Single
    '
    'program Version Fields
    '
    Public p1VersionMajor As Byte
    Public p1VersionMinor As Byte
    Public p1VersionBuild As Byte
    Public p1VersionBuildSub As Byte
    Public p2VersionMajor As Byte
    Public p2VersionMinor As Byte
    Public p2VersionBuild As Byte
    Public p2VersionBuildSub As Byte
    Public p1BootVersionMajor As Byte
    Public p1BootVersionMinor As Byte
    Public p1BootVersionBuild As Byte
    '
    ' string showing version numbers
    '
    Public p1VersionString As String
    Public p2VersionString As String
    Public p1BootVersionString As String
    '
    ' real time plotting arrays 
    '
    '
    ' boot load mode and options
    '
    Public bootLoadModeFlag As Boolean
    Public incorrectVersionModeFlag As Boolean
    '
    ' comet settings and fields, c# class has own copy 
    '
    Public myMacAddressNoDashes As String
    Public myMacAddress As String
    Public myIpAddress As String
    Public myOtherIpAddress As String
    Public myOtherIpaddressEnable As Boolean
    '
    ' tacahometer image index
    '
    Public tachImageIndex As Short
    Public useHelpFileFlag As Boolean
    Public frmFuelFactorsIndex As Short
    Public frmIgnitionFactorsIndex As Short
    '
    ' selected colors for ignition and fuel arrays
    '
    Public FuelFormsBackGroundColor As System.Drawing.Color
    Public IgnitionFormsBackGroundColor As System.Drawing.Color
    Public FuelTracerColor As System.Drawing.Color
    Public IgnitionTracerColor As System.Drawing.Color
    Public DesiredLambdaTracerColor As System.Drawing.Color
    Public FuelTracerEnable As Boolean
    Public IgnitionTracerEnable As Boolean
    Public DesiredLambdaTracerEnable As Boolean
    Public fuelGradient As myGradientStruct
    Public ignitionGradient As myGradientStruct
    Public desiredLambdaGradient As myGradientStruct
    '
    ' constant defines
    '
    Public configErrorString As String
    Public configErrorStringOld As String
    Public usingSecondaryTablesFlag As Boolean
    ' swapped array constants and flag
    Public Const SWAPPED_ARRAY_ACTION_SWAP As Integer = 1
    Public numberOfCoilsAndInjectors As Integer
    'flag to indicate that real time data is being requested
    Public realTimeDataCounter As Byte
    Public waitingOnRealTimeDataFlag As Boolean
    'boolean definitions
    Public basicModeFlag As Boolean
    Public getPasswordText As String
    Public okToCheckForErrorsFlag As Boolean
    'undo storage items
    Public undoFuelArrayCounter As Byte
    Public undoIgnitionArrayCounter As Byte
    Public undoLambdaArrayCounter As Byte
    ' table status information 
    Public fuelStatusString As String
    Public fuelStatusBackColor As System.Drawing.Color
    Public fuelStatusForeColor As System.Drawing.Color
    Public fuelStatusDisplayFlag As Boolean
    ''' <summary>
    ''' WM_SETREDRAW is the Win32 message 0x000B. Sent with wParam 0 it stops a window from
    ''' redrawing and with 1 lets it redraw again, after which the window needs an explicit refresh
    ''' to show changes.
    ''' </summary>
    Public Const WM_SETREDRAW As Integer = 11
End Module
