' Drives a serial bootloader link: it configures the port, then turns each bootloader command into
' a byte frame, sends it and checks the reply. TransferData builds the frame from a fixed command
' byte sequence. For the write commands it adds a 16-bit page number, a slice of the caller's data
' and a CRC16-CCITT, then passes the frame to TransferRawPacket inside a retry loop. Each command
' sets its own timeout before sending, and the previous timeout is restored afterwards. Attempt
' text and progress go to optional callbacks given to the constructor, and diagnostics go to the
' shared Communication logging helpers under one tag.
Imports Lipowsky.LIN.Devices
Imports System.Threading.Thread
Imports LOGIClinkAPINet

Namespace GarroVik.Communication
    ''' <summary>
    ''' Bootloader driver that builds command frames and sends them over an IPortWrapper supplied by
    ''' the caller, relying on the base class for raw transfer, timeouts and CRC calculation.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class LDBootloader
        Inherits UnknownLDBootloader

        ''' <summary>
        ''' Tag passed with every debug and trace message from this class, so its output can be told
        ''' apart in the shared log.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "LDBOOTLOADER"

        ''' <summary>
        ''' The logging helpers below only add the class tag and forward to the matching
        ''' Communication overload.
        ''' </summary>
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Int32, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Int32, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Int32, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub
        Private Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub
        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub
        Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

        ''' <summary>
        ''' Leaves the info and percentage callbacks unset; TransferData checks the info callback
        ''' for Nothing before reporting retry attempts.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            Serial = oSerialInterfaceInstance
        End Sub

        ''' <summary>
        ''' Stores the port plus callbacks for status text and percentage progress, so a UI can
        ''' follow long transfers.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, dInfoUpdate As System.Action(Of String), dPercentageUpdate As System.Action(Of Integer))
            Serial = oSerialInterfaceInstance
            InfoUpdateDelegate = dInfoUpdate
            PercentageUpdate = dPercentageUpdate
        End Sub

        ''' <summary>
        ''' Reports one fixed bootloader class for every instance, whatever device is actually
        ''' attached.
        ''' </summary>
        Public Overrides Function GetDeviceType() As Communication.EnumBootloaderClass
            Return Communication.EnumBootloaderClass.LD__R8C_STM32_FM4_STM8
        End Function

        ''' <summary>
        ''' Sets the port to 115200 baud, 8 data bits, no parity, one stop bit, using the read and
        ''' write timeouts kept in the base fields. Any exception from the port becomes a
        ''' CMD_EXEC_VALIDATE_MODULE error that carries the exception. Otherwise the result uses the
        ''' UNKNOWN code, which this class also returns from TransferData when a transfer succeeds.
        ''' </summary>
        Protected Overrides Function InitSerialInterface() As Communication.SCommunicationError
            Try
                With Serial
                    ' Stale bytes are dropped in both directions so the first reply after setup is
                    ' not mixed with leftovers from an earlier session.
                    .DiscardOutBuffer()
                    .DiscardInBuffer()

                    ' Disable DTR, because if enabled, it will reset STM32-based devices.
                    .DtrEnable = False
                    .BaudRate = CInt(115200)
                    .Parity = SerialPortWrapper.EParity.None
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One

                    .ReadTimeout = iTimeoutRead
                    .WriteTimeout = iTimeoutWrite
                End With
            Catch oEx As Exception
                ShowVerboseDebugMessage(oEx, "InitSerialInterface()", -1, False)
                Return New Communication.SCommunicationError(ECommunicationError.CMD_EXEC_VALIDATE_MODULE, oEx)
            End Try
            Return New Communication.SCommunicationError(ECommunicationError.UNKNOWN)
        End Function

        'LD08-01 Command set will support variable length data. So there is no need to differentiate from data bytes/eleements.
        'Variable isDataTransfer is replaced by iDataOffsetToSend, iDataPageSizeOrDataBytesToSend and iDataPageNumToSend 
        Friend Overrides Function TransferData(ByVal oBootloaderCommand As UnknownLDBootloader.enBootloaderCommands, ByRef aDataToSend() As Byte, ByVal iDataOffsetToSend As Int32, ByVal iDataPageSizeOrDataBytesToSend As Int32, ByVal iDataPageNumToSend As Int32, ByVal oEndian As IBootloader.enEndian, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Int32) As Communication.SCommunicationError
            Dim iDataBytesReceived As Int32
            Dim oSCommunicationError As New Communication.SCommunicationError(ECommunicationError.UNKNOWN)
            Dim aTransmitData, aReceivedData As Byte()
            Dim bTransmitError As Boolean = False
            Dim bCommandProcessError As Boolean = False
            Dim iRetryCounter As Int32
            Dim iDataBytesToSend, iDataBytesReceivedFilled As Int32
            Dim aTransmitDataCRCCommandName(), aTransmitDataCRCDataByteAndChecksum(), aTransmitDataCRCDestinationAndMessagePayload() As Byte
            Dim iDataLengthCRCCommandName, iDataLengthCRCDataByteAndChecksum As Int32
            Dim aWordStartAddress, aTransmitDataCRC, aCRC16 As Byte()
            Dim iIndx As Int32

            iDataBytesToSend = iDataPageSizeOrDataBytesToSend

            ' A zero or negative reply length means no reply is expected; the retry loop then
            ' returns after the first send.
            If iDataBytesToReceive <= 0 Then
                iDataBytesReceivedFilled = 0
                aReceivedData = Nothing
            Else
                iDataBytesReceivedFilled = iDataBytesToReceive
                aReceivedData = New Byte((iDataBytesReceivedFilled - 1)) {}
            End If

            iDataLengthCRCCommandName = 2
            iDataLengthCRCDataByteAndChecksum = 2


            ' Sizes the frame. The info and ready commands are only their command bytes; the three
            ' write commands add 2 bytes of page number and 2 bytes of CRC around the payload. Any
            ' other command is rejected before anything is sent.
            Select Case oBootloaderCommand
                Case UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_INFO
                    iDataBytesToSend = CMD_BOOTLOADER_INFO.Length
                Case UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                    iDataBytesToSend = CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + iDataLengthCRCCommandName + iDataBytesToSend + iDataLengthCRCDataByteAndChecksum
                Case UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                    iDataBytesToSend = CMD_BOOTLOADER_WRITE_PAGE.Length + iDataLengthCRCCommandName + iDataBytesToSend + iDataLengthCRCDataByteAndChecksum
                Case UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    iDataBytesToSend = CMD_BOOTLOADER_WRITE_APP_HEADER.Length + iDataLengthCRCCommandName + iDataBytesToSend + iDataLengthCRCDataByteAndChecksum
                Case UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_READY
                    iDataBytesToSend = CMD_BOOTLOADER_READY.Length
                Case Else
                    Return New SCommunicationError(ECommunicationError.IO_FWD_COMMAND_CODE_INVALID)
            End Select
            aTransmitData = New Byte((iDataBytesToSend - 1)) {}

            ' The offset must be a whole multiple of the page size: with 256-byte pages, offset
            ' 512 passes and 300 is rejected. A size of zero skips the check, which also avoids an
            ' integer Mod by zero.
            If (iDataPageSizeOrDataBytesToSend > 0) AndAlso (iDataOffsetToSend Mod iDataPageSizeOrDataBytesToSend <> 0) Then
                Return New SCommunicationError(ECommunicationError.IO_FWD_PAGE_NUMBER_INVALID_FOR_SELECTED_MEMORY_SECTION)
            End If

            aTransmitDataCRCDataByteAndChecksum = New Byte(1) {}
            aTransmitDataCRC = New Byte(1) {}

            Select Case oBootloaderCommand
                Case UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, _
                    UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, _
                    UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    ' The page number, not a byte address, is packed into 16 bits; GetBytes
                    ' returns it in host byte order.
                    aWordStartAddress = BitConverter.GetBytes(CUShort(iDataPageNumToSend))
                    aTransmitDataCRCCommandName = New Byte((aWordStartAddress.Length - 1)) {}
                    aTransmitDataCRCDataByteAndChecksum = New Byte((aWordStartAddress.Length - 1)) {}
                    ' Whatever the host order, the loop leaves aTransmitDataCRCDataByteAndChecksum
                    ' high byte first and aTransmitDataCRCCommandName low byte first. Page 5 gives
                    ' {&H00, &H05} and {&H05, &H00}.
                    For iIndx = 0 To (aWordStartAddress.Length - 1)
                        If BitConverter.IsLittleEndian Then
                            aTransmitDataCRCDataByteAndChecksum(aTransmitDataCRCDataByteAndChecksum.Length - 1 - iIndx) = aWordStartAddress(iIndx)
                            aTransmitDataCRCCommandName(iIndx) = aWordStartAddress(iIndx)
                        Else
                            aTransmitDataCRCCommandName(aTransmitDataCRCCommandName.Length - 1 - iIndx) = aWordStartAddress(iIndx)
                            aTransmitDataCRCDataByteAndChecksum(iIndx) = aWordStartAddress(iIndx)
                        End If
                    Next
                    ' The CRC input is the 2-byte page number followed by the payload, so a
                    ' 256-byte page gives a 258-byte buffer.
                    aTransmitDataCRCDestinationAndMessagePayload = New Byte((aTransmitDataCRCCommandName.Length + iDataPageSizeOrDataBytesToSend - 1)) {}
                    ' oEndian only picks the page-number byte order inside the CRC input;
                    ' BigEndian uses the high-byte-first copy, while UNKNOWN and LittleEndian use
                    ' the low-byte-first copy. The frame itself always carries the high-byte-first
                    ' copy.
                    Select Case oEndian
                        Case IBootloader.enEndian.BigEndian
                            Array.Copy(aTransmitDataCRCDataByteAndChecksum, 0, aTransmitDataCRCDestinationAndMessagePayload, 0, aTransmitDataCRCDataByteAndChecksum.Length)
                        Case IBootloader.enEndian.UNKNOWN, IBootloader.enEndian.LittleEndian
                            Array.Copy(aTransmitDataCRCCommandName, 0, aTransmitDataCRCDestinationAndMessagePayload, 0, aTransmitDataCRCCommandName.Length)
                        Case Else
                            'Never reached
                    End Select
                    Array.Copy(aDataToSend, iDataOffsetToSend, aTransmitDataCRCDestinationAndMessagePayload, aTransmitDataCRCCommandName.Length, iDataPageSizeOrDataBytesToSend)
                    ' CRC16-CCITT over the whole CRC input, starting from &HFFFF.
                    aCRC16 = System.BitConverter.GetBytes(CUShort(CalculateChecksumCRC16CCITT(aTransmitDataCRCDestinationAndMessagePayload, 0, aTransmitDataCRCDestinationAndMessagePayload.Length, &HFFFFUS)))
                    aTransmitDataCRC = New Byte((aCRC16.Length - 1)) {}
                    ' On a little-endian host the two CRC bytes are reversed, so the checksum goes
                    ' out high byte first.
                    If System.BitConverter.IsLittleEndian Then
                        For iIndx = 0 To aCRC16.Length - 1
                            aTransmitDataCRC(aTransmitDataCRC.Length - 1 - iIndx) = aCRC16(iIndx)
                        Next
                    End If
                Case Else
                    'Do nothing
            End Select

            ' Copies the command bytes and, for write commands, the page number, payload and CRC
            ' into their frame positions. It also picks the per-command timeout, which
            ' RestoreTimeout undoes on every later exit path.
            Select Case oBootloaderCommand
                Case UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_INFO
                    Array.Copy(CMD_BOOTLOADER_INFO, 0, aTransmitData, 0, iDataBytesToSend)
                    SetTimeout(CMDBL_BLINF_Timeout)
                Case UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                    Array.Copy(CMD_BOOTLOADER_WRITE_RESET_VECTOR, 0, aTransmitData, 0, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length)
                    Array.Copy(aTransmitDataCRCDataByteAndChecksum, 0, aTransmitData, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length, aTransmitDataCRCDataByteAndChecksum.Length)
                    Array.Copy(aDataToSend, iDataOffsetToSend, aTransmitData, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + aTransmitDataCRCDataByteAndChecksum.Length, iDataPageSizeOrDataBytesToSend)
                    Array.Copy(aTransmitDataCRC, 0, aTransmitData, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + aTransmitDataCRCDataByteAndChecksum.Length + iDataPageSizeOrDataBytesToSend, aTransmitDataCRC.Length)
                    SetTimeout(CMDBL_WRITE_RESETV_Timeout)
                Case UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                    Array.Copy(CMD_BOOTLOADER_WRITE_PAGE, 0, aTransmitData, 0, CMD_BOOTLOADER_WRITE_PAGE.Length)
                    Array.Copy(aTransmitDataCRCDataByteAndChecksum, 0, aTransmitData, CMD_BOOTLOADER_WRITE_PAGE.Length, aTransmitDataCRCDataByteAndChecksum.Length)
                    Array.Copy(aDataToSend, iDataOffsetToSend, aTransmitData, CMD_BOOTLOADER_WRITE_PAGE.Length + aTransmitDataCRCDataByteAndChecksum.Length, iDataPageSizeOrDataBytesToSend)
                    Array.Copy(aTransmitDataCRC, 0, aTransmitData, CMD_BOOTLOADER_WRITE_PAGE.Length + aTransmitDataCRCDataByteAndChecksum.Length + iDataPageSizeOrDataBytesToSend, aTransmitDataCRC.Length)
                    SetTimeout(CMDBL_WRITEFLASHPAGE_Timeout)
                Case UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    Array.Copy(CMD_BOOTLOADER_WRITE_APP_HEADER, 0, aTransmitData, 0, CMD_BOOTLOADER_WRITE_APP_HEADER.Length)
                    Array.Copy(aTransmitDataCRCDataByteAndChecksum, 0, aTransmitData, CMD_BOOTLOADER_WRITE_APP_HEADER.Length, aTransmitDataCRCDataByteAndChecksum.Length)
                    Array.Copy(aDataToSend, iDataOffsetToSend, aTransmitData, CMD_BOOTLOADER_WRITE_APP_HEADER.Length + aTransmitDataCRCDataByteAndChecksum.Length, iDataPageSizeOrDataBytesToSend)
                    Array.Copy(aTransmitDataCRC, 0, aTransmitData, CMD_BOOTLOADER_WRITE_APP_HEADER.Length + aTransmitDataCRCDataByteAndChecksum.Length + iDataPageSizeOrDataBytesToSend, aTransmitDataCRC.Length)
                    SetTimeout(CMDBL_WRITEFLASHPAGE_Timeout)
                Case UnknownLDBootloader.enBootloaderCommands.CMD_BOOTLOADER_READY
                    Array.Copy(CMD_BOOTLOADER_READY, 0, aTransmitData, 0, iDataBytesToSend)
                    SetTimeout(CMDBL_COMMAND_READY_Timeout)
                Case Else
                    Return New SCommunicationError(ECommunicationError.IO_FWD_COMMAND_CODE_INVALID)
            End Select

            ' Lets the UI process pending messages before a transfer that may block for the whole
            ' command timeout.
            Application.DoEvents()

            ' Runs iTransferRetriesData + 1 attempts in total, with a 50 ms pause before each
            ' repeat; the receive buffer is reused across attempts.
            For iRetryCounter = 0 To iTransferRetriesData
                If iRetryCounter > 0 Then
                    Global.System.Threading.Thread.Sleep(50)
                End If
                oSCommunicationError = TransferRawPacket(aTransmitData, aTransmitData.Length, aReceivedData, iDataBytesReceivedFilled)
                ' TransferRawPacket reports how many reply bytes arrived in
                ' AffectedDataBytesOrElements; this count decides success below.
                iDataBytesReceived = oSCommunicationError.AffectedDataBytesOrElements
                Application.DoEvents()

                ' Only repeats are reported, numbered from 1, so the second attempt shows
                ' "Attempt: 2".
                If (InfoUpdateDelegate IsNot Nothing) And (iRetryCounter > 0) Then DoInvokeInfoUpdate("  Attempt: " & CStr(iRetryCounter + 1))
                ' When no reply is expected, the raw result is returned as is, error or not, with
                ' no retry.
                If (iDataBytesReceivedFilled = 0) Then
                    RestoreTimeout()
                    Return oSCommunicationError
                End If

                ' An attempt counts as delivered only with no transport error and a reply of
                ' exactly the requested length. The reply is then checked for a bootloader error
                ' message and copied to the caller. A short reply without an error flag is
                ' retried.
                If (Not oSCommunicationError.IsError) AndAlso (iDataBytesReceived = iDataBytesReceivedFilled) Then
                    bTransmitError = False
                    bCommandProcessError = CheckBootloaderCommandResultForErrorMessage(aReceivedData)
                    Array.Copy(aReceivedData, 0, aDataToReceive, 0, iDataBytesReceived)
                    Exit For
                Else
                    bTransmitError = True
                End If
            Next

            ' The result is decided in this order: a transport error from the last attempt, then a
            ' bootloader error reply (returned with the reply bytes), then a reply that never
            ' reached full length. Otherwise UNKNOWN is returned with the received byte count as
            ' the success result.
            RestoreTimeout()

            If oSCommunicationError.IsError Then
                Return oSCommunicationError
            ElseIf bCommandProcessError Then
                Return New SCommunicationError(ECommunicationError.IO_FWD_COMMAND_PROCESS_ERROR, New SCommunicationError.SErrorSpecifier(Of Byte())(aDataToReceive))
            ElseIf bTransmitError Then
                Return New SCommunicationError(ECommunicationError.CMD_COMMUNICATION_ERROR_TRANSMIT_ACK)
            Else
                Return New SCommunicationError(ECommunicationError.UNKNOWN, iDataBytesReceived)
            End If

        End Function ' TransferData

    End Class 'LDBootloader

End Namespace
