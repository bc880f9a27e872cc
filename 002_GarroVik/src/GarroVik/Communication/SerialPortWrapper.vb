#Region " Imports "

Imports System.Exception
Imports System.Array
Imports System.BitConverter
Imports System.IO.Ports
Imports System.Threading
Imports System.Management
Imports GarroVik.Communication.SerialPortFixer


#End Region

Namespace GarroVik.Communication

Public Class SerialPortWrapper
    Implements IPortWrapper

#Region " attributes "

    Public Const C_PORTNAME_PREFIX = "COM"

    Private WithEvents oSerialNet As SerialPort
    Private oBaseStream As IO.Stream
    Private oPadLock As New Object

    Private _ActivePortMode As IPortWrapper.EPortMode
    Private _IsUSB2LOGICdrive As Boolean = False

#End Region

    Private Shared C_DEBUG_NAME As String = "SERIALPORTWRAPPER"

    Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, _
                                               ByVal iDebugLevel As Integer, _
                                               Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
    End Sub

    Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, _
                                               ByVal b As Byte(), _
                                               ByVal iDebugLevel As Integer, _
                                               Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
    End Sub

    Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, _
                                               ByVal s As String, _
                                               ByVal iDebugLevel As Integer, _
                                               Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
    End Sub

    Private Shared Sub ShowTraceMessage(ByVal s As String)
        Communication.ShowTraceMessage(C_DEBUG_NAME, s)
    End Sub

    Private Shared Sub ShowTraceMessage(ByVal s As String, _
                                        ByVal b As Byte())
        Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
    End Sub

    Private Shared Sub ShowTraceMessage(ByVal e As Exception, _
                                        ByVal s As String)
        Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
    End Sub

#Region " properties "

    ' properties which additionally throws some debug messages

    Public ReadOnly Property PortType() As IPortWrapper.EPortType Implements IPortWrapper.PortType
        Get
            ' The type depends only on the Friend IsUSB2LOGICdrive flag, which is False unless set
            ' within the assembly.
            If IsUSB2LOGICdrive = True Then
                Return IPortWrapper.EPortType.USB2LOGICDRIVE
            Else
                Return IPortWrapper.EPortType.SERIALPORT
            End If
        End Get
    End Property

    Public Property ActivePortMode() As IPortWrapper.EPortMode Implements IPortWrapper.ActivePortMode
        Get
            Return _ActivePortMode
        End Get
        Set(ByVal Value As IPortWrapper.EPortMode)
            _ActivePortMode = Value
        End Set
    End Property

    Public Property BaudRate() As Integer Implements IPortWrapper.BaudRate
        Get
            Return oSerialNet.BaudRate
        End Get
        Set(ByVal Value As Integer)
            ' Logs only on a change but always assigns. Exceptions from SerialPort reach the
            ' caller here, unlike the setters wrapped in Try.
            If (oSerialNet.BaudRate <> Value) Then
                ShowVerboseDebugMessage("Set BaudRate: " + Value.ToString(), 2)
            End If
            oSerialNet.BaudRate = Value
        End Set
    End Property

    Public Property BreakState() As Boolean
        Get
            Return oSerialNet.BreakState
        End Get
        Set(ByVal Value As Boolean)
            If (oSerialNet.BreakState <> Value) Then
                ShowVerboseDebugMessage("Set BreakState: " + Value.ToString(), 2)
            End If
            oSerialNet.BreakState = Value
        End Set
    End Property

    Public ReadOnly Property BytesToRead() As Integer Implements IPortWrapper.BytesToRead
        Get
            Return oSerialNet.BytesToRead
        End Get
    End Property

    Public ReadOnly Property BytesToWrite() As Integer
        Get
            Return oSerialNet.BytesToWrite
        End Get
    End Property

    Public Property DataBits() As Integer Implements IPortWrapper.DataBits
        Get
            Return oSerialNet.DataBits
        End Get
        Set(ByVal Value As Integer)
            If (oSerialNet.DataBits <> Value) Then
                ShowVerboseDebugMessage("Set DataBits: " + Value.ToString(), 2)
            End If
            oSerialNet.DataBits = Value
        End Set
    End Property

    Public Property DiscardNull() As Boolean
        Get
            Return oSerialNet.DiscardNull
        End Get
        Set(ByVal Value As Boolean)
            If (oSerialNet.DiscardNull <> Value) Then
                ShowVerboseDebugMessage("Set DiscardNull: " + Value.ToString(), 2)
            End If
            oSerialNet.DiscardNull = Value
        End Set
    End Property

    Public Property DtrEnable() As Boolean Implements IPortWrapper.DtrEnable
        Get
            Return oSerialNet.DtrEnable
        End Get
        Set(ByVal Value As Boolean)
            If (oSerialNet.DtrEnable <> Value) Then
                ShowVerboseDebugMessage("Set DtrEnable: " + Value.ToString(), 2)
            End If
            oSerialNet.DtrEnable = Value
        End Set
    End Property

    Public ReadOnly Property IsOpen() As Boolean Implements IPortWrapper.IsOpen
        Get
            Return oSerialNet.IsOpen
        End Get
    End Property

    Public Property NewLine() As String
        Get
            Return oSerialNet.NewLine
        End Get
        Set(ByVal Value As String)
            ' A Nothing or empty value makes the log line or the assignment throw. The exception
            ' is swallowed and NewLine stays as it was.
            Try
                If (oSerialNet.NewLine <> Value) Then
                    ShowVerboseDebugMessage("Set NewLine: " + Value.ToString(), 2)
                End If
                oSerialNet.NewLine = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Enum EParity
        None
        Odd
        Even
        Mark
        Space
    End Enum

    Public Property Parity() As EParity Implements IPortWrapper.Parity
        Get
            Select Case oSerialNet.Parity
                Case System.IO.Ports.Parity.None
                    Return EParity.None
                Case System.IO.Ports.Parity.Odd
                    Return EParity.Odd
                Case System.IO.Ports.Parity.Even
                    Return EParity.Even
                Case System.IO.Ports.Parity.Mark
                    Return EParity.Mark
                Case System.IO.Ports.Parity.Space
                    Return EParity.Space
                ' Any value outside the five known ones reads back as None.
                Case Else
                    Return EParity.None
            End Select
        End Get
        Set(ByVal Value As EParity)
            Try
                ' EParity lists its members in the same order as System.IO.Ports.Parity, so the
                ' integer compare matches like values. Keep the two orders aligned.
                If (CInt(oSerialNet.Parity) <> CInt(Value)) Then
                    ShowVerboseDebugMessage("Set Parity: " + Value.ToString(), 2)
                End If
                Select Case Value
                    Case EParity.None
                        oSerialNet.Parity = System.IO.Ports.Parity.None
                    Case EParity.Odd
                        oSerialNet.Parity = System.IO.Ports.Parity.Odd
                    Case EParity.Even
                        oSerialNet.Parity = System.IO.Ports.Parity.Even
                    Case EParity.Mark
                        oSerialNet.Parity = System.IO.Ports.Parity.Mark
                    Case EParity.Space
                        oSerialNet.Parity = System.IO.Ports.Parity.Space
                End Select
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property ParityReplace() As Byte Implements IPortWrapper.ParityReplace
        Get
            Return oSerialNet.ParityReplace
        End Get
        Set(ByVal Value As Byte)
            Try
                If (oSerialNet.ParityReplace <> Value) Then
                    ShowVerboseDebugMessage("Set ParityReplace: " + Value.ToString(), 2)
                End If
                oSerialNet.ParityReplace = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property PortName() As String Implements IPortWrapper.PortName
        Get
            Return oSerialNet.PortName
        End Get
        Set(ByVal Value As String)
            If (oSerialNet.PortName <> Value) Then
                ShowVerboseDebugMessage("Set PortName: " + Value.ToString(), 2)
            End If
            oSerialNet.PortName = Value
        End Set
    End Property

    Public Property ReadBufferSize() As Integer Implements IPortWrapper.ReadBufferSize
        Get
            Return oSerialNet.ReadBufferSize
        End Get
        Set(ByVal Value As Integer)
            ' SerialPort exceptions are swallowed here. An invalid size, or a change while the
            ' port is open, keeps the old value with no error.
            Try
                If (oSerialNet.ReadBufferSize <> Value) Then
                    ShowVerboseDebugMessage("Set ReadBufferSize: " + Value.ToString(), 2)
                End If
                oSerialNet.ReadBufferSize = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property ReadTimeout() As Integer Implements IPortWrapper.ReadTimeout
        Get
            Return oSerialNet.ReadTimeout
        End Get
        Set(ByVal Value As Integer)
            ' A rejected value, such as a negative timeout other than -1, is swallowed and the old
            ' timeout stays.
            Try
                If (oSerialNet.ReadTimeout <> Value) Then
                    ShowVerboseDebugMessage("Set ReadTimeout: " + Value.ToString(), 2)
                End If
                oSerialNet.ReadTimeout = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property ReceivedBytesThreshold() As Integer
        Get
            Return oSerialNet.ReceivedBytesThreshold
        End Get
        Set(ByVal Value As Integer)
            Try
                If (oSerialNet.ReceivedBytesThreshold <> Value) Then
                    ShowVerboseDebugMessage("Set ReceivedBytesThreshold: " + Value.ToString(), 2)
                End If
                oSerialNet.ReceivedBytesThreshold = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property RtsEnable() As Boolean
        Get
            Return oSerialNet.RtsEnable
        End Get
        Set(ByVal Value As Boolean)
            Try
                If (oSerialNet.RtsEnable <> Value) Then
                    ShowVerboseDebugMessage("Set RtsEnable: " + Value.ToString(), 2)
                End If
                oSerialNet.RtsEnable = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Enum EStopBits
        None
        One
        Two
        OnePointFive
    End Enum

    Public Property StopBits() As EStopBits Implements IPortWrapper.StopBits
        Get
            Select Case oSerialNet.StopBits
                Case System.IO.Ports.StopBits.One
                    Return EStopBits.One
                Case System.IO.Ports.StopBits.Two
                    Return EStopBits.Two
                Case System.IO.Ports.StopBits.OnePointFive
                    Return EStopBits.OnePointFive
                ' Any other value, including None, reads back as One.
                Case Else
                    Return EStopBits.One
            End Select
        End Get
        Set(ByVal Value As EStopBits)
            Try
                ' EStopBits follows System.IO.Ports.StopBits in order, so the integer compare
                ' works. EStopBits.None matches no Case and leaves StopBits unchanged.
                If (CInt(oSerialNet.StopBits) <> CInt(Value)) Then
                    ShowVerboseDebugMessage("Set StopBits: " + Value.ToString(), 2)
                End If
                Select Case Value
                    Case EStopBits.One
                        Me.oSerialNet.StopBits = System.IO.Ports.StopBits.One
                    Case EStopBits.Two
                        Me.oSerialNet.StopBits = System.IO.Ports.StopBits.Two
                    Case EStopBits.OnePointFive
                        Me.oSerialNet.StopBits = System.IO.Ports.StopBits.OnePointFive
                End Select
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property WriteBufferSize() As Integer Implements IPortWrapper.WriteBufferSize
        Get
            Return oSerialNet.WriteBufferSize
        End Get
        Set(ByVal Value As Integer)
            ' As with ReadBufferSize, a rejected size leaves the old value with no error.
            Try
                If (oSerialNet.WriteBufferSize <> Value) Then
                    ShowVerboseDebugMessage("Set WriteBufferSize: " + Value.ToString(), 2)
                End If
                oSerialNet.WriteBufferSize = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property WriteTimeout() As Integer Implements IPortWrapper.WriteTimeout
        Get
            Return oSerialNet.WriteTimeout
        End Get
        Set(ByVal Value As Integer)
            ' A rejected value is swallowed and the old timeout stays.
            Try
                If (oSerialNet.WriteTimeout <> Value) Then
                    ShowVerboseDebugMessage("Set WriteTimeout: " + Value.ToString(), 2)
                End If
                oSerialNet.WriteTimeout = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property Encoding() As System.Text.Encoding Implements IPortWrapper.Encoding
        Get
            Return oSerialNet.Encoding
        End Get
        Set(ByVal Value As System.Text.Encoding)
            Try
                ' IsNot compares references, so an equal encoding in a different instance is still
                ' logged as a change. A Nothing value throws here and is swallowed.
                If (oSerialNet.Encoding IsNot Value) Then
                    ShowVerboseDebugMessage("Set Encoding: " + Value.ToString(), 2)
                End If
                oSerialNet.Encoding = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Friend Property IsUSB2LOGICdrive() As Boolean
        Get
            Return _IsUSB2LOGICdrive
        End Get
        Set(ByVal Value As Boolean)
            _IsUSB2LOGICdrive = Value
        End Set
    End Property

#End Region

#Region " inherit doc"

    ''' <summary>
    ''' Default constructor creating a new instance
    ''' of wrapper class around .Net's SerialPort
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' A SerialPort with library defaults. Assigning the WithEvents field hooks the
        ' ErrorReceived and Disposed handlers.
        oSerialNet = New SerialPort()
    End Sub

    ''' <summary>
    ''' This constructor can be used to attach to existing
    ''' instance of SerialPort and use it via wrapper class
    ''' functions.
    ''' 
    ''' The wrapper class functions are threadsave implementations
    ''' of SerialPort functions.
    ''' 
    ''' </summary>
    ''' <param name="oSerialPort"></param>
    ''' <remarks>
    ''' 
    ''' Used to patch an already existing SerialPort 
    ''' instance by a wrapper instance.
    ''' 
    ''' </remarks>
    Public Sub New(ByVal oSerialPort As SerialPort)
        MyBase.New()
        ' Holds the caller's instance itself, not a copy. WithEvents hooks ErrorReceived1 and
        ' oSerialNetDisposed to it, and Close disposes it for the caller as well.
        oSerialNet = oSerialPort
    End Sub

#End Region

#Region " public functions "

    Public Property ReceivedError() As EnumErrorType
        Get
            Return Me.oReceivedErrorType
        End Get
        Private Set(ByVal Value As EnumErrorType)
            Me.oReceivedErrorType = Value
        End Set
    End Property

    Dim oReceivedErrorType As EnumErrorType = EnumErrorType.None

    Public Enum EnumErrorType
        TXFull = SerialError.TXFull
        Frame = SerialError.Frame
        RXParity = SerialError.RXParity
        Overrun = SerialError.Overrun
        RXOver = SerialError.RXOver
        None = 0
    End Enum

    Public Sub ErrorReceived1(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles oSerialNet.ErrorReceived
        'e.EventType
        'Frame
        'The hardware detected a framing error.
        'Overrun
        'A character buffer overrun has occurred. The next character is lost.
        'RXOver
        'An input buffer overflow has occurred. There is either no room in the input buffer, or a
        'character was received after the end-of-file (EOF) character.
        'RXParity
        'The hardware detected a parity error.
        'TXFull
        'The application tried to transmit a character, but the output buffer was full.

        Select Case e.EventType
            Case SerialError.Frame 'The hardware detected a framing error.
                ' EnumErrorType values equal the SerialError bits, so Or collects every error seen
                ' since the last write. For example, a framing error followed by a parity error
                ' leaves Frame Or RXParity. None is 0 and does not disturb the bits.
                ReceivedError = ReceivedError Or EnumErrorType.Frame
                ShowVerboseDebugMessage("SERIALPORTWRAPPER ErrorReceived: Framing error.", -1)
            Case SerialError.Overrun 'A character buffer overrun has occurred. The next character is lost.
                ReceivedError = ReceivedError Or EnumErrorType.Overrun
                ShowVerboseDebugMessage("SERIALPORTWRAPPER ErrorReceived: Character buffer overrun.", -1)
            Case SerialError.RXOver 'An input buffer overflow has occurred.
                'There is either no room in the input buffer, or a
                'character was received after the end-of-file (EOF) character.
                ReceivedError = ReceivedError Or EnumErrorType.RXOver
                ShowVerboseDebugMessage("SERIALPORTWRAPPER ErrorReceived: Input buffer overflow.", -1)
            Case SerialError.RXParity 'The hardware detected a parity error.
                ReceivedError = ReceivedError Or EnumErrorType.RXParity
                ShowVerboseDebugMessage("SERIALPORTWRAPPER ErrorReceived: Parity error.", -1)
            Case SerialError.TXFull 'The application tried to transmit a character, but the output buffer was full.
                ReceivedError = ReceivedError Or EnumErrorType.TXFull
                ShowVerboseDebugMessage("SERIALPORTWRAPPER ErrorReceived: Output buffer full.", -1)
            Case Else
                ' The first EventType is concatenated as its number, the second as its name.
                ShowVerboseDebugMessage( _
                    "COM error received: " & _
                    e.EventType & _
                    " (" & e.EventType.ToString() & "), " & _
                    e.ToString(), _
                    2)
        End Select
    End Sub

    ''' <summary>
    ''' Closes the port connection, disposes the internal SerialPort's object, and sets the IsOpen property to false.
    ''' </summary>
    Public Sub Close() Implements IPortWrapper.Close
        SyncLock oPadLock
            Try
                If Me.oSerialNet.IsOpen AndAlso _
                   Me.oSerialNet.BaseStream IsNot Nothing AndAlso _
                   Me.oSerialNet.BaseStream.CanRead Then
                    ' Undoes the GC.SuppressFinalize done in Open, so the base stream can be
                    ' finalized again once the port is closed. It runs only while the port is open
                    ' and the stream is still readable. Any failure is ignored so the close always
                    ' goes on.
                    GC.ReRegisterForFinalize(Me.oSerialNet.BaseStream)
                End If
            Catch ex As Exception
            End Try
            ActivePortMode = IPortWrapper.EPortMode.NONE
            ' SyncLock is reentrant for the same thread, so taking oPadLock again inside
            ' CloseBaseStreamPort does not deadlock. ActivePortMode is set to NONE before the port
            ' is disposed.
            CloseBaseStreamPort()
        End SyncLock

        ShowVerboseDebugMessage("Close()", 2)
    End Sub

    Public Sub CloseBaseStreamPort()
        SyncLock oPadLock
            Try
                ' Each step has its own Try, so a failing stream close still leads to Dispose of
                ' the SerialPort. Dispose raises Disposed, which is handled by oSerialNetDisposed.
                If oBaseStream IsNot Nothing Then oBaseStream.Close()
            Catch ex As Exception
            End Try

            ShowVerboseDebugMessage("CloseBaseStream()", 2)
            Try
                Me.oSerialNet.Dispose()
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub


    ''' <summary>
    ''' Method used after signalling that a SerialPort has been disposed of.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsableAttribute( _
         System.ComponentModel.EditorBrowsableState.Always)> _
    Public Sub oSerialNetDisposed(ByVal sender As Object, ByVal e As EventArgs) Handles oSerialNet.Disposed
        ShowVerboseDebugMessage("COM disposed", 2)
    End Sub

    ''' <summary>
    '''(see SerialPort.DiscardInBuffer())
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DiscardInBuffer() Implements IPortWrapper.DiscardInBuffer
        Try
            ' Discarding on a closed port would throw, so the call is skipped then. Other errors
            ' are swallowed too.
            If Me.oSerialNet.IsOpen Then
                Me.oSerialNet.DiscardInBuffer()

                ShowVerboseDebugMessage("DiscardInBuffer()", 2)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' (see SerialPort.DiscardOutBuffer())
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DiscardOutBuffer() Implements IPortWrapper.DiscardOutBuffer
        Try
            ' Same rule as DiscardInBuffer: skipped on a closed port, and errors are swallowed.
            If Me.oSerialNet.IsOpen Then
                Me.oSerialNet.DiscardOutBuffer()

                ShowVerboseDebugMessage("DiscardOutBuffer()", 2)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' (see SerialPort.GetPortNames())
    ''' </summary>
    Public Function GetPortNames() As String() Implements IPortWrapper.GetPortNames
        GetPortNames = SerialPort.GetPortNames()

        ' Sorts as strings, so "COM10" comes before "COM2".
        Array.Sort(GetPortNames)
    End Function

    Public Function GetAvailableCOMPorts() As String()
        ' Same as GetAvailablePorts: USB-to-serial adapters are included.
        Return GetAvailableCOMPorts(True)
    End Function

    Public Function GetAvailablePorts() As String() Implements IPortWrapper.GetAvailablePorts
        Return GetAvailableCOMPorts(True)
    End Function

    ''' <summary>
    ''' Returns an array of serial port names for the current computer.
    ''' </summary>
    ''' <returns>An array() of serial port names for the current computer.</returns>
    ''' <remarks>Unlike the .NET's SerialPort.GetPortNames() an empty array will be returned 
    ''' if no ports are found.  Also unlike SerialPort.GetPortNames() this function
    ''' will also ensure that the lowest numbered serial ports at returned first.</remarks>
    Public Function GetAvailableCOMPorts(ByVal bIncludeUSBToSerialConverter As Boolean) As String()
        ' return just the ports that are found on the system.  no USB-To-
        ' Serial adapters are considered here.
        Dim dStart As DateTime = DateTime.Now
        ' Keys are port numbers, so results come out in numeric order, unlike the string sort in
        ' GetPortNames.
        Dim alCOM As New SortedList(Of Integer, String)
        Dim sPort As String = ""

        Dim asGetPortNames As List(Of String)


        Try
            ' Grab data about all serial ports on this computer
            Using oSerialPortSearcher As New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_SerialPort")
            Using oSerialPorts As ManagementObjectCollection = oSerialPortSearcher.Get()

            ' Grab the device id for each particular serial port found

            For Each oObject As ManagementObject In oSerialPorts
                sPort = oObject("DeviceID").ToString
                ' Keyed by the number after the three-letter "COM" prefix, so "COM10" becomes 10
                ' and sorts after "COM2". A DeviceID without a number after the prefix, or a
                ' repeated number, throws. The general catch then ends the scan and keeps the
                ' ports found so far.
                alCOM.Add(CInt(sPort.Remove(0, 3)), sPort)
            Next oObject
            End Using
            End Using

        Catch oManagement As ManagementException
            ShowVerboseDebugMessage(oManagement, _
                                    "GetAvailableCOMPorts(): An ManagementException " +
                                    "error occurred while querying for WMI data.", _
                                    -1)

        Catch oEx As Exception
            ShowVerboseDebugMessage(oEx, _
                                    "GetAvailableCOMPorts(): General error occurred " + _
                                    "while querying for WMI data.", _
                                    -1)

        End Try

        If bIncludeUSBToSerialConverter Then
            Dim s() As String = GetAvailableUSBToSerialCOMPorts()
            For Each sPortAdd In s
                ' These names already passed CInt in GetAvailableUSBToSerialCOMPorts, so the
                ' conversion cannot fail here.
                Dim iAdd As Integer = CInt(sPortAdd.Remove(0, 3))
                ' A port reported by both WMI queries is listed once, and the Win32_SerialPort
                ' entry is kept.
                If alCOM.ContainsKey(iAdd) = False Then
                    alCOM.Add(iAdd, sPortAdd)
                End If
            Next
        End If

        ' The time covers both WMI queries when adapters are included. The result is an empty
        ' array, not Nothing, when both queries fail.
        ShowVerboseDebugMessage("GetAvailableCOMPorts(): " + _
                                "Time COM WMI [ms]: " + _
                                CStr(CInt(DateTime.Now.Subtract(dStart).TotalMilliseconds)), _
                                -1)

        asGetPortNames = New List(Of String)

        For Each sID As String In alCOM.Values
            asGetPortNames.Add(sID)
        Next sID

        Return asGetPortNames.ToArray()
    End Function

    Private Function GetAvailableUSBToSerialCOMPorts() As String()
        Dim alCOM As New SortedList(Of Integer, String)

        Try
            Dim asGetPortNames() As String = SerialPort.GetPortNames()
            ' Only names that SerialPort.GetPortNames also reports can be matched below.
            Using oSearcher As New ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'")
            Using oResults As ManagementObjectCollection = oSearcher.Get()
            For Each oObject As ManagementObject In oResults
                ' Upper-cased so "usb" matches in any case and the "(COMn)" suffix compare below
                ' ignores case.
                Dim sName As String = CStr(oObject("Name")).ToUpper()

                ' I am just happy with USB devices
                If sName.Contains("USB") Then

                    For Each s As String In asGetPortNames
                        ' Do not do plain sName.Contains(s) because 'COM1' will then also match "COM1 (COM10)", well that is
                        ' fraught with problems. So we look for the closing
                        ' parenthesis too
                        ' FTDI USB Dev1/A (COM12)
                        If sName.EndsWith(String.Format("({0})", s.ToUpper())) Then
                            ' Exit For keeps one port per device. If two devices end in the same
                            ' "(COMn)", Add throws and the general catch ends the scan with the
                            ' ports found so far.
                            alCOM.Add(CInt(s.Remove(0, 3)), s)
                            Exit For
                        End If
                    Next     ' s
                End If
            Next     ' oObject
            End Using
            End Using

        Catch oManagement As ManagementException
            ShowVerboseDebugMessage(oManagement, _
                                    "GetAvailableUSBToSerialCOMPorts(): An ManagementException " +
                                    "error occurred while querying for WMI data.", _
                                    -1)
        Catch oEx As Exception
            ShowVerboseDebugMessage(oEx, _
                                    "GetAvailableUSBToSerialCOMPorts(): General error occurred " + _
                                    "while querying for WMI data.", _
                                    -1)
        End Try

        Dim asGetPortNames2 As New List(Of String)

        For Each sID As String In alCOM.Values
            asGetPortNames2.Add(sID)
        Next sID

        Return asGetPortNames2.ToArray()
    End Function

    ''' <summary>
    ''' (see SerialPort.Open())
    ''' </summary>
    Public Sub Open() Implements IPortWrapper.Open

        Try
            ' Runs on the port name before Open. Any exception from it is ignored, so Open is
            ' still tried.
            clsSerialPortFixer.Execute(Me.PortName)
        Catch ex As Exception
        End Try

        ' Unlike most setters here, exceptions from Open reach the caller, and then no stream is
        ' cached.
        Me.oSerialNet.Open()
        ShowVerboseDebugMessage("Open()", 2)

        Try
            ' Pairs with GC.ReRegisterForFinalize in Close; keep the two together when changing
            ' either.
            If Me.IsOpen AndAlso _
               oSerialNet.BaseStream IsNot Nothing Then

                ' disable finalization of the source stream
                ' since we already call oBaseStream.Close()

                GC.SuppressFinalize(oSerialNet.BaseStream)

            End If
        Catch ex As Exception
        End Try

        ' Cached so CloseBaseStreamPort can close this stream later. It is set only after a
        ' successful Open, so it stays Nothing until then.
        oBaseStream = oSerialNet.BaseStream
    End Sub

    ''' <summary>
    ''' (see SerialPort.Read())
    ''' </summary>
    ''' <param name="buffer"></param>
    ''' <param name="offset"></param>
    ''' <param name="count"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Read(ByRef buffer() As Byte, _
                         ByVal offset As Integer, _
                         ByVal count As Integer) As Integer Implements IPortWrapper.Read

        Try
            Return Me.oSerialNet.Read(buffer, offset, count)

        Finally
            ' Runs in Finally, so the log fires even when Read throws. It shows the whole buffer,
            ' not just the bytes read.
            ShowVerboseDebugMessage("Read()", buffer, 2)
        End Try
    End Function


    ''' <summary>
    ''' (see SerialPort.Read())
    ''' </summary>
    ''' <param name="buffer"></param>
    ''' <param name="offset"></param>
    ''' <param name="count"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Read(ByRef buffer() As Char, _
                         ByVal offset As Integer, _
                         ByVal count As Integer) As Integer Implements IPortWrapper.Read

        Try
            Return Me.oSerialNet.Read(buffer, offset, count)

        Finally
            ' Logs the whole char array, encoded with the port's Encoding, not only the chars
            ' read.
            ShowVerboseDebugMessage("Read()", _
                                    Me.Encoding.GetBytes(buffer), _
                                    2)
        End Try
    End Function

    ''' <summary>
    ''' Dummy function in case a serial port being used as USB2LOGIC drive.
    '''
    ''' </summary>
    ''' <param name="address"></param>
    ''' <param name="buffer"></param>
    ''' <param name="offset"></param>
    ''' <param name="count"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 
    ''' </remarks>
    Public Function Read(ByVal address() As Byte, _
                         ByRef buffer() As Byte, _
                         ByVal offset As Integer, _
                         ByVal count As Integer) As Integer Implements IPortWrapper.Read
        ' Always -1; no data is read on this port type.
        Return -1
    End Function

    ''' <summary>
    ''' (see SerialPort.ReadByte())
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadByte() As Byte Implements IPortWrapper.ReadByte

        ' Read before the Try, so nothing is logged when ReadByte throws, for example on a
        ' timeout.
        Dim a = CByte(Me.oSerialNet.ReadByte())

        Try
            Return a

        Finally
            ShowVerboseDebugMessage("ReadByte()", New Byte() {a}, 2)
        End Try
    End Function

    ''' <summary>
    ''' (see SerialPort.ReadExisting())
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadExisting() As Byte()

        ' The bytes already received are returned as they are, without any text encoding.
        Dim a(Me.oSerialNet.BytesToRead - 1) As Byte
        ReDim Preserve a(Me.oSerialNet.Read(a, 0, a.Length) - 1)

        Try
            Return a

        Finally
            ShowVerboseDebugMessage("ReadExisting()", a, 2)
        End Try
    End Function

    ''' <summary>
    ''' (see SerialPort.ReadLine())
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadLine() As String

        ' Read before the Try, so only a completed line is logged.
        Dim a = Me.oSerialNet.ReadLine

        Try
            Return a

        Finally
            ShowVerboseDebugMessage("ReadLine(): " + a, 2)
        End Try
    End Function

    ''' <summary>
    ''' (see SerialPort.ReadTo())
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadTo(ByVal value As String) As String

        Dim a = Me.oSerialNet.ReadTo(value)

        Try
            Return a

        Finally
            ShowVerboseDebugMessage("ReadTo(): " + a, 2)
        End Try
    End Function

    ''' <summary>
    ''' (see SerialPort.Write())
    ''' </summary>
    ''' <param name="buffer"></param>
    ''' <param name="offset"></param>
    ''' <param name="count"></param>
    ''' <remarks></remarks>
    Public Sub Write(ByVal buffer() As Byte, _
                     ByVal offset As Integer, _
                     ByVal count As Integer) Implements IPortWrapper.Write

        ' Clears the error flags before each send, so ReceivedError afterwards shows only line
        ' errors raised since this write.
        ReceivedError = EnumErrorType.None

        Me.oSerialNet.Write(buffer, offset, count)

        ShowVerboseDebugMessage("Write()", buffer, 2)
    End Sub

    ''' <summary>
    ''' (see SerialPort.Write())
    ''' </summary>
    ''' <param name="buffer"></param>
    ''' <param name="offset"></param>
    ''' <param name="count"></param>
    ''' <remarks></remarks>
    Public Sub Write(ByVal buffer() As Char, _
                     ByVal offset As Integer, _
                     ByVal count As Integer) Implements IPortWrapper.Write

        ' As in the byte Write, errors are cleared before sending.
        ReceivedError = EnumErrorType.None

        Me.oSerialNet.Write(buffer, offset, count)

        ShowVerboseDebugMessage("Write()", Me.Encoding.GetBytes(buffer), 2)
    End Sub

    ''' <summary>
    ''' (see SerialPort.Write())
    ''' </summary>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Public Sub Write(ByVal text As String)

        ' As in the byte Write, errors are cleared before sending.
        ReceivedError = EnumErrorType.None

        Me.oSerialNet.Write(text)

        ShowVerboseDebugMessage("Write(): " + text, 2)
    End Sub

    ''' <summary>
    ''' Dummy function in case a serial port being used as USB2LOGIC drive.
    '''
    ''' </summary>
    ''' <param name="address"></param>
    ''' <param name="buffer"></param>
    ''' <param name="offset"></param>
    ''' <param name="count"></param>
    ''' <remarks></remarks>
    Public Function Write(ByVal address() As Byte, _
                          ByVal buffer() As Byte, _
                          ByVal offset As Integer, _
                          ByVal count As Integer) As Integer Implements IPortWrapper.Write
        ' Always -1; nothing is written.
        Return -1
    End Function

    ''' <summary>
    ''' (see SerialPort.WriteLine())
    ''' </summary>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Public Sub WriteLine(ByVal text As String)

        ' As in the byte Write, errors are cleared before sending.
        ReceivedError = EnumErrorType.None

        Me.oSerialNet.WriteLine(text)

        ShowVerboseDebugMessage("WriteLine(): " + text, 2)
    End Sub

    ''' <summary>
    ''' Special function
    '''
    ''' Sends data and reads back data.
    '''
    ''' ATTENTION: Please use this function carefully.
    '''            It is preferred to use separate Write() and Read() methods 
    '''            instead of TransferData() method.
    ''' 
    ''' ATTENTION: This call may cause crashes in functions called via timers.
    ''' 
    ''' </summary>
    ''' <param name="WriteBuffer"></param>
    ''' <param name="WriteOffset"></param>
    ''' <param name="WriteCount"></param>
    ''' <param name="ReadBuffer"></param>
    ''' <param name="ReadOffset"></param>
    ''' <param name="ReadCount"></param>
    ''' <remarks>
    '''     Blocking method!
    '''     System.Threading.Thread.Sleep() is a blocking call important in scanner mode.
    '''     No need to sleep in case of slave mode.
    ''' </remarks>
    ''' <returns>
    '''     Number of bytes succesfully read.
    '''</returns>
    Public Function TransferData(ByVal WriteBuffer() As Byte,
                                 ByVal WriteOffset As Integer,
                                 ByVal WriteCount As Integer,
                                 ByRef ReadBuffer() As Byte,
                                 ByVal ReadOffset As Integer,
                                 ByVal ReadCount As Integer) As Integer Implements IPortWrapper.TransferData

        ' Stale input is dropped first, so the Read below returns only bytes that arrive after
        ' this command. On a closed port both calls do nothing and Write then throws.
        Me.DiscardInBuffer()
        Me.DiscardOutBuffer()

        ' Send cmd string
        Me.Write(WriteBuffer, WriteOffset, WriteCount)

        ' To give some time to 
        ' to set oReply.
        '
        ' reason: slave replies quite fast, the function is often
        '         returning before slave was replied.
        Thread.Sleep(Math.Max(0, Me.ReadTimeout))
        ' Read can wait up to ReadTimeout again after the Sleep, so a call can take about twice
        ' ReadTimeout; 500 ms gives up to about 1000 ms. With ReadTimeout at -1 (infinite), the
        ' Sleep is skipped and Read waits for data. The count returned may be less than ReadCount.
        Return Me.Read(ReadBuffer, ReadOffset, ReadCount)
    End Function

    ''' <summary>
    ''' Tries to identify the serial port parameters
    ''' (data rate, data bits, stop bits, parity) at which the slave is
    ''' answering an inquiry.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function Identify() As Integer Implements IPortWrapper.Identify
        ' Always 0; no parameters are probed.
        Return 0
    End Function

    Friend Delegate Sub SerialErrorReceivedEventHandlerDelegate(ByVal sender As Object, ByVal e As SerialErrorReceivedEventArgs)

#End Region

End Class

End Namespace
