/*
 * Product kinds numbered 0 to 7 explicitly; an unset value defaults to UNKNOWN (0).
 */
namespace GarroVik.Communication.USB
{
    public enum EProductType
    {
        UNKNOWN = 0,
        SERIALPORT = 1,
        USB_SERIALPORT = 2,
        LOGICLINK_LIN_TUNNEL = 3,
        LOGICLINK_USB = 4,
        BABYLIN_LIN = 5,
        USNIFF = 6,
        CHANTAL = 7
    }
}
