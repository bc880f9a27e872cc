/*
 * Prepares a serial port wrapper so a PICBootloader can talk to an HSBUS device through a
 * USB2LOGICdrive adapter, reusing everything else from the base class. InitSerialInterface
 * connects the adapter, sends a wake-up, sets the UART to 115200 baud 8E1, applies a receive
 * filter and switches the adapter mode. Only after all of these succeed does it mark the port
 * USB2LD_HSBUS_BOOTLOADER, which makes repeated calls return at once. Private helpers route debug
 * output, tagged with C_DEBUG_NAME, to S_DEBUG.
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
	/// class of HSBUS PIC bootloader
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Always)]
	public class PICOnCANBootloaderHSBUS : PICBootloader
	{
		#region variables

		/// <summary>
		/// Source name passed to S_DEBUG with each message logged by this class.
		/// </summary>
		private static string C_DEBUG_NAME = "PIC_BL_HSBUS";

		#endregion

		#region constructor

		/// <summary>
		/// constructor
		/// </summary>
		/// <param name="oSerialInterfaceInstance">sets an SerialInterface object to initialize the bootloader.</param>
		public PICOnCANBootloaderHSBUS(IPortWrapper oSerialInterfaceInstance) :
			base(oSerialInterfaceInstance)
		{
		}

		/// <summary>
		/// Forwards an info-text callback and a percentage callback to PICBootloader; when they are
		/// invoked is decided there.
		/// </summary>
		public PICOnCANBootloaderHSBUS(IPortWrapper oSerialInterfaceInstance, Action<string> dInfoUpdate, Action<int> dPercentageUpdate) :
			base(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
		{
		}

		#endregion constructor

		#region functions

		/// <summary>
		/// gets the type of the device "HSBUS PIC".
		/// </summary>
		/// <returns><see cref="EBootloaderClasses.PIC_HSBUS"/></returns>
		public override EBootloaderClasses GetDeviceType()
		{
			return EBootloaderClasses.PIC_HSBUS;
		}

		/// <summary>
		/// initializes the SerialInterface.
		/// </summary>
		/// <returns><see cref="SCommunicationError.PARAM_IS_NULL"/>
		/// <see cref="SCommunicationError.NO_CONTACT"/>
		/// <see cref="SCommunicationError.NOT_ON_USB2LD_HSBUS"/>
		/// <see cref="SCommunicationError.NO_ERROR"/></returns>
		public override SCommunicationError InitSerialInterface()
		{
			SCommunicationError oErr = new SCommunicationError(ECommunicationError.NO_ERROR);

			// Exceptions from the adapter or the port setters are logged as CRITICAL and returned
			// as BOOTLOADER_OS_EXCEPTION rather than rethrown.
			try
			{
				//only use the interface if the port mode is changed
				if (Serial.ActivePortMode == EPortMode.USB2LD_HSBUS_BOOTLOADER)
					return new SCommunicationError(ECommunicationError.NO_ERROR);

				#region initialize USB2LOGICdrive

				// Unlike the LD PS class, no USB2LOGICdrive.InitSerialInterface call comes first;
				// the adapter is connected directly before the wake-up.
				USB2LOGICdrive.Connect(Serial);

				// Sending SystemWakeUp (= UartWakeUp) before comopen
				SendSystemWakeUp(Serial, 65000);

				// Both buffers are cleared before the port is reconfigured, so stale bytes are not
				// taken as responses.
				Serial.DiscardOutBuffer();
				Serial.DiscardInBuffer();
				Serial.DtrEnable = false;
				Serial.BaudRate = 115200; //is the Baudrate of every device on HSBUS
				Serial.Parity = Parity.Even;
				Serial.DataBits = 8;
				Serial.StopBits = StopBits.One;
				Serial.ReadTimeout = iTimeoutRead;
				// Read and write timeouts are taken from the inherited fields, not fixed here.
				Serial.WriteTimeout = iTimeoutWrite;

				// XCP filter to 0x19 only
				oErr = SetFilter(Serial, EUSB2LogicDriveFilter.XCP_RX);
				// On failure the port mode stays unchanged, so a later call repeats the full
				// setup.
				if (oErr.IsError)
				{
					return oErr;
				}

				// HANDSET bus mode with USB2HSBOOTLOADER is the step that sets this class apart
				// from the power-supply variant.
				oErr = SwitchMode(Serial, EUSB2LogicDriveMode.USB2HSBOOTLOADER, EUSB2LogicDriveHSBusMode.HANDSET);
				if (oErr.IsError)
				{
					return oErr;
				}
				#endregion

				// Reached only when no step failed; this value drives the early return at the
				// start of the method.
				Serial.ActivePortMode = EPortMode.USB2LD_HSBUS_BOOTLOADER;
			}
			catch (Exception e)
			{
				ShowAndLogDebugMessage("InitSerialInterface()", EDebugLevel.CRITICAL, e);
				return new SCommunicationError(ECommunicationError.BOOTLOADER_OS_EXCEPTION, e);
			}

			return new SCommunicationError(ECommunicationError.NO_ERROR);
		}

		#endregion functions

		#region only debug

		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null,
			[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			// Passes Serial as the port so each entry identifies which interface it came from.
			ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
		}

		private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
			[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}
		private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
			[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			// Name, thread id and message all reach S_DEBUG as Lazy values, and the caller details
			// captured at the outermost call are forwarded unchanged.
			S_DEBUG.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => S_DEBUG.GetThreadID()),
				s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data,
			[CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			// Hex text is built only on evaluation. For example, {0x10, 0x02} yields "text :
			// 10-02", and null or an empty array yields "text : null|empty".
			ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + ((data != null && data.Length > 0) ? BitConverter.ToString(data) : "null|empty")),
				iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
		}

		#endregion

	}

}
