' Drives a test device over a serial port using a small framed protocol: each request is a length
' byte, the payload and an additive checksum, and replies are checked the same way. TransferData
' builds and validates those frames and retries. It hands each write-wait-read cycle to
' TransferRawPacket, which polls WaitForBytesReceived until enough bytes arrive or the read
' timeout passes. The version query, CMD_ENABLED and bootloader entry sit on top, and IsAlive,
' Connect and GetVersion all depend on the version query. Switching to the bootloader needs
' CMD_ENABLED acknowledged first; the bootloader packet is then framed by hand and sent raw.
Option Explicit On
Option Strict On

Imports System.Threading
Imports System.ComponentModel

Namespace GarroVik.Communication

    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class TEBurnIn
        Inherits ControlBox

#Region "class TE_BURNIN   constants"
        Friend Const DISCONNECT_DELAY As Integer = 500
        ''' <summary>
        ''' Trailing marker byte placed after the command bytes of requests and expected back at the
        ''' end of replies; it is counted in the length byte and checksum like any other payload
        ''' byte.
        ''' </summary>
        Protected Const C_PACKET_IDENTIFIER As Integer = 13
        Private Const RECEIVE_THREAD_SLEEP_TIME As Integer = 5
        ''' <summary>
        ''' Milliseconds; used both as the serial ReadTimeout and as the polling limit in
        ''' WaitForBytesReceived.
        ''' </summary>
        Private Const TIMEOUT_READ As Integer = 100
        Private Const TIMEOUT_WRITE As Integer = 100
        Private Const TIMEOUT_CONNECTION_CHECK As Integer = 100
        Private Const TIMEOUT_PARAMETER_COMMIT As Integer = 1000
        ''' <summary>
        ''' Retry counts are extra attempts: the loops run 0 To count, so 0 means one attempt and 2
        ''' means three.
        ''' </summary>
        Private Const TRANSFER_RETRIES_RAW_PACKET As Integer = 0
        Private Const TRANSFER_RETRIES_DATA As Integer = 2
        Private Const TRANSFER_RETRIES_CONNECTION_CHECK As Integer = 5
        ''' <summary>
        ''' Exposes the port passed to the constructor, the same wrapper this class writes to and
        ''' reads from.
        ''' </summary>
        Public ReadOnly Property SerialPort() As IPortWrapper
            Get
                Return oSerial
            End Get
        End Property
        Private Shared C_DEBUG_NAME As String = "TEBURNIN"
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "TE-BurnIn-Device"
        Friend Shared C_CONTROLBOX_DISPLAYNAME As String = C_CONTROLBOX_IDENTIFIER
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.TE_BURNIN

#End Region

#Region "class TE_BURNIN   debugging helper"

        Private Shared Sub ShowVerboseDebugMessage(s As String, iDebugLevel As Integer, Optional bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(s As String, b() As Byte, iDebugLevel As Integer, Optional bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(e As Exception, s As String, iDebugLevel As Integer, Optional bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowTraceMessage(s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        Private Shared Sub ShowTraceMessage(s As String, b() As Byte)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        Private Shared Sub ShowTraceMessage(e As Exception, s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

#End Region

#Region "class TE_BURNIN   data members"
        Friend oSerial As IPortWrapper
        ''' <summary>
        ''' Per-instance copies of the constants; InitSerialInterface and the transfer loops read
        ''' these fields, not the constants.
        ''' </summary>
        Private iTimeoutRead As Integer = TIMEOUT_READ
        Private iTimeoutWrite As Integer = TIMEOUT_WRITE
        ''' <summary>
        ''' EnterBootloader temporarily overwrites this value and restores it afterwards.
        ''' </summary>
        Private iTransferRetriesRawPacket As Integer = TRANSFER_RETRIES_RAW_PACKET
        Private iTransferRetriesData As Integer = TRANSFER_RETRIES_DATA

#End Region

#Region "class TE_BURNIN   constructor / destructor"
        ''' <summary>
        ''' Only stores the port; no settings are applied and nothing is sent until
        ''' InitSerialInterface or a transfer runs.
        ''' </summary>
        Public Sub New(oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(EnumDeviceClass.TestDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            oSerial = oSerialInterfaceInstance
        End Sub

#End Region

#Region "class TE_BURNIN    helper functions"
        ''' <summary>
        ''' Polls the input buffer every RECEIVE_THREAD_SLEEP_TIME ms until at least iBytesToReceive
        ''' bytes are queued. Returns the elapsed milliseconds, or -1 once iTimeoutRead has passed;
        ''' a request for zero bytes returns at once.
        ''' </summary>
        Friend Overrides Function WaitForBytesReceived(iBytesToReceive As Integer) As Long
            Dim lStartTime As Long
            lStartTime = Now.Ticks

            Do While oSerial.BytesToRead < iBytesToReceive
                Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME)
                ' DateTime ticks are 100 ns, so dividing by 10000 gives milliseconds; 1,000,000
                ' elapsed ticks is 100 ms, which meets the default limit and ends the wait.
                If ((Now.Ticks - lStartTime) \ 10000) >= iTimeoutRead Then
                    Return -1
                End If
            Loop

            Return (Now.Ticks - lStartTime) \ 10000
        End Function

        ''' <summary>
        ''' Additive checksum: the low eight bits of the sum of the first iBytes bytes, so callers
        ''' pass Length - 1 to leave out the checksum slot itself. For {2, &amp;H75, 13} the sum is
        ''' 132, which is the checksum; zero bytes give 0.
        ''' </summary>
        Friend Shared Function CalculateCheckSum(aData() As Byte, iBytes As Integer) As Byte
            Dim i As Integer
            Dim bCheckSum As Byte = 0

            For i = 0 To iBytes - 1
                ' Masking with 255 keeps the running sum in byte range so CByte never overflows,
                ' e.g. 200 + 100 = 300 becomes 44.
                bCheckSum = CByte((CInt(bCheckSum) + aData(i)) And 255)
            Next i

            Return bCheckSum
        End Function

#End Region

#Region "class TE_BURNIN    control box objects handling and enter bootloader commands"
        ''' <summary>
        ''' Applies the port settings and then requires a version reply before reporting success;
        ''' there is no separate handshake.
        ''' </summary>
        Public Overrides Function Connect() As SCommunicationError

            Dim TheError As New SCommunicationError(ECommunicationError.PCS_Success)

            ' IsAlive calls InitSerialInterface again and then queries the version, so a silent
            ' device yields PCS_Error_ControlboxConnect rather than a port error.
            TheError = InitSerialInterface()
            If TheError.IsError Then Return TheError

            ' serial interface opened, control box must respond
            If Not IsAlive() Then Return New SCommunicationError(ECommunicationError.PCS_Error_ControlboxConnect)

            Return New SCommunicationError(ECommunicationError.PCS_Success)
        End Function

        ''' <summary>
        ''' Only logs and reports success; the port and its settings are left as they are.
        ''' </summary>
        Public Overrides Function Disconnect() As SCommunicationError
            ShowVerboseDebugMessage("Disconnect(): This function is not used by TD-CBC-Renlatix-TE and therefore not implemented.", -1)
            Return New SCommunicationError(ECommunicationError.PCS_Success)

        End Function

        ''' <summary>
        ''' Sends a hand-built frame through TransferRawPacket instead of TransferData, so the reply
        ''' is checked byte by byte rather than by length byte and checksum.
        ''' </summary>
        Public Overrides Function EnterBootloader() As SCommunicationError

            Dim TheError As New SCommunicationError(ECommunicationError.PCS_Success)
            Dim aPacketToSend(3) As Byte
            Dim aPacketToReceive(2) As Byte
            Dim iBytesReceived As Integer
            Dim iOldTransferRetries As Integer

            ' Same frame layout as TransferData: length byte 2 for the two payload bytes &H75 and
            ' C_PACKET_IDENTIFIER, then the checksum over those three bytes (2 + 117 + 13 = 132).
            aPacketToSend(0) = 2
            aPacketToSend(1) = &H75
            aPacketToSend(2) = C_PACKET_IDENTIFIER
            aPacketToSend(3) = CalculateCheckSum(aPacketToSend, aPacketToSend.Length - 1)

            ' Raises the raw retry count to TRANSFER_RETRIES_DATA for this one command, giving
            ' three attempts instead of one; TransferRawPacket catches its own exceptions, so the
            ' restore below always runs.
            iOldTransferRetries = iTransferRetriesRawPacket
            iTransferRetriesRawPacket = TRANSFER_RETRIES_DATA

            TheError = TransferRawPacket(aPacketToSend, aPacketToSend.Length, aPacketToReceive, aPacketToReceive.Length)
            iBytesReceived = TheError.AffectedDataBytesOrElements

            ' restore old transfer retries
            iTransferRetriesRawPacket = iOldTransferRetries

            If TheError.IsError Then
                Return TheError
            Else
                ' Success needs exactly the three bytes 2, 6, 0; any other reply, including a
                ' partial one, maps to PCS_Error_ControlboxNotEnteredBootloader.
                If iBytesReceived = 3 AndAlso aPacketToReceive(0) = 2 And aPacketToReceive(1) = 6 And aPacketToReceive(2) = 0 Then
                    Return New SCommunicationError(ECommunicationError.PCS_Success)
                Else
                    Return New SCommunicationError(ECommunicationError.PCS_Error_ControlboxNotEnteredBootloader)
                End If
            End If

        End Function

#End Region

#Region "class TE_BURNIN   bootloader handling"
        ''' <summary>
        ''' The bootloader packet is sent only after CMD_ENABLED is acknowledged; a failed
        ''' CMD_ENABLED returns its error without attempting entry.
        ''' </summary>
        Public Overrides Function GotoBootloader() As SCommunicationError

            Dim TheError As New SCommunicationError(ECommunicationError.PCS_Success)

            TheError = SendCMDEnabled()
            If TheError.IsError Then Return TheError

            TheError = EnterBootloader()
            Return TheError

        End Function
#End Region

#Region "class TE_BURNIN    control box commands for getting version information"
        ''' <summary>
        ''' Asks for the version with payload {&amp;H76, 13} and twelve reply payload bytes. Returns
        ''' "" when the transfer fails and Nothing when the reply is malformed; IsAlive treats both
        ''' as no answer, while GetVersion tells them apart.
        ''' </summary>
        Private Function GetVersionSimple() As String

            Dim TheError As New SCommunicationError(ECommunicationError.PCS_Success)
            Dim aPacketToSend(1) As Byte
            Dim aPacketToReceive(11) As Byte
            Dim iBytesReceived As Integer
            Dim sRawVersion As String = Nothing

            ' GET_VERSION_SIMPLE
            aPacketToSend(0) = &H76
            aPacketToSend(1) = C_PACKET_IDENTIFIER
            ' TransferData adds the length byte and checksum, so the wire frame is {2, &H76, 13,
            ' 133} and the expected raw reply is 14 bytes.
            TheError = TransferData(aPacketToSend, aPacketToSend.Length, aPacketToReceive, aPacketToReceive.Length)
            iBytesReceived = TheError.AffectedDataBytesOrElements

            If TheError.IsError Then
                Return ""
            Else
                ' A valid payload starts with 6 and ends with the packet identifier 13, leaving
                ' ten bytes in between.
                If iBytesReceived = aPacketToReceive.Length AndAlso aPacketToReceive(0) = 6 And aPacketToReceive(aPacketToReceive.Length - 1) = C_PACKET_IDENTIFIER Then
                    sRawVersion = ""
                    ' Cut the 6 from the start, one char packet identifier (13) form the end and return
                    For i As Integer = 1 To 10
                        ' Each byte becomes one character, so the result is always ten characters
                        ' long.
                        sRawVersion &= Chr(aPacketToReceive(i))
                    Next
                Else
                    sRawVersion = Nothing
                End If

                Return sRawVersion
            End If

        End Function

        ''' <summary>
        ''' Fills the caller's structure through ByRef: only FirmwareVersion comes from the device,
        ''' and every other field gets a fixed value for this device type. On success the filled
        ''' structure is also stored in ControlboxVersionInfo.
        ''' </summary>
        Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError

            Dim DisplayName As String = GetDeviceTypeName()
            Dim sVersion As String = GetVersionSimple()

            ' Nothing means a reply arrived but was malformed; "" from a failed transfer passes
            ' this test and fails in the Version constructor below instead.
            If sVersion Is Nothing Then
                Return New SCommunicationError(ECommunicationError.PCS_Error_NoValidVersion_CB)
            Else
                Try
                    SVersionInfo.FirmwareVersion = New Version(sVersion)
                Catch e As Exception
                    Return New SCommunicationError(ECommunicationError.PCS_Error_ComPort, e)
                End Try
                SVersionInfo.FactoryConfigVersion = New Version(0, 0, 0, 0)
                SVersionInfo.AdaptiveConfigVersion = New Version(0, 0, 0, 0)
                SVersionInfo.UserCMDProtocolVersion = New Version(0, 0)
                SVersionInfo.BootloaderVersion = New Version(0, 0, 0, 0)
                SVersionInfo.DiagVersion = New Version(0, 0, 0, 0)
                SVersionInfo.SendAddress = {}
                SVersionInfo.ReceiveAddress = {}
                SVersionInfo.NetworkNodeIdentification = New IControlBox.SNetworkNodeIdentification()
                SVersionInfo.CANDevice = False
                SVersionInfo.BusType = IControlBox.EnumBUSType.UART
                SVersionInfo.DongleSupport = False
                SVersionInfo.ShowSecretLevel = True
                SVersionInfo.DeviceClass = EnumDeviceClass.TestDevices
                SVersionInfo.SecretLevel = 0
                ' The device reports no separate configuration version, so the firmware version is
                ' reused.
                SVersionInfo.ConfigVersion = SVersionInfo.FirmwareVersion
                SVersionInfo.DeviceName = DisplayName
                SVersionInfo.DisplayName = DisplayName
                SVersionInfo.CustomStationID = ""
                SVersionInfo.DeviceType = "TE-Control-Unit"
                SVersionInfo.ProductVariant = enInternalProductVariant.STANDARD
                SVersionInfo.ProductLine = EnumProductLine.UNKNOWN
                SVersionInfo.FirmwarePlatformType = EnumFWPlatformType.UNKNOWN
                SVersionInfo.Endianess = IControlBox.EnumEndian.LittleEndian
                SVersionInfo.SingleParameterParameterization = IControlBox.EnumSingleParameterParameterization.NOT_SUPPORTED
                SVersionInfo.AdditionalInfo = ""
                SVersionInfo.ModuleSupport = False

                SVersionInfo.BLEFirmwareVersion = New Version(0, 0, 0, 0)
                SVersionInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)

                SVersionInfo.ExternalDeviceList = New Generic.List(Of IControlBox.SExtDeviceItem)

                ' Stored only after every field is set, so the cached copy never holds a partly
                ' filled record.
                ControlboxVersionInfo = SVersionInfo

                Return New SCommunicationError(ECommunicationError.PCS_Success)
            End If

        End Function

        ''' <summary>
        ''' Reapplies the port settings on each call and then sends a version query; any exception
        ''' from the setup is swallowed and reported as False.
        ''' </summary>
        Public Overrides Function IsAlive() As Boolean

            Try
                If InitSerialInterface().IsError Then Return False
            Catch e As Exception
                Return False
            End Try

            ' Visual Basic string comparison treats Nothing as equal to "", so both a failed
            ' transfer and a malformed reply give False.
            If GetVersionSimple() <> "" Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Same round trip as IsAlive, so each online check costs a version query on the wire.
        ''' </summary>
        Public Overrides Function IsOnline() As Boolean
            Return IsAlive()
        End Function

#End Region

#Region "class TE_BURNIN    serial interface handling"
        ''' <summary>
        ''' Only a port of type SERIALPORT is accepted. It gets both buffers cleared, DTR off,
        ''' 115200 baud, 8 data bits, no parity, one stop bit and the instance timeouts. Exceptions
        ''' from the wrapper become PCS_Error_ComPort.
        ''' </summary>
        Public Overrides Function InitSerialInterface() As SCommunicationError
            ' init serial interface

            Try

                If oSerial.PortType = IPortWrapper.EPortType.SERIALPORT Then

                    'serial Einstellungen
                    With oSerial
                        ' (U)SB-Device
                        .DiscardOutBuffer()
                        .DiscardInBuffer()
                        .DtrEnable = False
                        .BaudRate = 115200
                        .Parity = SerialPortWrapper.EParity.None
                        .DataBits = 8
                        .StopBits = SerialPortWrapper.EStopBits.One

                        .ReadTimeout = iTimeoutRead
                        .WriteTimeout = iTimeoutWrite

                    End With

                Else

                    ' Other port types are refused before any setting is changed.
                    Return New SCommunicationError(ECommunicationError.PCS_Error_UnsupportedSerialPort)

                End If

            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "InitSerialInterface()", -1)
                Return New SCommunicationError(ECommunicationError.PCS_Error_ComPort, ex)
            End Try

            Return New SCommunicationError(ECommunicationError.PCS_Success)
        End Function

#End Region

#Region "class TE_BURNIN    CMD_ENABLED command + help functions"
        ''' <summary>
        ''' Sends CMD_ENABLED with payload {&amp;H6F, "1", 13}, which TransferData frames as {3,
        ''' &amp;H6F, &amp;H31, 13, 176}, and expects the two-byte payload {6, 13} back.
        ''' </summary>
        Friend Function SendCMDEnabled() As SCommunicationError

            Dim TheError As New SCommunicationError(ECommunicationError.PCS_Success)
            Dim aPacketToSend(2) As Byte
            Dim aPacketToReceive(1) As Byte
            Dim iBytesReceived As Integer

            ' CMD_ENABLED
            aPacketToSend(0) = &H6F
            aPacketToSend(1) = CByte(Asc("1"))
            aPacketToSend(2) = C_PACKET_IDENTIFIER
            TheError = TransferData(aPacketToSend, aPacketToSend.Length, aPacketToReceive, aPacketToReceive.Length)
            iBytesReceived = TheError.AffectedDataBytesOrElements
            If TheError.IsError Then
                Return TheError
            Else
                ' A well-framed reply other than {6, 13} is reported as
                ' PCS_Error_NoHeatingControl, while framing and timeout failures keep
                ' TransferData's own error.
                If iBytesReceived = 2 AndAlso aPacketToReceive(0) = 6 And aPacketToReceive(1) = C_PACKET_IDENTIFIER Then
                    Return New SCommunicationError(ECommunicationError.PCS_Success)
                Else
                    Return New SCommunicationError(ECommunicationError.PCS_Error_NoHeatingControl)
                End If
            End If

        End Function

#End Region

#Region "class TE_BURNIN   packet transfer"
        ''' <summary>
        ''' Performs one write-wait-read cycle per attempt, up to iTransferRetriesRawPacket + 1
        ''' attempts, and stops at the first attempt that reads exactly iBytesToReceive bytes. On
        ''' success the byte count travels in AffectedDataBytesOrElements. Exhausted attempts give
        ''' PCS_Error_CBCReceiveTimeout, and any exception ends the retries with PCS_Error_ComPort.
        ''' </summary>
        Friend Function TransferRawPacket(ByRef aPacketToSend() As Byte, iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, iBytesToReceive As Integer) As SCommunicationError

            Dim iReceivedBytes As Integer = 0
            Dim i As Integer
            Dim bCommError As Boolean = False

            Try

                For i = 0 To iTransferRetriesRawPacket

                    ' Clearing both buffers before each write keeps leftover bytes from an earlier
                    ' attempt from being counted as this reply.
                    oSerial.DiscardInBuffer()
                    oSerial.DiscardOutBuffer()

                    ' send data
                    oSerial.Write(aPacketToSend, 0, iBytesToSend)

                    ' wait for data
                    If WaitForBytesReceived(iBytesToReceive) < 0 Then
                        bCommError = True
                    Else
                        ' WaitForBytesReceived has already seen enough bytes queued; a read that
                        ' still comes back short marks the attempt as failed.
                        iReceivedBytes = oSerial.Read(aPacketToReceive, 0, iBytesToReceive)
                        ' do a little bit of event processing so actually excessive ticks don't make it past this minimal wait
                        System.Windows.Forms.Application.DoEvents()

                        If iReceivedBytes = iBytesToReceive Then
                            bCommError = False
                            Exit For
                        Else
                            bCommError = True
                        End If
                    End If

                Next i

                If bCommError Then
                    Return New SCommunicationError(ECommunicationError.PCS_Error_CBCReceiveTimeout)
                Else
                    Return New SCommunicationError(ECommunicationError.PCS_Success, iReceivedBytes)
                End If

            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "TransferRawPacket()", -1)
                Return New SCommunicationError(ECommunicationError.PCS_Error_ComPort, ex)
            End Try

        End Function

        ''' <summary>
        ''' Wraps a payload in a frame of length byte, payload and checksum, sends it through
        ''' TransferRawPacket and unwraps the reply the same way, copying only the payload into
        ''' aDataToReceive. Both sizes must lie in 0 to 2048, otherwise PCS_Error_ParameterRange is
        ''' returned. On success the payload length is returned in AffectedDataBytesOrElements.
        ''' </summary>
        Friend Function TransferData(aDataToSend() As Byte, iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, iDataBytesToReceive As Integer) As SCommunicationError

            Dim iPacketBytesReceived As Integer
            Dim TheError As New SCommunicationError(ECommunicationError.PCS_Success)

            ' The send frame is the payload plus two bytes; 2 payload bytes give a 4-byte frame
            ' with the length at index 0, the payload at 1 to 2 and the checksum at 3.
            Dim aPacketToSend((iDataBytesToSend + 1) + 1 - 1) As Byte
            Dim aPacketToReceive() As Byte
            Dim i As Integer
            Dim bDataChkSumError As Boolean = False
            Dim bVarResp As Boolean = False
            Dim bDataLenError As Boolean = False
            Dim iReceiveSize As Integer

            ' input parameter check
            If iDataBytesToSend < 0 Or iDataBytesToSend > 2048 Then
                Return New SCommunicationError(ECommunicationError.PCS_Error_ParameterRange)
            ElseIf iDataBytesToReceive < 0 Or iDataBytesToReceive > 2048 Then
                Return New SCommunicationError(ECommunicationError.PCS_Error_ParameterRange)
            End If

            ' allocate memory, XCPTool packet, why 1 byte more???
            If iDataBytesToReceive <= 0 Then
                ' When no reply payload is expected, a zero-byte raw read is requested and the
                ' first attempt's result is returned directly.
                ReDim aPacketToReceive(0)
                iReceiveSize = 0
            Else
                ' The receive frame is likewise the payload plus two bytes, so 12 requested bytes
                ' mean reading 14.
                ReDim aPacketToReceive((iDataBytesToReceive + 1) + 1 - 1)  ' why (+1)+1 ???
                iReceiveSize = aPacketToReceive.Length
            End If

            ' copy data into packet
            Array.Copy(aDataToSend, 0, aPacketToSend, 1, iDataBytesToSend)
            ' set parameter length and calculate checksum
            aPacketToSend(0) = CByte(iDataBytesToSend)
            ' The checksum covers the length byte and payload, every byte before the last slot.
            aPacketToSend(aPacketToSend.Length - 1) = CalculateCheckSum(aPacketToSend, aPacketToSend.Length - 1)

            ' Each attempt here may itself repeat inside TransferRawPacket, so the number of
            ' writes is the product of both attempt counts; with the defaults 2 and 0 that is
            ' three.
            For i = 0 To iTransferRetriesData

                TheError = TransferRawPacket(aPacketToSend, aPacketToSend.Length, aPacketToReceive, iReceiveSize)
                iPacketBytesReceived = TheError.AffectedDataBytesOrElements

                If iReceiveSize = 0 Then
                    Return TheError ' no data returned
                Else
                    ' Replies are checked in order: the raw length, then the length byte against
                    ' the payload size, then the trailing checksum. The first check that fails
                    ' sets its flag, and the next attempt starts.
                    If (iPacketBytesReceived - 2) = iDataBytesToReceive Then
                        bDataLenError = False
                        If aPacketToReceive(0) = (iPacketBytesReceived - 2) Then
                            bVarResp = False
                            If (aPacketToReceive(aPacketToReceive.Length - 1) = CalculateCheckSum(aPacketToReceive, aPacketToReceive.Length - 1)) Then
                                bDataChkSumError = False
                                ' Only the payload is copied, skipping the length byte at index 0
                                ' and the checksum at the end.
                                Array.Copy(aPacketToReceive, 1, aDataToReceive, 0, iPacketBytesReceived - 2)
                                Return New SCommunicationError(ECommunicationError.PCS_Success, iPacketBytesReceived - 2)
                            Else
                                bDataChkSumError = True
                            End If
                        Else
                            bVarResp = True
                        End If
                    Else
                        bDataLenError = True
                    End If
                End If

            Next i

            ' After all attempts, an error from the last raw transfer takes precedence; otherwise
            ' the flags set during the attempts decide the code, checked in the order length,
            ' length byte, checksum.
            If TheError.IsError Then
                Return TheError
            ElseIf bDataLenError Then
                Return New SCommunicationError(ECommunicationError.PCS_Error_DataLength)
            ElseIf bVarResp Then
                Return New SCommunicationError(ECommunicationError.PCS_Error_VariableResponseData)
            ElseIf bDataChkSumError Then
                Return New SCommunicationError(ECommunicationError.PCS_Error_ProtocolChecksum)
            Else ' only error = too many bytes received
                Return New SCommunicationError(ECommunicationError.PCS_Success, iPacketBytesReceived)
            End If

        End Function
#End Region

    End Class

End Namespace
