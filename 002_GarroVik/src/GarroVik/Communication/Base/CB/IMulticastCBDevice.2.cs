/*
 * Adds multicast to a control box: read-only support and active flags, the send address, a
 * settable shared container, and a pause switch. Connect and disconnect come with or without a
 * list of peer control boxes, and there is a unicast reconnect. PreMulticastWrite prepares the
 * buffer for a memory location before the transmit, and ExecuteUnlockResource takes the XCP
 * resource to unlock. ChunkSize and BulkReadTimeout are read-only here.
 */
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarroVik.Communication.Base.CB
{
    [EditorBrowsable (EditorBrowsableState.Always)]
    public interface IMulticastCBDevice : IControlBox
    {
        bool MulticastSupport
        {
            get;
        }

        /// <summary>
        /// This redeclares IControlBox.MulticastActive. Both are get-only, so one public property
        /// in an implementation satisfies both.
        /// </summary>
        bool MulticastActive
        {
            get;                      
        }

        byte[] MultiCastSendAddress
        {
            get;
        }

        MulticastCBContainerBase Container
        {
            get; set;
        }

        bool PauseMulticastCommunication 
        { 
            get; set;
        }

        IPortWrapper SerialPort 
        { 
            get; 
        }

        bool UnicastRetryOnFail
        {
            get; set;
        }

        int ChunkSize
        {
            get;
        }

        /// <summary>
        /// Creates the 0x5A buffer for a multicast write before the transmit
        /// </summary>
        /// <param name="EDataLocation">Memory Type Enum</param>
        /// <returns>A <see cref="SCommunicationError"/> that holds the resulting error level</returns>
        SCommunicationError PreMulticastWrite(EDataLocation EDataLocation);

        SCommunicationError MulticastConnect();

        SCommunicationError MulticastDisconnect();

        /// <summary>
        /// This overload takes the peer control boxes explicitly; the one above takes no list.
        /// </summary>
        SCommunicationError MulticastConnect(List<IMulticastCBDevice> lstControlBoxes);

        SCommunicationError MulticastDisconnect(List<IMulticastCBDevice> lstControlBoxes);

        SCommunicationError UnicastReconnect();

        SCommunicationError ExecuteUnlockResource(ControlBoxXCP.ERESOURCE ERessourceToUnlock);

        int BulkReadTimeout
        {
            get;
        }
    }
}
