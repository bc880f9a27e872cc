' Wraps a System.IO.Ports.SerialPort behind IPortWrapper, passing most settings straight through
' while translating parity and stop bits through its own enums. Open prepares the port, opens it
' and caches its base stream; Close and CloseBaseStreamPort close that stream and dispose the port
' under one lock. Hardware errors raised by the port are OR-ed into ReceivedError, which each
' Write call resets first, so the flags read afterwards cover only events since the last write.
' Port discovery merges WMI queries for onboard and USB-based ports into one list ordered by port
' number.
Option Strict On

Imports System.IO.Ports
Imports System.ComponentModel
Imports System.Management

Namespace Garrovik.Communication
Public Class SerialPortWrapper : Implements IPortWrapper

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whichever SerialPort is assigned here,
    ''' including one passed to the constructor.
    ''' </summary>
    Private WithEvents oSerialNet As SerialPort
    ''' <summary>
    ''' Base stream captured in Open so CloseBaseStreamPort can close it; stays Nothing until the
    ''' first successful Open.
    ''' </summary>
    Private oBaseStream As System.IO.Stream
    ''' <summary>
    ''' Serializes Close and CloseBaseStreamPort; Close calls CloseBaseStreamPort while holding it,
    ''' which works because SyncLock is reentrant on the same thread.
    ''' </summary>
    Private oPadLock As Object = New Object()

    ReadOnly Property PortType() As IPortWrapper.EPortType Implements IPortWrapper.PortType
        Get
            Return IPortWrapper.EPortType.SERIALPORT
        End Get
    End Property
    ''' <summary>
    ''' Values equal the library Parity members, so the two enums line up one to one.
    ''' </summary>
    Public Enum EParity
        None = System.IO.Ports.Parity.None
        Odd = System.IO.Ports.Parity.Odd
        Even = System.IO.Ports.Parity.Even
        Mark = System.IO.Ports.Parity.Mark
        Space = System.IO.Ports.Parity.Space
    End Enum
    ''' <summary>
    ''' None has no counterpart in the StopBits setter, so assigning it leaves the port's stop bits
    ''' unchanged.
    ''' </summary>
    Public Enum EStopBits
        None = 0
        One = System.IO.Ports.StopBits.One
        Two = System.IO.Ports.StopBits.Two
        OnePointFive = System.IO.Ports.StopBits.OnePointFive
    End Enum

#Region "WRAPPED PROPERTIES OF SERIAL PORT CLASS"
    Property BaudRate() As Integer Implements IPortWrapper.BaudRate
        Get
            Return oSerialNet.BaudRate
        End Get
        Set(ByVal value As Integer)
            oSerialNet.BaudRate = value
        End Set
    End Property

    Property BreakState() As Boolean
        Get
            Return oSerialNet.BreakState
        End Get
        Set(ByVal value As Boolean)
            oSerialNet.BreakState = value
        End Set
    End Property

    ReadOnly Property BytesToRead() As Integer Implements IPortWrapper.BytesToRead
        Get
            Return oSerialNet.BytesToRead
        End Get
    End Property

    ReadOnly Property BytesToWrite() As Integer
        Get
            Return oSerialNet.BytesToWrite
        End Get
    End Property

    Property DataBits() As Integer Implements IPortWrapper.DataBits
        Get
            Return oSerialNet.DataBits
        End Get
        Set(ByVal value As Integer)
            oSerialNet.DataBits = value
        End Set
    End Property

    Property DiscardNull() As Boolean
        Get
            Return oSerialNet.DiscardNull
        End Get
        Set(ByVal value As Boolean)
            oSerialNet.DiscardNull = value
        End Set
    End Property

    Property DtrEnable() As Boolean Implements IPortWrapper.DtrEnable
        Get
            Return oSerialNet.DtrEnable
        End Get
        Set(ByVal value As Boolean)
            oSerialNet.DtrEnable = value
        End Set
    End Property

    ReadOnly Property IsOpen() As Boolean Implements IPortWrapper.IsOpen
        Get
            Return oSerialNet.IsOpen
        End Get
    End Property

    Property NewLine() As String
        Get
            Return oSerialNet.NewLine
        End Get
        Set(ByVal value As String)
            oSerialNet.NewLine = value
        End Set
    End Property

    Property Parity() As EParity Implements IPortWrapper.Parity
        Get
            ' Any value outside the five known members reads back as None rather than failing.
            Select Case oSerialNet.Parity
                Case System.IO.Ports.Parity.None
                    Return SerialPortWrapper.EParity.None

                Case System.IO.Ports.Parity.Odd
                    Return SerialPortWrapper.EParity.Odd

                Case System.IO.Ports.Parity.Even
                    Return SerialPortWrapper.EParity.Even

                Case System.IO.Ports.Parity.Mark
                    Return SerialPortWrapper.EParity.Mark

                Case System.IO.Ports.Parity.Space
                    Return SerialPortWrapper.EParity.Space

                Case Else
                    Return SerialPortWrapper.EParity.None
            End Select


        End Get
        Set(ByVal value As EParity)
            ' An undefined EParity value matches no case and leaves the port's parity unchanged.
            Select Case value
                Case SerialPortWrapper.EParity.None
                    oSerialNet.Parity = System.IO.Ports.Parity.None

                Case SerialPortWrapper.EParity.Odd
                    oSerialNet.Parity = System.IO.Ports.Parity.Odd

                Case SerialPortWrapper.EParity.Even
                    oSerialNet.Parity = System.IO.Ports.Parity.Even

                Case SerialPortWrapper.EParity.Mark
                    oSerialNet.Parity = System.IO.Ports.Parity.Mark

                Case SerialPortWrapper.EParity.Space
                    oSerialNet.Parity = System.IO.Ports.Parity.Space


            End Select
        End Set
    End Property

    Property ParityReplace() As Byte Implements IPortWrapper.ParityReplace
        Get
            Return oSerialNet.ParityReplace
        End Get
        Set(ByVal value As Byte)
            oSerialNet.ParityReplace = value
        End Set
    End Property

    Property PortName() As String Implements IPortWrapper.PortName
        Get
            Return oSerialNet.PortName
        End Get
        Set(ByVal value As String)
            oSerialNet.PortName = value
        End Set
    End Property

    Property ReadBufferSize() As Integer Implements IPortWrapper.ReadBufferSize
        Get
            Return oSerialNet.ReadBufferSize
        End Get
        Set(ByVal value As Integer)
            oSerialNet.ReadBufferSize = value
            ' Remembering the value lets ReadBufferSize_Internal answer without going back to the
            ' port.
            iReadBufferSizeTMP = value

        End Set
    End Property
    ''' <summary>
    ''' -1 marks that no size has been cached yet.
    ''' </summary>
    Private iReadBufferSizeTMP As Integer = -1
    Protected ReadOnly Property ReadBufferSize_Internal() As Integer
        Get
            ' On first use reads the port's current size, for example the library default when
            ' nothing was set, and keeps it; a later ReadBufferSize assignment overwrites the
            ' cache.
            If iReadBufferSizeTMP < 0 Then
                iReadBufferSizeTMP = ReadBufferSize
            End If
            Return iReadBufferSizeTMP
        End Get
    End Property
    Property ReadTimeout() As Integer Implements IPortWrapper.ReadTimeout
        Get
            Return oSerialNet.ReadTimeout
        End Get
        Set(ByVal value As Integer)
            oSerialNet.ReadTimeout = value
        End Set
    End Property

    Property ReceivedBytesThreshold() As Integer
        Get
            Return oSerialNet.ReceivedBytesThreshold
        End Get
        Set(ByVal value As Integer)
            oSerialNet.ReceivedBytesThreshold = value
        End Set
    End Property

    Property RtsEnable() As Boolean
        Get
            Return oSerialNet.RtsEnable
        End Get
        Set(ByVal value As Boolean)
            oSerialNet.RtsEnable = value
        End Set
    End Property

    Property StopBits() As EStopBits Implements IPortWrapper.StopBits
        Get
            ' Unrecognised values read back as One, so EStopBits.None is never returned.
            Select Case oSerialNet.StopBits
                Case System.IO.Ports.StopBits.One
                    Return SerialPortWrapper.EStopBits.One

                Case System.IO.Ports.StopBits.Two
                    Return SerialPortWrapper.EStopBits.Two


                Case System.IO.Ports.StopBits.OnePointFive
                    Return SerialPortWrapper.EStopBits.OnePointFive

                Case Else
                    Return SerialPortWrapper.EStopBits.One
            End Select

        End Get
        Set(ByVal value As EStopBits)
            ' EStopBits.None and any undefined value fall through without touching the port.
            Select Case value
                Case SerialPortWrapper.EStopBits.One
                    oSerialNet.StopBits = System.IO.Ports.StopBits.One

                Case SerialPortWrapper.EStopBits.Two
                    oSerialNet.StopBits = System.IO.Ports.StopBits.Two


                Case SerialPortWrapper.EStopBits.OnePointFive
                    oSerialNet.StopBits = System.IO.Ports.StopBits.OnePointFive

            End Select
        End Set
    End Property

    Property WriteBufferSize() As Integer Implements IPortWrapper.WriteBufferSize
        Get
            Return oSerialNet.WriteBufferSize
        End Get
        Set(ByVal value As Integer)
            oSerialNet.WriteBufferSize = value
        End Set
    End Property

    Property WriteTimeout() As Integer Implements IPortWrapper.WriteTimeout
        Get
            Return oSerialNet.WriteTimeout
        End Get
        Set(ByVal value As Integer)
            oSerialNet.WriteTimeout = value
        End Set
    End Property


    Property Encoding() As System.Text.Encoding Implements IPortWrapper.Encoding
        Get
            Return oSerialNet.Encoding
        End Get
        Set(ByVal value As System.Text.Encoding)
            oSerialNet.Encoding = value
        End Set
    End Property

#End Region

    Public Sub New()
        oSerialNet = New SerialPort()
    End Sub

    Public Sub New(ByVal oSerialPort As SerialPort)
        ' The given port is used as is, so its existing settings and open state carry over;
        ' assigning it to the WithEvents field hooks its ErrorReceived event.
        oSerialNet = oSerialPort
    End Sub

#Region "ERROR HANDLING"

    ''' <summary>
    ''' Members reuse the SerialError bit values so they can be combined with Or; None (0) is the
    ''' starting value of that accumulation.
    ''' </summary>
    Public Enum EnumErrorType
        TXFull = &H100                      ' Hardware transmit buffer not accessible
        Frame = SerialError.Frame       ' Hardware framing error
        RXParity = SerialError.RXParity ' Hardware parity error
        Overrun = SerialError.Overrun   ' Hardware character-buffer overrun
        RXOver = SerialError.RXOver     ' Hardware input-buffer overrun
        None = &H0                          ' No error
    End Enum
    ''' <summary>
    ''' Holds every error kind seen since the last Write as combined flags; the getter reads the
    ''' field without taking oErrorLock.
    ''' </summary>
    Public Property ReceivedError() As EnumErrorType
        Get
            Return oReceivedErrorType

        End Get
        Private Set(ByVal value As EnumErrorType)
            SyncLock (oErrorLock)
                oReceivedErrorType = value
            End SyncLock
        End Set
    End Property
    Private oReceivedErrorType As EnumErrorType = EnumErrorType.None
    Private oErrorLock As Object = New Object()

    Sub ErrorReceived1(ByVal sender As Object, _
                 ByVal e As SerialErrorReceivedEventArgs) _
    Handles oSerialNet.ErrorReceived

        ' The read-modify-write of ReceivedError runs under oErrorLock so two events on different
        ' threads cannot drop each other's flag; the setter locks the same object again, which
        ' SyncLock allows on the same thread. Example: a Frame event then an Overrun event leave
        ' Frame Or Overrun set until the next Write.
        SyncLock (oErrorLock)
        Select Case e.EventType
            Case SerialError.Frame
                Me.ReceivedError = Me.ReceivedError Or EnumErrorType.Frame
                Console.WriteLine("Framing error.")
            Case SerialError.Overrun
                Me.ReceivedError = Me.ReceivedError Or EnumErrorType.Overrun
                Console.WriteLine("Character buffer overrun.")
            Case SerialError.RXOver
                Me.ReceivedError = Me.ReceivedError Or EnumErrorType.RXOver
                Console.WriteLine("Input buffer overflow.")
            Case SerialError.RXParity
                Me.ReceivedError = Me.ReceivedError Or EnumErrorType.RXParity
                Console.WriteLine("Parity error.")
            Case SerialError.TXFull
                Me.ReceivedError = Me.ReceivedError Or EnumErrorType.TXFull
                Console.WriteLine("Output buffer full.")
        End Select
        End SyncLock

    End Sub

    Friend Delegate Sub SerialErrorReceivedEventHandlerDelegate(ByVal sender As Object, ByVal e As SerialErrorReceivedEventArgs)

#End Region

#Region "GET COM-PORTS"
    Public Sub Close() Implements IPortWrapper.Close
        ' Re-registering finalization undoes the GC.SuppressFinalize call made in Open before the
        ' stream is closed; failures here are ignored so the stream and port are still closed and
        ' disposed.
        SyncLock (oPadLock)
            Try
                If oSerialNet.IsOpen AndAlso oSerialNet.BaseStream IsNot Nothing AndAlso oSerialNet.BaseStream.CanRead Then
                    GC.ReRegisterForFinalize(oSerialNet.BaseStream)
                End If
            Catch ex As Exception
            End Try
            CloseBaseStreamPort()
        End SyncLock
    End Sub
    Public Sub CloseBaseStreamPort()
        SyncLock (oPadLock)
            ' CLOSE STREAM
            Try
                ' The stream is closed before the port is disposed, and each step swallows its own
                ' exceptions so a failure in one does not stop the other.
                If oBaseStream IsNot Nothing Then
                    oBaseStream.Close()
                End If
            Catch ex As Exception
            End Try

            Try
                ' DISPOSE SERIAL PORT
                oSerialNet.Dispose()
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub


    ''' <summary>
    ''' Attached to ErrorReceived alongside ErrorReceived1, so both run for each error event; this
    ''' one does nothing.
    ''' </summary>
    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Sub oSerialNetDisposed(ByVal sender As Object, _
                             ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) _
    Handles oSerialNet.ErrorReceived
    End Sub


    Public Sub DiscardInBuffer() Implements IPortWrapper.DiscardInBuffer

        Try
            ' Discarding is only attempted on an open port; on a closed port the call does
            ' nothing, and any exception is ignored.
            If oSerialNet.IsOpen Then
                oSerialNet.DiscardInBuffer()
            End If
        Catch ex As Exception
        End Try

    End Sub


    Public Sub DiscardOutBuffer() Implements IPortWrapper.DiscardOutBuffer

        Try
            If oSerialNet.IsOpen Then
                oSerialNet.DiscardOutBuffer()
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Sorted as strings, so COM10 comes before COM2, unlike GetAvailableCOMPorts which orders by
    ''' number.
    ''' </summary>
    Public Function GetPortNames() As String() Implements IPortWrapper.GetPortNames

        Dim obj As String() = SerialPort.GetPortNames()
        System.Array.Sort(Of String)(obj)
        Return obj
    End Function

    ''' <summary>
    ''' Both parameterless forms include USB converter ports.
    ''' </summary>
    Public Function GetAvailableCOMPorts() As String()
        Return Me.GetAvailableCOMPorts(True)
    End Function

    ''' <summary>
    ''' Interface entry point with the same result as GetAvailableCOMPorts().
    ''' </summary>
    Public Function GetAvailablePorts() As String() Implements IPortWrapper.GetAvailablePorts
        Return Me.GetAvailableCOMPorts(True)
    End Function

    Public Function GetAvailableCOMPorts(ByVal bIncludeUSBToSerialConverter As Boolean) As String()

        Dim start As Date = System.DateTime.Now
        ' Keyed by the numeric part of the port name so Values come out in numeric order, e.g.
        ' COM2, COM3, COM10.
        Dim dictComPorts As New SortedList(Of Int32, String)

        Dim sName As String = ""


        ' ******************************************
        ' look for onboard com ports
        ' ******************************************

        Try


            Using objCOMPorts As New ManagementObjectSearcher("root\CIMV2", _
                  "SELECT * FROM Win32_SerialPort")
            Using oResults As ManagementObjectCollection = objCOMPorts.Get()

            ' If the Query returns results, proceed.
            For Each obj As Management.ManagementObject In oResults
                sName = obj.Item("DeviceID").ToString
                ' A DeviceID such as COM3 loses its first three characters to give key 3. A
                ' non-numeric suffix or a repeated key throws, which the Catch below absorbs,
                ' ending the onboard scan but keeping ports already added.
                dictComPorts.Add(CInt(sName.Remove(0, 3)), sName)
            Next
            End Using
            End Using


        Catch ex As Management.ManagementException

        Catch ex As Exception

        End Try

        ' ******************************************

        ' look for ports connected over an usb to serial converter
        If bIncludeUSBToSerialConverter = True Then
            For Each usbport As String In Me.GetAvailableUSBToSerialCOMPorts()
                Dim iPortNumber As Integer = CInt(usbport.Remove(0, 3))
                ' USB ports already found by the onboard query are skipped, since Add would throw
                ' on a repeated key.
                If dictComPorts.ContainsKey(iPortNumber) = False Then
                    dictComPorts.Add(iPortNumber, usbport)
                End If
            Next
        End If

        ' convert dictionary to list
        Dim objPORTS As New List(Of String)
        ' A SortedList enumerates Values in key order, which fixes the order of the returned
        ' array.
        For Each compport As String In dictComPorts.Values
            objPORTS.Add(compport)
        Next

        Return objPORTS.ToArray

    End Function

    Private Function GetAvailableUSBToSerialCOMPorts() As String()

        Dim dictComPorts As New SortedList(Of Int32, String)

        ' Get a list of serial port names.
        Try

            ' Port names known to the system, used to pick the COM name out of each matching
            ' device name.
            Dim s() As String = SerialPort.GetPortNames()

            ' Use WMI to determine if the port is USB based or not

            Using objCOMPorts As New ManagementObjectSearcher("Select * from Win32_PnPEntity Where ClassGuid='{4D36E978-E325-11CE-BFC1-08002BE10318}'")
            Using oResults As ManagementObjectCollection = objCOMPorts.Get()

            ' If the Query returns results, proceed.
            For Each obj As Management.ManagementObject In oResults
                ' Upper-cased so the USB test and the suffix match ignore case.
                Dim sName As String = CType(obj.Item("Name"), String).ToUpper

                ' Only parse the name if it includes "USB"
                If sName.Contains("USB") Then

                    ' Extract the com port number from the Win32 name
                    For Each sPort As String In s
                        ' Matches device names ending in the port in parentheses, e.g. USB SERIAL
                        ' PORT (COM5) against COM5 gives key 5; Exit For stops after the first
                        ' matching port.
                        If sName.EndsWith(String.Format("({0})", sPort.ToUpper)) Then
                            dictComPorts.Add(CInt(sPort.Remove(0, 3)), sPort)
                            Exit For
                        End If
                    Next

                End If

            Next
            End Using
            End Using

        Catch ex As Management.ManagementException
        Catch ex As Exception
        End Try


        ' convert dictionary to list
        Dim objPORTS As New List(Of String)
        For Each compport As String In dictComPorts.Values
            objPORTS.Add(compport)
        Next

        Return objPORTS.ToArray

    End Function

#End Region

#Region "OBJECT OPEN/CLOSE"

    ''' <summary>
    ''' Opens Serial Port
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Open() Implements IPortWrapper.Open
        ' Runs SerialPortFixer for this port name before opening and ignores its failures, while
        ' an exception from the Open below reaches the caller and leaves oBaseStream unchanged.
        Try
            SerialPortFixer.clsSerialPortFixer.Execute(Me.PortName)
        Catch ex As Exception
        End Try
        Me.oSerialNet.Open()

        Try
            If Me.IsOpen AndAlso Me.oSerialNet.BaseStream IsNot Nothing Then
                ' Finalization of the base stream is suppressed while the port is open; Close
                ' re-registers it before closing.
                GC.SuppressFinalize(Me.oSerialNet.BaseStream)
            End If
        Catch ex As Exception
        End Try
        ' Cached so CloseBaseStreamPort closes the same stream that was opened here.
        oBaseStream = Me.oSerialNet.BaseStream
    End Sub

#End Region

#Region "DATA TRANSFER"

    Function Read(ByRef buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read
        Return Me.oSerialNet.Read(buffer, offset, count)
    End Function

    Function Read(ByRef buffer As Char(), ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read
        Return Me.oSerialNet.Read(buffer, offset, count)
    End Function

    Function ReadByte() As Byte Implements IPortWrapper.ReadByte
        ' The Integer from the port is converted to Byte with CByte.
        Return CByte(Me.oSerialNet.ReadByte())
    End Function

    Function ReadExisting() As Byte()
        ' Text read with the port's Encoding is turned into ASCII bytes, so characters outside
        ' ASCII come back as '?' (63).
        Return System.Text.Encoding.ASCII.GetBytes(Me.oSerialNet.ReadExisting())
    End Function

    Function ReadLine() As String
        ' Blocks until the NewLine sequence arrives or ReadTimeout elapses.
        Return Me.oSerialNet.ReadLine()
    End Function

    Function ReadTo(ByVal value As String) As String
        Return Me.oSerialNet.ReadTo(value)
    End Function

    Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) Implements IPortWrapper.Write
        ' Clearing the error flags before sending means ReceivedError afterwards reflects only
        ' events raised since this write; every Write overload does the same.
        Me.ReceivedError = EnumErrorType.None
        Me.oSerialNet.Write(buffer, offset, count)
    End Sub

    Sub Write(ByVal buffer() As Char, ByVal offset As Integer, ByVal count As Integer) Implements IPortWrapper.Write
        Me.ReceivedError = EnumErrorType.None
        Me.oSerialNet.Write(buffer, offset, count)
    End Sub

    Sub Write(ByVal text As String)
        Me.ReceivedError = EnumErrorType.None
        Me.oSerialNet.Write(text)
    End Sub

    Sub WriteLine(ByVal text As String)
        Me.ReceivedError = EnumErrorType.None
        ' WriteLine appends the NewLine property value after text.
        Me.oSerialNet.WriteLine(text)
    End Sub

#End Region

End Class
End Namespace
