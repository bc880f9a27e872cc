Imports System.Threading
Imports System.ComponentModel

Imports Garrovik.Communication.ControlBoxXCP ' for the StructBlockData.

Namespace Garrovik.Communication
    ''' <summary>
    ''' Class that implements a global flow of the DAQ interface in the ControlBox.
    ''' </summary>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class clsXCPDAQ
        ''' <summary>
        ''' Use the SetupDaqTimeIntervallDAQIndexList method to setup the DAQ event / channel index.
        ''' </summary>
        ''' <remarks></remarks>
        Sub New()
            SetupDAQTimeIntervallDAQIndexList()
        End Sub

        ''' <summary>
        ''' Constructor with the ControlBox XCPDAQ device.
        ''' </summary>
        ''' <param name="oXCPDevice">ControlBox XCPDAQ device.</param>
        ''' <remarks></remarks>
        Sub New(ByRef oXCPDevice As UnknownXCPControlbox)
            MyBase.New()
            ' Both constructors build the event channel map. The parameterless one leaves the
            ' device Nothing, so XCPDAQDevice must be set before InitDAQ.
            oXCPDAQDevice = oXCPDevice
            SetupDAQTimeIntervallDAQIndexList()
        End Sub

        ''' <summary>
        ''' Sets and gets the XCPDaq device object.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property XCPDAQDevice As UnknownXCPControlbox
            Get
                Return oXCPDAQDevice
            End Get
            Set(value As UnknownXCPControlbox)
                oXCPDAQDevice = value
            End Set
        End Property

        ''' <summary>
        ''' Sub to call the error delegate if some data error occur. 
        ''' This error is handled by the calling program - e.g. UI - statthat.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CallXCPPacketErrorDelegate()
            If Not XCPPacketErrorDelegate Is Nothing Then
                XCPPacketErrorDelegate.Invoke()
            End If
        End Sub
        ''' <summary>
        ''' Sub to call the timeout delegate if some data will be lost. 
        ''' This error is handled by the calling program - e.g. UI - statthat.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CallTimeoutDelegate()
            If Not TimeoutDelegate Is Nothing Then
                ' This is invoked from the read thread, so a Windows Forms handler has to marshal
                ' to its control's thread.
                TimeoutDelegate.Invoke()
            End If

        End Sub

        ''' <summary>
        ''' Sub to call the error delegate if some errors or data errorprecodes arrives.
        ''' This error is handled by the calling program - e.g. UI - statthat.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CallErrorDelegate(ByVal oErrorPacketCode As EnumXCPErrorPacketCode)
            If Not ErrorDelegate Is Nothing Then
                ' This is invoked from the raw-packet parse thread, so a Windows Forms handler has
                ' to marshal to its control's thread.
                ErrorDelegate.Invoke(oErrorPacketCode)
            End If

        End Sub

        ''' <summary>
        ''' Sub to call the enqueue measurement delegate if measurement is ready.
        ''' This is handled by the calling program - e.g. UI - statthat.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CallEnqueueDTMeasurementDelegate(ByVal oXCPDAQMeasurementValue As StructDriveTestParameterValues)
            If Not EnqueueDTMeasurementDelegate Is Nothing Then
                ' This is invoked from the parameter parse thread, not the UI thread. A Windows
                ' Forms handler has to marshal to its control's thread itself.
                EnqueueDTMeasurementDelegate.Invoke(oXCPDAQMeasurementValue)
            End If
        End Sub

        ''' <summary>
        ''' Delegate for handling the enqueue measurement. This has to be defined in the calling program.
        ''' </summary>
        ''' <param name="oDTMeasurementParameterValue">StructDriveTestParameterValues to transfer the measurement.</param>
        ''' <remarks></remarks>
        <EditorBrowsable(EditorBrowsableState.Always)>
        Public Delegate Sub delegateEnqueueDTMeasurementDelegate(ByVal oDTMeasurementParameterValue As StructDriveTestParameterValues)

        ''' <summary>
        ''' Delegate for handling the errors. This has to be defined in the calling program.
        ''' </summary>
        ''' <param name="oErrorPacketCode">EnumXCPErrorPacketCode to indicate the error message.</param>
        ''' <remarks></remarks>
        <EditorBrowsable(EditorBrowsableState.Always)>
        Public Delegate Sub delegateErrorDelegate(ByVal oErrorPacketCode As EnumXCPErrorPacketCode)

        ''' <summary>
        ''' Delegate for handling the timeout. This has to be defined in the calling program.
        ''' </summary>
        ''' <remarks></remarks>
        <EditorBrowsable(EditorBrowsableState.Always)>
        Public Delegate Sub delegateTimeoutDelegate()

        ''' <summary>
        ''' Delegate for handling the XCPPacketError. This has to be defined in the calling program.
        ''' </summary>
        ''' <remarks></remarks>
        <EditorBrowsable(EditorBrowsableState.Always)>
        Public Delegate Sub delegateXCPPacketErrorDelegate()

        Private dXCPPacketErrorDelegate As delegateXCPPacketErrorDelegate
        Private dTimeoutDelegate As delegateTimeoutDelegate
        Private dErrorDelegate As delegateErrorDelegate
        Private dEnqueueDTMeasurementDelegate As delegateEnqueueDTMeasurementDelegate

        ''' <summary>
        ''' Delegate to enqueue measurements. Has to be defined in the calling program.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property EnqueueDTMeasurementDelegate As delegateEnqueueDTMeasurementDelegate
            Get
                Return dEnqueueDTMeasurementDelegate
            End Get
            Set(value As delegateEnqueueDTMeasurementDelegate)
                dEnqueueDTMeasurementDelegate = value
            End Set
        End Property

        ''' <summary>
        ''' Delegate for indicating errors. Has to be defined in the calling program.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ErrorDelegate As delegateErrorDelegate
            Get
                Return dErrorDelegate
            End Get
            Set(value As delegateErrorDelegate)
                dErrorDelegate = value
            End Set
        End Property

        ''' <summary>
        ''' Delegate for indicating timeouts. Has to be defined in the calling program.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TimeoutDelegate As delegateTimeoutDelegate
            Get
                Return dTimeoutDelegate
            End Get
            Set(value As delegateTimeoutDelegate)
                dTimeoutDelegate = value
            End Set
        End Property

        ''' <summary>
        ''' Delegate for indicating XCPPacketErrors. Has to be defined in the calling program.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property XCPPacketErrorDelegate As delegateXCPPacketErrorDelegate
            Get
                Return dXCPPacketErrorDelegate
            End Get
            Set(value As delegateXCPPacketErrorDelegate)
                dXCPPacketErrorDelegate = value
            End Set
        End Property

#Region "Attributes for the global attributes"
        '// ControlBox device
        Private oXCPDAQDevice As UnknownXCPControlbox
        '// Attributes for the Drivetest meassurements
        Private dicDriveTestMeasurementDAQ As Dictionary(Of String, IXCPDAQMeasurement)
        '// Attributes for organizing the DAQ Structure
        Private dicDAQODTList As New SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement)))))
        '// DAQ-ODT-Assignment
        Private dicODTDAQAssignment As Dictionary(Of Integer, Integer)
        '// First PID
        Private dicDAQFirstPID As Dictionary(Of Integer, Integer)
        '// TimeStamp for each daq list
        Private dicDAQListTimeStamp As Dictionary(Of Integer, UInteger)
        '// Event-Channel for the list parameters
        Private htDAQIndex2EventNumber As New Dictionary(Of IXCPDAQParameter.enDAQTimeInterval, Integer)
        Private htDAQIndex2TimeInterval As New Dictionary(Of Integer, IXCPDAQParameter.enDAQTimeInterval)
#End Region

        ''' <summary>
        ''' Drivetest measurements to be handled by the DAQ.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DriveTestMeasurementDAQ As Dictionary(Of String, IXCPDAQMeasurement)
            Private Get
                ' The getter is private. The caller supplies the measurements, and planning writes
                ' DAQListIndex, ODTListNumber, ODTEntryNumber and ODTEntryByteIndex back into
                ' them.
                Return dicDriveTestMeasurementDAQ
            End Get
            Set(value As Dictionary(Of String, IXCPDAQMeasurement))
                dicDriveTestMeasurementDAQ = value
            End Set
        End Property

        Private Property DAQODTList As SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement)))))
            Get
                Return dicDAQODTList
            End Get
            Set(value As SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))))))
                dicDAQODTList = value
            End Set
        End Property

        Private Property ODTDAQAssignment As Dictionary(Of Integer, Integer)
            Get
                Return dicODTDAQAssignment
            End Get
            Set(value As Dictionary(Of Integer, Integer))
                dicODTDAQAssignment = value
            End Set
        End Property

        Private Property DAQFirstPID As Dictionary(Of Integer, Integer)
            Get
                Return dicDAQFirstPID
            End Get
            Set(value As Dictionary(Of Integer, Integer))
                dicDAQFirstPID = value
            End Set
        End Property

        Private Property DAQListTimeStamp As Dictionary(Of Integer, UInteger)
            Get
                Return dicDAQListTimeStamp
            End Get
            Set(value As Dictionary(Of Integer, UInteger))
                dicDAQListTimeStamp = value
            End Set
        End Property

        '// Flags for exiting different threads
        Private bExitReadDataThread As Boolean = False
        Private bExitReadDataThreadImmediadely As Boolean = False
        Private bExitParserThread As Boolean = False
        Private bExitParserThreadsImmediadely As Boolean = False

        '// Wait for packets after the last RX packet - if no new RX packet arrives
        Private Const C_THREAD_READ_RUNNING_SLEEP_TIME As Integer = 0 '25 : High CPU workload
        '// This is not the running timeout, this timeout is for disconnecting while there are still packets

        '// Initialize max timeout in the case of using the new method "ReadDataAll"
        '//    (this is a workaround because this method tries to read until C_MAX_BYTES_AVAILABLE_TRIES are reached,
        '//     so when less data is read, the ControlBox does not handle all parameters,
        '//     and therefore the device will only answer sometimes)
        Private iExitReadDataThreadSerialBufferEmptyTimeouts As Integer = 12 ' * C_THREAD_READ_RUNNING_SLEEP_TIME ms


        Private oReadBlockedRawDataThread As Thread

        Private Property ReadBlockedRawDataThread As Thread
            Get
                Return oReadBlockedRawDataThread
            End Get
            Set(value As Thread)
                oReadBlockedRawDataThread = value
            End Set
        End Property

        '// Raw data read and queues
        Private oPadLockXCPCommunication_1 As New Object()

        Private oBlockedXCPDAQRawDataPacketsQueue As New Queue(Of ControlBoxXCP.StructBlockData())(C_MAX_QUEUE_CAPACITY) ' Creates an empty Queue(Of T) with the specified capacity. 

        Private oPadLockBlockedXCPDAQRawDataPacketsQueue_2 As New Object()
        ''' <summary>
        ''' Sets and gets the blocked XCPDAQ raw data queue.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Property BlockedXCPDAQRawDataQueue As Queue(Of ControlBoxXCP.StructBlockData())
            Set(value As Queue(Of ControlBoxXCP.StructBlockData()))
                oBlockedXCPDAQRawDataPacketsQueue = value
            End Set
            Get
                Return oBlockedXCPDAQRawDataPacketsQueue
            End Get
        End Property
        ''' <summary>
        ''' Reserve 20 kByte data
        ''' </summary>
        ''' <remarks></remarks>
        Private Const C_COM_READBUFFERSIZE As Integer = 20 * 1024
        Private iReadBufferSizeOld As Integer = 4096

        '// Read counters
        Private iReadDAQDataThreadCnt As Integer = 0
        '// Read threads running
        Private bReadDataThreadRunning As Boolean = False

        '// CONFIGURATIONS MACROS
        '// Timeouts and errors before disconnecting
        Private Const C_MAX_ALLOWED_DAQDATAREAD_TIMEOUTS As Integer = 25
        Private Const C_MAX_ALLOWED_MALFORMED_XCPPACKETS As Integer = 25

        '// Parse blocked raw data threads
        Private Const C_NUMBER_OF_BLOCKEDDAQDATA_PARSE_THREADS As Integer = 1
        Private lstParseBlockedRawDataThread As List(Of Thread)

        '// Parser queues and locks
        Private oXCPDAQRawDataPacketQueue As New Queue(Of ControlBoxXCP.StructBlockData)(C_MAX_QUEUE_CAPACITY)
        Private oPadLockXCPDAQRawDataPacketQueue_3 As New Object()

        '// Parser counters
        Private iParseBlockedRawDataThreadCnt As Integer = 0

        '// Parser threads running
        Private bParseBlockedRawDataThreadRunning As Boolean = False

        ''' <summary>
        ''' Threads for parse the blocked raw data
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Property ParseBlockedRawDAQDataThreads() As List(Of Thread)
            Set(value As List(Of Thread))
                lstParseBlockedRawDataThread = value
            End Set
            Get
                Return lstParseBlockedRawDataThread
            End Get
        End Property

        '// Parse raw data and check packets threads
        Private Const C_NUMBER_OF_PARSECHECKQUEUE_RAWDAQDATA_PARSE_THREADS As Integer = 1
        Private lstParseCheckAndQueueRawDAQDataPacketThread As List(Of Thread)

        '// PreParsed XCP DAQ parameter packets queue
        Private oPreParsedXCPDAQParameterQueue As New Queue(Of StructXCPDAQData)(C_MAX_QUEUE_CAPACITY)
        Private oPadLockPreParsedXCPDAQParameterQueue_4 As New Object()

        Private Property PreParsedXCPDAQParameterQueue As Queue(Of StructXCPDAQData)
            Get
                Return oPreParsedXCPDAQParameterQueue
            End Get
            Set(value As Queue(Of StructXCPDAQData))
                oPreParsedXCPDAQParameterQueue = value
            End Set
        End Property

        '// Parser counters
        Private iParseCheckAndQueueRawDAQDataPacketThreadCnt As Integer = 0

        '// Parser threads running
        Private bParseCheckAndQueueRawDAQDataPacketThreadRunning As Boolean = False

        Private Property ParseCheckAndQueueRawDAQDataPacketThreads() As List(Of Thread)
            Set(value As List(Of Thread))
                lstParseCheckAndQueueRawDAQDataPacketThread = value
            End Set
            Get
                Return lstParseCheckAndQueueRawDAQDataPacketThread
            End Get
        End Property

        '// TimeStamp factor with INCA extended EPK (Limit for ECU ticks)
        Private dTimeStampFactor As Double = 0
        ''' <summary>
        ''' Timestamp factor
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Property TimeStampFactor As Double
            Set(value As Double)
                dTimeStampFactor = value
            End Set
            Get
                Return dTimeStampFactor
            End Get
        End Property

        Private u32MaxTimeStampSize As UInt32 = 0
        Private Property MaxTimeStampSize As UInt32
            Set(value As UInt32)
                u32MaxTimeStampSize = value
            End Set
            Get
                Return u32MaxTimeStampSize
            End Get
        End Property

        '// Parse DAQ parameters threads
        Private Const C_NUMBER_OF_DAQ_PARAMETERDATA_PARSE_THREADS As Integer = 1
        Private lstParseXCPDAQParameterDataThreads As List(Of Thread)

        Private Property ParseXCPDAQParameterDataThreads As List(Of Thread)
            Get
                Return lstParseXCPDAQParameterDataThreads
            End Get
            Set(value As List(Of Thread))
                lstParseXCPDAQParameterDataThreads = value
            End Set
        End Property

        '// Parser counters
        Private iParseXCPDAQParameterDataQueueThreadCnt As Integer = 0

        '// Parser threads running
        Private bParseXCPDAQParameterDataQueueThreadRunning As Boolean = False

        '// If there are more then one parsing threads
        Private bSingleThread As Boolean = True
        ''' <summary>
        ''' Queue of the raw data packets
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Property XCPDAQRawDataPacketQueue As Queue(Of ControlBoxXCP.StructBlockData)
            Set(value As Queue(Of ControlBoxXCP.StructBlockData))
                oXCPDAQRawDataPacketQueue = value
            End Set
            Get
                Return oXCPDAQRawDataPacketQueue
            End Get
        End Property

        Private dicTimeStamp As New Dictionary(Of Integer, StructTimeStamp) ' Key: DAQList, Value: StructTimeStamp(TimeStamp, BlockNumber, PacketNumber)
        ''' <summary>
        ''' TimeStamp for each daq list
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Property DAQListTimeStamps As Dictionary(Of Integer, StructTimeStamp)
            Set(value As Dictionary(Of Integer, StructTimeStamp))
                dicTimeStamp = value
            End Set
            Get
                Return dicTimeStamp
            End Get
        End Property

        '// Comm, status and DAQ information from the ControlBox
        Private SGetCommModeInfo As StructGetCommModeInfo
        Private SGetStatusInfo As StructGetStatusInfo
        Private SGetDAQProcessorInfo As StructGetDAQProcessorInfo
        Private SGetDAQResolutionInfo As StructGetDAQResolutionInfo
        Private SGetDAQListInfo As StructDAQListInfo
        Private SGetDAQListMode As StructGetDAQListMode
        Private SGetDAQClock As StructGetDAQClock
        Private SReadDAQ As StructReadWriteDAQODTEntry
        Private SGetDAQEventInfo As StructGetDAQEventInfo

        '// PID and length
        Private iPIDDAQLength As Integer = 1 ' Length in byte of the PIDDAQ

        Private Property PIDDAQLength As Integer
            Get
                Return iPIDDAQLength
            End Get
            Set(value As Integer)
                iPIDDAQLength = value
            End Set
        End Property

        Private bReadSuccessMessageStopAll As Boolean = False
        Private bReadSuccessMessageStopAllSuccessfully As Boolean = False

        Private oPadLockParseAndQueueDAQParameterPacket_3 As New Object()

        ''' <summary>
        ''' Struct to store information about time stamp and stack information
        ''' </summary>
        ''' <remarks></remarks>
        <EditorBrowsable(EditorBrowsableState.Always)>
        Private Structure StructTimeStamp
            Dim TimeStamp As UInt32
            Dim BlockNumber As UInt64
            Dim PacketNumber As Integer
        End Structure

        '///// Time stamp variables
        Private oTimeStamp As New StructTimeStamp

        ''' <summary>
        ''' Sub to test the parsing of the DAQ ODT structure.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub DoTestParsingDAQODTParameter()
            ' Only for the test, the ControlBoxXCPDAQFunctionsMinimal no valid Packet like the standard ControlBoxXCPDAQFunctions procedure---
            SGetDAQProcessorInfo.DAQProperties.Timestamp_SUPPORTED = True ' : 1
            ' These test values use 17-byte entries with a TWO_BYTES timestamp, leaving 15 bytes
            ' in ODT 0. DriveTestMeasurementDAQ must be set first.
            SGetDAQResolutionInfo.MaxODTEntrySize_DAQ = 17 ' * 8 = 136 Bit: : 18 -> 17*8=136 Bit
            SGetDAQResolutionInfo.TimeStampMode.Size = EnumTimeStampSize.TWO_BYTES
            SGetDAQResolutionInfo.GranularityODTEntrySize_DAQ = 1 ' * 1 Byte = 1 Byte: : 1 -> 1*1=1 Byte 

            Dim stpw As New Stopwatch
            stpw.Start()
            ParseDriveTestParameterToDAQODTParameter()
            stpw.Stop()
            ShowDebugMessagesLVL1("DoTestParsingDAQODTParameter: " & stpw.ElapsedMilliseconds)
        End Sub

        Public ReadOnly Property InitialDAQClockTimeStamp As UInt32
            Get
                ' This is valid only after StartDAQ has read the DAQ clock.
                Return SGetDAQClock.ReceiveTimestamp
            End Get
        End Property

        ''' <summary>
        ''' Method to setup the timestamp to event / channel numbern within the controlbox.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetupDAQTimeIntervallDAQIndexList()
            htDAQIndex2EventNumber = New Dictionary(Of IXCPDAQParameter.enDAQTimeInterval, Integer)
            ' Every interval in use needs a channel here, otherwise GetDAQListEventNumber returns
            ' -2 for its list.
            htDAQIndex2EventNumber.Add(IXCPDAQParameter.enDAQTimeInterval.SHORTTASK, 0)
            htDAQIndex2EventNumber.Add(IXCPDAQParameter.enDAQTimeInterval.MAINTASK, 1)
            htDAQIndex2EventNumber.Add(IXCPDAQParameter.enDAQTimeInterval.DRIVETESTTASK, 2)
            htDAQIndex2EventNumber.Add(IXCPDAQParameter.enDAQTimeInterval.LONGTASK, 3)
            htDAQIndex2EventNumber.Add(IXCPDAQParameter.enDAQTimeInterval.TINYTASK, 4)
        End Sub

        ''' <summary>
        ''' Updates the ODT list and checks if the parameter are some parameter with the same address and if so ad the parameter only to the same entry.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function ParseDriveTestParameterToDAQODTParameter() As Integer

            ' This consumes not lot of time ~ 1 ms
            Dim iReturnValue As Integer = 0
            '  This in general must be fixed, because the time stamuIndex in INCA is ever 0 -> adding a new task must be possible.
            htDAQIndex2TimeInterval = New Dictionary(Of Integer, IXCPDAQParameter.enDAQTimeInterval)

            ' Planning runs in four passes: group measurements by interval and address, size each
            ' address, merge touching addresses into shared entries, then pack the entries into
            ' ODTs, largest first. It returns 0, or -10 for too many intervals, -20 for an address
            ' larger than one ODT entry, and -30 for an inconsistent fill count.
            ' DriveTestMeasurementDAQ and the resolution info must be set beforehand.
            Dim sl As New SortedList(Of IXCPDAQParameter.enDAQTimeInterval, SortedList(Of Integer, List(Of IXCPDAQMeasurement)))
            For Each meas As KeyValuePair(Of String, IXCPDAQMeasurement) In Me.DriveTestMeasurementDAQ
                If Not sl.ContainsKey(meas.Value.IXCPDAQParameter.DAQTimeInterval) Then
                    sl.Add(meas.Value.IXCPDAQParameter.DAQTimeInterval, New SortedList(Of Integer, List(Of IXCPDAQMeasurement)))
                End If
                If Not sl(meas.Value.IXCPDAQParameter.DAQTimeInterval).ContainsKey(meas.Value.IXCPDAQParameter.Address) Then
                    sl(meas.Value.IXCPDAQParameter.DAQTimeInterval).Add(meas.Value.IXCPDAQParameter.Address, New List(Of IXCPDAQMeasurement))
                End If
                ' Measurements with the same address end up in one list and later share a single
                ' ODT entry, so the device transmits that memory only once.
                sl(meas.Value.IXCPDAQParameter.DAQTimeInterval)(meas.Value.IXCPDAQParameter.Address).Add(meas.Value)
            Next meas

            ' Only support 1 event per DAQ list in this implementation !!!
            ' This could be extended by an structure list with the sub list as array
            If sl.Count > C_MAX_SUPPORTED_DAQLISTS Then
                ' Each time interval becomes its own DAQ list with one event, so more intervals
                ' than C_MAX_SUPPORTED_DAQLISTS cannot be mapped.
                Return -10
            End If

            Dim slSorted As New SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement))))

            htDAQIndex2TimeInterval = New Dictionary(Of Integer, IXCPDAQParameter.enDAQTimeInterval)

            Dim iDAQList As Integer = 0
            ' DAQ list numbers follow the sort order of the interval enumeration, not the event
            ' channel numbers. htDAQIndex2TimeInterval records which interval each list number
            ' got, and GetDAQListEventNumber relies on it.
            For Each oHT1 As KeyValuePair(Of IXCPDAQParameter.enDAQTimeInterval, SortedList(Of Integer, List(Of IXCPDAQMeasurement))) In sl ' Put every interval in to one DAQList
                Dim oTimeInterval As IXCPDAQParameter.enDAQTimeInterval = oHT1.Key ' Get a key of the DAQ List (NO the enumeration, because there is only ONE event per DAQ list in this implementation!!!!)
                If Not htDAQIndex2TimeInterval.ContainsKey(iDAQList) Then
                    htDAQIndex2TimeInterval.Add(iDAQList, oTimeInterval) ' Every timeinterval is in one DAQ list -> invert the information here
                Else
                    ' Missing information about handling the timeinterval
                End If

                If Not slSorted.ContainsKey(iDAQList) Then
                    slSorted.Add(iDAQList, New SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement))))
                End If

                For Each oHT2 As KeyValuePair(Of Integer, List(Of IXCPDAQMeasurement)) In oHT1.Value '  Put every address in to one ODTList - and generate a new ODTList if threshold is reached !!

                    Dim iODTEntryLength As Integer = 0
                    ' First calculate the maximum granularity
                    Dim iAddress As Integer = oHT2.Key
                    Dim oDAQMeasurements As List(Of IXCPDAQMeasurement) = oHT2.Value
                    For Each oMeasurement As IXCPDAQMeasurement In oHT2.Value
                        ' The entry length for an address is the largest value any of its
                        ' measurements gives for ODT_Granularity.
                        Dim iSize As Integer = oMeasurement(ODT_Granularity)
                        If iODTEntryLength < iSize Then
                            iODTEntryLength = iSize
                        Else
                            Continue For
                        End If
                    Next
                    ' An entry must fit into one ODT. Larger ones are rejected here with -20
                    ' before anything is sent to the device.
                    If iODTEntryLength > ODT_Entry_Size Then ' This means that this Measurement cann not be handled by this ControlBox
                        Return -20
                    End If

                    If Not slSorted(iDAQList).ContainsKey(iAddress) Then
                        slSorted(iDAQList).Add(iAddress, New SortedList(Of Integer, List(Of IXCPDAQMeasurement)))
                    End If
                    ' This inner list holds exactly one pair per address: the entry length mapped
                    ' to its measurements.
                    slSorted(iDAQList)(iAddress).Add(iODTEntryLength, oDAQMeasurements)
                Next
                iDAQList += 1
            Next

            Dim slSortedByEntryLengthSorted As New SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement))))

            For Each oHT As KeyValuePair(Of Integer, SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement)))) In slSorted
                Dim iDAQListKey As Integer = oHT.Key

                slSortedByEntryLengthSorted.Add(iDAQListKey, New SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement))))

                Dim iODTListIndex As Integer = 0
                Dim bFirstInODT As Boolean = True
                Dim iEntryOffset As Integer = 0

                Dim bConcatinate As Boolean = False

                Dim iCnt As Integer = 0
                For Each oHTODTList As KeyValuePair(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement))) In oHT.Value
                    Dim iAddress As Integer = oHTODTList.Key
                    Dim iGranularity As Integer = oHTODTList.Value.Keys(0)
                    Dim oDAQMeasurements As List(Of IXCPDAQMeasurement) = oHTODTList.Value.Values(0)

                    If bConcatinate Then
                        ' Merging adds the next address's size to the entry's length key and
                        ' appends its measurements. A SortedList key cannot be changed in place,
                        ' so the pair is removed and added again.
                        Dim iNewKey As Integer = slSortedByEntryLengthSorted(iDAQListKey)(iEntryOffset).Keys(0) + iGranularity
                        Dim oTempList As List(Of IXCPDAQMeasurement) = slSortedByEntryLengthSorted(iDAQListKey)(iEntryOffset).Values(0)
                        oTempList.AddRange(oDAQMeasurements)

                        slSortedByEntryLengthSorted(iDAQListKey)(iEntryOffset).RemoveAt(0)
                        slSortedByEntryLengthSorted(iDAQListKey)(iEntryOffset).Add(iNewKey, oTempList)
                    Else
                        If Not slSortedByEntryLengthSorted(iDAQListKey).ContainsKey(iEntryOffset) Then ' is needed for the first Key = 0
                            slSortedByEntryLengthSorted(iDAQListKey).Add(iEntryOffset, New SortedList(Of Integer, List(Of IXCPDAQMeasurement)))
                        End If
                        slSortedByEntryLengthSorted(iDAQListKey)(iEntryOffset).Add(iGranularity, oDAQMeasurements)
                    End If
                    bConcatinate = False

                    ' Check concatinating
                    Dim iNextAddress As Integer = -1
                    Dim iNextGranularity As Integer = 0
                    If oHT.Value.Keys.Count > iCnt + 1 Then
                        iNextAddress = oHT.Value.Keys(iCnt + 1)
                        iNextGranularity = oHT.Value.Values(iCnt + 1).Keys(0)
                    End If

                    ' Touching addresses (address + size = next address) are merged into one entry
                    ' when both sizes fit together. The first entry of a DAQ list must leave room
                    ' for the timestamp. Example: addresses 100 and 102 of 2 bytes each,
                    ' ODT_Entry_Size 7 and a TWO_BYTES timestamp give 4 <= 5, so they form one
                    ' 4-byte entry.
                    If iNextAddress > -1 AndAlso iAddress + iGranularity = iNextAddress Then
                        ' First in ODT has no timestam offset
                        Dim iEntryLength As Integer = slSortedByEntryLengthSorted(iDAQListKey)(iEntryOffset).Keys(0)
                        If Not bFirstInODT And (iEntryLength + iNextGranularity) <= ODT_Entry_Size Then
                            bConcatinate = True
                        ElseIf bFirstInODT And (iEntryLength + iNextGranularity) <= (ODT_Entry_Size - CByte(TimeStampSize)) Then
                            bConcatinate = True
                        End If
                    End If
                    ' 
                    If Not bConcatinate Then
                        ' iEntryOffset is the running entry index within the DAQ list. It only
                        ' advances when the next address starts a new entry.
                        iEntryOffset = iEntryOffset + 1
                    End If

                    ' Only the first address of each DAQ list is treated as first in the ODT, so
                    ' only it reserves timestamp room during merging.
                    bFirstInODT = False
                    iCnt = iCnt + 1
                Next
            Next

            Me.DAQODTList = New SortedList(Of Integer, SortedList(Of Integer, SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement)))))

            For Each oHT As KeyValuePair(Of Integer, SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement)))) In slSortedByEntryLengthSorted
                Dim iDAQListIndex As Integer = CInt(oHT.Key)

                Dim slODTCnt As New SortedList(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement)))
                For Each oHTODTList As KeyValuePair(Of Integer, SortedList(Of Integer, List(Of IXCPDAQMeasurement))) In oHT.Value
                    Dim iIndex As Integer = oHTODTList.Key
                    For Each eKVP As KeyValuePair(Of Integer, List(Of IXCPDAQMeasurement)) In oHTODTList.Value
                        Dim iEntryLengthInByte As Integer = eKVP.Key
                        Dim oDAQMeasurements As List(Of IXCPDAQMeasurement) = eKVP.Value
                        If Not slODTCnt.ContainsKey(iEntryLengthInByte) Then
                            slODTCnt.Add(iEntryLengthInByte, New SortedList(Of Integer, List(Of IXCPDAQMeasurement)))
                        End If

                        ' Entries are regrouped by length so that packing can take the longest
                        ' entries first.
                        slODTCnt(iEntryLengthInByte).Add(iIndex, oDAQMeasurements)
                    Next eKVP
                Next oHTODTList
                '                                       ODT----------------------------------------ODTList---------------------------------------------------ODTEntry--StructParameterData

                Dim iODTListIndex As Integer = 0
                Me.DAQODTList.Add(iDAQListIndex, New SortedList(Of Integer, SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement)))))

                Dim slITEMIndex As New SortedList(Of Integer, SortedList(Of Integer, Integer))
                slITEMIndex.Add(iDAQListIndex, New SortedList(Of Integer, Integer))
                Dim iFirstPossibleEntry As Integer = 0 ' DAQList used up till iFirstPossibleEntry-1 [0...iFirstPossibleEntry-1]
                Dim htODTSize As New Dictionary(Of Integer, Integer)
                ' Packing is largest first: each entry goes into the lowest ODT with room,
                ' starting at iFirstPossibleEntry. ODT 0 carries the timestamp and so offers
                ' ODT_Entry_Size minus the timestamp size. At most 255 ODTs per DAQ list are
                ' searched.
                For iGroupKey As Integer = slODTCnt.Count - 1 To 0 Step -1
                    Dim iLenght As Integer = slODTCnt.Keys(iGroupKey)
                    Dim slITEM As SortedList(Of Integer, List(Of IXCPDAQMeasurement)) = slODTCnt.Values(iGroupKey)

                    For Each oKVP As KeyValuePair(Of Integer, List(Of IXCPDAQMeasurement)) In slITEM
                        Dim oDAQMeasurements As List(Of IXCPDAQMeasurement) = oKVP.Value

                        Dim bFoundFreeSpace As Boolean = False
                        Dim iODTNumberCnt As Integer = iFirstPossibleEntry
                        Dim iOffset As Integer = 0
                        Do While Not bFoundFreeSpace And iODTNumberCnt < 255
                            ' ODTs are created as the search reaches them, so their numbers run
                            ' from 0 without gaps. An ODT whose only candidate did not fit can
                            ' stay empty, and SetupDAQ rejects that with -51.
                            If Not Me.DAQODTList(iDAQListIndex).ContainsKey(iODTNumberCnt) Then
                                Me.DAQODTList(iDAQListIndex).Add(iODTNumberCnt, New SortedList(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))))
                            End If
                            If Not slITEMIndex(iDAQListIndex).ContainsKey(iODTNumberCnt) Then
                                slITEMIndex(iDAQListIndex).Add(iODTNumberCnt, 0)
                            End If
                            ' We have space
                            ' This includes a rescue after checking the first ODTList
                            If (slITEMIndex(iDAQListIndex)(iODTNumberCnt) < Me.ODT_Entry_Size) Then
                                ' Example with ODT_Entry_Size 17 and a TWO_BYTES timestamp:
                                ' entries of 8, 8 and 4 bytes land as 8 in ODT 0, 8 in ODT 1 (16
                                ' would exceed 15), and 4 back in ODT 0 (12 <= 15).
                                If (iODTNumberCnt = 0 And (slITEMIndex(iDAQListIndex)(iODTNumberCnt) + iLenght) <= Me.ODT_Entry_Size - CByte(TimeStampSize)) Or
                                    (iODTNumberCnt > 0 And (slITEMIndex(iDAQListIndex)(iODTNumberCnt) + iLenght) <= Me.ODT_Entry_Size) Then

                                    slITEMIndex(iDAQListIndex)(iODTNumberCnt) += iLenght

                                    ' Need to calculate the lowest address of this item group
                                    Dim iMinimumAddress As Integer = 0
                                    ' iMinimumAddress starts at 0, and the first address seen
                                    ' replaces it. After that, only smaller addresses replace it.
                                    ' The result becomes the base address written to the device.
                                    For Each meas As IXCPDAQMeasurement In oDAQMeasurements
                                        If iMinimumAddress = 0 Then
                                            iMinimumAddress = meas.IXCPDAQParameter.Address
                                        ElseIf iMinimumAddress > meas.IXCPDAQParameter.Address Then
                                            iMinimumAddress = meas.IXCPDAQParameter.Address
                                        End If
                                    Next

                                    ' New implementation for adresss access -> using pointer for writing the parameter address
                                    ' --> this is done, but not tested!!!

                                    ' ODTEntryDirectionIndex = 0 can be ALWAYS used for outgoing parameters
                                    '
                                    ' Write ODTEntry index to all measurements
                                    ' Update the index of the ODTEntry
                                    ' Store the min address and size of this ODTEntry
                                    ' And enter the whole stuff to the ODTList  
                                    '                                                                  ODTListIndex--ODTEntryIndex---ODTEntryNamessss
                                    '                                                                            StructParameterData-----List(Of XCPDAQMeasurements)
                                    ' --> Could use the existing controlbox methods for parameter reading

                                    Dim iODTEntryNumber As Integer
                                    If Me.DAQODTList(iDAQListIndex)(iODTNumberCnt).Count > 0 Then
                                        iODTEntryNumber = Me.DAQODTList(iDAQListIndex)(iODTNumberCnt).Keys(Me.DAQODTList(iDAQListIndex)(iODTNumberCnt).Count - 1)
                                        ' Entry numbers within an ODT are assigned consecutively
                                        ' from 0. RequiredODTEntries and SetupDAQ rely on this
                                        ' when they iterate from 0 to Count - 1.
                                        iODTEntryNumber += 1
                                    Else
                                        iODTEntryNumber = 0
                                    End If

                                    For Each meas As IXCPDAQMeasurement In oDAQMeasurements
                                        meas.DAQListIndex = iDAQListIndex
                                        meas.ODTListNumber = iODTNumberCnt
                                        meas.ODTEntryNumber = iODTEntryNumber
                                        ' This is the byte position of the measurement inside its
                                        ' entry. Example: base 100 and address 102 give index 2.
                                        meas.ODTEntryByteIndex = meas.IXCPDAQParameter.Address - iMinimumAddress
                                    Next meas

                                    Dim oStructParameterData As New StructXCPDAQODTEntryData
                                    oStructParameterData.DAQList = iDAQListIndex
                                    oStructParameterData.ODTList = iODTNumberCnt
                                    oStructParameterData.ODTEntry = iODTEntryNumber
                                    oStructParameterData.BaseAddress = iMinimumAddress
                                    oStructParameterData.Size = iLenght
                                    If Not htODTSize.ContainsKey(iODTNumberCnt) Then
                                        htODTSize.Add(iODTNumberCnt, 0)
                                    End If
                                    ' ODTEntryOffset counts the bytes already used in this ODT
                                    ' before this entry. Example: after a 4-byte entry, the next
                                    ' one starts at offset 4. The timestamp is not counted because
                                    ' it is stripped before decoding.
                                    oStructParameterData.ODTEntryOffset = htODTSize(iODTNumberCnt)
                                    htODTSize(iODTNumberCnt) = CInt(htODTSize(iODTNumberCnt)) + iLenght


                                    Dim slTempODTEntry As New SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))
                                    slTempODTEntry.Add(oStructParameterData, oDAQMeasurements)

                                    Me.DAQODTList(iDAQListIndex)(iODTNumberCnt).Add(iODTEntryNumber, slTempODTEntry)
                                    bFoundFreeSpace = True
                                Else
                                    iODTNumberCnt += 1
                                End If

                            ElseIf slITEMIndex(iDAQListIndex)(iODTNumberCnt) = Me.ODT_Entry_Size Then
                                ' This increases the firstFreepossibleEntry, but not in the working case, and in the case that it is not needed the list will not be changed.
                                ' This is done for keeping track of the available space to check everytime.
                                If iFirstPossibleEntry = iODTNumberCnt Then
                                    ' Once the lowest open ODT is exactly full, later searches
                                    ' start after it.
                                    iFirstPossibleEntry += 1
                                End If
                                iODTNumberCnt += 1
                            Else
                                ' A fill count above ODT_Entry_Size means the bookkeeping is
                                ' inconsistent, so planning stops with -30.
                                Return -30
                            End If
                        Loop
                    Next oKVP
                Next iGroupKey
            Next oHT

            Return iReturnValue
        End Function

        ''' <summary>
        ''' Initializes the DAQ communication.
        ''' The ODT - DAQ instructure is determined. The software limitations - e.g. no event for different parameters in the same ODT-List or the structure of the 
        ''' </summary>
        ''' <returns>0 when successful, otherwise error code below 0.</returns>
        ''' <remarks></remarks>
        Function InitDAQ() As Integer

            ' If the initialization fails, the disconnect method has to set the settings to default anyway!

            '// Set parameters for the COM connection
            Dim iReturnValue As Integer

            ' The port settings come first because the read buffer can only be resized while the
            ' port is closed.
            iReturnValue = SetCOMPortSettings()
            If iReturnValue < 0 Then
                Return -3
            End If

            '// Connect to the ControlBox
            iReturnValue = ConnectXCPDAQDevice()
            If iReturnValue < 0 Then
                Return -5
            End If

            '// Get Comm information
            SGetCommModeInfo = New StructGetCommModeInfo
            iReturnValue = XCPDAQDevice.XCPGetCommModeInfo(SGetCommModeInfo)
            If iReturnValue < 0 Then ' Return below 0 = ERROR
                Return -10
            End If

            '// Get Status
            SGetStatusInfo = New StructGetStatusInfo
            iReturnValue = XCPDAQDevice.XCPGetStatus(SGetStatusInfo)
            If iReturnValue < 0 Then ' Return below 0 = ERROR
                Return -20
            End If


            '// Get DAQ processor info
            SGetDAQProcessorInfo = New StructGetDAQProcessorInfo
            iReturnValue = XCPDAQDevice.XCPGetDAQProcessorInfo(SGetDAQProcessorInfo)
            If iReturnValue < 0 Then ' Return below 0 = ERROR
                Return -30
            End If

            '// Get DAQ resolution info
            SGetDAQResolutionInfo = New StructGetDAQResolutionInfo
            ' The resolution info supplies the timestamp unit, size, ticks and ODT entry limits.
            ' The factor, wrap size, PID length and planning below all read it, so they must
            ' follow this query.
            iReturnValue = XCPDAQDevice.XCPGetDAQResolutionInfo(SGetDAQResolutionInfo)
            If iReturnValue < 0 Then ' Return below 0 = ERROR
                Return -40
            End If

            '// Calc time stamp factor
            CalcTimeStampFactor()

            '// Calc maximum time stamp size
            CalcMaxTimeStampSize()

            '// Calc PID length
            CalcPIDLength()

            '// Calculates the DAQ ODT build-up
            iReturnValue = ParseDriveTestParameterToDAQODTParameter()
            If iReturnValue < 0 Then
                ' Planning errors -10, -20 and -30 are all reported as -50.
                Return -50
            End If

            '// Everything went well
            Return iReturnValue
        End Function

        ''' <summary>
        ''' Connects the ControlBox, retries a few times if the connection fails.
        ''' </summary>
        ''' <returns>0 when successful, otherwise error code.</returns>
        ''' <remarks></remarks>
        Friend Function ConnectXCPDAQDevice() As Integer
            XCPDAQDevice.ConnectMode = EnumConnectMode.Normal
            Dim iReturnValue As Integer
            ' Connecting is tried up to 4 times, 100 ms apart, with a sleep also after the last
            ' failure.
            For iTry As Integer = 0 To 3
                iReturnValue = XCPDAQDevice.Connect()
                If iReturnValue = 0 Then
                    Exit For
                End If
                Thread.Sleep(100)
            Next iTry
            ' The mode is set back to UserDefined whether or not connecting succeeded.
            XCPDAQDevice.ConnectMode = EnumConnectMode.UserDefined
            Return iReturnValue
        End Function

        ''' <summary>
        ''' Sets the read buffer size of the COM port for the DAQ transmission.
        ''' </summary>
        ''' <returns>0 when successful, -99 for errors.</returns>
        ''' <remarks></remarks>
        Public Function SetCOMPortSettings() As Integer
            Try
                ' SerialPort throws InvalidOperationException if ReadBufferSize is set while the
                ' port is open, so the port is closed first.
                If XCPDAQDevice.oSerial.IsOpen Then
                    XCPDAQDevice.oSerial.Close()
                End If
                ' RestoreCOMPortSettings restores only the value saved by the most recent call.
                iReadBufferSizeOld = XCPDAQDevice.oSerial.ReadBufferSize
                XCPDAQDevice.oSerial.ReadBufferSize = C_COM_READBUFFERSIZE
                XCPDAQDevice.oSerial.Open()
            Catch ex As Exception
                Return -99
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Restores the previous COM port settings.
        ''' </summary>
        ''' <returns>0 when successful, -99 for errors.</returns>
        ''' <remarks></remarks>
        Public Function RestoreCOMPortSettings() As Integer
            Try
                XCPDAQDevice.ConnectMode = EnumConnectMode.UserDefined
                If XCPDAQDevice.oSerial.IsOpen Then
                    XCPDAQDevice.oSerial.Close()
                End If
                XCPDAQDevice.oSerial.ReadBufferSize = iReadBufferSizeOld
                XCPDAQDevice.oSerial.Open()
            Catch ex As Exception
                Return -99
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Method to create a lookup for the TimestampIndex assignement for the drivetest measurements.
        ''' </summary>
        ''' <remarks></remarks>
        Private Function GetDAQListEventNumber(ByVal iIndex As Integer) As Integer
            ' -1 means the DAQ list is unknown, and -2 means its interval has no event channel.
            If htDAQIndex2TimeInterval.ContainsKey(iIndex) Then
                Dim iKey As IXCPDAQParameter.enDAQTimeInterval = htDAQIndex2TimeInterval.Item(iIndex)
                If htDAQIndex2EventNumber.ContainsKey(iKey) Then
                    Return htDAQIndex2EventNumber.Item(iKey)
                Else
                    Return -2
                End If
            End If
            Return -1
        End Function

        ''' <summary>
        ''' Configure the ControlBox DAQ list and prepares all variables.
        ''' </summary>
        ''' <returns>0 when successful, error code below 0 for errors.</returns>
        ''' <remarks></remarks>
        Function SetupDAQ() As Integer

            Dim iReturnValue As Integer

            ' Free DAQ list if equal to C_FREE_DAQ then set all DAQ Lists to DAQ
            iReturnValue = XCPDAQDevice.XCPFreeDAQ()
            If iReturnValue < 0 Then ' Return below 0 = ERROR
                Return -10
            End If

            Dim iRequiredDAQLists As Integer = RequiredDAQLists

            '// Check requirements
            If (Me.TimeStampSupported = False) Then
                ' Timestamps are required because the parse threads time every value from the
                ' first ODT's timestamp. Without timestamp support, setup stops with -11.
                Return -11
            End If
            ' A reported maximum of 0 is treated as no limit for that value.
            If ((SGetDAQProcessorInfo.Max_EventChannels > 0) AndAlso (iRequiredDAQLists > SGetDAQProcessorInfo.Max_EventChannels)) Or
               ((SGetDAQProcessorInfo.Max_DAQLists > 0) AndAlso (iRequiredDAQLists > SGetDAQProcessorInfo.Max_DAQLists)) Then
                Return -13
            End If

            If iRequiredDAQLists > C_MAX_SUPPORTED_DAQLISTS Then
                Return -13
            End If

            '// Allocates the required DAQ and OTD-Lists 
            iReturnValue = XCPDAQDevice.XCPAllocDAQ(iRequiredDAQLists)
            If iReturnValue < 0 Then ' Return below 0 = ERROR
                Return -20
            End If

            ' The XCP protocol expects allocation in the order DAQ lists, then ODTs, then entries,
            ' which is why ODTs for all lists are allocated before any entries.
            For iDAQ As Integer = 0 To iRequiredDAQLists - 1
                Dim iODTLists As Integer = RequiredODTLists(iDAQ)
                ' Every DAQ list needs at least one ODT, otherwise setup stops with -31.
                If iODTLists < 1 Then
                    Return -31
                End If
                iReturnValue = XCPDAQDevice.XCPAllocODT(iDAQ, iODTLists)
                If iReturnValue < 0 Then ' Return below 0 = ERROR
                    Return -30
                End If
            Next iDAQ

            For iDAQ As Integer = 0 To iRequiredDAQLists - 1
                Dim iODTLists As Integer = RequiredODTLists(iDAQ)
                If iODTLists < 1 Then
                    Return -41
                End If
                For iODTList As Integer = 0 To iODTLists - 1
                    Dim iODTEntries As Integer = RequiredODTEntries(iDAQ, iODTList)
                    iReturnValue = XCPDAQDevice.XCPAllocODTEntries(iDAQ, iODTList, iODTEntries)
                    If iReturnValue < 0 Then ' Return below 0 = ERROR
                        Return -40
                    End If
                Next iODTList
            Next iDAQ

            For iDAQ As Integer = 0 To iRequiredDAQLists - 1
                For iODTList As Integer = 0 To RequiredODTLists(iDAQ) - 1
                    Dim iODTEntries As Integer = RequiredODTEntries(iDAQ, iODTList)
                    If iODTEntries < 1 Then
                        Return -51
                    End If
                    ' SET_DAQ_PTR moves the device's write pointer, and the XCPWriteDAQ that
                    ' follows fills exactly that entry.
                    For iODTEntry As Integer = 0 To iODTEntries - 1
                        '// Set DAQ pointer to current data addr
                        iReturnValue = XCPDAQDevice.XCPSetDAQPtr(iDAQ, iODTList, iODTEntry)
                        If iReturnValue < 0 Then ' Return below 0 = ERROR
                            Return -50
                        End If

                        Dim iBaseAddress As Integer
                        Dim iSize As Integer
                        Dim iBaseAddressExtension As Integer = 0
                        ' For every measurement calc

                        Dim strBitMask As String = "FF"

                        ' Each entry holds one key, so one element is written per entry: the base
                        ' address and the merged size of all measurements sharing it.
                        For Each kvp As KeyValuePair(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement)) In ODTEntryParameter(iDAQ, iODTList, iODTEntry)
                            iBaseAddress = kvp.Key.BaseAddress ' Address
                            iSize = kvp.Key.Size

                            '************************************************************
                            ' Write new values
                            Dim StructReadWriteDAQODTEntry As StructReadWriteDAQODTEntry
                            StructReadWriteDAQODTEntry.Address = iBaseAddress
                            StructReadWriteDAQODTEntry.AddressExtension = CByte(iBaseAddressExtension)

                            ' "FF" converts to 255 for every entry. In XCP, a bit offset of FF
                            ' marks a whole data element rather than a single bit.
                            StructReadWriteDAQODTEntry.BitOffset = CByte(Val("&h" & strBitMask))
                            StructReadWriteDAQODTEntry.DAQElementSize = CByte(iSize)
                            iReturnValue = XCPDAQDevice.XCPWriteDAQ(StructReadWriteDAQODTEntry)
                            If iReturnValue < 0 Then
                                Return -60
                            End If
                        Next kvp ' GetODT

                    Next iODTEntry
                Next iODTList
            Next iDAQ
            DAQFirstPID = New Dictionary(Of Integer, Integer)
            ODTDAQAssignment = New Dictionary(Of Integer, Integer)

            '// Handle daq event
            For iDAQ As Integer = 0 To iRequiredDAQLists - 1

                ' Need some variables for the next loops
                Dim iRequiredODTLists As Integer = RequiredODTLists(iDAQ)
                ' The event channel comes from the list's interval via htDAQIndex2EventNumber. -1
                ' means the list is unknown, and -2 means the interval has no channel.
                Dim iDAQEvent As Integer = GetDAQListEventNumber(iDAQ)

                '//! Loop through the required ODT lists
                For iODTList As Integer = 0 To iRequiredODTLists - 1
                    Dim iRequiredODTEntries As Integer = RequiredODTEntries(iDAQ, iODTList)

                    '//! Define structure to be transmitted to the ControlBox
                    '// Set DAQ list parameters:
                    Dim oDAQListMode As New StructSetDAQListMode
                    oDAQListMode.DAQListNumber = iDAQ '// Changed from C_FREE_DAQ to iNumberOfDAQList
                    '//! Define priority for this DAQ list (NOT SUPPORTED BY CONTROLBOX)
                    oDAQListMode.DAQListPriority = 0 ' Not supported in the data structure
                    '//! Define event channel number for this DAQ list 
                    ' This means that the DAQ list should be tied to the event channel number.
                    oDAQListMode.EventChannelNumber = iDAQEvent ' This means that the DAQList should be assigned to the event channel index iDAQEvent
                    '//! Define prescaler for the DAQ list timestamp
                    ' This means that with every n-th DAQ list the timestamp is send.
                    oDAQListMode.PrescalerTransmissionRate = 1 ' 1 for timestamp every measurement
                    '//! Set the DAQ mode - transmission mode, timestamp and PID
                    ' Direction default, events and COMMAND-STIM_DAQ always use the same direction.
                    oDAQListMode.DAQListMode.Direction = False ' Default: Avoiding wrong usage of STIM.
                    If (Not TimeStampSupported) Then
                        oDAQListMode.DAQListMode.TimeStamp = False
                    Else
                        oDAQListMode.DAQListMode.TimeStamp = True
                    End If

                    ' The PID must be sent because ParseAndQueueDAQParameterPacket identifies
                    ' every packet by it.
                    oDAQListMode.DAQListMode.PID_OFF = False ' Send PID - DAQ ODT always needs PID
                    iReturnValue = XCPDAQDevice.XCPSetDAQListMode(oDAQListMode)
                    If (iReturnValue < 0) Then ' Return below 0 = ERROR
                        Return -70
                    End If

                    Dim iPIDStart As Integer = 0
                    ' SELECT only marks the list for the synchronous start in StartDAQ. The device
                    ' returns the list's first PID in iPIDStart, which is needed to decode
                    ' absolute PIDs. It is called once per ODT, but only the first result per DAQ
                    ' list is stored.
                    iReturnValue = XCPDAQDevice.XCPStartStopDAQList(EnumStartStopDAQList.SELECT, iDAQ, iPIDStart)
                    If (iReturnValue < 0) Then ' Return below 0 = ERROR
                        Return -80
                    End If
                    If Not DAQFirstPID.ContainsKey(iDAQ) Then
                        DAQFirstPID.Add(iDAQ, iPIDStart)
                    End If

                    ' Entries numbered 0 to Count - 1 always exist, so Keys(0) and Values(0) have
                    ' an element. Same-address measurements were already merged into that single
                    ' key.
                    For iODTEntry As Integer = 0 To iRequiredODTEntries - 1
                        '************************************************************
                        '// ODT Entries
                        ' Multiple measurement arrays can be defined for different
                        '  parameters using the very same memory area (virtual memory region)
                        ' We pick the first one:

                        Dim oXCPDAQODTEntryDataStruct As StructXCPDAQODTEntryData = ODTEntryParameter(iDAQ, iODTList, iODTEntry).Keys(0)
                        Dim oDAQMeasurements As List(Of IXCPDAQMeasurement) = ODTEntryParameter(iDAQ, iODTList, iODTEntry).Values(0)
                        oXCPDAQODTEntryDataStruct.FirstPID = iPIDStart
                        ' SortedList keys compare only by BaseAddress and then Size, so Remove
                        ' finds the stored key even though its FirstPID differs. The key is a
                        ' structure copy, so the new FirstPID only takes effect once the entry is
                        ' removed and added again under the same position.
                        DAQODTList(iDAQ)(iODTList)(iODTEntry).Remove(oXCPDAQODTEntryDataStruct)
                        DAQODTList(iDAQ)(iODTList)(iODTEntry).Add(oXCPDAQODTEntryDataStruct, oDAQMeasurements)
                        If iODTEntry = 0 Then
                            If IdentificationFieldType = EnumIdentificationFieldType.ABSOLUTE_ODT_NUMBER Then
                                ' This is registered once per ODT, at entry 0. Example: FirstPID 4
                                ' and ODT 2 give absolute PID 6, which maps back to this DAQ list.
                                ODTDAQAssignment.Add(oXCPDAQODTEntryDataStruct.AbsolutePID, oXCPDAQODTEntryDataStruct.DAQList)
                            Else
                                If Not ODTDAQAssignment.ContainsKey(oXCPDAQODTEntryDataStruct.DAQList) Then ODTDAQAssignment.Add(oXCPDAQODTEntryDataStruct.DAQList, oXCPDAQODTEntryDataStruct.ODTList)
                            End If
                        End If
                    Next iODTEntry ' ODT_entry
                Next iODTList ' ODT_list
            Next iDAQ ' DAQ_list

            Return iReturnValue
        End Function

        ''' <summary>
        ''' Start the DAQ transmission.
        ''' Starts also the threads for parsing the data.
        ''' </summary>
        ''' <returns>0 when successfull or error code below 0.</returns>
        ''' <remarks></remarks>
        Function StartDAQ() As Integer

            ' Fresh queues on every start keep packets from a previous run from being decoded with
            ' the new layout. C_MAX_QUEUE_CAPACITY is only the initial size, and the queues grow
            ' beyond it.
            BlockedXCPDAQRawDataQueue = New Queue(Of ControlBoxXCP.StructBlockData())(C_MAX_QUEUE_CAPACITY) ' Queue to buffer the raw data packets
            XCPDAQRawDataPacketQueue = New Queue(Of ControlBoxXCP.StructBlockData)(C_MAX_QUEUE_CAPACITY) ' Queue to buffer the parsed data packets
            PreParsedXCPDAQParameterQueue = New Queue(Of StructXCPDAQData)(C_MAX_QUEUE_CAPACITY) ' Queue to buffer the XCPDAQ Parameter(s) (ODT List, ODT Entry, DAQ Data)

            '// Get the initial timestamp from the ControlBox
            SGetDAQClock = New StructGetDAQClock
            Dim iReturnValue As Integer
            ' The clock read here is the reference for the first time difference, so it must be
            ' read before the lists are started.
            iReturnValue = XCPDAQDevice.XCPGetDAQClock(SGetDAQClock)
            If iReturnValue < 0 Then ' Return below 0 = ERROR
                Return -10
            End If

            Dim iRequiredDAQLists As Integer = RequiredDAQLists

            '// Create timestamp variables for each daq list
            DAQListTimeStamp = New Dictionary(Of Integer, UInt32)
            For iDAQNo As Integer = 0 To iRequiredDAQLists
                ' Each list is seeded with the initial clock, so ODTs that arrive before the
                ' list's first timestamped packet still get a time.
                DAQListTimeStamp.Add(iDAQNo, InitialDAQClockTimeStamp)
            Next iDAQNo

            '// Reset counters
            iReadDAQDataThreadCnt = 0 ' read counter
            iParseBlockedRawDataThreadCnt = 0 ' parse blocked raw data counter
            iParseCheckAndQueueRawDAQDataPacketThreadCnt = 0 ' parse raw data counter
            iParseXCPDAQParameterDataQueueThreadCnt = 0 ' parse parameter data counter

            '// Reset flags
            bExitReadDataThread = False
            bExitParserThread = False

            bReadSuccessMessageStopAll = False
            bReadSuccessMessageStopAllSuccessfully = False

            '// Parse raw data threads
            ParseBlockedRawDAQDataThreads = New List(Of Thread)
            ParseCheckAndQueueRawDAQDataPacketThreads = New List(Of Thread)
            Dim oParseThread As Thread
            For r As Integer = 0 To C_NUMBER_OF_BLOCKEDDAQDATA_PARSE_THREADS - 1
                ' Parser threads start before the device transmits, so the queues are drained from
                ' the first packet. As background threads, they do not keep the process alive.
                oParseThread = New Thread(AddressOf ParseCheckAndQueueRawDAQDataPacketThread)
                oParseThread.IsBackground = True
                oParseThread.Start()
                oParseThread.Name = "ParseCheckAndQueueRawDAQDataPacketThread No.: " & r
                ParseCheckAndQueueRawDAQDataPacketThreads.Add(oParseThread)
            Next

            '// Initialize the daq list timestamp counters
            DAQListTimeStamps = New Dictionary(Of Integer, StructTimeStamp)
            For iDAQList As Integer = 0 To Me.RequiredDAQLists - 1
                ' This loop also leaves Me.oTimeStamp holding the initial clock. The parameter
                ' parse thread measures its first time difference from that value.
                oTimeStamp = New StructTimeStamp
                oTimeStamp.TimeStamp = Me.InitialDAQClockTimeStamp ' Additional time stamp for the start!
                oTimeStamp.BlockNumber = 0
                oTimeStamp.PacketNumber = 0
                DAQListTimeStamps.Add(iDAQList, oTimeStamp)
            Next

            '// DAQ parameters parse threads
            ParseXCPDAQParameterDataThreads = New List(Of Thread)
            For x As Integer = 0 To C_NUMBER_OF_DAQ_PARAMETERDATA_PARSE_THREADS - 1
                Dim oDAQDataBlockParseThread As New Thread(AddressOf Me.ParseXCPDAQParameterDataQueueThread)
                oDAQDataBlockParseThread.IsBackground = True
                oDAQDataBlockParseThread.Start()
                oDAQDataBlockParseThread.Name = "ParseXCPDAQParameterDataQueueThread No.: " & x
                ParseXCPDAQParameterDataThreads.Add(oDAQDataBlockParseThread)
            Next

            '// Create and start the threads
            ReadBlockedRawDataThread = New Thread(AddressOf ReadDAQAllDataThread)
            ' The read thread is created here but started only after START_SELECTED succeeds. On
            ' failure, only the parser threads have to be stopped.
            ReadBlockedRawDataThread.Name = "ReadDAQAllDataThread"
            ReadBlockedRawDataThread.IsBackground = True

            '// Start the communication
            iReturnValue = XCPDAQDevice.XCPStartStopSynch(EnumStartStopSynchDAQLists.START_SELECTED, True, False)
            ' START_SELECTED starts all lists selected in SetupDAQ at the same moment.
            If (iReturnValue < 0) Then ' Return below 0 = ERROR
                StopThreads()
                Return -20
            End If

            '// Start threads
            ReadBlockedRawDataThread.Start()

            Return iReturnValue
        End Function
        ''' <summary>
        ''' Stops the transmission and stopts the threads.
        ''' </summary>
        ''' <returns>0 when successful, error code below 0 for errors.</returns>
        ''' <remarks></remarks>
        Function StopAllDAQ() As Integer

            Dim iReturnValue As Integer

            '// Stop all threads
            For iWaitingCnt As Integer = 0 To C_THREAD_WAITING_SLEEP_TIME - 1
                ' STOP_ALL is resent up to C_THREAD_WAITING_SLEEP_TIME times, 2 ms apart, until a
                ' parse thread has seen the device's positive response. The lock keeps the send
                ' apart from other users of oPadLockXCPCommunication_1.
                If ((bReadSuccessMessageStopAllSuccessfully = False) And (iWaitingCnt < C_THREAD_WAITING_SLEEP_TIME)) = True Then
                    Monitor.Enter(oPadLockXCPCommunication_1)
                    iReturnValue = XCPDAQDevice.XCPStartStopSynch(EnumStartStopSynchDAQLists.STOP_ALL, False, True)
                    Monitor.Exit(oPadLockXCPCommunication_1)

                    System.Threading.Thread.Sleep(2)
                Else
                    Exit For
                End If
            Next iWaitingCnt

            ' Stop threads
            StopThreads()

            ' The port is reopened with the buffer size saved by SetCOMPortSettings. If that
            ' fails, the result is -3.
            iReturnValue = RestoreCOMPortSettings()
            If iReturnValue < 0 Then
                Return -3
            End If

            ShowDebugMessagesLVL2("StopAllDAQ finished")

            Return iReturnValue
        End Function

        Private ReadOnly Property IdentificationFieldType As EnumIdentificationFieldType
            Get
                Return Me.SGetDAQProcessorInfo.DAQKeyByte.IdentificationType '// Get here then later we will support something else
            End Get
        End Property

        Private Sub StopThreads()
            ' These flags tell the parse threads to treat the next positive response as
            ' confirmation of STOP_ALL instead of data.
            bReadSuccessMessageStopAll = True
            bReadSuccessMessageStopAllSuccessfully = False

            '// Exit flags
            bExitReadDataThread = True ' Parser threads are independent.
            ' Setting both exit flags of a pair ends those loops at their next check without
            ' draining the queues.
            bExitReadDataThreadImmediadely = True

            bExitParserThread = True
            bExitParserThreadsImmediadely = True

            Dim stpw As New Stopwatch()
            stpw.Start()
            Dim iWaitingForSTOP_ALL As Integer = 0
            ' This waits for the confirmation with up to 1200 yields. It ends early once a parse
            ' thread sets bReadSuccessMessageStopAllSuccessfully.
            Do While ((bReadSuccessMessageStopAllSuccessfully = False) And (iWaitingForSTOP_ALL < 1200))
                iWaitingForSTOP_ALL += 1
                System.Threading.Thread.Sleep(0) ' does NOT help CPU-Load: OK
            Loop
            stpw.Stop()
            ShowDebugMessagesLVL1("WAITING TIME: " & stpw.ElapsedMilliseconds)

            ' Threads still marked running are aborted. On .NET Framework, Thread.Abort raises
            ' ThreadAbortException inside the target thread.
            If bExitParserThreadsImmediadely And bParseBlockedRawDataThreadRunning Then
                ShowDebugMessagesLVL2("Kill ParseBlockedRawDAQDataThreads Immediadely")
                For Each parseThread As Thread In ParseBlockedRawDAQDataThreads
                    Try
                        If Not parseThread Is Nothing Then
                            parseThread.Abort()
                        End If
                    Catch tae As System.Threading.ThreadAbortException
                    Catch ex As Exception
                    Finally
                        parseThread = Nothing
                    End Try
                Next parseThread

            End If

            If bExitParserThreadsImmediadely And bParseCheckAndQueueRawDAQDataPacketThreadRunning Then
                ShowDebugMessagesLVL2("Kill XCPDAQParameterQueueParseThreads Immediadely")
                For Each parseThread As Thread In Me.ParseCheckAndQueueRawDAQDataPacketThreads
                    Try
                        If Not parseThread Is Nothing Then
                            parseThread.Abort()
                        End If
                    Catch tae As System.Threading.ThreadAbortException
                    Catch ex As Exception
                    Finally
                        parseThread = Nothing
                    End Try
                Next parseThread
            End If


            If bExitParserThreadsImmediadely And bParseXCPDAQParameterDataQueueThreadRunning Then
                ShowDebugMessagesLVL2("Kill ParseXCPDAQParameterDataThreads Immediadely")
                For Each parseThread As Thread In Me.ParseXCPDAQParameterDataThreads
                    Try
                        If Not parseThread Is Nothing Then
                            parseThread.Abort()
                        End If
                    Catch tae As System.Threading.ThreadAbortException
                    Catch ex As Exception
                    Finally
                        parseThread = Nothing
                    End Try
                Next
            End If

            If bReadDataThreadRunning Then
                bExitReadDataThreadImmediadely = True
                ShowDebugMessagesLVL2("Kill ReadDataThread: bReadDataThreadRunning = true")
                Try
                    If Not ReadBlockedRawDataThread Is Nothing Then
                        ReadBlockedRawDataThread.Abort()
                    End If
                Catch tae As System.Threading.ThreadAbortException
                Catch ex As Exception
                Finally
                    ReadBlockedRawDataThread = Nothing
                End Try
            End If
            bExitParserThreadsImmediadely = True ' In case the read thread finishes faster for any reason

            ShowDebugMessagesLVL1("Clear BlockedXCPDAQRawDataQueue: Count: " & PreParsedXCPDAQParameterQueue.Count)
            ' Packets still queued are discarded, not decoded.
            BlockedXCPDAQRawDataQueue.Clear()

            ShowDebugMessagesLVL1("Clear PreParsedXCPDAQParameterQueue: Count: " & PreParsedXCPDAQParameterQueue.Count)
            PreParsedXCPDAQParameterQueue.Clear()

            ShowDebugMessagesLVL1("Clear XCPDAQRawDataPacketQueue: Count: " & PreParsedXCPDAQParameterQueue.Count)
            XCPDAQRawDataPacketQueue.Clear()

            If bParseBlockedRawDataThreadRunning Then
                ShowDebugMessagesLVL2("Kill ParseBlockedRawDAQDataThreads")
                For Each parseThread As Thread In ParseBlockedRawDAQDataThreads
                    Try
                        If Not parseThread Is Nothing Then
                            parseThread.Abort()
                        End If
                    Catch tae As System.Threading.ThreadAbortException
                    Catch ex As Exception
                    Finally
                        parseThread = Nothing
                    End Try
                Next parseThread

            End If

            If bParseCheckAndQueueRawDAQDataPacketThreadRunning Then
                ShowDebugMessagesLVL2("Kill ParseCheckAndQueueRawDAQDataPacketThreads")
                For Each parseThread As Thread In Me.ParseCheckAndQueueRawDAQDataPacketThreads
                    Try
                        If Not parseThread Is Nothing Then
                            parseThread.Abort()
                        End If
                    Catch tae As System.Threading.ThreadAbortException
                    Catch ex As Exception
                    Finally
                        parseThread = Nothing
                    End Try
                Next parseThread
            End If


            If bParseXCPDAQParameterDataQueueThreadRunning Then
                ShowDebugMessagesLVL2("Kill ParseXCPDAQParameterDataThreads")
                For Each parseThread As Thread In Me.ParseXCPDAQParameterDataThreads
                    Try
                        If Not parseThread Is Nothing Then
                            parseThread.Abort()
                        End If
                    Catch tae As System.Threading.ThreadAbortException
                    Catch ex As Exception
                    Finally
                        parseThread = Nothing
                    End Try
                Next
            End If

        End Sub

        ''' <summary>
        ''' Disconnect the ControlBoxDevice from the computer, after the transmission has been stopped.
        ''' </summary>
        ''' <returns>0 if success, error code below 0 for error.</returns>
        ''' <remarks></remarks>
        Public Function Disconnect() As Integer
            Try
                ' Exceptions from the device are returned as -1.
                Return XCPDAQDevice.Disconnect()
            Catch ex As Exception
                Return -1
            End Try
        End Function

        Public Sub KillReadThreadIfRunning()
            If bReadDataThreadRunning Then
                ShowDebugMessagesLVL2("Kill ReadDataThread")
                Try
                    If Not ReadBlockedRawDataThread Is Nothing Then
                        ReadBlockedRawDataThread.Abort()
                    End If
                Catch tae As System.Threading.ThreadAbortException
                Catch ex As Exception
                Finally
                    ReadBlockedRawDataThread = Nothing
                End Try
            End If
        End Sub

        '******************* Read thread
        ''' <summary>
        ''' Readout the raw data from the ControlBox and puts into the raw data packet queue for further processing.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ReadDAQAllDataThread()

            Dim iBytesReceived As Integer

            '// Data reception parameters
            Dim iErrorSerialBufferEmptyTimeouts As Integer = 0 ' Initialize timeout counter
            Dim iErrorMalformedPacket As Integer = 0 ' Initialize malformed packet counter
            Dim bReceivedData As Boolean = False ' Initialize data reception flag
            Dim bCheckForStopMessage As Boolean = True

            XCPDAQDevice.ReadDataAllInit() ' Not really needed

            bReadDataThreadRunning = True
            ' The loop ends when both read exit flags are set, when stopping after
            ' iExitReadDataThreadSerialBufferEmptyTimeouts empty-buffer timeouts, or once STOP_ALL
            ' has been confirmed.
            Do While Not (bExitReadDataThread And bExitReadDataThreadImmediadely) And
                       Not (bCheckForStopMessage And bExitReadDataThread And
                            (iErrorSerialBufferEmptyTimeouts >= iExitReadDataThreadSerialBufferEmptyTimeouts)) And
                       Not (bReadSuccessMessageStopAll And bReadSuccessMessageStopAllSuccessfully = True)

                '//-------------------- Reception of XCP communication
                Dim oBlockedDataReceiveBuffer As ControlBoxXCP.StructBlockData() = {} ' Reserve a byte array for the iNumberOfDAQList data. This is managed here to prevent unallowed use of the reception buffers!

                Dim iNumberOfBlocks As Integer = 0
                ' ReadDataAll returns a byte count and fills one StructBlockData per packet. A
                ' result of 0 is neither data nor an error and is ignored.
                iBytesReceived = Me.XCPDAQDevice.ReadDataAll(oBlockedDataReceiveBuffer, iNumberOfBlocks) ' Get raw data from ControlBox - PID-stripped DAQ-only data 

                iReadDAQDataThreadCnt += 1

                If iBytesReceived > 0 AndAlso oBlockedDataReceiveBuffer.Length > 0 Then ' If iNumberOfDAQList more than one byte received
                    ' The whole batch is enqueued under the raw-packet lock, so parse threads
                    ' never see a partial batch.
                    Monitor.Enter(oPadLockXCPDAQRawDataPacketQueue_3)

                    Dim iCnt As Integer = 0
                    For Each block As ControlBoxXCP.StructBlockData In oBlockedDataReceiveBuffer
                        ' PacketCounter is the packet's position in this batch. Together with
                        ' BlockNr, it orders packets for the parameter parse thread.
                        block.PacketCounter = iCnt
                        EnqueueRawDataPacket(block) ' Enqueue each raw data packet, so overwriting the data is not possible!
                        Interlocked.Increment(iCnt)
                    Next
                    Monitor.Exit(oPadLockXCPDAQRawDataPacketQueue_3)
                ElseIf iBytesReceived <> 0 Then
                    '//-------------------- Errors
                    If (bReceivedData And (iBytesReceived = -7)) Then
                        ' Check if device stopped sending data
                        ' Check timeout
                        iErrorSerialBufferEmptyTimeouts += 1

                    ElseIf bReceivedData Then
                        iErrorMalformedPacket += 1
                    End If

                    ' 
                    If Not bExitReadDataThread Then
                        ' A result of -7 counts as an empty-buffer timeout and any other negative
                        ' result as a malformed packet. Both are counted only after data has been
                        ' received. While stopping, no callbacks are raised. Once a limit is
                        ' reached, the callback repeats on every further failed read, on this
                        ' worker thread.
                        If (iErrorSerialBufferEmptyTimeouts >= C_MAX_ALLOWED_DAQDATAREAD_TIMEOUTS) Then
                            '// Fire timeout event (data is going to be lost)
                            CallTimeoutDelegate()
                        ElseIf iErrorMalformedPacket >= C_MAX_ALLOWED_MALFORMED_XCPPACKETS Then
                            '// Fire packet error event (data is corrupted)
                            CallXCPPacketErrorDelegate()
                        End If
                    End If
                End If

                ' Sleep(0) only yields the rest of the time slice to ready threads; it does not
                ' wait.
                Thread.Sleep(C_THREAD_READ_RUNNING_SLEEP_TIME)

            Loop
            ShowDebugMessagesLVL1("(1) ReadDAQAllDataThread stopped")
            bReadDataThreadRunning = False
        End Sub

        Private Sub EnqueueBlockedRawDataPackets(ByVal arBlockedDataReceiveBuffer As ControlBoxXCP.StructBlockData())
            Monitor.Enter(oPadLockBlockedXCPDAQRawDataPacketsQueue_2)
            BlockedXCPDAQRawDataQueue.Enqueue(arBlockedDataReceiveBuffer) ' Enqueue each raw data packet, so overwriting the data is not possible!
            Monitor.Exit(oPadLockBlockedXCPDAQRawDataPacketsQueue_2)
        End Sub

        <Obsolete("This method is deprecated, use ReadDAQDataThread instead.")>
        Private Sub ReadDAQDataThread_deprecated() ' But is better structured than th vb6 code

            Dim iBytesReceived As Integer

            '// Data reception parameters
            Dim iErrorSerialBufferEmptyTimeouts As Integer = 0 ' Initialize timeout counter
            Dim iErrorMalformedPacket As Integer = 0 ' Initialize malformed packet counter
            Dim bReceivedData As Boolean = False ' Initialize data reception flag
            Dim bCheckForStopMessage As Boolean = True


            bReadDataThreadRunning = True
            Do While Not (bExitReadDataThread And bExitReadDataThreadImmediadely) And
                        Not (bCheckForStopMessage And bExitReadDataThread And
                            (iErrorSerialBufferEmptyTimeouts >= iExitReadDataThreadSerialBufferEmptyTimeouts)) And
                             Not (bReadSuccessMessageStopAll And bReadSuccessMessageStopAllSuccessfully = True)

                Dim oReceivedData As Byte() = {} ' Reserve a byte array for the iNumberOfDAQList data. This is managed here to prevent unallowed use of the reception buffers!

                '//-------------------- Reception of XCP communication
                Monitor.Enter(oPadLockXCPCommunication_1)
                ' The lock is shared with the STOP_ALL sends, so a read never overlaps that
                ' command.
                iBytesReceived = XCPDAQDevice.ReadData(oReceivedData) ' Get raw data from ControlBox - PID-stripped DAQ-only data 
                iReadDAQDataThreadCnt += 1
                Monitor.Exit(oPadLockXCPCommunication_1)

                If iBytesReceived > 0 Then ' If iNumberOfDAQList more than one byte received
                    ' Any successful read clears both error counters, so the limits only trigger
                    ' on consecutive failures.
                    iErrorSerialBufferEmptyTimeouts = 0
                    iErrorMalformedPacket = 0 ' Reset malformed packet counter
                    bReceivedData = True

                    Dim oBlockedDataWithNumberOfBlocks As New StructBlockData
                    oBlockedDataWithNumberOfBlocks.DataBlock = oReceivedData

                    '//-------------------- If packet OK
                    Dim eErrorPacketCode As EnumXCPErrorPacketCode
                    If Not CheckDataErrorMessage(oReceivedData, eErrorPacketCode) Then

                        ShowDebugMessagesLVL1("----------------------------" & vbCrLf &
                                        "ReadDAQDataThread Received data: " & BitConverter.ToString(oReceivedData, 0) & " Iteration: " & iReadDAQDataThreadCnt)

                        ' While stopping, the positive response confirms STOP_ALL, and other
                        ' packets are still parsed as data.
                        If bReadSuccessMessageStopAll AndAlso CheckSuccessMessage(oReceivedData) Then
                            bReadSuccessMessageStopAllSuccessfully = True
                            ShowDebugMessagesLVL1("    >>> ReadDAQDataThread Start_Stop_Sync OK Message RECEIVED !!! <<<")
                        ElseIf bReadSuccessMessageStopAll Then
                            ShowDebugMessagesLVL1("ReadDAQDataThread Waiting for Start_Stop_Sync OK Message")
                            ParseAndQueueDAQParameterPacket(oBlockedDataWithNumberOfBlocks)
                        Else
                            ParseAndQueueDAQParameterPacket(oBlockedDataWithNumberOfBlocks)
                        End If

                    Else
                        '//-------------------- Otherwise packet errors
                        ShowDebugMessagesLVL1("Received error packet: " & BitConverter.ToString(oReceivedData, 0))

                        CallErrorDelegate(eErrorPacketCode)
                    End If

                ElseIf iBytesReceived = 0 Then
                    ShowDebugMessagesLVL2("No data received in ReadDAQDataThread")
                Else
                    ShowDebugMessagesLVL1("Error occured in ReadDAQDataThread: " & iBytesReceived & " Received data: " & BitConverter.ToString(oReceivedData, 0))

                    '//-------------------- Otherwise, reception errors:

                    If bReceivedData And (iBytesReceived = -7) Then
                        ' Check if device stopped sending data
                        ' Check timeout
                        ShowDebugMessagesLVL1("Timeout!")
                        iErrorSerialBufferEmptyTimeouts += 1
                    ElseIf bReceivedData Then
                        ShowDebugMessagesLVL1("Malformed Packet!")
                        iErrorMalformedPacket += 1
                    Else
                        ShowDebugMessagesLVL1("Unknown/Other Error!")
                    End If

                    If Not bExitReadDataThread Then

                        If (iErrorSerialBufferEmptyTimeouts >= C_MAX_ALLOWED_DAQDATAREAD_TIMEOUTS) Then
                            '// Fire timeout event (data is going to be lost)
                            CallTimeoutDelegate()
                        ElseIf iErrorMalformedPacket >= C_MAX_ALLOWED_MALFORMED_XCPPACKETS Then
                            '// Fire packet error event (data is corrupted)
                            CallXCPPacketErrorDelegate()
                        End If
                    End If
                End If

                Thread.Sleep(1)
            Loop
            ShowDebugMessagesLVL2("ReadDAQDataThread stopped")
            bReadDataThreadRunning = False
        End Sub

        ''' <summary>
        ''' This thread splits batched arrays from BlockedXCPDAQRawDataQueue into single packets.
        ''' The two locks are taken one after the other, never nested.
        ''' </summary>
        Private Sub ParseBlockedRawDAQDataPacketThread()

            Dim bParseThreadWaiting As Boolean = False
            bParseBlockedRawDataThreadRunning = True
            ' Like the other parse loops, this one ends when both parser exit flags are set, or
            ' when stopping and the queue was found empty.
            Do While Not (bExitParserThreadsImmediadely And bExitParserThread) And
                     Not (bExitParserThread And bParseThreadWaiting)

                '// CPU usage sleep
                If BlockedXCPDAQRawDataQueue.Count = 0 Then
                    bParseThreadWaiting = True

                    Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)

                Else
                    bParseThreadWaiting = False

                    Dim oBlockedDAQRawDataPacket As ControlBoxXCP.StructBlockData()
                    Monitor.Enter(oPadLockBlockedXCPDAQRawDataPacketsQueue_2)
                    Try
                        ' Count was checked without the lock, so the queue may be empty again
                        ' here. An empty queue throws, and the loop retries.
                        oBlockedDAQRawDataPacket = BlockedXCPDAQRawDataQueue.Dequeue()
                    Catch ex As Exception
                        Thread.Sleep(0)
                        Continue Do
                    Finally
                        Monitor.Exit(oPadLockBlockedXCPDAQRawDataPacketsQueue_2)
                    End Try

                    Dim iCnt As Integer = 0
                    For Each block As ControlBoxXCP.StructBlockData In oBlockedDAQRawDataPacket
                        Monitor.Enter(oPadLockXCPDAQRawDataPacketQueue_3)
                        EnqueueRawDataPacket(block)
                        Monitor.Exit(oPadLockXCPDAQRawDataPacketQueue_3)

                        iCnt += 1
                        Thread.Sleep(0)
                    Next

                End If
            Loop
            ShowDebugMessagesLVL1("(2) ParseBlockedRawDAQDataPacketThread stopped Thread: " & System.Threading.Thread.CurrentThread.Name)
            bParseBlockedRawDataThreadRunning = False
        End Sub

        Private Sub EnqueueRawDataPacket(ByVal btDataReceiveBuffer As ControlBoxXCP.StructBlockData)
            XCPDAQRawDataPacketQueue.Enqueue(btDataReceiveBuffer)
        End Sub

        Private Sub ParseCheckAndQueueRawDAQDataPacketThread()

            Dim bParseThreadWaiting As Boolean = False
            bParseCheckAndQueueRawDAQDataPacketThreadRunning = True
            Do While Not (bExitParserThreadsImmediadely And bExitParserThread) And
                     Not (bExitParserThread And bParseThreadWaiting)

                '// some packets arrived, do parsing!

                If XCPDAQRawDataPacketQueue.Count = 0 Then
                    bParseThreadWaiting = True
                    Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)
                Else
                    bParseThreadWaiting = False

                    '//-------------------- Get packet from the queue
                    Dim btDataReceiveBuffer As ControlBoxXCP.StructBlockData
                    Monitor.Enter(oPadLockXCPDAQRawDataPacketQueue_3)
                    ' Count is checked again under the lock because the earlier check ran without
                    ' it.
                    If XCPDAQRawDataPacketQueue.Count > 0 Then
                        btDataReceiveBuffer = XCPDAQRawDataPacketQueue.Dequeue()
                        Monitor.Exit(oPadLockXCPDAQRawDataPacketQueue_3)
                    Else
                        Monitor.Exit(oPadLockXCPDAQRawDataPacketQueue_3)
                        Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)
                        Continue Do
                    End If

                    '//-------------------- First: Check if packet exists 
                    If btDataReceiveBuffer.DataBlock Is Nothing Then
                        ' A packet with no data block or an empty data block is skipped.
                        Thread.Sleep(0)
                    ElseIf btDataReceiveBuffer.DataBlock.Length = 0 Then
                        Thread.Sleep(0)
                    Else

                        Dim eErrorPacketCode As EnumXCPErrorPacketCode
                        '//-------------------- Second: Check if packet has no errors
                        If Not CheckDataErrorMessage(btDataReceiveBuffer.DataBlock, eErrorPacketCode) Then

                            ' The success check comes before decoding, so a positive command
                            ' response is never decoded as DAQ data while stopping.
                            Dim bIsSuccessMesssage As Boolean = CheckSuccessMessage(btDataReceiveBuffer.DataBlock)
                            '/* Get rid of the "OK" messages and protect handlers from it */
                            '//-------------------- Exceptional case: Check if packet is a SUCCESS packet:
                            If (bReadSuccessMessageStopAll = True) AndAlso (bIsSuccessMesssage <> False) Then

                                ' This response confirms STOP_ALL and is not decoded.
                                bReadSuccessMessageStopAllSuccessfully = True
                                ShowDebugMessagesLVL1("(3)     >>> ParseCheckAndQueueRawDAQDataPacketThread: Start_Stop_Sync OK Message RECEIVED !!! <<<")
                            ElseIf bReadSuccessMessageStopAll Then '//-------------------- Check stopall
                                ShowDebugMessagesLVL1("(3) ParseCheckAndQueueRawDAQDataPacketThread: Waiting for Start_Stop_Sync OK Message (Enqueue)")
                                ParseAndQueueDAQParameterPacket(btDataReceiveBuffer) ' Commg from ReadDAQDataThread

                            Else
                                ShowDebugMessagesLVL1("(3) ParseCheckAndQueueRawDAQDataPacketThread: Enqueue")
                                ParseAndQueueDAQParameterPacket(btDataReceiveBuffer) ' Commg from ReadDAQDataThread

                            End If

                        Else
                            ' Error packets are reported through ErrorDelegate from this worker
                            ' thread.
                            ShowDebugMessagesLVL1("(3) ParseCheckAndQueueRawDAQDataPacketThread: Received error packet: " & BitConverter.ToString(btDataReceiveBuffer.DataBlock, 0))

                            '//-------------------- Otherwise errors
                            CallErrorDelegate(eErrorPacketCode)
                        End If
                        iParseCheckAndQueueRawDAQDataPacketThreadCnt += 1

                        Thread.Sleep(0)
                    End If
                End If
            Loop
            ShowDebugMessagesLVL1("(3) ParseCheckAndQueueRawDAQDataPacketThread stopped Thread: " & System.Threading.Thread.CurrentThread.Name)
            bParseCheckAndQueueRawDAQDataPacketThreadRunning = False
        End Sub

        ''' <summary>
        ''' Structure to store DAQ packet information in XCP DAQ mode.
        ''' </summary>
        ''' <remarks></remarks>
        <EditorBrowsable(EditorBrowsableState.Always)>
        Public Structure StructXCPDAQData
            Public DAQList As Integer
            Public ODTList As Integer
            Public BlockNumber As UInt64
            Public PacketCounter As Integer
            Public TimeStamp As UInt32
            Public DAQData As Byte()
        End Structure

        ''' <summary>
        ''' Private parse - and queue DAQParameterPacket function - depends on the IDType
        ''' </summary>
        ''' <param name="btDataReceiveBuffer">Byte Array with the raw data.</param>
        ''' <remarks></remarks>
        Private Sub ParseAndQueueDAQParameterPacket(ByVal btDataReceiveBuffer As ControlBoxXCP.StructBlockData)
            Dim iPID As Integer
            Dim iDAQList As Integer

            iPID = 0
            iDAQList = 0
            Dim btDAQData As Byte() = {}
            Dim bIsFirstODTEntry As Boolean = False
            Dim iSizeOfValue As Integer = 0
            Dim iTicValue As UInt32 = 0

            Select Case Me.IdentificationFieldType
                Case EnumIdentificationFieldType.ABSOLUTE_ODT_NUMBER
                    ' In absolute mode the first byte is a PID that is unique across all DAQ
                    ' lists. ODTDAQAssignment, filled in SetupDAQ, maps it back to its DAQ list,
                    ' and packets with unknown PIDs are dropped.
                    iPID = btDataReceiveBuffer.DataBlock(0)
                    If Not ODTDAQAssignment.ContainsKey(iPID) Then
                        Exit Sub
                    End If
                    iDAQList = ODTDAQAssignment(iPID)
                    If DAQFirstPID.ContainsKey(iDAQList) Then
                        ' Only the packet whose PID equals the list's first PID carries a
                        ' timestamp.
                        bIsFirstODTEntry = (iPID = DAQFirstPID(iDAQList))
                        ' DAQODTList numbers the ODTs of each list from 0, so the PID becomes
                        ' relative to the list's first PID.
                        iPID -= DAQFirstPID(iDAQList)
                    End If

                Case EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_BYTE
                    iPID = btDataReceiveBuffer.DataBlock(0)
                    iDAQList = btDataReceiveBuffer.DataBlock(1)
                    ' Relative modes number ODTs from 0 within each list, so ODT 0 is the one
                    ' carrying the timestamp.
                    bIsFirstODTEntry = (iPID = 0)

                Case EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD
                    iPID = btDataReceiveBuffer.DataBlock(0)
                    ' The DAQ list number is little-endian. Example: bytes 01 at position 1 and 02
                    ' at position 2 give 0x0201 = 513. The aligned variant below skips the filler
                    ' byte at position 1.
                    iDAQList = (CInt(btDataReceiveBuffer.DataBlock(2)) << 8) + btDataReceiveBuffer.DataBlock(1)
                    bIsFirstODTEntry = (iPID = 0)

                Case EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD_ALIGNED
                    iPID = btDataReceiveBuffer.DataBlock(0)
                    iDAQList = (CInt(btDataReceiveBuffer.DataBlock(3)) << 8) + btDataReceiveBuffer.DataBlock(2)
                    bIsFirstODTEntry = (iPID = 0)

                Case Else
                    Exit Sub
            End Select

            '//! Get the value
            If bIsFirstODTEntry AndAlso Me.TimeStampSupported Then

                ' The timestamp follows directly after the identification field. If the packet is
                ' too short to hold it, the read throws and the packet is dropped.
                iSizeOfValue = CInt(Me.TimeStampSize) ' the timestamp value differs depending on its size: 1, 2 or 4 bytes
                Try
                    Select Case TimeStampSize
                        Case EnumTimeStampSize.ONE_BYTE
                            iTicValue = CUInt(btDataReceiveBuffer.DataBlock(iPIDDAQLength))
                        Case EnumTimeStampSize.TWO_BYTES
                            iTicValue = BitConverter.ToUInt16(btDataReceiveBuffer.DataBlock, iPIDDAQLength)
                        Case EnumTimeStampSize.FOUR_BYTES
                            iTicValue = BitConverter.ToUInt32(btDataReceiveBuffer.DataBlock, iPIDDAQLength)
                    End Select

                Catch ex As Exception
                    Debug.Print(ex.Message)
                    Exit Sub
                End Try
            End If
            ' Timestamped packets replace the list's last tick value, and the other ODTs of the
            ' same list reuse that value. A list with no stored value has its packets dropped.
            If bIsFirstODTEntry AndAlso iTicValue >= 0 Then
                If Me.DAQListTimeStamp.ContainsKey(iDAQList) Then
                    Me.DAQListTimeStamp.Remove(iDAQList)
                End If
                If Not Me.DAQListTimeStamp.ContainsKey(iDAQList) Then
                    Me.DAQListTimeStamp.Add(iDAQList, iTicValue)
                End If
            Else
                ' Only if some data received
                If Me.DAQListTimeStamp.ContainsKey(iDAQList) Then
                    iTicValue = Me.DAQListTimeStamp(iDAQList)
                Else
                    Exit Sub
                End If
            End If

            '//! Extract the data
            ReDim btDAQData(btDataReceiveBuffer.DataBlock.Length - 1 - PIDDAQLength - iSizeOfValue)

            Dim oXCPDAQData As New StructXCPDAQData
            oXCPDAQData.DAQList = iDAQList
            ' The parameter parse thread uses this value as the ODT key into DAQODTList(iDAQList).
            oXCPDAQData.ODTList = iPID 'iODTListNumber
            oXCPDAQData.BlockNumber = btDataReceiveBuffer.BlockNr
            oXCPDAQData.PacketCounter = btDataReceiveBuffer.PacketCounter
            oXCPDAQData.TimeStamp = iTicValue
            ' The payload is everything after the identification field and timestamp. Example: a
            ' 1-byte absolute PID, a TWO_BYTES timestamp and a 10-byte block give 7 data bytes,
            ' copied from index 3.
            Array.Copy(btDataReceiveBuffer.DataBlock, iPIDDAQLength + iSizeOfValue, btDAQData, 0, btDataReceiveBuffer.DataBlock.Length - iPIDDAQLength - iSizeOfValue)

            oXCPDAQData.DAQData = btDAQData
            If iTicValue >= 0 Then
                Monitor.Enter(oPadLockPreParsedXCPDAQParameterQueue_4)
                PreParsedXCPDAQParameterQueue.Enqueue(oXCPDAQData)
                Monitor.Exit(oPadLockPreParsedXCPDAQParameterQueue_4)
                ShowDebugMessagesLVL1(vbCrLf & "ParseAndQueueDAQParameterPacket: XCPDAQParameterQueue enqueue - Queue Elements: " & PreParsedXCPDAQParameterQueue.Count & vbCrLf)
            End If

        End Sub

        Friend ReadOnly Property RequiredDAQLists As Integer
            Get
                ' This is 0 until planning has filled DAQODTList.
                Return Me.DAQODTList.Count
            End Get
        End Property

        Default Friend ReadOnly Property RequiredODTLists(ByVal iDAQList As Integer) As Integer
            Get
                If Me.DAQODTList.ContainsKey(iDAQList) Then
                    Return Me.DAQODTList(iDAQList).Count
                End If
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' Get the number of ODT entries (variables) for a given ODT list inforation.
        ''' </summary>
        ''' <param name="iDAQList">ODT DAQ list.</param>
        ''' <param name="iODTList">ODT List of the DAQ list.</param>
        ''' <returns>Number of ODT Entries.</returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property RequiredODTEntries(ByVal iDAQList As Integer, ByVal iODTList As Integer) As Integer
            Get
                If Me.DAQODTList.ContainsKey(iDAQList) Then
                    If Me.DAQODTList(iDAQList).ContainsKey(iODTList) Then
                        Return Me.DAQODTList(iDAQList)(iODTList).Count
                    End If
                End If
                Return 0
            End Get
        End Property

        Friend ReadOnly Property ODTEntryParameter(ByVal iDAQList As Integer, ByVal iODTList As Integer, ByVal iODTEntry As Integer) As SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))
            Get
                If Me.DAQODTList.ContainsKey(iDAQList) Then
                    If Me.DAQODTList(iDAQList).ContainsKey(iODTList) Then
                        If Me.DAQODTList(iDAQList)(iODTList).ContainsKey(iODTEntry) Then
                            If Me.DAQODTList(iDAQList)(iODTList)(iODTEntry).Count = 1 Then
                                Return Me.DAQODTList(iDAQList)(iODTList)(iODTEntry)
                            ElseIf Me.DAQODTList(iDAQList)(iODTList)(iODTEntry).Count > 1 Then
                                Return Me.DAQODTList(iDAQList)(iODTList)(iODTEntry)
                            End If
                        End If
                    End If
                End If
                ' Missing indexes yield an empty list, so a For Each over the result does nothing.
                Return New SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))
            End Get
        End Property

        Private ReadOnly Property TimeStampSupported As Boolean
            Get
                Return Me.SGetDAQProcessorInfo.DAQProperties.Timestamp_SUPPORTED
            End Get
        End Property

        Private ReadOnly Property TimeStampUnit As EnumTimeStampUnit
            Get
                Return SGetDAQResolutionInfo.TimeStampMode.Unit
            End Get
        End Property

        Private ReadOnly Property TimeStampSize As EnumTimeStampSize
            Get
                If SGetDAQProcessorInfo.DAQProperties.Timestamp_SUPPORTED Then
                    Return SGetDAQResolutionInfo.TimeStampMode.Size
                Else
                    Return EnumTimeStampSize.NO_TIMESTAMP
                End If

            End Get
        End Property

        Private ReadOnly Property TimeStampFixed As Boolean ' Not needed
            Get
                Return SGetDAQResolutionInfo.TimeStampMode.TimeStampFixed
            End Get
        End Property

        Private ReadOnly Property TimeStampTicksPerUnit As Integer
            Get
                Return SGetDAQResolutionInfo.TimeStampTicks
            End Get
        End Property

        Private ReadOnly Property ODT_Granularity As Integer
            Get
                Return SGetDAQResolutionInfo.GranularityODTEntrySize_DAQ
            End Get
        End Property

        Private ReadOnly Property ODT_Entry_Size As Integer
            Get
                Return SGetDAQResolutionInfo.MaxODTEntrySize_DAQ
            End Get
        End Property

        Private ReadOnly Property Max_DAQ_Lists As Integer
            Get
                Return SGetDAQProcessorInfo.Max_DAQLists
            End Get
        End Property

        Private ReadOnly Property Min_DAQ As Integer
            Get
                Return SGetDAQProcessorInfo.Min_DAQ
            End Get
        End Property

        ''' <summary>
        ''' Calculate the timestamp factor to synchronize the timestamp of the ControlBox to the 
        ''' measurement software.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CalcTimeStampFactor()
            '// Calc timestamp factor

            'Symbolic Name                                    Resolution [ns]
            'DAQ_TIMESTAMP_UNIT_1S (0)                        1 s
            'DAQ_TIMESTAMP_UNIT_100MS(1)                      100 ms
            'DAQ_TIMESTAMP_UNIT_10MS (2)                      10 ms
            'DAQ_TIMESTAMP_UNIT_1MS (3)                       1 ms
            'DAQ_TIMESTAMP_UNIT_100US (4)                     100 us
            'DAQ_TIMESTAMP_UNIT_10US (5)                     10 us
            'DAQ_TIMESTAMP_UNIT_1US (6)                      1 us
            'DAQ_TIMESTAMP_UNIT_100NS (7)                    100 ns
            'DAQ_TIMESTAMP_UNIT_10NS (8)                     10 ns
            'DAQ_TIMESTAMP_UNIT_1NS (9)                      1 ns 

            Dim dUnitValue As Double = 1

            Select Case Me.TimeStampUnit
                Case EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_1S
                    dUnitValue = 1000
                Case EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_100MS
                    dUnitValue = 100
                Case EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_10MS
                    dUnitValue = 10
                Case EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_1MS
                    dUnitValue = 1
                Case EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_100US
                    dUnitValue = 1.0 / (10.0 ^ 1)
                Case EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_10US
                    dUnitValue = 1.0 / (10.0 ^ 2)
                Case EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_1US
                    dUnitValue = 1.0 / (10.0 ^ 3)
                Case EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_100NS
                    dUnitValue = 1.0 / (10.0 ^ 4)
                Case EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_10NS
                    dUnitValue = 1.0 / (10.0 ^ 5)
                Case EnumTimeStampUnit.DAQ_TIMESTAMP_UNIT_1NS
                    dUnitValue = 1.0 / (10.0 ^ 6)
                Case Else
                    dUnitValue = 1

            End Select
            ' The factor is milliseconds per tick: ticks per unit times the unit in milliseconds.
            ' Example: DAQ_TIMESTAMP_UNIT_10US with 5 ticks per unit gives 5 * 0.01 = 0.05 ms per
            ' tick. An unknown unit is treated as 1 ms.
            Me.TimeStampFactor = CDbl(Me.TimeStampTicksPerUnit) * dUnitValue
        End Sub

        ''' <summary>
        ''' Calculate the size of the timestamp and the id, to synchronize the DAQ data.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CalcPIDLength()
            ' This is the number of identification bytes before the timestamp. WORD_ALIGNED
            ' includes one filler byte, and unknown types use 2.
            Select Case Me.IdentificationFieldType
                Case EnumIdentificationFieldType.ABSOLUTE_ODT_NUMBER
                    Me.PIDDAQLength = 1
                Case EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_BYTE
                    Me.PIDDAQLength = 2
                Case EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD
                    Me.PIDDAQLength = 3
                Case EnumIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD_ALIGNED ' // Includes one byte filler
                    Me.PIDDAQLength = 4
                Case Else
                    Me.PIDDAQLength = 2
            End Select
        End Sub

        ''' <summary>
        ''' Calculate the relative maxium size of the time stamp.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CalcMaxTimeStampSize()
            ' This is the largest tick value before the counter wraps, used in the wrap handling
            ' of the parameter parse thread. NO_TIMESTAMP falls back to the two-byte limit.
            Dim iMaxTimeStampSize As UInt32 = 0
            Select Case Me.TimeStampSize
                Case EnumTimeStampSize.ONE_BYTE
                    iMaxTimeStampSize = Byte.MaxValue
                Case EnumTimeStampSize.TWO_BYTES
                    iMaxTimeStampSize = UInt16.MaxValue
                Case EnumTimeStampSize.FOUR_BYTES
                    iMaxTimeStampSize = UInt32.MaxValue
                Case Else
                    iMaxTimeStampSize = UInt16.MaxValue
            End Select
            Me.MaxTimeStampSize = iMaxTimeStampSize

        End Sub

        Private Sub ShowDebugMessagesLVL1(ByVal strMessage As String)
        End Sub

        Private Sub ShowDebugMessagesLVL2(ByVal strMessage As String)
        End Sub

        ''' <summary>
        ''' Structures to store the odt data entry.
        ''' </summary>
        ''' <remarks></remarks>
        <EditorBrowsable(EditorBrowsableState.Always)>
        Public Structure StructXCPDAQODTEntryData
            Implements IComparable, IComparer
            ''' <summary>
            ''' When used as a SortedList key, order and equality come only from BaseAddress and
            ''' then Size.
            ''' </summary>
            Public DAQList As Integer
            Public ODTList As Integer
            Public ODTEntry As Integer
            Public BaseAddress As Integer
            Public Size As Integer
            Public ODTEntryOffset As Integer
            Public FirstPID As Integer
            Public ReadOnly Property AbsolutePID As Integer
                Get
                    ' Example: FirstPID 4 and ODTList 2 give absolute PID 6.
                    Return Me.FirstPID + Me.ODTList
                End Get
            End Property
            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
                Dim objProp1 As StructXCPDAQODTEntryData = CType(x, StructXCPDAQODTEntryData)
                Dim objProp2 As StructXCPDAQODTEntryData = CType(y, StructXCPDAQODTEntryData)

                Dim iReturnValue As Integer = 0
                If objProp1.BaseAddress > objProp2.BaseAddress Then
                    iReturnValue = 1
                ElseIf objProp1.BaseAddress < objProp2.BaseAddress Then
                    iReturnValue = -1
                Else
                    If objProp1.Size > objProp2.Size Then
                        iReturnValue = 1
                    ElseIf objProp1.Size < objProp2.Size Then
                        iReturnValue = -1
                    Else
                        iReturnValue = 0
                    End If
                End If
                Return iReturnValue
            End Function

            Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
                Return Compare(Me, obj)
            End Function
        End Structure

        ''' <summary>
        ''' Structure to store all the information about the drivetest parameters.
        ''' </summary>
        ''' <remarks></remarks>
        <EditorBrowsable(EditorBrowsableState.Always)>
        Public Structure StructDriveTestParameterValues
            Public Parameter As IXCPDAQMeasurement
            Public TimeStamp As UInt64
            Public Time As Double
            Public ReadOnly Property TimeInSec As Double
                Get
                    ' Time holds milliseconds.
                    Return Me.Time / 1000
                End Get
            End Property
            Public YValue As Double
        End Structure

        ''' <summary>
        ''' This is the initial capacity of each queue, not a limit.
        ''' </summary>
        Private Const C_MAX_QUEUE_CAPACITY As Integer = 1024

        ''' <summary>
        ''' Timeout in ms for waiting before some locks and queue are rechecked.
        ''' </summary>
        ''' <remarks></remarks>
        Private Const C_THREAD_WAITING_SLEEP_TIME As Integer = 10
        ''' <summary>
        ''' Timeout in ms for idle before the data is rechecked
        ''' </summary>
        ''' <remarks></remarks>
        Private Const C_THREAD_RUNNING_SLEEP_TIME As Integer = 0 '// 25: High CPU workload

        ''' <summary>
        ''' Parses the pre-parsed DAQ parameter packets into measurement values and hands them to the caller.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ParseXCPDAQParameterDataQueueThread()

            Dim bParseThreadWaiting As Boolean = False
            ' This running tick count is local to the thread and starts at 0 each time the thread
            ' starts. The first difference is taken against oTimeStamp, which StartDAQ sets to the
            ' clock read before the lists start, so times count from that clock reading.
            Dim ulBaseTimeStamp As UInt64 = 0
            bParseXCPDAQParameterDataQueueThreadRunning = True
            ' The loop ends when both parser exit flags are set, or when stopping and the queue
            ' was found empty.
            Do While Not (bExitParserThreadsImmediadely And bExitParserThread) And
                     Not (bExitParserThread And bParseThreadWaiting)

                '// CPU usage sleep
                If PreParsedXCPDAQParameterQueue.Count = 0 Then
                    bParseThreadWaiting = True
                    Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)
                Else
                    bParseThreadWaiting = False

                    Dim oXCPDAQParameterPacket As StructXCPDAQData
                    ' Count is read again under the lock before the dequeue.
                    Monitor.Enter(oPadLockPreParsedXCPDAQParameterQueue_4)
                    If PreParsedXCPDAQParameterQueue.Count > 0 Then
                        oXCPDAQParameterPacket = PreParsedXCPDAQParameterQueue.Dequeue()
                        Monitor.Exit(oPadLockPreParsedXCPDAQParameterQueue_4)
                    Else
                        Monitor.Exit(oPadLockPreParsedXCPDAQParameterQueue_4)
                        Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)
                        Continue Do
                    End If

                    iParseXCPDAQParameterDataQueueThreadCnt += 1

                    '//-------------------- Extract the packet in its parts
                    Dim iDAQList As Integer = oXCPDAQParameterPacket.DAQList
                    Dim iODTList As Integer = oXCPDAQParameterPacket.ODTList
                    Dim iTicValue As UInt32 = oXCPDAQParameterPacket.TimeStamp
                    Dim iBlockNumber As UInt64 = oXCPDAQParameterPacket.BlockNumber
                    Dim iPacketCounter As Integer = oXCPDAQParameterPacket.PacketCounter
                    Dim btDAQData As Byte() = oXCPDAQParameterPacket.DAQData


                    '//-------------------- Add time measurement
                    If DAQODTList.ContainsKey(iDAQList) Then
                        If DAQODTList(iDAQList).ContainsKey(iODTList) Then

                            ' With bSingleThread True, every packet is accepted in queue order.
                            ' Otherwise a packet is used only if its block number is not older
                            ' than the last accepted one and its packet counter is not lower. Any
                            ' other packet is dropped after a short sleep.
                            Dim bUseBecauseHigherGreaterBlockNumber As Boolean = Me.bSingleThread OrElse ((iBlockNumber >= Me.oTimeStamp.BlockNumber) AndAlso Not (iPacketCounter < Me.oTimeStamp.PacketNumber))

                            If bUseBecauseHigherGreaterBlockNumber Then
                                If iTicValue < Me.oTimeStamp.TimeStamp Then
                                    ' The tick counter wrapped since the previous packet. Example
                                    ' with TWO_BYTES: MaxTimeStampSize 65535, previous tick 65000
                                    ' and new tick 200 add 535 + 200 = 735 ticks. ulBaseTimeStamp
                                    ' keeps growing across wraps, so reported times do not go
                                    ' backwards as long as each gap is shorter than one counter
                                    ' period.
                                    ulBaseTimeStamp += (Me.MaxTimeStampSize - Me.oTimeStamp.TimeStamp) + iTicValue
                                ElseIf iTicValue > Me.oTimeStamp.TimeStamp Then
                                    ' Equal tick values add nothing, so packets with the same tick
                                    ' share the same time.
                                    ulBaseTimeStamp += iTicValue - Me.oTimeStamp.TimeStamp
                                End If

                                If bUseBecauseHigherGreaterBlockNumber Then
                                    Me.oTimeStamp = New StructTimeStamp
                                    Me.oTimeStamp.TimeStamp = iTicValue
                                    Me.oTimeStamp.BlockNumber = iBlockNumber
                                    Me.oTimeStamp.PacketNumber = iPacketCounter
                                End If
                            Else
                                ShowDebugMessagesLVL1(vbCrLf & "(4) ParseXCPDAQParameterDataQueueThread: packet not handled for now!!!" & vbCrLf)
                                Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME)
                                Continue Do
                            End If

                            Dim dTime As Decimal = -1
                            Try
                                ' Accumulated ticks times TimeStampFactor gives milliseconds.
                                ' Example: a factor of 0.05 and 20000 ticks give 1000 ms, which
                                ' TimeInSec reports as 1.0. If the Decimal conversion overflows,
                                ' the time is reported as -1.
                                dTime = CDec(ulBaseTimeStamp * Me.TimeStampFactor) ' * 1000 - > [ms]
                            Catch ex As Exception
                                dTime = -1
                            End Try


                            ' All entries of the ODT are decoded from this one packet, in
                            ' ascending entry number order.
                            For Each oHT1 As KeyValuePair(Of Integer, SortedList(Of StructXCPDAQODTEntryData, List(Of IXCPDAQMeasurement))) In Me.DAQODTList(iDAQList)(iODTList)
                                If oHT1.Value.Count >= 1 Then

                                    Dim iODTEntry As Integer = oHT1.Key
                                    Dim oDAQMeasurements As StructXCPDAQODTEntryData = oHT1.Value.Keys(0)
                                    Dim odaqData As List(Of IXCPDAQMeasurement) = oHT1.Value.Values(0)

                                    ' Every measurement sharing this memory area is reported with
                                    ' the same time. Each one is decoded from its own byte index,
                                    ' size and mask.
                                    For Each oMeasurement As IXCPDAQMeasurement In odaqData ' Each measurement with the same memory area
                                        Dim oStructDriveTestParameterValues As New StructDriveTestParameterValues
                                        oStructDriveTestParameterValues.Parameter = oMeasurement
                                        oStructDriveTestParameterValues.TimeStamp = ulBaseTimeStamp
                                        oStructDriveTestParameterValues.Time = CDbl(dTime)

                                        Dim bIsSigned As Boolean = oMeasurement.IXCPDAQParameter.Signed

                                        Dim iODTEntryNumber As Integer = oMeasurement.ODTEntryNumber
                                        Dim iODTEntryByteIndex As Integer = oMeasurement.ODTEntryByteIndex

                                        Dim iSize As Integer = oMeasurement.IXCPDAQParameter.UsedBytes
                                        Dim BitMask As String = oMeasurement.IXCPDAQParameter.BitMask
                                        Dim iBitOffset As Integer = oMeasurement.IXCPDAQParameter.BitOffset

                                        ' Little Endian: LSB first
                                        Dim iSiVal As Long = 0
                                        Dim iUNSiVal As ULong = 0

                                        ' This is the offset inside the payload: the entry's start
                                        ' within its ODT plus the measurement's byte position
                                        ' inside that entry. The identification field and
                                        ' timestamp were already stripped in
                                        ' ParseAndQueueDAQParameterPacket, so offset 0 is the
                                        ' first data byte, even in the timestamped first ODT.
                                        Dim ODTEntryOffset As Integer = oDAQMeasurements.ODTEntryOffset + iODTEntryByteIndex
                                        ' A value that would read past the end of a short payload
                                        ' is skipped without raising and without a callback.
                                        If ODTEntryOffset + iSize <= btDAQData.Length Then
                                            If bIsSigned Then
                                                Select Case iSize
                                                    Case 1
                                                        ' The raw value is masked with the hex BitMask and
                                                        ' then shifted right by BitOffset. Example: byte B4
                                                        ' with mask "F0" and offset 4 gives B0 >> 4 = 0B,
                                                        ' i.e. 11.
                                                        iSiVal = (CInt(btDAQData(ODTEntryOffset)) And CInt(Val("&H" & BitMask))) >> iBitOffset
                                                    Case 2
                                                        ' BitConverter reads in the machine's byte order,
                                                        ' which is little-endian on the x86 and x64 targets
                                                        ' of .NET Framework, matching the LSB-first layout
                                                        ' noted above.
                                                        iSiVal = (BitConverter.ToInt16(btDAQData, ODTEntryOffset) And CInt(Val("&H" & BitMask))) >> iBitOffset ' The masking is not correct, because it depends om ENDIAN and disables the bits with 0 in the BitMask
                                                    Case 4
                                                        iSiVal = (BitConverter.ToInt32(btDAQData, ODTEntryOffset) And CInt(Val("&H" & BitMask))) >> iBitOffset ' The masking is not correct, because it depends om ENDIAN and disables the bits with 0 in the BitMask
                                                    Case 8
                                                        iSiVal = (BitConverter.ToInt64(btDAQData, ODTEntryOffset) And CLng(Val("&H" & BitMask))) >> iBitOffset ' The masking is not correct, because it depends om ENDIAN and disables the bits with 0 in the BitMask
                                                    ' Only sizes of 1, 2, 4 and 8 bytes are decoded. Any
                                                    ' other UsedBytes skips this measurement and
                                                    ' continues with the next one.
                                                    Case Else
                                                        iSiVal = 0
                                                        Continue For
                                                End Select
                                                oStructDriveTestParameterValues.YValue = CDbl(oMeasurement.IXCPDAQParameter.Calculate(iSiVal))


                                            Else ' unsigned
                                                Select Case iSize
                                                    Case 1
                                                        iUNSiVal = CInt(btDAQData(ODTEntryOffset) And CInt(Val("&H" & BitMask))) >> iBitOffset
                                                    Case 2
                                                        iUNSiVal = (BitConverter.ToUInt16(btDAQData, ODTEntryOffset) And CInt(Val("&H" & BitMask))) >> iBitOffset
                                                    Case 4
                                                        iUNSiVal = (BitConverter.ToUInt32(btDAQData, ODTEntryOffset) And CInt(Val("&H" & BitMask))) >> iBitOffset
                                                    Case 8
                                                        iUNSiVal = BitConverter.ToUInt64(btDAQData, ODTEntryOffset) And CULng("&H" & BitMask) >> iBitOffset ' Warning: operation between CInt and CULng might fail for 64 bit
                                                    Case Else
                                                        iUNSiVal = 0
                                                        Continue For
                                                End Select
                                                oStructDriveTestParameterValues.YValue = CDbl(oMeasurement.IXCPDAQParameter.Calculate(iUNSiVal))
                                            End If

                                            ShowDebugMessagesLVL2("        ---->   XCPDAQ DATA QUEUE parsed: " & oStructDriveTestParameterValues.Parameter.IXCPDAQParameter.ParameterName & " " & iUNSiVal)

                                            CallEnqueueDTMeasurementDelegate(oStructDriveTestParameterValues) ' Enqueue the measurement value

                                        End If ' Offset + Entrylength  > 

                                    Next oMeasurement
                                End If
                            Next
                        End If
                    End If

                    Thread.Sleep(C_THREAD_RUNNING_SLEEP_TIME)
                End If
            Loop

            ShowDebugMessagesLVL1("(4) ParseXCPDAQParameterDataQueueThread stopped  - Thread: " & System.Threading.Thread.CurrentThread.Name)
            bParseXCPDAQParameterDataQueueThreadRunning = False
        End Sub

    End Class
End Namespace
