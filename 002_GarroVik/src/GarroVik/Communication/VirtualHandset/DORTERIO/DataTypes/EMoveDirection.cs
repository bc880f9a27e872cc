namespace GarroVik.Communication.VirtualHandset.DORTERIO.DataTypes
{
    /// <summary>
    /// direction of automatic and manual moves
    /// </summary>
    public enum EMoveDirection
    {
        /// <summary>
        /// UPWARDS is 0, so default(EMoveDirection) reads as UPWARDS.
        /// </summary>
        UPWARDS = 0,
        DOWNWARDS = 1
    }
}
