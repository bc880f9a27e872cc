/*
 * Enumeration of port kinds, where UNKNOWN is 0 and so is the default.
 */
namespace GarroVik.Communication.USB
{
  public enum EPortType
  {
    UNKNOWN,
    USB,
    SERIAL,
  }
}
