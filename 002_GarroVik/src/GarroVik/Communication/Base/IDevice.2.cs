using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;

namespace GarroVik.Communication.Base
{
    #region Interface

    /// <summary>
    /// Base interface for each communication interface
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    public interface IDevice
    {
        /// <summary>
        /// Opens the serial interface
        /// </summary>
        SCommunicationError InitSerialInterface ();

        /// <summary>
        /// Connects to the device
        /// </summary>
        SCommunicationError Connect ();

        /// <summary>
        /// Disconnects from the device
        /// </summary>
        SCommunicationError Disconnect ();

        /// <summary>
        /// Port wrapper used for all traffic to the device; Connect depends on InitSerialInterface
        /// having opened it.
        /// </summary>
        IPortWrapper Serial
        {
            get;
        }

        /// <summary>
        /// Distinct from IControlBox.IsOnline, which also checks readiness for commands.
        /// </summary>
        bool IsAlive ();
    }

    #endregion
}
