/*
 * Describes the metadata of an application info header. It holds the header revision and
 * endianness; the application, OS, config, parameter, diagnostic, CAS and DORTERIO versions; build
 * and MCU details; channel and group counts; supported products; version-control details; and the
 * flash and CRC block layout. parseAppHeaderInfo reports success as a bool, and the three
 * is...Supported methods answer yes/no product and device queries. Most values can be set as well
 * as read. The header revision, endianness, MCU type and group, motor counts and the string forms
 * of the versions are get-only.
 */
using System;
using System.Collections.Generic;


using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.FlashTool
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public interface IAppInfoHeader        
    {
        EAPPINFO_ID AppInfoID
        {
            get;
        }

        EEndian Endian { get; }

        System.Version AppVersion
        {
            get;
            set
               ;
        }

        int AppVersionSecretPatchLevel
        {
            get;
            set;
        }

        /// <summary>
        /// Three get-only string forms of the application version sit beside the settable
        /// AppVersion and AppVersionSecretPatchLevel.
        /// </summary>
        string AppVersion3String
        {
            get;
        }

        string AppVersion4String
        {
            get;
        }

        string AppVersionWSecretPatchLevelString
        {
            get;
        }

        string BuildDateString
        {
            get;
            set;
        }

        string BuildTimeString
        {
            get;
            set;
        }

        string DeviceOrFirmwareName
        {
            get;
            set;
        }

        bool isProductTypeSupported(EProductType oProductType);
        bool isProductVariantSupported(EProductType oProductType, EInternalProductVariant oProductVariant);
        /// <summary>
        /// The argument order differs from the two methods above: the device comes first and the
        /// product type second.
        /// </summary>
        bool isDeviceSupported(EDevice oDeviceType, EProductType oProductType);

        EBuildType BuildType
        {
            get;
            set;
        }

        EOSType OSType
        {
            get;
            set;
        }

        System.Version OSVersion
        {
            get;
            set;
        }

        String OSVersionString
        {
            get;
        }

        /// <summary>
        /// MCUModel is settable, while MCUType and MCUGroup below are get-only.
        /// </summary>
        EMCUModel MCUModel
        {
            get;
            set;
        }

        EPointerModel PointerModel
        {
            get;
            set;
        }

        EAlignmentModel AlignmentModel
        {
            get;
            set;
        }

        /// <summary>
        /// Pairs with AlignmentModel. An unset AlignmentModel reads as EAlignmentModel.UNKNOWN
        /// because that member is 0.
        /// </summary>
        int AlignmentLimit
        {
            get;
            set;
        }

        ETargetPlatformType TargetPlatform
        {
            get;
            set;
        }

        EMCUFamilyType MCUType
        {
            get;
        }

        EMCUGroup MCUGroup
        {
            get;
        }

        EProductLine ProductLine
        {
            get;
            set;
        }

        EFWPlatformType FirmwareType
        {
            get;
            set;
        }


        int BillOfMaterial
        {
            get;
            set;
        }

        int MCUCoreFrequency
        {
            get;
            set;
        }

        EParameterRuntimeLocation ParameterRuntimeLocation
        {
            get;
            set;
        }

        bool ExternalOscillatorUsed
        {
            get;
            set;
        }

        bool DefaultParameterSetIncluded
        {
            get;
            set;
        }

        int NumberMemoPositions
        {
            get;
            set;
        }

        int NumberMFChannels
        {
            get;
            set;
        }

        int NumberPWMChannels
        {
            get;
            set;
        }

        /// <summary>
        /// The motor channel and group counts are get-only, unlike the settable MF and PWM counts
        /// beside them.
        /// </summary>
        int NumberMotorChannels
        {
            get;
        }

        int NumberMFGroups
        {
            get;
            set;
        }

        int NumberPWMGroups
        {
            get;
            set;
        }

        int NumberMotorGroups
        {
            get;
        }

        /// <summary>
        /// Each settable System.Version from here on has a matching get-only String property.
        /// </summary>
        System.Version ConfigVersion
        {
            get;
            set;
        }

        String ConfigVersionString
        {
            get;
        }

        System.Version FactoryParameterVersion
        {
            get;
            set;
        }

        String FactoryParameterVersionString
        {
            get;
        }

        System.Version AdaptiveParameterVersion
        {
            get;
            set;
        }

        String AdaptiveParameterVersionString
        {
            get;
        }

        System.Version DiagVersion
        {
            get;
            set;
        }

        String DiagVersionString
        {
            get;
        }

        ECASType CASType
        {
            get;
            set;
        }

        System.Version CASVersion
        {
            get;
            set;
        }

        String CASVersionString
        {
            get;
        }

        System.Version DORTERIOVersion
        {
            get;
            set;
        }

        String DORTERIOVersionString
        {
            get;
        }

        /// <summary>
        /// Typed ELDPType, so an unset value reads as its UNKNOWN member, 0.
        /// </summary>
        ELDPType DORTERIOType
        {
            get;
            set;
        }

        int MaxNetworkNodes
        {
            get;
            set;
        }

        int MaxNetworkBaudrate
        {
            get;
            set;
        }

        /// <summary>
        /// Typed with a nested type of AppInfoHeaderAbstract, so implementations depend on that
        /// class's clsProductInfoTableEntry.
        /// </summary>
        List<AppHeader.AppInfoHeaderAbstract.clsProductInfoTableEntry> SupportedProductInfoList      
        {
            get;
            set;
        }     
    
        /// <summary>
        /// VCSType stands beside both SVNInfo and GITInfo, and this interface lets all three be set
        /// independently.
        /// </summary>
        EVCSInfoType VCSType
        {
            get;
            set;
        }

        AppHeader.AppInfoHeaderAbstract.SSVNInfo SVNInfo
        {
            get;
            set;
        }

        AppHeader.AppInfoHeaderAbstract.SGITInfo GITInfo
        {
            get;
            set;
        }

        String UserName
        {
            get;
            set;
        }

        String ComputerName
        {
            get;
            set;
        }

        String ProjectRoot
        {
            get;
            set;
        }

        /// <summary>
        /// NumberOfChangedFiles and ListOfChangedFiles are separate settable properties, so nothing
        /// here keeps the count equal to the list length.
        /// </summary>
        int NumberOfChangedFiles
        {
            get;
            set;
        }

        List<String> ListOfChangedFiles
        {
            get;
            set;
        }


        List<AppHeader.AppInfoHeaderAbstract.SFlashBlockOrganization> FlashBlockOrganization { get; set; }


        /// <summary>
        /// CRCBlockOrganization and CRCHeaderBlockOrganization share the SCRCBlockOrganization type
        /// but are set independently.
        /// </summary>
        AppHeader.AppInfoHeaderAbstract.SCRCBlockOrganization CRCBlockOrganization { get; set; }
        AppHeader.AppInfoHeaderAbstract.SCRCBlockOrganization CRCHeaderBlockOrganization
        {
            get;
            set;
        }

        /// <summary>
        /// This method returns a bool rather than an error code, so a failure carries no reason
        /// through this interface.
        /// </summary>
        bool parseAppHeaderInfo();


        /// <summary>
        /// Any class already meets this member through the public ToString that every type inherits
        /// from object.
        /// </summary>
        String ToString();
    }
}
