' Names handset display command codes. Apart from Command_Pos at 0, each value lies between &H82
' and &HF5 and fits in one byte. Source order differs from numeric order.
Namespace Garrovik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Enum enHandsetDisplayCommand As Integer
   Command_Pos = 0
   Command_Memo = &H82
   Command_Menu = &H83
   Command_Hot = &H84
   Command_DisplayOn = &H88
   Command_DisplayOff = &H87
   Command_A = &H90
   Command_E = &H89
   Command_H = &H8F
   Command_Res = &H8A
   Command_Bat = &H8B
   Command_Cal = &H8C
   Command_On = &H8D
   Command_Off = &H8E
   Command_Loc = &H91
   Command_ControlID = &HF0
   Command_AllOff = &HF1
   Command_AllOn = &HF2
   Command_None = &HF3
   Command_AllSegments = &HF4
   Command_PosN = &HF5
End Enum
End Namespace
