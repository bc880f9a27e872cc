/*
 * Models a handset that is addressed with the OTHER control type ID for alive checks, version
 * reads and simple versions. Its own alive check first initialises the port. It then shortens the
 * read timeout and retry counts, sends a fixed probe and compares the reply with a stored answer
 * before putting the saved settings back. Entering the bootloader sends an HSCOV-specific command
 * and accepts either the HSCOV answer or the general answer. After a good answer it pauses before
 * returning.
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
	public class HSCOV : UnknownDORTERIOControlUnit
	{
		internal const string C_CONTROLBOX_IDENTIFIER = "HSC-OV";

		internal const GarroVik.Communication.Base.DataTypes.EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.HSCOV;

		internal const GarroVik.Communication.Base.DataTypes.EDeviceClasses C_DEVICECLASS_TYPE = GarroVik.Communication.Base.DataTypes.EDeviceClasses.DORTERIOHandsetDevices;

		private byte[] CMD_SIMULATED_ISALIVE = new byte[3]
		{
			147,
			39,
			0
		};

		private byte[] CMD_ANSWER_SIMULATED_ISALIVE = new byte[2]
		{
			151,
			178
		};

		/// <summary>
		/// Set once in the constructor; ReadSimulatedIsAlive uses it both as the number of bytes to
		/// read and as the count the reply must reach.
		/// </summary>
		private int CMD_ANSWER_SIMULATED_ISALIVE_LENGTH;

		public HSCOV(IPortWrapper oSerialInterfaceInstance)
			: base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
		{
			// The reply length is taken from the low four bits of the stored answer's first byte,
			// so changing that byte changes how many bytes the probe reads and requires.
			CMD_ANSWER_SIMULATED_ISALIVE_LENGTH = (CMD_ANSWER_SIMULATED_ISALIVE[0] & 0xF);
		}

		public override EBootloaderClasses SupportedBootloader => HSCOV.SupportedBootloaderStatic;

		public static EBootloaderClasses SupportedBootloaderStatic => EBootloaderClasses.LD__R8C_STM32_FM4_STM8;

		internal override bool SupportIdentifyCommand => false;

		public override bool IsAlive()
		{
			return IsAlive(UnknownDORTERIOControlUnit.EControlTypeID.OTHER);
		}

		public override SCommunicationError GetVersion(out GarroVik.Communication.Base.CB.DataTypes.StructVersionInfo SVersionInfo)
		{
			return GetVersion(UnknownDORTERIOControlUnit.EControlTypeID.OTHER, out SVersionInfo);
		}

		internal string GetVersionSimple()
		{
			return GetVersionSimple(UnknownDORTERIOControlUnit.EControlTypeID.OTHER);
		}

		/// <summary>
		/// Any type ID other than OTHER returns false without touching the port. A failure to
		/// initialise the port or to set the timeout also returns false at once.
		/// </summary>
		protected virtual bool IsAlive(UnknownDORTERIOControlUnit.EControlTypeID oControlyTypeID, bool bCheck2DigitsVersion = false)
		{
			bool bAlive = false;
			if (oControlyTypeID != UnknownDORTERIOControlUnit.EControlTypeID.OTHER)
			{
				return false;
			}
			try
			{
				InitSerialInterface();
			}
			catch (Exception)
			{
				return false;
			}
			// The current timeout and retry counts are saved here and written back after the
			// probe, so later transfers run with the usual settings.
			int readTimeout = ReadTimeout;
			int transferRetriesRawPacket = TransferRetriesRawPacket;
			int transferRetriesData = TransferRetriesData;
			try
			{
				ReadTimeout = TIMEOUT_CONNECTION_CHECK;
			}
			catch (Exception)
			{
				return false;
			}
			TransferRetriesRawPacket = 2;
			TransferRetriesData = 0;
			bAlive = ReadSimulatedIsAlive();
			try
			{
				ReadTimeout = readTimeout;
			}
			catch (Exception)
			{
				return false;
			}
			TransferRetriesRawPacket = transferRetriesRawPacket;
			TransferRetriesData = transferRetriesData;
			return bAlive;
		}

		/// <summary>
		/// Returns true only when the transfer succeeds, the byte count equals the expected reply
		/// length and each byte of the stored answer matches the received byte at the same
		/// position. A wrong count builds an error object, but the method still returns false.
		/// </summary>
		private bool ReadSimulatedIsAlive()
		{
			SCommunicationError sCommunicationError = new SCommunicationError();
			byte[] bData = CMD_SIMULATED_ISALIVE;
			byte[] aValueReceived = new byte[CMD_ANSWER_SIMULATED_ISALIVE_LENGTH];
			if (InitSerialInterfaceInternal().IsError)
			{
				return false;
			}
			sCommunicationError = TransferData(bData, bData.Length, out aValueReceived, CMD_ANSWER_SIMULATED_ISALIVE_LENGTH, true);
			if (!sCommunicationError.IsError)
			{
				if (sCommunicationError.AffectedDataBytesOrElements != CMD_ANSWER_SIMULATED_ISALIVE_LENGTH)
				{
					sCommunicationError = new SCommunicationError(ECommunicationError.ERROR_DATA_INVALID_RESPONSE, new SCommunicationError.SErrorSpecifier<byte[]>(aValueReceived));
				}
				else
				{
					for (int i = 0; i < CMD_ANSWER_SIMULATED_ISALIVE.Length; i++)
					{
						if (aValueReceived[i] != CMD_ANSWER_SIMULATED_ISALIVE[i])
						{
							return false;
						}
					}
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Sends the HSCOV enter-bootloader command. A transfer error is returned unchanged, and a
		/// wrong byte count becomes ERROR_DATA_INVALID_RESPONSE. A reply that matches neither known
		/// answer becomes ERROR_DATA_RESPONSE carrying the received bytes.
		/// </summary>
		public override SCommunicationError EnterBootloader()
		{
			SCommunicationError sCommunicationError = new SCommunicationError();
			byte[] bData = new byte[CMD_ENTER_BOOTLOADER_HSCOV_LENGTH];
			byte[] aValueReceived = new byte[CMD_ANSWER_ENTER_BOOTLOADER_LENGTH];
			bData = CMD_ENTER_BOOTLOADER_HSCOV;
			sCommunicationError = TransferData(bData, CMD_ENTER_BOOTLOADER_HSCOV_LENGTH, out aValueReceived, CMD_ANSWER_ENTER_BOOTLOADER_LENGTH, true);
			if (!sCommunicationError.IsError)
			{
				if (sCommunicationError.AffectedDataBytesOrElements != CMD_ANSWER_ENTER_BOOTLOADER_LENGTH)
				{
					sCommunicationError = new SCommunicationError(ECommunicationError.ERROR_DATA_INVALID_RESPONSE, new SCommunicationError.SErrorSpecifier<byte[]>(aValueReceived));
				}
				else
				{
					bool bAnswerOK = true;
					for (int i = 0; i < CMD_ANSWER_ENTER_BOOTLOADER_LENGTH; i++)
					{
						if (aValueReceived[i] != CMD_ANSWER_ENTER_BOOTLOADER_HSCOV[i])
						{
							bAnswerOK = false;
						}
					}
					// The general answer is tried only after the HSCOV answer failed; bAnswerOK is
					// reset so it reflects just this second comparison.
					if (!bAnswerOK)
					{
						bAnswerOK = true;
						for (int j = 0; j < CMD_ANSWER_ENTER_BOOTLOADER_LENGTH; j++)
						{
							if (aValueReceived[j] != CMD_ANSWER_ENTER_BOOTLOADER[j])
							{
								bAnswerOK = false;
							}
						}
					}
					if (bAnswerOK)
					{
						// On a good answer the call blocks for 1025 ms before returning the
						// no-error result.
						Thread.Sleep(1025);
					}
					else
					{
						sCommunicationError = new SCommunicationError(ECommunicationError.ERROR_DATA_RESPONSE, new SCommunicationError.SErrorSpecifier<byte[]>(aValueReceived));
					}
				}
			}
			return sCommunicationError;
		}
	}
}
