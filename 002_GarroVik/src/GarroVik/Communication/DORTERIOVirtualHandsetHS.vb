' Emulates a serial handset: it opens a serial port at 115200 baud, 8 data bits, even parity,
' sends wake-up bursts and handset commands, and decodes the control unit's framed replies into a
' HandsetDisplay snapshot. Incoming bytes flow from OnDataReceived, which re-joins fragments held
' over from earlier reads, to ProcessReceivedData, which splits out XOR-checked frames, to
' CalculateHandsetDisplay, which updates the shared Display field and raises OnUpdateDisplay.
' WakeupControlUnit and OnDataReceived share the bControlBoxAwake flag across threads.
' SendWakeUpBurst and OnDataReceived lock the same SerialPortWrapper object, so a burst write
' never interleaves with frame processing. Connect must run before any send, because sends write
' straight to SerialPort.
Option Strict On
Option Explicit On

Imports GarroVik.Devices.LIN
Imports System.Threading.Thread
Imports System.ComponentModel

Namespace GarroVik.Communication

    <EditorBrowsable(EditorBrowsableState.Always)>
    Partial Public Class DORTERIOVirtualHandsetHS
        Inherits DORTERIOVirtualHandset

#Region "Constants and members"

        ''' <summary>
        ''' Prefix passed with every debug and trace message from this class, so its output can be
        ''' told apart from other communication classes.
        ''' </summary>
        Private Shared ReadOnly C_DEBUG_NAME As String = "LDPVIRTUALHANDSET"

        Private MAX_NUM_MOTOR_GROUPS As Integer = 10
        Private MAX_NUM_MEMO_POSITIONS As Integer = 6

#Region "Debugging"

        ''' <summary>
        ''' These overloads only add C_DEBUG_NAME before forwarding to the shared Communication
        ''' helpers. Callers in this file always pass level -1.
        ''' </summary>
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Call Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        ''' <summary>
        ''' Same forwarding as above, for the trace variants.
        ''' </summary>
        Private Shared Sub ShowTraceMessage(ByVal s As String)
            Call Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Call Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Call Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Backed by enDisplayDigits, default 3. CalculateDisplayedHeight clamps to four digits
        ''' only when this is exactly 4, and treats any other value as three digits.
        ''' </summary>
        Public Overrides Property DisplayDigits As Integer
            Get
                Return enDisplayDigits
            End Get

            Set(value As Integer)
                enDisplayDigits = value
            End Set
        End Property

        ''' <summary>
        ''' Always reports a serial-protocol handset.
        ''' </summary>
        Public Overrides ReadOnly Property ProtocolSerial As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region "Events"

        ''' <summary>
        ''' Raised from OnDataReceived while the SerialPortWrapper lock is held, on the thread that
        ''' delivers the port's DataReceived event. Handlers receive a copy of the Display
        ''' structure.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Always)>
        Public Event OnUpdateDisplay As OnUpdateDisplayDelegate

#End Region

#End Region

        ''' <summary>
        ''' VB runs field initializers after MyBase.New, so the SerialPort field already exists when
        ''' it is wrapped here.
        ''' </summary>
        Public Sub New()

            MyBase.New()
            Me.SerialPortWrapper = New SerialPortWrapper(SerialPort)


        End Sub


        ''' <summary>
        ''' Uses the caller's wrapper as the lock object and base-class wrapper. Connect, the sends
        ''' and OnDataReceived still use this instance's own SerialPort field.
        ''' </summary>
        Public Sub New(ByVal oSerialport As SerialPortWrapper)

            MyBase.New()
            Me.SerialPortWrapper = oSerialport

        End Sub


        ''' <summary>
        ''' WithEvents together with the Handles clause on OnDataReceived wires the DataReceived
        ''' event to this instance.
        ''' </summary>
        Friend WithEvents SerialPort As New System.IO.Ports.SerialPort

        ''' <summary>
        ''' Copied onto the port by InitSerialInterface, so changes take effect on the next Connect.
        ''' </summary>
        Private TimeoutRead As Integer = TIMEOUT_READ
        Private TimeoutWrite As Integer = TIMEOUT_WRITE

        ''' <summary>
        ''' Sets the port name, applies the line settings, subscribes to DataReceived and opens the
        ''' port. Any exception is returned as an SCommunicationError instead of being thrown.
        ''' </summary>
        Public Overrides Function Connect(ByVal ComPort As String) As SCommunicationError

            Try

                ' Refuses to reconfigure an open port; the caller must Disconnect first.
                If SerialPort.IsOpen Then Return New SCommunicationError(ECommunicationError.AlreadyConnected)
                SerialPort.PortName = ComPort
                ' Settings are applied before Open so the port opens with the right baud rate,
                ' parity and timeouts.
                Dim oResult As SCommunicationError = InitSerialInterface()
                If oResult.IsError Then
                    Return oResult
                End If
                ' Subscribed before Open so bytes arriving right after opening are not missed.
                AddHandler SerialPort.DataReceived, AddressOf OnDataReceived
                SerialPort.Open()

            Catch oEx As Exception
                Return New SCommunicationError(ECommunicationError.Exception, oEx)
            End Try

            Return New SCommunicationError(ECommunicationError.NoError)
        End Function

        ''' <summary>
        ''' Unsubscribes before closing so no DataReceived callback runs against a closed port. On
        ''' exception the port may still be open.
        ''' </summary>
        Public Overrides Function Disconnect() As SCommunicationError

            Try

                ' The same delegate Connect added is removed here, so repeated Connect/Disconnect
                ' pairs do not stack handlers.
                RemoveHandler SerialPort.DataReceived, AddressOf OnDataReceived
                SerialPort.Close()
            Catch oEx As Exception
                Return New SCommunicationError(ECommunicationError.Exception, oEx)
            End Try

            Return New SCommunicationError(ECommunicationError.NoError)
        End Function


        ''' <summary>
        ''' Clears the awake flag, sends one burst, then polls for up to 3000 ms. OnDataReceived
        ''' sets bControlBoxAwake on the serial thread when a base-control or display frame shows
        ''' the unit active. Returns NoError once the flag is seen, otherwise
        ''' CommunicationReceiveTimeout.
        ''' </summary>
        Public Function WakeupControlUnit(Optional ByVal bSendBurst As Boolean = False) As SCommunicationError

            ' Cleared first so an awake state left from earlier traffic cannot end the wait at
            ' once.
            bControlBoxAwake = False

            SendWakeUpBurst()

            Dim i As DateTime = Date.Now
            ' With the 200 ms sleep, this gives about 15 force-display requests before timing out.
            Do While (Date.Now - i).TotalMilliseconds < 3000
                If bControlBoxAwake Then
                    Return New SCommunicationError(ECommunicationError.NoError)
                End If
                ' Each request prompts the unit to send display frames, and their arrival is what
                ' sets the flag.
                Call SendForceDisplayUpdate()
                Sleep(200)
            Loop

            Return New SCommunicationError(ECommunicationError.CommunicationReceiveTimeout)


        End Function

        ''' <summary>
        ''' True only when the request was written without an exception; this does not wait for any
        ''' reply from the unit.
        ''' </summary>
        Public Function IsAlive() As Boolean
            Return Not SendForceDisplayUpdate.IsError
        End Function


        ''' <summary>
        ''' Sends a stop-movement command as the periodic traffic that keeps the unit awake; the
        ''' result of that send is passed back.
        ''' </summary>
        Public Function KeepControlBoxAwake() As SCommunicationError

            Return SendStopMovement()

        End Function

#Region "Private interface"


        ''' <summary>
        ''' Applies fixed line settings: 115200 baud, even parity, 8 data bits, one stop bit, DTR
        ''' off and the instance timeouts. Connect calls it only while the port is closed, so the
        ''' buffer discard runs only for other callers.
        ''' </summary>
        Private Function InitSerialInterface() As SCommunicationError

            Try

                With SerialPort
                    ' Discarding stale buffered bytes only applies to an open port; on a closed
                    ' port these calls would throw.
                    If .IsOpen Then
                        .DiscardOutBuffer()
                        .DiscardInBuffer()
                    End If
                    ' DTR is held low.
                    .DtrEnable = False

                    '' No Baudrate checks/client code for baudrate limit!
                    .BaudRate = 115200
                    ' Even parity with 8 data bits and one stop bit gives 11 bits on the line per
                    ' byte.
                    .Parity = System.IO.Ports.Parity.Even
                    .DataBits = 8
                    .StopBits = System.IO.Ports.StopBits.One

                    ' Writes and reads time out after these many milliseconds, and the exception
                    ' is returned by the send methods.
                    .ReadTimeout = Me.TimeoutRead
                    .WriteTimeout = Me.TimeoutWrite


                End With

            Catch oEx As Exception
                ShowVerboseDebugMessage(oEx, "InitSerialInterface()", -1)
                Return New SCommunicationError(ECommunicationError.Exception, oEx)
            End Try

            Return New SCommunicationError(ECommunicationError.NoError)

        End Function

        ''' <summary>
        ''' Writes the whole frame, then sleeps PAUSE_AFTER_SENT_COMMAND so back-to-back commands
        ''' from the base class stay spaced apart. This path does not take the SerialPortWrapper
        ''' lock.
        ''' </summary>
        Protected Overrides Function SendHandsetCommand(ByVal aDataToSend() As Byte) As SCommunicationError

            Try

                SerialPort.Write(aDataToSend, 0, aDataToSend.Length)
                ' The pause blocks the calling thread even when the write succeeded.
                Sleep(PAUSE_AFTER_SENT_COMMAND)

            Catch e As Exception
                Return New SCommunicationError(ECommunicationError.Exception, e)
            End Try

            Return New SCommunicationError(ECommunicationError.NoError)

        End Function

        ''' <summary>
        ''' Sends a burst made of one fixed telegram repeated enough times to fill about
        ''' BURST_DURATION milliseconds at the current baud rate. WakeupControlUnit ignores the
        ''' returned status.
        ''' </summary>
        Private Function SendWakeUpBurst() As SCommunicationError

            Dim fBaudRate As Integer = SerialPort.BaudRate
            Dim iBurstDuration As Integer = BURST_DURATION
            ' The fixed telegram is sent as given; its bytes are not built here.
            Dim aHSBurstTelegram As Byte() = New Byte() {&H92, &H3, &H91, &H93, &H4, &H0, &H97}
            Dim iTelegramLen As Integer = aHSBurstTelegram.Length
            Dim aWakeUpBurstData As Byte() = New Byte() {}
            Try

                ' Locks the same object as OnDataReceived, so received frames are not processed
                ' while the burst is written.
                SyncLock Me.SerialPortWrapper
                    ' Counts about 10 bits per byte: baud/1000 bits per ms, times duration,
                    ' divided by 10 gives bytes, divided by telegram length gives telegrams,
                    ' rounded up. For example, with 115200 baud and a duration of 10 ms: 115.2 ×
                    ' 10 / 10 = 115.2 bytes, / 7 = 16.46, rounded up to 17 telegrams, or 119
                    ' bytes.
                    Dim iNumTelegramsInBurst As Integer = CInt(Math.Ceiling(Math.Abs((fBaudRate / 1000 * iBurstDuration / 10) / iTelegramLen))) 'Limit to 10% accuracy, a handset's baudrate can deviate about 3% because of the MSP340-Uart-Module used.
                    ' A zero or negative burst duration gives no telegrams, so nothing is written
                    ' and NoError is still returned.
                    If iNumTelegramsInBurst > 0 Then
                        Dim aData(iNumTelegramsInBurst * iTelegramLen - 1) As Byte
                        For i As Integer = 0 To iNumTelegramsInBurst - 1
                            Array.Copy(aHSBurstTelegram, 0, aData, i * iTelegramLen, iTelegramLen)
                        Next
                        aWakeUpBurstData = aData
                        SerialPort.Write(aWakeUpBurstData, 0, aWakeUpBurstData.Length)
                    End If
                End SyncLock

            Catch e As Exception
                Return New SCommunicationError(ECommunicationError.Exception, e)
            End Try

            Return New SCommunicationError(ECommunicationError.NoError)

        End Function

        ''' <summary>
        ''' Scans a buffer for frames and returns each frame that passes its XOR check as its own
        ''' array in ReceivedCommands. The returned status carries the frame count. Bytes that are
        ''' not part of a valid frame are skipped.
        ''' </summary>
        Private Function ProcessReceivedData(ByVal aData As Byte(), ByRef ReceivedCommands As List(Of Byte())) As SCommunicationError

            ' The list is always replaced, so the caller's list is never appended to and is empty
            ' on the early return.
            ReceivedCommands = New List(Of Byte())

            ' No frame fits in fewer than five bytes, so short buffers give a receive error with
            ' an empty list.
            If aData.Length < 5 Then Return New SCommunicationError(ECommunicationError.CommunicationReceiveError)

            For i As Integer = 0 To aData.Length - 1

                Dim bNib0 As Byte = CByte(aData(i) >> 4)
                Dim bNib1 As Byte = CByte(aData(i) And &HF)
                ' A frame starts with a byte whose high nibble is 9 and low nibble is 4 to 6; that
                ' low nibble is the offset of the checksum byte from the frame start.
                If bNib0 = &H9 And bNib1 >= 4 And bNib1 <= 6 Then

                    If aData.Length - 1 >= i + 1 Then
                        ' A second byte of &H80 makes the checksum come one byte earlier. For
                        ' example, &H95 &H80 puts the checksum at offset 4, giving a 5-byte frame.
                        If aData(i + 1) = &H80 Then
                            bNib1 = CByte(bNib1 - 1)
                        End If
                    End If

                    'CHECKSUM: Calculate and compare (XOR).
                    If i + bNib1 < aData.Length Then
                        ' The checksum is the XOR of every byte from the header up to, but not
                        ' including, the checksum. For &H95 that is bytes i..i+4, compared with
                        ' byte i+5.
                        Dim bReceivedCRC As Byte = aData(i + bNib1)
                        Dim bCalculatedCRC As Byte = 0
                        ' Unlike CalculateCRC8Checksum, frames are checked with this plain XOR.
                        For iIndex As Integer = i To i + bNib1 - 1
                            bCalculatedCRC = CByte(bCalculatedCRC Xor aData(iIndex))
                        Next
                        If bCalculatedCRC = bReceivedCRC Then

                            ' bNib1 + 1 elements: header through checksum inclusive.
                            Dim aCommand(bNib1) As Byte
                            Array.Copy(aData, i, aCommand, 0, bNib1 + 1)

                            ReceivedCommands.Add(aCommand)
                            ' Skips the frame body; the For loop's own increment then moves past
                            ' the checksum byte. On a checksum mismatch the scan resumes at the
                            ' very next byte.
                            i = CInt(i + bNib1)

                        End If
                    End If

                End If

            Next i


            ' The frame count travels in the status so callers can check it without the list.
            Return New SCommunicationError(ECommunicationError.NoError, ReceivedCommands.Count)

        End Function

        ''' <summary>
        ''' Applies each frame to Display in list order, so a later frame overrides an earlier one.
        ''' It then rebuilds DisplayText from RawDisplayText by inserting "." after each digit whose
        ''' decimal-point flag is set. It always returns NoError.
        ''' </summary>
        Private Function CalculateHandsetDisplay(ByVal ReceivedCommands As List(Of Byte()), ByRef Display As HandsetDisplay) As SCommunicationError

            For Each aCommand As Byte() In ReceivedCommands

                ' The original length nibble from the header; it is not reduced for the &H80
                ' variant. That variant has &H80 as its second byte, which no case below matches,
                ' so such frames change nothing.
                Dim bLength As Byte = CByte(aCommand(0) And &HF)
                ' The second byte selects the command; unmatched values are ignored.
                Select Case aCommand(1)

                    ' &H13 and &H14 are recognised but deliberately leave Display unchanged.
                    Case &H13

                    Case &H14

                    Case &H1

                        ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD Control_ID", -1)

                    Case &H10

                        ' Height is big-endian in bytes 2 and 3: &H04 &HD2 gives 4 × 256 + 210 =
                        ' 1234.
                        ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD height = " & ((CInt(aCommand(2)) << 8) + aCommand(3)), -1)
                        Display.Height = (CInt(aCommand(2)) << 8) + aCommand(3)
                        ' The height text replaces any segment text, clamped to the configured
                        ' digit count; a short value such as 42 stays "42" and takes the
                        ' two-character formatting path below.
                        Display.RawDisplayText = CalculateDisplayedHeight(Display.Height)

                    Case &H11

                        ' The header's length nibble picks the format: 5 means three segment bytes
                        ' at offsets 2 to 4, and 6 means four at offsets 2 to 5.
                        If bLength = 5 Then

                            ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD show seg 3-dig", -1)
                            Dim sRaw As String = DecodeDigit(aCommand(2)) & DecodeDigit(aCommand(3)) & DecodeDigit(aCommand(4))
                            Display.RawDisplayText = PostProcessHandsetDisplay(sRaw)
                            ' Bit 7 of each segment byte is that digit's decimal point;
                            ' DecodeDigit masks it off. Offset 2 is the hundreds digit in this
                            ' format.
                            Display.DecimalPoint100 = (aCommand(2) And &H80) <> 0
                            Display.DecimalPoint10 = (aCommand(3) And &H80) <> 0
                            Display.DecimalPoint1 = (aCommand(4) And &H80) <> 0
                            Display.DecimalPoint1000 = False
                            If Display.DecimalPoint1 Then
                                ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD show seg 3-dig -> FAIL", -1)
                            End If

                        ElseIf bLength = 6 Then

                            ' Four-digit form: offset 2 is the thousands digit and offset 5 the
                            ' ones digit.
                            ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD show seg 4-dig", -1)
                            Dim sRaw As String = DecodeDigit(aCommand(2)) & DecodeDigit(aCommand(3)) & DecodeDigit(aCommand(4)) & DecodeDigit(aCommand(5))
                            Display.RawDisplayText = PostProcessHandsetDisplay(sRaw)
                            Display.DecimalPoint1000 = (aCommand(2) And &H80) <> 0
                            Display.DecimalPoint100 = (aCommand(3) And &H80) <> 0
                            Display.DecimalPoint10 = (aCommand(4) And &H80) <> 0
                            Display.DecimalPoint1 = (aCommand(5) And &H80) <> 0

                        End If

                    Case &H12

                        Dim bSubCmd As Byte = aCommand(2)
                        ' Sub-command 0 sets all symbols and decimal points together; sub-commands
                        ' 1 to 3 set individual symbol bits; 4 only logs.
                        Select Case bSubCmd
                            Case 0

                                ' Payload bytes 0,0 clear everything and 1,0 light everything; any
                                ' other pair in sub-command 0 leaves Display unchanged.
                                If aCommand(3) = 0 And aCommand(4) = 0 Then

                                    ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD show sym - ALL OFF", -1)
                                    Display.HandsetSymbols = DORTERIOVirtualHandsetHS.HandsetSymbols.None
                                    Display.DecimalPoint1 = False
                                    Display.DecimalPoint10 = False
                                    Display.DecimalPoint100 = False
                                    Display.DecimalPoint1000 = False

                                ElseIf aCommand(3) = 1 And aCommand(4) = 0 Then

                                    ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD show sym - ALL ON", -1)
                                    ' Sorting the enum values finds the largest flag no matter how
                                    ' the members are declared.
                                    Dim i As Integer() = CType([Enum].GetValues(GetType(DORTERIOVirtualHandsetHS.HandsetSymbols)), Integer())
                                    Array.Sort(i)
                                    Dim highestValue As Integer = i(i.Length - 1)
                                    ' Doubling the largest flag and subtracting one sets it and
                                    ' every lower bit. For example, a top flag of &H100 gives
                                    ' &H1FF.
                                    highestValue = (highestValue << 1) - 1
                                    Display.HandsetSymbols = CType(highestValue, DORTERIOVirtualHandsetHS.HandsetSymbols)
                                    Display.DecimalPoint1 = True
                                    Display.DecimalPoint10 = True
                                    Display.DecimalPoint100 = True
                                    Display.DecimalPoint1000 = True

                                End If

                            Case 1

                                ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD show sym - HSCW part 1", -1)
                                ' Each line sets or clears one flag from one payload bit, so every
                                ' flag covered by this sub-command is overwritten. Flags it does
                                ' not cover keep their earlier state.
                                Display.HandsetSymbols = (If((aCommand(3) And &H1) <> 0, Display.HandsetSymbols Or HandsetSymbols.ManControlled, Display.HandsetSymbols And Not HandsetSymbols.ManControlled))
                                Display.HandsetSymbols = (If((aCommand(3) And &H2) <> 0, Display.HandsetSymbols Or HandsetSymbols.ProgrammingMode, Display.HandsetSymbols And Not HandsetSymbols.ProgrammingMode))
                                Display.HandsetSymbols = (If((aCommand(3) And &H4) <> 0, Display.HandsetSymbols Or HandsetSymbols.PositioningCalibration, Display.HandsetSymbols And Not HandsetSymbols.PositioningCalibration))
                                Display.HandsetSymbols = (If((aCommand(3) And &H8) <> 0, Display.HandsetSymbols Or HandsetSymbols.UpperLimitPosition, Display.HandsetSymbols And Not HandsetSymbols.UpperLimitPosition))
                                Display.HandsetSymbols = (If((aCommand(3) And &H10) <> 0, Display.HandsetSymbols Or HandsetSymbols.LowerLimitPosition, Display.HandsetSymbols And Not HandsetSymbols.LowerLimitPosition))
                                Display.HandsetSymbols = (If((aCommand(3) And &H20) <> 0, Display.HandsetSymbols Or HandsetSymbols.UnknownPosition, Display.HandsetSymbols And Not HandsetSymbols.UnknownPosition))
                                Display.HandsetSymbols = (If((aCommand(3) And &H40) <> 0, Display.HandsetSymbols Or HandsetSymbols.HeightLimitOverrideSymbol, Display.HandsetSymbols And Not HandsetSymbols.HeightLimitOverrideSymbol))
                                Display.HandsetSymbols = (If((aCommand(3) And &H80) <> 0, Display.HandsetSymbols Or HandsetSymbols.ForeLongitudinalMotorTilt, Display.HandsetSymbols And Not HandsetSymbols.ForeLongitudinalMotorTilt))
                                Display.HandsetSymbols = (If((aCommand(4) And &H1) <> 0, Display.HandsetSymbols Or HandsetSymbols.DecimalPoint, Display.HandsetSymbols And Not HandsetSymbols.DecimalPoint))
                                Display.HandsetSymbols = (If((aCommand(4) And &H2) <> 0, Display.HandsetSymbols Or HandsetSymbols.RailTilt, Display.HandsetSymbols And Not HandsetSymbols.RailTilt))
                                Display.HandsetSymbols = (If((aCommand(4) And &H4) <> 0, Display.HandsetSymbols Or HandsetSymbols.SurgeManControlled, Display.HandsetSymbols And Not HandsetSymbols.SurgeManControlled))
                                Display.HandsetSymbols = (If((aCommand(4) And &H8) <> 0, Display.HandsetSymbols Or HandsetSymbols.SurgeTimerControlled, Display.HandsetSymbols And Not HandsetSymbols.SurgeTimerControlled))
                                Display.HandsetSymbols = (If((aCommand(4) And &H10) <> 0, Display.HandsetSymbols Or HandsetSymbols.SurgeSpeedControlled, Display.HandsetSymbols And Not HandsetSymbols.SurgeSpeedControlled))
                                ' The generic DecimalPoint symbol drives the tens decimal point,
                                ' so "123" with this bit set is shown as "12.3".
                                Display.DecimalPoint10 = ((Display.HandsetSymbols And HandsetSymbols.DecimalPoint) <> 0)
                            Case 2
                                ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD show sym - HSCW part 2", -1)
                                ' This layout maps the same bit positions to different flags than
                                ' sub-command 3 does; for example, bit 0 here is MemoPosition,
                                ' while in sub-command 3 it is MotorGroup.
                                Display.HandsetSymbols = (If((aCommand(3) And &H1) <> 0, Display.HandsetSymbols Or HandsetSymbols.MemoPosition, Display.HandsetSymbols And Not HandsetSymbols.MemoPosition))
                                Display.HandsetSymbols = (If((aCommand(3) And &H2) <> 0, Display.HandsetSymbols Or HandsetSymbols.Config, Display.HandsetSymbols And Not HandsetSymbols.Config))
                                Display.HandsetSymbols = (If((aCommand(3) And &H4) <> 0, Display.HandsetSymbols Or HandsetSymbols.Zone, Display.HandsetSymbols And Not HandsetSymbols.Zone))
                                Display.HandsetSymbols = (If((aCommand(3) And &H8) <> 0, Display.HandsetSymbols Or HandsetSymbols.MotorGroup, Display.HandsetSymbols And Not HandsetSymbols.MotorGroup))
                                Display.HandsetSymbols = (If((aCommand(3) And &H10) <> 0, Display.HandsetSymbols Or HandsetSymbols.ConfigDefault, Display.HandsetSymbols And Not HandsetSymbols.ConfigDefault))
                                Display.HandsetSymbols = (If((aCommand(3) And &H20) <> 0, Display.HandsetSymbols Or HandsetSymbols.ConfigAdded, Display.HandsetSymbols And Not HandsetSymbols.ConfigAdded))
                                Display.HandsetSymbols = (If((aCommand(3) And &H40) <> 0, Display.HandsetSymbols Or HandsetSymbols.TeleskopNegativeDirection, Display.HandsetSymbols And Not HandsetSymbols.TeleskopNegativeDirection))
                                Display.HandsetSymbols = (If((aCommand(4) And &H1) <> 0, Display.HandsetSymbols Or HandsetSymbols.ConfigKiste, Display.HandsetSymbols And Not HandsetSymbols.ConfigKiste))
                                Display.HandsetSymbols = (If((aCommand(4) And &H2) <> 0, Display.HandsetSymbols Or HandsetSymbols.TeleskopPositiveDirection, Display.HandsetSymbols And Not HandsetSymbols.TeleskopPositiveDirection))
                            Case 3

                                ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD show sym - DORTERIO part 1", -1)
                                ' A different bit-to-flag layout from sub-commands 1 and 2;
                                ' MemoPosition and MotorGroup trade places relative to sub-command
                                ' 2.
                                Display.HandsetSymbols = (If((aCommand(3) And &H1) <> 0, Display.HandsetSymbols Or HandsetSymbols.MotorGroup, Display.HandsetSymbols And Not HandsetSymbols.MotorGroup))
                                Display.HandsetSymbols = (If((aCommand(3) And &H2) <> 0, Display.HandsetSymbols Or HandsetSymbols.MemoPosition, Display.HandsetSymbols And Not HandsetSymbols.MemoPosition))
                                Display.HandsetSymbols = (If((aCommand(3) And &H4) <> 0, Display.HandsetSymbols Or HandsetSymbols.ConfigDefault, Display.HandsetSymbols And Not HandsetSymbols.ConfigDefault))
                                Display.HandsetSymbols = (If((aCommand(3) And &H8) <> 0, Display.HandsetSymbols Or HandsetSymbols.ConfigTeleskop, Display.HandsetSymbols And Not HandsetSymbols.ConfigTeleskop))
                                Display.HandsetSymbols = (If((aCommand(3) And &H10) <> 0, Display.HandsetSymbols Or HandsetSymbols.TeleskopNegativeDirection, Display.HandsetSymbols And Not HandsetSymbols.TeleskopNegativeDirection))
                                Display.HandsetSymbols = (If((aCommand(3) And &H20) <> 0, Display.HandsetSymbols Or HandsetSymbols.TeleskopPositiveDirection, Display.HandsetSymbols And Not HandsetSymbols.TeleskopPositiveDirection))
                                Display.HandsetSymbols = (If((aCommand(4) And &H1) <> 0, Display.HandsetSymbols Or HandsetSymbols.DecimalPoint, Display.HandsetSymbols And Not HandsetSymbols.DecimalPoint))
                                ' Same rule as sub-command 1: the DecimalPoint symbol drives the
                                ' tens decimal point.
                                Display.DecimalPoint10 = ((Display.HandsetSymbols And HandsetSymbols.DecimalPoint) <> 0)
                            ' Recognised but only logged; no symbols change.
                            Case 4
                                ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD show sym - DORTERIO part 2", -1)
                        End Select

                    Case &H15

                        ' Base control: payload byte 3 holds bit 0 for display updates enabled,
                        ' bit 1 for backlight and bit 2 for sleeping.
                        ShowVerboseDebugMessage("CalculateHandsetDisplay(): CMD base ctrl", -1)
                        Dim bValue As Byte = aCommand(3)
                        ' Enabling updates marks the unit awake, which ends the WakeupControlUnit
                        ' wait.
                        Display.DisplayUpdateEnabled = (bValue And &H1) <> 0
                        If Display.DisplayUpdateEnabled Then
                            Display.IsSleeping = False
                            bControlBoxAwake = True
                        End If
                        Display.IsBacklightOn = (bValue And &H2) <> 0
                        ' Assigned after the line above clears it, so bit 2 decides the final
                        ' sleep state even when updates are enabled.
                        Display.IsSleeping = (bValue And &H4) <> 0
                        ' An all-zero byte or the sleep bit blanks the display and clears the
                        ' awake flag. The digits are blanked so a sleeping unit shows nothing.
                        If bValue = 0 Or Display.IsSleeping Then
                            Display.IsBlinking = False
                            bControlBoxAwake = False

                            '' 7-Segment Label no longer contains information. It is still readable in this variable, but has to be blanked out.
                            Display.HandsetSymbols = DORTERIOVirtualHandsetHS.HandsetSymbols.None
                            Display.RawDisplayText = ""
                            Display.DecimalPoint1 = False
                            Display.DecimalPoint10 = False
                            Display.DecimalPoint100 = False
                            Display.DecimalPoint1000 = False
                        End If

                End Select

            Next

            ' Decimal points are assigned from the right: the last character always uses
            ' DecimalPoint1, so a two-character text such as "42" uses only the tens and ones
            ' flags.
            If Display.RawDisplayText.Length = 2 Then
                Dim s As String = ""
                s = s & Display.RawDisplayText.Chars(0) & If(Display.DecimalPoint10, ".", "")
                s = s & Display.RawDisplayText.Chars(1) & If(Display.DecimalPoint1, ".", "")
                Display.DisplayText = s
            ElseIf Display.RawDisplayText.Length = 3 Then
                Dim s As String = ""
                s = s & Display.RawDisplayText.Chars(0) & If(Display.DecimalPoint100, ".", "")
                s = s & Display.RawDisplayText.Chars(1) & If(Display.DecimalPoint10, ".", "")
                s = s & Display.RawDisplayText.Chars(2) & If(Display.DecimalPoint1, ".", "")
                Display.DisplayText = s
            ElseIf Display.RawDisplayText.Length = 4 Then
                Dim s As String = ""
                s = s & Display.RawDisplayText.Chars(0) & If(Display.DecimalPoint1000, ".", "")
                s = s & Display.RawDisplayText.Chars(1) & If(Display.DecimalPoint100, ".", "")
                s = s & Display.RawDisplayText.Chars(2) & If(Display.DecimalPoint10, ".", "")
                s = s & Display.RawDisplayText.Chars(3) & If(Display.DecimalPoint1, ".", "")
                Display.DisplayText = s
            Else
                ' Empty text and texts of other lengths are copied without decimal points.
                Display.DisplayText = Display.RawDisplayText
            End If

            ShowVerboseDebugMessage("CalculateHandsetDisplay(): HS: '" & Display.DisplayText & "'", -1)

            Return New SCommunicationError(ECommunicationError.NoError, 0)

        End Function

        ''' <summary>
        ''' Table-driven CRC-8 computed one nibble at a time: the CRC starts at &amp;HFF, and each
        ''' byte updates it twice, first with its high nibble and then with its low nibble. It
        ''' covers Length bytes from StartIndex.
        ''' </summary>
        Private Function CalculateCRC8Checksum(ByVal aData As Byte(), ByVal StartIndex As Integer, ByVal Length As Integer) As Byte

            Dim crc As Byte = &HFF
            For i As Integer = StartIndex To StartIndex + Length - 1
                Dim b As Byte = aData(i)
                ' Shifting right by 4 leaves only the top nibble of (crc Xor b), a value from 0 to
                ' 15, which indexes the 16-entry table. The CRC's low nibble moves to the top for
                ' the next step.
                crc = CByte(LookupTableCRC8((crc Xor b) >> 4) Xor (crc << 4))
                ' Moves the low nibble into the high position, so the second step processes it the
                ' same way as the first.
                b = CByte(b << 4)
                crc = CByte(LookupTableCRC8((crc Xor b) >> 4) Xor (crc << 4))
            Next

            Return crc

        End Function

        ''' <summary>
        ''' Sixteen entries, one per nibble value, used by CalculateCRC8Checksum.
        ''' </summary>
        Private LookupTableCRC8 As Byte() = New Byte() {&H0, &H8D, &H97, &H1A, &HA3, &H2E, &H34,
                                                        &HB9, &HCB, &H46, &H5C, &HD1, &H68, &HE5,
                                                        &HFF, &H72}

#Region "New DORTERIO-HS Digit decoder"

        ''' <summary>
        ''' Maps a seven-segment bit pattern to the character it shows. Because 5/S and 0/O share a
        ''' pattern, PostProcessHandsetDisplay fixes those cases in context.
        ''' </summary>
        Private Function DecodeDigit(ByVal SegmentData As Byte) As String

            ' Bit 7 carries the decimal point, which CalculateHandsetDisplay reads separately, so
            ' it is masked off here; &HBF decodes as "0".
            Select Case SegmentData And &H7F

                Case &H0

                    Return " "

                Case &H40

                    Return "-"

                Case &H3F

                    Return "0"

                Case &H6

                    Return "1"

                Case &H5B

                    Return "2"

                Case &H4F

                    Return "3"

                Case &H66

                    Return "4"

                Case &H6D

                    Return "5"

                Case &H7D

                    Return "6"

                Case &H7

                    Return "7"

                Case &H7F

                    Return "8"

                Case &H6F

                    Return "9"

                Case &H7C

                    Return "b"

                Case &H74

                    Return "h"

                Case &H54

                    Return "n"

                Case &H5C

                    Return "o"

                Case &H50

                    Return "r"

                Case &H78

                    Return "t"

                Case &H77

                    Return "A"

                Case &H39

                    Return "C"

                Case &H79

                    Return "E"

                Case &H71

                    Return "F"

                Case &H76

                    Return "H"

                Case &H38

                    Return "L"

                Case Else
                    ' Unknown patterns become "?". If no character in the result is alphanumeric
                    ' or "-", PostProcessHandsetDisplay clears the whole text.
                    Return "?"

            End Select

        End Function

        ''' <summary>
        ''' Applies word-level fixes where a "5" or "0" pattern means S or O, such as "5  3" to "S
        ''' 3", "0FF" to "OFF" and "L0C" to "LOC". Otherwise it clears any text that has no letter,
        ''' digit or hyphen. An exception yields "???".
        ''' </summary>
        Private Function PostProcessHandsetDisplay(ByVal DisplayText As String) As String

            Try

                ' Exact matches are checked before the prefix tests; with three or four
                ' characters, "5 -" and "5  -" do not start with "5 " followed by a digit.
                If DisplayText = "5  -" Then
                    DisplayText = "S  -"
                ElseIf DisplayText = "5 -" Then
                    DisplayText = "S -"
                ElseIf DisplayText.StartsWith("5  0") Or _
                    DisplayText.StartsWith("5  1") Or _
                    DisplayText.StartsWith("5  2") Or _
                    DisplayText.StartsWith("5  3") Or _
                    DisplayText.StartsWith("5  4") Or _
                    DisplayText.StartsWith("5  5") Or _
                    DisplayText.StartsWith("5  6") Or _
                    DisplayText.StartsWith("5  7") Or _
                    DisplayText.StartsWith("5  8") Or _
                    DisplayText.StartsWith("5  9") Then
                    ' Keeps only the fourth character, so anything after it is dropped: "5  42"
                    ' becomes "S  4".
                    DisplayText = "S  " & DisplayText.Substring(3, 1)
                ElseIf DisplayText.StartsWith("5 0") Or _
                    DisplayText.StartsWith("5 1") Or _
                    DisplayText.StartsWith("5 2") Or _
                    DisplayText.StartsWith("5 3") Or _
                    DisplayText.StartsWith("5 4") Or _
                    DisplayText.StartsWith("5 5") Or _
                    DisplayText.StartsWith("5 6") Or _
                    DisplayText.StartsWith("5 7") Or _
                    DisplayText.StartsWith("5 8") Or _
                    DisplayText.StartsWith("5 9") Then
                    ' The three-character version: keeps the third character after "S ".
                    DisplayText = "S " & DisplayText.Substring(2, 1)
                ElseIf DisplayText = "re5" Then
                    DisplayText = "reS"
                ElseIf DisplayText = "0FF" Then
                    DisplayText = "OFF"
                ElseIf DisplayText = "L0C" Then
                    DisplayText = "LOC"
                ElseIf DisplayText = "    " Then
                    ' All-blank three- and four-character texts are listed explicitly so they stay
                    ' blank; otherwise the fallback below would turn them into "".
                    DisplayText = "    "
                ElseIf DisplayText = "   " Then
                    DisplayText = "   "
                Else
                    ' Fallback: keep the text if any character is A–Z, a–z, 0–9 or "-"; otherwise
                    ' return "". For example, "? ?" becomes "".
                    Dim bShowDisplay As Boolean = False
                    For Each c As Char In DisplayText
                        If (Asc(c) >= &H41 AndAlso Asc(c) <= &H5A) Or (Asc(c) >= &H61 AndAlso Asc(c) <= &H7A) Or (Asc(c) >= &H30 AndAlso Asc(c) <= &H39) Or (Asc(c) = &H2D) Then
                            bShowDisplay = True
                            Exit For
                        End If
                    Next
                    If Not bShowDisplay Then
                        DisplayText = ""
                    End If
                End If

            Catch ex As Exception
                ' The text can only be replaced, not lost: any failure yields a visible
                ' placeholder.
                DisplayText = "???"
            End Try

            Return DisplayText

        End Function

#End Region

        ''' <summary>
        ''' Turns a raw height into display text limited to DisplayDigits (4, or 3 otherwise).
        ''' Overflow saturates at all nines, and negatives show as a right-aligned "0". In-range
        ''' values are not padded: 7 becomes "7".
        ''' </summary>
        Private Function CalculateDisplayedHeight(ByVal Height As Integer) As String

            If DisplayDigits = 4 Then

                ' A height from a frame is at most 65535, so with four digits, for example, 12345
                ' shows as "9999".
                If Height > 9999 Then
                    Return "9999"
                ElseIf Height < 0 Then
                    Return "   0"
                Else
                    Return Height.ToString("0", Globalization.CultureInfo.InvariantCulture)
                End If
            Else
                If Height > 999 Then
                    Return "999"
                ElseIf Height < 0 Then
                    Return "  0"
                Else
                    Return Height.ToString("0", Globalization.CultureInfo.InvariantCulture)
                End If

            End If

        End Function

        ''' <summary>
        ''' Set by OnDataReceived and CalculateHandsetDisplay on the serial event thread and read by
        ''' WakeupControlUnit's polling loop on the caller's thread.
        ''' </summary>
        Private bControlBoxAwake As Boolean = False

        Private bLock As Boolean = False
        ''' <summary>
        ''' Reads every available byte, prepends any fragment saved from the previous call, and
        ''' drops bytes before the first valid frame. It keeps a trailing partial frame for next
        ''' time, parses the rest into frames, updates Display and raises OnUpdateDisplay.
        ''' Everything runs under the SerialPortWrapper lock shared with SendWakeUpBurst.
        ''' </summary>
        Private Sub OnDataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort.DataReceived

            ' Guards the saved fragment and Display against overlapping event callbacks and burst
            ' writes.
            SyncLock (SerialPortWrapper)

                Dim iNumBytesToRead As Integer = 0
                Dim aDataReceived As Byte()

                ' Static, so the unfinished tail survives between DataReceived callbacks for this
                ' instance.
                Static aDataIncomplete As Byte() = New Byte() {}
                Dim aDataTail As Byte() = New Byte() {}
                Dim bIncompleteTelegram As Boolean = False
                Dim iCommandStart As Integer = -1

                ' The port can close between the event firing and this point; the handler then
                ' returns quietly.
                If SerialPort.IsOpen Then
                    iNumBytesToRead = CInt(SerialPort.BytesToRead)
                Else
                    Exit Sub
                End If

                ' A zero count can occur when another callback already drained the buffer; nothing
                ' is done then.
                If iNumBytesToRead > 0 Then

                    ReDim aDataReceived(iNumBytesToRead - 1)
                    SerialPort.Read(aDataReceived, 0, iNumBytesToRead)

                    ' Joins old and new bytes in arrival order so a frame split across reads can
                    ' be checked whole.
                    If aDataIncomplete.Length > 0 Then
                        Dim aDataAll As Byte()
                        ReDim aDataAll(aDataReceived.Length + aDataIncomplete.Length - 1)
                        Array.Copy(aDataIncomplete, 0, aDataAll, 0, aDataIncomplete.Length)
                        Array.Copy(aDataReceived, 0, aDataAll, aDataIncomplete.Length, aDataReceived.Length)
                        ' The fragment is consumed here and is set again below only if a new tail
                        ' remains.
                        aDataIncomplete = New Byte() {}
                        aDataReceived = aDataAll
                    End If

                    '' Is there incomplete or old data => Delete or store it.
                    For i As Integer = 0 To aDataReceived.Length - 1

                        Dim bNib0 As Byte = CByte(aDataReceived(i) >> 4)
                        Dim bNib1 As Byte = CByte(aDataReceived(i) And &HF)
                        ' Fewer than five bytes cannot hold a frame, so the whole buffer is kept
                        ' as the tail and nothing is parsed on this pass.
                        If aDataReceived.Length >= 5 Then
                            ' Uses the same header and &H80 rule as ProcessReceivedData, to work
                            ' out where this frame's checksum should be.
                            If bNib0 = &H9 And bNib1 >= 4 And bNib1 <= 6 Then

                                If i + 1 < aDataReceived.Length AndAlso aDataReceived(i + 1) = &H80 Then
                                    bNib1 = CByte(bNib1 - 1)
                                End If

                                '' CHECKSUM: Calculate and compare (XOR).
                                If i + bNib1 < aDataReceived.Length Then

                                    ' When the checksum lies within the buffer, the frame is
                                    ' complete and can be verified now.
                                    Dim bReceivedCRC As Byte = aDataReceived(i + bNib1)
                                    Dim bCalculatedCRC As Byte = 0
                                    For iIndex As Integer = i To i + bNib1 - 1
                                        bCalculatedCRC = CByte(bCalculatedCRC Xor aDataReceived(iIndex))
                                    Next

                                    ' A match both marks the first valid frame and skips its body.
                                    If bCalculatedCRC = bReceivedCRC Then

                                        '' OK, valid command. Save beginning of command.

                                        If iCommandStart = -1 Then
                                            ' Only the first valid frame counts; everything before
                                            ' it is trimmed below.
                                            iCommandStart = i
                                        End If

                                        '' Advance index to the next command.
                                        i = CInt(i + bNib1)
                                    Else

                                        '' Checksum failed. Delete first telegram byte, find next possible location.
                                        Dim aNewBuffer(aDataReceived.Length - bNib1 - 1 - 1) As Byte
                                        ' On a mismatch, the bNib1 + 1 bytes starting at i are cut
                                        ' out, the bytes before i are kept and scanning stops.
                                        ' ProcessReceivedData rescans the shortened buffer. For
                                        ' example, with &H95 at i = 2 in a 12-byte buffer, bytes
                                        ' 2..7 are removed, leaving 6.
                                        Array.Copy(aDataReceived, 0, aNewBuffer, 0, i) '' Copy already checked bytes
                                        Array.Copy(aDataReceived, i + bNib1 + 1, aNewBuffer, i, aDataReceived.Length - i - bNib1 - 1)
                                        aDataReceived = aNewBuffer
                                        Exit For

                                    End If

                                Else
                                    ' The checksum would lie past the end, so the frame is
                                    ' unfinished and the buffer is split at i.
                                    bIncompleteTelegram = True
                                End If
                            End If
                        Else
                            ' The buffer is empty once its bytes move to the tail, so
                            ' ProcessReceivedData gets nothing and returns its short-input error.
                            bIncompleteTelegram = False
                            ReDim aDataTail(aDataReceived.Length - 1)
                            Array.Copy(aDataReceived, 0, aDataTail, 0, aDataReceived.Length)
                            aDataReceived = New Byte() {}
                            Exit For
                        End If

                        If bIncompleteTelegram Then '' Incomplete data

                            ' Bytes from the unfinished header onward become the tail for the next
                            ' read.
                            ReDim aDataTail(aDataReceived.Length - i - 1)
                            Array.Copy(aDataReceived, i, aDataTail, 0, aDataReceived.Length - i)
                            ' The buffer keeps only the bytes before i, so ProcessReceivedData
                            ' never sees the partial frame.
                            ReDim Preserve aDataReceived(aDataReceived.Length - aDataTail.Length - 1)
                            Exit For

                        End If

                    Next i

                    ' Index 0 needs no shift; a later first frame means leading bytes that are not
                    ' part of any frame are discarded.
                    If iCommandStart > 0 Then

                        '' Data before command start received => Whole received date needs to be moved to command start.
                        Array.Copy(aDataReceived, iCommandStart, aDataReceived, 0, aDataReceived.Length - iCommandStart)
                        ' Shrinks by the number of discarded leading bytes after the in-place
                        ' move.
                        ReDim Preserve aDataReceived(aDataReceived.Length - iCommandStart - 1)

                    End If

                    If aDataTail.Length > 0 Then

                        '' Store incomplete telegram for next data received.
                        aDataIncomplete = aDataTail

                    End If

                    ' Return status is ignored; the command count alone decides what happens next.
                    Dim ReceivedCommands As New List(Of Byte())
                    ProcessReceivedData(aDataReceived, ReceivedCommands)

                    If ReceivedCommands.Count > 0 Then

                        ' Records that at least one checked frame has arrived; it is only ever set
                        ' to True here.
                        ValidDORTERIOCommandsReceived = True

                        ' Display is the shared field passed by reference, so updates build on the
                        ' last known state.
                        If Not CalculateHandsetDisplay(ReceivedCommands, Display).IsError Then

                            ' Empty text while awake marks the unit awake but returns without
                            ' raising the event, so handlers never see this blank state.
                            If Display.DisplayText = "" AndAlso Not Display.IsSleeping Then

                                ' Leaving here skips RaiseEvent; any symbol or flag changes from
                                ' these frames are kept in Display and appear with the next event.
                                bControlBoxAwake = True 'Send empty telegram => silent wakeup (no display update & visualization anyway).
                                Exit Sub

                            ElseIf Display.DisplayText <> Nothing AndAlso Not Display.IsSleeping Then

                                bControlBoxAwake = True

                            Else

                                ' Sleeping: the wake-up loop keeps waiting, and the event below
                                ' still reports the blanked display.
                                bControlBoxAwake = False

                            End If

                            ' Passes the structure by value, so handlers cannot change the stored
                            ' Display.
                            RaiseEvent OnUpdateDisplay(Display)

                        End If

                    End If

                End If

            End SyncLock

        End Sub

#End Region

#Region "Standard (only-RX) DORTERIO-Serial Handset"

        ''' <summary>
        ''' Snapshot of what the handset shows, built up frame by frame in CalculateHandsetDisplay.
        ''' DisplayText is RawDisplayText with decimal points inserted.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Always)> _
        Public Structure HandsetDisplay

            Public DisplayText As String
            Public IsBlinking As Boolean
            Public IsBacklightOn As Boolean
            Public HandsetSymbols As DORTERIOVirtualHandsetHS.HandsetSymbols
            Public RawDisplayText As String
            Public DecimalPoint1 As Boolean
            Public DecimalPoint10 As Boolean
            Public DecimalPoint100 As Boolean
            Public DecimalPoint1000 As Boolean
            Public Height As Integer
            Public DisplayUpdateEnabled As Boolean
            Public IsSleeping As Boolean

            ''' <summary>
            ''' Passing True sets both strings to "" instead of Nothing, which
            ''' CalculateHandsetDisplay needs when it reads RawDisplayText.Length. False leaves
            ''' every field at its default.
            ''' </summary>
            Public Sub New(ByVal bInit As Boolean)

                If bInit Then

                    ' Setting the strings explicitly is the point of this constructor; the other
                    ' fields already hold these default values.
                    DisplayText = ""
                    IsBlinking = False
                    IsBacklightOn = False
                    HandsetSymbols = DORTERIOVirtualHandsetHS.HandsetSymbols.None
                    RawDisplayText = ""
                    DecimalPoint1 = False
                    DecimalPoint10 = False
                    DecimalPoint100 = False
                    DecimalPoint1000 = False
                    Height = 0
                    DisplayUpdateEnabled = False
                    IsSleeping = False

                End If

            End Sub

        End Structure

        ''' <summary>
        ''' Set after the first checked frame; never cleared in this class.
        ''' </summary>
        Private ValidDORTERIOCommandsReceived As Boolean = False

        ''' <summary>
        ''' Backing field for DisplayDigits; 3 selects the three-digit height clamp.
        ''' </summary>
        Private enDisplayDigits As Integer = 3
        ''' <summary>
        ''' Created with True so its strings start empty; it persists across reads so each frame
        ''' only changes what it carries.
        ''' </summary>
        Private Display As New HandsetDisplay(True)

#End Region

    End Class

End Namespace
