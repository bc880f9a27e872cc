Imports de.lorrezo.BLC.BabyLin

Namespace Garrovik.Communication
''' <summary>
''' Serial-port style wrapper over a BabyLIN LIN channel in direct mode, so code written against
''' IPortWrapper can use a LIN adapter.
''' </summary>
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> Public Class BabyLINII_DirectMode_PortWrapper
    Implements IPortWrapper

    Public Const C_LIN_PORTNAME As String = "LIN"
    ''' <summary>
    ''' Unit is microseconds.
    ''' </summary>
    Public Const C_LOWTIME_us As UInt32 = 50000UI
    Public Const C_PADDINGTIME_us As UInt32 = 100UI
    Private bIsOpen As Boolean = False
    Private sPortName As String = "N/A"
    ''' <summary>
    ''' Default channel. Open replaces it with the LIN channel it finds.
    ''' </summary>
    Private iLINchannel As Integer = 1

    Public Enum EPortInfoPortType
        USBSerial = 0
        Network = 1
        USB = 2
    End Enum

    Public Enum EChannelType
        LIN = 0
        CAN_LOW = 1
        CAN_HIGH = 2
        DEVICE = 99
    End Enum

    Public Enum EReturnCodes
        BLC_OK = 0  'Return value of all functions if no error occurred. TRUE, too.

        BLC_PC_SIDE_ERRORS = -100000
        BLC_RESOURCE_ERROR = -100001    'Out of memory, Handle count exceeded
        BLC_HANDLE_INVALID = -100002    'Given handle not valid  
        BLC_NO_CONNECTION = -100003     'Port cannot be opened
        BLC_SERIAL_PORT_ERROR = -100004 'Serial I/O error
        BLC_CMD_SYNTAX_ERROR = -100005  'Command syntax error (when generating command) 
        BLC_NO_ANSWER = -100006         'No answer (positive or negative) received from the device
        BLC_FILE_ERROR = -100007        'Problems with file operations
        BLC_WRONG_PARAMETER = -100008   'Function call with wrong parameters, e.g. illegal parameter value
        BLC_NO_DATA = -100009           'retrieved packet contained no data
        BLC_NO_SDF = -100010            'No or wrong SDF selected
        BLC_DP_MSG_ERROR = -100011      'no such DP message
        BLC_SIGNAL_NOT_EXISTENT = -100012   'no such signal
        BLC_SIGNAL_IS_SCALAR = -100013  'Application call error
        BLC_SIGNAL_IS_ARRAY = -100014   'Application call error
        BLC_SDF_INSUFFICIENT_FIRMWARE = -100015 'The commands selected with BLC_sdf...() are not supported by the selected SDF because the firmware is too old
        BLC_ENCODING_NOT_EXISTENT = -100016 'The function BLC_getECU() does not find a matching ECU for the given encoding parameter
        BLC_BUFFER_TOO_SMALL = -100017  'The given buffer size is not big enough for the data that is to be returned
        BLC_NO_ANSWER_DATA = -100018    'The command was executed without error but no data could have been returned (e.g. BLC_SDFReadObj() was used to retrieve the answer data from a command that has failed)
        BLC_ANSWER_DATA_NOT_EXISTENT = -100019  'The command has finished without error but the requested answer data does not exist (e.g. BLC_sdfReadObj() was used to retrieve a non-existing object out of the returned data)
        BLC_NO_CHANNELS_AVAILABLE = -100020  'This port does not have a channel with the requested protocol or bus type
        BLC_UNKNOWN_COMMAND = -100021        'This command is not implemented in/supported by the selected firmware   
        BLC_TIMEOUT = -100022                'A timeout occured
        BLC_SDF_INCOMPATIBLE = -100023       'The given SDF cannot be loaded into the BabyLIN because the firmare is too old

        BLC_DOWNLOAD_IN_PROGRESS = -100026    'The command was not finished successfully because another serial download is in progress at the moment. This usually means that the device was flashed by another application.   


        SDF_OK = 0
        SDF_HANDLE_INVALID = -100024    'the given SDF handle is invalid
        SDF_IN_USE = -100025            'the given SDF handle is used by an instance of LINDev, CAN-API, etc.
    End Enum

    ''' <summary>
    ''' Fills the shared port list so the PortName setter can check names right away.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        GetBabyLINPortsDisplayable()
    End Sub

    Public ReadOnly Property PortType As IPortWrapper.EPortType Implements IPortWrapper.PortType
        Get
            Return IPortWrapper.EPortType.BABYLIN_II_DIRECTMODE_WRAPPER
        End Get
    End Property


    Public ReadOnly Property GetBabyLINVersion As System.Version
        Get
            Dim major As Integer = 0
            Dim minor As Integer = 0
            Dim subminor As Integer = 0
            Dim patch As Integer = 0

            ' The API fills the four version parts by reference.
            BLC_getExtendedVersion(major, minor, subminor, patch)
            Console.WriteLine("BabyLIN version: {0}.{1}.{2}.{3}", major, minor, subminor, patch)
            Return New System.Version(major, minor, subminor, patch)
        End Get
    End Property

    Public ReadOnly Property GetAPIWrapperVersion As String
        Get
            Dim strWrapper As String = GetWrapperVersion()
            Console.WriteLine("BabyLIN .net Wrapper version: {0}", strWrapper)
            Return strWrapper
        End Get
    End Property

    Public ReadOnly Property GetAPIVersion As String
        Get
            Dim strAPI As String = BLC_getVersionString()
            Console.WriteLine("BabyLIN API DLL version: {0}", strAPI)
            Return strAPI
        End Get
    End Property

    Public Property LowTime As UInt32 = C_LOWTIME_us

    Public Property PaddingTime As UInt32 = C_PADDINGTIME_us

    Public Property PortName() As String Implements IPortWrapper.PortName
        Get
            Return sPortName
        End Get
        Set(ByVal Value As String)
            ' The list is rebuilt only for a name already known, then checked again, because a
            ' rebuild can drop a device that is gone. An unknown name leaves the current port name
            ' unchanged.
            If Not BabyLINPorts Is Nothing AndAlso BabyLINPorts.ContainsKey(Value) Then
                GetBabyLINPortsDisplayable()
            End If
            If Not BabyLINPorts Is Nothing AndAlso BabyLINPorts.ContainsKey(Value) Then
                sPortName = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Nothing when PortName is not in the current port list.
    ''' </summary>
    Private ReadOnly Property BabyLINPort As BLC_portInfo_t
        Get
            If Not BabyLINPorts Is Nothing AndAlso BabyLINPorts.ContainsKey(PortName) Then
                Return BabyLINPorts.Item(PortName)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Private ReadOnly Property BabyLINPortNr As Integer
        Get
            Return BabyLINPort.portNr
        End Get
    End Property

    ''' <summary>
    ''' Shared by all instances. Every call to GetBabyLINPortsDisplayable replaces it, so a refresh
    ''' from one instance changes what the others see.
    ''' </summary>
    Private Shared _BabyLINPorts As New Dictionary(Of String, BLC_portInfo_t)
    Private Shared Property BabyLINPorts() As Dictionary(Of String, BLC_portInfo_t)
        Get
            Return _BabyLINPorts
        End Get
        Set(ByVal value As Dictionary(Of String, BLC_portInfo_t))
            _BabyLINPorts = value
        End Set
    End Property

    Public Property ChannelNumber() As Integer
        Get
            Return iLINchannel
        End Get
        Private Set(value As Integer)
            iLINchannel = value
        End Set
    End Property

    Public ReadOnly Property IsOpen As Boolean Implements IPortWrapper.IsOpen
        Get
            Return bIsOpen
        End Get
    End Property

    Public Property BaudRate As Integer = 19200 Implements IPortWrapper.BaudRate

    ''' <summary>
    ''' Of the serial settings below, only Encoding and ReadTimeout are used by this class. The rest
    ''' are stored to satisfy IPortWrapper.
    ''' </summary>
    Public Property DataBits As Integer = 0 Implements IPortWrapper.DataBits

    Public Property Parity As SerialPortWrapper.EParity = SerialPortWrapper.EParity.None Implements IPortWrapper.Parity

    Public Property StopBits As SerialPortWrapper.EStopBits = SerialPortWrapper.EStopBits.None Implements IPortWrapper.StopBits

    Public Property DtrEnable As Boolean = False Implements IPortWrapper.DtrEnable

    Public Property ParityReplace As Byte = 0 Implements IPortWrapper.ParityReplace

    Public Property Encoding As System.Text.Encoding = System.Text.Encoding.ASCII Implements IPortWrapper.Encoding

    Public Property ReadBufferSize As Integer = 0 Implements IPortWrapper.ReadBufferSize

    Public Property WriteBufferSize As Integer = 0 Implements IPortWrapper.WriteBufferSize

    Public Property ReadTimeout As Integer = 0 Implements IPortWrapper.ReadTimeout

    Public Property WriteTimeout As Integer = 0 Implements IPortWrapper.WriteTimeout

    ''' <summary>
    ''' Always 0; data is only available through a blocking read.
    ''' </summary>
    Public ReadOnly Property BytesToRead As Integer Implements IPortWrapper.BytesToRead
        Get
            Return 0
        End Get
    End Property

    Public Shared Function GetBabyLINPortsDisplayable() As List(Of String)
        Dim ports As BLC_portInfo_t() = GetBabyLINPorts()
        Dim result As New List(Of String)
        BabyLINPorts = New Dictionary(Of String, BLC_portInfo_t)
        For Each portInfo As BLC_portInfo_t In ports
            ' Entries with an empty name or device are skipped. When two devices give the same
            ' display name, only the first is kept.
            If Not portInfo.name.Equals("") AndAlso Not portInfo.device.Equals("") Then
                ' Display names have the form "LIN (<device>)" and are the keys PortName accepts.
                Dim sName As String = C_LIN_PORTNAME & " (" & portInfo.device & ")"
                If Not BabyLINPorts.ContainsKey(sName) Then
                    BabyLINPorts.Add(sName, portInfo)
                    result.Add(sName)
                End If
            End If
        Next
        Return result
    End Function

    Protected Friend Shared Function GetBabyLINPorts() As de.lorrezo.BLC.BabyLin.BLC_portInfo_t()
        Dim max As Integer = 10
        ' VB arrays take the upper bound, so this holds max + 1 = 11 entries.
        Dim portInfos(max) As BLC_portInfo_t
        Dim ret As Integer = BLC_getBabyLinPorts(portInfos, max)
        ' A result below 1 (no ports, or a negative error code) gives an empty array, so callers
        ' can loop without checking the return value.
        If Not portInfos Is Nothing AndAlso ret < 1 Then
            Return New BLC_portInfo_t(-1) {}
        Else
            Return portInfos
        End If
    End Function

    Public Function GetAvailablePorts() As String() Implements IPortWrapper.GetAvailablePorts
        Return GetBabyLINPortsDisplayable().ToArray
    End Function

    Public Function GetPortNames() As String() Implements IPortWrapper.GetPortNames
        Return GetBabyLINPortsDisplayable().ToArray
    End Function

    ''' <summary>
    ''' Returns the index of the last LIN channel found, or -1 if there is none. On return
    ''' channelInfo holds the last channel queried, which need not be the LIN one.
    ''' </summary>
    Private Function FindLINChannel(ByRef channelInfo As BLC_channelInfo_t) As Integer
        Dim retChannel As Integer = -1

        Dim channelCnt As Integer = GetChannelCount()
        channelInfo = Nothing

        For channel As Integer = 0 To channelCnt - 1
            GetChannelInfo(channel, channelInfo)
            If channelInfo.type = EChannelType.LIN Then
                retChannel = channel
            End If
        Next
        Return retChannel
    End Function

    Public Sub Open() Implements IPortWrapper.Open
        Try
            If BabyLINPortNr >= 0 Then
                Dim hPort As IntPtr = de.lorrezo.BLC.BabyLin.BLC_open(BabyLINPortNr)

                'Select LIN channel
                If hPort <> IntPtr.Zero Then
                    PortHandle = hPort
                    Dim availChannels As Integer = GetChannelCount()
                    Dim channelInfo As BLC_channelInfo_t = Nothing
                    Dim linChannel As Integer = FindLINChannel(channelInfo)
                    ' Only an index of 0 or above is taken; otherwise ChannelNumber keeps its previous
                    ' value.
                    If linChannel >= 0 Then
                        ChannelNumber = linChannel
                        Dim hChannel As IntPtr = GetChannelHandle(ChannelNumber)
                        ChannelHandle = hChannel
                        Dim recBuffer() As Byte = New Byte(1024) {}
                        Dim ret As Integer = Nothing
                        'Set low time
                        de.lorrezo.BLC.BabyLin.BLC_dmStart(ChannelHandle, 9600, 0, 0, 0)
                        Do
                            ' The line is held low for C_LOWTIME_us (50000 µs = 50 ms), then
                            ' C_PADDINGTIME_us (100 µs) passes before the init byte is written.
                            ' Open passes the constants, not the LowTime and PaddingTime
                            ' properties.
                            de.lorrezo.BLC.BabyLin.BLC_dmPulse(ChannelHandle, C_LOWTIME_us, C_PADDINGTIME_us)
                            Dim initByte() As Byte = {&H80}
                            de.lorrezo.BLC.BabyLin.BLC_dmWrite(ChannelHandle, initByte, 1)
                            recBuffer = New Byte(1024) {}
                            ' A negative ReadTimeout is sent as 0 because the API takes an
                            ' unsigned timeout.
                            ret = BLC_dmReadTimeout(ChannelHandle, recBuffer, recBuffer.Length, CUInt(IIf(ReadTimeout >= 0, ReadTimeout, 0)))
                            If ret < 0 Then 'This means no data was read
                                Threading.Thread.Sleep(5) 'Sleep 5ms for translation into BabyLIN config mode
                            End If
                        Loop While ret < 0
                    End If
                    bIsOpen = linChannel >= 0
                Else
                    bIsOpen = False
                End If
            Else
                bIsOpen = False
            End If
        Catch ex As Exception
            bIsOpen = False
        Finally
        End Try
        ' Any path that leaves the port not open closes and drops the port handle, so later channel
        ' calls do not use a stale handle.
        If Not bIsOpen Then
            If PortHandle <> IntPtr.Zero Then
                BLC_close(PortHandle)
            End If
            PortHandle = IntPtr.Zero
        End If
    End Sub

    Public Function GetChannelCount() As Integer
        Return BLC_getChannelCount(PortHandle)
    End Function

    Private Function GetChannelInfo(channel As Integer, ByRef channelInfo As BLC_channelInfo_t) As Integer
        Dim hChannel As IntPtr = GetChannelHandle(channel)
        channelInfo = Nothing
        Return BLC_getChannelInfo(hChannel, channelInfo)
    End Function

    Private Function GetChannelHandle(channel As Integer) As IntPtr
        Return BLC_getChannelHandle(PortHandle, channel)
    End Function

    Private Property PortHandle As IntPtr = IntPtr.Zero

    Private Property ChannelHandle As IntPtr = IntPtr.Zero

    Public Sub Close() Implements IPortWrapper.Close
        Try
            ' Errors from BLC_dmStop are swallowed so that the port is still closed.
            Try
                If ChannelHandle <> IntPtr.Zero Then
                    BLC_dmStop(ChannelHandle)
                End If
            Catch ex As Exception
            Finally
            End Try
            If PortHandle <> IntPtr.Zero Then
                BLC_close(PortHandle)
            End If
        Catch ex As Exception
        Finally
            ' Cleared in Finally, so later reads and writes see no channel even if closing threw.
            ChannelHandle = IntPtr.Zero
            PortHandle = IntPtr.Zero
        End Try
        bIsOpen = False
    End Sub

    ''' <summary>
    ''' No-op; this class keeps no buffer of its own.
    ''' </summary>
    Public Sub DiscardInBuffer() Implements IPortWrapper.DiscardInBuffer
    End Sub

    Public Sub DiscardOutBuffer() Implements IPortWrapper.DiscardOutBuffer
    End Sub
#Region "Reading"

    ''' <summary>
    ''' Returns the byte count or error code from the API, not a char count. The whole decoded
    ''' buffer is copied, capped at count chars.
    ''' </summary>
    Public Function Read(ByRef buffer() As Char, offset As Integer, count As Integer) As Integer Implements IPortWrapper.Read
        Dim recBuffer(count - 1) As Byte
        Dim retVal As Integer = Read(recBuffer, 0, count)

        If retVal >= 0 Then
            Dim newChars() As Char = Encoding.GetChars(recBuffer)
            Array.Copy(newChars, 0, buffer, offset, CInt(IIf(newChars.Length >= count, count, newChars.Length)))
        End If

        Return retVal
    End Function

    Public Function Read(ByRef buffer() As Byte, offset As Integer, count As Integer) As Integer Implements IPortWrapper.Read
        Dim recBuffer() As Byte = New Byte(count - 1) {}
        Dim ret As Integer = BLC_dmReadTimeout(ChannelHandle, recBuffer, CUInt(recBuffer.Length), CUInt(IIf(ReadTimeout >= 0, ReadTimeout, 0)))
        ' A negative result is an API error code, and the caller's buffer is left untouched.
        If ret >= 0 Then
            Array.Copy(recBuffer, 0, buffer, offset, CInt(IIf(recBuffer.Length >= count, count, recBuffer.Length)))
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Uses BLC_dmRead, which takes no timeout, so ReadTimeout has no effect here.
    ''' </summary>
    Public Function ReadWithoutTimeout(ByRef buffer() As Byte, offset As Integer, count As Integer) As Integer
        Dim recBuffer() As Byte = New Byte(count - 1) {}
        Dim ret As Integer = BLC_dmRead(ChannelHandle, recBuffer, CUInt(recBuffer.Length))
        If ret >= 0 Then
            Array.Copy(recBuffer, 0, buffer, offset, CInt(IIf(recBuffer.Length >= count, count, recBuffer.Length)))
        End If
        Return ret
    End Function
    Public Function ReadWithoutTimeout(ByRef buffer() As Char, offset As Integer, count As Integer) As Integer
        Dim recBuffer(count - 1) As Byte
        Dim retVal As Integer = ReadWithoutTimeout(recBuffer, 0, count)

        If retVal >= 0 Then
            Dim newChars() As Char = Encoding.GetChars(recBuffer)
            Array.Copy(newChars, 0, buffer, offset, CInt(IIf(newChars.Length >= count, count, newChars.Length)))
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Returns 0 when nothing was read, so a received 0 byte cannot be told apart from no data.
    ''' </summary>
    Public Function ReadByte() As Byte Implements IPortWrapper.ReadByte
        Dim buffer(0) As Byte
        Dim retVal As Integer = Read(buffer, 0, 1)

        If retVal >= 1 Then
            Return buffer(0)
        Else
            Return Nothing
        End If

    End Function
#End Region

#Region "Writing"

    ''' <summary>
    ''' The slice is copied to a new array because the API always sends from index 0.
    ''' </summary>
    Public Sub Write(buffer() As Byte, offset As Integer, count As Integer) Implements IPortWrapper.Write
        Dim sendBuffer(count - 1) As Byte
        Array.Copy(buffer, offset, sendBuffer, 0, count)
        BLC_dmWrite(ChannelHandle, sendBuffer, CUInt(count))
    End Sub

    ''' <summary>
    ''' Offset and count index the encoded bytes, not the chars. They line up with char positions
    ''' only for single-byte encodings such as the default ASCII.
    ''' </summary>
    Public Sub Write(buffer() As Char, offset As Integer, count As Integer) Implements IPortWrapper.Write
        Write(Encoding.GetBytes(buffer), offset, count)
    End Sub

#End Region


End Class
End Namespace
