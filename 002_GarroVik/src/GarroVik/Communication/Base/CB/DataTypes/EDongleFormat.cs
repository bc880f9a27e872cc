namespace GarroVik.Communication.Base.CB.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EDongleFormat
    {
        /// <summary>
        /// UNKNOWN is implicitly 0, so a default value reads as UNKNOWN, not VALID.
        /// </summary>
        UNKNOWN,
        VALID,

        // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
        DF_Binary = 28672,
        DF_NotValid = 28673,
        New_Format = 28674,
        TYPED_FW_REV = 28675,
    }
}
