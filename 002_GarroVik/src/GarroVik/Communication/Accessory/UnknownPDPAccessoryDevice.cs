/*
 * Talks to an unrecognised accessory-line device over the PDP protocol of UnknownPDPControlUnit,
 * giving the base class fixed send and receive addresses and the Accessory product line. The
 * static Search4Slaves sets up a caller's port, runs the shared slave search with the same
 * addresses, and then restores the eight port settings it read beforehand. IsAlive sends one
 * slave-detection request without retries and reads the device's byte order from the reply. The
 * display-name and device-type methods map version info to either LOGIC_ISP_D or the unknown
 * accessory type.
 */
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.FlashTool.DataTypes;
using System;
using System.IO.Ports;
using System.Runtime.CompilerServices;

namespace GarroVik.Communication.Accessory
{
	public class UnknownPDPAccessoryDevice : UnknownPDPControlUnit
	{
		/// <summary>
		/// These constants hide the base ones, so code that reads them through this type sees the
		/// accessory values.
		/// </summary>
		internal new const EDevice C_CONTROLBOX_ENUM = EDevice.UnknownPDPAccessoryDevice;

		internal new const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.PDPAccessoryDevices;

		private static string C_DEBUG_NAME = "UNKNOWN_PDPACC";

		/// <summary>
		/// These single-byte addresses are used both by the instance overrides below and by the
		/// static Search4Slaves, so both paths address the same node.
		/// </summary>
		private static byte[] SEND_ADDRESS = new byte[1] { 33 };

		private static byte[] RECEIVE_ADDRESS = new byte[1] { 32 };

		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
		}

		private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			// The finished string is wrapped in a Lazy so that every overload ends in the
			// Lazy-based logger.
			ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			// The hex text is built only when the Lazy is read. For example, {0x01,0xAB} gives
			// "msg : 01-AB", and null or empty data gives "msg : null|empty".
			ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + ((data != null && data.Length != 0) ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
		}

		protected override byte[] SendAddressPID => SEND_ADDRESS;

		protected override byte[] ReceiveAddressPID => RECEIVE_ADDRESS;

		protected override EPDPProductLine ProductLine => EPDPProductLine.Accessory;

		public UnknownPDPAccessoryDevice(IPortWrapper oSerialInterfaceInstance)
			: base(oSerialInterfaceInstance, EDeviceClasses.PDPAccessoryDevices, EDevice.UnknownPDPAccessoryDevice, "Unknown")
		{
		}

		protected UnknownPDPAccessoryDevice(IPortWrapper oSerialInterfaceInstance, EDeviceClasses oDeviceClass, EDevice oCBType, string sCBName)
			: base(oSerialInterfaceInstance, oDeviceClass, oCBType, sCBName)
		{
		}

		internal override void SetDeviceDisplayName(ControlBox oDevice, ref Base.CB.DataTypes.StructVersionInfo SVersionInfo)
		{
			SetDeviceDisplayNamePDP(oDevice, ref SVersionInfo);
		}

		/// <summary>
		/// This method is public and static so other classes can apply the same naming rule. Only
		/// LOGIC_ISP_D gets a specific name; every other product type becomes "Unknown".
		/// </summary>
		public static void SetDeviceDisplayNamePDP(ControlBox oDevice, ref Base.CB.DataTypes.StructVersionInfo SVersionInfo)
		{
			if (SVersionInfo.ProductType == EProductType.LOGIC_ISP_D)
			{
				SVersionInfo.DisplayName = "LogicISP D";
			}
			else
			{
				SVersionInfo.DisplayName = "Unknown";
			}
		}

		/// <summary>
		/// Both branches overwrite the starting EDevice.Unknown, so the result is always
		/// LOGIC_ISP_D or UnknownPDPAccessoryDevice.
		/// </summary>
		internal override EDevice GetDeviceType(ControlBox oDevice, Base.CB.DataTypes.StructVersionInfo SVersionInfo)
		{
			EDevice result = EDevice.Unknown;
			if (SVersionInfo.ProductType == EProductType.LOGIC_ISP_D)
			{
				result = EDevice.LOGIC_ISP_D;
			}
			else
			{
				result = EDevice.UnknownPDPAccessoryDevice;
			}
			return result;
		}

		public static SCommunicationError Search4Slaves(out int iPDPCount, IPortWrapper oSerial, out Base.CB.DataTypes.EMultiDeviceErrors oResult)
		{
			oResult = Base.CB.DataTypes.EMultiDeviceErrors.NONE;
			iPDPCount = 0;
			// The caller's port settings are saved here so the finally block can put them back
			// whether the search returns, fails during init or throws.
			bool dtrEnable = oSerial.DtrEnable;
			int baudRate = oSerial.BaudRate;
			Parity parity = oSerial.Parity;
			int dataBits = oSerial.DataBits;
			StopBits stopBits = oSerial.StopBits;
			int readTimeout = oSerial.ReadTimeout;
			int writeTimeout = oSerial.WriteTimeout;
			EPortMode activePortMode = oSerial.ActivePortMode;
			try
			{
				SCommunicationError sCommunicationError = InitSerialInterface(oSerial, 40, 40);
				// If init fails, the error is returned with the count left at 0 and the result
				// left at NONE.
				if (sCommunicationError.IsError)
				{
					return sCommunicationError;
				}
				return Search4SlavesInternal(EPDPProductLine.Accessory, SEND_ADDRESS, RECEIVE_ADDRESS, out iPDPCount, oSerial, out oResult);
			}
			finally
			{
				oSerial.DtrEnable = dtrEnable;
				oSerial.BaudRate = baudRate;
				oSerial.Parity = parity;
				oSerial.DataBits = dataBits;
				oSerial.StopBits = stopBits;
				oSerial.ReadTimeout = readTimeout;
				oSerial.WriteTimeout = writeTimeout;
				oSerial.ActivePortMode = activePortMode;
			}
		}

		public override bool IsAlive()
		{
			SCommunicationError value = new SCommunicationError(ECommunicationError.NONE);
			byte[] response = new byte[3];
			try
			{
				// A failed port setup is logged as critical and reported as not alive instead of
				// being thrown.
				InitSerialInterface();
			}
			catch (Exception e)
			{
				ShowAndLogDebugMessage("IsAlive()", EDebugLevel.CRITICAL, e);
				return false;
			}
			// Retries are set to zero for a single quick probe, and the finally block restores the
			// old value, even after an early return.
			int transferRetriesData = TransferRetriesData;
			try
			{
				TransferRetriesData = 0;
				// Only a shared LIN wrapper gets the shorter communication timeout; other wrappers
				// keep their own.
				if (oSerial is ISharedPortWrapperLIN)
				{
					((ISharedPortWrapperLIN)oSerial).SetCommunicationTimeout(25);
				}
				value = PDPCommand(ECommandRequest.SLAVE_DETECTION, new byte[2]
				{
					(byte)ProductLine,
					byte.MaxValue
				}, response.Length, out response);
				if (value.IsError)
				{
					return false;
				}
				// Bit 0 of the third reply byte sets the byte order: 0x03 gives BigEndian true,
				// and 0x02 gives false.
				BigEndian = (response[2] & 1) == 1;
				return true;
			}
			finally
			{
				TransferRetriesData = transferRetriesData;
			}
		}
	}
}
