Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace Garrovik.Communication
''' <summary>
''' Each member copies a value from enInternalProductVariant, for example COMPACT_ECO = 1, so the
''' second member is 1. A value can therefore be cast directly between the two enums, and
''' renumbering there also changes these members.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
<ComVisible(True)>
Public Enum enInternalProductVariantenInternalProductVariantCombined

   ''' <summary>
   ''' Initially developed with the FirstMC compact.
   ''' Used in: Compact Single hall.
   ''' </summary>
   OFFICE_STANDARD__LIBERTYCONTROL_BASIC = enInternalProductVariant.COMPACT_STANDARD

   ''' <summary>
   ''' Initially developed with the Compact ECO 
   '''   => Compact ECO V2.31 / Compact ECO+ V2.31
   '''   => cbcRENLATIX Eco
   ''' </summary>
   COMPACT_ECO__CBCKB_ECO__FLEXC_TP__SMART_PLUS__SMART_NEO_OV = enInternalProductVariant.COMPACT_ECO


   ''' <summary>
   ''' Initially developed with the Compact ECO PLUS
   '''   => cbcRENLATIX ECO PLUS 
   '''   => Compact ECO V2.38/2.39 (v2.39 probably merged/renamed to COMPACT ECO V3.x)
   ''' </summary>
   COMPACT_ECO_PLUS__CBCKB_ECO_PLUS__SMART_KB__FLEXC_MERCURY__SMART_NEO_KB = enInternalProductVariant.COMPACT_ECO_PLUS

   ''' <summary>
   ''' Initially developed with the Compact single HALL
   ''' </summary>
   COMPACT_SINGLE_HALL__SMART_KB_PLUS = enInternalProductVariant.COMPACT_SINGLE_HALL

End Enum
End Namespace
