/*
 * Port kinds with explicit values; UNKNOWN is 0, so it is the default.
 */
namespace GarroVik.Communication.USB
{
    public enum EPortType
    {
        UNKNOWN = 0,
        USB = 1,
        SERIAL = 2,
    }
}
