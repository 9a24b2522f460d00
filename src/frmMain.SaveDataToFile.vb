' Serializes the form's engine configuration, map tables and data-expander settings into one
' binary file, writing each field in a fixed sequence through a single BinaryWriter. Control runs
' straight down SaveDataToFile: a fixed-width text header and version bytes, the load and rpm
' axes, the map tables, hundreds of engineData fields with zero-filled gaps, an end marker, then a
' readable trailer with serial, optional IP and date. It reads form-level state such as
' engineData, arrayData, dataExpander, versionString and usingSecondaryTablesFlag. The write order
' is the file layout, so a field cannot be added, removed or moved in the middle without shifting
' every byte after it.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the whole layout to FileName. With appendFlag False the file's old contents are
    ''' dropped; with True a complete new copy, header included, goes after whatever the file
    ''' already holds. Errors never reach the caller: they are shown in a message box and the method
    ''' returns, which can leave a partly written file on disk.
    ''' </summary>
    Public Sub SaveDataToFile(ByVal FileName As String, Optional ByVal appendFlag As Boolean = False)
        ' FileInfo only wraps the path; nothing touches the disk until OpenWrite below, so a bad
        ' path, a missing folder or a locked file fails there and ends in the outer Catch.
        Dim myFile As New IO.FileInfo(FileName)
        ' Scratch byte reused for every single-byte constant in the layout (markers, version
        ' digits, zero pads). Each Write(byte0) emits exactly one byte, so the value it holds at
        ' each call is what lands in the file.
        Dim byte0 As Byte
        ' Int16, so every Write(int0) adds two bytes; it is only ever set to 0 here, which makes
        ' each such call a two-byte zero slot.
        Dim int0 As Int16
        ' Text buffer for the header and trailer strings; it is rebuilt before each use.
        Dim badString As String

        ' UInt16 zero that is never reassigned, so each Write(short0) puts two zero bytes into a
        ' slot that keeps later fields at their offsets.
        Dim short0 As UInt16 = 0
        Dim i As Int32
        Dim j As Int32
        ' Loop counters shared by the sections below; every loop resets its own counter, so
        ' reusing them across sections carries no value from one section to the next.
        Dim myInt0, myInt1, myInt2, myInt3, myInt4 As Int32


        ' Outer Try turns any failure (opening, a missing array, an index past an array's end,
        ' disposal) into a message box instead of an exception for the caller.
        Try
            ' Open file for writing. 
            Dim myWriter As New BinaryWriter(myFile.OpenWrite())
            ' Inner Try/Finally makes sure the writer, and with it the file handle, is released
            ' even when a Write throws partway; the exception then continues out to the outer
            ' Catch.
            Try

                ' Append mode is chosen only by the flag; the rest of the method writes the same
                ' sequence either way.
                If appendFlag = True Then
                    ' Moving to the end means the new copy starts right after the existing bytes,
                    ' so an appended file holds complete records back to back, each with its own
                    ' header.
                    myWriter.Seek(0, SeekOrigin.End)
                Else
                    ' OpenWrite neither truncates nor clears an existing file, so without
                    ' SetLength(0) a short save over a longer old file would leave the old file's
                    ' tail after the new trailer.
                    myWriter.BaseStream.SetLength(0)
                End If


                ' Worked example: "EvriVex File (V5.4) v" is 22 chars and the trailing run is 27
                ' spaces. That makes 49 chars plus versionString, so one version char already
                ' reaches the 50 written below. Note that 5 & "." & 4 concatenates to "5.4".
                badString = "EvriVex File (V" & 5 & "." & 4 & ") v" & versionString & "                           "
                ' Copies exactly the first 50 characters, giving a fixed-width header whatever the
                ' length of versionString: longer text is cut off, and the trailing spaces pad
                ' toward 50. The call needs badString to hold at least 50 characters, or it throws
                ' and the save stops in the Catch. With the writer's default UTF-8 encoding each
                ' ASCII character is one byte, so the header is 50 bytes; non-ASCII characters in
                ' versionString would make it longer.
                myWriter.Write(badString.ToCharArray(), 0, 50)
                ' A single fixed byte directly after the 50-character header and ahead of the
                ' version bytes.
                byte0 = &H1A
                myWriter.Write(byte0)
                'Write version used in the data when saved to the end of the file
                ' Used for compatibility in newer files read by older code
                byte0 = 5
                ' Major version as a raw byte; together with the next write it stores 5 then 4,
                ' which must stay in step with the 5 and 4 concatenated into both header strings.
                myWriter.Write(byte0)
                byte0 = 4
                myWriter.Write(byte0)

                'Mark end of data used by version
                byte0 = &HAA
                ' First 0xAA marker; a second 0xAA closes the axis block below, so the two bracket
                ' the load type, time range type, axes and pad.
                myWriter.Write(byte0)

                ' From here on each Write overload is picked by the declared type of the value
                ' passed, so the number of bytes each line adds follows that type; changing a
                ' field's type shifts every later offset in the file.
                myWriter.Write(engineData.loadType)
                myWriter.Write(engineData.openTimeRangeType)

                ' UBound gives the last index of a zero-based array, so UBound+1 elements are
                ' written and the array's runtime length decides the byte count. No element count
                ' is stored, so the length is implied by the layout. An array left as Nothing
                ' makes UBound throw and the save ends in the Catch.
                For i = 0 To UBound(arrayData.loadArray)
                    myWriter.Write(arrayData.loadArray(i))
                Next i

                ' The rpm axis follows the load axis with no separator, so the two lengths
                ' together fix where the pad starts.
                For i = 0 To UBound(arrayData.rpmArray)
                    myWriter.Write(arrayData.rpmArray(i))
                Next i

                byte0 = 0
                ' Fixed pad: 0 To 25 is 26 zero bytes, the same whatever the axis lengths above.
                For i = 0 To 25
                    myWriter.Write(byte0)
                Next i

                byte0 = &HAA
                ' Closing 0xAA marker for the axis block.
                myWriter.Write(byte0)

                ' The four maps are written twice, once here and once after the baro arrays. The
                ' flag only decides which set takes this first slot: True puts the Swapped arrays
                ' here and the raw maps later, False the reverse, so every save carries both sets.
                ' The two branches occupy the same number of bytes only if each Swapped array
                ' matches its counterpart in shape and element type.
                If usingSecondaryTablesFlag = True Then
                    ' Row-major order: the first index is the outer loop, so a 2 by 3 table goes
                    ' (0,0),(0,1),(0,2),(1,0),(1,1),(1,2). Every 2-D loop in this method uses the
                    ' same order.
                    For i = 0 To UBound(arrayData.fuelSwapped, 1)
                        For j = 0 To UBound(arrayData.fuelSwapped, 2)
                            myWriter.Write(arrayData.fuelSwapped(i, j))
                        Next j
                    Next i
                    For i = 0 To UBound(arrayData.ignitionSwapped, 1)
                        For j = 0 To UBound(arrayData.ignitionSwapped, 2)
                            myWriter.Write(arrayData.ignitionSwapped(i, j))
                        Next j
                    Next i
                    For i = 0 To UBound(arrayData.desiredLambdaSwapped, 1)
                        For j = 0 To UBound(arrayData.desiredLambdaSwapped, 2)
                            myWriter.Write(arrayData.desiredLambdaSwapped(i, j))
                        Next j
                    Next i
                    For i = 0 To UBound(arrayData.lambdaCorrectionFlagSwapped, 1)
                        For j = 0 To UBound(arrayData.lambdaCorrectionFlagSwapped, 2)
                            myWriter.Write(arrayData.lambdaCorrectionFlagSwapped(i, j))
                        Next j
                    Next i
                Else
                    'Moving fromoldest structure to array in version 4.00

                    For i = 0 To UBound(arrayData.fuel.raw, 1)
                        ' The fuel, ignition and desired lambda maps come from the raw member of
                        ' their structures, while the correction flags below come from a plain 2-D
                        ' array.
                        For j = 0 To UBound(arrayData.fuel.raw, 2)
                            myWriter.Write(arrayData.fuel.raw(i, j))
                        Next j
                    Next i

                    For i = 0 To UBound(arrayData.ignition.raw, 1)
                        For j = 0 To UBound(arrayData.ignition.raw, 2)
                            myWriter.Write(arrayData.ignition.raw(i, j))
                        Next j
                    Next i

                    For i = 0 To UBound(arrayData.desiredLambda.raw, 1)
                        For j = 0 To UBound(arrayData.desiredLambda.raw, 2)
                            myWriter.Write(arrayData.desiredLambda.raw(i, j))
                        Next j
                    Next i

                    ' Correction flags are the fourth table in this slot in both branches, so
                    ' their size must match lambdaCorrectionFlagSwapped for the two layouts to
                    ' line up.
                    For i = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 1)
                        For j = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 2)
                            myWriter.Write(arrayData.lambdaCorrectionFlagArray(i, j))
                        Next j
                    Next i
                End If


                'Write out some common engine setup data
                myWriter.Write(engineData.systemTempType)
                ' A contiguous run of sensor and setup type fields; their order here is their
                ' position in the file, so none can be moved or dropped on its own.
                myWriter.Write(engineData.systemPressureType)
                myWriter.Write(engineData.numberOfTachPulsesType)
                myWriter.Write(engineData.numberOfCylindersType)
                myWriter.Write(engineData.mapSensorType)
                myWriter.Write(engineData.tpsSensorType)
                myWriter.Write(engineData.airTempSensorType)
                myWriter.Write(engineData.waterTempSensorType)
                myWriter.Write(engineData.triggerWheelType)
                myWriter.Write(engineData.triggerSensorType)
                myWriter.Write(engineData.syncPulsesType)
                myWriter.Write(engineData.syncSensorType)
                myWriter.Write(engineData.injectionType)
                myWriter.Write(engineData.ignitionType)
                byte0 = 0
                ' One zero byte between the type fields and the TPS voltages; removing it would
                ' pull every later field back by a byte.
                myWriter.Write(byte0)
                myWriter.Write(engineData.tpsSensorMaxVolts)
                myWriter.Write(engineData.tpsSensorMinVolts)
                myWriter.Write(engineData.triggerReferenceAngle)
                myWriter.Write(engineData.minOpenTime)         '** Version 2.95b
                myWriter.Write(engineData.peakCurrent)     '** Version 2.95b
                myWriter.Write(engineData.holdCurrent)       '** Version 2.95b
                myWriter.Write(engineData.fuelAngle)

                ' ** Version 3.00b 
                myWriter.Write(engineData.primaryRevLimitRpm)
                myWriter.Write(engineData.primaryRevLimitType)
                myWriter.Write(engineData.secondaryRevLimitRpm)
                myWriter.Write(engineData.secondaryRevLimitType)

                'Fuel enable and comp enables
                myWriter.Write(engineData.fuelEnable)                             '*2.95f
                myWriter.Write(engineData.fuelCompAirEnable)                      '*2.95f
                myWriter.Write(engineData.fuelCompWaterEnable)                    '*2.95f
                myWriter.Write(engineData.fuelCompBatteryEnable)                  '*2.95f
                myWriter.Write(engineData.fuelCompStartingEnable)                 '*2.95f
                myWriter.Write(engineData.fuelCompAccelEnable)                    '*2.95f
                myWriter.Write(engineData.fuelCompDecelEnable)                    '*2.95f

                'Ignition enable and comp enables
                myWriter.Write(engineData.ignitionEnable)                         '*2.95f
                myWriter.Write(engineData.ignitionCompAirEnable)                  '*2.95f
                myWriter.Write(engineData.ignitionCompWaterEnable)                '*2.95f
                myWriter.Write(engineData.ignitionCompStartingEnable)             '*2.95f

                'Starting and delay compz
                myWriter.Write(short0)                                                 '*2.95f
                myWriter.Write(short0)                                                 '*2.95f
                myWriter.Write(short0)                                                 '*2.95f
                myWriter.Write(short0)                                                 '*2.95f
                myWriter.Write(short0)                                                 '*2.95f

                'Fuel on starting
                myWriter.Write(engineData.startingFuelRpm)                        '*2.95f
                ' A single UInt16 zero follows startingFuelRpm, so this pair of slots is the rpm
                ' followed by two zero bytes.
                myWriter.Write(short0)                                                 '*2.95f

                'Ignition on starting
                myWriter.Write(engineData.startingIgnitionAngle)                  '*2.95f
                myWriter.Write(engineData.startingIgnitionRpm)                    '*2.95f

                ' Dynamic timing on starting
                myWriter.Write(short0)                                                 '*2.95f
                myWriter.Write(short0)                                                 '*2.95f
                myWriter.Write(short0)                                                 '*2.95f
                myWriter.Write(short0)                                                 '*2.95f
                myWriter.Write(short0)                                                 '*2.95f

                'deceleration controls
                myWriter.Write(engineData.decelFuelCompRpm)                       '*2.95g
                myWriter.Write(engineData.decelFuelCompMinTpsPercent)             '*2.95g
                myWriter.Write(engineData.decelFuelCompRpmDelta)                  '*2.95g

                ' Charge time values then battery compensation values, each as its own run sized
                ' by its array.
                For i = 0 To UBound(engineData.chargeTimeArray)
                    myWriter.Write(engineData.chargeTimeArray(i))
                Next i

                For i = 0 To UBound(engineData.batteryFuelCompArray)
                    myWriter.Write(engineData.batteryFuelCompArray(i))
                Next i

                ' 0 To 8 is nine Int16 zeros, 18 bytes of filler between the battery array and the
                ' digital output types.
                int0 = 0
                For i = 0 To 8
                    myWriter.Write(int0)
                Next i

                ' Digital output types, output values and input types are three separate runs, not
                ' interleaved by index; each run's length comes from its own array.
                For i = 0 To UBound(engineData.digitalOutputType)
                    'Type data for the digital ouputs
                    myWriter.Write(engineData.digitalOutputType(i))
                Next i

                For i = 0 To UBound(engineData.digitalOutputValues)
                    'Values for the digital ouputs
                    myWriter.Write(engineData.digitalOutputValues(i))
                Next i

                For i = 0 To UBound(engineData.digitalInputType)
                    'Type data for the digital inputs
                    myWriter.Write(engineData.digitalInputType(i))
                Next i

                ' extraArray is written in full; its length alone decides how far the iac fields
                ' below are pushed.
                For i = 0 To UBound(engineData.extraArray)
                    myWriter.Write(engineData.extraArray(i))
                Next i

                'Save iac configuration values
                myWriter.Write(engineData.iacEnable)
                ' iacEnable, iacPolarity, iacType, iacGainP, iacRpmDeadBand, iacRpmStart,
                ' iacTpsPercent, iacDesiredPositionManual and iacMode written in this block appear
                ' again in the later iac block with the same values, so both slots follow any
                ' change to these fields.
                myWriter.Write(engineData.iacPolarity)
                myWriter.Write(engineData.iacType)
                myWriter.Write(engineData.iacGainP)
                ' int0 is set to 0 again so this slot is a two-byte zero between iacGainP and the
                ' start position.
                int0 = 0
                myWriter.Write(int0)
                myWriter.Write(engineData.iacDesiredPositionStart)
                myWriter.Write(engineData.iacDesiredPositionPark)
                myWriter.Write(engineData.iacDesiredPositionMin)
                myWriter.Write(engineData.iacDesiredPositionMax)
                myWriter.Write(engineData.iacIdleRpm0)
                myWriter.Write(engineData.iacIdleRpm1)
                myWriter.Write(engineData.iacRpmStart)
                myWriter.Write(engineData.iacTpsPercent)   ' End of V1.00 structure
                myWriter.Write(engineData.iacRpmDeadBand)
                myWriter.Write(engineData.everOtherRevOpenTime)
                myWriter.Write(engineData.everyOtherRevOpenTimeEnable)
                myWriter.Write(engineData.peakAndHoldEnable)
                ' dataAcqSaveList is spread over the file in groups: 0 to 3 here, then 4 to 8, 9
                ' to 14, 15 to 19 and 20 to 22 further on. The list therefore needs at least 23
                ' entries, or one of these fixed indexes throws.
                myWriter.Write(engineData.dataAcqSaveList(0))
                myWriter.Write(engineData.dataAcqSaveList(1))
                myWriter.Write(engineData.dataAcqSaveList(2))
                myWriter.Write(engineData.dataAcqSaveList(3))
                myWriter.Write(engineData.iacDesiredPositionManual)
                myWriter.Write(engineData.iacMode)
                myWriter.Write(engineData.modelSpecificSetup)      'Added 4/23/2011
                myWriter.Write(engineData.barometerType)
                myWriter.Write(engineData.barometerChannel)
                myWriter.Write(engineData.barometerLatch)
                myWriter.Write(engineData.fuelCompBaroEnable)
                myWriter.Write(engineData.ignitionCompBaroEnable)

                'Save lambda enable flga
                myWriter.Write(engineData.lambdaEnable)

                'Save the baro compensation arrays
                For i = 0 To UBound(engineData.baroFuelCompArray)
                    ' The baro fuel and ignition compensation arrays are written back to back,
                    ' each at its own length.
                    myWriter.Write(engineData.baroFuelCompArray(i))
                Next i
                For i = 0 To UBound(engineData.baroIgnCompArray)
                    myWriter.Write(engineData.baroIgnCompArray(i))
                Next i

                ' Second map slot, using the opposite test from the first one, so whichever set
                ' was not written above is written here.
                If usingSecondaryTablesFlag = False Then
                    For i = 0 To UBound(arrayData.fuelSwapped, 1)
                        For j = 0 To UBound(arrayData.fuelSwapped, 2)
                            myWriter.Write(arrayData.fuelSwapped(i, j))
                        Next j
                    Next i
                    For i = 0 To UBound(arrayData.ignitionSwapped, 1)
                        For j = 0 To UBound(arrayData.ignitionSwapped, 2)
                            myWriter.Write(arrayData.ignitionSwapped(i, j))
                        Next j
                    Next i
                    For i = 0 To UBound(arrayData.desiredLambdaSwapped, 1)
                        For j = 0 To UBound(arrayData.desiredLambdaSwapped, 2)
                            myWriter.Write(arrayData.desiredLambdaSwapped(i, j))
                        Next j
                    Next i
                    For i = 0 To UBound(arrayData.lambdaCorrectionFlagSwapped, 1)
                        For j = 0 To UBound(arrayData.lambdaCorrectionFlagSwapped, 2)
                            myWriter.Write(arrayData.lambdaCorrectionFlagSwapped(i, j))
                        Next j
                    Next i
                Else
                    'Moving fromoldest structure to array in version 4.00

                    For i = 0 To UBound(arrayData.fuel.raw, 1)
                        For j = 0 To UBound(arrayData.fuel.raw, 2)
                            myWriter.Write(arrayData.fuel.raw(i, j))
                        Next j
                    Next i

                    For i = 0 To UBound(arrayData.ignition.raw, 1)
                        For j = 0 To UBound(arrayData.ignition.raw, 2)
                            myWriter.Write(arrayData.ignition.raw(i, j))
                        Next j
                    Next i

                    For i = 0 To UBound(arrayData.desiredLambda.raw, 1)
                        For j = 0 To UBound(arrayData.desiredLambda.raw, 2)
                            myWriter.Write(arrayData.desiredLambda.raw(i, j))
                        Next j
                    Next i

                    For i = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 1)
                        For j = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 2)
                            myWriter.Write(arrayData.lambdaCorrectionFlagArray(i, j))
                        Next j
                    Next i
                End If

                ' Trigger and sync polarity and peak types sit directly after the second map slot,
                ' so their offset depends on both table sets' sizes.
                myWriter.Write(engineData.triggerPolarityType)
                myWriter.Write(engineData.triggerPeakType)
                myWriter.Write(engineData.syncPolarityType)
                myWriter.Write(engineData.syncPeakType)
                myWriter.Write(engineData.lambdaSensorType)
                myWriter.Write(engineData.lambda1SensorChannel)
                ' lambdaEnable was already written just after the baro enables; it appears in both
                ' places with the same value.
                myWriter.Write(engineData.lambdaEnable)        ' V1.00 lambda 1
                myWriter.Write(engineData.lambdaTransport)         ' V1.00 lambda 1
                myWriter.Write(engineData.lambdaResponse)          ' V1.00 lambda 1
                myWriter.Write(engineData.lambda1Cal_0V)               ' V1.00 lambda 1
                myWriter.Write(engineData.lambda1Cal_5V)           ' V1.00 lambda 1
                myWriter.Write(engineData.lambda1Cal_1_Lambda_Volt)
                myWriter.Write(engineData.lambdaMaxStfEvents)          ' V1.00 lambda 1
                myWriter.Write(engineData.lambdaMaxStf)            ' V1.00 lambda 1
                myWriter.Write(engineData.lambdaMaxLtf)            ' V1.00 lambda 1
                myWriter.Write(engineData.lambdaLtfStep)           ' V1.00 lambda 1
                myWriter.Write(engineData.lambdaStfStep)           ' V1.00 lambda 1
                myWriter.Write(engineData.lambdaDeadband)          ' 2.95k
                myWriter.Write(engineData.lambdaMaxPosTpsRate)         ' 2.95k
                myWriter.Write(engineData.lambdaMinTemp)
                myWriter.Write(engineData.floodClearEnable)
                ' int0 still holds 0 from its last assignment, so these are two two-byte zero
                ' slots, 4 bytes, between floodClearEnable and lambdaStartupDelay.
                myWriter.Write(int0)
                myWriter.Write(int0)
                myWriter.Write(engineData.lambdaStartupDelay)          '2.95k
                myWriter.Write(engineData.lambdaStfDeadband)           '2.95k
                myWriter.Write(engineData.primaryRevLimitDeadband)         'V1.00 lambda 1
                myWriter.Write(engineData.secondaryRevLimitDeadband)           'V1.00 lambda 1
                myWriter.Write(engineData.dataAcqStartChannel)           ' V1.00 data 3
                myWriter.Write(engineData.dataAcqStartAndOr)             ' V1.00 data 3
                myWriter.Write(engineData.dataAcqStartCondition)         ' V1.00 data 3
                myWriter.Write(engineData.dataAcqUpdateCountMax)         ' V1.00 data 3
                ' Eight analog channels, each written as eight name elements followed by four
                ' scale/offset pairs interleaved: scale(0), offset(0), scale(1), offset(1) and so
                ' on. The fixed bounds need at least 8 channels, 8 name elements and 4 cal
                ' elements, or the save throws.
                For i = 0 To 7
                    For j = 0 To 7
                        myWriter.Write(engineData.analogChannelName(i).nameArray(j))
                    Next j
                    For j = 0 To 3
                        myWriter.Write(engineData.analogChannelScale(i).calArray(j))
                        myWriter.Write(engineData.analogChannelOffset(i).calArray(j))
                    Next j
                Next i

                ' One enable value for all frequency channels, then four channels of eight name
                ' elements and four scale values each; no offsets are stored for these channels.
                myWriter.Write(engineData.frequencyChannelEnable)
                For i = 0 To 3
                    For j = 0 To 7
                        myWriter.Write(engineData.frequencyChannelName(i).nameArray(j))
                    Next j
                    For j = 0 To 3
                        myWriter.Write(engineData.frequencyChannelScale(i).calArray(j))
                    Next j
                Next i
                myWriter.Write(engineData.tpsSensorLowerBounds)            ' 2.95f  added for QuateTra
                myWriter.Write(engineData.tpsSensorUpperBounds)            ' 2.95f   added for QuateTra
                myWriter.Write(engineData.airTempLowerBounds)          ' 2.95f   Added for QuateTra
                myWriter.Write(engineData.airTempUpperBounds)          ' 2.95f   Added for QuateTra
                myWriter.Write(engineData.waterTempLowerBounds)            ' 2.95f   Added for QuateTra
                myWriter.Write(engineData.waterTempUpperBounds)            ' 2.95f   Added for QuateTra

                myWriter.Write(engineData.mapSensorLowerBounds)            ' 2.95f   added for QuateTra
                myWriter.Write(engineData.mapSensorUpperBounds)            ' 2.95f   added for QuateTra
                myWriter.Write(engineData.barometerLowerBounds)            ' 2.95f   added for QuateTra
                myWriter.Write(engineData.barometerUpperBounds)            ' 2.95f   added for QuateTra
                myWriter.Write(engineData.peakAndHoldAdaptiveEnable)           ' 2.96b   for PE4
                ' Eight sets interleaved by index: delay, duty and flyback for index 0, then the
                ' same three for index 1, through index 7.
                For i = 0 To 7
                    myWriter.Write(engineData.peakAndHoldDelay(i))                 ' 2.96b   for PE4
                    myWriter.Write(engineData.peakAndHoldDuty(i))                  ' 2.96b   for PE4
                    myWriter.Write(engineData.peakAndHoldFlyback(i))               ' 2.96b   for PE4
                Next i
                myWriter.Write(engineData.basicModeEnable)                             '2.96j
                myWriter.Write(engineData.basicModeRevLimitBump)                   '2.96j
                ' Three pairs interleaved: fuel(0), ignition(0), fuel(1), ignition(1), fuel(2),
                ' ignition(2).
                For i = 0 To 2
                    myWriter.Write(engineData.basicModeFuelArray(i))                       '2.96j
                    myWriter.Write(engineData.basicModeIgnitionArray(i))                   '2.96j
                Next i

                myWriter.Write(engineData.stagedEnable)                                    '2.96j
                myWriter.Write(engineData.stagedLoadIndex)                                 '2.96j
                myWriter.Write(engineData.stagedRpmIndex)                                  '2.96j

                myWriter.Write(engineData.boostRevLimitType)                           '2.96l
                myWriter.Write(engineData.boostRevLimitMap)                            '2.96l
                myWriter.Write(engineData.boostRevLimitDeadband)                       '2.96l
                myWriter.Write(engineData.fastInterruptType)                           '2.96l
                myWriter.Write(engineData.fastInterruptDelayIndex)                     ' V1.01  PWM
                myWriter.Write(engineData.pwmFrequencyIndexA)                          '2.96l
                myWriter.Write(engineData.pwmFrequencyIndexB)                          '2.96l

                'PWM settings
                For myInt3 = 0 To UBound(engineData.pwm)
                    ' Per PWM entry: enable and axis types, then the x and y axes interleaved,
                    ' then its table row-major. The axis loop runs to xArray's bound, so yArray
                    ' must be at least as long; elements of a longer yArray past that bound are
                    ' not saved here.
                    myWriter.Write(engineData.pwm(myInt3).enable)                  '2.98c
                    myWriter.Write(engineData.pwm(myInt3).xType)                       '2.97v
                    myWriter.Write(engineData.pwm(myInt3).yType)                       '2.97v
                    For myInt4 = 0 To UBound(engineData.pwm(myInt3).xArray)
                        myWriter.Write(engineData.pwm(myInt3).xArray(myInt4))              '2.97v
                        myWriter.Write(engineData.pwm(myInt3).yArray(myInt4))              '2.97v
                    Next myInt4
                    For myInt2 = 0 To UBound(engineData.pwm(myInt3).array, 1)
                        For myInt1 = 0 To UBound(engineData.pwm(myInt3).array, 2)
                            myWriter.Write(engineData.pwm(myInt3).array(myInt2, myInt1))
                        Next myInt1
                    Next myInt2
                Next myInt3


                ' Second group of the data acquisition list, entries 4 to 8.
                myWriter.Write(engineData.dataAcqSaveList(4))                              ' V1.00 data 3
                myWriter.Write(engineData.dataAcqSaveList(5))                              ' V1.00 data 3
                myWriter.Write(engineData.dataAcqSaveList(6))                              ' V1.00 data 3
                myWriter.Write(engineData.dataAcqSaveList(7))                              ' V1.00 data 3
                myWriter.Write(engineData.dataAcqSaveList(8))                              ' V1.00 data 3

                ' engineType and modelConfig sit between the data acquisition list and the
                ' compensation entries.
                myWriter.Write(engineData.engineType)                                      ' V1.01
                myWriter.Write(engineData.modelConfig)                                     ' V1.01

                'myInt2 loads
                For myInt2 = 0 To UBound(engineData.comp)
                    'quick cal
                    For myInt1 = 0 To UBound(engineData.comp(myInt2).loadArray)
                        ' Per compensation entry: the whole load axis, the whole temp axis, then
                        ' the table row-major; each length follows that entry's own arrays, so
                        ' entries of different sizes are written at different lengths.
                        myWriter.Write(engineData.comp(myInt2).loadArray(myInt1))          ' V1.00 comp
                    Next myInt1
                    For myInt1 = 0 To UBound(engineData.comp(myInt2).tempArray)
                        myWriter.Write(engineData.comp(myInt2).tempArray(myInt1))          ' V1.00 comp
                    Next myInt1
                    For myInt0 = 0 To UBound(engineData.comp(myInt2).array, 1)
                        For myInt1 = 0 To UBound(engineData.comp(myInt2).array, 2)
                            myWriter.Write(engineData.comp(myInt2).array(myInt0, myInt1))  ' V1.00 comp
                        Next myInt1
                    Next myInt0
                Next myInt2

                For myInt1 = 0 To UBound(engineData.fuelAngleArray)
                    myWriter.Write(engineData.fuelAngleArray(myInt1))                      ' V1.00 comp
                Next myInt1

                'Extra space for UI to use, should be SAVED
                For myInt1 = 0 To UBound(engineData.UIextraS)
                    ' UIextraS and SIextraS are written in full, so their current lengths set the
                    ' offset of the temperature sensor fields after them.
                    myWriter.Write(engineData.UIextraS(myInt1))
                Next myInt1
                'Extra space for SI use, should be already hidden, but keep saved value for now.
                For myInt1 = 0 To UBound(engineData.SIextraS)
                    myWriter.Write(engineData.SIextraS(myInt1))
                Next myInt1

                'Added for 3.04
                myWriter.Write(engineData.user1TempSensorType)
                myWriter.Write(engineData.user2TempSensorType)

                ' Fixed 4 by 3 grid written row by row: twelve values, needing at least that shape
                ' in tempSensorResistance.
                For myInt1 = 0 To 3
                    For myInt2 = 0 To 2
                        myWriter.Write(engineData.tempSensorResistance(myInt1, myInt2))
                    Next myInt2
                Next myInt1

                ' Four cut channels, each written as channel, type and then its two points, six
                ' values per channel.
                For myInt1 = 0 To 3
                    myWriter.Write(engineData.analogCutChannel(myInt1))
                    myWriter.Write(engineData.analogCutType(myInt1))
                    For myInt2 = 0 To 1
                        myWriter.Write(engineData.analogCutPoints(myInt1, myInt2))
                    Next myInt2
                Next myInt1

                'For version 2.95b to 3.00 remove serial number to end of file, make the space a 0
                byte0 = 0
                myWriter.Write(byte0)
                myWriter.Write(engineData.mapSensorUpperCal)
                myWriter.Write(engineData.mapSensorLowerCal)
                myWriter.Write(engineData.barometerUpperCal)
                myWriter.Write(engineData.barometerLowerCal)

                ' Ignition angle limits and the data acquisition start value and comparison follow
                ' the sensor calibrations.
                myWriter.Write(engineData.ignitionAngleMax)            ' V1.00 system 1
                myWriter.Write(engineData.ignitionAngleMin)            ' V1.00 system 1
                myWriter.Write(engineData.dataAcqStartValue)           ' V1.01  DataAcq 4
                myWriter.Write(engineData.dataAcqStartGreaterLess)         ' V1.01  DataAcq 4
                'Traction Control Settings
                myWriter.Write(engineData.tcType)              '2.97aa
                myWriter.Write(engineData.tcEnable)
                'stIndyChannel
                myWriter.Write(engineData.tcChannel(0))        '2.97v/97w/97aa
                'stOtherChannel
                myWriter.Write(engineData.tcChannel(1))            '2.97v/97w/97aa
                'stCalChannel1
                myWriter.Write(engineData.tcChannel(2))
                'stCalChannel2
                myWriter.Write(engineData.tcChannel(3))

                'stIndyPulseFactor
                myWriter.Write(engineData.tcPulses(0))             '2.97aa
                'stOtherPulseFactor
                myWriter.Write(engineData.tcPulses(1))             '2.97aa
                'stIndyCircumference -  *** Changed name form stIndyDistance in 2.97aa
                myWriter.Write(engineData.tcDistance(0))           '2.97aa
                'stOtherDistance
                myWriter.Write(engineData.tcDistance(1))           '2.97aa
                'stIndyWheelSpeedFactor
                myWriter.Write(engineData.tcAverageFactor(0))      '2.97v
                'stOtherWheelSpeedFactor
                myWriter.Write(engineData.tcAverageFactor(1))      '2.97aa

                myWriter.Write(engineData.tcDesiredValue)      '2.97v
                myWriter.Write(engineData.tcMaxIgnitionReduction)  '2.97v
                myWriter.Write(engineData.tcMaxIgnitionCutPercent) '2.97v
                myWriter.Write(engineData.tcGainP)                 '2.97v
                myWriter.Write(engineData.tcGainI)                 '2.97v
                myWriter.Write(engineData.tcCutGainP)              '2.97v
                myWriter.Write(engineData.tcCutGainI)              '2.97v

                byte0 = 0
                ' byte0 is set to 0 just above, so this is a one-byte zero slot after the traction
                ' control gains.
                myWriter.Write(byte0)

                ' All eight cylinderTooth values come first, then all eight cylinderOffsetAngle
                ' values, not interleaved; both arrays need at least eight entries.
                myWriter.Write(engineData.cylinderTooth(0))            ' V1.00 system 2
                myWriter.Write(engineData.cylinderTooth(1))            ' V1.00 system 2
                myWriter.Write(engineData.cylinderTooth(2))            ' V1.00 system 2
                myWriter.Write(engineData.cylinderTooth(3))            ' V1.00 system 2
                myWriter.Write(engineData.cylinderTooth(4))            ' V1.00 system 2
                myWriter.Write(engineData.cylinderTooth(5))            ' V1.00 system 2
                myWriter.Write(engineData.cylinderTooth(6))            ' V1.00 system 2
                myWriter.Write(engineData.cylinderTooth(7))            ' V1.00 system 2
                myWriter.Write(engineData.cylinderOffsetAngle(0))      ' V1.00 system 2
                myWriter.Write(engineData.cylinderOffsetAngle(1))      ' V1.00 system 2
                myWriter.Write(engineData.cylinderOffsetAngle(2))      ' V1.00 system 2
                myWriter.Write(engineData.cylinderOffsetAngle(3))      ' V1.00 system 2
                myWriter.Write(engineData.cylinderOffsetAngle(4))      ' V1.00 system 2
                myWriter.Write(engineData.cylinderOffsetAngle(5))      ' V1.00 system 2
                myWriter.Write(engineData.cylinderOffsetAngle(6))      ' V1.00 system 2
                myWriter.Write(engineData.cylinderOffsetAngle(7))      ' V1.00 system 2

                myWriter.Write(engineData.lambda1UpperBounds)                  '2.97z
                myWriter.Write(engineData.lambda1LowerBounds)                  '2.97z
                myWriter.Write(engineData.syncTooth)                           '2.97z
                myWriter.Write(engineData.airTempFilterType)                   '2.98
                myWriter.Write(engineData.waterTempFilterType)                '   "
                myWriter.Write(engineData.mapFilterType)                      '   "
                myWriter.Write(engineData.tpsFilterType)                       '  "
                myWriter.Write(engineData.baroFilterType)                      '  "
                myWriter.Write(engineData.lambda1FilterType)                   '  "
                ' Eight analog filter values by fixed index, matching the eight analog channels
                ' written earlier.
                myWriter.Write(engineData.analogChannelFilter(0))              '  "
                myWriter.Write(engineData.analogChannelFilter(1))              '  "
                myWriter.Write(engineData.analogChannelFilter(2))              '  "
                myWriter.Write(engineData.analogChannelFilter(3))              '   "
                myWriter.Write(engineData.analogChannelFilter(4))              '   "
                myWriter.Write(engineData.analogChannelFilter(5))              '   "
                myWriter.Write(engineData.analogChannelFilter(6))              '   "
                myWriter.Write(engineData.analogChannelFilter(7))              '   "
                myWriter.Write(engineData.fuelCompMapEnable)                   '   "
                myWriter.Write(engineData.ignitionCompMapEnable)               '   "
                ' Triplets per index: map, fuel, ignition. The loop runs to mapCompMapArray's
                ' bound, so the fuel and ignition arrays need at least as many entries.
                For myInt1 = 0 To UBound(engineData.mapCompMapArray)
                    myWriter.Write(engineData.mapCompMapArray(myInt1))
                    myWriter.Write(engineData.mapCompFuelArray(myInt1))
                    myWriter.Write(engineData.mapCompIgnitionArray(myInt1))
                Next myInt1

                ' Written at the runtime length of digitalInputFixedAdvance.
                For myInt1 = 0 To UBound(engineData.digitalInputFixedAdvance)
                    myWriter.Write(engineData.digitalInputFixedAdvance(myInt1))
                Next myInt1
                myWriter.Write(engineData.lambdaMinRpm)
                myWriter.Write(engineData.lambdaMaxRpm)
                myWriter.Write(engineData.lambdaMinLoad)
                myWriter.Write(engineData.lambdaMaxLoad)

                'Save out the user tables
                For myInt4 = 0 To UBound(engineData.user)
                    ' Per user table: enable, type, channel, then typeArray and channelArray
                    ' interleaved by index; the loop follows typeArray's bound, so channelArray
                    ' must be at least as long.
                    myWriter.Write(engineData.user(myInt4).enable)
                    myWriter.Write(engineData.user(myInt4).type)
                    myWriter.Write(engineData.user(myInt4).channel)
                    For myInt3 = 0 To UBound(engineData.user(myInt4).typeArray)
                        myWriter.Write(engineData.user(myInt4).typeArray(myInt3))
                        myWriter.Write(engineData.user(myInt4).channelArray(myInt3))
                    Next myInt3
                Next myInt4

                myWriter.Write(engineData.smartCoilEnable)
                myWriter.Write(engineData.infoLightEnable1)
                myWriter.Write(engineData.infoLightEnable2)
                myWriter.Write(engineData.cylinderCompFuelType)
                ' Fuel cylinder compensation: the input array as one run, then the value table
                ' row-major.
                For myInt1 = 0 To UBound(engineData.cylinderCompFuelInputArray)
                    myWriter.Write(engineData.cylinderCompFuelInputArray(myInt1))
                Next myInt1
                For myInt2 = 0 To UBound(engineData.cylinderCompFuelValueArray, 1)
                    For myInt1 = 0 To UBound(engineData.cylinderCompFuelValueArray, 2)
                        myWriter.Write(engineData.cylinderCompFuelValueArray(myInt2, myInt1))
                    Next myInt1
                Next myInt2
                ' iacRpmBump is written here and again in the later iac block with the same
                ' contents.
                For myInt1 = 0 To UBound(engineData.iacRpmBump)
                    myWriter.Write(engineData.iacRpmBump(myInt1))
                Next myInt1
                myWriter.Write(engineData.cylinderCompFuelEnable)
                myWriter.Write(engineData.frequencyChannelFilter(0))
                myWriter.Write(engineData.frequencyChannelFilter(1))
                myWriter.Write(engineData.frequencyChannelFilter(2))
                myWriter.Write(engineData.frequencyChannelFilter(3))
                ' iacRpmFilterType also appears in the later iac block, so the file carries it
                ' twice.
                myWriter.Write(engineData.iacRpmFilterType)
                myWriter.Write(engineData.tcMinTps)
                myWriter.Write(engineData.tcMinNonDrivenSpeed)
                ' For this table the values come before the axes: types, table row-major, x axis,
                ' then y axis, unlike the PWM tables where the axes come first.
                myWriter.Write(engineData.tcDesiredArray.xType)
                myWriter.Write(engineData.tcDesiredArray.yType)
                For myInt2 = 0 To UBound(engineData.tcDesiredArray.array, 1)
                    For myInt1 = 0 To UBound(engineData.tcDesiredArray.array, 2)
                        myWriter.Write(engineData.tcDesiredArray.array(myInt2, myInt1))
                    Next myInt1
                Next myInt2
                For myInt1 = 0 To UBound(engineData.tcDesiredArray.xArray)
                    myWriter.Write(engineData.tcDesiredArray.xArray(myInt1))
                Next myInt1
                For myInt1 = 0 To UBound(engineData.tcDesiredArray.yArray)
                    myWriter.Write(engineData.tcDesiredArray.yArray(myInt1))
                Next myInt1

                byte0 = 0
                ' 0 To 83 is 84 zero bytes of fixed padding ahead of the digital input and output
                ' names.
                For myInt1 = 0 To 83
                    'Write pad of zeros
                    myWriter.Write(byte0)
                Next myInt1

                ' Input names then output names, each name written at its own nameArray length.
                For myInt2 = 0 To UBound(engineData.digitalInputName)
                    For myInt1 = 0 To UBound(engineData.digitalInputName(myInt2).nameArray)
                        myWriter.Write(engineData.digitalInputName(myInt2).nameArray(myInt1))
                    Next myInt1
                Next myInt2
                For myInt2 = 0 To UBound(engineData.digitalOutputName)
                    For myInt1 = 0 To UBound(engineData.digitalOutputName(myInt2).nameArray)
                        myWriter.Write(engineData.digitalOutputName(myInt2).nameArray(myInt1))
                    Next myInt1
                Next myInt2
                myWriter.Write(engineData.lambdaDisplayType)
                myWriter.Write(engineData.lambdaPrimaryStochRatio)
                myWriter.Write(engineData.lambdaSecondaryStochRatio)
                myWriter.Write(engineData.digitalInputDirection)
                ' iacUpdateRate and iacStartTime appear again in the later iac block.
                myWriter.Write(engineData.iacUpdateRate)
                myWriter.Write(engineData.iacStartTime)
                myWriter.Write(engineData.tcFilterType(0))                  '2.98g
                myWriter.Write(engineData.tcFilterType(1))                  '2.98g
                myWriter.Write(engineData.tcFilterType(2))                  '2.98j
                myWriter.Write(engineData.tcFilterType(3))                  '2.98j

                ' Fixed count of ten test light flags, so the array needs at least ten entries.
                For myInt1 = 0 To 9
                    myWriter.Write(engineData.digitalOutputTestLightFlag(myInt1))
                Next

                ' A two-byte zero slot just before the third data acquisition group, entries 9 to
                ' 14.
                myWriter.Write(short0)
                myWriter.Write(engineData.dataAcqSaveList(9))
                myWriter.Write(engineData.dataAcqSaveList(10))
                myWriter.Write(engineData.dataAcqSaveList(11))
                myWriter.Write(engineData.dataAcqSaveList(12))
                myWriter.Write(engineData.dataAcqSaveList(13))
                myWriter.Write(engineData.dataAcqSaveList(14))
                byte0 = 0
                ' 0 To 228 is 229 zero bytes of padding before the data expander section.
                For myInt1 = 0 To 228
                    myWriter.Write(byte0)
                Next myInt1

                ' Data Expanders
                myWriter.Write(engineData.dataExpanderMode)

                ' dataExpander is a form-level array separate from engineData; each expander
                ' writes its name, offsets and scales as three runs, each at its own length.
                For myInt2 = 0 To UBound(dataExpander)
                    For myInt1 = 0 To UBound(dataExpander(myInt2).nameArray)
                        myWriter.Write(dataExpander(myInt2).nameArray(myInt1))
                    Next myInt1
                    For myInt1 = 0 To UBound(dataExpander(myInt2).offsetArray)
                        myWriter.Write(dataExpander(myInt2).offsetArray(myInt1))
                    Next myInt1
                    For myInt1 = 0 To UBound(dataExpander(myInt2).scaleArray)
                        myWriter.Write(dataExpander(myInt2).scaleArray(myInt1))
                    Next myInt1
                Next myInt2

                'Save the iac 
                myWriter.Write(engineData.iacEnable)
                myWriter.Write(engineData.iacPolarity)
                myWriter.Write(engineData.iacType)
                myWriter.Write(engineData.iacGainP)
                myWriter.Write(engineData.iacGainI)
                myWriter.Write(engineData.iacGainD)
                myWriter.Write(engineData.iacRpmDeadBand)
                myWriter.Write(engineData.iacMaxRpm)
                myWriter.Write(engineData.iacMaxLoad)
                myWriter.Write(engineData.iacRpmStart)
                myWriter.Write(engineData.iacMinPosition)
                myWriter.Write(engineData.iacMaxPosition)
                myWriter.Write(engineData.iacStepRateType)
                myWriter.Write(engineData.iacPowerLevelType)
                myWriter.Write(engineData.iacRpmFilterType)
                myWriter.Write(engineData.iacLoadType)
                myWriter.Write(engineData.iacTempType)
                myWriter.Write(engineData.iacTpsPercent)
                myWriter.Write(engineData.iacStartTime)
                myWriter.Write(engineData.iacUpdateRate)
                myWriter.Write(engineData.iacDesiredPositionManual)
                myWriter.Write(engineData.iacMode)
                myWriter.Write(engineData.iacIgnCompEnable)


                ' The iac arrays are written one after another at their own lengths; only
                ' iacParkArray is a 2-D table.
                For myInt1 = 0 To UBound(engineData.iacLoadArray)
                    myWriter.Write(engineData.iacLoadArray(myInt1))
                Next myInt1
                For myInt1 = 0 To UBound(engineData.iacTempArray)
                    myWriter.Write(engineData.iacTempArray(myInt1))
                Next myInt1
                For myInt2 = 0 To UBound(engineData.iacParkArray, 1)
                    For myInt1 = 0 To UBound(engineData.iacParkArray, 2)
                        myWriter.Write(engineData.iacParkArray(myInt2, myInt1))
                    Next myInt1
                Next myInt2
                For myInt1 = 0 To UBound(engineData.iacTargetRpmArray)
                    myWriter.Write(engineData.iacTargetRpmArray(myInt1))
                Next myInt1
                For myInt1 = 0 To UBound(engineData.iacStartPositionArray)
                    myWriter.Write(engineData.iacStartPositionArray(myInt1))
                Next myInt1
                For myInt1 = 0 To UBound(engineData.iacTargetPositionArray)
                    myWriter.Write(engineData.iacTargetPositionArray(myInt1))
                Next myInt1
                For myInt1 = 0 To UBound(engineData.iacIgnCompArray)
                    myWriter.Write(engineData.iacIgnCompArray(myInt1))
                Next myInt1
                For myInt1 = 0 To UBound(engineData.iacIgnTargetErrorArray)
                    myWriter.Write(engineData.iacIgnTargetErrorArray(myInt1))
                Next myInt1
                ' Second copy of iacRpmBump, matching the one written after the fuel cylinder
                ' compensation.
                For myInt1 = 0 To UBound(engineData.iacRpmBump)
                    myWriter.Write(engineData.iacRpmBump(myInt1))
                Next myInt1
                'Starting Fuel
                myWriter.Write(engineData.fuelCompStartingEnable)
                ' Starting fuel enable and rpm repeat values from the early enable block; two
                ' two-byte zeros follow them.
                myWriter.Write(engineData.startingFuelRpm)
                myWriter.Write(short0)
                myWriter.Write(short0)
                myWriter.Write(engineData.startingFuelTempType)
                ' Starting fuel temperature axis, then the before table row-major, then the after,
                ' delay, decay and time arrays.
                For myInt1 = 0 To UBound(engineData.startingFuelTempArray)
                    myWriter.Write(engineData.startingFuelTempArray(myInt1))
                Next myInt1
                For myInt2 = 0 To UBound(engineData.startingFuelBeforeArray, 1)
                    For myInt1 = 0 To UBound(engineData.startingFuelBeforeArray, 2)
                        myWriter.Write(engineData.startingFuelBeforeArray(myInt2, myInt1))
                    Next myInt1
                Next myInt2
                For myInt1 = 0 To UBound(engineData.startingFuelAfterArray)
                    myWriter.Write(engineData.startingFuelAfterArray(myInt1))
                Next myInt1
                For myInt1 = 0 To UBound(engineData.startingFuelDelayArray)
                    myWriter.Write(engineData.startingFuelDelayArray(myInt1))
                Next myInt1
                For myInt1 = 0 To UBound(engineData.startingFuelDecayArray)
                    myWriter.Write(engineData.startingFuelDecayArray(myInt1))
                Next myInt1
                For myInt1 = 0 To UBound(engineData.startingFuelTimeArray)
                    myWriter.Write(engineData.startingFuelTimeArray(myInt1))
                Next myInt1
                'Starting Ignition
                myWriter.Write(engineData.ignitionCompStartingEnable)
                ' Rpm then angle here, the opposite order from the early starting-ignition slots.
                myWriter.Write(engineData.startingIgnitionRpm)
                myWriter.Write(engineData.startingIgnitionAngle)
                'Accel
                myWriter.Write(engineData.accelType)
                myWriter.Write(engineData.accelTempType)
                ' Ten accel values interleaved per index, all driven by accelBaseArray's bound, so
                ' the other nine arrays need at least as many entries.
                For myInt1 = 0 To UBound(engineData.accelBaseArray)
                    myWriter.Write(engineData.accelBaseArray(myInt1))
                    myWriter.Write(engineData.accelRateArray(myInt1))
                    myWriter.Write(engineData.accelTimeArray(myInt1))
                    myWriter.Write(engineData.accelTimeRpmArray(myInt1))
                    myWriter.Write(engineData.accelLoadArray(myInt1))
                    myWriter.Write(engineData.accelLoadCompArray(myInt1))
                    myWriter.Write(engineData.accelRpmArray(myInt1))
                    myWriter.Write(engineData.accelRpmCompArray(myInt1))
                    myWriter.Write(engineData.accelTempArray(myInt1))
                    myWriter.Write(engineData.accelTempCompArray(myInt1))
                Next myInt1

                myWriter.Write(engineData.triggerFilterType)
                'Cylinder Compensation
                myWriter.Write(engineData.cylinderCompIgnitionType)
                myWriter.Write(engineData.cylinderCompIgnitionEnable)
                ' Ignition cylinder compensation mirrors the fuel version: input array, then the
                ' value table row-major.
                For myInt1 = 0 To UBound(engineData.cylinderCompIgnitionInputArray)
                    myWriter.Write(engineData.cylinderCompIgnitionInputArray(myInt1))
                Next
                For myInt2 = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 1)
                    For myInt1 = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 2)
                        myWriter.Write(engineData.cylinderCompIgnitionValueArray(myInt2, myInt1))
                    Next myInt1
                Next

                ' Single sensitivity value between cylinder compensation and the priming pulse
                ' array.
                myWriter.Write(engineData.missingToothSensitivityType)

                For myInt1 = 0 To UBound(engineData.startingFuelPrimingPulseArray)
                    myWriter.Write(engineData.startingFuelPrimingPulseArray(myInt1))
                Next

                myWriter.Write(engineData.accelDecelTimePercent)
                myWriter.Write(engineData.lambda2SensorChannel)
                myWriter.Write(engineData.lambda2Cal_0V)
                myWriter.Write(engineData.lambda2Cal_5V)
                myWriter.Write(engineData.lambda2Cal_1_Lambda_Volt)
                myWriter.Write(engineData.lambda2UpperBounds)
                myWriter.Write(engineData.lambda2LowerBounds)
                myWriter.Write(engineData.lambda2InjectorMapping)
                myWriter.Write(engineData.lambda2FilterType)
                myWriter.Write(engineData.mafLowerBounds)
                myWriter.Write(engineData.mafUpperBounds)
                myWriter.Write(engineData.mafSensorChannel)
                myWriter.Write(engineData.mafSensorType)
                myWriter.Write(engineData.mafFilterType)
                ' Sixteen voltages first, then sixteen grams-per-second values, as two runs rather
                ' than pairs.
                For myInt1 = 0 To 15
                    myWriter.Write(engineData.mafSensorVoltageCal(myInt1))
                Next
                For myInt1 = 0 To 15
                    myWriter.Write(engineData.mafSensorGramsPerSecCal(myInt1))
                Next
                myWriter.Write(engineData.canBusRate)
                ' canBusChannelList entries 0 and 1 here, 2 and 3 later, 4 later still, so the
                ' list needs at least five entries.
                myWriter.Write(engineData.canBusChannelList(0))
                myWriter.Write(engineData.canBusChannelList(1))

                ' launch control
                myWriter.Write(engineData.lcEnable)
                myWriter.Write(engineData.lcType)
                myWriter.Write(engineData.lcArmChannel)
                myWriter.Write(engineData.lcArmInvertFlag)
                myWriter.Write(engineData.lcStartChannel)
                myWriter.Write(engineData.lcStartInvertFlag)
                myWriter.Write(engineData.lcRevLimitRpmDeadBand)

                ' Eight launch control times, then eight rpm limits, as two separate runs.
                For myInt1 = 0 To 7
                    myWriter.Write(engineData.lcTimeArray(myInt1))
                Next
                For myInt1 = 0 To 7
                    myWriter.Write(engineData.lcRevLimitRpmArray(myInt1))
                Next
                myWriter.Write(engineData.iacControlTime)
                ' byte0 still holds 0 from the last padding loop, so this adds one zero byte after
                ' iacControlTime.
                myWriter.Write(byte0)

                'Uav control
                myWriter.Write(engineData.uavEnable)
                myWriter.Write(engineData.uavFuelFlowRate)
                myWriter.Write(engineData.uavFuelPressureRefFlag)
                myWriter.Write(engineData.uavFuelResetPort)
                myWriter.Write(engineData.uavFuelCorrectionMaxFactor)
                'uavFuelCorrectionMinFactor = Not Written
                byte0 = 0
                ' One zero byte and two Int16 zeros, 5 bytes in all, keep the slot after the max
                ' correction factor.
                int0 = 0
                myWriter.Write(byte0)
                myWriter.Write(int0)
                myWriter.Write(int0)

                For myInt3 = 0 To UBound(engineData.pwm)
                    ' Second pass over the PWM entries: arm and start channel, condition and value
                    ' per entry, in the same entry order as the first pass.
                    myWriter.Write(engineData.pwm(myInt3).armChannel)              '2.98z
                    myWriter.Write(engineData.pwm(myInt3).armCondition)            '2.98z
                    myWriter.Write(engineData.pwm(myInt3).armValue)                    '2.98z
                    myWriter.Write(engineData.pwm(myInt3).startChannel)                '2.98z
                    myWriter.Write(engineData.pwm(myInt3).startCondition)              '2.98z
                    myWriter.Write(engineData.pwm(myInt3).startValue)              '2.98z
                Next myInt3

                byte0 = 0
                'Pulse 2 Sync
                myWriter.Write(engineData.pulse2syncChannel)                       '2.98m
                myWriter.Write(engineData.pulse2SyncDelta)                         '2.98m
                myWriter.Write(engineData.pulse2SyncPercent)                       '2.98m
                myWriter.Write(engineData.pulse2SyncRpm)                               '2.98m
                myWriter.Write(engineData.iacDisableValue)
                myWriter.Write(engineData.iacDisableCondition)
                myWriter.Write(engineData.iacDisableChannel)
                myWriter.Write(engineData.run2SyncEnable)
                ' Four cylinderOrder values by fixed index.
                For myInt1 = 0 To 3
                    myWriter.Write(engineData.cylinderOrder(myInt1))
                Next

                'Save off linear map and barometer arrays
                'torrAnalogCal2 - Dont need to save arrays, regenerated on start-up

                myWriter.Write(engineData.barometerLoadMax)
                ' Barometer load and rpm limits and delay time sit right after the cylinder order.
                myWriter.Write(engineData.barometerRpmMax)
                myWriter.Write(engineData.barometerDelayTime)

                'lambdaBaroMax
                myWriter.Write(engineData.lambdaEnableDelayTime)
                'manifoldTempDelta
                myWriter.Write(engineData.lambdaMaxNegTpsRate)
                myWriter.Write(engineData.startingIgnitionCycles)
                myWriter.Write(engineData.startingIgnitionFireOnToothEdgeFlag)

                'Save out Speed Limiter
                myWriter.Write(engineData.slArmChannel)
                myWriter.Write(engineData.slArmInvertFlag)
                myWriter.Write(engineData.slChannel)
                myWriter.Write(engineData.slDeadBand)
                myWriter.Write(engineData.slDistance)
                myWriter.Write(engineData.slEnable)
                myWriter.Write(engineData.slFilterType)
                myWriter.Write(engineData.slMaxSpeed)
                myWriter.Write(engineData.slPulses)
                myWriter.Write(engineData.slType)

                'Load Charge Time
                For myInt2 = 0 To 4
                    ' Five rows, each written as voltage, rpm and then five table values: 35
                    ' values in all, needing at least a 5 by 5 table.
                    myWriter.Write(engineData.chargeTimeVoltArray(myInt2))
                    myWriter.Write(engineData.chargeTimeRpmArray(myInt2))
                    For myInt1 = 0 To 4
                        myWriter.Write(engineData.chargeTimeValueArray(myInt2, myInt1))
                    Next
                Next

                'Out of range values
                myWriter.Write(engineData.airTempSensorOutOfRangeValue)
                ' Eight out-of-range values, one per sensor, in a fixed order.
                myWriter.Write(engineData.waterTempSensorOutOfRangeValue)
                myWriter.Write(engineData.mapSensorOutOfRangeValue)
                myWriter.Write(engineData.tpsSensorOutOfRangeValue)
                myWriter.Write(engineData.barometerSensorOutOfRangeValue)
                myWriter.Write(engineData.lambda1SensorOutOfRangeValue)
                myWriter.Write(engineData.lambda2SensorOutOfRangeValue)
                myWriter.Write(engineData.mafSensorOutOfRangeValue)

                myWriter.Write(engineData.canBusChannelList(2))
                myWriter.Write(engineData.canBusChannelList(3))
                ' Eight channel mappings by fixed index after list entries 2 and 3.
                myWriter.Write(engineData.canBusChannelMapping(0))
                myWriter.Write(engineData.canBusChannelMapping(1))
                myWriter.Write(engineData.canBusChannelMapping(2))
                myWriter.Write(engineData.canBusChannelMapping(3))
                myWriter.Write(engineData.canBusChannelMapping(4))
                myWriter.Write(engineData.canBusChannelMapping(5))
                myWriter.Write(engineData.canBusChannelMapping(6))
                myWriter.Write(engineData.canBusChannelMapping(7))

                ' Five values per analog channel interleaved by index, driven by
                ' analogChannelCalRange's bound; the other four arrays need at least as many
                ' entries.
                For i = 0 To UBound(engineData.analogChannelCalRange)
                    myWriter.Write(engineData.analogChannelCalRange(i))
                    myWriter.Write(engineData.analogChannelCalValue1(i))
                    myWriter.Write(engineData.analogChannelCalValue2(i))
                    myWriter.Write(engineData.analogChannelCalVoltage1(i))
                    myWriter.Write(engineData.analogChannelCalVoltage2(i))
                Next i

                'Open time data
                For myInt0 = 0 To UBound(engineData.pComp)
                    ' Per pressure compensation entry: TPS axis, pressure axis, then the table
                    ' row-major.
                    For myInt1 = 0 To UBound(engineData.pComp(myInt0).tpsArray)
                        myWriter.Write(engineData.pComp(myInt0).tpsArray(myInt1))
                    Next myInt1
                    For myInt1 = 0 To UBound(engineData.pComp(myInt0).pressureArray)
                        myWriter.Write(engineData.pComp(myInt0).pressureArray(myInt1))
                    Next myInt1

                    For myInt1 = 0 To UBound(engineData.pComp(myInt0).array, 1)
                        For myInt2 = 0 To UBound(engineData.pComp(myInt0).array, 2)
                            myWriter.Write(engineData.pComp(myInt0).array(myInt1, myInt2))
                        Next myInt2
                    Next myInt1
                Next myInt0

                myWriter.Write(engineData.canBusType)

                For myInt0 = 0 To UBound(engineData.pwm)
                    ' Third pass over the PWM entries: ten closed-loop settings per entry, written
                    ' entry by entry.
                    myWriter.Write(engineData.pwm(myInt0).closedLoopFlag)
                    myWriter.Write(engineData.pwm(myInt0).closedLoopType)
                    myWriter.Write(engineData.pwm(myInt0).gainP)
                    myWriter.Write(engineData.pwm(myInt0).gainI)
                    myWriter.Write(engineData.pwm(myInt0).gainD)
                    myWriter.Write(engineData.pwm(myInt0).maxPwm)
                    myWriter.Write(engineData.pwm(myInt0).minPwm)   '2.99q
                    myWriter.Write(engineData.pwm(myInt0).filter)
                    myWriter.Write(engineData.pwm(myInt0).deadBand)
                    myWriter.Write(engineData.pwm(myInt0).direction)
                Next myInt0
                'Added 6/21/11, used to be not written as part of padding
                myWriter.Write(engineData.lambdaMinLtfTemp)

                'Added 7/13/11
                myWriter.Write(engineData.dataAcqSaveList(15))
                ' Fourth data acquisition group, entries 15 to 19.
                myWriter.Write(engineData.dataAcqSaveList(16))
                myWriter.Write(engineData.dataAcqSaveList(17))
                myWriter.Write(engineData.dataAcqSaveList(18))
                myWriter.Write(engineData.dataAcqSaveList(19))

                myWriter.Write(engineData.lcArmValue)
                myWriter.Write(engineData.lcStartValue)

                ' Launch control ignition compensation written at its runtime length.
                For myInt0 = 0 To UBound(engineData.lcIgnitionCompArray)
                    myWriter.Write(engineData.lcIgnitionCompArray(myInt0))
                Next myInt0

                'Added 09/22/11
                myWriter.Write(engineData.canBusChannelList(4))

                '******************************
                myWriter.Write(engineData.systemDistanceType)    'added 7/23/2012U
                '******************************
                'Added 01/10/2012U
                myWriter.Write(engineData.tcArmChannel)
                ' Traction control arm channel, invert flag and arm value are kept together.
                myWriter.Write(engineData.tcArmInvertFlag)
                myWriter.Write(engineData.tcArmValue)

                'Added 02/02/2012U
                myWriter.Write(engineData.tachDutyFlag)

                'Added 02/03/2012U
                myWriter.Write(engineData.lambdaStfGain)

                'Added 02/10/2012U
                myWriter.Write(engineData.digitalInputFuelCompEnable)     '*2.95b
                myWriter.Write(engineData.digitalInputFuelCompFilter)     '*2.95o
                myWriter.Write(engineData.digitalInputFuelCompInvertFlag) '*2.95o
                ' Seven fuel compensation values by fixed index; the ignition set below uses the
                ' same shape.
                For myInt1 = 0 To 6
                    myWriter.Write(engineData.digitalInputFuelComp(myInt1))        '*2.95o
                Next

                myWriter.Write(engineData.digitalInputIgnCompEnable)      '*2.95b
                myWriter.Write(engineData.digitalInputIgnCompFilter)      '*2.95o
                myWriter.Write(engineData.digitalInputIgnCompInvertFlag)  '*2.95o
                For myInt1 = 0 To 6
                    myWriter.Write(engineData.digitalInputIgnComp(myInt1))          '*2.95o
                Next

                'Added 02/20/2012U
                myWriter.Write(engineData.random2SyncEnable)


                'Added 4/13/2012
                myWriter.Write(engineData.uavCylinderTemp1Channel)
                myWriter.Write(engineData.uavCylinderTemp2Channel)
                myWriter.Write(engineData.uavExhaustTemp1Channel)
                myWriter.Write(engineData.uavExhaustTemp2Channel)

                myWriter.Write(engineData.barometerRefToManifoldFlag)

                ' Fixed 8 by 4: unlike the earlier PWM loops that use UBound, this one assumes at
                ' least eight PWM entries with four feed-forward pairs each, and writes only the
                ' first eight if there are more.
                For myInt1 = 0 To 7
                    For myInt2 = 0 To 3
                        myWriter.Write(engineData.pwm(myInt1).feedForwardPwmArray(myInt2))
                        myWriter.Write(engineData.pwm(myInt1).feedForwardRefArray(myInt2))
                    Next myInt2
                Next myInt1

                ' iac 5 wire and other iac updates ' V1.00 IAC 2
                'iacFiveWireCompensationEnable           'FLAG - (iac more) single byte - moved to other iac flags above, 5 lines above here
                'iacFiveWirePrimaryOpenTime              'ms - (iac more) single byte
                'iacFiveWirePrimaryPeriod                'ms - (iac more) single byte
                'iacFiveWireMaxOpenTime                  'ms - (iac more) single byte
                'iacFiveWireMaxOpenAirTemp               'Deg F - (iac more) single byte
                'iacFiveWireMinPeriod                    'ms - (iac more) single byte
                'iacFiveWireMinRpm                       'rpm - (iac more) single byte
                myWriter.Write(engineData.iacFiveWireUserOtherPortsFlag)
                'iacFiveWireUserFailurePort              '  - (iac more) single byte
                'iacFiveWireUserPrimaryPort              '  - (iac more) single byte
                'iacFiveWireUserSecondaryPort            '  - (iac more) single byte

                'added 7/23/2012U
                myWriter.Write(engineData.iacAdaptiveEnable)
                myWriter.Write(engineData.iacAdaptiveMinTemp)
                myWriter.Write(engineData.iacAdaptivePosition)
                myWriter.Write(engineData.iacAdaptiveMaxTemp)

                'avoid piecewise constant
                For myInt1 = 0 To 7
                    ' Eight base and rate pairs interleaved by index.
                    myWriter.Write(engineData.decelBaseArray(myInt1))              '2.95r
                    myWriter.Write(engineData.decelRateArray(myInt1))              '2.95r

                Next myInt1

                'added 7/23/2012U
                myWriter.Write(engineData.accelMinLoad)


                ' V1.00 system 6
                For myInt1 = 0 To 7
                    ' Again a fixed eight PWM entries, one disable value each.
                    myWriter.Write(engineData.pwm(myInt1).disableValue)
                Next myInt1


                'added 7/26/2012U
                myWriter.Write(engineData.lambdaTempSensorType)


                '*****************
                myWriter.Write(engineData.decelMinRpm)
                myWriter.Write(engineData.iacRangeExtender)

                ' Four decel values interleaved per index for eight indexes: time, load, temp and
                ' rpm compensation.
                For myInt1 = 0 To 7
                    myWriter.Write(engineData.decelTimeArray(myInt1))
                    myWriter.Write(engineData.decelLoadCompArray(myInt1))
                    myWriter.Write(engineData.decelTempCompArray(myInt1))
                    myWriter.Write(engineData.decelRpmCompArray(myInt1))
                Next myInt1
                myWriter.Write(engineData.airTempAnalogCal1)
                myWriter.Write(engineData.airTempAnalogCal2)
                myWriter.Write(engineData.waterTempAnalogCal1)
                myWriter.Write(engineData.waterTempAnalogCal2)
                ' Four transport values, then four transport loads.
                myWriter.Write(engineData.lambdaTransportValue(0))
                myWriter.Write(engineData.lambdaTransportValue(1))
                myWriter.Write(engineData.lambdaTransportValue(2))
                myWriter.Write(engineData.lambdaTransportValue(3))
                myWriter.Write(engineData.lambdaTransportLoad(0))
                myWriter.Write(engineData.lambdaTransportLoad(1))
                myWriter.Write(engineData.lambdaTransportLoad(2))
                myWriter.Write(engineData.lambdaTransportLoad(3))
                myWriter.Write(engineData.airTempSensorChannel)
                myWriter.Write(engineData.waterTempSensorChannel)

                'added 07/15/2013U
                myWriter.Write(engineData.iacUpdateRatePark)
                myWriter.Write(engineData.iacUpdateRateIncrease)
                myWriter.Write(engineData.iacUpdateRateDecrease)

                'Vehicle Info
                For myInt1 = 0 To 127
                    ' Fixed 128 entries of arrayData.infoStringArray, written one element at a
                    ' time.
                    myWriter.Write(arrayData.infoStringArray(myInt1))
                Next myInt1

                myWriter.Write(engineData.dataAcqSaveList(20))
                myWriter.Write(engineData.dataAcqSaveList(21))
                myWriter.Write(engineData.dataAcqSaveList(22))

                myWriter.Write(engineData.accelFilterType)
                myWriter.Write(engineData.user1TempEnable)
                myWriter.Write(engineData.user2TempEnable)

                myWriter.Write(engineData.fuelPumpPrimeTime)

                'Working on implementing overcurrent messages in SE
                myWriter.Write(engineData.digitalOutputOverCurrentOverrideFlag)
                'Save off the setting for the reset/home switch for cases when we run
                'the iac manually.
                myWriter.Write(engineData.iacResetHomeChannel)
                ' Debug.Print runs only in debug builds and does not affect the file.
                Debug.Print("Save " & engineData.iacResetHomeChannel)

                'Added 07/20/17U
                myWriter.Write(engineData.oilInjectionEnable)
                myWriter.Write(engineData.oilInjectionChannel)
                myWriter.Write(engineData.oilInjectionPulseWidth)
                ' 0 To 16 is seventeen pulse and rpm pairs, interleaved.
                For myInt1 = 0 To 16
                    myWriter.Write(engineData.oilInjectionPulseArray(myInt1))
                    myWriter.Write(engineData.oilInjectionRpmArray(myInt1))
                Next myInt1

                byte0 = 0
                ' Fourteen zero bytes of padding before the end marker.
                For myInt1 = 0 To 13
                    myWriter.Write(byte0)
                Next

                'Mark end of data used by version - Added 10/18/2014
                byte0 = &H55
                ' End marker 0x55 then 0xAA; these are the last bytes of the binary part, and only
                ' the text trailer follows.
                myWriter.Write(byte0)
                byte0 = &HAA
                myWriter.Write(byte0)

                'For version 2.95b to 3.00 move serial number to end of file
                byte0 = 32 '" "
                ' 0 To 100 writes 101 space bytes (value 32) ahead of the readable trailer.
                For myInt1 = 0 To 100
                    myWriter.Write(byte0)
                Next myInt1

                ' Each pair is a line feed byte followed by a carriage return byte; two pairs
                ' separate the spaces from the trailer text.
                myWriter.Write(CType(10, Byte))
                myWriter.Write(CType(13, Byte))
                myWriter.Write(CType(10, Byte))
                myWriter.Write(CType(13, Byte))

                badString = "EvriVex File (V" & 5 & "." & 4 & ") v" & versionString
                ' BinaryWriter.Write(String) adds a length prefix in 7-bit variable-length form
                ' before the text, so unlike the fixed 50-character header this copy has no
                ' padding and is preceded by its byte count, one byte for text under 128 bytes.
                myWriter.Write(badString)
                myWriter.Write(CType(10, Byte))
                myWriter.Write(CType(13, Byte))


                ' Also length-prefixed: the 15 characters of this label are preceded by a single
                ' byte holding 15.
                myWriter.Write("Serial Number: ")
                ' Three cases: an empty value gives "Never Connected", the exact text "--" gives
                ' "Offline", and anything else is written as stored; each goes through pad with
                ' 20.
                If myMacAddressNoDashes = "" Then
                    myWriter.Write(pad("Never Connected", 20))
                ElseIf myMacAddressNoDashes = "--" Then
                    myWriter.Write(pad("Offline", 20))
                Else
                    myWriter.Write(pad(myMacAddressNoDashes, 20))
                End If
                ' Write the non Digi IP address if there is one
                If myOtherIpaddressEnable = True Then
                    ' Only when the other address is enabled: a line feed and carriage return,
                    ' then the "Using IP: " line as one length-prefixed string.
                    myWriter.Write(CType(10, Byte))
                    myWriter.Write(CType(13, Byte))
                    badString = "Using IP: " & pad(myOtherIpAddress, 16)
                    myWriter.Write(badString)
                Else                                'save extra space for now
                    badString = ""
                    badString = pad(badString, 26)        'extra space for possiblity of file saving the ip address at a different location 
                End If
                ' Final line feed and carriage return before the length-prefixed "Date: " line,
                ' which carries the current system date and ends the file.
                myWriter.Write(CType(10, Byte))
                myWriter.Write(CType(13, Byte))

                'Write the current data and time
                myWriter.Write("Date: " & DateAndTime.DateString)

            Finally
                If Not myWriter Is Nothing Then
                    ' Disposing the writer flushes its buffered bytes and closes the stream, so
                    ' the file is complete only after this runs.
                    CType(myWriter, IDisposable).Dispose()
                End If
            End Try
            ' Shown only after every write and the dispose have succeeded; it names just the file,
            ' not the full path.
            myMsgBox("Data saved to: " & vbCrLf & Path.GetFileName(FileName), myMsgBoxType.Ok)
        Catch
            ' In this Catch the Err object holds the exception just raised, so the message shows
            ' its description under msgBoxTitle.
            MsgBox(Err.Description, , msgBoxTitle)
            Exit Sub
        End Try
    End Sub

End Class
