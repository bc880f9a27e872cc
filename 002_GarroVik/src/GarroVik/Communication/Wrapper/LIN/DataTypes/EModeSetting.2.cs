/*
 * Two modes; Standard is 0, so it is the default.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Wrapper.LIN.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EModeSetting
    {
        Standard = 0,
        ProductionMode = 1,
    }
}
