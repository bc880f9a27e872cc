/*
 * Reads a second-revision application header out of a flash image byte array and fills the
 * inherited header properties with firmware identity, versions, build stamp, hardware counts and a
 * list of supported products. parseAppHeaderInfo starts at AppHeaderByteArrayAddress and follows
 * the pointers stored there into further blocks of FlashImageData. It turns every stored target
 * address into an array index with the AddressOffset and StartAddressModulo of the shared
 * FlashAppHeaderInfoParser. getProductTypeInfoTableEntry decodes one product table entry for it.
 * ToString only reads the stored properties back, so it reflects the last parse.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Utilities;
using GarroVik.FlashTool.DataTypes;


namespace GarroVik.FlashTool.AppHeader
{
	[EditorBrowsableAttribute(EditorBrowsableState.Always)]
	public class AppInfoHeaderRev2 : AppInfoHeaderAbstract
	{
		#region constants
		/// <summary>
		/// Bit widths of the three fields packed into the two product info bytes: 4 + 8 + 4 = 16
		/// bits, matching the 2-byte length below.
		/// </summary>
		private const Int32 C_PRODUCTLINE_BITLENGTH = 4;
		private const Int32 C_FIRMWARETYPE_BITLENGTH = 8;
		private const Int32 C_BUILDTYPE_BITLENGTH	= 4;
		private const Int32 C_PRODUCTLINE_FIRMWARETYPE_BUILDTYPE_LENGTH = 2;

		/// <summary>
		/// Widths of the fields sharing the single flags byte: 2 + 1 + 1 + 4 = 8 bits.
		/// </summary>
		private const Int32 C_PARAMRUNTIMELOCATION_BITLENGTH = 2;
		private const Int32 C_EXTERNALOSCILLATORUSED_BITLENGTH = 1;
		private const Int32 C_DEFAULTPARMETERSINCLUDED_BITLENGTH = 1;
		private const Int32 C_MEMOPOSITIONS_BITLENGTH = 4;
		private const Int32 C_PARAMRUNTIMELOCATION_EXTOSCILLATORUSED_DEFAULTPARAMETERSINCL_MEMOPOSITIONS_LENGTH = 1;
		
		/// <summary>
		/// Channel and group counts each take four bits of a shared byte, so every count ranges
		/// from 0 to 15.
		/// </summary>
		private const Int32 C_NUMMFCHANNELS_BITLENGTH = 4;
		private const Int32 C_NUMPWMCHANNELS_BITLENGTH = 4;
		private const Int32 C_NUMMFCHANNELS_NUMPWMCHANNELS_LENGTH = 1;

		private const Int32 C_NUMMFGROUPS_BITLENGTH = 4;
		private const Int32 C_NUMPWMGROUPS_BITLENGTH = 4;
		private const Int32 C_NUMMFGROUPS_NUMPWMGROUPS_LENGTH = 1;
		
		private const Int32 C_PRODUCTTYPE_BITLENGTH = 12;
		private const Int32 C_MAXKNOWNHWREVISION_LENGTH = 1;
		#endregion constants

		#region constructors
		/// <summary>
		/// Both constructors only hand their arguments to AppInfoHeaderAbstract; this class reads
		/// no header bytes until parseAppHeaderInfo is called.
		/// </summary>
		public AppInfoHeaderRev2 (ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, EEndian oEndianess)
			: base (ref oFlashAppHeaderInfoParser, oEndianess)
		{
		}

		public AppInfoHeaderRev2 (ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, ETargetPlatformType oTargetPlatform, EEndian oEndianess)
			: base (ref oFlashAppHeaderInfoParser, oTargetPlatform, oEndianess)
		{
		}
		#endregion constructors

		#region properties
		/// <summary>
		/// The AppHeader ID of the AppInfoHeaderAbstract derived Class
		/// </summary>
		public override EAPPINFO_ID AppInfoID
		{
			get
			{
				return EAPPINFO_ID.Rev2;
			}
		}
		#endregion properties


		#region public functions
		/// <summary>
		/// This function will read the 
		/// </summary>
		/// <returns></returns>
		public override Boolean parseAppHeaderInfo()
		{
			Boolean bParsingResult = true;

			// Any exception while reading, such as an out-of-range copy from FlashImageData, lands
			// in the catch and makes the method return false; properties assigned before the
			// failure keep their new values.
			try
			{

				Int32 iDeviceNamePointer = 0;
				Int32 iNumProdInTable = 0;

				// Create a Boolean from the Endian for easier use
				Boolean bBigEndian = Endian == EEndian.BigEndian;

				// Get pointer to MCU Core Freq. and Product Type Info
				Int32 iMCUCoreFreqAndProdInfoPointer = AppHeaderByteArrayAddress + MagicNumberLength + 1;
				// The first field after the magic number and one further byte is the
				// PointerLength-wide address of the block holding core frequency, product info,
				// MCU model and the build date pointer; iOSVersionAdr points there despite its
				// name.
				Int32 iOSVersionAdr = Tools.ConvertByteArray2Int(FlashImageData, iMCUCoreFreqAndProdInfoPointer, PointerLength, bBigEndian, false);
				#region if default Appheader detected the MCU Core freqquency (and OS version) is not mapped into internal Flash. Map it here...
				// Rebase the target address to a FlashImageData index: subtract AddressOffset,
				// then wrap by StartAddressModulo; e.g. offset 0x1000, modulo 0x8000 and a stored
				// 0x1200 give 0x200. The C# remainder keeps the sign, so an address below the
				// offset gives a negative index. Every pointer in this class goes through this
				// step before use.
				iOSVersionAdr =(iOSVersionAdr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;
				#endregion
				Int32 iVersionAdr = Tools.ConvertByteArray2Int(FlashImageData, iMCUCoreFreqAndProdInfoPointer + PointerLength, PointerLength, bBigEndian, false);
				iVersionAdr = (iVersionAdr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

				//Store Device Name Pointer
				iDeviceNamePointer = Tools.ConvertByteArray2Int(FlashImageData, AppHeaderByteArrayAddress + MagicNumberLength + 1 + PointerLength * 2, PointerLength, bBigEndian, false);
				iDeviceNamePointer = (iDeviceNamePointer - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

				// Get Number of Supported Products 
				iNumProdInTable = Tools.ConvertByteArray2Int(FlashImageData, AppHeaderByteArrayAddress + MagicNumberLength + 1 + PointerLength * 3, 1, bBigEndian, false);
				// The product count is one byte after the three header pointers, so the table
				// holds at most 255 entries; the table pointer follows that byte directly.
				Int32 iSupportedProductsArrayPointer = Tools.ConvertByteArray2Int(FlashImageData, AppHeaderByteArrayAddress + MagicNumberLength + 1 + PointerLength * 3 + 1, PointerLength, bBigEndian, false);
				#region if default Appheader detected the MCU Core freqquency (and OS version) is not mapped into internal Flash. Map it here...
				iSupportedProductsArrayPointer =(iSupportedProductsArrayPointer - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;
				#endregion

				// Get MCU Core Freq.
				MCUCoreFrequency = Tools.ConvertByteArray2Int(FlashImageData, iOSVersionAdr, 4, bBigEndian, false);

				// Get Product Line, FirmwareType, BuildType
				Byte[] bProdInfo = new Byte[C_PRODUCTLINE_FIRMWARETYPE_BUILDTYPE_LENGTH];
				// The info block holds 4 bytes core frequency, 2 bytes product info, 2 bytes MCU
				// model, a PointerLength build date pointer, then one byte each for flags, channel
				// counts and group counts; the offsets below step through it in that order.
				Array.Copy(FlashImageData, iOSVersionAdr + 4, bProdInfo, 0, bProdInfo.Length);

				// Read as a 16-bit word, the product info holds BuildType in bits 15-12,
				// FirmwareType in bits 11-4 and ProductLine in bits 3-0; the branch only picks
				// which byte is high. Word 0x2A53 gives BuildType 2, FirmwareType 0xA5 and
				// ProductLine 3, stored either as 2A 53 or as 53 2A.
				if (bBigEndian)
				{
					ProductLine = (EProductLine)(bProdInfo[1] & 0x0F);
					BuildType = (EBuildType)((bProdInfo[0] & 0xF0) >> 4);
					FirmwareType = (EFWPlatformType)(((bProdInfo[0] & 0x0F) << 4) + ((bProdInfo[1] & 0xF0) >> 4));
				}
				else
				{
					ProductLine = (EProductLine)(bProdInfo[0] & 0x0F);
					BuildType = (EBuildType)((bProdInfo[1] & 0xF0) >> 4);
					FirmwareType = (EFWPlatformType)(((bProdInfo[1] & 0x0F) << 4) + ((bProdInfo[0] & 0xF0) >> 4));
				}

				// Get MCU Model
				MCUModel = (EMCUModel)Tools.ConvertByteArray2Int(FlashImageData, iOSVersionAdr + 4 + 2, 2, bBigEndian, false);

				// Get Build Date & Time
				Int32 iBuildDateAddr = 0;
				Int32 iBuildTimeAddr = 0;

				// The pointer after the MCU model leads to two consecutive PointerLength-wide
				// pointers, the first to the build date, the second to the build time.
				iBuildDateAddr = Tools.ConvertByteArray2Int(FlashImageData, iOSVersionAdr + 4 + 2 + 2, PointerLength, bBigEndian, false);
				#region if default Appheader detected the Build date (and OS version, Build Time) are not mapped into internal Flash. Map it here...
				iBuildDateAddr = (iBuildDateAddr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;
				#endregion
				// The date pointer is held in iDecommPointer because iBuildDateAddr is still
				// needed as the base for reading the time pointer; it is replaced by the rebased
				// date address only afterwards, and swapping the order would read the time pointer
				// from the wrong place.
				Int32 iDecommPointer = Tools.ConvertByteArray2Int(FlashImageData, iBuildDateAddr, PointerLength, bBigEndian, false);

				iBuildTimeAddr = Tools.ConvertByteArray2Int(FlashImageData, iBuildDateAddr + PointerLength, PointerLength, bBigEndian, false);
				#region if default Appheader detected the Build date (and OS version, Build Time) are not mapped into internal Flash. Map it here...
				iBuildTimeAddr = (iBuildTimeAddr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;
				#endregion

				iBuildDateAddr = (iDecommPointer - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

				BuildDateString = getBuildDate(iBuildDateAddr);
				BuildTimeString = getBuildTime(iBuildTimeAddr);

				// Get Parameter Runtime Location Flags 
				Byte[] bParamStorageLocHeaderFlags = new Byte[C_PARAMRUNTIMELOCATION_EXTOSCILLATORUSED_DEFAULTPARAMETERSINCL_MEMOPOSITIONS_LENGTH];
				Array.Copy(FlashImageData, iOSVersionAdr + 4 + 2 + 2 + PointerLength, bParamStorageLocHeaderFlags, 0, bParamStorageLocHeaderFlags.Length);

				#region bit mask for ParameterRuntimeLocation
				// maskBinary gets start/length pairs (0,2), (2,1), (3,1) and (4,4), which tile the
				// flags byte without overlap; Convert.ToBoolean turns any nonzero one-bit result
				// into true.
				ParameterRuntimeLocation = (EParameterRuntimeLocation)Tools.maskBinary(bParamStorageLocHeaderFlags[0], 0, C_PARAMRUNTIMELOCATION_BITLENGTH);
				#endregion

				#region bit mask for ExternalOscillatorUsed
				ExternalOscillatorUsed = Convert.ToBoolean(Tools.maskBinary(bParamStorageLocHeaderFlags[0], 2, C_EXTERNALOSCILLATORUSED_BITLENGTH));
				#endregion 

				#region bit mask for DefaultParameterSetIncluded
				DefaultParameterSetIncluded = Convert.ToBoolean(Tools.maskBinary(bParamStorageLocHeaderFlags[0], 3, C_DEFAULTPARMETERSINCLUDED_BITLENGTH));
				#endregion bit mask for DefaultParameterSetIncluded

				#region bit mask for NumberMemoPositions
				NumberMemoPositions = Tools.maskBinary(bParamStorageLocHeaderFlags[0], 4, C_MEMOPOSITIONS_BITLENGTH);
				#endregion bit mask for NumberMemoPositions


				// Get number of MF, PWM Channels 
				Byte[] bNumMFNumPWMChannels = new Byte[C_NUMMFCHANNELS_NUMPWMCHANNELS_LENGTH];
				Array.Copy(FlashImageData, iOSVersionAdr + 4 + 2 + 2 + PointerLength + 1, bNumMFNumPWMChannels, 0, bNumMFNumPWMChannels.Length);

				#region bit mask for NumberMFChannels
				// In this header the upper nibble counts MF channels and the lower nibble PWM
				// channels, so 0x32 gives 3 MF and 2 PWM; groups below use the same split.
				NumberMFChannels = Tools.maskBinary(bNumMFNumPWMChannels[0], 4, C_NUMMFCHANNELS_BITLENGTH);
				#endregion 

				#region bit mask for NumberPWMChannels				 
				NumberPWMChannels = Tools.maskBinary(bNumMFNumPWMChannels[0], 0, C_NUMPWMCHANNELS_BITLENGTH);
				#endregion


				// Get number of MF, PWM Groups
				Byte[] bNumMFNumPWMGroups = new Byte[C_NUMMFGROUPS_NUMPWMGROUPS_LENGTH];
				Array.Copy(FlashImageData, iOSVersionAdr + 4 + 2 + 2 + PointerLength + 1 + 1, bNumMFNumPWMGroups, 0, bNumMFNumPWMGroups.Length);

				#region bit mask for NumberMFGroups
				NumberMFGroups = Tools.maskBinary(bNumMFNumPWMGroups[0], 4, C_NUMMFGROUPS_BITLENGTH);            
				#endregion 

				#region bit mask for NumberPWMGroups				               
				NumberPWMGroups = Tools.maskBinary(bNumMFNumPWMGroups[0], 0, C_NUMPWMGROUPS_BITLENGTH);
				#endregion


				String strTempString = "";
				// Version entries sit 4 bytes apart in the order App, Config, OS, Diag; only the
				// Diag read passes true as the last argument.
				AppVersion = getVersion(iVersionAdr, bBigEndian, ref strTempString, false);



				//Get Config Version
				strTempString = "";
				ConfigVersion = getVersion(iVersionAdr + 4, bBigEndian, ref strTempString, false);

				//Get OS Version
				strTempString = "";
				OSVersion = getVersion(iVersionAdr + 4 + 4, bBigEndian, ref strTempString, false);

				//Get Diag Version
				strTempString = "";
				DiagVersion = getVersion(iVersionAdr + 4 + 4 + 4, bBigEndian, ref strTempString, true);


				// Get Device Name
				DeviceOrFirmwareName = getName(iDeviceNamePointer, 32);


                
				// A new list replaces any table from an earlier parse, so parsing again does not
				// append duplicates.
				SupportedProductInfoList = new List<clsProductInfoTableEntry>();

				// An entry is 2 bytes product type, a PointerLength name pointer and a 1-byte max
				// HW revision; with PointerLength 4 that is 7 bytes, so entry 2 starts 14 bytes
				// after the rebased table pointer. A count of zero leaves the list empty.
				Int32 iTableEntryLength = 2 + C_MAXKNOWNHWREVISION_LENGTH + PointerLength/*ProductName*/;
				for (Int32 x = 0; x < iNumProdInTable; x++)
				{
					Int32 iActualTableEntryPointer = iSupportedProductsArrayPointer + (x * iTableEntryLength);

					SupportedProductInfoList.Add(getProductTypeInfoTableEntry(iActualTableEntryPointer));
				}

				bParsingResult = true;
			}
			catch (Exception ex)
			{
				bParsingResult = false;
			}

			return bParsingResult;
		}

		/// <summary>
		/// Decodes one entry at an index already rebased by the caller; its multi-byte fields are
		/// read little-endian whatever Endian holds.
		/// </summary>
		private clsProductInfoTableEntry getProductTypeInfoTableEntry(Int32 intActualTableEntryPointer)
		{
			clsProductInfoTableEntry rtTableEntry = new clsProductInfoTableEntry();

			// The product name pointer is rebased into the image like the header pointers.
			Int32 iProdNamePtr = Tools.ConvertByteArray2Int(FlashImageData, intActualTableEntryPointer + 2, PointerLength, false, false);
			iProdNamePtr = (iProdNamePtr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

			// Product type is 12 bits: the first byte gives the low 8 bits and the low nibble of
			// the second byte the high 4, so bytes 34 F2 give 0x234.
			rtTableEntry.ProductType = (EProductType)(((FlashImageData[intActualTableEntryPointer + 1] & 0x0F) << 8) + FlashImageData[intActualTableEntryPointer]);
			rtTableEntry.ProductName = getName(iProdNamePtr, 32);
			rtTableEntry.MaxKnownHWRev = Tools.ConvertByteArray2Int(FlashImageData, intActualTableEntryPointer + 2 + PointerLength, C_MAXKNOWNHWREVISION_LENGTH, false, false);

			return rtTableEntry;
		}



		/// <summary>
		/// Overrides the standard "ToString() function to print out all of the gathered Flash Application Header info"
		/// </summary>
		/// <returns>String</returns>
		public override String ToString()
		{
			StringBuilder oSb = new StringBuilder();
			String rtString;

			try
			{
				// Values this class never assigns, such as MCUType, MCUGroup and the motor counts,
				// are printed as the inherited properties hold them.
				oSb.AppendLine("AppHeader:\t\t" + AppInfoID.ToString());
				oSb.AppendLine("Device:\t\t\t" + DeviceOrFirmwareName);
				oSb.AppendLine("ProductLine:\t\t" + ProductLine.ToString());
				oSb.AppendLine("FirmwareType:\t\t" + FirmwareType.ToString());
				oSb.AppendLine("BuildType:\t\t" + BuildType.ToString());
				oSb.AppendLine("");
				oSb.AppendLine("AppVersion:\t\t" + AppVersion3String);
				oSb.AppendLine("ConfigVersion:\t\t" + ConfigVersionString);
				oSb.AppendLine("OSVersion:\t\t" + OSVersionString);
				oSb.AppendLine("DiagVersion:\t\t" + DiagVersionString);
				oSb.AppendLine("");
				oSb.AppendLine("Build date:\t\t" + BuildDateString);
				oSb.AppendLine("Build time:\t\t" + BuildTimeString);
				oSb.AppendLine("");
				oSb.AppendLine("Param. Runtime Loc.:\t" + ParameterRuntimeLocation.ToString());
				oSb.AppendLine("Ext. Oscillator:\t\t" + ExternalOscillatorUsed.ToString());
				oSb.AppendLine("Default PS incl.:\t\t" + DefaultParameterSetIncluded.ToString());
				oSb.AppendLine("");
				oSb.AppendLine("MCUType:\t\t" + MCUType.ToString());
				oSb.AppendLine("MCUGroup:\t\t" + MCUGroup.ToString());
				oSb.AppendLine("MCUModel:\t\t" + MCUModel.ToString());
				oSb.AppendLine("MCUCoreFrequ.:\t\t" + MCUCoreFrequency.ToString());
				oSb.AppendLine("");
				oSb.AppendLine("MotorChannels:\t\t" + NumberMotorChannels.ToString());
				oSb.AppendLine("PWMChannels:\t\t" + NumberPWMChannels.ToString());
				oSb.AppendLine("MFChannels:\t\t" + NumberMFChannels.ToString());
				oSb.AppendLine("MotorGroups:\t\t" + NumberMotorGroups.ToString());
				oSb.AppendLine("PWMGroups:\t\t" + NumberPWMGroups.ToString());
				oSb.AppendLine("MFGroups:\t\t" + NumberMFGroups.ToString());
				oSb.AppendLine("MemoPositions:\t\t" + NumberMemoPositions.ToString());
				oSb.AppendLine("");
				oSb.AppendLine("Supported Products:");
				// A null SupportedProductInfoList makes the foreach throw; the catch logs at
				// CRITICAL and adds a fallback line, and the partial report is still logged and
				// returned.
				foreach (clsProductInfoTableEntry bla in SupportedProductInfoList)
				{
					oSb.AppendLine(bla.ProductName.ToString() + "/" + bla.ProductType.ToString() + "   HW up to Rev. " + bla.MaxKnownHWRev.ToString());
				}
			}
			catch (Exception ex)
			{
				ShowAndLogDebugMessage("", EDebugLevel.CRITICAL, ex);
				oSb.AppendLine("No further info available!");
			}

			rtString = oSb.ToString();
			ShowAndLogDebugMessage(rtString);
			return rtString;
		}
		#endregion functions
	}
}
