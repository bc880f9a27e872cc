' Blink rates numbered 0 to 5 in declared order; reordering members changes their values.
Namespace Garrovik.Communication

<System.ComponentModel.EditorBrowsableAttribute()>
Public Enum enBlinkFrequency
    Blink_Freq_0
    Blink_Freq_250
    Blink_Freq_330
    Blink_Freq_500
    Blink_Freq_1000
    Blink_Freq_250_1000 'Blink Condition 250/1000ms*
End Enum

End Namespace
