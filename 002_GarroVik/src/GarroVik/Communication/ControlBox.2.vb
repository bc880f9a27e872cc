Namespace Garrovik.Communication
''' <summary>
''' Describes one control box
''' CAUTION: For internal use only. For external usage of the communication library, use IControlbox instead
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class ControlBox
    Implements IControlBox


    Private oCBType As EnumDevice = EnumDevice.None
    Private oDeviceClass As EnumDeviceClass = EnumDeviceClass.None
    Private strCBName As String = "None"

    Private bRaiseDoEvents As Boolean = False               'Parameter to raise DoEvents() or not

    '------------------------------------------------------------------------------
    '                             constants
    '------------------------------------------------------------------------------

    ''' <summary>
    ''' minimum amount of time [ms] before ReconnectAfterFlashing() will start trying to reconnect
    ''' </summary>
    Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN As Integer = 2000
    ''' <summary>
    ''' maximum amount of time [ms] how long ReconnectAfterFlashing() will try to connect
    ''' </summary>
    Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX As Integer = 6000


    ''' <summary>
    ''' structure of the error packet from SUCCESS_MESSAGE, BOD_ERROR_MESSAGE, ERROR_ANSWER_MESSAGE, INIT_ERROR_MESSAGE, INVALID_PACKET or UNKNOWN PacketType
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> Public Structure SErrorPacket
        ''' <summary>
        ''' Class of device i.e. GarroVik or CBX
        ''' </summary>
        Public DeviceClass As EnumDeviceClass
        ''' <summary>
        ''' packettype i.e. DATA_PACKET
        ''' </summary>
        Public PacketType As EnumPacketType
        ''' <summary>
        ''' enum error
        ''' </summary>
        Public ErrorCode As System.Enum
        ''' <summary>
        ''' error code number byte
        ''' </summary>
        Public ErrorCodeDataPacket As Byte()
        ''' <summary>
        ''' Full data packet
        ''' </summary>
        Public RawDataPacket As Byte()
        Public DateTimeString As String
        ''' <summary>
        ''' Stringyfied errorpacket
        ''' </summary>
        ''' <returns>packettype: error code data: raw data packet data</returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            ' A default SErrorPacket has no ErrorCode and no RawDataPacket, and calling ToString
            ' on those throws. That case and any other failure return an empty string, not an
            ' exception.
            Try
                Return "ErrorPacket: " & PacketType.ToString & ": " & ErrorCode.ToString & " Data: " & BitConverter.ToString(RawDataPacket)
            Catch ex As Exception
                Return ""
            End Try
        End Function
    End Structure

    ''' <summary>
    ''' overflow class
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> Public Enum EnumPacketType
        ''' <summary>
        ''' UNKNOWN is value 0, so the PacketType of a default SErrorPacket reads as UNKNOWN.
        ''' </summary>
        UNKNOWN                               'overflow UNKNOWN
        INVALID_PACKET                        'overflow INVALID_PACKET

        SUCCESS_MESSAGE
        ERROR_MESSAGE
        DATA_PACKET                           'overflow DATA_PACKET
    End Enum

    ''' <summary>
    ''' Errorinfo. Only valid when return value of a communication command is negative.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Property ErrorPacketInfo() As SErrorPacket
        Get
            ' This returns the default SErrorPacket until a subclass sets it. It is only
            ' meaningful right after a command has returned a negative value.
            Return oErrorPacketInfo
        End Get
        Protected Set(ByVal value As SErrorPacket)
            oErrorPacketInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Only subclasses can set this, through the protected setter.
    ''' </summary>
    Private oErrorPacketInfo As SErrorPacket


    '------------------------------------------------------------------------------
    '                            constructor
    '------------------------------------------------------------------------------
    Public Sub New()
        ControlboxVersionInfo = New IControlbox.StructVersionInfo(True)
    End Sub

    ''' <summary>
    ''' These three fields are private and have no setter, so type, class and name are fixed for the
    ''' life of the instance. The parameterless constructor leaves them as None, None and "None".
    ''' </summary>
    Protected Sub New(ByVal oDeviceClass As EnumDeviceClass, ByVal oCBType As EnumDevice, ByVal sCBName As String)
        ControlboxVersionInfo = New IControlbox.StructVersionInfo(True)
        Me.oDeviceClass = oDeviceClass
        Me.oCBType = oCBType
        strCBName = sCBName
    End Sub

    ''' <summary>
    ''' This is a pure mapping with no instance state. A device type that is not listed, including
    ''' None and the generic Unknown, maps to EnumDeviceClass.None. When adding a new EnumDevice
    ''' value, add it here too, or it will report no class.
    ''' </summary>
    Public Shared Function GetDeviceTypeClassEnum(ByVal oDeviceType As EnumDevice) As EnumDeviceClass
        Dim oDeviceClass As EnumDeviceClass = EnumDeviceClass.None
        Select Case oDeviceType
            Case EnumDevice.UnknownXCP
                oDeviceClass = EnumDeviceClass.XCPDevices
            Case EnumDevice.UnknownXCPOnCAN
                oDeviceClass = EnumDeviceClass.XCPOnCANDevices
            Case EnumDevice.UnknownHandsetDevice
                oDeviceClass = EnumDeviceClass.HandsetDevices
            ' These named XCP devices share the XCP class with UnknownXCP, so class-based handling
            ' treats a recognised and an unrecognised XCP box the same way.
            Case EnumDevice.BasicS, EnumDevice.CBCRenlatix, EnumDevice.CBCLAZBOY, EnumDevice.FLEXBasic, EnumDevice.FLEXComfort,
                EnumDevice.COMPACT_2, EnumDevice.COMPACT_3, EnumDevice.CBCKB, EnumDevice.SMART_2, EnumDevice.SMART_2_KB, EnumDevice.LIBERTY, EnumDevice.SIMPLICITYframe
                oDeviceClass = EnumDeviceClass.XCPDevices
            Case EnumDevice.LOGICdrive, EnumDevice.LOGICdrive_KB
                oDeviceClass = EnumDeviceClass.XCPOnCANDevices
            Case EnumDevice.HSTOUCH
                oDeviceClass = EnumDeviceClass.HandsetDevices
            Case EnumDevice.LogicPower
                oDeviceClass = EnumDeviceClass.PowerSupply
            Case EnumDevice.UnknownTestDevice
                oDeviceClass = EnumDeviceClass.TestDevices
            Case EnumDevice.TE_BURNIN
                oDeviceClass = EnumDeviceClass.TestDevices
            Case EnumDevice.CBX1, EnumDevice.CBX2, EnumDevice.CBXI
                oDeviceClass = EnumDeviceClass.CBXxDevices
            Case EnumDevice.LogicS, EnumDevice.LogicB, EnumDevice.LogicK, EnumDevice.FLEX
                oDeviceClass = EnumDeviceClass.LogicXDevices
            Case Else
                oDeviceClass = EnumDeviceClass.None
        End Select

        Return oDeviceClass
    End Function


    ''' <summary>
    ''' Function to provide the real ControlBox with the current public 3 byte (discovery mode)or 6 byte (non-discovery mode) connect key 
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> Public Shared WriteOnly Property ConnectEncr As Byte()
        Set(ByVal value As Byte())
            ' This is Shared, so one value applies to every ControlBox instance and the last
            ' assignment wins. It cannot be read back from outside, and only subclasses can read
            ' it through oConnectEncr.
            oConnectEncr = value
        End Set
    End Property

    ''' <summary>
    ''' This stays Nothing until ConnectEncr is assigned. Subclasses that read it must handle
    ''' Nothing.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> Protected Shared oConnectEncr As Byte() = Nothing

    ''' <summary>
    ''' Provision for future devices. Might be overridden with an invalid value
    ''' </summary>
    Public Overridable ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMin As Integer
        Get
            ' Overrides change the first wait in ReconnectAfterFlashing.
            Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN
        End Get
    End Property

    ''' <summary>
    ''' Provision for future devices. Might be overridden with an invalid value
    ''' </summary>
    Public Overridable ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMax As Integer
        Get
            Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX
        End Get
    End Property

    ''' <summary>
    ''' waiting time in milliseconds of internal thread while waiting for bytes received from serial port
    ''' </summary>
    Private Const WAIT_THREAD_SLEEP_TIME As Integer = 10

    Public Property ControlboxVersionInfo As IControlbox.StructVersionInfo Implements IControlBox.ControlboxVersionInfo

    ''' <summary>
    ''' All three tables start empty. On the base class every lookup below therefore gives the
    ''' not-found result: None, NotDefined, "Unknown" or a default SProduct.
    ''' </summary>
    Protected dicSupportedCBNameEnum As Dictionary(Of String, EnumDevice) = New Dictionary(Of String, EnumDevice)
    Protected dicSupportedCBType2ProdInfo As Dictionary(Of EnumDevice, IControlBox.SProduct) = New Dictionary(Of EnumDevice, IControlBox.SProduct)
    Protected dicSupportedCBVariantName As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))) = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))

    ''' <summary>
    ''' Parameter to raise DoEvents() or not
    ''' </summary>
    Public Property RaiseDoEvents As Boolean
        Get
            Return bRaiseDoEvents
        End Get
        Set(ByVal value As Boolean)
            bRaiseDoEvents = value
        End Set
    End Property

    '------------------------------------------------------------------------------
    '                            methods & functions
    '------------------------------------------------------------------------------
    ''' <summary>
    ''' inits serial or usb or bluethooth interface
    ''' </summary>
    ''' <returns>0 on success, negative value otherwise</returns>
    Public Overridable Function InitSerialInterface() As Integer Implements IControlBox.InitSerialInterface
        ' The base class reports success for setup and no-op operations (0) and failure for data
        ' operations (-1). Callers checking for a negative result see the data operations fail on
        ' a plain ControlBox.
        Return 0
    End Function


    ''' <summary>
    ''' starts to connect control box and sets connection state & ControlboxVersionInfo if connection could be established
    ''' </summary>
    ''' <returns>time in [ms] to establish connection on success,
    ''' negative value on failure</returns>
    Public Overridable Function Connect() As Integer Implements IControlBox.Connect
        ' This always fails in the base class. ReconnectAfterFlashing depends on subclasses
        ' overriding it.
        Return -1
    End Function

    ''' <summary>
    ''' disconnect from control box
    ''' </summary>
    ''' <returns>&gt;0 on success, negative value otherwise</returns>
    Public Overridable Function Disconnect() As Integer Implements IControlBox.Disconnect
        Return 0
    End Function

    ''' <summary>
    ''' writes aPacketToSend within first iBytesToSend Bytes to serial port, 
    ''' waits till iBytesToReceive Bytes were received 
    ''' and returns raw data within aPacketToReceive
    ''' CAUTION: For internal use only.
    ''' </summary>
    ''' <param name="aPacketToSend">data to write to control box</param>
    ''' <param name="iBytesToSend">number of bytes to write</param>
    ''' <param name="aPacketToReceive">answer of control box</param>
    ''' <param name="iBytesToReceive">number of bytes of answer to receive</param>
    ''' <returns>The execution time in ms or a negative error code</returns>
    Friend Overridable Function Command(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As Integer Implements IControlBox.Command
        Return -1
    End Function

    ''' <summary>
    ''' reads data from specified address (only valid if Connect returned successful and target returned successful Version)
    ''' </summary>
    ''' <param name="EDataLocation">location to read from</param>
    ''' <param name="aReadData">array with data which was read</param>
    ''' <param name="lAddress">address of data read</param>
    ''' <param name="iBytesToRead">number of bytes to read</param>
    ''' <returns>The execution time in ms or a negative error code</returns>
    ''' <remarks>actually FLEX only command</remarks>
    Public Overridable Function Read(ByVal EDataLocation As IControlBox.EnumDataLocation, ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer, Optional ByRef oErrorPacket As SErrorPacket = Nothing) As Integer Implements IControlBox.Read
        Return -1
    End Function

    ''' <summary>
    ''' reads data from an ID
    ''' </summary>
    ''' <param name="aReadData">array with data which was read</param>
    ''' <param name="lAddress">address of data read - as enum so overloading detection works correctly and we can match every address to the correct length</param>
    ''' <param name="iBytesToRead">number of bytes to read</param>
    ''' <returns>The execution time in ms or a negative error code</returns>
    Public Overridable Function ReadID(ByRef aReadData() As Byte, ByVal lAddress As [Enum], ByVal iBytesToRead As Integer, Optional ByRef oErrorPacket As SErrorPacket = Nothing) As Integer Implements IControlBox.ReadID
        Return -1
    End Function

    ''' <summary>
    ''' reads data from specified address (only valid if Connect returned successful and target returned successful Version)
    ''' </summary>
    ''' <param name="aReadData">array with data which was read</param>
    ''' <param name="lAddress">address of data read</param>
    ''' <param name="iBytesToRead">number of bytes to read</param>
    ''' <returns>The execution time in ms or a negative error code</returns>
    ''' <remarks>actually LOGICdrive only command</remarks>
    Public Overridable Function Read(ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer) As Integer Implements IControlBox.Read
        Return -1
    End Function

    ''' <summary>
    ''' reads data from specified address (only valid if Connect returned successful and target returned successful Version)
    ''' </summary>
    ''' <param name="oVersion">Controlboxversion to read from.Must match the version the communication library thinks the target is running</param>
    ''' <param name="aReadData">array with data which was read</param>
    ''' <param name="lAddress">address of data read</param>
    ''' <param name="iBytesToRead">number of bytes to read</param>
    ''' <returns>The execution time in ms or a negative error code</returns>
    Public Overridable Function Read(ByRef oVersion As Version, ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer) As Integer Implements IControlBox.Read
        ' oVersion is not used here. The call forwards to the three-argument Read, so an override
        ' of that Read also applies to this one.
        Return Read(aReadData, lAddress, iBytesToRead)
    End Function

    ''' <summary>
    ''' reads data from specified parameterID (only valid if Connect returned successful and target returned successful Version)
    ''' </summary>
    ''' <param name="EParameterType">type of parameter to read</param>
    ''' <param name="iParameterID">ID of parameter</param>
    ''' <param name="aReadData">array with data which was read</param>
    ''' <param name="iBytesToRead">number of bytes to read</param>
    ''' <param name="bFirstRead">true if first of multiple parameterreads, otherwise false</param>
    ''' <returns>The execution time in ms or a negative error code</returns>
    ''' <remarks>actually LOGICdrive only command</remarks>
    Public Overridable Function Read(ByVal EParameterType As IControlBox.EnumParameterType, ByVal iParameterID As Integer, ByRef aReadData() As Byte, ByVal iBytesToRead As Integer, ByVal bFirstRead As Boolean) As Integer Implements IControlBox.Read
        Return -1
    End Function

    ''' <summary>
    ''' commits single SRAM parameter in select
    ''' </summary>
    ''' <returns>The execution time in ms or a negative error code</returns>
    ''' <remarks>actually LOGICdrive only command</remarks>
    Public Overridable Function SingleParameterCommit(ByVal EParameterType As IControlBox.EnumParameterType) As Integer Implements IControlBox.SingleParameterCommit
        Return -1
    End Function

    ''' <summary>
    ''' writes aWriteData within first iBytesToWrite Bytes on control box
    ''' </summary>
    ''' <param name="EDataLocation">location to write data to</param>
    ''' <param name="aWriteData">data to write to control box</param>
    ''' <param name="lAddress">address where to write data to</param>
    ''' <param name="iBytesToWrite">number of bytes to write</param>
    ''' <returns>The execution time in ms or a negative error code</returns>
    ''' <remarks>actually FLEX only command</remarks>
    Public Overridable Function Write(ByVal EDataLocation As IControlBox.EnumDataLocation, ByVal aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer, Optional ByRef oErrorPacket As SErrorPacket = Nothing) As Integer Implements IControlBox.Write
        Return -1
    End Function

    ''' <summary>
    ''' writes aWriteData within first iBytesToWrite Bytes on control box (only valid if Connect returned successful and target returned successful Version)
    ''' </summary>
    ''' <param name="aWriteData">data to write to control box</param>
    ''' <param name="lAddress">address where to write data to</param>
    ''' <param name="iBytesToWrite">number of bytes to write</param>
    ''' <returns>The execution time in ms or a negative error code</returns>
    ''' <remarks>actually LOGICdrive only command</remarks>
    Public Overridable Function Write(ByVal aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer) As Integer Implements IControlBox.Write
        Return -1
    End Function
    ''' <summary>
    ''' writes aWriteData within first iBytesToWrite Bytes on control box (only valid if Connect returned successful and target returned successful Version)
    ''' </summary>
    ''' <param name="oVersion">Controlboxversion to write to.Must match the version the communication library thinks the target is running</param>
    ''' <param name="aWriteData">data to write to control box</param>
    ''' <param name="lAddress">address where to write data to</param>
    ''' <param name="iBytesToWrite">number of bytes to write</param>
    ''' <returns>The execution time in ms or a negative error code</returns>
    ''' <remarks>actually LOGICdrive only command</remarks>
    Public Overridable Function Write(ByVal oVersion As Version, ByVal aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer) As Integer Implements IControlBox.Write
        ' oVersion is not used here. The call forwards to the three-argument Write, so an override
        ' of that Write also applies to this one.
        Return Write(aWriteData, lAddress, iBytesToWrite)
    End Function

    ''' <summary>
    ''' writes aWriteData within first iBytesToWrite Bytes to parameterID on control box (only valid if Connect returned successful and target returned successful Version)
    ''' </summary>
    ''' <param name="EParameterType">type of parameter to write</param>
    ''' <param name="iParameterID">parameterID</param>
    ''' <param name="aWriteData">data to write to control box</param>
    ''' <param name="bFirstRead">true if first of multiple parameterwrite, otherwise false</param>
    ''' <returns>The execution time in ms or a negative error code</returns>
    ''' <remarks>actually LOGICdrive only command</remarks>
    Public Overridable Function Write(ByVal EParameterType As IControlBox.EnumParameterType, ByVal iParameterID As Integer, ByVal aWriteData() As Byte, ByVal bFirstRead As Boolean) As Integer Implements IControlBox.Write
        Return -1
    End Function


    ''' <summary>
    ''' Simply ckecks wether connection is alive or not
    ''' </summary>
    ''' <returns>true if the control box is online, else false</returns>
    Public Overridable Function IsOnline() As Boolean Implements IControlBox.IsOnline
        ' IsOnline and SendBurst both delegate to IsAlive, so overriding IsAlive changes all
        ' three. The base class always reports offline.
        Return IsAlive()
    End Function

    ''' <summary>
    ''' IControlboxBurst.SendBurst() and IControlboxQC.IsAlive are identical but both are required for good code visualisation. This function calls IsAlive()
    ''' </summary>
    ''' <returns>true if the burst was successfully sent</returns>
    Public Overridable Function SendBurst() As Boolean Implements IControlBox.SendBurst
        Return IsAlive()
    End Function

    ''' <summary>
    ''' Checks whether the connection is alive and active
    ''' </summary>
    ''' <returns>true if the connection is alive, false otherwise</returns>
    Public Overridable Function IsAlive() As Boolean Implements IControlBox.IsAlive
        Return False
    End Function

    ''' <summary>
    ''' Checks if the ControlBox/Targetsystem has a Can dongle or Wlan dongle connected
    ''' Parse answer and sets IsCanDongleConnected, IsWlanDongleConnected accordingly
    ''' </summary>
    ''' <returns>true if dongle connected false otherwise</returns>
    Public Overridable Function IsDongleConnected() As Boolean Implements IControlBox.IsDongleConnected
        Return False
    End Function

    ''' <summary>
    ''' Gets the control boxs version Info as read while connecting 
    ''' </summary>
    ''' <returns>-1 on failure or version info in SVersionInfo</returns>
    Public Overridable Function GetVersion(ByRef SVersionInfo As IControlbox.StructVersionInfo) As Integer Implements IControlBox.GetVersion
        Return -1
    End Function

    ''' <summary>
    ''' Signals to device that checksum will be requested and 
    ''' sends send address of firmware or parameters to be checksummed along with their blocksizes
    ''' </summary>
    ''' <param name="EChecksumType">type of checksum i.e. firmware or userparameter etc.</param>
    ''' <param name="lCalculatedChecksum">checksum calculated by iSerialPort class</param>
    ''' <param name="lAddress">address of EChecksumType i.e. address of firmware or address of rewe user parameters (not individual manu user parameters though!) etc.</param>
    ''' <param name="lBlockSize">within address of EChecksumType, lBlockSize of blocks are checksummed</param>
    ''' <returns>time in [ms] on success or negative value and errorFirmwareUpdate on failure</returns>
    ''' <remarks>actually FLEX only command</remarks>
    Public Overridable Function GetChecksum(ByRef EChecksumType As IControlBox.EnumChecksumType, ByRef lCalculatedChecksum As Long, ByVal lAddress As Long, ByVal lBlockSize As Long) As Integer Implements IControlBox.GetChecksum
        Return -1
    End Function

    ''' <summary>
    ''' informs control box that parameters will be transferred
    ''' </summary>
    ''' <returns>time in [ms] on success or negative error code on failure</returns>
    ''' <remarks>actually FLEX only command</remarks>
    Public Overridable Function BeginParameterDownload() As Integer Implements IControlBox.BeginParameterDownload
        ' This uses PARAMETER_GLOBAL, so a subclass that overrides only the typed overload also
        ' changes this one.
        Return BeginParameterDownload(IControlBox.EnumParameterType.PARAMETER_GLOBAL)
    End Function

    ''' <summary>
    ''' informs control box that parameters will be transferred
    ''' </summary>
    ''' <param name="ParameterType">parameter type to commit</param>
    ''' <returns>time in [ms] on success or negative error code on failure</returns>
    ''' <remarks>actually LOGICdrive only command</remarks>
    Public Overridable Function BeginParameterDownload(ByVal ParameterType As IControlBox.EnumParameterType) As Integer Implements IControlBox.BeginParameterDownload
        Return 0
    End Function

    ''' <summary>
    ''' informs control box that parameters need to be checked and stored in firmware permanently
    ''' </summary>
    ''' <param name="bAvoidS0">just a dummy function to allow devices which do not support S0 reset to call this function</param>
    ''' <returns>time in [ms] on success, error code on failure</returns>
    ''' <remarks>given example how to use ParameterCommit(bAvoidS0, oCommitError)</remarks>
    Public Overridable Function ParameterCommit(ByVal bAvoidS0 As Boolean) As Integer Implements IControlBox.ParameterCommit
        Return ParameterCommit(IControlBox.EnumParameterType.PARAMETER_GLOBAL, bAvoidS0)
    End Function
  
    ''' <summary>
    ''' informs control box that parameters need to be checked and stored in firmware permanently
    ''' </summary>
    ''' <param name="ParameterType">parameter type to commit</param>
    ''' <param name="bAvoidS0">just a dummy function to allow devices which do not support S0 reset to call this function</param>
    ''' <returns>time in [ms] on success, error code on failure</returns>
    ''' <remarks>given example how to use ParameterCommit(bAvoidS0, oCommitError)</remarks>
    Public Overridable Function ParameterCommit(ByVal ParameterType As IControlBox.EnumParameterType, ByVal bAvoidS0 As Boolean) As Integer Implements IControlBox.ParameterCommit
        ' Nothing is passed for the ByRef commit error, so any error value set by the typed
        ' overload is discarded here.
        Return ParameterCommit(ParameterType, bAvoidS0, Nothing)
    End Function

    ''' <summary>
    ''' informs control box that parameters need to be checked and stored in firmware permanently
    ''' </summary>
    ''' <param name="bAvoidS0">Set this if no response telegram is expected (call of Commit but no Reset allowed). False resets immediately after EEprom was written (if necessary)</param>
    ''' <returns>time in [ms] on success, error code on failure</returns>
    ''' <remarks>Sample CommitError handling code: 
    ''' Select or check for required Controlbox and connect
    ''' Select case controlbox.ParameterCommit(bAvoidS0, EOutObject)
    '''           case Else
    '''               select case EOutObject
    '''                   case ControlboxXCP.EnumXCPCommitError.VALUE...
    '''                       'Handle specific errors here
    '''             end select
    ''' end select</remarks>
    Public Overridable Function ParameterCommit(ByVal bAvoidS0 As Boolean, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As Integer Implements IControlBox.ParameterCommit
        Return ParameterCommit(IControlBox.EnumParameterType.PARAMETER_GLOBAL, bAvoidS0, oCommitError)
    End Function

    ''' <summary>
    ''' informs control box that parameters need to be checked and stored in firmware permanently
    ''' </summary>
    ''' <param name="ParameterType">parameter type to commit</param>
    ''' <param name="bAvoidS0">Set this if no response telegram is expected (call of Commit but no Reset allowed). False resets immediately after EEprom was written (if necessary)</param>
    ''' <returns>time in [ms] on success, error code on failure</returns>
    ''' <remarks>given example how to use ParameterCommit(bAvoidS0, oCommitError)</remarks>
    Public Overridable Function ParameterCommit(ByVal ParameterType As IControlBox.EnumParameterType, ByVal bAvoidS0 As Boolean, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As Integer Implements IControlBox.ParameterCommit
        ' All ParameterCommit overloads end here. The base class returns -1 and leaves
        ' oCommitError unchanged.
        Return -1
    End Function

    ''' <summary>
    ''' sends Data to device and returns data response
    ''' If Me.RaiseDoEvents then all events are allowed
    ''' </summary>
    ''' <param name="aUserCommand">command to send, including start byte, not end byte</param>
    ''' <param name="aReceivedData">response of device without 0x7E start byte (and without 0x7E end byte of course)</param>
    ''' <param name="iDataBytesToReceive">expected amount of data bytes, 0 if unknown, negative value to set the exact amount of response bytes to read to this value plus 1 switching byte</param>
    ''' <returns>0 on success, negative value on error</returns>
    Public Overridable Function UserCommand(ByVal aUserCommand As Byte(), ByRef aReceivedData As Byte(), ByVal iDataBytesToReceive As Integer) As Integer Implements IControlBox.UserCommand
        Return -1
    End Function

    ''' <summary>
    ''' sends Data to device and returns data response
    ''' If Me.RaiseDoEvents then all events are allowed
    ''' </summary>
    ''' <param name="aCommand">command to send, including start and end byte</param>
    ''' <returns>0 on success, negative value on error</returns>
    Public Overridable Function UserCommand(ByVal aCommand As Byte()) As Integer Implements IControlBox.UserCommand
        Return -1
    End Function


    ''' <summary>
    ''' waits until iBytesToReceive were received
    ''' this function does a doEvents and sleeps for WAIT_THREAD_SLEEP_TIME milliseconds
    ''' CAUTION: For internal use only.
    ''' </summary>
    ''' <param name="iBytesToReceive">number of bytes to be received</param>
    ''' <returns>time needed for receiving iBytesToReceive in [ms] on success, negative value otherwise</returns>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> Friend Overridable Function WaitForBytesReceived(ByVal iBytesToReceive As Integer) As Long Implements IControlBox.WaitForBytesReceived
        Return -1
    End Function
 
    ''' <summary>
    ''' Store InternalProductiInfo in eeprom
    ''' Must not be called from general applications. CB reacts strangely to such intermittent usage
    ''' </summary>
    ''' <param name="aInternalProductInfo">The aInternalProductInfo to write to eeprom</param>
    ''' <returns>Returns 0 on success or a negative errorcode</returns>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> Friend Overridable Overloads Function WriteInternalProductInfo(ByVal aInternalProductInfo As Byte()) As Integer Implements IControlBox.WriteInternalProductInfo
        Return -1
    End Function

    ''' <summary>
    ''' Store IUCharacteristic to eeprom (OBSOLETE)
    ''' Must not be called from general applications. CB reacts strangely to such intermittent usage
    ''' </summary>
    ''' <param name="aIUCharacteristic">The characteristic to write</param>
    ''' <returns>Returns 0 on success or a negative errorcode</returns>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> Friend Overridable Overloads Function WriteIUCharacteristic(ByVal aIUCharacteristic As Byte()) As Integer Implements IControlBox.WriteIUCharacteristic
        Return -1
    End Function

    ''' <summary>
    ''' Store the HW acurracy calibration data
    ''' Must not be called from general applications.
    ''' </summary>
    ''' <param name="aHWCalibrationData">The HwCalibration data to write the eeprom: Offset in first two bytes (0..255), MFChannel No in third byte, MF0 base 6 byte, Mfx Base 6bytes, MFx scaling 6 bytes, MF0 18*4 bytes, MFx scaling 18*4 bytes. Total 102 bytes</param>
    ''' <returns>Returns 0 on success or a negative errorcode</returns>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> Friend Overridable Overloads Function WriteHWCalibrationData(ByVal aHWCalibrationData As Byte()) As Integer Implements IControlBox.WriteHWCalibrationData
        Return -1
    End Function

    ''' <summary>
    ''' allow parametrization in testmode
    ''' </summary>
    ''' <returns>time in [ms] on success or negative error code on failure</returns>
    ''' <remarks>actually FLEX only command</remarks>
    Public Overridable Function SetParametrizationTestMode() As Integer Implements IControlBox.SetParametrizationTestMode
        Return 0
    End Function

    ''' <summary>
    ''' sends reset command to device
    ''' </summary>
    ''' <returns>time in [ms] on success or negative error code on failure</returns>
    ''' <remarks>works only on supported devices else returns error code</remarks>
    Public Overridable Function SendS0ResetCommand() As Integer Implements IControlBox.SendS0ResetCommand
        Return 0
    End Function

    ''' <summary>
    ''' sends reload default command to device
    ''' </summary>
    ''' <returns>time in [ms] on success or negative error code on failure</returns>
    ''' <remarks>works only on supported devices else returns error code</remarks>
    Public Overridable Function SendS0ReloadDefault() As Integer Implements IControlBox.SendS0ReloadDefault
        Return 0
    End Function

    ''' <summary>
    ''' clears the fault memory
    ''' </summary>
    ''' <returns>time in [ms] on success or negative error code on failure</returns>
    Public Overridable Function ClearFaultMemory() As Integer Implements IControlBox.ClearFaultMemory
        Return 0
    End Function

    ''' <summary>
    ''' clears the currents, in case the device has the AHMT function and is not properly reset by the beginstatediagnostic command, or to make this explicit.
    ''' </summary>
    ''' <returns>time in [ms] on success or negative error code on failure</returns>
    Public Overridable Function ClearCurrents() As Integer Implements IControlBox.ClearCurrents
        Return 0
    End Function

    ''' <summary>
    ''' clears the drive statistics
    ''' </summary>
    ''' <returns>time in [ms] on success or negative error code on failure</returns>
    Public Overridable Function ClearDriveStatistics() As Integer Implements IControlBox.ClearDriveStatistics
        Return 0
    End Function

    ''' <summary>
    ''' waits for a specific amount of time [ms] 
    ''' this function sleeps in short steps and processes pending events in between
    ''' </summary>
    ''' <param name="lMilliseconds">time to wait in [ms]</param>
    ''' <returns>elapsed time in [ms]</returns>
    Friend Shared Function WaitMS(ByVal lMilliseconds As Long) As Long
        ' This is the number of 100 ns DateTime ticks in one millisecond.
        Const TICKS_IN_MS = 10000
        Dim lTimer As Long = Now.Ticks

        ' DateTime ticks are 100 ns, hence 10000 per millisecond. A zero or negative request skips
        ' the loop and returns about 0. Otherwise the result is at least the requested time and
        ' can exceed it by up to one 10 ms sleep plus the time spent in DoEvents. DateTime.Now
        ' follows the system clock, so a clock change during the wait lengthens or shortens it.
        While ((Now.Ticks - lTimer) \ TICKS_IN_MS) < lMilliseconds
            System.Threading.Thread.Sleep(WAIT_THREAD_SLEEP_TIME)
            ' This method is Shared and does not read RaiseDoEvents, so it always processes
            ' pending window messages. UI event handlers can therefore run, and re-enter this
            ' object, in the middle of a wait.
            System.Windows.Forms.Application.DoEvents()
        End While

        Return (Now.Ticks - lTimer) \ TICKS_IN_MS
    End Function

    Friend Overridable Function WaitForBytesReceived(ByVal iBytesToReceive As Integer, ByVal iTimeout As Integer) As Long Implements IControlBox.WaitForBytesReceived
        ' This overload returns 0, which looks like success, while the single-argument overload
        ' returns -1.
        Return 0
    End Function

    ''' <summary>
    ''' This function reconnects the control box, typically needed after flashing a new external firmware code
    ''' </summary>
    ''' <returns>time needed to reconnect in [ms] on success, negative value on failure</returns>
    Public Function ReconnectAfterFlashing() As Long
        Dim lStartTime1 As Long = Now.Ticks
        Dim iInterval As Integer = 150

        ' This wait always happens before the first Connect attempt, so a successful call never
        ' returns less than the minimum, about 2000 ms with the defaults. Thread.Sleep throws for
        ' negative values other than -1, and -1 blocks forever, so an override of the minimum has
        ' to stay at zero or above. Unlike WaitMS, this blocks the calling thread and processes no
        ' pending events.
        Threading.Thread.Sleep(ReconnectAfterFirmwareFlashTimeoutMin)

        ' In the base class Connect always returns -1, so calling this on a plain ControlBox waits
        ' until the deadline and then returns -1. A subclass has to override Connect for this
        ' method to be useful.
        While (Connect() < 0)
            ' The interval is fixed at 150 ms, so the check is always true. Each failed attempt
            ' costs this pause plus however long Connect takes to fail. The deadline is only
            ' checked after the pause, so the overrun can reach one pause plus one Connect call.
            If iInterval >= 0 Then Threading.Thread.Sleep(iInterval)

            ' The elapsed time already includes the initial wait, so the deadline is Max after the
            ' call. With the defaults of 2000 and 6000 ms, this gives up once 6000 ms have passed
            ' since the call, so there is about 4000 ms of retrying after the first wait. If an
            ' override makes Min equal to or larger than Max, the first failed Connect returns -1.
            If ((Now.Ticks - lStartTime1) \ 10000) >= ReconnectAfterFirmwareFlashTimeoutMax Then
                Return -1
            End If
        End While

        ' The returned time counts from the start of the call and includes the initial wait. Ticks
        ' are 100 ns, so dividing by 10000 gives milliseconds.
        Return (Now.Ticks - lStartTime1) \ 10000
    End Function

    ''' <summary>
    ''' brings Controlboxes from Application State to Bootloader State
    ''' </summary>
    ''' <returns>execution time in [ms] on success, negative otherwise</returns>
    Public Overridable Function EnterBootloader() As Integer Implements IControlBox.EnterBootloader
        Return 0
    End Function

    ''' <summary>
    ''' brings Controlboxes from  Applicaton State to Bootloader State in case of XLoader 2
    ''' </summary>
    ''' <returns>execution time in ms on success, negative otherwise</returns>
    Public Overridable Function GotoBootloader() As Integer Implements IControlBox.GotoBootloader
        Return -1
    End Function

    Public Function GetDeviceTypeName() As String Implements IControlBox.GetDeviceTypeName
        Return strCBName
    End Function

    Public Function GetDeviceTypeEnum() As EnumDevice Implements IControlBox.GetDeviceTypeEnum
        Return oCBType
    End Function

    Public Function GetDeviceClassEnum() As EnumDeviceClass Implements IControlBox.GetDeviceClassEnum
        Return oDeviceClass
    End Function

    ''' <summary>
    ''' Readas productiondata
    ''' </summary>
    ''' <returns>productiondata as stringyfied xml</returns>
    Public Overridable Function ReadProductionData() As String Implements IControlBox.ReadProductionData
        Return ""
    End Function

    ''' <summary>
    ''' Reads productiondata as hexstring
    ''' </summary>
    ''' <returns>productiondata as polymorphously coded hexstring</returns>
    ''' <remarks>Classes implementing this method must ensure that the Hexvalue is castable to 0xFF and that thus 0x7E is never a part of the string
    '''http://en.wikipedia.org/wiki/Universally_unique_identifier requires 16 bytes, 
    ''' but we need to count whitespaces in order to identify what a byte is</remarks>
    Public Overridable Function ReadProductionDataHexString() As String Implements IControlBox.ReadProductionDataHexString
        Return ""
    End Function

    ''' <summary>
    ''' Writes Productiondata
    ''' </summary>
    ''' <param name="sProductionDataString">Productiondata as Stringyfied XML</param>
    ''' <returns>Returncode. Only negative values indicate failure</returns>
    Public Overridable Function WriteProductionData(ByVal sProductionDataString As String) As Integer Implements IControlBox.WriteProductionData
        Return -1
    End Function

    ''' <summary>
    ''' Reads List of logged faults of Controlbox
    ''' </summary>
    ''' <returns>Returns number of faults</returns>
    ''' <remarks></remarks>
    Public Overridable Function ReadNumberOfLoggedFaults() As Integer Implements IControlBox.ReadNumberOfLoggedFaults
        Return 0
    End Function

    ''' <summary>
    ''' Reads Version of internal fault Memory structure
    ''' </summary>
    ''' <param name="DiagVersion">Diag Version. if Major Supported, it will be set to Diag version else set to Nothing</param>
    ''' <returns>Returns 0 on success and thus indicate if diaglog version is supported. Returns negative errorcode otherwise</returns>
    ''' <remarks></remarks>
    Public Overridable Function ReadFaultEntryDiagVersion(ByRef DiagVersion As Version) As Integer Implements IControlBox.ReadFaultEntryDiagVersion
        Return -1
    End Function

    ''' <summary>
    ''' Reads List of logged faults of Controlbox
    ''' </summary>
    ''' <returns>Returns 0 on success and a stukturelist of faulty entries. Returns negative errorcode otherwise</returns>
    ''' <param name="SFaultEntries">faultlist on success or empty list otherwise</param>
    ''' <remarks></remarks>
    Public Overridable Function ReadFaultEntries(ByRef SFaultEntries As List(Of IControlBox.StructFaultEntry)) As Integer Implements IControlBox.ReadFaultEntries
        Return -1
    End Function

    ''' <summary>
    ''' Read a single fault entry
    ''' </summary>
    ''' <param name="aDataRead">read data</param>
    ''' <param name="iFaultEntryNumber">Fault entry index. Only the full length of a logged error is guaranteed to be sendable at once</param>
    ''' <param name="iFaultEntryLength">Returned Errorlength</param>
    ''' <returns>Time used or negative errorcode otherwise. If byte are already aligned to standard errormemory, format is identical to ReadFaultMemory(0,GetErrlength,...)</returns>
    ''' <remarks></remarks>
    Public Overridable Function ReadFaultEntry(ByRef aDataRead As Byte(), ByVal iFaultEntryNumber As Integer, ByVal iFaultEntryLength As Integer) As Integer
        Return -1
    End Function

    ''' <summary>
    ''' Returns The length (in how many messages is the error split) of fault entries
    ''' </summary>
    ''' <returns>Returns Length on success, negative error code otherwise</returns>
    ''' <remarks></remarks>
    Public Overridable Function ReadFaultEntryLength() As Integer
        Return -1
    End Function

    ''' <summary>
    ''' Supported (Unknown) ControlBoxes based on Devices
    ''' </summary>
    ''' <returns>iList of supported Devices</returns>
    Public Shared ReadOnly Property SupportedDevices As List(Of IControlBox.SDeviceClassification)
        Get
            ' A new list is built on every call, so callers can change it without affecting the
            ' source lists. The order is XCP, then XCP on CAN, then DORTERIO.
            Dim aOutList As New List(Of IControlBox.SDeviceClassification)

            aOutList.AddRange(UnknownXCPControlbox.SupportedDevices)
            aOutList.AddRange(UnknownXCPOnCANControlbox.SupportedDevices)
            aOutList.AddRange(UnknownDORTERIOControlUnit.SupportedDevices)

            Return aOutList
        End Get
    End Property

    ''' <summary>
    ''' BootloaderType
    ''' </summary>
    Public Overridable ReadOnly Property SupportedBootloader As EnumBootloaderClass
        Get
            Return SupportedBootloaderStatic
        End Get
    End Property


    ''' <summary>
    ''' This is Shared and cannot be overridden, so it is always None. Subclasses change the
    ''' instance property SupportedBootloader instead.
    ''' </summary>
    Public Shared ReadOnly Property SupportedBootloaderStatic As EnumBootloaderClass
        Get
            Dim enOutput As EnumBootloaderClass = EnumBootloaderClass.None

            Return enOutput
        End Get
    End Property


    Friend Overridable Property SupportedDeviceTypeDeviceVariantDisplayNames As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
        Get
            Return dicSupportedCBVariantName
        End Get
        Set(ByVal value As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))))
            dicSupportedCBVariantName = value
        End Set
    End Property

    ''' <summary>
    ''' A setter that replaces the table with Nothing makes GetProductInfo and GetProductType throw.
    ''' The lookups assume a non-null dictionary.
    ''' </summary>
    Friend Overridable Property SupportedCBType2ProdInfo As Dictionary(Of EnumDevice, IControlBox.SProduct)
        Get
            Return dicSupportedCBType2ProdInfo
        End Get
        Set(ByVal value As Dictionary(Of EnumDevice, IControlBox.SProduct))
            dicSupportedCBType2ProdInfo = value
        End Set
    End Property


    ''' <summary>
    ''' Returns Productinformation for a specific deviceType
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetProductInfo(oDevice As EnumDevice) As IControlBox.SProduct Implements IControlBox.GetProductInfo
        ' A device type that is not in the table returns a default SProduct and does not throw.
        If SupportedCBType2ProdInfo.ContainsKey(oDevice) Then
            Return SupportedCBType2ProdInfo(oDevice)
        End If
        Return New IControlBox.SProduct
    End Function

    ''' <summary>
    ''' Returns Protuptype of the Controlbox
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetProductType(oDevice As EnumDevice) As enInternalProductType Implements IControlBox.GetProductType
        If SupportedCBType2ProdInfo.ContainsKey(oDevice) Then
            Return SupportedCBType2ProdInfo(oDevice).InternalProductType
        End If
        Return enInternalProductType.NotDefined
    End Function

    ''' <summary>
    ''' Returns DeviceProductName (for Handset) based on CB Protuptype
    ''' </summary>
    ''' <remarks>A deprecated SelectionList exists. That shall not be used. If used all DeviceVariants are only displayed for XCP devices</remarks>
    Public Function GetDeviceType(oProdType As enInternalProductType, oProdVariant As enInternalProductVariant, iMFChannels As Integer) As EnumDevice Implements IControlBox.GetDeviceType
        ' Three results are possible. None means the type/variant pair is absent or its list is
        ' Nothing. Unknown means the pair exists but no entry matches iMFChannels, and an empty
        ' list also gives Unknown. Otherwise the matching device type is returned.
        If SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(oProdType) Then
            If SupportedDeviceTypeDeviceVariantDisplayNames(oProdType).ContainsKey(oProdVariant) Then
                Dim aDevice = SupportedDeviceTypeDeviceVariantDisplayNames(oProdType).Item(oProdVariant)
                If aDevice Is Nothing Then Return EnumDevice.None
                ' A single entry is returned without checking MFChannels, so iMFChannels only
                ' matters when a variant has several entries.
                If aDevice.Count = 1 Then Return aDevice(0).DeviceType

                Dim ocbTypeEnumValue As EnumDevice = EnumDevice.Unknown
                ' If several entries share the same channel count, the first one in list order
                ' wins.
                For Each aDisplay In aDevice
                    If aDisplay.MFChannels = iMFChannels Then
                        ocbTypeEnumValue = aDisplay.DeviceType
                        Exit For
                    End If
                Next

                Return ocbTypeEnumValue
            End If
        End If
        Return EnumDevice.None
    End Function


    ''' <summary>
    ''' Returns Displaycode for Handset
    ''' </summary>
    Public Function GetDeviceDisplayName(oProductType As enInternalProductType, oProductVariant As enInternalProductVariant, iMFChannels As Integer) As String Implements IControlBox.GetDeviceDisplayName
        If SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(oProductType) Then
            If SupportedDeviceTypeDeviceVariantDisplayNames(oProductType).ContainsKey(oProductVariant) Then
                Return GetDeviceDefinition(oProductType, oProductVariant, iMFChannels).DisplayName
            End If
        End If
        Return "Unknown"
    End Function

    ''' <summary>
    ''' Returns Device for dongle connected (Dongle can for example have different functionality then normal CB)
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetDongleDeviceDisplayName(oProductType As enInternalProductType, oProductVariant As enInternalProductVariant, iMFChannels As Integer) As String Implements IControlBox.GetDongleDeviceDisplayName
        If SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(oProductType) Then
            If SupportedDeviceTypeDeviceVariantDisplayNames(oProductType).ContainsKey(oProductVariant) Then
                Return GetDeviceDefinition(oProductType, oProductVariant, iMFChannels).DongleDisplayName
            End If
        End If
        Return "Unknown"
    End Function

    ''' <summary>
    ''' Get Devicedefinition from SupportedDeviceNamesDictionary
    ''' </summary>
    ''' <remarks>can gracefully handle Unknown entries</remarks>
    Private Function GetDeviceDefinition(oProductType As enInternalProductType, oProductVariant As enInternalProductVariant, iMFChannels As Integer) As IControlBox.SDeviceDisplay
        ' Item throws KeyNotFoundException when the key is missing, so callers must first check
        ' that both the product type and the variant exist. Both public callers do this.
        Dim aDevice = SupportedDeviceTypeDeviceVariantDisplayNames(oProductType).Item(oProductVariant)
        ' A Nothing list, an empty list or an unmatched channel count all give the same Unknown
        ' definition. In that case both DisplayName and DongleDisplayName are "Unknown".
        If aDevice Is Nothing Then Return New IControlBox.SDeviceDisplay(EnumDevice.Unknown, "Unknown", "Unknown")
        If aDevice.Count = 1 Then Return aDevice(0)

        For Each aDisplay In aDevice
            If aDisplay.MFChannels = iMFChannels Then
                Return aDisplay
            End If
        Next
        Return New IControlBox.SDeviceDisplay(EnumDevice.Unknown, "Unknown", "Unknown")
    End Function

    Friend Overridable Property SupportedDeviceNameEnums As Dictionary(Of String, EnumDevice)
        Get
            Return dicSupportedCBNameEnum
        End Get
        Set(ByVal value As Dictionary(Of String, EnumDevice))
            dicSupportedCBNameEnum = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Enum Value for Name
    ''' </summary>
    ''' <remarks>the stuff is deprecated</remarks>
    Friend Function GetDeviceType(SVersionInfo As IControlBox.StructVersionInfo) As EnumDevice
        Return GetDeviceType(Me, SVersionInfo)
    End Function

    ''' <summary>
    ''' Returns Enum Value for Name
    ''' </summary>
    ''' <remarks>the stuff is deprecated<para>However since InternalPordcutinfo is not available on all stacks, we can't fully discard it</para></remarks>
    Friend Function GetDeviceType() As EnumDevice
        Return GetDeviceType(Me, ControlboxVersionInfo)
    End Function

    ''' <summary>
    ''' Returns Enum Value for Name
    ''' </summary>
    ''' <remarks>the stuff is deprecated<para>However since InternalPordcutinfo is not available on all stacks, we can't fully discard it</para></remarks>
    Friend Function GetDeviceType(oDevice As ControlBox, SVersionInfo As IControlBox.StructVersionInfo) As EnumDevice
        ' The lookups read oDevice's tables, not Me's, so the result follows the subclass passed
        ' in.
        Try
            ' A match on the device name takes priority over the product type/variant table. A
            ' name lookup and the table can disagree, and the name always wins. A null DeviceName
            ' skips straight to the table.
            If SVersionInfo.DeviceName IsNot Nothing AndAlso oDevice.SupportedDeviceNameEnums.ContainsKey(SVersionInfo.DeviceName) Then

                Return oDevice.SupportedDeviceNameEnums(SVersionInfo.DeviceName)
            ElseIf oDevice.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(SVersionInfo.InternalProductType) AndAlso oDevice.SupportedDeviceTypeDeviceVariantDisplayNames(SVersionInfo.InternalProductType).ContainsKey(SVersionInfo.ProductVariant) Then
                Dim aDevice As List(Of IControlBox.SDeviceDisplay) = oDevice.SupportedDeviceTypeDeviceVariantDisplayNames(SVersionInfo.InternalProductType).Item(SVersionInfo.ProductVariant)
                If aDevice Is Nothing Then Return GetUnknownDeviceType(oDevice)
                If aDevice.Count = 1 Then Return aDevice(0).DeviceType

                ' Unlike the public GetDeviceType, a missing channel match here returns the
                ' subclass's generic unknown type, not EnumDevice.Unknown. An empty list also ends
                ' up here.
                Dim enDevice = GetUnknownDeviceType(oDevice)
                For Each aDisplay In aDevice
                    If aDisplay.MFChannels = SVersionInfo.MFChannels Then
                        enDevice = aDisplay.DeviceType
                        Exit For
                    End If
                Next
                Return enDevice
            Else

                ' The type/variant pair is not in oDevice's table, so the result depends only on
                ' the runtime class of oDevice.
                Return GetUnknownDeviceType(oDevice)

            End If
        Catch ex As Exception
            ' Any exception, for example from a dictionary replaced with Nothing, is reported as
            ' the generic Unknown and never as a subclass-specific unknown type.
            Return EnumDevice.Unknown
        End Try
    End Function

    ''' <summary>
    ''' Get the Generic Enum Value in case classname Or VersionInfo is unknown
    ''' </summary>
    ''' <remarks>This could also be achieved by assigning All Devices in SupportedDeviceNamesEnumDictionary but that would be tedious</remarks>
    Private Function GetUnknownDeviceType(oDevice As ControlBox) As EnumDevice
        ' The first matching TypeOf wins. Any subclass not listed here falls back to the generic
        ' EnumDevice.Unknown.
        If TypeOf oDevice Is UnknownXCPControlbox Then
            Return EnumDevice.UnknownXCP
        ElseIf TypeOf oDevice Is UnknownXCPOnCANControlbox Then
            Return EnumDevice.UnknownXCPOnCAN
        ElseIf TypeOf oDevice Is UnknownXCPOnLIN Then
            Return EnumDevice.UnknownXCPOnLIN
        ElseIf TypeOf oDevice Is UnknownDORTERIOControlUnit Then
            Return EnumDevice.UnknownHandsetDevice
        ElseIf TypeOf oDevice Is UnknownLogicXControlbox Then
            Return EnumDevice.UnknownLogicX
        ElseIf TypeOf oDevice Is UnknownCBXXControlbox Then
            Return EnumDevice.UnknownCBXX
        Else
            Return EnumDevice.Unknown
        End If
    End Function


    Friend Sub SetDeviceDisplayName(oDevice As ControlBox, ByRef SVersionInfo As IControlBox.StructVersionInfo)
        ' A product type of NotDefined never uses the table, even when the table has an entry for
        ' it. In that case, and when the pair is missing, the raw DeviceName is used instead.
        If SVersionInfo.InternalProductType <> enInternalProductType.NotDefined AndAlso oDevice.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(SVersionInfo.InternalProductType) AndAlso oDevice.SupportedDeviceTypeDeviceVariantDisplayNames(SVersionInfo.InternalProductType).ContainsKey(SVersionInfo.ProductVariant) Then
            Dim aDevice As List(Of IControlBox.SDeviceDisplay) = oDevice.SupportedDeviceTypeDeviceVariantDisplayNames(SVersionInfo.InternalProductType).Item(SVersionInfo.ProductVariant)
            If aDevice Is Nothing Then
                SVersionInfo.DisplayName = "Unknown"
            ElseIf aDevice.Count = 1 Then
                SVersionInfo.DisplayName = aDevice(0).DisplayName
            Else
                Dim bFound As Boolean = False
                For Each aDisplay In aDevice
                    If aDisplay.MFChannels = SVersionInfo.MFChannels AndAlso aDisplay.MFChannels = SVersionInfo.MFChannels Then
                        SVersionInfo.DisplayName = aDisplay.DisplayName
                        bFound = True
                        Exit For
                    End If
                Next

                If bFound = False Then SVersionInfo.DisplayName = "Unknown"
            End If
        Else
            ' DeviceName can be Nothing here. The display name then stays Nothing unless the
            ' suffix step below adds to it.
            SVersionInfo.DisplayName = SVersionInfo.DeviceName
        End If
        ' The suffix is appended whichever branch set the name. Calling this twice on the same
        ' version info appends it twice.
        AddDeviceDisplayNameSuffix(oDevice, SVersionInfo)
    End Sub

    Private Sub AddDeviceDisplayNameSuffix(oDevice As ControlBox, ByRef SVersionInfo As IControlBox.StructVersionInfo)
        Select Case SVersionInfo.InternalProductType

            ' Only the SMART_NEO and SMART_NEO_V2 product types with the COMPACT_ECO variant get a
            ' suffix. All other combinations keep the name unchanged.
            Case enInternalProductType.SMART_NEO, enInternalProductType.SMART_NEO_V2
                Select Case SVersionInfo.ProductVariant
                    Case enInternalProductVariant.COMPACT_ECO
                        If SVersionInfo.SensorEnabled = True Then
                            SVersionInfo.DisplayName = SVersionInfo.DisplayName & SMARTneo.C_CONTROLBOX_OV_SENSORENABLED_SUFFIX
                        Else
                            SVersionInfo.DisplayName = SVersionInfo.DisplayName & SMARTneo.C_CONTROLBOX_OV_SENSORNOTENABLED_SUFFIX
                        End If
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' intended mainly for display purposes
    ''' </summary>
    ''' <returns>devices in form of readable strings</returns>
    Public Overrides Function ToString() As String
        ' BitConverter.ToString throws on a null array, so both SendAddress and ReceiveAddress
        ' must be set before this is called.
        Return String.Format("DeviceClass: {0} DeviceType: {1} DeviceName: {2} NNID: {3} SendAddress: {4} ReceiveAddress: {5}",
                             GetDeviceClassEnum.ToString, GetDeviceTypeEnum.ToString, GetDeviceTypeName, ControlboxVersionInfo.NetworkNodeIdentification.ToString, BitConverter.ToString(ControlboxVersionInfo.SendAddress), BitConverter.ToString(ControlboxVersionInfo.ReceiveAddress))
    End Function

    ''' <summary>
    ''' defines that a field is of variable length and can exist several times
    ''' </summary>
    ''' <remarks>- The dynamic field may not directly be followed by any field of variable Type
    ''' - The dynamic field may only contain data valid for all devices of specified class, no specialised content
    ''' - Multiple dynamic fields could be followed by each other as long as they are using different Enum values (i.e. First COLUMN_STORE_7 then COLUMN_STORE_9
    ''' <para>The dynamic field should start directly after the last byte of the Fixed length field and must not have spaces between the dynamic fields</para></remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> <AttributeUsage(AttributeTargets.Field)> Public Class DynamicLengthFieldsAttribute
        Inherits Attribute

        ''' <summary>
        ''' The values are only stored here. Nothing in this class checks them.
        ''' </summary>
        Public Sub New(ByVal iMinLength As Integer, ByVal iLengthByteSize As Integer)
            Me.MinLength = iMinLength
            Me.LengthByteSize = iLengthByteSize
        End Sub

        ''' <summary>
        ''' The smallest possible length of this field. If it can be 0, it is "forgettable"unless it is directly followed by something with a length value specified
        ''' </summary>
        Public Property MinLength As Integer
        ''' <summary>
        ''' The length of the byte that contains the length information
        ''' </summary>
        Public Property LengthByteSize As Integer
    End Class

    ''' <summary>
    ''' defines that following Data field should not be written if its value equals the default value of its type
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> <AttributeUsage(AttributeTargets.Field)> Public Class IDDefaultIgnore
        Inherits Attribute

    End Class

End Class
End Namespace
