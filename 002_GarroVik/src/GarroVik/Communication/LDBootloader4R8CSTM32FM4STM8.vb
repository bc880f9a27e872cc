' Drives a serial flash bootloader protocol for several microcontroller families: it configures
' the port, builds command frames and programs flash one page at a time. GetBootloaderInfo should
' run first, because it records page size, page count and the reset-vector write timeout in
' SLDBootloaderInfo, which the overloads taking StructBootloaderInfo cast back out, and it also
' sets the shared reset-vector timeout. Every write or control method ends up in the
' eight-argument TransferData, which frames opcode, big-endian page number, payload and big-endian
' CRC-16, applies a command-specific timeout and hands the frame to TransferRawPacket for the
' retried send and fixed-length read. Callers then compare the reply with the expected echo byte
' and reduce the outcome to 0 or -1.
Imports System.ComponentModel

Namespace Garrovik.Communication

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class LDBootloader4R8CSTM32FM4STM8
        Inherits UnknownBootloader

#Region " Variables/Enums/Structs "

        ''' <summary>
        ''' Device parameters decoded from the CMD_BOOTLOADER_INFO reply by GetBootloaderInfo and
        ''' stored in StructBootloaderInfo.SpecificBootloaderInfo, from which the write overloads
        ''' cast it back to get PageSize and Max_WRITERESETV_Timeout.
        ''' </summary>
        Public Structure SLDBootloaderInfo
            Public MCUModel As enMCU_Model
            ''' <summary>
            ''' Flash page size in bytes, decoded as 1 shifted left by the low three bits of reply
            ''' byte 4, so it lies between 1 and 128 before the range check.
            ''' </summary>
            Public PageSize As Int32
            Public PagesNum As Int32
            ''' <summary>
            ''' Reply byte 7 multiplied by TIMEOUT_PARAMETER_COMMIT, or -1 when the reply carries no
            ''' such byte; the write methods treat any value of 0 or less as "use the 18000
            ''' default".
            ''' </summary>
            Public Max_WRITERESETV_Timeout As Int32
        End Structure

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
        Public Enum enBootloaderCommands
            CMD_BOOTLOADER_INFO
            CMD_BOOTLOADER_WRITE_RESET_VECTOR
            CMD_BOOTLOADER_WRITE_PAGE
            CMD_BOOTLOADER_WRITE_APP_HEADER
            CMD_BOOTLOADER_READY
        End Enum

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
        Public Enum enMCU_Model
            MCU_MODEL_UNKNOWN = &H0
            MCU_MODEL_RENESAS21254_OR_RENESAS2125_LOW_VAL = &H350
            MCU_MODEL_RENESAS21256 = &H351
            MCU_MODEL_RENESAS21257 = &H352
            MCU_MODEL_RENESAS21258 = &H353
            MCU_MODEL_RENESAS212B7_OR_RENESAS212B_LOW_VAL = &H3B0
            MCU_MODEL_RENESAS212B8 = &H3B1
            MCU_MODEL_RENESAS212BA = &H3B2
            MCU_MODEL_RENESAS212BC = &H3B3
            MCU_MODEL_RENESAS212D7_OR_RENESAS212D_LOW_VAL = &H3D0
            MCU_MODEL_RENESAS212D8 = &H3D1
            MCU_MODEL_RENESAS212DA = &H3D2
            MCU_MODEL_RENESAS212DC = &H3D3
            MCU_MODEL_STM32F100RB = &H600
            MCU_MODEL_STM32F100VC = &H601
            MCU_MODELPIC18LFK22_LOW_VAL_OR_PIC18F44K22 = &H700
            MCU_MODELPIC18F45K22 = &H701
            MCU_MODELPIC18F46K22 = &H702
            MCU_MODELMB9BF166NPMC = &H800
            MCU_MODELMB9BF167NPMC = &H801
            MCU_MODELMB9BF168NPMC = &H802
        End Enum

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
        Public Enum enCPUManufacturer
            Renesas
        End Enum

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
        Public Enum enCPUTypesRenesas
            Renesas_21257
            Renesas_21258
        End Enum

        ''' <summary>
        ''' Timeouts handed to SetTimeout per command; INFO gets a short one, READY the longest, and
        ''' RestoreTimeout undoes them after each exchange.
        ''' </summary>
        Private Const BOOTLOADER_COMMAND_TIMEOUT_GENERAL As Int32 = 3000
        Private Const BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF As Int32 = 150
        Private Const BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY As Int32 = 8000

        ''' <summary>
        ''' Fallback for reset-vector writes when neither the info reply nor the caller supplies a
        ''' timeout.
        ''' </summary>
        Private Const WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT As Int32 = 18000
        Private Const WRITEFLASHPAGE_TIMEOUT_GENERAL As Int32 = 100

        ''' <summary>
        ''' Shared state: written by GetBootloaderInfo and by every write method that takes a
        ''' timeout, read only when TransferData frames a CMD_BOOTLOADER_WRITE_RESET_VECTOR, so the
        ''' last value set persists between calls.
        ''' </summary>
        Private iCMDBL_WRITE_RESETV_Timeout As Int32 = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT

        Private Property WRITEFLASHPAGE_WRITE_RESETVECTORS_Timeout() As Int32
            Get
                Return iCMDBL_WRITE_RESETV_Timeout
            End Get
            Set(ByVal iTimeout As Int32)
                iCMDBL_WRITE_RESETV_Timeout = iTimeout
            End Set
        End Property

        ''' <summary>
        ''' Opcode prefixes. INFO and READY are sent exactly as these two bytes; the three write
        ''' opcodes form the first byte of a frame that TransferData extends with page number,
        ''' payload and CRC.
        ''' </summary>
        Private CMD_BOOTLOADER_INFO() As Byte = {96, 0}
        Private CMD_BOOTLOADER_WRITE_RESET_VECTOR() As Byte = {48}
        Private CMD_BOOTLOADER_WRITE_PAGE() As Byte = {32}
        Private CMD_BOOTLOADER_WRITE_APP_HEADER() As Byte = {56}
        Private CMD_BOOTLOADER_READY() As Byte = {64, 0}
        ''' <summary>
        ''' A successful reply to each write or ready command is the single opcode byte echoed back;
        ''' READY needs its own one-byte array because its command array has two bytes.
        ''' </summary>
        Private CMD_BOOTLOADER_READY_RESULT() As Byte = {64}
        ''' <summary>
        ''' A one-byte reply equal to this value marks a device-side failure; TransferData then
        ''' returns -1 and GetBootloaderInfo tests for it too.
        ''' </summary>
        Private CMD_BOOTLOADER_ERROR() As Byte = {0}

#End Region

#Region " Communication functions, Serial Interface"

        ''' <summary>
        ''' Without a delegate, DoInvokeInfoUpdate progress messages have no target.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As SerialPortWrapper)
            oSerial = oSerialInterfaceInstance
        End Sub

        ''' <summary>
        ''' Stores the progress delegate so progress text such as retry attempts can be reported.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As SerialPortWrapper, _
                       ByVal dInfoUpdate As IBootloader.delegateFlashToolInfoUpdate)
            oSerial = oSerialInterfaceInstance
            Me.oInfoDelegate = dInfoUpdate
        End Sub

        Public Overrides Function GetDeviceType() As EnumBootloaderClass
            ' Identifies this implementation to code that selects a bootloader by class.
            Return EnumBootloaderClass.LD__R8C_STM32_FM4_STM8
        End Function

        ''' <summary>
        ''' Returns 0 when all port settings were applied and -10 if setting any of them threw; the
        ''' read and write timeouts come from the current iTimeoutRead and iTimeoutWrite values.
        ''' </summary>
        Protected Overrides Function InitSerialInterface() As Int32
            Try
                With oSerial
                    .DtrEnable = False          'Com-Port does not reset
                    ' 115200 baud, 8 data bits, no parity, one stop bit.
                    .BaudRate = 115200
                    .Parity = SerialPortWrapper.EParity.None
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One
                    .ReadTimeout = iTimeoutRead
                    .WriteTimeout = iTimeoutWrite
                End With
            Catch exp As Exception
                Return -10
            End Try

            Return 0
        End Function

        ''' <summary>
        ''' Sends a whole frame and reads exactly iBytesToReceive bytes, retrying the full exchange.
        ''' Returns the byte count from the last read (0 if nothing was ever read) or -1 if any
        ''' serial call threw; TransferData treats any count other than the requested one as a
        ''' failed attempt.
        ''' </summary>
        Friend Function TransferRawPacket(ByRef aPacketToSend() As Byte, _
                                          ByVal iBytesToSend As Int32, _
                                          ByRef aPacketToReceive() As Byte, _
                                          ByVal iBytesToReceive As Int32) As Int32

            Dim iBytesRead As Int32 = 0
            Dim lWaitResult As Int64

            Try
                ' The bound is inclusive, so iTransferRetriesRawPacket = 2 gives three attempts.
                For iRetry As Int32 = 0 To iTransferRetriesRawPacket
                    ' Both buffers are flushed before each attempt so leftover bytes from an
                    ' earlier or timed-out exchange cannot be read as this reply.
                    oSerial.DiscardInBuffer()
                    oSerial.DiscardOutBuffer()
                    oSerial.Write(aPacketToSend, 0, iBytesToSend)
                    ' A negative result means the expected bytes did not arrive in time; the
                    ' attempt is repeated without reading.
                    lWaitResult = WaitForBytesReceived(iBytesToReceive)
                    If lWaitResult >= 0 Then
                        iBytesRead = oSerial.Read(aPacketToReceive, 0, iBytesToReceive)
                        ' A short read counts as a failure and triggers the next attempt; only an
                        ' exact count leaves the loop.
                        If iBytesRead <> iBytesToReceive Then Continue For
                        Exit For
                    End If
                    ' Lets the message loop run between attempts so the UI stays responsive during
                    ' long waits.
                    Application.DoEvents()
                Next
                Return iBytesRead
            Catch exp As Exception
                Return -1
            End Try

        End Function

#End Region

        ''' <summary>
        ''' Offset-based entry point: derives the page number from a page-aligned offset and
        ''' forwards to the overload that takes it. Example: offset 256 with page size 128 gives
        ''' page 2, while offset 300 returns -26. A size of 0 (the INFO and READY paths) skips the
        ''' check and uses page 0.
        ''' </summary>
        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, _
                                     ByRef aDataToSend() As Byte, _
                                     ByVal iDataOffsetToSend As Int32, _
                                     ByVal iDataPageSizeOrDataBytesToSend As Int32, _
                                     ByVal oEndian As IBootloader.enEndian, _
                                     ByRef aDataToReceive() As Byte, _
                                     ByVal iDataBytesToReceive As Int32) As Int32

            Dim iPageNum As Int32 = 0

            If (iDataPageSizeOrDataBytesToSend > 0) AndAlso (iDataOffsetToSend Mod iDataPageSizeOrDataBytesToSend <> 0) Then Return -26

            If iDataPageSizeOrDataBytesToSend > 0 Then
                iPageNum = iDataOffsetToSend \ iDataPageSizeOrDataBytesToSend
            End If

            Return TransferData(oBootloaderCommand, _
                                 aDataToSend, _
                                 iDataOffsetToSend, _
                                 iDataPageSizeOrDataBytesToSend, _
                                 iPageNum, _
                                 oEndian, _
                                 aDataToReceive, _
                                 iDataBytesToReceive)
        End Function

        ''' <summary>
        ''' Builds and sends one command frame and reads a fixed-size reply into aDataToReceive.
        ''' Returns the received byte count, -1 when the device answered with the error byte, -2
        ''' when no attempt produced the full reply, -5 or -6 for out-of-range sizes, -25 for an
        ''' unsupported command and -26 for a misaligned offset. With iDataBytesToReceive = 0 it
        ''' returns 0 after the first send without reading or checking any reply.
        ''' </summary>
        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, _
                                     ByRef aDataToSend() As Byte, _
                                     ByVal iDataOffsetToSend As Int32, _
                                     ByVal iDataPageSizeOrDataBytesToSend As Int32, _
                                     ByVal iDataPageNumToSend As Int32, _
                                     ByVal oEndian As IBootloader.enEndian, _
                                     ByRef aDataToReceive() As Byte, _
                                     ByVal iDataBytesToReceive As Int32) As Int32

            Dim aBuffer() As Byte
            Dim iReturn As Int32

            Dim bError As Boolean = False

            Dim bBootloaderCommandSuccessful As Boolean = False
            Dim bBootloaderCommandError As Boolean = False

            Dim iDataBytesToSend As Int32 = iDataPageSizeOrDataBytesToSend

            ' Payload must be 0 to 255 bytes and the reply 0 to 254 bytes; larger values are
            ' rejected before anything is sent.
            If (iDataBytesToSend < 0) Or (iDataBytesToSend > 255) Then Return -5

            If (iDataBytesToReceive < 0) Or (iDataBytesToReceive > 254) Then Return -6

            Dim iBytesToReceive As Int32
            Dim aBytesToReceive() As Byte
            ' A zero-length reply needs no buffer; this case triggers the early return inside the
            ' send loop.
            If iDataBytesToReceive <= 0 Then
                iBytesToReceive = 0
                aBytesToReceive = Nothing
            Else
                iBytesToReceive = iDataBytesToReceive
                ReDim aBytesToReceive(iBytesToReceive - 1)
            End If

            ' Despite their names, these are the sizes of the two 2-byte fields of a write frame:
            ' aLengthValue carries the CRC and aLengthIndex the page number.
            Dim iLengthByteValue As Int32 = 2            'a Bootloader command requires 2 bytes
            Dim iLengthByteIndex As Int32 = 2

            ' Turns the payload size into the full frame size. Example: a 128-byte page write is 1
            ' opcode + 2 page-number bytes + 128 data + 2 CRC bytes = 133 bytes, while INFO and
            ' READY are just their two command bytes.
            Select Case oBootloaderCommand
                Case enBootloaderCommands.CMD_BOOTLOADER_READY
                    iDataBytesToSend = CMD_BOOTLOADER_READY.Length
                Case enBootloaderCommands.CMD_BOOTLOADER_INFO
                    iDataBytesToSend = CMD_BOOTLOADER_INFO.Length
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                    iDataBytesToSend = CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + iLengthByteValue + iDataBytesToSend + iLengthByteIndex
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                    iDataBytesToSend = CMD_BOOTLOADER_WRITE_PAGE.Length + iLengthByteValue + iDataBytesToSend + iLengthByteIndex
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    iDataBytesToSend = CMD_BOOTLOADER_WRITE_APP_HEADER.Length + iLengthByteValue + iDataBytesToSend + iLengthByteIndex
                Case Else
                    Return -25
            End Select

            ' The frame buffer is sized exactly; the Array.Copy calls below fill it from index 0
            ' with no gaps.
            ReDim aBuffer(iDataBytesToSend - 1)

            If (iDataPageSizeOrDataBytesToSend > 0) AndAlso (iDataOffsetToSend Mod iDataPageSizeOrDataBytesToSend <> 0) Then Return -26

            Dim aLengthIndex(1) As Byte
            Dim aLengthValue(1) As Byte

            Dim aPageNumIndexForTransfer() As Byte
            Dim aPageNumIndexForChecksum() As Byte
            Dim iChecksum As Int32
            Dim aBytesToChecksum() As Byte
            Dim aChecksumBytes() As Byte
            Dim iX As Int32

            ' Only the three write commands carry a page number and CRC, so INFO and READY skip
            ' this block.
            Select Case oBootloaderCommand
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    'use Bitconverter.GetBytes() instead of FileUtility.ConvertInteger2ByteArray() to avoid exceptions being thrown at conversion if higher byte
                    'are non-zero (e.g. 16 bit uint converted to 8 bit uint)
                    aPageNumIndexForChecksum = BitConverter.GetBytes(CUShort(iDataPageNumToSend))
                    ' Whatever the host byte order, aLengthIndex ends up big-endian and
                    ' aPageNumIndexForTransfer little-endian; e.g. page 2 becomes 00 02 and 02 00.
                    ' The page number is cut to 16 bits by CUShort, so values above 65535 throw
                    ' there.
                    ReDim aPageNumIndexForTransfer(aPageNumIndexForChecksum.Length - 1)
                    ReDim aLengthIndex(aPageNumIndexForChecksum.Length - 1)
                    For iX = 0 To aPageNumIndexForChecksum.Length - 1
                        If BitConverter.IsLittleEndian Then
                            aLengthIndex(aLengthIndex.Length - 1 - iX) = aPageNumIndexForChecksum(iX)
                            aPageNumIndexForTransfer(iX) = aPageNumIndexForChecksum(iX)
                        Else
                            aPageNumIndexForTransfer(aPageNumIndexForTransfer.Length - 1 - iX) = aPageNumIndexForChecksum(iX)
                            aLengthIndex(iX) = aPageNumIndexForChecksum(iX)
                        End If
                    Next
                    ' CRC input is the 2-byte page number followed by the payload. oEndian only
                    ' decides which order the page number has here: BigEndian uses 00 02,
                    ' LittleEndian and UNKNOWN use 02 00. The frame itself always carries the
                    ' big-endian form.
                    ReDim aBytesToChecksum(aPageNumIndexForTransfer.Length + iDataPageSizeOrDataBytesToSend - 1)
                    Select Case oEndian
                        Case IBootloader.enEndian.BigEndian
                            Array.Copy(aLengthIndex, 0, aBytesToChecksum, 0, aLengthIndex.Length)
                        Case IBootloader.enEndian.LittleEndian, IBootloader.enEndian.UNKNOWN
                            Array.Copy(aPageNumIndexForTransfer, 0, aBytesToChecksum, 0, aPageNumIndexForTransfer.Length)
                    End Select
                    Array.Copy(aDataToSend, iDataOffsetToSend, aBytesToChecksum, aPageNumIndexForTransfer.Length, iDataPageSizeOrDataBytesToSend)
                    ' CRC-16/CCITT with start value &HFFFF over the whole checksum buffer.
                    iChecksum = CalculateChecksumCRC16CCITT(aBytesToChecksum, 0, aBytesToChecksum.Length, &HFFFF)
                    aChecksumBytes = BitConverter.GetBytes(CUShort(iChecksum))
                    ' The CRC is stored high byte first on either host byte order, so 0x1D0F is
                    ' sent as 1D 0F.
                    ReDim aLengthValue(aChecksumBytes.Length - 1)
                    If BitConverter.IsLittleEndian Then
                        For iX = 0 To aChecksumBytes.Length - 1
                            aLengthValue(aLengthValue.Length - 1 - iX) = aChecksumBytes(iX)
                        Next
                    Else
                        Array.Copy(aChecksumBytes, 0, aLengthValue, 0, aChecksumBytes.Length)
                    End If
            End Select

            ' Layout for every write command: opcode, page number, payload taken from aDataToSend
            ' at iDataOffsetToSend, then CRC. Each command also sets its own timeout, which must
            ' be paired with the RestoreTimeout after the loop.
            Select Case oBootloaderCommand
                Case enBootloaderCommands.CMD_BOOTLOADER_INFO
                    Array.Copy(CMD_BOOTLOADER_INFO, 0, aBuffer, 0, iDataBytesToSend)
                    SetTimeout(BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF)
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                    Array.Copy(CMD_BOOTLOADER_WRITE_RESET_VECTOR, 0, aBuffer, 0, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length)
                    Array.Copy(aLengthIndex, 0, aBuffer, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length, aLengthIndex.Length)
                    Array.Copy(aDataToSend, iDataOffsetToSend, aBuffer, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + aLengthIndex.Length, iDataPageSizeOrDataBytesToSend)
                    Array.Copy(aLengthValue, 0, aBuffer, CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length + aLengthIndex.Length + iDataPageSizeOrDataBytesToSend, aLengthValue.Length)
                    ' Reset-vector writes use the shared property, i.e. whatever GetBootloaderInfo
                    ' or the last write method stored in it.
                    SetTimeout(WRITEFLASHPAGE_WRITE_RESETVECTORS_Timeout)

                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                    Array.Copy(CMD_BOOTLOADER_WRITE_PAGE, 0, aBuffer, 0, CMD_BOOTLOADER_WRITE_PAGE.Length)
                    Array.Copy(aLengthIndex, 0, aBuffer, CMD_BOOTLOADER_WRITE_PAGE.Length, aLengthIndex.Length)
                    Array.Copy(aDataToSend, iDataOffsetToSend, aBuffer, CMD_BOOTLOADER_WRITE_PAGE.Length + aLengthIndex.Length, iDataPageSizeOrDataBytesToSend)
                    Array.Copy(aLengthValue, 0, aBuffer, CMD_BOOTLOADER_WRITE_PAGE.Length + aLengthIndex.Length + iDataPageSizeOrDataBytesToSend, aLengthValue.Length)
                    SetTimeout(WRITEFLASHPAGE_TIMEOUT_GENERAL)

                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    Array.Copy(CMD_BOOTLOADER_WRITE_APP_HEADER, 0, aBuffer, 0, CMD_BOOTLOADER_WRITE_APP_HEADER.Length)
                    Array.Copy(aLengthIndex, 0, aBuffer, CMD_BOOTLOADER_WRITE_APP_HEADER.Length, aLengthIndex.Length)
                    Array.Copy(aDataToSend, iDataOffsetToSend, aBuffer, CMD_BOOTLOADER_WRITE_APP_HEADER.Length + aLengthIndex.Length, iDataPageSizeOrDataBytesToSend)
                    Array.Copy(aLengthValue, 0, aBuffer, CMD_BOOTLOADER_WRITE_APP_HEADER.Length + aLengthIndex.Length + iDataPageSizeOrDataBytesToSend, aLengthValue.Length)
                    SetTimeout(WRITEFLASHPAGE_TIMEOUT_GENERAL)

                Case enBootloaderCommands.CMD_BOOTLOADER_READY
                    Array.Copy(CMD_BOOTLOADER_READY, 0, aBuffer, 0, iDataBytesToSend)
                    SetTimeout(BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY)

                Case Else
                    Return -25

            End Select

            Application.DoEvents()

            ' Inclusive bound: TransferRetriesData = 1 gives two frame-level attempts, each of
            ' which already includes TransferRawPacket's own retries.
            For iRetry As Int32 = 0 To iTransferRetriesData

                iReturn = TransferRawPacket(aBuffer, aBuffer.Length, aBytesToReceive, iBytesToReceive)

                Application.DoEvents()
                ' Progress is reported only from the second attempt on, numbered from 1, so the
                ' first retry shows "Attempt: 2".
                If (InfoUpdateDelegate IsNot Nothing) And (iRetry > 0) Then DoInvokeInfoUpdate("  Attempt: " & iRetry + 1)

                'Special case
                If iBytesToReceive = 0 Then Return 0

                ' A reply of exactly the requested length ends the loop; it is then checked for
                ' the single error byte and copied to the caller, whose array must hold at least
                ' iReturn bytes.
                If iReturn = iBytesToReceive Then
                    bError = False
                    bBootloaderCommandError = CheckBootloaderCommandResultForErrorMessage(aBytesToReceive)
                    Array.Copy(aBytesToReceive, 0, aDataToReceive, 0, iReturn)
                    Exit For
                Else
                    bError = True
                    Dim sExpectedByteString As String = ""
                    For i As Int32 = 0 To aBytesToReceive.Length - 1
                        sExpectedByteString = sExpectedByteString & Format(aBytesToReceive(i), "X2") & " "
                    Next
                End If

            Next

            ' Undoes the command-specific SetTimeout above.
            RestoreTimeout()

            ' The device error byte takes precedence over a transport failure in the result code.
            If bBootloaderCommandError Then Return -1
            If bError Then Return -2

            Return iReturn

        End Function

        ''' <summary>
        ''' Same as the offset-based overload with offset 0, so page number 0 is sent for write
        ''' commands.
        ''' </summary>
        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, _
                                     ByRef aDataToSend() As Byte, _
                                     ByVal iDataPageSizeOrDataBytesToSend As Int32, _
                                     ByVal oEndian As IBootloader.enEndian, _
                                     ByRef aDataToReceive() As Byte, _
                                     ByVal iDataBytesToReceive As Int32) As Int32

            Return TransferData(oBootloaderCommand, aDataToSend, 0, iDataPageSizeOrDataBytesToSend, oEndian, aDataToReceive, iDataBytesToReceive)
        End Function

        ''' <summary>
        ''' For payload-free commands such as INFO and READY: sends no data, offset 0, page 0.
        ''' </summary>
        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, _
                                    ByVal oEndian As IBootloader.enEndian, _
                                     ByRef aDataToReceive() As Byte, _
                                     ByVal iDataBytesToReceive As Int32) As Int32
            Return TransferData(oBootloaderCommand, New Byte() {}, 0, 0, 0, oEndian, aDataToReceive, iDataBytesToReceive)
        End Function

        ''' <summary>
        ''' The size argument is not used: the payload length is the full aDataToSend length and the
        ''' reply length is the full aDataToReceive length, with page number 0.
        ''' </summary>
        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, _
                                     ByRef aDataToSend() As Byte, _
                                     ByVal iDataPageSizeToSend As Int32, _
                                     ByVal oEndian As IBootloader.enEndian, _
                                     ByRef aDataToReceive() As Byte) As Int32
            Return TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, 0, oEndian, aDataToReceive, aDataToReceive.Length)
        End Function

#Region " Basic protocol functions, Firmware "

        ''' <summary>
        ''' Queries the device and decodes version, MCU model, page size, page count and
        ''' reset-vector timeout into oBootloaderInfo. It also stores the result in
        ''' oStructBootloaderInfo and updates the shared reset-vector timeout. Returns 0 on success,
        ''' -5 if no usable answer came, -25 for a page size outside 8 to 8192, and -20, -15 or -10
        ''' if decoding byte 4, bytes 5 to 6 or byte 7 threw.
        ''' </summary>
        Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As Int32

            Dim aBytesRec() As Byte
            Dim iReturn As Int32
            Dim iError As Int32 = 0
            Dim iBytesToReceive As Int32

            ReDim aBytesRec(0)
            Dim oSpecificBootloerInfo As SLDBootloaderInfo
            ' The first request asks for 8 reply bytes, which include the byte-7 timeout.
            iBytesToReceive = 8
            ReDim aBytesRec(iBytesToReceive - 1)

            iReturn = 0

            DoInvokeInfoUpdate("Reading bootloader info...")

            iReturn = TransferData(enBootloaderCommands.CMD_BOOTLOADER_INFO, Communication.IBootloader.enEndian.UNKNOWN, aBytesRec, aBytesRec.Length)

            Dim bInvalidAnswer As Boolean = iReturn <= 0
            Dim bErrorCode As Boolean = (iReturn = CMD_BOOTLOADER_ERROR.Length) AndAlso _
                                        (ConvertByteArray2Int(aBytesRec, 0, iReturn, False, False) = _
                                         ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, 0, CMD_BOOTLOADER_ERROR.Length, False, False))
            ' On a failed or error answer the command is repeated expecting 7 bytes; that shorter
            ' buffer later fails the Length > 7 test, so the default reset-vector timeout is used.
            If bInvalidAnswer Or bErrorCode Then
                Application.DoEvents()
                iBytesToReceive = 7
                ReDim aBytesRec(iBytesToReceive - 1)
                iReturn = 0

                'Extra Command to reset commit hold down mode
                iReturn = TransferData(enBootloaderCommands.CMD_BOOTLOADER_INFO, Communication.IBootloader.enEndian.UNKNOWN, aBytesRec, aBytesRec.Length)
            End If
            Application.DoEvents()

            Dim bValidAnswer As Boolean = iReturn > 0
            bErrorCode = (iReturn = CMD_BOOTLOADER_ERROR.Length) AndAlso _
                         (ConvertByteArray2Int(aBytesRec, 0, iReturn, False, False) = _
                          ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, 0, CMD_BOOTLOADER_ERROR.Length, False, False))
            ' Both version and layout come from the first reply bytes: bytes 0 and 1 are major and
            ' minor, and from version 1.3.0 on bytes 2 and 3 are the model code instead of an old
            ' CPU-type pair.
            If bValidAnswer Or bErrorCode Then
                oBootloaderInfo.SWVersion = New System.Version(CInt(aBytesRec(0)), CInt(aBytesRec(1)), 0)

                'RenesasBL_20 devices introduced a different command format for CMD_BOOTLOADER_INFO (app_mn/app_mj/app_mr instead of bootloaderMN/MJ/MR)
                If oBootloaderInfo.SWVersion >= New System.Version("1.3.0") Then
                    oBootloaderInfo.MCUModel = CType(ConvertByteArray2Int(aBytesRec, 2, 2, True, False), enMCU_Model)
                Else
                    ' Older devices report a CPU-type pair: 0.0 maps to 21257, 0.1 to 21258, and
                    ' anything else to unknown.
                    Dim oOldCPUType As New System.Version(CInt(aBytesRec(2)), CInt(aBytesRec(3)), 0)

                    If oOldCPUType = New System.Version(0 & "." & 0 & ".0") Then
                        oBootloaderInfo.MCUModel = enMCU_Model.MCU_MODEL_RENESAS21257
                    ElseIf oOldCPUType = New System.Version(0 & "." & 1 & ".0") Then
                        oBootloaderInfo.MCUModel = enMCU_Model.MCU_MODEL_RENESAS21258
                    Else
                        oBootloaderInfo.MCUModel = enMCU_Model.MCU_MODEL_UNKNOWN
                    End If
                End If
                oSpecificBootloerInfo.MCUModel = CType(CInt(oBootloaderInfo.MCUModel), enMCU_Model)

                '[Page Size is byte 4]
                Dim iType2 As Int32 = 0
                Dim btPageSizeExp As Byte = 1
                Try
                    If iError >= 0 Then
                        iType2 = ConvertByteArray2Int(aBytesRec, 4, 1, False, False)
                        ' Only the low three bits of byte 4 count. Example: byte 4 = 5 gives 1 <<
                        ' 5 = 32 bytes, while a value of 2 gives 4, which fails the lower bound
                        ' and sets -25.
                        oSpecificBootloerInfo.PageSize = btPageSizeExp << (iType2 And 7)
                        If (oSpecificBootloerInfo.PageSize < 8) Or (oSpecificBootloerInfo.PageSize > 8192) Then iError = -25
                    End If
                Catch exp As Exception
                    iError = -20
                End Try

                '[Number of Pages is byte 5]
                Try
                    ' Skipped once an earlier step has set an error, so the error code reports the
                    ' first field that failed.
                    If iError >= 0 Then oSpecificBootloerInfo.PagesNum = ConvertByteArray2Int(aBytesRec, 5, 2, True, False)
                Catch exp As Exception
                    iError = -15
                End Try

                ' The timeout byte is used only when the device is version 1.3.0 or later, the
                ' 8-byte request was the one answered and no earlier error occurred; otherwise the
                ' 18000 default is restored so a value from a previous device does not carry over.
                If (iError >= 0) And (oBootloaderInfo.SWVersion >= New System.Version("1.3.0")) And (aBytesRec.Length > 7) Then
                    '[Write reset_v timout is byte 7]
                    Try
                        ' Byte 7 is scaled by TIMEOUT_PARAMETER_COMMIT; e.g. a byte of 10 gives 10
                        ' times that factor.
                        oSpecificBootloerInfo.Max_WRITERESETV_Timeout = ConvertByteArray2Int(aBytesRec, 7, 1, False, False) * TIMEOUT_PARAMETER_COMMIT
                        WRITEFLASHPAGE_WRITE_RESETVECTORS_Timeout = oSpecificBootloerInfo.Max_WRITERESETV_Timeout
                    Catch exp As Exception
                        iError = -10
                    End Try
                Else
                    oSpecificBootloerInfo.Max_WRITERESETV_Timeout = -1
                    WRITEFLASHPAGE_WRITE_RESETVECTORS_Timeout = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT
                End If

            Else
                iError = -5
            End If

            ' Chooses the family by the range the model code falls in: 0x350 to 0x3D3 is R8C,
            ' 0x600 to 0x601 STM32, 0x800 to 0x802 FM4 and 0x700 to 0x702 PIC. A code in no range
            ' leaves BootloaderType as the caller passed it. This also runs after a failed query,
            ' on the MCUModel the caller supplied.
            Select Case True
                Case CInt(oBootloaderInfo.MCUModel) = enMCU_Model.MCU_MODEL_UNKNOWN
                    oBootloaderInfo.BootloaderType = EnumBootloader.Unknown
                    Exit Select
                Case (CInt(oBootloaderInfo.MCUModel) >= enMCU_Model.MCU_MODEL_RENESAS21254_OR_RENESAS2125_LOW_VAL) And (CInt(oBootloaderInfo.MCUModel) <= enMCU_Model.MCU_MODEL_RENESAS212DC)
                    oBootloaderInfo.BootloaderType = EnumBootloader.R8C
                    Exit Select
                Case (CInt(oBootloaderInfo.MCUModel) >= enMCU_Model.MCU_MODEL_STM32F100RB) And (CInt(oBootloaderInfo.MCUModel) <= enMCU_Model.MCU_MODEL_STM32F100VC)
                    oBootloaderInfo.BootloaderType = EnumBootloader.STM32
                    Exit Select
                Case (CInt(oBootloaderInfo.MCUModel) >= enMCU_Model.MCU_MODELMB9BF166NPMC) And (CInt(oBootloaderInfo.MCUModel) <= enMCU_Model.MCU_MODELMB9BF168NPMC)
                    oBootloaderInfo.BootloaderType = EnumBootloader.FM4
                    Exit Select
                Case (CInt(oBootloaderInfo.MCUModel) >= enMCU_Model.MCU_MODELPIC18LFK22_LOW_VAL_OR_PIC18F44K22) And (CInt(oBootloaderInfo.MCUModel) <= enMCU_Model.MCU_MODELPIC18F46K22)
                    oBootloaderInfo.BootloaderType = EnumBootloader.PIC
            End Select

            oBootloaderInfo.SpecificBootloaderInfo = oSpecificBootloerInfo
            ' Kept on the instance as well as returned through the ByRef parameter.
            oStructBootloaderInfo = oBootloaderInfo

            Return iError
        End Function

#End Region

#Region " Erase flash, write flash functions "

        ''' <summary>
        ''' Maps a command to its expected echo, and returns False for commands that have none
        ''' (INFO).
        ''' </summary>
        Private Function CheckBootloaderCommandResultForSuccessMessage(ByVal oCommand As enBootloaderCommands, _
                                                                       ByVal btarResultBytes() As Byte) As Boolean
            Dim aByteValues() As Byte = {}
            Select Case oCommand
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                    aByteValues = CMD_BOOTLOADER_WRITE_RESET_VECTOR
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                    aByteValues = CMD_BOOTLOADER_WRITE_PAGE
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    aByteValues = CMD_BOOTLOADER_WRITE_APP_HEADER
                Case enBootloaderCommands.CMD_BOOTLOADER_READY
                    aByteValues = CMD_BOOTLOADER_READY_RESULT
                Case Else
                    Return False
            End Select
            Return CheckBootloaderCommandResultForSuccessMessage(aByteValues, btarResultBytes)
        End Function

        ''' <summary>
        ''' True only when the reply is non-empty, has the expected length and its converted integer
        ''' value equals that of the expected bytes; the variable names do not match their roles.
        ''' </summary>
        Private Function CheckBootloaderCommandResultForSuccessMessage(ByVal btExpectedResult As Byte(), ByVal btarResultBytes() As Byte) As Boolean

            Dim bInvalidAnswer As Boolean = btarResultBytes.Length > 0
            Dim bErrorCode As Boolean = (btarResultBytes.Length = btExpectedResult.Length) AndAlso _
                                        (ConvertByteArray2Int(btarResultBytes, 0, btarResultBytes.Length, False, False) = _
                                         ConvertByteArray2Int(btExpectedResult, 0, btExpectedResult.Length, False, False))
            Return (bInvalidAnswer And bErrorCode)
        End Function

        ''' <summary>
        ''' True only for a reply that is exactly the single error byte; longer replies never match.
        ''' </summary>
        Private Function CheckBootloaderCommandResultForErrorMessage(ByVal btarResultBytes() As Byte) As Boolean
            Dim bErrorCode As Boolean = (btarResultBytes.Length = CMD_BOOTLOADER_ERROR.Length) AndAlso _
                                        (ConvertByteArray2Int(btarResultBytes, 0, btarResultBytes.Length, False, False) = _
                                         ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, 0, CMD_BOOTLOADER_ERROR.Length, False, False))

            Return bErrorCode

        End Function

        ''' <summary>
        ''' Returns True as soon as one byte in the range differs from 0xFF. An all-0xFF range
        ''' counts as blank, so WritePages skips it. The range must lie inside the array.
        ''' </summary>
        Private Function CheckForNonFF(ByVal btarFlashData() As Byte, ByVal iStartOffset As Int32, ByVal iLength As Int32) As Boolean
            Dim bNonFFData As Boolean = False
            For i As Int32 = iStartOffset To iStartOffset + iLength - 1
                If btarFlashData(i) = CByte(255) Then Continue For
                bNonFFData = True
                Exit For
            Next
            Return bNonFFData
        End Function

        ''' <summary>
        ''' Resolves page size and timeout from the decoded device info and forwards to the explicit
        ''' overload.
        ''' </summary>
        Friend Function WriteResetVectorSingle(ByVal btarResetVector() As Byte, _
                                               ByVal oEndian As IBootloader.enEndian, _
                                               ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo, _
                                               ByVal iPageNum As Int32) As Int32
            Return WriteResetVectorSingle(btarResetVector, _
                                          oEndian, _
                                          CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo).PageSize, _
                                          iPageNum, _
                                          CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo).Max_WRITERESETV_Timeout)
        End Function

        ''' <summary>
        ''' Writes one page-sized reset-vector block at an explicit page number. Returns -27 when
        ''' the block length differs from the page size, 0 when the device echoes the reset-vector
        ''' opcode, and -1 otherwise.
        ''' </summary>
        Friend Function WriteResetVectorSingle(ByVal btarResetVector() As Byte, _
                                               ByVal oEndian As IBootloader.enEndian, _
                                               ByVal iPageSize As Int32, _
                                               ByVal iPageNum As Int32, _
                                               Optional ByVal iTimeout As Int32 = -1) As Int32
            If btarResetVector.Length <> iPageSize Then Return -27

            DoInvokeInfoUpdate("Writing reset vectors...")

            ' A positive timeout wins; zero or negative, including the -1 that GetBootloaderInfo
            ' stores when the device gave none, falls back to 18000.
            If iTimeout > 0 Then
                WRITEFLASHPAGE_WRITE_RESETVECTORS_Timeout = iTimeout
            Else
                WRITEFLASHPAGE_WRITE_RESETVECTORS_Timeout = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT
            End If

            Dim btarReceived(CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length - 1) As Byte
            ' Frame-level retries are set to 1 for this write and then set to 2, not back to an
            ' earlier value, so the reset-vector write is sent at most twice.
            TransferRetriesData = 1
            Dim iReturn As Int32 = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, btarResetVector, 0, iPageSize, iPageNum, oEndian, btarReceived, btarReceived.Length)
            TransferRetriesData = 2

            If (iReturn > -1) And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, btarReceived) Then
                Return 0
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Resolves page size and timeout from the decoded device info for the offset-based
        ''' reset-vector write.
        ''' </summary>
        Public Function WriteResetVector(ByVal btarFlashData() As Byte, _
                                         ByVal oEndian As IBootloader.enEndian, _
                                         ByVal iStartOffset As Int32, _
                                         ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo) As Int32
            Return WriteResetVector(btarFlashData, _
                                   oEndian, _
                                   iStartOffset, _
                                   CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo).PageSize, _
                                   CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo).Max_WRITERESETV_Timeout)
        End Function

        ''' <summary>
        ''' Takes the reset-vector page from btarFlashData at iStartOffset, which must be a multiple
        ''' of iPageSize; the page number is derived as iStartOffset \ iPageSize, and a misaligned
        ''' offset ends as -1.
        ''' </summary>
        Public Function WriteResetVector(ByVal btarFlashData() As Byte, _
                                         ByVal oEndian As IBootloader.enEndian, _
                                         ByVal iStartOffset As Int32, _
                                         ByVal iPageSize As Int32, _
                                         Optional ByVal iTimeout As Int32 = -1) As Int32
            DoInvokeInfoUpdate("Writing reset vectors...")

            If iTimeout > 0 Then
                WRITEFLASHPAGE_WRITE_RESETVECTORS_Timeout = iTimeout
            Else
                WRITEFLASHPAGE_WRITE_RESETVECTORS_Timeout = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT
            End If

            Dim btarReceived(CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length - 1) As Byte
            TransferRetriesData = 1
            Dim iReturn As Int32 = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, btarFlashData, iStartOffset, iPageSize, oEndian, btarReceived, btarReceived.Length)
            TransferRetriesData = 2

            If (iReturn > -1) And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, btarReceived) Then
                Return 0
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Writes one page at an explicit page number and returns -27, 0 or -1 as the reset-vector
        ''' write does. The page write itself uses the general write timeout; the timeout argument
        ''' only updates the shared reset-vector value, which later reset-vector writes read.
        ''' </summary>
        Public Function WriteSinglePage(ByVal btarSingleFlashPageData() As Byte, _
                                        ByVal oEndian As IBootloader.enEndian, _
                                        ByVal iPageSize As Int32, _
                                        ByVal iPageNum As Int32, _
                                        Optional ByVal iTimeout As Int32 = -1) As Int32
            If btarSingleFlashPageData.Length <> iPageSize Then Return -27

            DoInvokeInfoUpdate("Writing flash page...")

            If iTimeout > 0 Then
                WRITEFLASHPAGE_WRITE_RESETVECTORS_Timeout = iTimeout
            Else
                WRITEFLASHPAGE_WRITE_RESETVECTORS_Timeout = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT
            End If

            Dim btarReceived(CMD_BOOTLOADER_WRITE_PAGE.Length - 1) As Byte
            Dim iReturn As Int32 = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btarSingleFlashPageData, 0, iPageSize, iPageNum, oEndian, btarReceived, btarReceived.Length)
            If (iReturn > -1) And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btarReceived) Then
                Return 0
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Resolves page size and timeout from the decoded device info and forwards to the explicit
        ''' single-page write.
        ''' </summary>
        Public Function WriteSinglePage(ByVal btarFlashPageData() As Byte, _
                                        ByVal oEndian As IBootloader.enEndian, _
                                        ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo, _
                                        ByVal iPageNum As Int32) As Int32
            Return WriteSinglePage(btarFlashPageData, _
                                   oEndian, _
                                   CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo).PageSize, _
                                   iPageNum, _
                                   CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo).Max_WRITERESETV_Timeout)
        End Function

        ''' <summary>
        ''' Writes every page of btarFlashData from iStartOffset on, stopping at the first failure.
        ''' Pages are skipped when they start inside the app-header page, inside the reset-vector
        ''' page or inside any excluded range, or when they are entirely 0xFF. Returns 0 when every
        ''' sent page was echoed, including when nothing was sent, and -1 on the first failure.
        ''' </summary>
        Public Function WritePages(ByVal btarFlashData() As Byte, _
                                   ByVal oEndian As IBootloader.enEndian, _
                                   ByVal iPageSize As Int32, _
                                   ByVal iStartAddressResetVectorsOffset As Int32, _
                                   ByVal iLengthResetVectors As Int32, _
                                   ByVal iStartAddressAppHeaderOffset As Int32, _
                                   ByVal iLengthAppHeader As Int32, _
                                   ByVal lstExcludeFlashDataAddressRange As List(Of IBootloader.SFlashDataRange), _
                                   Optional ByVal iStartOffset As Int32 = 0, Optional ByVal iLength As Int32 = 0) As Int32

            DoInvokeInfoUpdate("Writing flash page...")

            Dim btReceived(CMD_BOOTLOADER_WRITE_PAGE.Length - 1) As Byte

            ' Default length stops one page short of the array end, so with 1024 bytes, start 0
            ' and page size 128, offsets 0 through 896 are visited, i.e. 8 pages.
            If iLength = 0 Then iLength = btarFlashData.Length - iStartOffset - iPageSize

            Dim iOffset As Int32 = 0
            Dim iReturn As Int32
            Dim iPageCounter As Int32 = 0
            ' Both bounds are inclusive and checked at the page start: the offset must be within
            ' iLength and a full page must still fit in the array.
            While (iStartOffset + iOffset <= iStartOffset + iLength) And (iStartOffset + iOffset <= btarFlashData.Length - iPageSize)
                ' Only the page's first address is tested against the header page, the
                ' reset-vector page and the inclusive StartAddress..EndAddress ranges. The negated
                ' TrueForAll means "any range contains it". A range that starts in the middle of a
                ' page does not exclude that page.
                If (Not (((iStartOffset + iOffset >= iStartAddressAppHeaderOffset) And (iStartOffset + iOffset <= iStartAddressAppHeaderOffset + iPageSize - 1)) _
                            Or ((iStartOffset + iOffset >= iStartAddressResetVectorsOffset) And (iStartOffset + iOffset <= iStartAddressResetVectorsOffset + iPageSize - 1)) _
                            Or Not lstExcludeFlashDataAddressRange.TrueForAll(Function(ByVal x As IBootloader.SFlashDataRange) Not ((iStartOffset + iOffset >= x.StartAddress) And (iStartOffset + iOffset <= x.EndAddress))))) _
                        AndAlso CheckForNonFF(btarFlashData, iStartOffset + iOffset, iPageSize) Then  'Do not transfer funtion reset vector
                    iReturn = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btarFlashData, iStartOffset + iOffset, iPageSize, oEndian, btReceived, btReceived.Length)
                    ' The counter is reported before it is incremented, so the message shows the
                    ' pages completed before this one.
                    DoInvokeInfoUpdate("Writing flash page " & iPageCounter & " pages...")
                    If (iReturn > -1) And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btReceived) Then
                        iReturn = 0
                        iPageCounter += 1
                    Else
                        iReturn = -1
                    End If
                End If
                ' A skipped page leaves iReturn unchanged, so only a failed transfer ends the loop
                ' early.
                If iReturn < 0 Then Exit While
                iOffset += iPageSize
            End While

            Return iReturn

        End Function

        ''' <summary>
        ''' Resolves page size from the decoded device info and forwards to the explicit multi-page
        ''' write.
        ''' </summary>
        Public Function WritePages(ByVal btarFlashData() As Byte, _
                                   ByVal oEndian As IBootloader.enEndian, _
                                   ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo, _
                                   ByVal iStartAddressResetVectorsOffset As Int32, _
                                   ByVal iLengthResetVectors As Int32, _
                                   ByVal iStartAddressAppHeaderOffset As Int32, _
                                   ByVal iLengthAppHeader As Int32, _
                                   ByVal lstExcludeFlashDataAddressRange As List(Of IBootloader.SFlashDataRange), _
                                   Optional ByVal iStartOffset As Int32 = 0, Optional ByVal iLength As Int32 = 0) As Int32

            Return WritePages(btarFlashData, _
                              oEndian, _
                              CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo).PageSize, _
                              iStartAddressResetVectorsOffset, _
                              iLengthResetVectors, _
                              iStartAddressAppHeaderOffset, _
                              iLengthAppHeader, lstExcludeFlashDataAddressRange, _
                              iStartOffset, _
                              iLength)

        End Function

        ''' <summary>
        ''' Writes single AppHeader
        ''' </summary>
        ''' <param name="btarAppHeaderBlock">AppHeader data</param>
        ''' <param name="oEndian">Endian</param>
        ''' <returns>Communication error code</returns>
        Public Function WriteAppHeader(ByVal btarAppHeaderBlock() As Byte, _
                                       ByVal oEndian As IBootloader.enEndian, _
                                       ByVal iPageSize As Int32) As Int32

            ' The block must be exactly one page long; it is sent as page 0 with its whole length
            ' as payload.
            If btarAppHeaderBlock.Length <> iPageSize Then Return -27

            DoInvokeInfoUpdate("Writing application header...")

            Dim btReceived(CMD_BOOTLOADER_WRITE_APP_HEADER.Length - 1) As Byte
            Dim iReturn As Int32 = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER, btarAppHeaderBlock, 0, btarAppHeaderBlock.Length, oEndian, btReceived, btReceived.Length)
            If (iReturn > -1) And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER, btReceived) Then
                Return 0
            End If

            Return -1

        End Function

        ''' <summary>
        ''' Resolves page size from the decoded device info and forwards to the block-based header
        ''' write.
        ''' </summary>
        Public Function WriteAppHeader(ByVal btarAppHeaderBlock() As Byte, _
                                       ByVal oEndian As IBootloader.enEndian, _
                                       ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo) As Int32
            Return WriteAppHeader(btarAppHeaderBlock, _
                                  oEndian, CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo).PageSize)
        End Function

        ''' <summary>
        ''' Sends the page at iStartAddressAppHeaderOffset within the full image; the offset must be
        ''' page-aligned, and the page number is derived from it.
        ''' </summary>
        Public Function WriteAppHeader(ByVal btarFlashData() As Byte, _
                                       ByVal oEndian As IBootloader.enEndian, _
                                       ByVal iPageSize As Int32, _
                                       ByVal iStartAddressAppHeaderOffset As Int32) As Int32

            DoInvokeInfoUpdate("Writing application header...")

            Dim btReceived(CMD_BOOTLOADER_WRITE_APP_HEADER.Length - 1) As Byte
            Dim iReturn As Int32 = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER, btarFlashData, iStartAddressAppHeaderOffset, iPageSize, oEndian, btReceived, btReceived.Length)
            If (iReturn > -1) And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER, btReceived) Then
                Return 0
            Else
                Return -1
            End If

        End Function

        ''' <summary>
        ''' Resolves page size from the decoded device info and forwards to the offset-based header
        ''' write.
        ''' </summary>
        Public Function WriteAppHeader(ByVal btarFlashData() As Byte, _
                                       ByVal oEndian As IBootloader.enEndian, _
                                       ByVal oBootloaderInfo As IBootloader.StructBootloaderInfo, _
                                       ByVal iStartAddressAppHeaderOffset As Int32) As Int32

            Return WriteAppHeader(btarFlashData, _
                                  oEndian, _
                                  CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo).PageSize, _
                                  iStartAddressAppHeaderOffset)
        End Function

#End Region

#Region " Target Control "

        ''' <summary>
        ''' Sends the two-byte READY command with the longest command timeout and expects the single
        ''' byte 64 back; returns 0 on that echo and -1 otherwise.
        ''' </summary>
        Public Function SendReadyCommand() As Int32
            DoInvokeInfoUpdate("Sending ready command...")

            Dim btReceived(CMD_BOOTLOADER_READY_RESULT.Length - 1) As Byte
            Dim iReturn As Int32 = TransferData(enBootloaderCommands.CMD_BOOTLOADER_READY, Communication.IBootloader.enEndian.UNKNOWN, btReceived, btReceived.Length)
            If (iReturn > -1) And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_READY, btReceived) Then
                Return 0
            End If

            Return -1

        End Function

#End Region

    End Class
End Namespace
