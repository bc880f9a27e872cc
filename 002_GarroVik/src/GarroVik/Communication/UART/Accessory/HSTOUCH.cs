/*
 * Represents a handset that can sit on either a CAN or a UART bus. The constructors set
 * IsCANDevice and BusType: one derives the bus type from the flag, and the other takes it from the
 * caller. Interface initialisation switches the USB2LOGICdrive adapter into HSBUS handset mode
 * before transfers. Reads are checked afterwards, so a full-length read whose data fails the
 * parameter-structure check is reported as a checksum error. The static helpers measure a
 * parameter image from its header and verify its XOR checksums, including an optional 8-byte tail
 * block.
 */
namespace GarroVik.Communication.UART.Accessory
{
	using GarroVik.Communication.Base.Accessory;
	using GarroVik.Communication.Base.DataTypes;
	using GarroVik.Communication.Wrapper.Adapter;
	using GarroVik.Communication.Wrapper.Interfaces;
	using System;
	using System.ComponentModel;
	using System.Threading;

	[EditorBrowsable(EditorBrowsableState.Always)]
	public class HSTOUCH : UnknownDORTERIOControlUnit
	{
		internal const string C_CONTROLBOX_IDENTIFIER = "HSTOUCH";

		internal const GarroVik.Communication.Base.DataTypes.EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.HSTOUCH;

		internal const GarroVik.Communication.Base.DataTypes.EDeviceClasses C_DEVICECLASS_TYPE = GarroVik.Communication.Base.DataTypes.EDeviceClasses.DORTERIOHandsetDevices;

		public HSTOUCH(IPortWrapper oSerialInterfaceInstance, bool bIsCANDevice)
			: base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
		{
			GarroVik.Communication.Base.DataTypes.EBUSType eBUSType = (bIsCANDevice ? EBUSType.CAN : EBUSType.UART);
			IsCANDevice = bIsCANDevice;
			BusType = eBUSType;
		}

		/// <summary>
		/// Unlike the first constructor, this one lets the bus type be set independently of the CAN
		/// flag.
		/// </summary>
		public HSTOUCH(IPortWrapper oSerialInterfaceInstance, bool bIsCANDevice, EBUSType oBusType)
			: base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
		{
			IsCANDevice = bIsCANDevice;
			BusType = oBusType;
		}

		public override EBootloaderClasses SupportedBootloader => HSTOUCH.SupportedBootloaderStatic;

		public static EBootloaderClasses SupportedBootloaderStatic => EBootloaderClasses.PIC | EBootloaderClasses.PIC_HSBUS;

		/// <summary>
		/// Returns a fresh no-error result after the mode switch, without examining what the switch
		/// did.
		/// </summary>
		protected override SCommunicationError InitSerialInterfaceInternal()
		{
			USB2LOGICdrive.SwitchMode(oSerial, USB2LOGICdrive.EUSB2LogicDriveMode.USB2HSBUS, USB2LOGICdrive.EUSB2LogicDriveHSBusMode.HANDSET);
			return new SCommunicationError();
		}

		internal override bool SupportIdentifyCommand => false;

		/// <summary>
		/// The two-digit version check is requested on UART and not on CAN.
		/// </summary>
		public override bool IsAlive()
		{
			return base.IsAlive(UnknownDORTERIOControlUnit.EControlTypeID.HSTOUCH, !IsCANDevice);
		}

		public override SCommunicationError GetVersion(out GarroVik.Communication.Base.CB.DataTypes.StructVersionInfo SVersionInfo)
		{
			return GetVersion(UnknownDORTERIOControlUnit.EControlTypeID.HSTOUCH, out SVersionInfo, IsCANDevice, true);
		}

		internal string GetVersionSimpleOld2Digits()
		{
			return GetVersionSimpleOld2Digits(UnknownDORTERIOControlUnit.EControlTypeID.HSTOUCH);
		}

		internal string GetVersionSimple()
		{
			return GetVersionSimple(UnknownDORTERIOControlUnit.EControlTypeID.HSTOUCH);
		}

		/// <summary>
		/// Waits 100 ms after the transfer before returning its result; SendPCDisconnect returns
		/// without waiting.
		/// </summary>
		private SCommunicationError SendPCConnected()
		{
			byte[] bData = CMD_SET_CONNECT_PC;
			byte[] aReadData = new byte[1];
			SCommunicationError result = TransferData(bData, CMD_SET_CONNECT_PC_LENGTH, out aReadData);
			Thread.Sleep(100);
			return result;
		}

		private SCommunicationError SendPCDisconnect()
		{
			byte[] bData = CMD_SET_DISCONNECT_PC;
			byte[] aReadData = new byte[1];
			return TransferData(bData, CMD_SET_DISCONNECT_PC_LENGTH, out aReadData);
		}

		/// <summary>
		/// The structure check runs only when the base read returned exactly iBytesToRead bytes, so
		/// a partial read passes through with the base result. A full read that fails
		/// CheckParameterStructure becomes ERROR_DATA_CHECKSUM.
		/// </summary>
		public override SCommunicationError Read(out byte[] aReadData, long lAddress, int iBytesToRead)
		{
			SCommunicationError sCommunicationError = new SCommunicationError();
			sCommunicationError = base.Read(out aReadData, lAddress, iBytesToRead);
			if (sCommunicationError.IsError)
			{
				return sCommunicationError;
			}
			if (sCommunicationError.AffectedDataBytesOrElements == iBytesToRead && !HSTOUCH.CheckParameterStructure(aReadData))
			{
				return new SCommunicationError(ECommunicationError.ERROR_DATA_CHECKSUM);
			}
			return sCommunicationError;
		}

		/// <summary>
		/// Returns true only for a buffer that starts with C_MAGICNUMBER, whose measured size lies
		/// between 1 and 252 and fits the buffer, and whose checksums match. Example: for size 28
		/// with an 8-byte tail, bytes 0..18 are XORed and compared with byte 19. The tail XOR
		/// covers bytes 20..26 and is compared with byte 27.
		/// </summary>
		public static bool CheckParameterStructure(byte[] aReadData)
		{
			byte bChecksum = 0;
			if (aReadData.Length != 0 && aReadData[0] == C_MAGICNUMBER)
			{
				int iSizeImmunityParameter = 0;
				int parameterImageSizeUsed = HSTOUCH.GetParameterImageSizeUsed(aReadData, ref iSizeImmunityParameter);
				if (aReadData.Length >= parameterImageSizeUsed && parameterImageSizeUsed > 0 && parameterImageSizeUsed < 253)
				{
					byte bStoredChecksum = 0;
					// bStoredChecksum ends as the byte right after the XORed range, which is the main checksum
					// byte.
					for (int i = 0; i < parameterImageSizeUsed - iSizeImmunityParameter - 1; i++)
					{
						bChecksum = (byte)(bChecksum ^ aReadData[i]);
						bStoredChecksum = aReadData[i + 1];
					}
					byte bTailChecksum = 0;
					byte bStoredTailChecksum = 0;
					if (iSizeImmunityParameter > 0)
					{
						for (int j = 0; j < iSizeImmunityParameter - 1; j++)
						{
							bTailChecksum = (byte)(bTailChecksum ^ aReadData[parameterImageSizeUsed - iSizeImmunityParameter + j]);
						}
						bStoredTailChecksum = aReadData[parameterImageSizeUsed - 1];
					}
					// With no tail block, bTailChecksum and bStoredTailChecksum are both 0, so only the main checksum decides.
					if (bChecksum != bStoredChecksum || bTailChecksum != bStoredTailChecksum)
					{
						return false;
					}
				}
				else
				{
					return false;
				}
			}
			else
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Convenience overload that discards the detected tail size.
		/// </summary>
		public static int GetParameterImageSizeUsed(byte[] aReadData)
		{
			int iSizeImmunityParameter = 0;
			return HSTOUCH.GetParameterImageSizeUsed(aReadData, ref iSizeImmunityParameter);
		}

		/// <summary>
		/// Byte 1 is the block count. Each block's entry count sits at its second byte, and each
		/// block takes 2 bytes plus 4 per entry; 6 more bytes follow the blocks. Example: block
		/// count 2 with entry counts 3 and 1 gives 2, then 16, then 22, then 28. The result is -1
		/// for a short buffer, a wrong magic byte or an out-of-range index, and -2 above
		/// C_OVERALL_PARAMETER_IMAGE_SIZE.
		/// </summary>
		public static int GetParameterImageSizeUsed(byte[] aReadData, ref int iSizeImmunityParameter)
		{
			int iSizeUsed = -1;
			try
			{
				if (aReadData.Length >= 4 && aReadData[0] == C_MAGICNUMBER)
				{
					int iBlockCount = aReadData[1];
					iSizeUsed = 1;
					iSizeUsed++;
					for (int j = 1; j <= iBlockCount; j++)
					{
						int iBlockEntries = aReadData[iSizeUsed + 1];
						iSizeUsed += 2 + 4 * iBlockEntries;
					}
					iSizeUsed += 5;
					iSizeUsed++;
					int iSizeImmunityTail = 8;
					// An 8-byte tail counts only if its first 7 bytes XOR to its last byte. If the
					// buffer is too short for a tail, iSizeImmunityParameter keeps the value the
					// caller passed in.
					if (aReadData.Length >= iSizeUsed + iSizeImmunityTail)
					{
						byte bTailChecksum = 0;
						for (int i = 0; i < iSizeImmunityTail - 1; i++)
						{
							bTailChecksum = (byte)(bTailChecksum ^ aReadData[iSizeUsed + i]);
						}
						if (bTailChecksum == aReadData[iSizeUsed + iSizeImmunityTail - 1])
						{
							iSizeUsed += iSizeImmunityTail;
							iSizeImmunityParameter = iSizeImmunityTail;
						}
						else
						{
							iSizeImmunityParameter = 0;
						}
					}
				}
			}
			catch (Exception)
			{
				iSizeUsed = -1;
			}
			if (iSizeUsed > C_OVERALL_PARAMETER_IMAGE_SIZE)
			{
				return -2;
			}
			return iSizeUsed;
		}
	}
}
