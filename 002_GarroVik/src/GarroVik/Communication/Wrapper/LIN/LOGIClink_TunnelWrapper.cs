using GarroVik.Communication.Base.DataTypes.Debug;
using LOGIClinkAPINet;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.LIN.Base;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LIN.DataTypes;
using GarroVik.Communication.Wrapper.LogicLink;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;

namespace GarroVik.Communication.Wrapper.LIN
{
	/// <summary>
	/// Represents the Wrapper for LOGIClink LIN LL devices in tunnel mode
	/// It MUST use the <see cref="LOGIClink_PortWrapper.LOGIClink"/> from <see cref="LOGIClink_PortWrapper"/>
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Always)]
	public class LOGIClink_TunnelWrapper : LOGIClink_PortWrapper, ISharedPortWrapperLIN
	{
		// Results of Connect(): 1 connected, 0 not, -1 the adapter was reset and the caller may try again.
		private const int True = 1;
		private const int False = 0;
		private const int TryAgain = -1;
		// LIN frame identifiers have six bits (0..63).
		private const byte C_SIX_BIT_LIMITATION = 0x3F;

		#region Definitionen

		/// <summary>
		/// An optioanl debugname
		/// </summary>
		private static readonly string C_DEBUG_NAME = "LL_LIN_TUNNEL";

		/// <summary>
		/// The Timeout in seconds "C_AUTODISCONNECT"
		/// C_AUTODISCONNECT decides if a pulse is needed if time is elapsed before the last message
		/// </summary>
		public const int C_AUTODISCONNECT = 5;

		/// <summary>
		/// The constant Port Prefix "LIN-LL" represents an LOGIClink LIN identifier
		/// </summary>
		public const string C_PORTNAME_PREFIX = "LIN-LL";

		/// <summary>
		/// The Maximum BaudRate this wrapper supports
		/// </summary>
		public const int MAX_BAUDRATE = 140000;

		#endregion

		#region Member

		/// <summary>
		/// An array of all available LOGIClink interface adapters on this computer
		/// </summary>
		private static ConcurrentDictionary<string, LOGIClink_PortWrapper.SInterface> dicAvailableLOGIClinkLIN = new ConcurrentDictionary<string, LOGIClink_PortWrapper.SInterface>();

		/// <summary>
		/// stores the last received response while <see cref="Read"/> is working
		/// </summary>
		private LINResponse oReceivedPackage;

		/// <summary>
		/// is true when a colission is detected
		/// </summary>
		private bool bBusCollisionDetected;

		/// <summary>
		/// is used to handle asnyc answer of library
		/// </summary>
		private bool bReceived;

		/// <summary>
		/// is used to handle asnyc answer of library
		/// </summary>
		private bool bSendDone;

		/// <summary>
		/// is used to handle asnyc answer of library
		/// </summary>
		private bool bPulsDone;

		/// <summary>
		/// is used to handle asnyc answer of library
		/// </summary>
		private bool bIsOpen;

		/// <summary>
		/// the time since last <see cref="Send"/> or <see cref="Receive"/>
		/// </summary>
		private DateTime dtMasterPulseAvoid = DateTime.MinValue;

		/// <summary>
		/// when the last send is done set r
		/// </summary>
		private DateTime dtLastSend = DateTime.Now.AddSeconds(-5);

		/// <summary>
		/// whether the first pulse has been executed, see: <see cref="StartLINCommunication"/>
		/// </summary>
		private bool bFirstPulse = false;

		/// <summary>
		/// true when the last write operation executed a jumbo frame request
		/// </summary>
		private bool bLastPackageWasJumbo = false;

		/// <summary>
		/// used to store this local array only on connect, is set by <see cref="PortName"/> setter
		/// a type of connection to the LOGIClink over MAC synonym
		/// </summary>
		private byte[] aOptionalPortAddress = new byte[0];

		/// <summary>
		/// used to store the last send byte size
		/// </summary>
		private int iLastSendSize = 0;

		/// <summary>
		/// overrides base's class display <see cref="GarroVik.Communication.Wrapper.Base.BasePortWrapper.PortName"/>
		/// it stores the port name LIN-LL0 of the LL device
		/// </summary>
		private string sPortName = "N/A";

		/// <summary>
		/// a locking object for received messages
		/// </summary>
		private object oReceiveObject = new object();

		#endregion

		/// <summary>
		/// Called when [Send]
		/// </summary>
		/// <param name="s"></param>
		/// <param name="iDebugLevel"></param>
		/// <param name="e"></param>
		/// <param name="filePath"></param>
		/// <param name="memberName"></param>
		/// <param name="callingLineNum"></param>
		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			ShowAndLogDebugMessageStatic(s, iDebugLevel, this, e, filePath, memberName, callingLineNum);
		}

		private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		/// <summary>
		/// logs a debug message
		/// </summary>
		/// <param name="s"></param>
		/// <param name="data"></param>
		/// <param name="iDebugLevel"></param>
		/// <param name="e"></param>
		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			Lazy<string> lazyS = new Lazy<string>(() =>
			{
				// Built lazily, so the hex dump costs nothing when the debug level filters the
				// message out.
				return s + " : " + (data?.Length > 0 ? BitConverter.ToString(data) : "null|empty");
			});

			ShowAndLogDebugMessageStatic(lazyS, iDebugLevel, this, null, filePath, memberName, callingLineNum);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="LOGIClink_TunnelWrapper"/> class.
		/// </summary>
		public LOGIClink_TunnelWrapper()
		{
			// Scan results reported through the base class go to this class's static device list.
			CallbackAdress = LL_LINScanCallBack;
		}

		/// <summary>
		/// Finalizes an instance of the <see cref="LOGIClink_TunnelWrapper"/> class.
		/// Safety finalizer which ensures closing the port (and thus the unmanaged ressouce)
		/// </summary>
		~LOGIClink_TunnelWrapper()
		{
			// Runs on the finalizer thread; it only closes when the port is still marked open.
			if (IsOpen)
				Close();
		}

		/// <summary>
		/// Gets the port type.
		/// </summary>
		/// <value>
		/// The port type.
		/// </value>
		public override EPortType PortType
		{
			get
			{
				return EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER;
			}
		}

		/// <summary>
		/// adds a device to list of available devices
		/// </summary>
		/// <param name="pLogicLinkDevice"></param>
		/// <returns></returns>
		public static string AddDevice(string sDeviceIdentifier, byte[] aPortNameAddress)
		{
			string sDevice = GetDeviceName(sDeviceIdentifier, aPortNameAddress);
			// An empty name is never added, and an existing key is left as it is, so a second add
			// with a different address under the same name does nothing.
			if (sDevice.Equals(string.Empty) == false)
				if (dicAvailableLOGIClinkLIN != null)
					if (dicAvailableLOGIClinkLIN.ContainsKey(sDevice) == false)
						dicAvailableLOGIClinkLIN.TryAdd(sDevice, new LOGIClink_PortWrapper.SInterface(ll_intf.ll_intf_lin, aPortNameAddress));
			return sDevice;
		}

		/// <summary>
		/// removes a device to list of available devices
		/// </summary>
		/// <param name="pLogicLinkDevice"></param>
		/// <returns></returns>
		public static bool RemoveDevice(string sDeviceIdentifier, byte[] aPortNameAddress)
		{
			bool bDeviceFound = false;
			// Every entry with a matching address is removed. ConcurrentDictionary allows removing
			// entries while it is being enumerated.
			if (dicAvailableLOGIClinkLIN.Keys.Count != 0)
			{
				foreach (KeyValuePair<string, SInterface> Interface in dicAvailableLOGIClinkLIN)
				{
					// check if the selected port is available on this computer
					if (BitConverter.ToString(Interface.Value.LL_Address).Equals(BitConverter.ToString(aPortNameAddress)))
					{
						bDeviceFound = true;
						dicAvailableLOGIClinkLIN.TryRemove(Interface.Key, out SInterface removeInterface);
					}
				}
			}
			return bDeviceFound;
		}

		public static string GetDeviceName(string sDeviceIdentifier, byte[] aPortNameAddress)
		{
			// Identifiers without ':' or '-' are returned unchanged. An address that is already
			// listed reuses its key. A new one gets the next number after the highest existing
			// one: with LIN-LL0 and LIN-LL2 present, the result is LIN-LL3.
			if (((sDeviceIdentifier.Contains(":")) || (sDeviceIdentifier.Contains("-"))) == true)
			{
				string[] sAdresses = sDeviceIdentifier.Split(new char[] { ':', '-' });
				sDeviceIdentifier = "";
				bool bDeviceFound = false;
				int iDeviceNummerHigh = -1;
				if (dicAvailableLOGIClinkLIN.Keys.Count != 0)
				{
					foreach (KeyValuePair<string, SInterface> Interface in dicAvailableLOGIClinkLIN)
					{
						if (BitConverter.ToString(Interface.Value.LL_Address).Equals(BitConverter.ToString(aPortNameAddress)) == true)
						{
							bDeviceFound = true;
							sDeviceIdentifier = Interface.Key;
						}
						// Keys whose suffix is not an integer are ignored when finding the highest
						// number. With an empty list the result is LIN-LL0.
						if (int.TryParse(Interface.Key.Replace(C_PORTNAME_PREFIX, ""), out int iInterfaceNummer) == true)
							if (iInterfaceNummer > iDeviceNummerHigh)
								iDeviceNummerHigh = iInterfaceNummer;
					}
				}
				if (bDeviceFound == false)
					sDeviceIdentifier = (C_PORTNAME_PREFIX + (iDeviceNummerHigh + 1).ToString());
			}
			return sDeviceIdentifier;
		}

		/// <summary>
		/// Gets the full LOGIClink device address by the specified port.
		/// </summary>
		/// <param name="sPort">The s port.</param>
		/// <returns></returns>
		public static byte[] GetDeviceAddress(string sPort)
		{
			if (dicAvailableLOGIClinkLIN?.ContainsKey(sPort) == true)
				return dicAvailableLOGIClinkLIN[sPort].LL_Address;
			return new byte[0];
		}

		/// <summary>
		/// Gets the device address as a formated HEX string.
		/// </summary>
		/// <param name="sPort">The s port.</param>
		/// <returns></returns>
		public static string GetDeviceAddressAsHex(string sPort)
		{
			return BitConverter.ToString(GetDeviceAddress(sPort)).Replace("-", "").ToUpper();
		}

		/// <summary>
		/// True when an Interface was found
		/// </summary>
		internal override bool InterfaceFound
		{
			get
			{
				return (dicAvailableLOGIClinkLIN?.Count != 0);
			}
		}

		/// <summary>
		/// Gets the LOGIClink LIN device.
		/// </summary>
		/// <value>
		/// The LOGIClink LIN device.
		/// </value>
		private SInterface LOGIClinkLINDevice
		{
			get
			{
				if (dicAvailableLOGIClinkLIN?.ContainsKey(PortName) == true)
					return dicAvailableLOGIClinkLIN[PortName];
				return new SInterface(ll_intf.ll_intf_lin, new byte[0]);
			}
		}

		/// <summary>
		/// Gets or sets the active mode of the port
		/// </summary>
		/// <value>
		/// The active port mode.
		/// </value>
		public override EPortMode ActivePortMode { get; set; }

		/// <summary>
		/// Gets or sets the LIN Type.
		/// </summary>
		/// <value>
		/// The LIN Type.
		/// </value>
		ELINType ISharedPortWrapperLIN.ActiveLayerType { get; set; }

		/// <summary>
		/// Gets or sets the LIN-Type.
		/// </summary>
		/// <value>
		/// The LIN-Type.
		/// </value>
		private ELINType enLINMode
		{
			get
			{
				return ((ISharedPortWrapperLIN)this).ActiveLayerType;
			}
			set
			{
				((ISharedPortWrapperLIN)this).ActiveLayerType = value;
			}
		}

		/// <summary>
		/// Gets a value indicating whether [bus collision detected].
		/// </summary>
		/// <value>
		///   <c>true</c> if [bus collision detected]; otherwise, <c>false</c>.
		/// </value>
		public bool BusCollisionDetected
		{
			get
			{
				return bBusCollisionDetected;
			}
		}

		/// <summary>
		/// The maximum avalable baud rate
		/// </summary>
		public int MaxAvailableBaudRate
		{
			get
			{
				return MAX_BAUDRATE;
			}
		}

		/// <summary>
		/// Gets or sets the BR mode switch setting.
		/// </summary>
		/// <value>
		/// The mode switch setting.
		/// </value>
		[EditorBrowsable(EditorBrowsableState.Always)]
		public EModeSetting ModeSwitchSetting { get; set; }

		/// <summary>
		/// Auto disconnect bus system
		/// </summary>
		public int AutoDisconnectBusSystem { get; set; } = C_AUTODISCONNECT;

		/// <summary>
		/// Gets or sets the baud rate.
		/// </summary>
		/// <value>The baud rate.</value>
		public override int BaudRate { get; set; } = 20000;

		/// <summary>
		/// Gets or sets the name of the port.
		/// </summary>
		/// <value>The name of the port.</value>
		public override string PortName
		{
			get { return sPortName; }
			set
			{
				sPortName = value;
				// Only names longer than the prefix plus 2 characters (more than 8 characters) are
				// parsed for an address. Shorter names such as LIN-LL12 are kept as typed.
				if (sPortName.Length > C_PORTNAME_PREFIX.Length + 2)
				{
					string sAdresses = sPortName.Remove(0, C_PORTNAME_PREFIX.Length);
					string[] asSplit;
					// A long name without ':' or '-' is reduced to LIN-LL0, and the previous
					// address is kept.
					if ((sAdresses.Contains(":")) || (sAdresses.Contains("-")))
						asSplit = sAdresses.Split(new char[] { ':', '-' });
					else
					{
						sPortName = (C_PORTNAME_PREFIX + 0);
						return;
					}
					// Each separated part is read as one hex byte, so "LIN-LL01:02:03" gives
					// {0x01, 0x02, 0x03}. A part that is not hex, or is larger than FF, makes
					// Convert.ToByte throw.
					aOptionalPortAddress = new byte[asSplit.Length];
					for (int i = 0; i < asSplit.Length; i++)
						aOptionalPortAddress[i] = Convert.ToByte(asSplit[i], 16);
				}
				else
					aOptionalPortAddress = new byte[0];
			}
		}

		/// <summary>
		/// A Hard wired LOGIClink over MAC address specified by by <see cref="PortName"/>
		/// </summary>
		private byte[] PortNameAddress
		{
			get
			{
				return aOptionalPortAddress;
			}
		}

		/// <summary>
		/// Use a LOGIClink over MAC Address to reach out for this device
		/// </summary>
		private bool UseOptionalAddress
		{
			get
			{
				// A single byte is not treated as an address; at least 2 are required.
				return (PortNameAddress?.Length > 1);
			}
		}

		/// <summary>
		/// Gets a value indicating whether this port is open.
		/// </summary>
		/// <value>
		///   <c>true</c> if this port is open; otherwise, <c>false</c>.
		/// </value>
		public override bool IsOpen
		{
			get
			{
				return bIsOpen;
			}
		}

		/// <summary>
		/// Gets or sets the parity.
		/// </summary>
		/// <value>The parity.</value>
		public override Parity Parity { get; set; }

		/// <summary>
		/// Gets or sets the stop bits.
		/// </summary>
		/// <value>The stop bits.</value>
		public override StopBits StopBits { get; set; }

		/// <summary>
		/// Gets or sets the read timeout.
		/// </summary>
		/// <value>
		/// The read timeout.
		/// </value>
		public override int ReadTimeout { get; set; } = 15;

		/// <summary>
		/// Gets or sets the write timeout.
		/// </summary>
		/// <value>The write timeout.</value>
		public override int WriteTimeout { get; set; } = 15;

		/// <summary>
		/// Gets a value indicating whether [DTR enable].
		/// </summary>
		/// <value><c>true</c> if [DTR enable]; otherwise, <c>false</c>.</value>
		public override bool DtrEnable { get; set; }

		/// <summary>
		/// Gets or sets the encoding.
		/// </summary>
		/// <value>The encoding.</value>
		public override Encoding Encoding { get; set; } = System.Text.Encoding.ASCII;

		/// <summary>
		/// Gets or sets the parity replace.
		/// </summary>
		/// <value>The parity replace.</value>
		public override byte ParityReplace { get; set; }

		/// <summary>
		/// Gets or sets the size of the read buffer.
		/// </summary>
		/// <value>The size of the read buffer.</value>
		public override int ReadBufferSize { get; set; }

		/// <summary>
		/// Gets or sets the size of the write buffer.
		/// </summary>
		/// <value>The size of the write buffer.</value>
		public override int WriteBufferSize { get; set; }

		/// <summary>
		/// Gets or sets the data bits.
		/// </summary>
		/// <value>The data bits.</value>
		public override int DataBits { get; set; } = 8;

		/// <summary>
		/// Gets the number of bytes left to read, since the last read operation.
		/// </summary>
		/// <value>The number of bytes of data in the receive buffer.</value>
		public override int BytesToRead
		{
			get
			{
				return 0;
			}
		}

		/// <summary>
		/// gets or sets the time how long time the LOGIClink should be used for sending a package
		/// </summary>
		public int SendPackageDuration { get; set; }

		/// <summary>
		/// Gets the port names.
		/// </summary>
		/// <returns></returns>
		public override string[] GetPortNames()
		{
			return GetLOGIClinkLINPortsDisplayable().ToArray();
		}

		/// <summary>
		/// Gets the available ports.
		/// </summary>
		/// <returns></returns>
		public override string[] GetAvailablePorts()
		{
			return GetLOGIClinkLINPortsDisplayable().ToArray();
		}

		/// <summary>
		/// gets all available LOGIClink LIN interfaces
		/// </summary>
		/// <returns></returns>
		public static List<string> GetLOGIClinkLINPortsDisplayable()
		{
			// The list is replaced before each scan, so devices added earlier through AddDevice or
			// Open are dropped.
			dicAvailableLOGIClinkLIN = new ConcurrentDictionary<string, SInterface>();
			return GetLOGIClinkPortsDisplayable(LL_LINScanCallBack, dicAvailableLOGIClinkLIN);
		}

		/// <summary>
		/// Opens a new serial port connection.
		/// </summary>
		public override void Open()
		{
			ShowAndLogDebugMessage("Open()", EDebugLevel.INFORMATION);
			if (UseOptionalAddress == false)
			{
				try
				{
					// The scan callback is registered only for this scan and removed in finally,
					// even when Scan throws.
					LOGIClink.RegisterScanCallback(LL_LINScanCallBack);
					ll_status_t iResult = LOGIClink.Scan();
					// Gives late scan callbacks a moment to fill the device list before its count
					// is checked.
					Thread.Sleep(10);
					if ((iResult == ll_status_t.ll_status_ok) && (LOGIClinkDevices.Count != 0))
						bIsOpen = true;
					else
						bIsOpen = false;
				}
				catch (Exception)
				{
					bIsOpen = false;
				}
				finally
				{
					LOGIClink.DeregisterScanCallback(LL_LINScanCallBack);
				}
			}
			else
			{
				bool bDeviceFound = false;
				if (dicAvailableLOGIClinkLIN.Keys.Count != 0)
				{
					foreach (KeyValuePair<string, SInterface> Interface in dicAvailableLOGIClinkLIN)
					{
						// check if the selected port is available on this computer
						if (BitConverter.ToString(Interface.Value.LL_Address).Equals(BitConverter.ToString(PortNameAddress)) == true)
						{
							bDeviceFound = true;
						}
					}
				}
				// The new key follows the highest listed number. It is added only if this address
				// is not yet listed.
				if (bDeviceFound == false)
					dicAvailableLOGIClinkLIN.TryAdd(GetDeviceName(BitConverter.ToString(PortNameAddress), PortNameAddress), new LOGIClink_PortWrapper.SInterface(ll_intf.ll_intf_lin, PortNameAddress));
			}

			// bIsOpen from the scan is provisional; only the outcome of Connect decides the final
			// state.
			if (Connect() != True)
			{
				bIsOpen = false;
				base.Close();
			}
			else
			{
				#region Eventhandler
				// LIN events are requested with acknowledgement only after a successful connect.
				// Close switches the same four events back to nack.
				LOGIClink.RegisterEvent(ll_event_t.ll_event_lin_wakeup, ll_event_notify_value.ll_event_notify_ack_required);
				LOGIClink.RegisterEvent(ll_event_t.ll_event_lin_rx_frame, ll_event_notify_value.ll_event_notify_ack_required);
				LOGIClink.RegisterEvent(ll_event_t.ll_event_lin_error, ll_event_notify_value.ll_event_notify_ack_required);
				LOGIClink.RegisterEvent(ll_event_t.ll_event_lin_idle_detected, ll_event_notify_value.ll_event_notify_ack_required);
				#endregion
				ResetWakeUpTime();
				bIsOpen = true;
				// Forces a wake-up pulse on the first StartLINCommunication after this Open.
				bFirstPulse = true;
			}
		}

		/// <summary>
		/// Closes the port connection, sets the <see cref="IsOpen"/> property to false, and disposes of the internal Stream object.
		/// </summary>
		public override void Close()
		{
			ShowAndLogDebugMessage("Close()", EDebugLevel.INFORMATION);
			try
			{
				try
				{
					// The active mode is stopped before the events are released. Errors here are
					// swallowed so that the port is always marked closed and base.Close always
					// runs.
					if ((enLINMode != ELINType.None) && (IsOpen == true))
					{
						switch (enLINMode)
						{
							case ELINType.UART:
								{
									StopDirectMode();
									break;
								}
							case ELINType.LIN_Master:
								{
									StopLINMaster();
									break;
								}
							case ELINType.LIN_Slave:
								{
									StopLINSlaveCommunication();
									break;
								}
						}
					}
				}
				catch (Exception)
				{
				}
				#region Eventhandler
				LOGIClink.RegisterEvent(ll_event_t.ll_event_lin_wakeup, ll_event_notify_value.ll_event_notify_nack);
				LOGIClink.RegisterEvent(ll_event_t.ll_event_lin_rx_frame, ll_event_notify_value.ll_event_notify_nack);
				LOGIClink.RegisterEvent(ll_event_t.ll_event_lin_error, ll_event_notify_value.ll_event_notify_nack);
				LOGIClink.RegisterEvent(ll_event_t.ll_event_lin_idle_detected, ll_event_notify_value.ll_event_notify_nack);
				#endregion
				// After Close the wrapper holds no mode, so a later SwitchMode starts from None
				// and stops nothing.
				enLINMode = ELINType.None;
				ActivePortMode = EPortMode.NONE;
			}
			catch (Exception)
			{
			}
			bIsOpen = false;
			base.Close();
		}

		/// <summary>
		/// Connects the specified by port.
		/// </summary>
		/// <param name="bReStartDeviceEnabled">if set to <c>true</c> [re start device enabled].</param>
		/// <returns></returns>
		private int Connect(bool bReStartDeviceEnabled = true)
		{
			ll_status_t iResult = ll_status_t.ll_status_ok;
			SInterface asUsedDevice = new SInterface(ll_intf.ll_intf_lin, new byte[0]);

			ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);
			if (UseOptionalAddress == true)
			{
				bool bDeviceFound = false;
				foreach (KeyValuePair<string, SInterface> Interface in dicAvailableLOGIClinkLIN)
				{
					// check if the selected port is available on this computer
					if (BitConverter.ToString(Interface.Value.LL_Address).Equals(BitConverter.ToString(PortNameAddress)) == true)
					{
						asUsedDevice = Interface.Value;
						bDeviceFound = true;
						break;
					}
				}
				// With an explicit address, the device must already be in the list (Open adds it);
				// otherwise -2 is returned without trying to connect.
				if (bDeviceFound == false)
					return -2;
			}
			else
				asUsedDevice = LOGIClinkLINDevice;

			// Up to 4 attempts. An adapter that is already connected counts as success. The random
			// pause of 0 to 99 ms spreads out retries when several callers try at once.
			for (int i = 0; i < 4; i++)
			{
				iResult = LOGIClink.Connect(asUsedDevice.LL_Inferface, asUsedDevice.LL_Address);
				if ((iResult == ll_status_t.ll_status_ok) || (iResult == ll_status_t.ll_error_already_connected))
				{
					// we connect!
					break;
				}
				Thread.Sleep(new Random().Next(100)); // I give the device some random time to answer, so if I get an answer, the other device does not
			}
			// Only the first level resets the device. The recursive call passes false, so it
			// cannot recurse again.
			if ((bReStartDeviceEnabled == true) && (iResult == ll_status_t.ll_service_unavailable))
			{
				// the cable was probably plugged out an back in - we need to reenable the hardware
				iResult = LOGIClink.ResetDevice(ll_intf.ll_intf_may_responde);
				if (Connect(false) < 0)
				{
					bIsOpen = false;
					return TryAgain;
				}
				bIsOpen = true;
				return True;
			}
			if (iResult == ll_status_t.ll_status_ok)
			{
				bIsOpen = true;
				return True;
			}
			if (iResult == ll_status_t.ll_error_already_connected)
			{
				bIsOpen = true;
				return True;
			}
			bIsOpen = false;
			return -2;
		}

		/// <summary>
		/// Discards the in buffer.
		/// </summary>
		/// <remarks>
		/// not supported for LIN-LL
		/// </remarks>
		public override void DiscardInBuffer()
		{
			return;
		}

		/// <summary>
		/// Discards the out buffer.
		/// </summary>
		/// <remarks>
		/// not supported for LIN-LL
		/// </remarks>
		public override void DiscardOutBuffer()
		{
			return;
		}

		/// <summary>
		/// Clears the buffers
		/// </summary>
		public void ClearBuffers()
		{
			return;
		}

		#region Eventhandler
		/// <summary>
		/// Used for initial scan after open and re-Open of the device
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The <see cref="ll_scan_result" /> instance containing the event data.</param>
		protected static new void LL_LINScanCallBack(object sender, ll_scan_result e)
		{
			// Only interfaces with a bit of mask 13 set, and only notifications sent by LOGIClink
			// itself, are considered.
			if ((((int)e.intf & 13) != 0) && (sender.GetType() == typeof(LOGIClink)))
			{
				bool bExist = false;
				// Each found adapter is connected briefly to read its versions and is always
				// disconnected again, unless the connect itself fails.
				if (LOGIClink.Connect(e.intf, e.ID) != ll_status_t.ll_status_ok)
					return;
				if (LOGIClink.GetFwVersion(ll_device_t.ll_device_all, out uint ui_product_id, out uint ui_lib_version, out uint ui_fw_version, out uint ui_hw_version, out byte type) == ll_status_t.ll_status_ok)
				{
					// Adapters below version 1.2 (product id 1, library version 2) are not listed; a
					// higher product id passes with any library version.
					if ((ui_product_id > 1) || ((ui_product_id == 1) && (ui_lib_version >= 2)))
					{
						if (dicAvailableLOGIClinkLIN == null)
							dicAvailableLOGIClinkLIN = new ConcurrentDictionary<string, LOGIClink_PortWrapper.SInterface>();
						foreach (KeyValuePair<string, SInterface> Interface in dicAvailableLOGIClinkLIN)
						{
							string sTemp1 = BitConverter.ToString(Interface.Value.LL_Address);
							string sTemp2 = BitConverter.ToString(e.ID);
							// make shure that the adress exists only once
							if (sTemp1.Equals(sTemp2))
							{
								bExist = true;
								break;
							}
						}
						// An address already in the list is not added again. A new one is keyed
						// LIN-LL plus the current count.
						if (bExist == false)
							dicAvailableLOGIClinkLIN.TryAdd((C_PORTNAME_PREFIX + dicAvailableLOGIClinkLIN.Keys.Count).ToString(), new LOGIClink_PortWrapper.SInterface(e.intf, e.ID));
					}
				}
				LOGIClink.Disconnect();
			}
		}
		#endregion

		#region LIN - Mode Handling

		/// <summary>
		/// Switches the mode.
		/// </summary>
		/// <param name="enNewLINMode">New LIN mode.</param>
		public SCommunicationError SwitchMode(ELINType enNewBabyLINMode)
		{
			SCommunicationError oResult = new SCommunicationError(ECommunicationError.CE_SUCCESS);
			try
			{
				// The old mode is stopped only when the mode actually changes. If stopping fails,
				// that error is returned and the recorded mode stays the old one.
				if (enLINMode != enNewBabyLINMode)
				{
					switch (enLINMode)
					{
						case ELINType.None:
							{
								oResult = new SCommunicationError(ECommunicationError.CE_SUCCESS);
								break;
							}
						case ELINType.UART:
							{
								oResult = StopDirectMode();
								break;
							}
						case ELINType.LIN_Master:
							{
								oResult = StopLINMaster();
								break;
							}
						case ELINType.LIN_Slave:
							{
								oResult = StopLINSlaveCommunication();
								break;
							}
					}
					if (oResult.IsError == true)
						return oResult;
				}
				switch (enNewBabyLINMode)
				{
					case ELINType.None:
						{
							// Here oResult still holds the stop result, so when the stop succeeded
							// the finally records None even though this error is returned.
							return new SCommunicationError(ECommunicationError.LIN_TYPE_NOT_SUPPORTED);
						}
					case ELINType.UART:
						{
							oResult = StartDirectMode();
							break;
						}
					case ELINType.LIN_Master:
						{
							oResult = StartLINCommunication();
							break;
						}
					case ELINType.LIN_Slave:
						{
							oResult = StartLINSlaveCommunication();
							break;
						}
				}
			}
			finally
			{
				// The new mode is recorded only if its start succeeded. A failed start leaves the
				// old mode recorded, even though it was already stopped.
				if (oResult.IsError == false)
					enLINMode = enNewBabyLINMode;
			}

			return oResult;
		}

		/// <summary>
		/// Resets the the baud rate.
		/// Setting the baud rate again
		/// </summary>
		/// <returns></returns>
		/// <remarks>
		/// no monitoring mode needed to resend baud rate
		/// </remarks>
		public SCommunicationError ResetBaudRate()
		{
			// Switches master mode again with the current BaudRate; the 50 ms pause lets the
			// adapter settle before the next call.
			ll_status_t eApiStatus = LOGIClink.LINSwitchMode(ll_lin_mode.ll_lin_master_mode, (uint)BaudRate);
			ShowAndLogDebugMessage("StartMonitorMaster -> " + eApiStatus.ToString() + " with BaudRate: " + BaudRate, EDebugLevel.INFORMATION);
			Thread.Sleep(50);

			if (eApiStatus == ll_status_t.ll_status_ok)
				return new SCommunicationError(ECommunicationError.CE_SUCCESS);
			return new SCommunicationError(ECommunicationError.PERIPHERY_INITIALIZE_COMMUNICATION, new SCommunicationError.SErrorSpecifier<ll_status_t>(eApiStatus));
		}

		/// <summary>
		/// Forces the instant send.
		/// </summary>
		/// <remarks>
		/// is not supported on LIN-LL
		/// </remarks>
		public void ForceInstantSend()
		{
			return;
		}

		/// <summary>
		/// Pulses the needed.
		/// </summary>
		/// <returns></returns>
		private bool PulseNeeded()
		{
			// A wake-up pulse is needed when more than AutoDisconnectBusSystem seconds (5 by
			// default) have passed since the last successful Read or Open, or on the first call
			// after Open.
			bool bPulseNeeded = ((DateTime.Now - dtMasterPulseAvoid).TotalSeconds > (double)(AutoDisconnectBusSystem)) || (bFirstPulse == true);
			// Clearing bFirstPulse here means only the first call after Open is forced, whatever
			// the caller does with the result.
			bFirstPulse = false;
			return bPulseNeeded;
		}
		#endregion

		/// <summary>
		/// Writes the specified buffer.
		/// supports Enhanced Checksum otherwise Clasic checksum will be used
		/// </summary>
		/// <param name="iAddress">The Packet-ID.</param>
		/// <param name="aBuffer">The buffer to write.</param>
		/// <param name="offset">The offset.</param>
		/// <param name="count">The count.</param>
		/// <returns>>= 0 -> Number of bytes transmitted, otherwise specific errors</returns>
		public int Write(byte[] aAddress, byte[] aBuffer, int offset, int count)
		{
			string sSend = aAddress[0].ToString("X2") + " :";
			ll_status_t eApiStatus = ll_status_t.ll_error_lin;
			DateTime ddtTimeOutTimeOfReceiving;
			byte[] aTransferBuffer = new byte[8];
			bool bJumboFrame = false;

			// Only a single PID byte up to C_SIX_BIT_LIMITATION is accepted; anything else returns
			// -255 without touching the bus.
			if ((aAddress.Length != 1) || (aAddress[0] > C_SIX_BIT_LIMITATION))
			{
				ShowAndLogDebugMessage("PID isn't possible!", EDebugLevel.ERROR);
				return -255;
			}
			// Payloads longer than 8 bytes are sent as a jumbo frame. Shorter payloads are
			// zero-padded into the 8-byte buffer, so a normal frame always carries 8 bytes.
			if (aBuffer.Length > 8) // > LL all max length = 8 bytes for LIN
			{
				aTransferBuffer = new byte[aBuffer.Length];
				bJumboFrame = true;
			}

			// The whole of aBuffer is copied; offset and count are not used. For example,
			// EnterServiceMode passes count 2 with a 3-byte buffer, and all 3 bytes go out.
			Array.Copy(aBuffer, 0, aTransferBuffer, 0, aBuffer.Length);
			// The send-complete callbacks time the frame from this length, so it must be set
			// before the send starts.
			iLastSendSize = aTransferBuffer.Length;

			// Bus pacing: the gap since the last frame must reach WriteTimeout ms. Example:
			// WriteTimeout 15 and 5 ms gone gives iSleep = 10, so the loop waits until about now +
			// 12 ms in 2 ms steps. The extra 2 ms is added even when no sleep is needed.
			TimeSpan dtDeltaSend = (DateTime.Now - dtLastSend);
			double iDeltaSend = Math.Ceiling(dtDeltaSend.TotalMilliseconds);
			int iSleep = 0;
			if (Math.Round(iDeltaSend) < WriteTimeout) // if the time is between last normal send and now is lower then the needed timeout
				iSleep = WriteTimeout - (int)Math.Round(iDeltaSend);
			DateTime dtTimeIdleEnd = DateTime.Now.AddMilliseconds(iSleep + 2);

			ShowAndLogDebugMessage("TimeOut-> " + iDeltaSend + " iSleep -> " + iSleep + " WriteTimeout -> " + WriteTimeout, EDebugLevel.WARNING);

			while (dtTimeIdleEnd > DateTime.Now)
				Thread.Sleep(2);

			// Cleared before the callback is registered, so a completion from an earlier frame
			// cannot count for this one.
			bSendDone = false;
			if (bJumboFrame == true) // only supports SUPPORTED_LINBRIDGE_REVISION_1_3_COMPATIBLE = 0x0003 and above
			{
				bLastPackageWasJumbo = true;
				LOGIClink.RegisterLINJumboFrameCallback(SendJumboLINCallBack);
				eApiStatus = LOGIClink.LINSendJumboPacket(aAddress[0], aTransferBuffer);
				// Jumbo frames get twice the ReadTimeout to complete.
				ddtTimeOutTimeOfReceiving = DateTime.Now.AddMilliseconds(ReadTimeout * 2);
			}
			else
			{
				bLastPackageWasJumbo = false;
				LOGIClink.RegisterLINResponseCBEvent(SendLINCallBack);
				eApiStatus = LOGIClink.LINSendPacket(aAddress[0], aTransferBuffer);
				ddtTimeOutTimeOfReceiving = DateTime.Now.AddMilliseconds(ReadTimeout);
			}

			while ((bSendDone == false) && (DateTime.Now < ddtTimeOutTimeOfReceiving))
				Thread.Sleep(1);
			// Both callbacks are deregistered whatever the path, so only one is ever active
			// between calls.
			LOGIClink.DeregisterLINResponseCBEvent(SendLINCallBack);
			LOGIClink.DeregisterLINJumboFrameCallback(SendJumboLINCallBack);

			// dtLastSend is only set here on timeout. On success the callback has already set it
			// through CalcLastSend.
			if (bSendDone == false)
			{
				dtLastSend = DateTime.Now; // just in timeout case, not if send was successful
				if (bJumboFrame == false)
					LOGIClink.LINRemoveResponseToPacket(aAddress[0]);
				else
					ShowAndLogDebugMessage("Jumbo FAILED", EDebugLevel.ERROR);
			}

			#region Debug out on whole package
			ShowAndLogDebugMessage("Write() Status: " + eApiStatus.ToString() + " Send: " + sSend, EDebugLevel.RAW_COM, aBuffer);
			if (eApiStatus == ll_status_t.ll_service_unavailable)
			{
				ShowAndLogDebugMessage("ll_status_ll_service_unavailable", EDebugLevel.WARNING);
			}
			#endregion

			// The result reflects the API status only. A send that timed out while the API
			// returned ok still reports the buffer length.
			if (eApiStatus == ll_status_t.ll_status_ok)
				return aBuffer.Length;
			return -1;
		}

		/// <summary>
		/// Reads a number of bytes from the input buffer using synchronous I/O.
		/// </summary>
		/// <param name="iAddress">The Packet-ID</param>
		/// <param name="aBuffer">>The buffer to read into,</param>
		/// <param name="iOffset">The byte offset in buffer at which to begin reading.</param>
		/// <param name="iCount">The number of bytes to read.</param>
		/// <returns>>= 0 -> Number of bytes received, otherwise specific errors</returns>
		public int Read(byte[] aAddress, out byte[] aBuffer, int offset, int count)
		{
			// This buffer is always replaced further down. Only its type matters, for the out
			// parameter.
			aBuffer = new byte[count - offset];
			string sReceived = aAddress[0].ToString("X2") + " :";
			ll_status_t eApiStatus;
			DateTime ddtTimeOutTimeOfReceiving;
			bool bTimeOutExpired = false;
			bool bSendingTimeOut = false;

			if ((aAddress.Length != 1) || (aAddress[0] > C_SIX_BIT_LIMITATION))
			{
				ShowAndLogDebugMessage("PID isn't feasible", EDebugLevel.ERROR);
				return -10;
			}
			// A LIN response carries 0 to 8 bytes; counts outside that range are rejected before
			// any bus access.
			if ((count < 0) || (count > 8))
				return -10;

			bBusCollisionDetected = false;

			// Same pacing as in Write, but the gap is measured against ReadTimeout.
			TimeSpan dtDeltaSend = (DateTime.Now - dtLastSend);
			double iDeltaSend = Math.Ceiling(dtDeltaSend.TotalMilliseconds);
			int iSleep = 0;
			if (Math.Round(iDeltaSend) < ReadTimeout) // if the time is between last normal send and now is lower then the needed timeout
				iSleep = ReadTimeout - (int)Math.Round(iDeltaSend);
			DateTime dtTimeIdleEnd = DateTime.Now.AddMilliseconds(iSleep + 2);
			ShowAndLogDebugMessage("TimeOut-> " + iDeltaSend + " iSleep -> " + iSleep + " ReadTimeout -> " + ReadTimeout, EDebugLevel.WARNING);

			while (dtTimeIdleEnd > DateTime.Now)
				Thread.Sleep(2);

			bReceived = false;
			oReceivedPackage = new LINResponse();
			LOGIClink.RegisterLINResponseCBEvent(ReceiveLINCallBack);
			LOGIClink.RegisterLINCrcMissmatchCBEvent(ReceiveLINCollision);
			eApiStatus = LOGIClink.LINReceivePacket(aAddress[0]);
			dtTimeIdleEnd = DateTime.Now;
			// The reply window depends on the previous Write. After a jumbo frame it is
			// WriteTimeout*5 (75 ms at 15); otherwise it is WriteTimeout*1.25 (18.75 ms at 15).
			ddtTimeOutTimeOfReceiving = dtTimeIdleEnd.AddMilliseconds((bLastPackageWasJumbo == true) ? WriteTimeout * 5 : WriteTimeout * 1.25);

			// The loop ends on a reply, a collision or the deadline. The flags are set from driver
			// callbacks on another thread.
			while ((bReceived == false) && (bTimeOutExpired == false) && (bBusCollisionDetected == false) && (bSendingTimeOut == false))
			{
				Thread.Sleep(1);
				// The deadline is checked under oReceiveObject so the check cannot run while
				// ReceiveLINCallBack is storing a reply. If the lock is busy, the check is skipped
				// on that pass.
				if (Monitor.TryEnter(oReceiveObject, 1))
				{
					try
					{
						bSendingTimeOut = (ddtTimeOutTimeOfReceiving <= DateTime.Now);
					}
					finally
					{
						Monitor.Exit(oReceiveObject);
					}
				}
			}

			LOGIClink.DeregisterLINResponseCBEvent(ReceiveLINCallBack);
			LOGIClink.DeregisterLINCrcMissmatchCBEvent(ReceiveLINCollision);
			// On a timeout the pending request for this PID is removed from the adapter and the
			// pacing clock restarts from now.
			if ((bReceived == false) && (bBusCollisionDetected == false))
			{
				dtLastSend = DateTime.Now; // just in timeout case, not if receive was successful
				ShowAndLogDebugMessage("Request FAILED", EDebugLevel.ERROR);
				LOGIClink.LINRemoveResponseToPacket(aAddress[0]);
				bTimeOutExpired = true;
			}

			// A collision returns -2 before any data is copied. oReceivedPackage was reset by the
			// collision callback.
			if (bBusCollisionDetected == true)
			{
				return -2;
			}

			// Data is accepted only if the reply's PID matches the one requested. Otherwise the
			// caller gets 8 zero bytes.
			if ((bReceived == true) && (aAddress[0] == oReceivedPackage.pid))
			{
				aBuffer = new byte[count];
				// count is at most 8 (checked above), so this reads at most 8 bytes from the reply
				// data.
				Array.Copy(oReceivedPackage.data, 0, aBuffer, 0, aBuffer.Length);
				ResetWakeUpTime();
			}
			else
			{
				aBuffer = new byte[8];
				if (bReceived == true)
					bTimeOutExpired = true;
			}

			bReceived = false;

			ShowAndLogDebugMessage("Read(): Status: " + eApiStatus.ToString() + " Received: " + sReceived, EDebugLevel.RAW_COM, aBuffer);
			// Return codes: -10 for a bad PID or count, -2 for a collision, -30 when the request
			// was sent but no matching reply came, -1 when the API call itself failed, otherwise the number
			// of bytes.
			if (eApiStatus == ll_status_t.ll_status_ok)
			{
				if (bTimeOutExpired)
					return -30;
				return aBuffer.Length;
			}
			return -1;
		}

		/// <summary>
		/// Starts the LIN communication.
		/// </summary>
		public SCommunicationError StartLINCommunication()
		{
			SCommunicationError oResult = new SCommunicationError(ECommunicationError.CE_SUCCESS);

			// The master-mode switch status is only logged; it does not affect the result.
			ll_status_t eApiStatus = LOGIClink.LINSwitchMode(ll_lin_mode.ll_lin_master_mode, (uint)BaudRate);
			// The pulse and the extra service-mode frames are skipped in production mode, even
			// when a pulse is due.
			if ((PulseNeeded() == true) && (ModeSwitchSetting != EModeSetting.ProductionMode)) // only if is needed, is set by attribute from external (V3_LIN_MASTER/Slave_Hardware_Module_Startup)
			{
				// Waits up to 200 ms for WakeUpdComplete to report the 100 ms pulse done. A missed
				// completion is only logged and does not stop the start.
				DateTime ddtTimeOutTimeOfSending = DateTime.Now.AddMilliseconds(200);
				bPulsDone = false;
				LOGIClink.RegisterLINWakeUpCompleteCBEvent(WakeUpdComplete);
				ShowAndLogDebugMessage("StartLINCommunication() -> B4 LINSendWakeUpPulse", EDebugLevel.INFORMATION);
				ShowAndLogDebugMessage("Start LINSendWakeUpPulse: " + DateTime.Now.ToString("ddMMyyy-HHmmss:fff"), EDebugLevel.INFORMATION);
				ShowAndLogDebugMessage("Start Send Puls", EDebugLevel.INFORMATION);
				LOGIClink.LINSendWakeUpPulse(100);
				while ((bPulsDone == false) && (ddtTimeOutTimeOfSending > DateTime.Now))
					Thread.Sleep(1);
				ShowAndLogDebugMessage("Stop LINSendWakeUpPulse: " + DateTime.Now.ToString("ddMMyyy-HHmmss:fff"), EDebugLevel.INFORMATION);
				if (bPulsDone == false)
					ShowAndLogDebugMessage("Send Puls failed!", EDebugLevel.ERROR);
				bPulsDone = false;
                // Only the result of the last of these 8 frames is kept, and it is overwritten
                // below in any case.
                for (int i = 0; i < 8; i++) // senden wir zur Sicherheit noch mehrfach
                {
					oResult = EnterServiceMode();
                    Thread.Sleep(5);
                }
				ShowAndLogDebugMessage("StartMonitorMaster -> " + eApiStatus.ToString() + " with BaudRate: " + BaudRate, EDebugLevel.INFORMATION);
				LOGIClink.DeregisterLINWakeUpCompleteCBEvent(WakeUpdComplete);
			}

			// we check if communication is possible in all currently reached nodes
			oResult = EnterServiceMode();
			Thread.Sleep(5);
			if (oResult.IsError == true)
				oResult = new SCommunicationError(ECommunicationError.DATA_NOT_SEND, oResult);
			return oResult;
		}

		/// <summary>
		/// Stops the LIN master.
		/// </summary>
		/// <returns></returns>
		private SCommunicationError StopLINMaster()
		{
			// The stop frame is sent 3 times and the results are ignored. The adapter then falls
			// back to slave mode, and success is always returned.
			for (int i = 0; i < 3; i++)
				Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, new byte[] { 0xFF, 0x01 }, 0, 2);
			Thread.Sleep(50);
			LOGIClink.LINSwitchMode(ll_lin_mode.ll_lin_slave_mode, (uint)this.BaudRate);
			return new SCommunicationError(ECommunicationError.CE_SUCCESS);
		}

		/// <summary>
		/// Resets the time window
		/// </summary>
		public void ResetWakeUpTime()
		{
			dtMasterPulseAvoid = DateTime.Now;
		}

		/// <summary>
		/// Sets the communication timeout for nodes
		/// </summary>
		/// <param name="iSeconds">CommTimeout</param>
		public SCommunicationError SetCommunicationTimeout(int iSeconds)
		{
			SCommunicationError oResult = new SCommunicationError(ECommunicationError.CE_SUCCESS);
			#region Timeout kurzzeitig anpassen
			int lastWriteTimeout = WriteTimeout;
			int lastReadTimeout = ReadTimeout;
			try
			{
				// normal read and write timeout
				WriteTimeout = 35;
				ReadTimeout = 35;
				// Values above 255 do not fit the one-byte field. Negative values are not
				// rejected, and the unchecked cast wraps them: -1 is sent as 0xFF.
				if (iSeconds > 255)
					return new SCommunicationError(ECommunicationError.PERIPHERY_CONFIGURATION);
				// The frame is sent 3 times; the first failed write aborts with
				// PERIPHERY_CONFIGURATION_UNCONFIRMED.
				for (int i = 0; i < 3; i++)
					if (Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, new byte[] { 0xFF, 0x06, (byte)iSeconds }, 0, 3) < 0)
						return new SCommunicationError(ECommunicationError.PERIPHERY_CONFIGURATION_UNCONFIRMED);
			}
			finally
			{
				WriteTimeout = lastWriteTimeout;
				ReadTimeout = lastReadTimeout;
			}
			#endregion

			return oResult;
		}

		/// <summary>
		/// Starts communication by calling EnterServiceMode
		/// </summary>
		public SCommunicationError EnterServiceMode()
		{
			int iResult = 0;
			iResult = Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, new byte[] { 0xFF, 0x02, 0x00 }, 0, 2);
			if (iResult < 0)
				return new SCommunicationError(ECommunicationError.PERIPHERY_CONFIGURATION_UNCONFIRMED, iResult);
			return new SCommunicationError(ECommunicationError.CE_SUCCESS, iResult);
		}
		#region Start/Stop - LIN Master/Slave Mode (there are two functions for UART port)

		/// <summary>
		/// Initializes the debug monitor port mode.
		/// </summary>
		private SCommunicationError StartDirectMode()
		{
			uart_parity eParity = uart_parity.ll_uart_none;
			// Only no parity and even parity map to the adapter; any other Parity returns
			// CE_INVALID_PARAMETER before the mode changes.
			switch (Parity)
			{
				case Parity.None:
					{
						eParity = uart_parity.ll_uart_none;
						break;
					}
				case Parity.Even:
					{
						eParity = uart_parity.ll_uart_even;
						break;
					}
				default:
					{
						return new SCommunicationError(ECommunicationError.CE_INVALID_PARAMETER);
					}
			}
			ll_status_t eApiStatus = LOGIClink.LINEnterDirectMode((uint)BaudRate, eParity);
			// The 500 ms pause runs even when entering direct mode failed.
			Thread.Sleep(500);

			if (eApiStatus == ll_status_t.ll_status_ok)
				return new SCommunicationError(ECommunicationError.CE_SUCCESS);
			return new SCommunicationError(ECommunicationError.PERIPHERY_INITIALIZE_COMMUNICATION, new SCommunicationError.SErrorSpecifier<ll_status_t>(eApiStatus));
		}

		/// <summary>
		/// Closes the debug monitor port mode.
		/// </summary>
		/// <returns>>= 0 -> ok, otherwise specific errors<returns>
		private SCommunicationError StopDirectMode()
		{
			LOGIClink.LINExitDirectMode();

			return new SCommunicationError(ECommunicationError.CE_SUCCESS);
		}
		#endregion
		#region Writing and Reading for UART Mode

		/// <summary>
		/// Writes the specified buffer.
		/// </summary>
		/// <param name="buffer">The buffer with data to write.</param>
		/// <param name="offset">The offset in the buffer of the first byte to write.</param>
		/// <param name="count">The number of bytes to write.</param>
		public override void Write(byte[] buffer, int offset, int count)
		{
			ll_status_t eApiStatus = LOGIClink.LINWriteDirect(buffer);
			ShowAndLogDebugMessage("D-Send: Status: " + eApiStatus.ToString(), EDebugLevel.RAW_COM, buffer);
		}

		/// <summary>
		/// Reads some bytes in Direct mode.
		/// </summary>
		/// <param name="buffer">The buffer.</param>
		/// <param name="offset">The offset.</param>
		/// <param name="count">The count.</param>
		/// <returns></returns>
		public override int Read(out byte[] buffer, int offset, int count)
		{
			buffer = new byte[count - offset];
			ll_status_t eApiStatus;
			byte[] readBuffer = new byte[count];

			// The adapter timeout is ReadTimeout*2.5 ms, rounded: 15 gives 37.5, which rounds to
			// 38.
			eApiStatus = LOGIClink.LINReadDirect(out readBuffer, (byte)count, (ushort)Math.Round(ReadTimeout * 2.5));
			ShowAndLogDebugMessage("Read(): Status: " + eApiStatus.ToString(), EDebugLevel.RAW_COM, readBuffer);
			// Data is copied only when at least count bytes came back; otherwise the caller gets
			// zeros. The return value is the adapter's length, not count.
			if (readBuffer.Length >= count)
				Array.Copy(readBuffer, 0, buffer, 0, count);
			if (eApiStatus == ll_status_t.ll_status_ok)
				return readBuffer.Length;
			else
				return -1;
		}
		/// <summary>
		/// Transfers the data.
		/// </summary>
		/// <param name="WriteBuffer">The write buffer.</param>
		/// <param name="WriteOffset">The write Offset.</param>
		/// <param name="WriteCount">The write Count.</param>
		/// <param name="ReadBuffer">The read buffer.</param>
		/// <param name="ReadOffset">The read Offset.</param>
		/// <param name="ReadCount">The read Count.</param>
		/// <returns></returns>
		public override int TransferData(byte[] WriteBuffer, int WriteOffset, int WriteCount, out byte[] ReadBuffer, int ReadOffset, int ReadCount)
		{
			// The timeout ReadTimeout*1.5 is truncated by the cast: 15 gives 22 ms. ReadCount is
			// cast to byte, so values above 255 wrap.
			ll_status_t eApiStatus = LOGIClink.TransferData(WriteBuffer, out ReadBuffer, (byte)ReadCount, (ushort)(ReadTimeout * 1.5));
			ShowAndLogDebugMessage("TransferData-Send: Status: " + eApiStatus.ToString(), EDebugLevel.RAW_COM, WriteBuffer);
			ShowAndLogDebugMessage("TransferData-Received: Status: " + eApiStatus.ToString(), EDebugLevel.RAW_COM, ReadBuffer);

			if (eApiStatus == ll_status_t.ll_status_ok)
				return ReadBuffer.Length;
			return -1;
		}
		#endregion
		#region Eventhandler

		/// <summary>
		/// Fires when a package was created by a node
		/// </summary>
		public event EventHandler<LINEventArgs> SlaveReceivePackage;

		/// <summary>
		/// Starts LIN communication
		/// </summary>
		public SCommunicationError StartLINSlaveCommunication()
		{
			ShowAndLogDebugMessage("StartLINSlaveCommunication()", EDebugLevel.VERBOSE);

			ll_status_t eApiStatus = LOGIClink.LINSwitchMode(ll_lin_mode.ll_lin_slave_mode, (uint)BaudRate);
			if (eApiStatus == ll_status_t.ll_status_ok)
			{
				// Gives the adapter 250 ms in slave mode before the receive handler is attached
				// and the pulse is sent.
				Thread.Sleep(250);
				LOGIClink.RegisterLINResponseCBEvent(ReceiveSlavePackage);
				eApiStatus = LOGIClink.LINSendWakeUpPulse(1);
			}

			if (eApiStatus == ll_status_t.ll_status_ok)
				return new SCommunicationError(ECommunicationError.CE_SUCCESS);
			else
				return new SCommunicationError(ECommunicationError.DATA_NOT_SEND);
		}
		/// <summary>
		/// Stops LIN Communication
		/// </summary>
		public SCommunicationError StopLINSlaveCommunication()
		{
			ShowAndLogDebugMessage("StopLINSlaveCommunication()", EDebugLevel.VERBOSE);

			// Stopping also switches to slave mode; the point is to detach ReceiveSlavePackage,
			// which is done whatever the status.
			ll_status_t eApiStatus = LOGIClink.LINSwitchMode(ll_lin_mode.ll_lin_slave_mode, (uint)BaudRate);
			LOGIClink.DeregisterLINResponseCBEvent(ReceiveSlavePackage);
			if (eApiStatus == ll_status_t.ll_status_ok)
				return new SCommunicationError(ECommunicationError.CE_SUCCESS);
			else
				return new SCommunicationError(ECommunicationError.DATA_NOT_SEND);
		}

		/// <summary>
		/// is called from LOGIClink API
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="response"></param>
		private void ReceiveSlavePackage(object sender, LINResponse response)
		{
			// Raised on the driver's callback thread.
			SlaveReceivePackage?.Invoke(this, new LINEventArgs(response.pid, DateTime.Now, response.data));
		}
		#endregion

		#region Additional commands

		/// <summary>
		/// Adds the send package to device.
		/// </summary>
		/// <param name="aPID">The a pid.</param>
		/// <param name="aData">The a data.</param>
		/// <returns></returns>
		public SCommunicationError AddSendPackageToDevice(byte aPID, byte[] aData)
		{
			// The final true argument stores a response in the device, unlike the plain send in
			// Write.
			ll_status_t eApiStatus = LOGIClink.LINSendPacket(aPID, aData, true);
			// important! some device are very slow, and need time between calls (e.g. LOGIClink 2600 hardware dongle!)
			Thread.Sleep(250);
			// Service-mode and busy errors trigger a reconnect, after which the package is sent
			// once more and that status is used.
			if (eApiStatus == ll_status_t.ll_error_service_mode || eApiStatus == ll_status_t.ll_error_device_busy)
			{
				eApiStatus = Reconnect();
				eApiStatus = LOGIClink.LINSendPacket(aPID, aData, true);
				Thread.Sleep(250);
			}
			if (eApiStatus == ll_status_t.ll_status_ok)
				return new SCommunicationError(ECommunicationError.CE_SUCCESS);
			return new SCommunicationError(ECommunicationError.DATA_NOT_SEND);
		}

		/// <summary>
		/// Removes the send package to device.
		/// </summary>
		/// <param name="aPID">The a pid.</param>
		/// <returns></returns>
		public SCommunicationError RemoveSendPackageToDevice(byte aPID)
		{
			ll_status_t eApiStatus = LOGIClink.LINRemoveResponseToPacket(aPID);
			// important! some device are very slow, and need time between calls (e.g. LOGIClink 2600 hardware dongle!)
			Thread.Sleep(250);
			if (eApiStatus == ll_status_t.ll_error_service_mode || eApiStatus == ll_status_t.ll_error_device_busy)
			{
				eApiStatus = Reconnect();
				eApiStatus = LOGIClink.LINRemoveResponseToPacket(aPID);
				Thread.Sleep(250);
			}
			if (eApiStatus == ll_status_t.ll_status_ok)
				return new SCommunicationError(ECommunicationError.CE_SUCCESS);
			return new SCommunicationError(ECommunicationError.DATA_NOT_SEND);
		}

		/// <summary>
		/// Sets the filter.
		/// </summary>
		/// <param name="aReceiveAdress">The a receive adress.</param>
		/// <returns></returns>
		public SCommunicationError SetFilter(byte aReceiveAdress)
		{
			// Filters exist only in slave mode on an open port; the checks run in that order
			// before any device call.
			if (enLINMode != ELINType.LIN_Slave)
				return new SCommunicationError(ECommunicationError.LIN_TYPE_NOT_SUPPORTED);
			if (IsOpen == false)
				return new SCommunicationError(ECommunicationError.CE_PORT_NOT_OPEN);
			if (LOGIClink == null)
				return new SCommunicationError(ECommunicationError.CE_INITIALIZATION_FAILED);
			ll_status_t eApiStatus = LOGIClink.LINReceivePacket(aReceiveAdress, true);
			// important! some device are very slow, and need time between calls (e.g. LOGIClink 2600 hardware dongle!)
			Thread.Sleep(250);
			if (eApiStatus == ll_status_t.ll_error_service_mode || eApiStatus == ll_status_t.ll_error_device_busy)
			{
				eApiStatus = Reconnect();
				eApiStatus = LOGIClink.LINReceivePacket(aReceiveAdress, true);
				Thread.Sleep(250);
			}
			if (eApiStatus == ll_status_t.ll_status_ok)
				return new SCommunicationError(ECommunicationError.CE_SUCCESS);
			return new SCommunicationError(ECommunicationError.PERIPHERY_INITIALIZE_COMMUNICATION, new SCommunicationError.SErrorSpecifier<ll_status_t>(eApiStatus));
		}

		/// <summary>
		/// Clears the filter.
		/// </summary>
		/// <param name="aReceiveAdress">The a receive adress.</param>
		public SCommunicationError ClearFilter(byte aReceiveAdress)
		{
			if (enLINMode != ELINType.LIN_Slave)
				return new SCommunicationError(ECommunicationError.LIN_TYPE_NOT_SUPPORTED);
			if (IsOpen == false)
				return new SCommunicationError(ECommunicationError.CE_PORT_NOT_OPEN);
			if (LOGIClink == null)
				return new SCommunicationError(ECommunicationError.CE_INITIALIZATION_FAILED);
			ll_status_t eApiStatus = LOGIClink.LINRemoveResponseToPacket(aReceiveAdress);
			// important! some device are very slow, and need time between calls (e.g. LOGIClink 2600 hardware dongle!)
			Thread.Sleep(250);
			if (eApiStatus == ll_status_t.ll_error_service_mode || eApiStatus == ll_status_t.ll_error_device_busy)
			{
				eApiStatus = Reconnect();
				eApiStatus = LOGIClink.LINRemoveResponseToPacket(aReceiveAdress);
				Thread.Sleep(250);
			}
			if (eApiStatus == ll_status_t.ll_status_ok)
				return new SCommunicationError(ECommunicationError.CE_SUCCESS);
			return new SCommunicationError(ECommunicationError.PERIPHERY_INITIALIZE_COMMUNICATION, new SCommunicationError.SErrorSpecifier<ll_status_t>(eApiStatus));
		}

		/// <summary>
		/// Forces the master to go to sleep to save power
		/// </summary>
		/// <returns></returns>
		public SCommunicationError WakeUpMaster()
		{
			ShowAndLogDebugMessage("WakeUpMaster()", EDebugLevel.VERBOSE);

			ll_status_t eApiStatus = LOGIClink.LINSendWakeUpPulse(1);
			if (eApiStatus == ll_status_t.ll_error_service_mode || eApiStatus == ll_status_t.ll_error_device_busy)
			{
				eApiStatus = Reconnect();
				eApiStatus = LOGIClink.LINSendWakeUpPulse(1);
			}
			if (eApiStatus == ll_status_t.ll_status_ok)
				return new SCommunicationError(ECommunicationError.CE_SUCCESS);
			return new SCommunicationError(ECommunicationError.PERIPHERY_INITIALIZE_COMMUNICATION, new SCommunicationError.SErrorSpecifier<ll_status_t>(eApiStatus));
		}

		/// <summary>
		/// Reconnects service.
		/// </summary>
		/// <returns></returns>
		private ll_status_t Reconnect()
		{
			// Only the Disconnect status is returned; the result of Connect is ignored. Each step
			// is followed by a 250 ms pause.
			ll_status_t apiStatus = LOGIClink.Disconnect();
			Thread.Sleep(250);
			Connect();
			Thread.Sleep(250);
			return apiStatus;
		}
		#endregion

		/// <summary>
		/// Identifies this port
		/// </summary>
		/// <returns>
		/// ?
		/// </returns>
		public override int Identify()
		{
			return (LOGIClink.Identify() == ll_status_t.ll_status_ok) ? True : False;
		}

		#region Callback Eventhandler

		private void WakeUpdComplete(object sender, LINWakeUp response)
		{
			ShowAndLogDebugMessage("Received LINSendWakeUpPulse WakeUpdComplete: " + DateTime.Now.ToString("ddMMyyy-HHmmss:fff"), EDebugLevel.INFORMATION);
			bPulsDone = true;
		}

		/// <summary>
		/// Reception Callback
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="response">The response.</param>
		/// <remarks>
		/// called by usb driver
		/// </remarks>
		private void ReceiveLINCallBack(object sender, LINResponse response)
		{
			// Waits at most 1 ms for the lock. If Read holds it longer, this reply is dropped and
			// Read runs into its timeout.
			if (Monitor.TryEnter(oReceiveObject, 1))
			{
				try
				{
					// Only the first reply per request is kept. The handlers deregister themselves
					// so no later frame overwrites it.
					if (bReceived == false)
					{
						LOGIClink.DeregisterLINResponseCBEvent(ReceiveLINCallBack);
						LOGIClink.DeregisterLINCrcMissmatchCBEvent(ReceiveLINCollision);

						oReceivedPackage = response;
						bReceived = true;
						// The pacing clock is taken from the received length, backdated by the
						// frame's bus time.
						CalcLastSend(response.length);
					}
				}
				finally
				{
					Monitor.Exit(oReceiveObject);
				}
			}
		}

		/// <summary>
		/// Reception Callback Collsion
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The collided byte</param>
		/// <remarks>
		/// called by usb driver
		/// </remarks>
		private void ReceiveLINCollision(object sender, byte e)
		{
			// Only the first collision per request is handled. Setting dtLastSend to now makes the
			// next request wait a full timeout.
			if (bBusCollisionDetected == false)
			{
				ShowAndLogDebugMessage("Collision detected!", EDebugLevel.WARNING);
				dtLastSend = DateTime.Now;
				LOGIClink.DeregisterLINResponseCBEvent(ReceiveLINCallBack);
				LOGIClink.DeregisterLINCrcMissmatchCBEvent(ReceiveLINCollision);

				oReceivedPackage = new LINResponse();

				bBusCollisionDetected = true;
			}
		}

		/// <summary>
		/// Sends the LIN call back.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="response">The response.</param>
		private void SendLINCallBack(object sender, LINResponse response)
		{
			bSendDone = true;
			// Uses the length stored by Write, since the completion does not carry the sent size.
			CalcLastSend(iLastSendSize);
		}

		/// <summary>
		/// Sends the jumbo LIN call back.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="response">The response.</param>
		private void SendJumboLINCallBack(object sender, LINJumboComplete e)
		{
			bSendDone = true;
			CalcLastSend(iLastSendSize);
		}
		#endregion

		/// <summary>
		/// Calcs when the last send operation has ended
		/// </summary>
		/// <param name="iPayloadCount"></param>
		private void CalcLastSend(int iPayloadCount)
		{
			// Works out how long the frame just finished took on the bus and backdates dtLastSend
			// by that amount, so the pacing wait in Write and Read counts from the end of the
			// frame. Worked example at 20000 baud with 8 bytes: bit time = 1000/20000 = 0.05 ms;
			// data = round(0.05*10*8 + 1) = 5 ms; break = round(13*0.05) = 1 ms; delimiter =
			// round(0.05) = 0 ms; total 6 ms.
			double dCharacterTimeInMS = 1000d / (double)BaudRate;
			double dCharConvetedTime = Math.Round(dCharacterTimeInMS * 10 * iPayloadCount + 1);
			double dBreakDelimiterTime = Math.Round(13 * dCharacterTimeInMS);
			double dBitTimeDelimiter = Math.Round(1 * dCharacterTimeInMS);
			double dEntireTime = (int)Math.Round(dCharConvetedTime + dBreakDelimiterTime + dBitTimeDelimiter);
			// The time is set in the past, so the next Write or Read sees 6 ms already gone (in
			// the example) and waits that much less.
			dtLastSend = DateTime.Now.AddMilliseconds(-dEntireTime);
		}
	}
}
