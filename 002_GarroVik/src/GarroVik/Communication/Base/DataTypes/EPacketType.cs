using System;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes
{
    /// <summary>
    /// Type of Data Package
    /// 0x00 - Unknown
    /// 0x01 - Invalid Message
    /// 0x02 - Success Message
    /// 0x03 - Error Message
    /// 0x04 - Data Packet
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EPacketType
    {
        /// <summary>
        /// Values are the byte codes listed in the summary; renumbering changes how packets are
        /// classified.
        /// </summary>
        UNKNOWN = 0x00,
        INVALID_PACKET = 0x01,
        SUCCESS_MESSAGE = 0x02,
        ERROR_MESSAGE = 0x03,
        DATA_PACKET = 0x04,
    }
}
