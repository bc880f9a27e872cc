' Names product variants where several members share each of the values 0 to 3, so one number
' stands for different variants on different products. Because the members are aliases, ToString
' on a value returns one of the equal names, not necessarily the intended one, so compare by value
' rather than by name.
Imports System.ComponentModel
Imports System.Runtime.InteropServices


Namespace Garrovik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
<ComVisible(True)>
Public Enum enInternalProductVariant
   STANDARD = 0
   COMPACT_STANDARD = 0
   CBCSUSPA_STANDARD = 0
   SMART_STANDARD = 0
   LIBERTYCONTROL_BASIC = 0
   SMART_NEO_STANDARD = 0
   OFFICE_STANDARD__LIBERTYCONTROL_BASIC = 0

   COMPACT_ECO = 1
   CBCKB_ECO = 1

   FLEXC_TP = 1    'added 28.06.2017
   SMART_PLUS = 1
   LIBERTYCONTROL_HM = 1
   SMART_NEO_OV = 1

   COMPACT_ECO__CBCKB_ECO__FLEXC_TP__SMART_PLUS__SMART_NEO_OV = 1

   COMPACT_ECO_PLUS = 2
   CBCKB_ECO_PLUS = 2

   SMART_KB = 2
   FLEXC_MERCURY = 2      'added 09.05.2017
   LIBERTYCONTROL_PLUS = 2
   SMART_NEO_KB = 2

   COMPACT_ECO_PLUS__CBCKB_ECO_PLUS__SMART_KB__FLEXC_MERCURY__SMART_NEO_KB = 2

   COMPACT_SINGLE_HALL = 3
   SMART_KB_PLUS = 3
   SMART_NEO_SGA = 3

   COMPACT_SINGLE_HALL__SMART_KB_PLUS__SMART_NEO_SGA = 3

End Enum
End Namespace
