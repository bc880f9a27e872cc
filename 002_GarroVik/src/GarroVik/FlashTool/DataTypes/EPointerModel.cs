/*
 * Zero here is NEAR_2_FAR_2, not an UNKNOWN member, so an unset field of this type selects it.
 */
namespace GarroVik.FlashTool.DataTypes
{
    /// <summary>
    /// ポインタ指定方法
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EPointerModel
    {
        NEAR_2_FAR_2 = 0,
        NEAR_2_FAR_4 = 1,
        NEAR_4_FAR_4 = 2,
    }
}
