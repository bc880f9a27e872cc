Namespace GarroVik.Communication

    ''' <summary>
    ''' Port for use without hardware: it accepts every call, transfers nothing and never reports
    ''' itself open.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class DummyPortWrapper
        Implements IPortWrapper

        ''' <summary>
        ''' Fixed neutral settings are applied here; Encoding is left Nothing.
        ''' </summary>
        Public Sub New()
            ' Lets code written against IPortWrapper run with no device behind it. The settings
            ' properties simply store and return what they are given. Every I/O member either does
            ' nothing or returns a fixed value: -1 from the transfer calls, 0 from BytesToRead,
            ' ReadByte and Identify, and empty arrays from the port lists. ActivePortMode is the
            ' only state that changes as a result of calls: callers set it freely and Close puts
            ' it back to NONE. No call order is required, so Close before Open, or repeated Open
            ' calls, behave the same as any other order.
            Me.PortName = "NONE"
            ' The setters do no validation, so zero here, or a negative value assigned later, is
            ' kept unchanged.
            Me.BaudRate = 0
            Me.DataBits = 0
            Me.DtrEnable = False
            ' Parity and StopBits use the enum types nested in SerialPortWrapper, so this class
            ' and the serial wrapper share one set of setting values; None and One are the neutral
            ' choices among them.
            Me.Parity = SerialPortWrapper.EParity.None
            Me.StopBits = SerialPortWrapper.EStopBits.One
            Me.ParityReplace = 0
            Me.ReadBufferSize = 0
            Me.WriteBufferSize = 0
            Me.ReadTimeout = 0
            Me.WriteTimeout = 0
        End Sub

#Region "IPortWrapper"

        Public ReadOnly Property PortType() As IPortWrapper.EPortType Implements IPortWrapper.PortType
            Get
                ' PortType is UNKNOWN whatever PortName or the other settings hold, so code that
                ' branches on the port kind finds no known type.
                Return IPortWrapper.EPortType.UNKNOWN
            End Get
        End Property

        ''' <summary>
        ''' The constructor never assigns this field, so it starts at the enum's default zero value
        ''' until a caller sets the property or calls Close.
        ''' </summary>
        Private _ActivePortMode As IPortWrapper.EPortMode
        Public Property ActivePortMode() As IPortWrapper.EPortMode Implements IPortWrapper.ActivePortMode
            Get
                Return Me._ActivePortMode
            End Get
            Set(ByVal Value As IPortWrapper.EPortMode)
                Me._ActivePortMode = Value
            End Set
        End Property

        Private _PortName As String
        ''' <summary>
        ''' PortName starts as "NONE". The setter accepts any string, including Nothing, and never
        ''' checks it against GetPortNames, which is empty anyway.
        ''' </summary>
        Public Property PortName() As String Implements IPortWrapper.PortName
            Get
                Return Me._PortName
            End Get
            Set(ByVal Value As String)
                Me._PortName = Value
            End Set
        End Property

        ''' <summary>
        ''' Always False, even after Open, so code that checks IsOpen after Open treats this port as
        ''' not opened.
        ''' </summary>
        Public ReadOnly Property IsOpen() As Boolean Implements IPortWrapper.IsOpen
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' BaudRate and the other settings are stored and returned, but no other member reads them.
        ''' </summary>
        Private _BaudRate As Integer
        Public Property BaudRate() As Integer Implements IPortWrapper.BaudRate
            Get
                Return Me._BaudRate
            End Get
            Set(ByVal Value As Integer)
                Me._BaudRate = Value
            End Set
        End Property

        Private _DataBits As Integer
        Public Property DataBits() As Integer Implements IPortWrapper.DataBits
            Get
                Return Me._DataBits
            End Get
            Set(ByVal Value As Integer)
                Me._DataBits = Value
            End Set
        End Property

        Private _DtrEnable As Boolean
        Public Property DtrEnable() As Boolean Implements IPortWrapper.DtrEnable
            Get
                Return Me._DtrEnable
            End Get
            Set(ByVal Value As Boolean)
                Me._DtrEnable = Value
            End Set
        End Property

        Private _Parity As SerialPortWrapper.EParity
        Public Property Parity() As SerialPortWrapper.EParity Implements IPortWrapper.Parity
            Get
                Return Me._Parity
            End Get
            Set(ByVal Value As SerialPortWrapper.EParity)
                Me._Parity = Value
            End Set
        End Property

        Private _StopBits As SerialPortWrapper.EStopBits
        Public Property StopBits() As SerialPortWrapper.EStopBits Implements IPortWrapper.StopBits
            Get
                Return Me._StopBits
            End Get
            Set(ByVal Value As SerialPortWrapper.EStopBits)
                Me._StopBits = Value
            End Set
        End Property

        Private _ParityReplace As Byte
        Public Property ParityReplace() As Byte Implements IPortWrapper.ParityReplace
            Get
                Return Me._ParityReplace
            End Get
            Set(ByVal Value As Byte)
                Me._ParityReplace = Value
            End Set
        End Property

        ''' <summary>
        ''' This field stays Nothing unless a caller assigns it. No member here encodes or decodes
        ''' text, so a missing Encoding causes no failure inside this class.
        ''' </summary>
        Private _Encoding As System.Text.Encoding
        Public Property Encoding() As System.Text.Encoding Implements IPortWrapper.Encoding
            Get
                Return Me._Encoding
            End Get
            Set(ByVal Value As System.Text.Encoding)
                Me._Encoding = Value
            End Set
        End Property

        ''' <summary>
        ''' Both discard methods are empty because nothing is ever buffered, so there is nothing to
        ''' clear.
        ''' </summary>
        Public Sub DiscardInBuffer() Implements IPortWrapper.DiscardInBuffer

        End Sub

        Public Sub DiscardOutBuffer() Implements IPortWrapper.DiscardOutBuffer

        End Sub

        ''' <summary>
        ''' The buffer sizes and timeouts are only stored. Zero timeouts have no effect here because
        ''' no read or write ever waits.
        ''' </summary>
        Private _ReadBufferSize As Integer
        Public Property ReadBufferSize() As Integer Implements IPortWrapper.ReadBufferSize
            Get
                Return Me._ReadBufferSize
            End Get
            Set(ByVal Value As Integer)
                Me._ReadBufferSize = Value
            End Set
        End Property

        Private _WriteBufferSize As Integer
        Public Property WriteBufferSize() As Integer Implements IPortWrapper.WriteBufferSize
            Get
                Return Me._WriteBufferSize
            End Get
            Set(ByVal Value As Integer)
                Me._WriteBufferSize = Value
            End Set
        End Property

        Private _ReadTimeout As Integer
        Public Property ReadTimeout() As Integer Implements IPortWrapper.ReadTimeout
            Get
                Return Me._ReadTimeout
            End Get
            Set(ByVal Value As Integer)
                Me._ReadTimeout = Value
            End Set
        End Property

        Private _WriteTimeout As Integer
        Public Property WriteTimeout() As Integer Implements IPortWrapper.WriteTimeout
            Get
                Return Me._WriteTimeout
            End Get
            Set(ByVal Value As Integer)
                Me._WriteTimeout = Value
            End Set
        End Property

        ''' <summary>
        ''' Always 0, so a read loop waiting on BytesToRead never gets data.
        ''' </summary>
        Public ReadOnly Property BytesToRead() As Integer Implements IPortWrapper.BytesToRead
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Does nothing; ActivePortMode keeps its value until Close.
        ''' </summary>
        Public Sub Open() Implements IPortWrapper.Open

        End Sub

        ''' <summary>
        ''' Close may be called without Open or any number of times; each call just sets the mode to
        ''' NONE again.
        ''' </summary>
        Public Sub Close() Implements IPortWrapper.Close

            ' Close is the only member that resets the mode.
            ActivePortMode = IPortWrapper.EPortMode.NONE

        End Sub

        ''' <summary>
        ''' Both port lists return empty arrays, not Nothing, so callers can iterate them without a
        ''' null check.
        ''' </summary>
        Public Function GetAvailablePorts() As String() Implements IPortWrapper.GetAvailablePorts

            Return New String() {}

        End Function

        Public Function GetPortNames() As String() Implements IPortWrapper.GetPortNames

            ' The array literal {} and New String() {} both yield a zero-length String array, so
            ' the two port lists behave the same.
            Return {}

        End Function

        ''' <summary>
        ''' All reads and addressed transfers return -1 and leave the buffer untouched.
        ''' </summary>
        Public Function Read(ByRef buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read

            Return -1

        End Function

        ''' <summary>
        ''' The buffer is passed ByRef but never reassigned, so the caller's array reference and
        ''' contents stay as they were.
        ''' </summary>
        Public Function Read(ByRef buffer As Char(), ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read

            Return -1

        End Function

        ''' <summary>
        ''' The address argument is ignored. A call with any address, offset and count returns the
        ''' same -1 as the unaddressed reads.
        ''' </summary>
        Public Function Read(ByVal address As Byte(), ByRef buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read

            Return -1

        End Function

        ''' <summary>
        ''' Has no Return, so it yields the Byte default of 0.
        ''' </summary>
        Public Function ReadByte() As Byte Implements IPortWrapper.ReadByte

        End Function

        ''' <summary>
        ''' Writes discard the data; the addressed overload returns -1.
        ''' </summary>
        Public Sub Write(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) Implements IPortWrapper.Write

        End Sub

        ''' <summary>
        ''' Being a Sub, the Char overload reports nothing back, unlike the addressed Write below,
        ''' which returns -1.
        ''' </summary>
        Public Sub Write(ByVal buffer As Char(), ByVal offset As Integer, ByVal count As Integer) Implements IPortWrapper.Write

        End Sub

        Public Function Write(ByVal address As Byte(), ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Write

            Return -1

        End Function

        ''' <summary>
        ''' Neither buffer is used: WriteBuffer is not sent and ReadBuffer is not filled. For
        ''' example, WriteCount 4 with ReadCount 8 still returns -1 and leaves ReadBuffer as the
        ''' caller passed it.
        ''' </summary>
        Public Function TransferData(ByVal WriteBuffer As Byte(), ByVal WriteOffset As Integer, ByVal WriteCount As Integer, ByRef ReadBuffer As Byte(), ByVal ReadOffset As Integer, ByVal ReadCount As Integer) As Integer Implements IPortWrapper.TransferData

            Return -1

        End Function

        Public Function Identify() As Integer Implements IPortWrapper.Identify

            ' Identify returns 0 rather than the -1 used by the transfer members, so a caller that
            ' tests results against -1 sees different outcomes from these two kinds of call.
            Return 0

        End Function

#End Region

    End Class

End Namespace
