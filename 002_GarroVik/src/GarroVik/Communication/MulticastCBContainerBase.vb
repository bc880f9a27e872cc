' Groups several multicast-capable devices so that one packet written through the first of them
' reaches all of them, and each device's answer is read back and queued separately. The
' constructor filters the devices and connects them for multicast through the first one. It then
' registers itself as each device's container; DisconnectContainer and Dispose undo this. For each
' transfer, the call to SendTransferRawPacket for the first (master) device must come first: it
' writes the packet, reads every device's response chunk by chunk, classifies it and enqueues one
' result tuple per device. Later calls for the other devices only peek at their queued tuple, and
' GetResultTransferRawPacket dequeues it. The per-device queue dictionary,
' MulticastCommunicationError and ChunkSize are state shared by all calls on one instance.
Imports System.ComponentModel
Imports System.Threading
Imports GarroVik.Communication
Imports GarroVik.Scripting

Namespace GarroVik.Communication

    <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public MustInherit Class MulticastCBContainerBase
        Implements IDisposable


#Region "DEBUG-MESSAGE HELPER"
        ''' <summary>
        ''' Tag passed with every message from the helpers below, so that output from this class can
        ''' be told apart.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "MULTICASTCONTAINER"

        ''' <summary>
        ''' Each overload adds C_DEBUG_NAME and forwards to the module-level Communication helper of
        ''' the same shape, so this class never has to repeat the tag.
        ''' </summary>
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


#Region "MULTICAST-INTERNALS"

        ''' <summary>
        ''' When the constructor returned before filtering (an empty input list), a new empty list
        ''' is returned on every call, so items added to that result never reach the container.
        ''' </summary>
        Public ReadOnly Property DeviceList() As List(Of IMulticastCBDevice)
            Get
                If allDevices Is Nothing Then Return New List(Of IMulticastCBDevice)
                Return allDevices
            End Get
        End Property

        ''' <summary>
        ''' Keeps only the ControlBox entries that implement IMulticastCBDevice, in their original
        ''' order, and hands them to the interface-based constructor.
        ''' </summary>
        Public Sub New(ByVal devices As List(Of ControlBox))
            Me.New(devices.OfType(Of IMulticastCBDevice).ToList())
        End Sub


        ''' <summary>
        ''' Special signature if class is held in a list and adressed via Interfaces.
        ''' To prevent a cascade of casting and null checks in subsequent functions and methods
        ''' </summary>
        ''' <remarks>Do not allow 'NOTHING' values in list at position 0.</remarks>
        Public Sub New(ByVal devices As List(Of IMulticastCBDevice))
            ' Should be a class internal static protected member variable of classes inheriting from this class
            MulticastCommunicationError = New SCommunicationError(ECommunicationError.ERR_NOT_INITIALIZED)
            ' An empty list stops here with ERR_MULTICAST_NO_DEVICE_ADDED, leaving allDevices
            ' Nothing and MulticastActive False.
            If devices?.Count <= 0 Then
                MulticastCommunicationError = New SCommunicationError(ECommunicationError.ERR_MULTICAST_NO_DEVICE_ADDED)
                Return
            End If

            ' Keeps devices that report MulticastSupport and whose SerialPort is not a
            ' LOGIClink_TunnelWrapper, in input order. allDevices(0) then becomes the master that
            ' writes, reads and connects for the whole group.
            allDevices = devices.Where(Function(o) o.MulticastSupport AndAlso Not TypeOf (o.SerialPort) Is LOGIClink_TunnelWrapper).ToList()
            ' Multicast needs at least two devices after filtering. For example, three inputs
            ' where one is tunnel-wrapped and one lacks support leave one device, so the
            ' constructor stops here with allDevices set but multicast inactive.
            If allDevices?.Count <= 1 Then
                MulticastCommunicationError = New SCommunicationError(ECommunicationError.ERR_MULTICAST_NOT_ENOUGH_DEVICES)
                Return
            End If

            ' Level -1 is used for all of this class's routine progress messages.
            ShowVerboseDebugMessage("CONTAINER-ized", -1, False)
            ' Set before connecting, so that a failed connect or a duplicate claim below resets it
            ' through DisconnectContainer.
            bMulticastActive = True

            ' Only a successful connect lets the container claim its devices. A device that
            ' already belongs to another container makes this instance disconnect and release the
            ' devices it claimed so far in this loop, and then throw.
            If (BroadcastConnect().IsError = False) Then
                ' Taken from the first entry of the list passed in, before filtering, not from
                ' allDevices(0).
                ChunkSize = devices(0).ChunkSize
                For Each device In allDevices
                    If device.Container Is Nothing Then
                        device.Container = Me
                    Else
                        ' DisconnectContainer only clears Container where it is this instance, so
                        ' the other container keeps the device that caused the exception.
                        DisconnectContainer()
                        Throw New Exception("Illegal / duplicate usage of container. Please wrap the container in a 'Using' block or dispose the old container before using same devices with a new container.")
                    End If
                Next
            Else
                DisconnectContainer()
            End If
            ' Reached after either branch of the connect check. Each filtered device gets an empty
            ' result queue, and the error resets to OK.
            ClearQueue()
            MulticastCommunicationError = New SCommunicationError(ECommunicationError.OK)
        End Sub

        ''' <summary>
        ''' Can be called more than once. The BroadcastDisconnect result is ignored, and the Finally
        ''' block logs completion even when detaching throws.
        ''' </summary>
        Public Sub DisconnectContainer()
            Try
                If Not allDevices Is Nothing Then
                    ShowVerboseDebugMessage("de-CONTAINER-izing", -1, False)
                End If

                BroadcastDisconnect()

                bMulticastActive = False

                If Not allDevices Is Nothing Then
                    For Each dev In allDevices
                        ' Only devices still owned by this instance are released, so a device
                        ' taken over by another container keeps its new owner.
                        If dev.Container Is Me Then dev.Container = Nothing
                    Next
                End If
            Finally
                If Not allDevices Is Nothing Then
                    ShowVerboseDebugMessage("de-CONTAINER-ized", -1)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Filtered device list shared by every member. Index 0 is the master for connecting,
        ''' writing and reading, and the list order sets the order of reads and queue fills.
        ''' </summary>
        Protected allDevices As List(Of IMulticastCBDevice)

#Region "IDisposable Support"
        ''' <summary>
        ''' Set after the first Dispose call, so later calls skip DisconnectContainer.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' DisconnectContainer runs only when disposing is True, that is, when called through
            ' Dispose().
            If Not Me.disposedValue Then
                If disposing Then
                    ' This disposes the managed member-objects with dedicated cleanup requirements.
                    ' Actually only neeeded for explicit cleanup requrements. for primitive member types either containers internal or constructors
                    DisconnectContainer()
                End If

                ' Add code here to release the member-objects with dedicated cleanup requirements.
            End If
            Me.disposedValue = True
        End Sub
        ''' <summary>
        ''' Called at the end of a Using block, as the exception text in the constructor asks, so
        ''' the devices can join a new container.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing as Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#End Region

#Region "INTERNAL DEVICE MANAGEMENT"

        ''' <summary>
        ''' Queue that also remembers the most recently enqueued item in Last, which keeps its value
        ''' after that item is dequeued.
        ''' </summary>
        Protected Class QueueInternal(Of T)
            Inherits Queue(Of T)

            Public Property Last As T

            ''' <summary>
            ''' This Enqueue shadows the base method rather than overriding it, so Last is updated
            ''' only when the call goes through a QueueInternal-typed reference.
            ''' </summary>
            Public Sub Enqueue(item As T)
                Last = item
                MyBase.Enqueue(item)
            End Sub
        End Class

        ''' <summary>
        ''' Per-device FIFO of result tuples holding device, outcome, response bytes and the error
        ''' packet (set only for error packets). Getter and setter wait up to 500 ms for this
        ''' instance's monitor and go on even if it was not obtained, releasing it only when taken.
        ''' The lock covers only the reference swap, not the queues' contents.
        ''' </summary>
        Private Property Queue() As Dictionary(Of IMulticastCBDevice, QueueInternal(Of (IMulticastCBDevice, SCommunicationError, Byte(), ControlBox.SErrorPacket)))
            Get
                Dim ret As Dictionary(Of IMulticastCBDevice, QueueInternal(Of (IMulticastCBDevice, SCommunicationError, Byte(), ControlBox.SErrorPacket)))
                Dim mon As Boolean = Monitor.TryEnter(Me, 500)
                Try
                    ret = dictQueue
                Finally
                    If mon Then
                        Monitor.Exit(Me)
                    End If
                End Try
                Return ret
            End Get
            Set(value As Dictionary(Of IMulticastCBDevice, QueueInternal(Of (IMulticastCBDevice, SCommunicationError, Byte(), ControlBox.SErrorPacket))))
                Dim mon As Boolean = Monitor.TryEnter(Me, 500)
                Try
                    dictQueue = value
                Finally
                    If mon Then
                        Monitor.Exit(Me)
                    End If
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Replaces the whole dictionary, so results that earlier transfers left undequeued are
        ''' dropped. allDevices must not be Nothing here. Returns Me so calls can be chained.
        ''' </summary>
        Protected Function ClearQueue() As MulticastCBContainerBase
            Queue = New Dictionary(Of IMulticastCBDevice, QueueInternal(Of (IMulticastCBDevice, SCommunicationError, Byte(), ControlBox.SErrorPacket)))
            For Each dev In allDevices
                Queue.Add(dev, New QueueInternal(Of (IMulticastCBDevice, SCommunicationError, Byte(), ControlBox.SErrorPacket))())
            Next
            Return Me
        End Function

        ''' <summary>
        ''' Set if Multicast in general is still or was ever active; will be set to false if configured so during frmMain_Load or if disconnected
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property MulticastActive() As Boolean
            Get
                ' True from a constructor run with at least two usable devices until
                ' DisconnectContainer runs.
                Return bMulticastActive
            End Get
        End Property
        ''' <summary>
        ''' Backing field for Queue; Unlock swaps it out and back.
        ''' </summary>
        Private dictQueue As Dictionary(Of IMulticastCBDevice, QueueInternal(Of (IMulticastCBDevice, SCommunicationError, Byte(), ControlBox.SErrorPacket)))
        Private bMulticastActive As Boolean = False

        ''' <summary>
        ''' Used e.g. when reading and writing Quickcal-Collections, bulk-eeprom-writes
        ''' </summary>
        ''' <param name="currentDevice"></param>
        ''' <returns></returns>
        Protected Friend Function IsMasterDevice(currentDevice As IMulticastCBDevice) As Boolean
            ' The master is the first device of the filtered list, compared with Equals. An empty
            ' or Nothing list has no master.
            Return Not allDevices Is Nothing AndAlso allDevices.Count > 0 AndAlso allDevices(0).Equals(currentDevice)
        End Function

        ''' <summary>
        ''' -1 means not set. SendTransferRawPacket reads a negative value as "receive all expected
        ''' bytes in a single chunk".
        ''' </summary>
        Private _ChunkSize As Integer = -1
        ''' <summary>Max amount of bytes in one chunk. Can be used in transfers.</summary>
        ''' <remarks>Initialized to the 'from device' chunksize of the first device in the container when
        ''' the container is initialized</remarks>
        Protected Friend Property ChunkSize As Integer
            Get
                Return _ChunkSize
            End Get
            Set(value As Integer)
                _ChunkSize = value
            End Set
        End Property

        ''' <summary>
        ''' Connect the Ports into multicast listen AND write mode after the devices have been initialized.
        ''' Typicaly Write-Children of the port -- Connect the 'Read' devices, too!
        ''' </summary>
        Protected Friend Function BroadcastConnect() As SCommunicationError
            ' Lets the master device switch the whole list into multicast mode. A device error is
            ' passed on unchanged, a missing master gives ERR_MULTICAST_DEVICE_ERROR, and an
            ' exception is returned wrapped in ERR_UNKNOWN_ERROR instead of being thrown.
            Dim ret As SCommunicationError = New SCommunicationError(ECommunicationError.OK)

            Try
                If Not allDevices Is Nothing AndAlso allDevices.Count > 0 AndAlso Not allDevices(0) Is Nothing Then
                    Dim tempRet = allDevices(0).MulticastConnect(allDevices)
                    If tempRet.IsError Then
                        ret = tempRet
                    End If
                Else
                    Return New SCommunicationError(ECommunicationError.ERR_MULTICAST_DEVICE_ERROR)
                End If
            Catch e As Exception
                Return New SCommunicationError(ECommunicationError.ERR_UNKNOWN_ERROR, e)
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' Disconnect the socket from multicast to broadcast mode in order to reenable normal (single-cast) operation.
        ''' </summary>
        Protected Friend Function BroadcastDisconnect() As SCommunicationError
            ' Works like BroadcastConnect but calls MulticastDisconnect. Errors are returned, not
            ' thrown, which lets DisconnectContainer go on to release the devices.
            Dim ret As SCommunicationError = New SCommunicationError(ECommunicationError.OK)

            Try
                If Not allDevices Is Nothing AndAlso allDevices.Count > 0 AndAlso Not allDevices(0) Is Nothing Then
                    Dim tempRet = allDevices(0).MulticastDisconnect(allDevices)
                    If tempRet.IsError Then
                        ret = tempRet
                    End If
                Else
                    Return New SCommunicationError(ECommunicationError.ERR_MULTICAST_DEVICE_ERROR)
                End If
            Catch e As Exception
                Return New SCommunicationError(ECommunicationError.ERR_UNKNOWN_ERROR, e)
            End Try

            Return ret
        End Function

#End Region

#Region "FRONT-END DEVICE PACKET-HANDLING (Multicast)"

        ''' <summary>
        ''' Last overall outcome of the constructor or of a transfer. It is shared by the calls for
        ''' all devices, so each SendTransferRawPacket call overwrites it.
        ''' </summary>
        Private Property MulticastCommunicationError() As SCommunicationError
            Get
                Return _MulticastCommunicationError
            End Get
            Set(value As SCommunicationError)
                _MulticastCommunicationError = value
            End Set
        End Property
        Private _MulticastCommunicationError As SCommunicationError

        ''' <summary>
        ''' The setter is Friend but the getter is Private, so code outside this class can set the
        ''' flag but not read it.
        ''' </summary>
        Private bReadDynamicID As Boolean = False
        ''' <summary>
        ''' Set this Property to 'True' to indicate that this transfer is transmitting 
        ''' the command to read a measured Dynamic ID of a stick; 
        ''' Needed, because the individual responses differ from each other here; 
        ''' dataCollection will never be changed so this property is Read/Write
        ''' property to be THREAD-SAFE, please do not forget to deactivate this boolean!
        ''' </summary>
        ''' <value>'True' if ReadDynamicID; defaults to 'False'</value>
        Friend Property ReadDynamicID() As Boolean
            Private Get
                Return bReadDynamicID
            End Get
            Set(value As Boolean)
                bReadDynamicID = value
            End Set
        End Property

        Friend Function MulticastDynamicIDReadSupported(ByVal currentDevice As IMulticastCBDevice,
                                                        ByVal iNumOfSizeBytes As Integer) As Boolean
            If Not allDevices Is Nothing AndAlso allDevices.Count > 0 AndAlso Not allDevices(0) Is Nothing Then
                Dim firstDevFw As System.Version = allDevices(0).ControlboxVersionInfo.FirmwareVersion
                Dim firstDevDiag As System.Version = allDevices(0).ControlboxVersionInfo.DiagVersion

                If firstDevFw Is Nothing OrElse
                        firstDevDiag Is Nothing Then Return True

                For Each dev In allDevices
                    ' Version.CompareTo returns a positive value for a Nothing argument, so a
                    ' device with an unknown version also makes the result False.
                    If Not firstDevFw.CompareTo(dev.ControlboxVersionInfo.FirmwareVersion) = 0 OrElse
                            Not firstDevDiag.CompareTo(dev.ControlboxVersionInfo.DiagVersion) = 0 OrElse
                            firstDevFw.CompareTo(New Version(0, 0, 0, 1)) < 0 OrElse
                            firstDevDiag.CompareTo(New Version(0, 0, 0, 1)) < 0 Then
                        Return False ' all devices have to have an XCP-version since GOIO #144 like #175
                    End If
                Next
            End If
            Return True
        End Function

        ''' <summary>
        ''' Sends command or cascades to children to do so
        ''' </summary>
        ''' <param name="aPacketToSend">packet to send (1st can also send to itself, 2nd and upcoming actively send to children, so 2nd device can send to third etc.)</param>
        ''' Bulk-transfer always on
        ''' <param name="iBytesToReceive"></param>
        ''' <returns></returns>
        Protected Friend Function SendTransferRawPacket(ByVal currentDevice As IMulticastCBDevice, ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByVal iBytesToReceive As Integer) As SCommunicationError
            ' For the master, writes the packet once and reads and queues every device's answer.
            ' For any other device, it only reports the result the master call already queued.
            ' iBytesToReceiveSoFar becomes the byte count in the returned result.
            Dim iBytesToReceiveSoFar As Integer = 0,
                iByteRead As Integer = 0,
                iBytesWritten As Integer = 0

            Dim packetRead As Boolean
            Dim oWatchForPerformance As New Stopwatch()

            MulticastCommunicationError = New SCommunicationError(ECommunicationError.OK)
            Try
                If Not allDevices Is Nothing AndAlso allDevices.Count > 0 AndAlso Not allDevices(0) Is Nothing Then
                    If allDevices(0).Equals(currentDevice) Then
                        MulticastCommunicationError = New SCommunicationError(ECommunicationError.OK)
                        Dim firstDevice As IMulticastCBDevice = allDevices(0)
                        ' Both buffers are discarded before writing, so bytes left from an earlier
                        ' exchange are not read as part of this answer.
                        firstDevice.SerialPort.DiscardInBuffer()
                        firstDevice.SerialPort.DiscardOutBuffer()
                        'Send Packets
                        If iBytesToSend > 0 Then
                            oWatchForPerformance.Start()

                            ' Writes the whole array (its Length, not iBytesToSend) to the
                            ' multicast address, but the result is checked against iBytesToSend.
                            ' For example, iBytesToSend 8 and 5 bytes written gives
                            ' ERR_COMMUNICATION_WRITE_ERROR carrying 5.
                            iBytesWritten = firstDevice.SerialPort.Write(firstDevice.MultiCastSendAddress, aPacketToSend, 0, aPacketToSend.Length)
                            oWatchForPerformance.Stop()
                            ShowVerboseDebugMessage("MCWrite: " & oWatchForPerformance.ElapsedMilliseconds.ToString(), -1)

                            ' With iBytesToSend 0 nothing is written, iBytesWritten stays 0, and
                            ' the read phase below still runs.
                            If iBytesToSend <> iBytesWritten Then
                                ShowVerboseDebugMessage("SendTransferRawPacket(): MCWrite: " & iBytesWritten.ToString, -1)
                                MulticastCommunicationError = New SCommunicationError(ECommunicationError.ERR_COMMUNICATION_WRITE_ERROR, iBytesWritten)
                                Return MulticastCommunicationError
                            End If
                        End If
                    End If
                Else
                    ' Returned for a missing master whichever device called.
                    MulticastCommunicationError = New SCommunicationError(ECommunicationError.ERR_MULTICAST_DEVICE_ERROR) 'very first line back is send but nothing listed?
                    Return MulticastCommunicationError
                End If
            Catch e As Exception
                ShowVerboseDebugMessage(e, "SendTransferRawPacket()", -1)
                MulticastCommunicationError = New SCommunicationError(ECommunicationError.ERR_UNKNOWN_ERROR, e)
                Return MulticastCommunicationError
            End Try

            'If this packet matches the devices address, we read the result bytes (also those, that belong to downstream devices)
            If allDevices(0).Equals(currentDevice) Then
                ' A negative count from Write goes to the write-error branch below.
                If iBytesWritten >= 0 Then
                    'read / lookup and redistribute result to all devices.
                    If iBytesToReceive > 0 Then
                        Try
                            Dim bytesReceivedMulticast() As Byte,
                                deviceQueueMulticast As New Dictionary(Of IMulticastCBDevice, List(Of Byte))

                            ' For example, iBytesToReceive 100 with ChunkSize 32 gives chunk
                            ' starts 0, 32, 64 and 96, and the last chunk reads Math.Min(32, 4) =
                            ' 4 bytes. With ChunkSize -1 the whole 100 bytes come in one chunk.
                            Dim iChunkSize As Integer = IIf(ChunkSize < 0, iBytesToReceive, ChunkSize) ' if no chunksize allowed, use maximum - i.e. send all back in one packet
                            Dim bChunking As Boolean = False
                            Dim bTransferTimeout As Boolean = False

                            'for all bytes expected loop in chunk size steps
                            For chunkStart As Integer = 0 To iBytesToReceive - 1 Step iChunkSize ' read in packet sized chunks
                                ' Within each chunk, every device is read in list order from its
                                ' own response address, and its bytes are appended to its list.
                                ' Each device's list therefore ends up as its chunks joined in
                                ' order.
                                For Each dev In allDevices
                                    '*****************************
                                    '           OPTION 2.: Only one normal packet transferred, for repeater case not intended to transfer yet.
                                    Dim RESPONSE_ADDRESS As Byte() = dev.ControlboxVersionInfo.ReceiveAddressPPPMulticast
                                    Dim bytesToReadThisChunk As Integer = Math.Min(iChunkSize, iBytesToReceive - chunkStart)
                                    bytesReceivedMulticast = New Byte(bytesToReadThisChunk - 1) {}
                                    packetRead = False

                                    ' Once any device's chunk has been read, reads use
                                    ' BulkReadTimeout, and the device's normal timeout is restored
                                    ' right after.
                                    Dim tempTimeOut As Integer = dev.SerialPort.ReadTimeout()
                                    If bChunking Then
                                        dev.SerialPort.ReadTimeout = dev.BulkReadTimeout()
                                    End If

                                    ' Makes a single attempt. packetRead ends up True when the
                                    ' read returned fewer bytes than requested.
                                    For iPacketTry As Integer = 0 To 0

                                        oWatchForPerformance.Restart()
                                        iByteRead = dev.SerialPort.Read(RESPONSE_ADDRESS, bytesReceivedMulticast, 0, bytesToReadThisChunk)
                                        oWatchForPerformance.Stop()

                                        ShowVerboseDebugMessage("Read: " & oWatchForPerformance.ElapsedMilliseconds.ToString(), -1)

                                        If (iByteRead = bytesToReadThisChunk) Then
                                            packetRead = False
                                            Exit For
                                        Else
                                            ShowVerboseDebugMessage("SendTransferRawPacket(): iBytesReceived <> iBytesToReceive: ToRecieve: " & bytesToReadThisChunk & " / Received: " & iByteRead, 0)
                                            packetRead = True
                                            Continue For
                                        End If
                                    Next

                                    If bChunking Then
                                        dev.SerialPort.ReadTimeout = tempTimeOut
                                    End If

                                    ' A short read empties every device's collected bytes and
                                    ' records ERR_MULTICAST_TIMEOUT_SLAVE. bTransferTimeout ends
                                    ' the chunk loop after this chunk. The device loop is not left
                                    ' here, so this device's full-size buffer and the later
                                    ' devices' reads are still appended below.
                                    If packetRead Then 'we could not read the packet
                                        ShowVerboseDebugMessage("SendTransferRawPacket(): TIMEOUT", 0)
                                        bTransferTimeout = True
                                        For Each multiDev In allDevices
                                            If Not deviceQueueMulticast.ContainsKey(multiDev) Then
                                                deviceQueueMulticast.Add(multiDev, New List(Of Byte))
                                            End If
                                            deviceQueueMulticast(multiDev).Clear()
                                            deviceQueueMulticast(multiDev).AddRange(New Byte(-1) {})
                                        Next
                                        MulticastCommunicationError = New SCommunicationError(ECommunicationError.ERR_MULTICAST_TIMEOUT_SLAVE)
                                        'break; if one device fails, all fail. Since only result from first needed: Didn't work for that one, is actually no problem for others
                                    End If

                                    ' An error packet replaces every device's collected bytes with
                                    ' this same packet and ends both loops, so every device is
                                    ' then classified with that packet.
                                    If CheckForError(bytesReceivedMulticast) Then
                                        bTransferTimeout = True
                                        For Each multiDev In allDevices
                                            If Not deviceQueueMulticast.ContainsKey(multiDev) Then
                                                deviceQueueMulticast.Add(multiDev, New List(Of Byte))
                                            End If
                                            deviceQueueMulticast(multiDev).Clear()
                                            deviceQueueMulticast(multiDev).AddRange(bytesReceivedMulticast)
                                        Next
                                        Exit For
                                    End If

                                    If Not deviceQueueMulticast.ContainsKey(dev) Then
                                        deviceQueueMulticast.Add(dev, New List(Of Byte))
                                    End If
                                    ' Set after the first appended chunk, so from then on every
                                    ' read, including the other devices' reads of the first chunk,
                                    ' uses the bulk timeout.
                                    bChunking = True 'if first chunk fine, we chunk, so set bChunking so that chunks from here on will use the sensible timeout
                                    deviceQueueMulticast(dev).AddRange(bytesReceivedMulticast)
                                Next
                                ' Adds only the count of the last read in the chunk, not the sum
                                ' over devices. Three devices reading 32 bytes each add 32.
                                iBytesToReceiveSoFar += iByteRead
                                If bTransferTimeout Then Exit For
                            Next

                            ' When the last read returned nothing, no tuple is queued, so
                            ' GetResultTransferRawPacket later reports ERR_RECEIVE_TIMEOUT for
                            ' each device.
                            If iByteRead <= 0 Then Exit Try

                            ' Only devices that have an entry here get a result. Each result is
                            ' classified as success packet, error packet or plain data, and
                            ' exactly one of the three flags can be set.
                            For Each item In deviceQueueMulticast
                                Dim queuedErrStruct As ControlBox.SErrorPacket = Nothing
                                Dim bCheckForMissingError As Boolean = False,
                                    bCheckForErrorPacket As Boolean = False,
                                    bCheckForEmptySuccessPacket As Boolean = False
                                Dim currDev As IMulticastCBDevice = item.Key
                                Dim results As Byte() = item.Value.ToArray()
                                Dim resultCommError As New SCommunicationError(ECommunicationError.OK, results.Length)

                                Dim errPacketCode As ControlBoxXCP.EnumXCPErrorPacketCode = Nothing
                                Dim errorDataPacket As Byte() = New Byte() {}
                                Dim errStruct As ControlBox.SErrorPacket = Nothing
                                ' Both checks use the LIN style. A success packet leaves
                                ' resultCommError OK, whatever its length.
                                If ControlBoxXCP.CheckSuccessMessage(results, ControlBoxXCP.enumXCPStyle.LIN, errorDataPacket) Then
                                    ShowVerboseDebugMessage("SendTransferRawPacket(): Success-Packet received", 2)
                                    errStruct.PacketType = ControlBox.EnumPacketType.SUCCESS_MESSAGE
                                    errStruct.RawDataPacket = results
                                    errStruct.ErrorCodeDataPacket = errorDataPacket
                                    errStruct.DateTimeString = Now.ToString()
                                ElseIf ControlBoxXCP.CheckDataErrorMessage(results, ControlBoxXCP.enumXCPStyle.LIN, errPacketCode, errorDataPacket) Then
                                    ShowVerboseDebugMessage("SendTransferRawPacket(): Error-Packet: " & errPacketCode.ToString & " as answer for: " & BitConverter.ToString(aPacketToSend), 0)
                                    errStruct.PacketType = ControlBox.EnumPacketType.ERROR_MESSAGE
                                    errStruct.ErrorCode = errPacketCode
                                    errStruct.ErrorCodeDataPacket = errorDataPacket
                                    errStruct.RawDataPacket = results
                                    errStruct.DateTimeString = Now.ToString()
                                    ' Only error packets also put the packet structure into the
                                    ' tuple. For other results the fourth item stays at its
                                    ' default value.
                                    queuedErrStruct = errStruct
                                    bCheckForErrorPacket = True
                                Else
                                    errStruct.PacketType = ControlBox.EnumPacketType.DATA_PACKET
                                    errStruct.ErrorCodeDataPacket = New Byte() {}
                                    errStruct.RawDataPacket = results
                                    errStruct.DateTimeString = Now.ToString()
                                    ' When this device's bytes differ from iBytesToReceive, an empty
                                    ' result is reported as a slave timeout and a non-empty one as
                                    ' missing data.
                                    If results.Length <> iBytesToReceive Then ' check if whole valid (and empty chunks always missing error)
                                        ' For example, with iBytesToReceive 64, zero bytes gives
                                        ' ERR_MULTICAST_TIMEOUT_SLAVE and 40 bytes gives
                                        ' ERR_MULTICAST_DATA_MISSING.
                                        If results.Length = 0 Then
                                            bCheckForEmptySuccessPacket = True
                                        Else
                                            bCheckForMissingError = True
                                        End If
                                    End If
                                End If

                                If bCheckForErrorPacket Then resultCommError = New SCommunicationError(ECommunicationError.ERR_MULTICAST_ERROR_PACKET_RECEIVED, New SCommunicationError.SErrorSpecifier(Of ControlBox.SErrorPacket)(errStruct))
                                If bCheckForEmptySuccessPacket Then
                                    resultCommError = New SCommunicationError(ECommunicationError.ERR_MULTICAST_TIMEOUT_SLAVE)
                                End If
                                ' The count carried is the last read's iByteRead, not this
                                ' device's results.Length.
                                If bCheckForMissingError Then resultCommError = New SCommunicationError(ECommunicationError.ERR_MULTICAST_DATA_MISSING, iByteRead)
                                If resultCommError.IsError Then
                                    ' Lets a derived class replace the error for this device. The
                                    ' base version returns it unchanged.
                                    resultCommError = HandleFailures(currDev, resultCommError)
                                End If

                                Dim oTuple As (IMulticastCBDevice, SCommunicationError, Byte(), ControlBox.SErrorPacket) = (
                                     currDev, resultCommError, results, queuedErrStruct
                                    )
                                ' Any device's error becomes the overall result. When several
                                ' devices fail, the last one in list order decides it.
                                If oTuple.Item2.IsError Then
                                    MulticastCommunicationError = resultCommError
                                End If
                                ' The key exists because ClearQueue created one queue per device
                                ' in allDevices. If results are not dequeued, tuples from later
                                ' transfers pile up behind older ones.
                                Queue(currDev).Enqueue(oTuple)
                            Next

                        Catch e As Exception
                            ShowVerboseDebugMessage(e, "SendTransferRawPacket()", -1)
                            MulticastCommunicationError = New SCommunicationError(ECommunicationError.ERR_UNKNOWN_ERROR, e)
                            Return MulticastCommunicationError
                        End Try
                    End If
                Else
                    ShowVerboseDebugMessage("SendTransferRawPacket(): Write: " & iBytesWritten.ToString, -1)
                    MulticastCommunicationError = New SCommunicationError(ECommunicationError.ERR_COMMUNICATION_WRITE_ERROR, iBytesWritten)
                    Return MulticastCommunicationError
                End If
            Else
                ' A non-master call peeks at its oldest queued tuple without removing it and
                ' returns that error with the tuple's byte count. A device with nothing queued
                ' falls through and gets OK with 0 bytes.
                If Queue?.ContainsKey(currentDevice) AndAlso Queue(currentDevice).Count > 0 AndAlso Not Queue(currentDevice).Peek().Item3 Is Nothing Then
                    Dim oTuple As (IMulticastCBDevice, SCommunicationError, Byte(), ControlBox.SErrorPacket) = Queue(currentDevice).Peek()
                    If Not oTuple.Item3 Is Nothing Then iBytesToReceiveSoFar = oTuple.Item3.Length
                    MulticastCommunicationError = New SCommunicationError(oTuple.Item2, iBytesToReceiveSoFar)
                    Return MulticastCommunicationError
                End If
            End If

            ' A successful result carries the byte total; any error is returned unchanged.
            If MulticastCommunicationError.ErrorCode = ECommunicationError.OK Then
                MulticastCommunicationError = New SCommunicationError(ECommunicationError.OK, iBytesToReceiveSoFar)
            End If
            Return MulticastCommunicationError
        End Function

        ' Makes only sense on DIAL
        Private Function CheckForError(aPacket() As Byte) As Boolean
            ' True only for a packet of at least two bytes whose first byte is &HFE. The second
            ' byte is logged in hex. Nothing or a shorter packet gives False.
            Dim ret As Boolean = False
            If Not aPacket Is Nothing AndAlso aPacket.Length >= 2 AndAlso aPacket(0) = &HFE Then
                ShowVerboseDebugMessage(">>>>>>>>> ERROR packet 0x" & aPacket(1).ToString("X2") & " returned <<<<<<<<<<<", 0)
                ret = True
            End If
            Return ret
        End Function

        ''' <summary> Returns the result queued for the device by the last multicast transfer,
        ''' or a receive-timeout error if the queue of the device holds no result. </summary>
        '''
        Protected Friend Function GetResultTransferRawPacket(device As IMulticastCBDevice, iBytesToReceive As Integer) As (IMulticastCBDevice, SCommunicationError, Byte(), ControlBox.SErrorPacket)
            ' Dequeues the device's oldest tuple, so each call uses up one transfer's result, in
            ' FIFO order. With iBytesToReceive 0 or less it returns OK with no bytes and leaves
            ' the queue untouched.
            If iBytesToReceive > 0 Then
                If Queue?.ContainsKey(device) AndAlso Queue(device).Count > 0 Then
                    Return Queue(device).Dequeue()
                Else
                    Return (device, New SCommunicationError(ECommunicationError.ERR_RECEIVE_TIMEOUT), New Byte() {}, Nothing)
                End If
            Else
                Return (device, New SCommunicationError(ECommunicationError.OK), New Byte() {}, Nothing)
            End If
        End Function


        ''' <summary>
        ''' Called once per device whose response was classified as an error. Its return value is
        ''' stored in that device's tuple and may become the overall error.
        ''' </summary>
        Protected Overridable Function HandleFailures(device As IMulticastCBDevice, commError As SCommunicationError) As SCommunicationError
            Return commError
        End Function

#End Region

#Region "FRONT-END LIN-LOCK/UNLOCK SIGNALING"

        ''' <summary>
        ''' Each device runs its unlock in list order, stopping at the first error, and the result
        ''' of the last device run is returned. The saved dictionary is put back in Finally, so
        ''' results queued before the unlock survive and entries made during it are discarded.
        ''' </summary>
        Friend Function Unlock(ByVal ERessourceToUnlock As ControlBoxXCP.EnumRESOURCES) As SCommunicationError
            Dim resultCommError As SCommunicationError = New SCommunicationError(ECommunicationError.OK)
            Dim TmpCmdQueue = Queue ' dont think need in container
            Try
                ' Gives every device an empty queue for the time of the unlock.
                ClearQueue() 'don't answer old commands if new commands detected

                For Each dev In allDevices
                    resultCommError = dev.ExecuteUnlockResource(ERessourceToUnlock)
                    If resultCommError.IsError Then Exit For
                Next
            Finally
                Queue = TmpCmdQueue ' dont think need in container
                TmpCmdQueue = Nothing
            End Try
            Return resultCommError
        End Function

#End Region

#Region "MULTICASTCONTAINER GLOBAL HELPERS"
        ''' <summary>
        ''' Compares without padding, so arrays of different lengths are never equal.
        ''' </summary>
        Protected Friend Shared Function compareArraysEqual(ByVal btarFirst() As Byte, ByVal btarSecond() As Byte) As Boolean
            Return compareArraysEqual(btarFirst, btarSecond, False)
        End Function

        ''' <summary>
        ''' The same reference, including two Nothing values, gives True; a single Nothing gives
        ''' False. With bFillLeadingZeros the shorter array is extended with zero bytes at its end.
        ''' For example, {1,2} against {1,2,0} is True with padding and False without. ReDim
        ''' Preserve makes a new array for the local parameter, so the caller's array is not
        ''' changed.
        ''' </summary>
        Protected Friend Shared Function compareArraysEqual(ByVal btarFirst() As Byte, ByVal btarSecond() As Byte, bFillLeadingZeros As Boolean) As Boolean
            If btarFirst Is btarSecond Then Return True
            If btarFirst Is Nothing OrElse btarSecond Is Nothing Then Return False

            If bFillLeadingZeros Then
                If btarFirst.Length > btarSecond.Length Then
                    ReDim Preserve btarSecond(btarFirst.Length - 1)
                ElseIf btarSecond.Length > btarFirst.Length Then
                    ReDim Preserve btarFirst(btarSecond.Length - 1)
                End If
            End If

            If btarFirst.Length <> btarSecond.Length Then Return False

            For i As Integer = 0 To btarFirst.Length - 1
                If btarFirst(i) <> btarSecond(i) Then Return False
            Next

            Return True
        End Function

#End Region

    End Class


End Namespace
