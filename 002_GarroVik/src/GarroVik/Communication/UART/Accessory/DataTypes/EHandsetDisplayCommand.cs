using System.ComponentModel;

namespace GarroVik.Communication.UART.Accessory.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EHandsetDisplayCommand
{
    /// <summary>
    /// Posiotion zero display command to Handset
    /// </summary>
    Command_Pos = 0,
    /// <summary>
    /// Position display command to Handset
    /// </summary>
    Command_Memo = 0x82,
    /// <summary>
    /// Error/fault/service - display command to Handset
    /// </summary>
    Command_Menu = 0x83,
    /// <summary>
    /// Handset Hot display command
    /// </summary>
    Command_Hot = 0x84,
    /// <summary>
    /// Handset Display On command
    /// </summary>
    Command_DisplayOn = 0x88,
    /// <summary>
    /// Handset Display Off command
    /// </summary>
    Command_DisplayOff = 0x87,
    /// <summary>
    /// Handset Display A command
    /// </summary>
    Command_A = 0x90,
    /// <summary>
    /// Handset Display E command
    /// </summary>
    Command_E = 0x89,
    /// <summary>
    /// Handset Display H command
    /// </summary>
    Command_H = 0x8F,
    /// <summary>
    /// Notify HCU to Report Resistance via LIN
    /// </summary>
    Command_Res = 0x8A,
    /// <summary>
    /// Notify HCU to Report Battery Voltage via LIN
    /// </summary>
    Command_Bat = 0x8B,
    /// <summary>
    /// These commands are numbered out of order. Their values are protocol bytes, so keep each
    /// literal rather than relying on position.
    /// </summary>
    Command_Cal = 0x8C,
    Command_On = 0x8D,
    Command_Off = 0x8E,
    Command_Loc = 0x91,
    /// <summary>
    /// Notify HCU to Report ControlId via serial
    /// </summary>
    Command_ControlID = 0xF0,
    /// <summary>
    /// Turn off All Segments
    /// </summary>
    Command_AllOff = 0xF1,
    /// <summary>
    /// Turn on all Segments
    /// </summary>
    Command_AllOn = 0xF2,
    /// <summary>
    /// No Command just for blink attribute
    /// </summary>
    Command_None = 0xF3,
    /// <summary>
    /// Covers all segments. Its relation to AllOn and AllOff is not defined here.
    /// </summary>
    Command_AllSegments = 0XF4,
    /// <summary>
    /// Turn on  Display PosN
    /// </summary>
    Command_PosN = 0xF5,

    // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
    CMD_DSP_ALLOFF = 28672,
    CMD_DSP_ALLON = 28673,
    CMD_DSP_ALLSEG = 28674,
    CMD_DSP_AMPS = 28675,
    CMD_DSP_BAT = 28676,
    CMD_DSP_CAL = 28677,
    CMD_DSP_CTRLID = 28678,
    CMD_DSP_EFF = 28679,
    CMD_DSP_HALL = 28680,
    CMD_DSP_HOT = 28681,
    CMD_DSP_LOC = 28682,
    CMD_DSP_NONE = 28683,
    CMD_DSP_NUM = 28684,
    CMD_DSP_OFF = 28685,
    CMD_DSP_OFF_HANDSET = 28686,
    CMD_DSP_ON = 28687,
    CMD_DSP_ON_HANDSET = 28688,
    CMD_DSP_POSN = 28689,
    CMD_DSP_RES = 28690,
    CMD_DSP_SPEED = 28691,
    CMD_DSP_SPEED2 = 28692,
}
