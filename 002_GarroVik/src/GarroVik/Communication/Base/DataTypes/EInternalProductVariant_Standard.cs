/*
 * Defines a variant enum whose single member, STANDARD, is 0, the same number STANDARD has in
 * EInternalProductVariant.
 */
#pragma warning disable 1591
namespace GarroVik.Communication.Base.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EInternalProductVariant_Standard
    {
        STANDARD = 0
    } //EInternalProductVariant_Standard
} //GarroVik.Communication.Base.DataTypes
#pragma warning restore 1591
