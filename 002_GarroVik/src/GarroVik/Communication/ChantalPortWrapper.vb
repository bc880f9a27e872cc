' Drives a USB serial adapter that carries LIN master, LIN slave and UART traffic over a framed
' byte protocol, and exposes it through the IPortWrapper and ISharedPortWrapperLIN interfaces.
' Every request is packed as start byte, channel, command, subcommand, length, payload and CRC8
' and written to oSerialPort. The device answers with a frame of the same shape, and TransferData
' serialises these exchanges on oSyncLock. Open talks to the device directly to read its version,
' timestamp and serial number, then starts a background thread that owns all later serial reads.
' That thread splits the stream into frames, dispatches them to ParseLIN or ParseUSniff, and
' passes the frame a waiting request asked for to that request through aPendingPackage. The
' frame-level Read, Write and SwitchMode check enLINMode, so a mode is chosen with SwitchMode
' after Open; in LIN master mode a write is held in one buffer item and merged with the next read
' into a combined send-and-receive command.
Imports System.Threading
Imports System.Threading.Thread
Imports System.Management
Imports GarroVik.Communication.Ports

Namespace GarroVik.Communication
    Public Class ChantalPortWrapper
        Implements ISharedPortWrapperLIN

#Region "CONSTANTS"
        ''' <summary>
        ''' Serial read and write timeout in milliseconds, applied to oSerialPort in Open before any
        ''' per-command override.
        ''' </summary>
        Private Const C_CHANTAL_COM_TIMEOUT As Integer = 200
        ''' <summary>
        ''' Default for AutoDisconnectBusSystem: the number of seconds without a wake-up reset after
        ''' which PulseNeeded asks for a master take-over pulse.
        ''' </summary>
        Private Const C_AUTODISCONNECT As Integer = 5

        ''' <summary>
        ''' Reported through MaxAvailableBaudRate; BaudRate itself is sent to the device as given.
        ''' </summary>
        Private Const MAX_BAUDRATE As Integer = 150000

        ' hex 0x55
        Private Const STARTBYTE As Byte = &H55

        ''' <summary>
        ''' First payload byte of a reply. TransferCommand treats ACK and PENDING as success, while
        ''' NAK carries an error code in the second byte.
        ''' </summary>
        Protected Const ACK As Byte = &H6
        ''' <summary>
        ''' PENDING also makes the reader thread drop the matching reply and keep waiting for the
        ''' final one.
        ''' </summary>
        Protected Const PENDING As Byte = &H7
        Protected Const NAK As Byte = &H15

        ''' <summary>
        ''' Upper bound, in milliseconds, of one anchor shift in CheckTimeDrift; the lower bound
        ''' there is written out as -10.
        ''' </summary>
        Private Const C_MAX_TIME_CORRECTION As Double = 10

        ''' <summary>
        ''' Size of a LIN frame as Read handles it: protected ID, eight data bytes and checksum.
        ''' </summary>
        Protected Const UART_PACKAGE_SIZE = 10

        ''' <summary>
        ''' Public port names are this prefix followed by the COM number, so COM7 is shown as
        ''' DMS-PCIA7; PortName and GetChantalPorts convert between the two forms.
        ''' </summary>
        Public Const C_PORTNAME_PREFIX As String = "DMS-PCIA"
        Friend Const C_CHANTAL_PID As String = "PID_B00B"

#End Region

#Region "FIELD"
        ''' <summary>
        ''' Underlying serial port. After Open only the reader thread reads from it, while writes go
        ''' straight through Write(Integer, Byte()).
        ''' </summary>
        Protected oSerialPort As SerialPortWrapper
        Private oThread As Thread

        ''' <summary>
        ''' Frame handlers keyed by the channel byte of an incoming frame and invoked by ThreadFunc;
        ''' filled in the constructor.
        ''' </summary>
        Protected dicParseLookUp As Dictionary(Of EChannel, ParseInformation)
        ''' <summary>
        ''' Per-channel predicates that decide whether a NAK reply is remembered in
        ''' aLastErrorPackage; each returns False for the one subcommand it excludes.
        ''' </summary>
        Protected dicNacCheck As Dictionary(Of EChannel, NackCheck)

        ''' <summary>
        ''' Clock drift samples in milliseconds gathered by CheckTimeDrift; they are averaged and
        ''' cleared once more than 20 accumulate.
        ''' </summary>
        Private liLatestTimeStampDrift As List(Of Double) = New List(Of Double)
        ''' <summary>
        ''' UART bytes received by ParseLIN on the reader thread and consumed by Read; appends,
        ''' removals and DiscardInBuffer take oUartBufferLock.
        ''' </summary>
        Private liUartReceiveBuffer As List(Of Byte) = New List(Of Byte)
        Private ReadOnly oUartBufferLock As New Object

        ''' <summary>
        ''' The single LIN master write held back by Write(address, ...) until the next write, a
        ''' read, a mode switch or a baud reset flushes it.
        ''' </summary>
        Private oLINBufferItem As LINBufferItem = Nothing

        ''' <summary>
        ''' Time of the last bus-activity reset; PulseNeeded compares its age against
        ''' AutoDisconnectBusSystem.
        ''' </summary>
        Private dtMasterPulseAvoid As DateTime

        ''' <summary>
        ''' Anchor that maps a device timestamp to local time: Key is the local time matching device
        ''' count Value. CheckTimeDrift moves Key, and GetDateTimeSamp reads it.
        ''' </summary>
        Private kvpTimeLookUp As KeyValuePair(Of DateTime, UInteger)
        ''' <summary>
        ''' Anchor captured in Open; it stays unchanged while kvpTimeLookUp is corrected.
        ''' </summary>
        Private kvpStartTimeAndValue As KeyValuePair(Of DateTime, UInteger)

        ''' <summary>
        ''' Updated both by the reader thread whenever bytes arrive and by the frame-level Read on a
        ''' valid reply.
        ''' </summary>
        Private dtLastReceivedPackage As DateTime = DateTime.MinValue

        ''' <summary>
        ''' Set to end ThreadFunc's loop. bThreadIsRunning is raised by the thread itself and makes
        ''' Read and WaitForBytesReceived take replies from aPendingPackage instead of the port.
        ''' </summary>
        Private bThreadStop As Boolean = False
        Private bThreadIsRunning As Boolean = False

        ''' <summary>
        ''' Request-reply hand-off with the reader thread. TransferData sets the filter and flag,
        ''' ThreadFunc copies the matching frame into aPendingPackage and clears the flag, and Read
        ''' consumes and empties the package.
        ''' </summary>
        Private bPendingRequest As Boolean = False
        Private tPendingFilter As Tuple(Of EChannel, ECommand, [Enum])
        Private aPendingPackage() As Byte = New Byte() {}

        Private aSerialNumber As Byte() = Nothing

        ''' <summary>
        ''' Latest NAK frame the reader thread saw on a channel whose NackCheck allows it; Read
        ''' copies its payload out when a reply times out, then clears it.
        ''' </summary>
        Private aLastErrorPackage() As Byte = Nothing

        ''' <summary>
        ''' Set by ReadVersion; it is Nothing until a version read succeeds and again after one
        ''' fails.
        ''' </summary>
        Private oVersion As Version

        ''' <summary>
        ''' Serialises whole write-then-read exchanges in TransferData so a reply cannot be matched
        ''' to the wrong request.
        ''' </summary>
        Private oSyncLock As Object = New Object()

        ''' <summary>
        ''' Rolling counter from 0 to 255, stamped into every LIN master read and write.
        ''' </summary>
        Private iPkgCounter As Integer = 0

        ''' <summary>
        ''' Set by a failed LIN master read when the second reply byte is the line-collision code;
        ''' cleared by a successful read.
        ''' </summary>
        Private bBusCollisionDetected As Boolean = False

        ''' <summary>
        ''' Send duration for AddSendPackageToDevice, kept within 0 to 65535 by SendPackageDuration.
        ''' </summary>
        Private uDuration As UShort = 0

        Private bIsOpen As Boolean = False
        ''' <summary>
        ''' Set by Open so that the first LIN master start after opening sends the take-over pulse
        ''' however little time has passed.
        ''' </summary>
        Private bFirstPulse As Boolean = False

        ''' <summary>
        ''' One-shot flag consumed by the next LIN master Write.
        ''' </summary>
        Private bForceInstantSend As Boolean = False

#End Region

#Region "DEBUG"
        Private Shared C_DEBUG_NAME As String = "Chantal"

        ''' <summary>
        ''' The debug helpers forward to the shared Communication routines with C_DEBUG_NAME as the
        ''' source label.
        ''' </summary>
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub
#End Region

#Region "EVENT"


        ''' <summary>
        ''' Raised from the reader thread for each LIN traffic frame, so handlers run on that thread
        ''' and not on the caller's.
        ''' </summary>
        Public Event SlaveReceivePackage As EventHandler(Of Communication.LINEventArgs) Implements ISharedPortWrapperLIN.SlaveReceivePackage


#End Region

#Region "Properties"

        ''' <summary>
        ''' Out-of-range values are clamped rather than rejected: -5 stores 0 and 70000 stores
        ''' 65535.
        ''' </summary>
        Public Property SendPackageDuration As Integer Implements ISharedPortWrapperLIN.SendPackageDuration
            Set(value As Integer)
                If value < 0 Then
                    uDuration = 0
                ElseIf value > UShort.MaxValue Then
                    uDuration = UShort.MaxValue
                Else
                    uDuration = value
                End If
            End Set
            Get
                Return uDuration
            End Get
        End Property

        ''' <summary>
        ''' Raw clamped duration read by AddSendPackageToDevice, which replaces 0 with 60000.
        ''' </summary>
        Private ReadOnly Property Duration As UShort
            Get
                Return uDuration
            End Get
        End Property

        ''' <summary>
        ''' The setter drops as many leading characters as C_PORTNAME_PREFIX has, without checking
        ''' them, and prepends COM, so DMS-PCIA12 sets COM12; the getter reverses this.
        ''' </summary>
        Public Overridable Property PortName() As String Implements IPortWrapper.PortName
            Set(value As String)
                oSerialPort.PortName = "COM" & value.Substring(C_PORTNAME_PREFIX.Length())
            End Set
            Get
                Return C_PORTNAME_PREFIX & oSerialPort.PortName.Substring("COM".Length())
            End Get
        End Property

        ''' <summary>
        ''' Set True only at the end of a fully successful Open; set False on an Open failure and by
        ''' Close.
        ''' </summary>
        Public ReadOnly Property IsOpen() As Boolean Implements IPortWrapper.IsOpen
            Get
                Return bIsOpen
            End Get
        End Property

        Public ReadOnly Property Version() As Version
            Get
                Return oVersion
            End Get
        End Property

        ''' <summary>
        ''' Time of the last data seen on the port, from either the reader thread or a parsed reply.
        ''' </summary>
        Public ReadOnly Property LastReceivedPackage() As DateTime
            Get
                Return dtLastReceivedPackage
            End Get
        End Property

        Public Overridable ReadOnly Property PortType() As IPortWrapper.EPortType Implements IPortWrapper.PortType
            Get
                Return IPortWrapper.EPortType.CHANTAL
            End Get
        End Property

        Public Property ActivePortMode() As IPortWrapper.EPortMode Implements IPortWrapper.ActivePortMode

        ''' <summary>
        ''' These auto-properties only hold settings. BaudRate, DataBits, StopBits and Parity reach
        ''' the device when a mode is started, not when they are set.
        ''' </summary>
        Public Property BaudRate() As Integer Implements IPortWrapper.BaudRate

        Public Property DataBits() As Integer Implements IPortWrapper.DataBits

        Public Property Parity() As SerialPortWrapper.EParity Implements IPortWrapper.Parity

        Public Property StopBits() As SerialPortWrapper.EStopBits Implements IPortWrapper.StopBits

        Public Property DtrEnable() As Boolean Implements IPortWrapper.DtrEnable

        Public Property ParityReplace() As Byte Implements IPortWrapper.ParityReplace

        Public Property Encoding() As System.Text.Encoding Implements IPortWrapper.Encoding

        Public Property ReadBufferSize() As Integer Implements IPortWrapper.ReadBufferSize

        Public Property WriteBufferSize() As Integer Implements IPortWrapper.WriteBufferSize

        ''' <summary>
        ''' ReadTimeout is also packed into LIN read and UART write commands as a device-side
        ''' timeout, and SetCommunicationTimeout swaps it temporarily.
        ''' </summary>
        Public Property ReadTimeout() As Integer Implements IPortWrapper.ReadTimeout

        Public Property WriteTimeout() As Integer Implements IPortWrapper.WriteTimeout

        ''' <summary>
        ''' Always 0; received UART bytes wait in liUartReceiveBuffer and are taken with Read.
        ''' </summary>
        Public ReadOnly Property BytesToRead() As Integer Implements IPortWrapper.BytesToRead
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Seconds of bus silence after which the next LIN master start sends a take-over pulse;
        ''' see PulseNeeded.
        ''' </summary>
        Public Property AutoDisconnectBusSystem() As Integer Implements ISharedPortWrapperLIN.AutoDisconnectBusSystem

        ''' <summary>
        ''' In ProductionMode, StartLINCommunication never sends the take-over pulse.
        ''' </summary>
        Public Property ModeSwitchSetting() As ISharedPortWrapperLIN.enumModeSetting Implements ISharedPortWrapperLIN.ModeSwitchSetting

        Public Property ActiveLayerType() As ISharedPortWrapperLIN.enumLINType Implements ISharedPortWrapperLIN.ActiveLayerType

        ''' <summary>
        ''' Private alias for ActiveLayerType. The class uses it as the current mode that Read,
        ''' Write and SwitchMode check.
        ''' </summary>
        Private Property enLINMode() As ISharedPortWrapperLIN.enumLINType
            Set(value As ISharedPortWrapperLIN.enumLINType)

                ActiveLayerType() = value

            End Set
            Get

                Return ActiveLayerType

            End Get
        End Property

        ''' <summary>
        ''' Reflects only the most recent LIN master Read.
        ''' </summary>
        Public ReadOnly Property BusCollisionDetected As Boolean Implements ISharedPortWrapperLIN.BusCollisionDetected
            Get
                Return bBusCollisionDetected
            End Get

        End Property

        Public ReadOnly Property MaxAvailableBaudRate As Integer Implements ISharedPortWrapperLIN.MaxAvailableBaudRate
            Get
                Return MAX_BAUDRATE
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Stops the current mode and starts the new one. Even when the target is the current mode,
        ''' the start sequence runs again, though without a stop first. Once the old mode is stopped
        ''' enLINMode is None; it becomes the new mode only if no error came back.
        ''' </summary>
        Public Function SwitchMode(ByVal oSerial As IPortWrapper, ByVal enNewBabyLINMode As ISharedPortWrapperLIN.enumLINType) As SCommunicationError Implements ISharedPortWrapperLIN.SwitchMode

            Dim Result As SCommunicationError = New SCommunicationError(ECommunicationError.NO_ERROR)
            Try
                ' The buffer flush and the stop sequence run only when the mode actually changes.
                If enLINMode <> enNewBabyLINMode Then


                    ' A buffered master write is sent before the old mode is torn down; the buffer
                    ' is emptied even if sending throws.
                    If Not oLINBufferItem Is Nothing Then
                        Try
                            TransferCommand(ReadTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.SendPackage, oLINBufferItem.TotalSize, oLINBufferItem.GetPackage())
                        Finally
                            oLINBufferItem = Nothing
                        End Try
                    End If

                    Select Case enLINMode
                        Case ISharedPortWrapperLIN.enumLINType.None
                            Result = New SCommunicationError(ECommunicationError.NO_ERROR)
                        Case ISharedPortWrapperLIN.enumLINType.UART
                            Result = StopUARTMode()
                        Case ISharedPortWrapperLIN.enumLINType.LIN_Master
                            Result = StopLINMaster()
                        Case ISharedPortWrapperLIN.enumLINType.LIN_Slave
                            Result = StopLINSlaveCommunication()
                    End Select
                    ' Returning here skips the start, and because Result is an error the Finally
                    ' leaves enLINMode at the old mode.
                    If Result.IsError Then
                        Return Result
                    End If
                    enLINMode = ISharedPortWrapperLIN.enumLINType.None
                End If

                ' Asking for None returns a protocol error. Result still holds the stop outcome,
                ' though, so when the stop succeeded the Finally records None as the mode.
                Select Case enNewBabyLINMode
                    Case ISharedPortWrapperLIN.enumLINType.None
                        Return New SCommunicationError(ECommunicationError.CHANTAL_PROTOCOL_ERROR)
                    Case ISharedPortWrapperLIN.enumLINType.UART
                        Result = StartUARTMode()
                    Case ISharedPortWrapperLIN.enumLINType.LIN_Master
                        Result = StartLINCommunication()
                    Case ISharedPortWrapperLIN.enumLINType.LIN_Slave
                        Result = StartLINSlaveCommunication()
                End Select
            Finally
                ' Runs on every exit path, including the early returns and any exception.
                If Not Result.IsError Then
                    enLINMode = enNewBabyLINMode
                End If
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Enables the LIN interface, sets the fast option by baud rate, and sends a Configure
        ''' command in UART form; the Configure reply is what is returned.
        ''' </summary>
        Private Function StartUARTMode() As SCommunicationError
            Dim oReturnValue As New SCommunicationError(ECommunicationError.NO_ERROR)

            oReturnValue = EnableLIN()

            If oReturnValue.IsError Then
                Return oReturnValue
            End If


            ' Payload layout: byte 0 is the mode, bytes 1 to 4 the baud rate in BitConverter
            ' order, then codes for data bits, stop bits and parity. At 9600 baud, 8 data bits,
            ' one stop bit and no parity on a little-endian host it is 02 80 25 00 00 03 01 00.
            Dim aPayload(7) As Byte
            aPayload(0) = EConfiguration.UART
            Array.Copy(BitConverter.GetBytes(BaudRate), 0, aPayload, 1, 4)

            ' Bytes received in an earlier session are dropped before the device starts sending
            ' new ones.
            liUartReceiveBuffer = New List(Of Byte)

            ' Codes count up from 0 for 5 data bits; any other width maps to 4.
            Select Case DataBits
                Case 5
                    aPayload(5) = 0
                Case 6
                    aPayload(5) = 1
                Case 7
                    aPayload(5) = 2
                Case 8
                    aPayload(5) = 3
                Case Else
                    aPayload(5) = 4
            End Select

            Select Case StopBits
                Case SerialPortWrapper.EStopBits.None
                    aPayload(6) = 0
                Case SerialPortWrapper.EStopBits.One
                    aPayload(6) = 1
                Case SerialPortWrapper.EStopBits.OnePointFive
                    aPayload(6) = 2
                Case SerialPortWrapper.EStopBits.Two
                    aPayload(6) = 3
                Case Else
                    aPayload(6) = 4
            End Select

            ' Even maps to 2 and Odd to 3; any other value falls back to 0, the same as None.
            Select Case Parity
                Case SerialPortWrapper.EParity.None
                    aPayload(7) = 0
                Case SerialPortWrapper.EParity.Even
                    aPayload(7) = 2
                Case SerialPortWrapper.EParity.Odd
                    aPayload(7) = 3
                Case Else
                    aPayload(7) = 0
            End Select

            ' Rates above 20000 baud turn the device's fast LIN option on and lower rates turn it
            ' off; StopUARTMode and StopLINMaster turn it off under the same test.
            If BaudRate > 20000 Then
                oReturnValue = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, {1})
            Else
                oReturnValue = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, {0})
            End If

            oReturnValue = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Configure, aPayload.Length, aPayload)

            Return oReturnValue
        End Function

        ''' <summary>
        ''' Turns fast mode off if this baud rate turned it on, then disables LIN. The fast-mode
        ''' reply is not checked; the disable result is returned.
        ''' </summary>
        Private Function StopUARTMode() As SCommunicationError
            If BaudRate > 20000 Then
                TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, {0})
            End If
            Return DisableLIN()
        End Function


        ''' <summary>
        ''' Master start sequence: enable LIN, configure the master at BaudRate, pulse to take over
        ''' the bus if needed, then put the slave into service mode.
        ''' </summary>
        Public Function StartLINCommunication() As SCommunicationError Implements ISharedPortWrapperLIN.StartLINCommunication
            Dim iReturnValue As SCommunicationError

            Dim aPayload(4) As Byte
            ' Saved so that a failed take-over restores bFirstPulse and the next start tries the
            ' pulse again.
            Dim bFirstPulseTemp As Boolean = bFirstPulse

            iReturnValue = EnableLIN()

            If iReturnValue.IsError Then
                Return iReturnValue
            End If

            ' Configuration code 1 selects the master role, matching EConfiguration.Master. For
            ' example, 19200 baud gives 01 00 4B 00 00 on a little-endian host.
            aPayload(0) = &H1
            Array.Copy(BitConverter.GetBytes(BaudRate), 0, aPayload, 1, 4)

            iReturnValue = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Configure, aPayload.Length, aPayload)

            If iReturnValue.IsError Then
                Return iReturnValue
            End If


            ' PulseNeeded is evaluated first and clears bFirstPulse even when production mode then
            ' skips the pulse.
            If PulseNeeded() AndAlso Not ModeSwitchSetting = ISharedPortWrapperLIN.enumModeSetting.ProductionMode Then
                ' The take-over command gets 1500 ms instead of the port's current read timeout.
                iReturnValue = TransferCommand(1500, EChannel.LIN, ECommand.LIN, ELINCmd.TakeOverMaster, 1, {&H0})
                If iReturnValue.IsError Then
                    bFirstPulse = bFirstPulseTemp
                    Return iReturnValue
                End If
            End If

            ' A failure to reach service mode is reported as a network error that wraps the
            ' original.
            iReturnValue = EnterServiceMode()

            If iReturnValue.IsError Then
                iReturnValue = New SCommunicationError(ECommunicationError.LIN_NETWORK_ERROR, iReturnValue)
            End If

            Return iReturnValue

        End Function

        ''' <summary>
        ''' Re-sends the master configuration at the current BaudRate without re-enabling LIN or
        ''' pulsing; it is refused outside master mode.
        ''' </summary>
        Public Function ResetBaudRate() As SCommunicationError Implements ISharedPortWrapperLIN.ResetBaudRate
            Dim iReturnValue As SCommunicationError

            If enLINMode <> ISharedPortWrapperLIN.enumLINType.LIN_Master Then
                iReturnValue = New SCommunicationError(ECommunicationError.CHANTAL_ERROR)
                Return iReturnValue
            End If


            ' The buffered write is flushed first, so it goes out at the old rate.
            If Not oLINBufferItem Is Nothing Then
                Try
                    TransferCommand(ReadTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.SendPackage, oLINBufferItem.TotalSize, oLINBufferItem.GetPackage())
                Finally
                    oLINBufferItem = Nothing
                End Try
            End If

            Dim aPayload(4) As Byte

            aPayload(0) = &H1
            Array.Copy(BitConverter.GetBytes(BaudRate), 0, aPayload, 1, 4)

            iReturnValue = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Configure, aPayload.Length, aPayload)

            If iReturnValue.IsError Then
                Return iReturnValue
            End If

            ' Unlike StartLINCommunication, this path also updates the fast LIN option.
            If BaudRate > 20000 Then
                iReturnValue = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, {1})
            Else
                iReturnValue = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, {0})
            End If

            Return iReturnValue

        End Function

        ''' <summary>
        ''' Releases the bus with GiveBackMaster, turns fast mode off, then runs the UART stop
        ''' sequence, which disables LIN; only that last result is returned.
        ''' </summary>
        Private Function StopLINMaster() As SCommunicationError
            Dim oReturnValue As New SCommunicationError(ECommunicationError.NO_ERROR)
            oReturnValue = GiveBackMaster()
            If BaudRate > 20000 Then
                TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, {0})
            End If
            oReturnValue = StopUARTMode()
            Return oReturnValue
        End Function

        ''' <summary>
        ''' Sends the service frame 255, 1 to the service PID three times through the buffering
        ''' master Write, then gives the bus 50 ms.
        ''' </summary>
        Private Function GiveBackMaster() As SCommunicationError
            Dim aData(1) As Byte
            For i As Integer = 0 To 2
                Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, New Byte() {255, 1}, 0, 2)
            Next

            Thread.Sleep(50)

            Return New SCommunicationError(ECommunicationError.NO_ERROR)
        End Function

        ''' <summary>
        ''' Called at Open and after every successful master read, so steady traffic keeps
        ''' PulseNeeded false.
        ''' </summary>
        Public Sub ResetWakeUpTime() Implements ISharedPortWrapperLIN.ResetWakeUpTime
            dtMasterPulseAvoid = DateTime.Now
        End Sub

        ''' <summary>
        ''' Clears the hardware port buffers; DiscardInBuffer, by contrast, only empties the UART
        ''' receive list.
        ''' </summary>
        Public Sub ClearBuffers() Implements ISharedPortWrapperLIN.ClearBuffers
            Me.oSerialPort.DiscardInBuffer()
            Me.oSerialPort.DiscardOutBuffer()
        End Sub

        ''' <summary>
        ''' Acts only in UART mode. The list is replaced under the lock, so the reader thread's next
        ''' append goes to the new list.
        ''' </summary>
        Public Sub DiscardInBuffer() Implements IPortWrapper.DiscardInBuffer
            If enLINMode = ISharedPortWrapperLIN.enumLINType.UART Then
                SyncLock oUartBufferLock
                    Me.liUartReceiveBuffer = New List(Of Byte)
                End SyncLock
            End If
        End Sub

        Public Sub DiscardOutBuffer() Implements IPortWrapper.DiscardOutBuffer
        End Sub

        ''' <summary>
        ''' Sends 255, 6, seconds to the service PID three times with 35 ms timeouts; the Finally
        ''' restores the previous timeouts on every exit. Values above 255 are rejected because
        ''' seconds is sent as one byte.
        ''' </summary>
        Public Function SetCommunicationTimeout(ByVal iSeconds As Integer) As SCommunicationError Implements ISharedPortWrapperLIN.SetCommunicationTimeout
            Dim oReturnValue As New SCommunicationError(ECommunicationError.NO_ERROR)

            Dim iWriteTimeout As Integer = WriteTimeout
            Dim iReadTimeout As Integer = ReadTimeout

            Try
                WriteTimeout = 35
                ReadTimeout = 35

                If iSeconds > 255 Then
                    Return New SCommunicationError(ECommunicationError.CHANTAL_INVALID_ARGUMENT_IN_COMMAND)
                End If

                For i As Integer = 0 To 2
                    ' Write returns -1 only when the mode is neither master nor None.
                    If Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, New Byte() {255, 6, CByte(iSeconds)}, 0, 3) < 0 Then
                        Return New SCommunicationError(ECommunicationError.CHANTAL_NO_RESPONSE)
                    End If
                Next
            Finally
                WriteTimeout = iWriteTimeout
                ReadTimeout = iReadTimeout
            End Try
            Return oReturnValue
        End Function

        ''' <summary>
        ''' Sends FF 02 to the service PID and carries Write's count in the result, or -1 when the
        ''' mode does not allow writes. In master mode Write only buffers the frame, so it goes out
        ''' with the next write or read.
        ''' </summary>
        Public Function EnterServiceMode() As SCommunicationError Implements ISharedPortWrapperLIN.EnterServiceMode
            Dim iRead As Integer
            Dim aData(1) As Byte
            aData(0) = &HFF
            aData(1) = &H2

            iRead = Me.Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, aData, 0, 2)
            If iRead < 0 Then
                Return New SCommunicationError(ECommunicationError.CHANTAL_NO_RESPONSE, iRead)
            Else
                Return New SCommunicationError(ECommunicationError.NO_ERROR, iRead)
            End If
        End Function

        ''' <summary>
        ''' Slave start: enables LIN and sends only the slave configuration code 0; no baud rate is
        ''' sent.
        ''' </summary>
        Public Function StartLINSlaveCommunication() As SCommunicationError Implements ISharedPortWrapperLIN.StartLINSlaveCommunication
            Dim iReturnValue As SCommunicationError

            iReturnValue = EnableLIN()

            If iReturnValue.IsError Then
                Return iReturnValue
            End If

            iReturnValue = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Configure, 1, {EConfiguration.Slave})

            Return iReturnValue

        End Function

        Public Function StopLINSlaveCommunication() As SCommunicationError Implements ISharedPortWrapperLIN.StopLINSlaveCommunication
            Return DisableLIN()
        End Function


        ''' <summary>
        ''' Affects only the next LIN master Write, which clears the flag.
        ''' </summary>
        Public Sub ForceInstantSend() Implements ISharedPortWrapperLIN.ForceInstantSend
            bForceInstantSend = True
        End Sub

        ''' <summary>
        ''' Defaults are 20000 baud, 8 data bits, no parity, stop bits None and a 15 ms read
        ''' timeout. The serial port and both per-channel tables are created here, and derived
        ''' classes can reach the tables because they are protected.
        ''' </summary>
        Public Sub New()
            Me.BaudRate = 20000
            Me.DataBits = 8
            Me.Parity = SerialPortWrapper.EParity.None
            Me.StopBits = SerialPortWrapper.EStopBits.None
            Me.DtrEnable = False
            Me.ParityReplace = 0
            Me.Encoding = System.Text.Encoding.ASCII
            Me.ReadBufferSize = 0
            Me.WriteBufferSize = 0
            Me.ReadTimeout = 15
            Me.AutoDisconnectBusSystem = C_AUTODISCONNECT
            Me.ModeSwitchSetting = ISharedPortWrapperLIN.enumModeSetting.Standard

            oSerialPort = New SerialPortWrapper
            dicParseLookUp = New Dictionary(Of EChannel, ParseInformation)
            dicParseLookUp.Add(EChannel.LIN, New ParseInformation(AddressOf ParseLIN))
            dicParseLookUp.Add(EChannel.USniff, New ParseInformation(AddressOf ParseUSniff))

            dicNacCheck = New Dictionary(Of EChannel, NackCheck)
            dicNacCheck.Add(EChannel.LIN, New NackCheck(AddressOf LINNacCheck))
            dicNacCheck.Add(EChannel.USniff, New NackCheck(AddressOf UsniffNacCheck))

        End Sub

#Region "IPortWrapper"
        ''' <summary>
        ''' LIN master read: asks the device to receive a 9-byte response to the given ID, first
        ''' sending any buffered write in the same command. Returns count on success, -1 outside
        ''' master mode, -2 on a transfer failure or non-ACK reply, and -4 on a checksum mismatch.
        ''' </summary>
        Public Function Read(ByVal aAddress() As Byte, ByRef aBuffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read

            Dim oReadValue() As Byte
            Dim sLINTraceAddress As String = "Read: " & aAddress(0).ToString("X2") & " :"
            ' Receives the protected ID, 8 data bytes and checksum copied from the reply.
            Dim aLinFrame(UART_PACKAGE_SIZE - 1) As Byte
            Dim iDataLength As Integer = (UART_PACKAGE_SIZE - 2)
            Dim iTimeout As Integer = 500

            If enLINMode <> ISharedPortWrapperLIN.enumLINType.LIN_Master Then
                Return -1
            End If

            Dim bBufferItemFilledIn As Boolean = False
            Dim aData() As Byte
            ' Combined layout: the buffered item's counter, timeout and payload size; then this
            ' read's counter, ReadTimeout byte, expected length 9 and protected ID; then the
            ' buffered ID, with its data from byte 8. An 8-byte buffered write makes a 16-byte
            ' command.
            If Not oLINBufferItem Is Nothing Then
                bBufferItemFilledIn = True

                ReDim aData(3 + 1 + oLINBufferItem.TotalSize - 1)
                aData(0) = oLINBufferItem.iPackageCounter
                aData(1) = oLINBufferItem.iTimeout
                aData(2) = oLINBufferItem.PayLoadSize
                aData(3) = iPkgCounter And &HFF
                aData(4) = ReadTimeout And &HFF

                aData(5) = iDataLength + 1
                aData(6) = CalcLINPID(aAddress(0))
                aData(7) = oLINBufferItem.iPID

                Array.Copy(oLINBufferItem.aData, 0, aData, 8, oLINBufferItem.iSize)


            Else
                ' Plain receive command: counter, ReadTimeout byte, expected length 9 and
                ' protected ID.
                bBufferItemFilledIn = False

                ReDim aData(4 - 1)
                aData(0) = iPkgCounter And &HFF
                aData(1) = ReadTimeout And &HFF

                aData(2) = iDataLength + 1
                aData(3) = CalcLINPID(aAddress(0))
            End If
            ' The counter wraps from 255 back to 0.
            iPkgCounter += 1
            If iPkgCounter > 255 Then
                iPkgCounter = 0
            End If


            Dim result As SCommunicationError

            If bBufferItemFilledIn Then
                ' The timeout is 500 ms unless the two device-side timeouts sum above 100;
                ' ReadTimeout 15 plus a buffered 100 gives 615 ms.
                If ReadTimeout + oLINBufferItem.iTimeout > 100 Then
                    iTimeout = 500 + ReadTimeout + oLINBufferItem.iTimeout
                End If
                'send and receive after 500ms blank
                Try
                    ' The expected reply payload is 13 bytes, with ACK first and the LIN frame at
                    ' offsets 3 to 12.
                    result = TransferData(iTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.SendReceivePackage, aData.Length, aData, 4 + iDataLength + 1, oReadValue)

                    If result.IsError OrElse oReadValue(0) <> &H6 Then
                        If oReadValue.Length > 0 Then
                            ' A second reply byte of 7 matches EErrorCodes.LineCollision.
                            bBusCollisionDetected = (oReadValue(1) = &H7)
                        End If

                        Return -2
                    End If
                Finally

                    ' The buffered write is consumed whether or not the combined command
                    ' succeeded.
                    oLINBufferItem = Nothing
                End Try
            Else


                If ReadTimeout > 100 Then
                    iTimeout = 500 + ReadTimeout
                End If

                result = TransferData(iTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.ReceivePackage, aData.Length, aData, 4 + iDataLength + 1, oReadValue)

                If result.IsError OrElse oReadValue(0) <> &H6 Then
                    If oReadValue.Length > 0 Then
                        bBusCollisionDetected = (oReadValue(1) = &H7)
                    End If

                    Return -2
                End If
            End If

            bBusCollisionDetected = False

            ' Reply bytes 3 to 12 form the frame: protected ID, 8 data bytes, checksum.
            Array.Copy(oReadValue, 3, aLinFrame, 0, 1 + iDataLength + 1)

            ' The checksum covers the protected ID and the data bytes and is compared against the
            ' last frame byte.
            If CalcLINCheckSum(aLinFrame) <> aLinFrame(9) Then
                Return -4
            End If
            ' aBuffer is reallocated to exactly count bytes, taken from the data bytes after the
            ' ID; offset is not applied.
            ReDim aBuffer(count - 1)
            Array.Copy(aLinFrame, 1, aBuffer, 0, count)

            ' A successful read counts as bus activity for PulseNeeded.
            ResetWakeUpTime()
            Return count

        End Function



        ''' <summary>
        ''' UART read: waits up to the port's read timeout for count bytes in the receive list, then
        ''' removes them in arrival order. Returns -1 outside UART mode and -2 if too few bytes
        ''' arrived, in which case the list is left untouched.
        ''' </summary>
        Public Function Read(ByRef buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read
            ReDim buffer(count - 1)

            If enLINMode <> ISharedPortWrapperLIN.enumLINType.UART Then
                Return -1
            End If

            ' Polls every millisecond; the count is checked again under the lock before any byte
            ' is taken.
            Dim dtTimeOut As DateTime = DateTime.Now.AddMilliseconds(oSerialPort.ReadTimeout)
            Do While liUartReceiveBuffer.Count < count AndAlso dtTimeOut > DateTime.Now
                Thread.Sleep(1)
            Loop

            SyncLock oUartBufferLock
                If liUartReceiveBuffer.Count < count Then
                    Return -2
                End If

                For i As Integer = 0 To count - 1
                    buffer(i) = liUartReceiveBuffer(0)
                    liUartReceiveBuffer.RemoveAt(0)
                Next
            End SyncLock

            Return count

        End Function

        ''' <summary>
        ''' Delegates to the byte read and decodes with Encoding. On failure buffer stays empty; on
        ''' success it is sized offset + count with the characters placed from offset.
        ''' </summary>
        Public Function Read(ByRef buffer() As Char, ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read

            ReDim buffer(-1)

            Dim oData(count - 1) As Byte

            Dim iReturn As Integer = Read(oData, offset, count)

            If iReturn >= 0 Then
                Dim oConverted() As Char = Me.Encoding.GetChars(oData)
                ReDim buffer(offset + count - 1)
                Array.Copy(oConverted, 0, buffer, offset, If(oConverted.Length >= count, count, oConverted.Length))
            End If

            Return iReturn

        End Function

        ''' <summary>
        ''' Nothing converts to 0 for a Byte, so a failed read returns 0.
        ''' </summary>
        Public Function ReadByte() As Byte Implements IPortWrapper.ReadByte

            Dim oDataOut(0) As Byte

            If Read(oDataOut, 0, 1) >= 1 Then
                Return oDataOut(0)
            End If

            Return Nothing

        End Function

        ''' <summary>
        ''' UART write: prefixes the bytes with ReadTimeout as a little-endian word and with count,
        ''' then sends them with UartTransferData without waiting for a reply. Received data comes
        ''' back later through ParseLIN. For ReadTimeout 300 the prefix starts 2C 01.
        ''' </summary>
        Public Sub Write(ByVal aBuffer() As Byte, ByVal offset As Integer, ByVal count As Integer) Implements IPortWrapper.Write

            If enLINMode = ISharedPortWrapperLIN.enumLINType.UART OrElse enLINMode = ISharedPortWrapperLIN.enumLINType.None Then
                Dim aData((3 + count) - 1) As Byte
                Dim iReadTimeout As Integer = oSerialPort.ReadTimeout
                aData(0) = ReadTimeout And &HFF
                aData(1) = (ReadTimeout And &HFF00) >> 8
                aData(2) = count
                Array.Copy(aBuffer, 0, aData, 3, count)
                Write(EChannel.LIN, ECommand.LIN, ELINCmd.UartTransferData, aData.Length, aData)
            End If

        End Sub

        ''' <summary>
        ''' LIN master write with one-deep buffering. It builds an item for this frame, sends any
        ''' previously buffered item and keeps the new one, so each frame leaves with the next
        ''' write, read, mode switch or baud reset. Returns count, or -1 for a wrong mode or a
        ''' failed send.
        ''' </summary>
        Public Function Write(ByVal aAddress() As Byte, ByVal aBuffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Write

            Dim iPayLoadLength As Integer = 8

            If enLINMode <> ISharedPortWrapperLIN.enumLINType.LIN_Master AndAlso enLINMode <> ISharedPortWrapperLIN.enumLINType.None Then
                Return -1
            End If

            Dim aData(iPayLoadLength + 3) As Byte

            Dim iWriteTimeout As Integer = oSerialPort.ReadTimeout

            Dim sLINTraceAddress As String = aAddress(0).ToString("X2") & " : "

            Dim oBufferItem As New LINBufferItem
            oBufferItem.iPackageCounter = (iPkgCounter And &HFF)
            oBufferItem.iTimeout = (Me.WriteTimeout And &HFF)
            oBufferItem.iSize = count
            oBufferItem.iPID = CalcLINPID(aAddress(0))
            oBufferItem.aData = aBuffer

            iPkgCounter += 1

            Dim result As SCommunicationError
            If iPkgCounter > 255 Then
                iPkgCounter = 0
            End If

            ' An instant send transmits at once instead of buffering: the already buffered item if
            ' there is one, otherwise the new item.
            If Me.bForceInstantSend Then
                Me.bForceInstantSend = False
                If Not oLINBufferItem Is Nothing Then
                    result = TransferCommand(iWriteTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.SendPackage, oLINBufferItem.TotalSize, oLINBufferItem.GetPackage())
                    If result.IsError Then
                        Return -1
                    End If
                Else
                    result = TransferCommand(iWriteTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.SendPackage, oBufferItem.TotalSize, oBufferItem.GetPackage())
                    If result.IsError Then
                        Return -1
                    End If
                End If
            ElseIf oLINBufferItem Is Nothing Then
                ' The first write after a flush is only buffered.
                oLINBufferItem = oBufferItem
            Else
                ' The new item replaces the old one even when sending the old one fails.
                Try
                    result = TransferCommand(iWriteTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.SendPackage, oLINBufferItem.TotalSize, oLINBufferItem.GetPackage())
                    If result.IsError Then
                        Return -1
                    End If
                Finally
                    oLINBufferItem = oBufferItem
                End Try
            End If

            Return count
        End Function

        ''' <summary>
        ''' Encodes with ASCII regardless of the Encoding property and hands the whole byte array to
        ''' the UART write.
        ''' </summary>
        Public Sub Write(ByVal buffer() As Char, ByVal offset As Integer, ByVal count As Integer) Implements IPortWrapper.Write
            Dim baWriteBuffer() As Byte = System.Text.Encoding.ASCII.GetBytes(buffer)
            Write(baWriteBuffer, offset, baWriteBuffer.Length)
        End Sub

        ''' <summary>
        ''' UART request-reply: writes and then reads with the UART overloads; returns -1 outside
        ''' UART mode.
        ''' </summary>
        Public Function TransferData(ByVal WriteBuffer() As Byte, ByVal WriteOffset As Integer, ByVal WriteCount As Integer, ByRef ReadBuffer() As Byte, ByVal ReadOffset As Integer, ByVal ReadCount As Integer) As Integer Implements IPortWrapper.TransferData
            ReDim ReadBuffer(-1)

            If enLINMode <> ISharedPortWrapperLIN.enumLINType.UART Then
                Return -1
            End If

            Write(WriteBuffer, WriteOffset, WriteCount)
            Return Read(ReadBuffer, ReadOffset, ReadCount)
        End Function

#End Region

        ''' <summary>
        ''' The Enable subcommand with 1 turns the device's LIN interface on; DisableLIN sends 0 to
        ''' turn it off.
        ''' </summary>
        Private Function EnableLIN() As SCommunicationError
            Return TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Enable, 1, {&H1})
        End Function

        Private Function DisableLIN() As SCommunicationError
            Return TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Enable, 1, {&H0})
        End Function

        ''' <summary>
        ''' True when more than AutoDisconnectBusSystem seconds have passed since the last
        ''' ResetWakeUpTime, or when a first pulse is owed; calling it clears bFirstPulse. With the
        ''' default 5 s and a last reset 6 s ago it returns True.
        ''' </summary>
        Private Function PulseNeeded() As Boolean
            Dim result As Boolean = (DateTime.Now() - dtMasterPulseAvoid).TotalSeconds > AutoDisconnectBusSystem Or bFirstPulse
            bFirstPulse = False
            Return result
        End Function

#Region "TransferProtocol"
        ''' <summary>
        ''' Same as the overload below, but with the port read timeout temporarily replaced; the old
        ''' value is restored even on an exception. That timeout bounds WaitForBytesReceived.
        ''' </summary>
        Protected Function TransferCommand(ByVal iTimeout As Integer, ByVal eChannel As EChannel, ByVal eCmd As ECommand, ByVal eSubCmd As [Enum], ByVal iWriteLength As Integer, ByVal aWriteData() As Byte) As SCommunicationError
            Dim iReadTimeout As Integer = oSerialPort.ReadTimeout
            Try
                oSerialPort.ReadTimeout = iTimeout
                Return TransferCommand(eChannel, eCmd, eSubCmd, iWriteLength, aWriteData)
            Finally
                oSerialPort.ReadTimeout = iReadTimeout
            End Try
        End Function


        ''' <summary>
        ''' One-byte status exchange. Reply byte 0 of ACK or PENDING is success, and NAK is mapped
        ''' through its second byte to a communication error. Any other byte, or a NAK without a
        ''' code, gives CHANTAL_LIN_DISABLED.
        ''' </summary>
        Protected Function TransferCommand(ByVal eChannel As EChannel, ByVal eCmd As ECommand, ByVal eSubCmd As [Enum], ByVal iWriteLength As Integer, ByVal aWriteData() As Byte) As SCommunicationError
            Dim result As SCommunicationError

            Dim aReadData(0) As Byte

            ' Read accepts a reply longer than requested and returns all of it, which is how the
            ' NAK code in byte 1 becomes visible.
            result = TransferData(eChannel, eCmd, eSubCmd, iWriteLength, aWriteData, 1, aReadData)

            If result.IsError Then
                Return result
            End If

            If aReadData(0) = ACK Then
                Return New SCommunicationError(ECommunicationError.NO_ERROR)
            ElseIf aReadData(0) = PENDING Then
                Return New SCommunicationError(ECommunicationError.NO_ERROR)
            ElseIf aReadData(0) = NAK Then
                If aReadData.Length > 1 Then
                    Select Case aReadData(1)
                        Case EErrorCodes.LinNotEnabled
                            ShowVerboseDebugMessage("Return NAK: " & EErrorCodes.LinNotEnabled.ToString, -1)
                            Return New SCommunicationError(ECommunicationError.CHANTAL_LIN_DISABLED)
                        Case EErrorCodes.NotInSleep
                            ShowVerboseDebugMessage("Return NAK: " & EErrorCodes.NotInSleep.ToString, -1)
                            Return New SCommunicationError(ECommunicationError.CHANTAL_WRONG_STATE)
                        Case EErrorCodes.ModeUnsupported
                            ShowVerboseDebugMessage("Return NAK: " & EErrorCodes.ModeUnsupported.ToString, -1)
                            Return New SCommunicationError(ECommunicationError.CHANTAL_WRONG_STATE)
                        Case EErrorCodes.InvalidConfiguration
                            ShowVerboseDebugMessage("Return NAK: " & EErrorCodes.InvalidConfiguration.ToString, -1)
                            Return New SCommunicationError(ECommunicationError.CHANTAL_INVALID_CONFIGURATION)
                        Case EErrorCodes.DriverBusy
                            ShowVerboseDebugMessage("Return NAK: " & EErrorCodes.DriverBusy.ToString, -1)
                            Return New SCommunicationError(ECommunicationError.CHANTAL_LIN_DISABLED)
                        Case EErrorCodes.LineCollision
                            ShowVerboseDebugMessage("Return NAK: " & EErrorCodes.LineCollision.ToString, -1)
                            Return New SCommunicationError(ECommunicationError.LIN_LINE_COLLISSION)
                        Case EErrorCodes.InternalError
                            ShowVerboseDebugMessage("Return NAK: " & EErrorCodes.InternalError.ToString, -1)
                            Return New SCommunicationError(ECommunicationError.CHANTAL_LIN_DISABLED)
                        Case EErrorCodes.BufferFull
                            ShowVerboseDebugMessage("Return NAK: " & EErrorCodes.BufferFull.ToString, -1)
                            Return New SCommunicationError(ECommunicationError.CHANTAL_WRONG_STATE)
                        Case EErrorCodes.Timeout
                            ShowVerboseDebugMessage("Return NAK: " & EErrorCodes.Timeout.ToString, -1)
                            Return New SCommunicationError(ECommunicationError.CHANTAL_COMMUNICATION_TIME_OUT)
                        Case Else
                            ShowVerboseDebugMessage("Return NAK: " & aReadData(1).ToString, -1)
                            Return New SCommunicationError(ECommunicationError.CHANTAL_LIN_DISABLED)
                    End Select
                Else
                    Return New SCommunicationError(ECommunicationError.CHANTAL_LIN_DISABLED)
                End If
            Else
                Return New SCommunicationError(ECommunicationError.CHANTAL_LIN_DISABLED)
            End If

        End Function

        ''' <summary>
        ''' Timeout wrapper around the core exchange; the port's previous read timeout is restored
        ''' in Finally.
        ''' </summary>
        Protected Function TransferData(ByVal iTimeout As Integer, ByVal eChannel As EChannel, ByVal eCmd As ECommand, ByVal eSubCmd As [Enum], ByVal iWriteLength As Integer, ByVal aWriteData() As Byte, ByVal iReadLength As Integer, ByRef aReadData() As Byte) As SCommunicationError
            Dim iReadTimeout As Integer = oSerialPort.ReadTimeout
            Try
                oSerialPort.ReadTimeout = iTimeout
                Return TransferData(eChannel, eCmd, eSubCmd, iWriteLength, aWriteData, iReadLength, aReadData)
            Finally
                oSerialPort.ReadTimeout = iReadTimeout
            End Try
        End Function

        ''' <summary>
        ''' Core exchange: waits up to 1500 ms for oSyncLock, then writes the frame and reads the
        ''' matching reply. Failing to get the lock gives a timeout error, and exceptions become
        ''' GENERAL_ERROR_TRANSFER.
        ''' </summary>
        Protected Function TransferData(ByVal eChannel As EChannel, ByVal eCmd As ECommand, ByVal eSubCmd As [Enum], ByVal iWriteLength As Integer, ByVal aWriteData() As Byte, ByVal iReadLength As Integer, ByRef aReadData() As Byte) As SCommunicationError
            Dim result As SCommunicationError = New SCommunicationError(ECommunicationError.NO_ERROR)

            ReDim aReadData(-1)


            If Monitor.TryEnter(oSyncLock, 1500) Then
                Try
                    ' The filter is armed and the old package cleared before writing, so the
                    ' reader thread already captures a reply that arrives quickly.
                    If bThreadIsRunning Then
                        ReDim aPendingPackage(-1)
                        Me.tPendingFilter = New Tuple(Of EChannel, ECommand, [Enum])(eChannel, eCmd, eSubCmd)
                        Me.bPendingRequest = True
                    End If

                    Write(eChannel, eCmd, eSubCmd, iWriteLength, aWriteData)

                    Return Read(eChannel, eCmd, eSubCmd, iReadLength, aReadData)

                Catch ex As Exception
                    Return New SCommunicationError(ECommunicationError.GENERAL_ERROR_TRANSFER, ex)
                Finally
                    Monitor.Exit(oSyncLock)
                End Try
            Else
                result = New SCommunicationError(ECommunicationError.CHANTAL_COMMUNICATION_TIME_OUT)
            End If

            Return result

        End Function
#End Region

#Region "EncodeFrame"

        ''' <summary>
        ''' A reply frame is start byte, channel, command, subcommand, length, payload and CRC,
        ''' which is 6 bytes plus the payload; one requested byte means waiting for 7.
        ''' </summary>
        Private Function Read(ByVal eChannel As EChannel, ByVal eCmd As ECommand, ByVal eSubCmd As [Enum], ByVal iBytesToRead As Integer, ByRef aReadData() As Byte) As SCommunicationError
            Dim iBytesToReceive As Integer = (1 + 1 + 1 + 1 + 1 + iBytesToRead + 1)
            Dim aBuffer(iBytesToReceive) As Byte

            ReDim aReadData(-1)

            If WaitForBytesReceived(iBytesToReceive) Then
                ' While the reader thread runs, the frame is taken from aPendingPackage, which
                ' ThreadFunc filled for this request. Otherwise it is read straight from the port,
                ' as during Open.
                If bThreadIsRunning Then
                    ReDim aBuffer(Me.aPendingPackage.Length - 1)
                    Array.Copy(Me.aPendingPackage, 0, aBuffer, 0, aBuffer.Length)
                    ReDim Me.aPendingPackage(-1)
                Else
                    Try

                        oSerialPort.Read(aBuffer, 0, iBytesToReceive)

                    Catch exRead As Exception
                        ShowVerboseDebugMessage("Read Failed: " & exRead.Message, -1)
                        Return New SCommunicationError(ECommunicationError.GENERAL_ERROR_TRANSFER, exRead)
                    End Try
                End If

                If aBuffer(0) <> STARTBYTE Then
                    Return New SCommunicationError(ECommunicationError.CHANTAL_PROTOCOL_ERROR) 'incomplete package!!!
                End If

                ' The CRC covers channel through payload, skipping the start byte and the CRC
                ' itself.
                Dim bCRC8 As Byte = CalcCRC8(1, aBuffer, aBuffer.Length - 2)


                If aBuffer(aBuffer.Length - 1) <> bCRC8 Then
                    Return New SCommunicationError(ECommunicationError.CHANTAL_COM_CHECKSUM_ERROR) 'incomplete package!!!
                End If

                ' A reply for another channel, command or subcommand, or one shorter than
                ' requested, is rejected with the checksum error code.
                If (aBuffer(1) <> eChannel OrElse _
                    aBuffer(2) <> eCmd OrElse _
                    aBuffer(3) <> Convert.ToByte(eSubCmd) OrElse _
                    aBuffer(4) < iBytesToRead) Then
                    Return New SCommunicationError(ECommunicationError.CHANTAL_COM_CHECKSUM_ERROR)
                End If


                ' Copies the full announced payload, which may be longer than requested.
                ReDim aReadData(aBuffer(4) - 1)
                Array.Copy(aBuffer, 5, aReadData, 0, aReadData.Length)

                Me.dtLastReceivedPackage = DateTime.Now

                ShowVerboseDebugMessage("Read: " & eChannel.ToString & ", " & eCmd.ToString & ", " & eSubCmd.ToString & ", " & BitConverter.ToString(aReadData), -1)

                Return New SCommunicationError(ECommunicationError.NO_ERROR, aReadData.Length)

            End If
            ' After a timeout, the payload of a recorded NAK frame is handed back in aReadData,
            ' but the result is still an incomplete-frame error.
            If Not Me.aLastErrorPackage Is Nothing Then

                ReDim aReadData(Me.aLastErrorPackage(4) - 1)
                Array.Copy(Me.aLastErrorPackage, 5, aReadData, 0, aReadData.Length)
                Me.aLastErrorPackage = Nothing
            End If


            ShowVerboseDebugMessage("Received too less bytes!", -1)
            Return New SCommunicationError(ECommunicationError.CHANTAL_COM_INCOMPLETE_FRAME)
        End Function

        Protected Sub Write(ByVal eChannel As EChannel, ByVal eCmd As ECommand, ByVal eSubCmd As [Enum], ByVal aWriteData() As Byte)
            Write(eChannel, eCmd, eSubCmd, aWriteData.Length, aWriteData)
        End Sub

        ''' <summary>
        ''' Packs channel, command, subcommand and a one-byte length ahead of the data. Enable with
        ''' data 1 on the LIN channel gives 0A 02 03 01 01.
        ''' </summary>
        Protected Sub Write(ByVal eChannel As EChannel, ByVal eCmd As ECommand, ByVal eSubCmd As [Enum], ByVal iBytesToWrite As Integer, ByVal aWriteData() As Byte)

            Dim aOutput(3 + iBytesToWrite) As Byte

            ShowVerboseDebugMessage("Write: " & eChannel.ToString & ", " & eCmd.ToString & ", " & eSubCmd.ToString & ", " & BitConverter.ToString(aWriteData), -1)

            aOutput(0) = eChannel
            aOutput(1) = eCmd
            aOutput(2) = Convert.ToByte(eSubCmd)
            aOutput(3) = iBytesToWrite

            Array.Copy(aWriteData, 0, aOutput, 4, iBytesToWrite)

            Write(aOutput)

        End Sub

        ''' <summary>
        ''' Adds the start byte and a trailing CRC8 over the payload, so 0A 02 03 01 01 becomes 55
        ''' 0A 02 03 01 01 followed by the CRC.
        ''' </summary>
        Private Sub Write(ByVal aPayLoadData() As Byte)
            Dim iPackageLength As Integer = aPayLoadData.Length + 2
            Dim aPackage(iPackageLength - 1) As Byte

            aPackage(0) = STARTBYTE
            Array.Copy(aPayLoadData, 0, aPackage, 1, aPayLoadData.Length)
            aPackage(iPackageLength - 1) = CalcCRC8(0, aPayLoadData, aPayLoadData.Length)
            Write(iPackageLength, aPackage)
        End Sub

        ''' <summary>
        ''' Sixteen-entry lookup table that CalcCRC8 indexes by 4-bit values.
        ''' </summary>
        Private Shared ReadOnly aCrc8TableStandard() As Byte = {&H0, &H8D, &H97, &H1A, &HA3, &H2E, &H34, &HB9, &HCB, &H46, &H5C, &HD1, &H68, &HE5, &HFF, &H72}

        ''' <summary>
        ''' CRC8 over iByteCount bytes from iStartIndex, starting from 0xFF and consuming each byte
        ''' as two 4-bit table steps. Senders start at index 0 of the bare payload; receivers start
        ''' at 1 to skip the start byte.
        ''' </summary>
        Private Function CalcCRC8(ByVal iStartIndex As Integer, ByVal aData() As Byte, ByVal iByteCount As Integer) As Byte
            Dim iCRC As UInteger = &HFF

            For i As Integer = iStartIndex To ((iStartIndex + iByteCount) - 1)

                iCRC = ((aCrc8TableStandard(((iCRC Xor aData(i)) And &HFF) >> 4) Xor ((iCRC << 4) And &HFF)) And &HFF)

                iCRC = ((aCrc8TableStandard((iCRC Xor (aData(i) << 4)) >> 4) Xor ((iCRC << 4) And &HFF)) And &HFF)

            Next

            Return iCRC

        End Function

        ''' <summary>
        ''' Write errors are only logged; the caller then times out waiting for a reply.
        ''' </summary>
        Private Sub Write(ByVal iBytesToWrite As Integer, ByVal aWriteData() As Byte)
            Try
                Me.oSerialPort.Write(aWriteData, 0, iBytesToWrite)

            Catch exWrite As Exception
                ShowVerboseDebugMessage("Failed Sending: " & exWrite.Message, -1)
            End Try
        End Sub

        ''' <summary>
        ''' Polls every millisecond until iByteCount bytes are available or the port's read timeout
        ''' passes. It counts aPendingPackage while the reader thread runs and the port otherwise;
        ''' in thread mode it also stops once the thread clears bPendingRequest.
        ''' </summary>
        Private Function WaitForBytesReceived(ByVal iByteCount As Integer) As Boolean
            Dim dtTimeOut As DateTime = DateTime.Now.AddMilliseconds(oSerialPort.ReadTimeout)

            If bThreadIsRunning Then
                Do While aPendingPackage.Length < iByteCount AndAlso Me.bPendingRequest
                    If dtTimeOut < DateTime.Now Then
                        Exit Do
                    End If
                    Thread.Sleep(1)
                Loop

                Return aPendingPackage.Length >= iByteCount
            Else

                Try
                    Do While oSerialPort.BytesToRead < iByteCount
                        If dtTimeOut < DateTime.Now Then
                            Exit Do
                        End If
                        Thread.Sleep(1)
                    Loop
                    Return oSerialPort.BytesToRead >= iByteCount
                Catch exWaitBytes As Exception
                    ShowVerboseDebugMessage("WaitForBytes Failed: " & exWaitBytes.Message, -1)
                    Return False
                End Try
            End If

        End Function

#End Region


#Region "LINProtocol"

        ''' <summary>
        ''' Adds the LIN parity bits to a 6-bit ID: bit 6 is the XOR of bits 0, 1, 2 and 4, and bit
        ''' 7 the inverted XOR of bits 1, 3, 4 and 5. 0x3D gives 0x7D and 0x3C comes back unchanged;
        ''' input bits above 5 are kept as given.
        ''' </summary>
        Private Shared Function CalcLINPID(ByVal iPID As Integer) As Byte
            Dim bit0 As Boolean = ((iPID And &H1) >> 0) = 1
            Dim bit1 As Boolean = ((iPID And &H2) >> 1) = 1
            Dim bit2 As Boolean = ((iPID And &H4) >> 2) = 1
            Dim bit3 As Boolean = ((iPID And &H8) >> 3) = 1
            Dim bit4 As Boolean = ((iPID And &H10) >> 4) = 1
            Dim bit5 As Boolean = ((iPID And &H20) >> 5) = 1

            Dim sBit As Boolean = bit0 Xor bit1 Xor bit2 Xor bit4
            Dim xBit As Boolean = Not (bit1 Xor bit3 Xor bit4 Xor bit5)

            Return iPID Or (IIf(sBit, &H40, 0)) Or (IIf(xBit, &H80, 0))

        End Function


        ''' <summary>
        ''' Sums all bytes but the last, folding each carry back into the low byte, then inverts.
        ''' With 01, FF the sum goes 1, then 0x100 folds to 1, so the result is FE. Read passes the
        ''' 10-byte frame, so the ID is included.
        ''' </summary>
        Private Function CalcLINCheckSum(ByVal aPackage() As Byte) As Byte
            Dim iCheckSum As UInteger = 0
            Dim t As UInteger

            For i As Integer = 0 To aPackage.Length - 1 - 1
                t = iCheckSum + aPackage(i)
                iCheckSum = (t And &HFF) + ((t And &HF00) >> 8)
                If iCheckSum = &H100 Then
                    iCheckSum = 1
                End If
            Next

            Return Not CType(iCheckSum, Byte)

        End Function

#End Region

        ''' <summary>
        ''' Runs on the reader thread for LIN frames with command 2. Traffic frames (subcommand 4)
        ''' carry a 32-bit device timestamp, a byte whose low 6 bits are the ID, the data and one
        ''' more byte, and are raised as SlaveReceivePackage. UART data frames are appended to the
        ''' receive list.
        ''' </summary>
        Private Sub ParseLIN(ByVal bChannel As Byte, ByVal bCommand As Byte, ByVal bSubCommand As Byte, ByVal iPayLoadSize As Integer, ByVal aData() As Byte)
            If bCommand <> &H2 Then
                Exit Sub
            End If

            Select Case bSubCommand
                Case &H4
                    Dim eventArgs As Communication.LINEventArgs
                    Dim iTimeStamp As UInt32 = BitConverter.ToUInt32(aData, 0)

                    ' Every traffic frame feeds the drift correction before its own timestamp is
                    ' converted.
                    CheckTimeDrift(iTimeStamp)
                    ' A payload under 6 bytes produces an event with no data.
                    If iPayLoadSize < 6 Then
                        eventArgs = New Communication.LINEventArgs(CByte(aData(4) And &H3F), GetDateTimeSamp(iTimeStamp), New Byte() {})
                    Else
                        Dim aLINData() As Byte

                        ReDim aLINData(iPayLoadSize - 6 - 1)
                        Array.Copy(aData, 5, aLINData, 0, iPayLoadSize - 6)

                        eventArgs = New Communication.LINEventArgs(CByte(aData(4) And &H3F), GetDateTimeSamp(iTimeStamp), aLINData)
                    End If
                    RaiseEvent SlaveReceivePackage(Me, eventArgs)

                Case ELINCmd.UartTransferData
                    ' A UART payload must start with ACK followed by a byte count equal to the
                    ' rest of the payload; 06 02 41 42 appends 41 42.
                    If aData.Length < 1 OrElse aData(0) <> &H6 OrElse aData(1) <> aData.Length - 2 Then
                        Return
                    Else
                        SyncLock oUartBufferLock
                            For i As Integer = 2 To aData.Length - 1
                                Me.liUartReceiveBuffer.Add(aData(i))
                            Next
                        End SyncLock
                    End If

            End Select
        End Sub

        Private Sub ParseUSniff(ByVal bChannel As Byte, ByVal bCommand As Byte, ByVal bSubCommand As Byte, ByVal iPayLoadSize As Integer, ByVal aData() As Byte)
        End Sub

        ''' <summary>
        ''' NAK frames are recorded for every LIN subcommand except Traffic, and for frames of any
        ''' other channel or command.
        ''' </summary>
        Private Function LINNacCheck(ByVal aPayload() As Byte) As Boolean
            If aPayload(1) = EChannel.LIN AndAlso aPayload(2) = ECommand.LIN Then
                Select Case aPayload(3)
                    Case ELINCmd.Traffic
                        Return False
                    Case Else
                        Return True
                End Select

            End If
            Return True
        End Function

        Private Function UsniffNacCheck(ByVal aPayload() As Byte) As Boolean
            If aPayload(1) = EChannel.USniff AndAlso aPayload(2) = ECommand.USniff Then
                Select Case aPayload(3)
                    Case EUSniffCmd.GetTimeStamp
                        Return False
                    Case Else
                        Return True
                End Select

            End If
            Return True
        End Function


        ''' <summary>
        ''' Drift is now minus the converted timestamp. Values within ±250 ms are kept, lower values
        ''' are recorded as -10 and higher ones as C_MAX_TIME_CORRECTION. On the 21st sample the
        ''' mean, clamped to -10..10 ms, shifts the anchor; a mean of 4 ms makes later timestamps
        ''' convert 4 ms later.
        ''' </summary>
        Protected Sub CheckTimeDrift(ByVal iTimeStamp As UInt32)
            Dim dLatestDrift As Double = (DateTime.Now - GetDateTimeSamp(iTimeStamp)).TotalMilliseconds

            If -250 < dLatestDrift AndAlso dLatestDrift < 250 Then
                liLatestTimeStampDrift.Add(dLatestDrift)
            ElseIf dLatestDrift < -250 Then
                liLatestTimeStampDrift.Add(-10)
            Else
                liLatestTimeStampDrift.Add(C_MAX_TIME_CORRECTION)
            End If

            If liLatestTimeStampDrift.Count > 20 Then
                'compare latest 20

                Dim dMeanDrift As Double = liLatestTimeStampDrift.Average()
                liLatestTimeStampDrift.Clear()

                If dMeanDrift < -10 Then
                    dMeanDrift = -10
                ElseIf C_MAX_TIME_CORRECTION < dMeanDrift Then
                    dMeanDrift = C_MAX_TIME_CORRECTION
                End If

                kvpTimeLookUp = New KeyValuePair(Of DateTime, UInteger)(kvpTimeLookUp.Key.AddMilliseconds(dMeanDrift), kvpTimeLookUp.Value)
            End If

        End Sub

        ''' <summary>
        ''' Treats the device count as milliseconds relative to the anchor: with Key 10:00:00.000
        ''' and Value 1000, a stamp of 1500 maps to 10:00:00.500.
        ''' </summary>
        Protected Function GetDateTimeSamp(ByVal iTimeStamp As UInt32) As DateTime
            Return kvpTimeLookUp.Key.AddMilliseconds(iTimeStamp - kvpTimeLookUp.Value)
        End Function

        Public Overridable Function GetAvailablePorts() As String() Implements IPortWrapper.GetAvailablePorts
            Return GetChantalPorts().ToArray()
        End Function

        Public Overridable Function GetPortNames() As String() Implements IPortWrapper.GetPortNames
            Return GetChantalPorts().ToArray()
        End Function

        ''' <summary>
        ''' Queries WMI Win32_SerialPort for ports whose PNPDeviceID contains both filter strings,
        ''' and turns each DeviceID such as COM5 into DMS-PCIA5 by replacing its first three
        ''' characters.
        ''' </summary>
        Public Shared Function GetChantalPorts() As List(Of String)
            GetChantalPorts = New List(Of String)

            Dim oSearch As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_SerialPort WHERE PNPDeviceID LIKE '%VID_2E77%' AND PNPDeviceID LIKE '%PID_B00B%'")

            For Each queryObj As ManagementObject In oSearch.Get()
                Dim sDevID As String = queryObj("DeviceID").ToString

                GetChantalPorts.Add(C_PORTNAME_PREFIX & sDevID.Remove(0, 3))
            Next
        End Function

        ''' <summary>
        ''' If needed, opens the port at 500000 baud, 8N1, with 200 ms timeouts. Then it checks the
        ''' device by reading its version, anchors the clock, reads the serial number and starts the
        ''' reader thread. bIsOpen is set only after the thread reports running, with the master
        ''' pulse owed and the wake-up time reset.
        ''' </summary>
        Public Sub Open() Implements IPortWrapper.Open

            If Not Me.oSerialPort.IsOpen Then
                Try
                    bIsOpen = False

                    Me.oSerialPort.BaudRate = 500000
                    Me.oSerialPort.Parity = SerialPortWrapper.EParity.None
                    Me.oSerialPort.StopBits = SerialPortWrapper.EStopBits.One
                    Me.oSerialPort.DataBits = 8

                    Me.oSerialPort.ReadTimeout = C_CHANTAL_COM_TIMEOUT
                    Me.oSerialPort.WriteTimeout = C_CHANTAL_COM_TIMEOUT
                    Me.oSerialPort.Open()
                    Me.oSerialPort.DiscardInBuffer()
                    Me.oSerialPort.DiscardOutBuffer()

                    ' An earlier reader thread is told to stop and given 250 ms, because the
                    ' version read that follows reads the port directly.
                    If Not oThread Is Nothing Then
                        bThreadStop = True
                        Sleep(250)
                        oThread = Nothing
                    End If

                Catch ex As Exception
                    ShowVerboseDebugMessage("Open Failed: " & ex.Message, -1)
                    Return
                End Try
            End If

            Dim data(2) As Byte

            ' Runs even when the port was already open.
            Dim result As SCommunicationError = ReadVersion()
            If result.IsError Then

                bIsOpen = False

                ' Without a valid version reply the device is told to reboot and the port is
                ' flushed, and the wrapper stays closed.
                Write(EChannel.USniff, ECommand.USniff, EUSniffCmd.Reboot, New Byte() {0})
                Sleep(750)

                Me.oSerialPort.DiscardInBuffer()
                Me.oSerialPort.DiscardOutBuffer()

                ShowVerboseDebugMessage("Open Failed", -1)
                Return
            End If

            ' Hook for derived classes, called once the device has answered.
            OpenAbstract()

            ReDim data(3)
            ' The device timestamp read here becomes the zero point for converting traffic
            ' timestamps.
            If TransferData(EChannel.USniff, ECommand.USniff, EUSniffCmd.GetTimeStamp, 1, {0}, 4, data).IsError Then
                bIsOpen = False
                ShowVerboseDebugMessage("Open Failed", -1)
                Return
            End If

            kvpStartTimeAndValue = New KeyValuePair(Of DateTime, UInteger)(DateTime.Now, BitConverter.ToUInt32(data, 0))
            kvpTimeLookUp = New KeyValuePair(Of DateTime, UInteger)(kvpStartTimeAndValue.Key, kvpStartTimeAndValue.Value)
            liLatestTimeStampDrift = New List(Of Double)

            Me.oSerialPort.DiscardInBuffer()
            Me.oSerialPort.DiscardOutBuffer()

            ReDim data(5)
            ' A failed serial number read is tolerated; aSerialNumber keeps its previous value.
            result = TransferData(EChannel.USniff, ECommand.USniff, EUSniffCmd.SerialNumber, 1, {0}, 6, data)
            If Not result.IsError Then
                aSerialNumber = data
            End If

            Me.oSerialPort.DiscardInBuffer()
            Me.oSerialPort.DiscardOutBuffer()

            ' Must be reset before the start, or the new thread would leave its loop at once.
            Me.bThreadStop = False
            oThread = New Thread(AddressOf ThreadFunc)
            oThread.Name = "USniff"
            oThread.IsBackground = True
            oThread.Priority = ThreadPriority.AboveNormal
            oThread.Start()

            ' Waits until ThreadFunc sets bThreadIsRunning, so later exchanges go through
            ' aPendingPackage.
            Do While Not bThreadIsRunning
                Sleep(20)
            Loop

            oLINBufferItem = Nothing
            ResetWakeUpTime()
            Me.bFirstPulse = True
            bIsOpen = True
        End Sub

        ''' <summary>
        ''' Stops the thread, clears the time anchor, runs the stop sequence for the current mode
        ''' while ignoring its errors, resets the modes, then disables LIN and closes the port.
        ''' </summary>
        Public Sub Close() Implements IPortWrapper.Close

            Dim aData(2) As Byte

            bThreadStop = True

            If Not oThread Is Nothing Then
                ' The thread gets 50 ms to leave its loop.
                Sleep(50)
                oThread = Nothing
            End If

            kvpTimeLookUp = New KeyValuePair(Of DateTime, UInteger)(Nothing, Nothing)

            Try
                If oSerialPort.IsOpen Then
                    Try
                        Select Case enLINMode
                            Case ISharedPortWrapperLIN.enumLINType.UART
                                StopUARTMode()
                            Case ISharedPortWrapperLIN.enumLINType.LIN_Master
                                StopLINMaster()
                            Case ISharedPortWrapperLIN.enumLINType.LIN_Slave
                                StopLINSlaveCommunication()
                        End Select
                    Catch ex As Exception

                    End Try

                    enLINMode = ISharedPortWrapperLIN.enumLINType.None
                    Me.ActivePortMode() = IPortWrapper.EPortMode.NONE

                    CloseAbstract()
                    Me.DisableLIN()
                    oSerialPort.DiscardInBuffer()
                    oSerialPort.DiscardOutBuffer()
                    oSerialPort.Close()
                End If

                bIsOpen = False

            Catch ex As Exception
                ShowVerboseDebugMessage("Close Failed: " & ex.Message, -1)
            End Try
        End Sub

#Region "USniff"


        ''' <summary>
        ''' 0xFF clears the device's PID table; any other ID is added in protected form.
        ''' </summary>
        Public Function SetFilter(ByVal bPID As Byte) As SCommunicationError Implements ISharedPortWrapperLIN.SetFilter
            Dim aData(0) As Byte
            If bPID = &HFF Then
                Return TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.PIDTableClear, 1, {&H0})
            Else
                Return TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.PIDTableAdd, 1, {CalcLINPID(bPID)})
            End If
        End Function

        ''' <summary>
        ''' 0xFF is rejected; any other ID is removed in protected form.
        ''' </summary>
        Public Function ClearFilter(ByVal bPID As Byte) As SCommunicationError Implements ISharedPortWrapperLIN.ClearFilter
            If bPID = &HFF Then
                Return New SCommunicationError(ECommunicationError.CHANTAL_INVALID_ARGUMENT)
            Else
                Return TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.PIDTableRemove, 1, {CalcLINPID(bPID)})
            End If
        End Function

        ''' <summary>
        ''' Builds a 12-byte send configuration (protected ID, 8 data bytes plus checksum,
        ''' big-endian duration) and tries SendOnPid up to three times; a duration of 0 becomes
        ''' 60000. If all three fail, a timeout is reported whatever the actual error was.
        ''' </summary>
        Public Function AddSendPackageToDevice(ByVal aPID As Byte, ByVal aData() As Byte) As SCommunicationError Implements ISharedPortWrapperLIN.AddSendPackageToDevice
            Dim oSendConfig As LinSendConfiguration = New LinSendConfiguration(aPID, aData, If(Duration = 0, 60000, Duration))

            For i As Integer = 0 To 2

                If Not TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.SendOnPid, CType(oSendConfig.Size, Integer), oSendConfig.ToArray).IsError Then

                    Return New SCommunicationError(ECommunicationError.NO_ERROR)
                End If
            Next

            Return New SCommunicationError(ECommunicationError.CHANTAL_COMMUNICATION_TIME_OUT)

        End Function


        Public Function RemoveSendPackageToDevice(ByVal aPID As Byte) As SCommunicationError Implements ISharedPortWrapperLIN.RemoveSendPackageToDevice
            Return TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.CancelSendOnPid, 1, {0})
        End Function

        Public Function WakeUpMaster() As SCommunicationError Implements ISharedPortWrapperLIN.WakeUpMaster
            Return TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.WakeUp, 1, {&H0})
        End Function

        ''' <summary>
        ''' Version bytes arrive least significant first, so the reply 05 02 01 gives version 1.2.5.
        ''' </summary>
        Public Function ReadVersion() As SCommunicationError
            Dim aData(2) As Byte
            Dim result As SCommunicationError = TransferData(EChannel.USniff, ECommand.USniff, EUSniffCmd.Version, 1, {&H0}, 3, aData)
            If result.IsError Then
                Me.oVersion = Nothing
                ShowVerboseDebugMessage("Read Version failed!", -1)
                Return result
            Else
                Me.oVersion = New Version(CInt(aData(2)), CInt(aData(1)), CInt(aData(0)))
                ShowVerboseDebugMessage("Connected to USniff Version: " & aData(2).ToString & "." & aData(1).ToString & "." & aData(0).ToString & ".", 1)
                Return result
            End If
        End Function

        ''' <summary>
        ''' Fades LED GPIO1 on and off three times, with 6.75 s of waits in all, then turns fading
        ''' off. Returns -1 on an exception and 0 otherwise, including when the port is closed.
        ''' </summary>
        Public Function Identify() As Integer Implements IPortWrapper.Identify
            If Me.oSerialPort.IsOpen Then
                Try
                    Me.LedFade(True, 500, ELeds.GPIO1)
                    Sleep(750)
                    Me.LedFade(False, 500, ELeds.GPIO1)
                    Sleep(1500)
                    Me.LedFade(True, 500, ELeds.GPIO1)
                    Sleep(750)
                    Me.LedFade(False, 500, ELeds.GPIO1)
                    Sleep(1500)
                    Me.LedFade(True, 500, ELeds.GPIO1)
                    Sleep(750)
                    Me.LedFade(False, 500, ELeds.GPIO1)
                    Sleep(1500)
                    Me.LedDisabled()

                Catch ex As Exception
                    ShowVerboseDebugMessage("Identify Failed: " & ex.Message, -1)
                    Return -1
                End Try
            End If

            Return 0
        End Function

        ''' <summary>
        ''' The fade time is clamped to 100..25500 ms and sent in 100 ms units, so 500 gives 5. Byte
        ''' 1 is the mask of selected LEDs to light, or 0 when switching them off.
        ''' </summary>
        Private Function LedFade(ByVal bActivate As Boolean, ByVal iFadeTime As Integer, ByVal eSelectedLeds As ELeds) As SCommunicationError
            Dim aData(2) As Byte
            If iFadeTime > 25500 Then
                iFadeTime = 25500
            ElseIf iFadeTime < 100 Then
                iFadeTime = 100
            End If

            aData(0) = eSelectedLeds
            aData(1) = If(eSelectedLeds.HasFlag(ELeds.GPIO1) AndAlso bActivate, 1, 0) + If(eSelectedLeds.HasFlag(ELeds.GPIO2) AndAlso bActivate, 2, 0)
            aData(2) = CByte(iFadeTime / 100)

            Return TransferCommand(EChannel.USniff, ECommand.TEST, ETestCmd.LED_FADE, 3, aData)
        End Function

        Private Function LedDisabled() As SCommunicationError
            Return TransferCommand(EChannel.USniff, ECommand.TEST, ETestCmd.LED_FADE_OFF, 1, {&H0})
        End Function

#End Region

        ''' <summary>
        ''' Hooks for derived classes: Close calls CloseAbstract before LIN is disabled, and Open
        ''' calls OpenAbstract after the version check.
        ''' </summary>
        Protected Overridable Sub CloseAbstract()

        End Sub

        Protected Overridable Sub OpenAbstract()

        End Sub

        ''' <summary>
        ''' Reader loop: drains all available bytes into a local list, then cuts out every complete
        ''' frame. It drops bytes up to a start byte, waits for the length byte, checks the CRC, and
        ''' on a mismatch drops only the start byte to resync. Each good frame goes to its channel
        ''' parser, to a waiting request when the filter matches, and to aLastErrorPackage when it
        ''' is an allowed NAK.
        ''' </summary>
        Private Sub ThreadFunc()
            Dim liBuffer As List(Of Byte) = New List(Of Byte)()
            Dim bPackageComplete As Boolean
            Dim iPayLoadLength As Integer

            Me.bThreadIsRunning = True

            Do While Not bThreadStop

                Try
                    If oSerialPort.BytesToRead > 0 Then
                        Dim iBytesToRead As Integer = oSerialPort.BytesToRead
                        Dim data(iBytesToRead - 1) As Byte

                        oSerialPort.Read(data, 0, iBytesToRead)

                        liBuffer.AddRange(data)

                        dtLastReceivedPackage = DateTime.Now()
                    Else
                        ' Sleep(0) only yields the time slice, so an idle loop keeps polling.
                        Thread.Sleep(0)
                    End If
                Catch ex As Exception
                    ShowVerboseDebugMessage("Thread Read Failed: " & ex.Message, 1)
                End Try

                Do While liBuffer.Count > 0
                    If liBuffer(0) <> STARTBYTE Then
                        liBuffer.RemoveAt(0)
                        Continue Do
                    End If

                    If liBuffer.Count < 5 Then
                        Exit Do
                    End If

                    iPayLoadLength = liBuffer(4)

                    ' The frame length is 6 plus the payload length; a length byte of 3 means 9
                    ' bytes.
                    Dim aPackage(5 + iPayLoadLength + 1 - 1) As Byte
                    If liBuffer.Count < aPackage.Length Then
                        Exit Do
                    End If


                    Dim bCRC8 As Byte = CalcCRC8(1, liBuffer.ToArray, aPackage.Length - 2)

                    bPackageComplete = (liBuffer(aPackage.Length - 1) = bCRC8)

                    If Not bPackageComplete Then
                        liBuffer.RemoveAt(0)
                        Continue Do
                    End If

                    For i As Integer = 0 To aPackage.Length - 1
                        aPackage(i) = liBuffer(0)
                        liBuffer.RemoveAt(0)
                    Next

                    Dim eReturnValues As EChannel = aPackage(1)
                    Dim eCommands As ECommand = aPackage(2)
                    Dim bSubCmd As Byte = aPackage(3)

                    Dim aData(iPayLoadLength - 1) As Byte
                    Array.Copy(aPackage, 5, aData, 0, iPayLoadLength)

                    If Me.dicParseLookUp.ContainsKey(aPackage(1)) Then
                        Me.dicParseLookUp(aPackage(1)).Invoke(eReturnValues, eCommands, bSubCmd, iPayLoadLength, aData)
                    Else
                        ShowVerboseDebugMessage("Unknown: " & BitConverter.ToString(aPackage), 1)
                    End If

                    If bPendingRequest AndAlso tPendingFilter.Item1 = eReturnValues AndAlso tPendingFilter.Item2 = eCommands AndAlso Convert.ToByte(tPendingFilter.Item3) = bSubCmd Then
                        Me.aLastErrorPackage = Nothing
                        ReDim Me.aPendingPackage(5 + iPayLoadLength + 1 - 1)
                        Array.Copy(aPackage, 0, Me.aPendingPackage, 0, Me.aPendingPackage.Length)

                        ' A reply whose first payload byte is PENDING is discarded, and the
                        ' request keeps waiting for the final answer.
                        If Me.aPendingPackage.Length > 6 AndAlso Me.aPendingPackage(5) = &H7 Then
                            Me.aPendingPackage = New Byte() {}
                            Me.bPendingRequest = True
                        Else
                            Me.bPendingRequest = False
                        End If
                    End If

                    If dicNacCheck.ContainsKey(eReturnValues) AndAlso dicNacCheck(eReturnValues).Invoke(aPackage) AndAlso aPackage(5) = NAK Then
                        ReDim Me.aLastErrorPackage(5 + iPayLoadLength + 1 - 1)
                        Array.Copy(aPackage, 0, Me.aLastErrorPackage, 0, Me.aLastErrorPackage.Length)
                    End If
                Loop
            Loop

            Me.bThreadIsRunning = False

        End Sub

#Region "EncodeFrameInheritedClasses"

        ''' <summary>
        ''' ParseInformation handlers receive the split header fields and the payload; NackCheck
        ''' receives the whole frame.
        ''' </summary>
        Protected Delegate Sub ParseInformation(ByVal bChannel As Byte, ByVal bCommand As Byte, ByVal bSubCommand As Byte, ByVal iPayLoadSize As Integer, ByVal aData() As Byte)
        Protected Delegate Function NackCheck(ByVal aPayLoad() As Byte) As Boolean

#End Region

#Region "ENUMERATION"

        ''' <summary>
        ''' Channel byte, the first byte after the start byte in every frame.
        ''' </summary>
        Protected Enum EChannel As Byte
            UART1 = &H0
            UART2 = &H1
            UART3 = &H2
            UART4 = &H3
            UART5 = &H4
            UART6 = &H5
            UART7 = &H6
            UART8 = &H7
            UARTx = &H8
            USniff = &H9
            LIN = &HA
        End Enum

        ''' <summary>
        ''' Command byte, following the channel.
        ''' </summary>
        Protected Enum ECommand As Byte
            USniff = &H0
            UART = &H1
            LIN = &H2
            Trace = &H3
            DAQ = &H4
            TUNE = &H5
            SERVICE = &H6
            SERVICE_QUERY = &H7
            TEST = &HFF
        End Enum

        ''' <summary>
        ''' First Configure payload byte, selecting the device role.
        ''' </summary>
        Private Enum EConfiguration As Byte
            Slave = &H0
            Master = &H1
            UART = &H2
        End Enum

        ''' <summary>
        ''' Codes carried in the second byte of a NAK reply and mapped in TransferCommand.
        ''' </summary>
        Private Enum EErrorCodes As Byte
            LinNotEnabled = &H2
            NotInSleep = &H3
            ModeUnsupported = &H4
            InvalidConfiguration = &H5
            DriverBusy = &H6
            LineCollision = &H7
            InternalError = &H8
            BufferFull = &H9
            Timeout = &HA
        End Enum

        ''' <summary>
        ''' Subcommand byte for the LIN channel and command, the third header byte.
        ''' </summary>
        Private Enum ELINCmd As Byte
            Configure = &H1S
            GetBaudrate = &H2S
            Enable = &H3S
            Traffic = &H4S
            SendOnPid = &H5S
            WakeUp = &H6S
            CancelSendOnPid = &H7S
            PIDTableAdd = &H8S
            PIDTableRemove = &H9S
            PIDTableClear = &HAS
            SendPackage = &HBS
            ReceivePackage = &HCS
            TakeOverMaster = &HDS
            UartTransferData = &HES
            EnableFastLIN = &HFS
            SendReceivePackage = &H10S
        End Enum

        ''' <summary>
        ''' Flag values combined into the LED mask that LedFade sends.
        ''' </summary>
        <Flags()>
        Private Enum ELeds As Byte
            None = &H0
            GPIO1 = &H1
            GPIO2 = &H2
        End Enum

        Protected Enum EStatus As Byte
            Dummy = &H0S
            Off = &H0
            [On] = &H1
        End Enum

        Private Enum ETestCmd As Byte
            SET_GPO = &H1
            RESET_GPO = &H2
            LED_FADE = &H3
            LED_FADE_OFF = &H4
            WR_XR16V = &HFD
        End Enum

        Private Enum EUARTCmd As Byte
            SetBaudrate = &H1
            GetBaudrate
        End Enum

        ''' <summary>
        ''' Subcommands on the USniff channel; the values count up from 1, so SerialNumber is 5.
        ''' </summary>
        Protected Enum EUSniffCmd As Byte
            Version = &H1
            Heartbeat
            GetTimeStamp
            Reboot
            SerialNumber
        End Enum


#End Region

        ''' <summary>
        ''' Payload for SendOnPid: the protected ID, 9 data bytes ending in a checksum, then a
        ''' big-endian 16-bit duration.
        ''' </summary>
        Private Structure LinSendConfiguration

            ''' <summary>
            ''' Seeded with the protected ID, so the checksum covers it as in the enhanced LIN
            ''' checksum; it sums all bytes but the last with carry folding, then inverts.
            ''' </summary>
            Private Function CalcLINCheckSum(ByVal aPID As Byte, ByVal aPackage() As Byte) As Byte
                Dim iCheckSum As UInteger = aPID
                Dim t As UInteger

                For i As Integer = 0 To aPackage.Length - 1 - 1
                    t = iCheckSum + aPackage(i)
                    iCheckSum = (t And &HFF) + ((t And &HF00) >> 8)
                    If iCheckSum = &H100 Then
                        iCheckSum = 1
                    End If
                Next

                Return Not CType(iCheckSum, Byte)
            End Function

            Public aPID As Byte
            Public aData() As Byte
            Public uDuration As UShort

            ''' <summary>
            ''' 1 + 9 + 2 = 12 for the 9-byte data array.
            ''' </summary>
            Public ReadOnly Property Size As Byte
                Get
                    Return CType(1 + Me.aData.Length + 2, Byte)
                End Get
            End Property

            ''' <summary>
            ''' Byte 0 is random, byte 1 stays 0, bytes 2 to 7 are the first six bytes of the
            ''' command's raw package, and byte 8 is the checksum.
            ''' </summary>
            Public Sub New(ByVal aPID As Byte, ByVal oPDP As GarroVik.Communication.PDPObjects.PDPCommand, ByVal uDuration As UShort)
                Me.aPID = 0
                Me.uDuration = uDuration
                ReDim aData(8)

                aData(0) = New Random().Next(0, 255)
                Array.Copy(oPDP.RawPackage, 0, aData, 2, 6)


                Me.aPID = CalcLINPID(aPID)

                aData(aData.Length - 1) = CalcLINCheckSum(Me.aPID, Me.aData)

            End Sub

            ''' <summary>
            ''' Takes the first 8 input bytes and appends the checksum as byte 8; shorter input
            ''' makes Array.Copy throw.
            ''' </summary>
            Public Sub New(ByVal aPID As Byte, ByVal aInput() As Byte, ByVal uDuration As UShort)
                Me.aPID = 0
                Me.uDuration = uDuration
                ReDim aData(8)

                Array.Copy(aInput, 0, aData, 0, 8)

                Me.aPID = CalcLINPID(aPID)


                aData(aData.Length - 1) = CalcLINCheckSum(Me.aPID, Me.aData)

            End Sub

            ''' <summary>
            ''' A duration of 60000 (0xEA60) ends the array with EA 60.
            ''' </summary>
            Public Function ToArray() As Byte()
                Dim aData(Me.Size - 1) As Byte

                aData(0) = Me.aPID
                Array.Copy(Me.aData, 0, aData, 1, Me.aData.Length)

                aData(aData.Length - 2) = (Me.uDuration >> 8) And &HFF
                aData(aData.Length - 1) = Me.uDuration And &HFF

                Return aData
            End Function

        End Structure

        ''' <summary>
        ''' One LIN master write waiting to be sent. GetPackage lays out counter, timeout, payload
        ''' size and ID, then the data padded with zeros to at least 8 bytes.
        ''' </summary>
        Private Class LINBufferItem
            Public iPackageCounter As Byte
            Public iTimeout As Byte
            Public iSize As Byte
            Public iPID As Byte
            Public aData() As Byte

            Public ReadOnly Property PayLoadSize As Byte
                Get
                    ' The payload is never shorter than 8: iSize 3 gives 8 and a TotalSize of 12,
                    ' with bytes 7 to 11 zero.
                    Return If(iSize >= 8, iSize, 8)
                End Get
            End Property

            Public ReadOnly Property TotalSize As Integer
                Get
                    Return 4 + If(iSize >= 8, iSize, 8)
                End Get
            End Property
            Public Function GetPackage() As Byte()
                Dim aData(Me.TotalSize - 1) As Byte

                aData(0) = Me.iPackageCounter
                aData(1) = Me.iTimeout
                aData(2) = Me.PayLoadSize
                aData(3) = Me.iPID

                Array.Copy(Me.aData, 0, aData, 4, Me.iSize)

                Return aData

            End Function
        End Class

    End Class

End Namespace
