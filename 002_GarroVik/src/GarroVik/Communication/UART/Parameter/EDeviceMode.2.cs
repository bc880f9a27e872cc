/*
 * Enumeration of device modes with one member valued 1, so the default value 0 names no member.
 */
namespace GarroVik.Communication.UART.Parameter
{
  public enum EDeviceMode
  {
    DUMMY = 1,
  }
}
