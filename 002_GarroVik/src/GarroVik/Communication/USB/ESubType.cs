/*
 * Subtype codes grouped by hundreds: 101–102, 201–202, 301, 401–402 and 501–502, with UNKNOWN 0 as
 * the default.
 */
namespace GarroVik.Communication.USB
{
    public enum ESubType
    {
        UNKNOWN = 0,
        CP210X = 101,
        FTDI_D2XX = 102,
        LOGICLINK_USB = 201,
        LOGICLINK_HID = 202,
        BABYLIN = 301,
        USNIFF = 401,
        CHANTAL = 402,
        LOGICAL_LIN = 501,
        LOGICAL_LIN_WAKEUP5ms = 502,
    }
}
