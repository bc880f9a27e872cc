/*
 * Interface to connect to a named COM port, send handset command bytes and disconnect.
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
