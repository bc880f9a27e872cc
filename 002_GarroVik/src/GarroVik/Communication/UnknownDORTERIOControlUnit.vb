' Implements the host side of a serial command protocol for a family of handset and power-supply
' control units, as an abstract ControlBox whose subclasses supply IsAlive and GetVersion. Read,
' Write, ReadID, EnterBootloader and the version queries all build a packet and pass it to
' TransferData. TransferData appends an XOR checksum, checks the reply's length nibble and
' checksum, and retries. It sends through TransferRawPacket, which flushes the port, writes, waits
' in WaitForBytesReceived and reads, with its own retries. Each packet's length is taken from the
' low nibble of its first byte. The port wrapper, timeouts and retry counters are shared instance
' state: InitSerialInterface configures the port, and IsAlive shortens the timeout and retries for
' its probe and then restores them.
Option Explicit On
Option Strict On

Imports System.ComponentModel

Imports System.Management
Imports Lipowsky.LIN.LinDevice
Imports Lipowsky.LIN

Namespace GarroVik.Communication

    ''' <summary>Base class for DORTERIO-protocol Control-Unit devices.
    ''' Copy this file, rename it and change the CMD_*-values to communicate 
    ''' with a DORTERIO-protocol device as follows:
    ''' -> rename class to new DORTERIO-device name, rename constructor and GetVersion()
    ''' -> in InitSerialInterfaceInternal() write the default settings of a device
    ''' -> set the command packets CMD_* and refer to manual or to already implemented units to correct them accordingly
    ''' </summary>
    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public MustInherit Class UnknownDORTERIOControlUnit

        Inherits ControlBox

        ''' <summary>
        ''' Only RECEIVE_THREAD_SLEEP_TIME is used for polling here; WAIT_THREAD_SLEEP_TIME, value
        ''' 10, serves in TransferData as the upper bound on the number of bytes it will send.
        ''' </summary>
        Protected Const WAIT_THREAD_SLEEP_TIME As Integer = 10
        Protected Const RECEIVE_THREAD_SLEEP_TIME As Integer = 5

        ''' <summary>
        ''' Default read and write timeouts in ms, copied into iTimeoutRead and iTimeoutWrite;
        ''' TIMEOUT_CONNECTION_CHECK replaces the read timeout while IsAlive probes the device.
        ''' </summary>
        Protected Const TIMEOUT_READ As Integer = 100
        Protected Const TIMEOUT_WRITE As Integer = 100
        Protected Const TIMEOUT_CONNECTION_CHECK As Integer = 100
        Protected Const TIMEOUT_PARAMETER_COMMIT As Integer = 1000

        ''' <summary>
        ''' Retry counts are extra attempts: each loop runs from 0 to the count, so it makes count+1
        ''' passes. The defaults give one raw send per data attempt and three data attempts per
        ''' TransferData call.
        ''' </summary>
        Protected Const TRANSFER_RETRIES_RAW_PACKET As Integer = 0
        Protected Const TRANSFER_RETRIES_DATA As Integer = 2
        Protected Const TRANSFER_RETRIES_CONNECTION_CHECK As Integer = 5

        Friend Const DISCONNECT_DELAY As Integer = 500

        Public Const C_OVERALL_PARAMETER_IMAGE_SIZE As Integer = 254
        Friend Const C_MAGICNUMBER As Byte = &HCA

        ''' <summary>
        ''' Device-type codes sent as the third byte of ID queries and expected back in the reply.
        ''' The &amp;H8x values are not sent as such; CMD_GET_ID sends them as HSTOUCH with a
        ''' sub-variant byte.
        ''' </summary>
        Public Enum EControlTypeID As Byte
            HSTOUCH = &H1
            WIFI = &H2
            OTHER = &H3
            HSCLAZ = &H4
            POWERSUPPLY = &H5

            HSTOUCH2 = &H81
            HSTOUCHGD = &H82
        End Enum

        ' protocol definitions
        Protected CMD_GET_ID_2DIGITS As New Dictionary(Of EControlTypeID, Byte()) From {
            {EControlTypeID.HSTOUCH, New Byte() {&H93, &H16, 1}},
            {EControlTypeID.WIFI, New Byte() {&H93, &H16, 2}},
            {EControlTypeID.OTHER, New Byte() {&H93, &H16, 3}},
            {EControlTypeID.HSCLAZ, New Byte() {&H93, &H16, 4}}}
        ''' <summary>
        ''' Instance field initializers run in declaration order, so each *_LENGTH is computed after
        ''' its array exists. Packet length is the low nibble of the first byte: &amp;H93 And
        ''' &amp;HF gives 3. Every entry has the same first byte, so reading the HSTOUCH entry gives
        ''' the length for all of them.
        ''' </summary>
        Protected CMD_GET_ID_2DIGITS_LENGTH As Integer = CMD_GET_ID_2DIGITS(EControlTypeID.HSTOUCH)(0) And &HF

        ''' <summary>
        ''' Each entry pairs the four-byte ID query with the type ID the reply must echo. HSTOUCH2
        ''' and HSTOUCHGD query as HSTOUCH with fourth byte 2 or 3, and their replies are checked
        ''' against HSTOUCH, which GetVersionSimple reads from Item2.
        ''' </summary>
        Protected CMD_GET_ID As New Dictionary(Of EControlTypeID, Tuple(Of Byte(), EControlTypeID)) From {
            {EControlTypeID.HSTOUCH, New Tuple(Of Byte(), EControlTypeID)(New Byte() {&H94, &H16, 1, 1}, EControlTypeID.HSTOUCH)},
            {EControlTypeID.WIFI, New Tuple(Of Byte(), EControlTypeID)(New Byte() {&H94, &H16, 2, 1}, EControlTypeID.WIFI)},
            {EControlTypeID.OTHER, New Tuple(Of Byte(), EControlTypeID)(New Byte() {&H94, &H16, 3, 1}, EControlTypeID.OTHER)},
            {EControlTypeID.HSCLAZ, New Tuple(Of Byte(), EControlTypeID)(New Byte() {&H94, &H16, 4, 1}, EControlTypeID.HSCLAZ)},
            {EControlTypeID.POWERSUPPLY, New Tuple(Of Byte(), EControlTypeID)(New Byte() {&H94, &H16, 5, 1}, EControlTypeID.POWERSUPPLY)},
            {EControlTypeID.HSTOUCH2, New Tuple(Of Byte(), EControlTypeID)(New Byte() {&H94, &H16, 1, 2}, EControlTypeID.HSTOUCH)},
            {EControlTypeID.HSTOUCHGD, New Tuple(Of Byte(), EControlTypeID)(New Byte() {&H94, &H16, 1, 3}, EControlTypeID.HSTOUCH)}}
        ''' <summary>
        ''' &amp;H94 And &amp;HF gives 4 bytes sent before the checksum.
        ''' </summary>
        Protected CMD_GET_ID_LENGTH As Integer = CMD_GET_ID(EControlTypeID.HSTOUCH).Item1(0) And &HF
        ''' <summary>
        ''' Only the two header bytes are stored. Write extends a copy to the 9 bytes given by
        ''' &amp;H99 And &amp;HF: header, count, address high, address low and four data bytes.
        ''' </summary>
        Protected CMD_WRITE As Byte() = {&H99, &H3}
        Protected CMD_WRITE_LENGTH As Integer = Me.CMD_WRITE(0) And &HF
        ''' <summary>
        ''' Read extends a copy to &amp;H95 And &amp;HF = 5 bytes: the two header bytes, a byte
        ''' count and a 16-bit address.
        ''' </summary>
        Protected CMD_READ As Byte() = {&H95, &H4}
        Protected CMD_READ_LENGTH As Integer = Me.CMD_READ(0) And &HF

        Protected CMD_ENTER_BOOTLOADER_DEFAULT As Byte() = {&H93, 5, 1} 'Standard bootloader activation, e.g. for existing hardware
        Protected CMD_ENTER_BOOTLOADER_DEFAULT_LENGTH As Integer = CMD_ENTER_BOOTLOADER_DEFAULT(0) And &HF
        Protected CMD_ENTER_BOOTLOADER_HSCOV As Byte() = {&H93, 5, 2} 'HS/COV-specific bootloader activation to change ID after bootloader start
        Protected CMD_ENTER_BOOTLOADER_HSCOV_LENGTH As Integer = CMD_ENTER_BOOTLOADER_HSCOV(0) And &HF

        ''' <summary>
        ''' ERR_MESSAGE_LENGTH is 5 - 1 = 4. These are the same two leading bytes that TransferData
        ''' tests to recognise an error reply in a 5-byte frame.
        ''' </summary>
        Protected ERR_MESSAGE As Byte() = {&H95, &H80}
        Protected ERR_MESSAGE_LENGTH As Integer = (ERR_MESSAGE(0) And &HF) - 1

        ''' <summary>
        ''' A read answer is 6 bytes once the checksum is removed: two header bytes plus up to four
        ''' data bytes at indexes 2 to 5.
        ''' </summary>
        Protected CMD_ANSWER_READ_OK As Byte() = {&H96, 5}
        Protected CMD_ANSWER_READ_OK_LENGTH As Integer = CMD_ANSWER_READ_OK(0) And &HF

        ''' <summary>
        ''' Write answers are 3 bytes and the third is the status, 0 for success and &amp;HFF for
        ''' failure, so the OK and ERR lengths are equal.
        ''' </summary>
        Protected CMD_ANSWER_WRITE_OK As Byte() = {&H93, &H6, &H0}
        Protected CMD_ANSWER_WRITE_OK_LENGTH As Integer = CMD_ANSWER_WRITE_OK(0) And &HF

        Protected CMD_ANSWER_WRITE_ERR As Byte() = {&H93, &H6, &HFFS}
        Protected CMD_ANSWER_WRITE_ERR_LENGTH As Integer = Me.CMD_ANSWER_WRITE_ERR(0) And &HF

        ''' <summary>
        ''' ID answers are 5 bytes for the 2-digit form and 6 for the 3-digit form. The version
        ''' methods ask for one byte less, because TransferData strips the leading header byte when
        ''' bIncludeLengthByte is False.
        ''' </summary>
        Protected CMD_ANSWER_GET_ID_2DIGITS As Byte() = {&H95, 1}
        Protected CMD_ANSWER_GET_ID_2DIGITS_LENGTH As Integer = CMD_ANSWER_GET_ID_2DIGITS(0) And &HF

        Protected CMD_ANSWER_GET_ID As Byte() = {&H96, 1}
        Protected CMD_ANSWER_GET_ID_LENGTH As Integer = CMD_ANSWER_GET_ID(0) And &HF

        ''' <summary>
        ''' Both bootloader answers are 3 bytes, so one length serves both; EnterBootloader compares
        ''' only against CMD_ANSWER_ENTER_BOOTLOADER.
        ''' </summary>
        Protected CMD_ANSWER_ENTER_BOOTLOADER As Byte() = {&H93, &H7, &H1}
        Protected CMD_ANSWER_ENTER_BOOTLOADER_HSCOV As Byte() = {&H93, &H7, &H0}
        Protected CMD_ANSWER_ENTER_BOOTLOADER_LENGTH As Integer = Me.CMD_ANSWER_ENTER_BOOTLOADER(0) And &HF

        ''' <summary>
        ''' &amp;H96 And &amp;HF gives 6, matching the six array elements.
        ''' </summary>
        Protected CMD_SET_CONNECT_PC As Byte() = {&H96, 17, AscW("@"), AscW("s"), 57, AscW("@")}
        Protected CMD_SET_CONNECT_PC_LENGTH As Integer = CMD_SET_CONNECT_PC(0) And &HF
        Protected CMD_SET_DISCONNECT_PC As Byte() = {&H96, 17, AscW("@"), AscW("@"), AscW("@"), AscW("@")}
        Protected CMD_SET_DISCONNECT_PC_LENGTH As Integer = Me.CMD_SET_DISCONNECT_PC(0) And &HF

        ''' <summary>
        ''' ReadID copies these 3 bytes into a 9-byte buffer (&amp;H99 And &amp;HF) and fills bytes
        ''' 3 to 8 with address, offset and count.
        ''' </summary>
        Protected CMD_READ_TUNNEL As Byte() = {&H99, &HB7, 2}
        Protected CMD_READ_TUNNEL_LENGTH As Integer = Me.CMD_READ_TUNNEL(0) And &HF

        ''' <summary>
        ''' Only the Length of this array, 3, is read. ReadID uses it as the number of bytes ahead
        ''' of the data in a tunnel reply: two header bytes and the checksum check byte at index 2.
        ''' </summary>
        Protected CMD_READ_RECEIVE_DATA As Byte() = {&H90, 41, &H0}


        ''' <summary>
        ''' Set once by the constructor; every transfer, both timeout setters and
        ''' InitSerialInterface use it directly.
        ''' </summary>
        Friend oSerial As IPortWrapper

        ''' <summary>
        ''' Working copies of the timeouts and retry counts; IsAlive changes them through the Friend
        ''' properties and restores them afterwards.
        ''' </summary>
        Protected iTimeoutRead As Integer = TIMEOUT_READ
        Protected iTimeoutWrite As Integer = TIMEOUT_WRITE
        Protected iTransferRetriesRawPacket As Integer = TRANSFER_RETRIES_RAW_PACKET
        Protected iTransferRetriesData As Integer = TRANSFER_RETRIES_DATA

        ''' <summary>
        ''' Subclasses implement these; the protected overloads below that take an EControlTypeID do
        ''' the probing and identification for a given type.
        ''' </summary>
        Public MustOverride Overrides Function IsAlive() As Boolean
        Public MustOverride Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError

        ''' <summary>
        ''' Prefix used by the logging wrappers. C_CONTROLBOX_ENUM and C_DEVICECLASS_TYPE are the
        ''' defaults the public constructor passes on to ControlBox.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "UNKNOWNLDP"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.UnknownHandsetDevice
        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.DORTERIOHandsetDevices

        ''' <summary>
        ''' Logging wrappers that prepend C_DEBUG_NAME and forward to the shared Communication
        ''' helpers; this class logs failures at level -1 and retry messages at level 0.
        ''' </summary>
        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Overloads Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        Private Overloads Shared Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        Private Overloads Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub


        ''' <summary>Creates a new DORTERIO base class instance.</summary>
        ''' <param name="oSerialInterfaceInstance">[optional] Instance of the desired serial interface to use.</param>
        ''' <remarks>You may also use the device-dependant serial-drivers from the corresponding LIN-SDK.</remarks>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)

            ' Supplies the default device class, device enum and name to the shared constructor.
            Me.New(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, "Unknown")
        End Sub


        ''' <summary>Creates a new DORTERIO based ControlBox instance.</summary>
        ''' <param name="oSerialInterfaceInstance">[optional] Instance of the desired serial interface to use.</param>
        ''' <remarks>You may also use the device-dependant serial-drivers from the corresponding LIN-SDK</remarks>
        Protected Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal oDeviceClass As EnumDeviceClass, ByVal oCBType As EnumDevice, ByVal sCBName As String)
            ' The base is initialised first; the port is only stored here, and its settings are
            ' applied in InitSerialInterface.
            MyBase.New(oDeviceClass, oCBType, sCBName)

            Me.oSerial = oSerialInterfaceInstance

        End Sub


        Public Shared ReadOnly Property SupportedDevices As List(Of IControlBox.SDeviceClassification)
            Get

                ' A new list is built on every access, so changes made by one caller do not reach
                ' later calls.
                Return New List(Of IControlBox.SDeviceClassification) From {
                    New IControlBox.SDeviceClassification(EnumDeviceClass.DORTERIOHandsetDevices, enInternalProductType.NotDefined, EnumDevice.HSTOUCH, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.DORTERIOHandsetDevices, enInternalProductType.NotDefined, EnumDevice.HSCLAZ, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.DORTERIOHandsetDevices, enInternalProductType.NotDefined, EnumDevice.HSCOV, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.PowerSupply, enInternalProductType.NotDefined, EnumDevice.LOGICpower, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False)}
            End Get
        End Property


        Public Overrides ReadOnly Property SupportedBootloader As EnumBootloaderClass
            Get
                Return SupportedBootloaderStatic
            End Get
        End Property

        Public Shared ReadOnly Property SupportedBootloaderStatic As EnumBootloaderClass
            Get
                ' Bit flags combined with Or; the instance property returns this same value, so it
                ' can also be queried without an instance.
                Return EnumBootloaderClass.PIC Or EnumBootloaderClass.PIC_HSBUS Or EnumBootloaderClass.LD_HSBUS__STM8
            End Get
        End Property


        ''' <summary>[CAN ONLY] Determines if the connected device is a CAN-device.</summary>
        ''' <returns>True, if the connected device is a CAN-device.</returns>
        Public Property IsCANDevice As Boolean = False

        ''' <summary>[CAN ONLY] Returns the bus type of the connected device.</summary>
        ''' <returns>The bus-type.</returns>
        Public Property BusType As IControlBox.EnumBUSType = IControlBox.EnumBUSType.UNKNOWN

        ''' <summary>Sets or gets the read-timeout value in ms .</summary>
        ''' <value>New read-timeout in ms.</value>
        ''' <returns>Current read-timeout in ms.</returns>
        Friend Property ReadTimeout() As Integer
            Get
                ' return serial-read timeout
                Return iTimeoutRead
            End Get
            Set(ByVal value As Integer)
                ' set serial-read time
                iTimeoutRead = value
                ' Pushes the value to the port at once, so the wrapper and WaitForBytesReceived
                ' (which reads iTimeoutRead) use the same timeout.
                oSerial.ReadTimeout = iTimeoutRead
            End Set
        End Property

        ''' <summary>Sets or gets the write-timeout value in ms .</summary>
        ''' <value>New write-timeout in ms.</value>
        ''' <returns>Current write-timeout in ms.</returns>
        Friend Property WriteTimeout() As Integer
            Get
                ' return serial-write timeout
                Return iTimeoutWrite
            End Get
            Set(ByVal value As Integer)
                ' set serial-write timeout
                iTimeoutWrite = value
                ' Mirrors the value into the port immediately.
                oSerial.WriteTimeout = iTimeoutWrite
            End Set
        End Property

        '''<summary>Sets or gets the number of transfer-retries .</summary>
        ''' <value>New number of transfer-retries.</value>
        ''' <returns>Current number of transfer-retries.</returns>
        Friend Property TransferRetriesRawPacket() As Integer
            Get
                ' get number of transfer-retries
                Return iTransferRetriesRawPacket
            End Get
            Set(ByVal value As Integer)
                ' set number of transfer-retries
                iTransferRetriesRawPacket = value
            End Set
        End Property

        ''' <summary>
        ''' Number of extra TransferData attempts; 0 means a single attempt.
        ''' </summary>
        Friend Property TransferRetriesData() As Integer
            Get
                ' get number of transfer-retries
                Return iTransferRetriesData
            End Get
            Set(ByVal value As Integer)
                ' set number of transfer-retries
                iTransferRetriesData = value
            End Set
        End Property

        Public Overrides Function InitSerialInterface() As SCommunicationError
            Try
                ' Both buffers are flushed first so no stale bytes are taken for a reply. Then
                ' 115200 baud, 8 data bits, even parity, one stop bit and the stored timeouts are
                ' applied.
                With oSerial
                    '' DISCARD BUFFERS
                    .DiscardOutBuffer()
                    .DiscardInBuffer()

                    '' SET FLOW-CONTROL
                    .DtrEnable = False

                    '' SET SERIAL PARAMETERS
                    .BaudRate = 115200
                    .Parity = SerialPortWrapper.EParity.Even
                    .DataBits = 8
                    .StopBits = SerialPortWrapper.EStopBits.One

                    '' SET TIMEOUTS
                    .ReadTimeout = iTimeoutRead
                    .WriteTimeout = iTimeoutWrite
                End With

                ' Subclass hook for device-specific settings. It runs after the common ones, so it
                ' can override them; the base version returns OK.
                Return InitSerialInterfaceInternal()
            Catch ex As Exception
                ' Any exception from the wrapper is reported as the OutOfMemory code, carrying the
                ' exception.
                ShowVerboseDebugMessage(ex, "InitSerialInterface()", -1)
                Return New SCommunicationError(ECommunicationError.OutOfMemory, ex)
            End Try

        End Function

        Protected Overridable Function InitSerialInterfaceInternal() As SCommunicationError
            Return New SCommunicationError(ECommunicationError.OK)
        End Function

        Public Overrides Function Connect() As SCommunicationError

            Dim oStatus As New SCommunicationError(ECommunicationError.OK)

            '' CONFIGURE SERIAL PORT
            oStatus = InitSerialInterface()
            ' A configuration failure is returned unchanged, and IsAlive is not attempted on a
            ' port that failed to configure.
            If oStatus.IsError Then
                Return oStatus
            End If

            '' VERIFY ON-LINE STATUS
            If Not IsAlive() Then
                ' The port was configured but the probe got no version back, so the device is
                ' reported as not online.
                oStatus = New SCommunicationError(ECommunicationError.ControlBoxNotOnline)
            End If

            Return oStatus
        End Function


        Public Overrides Function Disconnect() As SCommunicationError
            ' This Control Box is not connected. There is nothing to disconnect.
            ShowVerboseDebugMessage("Disconnect(): This function is not used by HSTOUCH and therefore not implemented.", -1)

            Return New SCommunicationError(ECommunicationError.OK)
        End Function


        ''' <summary>
        ''' Probes for a device of the given type by asking for its version with a short timeout,
        ''' and returns True only when a non-empty version string comes back. With
        ''' bCheck2DigitsVersion, a failed 3-digit query falls back to the 2-digit form.
        ''' </summary>
        Protected Overridable Overloads Function IsAlive(ByVal oControlyTypeID As EControlTypeID, Optional ByVal bCheck2DigitsVersion As Boolean = False) As Boolean
            '' determine online state
            Dim sVersion As String = Nothing
            Try
                ' Reconfigures the port before each probe. The returned status is ignored; only an
                ' exception makes the probe fail.
                InitSerialInterface()
            Catch
                Return False
            End Try
            ' Saves the caller's settings so they can be restored after the faster probe.
            Dim iReadTimeoutSaved As Integer = Me.ReadTimeout
            Dim iTransferRetriesSaved As Integer = Me.TransferRetriesRawPacket
            Dim iTransferRetriesDataSaved As Integer = Me.TransferRetriesData
            Try
                Me.ReadTimeout = TIMEOUT_CONNECTION_CHECK
            Catch
                Return False
            End Try
            ' Probe settings allow up to 3 raw sends, no data-level retry and at most about 100 ms
            ' of waiting each, so a silent device costs roughly 300 ms per query.
            Me.TransferRetriesRawPacket = 2
            Me.TransferRetriesData = 0
            sVersion = GetVersionSimple(oControlyTypeID)
            If bCheck2DigitsVersion AndAlso sVersion Is Nothing Then
                sVersion = GetVersionSimpleOld2Digits(oControlyTypeID)
                ' If the 2-digit HSTOUCH query answers but the HSTOUCH2 and HSTOUCHGD queries also
                ' both answer, the result is discarded and the probe reports False.
                If oControlyTypeID = EControlTypeID.HSTOUCH AndAlso sVersion IsNot Nothing AndAlso GetVersionSimple(EControlTypeID.HSTOUCH2) IsNot Nothing AndAlso GetVersionSimple(EControlTypeID.HSTOUCHGD) IsNot Nothing Then
                    sVersion = Nothing 'Werkzeugbox!
                End If

            End If
            Try
                ' Restores the caller's timeout and retry counts before the result is decided.
                Me.ReadTimeout = iReadTimeoutSaved
            Catch
                Return False
            End Try
            Me.TransferRetriesRawPacket = iTransferRetriesSaved
            Me.TransferRetriesData = iTransferRetriesDataSaved
            If sVersion Is Nothing OrElse sVersion = "" Then Return False

            Return True
        End Function

        Public Overrides Function IsOnline() As Boolean

            Return IsAlive()
        End Function


        ''' <summary>
        ''' Identifies the device with the same query and fallback rules as IsAlive, but keeps the
        ''' caller's timeout and retries. It parses the version, derives a config version, fills
        ''' SVersionInfo and caches the result in ControlboxVersionInfo.
        ''' </summary>
        Protected Overloads Function GetVersion(ByVal oControlyTypeID As EControlTypeID, ByRef SVersionInfo As IControlBox.StructVersionInfo, ByVal bIsCANDevice As Boolean, ByVal bCheck2DigitsVersion As Boolean) As SCommunicationError
            '  default
            Dim VDefault As New IControlBox.StructVersionInfo(True)

            Dim sVersion As String
            Dim enPRODUCTLINE As EnumProductLine = EnumProductLine.UNKNOWN
            Dim enFWPLATFORM As EnumFWPlatformType = EnumFWPlatformType.UNKNOWN
            Dim sDeviceName As String = Me.GetDeviceTypeName()

            sVersion = GetVersionSimple(oControlyTypeID)
            If sVersion Is Nothing OrElse sVersion = "" Then
                If bCheck2DigitsVersion Then
                    sVersion = GetVersionSimpleOld2Digits(oControlyTypeID)
                    ' Same rule as in IsAlive: a 2-digit HSTOUCH answer is rejected when the
                    ' HSTOUCH2 and HSTOUCHGD queries also both answer.
                    If oControlyTypeID = EControlTypeID.HSTOUCH AndAlso sVersion IsNot Nothing AndAlso GetVersionSimple(EControlTypeID.HSTOUCH2) IsNot Nothing AndAlso GetVersionSimple(EControlTypeID.HSTOUCHGD) IsNot Nothing Then
                        Return New SCommunicationError(ECommunicationError.NoVersionInfoFound) 'Werkzeugbox!
                    End If
                End If
                ' Nothing and an empty string are treated alike; either one gives
                ' NoVersionInfoFound.
                If sVersion Is Nothing OrElse sVersion = "" Then
                    Return New SCommunicationError(ECommunicationError.NoVersionInfoFound)
                End If
            End If

            Dim oVersion As Version
            Try
                ' A string that Version cannot parse yields the OutOfMemory code with the
                ' exception. A 2-digit answer such as 3.4 parses as major.minor.
                oVersion = New Version(sVersion)
            Catch ex As Exception
                Return New SCommunicationError(ECommunicationError.OutOfMemory, ex)
            End Try
            ' Only HSCLAZ, the HSTOUCH family and OTHER set a product line and platform; WIFI and
            ' POWERSUPPLY keep UNKNOWN.
            Select Case oControlyTypeID
                Case EControlTypeID.HSCLAZ
                    enPRODUCTLINE = EnumProductLine.HANDSET
                    enFWPLATFORM = EnumFWPlatformType.HOME_CARE
                Case EControlTypeID.HSTOUCH, EControlTypeID.HSTOUCH2, EControlTypeID.HSTOUCHGD, EControlTypeID.OTHER
                    enPRODUCTLINE = EnumProductLine.HANDSET
                    enFWPLATFORM = EnumFWPlatformType.OFFICE
            End Select
            oVersion = New Version(sVersion)
            ' The config version starts as the firmware's major.minor with build 0; for example,
            ' firmware 2.0.5 gives 2.0.0.
            Dim oCFGVersion As New Version(oVersion.Major, oVersion.Minor, 0)

            Dim sRevision As String
            ' For HSTOUCH2 and HSTOUCHGD the config version is read from the ID block; when that
            ' read returns nothing, it is derived from the firmware version range instead.
            If oControlyTypeID = EControlTypeID.HSTOUCH2 OrElse oControlyTypeID = EControlTypeID.HSTOUCHGD Then
                'New HSTOUCH2 has config version stored in the ID block Revision (4 BYTEs)
                sRevision = GetConfigRevision()

                If sRevision <> Nothing Then
                    Try
                        ' A revision string that does not parse leaves the major.minor.0 value in
                        ' place.
                        oCFGVersion = New Version(sRevision)
                    Catch
                    End Try
                Else
                    ' Mapping by firmware major.minor: 2.0 gives 1.7.0; from 0.19 up to below 2.0
                    ' gives 1.6.0, so 1.3 becomes 1.6.0; below 0.19 gives 1.5.0, so 0.18 becomes
                    ' 1.5.0. Versions 2.1 and above keep their own value.
                    If oCFGVersion.CompareTo(New Version(2, 0, 0)) >= 0 AndAlso oCFGVersion.CompareTo(New Version(2, 1, 0)) < 0 Then
                        oCFGVersion = New Version(1, 7, 0)
                    ElseIf oCFGVersion.CompareTo(New Version(0, 19, 0)) >= 0 AndAlso oCFGVersion.CompareTo(New Version(2, 0, 0)) < 0 Then
                        oCFGVersion = New Version(1, 6, 0)
                    ElseIf oCFGVersion.CompareTo(New Version(0, 19, 0)) < 0 Then
                        oCFGVersion = New Version(1, 5, 0)
                    End If
                End If

            End If

            ' fill version infos
            SVersionInfo.FactoryConfigVersion = New Version(0, 0, 0, 0)
            ' SVersionInfo is ByRef, so every field this protocol does not report is set to a zero
            ' version or an empty value instead of keeping what the caller passed in.
            SVersionInfo.AdaptiveConfigVersion = New Version(0, 0, 0, 0)
            SVersionInfo.UserCMDProtocolVersion = New Version(0, 0)
            ' version info
            SVersionInfo.BootloaderVersion = New Version(0, 0, 0, 0)
            SVersionInfo.DiagVersion = New Version(0, 0, 0, 0)
            SVersionInfo.SendAddress = New Byte() {}
            SVersionInfo.ReceiveAddress = New Byte() {}

            SVersionInfo.NetworkNodeIdentification = New IControlBox.SNetworkNodeIdentification()

            SVersionInfo.CANDevice = bIsCANDevice
            ' The bus type follows the argument: CAN when bIsCANDevice is True, otherwise UART.
            SVersionInfo.BusType = If(bIsCANDevice, IControlBox.EnumBUSType.CAN, IControlBox.EnumBUSType.UART)
            ' version info
            SVersionInfo.DongleSupport = False
            SVersionInfo.ShowSecretLevel = False
            SVersionInfo.DeviceClass = EnumDeviceClass.DORTERIOHandsetDevices
            ' FirmwareVersion is the full parsed string, while ConfigVersion is the value derived
            ' above.
            SVersionInfo.FirmwareVersion = New Version(sVersion)
            SVersionInfo.SecretLevel = CByte(0)
            SVersionInfo.ConfigVersion = oCFGVersion
            SVersionInfo.DeviceName = sDeviceName
            SVersionInfo.DisplayName = sDeviceName
            SVersionInfo.CustomStationID = ""
            SVersionInfo.DeviceType = "Handset-Unit"

            VDefault.ProductVariant = enInternalProductVariant.STANDARD

            SVersionInfo.ProductLine = enPRODUCTLINE
            SVersionInfo.FirmwarePlatformType = enFWPLATFORM
            SVersionInfo.AdditionalInfo = ""

            VDefault.MFChannels = 0
            VDefault.PWMChannels = 0

            SVersionInfo.SensorEnabled = False

            SVersionInfo.ModuleSupport = False
            SVersionInfo.BLEFirmwareVersion = New Version(0, 0, 0, 0)
            SVersionInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)

            SVersionInfo.ExternalDeviceList = New List(Of IControlBox.SExtDeviceItem)()

            ' POWERSUPPLY is classed as a power supply only when the IsCANDevice property is True;
            ' this branch reads the property, not the bIsCANDevice argument.
            Select Case oControlyTypeID
                Case EControlTypeID.HSCLAZ
                    SVersionInfo.ProductType = enProductType.HSC_LAZ_P010
                Case EControlTypeID.HSTOUCH, EControlTypeID.HSTOUCH2
                    SVersionInfo.ProductType = enProductType.HSTOUCH
                Case EControlTypeID.HSTOUCHGD
                    SVersionInfo.ProductType = enProductType.HS_TOUCH_FX_GD32_UART
                Case EControlTypeID.POWERSUPPLY
                    If Me.IsCANDevice Then
                        SVersionInfo.ProductType = enProductType.LOGICDRIVE_PWR_SUPPLY
                    Else
                        SVersionInfo.ProductType = enProductType.UNKNOWN
                    End If
                Case EControlTypeID.WIFI
                    SVersionInfo.ProductType = enProductType.UNKNOWN
                Case Else
                    SVersionInfo.ProductType = enProductType.UNKNOWN
            End Select
            ' The display name is set by the shared ControlBox helper once all other fields are
            ' filled, before the record is cached.
            ControlBox.SetDeviceDisplayName(Me, SVersionInfo)

            ' save version info
            ControlboxVersionInfo = SVersionInfo

            Return New SCommunicationError(ECommunicationError.OK)
        End Function

        ''' <summary>
        ''' Reads the 4-byte ConfigRevision ID block through ReadID and formats it as a.b.c, where c
        ''' is a 16-bit value built from bytes 2 and 3. Returns Nothing unless the read succeeds
        ''' with exactly 4 bytes.
        ''' </summary>
        Protected Function GetConfigRevision() As String
            Dim aData(4) As Byte
            Dim sVersion As String = Nothing
            Dim oStatus As New SCommunicationError(ECommunicationError.OK)
            Dim enIDAddress As enCBIDData = enCBIDData.ConfigRevision

            Dim oPacket As New ControlBox.SErrorPacket
            Dim iReadBytes = 4

            ' ReadID resizes aData to 4 bytes, so its initial size does not matter.
            oStatus = ReadID(aData, enIDAddress, iReadBytes, oPacket)

            If oStatus.IsError = False AndAlso oStatus.AffectedDataBytesOrElements = 4 Then
                ' BitConverter uses machine byte order; on a little-endian host the bytes 1, 7,
                ' &H2C, &H01 give 1.7.300.
                sVersion = aData(0) & "." & aData(1) & "." & System.BitConverter.ToInt16(aData, 2)
            End If
            Return sVersion
        End Function
#Region "Version"

        ''' <summary>
        ''' Sends the older ID query and expects 4 payload bytes after the header: a 1, the echoed
        ''' type ID, then major and minor, formatted as major.minor. Returns Nothing for a type
        ''' without a query, a transfer failure, a wrong length or a mismatched echo.
        ''' </summary>
        Protected Function GetVersionSimpleOld2Digits(ByVal oControlyTypeID As EControlTypeID) As String
            Dim oStatus As New SCommunicationError(ECommunicationError.OK)
            Dim bCommand As Byte()
            ' An upper bound of 5 - 1 - 1 = 3 gives 4 elements, which is the 5-byte answer without
            ' its header byte.
            Dim bData As Byte() = New Byte(Me.CMD_ANSWER_GET_ID_2DIGITS_LENGTH - 1 - 1) {}
            Dim sVersion As String = Nothing

            If CMD_GET_ID_2DIGITS.ContainsKey(oControlyTypeID) Then
                bCommand = CMD_GET_ID_2DIGITS(oControlyTypeID)

                ' get data
                oStatus = TransferData(bCommand, CMD_GET_ID_2DIGITS_LENGTH, bData, CMD_ANSWER_GET_ID_2DIGITS_LENGTH - 1, False)
                If (oStatus.IsError = False) AndAlso (oStatus.AffectedDataBytesOrElements = 4) AndAlso ((bData(0) = &H1S) And (bData(1) = oControlyTypeID)) Then
                    ' For example, payload 1, 4, 3, 2 for an HSCLAZ query yields 3.2.
                    sVersion = bData(2) & "." & bData(3)
                End If
            End If
            Return sVersion
        End Function
        ''' <summary>
        ''' Same scheme with 5 payload bytes: a 1, the type from Item2, then three version numbers.
        ''' For example, 1, 1, 2, 5, 9 in reply to an HSTOUCH2 query gives 2.5.9.
        ''' </summary>
        Protected Function GetVersionSimple(ByVal oControlyTypeID As EControlTypeID) As String
            Dim oStatus As New SCommunicationError(ECommunicationError.OK)
            Dim bCommand As Byte()
            ' An upper bound of 6 - 1 - 1 = 4 gives 5 elements, which is the 6-byte answer without
            ' its header byte.
            Dim bData As Byte() = New Byte(Me.CMD_ANSWER_GET_ID_LENGTH - 1 - 1) {}
            Dim sVersion As String = Nothing

            If CMD_GET_ID.ContainsKey(oControlyTypeID) Then
                bCommand = CMD_GET_ID(oControlyTypeID).Item1

                ' The frame is 7 bytes: a header with low nibble 6, five payload bytes and the
                ' checksum.
                oStatus = TransferData(bCommand, CMD_GET_ID_LENGTH, bData, CMD_ANSWER_GET_ID_LENGTH - 1, False)
                If Not oStatus.IsError AndAlso oStatus.AffectedDataBytesOrElements = 5 AndAlso ((bData(0) = &H1S) And (bData(1) = CMD_GET_ID(oControlyTypeID).Item2)) Then
                    sVersion = bData(2) & "." & bData(3) & "." & bData(4)
                End If
            End If
            Return sVersion
        End Function

#End Region

#Region "Bootloader"
        ''' <summary>
        ''' Sends the default bootloader entry command and succeeds only if the 3-byte reply equals
        ''' CMD_ANSWER_ENTER_BOOTLOADER byte for byte. The HSCOV command and answer are not used
        ''' here.
        ''' </summary>
        Public Overrides Function EnterBootloader() As SCommunicationError
            Dim error1 As New SCommunicationError(ECommunicationError.OK)
            Dim bTransferData(CMD_ENTER_BOOTLOADER_DEFAULT_LENGTH - 1) As Byte
            Dim bAnswer(CMD_ANSWER_ENTER_BOOTLOADER_LENGTH - 1) As Byte
            Dim iAnswerLength As Integer = -1

            ' Assigns the template array itself; TransferData copies it into its own send buffer,
            ' so the template is left unchanged.
            bTransferData = Me.CMD_ENTER_BOOTLOADER_DEFAULT

            'sendCmd and get Ack
            error1 = Me.TransferData(bTransferData, CMD_ENTER_BOOTLOADER_DEFAULT_LENGTH, bAnswer, Me.CMD_ANSWER_ENTER_BOOTLOADER_LENGTH)
            iAnswerLength = error1.AffectedDataBytesOrElements
            If error1.IsError Then
                Return error1
            End If

            If Not error1.IsError Then
                ' A reply of the wrong length is reported as IdentificationError, and a
                ' full-length reply with different bytes as AnswerMismatch.
                If error1.AffectedDataBytesOrElements = Me.CMD_ANSWER_ENTER_BOOTLOADER_LENGTH Then
                    For i As Integer = 0 To Me.CMD_ANSWER_ENTER_BOOTLOADER_LENGTH - 1
                        If bAnswer(i) <> Me.CMD_ANSWER_ENTER_BOOTLOADER(i) Then
                            Return New SCommunicationError(ECommunicationError.AnswerMismatch)
                        End If
                    Next
                Else
                    Return New SCommunicationError(ECommunicationError.IdentificationError)
                End If
            End If

            If error1.IsError Then
                Return error1
            End If

            ' On success the count is the answer length, 3.
            Return New SCommunicationError(ECommunicationError.OK, iAnswerLength)

        End Function
#End Region

#Region "Memory Access"

#Region "Stream"


#Region "read"
        ''' <summary>Read stream from specified address</summary>
        ''' <param name="aReadData">Byte-array to store the data into. <paramref name="aReadData">Read-data</paramref></param>
        ''' <param name="lAddress">Start address</param>
        ''' <param name="iBytesToRead">Number of bytes to read</param>
        ''' <returns>Status-code</returns>
        Public Overrides Function Read(ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer) As SCommunicationError
            ' Reads in chunks of up to 4 bytes, one request per chunk, into the caller's array
            ' from index 0, so aReadData must already hold iBytesToRead bytes. For example, 10
            ' bytes from &H100 sends requests for 4 bytes at &H100, 4 at &H104 and 2 at &H108.
            Dim error1 As New SCommunicationError(ECommunicationError.OK)
            Dim lAdr As Long
            Dim bTransferData(CMD_READ_LENGTH - 1) As Byte
            Dim bAnswer(CMD_ANSWER_READ_OK_LENGTH - 1) As Byte
            Dim iRemainingBytes As Integer
            Dim iReadBytes As Integer = 0
            Dim iBytesInPacket As Integer = 4

            ' A count of zero skips the loop and returns OK with 0; the loop steps by 4, so the
            ' last pass handles the remainder.
            For lAdr = lAddress To lAddress + iBytesToRead - 1 Step 4

                '' CHECK REMAINING BYTES
                iRemainingBytes = iBytesToRead - iReadBytes

                '' SEND READ_CMD
                bTransferData = CMD_READ
                ' ReDim Preserve allocates a new 5-byte array holding the two header bytes, so the
                ' shared CMD_READ template keeps its length.
                ReDim Preserve bTransferData(CMD_READ_LENGTH - 1)

                If iRemainingBytes < 4 Then
                    iBytesInPacket = iRemainingBytes
                Else
                    iBytesInPacket = 4
                End If
                bTransferData(2) = CByte(iBytesInPacket)
                ' Only the low 16 bits of the address are sent, high byte first. On a
                ' little-endian host, index 1 of BitConverter's output is the high byte, so &H1234
                ' sends &H12 and then &H34.
                bTransferData(3) = BitConverter.GetBytes(lAdr)(1)
                bTransferData(4) = BitConverter.GetBytes(lAdr)(0)
                error1 = Me.TransferData(bTransferData, CMD_READ_LENGTH, bAnswer, CMD_ANSWER_READ_OK_LENGTH)

                If error1.IsError Then
                    Return error1
                End If

                If Not error1.IsError Then
                    ' TransferData returns 6 for a full reply. A reply of any other length is an
                    ' IdentificationError, and a wrong header is an AnswerMismatch.
                    If error1.AffectedDataBytesOrElements = CMD_ANSWER_READ_OK_LENGTH Then
                        ' VERIFY ANSWER
                        If bAnswer(0) = CMD_ANSWER_READ_OK(0) And bAnswer(1) = CMD_ANSWER_READ_OK(1) Then
                            For i As Integer = 0 To iBytesInPacket - 1
                                ' Data starts after the two header bytes; only the requested count
                                ' is copied, even though the reply carries four bytes.
                                aReadData(iReadBytes) = bAnswer(2 + i)
                                iReadBytes += 1
                            Next
                        Else
                            Return New SCommunicationError(ECommunicationError.AnswerMismatch)
                        End If
                    Else
                        Return New SCommunicationError(ECommunicationError.IdentificationError)
                    End If
                End If
            Next

            ' Checks that the chunks together delivered every requested byte.
            If iReadBytes <> iBytesToRead Then
                Return New SCommunicationError(ECommunicationError.IdentificationError)
            End If

            If error1.IsError Then
                Return error1
            Else
                Return New SCommunicationError(ECommunicationError.OK, iReadBytes)
            End If
        End Function

        ''' <summary>
        ''' Reads ID-Blocks with the correct check sum 
        ''' </summary>
        ''' <param name="aReadData">Data that are read</param>
        ''' <param name="lAddress">ID address</param>
        ''' <param name="iBytesToRead">Number of bytes to read</param>
        ''' <param name="oErrorPacket">Error packet</param>
        ''' <returns>Status-code</returns>
        Public Overloads Overrides Function ReadID(ByRef aReadData() As Byte, ByVal lAddress As [Enum], ByVal iBytesToRead As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError
            ' Converts the generic enum to enCBIDData and delegates to the private overload.
            Return ReadID(aReadData, CType(lAddress, enCBIDData), iBytesToRead, oErrorPacket)
        End Function

        ''' <summary>
        ''' Reads an ID block through the tunnel command in blocks of 12 bytes, and reallocates
        ''' aReadData to exactly iBytesToRead bytes. Each reply's byte 2 is checked against the XOR
        ''' of request bytes 2 to 8. An error reply returns its code, negated, inside
        ''' DORTERIOReadWriteError.
        ''' </summary>
        Private Overloads Function ReadID(ByRef aReadData() As Byte, ByVal enAddress As enCBIDData, ByVal iBytesToRead As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError
            Dim oStatus As New SCommunicationError(ECommunicationError.OK)

            ' Requests above 255 bytes are refused, which keeps the block offset in byte 7 and the
            ' count in byte 8 within one byte each; the largest offset is 21 × 12 = 252.
            If iBytesToRead > 255 Then Return New SCommunicationError(ECommunicationError.ParameterOutOfRange)

            ReDim aReadData(iBytesToRead - 1)

            ' READ BLOCKS OF 12 BYTES
            Dim iBlocks As Integer = (iBytesToRead - 1) \ 12
            Dim bPrepareTunnel As Byte()
            Dim bPacket As Byte()
            Dim iReadBytes As Integer = 0
            For iBlock As Integer = 0 To iBlocks

                Dim iBytes As Integer
                If iBytesToRead - iBlock * 12 > 12 Then
                    iBytes = 12
                Else
                    iBytes = iBytesToRead - iBlock * 12
                End If

                '' PREPARE DATA TUNNEL CMD
                ReDim bPrepareTunnel(CMD_READ_TUNNEL_LENGTH - 1)
                ' ReDim takes an upper bound, so this buffer holds the 3 leading reply bytes,
                ' iBytes of data and one spare element.
                ReDim bPacket(Me.CMD_READ_RECEIVE_DATA.Length + iBytes)

                Dim bChecksum As Byte = 0S
                Array.Copy(CMD_READ_TUNNEL, 0, bPrepareTunnel, 0, CMD_READ_TUNNEL.Length)
                ' Bytes 3 to 6 are filled from enAddress, one masked byte each. Byte 7 is the
                ' block's offset within the ID block, and byte 8 is the number of bytes wanted.
                bPrepareTunnel(3) = CByte((CUInt(enAddress) And &HFF000000) >> 32)
                bPrepareTunnel(4) = CByte((CUInt(enAddress) And &HFF0000) >> 16)
                bPrepareTunnel(5) = CByte((CUInt(enAddress) And &HFF00) >> 8)
                bPrepareTunnel(6) = CByte(CUInt(enAddress) And &HFF)
                bPrepareTunnel(7) = CByte(iBlock * 12)
                bPrepareTunnel(8) = CByte(iBytes)

                ' The reply's byte 2 must equal this XOR of request bytes 2 to 8. TransferData
                ' adds its own checksum over all nine bytes when it sends the request.
                For i As Integer = 2 To 8
                    bChecksum = bChecksum Xor bPrepareTunnel(i)
                Next i

                ' Asking for 3 + iBytes bytes stays within TransferData's limit of 15, because
                ' iBytes is at most 12.
                oStatus = Me.TransferData(bPrepareTunnel, CMD_READ_TUNNEL_LENGTH, bPacket, CMD_READ_RECEIVE_DATA.Length + iBytes)

                If oStatus.IsError Then
                    ShowVerboseDebugMessage("ReadID Failed: " & oStatus.ToString(), -1)
                    Return oStatus
                Else
                    '' CHECK CHECKSUM
                    If bPacket(2) <> bChecksum Then
                        ShowVerboseDebugMessage("ReadID Failed: XOR CS doesn't match!", -1)
                        Return New SCommunicationError(ECommunicationError.DataChecksumError)
                    Else
                        '' GET READ STATUS
                        If bPacket(0) = &H94 AndAlso bPacket(1) = &H2A Then
                            ShowVerboseDebugMessage("ReadID Failed: " & CType(bPacket(3), ControlBoxXCP.EnumXCPErrorPacketCode).ToString("X2"), -1)
                            Dim oErrorCode As New SCommunicationError.SErrorSpecifier(Of Integer)(bPacket(3) * -1)
                            Return New SCommunicationError(ECommunicationError.DORTERIOReadWriteError, oErrorCode)
                        End If
                    End If

                    ' COPY DATA
                    Array.Copy(bPacket, 3, aReadData, iBlock * 12S, iBytes)
                    iReadBytes += iBytes
                End If
            Next iBlock

            '' CHECK COMPLETNESS
            If iReadBytes <> iBytesToRead Then
                Return New SCommunicationError(ECommunicationError.IdentificationError)
            End If

            If oStatus.IsError Then
                Return oStatus
            Else
                Return New SCommunicationError(ECommunicationError.OK, iReadBytes)
            End If
        End Function

#End Region

#Region "write"
        ''' <summary>Writes stream {iBytesToWrite} bytes [aWriteData] to address lAddress</summary>
        ''' <param name="aWriteData">Byte array containing the data to write</param>
        ''' <param name="lAddress">Start address to write the data to</param>
        ''' <param name="iBytesToWrite">Number of bytes to write</param>
        ''' <returns>Status-code</returns>
        Public Overrides Function Write(ByVal aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer) As SCommunicationError
            ' Sends 4-byte chunks, pads a short final chunk with &HFF and requires status 0 for
            ' each chunk; aWriteData is indexed from 0 relative to lAddress. For example, 6 bytes
            ' at &H200 sends bytes 0 to 3 at &H200, then bytes 4 and 5 plus two &HFF at &H204.
            ' Returns the number of bytes written.
            Dim error1 As New SCommunicationError(ECommunicationError.OK)
            Dim lAdr As Long
            Dim bTransferData(CMD_WRITE_LENGTH - 1) As Byte
            Dim bAnswer(CMD_ANSWER_WRITE_OK_LENGTH - 1) As Byte
            Dim iAnswerLength As Integer
            Dim iWrittenBytes As Integer = 0
            Dim iRemainingBytes As Integer
            Dim iBytesInPacket As Integer = 4

            ' for every 4 bytes
            For lAdr = lAddress To lAddress + iBytesToWrite - 1 Step 4

                '' CHECK REMAINING BYTES
                iRemainingBytes = iBytesToWrite - iWrittenBytes

                '' SEND WRITE_CMD
                bTransferData = CMD_WRITE
                ' As in Read, ReDim Preserve creates a new 9-byte array, so CMD_WRITE itself stays
                ' two bytes long.
                ReDim Preserve bTransferData(CMD_WRITE_LENGTH - 1)

                If iRemainingBytes < 4 Then
                    iBytesInPacket = iRemainingBytes
                Else
                    iBytesInPacket = 4
                End If
                bTransferData(2) = CByte(iBytesInPacket)
                bTransferData(3) = BitConverter.GetBytes(lAdr)(1)
                bTransferData(4) = BitConverter.GetBytes(lAdr)(0)
                Dim b As Integer
                ' Unused slots in a short chunk are filled with &HFF, while byte 2 still carries
                ' the real count.
                For b = 0 To 3
                    If iBytesInPacket - b > 0 Then
                        bTransferData(5 + b) = aWriteData(CInt(lAdr - lAddress) + b)
                    Else
                        bTransferData(5 + b) = &HFFS
                    End If
                Next
                error1 = Me.TransferData(bTransferData, CMD_WRITE_LENGTH, bAnswer, CMD_ANSWER_WRITE_OK_LENGTH)

                If error1.IsError Then
                    Return error1
                End If

                If Not error1.IsError Then
                    iAnswerLength = error1.AffectedDataBytesOrElements

                    ' Both lengths are 3, so this accepts exactly a 3-byte reply.
                    If error1.AffectedDataBytesOrElements = Me.CMD_ANSWER_WRITE_OK_LENGTH _
                    Or error1.AffectedDataBytesOrElements = Me.CMD_ANSWER_WRITE_ERR_LENGTH Then
                        ' VERIFY ANSWER
                        If bAnswer(0) = Me.CMD_ANSWER_WRITE_OK(0) And
                            bAnswer(1) = Me.CMD_ANSWER_WRITE_OK(1) Then


                            ' VERIFY STATUS
                            If bAnswer(2) = Me.CMD_ANSWER_WRITE_OK(2) Then
                                ' increase written bytes
                                iWrittenBytes += iBytesInPacket
                            ElseIf bAnswer(2) = CMD_ANSWER_WRITE_ERR(2) Then
                                ' Status &HFF returns the raw 3-byte answer in the error
                                ' specifier; any other status is AnswerMismatch.
                                Return New SCommunicationError(ECommunicationError.DORTERIOReadWriteError, New SCommunicationError.SErrorSpecifier(Of Byte())(bAnswer))
                            Else
                                Return New SCommunicationError(ECommunicationError.AnswerMismatch)
                            End If
                        Else
                            Return New SCommunicationError(ECommunicationError.AnswerMismatch)
                        End If
                    Else
                        Return New SCommunicationError(ECommunicationError.IdentificationError)
                    End If
                End If
            Next

            If error1.IsError Then
                Return error1
            End If

            Return New SCommunicationError(ECommunicationError.OK, iWrittenBytes)
        End Function


        ''' <summary>Transfers a command packet with XOR checksum and verifies the answer.</summary>
        ''' <param name="aDataToSend">Data to send without checksum</param>
        ''' <param name="iDataBytesToSend">Number of bytes to send</param>
        ''' <param name="aDataToReceive">Buffer for the received data</param>
        ''' <param name="iDataBytesToReceive">Number of bytes to receive</param>
        ''' <returns>Status-code</returns>
        Friend Function TransferData(ByVal aDataToSend() As Byte, ByVal iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer, Optional ByVal bIncludeLengthByte As Boolean = True) As SCommunicationError
            ' Frames a command with a trailing XOR checksum, sends it through TransferRawPacket
            ' and validates the reply, making up to iTransferRetriesData + 1 attempts. The low
            ' nibble of the reply's first byte must equal the frame length minus one, and its last
            ' byte must be the XOR of the rest. The returned count excludes the checksum and, when
            ' bIncludeLengthByte is False, also the first byte.
            Dim oStatus As New SCommunicationError(ECommunicationError.OK)
            Dim aSendData(iDataBytesToSend) As Byte
            Dim aRecData() As Byte
            Dim iRecDataBytes As Integer
            Dim bChecksumMismatch As Boolean = False
            Dim bRecLenMismatch As Boolean = False
            Dim bReceiveTimeout As Boolean = False
            Dim bErrPacketReceived As Boolean = False

            ' Send length is capped at 10, the value of WAIT_THREAD_SLEEP_TIME. Receive length is
            ' capped at 15, the largest value a 4-bit length nibble holds.
            If (iDataBytesToSend < 0) Or (iDataBytesToSend > WAIT_THREAD_SLEEP_TIME) Then Return New SCommunicationError(ECommunicationError.ParameterOutOfRange)
            If (iDataBytesToReceive < 0) Or (iDataBytesToReceive > 15) Then Return New SCommunicationError(ECommunicationError.ParameterOutOfRange)
            If iDataBytesToReceive <= 0 Then
                ReDim aRecData(0)
                iRecDataBytes = 0
            Else
                ' The receive buffer adds one byte for the checksum, and one more for the header
                ' when bIncludeLengthByte is False. For example, 5 requested without the length
                ' byte gives a 7-byte frame.
                If bIncludeLengthByte Then
                    ReDim aRecData(iDataBytesToReceive)
                Else
                    ReDim aRecData(iDataBytesToReceive + 1)
                End If

                iRecDataBytes = aRecData.Length
            End If


            '' PREPARE DATA
            Array.Copy(aDataToSend, 0, aSendData, 0, iDataBytesToSend)
            '' Insert XOR checksum as last byte
            aSendData(aSendData.Length - 1) = CalculateCheckSum(aSendData, aSendData.Length - 1)

            For iTransferTries As Integer = 0 To Me.iTransferRetriesData
                '' TRANSFER
                '' Transfer data in raw format
                oStatus = Me.TransferRawPacket(aSendData, aSendData.Length, aRecData, iRecDataBytes)

                '' VERIFY RECEIVED DATA
                '' If receiving is done or operation is not successful
                '' Immediately return the status to the user level
                If iRecDataBytes = 0 Then
                    ' A zero receive length means send-only: the raw status is returned after the
                    ' first attempt, without checking any reply.
                    Return oStatus
                End If

                ' A short read, from a timeout or a partial frame, sets bReceiveTimeout and moves
                ' on to the next attempt.
                If (oStatus.AffectedDataBytesOrElements = iRecDataBytes) Then
                    bReceiveTimeout = False

                    ' A 5-byte frame starting &H95 &H80 is an error packet. This test applies only
                    ' when the expected frame is 5 bytes, and a match is recorded and retried
                    ' rather than returned at once.
                    If (aRecData.Length = 5) And aRecData(0) = &H95 And aRecData(1) = &H80 Then
                        ShowVerboseDebugMessage("TransferData(): Error packet received: Received 0x" + Hex(aRecData(2)) + "." + Hex(aRecData(3)), -1)
                        bErrPacketReceived = True
                    ElseIf (aRecData(0) And &HFS) = oStatus.AffectedDataBytesOrElements - 1 Then '' Verify confirmation byte
                        bRecLenMismatch = False

                        ' Verify checksum of received data
                        If (aRecData(aRecData.Length - 1) = CalculateCheckSum(aRecData, aRecData.Length - 1)) Then
                            bChecksumMismatch = False

                            ' copy data
                            Dim iAffectedBytes As Integer = oStatus.AffectedDataBytesOrElements
                            ' With the header kept, only the checksum is dropped. Without it, the
                            ' copy starts at index 1, so both the header and the checksum are
                            ' dropped.
                            If bIncludeLengthByte Then
                                Array.Copy(aRecData, 0, aDataToReceive, 0, iAffectedBytes - 1)
                                iAffectedBytes -= 1
                            Else
                                ' this is needed to support CAN devices. It removes length and command byte
                                Array.Copy(aRecData, 1, aDataToReceive, 0, iAffectedBytes - 2)
                                iAffectedBytes -= 2
                            End If
                            Return New SCommunicationError(ECommunicationError.OK, iAffectedBytes)
                        Else
                            bChecksumMismatch = True
                        End If
                    Else
                        ' Low nibble mismatch: the frame is not the length its first byte
                        ' announces.
                        bRecLenMismatch = True
                        ShowVerboseDebugMessage("TransferData(): Invalid Confirm-Byte. Received &H" & Hex(aRecData(0)) & ".", 0)
                    End If
                Else
                    bReceiveTimeout = True
                    ShowVerboseDebugMessage("TransferData(): Invalid raw-data length. Expected " & iDataBytesToReceive + 2 & ", received " & oStatus.AffectedDataBytesOrElements & ".", 0)
                End If

                ShowVerboseDebugMessage("TransferData(): Retry " & iTransferTries + 1, 0)

            Next iTransferTries
            '' There was an error:

            If oStatus.IsError Then
                ' Precedence after all attempts fail: a transport error, then any error packet
                ' seen, then a short read, a bad length nibble and a checksum mismatch. Flags set
                ' by one attempt stay set unless a later attempt resets them, so an earlier
                ' attempt can still decide the result.
                Return oStatus '' transfer-error
            ElseIf bErrPacketReceived Then
                Return New SCommunicationError(ECommunicationError.DORTERIOReadWriteError, New SCommunicationError.SErrorSpecifier(Of Byte())(aRecData))
            ElseIf bReceiveTimeout Then
                Return New SCommunicationError(ECommunicationError.IdentificationError)
            ElseIf bRecLenMismatch Then
                Return New SCommunicationError(ECommunicationError.UnexpectedAnswer)
            ElseIf bChecksumMismatch Then
                Return New SCommunicationError(ECommunicationError.DataChecksumError)
            Else
                ' This branch is reached only when no attempt ran, which happens when the
                ' data-retry count is negative.
                Return New SCommunicationError(oStatus, oStatus.AffectedDataBytesOrElements)
            End If
        End Function


        ''' <summary>Transfers raw data (without confirmation byte and checksum) to the hardware.</summary>
        ''' <param name="aPacketToSend">Packet to send</param>
        ''' <param name="iBytesToSend">Number of bytes to send</param>
        ''' <param name="aPacketToReceive">Buffer for the received packet</param>
        ''' <param name="iBytesToReceive">Number of bytes to receive</param>
        ''' <returns>Status-code</returns>
        Friend Function TransferRawPacket(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As SCommunicationError
            ' Sends raw bytes and reads a reply of fixed length, making up to
            ' iTransferRetriesRawPacket + 1 attempts. The status is OK even when no reply arrives;
            ' callers compare its byte count with the length they asked for. An exception from the
            ' port is returned as the OutOfMemory code with the exception.
            Try
                Dim iReceivedBytes As Integer = 0
                For iTransferTries As Integer = 0 To Me.iTransferRetriesRawPacket
                    ' Both buffers are flushed before each send, so leftovers from an earlier,
                    ' late or partial reply are not read as this answer.
                    oSerial.DiscardInBuffer()
                    oSerial.DiscardOutBuffer()
                    oSerial.Write(aPacketToSend, 0, iBytesToSend)
                    If WaitForBytesReceived(iBytesToReceive) >= 0 Then
                        iReceivedBytes = oSerial.Read(aPacketToReceive, 0, iBytesToReceive)
                        ' Lets the Windows Forms message loop run between transfers, so UI event
                        ' handlers may execute at this point.
                        System.Windows.Forms.Application.DoEvents()
                        If iReceivedBytes = iBytesToReceive Then
                            Exit For
                        End If
                    Else
                        ShowVerboseDebugMessage("TransferRawPacket(): Receive-timeout of " & iTimeoutRead & "ms exceeded.", 0)
                    End If
                    ShowVerboseDebugMessage("TransferRawPacket(): Retry " & iTransferTries + 1, 0)
                Next
                Return New SCommunicationError(ECommunicationError.OK, CInt(iReceivedBytes))
            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "TransferRawPacket()", -1)
                Return New SCommunicationError(ECommunicationError.OutOfMemory, ex)
            End Try
        End Function

#End Region

        ''' <summary>Calculates the XOR checksum of the first iBytes bytes.</summary>
        ''' <param name="aData">Data to build the checksum of</param>
        ''' <param name="iBytes">Number of bytes to include</param>
        ''' <returns>XOR checksum</returns>
        Friend Shared Function CalculateCheckSum(ByVal aData() As Byte, ByVal iBytes As Integer) As Byte
            ' XOR of aData(0) through aData(iBytes - 1). iBytes 0 gives 0, and the order of the
            ' bytes does not change the result.
            Dim iByteCount As Integer ' Integer for the For-Loop
            Dim bXORCS As Byte = 0S ' sum of the XOR-function

            For iByteCount = 0 To iBytes - 1
                ' XOR every byte provided and store the result in bXORCS
                bXORCS = CByte(bXORCS Xor aData(iByteCount))
            Next iByteCount

            Return bXORCS
        End Function

        ''' <summary>Waits for iBytesToReceive bytes to arrive within iTimeoutRead.</summary>
        ''' <param name="iBytesToReceive">Number of bytes to wait for</param>
        ''' <returns>Number of ms waited for the requested number of bytes, or -1 if timeout has occured.</returns>
        Friend Overrides Function WaitForBytesReceived(ByVal iBytesToReceive As Integer) As Long
            ' Polls BytesToRead every 5 ms against wall-clock time, which is about 20 polls with
            ' the default 100 ms timeout. If enough bytes are already waiting, it returns 0
            ' without sleeping.
            Dim lStartTicks As Long = Now.Ticks

            '' WAIT FOR BYTES TO ARRIVE
            Do While oSerial.BytesToRead < iBytesToReceive
                ' CHECK FOR TIMEOUT
                System.Threading.Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME)
                ' The timeout comes from iTimeoutRead, not from the port's own setting; elapsed ms
                ' are whole-number divided from 100 ns ticks.
                If (Now.Ticks - lStartTicks) \ TimeSpan.TicksPerMillisecond >= iTimeoutRead Then
                    ' raise timeout
                    Return -1
                End If
            Loop

            ' Elapsed time in ms; TransferRawPacket only checks that it is not negative.
            Return (Now.Ticks - lStartTicks) \ TimeSpan.TicksPerMillisecond
        End Function

#End Region

#End Region
    End Class
End Namespace
