' Frames bootloader commands for a device reached through a USB-to-CAN adapter on a serial port,
' on top of the shared flashing logic in UnknownLDBootloader. Each outgoing packet wraps its data
' in five bytes of framing: a magic byte, a two-byte CAN transmit ID that carries the address
' offset given at construction, a length byte and a trailing one-byte checksum. TransferData
' splits a page write into several packets: a command packet, a packet with the page number and
' the first six page bytes, further eight-byte packets, and a last packet that appends a
' CRC16-CCITT. It then reads a single reply and repeats the whole sequence when that reply has the
' wrong length. The public write, info and ready methods first send a wake-up through
' USB2LogicDrive and then hand over to the base class.
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Garrovik.Communication
''' <summary>
''' Bootloader for the CAN variant: the serial link is configured for the USB2LogicDrive adapter,
''' and every command is cut into CAN-sized packets addressed by the transmit ID.
''' </summary>
<EditorBrowsable(EditorBrowsableState.Always)> _
Public Class LDCANBootloader : Inherits UnknownLDBootloader

#Region "Constants"
    ''' <summary>
    ''' Fifteen is &amp;H0F, so an offset no larger than this changes only the low four bits of an
    ''' ID byte and leaves the &amp;H20 and &amp;H10 base bits alone.
    ''' </summary>
    Public Const C_NUMBER_OF_SUPPORTED_DEVICES_MAX As Byte = 15
    Public Const C_NUMBER_OF_SUPPORTED_DEVICES As Byte = 8
    Public Const C_MIN_ADDRESS_OFFSET As Byte = 0
#End Region

#Region "Variables"
    ''' <summary>
    ''' Offset last applied to the CAN IDs; it stays 0 when a constructor without an offset is used,
    ''' and AddressOffset reports it.
    ''' </summary>
    Dim oCurrentAddressOffset As Byte = 0
    ''' <summary>
    ''' First byte of every packet built in TransferData.
    ''' </summary>
    Private CMD_MAGICNUMBER As Byte() = {&H42}
    ''' <summary>
    ''' Bytes 1 and 2 of every outgoing packet. Each instance gets its own array, so ORing in one
    ''' instance's offset does not change the IDs of other instances.
    ''' </summary>
    Private CMD_BOOTLOADER_CAN_TRANSMIT_ID As Byte() = {&H0, &H20}
    ''' <summary>
    ''' Receive ID; it gets the same offset ORed into its low byte as the transmit ID.
    ''' </summary>
    Private CMD_BOOTLOADER_CAN_RECEIVE_ID As Byte() = {&H0, &H10}
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Without an offset the IDs keep their base values {&amp;H00, &amp;H20} and {&amp;H00,
    ''' &amp;H10}.
    ''' </summary>
    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
        oSerial = oSerialInterfaceInstance
    End Sub
    ''' <summary>
    ''' Applies the address offset once, so every packet this instance builds goes to the offset CAN
    ''' ID.
    ''' </summary>
    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal oAddressOffset As Byte)
        oSerial = oSerialInterfaceInstance
        setTransmitReceiveAddress(oAddressOffset)
    End Sub

    ''' <summary>
    ''' The delegate receives progress text through DoInvokeInfoUpdate.
    ''' </summary>
    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal dInfoUpdate As IBootloader.delegateFlashToolInfoUpdate)
        oSerial = oSerialInterfaceInstance
        InfoUpdateDelegate = dInfoUpdate
    End Sub

    ''' <summary>
    ''' Combines the offset and progress-delegate constructors; the delegate is stored before the
    ''' IDs are adjusted.
    ''' </summary>
    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal oAddressOffset As Byte, ByVal dInfoUpdate As IBootloader.delegateFlashToolInfoUpdate)
        oSerial = oSerialInterfaceInstance
        InfoUpdateDelegate = dInfoUpdate
        setTransmitReceiveAddress(oAddressOffset)
    End Sub

    ''' <summary>
    ''' ORs the offset into the low byte of both IDs. For example, offset 3 gives transmit
    ''' {&amp;H00, &amp;H23} and receive {&amp;H00, &amp;H13}. Because this is an OR, calling it a
    ''' second time on the same instance would combine the bits of both offsets, which is why it is
    ''' only called from the constructors.
    ''' </summary>
    Private Sub setTransmitReceiveAddress(ByVal oAddressOffset As Byte)
        oCurrentAddressOffset = oAddressOffset
        CMD_BOOTLOADER_CAN_TRANSMIT_ID(1) = CMD_BOOTLOADER_CAN_TRANSMIT_ID(1) Or oAddressOffset
        CMD_BOOTLOADER_CAN_RECEIVE_ID(1) = CMD_BOOTLOADER_CAN_RECEIVE_ID(1) Or oAddressOffset
    End Sub
#End Region

#Region "Properties"
    Public Overrides ReadOnly Property AddressOffset As Byte
        Get
            Return oCurrentAddressOffset
        End Get
    End Property
#End Region

#Region "Sub/Function"
    ''' <summary>
    ''' Always reports LD_CAN__FM3, whatever offset or port is used.
    ''' </summary>
    Public Overrides Function GetDeviceType() As EnumBootloaderClass
        Return EnumBootloaderClass.LD_CAN__FM3
    End Function

    ''' <summary>
    ''' Sets up the port as 115200 baud, 8 data bits, even parity, one stop bit, then wakes the
    ''' adapter, sets its receive filter and switches it to CAN sniffer mode. Returns -4 if the
    ''' filter call fails, -5 if the mode switch fails, -10 on any exception, and RES_ERR_NOERROR
    ''' otherwise.
    ''' </summary>
    Protected Overrides Function InitSerialInterface() As Integer
        Try
            With oSerial
                ' Clearing both buffers keeps bytes left over from an earlier exchange from being
                ' read as part of the next reply.
                .DiscardOutBuffer()
                .DiscardInBuffer()
                .DtrEnable = False
                .BaudRate = 115200
                .Parity = SerialPortWrapper.EParity.Even
                .DataBits = 8
                .StopBits = SerialPortWrapper.EStopBits.One
                .ReadTimeout = iTimeoutRead
                .WriteTimeout = iTimeoutWrite
            End With

            ' The wake-up has to come before the filter and mode calls so the adapter is awake to
            ' accept them.
            USB2LogicDrive.SendSystemWakeUp(oSerial, 65000)

            ' A nonzero status from the adapter aborts setup before the mode switch is tried.
            If USB2LogicDrive.SetUSB2LogicDriveFilter(oSerial, USB2LogicDrive.EnumUSB2LogicDriveFilter.XCP_RX) <> 0 Then
                Return -4
            End If

            If USB2LogicDrive.SwitchUSB2LogicDriveMode(oSerial, USB2LogicDrive.EnumUSB2LogicDriveMode.CAN_SNIFFER) <> 0 Then
                Return -5
            End If

        Catch ex As Exception
            Return -10
        End Try

        Return RES_ERR_NOERROR
    End Function


    ''' <summary>
    ''' Sends one bootloader command and returns the reply payload length, -1 if the reply carries
    ''' an error, -2 if the reply length was wrong on the last pass, or a negative code for bad
    ''' arguments (-5, -6, -25, -26). For write commands the page bytes at iDataOffsetToSend are
    ''' sent in eight-byte CAN packets, and only the last packet waits for a reply. That reply's
    ''' payload, which follows the four header bytes, is copied into aDataToReceive.
    ''' </summary>
    Friend Overrides Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByRef aDataToSend As Byte(), ByVal iDataOffsetToSend As Integer, ByVal iDataPageSizeOrDataBytesToSend As Integer, ByVal iDataPageNumToSend As Integer, ByVal oEndian As IBootloader.enEndian, ByRef aDataToReceive As Byte(), ByVal iDataBytesToReceive As Integer) As Integer
        Dim result As Int32 'Accu for the result
        Dim bIsRetrying As Boolean = False
        Dim iCurrentRetry As Int32 = 0
        Dim iMaxRetries As Int32 = 0

        Dim iDataBytesToReceivePayload As Int32
        Dim iDataBytesToReceiveBackup As Int32
        Dim iDataPageSizeOrDataBytesToSendBackup As Int32

        Dim aDataPackage As Byte()
        Dim aDataPackageReceived As Byte()

        Dim bInvalidReceive As Boolean = False
        Dim bCommandFailed As Boolean = False

        Dim iDataBytesWithCRCToReceive As Integer

        ' The packet loop overwrites iDataBytesToReceive and iDataPageSizeOrDataBytesToSend. These
        ' copies restore the caller's values at the start of every pass.
        iDataBytesToReceivePayload = iDataBytesToReceive
        iDataBytesToReceiveBackup = iDataBytesToReceive
        iDataPageSizeOrDataBytesToSendBackup = iDataPageSizeOrDataBytesToSend

        Dim bTransferRepeatTwoRetries As Boolean = False

        ' Send size must lie between 0 and MaxDataSize + 1, or the method returns -5.
        If iDataPageSizeOrDataBytesToSendBackup < 0 Or iDataPageSizeOrDataBytesToSendBackup > MaxDataSize + 1 Then
            Return -5
        End If

        ' Expected payload must lie between 0 and MaxDataSize - 1, or the method returns -6.
        If iDataBytesToReceive < 0 Or iDataBytesToReceive > MaxDataSize - 1 Then
            Return -6
        End If

        ' bIsRetrying is False at this point, so iMaxRetries takes iTransferRetriesData and
        ' iCurrentRetry stays 0. Retries therefore happen through the outer pass loop, not per
        ' packet.
        If bIsRetrying Then
            iCurrentRetry = iTransferRetriesData
        Else
            iMaxRetries = iTransferRetriesData
        End If

        ' 5 bytes of framing per packet: magic byte, two ID bytes, length byte and checksum byte.
        Dim iProtocolOverheadBytesCAN As Integer = CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + 1
        ' Two page-number bytes travel in the first data packet, and two CRC bytes are appended to
        ' the last one.
        Dim iCANMessageMaxDataBytesToSend As Integer = 2
        Dim iCANMessageMaxDataAdditionalCRCBytesToSend As Integer = 2
        Application.DoEvents()
        ' Counts down from iTransferRetriesData to 0, so there are at most iTransferRetriesData +
        ' 1 passes over the whole packet sequence.
        For iTransferRetries As Int32 = iMaxRetries To 0 Step -1
            bTransferRepeatTwoRetries = False

            iDataBytesToReceivePayload = iDataBytesToReceiveBackup
            iDataPageSizeOrDataBytesToSend = iDataPageSizeOrDataBytesToSendBackup

            bInvalidReceive = False
            bCommandFailed = False

            ' Start each pass with empty buffers and cleared flags so the result of a failed pass
            ' does not carry over.
            ReDim aDataPackage(-1)
            ReDim aDataPackageReceived(-1)

            iDataBytesWithCRCToReceive = 0

            Dim iDataBytesTotalToSend As Integer
            Select Case oBootloaderCommand
                Case enBootloaderCommands.CMD_BOOTLOADER_INFO
                    iDataBytesTotalToSend = CMD_BOOTLOADER_INFO.Length + iProtocolOverheadBytesCAN
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                    iDataBytesTotalToSend = CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + iProtocolOverheadBytesCAN +
                                                     (iCANMessageMaxDataBytesToSend + CInt(IIf(iDataPageSizeOrDataBytesToSend >= 6, 6, 6 - iDataPageSizeOrDataBytesToSend)) + iProtocolOverheadBytesCAN) +
                                                     CInt(IIf(iDataPageSizeOrDataBytesToSend > 6, Math.Ceiling((iDataPageSizeOrDataBytesToSend - 6) / 8) + iProtocolOverheadBytesCAN, 0))
                    ' The size is turned into a byte count that covers the page, the page number
                    ' and the CRC. For a 256-byte page this gives max(256, 6) + 2 + 2 = 260.
                    iDataPageSizeOrDataBytesToSend = Math.Max(iDataPageSizeOrDataBytesToSend, 6) + iCANMessageMaxDataBytesToSend + iCANMessageMaxDataAdditionalCRCBytesToSend
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                    iDataBytesTotalToSend = CMD_BOOTLOADER_WRITE_PAGE.Length + iProtocolOverheadBytesCAN +
                                                     (iCANMessageMaxDataBytesToSend + CInt(IIf(iDataPageSizeOrDataBytesToSend >= 6, 6, 6 - iDataPageSizeOrDataBytesToSend)) + iProtocolOverheadBytesCAN) +
                                                     CInt(IIf(iDataPageSizeOrDataBytesToSend > 6, Math.Ceiling((iDataPageSizeOrDataBytesToSend - 6) / 8) + iProtocolOverheadBytesCAN, 0))
                    iDataPageSizeOrDataBytesToSend = Math.Max(iDataPageSizeOrDataBytesToSend, 6) + iCANMessageMaxDataBytesToSend + iCANMessageMaxDataAdditionalCRCBytesToSend
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    iDataBytesTotalToSend = CMD_BOOTLOADER_WRITE_APP_HEADER.Length + iProtocolOverheadBytesCAN +
                                                     (iCANMessageMaxDataBytesToSend + CInt(IIf(iDataPageSizeOrDataBytesToSend >= 6, 6, 6 - iDataPageSizeOrDataBytesToSend)) + iProtocolOverheadBytesCAN) +
                                                     CInt(IIf(iDataPageSizeOrDataBytesToSend > 6, Math.Ceiling((iDataPageSizeOrDataBytesToSend - 6) / 8) + iProtocolOverheadBytesCAN, 0))
                    iDataPageSizeOrDataBytesToSend = Math.Max(iDataPageSizeOrDataBytesToSend, 6) + iCANMessageMaxDataBytesToSend + iCANMessageMaxDataAdditionalCRCBytesToSend
                Case enBootloaderCommands.CMD_BOOTLOADER_READY
                    iDataBytesTotalToSend = CMD_BOOTLOADER_READY.Length + iProtocolOverheadBytesCAN
                ' Any command not listed above returns -25 before anything is sent.
                Case Else
                    Return -25
            End Select
            ' One command packet plus one packet for each eight bytes. For 260 that is ceil(32.5)
            ' + 1 = 34: the command packet, one page-number packet with 6 bytes, and 32 packets
            ' for the other 250 bytes, the last of which holds 2 bytes and the CRC. For INFO or
            ' READY with a send size of 0 it is a single packet.
            Dim iDataPagesToTransfer As Int32 = CInt(Math.Ceiling(iDataPageSizeOrDataBytesToSend / 8)) + 1

            ' The page data must start on a page boundary: with 256-byte pages, offset 512 passes
            ' but offset 300 returns -26.
            If iDataPageSizeOrDataBytesToSendBackup > 0 AndAlso (iDataOffsetToSend Mod iDataPageSizeOrDataBytesToSendBackup <> 0) Then
                Return -26
            End If

            Dim aDataToSendCommandBytes As Byte()
            ReDim aDataToSendCommandBytes(1)

            Dim aDataToSendCommandCRCBytes As Byte()
            ReDim aDataToSendCommandCRCBytes(1)

            Select Case oBootloaderCommand
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    ' Page numbers outside 0..65535 make CUShort throw. The loop below produces
                    ' aDataToSendCommandBytes most significant byte first and
                    ' aDataToSendCommandTempBytes least significant byte first, on either host
                    ' byte order; page &H0102 gives {&H01, &H02} and {&H02, &H01}.
                    Dim aTempBytes As Byte() = BitConverter.GetBytes(CUShort(iDataPageNumToSend))
                    Dim aDataToSendCommandTempBytes As Byte()
                    ReDim aDataToSendCommandTempBytes(aTempBytes.Length - 1)
                    ReDim aDataToSendCommandBytes(aTempBytes.Length - 1)

                    For m As Integer = 0 To aTempBytes.Length - 1
                        If BitConverter.IsLittleEndian Then
                            aDataToSendCommandBytes(aDataToSendCommandBytes.Length - 1 - m) = aTempBytes(m)
                            aDataToSendCommandTempBytes(m) = aTempBytes(m)
                        Else
                            aDataToSendCommandTempBytes(aDataToSendCommandTempBytes.Length - 1 - m) = aTempBytes(m)
                            aDataToSendCommandBytes(m) = aTempBytes(m)
                        End If
                    Next

                    Dim aDataToHash As Byte()
                    ' The CRC covers the two page-number bytes followed by the page bytes. The
                    ' byte order of the page number follows oEndian, while the packet itself
                    ' always carries it most significant byte first.
                    ReDim aDataToHash(aDataToSendCommandTempBytes.Length + iDataPageSizeOrDataBytesToSendBackup - 1)
                    Select Case oEndian
                        Case IBootloader.enEndian.BigEndian
                            Buffer.BlockCopy(aDataToSendCommandBytes, 0, aDataToHash, 0, aDataToSendCommandBytes.Length)
                        Case IBootloader.enEndian.UNKNOWN, IBootloader.enEndian.LittleEndian
                            Buffer.BlockCopy(aDataToSendCommandTempBytes, 0, aDataToHash, 0, aDataToSendCommandTempBytes.Length)
                    End Select
                    Buffer.BlockCopy(aDataToSend, iDataOffsetToSend, aDataToHash, aDataToSendCommandTempBytes.Length, iDataPageSizeOrDataBytesToSendBackup)

                    ' CRC16-CCITT over the whole buffer, starting from &HFFFF.
                    Dim aDataCRC16CCITT As Byte() = BitConverter.GetBytes(CUShort(CalculateChecksumCRC16CCITT(aDataToHash, 0, aDataToHash.Length, &HFFFF)))
                    ReDim aDataToSendCommandCRCBytes(aDataCRC16CCITT.Length - 1)

                    ' On a little-endian host this reverses the CRC so it goes on the wire most
                    ' significant byte first.
                    If BitConverter.IsLittleEndian Then
                        For m As Integer = 0 To aDataCRC16CCITT.Length - 1
                            aDataToSendCommandCRCBytes(aDataToSendCommandCRCBytes.Length - 1 - m) = aDataCRC16CCITT(m)
                        Next
                    End If
            End Select

            ' Counts the page bytes already placed in packets; packet 1 sets it to 6 or less, and
            ' each later packet advances it by its chunk size.
            Dim iDataPageSendIndex As Integer = 0
            For i As Integer = 0 To iDataPagesToTransfer - 1
                Select Case oBootloaderCommand
                    Case enBootloaderCommands.CMD_BOOTLOADER_INFO
                        ' INFO is a single packet whose length byte is the command length. Its
                        ' reply is expected right after this packet and must be the payload plus 5
                        ' framing bytes.
                        iDataPageSizeOrDataBytesToSend = CMD_BOOTLOADER_INFO.Length + iProtocolOverheadBytesCAN

                        ReDim aDataPackage(iDataPageSizeOrDataBytesToSend - 1)

                        Buffer.BlockCopy(CMD_MAGICNUMBER, 0, aDataPackage, 0, CMD_MAGICNUMBER.Length)
                        Buffer.BlockCopy(CMD_BOOTLOADER_CAN_TRANSMIT_ID, 0, aDataPackage, CMD_MAGICNUMBER.Length, CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length)

                        ' Only the first byte of the converted length goes into the length slot.
                        Buffer.BlockCopy(BitConverter.GetBytes(CUShort(CMD_BOOTLOADER_INFO.Length)), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                        Buffer.BlockCopy(CMD_BOOTLOADER_INFO, 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_INFO.Length)

                        'calculate additional checksum of data packet
                        Buffer.BlockCopy(BitConverter.GetBytes(CUShort(CalculateAdditionalCheckSum(aDataPackage, aDataPackage.Length - 1))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_INFO.Length, 1)

                        iDataBytesToReceive = iDataBytesToReceivePayload + iProtocolOverheadBytesCAN
                        SetTimeout(CMDBL_BLINF_Timeout)
                    Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                        ' Packet 0 holds only the write command and expects no reply; its timeout
                        ' depends on the command.
                        Select Case i
                            Case 0
                                Select Case oBootloaderCommand
                                    Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                                        iDataPageSizeOrDataBytesToSend = CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + iProtocolOverheadBytesCAN
                                        SetTimeout(CMDBL_WRITE_RESETV_Timeout)
                                    Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                                        iDataPageSizeOrDataBytesToSend = CMD_BOOTLOADER_WRITE_PAGE.Length + iProtocolOverheadBytesCAN
                                        SetTimeout(200)
                                    Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                                        iDataPageSizeOrDataBytesToSend = CMD_BOOTLOADER_WRITE_APP_HEADER.Length + iProtocolOverheadBytesCAN
                                        SetTimeout(200)
                                End Select
                                iDataBytesToReceive = 0
                            Case 1
                                ' The first data packet carries 2 page-number bytes and up to 6
                                ' page bytes, giving a length byte of 8 for a full packet.
                                iDataPageSizeOrDataBytesToSend = iCANMessageMaxDataBytesToSend + Math.Min(6, iDataPageSizeOrDataBytesToSendBackup) + iProtocolOverheadBytesCAN
                                iDataBytesToReceive = 0
                            Case Else
                                ' Takes 8 bytes, or whatever is left of the page if that is fewer.
                                ' Only the last packet gets room for the two CRC bytes and waits
                                ' for the reply.
                                iDataPageSizeOrDataBytesToSend = CInt(IIf(iDataPageSizeOrDataBytesToSendBackup - iDataPageSendIndex >= 8, 8, iDataPageSizeOrDataBytesToSendBackup - iDataPageSendIndex)) + iProtocolOverheadBytesCAN
                                If i = iDataPagesToTransfer - 1 Then
                                    iDataBytesToReceive = iDataBytesToReceivePayload + iProtocolOverheadBytesCAN
                                    iDataPageSizeOrDataBytesToSend += iCANMessageMaxDataAdditionalCRCBytesToSend
                                Else
                                    iDataBytesToReceive = 0
                                End If
                        End Select

                        ' Framing takes bytes 0 to 3; the data begins at index 4, and the last
                        ' byte holds the checksum.
                        ReDim aDataPackage(iDataPageSizeOrDataBytesToSend - 1)

                        Buffer.BlockCopy(CMD_MAGICNUMBER, 0, aDataPackage, 0, CMD_MAGICNUMBER.Length)
                        Buffer.BlockCopy(CMD_BOOTLOADER_CAN_TRANSMIT_ID, 0, aDataPackage, CMD_MAGICNUMBER.Length, CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length)

                        ' CalculateAdditionalCheckSum is called on every bytes except the last
                        ' one, and its result is written into that last byte, so it has to run
                        ' after all other bytes are filled in.
                        If i = 0 Then
                            Select Case oBootloaderCommand
                                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                                    Buffer.BlockCopy(BitConverter.GetBytes(CShort(CByte(CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                                    Buffer.BlockCopy(CMD_BOOTLOADER_WRITE_RESET_VECTOR, 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length)
                                    'calculate additional checksum of data packet
                                    Buffer.BlockCopy(BitConverter.GetBytes(CUShort(CalculateAdditionalCheckSum(aDataPackage, aDataPackage.Length - 1))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length, 1)
                                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                                    Buffer.BlockCopy(BitConverter.GetBytes(CShort(CByte(CMD_BOOTLOADER_WRITE_PAGE.Length))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                                    Buffer.BlockCopy(CMD_BOOTLOADER_WRITE_PAGE, 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_WRITE_PAGE.Length)
                                    'calculate additional checksum of data packet
                                    Buffer.BlockCopy(BitConverter.GetBytes(CUShort(CalculateAdditionalCheckSum(aDataPackage, aDataPackage.Length - 1))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_WRITE_PAGE.Length, 1)
                                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                                    Buffer.BlockCopy(BitConverter.GetBytes(CShort(CByte(CMD_BOOTLOADER_WRITE_APP_HEADER.Length))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                                    Buffer.BlockCopy(CMD_BOOTLOADER_WRITE_APP_HEADER, 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_WRITE_APP_HEADER.Length)
                                    'calculate additional checksum of data packet
                                    Buffer.BlockCopy(BitConverter.GetBytes(CUShort(CalculateAdditionalCheckSum(aDataPackage, aDataPackage.Length - 1))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_WRITE_APP_HEADER.Length, 1)
                            End Select
                        ElseIf i = 1 Then
                            ' The length byte counts the 2 page-number bytes plus up to 6 page
                            ' bytes; a page of 4 bytes gives 6.
                            Buffer.BlockCopy(BitConverter.GetBytes(CShort(CByte(iCANMessageMaxDataBytesToSend + Math.Min(6, iDataPageSizeOrDataBytesToSendBackup)))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                            Buffer.BlockCopy(aDataToSendCommandBytes, 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, aDataToSendCommandBytes.Length)

                            ' The next packet continues from page byte 6, or from the end of a
                            ' shorter page.
                            iDataPageSendIndex = Math.Min(6, iDataPageSizeOrDataBytesToSendBackup)
                            Buffer.BlockCopy(aDataToSend, iDataOffsetToSend, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + aDataToSendCommandBytes.Length, iDataPageSendIndex)

                            'calculate additional checksum of data packet
                            Buffer.BlockCopy(BitConverter.GetBytes(CUShort(CalculateAdditionalCheckSum(aDataPackage, aDataPackage.Length - 1))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + aDataToSendCommandBytes.Length + iDataPageSendIndex, 1)
                        Else
                            ' Same chunk rule as the size computed above, so the packet array and
                            ' the bytes copied into it agree.
                            Dim iDataPageSendIndexChunk As Int32 = CInt(IIf(iDataPageSizeOrDataBytesToSendBackup - iDataPageSendIndex >= 8, 8, iDataPageSizeOrDataBytesToSendBackup - iDataPageSendIndex))

                            Buffer.BlockCopy(aDataToSend, iDataOffsetToSend + iDataPageSendIndex, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, iDataPageSendIndexChunk)
                            ' The length byte counts the chunk and, on the last packet, the 2 CRC
                            ' bytes as well: a final 2-byte chunk gives 4.
                            Buffer.BlockCopy(BitConverter.GetBytes(CShort(CByte(iDataPageSendIndexChunk + CInt(IIf(i = iDataPagesToTransfer - 1, iCANMessageMaxDataAdditionalCRCBytesToSend, 0))))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                            iDataPageSendIndex += iDataPageSendIndexChunk

                            Dim iCRCIndex As Int32 = 0
                            If i = iDataPagesToTransfer - 1 Then
                                ' The CRC follows the last chunk's data directly, and iCRCIndex
                                ' moves the checksum byte past it.
                                Buffer.BlockCopy(aDataToSendCommandCRCBytes, 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + iDataPageSendIndexChunk, aDataToSendCommandCRCBytes.Length)
                                iCRCIndex += aDataToSendCommandCRCBytes.Length
                            End If
                            'calculate additional checksum of data packet
                            Buffer.BlockCopy(BitConverter.GetBytes(CUShort(CalculateAdditionalCheckSum(aDataPackage, aDataPackage.Length - 1))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + iDataPageSendIndexChunk + iCRCIndex, 1)
                        End If
                    ' READY is built like INFO: a single packet whose reply is the payload plus 5
                    ' framing bytes.
                    Case enBootloaderCommands.CMD_BOOTLOADER_READY
                        iDataPageSizeOrDataBytesToSend = CMD_BOOTLOADER_READY.Length + iProtocolOverheadBytesCAN

                        ReDim aDataPackage(iDataPageSizeOrDataBytesToSend - 1)

                        Buffer.BlockCopy(CMD_MAGICNUMBER, 0, aDataPackage, 0, CMD_MAGICNUMBER.Length)
                        Buffer.BlockCopy(CMD_BOOTLOADER_CAN_TRANSMIT_ID, 0, aDataPackage, CMD_MAGICNUMBER.Length, CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length)

                        Buffer.BlockCopy(BitConverter.GetBytes(CUShort(CMD_BOOTLOADER_READY.Length)), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length, 1)
                        Buffer.BlockCopy(CMD_BOOTLOADER_READY, 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1, CMD_BOOTLOADER_READY.Length)

                        'calculate additional checksum of data packet
                        Buffer.BlockCopy(BitConverter.GetBytes(CUShort(CalculateAdditionalCheckSum(aDataPackage, aDataPackage.Length - 1))), 0, aDataPackage, CMD_MAGICNUMBER.Length + CMD_BOOTLOADER_CAN_TRANSMIT_ID.Length + 1 + CMD_BOOTLOADER_READY.Length, 1)

                        iDataBytesToReceive = iDataBytesToReceivePayload + iProtocolOverheadBytesCAN
                        SetTimeout(CMDBL_COMMAND_READY_Timeout)
                    Case Else
                        Return -25
                End Select

                ' Packets that expect no reply get a Nothing buffer and a receive count of 0, so
                ' TransferRawPacket only sends them.
                If iDataBytesToReceive <= 0 Then
                    iDataBytesWithCRCToReceive = 0
                    aDataPackageReceived = Nothing
                Else
                    iDataBytesWithCRCToReceive = iDataBytesToReceive
                    ReDim aDataPackageReceived(iDataBytesWithCRCToReceive - 1)
                End If

                ' iCurrentRetry is 0, so each packet is attempted once within a pass.
                For iDataRetries As Int32 = 0 To iCurrentRetry

                    ' Pass the data to the serial port
                    result = TransferRawPacket(aDataPackage, aDataPackage.Length, aDataPackageReceived, iDataBytesWithCRCToReceive)

                    ' The attempt message is shown only when a delegate is set and this is not the
                    ' first attempt.
                    If (Not InfoUpdateDelegate Is Nothing) And iDataRetries > 0 Then
                        DoInvokeInfoUpdate("  Attempt: " & iDataRetries + 1)
                    End If

                    'If we don't want to send and receive anything, just return
                    If iDataBytesWithCRCToReceive = 0 And iDataPagesToTransfer = 0 Then
                        RestoreTimeout()
                        Return RES_ERR_NOERROR
                    End If

                    ' With no reply expected there is nothing to check, so the loop moves on to
                    ' the next packet.
                    If iDataBytesWithCRCToReceive = 0 Then
                        Exit For
                    End If

                    ' Only a reply of exactly the expected length counts. It is checked for an
                    ' error message, and its payload is copied from index 4, past the magic byte,
                    ' the two ID bytes and the length byte. A short reply such as 12 of 15 bytes
                    ' takes the other branch.
                    If result = CInt(iDataBytesWithCRCToReceive) Then
                        bInvalidReceive = False

                        'check type of command for error message
                        bCommandFailed = CheckBootloaderCommandResultForErrorMessage(aDataPackageReceived)

                        'copy raw data message to output
                        Buffer.BlockCopy(aDataPackageReceived, 4, aDataToReceive, 0, iDataBytesToReceivePayload)

                        Exit For

                    Else
                        ' A wrong-length reply asks for another pass. For writes this resends
                        ' every packet from the command packet onward.
                        bInvalidReceive = True
                        bTransferRepeatTwoRetries = True

                        Dim sTmp As String

                        sTmp = ""
                        For x = 0 To aDataPackageReceived.Length - 1
                            sTmp = sTmp & Format(aDataPackageReceived(x), "X2") & " "
                        Next
                    End If
                Next
            Next

            ' A pass without a length error ends the loop, even when the reply carried an error
            ' message.
            If bTransferRepeatTwoRetries = False Then Exit For
            Application.DoEvents()
        Next

        ' Puts back the timeout that the SetTimeout calls changed.
        RestoreTimeout()
        'Evaluate the communication status.
        If bCommandFailed Then
            ' An error in a correctly sized reply takes priority over the length check.
            Return -1
        ElseIf bInvalidReceive Then
            ' Reached only when the final pass still got a reply of the wrong length.
            Return -2
        Else
            ' A positive count loses the 5 framing bytes: a 15-byte INFO reply returns 10. A zero
            ' or negative value from TransferRawPacket is passed through unchanged.
            Return CInt(IIf(result > 0, result - iProtocolOverheadBytesCAN, result))
        End If
    End Function

    ''' <summary>
    ''' Wakes the adapter before the base class queries the device. The Finally sets
    ''' MultiDeviceSupport on the ByRef structure whether the base call returns or throws.
    ''' </summary>
    Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As Integer
        USB2LogicDrive.SendSystemWakeUp(oSerial, 65000)
        Try
            Return MyBase.GetBootloaderInfo(oBootloaderInfo)
        Finally
            oBootloaderInfo.MultiDeviceSupport = True
        End Try
    End Function

    ''' <summary>
    ''' Single pages and the ready command use a wake-up value of 10000, while the bulk and header
    ''' paths below use 65000.
    ''' </summary>
    Public Overrides Function WriteSinglePage(ByVal btarSingleFlashPageData As Byte(), ByVal oEndian As IBootloader.enEndian, ByVal iPageSize As Integer, ByVal iPageNum As Integer) As Integer
        USB2LogicDrive.SendSystemWakeUp(oSerial, 10000)
        Return MyBase.WriteSinglePage(btarSingleFlashPageData, oEndian, iPageSize, iPageNum)
    End Function

    ''' <summary>
    ''' Wakes the adapter before the bulk write, and passes the base class 50000 as its wake-up time
    ''' unless the caller supplied a value of 0 or more.
    ''' </summary>
    Public Overrides Function WritePages(
                                    ByVal btarFlashData As Byte(),
                                    ByVal oEndian As IBootloader.enEndian,
                                    ByVal iPageSize As Integer,
                                    ByVal iStartAddressResetVectorsOffset As Integer,
                                    ByVal iLengthResetVectors As Integer,
                                    ByVal iStartAddressAppHeaderOffset As Integer,
                                    ByVal iLengthAppHeader As Integer,
                                    ByVal lstExcludeFlashDataAddressRange As List(Of IBootloader.SFlashDataRange),
                                    ByVal iStartOffset As Integer,
                                    ByVal iLength As Integer,
                                    Optional ByVal iSendWakeUpTime As Integer = -1) As Integer
        USB2LogicDrive.SendSystemWakeUp(oSerial, 65000)
        If iSendWakeUpTime < 0 Then iSendWakeUpTime = 50000
        Return MyBase.WritePages(btarFlashData, oEndian, iPageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength, iSendWakeUpTime)
    End Function

    ''' <summary>
    ''' Wake-ups requested by the base class go out through the adapter with the 65000 value.
    ''' </summary>
    Protected Overrides Sub SendWakeUp()
        USB2LogicDrive.SendSystemWakeUp(oSerial, 65000)
    End Sub

    ''' <summary>
    ''' Wakes the adapter, then lets the base class write the application header.
    ''' </summary>
    Public Overrides Function WriteAppHeader(ByVal btarFlashData As Byte(), ByVal iTimeout As Integer, ByVal oEndian As IBootloader.enEndian, ByVal iPageSize As Integer, ByVal iStartAddressAppHeaderOffset As Integer) As Integer
        USB2LogicDrive.SendSystemWakeUp(oSerial, 65000)
        Return MyBase.WriteAppHeader(btarFlashData, iTimeout, oEndian, iPageSize, iStartAddressAppHeaderOffset)
    End Function

    ''' <summary>
    ''' Wakes the adapter with 10000 before the base class sends the ready command.
    ''' </summary>
    Public Overrides Function SendReadyCommand() As Integer
        USB2LogicDrive.SendSystemWakeUp(oSerial, 10000)
        Return MyBase.SendReadyCommand()
    End Function

#End Region

End Class
End Namespace
