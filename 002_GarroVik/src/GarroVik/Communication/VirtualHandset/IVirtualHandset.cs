/*
 * Connects by COM port name, sends raw handset command bytes and disconnects, each call returning
 * an SCommunicationError.
 */
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.VirtualHandset
{
    public interface IVirtualHandset
    {
        SCommunicationError Connect(string ComPort);
        SCommunicationError Disconnect();
        SCommunicationError SendHandsetCommand(byte[] aData);
    }
}
