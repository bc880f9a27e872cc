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
    Command_PosN = 0xF5
}
