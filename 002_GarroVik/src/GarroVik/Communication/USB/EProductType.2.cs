/*
 * Enumeration of product kinds numbered from 0, where UNKNOWN is the default.
 */
namespace GarroVik.Communication.USB
{
  public enum EProductType
  {
    UNKNOWN,
    SERIALPORT,
    USB_SERIALPORT,
    LOGICLINK_LIN_TUNNEL,
    LOGICLINK_USB,
    BABYLIN_LIN,
    USNIFF,
    CHANTAL,
  }
}
