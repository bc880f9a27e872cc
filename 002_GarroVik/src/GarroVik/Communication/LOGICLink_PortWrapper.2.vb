' Adapts a LOGIClinkAPINet.LOGIClink device to IPortWrapper so bootloader code can treat it as a
' port. The serial-style properties only store and return values, and the read, write and discard
' members move no data. Open runs Init, registers an instance scan callback, starts Scan and waits
' 10 ms. The open flag follows the Scan status, and the callback records the first USB CDC
' interface it sees into LL_Interface and InterfaceFound. Port discovery is shared: it uses a
' fresh device object and the shared isLLPortDetected flag, so it does not touch any instance's
' LOGIClinkDevice. Close only resets the flags.
Imports System.IO.Ports
Imports System.ComponentModel

Namespace Garrovik.Communication
    ''' <summary>
    ''' The LOGICLink Port Wrapper holds an instance to the LOGIClinkAPINet.LOGIClink instance across different bootloader processes.
    ''' LOGIClink device instances can not be used across different processes at the same time, as it is exclusively locked by the first process that opens the interface.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class LOGICLink_PortWrapper
        Implements IPortWrapper

#Region "members that doesn't belong to the interface"

        ''' <summary>
        ''' This text is both the default PortName and the only entry that discovery can return.
        ''' </summary>
        Public Const C_USB_PORTNAME As String = "USB-LL (LOGIClink)"
        ''' <summary>
        ''' Shared by all instances, cleared at the start of each discovery and set only by the
        ''' static scan callback. Two discoveries running at once would therefore read and write the
        ''' same flag.
        ''' </summary>
        Private Shared isLLPortDetected As Boolean = False

        ''' <summary>
        ''' Changed only by Open and Close, and IsOpen reports it.
        ''' </summary>
        Private bIsOpen As Boolean = False
        Private sPortName As String = C_USB_PORTNAME
        ''' <summary>
        ''' Each instance creates its own device object in the constructor. Open and the version
        ''' getters call into it.
        ''' </summary>
        Public LOGIClinkDevice As LOGIClinkAPINet.LOGIClink

#End Region

        Sub New()
            ScanTimeout = 10
            BaudRate = 115200
            DataBits = 0
            Parity = SerialPortWrapper.EParity.None
            StopBits = SerialPortWrapper.EStopBits.None
            DtrEnable = False
            ParityReplace = 0
            Encoding = System.Text.Encoding.ASCII
            ReadBufferSize = 0
            WriteBufferSize = 0
            ReadTimeout = 0
            WriteTimeout = 0
            ' LL_Interface starts with the interface value cast from 128 and an empty address. It
            ' keeps that value until LL_ScanCBFunctionCallback replaces it during Open.
            LL_Interface = New SInterface(CType(128, LOGIClinkAPINet.ll_intf), New Byte() {})
            InterfaceFound = False
            LOGIClinkDevice = New LOGIClinkAPINet.LOGIClink()
        End Sub

#Region "Properties"
        Public ReadOnly Property PortType As IPortWrapper.EPortType Implements IPortWrapper.PortType
            Get
                Return IPortWrapper.EPortType.LOGICLINK_WRAPPER
            End Get
        End Property

        Public Property ScanTimeout As Integer

        Public Shadows ReadOnly Property GetLOGIClinkVersion As Version
            Get
                Dim ApiVerMajor As UInteger
                Dim ApiVerMinor As UInteger
                Dim ApiVerPatch As UInteger

                Dim CustomerRevision As Byte
                Dim StackRevision As UInteger

                If LOGIClinkDevice.GetFwVersion(LOGIClinkAPINet.ll_device_t.LL_DEVICE_LOGICLINK, ApiVerMajor, ApiVerMinor, ApiVerPatch, StackRevision, CustomerRevision) = LOGIClinkAPINet.ll_status_t.LL_STATUS_OK Then
                    Console.WriteLine("LOGIClink version: {0}.{1}.{2}:{3}_{4}", ApiVerMajor, ApiVerMinor, ApiVerPatch, StackRevision, CustomerRevision)
                End If

                Try
                    Return New Version(CType(ApiVerMajor, Integer), CType(ApiVerMinor, Integer), CType(ApiVerPatch, Integer), CType(StackRevision, Integer))
                Catch ex As Exception
                    Return New Version("0.0.0")
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Works the same way as GetLOGIClinkVersion but queries the BLE device ID.
        ''' </summary>
        Public Shadows ReadOnly Property GetBLEVersion As Version
            Get
                Dim ApiVerMajor As UInteger
                Dim ApiVerMinor As UInteger
                Dim ApiVerPatch As UInteger

                Dim CustomerRevision As Byte
                Dim StackRevision As UInteger

                If LOGIClinkDevice.GetFwVersion(LOGIClinkAPINet.ll_device_t.LL_DEVICE_LOGICLINK_BLE, ApiVerMajor, ApiVerMinor, ApiVerPatch, StackRevision, CustomerRevision) = LOGIClinkAPINet.ll_status_t.LL_STATUS_OK Then
                    Console.WriteLine("LOGIClink BLE version: {0}.{1}.{2}:{3}_{4}", ApiVerMajor, ApiVerMinor, ApiVerPatch, StackRevision, CustomerRevision)
                End If

                Try
                    Return New Version(CType(ApiVerMajor, Integer), CType(ApiVerMinor, Integer), CType(ApiVerPatch, Integer), CType(StackRevision, Integer))
                Catch ex As Exception
                    Return New Version("0.0.0")
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Works the same way as GetLOGIClinkVersion but queries the WIFI device ID.
        ''' </summary>
        Public Shadows ReadOnly Property GetWIFIVersion As Version
            Get
                Dim ApiVerMajor As UInteger
                Dim ApiVerMinor As UInteger
                Dim ApiVerPatch As UInteger

                Dim CustomerRevision As Byte
                Dim StackRevision As UInteger

                If LOGIClinkDevice.GetFwVersion(LOGIClinkAPINet.ll_device_t.LL_DEVICE_LOGICLINK_WIFI, ApiVerMajor, ApiVerMinor, ApiVerPatch, StackRevision, CustomerRevision) = LOGIClinkAPINet.ll_status_t.LL_STATUS_OK Then
                    Console.WriteLine("LOGIClink WIFI version: {0}.{1}.{2}:{3}_{4}", ApiVerMajor, ApiVerMinor, ApiVerPatch, StackRevision, CustomerRevision)
                End If

                Try
                    Return New Version(CType(ApiVerMajor, Integer), CType(ApiVerMinor, Integer), CType(ApiVerPatch, Integer), CType(StackRevision, Integer))
                Catch ex As Exception
                    Return New Version("0.0.0")
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns the single number from GetApiVersion as text. It is "0" unless the call wrote a
        ''' value, and the status only decides whether the value is printed.
        ''' </summary>
        Public Shadows ReadOnly Property GetAPIWrapperVersion As String
            Get
                Dim ApiVerMajor As UInteger

                If LOGIClinkDevice.GetApiVersion(ApiVerMajor) = LOGIClinkAPINet.ll_status_t.LL_STATUS_OK Then
                    Console.WriteLine("LOGIClink API .net Wrapper version: {0}", ApiVerMajor.ToString)
                End If

                Return ApiVerMajor.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Makes the same GetApiVersion call as GetAPIWrapperVersion and returns the same value.
        ''' Only the printed label differs.
        ''' </summary>
        Public Shadows ReadOnly Property GetAPIVersion As String
            Get
                Dim ApiVerMajor As UInteger

                If LOGIClinkDevice.GetApiVersion(ApiVerMajor) = LOGIClinkAPINet.ll_status_t.LL_STATUS_OK Then
                    Console.WriteLine("LOGIClink API version: {0}", ApiVerMajor.ToString)
                End If

                Return ApiVerMajor.ToString()
            End Get
        End Property


        ''' <summary>
        ''' Gets the name of the serial port to use. On LOGIClink, such as "USB-LL".
        ''' </summary>
        <Browsable(False)>
        Public Property PortName As String Implements IPortWrapper.PortName
            Get
                ' Open never reads this name, so changing it does not select a different device.
                Return sPortName
            End Get
            Set(ByVal value As String)
                sPortName = value
            End Set
        End Property

        ''' <summary>
        ''' Gets a value indicating the open or closed status of the System.IO.Ports.SerialPort object.
        ''' </summary>
        ''' <returns>
        ''' true if the communications port is open; otherwise, false.
        ''' </returns>
        <Browsable(False)>
        Public ReadOnly Property IsOpen As Boolean Implements IPortWrapper.IsOpen
            Get
                Return bIsOpen
            End Get
        End Property

        ''' <summary>
        ''' On LOGICLink we don't have to brother about this as the Bootloader Process will send it's own baudrate for the physical device
        ''' </summary>
        Public Property BaudRate As Integer Implements IPortWrapper.BaudRate
            Get
                Return _BaudRate
            End Get
            Set(ByVal value As Integer)
                _BaudRate = value
            End Set
        End Property
        Private _BaudRate As Integer

        ''' <summary>
        ''' This and the following line-setting properties only store the value for their getter.
        ''' Nothing is passed to LOGIClinkDevice, so settings made by bootloader code have no effect
        ''' on the link.
        ''' </summary>
        Public Property DataBits As Integer Implements IPortWrapper.DataBits
            Get
                Return _DataBits
            End Get
            Set(ByVal value As Integer)
                _DataBits = value
            End Set
        End Property
        Private _DataBits As Integer

        Public Property Parity As SerialPortWrapper.EParity Implements IPortWrapper.Parity
            Get
                Return _Parity
            End Get
            Set(ByVal value As SerialPortWrapper.EParity)
                _Parity = value
            End Set
        End Property
        Private _Parity As SerialPortWrapper.EParity

        Public Property StopBits As SerialPortWrapper.EStopBits Implements IPortWrapper.StopBits
            Get
                Return _StopBits
            End Get
            Set(ByVal value As SerialPortWrapper.EStopBits)
                _StopBits = value
            End Set
        End Property
        Private _StopBits As SerialPortWrapper.EStopBits

        Public Property DtrEnable As Boolean Implements IPortWrapper.DtrEnable
            Get
                Return _DtrEnable
            End Get
            Set(ByVal value As Boolean)
                _DtrEnable = value
            End Set
        End Property
        Private _DtrEnable As Boolean

        Public Property ParityReplace As Byte Implements IPortWrapper.ParityReplace
            Get
                Return _ParityReplace
            End Get
            Set(ByVal value As Byte)
                _ParityReplace = value
            End Set
        End Property
        Private _ParityReplace As Byte

        Public Property Encoding As System.Text.Encoding Implements IPortWrapper.Encoding
            Get
                Return _Encoding
            End Get
            Set(ByVal value As System.Text.Encoding)
                _Encoding = value
            End Set
        End Property
        Private _Encoding As System.Text.Encoding

        Public Property ReadBufferSize As Integer Implements IPortWrapper.ReadBufferSize
            Get
                Return _ReadBufferSize
            End Get
            Set(ByVal value As Integer)
                _ReadBufferSize = value
            End Set
        End Property
        Private _ReadBufferSize As Integer

        Public Property WriteBufferSize As Integer Implements IPortWrapper.WriteBufferSize
            Get
                Return _WriteBufferSize
            End Get
            Set(ByVal value As Integer)
                _WriteBufferSize = value
            End Set
        End Property
        Private _WriteBufferSize As Integer

        Public Property ReadTimeout As Integer Implements IPortWrapper.ReadTimeout
            Get
                Return _ReadTimeout
            End Get
            Set(ByVal value As Integer)
                _ReadTimeout = value
            End Set
        End Property
        Private _ReadTimeout As Integer

        Public Property WriteTimeout As Integer Implements IPortWrapper.WriteTimeout
            Get
                Return _WriteTimeout
            End Get
            Set(ByVal value As Integer)
                _WriteTimeout = value
            End Set
        End Property
        Private _WriteTimeout As Integer

        <Browsable(False)>
        Public ReadOnly Property BytesToRead As Integer Implements IPortWrapper.BytesToRead
            Get
                ' Always 0, because this wrapper never buffers received data.
                Return 0
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Discovers a connected LOGIClink and returns a list holding C_USB_PORTNAME only when Scan
        ''' reports OK and the static callback saw a USB CDC interface. In every other case,
        ''' including an exception, the list is empty. Init status -206 is accepted like OK.
        ''' </summary>
        Public Shared Function GetLOGIClinkPortsDisplayable() As List(Of String)
            Dim ApiRetVal As LOGIClinkAPINet.ll_status_t = LOGIClinkAPINet.ll_status_t.LL_STATUS_OK
            'Needs to be created here as otherwise the GIT CI Tests fail which do not have a connected LOGIClink attached
            Dim LOGIClinkDevice = New LOGIClinkAPINet.LOGIClink()

            Try
                isLLPortDetected = False
                ApiRetVal = LOGIClinkDevice.Init()

                If ApiRetVal = LOGIClinkAPINet.ll_status_t.LL_STATUS_OK Or ApiRetVal = CType(-206, LOGIClinkAPINet.ll_status_t) Then
                    LOGIClinkDevice.setOnScanCallback()
                    AddHandler LOGIClinkDevice.ScanCBEvent, AddressOf LL_ScanCBFunctionCallbackStatic
                    ApiRetVal = LOGIClinkDevice.Scan()

                    ' The scan result must arrive within this 10 ms wait. A later callback leaves
                    ' isLLPortDetected False, so the port is reported as absent.
                    Threading.Thread.Sleep(10)
                    If ApiRetVal = LOGIClinkAPINet.ll_status_t.LL_STATUS_OK And isLLPortDetected = True Then
                        Return New List(Of String) From {C_USB_PORTNAME}
                    End If
                End If

            Catch ex As Exception

            Finally
                ' Unhooking in Finally stops a late scan result from setting the shared flag after
                ' the result has already been returned.
                RemoveHandler LOGIClinkDevice.ScanCBEvent, AddressOf LL_ScanCBFunctionCallbackStatic
            End Try
            Return New List(Of String)
        End Function

        ''' <summary>
        ''' Runs a full discovery on each call and returns the same list as GetPortNames.
        ''' </summary>
        Public Function GetAvailablePorts() As String() Implements IPortWrapper.GetAvailablePorts
            Return LOGICLink_PortWrapper.GetLOGIClinkPortsDisplayable.ToArray
        End Function

        Public Function GetPortNames() As String() Implements IPortWrapper.GetPortNames
            Return LOGICLink_PortWrapper.GetLOGIClinkPortsDisplayable.ToArray
        End Function

        ''' <summary>
        ''' Only the first USB CDC result counts. Other interface kinds and later results leave the
        ''' flag unchanged.
        ''' </summary>
        Public Shared Sub LL_ScanCBFunctionCallbackStatic(sender As Object, e As LOGIClinkAPINet.ll_scan_result)
            If Not isLLPortDetected And e.intf = LOGIClinkAPINet.ll_intf.LL_INTF_PC_USB_CDC Then
                isLLPortDetected = True
            End If
        End Sub

        ''' <summary>
        ''' Records the first USB CDC result as this instance's interface. It copies exactly six
        ''' bytes, e.ID(0) to e.ID(5), so a shorter ID throws IndexOutOfRangeException. Later
        ''' results are ignored until Close clears InterfaceFound.
        ''' </summary>
        Public Sub LL_ScanCBFunctionCallback(sender As Object, e As LOGIClinkAPINet.ll_scan_result)
            If Not InterfaceFound And e.intf = LOGIClinkAPINet.ll_intf.LL_INTF_PC_USB_CDC Then
                Dim LL_Address As New List(Of Byte)
                For i As Integer = 0 To 5
                    LL_Address.Add(e.ID(i))
                Next
                LL_Interface = New SInterface(e.intf, LL_Address.ToArray)
                InterfaceFound = True
            End If
        End Sub

        ''' <summary>
        ''' Pairs an interface kind with its address bytes. After a scan match the address holds six
        ''' bytes, and before that it is empty.
        ''' </summary>
        Public Structure SInterface
            Public LL_Inferface As LOGIClinkAPINet.ll_intf
            Public LL_Address As Byte()

            Sub New(ByVal ll_interface As LOGIClinkAPINet.ll_intf, address As Byte())
                LL_Inferface = ll_interface
                LL_Address = address
            End Sub
        End Structure

        Friend Property LL_Interface As SInterface
        ''' <summary>
        ''' Set by LL_ScanCBFunctionCallback and cleared by Close, so each open after a close can
        ''' take a fresh scan match.
        ''' </summary>
        Friend Property InterfaceFound As Boolean

        ''' <summary>
        ''' The open flag depends only on the Init and Scan statuses, not on whether a USB CDC
        ''' interface was found. A successful Scan whose callback comes after the 10 ms wait gives
        ''' IsOpen True while InterfaceFound stays False and LL_Interface keeps its initial value.
        ''' </summary>
        Public Sub Open() Implements IPortWrapper.Open
            Dim ApiRetVal As LOGIClinkAPINet.ll_status_t = LOGIClinkAPINet.ll_status_t.LL_STATUS_OK

            Try
                ApiRetVal = LOGIClinkDevice.Init
                If ApiRetVal = LOGIClinkAPINet.ll_status_t.LL_STATUS_OK Or ApiRetVal = CType(-206, LOGIClinkAPINet.ll_status_t) Then
                    LOGIClinkDevice.setOnScanCallback()
                    AddHandler LOGIClinkDevice.ScanCBEvent, AddressOf LL_ScanCBFunctionCallback
                    ApiRetVal = LOGIClinkDevice.Scan()

                    Threading.Thread.Sleep(10)              ' Wait for a while, so we can receive the scan answer
                    If ApiRetVal = LOGIClinkAPINet.ll_status_t.LL_STATUS_OK Then
                        bIsOpen = True                      'Interface has been switched successfully
                    Else
                        bIsOpen = False                     'Port open failed
                    End If
                Else
                    bIsOpen = False                         'Port open failed
                End If

            Catch ex As Exception
                bIsOpen = False                             'Port open failed with exception
            Finally
                ' Removing the handler here means no scan result received after Open returns can
                ' change LL_Interface.
                RemoveHandler LOGIClinkDevice.ScanCBEvent, AddressOf LL_ScanCBFunctionCallback
            End Try
        End Sub

        ''' <summary>
        ''' Close makes no device call and only resets the flags, so the next Open starts over with
        ''' Init and Scan.
        ''' </summary>
        Public Sub Close() Implements IPortWrapper.Close
            Try

            Finally
                InterfaceFound = False
                bIsOpen = False
            End Try
        End Sub

        ''' <summary>
        ''' Both discard methods do nothing, because no buffered data exists to clear.
        ''' </summary>
        Public Sub DiscardInBuffer() Implements IPortWrapper.DiscardInBuffer
        End Sub

        Public Sub DiscardOutBuffer() Implements IPortWrapper.DiscardOutBuffer
        End Sub

        ''' <summary>
        ''' Returns -1 without filling the buffer, whatever the offset and count are.
        ''' </summary>
        Public Function Read(ByRef buffer() As Char, ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read
            Return -1
        End Function

        ''' <summary>
        ''' Behaves like the Char overload: it returns -1 and leaves the buffer unchanged.
        ''' </summary>
        Public Function Read(ByRef buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read
            Return -1
        End Function

        ''' <summary>
        ''' Always returns 0, which callers cannot tell apart from a received zero byte.
        ''' </summary>
        Public Function ReadByte() As Byte Implements IPortWrapper.ReadByte
            Return 0
        End Function

        Public Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) Implements IPortWrapper.Write
            'The port might currently be closed (LOGICLink is exclusively locked)
        End Sub

        ''' <summary>
        ''' Like the Byte overload, this sends nothing to the device.
        ''' </summary>
        Public Sub Write(ByVal buffer() As Char, ByVal offset As Integer, ByVal count As Integer) Implements IPortWrapper.Write
        End Sub

    End Class
End Namespace
