namespace GarroVik.Communication.DAQ.XCP
{
    /// <summary>
    /// Used time interval for DAQ-parameters
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EDAQTimeInterval
    {
        /// <summary>
        /// No explicit values, so members are numbered 0 to 4 in declaration order; reordering
        /// changes stored or transmitted values.
        /// </summary>
        TINYTASK,
        SHORTTASK,
        MAINTASK,
        DRIVETESTTASK,
        LONGTASK
    }
}
