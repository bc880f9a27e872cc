/*
 * Byte order as 0 or 1, with -1 meaning not yet known.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes; 

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EEndian {
    UNKNOWN = -1,
    BigEndian = 0x00,
    LittleEndian = 0x01
}
