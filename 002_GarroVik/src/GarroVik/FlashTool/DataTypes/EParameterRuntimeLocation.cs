/*
 * Says where parameters are kept at run time; zero is UNKNOWN, so a default value selects neither
 * place.
 */
namespace GarroVik.FlashTool.DataTypes
{
    /// <summary>
    /// パラメータ格納配置
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EParameterRuntimeLocation
    {
        UNKNOWN = 0,
        /// <summary>配置を書換え</summary>
        RAM = 1,
        /// <summary>配置を書換えない</summary>
        FLASH = 2,
    }
}
