namespace GarroVik.Communication.Base.CB.DataTypes
{
    /// <summary>
    /// ControlBox Data Location enum
    /// This enum switches the different address of a device
    /// Only used in 5.9
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EDataLocation : byte
    {
        /// <summary>
        /// RAM
        /// </summary>
        RAM                     = 0,

        /// <summary>
        /// GOLBAL Parameter
        /// </summary>
        PARAMETER_GLOBAL        = 1,

        /// <summary>
        /// ID
        /// </summary>
        ID                      = 2,

        /// <summary>
        /// LOCAL Parameter
        /// </summary>
        PARAMETER_LOCAL         = 3,

        /// <summary>
        /// FAULT MEMORY
        /// </summary>
        FAULT_MEMORY            = 4,

        /// <summary>
        /// FLASH
        /// </summary>
        FLASH                   = 5,

        /// <summary>
        /// Runtime parameters
        /// </summary>
        PARAMETER_RUNTIME       = 6,

        /// <summary>
        /// EEPROM
        /// </summary>
        EEPROM                  = 7,

        /// <summary>
        /// Production Test Parameters
        /// </summary>
        PRODUCTION_TEST_PARAMETER = 16,

        /// <summary>
        /// Production Test Readout results
        /// </summary>
        PRODUCTION_TEST_RESULTS   = 17,

        /// <summary>
        /// Factory Parameters
        /// </summary>
        FACTORY_PARAMETER         = 9, 

        /// <summary>
        /// Adaptive Parameters / LogicDrive 
        /// </summary>
        LOGICDRIVE_ADAPTIVE       = 10,
        LOCAL_SETTINGS = 0x12,
        NVDATA = 0x13,
        RAM_DATA = 0x14,
        eLocMFS_NonSensitive = 0x15,

        // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
        DL_EXTERN = 224,
        DONGLE_DATA = 225,
        DongleData = 226,
        EXTERNAL_RAM = 227,
        FACTORY = 228,
        FactoryImage = 229,
        LCL = 230,
        NONE = 231,
        PIG_SERVICE = 232,
        eDL_RAM = 233,
    }
}
