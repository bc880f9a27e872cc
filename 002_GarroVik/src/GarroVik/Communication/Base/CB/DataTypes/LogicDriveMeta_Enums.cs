using System;
using System.ComponentModel;
using System.Linq;

namespace GarroVik.Communication.Base.CB.DataTypes
{
    #region Enumerations

    /// <summary>
    /// Lists the types of checksums that can be calculated upon the device memory
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    public enum EChecksumType : byte
    {
        /// <summary>
        /// Only the types marked available are expected from GetChecksum; the rest are reserved.
        /// </summary>
        NONE            = 0x00,     // default
        ADD_11          = 0x01,     // UINT8 not supported yet
        ADD_12          = 0x02,     // UINT16 available
        ADD_14          = 0x03,     // UINT32 available
        ADD_22          = 0x04,     // UINT16 available
        ADD_24          = 0x05,     // UINT32 available
        ADD_44          = 0x06,     // UINT32 available
        CRC_16          = 0x07,     // CRC-16 ARINC not supported yet
        CRC_16_CCITT    = 0x08,     // UINT32 CCITT 16 bit available
        CRC_32          = 0x09,     // UINT32 CRC 32 available
        USER_DEFINED    = 0xFF
    }

    /// <summary>
    /// Memory state of the DCD
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    [Flags ()]
    public enum EParameterTypes : int
    {
        /// <summary>
        /// Flags can be combined to select several parameter sets in one call.
        /// </summary>
        PARAMETER_GLOBAL                = 0x00000001, // functional parameters
        PARAMETER_FACTORY_OR_PRODUCTION = 0x00000002, // factory/production parameters (renamed from EYPSILON)
        PARAMETER_ADAPTIVE              = 0x00000004, // adaptive parameters (renamed from ADAPTIVE)

        /// <summary>
        /// Kept so the bit stays reserved; do not reuse 0x08.
        /// </summary>
        PARAMETER_SYSTEM                = 0x00000008, // OBSOLOTE, ignore //renamed from GLOBAL  (OBSOLOTE PARAMETER_LOCAL --> eeprom_factory_device.pfs)
        PARAMETER_RUNTIME               = 0x00000010, // runtime parameters (PARAMETER_RUNTIME          --> eeprom_factory_device.pfs)
        PARAMETER_HARDCODED             = 0x00000020, // Features set from Current Challenge + Remote Diagnosis stuffs (renamed from HARDCODED_PARAMETERCFG_ITEMNAME)
        PARAMETER_RUNTIME_ACL           = 0x00000040  // runtime parameters with flash property
    }

    /// <summary>
    /// Locations of the various kinds of data the DCD needs to communicate
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    public enum EDataLocation : byte
    {
        RAM                     = 0x00,
        PARAMETER_GLOBAL        = 0x01,
        ID                      = 0x02,
        PARAMETER_LOCAL         = 0x03,
        FAULT_MEMORY            = 0x04,
        FLASH                   = 0x05,
        PARAMETER_RUNTIME       = 0x06,
        EEPROM                  = 0x07,
        /// <summary>
        /// Production test locations sit at 0x10 and 0x11, leaving a gap after EEPROM.
        /// </summary>
        PRODUCTION_TEST_PARAMETER = 0x10,
        PRODUCTION_TEST_RESULTS = 0x11,

        /// <summary>
        /// 0x08 is not assigned here.
        /// </summary>
        FACTORY_PARAMETER       = 0x09,
        LOGICDRIVE_ADAPTIVE     = 0x0A,
    }

    /// <summary>
    /// Used to indicate the Dongle connection state 
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    public enum EDongleConnectionState
    {
        UNKNOWN         = 0,
        CONNECTED       = 1,
        DISCONNECTED    = 2,

    }

    /// <summary>
    /// Used to indicate the state of the Android data from Dongle is valid or not.
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    public enum EDongleFormat
    {
        UNKNOWN = 0,
        VALID = 1,

    }

    [EditorBrowsable (EditorBrowsableState.Always)]
    [Flags ()]
    public enum EMultiDeviceErrors : int
    {
        /// <summary>
        /// Flags; several errors can be set at once, and NONE means a clean search.
        /// </summary>
        NONE = 0x00000000,
        UNKNOWN = 0x00000001,
        DUPLICATE_TX_ADDRESS_ERROR = 0x00000002,
        DUPLICATE_RX_ADDRESS_ERROR = 0x00000004,
        DIFFERENT_NUMBER_OF_SLAVES_DETECTED = 0x00000008,
        DUPLICATE_NODE_ADDRESS_ERROR = 0x00000010
    }

    #endregion Enumerations
}
