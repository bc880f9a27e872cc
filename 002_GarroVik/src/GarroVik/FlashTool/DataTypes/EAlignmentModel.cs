/*
 * UNKNOWN is 0, so an unset alignment model reads as UNKNOWN.
 */
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EAlignmentModel
    {
        UNKNOWN = 0,
        LINEAR = 1,
    }
}
