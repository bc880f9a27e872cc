' Drives a handset device over a LIN bus by wrapping six-byte PDP frames in eight-byte LIN frames.
' InitSerialInterface first puts the shared port into LIN master mode at 20000 baud. IsAlive or
' GetVersion then probes the device and records two flags, bRev17Fix and BigEndian, which later
' calls read when building checksums, choosing the download layout and decoding numbers. Reads and
' writes keep a fixed order: SetMTA announces the target and computes a 6-bit CRC, PDPUpload or
' PDPDownload moves four payload bytes per frame tagged with that CRC and a frame counter, and a
' closing status frame is checked. Parameter writes wrap this in BeginParameterDownload and
' ParameterCommit. Every instance exchange passes through TransferData, which accepts only LIN
' ports; the static slave search writes to the port directly.
Namespace GarroVik.Communication

   ''' <summary>
   ''' This class implements the communication with PDP devices.
   ''' </summary>
   <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
   Public Class UnknownPDPControlUnit
      Inherits ControlBox

#Region "Class variables & properties"
      ''' <summary>
      ''' Tag passed with every log and trace line from the helpers below, so messages from this
      ''' class can be told apart.
      ''' </summary>
      Private Shared C_DEBUG_NAME As String = "UNKNOWNPDP"
      ''' <summary>
      ''' The six private helpers only add C_DEBUG_NAME and forward to the shared logging routines;
      ''' calls below pass -1 on failure paths and 0 for routine transfer notes.
      ''' </summary>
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

      ''' <summary>
      ''' Defaults for the instance timeout and retry fields further down; TIMEOUT_READ and
      ''' TIMEOUT_WRITE are also what the static slave search applies through InitSerialInterface.
      ''' </summary>
      Protected Const WAIT_THREAD_SLEEP_TIME As Integer = 10
      Protected Const RECEIVE_THREAD_SLEEP_TIME As Integer = 5
      Protected Const TIMEOUT_READ As Integer = 40
      Protected Const TIMEOUT_WRITE As Integer = 40
      Protected Const TIMEOUT_CONNECTION_CHECK As Integer = 100
      Protected Const TIMEOUT_PARAMETER_COMMIT As Integer = 1000
      ''' <summary>
      ''' TRANSFER_RETRIES_DATA seeds iTransferRetriesData, the number of extra passes
      ''' TransferLINData makes, so 0 means a single exchange.
      ''' </summary>
      Protected Const TRANSFER_RETRIES_DATA As Integer = 0
      Protected Const TRANSFER_RETRIES_RAW_PACKET As Integer = 0
      Protected Const TRANSFER_RETRIES_CONNECTION_CHECK As Integer = 5
      Friend Const DISCONNECT_DELAY As Integer = 500
      Public Const C_OVERALL_PARAMETER_IMAGE_SIZE As Integer = &HFE
      Friend Const C_MAGICNUMBER As Byte = &HCA
      ''' <summary>
      ''' The first byte of a six-byte PDP frame gives its role: E0 asks for an ID read, E1 and E2
      ''' carry the two halves of an address setup, E3 and E4 carry read and write payload, E5 is
      ''' the status reply whose third byte must equal READ_WRITE_RESPONSE_OK, E6 announces an
      ''' authentication challenge, and EE and EF frame a command and its reply.
      ''' </summary>
      Friend Const ID_READ_REQUEST As Byte = &HE0
      Friend Const ADDRESS_READ_WRITE_1 As Byte = &HE1
      Friend Const ADDRESS_READ_WRITE_2 As Byte = &HE2
      Friend Const READ_DATA As Byte = &HE3
      Friend Const WRITE_DATA As Byte = &HE4
      Friend Const READ_WRITE_RESPONSE As Byte = &HE5
      Friend Const READ_WRITE_RESPONSE_OK As Byte = &H0
      Friend Const AUTHENTIFY_RESPONSE As Byte = &HE6
      Friend Const REQUEST_CMD As Byte = &HEE
      Friend Const RESPONSE_CMD As Byte = &HEF

      ''' <summary>
      ''' Goes in the second byte of a REQUEST_CMD frame; the reply carries the matching
      ''' enumCommandResponse value, except that download, commit and bootloader commands are
      ''' answered with ACK, as PDPCommand checks.
      ''' </summary>
      Private Enum enumCommandRequests As Byte
         PDPVersionAndIdentification = &H21
         BeginParameterDownload = &H0
         CommmitParameterDownload = &H1
         GoToBootloader = &HD2
         IsAlive = &H7F
         DUT = &H10
      End Enum
      Private Enum enumCommandResponse As Byte
         PDPVersionAndIdentification = &H21
         AuthentifyChallange = &HE6
         IsAlive = &H7F
         ACK = &HFF
         NACK = &HFE
         DUT = &H10
      End Enum
      ''' <summary>
      ''' A PDP frame is 2 header bytes plus 4 payload bytes; on the bus TransferLINData puts two
      ''' more bytes in front, so LIN_PACKAGE_SIZE is PDP_LIN_PACKAGE_SIZE + 2.
      ''' </summary>
      Friend Const PDP_LIN_PAYLOAD_SIZE As Integer = 4
      Friend Const PDP_LIN_PACKAGE_SIZE As Integer = 6
      Friend Const LIN_PACKAGE_SIZE As Integer = 8
      ''' <summary>
      ''' LIN frame identifiers: requests are written with SEND_ADDRESS and replies are read with
      ''' RECEIVE_ADDRESS, both by instances and by the static slave search.
      ''' </summary>
      Friend Shared SEND_ADDRESS() As Byte = New Byte() {&H23}
      Friend Shared RECEIVE_ADDRESS() As Byte = New Byte() {&H22}
      ''' <summary>
      ''' Shared, so it is the same for all instances; TransferLINData and Search4SlavesInternal
      ''' size their LIN buffers from it.
      ''' </summary>
      Protected Shared LINPackageSize As Integer = LIN_PACKAGE_SIZE

      ''' <summary>
      ''' Port used by every transfer; its port type decides bIsLIN in the constructor.
      ''' </summary>
      Friend oSerial As IPortWrapper
      ''' <summary>
      ''' Set once in the constructor; while it is False, TransferData rejects every exchange
      ''' without any I/O.
      ''' </summary>
      Friend bIsLIN As Boolean = False
      ''' <summary>
      ''' Set by IsAlive and GetVersion to True when the identification command fails but the
      ''' IsAlive command answers. It changes which bytes enter the CRC6 in SetMTA and the memory
      ''' selector in BeginParameterDownload and ParameterCommit, and it splits global parameter
      ''' writes into 256-byte blocks.
      ''' </summary>
      Friend bRev17Fix As Boolean = False
      ''' <summary>
      ''' Taken from bit 0 of the third identification byte. It decides how GetVersionSimple,
      ''' GetConfigVersion and GetFirmwareInfo order multi-byte values and which endianness
      ''' GetVersion reports. It is not changed when identification fails.
      ''' </summary>
      Private BigEndian As Boolean = False
      Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.UnknownHandsetDevice
      Friend Shared C_DEVICECLASS_TYPE As Communication.EnumDeviceClass = Communication.EnumDeviceClass.PDPHandsetDevices

      ''' <summary>
      ''' Read-only view of bRev17Fix used by the two parameter download commands.
      ''' </summary>
      Private ReadOnly Property Rev17Fix() As Boolean
         Get
            Return bRev17Fix
         End Get
      End Property
#End Region

      ''' <summary>
      '''   Initializes a new instance of the <see cref="UnknownPDPControlUnit" /> class. Do not use, use Communication Central Instead
      ''' </summary>
      ''' <param name="oSerialInterfaceInstance">The o serial interface instance.</param>
      Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
         ' Public entry point for the generic PDP handset; the protected constructor lets derived
         ' units pass their own device class, device enum and name.
         Me.New(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, "Unknown")
      End Sub

      Protected Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, oDeviceClass As EnumDeviceClass, oCBType As EnumDevice, sCBName As String)
         MyBase.New(oDeviceClass, oCBType, sCBName)
         oSerial = oSerialInterfaceInstance
         ' Only these four LIN-capable port types enable transfers; with any other port,
         ' TransferData returns ERROR_INTERFACE_NOT_SUPPORTED_BY_CONNECTED_DEVICE.
         bIsLIN = oSerialInterfaceInstance.PortType = IPortWrapper.EPortType.BABYLIN_II_DIRECTMODE_WRAPPER Or oSerialInterfaceInstance.PortType = IPortWrapper.EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER Or oSerialInterfaceInstance.PortType = IPortWrapper.EPortType.CHANTAL Or oSerialInterfaceInstance.PortType = IPortWrapper.EPortType.USNIFF
      End Sub

#Region "LDControlUnit Device Abstraction Methods"

      ''' <summary>
      ''' Builds a new list on each call, holding one classification entry.
      ''' </summary>
      Public Shared ReadOnly Property SupportedDevices() As List(Of IControlBox.SDeviceClassification)
         Get
            Return New Generic.List(Of IControlBox.SDeviceClassification)(New IControlBox.SDeviceClassification() {
                  New IControlBox.SDeviceClassification(Communication.EnumDeviceClass.PDPHandsetDevices, enInternalProductType.NotDefined, EnumDevice.DMUI_C, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False)
                         })
         End Get
      End Property

      Public Overrides ReadOnly Property SupportedBootloader() As EnumBootloaderClass
         Get
            Return UnknownDORTERIOControlUnit.SupportedBootloaderStatic
         End Get
      End Property

      Public Shared ReadOnly Property SupportedBootloaderStatic() As EnumBootloaderClass
         Get
            Return EnumBootloaderClass.LD_CYPRESS
         End Get
      End Property

      Protected iTimeoutRead As Integer = TIMEOUT_READ
      ''' <summary>
      ''' The setter pushes the new value to the port at once, and InitSerialInterface reapplies the
      ''' stored value, so a change survives reinitialisation.
      ''' </summary>
      Friend Property ReadTimeout() As Integer
         Get
            Return iTimeoutRead
         End Get
         Set(ByVal value As Integer)
            iTimeoutRead = value
            oSerial.ReadTimeout = iTimeoutRead
         End Set
      End Property

      Protected iTimeoutWrite As Integer = TIMEOUT_WRITE
      ''' <summary>
      ''' Same pattern as ReadTimeout, for the write side.
      ''' </summary>
      Friend Property WriteTimeout() As Integer
         Get
            Return iTimeoutWrite
         End Get
         Set(ByVal value As Integer)
            iTimeoutWrite = value
            oSerial.WriteTimeout = iTimeoutWrite
         End Set
      End Property

      Protected iTransferRetriesData As Integer = TRANSFER_RETRIES_DATA
      Protected iTransferRetriesRawPacket As Integer = TRANSFER_RETRIES_RAW_PACKET
      Friend Property TransferRetriesRawPacket() As Integer
         Get
            Return iTransferRetriesRawPacket
         End Get
         Set(ByVal value As Integer)
            iTransferRetriesRawPacket = value
         End Set
      End Property
      ''' <summary>
      ''' Number of extra passes in TransferLINData; IsAlive forces it to 0 for its probe and
      ''' restores it afterwards.
      ''' </summary>
      Friend Property TransferRetriesData() As Integer
         Get
            Return iTransferRetriesData
         End Get
         Set(ByVal value As Integer)
            iTransferRetriesData = value
         End Set
      End Property

      ''' <summary>
      ''' Frame and payload sizes that set the length of every request and response buffer and the
      ''' way PDPUpload and PDPDownload split data.
      ''' </summary>
      Protected PDPPackageSize As Integer = PDP_LIN_PACKAGE_SIZE
      Protected PDPPayloadSize As Integer = PDP_LIN_PAYLOAD_SIZE

      ''' <summary>
      ''' 16-bit value that EnterBootloader puts into the last two sub-command bytes, high byte
      ''' first.
      ''' </summary>
      Friend Property BootloaderCmd As Integer = 0


#Region "Initialization and Connection"
      ''' <summary>
      ''' Reapplies the instance's stored timeouts, not the class defaults.
      ''' </summary>
      Public Overrides Function InitSerialInterface() As SCommunicationError
         Return InitSerialInterface(oSerial, iTimeoutRead, iTimeoutWrite)
      End Function

      ''' <summary>
      ''' Shared so that the static slave search can prepare a port without an instance.
      ''' </summary>
      Private Shared Function InitSerialInterface(ByVal oSerialPort As IPortWrapper, Optional ByVal iReadTimeout As Integer = TIMEOUT_READ, Optional ByVal iWriteTimeout As Integer = TIMEOUT_WRITE) As SCommunicationError
         Try
            With oSerialPort
               ' Both buffers are flushed on every call, even when the port is already in LIN
               ' mode, so stale frames are not taken as replies.
               .DiscardOutBuffer()
               .DiscardInBuffer()
               ' Fixed bit rate for these devices. It overwrites the port's current setting, and
               ' Search4Slaves saves and restores that setting for this reason.
               .BaudRate = 20000
               .ReadTimeout = iReadTimeout
               .WriteTimeout = iWriteTimeout
               ' If the port is already marked as LIN master, the mode switch is skipped, so the
               ' repeated calls from Connect and IsAlive only reset buffers and timeouts.
               If oSerialPort.ActivePortMode = IPortWrapper.EPortMode.SHARED_LIN_MCD Then
                  Return New SCommunicationError(ECommunicationError.NO_ERROR)
               End If
               ' A port that does not implement ISharedPortWrapperLIN makes this cast throw, and
               ' the Catch below turns that into ERROR_RESOURCE_UNVAILABLE.
               If CType(oSerialPort, ISharedPortWrapperLIN).SwitchMode(oSerialPort, ISharedPortWrapperLIN.enumLINType.LIN_Master).IsError Then Return New SCommunicationError(ECommunicationError.ERROR_UNABLE_TO_SWITCH_OPMODE)
               ' Recorded only after a successful switch, so a failed switch is tried again on the
               ' next call.
               .ActivePortMode = IPortWrapper.EPortMode.SHARED_LIN_MCD
            End With
         Catch ex As Exception
            ShowVerboseDebugMessage(ex, "InitSerialInterface()", -1)
            Return New SCommunicationError(ECommunicationError.ERROR_RESOURCE_UNVAILABLE, ex)
         End Try
         Return New SCommunicationError(ECommunicationError.NO_ERROR)
      End Function

      Public Overrides Function Connect() As SCommunicationError
         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         ' Port setup errors are returned unchanged; a working port with no answer from the device
         ' gives ERROR_CONNECTED_DEVICE_CONNECTED_NOT_RESPONDING.
         oResult = InitSerialInterface()
         If oResult.IsError Then Return oResult

         If IsAlive() = False Then
            oResult = New SCommunicationError(ECommunicationError.ERROR_CONNECTED_DEVICE_CONNECTED_NOT_RESPONDING)
         End If

         Return oResult
      End Function

      Public Overrides Function Disconnect() As SCommunicationError
         ShowVerboseDebugMessage("Disconnect(): This function is not used by PDP-Devices and therefore not implemented.", -1)
         Return New SCommunicationError(ECommunicationError.NO_ERROR)
      End Function

      ''' <summary>
      ''' Probes the device and, as a side effect, sets bRev17Fix and BigEndian, which decide the
      ''' frame layout and decoding of later transfers. Without this call, through Connect or
      ''' IsOnline, both flags keep their False defaults.
      ''' </summary>
      Public Overrides Function IsAlive() As Boolean
         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim aReceivedData(2) As Byte

         Try
            ' The returned error is not checked; only an exception ends the probe.
            InitSerialInterface()
         Catch exc As Exception
            Return False
         End Try

         ' The retry count is forced to 0 for the probe and restored in Finally, which also runs
         ' on the early Return paths.
         Dim iTransferRetriesDataMem As Integer = TransferRetriesData
         Try
            TransferRetriesData = 0
            ' Shortens the port's own communication timeout for the probe; this value is not
            ' restored afterwards.
            If TypeOf (oSerial) Is ISharedPortWrapperLIN Then CType(oSerial, ISharedPortWrapperLIN).SetCommunicationTimeout(25)
            ' Identification request with sub bytes FF FF. On success PDPCommand replaces
            ' aReceivedData with the three bytes that follow the reply header.
            oResult = PDPCommand(enumCommandRequests.PDPVersionAndIdentification, New Byte() {&HFF, &HFF}, aReceivedData.Length, aReceivedData)
            If oResult.IsError Then
               ' A device that ignores identification but answers the plain IsAlive command is
               ' treated as the bRev17Fix kind and is still reported alive.
               bRev17Fix = True
               oResult = PDPCommand(enumCommandRequests.IsAlive)
               If oResult.IsError Then Return False
               Return True
            End If
            bRev17Fix = False
            ' Any odd third byte gives True: for example, 0x03 sets BigEndian and 0x02 leaves it
            ' False.
            BigEndian = aReceivedData(2) And &H1
            Return True
         Finally
            TransferRetriesData = iTransferRetriesDataMem
         End Try
      End Function

      Public Overrides Function IsOnline() As Boolean
         Return IsAlive()
      End Function

#End Region

#Region "Exec"

      ''' <summary>
      ''' Gathers data in a fixed order. Identification comes first because it refreshes bRev17Fix
      ''' and BigEndian, which the ID reads that follow need for decoding; then come firmware info,
      ''' firmware version and config version. SVersionInfo is written only after all checks pass,
      ''' so an error return leaves it as passed in.
      ''' </summary>
      Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError

         Dim strFWVersion As String
         Dim strCfgVersion As String
         Dim strDeviceTypeName As String
         Dim oProductLine As Communication.EnumProductLine = Communication.EnumProductLine.UNKNOWN
         Dim oFirmwarePlatformType As Communication.EnumFWPlatformType = Communication.EnumFWPlatformType.UNKNOWN
         Dim oProductType As enProductType = enProductType.UNKNOWN
         Dim oProductVariant As enInternalProductVariant = enInternalProductVariant.STANDARD
         Dim aProductionCode(2) As Byte

         '
         ' Get LIN hardware SN
         '
         If PDPCommand(enumCommandRequests.PDPVersionAndIdentification, New Byte() {&HFF, &HFF}, aProductionCode.Length, aProductionCode).IsError Then
            bRev17Fix = True
         Else
            bRev17Fix = False
            BigEndian = aProductionCode(2) And &H1
         End If

         ' Its error result is ignored; on failure the four values keep the UNKNOWN and STANDARD
         ' defaults set above.
         GetFirmwareInfo(oProductLine, oFirmwarePlatformType, oProductType, oProductVariant)

         strDeviceTypeName = GetDeviceTypeName()

         '
         ' Get PDP FW-Version
         '
         strFWVersion = GetVersionSimple()
         ' GetVersionSimple returns "0.0.0" when its read fails, and that passes both checks. Only
         ' an empty result or a string that cannot be parsed stops here.
         If (strFWVersion Is Nothing) OrElse (strFWVersion = "") Then
            Return New SCommunicationError(ECommunicationError.ERROR_IO_TROUBLE_WITH_CONTROL_BOX)
         End If
         Try
            ' Parsed only to validate the string. A negative build part from the little-endian
            ' Int16 decode (bytes 01 02 FF FF give "1.2.-1") makes Version throw, and the method
            ' then returns ERROR_RESOURCE_UNVAILABLE.
            Dim oVersion As New Version(strFWVersion)
         Catch aiException As Exception
            Return New SCommunicationError(ECommunicationError.ERROR_RESOURCE_UNVAILABLE, aiException)
         End Try

         '
         ' Get PDP Cfg-Version
         '
         strCfgVersion = GetConfigVersion()
         ' Same checks as for the firmware version, applied to the config version.
         If (strCfgVersion Is Nothing) OrElse (strCfgVersion = "") Then
            Return New SCommunicationError(ECommunicationError.ERROR_IO_TROUBLE_WITH_CONTROL_BOX)
         End If
         Try
            Dim oVersion As New Version(strCfgVersion)
         Catch aiException As Exception
            Return New SCommunicationError(ECommunicationError.ERROR_RESOURCE_UNVAILABLE, aiException)
         End Try

         ' Fields the device does not report are set to neutral zero, empty or False values
         ' instead of being left as passed in.
         SVersionInfo.FactoryConfigVersion = New Version(0, 0, 0, 0)

         SVersionInfo.AdaptiveConfigVersion = New Version(0, 0, 0, 0)

         SVersionInfo.UserCMDProtocolVersion = New Version(0, 0)

         SVersionInfo.BootloaderVersion = New Version(0, 0, 0, 0)

         SVersionInfo.DiagVersion = New Version(0, 0, 0, 0)

         SVersionInfo.SendAddress = New Byte() {}

         SVersionInfo.ReceiveAddress = New Byte() {}

         SVersionInfo.NetworkNodeIdentification = Nothing

         SVersionInfo.CANDevice = False

         SVersionInfo.BusType = IControlBox.EnumBUSType.LIN

         SVersionInfo.DongleSupport = False

         SVersionInfo.ShowSecretLevel = False

         SVersionInfo.Endianess = If(BigEndian, IControlBox.EnumEndian.EndianBig, IControlBox.EnumEndian.EndianLittle)

         SVersionInfo.DeviceClass = Communication.EnumDeviceClass.PDPHandsetDevices

         SVersionInfo.FirmwareVersion = New Version(strFWVersion)
         SVersionInfo.SecretLevel = 0
         SVersionInfo.ConfigVersion = New Version(strCfgVersion)
         ' DisplayName starts as the device type name; SetDeviceDisplayName below replaces it
         ' according to ProductType.
         SVersionInfo.DeviceName = strDeviceTypeName
         SVersionInfo.DisplayName = strDeviceTypeName
         SVersionInfo.CustomStationID = ""
         SVersionInfo.DeviceType = "Handset-Unit"

         SVersionInfo.ProductVariant = oProductVariant
         SVersionInfo.ProductType = oProductType
         SVersionInfo.ProductLine = oProductLine
         SVersionInfo.FirmwarePlatformType = oFirmwarePlatformType
         SVersionInfo.AdditionalInfo = ""

         SVersionInfo.MFChannels = 0
         SVersionInfo.PWMChannels = 0
         SVersionInfo.SensorEnabled = False
         SVersionInfo.ModuleSupport = False

         SVersionInfo.BLEFirmwareVersion = New Version(0, 0, 0, 0)
         SVersionInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)

         SVersionInfo.ExternalDeviceList = New Generic.List(Of IControlBox.SExtDeviceItem)

         SetDeviceDisplayName(Me, SVersionInfo)
         ' The finished structure is also kept in ControlboxVersionInfo on the instance.
         ControlboxVersionInfo = SVersionInfo
         Return New SCommunicationError(ECommunicationError.NO_ERROR)
      End Function

      ''' <summary>
      ''' Reads four bytes of the CONFIG_VERSION ID and formats them as major.minor.build, with the
      ''' build number taken from the last two bytes in the device's byte order. For example, 01 02
      ''' 00 0A gives "1.2.10" when BigEndian, and 01 02 0A 00 gives "1.2.10" otherwise.
      ''' </summary>
      Protected Function GetConfigVersion() As String
         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim aRawData(PDPPackageSize - 1) As Byte
         Dim aRawDataTrimmed(3) As Byte
         Dim strVersion As String = Nothing

         oResult = ReadID(aRawDataTrimmed, enCBIDData.CONFIG_VERSION, aRawDataTrimmed.Length)
         ' A failed read still yields the parsable "0.0.0", so GetVersion does not treat it as an
         ' error.
         If (oResult.IsError) Then Return "0.0.0"
         If BigEndian Then
            ' Unsigned 16-bit build number, with byte 2 as the high byte and byte 3 as the low
            ' byte, in the range 0 to 65535.
            strVersion = aRawDataTrimmed(0).ToString & "." & aRawDataTrimmed(1).ToString & "." & ((CInt(aRawDataTrimmed(2)) << 8) + aRawDataTrimmed(3)).ToString
         Else
            ' Signed 16-bit read in host byte order. On a little-endian host byte 2 is the low
            ' byte, and values from 0x8000 upward come out negative.
            strVersion = aRawDataTrimmed(0).ToString & "." & aRawDataTrimmed(1).ToString & "." & BitConverter.ToInt16(aRawDataTrimmed, 2).ToString
         End If

         Return strVersion

      End Function

      ''' <summary>
      ''' Same decoding as GetConfigVersion, applied to the VERSION ID.
      ''' </summary>
      Protected Function GetVersionSimple() As String
         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim aRawData(PDPPackageSize - 1) As Byte

         Dim aRawDataTrimmed(3) As Byte
         Dim strVersion As String = Nothing

         oResult = ReadID(aRawDataTrimmed, enCBIDData.VERSION, aRawDataTrimmed.Length)
         If (oResult.IsError) Then Return "0.0.0"
         If BigEndian Then
            strVersion = aRawDataTrimmed(0).ToString & "." & aRawDataTrimmed(1).ToString & "." & ((CInt(aRawDataTrimmed(2)) << 8) + aRawDataTrimmed(3)).ToString
         Else
            strVersion = aRawDataTrimmed(0).ToString & "." & aRawDataTrimmed(1).ToString & "." & BitConverter.ToInt16(aRawDataTrimmed, 2).ToString
         End If

         Return strVersion
      End Function

      Protected Function GetFirmwareInfo(ByRef oProductLine As Communication.EnumProductLine, ByRef oFirmwarePlatformType As Communication.EnumFWPlatformType, ByRef oProductType As enProductType, ByRef oProductVariant As enInternalProductVariant) As SCommunicationError
         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim aRawData(PDPPackageSize - 1) As Byte

         Dim aRawDataTrimmed(3) As Byte
         oResult = ReadID(aRawDataTrimmed, enCBIDData.FW_INFO_HW, aRawDataTrimmed.Length)

         If oResult.IsError Then
            Return oResult
         End If

         If (BigEndian) Then
            ' Big-endian devices send the most significant byte first; reversing brings both
            ' layouts into the order the decode below expects, with byte 0 least significant.
            Array.Reverse(aRawDataTrimmed)
         End If
         If aRawDataTrimmed.Length >= 4 Then
            oProductLine = CType(aRawDataTrimmed(3) And &HF, Communication.EnumProductLine)
            oFirmwarePlatformType = CType(aRawDataTrimmed(2), Communication.EnumFWPlatformType)
            ' Product type has 12 bits: byte 1 gives the upper eight, and the high nibble of byte
            ' 0 gives the lower four.
            oProductType = CType((CInt(aRawDataTrimmed(1)) << 4) + (aRawDataTrimmed(0) >> 4), enProductType)
            Dim iTempProductVariant As Integer = aRawDataTrimmed(0) And &HF
            oProductVariant = CType(iTempProductVariant, enInternalProductVariant)
            Dim iOEM As Integer = aRawDataTrimmed(3)
         End If

         Return oResult
      End Function

      ''' <summary>
      ''' Sub bytes are 00 00 followed by the high and low byte of BootloaderCmd, so 0x1234 sends 00
      ''' 00 12 34; PDPCommand expects an ACK reply.
      ''' </summary>
      Public Overrides Function EnterBootloader() As SCommunicationError
         Dim aSub(3) As Byte
         aSub(2) = (BootloaderCmd And &HFF00) >> 8
         aSub(3) = BootloaderCmd And &HFF

         Return PDPCommand(enumCommandRequests.GoToBootloader, aSub)
      End Function

      ''' <summary>
      ''' Only three product types map to a specific device; every other value, including UNKNOWN,
      ''' gives UnknownPDPDevice.
      ''' </summary>
      Friend Overrides Function GetDeviceType(ByVal oDevice As ControlBox, ByVal SVersionInfo As IControlBox.StructVersionInfo) As EnumDevice
         Select Case SVersionInfo.ProductType
            Case enProductType.DMUI_HSU
               Return EnumDevice.DMUI_HSU_FL
            Case enProductType.DMUI_TOUCH_COMFORT
               Return EnumDevice.DMUI_C
            Case enProductType.HS_TOUCH_FX_GD32_LIN
               Return EnumDevice.TOUCH_FX_GD32_LIN
            Case Else
               Return EnumDevice.UnknownPDPDevice
         End Select
      End Function

      Friend Overrides Sub SetDeviceDisplayName(ByVal oDevice As ControlBox, ByRef SVersionInfo As IControlBox.StructVersionInfo)
         SetDeviceDisplayNamePDP(oDevice, SVersionInfo)
      End Sub

      ''' <summary>
      ''' Shared, so it can be called without an instance; product types that match no case get
      ''' "Unknown".
      ''' </summary>
      Public Shared Sub SetDeviceDisplayNamePDP(ByVal oDevice As ControlBox, ByRef SVersionInfo As IControlBox.StructVersionInfo)
         Select Case SVersionInfo.ProductType
            Case enProductType.DMUI_HSU
               SVersionInfo.DisplayName = DMUI_HSU_FL.C_CONTROLBOX_IDENTIFIER
            Case enProductType.DMUI_TOUCH_COMFORT
               SVersionInfo.DisplayName = DMUI_C.C_CONTROLBOX_IDENTIFIER
            Case enProductType.HS_TOUCH_FX_GD32_LIN
               SVersionInfo.DisplayName = HSTouchGD32_LIN.C_CONTROLBOX_IDENTIFIER
            Case Else
               SVersionInfo.DisplayName = "Unknown"
         End Select

      End Sub

      Public Overrides Function ReadID(ByRef aReadData() As Byte, lAddress As [Enum], iBytesToRead As Integer, Optional ByRef oErrorPacket As SErrorPacket = Nothing) As SCommunicationError
         Return ReadID(aReadData, CType(lAddress, enCBIDData), iBytesToRead, oErrorPacket)
      End Function
      ''' <summary>
      ''' An ID read is a two-step exchange: SetMTA sends the ID request and returns the request
      ''' CRC6, and then PDPUpload collects the data frames tagged with it.
      ''' </summary>
      Private Function ReadID(ByRef aReadData() As Byte, enAddress As enCBIDData, iBytesToRead As Integer, Optional ByRef oErrorPacket As SErrorPacket = Nothing) As SCommunicationError

         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim bRequestCRC6 As Byte

         ' Check Parameters against limits given by LOGIClink*
         If iBytesToRead > 32767 Then
            Return New SCommunicationError(ECommunicationError.ERROR_PARAMETER_OUT_OF_BOUND)
         End If

         oResult = SetMTA(enAddress, iBytesToRead, 0, bRequestCRC6)

         If oResult.IsError Then
            Return oResult
         End If

         oResult = PDPUpload(aReadData, iBytesToRead, bRequestCRC6)

         If oResult.IsError Then
            Return oResult
         End If

         ' PDPUpload reports the length of aReadData, so the buffer must be exactly iBytesToRead
         ' long for this check to pass.
         If oResult.AffectedDataBytesOrElements <> iBytesToRead Then
            Return New SCommunicationError(ECommunicationError.ERROR_NO_DATA_RECEIVED)
         End If

         If oResult.IsError Then
            Return oResult
         End If

         Return New SCommunicationError(ECommunicationError.NO_ERROR, oResult.AffectedDataBytesOrElements)
      End Function

      Public Overrides Function Read(ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer) As SCommunicationError
         Return Read(IControlBox.EnumDataLocation.PARAMETER_GLOBAL, aReadData, lAddress, iBytesToRead)
      End Function

      ''' <summary>
      ''' Same two-step order as ReadID, but SetMTA announces a memory location and address, with
      ''' the write flag cleared.
      ''' </summary>
      Private Function Read(EDataLocation As IControlBox.EnumDataLocation, ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer, Optional ByRef oErrorPacket As SErrorPacket = Nothing) As SCommunicationError

         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim bCRC6Request As Byte

         ' Check Parameters against limits given by LOGIClink*
         If iBytesToRead > 32767 Then
            Return New SCommunicationError(ECommunicationError.ERROR_PARAMETER_OUT_OF_BOUND)
         End If

         oResult = SetMTA(EDataLocation, lAddress, iBytesToRead, False, bCRC6Request)
         If oResult.IsError Then Return oResult

         oResult = PDPUpload(aReadData, iBytesToRead, bCRC6Request)
         If oResult.IsError Then Return oResult

         ' As in ReadID, this compares the buffer length reported by PDPUpload with the requested
         ' count.
         If oResult.AffectedDataBytesOrElements <> iBytesToRead Then
            Return New SCommunicationError(ECommunicationError.ERROR_NO_DATA_RECEIVED)
         End If
         If oResult.IsError Then Return oResult

         Return New SCommunicationError(ECommunicationError.NO_ERROR, oResult.AffectedDataBytesOrElements)
      End Function

      Public Overrides Function Write(aWriteData() As Byte, lAddress As Long, iBytesToWrite As Integer) As SCommunicationError
         Return Write(IControlBox.EnumDataLocation.PARAMETER_GLOBAL, aWriteData, lAddress, iBytesToWrite)
      End Function

      ''' <summary>
      ''' Only PARAMETER_GLOBAL can be written. lAddress is passed on, but DownloadParameterGlobal
      ''' writes from address 0.
      ''' </summary>
      Public Overrides Function Write(enDataLocation As IControlBox.EnumDataLocation, aWriteData() As Byte, lAddress As Long, iBytesToWrite As Integer, Optional ByRef oErrorPacket As SErrorPacket = Nothing) As SCommunicationError

         Select Case enDataLocation
            Case IControlBox.EnumDataLocation.PARAMETER_GLOBAL
               Return DownloadParameterGlobal(aWriteData, lAddress, iBytesToWrite, oErrorPacket)
            Case Else
               Return New SCommunicationError(ECommunicationError.ERROR_MEMORY_TYPE_NOT_SUPPORTED)
         End Select
      End Function

      ''' <summary>
      ''' Each write is a full cycle of BeginParameterDownload, SetMTA with the write flag,
      ''' PDPDownload and ParameterCommit. The first step that fails is logged and its error
      ''' returned, and the later steps are skipped.
      ''' </summary>
      Private Function DownloadParameterGlobal(aWriteData() As Byte, lAddress As Long, iBytesToWrite As Integer, Optional ByRef oErrorPacket As SErrorPacket = Nothing) As SCommunicationError

         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim bRequestCRC6 As Byte

         ' bRev17Fix devices take at most 256 bytes per cycle. The first 256 bytes go to address
         ' 0, and only a request of exactly 512 bytes adds a second cycle for bytes 256 to 511 at
         ' address 256. For example, 300 bytes write just the first 256, while fewer than 256
         ' bytes or Nothing give ERROR_PARAMETERS_INVALID.
         If bRev17Fix Then
            If aWriteData IsNot Nothing AndAlso aWriteData.Length >= 256 AndAlso iBytesToWrite >= 256 Then
               'Hack
               Dim writedata(255) As Byte
               Array.Copy(aWriteData, 0, writedata, 0, 256)

               oResult = BeginParameterDownload(IControlBox.EnumParameterType.PARAMETER_GLOBAL)
               If oResult.IsError = False Then
                  oResult = SetMTA(IControlBox.EnumDataLocation.PARAMETER_GLOBAL, 0, writedata.Length, True, bRequestCRC6)
                  If oResult.IsError = False Then
                     oResult = PDPDownload(writedata, writedata.Length, bRequestCRC6)
                     If oResult.IsError = False Then
                        oResult = ParameterCommit(IControlBox.EnumParameterType.PARAMETER_GLOBAL, bAvoidS0:=False)
                        If oResult.IsError Then
                           ShowVerboseDebugMessage("DownloadParameterGlobal: ParameterCommit (1) returned error: " & oResult.ToString, -1)
                        End If
                     Else
                        ShowVerboseDebugMessage("DownloadParameterGlobal: PDPDownload (1) returned error: " & oResult.ToString, -1)
                     End If
                  Else
                     ShowVerboseDebugMessage("DownloadParameterGlobal: SetMTA (1) returned error: " & oResult.ToString, -1)
                  End If
               Else
                  ShowVerboseDebugMessage("DownloadParameterGlobal: BeginParameterDownload (1) returned error: " & oResult.ToString, -1)
               End If

               ' If the first block fails, the second block is never attempted.
               If oResult.IsError Then Return oResult

               If aWriteData IsNot Nothing AndAlso aWriteData.Length >= 512 AndAlso iBytesToWrite = 512 Then
                  'Hack
                  Dim writedata2(255) As Byte
                  Array.Copy(aWriteData, 256, writedata2, 0, 256)

                  oResult = BeginParameterDownload(IControlBox.EnumParameterType.PARAMETER_GLOBAL)
                  If oResult.IsError = False Then
                     oResult = SetMTA(IControlBox.EnumDataLocation.PARAMETER_GLOBAL, 256, writedata2.Length, True, bRequestCRC6)
                     If oResult.IsError = False Then
                        oResult = PDPDownload(writedata2, writedata2.Length, bRequestCRC6)
                        If oResult.IsError = False Then
                           oResult = ParameterCommit(IControlBox.EnumParameterType.PARAMETER_GLOBAL, bAvoidS0:=False)
                           If oResult.IsError Then
                              ShowVerboseDebugMessage("DownloadParameterGlobal: ParameterCommit (2) returned error: " & oResult.ToString, -1)
                           End If
                        Else
                           ShowVerboseDebugMessage("DownloadParameterGlobal: PDPDownload (2) returned error: " & oResult.ToString, -1)
                        End If
                     Else
                        ShowVerboseDebugMessage("DownloadParameterGlobal: SetMTA (2) returned error: " & oResult.ToString, -1)
                     End If
                  Else
                     ShowVerboseDebugMessage("DownloadParameterGlobal: BeginParameterDownload (2) returned error: " & oResult.ToString, -1)
                  End If
               End If
            Else
               oResult = New SCommunicationError(ECommunicationError.ERROR_PARAMETERS_INVALID)
               ShowVerboseDebugMessage("DownloadParameterGlobal: invalid data", -1)
            End If
         Else
            ' Other devices get one cycle covering the whole array at address 0; the length comes
            ' from aWriteData.Length, not from iBytesToWrite.
            oResult = BeginParameterDownload(IControlBox.EnumParameterType.PARAMETER_GLOBAL)
            If oResult.IsError = False Then
               oResult = SetMTA(IControlBox.EnumDataLocation.PARAMETER_GLOBAL, 0, aWriteData.Length, True, bRequestCRC6)
               If oResult.IsError = False Then
                  oResult = PDPDownload(aWriteData, aWriteData.Length, bRequestCRC6)
                  If oResult.IsError = False Then
                     oResult = ParameterCommit(IControlBox.EnumParameterType.PARAMETER_GLOBAL, bAvoidS0:=False)
                     If oResult.IsError Then
                        ShowVerboseDebugMessage("DownloadParameterGlobal: ParameterCommit (2) returned error: " & oResult.ToString, -1)
                     End If
                  Else
                     ShowVerboseDebugMessage("DownloadParameterGlobal: PDPDownload (2) returned error: " & oResult.ToString, -1)
                  End If
               Else
                  ShowVerboseDebugMessage("DownloadParameterGlobal: SetMTA (2) returned error: " & oResult.ToString, -1)
               End If
            Else
               ShowVerboseDebugMessage("DownloadParameterGlobal: BeginParameterDownload (2) returned error: " & oResult.ToString, -1)
            End If
         End If

         Return oResult
      End Function

      ''' <summary>
      ''' The single sub byte selects the memory: 0 for global, 1 for adaptive and 2 for factory or
      ''' production, with bRev17Fix devices using 1 for global. Other types are refused before
      ''' anything is sent.
      ''' </summary>
      Public Overrides Function BeginParameterDownload(EParameterType As IControlBox.EnumParameterType) As SCommunicationError
         Dim bX As Byte
         Select Case EParameterType
            Case IControlBox.EnumParameterType.PARAMETER_GLOBAL
               If Rev17Fix Then
                  bX = 1
               Else
                  bX = 0
               End If
            Case IControlBox.EnumParameterType.PARAMETER_ADAPTIVE
               bX = 1
            Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
               bX = 2
            Case Else
               Return New SCommunicationError(ECommunicationError.ERROR_MEMORY_TYPE_NOT_SUPPORTED)
         End Select
         Return PDPCommand(enumCommandRequests.BeginParameterDownload, New Byte() {bX})
      End Function

      ''' <summary>
      ''' Uses the same memory selector as BeginParameterDownload, so both ends of a cycle name the
      ''' same area.
      ''' </summary>
      Public Overrides Function ParameterCommit(EParameterType As IControlBox.EnumParameterType, bAvoidS0 As Boolean) As SCommunicationError
         Dim bX As Byte
         Select Case EParameterType
            Case IControlBox.EnumParameterType.PARAMETER_GLOBAL
               If Rev17Fix Then
                  bX = 1
               Else
                  bX = 0
               End If
            Case IControlBox.EnumParameterType.PARAMETER_ADAPTIVE
               bX = 1
            Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
               bX = 2
            Case Else
               Return New SCommunicationError(ECommunicationError.ERROR_MEMORY_TYPE_NOT_SUPPORTED)
         End Select
         Return PDPCommand(enumCommandRequests.CommmitParameterDownload, New Byte() {bX})
      End Function

      ''' <summary>
      ''' Prepares an ID read with one frame: E0, ID high and low, offset high and low, then the
      ''' byte count. The CRC6 is not sent; it is kept for the reply check and handed back for
      ''' PDPUpload. bRev17Fix devices leave the frame's first byte out of the CRC, using 40 bits
      ''' instead of 48.
      ''' </summary>
      Private Function SetMTA(enAddress As enCBIDData, iBytesToRead As Integer, iOffset As Integer, ByRef bCRC6Request As Byte) As SCommunicationError

         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim aRequestPackage(PDPPackageSize - 1) As Byte
         Dim aResponsePackage(PDPPackageSize - 1) As Byte

         ' Build command package (without checksum)
         aRequestPackage(0) = ID_READ_REQUEST
         aRequestPackage(1) = (CInt(enAddress) And &HFF00I) >> 8
         aRequestPackage(2) = CInt(enAddress) And &HFF
         aRequestPackage(3) = (iOffset And &HFF00) >> 8
         aRequestPackage(4) = iOffset And &HFF
         aRequestPackage(5) = iBytesToRead
         Dim aForCRC() As Byte
         If bRev17Fix Then
            ReDim aForCRC(4)
            Array.Copy(aRequestPackage, 1, aForCRC, 0, 5)
            bCRC6Request = CRC6_CDMA2000_A(aForCRC, aForCRC.Length * 8)
         Else
            ReDim aForCRC(5)
            Array.Copy(aRequestPackage, 0, aForCRC, 0, 6)
            bCRC6Request = CRC6_CDMA2000_A(aForCRC, aForCRC.Length * 8)
         End If

         ' Send the command
         oResult = TransferData(aRequestPackage, PDPPackageSize, aResponsePackage, PDPPackageSize)

         If oResult.IsError Then
            Return oResult
         Else
            ' An authentication challenge takes the place of the status reply. After a successful
            ' unlock the method reports success without checking any CRC.
            If aResponsePackage(0) = AUTHENTIFY_RESPONSE Then
               oResult = UnlockProtectedRessource(aResponsePackage)
               If Not oResult.IsError Then
                  GoTo getout
               End If
               Return oResult
            Else
               ' A reply with any other first byte is accepted without checks. For a status reply,
               ' the top two bits of byte 1 are masked off, as in data frames where they hold the
               ' frame counter, and byte 2 must be READ_WRITE_RESPONSE_OK.
               If aResponsePackage(0) = READ_WRITE_RESPONSE Then
                  If (aResponsePackage(1) And &H3F) <> bCRC6Request Then
                     Return New SCommunicationError(ECommunicationError.ERROR_CELLSTORE_DATA_CRC_CHECK_FAILED, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
                  End If
                  If aResponsePackage(2) <> READ_WRITE_RESPONSE_OK Then
                     Return New SCommunicationError(ECommunicationError.ERROR_CELLSTORE_DATA_CRC_CHECK_FAILED, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
                  End If
               End If
            End If
         End If

getout:

         If oResult.IsError Then
            Return oResult
         End If

         Return New SCommunicationError(ECommunicationError.NO_ERROR)
      End Function

      ''' <summary>
      ''' Announces a memory access in two frames. The E1 frame carries the location and address;
      ''' the E2 frame carries the CRC6, the write flag and a 16-bit byte count, high byte first.
      ''' </summary>
      Private Function SetMTA(enLocation As IControlBox.EnumDataLocation, lAddress As Long, iBytesToReadWrite As Integer, bWrite As Boolean, ByRef bCRC6Request As Byte, Optional iOffset As Integer = 0) As SCommunicationError

         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim aRequestPackage(PDPPackageSize - 1) As Byte
         Dim aRequestPackage2(PDPPackageSize - 1) As Byte
         Dim aResponsePackage(PDPPackageSize - 1) As Byte

         ' Build command package (without checksum)
         aRequestPackage(0) = ADDRESS_READ_WRITE_1
         ' Byte 1 carries the numeric value of the location enum.
         aRequestPackage(1) = CInt(enLocation)
         Dim aForCRC() As Byte
         ' For the ID location, bytes 2-3 hold a 16-bit address and bytes 4-5 hold the offset,
         ' both high byte first. For other locations, bytes 3-5 hold address bits 16-23, 8-15 and
         ' 0-7.
         Select Case enLocation
            Case IControlBox.EnumDataLocation.ID
               aRequestPackage(2) = (lAddress And &HFF00&) >> 8
               aRequestPackage(3) = lAddress And &HFF

               aRequestPackage(4) = (iOffset And &HFF00) >> 8
               aRequestPackage(5) = iOffset And &HFF

            Case Else
               aRequestPackage(2) = (lAddress And &HFF000000) >> 32
               aRequestPackage(3) = (lAddress And &HFF0000) >> 16
               aRequestPackage(4) = (lAddress And &HFF00&) >> 8
               aRequestPackage(5) = lAddress And &HFF
         End Select

         ' For bRev17Fix devices the CRC covers only bytes 1-5 of the first frame (40 bits), even
         ' though the buffer holds nine bytes. For other devices it first covers all six bytes (48
         ' bits), and bytes 6-10 of the buffer are filled further down.
         If bRev17Fix Then
            ReDim aForCRC(8)
            Array.Copy(aRequestPackage, 1, aForCRC, 0, 5)
            bCRC6Request = CRC6_CDMA2000_A(aForCRC, 40)
         Else
            ReDim aForCRC(10)
            Array.Copy(aRequestPackage, 0, aForCRC, 0, 6)
            bCRC6Request = CRC6_CDMA2000_A(aForCRC, 48)
         End If

         aRequestPackage2(0) = ADDRESS_READ_WRITE_2
         ' The CRC placed in the frame here covers the first frame only, because it is computed
         ' before the recalculation below.
         aRequestPackage2(1) = bCRC6Request
         aRequestPackage2(2) = If(bWrite, 1, 0)
         aRequestPackage2(3) = (iBytesToReadWrite And &HFF00) >> 8
         aRequestPackage2(4) = iBytesToReadWrite And &HFF
         aRequestPackage2(5) = 0

         If Not bRev17Fix Then
            '' include ReadWriteResponse Data in CRC6 calculation
            '' BUT ONLY IF REVISION is R18 or higher (PDB00098-01-24)
            aForCRC(6) = aRequestPackage2(0)
            Array.Copy(aRequestPackage2, 2, aForCRC, 7, 4)
            ' Recomputed over all 11 bytes (88 bits): the six bytes of the first frame, the E2
            ' command byte and bytes 2-5 of the second frame, leaving out its CRC byte. The status
            ' reply and the data frames are checked against this value.
            bCRC6Request = CRC6_CDMA2000_A(aForCRC, aForCRC.Length * 8)
         End If

         ' Send the command
         oResult = TransferData(aRequestPackage, PDPPackageSize, Nothing, 0)
         ' The first frame expects no reply and its result is overwritten here, so only errors of
         ' the second exchange are seen.
         oResult = TransferData(aRequestPackage2, PDPPackageSize, aResponsePackage, PDPPackageSize)

         If oResult.IsError Then
            Return oResult
         Else
            ' Reply handling is the same as in the ID overload, except that a CRC mismatch is
            ' reported as ERROR_ALGORITHM_CHECKSUM_MISSMATCH and a bad status code is logged.
            If aResponsePackage(0) = AUTHENTIFY_RESPONSE Then
               oResult = UnlockProtectedRessource(aResponsePackage)
               If Not oResult.IsError Then
                  GoTo getout
               End If
               Return oResult
            Else
               If aResponsePackage(0) = READ_WRITE_RESPONSE Then
                  If (aResponsePackage(1) And &H3F) <> bCRC6Request Then
                     Return New SCommunicationError(ECommunicationError.ERROR_ALGORITHM_CHECKSUM_MISSMATCH, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
                  End If
                  If aResponsePackage(2) <> READ_WRITE_RESPONSE_OK Then
                     ShowVerboseDebugMessage("Receive ReadWrite-Response wiht ErrorCode: " & CType(aResponsePackage(2), ControlBoxXCP.EnumXCPErrorPacketCode).ToString & " (" & aResponsePackage(2).ToString("X2") & ")", -1)
                     Return New SCommunicationError(ECommunicationError.ERROR_CELLSTORE_DATA_CRC_CHECK_FAILED, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
                  End If
               End If
            End If
         End If

getout:

         If oResult.IsError Then
            Return oResult
         End If

         Return New SCommunicationError(ECommunicationError.NO_ERROR)
      End Function

      ''' <summary>
      ''' Challenge type 0 carries a 32-bit challenge in bytes 2-5, most significant first.
      ''' Reversing lets BitConverter read it on a little-endian host, so 12 34 56 78 gives
      ''' 0x12345678. Any other type returns ERROR_NO_PARTIAL_DATA_RECEIVED.
      ''' </summary>
      Private Function UnlockProtectedRessource(aAuthentifyPackage As Byte()) As SCommunicationError
         Dim iChallengeType As Integer = aAuthentifyPackage(1)

         If iChallengeType = 0 Then
            Dim aData(3) As Byte
            Array.Copy(aAuthentifyPackage, 2, aData, 0, 4)
            Array.Reverse(aData)

            Dim iChallenge As UInt32 = BitConverter.ToUInt32(aData, 0)
            Return UnlockProtectedRessource(iChallenge)
         End If

         Return New SCommunicationError(ECommunicationError.ERROR_NO_PARTIAL_DATA_RECEIVED)
      End Function

      ''' <summary>
      ''' Overridable hook; in this class every unlock fails with ERROR_FUNCTION_NOT_IMPLEMENTED, so
      ''' SetMTA returns that error whenever the device sends E6.
      ''' </summary>
      Protected Overridable Function UnlockProtectedRessource(iChallenge As UInt32) As SCommunicationError
         Return New SCommunicationError(ECommunicationError.ERROR_FUNCTION_NOT_IMPLEMENTED)
      End Function

      ''' <summary>
      ''' Reads data frames after SetMTA; each TransferData call sends nothing and receives one
      ''' frame. In a READ_DATA frame, byte 1 must equal the request CRC6 plus a 2-bit frame counter
      ''' in the top bits, and bytes 2-5 go to aReadData at offset i * 4. A status frame with the
      ''' plain CRC and READ_WRITE_RESPONSE_OK must follow the data.
      ''' </summary>
      Private Function PDPUpload(ByRef aReadData() As Byte, iBytesToRead As Integer, bRequestCRC6 As Byte) As SCommunicationError

         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim aResponsePackage(PDPPackageSize - 1) As Byte
         Dim i As Integer
         Dim bCrc6Response As Byte

         ' One frame is sent per 4-byte payload, rounded up: 256 bytes gives 64 frames, i =
         ' 0..63, and so does 254, whose last frame carries 2 bytes. For 0 bytes the loop does
         ' not run.
         Dim iPackages As Integer = Math.Ceiling(iBytesToRead / PDPPayloadSize) - 1
         For i = 0 To iPackages
            Dim abEmpty(-1) As Byte
            oResult = TransferData(abEmpty, 0, aResponsePackage, PDPPackageSize)
            If oResult.IsError Then Exit For

            ' For example, CRC6 0x15 and frame i = 5 give (5 Mod 4) << 6 = 0x40, so 0x55 is
            ' expected. The counter wraps every four frames, and the sum always fits in a byte.
            bCrc6Response = ((i Mod 4) << 6) + bRequestCRC6
            ' A status frame that arrives where data is expected ends the read with an error.
            If aResponsePackage(0) = READ_WRITE_RESPONSE Then
               ShowVerboseDebugMessage("Receive ReadWrite-Response wiht ErrorCode: " & CType(aResponsePackage(2), ControlBoxXCP.EnumXCPErrorPacketCode).ToString & " (" & aResponsePackage(2).ToString("X2") & ")", -1)
               Return New SCommunicationError(ECommunicationError.ERROR_ALGORITHM_CHECKSUM_MISSMATCH, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
            ElseIf aResponsePackage(0) = READ_DATA Then
               If aResponsePackage(1) = bCrc6Response Then
                  ' The last frame copies only the remainder, for example 2 bytes for a 254-byte
                  ' read; the destination must hold at least iBytesToRead bytes.
                  Array.Copy(aResponsePackage, 2, aReadData, i * PDPPayloadSize, If(i * PDPPayloadSize + PDPPayloadSize < iBytesToRead, PDPPayloadSize, iBytesToRead - i * PDPPayloadSize))
               Else
                  Return New SCommunicationError(ECommunicationError.ERROR_CELLSTORE_DATA_CRC_CHECK_FAILED, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
               End If
            Else
               ' Frames with any other first byte are logged and skipped; that slot of aReadData
               ' stays unfilled while the loop moves on.
               ShowVerboseDebugMessage("Shouldn't receive this pdp-cmd: " & aResponsePackage(0).ToString("X2"), -1)
            End If
         Next i
         If oResult.IsError Then
            Return oResult
         End If

         Dim abEmpty2(-1) As Byte
         oResult = TransferData(abEmpty2, 0, aResponsePackage, PDPPackageSize)
         If oResult.IsError Then Return oResult

         ' The closing status frame carries the plain request CRC without counter bits and must
         ' report READ_WRITE_RESPONSE_OK.
         If aResponsePackage(0) <> READ_WRITE_RESPONSE Then
            Return New SCommunicationError(ECommunicationError.ERROR_ALGORITHM_CHECKSUM_MISSMATCH, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
         End If

         If aResponsePackage(1) <> bRequestCRC6 Then
            Return New SCommunicationError(ECommunicationError.ERROR_CELLSTORE_DATA_CRC_CHECK_FAILED, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
         End If

         If aResponsePackage(2) <> READ_WRITE_RESPONSE_OK Then
            ShowVerboseDebugMessage("Receive ReadWrite-Response wiht ErrorCode: " & CType(aResponsePackage(2), ControlBoxXCP.EnumXCPErrorPacketCode).ToString & " (" & aResponsePackage(2).ToString("X2") & ")", -1)
            Return New SCommunicationError(ECommunicationError.ERROR_CELLSTORE_DATA_CRC_CHECK_FAILED, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
         End If

         ' Reports the buffer length, not the frame count, as the number of bytes affected.
         Return New SCommunicationError(ECommunicationError.NO_ERROR, aReadData.Length)
      End Function

      ''' <summary>
      ''' Counterpart of PDPUpload for writes. Each WRITE_DATA frame carries the counter-tagged CRC
      ''' in byte 1 and up to four payload bytes and is sent without waiting for a reply; one status
      ''' frame is read at the end.
      ''' </summary>
      Private Function PDPDownload(ByRef aWriteData() As Byte, iBytesToWrite As Integer, bRequestCRC6 As Byte) As SCommunicationError

         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim aRequestPackage(PDPPackageSize - 1) As Byte
         Dim aResponsePackage(PDPPackageSize - 1) As Byte
         Dim bCrc6Response As Byte
         Dim aRequestPackage2(PDPPackageSize - 1) As Byte
         Dim i As Integer


         Dim iPackages As Integer = Math.Ceiling(iBytesToWrite / PDPPayloadSize) - 1
         For i = 0 To iPackages
            ' A new zero-filled frame on each pass pads a short last frame. For example, 10 bytes
            ' give three frames, and the last holds two data bytes and two zeros.
            aRequestPackage = New Byte(PDPPackageSize - 1) {}
            bCrc6Response = ((i Mod 4) << 6) + bRequestCRC6
            aRequestPackage(0) = WRITE_DATA
            aRequestPackage(1) = bCrc6Response
            Array.Copy(aWriteData, i * PDPPayloadSize, aRequestPackage, 2, If(i * PDPPayloadSize + PDPPayloadSize < iBytesToWrite, PDPPayloadSize, iBytesToWrite - i * PDPPayloadSize))
            oResult = TransferData(aRequestPackage, PDPPackageSize, Nothing, 0)
            ' A send error ends the loop, but the status read below still runs, and its result
            ' replaces this error.
            If oResult.IsError Then Exit For
         Next i

         oResult = TransferData(Nothing, 0, aResponsePackage, PDPPackageSize)
         If oResult.IsError Then Return oResult

         If aResponsePackage(0) <> READ_WRITE_RESPONSE Then
            Return New SCommunicationError(ECommunicationError.ERROR_ALGORITHM_CHECKSUM_MISSMATCH, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
         End If

         If aResponsePackage(1) <> bRequestCRC6 Then
            Return New SCommunicationError(ECommunicationError.ERROR_CELLSTORE_DATA_CRC_CHECK_FAILED, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
         End If

         If aResponsePackage(2) <> READ_WRITE_RESPONSE_OK Then
            Return New SCommunicationError(ECommunicationError.ERROR_CELLSTORE_DATA_CRC_CHECK_FAILED, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponsePackage))
         End If

         Return New SCommunicationError(ECommunicationError.NO_ERROR, iBytesToWrite)
      End Function
#End Region

#Region "Static"
      ''' <summary>
      ''' Saves every port setting the search may change, prepares LIN master mode and runs the
      ''' search. The Finally block restores the saved settings on every path, including errors and
      ''' exceptions.
      ''' </summary>
      Public Shared Function Search4Slaves(ByRef iPDPCount As Integer, oSerial As IPortWrapper, ByRef oResult As IMultiDeviceControlbox.EnumMultiDeviceError) As SCommunicationError

         Dim bDtrEnableMem As Boolean = oSerial.DtrEnable
         Dim iBaudRateMem As Integer = oSerial.BaudRate
         Dim oParityMem As SerialPortWrapper.EParity = oSerial.Parity
         Dim iDataBitsMem As Integer = oSerial.DataBits
         Dim oStopBitsMem As SerialPortWrapper.EStopBits = oSerial.StopBits
         Dim iReadTimeoutMem As Integer = oSerial.ReadTimeout
         Dim iWriteTimeoutMem As Integer = oSerial.WriteTimeout
         Dim enOpModeMem As IPortWrapper.EPortMode = oSerial.ActivePortMode
         Try
            Dim oInitResult As SCommunicationError

            oInitResult = InitSerialInterface(oSerial, TIMEOUT_READ, TIMEOUT_WRITE)
            If oInitResult.IsError Then Return oInitResult

            Return Search4SlavesInternal(iPDPCount, oSerial, oResult)
         Finally
            oSerial.DtrEnable = bDtrEnableMem
            oSerial.BaudRate = iBaudRateMem
            oSerial.Parity = oParityMem
            oSerial.DataBits = iDataBitsMem
            oSerial.StopBits = oStopBitsMem
            oSerial.ReadTimeout = iReadTimeoutMem
            oSerial.WriteTimeout = iWriteTimeoutMem
            oSerial.ActivePortMode = enOpModeMem
         End Try
      End Function
      ''' <summary>
      ''' Sends one IsAlive command frame straight onto the bus and counts a reply whose bytes 2-3
      ''' are RESPONSE_CMD and IsAlive. Only one reply is read, so iPDPCount ends as 0 or 1 on
      ''' success.
      ''' </summary>
      Private Shared Function Search4SlavesInternal(ByRef iPDPCount As Integer, oSerial As IPortWrapper, ByRef oResult As IMultiDeviceControlbox.EnumMultiDeviceError) As SCommunicationError
         Dim bX() As Byte = {}
         Dim oResult2 As Integer
         Dim bufferList(LINPackageSize - 1) As Byte
         If Not TypeOf oSerial Is ISharedPortWrapperLIN Then
            Return New SCommunicationError(ECommunicationError.ERROR_SERIAL_PORT_CAN_NOT_BE_USED)
         End If

         With CType(oSerial, ISharedPortWrapperLIN)
            iPDPCount = 0
            Dim r As New System.Random()
            bufferList(0) = CByte(r.Next(255))
            bufferList(1) = &H0
            ' Bytes 2-3 form the same REQUEST_CMD and IsAlive pair that PDPCommand would build;
            ' the last four bytes stay zero.
            bufferList(2) = &HEE
            bufferList(3) = &H7F

            oResult2 = .Write(SEND_ADDRESS, bufferList, 0, LINPackageSize)
            If oResult2 < 0 Then Return New SCommunicationError(ECommunicationError.ERROR_IO_WRITE_OPERATION_FAULT)

            oResult2 = .Read(RECEIVE_ADDRESS, bX, 0, LIN_PACKAGE_SIZE)
            ' Two nodes answering at once show up as a bus collision. It is reported as a
            ' duplicate node address before the read result is looked at.
            If (.BusCollisionDetected) Then
               oResult = IMultiDeviceControlbox.EnumMultiDeviceError.DUPLICATE_NODE_ADDRESS_ERROR
               Return New SCommunicationError(ECommunicationError.ERROR_MULTIDEVICE_LIN_ADDRESS_COLLISION_ON_BUS)
            End If
            If oResult2 < 0 Then Return New SCommunicationError(ECommunicationError.ERROR_IO_WRITE_OPERATION_FAULT)
            ' bX starts empty, so this check passes only if the port's Read leaves a frame of
            ' eight or more bytes in it.
            If bX.Length < 8 Then Return New SCommunicationError(ECommunicationError.ERROR_NO_DATA_RECEIVED, bX.Length)

            If bX(2) = &HEF AndAlso bX(3) = &H7F Then
               ' Slave is found.
               iPDPCount += 1
            End If
            Return New SCommunicationError(ECommunicationError.NO_ERROR, iPDPCount)
         End With
      End Function
#End Region

#End Region

      ''' <summary>
      ''' The short overloads fill in an empty sub-command array and no expected data, ending in the
      ''' four-argument version.
      ''' </summary>
      Private Function PDPCommand(enCommand As enumCommandRequests) As SCommunicationError
         Return PDPCommand(enCommand, 0, Nothing)
      End Function
      Private Function PDPCommand(enCommand As enumCommandRequests, aSubCmds As Byte()) As SCommunicationError
         Return PDPCommand(enCommand, aSubCmds, 0, Nothing)
      End Function
      Private Function PDPCommand(enCommand As enumCommandRequests, iSubBytesToReceive As Integer, ByRef aReceivedData() As Byte) As SCommunicationError
         Return PDPCommand(enCommand, New Byte() {}, iSubBytesToReceive, aReceivedData)
      End Function
      ''' <summary>
      ''' Sends REQUEST_CMD, the command byte and up to four sub bytes (the rest zero) in one frame,
      ''' then waits for one reply. The reply must start with RESPONSE_CMD and echo the expected
      ''' response code. iSubBytesToReceive bytes from offset 2 are then copied into a newly sized
      ''' aReceivedData. Every mismatch is reported as ERROR_ALGORITHM_CHECKSUM_MISSMATCH.
      ''' </summary>
      Private Function PDPCommand(enCommand As enumCommandRequests, aSubCmds As Byte(), iSubBytesToReceive As Integer, ByRef aReceivedData() As Byte) As SCommunicationError
         Dim oResult As New SCommunicationError(ECommunicationError.NO_ERROR)
         Dim aRequestPackage(PDPPackageSize - 1) As Byte
         Dim aResponsePackage(PDPPackageSize - 1) As Byte

         ' For example, five sub bytes would exceed the four payload bytes, so they are refused
         ' before anything is sent.
         If aSubCmds.Length > PDPPackageSize - 2 Then
            Return New SCommunicationError(ECommunicationError.ERROR_PARAMETER_OUT_OF_BOUND)
         End If

         ' Build command package (without checksum)
         aRequestPackage(0) = REQUEST_CMD
         aRequestPackage(1) = CByte(enCommand)
         If aSubCmds.Length > 0 Then
            Array.Copy(aSubCmds, 0, aRequestPackage, 2, aSubCmds.Length)
         End If

         ' Send the command
         oResult = TransferData(aRequestPackage, PDPPackageSize, aResponsePackage, PDPPackageSize)

         If oResult.IsError Then
            Return oResult
         End If

         ' The download, commit and bootloader commands, and any command without its own reply
         ' code, must be answered with ACK.
         Dim eExpectedResponse As enumCommandResponse
         Select Case enCommand
            Case enumCommandRequests.IsAlive
               eExpectedResponse = enumCommandResponse.IsAlive
            Case enumCommandRequests.GoToBootloader, enumCommandRequests.BeginParameterDownload, enumCommandRequests.CommmitParameterDownload
               eExpectedResponse = enumCommandResponse.ACK
            Case enumCommandRequests.PDPVersionAndIdentification
               eExpectedResponse = enumCommandResponse.PDPVersionAndIdentification
            Case enumCommandRequests.DUT
               eExpectedResponse = enumCommandResponse.DUT
            Case Else
               ' All commands that respond with a ack only
               ' they will come all here(sorted by alphabet)
               ' every command that does not reply with just the ack
               ' will need to added seperatly
               eExpectedResponse = enumCommandResponse.ACK
         End Select

         If aResponsePackage(0) = RESPONSE_CMD Then
            If aResponsePackage(1) = eExpectedResponse Then
               If iSubBytesToReceive > 0 Then
                  ' ReDim replaces the caller's array, so the result has exactly
                  ' iSubBytesToReceive bytes; values above four make the copy throw.
                  ReDim aReceivedData(iSubBytesToReceive - 1)
                  Array.Copy(aResponsePackage, 2, aReceivedData, 0, iSubBytesToReceive)
               End If
            Else
               ShowVerboseDebugMessage("PDP command response received with sub-cmd: " & aResponsePackage(1).ToString("X2") & " Excpected: " & CType(eExpectedResponse, Integer).ToString("X2"), -1)
               Return New SCommunicationError(ECommunicationError.ERROR_ALGORITHM_CHECKSUM_MISSMATCH)
            End If
         Else
            Return New SCommunicationError(ECommunicationError.ERROR_ALGORITHM_CHECKSUM_MISSMATCH)
         End If

         Return New SCommunicationError(ECommunicationError.NO_ERROR)
      End Function

      ''' <summary>
      ''' Sole link between the protocol code and the port: LIN ports go to TransferLINData, and
      ''' every other port gets ERROR_INTERFACE_NOT_SUPPORTED_BY_CONNECTED_DEVICE without any I/O.
      ''' </summary>
      Friend Function TransferData(ByRef aDataToSend() As Byte, iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, iDataBytesToReceive As Integer) As SCommunicationError
         If bIsLIN Then
            Return TransferLINData(aDataToSend, iDataBytesToSend, aDataToReceive, iDataBytesToReceive)
         End If
         Return New SCommunicationError(ECommunicationError.ERROR_INTERFACE_NOT_SUPPORTED_BY_CONNECTED_DEVICE)
      End Function

      ''' <summary>
      ''' Wraps one PDP frame in an eight-byte LIN frame (a random byte, 0, then the frame) and
      ''' reads one LIN frame, copying iDataBytesToReceive bytes from its offset 2. A send count of
      ''' zero skips the write, and a receive count of zero skips the read.
      ''' </summary>
      Friend Function TransferLINData(ByRef aDataToSend() As Byte, iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, iDataBytesToReceive As Integer) As SCommunicationError
         Dim iBytesRead, iBytesWritten, iLoop As Integer
         Dim abReceiveBuffer() As Byte = {0}
         Dim abSendBuffer() As Byte = {0}
         Dim bCollision As Boolean = False

         ' ########################################################################
         ' # Read command response
         ' ########################################################################
         For iLoop = 0 To iTransferRetriesData
            ' Check if we need to write something
            If iDataBytesToSend <> 0 Then
               ' Build command package
               Dim r As System.Random = New System.Random()
               ' Sends LIN Byte
               ReDim abSendBuffer(LINPackageSize - 1)
               ' A new Random is created for each send; only the leading byte is random.
               abSendBuffer(0) = CByte(r.Next(255))
               abSendBuffer(1) = &H0
               ' Copies only iDataBytesToSend bytes; up to six fit after the two leading bytes.
               Array.Copy(aDataToSend, 0, abSendBuffer, 2, iDataBytesToSend)

               iBytesWritten = oSerial.Write(SEND_ADDRESS, abSendBuffer, 0, LINPackageSize)
            Else
               iBytesWritten = 0
            End If

            ' Check if we need to read something
            If (iBytesWritten >= 0 AndAlso iDataBytesToReceive <> 0) Then
               ' A read follows only if the write did not report a negative count.
               iBytesRead = oSerial.Read(RECEIVE_ADDRESS, abReceiveBuffer, 0, LINPackageSize)

               If iBytesRead > 0 Then
                  Array.Copy(abReceiveBuffer, 2, aDataToReceive, 0, iDataBytesToReceive)
               End If
            End If

            ' A full eight-byte frame turns the count into the number of payload bytes delivered.
            ' A short frame is flagged as a collision and ends in
            ' ERROR_IO_READ_WRITE_OPERATION_FAULT. A read of zero or fewer bytes is not flagged,
            ' so success is returned and callers rely on their own checks of the reply bytes.
            If iBytesRead > 0 Then
               ' We read something, check the package size
               If iBytesRead = LINPackageSize Then
                  bCollision = False
                  iBytesRead = iDataBytesToReceive
               Else
                  bCollision = True
                  ShowVerboseDebugMessage("TransferData(): Invalid data request", -1)
               End If
            Else
               ' WriteOnly transfer
               ShowVerboseDebugMessage("TransferData(): Transfer without return data to read", 0)
            End If

            ' The loop has no early exit, so it always runs iTransferRetriesData + 1 full
            ' exchanges; with the default of 0 that is exactly one.
            ShowVerboseDebugMessage("TransferData(): Retry " & (iLoop + 1), 0)
         Next

         ' ************************************************************************
         ' * Generate result packet
         ' ************************************************************************
         If (bCollision = True) Then
            Return New SCommunicationError(ECommunicationError.ERROR_IO_READ_WRITE_OPERATION_FAULT)
         Else
            Return New SCommunicationError(ECommunicationError.NO_ERROR, iBytesRead)
         End If
      End Function

      ''' <summary>
      ''' Bitwise CRC over the first iBits bits of aCRCArray, most significant bit first. The 6-bit
      ''' register sits in the upper six bits of a byte: &amp;HFC is an all-ones preset, and
      ''' &amp;H9C is the generator 0x27 shifted left by two. With iBits = 0 no data is processed,
      ''' and the preset 0x3F comes out.
      ''' </summary>
      Private Shared Function CRC6_CDMA2000_A(aCRCArray As Byte(), iBits As Integer) As Byte

         'logical setup
         Dim iBitpointer As Integer = 0
         Dim iBytepointer As Integer = 0
         Dim bCRC6 As Byte = &HFC
         'InitPresetValue Input

         While iBits <> 0
            ' Every eighth step XORs the next data byte into the register, and its bits are then
            ' shifted out one per step. An iBits that is not a multiple of 8 processes only the
            ' leading bits of the last byte.
            If iBitpointer = 0 Then
               iBitpointer = 7
               bCRC6 = bCRC6 Xor aCRCArray(iBytepointer)
               iBytepointer += 1
            Else
               iBitpointer -= 1
            End If

            Dim bTmpByte As Byte = 0         'all bits are shifted out of the register
            If (bCRC6 And &H80) <> 0 Then         'bit will be shifted out
               bTmpByte = &H9C
            Else
               bTmpByte = &H0               'no bit will be shifted out
            End If

            ' Shifting left drops bit 7; when that bit was set, the XOR with the generator reduces
            ' the register.
            bCRC6 = (bCRC6 << 1) Xor bTmpByte
            iBits -= 1
         End While


         ' For whole bytes the two low bits are zero by now; the shift brings the CRC down into
         ' the range 0 to 63.
         Return ((bCRC6 >> 2) And &H3F)

      End Function

   End Class
End Namespace
