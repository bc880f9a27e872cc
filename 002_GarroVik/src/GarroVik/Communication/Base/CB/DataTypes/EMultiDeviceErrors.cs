using System;

namespace GarroVik.Communication.Base.CB.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    [Flags]
    public enum EMultiDeviceErrors 
    {
        /// <summary>
        /// Flags: several errors can be set together, so test bits with a mask rather than
        /// equality.
        /// </summary>
        NONE = 0x00,
        UNKNOWN = 0x01,
        DUPLICATE_TX_ADDRESS_ERROR = 0x02,
        DUPLICATE_RX_ADDRESS_ERROR = 0x04,
        DIFFERENT_NUMBER_OF_SLAVES_DETECTED = 0x08,
        DUPLICATE_NODE_ADDRESS_ERROR = 0x10
    }
}
