' Wraps LOGIClink devices behind the IPortWrapper interface by finding them through the
' LOGIClinkAPI object and naming each one as a "USB-LL<n>" port. Each scan registers a callback,
' runs LOGIClink.Scan, pauses 10 ms and then deregisters the callback. The callback fills one
' dictionary that all instances share, keyed by port name and holding the interface kind and the
' address bytes. PortName parses an optional address out of the name, and LOGIClinkDeviceAddress
' then finds the device either by that address or by the name key. The read, write and buffer
' members return fixed values and move no data, while the version and variant queries go straight
' to the API.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Design
Imports GarroVik.Communication.USBClassLibrary
Imports LOGIClinkAPINet
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Collections.Concurrent
Imports System.ComponentModel.Design

Namespace GarroVik.Communication
<EditorBrowsable(EditorBrowsableState.Always)>
Public Class LOGIClink_PortWrapper
    Implements IPortWrapper

    Protected Delegate Sub LL_ScanCallBackDelegate(ByVal sender As Object, ByVal e As ll_scan_result)

    ''' <summary>
    ''' Pairs the interface a device was found on with its address bytes. Lookups in this class
    ''' compare addresses by their BitConverter.ToString text, so two arrays with the same bytes
    ''' match even when they are different objects.
    ''' </summary>
    Public Structure SInterface

        Sub New(ll_interface As ll_intf, address As Byte())
            LL_Inferface = ll_interface
            LL_Address = address
        End Sub

        Public LL_Inferface As LOGIClinkAPINet.ll_intf
        Public LL_Address() As Byte
    End Structure

#Region " Constants "
    Public Const C_PORTNAME_PREFIX As String = "USB-LL"
    ''' <summary>
    ''' Used as a bit mask against the interface value of a scan result: the scan callback drops any
    ''' result whose interface shares no bit with it.
    ''' </summary>
    Protected Const C_ALLOWED_INTERFACED As Byte = 13
#End Region

#Region "DebugOutput"
    ''' <summary>
    ''' Source name passed with every debug and trace message below, so output from this class can
    ''' be told apart from other output.
    ''' </summary>
    Private Shared C_DEBUG_NAME As String = "LOGICLINKPORTWRAPPER"

    Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
    End Sub


    Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
    End Sub

    Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
    End Sub


    Private Shared Sub ShowTraceMessage(ByVal s As String)
        Communication.ShowTraceMessage(C_DEBUG_NAME, s)
    End Sub


    Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
        Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
    End Sub

    Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
        Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
    End Sub
#End Region

#Region " Private properties "
    Private bIsOpen As Boolean = False
    Private _ScanTimeout As Integer
    Private sPortName As String = C_PORTNAME_PREFIX
    Private aOptionalPortAddress() As Byte = New Byte() {}
    Private _ActivePortMode As IPortWrapper.EPortMode
    Private _BaudRate As Integer

#End Region

#Region "Constructor "
    ''' <summary>
    ''' Sets the defaults: a scan timeout of 10, 115200 baud and ASCII encoding. The serial-style
    ''' settings, buffer sizes and timeouts are set to zero or None.
    ''' </summary>
    Public Sub New()
        Me.ScanTimeout = 10
        Me.BaudRate = 115200
        Me.DataBits = 0
        Me.Parity = SerialPortWrapper.EParity.None
        Me.StopBits = SerialPortWrapper.EStopBits.None
        Me.DtrEnable = False
        Me.ParityReplace = 0
        Me.Encoding = System.Text.Encoding.ASCII
        Me.ReadBufferSize = 0
        Me.WriteBufferSize = 0
        Me.ReadTimeout = 0
        Me.WriteTimeout = 0
    End Sub
#End Region

#Region " Port Info Properties "
    Public Overridable ReadOnly Property PortType As IPortWrapper.EPortType Implements IPortWrapper.PortType
        Get
            Return IPortWrapper.EPortType.LOGICLINK_WRAPPER
        End Get
    End Property
#End Region

#Region " Port settings "

    ''' <summary>
    ''' Each access calls LOGIClinkAPI.getInstance. Every scan, callback registration and version
    ''' query in this class goes through the returned object.
    ''' </summary>
    Protected Shared ReadOnly Property LOGIClink As LOGIClinkAPI
        Get
            Return LOGIClinkAPI.getInstance
        End Get
    End Property

    Public Property ScanTimeout As Integer
        Get
            Return _ScanTimeout
        End Get
        Set(value As Integer)
            _ScanTimeout = value
        End Set
    End Property

    ''' <summary>
    ''' Version des LOGIClink-Gerätes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetLOGIClinkVersion As System.Version
        Get
            Dim u32Major As UInt32
            Dim u32Minor As UInt32
            Dim u32Patch As UInt32
            Dim u8Addon As Byte
            Dim u32VcsHash As UInt32
            ' The status from GetFwVersion is not checked. If the call fails, the version is built
            ' from the values left in the out variables, which start at zero.
            Call LOGIClink.GetFwVersion(LOGIClinkAPINet.ll_device_t.LL_DVC_USB, u32Major, u32Minor, u32Patch, u32VcsHash, u8Addon)
            Try
                ' The VCS hash becomes the Revision part. CInt throws for any value above
                ' 2147483647, for example a hash of 2147483648, and the Catch then returns 0.0.0.
                Dim tmp As New System.Version(CInt(u32Major), CInt(u32Minor), CInt(u32Patch), CInt(u32VcsHash))
                Return tmp
            Catch ex As Exception
                Return New System.Version("0.0.0")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Version des LOGIClink-Gerätes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetBLEVersion As System.Version
        Get
            Dim u32Major As UInt32
            Dim u32Minor As UInt32
            Dim u32Patch As UInt32
            Dim u8Addon As Byte
            Dim u32VcsHash As UInt32
            ' Built the same way as GetLOGIClinkVersion but for the BLE module, so any part above
            ' Int32.MaxValue again yields 0.0.0.
            Call LOGIClink.GetFwVersion(LOGIClinkAPINet.ll_device_t.LL_DVC_BLE, u32Major, u32Minor, u32Patch, u32VcsHash, u8Addon)
            Try

                Dim tmp As New System.Version(CInt(u32Major), CInt(u32Minor), CInt(u32Patch), CInt(u32VcsHash))
                Return tmp
            Catch ex As Exception
                Return New System.Version("0.0.0")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Version des LOGIClink-Gerätes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetWIFIVersion As System.Version
        Get
            Dim u32Major As UInt32
            Dim u32Minor As UInt32
            Dim u32Patch As UInt32
            Dim u8Addon As Byte
            Dim u32VcsHash As UInt32
            ' Same construction for the WIFI module, with the same 0.0.0 fallback when CInt
            ' overflows.
            Call LOGIClink.GetFwVersion(LOGIClinkAPINet.ll_device_t.LL_DVC_WIFI, u32Major, u32Minor, u32Patch, u32VcsHash, u8Addon)
            Try

                Dim tmp As New System.Version(CInt(u32Major), CInt(u32Minor), CInt(u32Patch), CInt(u32VcsHash))
                Return tmp
            Catch ex As Exception
                Return New System.Version("0.0.0")
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Version der LOGIClink-API als Zahl
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetAPIWrapperVersion As String
        Get
            Dim u32Version As UInt32
            ' Returns the raw 32-bit API number as decimal text. GetAPIVersion below makes the
            ' identical call, so both properties return the same text.
            Call LOGIClink.GetApiVersion(u32Version)
            Return u32Version.ToString
        End Get
    End Property

    Public ReadOnly Property GetAPIVersion As String
        Get
            Dim u32Version As UInt32
            Call LOGIClink.GetApiVersion(u32Version)
            Return u32Version.ToString
        End Get
    End Property

    ''' <summary>
    ''' Ermittelt die Produktvariante primär nach Seriennummer, alternativ nach Typ
    ''' </summary>
    Public ReadOnly Property GetProductVariant As enInternalProductVariant
        Get
            Dim u64SerialNumber As System.UInt64
            Dim u16RevNumber As System.UInt16
            Dim enVersionType As ll_version_t
            ' Only a successful serial-number read decides the result: series A maps to STANDARD
            ' and series B to COMPACT_ECO. A failed read or any other series falls through to
            ' STANDARD.
            If LOGIClink.GetLLSerialNumber(u64SerialNumber, u16RevNumber, enVersionType) = ll_status_t.LL_OK Then
                Select Case enVersionType
                    Case ll_version_t.LL_VER_SERIES_A
                        Return enInternalProductVariant.STANDARD
                    Case ll_version_t.LL_VER_SERIES_B
                        Return enInternalProductVariant.COMPACT_ECO    '  ' läuft wie amerikanisches Insel-Gerät
                End Select
            End If
            Return enInternalProductVariant.STANDARD
        End Get
    End Property

    Public Overridable Property ActivePortMode As IPortWrapper.EPortMode Implements IPortWrapper.ActivePortMode
        Get
            Return _ActivePortMode
        End Get
        Set(value As IPortWrapper.EPortMode)
            _ActivePortMode = value
        End Set
    End Property

    Public Overridable Property PortName As String Implements IPortWrapper.PortName
        Get
            Return sPortName
        End Get
        Set(value As String)
            sPortName = value
            ' Each assignment clears the parsed address first, so a short name never keeps the
            ' address of an earlier one.
            aOptionalPortAddress = New Byte() {}
            ' Only names longer than the prefix plus two characters, that is more than 8, are
            ' parsed, so "USB-LL12" stays as given with no address. The first six characters are
            ' cut off whatever they are.
            If sPortName.Length > (C_PORTNAME_PREFIX.Length + 2) Then
                Dim s As String = sPortName.Remove(0, C_PORTNAME_PREFIX.Length)
                Dim sAddressArray() As String
                ' A long name without ":" or "-" is replaced by "USB-LL0", with no address.
                If Not (s.Contains(":") Or s.Contains("-")) Then
                    sPortName = C_PORTNAME_PREFIX & "0"
                    Exit Property
                End If
                ' Each segment between ":" or "-" is read as one hex byte, so "USB-LL0A:1B:2C"
                ' yields {&H0A, &H1B, &H2C}. Convert.ToByte throws on a segment that is not valid
                ' hex or is above FF. In that case the name is already set and the address is only
                ' partly filled.
                sAddressArray = s.Split(":"c, "-"c)
                ReDim aOptionalPortAddress(sAddressArray.Length - 1)
                For i As Integer = 0 To sAddressArray.Length - 1
                    aOptionalPortAddress(i) = Convert.ToByte(sAddressArray(i), 16)
                Next i
            End If
        End Set
    End Property

    Private ReadOnly Property PortNameAddress() As Byte()
        Get
            Return aOptionalPortAddress
        End Get
    End Property

    Private ReadOnly Property UseOptionalAddress() As Boolean
        Get
            ' A one-byte address does not count, so LOGIClinkDeviceAddress then falls back to
            ' looking the device up by name.
            Return (PortNameAddress IsNot Nothing) AndAlso (PortNameAddress.Length > 1)
        End Get
    End Property

    Public Overridable ReadOnly Property IsOpen As Boolean Implements IPortWrapper.IsOpen
        Get
            Return bIsOpen
        End Get
    End Property

    Public Overridable Property BaudRate As Integer Implements IPortWrapper.BaudRate
        Get
            Return _BaudRate
        End Get
        Set(value As Integer)
            _BaudRate = value
        End Set
    End Property
    ''' <summary>
    ''' We agreed to use this parameter to set the INF File
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property DataBits As Integer Implements IPortWrapper.DataBits
    Public Overridable Property Parity As SerialPortWrapper.EParity Implements IPortWrapper.Parity
    Public Overridable Property StopBits As SerialPortWrapper.EStopBits Implements IPortWrapper.StopBits
    Public Overridable Property DtrEnable As Boolean Implements IPortWrapper.DtrEnable
    ''' <summary>
    ''' only needed for DMS-PCIA
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property ParityReplace As Byte Implements IPortWrapper.ParityReplace
    Public Overridable Property Encoding As System.Text.Encoding Implements IPortWrapper.Encoding
    Public Overridable Property ReadBufferSize As Integer Implements IPortWrapper.ReadBufferSize
    Public Overridable Property WriteBufferSize As Integer Implements IPortWrapper.WriteBufferSize
    Public Overridable Property ReadTimeout As Integer Implements IPortWrapper.ReadTimeout
    Public Overridable Property WriteTimeout As Integer Implements IPortWrapper.WriteTimeout
    ''' <summary>
    ''' No received data is counted here; the property always returns 0.
    ''' </summary>
    Public Overridable ReadOnly Property BytesToRead As Integer Implements IPortWrapper.BytesToRead
        Get
            Return 0
        End Get
    End Property
#End Region

#Region " Functions "
    ''' <summary>
    ''' Shared by every instance and by the static scan callback. GetLOGIClinkPortsDisplayable() and
    ''' ScanNew replace it with a new empty dictionary, while Open, AddDevice and the callback only
    ''' add to it.
    ''' </summary>
    Protected Shared Property LOGIClinkDevices As ConcurrentDictionary(Of String, SInterface) = New ConcurrentDictionary(Of String, SInterface)

    ''' <summary>
    ''' Returns a USB entry with an empty address when nothing matches. With a parsed address of two
    ''' or more bytes, it searches the values for an equal address and takes the first hit.
    ''' Otherwise it looks the port name up as a key.
    ''' </summary>
    Public ReadOnly Property LOGIClinkDeviceAddress() As SInterface
        Get
            Dim udtAddress As SInterface = New SInterface(ll_intf.LL_INTF_USB, {})
            If UseOptionalAddress Then
                For Each tmp In LOGIClinkDevices
                    If BitConverter.ToString(tmp.Value.LL_Address).Equals(BitConverter.ToString(PortNameAddress)) Then
                        udtAddress = tmp.Value
                        Exit For
                    End If
                Next
            Else
                'default adress
                If (LOGIClinkDevices IsNot Nothing) AndAlso LOGIClinkDevices.ContainsKey(PortName) Then
                    udtAddress = LOGIClinkDevices.Item(PortName)
                End If
            End If

            Return udtAddress
        End Get
    End Property


    ''' <summary>
    ''' Left-pads the serial with zeros to 12 characters and fits it into six colon-separated pairs,
    ''' so "1A2B3C" becomes "00:00:00:1A:2B:3C". If the mask rejects the text, for example because
    ''' it has more than 12 characters, the input is returned unchanged.
    ''' </summary>
    Public Shared Function GetParsedAddress(serial As String) As String
        Dim maskProvider = New MaskedTextProvider("aa:aa:aa:aa:aa:aa")
        Dim SerialNumber As String = serial.PadLeft(12, "0"c)
        Dim setLOGIClinkSN = maskProvider.Set(SerialNumber)
        If setLOGIClinkSN Then
            Return maskProvider.ToDisplayString
        Else
            Return serial
        End If
    End Function


    Public Shared Function GetLOGIClinkPortsDisplayable() As List(Of String)
        ' Starts from an empty dictionary, so ports added earlier with AddDevice are dropped and
        ' the callback numbering restarts at USB-LL0.
        LOGIClinkDevices = New ConcurrentDictionary(Of String, SInterface)
        Return GetLOGIClinkPortsDisplayable(AddressOf LL_ScanCBFunctionCallbackStatic, LOGIClinkDevices)
    End Function

    Public Overloads Shared Function AddDevice(sDeviceIdentifier As String, aPortNameAddress() As Byte) As String
        ' Registers the name as a USB entry only when it is not empty and is not already a key.
        ' The name is returned in either case.
        Dim sPort As String = GetDeviceName(sDeviceIdentifier, aPortNameAddress)
        If Not sPort.Equals(String.Empty) AndAlso (LOGIClinkDevices IsNot Nothing) AndAlso Not LOGIClinkDevices.ContainsKey(sPort) Then
            LOGIClinkDevices.TryAdd(sPort, New SInterface(ll_intf.LL_INTF_USB, aPortNameAddress))
        End If
        Return sPort
    End Function

    ''' <summary>
    ''' Removes every entry whose address bytes equal the given ones and reports whether at least
    ''' one was removed. ConcurrentDictionary allows removal while it is being enumerated.
    ''' </summary>
    Public Overloads Shared Function RemoveDevice(sDeviceIdentifier As String, aPortNameAddress() As Byte) As Boolean
        Dim bRemoved As Boolean = False
        If LOGIClinkDevices.Keys.Count <> 0 Then
            For Each device In LOGIClinkDevices
                If BitConverter.ToString(device.Value.LL_Address).Equals(BitConverter.ToString(aPortNameAddress)) Then
                    bRemoved = True
                    LOGIClinkDevices.TryRemove(device.Key, Nothing)
                End If
            Next
        End If

        Return bRemoved
    End Function

    ''' <summary>
    ''' An identifier containing ":" or "-" is treated as an address. A cached entry with the same
    ''' bytes supplies its existing key; otherwise the name is one past the highest numeric suffix
    ''' among the keys. With keys USB-LL0 and USB-LL3 the new name is USB-LL4, and with no keys it
    ''' is USB-LL0. Any other identifier is returned as the name itself.
    ''' </summary>
    Public Overloads Shared Function GetDeviceName(sDeviceIdentifier As String, aPortNameAddress() As Byte) As String
        Dim sPort As String
        If sDeviceIdentifier.Contains(":") OrElse sDeviceIdentifier.Contains("-") Then
            Dim sArray() As String = sDeviceIdentifier.Split(":"c, "-"c)
            sPort = ""
            Dim bFound As Boolean = False
            Dim currentNumber As Integer = -1
            If LOGIClinkDevices.Keys.Count <> 0 Then
                For Each device In LOGIClinkDevices
                    ' If several entries share the address, the last one enumerated supplies the
                    ' name.
                    If BitConverter.ToString(device.Value.LL_Address).Equals(BitConverter.ToString(aPortNameAddress)) Then
                        bFound = True
                        sPort = device.Key
                    End If
                    Dim tmp As Integer = 0
                    ' Keys whose remainder after the prefix is not an integer play no part in the
                    ' numbering.
                    If Integer.TryParse(device.Key.Replace(C_PORTNAME_PREFIX, ""), tmp) Then
                        If tmp > currentNumber Then currentNumber = tmp
                    End If
                Next
            End If
            If Not bFound Then
                sPort = String.Format("{0}{1}", C_PORTNAME_PREFIX, currentNumber + 1)
            End If
        Else
            sPort = sDeviceIdentifier
        End If

        Return sPort
    End Function

    Public Overloads Shared Function GetDeviceAddress(sPort As String) As Byte()
        Dim aAdress As Byte()
        If LOGIClinkDevices IsNot Nothing AndAlso LOGIClinkDevices.ContainsKey(sPort) Then
            aAdress = LOGIClinkDevices.Item(sPort).LL_Address
        Else
            aAdress = {}
        End If
        Return aAdress
    End Function

    Public Shared Function GetDeviceAddressAsHex(sPort As String) As String
        ' An address of {&H0A, &H1B} gives "0A1B", and an unknown port gives an empty string.
        Return BitConverter.ToString(GetDeviceAddress(sPort)).Replace("-", "").ToUpper
    End Function

    ''' <summary>
    ''' The callback is registered before Scan and is always deregistered in the Finally block. The
    ''' list holds the keys the callback has added by the end of the 10 ms pause. A failed scan, an
    ''' empty dictionary or an exception all yield an empty list.
    ''' </summary>
    Protected Shared Function GetLOGIClinkPortsDisplayable(ByVal ScanCallBackFunction As EventHandler(Of ll_scan_result), ByVal dicLOGIClinkDevices As ConcurrentDictionary(Of String, SInterface)) As List(Of String)
        Dim status As ll_status_t = ll_status_t.LL_OK
        Try
            If status = ll_status_t.LL_OK OrElse status = ll_status_t.LL_ALREADY_PENDING_REQUEST Then
                LOGIClink.RegisterScanCallback(ScanCallBackFunction)
                status = LOGIClink.Scan()
                System.Threading.Thread.Sleep(10)
                If (status = ll_status_t.LL_OK) And (dicLOGIClinkDevices.Count <> 0) Then
                    Dim lstDevice As List(Of String) = New List(Of String)
                    lstDevice.AddRange(dicLOGIClinkDevices.Keys)
                    Return lstDevice
                End If
            End If
        Catch ex As Exception
            ' no success
        Finally
            LOGIClink.DeregisterScanCallback(ScanCallBackFunction)
        End Try

        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Both GetAvailablePorts and GetPortNames rescan from an empty dictionary on each call.
    ''' </summary>
    Public Overridable Function GetAvailablePorts() As String() Implements IPortWrapper.GetAvailablePorts
        Return GetLOGIClinkPortsDisplayable.ToArray
    End Function

    Public Overridable Function GetPortNames() As String() Implements IPortWrapper.GetPortNames
        Return GetLOGIClinkPortsDisplayable.ToArray
    End Function

    ''' <summary>
    ''' Runs once per scan result. A device already cached with the same address on the same
    ''' interface is ignored. A new device is named "USB-LL" plus the current entry count, so the
    ''' first one gets USB-LL0. If that name already exists, for instance after RemoveDevice, TryAdd
    ''' leaves the dictionary unchanged.
    ''' </summary>
    Private Shared Sub LL_ScanCBFunctionCallbackStatic(sender As Object, ByVal e As ll_scan_result)
        Dim bAlreadyCached As Boolean = False
        If (C_ALLOWED_INTERFACED And e.intf) = 0 Then Exit Sub
        If LOGIClinkDevices Is Nothing Then LOGIClinkDevices = New ConcurrentDictionary(Of String, SInterface)
        For Each cached In LOGIClinkDevices
            If BitConverter.ToString(cached.Value.LL_Address).Equals(BitConverter.ToString(e.ID)) AndAlso cached.Value.LL_Inferface = e.intf Then
                bAlreadyCached = True
            End If
        Next

        If bAlreadyCached Then
            ShowVerboseDebugMessage("Already in DeviceList: " & BitConverter.ToString(e.ID), -1)
            Exit Sub
        End If

        Dim DeviceNumber As Integer = LOGIClinkDevices.Keys.Count
        LOGIClinkDevices.TryAdd(C_PORTNAME_PREFIX & DeviceNumber, New SInterface(e.intf, e.ID))
        ShowVerboseDebugMessage(C_PORTNAME_PREFIX & DeviceNumber & ": " & BitConverter.ToString(e.ID), -1)
    End Sub


    ''' <summary>
    ''' Indicates if LOGIClink interface has been found
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Overridable ReadOnly Property InterfaceFound() As Boolean
        Get
            Return LOGIClinkDevices IsNot Nothing AndAlso LOGIClinkDevices.Count <> 0
        End Get
    End Property
    ''' <summary>
    ''' The port counts as open when the scan succeeds and the shared dictionary holds any device.
    ''' This includes devices cached by earlier scans, because the dictionary is not reset here.
    ''' </summary>
    Public Overridable Sub Open() Implements IPortWrapper.Open
        Try
            LOGIClink.RegisterScanCallback(CallbackAdress)
            Dim status As ll_status_t = LOGIClink.Scan()
            System.Threading.Thread.Sleep(10)
            If (status = ll_status_t.LL_OK) AndAlso (LOGIClinkDevices.Count <> 0) Then
                bIsOpen = True
            Else
                bIsOpen = False
            End If

        Catch ex As Exception
            ' no success
            bIsOpen = False
        Finally
            LOGIClink.DeregisterScanCallback(CallbackAdress)
        End Try
    End Sub

    ''' <summary>
    ''' Delegate to the shared static callback. Open and ScanNew pass it to both
    ''' RegisterScanCallback and DeregisterScanCallback.
    ''' </summary>
    Public CallbackAdress As New EventHandler(Of ll_scan_result)(AddressOf LL_ScanCBFunctionCallbackStatic)

    ''' <summary>
    ''' Unlike Open, this clears the device cache first. It marks the port open on a successful scan
    ''' even when no device answered.
    ''' </summary>
    Public Sub ScanNew()
        Try
            LOGIClinkDevices = New ConcurrentDictionary(Of String, SInterface)
            LOGIClink.RegisterScanCallback(CallbackAdress)
            Dim status As ll_status_t = LOGIClink.Scan()
            System.Threading.Thread.Sleep(10)
            If status = ll_status_t.LL_OK Then
                bIsOpen = True
            Else
                bIsOpen = False
            End If

        Catch ex As Exception
            ' no success
            bIsOpen = False
        Finally
            LOGIClink.DeregisterScanCallback(CallbackAdress)
        End Try
    End Sub

    ''' <summary>
    ''' Errors from Disconnect are only logged. The Finally block always marks the port closed and
    ''' resets the mode to NONE.
    ''' </summary>
    Public Overridable Sub Close() Implements IPortWrapper.Close
        Try
            LOGIClink.Disconnect()
        Catch ex As Exception
            ShowVerboseDebugMessage("Close LOGIClink exception! ->" & ex.Message, -1)
        Finally
            Me.bIsOpen = False
            Me.ActivePortMode = IPortWrapper.EPortMode.NONE
        End Try
    End Sub

    Public Overridable Sub DiscardInBuffer() Implements IPortWrapper.DiscardInBuffer

    End Sub
    Public Overridable Sub DiscardOutBuffer() Implements IPortWrapper.DiscardOutBuffer

    End Sub
    ''' <summary>
    ''' None of the read, write or transfer members move data: reads and transfers return -1,
    ''' ReadByte returns 0, and the writes and discards do nothing.
    ''' </summary>
    Public Overridable Function Read(ByRef buffer() As Char, ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read
        Return -1
    End Function
    Public Overridable Function Read(ByRef buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read
        Return -1
    End Function

    Public Overridable Function Read(ByVal address() As Byte, ByRef buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read
        Return -1
    End Function
    Public Overridable Function ReadByte() As Byte Implements IPortWrapper.ReadByte
        Return 0
    End Function
    Public Overridable Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) Implements IPortWrapper.Write

    End Sub
    Public Overridable Sub Write(ByVal buffer() As Char, ByVal offset As Integer, ByVal count As Integer) Implements IPortWrapper.Write

    End Sub
    Public Overridable Function Write(ByVal address() As Byte, ByVal buffer() As Byte, ByVal offset As Integer,
                                      ByVal count As Integer) As Integer Implements IPortWrapper.Write
        Return -1

    End Function
    Public Overridable Function TransferData(ByVal WriteBuffer() As Byte, ByVal WriteOffset As Integer,
                                             ByVal WriteCount As Integer, ByRef ReadBuffer() As Byte,
                                             ByVal ReadOffset As Integer, ByVal ReadCount As Integer) As Integer Implements IPortWrapper.TransferData
        Return -1
    End Function

#End Region

#Region " LIN counting "

    ''' <summary>
    ''' Always returns 0.
    ''' </summary>
    Public Function Identify() As Integer Implements IPortWrapper.Identify
        Return 0
    End Function

#End Region

End Class
End Namespace
