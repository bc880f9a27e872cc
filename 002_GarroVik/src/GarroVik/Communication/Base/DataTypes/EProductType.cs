/*
 * Maps int product type numbers to names, grouped by product family rather than by value, so a
 * number such as 0x03 appears after 0x05. Every listed value is distinct, so Enum.ToString gives
 * exactly one name for each, and an unlisted number casts to an unnamed value. Three generic
 * members carry GenericProductType.
 */
namespace GarroVik.Communication.Base.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EProductType : int
    {
        /// <summary>
        /// UNKNOWN is also default(EProductType), so an uninitialised field reads as UNKNOWN.
        /// </summary>
        UNKNOWN = 0x00,

        BASICS = 0x01,

        CBCSUSPA = 0x02,
        CBCKB = 0x05,
        COMPACT_3 = 0x03,
        /// <summary>
        /// COMPACT_NEO and SMART_NEO_3G are written in decimal: 21 is 0x15 and 20 is 0x14, just
        /// below DM_INLINE_LOW_VOLTAGE_GENERIC at 0x16.
        /// </summary>
        COMPACT_NEO = 21,

        SMART_2 = 0x06,
        SMART_NEO = 0x09,
        SMART_NEO_PRO = 0x0A,
        SMART_NEO_V2 = 0x0B,
        SMART_NEO_PRO_V2 = 0x0C,
        SMART_NEO_3G = 20,

        COMPACT_2 = 0x04,
        TDCOMPACT = 0x203,

        CBCLIMOSS4 = 0x104,
        CBCTP = 0x105,
        TDCBCSUSPA = 0x201,
        TDCBCSUSPA_TE = 0x202,
        TDCBCKB = 0x204,

        LOGICDRIVE = 0x07,
        USB2LOGICDRIVE = 0x205,
        TDHSCLAZ = 0x301,
        TDPROTOUCHRFB = 0x302,
        LOGICDRIVE_KB = 0x08,
        LOGICDRIVE_PWR_SUPPLY = 0x501,
        LOGIC_ISP_D = 0x601,
        HSC_LAZ_P010 = 0x404,
        HSC_OV_MDF_4M2 = 0x405,
        SIMPLICITYFRAMECONTROL_BLE_MODULE = 0x406,
        DMUI_TOUCH_BASIC = 0x407,
        DMUI_TOUCH_COMFORT = 0x408,
        DMUI_EASY2MOVE = 0x409,
        DMUI_INTERFACE_BOX = 0x40A,
        DMUI_HSU = 0x40B,
        HS_TOUCH_FX_GD32_UART = 0x40C,
        HS_TOUCH_FX_GD32_LIN = 0x40D,
        PADDLE_GD32_UART = 0x40E,
        PADDLE_GD32_LIN = 0x40F,
        AiO_Paddle_LIN = 0x412,
        Flex_C = 0x101,
        Flex_LAZ = 0x102,
        Flex_B = 0x103,
        CBI_HSUF_GD32 = 0x413,
        DMI_HSUF_GD32 = 0x414,
        DMIPaddle_Ology_GD32 = 0x415,

        /// <summary>
        /// GenericProductType sits on the enum field, so it can be found only through reflection on
        /// the member, not from the number itself.
        /// </summary>
        [GenericProductType]
        DMS_GENERIC = 0x0D,
        DMS_DMD500 = 0x0E,
        DMS_DMD660 = 0x0F,
        DMS_DMG90 = 0x10,

        [GenericProductType]
        DM_INLINE_GENERIC = 0x11,
        DM_INLINE_SINGLESTAGE = 0x12,
        DM_INLINE_DUALSTAGE = 0x13,
        [GenericProductType]
        DM_INLINE_LOW_VOLTAGE_GENERIC = 0x16,
        DM_INLINE_LOW_VOLTAGE_SINGLESTAGE = 0x17,
        DM_INLINE_LOW_VOLTAGE_DUALSTAGE = 0x18,

        LIBERTY = 0x0106,
        HSC_TP_RF = 0x0402,
        HSC_TP_RF_10 = 0x0401,
        HSTOUCH = 0x0403,

        SIMPLICITYframe = 0x0107,

        VICI_ABF = 0x108,

        /// <summary>
        /// Bootloader numbers fill 0xF01 to 0xF0C out of listing order, and BLDC through
        /// HamsterDrive continue at 0xF0D to 0xF12; DMI_BLUE, listed among them, is 0x410.
        /// </summary>
        BOOTLOADER_STM32 = 0xF02,
        BOOTLOADER_FM3 = 0xF03,
        BOOTLOADER_FM4 = 0xF04,
        BOOTLOADER_R8C = 0xF01,
        BOOTLOADER_STM8 = 0xF05,
        BOOTLOADER_NRF51 = 0xF06,
        BOOTLOADER_STM8S005_LIN = 0xF0A,
        BOOTLOADER_MISADEX_LIN = 0xF0B,
        BOOTLOADER_MISADEX_UART = 0xF0C,
        BOOTLOADER_RL78G13 = 0xF07,
        BOOTLOADER_RL78G14 = 0xF08,
        BOOTLOADER_TLE_MISADEX = 0xF09,
        DMI_BLUE = 0x0410,
        BLDC = 0xF0D,
        BLDCSpecial = 0xF0E,
        BLDC_V2 = 0xF0F,
        BLDC_V2Special = 0xF10,
        FLR = 0xF11,
        HamsterDrive = 0xF12,
    };
}
