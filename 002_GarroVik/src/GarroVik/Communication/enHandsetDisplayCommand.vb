Option Strict On
Option Explicit On
Namespace GarroVik.Communication
' Remark ######## N E V E R change the order ; That's internal access ##########
'
' this shows the actual position, the operations display and other status informations
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Enum enHandsetDisplayCommand As Integer
  ' this shows the actual position
  Command_Pos = 0
  ' shows the last saved position
  Command_Memo = &H82
  ' at this moment not decoded
  Command_Menu = &H83
  ' shows the take position
  Command_Hot = &H84
  ' switch on all leds ( only for test !!)
  Command_DisplayOn = &H88
  ' switch off all leds ( only for test !!)
  Command_DisplayOff = &H87
  ' action leds. At this one point (good verification
  ' there is an explicit call to DisplayOn by software
  Command_A = &H90
  ' The 'E'
  Command_E = &H89
  ' not travelling to take position
  Command_H = &H8F
  ' The 'R'
  Command_Res = &H8A
  ' The battery warning 'Bat'
  Command_Bat = &H8B
  'Not Calibrated 'CALI'
  Command_Cal = &H8C
  'LED ON signal for slave (MCU2)
  Command_On = &H8D
  'LED OFF signal for slave (MCU2)
  Command_Off = &H8E
  'Locked LED 
  Command_Loc = &H91

  'only if DD/Communication statemachine is active !!!
  Command_ControlID = &HF0
  ''' <summary>
  ''' The &amp;HF0..&amp;HF5 commands sit apart from the &amp;H82..&amp;H91 block. &amp;H80,
  ''' &amp;H81, &amp;H85 and &amp;H86 have no member.
  ''' </summary>
  Command_AllOff = &HF1
  Command_AllOn = &HF2
  ''' <summary>
  ''' Command_None is &amp;HF3, not 0. Zero is Command_Pos, so a default-initialised value means
  ''' show the position.
  ''' </summary>
  Command_None = &HF3

  'if the handset is in program mode and the Dynamic Range LED is blinking and 30sec no move on the handset
  Command_AllSegments = &HF4
  'HSC32 zeigt Position und "N" (= menuebetrieb)
  Command_PosN = &HF5
End Enum

End Namespace
