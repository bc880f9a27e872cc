using System.ComponentModel;

namespace GarroVik.Communication.Wrapper.LIN.DataTypes
{
    /// <summary>
    /// Mode setting for the dll
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EModeSetting
    {
        /// <summary>
        /// Standard is 0, so an unset ModeSwitchSetting reads as Standard.
        /// </summary>
        Standard,
        ProductionMode
    }
}
