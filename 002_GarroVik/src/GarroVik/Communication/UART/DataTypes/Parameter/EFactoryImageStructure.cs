/*
 * Enumeration of three factory image layouts, numbered 0 to 2 in declaration order.
 */
namespace GarroVik.Communication.UART.DataTypes.Parameter
{
  public enum EFactoryImageStructure
  {
    PLAIN_NOHEADER_CRC,
    VERSION_CRC,
    LD2_STRUCTURE,
  }
}
