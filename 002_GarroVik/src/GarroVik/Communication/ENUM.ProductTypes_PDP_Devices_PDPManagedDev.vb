Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace GarroVik.Communication


#Region "enInternalProductVariantenInternalProductVariantCombined "
  <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
  <ComVisible(True)>
  Public Enum enInternalProductVariantenInternalProductVariantCombined
        ''' <summary>
        ''' Implicit values 0 to 3. The variant enums below give the names listed here the same
        ''' numbers, e.g. SMART_KB = 2 and SMART_NEO_KB = 2 match member 2, so reordering these
        ''' members breaks that match.
        ''' </summary>
        OFFICE_STANDARD__LIBERTYCONTROL_BASIC 'enProductType.BASICS, enProductType.Liberty
        COMPACT_ECO__CBCKB_ECO__FLEXC_TP__SMART_PLUS__SMART_NEO_OV 'enProductType.CBCSUSPA,enProductType.LogicDrive, enProductType.Flex_C, enProductType.SMART_2, enProductType.SMART_NEO 
        COMPACT_ECO_PLUS__CBCKB_ECO_PLUS__SMART_KB__FLEXC_MERCURY__SMART_NEO_KB 'enProductType.COMPACT_2, enProductType.CBCKB, enProductType.SMART_2, enProductType.Flex_LAZ, enProductType.SMART_NEO_PRO    ' SMART_NEO has ne main PCB enProductType.SMART_NEO (contains only 12V for Motor)
        COMPACT_SINGLE_HALL__SMART_KB_PLUS__SMART_NEO_SGA 'enProductType.CBCTP, enProductType.SMART_2

    End Enum
#End Region

	''' <summary>
	''' Product list including setup and test systems.<br/>
	''' All hardware revisions consider.<br/>
	''' This enum contains any type that may be detected by PC communication.<br/>
	''' It corresponds to the numbers programmed in the UC via linker file
	''' </summary>
	''' <remarks>When you add something here, do also take care to include this</remarks>
	<EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
	<ComVisible(True)>
    Public Enum enProductType
      ''' <summary>
      ''' Numbers must match those programmed into the UC. Values come in blocks by high byte: 1 to
      ''' 20, then from 257 (&amp;H101), 513 (&amp;H201), 769 (&amp;H301), 1025 (&amp;H401), 1281
      ''' (&amp;H501) and 3841 (&amp;HF01).
      ''' </summary>
      UNKNOWN = 0
      BASICS = 1
      CBCSUSPA = 2
      COMPACT_3 = 3
      COMPACT_2 = 4
      CBCKB = 5
      SMART_2 = 6
      LOGICDRIVE = 7
      LOGICDRIVE_KB = 8
      SMART_NEO = 9
      SMART_NEO_PRO = 10
      SMART_NEO_V2 = 11
      SMART_NEO_PRO_V2 = 12
      ''' <summary>
      ''' Only the two *_GENERIC members carry GenericProductType.
      ''' </summary>
      <Communication.GenericProductType>
      DMS_GENERIC = 13
      DMS_DMD500 = 14
      DMS_DMD660 = 15
      DMS_DMG90 = 16
      <Communication.GenericProductType>
      DM_INLINE_GENERIC = 17
      DM_INLINE_SINGLESTAGE = 18
      DM_INLINE_DUALSTAGE = 19
      SMART_NEO_3G = 20
      Flex_C = 257
      Flex_LAZ = 258
      Flex_B = 259
      CBCLIMOSS4 = 260
      CBCTP = 261
      LIBERTY = 262
      SIMPLICITYframe = 263
      VICI_ABF = 264                               'See item 20397
      TDCBCSUSPA = 513
      TDCBCSUSPA_TE = 514
      TDCOMPACT = 515
      TDCBCKB = 516
      USB2LOGICDRIVE = 517
      TDHSCLAZ = 769
      TDPROTOUCHRFB = 770
      HSC_TP_RF_10 = 1025
      HSC_TP_RF = 1026
      HSTOUCH = 1027
      HSC_LAZ_P010 = 1028
      HSC_OV_MDF_4M2 = 1029
      SIMPLICITYFRAMECONTROL_BLE_MODULE = 1030
      DMUI_TOUCH_BASIC = 1031                  '21812
      DMUI_TOUCH_COMFORT = 1032
      DMUI_EASY2MOVE = 1033
      DMUI_INTERFACE_BOX = 1034
      DMUI_HSU = 1035
      HS_TOUCH_FX_GD32_UART = 1036
      HS_TOUCH_FX_GD32_LIN = 1037
      LOGICDRIVE_PWR_SUPPLY = 1281
      BOOTLOADER_R8C = 3841
      BOOTLOADER_STM32 = 3842
      BOOTLOADER_FM3 = 3843
      BOOTLOADER_FM4 = 3844
      BOOTLOADER_STM8 = 3845
      BOOTLOADER_NRF51 = 3846
      BOOTLOADER_RL78G13 = 3847
      BOOTLOADER_RL78G14 = 3848
      BOOTLOADER_TLE_MISADEX = 3849
      BOOTLOADER_STM8S005_LIN = 3850
      BOOTLOADER_MISADEX_LIN = 3851
      BOOTLOADER_MISADEX_UART = 3852
  End Enum

#Region "enInternalProductVariant_SMART "
  ''' <summary>
  ''' Smart 2 Product variant
  ''' </summary>
  ''' <remarks></remarks>
  <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
  <ComVisible(True)>
  Public Enum enInternalProductVariant_SMART
    ''' <summary>
    ''' SMART_PLUS, SMART_KB and SMART_KB_PLUS keep values 1 to 3, equal to their members in the
    ''' combined variant enum.
    ''' </summary>
    STANDARD = 0
    SMART_PLUS = 1
    SMART_KB = 2
    SMART_KB_PLUS = 3

  End Enum

  ' SMART Neo has a separated Main and Handset PCB - no business logic is done by handset
  <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
  <ComVisible(True)>
  Public Enum enInternalProductVariant_SMARTneo
    ''' <summary>
    ''' SMART_NEO_OV, SMART_NEO_KB and SMART_NEO_SGA keep values 1 to 3, as in the combined variant
    ''' enum.
    ''' </summary>
    STANDARD = 0
    SMART_NEO_OV = 1
    SMART_NEO_KB = 2
    SMART_NEO_SGA = 3
  End Enum

#End Region

#Region " enInternalProductVariant_Liberty"
  <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
  <ComVisible(True)>
  Public Enum enInternalProductVariant_Liberty
    ''' <summary>
    ''' Only LIBERTYCONTROL_BASIC appears in the combined variant enum, with the same value 0.
    ''' </summary>
    LIBERTYCONTROL_BASIC = 0
    LIBERTYCONTROL_HM = 1
    LIBERTYCONTROL_PLUS = 2
  End Enum
#End Region

#Region "enInternalProductVariant_Standard"
  ''' <summary>
  '''  Standard products like CBCRenlatix, Compact, CBCKB...
  ''' </summary>
  <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
  <ComVisible(True)>
  Public Enum enInternalProductVariant_Standard
    STANDARD = 0
  End Enum
#End Region

End Namespace
