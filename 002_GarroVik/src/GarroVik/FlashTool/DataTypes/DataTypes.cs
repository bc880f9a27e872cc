/*
 * Shared enums for flash images and app headers: byte order, firmware platform, CRC algorithm,
 * block type, MCU family, build type, header revision, link type, alignment and CAS type. Where
 * the first member is zero, it is also the default value.
 */
using System;
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    #region Enums

    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EByteOrder
    {
        NATIVE = 0,
        LITTLE_ENDIAN = 1,
        BIG_ENDIAN = 2
    }


	/// <summary>
	/// platform for which firmware was build, identification code in appheader
	/// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
	public enum EFWPlatformType
    {
        /// <summary>
        /// Platform families begin at 0x01, 0x41, 0x81, 0xC1 and 0xD1. Each module kit code is one
        /// above its platform, for example HOME_MODULEKIT 0x42 after HOME_CARE_PLATFORM 0x41.
        /// </summary>
        UNKNOWN = 0x00,
        OFFICE_PLATFORM = 0x01, 
        OFFICE_MODULEKIT = 0x02, 

        HOME_CARE_PLATFORM = 0x41, 
        HOME_MODULEKIT = 0x42, 

        HANDSET_PLATFORM = 0x81,

        PWRSUPPLY_PLATFORM = 0xC1, 

        ACCESSORY_PLATFORM = 0xD1, 
	}

    /// <summary>
    ///  Enum defining the available CRC algorithms
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ECRCType
    {
        CRC16CCITT,
        CRC32
    }

    /// <summary>
    /// flash block type
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
	public enum EFlashBlockType
	{
        /// <summary>
        /// Values 3 to 9 are unnamed. RESET_VECTOR starts a second run, 10 to 14.
        /// </summary>
        UNKNOWN = 0,
		APPLICATION = 1,
        BOOTLOADER = 2,

        RESET_VECTOR = 10,

		FLASHBLOCKTYPE_HEADER = 11,
        FACTORY_PARAMETER = 12,
        USER_PARAMETER = 13,
        DEVICE_SETTINGS = 14
	}
	
	[EditorBrowsable(EditorBrowsableState.Always)]
	public enum EMCUFamilyType
	{
        /// <summary>
        /// Codes are grouped by their upper bits: 0x01 to 0x02, 0x21 to 0x25, 0x41 to 0x42, then
        /// single values at 0x61 and 0x71, and 0x81 to 0x82.
        /// </summary>
        UNKNOWN    = 0x00, 
        RENESAS_R8C_TINY = 0x01, 
        RENESAS_RL78 = 0x02, 

        STM32F10X = 0x21, 
        SPANSION_CYPRESS_FM3  = 0x22,
        SPANSION_CYPRESS_FM4 = 0x23,
        NRF51 = 0x24,
        STM32G070 = 0x25,

        PIC18 = 0x41, 
        STM8 = 0x42,
        INFINEON_TLE = 0x61,
        CYPRESS_PSOC4 = 0x71,
        GIGADEVICE32E = 0x81,
        GIGADEVICE32L = 0x82 
    }

    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EBuildType
    {
        UNKNOWN,
        DEBUG,
        RELEASE
    }


    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EAPPINFO_ID
    {
        /// <summary>
        /// UNKNOWN is -1, so default(EAPPINFO_ID) is Rev0, not UNKNOWN. Each trailing comment shows
        /// the revision as two bytes.
        /// </summary>
        UNKNOWN = -1, 

        Rev0 = 0, //00 00
        Rev1 = 1, //00 01
        Rev2 = 2, //00 02
        Rev3 = 3, //00 03
        Rev4 = 4,//00 04
        Rev5 = 5, //00 05
        Rev6 = 6, //00 06
    }

    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ELDPType
    {
        UNKNOWN,
        RS232,
        HSBUS,
        RF,
        LIN_DYNAMICMOTION,
        COMPOSITE_RS232_LIN_DYNAMICMOTON
    }

    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EAlignmentModel
    {
        UNKNOWN,
        LINEAR
    }













    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ECASType
    {
        UNKNOWN,
        OFFICECAS__MOTORCONTROLBOX_RS485,
        LOGICDRIVE_CAN,
        DYNAMICMOTION_LIN
    }

    #endregion
}
