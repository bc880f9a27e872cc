/*
 * Reads the oldest header layout from the flash image bytes held by AppInfoHeaderAbstract. Right
 * after the magic number and one more byte come three pointers: version info, build info and
 * device name. Each pointer is turned into an image offset by subtracting the parser's
 * AddressOffset and taking the remainder modulo StartAddressModulo. The offsets are then handed to
 * the base helpers to fill DeviceOrFirmwareName, AppVersion and the build date and time. A
 * single-entry product list is built from the device name. ToString reports these fields after a
 * parse.
 */
#pragma warning disable 169
#pragma warning disable 1591
using System;
using System.ComponentModel;
using GarroVik.Communication;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Utilities;
using GarroVik.FlashTool.DataTypes;
using Debug = GarroVik.Communication.Base.DataTypes.Debug;

namespace GarroVik.FlashTool.AppHeader
{
    [EditorBrowsable(EditorBrowsableState.Always)]
	public class AppInfoHeaderRev0 : AppInfoHeaderAbstract
	{
        #region constructors
		public AppInfoHeaderRev0(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, EEndian oEndianess)
			: base(ref oFlashAppHeaderInfoParser, oEndianess)
		{
		}

		public AppInfoHeaderRev0(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, ETargetPlatformType oTargetPlatform, EEndian oEndianess)
			: base(ref oFlashAppHeaderInfoParser, oTargetPlatform, oEndianess)
		{
		}
        #endregion

		#region Properties
		public override EAPPINFO_ID AppInfoID
		{
			get { return EAPPINFO_ID.Rev0; }
		}
		#endregion

		#region Public API
		/// <summary>
		/// Returns false if any step throws. Properties assigned before the failing step keep their
		/// new values, so a failed parse can leave the object partly filled.
		/// </summary>
		public override bool parseAppHeaderInfo()
		{	
			var bParsingResult = true;
			try
			{
				var nAppVersInfo_Addr = 0;
				var nDevNameAddr = 0;
				var nBuildInfoAddr = 0;		
				var nBuildTime = 0;
				// Every multi-byte pointer in the header is decoded with this byte order.
				bool bBigEndianness = (Endian == EEndian.BigEndian);

				//get absolute Version_Info_Pointer address from FlashImage
				nAppVersInfo_Addr = Tools.ConvertByteArray2Int(FlashImageData, this.AppHeaderByteArrayAddress + (MagicNumberLength + 1), PointerLength, bBigEndianness);
				// Maps a target address to an index into FlashImageData. For example, 0x80001234
				// with AddressOffset 0x80000000 and modulo 0x10000 gives 0x1234. C# % keeps the
				// sign of the dividend, so an address below AddressOffset gives a negative result.
				nAppVersInfo_Addr = (nAppVersInfo_Addr - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;

				//get absolute Build_Info_Pointer address from FlashImage
				nBuildInfoAddr = Tools.ConvertByteArray2Int(FlashImageData, this.AppHeaderByteArrayAddress + (MagicNumberLength + 1) + PointerLength, PointerLength, bBigEndianness);
				nBuildInfoAddr = (nBuildInfoAddr - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;

				//get absolute Device_Name_Pointer address from FlashImage
				nDevNameAddr = Tools.ConvertByteArray2Int(FlashImageData, this.AppHeaderByteArrayAddress + (MagicNumberLength + 1) + (PointerLength * 2), PointerLength, bBigEndianness);
				nDevNameAddr = (nDevNameAddr - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;

				//get Device Name
				this.DeviceOrFirmwareName = getName(nDevNameAddr, 32);

				//get Version
				string sTmp = "";
				this.AppVersion = getVersion(nAppVersInfo_Addr, bBigEndianness, ref sTmp, false);

				// get BuildDate
				nBuildTime = nBuildInfoAddr + 12;
				this.BuildDateString = getBuildDate(nBuildInfoAddr);
				this.BuildTimeString = getBuildTime(nBuildTime);

				// Replaces any earlier list with one entry. It carries the device name, an UNKNOWN
				// product type and -1 for both hardware revision bounds.
				this.SupportedProductInfoList = new System.Collections.Generic.List<AppInfoHeaderAbstract.clsProductInfoTableEntry>();
				AppInfoHeaderAbstract.clsProductInfoTableEntry productInfoTableEntry = new AppInfoHeaderAbstract.clsProductInfoTableEntry();
				productInfoTableEntry.ProductName = this.DeviceOrFirmwareName;
				productInfoTableEntry.ProductType = EProductType.UNKNOWN;
				productInfoTableEntry.MinKnownHWRev = -1;
				productInfoTableEntry.MaxKnownHWRev = -1;

				SupportedProductInfoList.Add(productInfoTableEntry);
				bParsingResult = true;
			}
			catch (Exception)
			{
				bParsingResult = false;
			}
			return bParsingResult;
		}

		/// <summary>
		/// Any exception while formatting is logged at CRITICAL, and a fallback line is appended to
		/// whatever text was already built. The final text is also logged at VERBOSE.
		/// </summary>
		public override string ToString()
		{
			var ss = "";

			try
			{
				ss += "AppHeader:\t" + AppInfoID.ToString() + "\r\n";
				ss += "Device:\t\t" + DeviceOrFirmwareName + "\r\n";
				ss += "Version:\t\t" + AppVersion3String + "\r\n";
				ss += "Build date:\t" + BuildDateString + "\r\n";
				ss += "Build time:\t" + BuildTimeString + "\r\n";
			}
			catch (Exception e)
			{
				ShowAndLogDebugMessage("", Debug.EDebugLevel.CRITICAL, e);
				ss += "No further info available!";
			}
			
			ShowAndLogDebugMessage(ss, Debug.EDebugLevel.VERBOSE);
			return ss;
		}
		#endregion
	}
}
