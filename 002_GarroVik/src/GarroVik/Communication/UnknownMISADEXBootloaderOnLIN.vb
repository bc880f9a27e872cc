' Drives a bootloader on a LIN bus through an ISharedPortWrapperLIN port. Requests are written
' under the send identifier &HA as frames of at most 8 bytes, and any reply is read back under the
' receive identifier &HB. Shared methods talk to the port directly and handle node discovery and
' addressing: probing addresses 0 to 7, parking colliding nodes at &HFE and re-enumerating.
' Instance reads and writes go through a MulticastBLContainer whenever one is attached, so several
' devices can share one connect and flash sequence. InitSerialInterface must put the port into
' 20000 baud LIN master mode before the shared probes run; Search4Slaves does this itself and
' restores the port afterwards.
#Region " Imports "

Imports GarroVik.Communication

#End Region

Namespace GarroVik.Communication

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class UnknownMISADEXBootloaderOnLIN

        Inherits UnknownMISADEXBootloader
        Implements IMulticastBLDevice

        'Delgate for pointer on Read/Write with return of "affected bytes"
        Private Delegate Function dRead(address As Byte(), ByRef buffer As Byte(), offset As Integer, count As Integer) As Integer
        Private Delegate Function dWrite(address As Byte(), buffer As Byte(), offset As Integer, count As Integer) As Integer


#Region " Constants "

        Private Const WAIT_THREAD_SLEEP_TIME As Integer = 10
        Private Const RECEIVE_THREAD_SLEEP_TIME As Integer = 5
        ''' <summary>
        ''' Default read and write timeouts. The constructors seed iTimeoutRead/iTimeoutWrite with
        ''' them, Search4Slaves and IsAlive pass them to InitSerialInterface, and
        ''' RecalcTimeoutForTranferData later replaces the stored instance values.
        ''' </summary>
        Private Const TIMEOUT_READ As Integer = 30
        Private Const TIMEOUT_WRITE As Integer = 30
        Private Const TIMEOUT_CONNECTION_CHECK As Integer = 100
        Private Const TIMEOUT_PARAMETER_COMMIT As Integer = 1000

        Private Const TRANSFER_RETRIES_RAW_PACKET As Integer = 0
        Private Const TRANSFER_RETRIES_DATA As Integer = 2
        Private Const TRANSFER_RETRIES_CONNECTION_CHECK As Integer = 5
        ''' <summary>
        ''' Milliseconds slept after each successful enumeration frame in StartNodeEnumeration,
        ''' EnumerateAllNodes, EnumerateNewNodes and ReEnumerateNewNodes. A failed write skips the
        ''' pause.
        ''' </summary>
        Private Const DISCONNECT_DELAY As Integer = 500
#End Region

        ''' <summary>
        ''' Tag handed to the Communication logging helpers, so every message from this class can be
        ''' told apart in the shared debug output.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "UNKOWNLDSBOOTLOADERONLIN"

#Region " LIN PID definitions for bootloader "
        ''' <summary>
        ''' Frame identifiers used for requests (send) and replies (receive). MultiCastSendAddress
        ''' hands the send one out, and StartAppInternal writes to the same value as a literal.
        ''' </summary>
        Friend Shared PID_BIN_BOOTLOADER_MISADEX_SEND As Byte() = New Byte() {&HA}
        Friend Shared PID_BIN_BOOTLOADER_MISADEX_RECEIVE As Byte() = New Byte() {&HB}
#End Region

#Region " ShowVerboseDebugMessage "
        ''' <summary>
        ''' These shadowing wrappers add C_DEBUG_NAME to every verbose and trace message before
        ''' passing it to the Communication helpers; the parameters are forwarded unchanged.
        ''' </summary>
        Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Shadows Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        Private Shared Shadows Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        Private Shared Shadows Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub


#End Region

#Region " Properties "
        ''' <summary>
        ''' The same object as Serial, seen through the LIN interface. DirectCast throws
        ''' InvalidCastException if Serial is not an ISharedPortWrapperLIN, which every
        ''' constructor's parameter type requires.
        ''' </summary>
        Protected ReadOnly Property LINSerial As ISharedPortWrapperLIN
            Get
                Return DirectCast(Me.Serial, ISharedPortWrapperLIN)
            End Get
        End Property

        ''' <summary>
        ''' Shadows the base SerialPort with the plain IPortWrapper view of Serial. ReadTimeout and
        ''' the 8-byte flash transfer read the baud rate and port type through it.
        ''' </summary>
        Protected Shadows ReadOnly Property SerialPort As IPortWrapper
            Get
                Return Me.Serial
            End Get
        End Property

        ''' <summary>
        ''' Whether multicast is possible comes from the version info the bootloader reported.
        ''' MulticastActive below only says whether a container is currently attached.
        ''' </summary>
        Public Overloads ReadOnly Property MulticastSupport As Boolean Implements IMulticastBLDevice.MulticastSupport
            Get
                Return Me.BootloaderVersionInfo.MultiCastSupport
            End Get
        End Property

        ''' <summary>
        ''' A non-null Container switches Read, Write, GetConnectionCommand,
        ''' SetLINCommunicationTimeout and the break handling of the block transfer to the multicast
        ''' path.
        ''' </summary>
        Public ReadOnly Property MulticastActive() As Boolean Implements IMulticastBLDevice.MulticastActive
            Get
                Return (Not Me.Container Is Nothing)
            End Get
        End Property

        Protected Friend Overloads ReadOnly Property MultiCastSendAddress As Byte()
            Get
                Return PID_BIN_BOOTLOADER_MISADEX_SEND
            End Get
        End Property

        ''' <summary>
        ''' The getter ignores any stored value. A port running above 20000 baud gets 5; slower
        ''' ports and a missing port get 15. The setter still forwards values to the base.
        ''' </summary>
        Public Overrides Property ReadTimeout As Integer
            Get
                If Not Me.SerialPort Is Nothing Then
                    If Me.SerialPort.BaudRate > 20000 Then
                        Return 5
                    End If
                End If
                Return 15
            End Get
            Protected Set(value As Integer)
                MyBase.ReadTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing means unicast. Every constructor starts it at Nothing, and all instance I/O
        ''' branches on it.
        ''' </summary>
        Friend Property Container As MulticastBLContainer

#End Region

#Region " Constructor "
        ''' <summary>
        ''' Each constructor forwards to the matching base constructor and starts in unicast mode.
        ''' It seeds the stored timeouts, which InitSerialInterface later applies to the port.
        ''' </summary>
        Public Sub New(oSerialInterfaceInstance As ISharedPortWrapperLIN, bNodeAddress As Byte)
            MyBase.New(oSerialInterfaceInstance, bNodeAddress)

            Me.Container = Nothing
            Me.iTimeoutRead = TIMEOUT_READ
            Me.iTimeoutWrite = TIMEOUT_WRITE
        End Sub

        Public Sub New(oSerialInterfaceInstance As ISharedPortWrapperLIN, bNodeAddress As Byte, dInfoUpdate As Action(Of String), dPercentageUpdate As Action(Of Integer))
            MyBase.New(oSerialInterfaceInstance, bNodeAddress, dInfoUpdate, dPercentageUpdate)

            Me.Container = Nothing
            Me.iTimeoutRead = TIMEOUT_READ
            Me.iTimeoutWrite = TIMEOUT_WRITE
        End Sub

        Public Sub New(oSerialInterfaceInstance As ISharedPortWrapperLIN, dInfoUpdate As Action(Of String), dPercentageUpdate As Action(Of Integer))
            MyBase.New(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)

            Me.Container = Nothing
            Me.iTimeoutRead = TIMEOUT_READ
            Me.iTimeoutWrite = TIMEOUT_WRITE
        End Sub
#End Region

#Region " Parameter communication methods "

        Public Overrides Function GetDeviceType() As Communication.EnumBootloaderClass
            Return Communication.EnumBootloaderClass.MISADEX_LIN
        End Function

        ''' <summary>
        ''' Uses the per-instance timeouts rather than the constants, so values set by
        ''' RecalcTimeoutForTranferData survive a re-initialisation.
        ''' </summary>
        Protected Overrides Function InitSerialInterface() As SCommunicationError
            Return Me.InitSerialInterface(MyBase.Serial, Me.iTimeoutRead, Me.iTimeoutWrite)
        End Function

        ''' <summary>
        ''' Buffers are emptied and the 20000 baud 8N1 format and timeouts applied before the mode
        ''' check, so a port already in bootloader mode still gets fresh settings. Any other port is
        ''' switched to LIN master and only then tagged with the bootloader mode. A port that is not
        ''' an ISharedPortWrapperLIN fails the DirectCast inside the Try and returns
        ''' ERROR_INVALID_PARAMETER.
        ''' </summary>
        Public Overloads Shared Function InitSerialInterface(ByVal oSerialPort As IPortWrapper, Optional ByVal iReadTimeout As Integer = TIMEOUT_READ, Optional ByVal iWriteTimeout As Integer = TIMEOUT_WRITE) As SCommunicationError
            'Used Parameters from 4114/5114 Spec (9.2.2	Physical layer and tool communication Interface)

            Try
                With oSerialPort
                    .DiscardOutBuffer()
                    .DiscardInBuffer()
                    .BaudRate = 20000
                    .Parity = SerialPortWrapper.EParity.None
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One
                    .ReadTimeout = iReadTimeout
                    .WriteTimeout = iWriteTimeout

                    'Check if port is already switched to bootloader mode by other parameters like bus collision detection
                    If oSerialPort.ActivePortMode = IPortWrapper.EPortMode.BABYLIN_XMODEM_BOOTLOADER Then
                        Return New SCommunicationError(ECommunicationError.NO_ERROR)
                    End If

                    If DirectCast(oSerialPort, ISharedPortWrapperLIN).SwitchMode(oSerialPort, ISharedPortWrapperLIN.enumLINType.LIN_Master).IsError Then
                        Return New SCommunicationError(ECommunicationError.ERROR_LIN_INITIALIZATION)
                    End If

                    .ActivePortMode = IPortWrapper.EPortMode.BABYLIN_XMODEM_BOOTLOADER
                End With
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAMETER, ex)
            End Try

            Return New SCommunicationError(ECommunicationError.NO_ERROR)
        End Function

        Public Overloads Function CheckUnassingedNodes(<System.Runtime.InteropServices.Out()> ByRef bBusCollisionDetected As Boolean) As Boolean
            Return CheckUnassingedNodes(LINSerial, bBusCollisionDetected)
        End Function

        ''' <summary>
        ''' Sends command 0 to &amp;HFE, the address UnassignNode gives to released nodes. Returns
        ''' True when a reply starting with &amp;H42 came back or when the port flagged a bus
        ''' collision, so a collision alone also counts as finding unassigned nodes. The collision
        ''' flag is copied from the port after the transfer.
        ''' </summary>
        Public Overloads Shared Function CheckUnassingedNodes(ByVal oLINSerial As ISharedPortWrapperLIN, <System.Runtime.InteropServices.Out()> ByRef bBusCollisionDetected As Boolean) As Boolean

            Dim cError As New SCommunicationError(ECommunicationError.NO_ERROR)

            Dim btoSend(2) As Byte
            Dim btoRead(7) As Byte

            btoSend(0) = &HC1 'CMD Frame
            btoSend(1) = &HFE 'Address
            btoSend(2) = &H0 'Command

            cError = TransferRawDataShared(oLINSerial, btoSend, 3, btoRead, 8)
            ' Byte 0 is compared with &H42 as it stands here, whereas the address probes further
            ' down mask off bit 7 first.
            If btoRead.Length < 8 OrElse (btoRead(0) <> &H42) Then
                cError = New SCommunicationError(ECommunicationError.ERROR_LIN_NO_SLAVE_RESPONSE)
            End If

            'Store to connection status
            bBusCollisionDetected = oLINSerial.BusCollisionDetected

            Return (Not cError.IsError) Or bBusCollisionDetected

        End Function

        Public Overloads Function ReAssignNode(ByVal bNodeAddress As Byte, ByVal bNewNodeAddress As Byte) As SCommunicationError
            Return ReAssignNode(LINSerial, bNodeAddress, bNewNodeAddress)
        End Function

        ''' <summary>
        ''' Sends command 2 to bNodeAddress with the new address as the fourth byte. The 8-byte
        ''' reply is read but not inspected, so success only means neither the write nor the read
        ''' failed. A port that is not LIN-capable returns ERROR_LIN_NOT_SUPPORTED before anything
        ''' is sent.
        ''' </summary>
        Public Overloads Shared Function ReAssignNode(ByVal oLINSerial As IPortWrapper, ByVal bNodeAddress As Byte, ByVal bNewNodeAddress As Byte) As SCommunicationError

            Dim cError As New SCommunicationError(ECommunicationError.NO_ERROR)

            Dim btoSend(3) As Byte
            Dim btoRead(7) As Byte

            If TypeOf (oLINSerial) IsNot ISharedPortWrapperLIN Then
                Return New SCommunicationError(ECommunicationError.ERROR_LIN_NOT_SUPPORTED)
            End If

            Dim oSharedLINPort As ISharedPortWrapperLIN = DirectCast(oLINSerial, ISharedPortWrapperLIN)

            btoSend(0) = &HC1 'CMD Frame
            btoSend(1) = bNodeAddress 'Address
            btoSend(2) = &H2 'Command
            btoSend(3) = bNewNodeAddress
            cError = TransferRawDataShared(oSharedLINPort, btoSend, 4, btoRead, 8)
            Return cError

        End Function

        Public Overloads Function UnassignNode(ByVal bNodeAddress As Byte) As SCommunicationError
            Return UnassignNode(LINSerial, bNodeAddress)
        End Function

        ''' <summary>
        ''' Same command-2 frame as ReAssignNode, with &amp;HFE as the new address, which is the
        ''' address CheckUnassingedNodes polls. Search4SlavesInternal calls it for every address
        ''' where a collision showed up, and ignores its result.
        ''' </summary>
        Private Overloads Shared Function UnassignNode(ByVal oLINSerial As ISharedPortWrapperLIN, ByVal bNodeAddress As Byte) As SCommunicationError

            Dim cError As New SCommunicationError(ECommunicationError.NO_ERROR)

            Dim btoSend(3) As Byte
            Dim btoRead(7) As Byte

            btoSend(0) = &HC1 'CMD Frame
            btoSend(1) = bNodeAddress 'Address
            btoSend(2) = &H2 'Command
            btoSend(3) = &HFE

            cError = TransferRawDataShared(oLINSerial, btoSend, 4, btoRead, 8)
            Return cError

        End Function


        ''' <summary>
        ''' Sends only the enumeration identifier with no sub-command and reads nothing. Because it
        ''' uses the instance TransferRawData, the frame goes through the container in multicast
        ''' mode.
        ''' </summary>
        Private Function StartNodeEnumeration() As SCommunicationError

            Dim cError As New SCommunicationError(ECommunicationError.NO_ERROR)
            Dim btoSend(0) As Byte
            Dim btoRead(0) As Byte

            btoSend(0) = &HC0  'LIN PID START Node Enumeration
            cError = TransferRawData(btoSend, 1, btoRead, 0)

            'CAUTION: SIGNAL WITHOUT RESPONSE - NO CHECKSUM
            'To avoid timing errors in nodes, that won’t listen to hardware-Break
            If Not cError.IsError Then System.Threading.Thread.Sleep(DISCONNECT_DELAY)

            Return cError

        End Function

        ''' <summary>
        ''' Sub-command 0 after &amp;HC0, also sent through the instance path; a read count of 0
        ''' makes TransferRawData skip reading entirely.
        ''' </summary>
        Public Function EnumerateAllNodes() As SCommunicationError

            Dim cError As New SCommunicationError(ECommunicationError.NO_ERROR)

            Dim btoSend(1) As Byte
            Dim btoRead(0) As Byte

            btoSend(0) = &HC0 'LIN PID START Node Enumeration
            btoSend(1) = &H0 'Enumerate all nodes

            cError = TransferRawData(btoSend, 2, btoRead, 0)

            'CAUTION: SIGNAL WITHOUT RESPONSE - NO CHECKSUM
            'To avoid timing errors in nodes, that won’t listen to hardware-Break
            If Not cError.IsError Then System.Threading.Thread.Sleep(DISCONNECT_DELAY)

            Return cError

        End Function

        Public Overloads Function EnumerateNewNodes(ByVal highestOccupiedNodeIndex As Byte) As SCommunicationError
            Return EnumerateNewNodes(LINSerial, highestOccupiedNodeIndex)
        End Function

        ''' <summary>
        ''' Sub-command 1 followed by the highest occupied address. ForceInstantSend is called
        ''' before the frame goes out. The buffers are cleared after the pause, so bytes that
        ''' arrived during enumeration are not taken as the reply to the next transfer.
        ''' </summary>
        Public Overloads Shared Function EnumerateNewNodes(ByVal oLINSerial As IPortWrapper, ByVal highestOccupiedNodeIndex As Byte) As SCommunicationError

            Dim cError As New SCommunicationError(ECommunicationError.NO_ERROR)

            Dim btoSend(2) As Byte
            Dim btoRead(0) As Byte

            If TypeOf (oLINSerial) IsNot ISharedPortWrapperLIN Then
                Return New SCommunicationError(ECommunicationError.ERROR_LIN_NOT_SUPPORTED)
            End If

            Dim oSharedLINPort As ISharedPortWrapperLIN = DirectCast(oLINSerial, ISharedPortWrapperLIN)

            oSharedLINPort.ForceInstantSend()
            btoSend(0) = &HC0 'LIN PID START Node Enumeration
            btoSend(1) = &H1 'Enumerate new nodes
            btoSend(2) = highestOccupiedNodeIndex

            cError = TransferRawDataShared(oSharedLINPort, btoSend, 3, btoRead, 0)

            'CAUTION: SIGNAL WITHOUT RESPONSE - NO CHECKSUM
            'To avoid timing errors in nodes, that won’t listen to hardware-Break
            If Not cError.IsError Then
                System.Threading.Thread.Sleep(DISCONNECT_DELAY)
                oSharedLINPort.ClearBuffers()
            End If

            Return cError

        End Function

        Public Overloads Function ReEnumerateNewNodes(ByVal highestOccupiedNodeIndex As Byte, ByVal minNodeAddr As Byte, ByVal maxNodeAddr As Byte) As SCommunicationError
            Return ReEnumerateNewNodes(LINSerial, highestOccupiedNodeIndex, minNodeAddr, maxNodeAddr)
        End Function

        ''' <summary>
        ''' Sub-command 2 with the address range and the highest occupied address. Min and Max let
        ''' callers pass the bounds in either order; for example, minNodeAddr 7 and maxNodeAddr 3 go
        ''' out as 3 then 7.
        ''' </summary>
        Public Overloads Shared Function ReEnumerateNewNodes(ByVal oLINSerial As ISharedPortWrapperLIN, ByVal highestOccupiedNodeIndex As Byte, ByVal minNodeAddr As Byte, ByVal maxNodeAddr As Byte) As SCommunicationError

            Dim cError As New SCommunicationError(ECommunicationError.NO_ERROR)

            Dim btoSend(4) As Byte
            Dim btoRead(0) As Byte

            btoSend(0) = &HC0 'LIN PID START Node Enumeration
            btoSend(1) = &H2 'ReEnumerate new nodes
            btoSend(2) = Math.Min(minNodeAddr, maxNodeAddr)
            btoSend(3) = Math.Max(minNodeAddr, maxNodeAddr)
            btoSend(4) = highestOccupiedNodeIndex

            cError = TransferRawDataShared(oLINSerial, btoSend, 5, btoRead, 0)

            'CAUTION: SIGNAL WITHOUT RESPONSE - NO CHECKSUM
            'To avoid timing errors in nodes, that won’t listen to hardware-Break
            If Not cError.IsError Then System.Threading.Thread.Sleep(DISCONNECT_DELAY)

            Return cError

        End Function

        ''' <summary>
        ''' Unlike the shared overload, this runs the search on the port as it is, with no
        ''' InitSerialInterface call and no restore of settings afterwards.
        ''' </summary>
        Public Overloads Function Search4Slaves(ByRef lbSlaveList As List(Of Byte), Optional ByRef bBusCollisionDetected As Boolean = False) As SCommunicationError
            Return Search4SlavesInternal(lbSlaveList, LINSerial, bBusCollisionDetected)
        End Function

        ''' <summary>
        ''' Every port setting the search or enumeration can change is saved first. The Finally
        ''' block restores them all even when InitSerialInterface fails or the search throws, so the
        ''' caller gets its baud rate, format, timeouts, DTR and port mode back.
        ''' </summary>
        Public Overloads Shared Function Search4Slaves(ByRef lbSlaveList As List(Of Byte), ByVal oSerial As ISharedPortWrapperLIN, Optional ByRef bBusCollisionDetected As Boolean = False) As SCommunicationError
            'backup the Dtr flag, as it needs to be enabled to activate the RS driver in HW mode
            Dim dtrEnable As Boolean = oSerial.DtrEnable
            Dim iBaudrate As Integer = oSerial.BaudRate 'Save or Baudrate .... this may be changed by call of EnumerateNewNodes() 
            Dim parity As SerialPortWrapper.EParity = oSerial.Parity
            Dim databits As Integer = oSerial.DataBits
            Dim stopbits As SerialPortWrapper.EStopBits = oSerial.StopBits
            Dim timeoutR As Integer = oSerial.ReadTimeout
            Dim timeoutW As Integer = oSerial.WriteTimeout
            Dim activePortMode As IPortWrapper.EPortMode = oSerial.ActivePortMode
            Try
                Dim result As SCommunicationError = InitSerialInterface(oSerial, TIMEOUT_READ, TIMEOUT_WRITE)
                If result.IsError Then
                    Return result
                End If

                Return Search4SlavesInternal(lbSlaveList, oSerial, bBusCollisionDetected)
            Finally
                'Restore Dtr flag - EnumerateAllNodes() could have changed this flag! 
                oSerial.DtrEnable = dtrEnable
                'Restore Baudrate setting - EnumerateAllNodes() could have changed this setting! 
                oSerial.BaudRate = iBaudrate
                oSerial.Parity = parity
                oSerial.DataBits = databits
                oSerial.StopBits = stopbits
                oSerial.ReadTimeout = timeoutR
                oSerial.WriteTimeout = timeoutW
                oSerial.ActivePortMode = activePortMode
            End Try

        End Function

        ''' <summary>
        ''' Works in up to three passes. First it probes addresses 0 to 7 and keeps those that
        ''' answer with their own address. It then probes &amp;HFF; a reply there, or a collision in
        ''' either probe, sets bCollisionAtStart. In that case it enumerates new nodes above the
        ''' highest found address and probes the remaining addresses. Success carries the node
        ''' count; an empty list gives ERROR_LIN_NO_SLAVE.
        ''' </summary>
        Private Overloads Shared Function Search4SlavesInternal(ByRef lbSlaveList As List(Of Byte), ByVal oSerial As ISharedPortWrapperLIN, Optional ByRef bBusCollisionDetected As Boolean = False) As SCommunicationError

            Dim aToRead(7) As Byte
            Dim aToSend(2) As Byte
            Dim btAddressSend() As Byte = PID_BIN_BOOTLOADER_MISADEX_SEND
            Dim btAddressRead() As Byte = PID_BIN_BOOTLOADER_MISADEX_RECEIVE
            Dim bCollisionAtStart As Boolean = False
            'Backup the "True" slave search, because, if any collision or so happen, the NODE enumeration needs to be based on the "True" slave list
            Dim tempCustomSlaveSearch As New List(Of Byte)

            ' lbSlaveList is ByRef, so the caller always receives a new list, empty if nothing
            ' answers.
            lbSlaveList = New List(Of Byte)

            'Start transmitting in 19.2kBaud to get a save transmission start
            oSerial.ResetBaudRate()

            'Enumerate for all known slave addresses
            For i As Integer = 0 To 7

                Dim bAddress As Byte = CByte(i)
                aToSend(0) = &HC1
                aToSend(1) = bAddress
                aToSend(2) = &H0
                btAddressSend = PID_BIN_BOOTLOADER_MISADEX_SEND
                btAddressRead = PID_BIN_BOOTLOADER_MISADEX_RECEIVE

                'Send data
                oSerial.Write(btAddressSend, aToSend, 0, 3)
                ' A failed read still enters this block when the port reports a collision, so
                ' colliding addresses are handled. Without a collision, a valid reply needs byte 0
                ' equal to &H42 once bit 7 is masked, and byte 1 equal to the polled address,
                ' which ties the reply to this node.
                If oSerial.Read(btAddressRead, aToRead, 0, 8) >= 0 OrElse oSerial.BusCollisionDetected Then
                    If aToRead.Length = 8 Then

                        If oSerial.BusCollisionDetected Then
                            bCollisionAtStart = True
                            ' The colliding address is moved to &HFE and left out of the list.
                            ' bCollisionAtStart then makes the enumeration pass below run.
                            UnassignNode(oSerial, bAddress)
                        ElseIf ((aToRead(0) And &H7F) = &H42) AndAlso (aToRead(1) = bAddress) Then
                            tempCustomSlaveSearch.Add(bAddress)
                        End If

                    End If
                End If

            Next

            'Save the list of the "True" (worst case) slave search
            lbSlaveList = tempCustomSlaveSearch

            'Reset the first node
            aToSend(0) = &HC1
            ' Probe &HFF with the same command-0 frame. A matching reply with &HFF in byte 1, or a
            ' collision, sets bCollisionAtStart.
            aToSend(1) = &HFF
            aToSend(2) = &H0
            btAddressSend = PID_BIN_BOOTLOADER_MISADEX_SEND
            btAddressRead = PID_BIN_BOOTLOADER_MISADEX_RECEIVE

            'Send data 
            oSerial.Write(btAddressSend, aToSend, 0, 3)
            If oSerial.Read(btAddressRead, aToRead, 0, 8) >= 0 OrElse oSerial.BusCollisionDetected Then
                If aToRead.Length = 8 Then

                    If oSerial.BusCollisionDetected Then
                        bCollisionAtStart = True
                    ElseIf ((aToRead(0) And &H7F) = &H42) AndAlso (aToRead(1) = &HFF) Then
                        bCollisionAtStart = True
                    End If

                End If
            End If

            If bCollisionAtStart Then

                ' Example: finding addresses 0, 1 and 3 gives a highest address of 3,
                ' EnumerateNewNodes(3), and a second probe of 4 to 7. With nothing found,
                ' EnumerateNewNodes gets &HFF and the +1 is skipped, so the probe covers 0 to 7
                ' again.
                Dim iHighestAddress As Byte = 0

                For Each tb As Byte In lbSlaveList
                    If iHighestAddress < tb Then iHighestAddress = tb
                Next

                '3.8	Master Address Assignment Commands
                '	00	Enumerate all nodes
                '	01	Enumerate with following send address 
                '	02	Re-enumerate new nodes in given address range

                'Reset Node enumeration to highest slave address + 1 as defined by worst slave
                Dim iResetFrom As Byte = CByte(IIf(lbSlaveList.Count > 0, iHighestAddress, &HFF))
                ' This goes through the shared overload, so it also forces instant send and clears
                ' the port buffers after its pause before the probes below.
                EnumerateNewNodes(oSerial, iResetFrom)

                If lbSlaveList.Count > 0 Then iHighestAddress += 1

                'Enumerate from slave after the last one
                For i As Integer = iHighestAddress To 7

                    Dim bAddress As Byte = CByte(i)
                    aToSend(0) = &HC1
                    aToSend(1) = bAddress
                    aToSend(2) = &H0
                    btAddressSend = PID_BIN_BOOTLOADER_MISADEX_SEND
                    btAddressRead = PID_BIN_BOOTLOADER_MISADEX_RECEIVE

                    'Send data
                    oSerial.Write(btAddressSend, aToSend, 0, 3)
                    If oSerial.Read(btAddressRead, aToRead, 0, 8) >= 0 OrElse oSerial.BusCollisionDetected Then
                        If aToRead.Length = 8 Then
                            If oSerial.BusCollisionDetected Then
                                bCollisionAtStart = True
                                UnassignNode(oSerial, bAddress)
                            ElseIf ((aToRead(0) And &H7F) = &H42) AndAlso (aToRead(1) = bAddress) Then
                                ' Nodes answering after enumeration are appended to the first-pass
                                ' list; colliding ones are unassigned again and not listed.
                                lbSlaveList.Add(bAddress)
                            End If
                        End If
                    End If

                Next

            End If

            'Report about bus collision
            bBusCollisionDetected = oSerial.BusCollisionDetected

            'Return the result
            If lbSlaveList.Count > 0 Then
                ' The count rides in the success value, so callers get both the status and the
                ' number of nodes found.
                Return New SCommunicationError(ECommunicationError.NO_ERROR, lbSlaveList.Count)
            End If

            Return New SCommunicationError(ECommunicationError.ERROR_LIN_NO_SLAVE)

        End Function

#End Region

#Region " Connectivity "

        ''' <summary>
        ''' Reduces the SCommunicationError to its affected-element count, the integer form that
        ''' dWrite and the flash transfers compare against zero.
        ''' </summary>
        Private Function WriteInt(address As Byte(), buffer As Byte(), offset As Integer, count As Integer) As Integer
            Return Me.Write(Me.LINSerial, address, buffer, offset, count).AffectedDataBytesOrElements
        End Function

        Private Function Write(address As Byte(), buffer As Byte(), offset As Integer, count As Integer) As SCommunicationError
            Return Me.Write(Me.LINSerial, address, buffer, offset, count)
        End Function
        ''' <summary>
        ''' With a container attached, the write is handed to the container and neither oSerial nor
        ''' address is used. Otherwise the port's count decides: zero or more gives NO_ERROR
        ''' carrying the count, and a negative value gives ERROR_LIN_WRITE_DATA.
        ''' </summary>
        Private Function Write(oSerial As IPortWrapper, address As Byte(), buffer As Byte(), offset As Integer, count As Integer) As SCommunicationError
            If Me.Container IsNot Nothing Then
                Return Me.Container.Write(Me, buffer, offset, count)
            Else

                Dim iResponse As Integer

                iResponse = oSerial.Write(address, buffer, offset, count)

                If iResponse >= 0 Then
                    Return New SCommunicationError(ECommunicationError.NO_ERROR, iResponse)
                Else
                    Return New SCommunicationError(ECommunicationError.ERROR_LIN_WRITE_DATA, iResponse)
                End If
            End If
        End Function

        ''' <summary>
        ''' Integer form of Read for the dRead delegate and the flash transfers; it passes the
        ''' affected-element count on.
        ''' </summary>
        Private Function ReadInt(address As Byte(), ByRef buffer As Byte(), offset As Integer, count As Integer) As Integer
            Return Me.Read(Me.LINSerial, address, buffer, offset, count).AffectedDataBytesOrElements
        End Function

        Private Function Read(address As Byte(), ByRef buffer As Byte(), offset As Integer, count As Integer) As SCommunicationError
            Return Me.Read(Me.LINSerial, address, buffer, offset, count)
        End Function

        ''' <summary>
        ''' Mirrors Write: the container takes the read in multicast mode. Otherwise a negative port
        ''' count becomes ERROR_LIN_READ_DATA, and zero or more becomes NO_ERROR carrying the count.
        ''' </summary>
        Private Function Read(oSerial As IPortWrapper, address As Byte(), ByRef buffer As Byte(), offset As Integer, count As Integer) As SCommunicationError
            If Me.Container IsNot Nothing Then
                Return Me.Container.Read(Me, buffer, offset, count)
            Else

                Dim iResponse As Integer

                iResponse = oSerial.Read(address, buffer, offset, count)

                If iResponse >= 0 Then
                    Return New SCommunicationError(ECommunicationError.NO_ERROR, iResponse)
                Else
                    Return New SCommunicationError(ECommunicationError.ERROR_LIN_READ_DATA, iResponse)
                End If
            End If
        End Function

        ''' <summary>
        ''' In unicast mode, reconnecting is just an IsOnline probe of this node. iCount stays 0 on
        ''' success, so the success value carries 0.
        ''' </summary>
        Protected Function UnicastReconnect() As SCommunicationError Implements IMulticastBLDevice.UnicastReconnect
            Dim iCount As Integer = 0

            ShowVerboseDebugMessage("   > MulticastStateChange: UnicastReconnect()", 1, False)

            If Not Me.IsOnline() Then iCount = -1

            If iCount < 0 Then
                Return New SCommunicationError(ECommunicationError.ERROR_LIN_CONNECTION)
            Else
                Return New SCommunicationError(ECommunicationError.NO_ERROR, iCount)
            End If
        End Function

        ''' <summary>
        ''' Builds one connect frame for the whole group. Each device's first multicast
        ''' receive-address byte minus UnknownXCPOnLINControlbox.C_PPP_RESPONSE selects a bit of the
        ''' mask; for example, offsets 0 and 2 give &amp;H05. The frame &amp;HC1, mask, &amp;H3 is
        ''' written once, then each device's reply is read under its own receive address.
        ''' </summary>
        Protected Friend Overloads Function MulticastConnect(ByVal lstBootloader As List(Of IMulticastBLDevice)) As SCommunicationError Implements IMulticastBLDevice.MulticastConnect
            ShowVerboseDebugMessage("   > MulticastStateChange: MulticastConnectAll()", 1, False)

            Dim objResponseWrite As SCommunicationError
            Dim aToSend() As Byte = New Byte(2) {}
            Dim aToRead() As Byte = New Byte(7) {}
            Dim bResponce As Byte = 0

            'First step: get a connect resonace from all bootloader / PPPs
            For Each oBootloader As IMulticastBLDevice In lstBootloader
                'Check if Bootloader / PPP has already a PPP label assigned! 
                'This is important!
                Try
                    If oBootloader.ReceiveAddressPPPMulticast IsNot Nothing AndAlso oBootloader.ReceiveAddressPPPMulticast.Length > 0 Then
                        ' CByte throws OverflowException when the difference is negative or the
                        ' shifted value exceeds 255. That ends the call with
                        ' ERROR_INVALID_PARAMETER before anything is sent. A device without an
                        ' address is only logged and adds no bit.
                        bResponce = bResponce Or CByte(1 << CByte(oBootloader.ReceiveAddressPPPMulticast(0) - UnknownXCPOnLINControlbox.C_PPP_RESPONSE))
                    Else
                        ShowVerboseDebugMessage("Missing PPP address info", -1, False)
                    End If
                Catch overflowex As OverflowException
                    Return New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAMETER, overflowex)
                End Try
            Next

            'Send & check connect command
            aToSend(0) = &HC1
            aToSend(1) = bResponce
            aToSend(2) = &H3

            ' Me.Write uses the container whenever one is attached, so in that state this frame is
            ' routed through the container.
            objResponseWrite = Me.Write(PID_BIN_BOOTLOADER_MISADEX_SEND, aToSend, 0, 3)


            If objResponseWrite.IsError Then
                Return objResponseWrite
            End If


            For Each oBootloader As IMulticastBLDevice In lstBootloader
                ' Replies are read in list order. The first read failure or bad first byte ends
                ' the call, and the remaining devices are not read.
                objResponseWrite = Me.Read(oBootloader.ReceiveAddressPPPMulticast, aToRead, 0, 8)

                If objResponseWrite.IsError Then
                    Return objResponseWrite
                End If

                If (aToRead(0) And &H7F) <> &H42 Then
                    Return New SCommunicationError(ECommunicationError.ERROR_LIN_NO_SLAVE_RESPONSE)
                End If

                If aToRead.Length < 8 Then
                    Return New SCommunicationError(ECommunicationError.ERROR_LIN_READ_INCOMPLETE)
                End If
            Next

            ' Any read failure has already returned, so the success branch wraps the last read's
            ' result here, or the write's result when the list is empty.
            If objResponseWrite.IsError Then
                Return New SCommunicationError(ECommunicationError.ERROR_LIN_WRITE_DATA, objResponseWrite)
            Else
                Return New SCommunicationError(ECommunicationError.NO_ERROR, objResponseWrite)
            End If

        End Function


        ''' <summary>
        ''' Sends no frame; it only logs and reports success.
        ''' </summary>
        Protected Friend Overloads Function MulticastDisconnect(ByVal lstBootloader As List(Of IMulticastBLDevice)) As SCommunicationError Implements IMulticastBLDevice.MulticastDisconnect

            Dim cError As New SCommunicationError(ECommunicationError.NO_ERROR)
            ShowVerboseDebugMessage("   > MulticastStateChange: MulticastDisconnectAll()", 1, False)
            Return cError

        End Function


        ''' <summary>
        ''' Instance path: ReadInt and WriteInt go through the container when multicast is active.
        ''' The port overload below binds the port directly and bypasses it.
        ''' </summary>
        Friend Overrides Function TransferRawData(ByVal aDataToWrite() As Byte, ByVal iBytesToWrite As Integer, ByRef aDataToRead() As Byte, ByVal iBytesToRead As Integer) As SCommunicationError

            Dim oDelegatRead As New dRead(AddressOf Me.ReadInt)
            Dim oDelegatWrite As New dWrite(AddressOf Me.WriteInt)

            Return TransferRawDataShared(oDelegatRead, oDelegatWrite, aDataToWrite, iBytesToWrite, aDataToRead, iBytesToRead)

        End Function

        ''' <summary>
        ''' Binds the port's own Read and Write, so this path never involves a container. This lets
        ''' the shared discovery and addressing methods work without an instance.
        ''' </summary>
        Friend Overloads Shared Function TransferRawDataShared(ByVal oLINSerial As ISharedPortWrapperLIN, ByVal aDataToWrite() As Byte, ByVal iBytesToWrite As Integer, ByRef aDataToRead() As Byte, ByVal iBytesToRead As Integer) As SCommunicationError

            Dim oDelegatRead As New dRead(AddressOf oLINSerial.Read)
            Dim oDelegatWrite As New dWrite(AddressOf oLINSerial.Write)

            Return TransferRawDataShared(oDelegatRead, oDelegatWrite, aDataToWrite, iBytesToWrite, aDataToRead, iBytesToRead)

        End Function


        ''' <summary>
        ''' Writing 1 to 8 bytes and reading at most 8 is required; anything else gives
        ''' ERROR_LIN_PACKAGE_LENGTH before anything is sent. A read count of 0 makes this a
        ''' write-only signal, which the enumeration commands rely on. Success carries the read
        ''' count, or the write count when nothing is read. Any exception, including one from a
        ''' delegate, becomes ERROR_INVALID_PARAMETER.
        ''' </summary>
        Private Overloads Shared Function TransferRawDataShared(ByVal readDelegate As dRead, ByVal writeDelegate As dWrite, _
                                                                ByVal aDataToWrite() As Byte, ByVal iBytesToWrite As Integer, _
                                                                ByRef aDataToRead() As Byte, ByVal iBytesToRead As Integer) As SCommunicationError


            Dim cError As New SCommunicationError(ECommunicationError.NO_ERROR)
            Dim iResult As Integer = 0
            Dim btAddressSend() As Byte = PID_BIN_BOOTLOADER_MISADEX_SEND
            Dim btAddressRead() As Byte = PID_BIN_BOOTLOADER_MISADEX_RECEIVE


            If iBytesToWrite < 1 OrElse iBytesToWrite > 8 Then
                Return New SCommunicationError(ECommunicationError.ERROR_LIN_PACKAGE_LENGTH)
            End If

            If iBytesToRead > 8 Then
                Return New SCommunicationError(ECommunicationError.ERROR_LIN_PACKAGE_LENGTH)
            End If

            Try

                iResult = writeDelegate(btAddressSend, aDataToWrite, 0, iBytesToWrite)
                If iResult < 0 Then
                    Return New SCommunicationError(ECommunicationError.ERROR_LIN_WRITE_DATA, iResult)
                Else

                    If iBytesToRead <> 0 Then
                        iResult = readDelegate(btAddressRead, aDataToRead, 0, iBytesToRead)
                        If iResult < 0 Then
                            Return New SCommunicationError(ECommunicationError.ERROR_LIN_READ_DATA, iResult)
                        End If
                    End If

                End If

            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAMETER, ex)
            End Try

            Return New SCommunicationError(ECommunicationError.NO_ERROR, iResult)
        End Function

        ''' <summary>
        ''' In multicast mode only the container's master device sets the port timeout. The other
        ''' devices sharing the port leave it alone, so the group's setting comes from one device.
        ''' </summary>
        Protected Overrides Sub SetLINCommunicationTimeout(ByVal iTimeInSeconds As Byte)
            If Not Me.MulticastActive Or _
                (Me.MulticastActive AndAlso Me.Container.IsMasterDevice(Me)) Then
                Me.LINSerial.SetCommunicationTimeout(iTimeInSeconds)
            End If
        End Sub

        ''' <summary>
        ''' Caps the requested maximum at what the LIN port offers. The minimum is passed back
        ''' unchanged.
        ''' </summary>
        Protected Overrides Sub CheckBaurateOfPortWrappper(ByRef iMaxBaudRate As Integer, ByRef iMinBaudRate As Integer)
            If iMaxBaudRate > Me.LINSerial.MaxAvailableBaudRate Then
                iMaxBaudRate = Me.LINSerial.MaxAvailableBaudRate
            End If

            'iMinBaudRate and MAX_OPERATING_BUADRATE should be equal in best case, otherwise, BINARY results 
            ' in a wrong boot result
        End Sub

        ''' <summary>
        ''' Times are in milliseconds, with BITTIME = 1000 / baud. The request time covers the block
        ''' size plus 8 bytes, and both response and request times get a 20% margin plus 1. The
        ''' block-response delay and flash-write terms are added to both. TimeRequestMin is the same
        ''' total without the margin and the +1, and iMinTime raises the request timeout to at least
        ''' that minimum plus iMinTime.
        ''' </summary>
        Protected Overrides Sub RecalcTimeoutForTranferData(ByVal iFlashBlockSize As Integer, bLastRunWasRead As Boolean, iMinTime As Integer)
            Dim BITTIME As Double = 0
            Dim TimeResponse As UInt32 = 0
            Dim TimeBlockResponseDelay As UInt32 = 0
            Dim TimeFlashWrite As UInt32 = 0
            Dim iTimeoutResponse As Integer = 0
            Dim iTimeoutRequest As Integer = 0

            'From spec:
            'MAX_OPERATING_BAUDRATE:=32150
            'PRESCALER := 100

            BITTIME = 1000 / Me.Serial.BaudRate

            'Message Global overhead is definced as follwos:
            '1 SynchBreak (12 Bittime)
            '1 Synch Char (10BIT)
            '1 Message Prefix (10Bit)
            '1 Message Checksum (10Bit)
            '==> Global overhead is 32BIT, + 20% for LIN PRESCALER 100, so 40BIT

            TimeResponse = BITTIME * 10 * 12 * 1.2 + 1
            ' Example at 20000 baud with block size 8: BITTIME is 0.05. The response time 8.2 is
            ' stored as 8, and the request time 10.6 as 11. The delay 0.65 rounds to 1 and the
            ' flash-write time 0.05 to 0. That gives a response timeout of 9 and a request timeout
            ' of 12. The request minimum is 8 + 1 + 0 = 9, so with iMinTime 5 the request timeout
            ' is raised to 14.
            Dim TimeRequest As UInt32 = BITTIME * 10 * (iFlashBlockSize + 5 + 3) * 1.2 + 1
            TimeBlockResponseDelay = 13 * BITTIME
            TimeFlashWrite = 1 * BITTIME

            iTimeoutResponse = TimeResponse + TimeBlockResponseDelay + TimeFlashWrite
            iTimeoutRequest = TimeRequest + TimeBlockResponseDelay + TimeFlashWrite

            Dim TimeResponseMin As UInt32 = CUInt(BITTIME * 10 * 12) + TimeBlockResponseDelay + TimeFlashWrite
            Dim TimeRequestMin As UInt32 = CUInt(BITTIME * 10 * (iFlashBlockSize + 5 + 3)) + TimeBlockResponseDelay + TimeFlashWrite

            If iTimeoutRequest < TimeRequestMin + iMinTime Then
                iTimeoutRequest = TimeRequestMin + iMinTime
            End If

            ' After a read, the read timeout gets the longer request time and the write timeout
            ' the shorter response time. Otherwise both get the request time. The stored fields
            ' are updated as well, so a later InitSerialInterface reapplies the same values.
            If bLastRunWasRead Then
                ShowVerboseDebugMessage("Set Timeout for LastRunWasRead=true -> Write: " & iTimeoutResponse.ToString & " - Read: " & iTimeoutRequest.ToString, -1, False)
                Me.LINSerial.ReadTimeout = iTimeoutRequest
                Me.LINSerial.WriteTimeout = iTimeoutResponse
                Me.iTimeoutWrite = iTimeoutResponse
                Me.iTimeoutRead = iTimeoutRequest
                Return
            End If

            ShowVerboseDebugMessage("Set Timeout for LastRunWasRead=false -> Write: " & iTimeoutRequest.ToString & " - Read: " & iTimeoutRequest.ToString & " (R:" & iTimeoutResponse.ToString & ")", -1, False)
            Me.LINSerial.ReadTimeout = iTimeoutRequest
            Me.LINSerial.WriteTimeout = iTimeoutRequest
            Me.iTimeoutWrite = iTimeoutRequest
            Me.iTimeoutRead = iTimeoutRequest
        End Sub

        ''' <summary>
        ''' Buffers are cleared before the baud rate reset when asked, so bytes left over from the
        ''' old rate are dropped rather than read afterwards.
        ''' </summary>
        Protected Overrides Sub ResetPortWrapperBaudRate(bClearBuffers As Boolean)

            If bClearBuffers Then
                Me.LINSerial.ClearBuffers()
            End If

            Me.LINSerial.ResetBaudRate()

        End Sub

        ''' <summary>
        ''' Sends the whole block in one write. With a positive iBreakTime, only a unicast device or
        ''' the container's master forces instant send beforehand and sleeps iBreakTime ms
        ''' afterwards. An iBytesToRead below 1 skips reading. Otherwise any positive read count is
        ''' success and the reply content is not inspected; a count of 0 or less gives
        ''' ERROR_LIN_READ_DATA.
        ''' </summary>
        Friend Overrides Function TransferFlashPackage115KB133Byte(aWriteBuffer As Byte(), iBytesToWrite As Integer, ByRef aReadBuffer As Byte(), iBytesToRead As Integer, bEncrypted As Boolean, Optional iBreakTime As Integer = -1) As SCommunicationError
            Dim iResult As Integer = 0

            Try
                If iBreakTime > 0 Then
                    If Not Me.MulticastActive OrElse _
                      (Me.MulticastActive AndAlso Me.Container.IsMasterDevice(Me)) Then
                        CType(Me.SerialPort, ISharedPortWrapperLIN).ForceInstantSend()
                    End If
                End If

                iResult = Me.WriteInt(PID_BIN_BOOTLOADER_MISADEX_SEND, aWriteBuffer, 0, iBytesToWrite)

                If iResult >= 0 Then

                    If iBreakTime > 0 Then

                        If Not Me.MulticastActive OrElse _
                          (Me.MulticastActive AndAlso Me.Container.IsMasterDevice(Me)) Then
                            System.Threading.Thread.Sleep(iBreakTime)
                        End If

                    End If

                    'No Response on Flash done, so reading can be skipped
                    If iBytesToRead < 1 Then
                        Return New SCommunicationError(ECommunicationError.NO_ERROR)
                    End If

                    iResult = Me.ReadInt(PID_BIN_BOOTLOADER_MISADEX_RECEIVE, aReadBuffer, 0, iBytesToRead)
                    If iResult > 0 Then
                        Return New SCommunicationError(ECommunicationError.NO_ERROR, iResult)
                    Else
                        ShowVerboseDebugMessage("Block read Failed: " & iResult.ToString, 1)
                        Return New SCommunicationError(ECommunicationError.ERROR_LIN_READ_DATA)
                    End If
                Else
                    ShowVerboseDebugMessage("Block send Failed: " & iResult.ToString, 1)
                    Return New SCommunicationError(ECommunicationError.ERROR_LIN_WRITE_DATA)
                End If
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAMETER, ex)
            End Try

        End Function

        ''' <summary>
        ''' Splits the buffer into 7-byte slices, each sent as an 8-byte frame led by command
        ''' &amp;HB2. CInt rounds iBytesToWrite / 7 to the nearest whole number, so 14 bytes make 2
        ''' frames. On a LogicLink tunnelling port with no break time given, a 120 ms pause is
        ''' inserted before the reply is read.
        ''' </summary>
        Friend Overrides Function TransferFlashPackages20KB8Bytes(ByVal aWriteBuffer() As Byte, ByVal iBytesToWrite As Integer, ByRef aReadBuffer() As Byte, ByVal iBytesToRead As Integer, ByVal bEncrypted As Boolean, Optional ByVal iBreakTime As Integer = -1) As SCommunicationError

            Dim iResult As Integer = 0
            Dim aDataOnWire(7) As Byte '8 Bytes

            Try

                For i As Integer = 0 To CInt(iBytesToWrite / 7) - 1
                    aDataOnWire(0) = &HB2
                    Array.Copy(aWriteBuffer, 7 * i, aDataOnWire, 1, 7) 'CMD + 7 Byte
                    iResult = WriteInt(PID_BIN_BOOTLOADER_MISADEX_SEND, aDataOnWire, 0, aDataOnWire.Length)
                Next

                If iResult >= 0 Then

                    If iBreakTime < 1 AndAlso Me.SerialPort.PortType = IPortWrapper.EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER Then
                        iBreakTime = 120
                    End If

                    If iBreakTime > 0 Then System.Threading.Thread.Sleep(iBreakTime)

                    'No Response on Flash done, so reading can be skipped
                    If iBytesToRead < 1 Then
                        Return New SCommunicationError(ECommunicationError.NO_ERROR)
                    End If

                    iResult = ReadInt(PID_BIN_BOOTLOADER_MISADEX_RECEIVE, aReadBuffer, 0, iBytesToRead)
                    If iResult > 0 Then
                        ' The first reply byte decides the outcome. &H6 falls through to success.
                        ' &H15 gives ERROR_LIN_FLASH_PACKAGE_NOT_ACK, and any other value gives
                        ' ERROR_LIN_WRONG_PACKAGE_LENGTH.
                        If aReadBuffer(0) = &H6 Then
                            'ACK
                            ShowVerboseDebugMessage("Block send ACK", 2)
                        ElseIf aReadBuffer(0) = &H15 Then
                            'NAK
                            ShowVerboseDebugMessage("Block send NAK", 2)
                            Return New SCommunicationError(ECommunicationError.ERROR_LIN_FLASH_PACKAGE_NOT_ACK)
                        Else
                            ShowVerboseDebugMessage("Block message contains no cmd: " & aReadBuffer(0).ToString("X2"), 1)
                            Return New SCommunicationError(ECommunicationError.ERROR_LIN_WRONG_PACKAGE_LENGTH)
                        End If
                    Else
                        ShowVerboseDebugMessage("Block read Failed: " & iResult.ToString, 1)
                        Return New SCommunicationError(ECommunicationError.ERROR_LIN_READ_DATA)
                    End If
                Else
                    ShowVerboseDebugMessage("Block send Failed: " & iResult.ToString, 1)
                    Return New SCommunicationError(ECommunicationError.ERROR_LIN_WRITE_DATA)
                End If
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAMETER, ex)
            End Try

            Return New SCommunicationError(ECommunicationError.NO_ERROR)

        End Function

        ''' <summary>
        ''' The lead byte marks each frame's position: &amp;HB3 for the first, &amp;HB4 for the
        ''' last, &amp;HB2 otherwise. A single-frame block gets &amp;HB3 because the first test
        ''' wins. Math.Ceiling counts a partial last slice, which Array.Clear pads with zeros; for
        ''' example, 17 bytes go out as B3 + bytes 0–6, B2 + bytes 7–13, and B4 + bytes 14–16 plus
        ''' four zeros.
        ''' </summary>
        Friend Overrides Function TransferFlashPackages20KB8BytesPackagesSigned(ByVal aWriteBuffer() As Byte, ByVal iBytesToWrite As Integer, ByRef aReadBuffer() As Byte, ByVal iBytesToRead As Integer, ByVal bEncrypted As Boolean, Optional ByVal iBreakTime As Integer = -1) As SCommunicationError

            Dim iResult As Integer = 0
            Dim aDataOnWire(7) As Byte '8 Bytes
            Dim iBlocks As Integer = CInt(Math.Ceiling(iBytesToWrite / 7))

            Try
                For i As Integer = 0 To iBlocks - 1
                    If i = 0 Then
                        aDataOnWire(0) = &HB3
                    ElseIf i = iBlocks - 1 Then
                        aDataOnWire(0) = &HB4
                    Else
                        aDataOnWire(0) = &HB2
                    End If
                    Array.Clear(aDataOnWire, 1, 7)
                    Array.Copy(aWriteBuffer, 7 * i, aDataOnWire, 1, Math.Min(7, iBytesToWrite - 7 * i)) 'CMD + 7 Byte
                    iResult = WriteInt(PID_BIN_BOOTLOADER_MISADEX_SEND, aDataOnWire, 0, aDataOnWire.Length)
                Next

                If iResult >= 0 Then

                    ' Unlike the unsigned 8-byte transfer, no default break time is applied for
                    ' any port type; only a positive iBreakTime pauses.
                    If iBreakTime > 0 Then
                        System.Threading.Thread.Sleep(iBreakTime)
                    End If

                    'No Response on Flash done, so reading can be skipped
                    If iBytesToRead < 1 Then
                        Return New SCommunicationError(ECommunicationError.NO_ERROR)
                    End If

                    iResult = ReadInt(PID_BIN_BOOTLOADER_MISADEX_RECEIVE, aReadBuffer, 0, iBytesToRead)
                    If iResult > 0 Then
                        If aReadBuffer(0) = &H6 Then
                            'ACK
                            ShowVerboseDebugMessage("Block send ACK", 2)
                        ElseIf aReadBuffer(0) = &H15 Then
                            'NAK
                            ShowVerboseDebugMessage("Block send NAK", 2)
                            Return New SCommunicationError(ECommunicationError.ERROR_LIN_FLASH_PACKAGE_NOT_ACK)
                        Else
                            ShowVerboseDebugMessage("Block message contains no cmd: " & aReadBuffer(0).ToString("X2"), 1)
                            Return New SCommunicationError(ECommunicationError.ERROR_LIN_WRONG_PACKAGE_LENGTH)
                        End If
                    Else
                        ShowVerboseDebugMessage("Block read Failed: " & iResult.ToString, 1)
                        Return New SCommunicationError(ECommunicationError.ERROR_LIN_READ_DATA)
                    End If
                Else
                    ShowVerboseDebugMessage("Block send Failed: " & iResult.ToString, 1)
                    Return New SCommunicationError(ECommunicationError.ERROR_LIN_WRITE_DATA)
                End If
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAMETER, ex)
            End Try

            Return New SCommunicationError(ECommunicationError.NO_ERROR)

        End Function

        ''' <summary>
        ''' Probes this instance's NodeAddress on the LIN view of the port, using the shared probe
        ''' directly rather than the container path.
        ''' </summary>
        Protected Overrides Function IsOnline() As Boolean
            Return IsOnline(LINSerial, NodeAddress)
        End Function

        ''' <summary>
        ''' Initialises the port for the bootloader before probing, so it also works on a port left
        ''' in another mode. An initialisation failure reads as offline.
        ''' </summary>
        Private Shared Function IsAlive(ByVal oLINSerial As ISharedPortWrapperLIN, ByVal iNodeAddress As Byte) As Boolean
            Dim cInitError As SCommunicationError = UnknownMISADEXBootloaderOnLIN.InitSerialInterface(oLINSerial, TIMEOUT_READ, TIMEOUT_WRITE)
            If Not cInitError.IsError Then
                Return IsOnline(oLINSerial, iNodeAddress)
            End If

            Return False
        End Function

        ''' <summary>
        ''' Sends command 0 to the node. It counts as online when the transfer succeeds and reply
        ''' byte 0 is &amp;H42 once bit 7 is masked. Unlike the search, byte 1 is not compared with
        ''' the address.
        ''' </summary>
        Public Overloads Shared Function IsOnline(ByVal oLINSerial As ISharedPortWrapperLIN, ByVal iNodeAddress As Byte) As Boolean
            Dim cError As New SCommunicationError(ECommunicationError.NO_ERROR)

            Dim btoSend(2) As Byte
            Dim btoRead(7) As Byte

            btoSend(0) = &HC1 'CMD Frame
            btoSend(1) = iNodeAddress 'Address
            btoSend(2) = &H0 'Command

            cError = TransferRawDataShared(oLINSerial, btoSend, 3, btoRead, 8)

            If cError.IsError Then Return False

            'Has the Reponse ID 42h?
            If (btoRead(0) And &H7F) <> &H42 Then Return False

            'Response Valid?
            If btoRead.Length < 8 Then Return False

            'Cool, till here we know, that the device answers as expected
            Return True

        End Function

        ''' <summary>
        ''' Sends two requests to the same node: command 0 for the status reply and command 1 for
        ''' the product-line reply. Both transfers run before either reply is checked. enProductLine
        ''' is set to UNKNOWN first, so every error return leaves it there.
        ''' </summary>
        Public Shared Function GetProductLine(ByVal oLINPort As ISharedPortWrapperLIN, ByVal bNodeAddress As Byte, ByRef enProductLine As Communication.EnumProductLine) As SCommunicationError

            Dim cError As New SCommunicationError(ECommunicationError.NO_ERROR)
            Dim btoSend(2) As Byte
            Dim btoRead(7) As Byte
            Dim btoReadPP(7) As Byte

            enProductLine = Communication.EnumProductLine.UNKNOWN

            btoSend(0) = &HC1 'CMD Frame
            btoSend(1) = bNodeAddress 'Address
            btoSend(2) = &H0 'Command

            cError = TransferRawDataShared(oLINPort, btoSend, 3, btoRead, 8)

            If cError.IsError Then
                Return cError
            End If


            'Request Info about Product Line
            '-------------------------------

            btoSend(0) = &HC1 'CMD Frame
            btoSend(1) = bNodeAddress 'Address
            btoSend(2) = &H1 'Command

            cError = TransferRawDataShared(oLINPort, btoSend, 3, btoReadPP, 8)

            If cError.IsError Then
                Return cError
            End If


            'Check responses
            '-------------------------------

            If (btoRead(0) And &H7F) <> &H42 Then
                Return New SCommunicationError(ECommunicationError.ERROR_LIN_FLASH_PACKAGE_NOT_ACK)
            End If

            If btoRead.Length < 8 Then
                Return New SCommunicationError(ECommunicationError.ERROR_LIN_READ_INCOMPLETE)
            End If

            ' The product-line reply must be at least &H42 ((0 * 5) + &H42 is &H42) and must not
            ' be &HBD. That keeps the subtraction below from going negative.
            If (btoReadPP(0) = &HBD) OrElse (btoReadPP(0) < (0 * 5) + &H42) Then
                Return New SCommunicationError(ECommunicationError.ERROR_LIN_FLASH_PACKAGE_NOT_ACK)
            End If

            If btoReadPP.Length < 6 Then
                Return New SCommunicationError(ECommunicationError.ERROR_LIN_READ_INCOMPLETE)
            End If


            'Firmware version
            '-------------------------------
            Try
                Dim bVersionMajor As Integer = btoRead(1)

                ' Byte 0 minus &H42 picks the layout. &H42 maps to OFFICE; &H43 uses byte 7 as the
                ' enum value; &H44 uses only its low nibble, so byte 7 of &H3A gives 10. &H45 or
                ' higher gives ERROR_LIN_NO_PRODUCT_LINE.
                Select Case CByte(btoReadPP(0) - &H42)
                    Case 0 'ABS
                        enProductLine = Communication.EnumProductLine.OFFICE

                    Case 1
                        enProductLine = CType(btoReadPP(7), Communication.EnumProductLine)

                    Case 2 'Other new supplers
                        enProductLine = CType(CByte(btoReadPP(7) And &HF), Communication.EnumProductLine)

                    Case Else
                        Return New SCommunicationError(ECommunicationError.ERROR_LIN_NO_PRODUCT_LINE)
                End Select

            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "GetProductLine()", -1, False)
                Return New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAMETER, ex)
            End Try

            Return New SCommunicationError(ECommunicationError.NO_ERROR)

        End Function

#End Region

#Region " Productive on application part "
        ''' <summary>
        ''' In multicast mode the connect frame carries the container's connection mask in place of
        ''' a node address. This is the same &amp;HC1, mask, &amp;H3 shape that MulticastConnect
        ''' builds.
        ''' </summary>
        Protected Overrides Function GetConnectionCommand(bNodeAddress As Byte) As Byte()
            If Me.Container Is Nothing Then
                Return MyBase.GetConnectionCommand(bNodeAddress)
            Else
                Return {&HC1, Me.Container.GetConnectionMask(), &H3}
            End If
        End Function

        ''' <summary>
        ''' Adds no check of its own and defers entirely to the base implementation.
        ''' </summary>
        Friend Overrides Function CheckMultiCastResponse(dicResponse As Dictionary(Of IMulticastBLDevice, List(Of Byte)), ByRef lstWorstRespone As List(Of Byte)) As Boolean
            Return MyBase.CheckMultiCastResponse(dicResponse, lstWorstRespone)
        End Function
#End Region

        ''' <summary>
        ''' Transmit & forget application start command
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub StartAppInternal()
            ' Writes the single byte &HC2 under &HA, the same value as
            ' PID_BIN_BOOTLOADER_MISADEX_SEND, and reads nothing. WriteInt's count is discarded,
            ' and with a container attached the write goes through it.
            WriteInt(New Byte() {&HA}, New Byte() {&HC2}, 0, 1)
        End Sub

    End Class

End Namespace
