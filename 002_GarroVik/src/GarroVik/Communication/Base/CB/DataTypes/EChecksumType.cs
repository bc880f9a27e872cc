/*
 * Checksum kinds, stored as a single byte. NONE is zero, the fixed kinds run from 0x01 to 0x09,
 * and USER_DEFINED takes the top value 0xFF.
 */
namespace GarroVik.Communication.Base.CB.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EChecksumType : byte
    {
        NONE        = 0x00,
        ADD_11      = 0x01,
        ADD_12      = 0x02,
        ADD_14      = 0x03,
        ADD_22      = 0x04,
        ADD_24      = 0x05,
        ADD_44      = 0x06,
        CRC_16      = 0x07,
        CRC_16_CCITT= 0x08,
        CRC_32      = 0x09,
        USER_DEFINED= 0xFF
    }
}
