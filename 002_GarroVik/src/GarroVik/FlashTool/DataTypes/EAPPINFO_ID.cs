/*
 * Header revision numbers; UNKNOWN is -1, outside the revision range.
 */
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EAPPINFO_ID
    {
        UNKNOWN = -1,
        Rev0 = (int)0x00,
        Rev1 = (int)0x01,
        Rev2 = (int)0x02,
        Rev3 = (int)0x03,
        Rev4 = (int)0x04,
        Rev5 = (int)0x05,
        Rev6 = (int)0x06,
        /// <summary>
        /// This name shares the value 0 with Rev0, so Enum.ToString on 0 may print either name.
        /// </summary>
        HARDWARE_ERASE_INDICATOR = Rev0,
    };
}
