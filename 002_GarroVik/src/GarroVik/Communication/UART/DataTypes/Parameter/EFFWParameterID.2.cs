/*
 * Enumeration holding one parameter identifier, whose numeric value is 18000.
 */
namespace GarroVik.Communication.UART.DataTypes.Parameter
{
  public enum EFFWParameterID
  {
    FW18000_DUMMY1 = 18000, // 0x00004650
  }
}
