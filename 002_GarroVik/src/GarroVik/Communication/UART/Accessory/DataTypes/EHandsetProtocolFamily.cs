using System.ComponentModel;

namespace GarroVik.Communication.UART.Accessory.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EHandsetProtocolFamily
{
    /// <summary>
    /// UNKNOWN = 0 is the default until the handset family has been determined.
    /// </summary>
    UNKNOWN = 0,
    /// <summary>
    /// Old handset types, i.e. HSTYPE_4M2 .. HSTYPE_HSCKB_KI
    /// </summary>
    PARALLEL,
    /// <summary>
    /// new handset type, i.e. HSTYPE_SERIAL_115KB
    /// </summary>
    SERIAL_115K
}
