' Names handset types with consecutive values 0 to 12 in declaration order. HSTYPE_4M2, at 0, is
' the default for any unset field.
Namespace Garrovik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Enum enHandsetType
   HSTYPE_4M2 = 0
   HSTYPE_4M4 = 1
   HSTYPE_6M2 = 2
   HSTYPE_6M4 = 3
   HSTYPE_HSF_4M2 = 4
   HSTYPE_HSF_4M4 = 5
   HSTYPE_HSCW_4M2 = 6
   HSTYPE_HSCW_4M4 = 7
   HSTYPE_HSC_LAZ = 8
   HSTYPE_PROTOUCH_RF = 9
   HSTYPE_PROTOUCH_CABLE = 10
   HSTYPE_HSCKB_KI = 11
   HSTYPE_SERIAL_115KB = 12

End Enum
End Namespace
