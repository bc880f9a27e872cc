namespace GarroVik.Communication.DAQ.XCP;

using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Threading;
using static GarroVik.Communication.Base.CB.ControlBoxXCP.StructGetDAQResolutionInfo;
using static GarroVik.Communication.DAQ.XCP.XCPDAQ;

/// <summary>Represents the XCPDAQ.</summary>
/// <datecreated>4/4/2016</datecreated>
[EditorBrowsable(state: EditorBrowsableState.Always)]
public class XCPDAQ
{
    //USED 15.11.2018 
    /// <summary>Lookup table to assign the measurement parameters to a DAQ.ODT entry.<br /><b>Key: DAQList Index</b> <br /><b>Key: ODTList number</b> <br /><b>Key: ODTEntry number</b> <br /><b>Key: StructODTEntry : </b> ODTEntry structure data<br /><b>Value: IXCPDAQMeasurement : </b>ODTEntry assigned measurements</summary>
    private SortedList<int, SortedList<int, SortedList<int, SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>>>>> dicDAQODTList = new();

    //15.11.2018
    /// <summary>Lookup table that stores the DAQ time interval to EventChannel assignment.<br /><b>Key: DAQ time interval </b> <br /><b>Value: EventChannel number</b></summary>
    private Dictionary<EDAQTimeInterval, int> htDAQIndex2EventNumber = new();

    //USED 15.11.2018 
    /// <summary>Lookup table that stores the DAQ to timing configuration assignment.<br /><b>Key: DAQ Index</b> <br /><b>Value: TimeInterval of a Measurement</b></summary>
    private Dictionary<int, EDAQTimeInterval> htDAQIndex2TimeInterval = new();

    //15.11.2018
    /// <summary>Lookup table to map ODT to DAQ.<br />Use it to map the incomming IDT_PID data to a propper MeasurementOffset</summary>
    private Dictionary<int, int> dicODTDAQAssignment;

    //15.11.2018
    /// <summary>Lookup table for the assiciated PID's for the first ODT of an ODT List</summary>
    private Dictionary<int, int> dicDAQFirstPID;

    //15.11.2018
    /// <summary>Lookup table for the initial TimeStamp at measurement respectively transmission start (is required to realize relative time measurements)</summary>
    private Dictionary<int, uint> dicDAQListTimeStamp;

    /// <summary>Occures on XCPPacket error.</summary>
    private dXCPPacketErrorDelegate oXCPPacketErrorDelegate;

    /// <summary>Occures on commnunication timeout event.</summary>
    private dTimeoutDelegate oTimeoutDelegate;

    /// <summary>Occures on received (incomming packet ~ PID = 0xFF and optional module error pid.) error data.</summary>
    private dErrorDelegate oErrorDelegate;

    /// <summary>Occures on data parse with complettion / delegate to be provided by calling instance.</summary>
    private dEnqueueDTMeasurementDelegate oEnqueueDTMeasurementDelegate;

    /// <summary>
    /// Receives one decoded value per measurement for every handled packet; it is called on the
    /// parameter parse thread started by StartDAQ, not on the thread that started the measurement.
    /// </summary>
    public delegate void dEnqueueDTMeasurementDelegate(StructDriveTestParameterValues oDTMeasurementParameterValue);

    /// <summary>Representation of an unknown XCP | On| Unitelligent UART Control Box.</summary>
    private GarroVik.Communication.UART.Base.UnknownXCPOnUARTControlbox oXCPDAQDevice;

    /// <summary>XCP error delegate.</summary>
    public delegate void dErrorDelegate(GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode oErrorPacketCode);

    /// <summary>XCP packet delegate.</summary>
    public delegate void dXCPPacketErrorDelegate();

    /// <summary>Communication timeout delegate.</summary>
    public delegate void dTimeoutDelegate();

    //15.11.2018
    /// <summary>Measurement asembly <br /><b>Key: measurement Name </b><br /><b>Value: Measurement description</b></summary>
    private Dictionary<string, IXCPDAQMeasurement> dicDriveTestMeasurementDAQ;

    /// <summary>
    /// Passed lazily as the source name of every log line this class writes.
    /// </summary>
    private static string C_DEBUG_NAME = "XCPDAQ";

    //03.12.2018
    /// <summary>Initial capacity of the software queues.</summary>
    private const int C_MAX_QUEUE_CAPACITY = 1024;

    /// <summary>
    /// Milliseconds a worker sleeps when its queue is empty; StopAllDAQ also uses the same value as
    /// its maximum number of STOP_ALL attempts.
    /// </summary>
    private const int C_THREAD_WAITING_SLEEP_TIME = 10;
    /// <summary>
    /// A sleep of 0 only yields the rest of the time slice, so the workers give other threads a
    /// chance to run between items without adding delay.
    /// </summary>
    private const int C_THREAD_RUNNING_SLEEP_TIME = 0;

    /// <summary>
    /// The reader loop ends as soon as this flag and bExitReadDataThreadImmediadely are both set;
    /// StopThreads sets both together and StartDAQ clears this one.
    /// </summary>
    private bool bExitReadDataThread;
    private bool bExitReadDataThreadImmediadely;

    /// <summary>
    /// Each parser loop ends when this flag and bExitParserThreadsImmediadely are both set, or when
    /// this flag is set and the previous pass found its queue empty.
    /// </summary>
    private bool bExitParserThread;
    private bool bExitParserThreadsImmediadely;

    /// <summary>
    /// Count of read timeouts after which the reader loop ends once an exit was requested while
    /// bNothingReadYet is still set.
    /// </summary>
    private int iExitReadDataThreadSerialBufferEmptyTimeouts = 12;

    private const int C_THREAD_READ_RUNNING_SLEEP_TIME = 0;

    /// <summary>
    /// Holds the ReadDAQAllDataThread instance; StartDAQ creates it and the abort paths set it back
    /// to null.
    /// </summary>
    private Thread oReadBlockedRawDataThread;
    /// <summary>
    /// Serialises the STOP_ALL commands that StopAllDAQ sends to the device.
    /// </summary>
    private object oPadLockXCPCommunication_1 = new();

    //03.12.2018
    /// <summary>Software Queue of all complete raw data, PID + measurementdaa + PID(optional),read by DAQ XCP UART. It is filled within the ReadDataThread</summary>
    private Queue<GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData[]> oBlockedXCPDAQRawDataPacketsQueue = new(C_MAX_QUEUE_CAPACITY);
    /// <summary>
    /// Guards the queue of packet batches between EnqueueBlockedRawDataPackets and
    /// ParseBlockedRawDAQDataPacketThread.
    /// </summary>
    private object oPadLockBlockedXCPDAQRawDataPacketsQueue_2 = new();

    /// <summary>Serial read buffer size used while DAQ measurements are running.</summary>
    public const int C_COM_READBUFFERSIZE = 20480;

    /// <summary>Serial read buffer size before the DAQ settings were applied.</summary>
    private int iReadBufferSizeOld = 4096;

    /// <summary>Software Queue of single raw data packets, read by DAQ XCP UART.</summary>
    private Queue<GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData> oXCPDAQRawDataPacketQueue = new(C_MAX_QUEUE_CAPACITY);
    /// <summary>
    /// Guards the single-packet queue; the reader holds it for a whole batch, so the checker thread
    /// only dequeues between batches and never sees a batch half queued.
    /// </summary>
    private object oPadLockXCPDAQRawDataPacketQueue_3 = new();

    /// <summary>Amount of xcp daq raw data threads</summary>
    private int iReadDAQDataThreadCnt;

    /// <summary>Flags that the xcp daq raw data thread is running</summary>
    private bool bReadDataThreadRunning;

    // 25 * 100 Timeouts = communication problem - datarate too high, try again with different datarate
    /// <summary>Amount of allowed ReadDataAll timeouts</summary>
    private const int C_MAX_ALLOWED_DAQDATAREAD_TIMEOUTS = 25;

    // 25 packets = communication problem - datarate too high, try again with different datarate
    /// <summary>Amount of allowed malformed XCPPackets</summary>
    private const int C_MAX_ALLOWED_MALFORMED_XCPPACKETS = 25;

    /// <summary>
    /// Number of identification bytes at the start of each DAQ packet, set by CalcPIDLength; it is
    /// also the offset at which the timestamp of a first-ODT packet begins.
    /// </summary>
    private int iPIDDAQLength = 1;

    //03.12.2018
    /// <summary>Amount of xcp daq blocked raw data parse threads</summary>
    private const int C_NUMBER_OF_BLOCKEDDAQDATA_PARSE_THREADS = 1;

    /// <summary>Software Queue of all complete raw data, read by DAQ XCP UART. It is filled within the ParseBlockedRawDAQDataThreads</summary>
    private List<Thread> lstParseBlockedRawDataThread;

    /// <summary>Flags that the XCP daq parse blocked raw data thread is running</summary>
    private bool bParseBlockedRawDataThreadRunning;

    //03.12.2018
    /// <summary>Amount of xcp daq parsing check and queue raw data parse threads</summary>
    private const int C_NUMBER_OF_PARSECHECKQUEUE_RAWDAQDATA_PARSE_THREADS = 1;

    /// <summary>List of parse thread to check raw data packets and queue in parameter packets.</summary>
    private List<Thread> lstParseCheckAndQueueRawDAQDataPacketThread;

    /// <summary>Amount of ParseCheckAndQueueRawDAQDataPacketThread runs since start data read.</summary>
    private int iParseCheckAndQueueRawDAQDataPacketThreadCnt;

    /// <summary>Flags that the XCP daq parse blocked raw data thread is running</summary>
    private bool bParseCheckAndQueueRawDAQDataPacketThreadRunning;

    //03.12.2018
    /// <summary>TimeStamp factor with respect to DAQTimeStampUnit</summary>
    private double dTimeStampFactor;

    /// <summary>Maximum TimeStamp value with respect to DAQTimeStampUnit</summary>
    private uint u32MaxTimeStampSize;

    //07.12.2018
    /// <summary>Amount of parse xcp daq Parameter threads</summary>
    private const int C_NUMBER_OF_DAQ_PARAMETERDATA_PARSE_THREADS = 1;

    //03.12.2018
    /// <summary>Software Queue of all pre parsed xcp daq Parameter data packets.</summary>
    private Queue<StructXCPDAQData> oPreParsedXCPDAQParameterQueue = new(C_MAX_QUEUE_CAPACITY);
    /// <summary>
    /// Guards the pre-parsed record queue between ParseAndQueueDAQParameterPacket, which fills it,
    /// and ParseXCPDAQParameterDataQueueThread, which drains it.
    /// </summary>
    private object oPadLockPreParsedXCPDAQParameterQueue_4 = new();

    /// <summary>Flags that the parameter data is parsed by a single thread.</summary>
    private bool bSingleThread = true;

    /// <summary>List of parse threads to get and queue in xcp daq Parameter packets.</summary>
    private List<Thread> lstParseXCPDAQParameterDataThreads;

    /// <summary>Amount of ParseXCPDAQParameterDataQueueThread runs since start data read.</summary>
    private int iParseXCPDAQParameterDataQueueThreadCnt;

    /// <summary>Flags that the ParseXCPDAQParameterDataQueueThread is running</summary>
    private bool bParseXCPDAQParameterDataQueueThreadRunning;

    /// <summary>Flag that a success message for stop all is received</summary>
    private bool bReadSuccessMessageStopAll;

    /// <summary>Flag that a success message for stop all is received sucessfully and the queues are empty</summary>
    private bool bReadSuccessMessageStopAllSuccessfully;

    /// <summary>Time stamp information, for measurement.Range 0..R_Max (16Bit/24Bit/32Bit)</summary>
    private StructTimeStamp oTimeStamp;

    /// <summary>Get CommModeInfo</summary>
    private GarroVik.Communication.Base.CB.ControlBoxXCP.StructGetCommModeInfo SGetCommModeInfo;

    /// <summary>Get Status Information</summary>
    private GarroVik.Communication.Base.CB.ControlBoxXCP.StructGetStatusInfo SGetStatusInfo;

    /// <summary>Get DAQProcessorInfo</summary>
    private GarroVik.Communication.Base.CB.ControlBoxXCP.StructGetDAQProcessorInfo SGetDAQProcessorInfo;

    /// <summary>DAQResolutionInfo</summary>
    private GarroVik.Communication.Base.CB.ControlBoxXCP.StructGetDAQResolutionInfo SGetDAQResolutionInfo;

    /// <summary>DAQ clock</summary>
    private GarroVik.Communication.Base.CB.ControlBoxXCP.StructGetDAQClock SGetDAQClock;

    /// <summary>
    /// Per-DAQ-list starting timestamps; StartDAQ refills it with the device's DAQ clock value and
    /// block and packet number 0 for every list.
    /// </summary>
    private Dictionary<int, StructTimeStamp> dicTimeStamp = new();

    #region CTOR

    /// <summary>Initializes a new instance of the <see cref="XCPDAQ" /> class.</summary>
    /// <datecreated>4/19/2016</datecreated>
    public XCPDAQ()
    {
        // Builds the fixed time-interval-to-event-channel table that GetDAQListEventNumber reads;
        // this constructor leaves the device unset, so XCPDAQDevice must be assigned before any
        // call that talks to the device.
        this.SetupDAQTimeIntervallDAQIndexList();
    }

    public XCPDAQ(GarroVik.Communication.UART.Base.UnknownXCPOnUARTControlbox oXCPDevice)
    {
        // Every device command in this class goes through this instance, including its Serial
        // port.
        this.oXCPDAQDevice = oXCPDevice;
        this.SetupDAQTimeIntervallDAQIndexList();
    }

    #endregion CTOR

    #region Accessors

    /// <summary>Provider for the Serial data module.</summary>
    public GarroVik.Communication.UART.Base.UnknownXCPOnUARTControlbox XCPDAQDevice
    {
        get
        {
            return this.oXCPDAQDevice;
        }
        set
        {
            this.oXCPDAQDevice = value;
        }
    }

    /// <summary>
    /// Called from the reader thread once 25 counted read failures other than timeouts have
    /// accumulated and no exit is requested.
    /// </summary>
    public dXCPPacketErrorDelegate XCPPacketErrorDelegate
    {
        get
        {
            return this.oXCPPacketErrorDelegate;
        }
        set
        {
            this.oXCPPacketErrorDelegate = value;
        }
    }

    /// <summary>
    /// Called from the reader thread once 25 read timeouts have been counted and no exit is
    /// requested.
    /// </summary>
    public dTimeoutDelegate TimeoutDelegate
    {
        get
        {
            return this.oTimeoutDelegate;
        }
        set
        {
            this.oTimeoutDelegate = value;
        }
    }

    /// <summary>
    /// Called from the checker thread with the code taken from each error packet found in the
    /// stream.
    /// </summary>
    public dErrorDelegate ErrorDelegate
    {
        get
        {
            return this.oErrorDelegate;
        }
        set
        {
            this.oErrorDelegate = value;
        }
    }

    /// <summary>
    /// Assign before StartDAQ; measurements decoded while it is null are dropped without notice.
    /// </summary>
    public dEnqueueDTMeasurementDelegate EnqueueDTMeasurementDelegate
    {
        get
        {
            return this.oEnqueueDTMeasurementDelegate;
        }
        set
        {
            this.oEnqueueDTMeasurementDelegate = value;
        }
    }

    //15.11.2018
    public Dictionary<string, IXCPDAQMeasurement> DriveTestMeasurementDAQ
    {
        // Only the setter is public; the getter is read by
        // ParseDriveTestParameterToDAQODTParameter, so the map must be set before InitDAQ, and a
        // null map makes that enumeration throw.
        private get
        {
            return this.dicDriveTestMeasurementDAQ;
        }
        set
        {
            this.dicDriveTestMeasurementDAQ = value;
        }
    }

    //15.11.2018
    private SortedList<int, SortedList<int, SortedList<int, SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>>>>> DAQODTList
    {
        get
        {
            return this.dicDAQODTList;
        }
        set
        {
            this.dicDAQODTList = value;
        }
    }

    //15.11.2018
    private Dictionary<int, int> ODTDAQAssignment
    {
        get
        {
            return this.dicODTDAQAssignment;
        }
        set
        {
            this.dicODTDAQAssignment = value;
        }
    }

    //15.11.2018
    private Dictionary<int, int> DAQFirstPID
    {
        get
        {
            return this.dicDAQFirstPID;
        }
        set
        {
            this.dicDAQFirstPID = value;
        }
    }

    //15.11.2018
    private Dictionary<int, UInt32> DAQListTimeStamp
    {
        get
        {
            return this.dicDAQListTimeStamp;
        }
        set
        {
            this.dicDAQListTimeStamp = value;
        }
    }

    //16.11.2018
    private Dictionary<int, StructTimeStamp> DAQListTimeStamps
    {
        get
        {
            return dicTimeStamp;
        }
        set
        {
            dicTimeStamp = value;
        }
    }

    /// <summary>Thread that is used to read all data from XCP | CB | UART stream.</summary>
    /// <datecreated>27.11.2018</datecreated>
    private Thread ReadBlockedRawDataThread
    {
        get
        {
            return this.oReadBlockedRawDataThread;
        }
        set
        {
            this.oReadBlockedRawDataThread = value;
        }
    }

    /// <summary>Queue of XCPDAQ raw data packets .</summary>
    /// <datecreated>27.11.2018</datecreated>
    private Queue<GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData[]> BlockedXCPDAQRawDataQueue
    {
        get
        {
            return this.oBlockedXCPDAQRawDataPacketsQueue;
        }
        set
        {
            this.oBlockedXCPDAQRawDataPacketsQueue = value;
        }
    }

    //03.12.2018
    /// <summary>Idle threads for parse xcpdaq raw data packets stream.</summary>
    /// <datecreated>03.12.2018</datecreated>
    private List<Thread> ParseBlockedRawDAQDataThreads
    {
        get
        {
            return lstParseBlockedRawDataThread;
        }
        set
        {
            this.lstParseBlockedRawDataThread = value;
        }
    }

    //03.12.2018
    /// <summary>Queue of XCPDAQ raw data packets.</summary>
    /// <datecreated>03.12.2018</datecreated>
    private Queue<GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData> XCPDAQRawDataPacketQueue
    {
        get
        {
            return this.oXCPDAQRawDataPacketQueue;
        }
        set
        {
            this.oXCPDAQRawDataPacketQueue = value;
        }
    }

    //03.12.2018
    /// <summary>Idle threads for parse xcp raw data packets stream.</summary>
    /// <datecreated>03.12.2018</datecreated>
    private List<Thread> ParseCheckAndQueueRawDAQDataPacketThreads
    {
        get
        {
            return lstParseCheckAndQueueRawDAQDataPacketThread;
        }
        set
        {
            this.lstParseCheckAndQueueRawDAQDataPacketThread = value;
        }
    }

    //07.12.2018
    /// <summary>Queue of pre parsed xcp daq parameter data packets.</summary>
    /// <datecreated>03.12.2018</datecreated>
    private Queue<StructXCPDAQData> PreParsedXCPDAQParameterQueue
    {
        get
        {
            return this.oPreParsedXCPDAQParameterQueue;
        }
        set
        {
            this.oPreParsedXCPDAQParameterQueue = value;
        }
    }

    //03.12.2018
    /// <summary>Idle threads for parse xcp daq parameter data packets stream.</summary>
    /// <datecreated>03.12.2018</datecreated>
    private List<Thread> ParseXCPDAQParameterDataThreads
    {
        get
        {
            return lstParseXCPDAQParameterDataThreads;
        }
        set
        {
            this.lstParseXCPDAQParameterDataThreads = value;
        }
    }

    /// <summary>Det DAQResolutionInfo struckt variables</summary>
    private bool TimeStampSupported
    {
        get
        {
            // SetupDAQ refuses to configure the device when this is false, and the packet parser
            // only reads timestamps when it is true.
            return this.SGetDAQProcessorInfo.DAQProperties.Timestamp_SUPPORTED;
        }
    }

    private GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType IdentificationFieldType
    {
        get
        {
            // Selects the PID layout used by CalcPIDLength, the ODT numbering in SetupDAQ and the
            // packing, and the header decoding in ParseAndQueueDAQParameterPacket.
            return this.SGetDAQProcessorInfo.DAQKeyByte.IdentificationType;
        }
    }

    private int PIDDAQLength
    {
        get
        {
            return this.iPIDDAQLength;
        }
        set
        {
            this.iPIDDAQLength = value;
        }
    }

    private int Max_DAQ_Lists
    {
        get
        {
            return this.SGetDAQProcessorInfo.Max_DAQLists;
        }
    }

    private int Min_DAQ
    {
        get
        {
            return this.SGetDAQProcessorInfo.Min_DAQ;
        }
    }

    /////////////////////////////////////////////////////////////////
    private GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampUnit TimeStampUnit
    {
        get
        {
            return this.SGetDAQResolutionInfo.TimeStampMode.Unit;
        }
    }

    /////////////////////////////////////////////////////////////////
    private GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampSize TimeStampSize
    {
        get
        {
            // Without timestamp support this reports NO_TIMESTAMP; elsewhere the enum's numeric
            // value is cast to a number and used as the timestamp's length in bytes, both for
            // reserving room in the first ODT and for skipping the timestamp in packets.
            if (this.SGetDAQProcessorInfo.DAQProperties.Timestamp_SUPPORTED)
            {
                return this.SGetDAQResolutionInfo.TimeStampMode.Size;
            }
            else
            {
                return GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampSize.NO_TIMESTAMP;
            }
        }
    }

    /////////////////////////////////////////////////////////////////
    private bool TimeStampFixed
    {
        get
        {
            return this.SGetDAQResolutionInfo.TimeStampMode.TimeStampFixed;
        }
    }

    /////////////////////////////////////////////////////////////////
    private int TimeStampTicksPerUnit
    {
        get
        {
            return this.SGetDAQResolutionInfo.TimeStampTicks;
        }
    }

    /////////////////////////////////////////////////////////////////
    private int ODT_Granularity
    {
        get
        {
            return this.SGetDAQResolutionInfo.GranularityODTEntrySize_DAQ;
        }
    }

    /////////////////////////////////////////////////////////////////
    private int ODT_Entry_Size
    {
        get
        {
            return this.SGetDAQResolutionInfo.MaxODTEntrySize_DAQ;
        }
    }

    /////////////////////////////////////////////////////////////////
    /// <summary>Provider of the amount of DAQlists requiered.</summary>
    internal int RequiredDAQLists
    {
        get
        {
            // Counts the DAQ lists built by ParseDriveTestParameterToDAQODTParameter, so it is
            // only meaningful after InitDAQ has run that packing.
            return this.DAQODTList.Count;
        }
    }
    /////////////////////////////////////////////////////////////////

    /// <summary>Provider of the amount of ODTlists requiered for a given DAQlist[iDAQList].</summary>
    internal int get_RequiredODTLists(int iDAQList)
    {
        // Unknown list numbers give 0, which SetupDAQ treats as an error because every allocated
        // DAQ list needs at least one ODT.
        if (DAQODTList.ContainsKey(iDAQList))
        {
            return DAQODTList[iDAQList].Count;
        }
        else
        {
            return 0;
        }
    }

    /////////////////////////////////////////////////////////////////

    /// <summary>Provider of the amount of ODTEntries requiered for a DAQlist[iDAQList] and a ODTList[iODTList].</summary>
    internal int get_RequiredODTEntries(int iDAQList, int iODTList)
    {
        // The ODT key here is the key used inside DAQODTList, which in absolute numbering mode
        // keeps counting across DAQ lists; a missing list or ODT gives 0.
        if (DAQODTList.ContainsKey(iDAQList))
        {
            if (DAQODTList[iDAQList].ContainsKey(iODTList))
            {
                return DAQODTList[iDAQList][iODTList].Count;
            }
            else
            {
                return 0;
            }
        }
        else
        {
            return 0;
        }
    }

    /////////////////////////////////////////////////////////////////

    /// <summary>Provider of the requierd parameter for a ODTEntry DAQlist[iDAQList] and a ODTList[iODTList] and a ODTEntry[iODTEntry]. </summary>
    internal SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>> get_ODTEntryParameter(int iDAQList, int iODTList, int iODTEntry)
    {
        // When the entry exists and holds at least one key, the stored SortedList itself is
        // returned, so changes made through it go straight into DAQODTList; every missing or empty
        // case returns a new empty list instead.
        if (this.DAQODTList.ContainsKey(iDAQList))
        {
            if (this.DAQODTList[iDAQList].ContainsKey(iODTList))
            {
                if (this.DAQODTList[iDAQList][iODTList].ContainsKey(iODTEntry))
                {
                    if (this.DAQODTList[iDAQList][iODTList][iODTEntry].Count == 1)
                    {
                        return this.DAQODTList[iDAQList][iODTList][iODTEntry];
                    }
                    else if (this.DAQODTList[iDAQList][iODTList][iODTEntry].Count > 1)
                    {
                        return this.DAQODTList[iDAQList][iODTList][iODTEntry];
                    }
                    else
                    {
                        return new SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>>();
                    }
                }
                else
                {
                    return new SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>>();
                }
            }
            else
            {
                return new SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>>();
            }
        }
        else
        {
            return new SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>>();
        }
    }

    /////////////////////////////////////////////////////////////////

    /// <summary>Provider of the Initial tiestamp for measurements.</summary>
    public UInt32 InitialDAQClockTimeStamp
    {
        get
        {
            // Holds the value read by XCPGetDAQClock in StartDAQ and serves as the starting
            // timestamp of every DAQ list until the first timestamped packet arrives.
            return this.SGetDAQClock.ReceiveTimestamp;
        }
    }

    /////////////////////////////////////////////////////////////////

    /// <summary>TimeStamp factor dependend on the selected TimeUnits</summary>
    private double TimeStampFactor
    {
        get
        {
            return dTimeStampFactor;
        }
        set
        {
            dTimeStampFactor = value;
        }
    }

    /////////////////////////////////////////////////////////////////

    /// <summary>Max. TimeStamp Size</summary>
    private UInt32 MaxTimeStampSize
    {
        get
        {
            return u32MaxTimeStampSize;
        }
        set
        {
            u32MaxTimeStampSize = value;
        }
    }

    #endregion Accessors

    // 16.11.2018
    /// <summary>Evaluates the TimeStampFactor for the understanding of TimeStampsFactor</summary>
    private void CalcTimeStampFactor()
    {
        // Turns one timestamp tick into milliseconds: factor = ticks per unit × unit length in ms.
        // Unit 10US with 1 tick per unit gives 0.01, so a tick count of 500 becomes 5 ms; unit 1MS
        // with 10 ticks per unit gives 10, so 3 ticks become 30 ms. Unknown units count as 1 ms.
        double dTimeUnitFactor = 1.0;

        switch (this.TimeStampUnit)
        {
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampUnit.DAQ_TIMESTAMP_UNIT_1S:
                {
                    dTimeUnitFactor = 1000;
                    break;
                }
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampUnit.DAQ_TIMESTAMP_UNIT_100MS:
                {
                    dTimeUnitFactor = 100;
                    break;
                }
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampUnit.DAQ_TIMESTAMP_UNIT_10MS:
                {
                    dTimeUnitFactor = 10;
                    break;
                }
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampUnit.DAQ_TIMESTAMP_UNIT_1MS:
                {
                    dTimeUnitFactor = 1;
                    break;
                }
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampUnit.DAQ_TIMESTAMP_UNIT_100US:
                {
                    dTimeUnitFactor = 0.1;
                    break;
                }
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampUnit.DAQ_TIMESTAMP_UNIT_10US:
                {
                    dTimeUnitFactor = 0.01;
                    break;
                }
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampUnit.DAQ_TIMESTAMP_UNIT_1US:
                {
                    dTimeUnitFactor = 0.001;
                    break;
                }
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampUnit.DAQ_TIMESTAMP_UNIT_100NS:
                {
                    dTimeUnitFactor = 0.0001;
                    break;
                }
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampUnit.DAQ_TIMESTAMP_UNIT_10NS:
                {
                    dTimeUnitFactor = 0.00001;
                    break;
                }
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampUnit.DAQ_TIMESTAMP_UNIT_1NS:
                {
                    dTimeUnitFactor = 0.000001;
                    break;
                }
            default:
                {
                    dTimeUnitFactor = 1.0;
                    break;
                }
        }

        // The product is used by ParseXCPDAQParameterDataQueueThread to convert the accumulated
        // tick count into the Time value of each measurement.
        this.TimeStampFactor = this.TimeStampTicksPerUnit * dTimeUnitFactor;
    }

    /////////////////////////////////////////////////////////////////

    private void CalcPIDLength()
    {
        // Maps the identification field type to the header length in bytes that
        // ParseAndQueueDAQParameterPacket skips before the timestamp or data: absolute mode 1,
        // byte list number 2, word list number 3, aligned word list number 4, and 2 for any other
        // value.
        switch (this.IdentificationFieldType)
        {
            case GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.ABSOLUTE_ODT_NUMBER:
                {
                    this.PIDDAQLength = 1;
                    break;
                }

            case GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_BYTE:
                {
                    this.PIDDAQLength = 2;
                    break;
                }

            case GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD:
                {
                    this.PIDDAQLength = 3;
                    break;
                }

            // In this layout the parser reads the list number from bytes 2 and 3 and skips byte 1,
            // which is why four header bytes are counted.
            case GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD_ALIGNED:
                {
                    this.PIDDAQLength = 4;
                    break;
                }

            default:
                {
                    this.PIDDAQLength = 2;
                    break;
                }
        }
    }

    /////////////////////////////////////////////////////////////////

    private void CalcMaxTimeStampSize()
    {
        UInt32 u32TimeStampSize = 0;
        // The resulting value is the wrap limit used when a packet's timestamp is smaller than the
        // previous one; NO_TIMESTAMP and unknown sizes fall back to the 16-bit maximum of 65535.
        switch (this.TimeStampSize)
        {
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampSize.ONE_BYTE:
                {
                    u32TimeStampSize = Byte.MaxValue;
                    break;
                }
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampSize.TWO_BYTES:
                {
                    u32TimeStampSize = UInt16.MaxValue;
                    break;
                }
            case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampSize.FOUR_BYTES:
                {
                    u32TimeStampSize = UInt32.MaxValue;
                    break;
                }
            default:
                {
                    u32TimeStampSize = UInt16.MaxValue;
                    break;
                }
        }

        this.MaxTimeStampSize = u32TimeStampSize;
    }

    /// <summary>
    /// Logging helpers: each overload forwards to the Lazy-based static one, which adds the class
    /// name and the current thread id as lazy values before calling
    /// Communication.ShowAndLogDebugMessage.
    /// </summary>
    private void ShowAndLogDebugMessage(string s, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel, System.Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1) => ShowAndLogDebugMessageStatic(s: s, iDebugLevel: iDebugLevel, port: null, e: e, filePath: filePath, memberName: memberName, callingLineNum: callingLineNum);

    private static void ShowAndLogDebugMessageStatic(string s, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel, GarroVik.Communication.Wrapper.Interfaces.IPortIdentifier port, System.Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1) => ShowAndLogDebugMessageStatic(s: new System.Lazy<string>(valueFactory: () => s), iDebugLevel: iDebugLevel, port: port, e: e, filePath: filePath, memberName: memberName, callingLineNum: callingLineNum);

    private static void ShowAndLogDebugMessageStatic(System.Lazy<string> s, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel, GarroVik.Communication.Wrapper.Interfaces.IPortIdentifier port, System.Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1) => Communication.ShowAndLogDebugMessage(new System.Lazy<string>(valueFactory: () => C_DEBUG_NAME), new System.Lazy<string>(valueFactory: () => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath: filePath, memberName: memberName, callingLineNum: callingLineNum);

    /// <summary>
    /// The hex dump of the bytes is built inside the Lazy factory, so BitConverter.ToString only
    /// runs if the logger reads the message; null or empty data is logged as "null|empty".
    /// </summary>
    private void ShowAndLogDebugMessage(string s, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1) => ShowAndLogDebugMessageStatic(s: new System.Lazy<string>(valueFactory: () => s + " : " + (data?.Length > 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel: iDebugLevel, e: null, port: null, filePath: filePath, memberName: memberName, callingLineNum: callingLineNum);

    /// <summary>
    /// Connects the XCP daqdevice
    /// </summary>
    /// <returns>Communication error</returns>
    /// <DateCreated>12/11/2012</DateCreated>
    internal GarroVik.Communication.Base.DataTypes.SCommunicationError ConnectXCPDAQDevice()
    {
        GarroVik.Communication.Base.DataTypes.SCommunicationError oCommError = new();

        this.ShowAndLogDebugMessage("ConnectXCPDAQDevice()", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.INFORMATION);

        // Connection attempts run in Normal mode; afterwards the mode is set to UserDefined
        // whether or not they succeeded.
        this.XCPDAQDevice.ConnectMode = GarroVik.Communication.Base.CB.ControlBoxXCP.EConnectMode.Normal;

        // Up to four attempts, each failed one followed by 100 ms sleep; if all four fail the
        // fourth error is returned after about 400 ms of sleeping in total.
        for (int i = 0; i < 4; i++)
        {
            oCommError = this.XCPDAQDevice.Connect();

            if (!oCommError.IsError)
            {
                break;
            }
            else
            {
                Thread.Sleep(100);
            }
        }

        this.XCPDAQDevice.ConnectMode = GarroVik.Communication.Base.CB.ControlBoxXCP.EConnectMode.UserDefined;

        return oCommError;
    }

    #region OPEN and INIT

    // USED 09.11.2018
    /// <summary>
    /// Sets the comPort settings.
    /// </summary>
    /// <returns>Communication error</returns>
    /// <DateCreated>17.11.2018</DateCreated>
    public GarroVik.Communication.Base.DataTypes.SCommunicationError SetCOMPortSettings()
    {
        try
        {
            // The port is closed before its buffer size changes and opened again afterwards; any
            // exception from these steps is returned as a COMLIB_CB_ERROR carrying the exception
            // instead of being thrown.
            if (this.XCPDAQDevice.Serial.IsOpen)
            {
                this.XCPDAQDevice.Serial.Close();
            }

            // 17.11.2018
            // These Settings are required to read fast DAQ measurements from serial port
            this.iReadBufferSizeOld = this.XCPDAQDevice.Serial.ReadBufferSize;
            // The size in effect before this call is kept for RestoreCOMPortSettings, so calls
            // should be paired; a second call before a restore would save the already enlarged
            // 20480.
            this.XCPDAQDevice.Serial.ReadBufferSize = C_COM_READBUFFERSIZE;

            this.XCPDAQDevice.Serial.Open();
        }
        catch (System.Exception e)
        {
            return new GarroVik.Communication.Base.DataTypes.SCommunicationError(
                                        GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_ERROR,
                                        e);
        }
        return new GarroVik.Communication.Base.DataTypes.SCommunicationError();
    }

    // USED 09.11.2018
    /// <summary>
    /// Restores the com port settings.
    /// </summary>
    /// <returns>Communication error</returns>
    /// <DateCreated>17.11.2018</DateCreated>
    public GarroVik.Communication.Base.DataTypes.SCommunicationError RestoreCOMPortSettings()
    {
        try
        {
            // Restoring also puts the device back into UserDefined connect mode before the port is
            // reopened with the saved buffer size.
            this.XCPDAQDevice.ConnectMode = GarroVik.Communication.Base.CB.ControlBoxXCP.EConnectMode.UserDefined;

            if (this.XCPDAQDevice.Serial.IsOpen)
            {
                this.XCPDAQDevice.Serial.Close();
            }

            // 17.11.2018
            // restore old values
            this.XCPDAQDevice.Serial.ReadBufferSize = this.iReadBufferSizeOld;

            this.XCPDAQDevice.Serial.Open();
        }
        catch (System.Exception e)
        {
            return new GarroVik.Communication.Base.DataTypes.SCommunicationError(
                                        GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_ERROR,
                                        e);
        }

        return new GarroVik.Communication.Base.DataTypes.SCommunicationError();
    }

    /// <summary>
    /// Inits the data aquisition.
    /// set's up the control box.
    /// </summary>
    /// <param name="bPreventComPortChange">if set to <c>true</c> [b prevent com port change].</param>
    /// <returns>Shared.Communication.Base.DataTypes.SCommunicationError.</returns>
    /// <DateCreated>20/09/12 </DateCreated>
    public GarroVik.Communication.Base.DataTypes.SCommunicationError InitDAQ(bool bPreventComPortChange = false)
    {
        // Runs the setup steps in a fixed order and returns the first error: buffer change
        // (skipped when bPreventComPortChange is true), connect, comm mode, status, DAQ processor
        // and resolution info, derived values, then measurement packing. The derived values need
        // the processor and resolution info, and the packing needs the derived timestamp size.
        GarroVik.Communication.Base.DataTypes.SCommunicationError oCommError = new();

        if (!bPreventComPortChange)
        {
            oCommError = this.SetCOMPortSettings();
        }

        if (oCommError.IsError)
        {
            return oCommError;
        }

        oCommError = this.ConnectXCPDAQDevice();

        if (oCommError.IsError)
        {
            return oCommError;
        }

        this.SGetCommModeInfo = new();
        oCommError = this.XCPDAQDevice.XCPGetCommModeInfo(out this.SGetCommModeInfo);

        if (oCommError.IsError)
        {
            return oCommError;
        }

        this.SGetStatusInfo = new();
        oCommError = this.XCPDAQDevice.XCPGetStatus(out this.SGetStatusInfo);

        if (oCommError.IsError)
        {
            return oCommError;
        }

        this.SGetDAQProcessorInfo = new();
        oCommError = this.XCPDAQDevice.XCPGetDAQProcessorInfo(out this.SGetDAQProcessorInfo);

        if (oCommError.IsError)
        {
            return oCommError;
        }

        this.SGetDAQResolutionInfo = new();
        oCommError = this.XCPDAQDevice.XCPGetDAQResolutionInfo(out this.SGetDAQResolutionInfo);

        if (oCommError.IsError)
        {
            return oCommError;
        }

        // The three derived values read SGetDAQProcessorInfo and SGetDAQResolutionInfo, so they
        // must come after both device reads; the packing below then uses TimeStampSize and the ODT
        // entry limits.
        this.CalcTimeStampFactor();
        this.CalcMaxTimeStampSize();
        this.CalcPIDLength();

        // Builds DAQODTList and the list-to-interval map that SetupDAQ sends to the device; an
        // error here means nothing new was packed.
        oCommError = this.ParseDriveTestParameterToDAQODTParameter();

        return oCommError;
    }

    #endregion OPEN and INIT

    /// <summary>
    /// Gets the DAQ list event number.
    /// </summary>
    /// <param name="iIndex">The i index.</param>
    /// <returns>System.Int32.</returns>
    /// <DateCreated>21/10/12 </DateCreated>
    private int GetDAQListEventNumber(int iIndex)
    {
        // Resolves a DAQ list index to its event channel through its time interval. List 0 mapped
        // to MAINTASK yields 1; an index with no interval yields -1 and an interval with no
        // channel yields -2, and SetupDAQ passes these values on unchanged.
        if (this.htDAQIndex2TimeInterval.ContainsKey(iIndex))
        {
            EDAQTimeInterval oEDAQTimeInterval = this.htDAQIndex2TimeInterval[iIndex];

            if (this.htDAQIndex2EventNumber.ContainsKey(oEDAQTimeInterval))
            {
                return this.htDAQIndex2EventNumber[oEDAQTimeInterval];
            }

            return -2;
        }

        return -1;
    }

    /// <summary>
    /// Setups the DAQ time intervall DAQ index list.
    /// </summary>
    /// <DateCreated>21/10/12 </DateCreated>
    private void SetupDAQTimeIntervallDAQIndexList()
    {
        //EventChannel must have increuments of 1
        this.htDAQIndex2EventNumber = new Dictionary<EDAQTimeInterval, int>()
        {
            { EDAQTimeInterval.SHORTTASK, 0 },
                { EDAQTimeInterval.MAINTASK, 1 },
                { EDAQTimeInterval.DRIVETESTTASK, 2 },
                { EDAQTimeInterval.LONGTASK, 3 },
                { EDAQTimeInterval.TINYTASK, 4 }
        };
    }

    #region SetupDAQ

    /// <summary>Setups DAQ.</summary>
    /// <DateCreated>16.11.2018 </DateCreated>
    public GarroVik.Communication.Base.DataTypes.SCommunicationError SetupDAQ()
    {
        // Writes the packed DAQODTList to the device in passes: free, check limits, allocate
        // lists, allocate ODTs per list, allocate entries per ODT, write every entry, then set
        // each list's mode, select it and build the PID lookup tables. XCP expects the allocation
        // commands grouped in this order, and any device error ends the method with that error.
        GarroVik.Communication.Base.DataTypes.SCommunicationError oCommError = new();
        int iRequiredDAQLists;
        int iRequiredODTLists;
        int iRequiredODTEntries;
        // Offset that turns a per-list ODT index into DAQODTList's key. In absolute mode keys
        // continue across lists, so with lists of 3 and 2 ODTs list 1 is looked up under keys 3
        // and 4 but addressed on the device as ODT 0 and 1; in relative modes it is reset to 0 for
        // each list.
        int iODTCnt = 0; //PIDs - counter ...to asign measurement to DAQPID
        int iUsedDAQList;
        int iEventChannelNumber;
        int iStartPID;

        oCommError = this.XCPDAQDevice.XCPFreeDAQ();
        if (oCommError.IsError) { return oCommError; }

        iRequiredDAQLists = this.RequiredDAQLists;
        // Timestamps are required because the parser derives every measurement's time from them.
        if (!this.TimeStampSupported) { return new GarroVik.Communication.Base.DataTypes.SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_UNEXP_PARAM); }
        // The event channel and DAQ list limits reported by the device are checked only when they
        // are nonzero, while the library's own maximum always applies.
        if (this.SGetDAQProcessorInfo.Max_EventChannels > 0 && iRequiredDAQLists > this.SGetDAQProcessorInfo.Max_EventChannels) { return new GarroVik.Communication.Base.DataTypes.SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_UNEXP_PARAM); }
        if (this.SGetDAQProcessorInfo.Max_DAQLists > 0 && iRequiredDAQLists > this.SGetDAQProcessorInfo.Max_DAQLists) { return new GarroVik.Communication.Base.DataTypes.SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_UNEXP_PARAM); }
        if (iRequiredDAQLists > GarroVik.Communication.Base.CB.ControlBoxXCP.C_MAX_SUPPORTED_DAQLISTS) { return new GarroVik.Communication.Base.DataTypes.SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_UNEXP_PARAM); }

        // Allocates all DAQ lists at once; RequiredDAQLists matches the number of time intervals
        // found during packing.
        oCommError = this.XCPDAQDevice.XCPAllocDAQ(iRequiredDAQLists);

        if (oCommError.IsError) { return oCommError; }

        for (int iDAQCnt = 0; iDAQCnt < iRequiredDAQLists; iDAQCnt++)
        {
            iRequiredODTLists = this.get_RequiredODTLists(iDAQCnt);
            // A list without ODTs is rejected after ALLOC_DAQ has already been sent, so the device
            // keeps that allocation until the next free.
            if (iRequiredODTLists < 1) { return new GarroVik.Communication.Base.DataTypes.SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_UNEXP_PARAM); }

            oCommError = this.XCPDAQDevice.XCPAllocODT(iDAQCnt, iRequiredODTLists);
            if (oCommError.IsError) { return oCommError; }
        }

        iODTCnt = 0;

        for (int iDAQCnt = 0; iDAQCnt < iRequiredDAQLists; iDAQCnt++)
        {
            int requierdODTListsOld = this.get_RequiredODTLists(iDAQCnt);

            if (requierdODTListsOld < 1) { return new GarroVik.Communication.Base.DataTypes.SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_UNEXP_PARAM); }

            // Only absolute numbering keeps counting ODT keys across lists; the other modes start
            // every list's keys at 0.
            if (this.IdentificationFieldType != GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.ABSOLUTE_ODT_NUMBER)
            {
                iODTCnt = 0;
            }

            for (int iODTCnt1 = 0; iODTCnt1 < requierdODTListsOld; iODTCnt1++)
            {
                iRequiredODTEntries = this.get_RequiredODTEntries(iDAQCnt, (iODTCnt + iODTCnt1));
                // The device is addressed with the list-relative ODT index while the entry count
                // is read with the DAQODTList key.
                oCommError = this.XCPDAQDevice.XCPAllocODTEntries(iDAQCnt, iODTCnt1, iRequiredODTEntries);
                if (oCommError.IsError) { return oCommError; }
            }

            iODTCnt += requierdODTListsOld;
        }

        iODTCnt = 0;

        for (int iDAQCnt = 0; iDAQCnt < iRequiredDAQLists; iDAQCnt++)
        {
            int requierdODTListsOld = this.get_RequiredODTLists(iDAQCnt);

            if (this.IdentificationFieldType != GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.ABSOLUTE_ODT_NUMBER)
            {
                iODTCnt = 0;
            }

            for (int iODTCnt1 = 0; iODTCnt1 < requierdODTListsOld; iODTCnt1++)
            {
                iRequiredODTEntries = this.get_RequiredODTEntries(iDAQCnt, (iODTCnt + iODTCnt1));
                if (iRequiredODTEntries < 1) { return new GarroVik.Communication.Base.DataTypes.SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_UNEXP_PARAM); }

                // Points the device at entry 0 of this ODT; the following WriteDAQ calls fill
                // entries 0, 1, 2 in order because XCP advances the DAQ pointer after each write.
                oCommError = this.XCPDAQDevice.XCPSetDAQPtr(iDAQCnt, iODTCnt1, 0);
                if (oCommError.IsError) { return oCommError; }

                for (int iODTEntryCnt = 0; iODTEntryCnt < iRequiredODTEntries; iODTEntryCnt++)
                {
                    int iMemoryBaseAddress;
                    int iMemoryAddressExtension = 0;
                    int iDaqElementSize;
                    string sBitOffset = "FF"; // FF=Unused

                    // Each entry's SortedList holds one key built by the packing, so this loop
                    // issues exactly one WriteDAQ per ODT entry.
                    foreach (KeyValuePair<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>> oODTEntry in this.get_ODTEntryParameter(iDAQCnt, (iODTCnt + iODTCnt1), iODTEntryCnt))
                    {
                        iMemoryBaseAddress = oODTEntry.Key.BaseAddress;
                        iDaqElementSize = oODTEntry.Key.Size;

                        GarroVik.Communication.Base.CB.ControlBoxXCP.StructReadWriteDAQODTEntry oStructReadWriteDAQODTEntry = new();
                        oStructReadWriteDAQODTEntry.Address = iMemoryBaseAddress;
                        // Every entry is written with address extension 0 and the entry's lowest
                        // measurement address as its base.
                        oStructReadWriteDAQODTEntry.AddressExtension = Convert.ToByte(iMemoryAddressExtension);
                        oStructReadWriteDAQODTEntry.BitOffset = Byte.Parse(sBitOffset, NumberStyles.HexNumber, CultureInfo.InvariantCulture);
                        oStructReadWriteDAQODTEntry.DAQElementSize = Convert.ToByte(iDaqElementSize);

                        oCommError = this.XCPDAQDevice.XCPWriteDAQ(oStructReadWriteDAQODTEntry);
                        if (oCommError.IsError) { return oCommError; }
                    }
                }
            }

            iODTCnt += requierdODTListsOld;
        }

        // --> DAQ Lists
        this.DAQFirstPID = new Dictionary<int, int>();
        this.ODTDAQAssignment = new Dictionary<int, int>();

        iODTCnt = 0;

        for (int iDAQCnt = 0; iDAQCnt < iRequiredDAQLists; iDAQCnt++)
        {
            int requierdODTListsOld = this.get_RequiredODTLists(iDAQCnt);

            iUsedDAQList = iDAQCnt;
            iEventChannelNumber = this.GetDAQListEventNumber(iDAQCnt);
            if (this.IdentificationFieldType != GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.ABSOLUTE_ODT_NUMBER)
            {
                iODTCnt = 0;
            }

            // Priority 0 and a prescaler of 1 make the list send on every cycle of its event
            // channel.
            GarroVik.Communication.Base.CB.ControlBoxXCP.StructSetDAQListMode oSetDAQListMode = new()
            {
                DAQListNumber = iUsedDAQList,
                DAQListPriority = 0,
                EventChannelNumber = iEventChannelNumber,
                PrescalerTransmissionRate = 1
            };

            // Direction false selects device-to-master DAQ transfer, timestamps follow device
            // support, and PIDs stay on because the parser routes every packet by its first byte.
            oSetDAQListMode.DAQListMode = new GarroVik.Communication.Base.CB.ControlBoxXCP.StructSetDAQListMode.StructDAQListMode(oSetDAQListMode.DAQListMode)
            {
                Direction = Convert.ToBoolean(0),
                TimeStamp = this.TimeStampSupported,
                PID_OFF = false
            };

            oCommError = this.XCPDAQDevice.XCPSetDAQListMode(oSetDAQListMode);
            if (oCommError.IsError) { return oCommError; }

            // Selecting the list returns the PID of its first ODT in iStartPID, which the absolute
            // mode routing below depends on.
            oCommError = this.XCPDAQDevice.XCPStartStopDAQList(GarroVik.Communication.Base.CB.ControlBoxXCP.EStartStopDAQList.SELECT, iUsedDAQList, out iStartPID);
            if (oCommError.IsError) { return oCommError; }

            for (int iODTCnt1 = 0; iODTCnt1 < requierdODTListsOld; iODTCnt1++)
            {
                iRequiredODTEntries = this.get_RequiredODTEntries(iDAQCnt, (iODTCnt + iODTCnt1));

                // Only the first PID seen for each list is kept; the parser compares incoming PIDs
                // with it to find the packet that carries the timestamp.
                if (!this.DAQFirstPID.ContainsKey(iDAQCnt))
                {
                    this.DAQFirstPID.Add(iDAQCnt, iStartPID);
                }

                for (int iODTEntryCnt = 0; iODTEntryCnt < iRequiredODTEntries; iODTEntryCnt++)
                {
                    // The entry key is read and stored back below with FirstPID set, paired with
                    // the same measurement list, so DAQODTList's key carries the start PID of its
                    // list.
                    StructXCPDAQODTEntryData test = this.get_ODTEntryParameter(iDAQCnt, (iODTCnt + iODTCnt1), iODTEntryCnt).Keys[0];

                    // Measurements
                    List<IXCPDAQMeasurement> values = this.get_ODTEntryParameter(iDAQCnt, (iODTCnt + iODTCnt1), iODTEntryCnt).Values[0];

                    test.FirstPID = iStartPID;

                    this.DAQODTList[iDAQCnt][iODTCnt + iODTCnt1][iODTEntryCnt].Remove(test);
                    this.DAQODTList[iDAQCnt][iODTCnt + iODTCnt1][iODTEntryCnt].Add(test, values);

                    // 13.11.2018 --> MeasurementOffsets
                    // according to XCP doc it is stated that a PID only can be assimulated with one DAQ list (StructXCPDAQODTEntryData)
                    // Setup lookup tables
                    if (iODTEntryCnt == 0)
                    {
                        // Absolute mode records every ODT key against its list, recorded once per
                        // ODT on entry 0; with lists of 3 and 2 ODTs the table becomes {0:0, 1:0,
                        // 2:0, 3:1, 4:1}, and the parser looks up the packet's PID byte in it.
                        if (this.IdentificationFieldType == GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.ABSOLUTE_ODT_NUMBER)
                        {
                            this.ODTDAQAssignment.Add(iODTCnt + iODTCnt1, test.DAQList);
                        }
                        else
                        {
                            // In the relative modes the row is keyed by DAQ list, so only the
                            // first ODT of each list is recorded.
                            if (!this.ODTDAQAssignment.ContainsKey(test.DAQList))
                            {
                                this.ODTDAQAssignment.Add(test.DAQList, test.ODTList);
                            }
                        }
                    }
                }
            }

            iODTCnt += requierdODTListsOld;
        }

        return oCommError;
    }

    #endregion SetupDAQ

    #region StartStop DAQ

    /// <summary>Starts DAQ.</summary>
    /// <DateCreated>16.11.2018 </DateCreated>
    public GarroVik.Communication.Base.DataTypes.SCommunicationError StartDAQ()
    {
        // Fresh queues are created so nothing queued by an earlier run is parsed, then the DAQ
        // clock is read, counters and exit flags are reset and the parser threads are started
        // before the synchronous start command; the reader thread starts only after that command
        // succeeds.
        GarroVik.Communication.Base.DataTypes.SCommunicationError oCommError = new();

        this.BlockedXCPDAQRawDataQueue = new Queue<GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData[]>(C_MAX_QUEUE_CAPACITY);
        this.XCPDAQRawDataPacketQueue = new Queue<GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData>(C_MAX_QUEUE_CAPACITY);
        this.PreParsedXCPDAQParameterQueue = new Queue<StructXCPDAQData>(C_MAX_QUEUE_CAPACITY);

        this.SGetDAQClock = new();
        oCommError = this.XCPDAQDevice.XCPGetDAQClock(out this.SGetDAQClock);
        if (oCommError.IsError) { return oCommError; }

        int iMaxDAQLists = this.RequiredDAQLists;

        //Contains Keys 0 to iMaxDAQLists and Index 0 to iMaxDAQLists, too!!
        this.DAQListTimeStamp = new Dictionary<int, uint>();
        // These seeds give ParseAndQueueDAQParameterPacket a timestamp for non-first ODT packets
        // of any list until that list's first timestamped packet replaces it.
        for (int i = 0; i <= iMaxDAQLists; i++)
        {
            //For the Key value i
            this.DAQListTimeStamp.Add(i, this.InitialDAQClockTimeStamp);
        }

        // Counters and exit flags from a previous run are cleared so the new threads do not stop
        // at once.
        this.iReadDAQDataThreadCnt = 0;
        this.iParseCheckAndQueueRawDAQDataPacketThreadCnt = 0;
        this.iParseXCPDAQParameterDataQueueThreadCnt = 0;

        this.bExitReadDataThread = false;
        this.bExitParserThread = false;

        // Clearing both stop flags keeps the checker thread from treating normal success packets
        // as the end of a stop.
        this.bReadSuccessMessageStopAll = false;
        this.bReadSuccessMessageStopAllSuccessfully = false;

        /////////////////////////
        this.ParseBlockedRawDAQDataThreads = new List<System.Threading.Thread>();

        /////////////////////////
        this.ParseCheckAndQueueRawDAQDataPacketThreads = new List<System.Threading.Thread>();

        // Background threads, so they do not keep the process alive if StopAllDAQ is never called.
        for (int i = 0; i < C_NUMBER_OF_PARSECHECKQUEUE_RAWDAQDATA_PARSE_THREADS; i++)
        {
            System.Threading.Thread hThd = new(this.ParseCheckAndQueueRawDAQDataPacketThread)
            {
                IsBackground = true,
                Name = "ParseCheckAndQueueRawDAQDataPacketThread No.: " + i.ToString()
            };

            hThd.Start();

            this.ParseCheckAndQueueRawDAQDataPacketThreads.Add(hThd);
        }

        // 16.11.2018
        this.DAQListTimeStamps = new Dictionary<int, StructTimeStamp>();
        // The last value written to oTimeStamp becomes the reference that
        // ParseXCPDAQParameterDataQueueThread measures the first packet's elapsed ticks against;
        // with no DAQ lists the previous reference stays in place.
        for (int i = 0; i < this.RequiredDAQLists; i++)
        {
            this.oTimeStamp = new()
            {
                TimeStamp = this.InitialDAQClockTimeStamp,
                BlockNumber = 0,
                PacketNumber = 0
            };
            this.DAQListTimeStamps.Add(i, this.oTimeStamp);
        }

        //ODTParameterDataQueue
        /////////////////////////
        this.ParseXCPDAQParameterDataThreads = new List<System.Threading.Thread>();

        for (int i = 0; i < C_NUMBER_OF_DAQ_PARAMETERDATA_PARSE_THREADS; i++)
        {
            System.Threading.Thread hThd = new(this.ParseXCPDAQParameterDataQueueThread)
            {
                IsBackground = true,
                Name = "ParseXCPDAQParameterDataQueueThread No.: " + i.ToString()
            };

            hThd.Start();

            this.ParseXCPDAQParameterDataThreads.Add(hThd);
        }
        //ODTParameterDataQueue END
        /////////////////////////

        this.ReadBlockedRawDataThread = new System.Threading.Thread(this.ReadDAQAllDataThread) { Name = "ReadDAQAllDataThread", IsBackground = true };

        // Starts all lists selected in SetupDAQ together; if this fails, the already running
        // parser threads are stopped before the error is returned.
        oCommError = this.XCPDAQDevice.XCPStartStopSynch(GarroVik.Communication.Base.CB.ControlBoxXCP.EStartStopSynchDAQList.START_SELECTED, true, false);

        if (oCommError.IsError)
        {
            this.StopThreads();
            return oCommError;
        }

        // The reader starts last, so both consumers already run when the first batch is queued.
        this.ReadBlockedRawDataThread.Start();

        return oCommError;
    }

    /// <summary>Stops all DAQ.</summary>
    /// <DateCreated>16.11.2018 </DateCreated>
    public GarroVik.Communication.Base.DataTypes.SCommunicationError StopAllDAQ(bool bPreventComPortChange = false)
    {
        // Sends STOP_ALL repeatedly until the checker thread has seen a success reply or 10
        // attempts, 2 ms apart, have been made, then stops the threads and restores the serial
        // buffer. With bPreventComPortChange true the last STOP_ALL result is returned; otherwise
        // the restore result is returned.
        GarroVik.Communication.Base.DataTypes.SCommunicationError oCommError = new();

        int iWaitingCounter = 0;

        // We are waiting for StopAll answer success MESSAGE!!!
        while (!this.bReadSuccessMessageStopAllSuccessfully & iWaitingCounter < C_THREAD_WAITING_SLEEP_TIME)
        {
            // The lock makes sure only one STOP_ALL command is sent at a time.
            Monitor.Enter(oPadLockXCPCommunication_1);

            oCommError = this.XCPDAQDevice.XCPStartStopSynch(GarroVik.Communication.Base.CB.ControlBoxXCP.EStartStopSynchDAQList.STOP_ALL, false, true);

            Monitor.Exit(oPadLockXCPCommunication_1);

            Thread.Sleep(2);

            iWaitingCounter++;
        }

        this.StopThreads();
        if (!bPreventComPortChange)
        {
            oCommError = this.RestoreCOMPortSettings();
        }

        if (oCommError.IsError)
        {
            return oCommError;
        }

        this.ShowAndLogDebugMessage("StopAllDAQ finished", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

        return oCommError;
    }

    /// <summary>Used to stop all daq threads if running</summary>
    /// <DateCreated>24.11.2018</DateCreated>
    private void StopThreads()
    {
        // Setting bReadSuccessMessageStopAll tells the checker thread to flag the next success
        // packet, and the wait below watches that flag for up to 500 ms before threads are
        // aborted.
        this.bReadSuccessMessageStopAll = true;
        this.bReadSuccessMessageStopAllSuccessfully = false;

        // Millisekunden --> the "standard-case-purpose" the stopall - message shouldn't need this long
        const int MS_WAITING_FOR_SUCCESSFUL_READ = 500;

        // With both flags of each pair set, every worker loop ends at its next condition check.
        this.bExitReadDataThread = true;
        this.bExitReadDataThreadImmediadely = true;

        this.bExitParserThread = true;
        this.bExitParserThreadsImmediadely = true;

        // The stopwatch only measures the wait for the success reply so it can be logged.
        Stopwatch watch = new();
        watch.Start();
        DateTime dtWaitinTime = DateTime.Now.AddMilliseconds(MS_WAITING_FOR_SUCCESSFUL_READ);
        // waiting for the statall answer success message
        while (!bReadSuccessMessageStopAllSuccessfully & DateTime.Now < dtWaitinTime)
        {
            Thread.Sleep(1);
        }
        watch.Stop();

        ShowAndLogDebugMessage("WAITING TIME: " + (watch.ElapsedMilliseconds).ToString(), GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

        //ParseBlockedRawDAQDataThreads --> NOT USED ANYMORE

        ///////////////////////////
        // IMMEDIADELY
        if (this.bExitParserThreadsImmediadely & this.bParseBlockedRawDataThreadRunning)
        {
            this.ShowAndLogDebugMessage("Kill ParseBlockedRawDAQDataThreads Immediadely", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
            foreach (System.Threading.Thread hThd in this.ParseBlockedRawDAQDataThreads)
            {
                try
                {
                    hThd?.Abort();
                }
                catch (System.Threading.ThreadAbortException)
                {
                }
                catch (System.Exception)
                {
                }
            }
        }
        ///////////////////////////
        // IMMEDIADELY
        if (this.bExitParserThreadsImmediadely & this.bParseCheckAndQueueRawDAQDataPacketThreadRunning)
        {
            this.ShowAndLogDebugMessage("Kill XCPDAQParameterQueueParseThreads Immediadely", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

            foreach (System.Threading.Thread hThd in this.ParseCheckAndQueueRawDAQDataPacketThreads)
            {
                try
                {
                    hThd?.Abort();
                }
                catch (System.Threading.ThreadAbortException)
                {
                }
                catch (System.Exception)
                {
                }
            }
        }

        ///////////////////////////
        // IMMEDIADELY
        if (this.bExitParserThreadsImmediadely & this.bParseXCPDAQParameterDataQueueThreadRunning)
        {
            this.ShowAndLogDebugMessage("Kill ParseXCPDAQParameterDataThreads Immediadely", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
            foreach (System.Threading.Thread hThd in this.ParseXCPDAQParameterDataThreads)
            {
                try
                {
                    hThd?.Abort();
                }
                catch (System.Threading.ThreadAbortException)
                {
                }
                catch (System.Exception)
                {
                }
            }
        }

        // A reader thread still flagged as running is aborted and its reference dropped, so a
        // later StartDAQ creates a new one.
        if (this.bReadDataThreadRunning)
        {
            this.bExitReadDataThreadImmediadely = true;
            this.ShowAndLogDebugMessage("Kill ReadDataThread: bReadDataThreadRunning = true", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
            try
            {
                this.ReadBlockedRawDataThread?.Abort();
            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (System.Exception)
            {
            }
            finally
            {
                this.ReadBlockedRawDataThread = null;
            }
        }

        this.bExitParserThreadsImmediadely = true;

        //////////////////////////////////////////

        this.ShowAndLogDebugMessage("Clear BlockedXCPDAQRawDataQueue: Count: " + this.BlockedXCPDAQRawDataQueue.Count.ToString(), GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
        // Queues are emptied so nothing left from this run reaches the delegates; StartDAQ also
        // creates new queues for the next run.
        this.BlockedXCPDAQRawDataQueue.Clear();

        this.ShowAndLogDebugMessage("Clear PreParsedXCPDAQParameterQueue: Count: " + this.PreParsedXCPDAQParameterQueue.Count.ToString(), GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
        this.PreParsedXCPDAQParameterQueue.Clear();

        this.ShowAndLogDebugMessage("Clear XCPDAQRawDataPacketQueue: Count: " + this.XCPDAQRawDataPacketQueue.Count.ToString(), GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
        this.XCPDAQRawDataPacketQueue.Clear();

        ///////////////////////////

        //ParseBlockedRawDAQDataThreads
        if (this.bParseBlockedRawDataThreadRunning)
        {
            this.ShowAndLogDebugMessage("Kill ParseBlockedRawDAQDataThreads", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
            foreach (System.Threading.Thread hThd in this.ParseBlockedRawDAQDataThreads)
            {
                try
                {
                    hThd?.Abort();
                }
                catch (System.Threading.ThreadAbortException)
                {
                }
                catch (System.Exception)
                {
                }
            }
        }

        // ParseCheckAndQueueRawDAQDataPacketThreads
        if (this.bParseCheckAndQueueRawDAQDataPacketThreadRunning)
        {
            this.ShowAndLogDebugMessage("Kill ParseCheckAndQueueRawDAQDataPacketThreads", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
            foreach (System.Threading.Thread hThd in this.ParseCheckAndQueueRawDAQDataPacketThreads)
            {
                try
                {
                    hThd?.Abort();
                }
                catch (System.Threading.ThreadAbortException)
                {
                }
                catch (System.Exception)
                {
                }
            }
        }

        //ParseXCPDAQParameterDataThreads
        if (this.bParseXCPDAQParameterDataQueueThreadRunning)
        {
            this.ShowAndLogDebugMessage("Kill ParseXCPDAQParameterDataThreads", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
            foreach (System.Threading.Thread hThd in this.ParseXCPDAQParameterDataThreads)
            {
                try
                {
                    hThd?.Abort();
                }
                catch (System.Threading.ThreadAbortException)
                {
                }
                catch (System.Exception)
                {
                }
            }
        }
    }

    #endregion StartStop DAQ

    #region Disconnect

    /// <summary>Disconnects XCP DAQ device.</summary>
    /// <DateCreated>16.11.2018 </DateCreated>
    public GarroVik.Communication.Base.DataTypes.SCommunicationError Disconnect()
    {
        // Any exception from the device's disconnect is returned as a COMLIB_CB_ERROR instead of
        // being thrown.
        this.ShowAndLogDebugMessage("Disconnect()", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.INFORMATION);

        try
        {
            return this.XCPDAQDevice.Disconnect();
        }
        catch (System.Exception e)
        {
            return new GarroVik.Communication.Base.DataTypes.SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_ERROR, e);
        }
    }

    #endregion Disconnect

    #region Callback providers

    // USED 18.11.2018
    private void CallXCPPacketErrorDelegate()
    {
        // Each Call helper invokes its delegate only when one is assigned, on the worker thread
        // that detected the condition.
        this.XCPPacketErrorDelegate?.Invoke();
    }

    // USED 18.11.2018
    private void CallTimeoutDelegate()
    {
        this.TimeoutDelegate?.Invoke();
    }

    // USED 18.11.2018
    /// <summary>Calls the OnError delegate.</summary>
    /// <param name="oErrorPacketCode">Error code of the ErrorPacket</param>
    /// <DateCreated>09/22/2016 </DateCreated>
    private void CallErrorDelegate(GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode oErrorPacketCode)
    {
        this.ErrorDelegate?.Invoke(oErrorPacketCode);
    }

    //16.11.2018
    //26.11.2018
    /// <summary>Calls the OnMeasurement value delegate.<br />Handles the enqueu operation</summary>
    /// <DateCreated>09/22/2016 </DateCreated>
    private void CallEnqueueDTMeasurementDelegate(StructDriveTestParameterValues oXCPDAQMeasurementValue)
    {
        this.EnqueueDTMeasurementDelegate?.Invoke(oXCPDAQMeasurementValue);
    }

    #endregion Callback providers

    /// <summary>
    /// Kills the read thread if running.
    /// </summary>
    /// <DateCreated>12/11/2012</DateCreated>
    public void KillReadThreadIfRunning()
    {
        // Aborts only the reader thread; parser threads, queues and the device state stay as they
        // are.
        if (this.bReadDataThreadRunning)
        {
            this.ShowAndLogDebugMessage("Kill ReadDataThread", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
            try
            {
                this.ReadBlockedRawDataThread?.Abort();
            }
            catch (System.Threading.ThreadAbortException)
            {
            }
            catch (System.Exception)
            {
            }
            finally
            {
                this.ReadBlockedRawDataThread = null;
            }
        }
    }

    //16.11.2018
    /// <summary>Read raw data thread.</summary>
    /// <datecreated>16/11/2018</datecreated>
    private void ReadDAQAllDataThread()
    {
        // Reader loop: repeatedly calls ReadDataAll and queues each received packet singly, counts
        // failures, and ends on an immediate exit request, on an exit request with enough timeouts
        // counted while bNothingReadYet is set, or once the success reply for a stop has been
        // received.
        GarroVik.Communication.Base.DataTypes.SCommunicationError oCommError = new();

        int iPacketCounter = 0;
        int iPacketErrorCounter = 0;

        bool bReadSeriallyToSoon = false;
        bool bNothingReadYet = true;

        // Prepares the device's block reading before the first ReadDataAll call.
        this.XCPDAQDevice.ReadDataAllInit();

        // StopThreads and KillReadThreadIfRunning only abort the reader while this flag is set.
        this.bReadDataThreadRunning = true;

        int iReceivedXCPRawPackets;

        while (
            !(this.bExitReadDataThread & this.bExitReadDataThreadImmediadely) &
            !(bNothingReadYet & this.bExitReadDataThread & iPacketCounter >= this.iExitReadDataThreadSerialBufferEmptyTimeouts) &
            !(this.bReadSuccessMessageStopAll & this.bReadSuccessMessageStopAllSuccessfully))
        {
            GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData[] oBlockedXCPDAQDAQPacketData = new GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData[] { };

            oCommError = this.XCPDAQDevice.ReadDataAll(out oBlockedXCPDAQDAQPacketData, out iReceivedXCPRawPackets);
            this.iReadDAQDataThreadCnt++;

            if (!oCommError.IsError && oBlockedXCPDAQDAQPacketData.Length > 0)
            {
                // The lock stays held for the whole batch so the checker thread dequeues packets
                // only between batches.
                System.Threading.Monitor.Enter(this.oPadLockXCPDAQRawDataPacketQueue_3);

                int iPacketCounter1 = 0;
                foreach (GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData btDataReceiveBuffer in oBlockedXCPDAQDAQPacketData)
                {
                    // SetPacketCounter is called with the packet's position in the batch (0, 1, 2
                    // ...); the parameter thread compares the packet counter with the block number
                    // when deciding which packets to handle.
                    btDataReceiveBuffer.SetPacketCounter(iPacketCounter1);
                    this.EnqueueRawDataPacket(btDataReceiveBuffer);
                    System.Threading.Interlocked.Increment(ref iPacketCounter1);
                }

                System.Threading.Monitor.Exit(this.oPadLockXCPDAQRawDataPacketQueue_3);
            }
            else if (oCommError.IsError || oCommError.AffectedDataBytesOrElements != 0)
            {
                if (bReadSeriallyToSoon & oCommError.ErrorCode == GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_TIMEOUT)
                {
                    iPacketCounter++;
                }
                else if (bReadSeriallyToSoon)
                {
                    iPacketErrorCounter++;
                }

                if (!this.bExitReadDataThread)
                {
                    if (iPacketCounter >= C_MAX_ALLOWED_DAQDATAREAD_TIMEOUTS)
                    {
                        this.CallTimeoutDelegate();
                    }
                    else
                    {
                        if (iPacketErrorCounter >= C_MAX_ALLOWED_MALFORMED_XCPPACKETS)
                        {
                            this.CallXCPPacketErrorDelegate();
                        }
                    }
                }
            }

            // Yields between reads; no pause is added, so the reader polls the device as fast as
            // it answers.
            System.Threading.Thread.Sleep(C_THREAD_RUNNING_SLEEP_TIME);
        }

        this.ShowAndLogDebugMessage("(1) ReadDAQAllDataThread stopped", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

        // Reached only when the loop ends normally; an aborted reader leaves the flag set.
        this.bReadDataThreadRunning = false;
    }

    //03.12.2018
    /// <summary>Safe enqueue of received data packets from XCP controlbox hardware interface.</summary>
    /// <datecreated>03/12/2018</datecreated>
    private void EnqueueBlockedRawDataPackets(GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData[] arBlockedDataReceiveBuffer)
    {
        // The lock is the one ParseBlockedRawDAQDataPacketThread takes before its Dequeue.
        Monitor.Enter(this.oPadLockBlockedXCPDAQRawDataPacketsQueue_2);

        this.BlockedXCPDAQRawDataQueue.Enqueue(arBlockedDataReceiveBuffer);

        Monitor.Exit(this.oPadLockBlockedXCPDAQRawDataPacketsQueue_2);
    }

    //03.12.2018
    /// <summary>Parses the received data.</summary>
    /// <DateCreated>12/11/2012</DateCreated>
    private void ParseBlockedRawDAQDataPacketThread()
    {
        // Drains batches from the blocked queue and splits each into single packets on the raw
        // packet queue; with an exit requested it stops after one pass that finds the queue empty.
        bool bQueueWasEmpty = false;

        GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData[] arBlockedDataReceiveBuffer;

        this.bParseBlockedRawDataThreadRunning = true;

        while (!(this.bExitParserThreadsImmediadely & this.bExitParserThread) & !(this.bExitParserThread & bQueueWasEmpty))
        {
            if (this.BlockedXCPDAQRawDataQueue.Count == 0)
            {
                bQueueWasEmpty = true;

                //if queue is empty -->Threadsleep -->check for exit condition;
                System.Threading.Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME);
            }
            else
            {
                bQueueWasEmpty = false;
                // The Count test is outside the lock, so Dequeue can find the queue empty; the
                // catch turns that into another loop pass, and finally releases the lock in every
                // case.
                System.Threading.Monitor.Enter(this.oPadLockBlockedXCPDAQRawDataPacketsQueue_2);

                try
                {
                    arBlockedDataReceiveBuffer = this.BlockedXCPDAQRawDataQueue.Dequeue();
                }
                catch (System.Exception)
                {
                    System.Threading.Thread.Sleep(C_THREAD_RUNNING_SLEEP_TIME);
                    continue;
                }
                finally
                {
                    System.Threading.Monitor.Exit(this.oPadLockBlockedXCPDAQRawDataPacketsQueue_2);
                }

                int iBlockedPacketCounter = 0;
                foreach (GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData oDataReceiveBuffer in arBlockedDataReceiveBuffer)
                {
                    // Each packet takes the raw queue lock separately, because
                    // EnqueueRawDataPacket does not lock on its own.
                    System.Threading.Monitor.Enter(this.oPadLockXCPDAQRawDataPacketQueue_3);
                    this.EnqueueRawDataPacket(oDataReceiveBuffer);
                    System.Threading.Monitor.Exit(this.oPadLockXCPDAQRawDataPacketQueue_3);

                    iBlockedPacketCounter++;
                    System.Threading.Thread.Sleep(C_THREAD_RUNNING_SLEEP_TIME);
                }
            }
        }

        this.ShowAndLogDebugMessage("(2) ParseBlockedRawDAQDataPacketThread stopped Thread: " + System.Threading.Thread.CurrentThread.Name, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

        this.bParseBlockedRawDataThreadRunning = false;
    }

    /// <summary>
    /// EnqueueXCPDAQData ---> original version (Device Tester)  EnqueueBlockedXCPDAQData
    /// </summary>
    /// <param name="btDataReceiveBuffer">StructBlockData</param>
    /// <DateCreated>12/11/2012</DateCreated>
    private void EnqueueRawDataPacket(GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData btDataReceiveBuffer)
    {
        // No lock is taken here; both shown callers hold oPadLockXCPDAQRawDataPacketQueue_3 around
        // this call.
        this.XCPDAQRawDataPacketQueue.Enqueue(btDataReceiveBuffer);
    }

    //03.12.2018
    /// <summary>Parses the received data.</summary>
    /// <DateCreated>12/11/2012</DateCreated>
    private void ParseCheckAndQueueRawDAQDataPacketThread()
    {
        // Takes single packets from the raw queue and sorts them: error packets go to the error
        // delegate, a success packet during a stop sets the flag StopThreads waits for, and every
        // other packet is decoded into a pre-parsed record by ParseAndQueueDAQParameterPacket.
        bool bQueueWasEmpty = false;

        this.bParseCheckAndQueueRawDAQDataPacketThreadRunning = true;

        while (!(this.bExitParserThreadsImmediadely & this.bExitParserThread) &
               !(this.bExitParserThread & bQueueWasEmpty))
        {
            // This Count test is unlocked and only decides between sleeping and trying; the test
            // under the lock below decides whether Dequeue is called.
            if (this.XCPDAQRawDataPacketQueue.Count == 0)
            {
                bQueueWasEmpty = true;

                //if queue is empty -->Threadsleep -->check for exit condition;
                System.Threading.Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME);
            }
            else
            {
                bQueueWasEmpty = false;

                System.Threading.Monitor.Enter(this.oPadLockXCPDAQRawDataPacketQueue_3);
                GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData oDataReceiveBuffer;
                if (this.XCPDAQRawDataPacketQueue.Count > 0)
                {
                    oDataReceiveBuffer = this.XCPDAQRawDataPacketQueue.Dequeue();

                    System.Threading.Monitor.Exit(this.oPadLockXCPDAQRawDataPacketQueue_3);
                }
                else
                {
                    // Reached when another consumer emptied the queue between the two tests; the
                    // lock is released before sleeping so the reader is not blocked.
                    System.Threading.Monitor.Exit(this.oPadLockXCPDAQRawDataPacketQueue_3);

                    //if queue is empty -->Threadsleep -->check for exit condition;
                    System.Threading.Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME);

                    continue;
                }

                byte[] btDAQMessageData = new byte[] { };

                // Null and empty blocks are skipped without logging and are not counted in
                // iParseCheckAndQueueRawDAQDataPacketThreadCnt.
                if (oDataReceiveBuffer.DataBlock == null)
                {
                    System.Threading.Thread.Sleep(C_THREAD_RUNNING_SLEEP_TIME);
                }
                else if (oDataReceiveBuffer.DataBlock.Length == 0)
                {
                    System.Threading.Thread.Sleep(C_THREAD_RUNNING_SLEEP_TIME);
                }
                else
                {
                    GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode oErrorPacketCode;

                    // CheckDataErrorMessage returning true marks an error packet; only otherwise
                    // is the block tested as a success reply.
                    if (!GarroVik.Communication.Base.CB.ControlBoxXCP.CheckDataErrorMessage(oDataReceiveBuffer.DataBlock, GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPStyle.Serial, out oErrorPacketCode, out btDAQMessageData))
                    {
                        bool bIsMstart_MstopSuccessPacket = GarroVik.Communication.Base.CB.ControlBoxXCP.CheckSuccessMessage(oDataReceiveBuffer.DataBlock, GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPStyle.Serial, out btDAQMessageData);

                        // Setting this flag also ends the reader loop through its third exit
                        // condition.
                        if (this.bReadSuccessMessageStopAll & bIsMstart_MstopSuccessPacket)
                        {
                            this.bReadSuccessMessageStopAllSuccessfully = true;
                            this.ShowAndLogDebugMessage("(3)     >>> ParseCheckAndQueueRawDAQDataPacketThread: Start_Stop_Sync OK Message RECEIVED !!! <<<", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
                        }
                        else
                        {
                            // Outside a stop, success packets take the same path as data packets
                            // and are handed to ParseAndQueueDAQParameterPacket.
                            if (this.bReadSuccessMessageStopAll)
                            {
                                this.ShowAndLogDebugMessage("(3) ParseCheckAndQueueRawDAQDataPacketThread: Waiting for Start_Stop_Sync OK Message (Enqueue)", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
                                this.ParseAndQueueDAQParameterPacket(oDataReceiveBuffer);
                            }
                            else
                            {
                                this.ShowAndLogDebugMessage("(3) ParseCheckAndQueueRawDAQDataPacketThread: Enqueue", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
                                this.ParseAndQueueDAQParameterPacket(oDataReceiveBuffer);
                            }
                        }
                    }
                    else
                    {
                        this.ShowAndLogDebugMessage("(3) ParseCheckAndQueueRawDAQDataPacketThread: Received error packet: " + BitConverter.ToString(oDataReceiveBuffer.DataBlock, 0), GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

                        // 18.11.2018
                        // it's just fed to a delegate..
                        this.CallErrorDelegate(oErrorPacketCode);
                    }

                    this.iParseCheckAndQueueRawDAQDataPacketThreadCnt++;

                    System.Threading.Thread.Sleep(C_THREAD_RUNNING_SLEEP_TIME);
                }
            }
        }

        this.ShowAndLogDebugMessage("(3) ParseCheckAndQueueRawDAQDataPacketThread stopped Thread: " + System.Threading.Thread.CurrentThread.Name, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

        this.bParseCheckAndQueueRawDAQDataPacketThreadRunning = false;
    }

    //03.12.2018
    /// <summary>Parses the received data.<br />
    /// Requeue received data in XCPDAQParameterQueue</summary>
    /// <DateCreated>12/11/2012</DateCreated>
    private void ParseAndQueueDAQParameterPacket(GarroVik.Communication.Base.CB.ControlBoxXCP.StructBlockData btDataReceiveBuffer)
    {
        // Decodes the packet header according to the identification field type, takes the
        // timestamp from the first ODT of a cycle or reuses the list's last one, strips header and
        // timestamp and queues the rest with its list, ODT, block and packet numbers. Packets with
        // unknown PIDs, unknown layouts or too few bytes for the timestamp are dropped.
        int iODTAbsolutePID = 0;
        int iDAQList = 0, iODTList = 0;

        byte[] btDAQMeasurementReceiveBuffer = new byte[] { };

        bool bIsFirstODTPackage = false;
        int iTimeStampSize = 0;

        UInt32 u32TimeStamp = 0;

        StructXCPDAQData oXCPDAQPtr;
        switch (this.IdentificationFieldType)
        {
            case GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.ABSOLUTE_ODT_NUMBER:
                {
                    // Absolute mode: byte 0 is the ODT number across all lists. With first PIDs
                    // {0:0, 1:3}, PID 3 maps to list 1 and is its first ODT, so its timestamp is
                    // read; PID 4 maps to list 1 and reuses that timestamp.
                    iODTAbsolutePID = btDataReceiveBuffer.DataBlock[0];

                    if (!this.ODTDAQAssignment.ContainsKey(iODTAbsolutePID))
                    {
                        return; // packet without any fitting PID assignment
                    }

                    iDAQList = this.ODTDAQAssignment[iODTAbsolutePID];
                    iODTList = iODTAbsolutePID;

                    if (this.DAQFirstPID.ContainsKey(iDAQList))
                    {
                        bIsFirstODTPackage = (iODTAbsolutePID == this.DAQFirstPID[iDAQList]);
                    }
                    break;
                }

            case GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_BYTE:
                {
                    // Byte layout: byte 0 is the list-relative ODT and byte 1 the list number, so
                    // ODT 0 carries the timestamp.
                    iODTAbsolutePID = btDataReceiveBuffer.DataBlock[0];
                    iDAQList = btDataReceiveBuffer.DataBlock[1];
                    iODTList = iODTAbsolutePID;

                    bIsFirstODTPackage = (iODTAbsolutePID == 0);
                    break;
                }

            case GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD:
                {
                    iODTAbsolutePID = btDataReceiveBuffer.DataBlock[0];
                    // The list number is little-endian in bytes 1 and 2: 0x02 in byte 1 and 0x01
                    // in byte 2 give 0x0102 = 258.
                    iDAQList = (btDataReceiveBuffer.DataBlock[2] << 8) + btDataReceiveBuffer.DataBlock[1];
                    iODTList = iODTAbsolutePID;

                    bIsFirstODTPackage = (iODTAbsolutePID == 0);
                    break;
                }

            case GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.RELATIVE_ODT_NUMBER_ABSOLUTE_DAQ_LIST_NUMBER_WORD_ALIGNED:
                {
                    iODTAbsolutePID = btDataReceiveBuffer.DataBlock[0];
                    iDAQList = (btDataReceiveBuffer.DataBlock[3] << 8) + btDataReceiveBuffer.DataBlock[2];
                    iODTList = iODTAbsolutePID;

                    bIsFirstODTPackage = (iODTAbsolutePID == 0);
                    break;
                }

            default:
                {
                    // An unrecognised layout drops the packet, since neither list nor ODT can be
                    // determined.
                    return;
                }
        }

        if (bIsFirstODTPackage && this.TimeStampSupported)
        {
            // The enum's numeric value serves as the timestamp's byte count, both for the reads
            // below and for stripping the timestamp from the data.
            iTimeStampSize = ((byte)this.TimeStampSize);
            try
            {
                switch (this.TimeStampSize)
                {
                    case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampSize.ONE_BYTE:
                        {
                            // The timestamp starts right after the header; with a 2-byte header
                            // and TWO_BYTES, bytes 0x10 0x27 at positions 2 and 3 give 0x2710 =
                            // 10000 on a little-endian host, since BitConverter uses the machine's
                            // byte order.
                            u32TimeStamp = Convert.ToUInt32(btDataReceiveBuffer.DataBlock[this.iPIDDAQLength]);
                            break;
                        }

                    case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampSize.TWO_BYTES:
                        {
                            u32TimeStamp = Convert.ToUInt32(BitConverter.ToUInt16(btDataReceiveBuffer.DataBlock, this.iPIDDAQLength));
                            break;
                        }

                    case GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampSize.FOUR_BYTES:
                        {
                            u32TimeStamp = BitConverter.ToUInt32(btDataReceiveBuffer.DataBlock, this.iPIDDAQLength);
                            break;
                        }
                }
            }
            catch (System.Exception)
            {
                // A packet too short for its timestamp makes the read throw, and the packet is
                // dropped.
                return;
            }
        }

        //---
        if (bIsFirstODTPackage && u32TimeStamp >= 0)
        {
            // The first ODT's timestamp replaces the stored value for its list, so the later ODTs
            // of the same cycle take it in the else branch below.
            if (this.DAQListTimeStamp.ContainsKey(iDAQList))
            {
                this.DAQListTimeStamp.Remove(iDAQList);
            }

            if (!this.DAQListTimeStamp.ContainsKey(iDAQList))
            {
                this.DAQListTimeStamp.Add(iDAQList, u32TimeStamp);
            }
        }
        else
        {
            if (DAQListTimeStamp.ContainsKey(iDAQList))
            {
                u32TimeStamp = DAQListTimeStamp[iDAQList];
            }
            else
            {
                // StartDAQ seeds keys 0 to the list count, so only list numbers beyond that reach
                // this drop.
                return;// packets without timestamps can't processed furthermore
            }
        }
        //---

        btDAQMeasurementReceiveBuffer = new byte[btDataReceiveBuffer.DataBlock.Length - 1 - this.PIDDAQLength - iTimeStampSize + 1];
        // The payload buffer above is DataBlock.Length − PIDDAQLength − timestamp bytes long,
        // since the −1 and +1 cancel: a 12-byte first-ODT packet with a 1-byte header and 2-byte
        // timestamp leaves 9 bytes, and a later ODT of the same size keeps 11.
        oXCPDAQPtr = new()
        {
            DAQList = iDAQList,
            ODTList = iODTList,
            BlockNumber = btDataReceiveBuffer.BlockNr,
            PacketCounter = btDataReceiveBuffer.PacketCounter,
            TimeStamp = u32TimeStamp
        };

        // -1 for the PID byte
        // refers always to BYTES and not to bits!!(CL-version 1)

        // ParseDataPacket
        Array.Copy(btDataReceiveBuffer.DataBlock, (this.iPIDDAQLength + iTimeStampSize), btDAQMeasurementReceiveBuffer, 0, btDataReceiveBuffer.DataBlock.Length - this.iPIDDAQLength - iTimeStampSize);

        // Payload offsets now start at the first measurement byte, which is the origin the
        // packing's ODTEntryOffset values count from.
        oXCPDAQPtr.DAQData = btDAQMeasurementReceiveBuffer;

        if (u32TimeStamp >= 0)
        {
            // The log line after the lock reads Count only for the message.
            Monitor.Enter(oPadLockPreParsedXCPDAQParameterQueue_4);
            this.PreParsedXCPDAQParameterQueue.Enqueue(oXCPDAQPtr);
            Monitor.Exit(oPadLockPreParsedXCPDAQParameterQueue_4);

            ShowAndLogDebugMessage("\r\nParseAndQueueDAQParameterPacket: XCPDAQParameterQueue enqueue - Queue Elements: " + PreParsedXCPDAQParameterQueue.Count.ToString() + "\r\n", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
        }
    }

    //03.12.2018.
    /// <summary>Thread to requeue received data in XCPDAQParameterQueue</summary>
    /// <DateCreated>12/11/2012</DateCreated>
    private void ParseXCPDAQParameterDataQueueThread()
    {
        // Drains pre-parsed records, turns their timestamps into a running tick count, decodes
        // every measurement of the record's ODT and passes each value to the enqueue delegate.
        bool bQueueWasEmpty = false;

        // Running elapsed tick count for this thread, built up from all packets of all lists and
        // starting at 0 each time the thread starts.
        UInt64 u64TimeStamp = 0;

        this.bParseXCPDAQParameterDataQueueThreadRunning = true;

        while (!(this.bExitParserThreadsImmediadely & this.bExitParserThread) & !(this.bExitParserThread & bQueueWasEmpty))
        {
            if (this.PreParsedXCPDAQParameterQueue.Count == 0)
            {
                bQueueWasEmpty = true;

                //if queue is empty -->Threadsleep -->check for exit condition;
                System.Threading.Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME);
            }
            else
            {
                bQueueWasEmpty = false;

                StructXCPDAQData oXCPDAQRawDataPtr;

                // This second Count check can differ from the first one, so it is repeated under
                // the lock before Dequeue.
                System.Threading.Monitor.Enter(oPadLockPreParsedXCPDAQParameterQueue_4);
                if (this.PreParsedXCPDAQParameterQueue.Count > 0)
                {
                    oXCPDAQRawDataPtr = this.PreParsedXCPDAQParameterQueue.Dequeue();
                    System.Threading.Monitor.Exit(oPadLockPreParsedXCPDAQParameterQueue_4);
                }
                else
                {
                    // This branch can only run if Count changed between the two checks. It
                    // releases the lock taken before the check.
                    System.Threading.Monitor.Exit(oPadLockPreParsedXCPDAQParameterQueue_4);

                    //if queue is empty -->Threadsleep -->check for exit condition;
                    System.Threading.Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME);

                    continue;
                }

                this.iParseXCPDAQParameterDataQueueThreadCnt++;

                int iDAQList = oXCPDAQRawDataPtr.DAQList;
                int iODTList = oXCPDAQRawDataPtr.ODTList;
                UInt32 u32TimeStamp = oXCPDAQRawDataPtr.TimeStamp;
                UInt64 u64BlockNumber = oXCPDAQRawDataPtr.BlockNumber;
                int iPacketCounter = oXCPDAQRawDataPtr.PacketCounter;
                byte[] btDataBlock = oXCPDAQRawDataPtr.DAQData;

                #region Access Dictionaries

                // Records for lists or ODTs missing from DAQODTList are dropped without a log
                // entry.
                if (this.DAQODTList.ContainsKey(iDAQList))
                {
                    if (this.DAQODTList[iDAQList].ContainsKey(iODTList))
                    {
                        #region Parse for each ODTList Entry

                        // With bSingleThread true every record is handled; otherwise a record is
                        // accepted only if its block number is not older than the last handled one
                        // and its packet counter is not smaller, because | binds looser than &
                        // here.
                        bool bHandlePacket = this.bSingleThread | u64BlockNumber >= oTimeStamp.BlockNumber & !(iPacketCounter < oTimeStamp.PacketNumber); //04.12.2018 // if new block -- accept and no older packet counter!!!

                        if (bHandlePacket)
                        {
                            // A smaller timestamp is read as one wrap: with MaxTimeStampSize
                            // 65535, a previous value 65000 and a new value 200, 65535 − 65000 +
                            // 200 = 735 ticks are added. Equal timestamps add nothing.
                            if (u32TimeStamp < oTimeStamp.TimeStamp)
                            {
                                //Overflow was occurred now ...at this point there might be more overruns possible and not noctices (shorttask, trigger ...)
                                u64TimeStamp = u64TimeStamp + Convert.ToUInt64(MaxTimeStampSize - oTimeStamp.TimeStamp + u32TimeStamp);
                            }
                            else if (u32TimeStamp > oTimeStamp.TimeStamp)
                            {
                                u64TimeStamp = u64TimeStamp + Convert.ToUInt64(u32TimeStamp - oTimeStamp.TimeStamp);
                            }

                            // The handled record becomes the reference for the next record's
                            // elapsed ticks, whatever list it belongs to.
                            oTimeStamp = new()
                            {
                                TimeStamp = u32TimeStamp,
                                BlockNumber = u64BlockNumber,
                                PacketNumber = iPacketCounter
                            };
                        }
                        else
                        {
                            this.ShowAndLogDebugMessage("\r\n(4) ParseXCPDAQParameterDataQueueThread: packet not handled for now!!!\r\n", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

                            //Wait for other packets to calculate real timestamps
                            System.Threading.Thread.Sleep(C_THREAD_WAITING_SLEEP_TIME);

                            continue;
                        }

                        // Elapsed ticks times TimeStampFactor give milliseconds: 735 ticks at 0.01
                        // give 7.35; if the product cannot be converted to decimal, Time becomes
                        // -1.
                        decimal dS;
                        try
                        {
                            dS = (decimal)(u64TimeStamp * this.TimeStampFactor);
                        }
                        catch (Exception)
                        {
                            dS = -1;
                        }

                        // Each ODT entry holds one key with its byte offset in the payload and the
                        // measurements sharing that entry.
                        foreach (KeyValuePair<int, SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>>> oodtEntry in this.DAQODTList[iDAQList][iODTList])
                        {
                            if (oodtEntry.Value.Count >= 1)
                            {
                                int test = oodtEntry.Key;

                                StructXCPDAQODTEntryData test2 = oodtEntry.Value.Keys[0];
                                List<IXCPDAQMeasurement> xCPDAQMeasurements = oodtEntry.Value.Values[0];

                                // single measurement
                                // collect StructDriveTestMeasurementValue for enque event
                                foreach (IXCPDAQMeasurement oXCPDAQUsedParameter in xCPDAQMeasurements)
                                {
                                    StructDriveTestParameterValues oDTMeasurementParameterValue = new();

                                    oDTMeasurementParameterValue.Parameter = oXCPDAQUsedParameter;
                                    oDTMeasurementParameterValue.TimeStamp = u64TimeStamp;
                                    oDTMeasurementParameterValue.Time = (double) dS;

                                    bool bSigned = oXCPDAQUsedParameter.IXCPDAQParameter.Signed;
                                    int ODTEntryNumber = oXCPDAQUsedParameter.ODTEntryNumber;
                                    int iODTEntryByteIndex = oXCPDAQUsedParameter.ODTEntryByteIndex;
                                    int iByteRange = oXCPDAQUsedParameter.IXCPDAQParameter.UsedBytes;
                                    string sBitStartMask = oXCPDAQUsedParameter.IXCPDAQParameter.BitMask;
                                    int iBitStart = oXCPDAQUsedParameter.IXCPDAQParameter.BitOffset;

                                    double dYValue;
                                    Int64 i64YValue = 0;
                                    UInt64 u64YValue = 0;

                                    // Byte position = entry offset within the ODT payload + the
                                    // measurement's offset within the entry; offset 4 and byte
                                    // index 2 read from payload[6]. A measurement whose bytes
                                    // would run past the payload is skipped for this record.
                                    int iNewODTEntryOffset = test2.ODTEntryOffset + iODTEntryByteIndex;

                                    //sicherheitsabfrage
                                    if ((iNewODTEntryOffset + iByteRange) <= btDataBlock.Length)
                                    {
                                        if (bSigned)
                                        {
                                            switch (iByteRange)
                                            {
                                                case 1:
                                                    // The raw value is masked with the hex mask and
                                                    // shifted right by BitOffset. For example, byte 0x2B
                                                    // with mask "F0" and offset 4 gives 0x02 = 2. The
                                                    // mask string is parsed again for every sample.
                                                    i64YValue = ((sbyte)btDataBlock[iNewODTEntryOffset] & SByte.Parse(sBitStartMask, NumberStyles.HexNumber)) >> iBitStart;

                                                    break;

                                                case 2:
                                                    // The mask is parsed as hex into the same width, so
                                                    // "FFFF" parses to -1 for Int16 and keeps all 16
                                                    // bits, which are then sign-extended.
                                                    i64YValue = (BitConverter.ToInt16(btDataBlock, iNewODTEntryOffset) & Int16.Parse(sBitStartMask, NumberStyles.HexNumber)) >> iBitStart;

                                                    break;

                                                case 4:
                                                    i64YValue = (BitConverter.ToInt32(btDataBlock, iNewODTEntryOffset) & Int32.Parse(sBitStartMask, NumberStyles.HexNumber)) >> iBitStart;

                                                    break;

                                                case 8:
                                                    i64YValue = (BitConverter.ToInt64(btDataBlock, iNewODTEntryOffset) & Int64.Parse(sBitStartMask, NumberStyles.HexNumber)) >> iBitStart;

                                                    break;

                                                // Sizes other than 1, 2, 4 and 8 bytes skip this
                                                // measurement through continue, which moves to the
                                                // next measurement in the loop.
                                                default:
                                                    i64YValue = 0;
                                                    continue;
                                            }

                                            // Calculate converts the masked and shifted raw
                                            // integer into the measurement's physical value.
                                            dYValue = (double)oXCPDAQUsedParameter.IXCPDAQParameter.Calculate(i64YValue);
                                        }
                                        else
                                        {
                                            switch (iByteRange)
                                            {
                                                case 1:
                                                    // Unsigned path: the same mask-and-shift as the
                                                    // signed one, without sign extension, widened to
                                                    // UInt64 before calculation.
                                                    u64YValue = Convert.ToUInt64((btDataBlock[iNewODTEntryOffset] & Byte.Parse(sBitStartMask, NumberStyles.HexNumber)) >> iBitStart);

                                                    break;

                                                case 2:
                                                    u64YValue = Convert.ToUInt64((BitConverter.ToUInt16(btDataBlock, iNewODTEntryOffset) & UInt16.Parse(sBitStartMask, NumberStyles.HexNumber)) >> iBitStart);

                                                    break;

                                                case 4:
                                                    u64YValue = Convert.ToUInt64((BitConverter.ToUInt32(btDataBlock, iNewODTEntryOffset) & UInt32.Parse(sBitStartMask, NumberStyles.HexNumber)) >> iBitStart);

                                                    break;

                                                case 8:
                                                    u64YValue = (BitConverter.ToUInt64(btDataBlock, iNewODTEntryOffset) & UInt64.Parse(sBitStartMask, NumberStyles.HexNumber)) >> iBitStart;

                                                    break;

                                                default:
                                                    u64YValue = 0;
                                                    continue;
                                            }

                                            dYValue = (double)oXCPDAQUsedParameter.IXCPDAQParameter.Calculate(u64YValue);
                                        }

                                        // Set: StructDriveTestMeasurementValue
                                        oDTMeasurementParameterValue.YValue = dYValue;
                                        // RawArray keeps the unmasked bytes as received,
                                        // independent of the mask and offset applied to YValue.
                                        oDTMeasurementParameterValue.RawArray = new byte[iByteRange];
                                        Array.Copy(btDataBlock, iNewODTEntryOffset, oDTMeasurementParameterValue.RawArray, 0, iByteRange);

                                        // Signal new data to UI
                                        this.CallEnqueueDTMeasurementDelegate(oDTMeasurementParameterValue);
                                    }
                                }
                            }
                        }

                        #endregion
                    }
                }

                #endregion Access Dictionaries

                // Yields after each record without adding delay.
                System.Threading.Thread.Sleep(C_THREAD_RUNNING_SLEEP_TIME);
            }
        }

        this.ShowAndLogDebugMessage("(4) ParseXCPDAQParameterDataQueueThread stopped  - Thread: " + System.Threading.Thread.CurrentThread.Name, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

        this.bParseXCPDAQParameterDataQueueThreadRunning = false;
    }

    #region Debug

    /// <summary>
    /// Does the test parsing DAQODT parameter.
    /// </summary>
    /// <DateCreated>12/11/2012</DateCreated>
    public void DoTestParsingDAQODTParameter()
    {
        // Replaces the device info with fixed values (timestamps supported, entries up to 17
        // bytes, TWO_BYTES timestamps, granularity 1), keeping the other fields, times one packing
        // run and logs the milliseconds; the packing result is not checked, and afterwards these
        // values stand in place of what InitDAQ read.
        this.SGetDAQProcessorInfo.DAQProperties = new GarroVik.Communication.Base.CB.ControlBoxXCP.StructGetDAQProcessorInfo.StructDAQProperties(this.SGetDAQProcessorInfo.DAQProperties)
        {
            Timestamp_SUPPORTED = true
        };

        this.SGetDAQResolutionInfo = new GarroVik.Communication.Base.CB.ControlBoxXCP.StructGetDAQResolutionInfo(this.SGetDAQResolutionInfo)
        {
            MaxODTEntrySize_DAQ = 17,
            TimeStampMode = new StructTimeStampMode(this.SGetDAQResolutionInfo.TimeStampMode)
            {
                Size = GarroVik.Communication.Base.CB.ControlBoxXCP.ETimeStampSize.TWO_BYTES
            },
            GranularityODTEntrySize_DAQ = 1
        };

        Stopwatch TIMER = new();

        TIMER.Start();
        this.ParseDriveTestParameterToDAQODTParameter();
        TIMER.Stop();

        this.ShowAndLogDebugMessage("DoTestParsingDAQODTParameter: " + TIMER.ElapsedMilliseconds.ToString(), GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
    }
    
    /// <summary>
    /// Parses the measurement and uses them as XCP DAQ/ODT compliant parameters.
    /// </summary>
    private GarroVik.Communication.Base.DataTypes.SCommunicationError ParseDriveTestParameterToDAQODTParameter()
    {
        // Packs the measurement map in four stages: group by time interval and address, size each
        // address as one ODT entry, merge adjacent addresses into larger entries, and distribute
        // the entries over ODTs largest first. DAQODTList is replaced only in the last stage, so
        // an error before it leaves the previous table in place.
        GarroVik.Communication.Base.DataTypes.SCommunicationError oCommError = new();

        //Rebuld htDAQIndex2TimeInterval
        this.htDAQIndex2TimeInterval = new Dictionary<int, EDAQTimeInterval>();

        // DAQTimeInterval - TimeBase - SortedList
        SortedList<EDAQTimeInterval, SortedList<int, List<IXCPDAQMeasurement>>> cmcpDAQPars = new();

        // Assign each measurement to a timebase DAQTimeInterval
        // Create measurmentparameterassembly
        // Key: EDAQTimeInterval (Enum value of the DAQ time config - time base of the measurement)
        // Key1: Int: Measurement - address
        // Value: List<IXCPDAQMeasurement> - List of all corresponding measurement parameter that are located at the same address
        foreach (KeyValuePair<string, IXCPDAQMeasurement> parameter in this.DriveTestMeasurementDAQ)
        {
            // Setup parameter DAQ assembly - along the time base and memory address and module/parameters
            if (!cmcpDAQPars.ContainsKey(parameter.Value.IXCPDAQParameter.DAQTimeInterval))
            {
                // Grouping by time interval, one DAQ list each; measurements at the same address
                // share one list of measurements.
                cmcpDAQPars.Add(parameter.Value.IXCPDAQParameter.DAQTimeInterval, new SortedList<int, List<IXCPDAQMeasurement>>());
            }

            if (!cmcpDAQPars[parameter.Value.IXCPDAQParameter.DAQTimeInterval].ContainsKey(parameter.Value.IXCPDAQParameter.Address))
            {
                cmcpDAQPars[parameter.Value.IXCPDAQParameter.DAQTimeInterval].Add(parameter.Value.IXCPDAQParameter.Address, new List<IXCPDAQMeasurement>());
            }

            cmcpDAQPars[parameter.Value.IXCPDAQParameter.DAQTimeInterval][parameter.Value.IXCPDAQParameter.Address].Add(parameter.Value);
        }

        // Each used time base requires one DAQ list
        if (cmcpDAQPars.Count > GarroVik.Communication.Base.CB.ControlBoxXCP.C_MAX_SUPPORTED_DAQLISTS)
        {
            // Rejected before anything is built, because each time interval needs its own DAQ
            // list.
            return new GarroVik.Communication.Base.DataTypes.SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_UNEXP_PARAM);
        }

        // Create DAQ assembly for preparation of an entry list
        // Key: int - used DAQ list indexes
        // Key1: int - memory address
        // Key2: int - ODT entry byte size
        // Value: List<IXCPDAQMeasurement> - List of all requested measurement parameters
        SortedList<int, SortedList<int, SortedList<int, List<IXCPDAQMeasurement>>>> oDAQLists = new();

        // List indices follow the sorted order of the intervals, so the first interval in sort
        // order becomes list 0 and GetDAQListEventNumber later maps it to its event channel.
        this.htDAQIndex2TimeInterval = new Dictionary<int, EDAQTimeInterval>();
        int iDAQList = 0;
        // for each DAQ time base -> build up a DAQ list
        foreach (KeyValuePair<EDAQTimeInterval, SortedList<int, List<IXCPDAQMeasurement>>> oDAQ in cmcpDAQPars)
        {
            // oDAQ.Key = EDAQTimeInterval DAQ-Timebase
            EDAQTimeInterval oEDAQTimeInterval = oDAQ.Key;

            if (!this.htDAQIndex2TimeInterval.ContainsKey(iDAQList))
            {
                this.htDAQIndex2TimeInterval.Add(iDAQList, oEDAQTimeInterval);
            }

            if (!oDAQLists.ContainsKey(iDAQList))
            {
                oDAQLists.Add(iDAQList, new SortedList<int, SortedList<int, List<IXCPDAQMeasurement>>>());
            }

            int iByteEntrySize;
            foreach (KeyValuePair<int, List<IXCPDAQMeasurement>> oMemoryAddress in oDAQ.Value) //<key:address, Value:List<IXCPDAQMeasurement>>
            {
                iByteEntrySize = 0;
                int iMemoryAddress = oMemoryAddress.Key;
                List<IXCPDAQMeasurement> oParameters = oMemoryAddress.Value;

                foreach (IXCPDAQMeasurement oModuleParameter in oMemoryAddress.Value)
                {
                    // The address's entry size is the largest byte count among its measurements at
                    // the device granularity; a 1-byte and a 4-byte measurement at the same
                    // address give 4.
                    int iODTEntryByteCount = oModuleParameter.GetODTEntryByteCount(this.ODT_Granularity);

                    if (iByteEntrySize < iODTEntryByteCount)
                    {
                        iByteEntrySize = iODTEntryByteCount;
                    }
                }

                // An address whose entry would exceed the device's maximum ODT entry size fails
                // the whole packing.
                if (this.ODT_Entry_Size < iByteEntrySize)
                {
                    return new GarroVik.Communication.Base.DataTypes.SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_UNEXP_PARAM);
                }

                if (!oDAQLists[iDAQList].ContainsKey(iMemoryAddress))
                {
                    oDAQLists[iDAQList].Add(iMemoryAddress, new SortedList<int, List<IXCPDAQMeasurement>>());
                }

                // Each address gets exactly one size key, which the merge stage reads as Keys[0].
                oDAQLists[iDAQList][iMemoryAddress].Add(iByteEntrySize, oParameters);
            }

            iDAQList++;
        }

        // Combine adjacent memory addresses into one ODTEntry
        // Key: int - DAQ list index
        // Key1: int - ODT entry index
        // Key2: int - ODT entry byte size
        // Value: List<IXCPDAQMeasurement> - measurements of the ODT entry
        SortedList<int, SortedList<int, SortedList<int, List<IXCPDAQMeasurement>>>> oNewDAQODTList = new();

        int iDAQEntryIndex;

        foreach (KeyValuePair<int, SortedList<int, SortedList<int, List<IXCPDAQMeasurement>>>> oDAQListEntries in oDAQLists)
        {
            // Merging walks addresses in ascending order: when the next address starts where the
            // current one ends and the combined size fits, it joins the current entry. With
            // ODT_Entry_Size 17 and a timestamp value of 2, 0x100 (2 bytes) and 0x102 (4 bytes)
            // merge into one 6-byte entry, while 0x106 (12 bytes) gives 18 > 17 and opens entry 1.
            iDAQEntryIndex = oDAQListEntries.Key; // we are merely re-creating the corrected list
            oNewDAQODTList.Add(iDAQEntryIndex, new SortedList<int, SortedList<int, List<IXCPDAQMeasurement>>>());

            int iModuleCounter = 0;
            bool newOdtEntryFlag = true;
            bool bCombineODTEntry = false;
            int iODTEntryEntry = 0;

            foreach (KeyValuePair<int, SortedList<int, List<IXCPDAQMeasurement>>> oMemoryAddress in oDAQListEntries.Value)
            {
                int iTmpByteCounter = oMemoryAddress.Key;
                int iModuleParameter = oMemoryAddress.Value.Keys[0];
                List<IXCPDAQMeasurement> oTmpDAQODTEntryData = oMemoryAddress.Value.Values[0];

                if (bCombineODTEntry)
                {
                    // Combine with the current ODTEntry
                    int tmpODTEntryParameterCount = oNewDAQODTList[iDAQEntryIndex][iODTEntryEntry].Keys[0] + iModuleParameter;
                    List<IXCPDAQMeasurement> tmpODTEntryParameters = oNewDAQODTList[iDAQEntryIndex][iODTEntryEntry].Values[0];
                    tmpODTEntryParameters.AddRange(oTmpDAQODTEntryData);

                    // The entry's size is its key, so the grown size is stored by removing the
                    // single key and adding the sum with the combined measurement list.
                    oNewDAQODTList[iDAQEntryIndex][iODTEntryEntry].RemoveAt(0);
                    oNewDAQODTList[iDAQEntryIndex][iODTEntryEntry].Add(tmpODTEntryParameterCount, tmpODTEntryParameters);
                }
                else
                {
                    if (!oNewDAQODTList[iDAQEntryIndex].ContainsKey(iODTEntryEntry))
                    {
                        oNewDAQODTList[iDAQEntryIndex].Add(iODTEntryEntry, new SortedList<int, List<IXCPDAQMeasurement>>());
                    }

                    oNewDAQODTList[iDAQEntryIndex][iODTEntryEntry].Add(iModuleParameter, oTmpDAQODTEntryData);
                }

                bCombineODTEntry = false;

                // Look forward to the next entry and check whether it is in sequential order and combine the memory based structures to one OTDEntry
                int iNextMemoryAddress = -1;
                int iNextModParameter = 0;

                if (oDAQListEntries.Value.Keys.Count > iModuleCounter + 1)
                {
                    iNextMemoryAddress = oDAQListEntries.Value.Keys[iModuleCounter + 1];
                    iNextModParameter = oDAQListEntries.Value.Values[iModuleCounter + 1].Keys[0];
                }

                // Adjacency is tested from the current address plus its own size, not from the
                // start of the merged entry.
                if ((iNextMemoryAddress > -1) && (iTmpByteCounter + iModuleParameter == iNextMemoryAddress))
                {
                    // if there is sufficient space for one entry

                    //for timestamp extra
                    if (!newOdtEntryFlag)
                    {
                        // After the first address the full entry size is available for merging.
                        if ((oNewDAQODTList[iDAQEntryIndex][iODTEntryEntry].Keys[0] + iNextModParameter) <= ODT_Entry_Size) // Combines all dataSizes of adjacent parameters - what ever they are - and organizes them into one ODTEntries if they fit
                        {
                            bCombineODTEntry = true;
                        }
                    }
                    else
                    {
                        // Only the look-ahead from the list's first address reserves the timestamp
                        // bytes.
                        if ((oNewDAQODTList[iDAQEntryIndex][iODTEntryEntry].Keys[0] + iNextModParameter) <= ODT_Entry_Size - (Int16)this.TimeStampSize) //If ODT_Entry is a new one parameter my have to be organized into as a fresh and new
                        {
                            bCombineODTEntry = true;
                        }
                    }
                }

                // Without a merge the next address opens a new entry index.
                if (!bCombineODTEntry)
                {
                    // Only one ODTEntry
                    iODTEntryEntry++;
                }

                newOdtEntryFlag = false;
                iModuleCounter++;
            } // foreach module parameter
        }

        // Distribute the ODT entries over the ODT lists
        {
            // Distribution: per list, entries are grouped by size and placed largest first into
            // the first ODT with room, each ODT holding up to ODT_Entry_Size bytes and the
            // starting ODT reserving the timestamp bytes; every placed entry gets its list, ODT,
            // entry number, base address, size and byte offset.
            this.DAQODTList = new SortedList<int, SortedList<int, SortedList<int, SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>>>>>();
            int internalIteratorODT = 0;
            int iMeasurementCounter = 0;

            // DAQListCnt
            foreach (KeyValuePair<int, SortedList<int, SortedList<int, List<IXCPDAQMeasurement>>>> daqlistKD in oNewDAQODTList)
            {
                int daqAdresspackCnt = daqlistKD.Key;

                // collect all ODT entries sorted by their size
                SortedList<int, SortedList<int, List<IXCPDAQMeasurement>>> mDataBatch = new SortedList<int, SortedList<int, List<IXCPDAQMeasurement>>>();
                foreach (KeyValuePair<int, SortedList<int, List<IXCPDAQMeasurement>>> oODTEntry in daqlistKD.Value)
                {
                    int iODTEntryIndex = oODTEntry.Key;
                    foreach (KeyValuePair<int, List<IXCPDAQMeasurement>> odtDataBlocks in oODTEntry.Value)
                    {
                        int kRange = odtDataBlocks.Key;
                        List<IXCPDAQMeasurement> oParameters = odtDataBlocks.Value;

                        if (!mDataBatch.ContainsKey(kRange))
                        {
                            mDataBatch.Add(kRange, new SortedList<int, List<IXCPDAQMeasurement>>());
                        }

                        // Within a size group, entries stay keyed by their merge-stage index,
                        // which is unique per list.
                        mDataBatch[kRange].Add(iODTEntryIndex, oParameters);
                    }
                }

                this.DAQODTList.Add(daqAdresspackCnt, new SortedList<int, SortedList<int, SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>>>>());

                // lookup index of the used size of all odt_lists
                SortedList<int, SortedList<int, int>> odtEntryLength = new SortedList<int, SortedList<int, int>>()
                {{
                     daqAdresspackCnt, new SortedList<int, int>()
                }};

                // function to fill ODTEntries independend of the IdentificationFieldType
                int absoluteODT;
                // Absolute mode starts this list's ODT keys after the previous list's last key;
                // relative modes start every list at key 0.
                if (this.IdentificationFieldType == GarroVik.Communication.Base.CB.ControlBoxXCP.EIdentificationFieldType.ABSOLUTE_ODT_NUMBER)
                {
                    absoluteODT = internalIteratorODT;
                }
                else
                {
                    absoluteODT = 0;
                }

                // offsets of the ODT entries within an odt_list
                Dictionary<int, int> odtEntryOffset = new Dictionary<int, int>();

                //-------------------------------------------------
                // over all ODT's and ENTRIES, largest entries first
                for (int internalAddIndex = mDataBatch.Count - 1; internalAddIndex >= 0; internalAddIndex--)
                {
                    // Walking the size keys from the highest index down places the largest entries
                    // first.
                    int iODTEntrySize = mDataBatch.Keys[internalAddIndex];

                    foreach (KeyValuePair<int, List<IXCPDAQMeasurement>> mSortedParam in mDataBatch.Values[internalAddIndex])
                    {
                        List<IXCPDAQMeasurement> oDAQMeasurementParameter = mSortedParam.Value;

                        bool bUsed = false;

                        int internalOdtList = absoluteODT;

                        iMeasurementCounter = 0;

                        // find a place that fits to your size-requierement
                        // over all odt_lists to fit the ODT_Entry size and store the address
                        while (!bUsed & (internalOdtList < 255))
                        {
                            // add a new odt_list
                            if (!this.DAQODTList[daqAdresspackCnt].ContainsKey(internalOdtList))
                            {
                                // ODTs and their fill counters are created lazily when the search
                                // first reaches them.
                                this.DAQODTList[daqAdresspackCnt].Add(internalOdtList, new SortedList<int, SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>>>());
                            }

                            if (!odtEntryLength[daqAdresspackCnt].ContainsKey(internalOdtList))
                            {
                                odtEntryLength[daqAdresspackCnt].Add(internalOdtList, 0);
                            }

                            // With ODT_Entry_Size 17 and a timestamp value of 2, the starting ODT
                            // accepts up to 15 bytes and later ODTs 17: entries of 12 and then 6
                            // bytes put the 12 in the starting ODT, and the 6 moves on because 12
                            // + 6 = 18 > 15.
                            if (odtEntryLength[daqAdresspackCnt][internalOdtList] < ODT_Entry_Size)
                            {
                                // when filling the first odt_list, reserve the timestamp size
                                if ((internalOdtList == absoluteODT) && (odtEntryLength[daqAdresspackCnt][internalOdtList] + iODTEntrySize <= ODT_Entry_Size - (Int16)this.TimeStampSize) ||

                                    (internalOdtList > absoluteODT) && (odtEntryLength[daqAdresspackCnt][internalOdtList] + iODTEntrySize <= ODT_Entry_Size))
                                {
                                    // add the ODT _Entry size to the lookt up index
                                    odtEntryLength[daqAdresspackCnt][internalOdtList] += iODTEntrySize;

                                    // The entry's base address is the lowest address among its
                                    // measurements, and the value 0 marks no address found yet.
                                    int uMinAdress = 0;
                                    foreach (IXCPDAQMeasurement ixcpDAQParameter in oDAQMeasurementParameter)
                                    {
                                        // finds minimum address
                                        if (uMinAdress == 0)
                                        {
                                            uMinAdress = ixcpDAQParameter.IXCPDAQParameter.Address;
                                        }
                                        else if (uMinAdress > ixcpDAQParameter.IXCPDAQParameter.Address)
                                        {
                                            uMinAdress = ixcpDAQParameter.IXCPDAQParameter.Address;
                                        }
                                    }

                                    // The next entry number is one past the highest entry key
                                    // already in this ODT, so entries within an ODT are numbered
                                    // 0, 1, 2 in placement order.
                                    if (this.DAQODTList[daqAdresspackCnt][internalOdtList].Count > 0)
                                    {
                                        // rebuild the next odt_entry index
                                        // keys are odt_entry indexes
                                        iMeasurementCounter = this.DAQODTList[daqAdresspackCnt][internalOdtList].Keys[this.DAQODTList[daqAdresspackCnt][internalOdtList].Count - 1];
                                        iMeasurementCounter++;
                                    }
                                    else
                                    {
                                        iMeasurementCounter = 0;
                                    }

                                    foreach (IXCPDAQMeasurement ixCPDAQParameter in oDAQMeasurementParameter)
                                    {
                                        // assignment of DAQODT list parameters
                                        ixCPDAQParameter.DAQListIndex = daqAdresspackCnt;
                                        ixCPDAQParameter.ODTListNumber = internalOdtList;
                                        ixCPDAQParameter.ODTEntryNumber = iMeasurementCounter;
                                        // Offset within the merged entry: with base 0x100, a
                                        // measurement at 0x102 gets byte index 2.
                                        ixCPDAQParameter.ODTEntryByteIndex = ixCPDAQParameter.IXCPDAQParameter.Address - uMinAdress;
                                    }

                                    // assignment of one measurement
                                    StructXCPDAQODTEntryData oStructODTEntry = new StructXCPDAQODTEntryData()
                                    {
                                        DAQList = daqAdresspackCnt, ODTList = internalOdtList, ODTEntry = iMeasurementCounter, BaseAddress = uMinAdress, Size = iODTEntrySize
                                    };

                                    // Running byte total inside this ODT: entries of 4 and then 6
                                    // bytes get offsets 0 and 4; the timestamp is not counted
                                    // because the parser strips it before these offsets apply.
                                    if (!odtEntryOffset.ContainsKey(internalOdtList))
                                    {
                                        odtEntryOffset.Add(internalOdtList, 0);
                                    }

                                    oStructODTEntry.ODTEntryOffset = odtEntryOffset[internalOdtList];
                                    odtEntryOffset[internalOdtList] += iODTEntrySize;

                                    SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>> oODTEntry = new SortedList<StructXCPDAQODTEntryData, List<IXCPDAQMeasurement>>() { { oStructODTEntry, oDAQMeasurementParameter } };

                                    //DAQList - ODTList - Entries of ODTs  : StructODTEntry
                                    this.DAQODTList[daqAdresspackCnt][internalOdtList].Add(iMeasurementCounter, oODTEntry);

                                    bUsed = true;
                                }
                                else
                                {
                                    internalOdtList++;

                                    internalIteratorODT++;
                                }
                            }
                            else
                            {
                                // A full starting ODT moves the starting point on, so later
                                // entries of this list no longer test it first.
                                if (odtEntryLength[daqAdresspackCnt][internalOdtList] == ODT_Entry_Size)
                                {
                                    // optimization procedure to create lean overall ODTlists
                                    if (absoluteODT == internalOdtList)
                                    {
                                        absoluteODT++;
                                    }

                                    internalOdtList++;
                                }
                                else
                                {
                                    // xCP ODT_Entry sollte nie größer iODTEntrySize sein!!!
                                    return new GarroVik.Communication.Base.DataTypes.SCommunicationError(GarroVik.Communication.Base.DataTypes.ECommunicationError.COMLIB_CB_UNEXP_PARAM);
                                }
                            }
                        }
                    }
                }

                // The ODT counter moves past the last ODT key of this DAQ list, so the next list
                // starts at the following ODT key in absolute mode.
                internalIteratorODT = this.DAQODTList[daqAdresspackCnt].Keys[this.DAQODTList[daqAdresspackCnt].Count - 1] + 1;
            }
        }

        // Success is returned when no size check failed; DAQODTList and the measurements' list,
        // ODT and entry fields now describe the layout SetupDAQ will write.
        return oCommError;
    }

    #endregion Debug
}
