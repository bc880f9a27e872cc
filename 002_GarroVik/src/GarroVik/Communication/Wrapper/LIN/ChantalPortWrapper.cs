/*
 * Drives a USB serial device whose frames are start byte, channel, command, subcommand, length,
 * data and CRC-8, and presents it as a LIN master, a LIN slave or a UART port. Each command
 * exchange goes through TransferData. It serializes callers on a lock, writes a frame and reads
 * the reply. Before the background reader thread exists, the reply comes straight from the serial
 * port. Once Open has started that thread, the reply comes from the package it matched against a
 * pending request filter. The thread also sends unsolicited LIN traffic and UART receive data to
 * parsers chosen by channel, and keeps the last NAK frame. Open must run before SwitchMode, which
 * selects the mode that decides which Read and Write overloads act; LIN master writes are held
 * back by one frame so a following read can carry them in the same request.
 */
#region Using Directives

using GarroVik.Communication.Wrapper.UART;
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Linq;
using System.Text;
using System.Threading;
using System.Management;
using GarroVik.Communication.LIN.Base;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Base;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LIN.DataTypes;
using StopBits = System.IO.Ports.StopBits;
using GarroVik.Communication.VirtualHandset.PDP;

#endregion Using Directives

namespace GarroVik.Communication.Wrapper.LIN
{
	/// <summary>
	/// Shares one serial device between the mode-switching API, the byte-level Read/Write overloads
	/// and a background reader thread. The fields under Members are the state these parts hand to
	/// each other.
	/// </summary>
	public class ChantalPortWrapper : PortIdentifier, ISharedPortWrapperLIN
	{
		//--------------------------------------------------------------------------------------------------------

		#region Debug

		private static string C_DEBUG_NAME = "CHANTAL_PORT";

		/// <summary>
		/// Instance entry point for logging; it passes this object as the port so the log line
		/// names the port it came from.
		/// </summary>
		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			ShowAndLogDebugMessageStatic(s, iDebugLevel, this, e, filePath, memberName, callingLineNum);
		}

		private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			// Wraps an already built string in a Lazy so that the text and the Lazy overload below
			// can share one logging path.
			ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s; }), iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			// The component name, thread id and message are all passed as Lazy values, so none of
			// them is computed unless Communication reads their Value.
			Communication.ShowAndLogDebugMessage(new Lazy<string>(() => { return C_DEBUG_NAME; }), new Lazy<string>(() => { return Communication.GetThreadID(); }), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			// Appends the data as dash-separated hex pairs, as BitConverter.ToString formats them,
			// for example "Write() : 55-0A-02", or the text null|empty when there is nothing to
			// show. The formatting happens inside the Lazy.
			ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s + " : " + ((data != null && data.Length > 0) ? BitConverter.ToString(data) : "null|empty"); }), iDebugLevel, this, null, filePath, memberName, callingLineNum);
		}

		#endregion Debug

		//--------------------------------------------------------------------------------------------------------

		#region Constant

		private const int C_CHANTAL_COM_TIMEOUT = 200;
		/// <summary>
		/// Default number of seconds for AutoDisconnectBusSystem; PulseNeeded compares the seconds
		/// since the last master activity against it.
		/// </summary>
		private const int C_AUTODISCONNECT = 5;
		/// <summary>
		/// Reported unchanged through MaxAvailableBaudRate. Nothing in this class clamps BaudRate
		/// to it.
		/// </summary>
		private const int MAX_BAUDRATE = 150000;

		/// <summary>
		/// First byte of every frame in both directions. The reader thread discards bytes until it
		/// finds this value.
		/// </summary>
		private const byte STARTBYTE = 0x55;
		/// <summary>
		/// Reply status bytes sit at the first data position of a reply frame, index 5.
		/// TransferCommand treats ACK and PENDING as success, and NAK is followed by an EErrorCodes
		/// byte.
		/// </summary>
		protected const byte ACK = 0x06;

		/// <summary>
		/// When a matched reply carries PENDING, the reader thread clears aPendingPackage and
		/// leaves bPendingRequest set, so the waiting caller keeps polling for the final reply.
		/// </summary>
		protected const byte PENDING = 0x07;
		
		protected const byte NAK = 0x15;

		/// <summary>
		/// Upper clamp, in milliseconds, for a single drift sample and for the averaged correction
		/// in CheckTimeDrift. The lower clamp there is the literal -10.
		/// </summary>
		private const double C_MAX_TIME_CORRECTION = 10.0;

		/// <summary>
		/// Identification of the used package format for transfer between driver and host.
		/// </summary>

		protected const int UART_PACKAGE_SIZE = 10;

		/// <summary>
		/// Channel byte of a frame, at index 1 on the wire. Only LIN and USniff have parsers and
		/// NAK checks registered in the constructor; frames on other channels are logged as unknown
		/// by the reader thread.
		/// </summary>
		protected enum EChannel : byte
		{
			UART1 = 0,
			UART2 = 1,
			UART3 = 2,
			UART4 = 3,
			UART5 = 4,
			UART6 = 5,
			UART7 = 6,
			UART8 = 7,
			UARTx = 8,  // reserved, do not use
			USniff = 9,
			LIN = 10,
			SELFSOLOFLASHER = 11,
			Trace = 12,
			DAQ = 13,
			MISC = 14,
		}

		/// <summary>
		/// Dummy and Off share the value 0.
		/// </summary>
		protected enum EStatus : byte
		{
			Dummy = 0,
			Off = 0,
			On = 1,
		}

		/// <summary>
		/// Command byte of a frame, at index 2. Service and Test are aliases with the same values
		/// as SERVICE and TEST.
		/// </summary>
		protected enum ECommand : byte
		{
			USniff = 0x00,
			UART = 0x01,
			LIN = 0x02,
			Trace = 0x03,
			DAQ = 0x04,
			SERVICE = 0x05,
			SERVICE_QUERY = 0x06,
			SOLOFLASHER = 0x07,
			TEST = 0xFF,
			Service = SERVICE,
			Test = TEST,
			TimeStampRead = 0x08,
		}

		/// <summary>
		/// First byte of the LIN Configure payload. Master and Slave are sent as single bytes by
		/// StartLINCommunication, ResetBaudRate and StartLINSlaveCommunication; StartUARTMode
		/// writes the literal 2, the same value as UART.
		/// </summary>
		private enum EConfiguration : byte
		{
			Slave = 0x00,
			Master = 0x01,
			UART = 0x02
		}

		/// <summary>
		/// Subcommands on the USniff channel. Open uses Version, GetTimeStamp, SerialNumber and
		/// Reboot; the SelfUpdate methods use the last three.
		/// </summary>
		protected enum EUSniffCmd : byte
		{
			Version = 0x01,
			Heartbeat = 0x02, /* Not supported anymore */
			GetTimeStamp = 0x03,
			Reboot = 0x04,
			SerialNumber = 0x05,
			SelfUpdatePrepare = 0x06,
			SelfUpdateWrite = 0x07,
			SelfUpdateCommit = 0x08
		}

		private enum EUARTCmd : byte
		{
			SetBaudrate = 0x01,
			GetBaudrate = 0x02
		}

		/// <summary>
		/// Subcommand byte for ECommand.LIN frames. Traffic and UartTransferData also arrive
		/// unsolicited and are handled in ParseLIN.
		/// </summary>
		private enum ELINCmd : byte
		{
			Configure = 1,
			GetBaudrate = 2,
			Enable = 3,
			Traffic = 4,
			SendOnPid = 5,
			WakeUp = 6,
			CancelSendOnPid = 7,
			PIDTableAdd = 8,
			PIDTableRemove = 9,
			PIDTableClear = 10,
			SendPackage = 11,
			ReceivePackage = 12,
			TakeOverMaster = 13,
			UartTransferData = 14,
			EnableFastLIN = 15,
			SendReceivePackage = 16,
		}

		/// <summary>
		/// Error byte that follows a NAK; TransferCommand maps each value to an ECommunicationError
		/// and logs its name.
		/// </summary>
		private enum EErrorCodes : byte
		{
			LinNotEnabled = 2,
			NotInSleep = 3,
			ModeUnsupported = 4,
			InvalidConfiguration = 5,
			DriverBusy = 6,
			LineCollision = 7,
			InternalError = 8,
			BufferFull = 9,
			Timeout = 10
		}

		/// <summary>
		/// Bitmask for LedFade. It is written as the LED selector byte, and the same bits, masked
		/// by bActivate, form the on/off byte.
		/// </summary>
		[Flags]
		private enum ELeds : byte
		{
			None = 0x00,
			GPIO1 = 0x01,
			GPIO2 = 0x02
		}

		private enum ETestCmd : byte
		{
			SET_GPO = 0x01,
			RESET_GPO = 0x02,
			LED_FADE = 0x03,
			LED_FADE_OFF = 0x04,
			WR_XR16V = 0xFD,
		}

		/// <summary>
		/// Handler signature used by dicParseLookUp. It receives the header bytes, the length byte
		/// and the data bytes cut out of a validated frame.
		/// </summary>
		protected delegate void ParseInformation(byte bChannel, byte bCommand, byte bSubCommand, int iPayLoadSize, byte[] aData);
		/// <summary>
		/// Returns true when a NAK frame on that channel should be kept as aLastErrorPackage, and
		/// false for frame types that are excluded.
		/// </summary>
		protected delegate bool NackCheck(byte[] aPayLoad);

		#endregion Constant

		//--------------------------------------------------------------------------------------------------------

		#region Members

		private Thread oThread;

		/// <summary>
		/// The underlying serial connection. The reader thread and TransferData both read from it,
		/// so direct reads in Read only happen while the thread is not running.
		/// </summary>
		protected SerialPortWrapper oSerialPort;
		/// <summary>
		/// Maps the channel byte of each received frame to its parser. The reader thread looks it
		/// up for every valid frame.
		/// </summary>
		protected Dictionary<EChannel, ParseInformation> dicParseLookUp;
		/// <summary>
		/// Per-channel NAK filter used by the reader thread before it stores aLastErrorPackage.
		/// </summary>
		protected Dictionary<EChannel, NackCheck> dicNacCheck;

		/// <summary>
		/// The LIN master write that has not yet been sent. Write(aAddress,...) parks a frame here,
		/// and the next write, read, mode switch or ResetBaudRate sends it. A null value means
		/// nothing is pending.
		/// </summary>
		private LINBufferItem oLINBufferItem;

		//Represents the latest time a data was send to a lin device, needed for master supprt
		private DateTime dtMasterPulseAvoid;

		/// <summary>
		/// Backing delegate for SlaveReceivePackage. ParseLIN raises it on the reader thread for
		/// each Traffic frame.
		/// </summary>
		private EventHandler<LINEventArgs> ReceiveLIN;

		/// <summary>
		/// Collects clamped drift samples in milliseconds. Once it holds more than 20,
		/// CheckTimeDrift averages them into a correction and clears the list.
		/// </summary>
		List<double> liLatestTimeStampDrift = new List<double>();
		/// <summary>
		/// Pairs a PC time with the device timestamp that corresponds to it. GetDateTimeSamp
		/// converts device ticks relative to this pair, and CheckTimeDrift moves the DateTime part.
		/// </summary>
		KeyValuePair<DateTime, UInt32> kvpTimeLookUp = new KeyValuePair<DateTime, UInt32>(DateTime.MinValue, 0);
		/// <summary>
		/// The base pair captured in Open. kvpTimeLookUp starts as a copy of it and then drifts.
		/// </summary>
		KeyValuePair<DateTime, UInt32> kvpStartTimeAndValue = new KeyValuePair<DateTime, UInt32>();

		/// <summary>
		/// UART bytes received through UartTransferData frames, in arrival order. ParseLIN appends
		/// to it on the reader thread and Read(out byte[],...) removes from the front.
		/// </summary>
		private List<byte> liUartReceiveBuffer = new List<byte>();
		private readonly object oUartBufferLock = new object();
		/// <summary>
		/// Updated both by the reader thread for each chunk read and by Read for each accepted
		/// reply frame.
		/// </summary>
		private DateTime dtLastReceivedPackage = DateTime.MinValue;

		//	The USniff sends the responses via two packages, the first is the ACK.
		//	The ACK will be discarded by the thread.
		//	After the acknowledge the real response is in the receive buffer.
		//	To ensure the package reception, If a LIN_SEND_RECEIVE command is given, bPendingRequest will be set to true
		//	The system waits until the ACK arrives, fills the buffer with the resposne and sets the bPendingRequest to false
		private bool bThreadStop = false;
		/// <summary>
		/// Set by ThreadFunc when it starts and cleared when it exits. While it is true, replies
		/// are taken from aPendingPackage rather than from the serial port.
		/// </summary>
		private bool bThreadIsRunning = false;
		/// <summary>
		/// Set before each command write while the thread runs. The thread clears it when a
		/// matching non-PENDING reply arrives, and that ends the wait in WaitForBytesReceived
		/// early.
		/// </summary>
		private bool bPendingRequest = false;
		/// <summary>
		/// Channel, command and subcommand of the command that is waiting. The reader thread
		/// compares each frame's header bytes against it.
		/// </summary>
		private Tuple<EChannel, ECommand, Enum> tPendingFilter;
		/// <summary>
		/// Complete matched reply frame, start byte through CRC, handed from the reader thread to
		/// Read. Read copies it and resets it to empty.
		/// </summary>
		private byte[] aPendingPackage = new byte[0];
		private byte[] aSerialNumber;
		/// <summary>
		/// Last NAK frame that passed the channel's NackCheck. Read hands its data to the caller
		/// when no matching reply arrives in time, and then clears it.
		/// </summary>
		private byte[] aLastErrorPackage;
		private	Version oVersion;
		/// <summary>
		/// Rolling 0-255 counter that is stamped into each LIN send and receive request; after 255
		/// it returns to 0.
		/// </summary>
		private	int iPkgCounter = 0;

		/// <summary>
		/// Serializes whole write-then-read command exchanges in TransferData.
		/// </summary>
		private object oSyncLock = new Object();

		/// <summary>
		/// Set by Read when a failed LIN receive reply has PENDING as its second byte; cleared
		/// after any successful receive.
		/// </summary>
		private bool bBusCollisionDetected = false;

		/// <summary>
		/// Duration, clamped to 0-65535, used for SendOnPid packages. A value of 0 makes
		/// AddSendPackageToDevice send 60000 instead.
		/// </summary>
		private UInt16 uDuration = 0;

		private bool bIsOpen = false;

		/// <summary>
		/// Set by Open so that the first StartLINCommunication after opening sends TakeOverMaster
		/// whatever the elapsed time. PulseNeeded clears it.
		/// </summary>
		bool bFirstPulse = false;

		/// <summary>
		/// One-shot flag. The next LIN master Write sends the parked frame and its own frame at
		/// once instead of parking, then clears the flag.
		/// </summary>
		bool bForceInstantSend = false;

		#endregion Members

		//--------------------------------------------------------------------------------------------------------

		#region constructor/destructor

		/// <summary>
		/// This constructor is needed because of the InstanceFactory software component.
		/// </summary>
		public ChantalPortWrapper()
			: base()
		{
			// Only LIN and USniff frames get parsers and NAK filters. Frames on other channels are
			// logged by the reader thread but never matched for NAK storage.
			oSerialPort = new SerialPortWrapper();
			dicParseLookUp = new Dictionary<EChannel, ParseInformation>
			{
				{EChannel.LIN, ParseLIN},
				{EChannel.USniff, ParseUSniff}
			};
			dicNacCheck = new Dictionary<EChannel, NackCheck>
			{
				{EChannel.LIN, LINNacCheck},
				{EChannel.USniff, UsniffNacCheck}
			};
		}

		/// <summary>
		/// Empties and drops the lookup tables. The reader thread dereferences these dictionaries,
		/// so it must have stopped before finalization.
		/// </summary>
		~ChantalPortWrapper()
		{
			dicParseLookUp.Clear();
			dicNacCheck.Clear();

			dicParseLookUp = null;
			dicNacCheck = null;
		}

		#endregion constructor/destructor
		#region Properties

		#region ISharedPortWrapper

		/// <summary>
		/// Occours when this object receives data by a {0101}-package.
		/// </summary>
		public event EventHandler<LINEventArgs> SlaveReceivePackage
		{
			add { ReceiveLIN += value; }
			remove { ReceiveLIN -= value; }
		}

		public int SendPackageDuration
		{
			get { return uDuration; }
			set 
			{ 
				// Clamps into the UInt16 range: -5 becomes 0, 70000 becomes 65535, and 1500 is
				// kept.
				if(value < 0)
				{
					uDuration = 0;
				}
				else if(value > UInt16.MaxValue)
				{
					uDuration = UInt16.MaxValue;
				}
				else
				{
					uDuration = (UInt16)value;
				}
			}
		}

		private UInt16 Duration
		{
			get { return uDuration; }
		}

		public override string PortName
		{
			// Maps the serial name to the public name by replacing the first three characters, for
			// example COM7 becomes DMS-PCIA7; the setter turns DMS-PCIA7 back into COM7.
			get { return C_PORTNAME_PREFIX + this.oSerialPort.PortName.Substring(3); }   
			set { this.oSerialPort.PortName = "COM" + value.Substring(C_PORTNAME_PREFIX.Length); }
		}

		/// <summary>
		/// Flag to mark this interface object as open and initialized.
		/// </summary>
		public bool IsOpen
		{
			get { return bIsOpen; }
		}

		public Version Version
		{
			get { return oVersion; }
		}

		public DateTime LastReceivedPackage
		{
			get { return dtLastReceivedPackage; }
		}

		#endregion ISharedPortWrapper

		#region ISerialPortWrapper

		/// <summary>
		/// Returns the type of the port..
		/// </summary>
		public override EPortType PortType
		{
			get { return EPortType.CHANTAL; }
		}

		#region Serial Port Settings

		/// <summary>
		/// The baud rate of the connection.
		/// </summary>
		public int BaudRate { get; set; } = 20000;

		/// <summary>
		/// The parity bit of the connection.
		/// </summary>
		public Parity Parity { get; set; }

		/// <summary>
		/// The bits used for a data packet.
		/// </summary>
		public int DataBits { get; set; } = 8;

		/// <summary>
		/// The amount of stop bits of the connection.
		/// </summary>
		public StopBits StopBits { get; set; }

		/// <summary>
		/// The serial settings here are not applied to oSerialPort. Open uses fixed settings;
		/// BaudRate, DataBits, StopBits and Parity only feed the Configure payloads sent to the
		/// device.
		/// </summary>
		public bool DtrEnable { get; set; }

		public EPortMode ActivePortMode { get; set; }
			
		#endregion Serial Port Settings

		#region General Port Settings

		/// <summary>
		/// The setting in milliseconds, how long is to wait before a read operation throws a timeout error.
		/// </summary>
		public int ReadTimeout { get; set; } = 15;

		public byte ParityReplace { get; set; }
		public int ReadBufferSize { get; set; }

		public int WriteBufferSize { get; set; }

		public int WriteTimeout { get; set; }

		public Encoding Encoding { get; set; } = Encoding.ASCII;

		/// <summary>
		/// Seconds of master inactivity after which StartLINCommunication sends TakeOverMaster
		/// again; see PulseNeeded.
		/// </summary>
		public int AutoDisconnectBusSystem { get; set; } = C_AUTODISCONNECT;

		#endregion ISerialPortWrapper

		/// <summary>
		/// Says this port how many bytes are buffered to read from.
		/// </summary>
		public int BytesToRead { get { return 0; } }

		#endregion General Port Settings

		#region LIN Port Settings

		public EModeSetting ModeSwitchSetting { get; set; }

		/// <summary>
		/// Only used in the Chantal LIN interface.
		/// </summary>
		public ELINType ActiveLayerType { get; set; } = ELINType.None;

		/// <summary>
		/// Only used in the Chantal LIN interface.
		/// </summary>
		private ELINType enLINMode
		{
			// Internal name for ActiveLayerType. Every mode check in this class reads this
			// property, so setting ActiveLayerType from outside bypasses SwitchMode's stop and
			// start steps.
			get { return ActiveLayerType; }
			set { ActiveLayerType = value; }
		}

		public bool BusCollisionDetected
		{
			get { return bBusCollisionDetected; }
		}

		public int MaxAvailableBaudRate
		{
			get { return MAX_BAUDRATE; }
		}

		#endregion LIN Port Settings
		#endregion Properties
		#region Methods
		#region ISharedPortWrapper
		
		#region LIN

		/// <summary>
		/// Any parked LIN frame is flushed first, because it belongs to the old mode. The current
		/// mode is then stopped and the new one started. Asking for the current mode again stops
		/// and restarts it. The finally block records the new mode only when the last step reported
		/// no error, so a failed start leaves the mode at None. Asking for None returns
		/// UNKNOWN_LAYER_2_MODE after stopping the old mode.
		/// </summary>
		public SCommunicationError SwitchMode(ELINType enNewBabyLINMode)
		{
			SCommunicationError oError = new SCommunicationError(ECommunicationError.OK);
			try
			{
				if (this.enLINMode != enNewBabyLINMode)
				{
					if (this.oLINBufferItem != null)
					{
						try
						{
							this.TransferCommand(this.ReadTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.SendPackage, this.oLINBufferItem.TotalSize, this.oLINBufferItem.GetPackage());
						}
						finally
						{
							// Cleared in finally so a failed or throwing flush cannot resend the
							// same frame later.
							this.oLINBufferItem = null;
						}
					}
					switch (this.enLINMode)
					{
						case ELINType.None:
							oError = new SCommunicationError(ECommunicationError.OK);
							break;
						case ELINType.UART:
							oError = this.StopUARTMode();
							break;
						case ELINType.LIN_Master:
							oError = this.StopLINMaster();
							break;
						case ELINType.LIN_Slave:
							oError = this.StopLINSlaveCommunication();
							break;
						default:
							break;
					}
					if (oError.IsError) return oError;
					this.enLINMode = ELINType.None;
				}
				switch (enNewBabyLINMode)
				{
					case ELINType.None:
						return new SCommunicationError(ECommunicationError.UNKNOWN_LAYER_2_MODE);
					case ELINType.UART:
						oError = this.StartUARTMode();
						break;
					case ELINType.LIN_Master:
						oError = this.StartLINCommunication();
						break;
					case ELINType.LIN_Slave:
						oError = this.StartLINSlaveCommunication();
						break;
				}
			}
			finally
			{
				if (!oError.IsError)
				{
					this.enLINMode = enNewBabyLINMode;
				}
			}
			return oError;
		}

		/// <summary>
		/// Builds the 8-byte Configure payload. Byte 0 is 2, bytes 1-4 hold BaudRate in
		/// little-endian order as BitConverter writes it, and bytes 5-7 hold coded data bits, stop
		/// bits and parity. For example, 19200 baud 8N1 gives 02 00 4B 00 00 03 01 00.
		/// </summary>
		private SCommunicationError StartUARTMode()
		{
			SCommunicationError oError = new SCommunicationError(ECommunicationError.OK);
			oError = this.EnableLIN();
			if (oError.IsError) return oError;

			byte[] aData = new byte[8];
			aData[0] = 2;
			Array.Copy(BitConverter.GetBytes(this.BaudRate), 0, aData, 1, 4);
			// A fresh list drops bytes left from an earlier UART session before the device starts
			// sending new ones.
			this.liUartReceiveBuffer = new List<byte>();
			switch (this.DataBits)
			{
				case 5:
					aData[5] = 0;
					break;
				case 6:
					aData[5] = 1;
					break;
				case 7:
					aData[5] = 2;
					break;
				case 8:
					aData[5] = 3;
					break;
				default:
					aData[5] = 4;
					break;
			}
			switch (this.StopBits)
			{
				case StopBits.None:
					aData[6] = 0;
					break;
				case StopBits.One:
					aData[6] = 1;
					break;
				case StopBits.OnePointFive:
					aData[6] = 2;
					break;
				case StopBits.Two:
					aData[6] = 3;
					break;
				default:
					aData[6] = 4;
					break;
			}
			switch (this.Parity)
			{
				case Parity.None:
					aData[7] = 0;
					break;
				case Parity.Even:
					aData[7] = 2;
					break;
				case Parity.Odd:
					aData[7] = 3;
					break;
				default:
					aData[7] = 0;
					break;
			}
			// Fast mode is switched on above 20000 baud and off otherwise. The EnableFastLIN
			// result is overwritten, so the method returns only the Configure result.
			if(BaudRate > 20000)
			{
				oError = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, new byte[]{1});
			}
			else
			{
				oError = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, new byte[]{0});
			}
			return TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Configure, aData.Length, aData);
		}

		private SCommunicationError StopUARTMode()
		{
			// Fast mode is switched off only if it was switched on by the same threshold; its
			// result is ignored and only DisableLIN's result is returned.
			if(BaudRate >20000)
			{
				TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, new byte[]{0});
			}
			return this.DisableLIN();
		}

		/// <summary>
		/// Enables LIN and configures master mode at BaudRate, using the 5-byte payload Master
		/// followed by four baud bytes. If PulseNeeded says so and the mode is not production, it
		/// sends TakeOverMaster with a 1500 ms reply timeout. It finishes by sending the
		/// service-mode frame through Write.
		/// </summary>
		public SCommunicationError StartLINCommunication()
		{
			SCommunicationError oError;
			
			// PulseNeeded clears bFirstPulse, so the flag is saved here and put back if
			// TakeOverMaster fails. That way the next attempt still pulses.
			var bFirst = bFirstPulse;

			//Enable the LIN Bus
			oError = this.EnableLIN();
			if (oError.IsError) return oError;

			//Configure the LIN Bus Communication
			byte[] aData = new byte[5];
			aData[0] = (byte)EConfiguration.Master;
			Array.Copy(BitConverter.GetBytes(this.BaudRate), 0, aData, 1, 4);

			oError = this.TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Configure, aData.Length, aData);
			if (oError.IsError) return oError;
			
			// check if pulse is needed and if in dev mode
			if (PulseNeeded() && this.ModeSwitchSetting != EModeSetting.ProductionMode)
			{
				oError = this.TransferCommand(1500, EChannel.LIN, ECommand.LIN, ELINCmd.TakeOverMaster, 1, new byte[]{0});
				if (oError.IsError)
				{
					bFirstPulse = bFirst;
					return oError;
				}
			}

			// Activate Service Mode
			oError = EnterServiceMode();
			// The inner error is kept inside UNABLE_TO_SET_SERVICE_MODE so callers can tell which
			// step failed.
			if (oError.IsError) oError = new SCommunicationError(ECommunicationError.UNABLE_TO_SET_SERVICE_MODE, oError);
			return oError;
		}

		/// <summary>
		/// Reconfigures the master baud rate and fast mode without the enable, pulse and
		/// service-mode steps of StartLINCommunication. It returns
		/// CMD_NOT_AVAILABLE_IN_CURRENT_MODE unless the port is in LIN master mode.
		/// </summary>
		public SCommunicationError ResetBaudRate()
		{
			if (this.enLINMode != ELINType.LIN_Master)
				return new SCommunicationError(ECommunicationError.CMD_NOT_AVAILABLE_IN_CURRENT_MODE);

			// Flushes the parked frame at the old settings before the bus is reconfigured.
			if (this.oLINBufferItem != null)
			{
				try
				{
					this.TransferCommand(this.ReadTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.SendPackage, this.oLINBufferItem.TotalSize, this.oLINBufferItem.GetPackage());
				}
				finally
				{
					this.oLINBufferItem = null;
				}
			}
				
			//Configure the LIN Bus Communication
			byte[] aData = new byte[5];
			aData[0] = (byte)EConfiguration.Master;
			Array.Copy(BitConverter.GetBytes(this.BaudRate), 0, aData, 1, 4);

			SCommunicationError oError = this.TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Configure, aData.Length, aData);
			if (oError.IsError) return oError;
			if(BaudRate > 20000)
			{
				oError = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, new byte[]{1});
			}
			else
			{
				oError = TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, new byte[]{0});
			}
			return oError;
		}

		/// <summary> 
		/// Stops the communication as master of the LIN Bus. 
		/// </summary>
		/// <returns></returns>
		private SCommunicationError StopLINMaster()
		{
			// Hands the bus back, turns fast mode off and then runs StopUARTMode, which disables
			// LIN. Errors from the first two steps are ignored.
			SCommunicationError oError = new SCommunicationError(ECommunicationError.OK);

			//Leave SERVICE MODE
			GiveBackMaster();
			if(BaudRate > 20000)
			{
				TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.EnableFastLIN, 1, new byte[]{0}); 
			}
			
			return this.StopUARTMode();
		}

		/// <summary>
		/// Sends the payload 255,1 three times to the PID in
		/// UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND and waits 50 ms. Each call goes
		/// through the LIN master Write, so the last copy may stay parked until the next write or
		/// read.
		/// </summary>
		private SCommunicationError GiveBackMaster()
		{
			byte[] aData = new byte[2];
			for(int iCtr = 0; iCtr <= 2; iCtr++)
			{
				this.Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, new byte[]{255,1},0,2);
			}
			
			Thread.Sleep(50);
			return new SCommunicationError(ECommunicationError.OK);
		}

		/// <summary>
		/// Resets the time of the latest master activity on the LIN Bus.
		/// </summary>
		public void ResetWakeUpTime()
		{
			// PulseNeeded measures inactivity from this time. Read calls this after every
			// successful receive, and Open calls it as well.
			this.dtMasterPulseAvoid = DateTime.Now;
		}

		#endregion LIN

		/// <summary>
		/// Deletes all buffered data in the ports hardware.
		/// </summary>
		public void ClearBuffers()
		{
			// Acts on the serial port directly. Unlike DiscardInBuffer below, it does not touch
			// the UART receive list.
			this.oSerialPort.DiscardInBuffer();
			this.oSerialPort.DiscardOutBuffer();
		}


		/// <summary>
		/// Discards all received data from the port's driver buffer.
		/// </summary>
		public void DiscardInBuffer()
		{
			// In UART mode, the bytes a caller reads come from liUartReceiveBuffer rather than
			// from the port, so that list is what gets discarded. In other modes nothing happens.
			if (enLINMode == ELINType.UART)
			{
				lock (this.oUartBufferLock)
				{
					this.liUartReceiveBuffer = new List<byte>();
				}
			}
		}

		/// <summary>
		/// Discards all data in the port's transmit buffer.
		/// </summary>
		public void DiscardOutBuffer()
		{
		}

		/// <summary>
		/// This method sets the keep alive timeout of the LIN Chantal device.
		/// The device will be update all lives service voltages in the given time.
		/// </summary>
		/// <param name="iSeconds">Timeout to set in seconds.</param>
		/// <returns></returns>
		public SCommunicationError SetCommunicationTimeout(int iSeconds)
		{
			// Both timeouts are lowered to 35 ms for the three sends and restored in finally. The
			// Write below stamps WriteTimeout into each parked frame, so the frames carry 35.
			SCommunicationError oError = new SCommunicationError(ECommunicationError.OK);
			int iWrtTimeout = this.WriteTimeout;
			int iRdTimeout = this.ReadTimeout;
			try
			{
				this.WriteTimeout = 35;
				this.ReadTimeout = 35;
				/*
				 * Set LIN Chantal bus parameters.
				 */
				if (iSeconds > Byte.MaxValue)
				{
					return new SCommunicationError(ECommunicationError.INVALID_PARAM);
				}
				for (int iCounter = 0; iCounter < 3; iCounter++)
				{
					// Sends 255,6,seconds three times. A parked frame only fails when a later
					// write flushes it, so a failure here reflects the previous copy.
					if (this.Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, new byte[]{255,6,(byte)iSeconds},0,3) < 0)
					{
						return new SCommunicationError(ECommunicationError.FAILED_TO_SET_LIN_TIMEOUT);
					}
				}
			}
			finally
			{
				this.WriteTimeout = iWrtTimeout;
				this.ReadTimeout = iRdTimeout;
			}

			
			return oError;
		}
		/// <summary>
		/// Sends the two-byte payload 0xFF,0x02 through the LIN master Write. A negative return
		/// gives an error that keeps the return code.
		/// </summary>
		public SCommunicationError EnterServiceMode()
		{
			int iRetVal;
			byte[] aData = new byte[2];
			aData[0] = 0xff;
			aData[1] = 0x02;
			iRetVal = this.Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, aData, 0, 2);
			if (iRetVal < 0)
			{
				return new SCommunicationError(ECommunicationError.FAILED_TO_SET_LIN_TIMEOUT, iRetVal);
			}
			return new SCommunicationError(ECommunicationError.OK, iRetVal);
		}
		/// <summary>
		/// Enables LIN and configures slave mode with the single byte Slave. Received frames then
		/// arrive as Traffic frames in ParseLIN.
		/// </summary>
		public SCommunicationError StartLINSlaveCommunication()
		{
			SCommunicationError oError = this.EnableLIN();
			if (oError.IsError) return oError;
			return this.TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Configure, 1, new byte[] { (byte)EConfiguration.Slave });
		}

		public SCommunicationError StopLINSlaveCommunication()
		{
			return this.DisableLIN();
		}

		/// <summary>
		/// Sets a one-shot flag that makes the next LIN master Write send at once instead of
		/// parking its frame.
		/// </summary>
		public void ForceInstantSend()
		{
			bForceInstantSend = true;
		}

		#endregion ISharedPortWrapper

		#region ISerialPortWrapper

		#region Serial Port Commands

		#region Receive

		/// <summary>
		/// Receives a specified amount of data and stores the data inside the given address.
		/// </summary>
		/// <param name="aAddress">Target address.</param>
		/// <param name="buffer">Read buffer.</param>
		/// <param name="offset">Reads the buffer at the given position as first position.</param>
		/// <param name="count">Amount of data to read.</param>
		/// <returns>Bytes readt, up zero. Error codes are negativ.</returns>
		public int Read(byte[] aAddress, out byte[] aBuffer, int offset, int count)
		{
			// Only the first address byte is used, both as the LIN frame id and in the debug text.
			string sDebug = aAddress[0].ToString("X2")+" :";

			// Holds the 10 bytes cut from the reply: PID, 8 data bytes and the checksum byte that
			// CalcLINCheckSum verifies.
			byte[] aResponseBuffer = new byte[10];		// PID, 8 data bytes, checksum
			int iDataSize = 8;
			byte[] aRequestPackage;
			byte[] aResponsePackage;
			int iTimeOut = 500;
			aBuffer = new byte[0];

			// Returns -1 outside LIN master mode, -2 when the transfer fails or the reply status
			// is not ACK, and -4 on a checksum mismatch. On success it returns count.
			if (this.enLINMode != ELINType.LIN_Master)
			{
				return -1;
			}

			bool bIsLINBufferPackage;
			// When a write is parked, it is merged into one SendReceivePackage request. The
			// request carries the write header at bytes 0-2, the read header at 3-6, the write PID
			// at 7 and the write data from 8. With 3 data bytes parked, TotalSize is 12, so the
			// request is 16 bytes and bytes 11-15 stay zero.
			if (this.oLINBufferItem != null)
			{
				bIsLINBufferPackage = true;

				/*
				* Create Request with send in one block option
				*/
				aRequestPackage = new byte[4 + this.oLINBufferItem.TotalSize];

				aRequestPackage[0] = this.oLINBufferItem.iPackageCounter;
				aRequestPackage[1] = this.oLINBufferItem.iTimeout;
				aRequestPackage[2] = this.oLINBufferItem.PayLoadSize;

				aRequestPackage[3] = (byte)(0xFF & iPkgCounter);
				aRequestPackage[4] = (byte)(0xFF & this.ReadTimeout);
				aRequestPackage[5] = (byte)(iDataSize + 1);
				aRequestPackage[6] = CalcLINPID(aAddress[0]);

				aRequestPackage[7] = this.oLINBufferItem.iPID;

				Array.Copy(this.oLINBufferItem.aData, 0, aRequestPackage, 8, this.oLINBufferItem.iSize);
			}
			else
			{
				bIsLINBufferPackage = false;

				/*
				* Create Request
				*/
				aRequestPackage = new byte[4];

				aRequestPackage[0] = (byte)(0xFF & iPkgCounter);
				aRequestPackage[1] = (byte)(0xFF & this.ReadTimeout);
				aRequestPackage[2] = (byte)(iDataSize + 1);
				aRequestPackage[3] = CalcLINPID(aAddress[0]);
			}

			iPkgCounter++;
			if(iPkgCounter > 255)
			{
				iPkgCounter = 0;
			}
			
			if (bIsLINBufferPackage)
			{
				// The reply wait starts at 500 ms and is raised to 500 plus the device timeouts
				// once those exceed 100 ms. With ReadTimeout 15 and a parked timeout of 15 the
				// wait stays 500; with ReadTimeout 150 and nothing parked it becomes 650.
				if(ReadTimeout + oLINBufferItem.iTimeout > 100)
				{
					iTimeOut = 500 + ReadTimeout + oLINBufferItem.iTimeout;
				}
				try
				{
					// Expects 13 data bytes: status, two further bytes, then the 10-byte LIN frame
					// that is copied from offset 3.
					SCommunicationError oError = this.TransferData(iTimeOut, EChannel.LIN, ECommand.LIN, ELINCmd.SendReceivePackage, aRequestPackage.Length, aRequestPackage, iDataSize + 5, out aResponsePackage);
					if (oError.IsError || aResponsePackage[0] != ACK)
					{
						if(aResponsePackage.Length > 0)
						{
							bBusCollisionDetected = (aResponsePackage[1] == PENDING);
						}
						return -2;
					}
				}
				finally
				{
					// The parked write counts as consumed whether or not the combined request
					// succeeded.
					this.oLINBufferItem = null;
				}
			}
			else
			{
				if(ReadTimeout > 100)
				{
					iTimeOut = 500 + ReadTimeout;
				}
				SCommunicationError oError = this.TransferData(iTimeOut, EChannel.LIN, ECommand.LIN, ELINCmd.ReceivePackage, aRequestPackage.Length, aRequestPackage, iDataSize + 5, out aResponsePackage);
				if (oError.IsError || aResponsePackage[0] != ACK)
				{
					if(aResponsePackage.Length > 0)
					{
						bBusCollisionDetected = aResponsePackage[1] == PENDING;
					}
					return -2;
				}
			}
			bBusCollisionDetected = false;

			/*
			 * Dissect response
			 */
			Array.Copy(aResponsePackage, 3, aResponseBuffer, 0, iDataSize + 2);
			// The checksum covers the PID byte and the 8 data bytes and is compared with the last
			// byte. count bytes are then returned starting after the PID, so count must not exceed
			// 9.
			if (this.CalcLINCheckSum(aResponseBuffer) != aResponseBuffer[aResponseBuffer.Length - 1])
			{
				return -4;
			}
			aBuffer = new byte[count];
			Array.Copy(aResponseBuffer, 1, aBuffer, 0, count);

			ShowAndLogDebugMessage("Read(): "+sDebug, EDebugLevel.RAW_COM, aBuffer);
			
			this.ResetWakeUpTime();
			
			return count;
		}

		/// <summary>
		/// Receives a specified amount of byte data and stores the data inside the reference.
		/// </summary>
		/// <param name="buffer">Read buffer</param>
		/// <param name="offset">Reads the buffer at the given position as first position.</param>
		/// <param name="count">Amount of data to read.</param>
		/// <returns>Bytes readt, up zero. Error codes are negativ.</returns>
		public int Read(out byte[] buffer, int offset, int count)
		{
			// UART-mode read: polls for up to the serial ReadTimeout until enough bytes have been
			// queued by the reader thread. It returns -1 outside UART mode and -2 if fewer than
			// count bytes arrived, and in that case nothing is consumed.
			buffer = new byte[count];
			if (this.enLINMode != ELINType.UART)
				return -1;

			DateTime dtEnd = DateTime.Now.AddMilliseconds(this.oSerialPort.ReadTimeout);
			while (this.liUartReceiveBuffer.Count < count && dtEnd > DateTime.Now)
			{
				Thread.Sleep(1);
			}
			lock (this.oUartBufferLock)
			{
				if (this.liUartReceiveBuffer.Count < count)
					return -2;

				for (int iCnt = 0; iCnt < count; iCnt++)
				{
					// Bytes are taken from the front one at a time, so the caller receives them in
					// arrival order.
					buffer[iCnt] = this.liUartReceiveBuffer[0];
					this.liUartReceiveBuffer.RemoveAt(0);
				}
			}
			return count;
		}

		/// <summary>
		/// Receives a specified amount of character data and stores the data inside the reference.
		/// </summary>
		/// <param name="buffer">Read buffer</param>
		/// <param name="offset">Reads the buffer at the given position as first position.</param>
		/// <param name="count">Amount of data to read.</param>
		/// <returns>Bytes readt, up zero. Error codes are negativ.</returns>
		public int Read(out char[] buffer, int offset, int count)
		{
			// Reads bytes through the UART overload, decodes them with Encoding and places the
			// characters at offset in a new array of length offset plus count. A negative result
			// leaves buffer empty.
			buffer = new char[0];
			byte[] aReadPackage = new byte[count];
			
			int iBytesRead = this.Read(out aReadPackage, offset, count);
			if (iBytesRead >= 0)
			{
				char[] aCharBuffer = this.Encoding.GetChars(aReadPackage);
				buffer = new char[offset + count];
				Array.Copy(aCharBuffer, 0, buffer, offset, aCharBuffer.Length >= count ? count : aCharBuffer.Length);
			}
			return iBytesRead;
		}

		/// <summary>
		/// Reads a single byte from serial port hardware.
		/// </summary>
		/// <returns>Read byte</returns>
		public byte ReadByte()
		{
			// Returns 0x00 both for a received zero byte and when no byte could be read.
			byte[] aPackage = new byte[1];
			if(this.Read(out aPackage, 0, 1) >= 1)
				return aPackage[0];

			return 0x00;
		}

		#endregion Receive

		#region Transmit

		/// <summary>
		/// Sets the transmitt puffer.
		/// </summary>
		/// <param name="buffer">Buffer, with data to transmit.</param>
		/// <param name="offset">Writes the buffer at the given position as first position.</param>
		/// <param name="count">Amount of data to send from the buffer.</param>
		public void Write(byte[] aBuffer, int offset, int count)
		{
			// UART transmit, also allowed in None mode. The payload is ReadTimeout split into low
			// and high bytes, then the count, then the data. For example, with ReadTimeout 15 and
			// 2 bytes AA BB the payload is 0F 00 02 AA BB. The device answer is not read here; the
			// reader thread or a later Read deals with it.
			if (this.enLINMode != ELINType.UART && this.enLINMode != ELINType.None)
				return;

			Byte[] aPackage = new Byte[3 + count];
			/*
			 * Send command
			 */
			aPackage[0] = (byte)(0xff & this.ReadTimeout);
			aPackage[1] = (byte)((0xff00 & this.ReadTimeout) >> 8);

			aPackage[2] = (byte)count;
			Array.Copy(aBuffer, 0, aPackage, 3, count);
			ShowAndLogDebugMessage("Write()", EDebugLevel.RAW_COM, aBuffer);
			this.Write(EChannel.LIN, ECommand.LIN, ELINCmd.UartTransferData, aPackage.Length, aPackage);
		}

		/// <summary>
		/// Sets the LIN transmitt puffer.
		/// </summary>
		/// <param name="buffer">Buffer, with data to transmit.</param>
		/// <param name="offset">Writes the buffer at the given position as first position.</param>
		/// <param name="count">Amount of data to send from the buffer.</param>
		public int Write(byte[] aAddress, byte[] aBuffer, int offset, int count)
		{
			// LIN master transmit, also allowed in None mode. The new frame is built from a copy
			// of the data, and the counter and WriteTimeout are stamped into it. The frame is then
			// either sent at once (ForceInstantSend), parked if nothing was parked, or swapped
			// with the parked frame, which is sent now. The return is count once the frame is
			// parked, and -1 only when sending an earlier frame fails.
			if (this.enLINMode != ELINType.LIN_Master && this.enLINMode != ELINType.None)
				return -1;

			byte[] aDataCpy = new Byte[count];
			// The serial ReadTimeout at call time is used as the reply timeout for the SendPackage
			// commands below.
			int iTimeout = oSerialPort.ReadTimeout;

			Array.Copy(aBuffer, 0, aDataCpy, 0, count);
			
			string sDebugId = aAddress[0].ToString("X2") + " : ";

			LINBufferItem oItem = new LINBufferItem()
			{
				iPackageCounter = (byte)(0xFF & this.iPkgCounter),
				iTimeout = (byte)(0xFF & this.WriteTimeout),
				iSize = (byte)count,
				iPID = CalcLINPID(aAddress[0]),
				aData = aDataCpy
			};
			iPkgCounter++;
			if (iPkgCounter > 255)
			{
				iPkgCounter = 0;
			}
			ShowAndLogDebugMessage("Write(): " + sDebugId, EDebugLevel.RAW_COM, aBuffer);
			
			if(bForceInstantSend)
			{
				bForceInstantSend = false;
				if (this.oLINBufferItem != null)
				{
					this.TransferCommand(iTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.SendPackage, this.oLINBufferItem.TotalSize, this.oLINBufferItem.GetPackage());
				}
				oLINBufferItem = null;
				// Sends the parked frame first so frames keep their order, then the new one. Only
				// the second send's result decides the return value.
				if(TransferCommand(iTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.SendPackage, oItem.TotalSize, oItem.GetPackage()).IsError)
				{
					return -1;
				}
				return count;
			}
			if (this.oLINBufferItem == null)
			{
				this.oLINBufferItem = oItem;
				return count;
			}
			try
			{
				SCommunicationError oError = this.TransferCommand(iTimeout, EChannel.LIN, ECommand.LIN, ELINCmd.SendPackage, this.oLINBufferItem.TotalSize, this.oLINBufferItem.GetPackage());
				return oError.IsError ? -1 : count;
			}
			finally
			{
				// Runs in finally, so the new frame is parked even if sending the old one throws.
				this.oLINBufferItem = oItem;
			}
		}

		/// <summary>
		/// Sends a specified amount of characters to the port amplifierhw.
		/// </summary>
		/// <param name="buffer">Buffer, with char data to transmitt.</param>
		/// <param name="offset">Writes the buffer at the given position as first position.</param>
		/// <param name="count">Amount of data to send from the buffer.</param>
		public void Write(char[] buffer, int offset, int count)
		{
			// The whole char array is encoded as ASCII and its full length is sent through the
			// UART overload.
			byte[] aConverted = System.Text.Encoding.ASCII.GetBytes(buffer);
			this.Write(aConverted, offset, aConverted.Length);
		}

		#endregion Transmit

		/// <summary>
		/// Sends a specified amount of characters to the port amplifierhw. and gets the response.
		/// </summary>
		/// <param name="WriteBuffer">Buffer, with data to transmitt.</param>
		/// <param name="WriteOffset">Writes the buffer at the given position as first position.</param>
		/// <param name="WriteCount">Amount of data to send from the buffer.</param>
		/// <param name="ReadBuffer">Receiving data after response.</param>
		/// <param name="ReadOffset">Position of bytes that should be read.</param>
		/// <param name="ReadCount">Amount of bytes to read.</param>
		/// <returns>Returns the received bytes, or an error code.</returns>
		public int TransferData(byte[] WriteBuffer, int WriteOffset, int WriteCount, out byte[] ReadBuffer, int ReadOffset, int ReadCount)
		{
			// UART request/response helper: a UART Write followed by a UART Read of ReadCount
			// bytes. It returns -1 outside UART mode.
			ReadBuffer = new byte[0];
			if (this.enLINMode != ELINType.UART)
				return -1;
			
			this.Write(WriteBuffer, WriteOffset, WriteCount);
			return this.Read(out ReadBuffer, ReadOffset, ReadCount);
		}

		#endregion Serial Port Commands

		#region Names, Descriptions, Commands

		#region LIN

		/// <summary>
		/// Enable subcommand with payload 1; DisableLIN sends the same subcommand with 0.
		/// </summary>
		private SCommunicationError EnableLIN()
		{
			return this.TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Enable, 1, new byte[] { 0x01 });
		}

		private SCommunicationError DisableLIN()
		{
			return this.TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.Enable, 1, new byte[] { 0x00 });
		}

		/// <summary>
		/// True when the seconds since dtMasterPulseAvoid exceed AutoDisconnectBusSystem, or when
		/// bFirstPulse is set. For example, 7 s of inactivity with the default 5 gives true. The
		/// non-short-circuit | evaluates both sides, and the flag is cleared on every call.
		/// </summary>
		private bool PulseNeeded()
		{
			bool bPulseNeeded = (((DateTime.Now - this.dtMasterPulseAvoid).TotalSeconds > this.AutoDisconnectBusSystem)|bFirstPulse);

			// after boot up once you need a bus switch for reliable communication. after that there is no pulse needed anymore...
			bFirstPulse = false;

			return bPulseNeeded;
		}

		#endregion LIN

		#region Serial Port Dependencies

		/// <summary>
		/// Temporarily replaces the serial ReadTimeout, which WaitForBytesReceived uses as its
		/// deadline, and restores it in finally even when the exchange throws.
		/// </summary>
		protected SCommunicationError TransferCommand(int iTimeout, EChannel eChannel, ECommand eCmd, Enum eSubCmd, Int32 iWriteLength, byte[] aWriteData)
		{
			int iCurrtTimeout = this.oSerialPort.ReadTimeout;
			try
			{
				this.oSerialPort.ReadTimeout = iTimeout;
				return this.TransferCommand(eChannel, eCmd, eSubCmd, iWriteLength, aWriteData);
			}
			finally
			{
				this.oSerialPort.ReadTimeout = iCurrtTimeout;
			}
		}

		/// <summary>
		/// Sends a command and expects at least a one-byte status reply. ACK and PENDING count as
		/// success. A NAK is mapped through its following error byte, and a NAK with no error byte,
		/// or any other status, gives UNKNOWN.
		/// </summary>
		protected SCommunicationError TransferCommand(EChannel eChannel, ECommand eCmd, Enum eSubCmd, Int32 iWriteLength, byte[] aWriteData)
		{
			SCommunicationError oError = new SCommunicationError(ECommunicationError.OK);
			byte[] aReceivePackage;
			oError = this.TransferData(eChannel, eCmd, eSubCmd, iWriteLength, aWriteData, 1, out aReceivePackage);
			if (oError.IsError)
			{
				return oError;
			}
			switch (aReceivePackage[0])
			{
				case ACK:
					return new SCommunicationError(ECommunicationError.OK);
				case PENDING:
					return new SCommunicationError(ECommunicationError.OK);
				case NAK:
					if (aReceivePackage.Length > 1)
					{
						switch ((EErrorCodes)aReceivePackage[1])
						{
							case EErrorCodes.LinNotEnabled:
								this.ShowAndLogDebugMessage("Return NAK: " + EErrorCodes.LinNotEnabled, EDebugLevel.ERROR);
								return new SCommunicationError(ECommunicationError.UNKNOWN);
							
							case EErrorCodes.NotInSleep:
								this.ShowAndLogDebugMessage("Return NAK: " + EErrorCodes.NotInSleep, EDebugLevel.ERROR);
								return new SCommunicationError(ECommunicationError.OPERATION_ABORTED);
							
							case EErrorCodes.ModeUnsupported:
								this.ShowAndLogDebugMessage("Return NAK: " + EErrorCodes.ModeUnsupported, EDebugLevel.ERROR);
								return new SCommunicationError(ECommunicationError.OPERATION_ABORTED);
							
							case EErrorCodes.InvalidConfiguration:
								this.ShowAndLogDebugMessage("Return NAK: " + EErrorCodes.InvalidConfiguration, EDebugLevel.ERROR);
								return new SCommunicationError(ECommunicationError.INVALID_CONFIGURATION);
							
							case EErrorCodes.DriverBusy:
								this.ShowAndLogDebugMessage("Return NAK: " + EErrorCodes.DriverBusy, EDebugLevel.ERROR);
								return new SCommunicationError(ECommunicationError.UNKNOWN);
							
							case EErrorCodes.LineCollision:
								this.ShowAndLogDebugMessage("Return NAK: " + EErrorCodes.LineCollision, EDebugLevel.ERROR);
								return new SCommunicationError(ECommunicationError.LIN_MASTER_COLLISION_DETECTED);

							case EErrorCodes.InternalError:
								this.ShowAndLogDebugMessage("Return NAK: " + EErrorCodes.InternalError, EDebugLevel.ERROR);
								return new SCommunicationError(ECommunicationError.UNKNOWN);
							
							case EErrorCodes.BufferFull:
								this.ShowAndLogDebugMessage("Return NAK: " + EErrorCodes.BufferFull, EDebugLevel.ERROR);
								return new SCommunicationError(ECommunicationError.OPERATION_ABORTED);
							
							case EErrorCodes.Timeout:
								this.ShowAndLogDebugMessage("Return NAK: " + EErrorCodes.Timeout, EDebugLevel.ERROR);
								return new SCommunicationError(ECommunicationError.TIMEOUT);
							
							default:
								this.ShowAndLogDebugMessage("Return NAK: " + aReceivePackage[1], EDebugLevel.ERROR);
								return new SCommunicationError(ECommunicationError.UNKNOWN);
						}
					}
					else
					{
						return new SCommunicationError(ECommunicationError.UNKNOWN);
					}
			}
			oError = new SCommunicationError(ECommunicationError.UNKNOWN);
			return oError;
		}

		/// <summary>
		/// Timeout wrapper around the exchange below, restoring the previous serial ReadTimeout in
		/// finally.
		/// </summary>
		protected SCommunicationError TransferData(int iTimeout, EChannel eChannel, ECommand eCmd, Enum eSubCmd, Int32 iWriteLength, byte[] aWriteData, Int32 iReadLength, out byte[] aReadData)
		{
			int iCurrTimeout = this.oSerialPort.ReadTimeout;
			try
			{
				this.oSerialPort.ReadTimeout = iTimeout;
				return this.TransferData(eChannel, eCmd, eSubCmd, iWriteLength, aWriteData, iReadLength, out aReadData);
			}
			finally
			{
				this.oSerialPort.ReadTimeout = iCurrTimeout;
			}
		}

		protected SCommunicationError TransferData(EChannel eChannel, ECommand eCmd, Enum eSubCmd, Int32 iWriteLength, byte[] aWriteData, Int32 iReadLength, out byte[] aReadData)
		{
			SCommunicationError oError = new SCommunicationError(ECommunicationError.OK);
			aReadData = new byte[0];

			// All command exchanges are serialized on oSyncLock. If the lock is not taken within
			// 1500 ms, the method returns TIMEOUT with an empty aReadData.
			if (Monitor.TryEnter(this.oSyncLock, 1500))
			{
				try
				{
					// The filter is set before the frame is written, so the reader thread can
					// already match a reply that arrives right after the write.
					if (this.bThreadIsRunning)
					{
						this.aPendingPackage = new byte[0];
						this.tPendingFilter = new Tuple<EChannel, ECommand, Enum>(eChannel, eCmd, eSubCmd);
						this.bPendingRequest = true;
					}
					this.Write(eChannel, eCmd, eSubCmd, iWriteLength, aWriteData);
					oError = this.Read(eChannel, eCmd, eSubCmd, iReadLength, out aReadData);
				}
				catch (Exception ex)
				{
					return new SCommunicationError(ECommunicationError.INTERNAL_ERROR, ex);
				}
				finally
				{
					Monitor.Exit(this.oSyncLock);
				}
			}
			else
			{
				oError = new SCommunicationError(ECommunicationError.TIMEOUT);
			}
			return oError;
		}

		/// <summary>
		/// Expects a reply of 6 + iBytesToRead bytes. The frame must start with STARTBYTE and its
		/// CRC must match. Its header must echo the request, and its length byte must be at least
		/// iBytesToRead, or the method returns an error. aReadData gets the full length the frame
		/// declares, which can be longer than iBytesToRead.
		/// </summary>
		private SCommunicationError Read(EChannel eChannel, ECommand eCmd, Enum eSubCmd, Int32 iBytesToRead, out byte[] aReadData)
		{
			Int32 iPackageLength = 5 + iBytesToRead + 1;
			byte[] aPackage = new byte[0];
			byte bCheckSum;
			aReadData = new byte[0];
			
			if (this.WaitForBytesReceived(iPackageLength))
			{
				if(bThreadIsRunning)
				{
					aPackage = new byte[aPendingPackage.Length];
					Array.Copy(aPendingPackage, 0, aPackage, 0, aPackage.Length);
					aPendingPackage = new byte[0];	
				}
				else
				{
					try
					{
						this.oSerialPort.Read(out aPackage, 0, iPackageLength);
					}
					catch(Exception ex)
					{	
						ShowAndLogDebugMessage("Read()", EDebugLevel.CRITICAL, ex);
						return new SCommunicationError(ECommunicationError.INTERNAL_ERROR, ex);
					}
				}

				if (aPackage[0] != STARTBYTE)
				{
					return new SCommunicationError(ECommunicationError.UNKNOWN_LAYER_2_MODE);
				}
				// The CRC covers everything between the start byte and the CRC byte itself, the
				// same range Write covers when it sends.
				bCheckSum = this.CalcCRC8(1, aPackage, aPackage.Length - 2);
				if (aPackage[aPackage.Length - 1] != bCheckSum)
				{
					return new SCommunicationError(ECommunicationError.CRC_ERROR);
				}
				// A header that does not echo the request is reported as CRC_ERROR, the same as a
				// checksum mismatch.
				if (aPackage[1] != (Byte)eChannel ||
					aPackage[2] != (Byte)eCmd ||
					aPackage[3] != Convert.ToByte(eSubCmd) ||
					aPackage[4] < iBytesToRead)
				{
					return new SCommunicationError(ECommunicationError.CRC_ERROR);
				}
				aReadData = new Byte[aPackage[4]];
				Array.Copy(aPackage, 5, aReadData, 0, aReadData.Length);

				this.dtLastReceivedPackage = DateTime.Now;

				ShowAndLogDebugMessage("Read: " + eChannel.ToString() + ", " + eCmd.ToString() + ", " + eSubCmd.ToString() + ", " + BitConverter.ToString(aReadData), EDebugLevel.INFORMATION);
				return new SCommunicationError(ECommunicationError.OK, aReadData.Length);
			}
			else if(aLastErrorPackage != null)
			{
				aReadData = new byte[aLastErrorPackage[4]];
				Array.Copy(aLastErrorPackage, 5, aReadData, 0, aReadData.Length);
				aLastErrorPackage = null;
			}
			ShowAndLogDebugMessage("Received too less bytes!", EDebugLevel.INFORMATION);
			return new SCommunicationError(ECommunicationError.NO_RESPONSE);
		}

		protected void Write(EChannel eChannel, ECommand eCmd, Enum eSubCmd, byte[] aWriteData)
		{
			this.Write(eChannel, eCmd, eSubCmd, aWriteData.Length, aWriteData);
		}

		protected void Write(EChannel eChannel, ECommand eCmd, Enum eSubCmd, Int32 iBytesToWrite, byte[] aWriteData)
		{
			// Inner frame body: channel, command, subcommand, length, data. The subcommand is
			// accepted as any Enum and converted to one byte. The length is also cast to one byte,
			// so payloads longer than 255 bytes do not fit the length field.
			byte[] aPackage = new byte[4 + iBytesToWrite];	// channel, cmd, subcmd, length, data

			ShowAndLogDebugMessage("Write: " + eChannel.ToString() + ", " + eCmd.ToString() + ", " + eSubCmd.ToString() + ", " + BitConverter.ToString(aWriteData), EDebugLevel.INFORMATION);
			aPackage[0] = (byte)eChannel;
			aPackage[1] = (byte)eCmd;
			aPackage[2] = Convert.ToByte(eSubCmd);
			aPackage[3] = (byte)iBytesToWrite;
			Array.Copy(aWriteData, 0, aPackage, 4, iBytesToWrite);
			this.Write(aPackage);
		}

		private void Write(byte[] aPayLoadData)
		{
			// Wraps the body as STARTBYTE, body, CRC-8, where the CRC covers the body only. For
			// example, a 5-byte body becomes a 7-byte frame.
			int iPackageLength = aPayLoadData.Length + 2;	// startbyte, crcbyte
			byte[] aPackage = new byte[iPackageLength];

			aPackage[0] = STARTBYTE;
			Array.Copy(aPayLoadData, 0, aPackage, 1, aPayLoadData.Length);
			aPackage[iPackageLength - 1] = this.CalcCRC8(0, aPayLoadData, aPayLoadData.Length);

			this.Write(iPackageLength, aPackage);
		}

		static readonly byte[] aCrc8TableStandard =
		{
			0x00, 0x8d, 0x97, 0x1a, 0xa3, 0x2e, 0x34, 0xb9, 0xcb, 0x46, 0x5c, 0xd1, 0x68, 0xe5, 0xff, 0x72
		};

		/// <summary>
		/// CRC-8 computed four bits at a time with the 16-entry table. The register starts at 0xFF
		/// and takes the high nibble, then the low nibble, of each byte. Only the low 8 bits are
		/// kept after each step.
		/// </summary>
		private byte CalcCRC8(int iStartIndex, byte[] aData, int iByteCount)
		{
			UInt32 iCrc = 0xFF;
			for (int iCnt = iStartIndex; iCnt < iStartIndex + iByteCount; iCnt++)
			{
				iCrc = 0xFF & (aCrc8TableStandard[(0xFF & (iCrc ^ aData[iCnt])) >> 4] ^ (iCrc << 4));
				iCrc = 0xFF & (aCrc8TableStandard[((0xFF & (iCrc ^ (aData[iCnt] << 4)))) >> 4] ^ (iCrc << 4));
			}
			return (byte)iCrc;
		}

		/// <summary>
		/// Serial write errors are logged and swallowed, so a failed write shows up only as a
		/// missing reply in the following read.
		/// </summary>
		private void Write(Int32 iBytesToWrite, byte[] aWriteData)
		{
			try
			{
				ShowAndLogDebugMessage("Write()", EDebugLevel.RAW_COM, aWriteData);
				
				this.oSerialPort.Write(aWriteData, 0, iBytesToWrite);
			}
			catch(Exception ex)
			{
				ShowAndLogDebugMessage("Write()", EDebugLevel.CRITICAL, ex);
			}
		}

		/// <summary>
		/// Waits until a reply of iByteCount bytes is available or the serial ReadTimeout passes.
		/// With the reader thread running, it also stops once bPendingRequest is cleared, meaning a
		/// matching reply arrived. The result is true only if that reply is at least iByteCount
		/// long. Without the thread, it polls BytesToRead on the port.
		/// </summary>
		private bool WaitForBytesReceived(Int32 iByteCount)
		{
			DateTime dtTimeout = DateTime.Now.AddMilliseconds(this.oSerialPort.ReadTimeout);
			if(bThreadIsRunning)
			{
				while(aPendingPackage.Length < iByteCount && bPendingRequest)
				{
					if(dtTimeout < DateTime.Now)
					{   
						break;
					}
					Thread.Sleep(1);
				}
				if(aPendingPackage != null && aPendingPackage.Length > 0)
				{
					ShowAndLogDebugMessage("PendingPackage", EDebugLevel.RAW_COM, aPendingPackage);
				}
				else
				{
					ShowAndLogDebugMessage("PendingPackage: Is Empty!", EDebugLevel.VERBOSE);
				}
				return aPendingPackage.Length >= iByteCount;
			}
			else
			{
				try
				{
					while(oSerialPort.BytesToRead < iByteCount)
					{
						if(dtTimeout < DateTime.Now)
						{   
							break;
						}
						Thread.Sleep(1);
					}
					return oSerialPort.BytesToRead >= iByteCount;
				}
				catch(Exception ex)
				{
					ShowAndLogDebugMessage("WaitForBytes Failed", EDebugLevel.CRITICAL, ex);
				}
			}
			return false;
		}

		/// <summary>
		/// Calculates a LIN package id by a given number.
		/// </summary>
		/// <param name="iPID"></param>
		/// <returns></returns>
		static byte CalcLINPID(int iPID)
		{
			/*
			 * Calculate LIN PID
			 */
			Boolean bP0 = ((byte)(iPID & 0x01) >> 0) == 1;
			Boolean bP1 = ((byte)(iPID & 0x02) >> 1) == 1;
			Boolean bP2 = ((byte)(iPID & 0x04) >> 2) == 1;
			Boolean bP3 = ((byte)(iPID & 0x08) >> 3) == 1;
			Boolean bP4 = ((byte)(iPID & 0x10) >> 4) == 1;
			Boolean bP5 = ((byte)(iPID & 0x20) >> 5) == 1;
			Boolean bP6 = bP0 ^ bP1 ^ bP2 ^ bP4;
			Boolean bP7 = (bP1 ^ bP3 ^ bP4) == bP5;

			return (byte)((bP7 ? 0x80 : 0) | (bP6 ? 0x40 : 0) | iPID);
		}

		/// <summary>
		/// LIN checksum over all bytes but the last: each carry above 0xFF is added back into the
		/// low byte, and the result is inverted. For example, F0 20 sums to 0x110, folds to 0x11
		/// and gives 0xEE. Read passes the PID as the first byte, so the PID is included.
		/// </summary>
		private byte CalcLINCheckSum(byte[] aPackage)
		{
			UInt32 iSum = 0;
			for (int iCounter = 0; iCounter < aPackage.Length - 1; iCounter++)
			{
				iSum += aPackage[iCounter];
				if (iSum > 0xFF)
				{
					byte iUpperBytes = (byte)((iSum & 0xF00) >> 8);
					iSum = (iSum & 0xFF) + iUpperBytes;
					if (iSum == 256)
					{
						iSum = 1;
					}
				}
			}
			return (byte)~iSum;
		}

		/// <summary>
		/// One SendOnPid package: protected id, 9 data bytes ending in a checksum over the PID and
		/// the first 8 bytes, then the duration in big-endian order. Size is 12 bytes, and a
		/// duration of 60000 ends the package with EA 60.
		/// </summary>
		private struct LinSendConfiguration
		{
			public Byte aPID;
			public byte[] aData;
			public UInt16 uDuration;

			public byte Size
			{
				get { return (byte)(1 + this.aData.Length + 2); }
			}

			public LinSendConfiguration(byte aPID, IPDPCommand oPDP, UInt16 uDuration)
			{
				this.aPID = 0x0;
				this.uDuration = uDuration;
				this.aData = new byte[9];
				this.aData[0] = (byte)new Random().Next(0, 255);		// 0xA0 doesn't work for call and pick ECU's. But random byte works for 100%;
				// Six bytes of the PDP package go to data positions 2-7; position 1 stays zero.
				Array.Copy(oPDP.RawPackage, 0, this.aData, 2, 6);
				this.aPID = CalcLINPID(aPID);
				this.aData[this.aData.Length-1] = CalcLINCheckSum(this.aPID, this.aData);
			}

			public LinSendConfiguration(byte aPID, byte[] aInput, UInt16 uDuration)
			{
				this.aPID = 0x0;
				this.uDuration = uDuration;
				this.aData = new byte[9];
				// Takes the first 8 input bytes, so aInput must hold at least 8.
				Array.Copy(aInput, 0, this.aData, 0, 8);
				this.aPID = CalcLINPID(aPID);
				this.aData[this.aData.Length - 1] = CalcLINCheckSum(this.aPID, this.aData);
			}

			public byte[] ToArray()
			{
				byte[] aPackage = new byte[this.Size];
				aPackage[0] = this.aPID;
				Array.Copy(this.aData, 0, aPackage, 1, this.aData.Length);
				aPackage[aPackage.Length - 2] = (byte)((this.uDuration >> 8) & 0xFF);
				aPackage[aPackage.Length - 1] = (byte)(this.uDuration & 0xFF);
				return aPackage;
			}

			/// <summary>
			/// Same carry folding as the outer CalcLINCheckSum, but seeded with the PID and summing
			/// the 8 bytes before the checksum slot.
			/// </summary>
			private byte CalcLINCheckSum(byte aPID, byte[] aPackage)
			{
				UInt32 iSum = aPID;
				for (int iCounter = 0; iCounter < aPackage.Length - 1; iCounter++)
				{
					iSum += aPackage[iCounter];
					if (iSum > 0xFF)
					{
						byte iUpperBytes = (byte)((iSum & 0xF00) >> 8);
						iSum = (iSum & 0xFF) + iUpperBytes;
						if (iSum == 256)
						{
							iSum = 1;
						}
					}
				}
				return (byte)~iSum;
			}
		}
		
		/// <summary>
		/// A parked LIN master write. GetPackage lays it out as counter, timeout, payload size and
		/// PID, then the data, zero-padded to at least 8 bytes.
		/// </summary>
		private class LINBufferItem
		{
			public byte iPackageCounter;
			public byte iTimeout;
			public byte iSize;
			public byte iPID;
			public byte[] aData;

			public byte PayLoadSize
			{
				get
				{
					return (byte)(8 < this.iSize ? this.iSize : 8);
				}
			}

			public int TotalSize
			{
				get
				{
					// With iSize 3 the payload is padded to 8, so TotalSize is 12. With iSize 10
					// TotalSize is 14.
					return 4 + ((8 < this.iSize) ? this.iSize : 8);				// 4 is the header size for this package format
				}
			}
			public byte[] GetPackage()
			{
				byte[] aPackage = new byte[this.TotalSize];
				aPackage[0] = this.iPackageCounter;
				aPackage[1] = this.iTimeout;
				aPackage[2] = this.PayLoadSize;
				aPackage[3] = this.iPID;
				Array.Copy(this.aData, 0, aPackage, 4, (int)this.iSize);
				return aPackage;
			}
		}

		#endregion Serial Port Dependencies

		#region Port-Managment

		#region Parse Logic

		#region Easy Parse Methods

		/// <summary>
		/// Runs on the reader thread. Traffic frames become LINEventArgs with a PC time derived
		/// from the device timestamp and are raised to subscribers, so a slow handler delays the
		/// thread's other work. UartTransferData frames feed the UART receive buffer.
		/// </summary>
		private void ParseLIN(byte bChannel, byte bCommand, byte bSubCommand, int iPayLoadSize, byte[] aData)
		{
			if (bCommand != (byte)ECommand.LIN)
				return;

			switch (bSubCommand)
			{
				case (byte)ELINCmd.Traffic:
					LINEventArgs oArgs;
					// The first four data bytes are the device timestamp, read in machine byte
					// order. Every Traffic frame also adds a drift sample.
					UInt32 iTimeSp = BitConverter.ToUInt32(aData, 0);
					this.CheckTimeDrift(iTimeSp);

					if (iPayLoadSize < 6)
					{
						// The frame id is byte 4 with the two parity bits masked off. Payloads
						// shorter than 6 bytes carry no data.
						oArgs = new LINEventArgs((byte)(aData[4] & 0x3F), this.GetDateTimeSamp(iTimeSp), new byte[0]);
					}
					else
					{
						// Data starts at byte 5 and excludes the last payload byte. A 14-byte
						// payload gives 8 data bytes, from indexes 5 to 12.
						byte[] aResp = new byte[iPayLoadSize - 6];
						Array.Copy(aData, 5, aResp, 0, iPayLoadSize - 6);
						oArgs = new LINEventArgs((byte)(aData[4] & 0x3F), this.GetDateTimeSamp(iTimeSp), aResp);
					}

					if (this.ReceiveLIN != null)
					{
						this.ReceiveLIN(this, oArgs);
					}
					break;

				case (byte)ELINCmd.UartTransferData:
					// A UART data frame is accepted only if it starts with ACK and its second byte
					// equals the number of bytes that follow. Otherwise it is dropped without a
					// message.
					if (aData.Length < 2)
						return;

					if (aData[0] != ACK)
						return;

					if (aData[1] != (aData.Length - 2))
						return;

					lock (this.oUartBufferLock)
					{
						for (int iPackageCounter = 2; iPackageCounter < aData.Length; iPackageCounter++)
						{
							this.liUartReceiveBuffer.Add(aData[iPackageCounter]);
						}
					}
					break;
			}
		}

		private void ParseUSniff(byte bChannel, byte bCommand, byte bSubCommand, int iPayLoadSize, byte[] aData)
		{
			// all USniff/Version request stuff is handled for now via ACK/NAK onyl! no implementation needed here...
		}

		#endregion Easy Parse Methods

		#region NackCheck


		/// <summary>
		/// Both checks read the channel, command and subcommand positions of a full frame. LIN
		/// Traffic frames and USniff GetTimeStamp frames are excluded from NAK storage, and
		/// everything else on those channels passes.
		/// </summary>
		private bool LINNacCheck(byte[] aPayload)
		{
			if (aPayload[1] == (byte)EChannel.LIN && aPayload[2] == (byte)ECommand.LIN && aPayload[3] == (byte)ELINCmd.Traffic)
				return false;

			return true;
		}

		private bool UsniffNacCheck(byte[] aPayload)
		{
			if (aPayload[1] == (byte)EChannel.USniff && aPayload[2] == (byte)ECommand.USniff && aPayload[3] == (byte)EUSniffCmd.GetTimeStamp)
				return false;

			return true;
		}

		#endregion NackCheck

		#endregion Parse Logic

		#region Time Synchronization

		/// <summary>
		/// Compares the PC time with the converted device time. Each sample is clamped: values
		/// between -250 and 250 ms are kept as they are, and values beyond that become -10 or
		/// C_MAX_TIME_CORRECTION. On the 21st sample the average is clamped to that range and
		/// applied to the base time. For example, 21 samples of +4 move the base 4 ms later.
		/// </summary>
		protected void CheckTimeDrift(UInt32 iTimeStamp)
		{
			Double dDrift = (DateTime.Now - this.GetDateTimeSamp(iTimeStamp)).TotalMilliseconds;
			if (-250 < dDrift && dDrift < 250)
			{
				this.liLatestTimeStampDrift.Add(dDrift);
			}
			else if (dDrift < -250)
			{
				this.liLatestTimeStampDrift.Add(-10d);
			}
			else
			{
				this.liLatestTimeStampDrift.Add(C_MAX_TIME_CORRECTION);
			}

			if (this.liLatestTimeStampDrift.Count > 20)
			{
				Double dAvrgDrift = this.liLatestTimeStampDrift.Average();
				this.liLatestTimeStampDrift.Clear();
				if (dAvrgDrift < -10)
				{
					dAvrgDrift = -10;
				}
				else if (C_MAX_TIME_CORRECTION < dAvrgDrift)
				{
					dAvrgDrift = C_MAX_TIME_CORRECTION;
				}
				this.kvpTimeLookUp = new KeyValuePair<DateTime, UInt32>(this.kvpTimeLookUp.Key.AddMilliseconds(dAvrgDrift), this.kvpTimeLookUp.Value);
			}
		}

		/// <summary>
		/// Adds the tick difference from the base pair as milliseconds. The subtraction is
		/// unsigned, so a counter that wrapped past zero since the base still gives the forward
		/// difference; a base of 4294967000 and a timestamp of 200 give 496.
		/// </summary>
		protected DateTime GetDateTimeSamp(UInt32 iTimeStamp)
		{
			return this.kvpTimeLookUp.Key.AddMilliseconds(iTimeStamp - this.kvpTimeLookUp.Value);
		}

		#endregion Time Synchronization

		public const string C_PORTNAME_PREFIX = "DMS-PCIA";
		internal const string C_CHANTAL_PID = "PID_B00B";

		public virtual string[] GetAvailablePorts()
		{
			List<string> arList = GetChantalPorts();
			return arList.ToArray();
		}

		public virtual string[] GetPortNames()
		{
			List<string> arList = GetChantalPorts();
			return arList.ToArray();
		}

		/// <summary>
		/// Queries WMI for serial ports whose PNP device id contains both filter strings. Each
		/// DeviceID, for example COM7, is reported as DMS-PCIA7, the same form as PortName.
		/// </summary>
		public static List<string> GetChantalPorts()
		{
			List<string> arList = new List<string>();
			
			ManagementObjectSearcher oObserver = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_SerialPort WHERE PNPDeviceID LIKE '%VID_2E77%' AND " + "PNPDeviceID LIKE '%" + C_CHANTAL_PID + "%'");
			
			foreach (ManagementBaseObject oDevice in oObserver.Get())
			{
				string sTPortName = oDevice["DeviceID"].ToString();
				arList.Add(C_PORTNAME_PREFIX + sTPortName.Remove(0, 3));
			}
			return arList;
		}

		/// <summary>
		/// Opens the communication between device and serial port.
		/// </summary>
		public void Open()
		{
			this.ShowAndLogDebugMessage("Open()", EDebugLevel.INFORMATION);
			// The port is configured and opened only if it is closed. A leftover reader thread is
			// told to stop and given 250 ms before the reference is dropped.
			if (!this.oSerialPort.IsOpen)
			{
				try
				{
					bIsOpen = false;
					this.oSerialPort.BaudRate = 500000;
					this.oSerialPort.Parity = Parity.None;
					this.oSerialPort.StopBits = StopBits.One;
					this.oSerialPort.DataBits = 8;
					this.oSerialPort.ReadTimeout = C_CHANTAL_COM_TIMEOUT;
					this.oSerialPort.WriteTimeout = C_CHANTAL_COM_TIMEOUT;
					this.oSerialPort.Open();
					this.oSerialPort.DiscardInBuffer();
					this.oSerialPort.DiscardOutBuffer();
					if (this.oThread != null)
					{
						this.bThreadStop = true;
						Thread.Sleep(250);
						this.oThread = null;
					}
				}
				catch (Exception ex)
				{
					this.ShowAndLogDebugMessage("Open()", EDebugLevel.CRITICAL, ex);
					return;
				}
			}
			
			byte[] aResponsePackage = new byte[3];
			// This runs before the new reader thread starts, so the replies are read straight from
			// the port.
			SCommunicationError oError = this.ReadVersion();

			if(oError.IsError)
			{
				bIsOpen = false;
				// reboot bootloader, if in it
				Write(EChannel.USniff, ECommand.USniff, EUSniffCmd.Reboot, new byte[1]);
				Thread.Sleep(750);
				this.oSerialPort.DiscardInBuffer();
				this.oSerialPort.DiscardOutBuffer();
				this.ShowAndLogDebugMessage("Open()", EDebugLevel.ERROR);
				return;
			}

			this.OpenAbstract();

			byte[] aData = new byte[4];
			// Captures the device's 4-byte timestamp together with the current PC time. This pair
			// is the base for every later timestamp conversion, and the drift history is reset.
			if (this.TransferData(EChannel.USniff, ECommand.USniff, EUSniffCmd.GetTimeStamp, 1, new byte[] { 0x00 }, 4, out aData).IsError)
			{
				bIsOpen = false;
				this.ShowAndLogDebugMessage("Open()", EDebugLevel.ERROR);
				return;
			}
			this.kvpStartTimeAndValue = new KeyValuePair<DateTime, UInt32>(DateTime.Now, BitConverter.ToUInt32(aData, 0));
			this.kvpTimeLookUp = new KeyValuePair<DateTime, UInt32>(this.kvpStartTimeAndValue.Key, this.kvpStartTimeAndValue.Value);
			this.liLatestTimeStampDrift = new List<double>();
			this.oSerialPort.DiscardInBuffer();
			this.oSerialPort.DiscardOutBuffer();
			aData = new byte[6];
			// A failed serial-number query is not fatal; aSerialNumber simply stays as before.
			if (!this.TransferData(EChannel.USniff, ECommand.USniff, EUSniffCmd.SerialNumber, 1, new byte[] { 0x00 }, 6, out aData).IsError)
			{
				this.aSerialNumber = aData;
			}
			this.oSerialPort.DiscardInBuffer();
			this.oSerialPort.DiscardOutBuffer();
			this.bThreadStop = false;
			this.oThread = new Thread(this.ThreadFunc)
			{
				Name = "USniff",
				IsBackground = true,
				Priority = ThreadPriority.AboveNormal
			};
			this.oThread.Start();
			// Replies are routed through the thread as soon as bThreadIsRunning is true, so Open
			// waits for it before allowing further commands.
			while(!this.bThreadIsRunning)
			{
				Thread.Sleep(20);
			}
			this.oLINBufferItem = null;
			this.ResetWakeUpTime();
			// The port is marked open only after the thread is running, and the first master start
			// is forced to pulse.
			this.bFirstPulse = true;
			bIsOpen = true;
		}

		/// <summary>
		/// Closes the communication port.
		/// </summary>
		public void Close()
		{
			byte[] aResetPackage = new byte[3];
			this.ShowAndLogDebugMessage("Close()", EDebugLevel.INFORMATION);
			// The thread is only flagged and given 50 ms. The mode-stop commands below can still
			// go through the pending-package path while bThreadIsRunning remains true.
			this.bThreadStop = true;
			if (this.oThread != null)
			{
				Thread.Sleep(50);
				this.oThread = null;
			}
			this.kvpTimeLookUp = new KeyValuePair<DateTime, UInt32>(DateTime.MinValue, 0);
			try
			{
				if (this.oSerialPort.IsOpen)
				{
					try
					{
						// Errors while stopping the current mode are swallowed so the port is
						// still closed afterwards.
						switch (this.enLINMode)
						{
							case ELINType.UART:
								this.StopUARTMode();
								break;
							case ELINType.LIN_Master:
								this.StopLINMaster();
								break;
							case ELINType.LIN_Slave:
								this.StopLINSlaveCommunication();
								break;
						}
					}
					catch (Exception)
					{
					}
					this.enLINMode = ELINType.None;
					this.ActivePortMode = EPortMode.NONE;
					this.CloseAbstract();

					this.DisableLIN();
					this.oSerialPort.DiscardInBuffer();
					this.oSerialPort.DiscardOutBuffer();
					this.oSerialPort.Close();
				}
				
				bIsOpen = false;
			}
			catch (Exception e)
			{
				this.ShowAndLogDebugMessage("Close()", EDebugLevel.CRITICAL, e);
			}
		}

		#endregion Port-Managment
		#endregion Names, Descriptions, Commands
		#endregion ISerialPortWrapper
		#region LIN

		/// <summary>
		/// 0xFF clears the whole id table. Any other id is converted to its protected form and
		/// added.
		/// </summary>
		public SCommunicationError SetFilter(byte bPID)
		{
			byte[] aData = new byte[1];
			if (bPID == 0xFF)
			{
				return this.TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.PIDTableClear, 1, new byte[] { 0x00 });
			}
			return this.TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.PIDTableAdd, 1, new byte[] { CalcLINPID(bPID) });
		}

		/// <summary>
		/// Removes a single protected id. 0xFF is refused with NOT_SUPPORTED, because clearing
		/// everything is done through SetFilter.
		/// </summary>
		public SCommunicationError ClearFilter(byte bPID)
		{
			if (bPID == 0xFF)
			{
				return new SCommunicationError(ECommunicationError.NOT_SUPPORTED);
			}
			return this.TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.PIDTableRemove, 1, new byte[] { CalcLINPID(bPID) });
		}

		public SCommunicationError AddSendPackageToDevice(byte aPID, byte[] aData)
		{
			// A SendPackageDuration of 0 is replaced by 60000. The command is tried up to three
			// times, and TIMEOUT is returned if all three fail.
			var oData = new LinSendConfiguration(aPID, aData, (this.Duration == 0) ? ((UInt16)60000) : (this.Duration));
			for (int iCounter = 0; iCounter < 3; iCounter++)
			{
				if (!TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.SendOnPid, oData.Size, oData.ToArray()).IsError)
				{
					return new SCommunicationError(ECommunicationError.OK);
				}
			}
			return new SCommunicationError(ECommunicationError.TIMEOUT);
		}

		public SCommunicationError RemoveSendPackageToDevice(byte aPID)
		{
			return this.TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.CancelSendOnPid, 1, new byte[] { 0x00 });
		}

		public SCommunicationError WakeUpMaster()
		{
			return this.TransferCommand(EChannel.LIN, ECommand.LIN, ELINCmd.WakeUp, 1, new byte[] { 0x00 });
		}

		#endregion LIN
		#region General

		/// <summary>
		/// Requests the firmware version of the device.
		/// </summary>
		public SCommunicationError ReadVersion()
		{
			// The reply holds three bytes in reverse order. For example, bytes 03 02 01 become
			// version 1.2.3 (major from byte 2, build from byte 0). On failure Version is reset to
			// null.
			byte[] aPackage = new byte[3];
			SCommunicationError oError = this.TransferData(EChannel.USniff, ECommand.USniff, EUSniffCmd.Version, 1, new byte[1], 3, out aPackage);

			if (oError.IsError)
			{
				this.oVersion = null;
				this.ShowAndLogDebugMessage("Read Version failed!", EDebugLevel.ERROR);
				return oError;
			}

			this.oVersion = new Version(aPackage[2], aPackage[1], aPackage[0]);
			this.ShowAndLogDebugMessage("Connected to USniff Version: " + (aPackage[2]).ToString() + "." + (aPackage[1]).ToString() + "." + (aPackage[0]).ToString() + ".", EDebugLevel.INFORMATION);
			return oError;
		}

		#region SelfUpdate

		public SCommunicationError SelfUpdateStart(int iFileSize)
		{
			return this.TransferCommand(EChannel.USniff, ECommand.USniff, EUSniffCmd.SelfUpdatePrepare, 4, BitConverter.GetBytes((UInt32)iFileSize));
		}

		public SCommunicationError SelfUpdateWrite(byte[] aData)
		{
			return this.TransferCommand(EChannel.USniff, ECommand.USniff, EUSniffCmd.SelfUpdateWrite, aData.Length, aData);
		}

		public SCommunicationError SelfUpdateCommit()
		{
			return this.TransferCommand(EChannel.USniff, ECommand.USniff, EUSniffCmd.SelfUpdateCommit, 1, new byte[]{0x00});
		}

		#endregion SelfUpdate

		#endregion General

		#region Identify-Function

		/// <summary>
		/// Starts the identify function of the device. With this optical function the device can be identify with it's COM interface.
		/// </summary>
		public Int32 Identify()
		{
			// Three fade-on and fade-off cycles of GPIO1, followed by switching fading off.
			// Command errors are not checked; only an exception gives -1. A closed port returns 0
			// without doing anything.
			if (this.oSerialPort.IsOpen)
			{
				try
				{
					this.LedFade(true, 500, ELeds.GPIO1);
					Thread.Sleep(750);
					this.LedFade(false, 500, ELeds.GPIO1);
					Thread.Sleep(1500);
					this.LedFade(true, 500, ELeds.GPIO1);
					Thread.Sleep(750);
					this.LedFade(false, 500, ELeds.GPIO1);
					Thread.Sleep(1500);
					this.LedFade(true, 500, ELeds.GPIO1);
					Thread.Sleep(750);
					this.LedFade(false, 500, ELeds.GPIO1);
					Thread.Sleep(1500);
					this.LedDisabled();
				}
				catch (Exception ex)
				{
					this.ShowAndLogDebugMessage("Identify()", EDebugLevel.CRITICAL, ex);
					return -1;
				}
			}
			return 0;
		}

		#endregion Identify-Function
		#region LED-Functions

		private SCommunicationError LedFade(bool bActivate, Int32 iFadeTime, ELeds eLeds)
		{
			byte[] bCommandPackage = new byte[3];
			// The fade time is clamped to 100-25500 ms and sent in units of 100 ms, so 500 becomes
			// 5.
			if (iFadeTime > 25500)
				iFadeTime = 25500;
			else if (iFadeTime < 100)
				iFadeTime = 100;

			bCommandPackage[0] = (byte)eLeds;
			bCommandPackage[1] = (byte)(((eLeds.HasFlag(ELeds.GPIO1) && bActivate) ? 1 : 0) + ((eLeds.HasFlag(ELeds.GPIO2) && bActivate) ? 2 : 0));
			bCommandPackage[2] = (byte)(iFadeTime / 100);

			return this.TransferCommand(EChannel.USniff, ECommand.TEST, ETestCmd.LED_FADE, 3, bCommandPackage);
		}

		private SCommunicationError LedDisabled()
		{
			return this.TransferCommand(EChannel.USniff, ECommand.TEST, ETestCmd.LED_FADE_OFF, 1, new byte[1]);
		}
		
		#endregion LED-Functions
		#region Overrides

		/// <summary>
		/// Hooks for derived classes. OpenAbstract runs after the version check and before the time
		/// base is read, and CloseAbstract runs before LIN is disabled.
		/// </summary>
		protected virtual void CloseAbstract()
		{
		}

		protected virtual void OpenAbstract()
		{
		}
		
		#endregion Overrides

		/// <summary>
		/// Reader loop. It appends whatever bytes are available, then pulls complete frames from
		/// the front: it skips to a start byte, waits for the 5-byte header and the declared
		/// length, and checks the CRC. Each valid frame is passed to its channel parser, matched
		/// against the pending request, and checked for NAK storage.
		/// </summary>
		private void ThreadFunc()
		{
			List<byte> liPackage = new List<byte>();

			this.bThreadIsRunning = true;

			while (!this.bThreadStop)
			{
				try
				{
					if (this.oSerialPort.BytesToRead > 0)
					{
						int iReceived = this.oSerialPort.BytesToRead;
						byte[] aReceived;
						this.oSerialPort.Read(out aReceived, 0, iReceived);
						liPackage.AddRange(aReceived);
						dtLastReceivedPackage = DateTime.Now;
					}
					else
					{
						// Sleep(0) yields the rest of the time slice without a fixed delay, which
						// keeps reply latency low.
						Thread.Sleep(0);
					}
				}
				catch(Exception e)
				{
					// we should note about that, if this thread goes down, no comm is possible anymore...
					ShowAndLogDebugMessage("Thread Read Failed", EDebugLevel.CRITICAL, e);
					// A read error stops the loop only when the port is no longer open. Other
					// errors are logged and the loop keeps polling.
					if(this.oSerialPort != null && !oSerialPort.IsOpen)
					{
						bThreadStop = true;
					}
				}
				while (liPackage.Count > 0)
				{
					if (liPackage[0] != STARTBYTE)
					{
						liPackage.RemoveAt(0);
						continue;
					}
					if (liPackage.Count < 5)	// active are: HEADER(2), COMMAND(2), LENGTH(1)
					{
						break;
					}

					int iDataLength = liPackage[4];

					// For a length byte of 1 the frame is 7 bytes and the CRC is computed over the
					// 5 bytes at indexes 1 to 5.
					byte[] aCompletePackage = new byte[5 + iDataLength + 1];	// CalcCRC is always over length 1 byte + data length

					if (liPackage.Count < aCompletePackage.Length)
					{
						break;
					}

					byte bCrc = this.CalcCRC8(1, liPackage.ToArray(), aCompletePackage.Length - 2);

					if (liPackage[aCompletePackage.Length - 1] != bCrc)
					{
						// On a CRC mismatch only the first byte is dropped, so a start byte inside
						// the discarded data can still begin the next frame.
						liPackage.RemoveAt(0);
						continue;
					}

					// package is valid! read it!
					for (int iCounter = 0; iCounter < aCompletePackage.Length; iCounter++)
					{
						aCompletePackage[iCounter] = liPackage[0];
						liPackage.RemoveAt(0);
					}
					byte bChannel = aCompletePackage[1];
					byte bCommand = aCompletePackage[2];
					byte bSubCmd = aCompletePackage[3];
					byte[] aData = new byte[iDataLength];
					Array.Copy(aCompletePackage, 5, aData, 0, iDataLength);

					// call respective parser
					if (dicParseLookUp.ContainsKey((EChannel)aCompletePackage[1]))
					{
						dicParseLookUp[(EChannel)aCompletePackage[1]].Invoke(bChannel, bCommand, bSubCmd, iDataLength, aData);
					}
					else
					{
						ShowAndLogDebugMessage("Unknown Packet", EDebugLevel.RAW_COM, aCompletePackage);
					}

					// A matching reply is copied out for the waiting Read and clears any stored
					// NAK. If its first data byte is PENDING, the copy is discarded and the
					// request stays pending, so the waiter keeps polling for the final reply.
					if (bPendingRequest && (byte)tPendingFilter.Item1 == bChannel && (byte)tPendingFilter.Item2 == bCommand && Convert.ToByte(tPendingFilter.Item3) == bSubCmd)
					{
						aLastErrorPackage = null;
						aPendingPackage = new byte[5 + iDataLength + 1];
						Array.Copy(aCompletePackage, 0, aPendingPackage, 0, aPendingPackage.Length);
						if(aPendingPackage.Length > 6 && aPendingPackage[5] == PENDING)
						{
							aPendingPackage = new byte[0];
							this.bPendingRequest = true;
						}
						else
						{
							this.bPendingRequest = false;
						}
					}

					// NAK frames that pass the channel filter are stored for Read's timeout path.
					// This happens even for frames that also matched the pending request.
					if (dicNacCheck.ContainsKey((EChannel)bChannel) && dicNacCheck[(EChannel)bChannel].Invoke(aCompletePackage) &&
						aCompletePackage[5] == NAK)
					{
						aLastErrorPackage = new byte[5 + iDataLength + 1];
						Array.Copy(aCompletePackage, 0, aLastErrorPackage, 0, aLastErrorPackage.Length);
					}
				}
			}
			this.bThreadIsRunning = false;
		}
		#endregion Methods
	}
}
