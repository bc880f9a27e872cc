namespace GarroVik.Communication.Wrapper.DataTypes
{
    /// <summary>
    /// Enumeration to hold the targets for automatic detecting of serial ports
    /// </summary>
    public enum EPortDetectionMethod
    {
        /// <summary>
        /// WMI - PnPEntity = HSUSB ... DORTERIO assumption
        /// </summary>
        WMI_PnPEntity = 1,
        /// <summary>
        /// WMI - SerialPort = DCON ... USB assumption
        /// </summary>
        WMI_SerialPort = 2,
        /// <summary>
        /// System.IO.Ports.SerialPort.GetPortNames() = Logiclink ... Serial assumption
        /// </summary>
        SerialPort_PortNames = 3,

        // Names 009 uses that no 002 source defines. Values are chosen, not from a device.
        INSTALL_INFORMATION = 28672,
    }
}
