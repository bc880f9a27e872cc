' Drives a serially attached adapter through fixed byte-command frames and checks each reply,
' using shared methods and no instance state. Every command method follows one pattern: pick a
' frame by enum value, discard both port buffers, write the frame, poll WaitForBytesReceived until
' the expected reply length is queued or about 100 ms pass, then read that many bytes and compare
' them byte by byte with a stored expected reply. Results come back as SCommunicationError values;
' port exceptions are logged and wrapped rather than thrown. Connect is the entry sequence: it
' configures the port with InitSerialInterface, switches to mixed mode, sends the connect frame
' and expects an ASCII identifier back. SwitchMode can chain into SwitchHSMode, and the wake-up
' and restart frames get a checksum byte appended before sending.
Option Explicit On
Imports System.ComponentModel
Imports GarroVik.net.garrovik.LIN
Imports System.IO.Ports
Imports System.Text
Imports System
Imports System.Threading




    Namespace GarroVik.Communication

        <EditorBrowsable(EditorBrowsableState.Always)>
        Public Class USB2LOGICdrive

        ''' <summary>
        ''' Used twice: as the default port ReadTimeout in InitSerialInterface and as the fixed
        ''' polling limit, in milliseconds, inside WaitForBytesReceived, so changing it alters how
        ''' long every command waits for its reply.
        ''' </summary>
        Protected Const TIMEOUT_READ As Integer = 100
        ''' <summary>
        ''' Default port WriteTimeout, and also the lower bound that SendSystemWakeUp forces on its
        ''' time argument.
        ''' </summary>
        Protected Const TIMEOUT_WRITE As Integer = 100

        ''' <summary>
        ''' Source tag passed with every log and trace message from the wrapper methods below.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "USB2LOGICDRIVE"
        ''' <summary>
        ''' Milliseconds slept between polls in WaitForBytesReceived; with the 100 ms limit that
        ''' allows roughly twenty checks of BytesToRead per command.
        ''' </summary>
        Private Const RECEIVE_THREAD_SLEEP_TIME_STATIC As Integer = 5

        ''' <summary>
        ''' Reply expected after mode, filter, HS bus and restart commands; its length also sets how
        ''' many bytes those methods wait for and read.
        ''' </summary>
        Private Shared POSITIVE_RESPONSE_ON_COMMAND() As Byte = New Byte() {&HCF, &HFC}
        ''' <summary>
        ''' Connect expects exactly these ASCII characters back, so its reply is longer than the
        ''' two-byte command answer and its wait uses this array's length.
        ''' </summary>
        Private Shared POSITIVE_RESPONSE_ON_CONNECT() As Byte = System.Text.ASCIIEncoding.ASCII.GetBytes("usb2logicdrive")
        ''' <summary>
        ''' Three-byte template; SendRestartBroadcast copies it into a four-byte frame and fills the
        ''' last slot with a checksum.
        ''' </summary>
        Private Shared SYSTEMRESTARTBROADCAST() As Byte = New Byte() {&HCF, &H8, &H0}
        ''' <summary>
        ''' Two-byte template for SendSystemWakeUp, which extends a copy to five bytes by adding two
        ''' time bytes and a checksum.
        ''' </summary>
        Private Shared CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE() As Byte = New Byte() {&HCF, &H2}
        Private Shared CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER() As Byte = New Byte() {&HCF, &HFC}

#Region "Conmmand-Byte definition"
        ''' <summary>
        ''' Ready-made frames written as they are by Connect and SwitchMode. The arrays are shared
        ''' and mutable, so changing an element changes every later send; the Select Case in
        ''' SwitchMode maps each enum member to one of these.
        ''' </summary>
        Public Structure SUSB2LogicDriveModeSend
            Shared USB2LOGICDRIVE_CONNECT() As Byte = New Byte() {&HCF, &H4, &HD3}
            Shared USB2CAN() As Byte = New Byte() {&HCF, &H3, &H0, &HD2}
            Shared USB2XCP() As Byte = New Byte() {&HCF, &H3, &H1, &HD3}
            Shared USB2HSBUS() As Byte = New Byte() {&HCF, &H3, &H2, &HD4}
            Shared USB2MIXED() As Byte = New Byte() {&HCF, &H3, &H3, &HD5}
            Shared CAN_SNIFFER() As Byte = New Byte() {&HCF, &H3, &H4, &HD6}
            Shared CAN_SNIFFER_ALTERNATIVE() As Byte = New Byte() {&HCF, &H42, &H42, &H42, &H95}
            Shared USB2HSBOOTLOADER() As Byte = New Byte() {&HCF, &H3, &H5, &HD7}
            Shared USB2PSBOOTLOADER() As Byte = New Byte() {&HCF, &H3, &H6, &HD8}
            Shared USB2HSEMULATION() As Byte = New Byte() {&HCF, &H3, &H7, &HD9}
            ' USB2LOGICdrive feature release WP032 - added USB2HSEMULATION_CANSNIFFER
            Shared USB2HSEMULATION_CANSNIFFER() As Byte = New Byte() {&HCF, &H3, &H8, &HDA}
        End Structure

        ''' <summary>
        ''' Frames sent by SwitchHSMode, either called on its own or chained from SwitchMode.
        ''' </summary>
        Public Structure SUSB2LogicDriveHSBusModeSend

            Shared HSBUS_HANDSET() As Byte = New Byte() {&HCF, &H1, &H1, &HD1}
            Shared HSBUS_POWERSUPPLY() As Byte = New Byte() {&HCF, &H1, &H2, &HD2}
        End Structure

        ''' <summary>
        ''' Frames sent by SetFilter; each member of EnumUSB2LogicDriveFilter selects one array
        ''' here.
        ''' </summary>
        Public Structure SUSB2LogicDriveFilterSend

            Shared FILTER_CLEAR_WHITELIST() As Byte = New Byte() {&HCF, &H6, &H0, &HD5}
            Shared FILTER_XCP_RX() As Byte = New Byte() {&HCF, &H5, &H64, &H0, &H0, &H38}
            Shared FILTER_CLEAR_WHITEBLACKLISTS() As Byte = New Byte() {&HCF, &H6, &H0, &HD5}
        End Structure
#End Region

        ' CF 8 00 	(12:3)	system restart broadcast: restart of all mcds

        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional bTrace As Boolean = False)
            ' Each overload forwards to the namespace-level logger with C_DEBUG_NAME prepended;
            ' the command methods log caught exceptions at level -1.
            GarroVik.Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, b() As Byte, ByVal iDebugLevel As Integer, Optional bTrace As Boolean = False)
            GarroVik.Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal e As System.Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional bTrace As Boolean = False)
            GarroVik.Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String)
            GarroVik.Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
            GarroVik.Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal e As System.Exception, ByVal s As String)
            GarroVik.Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

        ''' <summary>
        ''' Members are mapped by Select Case in SwitchMode to the frames of
        ''' SUSB2LogicDriveModeSend; a value outside this list returns ECommandExceptionValue before
        ''' any port I/O.
        ''' </summary>
        Public Enum EnumUSB2LogicDriveMode
            USB2CAN = 0
            USB2XCP
            USB2HSBUS
            USB2MIXED
            CAN_SNIFFER
            USB2HSBOOTLOADER
            USB2PSBOOTLOADER
            USB2HSEMULATION
            ' USB2LOGICdrive feature release WP032 - added CAN sniffing mode
            USB2HSEMULATION_CANSNIFFER
        End Enum

        ''' <summary>
        ''' NONE means SwitchMode chains no second HS bus command; SwitchHSMode itself rejects NONE
        ''' with ECommandExceptionValue.
        ''' </summary>
        Public Enum EnumUSB2LogicDriveHSBusMode
            NONE = 0
            HANDSET
            POWERSUPPLY
        End Enum

        Public Enum EnumUSB2LogicDriveFilter
            CLEAR_WHITELIST = 0
            XCP_RX
            CLEAR_WHITEBLACKLISTS
        End Enum

        ''' <summary>
        ''' Only one restart command exists; SendRestartBroadcast rejects any other value.
        ''' </summary>
        Public Enum EnumUSB2LogicDriveBroadcastRestartCMD
            RESTART_ALL_MCDS = 0
        End Enum

        ' Initialize serial port
        Public Shared Function InitSerialInterface(ByVal oSerialPort As IPortWrapper, Optional ByVal iReadTimeout As Integer = TIMEOUT_READ, Optional ByVal iWriteTimeout As Integer = TIMEOUT_WRITE) As SCommunicationError

            ' Empties both buffers first so bytes from an earlier session are not read as a reply,
            ' then fixes the line at 115200 baud, 8 data bits, even parity and one stop bit, with
            ' DTR low. Any exception from the port wrapper is logged and returned as
            ' ECommandExceptionPort; otherwise the result is NONE.
            Try

                With oSerialPort
                    .DiscardOutBuffer()
                    .DiscardInBuffer()
                    .DtrEnable = False
                    .BaudRate = 115200
                    .Parity = SerialPortWrapper.EParity.Even  ' Was None, should be Even...
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One

                    ' Timeouts supplied by the caller replace the 100 ms defaults on the port, but
                    ' reply polling in WaitForBytesReceived still uses TIMEOUT_READ.
                    .ReadTimeout = iReadTimeout
                    .WriteTimeout = iWriteTimeout
                End With

            Catch ex As Exception

                ShowVerboseDebugMessage(ex, "InitSerialInterface()", -1)
                Return New SCommunicationError(ECommunicationError.ECommandExceptionPort, ex)

            End Try

            Return New SCommunicationError(ECommunicationError.NONE)

        End Function

        ''' <summary>
        ''' Checks if the usb2logicdrive is connected to the passed serial port
        ''' </summary>
        ''' <param name="oSerial">Serial port to use</param>
        ''' <returns>True: connected. False: not connected.</returns>
        Public Shared Function Connect(ByVal oSerial As IPortWrapper) As Boolean
            ' Set to 0 when the full identifier matches; the final Return yields True when it is
            ' 0.
            Dim iAnswerNr As Integer = -1								                ' Nr of Bytes read as answer
            Dim vCommand() As Byte								                        ' Command Array vector
            Dim vAnswer(POSITIVE_RESPONSE_ON_CONNECT.Length - 1) As Byte	            ' Answer Array vector
            Dim vCompareGood() As Byte = POSITIVE_RESPONSE_ON_CONNECT
            Dim bGoodResponse As Boolean = False										' Init TRUE/FALSE flag
            Dim bUSB2LOGICdriveAnswer As Boolean = False

            ' Only FTDI, plain serial and USB ports are probed. Other types return False before
            ' any I/O and before the Try, so the Finally below does not update IsUSB2LOGICdrive
            ' for them.
            Select Case oSerial.PortType
                Case IPortWrapper.EPortType.ePORT_TYPE_FTDI, IPortWrapper.EPortType.ePORT_TYPE_SERIAL, IPortWrapper.EPortType.ePORT_TYPE_USB
                    ' go on
                Case Else
                    Return False
            End Select

            ' Neither the InitSerialInterface result nor the following SwitchMode result is
            ' inspected; the outcome of Connect is decided by the identifier reply alone.
            InitSerialInterface(oSerial)

            ' Switch to usb2logicdrive
            SwitchMode(oSerial, USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2MIXED)

            vCommand = USB2LOGICdrive.SUSB2LogicDriveModeSend.USB2LOGICDRIVE_CONNECT	    ' Status Affirmative - Example Answer CF CC 00 34
            Try
                With oSerial
                    ' Stale bytes, including any left over from the mode switch, are discarded so
                    ' the identifier check reads only this command's reply.
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                    .Write(vCommand, 0, vCommand.Length)
                End With

                ' A timeout returns False from inside the Try, so the Finally still runs and
                ' records the port as not being the adapter.
                If WaitForBytesReceived(vCompareGood.Length, oSerial) < 0 Then
                    Return False
                End If

                If oSerial.BytesToRead >= vCompareGood.Length Then
                    iAnswerNr = oSerial.Read(vAnswer, 0, vAnswer.Length)	                ' Read Answer frame

                    ' The comparison runs only when Read delivered the whole identifier; a short
                    ' read skips it.
                    If iAnswerNr >= vAnswer.Length Then
                        bGoodResponse = True
                        ' Every byte is checked without stopping early; a single mismatch clears
                        ' the flag.
                        For i As Integer = 0 To vAnswer.Length - 1
                            If vAnswer(i) <> vCompareGood(i) Then
                                bGoodResponse = False
                            End If
                        Next

                        If bGoodResponse Then
                            iAnswerNr = 0
                            bUSB2LOGICdriveAnswer = True
                        End If
                    End If
                Else
                    iAnswerNr = -1
                End If

            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "Connect()", -1)
                Return False
            Finally
                ' Exact type test, so a subclass of SerialPortWrapper is not updated. Because this
                ' sits in Finally, the flag is written on normal exit, on the timeout return and
                ' after a caught exception.
                If oSerial.GetType() Is GetType(SerialPortWrapper) Then
                    DirectCast(oSerial, SerialPortWrapper).IsUSB2LOGICdrive = bUSB2LOGICdriveAnswer
                End If
            End Try

            Return iAnswerNr = 0
        End Function

        ''' <summary>
        ''' Convenience overload that never chains an HS bus command.
        ''' </summary>
        Public Shared Function SwitchMode(ByVal oSerial As IPortWrapper, ByVal enMode As EnumUSB2LogicDriveMode) As SCommunicationError
            Return SwitchMode(oSerial, enMode, EnumUSB2LogicDriveHSBusMode.NONE)
        End Function

        ''' <summary>
        ''' Selects the frame, sends it and checks for the two-byte positive response. Example:
        ''' SwitchMode(port, USB2HSBUS, HANDSET) writes the HS bus frame and, after a positive
        ''' reply, calls SwitchHSMode(port, HANDSET), whose result becomes this method's result;
        ''' with USB2CAN and HANDSET the HS bus argument is ignored and NONE is returned on a
        ''' positive reply.
        ''' </summary>
        Public Shared Function SwitchMode(ByVal oSerial As IPortWrapper, ByVal enMode As EnumUSB2LogicDriveMode, ByVal enHSBusMode As EnumUSB2LogicDriveHSBusMode) As SCommunicationError
            Dim sCommError As New SCommunicationError(ECommunicationError.NONE)
            Dim vCommand() As Byte	                                    ' Command Array vector
            Dim vAnswer(POSITIVE_RESPONSE_ON_COMMAND.Length - 1) As Byte	' Answer Array vector		
            Dim vCompareGood() As Byte = POSITIVE_RESPONSE_ON_COMMAND ' Comparison Good Data
            Dim sAnswerString As String = Encoding.Unicode.GetString(vAnswer)

            Dim bGoodResponse As Boolean = False										                            ' Init TRUE/FALSE flag

            Select Case enMode
                Case USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2CAN
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveModeSend.USB2CAN					    ' Status Affirmative			
                Case USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2XCP
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveModeSend.USB2XCP					    ' Status Affirmative			
                Case USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2HSBUS
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveModeSend.USB2HSBUS					    ' Status Affirmative			
                Case USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2MIXED
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveModeSend.USB2MIXED					    ' Status Affirmative	
                Case USB2LOGICdrive.EnumUSB2LogicDriveMode.CAN_SNIFFER
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveModeSend.CAN_SNIFFER				    ' Status negative				
                Case USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2HSBOOTLOADER
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveModeSend.USB2HSBOOTLOADER		                    ' Status Affirmative			
                Case USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2PSBOOTLOADER
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveModeSend.USB2PSBOOTLOADER		                    ' Status Affirmative			
                Case USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2HSEMULATION
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveModeSend.USB2HSEMULATION		                            ' Status Affirmative			
                ' USB2LOGICdrive feature release WP032 - added CAN sniffing mode
                Case USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2HSEMULATION_CANSNIFFER
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveModeSend.USB2HSEMULATION_CANSNIFFER		                            ' Status Affirmative			
                Case Else
                    Return New SCommunicationError(ECommunicationError.ECommandExceptionValue)
            End Select

            Try
                With oSerial
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                    .Write(vCommand, 0, vCommand.Length)
                End With

                ' A timeout is reported as EUSB2LOGICdriveAnswerError, which keeps it apart from a
                ' wrong or short reply.
                If WaitForBytesReceived(vCompareGood.Length, oSerial) < 0 Then
                    Return New SCommunicationError(ECommunicationError.EUSB2LOGICdriveAnswerError)
                End If

                If oSerial.BytesToRead >= vCompareGood.Length Then
                    If oSerial.Read(vAnswer, 0, vAnswer.Length) >= vAnswer.Length Then
                        bGoodResponse = True
                        For i As Integer = 0 To vAnswer.Length - 1
                            If vAnswer(i) <> vCompareGood(i) Then
                                bGoodResponse = False
                            End If
                        Next

                        If bGoodResponse = True Then
                            ' Only the two bootloader modes and the HS bus mode chain the second
                            ' command, and only when an HS bus mode other than NONE was given.
                            If (enMode = EnumUSB2LogicDriveMode.USB2HSBOOTLOADER Or enMode = EnumUSB2LogicDriveMode.USB2PSBOOTLOADER Or enMode = EnumUSB2LogicDriveMode.USB2HSBUS) AndAlso enHSBusMode <> EnumUSB2LogicDriveHSBusMode.NONE Then
                                sCommError = SwitchHSMode(oSerial, enHSBusMode)
                            Else
                                sCommError = New SCommunicationError(ECommunicationError.NONE)
                            End If
                        Else
                            ' A mismatched or short reply is reported as
                            ' EUSB2LOGICdriveSwitchHSBusError for every mode, not only the HS bus
                            ' ones.
                            sCommError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveSwitchHSBusError)
                        End If
                    Else
                        sCommError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveSwitchHSBusError)
                    End If
                Else
                    sCommError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveSwitchHSBusError)
                End If
            Catch ex As Exception
                ' Any port exception skips the comparison and returns ECommandExceptionPort
                ' carrying the exception.
                ShowVerboseDebugMessage(ex, "SwitchUSB2LOGICdriveMode()", -1)
                Return New SCommunicationError(ECommunicationError.ECommandExceptionPort, ex)
            End Try

            Return sCommError
        End Function

        ''' <summary>
        ''' Same send, wait and compare sequence as SwitchMode, without chaining; unknown filter
        ''' values return ECommandExceptionValue before the port is touched, and a timeout returns
        ''' EUSB2LOGICdriveAnswerError.
        ''' </summary>
        Public Shared Function SetFilter(ByVal oSerial As IPortWrapper, ByVal enFilterType As EnumUSB2LogicDriveFilter) As SCommunicationError
            Dim sCommandError As SCommunicationError = New SCommunicationError(ECommunicationError.NONE)
            Dim vCommand() As Byte	                                    ' Command Array vector
            Dim vAnswer(POSITIVE_RESPONSE_ON_COMMAND.Length - 1) As Byte	' Answer Array vector		
            Dim vCompareGood() As Byte = POSITIVE_RESPONSE_ON_COMMAND ' Comparison Good Data
            Dim bGoodResponse As Boolean = False										                            ' Init TRUE/FALSE flag

            Select Case enFilterType
                Case USB2LOGICdrive.EnumUSB2LogicDriveFilter.CLEAR_WHITELIST
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveFilterSend.FILTER_CLEAR_WHITELIST					    ' Status Affirmative			
                Case USB2LOGICdrive.EnumUSB2LogicDriveFilter.XCP_RX
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveFilterSend.FILTER_XCP_RX					    ' Status Affirmative			
                Case USB2LOGICdrive.EnumUSB2LogicDriveFilter.CLEAR_WHITEBLACKLISTS
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveFilterSend.FILTER_CLEAR_WHITEBLACKLISTS					    ' Status Affirmative	
                Case Else
                    Return New SCommunicationError(ECommunicationError.ECommandExceptionValue)
            End Select

            Try
                With oSerial
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                    .Write(vCommand, 0, vCommand.Length)
                End With

                If WaitForBytesReceived(vCompareGood.Length, oSerial) < 0 Then
                    Return New SCommunicationError(ECommunicationError.EUSB2LOGICdriveAnswerError)
                End If

                If oSerial.BytesToRead >= vCompareGood.Length Then
                    If oSerial.Read(vAnswer, 0, vAnswer.Length) >= vAnswer.Length Then
                        bGoodResponse = True
                        For i As Integer = 0 To vAnswer.Length - 1
                            If vAnswer(i) <> vCompareGood(i) Then
                                bGoodResponse = False
                            End If
                        Next

                        If bGoodResponse = True Then
                            sCommandError = New SCommunicationError(ECommunicationError.NONE)
                        Else
                            ' A wrong reply and a short read both map to
                            ' EUSB2LOGICdriveSetFilterError.
                            sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveSetFilterError)
                        End If
                    Else
                        sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveSetFilterError)
                    End If
                Else
                    sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveSetFilterError)
                End If
            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "SetUSB2LOGICdriveFilter()", -1)
                Return New SCommunicationError(ECommunicationError.ECommandExceptionPort, ex)
            End Try

            Return sCommandError
        End Function

        ''' <summary>
        ''' Sends one HS bus frame and checks for the positive response. It is called directly or
        ''' from SwitchMode once a mode switch has succeeded; NONE is treated as an invalid value
        ''' here.
        ''' </summary>
        Public Shared Function SwitchHSMode(ByVal oSerial As IPortWrapper, ByVal enHSBusMode As EnumUSB2LogicDriveHSBusMode) As SCommunicationError
            Dim sCommandError As SCommunicationError = New SCommunicationError(ECommunicationError.NONE)
            Dim vCommand() As Byte	                                    ' Command Array vector
            Dim vAnswer(POSITIVE_RESPONSE_ON_COMMAND.Length - 1) As Byte	' Answer Array vector		
            Dim vCompareGood() As Byte = POSITIVE_RESPONSE_ON_COMMAND ' Comparison Good Data
            Dim bGoodResponse As Boolean = False										                            ' Init TRUE/FALSE flag

            Select Case enHSBusMode
                Case USB2LOGICdrive.EnumUSB2LogicDriveHSBusMode.HANDSET
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveHSBusModeSend.HSBUS_HANDSET					    ' Status Affirmative			
                Case USB2LOGICdrive.EnumUSB2LogicDriveHSBusMode.POWERSUPPLY
                    vCommand = USB2LOGICdrive.SUSB2LogicDriveHSBusModeSend.HSBUS_POWERSUPPLY					    ' Status Affirmative			
                Case Else
                    Return New SCommunicationError(ECommunicationError.ECommandExceptionValue)
            End Select

            Try
                With oSerial
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                    .Write(vCommand, 0, vCommand.Length)
                End With

                If WaitForBytesReceived(vCompareGood.Length, oSerial) < 0 Then
                    Return New SCommunicationError(ECommunicationError.EUSB2LOGICdriveAnswerError)
                End If

                If oSerial.BytesToRead >= vCompareGood.Length Then
                    If oSerial.Read(vAnswer, 0, vAnswer.Length) >= vAnswer.Length Then
                        bGoodResponse = True
                        For i As Integer = 0 To vAnswer.Length - 1
                            If vAnswer(i) <> vCompareGood(i) Then
                                bGoodResponse = False
                            End If
                        Next

                        If bGoodResponse = True Then
                            sCommandError = New SCommunicationError(ECommunicationError.NONE)
                        Else
                            sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveSwitchHSBusError)
                        End If
                    Else
                        sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveSwitchHSBusError)
                    End If
                Else
                    sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveSwitchHSBusError)
                End If
            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "SwitchUSB2LOGICdriveHSBusMode()", -1)
                Return New SCommunicationError(ECommunicationError.ECommandExceptionPort, ex)
            End Try

            Return sCommandError
        End Function

        ''' <summary>
        ''' Builds a five-byte frame from the wake-up template, a 16-bit time in big-endian order
        ''' and a checksum, then expects a two-byte answer.
        ''' </summary>
        Public Shared Function SendSystemWakeUp(ByVal oSerial As IPortWrapper, ByVal iTime As Integer) As SCommunicationError
            Dim sCommandError As New SCommunicationError(ECommunicationError.NONE)
            Dim iBytesToRead As Integer = 2                       ' Bytes to read
            Dim vCommand() As Byte
            Dim vRecBuffer(iBytesToRead - 1) As Byte

            ' Clamps iTime to the range 100 to 65535 so it fits the two bytes written below; for
            ' example 50 becomes 100 and 70000 becomes 65535.
            If iTime < TIMEOUT_WRITE Then
                iTime = TIMEOUT_WRITE
            End If

            If iTime > 65535 Then
                iTime = 65535
            End If

            vCommand = CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE  ' Status AFFIRMATIVE					

            ' ReDim Preserve allocates a new five-element array and copies the two template bytes
            ' into it, so the shared template keeps its length and is not changed by the writes
            ' below.
            ReDim Preserve vCommand(4)

            ' BitConverter returns little-endian bytes, so index 1 is the high byte and goes
            ' first: iTime = 300 (0x012C) puts 0x01 in slot 2 and 0x2C in slot 3.
            vCommand(2) = BitConverter.GetBytes(iTime)(1)
            vCommand(3) = BitConverter.GetBytes(iTime)(0)

            ' Passes vCommand.Length - 1, which is 4, so the checksum slot itself is left out of
            ' the input; the result fills the last slot.
            Dim byCheckSum As Byte = ControlBoxXCP.CalculateCheckSum(vCommand, vCommand.Length - 1)

            vCommand(4) = byCheckSum

            Try
                With oSerial
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                    .Write(vCommand, 0, vCommand.Length)
                End With

                ' The answer is read only when at least two bytes arrived in time; otherwise
                ' EUSB2LOGICdriveAnswerError is returned without reading.
                If WaitForBytesReceived(iBytesToRead, oSerial) >= 0 Then

                    If oSerial.Read(vRecBuffer, 0, iBytesToRead) = iBytesToRead Then

                        ' Both received bytes must equal the stored wake-up answer for the result
                        ' to be NONE.
                        If vRecBuffer(0) = CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER(0) And vRecBuffer(1) = CMD_SYSTEM_WAKEUP_USB2LOGICDRIVE_ANSWER(1) Then
                            sCommandError = New SCommunicationError(ECommunicationError.NONE)
                        Else
                            sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveWakeUpError)
                        End If
                    Else
                        sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveWakeUpError)
                    End If
                Else
                    sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveAnswerError)
                End If
            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "SendSystemWakeUp()", -1)
                Return New SCommunicationError(ECommunicationError.ECommandExceptionPort, ex)
            End Try
            Return sCommandError
        End Function

        ''' <summary>
        ''' Extends the restart template by one checksum byte and expects the two-byte positive
        ''' response. A wrong or short reply is reported with EUSB2LOGICdriveWakeUpError, the same
        ''' code SendSystemWakeUp uses.
        ''' </summary>
        Public Shared Function SendRestartBroadcast(ByVal oSerial As IPortWrapper, ByVal enRestartBroadcast As EnumUSB2LogicDriveBroadcastRestartCMD) As SCommunicationError
            Dim sCommandError As SCommunicationError = New SCommunicationError(ECommunicationError.NONE)
            Dim vCommand() As Byte	                                    ' Command Array vector
            Dim iBytesToReceive As Integer = (POSITIVE_RESPONSE_ON_COMMAND.Length)
            Dim vAnswer(iBytesToReceive - 1) As Byte
            Dim byCheckSum As Byte

            Select Case enRestartBroadcast
                Case USB2LOGICdrive.EnumUSB2LogicDriveBroadcastRestartCMD.RESTART_ALL_MCDS
                    vCommand = USB2LOGICdrive.SYSTEMRESTARTBROADCAST					    ' Status Affirmative		
                Case Else
                    Return New SCommunicationError(ECommunicationError.ECommandExceptionValue)
            End Select

            ' As in SendSystemWakeUp, this produces a four-element copy, so SYSTEMRESTARTBROADCAST
            ' itself stays three bytes long.
            ReDim Preserve vCommand(3)

            ' Length - 1 is 3, covering the three template bytes; the checksum is stored in slot
            ' 3.
            byCheckSum = ControlBoxXCP.CalculateCheckSum(vCommand, vCommand.Length - 1)
            vCommand(3) = byCheckSum

            Try
                With oSerial
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                    .Write(vCommand, 0, vCommand.Length)
                End With

                If WaitForBytesReceived(iBytesToReceive, oSerial) >= 0 Then

                    If oSerial.Read(vAnswer, 0, iBytesToReceive) = iBytesToReceive Then

                        If vAnswer(0) = GarroVik.Communication.USB2LOGICdrive.POSITIVE_RESPONSE_ON_COMMAND(0) And vAnswer(1) = GarroVik.Communication.USB2LOGICdrive.POSITIVE_RESPONSE_ON_COMMAND(1) Then
                            sCommandError = New SCommunicationError(ECommunicationError.NONE)
                        Else
                            sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveWakeUpError)
                        End If
                    Else
                        sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveWakeUpError)
                    End If
                Else
                    sCommandError = New SCommunicationError(ECommunicationError.EUSB2LOGICdriveAnswerError)
                End If
            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "SendRestartBroadcast()", -1)
                Return New SCommunicationError(ECommunicationError.ECommandExceptionPort, ex)
            End Try

            Return sCommandError
        End Function

        ''' <summary>
        ''' Polls the port instead of blocking in Read, so callers can tell a timeout apart from a
        ''' short or wrong answer. It returns the elapsed milliseconds, or 0 with no sleep if enough
        ''' bytes were already queued, or -1 once TIMEOUT_READ has passed; callers in this class
        ''' only test for a negative value.
        ''' </summary>
        Friend Shared Function WaitForBytesReceived(ByVal iBytesToReceive As Integer, ByVal oSerial As IPortWrapper) As Long
            Dim lStartTime As Long

            ' DateTime ticks are 100 ns each, so dividing a tick difference by 10000 yields
            ' milliseconds.
            lStartTime = Now.Ticks
            While oSerial.BytesToRead < iBytesToReceive
                Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME_STATIC)

                ' Elapsed time is taken from the clock, not from a count of sleeps, because Sleep
                ' can last longer than 5 ms. For example, 20 sleeps totalling 102 ms give
                ' 1,020,000 ticks, or 102 ms, and -1 is returned. The check follows the sleep, so
                ' bytes that arrive during the final sleep are not seen.
                If (Now.Ticks - lStartTime) \ 10000 >= TIMEOUT_READ Then
                    Return -1
                End If
            End While

            ' Reached as soon as BytesToRead covers the requested count; the caller then reads and
            ' compares the reply itself.
            Return (Now.Ticks - lStartTime) \ 10000
        End Function

        End Class
    End Namespace
