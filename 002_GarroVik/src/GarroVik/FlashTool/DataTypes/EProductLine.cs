/*
 * Names the product line of a target; COMMON, value 5, is a member separate from UNKNOWN.
 */
namespace GarroVik.FlashTool.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EProductLine
    {
        UNKNOWN = 0, // 不明
        OFFICE = 1, // Pro
        HOME_CARE = 2,
        HANDSET = 3, // Mobile
        PWRSUPPLY = 4,
        COMMON = 5 // 共通
    }
}
