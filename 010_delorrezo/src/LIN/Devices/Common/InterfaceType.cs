namespace de.lorrezo.LIN.Devices.Common
{
    /// <summary>
    /// Choice of native interface the device layer talks to.
    /// </summary>
    public enum InterfaceType
    {
        BL, BLC, SDF
    }
} // END namespace de.lorrezo.LIN.Devices.Common
