Namespace GarroVik.Communication
''' <summary>
''' Defines the product types which is currently supported by the procon.
''' </summary>
''' <remarks>These values are only used inside the librarys ! In external plugins
''' use <see cref="enProductType"/>.</remarks>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
<System.Runtime.InteropServices.ComVisible(True)> _
Public Enum enInternalProductType As Integer
  ''' <summary>
  ''' Product type not defined
  ''' </summary>
  NotDefined = -1
  ''' <summary>
  ''' Product type is unknown
  ''' </summary>
  UNKNOWN = 0
  ''' <summary>
  ''' Office agiltec lift hardware
  ''' </summary>
  ''' <remarks>Do NOT delete - needed for factory comminication</remarks>
  BasicS
  ''' <summary>
  ''' CompactCH.
  ''' </summary>
  CBCSUSPA
  ''' <summary>
  ''' Product type for cbc and hsc cable version this product is used with basic variant and 
  ''' compact_eco variant.With the switch of a jumper an additional autentication is becoming compact_eco_plus.
  ''' </summary>
  COMPACT_3
  ''' <summary>
  ''' Product type for cbc and hsc radiofrequency version
  ''' </summary>
  COMPACT_2
  ''' <summary>
  ''' Product type for hsc cable version
  ''' </summary>
  CBCKB
  ''' <summary>
  ''' Product type for cbc and hsc radiofrequency version
  ''' </summary>
  SMART_2
  ''' <summary>
  ''' Product type for cbc and hsc radiofrequency version
  ''' </summary>
  LOGICDRIVE
  ''' <summary>
  ''' product type for hsc cable version
  ''' </summary>
  LOGICDRIVE_KB
  ''' <summary>
  ''' From here values are implicit: SMART_NEO is 9 and SMART_NEO_3G is 20. Inserting anywhere above
  ''' renumbers every later member.
  ''' </summary>
  SMART_NEO
  SMART_NEO_PRO
  SMART_NEO_2G
  SMART_NEO_PRO_2G
  ''' <summary>
  ''' Only DMS_GENERIC (13) and DM_INLINE_GENERIC (17) carry GenericProductType; the specific models
  ''' after them do not.
  ''' </summary>
  <GenericProductType()> DMS_GENERIC
  DMS_DMD500
  DMS_DMD660
  DMS_DMG90
  <GenericProductType()> DM_INLINE_GENERIC
  DM_INLINE_SINGLESTAGE
  DM_INLINE_DUALSTAGE
  SMART_NEO_3G

  ''' <summary>
  ''' Explicit values from &amp;H101 keep these fixed while the implicit block grows. That block
  ''' must stay below 257, because VB accepts a duplicate value without complaint. &amp;H104 and
  ''' &amp;H105 have no member.
  ''' </summary>
  Flex_C = &H101 'Flex_C will have SMART_NEO hardware
  Flex_LAZ = &H102
  Flex_B = &H103

  ''' <summary>
  ''' Continues the explicit numbering at &amp;H106 after the unused &amp;H104 and &amp;H105.
  ''' </summary>
  LIBERTY = &H106 'Liberty 1st Generation mit CBCSUSPA-Hardware (verbaut sind aber nur 2 Achsen im Prinzip ist es eine CBCSUSPA).
  SIMPLICITYframe = &H107 ' Simplicity Frame
  VICI_ABF = &H108
  ''' <summary>Names clsProductVariant uses for the second generation.</summary>
  SMART_NEO_V2 = SMART_NEO_2G
  SMART_NEO_PRO_V2 = SMART_NEO_PRO_2G
  ''' <summary>Product types 012 (GarroVik.Core) names; not in any 002 source, values chosen.</summary>
  BL = 9102
  AF = 9101
End Enum
End Namespace
