' Drives a device bootloader that is reached over CAN through a USB adapter, building on
' UnknownLDBootloader. Constructors store the port wrapper and optional progress callbacks, and
' can OR an address offset into the two-byte transmit and receive IDs. InitSerialInterface sets up
' the port once, then marks ActivePortMode so that later calls skip the setup. TransferData cuts
' each bootloader command into frames of magic byte, transmit ID, length byte, up to 8 data bytes
' and one checksum byte, sends them in order, reads a reply only after the last frame and repeats
' the whole sequence on a short reply. The public write and ready overrides send a system wake-up
' through USB2LOGICdrive before handing over to the base class.
Imports System.IO.Ports
Imports System.Windows.Forms
Imports GarroVik.Communication.IPortWrapper

Namespace GarroVik.Communication

<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> Public Class LDCANBootloader
    Inherits UnknownLDBootloader
    ''' <summary>
    ''' Set only by setTransmitReceiveAddress and read back by AddressOffset; it stays 0 when a
    ''' constructor without an offset is used.
    ''' </summary>
    Private oCurrentAddressOffset As Byte = &H0
    ''' <summary>
    ''' First byte of every frame that TransferData builds, followed by the transmit ID.
    ''' </summary>
    Private CMD_MAGICNUMBER() As Byte = {&H42}
    ''' <summary>
    ''' These are instance arrays, so each instance ORs its offset into its own copy. For example,
    ''' offset 3 turns the IDs into {&amp;H0, &amp;H23} for transmit and {&amp;H0, &amp;H13} for
    ''' receive.
    ''' </summary>
    Private CMD_BOOTLOADER_CAN_TRANSMIT_ID() As Byte = {&H0, &H20}
    Private CMD_BOOTLOADER_CAN_RECEIVE_ID() As Byte = {&H0, &H10}

    ''' <summary>
    ''' Offsets from C_MIN_ADDRESS_OFFSET up to this maximum of 15 fit in the low four bits, so
    ''' ORing them into &amp;H20 and &amp;H10 keeps the two IDs apart.
    ''' </summary>
    Public Const C_NUMBER_OF_SUPPORTED_DEVICES_MAX As Byte = 15
    Public Const C_NUMBER_OF_SUPPORTED_DEVICES As Byte = 8
    Public Const C_MIN_ADDRESS_OFFSET As Byte = 0

    ''' <summary>
    ''' Source name passed with every debug and trace message from this class.
    ''' </summary>
    Private Shared C_DEBUG_NAME As String = "LDBOOTLOADERONCAN"

    'Debug Ausgaben mit Stundenzeit oder Zeitstempel ausgeben
    Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
        ' Each overload only forwards to the shared Communication helpers with C_DEBUG_NAME added.
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
    End Sub
    Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
    End Sub
    Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
    End Sub

    'Debug MSG's mit der Kennzeichnung [TRACE!] am Anfang ausgen
    Private Shared Sub ShowTraceMessage(ByVal s As String)
        ' Same forwarding as above, for trace output.
        Communication.ShowTraceMessage(C_DEBUG_NAME, s)
    End Sub
    Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
        Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
    End Sub
    Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
        Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
    End Sub

    'Konstrukor --> Serial initialsieren
    Public Sub New(ByVal oSerialInterfaceInstance As GarroVik.Communication.IPortWrapper)
        ' Without an offset the IDs keep their base values &H20 and &H10.
        Me.Serial = oSerialInterfaceInstance
    End Sub
    Public Sub New(ByVal oSerialInterfaceInstance As GarroVik.Communication.IPortWrapper, ByVal oAddressOffset As Byte)
        Me.Serial = oSerialInterfaceInstance

        ' Must run after the arrays are initialised, which field initialisers guarantee before the
        ' constructor body.
        setTransmitReceiveAddress(oAddressOffset)
    End Sub

    Public Sub New(ByVal oSerialInterfaceInstance As GarroVik.Communication.IPortWrapper, ByVal dInfoUpdate As Action(Of String), ByVal dPercentageUpdate As Action(Of Integer))
        Me.Serial = oSerialInterfaceInstance
        ' Stored for base-class progress reporting; TransferData also uses the info callback to
        ' report repeat attempts.
        InfoUpdateDelegate = dInfoUpdate
        PercentageUpdate = dPercentageUpdate
    End Sub
    Public Sub New(ByVal oSerialInterfaceInstance As GarroVik.Communication.IPortWrapper, ByVal oAddressOffset As Byte, ByVal dInfoUpdate As Action(Of String), ByVal dPercentageUpdate As Action(Of Integer))
        Me.Serial = oSerialInterfaceInstance
        InfoUpdateDelegate = dInfoUpdate
        PercentageUpdate = dPercentageUpdate

        setTransmitReceiveAddress(oAddressOffset)
    End Sub

    'Setzt die Transmit und Receive ID und Verknüpft sie mit der passenden Adress ID
    Private Sub setTransmitReceiveAddress(ByVal oAddressOffset As Byte)
        ' Called once per instance, from a constructor only. The OR therefore acts on the base
        ' IDs; the offset is not assigned over them.
        oCurrentAddressOffset = oAddressOffset
        CMD_BOOTLOADER_CAN_TRANSMIT_ID(1) = CMD_BOOTLOADER_CAN_TRANSMIT_ID(1) Or oAddressOffset
        CMD_BOOTLOADER_CAN_RECEIVE_ID(1) = CMD_BOOTLOADER_CAN_RECEIVE_ID(1) Or oAddressOffset
    End Sub

    'Liefert die aktuelle Address Offset (Returns the current Adress Offset)
    Public Overrides ReadOnly Property AddressOffset() As Byte
        Get
            ' Reports the offset given at construction, or 0.
            AddressOffset = oCurrentAddressOffset
        End Get
    End Property

    Public Overrides Function GetDeviceType() As Communication.EnumBootloaderClass
        ' Fixed class value; it does not depend on the address offset.
        GetDeviceType = Communication.EnumBootloaderClass.LD_CAN__FM3
    End Function

    ''' <summary>
    ''' Prepares the adapter for bootloader traffic and returns NoError, the adapter's own error, or
    ''' InitializePortError carrying the exception.
    ''' </summary>
    Protected Overrides Function InitSerialInterface() As SCommunicationError
        Dim oCommumicationError As New SCommunicationError(ECommunicationError.NoError)

        Try
            ' Once the port is in this mode, repeat calls return at once and send no second
            ' wake-up, filter or mode switch.
            If Serial.ActivePortMode = EPortMode.USB2LD_CAN_BOOTLOADER Then
                Return New SCommunicationError(ECommunicationError.NoError)
            End If

            With Serial
                ' Both buffers are emptied before reconfiguring, so stale bytes cannot be read as
                ' the first reply.
                .DiscardOutBuffer()
                .DiscardInBuffer()
                .DtrEnable = False

                ' The port runs at 115200 baud, 8 data bits, even parity, one stop bit.
                .BaudRate = 115200
                .Parity = SerialPortWrapper.EParity.Even
                .DataBits = 8
                .StopBits = SerialPortWrapper.EStopBits.One

                ' Timeouts come from base-class fields; TransferData changes them per command with
                ' SetTimeout and RestoreTimeout.
                .ReadTimeout = iTimeoutRead
                .WriteTimeout = iTimeoutWrite

                ' The wake-up goes out before the filter and mode commands.
                USB2LOGICdrive.SendSystemWakeUp(Serial, 65000)

                ' On a failed filter or mode switch the function returns before ActivePortMode is
                ' set, so the next call runs the whole setup again.
                oCommumicationError = USB2LOGICdrive.SetFilter(Serial, USB2LOGICdrive.EnumUSB2LogicDriveFilter.XCP_RX)
                If oCommumicationError.IsError Then
                    Return oCommumicationError
                End If
                oCommumicationError = USB2LOGICdrive.SwitchMode(Serial, USB2LOGICdrive.EnumUSB2LogicDriveMode.CAN_SNIFFER)
                If oCommumicationError.IsError Then
                    Return oCommumicationError
                End If

                ' Marked only after both adapter commands succeed.
                .ActivePortMode = EPortMode.USB2LD_CAN_BOOTLOADER
            End With
        Catch e As Exception
            ShowVerboseDebugMessage(e, "InitSerialInterface()", -1)
            ' Any exception during setup ends up here, so the caller gets an error value and
            ' nothing is thrown.
            Return New SCommunicationError(ECommunicationError.InitializePortError, e)
        End Try

        Return New SCommunicationError(ECommunicationError.NoError)
    End Function

#Region "Overrides"

    ''' <summary>
    ''' Sends one bootloader command as a sequence of CAN frames through TransferRawPacket. For the
    ''' three write commands, frame 0 carries the command, frame 1 the big-endian page number and up
    ''' to 6 page bytes, and each later frame up to 8 page bytes. The last of these frames also
    ''' holds the CRC-16 over page number and data. Reply data lands in aDataToReceive, and the
    ''' result gives the number of reply bytes without the 5 frame-overhead bytes.
    ''' </summary>
    Friend Overrides Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByRef aDataToSend() As Byte, ByVal iDataOffsetToSend As Integer, ByVal iDataPageSizeOrDataBytesToSend As Integer, ByVal iDataPageNumToSend As Integer, ByVal oEndian As IBootloader.enEndian, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer) As SCommunicationError
        Dim iCharsWritten As Integer
        Dim oCommumicationError As New SCommunicationError(ECommunicationError.NoError)
        Dim bTimeOffset As Boolean = False
        Dim iTransferCountDuplicate As Integer = 0
        Dim iTransferCount As Integer = 0
        Dim aDataTransfer() As Byte
        Dim aDataReceive() As Byte
        Dim bDataError As Boolean = False
        Dim bDataNack As Boolean = False

        Dim iCurrentDataByteOffsetToReceive As Integer = iDataBytesToReceive
        Dim iDataByteFinallyToReceive As Integer = iDataBytesToReceive

        Dim bDataSent As Boolean = False

        Dim iDataPageSizeOrDataBytesToSendFinal As Integer = iDataPageSizeOrDataBytesToSend


        ' Limits are checked before anything is sent: up to MaxDataSize + 1 bytes may be sent and
        ' up to MaxDataSize - 1 received, and negative sizes are rejected.
        If iDataPageSizeOrDataBytesToSend < 0 Or iDataPageSizeOrDataBytesToSend > MaxDataSize + 1 Then
            Return New SCommunicationError(ECommunicationError.InvalidPageSize)
        ElseIf iDataBytesToReceive < 0 Or iDataBytesToReceive > MaxDataSize - 1 Then
            Return New SCommunicationError(ECommunicationError.InvalidPageSize)
        End If

        ' bTimeOffset is False and is not changed in this function, so iTransferCount takes the
        ' retry count and iTransferCountDuplicate stays 0. The outer loop then makes up to
        ' iTransferRetriesData + 1 attempts, and the inner loop runs once per frame.
        If bTimeOffset Then
            iTransferCountDuplicate = iTransferRetriesData
        Else
            iTransferCount = iTransferRetriesData
        End If

        ' 5 bytes of framing per frame: 1 magic byte, 2 ID bytes, 1 length byte and 1 trailing
        ' checksum byte.
        Dim CMDBL_HEADER_LENGTH As Integer = CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + 1
        Dim iLEN_HexBinNumber As Integer = 2
        Dim iLEN_OneCheckSumCRC16 As Integer = 2

        ' Lets the Windows Forms message loop run before a blocking transfer.
        Application.DoEvents()

        ' One pass per attempt. Every pass resets the flags and sizes and rebuilds all frames from
        ' frame 0.
        For iPacketTransferCount As Integer = 0 To iTransferCount

            bDataSent = False
            iCurrentDataByteOffsetToReceive = iDataByteFinallyToReceive
            iDataPageSizeOrDataBytesToSendFinal = iDataPageSizeOrDataBytesToSend

            bDataError = False
            bDataNack = False


            ' Empty arrays, so that no frame or reply from a failed attempt is reused.
            ReDim aDataTransfer(-1)
            ReDim aDataReceive(-1)

            Dim iTotalPayloadLength As Integer = 0

            Dim iNumberOfTransmittingPackets As Integer
            Dim aReadAdress(1) As Byte
            Dim aCRC16Checksum(1) As Byte

            Dim iDataBytesToReceivedTotal As Integer = 0

                ' Sets the frame-based size for each supported command. Any other command returns
                ' CommandNotSupported before a byte is sent.
                Select Case oBootloaderCommand
                    Case enBootloaderCommands.CMD_BOOTLOADER_INFO
                        iTotalPayloadLength =
                            CMD_BOOTLOADER_INFO.Length + CMDBL_HEADER_LENGTH
                    Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                        'CMD_BLWRITEPAGE HEADER =CMD_BLWRITEPAGE_HEADER
                        iTotalPayloadLength =
                        CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + CMDBL_HEADER_LENGTH + _
                        (iLEN_HexBinNumber + CInt(IIf(iDataPageSizeOrDataBytesToSendFinal >= 6, 6, 6 - iDataPageSizeOrDataBytesToSendFinal)) + CMDBL_HEADER_LENGTH) + _
                        CInt(IIf(iDataPageSizeOrDataBytesToSendFinal > 6, Math.Ceiling((iDataPageSizeOrDataBytesToSendFinal - 6) / 8) + CMDBL_HEADER_LENGTH, 0))

                        ' Adds 2 page-number bytes and 2 CRC bytes to at least 6 data bytes, so a
                        ' short page still gets a last frame for the CRC. For a 512-byte page this gives
                        ' 516, so the frame count is Ceiling(516 / 8) + 1 = 66. That is 1 command
                        ' frame, 1 frame with the page number and 6 bytes, 63 full frames, and a
                        ' last frame with 2 bytes plus the CRC.
                        iDataPageSizeOrDataBytesToSendFinal = Math.Max(iDataPageSizeOrDataBytesToSendFinal, 6) + (iLEN_HexBinNumber + iLEN_OneCheckSumCRC16)

                    ' Same size rule as the reset vector case.
                    Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                        iTotalPayloadLength = _
                        CMD_BOOTLOADER_WRITE_PAGE.Length + CMDBL_HEADER_LENGTH + _
                        (iLEN_HexBinNumber + CInt(IIf(iDataPageSizeOrDataBytesToSendFinal >= 6, 6, 6 - iDataPageSizeOrDataBytesToSendFinal)) + CMDBL_HEADER_LENGTH) + _
                        CInt(IIf(iDataPageSizeOrDataBytesToSendFinal > 6, Math.Ceiling((iDataPageSizeOrDataBytesToSendFinal - 6) / 8) + CMDBL_HEADER_LENGTH, 0))

                        ' For an 8-byte page, Max(8, 6) + 4 = 12, so Ceiling(12 / 8) + 1 = 3
                        ' frames: the command, the page number with 6 bytes, then 2 bytes plus the
                        ' CRC.
                        iDataPageSizeOrDataBytesToSendFinal = Math.Max(iDataPageSizeOrDataBytesToSendFinal, 6) + (iLEN_HexBinNumber + iLEN_OneCheckSumCRC16)

                    Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                        iTotalPayloadLength =
                            CMD_BOOTLOADER_WRITE_APP_HEADER.Length + CMDBL_HEADER_LENGTH + _
                            (iLEN_HexBinNumber + CInt(IIf(iDataPageSizeOrDataBytesToSendFinal >= 6, 6, 6 - iDataPageSizeOrDataBytesToSendFinal)) + CMDBL_HEADER_LENGTH) + _
                            CInt(IIf(iDataPageSizeOrDataBytesToSendFinal > 6, Math.Ceiling((iDataPageSizeOrDataBytesToSendFinal - 6) / 8) + CMDBL_HEADER_LENGTH, 0))

                        iDataPageSizeOrDataBytesToSendFinal = Math.Max(iDataPageSizeOrDataBytesToSendFinal, 6) + (iLEN_HexBinNumber + iLEN_OneCheckSumCRC16)

                    Case enBootloaderCommands.CMD_BOOTLOADER_READY
                        ' For INFO and READY the frame count is Ceiling(bytes to send / 8) + 1,
                        ' which is one frame when 0 bytes are passed. Each of these frames repeats
                        ' the same command frame.
                        iTotalPayloadLength = CMD_BOOTLOADER_READY.Length + CMDBL_HEADER_LENGTH
                    Case Else
                        Return New SCommunicationError(ECommunicationError.CommandNotSupported)
                End Select

                ' iDataBytesToSend jetzt ohne die 8 Bytes Command und Daten aber mit evt Page header und CRC
                iNumberOfTransmittingPackets = CInt(Math.Ceiling(iDataPageSizeOrDataBytesToSendFinal / 8)) + 1

            ' The page start must fall on a page boundary. With a 512-byte page, offset 1024
            ' passes and 1000 returns InvalidPageSize. A size of 0 skips the check, which avoids
            ' Mod by zero.
            If iDataPageSizeOrDataBytesToSend > 0 Then
                If iDataOffsetToSend Mod iDataPageSizeOrDataBytesToSend <> 0 Then
                    Return New SCommunicationError(ECommunicationError.InvalidPageSize)
                End If
            End If

            Select Case oBootloaderCommand
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER

                    ' The page number goes into two bytes in host byte order.
                    Dim aReadAdressByte() As Byte = BitConverter.GetBytes(CType(iDataPageNumToSend, UInt16))
                    Dim aReadAdressByteOrdered((aReadAdressByte.Length - 1)) As Byte
                    ReDim aReadAdress(aReadAdressByte.Length - 1)

                    ' The loop leaves aReadAdress high byte first and aReadAdressByteOrdered low
                    ' byte first on either host order. Page 0x0102 gives {&H01, &H02} and {&H02,
                    ' &H01}.
                    For i As Integer = 0 To aReadAdressByte.Length - 1
                        If BitConverter.IsLittleEndian Then
                            aReadAdress(aReadAdress.Length - 1 - i) = aReadAdressByte(i)
                            aReadAdressByteOrdered(i) = aReadAdressByte(i)
                        Else
                            aReadAdressByteOrdered(aReadAdressByteOrdered.Length - 1 - i) = aReadAdressByte(i)
                            aReadAdress(i) = aReadAdressByte(i)
                        End If
                    Next

                        ' CRC input is the 2 page-number bytes followed by the page data.
                        Dim aBytesCRCChecksum((aReadAdressByteOrdered.Length + iDataPageSizeOrDataBytesToSend - 1)) As Byte

                    ' oEndian only chooses the page-number order inside the CRC input; UNKNOWN
                    ' counts as little-endian. Frame 1 always carries aReadAdress.
                    Select Case oEndian
                        Case IBootloader.enEndian.BigEndian
                            Buffer.BlockCopy(aReadAdress, 0, aBytesCRCChecksum, 0, aReadAdress.Length)
                        Case IBootloader.enEndian.UNKNOWN, IBootloader.enEndian.LittleEndian
                            Buffer.BlockCopy(aReadAdressByteOrdered, 0, aBytesCRCChecksum, 0, aReadAdressByteOrdered.Length)
                    End Select


                        ' Copies the page from its offset, behind the page number.
                        Buffer.BlockCopy(aDataToSend, iDataOffsetToSend, aBytesCRCChecksum, aReadAdressByteOrdered.Length, iDataPageSizeOrDataBytesToSend)

                    ' CRC-16 CCITT over the whole buffer, started from 65535.
                    Dim aCRC16ChecksumByte() As Byte = BitConverter.GetBytes(CType(UnknownBootloader.CalculateChecksumCRC16CCITT(aBytesCRCChecksum, 0, aBytesCRCChecksum.Length, 65535), UInt16))
                ReDim aCRC16Checksum(aCRC16ChecksumByte.Length - 1)

                    ' On little-endian hosts the two bytes are reversed, so the CRC is sent high
                    ' byte first.
                    If BitConverter.IsLittleEndian Then
                        For i As Integer = 0 To aCRC16Checksum.Length - 1
                            aCRC16Checksum(aCRC16Checksum.Length - 1 - i) = aCRC16ChecksumByte(i)
                        Next
                    End If
            End Select

            ' Counts page bytes already placed in frames. Frame 1 sets it and later frames advance
            ' it, so it picks the next chunk.
            Dim iCurrentByteOffsetToSend As Integer = 0

            ' One pass per frame. Only a frame that expects a reply makes the transfer wait for
            ' incoming bytes.
            For iNumberOfTransmittingPacketsCount As Integer = 0 To (iNumberOfTransmittingPackets - 1)
                Select Case oBootloaderCommand
                    Case enBootloaderCommands.CMD_BOOTLOADER_INFO

                        ' The INFO frame is the command plus 5 framing bytes; its length byte
                        ' holds the command length.
                        iDataPageSizeOrDataBytesToSendFinal = CMD_BOOTLOADER_INFO.Length + CMDBL_HEADER_LENGTH

                        ReDim aDataTransfer(iDataPageSizeOrDataBytesToSendFinal - 1)

                        Buffer.BlockCopy(CMD_MAGICNUMBER, 0, aDataTransfer, 0, CMD_MAGICNUMBER.Length)
                        Buffer.BlockCopy(CMD_BOOTLOADER_CAN_TRANSMIT_ID, 0, aDataTransfer, CMD_MAGICNUMBER.Length, CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length)
                        ' Only the first byte of the UInt16 is copied, which is the low byte on
                        ' little-endian hosts.
                        Buffer.BlockCopy(BitConverter.GetBytes(CType(CMD_BOOTLOADER_INFO.Length, UInt16)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                        Buffer.BlockCopy(CMD_BOOTLOADER_INFO, 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_INFO.Length)
                        ' The checksum is computed from the frame with Length - 1 and stored in
                        ' its last byte, so it must come after every other byte is in place.
                        Buffer.BlockCopy(BitConverter.GetBytes(CType(UnknownBootloader.CalculateAdditionalCheckSum(aDataTransfer, (aDataTransfer.Length - 1)), UInt16)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_INFO.Length, 1)

                        ' The expected reply is the requested data plus the 5 framing bytes.
                        iDataBytesToReceive = iCurrentDataByteOffsetToReceive + CMDBL_HEADER_LENGTH

                        ' Each command sets its own read timeout; RestoreTimeout undoes it after
                        ' the attempts.
                        SetTimeout(CMDBL_BLINF_Timeout)

                    Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                        ' Frame 0 holds only the write command. No reply is expected, so the
                        ' adapter is not read for it.
                        If iNumberOfTransmittingPacketsCount = 0 Then


                            Select Case oBootloaderCommand
                                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                                    iDataPageSizeOrDataBytesToSendFinal = CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + CMDBL_HEADER_LENGTH
                                    SetTimeout(CMDBL_WRITE_RESETV_Timeout)
                                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                                    iDataPageSizeOrDataBytesToSendFinal = CMD_BOOTLOADER_WRITE_PAGE.Length + CMDBL_HEADER_LENGTH
                                    ' Page and header writes use a fixed timeout of 200 in place
                                    ' of a named base-class value.
                                    SetTimeout(200)
                                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                                    iDataPageSizeOrDataBytesToSendFinal = CMD_BOOTLOADER_WRITE_APP_HEADER.Length + CMDBL_HEADER_LENGTH
                                    SetTimeout(200)
                            End Select

                            iDataBytesToReceive = 0
                        ElseIf iNumberOfTransmittingPacketsCount = 1 Then
                            ' Frame 1 takes up to 6 data bytes. Together with the 2 page-number
                            ' bytes, a full frame fills the 8
                            ' data bytes of a frame.
                            iDataPageSizeOrDataBytesToSendFinal = iLEN_HexBinNumber + Math.Min(6, iDataPageSizeOrDataBytesToSend) + CMDBL_HEADER_LENGTH
                            ' Frame 1 expects no reply either.
                            iDataBytesToReceive = 0
                        Else
                            ' Later frames take up to 8 of the remaining page bytes. The count
                            ' uses iCurrentByteOffsetToSend, which already includes the bytes
                            ' sent in frame 1.
                            iDataPageSizeOrDataBytesToSendFinal = CInt(IIf(iDataPageSizeOrDataBytesToSend - iCurrentByteOffsetToSend >= 8, 8, iDataPageSizeOrDataBytesToSend - iCurrentByteOffsetToSend)) + CMDBL_HEADER_LENGTH

                                ' Only the last frame waits for the reply and holds 2 more bytes
                                ' for the CRC. For a 512-byte page, 510 bytes are placed before
                                ' frame 65, which then carries 2 data bytes, 2 CRC bytes and 5
                                ' framing bytes, 9 in total.
                                If iNumberOfTransmittingPacketsCount = (iNumberOfTransmittingPackets - 1) Then
                                    iDataBytesToReceive = iCurrentDataByteOffsetToReceive + CMDBL_HEADER_LENGTH
                                    iDataPageSizeOrDataBytesToSendFinal = iDataPageSizeOrDataBytesToSendFinal + iLEN_OneCheckSumCRC16
                                Else
                                    iDataBytesToReceive = 0
                                End If

                        End If
                        ' Sized for this frame only: framing, data and any CRC.
                        ReDim aDataTransfer(iDataPageSizeOrDataBytesToSendFinal - 1)

                        ' Every write frame starts with magic byte and transmit ID, whatever its
                        ' place in the sequence.
                        Buffer.BlockCopy(CMD_MAGICNUMBER, 0, aDataTransfer, 0, CMD_MAGICNUMBER.Length)
                        Buffer.BlockCopy(CMD_BOOTLOADER_CAN_TRANSMIT_ID, 0, aDataTransfer, CMD_MAGICNUMBER.Length, CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length)

                        ' Command frame: the length byte holds the command length, then the
                        ' command bytes, then the checksum.
                        If iNumberOfTransmittingPacketsCount = 0 Then
                            Select Case oBootloaderCommand
                                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                                    Buffer.BlockCopy(BitConverter.GetBytes(CType(CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length, Byte)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                                    Buffer.BlockCopy(CMD_BOOTLOADER_WRITE_RESET_VECTOR, 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length)
                                    Buffer.BlockCopy(BitConverter.GetBytes(CType(UnknownBootloader.CalculateAdditionalCheckSum(aDataTransfer, (aDataTransfer.Length - 1)), UInt16)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length, 1)
                                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                                    Buffer.BlockCopy(BitConverter.GetBytes(CType(CMD_BOOTLOADER_WRITE_PAGE.Length, Byte)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                                    Buffer.BlockCopy(CMD_BOOTLOADER_WRITE_PAGE, 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_WRITE_PAGE.Length)
                                    Buffer.BlockCopy(BitConverter.GetBytes(CType(UnknownBootloader.CalculateAdditionalCheckSum(aDataTransfer, (aDataTransfer.Length - 1)), UInt16)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_WRITE_PAGE.Length, 1)
                                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                                    Buffer.BlockCopy(BitConverter.GetBytes(CType(CMD_BOOTLOADER_WRITE_APP_HEADER.Length, Byte)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                                    Buffer.BlockCopy(CMD_BOOTLOADER_WRITE_APP_HEADER, 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_WRITE_APP_HEADER.Length)
                                    Buffer.BlockCopy(BitConverter.GetBytes(CType(UnknownBootloader.CalculateAdditionalCheckSum(aDataTransfer, (aDataTransfer.Length - 1)), UInt16)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_WRITE_APP_HEADER.Length, 1)
                            End Select

                        ElseIf iNumberOfTransmittingPacketsCount = 1 Then
                            ' The length byte of frame 1 is 2 plus its data bytes, 8 for a full frame.
                            Buffer.BlockCopy(BitConverter.GetBytes(CType((iLEN_HexBinNumber + Math.Min(6, iDataPageSizeOrDataBytesToSend)), Byte)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                            ' The page number, high byte first, follows the length byte.
                            Buffer.BlockCopy(aReadAdress, 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, aReadAdress.Length)
                                ' Up to the first 6 page bytes; a page of 4 bytes sends all 4 here
                                ' and leaves 0 for the CRC frame.
                                iCurrentByteOffsetToSend = Math.Min(6, iDataPageSizeOrDataBytesToSend)
                                Buffer.BlockCopy(aDataToSend, iDataOffsetToSend, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + aReadAdress.Length, iCurrentByteOffsetToSend)

                                 ' Payload Checksum Command length + iCurrentByteOffsetToSend
                                Buffer.BlockCopy(BitConverter.GetBytes(CType(UnknownBootloader.CalculateAdditionalCheckSum(aDataTransfer, (aDataTransfer.Length - 1)), UInt16)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + aReadAdress.Length + iCurrentByteOffsetToSend, 1)

                            Else

                                ' Takes the smaller of 8 and the bytes still left in the page.
                                Dim iSentByteOffset As Integer = CInt(IIf(iDataPageSizeOrDataBytesToSend - iCurrentByteOffsetToSend >= 8, 8, iDataPageSizeOrDataBytesToSend - iCurrentByteOffsetToSend))
                                Buffer.BlockCopy(aDataToSend, iDataOffsetToSend + iCurrentByteOffsetToSend, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, iSentByteOffset)
                                ' The length byte counts the CRC bytes too on the last frame, 2 +
                                ' 2 = 4 in the 512-byte example.
                                Buffer.BlockCopy(BitConverter.GetBytes(CType((iSentByteOffset + CInt(IIf(iNumberOfTransmittingPacketsCount = (iNumberOfTransmittingPackets - 1), iLEN_OneCheckSumCRC16, 0))), Byte)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                                ' Must advance after the copy above, which reads from the old
                                ' offset.
                                iCurrentByteOffsetToSend = iCurrentByteOffsetToSend + iSentByteOffset
                                Dim iLastOffsetToCopy As Integer = 0
                                If iNumberOfTransmittingPacketsCount = (iNumberOfTransmittingPackets - 1) Then
                                    ' The CRC bytes follow the data of the last frame directly.
                                    Buffer.BlockCopy(aCRC16Checksum, 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + iSentByteOffset, aCRC16Checksum.Length)
                                    iLastOffsetToCopy = aCRC16Checksum.Length
                                End If

                                ' The frame checksum always sits behind the data and any CRC, in
                                ' the last byte of the frame.
                                Buffer.BlockCopy(BitConverter.GetBytes(CType(UnknownBootloader.CalculateAdditionalCheckSum(aDataTransfer, (aDataTransfer.Length - 1)), UInt16)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + iSentByteOffset + iLastOffsetToCopy, 1)

                        End If
                    ' READY is built like INFO: a single command frame that waits for a reply.
                    Case enBootloaderCommands.CMD_BOOTLOADER_READY

                        iDataPageSizeOrDataBytesToSendFinal = CMD_BOOTLOADER_READY.Length + CMDBL_HEADER_LENGTH
                        ReDim aDataTransfer(iDataPageSizeOrDataBytesToSendFinal - 1)

                        Buffer.BlockCopy(CMD_MAGICNUMBER, 0, aDataTransfer, 0, CMD_MAGICNUMBER.Length)
                        Buffer.BlockCopy(CMD_BOOTLOADER_CAN_TRANSMIT_ID, 0, aDataTransfer, CMD_MAGICNUMBER.Length, CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length)

                        Buffer.BlockCopy(BitConverter.GetBytes(CType(CMD_BOOTLOADER_READY.Length, UInt16)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                        Buffer.BlockCopy(CMD_BOOTLOADER_READY, 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_READY.Length)
                        Buffer.BlockCopy(BitConverter.GetBytes(CType(UnknownBootloader.CalculateAdditionalCheckSum(aDataTransfer, (aDataTransfer.Length - 1)), UInt16)), 0, aDataTransfer, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_READY.Length, 1)

                        ' Reply size is the requested data plus the 5 framing bytes.
                        iDataBytesToReceive = iCurrentDataByteOffsetToReceive + CMDBL_HEADER_LENGTH

                        SetTimeout(CMDBL_COMMAND_READY_Timeout)

                    Case Else
                        Return New SCommunicationError(ECommunicationError.CommandNotSupported)
                End Select

                ' With no reply expected, the buffer is Nothing and length 0 is passed on, so
                ' TransferRawPacket only writes.
                If iDataBytesToReceive <= 0 Then
                    iDataBytesToReceivedTotal = 0
                    aDataReceive = Nothing
                Else
                    iDataBytesToReceivedTotal = iDataBytesToReceive
                    ReDim aDataReceive(iDataBytesToReceivedTotal - 1)
                End If


                ' Runs once per frame here, because iTransferCountDuplicate stays 0.
                For iDuplicateCheck As Integer = 0 To iTransferCountDuplicate

                    ' The error value's AffectedDataBytesOrElements is used as the count of reply
                    ' bytes read.
                    oCommumicationError = TransferRawPacket(aDataTransfer, aDataTransfer.Length, aDataReceive, iDataBytesToReceivedTotal)
                    iCharsWritten = oCommumicationError.AffectedDataBytesOrElements

                    ' Reports the attempt number from the second pass of this inner loop onwards.
                    If Not InfoUpdateDelegate Is Nothing And iDuplicateCheck > 0 Then
                        DoInvokeInfoUpdate("  Attempt: " & iDuplicateCheck + 1)
                    End If

                    ' A frame without an expected reply leaves the inner loop and goes on to the
                    ' next frame.
                    If iDataBytesToReceivedTotal = 0 And iNumberOfTransmittingPackets = 0 Then
                        RestoreTimeout()
                        Return oCommumicationError
                    ElseIf iDataBytesToReceivedTotal = 0 Then
                        Exit For
                    ElseIf iCharsWritten = iDataBytesToReceivedTotal Then
                        ' A reply of full length clears the error flag and is checked for a
                        ' bootloader error message.
                        bDataError = False
                        bDataNack = CheckBootloaderCommandResultForErrorMessage(aDataReceive)

                            ' Reply data starts at index 4, after magic byte, 2 ID bytes and
                            ' length byte. It is copied even on a NACK, so the error payload
                            ' reaches the caller.
                            Buffer.BlockCopy(aDataReceive, 4, aDataToReceive, 0, iCurrentDataByteOffsetToReceive)

                        Exit For
                    Else
                        ' A short reply marks the attempt for repeating. After the frame loop
                        ' ends, the outer loop starts again from frame 0.
                        bDataError = True
                        bDataSent = True
                    End If
                Next
            Next
                ' Leaves the attempts once a pass had no short reply. Otherwise it yields to the
                ' UI and tries again until the retries run out.
                If Not bDataSent Then Exit For
                Application.DoEvents()
            Next
            ' Undoes the last SetTimeout, whichever way the loops ended.
            RestoreTimeout()

        ' Transport errors come first, then NACK, then a short reply, reported as
        ' ResponseBadChecksum. On success the 5 framing bytes are subtracted: a 13-byte reply
        ' gives 8.
        If oCommumicationError.IsError Then
            Return oCommumicationError
        ElseIf bDataNack Then
            Return New SCommunicationError(ECommunicationError.ResponseNACK, New SCommunicationError.SErrorSpecifier(Of Byte())(aDataToReceive))
        ElseIf bDataError Then
            Return New SCommunicationError(ECommunicationError.ResponseBadChecksum)
        Else
            Return New SCommunicationError(oCommumicationError, CInt(IIf(iCharsWritten > 0, iCharsWritten - CMDBL_HEADER_LENGTH, iCharsWritten)))
        End If
    End Function

    Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As SCommunicationError
        ' The wake-up is sent before the base class runs its info exchange.
        USB2LOGICdrive.SendSystemWakeUp(Serial, 65000)
        Try
            Return MyBase.GetBootloaderInfo(oBootloaderInfo)
        Finally
            ' The Finally block sets these flags even when the base call returns an error or
            ' throws, and overwrites what it filled in.
            oBootloaderInfo.MultiDeviceSupport = True
            oBootloaderInfo.MultiCastSupport = False
        End Try

    End Function

    'Overrides to send CAN WakeUp
    Public Overrides Function WriteSinglePage(ByVal btarSingleFlashPageData() As Byte, ByVal oEndian As IBootloader.enEndian, ByVal iPageSize As Integer, ByVal iPageNum As Integer) As GarroVik.Communication.SCommunicationError
        'Sends a Wake-up command to change the Interface back to CAN Message Mode
        USB2LOGICdrive.SendSystemWakeUp(Serial, 10000)
        ' A shorter wake-up value than for the other write calls is used here.
        Return MyBase.WriteSinglePage(btarSingleFlashPageData, oEndian, iPageSize, iPageNum)
    End Function

    Public Overrides Function WritePages(ByVal btarFlashData() As Byte, ByVal oEndian As IBootloader.enEndian, ByVal iPageSize As Integer, ByVal iStartAddressResetVectorsOffset As Integer, ByVal iLengthResetVectors As Integer, ByVal iStartAddressAppHeaderOffset As Integer, ByVal iLengthAppHeader As Integer, ByVal lstExcludeFlashDataAddressRange As List(Of IBootloader.SFlashDataRange), ByVal iStartOffset As Integer, ByVal iLength As Integer, Optional ByVal iSendWakeUpTime As Integer = -1) As SCommunicationError
        'Sends a Wake-up command to change the Interface back to CAN Message Mode
        USB2LOGICdrive.SendSystemWakeUp(Serial, 65000)
        ' A negative value stands for "not given" and becomes 50000 before it is passed to the
        ' base class.
        If iSendWakeUpTime < 0 Then
            iSendWakeUpTime = 50000
        End If

        Return MyBase.WritePages(btarFlashData, oEndian, iPageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength, iSendWakeUpTime)
    End Function

    Protected Overrides Sub SendWakeUp()
        ' Base-class hook, so wake-ups that the base class sends also go through the adapter.
        USB2LOGICdrive.SendSystemWakeUp(Serial, 65000)
    End Sub

    Public Overrides Function WriteAppHeader(ByVal btarFlashData() As Byte, ByVal iTimeout As Integer, ByVal oEndian As IBootloader.enEndian, ByVal iPageSize As Integer, ByVal iStartAddressAppHeaderOffset As Integer) As SCommunicationError
        'Sends a Wake-up command to change the Interface back to CAN Message Mode
        USB2LOGICdrive.SendSystemWakeUp(Serial, 65000)
        ' The wake-up comes first; the base class then sends the header through TransferData.
        Return MyBase.WriteAppHeader(btarFlashData, iTimeout, oEndian, iPageSize, iStartAddressAppHeaderOffset)
    End Function

    Public Overrides Function SendReadyCommand() As SCommunicationError
        'Sends a Wake-up command to change the Interface back to CAN Message Mode
        USB2LOGICdrive.SendSystemWakeUp(Serial, 10000)
        ' The base class sends the ready command through TransferData, which expects a reply.
        Return MyBase.SendReadyCommand()
    End Function

#End Region
End Class
End Namespace
