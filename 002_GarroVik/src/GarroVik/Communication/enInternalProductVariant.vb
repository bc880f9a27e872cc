Namespace GarroVik.Communication
''' <summary>
''' Defines the product variants which are currently supported by the procon.
''' </summary>
''' <remarks>These values are only used inside the librarys ! In external plugins
''' use <see cref="enProductVariant"/>.</remarks>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Enum enInternalProductVariant As Integer
  ''' <remarks>
  ''' Product type for cbc and hsc cable version this product is used with basic variant.
  ''' </remarks>
  STANDARD = 0
  ''' <remarks>
  ''' Product type for cbc and hsc cable version this product is used with basic variant.
  ''' </remarks>
  COMPACT_STANDARD = 0
  ''' <remarks>
  ''' Product type for cbc and hsc cable version this product is used with basic variant.
  ''' </remarks>
  CBCSUSPA_STANDARD = 0
  ''' <remarks>
  ''' Product type for cbc and hsc cable version this product is used with basic variant.
  ''' </remarks>
  SMART_STANDARD = 0
  ''' <remarks>
  ''' Product type for cbc and hsc cable version this product is used with basic variant.
  ''' </remarks>
LIBERTYCONTROL_BASIC = 0
''' <summary>
''' Every member in this group equals 0. With aliased values, ToString and Enum.GetName on 0 return
''' only one of the names, and which one is not guaranteed, so compare values, not names.
''' </summary>
SMART_NEO_STANDARD = 0
  ''' <summary>
  ''' 0 is also the default of an unassigned variant, so an unset field reads as a member of this
  ''' group.
  ''' </summary>
  OFFICE_STANDARD__LIBERTYCONTROL_BASIC = 0
  PERSONAL = 0

  ''' <remarks>
  ''' Product type for cbc and hsc cable version. This product is used with compact_eco variant.
  ''' With the switch of a jumper an additional autentication is becoming compact_eco_plus.
  ''' </remarks>
  COMPACT_ECO = 1
  ''' <remarks>
  ''' Product variant for cbc and hsc cable version. This product is used with cbc_eco variant.
  ''' </remarks>
  CBCKB_ECO = 1
  ''' <summary>
  ''' Product variant for Flex_C.
  ''' </summary>
  FLEXC_TP = 1
  ''' <summary>
  ''' PRoduct variant for OFFICE light.
  ''' </summary>
  SMART_PLUS = 1
LIBERTYCONTROL_HM = 1
SMART_NEO_OV = 1
  ''' <summary>
  ''' The joined name is one more alias for 1. LIBERTYCONTROL_HM, CORPORATE and TOUCH_UI also equal
  ''' 1.
  ''' </summary>
  COMPACT_ECO__CBCKB_ECO__FLEXC_TP__SMART_PLUS__SMART_NEO_OV = 1
  CORPORATE = 1
  ''' <summary>
  ''' Equals enInternalProductVariant_HSTouch.TOUCH_UI (1).
  ''' </summary>
  TOUCH_UI = 1     'fuer Lift HS

  ''' <remarks>
  ''' Product type for cbc and hsc cable version. This product is used with compact_eco_plus variant.
  ''' </remarks>
  COMPACT_ECO_PLUS = 2
  ''' <remarks>
  ''' Product type for cbc and hsc cable version. This product is used with cbc_eco variant.
  ''' </remarks>
  CBCKB_ECO_PLUS = 2
  ''' <summary>
  ''' Product type for hsc cable version. This product is used with kb variant.
  ''' </summary>
  SMART_KB = 2
  FLEXC_MERCURY = 2
LIBERTYCONTROL_PLUS = 2
SMART_NEO_KB = 2
  ''' <summary>
  ''' Another alias for 2, the same value as every member in this group.
  ''' </summary>
  COMPACT_ECO_PLUS__CBCKB_ECO_PLUS__SMART_KB__FLEXC_MERCURY__SMART_NEO_KB = 2

  ''' <remarks>
  ''' Product type for cbc and hsc cable version. This product is used with compact_xl variant.
  ''' </remarks>
  COMPACT_SINGLE_HALL = 3
  ''' <summary>
  ''' Product type for hsc cable version. This product is used with compact_xl variant.
  ''' </summary>
  SMART_KB_PLUS = 3
SMART_NEO_SGA= 3
''' <summary>
''' 3 is the highest variant here. Of the per-product enums, only the COMPACT one goes up to 3.
''' </summary>
COMPACT_SINGLE_HALL__SMART_KB_PLUS__SMART_NEO_SGA=3
''' <summary>No variant; 012 (GarroVik.Core) names it; not in any 002 source, value chosen.</summary>
NONE = 9122
End Enum
End Namespace
