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
        DUPLICATE_NODE_ADDRESS_ERROR = 0x10,

        // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
        // Bit 30 marks them (with their own bits 16 and up), so no existing flag test matches them and the
        // names of the existing values do not change; X | marker keeps the flags of X for the tests.
        CANErrorBusWarning = 0x40010000,
        DirectBusCollision = 0x40020000,
        DoubleReports_LINXCPCklasse = 0x40030000,
        DoubleReports_XCPOnCAN = 0x40040000,
        LINErrorBusWarning = 0x40050000,
        NoReports_XXPOnHighCAN = 0x40060000,
        NonConsistentlyReports_XCPOnCAN = 0x40070000,
        STD_Error = 0x40080000,
    }
}
