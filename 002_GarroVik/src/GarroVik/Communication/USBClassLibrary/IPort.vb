' Classifies communication hardware by product, port type and subtype. IPort makes ports
' comparable with one another and with strings.
Namespace GarroVik.Communication.USBClassLibrary

  Public Enum EProductType
    UNKNOWN
    SERIALPORT
    USB_SERIALPORT
    LOGICLINK_LIN_TUNNEL
    LOGICLINK_USB
    BABYLIN_LIN
    USNIFF
    CHANTAL
  End Enum

  Public Enum EPortType
    UNKNOWN
    USB
    SERIAL
  End Enum

  Public Enum ESubType
    UNKNOWN
    ''' <summary>
    ''' Subtypes are grouped by hundreds, and unset members follow on. FTDI_D2XX is 102,
    ''' LOGICLINK_HID is 202.
    ''' </summary>
    CP210X = 101
    FTDI_D2XX
    LOGICLINK_USB = 201
    LOGICLINK_HID
    BABYLIN = 301
    USNIFF = 401
    CHANTAL = 402
  End Enum

  Public Interface IPort
    Inherits IComparable(Of String)
    Inherits Collections.Generic.IComparer(Of String)
    Inherits IComparable

    ReadOnly Property PortType As EPortType
    Property Tag As Object
  End Interface

End Namespace
