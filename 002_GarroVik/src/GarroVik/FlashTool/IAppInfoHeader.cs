/*
 * Contract for a parsed application header. It exposes version, build, MCU, channel and group
 * counts, protocol versions, supported products, version-control data and flash and CRC layout,
 * plus a parseAppHeaderInfo step that reports success as a Boolean. Many values are settable while
 * their derived or hardware fields are get-only, so callers can write header data but not those
 * read-only values.
 */
using System;
using System.Collections.Generic;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.FlashTool.AppHeader.AppInfoHeaderAbstract;
using GarroVik.FlashTool.DataTypes;
using System.ComponentModel;

namespace GarroVik.FlashTool
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public interface IAppInfoHeader
    {
        /// <summary>
        /// Get-only: implementers can set the header revision, but callers cannot.
        /// </summary>
        EAPPINFO_ID AppInfoID { get;}

        EEndian Endian { get; }

        /// <summary>
        /// Only the Version values are settable. Each string form, here and for OS, config,
        /// parameter, diag, CAS and DORTERIO versions, is read-only.
        /// </summary>
        Version AppVersion { get; set; }
        int AppVersionSecretPatchLevel { get; set; }
        String AppVersion3String { get; }
        String AppVersion4String { get; }
        string AppVersionWSecretPatchLevelString { get; }
		
        String BuildDateString { get; set; }
        String BuildTimeString { get; set; }
		
		String DeviceOrFirmwareName { get; set; }
        /// <summary>
        /// The product-type and variant checks take the product type first.
        /// </summary>
        Boolean isProductTypeSupported(EProductType oProductType);
        Boolean isProductVariantSupported(EProductType oProductType, EInternalProductVariant oProductVariant);
        /// <summary>
        /// isDeviceSupported reverses that order and takes the device first, then the product type.
        /// </summary>
        Boolean isDeviceSupported(EDevice oDeviceType, EProductType oProductType);

        EBuildType BuildType { get; set; }
        EOSType    OSType    { get; set; }
        Version    OSVersion { get; set; }
        String     OSVersionString { get; }

        EMCUModel             MCUModel          { get; set; }
        EPointerModel         PointerModel      { get; set; }
        EAlignmentModel       AlignmentModel    { get; set; }        
        int                   AlignmentLimit    { get; set; }

        ETargetPlatformType   TargetPlatform    { get; set; }
        /// <summary>
        /// TargetPlatform can be set, but MCUType and MCUGroup are get-only.
        /// </summary>
        EMCUFamilyType        MCUType           { get; }
        EMCUGroup             MCUGroup          { get; }
        EProductLine          ProductLine       { get; set; }

        EFWPlatformType FirmwareType { get; set; }

        int    BillOfMaterial    { get; set; }

        int    MCUCoreFrequency  { get; set; }

        EParameterRuntimeLocation ParameterRuntimeLocation { get; set; }
        Boolean ExternalOscillatorUsed       { get; set; }
        Boolean DefaultParameterSetIncluded  { get; set; }

        int    NumberMemoPositions { get; set; }

        int    NumberMFChannels    { get; set; }
        int    NumberPWMChannels   { get; set; }
        /// <summary>
        /// The motor channel count is get-only, unlike the MF and PWM channel counts above it.
        /// </summary>
        int    NumberMotorChannels { get; }

        int    NumberMFGroups      { get; set; }
        int    NumberPWMGroups     { get; set; }
        /// <summary>
        /// Likewise, the motor group count is get-only while the MF and PWM group counts are
        /// settable.
        /// </summary>
        int    NumberMotorGroups   { get; }

        
        Version ConfigVersion               { get; set; }
        String  ConfigVersionString         { get; }
        Version FactoryParameterVersion     { get; set; }
        String  FactoryParameterVersionString { get; }
        Version AdaptiveParameterVersion    { get; set; }
        String  AdaptiveParameterVersionString  { get; }
        Version DiagVersion                 { get; set; }
        String  DiagVersionString           { get; }

		ECASType CASType                    { get; set; }
        Version CASVersion                  { get; set; }
        String  CASVersionString            { get; }
        Version DORTERIOVersion                  { get; set; }
        String  DORTERIOVersionString            { get; }
        ELDPType DORTERIOType                    { get; set; }
        int     MaxNetworkNodes             { get; set; }
        int     MaxNetworkBaudrate          { get; set; }
        /// <summary>
        /// Each entry pairs a product type with its device and variant lists, as defined in
        /// clsProductInfoTableEntry.
        /// </summary>
        List<clsProductInfoTableEntry> SupportedProductInfoList { get; set; }

        /// <summary>
        /// Both an SVN and a Git record are declared next to VCSType, regardless of which system
        /// VCSType names.
        /// </summary>
        EVCSInfoType VCSType { get; set; }
        SSVNInfo SVNInfo { get; set; }
        SGITInfo GITInfo { get; set; }
        string UserName { get; set; }
        string ComputerName { get; set; }
        string ProjectRoot { get; set; }
        int NumberOfChangedFiles { get; set; }
        List<string> ListOfChangedFiles { get; set; }

        /// <summary>
        /// The CRC data and the CRC header each use their own instance of the same
        /// SCRCBlockOrganization struct.
        /// </summary>
        List<SFlashBlockOrganization> FlashBlockOrganization { get; set; }
        SCRCBlockOrganization CRCBlockOrganization { get; set; }
        SCRCBlockOrganization CRCHeaderBlockOrganization { get; set; }

        Boolean parseAppHeaderInfo();
        /// <summary>
        /// Redeclares the object member, so any class already satisfies this entry.
        /// </summary>
        String ToString();
 
    }
}
