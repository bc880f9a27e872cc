namespace GarroVik.Communication.Base.CB.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EDongleFormat
    {
        /// <summary>
        /// UNKNOWN is implicitly 0, so a default value reads as UNKNOWN, not VALID.
        /// </summary>
        UNKNOWN,
        VALID
    }
}
