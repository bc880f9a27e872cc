/*
 * Reads a third-revision application header from a flash image byte array into the inherited
 * header properties. The public parseAppHeaderInfo refuses an unknown byte order and hands over to
 * a protected overload, which derived headers call with their own flags. That overload reads the
 * MCU model, picks a pointer width and an extra shift from MCUType, then follows the version block
 * pointer through a chain of fixed offsets holding versions, core frequency, product info, flags,
 * counts and the pointers to device name, build stamp and product table. Every target address
 * becomes an array index through the shared parser's AddressOffset and StartAddressModulo.
 * ToString formats the stored properties into a logged report.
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
	public class AppInfoHeaderRev3 : AppInfoHeaderAbstract
	{   

		private DateTime _parseAppHeaderInfo_oWarningMessageDateTime = DateTime.MinValue;	// Used to determine if warning has to be repeated

		#region constants
		/// <summary>
		/// Field widths of the packed bytes decoded below: 4 + 8 + 4 bits in the two product info
		/// bytes, 2 + 1 + 1 + 4 bits in the flags byte, and two 4-bit counts in each channel and
		/// group byte.
		/// </summary>
		protected const Int32 C_PRODUCTLINE_BITLENGTH = 4;
		protected const Int32 C_FIRMWARETYPE_BITLENGTH = 8;
		protected const Int32 C_BUILDTYPE_BITLENGTH = 4;
		protected const Int32 C_PRODUCTLINE_FIRMWARETYPE_BUILDTYPE_LENGTH = 2;

		protected const Int32 C_PARAMRUNTIMELOCATION_BITLENGTH = 2;
		protected const Int32 C_EXTERNALOSCILLATORUSED_BITLENGTH = 1;
		protected const Int32 C_DEFAULTPARMETERSINCLUDED_BITLENGTH = 1;
		protected const Int32 C_MEMOPOSITIONS_BITLENGTH = 4;
		protected const Int32 C_PARAMRUNTIMELOCATION_EXTOSCILLATORUSED_DEFAULTPARAMETERSINCL_MEMOPOSITIONS_LENGTH = 1;

		protected const Int32 C_NUMMFCHANNELS_BITLENGTH = 4;
		protected const Int32 C_NUMPWMCHANNELS_BITLENGTH = 4;
		protected const Int32 C_NUMMFCHANNELS_NUMPWMCHANNELS_LENGTH = 1;

		protected const Int32 C_NUMMFGROUPS_BITLENGTH = 4;
		protected const Int32 C_NUMPWMGROUPS_BITLENGTH = 4;
		protected const Int32 C_NUMMFGROUPS_NUMPWMGROUPS_LENGTH = 1;

		protected const Int32 C_PRODUCTTYPE_BITLENGTH = 12;
		/// <summary>
		/// One byte each for the minimum and the maximum HW revision in a product table entry.
		/// </summary>
		protected const Int32 C_MINMAXKNOWNHWREVISION_LENGTH = 1;
		#endregion constants

		#region constructors
		/// <summary>
		/// Both constructors only forward their arguments to AppInfoHeaderAbstract; no header bytes
		/// are read here.
		/// </summary>
		public AppInfoHeaderRev3(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, EEndian oEndianess)
			: base(ref oFlashAppHeaderInfoParser, oEndianess)
		{
		}

		public AppInfoHeaderRev3(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, ETargetPlatformType oTargetPlatform, EEndian oEndianess)
			: base(ref oFlashAppHeaderInfoParser, oTargetPlatform, oEndianess)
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
				return EAPPINFO_ID.Rev3;
			}
		}
		#endregion properties


		#region public functions
		/// <summary>
		/// This function will read the 
		/// </summary>
		/// <returns>True if parsing was successful</returns>
		public override Boolean parseAppHeaderInfo()
		{
			#region check Endian...
			// With UnknownEndian the method returns false before touching the image or any
			// property.
			Boolean bBigEndian = Endian == EEndian.BigEndian;

			// Endian must be defined for async FW...
			if (Endian == EEndian.UnknownEndian)
			{
				return false;
			}
			#endregion

			return parseAppHeaderInfo(bBigEndian, false);
		}

		/// <summary>
		/// bMCUModelEndianIndependend set to true reads the MCU model as big-endian bytes
		/// regardless of bBigEndian; all other multi-byte reads follow bBigEndian. Returns false
		/// for an unlisted MCU family or on any exception, leaving properties set so far in place.
		/// </summary>
		protected virtual Boolean parseAppHeaderInfo(Boolean bBigEndian, Boolean bMCUModelEndianIndependend)
		{
			Boolean bParsingResult = true;

			try
			{
				Int32 iPosShft = 0;
				Int32 iMCUDetectWordShft = 0;
				Int32 iNumProdInTable = 0;

				// Get MCU Model
				if (bMCUModelEndianIndependend)
				{
					// The first byte is taken as the high byte, so bytes 12 34 give 0x1234 on
					// either byte order.
					MCUModel = (EMCUModel)((FlashImageData[AppHeaderByteArrayAddress + MagicNumberLength + 1] << 8) + FlashImageData[(AppHeaderByteArrayAddress + MagicNumberLength + 1) + 1]);
				}
				else
				{
					MCUModel = (EMCUModel)Tools.ConvertByteArray2Int(FlashImageData, AppHeaderByteArrayAddress + MagicNumberLength + 1, 2, bBigEndian, false);
				}

				// Per family, iMCUDetectWordShft is the byte width of every pointer in the header
				// and product table (2 or 4), and iPosShft the extra bytes skipped before the
				// device name pointer. UNKNOWN and any family not listed end the parse with false,
				// with only MCUModel already changed.
				switch (MCUType)
				{
					case EMCUFamilyType.RENESAS_R8C_TINY:	// Tiny
						iMCUDetectWordShft = 2;
						iPosShft = 0;
						break;
					case EMCUFamilyType.STM32F10X:
					case EMCUFamilyType.STM32G070:
						iMCUDetectWordShft = 4;
						iPosShft = 3;
						break;
					case EMCUFamilyType.STM8:
						iMCUDetectWordShft = 2;
						iPosShft = 0;
						break;
					case EMCUFamilyType.SPANSION_CYPRESS_FM4:
						iMCUDetectWordShft = 4;
						iPosShft = 3;
						break;
					case EMCUFamilyType.SPANSION_CYPRESS_FM3:
						iMCUDetectWordShft = 4;
						iPosShft = 3;
						break;
					case EMCUFamilyType.RENESAS_RL78:
						iMCUDetectWordShft = 2;
						iPosShft = 1;
						break;
					default:
					case EMCUFamilyType.UNKNOWN:
						return false;
				}


				// Get number of Supported Products & Pointer to Product Info Table
				iNumProdInTable = Tools.ConvertByteArray2Int(FlashImageData, AppHeaderByteArrayAddress + MagicNumberLength + 1 + 2, 1, bBigEndian, false);

				Int32 iVersionAddr = 0;
				iVersionAddr = Tools.ConvertByteArray2Int(FlashImageData, AppHeaderByteArrayAddress + MagicNumberLength + 1 + 2 + 1, iMCUDetectWordShft, bBigEndian, false);
				#region if default Appheader detected the Build date (and OS version, Build Time) are not mapped into internal Flash. Map it here...
				// Rebase the target address to a FlashImageData index: subtract AddressOffset,
				// then wrap by StartAddressModulo; e.g. offset 0x1000, modulo 0x8000 and a stored
				// 0x1200 give 0x200. An address below the offset gives a negative index, as the C#
				// remainder keeps the sign.
				iVersionAddr = (iVersionAddr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;
				#endregion

				//Get AppProg Version
				String strTempString = "";
				// Version block from iVersionAddr: App 4 bytes at +0, patch level 2 bytes at +4,
				// Diag at +6, OS 4 bytes at +8, Config 4 bytes at +12, CAS at +16, DORTERIO at
				// +18; the Diag, CAS and DORTERIO reads pass true as the last getVersion argument.
				AppVersion = getVersion(iVersionAddr, bBigEndian, ref strTempString, false);
				AppVersionSecretPatchLevel = Tools.ConvertByteArray2Int(FlashImageData, iVersionAddr + 4, 2, bBigEndian, false);

				//Get Diag Version
				strTempString = "";
				DiagVersion = getVersion(iVersionAddr + 4 + 2, bBigEndian, ref strTempString, true);

				//Get OS Version
				strTempString = "";
				OSVersion = getVersion(iVersionAddr + 4 + 2 + 2, bBigEndian, ref strTempString, false);

				//Get Config Version
				strTempString = "";
				ConfigVersion = getVersion(iVersionAddr + 4 + 2 + 2 + 4, bBigEndian, ref strTempString, false);

				//Get CAS Version
				strTempString = "";
				CASVersion = getVersion(iVersionAddr + 4 + 2 + 2 + 4 + 4, bBigEndian, ref strTempString, true);

				//Get DORTERIOStub Version
				strTempString = "";
				DORTERIOVersion = getVersion(iVersionAddr + 4 + 2 + 2 + 4 + 4 + 2, bBigEndian, ref strTempString, true);

				// Get Pointer to MCU Core Freq. and Product Type Info
				Int32 iMCUCoreFreqPointer = iVersionAddr + 4 + 2 + 2 + 4 + 4 + 2 + 4;
				// The core frequency block starts 22 bytes into the version block (4+2+2+4+4+2+4)
				// and holds 4 bytes frequency, 2 bytes product info at +4, then one byte each for
				// flags at +6, channel counts at +7 and group counts at +8.
				MCUCoreFrequency = Tools.ConvertByteArray2Int(FlashImageData, iMCUCoreFreqPointer, 4, bBigEndian, false);

				// Get Product Line and Row/Basic Project Number
				Byte[] bProdInfo = new Byte[C_PRODUCTLINE_FIRMWARETYPE_BUILDTYPE_LENGTH];
				Array.Copy(FlashImageData, iMCUCoreFreqPointer + 4, bProdInfo, 0, bProdInfo.Length);
				// As a 16-bit word the product info carries BuildType in bits 15-12, FirmwareType
				// in 11-4 and ProductLine in 3-0; the branch only picks which byte is high. Word
				// 0x2A53 yields 2, 0xA5 and 3 whether stored as 2A 53 or 53 2A.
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

				// Get Parameter Runtime Location Flags 
				Byte[] bParamStorageLocHeaderFlags = new Byte[C_PARAMRUNTIMELOCATION_EXTOSCILLATORUSED_DEFAULTPARAMETERSINCL_MEMOPOSITIONS_LENGTH];
				Array.Copy(FlashImageData, iMCUCoreFreqPointer + 4 + 2, bParamStorageLocHeaderFlags, 0, bParamStorageLocHeaderFlags.Length);

				#region bit mask for ParameterRuntimeLocation
				// maskBinary gets start/length pairs (0,2), (2,1), (3,1) and (4,4), which cover
				// the flags byte exactly; Convert.ToBoolean maps any nonzero bit to true.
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
				Byte[] bNumPWMNumMFChannels = new Byte[C_NUMMFCHANNELS_NUMPWMCHANNELS_LENGTH];
				Array.Copy(FlashImageData, iMCUCoreFreqPointer + 4 + 2 + 1, bNumPWMNumMFChannels, 0, bNumPWMNumMFChannels.Length);

				#region bit mask for NumberPWMChannels				 
				// Here PWM takes the upper nibble and MF the lower, for channels and groups alike,
				// so 0x32 gives 3 PWM and 2 MF channels.
				NumberPWMChannels = Tools.maskBinary(bNumPWMNumMFChannels[0], 4, C_NUMPWMCHANNELS_BITLENGTH);
				#endregion

				#region bit mask for NumberMFChannels
				NumberMFChannels = Tools.maskBinary(bNumPWMNumMFChannels[0], 0, C_NUMMFCHANNELS_BITLENGTH);
				#endregion 


				// Get number of MF, PWM Groups 
				Byte[] bNumPWMNumMFGroups = new Byte[C_NUMMFGROUPS_NUMPWMGROUPS_LENGTH];
				Array.Copy(FlashImageData, iMCUCoreFreqPointer + 4 + 2 + 1 + 1, bNumPWMNumMFGroups, 0, bNumPWMNumMFGroups.Length);

				#region bit mask for NumberPWMGroups				               
				NumberPWMGroups = Tools.maskBinary(bNumPWMNumMFGroups[0], 4, C_NUMPWMGROUPS_BITLENGTH);
				#endregion

				#region bit mask for NumberMFGroups
				NumberMFGroups = Tools.maskBinary(bNumPWMNumMFGroups[0], 0, C_NUMMFGROUPS_BITLENGTH);
				#endregion 


				//Get Device/Firmware Name. Use the nSize variable to provide the number of blanks 
				// — the function will ignore the rest of the input string after you terminate the device name string with a null.
				Int32 iDeviceNamePointer = Tools.ConvertByteArray2Int(FlashImageData, iMCUCoreFreqPointer + 4 + 2 + 1 + 2 + iPosShft, iMCUDetectWordShft, bBigEndian, false);
				iDeviceNamePointer =(iDeviceNamePointer - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;
				DeviceOrFirmwareName = getName(iDeviceNamePointer, 32);

				//Get Build Date and Time
				Int32 iBuildDateAddr = 0;
				Int32 iBuildTimeAddr = 0;
				// The date and time pointers are rebased and passed straight to getBuildDate and
				// getBuildTime, with no second pointer to follow.
				iBuildDateAddr = Tools.ConvertByteArray2Int(FlashImageData, iMCUCoreFreqPointer + 4 + 2 + 1 + 2 + iPosShft + iMCUDetectWordShft, iMCUDetectWordShft, bBigEndian, false);
				#region if default Appheader detected the Build date (and OS version, Build Time) are not mapped into internal Flash. Map it here...
				iBuildDateAddr = (iBuildDateAddr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;
				#endregion
				iBuildTimeAddr = Tools.ConvertByteArray2Int(FlashImageData, iMCUCoreFreqPointer + 4 + 2 + 1 + 2 + iPosShft + (iMCUDetectWordShft * 2), iMCUDetectWordShft, bBigEndian, false);
				#region if default Appheader detected the Build date (and OS version, Build Time) are not mapped into internal Flash. Map it here...
				iBuildTimeAddr = (iBuildTimeAddr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;
				#endregion

				BuildDateString = getBuildDate(iBuildDateAddr);
				BuildTimeString = getBuildTime(iBuildTimeAddr);


				Int32 iSupportedProductsArrayPointer = 0;
				// The table pointer stays a raw target address here; getProductTypeInfoTableEntry
				// rebases each entry address, so the entry offset is added before rebasing.
				iSupportedProductsArrayPointer = Tools.ConvertByteArray2Int(FlashImageData, iMCUCoreFreqPointer + 4 + 2 + 1 + 2 + iPosShft + (iMCUDetectWordShft * 3), iMCUDetectWordShft, bBigEndian, false);



				// An entry is 2 bytes product type, 1 byte min and 1 byte max HW revision, then
				// the name pointer; with 4-byte pointers that is 8 bytes, so entry 3 starts 24
				// bytes after the table pointer. A zero count leaves the new list empty.
				Int32 iTableEntryLength = 2 + C_MINMAXKNOWNHWREVISION_LENGTH + C_MINMAXKNOWNHWREVISION_LENGTH + iMCUDetectWordShft/*ProductName*/;
				SupportedProductInfoList = new List<clsProductInfoTableEntry>();
				for (Int32 x = 0; x < iNumProdInTable; x++)
				{
					Int32 iActualTableEntryPointer = iSupportedProductsArrayPointer + (x * iTableEntryLength);

					SupportedProductInfoList.Add(getProductTypeInfoTableEntry(iActualTableEntryPointer, iMCUDetectWordShft, bBigEndian));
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
		/// Decodes one entry from its raw target address; iPointerLength is the pointer width
		/// chosen from the MCU family.
		/// </summary>
		private clsProductInfoTableEntry getProductTypeInfoTableEntry(Int32 iActualTableEntryPointer, Int32 iPointerLength, Boolean bBigEndian)
		{
			clsProductInfoTableEntry rtTableEntry = new clsProductInfoTableEntry();
			
			// For example table address 0x1400, entry length 8 and x = 1 with offset 0x1000 and
			// modulo 0x8000 give index (0x1408 − 0x1000) mod 0x8000 = 0x408.
			iActualTableEntryPointer =(iActualTableEntryPointer - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;
			Int32 iProdNamePtr = Tools.ConvertByteArray2Int(FlashImageData, iActualTableEntryPointer + 2 + 2, iPointerLength, bBigEndian, false);
			iProdNamePtr =(iProdNamePtr - FlashAppHeaderInfoParser.AddressOffset) % FlashAppHeaderInfoParser.StartAddressModulo;

			// Product type is 12 bits from byte 0 (low 8) and the low nibble of byte 1 (high 4),
			// in this fixed order whatever the byte order; bytes 34 F2 give 0x234.
			rtTableEntry.ProductType = (EProductType)(((FlashImageData[iActualTableEntryPointer + 1] & 0x0F) << 8) + FlashImageData[iActualTableEntryPointer]);
			rtTableEntry.MinKnownHWRev = Tools.ConvertByteArray2Int(FlashImageData, iActualTableEntryPointer + 2, C_MINMAXKNOWNHWREVISION_LENGTH, bBigEndian, false);
			rtTableEntry.MaxKnownHWRev = Tools.ConvertByteArray2Int(FlashImageData, iActualTableEntryPointer + 2 + C_MINMAXKNOWNHWREVISION_LENGTH, C_MINMAXKNOWNHWREVISION_LENGTH, bBigEndian, false);
			rtTableEntry.ProductName = getName(iProdNamePtr, 32);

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
				oSb.AppendLine("AppVersion/SecretPatchLvl:\t" + AppVersionWSecretPatchLevelString);
				oSb.AppendLine("ConfigVersion:\t\t" + ConfigVersionString);
				oSb.AppendLine("OSVersion:\t\t" + OSVersionString);
				oSb.AppendLine("DiagVersion:\t\t" + DiagVersionString);
				oSb.AppendLine("CASVersion:\t\t" + CASVersionString);
				oSb.AppendLine("DORTERIOVersion:\t\t" + DORTERIOVersionString);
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
					oSb.AppendLine(bla.ProductName.ToString() + "/" + bla.ProductType.ToString() + "   Supported HW Rev. " + bla.MinKnownHWRev.ToString() + " up to Rev. " + bla.MaxKnownHWRev.ToString());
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
