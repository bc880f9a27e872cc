/*
 * Lists operating system kinds for a target; zero is reserved for UNKNOWN.
 */
namespace GarroVik.FlashTool.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EOSType
    {
        UNKNOWN = 0,
        ROK = 1,
        FREERTOS = 2,
        SIMPLEOS = 3
    }
}
