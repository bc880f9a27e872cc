' Drives a MISADEX bootloader over a serial or LIN port. It connects to a node, reads and parses
' the bootloader's capability answers, then uploads images as XMODEM-style frames with a CRC16,
' optional retries, per-block-group acknowledgements and stepped baud-rate changes. Derived
' classes supply the byte transport (TransferRawData), the per-protocol frame senders, timeout
' recalculation and the port baud reset. GetBootloaderInfo must fill BootloaderVersionInfo before
' any download, because its SXModemBootloaderInfo gives the page size, page counts, retry and baud
' parameters and the protocol version that TransferData and TransferFlashPackage read. Each
' download sends an upload command, checks the first answer with CheckResponse, then runs
' TransferFlashData, which switches the serial settings to the Flash* values around TransferData
' and restores them afterwards.
Imports System.Text
Imports System.Runtime.InteropServices
Imports GarroVik.Communication
Imports GarroVik.Lin.M2000.Devices
Imports LIN
Imports GarroVik

Namespace GarroVik.Communication
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public MustInherit Class UnknownMISADEXBootloader
        Inherits UnknownBootloader

#Region "Constants"
        Friend Const C_NUMBER_OF_SUPPORTED_DEVICES As Integer = 8
        Friend Const C_USE_BIN_CMD_COMMUNICATION As Boolean = True

        Friend Const MISADEX_SUBCMD_REENUMERATE_UNASS As Byte = &HFF
        Friend Const MISADEX_SUBCMD_REENUMERATE_RANGE As Byte = &HFE

        ''' <summary>
        ''' XMODEM control bytes. TransferData closes a transfer with EOT, and every answered frame
        ''' must start with ACK or NAK. The 'C' byte also serves as the info command in
        ''' GetExtendedBootloaderInfo, and CheckResponse accepts it as a positive first answer.
        ''' </summary>
        Friend Const C_XMODEM_EOT As Byte = &H4
        Friend Const C_XMODEM_ACK As Byte = &H6
        Friend Const C_XMODEM_NAK As Byte = &H15
        Friend Const C_XMODEM_NCG As Byte = &H43 'C char for checksum with CRC16

        ''' <summary>
        ''' Same value as MISADEX_RESPONSE_CONNECT. The connect answer and a plain ACK cannot be told
        ''' apart by their first byte.
        ''' </summary>
        Friend Const MISADEX_ACK As Byte = &H42
        ''' <summary>
        ''' &amp;HBD is &amp;H42 with every bit inverted. Because it is larger than &amp;H42, both
        ''' GetBootloaderInfo and ParseBootloaderInfos must test for it on its own before they apply
        ''' their "&gt;= &amp;H42" range checks.
        ''' </summary>
        Friend Const MISADEX_NAK As Byte = &HBD
        ''' <summary>
        ''' Serves two purposes. TransferData splits the variable baud range into this many steps,
        ''' which gives 11 dictionary keys (step 0 through 10). ParseBootloaderInfos also multiplies
        ''' the raw erase-time byte by it.
        ''' </summary>
        Friend Const C_MISADEX_VARIABLE_BAUDRATE_STEPS As Integer = 10
        Friend Const MISADEX_RESPONSE_CONNECT As Byte = &H42

#End Region

#Region "Enums"

        ''' <summary>
        ''' The first byte of every raw command. The values follow the category bits below. For
        ''' example, BL_CMD_SEC_UPLOAD &amp;HB0 is download &amp;H80 + executable &amp;H20 +
        ''' encrypted &amp;H10, BL_CMD_UPLOAD &amp;HA0 lacks the encrypted bit, and
        ''' BL_CMD_KEYSET_UPLOAD &amp;H92 is download + encrypted + 2. The info commands (&amp;H40
        ''' to &amp;H43) are read through TransferRawDataPageIndexing.
        ''' </summary>
        Protected Enum EBIN_CMD As Byte
            BL_CMD_ENUM = &HC0
            BL_CMD_CONNECT = &HC1
            BL_CMD_APP_BOOT = &HC2
            BL_CMD_DESTROY_KEYSET = &HC3
            BL_CMD_UPLOAD = &HA0
            BL_CMD_BLDR_UPLOAD = &HA1
            BL_CMD_SEC_UPLOAD = &HB0
            BL_CMD_SEC_BLDR_UPLOAD = &HB1
            BL_CMD_SEC_XMODEM_SEQUENCE_UPLOAD_CONTINUATION = &HB2
            BL_CMD_SEC_XMODEM_SEQUENCE_UPLOAD_START = &HB3
            BL_CMD_SEC_XMODEM_SEQUENCE_UPLOAD_END = &HB4
            BL_CMD_FACTORY_PARAMETER_UPLOAD = &H80
            BL_CMD_USER_PARAMETER_UPLOAD = &H81
            BL_CMD_KEYSET_UPLOAD = &H92
            BL_CMD_UID = &H40
            BL_CMD_MCU = &H41
            BL_CMD_MCUPARAM = &H42
            BL_CMD_STATUS_INFO = &H43
        End Enum

        ''' <summary>
        ''' Bit masks that make up the EBIN_CMD values: control commands carry &amp;HC0, download
        ''' commands &amp;H80, info commands &amp;H40, and upload commands add &amp;H20 and/or
        ''' &amp;H10 for executable and encrypted images.
        ''' </summary>
        Private Enum EBIN_CMD_CATEGORY As Byte
            BL_CMD_FLAG_CONTROL = &HC0
            BL_CMD_FLAG_DOWNLOAD = &H80
            BL_CMD_FLAG_INFO = &H40
            BL_CMD_FLAG_EXECUTABLE = &H20
            BL_CMDT_FLAG_ENCRYPTED = &H10
        End Enum

#End Region

#Region "Structs"

#End Region

#Region "Abstract members"

        ''' <summary>
        ''' Transport supplied by the derived class. It writes iBytesToWrite bytes of aDataToWrite
        ''' and reads up to iBytesToRead bytes into aDataToRead, which is ByRef. Callers here then
        ''' inspect aReadBuffer.Length and byte 0, so the answer must start at index 0. Passing a
        ''' read length of 0 (an empty buffer) is how TransferData sends a frame without waiting for
        ''' an answer.
        ''' </summary>
        Friend MustOverride Function TransferRawData(aDataToWrite As Byte(), iBytesToWrite As Integer, ByRef aDataToRead As Byte(), iBytesToRead As Integer) As SCommunicationError

        ''' <summary>
        ''' TransferData calls this on the first frame, on the first frame after a change between
        ''' answered and unanswered frames, and on the frame after a retry. It passes the page size,
        ''' whether the previous frame expected an answer, and RetryMinTime after a retry or
        ''' AnswerMinTime otherwise.
        ''' </summary>
        Protected MustOverride Sub RecalcTimeoutForTranferData(iFlashBlockSize As Integer, bLastRunWasRead As Boolean, iMinTime As Integer)

        ''' <summary>
        ''' Called after every change to Serial.BaudRate in this class so that the port picks up the
        ''' new rate. TransferData passes True only when it lowers the rate after a failed answered
        ''' frame. Every other caller passes False.
        ''' </summary>
        Protected MustOverride Sub ResetPortWrapperBaudRate(bClearBuffers As Boolean)

        ''' <summary>
        ''' Called only after a successful application download on a bootloader that reports
        ''' MultiCastSupport, and only after TransferFlashData has restored the serial settings.
        ''' </summary>
        Protected MustOverride Sub StartAppInternal()

#End Region

#Region "Constructor"

        ''' <summary>
        ''' All three constructors set FlashEmptyPages to True. This overload and the next also fix
        ''' the node address that GetBootloaderInfo puts in its connect command.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal bNodeAddress As Byte)
            MyBase.New(oSerialInterfaceInstance)
            Me.NodeAddress = bNodeAddress

            Me.FlashEmptyPages = True
        End Sub

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal bNodeAddress As Byte, ByVal dInfoUpdate As Action(Of String), ByVal dPercentageUpdate As Action(Of Integer))
            MyBase.New(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)

            Me.NodeAddress = bNodeAddress

            Me.FlashEmptyPages = True
        End Sub

#Disable Warning IDE0079 ' Remove unnecessary suppression
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        ''' <summary>
        ''' NodeAddress is not set here, so it stays 0 until SetAddress assigns one. The
        ''' two-argument GetBootloaderInfo would connect to node 0 until then.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal dInfoUpdate As Action(Of String), ByVal dPercentageUpdate As Action(Of Integer))
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning IDE0079 ' Remove unnecessary suppression
            MyBase.New(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)

            Me.FlashEmptyPages = True
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The node that the connect commands address. AddressOffset exposes it. SetAddress changes
        ''' it only for the runtime types that it lists.
        ''' </summary>
        Friend Property NodeAddress As Byte

        Public Overrides ReadOnly Property AddressOffset As Byte
            Get
                Return Me.NodeAddress
            End Get
        End Property

        ''' <summary>
        ''' Shared by all instances. GetBootloaderInfo writes it from bit 7 of the first connect
        ''' answer, and ParseBootloaderInfos reads it. The most recent GetBootloaderInfo call on any
        ''' instance therefore decides the byte order that every instance uses for page counts and
        ''' baud rates.
        ''' </summary>
        Public Shared Property BigEndian As Boolean

        ''' <summary>
        ''' TransferFlashData applies these three values to Serial and to the internal iTimeoutRead
        ''' and iTimeoutWrite fields only while a flash image is being sent. FlashBaudRate is also
        ''' the fixed minimum and maximum rate when the bootloader does not report variable baud
        ''' support.
        ''' </summary>
        Friend Overridable Property FlashBaudRate As Integer = 20000
        Friend Overridable Property FlashReadTimeout As Integer = 50
        Friend Overridable Property FlashWriteTimeout As Integer = 50

#End Region

#Region "Implementation IBootloader"


        ''' <summary>
        ''' Sends nothing to the device and always reports success, because the default
        ''' SCommunicationError carries no error.
        ''' </summary>
        Public Overrides Function Disconnect() As SCommunicationError
            Return New SCommunicationError
        End Function

        Public Overrides Function IsAlive() As Boolean
            Return MyBase.IsAlive
        End Function

        Protected Overrides Function IsOnline() As Boolean
            Return MyBase.IsOnline
        End Function

        ''' <summary>
        ''' Get general infos about MISADEX/Xmodem bootloader (MCU type, hardware version, software version, LIN node address)
        ''' </summary>
        ''' <param name="oBootloaderInfo">Object with general information's about bootloader</param>
        ''' <returns>Operation result</returns>
        ''' <remarks></remarks>
        Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo, iTimeout As Integer) As SCommunicationError
            ' The interface entry point always skips the extended info read and connects to the
            ' stored NodeAddress.
            Return Me.GetBootloaderInfo(oBootloaderInfo, False, iTimeout)
        End Function

        ''' <summary>
        ''' Get general infos about MISADEX/Xmodem bootloader (MCU type, hardware version, software version, LIN node address)
        ''' </summary>
        ''' <param name="oBootloaderInfo">Object with general information's about bootloader</param>
        ''' <returns>Operation result</returns>
        ''' <remarks></remarks>
        Friend Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo, bReadExtendedBootloaderInfo As Boolean, iTimeout As Integer) As SCommunicationError
            Return Me.GetBootloaderInfo(oBootloaderInfo, Me.NodeAddress, bReadExtendedBootloaderInfo, iTimeout)
        End Function

#End Region

#Disable Warning BC31092 ' Unable to generate proxy for overriding member
        ''' <summary>
        ''' Get general infos about MISADEX/Xmodem bootloader (MCU type, hardware version, software version, LIN node address)
        ''' </summary>
        ''' <param name="oBootloaderInfo">Object with general information's about bootloader</param>
        ''' <param name="bNodeAddress"></param>
        ''' <returns>Operation result</returns>
        ''' <remarks></remarks>
        Friend Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo, bNodeAddress As Byte, bReadExtendedBootloaderInfo As Boolean, iTimeout As Integer) As SCommunicationError
#Enable Warning BC31092 ' Unable to generate proxy for overriding member
            ' Runs three connect exchanges of 3 bytes out and 8 bytes in. The first uses the
            ' sub-command from GetConnectionCommand (0 by default), and the next two use the fixed
            ' sub-commands 1 and 4. It then validates and parses the answers, optionally reads the
            ' extended info, and only at the end stores the result in BootloaderVersionInfo. A
            ' transport error on any exchange returns immediately and leaves oBootloaderInfo
            ' untouched.
            Dim oBLInfoError As New SCommunicationError

            Dim aCMD(2) As Byte

            Dim aReadBufferBLInfo(7) As Byte
            Dim aReadBufferExtBLInfo(7) As Byte
            Dim aReadBufferExtBLInfo2(7) As Byte

            Me.DoInvokeInfoUpdate($"Reading bootloader info {IIf(HasDeviceNumber, "(Node: " & bNodeAddress & ")", "")}...")

            ' 3 Byte: Con-Cmd, Device-Address, Bootloader-Cmd
            aCMD = Me.GetConnectionCommand(bNodeAddress)

            ' All three requests are sent before any answer is validated, so a rejected first
            ' answer still costs two more exchanges. The third answer is never checked here:
            ' ParseBootloaderInfos falls back to default settings when it is NAK or below &H42.
            oBLInfoError = Me.TransferRawData(aCMD, 3, aReadBufferBLInfo, 8)
            If oBLInfoError.IsError Then
                Return oBLInfoError
            End If

            ' 3 Byte: Con-Cmd, Device-Address, Bootloader-Cmd
            aCMD(0) = EBIN_CMD.BL_CMD_CONNECT
            aCMD(1) = bNodeAddress
            aCMD(2) = 1

            oBLInfoError = Me.TransferRawData(aCMD, 3, aReadBufferExtBLInfo, 8)
            If oBLInfoError.IsError Then
                Return oBLInfoError
            End If

            ' 3 Byte: Con-Cmd, Device-Address, Bootloader-Cmd
            aCMD(0) = EBIN_CMD.BL_CMD_CONNECT
            aCMD(1) = bNodeAddress
            aCMD(2) = 4
            oBLInfoError = Me.TransferRawData(aCMD, 3, aReadBufferExtBLInfo2, 8)
            If oBLInfoError.IsError Then
                Return oBLInfoError
            End If

            ' Bit 7 of the first byte carries the byte-order flag, so it is masked off before the
            ' comparison. For example, &HC2 masks to &H42 and is accepted, and the code further
            ' down then sets BigEndian to True.
            If (aReadBufferBLInfo(0) And &H7F) <> MISADEX_RESPONSE_CONNECT Then
                Return New SCommunicationError(ECommunicationError.BootloaderCmdFailed)
            ElseIf aReadBufferBLInfo.Length < 8 Then
                Return New SCommunicationError(ECommunicationError.ReadTimeOut)
            ElseIf (aReadBufferExtBLInfo(0) = MISADEX_NAK) OrElse aReadBufferExtBLInfo(0) < MISADEX_RESPONSE_CONNECT Then 'old implementation will answer with NOK or no valid answer
                Return New SCommunicationError(ECommunicationError.BootloaderCmdFailed)
            ElseIf aReadBufferExtBLInfo.Length < 6 Then
                Return New SCommunicationError(ECommunicationError.ReadTimeOut)
            End If

            ' Exceptions in this block are caught and ignored. ParseBootloaderInfos still runs
            ' with whatever fields were set before the exception, with a default MCU model and a
            ' null SWVersion if the failure came early.
            Try
                oBootloaderInfo = New IBootloader.StructBootloaderInfo()

                'first byte of aReadBufferBLInfo is just response and command
                Dim iByteFlags As Byte = aReadBufferBLInfo(1)
                Dim iPageSize As Integer = ConvertByteArray2Int(aReadBufferBLInfo, 2, 2, False, False)

                'Bit 7 of the first byte: big endian byte order
                BigEndian = (aReadBufferBLInfo(0) And &H80) <> 0
                Dim eMCUModel As IBootloader.enMCUModel
                ' The MCU model is in bytes 4 and 5. BitConverter reads in host order, which is
                ' little-endian on common .NET platforms. Reversing the copied pair therefore
                ' turns the bytes 12 34 into &H1234 for a big-endian device, while the unreversed
                ' read gives &H3412.
                If BigEndian Then
                    Dim test(1) As Byte
                    Array.Copy(aReadBufferBLInfo, 4, test, 0, 2)
                    Array.Reverse(test)
                    eMCUModel = BitConverter.ToUInt16(test, 0)
                Else
                    eMCUModel = BitConverter.ToUInt16(aReadBufferBLInfo, 4)
                End If

                ' Byte 6 is the major version and byte 7 the minor version, with the build fixed
                ' at 0. For example, 1 and 4 give 1.4.0. GetExtendedBootloaderInfo compares this
                ' value with 1.4.0, and ParseBootloaderInfos tests it for exactly 1.5.0.
                Dim oSwVErsion As Version = New Version(aReadBufferBLInfo(6), aReadBufferBLInfo(7), 0)

                oBootloaderInfo.BootloaderType = Communication.EnumBootloader.MISADEX
                oBootloaderInfo.MCUModel = eMCUModel
                oBootloaderInfo.SWVersion = oSwVErsion
                oBootloaderInfo.MultiDeviceSupport = True

            Catch ex As Exception
            End Try

            ' Parse Boot Loader info
            Dim oError As SCommunicationError
            ' Fills SpecificBootloaderInfo and MultiCastSupport from the second and third answers.
            ' On failure this method returns before BootloaderVersionInfo is replaced, so the
            ' previous info stays in effect.
            oError = ParseBootloaderInfos(aReadBufferExtBLInfo, aReadBufferExtBLInfo2, oBootloaderInfo)
            If oError.IsError Then
                Return oError
            End If

            Try
                ' SXModemBootloaderInfo is a structure, so CType yields a copy. The copy gets
                ' ExtendedBootloaderInfo, whose setter also raises HasExtendedBootloaderInfo, and
                ' must then be written back into SpecificBootloaderInfo. Otherwise the extended
                ' data would be lost.
                If bReadExtendedBootloaderInfo Then
                    Dim oExtendedBootloaderInfo As New SXmodemExtendedBootloaderInfo

                    oBLInfoError = Me.GetExtendedBootloaderInfo(oExtendedBootloaderInfo, oBootloaderInfo.SWVersion)
                    If oBLInfoError.IsError Then
                        Return oBLInfoError
                    End If

                    Dim oXModemBootloaderInfo As SXModemBootloaderInfo = CType(oBootloaderInfo.SpecificBootloaderInfo, SXModemBootloaderInfo)
                    oXModemBootloaderInfo.ExtendedBootloaderInfo = oExtendedBootloaderInfo
                    oBootloaderInfo.SpecificBootloaderInfo = oXModemBootloaderInfo
                End If

                ' Reached only when every exchange and parse succeeded. An error in the extended
                ' read returns earlier. An exception from GetExtendedBootloaderInfo becomes
                ' ErrorParsingReadBuffer, also without storing anything.
                Me.BootloaderVersionInfo = oBootloaderInfo
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.ErrorParsingReadBuffer, ex)
            End Try

            Return oBLInfoError
        End Function

        ''' <summary>
        ''' Reads the extended info with the 'C' command through TransferRawDataPageIndexing, so the
        ''' device itself decides the length. The length picks the layout: under 24 bytes is
        ''' reported as ReadTimeOut, 24 to 63 bytes is the flag-and-key-hash layout, 64 bytes or
        ''' more is the diagnostic-counter layout, and from 76 bytes the key hashes follow the
        ''' counters. Exceptions from short data are not caught here.
        ''' </summary>
        Public Function GetExtendedBootloaderInfo(ByRef oExtendedBootloaderInfo As SXmodemExtendedBootloaderInfo, oSWVersion As Version) As SCommunicationError
            Dim oError As New SCommunicationError
            Dim aReadData As Byte() = New Byte(7) {}
            Dim iIndex As Integer = 0

            oError = Me.TransferRawDataPageIndexing(C_XMODEM_NCG, aReadData, 64)
            If oError.IsError Then
                Return oError
            End If

            ' AffectedDataBytesOrElements carries the byte count that TransferRawDataPageIndexing
            ' returned with its NoError result.
            If oError.AffectedDataBytesOrElements < 0 Then
                Return New SCommunicationError(ECommunicationError.ReadTimeOut)
            End If

            oExtendedBootloaderInfo = New SXmodemExtendedBootloaderInfo
            oExtendedBootloaderInfo.InfoSize = aReadData.Length
            oExtendedBootloaderInfo.RawData = aReadData
            ' Both layouts begin the same way. Bytes 0 to 2 are flags that test only bit 0, byte 3
            ' is the LIN node index, and byte 4 is the algorithm mask or, before 1.4.0, a skipped
            ' byte. Parsing always continues at byte 5.
            If aReadData.Length >= 24 Then
                'Parse old boot info structure
                oExtendedBootloaderInfo.IsUpdateSuccess = (aReadData(iIndex) And 1) <> 0 : iIndex += 1 : oExtendedBootloaderInfo.IsConnected = (aReadData(iIndex) And 1) <> 0 : iIndex += 1 : oExtendedBootloaderInfo.IsPPPActive = (aReadData(iIndex) And 1) <> 0 : iIndex += 1
                oExtendedBootloaderInfo.LINNodeIndex = aReadData(iIndex) : iIndex += 1

                'Boot Info v1: Read unused bytes
                If oSWVersion >= New Version("1.4.0") Then
                    oExtendedBootloaderInfo.AlgorithmsSupported = aReadData(iIndex) : iIndex += 1 'TEA, XTEA, XTEA_1, XTEA_2
                Else
                    iIndex += 1
                End If

                ' Old layout from byte 5: six one-bit flags, one padding byte, then three 4-byte
                ' key hashes. That ends exactly at byte 24, which matches the lower length bound.
                If aReadData.Length >= 24 AndAlso aReadData.Length < 64 Then
                    oExtendedBootloaderInfo.ConfigDataValid = (aReadData(iIndex) And 1) <> 0 : iIndex += 1 : oExtendedBootloaderInfo.CodeFlashLockedOnStartup = (aReadData(iIndex) And 1) <> 0 : iIndex += 1 : oExtendedBootloaderInfo.LockingRoutineFailure = (aReadData(iIndex) And 1) <> 0 : iIndex += 1

                    oExtendedBootloaderInfo.PageWriteFailure = (aReadData(iIndex) And 1) <> 0 : iIndex += 1 : oExtendedBootloaderInfo.PageEraseFailure = (aReadData(iIndex) And 1) <> 0 : iIndex += 1 : oExtendedBootloaderInfo.SectorEraseFailure = (aReadData(iIndex) And 1) <> 0 : iIndex += 1
                    iIndex += 1
                    Dim aTemp1(3) As Byte
                    Array.Copy(aReadData, iIndex, aTemp1, 0, 4) : iIndex += 4
                    ' Each hash is stored in reversed byte order. KeyHash1Value through
                    ' KeyHash3Value later read the stored array with BitConverter.ToUInt32.
                    Array.Reverse(aTemp1)
                    oExtendedBootloaderInfo.KeyHash1 = aTemp1

                    Dim aTemp2(3) As Byte
                    Array.Copy(aReadData, iIndex, aTemp2, 0, 4) : iIndex += 4
                    Array.Reverse(aTemp2)
                    oExtendedBootloaderInfo.KeyHash2 = aTemp2

                    Dim aTemp3(3) As Byte
                    Array.Copy(aReadData, iIndex, aTemp3, 0, 4) : iIndex += 4
                    Array.Reverse(aTemp3)
                    oExtendedBootloaderInfo.KeyHash3 = aTemp3

                ElseIf aReadData.Length >= 64 Then

                    ' Diagnostic layout: counters and assert/warning data are read with
                    ' ConvertByteArray2Int in the order of the structure's fields. Padding is
                    ' skipped after the 2-byte command count, after each one-byte count or line
                    ' number, and after the three flags, so that the following values start on
                    ' 4-byte boundaries.
                    oExtendedBootloaderInfo.CommandLoopIterations = ConvertByteArray2Int(aReadData, iIndex, 4, False, True) : iIndex += 4
                    oExtendedBootloaderInfo.CommandsProcessed = ConvertByteArray2Int(aReadData, iIndex, 2, False, True) : iIndex += 2 : iIndex += 2
                    oExtendedBootloaderInfo.LastAssert_PointerToFile = ConvertByteArray2Int(aReadData, iIndex, 4, False, True) : iIndex += 4
                    oExtendedBootloaderInfo.LastAssert_Line = ConvertByteArray2Int(aReadData, iIndex, 1, False, True) : iIndex += 1 : iIndex += 3
                    oExtendedBootloaderInfo.LastAssert_Pointer_Str = ConvertByteArray2Int(aReadData, iIndex, 4, False, True) : iIndex += 4

                    oExtendedBootloaderInfo.NumberOfAsserts = ConvertByteArray2Int(aReadData, iIndex, 1, False, True) : iIndex += 1 : iIndex += 3
                    oExtendedBootloaderInfo.AssertLastWarning_PointerToMsg = ConvertByteArray2Int(aReadData, iIndex, 4, False, True) : iIndex += 4
                    oExtendedBootloaderInfo.AssertLastWarning_Value = ConvertByteArray2Int(aReadData, iIndex, 4, False, True) : iIndex += 4
                    oExtendedBootloaderInfo.NumberOfWarnings = ConvertByteArray2Int(aReadData, iIndex, 1, False, True) : iIndex += 1 : iIndex += 3

                    oExtendedBootloaderInfo.ConfigDataValid = (aReadData(iIndex) And 1) <> 0 : iIndex += 1 : oExtendedBootloaderInfo.CodeFlashLockedOnStartup = (aReadData(iIndex) And 1) <> 0 : iIndex += 1 : oExtendedBootloaderInfo.LockingRoutineFailure = (aReadData(iIndex) And 1) <> 0 : iIndex += 1 : iIndex += 1

                    oExtendedBootloaderInfo.FlashOp_NumberOfPageWrites = ConvertByteArray2Int(aReadData, iIndex, 2, False, True) : iIndex += 2
                    oExtendedBootloaderInfo.FlashOp_NumberOfPageWriteFailures = ConvertByteArray2Int(aReadData, iIndex, 2, False, True) : iIndex += 2
                    oExtendedBootloaderInfo.FlashOp_NumberOfPageErases = ConvertByteArray2Int(aReadData, iIndex, 2, False, True) : iIndex += 2
                    oExtendedBootloaderInfo.FlashOp_NumberOfPageEraseFailures = ConvertByteArray2Int(aReadData, iIndex, 2, False, True) : iIndex += 2

                    oExtendedBootloaderInfo.EnumerateTimeoutMicroseconds = ConvertByteArray2Int(aReadData, iIndex, 4, False, True) : iIndex += 4
                    oExtendedBootloaderInfo.EnumerateMinPulseLengthMicroseconds = ConvertByteArray2Int(aReadData, iIndex, 4, False, True) : iIndex += 4
                    oExtendedBootloaderInfo.EnumerateMaxPulseLengthMicroseconds = ConvertByteArray2Int(aReadData, iIndex, 4, False, True) : iIndex += 4

                    If aReadData.Length >= 76 Then '1.4.7 and later
                        Dim aTemp1(3) As Byte
                        Array.Copy(aReadData, iIndex, aTemp1, 0, 4) : iIndex += 4
                        Array.Reverse(aTemp1)
                        oExtendedBootloaderInfo.KeyHash1 = aTemp1

                        Dim aTemp2(3) As Byte
                        Array.Copy(aReadData, iIndex, aTemp2, 0, 4) : iIndex += 4
                        Array.Reverse(aTemp2)
                        oExtendedBootloaderInfo.KeyHash2 = aTemp2

                        Dim aTemp3(3) As Byte
                        Array.Copy(aReadData, iIndex, aTemp3, 0, 4) : iIndex += 4
                        Array.Reverse(aTemp3)
                        oExtendedBootloaderInfo.KeyHash3 = aTemp3
                    End If
                End If

            Else
                ' An answer shorter than 24 bytes holds neither layout, so it is treated like a
                ' missing answer.
                Return New SCommunicationError(ECommunicationError.ReadTimeOut)
            End If

            Return oError
        End Function

        ''' <summary>
        ''' Reads data page by page (8 bytes per page) for the given info command
        ''' </summary>
        ''' <param name="aMISADEXInfoCMD">Info command</param>
        ''' <param name="aDataToRead">Read data</param>
        ''' <param name="iBytesToRead">Bytes to read</param>
        ''' <returns>AffectedDataBytesOrElements: number of read bytes</returns>
        Friend Function TransferRawDataPageIndexing(ByVal aMISADEXInfoCMD As Byte, ByRef aDataToRead As Byte(), iBytesToRead As Integer) As SCommunicationError
            ' Page 0 ({cmd, 0}) must answer with MISADEX_ACK in byte 0 and the total length in
            ' bytes 2 and 3. Pages 1 to n ({cmd, n}) each return 8 bytes. For example, a length of
            ' 12 requests pages 1 and 2, takes 8 bytes from page 1 and 4 bytes from page 2, and
            ' returns a count of 12. A length of 0 requests no pages and returns an empty array
            ' with a count of 0.
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(7) {}
            Dim iDataToTransfer As Integer = 0

            'A version where we do page indexing on misadex boards
            oError = Me.TransferRawData(New Byte() {aMISADEXInfoCMD, 0}, 2, aReadBuffer, 8)
            ' Whether the header exchange failed in transport or answered with something other
            ' than ACK, the result is UnknownError, so the original error is not passed on.
            If Not oError.IsError AndAlso aReadBuffer(0) = MISADEX_ACK Then
                Dim iReadBytes As Integer = ConvertByteArray2Int(aReadBuffer, 2, 2, False, False)

                ' The caller's buffer is replaced by one sized from the header, so the result
                ' length comes from the device and not from the buffer passed in. Because page
                ' numbers travel as one byte, this scheme addresses at most 255 pages (2040
                ' bytes).
                aDataToRead = New Byte(iReadBytes - 1) {}

                ' Math.Ceiling(12 / 8) = 2 gives i = 0 and 1. Math.Max keeps the upper bound at
                ' -1, so the loop is skipped, when the reported length is 0.
                For i As Integer = 0 To CInt(Math.Max(0, Math.Ceiling(iReadBytes / 8)) - 1)
                    'get data 0 div 8 = 0; 7 div 8 = 0; 8 div 8 = 1, 16 div 8 =2  ...
                    oError = Me.TransferRawData(New Byte() {aMISADEXInfoCMD, CByte(i + 1)}, 2, aReadBuffer, 8)
                    ' The first failed page stops the loop, and its error is returned.
                    If Not oError.IsError Then
                        ' Full pages are copied whole. The last, partial page copies only the
                        ' bytes that remain in the result, which are length − i×8.
                        If aDataToRead.Length >= (i * 8) + 8 Then
                            Array.Copy(aReadBuffer, 0, aDataToRead, i * 8, 8)
                            iDataToTransfer += 8
                        Else
                            Dim iRestLength As Integer = aDataToRead.Length - (i * 8)
                            Array.Copy(aReadBuffer, 0, aDataToRead, i * 8, iRestLength)
                            iDataToTransfer += iRestLength
                        End If
                    Else
                        'ReadTimeOut -> no data -> done
                        oError = New SCommunicationError(ECommunicationError.UnknownError)
                        Exit For
                    End If
                Next
            Else
                oError = New SCommunicationError(ECommunicationError.UnknownError)
            End If
            If oError.IsError Then Return oError
            ' On success the byte count travels in the error structure, and
            ' GetExtendedBootloaderInfo tests it.
            Return New SCommunicationError(ECommunicationError.NoError, iDataToTransfer)
        End Function

        ''' <summary>
        ''' Transfer data in MISADEX-Xmodem mode
        ''' </summary>
        ''' <param name="aFlashImage">Flash data</param>
        ''' <param name="iResponseTimeout"></param>
        ''' <param name="bEncrypted">True = encrypted</param>
        ''' <returns>Completion code</returns>
        ''' <remarks>Completion code must be provided</remarks>
        Friend Function TransferFlashData(aFlashImage As Byte(), iResponseTimeout As Integer, bEncrypted As Boolean) As SCommunicationError
            ' Saves the port's baud rate and timeouts and the class's internal read/write
            ' timeouts, switches all of them to the Flash* values, and resets the port. It then
            ' sends the image, restores every saved value, and resets the port again.
            ' iResponseTimeout becomes the break time of the final EOT exchange: parameter
            ' downloads pass 0 and the other downloads pass 500.
            Dim oError As SCommunicationError = New SCommunicationError
            Dim iBaudRateBackUp As Integer = 0
            Dim iReadTimeoutBackUp As Integer = 0
            Dim iWriteTimeoutBackUp As Integer = 0
            Dim iTimeoutWriteBackUp As Integer = 0
            Dim iTimeoutReadBackUp As Integer = 0

            iBaudRateBackUp = Serial.BaudRate
            iReadTimeoutBackUp = Serial.ReadTimeout
            iWriteTimeoutBackUp = Serial.WriteTimeout
            iTimeoutWriteBackUp = Me.iTimeoutWrite
            iTimeoutReadBackUp = Me.iTimeoutRead

            Me.iTimeoutWrite = Me.FlashWriteTimeout
            Me.iTimeoutRead = Me.FlashReadTimeout

            Serial.BaudRate = Me.FlashBaudRate
            Serial.ReadTimeout = Me.FlashReadTimeout
            Serial.WriteTimeout = Me.FlashWriteTimeout

            ' The port only picks up the new Serial.BaudRate after this reset. Without it, frames
            ' would still go out at the previous rate.
            Me.ResetPortWrapperBaudRate(False)

            oError = Me.TransferData(aFlashImage, iResponseTimeout, bEncrypted)

            Me.iTimeoutWrite = iTimeoutWriteBackUp
            Me.iTimeoutRead = iTimeoutReadBackUp

            Serial.BaudRate = iBaudRateBackUp
            Serial.ReadTimeout = iReadTimeoutBackUp
            Serial.WriteTimeout = iWriteTimeoutBackUp

            Me.ResetPortWrapperBaudRate(False)

            If Not oError.IsError Then
                ' 100% is reported only on success, because TransferData's own progress reports
                ' stop short of 100 on multi-page images until the last page is sent.
                Me.DoInvokePercentageUpdate(100)
            End If

            Return oError
        End Function

        ''' <summary>
        ''' Transfer data in MISADEX-Xmodem mode
        ''' </summary>
        ''' <param name="aFlashImage">Flash data</param>
        ''' <param name="bEncrypted">True = encrypted</param>
        ''' <returns>Operation result</returns>
        ''' <remarks></remarks>
        Private Function TransferData(aFlashImage As Byte(), iResponseTimeout As Integer, bEncrypted As Boolean) As SCommunicationError
            ' Sends the image as frames made of SOH, a block index, its complement, one page of
            ' data and a big-endian CRC16, so each frame is the page size + 5 bytes. An answer is
            ' read only at the end of each group of MaxBlockCount frames and on the last frame. A
            ' NAK rewinds to the block that the device reports. A failure is retried once, or,
            ' with variable baud, triggers a step down in rate. A run of successes allows a step
            ' back up. After the last page an EOT is sent.
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(0) {}
            Dim iCRCResult As UShort = 0
            Dim iCurrentIndex As Integer = 0
            Dim iPageSize As Integer = 128
            Dim bDoRetry As Boolean = False
            Dim bVariableBaudrate As Boolean = False
            Dim iBaudRateMax As Integer = Me.FlashBaudRate
            Dim iBaudRateMin As Integer = Me.FlashBaudRate
            Dim iBaudRateStep As Integer = 0
            Dim bBaudrateHasChanged As Boolean = False

            Dim iMaxBlockCount As Integer = 0

            Dim iAnswerMinTime As Integer
            Dim iRetryMinTime As Integer

            Dim iSuccessfullTransferAfterLastFailAndCount As Integer = 0
            Dim dicBaudrateFailCount As New Dictionary(Of Integer, Integer)

            Try
                ' Every transfer parameter comes from the parsed SXModemBootloaderInfo. Without
                ' it, the code uses 128-byte pages, no retries and the fixed FlashBaudRate, and
                ' waits a flat 500 ms for the flash erase.
                If Not Me.BootloaderVersionInfo.SpecificBootloaderInfo Is Nothing AndAlso TypeOf Me.BootloaderVersionInfo.SpecificBootloaderInfo Is SXModemBootloaderInfo Then
                    iPageSize = DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PageSize
                    bDoRetry = DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).RetryEnabled
                    bVariableBaudrate = DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).VariableBaudRate
                    iMaxBlockCount = DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).MaxBlockCount
                    iAnswerMinTime = DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).AnswerMinTime
                    iRetryMinTime = DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).RetryMinTime
                    If bVariableBaudrate Then
                        iBaudRateMax = DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).MaxBaudRate
                        iBaudRateMin = DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).MinBaudRate

                        ' Hook for derived classes, which may narrow the reported range through
                        ' the ByRef arguments before the step size is computed.
                        Me.CheckBaurateOfPortWrappper(iBaudRateMax,
                            iBaudRateMin)

                        ' Splits the range into C_MISADEX_VARIABLE_BAUDRATE_STEPS equal steps. For
                        ' example, min 19200 and max 115200 give a step of 9600 and keys 19200,
                        ' 28800, ..., 115200, each starting with 0 failures.
                        iBaudRateStep = (iBaudRateMax - iBaudRateMin) / C_MISADEX_VARIABLE_BAUDRATE_STEPS
                        ' Besides registering every step with a fail count of 0, the loop raises
                        ' the port to the lowest step strictly above the current rate. For
                        ' example, a current rate of 20000 with min 19200 and step 9600 moves to
                        ' 28800. If the current rate is at or above every step, the rate stays
                        ' unchanged.
                        For i As Integer = 0 To C_MISADEX_VARIABLE_BAUDRATE_STEPS
                            dicBaudrateFailCount.Add(iBaudRateMin + (iBaudRateStep * (i)), 0)
                            If Not bBaudrateHasChanged Then
                                If Serial.BaudRate < iBaudRateMin + (iBaudRateStep * (i)) Then

                                    Serial.BaudRate = iBaudRateMin + (iBaudRateStep * (i))
                                    bBaudrateHasChanged = True
                                    'reset com-port baudrate
                                    Me.ResetPortWrapperBaudRate(False)

                                End If
                            End If
                        Next
                    End If

                    'No fancy multi loader
                    If Not Me.BootloaderVersionInfo.MultiCastSupport Then
                        ' Without multicast, the PC waits FirmwareAreaEraseTime milliseconds for
                        ' the erase before sending the first frame. With multicast, the download
                        ' methods instead widen the read timeout of the upload command.
                        System.Threading.Thread.Sleep(DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).FirmwareAreaEraseTime)
                    End If
                Else
                    iPageSize = 128
                    System.Threading.Thread.Sleep(500) 'At this point its unknown how long the erasing of the flash takes
                End If
            Catch ex As Exception
                ' Only the page size falls back here. Retry, baud and block-count values read
                ' before the exception keep their values.
                iPageSize = 128
            End Try

            ' For example, a 300-byte image with 128-byte pages gives Ceiling(2.34) − 1 = 2, so
            ' there are three frames, and the last one carries 44 data bytes followed by zeros. An
            ' empty image gives -1, which skips the loop and sends only the EOT.
            Dim iMaxIndex As Integer = CInt(Math.Ceiling(aFlashImage.Length / iPageSize)) - 1
            Dim iProgress As Integer = 0
            Dim iProgressOld As Integer = 0
            Dim bFirstBlock As Boolean = True
            Dim bTransferContinuation As Boolean = False
            Dim bRangeReported As Boolean = False
            Dim bMultiCastResponse = False
            Dim bSuccessfulTransferAfterRetry As Boolean = False

            Dim rnd As Random = New Random(DateTime.Now.Second + DateTime.Now.Day + DateTime.Now.Millisecond)

            Dim deviceTurnedOffArr(3) As Boolean

            'Size of flash image (flashSize) in bytes e.g., 262144
            'Flash page (startAddress) to be written: e.g., every 128 bytes -> 128*i (where i is a counter)
            'Flash block (blockNum) to be written (reduces errors in the event of power outage): every 4*128 bytes -> 4*128*i ( where i is a counter)
            'record progress in low resolution eeprom (minor_index): every 16 bytes (16 blocks) -> 16*128*j (where j is a counter)
            'record progress in high resolution external eeprom (a_info): every 2 blocks into external eeprom (upto 4096 blocks) -> 2*4*128 (where k is a counter)

            For iCurrentIndex = 0 To iMaxIndex

                ' The index byte starts at 1 and wraps modulo 256. Block 0 is sent as 1 with
                ' complement 254, and block 255 is sent as 0 with complement 255.
                Dim aWriteBuffer(iPageSize + 4) As Byte
                Dim bPageIndex As Byte = CByte((iCurrentIndex + 1) And &HFF)

                aWriteBuffer(0) = &H1 'SOH
                aWriteBuffer(1) = bPageIndex
                aWriteBuffer(2) = CByte(255 - bPageIndex)
                ' The last, short page copies only the remaining bytes. The rest of the new buffer
                ' stays zero, so the CRC always covers a full page.
                If aFlashImage.Length < (iCurrentIndex * iPageSize) + iPageSize Then
                    Array.Copy(aFlashImage,
                               iCurrentIndex * iPageSize,
                               aWriteBuffer,
                               3,
                               aFlashImage.Length - (iCurrentIndex * iPageSize))
                Else
                    Array.Copy(aFlashImage,
                               iCurrentIndex * iPageSize,
                               aWriteBuffer,
                               3,
                               iPageSize)
                End If

                ' The CRC covers only the page data, not the three header bytes. It starts from
                ' &HFFFF and is stored high byte first, directly after the data.
                Dim aPackageData(iPageSize - 1) As Byte
                Array.Copy(aWriteBuffer, 3, aPackageData, 0, iPageSize)

                iCRCResult = UnknownBootloader.CalculateCRC16XMODE1021(aPackageData, iPageSize, &HFFFFUS)
                aWriteBuffer(iPageSize + 3) = CByte(iCRCResult >> 8 And &HFF)
                aWriteBuffer(iPageSize + 4) = CByte(iCRCResult And &HFF)

                Me.ShowVerboseDebugMessage("CRC: " & aWriteBuffer(iPageSize + 3).ToString("X2") & " " & aWriteBuffer(iPageSize + 4).ToString("X2"), 2)

                ' VB's "/" divides in floating point, so block 1 of a maximum index of 2 gives 0.5
                ' × 100 = 50 rather than 0. A single-page image reports 100 at once.
                If iMaxIndex <> 0 Then
                    iProgress = iCurrentIndex / iMaxIndex * 100
                Else
                    iProgress = 100
                End If

                If iProgressOld <> iProgress Then
                    iProgressOld = iProgress
                    Me.DoInvokePercentageUpdate(iProgressOld)
                End If

                ' At this point bMultiCastResponse still describes the previous frame. It is
                ' passed to the hook as "last run was read" so that the hook can pick a read or a
                ' write timing.
                If bFirstBlock OrElse bMultiCastResponse OrElse bSuccessfulTransferAfterRetry Then
                    bFirstBlock = False
                    Me.RecalcTimeoutForTranferData(iPageSize, bMultiCastResponse, If(bSuccessfulTransferAfterRetry, iRetryMinTime, iAnswerMinTime))
                End If

                ' Flash at least every block count, and also the last block of the file
                If iMaxBlockCount <= 1 OrElse (iCurrentIndex <> 0 AndAlso iCurrentIndex Mod iMaxBlockCount = 0 OrElse iCurrentIndex = iMaxIndex) Then
                    aReadBuffer = New Byte(1) {}
                    bMultiCastResponse = True
                Else
                    aReadBuffer = {}
                    If bMultiCastResponse Then
                        bFirstBlock = True
                        bMultiCastResponse = False
                    End If
                End If


                ' Dispatches by protocol version. The frame length is always the page size + 5.
                ' The read length is 2 for answered frames and 0 otherwise.
                oError = Me.TransferFlashPackage(aWriteBuffer, iPageSize + 5, aReadBuffer, aReadBuffer.Length, bEncrypted)

                If aReadBuffer.Length > 0 AndAlso Not oError.IsError Then

                    If aReadBuffer(0) = C_XMODEM_ACK Then
                        'Block successful send Ack
                        Me.ShowVerboseDebugMessage("Block send ACK", 2)

                        If aReadBuffer(1) < &H1 Then
                            bRangeReported = True
                        Else
                            bRangeReported = False
                        End If
                    ElseIf aReadBuffer(0) = C_XMODEM_NAK Then
                        'Block send Nack
                        Me.ShowVerboseDebugMessage("Block send NAK", 2)
                        oError = New SCommunicationError(ECommunicationError.NAKReceived)

                        Dim iMisingDevices As Integer
                        ' On NAK, byte 1 names the block the device expects. Sent index 10 with
                        ' reported index 7 gives 3, and a wrap such as sent 3 with reported 250
                        ' gives 255 − 250 + 3 + 1 = 9. The value is capped at MaxBlockCount − 1.
                        ' With sent index 9 (block 8) and reported index 6, the rewind gives 5,
                        ' the retry decrement gives 4, and Next resumes at block 5, whose index is
                        ' 6.
                        If aWriteBuffer(1) < aReadBuffer(1) Then
                            iMisingDevices = &HFF - aReadBuffer(1) + aWriteBuffer(1) + 1
                        Else
                            iMisingDevices = aWriteBuffer(1) - aReadBuffer(1)
                        End If
                        If iMisingDevices > iMaxBlockCount - 1 Then
                            iMisingDevices = iMaxBlockCount - 1
                        End If

                        iCurrentIndex = iCurrentIndex - iMisingDevices
                    Else
                        Me.ShowVerboseDebugMessage("Block message contains no cmd: " & aReadBuffer(0).ToString("X2"), 1)
                        oError = New SCommunicationError(ECommunicationError.BootloaderCmdFailed)
                    End If
                End If

                ' Without retries, any error ends the loop with oError still set. The EOT is then
                ' skipped and that error is returned.
                If oError.IsError Then
                    If bDoRetry Then
                        'Block send Failed

                        'Make Retry
                        iCurrentIndex -= 1

                        bSuccessfulTransferAfterRetry = True

                        ' Only failures of answered frames change the rate. The failure is counted
                        ' for the current rate. Above the minimum, the rate drops one step (never
                        ' below the minimum), the port buffers are cleared and timeouts are
                        ' recomputed. At the minimum, the transfer ends on the third failure at
                        ' that rate. The success counter restarts either way, and the forgive-once
                        ' rule further down is skipped.
                        If bVariableBaudrate Then
                            '#4 check for packet error
                            If bMultiCastResponse Then
                                'packet error reduce baudrate and start upload from beginning

                                dicBaudrateFailCount(Serial.BaudRate) += 1

                                If Serial.BaudRate <> iBaudRateMin Then
                                    'We are running with variable baudrate which has not yet reached the lowes baudrate -> lower baudrate and restart multicast
                                    bFirstBlock = True

                                    If iBaudRateMin < Serial.BaudRate - iBaudRateStep Then
                                        Me.ShowVerboseDebugMessage("SET BAUDRATE (ERROR) to: " & CStr(Serial.BaudRate - iBaudRateStep), -1)
                                        Serial.BaudRate = Serial.BaudRate - iBaudRateStep
                                    Else
                                        Me.ShowVerboseDebugMessage("SET BAUDRATE (ERROR/MIN) to: " & CStr(iBaudRateMin), -1)
                                        Serial.BaudRate = iBaudRateMin
                                    End If
                                    Me.ResetPortWrapperBaudRate(True)
                                Else
                                    If Not dicBaudrateFailCount(Serial.BaudRate) <= 2 Then
                                        'We are running at the lowes possible baudrate, but for some devicxs we failed 3 times -> cancel this
                                        Me.ShowVerboseDebugMessage("Cancel Flash Download: Fails reached 3 at lowest baudrate", -1)
                                        Exit For
                                    End If
                                End If

                                iSuccessfullTransferAfterLastFailAndCount = 0
                                Continue For

                            End If

                        End If

                        ' A failure that does not lead to a rate change is forgiven once through
                        ' bTransferContinuation, and a second failure while it is still set ends
                        ' the transfer. The flag is cleared only when variable baud is off and an
                        ' answered frame succeeds, so in variable-baud mode one forgiveness covers
                        ' the rest of the transfer.
                        If Not bTransferContinuation Then
                            'alll good if first time packet failed, give it second chance
                            bTransferContinuation = True
                            Continue For
                        Else
                            'Retry also Failed
                            Me.ShowVerboseDebugMessage("Cancel Flash Download: Retry failed", -1)
                            Exit For
                        End If
                    Else
                        Me.ShowVerboseDebugMessage("Cancel Flash Download: No retries, transmitting failed", -1)
                        Exit For
                    End If
                Else
                    ' A clean frame ends the retry state, so only the single frame after a retry
                    ' gets its timeout computed with RetryMinTime.
                    bSuccessfulTransferAfterRetry = False
                End If
                ' Below the maximum, successes are counted. After more than 25 × (fail count of
                ' the next higher step + 1) of them, the rate goes up one step at the next
                ' answered frame, provided that step has failed fewer than 3 times. For example,
                ' if the higher step failed once, 51 successes are needed.
                If bVariableBaudrate Then
                    'Variable baudrate supported
                    If Serial.BaudRate <> iBaudRateMax Then
                        'Failed last time - count the successfull packages since then
                        iSuccessfullTransferAfterLastFailAndCount += 1
                        'at failed baudrate we expect to fit the maxium packages between failure
                        If iSuccessfullTransferAfterLastFailAndCount > 25 * (dicBaudrateFailCount(Serial.BaudRate + iBaudRateStep) + 1) Then
                            'Successful transfered maximum package count -> retry higher baudrate
                            If bMultiCastResponse Then
                                iSuccessfullTransferAfterLastFailAndCount = 0

                                If dicBaudrateFailCount(Serial.BaudRate + iBaudRateStep) < 3 Then
                                    bFirstBlock = True
                                    If iBaudRateMax > Serial.BaudRate + iBaudRateStep Then
                                        Me.ShowVerboseDebugMessage("SET BAUDRATE (OK) to: " & CStr(Serial.BaudRate + iBaudRateStep), -1)
                                        Serial.BaudRate = Serial.BaudRate + iBaudRateStep
                                    Else
                                        Me.ShowVerboseDebugMessage("SET BAUDRATE (OK/MAX) to: " & CStr(iBaudRateMax), -1)
                                        Serial.BaudRate = iBaudRateMax
                                    End If
                                    Me.ResetPortWrapperBaudRate(False)
                                End If
                            End If
                        End If
                    End If
                Else
                    'Variable baudrate not supported
                    If bTransferContinuation Then
                        If bMultiCastResponse Then
                            bTransferContinuation = False
                        End If
                    End If
                End If
            Next

            ' The EOT frame has the same length as a data frame, with EOT in byte 0 and zeros
            ' after it. It expects a one-byte ACK within iResponseTimeout. With retries, one
            ' failed EOT is repeated once and a second failure leaves the loop with the error.
            ' Without retries, the first failure ends the loop.
            If Not oError.IsError Then
                '---- EOT start ----
                'End of Transmission

                Me.ShowVerboseDebugMessage("Send EOT", 2)
                Dim aWriteBuffer(iPageSize + 4) As Byte

                aWriteBuffer(0) = C_XMODEM_EOT

                aReadBuffer = New Byte(0) {}

                Dim bLastRetryDone As Boolean = False
                Dim bWaitForLastRetry As Boolean = False

                Do
                    'ACK/C -> send EOT -> wait for ACK -> finish

                    oError = Me.TransferFlashPackageAndCheckResponse(aWriteBuffer, aWriteBuffer.Length, aReadBuffer, aReadBuffer.Length, bEncrypted, iResponseTimeout)

                    If oError.IsError Then
                        'No Answer / timeout / ...
                        If bDoRetry Then
                            bLastRetryDone = False
                            If bWaitForLastRetry Then
                                'Retry Failed
                                Exit Do
                            Else
                                Me.ShowVerboseDebugMessage("Retry EOT pkg", -1)
                                bWaitForLastRetry = True
                            End If
                        Else
                            Me.ShowVerboseDebugMessage("EOT Failed: " & oError.ToString, -1)
                            bLastRetryDone = True
                        End If
                    Else
                        Me.ShowVerboseDebugMessage("EOT ACK", -1)
                        bLastRetryDone = True
                    End If
                Loop Until bLastRetryDone
            End If

            Return oError
        End Function

        ''' <summary>
        ''' Empty hook. Derived classes may clamp the bootloader's baud range to what their port
        ''' supports before TransferData builds its steps.
        ''' </summary>
        Protected Overridable Sub CheckBaurateOfPortWrappper(ByRef iMaxBaudRate As Integer, ByRef iMinBaudRate As Integer)
        End Sub

        ''' <summary>
        ''' Translates the first answer byte: ACK succeeds, NAK becomes NAKReceived and anything
        ''' else becomes BootloaderCmdFailed. Any transport error is replaced by BlockReadFailed.
        ''' The caller must request at least one byte, because byte 0 is read unconditionally.
        ''' </summary>
        Private Function TransferFlashPackageAndCheckResponse(aWriteBuffer As Byte(), iBytesToWrite As Integer, ByRef aReadBuffer As Byte(), iBytesToRead As Integer, bEncrypted As Boolean, Optional iBreakTime As Integer = -1) As SCommunicationError
            Dim oError As New SCommunicationError

            oError = Me.TransferFlashPackage(aWriteBuffer, iBytesToWrite, aReadBuffer, iBytesToRead, bEncrypted, iBreakTime)

            If Not oError.IsError Then
                'Package Successful transfered
                If aReadBuffer(0) = C_XMODEM_ACK Then
                    'Block send successful Ack
                    Me.ShowVerboseDebugMessage("Block send ACK", 2)
                ElseIf aReadBuffer(0) = C_XMODEM_NAK Then
                    'Block send Nack
                    Me.ShowVerboseDebugMessage("Block send NAK", 2)
                    oError = New SCommunicationError(ECommunicationError.NAKReceived)
                Else
                    Me.ShowVerboseDebugMessage("Block message contains no cmd: " & aReadBuffer(0).ToString("X2"), 1)
                    oError = New SCommunicationError(ECommunicationError.BootloaderCmdFailed)
                End If
            Else
                'Package not transfered
                Me.ShowVerboseDebugMessage("Block read Failed: " & oError.ToString, 1)
                oError = New SCommunicationError(ECommunicationError.BlockReadFailed)
            End If
            Return oError
        End Function

        ''' <summary>
        ''' Chooses the frame sender from the protocol version stored in SpecificBootloaderInfo.
        ''' Info of any type other than SXModemBootloaderInfo yields LINCommunicationAPIError.
        ''' UNKNOWN, or a value read from the device that is not in the enum, yields
        ''' ProcessABortedMISADEXByBootloader.
        ''' </summary>
        Private Function TransferFlashPackage(aWriteBuffer As Byte(), iBytesToWrite As Integer, ByRef aReadBuffer As Byte(), iBytesToRead As Integer, bEncrypted As Boolean, Optional iBreakTime As Integer = -1) As SCommunicationError
            'Checks dependative of package size commuinactes with the bootoader
            'Jump to specific function for protocol version
            'These Version(enumFlashCommunicationProtocolVersion) are possible at the moment
            'XMODEM_115KB_133b_FRAME And XMODEM_20KB_8b_FRAME
            Dim eVersion = enumFlashCommunicationProtocolVersion.UNKNOWN

            If Me.BootloaderVersionInfo.SpecificBootloaderInfo.GetType = GetType(SXModemBootloaderInfo) Then

                eVersion = DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).FlashCommunicationProtocolVersion
            Else
                Return New SCommunicationError(ECommunicationError.LINCommunicationAPIError)
            End If

            Select Case eVersion
                Case enumFlashCommunicationProtocolVersion.UNKNOWN
                    'Wrong Version
                    Return New SCommunicationError(ECommunicationError.ProcessABortedMISADEXByBootloader)
                Case enumFlashCommunicationProtocolVersion.XMODEM_115KB_133b_FRAME
                    Return Me.TransferFlashPackage115KB133Byte(aWriteBuffer, iBytesToWrite, aReadBuffer, iBytesToRead, bEncrypted, iBreakTime)
                Case enumFlashCommunicationProtocolVersion.XMODEM_20KB_8b_FRAME
                    Return Me.TransferFlashPackages20KB8Bytes(aWriteBuffer, iBytesToWrite, aReadBuffer, iBytesToRead, bEncrypted, iBreakTime)
                Case enumFlashCommunicationProtocolVersion.XMODEM_115KB_1029b_FRAME
                    Return Me.TransferFlashPackage115KB1029Byte(aWriteBuffer, iBytesToWrite, aReadBuffer, iBytesToRead, bEncrypted, iBreakTime)
                Case enumFlashCommunicationProtocolVersion.XMODEM_20KB_8b_FRAME_Singed
                    Return Me.TransferFlashPackages20KB8BytesPackagesSigned(aWriteBuffer, iBytesToWrite, aReadBuffer, iBytesToRead, bEncrypted, iBreakTime)
                Case Else
                    Return New SCommunicationError(ECommunicationError.ProcessABortedMISADEXByBootloader)
            End Select
        End Function

        ''' <summary>
        ''' Each protocol-specific sender returns NotExpectedException unless a derived class
        ''' overrides it. A device whose protocol version selects a sender that has not been
        ''' overridden therefore fails on its first frame.
        ''' </summary>
        Friend Overridable Function TransferFlashPackage115KB133Byte(aWriteBuffer As Byte(), iBytesToWrite As Integer, ByRef aReadBuffer As Byte(), iBytesToRead As Integer, bEncrypted As Boolean, Optional iBreakTime As Integer = -1) As SCommunicationError
            Return New SCommunicationError(ECommunicationError.NotExpectedException)
        End Function
        Friend Overridable Function TransferFlashPackages20KB8Bytes(aWriteBuffer As Byte(), iBytesToWrite As Integer, ByRef aReadBuffer As Byte(), iBytesToRead As Integer, bEncrypted As Boolean, Optional iBreakTime As Integer = -1) As SCommunicationError
            Return New SCommunicationError(ECommunicationError.NotExpectedException)
        End Function
        Friend Overridable Function TransferFlashPackage115KB1029Byte(aWriteBuffer As Byte(), iBytesToWrite As Integer, ByRef aReadBuffer As Byte(), iBytesToRead As Integer, bEncrypted As Boolean, Optional iBreakTime As Integer = -1) As SCommunicationError
            Return New SCommunicationError(ECommunicationError.NotExpectedException)
        End Function

        Friend Overridable Function TransferFlashPackages20KB8BytesPackagesSigned(aWriteBuffer As Byte(), iBytesToWrite As Integer, ByRef aReadBuffer As Byte(), iBytesToRead As Integer, bEncrypted As Boolean, Optional iBreakTime As Integer = -1) As SCommunicationError
            Return New SCommunicationError(ECommunicationError.NotExpectedException)
        End Function

        ''' <summary>
        ''' Sets LIN Communication Timeout ( to ignore while bootoader flashes )
        ''' </summary>
        ''' <param name="iTimeInSeconds">Time in seconds, without preambel</param>
        ''' <remarks>Affects communication only for MultiCast support</remarks>
        Protected Overridable Sub SetLINCommunicationTimeout(ByVal iTimeInSeconds As Byte)
        End Sub

        ''' <summary>
        ''' Get MCU Chip-ID with less info
        ''' </summary>
        ''' <param name="chipID">Raw Chip ID data</param>
        ''' <returns>Operation result</returns>
        ''' <remarls>Specific devices shows a '1' instead of the product specifier E.g. NXT 1</remarls>
        Friend Function GetMCUID(<Out()> ByRef chipID As Byte()) As SCommunicationError
            ' Delegates to the full overload and discards the parsed structure.
            Return Me.GetMCUID(chipID, Nothing)
        End Function

        ''' <summary>
        ''' Get MCU-ID
        ''' </summary>
        ''' <param name="parsedChipID">Object with ChipID info's</param>
        ''' <returns>Operation result</returns>
        Friend Function GetMCUID(<Out()> ByRef parsedChipID As FastLINBootROMBootloader.StructChipID) As SCommunicationError
            Return Me.GetMCUID(Nothing, parsedChipID)
        End Function

        ''' <summary>
        ''' Get MCU-ID
        ''' </summary>
        ''' <param name="chipID">Raw chip ID data</param>
        ''' <param name="parsedChipID">Object with ChipID info's</param>
        ''' <returns>Operation result</returns>
        ''' <remarks>If <paramref name="chipID"/> is not of length 8, <paramref name="parsedChipID"/> might be null</remarks>
        Friend Function GetMCUID(<Out()> ByRef chipID As Byte(), <Out()> ByRef parsedChipID As FastLINBootROMBootloader.StructChipID) As SCommunicationError
            ' chipID is cleared first, so a failed read leaves an empty array. Parsing needs at
            ' least 3 bytes and passes bytes 2, 1 and 0 in that reversed order, after a leading 0.
            ' On a read error, parsedChipID keeps whatever value it had.
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(11) {}


            chipID = {}

            '0x40 = GetMCUUniqueID
            oError = Me.TransferRawDataPageIndexing(EBIN_CMD.BL_CMD_UID, aReadBuffer, 12)

            If Not oError.IsError AndAlso aReadBuffer.Length >= 3 Then
                chipID = aReadBuffer

                Try
                    parsedChipID = New FastLINBootROMBootloader.StructChipID(0, chipID(2), chipID(1), chipID(0))
                Catch ex As Exception
                    Return New SCommunicationError(ECommunicationError.ErrorParsingReadBuffer, ex)
                End Try

            End If

            Return oError
        End Function

        ''' <summary>
        ''' Get MCU Identification, fixed over all, available before device model is definied, based on "Numero di matricola"
        ''' </summary>
        ''' <param name="parsed">Object with MCU Identification information</param>
        ''' <returns>Operation result</returns>
        Friend Function GetMCUIdentification(<Out()> ByRef parsed As FastLINBootROMBootloader.SCustomerID) As SCommunicationError
            Return Me.GetMCUIdentification(Nothing, parsed)
        End Function

        ''' <summary>
        ''' Get MCU Identification, fixed over all, available before device model is definied, based on "Numero di matricola"
        ''' </summary>
        ''' <param name="mCUID">Raw MCU Identification data</param>
        ''' <returns>Operation result</returns>
        Friend Function GetMCUIdentification(<Out()> ByRef mCUID As Byte()) As SCommunicationError
            Return Me.GetMCUIdentification(mCUID, Nothing)
        End Function

        ''' <summary>
        ''' Get MCU Identification, fixed over all, available before device model is definied, based on "Numero di matricola"
        ''' </summary>
        ''' <param name="mCUID">Raw MCU Identification data</param>
        ''' <param name="parsed">Object with MCU Identification information</param>
        ''' <returns>Operation result</returns>
        ''' <remarks>If <paramref name="mCUID"/> is not of length 4, <paramref name="parsed"/> might be null</remarks>
        Friend Function GetMCUIdentification(<Out()> ByRef mCUID As Byte(), <Out()> ByRef parsed As FastLINBootROMBootloader.SCustomerID) As SCommunicationError
            ' mCUID and parsed are assigned only when at least 4 bytes arrive. The parsed value
            ' comes from ConvertByteArray2Int over bytes 0 to 3. A read error is returned as is,
            ' with both outputs unchanged.
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(3) {}

            oError = Me.TransferRawDataPageIndexing(EBIN_CMD.BL_CMD_MCU, aReadBuffer, 4)

            If Not oError.IsError AndAlso aReadBuffer.Length >= 4 Then
                mCUID = aReadBuffer

                Try
                    parsed = New FastLINBootROMBootloader.SCustomerID(UnknownBootloader.ConvertByteArray2Int(aReadBuffer, 0, 4, False, True))
                Catch ex As Exception
                    Return New SCommunicationError(ECommunicationError.ErrorParsingReadBuffer, ex)
                End Try

            End If

            Return oError
        End Function

        ''' <summary>
        ''' The 128-byte buffer only seeds the call, because TransferRawDataPageIndexing sizes the
        ''' result from the device's header. pageTP100 stays empty on any error.
        ''' </summary>
        Friend Function GetMCUParameterPage(<Out()> ByRef pageTP100 As Byte()) As SCommunicationError
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(127) {}

            pageTP100 = {}

            oError = Me.TransferRawDataPageIndexing(EBIN_CMD.BL_CMD_MCUPARAM, aReadBuffer, 128)

            If Not oError.IsError Then
                pageTP100 = aReadBuffer
            End If

            Return oError
        End Function

        ''' <summary>
        ''' Sends the one-byte application-boot command and expects one answer byte. &amp;H42
        ''' succeeds, &amp;HBD becomes NAKReceived and any other byte becomes UnknownError, with the
        ''' byte attached in both error cases. An empty answer becomes ReadTimeOut, and a transport
        ''' error is returned unchanged.
        ''' </summary>
        Public Function StartApplication() As SCommunicationError
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(0) {}

            oError = Me.TransferRawData(New Byte() {EBIN_CMD.BL_CMD_APP_BOOT}, 1, aReadBuffer, aReadBuffer.Length)

            If Not oError.IsError Then
                If aReadBuffer.Length > 0 Then
                    'Package Successful transfered
                    If aReadBuffer(0) = MISADEX_ACK Then
                        'Answer received
                        'Block send successful Ack
                        Me.ShowVerboseDebugMessage("BL_CMD_APP_BOOT send OK", 2)
                    ElseIf aReadBuffer(0) = MISADEX_NAK Then
                        'Block send Nack
                        Me.ShowVerboseDebugMessage("BL_CMD_APP_BOOT send NOK", 2)
                        oError = New SCommunicationError(ECommunicationError.NAKReceived, New SCommunicationError.SErrorSpecifier(Of Integer)(aReadBuffer(0)))
                    Else
                        Me.ShowVerboseDebugMessage("BL_CMD_APP_BOOT send Failed: " & oError.ToString, 2)
                        oError = New SCommunicationError(ECommunicationError.UnknownError, New SCommunicationError.SErrorSpecifier(Of Integer)(aReadBuffer(0)))
                    End If
                Else
                    Me.ShowVerboseDebugMessage("BL_CMD_APP_BOOT send Failed: " & oError.ToString, 2)
                    oError = New SCommunicationError(ECommunicationError.ReadTimeOut)
                End If
            End If

            Return oError
        End Function

        ''' <summary>
        ''' Follows the same answer rules as StartApplication, for the key-set destroy command.
        ''' </summary>
        Public Function DestroyKeySet() As SCommunicationError
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(0) {}

            oError = Me.TransferRawData(New Byte() {EBIN_CMD.BL_CMD_DESTROY_KEYSET}, 1, aReadBuffer, aReadBuffer.Length)

            If Not oError.IsError Then
                If aReadBuffer.Length > 0 Then
                    'Package Successful transfered
                    If aReadBuffer(0) = MISADEX_ACK Then
                        'Answer received
                        'Block send successful Ack
                        Me.ShowVerboseDebugMessage("BL_CMD_DESTROY_INVALID_KEYSET send OK", 2)
                    ElseIf aReadBuffer(0) = MISADEX_NAK Then
                        'Block send Nack
                        Me.ShowVerboseDebugMessage("BL_CMD_DESTROY_INVALID_KEYSET send NOK", 2)
                        oError = New SCommunicationError(ECommunicationError.NAKReceived, New SCommunicationError.SErrorSpecifier(Of Integer)(aReadBuffer(0)))
                    Else
                        Me.ShowVerboseDebugMessage("BL_CMD_DESTROY_INVALID_KEYSET send Failed: " & oError.ToString, 2)
                        oError = New SCommunicationError(ECommunicationError.UnknownError, New SCommunicationError.SErrorSpecifier(Of Integer)(aReadBuffer(0)))
                    End If
                Else
                    Me.ShowVerboseDebugMessage("BL_CMD_DESTROY_INVALID_KEYSET send Failed: " & oError.ToString, 2)
                    oError = New SCommunicationError(ECommunicationError.ReadTimeOut)
                End If
            End If

            Return oError
        End Function

        ''' <summary>
        ''' The image must fit PagesNum_Factory × PageSize. With 4 pages of 128 bytes, a 513-byte
        ''' image is rejected. Layouts 1 and 2 set PagesNum_Factory to 0, so there any non-empty
        ''' image is rejected. The DirectCast requires GetBootloaderInfo to have stored XModem info
        ''' first.
        ''' </summary>
        Public Function DownloadFactoryParameterNonEncrytped(aFactoryParameterImage As Byte()) As SCommunicationError
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(0) {}

            If (DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PagesNum_Factory * DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PageSize) < aFactoryParameterImage.Length Then
                Return New SCommunicationError(ECommunicationError.DownloadImageDoesNotFitMISADEX)
            End If

            Try
                ' The LIN timeout is raised to 255 for the whole upload. The Finally block always
                ' waits 500 ms and sets it back to 5, even after an early return.
                Me.SetLINCommunicationTimeout(255)
                ' Every upload command is {command, 1} with a one-byte answer, which must pass
                ' CheckResponse before any frame is sent.
                oError = Me.TransferRawData(New Byte() {EBIN_CMD.BL_CMD_FACTORY_PARAMETER_UPLOAD, 1}, 2, aReadBuffer, aReadBuffer.Length)

                If oError.IsError Then
                    Return oError
                End If

                ' First answer 0x42 -> bootloader is about to start erasing the flash
                If Not Me.CheckResponse(aReadBuffer) Then
                    Return New SCommunicationError(ECommunicationError.UnknownError)
                End If

                ' Passing 0 as the response timeout gives the final EOT exchange a break time of
                ' 0.
                Return Me.TransferFlashData(aFactoryParameterImage, 0, False)
            Finally
                System.Threading.Thread.Sleep(500)
                Me.SetLINCommunicationTimeout(5)
            End Try
        End Function

        ''' <summary>
        ''' Same sequence as the factory download but limited by PagesNum_User, which all three
        ''' answer layouts fill.
        ''' </summary>
        Public Function DownloadUserParameterNonEncrypted(aUserParameterImage As Byte()) As SCommunicationError
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(0) {}

            If (DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PagesNum_User * DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PageSize) < aUserParameterImage.Length Then
                Return New SCommunicationError(ECommunicationError.DownloadImageDoesNotFitMISADEX)
            End If

            Try
                Me.SetLINCommunicationTimeout(255)
                oError = Me.TransferRawData(New Byte() {EBIN_CMD.BL_CMD_USER_PARAMETER_UPLOAD, 1}, 2, aReadBuffer, aReadBuffer.Length)

                If oError.IsError Then
                    Return oError
                End If

                ' First answer 0x42 -> bootloader is about to start erasing the flash
                If Not Me.CheckResponse(aReadBuffer) Then
                    Return New SCommunicationError(ECommunicationError.UnknownError)
                End If

                Return Me.TransferFlashData(aUserParameterImage, 0, False)
            Finally
                System.Threading.Thread.Sleep(500)
                Me.SetLINCommunicationTimeout(5)
            End Try
        End Function

        ''' <summary>
        ''' With multicast, the read timeout is set to FirmwareAreaEraseTime for the upload command
        ''' exchange only and restored right after it. Once the frames succeed, StartAppInternal
        ''' runs. The Finally block waits 500 ms only when multicast is off.
        ''' </summary>
        Public Function DownloadAppEncrytped(aFlashImage As Byte()) As SCommunicationError
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(0) {}

            If (DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PagesNum_App * DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PageSize) < aFlashImage.Length Then
                Return New SCommunicationError(ECommunicationError.DownloadImageDoesNotFitMISADEX)
            End If

            Try
                Me.SetLINCommunicationTimeout(255)
                If Me.BootloaderVersionInfo.MultiCastSupport Then

                    'Do a hard reset, of rom based bootloader
                    Dim iReadTimeoutBackUp As Integer
                    Dim iWriteTimeoutBackUp As Integer
                    iReadTimeoutBackUp = Serial.ReadTimeout
                    iWriteTimeoutBackUp = Serial.WriteTimeout

                    Serial.ReadTimeout = DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).FirmwareAreaEraseTime

                    oError = Me.TransferRawData(New Byte() {EBIN_CMD.BL_CMD_SEC_UPLOAD, 1}, 2, aReadBuffer, aReadBuffer.Length)

                    Serial.ReadTimeout = iReadTimeoutBackUp
                    Serial.WriteTimeout = iWriteTimeoutBackUp

                Else
                    oError = Me.TransferRawData(New Byte() {EBIN_CMD.BL_CMD_SEC_UPLOAD, 1}, 2, aReadBuffer, aReadBuffer.Length)
                End If

                If oError.IsError Then
                    Return oError
                End If

                ' First answer 0x42 -> bootloader is about to start erasing the flash
                If Not Me.CheckResponse(aReadBuffer) Then
                    Return New SCommunicationError(ECommunicationError.UnknownError)
                End If

                ' Frames are sent in encrypted mode, and the final EOT allows 500 as its break
                ' time.
                oError = Me.TransferFlashData(aFlashImage, 500, True)
                If Not oError.IsError AndAlso Me.BootloaderVersionInfo.MultiCastSupport Then
                    Me.StartAppInternal()
                End If
                Return oError
            Finally
                If Not Me.BootloaderVersionInfo.MultiCastSupport Then
                    System.Threading.Thread.Sleep(500)
                End If
                Me.SetLINCommunicationTimeout(5)
            End Try

        End Function

        ''' <summary>
        ''' Matches the encrypted path except that the frames are sent unencrypted and the Finally
        ''' block always waits 500 ms, with or without multicast.
        ''' </summary>
        Public Function DownloadAppNonEncrypted(aFlashImage As Byte()) As SCommunicationError
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(0) {}

            If (DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PagesNum_App * DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PageSize) < aFlashImage.Length Then
                Return New SCommunicationError(ECommunicationError.DownloadImageDoesNotFitMISADEX)
            End If

            Try
                Me.SetLINCommunicationTimeout(255)

                If Me.BootloaderVersionInfo.MultiCastSupport Then

                    'Do a hard reset, of rom based bootloader
                    Dim iReadTimeoutBackUp As Integer
                    Dim iWriteTimeoutBackUp As Integer
                    iReadTimeoutBackUp = Serial.ReadTimeout
                    iWriteTimeoutBackUp = Serial.WriteTimeout

                    Serial.ReadTimeout = DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).FirmwareAreaEraseTime

                    oError = Me.TransferRawData(New Byte() {EBIN_CMD.BL_CMD_UPLOAD, 1}, 2, aReadBuffer, aReadBuffer.Length)

                    Serial.ReadTimeout = iReadTimeoutBackUp
                    Serial.WriteTimeout = iWriteTimeoutBackUp
                Else
                    oError = Me.TransferRawData(New Byte() {EBIN_CMD.BL_CMD_UPLOAD, 1}, 2, aReadBuffer, aReadBuffer.Length)
                End If

                If oError.IsError Then
                    Return oError
                End If

                ' First answer 0x42 -> bootloader is about to start erasing the flash
                If Not Me.CheckResponse(aReadBuffer) Then
                    Return New SCommunicationError(ECommunicationError.UnknownError)
                End If

                oError = Me.TransferFlashData(aFlashImage, 500, False)
                If Not oError.IsError AndAlso Me.BootloaderVersionInfo.MultiCastSupport Then
                    Me.StartAppInternal()
                End If
                Return oError
            Finally
                System.Threading.Thread.Sleep(500)
                Me.SetLINCommunicationTimeout(5)
            End Try
        End Function

        ''' <summary>
        ''' Limited by PagesNum_BL. It uses the secure bootloader-upload command and sends encrypted
        ''' frames.
        ''' </summary>
        Public Function DownloadBootloaderEncrypted(aFlashImage As Byte()) As SCommunicationError
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(0) {}


            If (DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PagesNum_BL * DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PageSize) < aFlashImage.Length Then
                Return New SCommunicationError(ECommunicationError.DownloadImageDoesNotFitMISADEX)
            End If


            Try
                Me.SetLINCommunicationTimeout(255)
                oError = Me.TransferRawData(New Byte() {EBIN_CMD.BL_CMD_SEC_BLDR_UPLOAD, 1}, 2, aReadBuffer, aReadBuffer.Length)

                If oError.IsError Then
                    Return oError
                End If

                ' First answer 0X42 -> bootloader is about to start erasing the flash
                If Not Me.CheckResponse(aReadBuffer) Then
                    Return New SCommunicationError(ECommunicationError.UnknownError)
                End If

                Return Me.TransferFlashData(aFlashImage, 500, True)
            Finally
                System.Threading.Thread.Sleep(500)
                Me.SetLINCommunicationTimeout(5)
            End Try
        End Function

        ''' <summary>
        ''' Same checks as the encrypted bootloader download, but it sends the plain
        ''' bootloader-upload command and unencrypted frames.
        ''' </summary>
        Public Function DownloadBootloaderUpdateNonEncrypted(aFlashImage As Byte()) As SCommunicationError
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(0) {}

            If (DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PagesNum_BL * DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PageSize) < aFlashImage.Length Then
                Return New SCommunicationError(ECommunicationError.DownloadImageDoesNotFitMISADEX)
            End If

            Try
                Me.SetLINCommunicationTimeout(255)
                oError = Me.TransferRawData(New Byte() {EBIN_CMD.BL_CMD_BLDR_UPLOAD, 1}, 2, aReadBuffer, aReadBuffer.Length)

                If oError.IsError Then
                    Return oError
                End If

                ' First answer 0X42 -> bootloader is about to start erasing the flash
                If Not Me.CheckResponse(aReadBuffer) Then
                    Return New SCommunicationError(ECommunicationError.UnknownError)
                End If

                Return Me.TransferFlashData(aFlashImage, 500, False)
            Finally
                System.Threading.Thread.Sleep(500)
                Me.SetLINCommunicationTimeout(5)
            End Try
        End Function

        ''' <summary>
        ''' Limited by PagesNum_Additional, which layouts 1 and 2 set to 0, so with those
        ''' bootloaders any non-empty key set returns DownloadImageDoesNotFitMISADEX. The frames are
        ''' sent encrypted.
        ''' </summary>
        Public Overrides Function DownloadKeySetEncrytped(aKeySet() As Byte) As SCommunicationError
            Dim oError As New SCommunicationError
            Dim aReadBuffer As Byte() = New Byte(0) {}


            If (DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PagesNum_Additional * DirectCast(Me.BootloaderVersionInfo.SpecificBootloaderInfo, SXModemBootloaderInfo).PageSize) < aKeySet.Length Then
                Return New SCommunicationError(ECommunicationError.DownloadImageDoesNotFitMISADEX)
            End If

            Try
                Me.SetLINCommunicationTimeout(255)
                oError = Me.TransferRawData(New Byte() {EBIN_CMD.BL_CMD_KEYSET_UPLOAD, 1}, 2, aReadBuffer, aReadBuffer.Length)

                If oError.IsError Then
                    Return oError
                End If

                ' First answer 0X42 -> bootloader is about to start erasing the flash
                If Not Me.CheckResponse(aReadBuffer) Then
                    Return New SCommunicationError(ECommunicationError.UnknownError)
                End If

                Return Me.TransferFlashData(aKeySet, 500, True)
            Finally
                System.Threading.Thread.Sleep(500)
                Me.SetLINCommunicationTimeout(5)
            End Try
        End Function

        ''' <summary>
        ''' Accepts MISADEX ACK (&amp;H42), XMODEM ACK (&amp;H06) or "C" (&amp;H43) as the first byte.
        ''' Anything else, including an empty or missing array, returns False.
        ''' </summary>
        Private Function CheckResponse(aReadData As Byte()) As Boolean
            If Not aReadData Is Nothing AndAlso aReadData.Length >= 1 Then
                If aReadData(0) = MISADEX_ACK OrElse
                    aReadData(0) = C_XMODEM_ACK OrElse
                    aReadData(0) = C_XMODEM_NCG Then
                    Me.ShowVerboseDebugMessage("20kBaud CMD send successful with OK: 0x" & aReadData(0).ToString("X2"), 2)
                    Return True
                ElseIf aReadData(0) = MISADEX_NAK OrElse
                    aReadData(0) = C_XMODEM_NAK Then
                    Me.ShowVerboseDebugMessage("20kBaud CMD send failed with NOK: 0x" & aReadData(0).ToString("X2"), 2)
                    Return False
                Else
                    Me.ShowVerboseDebugMessage("20kBaud CMD send failed with UNKNOWN: 0x" & aReadData(0).ToString("X2"), 2)
                    Return False
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Sets device address for MISADEX communication
        ''' </summary>
        ''' <param name="aAddress">Device address</param>
        ''' <returns>Operation result</returns>
        Public Overrides Function SetAddress(aAddress As Byte) As Boolean
            ' Compares the exact runtime type, so classes derived from the two listed types get
            ' False and keep their NodeAddress.
            If Me.GetType() = GetType(UnknownMISADEXBootloader) OrElse Me.GetType() = GetType(MISADEXBootloaderXModemDMS) OrElse Me.GetType() = GetType(MISADEXBootloaderXModemHS) Then
                Me.NodeAddress = aAddress

                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Parses the extended bootloader info answers into the XModem specific bootloader info
        ''' </summary>
        ''' <param name="aReadData1">Answer of the first bootloader info request</param>
        ''' <param name="aReadData2">Answer of the second bootloader info request</param>
        ''' <param name="oBootloaderInfo">Bootloader info to complete</param>
        ''' <returns>Operation result</returns>
        Public Shared Function ParseBootloaderInfos(aReadData1 As Byte(), aReadData2 As Byte(), ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As SCommunicationError
            ' Shared parser. The first answer's byte 0 minus &H42 picks one of three memory
            ' layouts, and the second answer's byte 0 picks one of two transfer-parameter layouts
            ' or the defaults. It reads the shared BigEndian flag and builds a new
            ' SXModemBootloaderInfo that replaces SpecificBootloaderInfo. Any exception, such as
            ' from a short array, becomes ErrorParsingReadBuffer.
            Dim bMultiCastSupported As Boolean
            Dim bRetryEnabled As Boolean
            Dim bVariableBaudRate As Boolean
            Dim iMaxBaudRate As Integer
            Dim iMinBaudRate As Integer
            Dim iMaxBlockCount As Integer
            Dim iFirmwareAreaEraseTime As Integer
            Dim iAnswerMinTime As Integer
            Dim iRetryMinTime As Integer

            Try
                Dim eProductLine As Communication.EnumProductLine
                Dim iPageSize As Integer
                Dim iPagesNumApp As Integer
                Dim iPagesNumBL As Integer
                Dim iPagesNumFactory As Integer
                Dim iPagesNumUser As Integer
                Dim iPagesNumAdditional As Integer
                Dim eProtocolVersion As enumFlashCommunicationProtocolVersion

                Select Case aReadData1(0) - MISADEX_RESPONSE_CONNECT
                    ' Layout 0: page size is 2 ^ byte 1 (7 gives 128), app pages are in bytes 2
                    ' and 3, and bytes 4 to 7 hold the bootloader, factory, user and additional
                    ' page counts. The product line and the 133-byte frame protocol are fixed.
                    Case 0
                        eProductLine = Communication.EnumProductLine.OFFICE
                        iPageSize = 2 ^ aReadData1(1)
                        If BigEndian Then
                            Dim aTemp(1) As Byte
                            Array.Copy(aReadData1, 2, aTemp, 0, 2)
                            Array.Reverse(aTemp)
                            iPagesNumApp = BitConverter.ToUInt16(aTemp, 0)
                        Else
                            iPagesNumApp = BitConverter.ToUInt16(aReadData1, 2)
                        End If
                        iPagesNumBL = aReadData1(4)
                        iPagesNumFactory = aReadData1(5)
                        iPagesNumUser = aReadData1(6)
                        iPagesNumAdditional = aReadData1(7)
                        eProtocolVersion = enumFlashCommunicationProtocolVersion.XMODEM_115KB_133b_FRAME
                    ' Layout 1: byte 1 is the protocol version, page size is 2 ^ byte 2, app pages
                    ' are in bytes 3 and 4, then the bootloader pages, user pages and product line
                    ' follow. The factory and additional areas are 0.
                    Case 1
                        eProductLine = CType(aReadData1(7), Communication.EnumProductLine)
                        iPageSize = 2 ^ aReadData1(2)
                        If BigEndian Then
                            Dim aTemp(1) As Byte
                            Array.Copy(aReadData1, 3, aTemp, 0, 2)
                            Array.Reverse(aTemp)
                            iPagesNumApp = BitConverter.ToUInt16(aTemp, 0)
                        Else
                            iPagesNumApp = BitConverter.ToUInt16(aReadData1, 3)
                        End If
                        iPagesNumBL = aReadData1(5)
                        iPagesNumFactory = 0
                        iPagesNumUser = aReadData1(6)
                        iPagesNumAdditional = 0
                        eProtocolVersion = CType(aReadData1(1), enumFlashCommunicationProtocolVersion)
                    ' Layout 2 moves the bootloader page count ahead of the app pages (bytes 4 and
                    ' 5) and keeps only the low nibble of byte 7 as the product line.
                    Case 2
                        eProductLine = CType(aReadData1(7) And &HF, Communication.EnumProductLine)
                        iPageSize = 2 ^ aReadData1(2)
                        iPagesNumBL = aReadData1(3)
                        If BigEndian Then
                            Dim aTemp(1) As Byte
                            Array.Copy(aReadData1, 4, aTemp, 0, 2)
                            Array.Reverse(aTemp)
                            iPagesNumApp = BitConverter.ToUInt16(aTemp, 0)
                        Else
                            iPagesNumApp = BitConverter.ToUInt16(aReadData1, 4)
                        End If
                        iPagesNumFactory = 0
                        iPagesNumUser = aReadData1(6)
                        iPagesNumAdditional = 0
                        eProtocolVersion = CType(aReadData1(1), enumFlashCommunicationProtocolVersion)
                    Case Else
                        Return New SCommunicationError(ECommunicationError.BootloaderNotSupported)
                End Select

                ' MISADEX_NAK (&HBD) is above &H42, so it must be excluded separately before the range
                ' test.
                If aReadData2(0) <> MISADEX_NAK AndAlso aReadData2(0) >= MISADEX_RESPONSE_CONNECT Then
                    Select Case aReadData2(0) - MISADEX_RESPONSE_CONNECT
                        Case 0
                            ' Byte 1: bit 0 enables multicast, bit 1 enables variable baud, and
                            ' bits 2 to 7 × 4 give the block count. For example, &H11 gives
                            ' multicast on, variable baud off and (&H10 >> 2) × 4 = 16 blocks.
                            ' Retries are on whenever the count is nonzero.
                            bMultiCastSupported = (aReadData2(1) And &H1) <> 0
                            bVariableBaudRate = (aReadData2(1) And &H2) <> 0
                            iMaxBlockCount = ((aReadData2(1) And &HFC) >> 2) * 4
                            bRetryEnabled = iMaxBlockCount <> 0
                            Dim aBaudRates(3) As Byte
                            Array.Copy(aReadData2, 4, aBaudRates, 0, 4)
                            If BigEndian Then
                                Array.Reverse(aBaudRates)
                            End If
                            ' Two 12-bit rates are packed into bytes 0 to 2 of the baud field. On
                            ' a little-endian host, the bytes &H80 &H04 &H0C give max (&H0480 And
                            ' &HFFF) × 100 = 115200 and min (&H0C04 >> 4) × 100 = 19200.
                            Dim aTemp(1) As Byte
                            Array.Copy(aBaudRates, 0, aTemp, 0, 2)
                            iMaxBaudRate = (BitConverter.ToUInt16(aTemp, 0) And &HFFF) * 100
                            Array.Copy(aBaudRates, 1, aTemp, 0, 2)
                            iMinBaudRate = ((BitConverter.ToUInt16(aTemp, 0) >> 4) And &HFFF) * 100
                            ' The erase time is byte 3 × C_MISADEX_VARIABLE_BAUDRATE_STEPS. For
                            ' example, 20 gives 200, which TransferData passes to Thread.Sleep as
                            ' milliseconds.
                            iFirmwareAreaEraseTime = aBaudRates(3) * C_MISADEX_VARIABLE_BAUDRATE_STEPS
                            iAnswerMinTime = 4
                            iRetryMinTime = 14
                        ' Layout 1 uses the upper six bits of byte 1 × 8 as the retry minimum
                        ' time, byte 2 × 2 as the answer minimum time, and byte 3 directly as the
                        ' block count. The baud fields are the same as in layout 0.
                        Case 1
                            bMultiCastSupported = (aReadData2(1) And &H1) <> 0
                            bVariableBaudRate = (aReadData2(1) And &H2) <> 0
                            iRetryMinTime = ((aReadData2(1) And &HFC) >> 2) * 8
                            iAnswerMinTime = aReadData2(2) * 2
                            iMaxBlockCount = aReadData2(3)
                            bRetryEnabled = iMaxBlockCount <> 0
                            Dim aBaudRates(3) As Byte
                            Array.Copy(aReadData2, 4, aBaudRates, 0, 4)
                            If BigEndian Then
                                Array.Reverse(aBaudRates)
                            End If
                            Dim aTemp(1) As Byte
                            Array.Copy(aBaudRates, 0, aTemp, 0, 2)
                            iMaxBaudRate = (BitConverter.ToUInt16(aTemp, 0) And &HFFF) * 100
                            Array.Copy(aBaudRates, 1, aTemp, 0, 2)
                            iMinBaudRate = ((BitConverter.ToUInt16(aTemp, 0) >> 4) And &HFFF) * 100
                            iFirmwareAreaEraseTime = aBaudRates(3) * C_MISADEX_VARIABLE_BAUDRATE_STEPS
                    End Select
                Else
                    ' Bootloaders without this answer get fixed defaults. The 8-byte-frame
                    ' protocol answers every frame (block count 1) and retries only on version
                    ' exactly 1.5.0 of the HANDSET line. All others never read a per-frame answer
                    ' (block count 0) and have no retries.
                    If eProtocolVersion = enumFlashCommunicationProtocolVersion.XMODEM_20KB_8b_FRAME Then
                        bMultiCastSupported = False
                        bRetryEnabled = oBootloaderInfo.SWVersion = New Version(1, 5, 0) AndAlso eProductLine = Communication.EnumProductLine.HANDSET
                        bVariableBaudRate = False
                        iMaxBaudRate = 0
                        iMinBaudRate = 0
                        iMaxBlockCount = 1
                        iFirmwareAreaEraseTime = 100
                        iAnswerMinTime = 15
                        iRetryMinTime = 0
                    Else
                        bMultiCastSupported = False
                        bRetryEnabled = False
                        bVariableBaudRate = False
                        iMaxBaudRate = 0
                        iMinBaudRate = 0
                        iMaxBlockCount = 0
                        iFirmwareAreaEraseTime = 100
                        iAnswerMinTime = 15
                        iRetryMinTime = 0
                    End If
                End If

                Dim oXModemBootloaderInfo As New SXModemBootloaderInfo
                ' The MCU model parsed by GetBootloaderInfo is copied so that the XModem info is
                ' complete without the outer structure.
                oXModemBootloaderInfo.MCUModel = CType(CInt(oBootloaderInfo.MCUModel), IBootloader.enMCUModel)
                oXModemBootloaderInfo.ProductLine = eProductLine
                oXModemBootloaderInfo.PageSize = iPageSize
                oXModemBootloaderInfo.PagesNum_App = iPagesNumApp
                oXModemBootloaderInfo.PagesNum_BL = iPagesNumBL
                oXModemBootloaderInfo.PagesNum_Factory = iPagesNumFactory
                oXModemBootloaderInfo.PagesNum_User = iPagesNumUser
                oXModemBootloaderInfo.PagesNum_Additional = iPagesNumAdditional
                oXModemBootloaderInfo.FlashCommunicationProtocolVersion = eProtocolVersion
                oXModemBootloaderInfo.MultiCastSupported = bMultiCastSupported
                oXModemBootloaderInfo.RetryEnabled = bRetryEnabled
                oXModemBootloaderInfo.VariableBaudRate = bVariableBaudRate
                oXModemBootloaderInfo.MaxBaudRate = iMaxBaudRate
                oXModemBootloaderInfo.MinBaudRate = iMinBaudRate
                oXModemBootloaderInfo.MaxBlockCount = iMaxBlockCount
                oXModemBootloaderInfo.FirmwareAreaEraseTime = iFirmwareAreaEraseTime
                oXModemBootloaderInfo.AnswerMinTime = iAnswerMinTime
                oXModemBootloaderInfo.RetryMinTime = iRetryMinTime

                ' Mirrored onto the general info because TransferData and the download methods
                ' read MultiCastSupport from there.
                oBootloaderInfo.MultiCastSupport = oXModemBootloaderInfo.MultiCastSupported
                oBootloaderInfo.SpecificBootloaderInfo = oXModemBootloaderInfo

                Return New SCommunicationError(ECommunicationError.NoError)
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.ErrorParsingReadBuffer, ex)
            End Try
        End Function


#Region "Debug"

        ''' <summary>
        ''' Debug tag
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared C_DEBUG_NAME As String = "UNKOWNLDSBOOTLOADER"

        ''' <summary>
        ''' Write verbose message to debugger, when enabled
        ''' </summary>
        ''' <param name="s">Content of the message</param>
        ''' <param name="iDebugLevel">Debug level: -1 = error; 0 = puts everything on information; 1 = minimum information details; 2 = detailed information</param>
        ''' <param name="bTrace">True = Trace enabled by settings (Default: True)</param>
        ''' <remarks></remarks>
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            ' Every debug line of this class goes through the namespace-level helper with this
            ' class's tag. Level -1 marks transfer aborts and baud changes in TransferData.
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        ''' <summary>
        ''' Write verbose message to debugger, when enabled
        ''' </summary>
        ''' <param name="s">Content of the message</param>
        ''' <param name="b">Bytes to add after content of the message message; else nothing</param>
        ''' <param name="iDebugLevel">Debug level: -1 = error; 0 = puts everything on information; 1 = minimum information details; 2 = detailed information</param>
        ''' <param name="bTrace">True = Trace enabled by settings (Default: True)</param>
        ''' <remarks></remarks>
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        ''' <summary>
        ''' Write verbose message to debugger, when enabled
        ''' </summary>
        ''' <param name="e">Exception to print a trace</param>
        ''' <param name="s">Content of the message</param>
        ''' <param name="iDebugLevel">Debug level: -1 = error; 0 = puts everything on information; 1 = minimum information details; 2 = detailed information</param>
        ''' <param name="bTrace">True = Trace enabled by settings (Default: True)</param>
        ''' <remarks></remarks>
        Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        ''' <summary>
        ''' Print message to trace
        ''' </summary>
        ''' <param name="s">Trace information</param>
        ''' <remarks></remarks>
        Private Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        ''' <summary>
        ''' Print message to trace
        ''' </summary>
        ''' <param name="s">Trace information</param>
        ''' <param name="b">Bytes, after the trace information</param>
        ''' <remarks></remarks>
        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        ''' <summary>
        ''' Print message to trace
        ''' </summary>
        ''' <param name="e">Exception</param>
        ''' <param name="s">Trace information</param>
        ''' <remarks></remarks>
        Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

#End Region


#Region "Structs / Interfaces"


        ''' <summary>
        ''' Created only by ParseBootloaderInfos. Because it is a structure, every read through
        ''' SpecificBootloaderInfo yields a copy, and changes must be assigned back to take effect.
        ''' </summary>
        Public Structure SXModemBootloaderInfo
            Public MCUModel As IBootloader.enMCUModel
            Public ProductLine As EnumProductLine
            'XModem Supports upto 1k for Block Sizes
            Public PageSize As Integer 'Size of a page
            Public PagesNum_App As Integer
            Public PagesNum_BL As Integer
            Public PagesNum_Factory As Integer
            Public PagesNum_User As Integer
            Public PagesNum_Additional As Integer
            Public FlashCommunicationProtocolVersion As enumFlashCommunicationProtocolVersion
            ''' <summary>
            ''' Set only by the ExtendedBootloaderInfo setter, so it stays False until
            ''' GetBootloaderInfo is called with the extended read enabled.
            ''' </summary>
            Public HasExtendedBootloaderInfo As Boolean
            Public RetryEnabled As Boolean
            'Is Multicast supported: True or Not
            Public MultiCastSupported As Boolean ' Signed Devices support multicast; Unsigned do not support Multicast
            Public VariableBaudRate As Boolean
            Public MinBaudRate As Integer
            Public MaxBaudRate As Integer
            ''' <summary>
            ''' The number of frames between read answers in TransferData, and also the cap on how
            ''' far a NAK may rewind. Values of 1 or less make every frame wait for an answer.
            ''' </summary>
            Public MaxBlockCount As Integer
            ''' <summary>
            ''' In milliseconds. TransferData sleeps this long without multicast, and the multicast
            ''' app downloads use it as the read timeout of the upload command.
            ''' </summary>
            Public FirmwareAreaEraseTime As Integer
            ''' <summary>
            ''' Passed to RecalcTimeoutForTranferData for normal frames. RetryMinTime is passed
            ''' instead for the one frame after a retry.
            ''' </summary>
            Public AnswerMinTime As Integer
            Public RetryMinTime As Integer

            Private oExtendedBootloaderInfo As SXmodemExtendedBootloaderInfo
            ''' <summary>
            ''' Assigning through this property is the only way HasExtendedBootloaderInfo becomes
            ''' True.
            ''' </summary>
            Public Property ExtendedBootloaderInfo As SXmodemExtendedBootloaderInfo
                Get
                    Return Me.oExtendedBootloaderInfo
                End Get
                Set(value As SXmodemExtendedBootloaderInfo)
                    Me.oExtendedBootloaderInfo = value
                    Me.HasExtendedBootloaderInfo = True
                End Set
            End Property

        End Structure

        ''' <summary>
        ''' Extended Bootloader-Info, only available in combination with newer bootloader and non stabable (for field usage)
        ''' </summary>
        ''' <remarks></remarks>
        Public Structure SXmodemExtendedBootloaderInfo

            ''' <summary>
            ''' The byte count the device reported. ToString uses "greater than 24" to decide which
            ''' of the two layouts to print.
            ''' </summary>
            Public InfoSize As Integer

            Public IsUpdateSuccess As Boolean

            Public IsConnected As Boolean
            Public IsPPPActive As Boolean

            Public LINNodeIndex As Integer

            Public AlgorithmsSupported As Integer

            ''' <summary>
            ''' Returns 0 when no hash was parsed or the array holds fewer than 4 bytes, because
            ''' BitConverter then throws and the exception is caught.
            ''' </summary>
            ReadOnly Property KeyHash1Value As UInt32
                Get
                    If Not Me.KeyHash1 Is Nothing Then
                        Try
                            Return BitConverter.ToUInt32(Me.KeyHash1, 0)
                        Catch ex As Exception
                            Return 0
                        End Try
                    Else
                        Return 0
                    End If
                End Get
            End Property
            ReadOnly Property KeyHash2Value As UInt32
                Get
                    If Not Me.KeyHash2 Is Nothing Then
                        Try
                            Return BitConverter.ToUInt32(Me.KeyHash2, 0)
                        Catch ex As Exception
                            Return 0
                        End Try
                    Else
                        Return 0
                    End If
                End Get
            End Property
            ReadOnly Property KeyHash3Value As UInt32
                Get
                    If Not Me.KeyHash3 Is Nothing Then
                        Try
                            Return BitConverter.ToUInt32(Me.KeyHash3, 0)
                        Catch ex As Exception
                            Return 0
                        End Try
                    Else
                        Return 0
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Prints the common fields first. The algorithm mask maps bits 0 to 4 to cipher names,
            ''' so 3 prints "TEA XTEA ". The middle block follows the layout chosen by InfoSize, and
            ''' the key hashes and raw bytes come last.
            ''' </summary>
            Public Overrides Function ToString() As String
                Dim text As New StringBuilder()
                text.AppendLine("LIN Node Index:" & New String(vbTab, 3) & Me.LINNodeIndex.ToString)
                text.AppendLine("Update Success:" & New String(vbTab, 3) & Me.IsUpdateSuccess.ToString)
                text.AppendLine("Connected:" & New String(vbTab, 3) & Me.IsConnected.ToString)

                text.AppendLine("-")
                If AlgorithmsSupported = 0 Then
                    text.AppendLine("Algorithms Supported: " & New String(vbTab, 2) & "None")
                Else
                    Dim str1 As String = ""
                    If (Me.AlgorithmsSupported And &H1) <> 0 Then str1 += "TEA "
                    If (Me.AlgorithmsSupported And &H2) <> 0 Then str1 += "XTEA "
                    If (Me.AlgorithmsSupported And &H4) <> 0 Then str1 += "XTEA1 "
                    If (Me.AlgorithmsSupported And &H8) <> 0 Then str1 += "XTEA2 "
                    If (Me.AlgorithmsSupported And &H10) <> 0 Then str1 += "XTEA3 "
                    text.AppendLine("Algorithms Supported: " & New String(vbTab, 2) & str1)
                End If

                ' Exactly 24 bytes counts as the old layout, so the PPP and page-failure flags are
                ' printed only then.
                If Me.InfoSize > 24 Then
                    text.AppendLine("-")
                    text.AppendLine("Command Loop Iterations:" & New String(vbTab, 2) & Me.CommandLoopIterations.ToString)
                    text.AppendLine("Commands Processed:" & New String(vbTab, 2) & Me.CommandsProcessed.ToString)

                    text.AppendLine("-")
                    text.AppendLine("Last Assert PointerToFile:" & New String(vbTab, 2) & Me.LastAssert_PointerToFile.ToString)
                    text.AppendLine("Last Assert Line:" & New String(vbTab, 3) & Me.LastAssert_Line.ToString)
                    text.AppendLine("Last Assert PointerStr:" & New String(vbTab, 2) & Me.LastAssert_Pointer_Str.ToString)

                    text.AppendLine("-")
                    text.AppendLine("Number Of Asserts:" & New String(vbTab, 3) & Me.NumberOfAsserts.ToString)
                    text.AppendLine("Number Of Warnings:" & New String(vbTab, 2) & Me.NumberOfWarnings.ToString)
                    text.AppendLine("Assert Last Warning PointerToMsg:" & New String(vbTab, 1) & Me.AssertLastWarning_PointerToMsg.ToString)
                    text.AppendLine("Assert Last Warning Value:" & New String(vbTab, 2) & Me.AssertLastWarning_Value.ToString)

                    text.AppendLine("-")
                    text.AppendLine("Config Data Valid:" & New String(vbTab, 3) & Me.ConfigDataValid.ToString)
                    text.AppendLine("Code Flash Locked On Startup:" & New String(vbTab, 1) & Me.CodeFlashLockedOnStartup.ToString)
                    text.AppendLine("Locking Routine Failure:" & New String(vbTab, 2) & Me.LockingRoutineFailure.ToString)

                    text.AppendLine("-")
                    text.AppendLine("FlashOp Num Of Page Writes:" & New String(vbTab, 2) & Me.FlashOp_NumberOfPageWrites.ToString)
                    text.AppendLine("FlashOp Num Of Page Write Failures:" & New String(vbTab, 1) & Me.FlashOp_NumberOfPageWriteFailures.ToString)
                    text.AppendLine("FlashOp Num Of Page Erases:" & New String(vbTab, 1) & Me.FlashOp_NumberOfPageErases.ToString)
                    text.AppendLine("FlashOp Num Of Page Erase Failures:" & New String(vbTab, 1) & Me.FlashOp_NumberOfPageEraseFailures.ToString)

                    text.AppendLine("-")
                    text.AppendLine("Enumerate Timeout:" & New String(vbTab, 3) & Me.EnumerateTimeoutMicroseconds.ToString & " µs")
                    text.AppendLine("Enumerate Min Pulse Length:" & New String(vbTab, 2) & Me.EnumerateMinPulseLengthMicroseconds.ToString & " µs")
                    text.AppendLine("Enumerate Max Pulse Length:" & New String(vbTab, 2) & Me.EnumerateMaxPulseLengthMicroseconds.ToString & " µs")
                Else
                    text.AppendLine("-")
                    text.AppendLine("PPP Active:" & New String(vbTab, 3) & Me.IsPPPActive.ToString)

                    text.AppendLine("-")
                    text.AppendLine("Config Data Valid:" & New String(vbTab, 3) & Me.ConfigDataValid.ToString)
                    text.AppendLine("Code Flash Locked On Startup:" & New String(vbTab, 1) & Me.CodeFlashLockedOnStartup.ToString)
                    text.AppendLine("Locking Routine Failure:" & New String(vbTab, 2) & Me.LockingRoutineFailure.ToString)

                    text.AppendLine("-")
                    text.AppendLine("Page Write Failed:" & New String(vbTab, 3) & Me.PageWriteFailure.ToString)
                    text.AppendLine("Page Erase Failed:" & New String(vbTab, 3) & Me.PageEraseFailure.ToString)
                    text.AppendLine("Sector Erase Failed:" & New String(vbTab, 3) & Me.SectorEraseFailure.ToString)
                End If

                text.AppendLine("-")
                text.AppendLine("KeyHash1: " & New String(vbTab, 1) & BitConverter.ToString(Me.KeyHash1) & " (" & Me.KeyHash1Value.ToString & ")")
                text.AppendLine("KeyHash2: " & New String(vbTab, 1) & BitConverter.ToString(Me.KeyHash2) & " (" & Me.KeyHash2Value.ToString & ")")
                text.AppendLine("KeyHash3: " & New String(vbTab, 1) & BitConverter.ToString(Me.KeyHash3) & " (" & Me.KeyHash3Value.ToString & ")")
                text.AppendLine("")

                text.AppendLine("-")
                text.AppendLine("RawData: " & vbCrLf & BitConverter.ToString(Me.RawData))

                Return text.ToString
            End Function

            ''' <summary>
            ''' Filled in both layouts, always from bit 0 of their own byte.
            ''' </summary>
            Public ConfigDataValid As Boolean
            Public CodeFlashLockedOnStartup As Boolean
            Public LockingRoutineFailure As Boolean

            ''' <summary>
            ''' Filled only by the old (24 to 63 byte) layout.
            ''' </summary>
            Public PageWriteFailure As Boolean
            Public PageEraseFailure As Boolean
            Public SectorEraseFailure As Boolean

            ''' <summary>
            ''' The diagnostic counters and the assert and warning fields below are filled only from
            ''' answers of 64 bytes or more.
            ''' </summary>
            Public FlashOp_NumberOfPageWrites As Integer
            Public FlashOp_NumberOfPageWriteFailures As Integer
            Public FlashOp_NumberOfPageErases As Integer
            Public FlashOp_NumberOfPageEraseFailures As Integer

            Public EnumerateTimeoutMicroseconds As Integer
            Public EnumerateMinPulseLengthMicroseconds As Integer
            Public EnumerateMaxPulseLengthMicroseconds As Integer


            Public CommandLoopIterations As Integer
            Public CommandsProcessed As Integer

            Public LastAssert_PointerToFile As Integer
            Public LastAssert_Line As Integer
            Public LastAssert_Pointer_Str As Integer

            Public NumberOfAsserts As Integer
            Public AssertLastWarning_PointerToMsg As Integer
            Public AssertLastWarning_Value As Integer
            Public NumberOfWarnings As Integer

            ''' <summary>
            ''' Four bytes each, already reversed from the device order. They stay Nothing when the
            ''' diagnostic answer is shorter than 76 bytes.
            ''' </summary>
            Public KeyHash1 As Byte()
            Public KeyHash2 As Byte()
            Public KeyHash3 As Byte()

            Public RawData As Byte()
        End Structure

#End Region

#Region "XModem Identifierers"

        ''' <summary>
        ''' Values come straight from answer byte 1 in formats 1 and 2. A value outside this list
        ''' makes TransferFlashPackage return ProcessABortedMISADEXByBootloader.
        ''' </summary>
        Public Enum enumFlashCommunicationProtocolVersion As Integer
            UNKNOWN = 0
            XMODEM_115KB_133b_FRAME = 1
            XMODEM_20KB_8b_FRAME = 2
            XMODEM_115KB_1029b_FRAME = 3
            XMODEM_20KB_8b_FRAME_Singed = 4
        End Enum

#End Region

        ''' <summary>
        ''' Only the first of the three connect requests in GetBootloaderInfo uses this, so a
        ''' derived class can change that sub-command while the follow-up sub-commands 1 and 4 stay
        ''' fixed.
        ''' </summary>
        Protected Overridable Function GetConnectionCommand(bNodeAddress As Byte) As Byte()
            Return New Byte() {EBIN_CMD.BL_CMD_CONNECT, bNodeAddress, 0} '1 for boot info; 0 for normal boot
        End Function

        ''' <summary>
        ''' Chooses one answer to stand for all devices. Answers of one byte or less are ignored.
        ''' The first ACK is kept only while nothing has been chosen. A NAK replaces the choice when
        ''' its reported index is the lowest so far (starting at 256, so any NAK qualifies). For
        ''' example, A ACK, B NAK 5 and C NAK 3 select C and return True. Any other first byte takes
        ''' that answer and stops the scan.
        ''' </summary>
        Friend Overridable Function CheckMultiCastResponse(dicResponse As Dictionary(Of IMulticastBLDevice, List(Of Byte)), ByRef lstWorstRespone As List(Of Byte)) As Boolean
            Dim iWorstAddresses As Integer = 256
            Dim bResult As Boolean = False
            Dim lstWorstRespoon As New List(Of Byte)
            For Each dev In dicResponse
                If dev.Value.Count > 1 Then
                    Dim aReadBuffer() As Byte = dev.Value.ToArray '#3 receive acknack of the devices

                    If aReadBuffer(0) = C_XMODEM_ACK Then
                        'Block successful send Ack
                        Me.ShowVerboseDebugMessage("Block send ACK", 2)

                        If lstWorstRespoon.Count < 1 Then
                            lstWorstRespoon = dev.Value
                            bResult = True
                        End If
                    ElseIf aReadBuffer(0) = C_XMODEM_NAK Then
                        'Block send Nack
                        Me.ShowVerboseDebugMessage("Block send NAK", 2)

                        If iWorstAddresses > aReadBuffer(1) Then
                            iWorstAddresses = aReadBuffer(1)
                            lstWorstRespoon = dev.Value
                            Me.ShowVerboseDebugMessage("ERROR MESSAGE C_XMODEM_NAK for device: " & dev.Key.ReceiveAddressPPPMulticast(0).ToString("X2"), 1)
                            bResult = True
                        End If

                    Else
                        Me.ShowVerboseDebugMessage("Block message contains no cmd: " & aReadBuffer(0).ToString("X2"), 1)
                        lstWorstRespoon = dev.Value
                        Exit For
                    End If
                End If
            Next

            ' The chosen List instance itself is handed out, not a copy, so it is shared with the
            ' dictionary entry it came from.
            lstWorstRespone = lstWorstRespoon

            Return bResult
        End Function


    End Class

End Namespace
