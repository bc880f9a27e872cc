/*
 * Three-way setting: Use_Settings (0), Set_True (1) and Set_False (2);
 * default(EOverruleAllowBlock) is Use_Settings.
 */
namespace GarroVik.Communication.Base.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EOverruleAllowBlock
    {
        Use_Settings = 0,
        Set_True = 1,
        Set_False = 2
    }
}
