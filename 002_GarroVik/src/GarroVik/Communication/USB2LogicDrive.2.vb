Imports Garrovik.Logiclink
Namespace Garrovik.Communication
''' <summary>
''' This class serves to switch a usb2logicdrive board from USBCAN to USBXCP mode.
''' </summary>
''' <remarks></remarks>
Public Class USB2LogicDrive
    ' ==================================================================================================
    ' Constants
    ' ==================================================================================================
    ' Response command received from the USB2LogicDrive when the communication mode was switched succesfully
    Private Shared POSITIVE_RESPONSE_ON_COMMAND As Byte() = {&HCF, &HFC}
    ' Positive response on communication mode
    Private Shared POSITIVE_RESPONSE_ON_CONNECT As Byte() = {&H75, &H73, &H62, &H32, &H6C, &H6F, &H67, &H69, &H63, &H64, &H72, &H69, &H76, &H65}
    ' System restart
    Private Shared SYSTEMRESTARTBROADCAST As Byte() = {&HCF, &H8, &H0}

    ''' <summary>
    ''' TIMEOUT_READ bounds WaitForBytesReceived in milliseconds; it does not set the port
    ''' ReadTimeout.
    ''' </summary>
    Protected Const TIMEOUT_READ As Integer = 100
    Protected Const TIMEOUT_WRITE As Integer = 100


    ' ==================================================================================================
    ' Variables
    ' ==================================================================================================
    ' Thread sleep time (milliseconds)
    Private Const RECEIVE_THREAD_SLEEP_TIME_STATIC As Integer = 5

    ' ==================================================================================================
    ' Constants
    ' ==================================================================================================
    Private Shared CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE() As Byte = {&HCF, &H2}
    ''' <summary>
    ''' Same two bytes as POSITIVE_RESPONSE_ON_COMMAND; SendSystemWakeUp checks its reply against
    ''' this array.
    ''' </summary>
    Private Shared CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER() As Byte = {&HCF, &HFC}

    Public Enum EnumUSB2LogicDriveMode
        USB2CAN = 0
        USB2XCP = 1
        USB2HSBUS = 2
        USB2MIXED = 3
        CAN_SNIFFER = 4
        USB2HSBOOTLOADER = 5
        USB2PSBOOTLOADER = 6
        USB2HSEMULATION = 7
        USB2HSEMULATION_CANSNIFFER = 8
    End Enum

    Public Enum EnumUSB2LogicDriveHSBusMode
        NONE = 0
        HANDSET = 1
        POWERSUPPLY = 2
    End Enum

    Public Enum EnumUSB2LogicDriveFilter
        CLEAR_WHITELIST = 0
        XCP_RX = 1
        CLEAR_WHITEBLACKLISTS = 2
    End Enum

    Public Enum EnumUSB2LogicDriveBroadcastRestartCMD
        RESTART_ALL_MCDS = 0
    End Enum

    Public Structure SUSB2LogicDriveModeSend
        Public Shared USB2LOGICDRIVE_CONNECT() As Byte = {&HCF, &H4, &HD3}
        ' Commands to set the USB2LogicDrive operate mode
        Public Shared USB2CAN() As Byte = {&HCF, &H3, &H0, &HD2}
        Public Shared USB2XCP() As Byte = {&HCF, &H3, &H1, &HD3}
        Public Shared USB2HSBUS() As Byte = {&HCF, &H3, &H2, &HD4}
        Public Shared USB2MIXED() As Byte = {&HCF, &H3, &H3, &HD5}
        Public Shared CAN_SNIFFER() As Byte = {&HCF, &H3, &H4, &HD6}
        Public Shared CAN_SNIFFER_ALTERNATIVE() As Byte = {&HCF, &H42, &H42, &H42, &H95}
        Public Shared USB2HSBOOTLOADER() As Byte = {&HCF, &H3, &H5, &HD7}
        Public Shared USB2PSBOOTLOADER() As Byte = {&HCF, &H3, &H6, &HD8}
        Public Shared USB2HSEMULATION() As Byte = {&HCF, &H3, &H7, &HD9}
        Public Shared USB2HSEMULATION_CANSNIFFER() As Byte = {&HCF, &H3, &H8, &HDA}
    End Structure

    Public Structure SUSB2LogicDriveFilterSend
        Public Shared FILTER_CLEAR_WHITELIST() As Byte = {&HCF, &H6, &H0, &HD5}
        Public Shared FILTER_XCP_RX() As Byte = {&HCF, &H5, &H64, &H0, &H0, 56}
        ''' <summary>
        ''' Sends the same bytes as FILTER_CLEAR_WHITELIST.
        ''' </summary>
        Public Shared FILTER_CLEAR_WHITEBLACKLISTS() As Byte = {&HCF, &H6, &H0, &HD5}
    End Structure

    Public Structure SUSB2LogicDriveHSBusModeSend
        Public Shared HSBUS_HANDSET() As Byte = {&HCF, &H1, &H1, &HD1}
        Public Shared HSBUS_POWERSUPPLY() As Byte = {&HCF, &H1, &H2, &HD2}
    End Structure

    ''' <summary>
    ''' Initializes the serial interface
    ''' </summary>
    ''' <returns>Returns a negative value if an error occurred.</returns>
    ''' <remarks></remarks>
    Public Shared Function InitSerialInterface(ByVal oSerialPort As IPortWrapper, Optional ByVal iReadTimeout As Integer = 100, Optional ByVal iWriteTimeout As Integer = 100) As Integer
        ' Buffers are discarded before the line settings change. The frame format is 115200 baud,
        ' 8 data bits, even parity, one stop bit, with DTR off. Any exception from the wrapper
        ' returns -10, and settings applied before it stay in place.
        Try
            With oSerialPort
                .DiscardOutBuffer()
                .DiscardInBuffer()
                .DtrEnable = False
                .BaudRate = 115200
                .Parity = SerialPortWrapper.EParity.Even
                .DataBits = 8
                .StopBits = SerialPortWrapper.EStopBits.One
                .ReadTimeout = iReadTimeout
                .WriteTimeout = iWriteTimeout
            End With
        Catch ex As Exception
            Return -10
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Sets up the port, switches to USB2MIXED, then sends the connect command and expects the
    ''' 14-byte POSITIVE_RESPONSE_ON_CONNECT. The return values of the setup and the mode switch are
    ''' not used; only the connect reply decides True or False.
    ''' </summary>
    Public Shared Function Connect(ByVal oSerial As IPortWrapper) As Boolean
        Dim rc As Integer = -1
        Dim ByteReceived() As Byte
        Dim buffer() As Byte = New Byte(POSITIVE_RESPONSE_ON_CONNECT.Length - 1) {}
        Dim ExpectedBuffer() As Byte = POSITIVE_RESPONSE_ON_CONNECT
        Dim PositiveResponseOnConnect As Boolean = False

        InitSerialInterface(oSerial)
        SwitchUSB2LogicDriveMode(oSerial, EnumUSB2LogicDriveMode.USB2MIXED)
        ByteReceived = SUSB2LogicDriveModeSend.USB2LOGICDRIVE_CONNECT

        Try
            ' Send the command
            oSerial.DiscardInBuffer()
            ' Both buffers are cleared before each command so leftover bytes from an earlier
            ' exchange are not taken as this reply.
            oSerial.DiscardOutBuffer()
            oSerial.Write(ByteReceived, 0, ByteReceived.Length)

            ' Wait till the frame is completely received
            If WaitForBytesReceived(ExpectedBuffer.Length, oSerial) < 0 Then
                Return False
            End If

            ' Check if there's something received via Serial
            If oSerial.BytesToRead >= ExpectedBuffer.Length Then
                ' Read the incoming bytes from serial interface
                rc = oSerial.Read(buffer, 0, buffer.Length)

                ' Check if a CODE I OR II response was received
                If rc >= buffer.Length Then
                    PositiveResponseOnConnect = True

                    ' No early exit: any differing byte clears the flag. The buffer holds exactly
                    ' the expected length, so extra incoming bytes stay unread until the next
                    ' command discards them.
                    For i As Integer = 0 To buffer.Length - 1
                        If buffer(i) <> ExpectedBuffer(i) Then
                            PositiveResponseOnConnect = False
                        End If
                    Next

                    If PositiveResponseOnConnect = True Then
                        rc = 0      ' OK
                    End If
                End If
            Else
                rc = -1
            End If
        Catch ex As Exception
            Return False
        End Try

        ' True only when every reply byte matched; a missing reply keeps -1 and a short read
        ' leaves rc at the count read.
        Return rc = 0
    End Function

    Public Shared Function SwitchUSB2LogicDriveMode(ByVal oSerial As IPortWrapper, ByVal enMode As EnumUSB2LogicDriveMode) As Integer
        ' With NONE the follow-up HS bus switch is skipped.
        Return SwitchUSB2LogicDriveMode(oSerial, enMode, EnumUSB2LogicDriveHSBusMode.NONE)
    End Function

    ''' <summary>
    ''' Switches the different USB2LogicDrive modes
    ''' </summary>
    ''' <returns>Returns a negative value if an error occurred.</returns>
    ''' <remarks></remarks>
    Public Shared Function SwitchUSB2LogicDriveMode(ByVal oSerial As IPortWrapper, ByVal enMode As EnumUSB2LogicDriveMode, ByVal enHSBusMode As EnumUSB2LogicDriveHSBusMode) As Integer
        ' Nothing sets rc to 0. Return codes are -3 for an unknown mode, -2 for no reply within
        ' TIMEOUT_READ, -4 for a short or mismatched reply and -10 for an exception; when the HS
        ' bus switch runs, its result is passed through.
        Dim rc As Integer = Nothing
        Dim ByteReceived() As Byte
        Dim buffer() As Byte = New Byte(POSITIVE_RESPONSE_ON_COMMAND.Length - 1) {}
        Dim ExpectedBuffer() As Byte = POSITIVE_RESPONSE_ON_COMMAND
        Dim sMsg As String = Text.Encoding.Unicode.GetString(buffer)
        Dim PositiveResponseOnCommand As Boolean = False

        ' Structure for the commands which shall be sent

        ' Select the mode which shall be set
        Select Case enMode
            Case EnumUSB2LogicDriveMode.USB2CAN
                ByteReceived = SUSB2LogicDriveModeSend.USB2CAN
            Case EnumUSB2LogicDriveMode.USB2XCP
                ByteReceived = SUSB2LogicDriveModeSend.USB2XCP
            Case EnumUSB2LogicDriveMode.USB2HSBUS
                ByteReceived = SUSB2LogicDriveModeSend.USB2HSBUS
            Case EnumUSB2LogicDriveMode.USB2MIXED
                ByteReceived = SUSB2LogicDriveModeSend.USB2MIXED
            Case EnumUSB2LogicDriveMode.CAN_SNIFFER
                ByteReceived = SUSB2LogicDriveModeSend.CAN_SNIFFER
            Case EnumUSB2LogicDriveMode.USB2HSBOOTLOADER
                ByteReceived = SUSB2LogicDriveModeSend.USB2HSBOOTLOADER
            Case EnumUSB2LogicDriveMode.USB2PSBOOTLOADER
                ByteReceived = SUSB2LogicDriveModeSend.USB2PSBOOTLOADER
            Case EnumUSB2LogicDriveMode.USB2HSEMULATION
                ByteReceived = SUSB2LogicDriveModeSend.USB2HSEMULATION
            Case EnumUSB2LogicDriveMode.USB2HSEMULATION_CANSNIFFER
                ByteReceived = SUSB2LogicDriveModeSend.USB2HSEMULATION_CANSNIFFER
            Case Else
                ' Any value outside the listed members, such as an integer 9 cast to the enum,
                ' returns -3 before anything is written.
                Return -3
        End Select

        Try
            ' Send the command
            oSerial.DiscardInBuffer()
            oSerial.DiscardOutBuffer()
            oSerial.Write(ByteReceived, 0, ByteReceived.Length)

            ' Wait till the frame is completely received
            If WaitForBytesReceived(ExpectedBuffer.Length, oSerial) < 0 Then
                Return -2
            End If

            ' Check if there's something received via Serial
            If oSerial.BytesToRead >= ExpectedBuffer.Length Then
                ' Read the incoming bytes from serial interface
                rc = oSerial.Read(buffer, 0, buffer.Length)

                ' Check if a CODE I OR II response was received
                If rc >= buffer.Length Then
                    PositiveResponseOnCommand = True
                    For i As Integer = 0 To buffer.Length - 1
                        If buffer(i) <> ExpectedBuffer(i) Then
                            PositiveResponseOnCommand = False
                        End If
                    Next
                    If PositiveResponseOnCommand = True Then
                        ' If HSBUS Mode was chosen, the connected HSBUS mode will be also set
                        If (enMode = EnumUSB2LogicDriveMode.USB2HSBOOTLOADER Or enMode = EnumUSB2LogicDriveMode.USB2PSBOOTLOADER Or _
                           enMode = EnumUSB2LogicDriveMode.USB2HSBUS) AndAlso _
                         enHSBusMode <> EnumUSB2LogicDriveHSBusMode.NONE Then
                            ' Runs only after the mode reply matched. The HS bus command is a
                            ' second exchange on the same port, and its code replaces rc.
                            rc = SwitchUSB2LogicDriveHSBusMode(oSerial, enHSBusMode)
                        Else
                            rc = 0      ' OK
                        End If
                    Else
                        rc = -4
                    End If
                Else
                    rc = -4
                End If
            Else
                rc = -4
            End If
        Catch ex As Exception
            Return -10
        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Switches the different USB2LogicDrive filter modes
    ''' </summary>
    ''' <returns>Returns a negative value if an error occurred.</returns>
    ''' <remarks></remarks>
    Public Shared Function SetUSB2LogicDriveFilter(ByVal oSerial As IPortWrapper, ByVal enFilterType As EnumUSB2LogicDriveFilter) As Integer
        Dim rc As Integer
        Dim ByteReceived() As Byte
        Dim buffer() As Byte = New Byte(POSITIVE_RESPONSE_ON_COMMAND.Length - 1) {}
        Dim ExpectedBuffer() As Byte = POSITIVE_RESPONSE_ON_COMMAND
        Dim PositiveResponseOnCommand As Boolean = False

        ' Structure for the commands which shall be sent

        ' Select the filter which shall be set
        Select Case enFilterType
            Case EnumUSB2LogicDriveFilter.CLEAR_WHITELIST
                ByteReceived = SUSB2LogicDriveFilterSend.FILTER_CLEAR_WHITELIST
            Case EnumUSB2LogicDriveFilter.XCP_RX
                ByteReceived = SUSB2LogicDriveFilterSend.FILTER_XCP_RX
            Case EnumUSB2LogicDriveFilter.CLEAR_WHITEBLACKLISTS
                ByteReceived = SUSB2LogicDriveFilterSend.FILTER_CLEAR_WHITEBLACKLISTS
            Case Else
                Return -3
        End Select

        Try
            ' Send the command
            oSerial.DiscardInBuffer()
            oSerial.DiscardOutBuffer()
            oSerial.Write(ByteReceived, 0, ByteReceived.Length)

            ' Wait till the frame is completely received
            If WaitForBytesReceived(ExpectedBuffer.Length, oSerial) < 0 Then
                Return -2
            End If

            ' Check if there's something received via Serial
            If oSerial.BytesToRead >= ExpectedBuffer.Length Then
                ' Read the incoming bytes from serial interface
                rc = oSerial.Read(buffer, 0, buffer.Length)

                ' Check if a CODE I OR II response was received
                If rc >= buffer.Length Then
                    PositiveResponseOnCommand = True
                    For i As Integer = 0 To buffer.Length - 1
                        If buffer(i) <> ExpectedBuffer(i) Then
                            PositiveResponseOnCommand = False
                        End If
                    Next
                    If PositiveResponseOnCommand = True Then
                        rc = 0      ' OK
                    Else
                        rc = -4
                    End If
                Else
                    rc = -4
                End If
            Else
                rc = -4
            End If
        Catch ex As Exception
            Return -10
        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Switches the USB2LogicDrive from HSBUS HandSet to PowerSupply Mode
    ''' </summary>
    ''' <returns>Returns a negative value if an error occurred.</returns>
    ''' <remarks></remarks>
    Public Shared Function SwitchUSB2LogicDriveHSBusMode(ByVal oSerial As IPortWrapper, ByVal enHSBusMode As EnumUSB2LogicDriveHSBusMode) As Integer
        ' NONE has no command frame here and returns -3.
        Dim rc As Integer
        Dim ByteReceived() As Byte
        Dim buffer() As Byte = New Byte(POSITIVE_RESPONSE_ON_COMMAND.Length - 1) {}
        Dim ExpectedBuffer() As Byte = POSITIVE_RESPONSE_ON_COMMAND
        Dim PositiveResponseOnCommand As Boolean = False

        ' Select the HSBUS mode which shall be set
        Select Case enHSBusMode
            Case EnumUSB2LogicDriveHSBusMode.HANDSET
                ByteReceived = SUSB2LogicDriveHSBusModeSend.HSBUS_HANDSET
            Case EnumUSB2LogicDriveHSBusMode.POWERSUPPLY
                ByteReceived = SUSB2LogicDriveHSBusModeSend.HSBUS_POWERSUPPLY
            Case Else
                Return -3
        End Select

        Try
            ' Send the command
            oSerial.DiscardInBuffer()
            oSerial.DiscardOutBuffer()
            oSerial.Write(ByteReceived, 0, ByteReceived.Length)

            ' Wait till the frame is completely received
            If WaitForBytesReceived(ExpectedBuffer.Length, oSerial) < 0 Then
                Return -2
            End If

            ' Check if there's something received via Serial
            If oSerial.BytesToRead >= ExpectedBuffer.Length Then
                ' Read the incoming bytes from serial interface
                rc = oSerial.Read(buffer, 0, buffer.Length)

                ' Check if a CODE I OR II response was received
                If rc >= buffer.Length Then
                    PositiveResponseOnCommand = True
                    For i As Integer = 0 To buffer.Length - 1
                        If buffer(i) <> ExpectedBuffer(i) Then
                            PositiveResponseOnCommand = False
                        End If
                    Next
                    If PositiveResponseOnCommand = True Then
                        rc = 0      ' OK
                    Else
                        rc = -4
                    End If
                Else
                    rc = -4
                End If
            Else
                rc = -4
            End If
        Catch ex As Exception
            Return -10
        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Sends a WakeUp message for USB2LogicDrive devices
    ''' </summary>
    ''' <remarks>iTime can be set in the ranges of 0x1 - 0x64 and from 0x0000 - 0xffff. So iTime must be greater than 100 and smaller than 0xffff. 
    ''' The checksum is calculated here from the byte[] which gets modified with each call.</remarks>
    Public Shared Function SendSystemWakeUp(ByVal oSerial As IPortWrapper, ByVal iTime As Integer) As Integer
        Dim rc As Integer
        ' The reply is 2 bytes, the length of CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER, while the
        ' request sent is 5 bytes.
        Dim iFrame_length As Integer = 2
        Dim ExpectedAnswer() As Byte
        Dim ByteReceived() As Byte = New Byte(iFrame_length - 1) {}     ' -1 due to 0 based index

        ' Set the time and ensure it is within the allowed range
        If iTime < 100 Then
            ' Time of 100 as default value
            iTime = 100
        End If
        ' Together with the lower clamp this keeps iTime in 100 to &HFFFF, so the two bytes hold
        ' it fully; 70000 becomes &HFFFF and 50 becomes 100, sent as &H00 &H64.
        If iTime > &HFFFF Then
            iTime = &HFFFF
        End If

        ' Set the command bytes
        ExpectedAnswer = CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE
        ' Extend the byte array to 5 bytes
        ReDim Preserve ExpectedAnswer(4)
        ' Set the request time (split it into 2 Bytes, high byte first)
        ExpectedAnswer(2) = BitConverter.GetBytes(iTime)(1)
        ' BitConverter.GetBytes is little-endian on this platform, so index 1 holds bits 8 to 15
        ' and index 0 bits 0 to 7; iTime 1000 (&H03E8) is sent as &H03 then &HE8.
        ExpectedAnswer(3) = BitConverter.GetBytes(iTime)(0)
        ' ReDim Preserve above made a new 5-byte array, so writing bytes 2 to 4 never changes the
        ' shared CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE, which stays 2 bytes for the next call. The
        ' checksum call is passed the length minus one, 4, and its result fills the last slot.
        Dim ibyte As Byte = ControlBoxXCP.CalculateCheckSum(ExpectedAnswer, ExpectedAnswer.Length - 1)
        ExpectedAnswer(4) = ibyte

        Try
            ' Send the command
            oSerial.DiscardInBuffer()
            oSerial.DiscardOutBuffer()
            oSerial.Write(ExpectedAnswer, 0, ExpectedAnswer.Length)

            ' Wait till the frame is completely received
            If WaitForBytesReceived(iFrame_length, oSerial) < 0 Then
                Return -2
            End If

            ' Here -3 means a short read, not an unknown argument as in the other methods. Both
            ' reply bytes must match to return 0.
            If oSerial.Read(ByteReceived, 0, iFrame_length) = iFrame_length Then
                If ByteReceived(0) = CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER(0) And _
                    ByteReceived(1) = CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER(1) Then
                    Return 0
                Else
                    Return -4
                End If
            Else
                Return -3
            End If
        Catch ex As Exception
            Return -10
        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Sends a broadcast to restart all MCDs which are available on the Lipowsky Test Tool
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Function SendRestartBroadcast(ByVal oSerial As IPortWrapper, ByVal enRestartBroadcast As EnumUSB2LogicDriveBroadcastRestartCMD) As Integer
        Dim rc As Integer
        Dim ExpectedAnswer() As Byte
        Dim iFrame_length As Integer = POSITIVE_RESPONSE_ON_COMMAND.Length
        Dim ByteReceived() As Byte = New Byte(iFrame_length - 1) {}

        Select Case enRestartBroadcast
            Case EnumUSB2LogicDriveBroadcastRestartCMD.RESTART_ALL_MCDS
                ExpectedAnswer = SYSTEMRESTARTBROADCAST
            Case Else
                Return -3
        End Select

        ' ReDim Preserve copies into a new 4-byte array, the 3 command bytes plus a checksum slot,
        ' so the shared SYSTEMRESTARTBROADCAST keeps 3 bytes and repeated calls send the same
        ' frame.
        ReDim Preserve ExpectedAnswer(3)
        Dim ibyte As Byte = ControlBoxXCP.CalculateCheckSum(ExpectedAnswer, ExpectedAnswer.Length - 1)
        ExpectedAnswer(3) = ibyte

        ' An exception sets rc to -10 instead of returning, so every outcome leaves through the
        ' final Return.
        Try
            ' Send the command
            oSerial.DiscardInBuffer()
            oSerial.DiscardOutBuffer()
            oSerial.Write(ExpectedAnswer, 0, ExpectedAnswer.Length)

            ' Wait till the frame is completely received
            If WaitForBytesReceived(iFrame_length, oSerial) < 0 Then
                Return -2
            End If

            If oSerial.Read(ByteReceived, 0, iFrame_length) = iFrame_length Then
                If ByteReceived(0) = POSITIVE_RESPONSE_ON_COMMAND(0) And _
                    ByteReceived(1) = POSITIVE_RESPONSE_ON_COMMAND(1) Then
                    rc = 0
                Else
                    rc = -4
                End If
            Else
                rc = -3
            End If
        Catch ex As Exception
            rc = -10
        End Try

        Return rc
    End Function

#Region "Helper Methods (modified code from ControlBoxXCP.vb)"

    ''' <summary>
    ''' Polls BytesToRead every 5 ms until at least iBytesToReceive bytes are waiting. Returns the
    ''' elapsed milliseconds, 0 or more, on success and -1 once TIMEOUT_READ has passed. This limit
    ''' is fixed and separate from the port ReadTimeout set in InitSerialInterface. Nothing is read
    ''' here, so the bytes stay in the input buffer for the caller.
    ''' </summary>
    Friend Shared Function WaitForBytesReceived(ByVal iBytesToReceive As Integer, ByVal oSerial As IPortWrapper) As Long
        Dim lLastTime As Long = Now.Ticks

        While oSerial.BytesToRead < iBytesToReceive
            System.Threading.Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME_STATIC)
            ' Ticks are 100 ns units, so dividing by 10000 gives milliseconds; 1,000,000 ticks is
            ' 100 ms, the timeout.
            If ((Now.Ticks - lLastTime) \ 10000) >= TIMEOUT_READ Then
                Return -1L
            End If
        End While

        Return ((Now.Ticks - lLastTime) \ 10000)
    End Function

#End Region
End Class
End Namespace
