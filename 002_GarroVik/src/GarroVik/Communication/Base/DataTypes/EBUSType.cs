/*
 * Bus kinds. UNKNOWN is 0, so a field left at its default value reads as UNKNOWN.
 */
namespace GarroVik.Communication.Base.DataTypes
{
    /// <summary>
    /// Bus Types
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EBUSType
    {
        UNKNOWN = 0,
        UART = 1,
        CAN = 2,
        LIN = 3,
        LL = 4
    }
}
