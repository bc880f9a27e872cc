namespace GarroVik.Communication.Base
{
    using DataTypes;
    using Wrapper.Interfaces;

    /// <summary>
    /// EditorBrowsableState.Always keeps this type listed in IntelliSense for code that references
    /// the library; the other types here carry the same attribute.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public interface IDevice
    {
        SCommunicationError InitSerialInterface();

        SCommunicationError Connect();
        SCommunicationError Disconnect();

        //Refresh interface for Port Settings, in case of global ones (OBD, LinkAPI etc.) the serial port is initialized with the initial values (COMx,19200)
        //We call it on each operation to ensure the port is configured properly with the correct port/baudrate settings
        IPortWrapper Serial
        {
            get;
        }

        bool IsAlive();
}
}
