/*
 * Extends IControlBox with multicast: capability and state flags, the send address, a shared
 * container, and a pause flag. It adds connect and disconnect either alone or over a list of
 * boxes, a unicast reconnect, a chunk size, a bulk read timeout, and resource unlock.
 */
namespace GarroVik.Communication.Base.CB
{
    using ControlBoxXCP;
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.Wrapper.Interfaces;
    using System.Collections.Generic;

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public interface IMulticastCBDevice : IControlBox, IDevice
    {
        bool MulticastSupport { get; }
        /// <summary>
        /// This has the same signature as IControlBox.MulticastActive, so the declaration hides it.
        /// An implementing class can satisfy both with one property.
        /// </summary>
        bool MulticastActive { get; }
        byte[] MultiCastSendAddress { get; }

        MulticastCBContainerBase Container { get; set; }

        bool PauseMulticastCommunication { get; set; }
        SCommunicationError PreMulticastWrite(CB.DataTypes.EDataLocation EDataLocation);
        SCommunicationError MulticastConnect();
        SCommunicationError MulticastDisconnect();
        SCommunicationError MulticastConnect(List<IMulticastCBDevice> lstControlBoxes);
        SCommunicationError MulticastDisconnect(List<IMulticastCBDevice> lstControlBoxes);
        IPortWrapper SerialPort { get; }
        SCommunicationError UnicastReconnect();
        bool UnicastRetryOnFail { get; set; }
        int ChunkSize { get; }
        int BulkReadTimeout { get; }

        SCommunicationError ExecuteUnlockResource(ERESOURCE ERessourceToUnlock);
            
    }
}
