' Lists blink frequency options; with no explicit values they number from 0 for Blink_Freq_0
' through 5.
Imports System.ComponentModel
Namespace GarroVik.Communication
<EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
Public Enum enBlinkFrequency As Integer
    Blink_Freq_0
    Blink_Freq_250
    Blink_Freq_330
    Blink_Freq_500
    Blink_Freq_1000
    Blink_Freq_250_1000
End Enum
End Namespace
