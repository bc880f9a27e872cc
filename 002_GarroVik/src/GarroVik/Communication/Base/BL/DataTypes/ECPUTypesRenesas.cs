namespace GarroVik.Communication.Base.BL.DataTypes
{
    /// <summary>
    /// Renesas_21257 is 0, which is the value of any unset field of this type.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum ECPUTypesRenesas
    {
        //Naming: ECPUTypesXXX - XXX is manufacturer name - (Short name of CPU)
        //Do not change numbering

        Renesas_21257 = 0,
        Renesas_21258 = 1,
    }
}
