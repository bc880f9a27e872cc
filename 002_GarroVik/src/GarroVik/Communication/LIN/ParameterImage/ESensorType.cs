// 0 = Off, 1 = Single, 2 = Dual (Redundant)
namespace GarroVik.Communication.LIN.ParameterImage
{
    /// <summary>
    /// The order fixes the numbers 0, 1 and 2, so NONE is the default and reordering changes the
    /// meaning of stored values.
    /// </summary>
    public enum ESensorType
    {
        NONE,
        SINGLE,
        DUAL
    }
}
