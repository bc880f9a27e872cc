using System.ComponentModel;

namespace GarroVik.Communication.UART.Accessory.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EHandsetType
{
    /// <summary>
    /// Values 0 to 11 are the parallel family. Only HSTYPE_SERIAL_115KB (12) is SERIAL_115K.
    /// </summary>
    HSTYPE_4M2 = 0,
    HSTYPE_4M4 = 1,
    HSTYPE_6M2 = 2,
    HSTYPE_6M4 = 3,
    HSTYPE_HSF_4M2 = 4,
    HSTYPE_HSF_4M4 = 5,
    HSTYPE_HSCW_4M2 = 6,
    HSTYPE_HSCW_4M4 = 7,
    HSTYPE_HSC_LAZ = 8,
    HSTYPE_PROTOUCH_RF = 9,
    HSTYPE_PROTOUCH_CABLE = 10,
    HSTYPE_HSCKB_KI = 11,
    HSTYPE_SERIAL_115KB = 12
}
