/*
 * Prepares a serial port wrapper so an LDBootloader can talk to a device through a USB2LOGICdrive
 * adapter; everything else is inherited. InitSerialInterface runs a fixed sequence: adapter init
 * and connect, wake-up, UART setup at 115200 baud 8E1, receive filter, then mode switch. Only when
 * every step succeeds is the port marked USB2LD_PS_BOOTLOADER, and later calls then skip the whole
 * sequence. The private helpers route debug messages, tagged with C_DEBUG_NAME, into S_DEBUG.
 */
using System;
using System.ComponentModel;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Adapter;
using static GarroVik.Communication.Wrapper.Adapter.USB2LOGICdrive;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Base;

namespace GarroVik.Communication.CAN.BL
{
	/// <summary>
	/// class of PS bootloader on CAN
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Always)]
	public class LDOnCANBootloaderPS : LDBootloader
	{
		#region variables

		/// <summary>
		/// Tag handed to S_DEBUG as the source name of every message this class logs.
		/// </summary>
		private static string C_DEBUG_NAME = "LD_BL_PS";

		#endregion variables

		#region constructor

		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="oSerialInterfaceInstance">sets an SerialInterface object to initialize the bootloader.</param>
		public LDOnCANBootloaderPS(IPortWrapper oSerialInterfaceInstance)
			: base(oSerialInterfaceInstance)
		{

		}

		#endregion constructor

		#region functions

		/// <summary>
		/// gets the type of the device "LD Power Support on CAN".
		/// </summary>
		/// <returns><see cref="EBootloaderClasses.LD_HSBUS__STM8"/></returns>
		public override EBootloaderClasses GetDeviceType()
		{
			return EBootloaderClasses.LD_HSBUS__STM8;
		}

		/// <summary>
		/// initializes the SerialInterface.
		/// </summary>
		/// <returns><see cref="SCommunicationError.PARAM_IS_NULL"/>
		/// <see cref="SCommunicationError.NO_CONTACT"/>
		/// <see cref="SCommunicationError.NOT_ON_USB2LD_PS"/>
		/// <see cref="SCommunicationError.NO_ERROR"/></returns>
		public override SCommunicationError InitSerialInterface()
		{
			SCommunicationError oErr = new SCommunicationError(ECommunicationError.NO_ERROR);

			// Any exception from the adapter calls or the port setters is caught below, logged as
			// CRITICAL and returned as BOOTLOADER_OS_EXCEPTION, so callers get an
			// SCommunicationError rather than an exception.
			try
			{
				//only use the interface if the port mode is changed
				if (Serial.ActivePortMode == EPortMode.USB2LD_PS_BOOTLOADER)
					return new SCommunicationError(ECommunicationError.NO_ERROR);

				#region initialize USB2LOGICdrive + comopen

				// The adapter is set up and connected before the wake-up is sent; unlike
				// PICOnCANBootloaderHSBUS, this class also calls
				// USB2LOGICdrive.InitSerialInterface with the arguments 100 and 100.
				USB2LOGICdrive.InitSerialInterface(Serial, 100, 100);
				USB2LOGICdrive.Connect(Serial);

				// Sending SystemWakeUp (= UartWakeUp) before comopen
				SendSystemWakeUp(Serial, 65000);

				// Pending bytes are dropped before the line settings change, so leftovers from the
				// wake-up or earlier traffic are not read as bootloader replies.
				Serial.DiscardOutBuffer();
				Serial.DiscardInBuffer();
				Serial.DtrEnable = false;
				Serial.BaudRate = 115200; //is the Baudrate of every device on HSBUS
				Serial.Parity = Parity.Even;
				Serial.DataBits = 8;
				Serial.StopBits = StopBits.One;
				// Timeouts come from the inherited iTimeoutRead and iTimeoutWrite fields, so they
				// follow whatever the base class holds.
				Serial.ReadTimeout = iTimeoutRead;
				Serial.WriteTimeout = iTimeoutWrite;

				// XCP filter to 0x19 only
				oErr = SetFilter(Serial, EUSB2LogicDriveFilter.XCP_RX);
				// A failed filter or mode switch returns at once without setting ActivePortMode,
				// so the next call runs the whole sequence again.
				if (oErr.IsError)
				{
					return oErr;
				}

				// Selects the PS bootloader mode with the POWERSUPPLY bus mode; the HSBUS PIC
				// class passes USB2HSBOOTLOADER and HANDSET at this step instead.
				oErr = SwitchMode(Serial, EUSB2LogicDriveMode.USB2PSBOOTLOADER, EUSB2LogicDriveHSBusMode.POWERSUPPLY);
				if (oErr.IsError)
				{
					return oErr;
				}
				#endregion

				// Set only after every step above has succeeded; the early return at the top of
				// the method checks this marker.
				Serial.ActivePortMode = EPortMode.USB2LD_PS_BOOTLOADER;
			}
			catch (Exception e)
			{
				ShowAndLogDebugMessage("InitSerialInterface()", EDebugLevel.CRITICAL, e);
				return new SCommunicationError(ECommunicationError.BOOTLOADER_OS_EXCEPTION, e);
			}

			return new SCommunicationError(ECommunicationError.NO_ERROR);
		}

		/// <summary>
		/// Sends a command to set the bootloader mode and reads the responds.
		/// </summary>
		/// <param name="oBootloaderInfo">info class</param>
		/// <returns><see cref="SCommunicationError.BOOTLOADER_UNKNOWN_PROTOCOL"/>
		/// <see cref="SCommunicationError.NO_ERROR"/></returns>
		public override SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo)
		{
			// Delegates unchanged to LDBootloader; this override adds no behaviour of its own.
			return base.GetBootloaderInfo(out oBootloaderInfo);
		}

		#endregion functions

		#region only debug

		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null,
			[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
		}

		private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
			[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			// Wraps the finished string in a Lazy so that every logging path ends in the same
			// Lazy-based overload.
			ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}
		private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
			[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			// Name and thread id are also passed as Lazy values, so S_DEBUG decides whether to
			// compute them. The caller file, member and line were captured at the first call site
			// and are passed on explicitly, so the log shows the original caller rather than this
			// helper.
			S_DEBUG.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => S_DEBUG.GetThreadID()),
				s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data,
			[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			// The bytes are formatted only when the Lazy is evaluated. For example, {0x01, 0xAB}
			// gives "msg : 01-AB", and a null or zero-length array gives "msg : null|empty".
			ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + ((data != null && data.Length > 0) ? BitConverter.ToString(data) : "null|empty")),
				iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
		}

		#endregion

	}
}
