/*
 * Enumerates bus types as int values; UNKNOWN is zero, the default of an unset field.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes
{
    [EditorBrowsable (EditorBrowsableState.Always)]
    public enum EBUSType : int
    {
        UNKNOWN = 0x00000000,

        UART = 0x00000001,

        CAN = 0x00000002,

        LIN = 0x00000003,

        LL = 0x00000004,
    }

}
