namespace GarroVik.Communication.Wrapper.DataTypes
{
    /// <summary>
    /// Defines how ports detected by Port-wrapper
    /// </summary>
    public enum EPortDetectionMethod
    {
        /// <summary>
        /// Windows Management aka WMI-Method.
        /// Detection of recently plugged-in PnPEntity devices.
        /// </summary>
        WMI_PnPEntity = 1,
        /// <summary>
        /// Numbering starts at 1, so default(EPortDetectionMethod) is 0 and is not a defined
        /// method.
        /// </summary>
        WMI_SerialPort = 2,
        SerialPort_PortNames = 3,        
    }
}
