/*
 * Int-backed device modes whose single member, DUMMY, equals 1.
 */
namespace GarroVik.Communication.UART.Parameter
{
      public enum EDeviceMode : int
    {
        DUMMY = 1
    }
}
