' Handset kinds are numbered implicitly from HSTYPE_4M2 = 0 upward, each one above the previous.
Namespace GarroVik.Communication


  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
  Public Enum enHandsetType As Integer
    HSTYPE_4M2 = 0
    HSTYPE_4M4
    HSTYPE_6M2
    HSTYPE_6M4
    HSTYPE_HSF_4M2
    HSTYPE_HSF_4M4
    HSTYPE_HSCW_4M2
    HSTYPE_HSCW_4M4
    HSTYPE_HSC_LAZ
    HSTYPE_PROTOUCH_RF
    HSTYPE_PROTOUCH_CABLE
    HSTYPE_HSCKB_KI
    ''' <summary>
    ''' HSTYPE_SERIAL_115KB is 12, a number that depends on every member listed before it.
    ''' </summary>
    HSTYPE_SERIAL_115KB
  End Enum
End Namespace
