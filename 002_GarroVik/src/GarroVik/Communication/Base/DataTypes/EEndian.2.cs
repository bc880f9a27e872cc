/*
 * Names byte order; Big, Little and UnknownEndian alias the same values. default(EEndian) is
 * BigEndian, not UNKNOWN.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes;
[EditorBrowsable(EditorBrowsableState.Always)]
public enum EEndian
{
    UNKNOWN = -1, // 0xFFFFFFFF
    BigEndian = 0,
    LittleEndian = 1,
    Big = BigEndian,
    Little = LittleEndian,
    UnknownEndian = UNKNOWN,
}
