/*
 * Reads the Rev1 header layout from the flash image. After the magic number and one more byte come
 * four pointers: version info, build info, device name and OS info. Each is converted to an image
 * offset by subtracting AddressOffset and reducing modulo StartAddressModulo. Unlike Rev0, the
 * build-info block holds two more pointers, one to the date text and one to the time text. The
 * OS-info block starts with a two-byte field that packs product type and build type, followed by
 * the OS version and a two-byte MCU model. ToString adds these fields to the Rev0-style report.
 */
#pragma warning disable 169
#pragma warning disable 1591
using System;
using System.ComponentModel;
using GarroVik.Communication;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Utilities;
using GarroVik.FlashTool.DataTypes;
using Debug = GarroVik.Communication.Base.DataTypes.Debug;

namespace GarroVik.FlashTool.AppHeader
{
    [EditorBrowsable(EditorBrowsableState.Always)]
	public class AppInfoHeaderRev1 : AppInfoHeaderAbstract
	{
		/// <summary>
		/// Product type uses the low 12 bits of the two-byte field, and build type uses the top 4
		/// bits.
		/// </summary>
		private const int C_PRODUCTTYPE_BITLENGTH = 12;
		private const int C_BUILDTYPE_BITLENGTH = 4;
		/// <summary>
		/// Size in bytes of the packed product/build field at the start of the OS-info block. The
		/// OS version is read directly after it.
		/// </summary>
		private const int C_PRODUCTTYPE_BUILDTYPE_LENGTH = 2;

        #region constructors
		public AppInfoHeaderRev1(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, EEndian oEndianess)
			: base(ref oFlashAppHeaderInfoParser, oEndianess)
		{
		}

		public AppInfoHeaderRev1(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, ETargetPlatformType oTargetPlatform, EEndian oEndianess)
			: base(ref oFlashAppHeaderInfoParser, oTargetPlatform, oEndianess)
		{
		}
        #endregion

		#region Properties
		public override EAPPINFO_ID AppInfoID
		{
			get { return EAPPINFO_ID.Rev1; }
		}
		#endregion

        #region Public API
		/// <summary>
		/// Any exception returns false. Properties already assigned keep their values.
		/// </summary>
		public override bool parseAppHeaderInfo()
		{
			var bParsingResult = true;
			try
			{
				var nAppVersInfo_Addr = 0;
				var nBuildInfoAddr = 0;
				var nBuildTime = 0;
				var nDevNameAddr = 0;
				var nOSInfoAddr = 0;
				// Both branches yield 0, so every pointer slot below lies at a plain multiple of
				// PointerLength.
				int nNameStartOffset = this.TargetPlatform == ETargetPlatformType.PIC ? 0 : 0;
				bool bBigEndianness = (Endian == EEndian.BigEndian);

				//get absolute Version_Info_Pointer address from FlashImage
				nAppVersInfo_Addr = Tools.ConvertByteArray2Int(FlashImageData, this.AppHeaderByteArrayAddress + (MagicNumberLength + 1), PointerLength, bBigEndianness);
				nAppVersInfo_Addr = (nAppVersInfo_Addr - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;

				//get absolute Build_Info_Pointer address from FlashImage
				nBuildInfoAddr = Tools.ConvertByteArray2Int(FlashImageData, this.AppHeaderByteArrayAddress + (MagicNumberLength + 1) + PointerLength + nNameStartOffset, PointerLength, bBigEndianness);
				nBuildInfoAddr = (nBuildInfoAddr - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;

				//get absolute Device_Name_Pointer address from FlashImage
				nDevNameAddr = Tools.ConvertByteArray2Int(FlashImageData, this.AppHeaderByteArrayAddress + (MagicNumberLength + 1) + (PointerLength + nNameStartOffset) * 2, PointerLength, bBigEndianness);
				nDevNameAddr = (nDevNameAddr - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;

				//get Device Name
				this.DeviceOrFirmwareName = getName(nDevNameAddr, 32);

				//get Version
				string sTmp = "";
				this.AppVersion = getVersion(nAppVersInfo_Addr, bBigEndianness, ref sTmp, false);

				//get pointer to build infos
				int nBuildDateAddr = Tools.ConvertByteArray2Int(FlashImageData, nBuildInfoAddr, PointerLength, bBigEndianness);
				nBuildTime = Tools.ConvertByteArray2Int(FlashImageData, nBuildInfoAddr + (PointerLength + nNameStartOffset), PointerLength, bBigEndianness);

				nBuildTime = (nBuildTime - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;
				// nBuildInfoAddr is reused here to hold the translated date offset.
				nBuildInfoAddr = (nBuildDateAddr - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;
				this.BuildDateString = getBuildDate(nBuildInfoAddr);
				this.BuildTimeString = getBuildTime(nBuildTime);

				//get product type, build type, OS version and MCU model
				EProductType nProductType = EProductType.UNKNOWN;
				// The OS-info pointer is the fourth slot, three PointerLength steps after the
				// first.
				nOSInfoAddr = Tools.ConvertByteArray2Int(FlashImageData, this.AppHeaderByteArrayAddress + (MagicNumberLength + 1) + (PointerLength + nNameStartOffset) * 3, PointerLength, bBigEndianness);
				nOSInfoAddr = (nOSInfoAddr - this.FlashAppHeaderInfoParser.AddressOffset) % this.FlashAppHeaderInfoParser.StartAddressModulo;
				byte[] arrProdType = new byte[2];
				// Array.Copy throws if the offset is negative or fewer than two bytes remain. The
				// catch below turns that into a false result.
				Array.Copy(FlashImageData, nOSInfoAddr, arrProdType, 0, arrProdType.Length);
				// The byte holding the high nibbles depends on endianness. For example, big-endian
				// bytes {0x2A, 0x5C} give product type 0xA5C (2652) and build type 2.
				// Little-endian bytes {0x5C, 0x2A} give the same result.
				if (bBigEndianness)
				{
					nProductType = (EProductType)((((int)arrProdType[0] & 0x0F) << 8) + arrProdType[1]);
					this.BuildType = (EBuildType)(((int)arrProdType[0] & 0xF0) >> C_BUILDTYPE_BITLENGTH);
				}
				else
				{
					nProductType = (EProductType)((((int)arrProdType[1] & 0x0F) << 8) + arrProdType[0]);
					this.BuildType = (EBuildType)(((int)arrProdType[1] & 0xF0) >> C_BUILDTYPE_BITLENGTH);
				}

				// OS version string
				string tmp2 = "";
				this.OSVersion = getVersion(nOSInfoAddr + C_PRODUCTTYPE_BUILDTYPE_LENGTH, bBigEndianness, ref tmp2, false);

				// MCU
				this.MCUModel = (EMCUModel)Tools.ConvertByteArray2Int(FlashImageData, nOSInfoAddr + C_PRODUCTTYPE_BUILDTYPE_LENGTH + 4, 2, bBigEndianness);

				// Replaces any earlier list with a single entry. It holds the device name, the
				// decoded product type and -1 for both hardware revision bounds.
				this.SupportedProductInfoList = new System.Collections.Generic.List<AppInfoHeaderAbstract.clsProductInfoTableEntry>();
				AppInfoHeaderAbstract.clsProductInfoTableEntry productInfoTableEntry = new AppInfoHeaderAbstract.clsProductInfoTableEntry();
				productInfoTableEntry.ProductName = this.DeviceOrFirmwareName;
				productInfoTableEntry.ProductType = nProductType;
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
		/// Lists the product type of each supported entry, then the build, OS and MCU fields.
		/// MCUType and MCUGroup come from inherited properties that this parse does not set. On an
		/// exception, the error is logged at CRITICAL and a fallback line is appended.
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

				ss += "\r\nSupported Products:\r\n";
				foreach (var productInfoTableEntry in this.SupportedProductInfoList)
				{
					ss += "ProductType:\t" + productInfoTableEntry.ProductType.ToString() + "\r\n";
				}
				ss += "BuildType:\t" + BuildType.ToString() + "\r\n";
				ss += "OSVersion:\t" + OSVersionString + "\r\n";
				ss += "MCUType:\t" + MCUType.ToString() + "\r\n";
				ss += "MCUGroup:\t" + MCUGroup.ToString() + "\r\n";
				ss += "MCUModel:\t" + MCUModel.ToString() + "\r\n";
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
