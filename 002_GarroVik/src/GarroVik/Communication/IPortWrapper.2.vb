Namespace Garrovik.Communication

    ''' <summary>
    ''' Common surface so a plain serial port and the other port types in EPortType can be used
    ''' interchangeably. Members mirror System.IO.Ports.SerialPort, with two differences: Parity and
    ''' StopBits use SerialPortWrapper's own enums, and ReadByte returns Byte rather than the
    ''' Integer of SerialPort.ReadByte.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute>
    Public Interface IPortWrapper

#Region "Enumerations"

        '"Derived" from System.IO.Ports.SerialPort
        Enum EPortType
            ''' <summary>
            ''' UNKNOWN is 0, the value of an uninitialised EPortType.
            ''' </summary>
            UNKNOWN = 0
            SERIALPORT = 1
            BABYLIN_II_DIRECTMODE_WRAPPER = 2
            LOGICLINK_WRAPPER = 3
        End Enum

#End Region

#Region "Public Interface"

        ''' <summary>
        ''' Tells callers which EPortType implementation is behind the interface.
        ''' </summary>
        ReadOnly Property PortType As EPortType

        '"Derived" from System.IO.Ports.SerialPort
        Property PortName As String

        '"Derived" from System.IO.Ports.SerialPort
        ReadOnly Property IsOpen As Boolean

        '"Derived" from System.IO.Ports.SerialPort
        Property BaudRate As Integer

        '"Derived" from System.IO.Ports.SerialPort
        Property DataBits As Integer

        '"Derived" from System.IO.Ports.SerialPort
        Property Parity As SerialPortWrapper.EParity

        '"Derived" from System.IO.Ports.SerialPort
        Property StopBits As SerialPortWrapper.EStopBits

        '"Derived" from System.IO.Ports.SerialPort
        Property DtrEnable As Boolean

        '"Derived" from System.IO.Ports.SerialPort
        Property ParityReplace As Byte

        '"Derived" from System.IO.Ports.SerialPort
        Property Encoding As Text.Encoding

        '"Derived" from System.IO.Ports.SerialPort
        Sub Open()

        '"Derived" from System.IO.Ports.SerialPort
        Sub Close()

        '"Derived" from System.IO.Ports.SerialPort
        ReadOnly Property BytesToRead As Integer

        '"Derived" from System.IO.Ports.SerialPort
        Property ReadTimeout As Integer

        '"Derived" from System.IO.Ports.SerialPort
        Property WriteTimeout As Integer

        '"Derived" from System.IO.Ports.SerialPort
        Property ReadBufferSize As Integer

        '"Derived" from System.IO.Ports.SerialPort
        Property WriteBufferSize As Integer

        '"Derived" from System.IO.Ports.SerialPort
        Sub DiscardInBuffer()

        '"Derived" from System.IO.Ports.SerialPort
        Sub DiscardOutBuffer()

        '"Derived" from System.IO.Ports.SerialPort
        Function GetPortNames() As String()

        '"Derived" from System.IO.Ports.SerialPort
        '"Also this function was requested, is does the same as the GetPortNames function
        Function GetAvailablePorts() As String()

        '"Derived" from System.IO.Ports.SerialPort
        Function Read(ByRef buffer() As Byte, offset As Integer, count As Integer) As Integer

        '"Derived" from System.IO.Ports.SerialPort
        Function Read(ByRef buffer() As Char, offset As Integer, count As Integer) As Integer

        '"Derived" from System.IO.Ports.SerialPort
        Function ReadByte() As Byte

        '"Derived" from System.IO.Ports.SerialPort
        Sub Write(buffer() As Byte, offset As Integer, count As Integer)

        '"Derived" from System.IO.Ports.SerialPort
        Sub Write(buffer() As Char, offset As Integer, count As Integer)

#End Region

    End Interface

End Namespace
