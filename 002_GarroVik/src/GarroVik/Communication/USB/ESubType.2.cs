namespace GarroVik.Communication.USB
{
  /// <summary>
  /// Sub-types are numbered in hundreds per adapter family: 1xx serial chips, 2xx LogicLink, 3xx
  /// BabyLIN, 4xx others.
  /// </summary>
  public enum ESubType
  {
    UNKNOWN,
    CP210X = 101, // 0x00000065
    FTDI_D2XX = 102, // 0x00000066
    LOGICLINK_USB = 201, // 0x000000C9
    LOGICLINK_HID = 202, // 0x000000CA
    BABYLIN = 301, // 0x0000012D
    USNIFF = 401, // 0x00000191
    CHANTAL = 402, // 0x00000192
  }
}
