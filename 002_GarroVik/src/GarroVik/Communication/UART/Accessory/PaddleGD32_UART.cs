/*
 * Represents a UART handset whose bootloader class is MISADEX_UART. Both constructors force
 * IsCANDevice to false, and interface initialisation does nothing. Alive checks, version reads and
 * simple versions use the HSPaddleGD control type ID, and the identify command is supported.
 * Entering the bootloader adds a delay after the base call. Reads return a fresh no-error result
 * without a structure check. The static parameter-image helpers use the same size walk and XOR
 * checks as HSTOUCH's.
 */
namespace GarroVik.Communication.UART.Accessory
{
	using GarroVik.Communication.Base.Accessory;
	using GarroVik.Communication.Base.DataTypes;
	using GarroVik.Communication.Wrapper.Interfaces;
	using System;
	using System.ComponentModel;
	using System.Threading;

	[EditorBrowsable(EditorBrowsableState.Always)]
	public class PaddleGD32_UART : UnknownDORTERIOControlUnit
	{
		internal const string C_CONTROLBOX_IDENTIFIER = "Paddle GD32";

		internal const GarroVik.Communication.Base.DataTypes.EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.PADDLE_GD32_UART;

		internal const GarroVik.Communication.Base.DataTypes.EDeviceClasses C_DEVICECLASS_TYPE = GarroVik.Communication.Base.DataTypes.EDeviceClasses.DORTERIOHandsetDevices;

		public PaddleGD32_UART(IPortWrapper oSerialInterfaceInstance)
			: base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
		{
			GarroVik.Communication.Base.DataTypes.EBUSType eBUSType = EBUSType.UART;
			IsCANDevice = false;
			BusType = eBUSType;
		}

		/// <summary>
		/// The bus type comes from the caller while the CAN flag stays false.
		/// </summary>
		public PaddleGD32_UART(IPortWrapper oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EBUSType oBusType)
			: base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
		{
			IsCANDevice = false;
			BusType = oBusType;
		}

		public override EBootloaderClasses SupportedBootloader => PaddleGD32_UART.SupportedBootloaderStatic;

		public static EBootloaderClasses SupportedBootloaderStatic => EBootloaderClasses.MISADEX_UART;

		/// <summary>
		/// A no-op override that returns a no-error result, so no adapter mode switch happens here,
		/// unlike HSTOUCH.
		/// </summary>
		protected override SCommunicationError InitSerialInterfaceInternal()
		{
			return new SCommunicationError();
		}

		internal override bool SupportIdentifyCommand => true;

		public override bool IsAlive()
		{
			return base.IsAlive(UnknownDORTERIOControlUnit.EControlTypeID.HSPaddleGD);
		}

		public override SCommunicationError GetVersion(out GarroVik.Communication.Base.CB.DataTypes.StructVersionInfo SVersionInfo)
		{
			return GetVersion(UnknownDORTERIOControlUnit.EControlTypeID.HSPaddleGD, out SVersionInfo);
		}

		/// <summary>
		/// Returns null, so callers must handle a missing two-digit version.
		/// </summary>
		internal string GetVersionSimpleOld2Digits()
		{
			return null;
		}

		internal string GetVersionSimple()
		{
			return GetVersionSimple(UnknownDORTERIOControlUnit.EControlTypeID.HSPaddleGD);
		}

		/// <summary>
		/// DISCONNECT_DELAY is applied whether or not the base call reported an error.
		/// </summary>
		public override SCommunicationError EnterBootloader()
		{
			SCommunicationError result = base.EnterBootloader();
			Thread.Sleep(DISCONNECT_DELAY);
			return result;
		}

		/// <summary>
		/// Errors from the base read pass through unchanged. On success only the byte count is
		/// carried into a new NO_ERROR result, and no parameter-structure check is made.
		/// </summary>
		public override SCommunicationError Read(out byte[] aReadData, long lAddress, int iBytesToRead)
		{
			SCommunicationError sCommunicationError = new SCommunicationError();
			sCommunicationError = base.Read(out aReadData, lAddress, iBytesToRead);
			if (sCommunicationError.IsError)
			{
				return sCommunicationError;
			}
			int affectedDataBytesOrElements = sCommunicationError.AffectedDataBytesOrElements;
			return new SCommunicationError(ECommunicationError.NO_ERROR, affectedDataBytesOrElements);
		}

		/// <summary>
		/// A size of -1 or -2 from GetParameterImageSizeUsed fails the greater-than-zero test, so
		/// malformed or oversized images return false. Example: size 18 with no tail XORs bytes
		/// 0..16 and compares the result with byte 17.
		/// </summary>
		public static bool CheckParameterStructure(byte[] aReadData)
		{
			byte bChecksum = 0;
			if (aReadData.Length != 0 && aReadData[0] == C_MAGICNUMBER)
			{
				int iSizeImmunityParameter = 0;
				int parameterImageSizeUsed = PaddleGD32_UART.GetParameterImageSizeUsed(aReadData, ref iSizeImmunityParameter);
				if (aReadData.Length >= parameterImageSizeUsed && parameterImageSizeUsed > 0 && parameterImageSizeUsed < 253)
				{
					byte bStoredChecksum = 0;
					// XORs every byte before the main checksum byte. bStoredChecksum ends up holding that
					// checksum byte, which sits right after the XORed range.
					for (int i = 0; i < parameterImageSizeUsed - iSizeImmunityParameter - 1; i++)
					{
						bChecksum = (byte)(bChecksum ^ aReadData[i]);
						bStoredChecksum = aReadData[i + 1];
					}
					byte bTailChecksum = 0;
					byte bStoredTailChecksum = 0;
					// The tail block is checked only when it was detected. With no tail, bTailChecksum and bStoredTailChecksum
					// both stay 0 and this check passes.
					if (iSizeImmunityParameter > 0)
					{
						for (int j = 0; j < iSizeImmunityParameter - 1; j++)
						{
							bTailChecksum = (byte)(bTailChecksum ^ aReadData[parameterImageSizeUsed - iSizeImmunityParameter + j]);
						}
						bStoredTailChecksum = aReadData[parameterImageSizeUsed - 1];
					}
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

		public static int GetParameterImageSizeUsed(byte[] aReadData)
		{
			int iSizeImmunityParameter = 0;
			return PaddleGD32_UART.GetParameterImageSizeUsed(aReadData, ref iSizeImmunityParameter);
		}

		/// <summary>
		/// Walks the header from offset 2. Example: block count 1 with entry count 2 adds 2+8,
		/// giving 12, and the trailing 6 bytes give 18. If the buffer holds at least 26 bytes and
		/// bytes 18..24 XOR to byte 25, the size becomes 26 and the tail size 8.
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
				// A block or entry count larger than the data causes an out-of-range index, which
				// lands here and yields -1.
				iSizeUsed = -1;
			}
			// The oversize check applies only to a positive walked size, so -1 is returned as is.
			if (iSizeUsed > C_OVERALL_PARAMETER_IMAGE_SIZE)
			{
				return -2;
			}
			return iSizeUsed;
		}
	}
}
