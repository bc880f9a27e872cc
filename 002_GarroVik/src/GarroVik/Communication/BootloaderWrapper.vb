' Supplies an HS-bus variant of the PIC bootloader and a port that does nothing.
' PICBootloaderHSBUS hands its port and optional update delegate to PICBootloader and reports its
' own device class. It overrides serial setup so the adapter is initialised, connected and woken
' first. The port is then set to 115200 baud with 8 data bits, even parity and one stop bit, and
' the adapter is filtered and switched into bootloader mode. DummyPortWrapper meets IPortWrapper
' with no hardware: it never opens, has nothing to read, drops every write and lists no ports.
Imports System.Text

Namespace Garrovik.Communication

    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Class PICBootloaderHSBUS : Inherits PICBootloader

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance)
        End Sub

        ''' <summary>
        ''' Same as the one-argument constructor, but it also forwards the info-update delegate to
        ''' PICBootloader.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal dInfoUpdate As IBootloader.delegateFlashToolInfoUpdate)
            MyBase.New(oSerialInterfaceInstance, dInfoUpdate)
        End Sub

        ''' <summary>
        ''' Returns the tag that separates this variant from other PICBootloader classes.
        ''' </summary>
        Public Overrides Function GetDeviceType() As EnumBootloaderClass
            Return EnumBootloaderClass.PIC_HSBUS
        End Function

        ''' <summary>
        ''' Returns 0 on success, -4 if the filter cannot be set, -5 if the mode switch fails and
        ''' -10 if any step throws. The line settings are applied between waking the adapter and
        ''' setting its filter and mode.
        ''' </summary>
        Protected Overrides Function InitSerialInterface() As Integer
            Try
                With oSerial
                    ' Initialises, connects and wakes the adapter before any port settings change;
                    ' an exception from any of these calls ends the method with -10.
                    USB2LogicDrive.InitSerialInterface(oSerial, 100, 100)

                    USB2LogicDrive.Connect(oSerial)

                    USB2LogicDrive.SendSystemWakeUp(oSerial, 65000)

                    ' Drops any bytes queued in either direction before the line settings change,
                    ' so later reads start empty.
                    .DiscardOutBuffer()
                    .DiscardInBuffer()

                    .DtrEnable = False
                    .BaudRate = 115200
                    .Parity = SerialPortWrapper.EParity.Even
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One

                    ' The timeouts come from iTimeoutRead and iTimeoutWrite, not fixed numbers, so
                    ' those values govern every later read and write.
                    .ReadTimeout = iTimeoutRead
                    .WriteTimeout = iTimeoutWrite

                    ' Any nonzero result counts as failure and returns before the mode switch is
                    ' tried.
                    If (USB2LogicDrive.SetUSB2LogicDriveFilter(oSerial, USB2LogicDrive.EnumUSB2LogicDriveFilter.XCP_RX) <> 0) Then
                        Return -4
                    End If

                    ' Last step: puts the adapter in HS bootloader mode with the HANDSET bus
                    ' setting; a nonzero result means failure.
                    If (USB2LogicDrive.SwitchUSB2LogicDriveMode(oSerial, USB2LogicDrive.EnumUSB2LogicDriveMode.USB2HSBOOTLOADER, USB2LogicDrive.EnumUSB2LogicDriveHSBusMode.HANDSET) <> 0) Then
                        Return -5
                    End If
                End With

            Catch oEx As Exception

                ' The exception itself is discarded, so callers receive only the code -10.
                Return -10

            End Try

            Return 0
        End Function

    End Class

    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Class DummyPortWrapper
        Implements IPortWrapper

        ''' <summary>
        ''' Gives every property a neutral value: port name "NONE", zero rates, sizes and timeouts,
        ''' no parity and one stop bit. Encoding is not set here and stays Nothing.
        ''' </summary>
        Public Sub New()
            PortName = "NONE"
            BaudRate = 0
            DataBits = 0
            DtrEnable = False
            Parity = SerialPortWrapper.EParity.None
            StopBits = SerialPortWrapper.EStopBits.One
            ParityReplace = 0
            ReadBufferSize = 0
            WriteBufferSize = 0
            ReadTimeout = 0
            WriteTimeout = 0
        End Sub

        Public ReadOnly Property PortType As IPortWrapper.EPortType Implements IPortWrapper.PortType
            Get
                Return IPortWrapper.EPortType.UNKNOWN
            End Get
        End Property

        Public Property PortName As String Implements IPortWrapper.PortName

        ''' <summary>
        ''' Reports closed even after Open is called, since Open does nothing.
        ''' </summary>
        Public ReadOnly Property IsOpen As Boolean Implements IPortWrapper.IsOpen
            Get
                Return False
            End Get
        End Property

        Public Property BaudRate As Integer Implements IPortWrapper.BaudRate

        Public Property DataBits As Integer Implements IPortWrapper.DataBits

        Public Property DtrEnable As Boolean Implements IPortWrapper.DtrEnable

        Public Property Parity As SerialPortWrapper.EParity Implements IPortWrapper.Parity

        Public Property StopBits As SerialPortWrapper.EStopBits Implements IPortWrapper.StopBits

        Public Property ParityReplace As Byte Implements IPortWrapper.ParityReplace

        Public Property Encoding As Encoding Implements IPortWrapper.Encoding

        Public Sub DiscardInBuffer() Implements IPortWrapper.DiscardInBuffer
        End Sub

        Public Sub DiscardOutBuffer() Implements IPortWrapper.DiscardOutBuffer
        End Sub

        Public Property ReadBufferSize As Integer Implements IPortWrapper.ReadBufferSize

        Public Property WriteBufferSize As Integer Implements IPortWrapper.WriteBufferSize

        Public Property ReadTimeout As Integer Implements IPortWrapper.ReadTimeout

        Public Property WriteTimeout As Integer Implements IPortWrapper.WriteTimeout

        Public ReadOnly Property BytesToRead As Integer Implements IPortWrapper.BytesToRead
            Get
                Return 0
            End Get
        End Property

        Public Sub Open() Implements IPortWrapper.Open
        End Sub

        Public Sub Close() Implements IPortWrapper.Close
        End Sub

        Public Function GetAvailablePorts() As String() Implements IPortWrapper.GetAvailablePorts
            Return {}
        End Function

        Public Function GetPortNames() As String() Implements IPortWrapper.GetPortNames
            Return {}
        End Function

        ''' <summary>
        ''' Both Read overloads return -1 and leave the buffer untouched, unlike a read that
        ''' succeeds with zero bytes.
        ''' </summary>
        Public Function Read(ByRef buffer() As Byte, offset As Integer, count As Integer) As Integer Implements IPortWrapper.Read
            Return -1
        End Function

        Public Function Read(ByRef buffer() As Char, offset As Integer, count As Integer) As Integer Implements IPortWrapper.Read
            Return -1
        End Function

        ''' <summary>
        ''' Nothing converts to the Byte default, so this returns 0.
        ''' </summary>
        Public Function ReadByte() As Byte Implements IPortWrapper.ReadByte
            Return Nothing
        End Function

        ''' <summary>
        ''' Both Write overloads silently discard their data.
        ''' </summary>
        Public Sub Write(buffer() As Byte, offset As Integer, count As Integer) Implements IPortWrapper.Write
        End Sub

        Public Sub Write(buffer() As Char, offset As Integer, count As Integer) Implements IPortWrapper.Write
        End Sub
    End Class
End Namespace
