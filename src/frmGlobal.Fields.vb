' Holds the program's shared configuration vocabulary: integer codes paired with label arrays in
' which a code is usually also its label's index, plus shared buffers for trigger diagnostics,
' data acquisition, display setup and undo history. Every member is Public in a module, so any
' code reads and writes them unqualified. Apart from the one Const, the codes are ordinary mutable
' fields kept steady only by convention. Initializers run in declaration order, so versionString
' must precede CFG_FILE_NAME, and myDegChar must precede the temperature labels. Initialization
' also builds five frm3dPlot forms and does a DNS lookup through System.Net, and a failure there
' makes the whole module unusable.
Imports System.Net

Partial Module frmGlobal

    ' make sure to change manual name also
    Public HELP_FILE_NAME_PDF As String = "pe4Manual.pdf"
    ''' <summary>
    ''' The help file names are bare file names with no directory, so they resolve against whatever
    ''' folder the caller combines them with, or against the current directory if opened as they
    ''' stand.
    ''' </summary>
    Public HELP_FILE_WIRE_DIAGRAM As String = "pe4WireDiagram.pdf"
    Public HELP_FILE_NAME_CHM As String = "quateTraHelp.chm"
    ''' <summary>
    ''' Computed once when the module initializes, so a later change to versionMajor, versionMinor
    ''' or versionBuild is not reflected here. The minor and build parts each pass through
    ''' frmEthernet.padZeros with a width argument of 2 before the three parts are joined with dots.
    ''' </summary>
    Public versionString As String = CStr(versionMajor) & "." & frmEthernet.padZeros(versionMinor, 2) & "." & frmEthernet.padZeros(versionBuild, 2)
    ''' <summary>
    ''' Reads versionString, which is already set because it is declared just above; moving this
    ''' line higher would concatenate Nothing, which VB treats as an empty string. The resulting
    ''' name differs for every distinct versionString.
    ''' </summary>
    Public CFG_FILE_NAME As String = "quateTra." & versionString & ".cfg"

    ''' <summary>
    ''' Four shared sizes held as plain fields rather than constants, so any reassignment changes
    ''' the value for every later reader.
    ''' </summary>
    Public fontSize8 As Single = 8
    Public fontSize9 As Single = 9
    Public fontSize10 As Single = 10
    Public fontSize12 As Single = 12

    ''' <summary>
    ''' A single shared spacing value: changing it here changes every reader at once.
    ''' </summary>
    Public LabelToTextBoxOffset As Integer = 4

    ' table position information
    Public SMALL_TABLE_RPM_INDEX_MAX As Integer = 12
    ''' <summary>
    ''' The small tables use 12 for both the RPM and load limits, while the full-size tables use the
    ''' separate pair below. Code that handles both sizes must pick the pair that matches the table
    ''' it walks.
    ''' </summary>
    Public SMALL_TABLE_LOAD_INDEX_MAX As Integer = 12

    ''' <summary>
    ''' The two full-size limits differ by one (24 for RPM, 25 for load), so loops over the two
    ''' dimensions cannot share one bound.
    ''' </summary>
    Public RPM_INDEX_MAX As Integer = 24
    Public LOAD_INDEX_MAX As Integer = 25

    ''' <summary>
    ''' Sixteen zero bytes. ReadOnly fixes only the array reference; its elements can still be
    ''' overwritten, and a write is seen by every other reader.
    ''' </summary>
    Public ReadOnly myArray() As Byte = {0, 0, 0, 0, 0, 0, 0, 0, _
                                         0, 0, 0, 0, 0, 0, 0, 0}

    ''' <summary>
    ''' Declared as Object holding the boxed Char from Chr(176), so concatenating it with &amp;
    ''' yields text, as systemTemperatureTypeArray does below. Chr converts through the current ANSI
    ''' code page, so the glyph shown depends on that code page.
    ''' </summary>
    Public ReadOnly myDegChar As Object = Chr(176)
    ''' <summary>
    ''' Chr(234) is converted through the current ANSI code page, so the character displayed depends
    ''' on that code page and on the font used to draw it.
    ''' </summary>
    Public ReadOnly myOhmsChar As Char = Chr(234)

    ''' <summary>
    ''' Eight ascending limits in steps of 3000: index i holds 3000 * (i + 1). Index 4 gives 15000,
    ''' and index 7 gives the top value 24000, well inside UInt16's ceiling of 65535.
    ''' </summary>
    Public ReadOnly maxRpmArray() As UInt16 = {3000, 6000, 9000, 12000, _
                                               15000, 18000, 21000, 24000}

    ' note if we change anything here we may want to change myst use and 
    ' em4 use array also.  Probably want to make current use stay as is
    ' for EM3 use maybe make changes below include diff files.  Then make
    ' multiSpark.vb use a new array that acts like the EM3 stuff. For instance
    ' index 8 in EM3 array should be PE3 index 7, analogous to the EM4 array
    ' Be carefull how do use the arrays and change things.
    ' Be sure to carefully check scale factor. PE3 does x10 different from
    ' EM4.
    Public ReadOnly numberOfTachPulsesArray() As String = {"1", "2", "4", "6", "8", "3", "5", "2.5"}

    ''' <summary>
    ''' Codes 0 to 2 index loadControlArray directly, so LOAD_TYPE_TPS = 1 selects "TPS". Reordering
    ''' either the codes or the labels breaks that pairing.
    ''' </summary>
    Public LOAD_TYPE_MAP As Integer = 0
    Public LOAD_TYPE_TPS As Integer = 1
    Public LOAD_TYPE_MAF As Integer = 2

    Public ReadOnly loadControlArray() As String = {"MAP", "TPS", "MAF Load"}

    ' new stuff for data acquisition
    Public REFERENCE_FRAME_ERROR As Integer = 0
    ''' <summary>
    ''' Three reference-frame codes, with 0 named as the error case. An Integer that was never
    ''' assigned defaults to 0, so it reads as the error frame rather than as a valid one.
    ''' </summary>
    Public REFERENCE_FRAME_REVOLUTION As Integer = 1
    Public REFERENCE_FRAME_CYCLE As Integer = 2

    ' new stuff for secialty controllers
    Public DAUGHTER_BOARD_ID_SP_000 As Integer = 0
    ''' <summary>
    ''' Each identifier's value equals the number in its suffix, so 12 is DAUGHTER_BOARD_ID_SP_012.
    ''' Values 8 through 11 have no name in this list, and the SP or IG part of a name cannot be
    ''' derived from the number.
    ''' </summary>
    Public DAUGHTER_BOARD_ID_IG_001 As Integer = 1
    Public DAUGHTER_BOARD_ID_SP_002 As Integer = 2
    Public DAUGHTER_BOARD_ID_IG_003 As Integer = 3
    Public DAUGHTER_BOARD_ID_SP_004 As Integer = 4
    Public DAUGHTER_BOARD_ID_SP_005 As Integer = 5
    Public DAUGHTER_BOARD_ID_SP_006 As Integer = 6
    Public DAUGHTER_BOARD_ID_SP_007 As Integer = 7
    Public DAUGHTER_BOARD_ID_SP_012 As Integer = 12
    Public DAUGHTER_BOARD_ID_SP_013 As Integer = 13
    Public DAUGHTER_BOARD_ID_SP_014 As Integer = 14
    Public DAUGHTER_BOARD_ID_SP_015 As Integer = 15
    Public DAUGHTER_BOARD_ID_SP_016 As Integer = 16
    Public DAUGHTER_BOARD_ID_SP_017 As Integer = 17
    Public DAUGHTER_BOARD_ID_SP_018 As Integer = 18
    Public DAUGHTER_BOARD_ID_SP_019 As Integer = 19
    Public DAUGHTER_BOARD_ID_SP_020 As Integer = 20

    ''' <summary>
    ''' MY_FEATURES_INDEX_LAST equals the highest index, 2. A loop from MY_FEATURES_INDEX_MAX (0) to
    ''' MY_FEATURES_INDEX_LAST therefore visits all three, and adding an index means raising LAST as
    ''' well.
    ''' </summary>
    Public MY_FEATURES_INDEX_MAX As Integer = 0
    Public MY_FEATURES_INDEX_SP As Integer = 1
    Public MY_FEATURES_INDEX_SP_COIL_ONLY As Integer = 2
    Public MY_FEATURES_INDEX_LAST As Integer = 2

    ' Sequential fuel
    Public PRIMING_FUEL_TYPE_FIRST_RPM As Integer = 0
    ''' <summary>
    ''' Integer fields default to 0, so a priming setting that was never assigned reads as the
    ''' first-RPM choice.
    ''' </summary>
    Public PRIMING_FUEL_TYPE_POWER_ON As Integer = 1

    ' SP missing tooth
    Public ReadOnly missingToothSensitivityArray() As String = {"High Level", "Normal Level", "Low Level 1"}
    ''' <summary>
    ''' Codes 0 to 2 line up with missingToothSensitivityArray just above: 0 is "High Level", 1 is
    ''' "Normal Level" and 2 is "Low Level 1".
    ''' </summary>
    Public MISSING_TOOTH_SENSITIVITY_HIGH As Integer = 0
    Public MISSING_TOOTH_SENSITIVITY_NORMAL As Integer = 1
    Public MISSING_TOOTH_SENSITIVITY_LOW_1 As Integer = 2
    Public MISSING_TOOTH_SENSITIVITY_LOW_2 As Integer = 3

    ' SP 
    Public ReadOnly tpsSensorArray() As String = {"Not Used", "voltage based TPS"}

    ' sequential fuel
    Public ReadOnly tempSensorChannelArray() As Object = {"Not Used", "Default Channel", "Analog #1", _
                                                          "Analog #2", "Analog #3", "Analog #4", "Analog #5", _
                                                          "Analog #6", "Analog #7", "Analog #8"}


    ''' <summary>
    ''' Eleven labels. Index 0 means no sensor and index 1 a user-defined curve, so the fixed
    ''' presets start at index 2.
    ''' </summary>
    Public ReadOnly tempSensorArray() As String = {"Not Used", "User Defined", "GM #1", "GM #2", "GM #3", _
                                                  "Honda #1", "Honda #2", _
                                                  "Yamaha #1", "Yamaha #2", "Kawasaki #1", "Kawasaki #2"}

    ''' <summary>
    ''' Two labels at indices 0 and 1. syncSensorTypeArray below puts a not-used entry at 0, which
    ''' shifts its sensor kinds up by one, so the same kind has a different index in each list: the
    ''' VR sensor is 0 here and 1 there.
    ''' </summary>
    Public ReadOnly triggerSensorTypeArray() As String = {"VR (2-wire) Sensor", "Hall Effect Sensor"}

    Public ReadOnly syncSensorTypeArray() As String = {"Sensor Not Used", "VR (2-wire) Sensor", _
                                                            "Hall Effect Sensor", "Opposite Trigger Edge", _
                                                            "Pulse-2-Sync"}

    ''' <summary>
    ''' Index 0 is manual reset, and indices 1 to 7 map one to one to digital inputs 1 to 7, so the
    ''' input number equals the index.
    ''' </summary>
    Public ReadOnly uavFuelResetArray() As String = {"Manual", "Digital Input #1", "Digital Input #2", _
                                                     "Digital Input #3", "Digital Input #4", _
                                                     "Digital Input #5", "Digital Input #6", "Digital Input #7"}

    ' array of temps for use
    Public ReadOnly uavTempArray() As String = {"Not Defined", "Air ", "Coolant", "Thermistor #1", "Thermistor #2", "Analog #1", "Analog #2", "Analog #3", _
                                                "Analog #4", "Analog #5", "Analog #6", "Analog #7", "Analog #8"}

    ' SP Interface cylinder types
    Public CYLINDER_TYPE_1 As Integer = 0
    ''' <summary>
    ''' Codes run 0 to 6, but cylinder counts skip 7, so the count must be looked up rather than
    ''' computed. CYLINDER_TYPE_8 = 6 reads numberOfCylindersArray(6) = 8, while CYLINDER_TYPE_6 = 5
    ''' reads 6.
    ''' </summary>
    Public CYLINDER_TYPE_2 As Integer = 1
    Public CYLINDER_TYPE_3 As Integer = 2
    Public CYLINDER_TYPE_4 As Integer = 3
    Public CYLINDER_TYPE_5 As Integer = 4
    Public CYLINDER_TYPE_6 As Integer = 5
    Public CYLINDER_TYPE_8 As Integer = 6

    ' number of cylinder array
    Public ReadOnly numberOfCylindersArray() As UInt16 = {1, 2, 3, 4, 5, 6, 8}

    ' Sequential fuel trigger wheel types
    Public ReadOnly pulse2SyncChannelArray() As String = {"MAP", _
                                                          "Analog 1", "Analog 2", _
                                                          "Analog #3", "Analog #4", "Analog #5", _
                                                          "Analog #6", "Analog #7"}

    ''' <summary>
    ''' These codes are positions in triggerWheelTypeArray, not tooth counts. CRANK_WHEEL_TYPE_36_1
    ''' = 18 selects "36-1 Wheel" even though it comes after the 60-tooth entries. A new wheel has
    ''' to be appended, because inserting one would renumber every later code.
    ''' </summary>
    Public CRANK_WHEEL_TYPE_2_0 As Integer = 0
    Public CRANK_WHEEL_TYPE_3_0 As Integer = 1
    Public CRANK_WHEEL_TYPE_4_0 As Integer = 2
    Public CRANK_WHEEL_TYPE_8_0 As Integer = 3
    Public CRANK_WHEEL_TYPE_12_0 As Integer = 4
    Public CRANK_WHEEL_TYPE_12_1 As Integer = 5
    Public CRANK_WHEEL_TYPE_18_PLUS_1 As Integer = 6
    Public CRANK_WHEEL_TYPE_24_0 As Integer = 7
    Public CRANK_WHEEL_TYPE_24_1 As Integer = 8
    Public CRANK_WHEEL_TYPE_24_2 As Integer = 9
    Public CRANK_WHEEL_TYPE_24_PLUS_1 As Integer = 10
    Public CRANK_WHEEL_TYPE_30_2 As Integer = 11
    Public CRANK_WHEEL_TYPE_32_2 As Integer = 12
    Public CRANK_WHEEL_TYPE_36_2 As Integer = 13
    Public CRANK_WHEEL_TYPE_60_0 As Integer = 14
    Public CRANK_WHEEL_TYPE_60_2 As Integer = 15
    Public CRANK_WHEEL_TYPE_MERC As Integer = 16
    Public CRANK_WHEEL_TYPE_SUBARU As Integer = 17
    Public CRANK_WHEEL_TYPE_36_1 As Integer = 18
    Public CRANK_WHEEL_TYPE_9_0 As Integer = 19
    Public CRANK_WHEEL_TYPE_6_PLUS_1 As Integer = 20
    Public CRANK_WHEEL_TYPE_4_0_A As Integer = 21
    Public CRANK_WHEEL_TYPE_1_0 As Integer = 22
    Public CRANK_WHEEL_TYPE_24_X As Integer = 23
    Public CRANK_WHEEL_TYPE_V10 As Integer = 24

    ''' <summary>
    ''' Twenty-six labels at positions 0 to 25. Positions 0 to 24 correspond to the CRANK_WHEEL_TYPE
    ''' values above, and the last label, index 25, has no named code in this file.
    ''' </summary>
    Public ReadOnly triggerWheelTypeArray() As String = {"2-0 Wheel", "3-0 Wheel", "4-0 Wheel", _
                                                     "8-0 Wheel", "12-0 Wheel", "12-1 Wheel", _
                                                     "18+1 Wheel", "24-0 Wheel", "24-1 Wheel", _
                                                     "24-2 Wheel", "24+1 Wheel", "30-2 Wheel", _
                                                     "32-2 Wheel", "36-2 Wheel", "60-0 Wheel", _
                                                     "60-2 Wheel", "60-1(6) Wheel", "36-2(3) Wheel", "36-1 Wheel", _
                                                     "9-0 Wheel", "6+1 Wheel", "4-0 (110/70) Wheel", "1-0 Wheel", _
                                                     "LS-24X Wheel", "20-2(5) Wheel", "24-2(2) Wheel"}

    ''' <summary>
    ''' Cam codes 0 to 5 index syncPulsesArray. Code 0 is the one-pulse-per-revolution entry, so a
    ''' zeroed setting displays as that.
    ''' </summary>
    Public CAM_WHEEL_TYPE_1 As Integer = 0
    Public CAM_WHEEL_TYPE_HONDA_Y As Integer = 1
    Public CAM_WHEEL_TYPE_SUBARU As Integer = 2
    Public CAM_WHEEL_TYPE_ECOTEC As Integer = 3
    Public CAM_WHEEL_TYPE_MAZDA_Y_A As Integer = 4
    Public CAM_WHEEL_TYPE_MAZDA_Y_B As Integer = 5


    Public ReadOnly syncPulsesArray() As String = {"1 Pulse per rev", "Honda Y Sync (F4i/RR)", _
                                                   "Subaru Sync", "Ecotec", "Mazda Y (140deg)", "Mazda Y (30deg)"}

    ' new stuff for secialty controllers
    Public FUEL_SYSTEM_TYPE_NONE As Integer = 0
    ''' <summary>
    ''' Codes 0 to 4 match injectionTypeArray position by position, so a zero value is shown as "No
    ''' Fuel" and FUEL_SYSTEM_TYPE_SEQUENTIAL = 3 as "Sequential".
    ''' </summary>
    Public FUEL_SYSTEM_TYPE_SEMI_SEQUENTIAL As Integer = 1
    Public FUEL_SYSTEM_TYPE_THROTTLE_BODY As Integer = 2
    Public FUEL_SYSTEM_TYPE_SEQUENTIAL As Integer = 3
    Public FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL As Integer = 4

    ' if we use this array we probably need to have another array that allow
    ' the user to configure the number of valves etc.  

    Public ReadOnly injectionTypeArray() As String = {"No Fuel", "Semi Sequential", "Throttle Body", "Sequential", "Random Sequential"}

    ''' <summary>
    ''' Eight ranges that widen by 4 ms per index: index i covers 0 to 4 * (i + 1) ms, so index 2 is
    ''' 0 to 12 ms. The leading space on the first two labels keeps all eight strings ten characters
    ''' wide.
    ''' </summary>
    Public ReadOnly openTimeRangeArray() As String = {" 0 to 4 ms", " 0 to 8 ms", "0 to 12 ms", "0 to 16 ms", "0 to 20 ms", _
                                                      "0 to 24 ms", "0 to 28 ms", "0 to 32 ms"}

    ''' <summary>
    ''' Ignition codes 0 to 3 index ignitionTypeArray, and 0 is shown as "No Ignition".
    ''' </summary>
    Public IGNITION_SYSTEM_TYPE_NONE As Integer = 0
    Public IGNITION_SYSTEM_TYPE_DISTRIBUTOR As Integer = 1
    Public IGNITION_SYSTEM_TYPE_WASTED_SPARK As Integer = 2
    Public IGNITION_SYSTEM_TYPE_SEQUENTIAL As Integer = 3

    ' if we use this array we probably need to have another array that allow
    ' the user to configure the number of cylinders etc.  
    Public ReadOnly ignitionTypeArray() As String = {"No Ignition", "Distributor", "Wasted Spark", "Sequential"}

    ''' <summary>
    ''' Index 0 selects inch and mph units, index 1 cm and km/h. The temperature and pressure lists
    ''' below use the same order, imperial first and metric second.
    ''' </summary>
    Public ReadOnly systemDistanceTypeArray() As String = {"Distance - inch (mph)", "Distance - cm (km/h"}

    ''' <summary>
    ''' Built by concatenating myDegChar, which is already initialized because it is declared higher
    ''' in the file. Since the label embeds Chr(176), the text displayed follows the system code
    ''' page.
    ''' </summary>
    Public ReadOnly systemTemperatureTypeArray() As String = {"Temperature - " & myDegChar & "F", _
                                                              "Temperature - " & myDegChar & "C"}

    Public ReadOnly systemPressureTypeArray() As String = {"Pressure - psi", "Pressure - kPa"}

    ''' <summary>
    ''' Index 0 shows lambda and index 1 shows air-fuel ratio.
    ''' </summary>
    Public ReadOnly lambdaDisplayTypeArray() As String = {"Display Lambda", "Display Air Fuel Ratio"}

    ' digital input secialty controllers
    ' if we keep any of the stuff changed from EM to PE then we need to be
    ' careful on how the strings goes into the array.
    ' should be same as digitalOutputTypeArray below
    ' don't forget to use caution if these are changed.  not so easy
    Public DIGITAL_INPUT_TYPE_OFF As Integer = 0                                      '0  
    ''' <summary>
    ''' Each code equals its position in both digitalInputTypeArray and digitalInputTypeArray_IGN.
    ''' Each of those arrays holds 15 labels, covering codes 0 to 14.
    ''' </summary>
    Public DIGITAL_INPUT_TYPE_CUT_FUEL As Integer = 1                                 '1  
    Public DIGITAL_INPUT_TYPE_CUT_IGNITION As Integer = 2                             '2  
    Public DIGITAL_INPUT_TYPE_CUT_ENGINE As Integer = 3                               '3                             
    Public DIGITAL_INPUT_TYPE_SECONDARY_REV_LIMIT_ENABLE As Integer = 4               '4  
    Public DIGITAL_INPUT_TYPE_IDLE_BUMP As Integer = 5                                '5  
    Public DIGITAL_INPUT_TYPE_SECONDARY_ARRAY As Integer = 6                          '6  
    Public DIGITAL_INPUT_TYPE_DISABLE_LAMBDA As Integer = 7                           '7  
    Public DIGITAL_INPUT_TYPE_SHIFT_CUT As Integer = 8                                '8  
    Public DIGITAL_INPUT_TYPE_TRACTION_CONTROL As Integer = 9                         '9  '  Not Used
    Public DIGITAL_INPUT_TYPE_FIXED_ADVANCE As Integer = 10                           '10 
    Public DIGITAL_INPUT_TYPE_CLOSE_IAC As Integer = 11                               '11
    Public DIGITAL_INPUT_TYPE_CUT_FUEL_PUMP As Integer = 12                           '12
    Public DIGITAL_INPUT_TYPE_CUT_FUEL_AND_IGNITION_AND_FUEL_PUMP As Integer = 13     '13
    Public DIGITAL_INPUT_TYPE_FREQUENCY As Integer = 14                               '14

    ''' <summary>
    ''' Positions must track the DIGITAL_INPUT_TYPE codes: code 3 (CUT_ENGINE) is shown as "Cut Fuel
    ''' / Ignition", and code 13 as "Cut Fuel / Ignition / Fuel Pump".
    ''' </summary>
    Public ReadOnly digitalInputTypeArray() As String = {"Off", "Cut Fuel", _
                                                         "Cut Ignition", "Cut Fuel / Ignition", _
                                                         "Secondary Rev Limit", "Idle Speed Increase", _
                                                         "Secondary Tables", "Disable Lambda Control", "Shift Cut", _
                                                         "Traction Control Arm", "Fixed Ignition Angle", _
                                                         "Close Idle Air", "Cut Fuel Pump", _
                                                         "Cut Fuel / Ignition / Fuel Pump", "Frequency"}

    ''' <summary>
    ''' Same length and order as digitalInputTypeArray, so a stored code reads correctly from either
    ''' list. Code 1 (cut fuel) and code 3 (cut fuel and ignition) show "No Action", and code 13
    ''' drops the fuel part of its label.
    ''' </summary>
    Public ReadOnly digitalInputTypeArray_IGN() As String = {"Off", "No Action", _
                                                         "Cut Ignition", "No Action", _
                                                         "Secondary Rev Limit", "Idle Speed Increase", _
                                                         "Secondary Tables", "Disable Lambda Control", "Shift Cut", _
                                                         "Traction Control Arm", "Fixed Ignition Advance", _
                                                         "Close Idle Air", "Cut Fuel Pump", _
                                                         "Cut Ignition / Fuel Pump", "Frequency"}

    ''' <summary>
    ''' Sixteen entries: index 0 is off and index n is level n, so index 15 is the top level, level
    ''' 15.
    ''' </summary>
    Public ReadOnly filterTypeArray() As String = {"Off", "level 1", "level 2", "level 3", _
                                                   "level 4", "level 5", "level 6", _
                                                   "level 7", "level 8", "level 9", "level 10", _
                                                   "level 11", "level 12", "level 13", _
                                                   "level 14", "level 15"}

    ''' <summary>
    ''' The labels cover ANALOG_INPUT_TYPE codes 0 to 2 only. Codes 3 and 4, and the block from 201
    ''' up further down, have no entry here, so indexing this array with them raises
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public ReadOnly analogInputTypeArray() As String = {"Off", "Fuel Percent", "Ignition Degrees"}

    Public ReadOnly chargeMethodTypeArray() As String = {"Time (ms)", "Duty Cycle (%)"}

    ' Lambda / Air Fuel Ratio
    Public ReadOnly lambdaSensorTypeArray() As String = {"Wide Band", "Narrow Band"}
    Public ReadOnly lambdaSensorChannelArray() As String = {"Not Used", _
                                            "Analog Input #1", "Analog Input #2", _
                                            "Analog Input #3", "Analog Input #4", _
                                            "Analog Input #5", "Analog Input #6", _
                                            "Analog Input #7"}

    ''' <summary>
    ''' Twenty-eight values in ascending order. Steps are under 10% at the low end (6.25 to 6.7) and
    ''' up to a doubling near the top (30000 to 60000). Values such as 6.7 are not exact as Single,
    ''' so match a stored choice by its index rather than by comparing floats for equality.
    ''' </summary>
    Public ReadOnly pwmFrequencyArray() As Single = {6.25, 6.7, 7.2, 7.8, 8.5, _
                                                     9.4, 10.4, 11.7, 13.4, 15.6, 18.8, _
                                                     23.4, 31.2, 46.8, 93.8, 189.5, _
                                                     312, 468.8, 937.5, 1875, 3750, 7500, 10000, _
                                                     12000, 15000, 20000, 30000, 60000}

    ''' <summary>
    ''' Seventeen sources: 0 is no barometer, 1 the MAP channel, 2 to 9 analog inputs 1 to 8, and 10
    ''' to 16 frequency inputs 1 to 7. Analog input n is therefore index n + 1, and frequency input
    ''' n is index n + 9.
    ''' </summary>
    Public ReadOnly baroChannelArray() As String = {"No Barometer", "Analog Map Channel", _
                                               "Analog Input #1", "Analog Input #2", _
                                               "Analog Input #3", "Analog Input #4", _
                                               "Analog Input #5", "Analog Input #6", _
                                               "Analog Input #7", "Analog Input #8", _
                                               "Frequency Based Digital Input #1", "Frequency Based Digital Input #2", _
                                               "Frequency Based Digital Input #3", "Frequency Based Digital Input #4", _
                                               "Frequency Based Digital Input #5", "Frequency Based Digital Input #6", _
                                               "Frequency Based Digital Input #7"}

    ''' <summary>
    ''' Fifteen labels matching MAP_SENSOR_TYPE codes 0 to 14: eight sensor choices followed by
    ''' seven frequency inputs. Frequency input n is therefore code n + 7, so MAP_SENSOR_TYPE_FREQ_3
    ''' = 10.
    ''' </summary>
    Public ReadOnly mapSensorArray() As String = {"Not Used", "User Defined", _
                                                  "1 Atm - GM Sensor 16137039", _
                                                  "2 Atm - GM Sensor 16009886", _
                                                  "3 Atm - GM Sensor 16040749", _
                                                  "Yamaha #1", "Yamaha #2", "Kawasaki #1", _
                                                  "Frequency Based Digital Input #1", "Frequency Based Digital Input #2", _
                                                  "Frequency Based Digital Input #3", "Frequency Based Digital Input #4", _
                                                  "Frequency Based Digital Input #5", "Frequency Based Digital Input #6", _
                                                  "Frequency Based Digital Input #7"}

    ''' <summary>
    ''' Identical to the first eight entries of mapSensorArray, so a code from 0 to 7 names the same
    ''' sensor in both lists. The frequency-input entries are absent here, so codes 8 and up have no
    ''' barometer label.
    ''' </summary>
    Public ReadOnly baroSensorArray() As String = {"Not Used", "User Defined", _
                                                   "1 Atm - GM Sensor 16137039", _
                                                   "2 Atm - GM Sensor 16009886", _
                                                   "3 Atm - GM Sensor 16040749", _
                                                   "Yamaha #1", "Yamaha #2", "Kawasaki #1"}

    Public MAP_SENSOR_TYPE_NONE As Integer = 0
    Public MAP_SENSOR_TYPE_USER_DEFINED As Integer = 1
    Public MAP_SENSOR_TYPE_1_ATM As Integer = 2
    Public MAP_SENSOR_TYPE_2_ATM As Integer = 3
    Public MAP_SENSOR_TYPE_3_ATM As Integer = 4
    Public MAP_SENSOR_TYPE_YAMAHA_1 As Integer = 5
    Public MAP_SENSOR_TYPE_YAHAHA_2 As Integer = 6
    Public MAP_SENSOR_TYPE_KAWASAKI_1 As Integer = 7
    Public MAP_SENSOR_TYPE_FREQ_1 As Integer = 8
    Public MAP_SENSOR_TYPE_FREQ_2 As Integer = 9
    Public MAP_SENSOR_TYPE_FREQ_3 As Integer = 10
    Public MAP_SENSOR_TYPE_FREQ_4 As Integer = 11
    Public MAP_SENSOR_TYPE_FREQ_5 As Integer = 12
    Public MAP_SENSOR_TYPE_FREQ_6 As Integer = 13
    Public MAP_SENSOR_TYPE_FREQ_7 As Integer = 14

    ' MAF sensor
    Public ReadOnly mafSensorTypeArray() As String = {"User Defined", "Ford Mustang", "EcoTec"}

    ''' <summary>
    ''' MAF sensor codes 0 to 2 index mafSensorTypeArray. Unlike the MAP list, there is no not-used
    ''' entry, so 0 is the user-defined curve.
    ''' </summary>
    Public MAF_SENSOR_TYPE_USER_DEFINED As Integer = 0
    Public MAF_SENSOR_TYPE_MUSTANG As Integer = 1
    Public MAF_SENSOR_TYPE_ECOTEC As Integer = 2

    ''' <summary>
    ''' Fifteen sources matching the MAF_CHANNEL codes below: index 0 is not used, 1 to 7 are analog
    ''' inputs 1 to 7, and 8 to 14 are digital inputs 1 to 7.
    ''' </summary>
    Public ReadOnly mafSensorChannelArray() As String = {"Not Used", _
                                                         "Analog Input #1", "Analog Input #2", _
                                                         "Analog Input #3", "Analog Input #4", _
                                                         "Analog Input #5", "Analog Input #6", _
                                                         "Analog Input #7", _
                                                         "Digital Input #1", "Digital Input #2", _
                                                         "Digital Input #3", "Digital Input #4", _
                                                         "Digital Input #5", "Digital Input #6", _
                                                         "Digital Input #7"}

    Public MAF_CHANNEL_NONE As Integer = 0

    Public MAF_CHANNEL_ANALOG_1 As Integer = 1
    Public MAF_CHANNEL_ANALOG_2 As Integer = 2
    Public MAF_CHANNEL_ANALOG_3 As Integer = 3
    Public MAF_CHANNEL_ANALOG_4 As Integer = 4
    Public MAF_CHANNEL_ANALOG_5 As Integer = 5
    Public MAF_CHANNEL_ANALOG_6 As Integer = 6
    Public MAF_CHANNEL_ANALOG_7 As Integer = 7

    ''' <summary>
    ''' The digital channels continue straight after the analog block, so digital input n is code n
    ''' + 7. A test such as code &gt;= MAF_CHANNEL_DIGITAL_1 separates digital sources from analog
    ''' ones.
    ''' </summary>
    Public MAF_CHANNEL_DIGITAL_1 As Integer = 8
    Public MAF_CHANNEL_DIGITAL_2 As Integer = 9
    Public MAF_CHANNEL_DIGITAL_3 As Integer = 10
    Public MAF_CHANNEL_DIGITAL_4 As Integer = 11
    Public MAF_CHANNEL_DIGITAL_5 As Integer = 12
    Public MAF_CHANNEL_DIGITAL_6 As Integer = 13
    Public MAF_CHANNEL_DIGITAL_7 As Integer = 14

    ''' <summary>
    ''' Twenty-two ranges in two runs. Indices 0 to 10 are 0 to 4 * 2^i, and indices 11 to 21 are
    ''' the symmetric ranges ±4 * 2^(i - 11). Index 3 gives "0 to 32" and index 14 gives "-32 to
    ''' 32", so the signed twin of index i is i + 11.
    ''' </summary>
    Public ReadOnly analogChannelRangeArray() As String = {"0 to 4", "0 to 8", "0 to 16", "0 to 32", "0 to 64", _
                                                  "0 to 128", "0 to 256", "0 to 512", "0 to 1024", "0 to 2048", "0 to 4096", _
                                                  "-4 to 4", "-8 to 8", "-16 to 16", "-32 to 32", "-64 to 64", _
                                                  "-128 to 128", "-256 to 256", "-512 to 512", "-1024 to 1024", "-2048 to 2048", "-4096 to 4096"}

    Public ReadOnly triggerFilterTypeArray() As String = {"Off", "level 1", "level 2", "level 3"}
   
    ''' <summary>
    ''' Three engine types by index: 0 even fire, 1 odd fire, 2 two stroke.
    ''' </summary>
    Public ReadOnly engineTypeArray() As String = {"Even Fire", "Odd Fire", "Two Stroke"}

    ''' <summary>
    ''' The first four entries match the first four digital input labels, but the list then jumps to
    ''' the fuel pump cuts. A digital input code therefore cannot be reused as an index here: "Cut
    ''' Fuel Pump" is 12 in the digital list and 4 in this one.
    ''' </summary>
    Public ReadOnly analogCutTypeArray() As String = {"Off", "Cut Fuel", "Cut Ignition", "Cut Fuel / Ignition", _
                                                      "Cut Fuel Pump", "Cut Fuel / Ignition / Fuel Pump"}

    ''' <summary>
    ''' Seventeen sources: 0 none, 1 to 8 analog inputs 1 to 8, 9 air temperature, 10 coolant, 11
    ''' and 12 the thermistor readings on analog inputs 5 and 7, and 13 to 16 frequency inputs 1 to
    ''' 4.
    ''' </summary>
    Public ReadOnly analogCutChannelArray() As String = {"None", _
                                                         "Analog Input #1", _
                                                         "Analog Input #2", _
                                                         "Analog Input #3", _
                                                         "Analog Input #4", _
                                                         "Analog Input #5", _
                                                         "Analog Input #6", _
                                                         "Analog Input #7", _
                                                         "Analog Input #8", _
                                                         "Air Temp", _
                                                         "Coolant Temp", _
                                                         "Analog Input #5 - Thermistor", _
                                                         "Analog Input #7 - Thermistor", _
                                                         "Digital Input #1 Frequency", _
                                                         "Digital Input #2 Frequency", _
                                                         "Digital Input #3 Frequency", _
                                                         "Digital Input #4 Frequency"}


    ''' <summary>
    ''' Thirty-two labels whose positions are DIGITAL_OUTPUT_TYPE codes 0 to 31. Codes from 201 up
    ''' lie outside the array, and indexing it with one of them raises IndexOutOfRangeException.
    ''' </summary>
    Public ReadOnly digitalOutputTypeArray() As String = {"Off", "Air Temp", "Coolant Temp", _
                                                            "RPM", "MAP", "TPS", "Fuel Pump", _
                                                           "Tach", "Info Light", "Analog Input #1", _
                                                           "Analog Input #2", "Analog Input #3", _
                                                           "Analog Input #4", "Analog Input #5", _
                                                           "Analog Input #6", "Analog Input #7", _
                                                           "Analog Input #8", _
                                                            "Analog Input #5 - Thermistor", _
                                                            "Analog Input #7 - Thermistor", _
                                                            "Digital Input #1", _
                                                            "Digital Input #2", _
                                                            "Digital Input #3", _
                                                            "Digital Input #4", "Digital Input #5", _
                                                            "Digital Input #6", "Digital Input #7", _
                                                            "Always On", "Battery Voltage", _
                                                            "Digital Input #1 Frequency", _
                                                           "Digital Input #2 Frequency", _
                                                           "Digital Input #3 Frequency", _
                                                           "Digital Input #4 Frequency"}

    ' special digital outputs
    Public DIGITAL_OUTPUT_TYPE_OFF As Integer = 0
    ''' <summary>
    ''' Go by position rather than by name: code 17 (USER_TEMP_1) is labelled "Analog Input #5 -
    ''' Thermistor", and code 18 is the analog input 7 thermistor.
    ''' </summary>
    Public DIGITAL_OUTPUT_TYPE_AIR As Integer = 1
    Public DIGITAL_OUTPUT_TYPE_WATER As Integer = 2
    Public DIGITAL_OUTPUT_TYPE_RPM As Integer = 3
    Public DIGITAL_OUTPUT_TYPE_MAP As Integer = 4
    Public DIGITAL_OUTPUT_TYPE_TPS As Integer = 5
    Public DIGITAL_OUTPUT_TYPE_FUEL_PUMP As Integer = 6
    Public DIGITAL_OUTPUT_TYPE_TACH As Integer = 7
    Public DIGITAL_OUTPUT_TYPE_INFO_LIGHT As Integer = 8
    Public DIGITAL_OUTPUT_TYPE_ANALOG_1 As Integer = 9
    Public DIGITAL_OUTPUT_TYPE_ANALOG_2 As Integer = 10
    Public DIGITAL_OUTPUT_TYPE_ANALOG_3 As Integer = 11
    Public DIGITAL_OUTPUT_TYPE_ANALOG_4 As Integer = 12
    Public DIGITAL_OUTPUT_TYPE_ANALOG_5 As Integer = 13
    Public DIGITAL_OUTPUT_TYPE_ANALOG_6 As Integer = 14
    Public DIGITAL_OUTPUT_TYPE_ANALOG_7 As Integer = 15
    Public DIGITAL_OUTPUT_TYPE_ANALOG_8 As Integer = 16
    Public DIGITAL_OUTPUT_TYPE_USER_TEMP_1 As Integer = 17
    Public DIGITAL_OUTPUT_TYPE_USER_TEMP_2 As Integer = 18
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_1 As Integer = 19
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_2 As Integer = 20
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_3 As Integer = 21
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_4 As Integer = 22
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_5 As Integer = 23
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_6 As Integer = 24
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_7 As Integer = 25
    Public DIGITAL_OUTPUT_TYPE_ALWAYS_ON As Integer = 26

    ''' <summary>
    ''' The numbering continues across the blank line: battery voltage is 27, and frequency inputs 1
    ''' to 4 are 28 to 31, the last four labels.
    ''' </summary>
    Public DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE As Integer = 27
    Public DIGITAL_OUTPUT_TYPE_FREQUENCY_1 As Integer = 28
    Public DIGITAL_OUTPUT_TYPE_FREQUENCY_2 As Integer = 29
    Public DIGITAL_OUTPUT_TYPE_FREQUENCY_3 As Integer = 30
    Public DIGITAL_OUTPUT_TYPE_FREQUENCY_4 As Integer = 31

    ''' <summary>
    ''' This second block starts at 201, well clear of the 0 to 31 label range, so these values
    ''' never coincide with a label index.
    ''' </summary>
    Public DIGITAL_OUTPUT_TYPE_STARTER As Integer = 201
    Public DIGITAL_OUTPUT_TYPE_COOLANT_LIGHT As Integer = 202
    Public DIGITAL_OUTPUT_TYPE_FUEL_LIGHT As Integer = 203
    Public DIGITAL_OUTPUT_TYPE_SMART_COIL As Integer = 204  ' not used
    Public DIGITAL_OUTPUT_TYPE_STEPPER As Integer = 205     ' not used
    Public DIGITAL_OUTPUT_TYPE_IDLE_PWM As Integer = 206    ' not used
    Public DIGITAL_OUTPUT_TYPE_TABLE_PWM As Integer = 207   ' not used
    Public DIGITAL_OUTPUT_TYPE_NOT_USABLE As Integer = 208
    Public DIGITAL_OUTPUT_TYPE_REVERSE_LIGHT As Integer = 209
    Public DIGITAL_OUTPUT_TYPE_STAR_IAC As Integer = 210
    Public DIGITAL_OUTPUT_TYPE_ETC_PWM As Integer = 211  'Not Used
    Public DIGITAL_OUTPUT_TYPE_ETC_DIRECTION As Integer = 212 ' Not Used
    Public DIGITAL_OUTPUT_TYPE_THREE_WIRE_IAC As Integer = 213  ' Not Used
    Public DIGITAL_OUTPUT_TYPE_OIL_INJECTION As Integer = 215  ' not used

    ''' <summary>
    ''' These input codes reuse the numbers 201 to 204 from the output block above (201 is STARTER
    ''' there and SPEED here). A value must therefore be read according to whether it belongs to an
    ''' input or an output. These codes also fall outside the 0 to 14 input label range.
    ''' </summary>
    Public DIGITAL_INPUT_TYPE_SPEED As Integer = 201
    Public DIGITAL_INPUT_TYPE_STARTER As Integer = 202
    Public DIGITAL_INPUT_TYPE_CLUTCH As Integer = 203
    Public DIGITAL_INPUT_TYPE_NOT_USABLE As Integer = 204


    ' analog input special types
    Public ANALOG_INPUT_TYPE_OFF As Integer = 0
    ''' <summary>
    ''' Codes 0 to 4 form the low range, with 0 to 2 labelled by analogInputTypeArray; 3 and 4 name
    ''' the wide-band and narrow-band lambda sensors.
    ''' </summary>
    Public ANALOG_INPUT_TYPE_FUEL As Integer = 1
    Public ANALOG_INPUT_TYPE_IGNITION As Integer = 2
    Public ANALOG_INPUT_TYPE_WB_SENSOR As Integer = 3
    Public ANALOG_INPUT_TYPE_NB_SENSOR As Integer = 4
    ''' <summary>
    ''' As with the digital blocks, the extra analog types start at 201, apart from the low codes.
    ''' </summary>
    Public ANALOG_INPUT_TYPE_FUEL_SENDER As Integer = 201
    Public ANALOG_INPUT_TYPE_TILT_SENSOR As Integer = 202
    Public ANALOG_INPUT_TYPE_VOLTAGE As Integer = 203

    ' PWM settings
    Public ReadOnly pwmTypeArray() As String = {"RPM", "TPS", "MAP", "Air Temp", "Coolant Temp", "Battery Voltage", _
                                                "Analog Input #1", "Analog Input #2", _
                                                "Analog Input #3", "Analog Input #4", _
                                                "Analog Input #5", "Analog Input #6", _
                                                "Analog Input #7", "Analog Input #8", _
                                                "Analog Input #5 - Thermistor", _
                                                "Analog Input #7 - Thermistor", _
                                                "Frequency #1", "Frequency #2", _
                                                "Frequency #3", "Frequency #4", "Time", _
                                                "TC Ignition Comp", "IAC Position", "Barometer"}

    ''' <summary>
    ''' Codes 0 to 23 match pwmTypeArray position by position. USER_1_TEMP = 14 and USER_2_TEMP = 15
    ''' are the analog input 5 and analog input 7 thermistor entries.
    ''' </summary>
    Public PWM_TYPE_RPM As Integer = 0
    Public PWM_TYPE_TPS As Integer = 1
    Public PWM_TYPE_MAP As Integer = 2
    Public PWM_TYPE_AIR_TEMP As Integer = 3
    Public PWM_TYPE_WATER_TEMP As Integer = 4
    Public PWM_TYPE_BATTERY_VOLT As Integer = 5
    Public PWM_TYPE_ANALOG_1 As Integer = 6
    Public PWM_TYPE_ANALOG_2 As Integer = 7
    Public PWM_TYPE_ANALOG_3 As Integer = 8
    Public PWM_TYPE_ANALOG_4 As Integer = 9
    Public PWM_TYPE_ANALOG_5 As Integer = 10
    Public PWM_TYPE_ANALOG_6 As Integer = 11
    Public PWM_TYPE_ANALOG_7 As Integer = 12
    Public PWM_TYPE_ANALOG_8 As Integer = 13
    Public PWM_TYPE_USER_1_TEMP As Integer = 14
    Public PWM_TYPE_USER_2_TEMP As Integer = 15
    Public PWM_TYPE_FREQ_1 As Integer = 16
    Public PWM_TYPE_FREQ_2 As Integer = 17
    Public PWM_TYPE_FREQ_3 As Integer = 18
    Public PWM_TYPE_FREQ_4 As Integer = 19
    Public PWM_TYPE_TIME As Integer = 20
    Public PWM_TYPE_TRACTION_CONTROL_IGNITION As Integer = 21
    Public PWM_TYPE_IAC As Integer = 22
    Public PWM_TYPE_BAROMETER As Integer = 23

    ''' <summary>
    ''' Twenty closed-loop sources: analog inputs 1 to 8 at 0 to 7, user inputs 1 to 8 at 8 to 15,
    ''' then TPS, MAP, coolant and air at 16 to 19. There is no not-used entry, so 0 is a real
    ''' source.
    ''' </summary>
    Public ReadOnly pwmClosedLoopTypeArray() As String = {"Analog Input #1", _
                                                        "Analog Input #2", "Analog Input #3", _
                                                        "Analog Input #4", "Analog Input #5", _
                                                        "Analog Input #6", "Analog Input #7", _
                                                        "Analog Input #8", "User Input #1", _
                                                        "User Input #2", "User Input #3", _
                                                        "User Input #4", "User Input #5", _
                                                        "User Input #6", "User Input #7", "User Input #8", _
                                                        "TPS", "MAP", "Coolant Temp", "Air Temp"}


    Public PWM_CLOSED_LOOP_TYPE_ANALOG_1 As Integer = 0
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_2 As Integer = 1
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_3 As Integer = 2
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_4 As Integer = 3
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_5 As Integer = 4
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_6 As Integer = 5
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_7 As Integer = 6
    Public PWM_CLOSED_LOOP_TYPE_ANALOG_8 As Integer = 7
    Public PWM_CLOSED_LOOP_TYPE_USER_1 As Integer = 8
    Public PWM_CLOSED_LOOP_TYPE_USER_2 As Integer = 9
    Public PWM_CLOSED_LOOP_TYPE_USER_3 As Integer = 10
    Public PWM_CLOSED_LOOP_TYPE_USER_4 As Integer = 11
    Public PWM_CLOSED_LOOP_TYPE_USER_5 As Integer = 12
    Public PWM_CLOSED_LOOP_TYPE_USER_6 As Integer = 13
    Public PWM_CLOSED_LOOP_TYPE_USER_7 As Integer = 14
    Public PWM_CLOSED_LOOP_TYPE_USER_8 As Integer = 15
    Public PWM_CLOSED_LOOP_TYPE_TPS As Integer = 16
    Public PWM_CLOSED_LOOP_TYPE_MAP As Integer = 17
    Public PWM_CLOSED_LOOP_TYPE_WATER As Integer = 18
    Public PWM_CLOSED_LOOP_TYPE_AIR As Integer = 19

    ''' <summary>
    ''' Twenty-eight labels matching PWM_ARM_START_TYPE codes 0 to 27. Up to the frequency inputs,
    ''' this list is pwmTypeArray shifted up by one: RPM is 0 there and 1 here. Digital inputs 1 to
    ''' 7 then follow at 21 to 27.
    ''' </summary>
    Public ReadOnly pwmArmStartTypeArray() As String = {"Ignore", "RPM", _
                                                        "TPS", "MAP", "Air Temp", "Coolant Temp", _
                                                        "Battery Voltage", "Analog Input #1", _
                                                        "Analog Input #2", "Analog Input #3", _
                                                        "Analog Input #4", "Analog Input #5", _
                                                        "Analog Input #6", "Analog Input #7", _
                                                        "Analog Input #8", _
                                                        "Analog Input #5 - Thermistor", _
                                                        "Analog Input #7 - Thermistor", _
                                                        "Frequency #1", "Frequency #2", _
                                                        "Frequency #3", "Frequency #4", _
                                                        "Digital Input #1", "Digital Input #2", _
                                                        "Digital Input #3", "Digital Input #4", _
                                                        "Digital Input #5", "Digital Input #6", _
                                                        "Digital Input #7"}

    ''' <summary>
    ''' Code 0 is named ALWAYS and is labelled "Ignore" in pwmArmStartTypeArray. Every other code up
    ''' to 20 is its pwmTypeArray counterpart plus one, so MAP is 2 there and PWM_ARM_START_TYPE_MAP
    ''' is 3.
    ''' </summary>
    Public PWM_ARM_START_TYPE_ALWAYS As Integer = 0
    Public PWM_ARM_START_TYPE_RPM As Integer = 1
    Public PWM_ARM_START_TYPE_TPS As Integer = 2
    Public PWM_ARM_START_TYPE_MAP As Integer = 3
    Public PWM_ARM_START_TYPE_AIR As Integer = 4
    Public PWM_ARM_START_TYPE_WATER As Integer = 5
    Public PWM_ARM_START_TYPE_BAT As Integer = 6
    Public PWM_ARM_START_TYPE_ANALOG_1 As Integer = 7
    Public PWM_ARM_START_TYPE_ANALOG_2 As Integer = 8
    Public PWM_ARM_START_TYPE_ANALOG_3 As Integer = 9
    Public PWM_ARM_START_TYPE_ANALOG_4 As Integer = 10
    Public PWM_ARM_START_TYPE_ANALOG_5 As Integer = 11
    Public PWM_ARM_START_TYPE_ANALOG_6 As Integer = 12
    Public PWM_ARM_START_TYPE_ANALOG_7 As Integer = 13
    Public PWM_ARM_START_TYPE_ANALOG_8 As Integer = 14
    Public PWM_ARM_START_TYPE_USER_TEMP_1 As Integer = 15
    Public PWM_ARM_START_TYPE_USER_TEMP_2 As Integer = 16
    Public PWM_ARM_START_TYPE_FREQ_1 As Integer = 17
    Public PWM_ARM_START_TYPE_FREQ_2 As Integer = 18
    Public PWM_ARM_START_TYPE_FREQ_3 As Integer = 19
    Public PWM_ARM_START_TYPE_FREQ_4 As Integer = 20
    Public PWM_ARM_START_TYPE_DIGITAL_IN_1 As Integer = 21
    Public PWM_ARM_START_TYPE_DIGITAL_IN_2 As Integer = 22
    Public PWM_ARM_START_TYPE_DIGITAL_IN_3 As Integer = 23
    Public PWM_ARM_START_TYPE_DIGITAL_IN_4 As Integer = 24
    Public PWM_ARM_START_TYPE_DIGITAL_IN_5 As Integer = 25
    Public PWM_ARM_START_TYPE_DIGITAL_IN_6 As Integer = 26
    Public PWM_ARM_START_TYPE_DIGITAL_IN_7 As Integer = 27

    ''' <summary>
    ''' Four states in ascending order: off, armed, start, on. Unlike the launch control and
    ''' anti-lag states further down, these are sequential values rather than bit flags, so they are
    ''' compared with = rather than tested with And.
    ''' </summary>
    Public PWM_STATE_OFF As Integer = 0
    Public PWM_STATE_ARMED As Integer = 1
    Public PWM_STATE_START As Integer = 2
    Public PWM_STATE_ON As Integer = 3

    Public ReadOnly pwmDirectionArray() As String = {"Increases Value", "Decreases Value"}

    ' oil injection outputs
    Public OIL_INJECTION_OUTPUT_DIGITAL_1 As Integer = 0
    ''' <summary>
    ''' Outputs 1 to 10 are codes 0 to 9, so output n is code n - 1. The not-used choice comes last,
    ''' at 10, rather than first, matching the final "Not Used" entry in OilInjectionOutputArray.
    ''' </summary>
    Public OIL_INJECTION_OUTPUT_DIGITAL_2 As Integer = 1
    Public OIL_INJECTION_OUTPUT_DIGITAL_3 As Integer = 2
    Public OIL_INJECTION_OUTPUT_DIGITAL_4 As Integer = 3
    Public OIL_INJECTION_OUTPUT_DIGITAL_5 As Integer = 4
    Public OIL_INJECTION_OUTPUT_DIGITAL_6 As Integer = 5
    Public OIL_INJECTION_OUTPUT_DIGITAL_7 As Integer = 6
    Public OIL_INJECTION_OUTPUT_DIGITAL_8 As Integer = 7
    Public OIL_INJECTION_OUTPUT_DIGITAL_9 As Integer = 8
    Public OIL_INJECTION_OUTPUT_DIGITAL_10 As Integer = 9

    Public OIL_INJECTION_OUTPUT_NONE As Integer = 10

    Public ReadOnly OilInjectionOutputArray() As String = {"Digital Output #1", "Digital Output #2", _
                                                           "Digital Output #3", "Digital Output #4", _
                                                           "Digital Output #5", "Digital Output #6", _
                                                           "Digital Output #7", "Digital Output #8", _
                                                           "Digital Output #9", "Digital Output #10", _
                                                           "Not Used"}

    ' idle air control
    Public IAC_TYPE_PWM_0 As Integer = 0
    ''' <summary>
    ''' Codes 0 to 7 select a PWM digital output (output n is code n - 1). Codes 8 to 10 are the
    ''' motor types and 11 is not used, all matching iacOutputTypeArray by position.
    ''' </summary>
    Public IAC_TYPE_PWM_1 As Integer = 1
    Public IAC_TYPE_PWM_2 As Integer = 2
    Public IAC_TYPE_PWM_3 As Integer = 3
    Public IAC_TYPE_PWM_4 As Integer = 4
    Public IAC_TYPE_PWM_5 As Integer = 5
    Public IAC_TYPE_PWM_6 As Integer = 6
    Public IAC_TYPE_PWM_7 As Integer = 7
    ''' <summary>
    ''' Go by position: STEPPER (8) is labelled "Four Wire Stepper", STAR (9) "Five Wire Stepper",
    ''' and THREE_WIRE (10) "Three Wire PWM".
    ''' </summary>
    Public IAC_TYPE_STEPPER As Integer = 8
    Public IAC_TYPE_STAR As Integer = 9
    Public IAC_TYPE_THREE_WIRE As Integer = 10
    Public IAC_TYPE_NOT_USED As Integer = 11

    Public ReadOnly iacOutputTypeArray() As String = {"PWM Digital Output #1", "PWM Digital Output #2", _
                                                      "PWM Digital Output #3", "PWM Digital Output #4", _
                                                      "PWM Digital Output #5", "PWM Digital Output #6", _
                                                      "PWM Digital Output #7", "PWM Digital Output #8", _
                                                      "Four Wire Stepper", "Five Wire Stepper", "Three Wire PWM", _
                                                      "Not Used"}

    ' IAC_SPEED_INCREASE is for normal polarity.  future programs will have a polarity switch so this
    ' will need to somehow be addressed
    Public IAC_SPEED_INCREASE As Integer = 1
    ''' <summary>
    ''' Decrease is 0 and increase is 1. This lines up with iacDirectionTypeArray below, where index
    ''' 0 reads "Decreases Idle Speed".
    ''' </summary>
    Public IAC_SPEED_DECREASE As Integer = 0

    Public ReadOnly iacDirectionTypeArray() As String = {"Decreases Idle Speed", "Increases Idle Speed"}

    ''' <summary>
    ''' Ten temperature sources for idle control: coolant 0, air 1, and user inputs 1 to 8 at 2 to
    ''' 9, so user input n is code n + 1.
    ''' </summary>
    Public IAC_TEMP_TYPE_WATER As Integer = 0
    Public IAC_TEMP_TYPE_AIR As Integer = 1
    Public IAC_TEMP_TYPE_USER_1 As Integer = 2
    Public IAC_TEMP_TYPE_USER_2 As Integer = 3
    Public IAC_TEMP_TYPE_USER_3 As Integer = 4
    Public IAC_TEMP_TYPE_USER_4 As Integer = 5
    Public IAC_TEMP_TYPE_USER_5 As Integer = 6
    Public IAC_TEMP_TYPE_USER_6 As Integer = 7
    Public IAC_TEMP_TYPE_USER_7 As Integer = 8
    Public IAC_TEMP_TYPE_USER_8 As Integer = 9

    Public ReadOnly iacTempTypeArray() As String = {"Coolant Temp", "Air Temp", "User Input #1", _
                                                    "User Input #2", "User Input #3", "User Input #4", _
                                                    "User Input #5", "User Input #6", "User Input #7", _
                                                    "User Input #8"}

    ''' <summary>
    ''' The order here is TPS, MAP, MAF, which differs from LOAD_TYPE at the top of the file (MAP 0,
    ''' TPS 1, MAF 2). An idle load code therefore cannot be used as an index into loadControlArray.
    ''' </summary>
    Public IAC_LOAD_TYPE_TPS As Integer = 0
    Public IAC_LOAD_TYPE_MAP As Integer = 1
    Public IAC_LOAD_TYPE_MAF As Integer = 2

    Public ReadOnly iacLoadTypeArray() As String = {"TPS", "MAP", "MAF Load"}

    ' iac stuff
    Public IAC_MODE_MANUAL As Integer = 0
    Public IAC_MODE_RPM_CONTROL As Integer = 1

    Public ReadOnly iacModeTypeArray() As String = {"Manual", "RPM Control"}

    ''' <summary>
    ''' Codes 0 to 2 index iacPowerLevelArray: stay powered, or switch off 0.1 s or 1.0 s after a
    ''' move.
    ''' </summary>
    Public IAC_POWER_LEVEL_ON As Integer = 0
    Public IAC_POWER_LEVEL_OFF_AFTER_100_MS As Integer = 1
    Public IAC_POWER_LEVEL_OFF_AFTER_1000_MS As Integer = 2

    Public ReadOnly iacPowerLevelArray() As String = {"Always On", "Off 0.1 sec after move", "Off 1.0 sec after move"}

    ''' <summary>
    ''' Each step halves the rate: rate = 400 / 2^code, so IAC_STEP_RATE_050 = 3 gives 400 / 8 = 50
    ''' steps per second. The labels pad 50 and 25 with a leading space so all five strings are
    ''' thirteen characters wide.
    ''' </summary>
    Public IAC_STEP_RATE_400 As Integer = 0
    Public IAC_STEP_RATE_200 As Integer = 1
    Public IAC_STEP_RATE_100 As Integer = 2
    Public IAC_STEP_RATE_050 As Integer = 3
    Public IAC_STEP_RATE_025 As Integer = 4

    Public ReadOnly iacStepRateArray() As String = {"400 steps/sec", "200 steps/sec", "100 steps/sec", " 50 steps/sec", " 25 steps/sec"}

    ''' <summary>
    ''' Twenty disable sources: 0 none, digital inputs 1 to 7 at 1 to 7, analog inputs 1 to 8 at 8
    ''' to 15, and frequency inputs 1 to 4 at 16 to 19. Analog input n is code n + 7, and frequency
    ''' input n is code n + 15.
    ''' </summary>
    Public IAC_DISABLE_CHANNEL_NONE As Integer = 0
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_1 As Integer = 1
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_2 As Integer = 2
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_3 As Integer = 3
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_4 As Integer = 4
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_5 As Integer = 5
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_6 As Integer = 6
    Public IAC_DISABLE_CHANNEL_DIGITAL_IN_7 As Integer = 7
    Public IAC_DISABLE_CHANNEL_ANALOG_1 As Integer = 8
    Public IAC_DISABLE_CHANNEL_ANALOG_2 As Integer = 9
    Public IAC_DISABLE_CHANNEL_ANALOG_3 As Integer = 10
    Public IAC_DISABLE_CHANNEL_ANALOG_4 As Integer = 11
    Public IAC_DISABLE_CHANNEL_ANALOG_5 As Integer = 12
    Public IAC_DISABLE_CHANNEL_ANALOG_6 As Integer = 13
    Public IAC_DISABLE_CHANNEL_ANALOG_7 As Integer = 14
    Public IAC_DISABLE_CHANNEL_ANALOG_8 As Integer = 15
    Public IAC_DISABLE_CHANNEL_FREQ_1 As Integer = 16
    Public IAC_DISABLE_CHANNEL_FREQ_2 As Integer = 17
    Public IAC_DISABLE_CHANNEL_FREQ_3 As Integer = 18
    Public IAC_DISABLE_CHANNEL_FREQ_4 As Integer = 19

    Public ReadOnly iacDisableChannelArray() As String = {"Not Used", "Digital Input #1", "Digital Input #2", _
                                                          "Digital Input #3", "Digital Input #4", _
                                                          "Digital Input #5", "Digital Input #6", _
                                                          "Digital Input #7", "Analog #1", "Analog #2", _
                                                          "Analog #3", "Analog #4", "Analog #5", _
                                                          "Analog #6", "Analog #7", "Analog #8", _
                                                          "Frequency 1", "Frequency 2", "Frequency 3", _
                                                          "Frequency 4"}

    ''' <summary>
    ''' The reset-home sources are the first eight entries of the disable list with the same codes,
    ''' so a code from 1 to 7 means the same digital input in both.
    ''' </summary>
    Public IAC_RESET_HOME_CHANNEL_NONE As Integer = 0
    Public IAC_RESET_HOME_CHANNEL_DIGITAL_IN_1 As Integer = 1
    Public IAC_RESET_HOME_CHANNEL_DIGITAL_IN_2 As Integer = 2
    Public IAC_RESET_HOME_CHANNEL_DIGITAL_IN_3 As Integer = 3
    Public IAC_RESET_HOME_CHANNEL_DIGITAL_IN_4 As Integer = 4
    Public IAC_RESET_HOME_CHANNEL_DIGITAL_IN_5 As Integer = 5
    Public IAC_RESET_HOME_CHANNEL_DIGITAL_IN_6 As Integer = 6
    Public IAC_RESET_HOME_CHANNEL_DIGITAL_IN_7 As Integer = 7

    Public ReadOnly iacResetHomeChannelArray() As String = {"Not Used", "Digital Input #1", "Digital Input #2", _
                                                            "Digital Input #3", "Digital Input #4", _
                                                            "Digital Input #5", "Digital Input #6", _
                                                            "Digital Input #7"}

    ''' <summary>
    ''' Range extender codes 0 off, 1 low and 2 high index iacRangeExtenderArray.
    ''' </summary>
    Public IAC_RANGE_ENTENDER_OFF As Integer = 0
    Public IAC_RANGE_ENTENDER_LOW As Integer = 1
    Public IAC_RANGE_ENTENDER_HIGH As Integer = 2

    Public ReadOnly iacRangeExtenderArray() As String = {"Off", "Low", "High"}

    ''' <summary>
    ''' Same numbering as IAC_TEMP_TYPE (coolant 0, air 1, then eight user channels). However,
    ''' startingTempTypeArray labels the user channels "Analog Input #n", whereas iacTempTypeArray
    ''' says "User Input #n".
    ''' </summary>
    Public STARTING_TEMP_TYPE_WATER As Integer = 0
    Public STARTING_TEMP_TYPE_AIR As Integer = 1
    Public STARTING_TEMP_TYPE_USER_1 As Integer = 2
    Public STARTING_TEMP_TYPE_USER_2 As Integer = 3
    Public STARTING_TEMP_TYPE_USER_3 As Integer = 4
    Public STARTING_TEMP_TYPE_USER_4 As Integer = 5
    Public STARTING_TEMP_TYPE_USER_5 As Integer = 6
    Public STARTING_TEMP_TYPE_USER_6 As Integer = 7
    Public STARTING_TEMP_TYPE_USER_7 As Integer = 8
    Public STARTING_TEMP_TYPE_USER_8 As Integer = 9

    Public ReadOnly startingTempTypeArray() As String = {"Coolant Temp", "Air Temp", "Analog Input #1", _
                                                         "Analog Input #2", "Analog Input #3", "Analog Input #4", _
                                                         "Analog Input #5", "Analog Input #6", "Analog Input #7", _
                                                         "Analog Input #8"}

    ''' <summary>
    ''' The acceleration temperature codes and labels repeat the starting-temperature numbering and
    ''' text exactly.
    ''' </summary>
    Public ACCEL_TEMP_TYPE_WATER As Integer = 0
    Public ACCEL_TEMP_TYPE_AIR As Integer = 1
    Public ACCEL_TEMP_TYPE_USER_1 As Integer = 2
    Public ACCEL_TEMP_TYPE_USER_2 As Integer = 3
    Public ACCEL_TEMP_TYPE_USER_3 As Integer = 4
    Public ACCEL_TEMP_TYPE_USER_4 As Integer = 5
    Public ACCEL_TEMP_TYPE_USER_5 As Integer = 6
    Public ACCEL_TEMP_TYPE_USER_6 As Integer = 7
    Public ACCEL_TEMP_TYPE_USER_7 As Integer = 8
    Public ACCEL_TEMP_TYPE_USER_8 As Integer = 9

    Public ReadOnly accelTempTypeArray() As String = {"Coolant Temp", "Air Temp", "Analog Input #1", _
                                                         "Analog Input #2", "Analog Input #3", "Analog Input #4", _
                                                         "Analog Input #5", "Analog Input #6", "Analog Input #7", _
                                                         "Analog Input #8"}

    ''' <summary>
    ''' Acceleration source 0 is TPS and 1 is MAP, which is again not the LOAD_TYPE order.
    ''' </summary>
    Public ACCEL_TYPE_TPS As Integer = 0
    Public ACCEL_TYPE_MAP As Integer = 1

    Public ReadOnly accelTypeArray() As String = {"TPS", "MAP"}

    ''' <summary>
    ''' Putting not-used at 0 shifts every code up by one against IAC_TEMP_TYPE: coolant is 1 here
    ''' and 0 there, and user input n is code n + 2.
    ''' </summary>
    Public LAMBDA_TEMP_TYPE_NONE As Integer = 0
    Public LAMBDA_TEMP_TYPE_WATER As Integer = 1
    Public LAMBDA_TEMP_TYPE_AIR As Integer = 2
    Public LAMBDA_TEMP_TYPE_USER_1 As Integer = 3
    Public LAMBDA_TEMP_TYPE_USER_2 As Integer = 4
    Public LAMBDA_TEMP_TYPE_USER_3 As Integer = 5
    Public LAMBDA_TEMP_TYPE_USER_4 As Integer = 6
    Public LAMBDA_TEMP_TYPE_USER_5 As Integer = 7
    Public LAMBDA_TEMP_TYPE_USER_6 As Integer = 8
    Public LAMBDA_TEMP_TYPE_USER_7 As Integer = 9
    Public LAMBDA_TEMP_TYPE_USER_8 As Integer = 10

    Public ReadOnly lambdaTempTypeArray() As String = {"Not Used", "Coolant Temp", "Air Temp", "Analog Input #1", _
                                                       "Analog Input #2", "Analog Input #3", "Analog Input #4", _
                                                       "Analog Input #5", "Analog Input #6", "Analog Input #7", "Analog Input #8"}


    ' array indexs for min & max for data acqusition auto trigger
    Public AIR_TEMP_HIGH_INDEX As Integer = 0
    ''' <summary>
    ''' Each monitored quantity has a high slot and a low slot in adjacent positions. High is 2k and
    ''' low is 2k + 1, giving sixteen slots, 0 to 15, for eight quantities, in the same order as the
    ''' bit values below.
    ''' </summary>
    Public AIR_TEMP_LOW_INDEX As Integer = 1
    Public WATER_TEMP_HIGH_INDEX As Integer = 2
    Public WATER_TEMP_LOW_INDEX As Integer = 3
    Public TPS_HIGH_INDEX As Integer = 4
    Public TPS_LOW_INDEX As Integer = 5
    Public MAP_HIGH_INDEX As Integer = 6
    Public MAP_LOW_INDEX As Integer = 7
    Public BAROMETER_HIGH_INDEX As Integer = 8
    Public BAROMETER_LOW_INDEX As Integer = 9
    Public LAMBDA1_HIGH_INDEX As Integer = 10
    Public LAMBDA1_LOW_INDEX As Integer = 11
    Public LAMBDA2_HIGH_INDEX As Integer = 12
    Public LAMBDA2_LOW_INDEX As Integer = 13
    Public MAF_HIGH_INDEX As Integer = 14
    Public MAF_LOW_INDEX As Integer = 15

    ' bit for javascript window
    Public AIR_TEMP_BIT As Integer = 1
    ''' <summary>
    ''' One bit per quantity, in the same order as the index pairs above, so bit = 2^(high index /
    ''' 2): MAP_HIGH_INDEX = 6 gives 2^3 = 8, which is MAP_BIT. Bits combine with Or and are tested
    ''' with And, so TPS_BIT Or MAP_BIT = 12. All eight bits fit in one byte, at most 255.
    ''' </summary>
    Public WATER_TEMP_BIT As Integer = 2
    Public TPS_BIT As Integer = 4
    Public MAP_BIT As Integer = 8
    Public BAROMETER_BIT As Integer = 16
    Public LAMBDA1_BIT As Integer = 32
    Public LAMBDA2_BIT As Integer = 64
    Public MAF_BIT As Integer = 128

    ''' <summary>
    ''' Two actions indexing userInputTypeArray: 0 modifies fuel and 1 modifies ignition.
    ''' </summary>
    Public USER_TYPE_MODIFY_FUEL As Integer = 0
    Public USER_TYPE_MODIFY_IGNITION As Integer = 1

    Public ReadOnly userInputTypeArray() As String = {"Modify Fuel", "Modify Ignition"}

    ' this has to go through Direct Access table number 10
    ' everything inside has to be configured to do so, a way of breaking this up over time
    ' is to remove it from here, then add more table having the same configuration.
    ' i am not sure if a data acq variable will change, must be looked at in the direct access
    ' use of this channel from this table 10
    Public userInputChannelArray() As String = {"Not Defined", "TPS", "IAC Position", _
                                                "Analog Input #1", _
                                                "Analog Input #2", "Analog Input #3", _
                                                "Analog Input #4", "Analog Input #5", _
                                                "Analog Input #6", "Analog Input #7", _
                                                "Analog Input #8", _
                                                "Analog Input #5 - Thermistor", _
                                                "Analog Input #7 - Thermistor", _
                                                "Digital Output #1 PWM Duty Cycle", _
                                                "Digital Output #2 PWM Duty Cycle", _
                                                "Digital Output #3 PWM Duty Cycle", _
                                                "Digital Output #4 PWM Duty Cycle", _
                                                "Digital Output #5 PWM Duty Cycle", _
                                                "Digital Output #6 PWM Duty Cycle", _
                                                "Digital Output #7 PWM Duty Cycle", _
                                                "Digital Output #8 PWM Duty Cycle", _
                                                "Digital Input #1 Frequency", _
                                                "Digital Input #2 Frequency", _
                                                "Digital Input #3 Frequency", _
                                                "Digital Input #4 Frequency", "MAP", "Barometer", "RPM"}

    ''' <summary>
    ''' Short labels for the same 28 positions as userInputChannelArray above, so the two lists must
    ''' change together. Position 11 reads "User Temp #1" here and "Analog Input #5 - Thermistor"
    ''' there. Neither array is declared ReadOnly, so either array reference can be replaced at run
    ''' time.
    ''' </summary>
    Public userInputChannelArrayShort() As String = {"Not Defined", "TPS", "IAC ", _
                                                     "Analog #1", "Analog #2", "Analog #3", _
                                                     "Analog #4", "Analog #5", "Analog #6", _
                                                     "Analog #7", "Analog #8", _
                                                     "User Temp #1", "User Temp #2", _
                                                     "PWM #1", "PWM #2", "PWM #3", "PWM #4", _
                                                     "PWM #5", "PWM #6", "PWM #7", "PWM #8", _
                                                     "Freq #1", "Freq #2", "Freq #3", "Freq #4", _
                                                     "MAP", "Baro", "RPM"}

    ''' <summary>
    ''' These codes index both label lists. PWM duty cycles 1 to 8 are codes 13 to 20, and frequency
    ''' inputs 1 to 4 are 21 to 24, so USER_CHANNEL_PWM_DUTY_n is n + 12.
    ''' </summary>
    Public USER_CHANNEL_NONE As Integer = 0
    Public USER_CHANNEL_TPS As Integer = 1
    Public USER_CHANNEL_IAC_POSITION As Integer = 2
    Public USER_CHANNEL_ANALOG_1 As Integer = 3
    Public USER_CHANNEL_ANALOG_2 As Integer = 4
    Public USER_CHANNEL_ANALOG_3 As Integer = 5
    Public USER_CHANNEL_ANALOG_4 As Integer = 6
    Public USER_CHANNEL_ANALOG_5 As Integer = 7
    Public USER_CHANNEL_ANALOG_6 As Integer = 8
    Public USER_CHANNEL_ANALOG_7 As Integer = 9
    Public USER_CHANNEL_ANALOG_8 As Integer = 10
    Public USER_CHANNEL_USER_TEMP_1 As Integer = 11
    Public USER_CHANNEL_USER_TEMP_2 As Integer = 12
    Public USER_CHANNEL_PWM_DUTY_1 As Integer = 13
    Public USER_CHANNEL_PWM_DUTY_2 As Integer = 14
    Public USER_CHANNEL_PWM_DUTY_3 As Integer = 15
    Public USER_CHANNEL_PWM_DUTY_4 As Integer = 16
    Public USER_CHANNEL_PWM_DUTY_5 As Integer = 17
    Public USER_CHANNEL_PWM_DUTY_6 As Integer = 18
    Public USER_CHANNEL_PWM_DUTY_7 As Integer = 19
    Public USER_CHANNEL_PWM_DUTY_8 As Integer = 20
    Public USER_CHANNEL_FREQUENCY_1 As Integer = 21
    Public USER_CHANNEL_FREQUENCY_2 As Integer = 22
    Public USER_CHANNEL_FREQUENCY_3 As Integer = 23
    Public USER_CHANNEL_FREQUENCY_4 As Integer = 24
    Public USER_CHANNEL_MAP As Integer = 25
    Public USER_CHANNEL_BARO As Integer = 26
    Public USER_CHANNEL_RPM As Integer = 27

    ' info light signals
    Public ReadOnly infoLightArray() As String = {"21 - Injector Over Current", _
                                                   "22 - Coil Over Current", _
                                                   "23 - Digital Output Over Current", _
                                                   "12 - Air Temperature Out of Range", _
                                                   "13 - Coolant Temperature Out of Range", _
                                                   "14 - TPS Out of Range", _
                                                   "15 - MAP Out of Range", _
                                                   "16 - Barometer Out of Range", _
                                                   "31 - Data Acquisition Running"}

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' analog channel input text definitions 
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Sequential Fuel & Ignition knock filter

    Public ReadOnly knockAnalogChannelArray() As String = {"Not Used", "Analog Input #1", "Analog Input #2", _
                                                           "Analog Input #3", "Analog Input #4", "Analog Input #5", _
                                                            "Analog Input #6", "Analog Input #7", "Analog Input #8"}

    ''' <summary>
    ''' Ten digital outputs with no not-used entry, so output n is index n - 1.
    ''' knockAnalogChannelArray above, by contrast, puts "Not Used" first and analog input n at
    ''' index n.
    ''' </summary>
    Public ReadOnly knockDigitalChannelArray() As String = {"Digital Output #1", "Digital Output #2", "Digital Output #3", _
                                                            "Digital Output #4", "Digital Output #5", "Digital Output #6", _
                                                            "Digital Output #7", "Digital Output #8", "Digital Output #9", _
                                                            "Digital Output #10"}

    ' SP
    Public ReadOnly knockGainArray() As String = {"0.125", "0.25", "0.50", "0.75", "1.00", _
                                                  "1.25", "1.50", "2.00"}

    ''' <summary>
    ''' Twenty frequencies in steps of 1000: index i holds (i + 1) * 1000, so index 5 is 6000. The
    ''' entries are strings, so any numeric use needs a conversion.
    ''' </summary>
    Public ReadOnly knockFreqArray() As String = {"1000", "2000", "3000", "4000", "5000", "6000", "7000", "8000", "9000", _
                                       "10000", "11000", "12000", "13000", "14000", _
                                       "15000", "16000", "17000", "18000", "19000", "20000"}

    ' launch control stuff

    ' launch control state bits
    Public LC_STATE_ARMED As Integer = 1
    ''' <summary>
    ''' The launch control states are powers of two, so several can be set at once and each is
    ''' tested with And: armed plus running is 1 Or 4 = 5.
    ''' </summary>
    Public LC_STATE_START As Integer = 2
    Public LC_STATE_RUNNING As Integer = 4

    ' channels
    Public LC_CHANNEL_DIGITAL_INPUT_1 As Integer = 0
    ''' <summary>
    ''' Digital inputs 1 to 7 are at 0 to 6, analog inputs 1 to 8 at 7 to 14, then TPS, MAP, MAF
    ''' load and RPM at 15 to 18. There is no not-used entry, so 0 is digital input 1.
    ''' </summary>
    Public LC_CHANNEL_DIGITAL_INPUT_2 As Integer = 1
    Public LC_CHANNEL_DIGITAL_INPUT_3 As Integer = 2
    Public LC_CHANNEL_DIGITAL_INPUT_4 As Integer = 3
    Public LC_CHANNEL_DIGITAL_INPUT_5 As Integer = 4
    Public LC_CHANNEL_DIGITAL_INPUT_6 As Integer = 5
    Public LC_CHANNEL_DIGITAL_INPUT_7 As Integer = 6
    Public LC_CHANNEL_ANALOG_1 As Integer = 7
    Public LC_CHANNEL_ANALOG_2 As Integer = 8
    Public LC_CHANNEL_ANALOG_3 As Integer = 9
    Public LC_CHANNEL_ANALOG_4 As Integer = 10
    Public LC_CHANNEL_ANALOG_5 As Integer = 11
    Public LC_CHANNEL_ANALOG_6 As Integer = 12
    Public LC_CHANNEL_ANALOG_7 As Integer = 13
    Public LC_CHANNEL_ANALOG_8 As Integer = 14
    Public LC_CHANNEL_TPS As Integer = 15
    Public LC_CHANNEL_MAP As Integer = 16
    Public LC_CHANNEL_MAF As Integer = 17
    Public LC_CHANNEL_RPM As Integer = 18

    Public ReadOnly lcChannelArray() As String = {"Digital Input #1", "Digital Input #2", "Digital Input #3", _
                                                   "Digital Input #4", "Digital Input #5", "Digital Input #6", _
                                                   "Digital Input #7", "Analog Input #1", "Analog Input #2", _
                                                   "Analog Input #3", "Analog Input #4", "Analog Input #5", _
                                                   "Analog Input #6", "Analog Input #7", _
                                                   "Analog Input #8", "TPS", "MAP", "MAF Load", "RPM"}

    ' types
    Public LC_TYPE_IGNITION As Integer = 0
    ''' <summary>
    ''' Three launch control types, codes 0 to 2. SL_TYPE and slTypeArray further down repeat the
    ''' same values and labels.
    ''' </summary>
    Public LC_TYPE_FUEL As Integer = 1
    Public LC_TYPE_FUEL_IGNITION As Integer = 2

    Public ReadOnly lcTypeArray() As String = {"Cut Ignition", "Cut Fuel", "Cut Fuel and Ignition"}


    ' Anti Lag stuff

    ' anti lag state bits
    Public AL_STATE_ARMED As Integer = 1
    ''' <summary>
    ''' Same 1, 2, 4 bit pattern as the launch control states, so a combined value is decoded the
    ''' same way.
    ''' </summary>
    Public AL_STATE_START As Integer = 2
    Public AL_STATE_RUNNING As Integer = 4

    ''' <summary>
    ''' Codes 0 to 4 match alTempTypeArray. By label, user 1 and user 2 are the thermistor readings
    ''' on inputs 5 and 7.
    ''' </summary>
    Public AL_TEMP_NOT_USED As Integer = 0
    Public AL_TEMP_TYPE_WATER As Integer = 1
    Public AL_TEMP_TYPE_AIR As Integer = 2
    Public AL_TEMP_TYPE_USER_1 As Integer = 3
    Public AL_TEMP_TYPE_USER_2 As Integer = 4

    Public ReadOnly alTempTypeArray() As String = {"Not Used", "Coolant Temp", "Air Temp", "User Input #5 - Thermistor", _
                                                   "User Input #7 - Thermistor"}

  
    ''' <summary>
    ''' Index 0 is not used and digital inputs 1 to 4 follow at 1 to 4, so TC_CHANNEL_n below equals
    ''' n.
    ''' </summary>
    Public ReadOnly tcFrequencyTypeArray() As String = {"Not Used", "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4"}

    Public TC_CHANNEL_OFF As Integer = 0
    Public TC_CHANNEL_1 As Integer = 1 '"Digital Input #1"
    Public TC_CHANNEL_2 As Integer = 2 '"Digital Input #2"
    Public TC_CHANNEL_3 As Integer = 3 '"Digital Input #3"
    Public TC_CHANNEL_4 As Integer = 4 '"Digital Input #4"


    ''' <summary>
    ''' Codes 0 and 1 below select by position: rate mode uses driven wheel speed alone, and slip
    ''' mode compares driven with non-driven wheel speed.
    ''' </summary>
    Public ReadOnly tcTypeArray() As String = {"Driven Wheel Speed Rate of Change", "Driven Wheel Speed vs Non-Driven Wheel Speed"}

    Public TC_TYPE_RATE As Integer = 0
    Public TC_TYPE_SLIP As Integer = 1

    ''' <summary>
    ''' Only an armed bit is named for traction control, with the value 1 like the other armed
    ''' flags.
    ''' </summary>
    Public TC_STATE_ARMED As Integer = 1

    ' screen setup page 1 / 2
    ' update carefully and at same time
    Public ReadOnly tcDesiredTypeArray() As String = {"RPM", "TPS", "MAP", "Driven Wheel Speed", "Non-Drivern Wheel Speed", "Analog Input #1", "Analog Input #2", _
                                                       "Analog Input #3", "Analog Input #4", _
                                                       "Analog Input #5", "Analog Input#6", _
                                                       "Analog Input #7", "Analog Input #8"}


    ' Desired ranges
    Public TC_DESIRED_TYPE_RPM As Integer = 0  ' "RPM"
    ''' <summary>
    ''' Codes 0 to 12 index tcDesiredTypeArray, and the trailing comments copy the label at each
    ''' position. Analog input n is code n + 4.
    ''' </summary>
    Public TC_DESIRED_TYPE_TPS As Integer = 1  ' "TPS"
    Public TC_DESIRED_TYPE_MAP As Integer = 2  ' "MAP"
    Public TC_DESIRED_TYPE_DRIVEN_WHEEL As Integer = 3  ' "Driven Wheel Speed"
    Public TC_DESIRED_TYPE_NON_DRIVEN_WHEEL As Integer = 4  ' "Non-Driven Wheel Speed"
    Public TC_DESIRED_TYPE_ANALOG_1 As Integer = 5  ' "Analog Input #1"
    Public TC_DESIRED_TYPE_ANALOG_2 As Integer = 6  ' "Analog Input #2"
    Public TC_DESIRED_TYPE_ANALOG_3 As Integer = 7  ' Analog Input #3"
    Public TC_DESIRED_TYPE_ANALOG_4 As Integer = 8  ' "Analog Input #4"
    Public TC_DESIRED_TYPE_ANALOG_5 As Integer = 9 '"Analog Input #5"
    Public TC_DESIRED_TYPE_ANALOG_6 As Integer = 10
    Public TC_DESIRED_TYPE_ANALOG_7 As Integer = 11  ' "Analog Input #7"
    Public TC_DESIRED_TYPE_ANALOG_8 As Integer = 12  '  "Analog Input #8"

    ''' <summary>
    ''' Same layout as the first fifteen launch control channels (digital inputs 1 to 7 at 0 to 6,
    ''' analog inputs 1 to 8 at 7 to 14), but without TPS, MAP, MAF load or RPM.
    ''' </summary>
    Public SL_CHANNEL_DIGITAL_INPUT_1 As Integer = 0
    Public SL_CHANNEL_DIGITAL_INPUT_2 As Integer = 1
    Public SL_CHANNEL_DIGITAL_INPUT_3 As Integer = 2
    Public SL_CHANNEL_DIGITAL_INPUT_4 As Integer = 3
    Public SL_CHANNEL_DIGITAL_INPUT_5 As Integer = 4
    Public SL_CHANNEL_DIGITAL_INPUT_6 As Integer = 5
    Public SL_CHANNEL_DIGITAL_INPUT_7 As Integer = 6
    Public SL_CHANNEL_ANALOG_1 As Integer = 7
    Public SL_CHANNEL_ANALOG_2 As Integer = 8
    Public SL_CHANNEL_ANALOG_3 As Integer = 9
    Public SL_CHANNEL_ANALOG_4 As Integer = 10
    Public SL_CHANNEL_ANALOG_5 As Integer = 11
    Public SL_CHANNEL_ANALOG_6 As Integer = 12
    Public SL_CHANNEL_ANALOG_7 As Integer = 13
    Public SL_CHANNEL_ANALOG_8 As Integer = 14

    Public ReadOnly slChannelArray() As String = {"Digital Input #1", "Digital Input #2", "Digital Input #3", _
                                               "Digital Input #4", "Digital Input #5", "Digital Input #6", _
                                               "Digital Input #7", "Analog Input #1", "Analog Input #2", _
                                               "Analog Input #3", "Analog Input #4", "Analog Input #5", _
                                               "Analog Input #6", "Analog Input #7", "Analog Input #8"}

    ' types
    Public SL_TYPE_IGNITION As Integer = 0
    Public SL_TYPE_FUEL As Integer = 1
    Public SL_TYPE_FUEL_IGNITION As Integer = 2

    Public ReadOnly slTypeArray() As String = {"Cut Ignition", "Cut Fuel", "Cut Fuel and Ignition"}

    ''' <summary>
    ''' Index 0 is not defined and digital inputs 1 to 4 follow, so SL_CHANNEL_n below equals n.
    ''' </summary>
    Public ReadOnly slFrequencyTypeArray() As String = {"Not Defined", "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4"}

    ''' <summary>
    ''' SL_CHANNEL_n is n, whereas SL_CHANNEL_DIGITAL_INPUT_n above is n - 1. The two schemes index
    ''' different lists (slFrequencyTypeArray and slChannelArray), so their values must not be
    ''' mixed.
    ''' </summary>
    Public SL_CHANNEL_NOT_DEFINED As Integer = 0
    Public SL_CHANNEL_1 As Integer = 1 '"Digital Input #1"
    Public SL_CHANNEL_2 As Integer = 2 '"Digital Input #2"
    Public SL_CHANNEL_3 As Integer = 3 '"Digital Input #3"
    Public SL_CHANNEL_4 As Integer = 4 '"Digital Input #4"

    ' electronic throttle control

    Public ETC_SENSOR_CHANNEL_NOT_DEFINED As Integer = 0
    ''' <summary>
    ''' 0 is not defined, and analog input n is code n for n from 1 to 8, matching
    ''' etcSensorChannelArray.
    ''' </summary>
    Public ETC_SENSOR_CHANNEL_ANALOG_1 As Integer = 1
    Public ETC_SENSOR_CHANNEL_ANALOG_2 As Integer = 2
    Public ETC_SENSOR_CHANNEL_ANALOG_3 As Integer = 3
    Public ETC_SENSOR_CHANNEL_ANALOG_4 As Integer = 4
    Public ETC_SENSOR_CHANNEL_ANALOG_5 As Integer = 5
    Public ETC_SENSOR_CHANNEL_ANALOG_6 As Integer = 6
    Public ETC_SENSOR_CHANNEL_ANALOG_7 As Integer = 7
    Public ETC_SENSOR_CHANNEL_ANALOG_8 As Integer = 8
    Public ETC_SENSOR_CHANNEL_DIGITAL_5 As Integer = 9

    Public ReadOnly etcSensorChannelArray() As String = {"Not Defined", _
                                                         "Analog #1", "Analog #2", "Analog #3", _
                                                         "Analog #4", "Analog #5", "Analog #6", _
                                                         "Analog #7", "Analog #8"}

    ''' <summary>
    ''' PWM output n is code n, with 0 not defined, matching the nine entries of etcPwmChannelArray.
    ''' </summary>
    Public ETC_PWM_CHANNEL_NOT_DEFINED As Integer = 0
    Public ETC_PWM_CHANNEL_PWM_1 As Integer = 1
    Public ETC_PWM_CHANNEL_PWM_2 As Integer = 2
    Public ETC_PWM_CHANNEL_PWM_3 As Integer = 3
    Public ETC_PWM_CHANNEL_PWM_4 As Integer = 4
    Public ETC_PWM_CHANNEL_PWM_5 As Integer = 5
    Public ETC_PWM_CHANNEL_PWM_6 As Integer = 6
    Public ETC_PWM_CHANNEL_PWM_7 As Integer = 7
    Public ETC_PWM_CHANNEL_PWM_8 As Integer = 8


    Public ReadOnly etcPwmChannelArray() As String = {"Not Defined", _
                                                      "Digital Output #1", "Digital Output #2", _
                                                      "Digital Output #3", "Digital Output #4", _
                                                      "Digital Output #5", "Digital Output #6", _
                                                      "Digital Output #7", "Digital Output #8"}


    ''' <summary>
    ''' Digital inputs 1 to 7 are codes 1 to 7, with 0 not defined, matching
    ''' etcDriverStatusChannelArray.
    ''' </summary>
    Public ETC_DRIVER_STATUS_CHANNEL_NOT_DEFINED As Integer = 0
    Public ETC_DRIVER_STATUS_CHANNEL_1 As Integer = 1
    Public ETC_DRIVER_STATUS_CHANNEL_2 As Integer = 2
    Public ETC_DRIVER_STATUS_CHANNEL_3 As Integer = 3
    Public ETC_DRIVER_STATUS_CHANNEL_4 As Integer = 4
    Public ETC_DRIVER_STATUS_CHANNEL_5 As Integer = 5
    Public ETC_DRIVER_STATUS_CHANNEL_6 As Integer = 6
    Public ETC_DRIVER_STATUS_CHANNEL_7 As Integer = 7


    Public ReadOnly etcDriverStatusChannelArray() As String = {"Not Defined", _
                                                               "Digital Input #1", "Digital Input #2", _
                                                               "Digital Input #3", "Digital Input #4", _
                                                               "Digital Input #5", "Digital Input #6", _
                                                               "Digital Input #7"}

    ''' <summary>
    ''' From code 1 up, each step doubles the rate: code c (1 to 4) is 125 * 2^(c - 1) kbit/s, so
    ''' code 3 gives 500. Code 0 switches the bus off.
    ''' </summary>
    Public CAN_BUS_RATE_OFF As Integer = 0
    Public CAN_BUS_RATE_125_K As Integer = 1
    Public CAN_BUS_RATE_250_K As Integer = 2
    Public CAN_BUS_RATE_500_K As Integer = 3
    Public CAN_BUS_RATE_1000_K As Integer = 4

    Public ReadOnly canBusRateArray() As String = {"Off", _
                                                   "125 kbit/sec", "250 kbit/sec", _
                                                   "500 kbit/sec", "1000 kbit/sec"}

    ' can  bus channels
    Public ReadOnly canBusChannelArray() As String = {"Not Definded", "User #1", _
                                                      "User #2", "User #3", _
                                                      "User #4", "User #5", _
                                                      "User #6", "User #7", "User #8"}

    ''' <summary>
    ''' 0 is none and user channel n is code n, one code per entry of canBusChannelArray.
    ''' </summary>
    Public CAN_BUS_CHANNAL_NONE As Integer = 0
    Public CAN_BUS_CHANNAL_USER_1 As Integer = 1
    Public CAN_BUS_CHANNAL_USER_2 As Integer = 2
    Public CAN_BUS_CHANNAL_USER_3 As Integer = 3
    Public CAN_BUS_CHANNAL_USER_4 As Integer = 4
    Public CAN_BUS_CHANNAL_USER_5 As Integer = 5
    Public CAN_BUS_CHANNAL_USER_6 As Integer = 6
    Public CAN_BUS_CHANNAL_USER_7 As Integer = 7
    Public CAN_BUS_CHANNAL_USER_8 As Integer = 8


    '***********************************************************************************************
    ' new password stuff

    Public ReadOnly passwordFeatureArray() As String = {"Setup Engine", _
                                                        "Setup Sensors", "User Data", _
                                                        "Diagnostics", "Fuel Table", _
                                                        "Ignition Table", "O2 Closed Loop", _
                                                        "Compensations", "Digital Outputs", "IAC", _
                                                        "User Inputs", "Digital Inputs", "Display - Engine Data", _
                                                        "Display - 3D/2D Plots", "Display - Real Time Plots", _
                                                        "Data Acquisition", "CAN Bus", "", "", _
                                                        "", "", "", "", "", _
                                                        "", "", "", "", _
                                                        "", "", "", "", "", "", "", _
                                                        "", "", ""}


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' new cylinder compensation stuff

    Public ReadOnly etcModeArray() As String = {"Manual", "TPS Control"}

    ''' <summary>
    ''' Manual is 0 and closed loop is 1. etcModeArray labels the closed-loop mode "TPS Control".
    ''' </summary>
    Public ETC_MODE_MANUAL As Integer = 0
    Public ETC_MODE_CLOSED_LOOP As Integer = 1
    ' fuel
    Public CYLINDER_COMP_FUEL_TYPE_RPM As Integer = 0
    ''' <summary>
    ''' Compensation axes for fuel are 0 RPM, 1 TPS and 2 MAP. The ignition codes below repeat the
    ''' same values and the same three labels.
    ''' </summary>
    Public CYLINDER_COMP_FUEL_TYPE_TPS As Integer = 1
    Public CYLINDER_COMP_FUEL_TYPE_MAP As Integer = 2

    Public ReadOnly cylinderCompFuelTypeArray() As String = {"RPM", "TPS", "MAP"}

    ' ignition
    Public CYLINDER_COMP_IGNITION_TYPE_RPM As Integer = 0
    Public CYLINDER_COMP_IGNITION_TYPE_TPS As Integer = 1
    Public CYLINDER_COMP_IGNITION_TYPE_MAP As Integer = 2

    Public ReadOnly cylinderCompIgnitionTypeArray() As String = {"RPM", "TPS", "MAP"}

    ' Data acquisition start condition
    Public ReadOnly dataAcqStartConditionArray() As String = {"Nothing", "RPM", _
                                                              "TPS", "MAP", "Air Temp", "Coolant Temp", _
                                                              "Analog #1", "Analog #2", "Analog #3", "Analog #4", _
                                                              "Analog #5", "Analog #6", "Analog #7", "Analog #8", _
                                                              "Frequency #1", "Frequency #2", "Frequency #3", "Frequency #4"}


    ''' <summary>
    ''' Codes 0 to 17 index dataAcqStartConditionArray: 0 nothing, RPM, TPS, MAP, air and coolant at
    ''' 1 to 5, analog input n at n + 5, and frequency input n at n + 13.
    ''' </summary>
    Public DATA_ACQ_START_CONDITION_NOTHING As Integer = 0
    Public DATA_ACQ_START_CONDITION_RPM As Integer = 1
    Public DATA_ACQ_START_CONDITION_TPS As Integer = 2
    Public DATA_ACQ_START_CONDITION_MAP As Integer = 3
    Public DATA_ACQ_START_CONDITION_AIR As Integer = 4
    Public DATA_ACQ_START_CONDITION_WATER As Integer = 5
    Public DATA_ACQ_START_CONDITION_ANALOG_1 As Integer = 6
    Public DATA_ACQ_START_CONDITION_ANALOG_2 As Integer = 7
    Public DATA_ACQ_START_CONDITION_ANALOG_3 As Integer = 8
    Public DATA_ACQ_START_CONDITION_ANALOG_4 As Integer = 9
    Public DATA_ACQ_START_CONDITION_ANALOG_5 As Integer = 10
    Public DATA_ACQ_START_CONDITION_ANALOG_6 As Integer = 11
    Public DATA_ACQ_START_CONDITION_ANALOG_7 As Integer = 12
    Public DATA_ACQ_START_CONDITION_ANALOG_8 As Integer = 13
    Public DATA_ACQ_START_CONDITION_FREQ_1 As Integer = 14
    Public DATA_ACQ_START_CONDITION_FREQ_2 As Integer = 15
    Public DATA_ACQ_START_CONDITION_FREQ_3 As Integer = 16
    Public DATA_ACQ_START_CONDITION_FREQ_4 As Integer = 17


    ''' <summary>
    ''' Eleven timeouts: index 0 is 0.5 s and index n from 1 to 10 is n seconds, so index 4 is 4.0
    ''' s. The leading spaces keep every label eight characters wide.
    ''' </summary>
    Public ReadOnly ethernetTimeOutArray() As String = {" 0.5 sec", " 1.0 sec", " 2.0 sec", " 3.0 sec", " 4.0 sec", " 5.0 sec", _
                                                        " 6.0 sec", " 7.0 sec", " 8.0 sec", " 9.0 sec", "10.0 sec"}


    ' array list for model selection
    Public ReadOnly modelConfigArray() As String = {"Not Specified", "YFZ450", "KFX450R", "LTR450", "DS450", "YFM700R"}

    ''' <summary>
    ''' VB bounds name the last index, so the array holds EXPANDER_ARRAY_INDEX_MAX + 1 elements.
    ''' ReadOnly only stops the field from being reassigned; the elements themselves can still be
    ''' written.
    ''' </summary>
    Public ReadOnly dataExpander(EXPANDER_ARRAY_INDEX_MAX) As dataExpanderType

    ' the following is used for Real Time Graphs
    Public FuelArrayMarkerColor(3) As System.Drawing.Color
    ''' <summary>
    ''' Four colors each, at indices 0 to 3. Until assigned, each element holds Color.Empty, the
    ''' default value of the Color structure.
    ''' </summary>
    Public IgnitionArrayMarkerColor(3) As System.Drawing.Color
    Public DesiredLambdaArrayMarkerColor(3) As System.Drawing.Color

    ' make this available in display selection
    Public ReadOnly displayFontArray() As String = {"10", "12", "16", "20", "28", "36", "48", "72"}
    ''' <summary>
    ''' Twenty-three sizes written as "a X b". The product of a and b never exceeds 12, reached by 2
    ''' X 6, 3 X 4, 4 X 3 and 6 X 2.
    ''' </summary>
    Public ReadOnly displaySizeArray() As String = {"1 X 1", "1 X 2", "1 X 3", "1 X 4", _
                                                    "1 X 5", "1 X 6", "2 X 1", "2 X 2", _
                                                    "2 X 3", "2 X 4", "2 X 5", "2 X 6", _
                                                    "3 X 1", "3 X 2", "3 X 3", "3 X 4", _
                                                    "4 X 1", "4 X 2", "4 X 3", _
                                                    "5 X 1", "5 X 2", "6 X 1", "6 X 2"}

    ''' <summary>
    ''' Three elements each, at indices 0 to 2. The second dimension of myDisplayNames below uses
    ''' the same 0 to 2 range.
    ''' </summary>
    Public myDisplaySize(2) As Byte
    Public myDisplayFont(2) As Byte
    Public myDisplayIncludeDigital(2) As Boolean
    ''' <summary>
    ''' A 97 by 3 byte grid: the first index runs 0 to 96 and the second 0 to 2.
    ''' </summary>
    Public myDisplayNames(96, 2) As Byte

    ' screen setup page
    Public AddSubFactor(10) As Single
    ''' <summary>
    ''' Eleven Single factors each, at indices 0 to 10, all starting at 0. A multiply factor that is
    ''' never assigned therefore yields zero rather than leaving a value unchanged.
    ''' </summary>
    Public MultDivideFactor(10) As Single
    Public afrMultFactor(10) As Single

    ' new stuff for 3d window
    Public saveWindow(DISPLAY_NAME_TC_NON_DRIVEN_2 - 1) As windowType

    ' trigger wheel configuration
    ' trigger wheel sharing of code
    ' EM3 code is used on EmTwo that is a good thing
    Public frm3DFuelPlot As New frm3dPlot(ecmFuel)
    ''' <summary>
    ''' Each plot form is constructed by its field initializer when the module initializes, giving
    ''' one instance per field. Its constructor argument is evaluated at that moment.
    ''' </summary>
    Public frm3DIgnitionPlot As New frm3dPlot(ecmIgnition)
    Public frm3DLambdaDesired As New frm3dPlot(ecmLambdaDesired)
    Public frm3DLambdaCorrection As New frm3dPlot(ecmLambdaCorrection)
    Public frm3dGraph As New frm3dPlot(compOrPwm)

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' trigger wheel work is being done

    Public triggerDiagnosticsTmpArray(TRIGGER_DIAGNOSTICS_ARRAY_MAX) As Byte
    ''' <summary>
    ''' Both temporary buffers hold TRIGGER_DIAGNOSTICS_ARRAY_MAX + 1 bytes. The per-signal arrays
    ''' below use a different bound, TRIGGER_DIAGNOSTICS_ARRAY_INDEX_MAX.
    ''' </summary>
    Public triggerDiagnosticsTmpArrayP1(TRIGGER_DIAGNOSTICS_ARRAY_MAX) As Byte

    ''' <summary>
    ''' The crank, cam, injector, coil, status and tooth arrays share one bound, so a single index
    ''' is valid in all six and in triggerDiagnosticArrayRpm.
    ''' </summary>
    Public triggerDiagnosticsArrayCrank(TRIGGER_DIAGNOSTICS_ARRAY_INDEX_MAX) As Byte
    Public triggerDiagnosticsArrayCam(TRIGGER_DIAGNOSTICS_ARRAY_INDEX_MAX) As Byte

    Public triggerDiagnosticsArrayInjector(TRIGGER_DIAGNOSTICS_ARRAY_INDEX_MAX) As Byte
    Public triggerDiagnosticsArrayCoil(TRIGGER_DIAGNOSTICS_ARRAY_INDEX_MAX) As Byte
    Public triggerDiagnosticsArrayStatus(TRIGGER_DIAGNOSTICS_ARRAY_INDEX_MAX) As Byte
    Public triggerDiagnosticsArrayTooth(TRIGGER_DIAGNOSTICS_ARRAY_INDEX_MAX) As Byte

    ''' <summary>
    ''' RPM values are UInt16, ranging 0 to 65535, while the other diagnostic arrays hold bytes from
    ''' 0 to 255.
    ''' </summary>
    Public triggerDiagnosticArrayRpm(TRIGGER_DIAGNOSTICS_ARRAY_INDEX_MAX) As UInt16

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    ' new stuff for other diagnostics

    ' mask for ontime data
    ' not equal to OTHER_CHARGE_TIME_CLIP_BIT this bit means the aplit time is the problem
    ' not equal to OTHER_OPEN_TIME_CLIP_BIT this bit means the out time is the problem
    Public OTHER_OPEN_TIME_CLIP_BIT As Byte = 1                       ' bit 0
    ''' <summary>
    ''' As single bits, the clip flags can be tested independently with And: a status byte of 3 has
    ''' both bits set, and 2 has only the charge bit.
    ''' </summary>
    Public OTHER_CHARGE_TIME_CLIP_BIT As Byte = 2                       ' bit 1


    ' new stuff for data acquisition file save
    Public Const MAXIMUM_FILES_ALLOWED As Integer = 100

    ' new stuff for data acq
    Public dataAcquisitionDirectory(128) As UInt16
    ''' <summary>
    ''' The directory holds 129 UInt16 entries (0 to 128) and the page 257 bytes (0 to 256), because
    ''' VB array bounds name the last index, not the count.
    ''' </summary>
    Public dataAcquisitionPage(256) As Byte

    ' dynamic setting of these variables
    Public numberOfEngineRevolutions As Integer
    ''' <summary>
    ''' Not initialized here, so both start at 0 until assigned. Any division by them must happen
    ''' after they are set.
    ''' </summary>
    Public numberOfCylinderRecordsPerFile As Integer

    ''' <summary>
    ''' Starts at 0 and keeps whatever value was last written.
    ''' </summary>
    Public numberOfCylinderRecordsCollected As Integer

    ' info about EM
    Public dataAcquisitionDataExpander(EXPANDER_ARRAY_INDEX_MAX) As dataExpanderType

    ' analog channels
    Public dataAcquisitionAnalogName(ANALOG_INPUT_CHANNEL_INDEX_MAX) As analogNameType
    ''' <summary>
    ''' The name, offset, scale and range arrays share the bound ANALOG_INPUT_CHANNEL_INDEX_MAX, so
    ''' one channel index addresses the matching entry in each.
    ''' </summary>
    Public dataAcquisitionAnalogOffset(ANALOG_INPUT_CHANNEL_INDEX_MAX) As analogCalType
    Public dataAcquisitionAnalogScale(ANALOG_INPUT_CHANNEL_INDEX_MAX) As analogCalType
    ' range of analog channels
    Public dataAcquisitionAnalogRange(ANALOG_INPUT_CHANNEL_INDEX_MAX) As Byte

    ' frequency input
    Public dataAcquisitionFrequencyName(FREQUENCY_INPUT_CHANNEL_INDEX_MAX) As analogNameType
    ''' <summary>
    ''' Frequency names and scales share FREQUENCY_INPUT_CHANNEL_INDEX_MAX as their bound, which is
    ''' separate from the analog bound.
    ''' </summary>
    Public dataAcquisitionFrequencyScale(FREQUENCY_INPUT_CHANNEL_INDEX_MAX) As analogCalType

    ' user channels
    Public dataAcquisitionUserChannel(ANALOG_INPUT_CHANNEL_INDEX_MAX) As Byte
    ''' <summary>
    ''' The user channel, type and name arrays reuse the analog channel bound, giving one slot per
    ''' analog index.
    ''' </summary>
    Public dataAcquisitionUserType(ANALOG_INPUT_CHANNEL_INDEX_MAX) As Byte
    Public dataAcquisitionUserInputName(ANALOG_INPUT_CHANNEL_INDEX_MAX) As analogNameType

    ' user close loop types
    Public dataAcquisitionUserInputType(ANALOG_INPUT_CHANNEL_INDEX_MAX) As Byte
    ''' <summary>
    ''' The closed-loop arrays share the same bound, so input i's user type, closed-loop type and
    ''' flag all sit at index i.
    ''' </summary>
    Public dataAcquisitionClosedLoopType(ANALOG_INPUT_CHANNEL_INDEX_MAX) As Byte
    Public dataAcquisitionClosedLoopFlag(ANALOG_INPUT_CHANNEL_INDEX_MAX) As Byte

    ' stuff for setting up data selection dialog
    Public dataAcquisitionSaveList(DA_TYPE_PAGE_MAX) As Byte

    ' stuff for save start and end of file 
    ' 101 index in external interface list of files to be shared with javascript
    Public dataAcquisitionFileStart(MAXIMUM_FILES_ALLOWED) As UInt16
    ''' <summary>
    ''' Start and end share the index range 0 to MAXIMUM_FILES_ALLOWED. That value is the only Const
    ''' in the module, so unlike the other numeric codes it cannot be reassigned at run time.
    ''' </summary>
    Public dataAcquisitionFileEnd(MAXIMUM_FILES_ALLOWED) As UInt16

    ' data acquisition file menu option colors
    Public ONLINE_COLOR As System.Drawing.Color = SystemColors.ScrollBar
    ''' <summary>
    ''' ONLINE_COLOR and OFFLINE_COLOR come from SystemColors, so they follow the system color
    ''' settings, while DISABLE_COLOR is a fixed named color.
    ''' </summary>
    Public OFFLINE_COLOR As System.Drawing.Color = SystemColors.AppWorkspace
    Public DISABLE_COLOR As System.Drawing.Color = System.Drawing.Color.LightGray

    ' click on window history
    Public realTimePlotChannel(WINDOW_AXIS_INDEX_MAX - 1) As Short
    ''' <summary>
    ''' One slot per axis, WINDOW_AXIS_INDEX_MAX in all (indices 0 to WINDOW_AXIS_INDEX_MAX - 1).
    ''' The channel, maximum and minimum for axis i share index i.
    ''' </summary>
    Public realTimePlotMax(WINDOW_AXIS_INDEX_MAX - 1) As Single
    Public realTimePlotMin(WINDOW_AXIS_INDEX_MAX - 1) As Single

    ' locations of trace sharing control y/n
    ' arrays use for drive to track
    Public temperatureArray(REV_LIMIT_BOOST_BIT - 1) As Short

    Public GRADIENT_TYPE_MAGNITUDE As Integer = 0
    ''' <summary>
    ''' GRADIENT_TYPE_MAGNITUDE and TRACER_TYPE_REAL_TIME are both 0 but belong to different
    ''' settings. The tracer types run 0 real time, 1 air-fuel ratio, 2 drive-to-tune.
    ''' </summary>
    Public TRACER_TYPE_REAL_TIME As Integer = 0
    Public TRACER_TYPE_AFR As Integer = 1
    Public TRACER_TYPE_DRIVE_2_TUNE As Integer = 2

    ' my ip address is used to get wireless information to the local host
    Public myIPHost As IPHostEntry = Dns.GetHostEntry(Dns.GetHostName)

    ' new stuff for undo arrays
    ' undo array flags are used to enabled and disable undo button
    Public undoFuelArrayFlag(MAX_UNDO_COUNT - 1) As Boolean
    ''' <summary>
    ''' Indexed as (fuel index, load index, undo slot), with MAX_UNDO_COUNT slots numbered 0 to
    ''' MAX_UNDO_COUNT - 1 that pair one to one with undoFuelArrayFlag. The total size is
    ''' (FUEL_ARRAY_MAX + 1) * (FUEL_ARRAY_MAX_LOAD + 1) * MAX_UNDO_COUNT bytes.
    ''' </summary>
    Public undoFuelArray(FUEL_ARRAY_MAX, FUEL_ARRAY_MAX_LOAD, MAX_UNDO_COUNT - 1) As Byte

    Public undoIgnitionArrayFlag(MAX_UNDO_COUNT - 1) As Boolean
    ''' <summary>
    ''' Same layout as the fuel undo store, with its own table bounds, so a slot index is shared
    ''' with undoIgnitionArrayFlag.
    ''' </summary>
    Public undoIgnitionArray(IGNITION_ARRAY_MAX, IGNITION_ARRAY_MAX_LOAD, MAX_UNDO_COUNT - 1) As Byte

    Public undoLambdaArrayFlag(MAX_UNDO_COUNT - 1) As Boolean
    ''' <summary>
    ''' One flag per slot again. The snapshots are Byte while lambdaArray below is Single, so any
    ''' value copied between them passes through a conversion.
    ''' </summary>
    Public undoLambdaArray(LAMBDA_ARRAY_MAX, LAMBDA_ARRAY_MAX_LOAD, MAX_UNDO_COUNT - 1) As Byte

    ''' <summary>
    ''' The four lambda arrays have identical bounds, so the same two indices address the matching
    ''' cell in each. Total and Factor are Single, and Counts is Long.
    ''' </summary>
    Public lambdaArray(LAMBDA_ARRAY_MAX, LAMBDA_ARRAY_MAX_LOAD) As Single
    Public lambdaArrayTotal(LAMBDA_ARRAY_MAX, LAMBDA_ARRAY_MAX_LOAD) As Single
    ''' <summary>
    ''' A Long counter allows about 9.2 × 10^18 before overflow, far above Integer's limit of
    ''' 2147483647.
    ''' </summary>
    Public lambdaArrayCounts(LAMBDA_ARRAY_MAX, LAMBDA_ARRAY_MAX_LOAD) As Long
    Public lambdaArrayFactor(LAMBDA_ARRAY_MAX, LAMBDA_ARRAY_MAX_LOAD) As Single

End Module
