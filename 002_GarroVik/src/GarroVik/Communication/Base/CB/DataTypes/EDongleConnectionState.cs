/*
 * Dongle connection status. UNKNOWN is 0, so an unset field reads as UNKNOWN.
 */
namespace GarroVik.Communication.Base.CB.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EDongleConnectionState
    {
        UNKNOWN,
        CONNECTED,
        DISCONNECTED
    }
}
