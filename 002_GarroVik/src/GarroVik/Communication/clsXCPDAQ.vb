' Sets up and runs XCP data acquisition (DAQ) on a serial control box. The measurement parameters
' in DriveTestMeasurementDAQ are packed into DAQ lists, ODTs and ODT entries, written to the
' device, and the streamed packets are decoded back into measurement values. Callers go through
' InitDAQ (COM settings, connect, device info queries, packing), then SetupDAQ (allocation, entry
' writes, list modes, first PIDs), then StartDAQ, and finish with StopAllDAQ. While running, a
' reader thread moves received packets into XCPDAQRawDataPacketQueue. A second thread splits off
' the PID and timestamp and fills PreParsedXCPDAQParameterQueue, and a third cuts each value out
' of the payload and hands it to EnqueueDTMeasurementDelegate. The threads share the queues, each
' with its own lock object, and a set of exit flags that StopThreads raises before aborting
' whatever is still running.
Imports System.Threading

Imports LOGIClinkAPINet

Namespace GarroVik.Communication
''' <summary>
''' The instance keeps every part of a session as fields: the device handle, the packing result in
''' DAQODTList, the first-PID and ODT assignments from SetupDAQ, and the work queues with their
''' locks and exit flags. InitDAQ rebuilds the packing, SetupDAQ rebuilds the PID maps and StartDAQ
''' rebuilds the queues and resets counters and flags, so each pass through the sequence starts from
''' freshly built structures.
''' </summary>
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Class clsXCPDAQ
        ''' <summary>
        ''' Leaves XCPDAQDevice unset, so the device must be assigned through the property before
        ''' InitDAQ or any other method that sends commands. Both constructors fill the fixed
        ''' interval-to-event-channel table that SetupDAQ later reads through GetDAQListEventNumber.
        ''' </summary>
        Public Sub New()
            SetupDAQTimeIntervallDAQIndexList()
        End Sub
        ''' <summary>
        ''' Keeps the given control box as the target of every XCP command, of the serial port
        ''' helpers and of Disconnect, then builds the same interval-to-event table as the
        ''' parameterless constructor.
        ''' </summary>
        Public Sub New(ByRef oXCPDevice As UnknownXCPControlbox)
            MyBase.New()
            XCPDAQDevice = oXCPDevice
            SetupDAQTimeIntervallDAQIndexList()
        End Sub


#Region " Public Section "
        ''' <summary>
        ''' Backing field for XCPDAQDevice; every method here reads the device through the property
        ''' at the moment of each call rather than keeping its own reference, including the reader
        ''' thread on every loop pass.
        ''' </summary>
        Private oXCPDAQDevice As UnknownXCPControlbox
        Public Property XCPDAQDevice() As UnknownXCPControlbox
            Get
                Return oXCPDAQDevice
            End Get
            Set(ByVal value As UnknownXCPControlbox)
                oXCPDAQDevice = value
            End Set
        End Property

        ''' <summary>
        ''' Callback slots read by the Call...Delegate helpers; a slot left as Nothing is skipped,
        ''' so a consumer registers only what it needs. They are invoked only from the worker thread
        ''' methods, so handlers run on those threads and not on the caller's.
        ''' </summary>
        Private dXCPPacketErrorDelegate As delegateXCPPacketErrorDelegate
        Private dTimeoutDelegate As delegateTimeoutDelegate
        Private dErrorDelegate As delegateErrorDelegate
        Private dEnqueueDTMeasurementDelegate As delegateEnqueueDTMeasurementDelegate

        ''' <summary>
        ''' Raised by the reader thread once its malformed-packet counter reaches
        ''' C_MAX_ALLOWED_MALFORMED_XCPPACKETS (25) while no exit has been requested; the timeout
        ''' check is made first, so when both counters are at their limit only TimeoutDelegate fires
        ''' for that read.
        ''' </summary>
        Public Property XCPPacketErrorDelegate() As delegateXCPPacketErrorDelegate
            Get
                Return dXCPPacketErrorDelegate
            End Get
            Set(ByVal value As delegateXCPPacketErrorDelegate)
                dXCPPacketErrorDelegate = value
            End Set
        End Property
        ''' <summary>
        ''' Raised by the reader thread once its timeout counter reaches
        ''' C_MAX_ALLOWED_DAQDATAREAD_TIMEOUTS (25) while bExitReadDataThread is False; the batch
        ''' reader does not reset its counters, so every later failed read at or above the limit
        ''' raises it again.
        ''' </summary>
        Public Property TimeoutDelegate() As delegateTimeoutDelegate
            Get
                Return dTimeoutDelegate
            End Get
            Set(ByVal value As delegateTimeoutDelegate)
                dTimeoutDelegate = value
            End Set
        End Property
        ''' <summary>
        ''' Receives the error code that ControlBoxXCP.CheckDataErrorMessage extracts from a packet
        ''' it recognises as an XCP error; that packet is then dropped and does not reach the DAQ
        ''' decoding.
        ''' </summary>
        Public Property ErrorDelegate() As delegateErrorDelegate
            Get
                Return dErrorDelegate
            End Get
            Set(ByVal value As delegateErrorDelegate)
                dErrorDelegate = value
            End Set
        End Property
        ''' <summary>
        ''' Receives one StructDriveTestParameterValues per decoded measurement, called on the
        ''' single decoding thread in queue order; the next packet is only decoded after the handler
        ''' returns, so a slow handler lets PreParsedXCPDAQParameterQueue grow.
        ''' </summary>
        Public Property EnqueueDTMeasurementDelegate() As delegateEnqueueDTMeasurementDelegate
            Get
                Return dEnqueueDTMeasurementDelegate
            End Get
            Set(ByVal value As delegateEnqueueDTMeasurementDelegate)
                dEnqueueDTMeasurementDelegate = value
            End Set
        End Property

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        Public Delegate Sub delegateXCPPacketErrorDelegate()
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        Public Delegate Sub delegateTimeoutDelegate()
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        Public Delegate Sub delegateErrorDelegate(ByVal oErrorPacketCode As ControlBoxXCP.EnumXCPErrorPacketCode)

        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        Public Delegate Sub delegateEnqueueDTMeasurementDelegate(ByVal oDTMeasurementParameterValue As StructDriveTestParameterValues)
#End Region
#Region " Private Section "

#Region " DAQ Properties "
        ''' <summary>
        ''' Input of the packing step: ParseDriveTestParameterToDAQODTParameter reads only the
        ''' dictionary's values, and it writes DAQListIndex, ODTListNumber, ODTEntryNumber and
        ''' ODTEntryByteIndex back through those same references, which the decoder reads later. The
        ''' getter is private, so callers can only assign it, and it has to be assigned before
        ''' InitDAQ or DoTestParsingDAQODTParameter.
        ''' </summary>
        Public Property DriveTestMeasurementDAQ() As Dictionary(Of String, IXCPDAQMeasurement)
            Private Get
                Return dicDriveTestMeasurementDAQ
            End Get
            Set(ByVal value As Dictionary(Of String, IXCPDAQMeasurement))
                dicDriveTestMeasurementDAQ = value
            End Set
        End Property


        ''' <summary>
        ''' Packing result: DAQ list index, then ODT number, then ODT entry number, then a
        ''' SortedList holding one key with the entry's address, size and payload offset and, as its
        ''' value, the measurements read from that entry. In ABSOLUTE_ODT_NUMBER mode ODT numbers
        ''' run on across DAQ lists (list 0 uses 0 and 1, list 1 starts at 2); in the relative modes
        ''' each list starts again at 0.
        ''' </summary>
        Private Property DAQODTList() As SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement)))))
            Get
                Return dicDAQODTList
            End Get
            Set(ByVal value As SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))))))
                dicDAQODTList = value
            End Set
        End Property
        ''' <summary>
        ''' Filled by SetupDAQ. In ABSOLUTE_ODT_NUMBER mode it maps each absolute ODT number (the
        ''' DAQODTList key) to its DAQ list, which is how the decoder finds the list from a one-byte
        ''' PID; in the relative modes it maps a DAQ list to the ODT of its first entry and the
        ''' decoder does not read it.
        ''' </summary>
        Private Property ODTDAQAssignment() As Dictionary(Of Integer, Integer)
            Get
                Return dicODTDAQAssignment
            End Get
            Set(ByVal value As Dictionary(Of Integer, Integer))
                dicODTDAQAssignment = value
            End Set
        End Property
        ''' <summary>
        ''' Per DAQ list, the PID that SetupDAQ reads back after selecting the list; in
        ''' ABSOLUTE_ODT_NUMBER mode the decoder treats a packet whose first byte equals it as the
        ''' list's first ODT, the one it reads a timestamp from.
        ''' </summary>
        Private Property DAQFirstPID() As Dictionary(Of Integer, Integer)
            Get
                Return dicDAQFirstPID
            End Get
            Set(ByVal value As Dictionary(Of Integer, Integer))
                dicDAQFirstPID = value
            End Set
        End Property
        ''' <summary>
        ''' Last timestamp per DAQ list: a packet of a list's first ODT overwrites it, and packets
        ''' of its later ODTs, which carry no timestamp field, take it over. A later-ODT packet of a
        ''' list with no entry here is dropped.
        ''' </summary>
        Private Property DAQListTimeStamp() As Dictionary(Of Integer, UInteger)
            Get
                Return dicDAQListTimeStamp
            End Get
            Set(ByVal value As Dictionary(Of Integer, UInteger))
                dicDAQListTimeStamp = value
            End Set
        End Property
        ''' <summary>
        ''' Per-list StructTimeStamp entries created by StartDAQ; the decoding thread compares
        ''' against the single oTimeStamp field rather than against this dictionary.
        ''' </summary>
        Private Property DAQListTimeStamps() As Dictionary(Of Integer, StructTimeStamp)
            Get
                Return dicTimeStamp
            End Get
            Set(ByVal value As Dictionary(Of Integer, StructTimeStamp))
                dicTimeStamp = value
            End Set
        End Property

        ''' <summary>
        ''' Number of DAQ lists the packing produced, one per distinct DAQTimeInterval among the
        ''' measurements; it is 0 before the first packing because dicDAQODTList starts empty.
        ''' </summary>
        Friend ReadOnly Property RequiredDAQLists() As Integer
            Get
                Return DAQODTList.Count
            End Get
        End Property

        ''' <summary>
        ''' Default property, so Me(i) inside SetupDAQ gives the ODT count of DAQ list i; an unknown
        ''' list yields 0, which SetupDAQ rejects with XCP_DAQ_INVALID_MEMORY_CONFIGURATION.
        ''' </summary>
        Friend Default ReadOnly Property RequiredODTLists(ByVal iDAQList As Integer) As Integer
            Get
                If DAQODTList.ContainsKey(iDAQList) Then
                    Return DAQODTList(iDAQList).Count
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Number of entries in one ODT. The ODT argument is the DAQODTList key, so callers in
        ''' ABSOLUTE_ODT_NUMBER mode pass the running absolute number, not the index within the
        ''' list; any missing level gives 0.
        ''' </summary>
        Friend ReadOnly Property RequiredODTEntries(ByVal iDAQList As Integer, ByVal iODTList As Integer) As Integer
            Get
                If DAQODTList.ContainsKey(iDAQList) Then
                    If DAQODTList(iDAQList).ContainsKey(iODTList) Then
                        Return DAQODTList(iDAQList)(iODTList).Count
                    Else
                        Return 0
                    End If
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored single-key SortedList itself, so changes made through the result
        ''' reach DAQODTList. When any level is missing a new empty list comes back, which makes a
        ''' For Each over the result do nothing. The Count = 1 and Count &gt; 1 branches return the
        ''' same object.
        ''' </summary>
        Friend ReadOnly Property ODTEntryParameter(ByVal iDAQList As Integer, ByVal iODTList As Integer, ByVal iODTEntry As Integer) As SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))
            Get
                If DAQODTList.ContainsKey(iDAQList) Then
                    If DAQODTList(iDAQList).ContainsKey(iODTList) Then
                        If DAQODTList(iDAQList)(iODTList).ContainsKey(iODTEntry) Then
                            If DAQODTList(iDAQList)(iODTList)(iODTEntry).Count = 1 Then
                                Return DAQODTList(iDAQList)(iODTList)(iODTEntry)
                            ElseIf DAQODTList(iDAQList)(iODTList)(iODTEntry).Count > 1 Then
                                Return DAQODTList(iDAQList)(iODTList)(iODTEntry)
                            Else
                                Return New SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))()
                            End If
                        Else
                            Return New SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))()
                        End If
                    Else
                        Return New SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))()
                    End If
                Else
                    Return New SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))()
                End If
            End Get
        End Property

        ''' <summary>
        ''' Tick value from the XCPGetDAQClock reply that StartDAQ requests; it seeds the per-list
        ''' timestamps and oTimeStamp, so decoded times count from that clock reading. It only holds
        ''' a device value after StartDAQ has run.
        ''' </summary>
        Public ReadOnly Property InitialDAQClockTimeStamp() As UInteger
            Get
                Return SGetDAQClock.ReceiveTimestamp
            End Get
        End Property


#Region " Extra Data Structures "
        ''' <summary>
        ''' One decoded measurement handed to EnqueueDTMeasurementDelegate. TimeStamp is the tick
        ''' count accumulated since StartDAQ's clock reading, Time is that count times
        ''' TimeStampFactor and so in milliseconds, YValue is the parameter's Calculate result and
        ''' RawArray a separate copy of the bytes the value was cut from.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        Public Structure StructDriveTestParameterValues
            Dim Parameter As IXCPDAQMeasurement
            Dim TimeStamp As ULong
            Dim Time As Double
            ''' <summary>
            ''' Converts Time from milliseconds to seconds, for example 2500 gives 2.5.
            ''' </summary>
            Public ReadOnly Property TimeInSec() As Double
                Get
                    Return Time / 1000
                End Get
            End Property
            Dim YValue As Double
            Dim RawArray As Byte()
        End Structure
        ''' <summary>
        ''' Key type of the single-entry SortedLists in DAQODTList, describing one ODT entry as
        ''' written to the device: base address, byte size, offset of its bytes in the ODT payload,
        ''' and the list's first PID once SetupDAQ knows it. Ordering looks only at BaseAddress and
        ''' then Size, so two entries with equal address and size are the same key, and changing
        ''' FirstPID does not move an entry.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        Public Structure StructXCPDAQODTEntryData
            Implements IComparer
            Implements IComparable


            Dim DAQList As Integer
            Dim ODTList As Integer
            Dim ODTEntry As Integer

            Dim BaseAddress As Integer
            Dim Size As Integer
            Dim ODTEntryOffset As Integer

            Dim FirstPID As Integer
            ''' <summary>
            ''' PID of this entry's ODT when PIDs count up from FirstPID; for example FirstPID 4 and
            ''' ODTList 2 give 6.
            ''' </summary>
            Public ReadOnly Property AbsolutePID() As Integer
                Get
                    Return FirstPID + ODTList
                End Get
            End Property
            ''' <summary>
            ''' Orders by BaseAddress, then by Size; for example (0x100, 4) sorts after (0x100, 2)
            ''' and before (0x104, 1). Both arguments are converted to this structure, so comparing
            ''' against any other type throws InvalidCastException.
            ''' </summary>
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim oX As StructXCPDAQODTEntryData = x
                Dim oY As StructXCPDAQODTEntryData = y

                Dim iResult As Integer = 0S

                If oX.BaseAddress > oY.BaseAddress Then
                    iResult = 1S
                ElseIf oX.BaseAddress < oY.BaseAddress Then
                    iResult = -1S
                ElseIf oX.Size > oY.Size Then
                    iResult = 1S
                ElseIf oX.Size < oY.Size Then
                    iResult = -1S
                Else
                    iResult = 0
                End If

                Return iResult
            End Function

            ''' <summary>
            ''' Lets SortedList order these keys through the non-generic IComparable, delegating to
            ''' Compare with this instance as the left operand.
            ''' </summary>
            Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                Return Compare(Me, obj)
            End Function
        End Structure


        ''' <summary>
        ''' A packet after its identification field and optional timestamp have been removed: the
        ''' decoded DAQ list and ODT numbers, the block number and in-batch position the reader gave
        ''' it, the timestamp that applies to it, and the remaining payload bytes.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        Public Structure StructXCPDAQData
            Dim DAQList As Integer
            Dim ODTList As Integer
            Dim BlockNumber As ULong
            Dim PacketCounter As Integer
            Dim TimeStamp As UInteger
            Dim DAQData As Byte()
        End Structure
        ''' <summary>
        ''' Reference point for timestamp accumulation: the last handled timestamp together with the
        ''' block and packet position it came from.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
        Private Structure StructTimeStamp
            Dim TimeStamp As UInteger
            Dim BlockNumber As ULong
            Dim PacketNumber As Integer
        End Structure
#End Region

#End Region
#Region " Thread Sync "
        Private dicDriveTestMeasurementDAQ As Generic.Dictionary(Of String, IXCPDAQMeasurement)
        ''' <summary>
        ''' Starts as an empty list, so RequiredDAQLists is 0 and the lookups give empty results
        ''' until InitDAQ has run the packing.
        ''' </summary>
        Dim dicDAQODTList As New SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement)))))
        Private dicODTDAQAssignment As Generic.Dictionary(Of Integer, Integer)
        Private dicDAQFirstPID As Generic.Dictionary(Of Integer, Integer)
        Private dicDAQListTimeStamp As Generic.Dictionary(Of Integer, UInteger)
        Private dicTimeStamp As New Generic.Dictionary(Of Integer, StructTimeStamp)
#End Region

#Region " SXCPGetDAQInfo "
        ''' <summary>
        ''' Fixed map from a measurement's time interval to the device event channel used for its
        ''' DAQ list in SetDAQListMode.
        ''' </summary>
        Private htDAQIndex2EventNumber As New Dictionary(Of IXCPDAQParameter.enDAQTimeInterval, Integer)
        ''' <summary>
        ''' Filled during packing with DAQ list index to time interval, in the sorted order of the
        ''' interval values; with the table above it turns a DAQ list index into an event channel.
        ''' </summary>
        Private htDAQIndex2TimeInterval As New Dictionary(Of Integer, IXCPDAQParameter.enDAQTimeInterval)

        ''' <summary>
        ''' Rebuilds the interval table from scratch, so a repeated call does not hit Add on an
        ''' existing key; each interval gets a distinct channel from 0 to 4.
        ''' </summary>
        Private Sub SetupDAQTimeIntervallDAQIndexList()
            htDAQIndex2EventNumber = New Dictionary(Of IXCPDAQParameter.enDAQTimeInterval, Integer)
            htDAQIndex2EventNumber.Add(IXCPDAQParameter.enDAQTimeInterval.SHORTTASK, 0)
            htDAQIndex2EventNumber.Add(IXCPDAQParameter.enDAQTimeInterval.MAINTASK, 1)
            htDAQIndex2EventNumber.Add(IXCPDAQParameter.enDAQTimeInterval.DRIVETESTTASK, 2)
            htDAQIndex2EventNumber.Add(IXCPDAQParameter.enDAQTimeInterval.LONGTASK, 3)
            htDAQIndex2EventNumber.Add(IXCPDAQParameter.enDAQTimeInterval.TINYTASK, 4)
        End Sub
#End Region

#Region " Dev Info "
        ''' <summary>
        ''' Device replies stored by InitDAQ's query steps; the read-only properties below are views
        ''' onto them, so every derived value (PID length, timestamp size, ODT capacity) reflects
        ''' the last InitDAQ or the values forced by DoTestParsingDAQODTParameter.
        ''' </summary>
        Private SGetCommModeInfo As ControlBoxXCP.StructGetCommModeInfo
        Private SGetStatusInfo As ControlBoxXCP.StructGetStatusInfo
        Private SGetDAQProcessorInfo As ControlBoxXCP.StructGetDAQProcessorInfo
        Private SGetDAQResolutionInfo As ControlBoxXCP.StructGetDAQResolutionInfo
        Private SGetDAQListInfo As ControlBoxXCP.StructDAQListInfo
        Private SGetDAQListMode As ControlBoxXCP.StructGetDAQListMode
        Private SGetDAQClock As ControlBoxXCP.StructGetDAQClock
        Private SReadDAQ As ControlBoxXCP.StructReadWriteDAQODTEntry
        Private SGetDAQEventInfo As ControlBoxXCP.StructGetDAQEventInfo

        ''' <summary>
        ''' SetupDAQ refuses to run when this is False, and the decoder reads timestamps only when
        ''' it is True.
        ''' </summary>
        Private ReadOnly Property TimeStampSupported() As Boolean
            Get
                Return SGetDAQProcessorInfo.DAQProperties.Timestamp_SUPPORTED
            End Get
        End Property
        ''' <summary>
        ''' The device's PID layout; it decides how ParseAndQueueDAQParameterPacket finds the DAQ
        ''' list and ODT in each packet and whether ODT numbers run on across DAQ lists during
        ''' packing and setup.
        ''' </summary>
        Private ReadOnly Property IdentificationFieldType() As ControlBoxXCP.EnumIdentificationFieldType
            Get
                Return SGetDAQProcessorInfo.DAQKeyByte.IdentificationType
            End Get
        End Property

        ''' <summary>
        ''' Bytes taken by the identification field at the start of every DAQ packet; it stays 1
        ''' until CalcPIDLength has run.
        ''' </summary>
        Private iPIDDAQLength As Integer = 1
        Private Property PIDDAQLength() As Integer
            Get
                Return iPIDDAQLength
            End Get
            Set(ByVal value As Integer)
                iPIDDAQLength = value
            End Set
        End Property
        Private ReadOnly Property Max_DAQ_Lists() As Integer
            Get
                Return SGetDAQProcessorInfo.Max_DAQLists
            End Get
        End Property
        Private ReadOnly Property Min_DAQ() As Integer
            Get
                Return SGetDAQProcessorInfo.Min_DAQ
            End Get
        End Property


        Private ReadOnly Property TimeStampUnit() As ControlBoxXCP.EnumTimeStampUnit
            Get
                Return SGetDAQResolutionInfo.TimeStampMode.Unit
            End Get
        End Property
        ''' <summary>
        ''' Reports NO_TIMESTAMP when the device has no timestamp support, whatever the resolution
        ''' reply says. Its numeric value is used as a byte count: it is taken off the first ODT's
        ''' capacity during packing and skipped after the identification field when decoding.
        ''' </summary>
        Private ReadOnly Property TimeStampSize() As ControlBoxXCP.EnumTimeStampSize
            Get
                If SGetDAQProcessorInfo.DAQProperties.Timestamp_SUPPORTED = True Then
                    Return SGetDAQResolutionInfo.TimeStampMode.Size
                Else
                    Return ControlBoxXCP.EnumTimeStampSize.NO_TIMESTAMP
                End If
            End Get
        End Property
        Private ReadOnly Property TimeStampFixed() As Boolean
            Get
                Return SGetDAQResolutionInfo.TimeStampMode.TimeStampFixed
            End Get
        End Property
        Private ReadOnly Property TimeStampTicksPerUnit() As Integer
            Get
                Return SGetDAQResolutionInfo.TimeStampTicks
            End Get
        End Property
        ''' <summary>
        ''' Granularity handed to each measurement's indexer in the packing step; the value returned
        ''' is what the packing treats as the measurement's byte extent.
        ''' </summary>
        Private ReadOnly Property ODT_Granularity() As Integer
            Get
                Return SGetDAQResolutionInfo.GranularityODTEntrySize_DAQ
            End Get
        End Property
        ''' <summary>
        ''' Largest ODT entry size from the device; the packing uses it as the byte capacity of a
        ''' whole ODT and rejects any address group larger than it.
        ''' </summary>
        Private ReadOnly Property ODT_Entry_Size() As Integer
            Get
                Return SGetDAQResolutionInfo.MaxODTEntrySize_DAQ
            End Get
        End Property


#End Region

#Region " Calculation Functions "

        ''' <summary>
        ''' Reader thread; StartDAQ creates it but only starts it once START_SELECTED has been
        ''' accepted, and the abort paths set it to Nothing.
        ''' </summary>
        Private oReadBlockedRawDataThread As System.Threading.Thread
        Private Property ReadBlockedRawDataThread() As System.Threading.Thread
            Get
                Return oReadBlockedRawDataThread
            End Get
            Set(ByVal value As System.Threading.Thread)
                oReadBlockedRawDataThread = value
            End Set
        End Property

        ''' <summary>
        ''' Queue of whole received batches, guarded by oPadLockBlockedXCPDAQRawDataPacketsQueue_2;
        ''' EnqueueBlockedRawDataPackets fills it and ParseBlockedRawDAQDataPacketThread splits it
        ''' into single packets.
        ''' </summary>
        Private Property BlockedXCPDAQRawDataQueue() As Generic.Queue(Of ControlBoxXCP.StructBlockData())
            Get
                Return oBlockedXCPDAQRawDataPacketsQueue
            End Get
            Set(ByVal value As Generic.Queue(Of ControlBoxXCP.StructBlockData()))
                oBlockedXCPDAQRawDataPacketsQueue = value
            End Set
        End Property

        Private Property ParseBlockedRawDAQDataThreads() As Generic.List(Of System.Threading.Thread)
            Get
                Return lstParseBlockedRawDataThread
            End Get
            Set(ByVal value As Generic.List(Of System.Threading.Thread))
                lstParseBlockedRawDataThread = value
            End Set
        End Property

        ''' <summary>
        ''' Single raw packets waiting for classification, guarded by
        ''' oPadLockXCPDAQRawDataPacketQueue_3; the reader thread is the producer and
        ''' ParseCheckAndQueueRawDAQDataPacketThread the consumer.
        ''' </summary>
        Private Property XCPDAQRawDataPacketQueue() As Generic.Queue(Of ControlBoxXCP.StructBlockData)
            Get
                Return oXCPDAQRawDataPacketQueue
            End Get
            Set(ByVal value As Generic.Queue(Of ControlBoxXCP.StructBlockData))
                oXCPDAQRawDataPacketQueue = value
            End Set
        End Property

        Private Property ParseCheckAndQueueRawDAQDataPacketThreads() As Generic.List(Of System.Threading.Thread)
            Get
                Return lstParseCheckAndQueueRawDAQDataPacketThread
            End Get
            Set(ByVal value As Generic.List(Of System.Threading.Thread))
                lstParseCheckAndQueueRawDAQDataPacketThread = value
            End Set
        End Property


        ''' <summary>
        ''' Packets with identification field and timestamp removed, guarded by
        ''' oPadLockPreParsedXCPDAQParameterQueue_4; filled by ParseAndQueueDAQParameterPacket and
        ''' drained by ParseXCPDAQParameterDataQueueThread.
        ''' </summary>
        Private Property PreParsedXCPDAQParameterQueue() As Generic.Queue(Of StructXCPDAQData)
            Get
                Return oPreParsedXCPDAQParameterQueue
            End Get
            Set(ByVal value As Generic.Queue(Of StructXCPDAQData))
                oPreParsedXCPDAQParameterQueue = value
            End Set
        End Property

        Private Property ParseXCPDAQParameterDataThreads() As Generic.List(Of System.Threading.Thread)
            Get
                Return lstParseXCPDAQParameterDataThreads
            End Get
            Set(ByVal value As Generic.List(Of System.Threading.Thread))
                lstParseXCPDAQParameterDataThreads = value
            End Set
        End Property

#End Region

#Region " Calculation Properties "
        ''' <summary>
        ''' Milliseconds per timestamp tick, set by CalcTimeStampFactor; it is 0 until then, which
        ''' would make every decoded Time 0.
        ''' </summary>
        Private dTimeStampFactor As Double = 0
        ''' <summary>
        ''' Largest value the device's timestamp counter can hold, used to bridge a counter wrap in
        ''' the decoder; 0 until CalcMaxTimeStampSize runs.
        ''' </summary>
        Private u32MaxTimeStampSize As UInteger = 0

        Private Property TimeStampFactor() As Double
            Get
                Return dTimeStampFactor
            End Get
            Set(ByVal value As Double)
                dTimeStampFactor = value
            End Set
        End Property
        Private Property MaxTimeStampSize() As UInteger
            Get
                Return u32MaxTimeStampSize
            End Get
            Set(ByVal value As UInteger)
                u32MaxTimeStampSize = value
            End Set
        End Property

        ''' <summary>
        ''' Computes milliseconds per tick as ticks per unit times the unit expressed in
        ''' milliseconds. For example a 10 µs unit (0.01) with 10 ticks per unit gives 0.1, so 250
        ''' accumulated ticks decode as 25 ms. An unknown unit counts as 1 ms.
        ''' </summary>
        Private Sub CalcTimeStampFactor()
            Dim iFactor As Double = 1.0

            Select Case TimeStampUnit
                Case ControlBoxXCP.EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_1S : iFactor = 1000.0
                Case ControlBoxXCP.EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_100MS : iFactor = 100.0
                Case ControlBoxXCP.EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_10MS : iFactor = 10.0
                Case ControlBoxXCP.EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_1MS : iFactor = 1.0
                Case ControlBoxXCP.EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_100US : iFactor = 0.1
                Case ControlBoxXCP.EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_10US : iFactor = 0.01
                Case ControlBoxXCP.EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_1US : iFactor = 0.001
                Case ControlBoxXCP.EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_100NS : iFactor = 0.0001
                Case ControlBoxXCP.EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_10NS : iFactor = 0.00001
                Case ControlBoxXCP.EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_1NS : iFactor = 0.000001
                Case Else : iFactor = 1.0
            End Select

            TimeStampFactor = TimeStampTicksPerUnit * iFactor

        End Sub

        ''' <summary>
        ''' Sets the identification field length to the bytes the decoder reads for each layout: 1
        ''' for the absolute PID, 2 for PID plus DAQ byte, 3 for PID plus DAQ word, 4 when a fill
        ''' byte precedes the word. Any other layout falls back to 2.
        ''' </summary>
        Private Sub CalcPIDLength()
            Select Case IdentificationFieldType
                Case ControlBoxXCP.EnumIdentificationFieldType.ABSOLUTE_ODT_NUMBER : PIDDAQLength = 1
                Case ControlBoxXCP.EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_BYTE : PIDDAQLength = 2
                Case ControlBoxXCP.EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD : PIDDAQLength = 3
                Case ControlBoxXCP.EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD_ALIGNED : PIDDAQLength = 4
                Case Else : PIDDAQLength = 2
            End Select

        End Sub

        ''' <summary>
        ''' Stores the counter maximum for the timestamp size, for example 65535 for TWO_BYTES;
        ''' NO_TIMESTAMP and unknown sizes also get 65535. The powers are computed as Double and
        ''' converted to UInteger on assignment.
        ''' </summary>
        Private Sub CalcMaxTimeStampSize()
            Dim iMaxValue As UInteger = 0

            Select Case TimeStampSize
                Case ControlBoxXCP.EnumTimeStampSize.ONE_BYTE : iMaxValue = 2 ^ 8 - 1
                Case ControlBoxXCP.EnumTimeStampSize.TWO_BYTES : iMaxValue = 2 ^ 16 - 1
                Case ControlBoxXCP.EnumTimeStampSize.FOUR_BYTES : iMaxValue = 2 ^ 32 - 1
                Case Else : iMaxValue = 2 ^ 16 - 1
            End Select

            MaxTimeStampSize = iMaxValue
        End Sub

#End Region

#Region " Debugging Functions "

        Private Shared C_DEBUG_NAME As String = "XCPDAQ"

        ''' <summary>
        ''' The debug helpers prefix every message with C_DEBUG_NAME and pass it to the shared
        ''' Communication routines; the LVL1 and LVL2 wrappers below fix the level and switch
        ''' tracing off.
        ''' </summary>
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub
        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

        Private Sub ShowDebugMessagesLVL1(ByVal strMessage As String)
            ShowVerboseDebugMessage(strMessage, 1, False)
        End Sub

        Private Sub ShowDebugMessagesLVL2(ByVal strMessage As String)
            ShowVerboseDebugMessage(strMessage, 2, False)
        End Sub
#End Region

#Region " Device Testing "

        ''' <summary>
        ''' Connects in Normal connect mode with up to four attempts, sleeping 100 ms after each
        ''' failed one, and returns the last attempt's result; afterwards the mode is set to
        ''' UserDefined whether or not the connection succeeded.
        ''' </summary>
        Friend Function ConnectXCPDAQDevice() As SCommunicationError
            Dim oCommunicationError As New SCommunicationError()
            XCPDAQDevice.ConnectMode() = ControlBoxXCP.EnumConnectMode.Normal


            For iConnectRetry As Integer = 0 To 3
                oCommunicationError = XCPDAQDevice.Connect()

                If oCommunicationError.IsError() = False Then Exit For
                System.Threading.Thread.Sleep(100)
            Next

            XCPDAQDevice.ConnectMode = ControlBoxXCP.EnumConnectMode.UserDefined

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Read buffer size that RestoreCOMPortSettings puts back; the 4096 default is what gets
        ''' restored if SetCOMPortSettings never saved a value.
        ''' </summary>
        Private iReadBufferSizeOld As Integer = 4096
        ''' <summary>
        ''' Reopens the serial port with a 20 KiB read buffer (C_COM_READBUFFERSIZE) for the DAQ
        ''' stream, keeping the previous size for RestoreCOMPortSettings. Any exception comes back
        ''' as COM_MISSING_PREREQUISITE with the exception attached instead of being thrown.
        ''' </summary>
        Public Function SetCOMPortSettings() As SCommunicationError
            Try
                ' The port is closed first so the new buffer size is set on a closed port and is
                ' in effect once it is opened again.
                If XCPDAQDevice.Serial.IsOpen Then XCPDAQDevice.Serial.Close()

                iReadBufferSizeOld = XCPDAQDevice.Serial.ReadBufferSize
                XCPDAQDevice.Serial.ReadBufferSize() = C_COM_READBUFFERSIZE
                XCPDAQDevice.Serial.Open()
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.COM_MISSING_PREREQUISITE, ex)
            End Try
            Return New SCommunicationError()
        End Function

        ''' <summary>
        ''' Undoes SetCOMPortSettings: keeps the connect mode at UserDefined, puts the saved read
        ''' buffer size back and reopens the port, returning any exception as
        ''' COM_MISSING_PREREQUISITE.
        ''' </summary>
        Public Function RestoreCOMPortSettings() As SCommunicationError
            Try
                XCPDAQDevice.ConnectMode = ControlBoxXCP.EnumConnectMode.UserDefined
                If XCPDAQDevice.Serial.IsOpen Then XCPDAQDevice.Serial.Close()
                XCPDAQDevice.Serial.ReadBufferSize = iReadBufferSizeOld


                XCPDAQDevice.Serial.Open()
            Catch ex As Exception

                Return New SCommunicationError(ECommunicationError.COM_MISSING_PREREQUISITE, ex)
            End Try
            Return New SCommunicationError()
        End Function

        ''' <summary>
        ''' Runs the preparation steps in a fixed order and stops at the first failing one,
        ''' returning its error; nothing done before is undone, so after a failed connect the port
        ''' keeps the DAQ buffer size. The processor and resolution replies of steps 4 and 5 must be
        ''' stored before the calculations and the packing, because both read ODT capacity,
        ''' timestamp size and PID layout from them.
        ''' </summary>
        Public Function InitDAQ() As SCommunicationError
            Dim oCommunicationError As New SCommunicationError()

            ' (0) setup COM
            oCommunicationError = SetCOMPortSettings()
            If oCommunicationError.IsError Then Return oCommunicationError

            ' (1) connect
            oCommunicationError = ConnectXCPDAQDevice()
            If oCommunicationError.IsError() Then Return oCommunicationError

            ' (2) SXCPGetCommModeInfo
            SGetCommModeInfo = New ControlBoxXCP.StructGetCommModeInfo()
            oCommunicationError = XCPDAQDevice.XCPGetCommModeInfo(SGetCommModeInfo)
            If oCommunicationError.IsError Then Return oCommunicationError

            ' (3) SXCPGetStatus
            SGetStatusInfo = New ControlBoxXCP.StructGetStatusInfo()
            oCommunicationError = XCPDAQDevice.XCPGetStatus(SGetStatusInfo)
            If oCommunicationError.IsError Then Return oCommunicationError

            ' (4) SXCPGetDAQProcessorInfo
            SGetDAQProcessorInfo = New ControlBoxXCP.StructGetDAQProcessorInfo()
            oCommunicationError = XCPDAQDevice.XCPGetDAQProcessorInfo(SGetDAQProcessorInfo)
            If oCommunicationError.IsError Then Return oCommunicationError

            ' (5) SXCPGetDAQResolutionInfo
            SGetDAQResolutionInfo = New ControlBoxXCP.StructGetDAQResolutionInfo()
            oCommunicationError = XCPDAQDevice.XCPGetDAQResolutionInfo(SGetDAQResolutionInfo)
            If oCommunicationError.IsError Then Return oCommunicationError

            ' Derives the tick factor, counter maximum and identification field length from the
            ' replies just read; the decoder uses all three while running.
            CalcTimeStampFactor()
            CalcMaxTimeStampSize()
            CalcPIDLength()

            ' Packs the configured measurements into DAQ lists, ODTs and entries; SetupDAQ works
            ' only from this result.
            oCommunicationError = ParseDriveTestParameterToDAQODTParameter()
            If oCommunicationError.IsError Then Return oCommunicationError

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Maps a DAQ list index to its event channel through the interval chosen during packing;
        ''' -1 means the packing created no list with that index, -2 that its interval has no
        ''' channel in the fixed table.
        ''' </summary>
        Private Function GetDAQListEventNumber(ByVal iIndex As Integer) As Integer
            If htDAQIndex2TimeInterval.ContainsKey(iIndex) Then
                Dim eTimeInterval As IXCPDAQParameter.enDAQTimeInterval = htDAQIndex2TimeInterval.Item(iIndex)
                If htDAQIndex2EventNumber.ContainsKey(eTimeInterval) Then
                    Return htDAQIndex2EventNumber.Item(eTimeInterval)
                Else
                    Return -2 'UNKOWN TIMEINTERVALL OF EVENTNUMBER
                End If
            Else
                Return -1 ' UNKOWN DAQLIST INDEX
            End If
        End Function

        ''' <summary>
        ''' Programs the packing result into the device: frees the old DAQ configuration, checks
        ''' limits, allocates lists, ODTs and entries, writes each entry's address and size, sets
        ''' each list's mode and event channel, and records the first PID per list. It must follow
        ''' InitDAQ, and each pass stops at the first device error and returns it, leaving the
        ''' device partly configured.
        ''' </summary>
        Public Function SetupDAQ() As SCommunicationError
            Dim oCommunicationError As New SCommunicationError()
            Dim iODTEntryCounter As Integer = 0

            'IF Timestamp auto or fixed shall be done--- above ---
            oCommunicationError = XCPDAQDevice.XCPFreeDAQ()
            If oCommunicationError.IsError Then Return oCommunicationError

            'configure DAQ lists (IDENTIFICATION)

            Dim iRequiredODTLists As Integer = Me.RequiredDAQLists
            ' Timestamps are required. The DAQ list count is compared with the device's event
            ' channel and DAQ list limits only when those limits are above zero, and in every case
            ' with C_MAX_SUPPORTED_DAQLISTS.
            If TimeStampSupported = False Then
                Return New SCommunicationError(ECommunicationError.XCP_DAQ_TIMESTAMP_UNSUPPORTED)
            ElseIf (SGetDAQProcessorInfo.Max_EventChannels > 0 AndAlso iRequiredODTLists > SGetDAQProcessorInfo.Max_EventChannels) _
                Or (SGetDAQProcessorInfo.Max_DAQLists > 0 AndAlso iRequiredODTLists > SGetDAQProcessorInfo.Max_DAQLists) Then
                Return New SCommunicationError(ECommunicationError.XCP_DAQ_INVALID_MEMORY_CONFIGURATION)
            ElseIf iRequiredODTLists > ControlBoxXCP.C_MAX_SUPPORTED_DAQLISTS Then
                Return New SCommunicationError(ECommunicationError.XCP_DAQ_INVALID_MEMORY_CONFIGURATION)
            End If

            '--- MAIN TASK //
            oCommunicationError = XCPDAQDevice.XCPAllocDAQ(iRequiredODTLists)
            If oCommunicationError.IsError Then Return oCommunicationError

            'Configure DAQ Event List
            'configure Event DAQLists
            For iDAQList As Integer = 0 To iRequiredODTLists - 1
                ' Each DAQ list needs at least one ODT; a list with none stops the setup before
                ' anything more is allocated.
                Dim iRequiredODTLists_DAQList As Integer = Me(iDAQList) 'new data exchange 
                If iRequiredODTLists_DAQList < 1 Then Return New SCommunicationError(ECommunicationError.XCP_DAQ_INVALID_MEMORY_CONFIGURATION)

                oCommunicationError = XCPDAQDevice.XCPAllocODT(iDAQList, iRequiredODTLists_DAQList)
                If oCommunicationError.IsError Then Return oCommunicationError
            Next

            iODTEntryCounter = 0
            For iDAQList As Integer = 0 To iRequiredODTLists - 1
                Dim iRequiredODTLists_DAQList As Integer = Me(iDAQList) 'new data exchange
                If iRequiredODTLists_DAQList < 1 Then Return New SCommunicationError(ECommunicationError.XCP_DAQ_INVALID_MEMORY_CONFIGURATION)
                ' In ABSOLUTE_ODT_NUMBER mode iODTEntryCounter keeps growing across lists, so
                ' counter plus relative ODT index gives the DAQODTList key; with two ODTs in list
                ' 0, relative ODT 0 of list 1 reads key 2. The relative modes reset it for every
                ' list. The two passes below repeat this pattern.
                If IdentificationFieldType <> ControlBoxXCP.EnumIdentificationFieldType.ABSOLUTE_ODT_NUMBER Then iODTEntryCounter = 0

                For iODTList As Integer = 0 To iRequiredODTLists_DAQList - 1
                    ' The device is addressed with the relative ODT index, while DAQODTList is
                    ' read with the counter-adjusted key.
                    Dim iRequiredODTEntries_ODTList As Integer = Me.RequiredODTEntries(iDAQList, iODTEntryCounter + iODTList)
                    oCommunicationError = XCPDAQDevice.XCPAllocODTEntries(iDAQList, iODTList, iRequiredODTEntries_ODTList)
                    If oCommunicationError.IsError Then Return oCommunicationError

                Next
                iODTEntryCounter += iRequiredODTLists_DAQList
            Next

            'Configure DAQ Event ODTList
            iODTEntryCounter = 0
            For iDAQList As Integer = 0 To iRequiredODTLists - 1
                Dim iRequiredODTLists_DAQList As Integer = Me(iDAQList) 'new data exchange

                If IdentificationFieldType <> ControlBoxXCP.EnumIdentificationFieldType.ABSOLUTE_ODT_NUMBER Then iODTEntryCounter = 0
                For iODTList As Integer = 0 To iRequiredODTLists_DAQList - 1
                    Dim iRequiredODTEntries_ODTList As Integer = Me.RequiredODTEntries(iDAQList, iODTEntryCounter + iODTList)
                    ' An ODT without entries stops the setup with
                    ' XCP_DAQ_INVALID_MEMORY_CONFIGURATION.
                    If iRequiredODTEntries_ODTList < 1 Then Return New SCommunicationError(ECommunicationError.XCP_DAQ_INVALID_MEMORY_CONFIGURATION)

                    For iODTEntry As Integer = 0 To iRequiredODTEntries_ODTList - 1

                        ' The write request built below names only address, extension, bit offset
                        ' and size, so the pointer set here decides which entry it fills.
                        oCommunicationError = XCPDAQDevice.XCPSetDAQPtr(iDAQList, iODTList, iODTEntry)

                        If oCommunicationError.IsError Then Return oCommunicationError

                        'XCPSetDAQListEntries
                        Dim iBaseAddress As Integer = 0
                        Dim iSize As Integer = 0
                        Dim iAddressExtension As Integer = 0
                        ' Address extension 0 and the bit offset Val("&hFF") = 255 are written for
                        ' every entry; bit selection for a measurement happens later in the
                        ' decoder through its BitMask and BitOffset.
                        Dim iBitOffset_HexStr As String = "FF"
                        'Default...
                        For Each oODTEntry As KeyValuePair(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement)) In Me.ODTEntryParameter(iDAQList, iODTEntryCounter + iODTList, iODTEntry)
                            iBaseAddress = oODTEntry.Key.BaseAddress
                            iSize = oODTEntry.Key.Size

                            Dim SXCPReadDAQODTEntry As New ControlBoxXCP.StructReadWriteDAQODTEntry With _
                            {.Address = iBaseAddress, _
                            .AddressExtension = iAddressExtension, _
                            .BitOffset = Val("&h" & iBitOffset_HexStr), _
                            .DAQElementSize = iSize}

                            oCommunicationError = XCPDAQDevice.XCPWriteDAQ(SXCPReadDAQODTEntry)

                            If oCommunicationError.IsError Then Return oCommunicationError
                        Next
                    Next
                Next
                iODTEntryCounter += iRequiredODTLists_DAQList
            Next

            'define ODT first PIDS and Assignment to DAQLists
            DAQFirstPID = New Dictionary(Of Integer, Integer)
            ' Both maps are rebuilt on every SetupDAQ so PIDs from an earlier setup do not remain.
            ODTDAQAssignment = New Dictionary(Of Integer, Integer)

            'assign first PIDs / DAQList Assignments
            'configure Event DAQLists
            iODTEntryCounter = 0
            For iDAQList As Integer = 0 To iRequiredODTLists - 1
                Dim iRequiredODTLists_DAQList As Integer = Me(iDAQList) 'new data exchange
                Dim iEventNumber As Integer = GetDAQListEventNumber(iDAQList)

                If IdentificationFieldType <> ControlBoxXCP.EnumIdentificationFieldType.ABSOLUTE_ODT_NUMBER Then iODTEntryCounter = 0

                For iODTList As Integer = 0 To iRequiredODTLists_DAQList - 1
                    Dim iRequiredODTEntries_ODTList As Integer = Me.RequiredODTEntries(iDAQList, iODTEntryCounter + iODTList)
                    ' The list mode is built once per ODT with the same content: priority 0, the
                    ' list's event channel, prescaler 1, direction False, timestamps on exactly
                    ' when supported, and the PID field kept on, which the decoder reads to route
                    ' every packet.
                    Dim oSXCPGetDAQListMode As ControlBoxXCP.StructSetDAQListMode = New ControlBoxXCP.StructSetDAQListMode()
                    With oSXCPGetDAQListMode
                        .DAQListNumber = iDAQList
                        .DAQListPriority = 0 'PRIORTIY BYTE TO use between ENtiy
                        .EventChannelNumber = iEventNumber
                        .PrescalerTransmissionRate = 1
                        .DAQListMode.Direction = False
                        If TimeStampSupported = False Then
                            .DAQListMode.TimeStamp = False
                        Else
                            .DAQListMode.TimeStamp = True
                        End If
                        .DAQListMode.PID_OFF = False

                    End With

                    oCommunicationError = XCPDAQDevice.XCPSetDAQListMode(oSXCPGetDAQListMode)
                    If oCommunicationError.IsError Then Return oCommunicationError
                    Dim iCurrentPID As Integer = 0
                    ' SELECT marks the list for the START_SELECTED sent by StartDAQ, and the value
                    ' left in iCurrentPID after the call is taken as the first PID. Because the
                    ' call sits inside the ODT loop, a list with several ODTs is selected once per
                    ' ODT; DAQFirstPID keeps the first answer, while each entry gets the latest
                    ' one as its FirstPID.
                    oCommunicationError = XCPDAQDevice.XCPStartStopDAQList(ControlBoxXCP.EnumStartStopDAQList.SELECT, iDAQList, iCurrentPID)
                    If oCommunicationError.IsError Then
                        Return oCommunicationError
                    End If

                    If DAQFirstPID.ContainsKey(iDAQList) = False Then
                        DAQFirstPID.Add(iDAQList, iCurrentPID)
                    End If


                    For iODTEntry As Integer = 0 To iRequiredODTEntries_ODTList - 1
                        Dim oODTEntryData As StructXCPDAQODTEntryData = Me.ODTEntryParameter(iDAQList, iODTEntryCounter + iODTList, iODTEntry).Keys(0)
                        Dim oParameterList As List(Of IXCPDAQMeasurement) = Me.ODTEntryParameter(iDAQList, iODTEntryCounter + iODTList, iODTEntry).Values(0)
                        oODTEntryData.FirstPID = iCurrentPID

                        ' The key is a structure copy and SortedList keys cannot be changed in
                        ' place, so the updated copy replaces the old one by removing and
                        ' re-adding; Remove finds the old key because Compare ignores FirstPID.
                        Me.DAQODTList.Item(iDAQList).Item(iODTEntryCounter + iODTList).Item(iODTEntry).Remove(oODTEntryData)
                        Me.DAQODTList.Item(iDAQList).Item(iODTEntryCounter + iODTList).Item(iODTEntry).Add(oODTEntryData, oParameterList)

                        ' Only the first entry of each ODT updates ODTDAQAssignment. In
                        ' ABSOLUTE_ODT_NUMBER mode every absolute ODT gets its list; in the
                        ' relative modes only the first ODT seen for a list is kept.
                        If iODTEntry = 0 Then

                            If Me.IdentificationFieldType = ControlBoxXCP.EnumIdentificationFieldType.ABSOLUTE_ODT_NUMBER Then
                                ODTDAQAssignment.Add(iODTEntryCounter + iODTList, oODTEntryData.DAQList)
                            Else
                                If Not ODTDAQAssignment.ContainsKey(oODTEntryData.DAQList) Then ODTDAQAssignment.Add(oODTEntryData.DAQList, oODTEntryData.ODTList)

                            End If
                        End If
                    Next
                Next
                iODTEntryCounter += iRequiredODTLists_DAQList
            Next

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Prepares a run and starts it: fresh queues, a DAQ clock reading, seeded timestamps,
        ''' reset counters and flags, the classification and decoding threads, then START_SELECTED,
        ''' and only after that the reader thread. If the start command fails, StopThreads tears
        ''' down the threads already running and the error is returned.
        ''' </summary>
        Public Function StartDAQ() As SCommunicationError
            Dim oCommunicationError As New SCommunicationError()

            ' The queues are replaced, not cleared, so data left from an earlier run cannot reach
            ' the new threads; 1024 is only the initial capacity, the queues grow beyond it.
            Me.BlockedXCPDAQRawDataQueue = New Generic.Queue(Of ControlBoxXCP.StructBlockData())(C_MAX_QUEUE_CAPACITY)
            Me.XCPDAQRawDataPacketQueue = New Generic.Queue(Of ControlBoxXCP.StructBlockData)(C_MAX_QUEUE_CAPACITY)

            Me.PreParsedXCPDAQParameterQueue = New Generic.Queue(Of StructXCPDAQData)(C_MAX_QUEUE_CAPACITY)

            SGetDAQClock = New ControlBoxXCP.StructGetDAQClock()

            ' The clock reading is the zero point for decoded times; if it fails, no thread has
            ' been started yet.
            oCommunicationError = XCPDAQDevice.XCPGetDAQClock(SGetDAQClock)
            If oCommunicationError.IsError Then Return oCommunicationError

            Dim iRequiredODTLists As Integer = Me.RequiredDAQLists
            Me.DAQListTimeStamp = New Generic.Dictionary(Of Integer, UInteger)
            ' zustzlich für DAQ detection
            For iDAQList As Integer = 0 To iRequiredODTLists
                ' Every list starts with the clock value as its last timestamp, so later-ODT
                ' packets arriving before the first ODT of their list are decoded instead of
                ' dropped. The range runs from 0 through the list count, one key more than there
                ' are lists.
                Me.DAQListTimeStamp.Add(iDAQList, Me.InitialDAQClockTimeStamp)
            Next

            ' Counters and flags are reset because StopThreads leaves them raised; with
            ' bExitParserThread still True and bExitParserThreadsImmediadely True, the new parser
            ' threads would leave their loops at once.
            Me.iReadDAQDataThreadCnt = 0
            Me.iParseBlockedRawDataThreadCnt = 0
            Me.iParseCheckAndQueueRawDAQDataPacketThreadCnt = 0
            Me.iParseXCPDAQParameterDataQueueThreadCnt = 0
            Me.bExitReadDataThread = False
            Me.bExitParserThread = False
            Me.bReadSuccessMessageStopAll = False
            Me.bReadSuccessMessageStopAllSuccessfully = False


            ' Starte Blocklevel threads ---->
            Me.ParseBlockedRawDAQDataThreads = New Generic.List(Of System.Threading.Thread)
            Me.ParseCheckAndQueueRawDAQDataPacketThreads = New Generic.List(Of System.Threading.Thread)


            ' Starts exactly one classification thread, as a background thread so it does not keep
            ' the process alive.
            For iDAQThreadCnt As Integer = 0 To 0
                Dim oParseCheckAndQueueRawDAQDataPacketThread As New System.Threading.Thread(AddressOf Me.ParseCheckAndQueueRawDAQDataPacketThread) _
                With {.IsBackground = True, .Name = "ParseCheckAndQueueRawDAQDataPacketThread No.: " & CType(iDAQThreadCnt, String)}
                oParseCheckAndQueueRawDAQDataPacketThread.Start()
                Me.ParseCheckAndQueueRawDAQDataPacketThreads.Add(oParseCheckAndQueueRawDAQDataPacketThread)
            Next

            ' <-----
            Me.DAQListTimeStamps = New Generic.Dictionary(Of Integer, StructTimeStamp)
            For iDAQList As Integer = 0 To Me.RequiredDAQLists - 1

                ' Every list gets the same seed, and the oTimeStamp field, which the decoder uses
                ' as its reference, is left holding the last one built here.
                Me.oTimeStamp = New StructTimeStamp() With {.TimeStamp = Me.InitialDAQClockTimeStamp, .BlockNumber = 0, .PacketNumber = 0}
                Me.DAQListTimeStamps.Add(iDAQList, Me.oTimeStamp)
            Next

            Me.ParseXCPDAQParameterDataThreads = New Generic.List(Of System.Threading.Thread)
            ' Starts exactly one decoding thread; with a single consumer, packets are decoded in
            ' queue order, which the running timestamp accumulation depends on.
            For iDAQThreadCnt As Integer = 0 To 0
                Dim oParseXCPDAQParameterQueueThread As New System.Threading.Thread(AddressOf Me.ParseXCPDAQParameterDataQueueThread) _
                With {.IsBackground = True, .Name = "ParseXCPDAQParameterDataQueueThread No.: " & CType(iDAQThreadCnt, String)}
                oParseXCPDAQParameterQueueThread.Start()
                Me.ParseXCPDAQParameterDataThreads.Add(oParseXCPDAQParameterQueueThread)
            Next


            ' Start read block thread
            Me.ReadBlockedRawDataThread = New System.Threading.Thread(AddressOf Me.ReadDAQAllDataThread) With {.Name = "ReadDAQAllDataThread", .IsBackground = True}

            ' START_SELECTED starts every list selected in SetupDAQ; the reader starts only after
            ' the device accepts it, so reading does not begin on a stopped device.
            oCommunicationError = XCPDAQDevice.XCPStartStopSynch(ControlBoxXCP.EnumStartStopSynchDAQLists.START_SELECTED, True, False)
            If oCommunicationError.IsError Then
                Me.StopThreads()
                Return oCommunicationError
            Else
                Me.ReadBlockedRawDataThread.Start()
                Return oCommunicationError
            End If

        End Function

        ''' <summary>
        ''' Shared constants: initial queue capacity, a 10 ms pause when a queue is empty
        ''' (StopAllDAQ also uses that value as its retry count), and 0 ms sleeps that only yield
        ''' the time slice.
        ''' </summary>
        Private Const C_MAX_QUEUE_CAPACITY As Integer = 1024
        Private Const C_THREAD_WAITING_SLEEP_TIME As Integer = 10
        Private Const C_THREAD_RUNNING_SLEEP_TIME As Integer = 0

        ''' <summary>
        ''' Exit flags: the plain flags ask a loop to finish once it has drained its queue, and
        ''' together with the Immediadely flags they make it leave at once. StopThreads raises all
        ''' four.
        ''' </summary>
        Private bExitReadDataThread As Boolean = False
        Private bExitReadDataThreadImmediadely As Boolean = False
        Private bExitParserThread As Boolean = False
        Private bExitParserThreadsImmediadely As Boolean = False
        Private Const C_THREAD_READ_RUNNING_SLEEP_TIME As Integer = 0

        ''' <summary>
        ''' Reader exit threshold in single-block mode: with bExitReadDataThread set, the loop ends
        ''' once its timeout counter reaches 12.
        ''' </summary>
        Private iExitReadDataThreadSerialBufferEmptyTimeouts As Integer = 12
        ''' <summary>
        ''' Serialises XCP commands sent from StopAllDAQ and from the obsolete single-packet reader.
        ''' </summary>
        Private oPadLockXCPCommunication_1 As New Object

        Private oBlockedXCPDAQRawDataPacketsQueue As New Generic.Queue(Of ControlBoxXCP.StructBlockData())(C_MAX_QUEUE_CAPACITY)
        Private oPadLockBlockedXCPDAQRawDataPacketsQueue_2 As New Object

        ''' <summary>
        ''' 20 KiB serial read buffer used while DAQ runs.
        ''' </summary>
        Private Const C_COM_READBUFFERSIZE As Integer = 20 * 1024
        Private iReadDAQDataThreadCnt As Integer = 0
        Private bReadDataThreadRunning As Boolean = False
        ''' <summary>
        ''' Limits after which the reader raises TimeoutDelegate or XCPPacketErrorDelegate.
        ''' </summary>
        Private Const C_MAX_ALLOWED_DAQDATAREAD_TIMEOUTS As Integer = 25
        Private Const C_MAX_ALLOWED_MALFORMED_XCPPACKETS As Integer = 25

        Private Const C_NUMBER_OF_BLOCKEDDAQDATA_PARSE_THREADS As Integer = 1

        Private lstParseBlockedRawDataThread As Generic.List(Of System.Threading.Thread)
        Private oXCPDAQRawDataPacketQueue As New Generic.Queue(Of ControlBoxXCP.StructBlockData)(C_MAX_QUEUE_CAPACITY)
        Private oPadLockXCPDAQRawDataPacketQueue_3 As New Object
        Private iParseBlockedRawDataThreadCnt As Integer = 0
        Private bParseBlockedRawDataThreadRunning As Boolean = False

        Private Const C_NUMBER_OF_PARSECHECKQUEUE_RAWDAQDATA_PARSE_THREADS As Integer = 1
        Private lstParseCheckAndQueueRawDAQDataPacketThread As Generic.List(Of System.Threading.Thread)

        Private oPreParsedXCPDAQParameterQueue As New Generic.Queue(Of StructXCPDAQData)(C_MAX_QUEUE_CAPACITY)
        Private oPadLockPreParsedXCPDAQParameterQueue_4 As New Object
        Private iParseCheckAndQueueRawDAQDataPacketThreadCnt As Integer = 0
        Private bParseCheckAndQueueRawDAQDataPacketThreadRunning As Boolean = False

        Private Const C_NUMBER_OF_DAQ_PARAMETERDATA_PARSE_THREADS As Integer = 1
        Private lstParseXCPDAQParameterDataThreads As Generic.List(Of System.Threading.Thread)
        Private iParseXCPDAQParameterDataQueueThreadCnt As Integer = 0
        Private bParseXCPDAQParameterDataQueueThreadRunning As Boolean = False

        ''' <summary>
        ''' While True, every dequeued packet is decoded; the block and packet order check in the
        ''' decoder only applies when it is False.
        ''' </summary>
        Private bSingleThread As Boolean = True

        ''' <summary>
        ''' Shuts the pipeline down: raises every exit flag, waits up to 500 ms for the
        ''' classification thread to report the STOP_ALL reply, aborts threads still marked as
        ''' running, clears all three queues and aborts again. Queued but unprocessed data is
        ''' discarded.
        ''' </summary>
        Private Sub StopThreads()
            Me.bReadSuccessMessageStopAll = True
            Me.bReadSuccessMessageStopAllSuccessfully = False
            Me.bExitReadDataThread = True
            Me.bExitReadDataThreadImmediadely = True
            Me.bExitParserThread = True
            Me.bExitParserThreadsImmediadely = True
            Dim oStopWatch As New Stopwatch
            oStopWatch.Start()
            ' The wait polls every millisecond and ends as soon as the reply flag is set; the time
            ' spent is logged.
            Dim dtEndTimeOfSyncOpWatch As DateTime = DateTime.Now.AddMilliseconds(500)
            While Me.bReadSuccessMessageStopAllSuccessfully = False And DateTime.Now < dtEndTimeOfSyncOpWatch
                System.Threading.Thread.Sleep(1)
            End While
            oStopWatch.Stop()
            ' bExitParserThreadsImmediadely has just been set, so these first abort blocks run for
            ' every stage whose running flag is still True.
            Me.ShowDebugMessagesLVL1("WAITING TIME: " & CType(oStopWatch.ElapsedMilliseconds, String))
            ' 2. KILL RUNNING PARSER THREADS

            If Me.bExitParserThreadsImmediadely = True And bParseBlockedRawDataThreadRunning = True Then
                Me.ShowDebugMessagesLVL2("Kill ParseBlockedRawDAQDataThreads Immediadely")
                For Each oParseBlockedRawDAQDataThread In Me.ParseBlockedRawDAQDataThreads
                    Try
                        If Not oParseBlockedRawDAQDataThread Is Nothing Then oParseBlockedRawDAQDataThread.Abort()
                    Catch oThreadAbortException As System.Threading.ThreadAbortException
                        Continue For
                    Catch ex As Exception
                        Continue For
                    Finally
                        oParseBlockedRawDAQDataThread = Nothing
                    End Try
                Next

            End If

            If Me.bExitParserThreadsImmediadely = True And bParseCheckAndQueueRawDAQDataPacketThreadRunning = True Then
                Me.ShowDebugMessagesLVL2("Kill XCPDAQParameterQueueParseThreads Immediadely")
                For Each oParseXCPDAQParameterQueueThread In Me.ParseCheckAndQueueRawDAQDataPacketThreads
                    Try
                        If Not oParseXCPDAQParameterQueueThread Is Nothing Then oParseXCPDAQParameterQueueThread.Abort()
                    Catch oThreadAbortException As System.Threading.ThreadAbortException
                        Continue For
                    Catch ex As Exception
                        Continue For
                    Finally
                        oParseXCPDAQParameterQueueThread = Nothing
                    End Try
                Next

            End If

            If Me.bExitParserThreadsImmediadely = True And bParseXCPDAQParameterDataQueueThreadRunning = True Then
                Me.ShowDebugMessagesLVL2("Kill ParseXCPDAQParameterDataThreads Immediadely")
                For Each oParseXCPDAQParameterQueueThread In Me.ParseXCPDAQParameterDataThreads
                    Try
                        If Not oParseXCPDAQParameterQueueThread Is Nothing Then oParseXCPDAQParameterQueueThread.Abort()
                    Catch oThreadAbortException As System.Threading.ThreadAbortException
                        Continue For
                    Catch ex As Exception
                        Continue For
                    Finally
                        oParseXCPDAQParameterQueueThread = Nothing
                    End Try
                Next

            End If

            ' The reader is aborted only while its running flag is set; a reader that left its
            ' loop normally has already cleared it.
            If bReadDataThreadRunning = True Then
                Me.bExitReadDataThreadImmediadely = True
                Me.ShowDebugMessagesLVL2("Kill ReadDataThread: bReadDataThreadRunning = true")
                Try

                    If Not Me.ReadBlockedRawDataThread Is Nothing Then
                        Me.ReadBlockedRawDataThread.Abort()
                    End If
                Catch oThreadAbortException As System.Threading.ThreadAbortException
                Catch ex As Exception
                Finally
                    Me.ReadBlockedRawDataThread = Nothing
                End Try
            End If
            Me.bExitParserThreadsImmediadely = True

            ' Remaining queued data is dropped; each queue's count is logged before it is cleared.
            Me.ShowDebugMessagesLVL1("Clear BlockedXCPDAQRawDataQueue: Count: " & CType(Me.BlockedXCPDAQRawDataQueue.Count, String))
            Me.BlockedXCPDAQRawDataQueue.Clear()

            Me.ShowDebugMessagesLVL1("Clear PreParsedXCPDAQParameterQueue: Count: " & CType(Me.PreParsedXCPDAQParameterQueue.Count, String))
            Me.PreParsedXCPDAQParameterQueue.Clear()

            Me.ShowDebugMessagesLVL1("Clear XCPDAQRawDataPacketQueue: Count: " & CType(Me.XCPDAQRawDataPacketQueue.Count, String))
            Me.XCPDAQRawDataPacketQueue.Clear()
            ' PARSE THREADS KILLEN
            ' 2. KILL RUNNING PARSER THREADS

            If bParseBlockedRawDataThreadRunning = True Then
                ' Second round for stages still flagged as running after the queues were emptied;
                ' a thread clears its own running flag only when it leaves its loop normally.
                Me.ShowDebugMessagesLVL2("Kill ParseBlockedRawDAQDataThreads")
                For Each oParseBlockedRawDAQDataThread In Me.ParseBlockedRawDAQDataThreads
                    Try
                        If Not oParseBlockedRawDAQDataThread Is Nothing Then oParseBlockedRawDAQDataThread.Abort()
                    Catch oThreadAbortException As System.Threading.ThreadAbortException
                        Continue For
                    Catch ex As Exception
                        Continue For
                    Finally
                        oParseBlockedRawDAQDataThread = Nothing
                    End Try
                Next

            End If

            If bParseCheckAndQueueRawDAQDataPacketThreadRunning = True Then
                Me.ShowDebugMessagesLVL2("Kill ParseCheckAndQueueRawDAQDataPacketThreads")
                For Each oParseXCPDAQParameterQueueThread In Me.ParseCheckAndQueueRawDAQDataPacketThreads
                    Try
                        If Not oParseXCPDAQParameterQueueThread Is Nothing Then oParseXCPDAQParameterQueueThread.Abort()
                    Catch oThreadAbortException As System.Threading.ThreadAbortException
                        Continue For
                    Catch ex As Exception
                        Continue For
                    Finally
                        oParseXCPDAQParameterQueueThread = Nothing
                    End Try
                Next

            End If

            If bParseXCPDAQParameterDataQueueThreadRunning = True Then
                Me.ShowDebugMessagesLVL2("Kill ParseXCPDAQParameterDataThreads")
                For Each oParseXCPDAQParameterQueueThread In Me.ParseXCPDAQParameterDataThreads
                    Try
                        If Not oParseXCPDAQParameterQueueThread Is Nothing Then oParseXCPDAQParameterQueueThread.Abort()
                    Catch oThreadAbortException As System.Threading.ThreadAbortException
                        Continue For
                    Catch ex As Exception
                        Continue For
                    Finally
                        oParseXCPDAQParameterQueueThread = Nothing
                    End Try
                Next

            End If

        End Sub

        ''' <summary>
        ''' Sends STOP_ALL up to ten times, 2 ms apart, then stops the threads and restores the
        ''' serial port. The early exit needs bReadSuccessMessageStopAllSuccessfully, which the
        ''' classification thread sets only after StopThreads has raised bReadSuccessMessageStopAll.
        ''' </summary>
        Public Function StopAllDAQ() As SCommunicationError

            Dim oCommunicationError As New SCommunicationError()

            'STOP ALL command
            'SYNC BIT wait for finished reading of ALL>?? 
            'wait till said reading complete and set read thread flag
            For i As Integer = 0 To C_THREAD_WAITING_SLEEP_TIME - 1
                If bReadSuccessMessageStopAllSuccessfully = True Then Exit For

                ' STOP_ALL is sent under the command lock so it does not interleave with other
                ' commands that take the same lock.
                Monitor.Enter(Me.oPadLockXCPCommunication_1)
                oCommunicationError = XCPDAQDevice.XCPStartStopSynch(ControlBoxXCP.EnumStartStopSynchDAQLists.STOP_ALL, False, True)
                Monitor.Exit(Me.oPadLockXCPCommunication_1)

                Thread.Sleep(2)
            Next
            ' Threads are stopped only after the stop attempts, so packets arriving meanwhile are
            ' still classified and decoded.
            Me.StopThreads()

            'Restore COM Settings
            oCommunicationError = Me.RestoreCOMPortSettings()
            If oCommunicationError.IsError Then Return oCommunicationError

            Me.ShowDebugMessagesLVL2("StopAllDAQ finished")
            Return oCommunicationError


        End Function

        ''' <summary>
        ''' Returns the device's own disconnect result; exceptions are returned as
        ''' COM_MISSING_PREREQUISITE rather than thrown.
        ''' </summary>
        Public Function Disconnect() As SCommunicationError
            Try
                Return XCPDAQDevice.Disconnect()
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.COM_MISSING_PREREQUISITE, ex)
            End Try
        End Function

        ''' <summary>
        ''' The Call helpers skip an unset delegate and otherwise invoke it on the calling worker
        ''' thread.
        ''' </summary>
        Private Sub CallXCPPacketErrorDelegate()
            If Not Me.XCPPacketErrorDelegate Is Nothing Then
                Me.XCPPacketErrorDelegate.Invoke()
            End If

        End Sub

        Private Sub CallTimeoutDelegate()
            If Not Me.TimeoutDelegate Is Nothing Then
                Me.TimeoutDelegate.Invoke()
            End If
        End Sub

        Private Sub CallErrorDelegate(ByVal oErrorPacketCode As ControlBoxXCP.EnumXCPErrorPacketCode)
            If Not Me.ErrorDelegate Is Nothing Then
                Me.ErrorDelegate.Invoke(oErrorPacketCode)
            End If
        End Sub

        Private Sub CallEnqueueDTMeasurementDelegate(ByVal oXCPDAQMeasurementValue As StructDriveTestParameterValues)
            If Not Me.EnqueueDTMeasurementDelegate Is Nothing Then
                Me.EnqueueDTMeasurementDelegate.Invoke(oXCPDAQMeasurementValue)
            End If
        End Sub

        ''' <summary>
        ''' Aborts only the reader and clears its reference, leaving the parsing threads and queues
        ''' untouched; nothing happens when the reader's running flag is already False.
        ''' </summary>
        Public Sub KillReadThreadIfRunning()

            If bReadDataThreadRunning = True Then
                Me.ShowDebugMessagesLVL2("Kill ReadDataThread")
                Try
                    If Not Me.ReadBlockedRawDataThread Is Nothing Then
                        Me.ReadBlockedRawDataThread.Abort()
                    End If
                Catch oThreadAbortException As System.Threading.ThreadAbortException
                Catch ex As Exception
                Finally
                    Me.ReadBlockedRawDataThread = Nothing
                End Try
            End If


        End Sub

        ''' <summary>
        ''' Reader thread: asks the device for all packets received so far, tags each with its
        ''' position in that batch and puts it on XCPDAQRawDataPacketQueue. The whole batch is
        ''' enqueued while the queue lock is held, so the classification thread cannot dequeue in
        ''' the middle of it.
        ''' </summary>
        Private Sub ReadDAQAllDataThread()
            Dim oCommunicationError As New SCommunicationError()
            Dim iComTimeoutCnt As Integer = 0
            Dim iComMalformedPacketCnt As Integer = 0
            Dim bIsXCPMessageByte As Boolean = False 'first command byte xcp
            Dim bSingleBlockMode As Boolean = True

            ' Prepares the device object for batched reads before the loop starts.
            XCPDAQDevice.ReadDataAllInit()

            Me.bReadDataThreadRunning = True
            ' The loop runs until one of three conditions holds: exit together with immediate
            ' exit; exit requested in single-block mode with at least 12 counted timeouts; or a
            ' STOP_ALL reply awaited and seen.
            While (Me.bExitReadDataThread And Me.bExitReadDataThreadImmediadely) = False And _
                (bSingleBlockMode And Me.bExitReadDataThread And iComTimeoutCnt >= iExitReadDataThreadSerialBufferEmptyTimeouts) = False And _
                (Me.bReadSuccessMessageStopAll And Me.bReadSuccessMessageStopAllSuccessfully) = False


                Dim arBlockedDataReceiveBuffer As ControlBoxXCP.StructBlockData() = New ControlBoxXCP.StructBlockData() {}
                Dim iPacketCnt As Integer = 0

                oCommunicationError = XCPDAQDevice.ReadDataAll(arBlockedDataReceiveBuffer, iPacketCnt)

                Me.iReadDAQDataThreadCnt += 1

                ' A batch is enqueued only without an error and with at least one packet; a read
                ' with no error, no packets and AffectedDataBytesOrElements of 0 falls through
                ' both branches and the loop reads again.
                If oCommunicationError.IsError() = False AndAlso _
                    arBlockedDataReceiveBuffer.Length > 0 Then

                    System.Threading.Monitor.Enter(oPadLockXCPDAQRawDataPacketQueue_3)
                    Dim iPacketCounter As Integer = 0

                    For Each oBlockedDataReceiveBuffer As ControlBoxXCP.StructBlockData In arBlockedDataReceiveBuffer
                        ' The loop variable is a copy of the array element, so the position set
                        ' here travels with the enqueued copy while the batch array stays
                        ' unchanged. Numbering restarts at 0 for each batch, so three packets get
                        ' 0, 1 and 2.
                        oBlockedDataReceiveBuffer.PacketCounter = iPacketCounter

                        EnqueueRawDataPacket(oBlockedDataReceiveBuffer)
                        System.Threading.Interlocked.Increment(iPacketCounter)
                    Next
                    System.Threading.Monitor.Exit(oPadLockXCPDAQRawDataPacketQueue_3)
                ElseIf (oCommunicationError.IsError = True OrElse _
                    oCommunicationError.AffectedDataBytesOrElements <> 0) Then
                    ' COM Error --->
                    If bIsXCPMessageByte = True Then

                        ' The error counters only advance while bIsXCPMessageByte is True.
                        If oCommunicationError.ErrorCode = ECommunicationError.COMLIB_CB_TIMEOUT Then
                            iComTimeoutCnt += 1


                        Else
                            iComMalformedPacketCnt += 1
                        End If
                    End If
                    ' No error Retry ----------------------->
                    If (Me.bExitReadDataThread = False) Then
                        ' Timeouts are checked first, so at most one callback is raised per failed
                        ' read.
                        If iComTimeoutCnt >= C_MAX_ALLOWED_DAQDATAREAD_TIMEOUTS Then
                            CallTimeoutDelegate()
                        ElseIf iComMalformedPacketCnt >= C_MAX_ALLOWED_MALFORMED_XCPPACKETS Then
                            CallXCPPacketErrorDelegate()
                        End If

                    End If
                End If
                ' Sleep(0) only yields, so while running the loop polls the device continuously.
                Thread.Sleep(C_THREAD_READ_RUNNING_SLEEP_TIME)
            End While
            ShowDebugMessagesLVL1("(1) ReadDAQAllDataThread stopped")
            bReadDataThreadRunning = False
        End Sub

        ''' <summary>
        ''' Adds a whole batch to the blocked queue under its lock, for
        ''' ParseBlockedRawDAQDataPacketThread to split.
        ''' </summary>
        Private Sub EnqueueBlockedRawDataPackets(ByVal arBlockedDataReceiveBuffer As ControlBoxXCP.StructBlockData())
            Monitor.Enter(Me.oPadLockBlockedXCPDAQRawDataPacketsQueue_2)
            BlockedXCPDAQRawDataQueue.Enqueue(arBlockedDataReceiveBuffer)
            Monitor.Exit(Me.oPadLockBlockedXCPDAQRawDataPacketsQueue_2)
        End Sub


        ''' <summary>
        ''' Single-packet reader marked obsolete: it reads one packet per call under the command
        ''' lock, classifies it itself instead of using the raw packet queue, and resets its error
        ''' counters after each successful read.
        ''' </summary>
        <Obsolete("This method is deprecated, use ReadDAQDataThread instead.")>
        Private Sub ReadDAQDataThread_deprecated()
            Dim oCommunicationError As New SCommunicationError()
            Dim iComTimeoutCnt As Integer = 0
            Dim iComMalformedPacketCnt As Integer = 0
            Dim bIsXCPMessageByte As Boolean = False 'first command byte xcp
            Dim bSingleBlockMode As Boolean = True

            Me.bReadDataThreadRunning = True
            While (Me.bExitReadDataThread And Me.bExitReadDataThreadImmediadely) = False And _
                (bSingleBlockMode And Me.bExitReadDataThread And iComTimeoutCnt >= iExitReadDataThreadSerialBufferEmptyTimeouts) = False And _
                (Me.bReadSuccessMessageStopAll And Me.bReadSuccessMessageStopAllSuccessfully) = False


                Dim arBlockedDataReceiveBuffer As Byte() = {}

                Monitor.Enter(Me.oPadLockXCPCommunication_1)
                oCommunicationError = XCPDAQDevice.ReadData(arBlockedDataReceiveBuffer)
                Me.iReadDAQDataThreadCnt += 1
                Monitor.Exit(Me.oPadLockXCPCommunication_1)

                If oCommunicationError.IsError() = False Then

                    Dim oDataBlock As New ControlBoxXCP.StructBlockData With
                        {.DataBlock = arBlockedDataReceiveBuffer}
                    ' A successful read clears both counters and enables counting, so only
                    ' consecutive failures reach the limits.
                    iComTimeoutCnt = 0
                    iComMalformedPacketCnt = 0
                    bIsXCPMessageByte = True

                    Dim arData As Byte() = {}
                    Dim oXCPErrorPacketCode As ControlBoxXCP.EnumXCPErrorPacketCode

                    If ControlBoxXCP.CheckDataErrorMessage(arBlockedDataReceiveBuffer, ControlBoxXCP.enumXCPStyle.Serial, oXCPErrorPacketCode, arData) = False Then
                        Me.ShowDebugMessagesLVL1("----------------------------" & vbCrLf & "ReadDAQDataThread Received data: " & BitConverter.ToString(arBlockedDataReceiveBuffer, 0) & " Iteration: " & CType(Me.iReadDAQDataThreadCnt, String))

                        If Me.bReadSuccessMessageStopAll = True AndAlso _
                           ControlBoxXCP.CheckSuccessMessage(arBlockedDataReceiveBuffer, ControlBoxXCP.enumXCPStyle.Serial, arData) = True Then
                            Me.bReadSuccessMessageStopAllSuccessfully = True
                            Me.ShowDebugMessagesLVL1("    >>> ReadDAQDataThread Start_Stop_Sync OK Message RECEIVED !!! <<<")
                        ElseIf Me.bReadSuccessMessageStopAll = True Then
                            Me.ShowDebugMessagesLVL1("ReadDAQDataThread Waiting for Start_Stop_Sync OK Message")
                            Me.ParseAndQueueDAQParameterPacket(oDataBlock)
                        Else
                            Me.ParseAndQueueDAQParameterPacket(oDataBlock)
                        End If
                    Else ' Errormessage
                        Me.ShowDebugMessagesLVL1("Received error packet: " & BitConverter.ToString(arBlockedDataReceiveBuffer, 0))
                        Me.CallErrorDelegate(oXCPErrorPacketCode)
                    End If
                ElseIf oCommunicationError.IsError() = False AndAlso oCommunicationError.AffectedDataBytesOrElements = 0 Then
                    Me.ShowDebugMessagesLVL2("No data received in ReadDAQDataThread")
                Else
                    Me.ShowDebugMessagesLVL1("Error occured in ReadDAQDataThread: " & oCommunicationError.ToFullString() & " Received data: " & BitConverter.ToString(arBlockedDataReceiveBuffer, 0))
                    ' COM Error --->
                    If bIsXCPMessageByte = True Then

                        If oCommunicationError.ErrorCode = ECommunicationError.COMLIB_CB_TIMEOUT Then
                            Me.ShowDebugMessagesLVL1("Timeout!")
                            iComTimeoutCnt += 1


                        Else
                            Me.ShowDebugMessagesLVL1("Malformed Packet!")
                            iComMalformedPacketCnt += 1
                        End If
                    Else
                        Me.ShowDebugMessagesLVL1("Unknown/Other Error!")
                    End If
                    ' No error Retry ----------------------->
                    If (Me.bExitReadDataThread = False) Then
                        If iComTimeoutCnt >= C_MAX_ALLOWED_DAQDATAREAD_TIMEOUTS Then
                            Me.CallTimeoutDelegate()
                        ElseIf iComMalformedPacketCnt >= C_MAX_ALLOWED_MALFORMED_XCPPACKETS Then
                            Me.CallXCPPacketErrorDelegate()
                        End If

                    End If
                End If
                Thread.Sleep(1)
            End While
            ShowDebugMessagesLVL2("ReadDAQDataThread stopped")
            bReadDataThreadRunning = False
        End Sub


        ''' <summary>
        ''' Splits each batch from BlockedXCPDAQRawDataQueue into single packets on the raw packet
        ''' queue. It leaves when both exit flags are set, or when bExitParserThread is set and its
        ''' last check found the queue empty, so a normal stop drains the queue first.
        ''' </summary>
        Private Sub ParseBlockedRawDAQDataPacketThread()

            Dim bIsParseBlockedRawDAQDataWaitingForFinishing As Boolean = False
            Me.bParseBlockedRawDataThreadRunning = True


            While (Me.bExitParserThreadsImmediadely And Me.bExitParserThread) = False And _
                (Me.bExitParserThread = True And bIsParseBlockedRawDAQDataWaitingForFinishing = True) = False


                If Me.BlockedXCPDAQRawDataQueue.Count = 0 Then
                    bIsParseBlockedRawDAQDataWaitingForFinishing = True
                    Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)
                    Continue While
                End If

                bIsParseBlockedRawDAQDataWaitingForFinishing = False
                Dim BlockData As ControlBoxXCP.StructBlockData()
                Monitor.Enter(Me.oPadLockBlockedXCPDAQRawDataPacketsQueue_2)
                Try
                    ' The Count check above is made without the lock, so Dequeue can still find
                    ' the queue empty; the resulting exception simply restarts the loop.
                    BlockData = Me.BlockedXCPDAQRawDataQueue.Dequeue
                Catch ex As Exception
                    Thread.Sleep(0)
                    Continue While
                Finally
                    Monitor.Exit(Me.oPadLockBlockedXCPDAQRawDataPacketsQueue_2)
                End Try

                Dim iBlockDatanr As Integer = 0
                For Each oBlockData As ControlBoxXCP.StructBlockData In BlockData

                    Monitor.Enter(Me.oPadLockXCPDAQRawDataPacketQueue_3)
                    EnqueueRawDataPacket(oBlockData)
                    Monitor.Exit(Me.oPadLockXCPDAQRawDataPacketQueue_3)
                    iBlockDatanr += 1
                    Thread.Sleep(0)
                Next

            End While



            ShowDebugMessagesLVL1("(2) ParseBlockedRawDAQDataPacketThread stopped Thread: " & Thread.CurrentThread.Name)
            bParseBlockedRawDataThreadRunning = False
        End Sub


        Private Sub EnqueueRawDataPacket(ByVal btDataReceiveBuffer As ControlBoxXCP.StructBlockData)
            XCPDAQRawDataPacketQueue.Enqueue(btDataReceiveBuffer)
        End Sub


        ''' <summary>
        ''' Classification thread: takes single raw packets, skips empty ones, reports XCP error
        ''' packets through ErrorDelegate, watches for the STOP_ALL reply once a stop is pending and
        ''' passes every other packet to ParseAndQueueDAQParameterPacket. It drains the queue on a
        ''' normal stop and leaves at once on an immediate one.
        ''' </summary>
        Private Sub ParseCheckAndQueueRawDAQDataPacketThread()

            Dim bIsParseCheckAndQueueRawDAQDataPacketWaitingForFinishing As Boolean = False

            Me.bParseCheckAndQueueRawDAQDataPacketThreadRunning = True
            Dim oXCPErrorPacketCode As ControlBoxXCP.EnumXCPErrorPacketCode

            While (Me.bExitParserThreadsImmediadely And Me.bExitParserThread) = False And _
                (Me.bExitParserThread = True And bIsParseCheckAndQueueRawDAQDataPacketWaitingForFinishing = True) = False

                If Me.XCPDAQRawDataPacketQueue.Count = 0 Then
                    bIsParseCheckAndQueueRawDAQDataPacketWaitingForFinishing = True
                    Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)
                    Continue While
                Else
                    bIsParseCheckAndQueueRawDAQDataPacketWaitingForFinishing = False
                    ' Count is checked again under the lock because the first check was made
                    ' outside it; the lock is released right after Dequeue so the reader can keep
                    ' enqueueing while this packet is processed.
                    Monitor.Enter(Me.oPadLockXCPDAQRawDataPacketQueue_3)
                    If Me.XCPDAQRawDataPacketQueue.Count > 0 Then
                        Dim oCheckAndQueueRawDAQDataPacket As ControlBoxXCP.StructBlockData = Me.XCPDAQRawDataPacketQueue.Dequeue()

                        Monitor.Exit(Me.oPadLockXCPDAQRawDataPacketQueue_3)

                        Dim arData As Byte() = {}
                        ' Packets without data are skipped before any check reads their bytes.
                        If oCheckAndQueueRawDAQDataPacket.DataBlock Is Nothing Then
                            Thread.Sleep(0)
                            Continue While
                        ElseIf oCheckAndQueueRawDAQDataPacket.DataBlock.Length = 0 Then
                            Thread.Sleep(0)
                            Continue While
                        End If

                        ' A False result means the packet is not an XCP error packet and goes on
                        ' to the success check and decoding; otherwise oXCPErrorPacketCode holds
                        ' the code passed to ErrorDelegate.
                        If ControlBoxXCP.CheckDataErrorMessage(oCheckAndQueueRawDAQDataPacket.DataBlock, ControlBoxXCP.enumXCPStyle.Serial, oXCPErrorPacketCode, arData) = False Then

                            ' While a stop is pending, a packet that CheckSuccessMessage accepts
                            ' sets the flag StopThreads and the reader wait for and is not
                            ' decoded; other packets in that period are still decoded.
                            If Me.bReadSuccessMessageStopAll = True And _
                               ControlBoxXCP.CheckSuccessMessage(oCheckAndQueueRawDAQDataPacket.DataBlock, ControlBoxXCP.enumXCPStyle.Serial, arData) = True Then
                                Me.bReadSuccessMessageStopAllSuccessfully = True
                                Me.ShowDebugMessagesLVL1("(3)     >>> ParseCheckAndQueueRawDAQDataPacketThread: Start_Stop_Sync OK Message RECEIVED !!! <<<")
                            ElseIf Me.bReadSuccessMessageStopAll = True Then
                                Me.ShowDebugMessagesLVL1("(3) ParseCheckAndQueueRawDAQDataPacketThread: Waiting for Start_Stop_Sync OK Message (Enqueue)")
                                Me.ParseAndQueueDAQParameterPacket(oCheckAndQueueRawDAQDataPacket)
                            Else
                                Me.ShowDebugMessagesLVL1("(3) ParseCheckAndQueueRawDAQDataPacketThread: Enqueue")
                                Me.ParseAndQueueDAQParameterPacket(oCheckAndQueueRawDAQDataPacket)
                            End If
                        Else ' Errormessage
                            Me.ShowDebugMessagesLVL1("(3) ParseCheckAndQueueRawDAQDataPacketThread: Received error packet: " & BitConverter.ToString(oCheckAndQueueRawDAQDataPacket.DataBlock, 0))
                            Me.CallErrorDelegate(oXCPErrorPacketCode)

                        End If
                        Me.iParseCheckAndQueueRawDAQDataPacketThreadCnt += 1
                        Thread.Sleep(0)
                    Else
                        Monitor.Exit(Me.oPadLockXCPDAQRawDataPacketQueue_3)
                        Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)
                        Continue While
                    End If
                End If
            End While

            ShowDebugMessagesLVL1("(3) ParseCheckAndQueueRawDAQDataPacketThread stopped Thread: " & Thread.CurrentThread.Name)
            bParseCheckAndQueueRawDAQDataPacketThreadRunning = False

        End Sub


        ''' <summary>
        ''' Reads the identification field to find DAQ list and ODT, reads the timestamp when the
        ''' packet is the first ODT of its list, strips both and queues the rest as a
        ''' StructXCPDAQData. Packets with an unknown PID or layout, or whose timestamp cannot be
        ''' read, are dropped without any callback.
        ''' </summary>
        Private Sub ParseAndQueueDAQParameterPacket(ByVal btDataReceiveBuffer As ControlBoxXCP.StructBlockData)
            Dim iODTList As Integer = 0
            Dim iDAQList As Integer = 0
            Dim btDAQDataRaw As Byte() = {}

            Dim bIsFirstPID As Boolean = False

            Dim btTimeStampSize As Integer = 0 ' Position t(1-4)
            Dim uiTimeStampCurr As UInteger = 0 ' Timestamp Value (of current DAQ list; NOT COUNTER VALUE ON UL reset!!!!)

            Select Case Me.IdentificationFieldType
                Case ControlBoxXCP.EnumIdentificationFieldType.ABSOLUTE_ODT_NUMBER
                    ' Absolute layout: byte 0 is taken as the ODT number used for the DAQODTList
                    ' keys and the list comes from ODTDAQAssignment; a PID missing from that map
                    ' drops the packet.
                    iODTList = btDataReceiveBuffer.DataBlock(0) ' not possible to find Daq List???? Extendet Debug mode
                    If Not Me.ODTDAQAssignment.ContainsKey(iODTList) Then Return
                    iDAQList = Me.ODTDAQAssignment(iODTList)

                    If Me.DAQFirstPID.ContainsKey(iDAQList) Then
                        bIsFirstPID = (iODTList = Me.DAQFirstPID(iDAQList))
                    End If
                ' Relative layouts: byte 0 is the ODT within the list, so ODT 0 is the first. The
                ' DAQ list is byte 1, or a little-endian word in bytes 1 and 2, or in bytes 2 and
                ' 3 when byte 1 is a fill byte; bytes 03 01 02 in the word layout give ODT 3 of
                ' DAQ list 513.
                Case ControlBoxXCP.EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_BYTE : iODTList = btDataReceiveBuffer.DataBlock(0) : iDAQList = btDataReceiveBuffer.DataBlock(1) : bIsFirstPID = (iODTList = 0)
                Case ControlBoxXCP.EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD : iODTList = btDataReceiveBuffer.DataBlock(0) : iDAQList = CInt(CInt(btDataReceiveBuffer.DataBlock(2)) << 8) + btDataReceiveBuffer.DataBlock(1) : bIsFirstPID = (iODTList = 0)
                Case ControlBoxXCP.EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD_ALIGNED : iODTList = btDataReceiveBuffer.DataBlock(0) : iDAQList = CInt(CInt(btDataReceiveBuffer.DataBlock(3)) << 8) + btDataReceiveBuffer.DataBlock(2) : bIsFirstPID = (iODTList = 0)
                Case Else : Return
            End Select
            ' btTimeStampSize stays 0 for packets without a timestamp, so only first-ODT packets
            ' lose the extra bytes when the payload is cut out below.
            If bIsFirstPID = True AndAlso Me.TimeStampSupported = True Then
                btTimeStampSize = CInt(Me.TimeStampSize)

                Try

                    Select Case Me.TimeStampSize
                        ' The timestamp starts right after the identification field; the
                        ' multi-byte forms are read with BitConverter in the machine's byte order.
                        ' A packet too short for it throws and is then dropped.
                        Case ControlBoxXCP.EnumTimeStampSize.ONE_BYTE : uiTimeStampCurr = btDataReceiveBuffer.DataBlock(iPIDDAQLength)
                        Case ControlBoxXCP.EnumTimeStampSize.TWO_BYTES : uiTimeStampCurr = BitConverter.ToUInt16(btDataReceiveBuffer.DataBlock, iPIDDAQLength)
                        Case ControlBoxXCP.EnumTimeStampSize.FOUR_BYTES : uiTimeStampCurr = BitConverter.ToUInt32(btDataReceiveBuffer.DataBlock, iPIDDAQLength)
                    End Select
                Catch ex As Exception
                    Return
                End Try
            End If



            ' A first-ODT packet stores its timestamp as the list's latest; a later-ODT packet
            ' takes the stored one. If list 0's first ODT brings 1200, its second ODT arriving
            ' next is tagged 1200 too.
            If bIsFirstPID = True AndAlso uiTimeStampCurr >= 0 Then

                If Me.DAQListTimeStamp.ContainsKey(iDAQList) Then Me.DAQListTimeStamp.Remove(iDAQList)
                If Me.DAQListTimeStamp.ContainsKey(iDAQList) = False Then Me.DAQListTimeStamp.Add(iDAQList, uiTimeStampCurr)
            ElseIf Me.DAQListTimeStamp.ContainsKey(iDAQList) = True Then
                uiTimeStampCurr = Me.DAQListTimeStamp(iDAQList)

            Else
                Return
            End If


            ' Payload length is the packet length minus identification field and timestamp; a
            ' 10-byte packet with a 1-byte PID and 2 timestamp bytes leaves 7 payload bytes.
            ReDim btDAQDataRaw(0 To btDataReceiveBuffer.DataBlock.Length - 1 - PIDDAQLength - btTimeStampSize)


            Dim oXCPDAQData As StructXCPDAQData
            oXCPDAQData = New StructXCPDAQData
            oXCPDAQData.DAQList = iDAQList
            oXCPDAQData.ODTList = iODTList
            oXCPDAQData.BlockNumber = btDataReceiveBuffer.BlockNr
            oXCPDAQData.PacketCounter = btDataReceiveBuffer.PacketCounter
            oXCPDAQData.TimeStamp = uiTimeStampCurr
            Array.Copy(btDataReceiveBuffer.DataBlock, iPIDDAQLength + btTimeStampSize, btDAQDataRaw, 0, btDataReceiveBuffer.DataBlock.Length - iPIDDAQLength - btTimeStampSize)
            oXCPDAQData.DAQData = btDAQDataRaw


            If uiTimeStampCurr >= 0 Then
                ' The queue lock is held only for the Enqueue; the count in the log line is read
                ' after it is released.
                Monitor.Enter(Me.oPadLockPreParsedXCPDAQParameterQueue_4)
                Me.PreParsedXCPDAQParameterQueue.Enqueue(oXCPDAQData)
                Monitor.Exit(Me.oPadLockPreParsedXCPDAQParameterQueue_4)
                ShowDebugMessagesLVL1(vbCrLf & "ParseAndQueueDAQParameterPacket: XCPDAQParameterQueue enqueue - Queue Elements: " & CType(Me.PreParsedXCPDAQParameterQueue.Count, String) & vbCrLf)
            End If
        End Sub


        ''' <summary>
        ''' Decoding thread: takes pre-parsed packets, extends the running tick count by the
        ''' difference to the previous timestamp, converts it to milliseconds, then cuts every
        ''' measurement of that ODT out of the payload, masks and shifts it, converts it through the
        ''' parameter's Calculate and hands the result to EnqueueDTMeasurementDelegate.
        ''' </summary>
        Private Sub ParseXCPDAQParameterDataQueueThread()

            Dim bIsParseXCPDAQParameterDataQueueWaitingForFinishing As Boolean = False
            ' Running tick count since StartDAQ's clock reading; it is local to this thread, so a
            ' newly started thread counts from 0 again.
            Dim ulCumulatedTimeStamp As ULong = 0ul
            Me.bParseXCPDAQParameterDataQueueThreadRunning = True
            ' Same exit rule as the other parsers: immediate exit leaves at once, a plain exit
            ' waits until the queue has been found empty.
            While (Me.bExitParserThreadsImmediadely And Me.bExitParserThread) = False And _
               (Me.bExitParserThread = True And bIsParseXCPDAQParameterDataQueueWaitingForFinishing = True) = False

                If Me.PreParsedXCPDAQParameterQueue.Count = 0 Then
                    bIsParseXCPDAQParameterDataQueueWaitingForFinishing = True
                    Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)
                    Continue While
                Else
                    bIsParseXCPDAQParameterDataQueueWaitingForFinishing = False
                End If
                Dim PreParsedXCPDAQParameterData As StructXCPDAQData
                Monitor.Enter(Me.oPadLockPreParsedXCPDAQParameterQueue_4)
                If Me.PreParsedXCPDAQParameterQueue.Count > 0 Then
                    PreParsedXCPDAQParameterData = Me.PreParsedXCPDAQParameterQueue.Dequeue
                    Monitor.Exit(Me.oPadLockPreParsedXCPDAQParameterQueue_4)
                Else
                    Monitor.Exit(Me.oPadLockPreParsedXCPDAQParameterQueue_4)
                    Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)
                    Continue While
                End If

                Me.iParseXCPDAQParameterDataQueueThreadCnt += 1

                Dim iDAQListIndex As Integer = PreParsedXCPDAQParameterData.DAQList
                Dim iODTListNumber As Integer = PreParsedXCPDAQParameterData.ODTList


                Dim uiCurrentTimeStamp As UInteger = PreParsedXCPDAQParameterData.TimeStamp
                Dim ulBlockNumber As ULong = PreParsedXCPDAQParameterData.BlockNumber
                Dim iPacketNumber As Integer = PreParsedXCPDAQParameterData.PacketCounter

                Dim btDAQListData As Byte() = PreParsedXCPDAQParameterData.DAQData

                ' Packets for a list or ODT that the packing did not create are dropped.
                If Me.DAQODTList.ContainsKey(iDAQListIndex) AndAlso _
                    Me.DAQODTList(iDAQListIndex).ContainsKey(iODTListNumber) = True Then

                    'Need only be handled if in same BlockNumber and greater packetCounter compared to the last timestamp violation

                    Dim bIsParseXCPDAQParameterPacketHandled As Boolean = (Me.bSingleThread = True OrElse ((ulBlockNumber >= oTimeStamp.BlockNumber) AndAlso (iPacketNumber >= oTimeStamp.PacketNumber)))
                    ' The reference is the single oTimeStamp field, so each difference is taken
                    ' against the previous handled packet of any DAQ list; equal timestamps add
                    ' nothing.
                    If (bIsParseXCPDAQParameterPacketHandled = True) Then
                        ' If DAQList not init on StartDAQ by default ignore timeStamp

                        If uiCurrentTimeStamp < oTimeStamp.TimeStamp Then
                            ' A value below the reference is taken as one counter wrap: with
                            ' TWO_BYTES (maximum 65535), reference 65530 and new value 4 add 65535
                            ' - 65530 + 4 = 9 ticks.
                            ulCumulatedTimeStamp += Me.MaxTimeStampSize - oTimeStamp.TimeStamp + uiCurrentTimeStamp
                        ElseIf uiCurrentTimeStamp > oTimeStamp.TimeStamp Then
                            ' Plain advance: reference 1000 and new value 1250 add 250 ticks.
                            ulCumulatedTimeStamp += uiCurrentTimeStamp - oTimeStamp.TimeStamp
                        End If

                        If (bIsParseXCPDAQParameterPacketHandled = True) Then
                            oTimeStamp = New StructTimeStamp() With {.TimeStamp = uiCurrentTimeStamp, .BlockNumber = ulBlockNumber, .PacketNumber = iPacketNumber}
                        End If
                    Else
                        ShowDebugMessagesLVL1(
                            vbCrLf & "(4) ParseXCPDAQParameterDataQueueThread: packet not handled for now!!!" & vbCrLf)
                        ' Reached only when bSingleThread is False; the packet has already been
                        ' dequeued, so it is dropped after the pause.
                        Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)
                        Continue While
                    End If

                    Dim dCurrentTimeStamp As Decimal = -1

                    Try
                        ' Tick count times TimeStampFactor gives milliseconds; -1 remains as Time
                        ' only if the multiplication throws.
                        dCurrentTimeStamp = ulCumulatedTimeStamp * Me.TimeStampFactor
                    Catch ex As Exception
                        dCurrentTimeStamp = -1
                    End Try


                    ' ALLE Messungen enqueen den DAQODTLISTEN
                    For Each oODTEntryParameter As KeyValuePair(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))) In Me.DAQODTList(iDAQListIndex)(iODTListNumber)

                        ' Each ODT entry holds one key whose offset and measurement list are read
                        ' below; an empty entry is skipped.
                        If oODTEntryParameter.Value.Count < 1 Then Continue For
                        Dim iODTEntryIndex As Integer = oODTEntryParameter.Key
                        Dim oODTEntry As StructXCPDAQODTEntryData = oODTEntryParameter.Value.Keys(0)
                        Dim listDrivingTestParameter As List(Of IXCPDAQMeasurement) = oODTEntryParameter.Value.Values(0)
                        For Each oDrivingTestParameter In listDrivingTestParameter
                            Dim oDTMeasurementParameterValue As StructDriveTestParameterValues
                            oDTMeasurementParameterValue = New StructDriveTestParameterValues()

                            oDTMeasurementParameterValue.Parameter = oDrivingTestParameter
                            oDTMeasurementParameterValue.TimeStamp = ulCumulatedTimeStamp
                            oDTMeasurementParameterValue.Time = CDbl(dCurrentTimeStamp)

                            Dim bSigned As Boolean = oDrivingTestParameter.IXCPDAQParameter.Signed  'Handle Signed values

                            Dim iODTEntryNumber As Integer = oDrivingTestParameter.ODTEntryNumber
                            Dim iODTEntryByteIndex As Integer = oDrivingTestParameter.ODTEntryByteIndex
                            Dim iUsedBytes As Integer = oDrivingTestParameter.IXCPDAQParameter.UsedBytes
                            Dim sBitMask As String = oDrivingTestParameter.IXCPDAQParameter.BitMask
                            Dim iBitOffset As Integer = oDrivingTestParameter.IXCPDAQParameter.BitOffset

                            Dim lValue As Long = 0
                            Dim ulValue As ULong = 0
                            ' Byte position in the payload: the entry's offset in the ODT plus the
                            ' measurement's distance from the entry's base address. An entry at
                            ' offset 4 with base 0x2000 and a measurement at 0x2002 starts at byte
                            ' 6.
                            Dim iStartIndex As Integer = oODTEntry.ODTEntryOffset + iODTEntryByteIndex

                            ' A value whose bytes would run past the end of the payload is skipped
                            ' without a callback.
                            If (iStartIndex + iUsedBytes) <= btDAQListData.Length Then
                                If bSigned = True Then
                                    Select Case iUsedBytes
                                        ' Signed values are read sign-extended, ANDed with the
                                        ' parameter's hexadecimal BitMask and shifted right by
                                        ' BitOffset. On a little-endian machine bytes 34 12 read
                                        ' as 0x1234; mask 0FF0 gives 0x0230 and offset 4 gives 35.
                                        ' Sizes other than 1, 2, 4 and 8 skip the measurement.
                                        Case 1 : lValue = (btDAQListData(iStartIndex) And CInt(Val("&H" & sBitMask))) >> iBitOffset
                                        Case 2 : lValue = (BitConverter.ToInt16(btDAQListData, iStartIndex) And CInt(Val("&H" & sBitMask))) >> iBitOffset
                                        Case 4 : lValue = (BitConverter.ToInt32(btDAQListData, iStartIndex) And CInt(Val("&H" & sBitMask))) >> iBitOffset
                                        Case 8 : lValue = (BitConverter.ToInt64(btDAQListData, iStartIndex) And CLng(Val("&H" & sBitMask))) >> iBitOffset
                                        Case Else : lValue = 0
                                            Continue For
                                    End Select

                                    Dim dValue As Double = oDrivingTestParameter.IXCPDAQParameter.Calculate(lValue)

                                    oDTMeasurementParameterValue.YValue = dValue
                                Else
                                    Select Case iUsedBytes
                                        ' Unsigned path with the same mask and shift, read as
                                        ' unsigned so the top bit stays a value bit; the 8-byte
                                        ' mask is converted directly as an unsigned 64-bit hex
                                        ' literal.
                                        Case 1 : ulValue = CULng((btDAQListData(iStartIndex) And CInt(Val("&H" & sBitMask))) >> iBitOffset)
                                        Case 2 : ulValue = CULng((BitConverter.ToUInt16(btDAQListData, iStartIndex) And CInt(Val("&H" & sBitMask))) >> iBitOffset)
                                        Case 4 : ulValue = CULng((BitConverter.ToUInt32(btDAQListData, iStartIndex) And CInt(Val("&H" & sBitMask))) >> iBitOffset)
                                        Case 8 : ulValue = (BitConverter.ToUInt64(btDAQListData, iStartIndex) And CULng("&H" & sBitMask)) >> iBitOffset
                                        Case Else : ulValue = 0
                                            Continue For
                                    End Select

                                    Dim dValue As Double = oDrivingTestParameter.IXCPDAQParameter.Calculate(ulValue)
                                    oDTMeasurementParameterValue.YValue = dValue
                                End If

                                ShowDebugMessagesLVL2("        ---->   XCPDAQ DATA QUEUE parsed: " & oDTMeasurementParameterValue.Parameter.IXCPDAQParameter.ParameterName & " " & CType(ulValue, String))

                                ' The raw bytes are copied into a new array per value, so RawArray
                                ' is independent of the payload array shared by all measurements
                                ' of the packet.
                                Dim CurrByteArray As Byte()
                                ReDim CurrByteArray(0 To iUsedBytes - 1)
                                Array.Copy(btDAQListData, iStartIndex, CurrByteArray, 0, iUsedBytes)
                                oDTMeasurementParameterValue.RawArray = CurrByteArray

                                ' Called once per measurement of the entry, on this thread.
                                Me.CallEnqueueDTMeasurementDelegate(oDTMeasurementParameterValue)
                            End If

                        Next
                    Next
                End If
                Thread.Sleep(0)

            End While

            ShowDebugMessagesLVL1("(4) ParseXCPDAQParameterDataQueueThread stopped  - Thread: " & Thread.CurrentThread.Name)
            Me.bParseXCPDAQParameterDataQueueThreadRunning = False
        End Sub


        ''' <summary>
        ''' Runs the packing without a device: forces timestamp support, a 17-byte entry size,
        ''' two-byte timestamps and granularity 1 into the stored device replies, runs the packing
        ''' and logs its duration. DriveTestMeasurementDAQ must be set, and the forced values stay
        ''' until InitDAQ reads the device again.
        ''' </summary>
        Public Sub DoTestParsingDAQODTParameter()
            Me.SGetDAQProcessorInfo.DAQProperties.Timestamp_SUPPORTED = True
            Me.SGetDAQResolutionInfo.MaxODTEntrySize_DAQ = 17
            Me.SGetDAQResolutionInfo.TimeStampMode.Size = ControlBoxXCP.EnumTimeStampSize.TWO_BYTES
            Me.SGetDAQResolutionInfo.GranularityODTEntrySize_DAQ = 1


            Dim Watch As New Stopwatch
            Watch.Start()

            ParseDriveTestParameterToDAQODTParameter()

            Watch.Stop()

            Me.ShowDebugMessagesLVL1("DoTestParsingDAQODTParameter: " & CType(Watch.ElapsedMilliseconds, String))

        End Sub

        ''' <summary>
        ''' Packs the measurements in four passes: group by time interval and start address, size
        ''' each address group, merge address groups that follow on without a gap while they fit,
        ''' and place the merged groups into ODTs largest first, filling each ODT up to
        ''' ODT_Entry_Size (less the timestamp bytes in a list's starting ODT). It returns an error
        ''' for too many intervals, a group larger than an ODT or an overfilled ODT.
        ''' </summary>
        Private Function ParseDriveTestParameterToDAQODTParameter() As SCommunicationError
            Dim oCommunicationError As New SCommunicationError()

            ' Group By Intervall
            Me.htDAQIndex2TimeInterval = New Dictionary(Of Integer, IXCPDAQParameter.enDAQTimeInterval)

            ' Interval, then start address, then all measurements at that address; both levels are
            ' sorted, so later passes see intervals and addresses in ascending order.
            Dim dicDAQIntervall_dicODTOrganisation As New SortedList(Of IXCPDAQParameter.enDAQTimeInterval, SortedList(Of Integer, List(Of IXCPDAQMeasurement)))()
            ' Group By Address
            For Each oDrivingTestParameter As KeyValuePair(Of String, IXCPDAQMeasurement) In Me.DriveTestMeasurementDAQ
                If dicDAQIntervall_dicODTOrganisation.ContainsKey(oDrivingTestParameter.Value.IXCPDAQParameter.DAQTimeInterval) = False Then
                    dicDAQIntervall_dicODTOrganisation.Add(oDrivingTestParameter.Value.IXCPDAQParameter.DAQTimeInterval, New SortedList(Of Integer, List(Of IXCPDAQMeasurement))())
                End If
                If dicDAQIntervall_dicODTOrganisation(oDrivingTestParameter.Value.IXCPDAQParameter.DAQTimeInterval).ContainsKey(oDrivingTestParameter.Value.IXCPDAQParameter.Address) = False Then
                    dicDAQIntervall_dicODTOrganisation(oDrivingTestParameter.Value.IXCPDAQParameter.DAQTimeInterval).Add(oDrivingTestParameter.Value.IXCPDAQParameter.Address, New List(Of IXCPDAQMeasurement)())
                End If

                dicDAQIntervall_dicODTOrganisation(oDrivingTestParameter.Value.IXCPDAQParameter.DAQTimeInterval)(oDrivingTestParameter.Value.IXCPDAQParameter.Address).Add(oDrivingTestParameter.Value)

            Next

            ' Check Configured Devicefeatures()
            If dicDAQIntervall_dicODTOrganisation.Count > ControlBoxXCP.C_MAX_SUPPORTED_DAQLISTS Then
                ' One DAQ list per interval, so the number of intervals is bounded by
                ' C_MAX_SUPPORTED_DAQLISTS.
                Return New SCommunicationError(ECommunicationError.XCP_DAQ_INVALID_MEMORY_CONFIGURATION)
            End If


            ' Check Configured OdtLists
            Dim dicDAQEvent_dicODTList_List_newDicOX As SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement))))
            ' DAQ index, then start address, then a one-key list mapping the group's byte size to
            ' its measurements.
            Dim dicDAQEvent_dicODTList_List As New SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement))))
            Me.htDAQIndex2TimeInterval = New Dictionary(Of Integer, IXCPDAQParameter.enDAQTimeInterval)
            Dim iDAQIndex As Integer = 0
            ' DAQ indices 0, 1, 2 and onward follow the sorted interval order, and
            ' htDAQIndex2TimeInterval records which interval each index stands for.
            For Each oDAQList As KeyValuePair(Of IXCPDAQParameter.enDAQTimeInterval, SortedList(Of Integer, List(Of IXCPDAQMeasurement))) In dicDAQIntervall_dicODTOrganisation
                Dim eTimeInterval As IXCPDAQParameter.enDAQTimeInterval = oDAQList.Key
                'Mapp TimeInterval to DAQ EventList
                If Me.htDAQIndex2TimeInterval.ContainsKey(iDAQIndex) = False Then
                    Me.htDAQIndex2TimeInterval.Add(iDAQIndex, eTimeInterval)
                End If
                If dicDAQEvent_dicODTList_List.ContainsKey(iDAQIndex) = False Then
                    dicDAQEvent_dicODTList_List.Add(iDAQIndex, New SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement)))())
                End If

                For Each oODTWithOverflow As KeyValuePair(Of Integer, List(Of IXCPDAQMeasurement)) In oDAQList.Value
                    Dim iCurrentODTSize As Integer = 0 : Dim iTempFirstODTAddress As Integer = oODTWithOverflow.Key
                    For Each oDTMeasurement As IXCPDAQMeasurement In oODTWithOverflow.Value
                        ' The group's size is the largest value the measurements' indexer returns
                        ' for ODT_Granularity; a group larger than a whole ODT cannot be placed
                        ' and stops the packing.
                        Dim iODTEntryLastAddress As Integer = oDTMeasurement.Item(Me.ODT_Granularity)
                        If iCurrentODTSize < iODTEntryLastAddress Then iCurrentODTSize = iODTEntryLastAddress
                    Next

                    If iCurrentODTSize > Me.ODT_Entry_Size Then Return New SCommunicationError(ECommunicationError.XCP_DAQ_INVALID_MEMORY_CONFIGURATION)
                    If dicDAQEvent_dicODTList_List.Item(iDAQIndex).ContainsKey(iTempFirstODTAddress) = False Then
                        dicDAQEvent_dicODTList_List(iDAQIndex).Add(iTempFirstODTAddress, New SortedList(Of Integer, List(Of IXCPDAQMeasurement))())
                    End If
                    dicDAQEvent_dicODTList_List.Item(iDAQIndex).Item(iTempFirstODTAddress).Add(iCurrentODTSize, oODTWithOverflow.Value)


                Next
                iDAQIndex += 1
            Next
            ' combine on ODTlist to maximum fit for DAQ !!!!!!!

            dicDAQEvent_dicODTList_List_newDicOX = New SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement))))
            ' Merging pass: CumODTList numbers the merged groups of one DAQ list, CUMODTnr says
            ' the current address group is appended to the current merged group, and CUMODTGap is
            ' True only while the list's first group is examined.
            For Each oDAQEntry As KeyValuePair(Of Integer, SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement)))) In dicDAQEvent_dicODTList_List
                Dim iIntervallCode As Integer = oDAQEntry.Key
                dicDAQEvent_dicODTList_List_newDicOX.Add(iIntervallCode, New SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement)))())

                Dim curODTPos As Integer = 0
                Dim CUMODTGap As Boolean = True
                Dim CUMODTnr As Boolean = False

                Dim CumODTList As Integer = 0

                For Each oODTEntry As KeyValuePair(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement))) In oDAQEntry.Value
                    Dim iOldODTPos As Integer = oODTEntry.Key
                    ' Each address group holds one size key, read by position.
                    Dim iCurODTSize As Integer = oODTEntry.Value.Keys(0)
                    Dim oODTData As List(Of IXCPDAQMeasurement) = oODTEntry.Value.Values(0)


                    ' Appending adds the sizes and joins the measurement lists; the size key is
                    ' replaced by removing and re-adding because SortedList keys cannot be
                    ' changed.
                    If CUMODTnr = True Then
                        Dim appiCurODTSize As Integer = dicDAQEvent_dicODTList_List_newDicOX(iIntervallCode).Item(CumODTList).Keys(0) + iCurODTSize
                        Dim appList As List(Of IXCPDAQMeasurement) = dicDAQEvent_dicODTList_List_newDicOX(iIntervallCode).Item(CumODTList).Values(0)
                        appList.AddRange(oODTData)

                        dicDAQEvent_dicODTList_List_newDicOX(iIntervallCode).Item(CumODTList).RemoveAt(0)
                        dicDAQEvent_dicODTList_List_newDicOX(iIntervallCode).Item(CumODTList).Add(appiCurODTSize, appList)
                    Else

                        If dicDAQEvent_dicODTList_List_newDicOX(iIntervallCode).ContainsKey(CumODTList) = False Then
                            dicDAQEvent_dicODTList_List_newDicOX(iIntervallCode).Add(CumODTList, New SortedList(Of Integer, List(Of IXCPDAQMeasurement))())
                        End If

                        dicDAQEvent_dicODTList_List_newDicOX(iIntervallCode).Item(CumODTList).Add(iCurODTSize, oODTData)
                    End If


                    CUMODTnr = False

                    Dim iNextODTPos As Integer = -1
                    Dim iNextODTSize As Integer = 0
                    ' Looks ahead by position to the next address group of the same list, if there
                    ' is one.
                    If oDAQEntry.Value.Keys.Count > curODTPos + 1 Then
                        iNextODTPos = oDAQEntry.Value.Keys(curODTPos + 1)
                        iNextODTSize = oDAQEntry.Value.Values(curODTPos + 1).Keys(0)
                    End If
                    ' Groups merge only when the next one starts exactly where the current one
                    ' ends and the merged size stays within the limit. With ODT_Entry_Size 8 and 2
                    ' timestamp bytes, groups at 0x100 (size 4) and 0x104 (size 2) merge to 6, the
                    ' first group's limit being 8 - 2; a further group at 0x106 of size 2 makes 8
                    ' and fits the full limit.
                    If iNextODTPos > -1 AndAlso _
                       (iOldODTPos + iCurODTSize) = iNextODTPos Then
                        Dim iMergedODTSize As Integer = dicDAQEvent_dicODTList_List_newDicOX(iIntervallCode).Item(CumODTList).Keys(0)
                        If CUMODTGap = False And (iMergedODTSize + iNextODTSize) <= Me.ODT_Entry_Size Then
                            CUMODTnr = True
                        ElseIf CUMODTGap = True And (iMergedODTSize + iNextODTSize) <= Me.ODT_Entry_Size - CInt(Me.TimeStampSize) Then
                            CUMODTnr = True
                        End If
                    End If

                    If CUMODTnr = False Then
                        ' Cend Next Entry to Next LIST !!!
                        CumODTList += 1
                    End If
                    ' From the second address group on, merges are checked against the full
                    ' ODT_Entry_Size.
                    CUMODTGap = False
                    curODTPos += 1
                Next
            Next

            ' All Parameters are stored now iterating and asigning iDAQ Detailes!!!!


            Me.DAQODTList = New SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement)))))

            Dim iCumDAQODTCnt As Integer = 0 ' CumullatedODTCounter needed to condider IdenticationTyp!!!!
            ' Placement pass: for each DAQ list the merged groups are re-keyed by size and placed,
            ' largest first, into the lowest ODT that still has room.
            For Each oDAQNrODTFind As KeyValuePair(Of Integer, SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement)))) In dicDAQEvent_dicODTList_List_newDicOX
                Dim iCurrentDaqListNumber As Integer = oDAQNrODTFind.Key

                'DAQListeN ODTListe----------
                'DAQLISTNr       ODTLIST
                ' 0 50  |   50    60   70
                ' 1 30  |   30    -
                ' (ODTNr, ODTEntryNr, ODTEntry)

                Dim SortedDictODTList As New SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement)))
                ' Size, then merged group index; groups of equal size keep their merge order.
                For Each oODTPosition As KeyValuePair(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement))) In oDAQNrODTFind.Value
                    Dim iODTPosition As Integer = oODTPosition.Key
                    For Each oODTSize As KeyValuePair(Of Integer, List(Of IXCPDAQMeasurement)) In oODTPosition.Value
                        Dim iODTSize As Integer = oODTSize.Key
                        Dim oODTMeasurements As List(Of IXCPDAQMeasurement) = oODTSize.Value
                        If SortedDictODTList.ContainsKey(iODTSize) = False Then
                            SortedDictODTList.Add(iODTSize, New SortedList(Of Integer, List(Of IXCPDAQMeasurement)))
                        End If
                        SortedDictODTList(iODTSize).Add(iODTPosition, oODTMeasurements)
                    Next
                Next

                Me.DAQODTList.Add(iCurrentDaqListNumber, New SortedList(Of Integer, SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))))())

                ' Bytes already placed in each ODT of the current list.
                Dim checkAssignment As New SortedList(Of Integer, SortedList(Of Integer, Integer))
                checkAssignment.Add(iCurrentDaqListNumber, New SortedList(Of Integer, Integer))
                Dim TimeIntervallCode As Integer = 0
                ' In ABSOLUTE_ODT_NUMBER mode the search starts after the ODTs of earlier lists;
                ' in the relative modes it starts at 0 for every list. That starting ODT is the
                ' one given the reduced capacity.
                If Me.IdentificationFieldType = ControlBoxXCP.EnumIdentificationFieldType.ABSOLUTE_ODT_NUMBER Then
                    TimeIntervallCode = iCumDAQODTCnt
                Else
                    TimeIntervallCode = 0
                End If
                Dim dicCumOffset As New Dictionary(Of Integer, Integer)
                ' Sizes are walked from largest to smallest so big groups claim space first.
                For iODTList As Integer = SortedDictODTList.Count - 1 To 0 Step -1
                    Dim iCurrODTListLine As Integer = SortedDictODTList.Keys(iODTList)
                    Dim iCurrODTListList As SortedList(Of Integer, List(Of IXCPDAQMeasurement)) = SortedDictODTList.Values(iODTList)

                    For Each oODT As KeyValuePair(Of Integer, List(Of IXCPDAQMeasurement)) In iCurrODTListList
                        Dim DTMeasurement As List(Of IXCPDAQMeasurement) = oODT.Value

                        ' asusme not found off new list
                        Dim boolfound As Boolean = False
                        Dim iODT As Integer = TimeIntervallCode
                        Dim iCurODTNr As Integer = 0
                        ' The search tries ODTs upward from the starting one, creating empty ODTs
                        ' on the way; it stops at ODT 254, and a group not placed by then is left
                        ' out of DAQODTList.
                        While (boolfound = False) And (iODT < 255)
                            If Me.DAQODTList(iCurrentDaqListNumber).ContainsKey(iODT) = False Then
                                Me.DAQODTList(iCurrentDaqListNumber).Add(iODT, New SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))))
                            End If
                            If checkAssignment(iCurrentDaqListNumber).ContainsKey(iODT) = False Then
                                checkAssignment(iCurrentDaqListNumber).Add(iODT, 0)
                            End If

                            If checkAssignment(iCurrentDaqListNumber)(iODT) < ODT_Entry_Size Then

                                ' The starting ODT offers ODT_Entry_Size minus the timestamp
                                ' bytes, later ODTs the full size. With ODT_Entry_Size 8, 2
                                ' timestamp bytes and relative mode, groups of 6, 5 and 2 bytes go
                                ' to ODT 0 (6 of 6), ODT 1 (5 of 8), then ODT 1 again as entry 1
                                ' at offset 5.
                                If (iODT = TimeIntervallCode And checkAssignment(iCurrentDaqListNumber)(iODT) + iCurrODTListLine <= ODT_Entry_Size - CInt(TimeStampSize)) Or _
                                   (iODT > TimeIntervallCode And checkAssignment(iCurrentDaqListNumber)(iODT) + iCurrODTListLine <= ODT_Entry_Size) Then

                                    checkAssignment(iCurrentDaqListNumber)(iODT) = checkAssignment(iCurrentDaqListNumber)(iODT) + iCurrODTListLine
                                    ' assign correct minimum odt col
                                    ' New list
                                    Dim iMinAddress As Integer = 0
                                    ' The smallest address in the group becomes the entry's base
                                    ' address.
                                    For Each oDTMeasurementOfODT As IXCPDAQMeasurement In DTMeasurement
                                        If iMinAddress = 0 Then
                                            iMinAddress = oDTMeasurementOfODT.IXCPDAQParameter.Address
                                        ElseIf iMinAddress > oDTMeasurementOfODT.IXCPDAQParameter.Address Then
                                            iMinAddress = oDTMeasurementOfODT.IXCPDAQParameter.Address
                                        End If
                                    Next

                                    ' ODT Entry Nr
                                    If Me.DAQODTList(iCurrentDaqListNumber)(iODT).Count > 0 Then
                                        ' Entry numbers within an ODT continue after its highest
                                        ' existing entry, starting at 0.
                                        iCurODTNr = Me.DAQODTList(iCurrentDaqListNumber)(iODT).Keys(Me.DAQODTList(iCurrentDaqListNumber)(iODT).Count - 1)
                                        iCurODTNr += 1
                                    Else
                                        iCurODTNr = 0
                                    End If

                                    For Each oDTMeasurementOfODT As IXCPDAQMeasurement In DTMeasurement
                                        oDTMeasurementOfODT.DAQListIndex = iCurrentDaqListNumber
                                        oDTMeasurementOfODT.ODTListNumber = iODT
                                        oDTMeasurementOfODT.ODTEntryNumber = iCurODTNr
                                        ' The placement is written back into each measurement:
                                        ' list, ODT, entry and the byte distance from the entry's
                                        ' base, which the decoder adds to ODTEntryOffset.
                                        oDTMeasurementOfODT.ODTEntryByteIndex = oDTMeasurementOfODT.IXCPDAQParameter.Address - iMinAddress

                                    Next

                                    Dim oODTEntry As New StructXCPDAQODTEntryData
                                    oODTEntry.DAQList = iCurrentDaqListNumber
                                    oODTEntry.ODTList = iODT
                                    oODTEntry.ODTEntry = iCurODTNr
                                    oODTEntry.BaseAddress = iMinAddress
                                    oODTEntry.Size = iCurrODTListLine
                                    ' Entries are laid out in the ODT payload in the order they
                                    ' are placed; dicCumOffset keeps the next free byte per ODT.
                                    If dicCumOffset.ContainsKey(iODT) = False Then dicCumOffset.Add(iODT, 0)
                                    oODTEntry.ODTEntryOffset = dicCumOffset(iODT)
                                    dicCumOffset(iODT) += iCurrODTListLine

                                    Dim dicODTPos As New SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))
                                    dicODTPos.Add(oODTEntry, DTMeasurement)
                                    Me.DAQODTList(iCurrentDaqListNumber).Item(iODT).Add(iCurODTNr, dicODTPos)
                                    boolfound = True
                                Else
                                    iODT += 1
                                    iCumDAQODTCnt += 1
                                End If
                            ElseIf checkAssignment(iCurrentDaqListNumber)(iODT) = ODT_Entry_Size Then
                                ' A full ODT is skipped; if it was the starting ODT, the reduced
                                ' capacity moves on to the next one.
                                If TimeIntervallCode = iODT Then
                                    TimeIntervallCode += 1
                                End If
                                iODT += 1
                            Else
                                ' An ODT filled beyond ODT_Entry_Size stops the packing with
                                ' XCP_INVALID_DATA_OR_ELEMENTS.
                                Return New SCommunicationError(ECommunicationError.XCP_INVALID_DATA_OR_ELEMENTS)
                            End If
                        End While

                    Next

                Next

                ' The absolute ODT start of the next DAQ list follows the last ODT of this one.
                iCumDAQODTCnt = Me.DAQODTList(iCurrentDaqListNumber).Keys(Me.DAQODTList(iCurrentDaqListNumber).Count - 1) + 1
            Next

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Stop handshake flags: the first marks that a STOP_ALL reply is awaited, the second that
        ''' the classification thread has seen it.
        ''' </summary>
        Private bReadSuccessMessageStopAll As Boolean = False
        Private bReadSuccessMessageStopAllSuccessfully As Boolean = False
        Private oPadLockParseAndQueueDAQParameterPacket_3 As New Object
        ''' <summary>
        ''' Reference timestamp for the decoding thread, seeded by StartDAQ and replaced after each
        ''' handled packet.
        ''' </summary>
        Private oTimeStamp As New StructTimeStamp()

#End Region
#End Region
    End Class
End Namespace
