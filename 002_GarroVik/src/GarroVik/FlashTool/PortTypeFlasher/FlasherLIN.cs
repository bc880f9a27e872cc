/*
 * Flashes firmware onto devices reached over a LIN serial port. FlashFirmware narrows the
 * requested device class by the product types the flash image header supports, then looks up the
 * connected control boxes and LIN bootloaders. When multicast is enabled it can first put
 * multicast-capable boxes into their bootloader and call itself again as the reentrant pass. It
 * then loops once per device: build or pick a control box, enter its bootloader, pick a matching
 * bootloader entry, choose a concrete flasher by bootloader class and run it through
 * FlashFirmwareThreading. The two multicast list fields carry state from the outer call into the
 * reentrant one, and the debug helpers send messages to Communication.ShowAndLogDebugMessage under
 * a fixed tag, with the strings built lazily.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;

using GarroVik.Communication;
using GarroVik.Communication.Base.BL;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.CAN.BL;
using GarroVik.Communication.CAN.CB;
using GarroVik.Communication.FlashTool.Interfaces;
using GarroVik.Communication.LIN.Accessory;
using GarroVik.Communication.LIN.Base;
using GarroVik.Communication.LIN.BL;
using GarroVik.Communication.LIN.CB;
using GarroVik.Communication.UART.Accessory;
using GarroVik.Communication.Wrapper;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.FlashTool;
using GarroVik.FlashTool.DataTypes;
using GarroVik.FlashTool.Flasher;
using GarroVik.FlashTool.PortTypeFlasher;

namespace GarroVik.FlashTool.PortTypeFlasher
{
	/// <summary>
	/// SubFlasher for LIN ports; it reads the inherited oComm, oFlashImageParser,
	/// MulticastFlashing, BootloaderUpdater, bCheckHexFileControlboxIdentifier and the info and
	/// percentage delegates set up by the base class.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Always)]
	internal class FlasherLIN : SubFlasher
	{
		/// <summary>
		/// Source tag passed with every debug message this class logs.
		/// </summary>
		private static string C_DEBUG_NAME = "SUB_FLASHER_LIN";

		#region Printouts

		/// <summary>
		/// Instance overload with no port; the caller-info values are passed on explicitly, so the
		/// log shows the file, member and line of the original caller rather than of this helper.
		/// </summary>
		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
		}

		/// <summary>
		/// Wraps the ready-made string in a Lazy so that every overload ends in the single
		/// Lazy-based path below.
		/// </summary>
		private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		/// <summary>
		/// Last hop for all overloads; the source tag and the thread id are also wrapped in Lazy,
		/// so they are built only if the logger reads them.
		/// </summary>
		private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			Communication.Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
		}

		/// <summary>
		/// The hex text is built inside the Lazy, so the conversion runs only when the message is
		/// read. BitConverter.ToString gives dash-separated pairs, e.g. { 0x01, 0xAB } logs as "msg
		/// : 01-AB", and a null or zero-length array logs as "msg : null|empty".
		/// </summary>
		private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
		{
			ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + ((data?.Length > 0) ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, null, null, filePath, memberName, callingLineNum);
		}

		#endregion

		/// <summary>
		/// Entry point; it always starts the non-reentrant pass, so the multicast preparation step
		/// below can run.
		/// </summary>
		internal override ECommunicationError FlashFirmware(EDeviceClasses oLimitToDeviceClass)
		{
			return FlashFirmware(false, oLimitToDeviceClass);
		}

		/// <summary>
		/// Control boxes found to support multicast, filled by GetMulticastBLSupportedDevices in
		/// the outer pass; kept as a field so the reentrant pass starts from the same object state.
		/// </summary>
		private List<ControlBoxXCP> _flashFirmware_lstMulticastCB = new List<ControlBoxXCP>();
		/// <summary>
		/// Multicast bootloader devices; the reentrant pass rebuilds this list from
		/// GetMulticastBLSupportedBLDevices, and it is then replaced by the container's DeviceList
		/// before the loop.
		/// </summary>
		private List<IMulticastBLDevice> _flashFirmware_lstMulticastBL = new List<IMulticastBLDevice>();
		/// <summary>
		/// Returns the error that stopped the loop, or OK. bReentrant true means the outer pass has
		/// already sent the multicast boxes into their bootloader.
		/// </summary>
		private ECommunicationError FlashFirmware(bool bReentrant, EDeviceClasses oLimitToDeviceClass)
		{
			SCommunicationError eError = new SCommunicationError(ECommunicationError.OK);
			ECommunicationError eRet = ECommunicationError.OK;
			// dStart is reset after each phase so each timing log covers only that phase.
			DateTime dStart = DateTime.Now;
			// dLoopStart is set only here, so every per-loop timing log measures from the start of
			// the method.
			DateTime dLoopStart = DateTime.Now;
			EDevice eDevice = EDevice.None;
			// Local copy of MulticastFlashing; it is cleared below when too few multicast devices
			// are found.
			bool bMulticast = MulticastFlashing;

			// None means no limit and is widened to every LIN device class.
			if (oLimitToDeviceClass == EDeviceClasses.None)
			{
				oLimitToDeviceClass = EDeviceClasses.ALL_LIN_DEVICES;
			}

			// Narrowing uses &=, so only bits that are both requested and in the product's group
			// survive; e.g. ALL_LIN_DEVICES with a DMS image leaves the XCPOnLINDevices bits,
			// while a request outside the group can drop to None.
			if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMS_GENERIC) ||
			    oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMS_DMD660) ||
			    oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMS_DMD500) ||
				oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMS_DMG90))
			{
				oLimitToDeviceClass &= EDeviceClasses.XCPOnLINDevices;
			}
			else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_GENERIC) ||
			         oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_SINGLESTAGE) ||
			         oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_DUALSTAGE))
			{
				oLimitToDeviceClass &= EDeviceClasses.XCPOnLINDevices;
			}
			else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_LOW_VOLTAGE_GENERIC) ||
			         oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_LOW_VOLTAGE_SINGLESTAGE) ||
			         oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_LOW_VOLTAGE_DUALSTAGE))
			{
				oLimitToDeviceClass &= EDeviceClasses.XCPOnLINDevices;
			}
			else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMUI_TOUCH_COMFORT) ||
			         oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMUI_HSU) ||
			         oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.HS_TOUCH_FX_GD32_LIN) ||
			         oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.PADDLE_GD32_LIN) ||
					 oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMIPaddle_Ology_GD32) ||
					 oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMI_HSUF_GD32) ||
					 oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.AiO_Paddle_LIN) ||
					 oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMI_BLUE))
			{
				oLimitToDeviceClass &= EDeviceClasses.PDPHandsetDevices;
			}
			else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.LOGIC_ISP_D))
			{
				oLimitToDeviceClass &= EDeviceClasses.PDPAccessoryDevices;
			}
			else
			{
				// The image header names none of the product types handled here, so nothing is
				// flashed.
				return ECommunicationError.CONTROLBOX_TYPE_NOT_SUPPORTED;
			}

			// EDevice.None here means no matching control box answered, which sets the box count
			// to 0 below.
			eDevice = oComm.GetConnectedDevice(oLimitToDeviceClass, false, out _);

			ShowAndLogDebugMessage($"Init Timing [ms]: {Math.Round(DateTime.Now.Subtract(dStart).TotalMilliseconds)}", EDebugLevel.INFORMATION);

			dStart = DateTime.Now;
			Communication.Communication.GUIUpdate();
			bool bMultiSupportedBL = false;
			EBootloaderClasses oBootloaderClasses = EBootloaderClasses.None;
			int nPos = 0;
			int nBLPos = 0;
			int i = 0;
			int nCounter = 1;
			int nLastMulticastBL = 0;
			int nBootloaders = 0;
			int nBootloaderIndexes = 0;
			int nBLOffset = -1;
			// Number of control boxes to walk in box mode: the size of ControlBoxes when a device
			// was found, else 0.
			nCounter = (eDevice != EDevice.None) ? oComm.ControlBoxes.Count : 0;

			ShowAndLogDebugMessage($"Get All Connected BL Start Timing [ms]: {Math.Round(DateTime.Now.Subtract(dStart).TotalMilliseconds)}", EDebugLevel.INFORMATION);

			dStart = DateTime.Now;

			// The first matching group decides which device classification the bootloader search
			// uses, checked in the order XCP, handset, accessory. The fallback clears the class to
			// None, which later forces the single-pass case.
			if (oLimitToDeviceClass.HasFlag(EDeviceClasses.XCPOnLINDevices))
			{
				oBootloaderClasses = oComm.GetConnectedBootloader(EBootloaderClasses.MISADEX_LIN, true, EDeviceClassifications.CONTROLBOX);
			}
			else if (oLimitToDeviceClass.HasFlag(EDeviceClasses.PDPHandsetDevices))
			{
				oBootloaderClasses = oComm.GetConnectedBootloader(EBootloaderClasses.MISADEX_LIN, true, EDeviceClassifications.HANDSET);
			}
			else if (oLimitToDeviceClass.HasFlag(EDeviceClasses.PDPAccessoryDevices))
			{
				oBootloaderClasses = oComm.GetConnectedBootloader(EBootloaderClasses.MISADEX_LIN, true, EDeviceClassifications.ACCESSORY);
			}
			else
			{
				oLimitToDeviceClass = EDeviceClasses.None;
				oBootloaderClasses = oComm.GetConnectedBootloader(EBootloaderClasses.MISADEX_LIN, true, EDeviceClassifications.ALL);
			}

			if (bMulticast)
			{
				if (!bReentrant)
				{
					// Outer pass: each multicast box is connected and sent into its bootloader,
					// and only the EnterBootloader result decides. Any failure returns at once;
					// after all succeed the method re-enters with bReentrant set and the narrowed
					// class.
					if (GetMulticastBLSupportedDevices(ref _flashFirmware_lstMulticastCB,
						ref _flashFirmware_lstMulticastBL))
					{
						int nMulticastDevices = 0;

						foreach (var v in _flashFirmware_lstMulticastCB)
						{
							eError = v.Connect();

							invokeInfoUpdate("Enter Bootloader MC (Device: " + (nMulticastDevices + 1) + ")...");
							invokePercentageUpdate(0);
							ShowAndLogDebugMessage("Now entering Bootloader MC -> Destroys FW", EDebugLevel.VERBOSE);
							eError = v.EnterBootloader();
							if (eError.IsError)
							{
								return ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
							}
							nMulticastDevices++;
						}
						// Multicast start and configure
						return FlashFirmware(true, oLimitToDeviceClass);
					}
					else
					{
						// No multicast devices found, so the lists are emptied and devices are
						// flashed one by one.
						_flashFirmware_lstMulticastCB = new List<ControlBoxXCP>();
						_flashFirmware_lstMulticastBL = new List<IMulticastBLDevice>();
						bMulticast = false;
					}
				}
				else
				{
					_flashFirmware_lstMulticastCB = new List<ControlBoxXCP>();
					// Reentrant pass: takes the bootloaders now in multicast mode; fewer than two
					// is treated as no multicast.
					_flashFirmware_lstMulticastBL = GetMulticastBLSupportedBLDevices();
					if (_flashFirmware_lstMulticastBL.Count <= 1)
					{
						_flashFirmware_lstMulticastBL.Clear();
						bMulticast = false;
					}
				}
			}
			else
			{
				_flashFirmware_lstMulticastCB = new List<ControlBoxXCP>();
				_flashFirmware_lstMulticastBL = new List<IMulticastBLDevice>();
			}

			// A found bootloader class switches the loop into bootloader-driven mode;
			// bMultiSupportedBL is also the loop's continue flag and is recomputed after each
			// device.
			bMultiSupportedBL = (oBootloaderClasses != EBootloaderClasses.None);
			if (bMultiSupportedBL)
			{
				nBootloaders = oComm.BootloaderList.Count;
				nBootloaderIndexes = nBootloaders;
				// A class was reported but the list is empty, so bootloader mode is turned off.
				if (nBootloaders == 0)
				{
					oBootloaderClasses = EBootloaderClasses.None;
					bMultiSupportedBL = false;
				}
			}

			ShowAndLogDebugMessage($"Get All Connected BL Stop Timing [ms]: {Math.Round(DateTime.Now.Subtract(dStart).TotalMilliseconds)}", EDebugLevel.INFORMATION);

			dStart = DateTime.Now;

			// The | and & here are non-short-circuit, so every operand is evaluated. For None or
			// any of the three groups, zero boxes with no bootloaders is an error; for any other
			// class nCounter is forced to 1 so the loop runs once.
			if (oLimitToDeviceClass == EDeviceClasses.None | oLimitToDeviceClass.HasFlag(EDeviceClasses.XCPOnLINDevices) | oLimitToDeviceClass.HasFlag(EDeviceClasses.PDPHandsetDevices) | oLimitToDeviceClass.HasFlag(EDeviceClasses.PDPAccessoryDevices))
			{
				if (!bMultiSupportedBL & nCounter == 0)
				{
					eRet = ECommunicationError.FLASHING_INV_DEVICE_COUNT_CONNECTED;
				}
				// Box count remembered for the bound check in the bootloader-updater path.
				nLastMulticastBL = nCounter;
			}
			else
			{
				nCounter = 1;
			}

			// When both boxes and bootloaders exist, each bootloader is moved to the next LIN
			// address 0..7 not taken by a box. Example: boxes at 0 and 2 leave {1,3,4,5,6,7}; a
			// bootloader at 0 is reassigned to 1, and the next one at 5 is reassigned to 3.
			if (nBootloaderIndexes != 0 & nCounter != 0)
			{
				List<int> liAddress = new List<int> { 0, 1, 2, 3, 4, 5, 6, 7 };

				// List<int>.Remove removes by value, so each box's first service address byte is
				// taken out of the free set.
				oComm.ControlBoxes?.ForEach(x => liAddress.Remove(x.ControlboxVersionInfo.ServiceAddress[0]));
				oComm.BootloaderList.ForEach(x =>
				{
					if (x.AddressOffset != liAddress[0])
					{
						// The node is reassigned on the bus first, and then the local object is
						// given the new address so both agree.
						UnknownMISADEXBootloaderOnLIN.ReAssignNode(oComm.SerialPort, x.AddressOffset, (byte)liAddress[0]);
						x.SetAddress((byte)liAddress[0]);
					}
					liAddress.RemoveAt(0);
				});
			}

			// The container is disposed when the loop ends. Multicast stays on only with more than
			// one device and every entry non-null and active.
			using (var mcl = new MulticastBLContainer(_flashFirmware_lstMulticastBL))
			{
				_flashFirmware_lstMulticastBL = mcl.DeviceList;
				bMulticast = ((_flashFirmware_lstMulticastBL.Count > 1) && (_flashFirmware_lstMulticastBL.TrueForAll((o) => o != null? o.MulticastActive : false))) ;

				// Runs while no error is set and either boxes remain (nPos < nCounter) or
				// bootloader mode is still on; & and | evaluate both sides.
				while ((eRet == ECommunicationError.OK) & ((nPos < nCounter) | bMultiSupportedBL))
				{
					ControlBox oControlbox = null;
					IBootloader oUnknownXCPOnLINBootloader = null;
					bool bFlashWithMulticast = false;

					// Progress reports pass i+1 out of boxes plus bootloaders.
					invokeDeviceCountUpdate(i + 1, nCounter + nBootloaders);

					// new detected Dynamic Controlbox -> prepare connection
					bool bException = false;

					if (oComm == null)
					{
						eRet = ECommunicationError.DEVICE_COMMUNICATION_ERROR;
					}
					else
					{
						// A new control box object is built only when there is no current box or
						// no device was found. Only on the four listed port types is the class
						// picked from the image's product type; every other port gets
						// UnknownXCPOnLINControlbox.
						if (((ushort) eRet == 0) && ((oComm.ControlBox == null) || (eDevice == EDevice.None)))
						{
							// 1..n controlboxes? check protocol port type -> only (B)LIN devices need a new instance

							if (oComm.SerialPort.PortType == EPortType.BABYLIN_II_DIRECTMODE_WRAPPER ||
								oComm.SerialPort.PortType == EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER ||
								oComm.SerialPort.PortType == EPortType.CHANTAL ||
								oComm.SerialPort.PortType == EPortType.USNIFF
								)
							{
								if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMS_GENERIC) ||
									oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMS_DMD500) ||
									oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMS_DMD660) ||
									oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMS_DMG90) ||
								    oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_GENERIC) ||
								    oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_SINGLESTAGE) ||
								    oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_DUALSTAGE) ||
								    oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_LOW_VOLTAGE_GENERIC) ||
								    oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_LOW_VOLTAGE_SINGLESTAGE) ||
								    oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DM_INLINE_LOW_VOLTAGE_DUALSTAGE))
								{
									oControlbox = new DynamicMotion(oComm.SerialPort);
								}
								else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMUI_HSU))
								{
									oControlbox = new DMUI_HSU_FL(oComm.SerialPort);
								}
								else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMUI_TOUCH_COMFORT))
								{
									oControlbox = new DMUI_C(oComm.SerialPort);
								}
								else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.HS_TOUCH_FX_GD32_LIN))
								{
									oControlbox = new HSTouchGD32_LIN(oComm.SerialPort);
								}
								else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.PADDLE_GD32_LIN))
								{
									oControlbox = new PaddleGD32_LIN(oComm.SerialPort);
								}
								else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMIPaddle_Ology_GD32))
								{
									oControlbox = new DMIPaddle_Ology_GD32(oComm.SerialPort);
								}
								else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMI_HSUF_GD32))
								{
									oControlbox = new HSUFGD32_LIN(oComm.SerialPort);
								}
								else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.DMI_BLUE))
								{
									oControlbox = new DMIBlue(oComm.SerialPort);
								}
								else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.AiO_Paddle_LIN))
								{
									oControlbox = new AiOPaddle_LIN(oComm.SerialPort);
								}
								else if (oFlashImageParser.AppInfoHeader.isProductTypeSupported(EProductType.LOGIC_ISP_D))
								{
									oControlbox = new LogicISP_D(oComm.SerialPort);
								}
								else
								{
									oControlbox = new UnknownXCPOnLINControlbox(oComm.SerialPort);
								}
							}
							else
							{
								oControlbox = new UnknownXCPOnLINControlbox(oComm.SerialPort);
							}
						}
						else if (((int) eDevice <= 1))
						{
							switch (oComm.Bootloader.BootloaderVersionInfo.BootloaderType)
							{
								case EBootloader.MISADEX:
								{
									oControlbox = new UnknownXCPOnLINControlbox(oComm.SerialPort);
										break;
								}
								case EBootloader.Cypress:
								{
									oControlbox = new HSTOUCH2(oComm.SerialPort);
										break;
								}
								default:
								{
									oControlbox = new UnknownXCPOnLINControlbox(oComm.SerialPort);
										break;
								}
							}
						}
						else
						{
							// Otherwise the nPos-th known box is reused, but only in box mode; in
							// bootloader mode oControlbox stays null.
							if (!bMultiSupportedBL)
							{
								oControlbox = oComm.ControlBoxes[nPos];
								oControlbox.InitSerialInterface();
							}
						}

						if ((ushort)eRet == 0)
						{
							// In box mode the device is put into its bootloader. A failed Connect
							// sets bException, which skips both the retry and the error; otherwise
							// EnterBootloader gets one retry after 100 ms before failing.
							if (!bMultiSupportedBL)
							{
								// enter bootloader
								eError = oControlbox.Connect();
								if (eError.IsError)
								{
									bException = true;
								}

								invokeInfoUpdate("Enter Bootloader (Device: " + (i + 1) + ")...");
								invokePercentageUpdate(0);
								ShowAndLogDebugMessage("Now entering Bootloader -> Destroys FW", EDebugLevel.VERBOSE);
								eError = oControlbox.EnterBootloader();
								if (!bException & eError.IsError)
								{
									Thread.Sleep(100);
									eError = oControlbox.EnterBootloader();
								}
								if (!bException & eError.IsError)
								{
									eRet = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
								}
							}
							ShowAndLogDebugMessage($"Enter Bootloader Timing [ms]: {Math.Round(DateTime.Now.Subtract(dStart).TotalMilliseconds)}", EDebugLevel.INFORMATION);

							dStart = DateTime.Now;
						}

						if ((ushort)eRet == 0)
						{
							IConcreteFlasher oFlasher = null;

							oUnknownXCPOnLINBootloader = null;
							if (oComm == null)
							{
								eRet = ECommunicationError.DEVICE_COMMUNICATION_ERROR;
							}
							else
							{
								// Any exception from bootloader selection or flashing becomes
								// FLASHING_GENERAL_ERROR and ends the loop.
								try
								{
									// Get/Filter all connected LIN bootloaders
									if (!BootloaderUpdater)
									{
										EBootloaderClasses oNeededBootloaders = EBootloaderClasses.MISADEX_LIN;

										// The needed class follows the image's bootloader: MISADEX
										// or STM8 map to MISADEX_LIN, Cypress to LD_CYPRESS, and
										// anything else asks for both bits.
										if (oFlashImageParser.FlashData.SupportedBootloader == EBootloader.MISADEX ||
											oFlashImageParser.FlashData.SupportedBootloader ==
											EBootloader.STM8)
										{
											oNeededBootloaders = EBootloaderClasses.MISADEX_LIN;
										}
										else if (oFlashImageParser.FlashData.SupportedBootloader ==
											EBootloader.Cypress)
										{
											oNeededBootloaders = EBootloaderClasses.LD_CYPRESS;
										}
										else
										{
											oNeededBootloaders =
												EBootloaderClasses.MISADEX_LIN | EBootloaderClasses.LD_CYPRESS;
										}
										// The bus is searched only while no class is known, and a
										// hit restarts nBLPos at 0.
										if (oBootloaderClasses == EBootloaderClasses.None)
										{
											if (oNeededBootloaders == EBootloaderClasses.None)
											{
												oNeededBootloaders = EBootloaderClasses.MISADEX_LIN;
											}
											oBootloaderClasses = oComm.GetConnectedBootloader(oNeededBootloaders,
												false, EDeviceClassifications.ALL);
											if (oBootloaderClasses != EBootloaderClasses.None)
											{
												nBLPos = 0;
												nBootloaderIndexes = oComm.BootloaderList.Count;
											}
										}

										// In multicast mode nBLPos indexes the multicast list,
										// otherwise oComm.BootloaderList; running past the end
										// sets the device-count error.
										if (bMulticast)
										{
											if (nBLPos < _flashFirmware_lstMulticastBL.Count)
											{
												oUnknownXCPOnLINBootloader =
													_flashFirmware_lstMulticastBL[nBLPos];
												oUnknownXCPOnLINBootloader.InitSerialInterface();
											}
											else
											{
												eRet =
													ECommunicationError.FLASHING_INV_DEVICE_COUNT_CONNECTED;
											}
										}
										else
										{
											if (nBLPos < oComm.BootloaderList.Count)
											{
												oUnknownXCPOnLINBootloader = oComm.BootloaderList[nBLPos];
												if (bMulticast &&
												    (oUnknownXCPOnLINBootloader as IMulticastBLDevice) !=
												    null &&
												    (oUnknownXCPOnLINBootloader as IMulticastBLDevice)
												    .MulticastActive)
												{
													nBLPos++;
													continue;
												}

												oUnknownXCPOnLINBootloader.InitSerialInterface();
											}
											else
											{
												eRet =
													ECommunicationError.FLASHING_INV_DEVICE_COUNT_CONNECTED;
											}
										}
									}
									else
									{
										// Bootloader-updater path: the bootloader is chosen by
										// address match or by pass index i instead of nBLPos.
										if (oBootloaderClasses == EBootloaderClasses.None)
										{
											EBootloaderClasses oNeededBootloaders =
												EBootloaderClasses.MISADEX_LIN;
											if (oNeededBootloaders == EBootloaderClasses.None)
											{
												oNeededBootloaders = EBootloaderClasses.MISADEX_LIN;
											}

											oBootloaderClasses = oComm.GetConnectedBootloader(oNeededBootloaders,
												false, EDeviceClassifications.ALL);
											if (oBootloaderClasses != EBootloaderClasses.None)
											{
												nBLPos = 0;
												nBootloaderIndexes = oComm.BootloaderList.Count;
											}
										}
										else
										{
											if (!bMulticast)
											{
												// On later passes, or when the list is empty, the
												// bus is searched again for the current bootloader's
												// type while i stays within bootloaders plus boxes;
												// if fewer than i+1 bootloaders answer, the method
												// returns right away.
												if ((i != 0 || oComm.BootloaderList.Count == 0))
												{
													if ((nBootloaderIndexes + nLastMulticastBL) >= i)
													{
														EBootloaderClasses oBTL = oComm.Bootloader.GetDeviceType();

														oBootloaderClasses = oComm.GetConnectedBootloader(oBTL,
															false, EDeviceClassifications.ALL);
														if (oComm.BootloaderList.Count < (i + 1))
														{
															return ECommunicationError
																.FLASHING_INV_DEVICE_COUNT_CONNECTED;
														}
													}
													else
													{
														eRet = ECommunicationError
															.FLASHING_INV_DEVICE_COUNT_CONNECTED;
													}
												}
											}
										}

										// If the box has a service address and a MISADEX
										// bootloader sits at it, that bootloader is used;
										// otherwise the one at index i is used.
										if ((oControlbox != null) &&
										    (oControlbox.ControlboxVersionInfo.ServiceAddress != null) &&
										    (oControlbox.ControlboxVersionInfo.ServiceAddress.Length > 0))
										{
											if (oComm.BootloaderList.Any(x =>
												x.GetType() == typeof(UnknownMISADEXBootloaderOnLIN) &&
												((UnknownMISADEXBootloaderOnLIN)x).AddressOffset == oControlbox.ControlboxVersionInfo.ServiceAddress[0]))
											{
												// The lambda casts every entry to
												// UnknownMISADEXBootloaderOnLIN. This only holds if the
												// list contains no other bootloader types.
												oUnknownXCPOnLINBootloader = oComm.BootloaderList.First(x =>
													((UnknownMISADEXBootloaderOnLIN)x).AddressOffset == oControlbox.ControlboxVersionInfo.ServiceAddress[0]);

												if (oUnknownXCPOnLINBootloader == null)
													eRet = ECommunicationError.FLASHING_INV_DEVICE_COUNT_CONNECTED;
											}
											else
											{
												oUnknownXCPOnLINBootloader = oComm.BootloaderList[i];
											}
										}
										else
										{
											oUnknownXCPOnLINBootloader = oComm.BootloaderList[i];
										}

										oUnknownXCPOnLINBootloader.InitSerialInterface();
									}

									// With the identifier check on, the found class must match the
									// image's bootloader; classes not listed here pass this check.
									if (bCheckHexFileControlboxIdentifier)
									{
										switch (oBootloaderClasses)
										{
											case EBootloaderClasses.FASTLIN_BOOTROM:
												if (oFlashImageParser.FlashData.SupportedBootloader !=
												    EBootloader.TLE987_FASTLIN)
												{
													eRet = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
												}

												break;
											case EBootloaderClasses.MISADEX_LIN:
												if (oFlashImageParser.FlashData.SupportedBootloader !=
												    EBootloader.MISADEX)
												{
													eRet = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
												}

												break;
											case EBootloaderClasses.LD_CYPRESS:
												if (oFlashImageParser.FlashData.SupportedBootloader !=
												    EBootloader.Cypress)
												{
													eRet = ECommunicationError.HEXFILE_INCOMPATIBLE_ERROR;
												}

												break;
										}
									}

									// For normal MISADEX flashing, the bootloader is moved to the
									// box's service address so that the box and its bootloader
									// share one address after flashing.
									if (!BootloaderUpdater &&
									    oBootloaderClasses == EBootloaderClasses.MISADEX_LIN &&
									    oControlbox?.ControlboxVersionInfo.ServiceAddress
										    ?.Length > 0 &&
									    oUnknownXCPOnLINBootloader.AddressOffset !=
									    oControlbox.ControlboxVersionInfo.ServiceAddress[0])
									{
										UnknownMISADEXBootloaderOnLIN.ReAssignNode(oComm.SerialPort,
											oUnknownXCPOnLINBootloader.AddressOffset,
											oControlbox.ControlboxVersionInfo.ServiceAddress[0]);
										oUnknownXCPOnLINBootloader.SetAddress(oControlbox
											.ControlboxVersionInfo.ServiceAddress[0]);
									}

									if ((ushort)eRet == 0)
									{
										// At least 2 connected LIN devices enables them for global flashing
										bFlashWithMulticast = (bMulticast &&
										                       oUnknownXCPOnLINBootloader as
											                       IMulticastBLDevice != null &&
										                       (oUnknownXCPOnLINBootloader as IMulticastBLDevice)
										                       .MulticastActive);

										// The flasher type is chosen by bootloader class, and each
										// gets the info and percentage delegates first. The
										// FASTLIN_BOOTROM case builds from oComm.Bootloader rather
										// than the entry picked above.
										switch (oBootloaderClasses)
										{
											case EBootloaderClasses.FASTLIN_BOOTROM:
												oUnknownXCPOnLINBootloader.InfoUpdateDelegate = oInfoDelegate;
												oUnknownXCPOnLINBootloader.PercentageUpdate =
													oPercentageDelegate;
												oFlasher = new TLEFastLINFlasher(
													(FastLINBootROMBootloader)oComm.Bootloader,
													oFlashImageParser.FlashData);
												if (bCheckHexFileControlboxIdentifier &&
												    !oFlasher.SupportedBootloader.Contains(
													    oFlashImageParser.FlashData.SupportedBootloader))
												{
													eRet = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
												}

												break;
											case EBootloaderClasses.MISADEX_LIN:
												oUnknownXCPOnLINBootloader.InfoUpdateDelegate = oInfoDelegate;
												oUnknownXCPOnLINBootloader.PercentageUpdate =
													oPercentageDelegate;
												oFlasher = new MISADEXFlasher(
													(UnknownMISADEXBootloader)oUnknownXCPOnLINBootloader,
													oFlashImageParser.FlashData);
												if (bCheckHexFileControlboxIdentifier &&
												    !oFlasher.SupportedBootloader.Contains(
													    oFlashImageParser.FlashData.SupportedBootloader))
												{
													eRet = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
												}

												break;
											case EBootloaderClasses.LD_CYPRESS:
												oUnknownXCPOnLINBootloader.InfoUpdateDelegate = oInfoDelegate;
												oUnknownXCPOnLINBootloader.PercentageUpdate =
													oPercentageDelegate;
												oFlasher = new LDCypressFlasher(
													(CypressBootloader)oUnknownXCPOnLINBootloader,
													oFlashImageParser.FlashData);
												if (bCheckHexFileControlboxIdentifier &&
												    oFlashImageParser.AppInfoHeader != null &&
												    !oFlasher.SupportedBootloader.Contains(
													    oFlashImageParser.FlashData.SupportedBootloader))
												{
													eRet = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
												}

												break;
											// With no known class, the identifier check yields an
											// error; without it, the flasher is chosen by the
											// image header's target platform.
											case EBootloaderClasses.None:
											case EBootloaderClasses.Unknown:
												if (bCheckHexFileControlboxIdentifier)
												{
													if (!oControlbox.Connect().IsError)
													{
														eRet = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
													}
													else
													{
														eRet = ECommunicationError.UNKNOWN_DEVICE_TYPE;
													}
												}
												else
												{
													if (oFlashImageParser.AppInfoHeader != null)
													{
														switch (oFlashImageParser.AppInfoHeader
															.TargetPlatform)
														{
															case ETargetPlatformType.TLE987:
																oUnknownXCPOnLINBootloader.InfoUpdateDelegate =
																	oInfoDelegate;
																oUnknownXCPOnLINBootloader.PercentageUpdate =
																	oPercentageDelegate;
																oFlasher = new MISADEXFlasher(
																	oUnknownXCPOnLINBootloader,
																	oFlashImageParser.FlashData);
																break;
															case ETargetPlatformType.CYPRESS:
																oUnknownXCPOnLINBootloader.InfoUpdateDelegate =
																	oInfoDelegate;
																oUnknownXCPOnLINBootloader.PercentageUpdate =
																	oPercentageDelegate;
																oFlasher = new LDCypressFlasher(
																	oUnknownXCPOnLINBootloader,
																	oFlashImageParser.FlashData);
																break;
															default:
																if (!oControlbox.Connect().IsError)
																{
																	eRet = ECommunicationError
																		.BOOTLOADER_ENTERBL_ERROR;
																}
																else
																{
																	eRet = ECommunicationError
																		.UNKNOWN_DEVICE_TYPE;
																}

																break;
														}
													}
													else
													{
														eRet = ECommunicationError.UNKNOWN_DEVICE_TYPE;
													}
												}

												break;
											// Any other class is not flashed; the error code
											// depends on the check flag and on a fresh Connect
											// result.
											default:

												if (bCheckHexFileControlboxIdentifier)
												{
													eRet = ECommunicationError.BOOTLOADER_NOT_SUPPORTED;
												}
												else if (!oControlbox.Connect().IsError)
												{
													eRet = ECommunicationError.BOOTLOADER_ENTERBL_ERROR;
												}
												else
												{
													eRet = ECommunicationError.UNKNOWN_DEVICE_TYPE;
												}

												break;
										}

										ShowAndLogDebugMessage($"Init Bootloader Timing [ms]: {Math.Round(DateTime.Now.Subtract(dStart).TotalMilliseconds)}", EDebugLevel.INFORMATION);
										dStart = DateTime.Now;

										// oFlasher is set only on the successful branches; the
										// updater flag is copied before the threaded flash runs.
										if ((ushort)eRet == 0)
										{
											oFlasher.BootloaderUpdater = BootloaderUpdater;
											eRet = FlashFirmwareThreading(oFlasher);

											ShowAndLogDebugMessage($"Flash FW Timing [ms]: {Math.Round(DateTime.Now.Subtract(dStart).TotalMilliseconds)}", EDebugLevel.INFORMATION);
											dStart = DateTime.Now;
										}
									}
								}
								catch (Exception)
								{
									eRet = ECommunicationError.FLASHING_GENERAL_ERROR;
								}
							}
						}
					}

					if (bMultiSupportedBL)
					{
						// Records the bootloader position of the first device flashed by
						// multicast.
						if ((bFlashWithMulticast && nBLOffset < 0))
						{
							nBLOffset = nBLPos;
						}

						nBLPos++;

						if (oComm.SerialPort.PortType == EPortType.BABYLIN_II_DIRECTMODE_WRAPPER ||
							oComm.SerialPort.PortType == EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER ||
							oComm.SerialPort.PortType == EPortType.CHANTAL ||
							oComm.SerialPort.PortType == EPortType.USNIFF
							)
						{
							// After a multicast device, the loop continues while the multicast
							// list has entries left, then switches to the plain bootloader list
							// from index 0 with multicast off; if that list is also used up, the
							// class is cleared.
							if (bFlashWithMulticast)
							{
								bMultiSupportedBL = nBLPos < _flashFirmware_lstMulticastBL.Count;
								if (!bMultiSupportedBL)
								{
									bMultiSupportedBL = nBLPos < oComm.BootloaderList.Count;
									if (!bMultiSupportedBL)
									{
										oBootloaderClasses = EBootloaderClasses.None;
									}
									bMulticast = false;
									nBLPos = 0;
								}
							}
							else if (BootloaderUpdater)
							{
								// Updater mode continues while nBLPos plus the multicast count is
								// below the list size; e.g. nBLPos 1, no multicast, 3 bootloaders
								// gives 1 < 3, so it goes on.
								bMultiSupportedBL = (nBLPos + (bMulticast
								                        ? _flashFirmware_lstMulticastBL.Count
								                        : 0)) < oComm.BootloaderList.Count;
							}
							else
							{
								// Normal mode continues while one plus the multicast count is
								// below the list size; e.g. 2 bootloaders and no multicast gives 1
								// < 2.
								bMultiSupportedBL =
									1 + (bMulticast ? _flashFirmware_lstMulticastBL.Count : 0) <
									oComm.BootloaderList.Count;
							}
						}
					}
					else
					{
						// Box mode moves to the next control box.
						nPos++;
					}

					if (!BootloaderUpdater && ((ushort)eRet == 0))
					{
						if (oComm.SerialPort.PortType == EPortType.BABYLIN_II_DIRECTMODE_WRAPPER ||
							oComm.SerialPort.PortType == EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER ||
							oComm.SerialPort.PortType == EPortType.CHANTAL ||
							oComm.SerialPort.PortType == EPortType.USNIFF
							)
						{
							// Office MISADEX devices that do not answer on their bootloader address
							// after flashing are given an address again. If the box has no service
							// address, the address is the count of boxes plus bootloaders; for
							// example, 1 box and 2 bootloaders give address 3.
							if (oBootloaderClasses == EBootloaderClasses.MISADEX_LIN &&
								oFlashImageParser.AppInfoHeader.ProductLine == EProductLine.OFFICE)
							{
								byte bAddress;
								if (oControlbox?.ControlboxVersionInfo.ServiceAddress == null || oControlbox.ControlboxVersionInfo.ServiceAddress.Length < 1)
								{
									bAddress = (byte)(oComm.ControlBoxes.Count + oComm.BootloaderList.Count);
								}
								else
								{
									bAddress = oControlbox.ControlboxVersionInfo.ServiceAddress[0];
								}

								// Re-addressing happens only when the box has no service address
								// or does not answer, and only if the bootloader's own address
								// gets no reply to a ping.
								if (!(oControlbox?.ControlboxVersionInfo.ServiceAddress?.Length > 0) ||
								    !(oControlbox?.IsOnline() ?? false))
								{
									byte[] liWakeupSig;
									if (!UnknownXCPOnLINControlbox.PingNode(oComm.SerialPort,
										new byte[] { oUnknownXCPOnLINBootloader.AddressOffset }, out var _, out liWakeupSig))
									{
										if (UnknownXCPOnLINControlbox.ReAssigenNode(oComm.SerialPort, bAddress).IsError)
										{
											eRet = ECommunicationError.COMMUNICATION_OR_ADDRESS_CONFLICT_ERROR;
										}
									}
								}

								// Clearing the class makes the next pass search the bus for
								// bootloaders again.
								if (!bMulticast) oBootloaderClasses = EBootloaderClasses.None;
							}
						}
					}

					if (BootloaderUpdater && oUnknownXCPOnLINBootloader != null && ((ushort)eRet == 0))
					{

						if (oComm.SerialPort.PortType == EPortType.BABYLIN_II_DIRECTMODE_WRAPPER ||
							oComm.SerialPort.PortType == EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER ||
							oComm.SerialPort.PortType == EPortType.CHANTAL ||
							oComm.SerialPort.PortType == EPortType.USNIFF
							)
						{
							// In updater mode a bootloader that stops answering is searched for
							// with new-node enumeration, starting one below its address, with 0
							// wrapping to 255; it must then be online at its own address.
							if (!((UnknownMISADEXBootloader)oUnknownXCPOnLINBootloader).IsAlive())
							{
								UnknownMISADEXBootloaderOnLIN.EnumerateNewNodes(oComm.SerialPort, (oUnknownXCPOnLINBootloader.AddressOffset == 0 ? (byte)255 : (byte)(oUnknownXCPOnLINBootloader.AddressOffset - 1)));
								if (!UnknownMISADEXBootloaderOnLIN.IsOnline((ISharedPortWrapperLIN)oComm.SerialPort, oUnknownXCPOnLINBootloader.AddressOffset))
								{
									eRet = ECommunicationError.COMMUNICATION_OR_ADDRESS_CONFLICT_ERROR;
								}
							}
						}
					}

					// The time logged is measured from dLoopStart, so it grows across passes.
					ShowAndLogDebugMessage($"Flash Loop {i} Timing [ms]: {Math.Round(DateTime.Now.Subtract(dLoopStart).TotalMilliseconds)}", EDebugLevel.INFORMATION);

					// i counts every pass, including one that ended in an error.
					i++;
				}
			}

			// No pass ran, so no device was found to flash.
			if (i == 0)
			{
				eRet = ECommunicationError.FLASHING_INV_DEVICE_COUNT_CONNECTED;
			}
			return eRet;
		}
	}
}
