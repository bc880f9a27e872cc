namespace GarroVik.Communication.Base.BL.DataTypes
{
    /// <summary>
    /// Manufacturer of the boot loader CPU
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum ECPUManufacturer
    {
        /// <summary>
        /// Renesas is 0, so an unset field of this type already reads as Renesas.
        /// </summary>
        Renesas = 0
    }
}
