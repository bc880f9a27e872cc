/*
 * Names the version control system; zero is SVN, the default value.
 */
namespace GarroVik.FlashTool.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EVCSInfoType
    {
        SVN = 0,
        GIT = 1
    }
}
