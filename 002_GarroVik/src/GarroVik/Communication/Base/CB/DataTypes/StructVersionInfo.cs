using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.DataTypes;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;

namespace GarroVik.Communication.Base.CB.DataTypes
{
	[EditorBrowsable(EditorBrowsableState.Always)]
	public struct StructVersionInfo
	{
		/// <summary>
		/// This is the backing value for UniqueIDHash. Zero means unset, so the getter falls
		/// through to NetworkNodeIdentification.
		/// </summary>
		private uint uUniqueIDHash;

		public StructVersionInfo(StructVersionInfo other)
		{
			// Struct assignment copies every field, including the private hash, but the arrays,
			// the list and the Version objects stay shared with other.
			this = other;
		}

		public StructVersionInfo(StructVersionInfo other, int branding)
		{
			// The struct is copied first and then overwritten, so only Branding differs from the
			// source.
			this = other;
			Branding = branding;
		}

		public StructVersionInfo(StructVersionInfo other, string displayName)
		{
			this = other;
			DisplayName = displayName;
		}

		public StructVersionInfo(StructVersionInfo other, int branding, string customStationID)
		{
			this = other;
			Branding = branding;
			CustomStationID = customStationID;
		}

		/// <summary>
		/// Every property and the private hash are assigned here. A default(StructVersionInfo)
		/// instead leaves the strings, arrays, versions and list null.
		/// </summary>
		public StructVersionInfo(bool bInit)
		{
			DeviceClass = EDeviceClasses.None;
			CustomStationID = "";
			MultiDeviceSupport = false;
			DongleSupport = false;
			ShowSecretLevel = false;
			CANDevice = false;
			BusType = EBUSType.UNKNOWN;
			DeviceName = "";
			DisplayName = "";
			DeviceType = "";
			InternalProductType = EInternalProductType.UNKNOWN;
			ProductType = EProductType.UNKNOWN;
			FirmwareVersion = new Version(0, 0, 0, 0);
			SecretLevel = 0;
			ConfigVersion = FirmwareVersion;
			FactoryConfigVersion = new Version(0, 0, 0, 0);
			AdaptiveConfigVersion = new Version(0, 0, 0, 0);
			ModuleSupport = false;
			BLEFirmwareVersion = new Version(0, 0, 0, 0);
			WIFIFirmwareVersion = new Version(0, 0, 0, 0);
			ExternalDeviceList = new List<SExtDeviceItem>();
			UserCMDProtocolVersion = new Version(0, 0);
			BootloaderVersion = new Version(0, 0, 0, 0);
			DiagVersion = new Version(0, 0, 0, 0);
			// ProductionInfo and the address arrays start empty rather than null, so ToFullString
			// prints their lines with no bytes after the label.
			ProductionInfo = new byte[0];
			ProductVariant = EInternalProductVariant.STANDARD;
			ProductLine = EProductLine.UNKNOWN;
			FirmwarePlatformType = EFWPlatformType.UNKNOWN;
			AdditionalInfo = "";
			SendAddress = new byte[0];
			ReceiveAddress = new byte[0];
			ServiceAddress = new byte[0];
			uUniqueIDHash = 0u;
			UniqueDeviceIdentifier = 0uL;
			NetworkNodeIdentification = default(SNetworkNodeIdentification);
			Branding = 65535;
			PWMChannels = 0;
			MFChannels = 0;
			SensorEnabled = false;
			MultiCastSupport = false;
			DriveIdentificationSupport = false;
			SendAddressPPPMulticast = new byte[0];
			ReceiveAddressPPPMulticast = new byte[0];
			Endianess = EEndian.UNKNOWN;
			SingleParameterParameterization = ESingleParameterParameterizations.NOT_SUPPORTED;
		}

		/// <summary>
		/// Properties with internal setters can be written only inside this assembly; outside code
		/// can write only the ones with public setters.
		/// </summary>
		public EDeviceClasses DeviceClass { get; set; }

		public bool MultiDeviceSupport { get; internal set; }

		public bool DongleSupport { get; internal set; }

		public bool ShowSecretLevel { get; internal set; }

		public bool CANDevice { get; internal set; }

		public EBUSType BusType { get; set; }

		public string DeviceName { get; internal set; }

		public string DisplayName { get; internal set; }

		public string CustomStationID { get; internal set; }

		public string DeviceType { get; internal set; }

		public EInternalProductType InternalProductType { get; set; }

		public EProductType ProductType { get; internal set; }

		public EInternalProductVariant ProductVariant { get; set; }

		public EProductLine ProductLine { get; set; }

		public EFWPlatformType FirmwarePlatformType { get; set; }

		public Version FirmwareVersion { get; set; }

		public int SecretLevel { get; set; }

		public Version ConfigVersion { get; internal set; }

		public Version FactoryConfigVersion { get; internal set; }

		public Version AdaptiveConfigVersion { get; internal set; }

		public bool ModuleSupport { get; internal set; }

		public Version BLEFirmwareVersion { get; internal set; }

		public Version WIFIFirmwareVersion { get; internal set; }

		public List<SExtDeviceItem> ExternalDeviceList { get; internal set; }

		public Version UserCMDProtocolVersion { get; internal set; }

		public Version BootloaderVersion { get; internal set; }

		public Version DiagVersion { get; set; }

		public byte[] ProductionInfo { get; internal set; }

		public string AdditionalInfo { get; set; }

		public byte[] SendAddress { get; set; }

		public byte[] ReceiveAddress { get; set; }

		public byte[] SendAddressPPPMulticast { get; set; }

		public byte[] ReceiveAddressPPPMulticast { get; set; }

		public byte[] ServiceAddress { get; set; }

		/// <summary>
		/// For example, a stored value of 0 with a node hash of 0x1234 returns 0x1234, while a
		/// stored value of 7 returns 7 whatever the node holds. Setting 0 turns the fallback back
		/// on.
		/// </summary>
		public uint UniqueIDHash
		{
			get
			{
				if (uUniqueIDHash != 0)
				{
					return uUniqueIDHash;
				}
				return NetworkNodeIdentification.UniqueIDHash;
			}
			set
			{
				uUniqueIDHash = value;
			}
		}

		public SNetworkNodeIdentification NetworkNodeIdentification { get; set; }

		public int Branding { get; internal set; }

		public int PWMChannels { get; set; }

		public int MFChannels { get; set; }

		public EEndian Endianess { get; internal set; }

		public ESingleParameterParameterizations SingleParameterParameterization { get; internal set; }

		public bool SensorEnabled { get; set; }

		public bool MultiCastSupport { get; set; }

		public bool DriveIdentificationSupport { get; internal set; }

		public ulong UniqueDeviceIdentifier { get; internal set; }

		public override string ToString()
		{
			StringBuilder stringBuilder = new StringBuilder();
			// Only the two handset classes print as Handset; every other class, including None,
			// prints as ControlBox.
			if (DeviceClass == EDeviceClasses.DORTERIOHandsetDevices || DeviceClass == EDeviceClasses.PDPHandsetDevices)
			{
				stringBuilder.AppendLine("Type:" + new string('\t', 3) + "Handset");
			}
			else
			{
				stringBuilder.AppendLine("Type:" + new string('\t', 3) + "ControlBox");
			}
			// The result is a single line ending in a newline.
			return stringBuilder.ToString();
		}

		public string ToFullString()
		{
			// The tab counts push each label's value toward a common column, so longer labels get
			// fewer tabs.
			StringBuilder stringBuilder = new StringBuilder();
			if (DeviceClass == EDeviceClasses.DORTERIOHandsetDevices || DeviceClass == EDeviceClasses.PDPHandsetDevices)
			{
				stringBuilder.AppendLine("Type:" + new string('\t', 3) + "Handset");
			}
			else
			{
				stringBuilder.AppendLine("Type:" + new string('\t', 3) + "ControlBox");
			}
			stringBuilder.AppendLine("DeviceClass:" + new string('\t', 2) + DeviceClass.ToString());
			// DeviceType, DeviceName, DisplayName, CustomStationID and AdditionalInfo are
			// dereferenced directly, so they must not be null; the bInit constructor sets them to
			// empty strings.
			stringBuilder.AppendLine("DeviceType:" + new string('\t', 2) + DeviceType.ToString());
			stringBuilder.AppendLine("BusType:" + new string('\t', 3) + BusType.ToString());
			stringBuilder.AppendLine("DeviceName:" + new string('\t', 2) + DeviceName.ToString());
			stringBuilder.AppendLine("DisplayName:" + new string('\t', 2) + DisplayName.ToString());
			// An empty station ID prints as "-", and AdditionalInfo below does the same.
			stringBuilder.AppendLine("CustomStationID:" + new string('\t', 2) + ((CustomStationID.ToString() != "") ? CustomStationID.ToString() : "-"));
			stringBuilder.AppendLine("Branding:" + new string('\t', 3) + Branding.ToString());
			stringBuilder.AppendLine("ProductLine:" + new string('\t', 2) + ProductLine.ToString());
			stringBuilder.AppendLine("ProductType:" + new string('\t', 2) + ProductType.ToString());
			// The variant text comes from both the internal product type and the variant together.
			stringBuilder.AppendLine("ProductVariant:" + new string('\t', 2) + global::GarroVik.Communication.Base.DataTypes.ProductVariant.GetProductVariantAsString(InternalProductType, ProductVariant));
			// Blank lines split the output into groups: identity, versions, identification and
			// addresses, channels, and production data.
			stringBuilder.AppendLine();
			stringBuilder.AppendLine("MultiDeviceSupport:" + new string('\t', 1) + MultiDeviceSupport.ToString());
			stringBuilder.AppendLine("MultiCastSupport:" + new string('\t', 2) + MultiCastSupport.ToString());
			stringBuilder.AppendLine("DongleSupport:" + new string('\t', 2) + DongleSupport.ToString());
			stringBuilder.AppendLine("FirmwarePlatformType:" + new string('\t', 1) + FirmwarePlatformType.ToString());
			stringBuilder.AppendLine("Endianess:" + new string('\t', 2) + Endianess.ToString());
			// The version fields use ?., so a null version prints as nothing after its label.
			stringBuilder.AppendLine("FirmwareVersion:" + new string('\t', 2) + FirmwareVersion?.ToString());
			stringBuilder.AppendLine("SecretLevel:" + new string('\t', 2) + SecretLevel.ToString());
			stringBuilder.AppendLine("ConfigVersion:" + new string('\t', 2) + ConfigVersion?.ToString());
			stringBuilder.AppendLine("FactoryConfigVersion:" + new string('\t', 1) + FactoryConfigVersion?.ToString());
			stringBuilder.AppendLine("AdaptiveConfigVersion:" + new string('\t', 1) + AdaptiveConfigVersion?.ToString());
			stringBuilder.AppendLine("UserCMDProtocolVersion:" + new string('\t', 1) + UserCMDProtocolVersion?.ToString());
			stringBuilder.AppendLine("BootloaderVersion:" + new string('\t', 2) + BootloaderVersion?.ToString());
			stringBuilder.AppendLine("DiagVersion:" + new string('\t', 2) + DiagVersion?.ToString());
			stringBuilder.AppendLine("ModuleSupport:" + new string('\t', 2) + ModuleSupport.ToString());
			stringBuilder.AppendLine("BLEFirmwareVersion:" + new string('\t', 1) + BLEFirmwareVersion?.ToString());
			stringBuilder.AppendLine("WIFIFirmwareVersion:" + new string('\t', 1) + WIFIFirmwareVersion?.ToString());
			stringBuilder.AppendLine();
			// This is printed through the getter, so the fallback hash appears when no hash of its
			// own is set.
			stringBuilder.AppendLine("UniqueIDHash:" + new string('\t', 2) + UniqueIDHash.ToString());
			stringBuilder.AppendLine("DriveIdentificationSupport:" + new string('\t', 1) + DriveIdentificationSupport.ToString());
			// The identifier line appears only when drive identification is supported.
			if (DriveIdentificationSupport)
			{
				stringBuilder.AppendLine("UniqueDeviceIdentifier:" + new string('\t', 1) + UniqueDeviceIdentifier.ToString());
			}
			stringBuilder.AppendLine("NetworkNodeIdentification:" + new string('\t', 1) + NetworkNodeIdentification.ToString());
			// Each address array prints as hyphenated hex, such as "0A-FF" for {0x0A,0xFF}. An
			// empty array prints nothing after the label, and a null array leaves the line out.
			if (SendAddress != null)
			{
				stringBuilder.AppendLine("SendAddress:" + new string('\t', 2) + BitConverter.ToString(SendAddress));
			}
			if (ReceiveAddress != null)
			{
				stringBuilder.AppendLine("ReceiveAddress:" + new string('\t', 2) + BitConverter.ToString(ReceiveAddress));
			}
			if (SendAddressPPPMulticast != null)
			{
				stringBuilder.AppendLine("SendAddressPPPMulticast:" + new string('\t', 1) + BitConverter.ToString(SendAddressPPPMulticast));
			}
			if (ReceiveAddressPPPMulticast != null)
			{
				// No tab follows the longest label.
				stringBuilder.AppendLine("ReceiveAddressPPPMulticast:" + new string('\t', 0) + BitConverter.ToString(ReceiveAddressPPPMulticast));
			}
			if (ServiceAddress != null)
			{
				stringBuilder.AppendLine("ServiceAddress:" + new string('\t', 2) + BitConverter.ToString(ServiceAddress));
			}
			stringBuilder.AppendLine();
			stringBuilder.AppendLine("SingleParamParameterization:" + new string('\t', 1) + SingleParameterParameterization.ToString());
			stringBuilder.AppendLine("PWMChannels:" + new string('\t', 2) + PWMChannels.ToString());
			stringBuilder.AppendLine("MFChannels:" + new string('\t', 2) + MFChannels.ToString());
			stringBuilder.AppendLine("SensorEnabled:" + new string('\t', 2) + SensorEnabled.ToString());
			// A null list compared with 1 gives false, so both a null list and an empty list skip
			// this section. Each item goes on its own indented line.
			if (ExternalDeviceList?.Count >= 1)
			{
				stringBuilder.AppendLine("ExternalDeviceList:");
				foreach (SExtDeviceItem externalDevice in ExternalDeviceList)
				{
					stringBuilder.AppendLine(new string('\t', 2) + externalDevice.ToString());
				}
			}
			stringBuilder.AppendLine();
			if (ProductionInfo != null)
			{
				stringBuilder.AppendLine("ProductionInfo:" + new string('\t', 2) + BitConverter.ToString(ProductionInfo));
			}
			stringBuilder.AppendLine("AdditionalInfo:" + new string('\t', 2) + ((AdditionalInfo.ToString() != "") ? AdditionalInfo.ToString() : "-"));
			return stringBuilder.ToString();
		}
	}
}
