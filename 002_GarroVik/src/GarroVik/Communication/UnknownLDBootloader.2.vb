' Drives a serial bootloader through five commands: bootloader info, write reset vector, write
' flash page, write application header, and ready. Subclasses supply InitSerialInterface and the
' eight-argument TransferData. Every command method here reaches the wire through that
' TransferData, by way of thinner overloads that work out offsets and page numbers.
' GetBootloaderInfo parses the info reply into an SLDBootloaderInfo stored in
' SpecificBootloaderInfo. The overloads that take a StructBootloaderInfo cast it back to read the
' page size and reset-vector timeout, so GetBootloaderInfo must run before them. Each command
' method sets its timeout property, transfers, then checks the reply against the expected echo
' bytes and returns 0 or -1. TransferRawPacket is a separate retrying send and receive straight on
' oSerial.
Imports System.Windows.Forms

Namespace Garrovik.Communication
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public MustInherit Class UnknownLDBootloader
        Inherits Garrovik.Communication.UnknownBootloader

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
        Public Enum enCPUManufacturer
            Renesas = 0
        End Enum

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
        Public Enum enCPUTypesRenesas
            Renesas_21257 = 0
            Renesas_21258 = 1
        End Enum

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        Public Enum enBootloaderCommands
            CMD_BOOTLOADER_INFO
            CMD_BOOTLOADER_WRITE_RESET_VECTOR
            CMD_BOOTLOADER_WRITE_PAGE
            CMD_BOOTLOADER_WRITE_APP_HEADER
            CMD_BOOTLOADER_READY
        End Enum

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        Public Enum enMCU_Model
            MCU_MODEL_UNKNOWN = 0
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
            MB9BF521K = &H900
            MB9BF522K = &H901
            MB9BF524K = &H902
            STM8S003F3 = &HA00
            NRF51822_XXAA = &HB00
            NRF51822_XXAB = &HB01
            NRF51822_XXAC = &HB02
        End Enum

        ''' <summary>
        ''' Built by GetBootloaderInfo and stored in StructBootloaderInfo.SpecificBootloaderInfo.
        ''' The WriteResetVector, WriteSinglePage, WritePages and WriteAppHeader overloads that take
        ''' a StructBootloaderInfo cast it back to this type.
        ''' </summary>
        Public Structure SLDBootloaderInfo
            Dim MCUModel As Garrovik.Communication.UnknownLDBootloader.enMCU_Model
            Dim PageSize As Integer
            Dim PagesNum As Integer
            ''' <summary>
            ''' Reply byte 7 times TIMEOUT_PARAMETER_COMMIT for version 1.3.0 and up, otherwise -1.
            ''' A value of -1 makes WriteResetVector fall back to
            ''' WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT, because only positive timeouts
            ''' are taken.
            ''' </summary>
            Dim Max_WRITERESETV_Timeout As Integer
        End Structure

        ''' <summary>
        ''' Defaults used whenever a command method receives a non-positive timeout.
        ''' </summary>
        Protected Const WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT As Integer = 18000
        Protected Const WRITEFLASHPAGE_TIMEOUT_GENERAL As Integer = 150
        Protected Const WRITEFLASHPAGE_TIMEOUT_CAN_GENERAL As Integer = 200

        Protected Const BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF As Integer = 150
        Protected Const BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY As Integer = 8000


        ''' <summary>
        ''' Command byte arrays named after the enBootloaderCommands members. The single-byte arrays
        ''' double as the exact success reply expected from the bootloader. READY is checked against
        ''' the one-byte CMD_BOOTLOADER_READY_RESULT rather than its own two bytes.
        ''' </summary>
        Protected CMD_BOOTLOADER_INFO() As Byte = {&H60, &H00}
        Protected CMD_BOOTLOADER_WRITE_RESET_VECTOR() As Byte = {&H30}
        Protected CMD_BOOTLOADER_WRITE_PAGE() As Byte = {&H20}
        Protected CMD_BOOTLOADER_WRITE_APP_HEADER() As Byte = {&H38}
        Protected CMD_BOOTLOADER_READY() As Byte = {&H40, &H00}
        Protected CMD_BOOTLOADER_READY_RESULT() As Byte = {&H40}
        ''' <summary>
        ''' One-element array. A reply of the same length and the same integer value counts as the
        ''' error reply, both in GetBootloaderInfo and in
        ''' CheckBootloaderCommandResultForErrorMessage.
        ''' </summary>
        Protected CMD_BOOTLOADER_ERROR(0) As Byte

        ''' <summary>
        ''' Each command method writes its timeout property before transferring, and a non-positive
        ''' argument restores the matching constant. GetBootloaderInfo also sets
        ''' CMDBL_WRITE_RESETV_Timeout from the info reply.
        ''' </summary>
        Private _CMDBL_BLINF_Timeout As Integer = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF
        Protected Property CMDBL_BLINF_Timeout() As Integer
            Get
                Return _CMDBL_BLINF_Timeout
            End Get
            Set(ByVal value As Integer)
                _CMDBL_BLINF_Timeout = value
            End Set
        End Property

        Private _CMDBL_WRITE_RESETV_Timeout As Integer = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT
        Protected Property CMDBL_WRITE_RESETV_Timeout() As Integer
            Get
                Return _CMDBL_WRITE_RESETV_Timeout
            End Get
            Set(ByVal value As Integer)
                _CMDBL_WRITE_RESETV_Timeout = value
            End Set
        End Property

        Private _CMDBL_WRITEFLASHPAGE_Timeout As Integer = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF
        Protected Property CMDBL_WRITEFLASHPAGE_Timeout() As Integer
            Get
                Return _CMDBL_WRITEFLASHPAGE_Timeout
            End Get
            Set(ByVal value As Integer)
                _CMDBL_WRITEFLASHPAGE_Timeout = value
            End Set
        End Property

        Private _CMDBL_COMMAND_READY_Timeout As Integer = BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY
        Protected Property CMDBL_COMMAND_READY_Timeout() As Integer
            Get
                Return _CMDBL_COMMAND_READY_Timeout
            End Get
            Set(ByVal value As Integer)
                _CMDBL_COMMAND_READY_Timeout = value
            End Set
        End Property

        ''' <summary>
        ''' Serial setup is left to each subclass.
        ''' </summary>
        Protected MustOverride Overrides Function InitSerialInterface() As Integer

        ''' <summary>
        ''' The wire-level exchange that every command method ends in. It receives both the data
        ''' offset and the page number, so implementations can address flash either way. The return
        ''' value is compared against -1 by the callers here.
        ''' </summary>
        Friend MustOverride Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, _
                                                  ByRef aDataToSend() As Byte, _
                                                  ByVal iDataOffsetToSend As Integer, _
                                                  ByVal iDataPageSizeOrDataBytesToSend As Integer, _
                                                  ByVal iDataPageNumToSend As Integer, _
                                                  ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, _
                                                  ByRef aDataToReceive() As Byte, _
                                                  ByVal iDataBytesToReceive As Integer) As Integer

        ''' <summary>
        ''' Sends a raw packet and waits for a fixed-size reply, retrying on a short or mismatched
        ''' reply. Returns the byte count of the last attempt, 0 when no reply is expected, or -1 if
        ''' any exception escapes, for example from the serial port.
        ''' </summary>
        Friend Function TransferRawPacket(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As Integer
            Dim iReturnVal As Integer
            Dim iBytesReceived As Integer = 0

            Try
                ' Bounds 0 To iTransferRetriesRawPacket give iTransferRetriesRawPacket + 1
                ' attempts. For example, a value of 2 sends the packet up to three times.
                For x = 0 To iTransferRetriesRawPacket
                    ' Both buffers are cleared on every attempt, so bytes left over from an
                    ' earlier failed attempt are never read as this reply.
                    oSerial.DiscardInBuffer()
                    oSerial.DiscardOutBuffer()
                    ' Send packet
                    oSerial.Write(aPacketToSend, 0, iBytesToSend)
                    If iBytesToReceive > 0 Then
                        If WaitForBytesReceived(iBytesToReceive) >= 0 Then
                            Dim iBytesAvailable As Integer = Port.BytesToRead
                            ' If the port reports nothing waiting even though the wait succeeded,
                            ' the read is sized to the expected count instead of a zero-length
                            ' array.
                            If iBytesAvailable = 0 Then iBytesAvailable = iBytesToReceive
                            Dim btarReceived(iBytesAvailable - 1) As Byte
                            iBytesReceived = oSerial.Read(btarReceived, 0, iBytesAvailable)
                            If iBytesReceived = iBytesToReceive Then
                                aPacketToReceive = btarReceived
                            Else
                                ' Extra bytes are tolerated when every byte past the expected
                                ' count is zero. Example: expecting 1, reading {&H20, 0, 0} copies
                                ' the first byte into the caller's buffer and counts the read as 1
                                ' byte. Reading {&H20, 5} is treated as a mismatch and retried.
                                Dim blValuesSpecified As Boolean = False
                                For i = iBytesToReceive To btarReceived.Length - 1
                                    If btarReceived(i) <> 0 Then
                                        blValuesSpecified = True
                                        Exit For
                                    End If
                                Next
                                If Not blValuesSpecified Then
                                    Array.Copy(btarReceived, 0, aPacketToReceive, 0, aPacketToReceive.Length)
                                    iBytesReceived = iBytesToReceive
                                End If
                            End If
                            ' A count mismatch goes to the next attempt. An exact count ends the
                            ' loop with aPacketToReceive filled.
                            If iBytesReceived <> iBytesToReceive Then
                                Continue For
                            Else
                                Exit For
                            End If
                        End If
                        ' Reached only when WaitForBytesReceived reports failure. It lets the UI
                        ' process messages before the packet is resent.
                        Application.DoEvents()
                    Else
                        ' With nothing to receive, the packet is sent once and the result stays 0.
                        Exit For
                    End If
                Next
                iReturnVal = iBytesReceived
            Catch oExcp As Exception
                iReturnVal = -1
            End Try

            Return iReturnVal
        End Function

        ''' <summary>
        ''' Converts a byte offset into a page number before calling the eight-argument
        ''' TransferData. The offset must be a whole multiple of the page size. Example: offset 1024
        ''' with page size 256 gives page 4.
        ''' </summary>
        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, _
                                             ByRef aDataToSend() As Byte, _
                                             ByVal iDataOffsetToSend As Integer, _
                                             ByVal iDataPageSizeOrDataBytesToSend As Integer, _
                                             ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, _
                                             ByRef aDataToReceive() As Byte, _
                                             ByVal iDataBytesToReceive As Integer) As Integer

            Dim iPageNumToSend As Integer = 0

            ' A misaligned offset, such as 1000 with page size 256, returns -26 without any
            ' transfer. A page size of 0 or less skips the check and sends page 0.
            If iDataPageSizeOrDataBytesToSend > 0 AndAlso iDataOffsetToSend Mod iDataPageSizeOrDataBytesToSend <> 0 Then Return -26

            If iDataPageSizeOrDataBytesToSend > 0 Then
                iPageNumToSend = iDataOffsetToSend \ iDataPageSizeOrDataBytesToSend
            End If
            Return TransferData(oBootloaderCommand, aDataToSend, iDataOffsetToSend, iDataPageSizeOrDataBytesToSend, iPageNumToSend, oEndian, aDataToReceive, iDataBytesToReceive)
        End Function

        ''' <summary>
        ''' Sends the whole array: offset 0, with the array length as size. The third argument goes
        ''' into the page-number position of the eight-argument call.
        ''' </summary>
        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, _
                                             ByRef aDataToSend() As Byte, _
                                             ByVal iDataPageSizeOrDataBytesToSend As Integer, _
                                             ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, _
                                             ByRef aDataToReceive() As Byte, _
                                             ByVal iDataBytesToReceive As Integer) As Integer

            Return TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, iDataPageSizeOrDataBytesToSend, oEndian, aDataToReceive, iDataBytesToReceive)
        End Function

        ''' <summary>
        ''' For commands with no payload (info, ready). A zero-length array stands in for the data,
        ''' with offset, size and page all 0.
        ''' </summary>
        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, _
                             ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, _
                             ByRef aDataToReceive() As Byte, _
                             ByVal iDataBytesToReceive As Integer) As Integer
            ' Upper bound -1 declares an array of length zero.
            Dim aEmptyDataToSend(-1) As Byte

            Return TransferData(oBootloaderCommand, aEmptyDataToSend, 0, 0, 0, oEndian, aDataToReceive, iDataBytesToReceive)
        End Function


        ''' <summary>
        ''' The receive count is taken from aDataToReceive.Length, so the caller must size the reply
        ''' buffer before the call.
        ''' </summary>
        Friend Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, _
                                             ByRef aDataToSend() As Byte, _
                                             ByVal iDataPageSizeToSend As Integer, _
                                             ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, _
                                             ByRef aDataToReceive() As Byte) As Integer

            Return TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, iDataPageSizeToSend, oEndian, aDataToReceive, aDataToReceive.Length)
        End Function

        ''' <summary>
        ''' Uses the info-command default timeout.
        ''' </summary>
        Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As Garrovik.Communication.IBootloader.StructBootloaderInfo) As Integer
            Return GetBootloaderInfo(oBootloaderInfo, BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF)
        End Function

        ''' <summary>
        ''' Reads the info reply, retrying once with a shorter buffer if needed. Returns 0 on
        ''' success, -5 when no usable reply arrived, -25 for a page size outside 8..8192, and -20,
        ''' -15 or -10 when parsing a field throws. BootloaderType, SpecificBootloaderInfo and
        ''' BootloaderVersionInfo are written on every path, including failures.
        ''' </summary>
        Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As Garrovik.Communication.IBootloader.StructBootloaderInfo, _
                                                    ByVal iTimeout As Integer) As Integer
            Dim iReturnVal As Integer = 0

            Dim iBytesReceived As Integer
            Dim oBootloaderInfoCustom As New SLDBootloaderInfo

            ' Eight bytes: version major, version minor, two model (or firmware) bytes, page-size
            ' exponent, two page-count bytes, and the reset-vector timeout factor.
            Dim btarInfoData(8 - 1) As Byte
            iBytesReceived = 0

            DoInvokeInfoUpdate("Reading bootloader info " & IIf(HasDeviceNumber, "(Device: " & iDeviceNumber & ")", "") & "...")

            If iTimeout > 0 Then
                CMDBL_BLINF_Timeout = iTimeout
            Else
                CMDBL_BLINF_Timeout = BOOTLOADER_COMMAND_TIMEOUT_CMDBLINF
            End If

            iBytesReceived = TransferData(enBootloaderCommands.CMD_BOOTLOADER_INFO, IBootloader.enEndian.UNKNOWN, btarInfoData, btarInfoData.Length)
            ' Retry condition. A device type other than LD_CAN__FM3 that returned no bytes, or any
            ' device whose reply equals the one-byte error, is asked again with a 7-byte buffer.
            ' An LD_CAN__FM3 device that returns nothing is not retried.
            If (GetDeviceType() <> Communication.EnumBootloaderClass.LD_CAN__FM3 AndAlso iBytesReceived <= 0) Or (iBytesReceived = CMD_BOOTLOADER_ERROR.Length AndAlso UnknownBootloader.ConvertByteArray2Int(btarInfoData, , iBytesReceived) = UnknownBootloader.ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, , CMD_BOOTLOADER_ERROR.Length)) Then
                Application.DoEvents()
                ReDim btarInfoData(7 - 1)
                iBytesReceived = 0
                iBytesReceived = TransferData(enBootloaderCommands.CMD_BOOTLOADER_INFO, IBootloader.enEndian.UNKNOWN, btarInfoData, btarInfoData.Length)
            End If

            Application.DoEvents()

            ' Any positive byte count leads to parsing, unless the reply is the one-byte error.
            If iBytesReceived > 0 AndAlso Not (iBytesReceived = CMD_BOOTLOADER_ERROR.Length AndAlso UnknownBootloader.ConvertByteArray2Int(btarInfoData, , iBytesReceived) = UnknownBootloader.ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, , CMD_BOOTLOADER_ERROR.Length)) Then
                ' Reply bytes 0 and 1 become the bootloader version major.minor. For example, {1,
                ' 3, ...} gives 1.3.0.
                oBootloaderInfo.SWVersion = New Version(btarInfoData(0), btarInfoData(1), 0)
                If oBootloaderInfo.SWVersion >= New Version("1.3.0") Then
                    ' From 1.3.0 on, bytes 2-3 carry the model code directly through
                    ' ConvertByteArray2Int.
                    oBootloaderInfo.MCUModel = CType(UnknownBootloader.ConvertByteArray2Int(btarInfoData, 2, 2, True), enMCU_Model)
                Else
                    ' Before 1.3.0, bytes 2-3 are read as a version pair. Byte.MinValue is 0, so a
                    ' pair of {0, 0} means 21257 and {0, 1} means 21258. Any other pair leaves the
                    ' model unknown.
                    Dim oSWVersionFirmware As New Version(btarInfoData(2), btarInfoData(3), 0)
                    If oSWVersionFirmware = New Version(CInt(Byte.MinValue), 0, 0) Then
                        oBootloaderInfo.MCUModel = enMCU_Model.MCU_MODEL_RENESAS21257
                    ElseIf oSWVersionFirmware = New Version(CInt(Byte.MinValue), 1, 0) Then
                        oBootloaderInfo.MCUModel = enMCU_Model.MCU_MODEL_RENESAS21258
                    Else
                        oBootloaderInfo.MCUModel = enMCU_Model.MCU_MODEL_UNKNOWN
                    End If
                End If
                oBootloaderInfoCustom.MCUModel = oBootloaderInfo.MCUModel
                Dim iPageSizeExponent As Integer = 0
                Dim btPageSizeBase As Byte = 1
                Try
                    If iReturnVal >= 0 Then
                        iPageSizeExponent = ConvertByteArray2Int(btarInfoData, 4, 1)
                        ' The page size is 2 raised to the exponent in byte 4. Example: byte 4 = 9
                        ' gives 1 << 9 = 512. Byte 4 = 2 gives 4, which fails the range check
                        ' below with -25.
                        oBootloaderInfoCustom.PageSize = CInt(btPageSizeBase) << iPageSizeExponent
                        If oBootloaderInfoCustom.PageSize < 8 Or oBootloaderInfoCustom.PageSize > 8192 Then
                            iReturnVal = -25
                        End If
                    End If
                Catch ex As Exception
                    iReturnVal = -20
                End Try
                Try
                    If iReturnVal >= 0 Then
                        ' The page count reads two bytes starting at byte 5 through
                        ' ConvertByteArray2Int with the same True flag used for the model code.
                        oBootloaderInfoCustom.PagesNum = ConvertByteArray2Int(btarInfoData, 5, 2, True)
                    End If
                Catch ex As Exception
                    iReturnVal = -15
                End Try

                ' The reply-supplied reset-vector timeout applies only when parsing has succeeded
                ' so far and the version is at least 1.3.0. Otherwise the -1 marker and the
                ' constant default are used.
                If iReturnVal >= 0 And oBootloaderInfo.SWVersion >= New Version("1.3.0") Then
                    Try
                        ' Example: a factor of 3 in byte 7 gives 3 * TIMEOUT_PARAMETER_COMMIT.
                        ' That product becomes both the stored maximum and the current
                        ' reset-vector timeout.
                        oBootloaderInfoCustom.Max_WRITERESETV_Timeout = ConvertByteArray2Int(btarInfoData, 7, 1) * TIMEOUT_PARAMETER_COMMIT
                        CMDBL_WRITE_RESETV_Timeout = oBootloaderInfoCustom.Max_WRITERESETV_Timeout
                    Catch ex As Exception
                        iReturnVal = -10
                    End Try
                Else
                    oBootloaderInfoCustom.Max_WRITERESETV_Timeout = -1
                    CMDBL_WRITE_RESETV_Timeout = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT
                End If
            Else
                ' On this path MCUModel keeps whatever value the caller passed in through the
                ' ByRef structure. The classification below then runs on that value.
                iReturnVal = -5
            End If

            With oBootloaderInfo
                ' Maps the model code to a bootloader family by range: R8C from &H350 to &H3D3,
                ' STM32 from &H600 to &H601, FM4 from &H800 to &H802, FM3 from &H900 to &H902,
                ' STM8 at &HA00, PIC from &H700 to &H702, NRF51 from &HB00 to &HB02. A code
                ' outside every range leaves BootloaderType unchanged.
                Select Case True
                    Case CInt(oBootloaderInfo.MCUModel) = enMCU_Model.MCU_MODEL_UNKNOWN
                        .BootloaderType = Communication.EnumBootloader.Unknown
                    Case CInt(oBootloaderInfo.MCUModel) >= enMCU_Model.MCU_MODEL_RENESAS21254_OR_RENESAS2125_LOW_VAL And CInt(oBootloaderInfo.MCUModel) <= enMCU_Model.MCU_MODEL_RENESAS212DC
                        .BootloaderType = Communication.EnumBootloader.R8C
                    Case CInt(oBootloaderInfo.MCUModel) >= enMCU_Model.MCU_MODEL_STM32F100RB And CInt(oBootloaderInfo.MCUModel) <= enMCU_Model.MCU_MODEL_STM32F100VC
                        .BootloaderType = Communication.EnumBootloader.STM32
                    Case CInt(oBootloaderInfo.MCUModel) >= enMCU_Model.MCU_MODELMB9BF166NPMC And CInt(oBootloaderInfo.MCUModel) <= enMCU_Model.MCU_MODELMB9BF168NPMC
                        .BootloaderType = Communication.EnumBootloader.FM4
                    Case CInt(oBootloaderInfo.MCUModel) >= enMCU_Model.MB9BF521K And CInt(oBootloaderInfo.MCUModel) <= enMCU_Model.MB9BF524K
                        .BootloaderType = Communication.EnumBootloader.FM3
                    Case CInt(oBootloaderInfo.MCUModel) = enMCU_Model.STM8S003F3
                        .BootloaderType = Communication.EnumBootloader.STM8
                    Case CInt(oBootloaderInfo.MCUModel) >= enMCU_Model.MCU_MODELPIC18LFK22_LOW_VAL_OR_PIC18F44K22 And CInt(oBootloaderInfo.MCUModel) <= enMCU_Model.MCU_MODELPIC18F46K22
                        .BootloaderType = Communication.EnumBootloader.PIC
                    Case CInt(oBootloaderInfo.MCUModel) >= enMCU_Model.NRF51822_XXAA And CInt(oBootloaderInfo.MCUModel) <= enMCU_Model.NRF51822_XXAC
                        .BootloaderType = Communication.EnumBootloader.NRF51
                End Select
                ' The parsed specifics and the whole result are stored even when iReturnVal is
                ' negative.
                .SpecificBootloaderInfo = oBootloaderInfoCustom
                BootloaderVersionInfo = oBootloaderInfo
            End With

            Return iReturnVal
        End Function

        ''' <summary>
        ''' Picks the expected success reply for a command. CMD_BOOTLOADER_INFO and any unlisted
        ''' command return False.
        ''' </summary>
        Protected Function CheckBootloaderCommandResultForSuccessMessage(ByVal oCommand As UnknownLDBootloader.enBootloaderCommands, ByVal btarResultBytes() As Byte) As Boolean
            Dim btarExpectedResult(-1) As Byte
            Select Case oCommand
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR
                    btarExpectedResult = CMD_BOOTLOADER_WRITE_RESET_VECTOR
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE
                    btarExpectedResult = CMD_BOOTLOADER_WRITE_PAGE
                Case enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER
                    btarExpectedResult = CMD_BOOTLOADER_WRITE_APP_HEADER
                Case enBootloaderCommands.CMD_BOOTLOADER_READY
                    btarExpectedResult = CMD_BOOTLOADER_READY_RESULT
                Case Else
                    Return False
            End Select
            Return CheckBootloaderCommandResultForSuccessMessage(btarExpectedResult, btarResultBytes)
        End Function

        ''' <summary>
        ''' Success requires a non-empty reply whose length and integer value both match the
        ''' expected bytes. Example: a WRITE_PAGE reply of {&amp;H20} passes, while {&amp;H20,
        ''' &amp;H00} fails on length.
        ''' </summary>
        Protected Function CheckBootloaderCommandResultForSuccessMessage(ByVal btExpectedResult() As Byte, ByVal btarResultBytes() As Byte) As Boolean
            Return btarResultBytes.Length > 0 And _
                   (btarResultBytes.Length = btExpectedResult.Length AndAlso UnknownBootloader.ConvertByteArray2Int(btarResultBytes, , btarResultBytes.Length) = UnknownBootloader.ConvertByteArray2Int(btExpectedResult, , btExpectedResult.Length))
        End Function

        ''' <summary>
        ''' Same length-and-value comparison, made against the one-byte CMD_BOOTLOADER_ERROR.
        ''' </summary>
        Protected Function CheckBootloaderCommandResultForErrorMessage(ByVal btarResultBytes() As Byte) As Boolean
            Return btarResultBytes.Length = CMD_BOOTLOADER_ERROR.Length AndAlso UnknownBootloader.ConvertByteArray2Int(btarResultBytes, , btarResultBytes.Length) = UnknownBootloader.ConvertByteArray2Int(CMD_BOOTLOADER_ERROR, , CMD_BOOTLOADER_ERROR.Length)
        End Function

        ''' <summary>
        ''' True as soon as any byte in [iStartOffset, iStartOffset + iLength) differs from
        ''' &amp;HFF. WritePages uses it to skip pages made entirely of &amp;HFF. The range must lie
        ''' inside the array.
        ''' </summary>
        Protected Function CheckForNonFF(ByVal btarFlashData() As Byte, ByVal iStartOffset As Integer, ByVal iLength As Integer) As Boolean
            Dim blNonFFFound As Boolean = False
            For i = iStartOffset To iStartOffset + iLength - 1
                If btarFlashData(i) <> &HFF Then
                    blNonFFFound = True
                    Exit For
                End If
            Next
            Return blNonFFFound
        End Function

        ''' <summary>
        ''' Takes the page size from SpecificBootloaderInfo while keeping the caller's timeout.
        ''' </summary>
        Public Function WriteResetVector(ByVal btarFlashData() As Byte, ByVal iTimeout As Integer, ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, ByVal iStartOffset As Integer, ByVal oBootloaderInfo As Garrovik.Communication.IBootloader.StructBootloaderInfo) As Integer
            Return WriteResetVector(btarFlashData, iTimeout, oEndian, iStartOffset, (CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)).PageSize)
        End Function

        ''' <summary>
        ''' Uses the reset-vector timeout parsed by GetBootloaderInfo. When that value is -1
        ''' (bootloader below 1.3.0), the main overload replaces it with the constant default.
        ''' </summary>
        Public Function WriteResetVector(ByVal btarFlashData() As Byte, ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, ByVal iStartOffset As Integer, ByVal oBootloaderInfo As Garrovik.Communication.IBootloader.StructBootloaderInfo) As Integer
            Return WriteResetVector(btarFlashData, (CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)).Max_WRITERESETV_Timeout, oEndian, iStartOffset, (CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)).PageSize)
        End Function

        Public Overridable Function WriteResetVector(ByVal btarFlashData() As Byte, _
                                                     ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, _
                                                     ByVal iStartOffset As Integer, _
                                                     ByVal iPageSize As Integer) As Integer
            Return WriteResetVector(btarFlashData, WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT, oEndian, iStartOffset, iPageSize)
        End Function

        ''' <summary>
        ''' Sends one page-sized block containing the reset vectors at a page-aligned offset.
        ''' Returns 0 when the bootloader echoes the WRITE_RESET_VECTOR byte, otherwise -1.
        ''' </summary>
        Public Overridable Function WriteResetVector(ByVal btarFlashData() As Byte, _
                                                     ByVal iTimeout As Integer, _
                                                     ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, _
                                                     ByVal iStartOffset As Integer, _
                                                     ByVal iPageSize As Integer) As Integer
            Dim iReturnVal As Integer
            Dim iStartOffsetRemainder As Integer
            Dim btReceived() As Byte

            DoInvokeInfoUpdate("Writing reset vectors " & IIf(HasDeviceNumber, "(Device: " & iDeviceNumber & ")", "") & "...")

            If iTimeout > 0 Then
                CMDBL_WRITE_RESETV_Timeout = iTimeout
            Else
                CMDBL_WRITE_RESETV_Timeout = WRITEFLASHPAGE_TIMEOUT_WRITE_RESET_VECTORS_DEFAULT
            End If

            ' Rounds the start down to a page boundary so the offset overload of TransferData
            ' accepts it. Example: offset 1030 with page size 512 leaves a remainder of 6, so the
            ' start becomes 1024. iPageSize must be non-zero, because integer Mod by zero throws.
            iStartOffsetRemainder = iStartOffset Mod iPageSize
            If iStartOffsetRemainder <> 0 Then
                If iStartOffset - iStartOffsetRemainder >= 0 Then
                    iStartOffset -= iStartOffsetRemainder
                Else
                    iStartOffset = 0
                End If
            End If

            ReDim btReceived(CMD_BOOTLOADER_WRITE_RESET_VECTOR.Length - 1)
            ' TransferRetriesData is 1 during this command and is set to 2 afterwards, whatever
            ' value it held before.
            TransferRetriesData = 1
            Dim iTempReturnVal As Integer
            iTempReturnVal = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, btarFlashData, iStartOffset, iPageSize, oEndian, btReceived, btReceived.Length)
            TransferRetriesData = 2
            ' Both the transfer result and the reply bytes must succeed. A -26 misalignment result
            ' or a wrong echo both yield -1.
            If iTempReturnVal > -1 And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_RESET_VECTOR, btReceived) Then
                iReturnVal = 0
            Else
                iReturnVal = -1
            End If
            Return iReturnVal
        End Function


        ''' <summary>
        ''' Uses the general flash-page timeout.
        ''' </summary>
        Public Overridable Function WriteSinglePage(ByVal btarSingleFlashPageData() As Byte, ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, ByVal iPageSize As Integer, ByVal iPageNum As Integer) As Integer
            Return WriteSinglePage(btarSingleFlashPageData, WRITEFLASHPAGE_TIMEOUT_GENERAL, oEndian, iPageSize, iPageNum)
        End Function

        ''' <summary>
        ''' Passes the current CMDBL_WRITEFLASHPAGE_Timeout, so this overload reuses whatever
        ''' timeout the last write method set.
        ''' </summary>
        Public Function WriteSinglePage(ByVal btarFlashPageData() As Byte, ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, ByVal oBootloaderInfo As Garrovik.Communication.IBootloader.StructBootloaderInfo, ByVal iPageNum As Integer) As Integer
            Return WriteSinglePage(btarFlashPageData, CMDBL_WRITEFLASHPAGE_Timeout, oEndian, (CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)).PageSize, iPageNum)
        End Function

        ''' <summary>
        ''' Writes one page given as its own array. It passes offset 0 and an explicit page number
        ''' straight to the eight-argument TransferData, bypassing the offset-to-page conversion.
        ''' </summary>
        Public Overridable Function WriteSinglePage(ByVal btarSingleFlashPageData() As Byte, _
                                                    ByVal iTimeout As Integer, _
                                                    ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, _
                                                    ByVal iPageSize As Integer, _
                                                    ByVal iPageNum As Integer) As Integer
            Dim iReturnVal As Integer
            Dim btReceived() As Byte

            ' The array must be exactly one page long. Otherwise -27 is returned before any
            ' progress message or transfer.
            If btarSingleFlashPageData.Length <> iPageSize Then Return -27

            DoInvokeInfoUpdate("Writing flash page " & IIf(HasDeviceNumber, "(Device: " & iDeviceNumber & ")", "") & "...")

            If iTimeout > 0 Then
                CMDBL_WRITEFLASHPAGE_Timeout = iTimeout
            Else
                CMDBL_WRITEFLASHPAGE_Timeout = WRITEFLASHPAGE_TIMEOUT_GENERAL
            End If

            ReDim btReceived(CMD_BOOTLOADER_WRITE_PAGE.Length - 1)
            If TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btarSingleFlashPageData, 0, iPageSize, iPageNum, oEndian, btReceived, btReceived.Length) > -1 And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btReceived) Then
                iReturnVal = 0
            Else
                iReturnVal = -1
            End If

            Return iReturnVal
        End Function

        ''' <summary>
        ''' Uses the general flash-page timeout and passes the wake-up interval through unchanged.
        ''' </summary>
        Public Overridable Function WritePages(ByVal btarFlashData() As Byte, _
                                               ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, _
                                               ByVal iPageSize As Integer, _
                                               ByVal iStartAddressResetVectorsOffset As Integer, _
                                               ByVal iLengthResetVectors As Integer, _
                                               ByVal iStartAddressAppHeaderOffset As Integer, _
                                               ByVal iLengthAppHeader As Integer, _
                                               ByVal lstExcludeFlashDataAddressRange As List(Of Garrovik.Communication.IBootloader.SFlashDataRange), _
                                               ByVal iStartOffset As Integer, _
                                               ByVal iLength As Integer, _
                                               Optional ByVal iSendWakeUpTime As Integer = -1) As Integer
            Return WritePages(btarFlashData, WRITEFLASHPAGE_TIMEOUT_GENERAL, oEndian, iPageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength, iSendWakeUpTime)
        End Function

        ''' <summary>
        ''' Walks the image page by page from the aligned start offset. It sends each page that
        ''' holds data and lies outside the reset-vector page, the application-header page and the
        ''' excluded ranges. It stops at the first failed page with -1. Because iReturnVal defaults
        ''' to 0, a range in which no page is sent returns 0.
        ''' </summary>
        Public Overridable Function WritePages(ByVal btarFlashData() As Byte, _
                                               ByVal iTimeout As Integer, _
                                               ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, _
                                               ByVal iPageSize As Integer, _
                                               ByVal iStartAddressResetVectorsOffset As Integer, _
                                               ByVal iLengthResetVectors As Integer, _
                                               ByVal iStartAddressAppHeaderOffset As Integer, _
                                               ByVal iLengthAppHeader As Integer, _
                                               ByVal lstExcludeFlashDataAddressRange As List(Of Garrovik.Communication.IBootloader.SFlashDataRange), _
                                               ByVal iStartOffset As Integer, _
                                               ByVal iLength As Integer, _
                                               Optional ByVal iSendWakeUpTime As Integer = -1) As Integer

            Dim iReturnVal As Integer
            Dim iCurrPageOffset As Integer = iStartOffset
            Dim btReceived() As Byte
            Dim iCountPackets As Integer = 0

            DoInvokeInfoUpdate("Writing flash page " & IIf(HasDeviceNumber, "(Device: " & iDeviceNumber & ")", "") & "...")

            If iTimeout > 0 Then
                CMDBL_WRITEFLASHPAGE_Timeout = iTimeout
            Else
                CMDBL_WRITEFLASHPAGE_Timeout = WRITEFLASHPAGE_TIMEOUT_GENERAL
            End If

            Dim dtStart As Date = Date.Now

            ReDim btReceived(CMD_BOOTLOADER_WRITE_PAGE.Length - 1)

            ' Same round-down alignment as WriteResetVector. For example, start 700 with page size
            ' 512 becomes 512.
            Dim iStartOffsetRemainder As Integer = iCurrPageOffset Mod iPageSize
            If iStartOffsetRemainder <> 0 Then
                If iCurrPageOffset - iStartOffsetRemainder >= 0 Then
                    iCurrPageOffset -= iStartOffsetRemainder
                Else
                    iCurrPageOffset = 0
                End If
            End If

            ' Zero length means up to the last whole page: data length minus start offset minus
            ' one page. This is measured after the start is aligned.
            If iLength = 0 Then
                ' Example: a 4096-byte image with page size 512 and aligned start 0 gives iLength
                ' = 3584. The loop then visits offsets 0 through 3584, which is eight pages.
                iLength = btarFlashData.Length - iCurrPageOffset - iPageSize
            End If

            Dim iCurrByteOffset As Integer = 0
            Dim iCurrPageNum As Integer = 0
            ' Two bounds apply. The relative offset may not pass iLength, and every page must end
            ' inside the array, so a trailing partial page is never sent.
            Do While iCurrPageOffset + iCurrByteOffset <= iCurrPageOffset + iLength And iCurrPageOffset + iCurrByteOffset <= btarFlashData.Length - iPageSize
                ' And binds tighter than Or, so a page is skipped when its start lies in the page
                ' at the app-header offset, in the page at the reset-vector offset, or inside any
                ' exclusion range (inclusive on both ends). An empty exclusion list makes
                ' TrueForAll return True and so excludes nothing. Pages that are all &HFF are
                ' skipped after those tests.
                If Not (iCurrPageOffset + iCurrByteOffset >= iStartAddressAppHeaderOffset And iCurrPageOffset + iCurrByteOffset <= iStartAddressAppHeaderOffset + iPageSize - 1 Or _
                    iCurrPageOffset + iCurrByteOffset >= iStartAddressResetVectorsOffset And iCurrPageOffset + iCurrByteOffset <= iStartAddressResetVectorsOffset + iPageSize - 1 Or _
                    Not lstExcludeFlashDataAddressRange.TrueForAll(Function(x) iCurrPageOffset + iCurrByteOffset < x.StartAddress Or iCurrPageOffset + iCurrByteOffset > x.EndAddress)) _
                    AndAlso CheckForNonFF(btarFlashData, iCurrPageOffset + iCurrByteOffset, iPageSize) Then
                    ' Goes through the offset overload, so a page offset that is not a multiple of
                    ' iPageSize returns -26 and counts as a failure below.
                    Dim iTempReturnVal As Integer = TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btarFlashData, iCurrPageOffset + iCurrByteOffset, iPageSize, oEndian, btReceived, btReceived.Length)
                    iCountPackets += 1
                    DoInvokeInfoUpdate("Writing flash page " & iCurrPageNum & " pages " & IIf(HasDeviceNumber, "(Device: " & iDeviceNumber & ")", "") & "...")
                    If iTempReturnVal > -1 And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_PAGE, btReceived) Then
                        iReturnVal = 0
                        ' iCurrPageNum counts pages written successfully, for the progress text
                        ' only. The loop position is tracked by iCurrByteOffset.
                        iCurrPageNum += 1
                    Else
                        iReturnVal = -1
                    End If

                End If
                ' A skipped page keeps the previous iReturnVal, so only a failed transfer ends the
                ' loop.
                If iReturnVal < 0 Then
                    Exit Do
                Else
                    iCurrByteOffset += iPageSize
                End If
                ' The wake-up is sent once the elapsed milliseconds since the start reach
                ' iSendWakeUpTime. With the default of -1 this is true after every page, and the
                ' check has no reset, so it keeps firing on later pages too.
                If CInt(Date.Now.Subtract(dtStart).TotalMilliseconds) >= iSendWakeUpTime Then
                    SendWakeUp()
                End If
            Loop

            Return iReturnVal

        End Function

        ''' <summary>
        ''' Empty in this class. Subclasses override it to keep the device awake during long page
        ''' sequences.
        ''' </summary>
        Protected Overridable Sub SendWakeUp()
        End Sub

        ''' <summary>
        ''' These two overloads take the page size from SpecificBootloaderInfo and leave
        ''' iSendWakeUpTime at -1, so SendWakeUp runs after every page.
        ''' </summary>
        Public Function WritePages(ByVal btarFlashData() As Byte, ByVal iTimeout As Integer, ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, ByVal oBootloaderInfo As Garrovik.Communication.IBootloader.StructBootloaderInfo, ByVal iStartAddressResetVectorsOffset As Integer, ByVal iLengthResetVectors As Integer, ByVal iStartAddressAppHeaderOffset As Integer, ByVal iLengthAppHeader As Integer, ByVal lstExcludeFlashDataAddressRange As List(Of Garrovik.Communication.IBootloader.SFlashDataRange), ByVal iStartOffset As Integer, ByVal iLength As Integer) As Integer
            Return WritePages(btarFlashData, iTimeout, oEndian, (CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)).PageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength)
        End Function

        Public Function WritePages(ByVal btarFlashData() As Byte, ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, ByVal oBootloaderInfo As Garrovik.Communication.IBootloader.StructBootloaderInfo, ByVal iStartAddressResetVectorsOffset As Integer, ByVal iLengthResetVectors As Integer, ByVal iStartAddressAppHeaderOffset As Integer, ByVal iLengthAppHeader As Integer, ByVal lstExcludeFlashDataAddressRange As List(Of Garrovik.Communication.IBootloader.SFlashDataRange), ByVal iStartOffset As Integer, ByVal iLength As Integer) As Integer
            Return WritePages(btarFlashData, WRITEFLASHPAGE_TIMEOUT_GENERAL, oEndian, (CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)).PageSize, iStartAddressResetVectorsOffset, iLengthResetVectors, iStartAddressAppHeaderOffset, iLengthAppHeader, lstExcludeFlashDataAddressRange, iStartOffset, iLength)
        End Function

        ''' <summary>
        ''' Overloads fill in the page size from SpecificBootloaderInfo and the timeout from
        ''' WRITEFLASHPAGE_TIMEOUT_GENERAL as needed.
        ''' </summary>
        Public Function WriteAppHeader(ByVal btarFlashData() As Byte, ByVal iTimeout As Integer, ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, ByVal oBootloaderInfo As Garrovik.Communication.IBootloader.StructBootloaderInfo, ByVal iStartAddressAppHeaderOffset As Integer) As Integer
            Return WriteAppHeader(btarFlashData, iTimeout, oEndian, (CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)).PageSize, iStartAddressAppHeaderOffset)
        End Function

        Public Function WriteAppHeader(ByVal btarFlashData() As Byte, ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, ByVal oBootloaderInfo As Garrovik.Communication.IBootloader.StructBootloaderInfo, ByVal iStartAddressAppHeaderOffset As Integer) As Integer
            Return WriteAppHeader(btarFlashData, WRITEFLASHPAGE_TIMEOUT_GENERAL, oEndian, (CType(oBootloaderInfo.SpecificBootloaderInfo, SLDBootloaderInfo)).PageSize, iStartAddressAppHeaderOffset)
        End Function

        Public Function WriteAppHeader(ByVal btarFlashData() As Byte, ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, ByVal iPageSize As Integer, ByVal iStartAddressAppHeaderOffset As Integer) As Integer
            Return WriteAppHeader(btarFlashData, WRITEFLASHPAGE_TIMEOUT_GENERAL, oEndian, iPageSize, iStartAddressAppHeaderOffset)
        End Function

        ''' <summary>
        ''' Sends the page at iStartAddressAppHeaderOffset with the app-header command. The offset
        ''' must be page-aligned, or TransferData returns -26 and this returns -1.
        ''' </summary>
        Public Overridable Function WriteAppHeader(ByVal btarFlashData() As Byte, _
                                          ByVal iTimeout As Integer, _
                                          ByVal oEndian As Garrovik.Communication.IBootloader.enEndian, _
                                          ByVal iPageSize As Integer, _
                                          ByVal iStartAddressAppHeaderOffset As Integer) As Integer

            Dim iReturnVal As Integer
            Dim btReceived() As Byte

            DoInvokeInfoUpdate("Writing application header " & IIf(HasDeviceNumber, "(Device: " & iDeviceNumber & ")", "") & "...")

            If iTimeout > 0 Then
                CMDBL_WRITEFLASHPAGE_Timeout = iTimeout
            Else
                CMDBL_WRITEFLASHPAGE_Timeout = WRITEFLASHPAGE_TIMEOUT_GENERAL
            End If

            ReDim btReceived(CMD_BOOTLOADER_WRITE_APP_HEADER.Length - 1)
            ' The reply must equal the single WRITE_APP_HEADER byte for the result to be 0.
            If TransferData(enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER, btarFlashData, iStartAddressAppHeaderOffset, iPageSize, oEndian, btReceived, btReceived.Length) > -1 And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_WRITE_APP_HEADER, btReceived) Then
                iReturnVal = 0
            Else
                iReturnVal = -1
            End If

            Return iReturnVal
        End Function


        ''' <summary>
        ''' Uses the long ready-command default of BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY.
        ''' </summary>
        Public Overridable Function SendReadyCommand() As Integer
            Return SendReadyCommand(BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY)
        End Function

        ''' <summary>
        ''' Sends the two-byte READY command with no payload. Only a one-byte reply equal to
        ''' CMD_BOOTLOADER_READY_RESULT gives 0; any other reply or a failed transfer gives -1.
        ''' </summary>
        Public Overridable Function SendReadyCommand(ByVal iTimeout As Integer) As Integer
            Dim iReturnVal As Integer
            Dim btReceived() As Byte

            DoInvokeInfoUpdate("Sending ready command " & IIf(HasDeviceNumber, "(Device: " & iDeviceNumber & ")", "") & "...")

            If iTimeout > 0 Then
                CMDBL_COMMAND_READY_Timeout = iTimeout
            Else
                CMDBL_COMMAND_READY_Timeout = BOOTLOADER_COMMAND_TIMEOUT_COMMAND_READY
            End If


            ' The reply buffer is sized from the expected result, one byte, not from the two-byte
            ' command.
            ReDim btReceived(CMD_BOOTLOADER_READY_RESULT.Length - 1)
            If TransferData(enBootloaderCommands.CMD_BOOTLOADER_READY, IBootloader.enEndian.UNKNOWN, btReceived, btReceived.Length) > -1 And CheckBootloaderCommandResultForSuccessMessage(enBootloaderCommands.CMD_BOOTLOADER_READY, btReceived) Then
                iReturnVal = 0
            Else
                iReturnVal = -1
            End If

            Return iReturnVal
        End Function

    End Class
End Namespace
