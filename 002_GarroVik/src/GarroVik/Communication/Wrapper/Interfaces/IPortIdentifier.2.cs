using System;
using System.ComponentModel;
using GarroVik.Communication.Wrapper.Base.DataTypes;

namespace GarroVik.Communication.Wrapper.Interfaces
{
    /// <summary>
    /// Interface to identify communication ports made with the IPortWrapper
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public interface IPortIdentifier
    {
        /// <summary>
        /// Port name of the communication port e.g. COM1
        /// </summary>
        String PortName { get; }

        /// <summary>
        /// Lets callers tell wrapper kinds apart without a type check on the implementing class.
        /// </summary>
        EPortType PortType { get; }

        /// <summary>
        /// Returns an unique identification number. <see cref="PortName"/> is used for identification.
        /// </summary>
        int HashID { get; }

        /// <summary>
        /// Information for the user.
        /// Which identifies a communication port better than <see cref="PortName"/> alone.
        /// </summary>
        String Identification { get; }
    }
}
