namespace GarroVik.Communication.CAN.DataTypes
{
    /// <summary>
    /// defines the systemstate 
    /// DRVSTATE_SLAVE - State is SLAVE, means autostart executed without any error
    /// DRVSTATE_NORMOP - NORMAL OPERATION State, motordata set in CanControl GUI and received after sending "LOGICdrive_CMD_SYSTEMSTATE_NORMALOP"
    ///                   command
    /// DRVSTATE_UNREFERENCED - State is SLAVE, means a reset is executed but no calibration drive is done yet
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum ESystemStateLOGICdrive
    {
        /// <summary>
        /// The summary names these DRVSTATE_*, while the members use CMD_SYSTEMSTATE_*; the numeric
        /// values 0 to 2 are what is exchanged.
        /// </summary>
        CMD_SYSTEMSTATE_SLAVE = 0,
        CMD_SYSTEMSTATE_NORMOP = 1,
        CMD_SYSTEMSTATE_UNREFERENCED = 2
    }
}
