using System.ComponentModel;

namespace GarroVik.Communication.UART.Accessory.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EBlinkFrequency
{
    /// <summary>
    /// No blink
    /// </summary>
    Blink_Freq_0 = 0,
    /// <summary>
    /// 2Hz
    /// </summary>
    Blink_Freq_250,
    /// <summary>
    /// Has no comment, unlike its neighbours. Its value is 2 by position.
    /// </summary>
    Blink_Freq_330,
    /// <summary>
    /// 1Hz
    /// </summary>
    Blink_Freq_500,
    /// <summary>
    /// 0.5Hz
    /// </summary>
    Blink_Freq_1000,
    /// <summary>
    /// Toggle 2Hz/0.5Hz
    /// </summary>
    Blink_Freq_250_1000,

    // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
    eNone = 28672,
    eTwoHz = 28673,
}
