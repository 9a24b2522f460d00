Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Partial Module frmEthernet
	
	'********************************************************************************************************
	'
    '   Module frmEthernet - Sub and Functions for use with the PE3 and PE4 Ecus using Ethernet Protocol
	'
    '********************************************************************************************************

	'*************************************************************************************************************
	' Encode the extra and background color index array
	'*************************************************************************************************************
	
	Sub encodeExtraArray()
		
		' Packs the background colours of the fuel, ignition and desired-lambda tables into
		' engineData.extraArray at two bits per cell, with each 2x2 block of cells sharing one
		' byte. It then copies the info text and the XOR-masked password into fixed offsets of the
		' same array. decodeExtraArray reverses every step, and WriteExtraArray calls this before
		' sending.
		Dim maxLoadIndex As Integer
		Dim maxRpmIndex As Integer
		Dim loadIndex As Integer
		Dim rpmIndex As Integer
		Dim startIndex As Integer
		Dim colorByte As Byte
		Dim kk As Integer
		
		' Encode the fuel background index array
		
		maxLoadIndex = UBound(arrayData.fuel.backgroundColor, 1)
		' All three tables are walked with the fuel table's bounds, so the ignition and
		' desired-lambda colour arrays need at least the same upper bounds.
		maxRpmIndex = UBound(arrayData.fuel.backgroundColor, 2)
		' Tables are written back to back from offset 0, and each takes (maxLoadIndex \ 2 + 1) *
		' (maxRpmIndex \ 2 + 1) bytes. With both bounds at 21 that is 11 * 11 = 121 bytes, so the
		' fuel, ignition and lambda blocks start at 0, 121 and 242.
		startIndex = 0
		
		' Load advances in the outer loop and rpm in the inner one, so the byte for a block lands
		' at (loadIndex \ 2) * (maxRpmIndex \ 2 + 1) + rpmIndex \ 2. decodeExtraArray uses the
		' same formula.
		For loadIndex = 0 To maxLoadIndex Step 2
			For rpmIndex = 0 To maxRpmIndex Step 2
				' Fill in colorByte(s)
				colorByte = encodeColorIndex(arrayData.fuel.backgroundColor(loadIndex, rpmIndex), 1)
				' Bits 0-1 hold (load, rpm), bits 2-3 (load+1, rpm), bits 4-5 (load, rpm+1) and
				' bits 6-7 (load+1, rpm+1). Colour indexes 1, 2, 3 and 0 give 1 + 2*4 + 3*16 +
				' 0*64 = 57. When a bound is even, the last row or column has no partner and its
				' bits stay 0.
				If loadIndex + 1 <= maxLoadIndex Then
					colorByte = CByte(colorByte + encodeColorIndex(arrayData.fuel.backgroundColor(loadIndex + 1, rpmIndex), 1) * 4)
				End If
				
				If rpmIndex + 1 <= maxRpmIndex Then
					colorByte = CByte(colorByte + encodeColorIndex(arrayData.fuel.backgroundColor(loadIndex, rpmIndex + 1), 1) * 16)
					If loadIndex + 1 <= maxLoadIndex Then
						colorByte = CByte(colorByte + encodeColorIndex(arrayData.fuel.backgroundColor(loadIndex + 1, rpmIndex + 1), 1) * 64)
					End If
				End If
				' extraArray must be long enough for all three packed tables plus the fixed
				' fields, which end at offset 650.
				engineData.extraArray(startIndex) = colorByte
				startIndex = startIndex + 1
			Next 
		Next 
		
		colorByte = encodeColorIndex(arrayData.ignition.backgroundColor(0, 0), 2)
		
		' Encode the ignition Background index array
		For loadIndex = 0 To maxLoadIndex Step 2
			For rpmIndex = 0 To maxRpmIndex Step 2
				' Fill in colorByte(s)
				colorByte = encodeColorIndex(arrayData.ignition.backgroundColor(loadIndex, rpmIndex), 2)
				If loadIndex + 1 <= maxLoadIndex Then
					colorByte = CByte(colorByte + encodeColorIndex(arrayData.ignition.backgroundColor(loadIndex + 1, rpmIndex), 2) * 4)
				End If
				
				If rpmIndex + 1 <= maxRpmIndex Then
					colorByte = CByte(colorByte + encodeColorIndex(arrayData.ignition.backgroundColor(loadIndex, rpmIndex + 1), 2) * 16)
					If loadIndex + 1 <= maxLoadIndex Then
						colorByte = CByte(colorByte + encodeColorIndex(arrayData.ignition.backgroundColor(loadIndex + 1, rpmIndex + 1), 2) * 64)
					End If
				End If
				' startIndex carries on from the fuel block without a reset, so the ignition bytes
				' follow it directly and the lambda bytes follow those.
				engineData.extraArray(startIndex) = colorByte
				startIndex = startIndex + 1
			Next 
		Next 
		
		
		' Encode the desired lambda background index array
		For loadIndex = 0 To maxLoadIndex Step 2
			For rpmIndex = 0 To maxRpmIndex Step 2
				' Fill in colorByte(s)
				colorByte = encodeColorIndex(arrayData.desiredLambda.backgroundColor(loadIndex, rpmIndex), 3)
				If loadIndex + 1 <= maxLoadIndex Then
					colorByte = CByte(colorByte + encodeColorIndex(arrayData.desiredLambda.backgroundColor(loadIndex + 1, rpmIndex), 3) * 4)
				End If
				
				If rpmIndex + 1 <= maxRpmIndex Then
					colorByte = CByte(colorByte + encodeColorIndex(arrayData.desiredLambda.backgroundColor(loadIndex, rpmIndex + 1), 3) * 16)
					If loadIndex + 1 <= maxLoadIndex Then
						colorByte = CByte(colorByte + encodeColorIndex(arrayData.desiredLambda.backgroundColor(loadIndex + 1, rpmIndex + 1), 3) * 64)
					End If
				End If
				engineData.extraArray(startIndex) = colorByte
				startIndex = startIndex + 1
			Next 'rpmIndex
		Next 'loadIndex
		
		'****************************************************************************
		'Copy other settings to extraArray
		'****************************************************************************
		
		startIndex = 507
		
		' The info text is normalised first and stored back, so arrayData.infoString shows what is
		' actually sent.
		arrayData.infoString = ConvertToDisplayableString(arrayData.infoString)
		' Encoding.Unicode is UTF-16 with two bytes per character, so the 128 bytes copied below
		' hold 64 characters. The loop needs infoStringArray to have at least 128 bytes, and
		' characters past the 64th are not sent.
		arrayData.infoStringArray = Encoding.Unicode.GetBytes(arrayData.infoString)
		
		For kk = 0 To 127
			engineData.extraArray(startIndex) = arrayData.infoStringArray(kk)
			startIndex = startIndex + 1
		Next 
		' These offsets are fixed and do not depend on the table sizes: the info text takes
		' 507..634 and the password 635..650.
		startIndex = 635
		
		For kk = 0 To 15
			' Each password byte is XORed with the matching byte of myArray. XOR undoes itself, so
			' decodeExtraArray recovers the password with the same mask.
			engineData.extraArray(startIndex) = CByte(arrayData.passwordArray(kk) Xor myArray(kk))
			startIndex = startIndex + 1
		Next 
	End Sub
    '*************************************************************************************************************
    ' Decode the extra and background color index array
    '*************************************************************************************************************

    Sub decodeExtraArray()
        ' Reverses encodeExtraArray by unpacking the three colour tables from extraArray with the
        ' fuel table's bounds. It then reads the info text and, only while the ECU is online, the
        ' password.
        Dim arrayIndex As Integer
        Dim levels As Integer
        Dim maxLoadIndex As Integer
        Dim maxRpmIndex As Integer
        Dim loadIndex As Integer
        Dim rpmIndex As Integer
        Dim nextArrayIndex As Integer
        Dim infoText As String

        maxLoadIndex = UBound(arrayData.fuel.backgroundColor, 1)
        maxRpmIndex = UBound(arrayData.fuel.backgroundColor, 2)
        '******************************************************************************************************
        '     Decode the Fuel background color array into the arrayData Structure
        '******************************************************************************************************
        For rpmIndex = 0 To maxRpmIndex
            For loadIndex = 0 To maxLoadIndex
                ' Each cell finds its shared byte from its block coordinates. With maxRpmIndex 21,
                ' load 5 and rpm 3 map to byte 1 + 2 * 11 = 23, and decodeColorIndex then picks
                ' the cell's two bits from the parity of the indexes.
                arrayIndex = rpmIndex \ 2 + (loadIndex \ 2) * (maxRpmIndex \ 2 + 1)
                arrayData.fuel.backgroundColor(loadIndex, rpmIndex) = decodeColorIndex(engineData.extraArray(arrayIndex), rpmIndex, loadIndex, 1)

            Next 'loadIndex
        Next 'rpmIndex
        '******************************************************************************************************
        '     Decode the Ignition background color array into the arrayData structure
        '******************************************************************************************************
        levels = (maxRpmIndex \ 2 + 1) * (maxLoadIndex \ 2 + 1)
        ' levels is the byte count of one packed table, so the ignition block starts at levels and
        ' the lambda block at levels * 2. This matches the contiguous layout written by
        ' encodeExtraArray.
        nextArrayIndex = levels
        For rpmIndex = 0 To maxRpmIndex
            For loadIndex = 0 To maxLoadIndex
                arrayIndex = nextArrayIndex + (rpmIndex \ 2) + ((loadIndex \ 2) * (maxRpmIndex \ 2 + 1))
                arrayData.ignition.backgroundColor(loadIndex, rpmIndex) = decodeColorIndex(engineData.extraArray(arrayIndex), rpmIndex, loadIndex, 2)

            Next 'loadIndex
        Next 'rpmIndex
        '******************************************************************************************************
        '     Decode the desiredLambda background color array into the arrayData structure
        '******************************************************************************************************
        nextArrayIndex = levels * 2
        For rpmIndex = 0 To maxRpmIndex
            For loadIndex = 0 To maxLoadIndex
                arrayIndex = nextArrayIndex + (rpmIndex \ 2) + ((loadIndex \ 2) * (maxRpmIndex \ 2 + 1))
                arrayData.desiredLambda.backgroundColor(loadIndex, rpmIndex) = decodeColorIndex(engineData.extraArray(arrayIndex), rpmIndex, loadIndex, 3)
            Next 'loadIndex
        Next 'rpmIndex
        nextArrayIndex = 507

        For arrayIndex = 0 To 127
            arrayData.infoStringArray(arrayIndex) = engineData.extraArray(arrayIndex + nextArrayIndex)
        Next
        ' A first byte of 255 is treated as no stored text and replaced by 64 spaces. Otherwise
        ' the 128 bytes are decoded as UTF-16 and normalised the same way encodeExtraArray does
        ' before sending.
        If arrayData.infoStringArray(0) = 255 Then
            infoText = New String(CChar(" "), 64)
        Else
            infoText = Encoding.Unicode.GetString(arrayData.infoStringArray)
        End If
        arrayData.infoString = ConvertToDisplayableString(infoText)
        ' The password is taken from extraArray only while ecuOnline is True; otherwise
        ' arrayData.passwordArray keeps its previous contents.
        If ecuOnline = True Then
            nextArrayIndex = 635
            For arrayIndex = 0 To 15
                arrayData.passwordArray(arrayIndex) = CByte(engineData.extraArray(arrayIndex + nextArrayIndex) Xor myArray(arrayIndex))
            Next
        End If
    End Sub
	
	''' <summary>
	''' Maps a colour to its 2-bit index by comparing it with the four marker colours of the table
	''' chosen by arrayIndex (1 fuel, 2 ignition, 3 desired lambda). A colour that matches no
	''' marker, or an unknown arrayIndex, gives 0. The loop does not stop at a match, so if two
	''' markers are equal the later index wins.
	''' </summary>
	Function encodeColorIndex(ByVal value As Color, ByVal arrayIndex As Integer) As Byte
		' arrayFuel = 1
		' arrayIgnition = 2
        ' arrayDesiredLambda = 3
		Dim kk As Integer
		
		encodeColorIndex = 0
		Select Case arrayIndex
			Case 1
				For kk = 0 To 3
					If value = FuelArrayMarkerColor(kk) Then
						encodeColorIndex = kk
					End If
				Next 
			Case 2
				For kk = 0 To 3
					If value = IgnitionArrayMarkerColor(kk) Then
						encodeColorIndex = kk
					End If
				Next 
			Case 3
				For kk = 0 To 3
					If value = DesiredLambdaArrayMarkerColor(kk) Then
						encodeColorIndex = kk
					End If
				Next 
			Case Else
				Debug.Print("encodeColorIndex Error")
		End Select
	End Function
	
	
	''' <summary>
	''' Extracts one cell's 2-bit colour index from a packed byte and returns the matching marker
	''' colour. row is the rpm index and col the load index, so an odd load selects bits 2-3 and an
	''' odd rpm bits 4-5, mirroring the multipliers 4 and 16 in encodeExtraArray.
	''' </summary>
	Function decodeColorIndex(ByVal value As Byte, ByVal row As Integer, ByVal col As Integer, ByVal arrayIndex As Integer) As Color
        Dim rowMod2, colMod2 As Byte

		Dim colorValue As Byte
		
        ' row - (row \ 2) * 2 is the parity of the index, equal to row Mod 2 for the non-negative
        ' indexes passed in.
        rowMod2 = CByte(row - (row \ 2) * 2)
        colMod2 = CByte(col - (col \ 2) * 2)
		
		
        ' Each mask isolates two bits and the division shifts them down. For value 57 with an odd
        ' col and an even row, (57 And &HC) / 4 = 2. The result is always 0 to 3, a valid marker
        ' index.
        If (rowMod2 = 0) And (colMod2 = 0) Then colorValue = value And &H3
        If (rowMod2 = 0) And (colMod2 = 1) Then colorValue = (value And &HC) / 4
        If (rowMod2 = 1) And (colMod2 = 0) Then colorValue = (value And &H30) / 16
        If (rowMod2 = 1) And (colMod2 = 1) Then colorValue = (value And &HC0) / 64
		' An unknown arrayIndex only prints a debug message and returns the default Color value.
		Select Case arrayIndex
            Case 1
                decodeColorIndex = FuelArrayMarkerColor(colorValue)
            Case 2
                decodeColorIndex = IgnitionArrayMarkerColor(colorValue)
            Case 3
                decodeColorIndex = DesiredLambdaArrayMarkerColor(colorValue)
            Case Else
                Debug.Print("DecodeColorIndex error ")
        End Select


    End Function
	
    ''' <summary>
    ''' Requests the whole ignition table and, when a reply of exactly 654 bytes arrives, fills both
    ''' the raw bytes and the converted angles. It returns False when offline, when nothing is
    ''' received (the caught receive leaves a 1-byte buffer) or when the length differs.
    ''' </summary>
    Function ReadIgnitionArray() As Boolean

        ' I2C(PE,05, 0) read Ignition Array
        Dim rxBuffer() As Byte
        Dim errBuffer(0) As Byte
        Dim sendBuffer(4) As Byte
        Dim loadIndex As Integer
        Dim rowIndex As Integer
        Dim readSuccess As Boolean

        readSuccess = False

        sendBuffer(0) = 80
        sendBuffer(1) = 69
        sendBuffer(2) = 5 ' Read Ignition
        sendBuffer(3) = 124
        sendBuffer(4) = 0
        If ecuOnline = True Then
            ' This sends directly rather than through SendUdpData, so the receive uses whatever
            ' ReceiveTimeout is currently set on receivingUdpClient.
            sendingUdpClient.Send(sendBuffer, sendBuffer.Length)
            Try
                rxBuffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                rxBuffer = errBuffer
            End Try

            If rxBuffer.Length = 654 Then

                For loadIndex = 0 To arrayData.loadPoints

                    For rowIndex = 0 To arrayData.rpmPoints
                        ' The reply is load-major, with table data starting at offset 4; with
                        ' rpmPoints 20, load 1 and rpm 3 come from byte 4 + 1 * 21 + 3 = 28. raw
                        ' and cal are indexed (rpm, load), and the loops run 0..loadPoints and
                        ' 0..rpmPoints inclusive, so those sizes must fit the reply.
                        arrayData.ignition.raw(rowIndex, loadIndex) = CByte((rxBuffer(4 + (loadIndex * (arrayData.rpmPoints + 1)) + rowIndex)))
                        arrayData.ignition.cal(rowIndex, loadIndex) = EcuUnitsToIgnitionAngle(CByte(arrayData.ignition.raw(rowIndex, loadIndex)))

                    Next rowIndex

                Next loadIndex

                readSuccess = True

            End If
        End If
        ReadIgnitionArray = readSuccess

    End Function
	
	''' <summary>
	''' Reads one reply to a hello request and classifies it. It returns 0 for a missing or wrongly
	''' sized reply, 1 or 2 for the two recognised codes in bytes 4-5, and 3 for any other 16-byte
	''' reply. It also sets the module-level address strings and hardwareId.
	''' </summary>
	Function DecodeHello() As Byte
		' return 0 = decode failed
		' return 1 = decode success
        ' return 2 = decode incomplete (first byte returned = 49)
		
		Dim response As Byte
		Dim rxBuffer() As Byte
		Dim errBuffer(0) As Byte
		
		response = 0
		Try
			' No request is sent here, so the caller must have sent the hello before calling.
			rxBuffer = receivingUdpClient.Receive(myIpEndPoint)
            If frmDebug.Visible = True Then

                frmDebug.displayReceiveBlock("Hello", rxBuffer)

            End If
		Catch
			'Trap this particular problem
			errBuffer(0) = 0
			' A failed receive becomes a single zero byte, which the length test below rejects
			' with result 0.
			rxBuffer = errBuffer
		End Try
		
		If rxBuffer.Length = 16 Then
			If rxBuffer(4) = 69 And rxBuffer(5) = 49 Then
				response = 1
			ElseIf rxBuffer(4) = 66 And rxBuffer(5) = 49 Then 
				response = 2 'Don't have an IP address yet
			Else
				response = 3 'Invalid response
			End If
			
			If response = 1 Or response = 2 Then
                ' Bytes 6-9 give the ECU IP address and bytes 10-15 the MAC. The MAC is stored
                ' once as dotted decimal and twice through hex1, with and without dashes.
                destIpAddress = CStr(rxBuffer(6)) & "." & CStr(rxBuffer(7)) & "." & CStr(rxBuffer(8)) & "." & CStr(rxBuffer(9))
				destMacAddress = CStr(rxBuffer(10)) & "." & CStr(rxBuffer(11)) & "." & CStr(rxBuffer(12)) & "." & CStr(rxBuffer(13)) & "." & CStr(rxBuffer(14)) & "." & CStr(rxBuffer(15))
                myMacAddress = hex1(rxBuffer(10)) & "-" & hex1(rxBuffer(11)) & "-" & hex1(rxBuffer(12)) & "-" & hex1(rxBuffer(13)) & "-" & hex1(rxBuffer(14)) & "-" & hex1(rxBuffer(15))
                myMacAddressNoDashes = hex1(rxBuffer(10)) & hex1(rxBuffer(11)) & hex1(rxBuffer(12)) & hex1(rxBuffer(13)) & hex1(rxBuffer(14)) & hex1(rxBuffer(15))
			Else
                ' For result 3 the address strings are reset to zero placeholders, the same as for
                ' a wrong length.
                destIpAddress = "0.0.0.0"
				destMacAddress = "00.00.00.00.00.00"
                Debug.Print("Invalid Status")
                myMacAddress = destMacAddress
                myMacAddressNoDashes = "--"
			End If
			
			
		Else
            destIpAddress = "0.0.0.0"
			destMacAddress = "00.00.00.00.00.00"
            Debug.Print("Invalid Length")
            myMacAddress = destMacAddress
            myMacAddressNoDashes = "--"
		End If
		
		' hardwareId comes from byte 3 only on result 1; every other result sets it to &HFF.
		If response = 1 Then
			hardwareId = rxBuffer(3)
		Else
			hardwareId = &HFF
		End If
		DecodeHello = response
	End Function
	
	
	''' <summary>
	''' Asks the ECU for its own IP address and the one it sees for the PC, and takes the ECU
	''' offline when the first two octets differ. Once offline, the send and write routines here
	''' stop contacting it unless overRideEcuOnlineFlag is set.
	''' </summary>
	Sub verifyIpConnection()
		Dim sendBuffer(4) As Byte
        ' These locals hide the module-level address variables, so the strings built here serve
        ' only the message.
        Dim destIpAddress As String
        Dim myipAddress As String
        Dim rxBuffer() As Byte
        Dim msg As String

        sendBuffer(0) = 80 '     P
        sendBuffer(1) = 69 '     E
        sendBuffer(2) = &H76 'v
        sendBuffer(3) = 123 '{
        sendBuffer(4) = 0

        ' Clearing pending input first keeps an older datagram from being taken as the reply.
        clearInputBuffer()
        rxBuffer = SendUdpData(sendBuffer)
        ' Bytes 4-7 are the ECU address and 8-11 the PC address, and only octets one and two are
        ' compared. Any other length, including a timeout, leaves ecuOnline unchanged.
        If rxBuffer.Length = 12 Then
            If rxBuffer(4) = rxBuffer(8) And rxBuffer(5) = rxBuffer(9) Then
                'ComputerIP and ECU IP address agree
            Else
                destIpAddress = CStr(rxBuffer(4)) & "." & CStr(rxBuffer(5)) & "." & CStr(rxBuffer(6)) & "." & CStr(rxBuffer(7))
                myipAddress = CStr(rxBuffer(8)) & "." & CStr(rxBuffer(9)) & "." & CStr(rxBuffer(10)) & "." & CStr(rxBuffer(11))
                msg = "Ethernet connection error! " & vbCrLf
                msg = msg & "ECU found at IP Address " & destIpAddress & vbCrLf
                msg = msg & "but" & vbCrLf
                msg = msg & "PC-IP Address " & myipAddress & vbCrLf
                msg = msg & "The first two numbers of the IP address and the PC-IP address must agree."
                msg = msg & vbCrLf & vbCrLf
                msg = msg & "If your connection is direct (PC <-> ECU) try a fixed IP address of 169.254.112.100" & vbCrLf & vbCrLf
                msg = msg & "If your connection is networked (PC <-> Router <-> ECU) do not used a fixed IP address" & vbCrLf & vbCrLf

                frmMain.myMsgBox(msg, myMsgBoxType.Critical)
                ecuOnline = False
            End If
        Else
            ' ip address not verified, but don't declare error
        End If
    End Sub
	
	Private Function checkIp(ByVal str1 As Object, ByVal str2 As Object) As Boolean
		Dim pos1, pos2, pos3, pos4 As Integer
		Dim num1, num2 As String
		checkIp = True
		If str1 = "" Or str2 = "" Then
			checkIp = False
		Else
			pos1 = InStr(CStr(str1), ".")
			pos2 = InStr(CStr(str2), ".")
			If pos1 = 0 Or pos2 = 0 Then
				checkIp = False
			Else
				num1 = CStr(CByte(Mid(CStr(str1), 1, pos1)))
				num2 = CStr(CByte(Mid(CStr(str2), 1, pos2)))
				If num1 <> num2 Then
					checkIp = False
				Else
					pos3 = InStr(pos1 + 1, CStr(str1), ".")
					pos4 = InStr(pos2 + 1, CStr(str2), ".")
					num1 = CStr(CByte(Mid(CStr(str1), pos1 + 1, pos3 - pos1 - 1)))
					num2 = CStr(CByte(Mid(CStr(str2), pos2 + 1, pos4 - pos2 - 1)))
					If num1 <> num2 Then
						checkIp = False
					End If
				End If
			End If
        End If
    End Function

    ''' <summary>
    ''' Sends a rectangular block of the fuel table to the ECU and reports whether it answered OK.
    ''' When offline it sends nothing and returns True without setting dataChangedFlag.
    ''' </summary>
    Function WriteFuelArray(ByVal minRow As Integer, ByVal maxRow As Integer, ByVal minCol As Integer, ByVal maxCol As Integer) As Boolean

        ' Write block from maxRow minRow maxCol minCol
        ' I2C(PE,14, maxRow, maxCol, minRow, minCol, ...)
        Dim loc As Integer
        Dim numBytes As UShort
        Dim sendBuffer() As Byte
        Dim rxBuffer() As Byte
        Dim rowIndex As Integer
        Dim colIndex As Integer
        Dim writeSuccess As Boolean

        If ecuOnline = True Then
            dataChangedFlag = True

            ' numBytes counts the cells plus the four bound bytes, and the buffer adds six header
            ' bytes. Rows 2..3 and cols 0..4 give 2 * 5 + 4 = 14, a 20-byte buffer with cells at
            ' 10..19.
            numBytes = CType((maxRow - minRow + 1) * (maxCol - minCol + 1) + 4, UShort)
            ReDim sendBuffer(numBytes + 5)

            writeSuccess = False
            sendBuffer(0) = 80
            sendBuffer(1) = 69
            sendBuffer(2) = 20 ' Write FuelArray
            sendBuffer(3) = 124 '|
            sendBuffer(4) = HighByteUI(numBytes)
            sendBuffer(5) = LowByteUI(numBytes)
            ' Bounds go out as single bytes in the order minRow, maxRow, minCol, maxCol. A bound
            ' outside 0..255 makes CByte throw an OverflowException.
            sendBuffer(6) = CByte(minRow)
            sendBuffer(7) = CByte(maxRow)
            sendBuffer(8) = CByte(minCol)
            sendBuffer(9) = CByte(maxCol)
            loc = 10

            ' Cells are sent row by row with columns varying fastest. raw is indexed (column,
            ' row), so a row here is the table's second index.
            For rowIndex = minRow To maxRow
                For colIndex = minCol To maxCol
                    sendBuffer(loc) = CByte(arrayData.fuel.raw(colIndex, rowIndex))
                    loc = loc + 1
                Next 'colIndex
            Next 'rowIndex
            rxBuffer = SendUdpData(sendBuffer)
            ' Success needs the exact OK reply checked by CheckForOK; a timeout or any other reply
            ' gives False.
            writeSuccess = CheckForOK(rxBuffer)
        Else
            writeSuccess = True
        End If

        WriteFuelArray = writeSuccess

    End Function
	
	''' <summary>
	''' Uses the same framing, block order and offline behaviour as WriteFuelArray, with command
	''' byte 22 and the desired-lambda raw table as the source.
	''' </summary>
	Function WriteDesiredLambdaArray(ByVal minRow As Integer, ByVal maxRow As Integer, ByVal minCol As Integer, ByVal maxCol As Integer) As Boolean
        'write block from maxRow minRow maxCol minCol
        'I2C(PE,16, maxRow, maxCol, minRow, minCol, ...)
        Dim loc As Integer
        Dim numBytes As UShort
        Dim sendBuffer() As Byte
        Dim rxBuffer() As Byte
        Dim rowIndex As Integer
        Dim colIndex As Integer
        Dim writeSuccess As Boolean
        If ecuOnline = True Then
            dataChangedFlag = True

            numBytes = CType((maxRow - minRow + 1) * (maxCol - minCol + 1) + 4, UShort)
            ReDim sendBuffer(numBytes + 5)
            writeSuccess = False
            sendBuffer(0) = 80
            sendBuffer(1) = 69
            sendBuffer(2) = 22 ' Write Desired Lambda Array
            sendBuffer(3) = 124 '|
            sendBuffer(4) = HighByteUI(numBytes)
            sendBuffer(5) = LowByteUI(numBytes)
            sendBuffer(6) = CByte(minRow)
            sendBuffer(7) = CByte(maxRow)
            sendBuffer(8) = CByte(minCol)
            sendBuffer(9) = CByte(maxCol)
            loc = 10
            For rowIndex = minRow To maxRow
                For colIndex = minCol To maxCol
                    sendBuffer(loc) = CByte(arrayData.desiredLambda.raw(colIndex, rowIndex))
                    loc = loc + 1
                Next 'colIndex
            Next 'rowIndex

            rxBuffer = SendUdpData(sendBuffer)
            writeSuccess = CheckForOK(rxBuffer)
        Else
            writeSuccess = True
        End If
        WriteDesiredLambdaArray = writeSuccess
    End Function

	''' <summary>
	''' Re-encodes the whole extraArray from arrayData and sends the bytes minIndex..maxindex. The
	''' encoding runs even when offline, so extraArray is refreshed either way.
	''' </summary>
	Function WriteExtraArray(ByVal minIndex As Integer, ByVal maxindex As Integer) As Boolean
		Dim loc As Integer
		Dim numBytes As UShort
		Dim sendBuffer() As Byte
		Dim rxBuffer() As Byte
		Dim arrayIndex As Integer
		Dim writeSuccess As Boolean
		
		encodeExtraArray()
		
		If ecuOnline = True Then
			dataChangedFlag = True
			
			' Sending the password bytes 635..650 gives numBytes 16 + 4 = 20 and a 26-byte buffer.
			numBytes = CType(maxindex - minIndex + 1 + 4, UShort)
			ReDim sendBuffer(numBytes + 5)
			writeSuccess = False
			sendBuffer(0) = 80
			sendBuffer(1) = 69
			sendBuffer(2) = 23 ' Write extraArray
			sendBuffer(3) = 124 '|
			sendBuffer(4) = HighByteUI(numBytes)
			sendBuffer(5) = LowByteUI(numBytes)
			' Unlike the table writes, the start and end indexes go out as two bytes each via
			' HighByteUI and LowByteUI, since extraArray offsets exceed 255.
			sendBuffer(6) = HighByteUI(CType(minIndex, UShort))
			sendBuffer(7) = LowByteUI(CType(minIndex, UShort))
			sendBuffer(8) = HighByteUI(CType(maxindex, UShort))
			sendBuffer(9) = LowByteUI(CType(maxindex, UShort))
			loc = 10
			For arrayIndex = minIndex To maxindex
				sendBuffer(loc) = CByte(engineData.extraArray(arrayIndex))
				loc = loc + 1
			Next 
			
			rxBuffer = SendUdpData(sendBuffer)
			writeSuccess = CheckForOK(rxBuffer)
		Else
			writeSuccess = True
		End If
		WriteExtraArray = writeSuccess
	End Function
	
    ''' <summary>
    ''' Uses the same framing, block order and offline behaviour as WriteFuelArray, with command
    ''' byte 21 and the ignition raw table as the source.
    ''' </summary>
    Function WriteIgnitionArray(ByVal minRow As Integer, ByVal maxRow As Integer, ByVal minCol As Integer, ByVal maxCol As Integer) As Boolean

        ' Write block from maxRow minRow maxCol minCol
        ' I2C(PE,15, maxRow, maxCol, minRow, minCol, ...)
        Dim loc As Integer
        Dim numBytes As UShort
        Dim sendBuffer() As Byte
        Dim rxBuffer() As Byte
        Dim rowIndex As Integer
        Dim colIndex As Integer
        Dim writeSuccess As Boolean

        If ecuOnline = True Then
            dataChangedFlag = True

            numBytes = CType((maxRow - minRow + 1) * (maxCol - minCol + 1) + 4, UShort)
            ReDim sendBuffer(numBytes + 5)
            writeSuccess = False
            sendBuffer(0) = 80
            sendBuffer(1) = 69
            sendBuffer(2) = 21 ' Write Ignition
            sendBuffer(3) = 124 '|
            sendBuffer(4) = HighByteUI(numBytes)
            sendBuffer(5) = LowByteUI(numBytes)
            sendBuffer(6) = CByte(minRow)
            sendBuffer(7) = CByte(maxRow)
            sendBuffer(8) = CByte(minCol)
            sendBuffer(9) = CByte(maxCol)
            loc = 10

            For rowIndex = minRow To maxRow
                For colIndex = minCol To maxCol
                    sendBuffer(loc) = CByte(arrayData.ignition.raw(colIndex, rowIndex))
                    loc = loc + 1
                Next 'colIndex
            Next 'rowIndex
            rxBuffer = SendUdpData(sendBuffer)
            writeSuccess = CheckForOK(rxBuffer)

        Else ' ecuOnline = False
            writeSuccess = True
        End If
        WriteIgnitionArray = writeSuccess

    End Function

    ''' <summary>
    ''' Accepts only a 6-byte reply whose bytes 4 and 5 are both 90; the first four bytes are not
    ''' checked. The 1-byte error buffer from SendUdpData therefore always fails.
    ''' </summary>
    Function CheckForOK(ByRef buffer() As Byte) As Boolean
        'I2C(FF) return OK
        'If the return buffer is OK return true otherwise return false
        'The OK return buffer looks like
        '   buffer(0) = 80 - P
        '   buffer(1) = 69 - E
        '   buffer(2) = 255 - FF
        '   buffer(3) = 124 - |

        Dim response As Boolean
        response = False

        If buffer.Length = 6 Then
            If buffer(4) = 90 And buffer(5) = 90 Then
                response = True
            End If
        End If
        CheckForOK = response
    End Function
	
    ''' <summary>
    ''' Sends one datagram and waits for one reply. It returns a 1-byte zero buffer when offline or
    ''' when nothing arrives in time, so callers tell failure apart by the length.
    ''' </summary>
    Public Function SendUdpData(ByRef sendBuffer() As Byte, Optional ByVal waitTimeout As Integer = -1) As Byte()

        Dim errBuffer(0) As Byte
        Dim rxBuffer() As Byte
        ' Without an explicit timeout the shared ethernetTimeOutValue is used, first raised to at
        ' least 500, and the raised value is kept for later calls. An explicit waitTimeout is used
        ' as given.
        If waitTimeout = -1 Then
            If ethernetTimeOutValue < 500 Then
                ethernetTimeOutValue = 500
            End If
            waitTimeout = ethernetTimeOutValue
            'set value if not explicitly set
        End If


        ' overRideEcuOnlineFlag lets this send even while ecuOnline is False.
        If ecuOnline = True Or overRideEcuOnlineFlag = True Then
            sendingUdpClient.Send(sendBuffer, sendBuffer.Length)
            If frmDebug.Visible = True Then
                frmDebug.displaySendBlock("SendUdpData", sendBuffer)
            End If

            ' Socket.ReceiveTimeout is in milliseconds. When it expires Receive throws, and the
            ' Catch turns that into the error buffer.
            receivingUdpClient.Client.ReceiveTimeout = waitTimeout

            Try
                rxBuffer = receivingUdpClient.Receive(myIpEndPoint)

                If frmDebug.Visible = True Then
                    frmDebug.displayReceiveBlock("SendUpdData", rxBuffer)
                End If


            Catch
                'if there is not data return an error buffer
                rxBuffer = errBuffer
            End Try


            ' Restoring the shared value means an explicit timeout affects only this call. Later
            ' receives outside this function, such as in ReadIgnitionArray, see
            ' ethernetTimeOutValue again.
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            'reset back to default value

        Else
            'if ECU is not on-line return an error buffer
            rxBuffer = errBuffer
        End If

        SendUdpData = rxBuffer

    End Function

End Module
