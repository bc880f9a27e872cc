/*
 * Enumeration of five parameter identifiers whose values run consecutively from 17000 to 17004.
 */
namespace GarroVik.Communication.UART.DataTypes.Parameter
{
  public enum EFactoryPCParameterID
  {
    PC17000_DUMMY1 = 17000, // 0x00004268
    PC17001_DUMMY2 = 17001, // 0x00004269
    PC17002_DUMMY3 = 17002, // 0x0000426A
    PC17032_DUMMY4 = 17003, // 0x0000426B
    PC17004_DUMMY5 = 17004, // 0x0000426C
  }
}
