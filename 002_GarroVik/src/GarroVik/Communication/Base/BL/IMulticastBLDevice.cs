/*
 * Adds multicast to a bootloader device: it reports whether multicast is supported or active, and
 * holds a send address and a settable shared container. It also connects to and disconnects from a
 * list of peer bootloaders, and folds each device's response bytes into one worst response.
 */
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarroVik.Communication.Base.BL
{
    [EditorBrowsable (EditorBrowsableState.Always)]
    public interface IMulticastBLDevice : IBootloader
    {
        bool MulticastSupport
        {
            get;
        }

        bool MulticastActive
        {
            get;                      
        }

        byte[] MultiCastSendAddress
        {
            get;
        }

        MulticastBLContainer Container
        {
            get; set;
        }

        IPortWrapper SerialPort 
        { 
            get; 
        }

        /// <summary>
        /// This is redeclared get-only, so through this interface the settable
        /// IBootloader.ReadTimeout is hidden, and setting it needs an IBootloader reference.
        /// </summary>
        int ReadTimeout
        {
            get;
        }

        SCommunicationError MulticastConnect(List<IMulticastBLDevice> lstBootloader);

        SCommunicationError MulticastDisconnect(List<IMulticastBLDevice> lstBootloader);

        SCommunicationError UnicastReconnect();

        bool CheckMultiCastResponse(Dictionary<IMulticastBLDevice, List<byte>> dicResponse, out List<byte> lstWorstRespone);
    }
}
