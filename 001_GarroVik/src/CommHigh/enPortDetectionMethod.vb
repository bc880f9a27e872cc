' Lists three numbered choices for how serial ports are detected.
Imports System.IO.Ports
Imports System.Management
Imports Communication.CommunicationManager

Namespace CommHigh
    Public Enum enPortDetectionMethod
        ''' <summary>
        ''' Numbering starts at 1, so an unset value of 0 matches no member.
        ''' </summary>
        WMI_PnPEntity = 1
        WMI_SerialPort = 2
        SerialPort_PortNames = 3
    End Enum
End Namespace
