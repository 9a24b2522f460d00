Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet

    ''' <summary>
    ''' Requests the digital-input fuel and ignition compensation from the ECU and fills engineData.
    ''' Returns True only for a 60-byte reply. Returns False when offline or when no reply arrives.
    ''' </summary>
    Public Function ReadDigitalInputComp() As Boolean
        ' Send out UDP packets to the ECU
        Dim receoveBytes() As Byte
        Dim dummyReceive(0) As Byte
        Dim sendBytes(5) As Byte

        ' This function send data to the ECU
        ' Say yes, if all the data is sent succussfully
        ReadDigitalInputComp = False
        ' Bytes 0, 1 and 3 are the same in every request in this module. Byte 2 selects the
        ' command, and bytes 4-5 carry a length.
        sendBytes(0) = &H50
        sendBytes(1) = &H45
        sendBytes(2) = &H4E
        sendBytes(3) = &H7C
        sendBytes(4) = &H0
        sendBytes(5) = &H0
        If ecuOnline = True Then
            ' Send the data to the ECU
            sendingUdpClient.Send(sendBytes, sendBytes.Length)
            ' A receive failure or timeout becomes a one-byte reply, so the length check below
            ' fails and the result stays False.
            Try
                receoveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receoveBytes = dummyReceive
            End Try
            Dim byteIndex As Integer
            Dim i As Integer
            Dim j As Integer
            ' Reply data starts at offset 5. The fuel block takes 3 flag bytes plus 7 two-byte
            ' values (17 bytes, offsets 5-21). The ignition block follows at 22-38, and bytes
            ' 39-59 are ignored.
            byteIndex = 5
            ' Process the incoming data
            If (receoveBytes.Length = 60) Then
                ReadDigitalInputComp = True
                With engineData
                    ' Fuel Angle Compensation
                    .digitalInputFuelCompEnable = receoveBytes(byteIndex)
                    .digitalInputFuelCompFilter = receoveBytes(byteIndex + 1)
                    .digitalInputFuelCompInvertFlag = receoveBytes(byteIndex + 2)
                    j = byteIndex + 3
                    For i = 0 To 6
                        ' CShort throws OverflowException if the combined value is outside
                        ' -32768..32767.
                        .digitalInputFuelComp(i) = CShort(SignedIntConversion(receoveBytes(j), receoveBytes(j + 1)))
                        j = j + 2
                    Next 'i

                    ' Ignition Angle Compensation
                    byteIndex = j
                    .digitalInputIgnCompEnable = receoveBytes(byteIndex)
                    .digitalInputIgnCompFilter = receoveBytes(byteIndex + 1)
                    .digitalInputIgnCompInvertFlag = receoveBytes(byteIndex + 2)
                    j = byteIndex + 3
                    For i = 0 To 6
                        .digitalInputIgnComp(i) = CShort(SignedIntConversion(receoveBytes(j), receoveBytes(j + 1)))
                        j = j + 2
                    Next 'i
                End With
            End If 'If (receoveBytes.Length = 60)
            ' IMPORTANT: catch the exception if no ECU is available on the LAN

        End If
    End Function

    ''' <summary>
    ''' Asks the ECU to prime the fuel pump. Returns True only when CheckForOK accepts the reply.
    ''' Returns False when offline.
    ''' </summary>
    Public Function primeEngine() As Boolean
        ' Send out UDP packets to the ECU
        ' to ECU to prime the fuel pump
        Dim sendBytes(5) As Byte
        Dim receoveBytes() As Byte

        ' This function send data to the ECU
        ' Say yes, if all the data is sent succussfully
        primeEngine = False
        sendBytes(0) = &H50
        sendBytes(1) = &H45
        sendBytes(2) = &H36
        sendBytes(3) = &H7C
        sendBytes(4) = &H0
        sendBytes(5) = &H0
        If ecuOnline = True Then
            ' Send the data to the ECU
            receoveBytes = SendUdpData(sendBytes, -1)
            primeEngine = CheckForOK(receoveBytes)
        End If
    End Function

    ''' <summary>
    ''' Sends the oil injection settings to the ECU. Offline it returns True without sending, unlike
    ''' the read functions, which return False.
    ''' </summary>
    Public Function WriteOilInjection() As Boolean
        ' Send Out UDP Packets

        Dim receiveBytes() As Byte
        Dim index As Integer
        Dim byteIndex As Integer
        Dim txSize As UShort


        If ecuOnline = False Then
            WriteOilInjection = True
            Exit Function
        End If
        ' Set before sending, so it is True whether or not the ECU accepts the data.
        dataChangedFlag = True
        txSize = 100
        ' The upper bound is 106, so the array holds 107 bytes. Bytes 4-5 declare 100, high byte
        ' first (0x00, 0x64). Bytes not written below stay zero.
        Dim cmd(txSize + 6) As Byte
        cmd(0) = &H50
        cmd(1) = &H45
        cmd(2) = &H83
        cmd(3) = &H7C
        cmd(4) = HighByteUI(txSize)
        cmd(5) = LowByteUI(txSize)
        With engineData
            byteIndex = 6
            cmd(byteIndex) = .oilInjectionEnable
            cmd(byteIndex + 1) = .oilInjectionChannel
            cmd(byteIndex + 2) = HighByteSI(.oilInjectionPulseWidth)
            cmd(byteIndex + 3) = LowbyteSI(.oilInjectionPulseWidth)

            byteIndex += 4
            ' Each entry takes 4 bytes from offset 10. At most 24 entries fit (10 + 4*24 = 106).
            ' oilInjectionPulseArray must be at least as long as oilInjectionRpmArray.
            For index = 0 To UBound(.oilInjectionRpmArray)
                cmd(byteIndex) = HighByteSI(.oilInjectionPulseArray(index))
                cmd(byteIndex + 1) = LowbyteSI(.oilInjectionPulseArray(index))
                cmd(byteIndex + 2) = HighByteSI(.oilInjectionRpmArray(index))
                cmd(byteIndex + 3) = LowbyteSI(.oilInjectionRpmArray(index))

                byteIndex += 4
            Next
        End With

        receiveBytes = SendUdpData(cmd, -1)
        WriteOilInjection = (CheckForOK(receiveBytes))
    End Function
    ''' <summary>
    ''' Reads the oil injection settings. Returns True only for a 100-byte reply that was fully
    ''' parsed.
    ''' </summary>
    Public Function ReadOilInjection() As Boolean
        ' tx command to request queue begin and queue end
        Dim index As Integer
        Dim byteIndex As Integer

        Dim cmd(5) As Byte
        Dim receiveBytes() As Byte
        Dim dummyReceive(0) As Byte

        ReadOilInjection = False

        cmd(0) = &H50
        cmd(1) = &H45
        cmd(2) = &H82
        cmd(3) = &H7C
        cmd(4) = &H0
        ' Unlike the other requests, this length field is 1, not 0.
        cmd(5) = &H1

        If ecuOnline Then
            ' Send the data to the ECU
            sendingUdpClient.Send(cmd, cmd.Length)
            ' A failed or timed-out receive becomes a one-byte reply, so nothing is parsed.
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receiveBytes = dummyReceive
            End Try
            ' Process the incoming data
            If receiveBytes.Length = 100 Then
                byteIndex = 5
                With engineData
                    .oilInjectionEnable = receiveBytes(byteIndex)
                    .oilInjectionChannel = receiveBytes(byteIndex + 1)
                    .oilInjectionPulseWidth = CShort(SignedIntConversion(receiveBytes(byteIndex + 2), receiveBytes(byteIndex + 3)))
                    ' Offsets 5-8 hold enable, channel and pulse width. Then 17 entries of 4 bytes
                    ' follow, pulse then rpm (offsets 9-76), in the same order WriteOilInjection
                    ' sends them.
                    byteIndex = 9
                    For index = 0 To 16
                        .oilInjectionPulseArray(index) = CShort(SignedIntConversion(receiveBytes(byteIndex), receiveBytes(byteIndex + 1)))
                        .oilInjectionRpmArray(index) = CShort(SignedIntConversion(receiveBytes(byteIndex + 2), receiveBytes(byteIndex + 3)))
                        byteIndex += 4
                    Next
                End With
                ReadOilInjection = True
            End If
            ' IMPORTANT: catch the exception if no ECU is available on the LAN
        End If
    End Function

End Module
