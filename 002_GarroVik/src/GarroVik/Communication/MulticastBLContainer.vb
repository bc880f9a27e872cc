' Coordinates a group of bootloader devices that share one serial port in multicast mode. The
' first device in the filtered list acts as bus master. The constructor filters the devices, asks
' the master to connect all of them, claims each device by setting its Container, and builds one
' queue per device; DisconnectContainer and Dispose undo the claim. Writes and reads only touch
' the port when the master calls them: the master's Read collects one response per device and
' enqueues each into that device's queue. Every device then takes its result from its own queue
' with a further Read, so the master's Read must come first.
Imports System.ComponentModel
Imports System.Threading

Namespace GarroVik.Communication

    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class MulticastBLContainer
        Implements IDisposable

        ''' <summary>
        ''' Devices that passed the constructor's filter. Index 0 is the bus master for connect,
        ''' disconnect, write and read, and its order sets which device is master.
        ''' </summary>
        Protected allDevices As List(Of IMulticastBLDevice)

#Region "Containerize"

        ''' <summary>
        ''' Set by Dispose(Boolean) so that the disconnect runs at most once.
        ''' </summary>
        Private disposedValue As Boolean

        ''' <summary>
        ''' Before the device list is assigned, each get returns a fresh empty list. After that it
        ''' returns the container's own list, so changes made through it change the devices the
        ''' container works on.
        ''' </summary>
        Public ReadOnly Property DeviceList As List(Of IMulticastBLDevice)
            Get
                If allDevices Is Nothing Then
                    Return New List(Of IMulticastBLDevice)
                Else
                    Return allDevices
                End If
            End Get
        End Property

        ''' <summary>
        ''' Tag passed to the shared Communication debug helpers so that messages from this class
        ''' can be told apart. The private overloads below only add this tag and forward their
        ''' arguments unchanged.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "MULTICASTCONTAINER-BL"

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

        Private Shared Sub ShowTraceMessage(ByVal s As String, b() As Byte)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub
        Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

        ''' <summary>
        ''' OfType keeps only the bootloaders that implement IMulticastBLDevice and silently drops
        ''' the rest before the main constructor runs.
        ''' </summary>
        Public Sub New(ByVal devices As List(Of UnknownBootloader))
            Me.New(devices.OfType(Of IMulticastBLDevice).ToList())
        End Sub

        Public Sub New(ByVal devices As List(Of IMulticastBLDevice))
            ' Starts as a general error and is only set to None after setup has run to its end.
            ' Each early exit therefore leaves a specific error code here.
            MulticastCommunicationError = New SCommunicationError(ECommunicationError.MulticastGeneralError)
            ' An empty list ends setup with MCMissingDevices, before any filtering, connecting or
            ' queue creation.
            If devices?.Count <= 0 Then
                MulticastCommunicationError = New SCommunicationError(ECommunicationError.MCMissingDevices)
                Exit Sub
            End If
            ' Keeps devices that report multicast support and whose port is not a
            ' LOGIClink_TunnelWrapper. The order of the input is kept, so the first surviving
            ' device becomes master.
            allDevices = devices.Where(Function(o) o.MulticastSupport AndAlso TypeOf o.SerialPort IsNot LOGIClink_TunnelWrapper).ToList()
            ' Multicast needs a master plus at least one more device. For example, three inputs of
            ' which two are tunnelled leave one device, so setup stops with
            ' MCMissingMulticastSlaveDevices, with no connect and no queues built.
            If allDevices?.Count <= 1 Then
                MulticastCommunicationError = New SCommunicationError(ECommunicationError.MCMissingMulticastSlaveDevices)
                Exit Sub
            End If

            ShowVerboseDebugMessage("CONTAINER-ized", -1)
            ' Devices are only claimed if the master's broadcast connect succeeds. On failure the
            ' group is disconnected again and no device gets this container.
            If Not BroadcastConnect().IsError Then
                For Each dev In allDevices
                    ' A device may belong to only one container at a time. When a device already
                    ' has one, DisconnectContainer first releases the devices claimed so far in
                    ' this loop (only those whose Container is this instance), then the
                    ' constructor throws.
                    If dev.Container Is Nothing Then
                        dev.Container = Me
                    Else
                        DisconnectContainer()
                        Throw New Exception("Illegal / duplicate usage of container. Please wrap the container in a 'Using' block or dispose the old container before using same devices with a new container.")
                    End If
                Next

            Else
                DisconnectContainer()
            End If

            ' Builds an empty queue for every device in the list. It runs whether or not the
            ' connect succeeded, so later Reads always find a queue for each device.
            ClearQueue()

            MulticastCommunicationError = New SCommunicationError(ECommunicationError.None)
        End Sub

        ''' <summary>
        ''' Sends the broadcast disconnect through the master and ignores its result. It then
        ''' releases only the devices that still point at this container, so a device already taken
        ''' by another container keeps that claim. The Finally block writes the closing debug
        ''' message even if the disconnect throws.
        ''' </summary>
        Public Sub DisconnectContainer()
            Try
                If allDevices IsNot Nothing Then
                    ShowVerboseDebugMessage("de-CONTAINER-izing", -1)
                End If

                BroadcastDisconnect()
                If allDevices IsNot Nothing Then
                    For Each dev In allDevices
                        If dev.Container Is Me Then dev.Container = Nothing
                    Next
                End If
            Finally
                If allDevices IsNot Nothing Then
                    ShowVerboseDebugMessage("de-CONTAINER-ized", -1)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Only the first call does any work. Later calls, and calls with disposing False, do not
        ''' disconnect again.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    'Nachdem der Container disposed wurde, sollte ein DisconnectContainer laufen.
                    'Wird der DisconnectContainer vorher aufgerufen, bevor der Container disposed wird, wird Container.Dispose aufgrund seines
                    'gesetzten disposed-Flags nicht aufgerufen. Also wird hier der Disconnect durchgeführt.
                    'verwalteten Zustand (verwaltete Objekte) entsorgen
                    DisconnectContainer()

                End If

                ' The flag is set whether or not managed cleanup ran, so Dispose(False) also
                ' blocks a later disconnect.
                disposedValue = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' For usage's sake the MulticastBLHandle is passed along; the SCommunicationError may be corrected within the range (E/C/Q/CS..) 
        ''' </summary>
        ''' <remarks></remarks>

        Private _MulticastCommunicationError As SCommunicationError

        ''' <summary>
        ''' One FIFO per device, holding the results the master's Read has gathered for that device.
        ''' Each entry holds the device, its error state and its response bytes.
        ''' </summary>
        Private dictQueue As Dictionary(Of IMulticastBLDevice, QueueInternal(Of (MulticastBLHandle As IMulticastBLDevice,
                                                                                 CommunicationError As SCommunicationError,
                                                                                 Bytes As Byte())))

        ''' <summary>
        ''' The monitor only covers fetching or replacing the dictionary reference, not the Add,
        ''' Enqueue or Dequeue calls made on it afterwards. If the lock is not obtained within 500
        ''' ms, the access still goes ahead without it.
        ''' </summary>
        Private Property Queue As Dictionary(Of IMulticastBLDevice, QueueInternal(Of (MulticastBLHandle As IMulticastBLDevice,
                                                                                      CommunicationError As SCommunicationError,
                                                                                      Bytes As Byte())))
            Get
                Dim lockTaken As Boolean = Monitor.TryEnter(Me, 500)
                Try
                    Return dictQueue
                Finally
                    If lockTaken Then
                        Monitor.Exit(Me)
                    End If
                End Try
            End Get
            Set(ByVal value As Dictionary(Of IMulticastBLDevice, QueueInternal(Of (MulticastBLHandle As IMulticastBLDevice,
                                                                                   CommunicationError As SCommunicationError,
                                                                                   Bytes As Byte()))))
                Dim lockTaken As Boolean = Monitor.TryEnter(Me, 500)
                Try
                    dictQueue = value
                Finally
                    If lockTaken Then
                        Monitor.Exit(Me)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Replaces the whole dictionary, discarding any unread responses. It then adds one empty
        ''' queue per device, which Read relies on when it looks a device up by key. It returns the
        ''' container so calls can be chained.
        ''' </summary>
        Protected Function ClearQueue() As MulticastBLContainer
            Queue = New Dictionary(Of IMulticastBLDevice, QueueInternal(Of (MulticastBLHandle As IMulticastBLDevice,
                                                                            CommunicationError As SCommunicationError,
                                                                            Bytes As Byte())))
            For Each device In allDevices
                Queue.Add(device, New QueueInternal(Of (MulticastBLHandle As IMulticastBLDevice,
                                                        CommunicationError As SCommunicationError,
                                                        Bytes As Byte())))
            Next
            Return Me
        End Function

        Protected Friend Function IsMasterDevice(currentDevice As IMulticastBLDevice) As Boolean
            ' The master is whichever device holds index 0. An empty or unassigned list means no
            ' device is master.
            Return (allDevices IsNot Nothing) AndAlso (allDevices.Count > 0) AndAlso allDevices(0).Equals(currentDevice)
        End Function

        Friend Function GetNumberOfMulticastDevices() As Integer
            If allDevices IsNot Nothing Then Return allDevices.Count Else Return 0
        End Function

        ''' <summary>
        ''' Sets one bit per device. The bit index is the first byte of the device's PPP receive
        ''' address minus C_PPP_RESPONSE. For example, devices at offsets 0 and 2 give 0b00000101. A
        ''' device without address bytes adds no bit and is only logged.
        ''' </summary>
        Public Function GetConnectionMask() As Byte
            Dim bResult As Byte = 0
            For Each dev In allDevices
                Try
                    If dev.ReceiveAddressPPPMulticast IsNot Nothing AndAlso dev.ReceiveAddressPPPMulticast.Length > 0 Then
                        ' If the offset is 8 or more, the Or result exceeds 255 and CByte throws
                        ' OverflowException. The Catch swallows it, so that device adds no bit and
                        ' the loop goes on.
                        bResult = CByte(bResult Or (1 << (dev.ReceiveAddressPPPMulticast(0) - UnknownXCPOnLINControlbox.C_PPP_RESPONSE)))
                    Else
                        ShowVerboseDebugMessage("Missing PPP address info", -1)
                    End If
                Catch ex As OverflowException
                End Try
            Next
            Return bResult
        End Function

        ''' <summary>
        ''' Should only be called internally
        ''' </summary>
        Protected Friend Function BroadcastConnect() As SCommunicationError
            ' The result stays None when the master entry itself is Nothing, so in that case
            ' nothing is sent and no error is reported.
            Dim sError As SCommunicationError = New SCommunicationError(ECommunicationError.None)

            Try
                If allDevices?.Count > 0 Then

                    If allDevices?(0) IsNot Nothing Then
                        ' The master receives the whole list, itself included, and performs the
                        ' connect for the group.
                        Dim ret = allDevices(0).MulticastConnect(allDevices)
                        If ret.IsError Then
                            sError = ret
                        End If
                    End If
                Else
                    ' An empty or unassigned list has no master to connect through.
                    Return New SCommunicationError(ECommunicationError.MCMissingMasterDevice)
                End If
            Catch ex As Exception

                ' Any exception from the master's connect is turned into an APIError result
                ' instead of being thrown.
                Return New SCommunicationError(ECommunicationError.APIError, ex)
            End Try

            Return sError
        End Function

        ''' <summary>
        ''' Should only be called internally
        ''' </summary>
        Protected Friend Function BroadcastDisconnect() As SCommunicationError
            ' Mirrors BroadcastConnect: the master disconnects the whole list. An empty list gives
            ' MCMissingMasterDevice, and exceptions become APIError.
            Dim sError As SCommunicationError = New SCommunicationError(ECommunicationError.None)

            Try
                If allDevices?.Count > 0 Then
                    If allDevices?(0) IsNot Nothing Then
                        Dim ret = allDevices(0).MulticastDisconnect(allDevices)
                        If ret.IsError Then
                            sError = ret
                        End If
                    End If
                Else
                    Return New SCommunicationError(ECommunicationError.MCMissingMasterDevice)
                End If
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.APIError, ex)
            End Try

            Return sError
        End Function

        ''' <summary>
        ''' For usage's sake the SCommunicationError property is retained
        ''' with most current information. It should be accessed BEFORE
        ''' any other low-level communication procedures are called.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Property MulticastCommunicationError() As SCommunicationError
            Get
                ' Holds the outcome of the most recent constructor step, Write or Read. Each of
                ' those assigns it again before returning.
                Return _MulticastCommunicationError
            End Get
            Set(ByVal value As SCommunicationError)
                _MulticastCommunicationError = value
            End Set
        End Property

        ''' <summary>
        ''' Should only be called internally by IMulticastBLDevices
        ''' </summary>
        ''' <param name="CurrentDevice"></param>
        ''' <remarks></remarks>
        Protected Friend Sub Wait(ByVal currentDevice As IMulticastBLDevice)
            If allDevices?.Count > 0 Then
                If allDevices?(0) IsNot Nothing Then
                    If allDevices?(0).Equals(currentDevice) Then
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Should only be called internally by IMulticastBLDevices
        ''' </summary>
        ''' <param name="buffer"></param>
        ''' <param name="offset"></param>
        ''' <param name="count"></param>
        ''' <remarks></remarks>
        Protected Friend Function Write(ByVal currentDevice As IMulticastBLDevice, ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As SCommunicationError
            ' Static makes this count persist between calls on the same instance. A call from a
            ' device other than the master sends nothing and returns None carrying the byte count
            ' of the master's most recent write.
            Static csi As Integer = 0
            Dim csw As Stopwatch = New Stopwatch()

            Try

                If allDevices?.Count > 0 Then
                    If allDevices?(0) IsNot Nothing Then
                        If allDevices?(0).Equals(currentDevice) Then


                            MulticastCommunicationError = New SCommunicationError(ECommunicationError.None)
                            Dim busMaster = allDevices(0)
                            csi = 0

                            ' Both port buffers are cleared before each master write, so leftover
                            ' data from an earlier exchange cannot be taken for a response to this
                            ' one.
                            currentDevice.SerialPort.DiscardInBuffer()
                            currentDevice.SerialPort.DiscardOutBuffer()
                            ' A count of zero or less sends nothing and returns None with a count
                            ' of 0.
                            If count > 0 Then
                                csw.Start()
                                ' Sends to the master's multicast send address, so one write
                                ' reaches all devices. The port's return value is the number of
                                ' bytes it actually wrote.
                                csi = currentDevice.SerialPort.Write(busMaster.MultiCastSendAddress, buffer, offset, count)
                                csw.Stop()
                                ShowVerboseDebugMessage("MCWrite: " & csw.ElapsedMilliseconds.ToString(), -1)

                                ' A short write is reported as MCWriteJamming with the count
                                ' written. For example, count 8 with 5 written returns
                                ' MCWriteJamming carrying 5.
                                If (count = csi) Then
                                Else
                                    ShowVerboseDebugMessage("Write(): MCWrite: " & csi.ToString(), -1)

                                    MulticastCommunicationError = New SCommunicationError(ECommunicationError.MCWriteJamming, csi)
                                    Return MulticastCommunicationError
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Reached when the list is empty or unassigned, since there is then no master
                    ' to write through.
                    MulticastCommunicationError = New SCommunicationError(ECommunicationError.MCMissingMasterDevice)
                    Return MulticastCommunicationError
                End If
            Catch ex As Exception
                ' Exceptions from the port are logged and returned as APIError, not thrown.
                ShowVerboseDebugMessage(ex, "Write()", -1)
                MulticastCommunicationError = New SCommunicationError(ECommunicationError.APIError, ex)
                Return MulticastCommunicationError
            End Try

            MulticastCommunicationError = New SCommunicationError(ECommunicationError.None, csi)
            Return MulticastCommunicationError
        End Function

        ''' <summary>
        ''' Should only be called internally by IMulticastDevices
        ''' </summary>
        ''' <param name="currentDevice"></param>
        ''' <param name="buffer"></param>
        ''' <param name="offset"></param>
        ''' <param name="count"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Friend Function Read(ByVal currentDevice As IMulticastBLDevice, ByRef buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As SCommunicationError

            ' Only the master's call reads from the port and fills every device's queue. Every
            ' caller, master included, then dequeues its own entry further down, so a device that
            ' reads before the master gets MCInternalError.
            Dim iBytesReceived As Integer = 0
            Dim csw As Stopwatch = New Stopwatch()

            If count > 0 Then
                If allDevices?(0).Equals(currentDevice) Then

                    'Read() and error handling are in separate blocks to make debugging the system easier, use breakpoints to tune it further...
                    Try
                        ' Response bytes collected per device during this pass. They only reach
                        ' the queues once every device has answered with the full count.
                        Dim lookup As New Dictionary(Of IMulticastBLDevice, List(Of Byte))

                        Dim areDeviceTimeoutsOfOtherDevicesSet As Boolean = False
                        Dim rcb As IMulticastBLDevice
                        Dim uint_8PPPaddress() As Byte
                        Dim response() As Byte
                        Dim orgTimeout As Integer
                        Dim fail As Boolean
                        ' Reads one response per device over the master's port, each addressed by
                        ' that device's PPP receive address.
                        For Each rcb In allDevices
                            uint_8PPPaddress = rcb.ReceiveAddressPPPMulticast
                            response = New Byte(count - 1) {}
                            fail = False
                            ' The first device is read with the port's current timeout. Every
                            ' later device is read with its own ReadTimeout, and the port's
                            ' previous value is put back after each read.
                            orgTimeout = currentDevice.SerialPort.ReadTimeout
                            If areDeviceTimeoutsOfOtherDevicesSet Then
                                currentDevice.SerialPort.ReadTimeout = rcb.ReadTimeout
                            End If
                            csw.Restart()
                            iBytesReceived = currentDevice.SerialPort.Read(uint_8PPPaddress, response, 0, count)
                            csw.Stop()
                            ShowVerboseDebugMessage("Read: " & csw.ElapsedMilliseconds.ToString(), -1)
                            If areDeviceTimeoutsOfOtherDevicesSet Then
                                currentDevice.SerialPort.ReadTimeout = orgTimeout
                            End If
                            'do some checks and balances: in Multicast mode the number of received bytes may differ from the original intended number of bytes to receive, depending on the number
                            'of devices addressed. If the message is too long / too short or erroneous altogether, in MCReadRaw() the timeout is chosen as error code,
                            'because Multicask (disptaching and securing the slaves) is only governed by the outer loop in the watchdog which calls the master's WDLoop - implementation
                            'The timeout should be short enough to process communication errors (or collisions) but not too long to unnecessarily stall the shared SP port.

                            If iBytesReceived = count Then
                                fail = False
                            Else
                                ' Any device returning fewer or more bytes than requested ends the
                                ' whole pass with MCTimeout. Responses already read are dropped
                                ' and nothing is queued for any device.
                                ShowVerboseDebugMessage("Read(): iBytesReceived <> iBytesToReceive: ToRecieve: " & count & " / Received: " & iBytesReceived, 0)
                                fail = True
                            End If

                            'fail: reset connection and return error code
                            If fail Then
                                ShowVerboseDebugMessage("Read(): TIMEOUT", 0)
                                MulticastCommunicationError = New SCommunicationError(ECommunicationError.MCTimeout)

                                Return MulticastCommunicationError
                            Else
                                ' If a device is listed twice, both responses are appended to one
                                ' list. That entry then holds twice the requested length and is
                                ' queued as MCReadJamming, unless the master's check replaces it.
                                If Not lookup.ContainsKey(rcb) Then
                                    lookup.Add(rcb, New List(Of Byte)())
                                End If
                                lookup(rcb).AddRange(response)
                                areDeviceTimeoutsOfOtherDevicesSet = True
                            End If
                        Next

                        'Lookup: (1.)
                        'Feedback of Multicast Communication: Get addressed to each device (Example transmit and check code in Execute() ...)
                        If iBytesReceived > 0 Then

                            Dim canBeChecked As Boolean
                            Dim temp As List(Of Byte) = New List(Of Byte)
                            ' The master checks all collected responses together and may write
                            ' extracted bytes into temp. When it returns True, every device's
                            ' entry is replaced by the same contents of temp.
                            canBeChecked = allDevices(0).CheckMultiCastResponse(lookup, temp)

                            'Lookup: (2.)
                            'Return-Wert checken, bzw. extrahieren

                            For Each kvp As KeyValuePair(Of IMulticastBLDevice, List(Of Byte)) In lookup

                                Dim error_mc_dev As Boolean
                                error_mc_dev = False
                                Dim currentMCDevice As IMulticastBLDevice = kvp.Key
                                Dim cB As Byte() = kvp.Value.ToArray()
                                Dim svE As SCommunicationError
                                svE = New SCommunicationError(ECommunicationError.None, cB.Length)

                                'cB-Länge jetzt ok, um einzelne Länge pro MulticastCommunicationError Objekt

                                'Lookup: (3.)
                                'cB solange Bytes eines Response Frames, bis alle für Multicast relevanten Bytes checked, 
                                'der Rest kann geshcreddert werden

                                If canBeChecked = True Then
                                    cB = temp.ToArray
                                End If

                                ' Each entry must hold exactly count bytes. For example, with
                                ' count 6, a 12-byte duplicate entry is queued as MCReadJamming
                                ' carrying 12.
                                If cB.Length <> count Then
                                    error_mc_dev = True
                                End If

                                If error_mc_dev Then
                                    svE = New SCommunicationError(ECommunicationError.MCReadJamming, cB.Length)
                                End If

                                'Lookup: (4.)
                                'MCCommunicationErrors in einer Warteschlange halten, die der buffer schnappen kann !

                                Dim mcp As (MulticastBLHandle As IMulticastBLDevice,
                                            CommunicationError As SCommunicationError,
                                            Bytes As Byte())
                                mcp = (currentMCDevice, svE, cB)
                                ' Fails with KeyNotFoundException, caught below as APIError, if
                                ' the device has no queue, since queues are only created by
                                ' ClearQueue.
                                Queue.Item(currentMCDevice).Enqueue(mcp)

                            Next
                        End If
                    Catch ex As Exception
                        ShowVerboseDebugMessage(ex, "Read()", -1)
                        MulticastCommunicationError = New SCommunicationError(ECommunicationError.APIError, ex)

                        Return MulticastCommunicationError
                    End Try
                End If

                ' The caller's oldest entry is taken here. It is removed before any buffer checks,
                ' so an entry rejected below is lost and not retried.
                If Queue?.ContainsKey(currentDevice) AndAlso
                    Queue.Item(currentDevice).Count > 0 AndAlso
                    Queue.Item(currentDevice).Peek().Bytes IsNot Nothing Then
                    'Current Queue Dequeue
                    Dim mpq = Queue.Item(currentDevice).Dequeue()

                    Dim curCE As SCommunicationError = mpq.CommunicationError
                    Dim cB As Integer = 0
                    If mpq.Bytes IsNot Nothing Then
                        cB = mpq.Bytes.Length
                    End If
                    ' An entry already marked as an error skips the copy, leaves the buffer
                    ' untouched and returns that error with its byte count.
                    If Not curCE.IsError Then
                        Try

                            ' The caller's buffer must fit count bytes starting at offset. For
                            ' example, offset 2 and count 4 need a length of at least 6; otherwise
                            ' MCBufferTooSmall is returned.
                            If buffer?.Length >= offset + count Then
                                If mpq.Bytes.Length = count Then
                                    If buffer?.Length - offset >= mpq.Bytes.Length Then
                                        ' On success the bytes are copied into the caller's buffer
                                        ' at offset, and the entry's own state, None, is returned
                                        ' with its length.
                                        Array.Copy(mpq.Bytes, 0, buffer, offset, count)
                                    Else
                                        buffer = mpq.Bytes
                                        MulticastCommunicationError = New SCommunicationError(ECommunicationError.MCReadJamming, mpq.Bytes.Length)
                                        Return MulticastCommunicationError
                                    End If
                                Else
                                    ' A length mismatch replaces the caller's buffer (passed
                                    ' ByRef) with the queued array itself, so the caller can see
                                    ' what arrived, and MCReadJamming is returned.
                                    buffer = mpq.Bytes
                                    MulticastCommunicationError = New SCommunicationError(ECommunicationError.MCReadJamming, mpq.Bytes.Length)
                                    Return MulticastCommunicationError
                                End If
                            Else
                                MulticastCommunicationError = New SCommunicationError(ECommunicationError.MCBufferTooSmall)
                                Return MulticastCommunicationError
                            End If

                        Catch ex As Exception
                            MulticastCommunicationError = New SCommunicationError(ECommunicationError.APIError, ex)
                            Return MulticastCommunicationError
                        End Try
                    End If

                    MulticastCommunicationError = New SCommunicationError(curCE, cB)
                    Return MulticastCommunicationError
                End If

                ' The caller's queue is empty, which happens when a device reads before the master
                ' has filled the queues.
                MulticastCommunicationError = New SCommunicationError(ECommunicationError.MCInternalError)
                Return MulticastCommunicationError
            Else
                ' A count of zero or less is rejected before any port access or dequeue.
                MulticastCommunicationError = New SCommunicationError(ECommunicationError.MCBufferTooSmall)
                Return MulticastCommunicationError
            End If 'count > 0
        End Function
        ''' <summary>
        ''' A Queue that also remembers the most recently enqueued item in Last. Dequeue does not
        ''' clear Last. Because the base Enqueue is not overridable, this Overloads version only
        ''' runs when called through a QueueInternal reference.
        ''' </summary>
        Protected Class QueueInternal(Of T)
            Inherits Queue(Of T)

            Public Property Last As T
            Public Overloads Sub Enqueue(ByVal item As T)
                Last = item
                MyBase.Enqueue(item)
            End Sub
        End Class
#End Region
    End Class

End Namespace
