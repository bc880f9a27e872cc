' Drives a BabyLIN adapter in direct mode as a LIN bus port, serving both the generic IPortWrapper
' interface and the LIN master/slave interface ISharedPortWrapperLIN. GetBabyLINPorts discovers
' adapters through the BLC library and fills a shared dictionary keyed "LIN<portNr>". Open turns
' PortName into a port handle and a LIN channel handle, and every later device call goes through
' that handle. As master, Write_BLC_DirectModeLIN sends break, sync and data under a lock on the
' instance, and Read sends a header and then checks the echoed frame. As slave, text monitor
' commands and a jumbo-frame callback raise SlaveReceivePackage. The expected order is PortName,
' then Open, then StartLINCommunication, then traffic.
#Region "Imports"

Imports GarroVik.Communication.IPortWrapper
Imports System.Threading
Imports GarroVik.Communication.Utilities
Imports de.lorrezo.BLC.BabyLin
''' <summary>
''' Yet to be tested for BabyLIN packages
''' </summary>
''' <remarks></remarks>

#End Region

#Region "BB000 BabyLIN II isn't capable to send LIN packages whith original Break field"
#End Region
#Region "BB001 BabyLIN II has problems with addressing LIN slaves in a special LIN frame"
#End Region
#Region "BB002 BabyLIN II can run into bus collisions caused by buffer issues while sending to much data"
#End Region
#Region "BB003 BabyLIN II doesn't filter Break fields perfectly, which causes unwanted LIN packages at overload situations"
#End Region

Namespace GarroVik.Communication
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
Partial Public Class BabyLINII_DirectMode_PortWrapper
    Implements IPortWrapper
    Implements ISharedPortWrapperLIN

#Region "Members nested types and construction"
    ''' <summary>
    ''' Tag passed to every debug and trace helper below, so this class's messages can be filtered
    ''' as one group.
    ''' </summary>
    Private Shared ReadOnly C_DEBUG_NAME As String = "BABYLINIIDIRECTMODEPORTWRAPPER"

    ''' <summary>
    ''' Only this instance overload prefixes the message with the port name. The shared overloads
    ''' have no instance and log the text unchanged.
    ''' </summary>
    Private Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
        Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, Me.PortName & ": " & s, iDebugLevel, bTrace)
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

    ''' <summary>
    ''' Prefix of every port key. Open removes exactly this many characters to parse a port number
    ''' when the name is not in the dictionary, so "LIN7" yields 7.
    ''' </summary>
    Public Const C_PORTNAME_PREFIX As String = "LIN"

    ' timing parameters
    Public Const C_LOWTIME_us As UInteger = 50000 ' time in us, the LIN interface is put into low state 
    ''' <summary>
    ''' Default for the PaddingTime property, in microseconds.
    ''' </summary>
    Public Const C_PADDINGTIME_us As UInteger = 100 ' time in us, that is reserved to allow a communication partner to initialize the UART

    ''' <summary>
    ''' Monitor command words. WriteMonitorAPI joins each one with its options and a trailing
    ''' semicolon before sending it as text to the channel.
    ''' </summary>
    Private Const C_MONITOR_ON As String = "mon_on"
    Private Const C_MONITOR_OFF As String = "mon_off"
    Private Const C_MONITOR_INIT As String = "mon_init"
    Private Const C_MONITOR_SET As String = "mon_set"
    Private Const C_MONITOR_UNSET As String = "mon_unset"
    Private Const C_MONITOR_TYPE As String = "mon_type"
    Private Const C_MONITOR_SEND As String = "mon_xmit"
    Private Const C_MONITOR_RESET As String = "mon_reset"
    Private Const C_MONITOR_DISFRAME As String = "disframe"

    Private Const C_FITLER_ALL As Byte = &HFF
    ''' <summary>
    ''' Default number of seconds for AutoDisconnectBusSystem. PulseNeeded compares the seconds
    ''' since the last wake-up time against it.
    ''' </summary>
    Private Const C_AUTODISCONNECT As Integer = 5

    ''' <summary>
    ''' Returned unchanged by MaxAvailableBaudRate. BaudRate itself is not checked against it here.
    ''' </summary>
    Private Const MAX_BAUDRATE As Integer = 120000

    Private bIsOpen As Boolean = False
    Private sPortName As String = "N/A"
    Private iLINchannel As Integer = 1
    ''' <summary>
    ''' Starts five seconds in the past. The pacing wait in the first Write_BLC_DirectModeLIN call
    ''' therefore finds any timeout under 5000 ms already elapsed and adds no extra sleep.
    ''' </summary>
    Private dtLastSend As Date = Date.Now.AddSeconds(-5)
    ''' <summary>
    ''' Last time the bus was known active. It is set by ResetWakeUpTime after Open and after each
    ''' successful Read and read by PulseNeeded. MinValue makes the elapsed time huge until the
    ''' first reset.
    ''' </summary>
    Private dtMasterPulseAvoid As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Set in Open so that the next PulseNeeded call returns True once, whatever the time is.
    ''' PulseNeeded clears it on every call.
    ''' </summary>
    Private bFirstPulse As Boolean = False
    ''' <summary>
    ''' Cleared at the start of each master Read. It is set there when a frame fails its checksum
    ''' while holding nonzero data. BusCollisionDetected exposes it.
    ''' </summary>
    Private bBusCollisionDetected As Boolean = False
    ''' <summary>
    ''' Number of bytes written to the bus since the last read. Write_BLC_DirectModeLIN adds sync
    ''' plus payload length, and the reads use it to size and skip the echoed bytes. It is reset to
    ''' 0 after every read and by ClearBuffers. A header write of one PID adds 2.
    ''' </summary>
    Private iComCounter As Integer = 0

    ''' <summary>
    ''' Rebuilds the shared port dictionary so the PortName setter can check names. Discovery opens
    ''' and closes every found port, so construction waits on hardware.
    ''' </summary>
    Public Sub New()
        GetBabyLINPorts()
    End Sub

#End Region

#Region "Properties"

#Region "Version information"

    ''' <summary>
    ''' Reads the library's four-part version through ByRef integers and logs it before returning it
    ''' as a Version.
    ''' </summary>
    Public ReadOnly Property GetBabyLINVersion As Version
        Get
            Dim iMajor As Integer = 0
            Dim iMinor As Integer = 0
            Dim iPatch As Integer = 0
            Dim iBuild As Integer = 0
            de.lorrezo.BLC.BabyLin.BLC_getExtendedVersion(iMajor, iMinor, iPatch, iBuild)
            Me.ShowVerboseDebugMessage(String.Format("BabyLIN version: {0}.{1}.{2}.{3}", iMajor, iMinor, iPatch, iBuild), 1)
            Return New Version(iMajor, iMinor, iPatch, iBuild)
        End Get
    End Property

    Public ReadOnly Property GetAPIWrapperVersion As String
        Get
            Dim sVersion As String = de.lorrezo.BLC.BabyLin.GetWrapperVersion()
            Me.ShowVerboseDebugMessage(String.Format("BabyLIN .net Wrapper version: {0}", sVersion), 1)
            Return sVersion
        End Get
    End Property

    Public ReadOnly Property GetAPIVersion As String
        Get
            Dim sVersion As String = de.lorrezo.BLC.BabyLin.BLC_getVersionString()
            Me.ShowVerboseDebugMessage(String.Format("BabyLIN API DLL version: {0}", sVersion), 1)
            Return sVersion
        End Get
    End Property

    ''' <summary>
    ''' Uses PortHandle, so the result is only meaningful after a successful Open. Any exception is
    ''' swallowed and the default structure is returned.
    ''' </summary>
    Public ReadOnly Property GetBabyLINHardwareInfo As de.lorrezo.BLC.BabyLin.BLC_targetid_t
        Get
            Dim targetInfo As New de.lorrezo.BLC.BabyLin.BLC_targetid_t
            Try
                de.lorrezo.BLC.BabyLin.BLC_getTargetID(Me.PortHandle, targetInfo)
            Catch ex As Exception
            End Try
            Return targetInfo
        End Get
    End Property

    Public ReadOnly Property GetBabyLINSerialNumber As Integer
        Get
            ' The default structure has serial 0. Any value that is not positive, including 0, is
            ' reported as -1.
            Dim iSerial As Integer = Me.GetBabyLINHardwareInfo.serial
            Return CInt(IIf(iSerial > 0, iSerial, -1))
        End Get
    End Property

#End Region

#Region "Properties special for nested class LINII_PortWrapper"

    Public Property LowTime As UInteger = C_LOWTIME_us

    Public Property PaddingTime As UInteger = C_PADDINGTIME_us

    ''' <summary>
    ''' In seconds; used only through PulseNeeded to decide whether StartLINCommunication must send
    ''' wake-up pulses.
    ''' </summary>
    Public Property AutoDisconnectBusSystem As Integer = C_AUTODISCONNECT Implements ISharedPortWrapperLIN.AutoDisconnectBusSystem

    Public Property ModeSwitchSetting As ISharedPortWrapperLIN.enumModeSetting = ISharedPortWrapperLIN.enumModeSetting.Standard Implements ISharedPortWrapperLIN.ModeSwitchSetting

    ''' <summary>
    ''' Scales device timeouts. Open sets it to 3 for port type 2 (the type GetBabyLINPortsInternal
    ''' builds from the tcp URL) and to 1 otherwise. It stays 0 before Open, which makes timeouts
    ''' scaled by it zero.
    ''' </summary>
    Private Property TimeoutMultiplier As Integer = 0

    ''' <summary>
    ''' Depends on BaudRate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SendPackageDuration As Integer Implements ISharedPortWrapperLIN.SendPackageDuration

#End Region

#Region "Unique but general members"

    Public ReadOnly Property PortType() As IPortWrapper.EPortType Implements IPortWrapper.PortType
        Get
            Return EPortType.BABYLIN_II_DIRECTMODE_WRAPPER
        End Get
    End Property


    ''' <summary>
    ''' Possibilities:
    ''' --> COM1
    ''' --> COM1:3 -> COM1 on Channel 3
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PortName() As String Implements IPortWrapper.PortName
        Get
            ' Holds the normalized upper-case key, or "N/A" until a known name is assigned.
            Return sPortName
        End Get
        Set(ByVal value As String)
            ' An unknown name triggers a fresh hardware scan before the checks below. Names still
            ' unknown afterwards are ignored, and the previous sPortName is kept.
            If Not IsNothing(BabyLINPorts) AndAlso Not BabyLINPorts.ContainsKey(value.ToUpper) Then
                GetBabyLINPorts()
            End If
            ' Accepts "LINn" or "LINn:ch". For example, "lin3:1" stores "LIN3" and channel 1. A
            ' name without a colon leaves ChannelNumber as it was, which is 1 by default.
            If value.Contains(":") Then
                Dim strings() As String = value.Split(New Char() {":"c}, StringSplitOptions.RemoveEmptyEntries)
                If IsNothing(BabyLINPorts) = False AndAlso BabyLINPorts.ContainsKey(strings(0).ToUpper) Then
                    sPortName = strings(0).ToUpper
                    ' VB copies the parsed value back into the ByRef property. A non-numeric
                    ' channel part becomes -1, which makes Open search for a LIN channel itself.
                    If Integer.TryParse(strings(1), Me.ChannelNumber) = False Then
                        Me.ChannelNumber = -1
                    End If
                End If
            ElseIf IsNothing(BabyLINPorts) = False AndAlso BabyLINPorts.ContainsKey(value.ToUpper) Then
                sPortName = value.ToUpper
            End If
        End Set
    End Property

    Public Property ActivePortMode As EPortMode Implements IPortWrapper.ActivePortMode


    ' Auflistung aller gefunden BabyLINPorts
    Private Shared Property BabyLINPorts As Dictionary(Of String, de.lorrezo.BLC.BabyLin.BLC_portInfo_t) = New Dictionary(Of String, de.lorrezo.BLC.BabyLin.BLC_portInfo_t)
    ' Eigenes Element der Liste
    Private ReadOnly Property BabyLINPort As de.lorrezo.BLC.BabyLin.BLC_portInfo_t
        Get
            ' An unknown name returns an empty structure, so BabyLINPortNr is then 0 rather than
            ' an error.
            If Not IsNothing(BabyLINPorts) AndAlso BabyLINPorts.ContainsKey(Me.PortName) Then
                Return BabyLINPorts.Item(Me.PortName)
            Else
                Return New de.lorrezo.BLC.BabyLin.BLC_portInfo_t
            End If
        End Get
    End Property

    Private ReadOnly Property BabyLINPortNr As Integer
        Get
            Return Me.BabyLINPort.portNr
        End Get
    End Property
    ''' <summary>
    ''' Zero means no open port. Open sets it and resets it to zero after a failed attempt.
    ''' </summary>
    Private Property PortHandle As IntPtr = IntPtr.Zero

    Public Property ChannelNumber As Integer
        Get
            Return iLINchannel
        End Get
        Private Set(ByVal value As Integer)
            iLINchannel = value
        End Set
    End Property

    ''' <summary>
    ''' Every device call checks this against zero first and returns -105 or a closed-port error
    ''' when no channel is open.
    ''' </summary>
    Private Property ChannelHandle As IntPtr = IntPtr.Zero

    Public ReadOnly Property IsOpen() As Boolean Implements IPortWrapper.IsOpen
        Get
            Return bIsOpen
        End Get
    End Property

    ''' <summary>
    ''' Used for direct-mode start and for all bit-time arithmetic in reads and writes. At 20000
    ''' baud one bit lasts 50 µs.
    ''' </summary>
    Public Property BaudRate() As Integer = 20000 Implements IPortWrapper.BaudRate

    Public Property DataBits() As Integer = 8 Implements IPortWrapper.DataBits

    Public Property Parity() As SerialPortWrapper.EParity = SerialPortWrapper.EParity.None Implements IPortWrapper.Parity

    Public Property StopBits() As SerialPortWrapper.EStopBits = SerialPortWrapper.EStopBits.None Implements IPortWrapper.StopBits

    Public Property DtrEnable() As Boolean = False Implements IPortWrapper.DtrEnable


    Public Property ParityReplace() As Byte = 0 Implements IPortWrapper.ParityReplace


    Public Property Encoding() As System.Text.Encoding = System.Text.Encoding.ASCII Implements IPortWrapper.Encoding


    Public Property ReadBufferSize() As Integer = 0 Implements IPortWrapper.ReadBufferSize


    Public Property WriteBufferSize() As Integer = 0 Implements IPortWrapper.WriteBufferSize


    ''' <summary>
    ''' In milliseconds. The master Read adds it to the frame timeout, and ReadDirectMode multiplies
    ''' it by TimeoutMultiplier.
    ''' </summary>
    Public Property ReadTimeout() As Integer = 15 Implements IPortWrapper.ReadTimeout

    Public Property WriteTimeout() As Integer Implements IPortWrapper.WriteTimeout


    ''' <summary>
    ''' Always reports 0. Callers cannot poll for pending data through this port.
    ''' </summary>
    ReadOnly Property BytesToRead() As Integer Implements IPortWrapper.BytesToRead
        Get
            Return 0
        End Get
    End Property

#End Region

#End Region

#Region "Non-nested public methods"

    ''' <summary>
    ''' Finds all available ports ans returns a list of strings which can be used as PortNames
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function GetBabyLINPorts() As List(Of String)
        ' Runs the hardware scan, rebuilds the shared dictionary and returns the names callers may
        ' assign to PortName.
        Dim bIsAvailable As Boolean = False
        Dim liPortNames As New List(Of String)
        Dim listBabyLINPorts As List(Of de.lorrezo.BLC.BabyLin.BLC_portInfo_t) = GetBabyLINPortsInternal()
        ' The dictionary is replaced before the loop, so ports that vanished are dropped. Only
        ' ports that open successfully are added back.
        BabyLINPorts = New Dictionary(Of String, de.lorrezo.BLC.BabyLin.BLC_portInfo_t)
        For Each portInfo As de.lorrezo.BLC.BabyLin.BLC_portInfo_t In listBabyLINPorts
            If portInfo.name.Equals(String.Empty) OrElse portInfo.portNr.Equals(String.Empty) Then
                Continue For
            End If

            ' The key is derived only from the port number. A second entry with the same number is
            ' skipped by the ContainsKey test.
            Dim s As String = (C_PORTNAME_PREFIX & portInfo.portNr.ToString()).ToUpper
            If Not (BabyLINPorts.ContainsKey(s)) AndAlso Not portInfo.type = 1 Then
                ' typ 1 (->INF) USB driver was not installed
                ' typ 0 (->CDC_ACM) no accessor installed 
                'ping if its a Network Port

                If portInfo.type = 2 Then
                    Try
                        Dim url As String = clsSettings.getConfigString(My.Settings, clsSettings.ESettingsSectionGroup.ApplicationSettings, "Port_Net_Address", "169.254.0.9:2048", False)
                        If url.Contains(":") Then
                            bIsAvailable = My.Computer.Network.Ping(url.Split(New Char() {":"c}, StringSplitOptions.RemoveEmptyEntries)(0))
                        Else
                            bIsAvailable = False
                        End If
                    Catch ex As Exception
                        bIsAvailable = False
                    End Try

                Else
                    bIsAvailable = True
                End If

                ' Unavailable ports keep a zero handle and are therefore neither added nor listed.
                Dim tmpHandle As IntPtr = IntPtr.Zero
                If (bIsAvailable) Then
                    tmpHandle = de.lorrezo.BLC.BabyLin.BLC_openPort(portInfo)
                End If

                If (Not tmpHandle.Equals(IntPtr.Zero)) Then
                    BabyLINPorts.Add(s, portInfo)
                    GetChannelCount(tmpHandle)
                    Dim linChannelInfo As New de.lorrezo.BLC.BabyLin.BLC_channelInfo_t
                    Dim liChannelList As List(Of Integer) = FindLINChannels(linChannelInfo, tmpHandle)
                    ' One LIN channel or none gives the bare key. Two or more give one name per
                    ' channel, for example "LIN3:0" and "LIN3:1", which the PortName setter splits
                    ' again.
                    If liChannelList.Count < 2 Then
                        liPortNames.Add(s)
                    Else
                        For Each ch As Integer In liChannelList
                            liPortNames.Add(s & ":" & CStr(ch))
                        Next
                    End If
                End If
                ' The discovery handle is closed right away. Open later opens the port again with
                ' the stored port information.
                de.lorrezo.BLC.BabyLin.BLC_close(tmpHandle)
            End If
        Next
        Return liPortNames
    End Function


    ''' <summary>
    ''' ' Bereitet den Array der Ports auf, die in BabyLINPorts gespeichert werden
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Friend Overloads Shared Function GetBabyLINPortsInternal() As List(Of de.lorrezo.BLC.BabyLin.BLC_portInfo_t)
        ' Asks the library for up to ten ports with a 1000 timeout. It keeps only entries of type
        ' 0 and adds the port built from the configured tcp address when that has type 2.
        Dim liPorts As New List(Of de.lorrezo.BLC.BabyLin.BLC_portInfo_t)
        '----------------------------------------------------------------------------------------------
        ' List BabyLIN ports (USB and RS232)
        '----------------------------------------------------------------------------------------------
        ' you can either use the high level API for port identification like this
        Dim numPorts As Integer = 10 ' Max count which will be searched
        Dim babyLINPortsArray(numPorts - 1) As de.lorrezo.BLC.BabyLin.BLC_portInfo_t
        Dim tempBabyLINPortInformation As New de.lorrezo.BLC.BabyLin.BLC_portInfo_t
        de.lorrezo.BLC.BabyLin.BLC_getBabyLinPortsTimout(babyLINPortsArray, numPorts, 1000)

        Dim sETHUrl As String = clsSettings.getConfigString(My.Settings, clsSettings.ESettingsSectionGroup.ApplicationSettings, "Port_Net_Address", "169.254.0.9:2048", False)
        Dim iErrorETH As Integer = de.lorrezo.BLC.BabyLin.BLC_convertUrl("tcp://" & sETHUrl, tempBabyLINPortInformation)
        If tempBabyLINPortInformation.type = 2 AndAlso iErrorETH >= 0 Then
            tempBabyLINPortInformation.name = "Ethernet"
        End If
        For Each portInfo As de.lorrezo.BLC.BabyLin.BLC_portInfo_t In babyLINPortsArray
            If portInfo.type = 0 Then 'USB Devices
                liPorts.Add(portInfo)
            End If
        Next
        If tempBabyLINPortInformation.type = 2 Then
            liPorts.Add(tempBabyLINPortInformation)
        End If
        Return liPorts
    End Function

    ''' <summary>
    ''' Both this method and GetPortNames run a full hardware scan on each call and rebuild the
    ''' shared dictionary as a side effect.
    ''' </summary>
    Public Function GetAvailablePorts() As String() Implements IPortWrapper.GetAvailablePorts
        Return GetBabyLINPorts().ToArray()
    End Function

    Public Function GetPortNames() As System.String() Implements IPortWrapper.GetPortNames
        Return GetBabyLINPorts().ToArray
    End Function

#End Region

#Region "Non-nested private methods"

    ''' <summary>
    ''' Scans every channel of the open port and keeps the last one whose type is LIN. Channels
    ''' 0=LIN, 1=CAN, 2=LIN give 2, and no LIN channel gives -1.
    ''' </summary>
    Private Function FindLINChannel(ByRef channelInfo As de.lorrezo.BLC.BabyLin.BLC_channelInfo_t) As Integer
        Dim LINChannel As Integer = -1
        Dim channelCount As Integer = GetChannelCount()
        channelInfo = New de.lorrezo.BLC.BabyLin.BLC_channelInfo_t
        For channel As Integer = 0 To channelCount - 1
            Call GetChannelInfo(channel, channelInfo)

            If channelInfo.type = CInt(EChannelType.LIN) Then
                LINChannel = channel
            End If
        Next

        Return LINChannel
    End Function

    ''' <summary>
    ''' Shared variant used during discovery, before any instance handle exists. It returns every
    ''' LIN channel index in ascending order.
    ''' </summary>
    Private Shared Function FindLINChannels(ByRef channelInfo As de.lorrezo.BLC.BabyLin.BLC_channelInfo_t, ByVal tmpHandle As IntPtr) As List(Of Integer)
        Dim channelCount As Integer = GetChannelCount(tmpHandle)
        Dim li As New List(Of Integer)
        channelInfo = New de.lorrezo.BLC.BabyLin.BLC_channelInfo_t
        For channel As Integer = 0 To channelCount - 1
            Call GetChannelInfo(channel, channelInfo, tmpHandle)

            If channelInfo.type = CInt(EChannelType.LIN) Then
                li.Add(channel)
            End If
        Next

        Return li
    End Function

    ''' <summary>
    ''' Shared helper taking an explicit handle, so discovery can query ports that no instance has
    ''' opened.
    ''' </summary>
    Private Shared Function GetChannelCount(ByVal ipPortHandle As IntPtr) As Integer
        Dim iCount As Integer = de.lorrezo.BLC.BabyLin.BLC_getChannelCount(ipPortHandle)
        Return iCount
    End Function

    Private Shared Function GetChannelInfo(ByVal channel As Integer, ByRef channelInfo As de.lorrezo.BLC.BabyLin.BLC_channelInfo_t, ByVal tmpHandle As IntPtr) As Integer
        Dim hChannel As IntPtr = GetChannelHandle(channel, tmpHandle)
        channelInfo = New de.lorrezo.BLC.BabyLin.BLC_channelInfo_t

        Return de.lorrezo.BLC.BabyLin.BLC_getChannelInfo(hChannel, channelInfo)
    End Function

    ''' <summary>
    ''' Returns the library's handle for the numbered channel of the given port handle.
    ''' </summary>
    Private Shared Function GetChannelHandle(ByVal channel As Integer, ByVal tmpHandle As IntPtr) As IntPtr
        Dim hChannel As IntPtr
        hChannel = de.lorrezo.BLC.BabyLin.BLC_getChannelHandle(tmpHandle, channel)
        Return hChannel
    End Function

#End Region

#Region "Public methods: Implementation of interface IPortWrapper"


    ''' <summary>
    ''' Resolves PortName to port information, opens it, selects a channel and stores both handles.
    ''' Failure leaves IsOpen False and PortHandle zero, and no exception escapes.
    ''' </summary>
    Public Sub Open() Implements IPortWrapper.Open
        Try
            Dim portInfo As de.lorrezo.BLC.BabyLin.BLC_portInfo_t
            Dim bIsEasyConnectSystem As Boolean = False

            If BabyLINPorts.ContainsKey(Me.PortName) Then
                ' This class has its own BabyLIn Container
                portInfo = BabyLINPorts(Me.PortName)
            Else
                ' Sometimes the first call maker uses the COMPort directly 
                Dim iPortNr As Integer
                Try
                    ' Covers names that were never discovered. If the text after the prefix is not
                    ' a number, the method returns before the cleanup at its end and changes no
                    ' state.
                    iPortNr = Integer.Parse(Me.PortName.Remove(0, C_PORTNAME_PREFIX.Length))
                Catch ex As Exception
                    Return
                End Try

                ' In this case we have to create a new BabyLinPort
                portInfo = New de.lorrezo.BLC.BabyLin.BLC_portInfo_t() With {.portNr = iPortNr, .name = "COM" & CStr(iPortNr)}
                bIsEasyConnectSystem = True
            End If

            Dim tmpHandle As IntPtr = de.lorrezo.BLC.BabyLin.BLC_openPort(portInfo)

            If Not (tmpHandle.Equals(IntPtr.Zero)) Then
                ' Got access to LIN Channel -> remember the handle to the port
                Me.PortHandle = tmpHandle

                Dim channelLIN As Integer
                ' An explicit channel is used as given without checking its type. Only -1 starts
                ' the search, which takes the last LIN channel found.
                If Me.ChannelNumber <> -1 Then
                    channelLIN = Me.ChannelNumber
                Else
                    Call GetChannelCount()
                    Dim channelInfoLIN As New de.lorrezo.BLC.BabyLin.BLC_channelInfo_t
                    channelLIN = FindLINChannel(channelInfoLIN)

                End If

                ' -1 means no LIN channel; channel 0 and above are used.
                If channelLIN >= 0 Then
                    ' This is the channel we will work with -> remember its number and handle
                    Me.ChannelNumber = channelLIN
                    Dim tmpChannelHandle As IntPtr = Me.GetChannelHandle(Me.ChannelNumber)
                    ' Network-type ports get a three-fold timeout multiplier. All other types use
                    ' 1.
                    If BabyLINPorts.Item(Me.PortName).type = 2 Then
                        Me.TimeoutMultiplier = 3
                    Else
                        Me.TimeoutMultiplier = 1
                    End If
                    Me.ChannelHandle = tmpChannelHandle

                    ' After the flag is set, the channel is flushed and reset, and the wake-up
                    ' clock restarts. bFirstPulse forces the next StartLINCommunication to send
                    ' wake-up pulses.
                    bIsOpen = True
                    de.lorrezo.BLC.BabyLin.BLC_flush(Me.ChannelHandle)
                    de.lorrezo.BLC.BabyLin.BLC_Reset(Me.ChannelHandle)
                    Me.ResetWakeUpTime()
                    Me.bFirstPulse = True

                    If bIsEasyConnectSystem And Not BabyLINPorts.ContainsKey(Me.PortName) Then
                        BabyLINPorts.Add(Me.PortName, portInfo)
                    End If

                    CheckConnectedAdapter()

                Else
                    ' Found no channel with LIN
                    bIsOpen = False
                End If

            Else
                bIsOpen = False
            End If

        Catch ex As Exception
            bIsOpen = False
        End Try

        ' After a failed open the port handle is closed and reset to Zero.
        If bIsOpen = False Then
            If Not Me.PortHandle.Equals(IntPtr.Zero) Then de.lorrezo.BLC.BabyLin.BLC_close(Me.PortHandle)
            Me.PortHandle = IntPtr.Zero
        End If

    End Sub

    ''' <summary>
    ''' Instance counterpart of the shared helper, using the handle stored by Open.
    ''' </summary>
    Public Function GetChannelCount() As Integer
        Return de.lorrezo.BLC.BabyLin.BLC_getChannelCount(Me.PortHandle)
    End Function

    Private Function GetChannelInfo(ByVal channel As Integer, ByRef channelInfo As de.lorrezo.BLC.BabyLin.BLC_channelInfo_t) As Integer

        Dim hChannel As IntPtr = GetChannelHandle(channel)
        channelInfo = New de.lorrezo.BLC.BabyLin.BLC_channelInfo_t

        Return de.lorrezo.BLC.BabyLin.BLC_getChannelInfo(hChannel, channelInfo)
    End Function

    ''' <summary>
    ''' Channel handle on this instance's PortHandle; only valid after Open has set the port handle.
    ''' </summary>
    Private Function GetChannelHandle(ByVal channel As Integer) As IntPtr
        Dim hChannel As IntPtr

        hChannel = de.lorrezo.BLC.BabyLin.BLC_getChannelHandle(Me.PortHandle, channel)

        Return hChannel
    End Function

    ''' <summary>
    ''' No operation. ClearBuffers is the method that actually drains received data.
    ''' </summary>
    Public Sub DiscardInBuffer() Implements IPortWrapper.DiscardInBuffer

    End Sub


    Public Sub DiscardOutBuffer() Implements IPortWrapper.DiscardOutBuffer

    End Sub
    ''' <summary>
    ''' Reads count bytes through the byte-array Read overload and decodes them with Encoding. It
    ''' copies at most count characters to offset and returns the byte read's code unchanged.
    ''' </summary>
    Public Overloads Function Read(ByRef buffer() As Char, ByVal offset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read

        Dim binary(count - 1) As Byte


        Dim iReturnCode As Integer = Me.Read(binary, offset, count)

        If iReturnCode >= 0 Then
            Dim chars() As Char = Me.Encoding.GetChars(binary)
            Array.Copy(chars, 0, buffer, offset, CType(IIf(chars.Length >= count, count, chars.Length), Integer))
        End If

        Return iReturnCode
    End Function

    ''' <summary>
    ''' Locks the instance for up to 2 s and reads up to 256 bytes. The wait is ReadTimeout times
    ''' TimeoutMultiplier, for example 15 x 3 = 45. It returns -105 without a channel and 0 when the
    ''' lock is not obtained.
    ''' </summary>
    Private Function ReadDirectMode(ByRef buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
        Const C_TIMEOUT As Integer = 2000

        ' First check whether we have cleared the incoming data from the buffer
        Dim bytes(255) As Byte 'max. LIN Packet (32)

        Dim iReturnValue As Integer = 0
        If Monitor.TryEnter(Me, C_TIMEOUT) Then
            Try


                If Not (Me.ChannelHandle = IntPtr.Zero) Then
                    iReturnValue = de.lorrezo.BLC.BabyLin.BLC_dmReadTimeout(Me.ChannelHandle, bytes, CType(bytes.Length, UInteger), CType(Me.ReadTimeout * TimeoutMultiplier, UInteger))
                    If iReturnValue < 0 Then
                        Return iReturnValue

                    End If

                    ' Skips the iComCounter bytes echoed from the last write plus offset, then
                    ' copies at most count bytes. The count returned is the caller's buffer
                    ' length, not the bytes received.
                    Array.Copy(bytes, iComCounter + offset, buffer, 0, CType(IIf(bytes.Length >= count, count, bytes.Length), Integer))
                    iReturnValue = buffer.Length
                    iComCounter = 0
                Else
                    iReturnValue = -105
                End If


            Finally
                Monitor.Exit(Me)
            End Try

        End If


        Return iReturnValue
    End Function



    ''' <summary>
    ''' Master read of one frame. It sends a header with the protected PID and reads back the echo.
    ''' It checks the PID and the checksum, then returns count data bytes or a negative code.
    ''' </summary>
    Public Overloads Function Read(ByVal aPID() As Byte, ByRef buffer() As Byte, ByVal iOffset As Integer, ByVal count As Integer) As Integer Implements IPortWrapper.Read

        Dim iReturnValue As Integer

        Dim bRC(0) As Byte
        Dim bPID(0) As Byte
        Dim bBusCollision As Boolean = False 'Flag if Collision was detected (true after changing Baudrate from 57000 to 19200)
        Dim rc As Integer 'Returnvalue of DM_Write

        Dim monCallback(9) As Byte
        ' Bit time in milliseconds, for example 1000/20000 = 0.05 ms at 20000 baud.
        Dim iTimeBit As Double = CType(1000 / Me.BaudRate, Double)
        Dim sDebugID As String = "Read: " & aPID(0).ToString("X2") & " :"

        Const C_MAX_PID_LENGTH_BYTES As Integer = 8

        ' A LIN frame carries at most eight data bytes, so a count outside 0..8 returns -10 before
        ' the bus is touched.
        If count < 0 OrElse count > C_MAX_PID_LENGTH_BYTES Then
            iReturnValue = -10
            Return iReturnValue
        End If

        'Reset RC:
        ReDim bRC(10)
        ' bRC now has 11 elements. The timeout allows 12 frames of 10 bits, doubled, plus 1 ms,
        ' then times the multiplier. At 20000 baud with multiplier 1: 0.05*10*12*2+1 = 13 ms.
        Dim iTimeout As UInteger = CType((iTimeBit * 10 * (bRC.Length + 1) * 2 + 1) * Me.TimeoutMultiplier, UInteger)
        ' Only a single unprotected ID of six bits, 0..0x3F, is allowed. The parity bits are added
        ' by CalcPID.
        If aPID.Length <> 1 Or aPID(0) > &H3F Then
            ShowVerboseDebugMessage(sDebugID & "PID isn't feasible", -1)
            iReturnValue = -10
            Return iReturnValue
        End If

        bPID(0) = CalcPID(aPID(0))

        bBusCollisionDetected = False

        ' Writes sync and PID, which leaves iComCounter at 2 when it was 0. The write already
        ' paced itself by ReadTimeout.
        rc = Write_BLC_DirectModeLIN(bPID, Me.ReadTimeout)

        If rc < 0 Then 'Fail
            Me.ShowVerboseDebugMessage(sDebugID & "(Write_BLC_DirectModeWriteLIN)-Failed: " & rc.ToString & " = " & BLC_getErrorString(rc), -1)
            Return rc
        End If
        '------------------------------------------------------------------------------------------------------
        'Next Step start monitoring respnose


        If Monitor.TryEnter(Me, 2000) Then

            Try
                ' Sized to iComCounter+9 elements. With iComCounter 2 that is 11: echoed sync and
                ' PID, eight data bytes and the checksum.
                Dim pack(iComCounter + 11 - 2 - 1) As Byte
                Thread.Sleep(0)
                If Not (Me.ChannelHandle = IntPtr.Zero) Then

                    ' A timeout or invalid handle only sets the local collision flag. That flag
                    ' later skips the checksum test, so the PID check still decides the result.
                    rc = de.lorrezo.BLC.BabyLin.BLC_dmReadTimeout(Me.ChannelHandle, pack, CType(pack.Length, UInteger), CType(ReadTimeout + iTimeout, UInteger))
                    If rc = EReturnCodes.BLC_TIMEOUT Then
                        ShowVerboseDebugMessage(sDebugID & "Timeout: " & rc.ToString & " = " & BLC_getErrorString(rc), 0)
                        bBusCollision = True
                    ElseIf rc = EReturnCodes.BLC_HANDLE_INVALID Then
                        ShowVerboseDebugMessage(sDebugID & "Handle Invalid: " & rc.ToString & " = " & BLC_getErrorString(rc), 0)
                        bBusCollision = True
                    End If




                    Try
                        ' Copies ten bytes starting at the echoed PID, right after the sync. With
                        ' iComCounter 2 the copy starts at index 1 and needs at least 11 bytes.
                        If (pack IsNot Nothing AndAlso iComCounter > 0 AndAlso pack.Length >= (iComCounter - 1 + monCallback.Length)) Then
                            Array.Copy(pack, iComCounter - 1, monCallback, 0, monCallback.Length)
                        Else
                            ShowVerboseDebugMessage(sDebugID & "Buffer exceeded: ", 0)
                        End If
                    Catch ex As Exception
                        Return -99
                    End Try

                    ' The echo has been consumed, so the next write counts from zero again.
                    iComCounter = 0

                Else

                    Return -105
                End If

            Finally
                Monitor.Exit(Me)
            End Try

        Else
            ' Lock not possible
            Return -666
        End If

        ' An echoed PID that differs from the expected one gives -1. An all-zero buffer fails here
        ' for ID 0 too, because CalcPID(0) is 0x80.
        If monCallback(0) <> CalcPID(aPID(0)) Then
            Me.ShowVerboseDebugMessage(sDebugID & "PID-Failed -> " & monCallback(0).ToString("X2"), -1)
            Return -1
        End If

        ' The checksum covers the PID and eight data bytes, excluding the last byte. On a
        ' mismatch, any nonzero data byte means a collision, while all zeros is logged as an empty
        ' frame. Both cases return -2.
        If bBusCollision = False AndAlso monCallback(monCallback.Length - 1) <> Me.CalcLINCheckSum(monCallback, True) Then
            Dim iZero As Integer = 0

            For i As Integer = 1 To monCallback.Length - 2
                iZero += CInt(IIf(monCallback(i) = 0, 0, 1))
            Next

            If iZero <> 0 Then
                bBusCollisionDetected = True
                Me.ShowVerboseDebugMessage(sDebugID & "Collision detected", -1)
            Else
                Me.ShowVerboseDebugMessage(sDebugID & "Empty Frame", -1)
            End If

            rc = -2

            Return rc
        End If

        If rc >= 0 Then
            ' The caller's array is replaced by a new one of exactly count bytes, filled from the
            ' data bytes after the PID.
            ReDim buffer(count - 1)

            Try
                Array.Copy(monCallback, 1, buffer, 0, buffer.Length)
            Catch ex As Exception
                Return -98
            End Try

            rc = buffer.Length
            ' A successful read counts as bus activity, so PulseNeeded stays False while frames
            ' keep arriving.
            ResetWakeUpTime()

        End If


        Return rc
    End Function


    ''' <summary>
    ''' Same locking and -105 rule as the timed read, but uses the untimed library read and copies
    ''' to the caller's offset. A lock timeout returns 0.
    ''' </summary>
    Function ReadWithoutTimeout(ByRef buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
        Dim returnValue As Integer

        Dim bytes(count - 1) As Byte

        If Monitor.TryEnter(Me, 2000) Then
            Try


                If Not (Me.ChannelHandle = IntPtr.Zero) Then
                    returnValue = de.lorrezo.BLC.BabyLin.BLC_dmRead(Me.ChannelHandle, bytes, CType(bytes.Length, UInteger))
                    If returnValue < 0 Then
                        Return returnValue

                    End If

                    Array.Copy(bytes, 0, buffer, offset, CType(IIf(bytes.Length >= count, count, bytes.Length), Integer))
                Else
                    returnValue = -105

                End If


            Finally
                Monitor.Exit(Me)
            End Try

        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Character wrapper around the untimed byte read. It decodes with Encoding and copies at most
    ''' count characters to offset.
    ''' </summary>
    Function ReadWithoutTimeout(ByRef buffer() As Char, ByVal offset As Integer, ByVal count As Integer) As Integer
        Dim binary(count - 1) As Byte


        Dim iReturnCode As Integer = Me.ReadWithoutTimeout(binary, offset, count)

        If iReturnCode >= 0 Then
            Dim chars() As Char = Me.Encoding.GetChars(binary)
            Array.Copy(chars, 0, buffer, offset, CType(IIf(chars.Length >= count, count, chars.Length), Integer))
        End If

        Return iReturnCode
    End Function

    Public Function ReadByte() As Byte Implements IPortWrapper.ReadByte
        Dim returnByte As Byte
        Dim returnArray(0) As Byte

        ' Reads one byte through the three-argument Read. Fewer than one byte read leaves the
        ' result at 0.
        If (Me.Read(returnArray, 0, 1) >= 1) Then
            returnByte = CByte(returnArray(0))
        End If
        Return returnByte
    End Function



    ''' <summary>
    ''' Writes count bytes, then waits about two byte times per byte. At 20000 baud and count 4 that
    ''' is round(0.4*4*2) = 3 ms, plus 1. It then reads the echo back into the caller's buffer and
    ''' returns that read's code.
    ''' </summary>
    Private Function WriteDirectMode(ByVal buffer() As Byte, ByVal count As Integer) As Integer
        Const C_TIMEOUT As Integer = 2000
        Dim iReturnCode As Integer = 0
        Dim additionalWaitTime As UInteger = 0
        If Monitor.TryEnter(Me, C_TIMEOUT) Then
            Try
                If Not (Me.ChannelHandle = IntPtr.Zero) Then


                    iReturnCode = de.lorrezo.BLC.BabyLin.BLC_dmWrite(Me.ChannelHandle, buffer, CType(count, UInteger))
                    additionalWaitTime = CType(Math.Round(CType(8000 / Me.BaudRate * count * 2, Double)), UInteger)

                    Dim stop_time As Date = Date.Now.AddMilliseconds(additionalWaitTime + 1)
                    While stop_time > Date.Now
                        Thread.Sleep(2)
                    End While

                    iReturnCode = de.lorrezo.BLC.BabyLin.BLC_dmReadTimeout(Me.ChannelHandle, buffer, CType(count, UInteger), CType(10 * Me.TimeoutMultiplier, UInteger))


                Else
                    iReturnCode = -105
                End If


            Finally
                Monitor.Exit(Me)
            End Try

        End If
        Return iReturnCode
    End Function

    ''' <summary>
    ''' Builds a frame of protected PID, data and checksum, padded to ten bytes for short data or
    ''' grown to length plus two. It returns the data length on success or the negative write code.
    ''' </summary>
    Private Function WriteMonitorMaster(ByVal iPID As Integer, ByVal aBuffer() As Byte) As Integer


        Dim rc As Integer = 0
        Dim sBuffer(9) As Byte
        Dim sDebugID As String = iPID.ToString("X2") & " : "
        If aBuffer.Length > 9 Then
            ReDim sBuffer(aBuffer.Length + 1)
        End If

        Array.Copy(aBuffer, 0, sBuffer, 1, aBuffer.Length)

        sBuffer(0) = CalcPID(iPID)
        ' The last byte is still 0 when the sum runs over the whole buffer, so the checksum covers
        ' the PID and data.
        sBuffer(sBuffer.Length - 1) = CalcLINCheckSum(sBuffer, False)

        rc = Write_BLC_DirectModeLIN(sBuffer, Me.WriteTimeout)

        If rc < 0 Then
            Me.ShowVerboseDebugMessage("Write: Return code: " & rc.ToString & " = " & BLC_getErrorString(rc), -1)
        End If

        ' Returns the data length, or the error code when the bus write failed.
        Return If(rc < 0, rc, aBuffer.Length)

    End Function


#End Region

#Region "Write Stuff Master"

    ''' <summary>
    ''' Sends one master frame under the instance lock: break pulse, sync byte, then aBuffer. Each
    ''' step runs only if the previous one returned non-negative. The finally block paces, switches
    ''' prepare off, stamps dtLastSend and counts the bytes.
    ''' </summary>
    Private Function Write_BLC_DirectModeLIN(ByVal aBuffer() As Byte, ByVal iTimeout As Integer) As Integer


        Dim iReturnValue As Integer = 0
        ' Holds sync plus payload only so its length can be added to iComCounter. The bus bytes
        ' are written separately below.
        Dim sCMD((aBuffer.Length) + 1 - 1) As Byte

        Dim iTimeBit As Double = CType(1000000 / BaudRate, Double)

        ' Break of 13 bit times followed by one bit, in microseconds. At 20000 baud that is 650 µs
        ' and 50 µs.
        Dim pBreakTime As UInteger = CType(Math.Round(13 * iTimeBit), UInteger)
        Dim pLowTime As UInteger = CType(Math.Round(1 * iTimeBit), UInteger)

        sCMD(0) = &H55 '0x55
        Array.Copy(aBuffer, 0, sCMD, 1, aBuffer.Length)


        If Monitor.TryEnter(Me, 2000) Then
            Try
                If Not Me.ChannelHandle = IntPtr.Zero Then


                    iReturnValue = de.lorrezo.BLC.BabyLin.BLC_dmPrepare(Me.ChannelHandle, 1)
                    If Not Me.ChannelHandle = IntPtr.Zero AndAlso iReturnValue >= 0 Then


                        iReturnValue = de.lorrezo.BLC.BabyLin.BLC_dmPulse(Me.ChannelHandle, pBreakTime, pLowTime)

                        If Not Me.ChannelHandle = IntPtr.Zero AndAlso iReturnValue >= 0 Then


                            iReturnValue = de.lorrezo.BLC.BabyLin.BLC_dmWrite(Me.ChannelHandle, New Byte() {&H55}, 1)
                            If Not Me.ChannelHandle = IntPtr.Zero AndAlso iReturnValue >= 0 Then


                                iReturnValue = de.lorrezo.BLC.BabyLin.BLC_dmWrite(Me.ChannelHandle, aBuffer, CType(aBuffer.Length, UInteger))
                                If Not Me.ChannelHandle = IntPtr.Zero AndAlso iReturnValue < 0 Then
                                    Me.ShowVerboseDebugMessage("Write_BLC_DirectModeWriteLIN - Write: Data " & iReturnValue.ToString & " = " & BLC_getErrorString(iReturnValue), -1)
                                End If
                            Else
                                Me.ShowVerboseDebugMessage("Write_BLC_DirectModeWriteLIN - Write: Sync " & iReturnValue.ToString & " = " & BLC_getErrorString(iReturnValue), -1)
                            End If

                        Else
                            Me.ShowVerboseDebugMessage("Write_BLC_DirectModeWriteLIN - Pulse: " & iReturnValue.ToString & " = " & BLC_getErrorString(iReturnValue), -1)
                        End If
                    Else
                        Me.ShowVerboseDebugMessage("Write_BLC_DirectModeWriteLIN - Prepare On: " & iReturnValue.ToString & " = " & BLC_getErrorString(iReturnValue), -1)
                    End If
                Else
                    Me.ShowVerboseDebugMessage("ChannelHandle = IntPtr.Zero ", -1)
                    iReturnValue = -105
                End If

            Catch ex As Exception
                iReturnValue = -99

            Finally
                ' Pacing: if fewer than iTimeout ms have passed since the previous send ended, the
                ' sleep tops up to iTimeout. For iTimeout 20 and 5 ms elapsed it adds 16, waiting
                ' 17 ms. This runs even after a failed step.
                Dim SendTime As TimeSpan = Date.Now - dtLastSend
                Dim MillisecondsSinceSend As Double = Math.Ceiling(SendTime.TotalMilliseconds)
                Dim additonalSleepTime As Integer = 0
                If CType(Math.Round(MillisecondsSinceSend), Integer) < iTimeout Then
                    additonalSleepTime = iTimeout - (CType(Math.Round(MillisecondsSinceSend), Integer) - 1)
                End If

                Dim stop_time As Date = Date.Now.AddMilliseconds(additonalSleepTime + 1)
                Me.ShowVerboseDebugMessage("LastSendTime -> " & MillisecondsSinceSend & " SleepTime -> " & additonalSleepTime.ToString & " Timeout -> " & iTimeout & " Multi: " & Me.TimeoutMultiplier.ToString, -1)
                While stop_time > Date.Now
                    Thread.Sleep(1)
                End While

                Dim iPrepareOffValue As Integer = 0
                If Not Me.ChannelHandle = IntPtr.Zero Then
                    ' This call's result is returned only when every step before it succeeded, so
                    ' a failed pulse, sync or data write, or -99, keeps its own code.
                    iPrepareOffValue = de.lorrezo.BLC.BabyLin.BLC_dmPrepare(Me.ChannelHandle, 0)
                    If iReturnValue >= 0 Then
                        iReturnValue = iPrepareOffValue
                    End If

                End If

                ' The time is stamped after prepare off, so the next call measures its pacing from
                ' the end of this frame.
                dtLastSend = Date.Now

                If iPrepareOffValue < 0 Then
                    Me.ShowVerboseDebugMessage("Write_BLC_DirectModeWriteLIN - Prepare Off: " & iPrepareOffValue.ToString & " = " & BLC_getErrorString(iPrepareOffValue), -1)
                End If

                ' Counted whether or not the writes succeeded. The next read skips this many
                ' echoed bytes.
                iComCounter += sCMD.Length

                Monitor.Exit(Me)
            End Try

        Else

            iReturnValue = -666
        End If

        Return iReturnValue
    End Function


#Region "File read/write Methods"

    ''' <summary>
    ''' Converts with ASCII regardless of the Encoding property and passes the full converted length
    ''' to the byte-array Write. The count argument does not limit what is sent.
    ''' </summary>
    Public Overloads Sub Write(ByVal buffer() As Char, ByVal offset As Integer, ByVal count As Integer) Implements IPortWrapper.Write
        Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(buffer)
        Me.Write(bytes, offset, bytes.Length)
    End Sub

    ''' <summary>
    ''' No operation. Frames are sent immediately by the write paths.
    ''' </summary>
    Public Sub ForceInstantSend() Implements ISharedPortWrapperLIN.ForceInstantSend

    End Sub
#End Region

#End Region

#Region "Public methods: Implementation of interface ISharedPortWrapperLIN"
#Region "Properties"
    ''' <summary>
    ''' Stores the layer type set through ISharedPortWrapperLIN. Nothing in this class reads it.
    ''' </summary>
    Private Property enBabyLINMode() As ISharedPortWrapperLIN.enumLINType Implements ISharedPortWrapperLIN.ActiveLayerType

    ReadOnly Property BusCollisionDetected As Boolean Implements ISharedPortWrapperLIN.BusCollisionDetected
        Get
            Return Me.bBusCollisionDetected
        End Get
    End Property

    ''' <summary>
    ''' Reports the fixed class limit, not a value queried from the adapter.
    ''' </summary>
    Public ReadOnly Property MaxAvailableBaudRate() As Integer Implements ISharedPortWrapperLIN.MaxAvailableBaudRate
        Get
            Return MAX_BAUDRATE
        End Get
    End Property


#End Region



#Region "Methods"
    'vorgehensweise: Buadrate ändern -> Break, Wake and Sync Felder ( Sniffix_BreakGenerator Kapitel kickstart)
    'ändern welche die PC sendet ( bits: sollen mehr werden
    'dM_prepare / dm_pulse -> diese Funktionen ermöglichen die STM (Steuerung Signalerzeugung im BabyLin zu starten)

    Public Function SwitchHSMode(ByVal oSerial As IPortWrapper, ByVal enEnum As System.Enum) As SCommunicationError
        ' Always reports the action as unsupported. Neither argument is used.
        Return New SCommunicationError(ECommunicationError.PORTWRAPPER_DoesNotSupportAction)
    End Function


    ''' <summary>
    ''' Uses the DirectMode to send specific values to a Port -> USCH_setToDevice
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function StartUARTMode() As SCommunicationError
        ' Only no parity is accepted. Otherwise direct mode starts at BaudRate, and the buffers
        ' are drained afterwards even when the start failed.
        Dim errorreturn As New SCommunicationError(ECommunicationError.SUCCESS)

        If (CInt(Me.Parity) <> 0) Then
            '' Minicom-Test via USCH
            Return New SCommunicationError(ECommunicationError.PORTWRAPPER_ParityNotAllowed)
        End If

        ' Switch to UART-Mode 

        If Not Me.ChannelHandle = IntPtr.Zero Then
            If de.lorrezo.BLC.BabyLin.BLC_dmStart(Me.ChannelHandle, Me.BaudRate, 0, 0, 0) < 0 Then
                errorreturn = New SCommunicationError(ECommunicationError.PORTWRAPPER_StartFailed)
            End If
        Else
            errorreturn = New SCommunicationError(ECommunicationError.PORTWRAPPER_PortAlreadyClosed)
        End If

        Me.ClearBuffers()

        Return errorreturn
    End Function
    ''' <summary>
    ''' Swich from UART (flow control ) to default mode (USCH)
    ''' </summary>
    ''' <remarks></remarks>
    Private Function StopUARTMode() As SCommunicationError
        ' Stops direct mode under the instance lock. A stop failure is reported with the
        ' StartFailed code, and a lock timeout as an already closed port.
        Const C_TIMEOUT As Integer = 2000
        Dim bmodeReseted As Boolean = False
        Dim errorreturn As New SCommunicationError(ECommunicationError.SUCCESS)

        If Monitor.TryEnter(Me, C_TIMEOUT) Then
            Try

                If Not Me.ChannelHandle = IntPtr.Zero Then


                    If de.lorrezo.BLC.BabyLin.BLC_dmStop(Me.ChannelHandle) < 0 Then
                        errorreturn = New SCommunicationError(ECommunicationError.PORTWRAPPER_StartFailed)
                    End If


                Else
                    errorreturn = New SCommunicationError(ECommunicationError.PORTWRAPPER_PortAlreadyClosed)
                    Return errorreturn
                End If


            Finally
                Monitor.Exit(Me)
            End Try

        Else
            Return New SCommunicationError(ECommunicationError.PORTWRAPPER_PortAlreadyClosed)
        End If

        Return errorreturn


    End Function

    ''' <summary>
    ''' Init Port, Start DirectMode
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function StartLINCommunication() As SCommunicationError Implements ISharedPortWrapperLIN.StartLINCommunication

        ' Starts direct mode and wakes the bus when needed, then puts the device into service
        ' mode. Only the last EnterServiceMode result decides success.
        Dim errorreturn As New SCommunicationError(ECommunicationError.SUCCESS)
        Dim returncode As Integer = 0
        Dim iReadTimeout As Integer = Me.ReadTimeout
        Dim iWriteTimeout As Integer = Me.WriteTimeout

        If Monitor.TryEnter(Me, 2000) Then
            Try
                If Not Me.ChannelHandle = IntPtr.Zero Then

                    returncode = de.lorrezo.BLC.BabyLin.BLC_dmStart(Me.ChannelHandle, Me.BaudRate, 0, 0, 0)
                    ' The report-config result overwrites the start result, so only the second
                    ' call's code is checked below.
                    returncode = de.lorrezo.BLC.BabyLin.BLC_dmReportConfig(Me.ChannelHandle, &HA&, 8)
                Else
                    returncode = -105

                End If
            Finally
                Monitor.Exit(Me)
            End Try
        End If
        ' Read and write timeouts are forced to 20 ms for the wake-up sequence. The finally block
        ' restores them before the final EnterServiceMode.
        Try

            Me.ReadTimeout = 20
            Me.WriteTimeout = 20


            If returncode >= 0 Then ' Switch initially to UART-Mode
                ' PulseNeeded is evaluated only after a non-negative start, and calling it
                ' consumes bFirstPulse. Production mode never sends wake-up pulses.
                If Me.PulseNeeded AndAlso Me.ModeSwitchSetting <> ISharedPortWrapperLIN.enumModeSetting.ProductionMode Then 'Check if UART is used by someone else

                    'No: Abort USCH Session
                    If Monitor.TryEnter(Me, 2000) Then
                        Try


                            If Not Me.ChannelHandle = IntPtr.Zero Then
                                de.lorrezo.BLC.BabyLin.BLC_dmPrepare(Me.ChannelHandle, 1)

                                de.lorrezo.BLC.BabyLin.BLC_dmPulse(Me.ChannelHandle, 1000, 20000)


                                'starting with baudrate 9600 (communication with slave): 
                                'required count of pulses >= default count of pulses * (19200 / actual baudrate)
                                Dim k As Integer = 0
                                ' Runs 21 times, for k from 0 to 20.
                                While k <= 20
                                    de.lorrezo.BLC.BabyLin.BLC_dmPulse(Me.ChannelHandle, 5000, 1)
                                    k += 1
                                End While


                                de.lorrezo.BLC.BabyLin.BLC_dmPrepare(Me.ChannelHandle, 0)

                                'reset parameters bauderate 9600 possible
                                Dim us_before As Date = Date.Now
                                ' Waits 120 ms with 1 ms sleeps before restarting direct mode at
                                ' the current BaudRate.
                                Dim us_now As Date = us_before.AddMilliseconds(120)

                                While us_now > Date.Now
                                    System.Threading.Thread.Sleep(1)
                                End While


                                returncode = de.lorrezo.BLC.BabyLin.BLC_dmStart(Me.ChannelHandle, Me.BaudRate, 0, 0, 0)
                                returncode = de.lorrezo.BLC.BabyLin.BLC_dmReportConfig(Me.ChannelHandle, &HA&, 8)

                            Else
                                returncode = -105

                            End If


                        Finally
                            Monitor.Exit(Me)

                        End Try
                    End If


                    Dim c As Integer = 0
                    ' Sends the service-mode frame eight times, for c from 0 to 7. Each result
                    ' overwrites the previous one.
                    While c <= 7
                        'GetLINBaudRate::Master go DMode GO UART Mode
                        errorreturn = Me.EnterServiceMode
                        c += 1
                    End While
                End If
            End If

            Me.ShowVerboseDebugMessage("StartMonitorMaster -> " & returncode.ToString & " = " & BLC_getErrorString(returncode) & " with BaudRate: " & Me.BaudRate.ToString, 0)
        Finally
            Me.ReadTimeout = iReadTimeout
            Me.WriteTimeout = iWriteTimeout

        End Try

        ' Sent again with the restored timeouts. Its error, if any, is wrapped as StartFailed.
        errorreturn = Me.EnterServiceMode

        Me.ClearBuffers()

        If errorreturn.IsError Then
            Return New SCommunicationError(ECommunicationError.PORTWRAPPER_StartFailed, errorreturn)

        End If


        Return errorreturn
    End Function

    ''' <summary>
    ''' Used for resetting to the default Baudrate of Flash Update  ( after talking to XCP Slave)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ResetBaudRate() As SCommunicationError Implements ISharedPortWrapperLIN.ResetBaudRate
        Const C_TIMEOUT As Integer = 2000
        Dim errorreturn As New SCommunicationError(ECommunicationError.SUCCESS)


        If Monitor.TryEnter(Me, C_TIMEOUT) Then
            Try
                If Not Me.ChannelHandle = IntPtr.Zero Then
                    'Reset for using DMID 0x0A with baudrate 9600
                    Dim returncode As Integer = de.lorrezo.BLC.BabyLin.BLC_dmStop(Me.ChannelHandle)
                    If returncode < 0 Then
                        errorreturn = New SCommunicationError(ECommunicationError.PORTWRAPPER_StopFailed)

                    End If

                    If errorreturn.IsError Then
                        Return errorreturn
                    End If

                    returncode = de.lorrezo.BLC.BabyLin.BLC_dmStart(Me.ChannelHandle, Me.BaudRate, 0, 0, 0)
                    If returncode < 0 Then
                        errorreturn = New SCommunicationError(ECommunicationError.PORTWRAPPER_StopFailed)

                    End If
                    If errorreturn.IsError Then
                        Return errorreturn
                    End If

                    returncode = de.lorrezo.BLC.BabyLin.BLC_dmReportConfig(Me.ChannelHandle, &HA&, 8)
                    If returncode < 0 Then
                        errorreturn = New SCommunicationError(ECommunicationError.PORTWRAPPER_StopFailed)

                    End If


                Else
                    errorreturn = New SCommunicationError(ECommunicationError.PORTWRAPPER_PortAlreadyClosed)
                    Return errorreturn
                End If

            Finally
                Monitor.Exit(Me)
            End Try
        Else
            Return New SCommunicationError(ECommunicationError.PORTWRAPPER_PortAlreadyClosed)
        End If

        Return errorreturn

    End Function

    ''' <summary>
    ''' The result of GiveBackMaster is not checked. Only the direct-mode stop decides the returned
    ''' error.
    ''' </summary>
    Private Function StopLINMaster() As SCommunicationError

        Dim returnError As New SCommunicationError(ECommunicationError.SUCCESS)

        Me.GiveBackMaster()

        returnError = Me.StopUARTMode()

        Return returnError
    End Function

    ''' <summary>
    ''' Sends the service frame with data 0xFF,1 three times through the PID-based Write overload,
    ''' then waits 50 ms. Success is reported regardless of the write results.
    ''' </summary>
    Private Function GiveBackMaster() As SCommunicationError

        Dim command(1) As Byte

        Dim i As Integer = 0
        While i <= 2
            Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, New Byte() {&HFF, 1}, 0, 2)
            i += 1
        End While

        Thread.Sleep(50)


        Return New SCommunicationError(ECommunicationError.SUCCESS)
    End Function

    Private Sub ResetWakeUpTime() Implements ISharedPortWrapperLIN.ResetWakeUpTime
        ' Marks the bus as active now, which holds off the wake-up pulses in
        ' StartLINCommunication.
        dtMasterPulseAvoid = DateTime.Now
    End Sub
#Region "Special Methods"


    ''' <summary>
    ''' True when more than AutoDisconnectBusSystem seconds have passed since the last activity, or
    ''' on the first call after Open. With 5 s and 6 s of silence it is True. Or evaluates both
    ''' sides, and bFirstPulse is cleared every time.
    ''' </summary>
    Private Function PulseNeeded() As Boolean

        Dim bPulseNeeded As Boolean = ((Date.Now - dtMasterPulseAvoid).TotalSeconds > Me.AutoDisconnectBusSystem) Or bFirstPulse

        bFirstPulse = False
        Return bPulseNeeded

    End Function
#End Region

    ''' <summary>
    ''' Reads 64-byte blocks with a 20 ms timeout until a read returns 0 or a negative code, or 2 s
    ''' have passed. It then resets iComCounter under the lock, and skips that reset if the lock is
    ''' not obtained within 2 s.
    ''' </summary>
    Public Sub ClearBuffers() Implements ISharedPortWrapperLIN.ClearBuffers


        ' Starts at 1 only so the loop body runs at least once.
        Dim i As Integer = 1
        Dim tb As Date = Date.Now

        ' The drain loop does not take the instance lock, so it can interleave with a concurrent
        ' read.
        While (i > 0 AndAlso (Date.Now - tb).TotalMilliseconds < 2000)
            Dim bytes(63) As Byte

            If Not Me.ChannelHandle = IntPtr.Zero Then
                i = de.lorrezo.BLC.BabyLin.BLC_dmReadTimeout(Me.ChannelHandle, bytes, 64, 20)
            Else
                i = -105
            End If
        End While

        If i = EReturnCodes.BLC_TIMEOUT Then
            Thread.Sleep(5)
        End If

        If Monitor.TryEnter(Me, 2000) Then
            Try
                iComCounter = 0
            Finally
                Monitor.Exit(Me)
            End Try
        End If
    End Sub
#End Region

#Region "Prepare Master Settings"


    ''' <summary>
    ''' Sends the timeout byte to the device three times with read and write timeouts held at 35 ms.
    ''' The finally block restores them. Values above 255 return ParameterOverFlow, and the first
    ''' failed write returns StopFailed.
    ''' </summary>
    Public Function SetCommunicationTimeout(ByVal iSeconds As Integer) As SCommunicationError Implements ISharedPortWrapperLIN.SetCommunicationTimeout

        Dim returnError As New SCommunicationError(ECommunicationError.SUCCESS)
        Dim iWriteTimeout As Integer = Me.WriteTimeout
        Dim iReadTimeout As Integer = Me.ReadTimeout
        Try
            Me.WriteTimeout = 35
            Me.ReadTimeout = 35
            If iSeconds > 255 Then
                Return New SCommunicationError(ECommunicationError.PORTWRAPPER_ParameterOverFlow)
            End If
            Dim i As Integer = 0

            While i <= 2
                If Me.Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, New Byte() {&HFF, 6, CType(iSeconds, Byte)}, 0, 3) < 0 Then
                    Return New SCommunicationError(ECommunicationError.PORTWRAPPER_StopFailed)
                End If
                i += 1
            End While


        Finally
            Me.WriteTimeout = iWriteTimeout
            Me.ReadTimeout = iReadTimeout

        End Try
        Return returnError
    End Function

#End Region

    Public Function EnterServiceMode() As SCommunicationError Implements ISharedPortWrapperLIN.EnterServiceMode

        ' Ten-byte frame: protected service PID, 0xFF, 2, zero padding and a checksum. The sum
        ' includes the still-zero last byte, so it covers the PID.
        Dim command(9) As Byte
        command(0) = CalcPID(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND(0))
        command(1) = &HFF
        command(2) = &H2
        command(command.Length - 1) = CalcLINCheckSum(command, False)


        ' Sent with the current WriteTimeout as pacing. The raw write code travels inside the
        ' returned error in both cases.
        Dim i As Integer = Write_BLC_DirectModeLIN(command, Me.WriteTimeout)

        If i < 0 Then
            Return New SCommunicationError(ECommunicationError.PORTWRAPPER_StopFailed, i)
        Else
            Return New SCommunicationError(ECommunicationError.SUCCESS, i)
        End If

    End Function

#Region "PID Calc"
    Public Function CheckConnectedAdapter() As Integer

        ' Reports success without querying the adapter.
        Return ECommunicationError.SUCCESS


    End Function

    ''' <summary>
    ''' Carry-wrapping byte sum, returned inverted. For example, 0xF0 + 0x20 = 0x110 wraps to 0x11,
    ''' so the result is 0xEE. With bIgnoreLINBody True the last byte, the checksum position, is
    ''' left out.
    ''' </summary>
    Private Function CalcLINCheckSum(ByVal aPackage As Byte(), ByVal bIgnoreLINBody As Boolean) As Byte
        Dim uByteSum As UInteger = 0
        For i As Integer = 0 To CType(IIf(bIgnoreLINBody, aPackage.Length - 2, aPackage.Length - 1), Integer)
            uByteSum += CUInt(aPackage(i))
            Dim u8bit As Byte
            If uByteSum > &HFF Then
                u8bit = CType((uByteSum And &HF00) >> 8, Byte)
                uByteSum = (uByteSum And &HFF) + u8bit

                If uByteSum = &H100 Then
                    uByteSum = 1
                End If
            End If
        Next

        ' Not on a Byte is a bitwise inversion, giving the complement of the wrapped sum.
        Return Not CByte(uByteSum)

    End Function


    ''' <summary>
    ''' Builds the LIN protected identifier from the low six ID bits. P0 is bit 6 (ID0 xor ID1 xor
    ''' ID2 xor ID4) and P1 is bit 7, the inverse of ID1 xor ID3 xor ID4 xor ID5. For example, 0x3C
    ''' stays 0x3C and 0 becomes 0x80.
    ''' </summary>
    Private Function CalcPID(ByVal iPID As Integer) As Byte

        Dim id0 As Boolean = CType((iPID And &H1) >> 0, Byte) = 1
        Dim id1 As Boolean = CType((iPID And &H2) >> 1, Byte) = 1
        Dim id2 As Boolean = CType((iPID And &H4) >> 2, Byte) = 1
        Dim id3 As Boolean = CType((iPID And &H8) >> 3, Byte) = 1
        Dim id4 As Boolean = CType((iPID And &H10) >> 4, Byte) = 1
        Dim id5 As Boolean = CType((iPID And &H20) >> 5, Byte) = 1

        Dim p0 As Boolean = id0 Xor id1 Xor id2 Xor id4
        Dim p1 As Boolean = Not (id1 Xor id3 Xor id4 Xor id5)

        Dim [sByte] As Byte

        ' Convert.ToInt32 maps True to 1. Each line shifts one bit into its position and ORs it
        ' in.
        [sByte] = CByte([sByte] Or (Math.Abs(System.Convert.ToInt32(p1))) << 7)
        [sByte] = CByte([sByte] Or (Math.Abs(System.Convert.ToInt32(p0))) << 6)
        [sByte] = CByte([sByte] Or (Math.Abs(System.Convert.ToInt32(id5))) << 5)
        [sByte] = CByte([sByte] Or (Math.Abs(System.Convert.ToInt32(id4))) << 4)
        [sByte] = CByte([sByte] Or (Math.Abs(System.Convert.ToInt32(id3))) << 3)
        [sByte] = CByte([sByte] Or (Math.Abs(System.Convert.ToInt32(id2))) << 2)
        [sByte] = CByte([sByte] Or (Math.Abs(System.Convert.ToInt32(id1))) << 1)
        [sByte] = CByte([sByte] Or (Math.Abs(System.Convert.ToInt32(id0))))
        Return [sByte]


    End Function

#End Region

#Region "LIN Slave Mode"

    ''' <summary>
    ''' Takes place: 1.) Connect 2.) Wake up Master 3.) Mode switch
    ''' </summary>
    ''' <remarks></remarks>
    Public Event SlaveReceivePackage As EventHandler(Of LINEventArgs) Implements ISharedPortWrapperLIN.SlaveReceivePackage


    ''' <summary>
    ''' Lock used only by FrameCallBack. It is separate from the instance lock, so incoming frames
    ''' never wait on master traffic.
    ''' </summary>
    Private oSafeStuff As New Object

    ''' <summary>
    ''' Flushes the channel, sets the monitor up and registers FrameCallBack for jumbo frames. Each
    ''' step runs only if the previous code was non-negative. The delegate is kept in a field so it
    ''' stays reachable while registered.
    ''' </summary>
    Private Function StartLINSlaveCommunication() As SCommunicationError Implements ISharedPortWrapperLIN.StartLINSlaveCommunication
        Dim returnError As SCommunicationError
        Dim returnCode As Integer = 0
        returnCode = de.lorrezo.BLC.BabyLin.BLC_flush(Me.ChannelHandle)
        Test_Func2 = New de.lorrezo.BLC.BabyLin.CallBackJumboFrameDelegate(AddressOf Me.FrameCallBack)
        If returnCode >= 0 Then
            returnCode = WriteMonitorAPI(C_MONITOR_INIT, "0")
        End If
        If returnCode >= 0 Then
            returnCode = WriteMonitorAPI(C_MONITOR_TYPE, "2")
        End If
        If returnCode >= 0 Then
            returnCode = de.lorrezo.BLC.BabyLin.BLC_registerJumboFrameCallback(Me.ChannelHandle, Test_Func2)
        End If


        If returnCode >= 0 Then
            returnError = New SCommunicationError(ECommunicationError.SUCCESS)

        Else
            returnError = New SCommunicationError(ECommunicationError.PORTWRAPPER_WriteFailed)
        End If

        Return returnError
    End Function

    ''' <summary>
    ''' Unregisters the callback and sends the monitor off and reset commands. The result reflects
    ''' only the monitor-off command.
    ''' </summary>
    Private Function StopLINSlaveCommunication() As SCommunicationError Implements ISharedPortWrapperLIN.StopLINSlaveCommunication
        Dim returnError As SCommunicationError
        Dim returnCode As Integer = 0
        de.lorrezo.BLC.BabyLin.BLC_registerJumboFrameCallback(Me.ChannelHandle, Nothing)

        returnCode = WriteMonitorAPI(C_MONITOR_OFF, "0xff")
        WriteMonitorAPI(C_MONITOR_RESET)

        If returnCode >= 0 Then
            returnError = New SCommunicationError(ECommunicationError.SUCCESS)

        Else
            returnError = New SCommunicationError(ECommunicationError.PORTWRAPPER_WriteFailed)
        End If

        Return returnError
    End Function

    ''' <summary>
    ''' Send Package Data
    ''' </summary>
    ''' <param name="aPID"></param>
    ''' <param name="aData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddSendPackageToDevice(ByVal aPID As Byte, ByVal aData() As Byte) As SCommunicationError Implements ISharedPortWrapperLIN.AddSendPackageToDevice
        ' Always reports success. The monitor command's return code is not checked.
        Me.AddSendPackageToDeviceIntern(aPID, aData)

        Return New SCommunicationError(ECommunicationError.SUCCESS)
    End Function

    ''' <summary>
    ''' Sends a "mon_set" command with the PID and the data padded to eight bytes. Data {1,2}
    ''' becomes "0x01 0x02 0x00 0x00 0x00 0x00 0x00 0x00". Empty data gives eight zeros, and more
    ''' than eight bytes are sent unpadded.
    ''' </summary>
    Private Sub AddSendPackageToDeviceIntern(ByVal aPID As Byte, ByVal aData() As Byte)

        Dim sData As String = ""
        Dim sPID As String = "0x" & aPID.ToString("X2")
        For Each element In aData
            sData += "0x" & element.ToString("x2") & " "
        Next
        ' Logged before padding. The text shows the data bytes, not the PID.
        Me.ShowVerboseDebugMessage("Send LIN to PID: " & sData, 2)
        For i As Integer = 0 To 7 - aData.Length
            sData += "0x00 "

        Next

        ' Drops the trailing space left by the last appended byte, so the command ends in a hex
        ' value.
        sData = sData.Remove(sData.Length - 1, 1) 'Remove last whitespace

        Me.WriteMonitorAPI(C_MONITOR_SET, sPID, sData)

    End Sub


    ''' <summary>
    ''' - prepared Struct was send once only
    ''' - no Answer from the Slave
    ''' - PID triggers just one time and than it's forgotten
    ''' </summary>
    ''' <param name="aPID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveSendPackageToDevice(ByVal aPID As Byte) As SCommunicationError Implements ISharedPortWrapperLIN.RemoveSendPackageToDevice
        ' A failed monitor command is reported as an already closed port.
        Dim sPID As String = "0x" & aPID.ToString("X2")
        Me.ShowVerboseDebugMessage("Remove LIN to PID: " & sPID, 2)

        If WriteMonitorAPI(C_MONITOR_UNSET, sPID) < 0 Then
            Return New SCommunicationError(ECommunicationError.PORTWRAPPER_PortAlreadyClosed)
        Else
            Return New SCommunicationError(ECommunicationError.SUCCESS)
        End If
    End Function

    ''' <summary>
    ''' Remembers the receive filters so WakeUpMaster can switch them on again after it
    ''' re-initializes the monitor.
    ''' </summary>
    Private liFilterList As New List(Of Byte)
    Public Function SetFilter(ByVal aReceiveAdress As Byte) As SCommunicationError Implements ISharedPortWrapperLIN.SetFilter
        Dim sAdress As String = "0x" & aReceiveAdress.ToString("X2")
        ' A duplicate address is not stored twice, but the monitor command is still sent.
        If Not liFilterList.Contains(aReceiveAdress) Then
            liFilterList.Add(aReceiveAdress)
        End If

        If WriteMonitorAPI(C_MONITOR_ON, sAdress, "1") >= 0 Then ' Some weird bug with value "0"
            Return New SCommunicationError(ECommunicationError.SUCCESS)
        Else
            Return New SCommunicationError(ECommunicationError.PORTWRAPPER_WriteFailed)
        End If
    End Function

    Public Function ClearFilter(ByVal aReceiveAdress As Byte) As SCommunicationError Implements ISharedPortWrapperLIN.ClearFilter
        Dim sAdress As String = "0x" & aReceiveAdress.ToString("X2")
        ' The stored address is removed before the monitor-off command, even when that command
        ' fails.
        If liFilterList.Contains(aReceiveAdress) Then
            liFilterList.Remove(aReceiveAdress)
        End If

        If WriteMonitorAPI(C_MONITOR_OFF, sAdress) >= 0 Then
            Return New SCommunicationError(ECommunicationError.SUCCESS)
        Else
            Return New SCommunicationError(ECommunicationError.PORTWRAPPER_WriteFailed)
        End If

    End Function

    ''' <summary>
    ''' Re-initializes the monitor around one transmit, re-registers the stored callback delegate
    ''' and replays every remembered filter. Only the callback registration's result is checked. It
    ''' relies on StartLINSlaveCommunication having created that delegate.
    ''' </summary>
    Public Function WakeUpMaster() As SCommunicationError Implements ISharedPortWrapperLIN.WakeUpMaster
        de.lorrezo.BLC.BabyLin.BLC_registerJumboFrameCallback(Me.ChannelHandle, Nothing)
        WriteMonitorAPI(C_MONITOR_INIT, "19000", "1")
        WriteMonitorAPI(C_MONITOR_TYPE, "2")
        WriteMonitorAPI(C_MONITOR_SEND, "0x08")
        WriteMonitorAPI(C_MONITOR_INIT, "0")
        WriteMonitorAPI(C_MONITOR_TYPE, "2")

        If de.lorrezo.BLC.BabyLin.BLC_registerJumboFrameCallback(Me.ChannelHandle, Test_Func2) < 0 Then
            Return New SCommunicationError(ECommunicationError.PORTWRAPPER_WriteFailed)
        End If

        For Each aRec In liFilterList
            Dim sAdress As String = "0x" & aRec.ToString("X2")
            WriteMonitorAPI(C_MONITOR_ON, sAdress, "1")

        Next
        Return New SCommunicationError(ECommunicationError.SUCCESS)
    End Function

    ''' <summary>
    ''' Joins the command, its non-empty options and a semicolon. ("mon_on", "0x10", "1") becomes
    ''' "mon_on 0x10 1;". It sleeps 5 ms after each send and returns the library code.
    ''' </summary>
    Private Function WriteMonitorAPI(ByVal sCMD As String, Optional ByVal sOption As String = "", Optional ByVal sAdditionalInfo As String = "") As Integer
        Dim returnCode As Integer = 0
        Dim sWriteCMD As String = sCMD & CStr(IIf(sOption.Equals(String.Empty), "", " " & sOption)) & CStr(IIf(sAdditionalInfo.Equals(String.Empty), "", " " & sAdditionalInfo)) & ";"
        returnCode = de.lorrezo.BLC.BabyLin.BLC_sendCommand(Me.ChannelHandle, sWriteCMD)

        Thread.Sleep(5)
        If returnCode < 0 Then
            Me.ShowVerboseDebugMessage("SendCommandBLC command failed: " & sWriteCMD & ":  " & BLC_getErrorString(returnCode), -1)
        Else
            Me.ShowVerboseDebugMessage("SendCommandBLC command done: " & sWriteCMD, -1)
        End If

        Return returnCode
    End Function

    ''' <summary>
    ''' Holds the delegate registered with the library, so the same delegate can be registered again
    ''' in WakeUpMaster.
    ''' </summary>
    Dim Test_Func2 As de.lorrezo.BLC.BabyLin.CallBackJumboFrameDelegate = Nothing

    'define, mark LIN Frames as valid, evaluate them in an event class
    Private Sub FrameCallBack(ByVal handle As IntPtr, ByVal frame As de.lorrezo.BLC.BabyLin.BLC_jumboframe_t)
        Dim bLockTaken As Boolean = False

        Try
            bLockTaken = System.Threading.Monitor.TryEnter(oSafeStuff)
            If (bLockTaken) Then


                ' Frames without data are skipped, and so are frames with the error flag (1) set.
                If frame.lenOfData < 1 OrElse (frame.frameFlags And &H1) <> 0 Then
                    Return
                End If


                ' Sized from lenOfData so the event gets exactly the received bytes, not the whole
                ' frame array.
                Dim b(CInt(frame.lenOfData) - 1) As Byte


                Array.Copy(frame.frameData, 0, b, 0, frame.lenOfData)

                If Not (SlaveReceivePackageEvent Is Nothing) Then
                    RaiseEvent SlaveReceivePackage(Me, New LINEventArgs(CByte(frame.frameId), Date.Now, b))

                End If

            End If
        Catch ex As Exception
        Finally
            If bLockTaken Then
                System.Threading.Monitor.Exit(oSafeStuff)
            End If
        End Try
    End Sub

    Public Function Identify() As Integer Implements IPortWrapper.Identify
        ' Always 0; the adapter is not queried.
        Return 0
    End Function
#End Region

#End Region

#Region "Nested types"

    ''' <summary>
    ''' Compared with the type field of the channel information when searching for LIN channels.
    ''' </summary>
    Public Enum EChannelType As Integer
        LIN = 0
        CAN_LOW = 1
        CAN_HIGH = 2
        DEVICE = 99
    End Enum

    Public Enum EPortInfoPortType As Integer
        USBSerial = 0
        Network = 1
        USB = 2
    End Enum

    ''' <summary>
    ''' Library return codes. The reads and ClearBuffers compare against BLC_TIMEOUT and
    ''' BLC_HANDLE_INVALID. The class's own codes -10, -99, -105 and -666 lie outside this range.
    ''' </summary>
    Public Enum EReturnCodes As Integer
        BLC_OK = 0
        BLC_PC_SIDE_ERRORS = -100000
        BLC_RESOURCE_ERROR = -100001
        BLC_HANDLE_INVALID = -100002
        BLC_NO_CONNECTION = -100003
        BLC_SERIAL_PORT_ERROR = -100004
        BLC_CMD_SYNTAX_ERROR = -100005
        BLC_NO_ANSWER = -100006
        BLC_FILE_ERROR = -100007
        BLC_WRONG_PARAMETER = -100008
        BLC_NO_DATA = -100009
        BLC_NO_SDF = -100010
        BLC_DP_MSG_ERROR = -100011
        BLC_SIGNAL_NOT_EXISTENT = -100012
        BLC_SIGNAL_IS_SCALAR = -100013
        BLC_SIGNAL_IS_ARRAY = -100014
        BLC_SDF_INSUFFICIENT_FIRMWARE = -100015
        BLC_ENCODING_NOT_EXISTENT = -100016
        BLC_BUFFER_TOO_SMALL = -100017
        BLC_NO_ANSWER_DATA = -100018
        BLC_ANSWER_DATA_NOT_EXISTENT = -100019
        BLC_NO_CHANNELS_AVAILABLE = -100020
        BLC_UNKNOWN_COMMAND = -100021
        BLC_TIMEOUT = -100022
        BLC_SDF_INCOMPATIBLE = -100023
        BLC_DOWNLOAD_IN_PROGRESS = -100026
        SDF_OK = 0
        SDF_HANDLE_INVALID = -100024
        SDF_IN_USE = -100025
    End Enum

    <Flags()> _
    Private Enum enumBabyLINBusFlags As Integer
        Valid_CS_V1 = 1
        Valid_CS_V2 = 2
        Incomplet_Frame = 4
        ErrorFrame = 8
        SlaveResponse = 16
        Event_Frame = 32
    End Enum

    Private Enum enumBabyLINErrorType As Integer
        ID = 1
        DATA = 2
        FRAMING = 3
        CHECKSUM = 4
        DATA_TIMEOUT = 5
        SEQ = 6
        MACRO = 8
        BUSBUSY = 9
        BUSOFF = 10
        BUSSPEED_DIFFERS = 11
        KWP_ERROR = 12
        APPLICATION = 13
        RESP_LOST = 14
        CAN_NOERR = 15
        CAN = 16
        DLL_ERROR = 65535
    End Enum

    <Flags()> _
    Private Enum enumBabyLINFrameFlags As Integer
        ''' <summary>
        ''' FrameHasError is the bit FrameCallBack tests to drop faulty frames.
        ''' </summary>
        FrameHasError = 1
        FramIsEcho = 2
        TimeBaseInms = 4
    End Enum

#End Region

End Class


End Namespace
