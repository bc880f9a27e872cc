' Acts as a virtual handset for a control box on a serial link. Public Send* methods pick a
' prebuilt frame or build one with a trailing XOR checksum, then write it through
' SendHandsetCommand. The SerialPort DataReceived handler reassembles incoming bytes into frames,
' decodes them into the shared Display structure and raises OnUpdateDisplay. Connect must run
' first, because it applies the line settings and opens the port. WakeupControlUnit then sends a
' byte burst and polls with SendForceDisplayUpdate until the receive thread sets bControlBoxAwake.
' The receive handler and the wake-up burst use the SerialPortWrapper instance as a shared lock.
Namespace Garrovik.Communication
''' <summary>
''' Implements IVirtualHandset over a System.IO.Ports.SerialPort. The Send* methods return the
''' result of SendHandsetCommand: 0 after a successful write, or -10 when the write throws. Most of
''' them first reject an out-of-range index with a small negative code and send nothing.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class clsDORTERIOVirtualHandset
    Implements IVirtualHandset
    'Lookup table for each of the 16 4-bit values that could ever occur
    'Lipowsky XCP
    'Initialisation value: OxFF
    'Final XOR value: 0
    'Reversed: no
    Private LookupTableCRC8() As Byte = {&H0, &H8D, &H97, &H1A,
                                         &HA3, &H2E, &H34, &HB9,
                                         &HCB, &H46, &H5C, &HD1,
                                         &H68, &HE5, &HFF, &H72}

    ''' <summary>
    ''' Target length of the wake-up burst; SendWakeUpBurst converts it into a repeat count using
    ''' the current baud rate.
    ''' </summary>
    Private Const BURST_DURATION As Integer = 52 'in ms
    ''' <summary>
    ''' Created in the constructor on the same SerialPortWrapper, so it talks through the same port
    ''' as this class.
    ''' </summary>
    Private oXCPDevice As UnknownXCPControlbox

    Private Property XCPDevice As UnknownXCPControlbox
        Get
            Return Me.oXCPDevice
        End Get
        Set(value As UnknownXCPControlbox)
            Me.oXCPDevice = value
        End Set
    End Property

    ''' <summary>
    ''' WithEvents lets OnDataReceived handle DataReceived through a Handles clause. The instance
    ''' exists from construction, but the port name and line settings are applied only in Connect.
    ''' </summary>
    Friend WithEvents SerialPort As New System.IO.Ports.SerialPort
    ''' <summary>
    ''' Built around SerialPort in the constructor and passed on to the XCP device. The same
    ''' instance is also the lock object shared by OnDataReceived and SendWakeUpBurst.
    ''' </summary>
    Friend SerialPortWrapper As SerialPortWrapper
    ''' <summary>
    ''' Bit flags: each member is a distinct power of two, so several symbols combine with Or in
    ''' HandsetDisplay.HandsetSymbols and are cleared with And Not.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Enum HandsetSymbols
        ''' <summary>
        ''' Zero clears every symbol; CalculateHandsetDisplay assigns it on an all-off frame and
        ''' when the box reports sleep.
        ''' </summary>
        None = 0
        SafeZone = 1
        Preset = 2
        Preset1 = 4
        Preset2 = 8
        Preset3 = 16
        Preset4 = 32
        Preset5 = 64
        Preset6 = 128
        DecimalPoint = 256
        Inch = 512
        Centimeters = 1024
        Max = 2048
        Min = 4096
        DownArrow = 8192
        Service = 16384
        Ergotrainer = 32768
        LockSymbol = 65536
        Container = 131072
        Reset = 262144
        FlexMemory = 524288
        AutoMove = 1048576
        Info = 2097152
        Pin = 4194304
    End Enum
    ''' <summary>
    ''' Snapshot of the emulated display. Public fields carry the decoded result to event handlers,
    ''' while Friend fields hold working state that CalculateHandsetDisplay keeps between frames.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Structure HandsetDisplay
        ''' <summary>
        ''' Final text: RawDisplayText with a '.' inserted after each character whose decimal-point
        ''' flag is set.
        ''' </summary>
        Public DisplayText As String
        Public IsBlinking As Boolean
        Public IsBacklightOn As Boolean
        Public HandsetSymbols As clsDORTERIOVirtualHandset.HandsetSymbols
        ''' <summary>
        ''' Decoded text before decimal points are added; it must not be Nothing, because
        ''' CalculateHandsetDisplay reads its Length after every batch.
        ''' </summary>
        Friend RawDisplayText As String
        ''' <summary>
        ''' Decimal points named by place value: DecimalPoint1 belongs to the rightmost character
        ''' and DecimalPoint1000 to the leftmost of four.
        ''' </summary>
        Friend DecimalPoint1 As Boolean
        Friend DecimalPoint10 As Boolean
        Friend DecimalPoint100 As Boolean
        Friend DecimalPoint1000 As Boolean
        ''' <summary>
        ''' Raw position from a 0x10 frame, built from two bytes high byte first, so it ranges from
        ''' 0 to 65535.
        ''' </summary>
        Friend Height As Integer
        ''' <summary>
        ''' Mirrors bit 0 of the switch-state byte in a 0x15 frame.
        ''' </summary>
        Friend DisplayUpdateEnabled As Boolean
        Friend IsSleeping As Boolean
        ''' <summary>
        ''' A parameterless Structure leaves DisplayText and RawDisplayText as Nothing. Passing True
        ''' sets them to empty strings and everything else to off, which the Display field relies
        ''' on; False leaves every field at its default.
        ''' </summary>
        Public Sub New(bInit As Boolean)
            If bInit Then
                DisplayText = ""
                IsBlinking = False
                IsBacklightOn = False
                HandsetSymbols = clsDORTERIOVirtualHandset.HandsetSymbols.None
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
    ''' Instance copies of the timeout constants, applied to the port by InitSerialInterface and
    ''' InitSerialInterfaceXCP.
    ''' </summary>
    Private TimeoutRead As Integer = TIMEOUT_READ
    Private Const TIMEOUT_READ As Integer = 20 'Millisekunden
    Private TimeoutWrite As Integer = TIMEOUT_WRITE
    Private Const TIMEOUT_WRITE As Integer = 100 'Millisekunden
    ''' <summary>
    ''' Sleep after each write in SendHandsetCommand, so consecutive Send* calls are spaced at least
    ''' this far apart.
    ''' </summary>
    Private Const PAUSE_AFTER_SENT_COMMAND As Integer = 50 'Millisekunden
    Private Const WAKEUP_TIMEOUT As Integer = 2000 'Millisekunden
    ''' <summary>
    ''' Persistent display state updated ByRef by CalculateHandsetDisplay on every received batch.
    ''' Symbols and decimal points set by earlier frames stay until a later frame clears them.
    ''' </summary>
    Dim Display As New HandsetDisplay(True)
    Private ValidDORTERIOCommandsReceived As Boolean = False
    ''' <summary>
    ''' Backing field for DisplayDigits; 4 selects the four-digit height format and any other value
    ''' the three-digit one.
    ''' </summary>
    Private enDisplayDigits As Integer = 3
    ''' <summary>
    ''' Written on the receive thread and polled by WakeupControlUnit. After each batch that holds a
    ''' valid frame, OnDataReceived sets it to Not Display.IsSleeping.
    ''' </summary>
    Private bControlBoxAwake As Boolean = False


    ''' <summary>
    ''' Bound for motor-group indexes in every method that takes iMotorGroup; it matches the ten
    ''' rows of the move up/down tables.
    ''' </summary>
    Private MAX_NUM_MOTOR_GROUPS As Integer = 10
    ''' <summary>
    ''' Bound for memo indexes 0 to 5 in the memo move and save methods; SendSetMemoPosition checks
    ''' the same range with a literal 5.
    ''' </summary>
    Private MAX_NUM_MEMO_POSITIONS As Integer = 6
    ''' <summary>
    ''' Prebuilt frames indexed by motor group; SendMoveUpCmd selects a row after checking the index
    ''' against MAX_NUM_MOTOR_GROUPS.
    ''' </summary>
    Private DORTERIOCmdMoveUpMG()() As Byte = New Byte()() {
        New Byte() {&H94, &H51, &H0, &H0, &HC5},
        New Byte() {&H94, &H51, &H1, &H0, &HC4},
        New Byte() {&H94, &H51, &H2, &H0, &HC7},
        New Byte() {&H94, &H51, &H3, &H0, &HC6},
        New Byte() {&H94, &H51, &H4, &H0, &HC1},
        New Byte() {&H94, &H51, &H5, &H0, &HC0},
        New Byte() {&H94, &H51, &H6, &H0, &HC3},
        New Byte() {&H94, &H51, &H7, &H0, &HC2},
        New Byte() {&H94, &H51, &H8, &H0, &HCD},
        New Byte() {&H94, &H51, &H9, &H0, &HCC}}

    Private DORTERIOCmdMoveDownMG()() As Byte = New Byte()() {
        New Byte() {&H94, &H52, &H0, &H0, &HC6},
        New Byte() {&H94, &H52, &H1, &H0, &HC7},
        New Byte() {&H94, &H52, &H2, &H0, &HC4},
        New Byte() {&H94, &H52, &H3, &H0, &HC5},
        New Byte() {&H94, &H52, &H4, &H0, &HC2},
        New Byte() {&H94, &H52, &H5, &H0, &HC3},
        New Byte() {&H94, &H52, &H6, &H0, &HC0},
        New Byte() {&H94, &H52, &H7, &H0, &HC1},
        New Byte() {&H94, &H52, &H8, &H0, &HCE},
        New Byte() {&H94, &H52, &H9, &H0, &HCF}}

    ''' <summary>
    ''' Prebuilt frames indexed by memo position, selected by SendMoveToMemoPos after its range
    ''' check.
    ''' </summary>
    Private DORTERIOCmdMoveMemoNum()() As Byte = New Byte()() {
        New Byte() {&H94, &H55, &H0, &H0, &HC1},
        New Byte() {&H94, &H55, &H1, &H0, &HC0},
        New Byte() {&H94, &H55, &H2, &H0, &HC3},
        New Byte() {&H94, &H55, &H3, &H0, &HC2},
        New Byte() {&H94, &H55, &H4, &H0, &HC5},
        New Byte() {&H94, &H55, &H5, &H0, &HC4},
        New Byte() {&H94, &H55, &H6, &H0, &HC7}}

    Private DORTERIOCmdMoveMemoNumDoubleClick()() As Byte = New Byte()() {
        New Byte() {&H94, &H5C, &H0, &H0, &HC8},
        New Byte() {&H94, &H5C, &H1, &H0, &HC9},
        New Byte() {&H94, &H5C, &H2, &H0, &HCA},
        New Byte() {&H94, &H5C, &H3, &H0, &HCB},
        New Byte() {&H94, &H5C, &H4, &H0, &HCC},
        New Byte() {&H94, &H5C, &H5, &H0, &HCD},
        New Byte() {&H94, &H5C, &H6, &H0, &HCE}}

    Private DORTERIOCmdMoveMemoNumAutomatic()() As Byte = New Byte()() {
        New Byte() {&H94, &H5C, &H0, &H1, &HC9},
        New Byte() {&H94, &H5C, &H1, &H1, &HC8},
        New Byte() {&H94, &H5C, &H2, &H1, &HCB},
        New Byte() {&H94, &H5C, &H3, &H1, &HCA},
        New Byte() {&H94, &H5C, &H4, &H1, &HCD},
        New Byte() {&H94, &H5C, &H5, &H1, &HCC},
        New Byte() {&H94, &H5C, &H6, &H1, &HCF}}

    ''' <summary>
    ''' Prebuilt save frames indexed by memo slot, selected by SendSaveMemoCmd after its range
    ''' check.
    ''' </summary>
    Private DORTERIOCmdSaveMemoNum()() As Byte = New Byte()() {
        New Byte() {&H94, &H5B, &H0, &H0, &HCF},
        New Byte() {&H94, &H5B, &H1, &H0, &HCE},
        New Byte() {&H94, &H5B, &H2, &H0, &HCD},
        New Byte() {&H94, &H5B, &H3, &H0, &HCC},
        New Byte() {&H94, &H5B, &H4, &H0, &HCB},
        New Byte() {&H94, &H5B, &H5, &H0, &HCA}}

    Private LDPCMDMoveToHeightAutomaticMax()() As Byte = New Byte()() {
        New Byte() {&H96, &H5F, &H0, &H1, &H7F, &HFF, &H48},
        New Byte() {&H96, &H5F, &H1, &H1, &H7F, &HFF, &H49},
        New Byte() {&H96, &H5F, &H2, &H1, &H7F, &HFF, &H4A},
        New Byte() {&H96, &H5F, &H3, &H1, &H7F, &HFF, &H4B},
        New Byte() {&H96, &H5F, &H4, &H1, &H7F, &HFF, &H4C},
        New Byte() {&H96, &H5F, &H5, &H1, &H7F, &HFF, &H4D},
        New Byte() {&H96, &H5F, &H6, &H1, &H7F, &HFF, &H4E},
        New Byte() {&H96, &H5F, &H7, &H1, &H7F, &HFF, &H4F},
        New Byte() {&H96, &H5F, &H8, &H1, &H7F, &HFF, &H40},
        New Byte() {&H96, &H5F, &H9, &H1, &H7F, &HFF, &H41}}

    Private LDPCMDMoveToHeightAutomaticMin()() As Byte = New Byte()() {
        New Byte() {&H96, &H5F, &H0, &H1, &H80, &H0, &H48},
        New Byte() {&H96, &H5F, &H1, &H1, &H80, &H0, &H49},
        New Byte() {&H96, &H5F, &H2, &H1, &H80, &H0, &H4A},
        New Byte() {&H96, &H5F, &H3, &H1, &H80, &H0, &H4B},
        New Byte() {&H96, &H5F, &H4, &H1, &H80, &H0, &H4C},
        New Byte() {&H96, &H5F, &H5, &H1, &H80, &H0, &H4D},
        New Byte() {&H96, &H5F, &H6, &H1, &H80, &H0, &H4E},
        New Byte() {&H96, &H5F, &H7, &H1, &H80, &H0, &H4F},
        New Byte() {&H96, &H5F, &H8, &H1, &H80, &H0, &H40},
        New Byte() {&H96, &H5F, &H9, &H1, &H80, &H0, &H41}}

    ''' <summary>
    ''' Handlers get a copy of the structure because it is passed by value, so changing it does not
    ''' change the Display field.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Delegate Sub OnUpdateDisplayDelegate(HandsetDisplay As HandsetDisplay)

    ''' <summary>
    ''' Raised from OnDataReceived on the thread that runs the SerialPort DataReceived event, not on
    ''' the caller's thread. The SerialPortWrapper lock is still held, so handlers run synchronously
    ''' inside that lock.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Event OnUpdateDisplay As OnUpdateDisplayDelegate

    ''' <summary>
    ''' The wrapper and the XCP device are created here against the same SerialPort, which is still
    ''' closed and unconfigured.
    ''' </summary>
    Public Sub New()
        Me.SerialPortWrapper = New SerialPortWrapper(Me.SerialPort)
        Me.oXCPDevice = New UnknownXCPControlbox(Me.SerialPortWrapper)
    End Sub

    ''' <summary>
    ''' Returns 0 once the port is open, -10 if it is already open, and -20 if the line settings
    ''' could not be applied. Returns -30 if setting the name or opening throws, for example for an
    ''' unknown or busy port.
    ''' </summary>
    Public Function Connect(ComPort As String) As Integer Implements IVirtualHandset.Connect

        Try
            ' Checked first because PortName cannot be changed on an open port.
            If SerialPort.IsOpen Then
                Return -10
            End If

            SerialPort.PortName = ComPort

            ' Applies 115200 baud, even parity, 8 data bits, one stop bit and the timeouts before
            ' Open.
            If InitSerialInterface() < 0 Then
                Return -20
            Else
                SerialPort.Open()
            End If
        Catch ex As Exception
            Return -30
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Returns 0 after Close, or -10 if Close throws.
    ''' </summary>
    Public Function Disconnect() As Integer Implements IVirtualHandset.Disconnect
        Try
            SerialPort.Close()
        Catch ex As Exception
            Return -10
        End Try

        Return 0

    End Function



    ''' <summary>
    ''' Returns 0 as soon as the receive path reports the box awake, or -1 after about 3000 ms
    ''' without that.
    ''' </summary>
    Public Function WakeupControlUnit(Optional bSendBurst As Boolean = False) As Integer

        ' Cleared first so that a true left over from earlier traffic cannot end the loop at once.
        bControlBoxAwake = False
        ' The burst's return code is ignored; a failed burst shows up as the loop timing out.
        SendWakeUpBurst()

        Dim StartTime As DateTime = DateTime.Now
        ' Each pass takes about 250 ms (the 50 ms pause inside SendHandsetCommand plus the 200 ms
        ' sleep), so roughly twelve update requests fit into the 3000 ms window.
        While (DateTime.Now - StartTime).TotalMilliseconds < 3000
            If bControlBoxAwake Then
                Return 0
            End If
            ' Asks the box to send its display again; the replies reach OnDataReceived, which sets
            ' bControlBoxAwake.
            SendForceDisplayUpdate()
            System.Threading.Thread.Sleep(200)
        End While

        Return -1

    End Function

    ''' <summary>
    ''' Returns True when the update request was written without an exception; it does not wait for
    ''' any answer.
    ''' </summary>
    Public Function IsAlive() As Boolean
        'Wir wollen nur auf den Rückgabecode testen, nicht auf das Flag bControlBoxAwake, welches im Event OnDataReceived
        'veraendert wird. Das Flag wuerde schon zurückgesetzt, wenn der Wecker in den Sleep-Modus wechselt, was ja 
        'durchaus eine korrekte Antwort waere.
        Return (Me.SendForceDisplayUpdate = 0)
    End Function

    ''' <summary>
    ''' Runs on the SerialPort event thread whenever bytes arrive. It reads all available bytes and
    ''' prepends any bytes held back from the previous call. It then trims the buffer to start at
    ''' the first frame with a matching checksum and holds back an incomplete trailing frame.
    ''' Finally it passes the rest to ProcessReceivedData and applies the frames to Display through
    ''' CalculateHandsetDisplay.
    ''' </summary>
    Private Sub OnDataReceived(sender As Object, e As IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort.DataReceived

        ' Same lock object as SendWakeUpBurst, so a burst write and a receive pass never overlap;
        ' Exit Sub inside the block still releases it.
        SyncLock Me.SerialPortWrapper
            ' Static keeps the held-back bytes between calls of this handler on the same instance;
            ' an empty array means nothing is pending.
            Static PartialCommand() As Byte = {}
            Dim ReceivedData() As Byte
            Dim NumBytesReceived As Integer = 0
            Dim PartialCommandAtEnd As Byte() = {}
            Dim bPartialCommandAtEnd As Boolean = False
            Dim PartialCommandAtStart As Integer = -1
            Dim ReceivedCommands As List(Of Byte())

            ' The event can still fire while the port is closing, and reading BytesToRead on a
            ' closed port throws.
            If SerialPort.IsOpen Then
                NumBytesReceived = SerialPort.BytesToRead
            Else
                Exit Sub
            End If

            'Check for data in read buffer
            If NumBytesReceived > 0 Then
                'Read data from read buffer
                ReDim ReceivedData(NumBytesReceived - 1)
                ' Reads exactly the count sampled above; bytes that arrive later raise another
                ' event.
                SerialPort.Read(ReceivedData, 0, NumBytesReceived)

                'Check for a partial command stored in prior call and therefore received with this one
                If PartialCommand.Length > 0 Then
                    'Combine the partial command from the prior call and this one
                    Dim bCombinedData(ReceivedData.Length + PartialCommand.Length - 1) As Byte
                    ' Held-back bytes go first, so a frame split across two events is reassembled
                    ' in order.
                    Array.Copy(PartialCommand, 0, bCombinedData, 0, PartialCommand.Length)
                    Array.Copy(ReceivedData, 0, bCombinedData, PartialCommand.Length, ReceivedData.Length)
                    'Initialize the partial command with 0 length, indicating no partial command
                    PartialCommand = {}
                    'Assign the combined commands
                    ReceivedData = bCombinedData
                End If

                'Loop through buffer to find additional partial commands at the end
                For i As Integer = 0 To ReceivedData.Length - 1
                    ' Frame header: the high nibble is the company code 9 and the low nibble
                    ' counts the bytes before the checksum, header included. So 0x94 means four
                    ' bytes plus one checksum byte.
                    Dim DORTERIOCompanyCode As Byte = ReceivedData(i) >> 4
                    Dim CmdLen As Byte = ReceivedData(i) And &HF

                    'Check for a data area big enough for DORTERIO command at min length
                    If ReceivedData.Length >= MIN_RECEIVED_DORTERIO_CMD_LENGTH Then
                        'Check if ReceivedData(i) contains the start of a valid DORTERIO company code
                        If DORTERIOCompanyCode = DORTERIO_COMPANY_CODE _
                        And CmdLen >= MIN_RECEIVED_DORTERIO_CMD_LENGTH - 1 _
                        And CmdLen <= MAX_RECEIVED_DORTERIO_CMD_LENGTH - 1 Then
                            ' When the second byte is 0x80, the counted length drops by one, the
                            ' same rule ProcessReceivedData applies.
                            If i + 1 < ReceivedData.Length AndAlso ReceivedData(i + 1) = &H80 Then
                                CmdLen = CByte(CmdLen - 1)
                            End If
                            'Check if command could be completed with incoming data still in read buffer
                            If i + CmdLen < ReceivedData.Length Then
                                'Command can be completed with data currently in buffer, so do CRC check
                                Dim CRC As Byte = 0
                                ' The checksum is the XOR of all bytes before it. Example: 0x94
                                ' 0x10 0x01 0x2C gives 0x94 Xor 0x10 = 0x84, Xor 0x01 = 0x85, Xor
                                ' 0x2C = 0xA9, so a fifth byte of 0xA9 passes.
                                Dim CmdChecksum As Byte = ReceivedData(i + CmdLen)
                                For j As Integer = i To i + CmdLen - 1
                                    CRC = CRC Xor ReceivedData(j)
                                Next
                                ' A match records the index of the first good frame and jumps past
                                ' it; the For loop's own increment then lands on the byte after
                                ' the checksum.
                                If CRC = CmdChecksum Then
                                    'Check if partial command buffer is currently empty
                                    If PartialCommandAtStart = -1 Then
                                        'Store index of possible partial command ahead in buffer
                                        PartialCommandAtStart = i
                                    End If
                                    'Skip index past current command
                                    i += CmdLen
                                    GoTo Continue1
                                Else
                                    'Remove unusable command
                                    Dim NewReceivedData(ReceivedData.Length - CmdLen - 1 - 1) As Byte
                                    ' A frame whose checksum fails is cut out from header to
                                    ' checksum byte, and scanning stops. Bytes after it are no
                                    ' longer checked here but still go to ProcessReceivedData.
                                    Array.Copy(ReceivedData, 0, NewReceivedData, 0, i)
                                    Array.Copy(ReceivedData, i + CmdLen + 1, NewReceivedData, i, ReceivedData.Length - i - CmdLen - 1)
                                    ReceivedData = NewReceivedData
                                    Exit For
                                End If
                            Else
                                'Store partial command at end of buffer for storage in PartialCommand array
                                bPartialCommandAtEnd = True
                            End If
                        End If
                    Else
                        'Data in read buffer of insufficient size to contian valid DORTERIO command, take care of the partial command at the end of the buffer
                        bPartialCommandAtEnd = False
                        'Make a copy of partial data remaining in buffer
                        ReDim PartialCommandAtEnd(ReceivedData.Length - 1)
                        ' With fewer than five bytes in total nothing can be complete, so the
                        ' whole buffer is held back for the next event and nothing is parsed now.
                        Array.Copy(ReceivedData, 0, PartialCommandAtEnd, 0, ReceivedData.Length)
                        'Discard partial data from receive buffer
                        ReDim ReceivedData(-1)
                        Exit For
                    End If
' Reached both after a good frame and after an ordinary byte. When a header was found whose frame
' runs past the end, everything from that header on is held back.
Continue1:
                    'Check if partial command at end of bufer was found
                    If bPartialCommandAtEnd Then
                        'Make a copy of the partial command
                        ReDim PartialCommandAtEnd(ReceivedData.Length - i - 1)
                        ' Example: 8 bytes with a 0x94 header at index 5 need indexes 5 to 9.
                        ' Bytes 5 to 7 move to PartialCommandAtEnd and the buffer shrinks to 5
                        ' bytes.
                        Array.Copy(ReceivedData, i, PartialCommandAtEnd, 0, ReceivedData.Length - i)
                        'Strip partial command from receive buffer
                        ReDim Preserve ReceivedData(ReceivedData.Length - PartialCommandAtEnd.Length - 1)
                        Exit For
                    End If
                Next

                'Check for partial command in beginning of the buffer
                If PartialCommandAtStart > 0 Then
                    ' Bytes in front of the first good frame are dropped by shifting left. An
                    ' index of 0 needs no shift, and -1 (no good frame) leaves the buffer as it
                    ' is.
                    Array.Copy(ReceivedData, PartialCommandAtStart, ReceivedData, 0, ReceivedData.Length - PartialCommandAtStart)
                    ReDim Preserve ReceivedData(ReceivedData.Length - PartialCommandAtStart - 1)
                End If

                'Check if partial command at end of buffer was found
                If PartialCommandAtEnd.Length > 0 Then
                    'Store in global variable for later access
                    PartialCommand = PartialCommandAtEnd
                End If

                'Analyze read buffer for valid DORTERIO commands
                ReceivedCommands = New List(Of Byte())
                ' ProcessReceivedData scans the trimmed buffer again and returns every
                ' checksum-valid frame in ReceivedCommands.
                ProcessReceivedData(ReceivedData, ReceivedCommands)
                If ReceivedCommands.Count > 0 Then
                    ValidDORTERIOCommandsReceived = True
                    'Try to calculate new display
                    If CalculateHandsetDisplay(ReceivedCommands, Display) = 0 Then
                        'Check if we're still connected to the control box
                        If (Display.DisplayText = "") AndAlso Display.IsSleeping = False Then
                            'Now we know for sure, that the control box is awake
                            bControlBoxAwake = True
                            ' Empty text on an awake box sets the flag but returns without raising
                            ' OnUpdateDisplay.
                            Exit Sub
                        End If
                        ' Visual Basic treats Nothing as an empty string in a String comparison,
                        ' so this is a non-empty test. Together with the branch above, the flag
                        ' ends as Not Display.IsSleeping, and the event fires for non-empty text
                        ' or for a sleeping box.
                        If Display.DisplayText <> Nothing AndAlso Display.IsSleeping = False Then
                            'Now we know for sure, that the control box is awake
                            bControlBoxAwake = True
                        Else
                            'Keine Anzeige, Controlbox schläft
                            bControlBoxAwake = False
                        End If

                        'Yes, we got a new display, so trigger update event
                        RaiseEvent OnUpdateDisplay(Display)
                    End If
                End If
            End If


        End SyncLock
    End Sub

    '** Begin of public IVirtualHandset functions **

    Public Function SendMoveUpCmd(Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveUpCmd
        ' Returns -1 for a negative group and -2 for a group at or above MAX_NUM_MOTOR_GROUPS;
        ' otherwise returns the write result for that group's prebuilt frame.
        If iMotorGroup < 0 Then Return -1
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -2
        Return SendHandsetCommand(DORTERIOCmdMoveUpMG(iMotorGroup))
    End Function

    ''' <summary>
    ''' Same checks and codes as SendMoveUpCmd, using the move-down table.
    ''' </summary>
    Public Function SendMoveDownCmd(Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveDownCmd
        If iMotorGroup < 0 Then Return -1
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -2
        Return SendHandsetCommand(DORTERIOCmdMoveDownMG(iMotorGroup))
    End Function

    ''' <summary>
    ''' Builds the frame at run time: the enum value's two low bytes go out high byte first, and an
    ''' XOR checksum over the first four bytes fills the last slot. Example: value 3 gives bytes
    ''' 0x00 0x03 and checksum 0x94 Xor 0x53 Xor 0x03 = 0xC4.
    ''' </summary>
    Public Function SendMoveMotGrpCombUpCmd(enMotorGroups As IVirtualHandset.enumMotorGroup) As Integer Implements IVirtualHandset.SendMoveMotGrpCombUpCmd
        If enMotorGroups < 0 Then Return -1
        Dim arrMoveCmd() As Byte
        Dim arrMotorGroupBytes() As Byte
        ' BitConverter follows the machine's byte order, so on little-endian platforms index 0 is
        ' the low byte; bits above 16 are not sent.
        arrMotorGroupBytes = BitConverter.GetBytes(CInt(enMotorGroups))
        'Take bit value from enumeration to select request motor groups
        arrMoveCmd = New Byte() {&H94, &H53, arrMotorGroupBytes(1), arrMotorGroupBytes(0), 0}
        ' The last slot starts at 0, so XOR-ing the four bytes into it leaves their checksum
        ' there.
        For idx As Integer = 0 To arrMoveCmd.Length - 2
            arrMoveCmd(arrMoveCmd.Length - 1) = arrMoveCmd(arrMoveCmd.Length - 1) Xor arrMoveCmd(idx)
        Next
        Return SendHandsetCommand(arrMoveCmd)
    End Function

    ''' <summary>
    ''' Same layout and checksum as SendMoveMotGrpCombUpCmd, with command byte 0x54.
    ''' </summary>
    Public Function SendMoveMotGrpCombDownCmd(enMotorGroups As IVirtualHandset.enumMotorGroup) As Integer Implements IVirtualHandset.SendMoveMotGrpCombDownCmd
        If enMotorGroups < 0 Then Return -1
        Dim arrMoveCmd() As Byte
        Dim arrMotorGroupBytes() As Byte
        arrMotorGroupBytes = BitConverter.GetBytes(CInt(enMotorGroups))
        'Take bit value from enumeration to select request motor groups
        arrMoveCmd = New Byte() {&H94, &H54, arrMotorGroupBytes(1), arrMotorGroupBytes(0), 0}
        For idx As Integer = 0 To arrMoveCmd.Length - 2
            arrMoveCmd(arrMoveCmd.Length - 1) = arrMoveCmd(arrMoveCmd.Length - 1) Xor arrMoveCmd(idx)
        Next
        Return SendHandsetCommand(arrMoveCmd)
    End Function

    ''' <summary>
    ''' Memo index must be 0 to 5; -1 and -2 signal a negative or too-large index.
    ''' </summary>
    Public Function SendMoveToMemoPos(Optional iMemoPos As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToMemoPos
        If iMemoPos < 0 Then Return -1
        If iMemoPos >= MAX_NUM_MEMO_POSITIONS Then Return -2
        Return SendHandsetCommand(DORTERIOCmdMoveMemoNum(iMemoPos))
    End Function

    ''' <summary>
    ''' Same range check and codes as SendMoveToMemoPos, using the double-click table.
    ''' </summary>
    Public Function SendMoveToMemoPosDoubleClick(Optional iMemoPos As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToMemoPosDoubleClick
        If iMemoPos < 0 Then Return -1
        If iMemoPos >= MAX_NUM_MEMO_POSITIONS Then Return -2
        Return SendHandsetCommand(DORTERIOCmdMoveMemoNumDoubleClick(iMemoPos))
    End Function

    ''' <summary>
    ''' Same range check and codes as SendMoveToMemoPos, using the automatic table.
    ''' </summary>
    Public Function SendMoveToMemoPosAutomatic(Optional iMemoPos As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToMemoPosAutomatic
        If iMemoPos < 0 Then Return -1
        If iMemoPos >= MAX_NUM_MEMO_POSITIONS Then Return -2
        Return SendHandsetCommand(DORTERIOCmdMoveMemoNumAutomatic(iMemoPos))
    End Function

    ''' <summary>
    ''' Returns -3 or -4 for a bad motor group. The Short position follows the group byte, high byte
    ''' first, and the XOR checksum comes last. Example: group 0, position 1000 (0x03E8) gives 0x95
    ''' 0x5E 0x00 0x03 0xE8 0x20.
    ''' </summary>
    Public Function SendMoveToPosition(iPositionInPulses As Short, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPosition
        If iMotorGroup < 0 Then Return -3
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -4

        Dim arrUpDownCommand() As Byte
        ' On a little-endian machine GetBytes index 1 is the high byte and index 0 the low byte.
        ' Negative positions go out in two's complement, so -1 becomes 0xFF 0xFF.
        arrUpDownCommand = New Byte() {&H95,
                                       &H5E,
                                       CByte(iMotorGroup),
                                       BitConverter.GetBytes(iPositionInPulses)(1),
                                       BitConverter.GetBytes(iPositionInPulses)(0),
                                       &H0}
        For j As Integer = 0 To arrUpDownCommand.Length - 2
            arrUpDownCommand(arrUpDownCommand.Length - 1) = arrUpDownCommand(arrUpDownCommand.Length - 1) Xor arrUpDownCommand(j)
        Next
        Return SendHandsetCommand(arrUpDownCommand)
    End Function

    ''' <summary>
    ''' Seven-byte frame under header 0x96 whose fourth byte is 0; SendMoveToPositionAutomatic sends
    ''' 1 there. Position and checksum follow as in SendMoveToPosition.
    ''' </summary>
    Public Function SendMoveToPositionDoubleClick(ByVal iPositionInPulses As Short, Optional ByVal iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPositionDoubleClick

        If iMotorGroup < 0 Then Return -3
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -4

        Dim arrUpDownCommand() As Byte
        arrUpDownCommand = New Byte() {&H96,
                                       &H5F,
                                       CByte(iMotorGroup),
                                       0,
                                       BitConverter.GetBytes(iPositionInPulses)(1),
                                       BitConverter.GetBytes(iPositionInPulses)(0),
                                       &H0}
        For j As Integer = 0 To arrUpDownCommand.Length - 2
            arrUpDownCommand(arrUpDownCommand.Length - 1) = arrUpDownCommand(arrUpDownCommand.Length - 1) Xor arrUpDownCommand(j)
        Next
        Return SendHandsetCommand(arrUpDownCommand)

    End Function

    ''' <summary>
    ''' Same seven-byte layout as SendMoveToPositionDoubleClick, with 1 as the fourth byte.
    ''' </summary>
    Public Function SendMoveToPositionAutomatic(iPositionInPulses As Short, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPositionAutomatic
        If iMotorGroup < 0 Then Return -3
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -4

        Dim arrUpDownCommand() As Byte
        arrUpDownCommand = New Byte() {&H96,
                                       &H5F,
                                       CByte(iMotorGroup),
                                       &H1,
                                       BitConverter.GetBytes(iPositionInPulses)(1),
                                       BitConverter.GetBytes(iPositionInPulses)(0),
                                       &H0}
        For j As Integer = 0 To arrUpDownCommand.Length - 2
            arrUpDownCommand(arrUpDownCommand.Length - 1) = arrUpDownCommand(arrUpDownCommand.Length - 1) Xor arrUpDownCommand(j)
        Next
        Return SendHandsetCommand(arrUpDownCommand)
    End Function

    ''' <summary>
    ''' Maps a direction to an extreme Short position, 32767 for UPWARDS and -32768 for DOWNWARDS,
    ''' and delegates to the position overload. A direction matching neither case reaches End
    ''' Function and returns 0 without sending anything.
    ''' </summary>
    Public Function SendMoveToPositionAutomatic(oDirection As IVirtualHandset.enMoveDirection, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendMoveToPositionAutomatic
        If iMotorGroup < 0 Then Return -3
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -4

        Select Case oDirection
            Case IVirtualHandset.enMoveDirection.UPWARDS
                Return SendMoveToPositionAutomatic(Short.MaxValue, iMotorGroup)
            Case IVirtualHandset.enMoveDirection.DOWNWARDS
                Return SendMoveToPositionAutomatic(Short.MinValue, iMotorGroup)
        End Select


    End Function

    ''' <summary>
    ''' Saves to memo slot 0 to 5 using the prebuilt table, with the same codes as
    ''' SendMoveToMemoPos.
    ''' </summary>
    Public Function SendSaveMemoCmd(Optional iMemoNumber As Integer = 0) As Integer Implements IVirtualHandset.SendSaveMemoCmd
        If iMemoNumber < 0 Then Return -1
        If iMemoNumber >= MAX_NUM_MEMO_POSITIONS Then Return -2
        Return SendHandsetCommand(DORTERIOCmdSaveMemoNum(iMemoNumber))
    End Function

    ''' <summary>
    ''' Checks memo 0 to 5 (-1/-2) and motor group (-3/-4). Then sends group, memo, position high
    ''' and low byte, and the XOR checksum under header 0x96.
    ''' </summary>
    Public Function SendSetMemoPosition(iPositionInPulses As Short, iMemoNumber As Integer, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendSetMemoPosition
        If iMemoNumber < 0 Then Return -1
        If iMemoNumber > 5 Then Return -2
        If iMotorGroup < 0 Then Return -3
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -4

        Dim arrMemoCommand() As Byte
        arrMemoCommand = {&H96,
                                       &H5D,
                                       CByte(iMotorGroup),
                                       CByte(iMemoNumber),
                                       BitConverter.GetBytes(iPositionInPulses)(1),
                                       BitConverter.GetBytes(iPositionInPulses)(0),
                                       &H0}
        For j As Integer = 0 To arrMemoCommand.Length - 2
            arrMemoCommand(arrMemoCommand.Length - 1) =
                arrMemoCommand(arrMemoCommand.Length - 1) Xor arrMemoCommand(j)
        Next
        Return SendHandsetCommand(arrMemoCommand)
    End Function

    ''' <summary>
    ''' The fourth byte is 1 to set and 0 to clear; the range codes here are -1/-2, unlike the -3/-4
    ''' of the position methods.
    ''' </summary>
    Public Function SendSetContainerShelfStop(Optional bSetContainerShelfStop As Boolean = True, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendSetContainerShelfStop
        If iMotorGroup < 0 Then Return -1
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -2

        Dim arrContainerShelfStop() As Byte
        arrContainerShelfStop = {&H94,
                                  &H41,
                                  CByte(iMotorGroup),
                                  CByte(IIf(bSetContainerShelfStop, 1, 0)),
                                  &H0}
        For j As Integer = 0 To arrContainerShelfStop.Length - 2
            arrContainerShelfStop(arrContainerShelfStop.Length - 1) =
                arrContainerShelfStop(arrContainerShelfStop.Length - 1) Xor arrContainerShelfStop(j)
        Next
        Return SendHandsetCommand(arrContainerShelfStop)
    End Function

    ''' <summary>
    ''' Same flag byte as SendSetContainerShelfStop, followed by a big-endian position under header
    ''' 0x96.
    ''' </summary>
    Public Function SendSetContainerShelfStopToPosition(iPositionInPulses As Short, Optional bSetContainerShelfStop As Boolean = True, Optional iMotorGroup As Integer = 0) As Integer Implements IVirtualHandset.SendSetContainerShelfStopToPosition
        If iMotorGroup < 0 Then Return -1
        If iMotorGroup >= MAX_NUM_MOTOR_GROUPS Then Return -2

        Dim arrContainerShelfStop() As Byte
        arrContainerShelfStop = {&H96,
                                  &H42,
                                  CByte(iMotorGroup),
                                  CByte(IIf(bSetContainerShelfStop, 1, 0)),
                                  BitConverter.GetBytes(iPositionInPulses)(1),
                                  BitConverter.GetBytes(iPositionInPulses)(0),
                                  &H0}
        For j As Integer = 0 To arrContainerShelfStop.Length - 2
            arrContainerShelfStop(arrContainerShelfStop.Length - 1) =
                arrContainerShelfStop(arrContainerShelfStop.Length - 1) Xor arrContainerShelfStop(j)
        Next
        Return SendHandsetCommand(arrContainerShelfStop)
    End Function

    ''' <summary>
    ''' Der Sinn der Funktion besteht darin, die Verbindung zur Steuerbox aufrechtzuerhalten. Jeder Befehl, mit dem nichts gemacht wird, den
    ''' die Steuerbox als gültig verarbeiten kann, der aber auch nichts aktiviert, z.B. ein Kontaktschluss, der nicht in der Codeleiste 
    ''' vorhanden ist, kann dafür hergenommen werden. Die Funktion tut so etwas: Sie löst eine Bewegung der Hubsäule aus, 
    ''' und da aber Bewegungen in allen Teilen des Programmes über Isiano gestoppt werden können, kann die Funktion gefahrlos 
    ''' eingesetzt werden
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Testcode im Project "Display"</remarks>
    Public Function SendForceDisplayUpdate() As Integer Implements IVirtualHandset.SendForceDisplayUpdate
        ' A three-byte frame sent with the usual 50 ms pause; WakeupControlUnit and IsAlive both
        ' use it as their probe.
        Return SendHandsetCommand(New Byte() {&H92, &H3, &H91})
    End Function
    ''' <summary>
    ''' Für einen Kontakt bei den Diagnosebefehlen (bSend(0) je nach Areal) oder (bSend(1), welches für die einzelnen Kontakte im jeweiligen Areal steht,wird ein Kontakt betätigt, mit Bestätigung per Rückgabewert.
    ''' </summary>
    ''' <param name="bSend"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SendMultiButtons(bSend() As Byte) As Integer Implements IVirtualHandset.SendMultiButtons
        ' bSend must hold at least two bytes, and bSend(1) is sent before bSend(0). A shorter
        ' array raises IndexOutOfRangeException here, outside the Try in SendHandsetCommand.
        Dim arrMultiButtonCommand() As Byte
        arrMultiButtonCommand = {&H94,
                                 &H43,
                                 bSend(1),
                                 bSend(0),
                                 &H0}
        ' XOR over all five bytes, including the trailing 0 placeholder, which leaves the result
        ' unchanged.
        Dim checkSum As Byte = 0
        For Each itm As Byte In arrMultiButtonCommand
            checkSum = checkSum Xor itm
        Next
        arrMultiButtonCommand(4) = checkSum

        Return SendHandsetCommand(arrMultiButtonCommand)
    End Function

    ''' <summary>
    ''' Fixed five-byte frame with no parameters; it passes through SendHandsetCommand like every
    ''' other command.
    ''' </summary>
    Public Function SendSKey() As Integer Implements IVirtualHandset.SendSKey
        Return SendHandsetCommand(New Byte() {&H94, &H43, &H4, &H0, &HD3})
    End Function

    Public Function SendSKeyLong() As Integer Implements IVirtualHandset.SendSKeyLong
        Return SendHandsetCommand(New Byte() {&H94, &H43, &H1C, &H0, &HCB})
    End Function

    ''' <summary>
    ''' Uses the same 0x43 command as SendMultiButtons with both button bytes 0; its checksum 0xD7
    ''' is 0x94 Xor 0x43.
    ''' </summary>
    Public Function StopMovement() As Integer Implements IVirtualHandset.StopMovement
        '*** Commands received by the Control Unit ***
        'FROM write               94 43 00 00 d7 CRC: OK
        'FROM write               94 43 1c 00 cb CRC: OK 'S-Key long press
        'FROM write               94 43 04 00 d3 CRC: OK
        Return SendHandsetCommand(New Byte() {&H94, &H43, &H0, &H0, &HD7})
    End Function

    ''' <summary>
    ''' Return type is Object, so the Integer from StopMovement comes back boxed.
    ''' </summary>
    Public Function KeepControlBoxAwake() As Object
        Return StopMovement()
    End Function

    '** End of public IVirtualHandset functions **
    Private Function InitSerialInterfaceXCP() As Integer

        ' Same settings as InitSerialInterface except parity None; Connect calls
        ' InitSerialInterface, not this one.
        Try
            Dim P As IO.Ports.SerialPort
            P = SerialPort
            ' Buffers can only be discarded on an open port. On a closed port this step is
            ' skipped, and the settings are stored until Open.
            If P.IsOpen Then
                P.DiscardOutBuffer()
                P.DiscardInBuffer()
            End If
            P.DtrEnable = False
            P.BaudRate = 115200
            P.Parity = IO.Ports.Parity.None
            P.DataBits = 8
            P.StopBits = IO.Ports.StopBits.One
            P.ReadTimeout = TimeoutRead
            P.WriteTimeout = TimeoutWrite
            P = Nothing
        Catch ex As Exception
            Return -10
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Returns 0, or -10 if any setting throws, for example when the driver rejects a value.
    ''' </summary>
    Private Function InitSerialInterface() As Integer

        Try
            Dim P As IO.Ports.SerialPort
            P = SerialPort
            If P.IsOpen Then
                P.DiscardOutBuffer()
                P.DiscardInBuffer()
            End If
            P.DtrEnable = False
            P.BaudRate = 115200
            ' Even parity is the only difference from InitSerialInterfaceXCP.
            P.Parity = IO.Ports.Parity.Even
            P.DataBits = 8
            P.StopBits = IO.Ports.StopBits.One
            P.ReadTimeout = TimeoutRead
            P.WriteTimeout = TimeoutWrite
            P = Nothing
        Catch ex As Exception
            Return -10
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Common write path for the Send* methods: writes the whole array, then sleeps 50 ms unless
    ''' told not to. Any exception becomes -10, including a closed port or a write that exceeds the
    ''' 100 ms timeout.
    ''' </summary>
    Private Function SendHandsetCommand(ByRef aDataToSend() As Byte, Optional DelayAfterSend As Boolean = True) As Integer

        Try
            ' Write the byte array to the port
            SerialPort.Write(aDataToSend, 0, aDataToSend.Length)
            If DelayAfterSend Then
                Threading.Thread.Sleep(PAUSE_AFTER_SENT_COMMAND)
            End If
        Catch ex As Exception
            Return -10
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Writes the seven-byte pattern repeatedly so the line carries traffic for about
    ''' BURST_DURATION ms. Count = Ceiling(baud / 1000 * 52 / 10 / 7); at 115200 baud that is
    ''' Ceiling(85.58) = 86 copies, or 602 bytes. Dividing by 10 treats each byte as ten bit times.
    ''' </summary>
    Private Function SendWakeUpBurst() As Integer

        Dim iBaudRate As Integer = SerialPort.BaudRate
        Dim PauseDuration As Integer = BURST_DURATION

        Dim RequestedBurstData() As Byte = {&H92, &H3, &H91,
                                  &H93, &H4, &H0, &H97}

        Dim RequestedBurstDataLen As Integer = RequestedBurstData.Length
        Dim BurstData() As Byte = {}

        Try
            ' Held while writing, so the burst and a receive pass in OnDataReceived do not run at
            ' the same time.
            SyncLock Me.SerialPortWrapper
                Dim NumTimes As Integer = Math.Ceiling(Math.Abs(iBaudRate / 1000 * PauseDuration / 10 / RequestedBurstDataLen))
                If NumTimes > 0 Then
                    ReDim BurstData(NumTimes * RequestedBurstDataLen - 1)
                    For i As Integer = 0 To NumTimes - 1
                        Array.Copy(RequestedBurstData, 0, BurstData, i * RequestedBurstDataLen, RequestedBurstDataLen)
                    Next
                    SerialPort.Write(BurstData, 0, BurstData.Length)
                End If
            End SyncLock

        Catch ex As Exception
            Return -10 'Send burst failed
        End Try
        Return 0

    End Function

    ''' <summary>
    ''' Expected high nibble of a frame header byte.
    ''' </summary>
    Private Const DORTERIO_COMPANY_CODE As Integer = &H9
    ''' <summary>
    ''' Smallest full frame: header, three more bytes and the checksum.
    ''' </summary>
    Private Const MIN_RECEIVED_DORTERIO_CMD_LENGTH As Integer = 5
    ''' <summary>
    ''' Largest frame: header 0x96, six bytes before the checksum, plus the checksum.
    ''' </summary>
    Private Const MAX_RECEIVED_DORTERIO_CMD_LENGTH As Integer = 7

    ''' <summary>
    ''' Scans aData byte by byte for a header from 0x94 to 0x96, checks the XOR checksum over the
    ''' counted bytes and copies each matching frame, checksum included, into the list. Returns -10
    ''' for fewer than five bytes, otherwise the number of frames. Bytes that are not a header or
    ''' fail the check are skipped one at a time, which lets the scan resynchronise after noise.
    ''' </summary>
    Private Function ProcessReceivedData(ByVal aData() As Byte, ByRef ReceivedCommands As List(Of Byte())) As Integer


        ' The ByRef list is replaced, so the caller's list object is not reused.
        ReceivedCommands = New List(Of Byte())

        If aData.Length < MIN_RECEIVED_DORTERIO_CMD_LENGTH Then
            Return -10
        End If

        For i As Integer = 0 To aData.Length - 1
            Dim CompanyCode As Byte = aData(i) >> 4
            Dim NumDataBytes As Byte = aData(i) And &HF

            If CompanyCode = DORTERIO_COMPANY_CODE And NumDataBytes >= 4 And NumDataBytes <= 6 Then
                'Handle commands/displays with redundant data byte (0x80)
                'Interval [MinCommandLength, MaxCommandLength] translates to [DORTERIOCompanyCodeAndLengthMin, DORTERIOCompanyCodeAndLengthMax] = [0x94, 0x96]
                If aData.Length - 1 >= i + 1 Then
                    ' Example: 0x94 0x80 counts three bytes, so the frame is four bytes long with
                    ' its checksum at i+3.
                    If aData(i + 1) = &H80 Then
                        NumDataBytes -= 1
                    End If
                End If
                ' A frame whose checksum byte would lie past the end is ignored; OnDataReceived
                ' has already held back such a tail.
                If i + NumDataBytes < aData.Length Then
                    Dim CmdChecksum As Byte
                    Dim CRC As Byte
                    CmdChecksum = aData(i + NumDataBytes)
                    CRC = 0
                    For j As Integer = i To i + NumDataBytes - 1
                        CRC = CRC Xor aData(j)
                    Next
                    If CRC = CmdChecksum Then
                        Dim CommandData(NumDataBytes) As Byte
                        Array.Copy(aData, i, CommandData, 0, NumDataBytes + 1)
                        ReceivedCommands.Add(CommandData)
                        ' Skips past the frame; the loop increment then moves to the byte after
                        ' the checksum.
                        i += NumDataBytes
                    End If
                End If
            End If

        Next

        Return ReceivedCommands.Count

    End Function


    ''' <summary>
    ''' Applies each frame to Display in order, so a later frame overrides an earlier one in the
    ''' same batch. Then rebuilds DisplayText from RawDisplayText and the decimal-point flags, and
    ''' returns 0.
    ''' </summary>
    Private Function CalculateHandsetDisplay(ByVal ReceivedCommands As List(Of Byte()), ByRef Display As HandsetDisplay) As Integer

        For idx As Integer = 0 To ReceivedCommands.Count - 1
            Dim ReceivedCommand() As Byte = ReceivedCommands(idx)
            ' Low nibble of the header: 5 or 6 tells a 0x11 text frame whether three or four digit
            ' bytes follow.
            Dim DataBytes As Byte = ReceivedCommand(0) And &HF
            Dim CommandCode As Byte = ReceivedCommand(1)
            Select Case CommandCode
                ' Frames 0x01, 0x13 and 0x14 and key position 0x04 are accepted but change
                ' nothing.
                Case &H1
                    'Response - do nothing
                Case &H13
                Case &H14
                Case &H10
                    'set position display
                    Display.Height = (CInt(ReceivedCommand(2)) << 8) + CInt(ReceivedCommand(3))
                    ' Example: bytes 0x02 0x9A give 666. In three-digit mode any value of 1000 or
                    ' more shows as 999.
                    Display.RawDisplayText = CalculateDisplayedHeight(Display.Height)
                ' Each following byte is one digit pattern whose bit 7 is that position's decimal
                ' point; the first byte is the leftmost digit.
                Case &H11
                    'set text display
                    If DataBytes = 5 Then
                        'set text display content
                        Dim strDisplayString As String
                        strDisplayString = DecodeDigit(ReceivedCommand(2)) &
                                         DecodeDigit(ReceivedCommand(3)) &
                                         DecodeDigit(ReceivedCommand(4))
                        Display.RawDisplayText = PostProcessHandsetDisplay(strDisplayString)
                        ' Example: digits 0x06, 0xDB, 0x4F decode to "123" with DecimalPoint10
                        ' set, which the rebuild below turns into "12.3".
                        Display.DecimalPoint100 = CBool(IIf(ReceivedCommand(2) And &H80, True, False))
                        Display.DecimalPoint10 = CBool(IIf(ReceivedCommand(3) And &H80, True, False))
                        Display.DecimalPoint1 = CBool(IIf(ReceivedCommand(4) And &H80, True, False))
                        Display.DecimalPoint1000 = False
                    ElseIf DataBytes = 6 Then
                        'set text display content
                        Dim strDisplayString As String
                        strDisplayString = DecodeDigit(ReceivedCommand(2)) &
                                         DecodeDigit(ReceivedCommand(3)) &
                                         DecodeDigit(ReceivedCommand(4)) &
                                         DecodeDigit(ReceivedCommand(5))
                        Display.RawDisplayText = PostProcessHandsetDisplay(strDisplayString)
                        Display.DecimalPoint1000 = CBool(IIf(ReceivedCommand(2) And &H80, True, False))
                        Display.DecimalPoint100 = CBool(IIf(ReceivedCommand(3) And &H80, True, False))
                        Display.DecimalPoint10 = CBool(IIf(ReceivedCommand(4) And &H80, True, False))
                        Display.DecimalPoint1 = CBool(IIf(ReceivedCommand(5) And &H80, True, False))
                    End If
                Case &H12
                    'set display content / use
                    Dim KeyPos = ReceivedCommand(2)

                    Select Case KeyPos
                        Case &H4
                        Case &H0 'An-, Abwärts, Memo-Keys 1 bis 6
                            ' Key position 0: bytes 0,0 clear all symbols and decimal points,
                            ' bytes 1,0 set them all, and any other pair changes nothing.
                            If ReceivedCommand(3) = &H0 And ReceivedCommand(4) = &H0 Then
                                'all off
                                Display.HandsetSymbols = HandsetSymbols.None
                                Display.DecimalPoint1 = False
                                Display.DecimalPoint10 = False
                                Display.DecimalPoint100 = False
                                Display.DecimalPoint1000 = False
                            ElseIf ReceivedCommand(3) = &H1 And ReceivedCommand(4) = &H0 Then
                                'all on
                                Dim enums() As Integer
                                enums = System.Enum.GetValues(GetType(HandsetSymbols))
                                Array.Sort(enums)
                                Dim iLargestEnumValue As Integer = enums(enums.Length - 1)
                                ' The largest member is 4194304 (bit 22); shifting left and
                                ' subtracting one gives 8388607, with every bit from 0 to 22 set,
                                ' which is all members at once.
                                iLargestEnumValue = (iLargestEnumValue << 1) - 1
                                Display.HandsetSymbols = iLargestEnumValue
                                Display.DecimalPoint1 = True
                                Display.DecimalPoint10 = True
                                Display.DecimalPoint100 = True
                                Display.DecimalPoint1000 = True
                            End If
                        ' Each bit of the third byte sets or clears one symbol, and the low five
                        ' bits of the fourth byte cover the rest; symbols not mapped here keep
                        ' their state.
                        Case &H1 'Sicherzone
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H1, Display.HandsetSymbols Or HandsetSymbols.SafeZone, Display.HandsetSymbols And Not HandsetSymbols.SafeZone))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H2, Display.HandsetSymbols Or HandsetSymbols.Preset, Display.HandsetSymbols And Not HandsetSymbols.Preset))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H4, Display.HandsetSymbols Or HandsetSymbols.Preset1, Display.HandsetSymbols And Not HandsetSymbols.Preset1))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H8, Display.HandsetSymbols Or HandsetSymbols.Preset2, Display.HandsetSymbols And Not HandsetSymbols.Preset2))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H10, Display.HandsetSymbols Or HandsetSymbols.Preset3, Display.HandsetSymbols And Not HandsetSymbols.Preset3))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H20, Display.HandsetSymbols Or HandsetSymbols.Preset4, Display.HandsetSymbols And Not HandsetSymbols.Preset4))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H40, Display.HandsetSymbols Or HandsetSymbols.Preset5, Display.HandsetSymbols And Not HandsetSymbols.Preset5))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H80, Display.HandsetSymbols Or HandsetSymbols.Preset6, Display.HandsetSymbols And Not HandsetSymbols.Preset6))

                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(4) And &H1, Display.HandsetSymbols Or HandsetSymbols.DecimalPoint, Display.HandsetSymbols And Not HandsetSymbols.DecimalPoint))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(4) And &H2, Display.HandsetSymbols Or HandsetSymbols.Inch, Display.HandsetSymbols And Not HandsetSymbols.Inch))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(4) And &H4, Display.HandsetSymbols Or HandsetSymbols.Centimeters, Display.HandsetSymbols And Not HandsetSymbols.Centimeters))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(4) And &H8, Display.HandsetSymbols Or HandsetSymbols.Max, Display.HandsetSymbols And Not HandsetSymbols.Max))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(4) And &H10, Display.HandsetSymbols Or HandsetSymbols.Min, Display.HandsetSymbols And Not HandsetSymbols.Min))
                            ' DecimalPoint10 follows the DecimalPoint symbol, so this frame also
                            ' controls the point used when DisplayText is rebuilt.
                            Display.DecimalPoint10 = CBool(IIf((Display.HandsetSymbols And HandsetSymbols.DecimalPoint) <> 0, True, False))
                        ' Container, Reset, FlexMemory, Info and Pin are also mapped under key
                        ' position 3 at other bit positions, so whichever of the two frames
                        ' arrives last decides them.
                        Case &H2 'links oben
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H1, Display.HandsetSymbols Or HandsetSymbols.Reset, Display.HandsetSymbols And Not HandsetSymbols.Reset))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H2, Display.HandsetSymbols Or HandsetSymbols.DownArrow, Display.HandsetSymbols And Not HandsetSymbols.DownArrow))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H4, Display.HandsetSymbols Or HandsetSymbols.Service, Display.HandsetSymbols And Not HandsetSymbols.Service))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H8, Display.HandsetSymbols Or HandsetSymbols.Container, Display.HandsetSymbols And Not HandsetSymbols.Container))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H10, Display.HandsetSymbols Or HandsetSymbols.FlexMemory, Display.HandsetSymbols And Not HandsetSymbols.FlexMemory))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H20, Display.HandsetSymbols Or HandsetSymbols.Ergotrainer, Display.HandsetSymbols And Not HandsetSymbols.Ergotrainer))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H40, Display.HandsetSymbols Or HandsetSymbols.Info, Display.HandsetSymbols And Not HandsetSymbols.Info))

                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(4) And &H1, Display.HandsetSymbols Or HandsetSymbols.LockSymbol, Display.HandsetSymbols And Not HandsetSymbols.LockSymbol))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(4) And &H2, Display.HandsetSymbols Or HandsetSymbols.Pin, Display.HandsetSymbols And Not HandsetSymbols.Pin))

                        Case &H3 'links unten
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H1, Display.HandsetSymbols Or HandsetSymbols.Container, Display.HandsetSymbols And Not HandsetSymbols.Container))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H2, Display.HandsetSymbols Or HandsetSymbols.Reset, Display.HandsetSymbols And Not HandsetSymbols.Reset))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H4, Display.HandsetSymbols Or HandsetSymbols.FlexMemory, Display.HandsetSymbols And Not HandsetSymbols.FlexMemory))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H8, Display.HandsetSymbols Or HandsetSymbols.AutoMove, Display.HandsetSymbols And Not HandsetSymbols.AutoMove))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H10, Display.HandsetSymbols Or HandsetSymbols.Info, Display.HandsetSymbols And Not HandsetSymbols.Info))
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(3) And &H20, Display.HandsetSymbols Or HandsetSymbols.Pin, Display.HandsetSymbols And Not HandsetSymbols.Pin))

                            ' Bit 0 of the fourth byte drives DecimalPoint and DecimalPoint10
                            ' here, as under key position 1.
                            Display.HandsetSymbols = CInt(IIf(ReceivedCommand(4) And &H1, Display.HandsetSymbols Or HandsetSymbols.DecimalPoint, Display.HandsetSymbols And Not HandsetSymbols.DecimalPoint))
                            Display.DecimalPoint10 = CBool(IIf((Display.HandsetSymbols And HandsetSymbols.DecimalPoint) <> 0, True, False))
                        Case Else
                            'unknown
                    End Select
                Case &H15

                    ' Bit 0 enables display updates, bit 1 is the backlight and bit 2 is sleep.
                    Dim SwitchState As Byte = ReceivedCommand(3)
                    ' Example: 0x03 enables updates and backlight without sleep. With 0x05,
                    ' IsSleeping is set after the False below, so the state reset further down
                    ' runs.
                    Display.DisplayUpdateEnabled = CBool(IIf(SwitchState And &H1, True, False))
                    If Display.DisplayUpdateEnabled Then
                        Display.IsSleeping = False
                        'Now we know for sure, that the control box is awake
                        bControlBoxAwake = True
                    End If
                    Display.IsBacklightOn = CBool(IIf(SwitchState And &H2, True, False))
                    Display.IsSleeping = CBool(IIf(SwitchState And &H4, True, False))
                    ' A zero state or sleep clears text, symbols and decimal points. DisplayText
                    ' is then empty after the rebuild, unless a later frame in the same batch sets
                    ' text again.
                    If (SwitchState = 0) Or (Display.IsSleeping) Then
                        Display.IsBlinking = False
                        ' OnDataReceived overwrites this value with Not Display.IsSleeping once
                        ' the batch is processed.
                        bControlBoxAwake = False
                        Display.HandsetSymbols = HandsetSymbols.None
                        Display.RawDisplayText = ""
                        Display.DecimalPoint1 = False
                        Display.DecimalPoint10 = False
                        Display.DecimalPoint100 = False
                        Display.DecimalPoint1000 = False
                    End If
                Case Else
                    'Unknown
            End Select
        Next

        ' Decimal points attach from the right: the last character always takes DecimalPoint1.
        ' Example: "12" with DecimalPoint10 becomes "1.2".
        If Display.RawDisplayText.Length = 2 Then
            Dim OldDisplay As String = ""
            OldDisplay &= Display.RawDisplayText(0) & IIf(Display.DecimalPoint10, ".", "")
            OldDisplay &= Display.RawDisplayText(1) & IIf(Display.DecimalPoint1, ".", "")
            Display.DisplayText = OldDisplay
        ElseIf Display.RawDisplayText.Length = 3 Then
            Dim OldDisplay As String = ""
            OldDisplay &= Display.RawDisplayText(0) & IIf(Display.DecimalPoint100, ".", "")
            OldDisplay &= Display.RawDisplayText(1) & IIf(Display.DecimalPoint10, ".", "")
            OldDisplay &= Display.RawDisplayText(2) & IIf(Display.DecimalPoint1, ".", "")
            Display.DisplayText = OldDisplay
        ElseIf Display.RawDisplayText.Length = 4 Then
            Dim OldDisplay As String = ""
            OldDisplay &= Display.RawDisplayText(0) & IIf(Display.DecimalPoint1000, ".", "")
            OldDisplay &= Display.RawDisplayText(1) & IIf(Display.DecimalPoint100, ".", "")
            OldDisplay &= Display.RawDisplayText(2) & IIf(Display.DecimalPoint10, ".", "")
            OldDisplay &= Display.RawDisplayText(3) & IIf(Display.DecimalPoint1, ".", "")
            Display.DisplayText = OldDisplay
        Else
            ' Lengths 0, 1 or above 4 are copied without decimal points; for example a height of 5
            ' gives "5".
            Display.DisplayText = Display.RawDisplayText
        End If
        Return 0
    End Function


    ''' <summary>
    ''' CRC-8 over Length bytes from StartIndex, starting at 0xFF and feeding each byte as two
    ''' nibbles through the 16-entry table. In each step the upper nibble of checksum Xor data picks
    ''' a table entry, which is XORed with the checksum shifted left by four.
    ''' </summary>
    Private Function CalculateCRC8Checksum(aData() As Byte, StartIndex As Integer, Length As Integer) As Byte
        Dim checksum As Byte = &HFF
        For k As Integer = StartIndex To StartIndex + Length - 1

            Dim CurrentByte As Byte = aData(k)
            ' Shifting a Byte left discards the bits that move out, so checksum << 4 keeps only
            ' the old low nibble, now in the upper half.
            checksum = CByte(LookupTableCRC8((checksum Xor CurrentByte) >> 4) Xor (checksum << 4))
            ' Moves the data byte's low nibble to the top, so the second step handles it the same
            ' way as the first.
            CurrentByte <<= 4
            checksum = CByte(LookupTableCRC8((checksum Xor CurrentByte) >> 4) Xor (checksum << 4))
        Next
        Return checksum
    End Function



    ''' <summary>
    ''' Maps one digit pattern to a character, ignoring bit 7, which the caller reads as the decimal
    ''' point; patterns not listed become "?". Example: 0x86 and 0x06 both give "1".
    ''' </summary>
    Private Function DecodeDigit(ByVal SegmentData As Byte) As String

        Dim DecodedDigit As String = ""
        ' Byte And Integer widens to Integer, so the Case values compare as integers.
        Select Case SegmentData And Not CInt(&H80)
            Case &H0
                DecodedDigit = " "
            Case &H40
                DecodedDigit = "-"
            Case &H3F
                DecodedDigit = "0"
            Case &H6
                DecodedDigit = "1"
            Case &H5B
                DecodedDigit = "2"
            Case &H4F
                DecodedDigit = "3"
            Case &H66
                DecodedDigit = "4"
            Case &H6D
                DecodedDigit = "5"
            Case &H7D
                DecodedDigit = "6"
            Case &H7
                DecodedDigit = "7"
            Case &H7F
                DecodedDigit = "8"
            Case &H6F
                DecodedDigit = "9"
            Case &H7C
                DecodedDigit = "b"
            Case &H74
                DecodedDigit = "h"
            Case &H54
                DecodedDigit = "n"
            Case &H5C
                DecodedDigit = "o"
            Case &H50
                DecodedDigit = "r"
            Case &H78
                DecodedDigit = "t"
            Case &H77
                DecodedDigit = "A"
            Case &H39
                DecodedDigit = "C"
            Case &H79
                DecodedDigit = "E"
            Case &H71
                DecodedDigit = "F"
            Case &H76
                DecodedDigit = "H"
            Case &H38
                DecodedDigit = "L"
            Case Else
                DecodedDigit = "?"
        End Select

        Return DecodedDigit

    End Function

    ''' <summary>
    ''' DecodeDigit has no entry for S or uppercase O, so this restores them from context. A leading
    ''' 5 followed by blanks and a digit or hyphen becomes S, and the whole words "re5", "0FF" and
    ''' "L0C" become reS, OFF and LOC. Text with no letter, digit or hyphen, such as "? ?", becomes
    ''' empty.
    ''' </summary>
    Private Function PostProcessHandsetDisplay(DisplayText As String) As String

        Try
            If DisplayText = "5  -" Then
                DisplayText = "S  -"
            ElseIf DisplayText = "5 -" Then
                DisplayText = "S -"
            ElseIf DisplayText.StartsWith("5  0") Or
                   DisplayText.StartsWith("5  1") Or
                   DisplayText.StartsWith("5  2") Or
                   DisplayText.StartsWith("5  3") Or
                   DisplayText.StartsWith("5  4") Or
                   DisplayText.StartsWith("5  5") Or
                   DisplayText.StartsWith("5  6") Or
                   DisplayText.StartsWith("5  7") Or
                   DisplayText.StartsWith("5  8") Or
                   DisplayText.StartsWith("5  9") Then
                ' Keeps the fourth character, so "5  7" becomes "S  7"; the StartsWith test
                ' guarantees that character exists.
                DisplayText = "S  " & DisplayText.Substring(3, 1)
            ElseIf DisplayText.StartsWith("5 0") Or
                   DisplayText.StartsWith("5 1") Or
                   DisplayText.StartsWith("5 2") Or
                   DisplayText.StartsWith("5 3") Or
                   DisplayText.StartsWith("5 4") Or
                   DisplayText.StartsWith("5 5") Or
                   DisplayText.StartsWith("5 6") Or
                   DisplayText.StartsWith("5 7") Or
                   DisplayText.StartsWith("5 8") Or
                   DisplayText.StartsWith("5 9") Then
                DisplayText = "S " & DisplayText.Substring(2, 1)
            ElseIf DisplayText = "re5" Then
                DisplayText = "reS"
            ElseIf DisplayText = "0FF" Then
                DisplayText = "OFF"
            ElseIf DisplayText = "L0C" Then
                DisplayText = "LOC"
            ElseIf DisplayText = "    " Then
                DisplayText = "    "
            ElseIf DisplayText = "   " Then
                DisplayText = "   "
            Else
                Dim ValidTextFound As Boolean = False

                'Find characters in range a..z, A..Z, 0..9 and -
                For Each chr In DisplayText.ToCharArray
                    ' Asc compares character codes, so only ASCII letters, digits and '-' count;
                    ' '?' and spaces do not.
                    If (Asc(chr) >= Asc("A") And Asc(chr) <= Asc("Z")) Or
                       (Asc(chr) >= Asc("a") And Asc(chr) <= Asc("z")) Or
                       (Asc(chr) >= Asc("0") And Asc(chr) <= Asc("9")) Or
                        Asc(chr) = Asc("-") Then
                        ValidTextFound = True
                        Exit For
                    End If
                Next
                If ValidTextFound = False Then
                    DisplayText = ""
                End If
            End If
        Catch ex As Exception
            DisplayText = "???"
        End Try

        Return DisplayText

    End Function

    Private bLock As Boolean = False


    ''' <summary>
    ''' Formats the raw height for the current digit count, clamping at 9999 or 999. Values in range
    ''' get no padding, so 42 stays "42" and then falls into the plain-copy branch of the rebuild.
    ''' </summary>
    Private Function CalculateDisplayedHeight(ByVal Height As Integer) As String

        If Me.DisplayDigits = 4 Then
            If Height > 9999 Then
                Return "9999"
            ElseIf Height < 0 Then
                Return "   0"
            Else
                Return Height.ToString("0", System.Globalization.CultureInfo.InvariantCulture)
            End If
        Else
            If Height > 999 Then
                Return "999"
            ElseIf Height < 0 Then
                Return "  0"
            Else
                Return Height.ToString("0", System.Globalization.CultureInfo.InvariantCulture)
            End If
        End If

    End Function

    ''' <summary>
    ''' CalculateDisplayedHeight reads this at decode time, so a change takes effect with the next
    ''' position frame; values are stored without a check.
    ''' </summary>
    Public Property DisplayDigits As Integer Implements IVirtualHandset.DisplayDigits
        Set(ByVal Value As Integer)
            enDisplayDigits = CInt(Value)
        End Set
        Get
            Return enDisplayDigits
        End Get
    End Property

    ''' <summary>
    ''' Constant True for this implementation.
    ''' </summary>
    Public ReadOnly Property ProtocolSerial As Boolean Implements IVirtualHandset.ProtocolSerial
        Get
            Return True
        End Get
    End Property
End Class
End Namespace
