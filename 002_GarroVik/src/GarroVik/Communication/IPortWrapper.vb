' Declares a port abstraction that opens, configures and exchanges bytes with a device through one
' contract, whatever hardware sits behind it. PortType tells which kind of port is wrapped, and
' ActivePortMode tells which bus or bootloader mode is in use. Serial-style settings, buffer
' controls, and both plain and addressed Read and Write overloads share this interface.
Imports System.Text
Imports System.ComponentModel
Namespace GarroVik.Communication
<EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
Public Interface IPortWrapper

#Region "Enumerations"
    ''' <summary>
    ''' NONE is the first member and so has value 0, the default of an unset EPortMode.
    ''' </summary>
    Enum EPortMode
        NONE
        'CAN
        USB2LD_CAN_MCD
        USB2LD_CAN_BOOTLOADER

        'Bus
        USB2LD_HSBUS_HS
        USB2LD_HSBUS_BOOTLOADER
        USB2LD_PS_BOOTLOADER

        'LIN
        SHARED_LIN_MCD

        'BabyLin
        BABYLIN_LIN_BOOTLOADER
        BABYLIN_UART_HS_BOOTLOADER
        BABYLIN_XMODEM_BOOTLOADER
    End Enum

    ''' <summary>
    ''' UNKNOWN likewise takes value 0, so an unset EPortType reads as UNKNOWN.
    ''' </summary>
    Enum EPortType
        UNKNOWN
        SERIALPORT
        USB2LOGICDRIVE
        BABYLIN_II_DIRECTMODE_WRAPPER
        LOGICLINK_WRAPPER
        LOGICLINK_TUNNELING_LIN_WRAPPER
        CHANTAL         'CAN Logger
        USNIFF          'USB2CAN-SNIFFER
    End Enum

#End Region


#Region "Properties"

    ReadOnly Property PortType As EPortType

    Property ActivePortMode As EPortMode

    Property PortName As String
    ReadOnly Property IsOpen As Boolean
    Property BaudRate As Integer
    Property DataBits As Integer
    ''' <summary>
    ''' Parity and stop bits use enums from SerialPortWrapper, so every implementation shares that
    ''' type's settings.
    ''' </summary>
    Property Parity As SerialPortWrapper.EParity
    Property StopBits As SerialPortWrapper.EStopBits
    Property DtrEnable As Boolean
    Property ParityReplace As Byte
    Property Encoding As Encoding

#End Region

#Region "Methods"

    Sub Open()
    Sub Close()

    ReadOnly Property BytesToRead() As Integer

    Property ReadTimeout As Integer
    Property WriteTimeout As Integer
    Property ReadBufferSize As Integer
    Property WriteBufferSize As Integer

    Sub DiscardInBuffer()
    Sub DiscardOutBuffer()

    Function GetPortNames() As String()
    Function GetAvailablePorts() As String()

    ''' <summary>
    ''' The buffer is passed ByRef, so an implementation may replace the caller's array rather than
    ''' only fill it.
    ''' </summary>
    Function Read(ByRef buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
    Function Read(ByRef buffer() As Char, ByVal offset As Integer, ByVal count As Integer) As Integer
    Function Read(ByVal address() As Byte, ByRef buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer

    Function ReadByte() As Byte

    Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
    Sub Write(ByVal buffer() As Char, ByVal offset As Integer, ByVal count As Integer)
    ''' <summary>
    ''' Unlike the plain Write subs, the addressed overload returns an Integer.
    ''' </summary>
    Function Write(ByVal address() As Byte, ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer


    ''' <summary>
    ''' Takes both a write buffer and a read buffer in one call, and ReadBuffer is ByRef like the
    ''' buffers of the Read overloads.
    ''' </summary>
    Function TransferData(ByVal WriteBuffer() As Byte, ByVal WriteOffset As Integer, ByVal WriteCount As Integer, ByRef ReadBuffer() As Byte, ByVal ReadOffset As Integer, ByVal ReadCount As Integer) As Integer

    ''' <summary>
    ''' Moduls Identify of Wrapper
    ''' </summary>
    ''' <returns>-1 if not supported, otherwise number of devices (contained Slaves [0..31]) and/ or levels [0..n-1]</returns>
    ''' <remarks>In principle + 1</remarks>
    Function Identify() As Integer

#End Region

End Interface
End Namespace
