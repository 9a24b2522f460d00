' Loads one saved binary calibration layout from a BinaryReader into the shared
' frmGlobal.arrayData and frmGlobal.engineData objects, field by field, in the exact order the
' bytes sit in the stream, so each read both stores a value and moves the position for the next
' one. ReadData_V_5 reads the load and rpm indices and then the three map tables, keeping only the
' tables that index selects (0 all, 1 fuel, 2 ignition, 3 desired lambda with its flags) and
' reading but dropping the others. Only index 0 goes on through the long master setup section and
' the two-byte trailer. versionFlag decides which later sections hold real fields and which are
' padding to skip. After a True result, fixVersionStuff is called with versionFlag plus one and
' writes default values into the fields the shorter layouts do not contain.
#Region "Imports"

Imports System.IO
Imports System.IO.Ports
Imports System.Drawing.Drawing2D
Imports System.Text.RegularExpressions
Imports System.Net.Sockets

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Read Data V5"
    ''' <summary>
    ''' Returns True when the stream has been read through for the chosen index and, on a full load,
    ''' when the closing two bytes match. Returns False when the start-marker test fails, when the
    ''' trailer does not match, or after any exception. The caller must pass a reader already
    ''' positioned at the load-type byte, because nothing here seeks. Values go straight into
    ''' frmGlobal as they are read, so a failure part way through leaves everything read so far in
    ''' place, including the replaced load and rpm indices.
    ''' </summary>
    Private Function ReadData_V_5(ByVal bReader As BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean

        ' bTemp, sTemp and sTempS are sinks for bytes that must be consumed to keep the stream
        ' aligned but are not stored anywhere. bTemp and bTemp1 also receive the two trailer bytes
        ' checked at the end.
        Dim bTemp As Byte
        Dim bTemp1 As Byte
        ' optionEnable only drives the warning for single-table loads. It starts True and is
        ' cleared by any index value that differs from the one already loaded. It never stops the
        ' read.
        Dim optionEnable As Boolean
        Dim errorMessage As String
        Dim sTemp As UShort
        Dim sTempS As Short
        Dim msg As myMsgBoxAnswer

        Dim x As Integer
        Dim y As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer

        ' The incoming indices are first collected here so they can be compared with the loaded
        ' ones before anything is overwritten. Both arrays are sized from the current loadArray
        ' and rpmArray bounds, so the file must hold exactly UBound+1 values for each axis. For
        ' example, a loadArray declared 0 To 15 makes this read 16 UInt16 values, 32 bytes.
        Dim tempLoadList As Object() = New Object(UBound(frmGlobal.arrayData.loadArray)) {}
        Dim tempRpmList As Object() = New Object(UBound(frmGlobal.arrayData.rpmArray)) {}

        Try

            ' The result starts as True. Only three things set it to False: the start-marker test,
            ' the trailer test on a full load, or the Catch.
            optionEnable = True
            ReadData_V_5 = True

            'Start with Load Indices
            frmGlobal.engineData.loadType = bReader.ReadByte()

            'Reading Open Time Range Type
            frmGlobal.engineData.openTimeRangeType = bReader.ReadByte()

            ' Each value is two bytes, low byte first, as BinaryReader reads them. A single
            ' mismatch anywhere in the axis clears optionEnable, and nothing sets it back to True.
            For i = 0 To UBound(frmGlobal.arrayData.loadArray)
                tempLoadList(i) = bReader.ReadUInt16()
                If (tempLoadList(i) <> frmGlobal.arrayData.loadArray(i)) Then
                    optionEnable = False
                End If
            Next
            'Next do RPM's
            For j = 0 To UBound(frmGlobal.arrayData.rpmArray)
                tempRpmList(j) = bReader.ReadUInt16()
                ' Load and rpm mismatches clear the same flag, so the warning cannot tell which
                ' axis changed.
                If (tempRpmList(j) <> frmGlobal.arrayData.rpmArray(j)) Then optionEnable = False
            Next

            'Checking to see if they match the current table
            If index = 3 Or index = 1 Or index = 2 Then
                ' Only single-table loads (index 1, 2 or 3) warn. In those loads the tables not
                ' being loaded keep their old values while the axes are replaced underneath them.
                ' A full load with index 0 replaces every table and shows no warning. The warning
                ' does not stop anything: reading continues and the new indices are applied either
                ' way.
                If optionEnable = False Then msg = myMsgBox("Load or RPM Indices were" & vbCrLf & "different from current." & _
                                                        "Other tables maybe affected!", myMsgBoxType.Critical)
            End If

            'Next set the indices to the array list
            For j = 0 To UBound(frmGlobal.arrayData.rpmArray)
                ' The new axes are copied in before the start-marker test below. A file that then
                ' fails that test still leaves rpmArray and loadArray holding its values.
                frmGlobal.arrayData.rpmArray(j) = tempRpmList(j)
            Next
            For j = 0 To UBound(frmGlobal.arrayData.loadArray)
                frmGlobal.arrayData.loadArray(j) = tempLoadList(j)
            Next

            'Reading next set of load and rpm indexes
            'for future use
            For i = 0 To 25
                ' 26 reserved bytes are read and dropped to reach the start marker. Changing this
                ' count shifts every later field, and the marker test would then read the wrong
                ' byte.
                bTemp = bReader.ReadByte()
            Next

            'Just to be sure look for the valid first table data
            bTemp = bReader.ReadByte()
            ' Byte 170 is expected just before the first table. A mismatch shows a message and
            ' stops reading before any table is touched, and the result is False.
            If bTemp <> 170 Then
                MsgBox("File Error")
                ReadData_V_5 = False
                Exit Function
            End If

            'read each table 
            If index = 0 Or index = 1 Then
                'fuel injector
                For i = 0 To frmGlobal.arrayData.rpmPoints
                    ' The fuel table is read one rpm row at a time, loadPoints+1 UInt16 values per
                    ' row, for rpmPoints+1 rows. For example, rpmPoints = 15 and loadPoints = 15
                    ' gives 256 values, 512 bytes. The nesting order has to match the order the
                    ' data was written in, or rows and columns trade places.
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.fuel.raw(i, j) = bReader.ReadUInt16()
                    Next j
                Next i
            Else
                ' When fuel is not selected, the same rpmPoints+1 by loadPoints+1 grid of UInt16
                ' values is still consumed into sTemp. This keeps the ignition table that follows
                ' starting at the right byte, while the fuel table in memory is left untouched.
                For i = 0 To frmGlobal.arrayData.rpmPoints
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        sTemp = bReader.ReadUInt16()
                    Next j
                Next i
            End If

            ' Ignition uses the same scheme: it is kept for index 0 or 2 and read and dropped for
            ' any other index.
            If index = 0 Or index = 2 Then
                'Ignition
                For i = 0 To frmGlobal.arrayData.rpmPoints
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.ignition.raw(i, j) = bReader.ReadUInt16()
                    Next j
                Next i
            Else
                For i = 0 To frmGlobal.arrayData.rpmPoints
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        sTemp = bReader.ReadUInt16()
                    Next j
                Next i
            End If

            ' The desired-lambda part is two grids in a row. The first holds one UInt16 per cell
            ' for the lambda targets; the second holds one byte per cell for the correction flags.
            ' Both are kept only for index 0 or 3.
            If index = 0 Or index = 3 Then
                'desired lambda
                For i = 0 To frmGlobal.arrayData.rpmPoints
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.desiredLambda.raw(i, j) = bReader.ReadUInt16()
                    Next j
                Next i

                'lambda correction flag
                For i = 0 To frmGlobal.arrayData.rpmPoints
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.lambdaCorrectionFlagArray(i, j) = bReader.ReadByte()
                    Next j
                Next i
            Else
                ' The dropped path must read the same widths in the same order, two bytes per cell
                ' and then one byte per cell, or everything after it is misaligned. With a 16 by
                ' 16 grid that is 512 bytes and then 256 bytes.
                For i = 0 To frmGlobal.arrayData.rpmPoints
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        sTemp = bReader.ReadUInt16()
                    Next j
                Next i

                For i = 0 To frmGlobal.arrayData.rpmPoints
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        bTemp = bReader.ReadByte()
                    Next j
                Next i
            End If

            'Continue with master setup here
            If (index = 0) Then
                ' Only a full load continues here. For index 1, 2 or 3 the reader stops after the
                ' lambda flags: the rest of the stream stays unread, no trailer is checked, and
                ' the result stays True. Every field below sits at a fixed position, so inserting,
                ' removing or changing the width of any read shifts all later fields and makes the
                ' trailer test read the wrong two bytes.
                frmGlobal.engineData.systemTempType = bReader.ReadByte()              'ZOO system temp type A, B or raw counts
                frmGlobal.engineData.systemPressureType = bReader.ReadByte()          'ZOP system pressure type in kpa, psi or raw counts
                frmGlobal.engineData.numberOfTachPulsesType = bReader.ReadByte()      'ZOQ number of tach pulses per rev (pt4 - pt12)
                frmGlobal.engineData.numberOfCylindersType = bReader.ReadByte()       'ZOR number of cylinders (2-20) for firing order
                frmGlobal.engineData.mapSensorType = bReader.ReadByte()               'ZOS map sensor type  (0 - 1.0 bar, 1 - 2.5 bar, 2 - 4 bar)
                frmGlobal.engineData.tpsSensorType = bReader.ReadByte()               'ZOT tps sensor (0-5V Unipolar, or 0-0.5,4.5V Bipolar 1%, 3%, 5%, 10% threshold)
                frmGlobal.engineData.airTempSensorType = bReader.ReadByte()           'ZOU air temp sensor type (-40 to 110 deg C or off)
                frmGlobal.engineData.waterTempSensorType = bReader.ReadByte()         'ZOV water temp sensor type (-40 to 110 deg C or off
                frmGlobal.engineData.triggerWheelType = bReader.ReadByte()            'ZOW trigger wheel type weighted or linear
                frmGlobal.engineData.triggerSensorType = bReader.ReadByte()           'ZOX trigger sensor type (0-5V Unipolar, or 0-0.5,4.5V Bipolar 1%, 3%, 5%, 10% threshold)
                frmGlobal.engineData.syncPulsesType = bReader.ReadByte()              'ZOY Syncrhonous pulses per cam shaft rev
                frmGlobal.engineData.syncSensorType = bReader.ReadByte()              'ZOZ sync sensor type (0-5V Unipolar, or 0-0.5,4.5V Bipolar 1%, 3%, 5%, 10% threshold)
                frmGlobal.engineData.injectionType = bReader.ReadByte()               'ZPO injection mode type (off, 1/4 rev, 1/2 rev, 1 rev, 2 rev, 4 rev 2 rev injection period
                frmGlobal.engineData.ignitionType = bReader.ReadByte()                'ZPP ignition timing type (off = fixed volt or trig, fixed and crank)
                ' A single byte after the type fields is consumed and not stored.
                bTemp = bReader.ReadByte()

                'Read In First Group of cal data
                frmGlobal.engineData.tpsSensorMaxVolts = bReader.ReadUInt16()         'ZPQ maximum volts for TPS upper point voltage
                frmGlobal.engineData.tpsSensorMinVolts = bReader.ReadUInt16()         'ZPR miniumum Volts for TPS lower point voltage
                frmGlobal.engineData.triggerReferenceAngle = bReader.ReadUInt16()     'ZPS  reference angle from line to tooth
                frmGlobal.engineData.minOpenTime = bReader.ReadUInt16()               'ZPT minimum opentime, used for injection characterization
                frmGlobal.engineData.peakCurrent = bReader.ReadUInt16()               'ZPU amount of peak current in mamps (i.e. 5000*1000 = 5A)
                frmGlobal.engineData.holdCurrent = bReader.ReadUInt16()               'ZPV amouth of hold current in mamps (i.e. 5000*1000 = 5A
                frmGlobal.engineData.fuelAngle = bReader.ReadInt16()                  'ZPW fuel angle from opposing (firing order relative base from exhaust of one)
                'cylinder - used for firing order display and scope interpration
                frmGlobal.engineData.primaryRevLimitRpm = bReader.ReadUInt16()        'ZPX high rpm revlimit
                ' The two rev limit type fields are read as UInt16, two bytes each, unlike the
                ' one-byte type fields in the first group. Their width is part of the layout.
                frmGlobal.engineData.primaryRevLimitType = bReader.ReadUInt16()       'ZPY high rpm revlimit type
                frmGlobal.engineData.secondaryRevLimitRpm = bReader.ReadUInt16()      'ZPZ high rpm revlimit
                frmGlobal.engineData.secondaryRevLimitType = bReader.ReadUInt16()     'ZQ0 high rpm revlimit type
                frmGlobal.engineData.fuelEnable = bReader.ReadByte()                  'Enable Fuel Pulses (for test/troubleshooting)
                frmGlobal.engineData.fuelCompAirEnable = bReader.ReadByte()           'ZQ2 fuel AT compensation enable
                frmGlobal.engineData.fuelCompWaterEnable = bReader.ReadByte()         'ZQ3 fuel WT compensation enable
                frmGlobal.engineData.fuelCompBatteryEnable = bReader.ReadByte()       'ZQ4 fuel battery compensation enable
                frmGlobal.engineData.fuelCompStartingEnable = bReader.ReadByte()      'ZQ5 starting fuel enable
                frmGlobal.engineData.fuelCompAccelEnable = bReader.ReadByte()         'ZQ6 fuel Accel enable
                frmGlobal.engineData.fuelCompDecelEnable = bReader.ReadByte()         'ZQ7 fuel decel enable
                frmGlobal.engineData.ignitionEnable = bReader.ReadByte()              'ZQ8 ignition compensation enable
                frmGlobal.engineData.ignitionCompAirEnable = bReader.ReadByte()       'ZQ9 ignition AT compensation enable
                frmGlobal.engineData.ignitionCompWaterEnable = bReader.ReadByte()     'ZR0 ignition WT compensation enable
                frmGlobal.engineData.ignitionCompStartingEnable = bReader.ReadByte()  'ZR1 starting IGSTART enable

                'MSN starting ignition BLANK
                sTemp = bReader.ReadUInt16()

                'Read in the starting fuel data
                sTemp = bReader.ReadUInt16()                         'ZR3 fuel starting RPM 0=off
                ' These starting-fuel words, like the two words just before them, are consumed and
                ' not stored. Their only effect is on the stream position.
                sTemp = bReader.ReadUInt16()                         'ZR4 fuel starting delay time 8 every ignition event (period/8)
                sTemp = bReader.ReadUInt16()                         'ZR5 starting fuel preprime pulses
                sTemp = bReader.ReadUInt16()                         'ZR6 unused fuel preprime pulse time

                ' startingFuelRpm, startingIgnitionAngle and startingIgnitionRpm are read again in
                ' the later starting fuel and table 63 parts of this section. Those later reads
                ' overwrite the values read here, as they do for fuelCompStartingEnable and
                ' ignitionCompStartingEnable.
                frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16()          'ZR7 starting fuel RPM
                sTemp = bReader.ReadUInt16()                         'ZR8 starting fuel pulses
                frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16()     'ZR9 starting ignition angle
                frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16()      'ZS0 IGSTART ignition angle
                ' Five unused words, ten bytes, are skipped.
                sTemp = bReader.ReadUInt16()                         'ZS1 unused
                sTemp = bReader.ReadUInt16()                         'ZS2 unused
                sTemp = bReader.ReadUInt16()                         'ZS3 unused
                sTemp = bReader.ReadUInt16()                         'ZS4 unused
                sTemp = bReader.ReadUInt16()                         'ZS5 unused

                frmGlobal.engineData.decelFuelCompRpm = bReader.ReadUInt16()         'ZS6
                frmGlobal.engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16()   'ZS7
                frmGlobal.engineData.decelFuelCompRpmDelta = bReader.ReadUInt16()    'ZS8

                'Read in charge time constants
                For index = 0 To UBound(frmGlobal.engineData.chargeTimeArray)   'ZS9 - ZWF
                    ' From this loop on, the ByVal parameter index is reused as a loop counter.
                    ' Inside this branch it no longer holds the caller's table choice, so any new
                    ' test of the selection must come before this point. Each array here is filled
                    ' for its full declared length, which means the number of bytes read depends
                    ' on how engineData declares chargeTimeArray and the arrays that follow.
                    frmGlobal.engineData.chargeTimeArray(index) = bReader.ReadUInt16()   'ZS9 - ZWF
                Next

                'Read In Battery Fuel Comp Array
                For index = 0 To UBound(frmGlobal.engineData.batteryFuelCompArray)  'ZWG - ZWO
                    frmGlobal.engineData.batteryFuelCompArray(index) = bReader.ReadUInt16() 'ZWG - ZWO
                Next

                'Reading BLANKS
                For index = 0 To 8                                  'ZWP - ZXB
                    ' Nine signed words, 18 bytes, are consumed and discarded.
                    sTempS = bReader.ReadInt16()                    'ZWP - ZXB
                Next

                For index = 0 To UBound(frmGlobal.engineData.digitalOutputType)     'ZXC - ZXM
                    ' Three separate runs are read in this order, each as long as its own array:
                    ' digital output types, digital output values, digital input types. The types
                    ' take one byte each, while the output values take two.
                    frmGlobal.engineData.digitalOutputType(index) = bReader.ReadByte()           'ZXC - ZXM
                Next

                For index = 0 To UBound(frmGlobal.engineData.digitalOutputValues)   'ZXN - ZXX
                    frmGlobal.engineData.digitalOutputValues(index) = bReader.ReadInt16()        'ZXN - ZXX
                Next

                For index = 0 To UBound(frmGlobal.engineData.digitalInputType)      'ZXY - ZYI
                    frmGlobal.engineData.digitalInputType(index) = bReader.ReadByte()            'ZXY - ZYI
                Next

                For index = 0 To UBound(frmGlobal.engineData.extraArray)            'ZYJ - ZZQ
                    ' extraArray is stored as raw bytes here. On a full load that reaches the
                    ' trailer, frmEthernet.decodeExtraArray is called after everything has been
                    ' read.
                    frmGlobal.engineData.extraArray(index) = bReader.ReadByte()                  'ZYJ - ZZQ
                Next

                ' Most iac settings in this group are read again in the table 58 part further on:
                ' iacEnable, iacPolarity, iacType, iacGainP, iacRpmDeadBand, iacRpmStart,
                ' iacTpsPercent, iacDesiredPositionManual and iacMode. The values read there are
                ' the ones that remain. The four desired-position fields and the two idle rpms are
                ' read only here.
                frmGlobal.engineData.iacEnable = bReader.ReadByte()                          'ZZP
                frmGlobal.engineData.iacPolarity = bReader.ReadByte()                        'ZZQ
                frmGlobal.engineData.iacType = bReader.ReadByte()
                frmGlobal.engineData.iacGainP = bReader.ReadInt16()
                ' The word between the P gain and the start position is consumed and not stored.
                sTempS = bReader.ReadInt16()
                frmGlobal.engineData.iacDesiredPositionStart = bReader.ReadInt16()
                frmGlobal.engineData.iacDesiredPositionPark = bReader.ReadInt16()
                frmGlobal.engineData.iacDesiredPositionMin = bReader.ReadInt16()
                frmGlobal.engineData.iacDesiredPositionMax = bReader.ReadInt16()
                frmGlobal.engineData.iacIdleRpm0 = bReader.ReadInt16()
                frmGlobal.engineData.iacIdleRpm1 = bReader.ReadInt16()
                frmGlobal.engineData.iacRpmStart = bReader.ReadInt16()
                frmGlobal.engineData.iacTpsPercent = bReader.ReadInt16()
                frmGlobal.engineData.iacRpmDeadBand = bReader.ReadInt16()
                frmGlobal.engineData.everOtherRevOpenTime = bReader.ReadUInt16()
                frmGlobal.engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte()
                frmGlobal.engineData.peakAndHoldEnable = bReader.ReadByte()
                ' dataAcqSaveList is filled in pieces across the layout: elements 0 to 3 here, 4
                ' to 8 after the pwm tables, and 9 to 14 after the test light flags. Elements 15
                ' to 19 are read only when versionFlag is not 0, and 20 to 22 only when it is 3 or
                ' more.
                frmGlobal.engineData.dataAcqSaveList(0) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(1) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(2) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(3) = bReader.ReadByte()
                frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16()
                frmGlobal.engineData.iacMode = bReader.ReadByte()
                frmGlobal.engineData.modelSpecificSetup = bReader.ReadByte()
                frmGlobal.engineData.barometerType = bReader.ReadByte()
                frmGlobal.engineData.barometerChannel = bReader.ReadByte()
                frmGlobal.engineData.barometerLatch = bReader.ReadByte()
                frmGlobal.engineData.fuelCompBaroEnable = bReader.ReadByte()
                frmGlobal.engineData.ignitionCompBaroEnable = bReader.ReadByte()
                ' lambdaEnable is read here and again a few fields later in the master setup, and
                ' the second value is the one kept.
                frmGlobal.engineData.lambdaEnable = bReader.ReadByte()
                ' The barometer fuel compensation run is unsigned words and the ignition run is
                ' signed words. Each run is as long as its own array.
                For index = 0 To UBound(frmGlobal.engineData.baroFuelCompArray)
                    frmGlobal.engineData.baroFuelCompArray(index) = bReader.ReadUInt16()
                Next
                For index = 0 To UBound(frmGlobal.engineData.baroIgnCompArray)
                    frmGlobal.engineData.baroIgnCompArray(index) = bReader.ReadInt16()
                Next

                'Reading Swapped Tables
                'fuel
                For i = 0 To frmGlobal.arrayData.rpmPoints
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        ' The swapped copies of fuel, ignition, desired lambda and the lambda
                        ' flags use the same rpm-by-load grid and row order as the main tables.
                        ' They are read in full on every full load.
                        frmGlobal.arrayData.fuelSwapped(i, j) = bReader.ReadUInt16()
                    Next
                Next

                'ignition
                For i = 0 To frmGlobal.arrayData.rpmPoints
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.ignitionSwapped(i, j) = bReader.ReadUInt16()
                    Next
                Next

                'desired lambda and lambda correction flag
                For i = 0 To frmGlobal.arrayData.rpmPoints
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.desiredLambdaSwapped(i, j) = bReader.ReadUInt16()
                    Next
                Next

                For i = 0 To frmGlobal.arrayData.rpmPoints
                    For j = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.lambdaCorrectionFlagSwapped(i, j) = bReader.ReadByte()
                    Next
                Next

                'Back to Master set-up
                frmGlobal.engineData.triggerPolarityType = bReader.ReadByte()
                frmGlobal.engineData.triggerPeakType = bReader.ReadByte()
                frmGlobal.engineData.syncPolarityType = bReader.ReadByte()
                frmGlobal.engineData.syncPeakType = bReader.ReadByte()
                frmGlobal.engineData.lambdaSensorType = bReader.ReadByte()
                frmGlobal.engineData.lambda1SensorChannel = bReader.ReadByte()
                frmGlobal.engineData.lambdaEnable = bReader.ReadByte()
                frmGlobal.engineData.lambdaTransport = bReader.ReadUInt16()
                frmGlobal.engineData.lambdaResponse = bReader.ReadUInt16()
                frmGlobal.engineData.lambda1Cal_0V = bReader.ReadUInt16()
                frmGlobal.engineData.lambda1Cal_5V = bReader.ReadUInt16()
                frmGlobal.engineData.lambda1Cal_1_Lambda_Volt = bReader.ReadUInt16()
                frmGlobal.engineData.lambdaMaxStfEvents = bReader.ReadUInt16()
                frmGlobal.engineData.lambdaMaxStf = bReader.ReadInt16()
                frmGlobal.engineData.lambdaMaxLtf = bReader.ReadInt16()
                frmGlobal.engineData.lambdaLtfStep = bReader.ReadInt16()
                frmGlobal.engineData.lambdaStfStep = bReader.ReadInt16()
                frmGlobal.engineData.lambdaDeadband = bReader.ReadInt16()
                frmGlobal.engineData.lambdaMaxPosTpsRate = bReader.ReadInt16()
                frmGlobal.engineData.lambdaMinTemp = bReader.ReadInt16()
                frmGlobal.engineData.floodClearEnable = bReader.ReadByte()
                ' Two signed words are consumed and dropped.
                sTempS = bReader.ReadInt16()
                sTempS = bReader.ReadInt16()
                frmGlobal.engineData.lambdaStartupDelay = bReader.ReadUInt16()
                frmGlobal.engineData.lambdaStfDeadband = bReader.ReadInt16()
                frmGlobal.engineData.primaryRevLimitDeadband = bReader.ReadUInt16()
                frmGlobal.engineData.secondaryRevLimitDeadband = bReader.ReadUInt16()
                frmGlobal.engineData.dataAcqStartChannel = bReader.ReadByte()
                frmGlobal.engineData.dataAcqStartAndOr = bReader.ReadByte()
                frmGlobal.engineData.dataAcqStartCondition = bReader.ReadByte()
                frmGlobal.engineData.dataAcqUpdateCountMax = bReader.ReadByte()

                'names and calibration data
                For index = 0 To 7
                    ' Each of the eight analog channels is an 8-byte name followed by 8
                    ' calibration bytes in which scale and offset bytes alternate: scale byte 0,
                    ' offset byte 0, scale byte 1, and so on. Both calibration reads must stay in
                    ' the same x loop to split them correctly. Each channel takes 16 bytes, 128 in
                    ' total.
                    For x = 0 To 7
                        frmGlobal.engineData.analogChannelName(index).nameArray(x) = bReader.ReadByte()
                    Next
                    ' nameString is rebuilt from the bytes just read with ByteArrayToString, so it
                    ' matches the file rather than an earlier load.
                    frmGlobal.engineData.analogChannelName(index).nameString = ByteArrayToString(frmGlobal.engineData.analogChannelName(index).nameArray)

                    For x = 0 To 3
                        frmGlobal.engineData.analogChannelScale(index).calArray(x) = bReader.ReadByte()
                        frmGlobal.engineData.analogChannelOffset(index).calArray(x) = bReader.ReadByte()
                    Next

                    ' Each 4-byte group is turned into the Single calValue with ByteArrayToSingle,
                    ' and only after all four bytes are in calArray.
                    frmGlobal.engineData.analogChannelScale(index).calValue = ByteArrayToSingle(frmGlobal.engineData.analogChannelScale(index).calArray)
                    frmGlobal.engineData.analogChannelOffset(index).calValue = ByteArrayToSingle(frmGlobal.engineData.analogChannelOffset(index).calArray)
                Next

                ' The four frequency channels use the same name-then-calibration layout but have a
                ' scale and no offset. After this single enable byte, each channel takes 12 bytes,
                ' 48 in total.
                frmGlobal.engineData.frequencyChannelEnable = bReader.ReadByte()

                For index = 0 To 3
                    For x = 0 To 7
                        frmGlobal.engineData.frequencyChannelName(index).nameArray(x) = bReader.ReadByte()
                    Next
                    frmGlobal.engineData.frequencyChannelName(index).nameString = ByteArrayToString(frmGlobal.engineData.frequencyChannelName(index).nameArray)

                    For x = 0 To 3
                        frmGlobal.engineData.frequencyChannelScale(index).calArray(x) = bReader.ReadByte()
                    Next

                    frmGlobal.engineData.frequencyChannelScale(index).calValue = ByteArrayToSingle(frmGlobal.engineData.frequencyChannelScale(index).calArray)
                Next

                ' Bounds come in lower-then-upper pairs for each sensor: tps, air temp, water
                ' temp, map and barometer.
                frmGlobal.engineData.tpsSensorLowerBounds = bReader.ReadInt16()
                frmGlobal.engineData.tpsSensorUpperBounds = bReader.ReadInt16()
                frmGlobal.engineData.airTempLowerBounds = bReader.ReadInt16()
                frmGlobal.engineData.airTempUpperBounds = bReader.ReadInt16()
                frmGlobal.engineData.waterTempLowerBounds = bReader.ReadInt16()
                frmGlobal.engineData.waterTempUpperBounds = bReader.ReadInt16()
                frmGlobal.engineData.mapSensorLowerBounds = bReader.ReadInt16()
                frmGlobal.engineData.mapSensorUpperBounds = bReader.ReadInt16()
                frmGlobal.engineData.barometerLowerBounds = bReader.ReadInt16()
                frmGlobal.engineData.barometerUpperBounds = bReader.ReadInt16()
                frmGlobal.engineData.peakAndHoldAdaptiveEnable = bReader.ReadByte()

                ' Each of the eight entries is three unsigned words in the order delay, duty,
                ' flyback. The three arrays are interleaved per entry rather than stored one after
                ' another.
                For index = 0 To 7
                    frmGlobal.engineData.peakAndHoldDelay(index) = bReader.ReadUInt16()
                    frmGlobal.engineData.peakAndHoldDuty(index) = bReader.ReadUInt16()
                    frmGlobal.engineData.peakAndHoldFlyback(index) = bReader.ReadUInt16()
                Next

                frmGlobal.engineData.basicModeEnable = bReader.ReadByte()
                frmGlobal.engineData.basicModeRevLimitBump = bReader.ReadByte()

                ' Fuel and ignition values alternate for the three basic-mode points, so fuel
                ' point 0 is followed by ignition point 0.
                For index = 0 To 2
                    frmGlobal.engineData.basicModeFuelArray(index) = bReader.ReadInt16()
                    frmGlobal.engineData.basicModeIgnitionArray(index) = bReader.ReadInt16()
                Next

                frmGlobal.engineData.stagedEnable = bReader.ReadByte()
                frmGlobal.engineData.stagedLoadIndex = bReader.ReadByte()
                frmGlobal.engineData.stagedRpmIndex = bReader.ReadByte()
                frmGlobal.engineData.boostRevLimitType = bReader.ReadUInt16()
                frmGlobal.engineData.boostRevLimitMap = bReader.ReadUInt16()
                frmGlobal.engineData.boostRevLimitDeadband = bReader.ReadUInt16()
                frmGlobal.engineData.fastInterruptType = bReader.ReadByte()              'fast interrupt
                frmGlobal.engineData.fastInterruptDelayIndex = bReader.ReadByte()
                frmGlobal.engineData.pwmFrequencyIndexA = bReader.ReadByte()
                frmGlobal.engineData.pwmFrequencyIndexB = bReader.ReadByte()

                ' This is the first of three passes over pwm. Each entry gives enable, xType and
                ' yType as bytes, then its axes as alternating x and y signed words, then its
                ' two-dimensional byte table row by row. The arm and start fields come in a second
                ' pass later in this section, and the closed-loop fields come in a third pass only
                ' when versionFlag is not 0.
                For index = 0 To UBound(frmGlobal.engineData.pwm)
                    With frmGlobal.engineData.pwm(index)
                        .enable = bReader.ReadByte()
                        .xType = bReader.ReadByte()
                        .yType = bReader.ReadByte()
                        ' The loop takes its bound from xArray and writes yArray at the same
                        ' index, so yArray must be at least as long as xArray.
                        For x = 0 To UBound(frmGlobal.engineData.pwm(index).xArray)
                            .xArray(x) = bReader.ReadInt16()
                            .yArray(x) = bReader.ReadInt16()
                        Next
                        For x = 0 To UBound(frmGlobal.engineData.pwm(index).array, 1)
                            For y = 0 To UBound(frmGlobal.engineData.pwm(index).array, 2)
                                .array(x, y) = bReader.ReadByte()
                            Next
                        Next
                    End With
                Next

                frmGlobal.engineData.dataAcqSaveList(4) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(5) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(6) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(7) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(8) = bReader.ReadByte()
                frmGlobal.engineData.engineType = bReader.ReadByte()
                frmGlobal.engineData.modelConfig = bReader.ReadByte()

                ' Each comp entry is its load axis, then its temperature axis, then its table.
                ' UBound with no dimension argument gives the first dimension, so i walks rows and
                ' j walks columns.
                For index = 0 To UBound(frmGlobal.engineData.comp)                   'comp tables
                    With frmGlobal.engineData.comp(index)
                        For i = 0 To UBound(frmGlobal.engineData.comp(index).loadArray)         'load first
                            .loadArray(i) = bReader.ReadInt16()
                        Next
                        For i = 0 To UBound(frmGlobal.engineData.comp(index).tempArray)         'then temp
                            .tempArray(i) = bReader.ReadInt16()
                        Next
                        For i = 0 To UBound(frmGlobal.engineData.comp(index).array)             'then array
                            For j = 0 To UBound(frmGlobal.engineData.comp(index).array, 2)
                                .array(i, j) = bReader.ReadInt16()
                            Next
                        Next
                    End With
                Next
                'Contains fuelAngleArray
                For index = 0 To UBound(frmGlobal.engineData.fuelAngleArray)         'fuel angle now is an array
                    ' fuelAngleArray is stored separately from the single fuelAngle word read in
                    ' the first calibration group, and both are kept.
                    frmGlobal.engineData.fuelAngleArray(index) = bReader.ReadInt16()
                Next
                ' Spare unsigned words and then spare signed words are stored rather than skipped,
                ' so their values are kept in engineData.
                For index = 0 To UBound(frmGlobal.engineData.UIextraS)
                    frmGlobal.engineData.UIextraS(index) = bReader.ReadUInt16()
                Next
                For index = 0 To UBound(frmGlobal.engineData.SIextraS)
                    frmGlobal.engineData.SIextraS(index) = bReader.ReadInt16()
                Next

                'table 1
                frmGlobal.engineData.user1TempSensorType = bReader.ReadByte()
                frmGlobal.engineData.user2TempSensorType = bReader.ReadByte()

                ' Four sensors with three resistance points each, stored as unsigned words with
                ' the point index running fastest. This takes 24 bytes.
                For index = 0 To 3
                    For x = 0 To 2
                        frmGlobal.engineData.tempSensorResistance(index, x) = bReader.ReadUInt16()
                    Next
                Next

                'table 2
                For index = 0 To 3
                    ' Each of the four analog cut entries is a channel byte, a type byte and two
                    ' signed cut points. That is 6 bytes per entry and 24 in all.
                    frmGlobal.engineData.analogCutChannel(index) = bReader.ReadByte()
                    frmGlobal.engineData.analogCutType(index) = bReader.ReadByte()

                    For x = 0 To 1
                        frmGlobal.engineData.analogCutPoints(index, x) = bReader.ReadInt16()
                    Next
                Next

                'table 3
                bTemp = bReader.ReadByte()
                frmGlobal.engineData.mapSensorUpperCal = bReader.ReadInt16()
                frmGlobal.engineData.mapSensorLowerCal = bReader.ReadInt16()
                frmGlobal.engineData.barometerUpperCal = bReader.ReadInt16()
                frmGlobal.engineData.barometerLowerCal = bReader.ReadInt16()
                frmGlobal.engineData.ignitionAngleMax = bReader.ReadInt16()
                frmGlobal.engineData.ignitionAngleMin = bReader.ReadInt16()
                frmGlobal.engineData.dataAcqStartValue = bReader.ReadInt16()
                frmGlobal.engineData.dataAcqStartGreaterLess = bReader.ReadByte()
                frmGlobal.engineData.tcType = bReader.ReadByte()
                frmGlobal.engineData.tcEnable = bReader.ReadByte()
                frmGlobal.engineData.tcChannel(0) = bReader.ReadByte()
                frmGlobal.engineData.tcChannel(1) = bReader.ReadByte()
                frmGlobal.engineData.tcChannel(2) = bReader.ReadByte()
                frmGlobal.engineData.tcChannel(3) = bReader.ReadByte()
                frmGlobal.engineData.tcPulses(0) = bReader.ReadByte()
                frmGlobal.engineData.tcPulses(1) = bReader.ReadByte()
                frmGlobal.engineData.tcDistance(0) = bReader.ReadUInt16()
                frmGlobal.engineData.tcDistance(1) = bReader.ReadUInt16()
                frmGlobal.engineData.tcAverageFactor(0) = bReader.ReadByte()
                frmGlobal.engineData.tcAverageFactor(1) = bReader.ReadByte()
                frmGlobal.engineData.tcDesiredValue = bReader.ReadInt16()
                frmGlobal.engineData.tcMaxIgnitionReduction = bReader.ReadInt16()
                frmGlobal.engineData.tcMaxIgnitionCutPercent = bReader.ReadInt16()
                frmGlobal.engineData.tcGainP = bReader.ReadInt16()
                frmGlobal.engineData.tcGainI = bReader.ReadInt16()
                frmGlobal.engineData.tcCutGainP = bReader.ReadInt16()
                frmGlobal.engineData.tcCutGainI = bReader.ReadInt16()
                bTemp = bReader.ReadByte()
                ' Eight cylinder tooth bytes are followed by eight offset-angle bytes, one byte
                ' per cylinder in each run.
                frmGlobal.engineData.cylinderTooth(0) = bReader.ReadByte()
                frmGlobal.engineData.cylinderTooth(1) = bReader.ReadByte()
                frmGlobal.engineData.cylinderTooth(2) = bReader.ReadByte()
                frmGlobal.engineData.cylinderTooth(3) = bReader.ReadByte()
                frmGlobal.engineData.cylinderTooth(4) = bReader.ReadByte()
                frmGlobal.engineData.cylinderTooth(5) = bReader.ReadByte()
                frmGlobal.engineData.cylinderTooth(6) = bReader.ReadByte()
                frmGlobal.engineData.cylinderTooth(7) = bReader.ReadByte()
                frmGlobal.engineData.cylinderOffsetAngle(0) = bReader.ReadByte()
                frmGlobal.engineData.cylinderOffsetAngle(1) = bReader.ReadByte()
                frmGlobal.engineData.cylinderOffsetAngle(2) = bReader.ReadByte()
                frmGlobal.engineData.cylinderOffsetAngle(3) = bReader.ReadByte()
                frmGlobal.engineData.cylinderOffsetAngle(4) = bReader.ReadByte()
                frmGlobal.engineData.cylinderOffsetAngle(5) = bReader.ReadByte()
                frmGlobal.engineData.cylinderOffsetAngle(6) = bReader.ReadByte()
                frmGlobal.engineData.cylinderOffsetAngle(7) = bReader.ReadByte()
                frmGlobal.engineData.lambda1UpperBounds = bReader.ReadInt16()
                frmGlobal.engineData.lambda1LowerBounds = bReader.ReadInt16()
                frmGlobal.engineData.syncTooth = bReader.ReadByte()
                frmGlobal.engineData.airTempFilterType = bReader.ReadByte()
                frmGlobal.engineData.waterTempFilterType = bReader.ReadByte()
                frmGlobal.engineData.mapFilterType = bReader.ReadByte()
                frmGlobal.engineData.tpsFilterType = bReader.ReadByte()
                frmGlobal.engineData.baroFilterType = bReader.ReadByte()
                frmGlobal.engineData.lambda1FilterType = bReader.ReadByte()
                frmGlobal.engineData.analogChannelFilter(0) = bReader.ReadByte()
                frmGlobal.engineData.analogChannelFilter(1) = bReader.ReadByte()
                frmGlobal.engineData.analogChannelFilter(2) = bReader.ReadByte()
                frmGlobal.engineData.analogChannelFilter(3) = bReader.ReadByte()
                frmGlobal.engineData.analogChannelFilter(4) = bReader.ReadByte()
                frmGlobal.engineData.analogChannelFilter(5) = bReader.ReadByte()
                frmGlobal.engineData.analogChannelFilter(6) = bReader.ReadByte()
                frmGlobal.engineData.analogChannelFilter(7) = bReader.ReadByte()

                '       table 47
                frmGlobal.engineData.fuelCompMapEnable = bReader.ReadByte()
                frmGlobal.engineData.ignitionCompMapEnable = bReader.ReadByte()

                ' Map compensation is three interleaved signed words per point, in the order map,
                ' fuel, ignition. All three arrays are indexed by mapCompMapArray's bound, so the
                ' fuel and ignition arrays must be at least that long.
                For index = 0 To UBound(frmGlobal.engineData.mapCompMapArray)
                    frmGlobal.engineData.mapCompMapArray(index) = bReader.ReadInt16()
                    frmGlobal.engineData.mapCompFuelArray(index) = bReader.ReadInt16()
                    frmGlobal.engineData.mapCompIgnitionArray(index) = bReader.ReadInt16()
                Next

                For index = 0 To UBound(frmGlobal.engineData.digitalInputFixedAdvance)
                    frmGlobal.engineData.digitalInputFixedAdvance(index) = bReader.ReadInt16()
                Next

                frmGlobal.engineData.lambdaMinRpm = bReader.ReadInt16()
                frmGlobal.engineData.lambdaMaxRpm = bReader.ReadInt16()
                frmGlobal.engineData.lambdaMinLoad = bReader.ReadInt16()
                frmGlobal.engineData.lambdaMaxLoad = bReader.ReadInt16()

                'table 48
                For index = 0 To UBound(frmGlobal.engineData.user)
                    ' Each user entry is three header bytes (enable, type, channel). These are
                    ' followed by typeArray and channelArray values alternating as signed words,
                    ' for the length of typeArray.
                    frmGlobal.engineData.user(index).enable = bReader.ReadByte()
                    frmGlobal.engineData.user(index).type = bReader.ReadByte()
                    frmGlobal.engineData.user(index).channel = bReader.ReadByte()

                    For i = 0 To UBound(frmGlobal.engineData.user(index).typeArray)
                        frmGlobal.engineData.user(index).typeArray(i) = bReader.ReadInt16()
                        frmGlobal.engineData.user(index).channelArray(i) = bReader.ReadInt16()
                    Next
                Next

                frmGlobal.engineData.smartCoilEnable = bReader.ReadByte()
                frmGlobal.engineData.infoLightEnable1 = bReader.ReadByte()
                frmGlobal.engineData.infoLightEnable2 = bReader.ReadByte()

                'start table 49
                frmGlobal.engineData.cylinderCompFuelType = bReader.ReadByte()
                ' The input axis comes first. The value table follows with k, its second
                ' dimension, running fastest.
                For i = 0 To UBound(frmGlobal.engineData.cylinderCompFuelInputArray)
                    frmGlobal.engineData.cylinderCompFuelInputArray(i) = bReader.ReadInt16()
                Next
                For j = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 1)
                    For k = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 2)
                        frmGlobal.engineData.cylinderCompFuelValueArray(j, k) = bReader.ReadInt16()
                    Next
                Next

                'table 50
                For index = 0 To UBound(frmGlobal.engineData.iacRpmBump)
                    ' iacRpmBump is filled here and filled again in the table 59 part, so these
                    ' values are replaced by the later ones. The bytes still have to be consumed
                    ' here to keep the position.
                    frmGlobal.engineData.iacRpmBump(index) = bReader.ReadInt16()
                Next
                frmGlobal.engineData.cylinderCompFuelEnable = bReader.ReadByte()
                frmGlobal.engineData.frequencyChannelFilter(0) = bReader.ReadByte()
                frmGlobal.engineData.frequencyChannelFilter(1) = bReader.ReadByte()
                frmGlobal.engineData.frequencyChannelFilter(2) = bReader.ReadByte()
                frmGlobal.engineData.frequencyChannelFilter(3) = bReader.ReadByte()
                ' iacRpmFilterType is read again in the table 58 part, and that later value is the
                ' one kept.
                frmGlobal.engineData.iacRpmFilterType = bReader.ReadByte()
                frmGlobal.engineData.tcMinTps = bReader.ReadInt16()
                frmGlobal.engineData.tcMinNonDrivenSpeed = bReader.ReadUInt16()

                'table 51
                'this is the TC Tps array
                frmGlobal.engineData.tcDesiredArray.xType = bReader.ReadByte()
                frmGlobal.engineData.tcDesiredArray.yType = bReader.ReadByte()

                ' Unlike the pwm entries, this table comes before its axes: the table row by row
                ' first, then all x values, then all y values.
                For index = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 1)
                    For j = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 2)
                        frmGlobal.engineData.tcDesiredArray.array(index, j) = bReader.ReadInt16()
                    Next
                Next

                For index = 0 To UBound(frmGlobal.engineData.tcDesiredArray.xArray)
                    frmGlobal.engineData.tcDesiredArray.xArray(index) = bReader.ReadInt16()
                Next
                For index = 0 To UBound(frmGlobal.engineData.tcDesiredArray.yArray)
                    frmGlobal.engineData.tcDesiredArray.yArray(index) = bReader.ReadInt16()
                Next

                ' 84 bytes are consumed and dropped before the digital input names.
                For index = 0 To 83
                    bTemp = bReader.ReadByte()
                Next

                'table 52
                For index = 0 To UBound(frmGlobal.engineData.digitalInputName)
                    ' Digital input names and then digital output names are read for the full
                    ' length of each nameArray. Each nameString is built right after its own bytes
                    ' are read.
                    For x = 0 To UBound(frmGlobal.engineData.digitalInputName(index).nameArray)
                        frmGlobal.engineData.digitalInputName(index).nameArray(x) = bReader.ReadByte()
                    Next
                    frmGlobal.engineData.digitalInputName(index).nameString = ByteArrayToString(frmGlobal.engineData.digitalInputName(index).nameArray)
                Next

                'table 53
                For index = 0 To UBound(frmGlobal.engineData.digitalOutputName)
                    For x = 0 To UBound(frmGlobal.engineData.digitalOutputName(index).nameArray)
                        frmGlobal.engineData.digitalOutputName(index).nameArray(x) = bReader.ReadByte()
                    Next
                    frmGlobal.engineData.digitalOutputName(index).nameString = ByteArrayToString(frmGlobal.engineData.digitalOutputName(index).nameArray)
                Next

                'Back to Global Defaults
                frmGlobal.engineData.lambdaDisplayType = bReader.ReadByte()
                frmGlobal.engineData.lambdaPrimaryStochRatio = bReader.ReadUInt16()
                frmGlobal.engineData.lambdaSecondaryStochRatio = bReader.ReadUInt16()
                frmGlobal.engineData.digitalInputDirection = bReader.ReadByte()
                ' iacUpdateRate and iacStartTime are read here and again in the table 58 part,
                ' where the later values replace these.
                frmGlobal.engineData.iacUpdateRate = bReader.ReadUInt16()
                frmGlobal.engineData.iacStartTime = bReader.ReadUInt16()
                frmGlobal.engineData.tcFilterType(0) = bReader.ReadByte()
                frmGlobal.engineData.tcFilterType(1) = bReader.ReadByte()
                frmGlobal.engineData.tcFilterType(2) = bReader.ReadByte()
                frmGlobal.engineData.tcFilterType(3) = bReader.ReadByte()

                For index = 0 To 9
                    frmGlobal.engineData.digitalOutputTestLightFlag(index) = bReader.ReadByte()
                Next

                ' The word after the test light flags is consumed and not stored.
                sTemp = bReader.ReadUInt16()                             'Fixed Injection Pairing
                frmGlobal.engineData.dataAcqSaveList(9) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(10) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(11) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(12) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(13) = bReader.ReadByte()
                frmGlobal.engineData.dataAcqSaveList(14) = bReader.ReadByte()

                'Not using any of this here
                For index = 0 To 228
                    ' 229 bytes are skipped to reach the data expander part. This count is fixed
                    ' by the layout and is not derived from any array.
                    bTemp = bReader.ReadByte()
                Next

                'Now we have some data expander stuff
                frmGlobal.engineData.dataExpanderMode = bReader.ReadByte()
                ' Each data expander entry is its name bytes, then its offset bytes, then its
                ' scale bytes, each run as long as its array. The conversions to nameString,
                ' offsetValue and scaleValue happen only after all three runs of that entry are in
                ' place.
                For j = 0 To UBound(frmGlobal.dataExpander)
                    For i = 0 To UBound(frmGlobal.dataExpander(j).nameArray)
                        frmGlobal.dataExpander(j).nameArray(i) = bReader.ReadByte()
                    Next

                    For i = 0 To UBound(frmGlobal.dataExpander(j).offsetArray)
                        frmGlobal.dataExpander(j).offsetArray(i) = bReader.ReadByte()
                    Next

                    For i = 0 To UBound(frmGlobal.dataExpander(j).scaleArray)
                        frmGlobal.dataExpander(j).scaleArray(i) = bReader.ReadByte()
                    Next

                    frmGlobal.dataExpander(j).nameString = frmGlobal.ByteArrayToString(frmGlobal.dataExpander(j).nameArray)
                    frmGlobal.dataExpander(j).offsetValue = frmGlobal.ByteArrayToSingle(frmGlobal.dataExpander(j).offsetArray)
                    frmGlobal.dataExpander(j).scaleValue = frmGlobal.ByteArrayToSingle(frmGlobal.dataExpander(j).scaleArray)
                Next

                'PID Settings
                'new table 58

                frmGlobal.engineData.iacEnable = bReader.ReadByte()
                frmGlobal.engineData.iacPolarity = bReader.ReadByte()
                frmGlobal.engineData.iacType = bReader.ReadByte()
                frmGlobal.engineData.iacGainP = bReader.ReadInt16()
                frmGlobal.engineData.iacGainI = bReader.ReadInt16()
                frmGlobal.engineData.iacGainD = bReader.ReadInt16()
                frmGlobal.engineData.iacRpmDeadBand = bReader.ReadInt16()
                frmGlobal.engineData.iacMaxRpm = bReader.ReadInt16()
                frmGlobal.engineData.iacMaxLoad = bReader.ReadInt16()
                frmGlobal.engineData.iacRpmStart = bReader.ReadInt16()
                frmGlobal.engineData.iacMinPosition = bReader.ReadInt16()
                frmGlobal.engineData.iacMaxPosition = bReader.ReadInt16()
                frmGlobal.engineData.iacStepRateType = bReader.ReadByte()
                frmGlobal.engineData.iacPowerLevelType = bReader.ReadByte()
                frmGlobal.engineData.iacRpmFilterType = bReader.ReadByte()
                frmGlobal.engineData.iacLoadType = bReader.ReadByte()
                frmGlobal.engineData.iacTempType = bReader.ReadByte()
                frmGlobal.engineData.iacTpsPercent = bReader.ReadInt16()
                frmGlobal.engineData.iacStartTime = bReader.ReadUInt16()
                frmGlobal.engineData.iacUpdateRate = bReader.ReadUInt16()
                frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16()
                frmGlobal.engineData.iacMode = bReader.ReadByte()
                frmGlobal.engineData.iacIgnCompEnable = bReader.ReadByte()

                'new table 59
                For i = 0 To UBound(frmGlobal.engineData.iacLoadArray)
                    ' Table 59 mixes widths. The load and temperature axes are signed words and
                    ' the park table is bytes with k fastest. These are followed by target rpm
                    ' words, start position bytes, target position bytes, and two runs of ignition
                    ' compensation words. Each loop's read method must match its array's width.
                    frmGlobal.engineData.iacLoadArray(i) = bReader.ReadInt16()
                Next

                For i = 0 To UBound(frmGlobal.engineData.iacTempArray)
                    frmGlobal.engineData.iacTempArray(i) = bReader.ReadInt16()
                Next

                For j = 0 To UBound(frmGlobal.engineData.iacParkArray, 1)
                    For k = 0 To UBound(frmGlobal.engineData.iacParkArray, 2)
                        frmGlobal.engineData.iacParkArray(j, k) = bReader.ReadByte()
                    Next
                Next

                For j = 0 To UBound(frmGlobal.engineData.iacTargetRpmArray)
                    frmGlobal.engineData.iacTargetRpmArray(j) = bReader.ReadInt16()
                Next

                For j = 0 To UBound(frmGlobal.engineData.iacStartPositionArray)
                    frmGlobal.engineData.iacStartPositionArray(j) = bReader.ReadByte()
                Next

                For j = 0 To UBound(frmGlobal.engineData.iacTargetPositionArray)
                    frmGlobal.engineData.iacTargetPositionArray(j) = bReader.ReadByte()
                Next

                For j = 0 To UBound(frmGlobal.engineData.iacIgnCompArray)
                    frmGlobal.engineData.iacIgnCompArray(j) = bReader.ReadInt16()
                Next

                For j = 0 To UBound(frmGlobal.engineData.iacIgnTargetErrorArray)
                    frmGlobal.engineData.iacIgnTargetErrorArray(j) = bReader.ReadInt16()
                Next

                ' This is the second fill of iacRpmBump, and these are the values that remain.
                For j = 0 To UBound(frmGlobal.engineData.iacRpmBump)
                    frmGlobal.engineData.iacRpmBump(j) = bReader.ReadInt16()
                Next

                'Next starting fuel

                frmGlobal.engineData.fuelCompStartingEnable = bReader.ReadByte()                 'Starting Fuel Enable 
                frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16()
                sTemp = bReader.ReadUInt16()
                sTemp = bReader.ReadUInt16()
                frmGlobal.engineData.startingFuelTempType = bReader.ReadByte()             'starting Fuel Temperature Input

                For i = 0 To UBound(frmGlobal.engineData.startingFuelTempArray)
                    frmGlobal.engineData.startingFuelTempArray(i) = bReader.ReadInt16()
                Next
                ' startingFuelBeforeArray is two-dimensional and is read with its second index
                ' running fastest. The other starting-fuel runs are one-dimensional.
                For j = 0 To UBound(frmGlobal.engineData.startingFuelBeforeArray, 1)
                    For k = 0 To UBound(frmGlobal.engineData.startingFuelBeforeArray, 2)
                        frmGlobal.engineData.startingFuelBeforeArray(j, k) = bReader.ReadInt16()
                    Next
                Next
                For j = 0 To UBound(frmGlobal.engineData.startingFuelAfterArray)
                    frmGlobal.engineData.startingFuelAfterArray(j) = bReader.ReadInt16()
                Next
                For j = 0 To UBound(frmGlobal.engineData.startingFuelDelayArray)
                    frmGlobal.engineData.startingFuelDelayArray(j) = bReader.ReadInt16()
                Next
                For j = 0 To UBound(frmGlobal.engineData.startingFuelDecayArray)
                    frmGlobal.engineData.startingFuelDecayArray(j) = bReader.ReadInt16()
                Next
                For j = 0 To UBound(frmGlobal.engineData.startingFuelTimeArray)
                    frmGlobal.engineData.startingFuelTimeArray(j) = bReader.ReadUInt16()
                Next

                ' The starting ignition enable, rpm and angle read here replace the values read in
                ' the first calibration group.
                frmGlobal.engineData.ignitionCompStartingEnable = bReader.ReadByte()

                'table 63

                frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16()
                frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16()

                frmGlobal.engineData.accelType = bReader.ReadByte()
                frmGlobal.engineData.accelTempType = bReader.ReadByte()   'Accel Temperature Type
                'Next Accel

                For j = 0 To UBound(frmGlobal.engineData.accelBaseArray)
                    ' Ten accel arrays are interleaved per point, 20 bytes per point, and all are
                    ' indexed by accelBaseArray's bound. For example, eight points take 160 bytes.
                    ' Reordering these ten lines changes which array each word lands in.
                    frmGlobal.engineData.accelBaseArray(j) = bReader.ReadInt16()
                    frmGlobal.engineData.accelRateArray(j) = bReader.ReadInt16()
                    frmGlobal.engineData.accelTimeArray(j) = bReader.ReadInt16()
                    frmGlobal.engineData.accelTimeRpmArray(j) = bReader.ReadInt16()
                    frmGlobal.engineData.accelLoadArray(j) = bReader.ReadInt16()
                    frmGlobal.engineData.accelLoadCompArray(j) = bReader.ReadInt16()
                    frmGlobal.engineData.accelRpmArray(j) = bReader.ReadInt16()
                    frmGlobal.engineData.accelRpmCompArray(j) = bReader.ReadInt16()
                    frmGlobal.engineData.accelTempArray(j) = bReader.ReadInt16()
                    frmGlobal.engineData.accelTempCompArray(j) = bReader.ReadInt16()
                Next

                frmGlobal.engineData.triggerFilterType = bReader.ReadByte()
                frmGlobal.engineData.cylinderCompIgnitionType = bReader.ReadByte()
                frmGlobal.engineData.cylinderCompIgnitionEnable = bReader.ReadByte()

                For i = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionInputArray)
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(i) = bReader.ReadInt16()
                Next
                For i = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 1)
                    For j = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 2)
                        frmGlobal.engineData.cylinderCompIgnitionValueArray(i, j) = bReader.ReadInt16()
                    Next
                Next
                frmGlobal.engineData.missingToothSensitivityType = bReader.ReadByte()

                'Now another table of starting fuel.
                For i = 0 To UBound(frmGlobal.engineData.startingFuelPrimingPulseArray)
                    frmGlobal.engineData.startingFuelPrimingPulseArray(i) = bReader.ReadUInt16()
                Next

                'table 64
                frmGlobal.engineData.accelDecelTimePercent = bReader.ReadByte()
                frmGlobal.engineData.lambda2SensorChannel = bReader.ReadByte()
                frmGlobal.engineData.lambda2Cal_0V = bReader.ReadUInt16()
                frmGlobal.engineData.lambda2Cal_5V = bReader.ReadUInt16()
                frmGlobal.engineData.lambda2Cal_1_Lambda_Volt = bReader.ReadUInt16()

                'table 65
                frmGlobal.engineData.lambda2UpperBounds = bReader.ReadInt16()
                frmGlobal.engineData.lambda2LowerBounds = bReader.ReadInt16()
                frmGlobal.engineData.lambda2InjectorMapping = bReader.ReadByte()
                frmGlobal.engineData.lambda2FilterType = bReader.ReadByte()
                frmGlobal.engineData.mafLowerBounds = bReader.ReadUInt16()
                frmGlobal.engineData.mafUpperBounds = bReader.ReadUInt16()
                frmGlobal.engineData.mafSensorChannel = bReader.ReadByte()
                frmGlobal.engineData.mafSensorType = bReader.ReadByte()
                frmGlobal.engineData.mafFilterType = bReader.ReadByte()

                'Contains maf calibration curve
                For x = 0 To 15
                    ' The MAF curve is 16 voltage points followed by 16 grams-per-second points.
                    ' These are two separate runs rather than pairs, 64 bytes in all. The bound 16
                    ' is fixed in the loop rather than taken from the arrays.
                    frmGlobal.engineData.mafSensorVoltageCal(x) = bReader.ReadInt16()
                Next

                For y = 0 To 15
                    frmGlobal.engineData.mafSensorGramsPerSecCal(y) = bReader.ReadInt16()
                Next

                frmGlobal.engineData.canBusRate = bReader.ReadByte()
                frmGlobal.engineData.canBusChannelList(0) = bReader.ReadByte()
                frmGlobal.engineData.canBusChannelList(1) = bReader.ReadByte()
                frmGlobal.engineData.lcEnable = bReader.ReadByte()
                frmGlobal.engineData.lcType = bReader.ReadByte()
                frmGlobal.engineData.lcArmChannel = bReader.ReadByte()
                frmGlobal.engineData.lcArmInvertFlag = bReader.ReadByte()
                frmGlobal.engineData.lcStartChannel = bReader.ReadByte()
                frmGlobal.engineData.lcStartInvertFlag = bReader.ReadByte()

                frmGlobal.engineData.lcRevLimitRpmDeadBand = bReader.ReadInt16()

                ' The lc time array and the lc rev limit rpm array are eight signed words each,
                ' read one run after the other.
                For i = 0 To 7
                    frmGlobal.engineData.lcTimeArray(i) = bReader.ReadInt16()
                Next

                For i = 0 To 7
                    frmGlobal.engineData.lcRevLimitRpmArray(i) = bReader.ReadInt16()
                Next

                frmGlobal.engineData.iacControlTime = bReader.ReadByte()

                ' A byte between iacControlTime and the uav fields is dropped.
                bTemp = bReader.ReadByte()

                frmGlobal.engineData.uavEnable = bReader.ReadByte()
                frmGlobal.engineData.uavFuelFlowRate = bReader.ReadUInt16()
                frmGlobal.engineData.uavFuelPressureRefFlag = bReader.ReadByte()
                frmGlobal.engineData.uavFuelResetPort = bReader.ReadByte()
                frmGlobal.engineData.uavFuelCorrectionMaxFactor = bReader.ReadUInt16()
                ' One byte and two signed words after the uav correction factor are dropped.
                bTemp = bReader.ReadByte()
                sTempS = bReader.ReadInt16()
                sTempS = bReader.ReadInt16()

                ' This is the second pass over pwm, in the same entry order as the first. Each
                ' entry is 8 bytes of arm and start data: byte, byte, word, byte, byte, word.
                For index = 0 To UBound(frmGlobal.engineData.pwm)
                    With frmGlobal.engineData.pwm(index)
                        .armChannel = bReader.ReadByte()
                        .armCondition = bReader.ReadByte()
                        .armValue = bReader.ReadInt16()
                        .startChannel = bReader.ReadByte()
                        .startCondition = bReader.ReadByte()
                        .startValue = bReader.ReadInt16()
                    End With
                Next

                frmGlobal.engineData.pulse2syncChannel = bReader.ReadByte()
                frmGlobal.engineData.pulse2SyncDelta = bReader.ReadUInt16()
                frmGlobal.engineData.pulse2SyncPercent = bReader.ReadUInt16()
                frmGlobal.engineData.pulse2SyncRpm = bReader.ReadUInt16()
                frmGlobal.engineData.iacDisableValue = bReader.ReadInt16()

                frmGlobal.engineData.iacDisableCondition = bReader.ReadByte()
                frmGlobal.engineData.iacDisableChannel = bReader.ReadByte()

                frmGlobal.engineData.run2SyncEnable = bReader.ReadByte()

                frmGlobal.engineData.cylinderOrder(0) = bReader.ReadByte()
                frmGlobal.engineData.cylinderOrder(1) = bReader.ReadByte()
                frmGlobal.engineData.cylinderOrder(2) = bReader.ReadByte()
                frmGlobal.engineData.cylinderOrder(3) = bReader.ReadByte()


                frmGlobal.engineData.barometerLoadMax = bReader.ReadInt16()
                frmGlobal.engineData.barometerRpmMax = bReader.ReadUInt16()
                frmGlobal.engineData.barometerDelayTime = bReader.ReadUInt16()

                frmGlobal.engineData.lambdaEnableDelayTime = bReader.ReadUInt16()
                frmGlobal.engineData.lambdaMaxNegTpsRate = bReader.ReadInt16()
                frmGlobal.engineData.startingIgnitionCycles = bReader.ReadUInt16()
                frmGlobal.engineData.startingIgnitionFireOnToothEdgeFlag = bReader.ReadByte()

                ' versionFlag 0 marks the layout without this extended section: 227 bytes are
                ' skipped in its place. The fields below then keep their current values until
                ' fixVersionStuff(1) gives them defaults after a True result. Any non-zero flag
                ' reads the section as fields.
                If versionFlag = 0 Then
                    For index = 0 To 226
                        bTemp = bReader.ReadByte()
                    Next
                Else
                    frmGlobal.engineData.slArmChannel = bReader.ReadByte()
                    frmGlobal.engineData.slArmInvertFlag = bReader.ReadByte()
                    frmGlobal.engineData.slChannel = bReader.ReadByte()
                    frmGlobal.engineData.slDeadBand = bReader.ReadUInt16()
                    frmGlobal.engineData.slDistance = bReader.ReadUInt16()
                    frmGlobal.engineData.slEnable = bReader.ReadByte()
                    frmGlobal.engineData.slFilterType = bReader.ReadByte()
                    frmGlobal.engineData.slMaxSpeed = bReader.ReadUInt16()
                    frmGlobal.engineData.slPulses = bReader.ReadUInt16()
                    frmGlobal.engineData.slType = bReader.ReadByte()

                    ' Five charge-time rows, each a voltage word, an rpm word and five value
                    ' bytes. That is 9 bytes per row and 45 in all.
                    For i = 0 To 4
                        frmGlobal.engineData.chargeTimeVoltArray(i) = bReader.ReadUInt16()
                        frmGlobal.engineData.chargeTimeRpmArray(i) = bReader.ReadUInt16()
                        For j = 0 To 4
                            frmGlobal.engineData.chargeTimeValueArray(i, j) = bReader.ReadByte()
                        Next
                    Next

                    frmGlobal.engineData.airTempSensorOutOfRangeValue = bReader.ReadInt16()
                    frmGlobal.engineData.waterTempSensorOutOfRangeValue = bReader.ReadInt16()
                    frmGlobal.engineData.mapSensorOutOfRangeValue = bReader.ReadInt16()
                    frmGlobal.engineData.tpsSensorOutOfRangeValue = bReader.ReadInt16()
                    frmGlobal.engineData.barometerSensorOutOfRangeValue = bReader.ReadInt16()
                    frmGlobal.engineData.lambda1SensorOutOfRangeValue = bReader.ReadInt16()
                    frmGlobal.engineData.lambda2SensorOutOfRangeValue = bReader.ReadInt16()
                    frmGlobal.engineData.mafSensorOutOfRangeValue = bReader.ReadInt16()

                    frmGlobal.engineData.canBusChannelList(2) = bReader.ReadByte()
                    frmGlobal.engineData.canBusChannelList(3) = bReader.ReadByte()

                    frmGlobal.engineData.canBusChannelMapping(0) = bReader.ReadByte()
                    frmGlobal.engineData.canBusChannelMapping(1) = bReader.ReadByte()
                    frmGlobal.engineData.canBusChannelMapping(2) = bReader.ReadByte()
                    frmGlobal.engineData.canBusChannelMapping(3) = bReader.ReadByte()
                    frmGlobal.engineData.canBusChannelMapping(4) = bReader.ReadByte()
                    frmGlobal.engineData.canBusChannelMapping(5) = bReader.ReadByte()
                    frmGlobal.engineData.canBusChannelMapping(6) = bReader.ReadByte()
                    frmGlobal.engineData.canBusChannelMapping(7) = bReader.ReadByte()

                    ' Each analog calibration entry is a range byte followed by four signed words
                    ' in the order value 1, value 2, voltage 1, voltage 2. That is 9 bytes per
                    ' entry.
                    For index = 0 To UBound(frmGlobal.engineData.analogChannelCalRange)
                        frmGlobal.engineData.analogChannelCalRange(index) = bReader.ReadByte()
                        frmGlobal.engineData.analogChannelCalValue1(index) = bReader.ReadInt16()
                        frmGlobal.engineData.analogChannelCalValue2(index) = bReader.ReadInt16()
                        frmGlobal.engineData.analogChannelCalVoltage1(index) = bReader.ReadInt16()
                        frmGlobal.engineData.analogChannelCalVoltage2(index) = bReader.ReadInt16()
                    Next

                    'Yet another table, for pcomp.
                    For index = 0 To UBound(frmGlobal.engineData.pComp)
                        ' Each pComp entry is its tps axis, its pressure axis, then its table row
                        ' by row, the same layout shape as the comp tables.
                        For i = 0 To UBound(frmGlobal.engineData.pComp(index).tpsArray)
                            frmGlobal.engineData.pComp(index).tpsArray(i) = bReader.ReadInt16()
                        Next
                        For i = 0 To UBound(frmGlobal.engineData.pComp(index).pressureArray)
                            frmGlobal.engineData.pComp(index).pressureArray(i) = bReader.ReadInt16()
                        Next
                        For i = 0 To UBound(frmGlobal.engineData.pComp(index).array)
                            For j = 0 To UBound(frmGlobal.engineData.pComp(index).array, 2)
                                frmGlobal.engineData.pComp(index).array(i, j) = bReader.ReadInt16()
                            Next
                        Next
                    Next

                    frmGlobal.engineData.canBusType = bReader.ReadByte()

                    ' This is the third pass over pwm: closed-loop settings, 14 bytes per entry.
                    ' The order is two bytes, three gain words, three bytes, a dead-band word and
                    ' a direction byte. fixVersionStuff(1) writes defaults into these same fields
                    ' when versionFlag is 0.
                    For index = 0 To UBound(frmGlobal.engineData.pwm)
                        With frmGlobal.engineData.pwm(index)
                            .closedLoopFlag = bReader.ReadByte()
                            .closedLoopType = bReader.ReadByte()
                            .gainP = bReader.ReadInt16()
                            .gainI = bReader.ReadInt16()
                            .gainD = bReader.ReadInt16()
                            .maxPwm = bReader.ReadByte()
                            .minPwm = bReader.ReadByte()
                            .filter = bReader.ReadByte()
                            .deadBand = bReader.ReadInt16()
                            .direction = bReader.ReadByte()
                        End With
                    Next

                    frmGlobal.engineData.lambdaMinLtfTemp = bReader.ReadInt16()

                    frmGlobal.engineData.dataAcqSaveList(15) = bReader.ReadByte()
                    frmGlobal.engineData.dataAcqSaveList(16) = bReader.ReadByte()
                    frmGlobal.engineData.dataAcqSaveList(17) = bReader.ReadByte()
                    frmGlobal.engineData.dataAcqSaveList(18) = bReader.ReadByte()
                    frmGlobal.engineData.dataAcqSaveList(19) = bReader.ReadByte()

                    frmGlobal.engineData.lcArmValue = bReader.ReadInt16()
                    frmGlobal.engineData.lcStartValue = bReader.ReadInt16()
                    For index = 0 To UBound(frmGlobal.engineData.lcIgnitionCompArray)
                        frmGlobal.engineData.lcIgnitionCompArray(index) = bReader.ReadInt16()
                    Next

                    frmGlobal.engineData.canBusChannelList(4) = bReader.ReadByte()
                    frmGlobal.engineData.systemDistanceType = bReader.ReadByte()

                    frmGlobal.engineData.tcArmChannel = bReader.ReadByte()
                    frmGlobal.engineData.tcArmInvertFlag = bReader.ReadByte()
                    frmGlobal.engineData.tcArmValue = bReader.ReadInt16()
                    frmGlobal.engineData.tachDutyFlag = bReader.ReadByte()

                    frmGlobal.engineData.lambdaStfGain = bReader.ReadByte()
                    frmGlobal.engineData.digitalInputFuelCompEnable = bReader.ReadByte()
                    frmGlobal.engineData.digitalInputFuelCompFilter = bReader.ReadByte()
                    frmGlobal.engineData.digitalInputFuelCompInvertFlag = bReader.ReadByte()

                    ' Seven digital-input fuel compensation words follow their three setting
                    ' bytes. The ignition group just below has the same shape.
                    For i = 0 To 6
                        frmGlobal.engineData.digitalInputFuelComp(i) = bReader.ReadInt16()
                    Next

                    frmGlobal.engineData.digitalInputIgnCompEnable = bReader.ReadByte()
                    frmGlobal.engineData.digitalInputIgnCompFilter = bReader.ReadByte()
                    frmGlobal.engineData.digitalInputIgnCompInvertFlag = bReader.ReadByte()
                    For i = 0 To 6
                        frmGlobal.engineData.digitalInputIgnComp(i) = bReader.ReadInt16()
                    Next
                    frmGlobal.engineData.random2SyncEnable = bReader.ReadByte()
                    frmGlobal.engineData.uavCylinderTemp1Channel = bReader.ReadByte()
                    frmGlobal.engineData.uavCylinderTemp2Channel = bReader.ReadByte()
                    frmGlobal.engineData.uavExhaustTemp1Channel = bReader.ReadByte()
                    frmGlobal.engineData.uavExhaustTemp2Channel = bReader.ReadByte()
                    frmGlobal.engineData.barometerRefToManifoldFlag = bReader.ReadByte()

                    ' With versionFlag 1 the real fields end here and 68 bytes are skipped.
                    ' fixVersionStuff(2) then gives defaults to the feed-forward, iac adaptive and
                    ' decel fields and everything after them. Flags of 2 and above read these
                    ' fields.
                    If versionFlag < 2 Then
                        For i = 0 To 67
                            bTemp = bReader.ReadByte()
                        Next

                    Else
                        ' Feed-forward data for eight pwm entries, using fixed bounds rather than
                        ' UBound: four pwm/reference byte pairs per entry, 64 bytes in all.
                        For i = 0 To 7
                            For j = 0 To 3
                                frmGlobal.engineData.pwm(i).feedForwardPwmArray(j) = bReader.ReadByte()
                                frmGlobal.engineData.pwm(i).feedForwardRefArray(j) = bReader.ReadByte()
                            Next
                        Next

                        frmGlobal.engineData.iacFiveWireUserOtherPortsFlag = bReader.ReadByte()

                        frmGlobal.engineData.iacAdaptiveEnable = bReader.ReadByte()
                        frmGlobal.engineData.iacAdaptiveMinTemp = bReader.ReadInt16()
                        frmGlobal.engineData.iacAdaptivePosition = bReader.ReadInt16()
                        frmGlobal.engineData.iacAdaptiveMaxTemp = bReader.ReadInt16()

                        ' Decel base and rate words alternate for eight points, 32 bytes.
                        For i = 0 To 7
                            frmGlobal.engineData.decelBaseArray(i) = bReader.ReadInt16()
                            frmGlobal.engineData.decelRateArray(i) = bReader.ReadInt16()
                        Next

                        frmGlobal.engineData.accelMinLoad = bReader.ReadInt16()

                        For i = 0 To 7
                            ' One disable byte for each of the eight pwm entries.
                            frmGlobal.engineData.pwm(i).disableValue = bReader.ReadByte()
                        Next

                        frmGlobal.engineData.lambdaTempSensorType = bReader.ReadByte()
                        frmGlobal.engineData.decelMinRpm = bReader.ReadInt16()
                        frmGlobal.engineData.iacRangeExtender = bReader.ReadByte()

                        ' With versionFlag 2, 202 bytes are skipped here, and fixVersionStuff(3)
                        ' gives defaults to the decel time and compensation arrays and everything
                        ' after them. A flag of 3 or more reads them.
                        If versionFlag < 3 Then
                            For i = 0 To 201
                                bTemp = bReader.ReadByte()
                            Next
                        Else
                            ' Four decel arrays are interleaved per point: eight points of 8
                            ' bytes, 64 bytes.
                            For i = 0 To 7
                                frmGlobal.engineData.decelTimeArray(i) = bReader.ReadInt16()
                                frmGlobal.engineData.decelLoadCompArray(i) = bReader.ReadInt16()
                                frmGlobal.engineData.decelTempCompArray(i) = bReader.ReadInt16()
                                frmGlobal.engineData.decelRpmCompArray(i) = bReader.ReadInt16()
                            Next
                            frmGlobal.engineData.airTempAnalogCal1 = bReader.ReadInt16()
                            frmGlobal.engineData.airTempAnalogCal2 = bReader.ReadInt16()
                            frmGlobal.engineData.waterTempAnalogCal1 = bReader.ReadInt16()
                            frmGlobal.engineData.waterTempAnalogCal2 = bReader.ReadInt16()

                            frmGlobal.engineData.lambdaTransportValue(0) = bReader.ReadInt16()
                            frmGlobal.engineData.lambdaTransportValue(1) = bReader.ReadInt16()
                            frmGlobal.engineData.lambdaTransportValue(2) = bReader.ReadInt16()
                            frmGlobal.engineData.lambdaTransportValue(3) = bReader.ReadInt16()
                            frmGlobal.engineData.lambdaTransportLoad(0) = bReader.ReadInt16()
                            frmGlobal.engineData.lambdaTransportLoad(1) = bReader.ReadInt16()
                            frmGlobal.engineData.lambdaTransportLoad(2) = bReader.ReadInt16()
                            frmGlobal.engineData.lambdaTransportLoad(3) = bReader.ReadInt16()
                            frmGlobal.engineData.airTempSensorChannel = bReader.ReadByte()
                            frmGlobal.engineData.waterTempSensorChannel = bReader.ReadByte()

                            frmGlobal.engineData.iacUpdateRatePark = bReader.ReadUInt16()
                            frmGlobal.engineData.iacUpdateRateIncrease = bReader.ReadUInt16()
                            frmGlobal.engineData.iacUpdateRateDecrease = bReader.ReadUInt16()

                            ' The 128 info string bytes go into arrayData rather than engineData.
                            ' fixVersionStuff does not touch them, so loading an older layout
                            ' leaves whatever was already there.
                            For i = 0 To 127
                                frmGlobal.arrayData.infoStringArray(i) = bReader.ReadByte()
                            Next

                            frmGlobal.engineData.dataAcqSaveList(20) = bReader.ReadByte()
                            frmGlobal.engineData.dataAcqSaveList(21) = bReader.ReadByte()
                            frmGlobal.engineData.dataAcqSaveList(22) = bReader.ReadByte()

                            frmGlobal.engineData.accelFilterType = bReader.ReadByte()
                            frmGlobal.engineData.user1TempEnable = bReader.ReadByte()
                            frmGlobal.engineData.user2TempEnable = bReader.ReadByte()
                            frmGlobal.engineData.fuelPumpPrimeTime = bReader.ReadInt16()
                            frmGlobal.engineData.digitalOutputOverCurrentOverrideFlag = bReader.ReadByte()
                            frmGlobal.engineData.iacResetHomeChannel = bReader.ReadByte()
                            System.Diagnostics.Debug.Print("Read " & frmGlobal.engineData.iacResetHomeChannel)
                            frmGlobal.engineData.oilInjectionEnable = bReader.ReadByte()
                            frmGlobal.engineData.oilInjectionChannel = bReader.ReadByte()
                            frmGlobal.engineData.oilInjectionPulseWidth = bReader.ReadInt16()

                            ' Oil injection pulse and rpm words alternate for 17 points, 68 bytes.
                            For i = 0 To 16
                                frmGlobal.engineData.oilInjectionPulseArray(i) = bReader.ReadInt16()
                                frmGlobal.engineData.oilInjectionRpmArray(i) = bReader.ReadInt16()
                            Next

                            ' 14 reserved bytes are skipped just before the trailer.
                            For i = 0 To 13
                                bTemp = bReader.ReadByte()
                            Next
                        End If
                    End If

                End If

                ' The trailer is two bytes, 85 then 170, and it is checked only on a full load. A
                ' wrong trailer returns False with no message, and fixVersionStuff is then not
                ' called, though every field read above keeps its new value.
                bTemp = bReader.ReadByte()
                bTemp1 = bReader.ReadByte()

                If bTemp = 85 And bTemp1 = 170 Then
                    ReadData_V_5 = True
                Else
                    ReadData_V_5 = False
                End If

                ' Runs on every full load that reaches this point, whether or not the trailer
                ' matched. By then extraArray and the rest of engineData have been filled.
                frmEthernet.decodeExtraArray()
            End If

        Catch

            ' Any exception from the reads lands here, such as the EndOfStreamException that
            ' BinaryReader throws when the stream is shorter than this layout. Fields read before
            ' the failure are not rolled back.
            errorMessage = "An error has occured while reading your file." & vbCrLf & _
                        "Please resave the file and try to load it again."

            myMsgBox(errorMessage, myMsgBoxType.Critical)
            ReadData_V_5 = False
        End Try

        ' Defaults are applied after any True result, including single-table loads with index 1 to
        ' 3. Those loads also reset the fields that the given versionFlag lacks. versionFlag 3
        ' calls fixVersionStuff(4), in which no block applies, and a flag above 3 makes no call at
        ' all.
        If ReadData_V_5 = True Then
            If versionFlag = 0 Then
                fixVersionStuff(1)
            End If
            If versionFlag = 1 Then
                fixVersionStuff(2)
            End If
            If versionFlag = 2 Then
                fixVersionStuff(3)
            End If
            If versionFlag = 3 Then
                fixVersionStuff(4)
            End If
        End If

    End Function

    ''' <summary>
    ''' Gives the fields that an older layout does not hold their start-up values from InitData, so
    ''' they do not keep whatever was loaded before. fixVersion is the layout flag plus 1; each
    ''' older layout also lacks everything the newer ones added, so the steps run on from it.
    ''' </summary>
    Private Sub fixVersionStuff(ByVal fixVersion As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ' The blocks read nothing from the stream. They only assign fixed defaults, some through
        ' the EcuUnits conversion helpers, into the same frmGlobal.engineData object that
        ' ReadData_V_5 fills.
        With frmGlobal.engineData
            ' fixVersion 1, which comes from versionFlag 0, runs this block and both of the
            ' following ones. This block covers the fields of the section that the reader skips
            ' with 227 bytes, from the sl fields through barometerRefToManifoldFlag.
            If fixVersion <= 1 Then
                .slArmChannel = SL_CHANNEL_DIGITAL_INPUT_5
                .slArmInvertFlag = 0
                .slChannel = SL_CHANNEL_1
                .slDeadBand = 29
                .slDistance = 262
                .slEnable = 0
                .slFilterType = 3
                .slMaxSpeed = 440
                .slPulses = 12
                .slType = 0
                For i = 0 To 4
                    ' The voltage axis steps down by 2 from 16: i = 0 gives 16 and i = 4 gives 8.
                    ' The rpm axis steps up as 0, 1000, 2000, 3000, 4000, and all 25 charge-time
                    ' values are zeroed.
                    .chargeTimeVoltArray(i) = BatteryVoltsToEcuUnits(16.0! - 2 * i)
                    .chargeTimeRpmArray(i) = CUShort(1000 * i)
                    For j = 0 To 4
                        .chargeTimeValueArray(i, j) = 0
                    Next
                Next
                .airTempSensorOutOfRangeValue = TemperatureToEcuUnits(68.0!)
                .waterTempSensorOutOfRangeValue = TemperatureToEcuUnits(180.0!)
                .mapSensorOutOfRangeValue = PressureToEcuUnits(14.7!)
                .tpsSensorOutOfRangeValue = PercentToEcuUnits(0.0)
                .barometerSensorOutOfRangeValue = PressureToEcuUnits(14.7!)
                .lambda1SensorOutOfRangeValue = LambdaToEcuUnits(1.0, False)
                .lambda2SensorOutOfRangeValue = LambdaToEcuUnits(1.0, False)
                .mafSensorOutOfRangeValue = 0
                ' Only elements 2 to 4 are reset, the ones the extended section reads. Elements 0
                ' and 1 come from the main master setup for every versionFlag.
                For i = 2 To 4
                    .canBusChannelList(i) = 0
                Next
                ' The fixed bound 0 To 7 covers canBusChannelMapping, the five analog calibration
                ' arrays and lcIgnitionCompArray together, so each of them must have at least
                ' eight elements.
                For i = 0 To 7
                    .canBusChannelMapping(i) = 0
                    .analogChannelCalRange(i) = 3
                    .analogChannelCalVoltage1(i) = VoltsToEcuUnits(0.0!, 5.0!)
                    .analogChannelCalVoltage2(i) = VoltsToEcuUnits(5.0!, 5.0!)
                    .analogChannelCalValue1(i) = 0
                    .analogChannelCalValue2(i) = 5000
                    .lcIgnitionCompArray(i) = AngleToEcuUnits(0.0!)
                Next
                For i = 0 To UBound(.pComp)
                    For j = 0 To UBound(.pComp(i).tpsArray)
                        ' The tps axis falls in 25-percent steps: j = 0 gives 100, j = 1 gives 75,
                        ' j = 2 gives 50. The pressure axis takes PressureToEcuUnits of 0, 2, 4
                        ' and so on, and every table cell starts at PercentToEcuUnits(100).
                        .pComp(i).tpsArray(j) = PercentToEcuUnits(100 - j * 25)
                    Next
                    For j = 0 To UBound(.pComp(i).pressureArray)
                        .pComp(i).pressureArray(j) = PressureToEcuUnits(CInt(2 * j))
                    Next
                    For j = 0 To UBound(.pComp(i).array, 1)
                        For k = 0 To UBound(.pComp(i).array, 2)
                            .pComp(i).array(j, k) = PercentToEcuUnits(100)
                        Next
                    Next
                Next
                .canBusType = 0
                For i = 0 To UBound(.pwm)
                    .pwm(i).closedLoopFlag = 0
                    .pwm(i).closedLoopType = PWM_CLOSED_LOOP_TYPE_ANALOG_1
                    .pwm(i).gainP = 1
                    .pwm(i).gainI = 0
                    .pwm(i).gainD = 0
                    .pwm(i).maxPwm = 100
                    .pwm(i).minPwm = 0
                    .pwm(i).filter = 0
                    .pwm(i).deadBand = CShort(VoltsToEcuUnits(0.1!, 5.0!))
                    .pwm(i).direction = 0
                Next
                .lambdaMinLtfTemp = 100
                ' Only elements 15 to 19 of dataAcqSaveList are cleared, the ones the extended
                ' section reads.
                For i = 15 To 19
                    .dataAcqSaveList(i) = 0
                Next
                .lcArmValue = 0
                .lcStartValue = 0
                .systemDistanceType = 0
                .tcArmChannel = 0
                .tcArmInvertFlag = 0
                .tcArmValue = 0
                .tachDutyFlag = 0
                .lambdaStfGain = 0
                .digitalInputFuelCompEnable = 0
                .digitalInputFuelCompFilter = 0
                .digitalInputFuelCompInvertFlag = 0
                .digitalInputIgnCompEnable = 0
                .digitalInputIgnCompFilter = 0
                .digitalInputIgnCompInvertFlag = 0
                For i = 0 To 6
                    .digitalInputFuelComp(i) = PercentToEcuUnits(100%)
                    .digitalInputIgnComp(i) = AngleToEcuUnits(0.0!)
                Next
                .random2SyncEnable = 0
                .uavCylinderTemp1Channel = 0
                .uavCylinderTemp2Channel = 0
                .uavExhaustTemp1Channel = 0
                .uavExhaustTemp2Channel = 0
                .barometerRefToManifoldFlag = 0
            End If

            ' fixVersion 1 or 2, which comes from versionFlag 0 or 1, gets these defaults. They
            ' cover the part the reader replaces with 68 bytes when versionFlag is 1.
            If fixVersion <= 2 Then
                For i = 0 To UBound(.pwm)
                    For j = 0 To 3
                        .pwm(i).feedForwardPwmArray(j) = 0
                        ' The reference bytes step by 32: j = 0 to 3 gives 0, 32, 64, 96, all
                        ' within byte range for CByte.
                        .pwm(i).feedForwardRefArray(j) = CByte(j * 32)
                    Next
                    .pwm(i).disableValue = 0
                Next
                .iacFiveWireUserOtherPortsFlag = 0
                .iacAdaptiveEnable = 0
                .iacAdaptiveMinTemp = TemperatureToEcuUnits(180.0!)
                .iacAdaptiveMaxTemp = TemperatureToEcuUnits(200.0!)
                .iacAdaptivePosition = 20
                For i = 0 To 7
                    .decelBaseArray(i) = PercentToEcuUnits(100.0!)
                    ' Decel rates rise by 140 per point from -1010: i = 0 gives -1010, i = 3 gives
                    ' -590, i = 7 gives -30.
                    .decelRateArray(i) = CShort(-1010 + i * 140)
                Next
                .accelMinLoad = PercentToEcuUnits(2.0!)
                .lambdaTempSensorType = 0
                .decelMinRpm = 0
                .iacRangeExtender = IAC_RANGE_ENTENDER_OFF
            End If

            ' Runs for fixVersion 1 to 3, that is for every versionFlag below 3. It covers the
            ' part the reader skips with 202 bytes when versionFlag is 2.
            If fixVersion <= 3 Then
                For i = 0 To 7
                    ' TimeToEcuUnits is passed the plain index, so the eight decel time points are
                    ' its results for 0 through 7.
                    .decelTimeArray(i) = CShort(TimeToEcuUnits(i))
                    .decelLoadCompArray(i) = PercentToEcuUnits(100.0!)
                    .decelTempCompArray(i) = PercentToEcuUnits(100.0!)
                    .decelRpmCompArray(i) = PercentToEcuUnits(100.0!)
                Next
                .airTempAnalogCal1 = TemperatureToEcuUnits(266.0!)
                .airTempAnalogCal2 = TemperatureToEcuUnits(2012.0!)
                .waterTempAnalogCal1 = TemperatureToEcuUnits(266.0!)
                .waterTempAnalogCal2 = TemperatureToEcuUnits(2012.0!)
                .lambdaTransportValue(0) = 10
                .lambdaTransportValue(1) = 5
                .lambdaTransportValue(2) = 2
                .lambdaTransportValue(3) = 2
                ' The transport points pair loads of 0, 25, 50 and 100 percent with the values 10,
                ' 5, 2 and 2 set just above.
                .lambdaTransportLoad(0) = PercentToEcuUnits(0)
                .lambdaTransportLoad(1) = PercentToEcuUnits(25)
                .lambdaTransportLoad(2) = PercentToEcuUnits(50)
                .lambdaTransportLoad(3) = PercentToEcuUnits(100)
                .airTempSensorChannel = 1
                .waterTempSensorChannel = 1
                .iacUpdateRatePark = TimeToEcuUnits(0.1!)
                .iacUpdateRateIncrease = TimeToEcuUnits(0.1!)
                .iacUpdateRateDecrease = TimeToEcuUnits(0.5!)
                ' Elements 20 to 22 of dataAcqSaveList are cleared, the three that the versionFlag
                ' 3 part reads.
                For i = 20 To 22
                    .dataAcqSaveList(i) = 0
                Next
                .accelFilterType = 0
                .user1TempEnable = 0
                .user2TempEnable = 0
                .fuelPumpPrimeTime = TimeToEcuUnits(6.0!)
                .digitalOutputOverCurrentOverrideFlag = 0
                .iacResetHomeChannel = 0
                .oilInjectionEnable = 0
                .oilInjectionChannel = 0
                .oilInjectionPulseWidth = 160
                ' Seventeen oil injection points. The rpm is i*500, giving 0, 500 and so on up to
                ' 8000. The pulse is i*20, giving 0, 20 and so on up to 320.
                For i = 0 To 16
                    .oilInjectionRpmArray(i) = CShort(i * 500)
                    .oilInjectionPulseArray(i) = CShort(i * 20)
                Next
            End If
        End With
    End Sub
#End Region

End Class
