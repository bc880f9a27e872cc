Namespace Garrovik.Communication
''' <summary>
''' UNKNOWN is 0, so an unset field reads as unknown rather than as a protocol.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Enum enHandsetProtocolFamily

   ''' <summary>This value could not be determined or no handset is connected yet.</summary>
   UNKNOWN = 0

   ''' <summary>compact/Smart/Liberty/AMx/CBCKB/RENLATIX/sddNEO/CBCSUSPA; PIC18 @ 32MHz</summary>
   PARALLEL = 1

   ''' <summary>PTB, HSF, HSCW, CBCKB 2.5 on UART @ 115200 Baud. Usually used with a 3.5mm 4pin mini-jack. Also used for 5-pin LAZ.</summary>
   SERIAL_115K = 2

End Enum
End Namespace
