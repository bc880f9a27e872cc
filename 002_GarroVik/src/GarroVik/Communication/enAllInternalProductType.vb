Namespace Garrovik.Communication
''' <summary>
''' Product IDs are grouped by high byte: &amp;H0xx, &amp;H1xx, &amp;H2xx, &amp;H3xx, &amp;H4xx,
''' &amp;H5xx, and &amp;HFxx for bootloaders.
''' </summary>
<System.ComponentModel.EditorBrowsableAttribute>
<System.Runtime.InteropServices.ComVisible(True)>
Public Enum enAllInternalProductType
    UNKNOWN = 0
    BASICS = 1
    CBCSUSPA = 2
    COMPACT_3 = 3
    COMPACT_2 = 4
    CBCKB = 5
    SMART_2 = 6
    LOGICDRIVE = 7
    ''' <summary>
    ''' Values are implicit from here: LOGICDRIVE_KB = 8 up to LOGICDRIVE2_0 = 13. A member inserted
    ''' in between renumbers all the ones after it.
    ''' </summary>
    LOGICDRIVE_KB
    SMART_NEO
    SMART_NEO_PRO
    SMART_NEO_V2
    SMART_NEO_PRO_V2
    LOGICDRIVE2_0
    ''' <summary>
    ''' &amp;H101 is 257, so this member and the decimal 258 to 263 form one block.
    ''' </summary>
    Flex_C = &H101
    Flex_LAZ = 258
    Flex_B = 259
    CBCLIMOSS4 = 260
    CBCTP = 261
    LIBERTY = 262
    SIMPLICITYframe = 263
    TDCBCSUSPA = 513 '2nd gen. touch devices
    TDCBCSUSPA_TE = 514
    TDCOMPACT = 515
    TDCBCKB = 516
    USB2LOGICDRIVE = 517
    TDHSCLAZ = 769 '3rd gen. Horizon
    TDPROTOUCHRFB = 770
    HSC_TP_RF_10 = 1025
    HSC_TP_RF = 1026
    HSTOUCH = 1027
    HSC_LAZ_P010 = 1028
    HSC_OV_MDF_4M2 = 1029
    SIMPLICITYFRAMECONTROL_BLE_MODULE = &H406
    LOGICDRIVE_PWR_SUPPLY = &H501
    'BOOTLOADERS have special IDs... all ids in this block are reserved for the bootlaoder..
    'IDs from higher block are shared with applications, so that each block will be unique for bootloader and applications
    BOOTLOADER_R8C = &HF01
    BOOTLOADER_STM32 = &HF02
    BOOTLOADER_FM3 = &HF03
    BOOTLOADER_FM4 = &HF04
    BOOTLOADER_STM8 = &HF05
    BOOTLOADER_NRF51 = &HF06
    'remember always to update the converstion function in the CCommunication.vb
End Enum
End Namespace
