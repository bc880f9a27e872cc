using GarroVik.Communication.Wrapper.Base.DataTypes;
using System.ComponentModel;

namespace GarroVik.Communication.Wrapper.Interfaces
{
    /// <summary>
    /// This Interface defines the properties and methods that can indetify a port amd a port back
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public interface IPortIdentifier
    {
        #region properties
        /// <summary>
        /// Gets the port name. [E.g. COM1]
        /// </summary>
        string PortName
        {
            // This is get-only here. IPortWrapper redeclares PortName with a setter.
            get;
        }

        /// <summary>
        /// Gets the port type.
        /// </summary>
        EPortType PortType
        {
            get;
        }

        /// <summary>
        /// Gets the hash ID. (probably unique)
        /// </summary>
        int HashID
        {
            // HashID is an int and is documented only as probably unique. Compare Identification
            // as well before treating two ports as the same.
            get;
        }

        /// <summary>
        /// Gets the indetification of the port (probably original brendid) to find the exact port.
        /// </summary>
        string Identification
        {
            get;
        }

        #endregion

    }
}
