' Implements a control box driver that speaks XCP over a shared LIN port and handles LIN service
' frames (ping, XCP on/off, node reassignment, bus-collision reset) on their own frame
' identifiers. XCP traffic goes from TransferRawPacket to TransferRawPacketInternal, optionally
' through a Task wrapper. That method either hands the frame to the attached multicast container
' or writes and reads the port itself, using ReadRawXCPPacket for fixed 8-byte responses.
' TransferData adds size checks, retries and result classification on top. Factory and production
' values are collected per parameter ID, merged into a parameter image by Build, downloaded and
' committed. The shared slave search, ping, reassignment and online-check methods save and restore
' port timeouts around their work. The Container and PauseMulticastCommunication members decide
' per call whether frames go through the container, directly with unicast identifiers, or directly
' with the per-node multicast identifiers.
Imports GarroVik.Communication
Imports GarroVik.Communication.ECommInfoUpdate
Imports GarroVik.Communication.ControlBoxXCP
Imports System.Threading
Imports System.IO.Ports
Namespace GarroVik.Communication

    ' Diese Kontrollbox ist nicht dazu gedacht im Tool angewählt zu werden. Sie dient nur als Basis und zur
    ' logischer Zusammenfassung der CBs welche XCPonLIN sprechen.
    ' Nur dann können weitere, unbekannte CBs einfach zugefügt werden.

    ''' <summary>
    ''' Summary of UnknownXCPOnLINControlbox.
    ''' </summary>
    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Class UnknownXCPOnLINControlbox
        Inherits ControlBoxXCP
        Implements IMultiDeviceControlbox
        Implements IMulticastCBDevice

#Region "Declarations"

        ' dies ist wichtig, da immer wieder aus Versehen hier ein Bezeichner eingefügt wurde der die Ausgabe verwirrt hat.
        Private Shared C_DEBUG_NAME As String = "UNKNOWNXCPONLIN"

        ''' <summary>
        ''' These Shadows overloads stamp every log line with C_DEBUG_NAME, so members of this class
        ''' log under their own tag and not the base class's. Instance-style calls such as
        ''' Me.ShowVerboseDebugMessage below resolve to these shared overloads as well.
        ''' </summary>
        Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal s As String,
                                                           ByVal iDebugLevel As Integer,
                                                           Optional bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub
        Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal s As String,
                                                           ByVal b As Byte(),
                                                           ByVal iDebugLevel As Integer,
                                                           Optional bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub
        Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal e As Exception,
                                                           ByVal s As String,
                                                           ByVal iDebugLevel As Integer,
                                                           Optional bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub
        ''' <summary>
        ''' The trace overloads follow the same pattern as the verbose ones: the class tag is added
        ''' first and the call is then passed to the module-level Communication routine.
        ''' </summary>
        Private Shared Shadows Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub
        Private Shared Shadows Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub
        Private Shared Shadows Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

        ''' <summary>
        ''' On boxes whose user-command protocol version is 1.2 or newer, the getter ignores the
        ''' stored value and returns 170 ms. Older boxes get the base value, which the constructor
        ''' sets to 21. The setter only writes the base value, so an assigned value is only visible
        ''' on pre-1.2 boxes. Example: version 1.1 gives 21 after construction, and version 1.2 or
        ''' 1.3 gives 170. ParameterBeginPostHook pairs with this by sleeping 170 ms only on the
        ''' older boxes.
        ''' </summary>
        Protected Overrides Property BeginParameterDownloadTimeout As Integer
            Get
                If (Me.ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New System.Version(1, 2)) >= 0) Then
                    Return UnknownXCPOnLINControlbox.C_BEGIN_PARA_DOWNLOAD_TIMEOUT_MC
                Else
                    Return MyBase.BeginParameterDownloadTimeout
                End If
            End Get
            Set(value As Integer)
                MyBase.BeginParameterDownloadTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' Mirrors BeginParameterDownloadTimeout. Version 1.2 and later get the fixed 170 ms commit
        ''' timeout, and older boxes get the stored base value of 21 set in the constructor. Because
        ''' the setter touches only the base value, the constructor can assign it before any version
        ''' information has been read.
        ''' </summary>
        Protected Overrides Property ParameterCommitTimeout As Integer
            Get
                If (Me.ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New System.Version(1, 2)) >= 0) Then
                    Return UnknownXCPOnLINControlbox.C_PARA_COMMIT_TIMEOUT
                Else
                    Return MyBase.ParameterCommitTimeout
                End If
            End Get
            Set(value As Integer)
                MyBase.ParameterCommitTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' The value comes straight from the version info. GetVersion fills it from bit 0 of the
        ''' ping reply when a ping succeeds, and the constructor taking a slave address sets it
        ''' through a fresh StructVersionInfo.
        ''' </summary>
        Public ReadOnly Property MulticastSupport As Boolean Implements IMulticastCBDevice.MulticastSupport
            Get
                Return Me.ControlboxVersionInfo.MultiCastSupport
            End Get
        End Property

        ''' <summary>
        ''' Multicast counts as active whenever a container is attached, even while
        ''' PauseMulticastCommunication routes single transfers directly over the port.
        ''' </summary>
        Public Overrides ReadOnly Property MulticastActive As Boolean
            Get
                Return Me.Container IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The field is private and is never assigned after its initializer in this class, so
        ''' ChunkSize reports 8. That matches the fixed 8-byte reads in ReadRawXCPPacket and the
        ''' 8-byte limits in TransferData.
        ''' </summary>
        Private _ChunkSize As Integer = 8

        ''' <summary> XCP daten werden immer im 8 Bytepaketen übertragen. Dies wird als Chunk-Size nach aüsen geführt. </summary>
        Friend ReadOnly Property ChunkSize As Integer
            Get
                Return _ChunkSize
            End Get
        End Property

        ''' <summary>
        ''' The value is taken from the shared C_PID_XCP_SEND identifier when the instance is
        ''' created.
        ''' </summary>
        Protected Friend ReadOnly Property MultiCastSendAddress As Byte() = C_PID_XCP_SEND
        ''' <summary>
        ''' When this is set, TransferRawPacketInternal sends through the container unless
        ''' communication is paused, and PreXCPConnectHook skips the per-node XCP_ON service
        ''' exchange.
        ''' </summary>
        Friend Property Container As MulticastCBContainerBase = Nothing
        ''' <summary>
        ''' While true with a container attached, transfers bypass the container and go directly to
        ''' the port using the per-node multicast identifiers (see PPPOnMulticast). XCPUnlock,
        ''' PreMulticastWrite and UnicastReconnect set it only temporarily and put the previous
        ''' value back in a Finally block.
        ''' </summary>
        Friend Property PauseMulticastCommunication As Boolean = False
        ''' <summary>
        ''' When the container reports a failed transfer, true lets TransferRawPacketInternal repeat
        ''' the exchange directly on the port with the unicast identifiers, and false returns the
        ''' container's failure. IsAlive forces this to false for the duration of its check.
        ''' </summary>
        Public Property UnicastRetryOnFail As Boolean = False Implements IMulticastCBDevice.UnicastRetryOnFail

        ''' <summary>
        ''' This property exposes the base class's port object to friend code such as the multicast
        ''' container, which needs to reach the port for a given box.
        ''' </summary>
        Protected Friend ReadOnly Property SerialPort As IPortWrapper
            Get
                Return Me.Serial
            End Get
        End Property

        ''' <summary>
        ''' Examples of the result: a MinSeparationTime of 9 or less gives 10. Otherwise the value
        ''' is divided by 10 and rounded by CInt, which uses banker's rounding. So 250 gives 25, 45
        ''' gives 4 and 55 gives 6.
        ''' </summary>
        Protected ReadOnly Property BulkReadTimeout As Integer
            Get
                If Me.SGetCommModeInfo.MinSeparationTime <= 9 Then
                    Return 10
                End If
                Return CInt(Me.SGetCommModeInfo.MinSeparationTime / 10)
            End Get
        End Property

        ''' <summary>
        ''' A retry count of 0 makes loops of the form "For counter = 0 To retries" run exactly
        ''' once. The constructor and IsOnline use it for single-attempt behaviour.
        ''' </summary>
        Const TRANSFER_RETRIES_CONNECTION_CHECK = 0

        ''' <summary>
        ''' These 21 ms values are used by the constructor and as the default timeouts of the shared
        ''' InitSerialInterface.
        ''' </summary>
        Const TIMEOUT_READ = 21
        Const TIMEOUT_WRITE = 21

        ''' <summary>
        ''' This 35 ms timeout is applied while service frames (ping, XCP on/off, reassign) are
        ''' exchanged, and the previous timeout is restored afterwards.
        ''' </summary>
        Const TIMEOUT_CONNECTION_CHECK = 35

        Const TIMEOUT_BEGIN_PARAMETER_DOWNLOAD = 21
        Const TIMEOUT_PARAMETER_COMMIT = 21
        Const TIMEOUT_ENTER_BOOTLOADER = 21
        ''' <summary>
        ''' The 32 bytes are handled as eight 4-byte parameters, IDs 7107 to 7135 in steps of 4, or
        ''' as one 32-byte block at address 16.
        ''' </summary>
        Const C_PRODUCTION_DATA_LENGTH = 32

        ''' <summary>
        ''' ResolveBusCollision sleeps for these 7000 ms after its broadcast, whether or not the
        ''' write succeeded.
        ''' </summary>
        Const C_WEEDING_TIMEOUT = 7000

        Const C_MIN_LIN_TIMEOUT = 21

        ''' <summary>
        ''' Time span (ms) between service to slave request and service to master response.
        ''' If during this time reset or wakeup pulse is sent, the service access is rejected by the node.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const C_SERVICE_TIMEOUT = 35

        ''' <summary>
        ''' Max. number of slaves that can be serviced at the same time.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Const C_XCP_MAX_SLAVES = 8

        Private Const C_PID_DATAPOOL As Byte = &H20

        Friend Const C_SERVICE_CMD_TO_MASTER As Byte = &H1
        Friend Const C_SERVICE_CMD_TO_SLAVE As Byte = &H2
        ''' <summary>
        ''' Message that switches the XCP service mode for one slave to ON.
        ''' The NAD is included in the data bytes. In acknoledge existing XCP channel is opend.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Const C_SERVICE_CMD_XCP_ON As Byte = &H3 '>>MASTER cmd xcp-on: pid, nad, cmd, unused
        ''' <summary>
        ''' Message that switches the XCP service mode for one slave to OFF.
        ''' The NAD is included in the data bytes.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Const C_SERVICE_CMD_XCP_OFF As Byte = &H4
        ''' <summary>
        ''' Message that queries the availabilty of a slave.
        ''' If available the slave returns an ACK else an NAK.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Const C_SERVICE_CMD_PING As Byte = &H5
        ''' <summary>
        ''' Message that informs the master that a timeout occurred.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Const C_SERVICE_CMD_TIMEOUT As Byte = &H6
        ''' <summary>
        ''' Message that informs about a NAD reassignement that is finished.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Const C_SERVICE_CMD_REASSIGNED As Byte = &H7
        ''' <summary>
        ''' ResolveBusCollision sends S0 to the broadcast node ID.
        ''' </summary>
        Friend Const C_SERVICE_CMD_S0 As Byte = &HA
        Friend Const C_SERIVCE_CMD_IDENTIDY As Byte = &HB

        ''' <summary>
        ''' The broadcast ID addresses every node (S0 and the multicast XCP_ON). The master ID 0 is
        ''' the base that the slave search adds its loop index to, so node addresses 0 to n-1 are
        ''' probed. FE is the address a device answers on before it has been given a node address.
        ''' </summary>
        Friend Const C_SERVICE_BROADCAST_NODE_ID As Byte = &HFF
        Friend Const C_SERVICE_MASTER_NODE_ID As Byte = &H0
        Friend Const C_SERVICE_UNASSIGNED_NODE_ID As Byte = &HFE

        ''' <summary>
        ''' Service acknoledge codes
        ''' </summary>
        ''' <remarks></remarks>
        Friend Const C_SERVICE_ACK As Byte = &HFF '255
        ''' <summary>
        ''' Service replies carry the echoed node address in byte 0 and one of these codes in byte
        ''' 1. The code in this file only compares byte 1 against C_SERVICE_ACK.
        ''' </summary>
        Friend Const C_SERVICE_NACK As Byte = &HFE  ' 254
        ''' <summary>Die CB ist in Transfer oder Checkt noch ab</summary>
        Friend Const C_SERVICE_BUSY As Byte = &HFD

        ''' <summary> XCP Timeout Bereich für Parameterdownloads </summary>
        Private Const C_BEGIN_PARA_DOWNLOAD_TIMEOUT_MC As Integer = 170
        ''' <summary>
        ''' The 170 ms value serves twice. It is the timeout returned for 1.2+ boxes, and it is the
        ''' fixed sleep in ParameterBeginPostHook for older boxes.
        ''' </summary>
        Private Const C_PARA_COMMIT_TIMEOUT As Integer = 170

        ''' <summary>
        ''' These are single-byte arrays because the shared-port Write and Read calls take the LIN
        ''' frame identifier as a byte array. XCP request and response use 8 and 9, and service
        ''' frames use 4 to send and 5 to read the reply.
        ''' </summary>
        Friend Shared C_PID_XCP_SEND As Byte() = {&H8}
        Friend Shared C_PID_XCP_REQUEST As Byte() = {&H9}
        Friend Shared C_PID_SERVICE_DEVICE_SEND As Byte() = {&H4}
        Friend Shared C_PID_SERVICE_DEVICE_REQUEST As Byte() = {&H5}
        Friend Shared C_PID_HS_SEND As Byte() = {&H22}
        Friend Shared C_PID_HS_REQUEST As Byte() = {&H23}

        ' Für Globale Multicast Parameterdownloads
        Friend Shared C_PPP_COMMAND As Byte = &H10
        ''' <summary>
        ''' GetVersion adds these bases to the node's service address to form its multicast
        ''' identifiers. Example: service address 3 gives the send identifier &amp;H13 and the
        ''' receive identifier &amp;H1B.
        ''' </summary>
        Friend Shared C_PPP_RESPONSE As Byte = &H18

        ''' <summary>
        ''' These flags describe byte 6 of a ping reply. Only bit 0 (multicast support) is tested in
        ''' this file, by Search4SlavesInternal and PingNode.
        ''' </summary>
        <FlagsAttribute()>
        Enum enumServicProtoPingExtension As Byte
            isMulticastSupported = 1
            isXcpChannelOpen = 2
        End Enum

#End Region

        ''' <summary>
        ''' The first Write of a factory parameter fills this by reading the parameter image.
        ''' SingleParameterCommitFactoryInternal later builds the download blob from it and requires
        ''' it to be set.
        ''' </summary>
        Private oFactoryParameter As IFactoryParameter = Nothing
        ''' <summary>
        ''' This maps a parameter ID to a value collected by single Write calls, and it is merged
        ''' into the factory image at commit. Writing an ID again replaces its earlier value.
        ''' </summary>
        Private dictMergeFWParam As New Dictionary(Of Integer, Long)
        ''' <summary>
        ''' The first Read (bFirstRead True) fills this image, and later reads with bFirstRead False
        ''' are answered from it without bus traffic.
        ''' </summary>
        Private oCachedFactoryParameter As IFactoryParameter
        ''' <summary>
        ''' These shared device and device-class values are passed to the base constructor by the
        ''' public constructors.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.UnknownXCPOnLIN
        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.XCPOnLINDevices

        ''' <summary>
        ''' Specific POW Array. Can be changed when Garrovik Sends out a customer specific Seed
        ''' </summary>
        ''' <remarks></remarks>
        Friend Shared SEED_PATTERN As Byte() = {&H0, &H0, &H0, &H0, _
                                                &H0, &H0, &H0, &H0}

        ''' <summary>
        ''' The public constructor uses the UnknownXCPOnLIN device value and the display name
        ''' "Unknown", with no slave address.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            Me.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, "Unknown")
        End Sub

        ''' <summary>
        ''' The base class is constructed first, then the port and timeouts are assigned. The two
        ''' timeout setters write only the base values, so no version info is needed yet. Data
        ''' retries are set to 0, so TransferData makes a single attempt by default. Product tables
        ''' are filled last.
        ''' </summary>
        Protected Sub New(ByVal oSerialInterfaceInstance As IPortWrapper,
                          ByVal oCBType As EnumDevice,
                          ByVal sCBName As String)
            MyBase.New(C_DEVICECLASS_TYPE, oCBType, sCBName)
            Me.Serial = oSerialInterfaceInstance
            Me.ReadTimeout = TIMEOUT_READ
            Me.WriteTimeout = TIMEOUT_WRITE
            Me.ParameterCommitTimeout = TIMEOUT_PARAMETER_COMMIT
            Me.BeginParameterDownloadTimeout = TIMEOUT_BEGIN_PARAMETER_DOWNLOAD
            Me.EnterBootloaderTimeout = TIMEOUT_ENTER_BOOTLOADER
            Me.ConnectionCheckTimeout = TIMEOUT_CONNECTION_CHECK
            iTransferRetriesData = TRANSFER_RETRIES_CONNECTION_CHECK
            Me.InitSupportedProducts()
        End Sub

        ''' <summary>
        ''' aSlaveAddress must hold at least three bytes. Index 0 becomes the XCP send identifier, 1
        ''' the receive identifier and 2 the LIN service (node) address, and a shorter array throws
        ''' IndexOutOfRangeException.
        ''' </summary>
        Protected Sub New(ByVal oSerialInterfaceInstance As IPortWrapper,
                          ByVal aSlaveAddress As Byte(),
                          ByVal oCBType As EnumDevice,
                          ByVal sCBName As String)
            Me.New(oSerialInterfaceInstance, oCBType, sCBName)
            Dim sv As New IControlBox.StructVersionInfo(True) With {.SendAddress = {aSlaveAddress(0)},
                                                                    .ReceiveAddress = {aSlaveAddress(1)},
                                                                    .ServiceAddress = {aSlaveAddress(2)}}
            Me.ControlboxVersionInfo = sv
        End Sub

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper,
                       ByVal aSlaveAddress As Byte())
            Me.New(oSerialInterfaceInstance, aSlaveAddress, C_CONTROLBOX_ENUM, "Unknown")
        End Sub

        ''' <summary>
        ''' Both tables are filled through the ByRef parameters of the shared GetSupportedProducts,
        ''' and its return value becomes the device-to-product map.
        ''' </summary>
        Private Sub InitSupportedProducts()
            Dim SupportedCBVariantName As New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
            Dim SupportedCBNameEnum As New Dictionary(Of String, EnumDevice)

            Me.SupportedCBType2ProdInfo = UnknownXCPOnLINControlbox.GetSupportedProducts(SupportedCBNameEnum, SupportedCBVariantName)
            Me.SupportedDeviceNameEnums = SupportedCBNameEnum
            Me.SupportedDeviceTypeDeviceVariantDisplayNames = SupportedCBVariantName
        End Sub

        ''' <summary>
        ''' First a table is built from product type to variant to display entries: four motion
        ''' types mapped to Dynamic_Motion and three inline types mapped to DMDinline. It is then
        ''' inverted into a map from device value to SProduct. The first product type seen for a
        ''' device creates its SProduct, and every later type only appends its variant. The
        ''' name-to-device map handed back through dicSupportedCBNameEnum is a new, empty
        ''' dictionary.
        ''' </summary>
        Public Shared Function GetSupportedProducts(ByRef dicSupportedCBNameEnum As Dictionary(Of String, EnumDevice),
                                                     ByRef dicSupportedCBVariantName As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))) As Dictionary(Of EnumDevice, IControlBox.SProduct)

            Dim dicSprod As New Dictionary(Of EnumDevice, IControlBox.SProduct)
            Dim sProdVar As New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))

            dicSupportedCBVariantName = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))

            'Generic
            sProdVar = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) From {
                       {enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay)(
                                                            {New IControlBox.SDeviceDisplay(EnumDevice.Dynamic_Motion,
                                                                                            DynamicMotion1.C_CONTROLBOX_IDENTIFIER & " Generic",
                                                                                            DynamicMotion1.C_CONTROLBOX_IDENTIFIER & " Generic")})}}
            dicSupportedCBVariantName.Add(enInternalProductType.DMS_GENERIC, sProdVar)

            'DMD500
            sProdVar = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) From {
                       {enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay)(
                                                            {New IControlBox.SDeviceDisplay(EnumDevice.Dynamic_Motion,
                                                                                            DynamicMotion1.C_CONTROLBOX_IDENTIFIER & " DMD500",
                                                                                            DynamicMotion1.C_CONTROLBOX_IDENTIFIER & " DMD500")})}}
            dicSupportedCBVariantName.Add(enInternalProductType.DMS_DMD500, sProdVar)

            'DMD660
            sProdVar = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) From {
                       {enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay)(
                                                            {New IControlBox.SDeviceDisplay(EnumDevice.Dynamic_Motion,
                                                                                            DynamicMotion1.C_CONTROLBOX_IDENTIFIER & " DMD660",
                                                                                            DynamicMotion1.C_CONTROLBOX_IDENTIFIER & " DMD660")})}}
            dicSupportedCBVariantName.Add(enInternalProductType.DMS_DMD660, sProdVar)

            'DMG90
            sProdVar = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) From {
                       {enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay)(
                                                            {New IControlBox.SDeviceDisplay(EnumDevice.Dynamic_Motion,
                                                                                            DynamicMotion1.C_CONTROLBOX_IDENTIFIER & " DMG90",
                                                                                            DynamicMotion1.C_CONTROLBOX_IDENTIFIER & " DMG90")})}}
            dicSupportedCBVariantName.Add(enInternalProductType.DMS_DMG90, sProdVar)

            'DMDinline
            sProdVar = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) From {
                       {enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay)(
                                                            {New IControlBox.SDeviceDisplay(EnumDevice.DMDinline,
                                                                                            "DMDinline-Generic",
                                                                                            "DMDinline-Generic")})}}
            dicSupportedCBVariantName.Add(enInternalProductType.DM_INLINE_GENERIC, sProdVar)

            sProdVar = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) From {
                       {enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay)(
                                                            {New IControlBox.SDeviceDisplay(EnumDevice.DMDinline,
                                                                                            "DMDinline-S",
                                                                                            "DMDinline-S")})}}
            dicSupportedCBVariantName.Add(enInternalProductType.DM_INLINE_SINGLESTAGE, sProdVar)

            sProdVar = New Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) From {
                       {enInternalProductVariant.STANDARD, New List(Of IControlBox.SDeviceDisplay)(
                                                            {New IControlBox.SDeviceDisplay(EnumDevice.DMDinline,
                                                                                            "DMDinline-D",
                                                                                            "DMDinline-D")})}}
            dicSupportedCBVariantName.Add(enInternalProductType.DM_INLINE_DUALSTAGE, sProdVar)

            dicSprod = New Dictionary(Of EnumDevice, IControlBox.SProduct)
            ' Each display entry is keyed by its DeviceType. A new SProduct is created with the
            ' office module-kit platform and the office product line, and the variant key is then
            ' added to its ProductVariants list.
            For Each devdic As KeyValuePair(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))) In dicSupportedCBVariantName
                For Each prodVar As KeyValuePair(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)) In devdic.Value
                    For Each displist As IControlBox.SDeviceDisplay In prodVar.Value
                        If Not dicSprod.ContainsKey(displist.DeviceType) Then
                            Dim t As EnumFWPlatformType = EnumFWPlatformType.OFFICE_MODULEKIT
                            Dim x As Communication.EnumProductLine = Communication.EnumProductLine.OFFICE
                            dicSprod.Add(displist.DeviceType, New IControlBox.SProduct(devdic.Key, New List(Of enInternalProductVariant), t, x))
                        End If
                        If dicSprod.ContainsKey(displist.DeviceType) Then
                            dicSprod(displist.DeviceType).ProductVariants.Add(prodVar.Key)
                        End If
                    Next
                Next
            Next
            dicSupportedCBNameEnum = New Dictionary(Of String, EnumDevice)

            ' These lines make sure the caller's variant map never lists the NotDefined or UNKNOWN
            ' placeholder types.
            If dicSupportedCBVariantName.ContainsKey(enInternalProductType.NotDefined) Then _
                dicSupportedCBVariantName.Remove(enInternalProductType.NotDefined)

            If dicSupportedCBVariantName.ContainsKey(enInternalProductType.UNKNOWN) Then _
                dicSupportedCBVariantName.Remove(enInternalProductType.UNKNOWN)

            Return dicSprod
        End Function

        ''' <summary>
        ''' Each call builds a new list. Its seven entries carry the same product types as
        ''' GetSupportedProducts, all on the XCP-on-LIN device class, the office product line and
        ''' the module-kit platform.
        ''' </summary>
        Public Shared ReadOnly Property SupportedDevices As List(Of IControlBox.SDeviceClassification)
            Get
                Dim l As New List(Of IControlBox.SDeviceClassification) From {
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPOnLINDevices, enInternalProductType.DMS_GENERIC, EnumDevice.Dynamic_Motion, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE_MODULEKIT, True),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPOnLINDevices, enInternalProductType.DMS_DMD500, EnumDevice.Dynamic_Motion, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE_MODULEKIT, True),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPOnLINDevices, enInternalProductType.DMS_DMD660, EnumDevice.Dynamic_Motion, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE_MODULEKIT, True),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPOnLINDevices, enInternalProductType.DMS_DMG90, EnumDevice.Dynamic_Motion, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE_MODULEKIT, True),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPOnLINDevices, enInternalProductType.DM_INLINE_GENERIC, EnumDevice.DMDinline, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE_MODULEKIT, True),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPOnLINDevices, enInternalProductType.DM_INLINE_SINGLESTAGE, EnumDevice.DMDinline, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE_MODULEKIT, True),
                    New IControlBox.SDeviceClassification(EnumDeviceClass.XCPOnLINDevices, enInternalProductType.DM_INLINE_DUALSTAGE, EnumDevice.DMDinline, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE_MODULEKIT, True)
                }
                Return l
            End Get
        End Property

        ''' <summary>
        ''' The instance property defers to the shared one, so both report the FASTLIN_BOOTROM
        ''' bootloader class.
        ''' </summary>
        Public Overrides ReadOnly Property SupportedBootloader As EnumBootloaderClass
            Get
                Return SupportedBootloaderStatic
            End Get
        End Property
        Public Shared ReadOnly Property SupportedBootloaderStatic As EnumBootloaderClass
            Get
                Return EnumBootloaderClass.FASTLIN_BOOTROM
            End Get
        End Property

#Region "Communication"

        ''' <summary>
        ''' The instance version passes this box's current read and write timeouts to the shared
        ''' initializer.
        ''' </summary>
        Public Overrides Function InitSerialInterface() As SCommunicationError
            Return InitSerialInterface(Me, Me.Serial, ReadTimeout, WriteTimeout)
        End Function

        ''' <summary>
        ''' instanzabhängige Initialisierung des Serial-Objects.
        ''' </summary>
        ''' <param name="oControlBox">Controlbox welche als Logdatenobjekt für die Debug daten zuständig ist</param>
        ''' <param name="oSerialPort">Schnittstelle welche initialisiert werden soll</param>
        ''' <param name="iReadTimeout">ReadTimeout</param>
        ''' <param name="iWriteTimeout">WriteTimeout</param>
        ''' <returns>
        ''' -32514: FAILED
        ''' -28176: ERROR_SWITCH_LIN_MODE
        '''      0: OK
        ''' </returns>
        ''' <remarks></remarks>
        Private Overloads Shared Function InitSerialInterface(ByVal oControlBox As ControlBox,
                                                              ByVal oSerialPort As IPortWrapper,
                                                              Optional ByVal iReadTimeout As Integer = TIMEOUT_READ,
                                                              Optional ByVal iWriteTimeout As Integer = TIMEOUT_WRITE) As SCommunicationError

            ' Both buffers are flushed, the baud rate is set to 20000 and the given timeouts are
            ' applied. If the port is already in shared LIN mode it returns OK without switching
            ' again. Otherwise it switches the port to LIN master and records the mode, so later
            ' calls skip the switch. A port that does not implement ISharedPortWrapperLIN makes
            ' the cast throw, which the Catch reports as FAILED.
            Try
                With oSerialPort
                    .DiscardOutBuffer()
                    .DiscardInBuffer()
                    .BaudRate = 20000
                    .ReadTimeout = iReadTimeout
                    .WriteTimeout = iWriteTimeout
                    If oSerialPort.ActivePortMode = IPortWrapper.EPortMode.SHARED_LIN_MCD Then
                        Return New SCommunicationError(ECommunicationError.OK)
                    End If
                    If (CType(oSerialPort, ISharedPortWrapperLIN).SwitchMode(oSerialPort, ISharedPortWrapperLIN.enumLINType.LIN_Master).IsError) Then
                        Return New SCommunicationError(ECommunicationError.ERROR_SWITCH_LIN_MODE)
                    End If
                    .ActivePortMode = IPortWrapper.EPortMode.SHARED_LIN_MCD
                End With
            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "InitSerialInterface()", -1)
                Return New SCommunicationError(ECommunicationError.FAILED, ex)
            End Try
            Return New SCommunicationError(ECommunicationError.OK)
        End Function

        ''' <summary>
        ''' Each attempt asks for exactly 8 bytes, and only a full 8-byte read counts. A short read
        ''' is logged and retried, for TransferRetriesRawPacket+1 attempts in total. PPPOnMulticast,
        ''' set just before by TransferRawPacketInternal, chooses the multicast or unicast receive
        ''' identifier. On success the buffer is replaced and OK carries 8. When every attempt is
        ''' short, the buffer is left untouched and ERROR_TIMEOUT is returned.
        ''' </summary>
        Friend Overrides Function ReadRawXCPPacket(ByRef aPacketToReceiveBuf() As Byte) As SCommunicationError
            ' lesen des "Respons" vom Convertor

            Dim aListPacketToReceiveBuf As New List(Of Byte)
            Dim iBytesReceived As Integer = 0
            Dim bTimeout As Boolean = True
            Dim iBytesToReceive As Integer = 8

            Dim bytes() As Byte

            Try
                For i As Integer = 0 To Me.iTransferRetriesRawPacket
                    ReDim bytes(iBytesToReceive - 1)

                    If Me.PPPOnMulticast Then
                        iBytesReceived = Me.Serial.Read(Me.ControlboxVersionInfo.ReceiveAddressPPPMulticast, bytes, 0, iBytesToReceive)
                    Else
                        iBytesReceived = Me.Serial.Read(Me.ControlboxVersionInfo.ReceiveAddress, bytes, 0, iBytesToReceive)
                    End If

                    If iBytesReceived = iBytesToReceive Then
                        aPacketToReceiveBuf = bytes
                        bTimeout = False
                        Exit For
                    End If
                    Me.ShowVerboseDebugMessage("ReadRawXCPPacket(): iBytesReceived <> iBytesToReceive: " & _
                                               "ToRecieve: " & iBytesToReceive & " / " & _
                                               "Received: " & iBytesReceived, 0)
                Next

            Catch ex As Exception
                Me.ShowVerboseDebugMessage(ex, "ReadRawXCPPacket()", -1)
                Return New SCommunicationError(ECommunicationError.FAILED, ex)
            End Try

            If bTimeout Then
                Me.ShowVerboseDebugMessage("ReadRawXCPPacket(): TIMEOUT", 0)
                Return New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
            Else
                Return New SCommunicationError(ECommunicationError.OK, aPacketToReceiveBuf.Length)
            End If
        End Function

        ''' <summary>
        ''' This wraps TransferRawPacket for requests and responses of at most 8 bytes each.
        ''' Out-of-range sizes, or send and receive addresses that are not exactly one byte, are
        ''' rejected before any bus traffic.
        ''' </summary>
        Friend Overrides Function TransferData(ByRef aDataToSend() As Byte,
                                               ByVal iDataBytesToSend As Integer,
                                               ByRef aDataToReceive() As Byte,
                                               ByVal iDataBytesToReceive As Integer,
                                               ByVal intBurstCount As Integer) As SCommunicationError

            Dim oCommunicationError As SCommunicationError = New SCommunicationError(ECommunicationError.OK)
            Dim aTemp() As Byte
            Dim aDataToReceiveData() As Byte
            Dim bWasErrorMessage As Boolean = False
            Dim bIsDataMessage As Boolean = False

            Dim iTransferCount As Integer
            Dim iDataBytesReceived As Integer
            Dim counter As Integer

            If iDataBytesToSend < 0 Or iDataBytesToSend > 8 Then
                Return New SCommunicationError(ECommunicationError.ERROR_PARAM_OUT_OF_RANGE)
            End If
            If iDataBytesToReceive < 0 Or iDataBytesToReceive > 8 Then
                Return New SCommunicationError(ECommunicationError.ERROR_PARAM_OUT_OF_RANGE)
            End If

            If Me.ControlboxVersionInfo.SendAddress Is Nothing OrElse
                Me.ControlboxVersionInfo.SendAddress.Length <> 1 Then
                Return New SCommunicationError(ECommunicationError.ERROR_INVALID_VERSION_INFO)
            End If

            If Me.ControlboxVersionInfo.ReceiveAddress Is Nothing OrElse
                Me.ControlboxVersionInfo.ReceiveAddress.Length <> 1 Then
                Return New SCommunicationError(ECommunicationError.ERROR_INVALID_VERSION_INFO)
            End If

            ' With nothing to receive, no buffer is made and the loop returns the first raw result
            ' directly. Otherwise a buffer of the requested size is passed, and ReadRawXCPPacket
            ' replaces it with the 8-byte frame.
            If iDataBytesToReceive <= 0 Then
                iTransferCount = 0
                aDataToReceiveData = Nothing
            Else
                iTransferCount = iDataBytesToReceive
                ReDim aDataToReceiveData(iTransferCount - 1)
            End If

            '********************************************************************************
            ' Ziele festlegen
            '********************************************************************************
            ReDim aTemp(iDataBytesToSend - 1)
            ' Only the first iDataBytesToSend bytes are copied, so aTemp.Length equals the count
            ' passed on. A count of 0 gives an empty array. A source shorter than the count makes
            ' Array.Copy throw, and this method does not catch it.
            Array.Copy(aDataToSend, aTemp, iDataBytesToSend)


            ' When RaiseDoEvents is set, pending window messages are processed once before the
            ' transfer starts.
            If Me.RaiseDoEvents Then
                Application.DoEvents()
            End If

            ' The loop makes TransferRetriesData+1 attempts. ErrorPacketInfo is reset at the start
            ' of each attempt, so it only ever holds the packet from the current attempt.
            For counter = 0 To Me.TransferRetriesData
                Dim oErrorPacket As New SErrorPacket

                Me.ErrorPacketInfo = New SErrorPacket
                oCommunicationError = Me.TransferRawPacket(aTemp, aTemp.Length, aDataToReceiveData, iTransferCount, oErrorPacket)
                iDataBytesReceived = oCommunicationError.AffectedDataBytesOrElements


                If iTransferCount = 0 Then
                    Return oCommunicationError
                End If

                ' A negative XCP response is stored in ErrorPacketInfo. Every error code except
                ' &H44 is logged. The attempt is retried only when
                ' TransferRetriesDataOnErrorReturn is set, and otherwise the loop ends.
                If oErrorPacket.PacketType = ControlBox.EnumPacketType.ERROR_MESSAGE Then
                    If CByte(oErrorPacket.ErrorCode) <> &H44 Then
                        Me.ShowVerboseDebugMessage("TransferData(): Error packet received: " & oErrorPacket.ToString(), -1)
                    End If
                    bWasErrorMessage = True
                    ErrorPacketInfo = oErrorPacket
                    If Me.TransferRetriesDataOnErrorReturn Then
                        Continue For
                    Else
                        Exit For
                    End If
                Else
                    bWasErrorMessage = False

                    ' A full 8-byte frame counts as the answer, and the count is replaced by the
                    ' requested size. Example: 4 bytes requested and 8 received means the first 4
                    ' bytes of the frame are copied out. Any other count (including 0 after a
                    ' timeout) marks the attempt as unusable and the loop tries again.
                    If iDataBytesReceived = 8 Then
                        bIsDataMessage = False
                        iDataBytesReceived = iTransferCount
                    Else
                        bIsDataMessage = True
                    End If
                End If

                If Not bIsDataMessage Then
                    ' aDataToReceive must already be at least as long as the copied count, because
                    ' Array.Copy does not resize it.
                    Array.Copy(aDataToReceiveData, 0, aDataToReceive, 0, iDataBytesReceived)
                    Exit For
                End If
            Next

            ' The outcomes rank as follows: a raw transport error first, then a negative XCP
            ' response carrying the stored packet, then a response of the wrong size, and finally
            ' OK with the requested byte count.
            If oCommunicationError.IsError Then
                Return oCommunicationError
            ElseIf bWasErrorMessage Then
                Return New SCommunicationError(ECommunicationError.ERROR_WAS_ERROR_MSG, New SCommunicationError.SErrorSpecifier(Of SErrorPacket)(ErrorPacketInfo))
            ElseIf bIsDataMessage Then
                Return New SCommunicationError(ECommunicationError.ERROR_WAS_DATA_MSG)
            Else
                Return New SCommunicationError(ECommunicationError.OK, iDataBytesReceived)
            End If
        End Function

        ''' <summary>
        ''' Each call of TransferRawPacketInternal sets this flag, and ReadRawXCPPacket reads it to
        ''' pick the receive identifier, so the read must happen inside that call.
        ''' </summary>
        Private Property PPPOnMulticast As Boolean = False

        ''' <summary>
        ''' Diese Methode schickt XCP Requests und analysiert die Antworten.
        ''' </summary>
        ''' <param name="aPacketToSend">Zu sendender XCP Request.</param>
        ''' <param name="iBytesToSend">Anzahl zu sendender Bytes.</param>
        ''' <param name="aPacketToReceive">Empfangener XCP Response.</param>
        ''' <param name="iBytesToReceive">Anzahl erwarteter Bytes.</param>
        ''' <param name="oPacketInfo">Information zur Auswertung des empfangenen XCP Response.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function TransferRawPacketInternal(ByRef aPacketToSend() As Byte,
                                                   ByVal iBytesToSend As Integer,
                                                   ByRef aPacketToReceive() As Byte,
                                                   ByVal iBytesToReceive As Integer,
                                                   ByRef oPacketInfo As SErrorPacket) As SCommunicationError

            Dim iBytesWritten As Integer = 0
            Dim iBytesReceived As Integer = 0
            Dim bTimeout As Boolean = False
            Dim bTooMuchDataReceived As Boolean = False
            Dim bWasErrorMessage As Boolean = False
            Dim oCommErrorRead As New SCommunicationError(ECommunicationError.OK)

            ' Multicast identifiers are used only when a container exists and multicast
            ' communication is paused.
            Me.PPPOnMulticast = (Not Me.Container Is Nothing AndAlso PauseMulticastCommunication)

            ' The container path sends the frame through the container and then collects the
            ' result: Item2 is the error, Item3 the response and Item4 the packet info. A send
            ' error wins, and a successful result is returned as is. A failure is returned unless
            ' UnicastRetryOnFail is set, in which case execution falls through to the direct port
            ' path. An exception while collecting is ignored unless the send already failed, so
            ' that case falls through too.
            If Not Me.Container Is Nothing AndAlso Not PauseMulticastCommunication Then
                oCommErrorRead = Me.Container.SendTransferRawPacket(Me, aPacketToSend, iBytesToSend, iBytesToReceive)
                Me.ShowVerboseDebugMessage("Multicast TransferRawPacket: SendTransferRawPacket() " & oCommErrorRead.ToFullString(), 2)
                Try
                    Dim multiRelease = Me.Container.GetResultTransferRawPacket(Me, iBytesToReceive)
                    Me.ShowVerboseDebugMessage("Multicast TransferRawPacket: GetResultTransferRawPacket() " & multiRelease.Item2.ToFullString(), 2)
                    aPacketToReceive = multiRelease.Item3
                    oPacketInfo = multiRelease.Item4

                    If oCommErrorRead.IsError Then
                        Return oCommErrorRead
                    ElseIf Not multiRelease.Item2.IsError Then
                        Return multiRelease.Item2
                    ElseIf Not Me.UnicastRetryOnFail Then
                        Return multiRelease.Item2
                    End If
                Catch ex As Exception
                    If oCommErrorRead.IsError Then
                        Return oCommErrorRead
                    End If
                End Try
            End If

            Dim iBytesReadTemp As Integer = 0
            Dim iBytesWrittenTemp As Integer = 0
            Dim bTimeoutTemp As Boolean = False
            Dim bTooMuchDataReceivedTemp As Boolean = False

            ' The packet info is reset before the direct attempts, so data left by the container
            ' path is not reported for a direct transfer.
            oPacketInfo = New SErrorPacket

            Try

                ' There are TransferRetriesRawPacket+1 attempts. Each one flushes both port
                ' buffers unless DontClearBuffer is set, and clears the per-attempt flags, so only
                ' the last attempt's flags decide the result.
                For i As Integer = 0 To Me.TransferRetriesRawPacket
                    If Not Me.DontClearBuffer Then
                        Me.Serial.DiscardInBuffer()
                        Me.Serial.DiscardOutBuffer()
                    End If
                    bTimeoutTemp = False
                    bTooMuchDataReceivedTemp = False
                    bWasErrorMessage = False

                    ' Write
                    Dim stopper As Stopwatch = New Stopwatch
                    ' With nothing to send, no write happens and the write count keeps its earlier
                    ' value (0 at first), so the attempt goes straight to reading.
                    If iBytesToSend > 0 Then
                        stopper.Start()

                        If Me.PPPOnMulticast Then
                            iBytesWrittenTemp = Me.Serial.Write(Me.ControlboxVersionInfo.SendAddressPPPMulticast, aPacketToSend, 0, iBytesToSend)
                        Else
                            iBytesWrittenTemp = Me.Serial.Write(Me.ControlboxVersionInfo.SendAddress, aPacketToSend, 0, iBytesToSend)
                        End If
                        stopper.Stop()
                        Me.ShowVerboseDebugMessage("Write: " & stopper.ElapsedMilliseconds.ToString, -1)
                    End If

                    ' A negative write count is logged. The loop then moves on to the next
                    ' attempt without reading.
                    If iBytesWrittenTemp < 0 Then

                        Me.ShowVerboseDebugMessage("TransferRawPacket(): Write: " & iBytesWrittenTemp.ToString, -1)

                    Else
                        ' A read that returns bytes is classified in order: an XCP success packet
                        ' and a negative response both end the loop at once. Any other frame
                        ' counts as data and is accepted only if its length equals
                        ' iBytesToReceive. Example: 8 bytes read while 4 were expected marks the
                        ' attempt as too much data and retries. If the last attempt still differs,
                        ' ERROR_WAS_DATA_MSG carries 8.
                        If iBytesToReceive > 0 Then

                            stopper.Restart()
                            oCommErrorRead = Me.ReadRawXCPPacket(aPacketToReceive)
                            iBytesReadTemp = oCommErrorRead.AffectedDataBytesOrElements
                            stopper.Stop()
                            Me.ShowVerboseDebugMessage("Read: " & stopper.ElapsedMilliseconds.ToString, -1)
                            If iBytesReadTemp > 0 Then
                                Dim xcperror As EnumXCPErrorPacketCode = Nothing
                                Dim errorcodePacket As Byte() = New Byte() {}
                                ' success packet
                                If CheckSuccessMessage(aPacketToReceive, enumXCPStyle.LIN, errorcodePacket) Then
                                    Me.ShowVerboseDebugMessage("TransferRawPacket(): Success-Packet received", 2)
                                    oPacketInfo.PacketType = EnumPacketType.SUCCESS_MESSAGE
                                    oPacketInfo.RawDataPacket = aPacketToReceive
                                    oPacketInfo.ErrorCodeDataPacket = errorcodePacket
                                    oPacketInfo.DateTimeString = Now.ToString
                                    Exit For
                                ElseIf CheckDataErrorMessage(aPacketToReceive, enumXCPStyle.LIN, xcperror, errorcodePacket) Then
                                    ' Fall negative response
                                    Me.ShowVerboseDebugMessage("TransferRawPacket(): Error-Packet: " & xcperror.ToString() & " as answer for: " & System.BitConverter.ToString(aPacketToSend), 0)
                                    oPacketInfo.PacketType = EnumPacketType.ERROR_MESSAGE
                                    oPacketInfo.ErrorCode = xcperror
                                    oPacketInfo.ErrorCodeDataPacket = errorcodePacket
                                    oPacketInfo.RawDataPacket = aPacketToReceive
                                    oPacketInfo.DateTimeString = Now.ToString
                                    bWasErrorMessage = True
                                    Exit For
                                Else
                                    ' keine Error oder OK packet
                                    oPacketInfo.PacketType = EnumPacketType.DATA_PACKET
                                    oPacketInfo.ErrorCodeDataPacket = New Byte() {}
                                    oPacketInfo.RawDataPacket = aPacketToReceive
                                    oPacketInfo.DateTimeString = Now.ToString
                                    If iBytesReadTemp = iBytesToReceive Then
                                        Exit For
                                    End If

                                    bTooMuchDataReceivedTemp = True
                                    Continue For
                                End If
                            Else
                                ' Timeout
                                bTimeoutTemp = True
                                Continue For
                            End If
                        Else
                            ' No bytes expected
                            iBytesReadTemp = 0
                            Exit For
                        End If
                    End If

                Next

                ' Outcomes rank as follows: a read error first, then a negative XCP response, then
                ' a timeout, then an unexpected data frame, then a failed last write, and finally
                ' OK with the bytes read.
                If oCommErrorRead.IsError Then
                    Return oCommErrorRead
                ElseIf bWasErrorMessage Then
                    Return New SCommunicationError(ECommunicationError.ERROR_WAS_ERROR_MSG, New SCommunicationError.SErrorSpecifier(Of SErrorPacket)(oPacketInfo))
                ElseIf bTimeoutTemp Then
                    Return New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
                ElseIf bTooMuchDataReceivedTemp Then
                    Return New SCommunicationError(ECommunicationError.ERROR_WAS_DATA_MSG, oCommErrorRead.AffectedDataBytesOrElements)
                ElseIf iBytesWrittenTemp < 0 Then
                    Return New SCommunicationError(ECommunicationError.FAILED)
                Else
                    Return New SCommunicationError(ECommunicationError.OK, iBytesReadTemp)
                End If
            Catch ex As Exception
                Me.ShowVerboseDebugMessage(ex, "TransferRawPacket()", -1)
                Return New SCommunicationError(ECommunicationError.FAILED, ex)
            End Try
        End Function

        ''' <summary>
        ''' i is the position past the last 128-byte boundary, minus (MaxCommandTransferObjectSize -
        ''' 2). The result is true only after more than 128 bytes in total, when i falls within 1 to
        ''' iPackageSize. Example with a maximum size of 8 (offset 6): written 130 and size 6 gives
        ''' 136 mod 128 = 8, so i = 2 and the result is true. Written 128 and size 6 gives i = 0, so
        ''' the result is false.
        ''' </summary>
        Protected Overrides Function XCPCheckDownloadTiming(ByVal iBytesWritten As Integer, ByVal iPackageSize As Integer) As Boolean
            Dim i As Integer = (iBytesWritten + iPackageSize) Mod 128 - (SConnectInfo.MaxCommandTransferObjectSize - 2)
            If (((iBytesWritten + iPackageSize) > 128)) AndAlso (i > 0) AndAlso (i <= iPackageSize) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Each call doubles one timeout, so repeated calls compound. A read timeout of 21 becomes
        ''' 42 and then 84.
        ''' </summary>
        Protected Overrides Sub XCPSetDownloadTiming(ByVal bReadTimeout As Boolean)
            If bReadTimeout = True Then
                Me.ReadTimeout = Me.ReadTimeout * 2
            Else
                Me.WriteTimeout = Me.WriteTimeout * 2
            End If

        End Sub

        ''' <summary>
        ''' Unlike the shared overload, this one neither reinitializes nor restores the port
        ''' settings. It passes a literal False for the broadcast flag, so the flag computed by the
        ''' search is discarded.
        ''' </summary>
        Public Function Search4Slaves(ByRef lbSlaveList As List(Of Byte()), ByRef oResult As IMultiDeviceControlbox.EnumMultiDeviceError) As SCommunicationError Implements IMultiDeviceControlbox.Search4Slaves
            Return Search4SlavesInternal(lbSlaveList, Me.Serial, oResult, False)
        End Function

#End Region

#Region "Multiple Control Boxes"

        ''' <param name="lbSlaveList">Liste wird verlängert und enthält am Ende der Methode alle LIN-Knotenadressen.</param>
        ''' <param name="oSerial">Seriales interface.</param>
        Public Shared Function Search4Slaves(ByRef lbSlaveList As List(Of Byte()), ByVal oSerial As IPortWrapper, ByRef oDeviceDetectionError As IMultiDeviceControlbox.EnumMultiDeviceError, ByRef bSupportXCPBroadcast As Boolean) As SCommunicationError
            ' Every port setting the search or initialization can touch is saved first. The port
            ' is then switched to LIN master with 21 ms timeouts and the search runs. The Finally
            ' block puts all saved settings back, and it also runs when initialization fails and
            ' the method returns early.
            Dim oSerialDtrEnable As Boolean = oSerial.DtrEnable
            Dim oSerialBaudRate As Integer = oSerial.BaudRate
            Dim oSerialParity As SerialPortWrapper.EParity = oSerial.Parity
            Dim oSerialDataBits As Integer = oSerial.DataBits
            Dim oSerialStopBits As SerialPortWrapper.EStopBits = oSerial.StopBits
            Dim oSerialReadTimeout As Integer = oSerial.ReadTimeout
            Dim oSerialWriteTimeout As Integer = oSerial.WriteTimeout
            Dim oSerialActivePortMode As IPortWrapper.EPortMode = oSerial.ActivePortMode
            Dim oResultSerialInit As SCommunicationError
            Dim oResult As SCommunicationError
            Try
                oResultSerialInit = InitSerialInterface(New ControlBox, oSerial, TIMEOUT_READ, TIMEOUT_WRITE)
                If oResultSerialInit.IsError Then
                    Return oResultSerialInit
                End If
                oResult = Search4SlavesInternal(lbSlaveList, oSerial, oDeviceDetectionError, bSupportXCPBroadcast)
            Finally
                With oSerial
                    .DtrEnable = oSerialDtrEnable
                    .BaudRate = oSerialBaudRate
                    .Parity = oSerialParity
                    .DataBits = oSerialDataBits
                    .StopBits = oSerialStopBits
                    .ReadTimeout = oSerialReadTimeout
                    .WriteTimeout = oSerialWriteTimeout
                    .ActivePortMode = oSerialActivePortMode
                End With
            End Try
            Return oResult
        End Function

        ''' <summary>
        ''' The search first probes node addresses 0 to n-1 with PING, then asks one unassigned
        ''' device on FE to take the lowest free address. Each found node adds a 5-byte entry to
        ''' lbSlaveList. A bus collision ends the search with a duplicate-address error.
        ''' </summary>
        Private Shared Function Search4SlavesInternal(ByRef lbSlaveList As List(Of Byte()), ByVal oSerial As IPortWrapper, ByRef oDeviceDetectionError As IMultiDeviceControlbox.EnumMultiDeviceError, ByRef bSupportXCPBroadcast As Boolean) As SCommunicationError
            ' running with LIN Master only
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim iBytes2Write As Integer = 0
            Dim iBytes2read As Integer = 0
            Dim oSerialReadTimeout As Integer = 0
            Dim oSerialWriteTimeout As Integer = 0
            Dim aReceivedBytes As Byte() = New Byte() {}
            Dim iXCPNodes As Integer = C_XCP_MAX_SLAVES
            Dim iDeviceCount As Integer
            Dim lFoundIDs As New List(Of Byte)
            ' Broadcast support is assumed unless the port is the tunnel wrapper. It is cleared
            ' later by any node that lacks the multicast bit and by any collision.
            bSupportXCPBroadcast = Not TypeOf oSerial Is LOGIClink_TunnelWrapper

            If Not TypeOf oSerial Is ISharedPortWrapperLIN Then
                bSupportXCPBroadcast = False
                Return New SCommunicationError(ECommunicationError.ERROR_CB_DOES_NOT_SUPPORT_SHARED_LIN_COMM)
            End If
            Communication.UpdateCommInfo(ECommInfoUpdate.DEVICE_DETECTION, "XCP LIN SLAVE", "")

            With CType(oSerial, ISharedPortWrapperLIN) 'Serial
                Try
                    oSerialReadTimeout = .ReadTimeout
                    oSerialWriteTimeout = .WriteTimeout
                    ' During the search both timeouts are 35 ms, and the Finally block at the end
                    ' restores the caller's values.
                    .ReadTimeout = TIMEOUT_CONNECTION_CHECK
                    .WriteTimeout = TIMEOUT_CONNECTION_CHECK

                    ' An existing list is extended, not replaced, so entries passed in by the
                    ' caller are kept and counted in the final result.
                    If lbSlaveList Is Nothing Then lbSlaveList = New List(Of Byte())

                    oCommunicationError = .StartLINCommunication
                    If Not oCommunicationError.IsError Then

                        ShowVerboseDebugMessage("Search For DMSs Slaves", -1)
                        '*************************************************************
                        ' Erste Suche
                        '*************************************************************
                        If Not (Communication.MaxExpectedNodes = -1) Then
                            iXCPNodes = Communication.MaxExpectedNodes
                        End If

                        For i As Integer = 0 To iXCPNodes - 1

                            ' The ping frame is [node address, PING]. If the write fails, only
                            ' this address is skipped.
                            iBytes2Write = .Write(C_PID_SERVICE_DEVICE_SEND, New Byte() {C_SERVICE_MASTER_NODE_ID + i, C_SERVICE_CMD_PING}, 0, 2)

                            If iBytes2Write < 0 Then
                                Continue For
                            End If

                            ' The reply layout is: byte 0 is the echoed node address, byte 1 the
                            ' ack code, bytes 2-5 the device identity bytes and byte 6 the ping
                            ' flags. A collision reported by the port stops the scan at once.
                            iBytes2read = .Read(C_PID_SERVICE_DEVICE_REQUEST, aReceivedBytes, 0, 7)
                            If .BusCollisionDetected Then
                                Communication.UpdateCommInfo(ECommInfoUpdate.BUS_COLLISION, "XCP LIN", "")
                                oDeviceDetectionError = IMultiDeviceControlbox.EnumMultiDeviceError.DUPLICATE_NODE_ADDRESS_ERROR
                                oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_DUPLICATE_NODE_ADDRESS)
                                bSupportXCPBroadcast = False
                                Exit For
                            End If

                            ' A node counts as found only if it echoes its own address and
                            ' acknowledges. The reply must then be at least 7 bytes long, since
                            ' byte 6 is read for the multicast flag. The list entry is [address,
                            ' reply bytes 2-5], and the port's wake-up timer is reset after every
                            ' hit.
                            If aReceivedBytes.Length > 1 AndAlso aReceivedBytes(0) = C_SERVICE_MASTER_NODE_ID + i AndAlso aReceivedBytes(1) = C_SERVICE_ACK Then
                                Dim IDs(4) As Byte
                                If CBool(aReceivedBytes(6) And enumServicProtoPingExtension.isMulticastSupported) = False Then
                                    bSupportXCPBroadcast = False
                                End If
                                IDs(0) = C_SERVICE_MASTER_NODE_ID + i
                                lFoundIDs.Add(C_SERVICE_MASTER_NODE_ID + i)
                                Array.Copy(aReceivedBytes, 2, IDs, 1, 4)
                                lbSlaveList.Add(IDs)
                                .ResetWakeUpTime()
                            End If
                        Next

                        If Not oCommunicationError.IsError Then
                            '*********************************************************************************************
                            ' Hier wird geprüft ob eventuell Multi-Cast Geräte welche noch keine Node ID haben vorhanden sind
                            '*********************************************************************************************
                            iBytes2Write = .Write(C_PID_SERVICE_DEVICE_SEND, New Byte() {C_SERVICE_UNASSIGNED_NODE_ID, C_SERVICE_CMD_PING}, 0, 2)

                            If iBytes2Write >= 0 Then
                                iBytes2read = .Read(C_PID_SERVICE_DEVICE_REQUEST, aReceivedBytes, 0, 6)

                                If .BusCollisionDetected Then
                                    Communication.UpdateCommInfo(ECommInfoUpdate.BUS_COLLISION, "XCP LIN", "")
                                    oDeviceDetectionError = IMultiDeviceControlbox.EnumMultiDeviceError.DUPLICATE_NODE_ADDRESS_ERROR
                                    oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_DUPLICATE_NODE_ADDRESS)
                                    bSupportXCPBroadcast = False
                                End If

                                If aReceivedBytes.Length > 1 AndAlso aReceivedBytes(0) = C_SERVICE_UNASSIGNED_NODE_ID AndAlso aReceivedBytes(1) = C_SERVICE_ACK Then

                                    ' The lowest address not yet found is chosen. Example: found
                                    ' addresses 0, 1 and 3 give the new address 2.
                                    Dim bNewNAD As Byte = 0
                                    Dim a As Byte = 0

                                    Do
                                        If Not lFoundIDs.Contains(a) Then
                                            bNewNAD = a
                                            Exit Do
                                        End If
                                        a = a + 1
                                    Loop While a <= 255

                                    ' The reassign frame is [FE, REASSIGNED, new address]. The
                                    ' device must acknowledge with FE echoed in byte 0 before it
                                    ' is added under its new address.
                                    iBytes2Write = .Write(C_PID_SERVICE_DEVICE_SEND, New Byte() {C_SERVICE_UNASSIGNED_NODE_ID, C_SERVICE_CMD_REASSIGNED, bNewNAD}, 0, 3)
                                    If iBytes2Write >= 0 Then
                                        iBytes2Write = .Read(C_PID_SERVICE_DEVICE_REQUEST, aReceivedBytes, 0, 6)
                                        If iBytes2Write >= 0 Then
                                            If aReceivedBytes(0) = C_SERVICE_UNASSIGNED_NODE_ID AndAlso aReceivedBytes(1) = C_SERVICE_ACK Then
                                                Dim IDs(4) As Byte
                                                IDs(0) = bNewNAD
                                                lFoundIDs.Add(bNewNAD)
                                                Array.Copy(aReceivedBytes, 2, IDs, 1, 4)
                                                lbSlaveList.Add(IDs)
                                                .ResetWakeUpTime()
                                            Else
                                                Communication.UpdateCommInfo(ECommInfoUpdate.BUS_COLLISION, "XCP LIN", "")
                                                oDeviceDetectionError = IMultiDeviceControlbox.EnumMultiDeviceError.DUPLICATE_NODE_ADDRESS_ERROR
                                                oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_DUPLICATE_NODE_ADDRESS)
                                                bSupportXCPBroadcast = False
                                            End If
                                        End If
                                    End If

                                End If
                            End If

                        End If
                    End If

                    ' Without an earlier error, the last write count decides the outcome. A
                    ' negative count gives ERROR_NO_SLAVES_FOUND, and otherwise OK carries the
                    ' full list length, including any entries the caller passed in.
                    If Not oCommunicationError.IsError Then
                        If iBytes2Write >= 0 Then
                            iDeviceCount = lbSlaveList.Count
                        Else
                            oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_NO_SLAVES_FOUND)
                        End If
                    End If

                    If oCommunicationError.IsError Then
                        Return oCommunicationError
                    Else
                        Return New SCommunicationError(ECommunicationError.OK, iDeviceCount)
                    End If
                Finally
                    .ReadTimeout = oSerialReadTimeout
                    .WriteTimeout = oSerialWriteTimeout
                End Try
            End With
        End Function

        ''' <summary>
        ''' This is the unlock used for multicast work. It runs the base unlock with the shared
        ''' SEED_PATTERN and the dynamic-motion seed type for the given resource.
        ''' </summary>
        Protected Friend Function MultiCastUnlock(ByVal ERessourceToUnlock As EnumRESOURCES) As SCommunicationError Implements IMulticastCBDevice.ExecuteUnlockResource
            Return Me.XCPUnlockProtectedRessource(ERessourceToUnlock, UnknownXCPOnLINControlbox.SEED_PATTERN, EnumSeedType.DYNAMIC_MOTION_SYSTEM)
        End Function

        ''' <summary>
        ''' Multicast is paused for the unlock, so its seed/key exchange goes directly over the port
        ''' with the per-node multicast identifiers when a container is attached. The previous pause
        ''' state comes back in the Finally block, even on error.
        ''' </summary>
        Friend Overrides Function XCPUnlock(ByVal aKey() As Byte, ByRef EResourceProtectionStatus As EnumRESOURCES) As SCommunicationError
            Dim bPauseMulticast As Boolean = Me.PauseMulticastCommunication
            Try
                Me.PauseMulticastCommunication = True
                Return MyBase.XCPUnlock(aKey, EResourceProtectionStatus)
            Finally
                Me.PauseMulticastCommunication = bPauseMulticast
            End Try
        End Function

        Friend Overrides Function XCPSetMTA(eAddressExtension As EnumAddressExtension, lAddress As Long) As SCommunicationError
            Return MyBase.XCPSetMTA(eAddressExtension, lAddress)
        End Function

        ''' <summary>
        ''' User commands get a 100 ms read timeout. This method does not restore the previous
        ''' value.
        ''' </summary>
        Friend Overrides Sub UserCmdCommunicationTiming()
            Me.ReadTimeout = 100
        End Sub

#End Region

#Region "XCP Command implementation"

        ''' <summary>
        ''' This overload passes Nothing as the commit-error argument.
        ''' </summary>
        Public Overrides Function SingleParameterCommit(ByVal EParameterType As IControlBox.EnumParameterType) As SCommunicationError
            Return Me.SingleParameterCommit(EParameterType, Nothing)
        End Function

        ''' <summary>
        ''' The type is checked flag by flag. Global is rejected. Factory/production runs the merged
        ''' image commit. Adaptive is rejected even after a factory commit has already run, so
        ''' FACTORY|ADAPTIVE commits the image and then returns an invalid-type error. A value with
        ''' none of the three flags returns ERROR_WRONG_PARAMETER_LENGTH.
        ''' </summary>
        Public Overrides Function SingleParameterCommit(ByVal EParameterType As IControlBox.EnumParameterType, ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)

            'Global Commit gibt hier einen Fehler
            If (EParameterType And IControlBox.EnumParameterType.PARAMETER_GLOBAL) = IControlBox.EnumParameterType.PARAMETER_GLOBAL Then
                Return New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAM_PARAMETERTYPE)
            End If

            If (EParameterType And IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) = IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION Then
                oCommunicationError = SingleParameterCommitFactoryInternal(oCommitError)
                If oCommunicationError.IsError Then
                    Return oCommunicationError
                End If
            End If

            If (EParameterType And IControlBox.EnumParameterType.PARAMETER_ADAPTIVE) = IControlBox.EnumParameterType.PARAMETER_ADAPTIVE Then
                Return New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAM_PARAMETERTYPE)
            End If

            If Not (EParameterType And IControlBox.EnumParameterType.PARAMETER_GLOBAL) = IControlBox.EnumParameterType.PARAMETER_GLOBAL And
                Not (EParameterType And IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) = IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION And
                Not (EParameterType And IControlBox.EnumParameterType.PARAMETER_ADAPTIVE) = IControlBox.EnumParameterType.PARAMETER_ADAPTIVE Then
                Return New SCommunicationError(ECommunicationError.ERROR_WRONG_PARAMETER_LENGTH)
            End If

            If oCommunicationError.IsError Then
                Return oCommunicationError
            Else
                Return New SCommunicationError(ECommunicationError.OK)
            End If
        End Function

        ''' <summary>
        ''' DeviceUnlocked is cleared before anything else. Boxes reporting a user-command version
        ''' above 0.0 use ParameterCommitInternal. Version 0.0 sends the legacy factory commit
        ''' command, waits 250 ms and calls the post hook, which does nothing at that version
        ''' because it requires a version above 1.0.
        ''' </summary>
        Protected Overrides Function ParameterCommitFactory(ByVal bAvoidS0 As Boolean,
                                                            ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)

            Me.DeviceUnlocked = False
            If (ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(0, 0)) > 0) Then

                oCommunicationError = ParameterCommitInternal(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, bAvoidS0, oCommitError)

            Else
                oCommunicationError = ParameterCommitBase(CMD_USER_COMMAND_COMMIT_FACTORY_PARAMETERS, True, oCommitError)
                If oCommunicationError.IsError Then
                    Return oCommunicationError
                End If
                Thread.Sleep(250)
                oCommunicationError = ParameterCommitSuccessPostHook(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, bAvoidS0, oCommitError)
            End If

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' This builds the two-byte commit command: the command's first byte plus a class byte,
        ''' which is &amp;H80 for global, &amp;H81 for factory and &amp;H82 for adaptive. Example:
        ''' factory gives {command byte, &amp;H81}. Only the factory class passes True as the second
        ''' argument to ParameterCommitBase.
        ''' </summary>
        Private Function ParameterCommitFinalize(ByVal EParameterType As IControlBox.EnumParameterType,
                                                 ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim bParameterClass As Byte
            Dim aCommandCopy(1) As Byte

            Select Case EParameterType
                Case IControlBox.EnumParameterType.PARAMETER_GLOBAL
                    bParameterClass = &H80
                Case IControlBox.EnumParameterType.PARAMETER_ADAPTIVE
                    bParameterClass = &H82
                Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
                    bParameterClass = &H81
                Case Else
                    Return (New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAM_PARAMETERTYPE))
            End Select

            aCommandCopy(0) = CMD_USER_COMMAND_PARAMETER_COMMIT(0)
            aCommandCopy(1) = bParameterClass

            oCommunicationError = ParameterCommitBase(aCommandCopy, EParameterType = IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, oCommitError)

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Finalization runs only on versions above 1.0, and only for global or factory commits
        ''' when bAvoidS0 is False. Versions below 1.2 sleep DISCONNECT_DELAY first. Example: 1.1
        ''' global means a sleep and then the finalize command, 1.2 finalizes at once, and 1.0
        ''' returns OK without sending anything.
        ''' </summary>
        Protected Overrides Function ParameterCommitSuccessPostHook(ByVal EParameterType As IControlBox.EnumParameterType,
                                                                    ByVal bAvoidS0 As Boolean,
                                                                    ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)

            If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(1, 0)) > 0 Then
                If Not bAvoidS0 AndAlso (EParameterType = IControlBox.EnumParameterType.PARAMETER_GLOBAL Or
                   EParameterType = IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) Then
                    If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(1, 2)) < 0 Then
                        Thread.Sleep(ControlBoxXCP.DISCONNECT_DELAY)
                    End If

                    oCommunicationError = ParameterCommitFinalize(EParameterType, oCommitError)
                Else
                    Return New SCommunicationError(ECommunicationError.OK)
                End If
            End If

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Pre-1.2 boxes wait a fixed 170 ms after the download begins. Newer boxes instead get the
        ''' 170 ms value from the BeginParameterDownloadTimeout property.
        ''' </summary>
        Protected Overrides Function ParameterBeginPostHook() As SCommunicationError
            If ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New Version(1, 2)) < 0 Then
                Thread.Sleep(C_BEGIN_PARA_DOWNLOAD_TIMEOUT_MC)
            End If
            Return New SCommunicationError(ECommunicationError.OK)
        End Function

        ''' <summary>
        ''' With a container attached, the per-node XCP_ON is skipped, because the channel is
        ''' switched through MulticastConnect instead.
        ''' </summary>
        Protected Overrides Function PreXCPConnectHook() As SCommunicationError
            If Me.Container Is Nothing Then
                Return Me.PreXCPConnectHookInternal()
            Else
                Return New SCommunicationError(ECommunicationError.OK)
            End If
        End Function

        ''' <summary>
        ''' A box without a service address returns OK without any bus traffic. Otherwise XCP_ON is
        ''' sent up to three times, each followed by a 6-byte reply read under the 35 ms timeout. An
        ''' echoed address plus ACK returns OK at once, and three misses give ERROR_TIMEOUT. The
        ''' caller's read timeout is restored in every case.
        ''' </summary>
        Private Function PreXCPConnectHookInternal() As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)

            Dim aReceivedBuffer(5) As Byte

            If Me.ControlboxVersionInfo.ServiceAddress Is Nothing OrElse
                Me.ControlboxVersionInfo.ServiceAddress.Length < 1 Then
                Return New SCommunicationError(ECommunicationError.OK)
            End If

            If Not TypeOf Serial Is ISharedPortWrapperLIN Then
                Return New SCommunicationError(ECommunicationError.ERROR_CB_DOES_NOT_SUPPORT_SHARED_LIN_COMM)
            End If
            Me.DeviceUnlocked = False

            Dim l As Integer = Serial.ReadTimeout
            Try
                Serial.ReadTimeout = TIMEOUT_CONNECTION_CHECK
                For i As Integer = 0 To 2
                    Serial.Write(C_PID_SERVICE_DEVICE_SEND, New Byte() {Me.ControlboxVersionInfo.ServiceAddress(0), C_SERVICE_CMD_XCP_ON}, 0, 2) 'Data bytes
                    Dim iReceivedBytes As Integer = Serial.Read(C_PID_SERVICE_DEVICE_REQUEST, aReceivedBuffer, 0, 6)
                    ' An unset identity hash is taken from reply bytes 2-5 before the
                    ' acknowledgement is checked. IsOnline later compares pings against this
                    ' value.
                    If Me.ControlboxVersionInfo.UniqueIDHash = 0 Then
                        Me.oControlboxVersionInfo.UniqueIDHash = System.BitConverter.ToUInt32(aReceivedBuffer, 2)
                    End If
                    If iReceivedBytes > 0 AndAlso
                    aReceivedBuffer(0) = Me.ControlboxVersionInfo.ServiceAddress(0) AndAlso
                    aReceivedBuffer(1) = C_SERVICE_ACK Then
                        Return New SCommunicationError(ECommunicationError.OK)
                    Else
                        oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
                    End If
                Next
            Finally
                Serial.ReadTimeout = l
            End Try

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' XCP_OFF is sent up to four times with a 2-byte reply read each time. OK with 0 is
        ''' returned on the first echoed ACK, and ERROR_TIMEOUT after four misses. ServiceAddress(0)
        ''' is read here without a guard, so a service address must be set.
        ''' </summary>
        Protected Overrides Function PostXCPDisconnectHook() As SCommunicationError

            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim aReceivedBuffer() As Byte = {}

            If Not TypeOf Serial Is ISharedPortWrapperLIN Then
                Return New SCommunicationError(ECommunicationError.ERROR_CB_DOES_NOT_SUPPORT_SHARED_LIN_COMM)
            End If

            Dim l As Integer = Serial.ReadTimeout
            Try
                Serial.ReadTimeout = TIMEOUT_CONNECTION_CHECK
                For i As Integer = 0 To 3
                    Serial.Write(C_PID_SERVICE_DEVICE_SEND, New Byte() {Me.ControlboxVersionInfo.ServiceAddress(0), C_SERVICE_CMD_XCP_OFF}, 0, 2) 'Data bytes
                    Dim iReceivedBytes As Integer = Serial.Read(C_PID_SERVICE_DEVICE_REQUEST, aReceivedBuffer, 0, 2)
                    If iReceivedBytes > 0 AndAlso
                    aReceivedBuffer(0) = Me.ControlboxVersionInfo.ServiceAddress(0) AndAlso
                    aReceivedBuffer(1) = C_SERVICE_ACK Then
                        Return New SCommunicationError(ECommunicationError.OK, 0)
                    Else
                        oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
                    End If
                Next
            Finally
                Serial.ReadTimeout = l
            End Try

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' This overload reads from the factory/production parameters by default.
        ''' </summary>
        Public Overloads Function Read(ByVal iParameterID As Integer,
                                       ByRef aReadData() As Byte,
                                       ByVal iBytesToRead As Integer,
                                       ByVal bFirstRead As Boolean) As SCommunicationError
            Return Me.Read(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, iParameterID, aReadData, iBytesToRead, bFirstRead)
        End Function

        ''' <summary>
        ''' The value is read as a Long and turned into 8 bytes in the machine's byte order,
        ''' little-endian on x86, whatever iBytesToRead says. Example: 0x12345678 becomes {78, 56,
        ''' 34, 12, 0, 0, 0, 0}. On error aReadData is left unchanged.
        ''' </summary>
        Public Overrides Function Read(ByVal oParameterType As IControlBox.EnumParameterType,
                                        ByVal iParameterID As Integer,
                                        ByRef aReadData() As Byte,
                                        ByVal iBytesToRead As Integer,
                                        ByVal bFirstRead As Boolean) As SCommunicationError
            Dim oComError As New SCommunicationError(ECommunicationError.OK)
            Dim lValue As Long = 0

            oComError = Me.Read(oParameterType, iParameterID, lValue, iBytesToRead, bFirstRead)
            If Not oComError.IsError Then aReadData = BitConverter.GetBytes(lValue)

            Return oComError
        End Function

        ''' <summary>
        ''' Only factory/production parameters are supported. A first read loads the parameter image
        ''' and caches it, and later reads use the cache. If that first load fails, the previous
        ''' cache stays in place. A missing ID gives ERROR_IMAGE_NOT_CONTAIN_PARAMETERID, and an
        ''' empty cache gives ERROR_NO_FACTORYPARAMETER_FOUND.
        ''' </summary>
        Public Overloads Function Read(ByVal oParameterType As IControlBox.EnumParameterType,
                                       ByVal iParameterID As Integer,
                                       ByRef parameterValue As Long,
                                       ByVal iBytesToRead As Integer,
                                       ByVal bFirstRead As Boolean) As SCommunicationError

            Dim oComError As New SCommunicationError(ECommunicationError.OK)

            Select Case oParameterType
                Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
                    Try
                        If bFirstRead Then
                            Dim oReadFactoryParameter As IFactoryParameter = Nothing
                            oComError = Me.ReadFactoryParameterImage(oReadFactoryParameter)
                            If oComError.IsError Then
                                Return oComError
                            End If
                            oCachedFactoryParameter = oReadFactoryParameter
                        End If
                        If oCachedFactoryParameter IsNot Nothing Then
                            If oCachedFactoryParameter.Payload.ContainsKey(iParameterID) Then
                                parameterValue = oCachedFactoryParameter.Payload(iParameterID)
                            Else
                                oComError = New SCommunicationError(ECommunicationError.ERROR_IMAGE_NOT_CONTAIN_PARAMETERID)
                            End If
                        Else
                            oComError = New SCommunicationError(ECommunicationError.ERROR_NO_FACTORYPARAMETER_FOUND)
                        End If
                    Catch ex As Exception
                        oComError = New SCommunicationError(ECommunicationError.FAILED, ex)
                    End Try
                Case Else
                    Return New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAM_PARAMETERTYPE)
            End Select
            Return oComError

        End Function

        ''' <summary>
        ''' In this class the image read reports ERROR_CB_COMMMODE_DOES_NOT_SUPPORT, so the first
        ''' factory Read or Write fails unless a derived class overrides this method.
        ''' </summary>
        Protected Overridable Function ReadFactoryParameterImage(ByRef oFactoryParameter As IFactoryParameter) As SCommunicationError
            'Not Supported here
            Return New SCommunicationError(ECommunicationError.ERROR_CB_COMMMODE_DOES_NOT_SUPPORT)
        End Function

#End Region

#Region "XCP Threading"

        Public Property UseTransferThreading As Boolean = False

        Public Property UseImageReadWriteThreading As Boolean = False

        ''' <param name="aPacketToSend">
        ''' Im Byte() befindet sich die XCP Request zur Abfrage
        ''' </param>
        ''' <param name="iBytesToSend">
        ''' Anzahl Byte welche zu versenden sind
        ''' </param>
        ''' <param name="aPacketToReceive">
        ''' Im Byte() befindet sich die XCP Responce (So auch bei Error)
        ''' </param>
        ''' <param name="iBytesToReceive">
        ''' Anzahl Datenbytes welche empfangen werden sollten.
        ''' </param>
        ''' <param name="oPacketInfo">
        ''' Acknowledge Packete werden sowohl selber übersetzt, wie auch da zu Verfügung gestellt 
        ''' </param>
        ''' <returns>
        ''' Standard Control Box Fehlermeldung bzw Anzahl Bytes welche empfangen werden sollen.
        ''' </returns>
        ''' <remarks></remarks>
        Friend Overrides Function TransferRawPacket(ByRef aPacketToSend() As Byte,
                                                    ByVal iBytesToSend As Integer,
                                                    ByRef aPacketToReceive() As Byte,
                                                    ByVal iBytesToReceive As Integer,
                                                    ByRef oPacketInfo As SErrorPacket) As SCommunicationError
            ' UseTransferThreading chooses between the Task wrapper with its 200 ms wait and the
            ' direct internal transfer.
            If Me.UseTransferThreading Then
                Return TransferRawPacketTask(aPacketToSend, iBytesToSend, aPacketToReceive, iBytesToReceive, oPacketInfo)
            Else
                Return TransferRawPacketInternal(aPacketToSend, iBytesToSend, aPacketToReceive, iBytesToReceive, oPacketInfo)
            End If
        End Function

        Private Function TransferRawPacketTask(ByRef aPacketToSend() As Byte,
                                               ByVal iBytesToSend As Integer,
                                               ByRef aPacketToReceive() As Byte,
                                               ByVal iBytesToReceive As Integer,
                                               ByRef oPacketInfo As SErrorPacket) As SCommunicationError

            Dim result As New SCommunicationError(ECommunicationError.OK)
            Dim infoPacket As SErrorPacket = oPacketInfo
            ' VB lambdas cannot use ByRef parameters, so the arrays and the packet info go through
            ' locals and are copied back afterwards. On a 200 ms timeout the transfer is still
            ' awaited, so the port is free again, and ERROR_TIMEOUT is returned with whatever the
            ' locals hold then.
            Dim bytesToSend() As Byte = aPacketToSend
            Dim bytesToReceive() As Byte = aPacketToReceive
            Dim oTransfer As Task = Task.Run(
                Sub()
                    result = Me.TransferRawPacketInternal(bytesToSend, iBytesToSend, bytesToReceive, iBytesToReceive, infoPacket)
                End Sub)
            If Not oTransfer.Wait(TimeSpan.FromMilliseconds(200)) Then

                oTransfer.Wait()
                result = New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
            End If
            oPacketInfo = infoPacket
            aPacketToSend = bytesToSend
            aPacketToReceive = bytesToReceive
            Return result
        End Function

#Region "ThreadedMethodCalls"

        ''' <summary>
        ''' Only global and factory commits go through the background-thread path. Note that And
        ''' (not AndAlso) evaluates both sides.
        ''' </summary>
        Public Overrides Function ParameterCommit(ByVal EParameterType As IControlBox.EnumParameterType,
                                                  ByVal bAvoidS0 As Boolean,
                                                  ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
            If Me.UseImageReadWriteThreading And (EParameterType = IControlBox.EnumParameterType.PARAMETER_GLOBAL Or
                                                  EParameterType = IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) Then
                Return ParameterCommitThreading(EParameterType, bAvoidS0, oCommitError)
            Else
                Return MyBase.ParameterCommit(EParameterType, bAvoidS0, oCommitError)
            End If
        End Function

        ''' <summary>
        ''' The base commit runs on a background thread while this thread polls every millisecond
        ''' and pumps window messages about every 50 polls, so the UI stays responsive. There is no
        ''' time limit. Join ensures the thread has finished before the results are read. The commit
        ''' error travels through a local, because lambdas cannot capture ByRef parameters.
        ''' </summary>
        Private Function ParameterCommitThreading(ByVal EParameterType As IControlBox.EnumParameterType,
                                                  ByVal bAvoidS0 As Boolean,
                                                  ByRef oCommitError As EnumXCPCommitError) As SCommunicationError

            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim iCountSlepp As Integer = 0
            Dim bResult As Boolean = False
            Dim oEnumError As EnumXCPCommitError = oCommitError

            Dim oThread As New Thread(Sub()
                                          oCommunicationError = MyBase.ParameterCommit(EParameterType, bAvoidS0, oEnumError)
                                          bResult = True
                                      End Sub) With {.IsBackground = True}
            oThread.Start()
            While Not bResult

                If iCountSlepp >= 50 Then
                    Application.DoEvents()
                    iCountSlepp = 0
                End If
                Thread.Sleep(1)
                iCountSlepp = iCountSlepp + 1
            End While
            oThread.Join()
            oCommitError = oEnumError
            Return oCommunicationError
        End Function

        Public Overrides Function ParameterCommit(ByVal bAvoidS0 As Boolean,
                                                  ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
            If Me.UseImageReadWriteThreading Then
                Return ParameterCommitTask(bAvoidS0, oCommitError)
            Else
                Return MyBase.ParameterCommit(bAvoidS0, oCommitError)
            End If
        End Function

        ''' <summary>
        ''' The base commit gets 5000 ms. On timeout the task is not awaited further, and
        ''' ERROR_TIMEOUT is returned with whatever the local error value holds at that moment.
        ''' </summary>
        Private Function ParameterCommitTask(ByVal bAvoidS0 As Boolean,
                                             ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim oEnumError As EnumXCPCommitError = oCommitError

            If Not Task.Run(
                Sub()
                    oCommunicationError = MyBase.ParameterCommit(bAvoidS0, oEnumError)
                End Sub).Wait(TimeSpan.FromMilliseconds(5000)) Then

                oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
            End If
            oCommitError = oEnumError
            Return oCommunicationError
        End Function

        ''' <summary>
        ''' The pause flag is saved and restored in the Finally block, so any change made to it
        ''' during the download is undone when this method returns.
        ''' </summary>
        Public Overrides Function BeginParameterDownload(ByVal ParameterType As IControlBox.EnumParameterType) As SCommunicationError
            'Default Aufruf
            Dim bPause As Boolean = Me.PauseMulticastCommunication
            Try

                If Me.UseImageReadWriteThreading And (ParameterType = IControlBox.EnumParameterType.PARAMETER_GLOBAL Or _
                                                        ParameterType = IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) Then
                    Return Me.BeginParameterDownloadTask(ParameterType)
                Else
                    Return MyBase.BeginParameterDownload(ParameterType)
                End If
            Finally
                Me.PauseMulticastCommunication = bPause
            End Try
        End Function

        ''' <summary>
        ''' The typed begin-download gets 200 ms on a worker task, and ERROR_TIMEOUT is reported if
        ''' it has not finished by then.
        ''' </summary>
        Private Function BeginParameterDownloadTask(ByVal ParameterType As IControlBox.EnumParameterType) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            If Not Task.Run(
                Sub()
                    oCommunicationError = MyBase.BeginParameterDownload(ParameterType)
                End Sub).Wait(TimeSpan.FromMilliseconds(200)) Then

                oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
            End If
            Return oCommunicationError
        End Function


        ''' <summary>
        ''' Same as above for the parameterless base call: a 200 ms limit, then ERROR_TIMEOUT.
        ''' </summary>
        Private Function BeginParameterDownloadTask() As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            If Not Task.Run(
                Sub()
                    oCommunicationError = MyBase.BeginParameterDownload()
                End Sub).Wait(TimeSpan.FromMilliseconds(200)) Then

                oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
            End If
            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Reads of global or factory parameter memory go through a task with a 10-second limit
        ''' when image threading is on. Every other location is read directly.
        ''' </summary>
        Public Overrides Function Read(ByVal EDataLocation As IControlBox.EnumDataLocation, ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer, ByVal iReadChunkSize As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError

            If Me.UseImageReadWriteThreading And (EDataLocation = IControlBox.EnumDataLocation.PARAMETER_GLOBAL Or
                                                  EDataLocation = IControlBox.EnumDataLocation.FACTORY_PARAMETER) Then
                Return ReadTask(EDataLocation, aReadData, lAddress, iBytesToRead, iReadChunkSize, oErrorPacket)
            Else
                Return MyBase.Read(EDataLocation, aReadData, lAddress, iBytesToRead, iReadChunkSize, oErrorPacket)
            End If
        End Function

        Public Overrides Function Read(ByVal EDataLocation As IControlBox.EnumDataLocation,
                                       ByRef aReadData() As Byte,
                                       ByVal lAddress As Long,
                                       ByVal iBytesToRead As Integer,
                                       Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError
            If Me.UseImageReadWriteThreading And (EDataLocation = IControlBox.EnumDataLocation.PARAMETER_GLOBAL Or
                                                  EDataLocation = IControlBox.EnumDataLocation.FACTORY_PARAMETER) Then
                Return ReadTask(EDataLocation, aReadData, lAddress, iBytesToRead, oErrorPacket)
            Else
                Return MyBase.Read(EDataLocation, aReadData, lAddress, iBytesToRead, oErrorPacket)
            End If
        End Function

        ''' <summary>
        ''' The ByRef array and error packet are copied into locals for the lambda and copied back
        ''' after the wait, whether or not it timed out.
        ''' </summary>
        Private Function ReadTask(ByVal EDataLocation As IControlBox.EnumDataLocation,
                                  ByRef aReadData() As Byte,
                                  ByVal lAddress As Long,
                                  ByVal iBytesToRead As Integer,
                                  ByVal iReadChunkSize As Integer,
                                  Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim oErrorPacketInfo As SErrorPacket = oErrorPacket
            Dim dataTo As Byte() = aReadData
            If Not Task.Run(
            Sub()
                oCommunicationError = MyBase.Read(EDataLocation, dataTo, lAddress, iBytesToRead, iReadChunkSize, oErrorPacketInfo)
            End Sub).Wait(TimeSpan.FromMilliseconds(10000)) Then
                oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
            End If
            aReadData = dataTo
            oErrorPacket = oErrorPacketInfo
            Return oCommunicationError
        End Function

        Private Function ReadTask(ByVal EDataLocation As IControlBox.EnumDataLocation,
                                  ByRef aReadData() As Byte,
                                  ByVal lAddress As Long,
                                  ByVal iBytesToRead As Integer,
                                  Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim oErrorPacketInfo As SErrorPacket = oErrorPacket
            'Threading Methode
            Dim dataTo As Byte() = aReadData
            If Not Task.Run(
            Sub()
                oCommunicationError = MyBase.Read(EDataLocation, dataTo, lAddress, iBytesToRead, oErrorPacketInfo)
            End Sub).Wait(TimeSpan.FromMilliseconds(10000)) Then
                oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
            End If
            aReadData = dataTo
            oErrorPacket = oErrorPacketInfo
            Return oCommunicationError
        End Function


        ''' <summary>
        ''' For ID writes on pre-1.2 boxes, bit 0 of CommModeOptional is cleared for this call only.
        ''' In XCP that bit is the master block mode flag, so &amp;H03 becomes &amp;H02. The
        ''' original options come back in the Finally block, even when the write fails.
        ''' </summary>
        Public Overrides Function Write(ByVal EDataLocation As IControlBox.EnumDataLocation, ByVal aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError
            Dim oSGetCommModeInfo As ControlBoxXCP.EnumCOMM_MODE_OPTIONAL = Me.SGetCommModeInfo.CommModeOptional
            Dim oCommunicationError As SCommunicationError

            Try
                If EDataLocation = IControlBox.EnumDataLocation.ID AndAlso Me.ControlboxVersionInfo.UserCMDProtocolVersion.CompareTo(New System.Version(1, 2)) < 0 Then
                    Me.SGetCommModeInfo.CommModeOptional = CType(Me.SGetCommModeInfo.CommModeOptional And &HFE, ControlBoxXCP.EnumCOMM_MODE_OPTIONAL)
                End If

                If Me.UseImageReadWriteThreading And (EDataLocation = IControlBox.EnumDataLocation.PARAMETER_GLOBAL Or
                                                      EDataLocation = IControlBox.EnumDataLocation.FACTORY_PARAMETER) Then
                    oCommunicationError = WriteTask(EDataLocation, aWriteData, lAddress, iBytesToWrite, oErrorPacket)
                Else
                    oCommunicationError = MyBase.Write(EDataLocation, aWriteData, lAddress, iBytesToWrite, oErrorPacket)
                End If
            Finally
                Me.SGetCommModeInfo.CommModeOptional = oSGetCommModeInfo
            End Try

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Parameter image writes get 60 seconds on a worker task, and ERROR_TIMEOUT is returned if
        ''' the task has not finished by then.
        ''' </summary>
        Private Function WriteTask(ByVal EDataLocation As IControlBox.EnumDataLocation,
                                   ByVal aWriteData() As Byte,
                                   ByVal lAddress As Long,
                                   ByVal iBytesToWrite As Integer,
                                   Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim oErrorPacketInfo As SErrorPacket = oErrorPacket

            If Not Task.Run(
            Sub()
                oCommunicationError = MyBase.Write(EDataLocation, aWriteData, lAddress, iBytesToWrite, oErrorPacketInfo)
            End Sub).Wait(TimeSpan.FromMilliseconds(60000)) Then
                oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
            End If
            oErrorPacket = oErrorPacketInfo
            Return oCommunicationError
        End Function

#End Region

#End Region

#Region "Parameter"

        ''' <summary>
        ''' This overload writes to the factory/production parameters by default.
        ''' </summary>
        Public Overloads Function Write(ByVal iParameterID As Integer,
                                        ByVal aWriteData() As Byte,
                                        ByVal bFirstWrite As Boolean) As SCommunicationError
            Return Me.Write(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, iParameterID, aWriteData, bFirstWrite)
        End Function

        ''' <summary>
        ''' The Long becomes 8 bytes, but the main Write keeps only the first 4 as an Int32.
        ''' Example: &amp;H100000005 is stored as 5.
        ''' </summary>
        Public Overloads Function Write(ByVal oParameterType As IControlBox.EnumParameterType,
                                        ByVal iParameterID As Integer,
                                        ByVal parameterValue As Long,
                                        ByVal bFirstWrite As Boolean) As SCommunicationError
            Return Me.Write(oParameterType, iParameterID, BitConverter.GetBytes(parameterValue), bFirstWrite)
        End Function

        ''' <summary>
        ''' Nothing is sent to the device here. The first write loads the image into
        ''' oFactoryParameter, and each value is staged in dictMergeFWParam for the next factory
        ''' commit. Data shorter than 4 bytes is padded with zeros: {&amp;H05} stores 5 and an empty
        ''' array stores 0. The bytes {FF, FF, FF, FF} store -1, because the Int32 is sign-extended
        ''' into the Long.
        ''' </summary>
        Public Overrides Function Write(ByVal oParameterType As IControlBox.EnumParameterType,
                                        ByVal iParameterID As Integer,
                                        ByVal aWriteData() As Byte,
                                        ByVal bFirstWrite As Boolean) As SCommunicationError
            Dim oComError As SCommunicationError = New SCommunicationError(ECommunicationError.OK)

            Select Case oParameterType
                Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
                    If bFirstWrite Then
                        oComError = Me.ReadFactoryParameterImage(Me.oFactoryParameter)
                    End If

                    If Not oComError.IsError Then
                        If Me.dictMergeFWParam.ContainsKey(iParameterID) Then
                            Me.dictMergeFWParam.Remove(iParameterID)
                        End If

                        If aWriteData.Length < 4 Then
                            ReDim Preserve aWriteData(3)
                        End If

                        Me.dictMergeFWParam.Add(iParameterID, BitConverter.ToInt32(aWriteData, 0))
                    End If
                Case Else
                    Return New SCommunicationError(ECommunicationError.ERROR_INVALID_PARAM_PARAMETERTYPE)
            End Select

            Return oComError
        End Function

        ''' <summary>
        ''' This is the commit path for staged single values. It needs the image loaded by a first
        ''' Write. Build merges the staged values into a blob for the box's factory config version,
        ''' and the blob is then downloaded: begin download, write at address 0, commit with
        ''' bAvoidS0 False. A failed Build returns ERROR_CREATE_FACTORY_PARAMETER_BLOB before any
        ''' bus traffic.
        ''' </summary>
        Private Function SingleParameterCommitFactoryInternal(ByRef oCommitError As EnumXCPCommitError) As SCommunicationError
            Dim oComError As SCommunicationError = New SCommunicationError(ECommunicationError.OK)

            Try
                If (Me.oFactoryParameter IsNot Nothing) Then

                    Dim aData() As Byte = {}
                    If Me.oFactoryParameter.Build(Me.ControlboxVersionInfo.FactoryConfigVersion, aData, Me.dictMergeFWParam, New List(Of String)) Then

                        oComError = Me.BeginParameterDownloadFactory

                        If Not oComError.IsError Then
                            oComError = Me.Write(IControlBox.EnumDataLocation.FACTORY_PARAMETER, aData, 0, aData.Length)
                        End If
                    Else
                        Return New SCommunicationError(ECommunicationError.ERROR_CREATE_FACTORY_PARAMETER_BLOB)
                    End If

                    If Not oComError.IsError Then
                        oComError = Me.ParameterCommitFactory(False, oCommitError)
                    End If
                Else
                    Return New SCommunicationError(ECommunicationError.ERROR_NO_FACTORYPARAMETER_FOUND)
                End If

            Catch ex As Exception

                Return New SCommunicationError(ECommunicationError.FAILED, ex)
            End Try

            Return oComError
        End Function

#End Region

#Region "Application Life Cycle"

        ''' <summary>
        ''' A burst is treated as a plain online check.
        ''' </summary>
        Public Overrides Function SendBurst() As Boolean
            Return IsOnline()
        End Function

        ''' <summary>
        ''' The check is a single ping with connection-check settings. Timeout and retry settings
        ''' are saved first, the ping runs, and the settings are restored afterwards. The node
        ''' counts as online only if it echoes its service address, acknowledges, and returns
        ''' identity bytes 2-5 equal to the stored UniqueIDHash. -40 marks a reply that does not
        ''' match.
        ''' </summary>
        Public Overrides Function IsOnline() As Boolean
            Dim iSerialBytesWritten As Integer
            Dim aByte(5) As Byte
            Dim oSerialReadTimeout As Integer = ReadTimeout
            Dim iRetries As Integer = TransferRetriesRawPacket
            Dim oVariationRead As Integer = TransferRetriesData
            Dim bVariant As Boolean = TransferRetriesDataOnErrorReturn

            If Not TypeOf Serial Is ISharedPortWrapperLIN Then
                Return False
            End If

            ' Initialization may switch the port to LIN master mode before the ping is sent.
            If InitSerialInterface().IsError Then
                Return False
            End If

            Try
                ReadTimeout = ConnectionCheckTimeout
            Catch ex As Exception
                Return False
            End Try

            ' With retries at 0, the loop below makes exactly one ping attempt.
            TransferRetriesRawPacket = TRANSFER_RETRIES_CONNECTION_CHECK
            TransferRetriesData = TRANSFER_RETRIES_CONNECTION_CHECK
            TransferRetriesDataOnErrorReturn = True

            For counter As Integer = 0 To Me.TransferRetriesData
                iSerialBytesWritten = Serial.Write(C_PID_SERVICE_DEVICE_SEND, New Byte() {Me.ControlboxVersionInfo.ServiceAddress(0), C_SERVICE_CMD_PING}, 0, 2) 'Data bytes

                If iSerialBytesWritten < 0 Then
                    Continue For
                End If

                iSerialBytesWritten = Serial.Read(C_PID_SERVICE_DEVICE_REQUEST, aByte, 0, 6)

                If iSerialBytesWritten >= 0 AndAlso aByte.Length > 1 Then
                    ' The reply bytes 2-5 are read as a little-endian UInt32 and must equal the
                    ' hash captured earlier by PreXCPConnectHookInternal or GetVersion.
                    Dim i As UInt32 = System.BitConverter.ToUInt32(aByte, 2)

                    If aByte(0) = Me.ControlboxVersionInfo.ServiceAddress(0) AndAlso _
                        aByte(1) = C_SERVICE_ACK AndAlso _
                        Me.ControlboxVersionInfo.UniqueIDHash = i Then

                        CType(Serial, ISharedPortWrapperLIN).ResetWakeUpTime()
                        iSerialBytesWritten = 0
                        Exit For
                    End If
                    iSerialBytesWritten = -40
                Else
                    iSerialBytesWritten = -40
                End If
            Next

            Try
                ReadTimeout = oSerialReadTimeout
            Catch ex As Exception
                Return False
            End Try

            TransferRetriesRawPacket = iRetries
            TransferRetriesData = oVariationRead
            TransferRetriesDataOnErrorReturn = bVariant


            If iSerialBytesWritten < 0 Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Aliveness here means a successful XCP Connect. The time the check took is logged in
        ''' milliseconds, also when the check throws.
        ''' </summary>
        Public Overrides Function IsAlive() As Boolean
            Dim oStopWatch As Date = Now

            Try
                If Me.IsAlive(-1, -1) Then
                    Return True
                Else
                    Return False
                End If
            Finally
                Me.ShowVerboseDebugMessage("IsAlive(): Time [ms]: " & (CInt(Now.Subtract(oStopWatch).TotalMilliseconds.ToString)), -1)
            End Try

            Return False
        End Function

        ''' <summary>
        ''' The two arguments do not affect the check. Unicast retry is switched off so that a
        ''' container failure is not hidden by a direct retry, and its previous value is restored in
        ''' the Finally block.
        ''' </summary>
        Public Overloads Function IsAlive(ByVal intNumberOfRetries As Integer,
                                          ByVal intTimeout As Integer) As Boolean
            Dim bUnicastRetryOnFail As Boolean = Me.UnicastRetryOnFail

            Try
                Me.UnicastRetryOnFail = False
                Return Not Me.Connect.IsError
            Finally
                Me.UnicastRetryOnFail = bUnicastRetryOnFail
            End Try
        End Function

        ''' <summary>
        ''' This reads the count, then the diagnostic version, then each entry with an initial
        ''' 2-byte length. Entries that fail to read are skipped without an error. The returned
        ''' count is the logged count, not the list length: 3 logged with 1 failing gives 2 entries
        ''' and a result of 3. A count of 0 returns OK with 0 before the version is read.
        ''' </summary>
        Public Overrides Function ReadFaultEntries(ByRef SFaultEntries As System.Collections.Generic.List(Of IControlBox.StructFaultEntry)) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim iNumberOfFaultEntries As Integer = 0
            Dim oDiagVersion As System.Version = New Version(0, 0, 0)
            SFaultEntries = New List(Of IControlBox.StructFaultEntry)


            oCommunicationError = Me.ReadNumberOfLoggedFaults(iNumberOfFaultEntries)
            If oCommunicationError.IsError Then
                Return oCommunicationError
            End If

            If iNumberOfFaultEntries = 0 Then
                Return New SCommunicationError(ECommunicationError.OK, 0)
            End If

            oCommunicationError = ReadFaultEntryDiagVersion(oDiagVersion)

            If oCommunicationError.IsError Then
                Return oCommunicationError
            End If

            For i As Integer = 0 To iNumberOfFaultEntries - 1
                Dim aReadBuff(1) As Byte
                oCommunicationError = Me.ReadFaultEntry(aReadBuff, i, 2)
                If Not oCommunicationError.IsError Then
                    Dim sStructFaultEntry As New IControlBox.StructFaultEntry
                    sStructFaultEntry.DiagVersion = oDiagVersion
                    sStructFaultEntry.DeviceClass = Me.GetDeviceClassEnum
                    sStructFaultEntry.CurrentFaultEntryNumber = i
                    sStructFaultEntry.Data = aReadBuff
                    SFaultEntries.Add(sStructFaultEntry)
                End If
            Next

            Return New SCommunicationError(ECommunicationError.OK, iNumberOfFaultEntries)
        End Function

        ''' <summary>
        ''' The fault-memory pool value is cast to a data location for ReadDynamic. On success the
        ''' length is updated to the size of the data actually returned.
        ''' </summary>
        Public Overrides Function ReadFaultEntry(ByRef aDataRead() As Byte, ByVal iFaultEntryNumber As Integer, ByRef iFaultEntryLength As Integer) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError

            oCommunicationError = Me.ReadDynamic(CType(EnumDataPoolType.FAULT_MEMORY, EnumDataLocation), aDataRead, iFaultEntryNumber, iFaultEntryLength, 2)

            If Not oCommunicationError.IsError Then
                If Not aDataRead Is Nothing AndAlso aDataRead.Length > 0 Then
                    iFaultEntryLength = aDataRead.Length
                End If
            End If
            Return oCommunicationError
        End Function

        ''' <summary>
        ''' After the base version read succeeds, the fixed LIN and XCP properties are filled in.
        ''' The node is pinged only when the caller passed DeviceClass 0. A successful ping sets the
        ''' multicast flag, the identity hash and, for multicast nodes, the per-node multicast
        ''' identifiers. Example: service address 2 gives &amp;H12 and &amp;H1A. The result then
        ''' becomes this box's version info.
        ''' </summary>
        Public NotOverridable Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
            Dim bPingForReadInfo As Boolean = Not SVersionInfo.DeviceClass = 0
            Dim bMulticast As Boolean = SVersionInfo.MultiCastSupport
            Dim aIDHash(3) As Byte

            Dim oCommunicationError As SCommunicationError = Me.GetVersionInternal(SVersionInfo)
            ' Infos ergänzen
            If Not oCommunicationError.IsError Then

                SVersionInfo.DeviceClass = EnumDeviceClass.XCPOnLINDevices
                SVersionInfo.MultiDeviceSupport = True
                SVersionInfo.CANDevice = False
                SVersionInfo.BusType = IControlBox.EnumBUSType.LIN
                SVersionInfo.DongleSupport = False
                SVersionInfo.ShowSecretLevel = True
                SVersionInfo.Endianess = IControlBox.EnumEndian.LittleEndian
                SVersionInfo.SingleParameterParameterization = IControlBox.EnumSingleParameterParameterization.IMAGE_MERGE

                ' Nur falls eine bestehende Verbindung funktioniert, soll der Eintrag Event. angepasst werden!
                If Not bPingForReadInfo AndAlso UnknownXCPOnLINControlbox.PingNode(Me.Serial, SVersionInfo.ServiceAddress, bMulticast, aIDHash) Then

                    SVersionInfo.MultiCastSupport = bMulticast
                    Dim uiID = BitConverter.ToUInt32(aIDHash, 0)
                    SVersionInfo.UniqueIDHash = uiID
                    SVersionInfo.UniqueDeviceIdentifier = uiID

                    If bMulticast Then
                        SVersionInfo.SendAddressPPPMulticast = {CByte(C_PPP_COMMAND + SVersionInfo.ServiceAddress(0))}
                        SVersionInfo.ReceiveAddressPPPMulticast = {CByte(C_PPP_RESPONSE + SVersionInfo.ServiceAddress(0))}
                    End If
                End If

                ' Drive identification is reported only for the three DMDinline product types.
                SVersionInfo.DriveIdentificationSupport = (SVersionInfo.ProductType = enProductType.DM_INLINE_GENERIC Or
                                                           SVersionInfo.ProductType = enProductType.DM_INLINE_SINGLESTAGE Or
                                                           SVersionInfo.ProductType = enProductType.DM_INLINE_DUALSTAGE)

                Me.ControlboxVersionInfo = SVersionInfo
            End If
            Return oCommunicationError
        End Function

        ''' <summary>
        ''' When this is set, production data is read and written as eight factory parameters, and
        ''' when it is not set, as one 32-byte block.
        ''' </summary>
        Public Property ReadProductionDataFromImage As Boolean = False

        ''' <summary>
        ''' Liest die Produktionsdaten (32Byte) aus der CB aus und gibt sie als Hex-String zurück
        ''' </summary>
        ''' <param name="sData">Zeiger auf Stringvariable mit dem Zieldaten</param>
        ''' <returns>Standard-Rückabe.</returns>
        ''' <remarks>Wenn das Device keine Produktionsdaten enthällt, kommt hier ein Fehler zurück.</remarks>
        Public Overrides Function ReadProductionData(ByRef sData As String) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim aData(C_PRODUCTION_DATA_LENGTH - 1) As Byte


            oCommunicationError = Me.ReadProductionDataRaw(aData)
            If oCommunicationError.IsError Then
                Return oCommunicationError
            End If

            If Not aData Is Nothing AndAlso aData.Length = C_PRODUCTION_DATA_LENGTH Then
                sData = ""
                ' Daten in Hex-String umwandeln
                For i As Integer = 0 To C_PRODUCTION_DATA_LENGTH - 1
                    sData = sData & Format(aData(i), "X2")
                Next i
            Else
                Return New SCommunicationError(ECommunicationError.ERROR_WAS_DATA_MSG)
            End If

            Return oCommunicationError

        End Function

        ''' <summary>
        ''' Liest die Produktionsdaten (32Byte) aus der CB aus und gibt sie als Byte() zurück
        ''' </summary>
        ''' <param name="aData">Zeiger auf Bytestream mit den empfangenen Daten</param>
        ''' <returns>Standard-Rückgabe</returns>
        ''' <remarks></remarks>
        Public Overrides Function ReadProductionDataRaw(ByRef aData() As Byte) As SCommunicationError
            ' The buffer is resized to 32 bytes first. In image mode, IDs 7107 to 7135 are read in
            ' order, and only the first read fetches the image (iStartIndex = 0). Each ID gives 4
            ' bytes at its offset: 7107 fills bytes 0-3 and 7111 fills bytes 4-7. The first
            ' failing read stops the loop and returns its error.
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)

            ReDim aData(C_PRODUCTION_DATA_LENGTH - 1)
            If Not Me.ReadProductionDataFromImage Then

                oCommunicationError = Me.ReadProductionDataRawID(aData)
            Else
                Dim iStartIndex As Integer = 0
                Dim bBuild() As Integer = {7107, 7111, 7115, 7119, 7123, 7127, 7131, 7135}

                For Each id As Integer In bBuild
                    Dim a() As Byte = {}
                    oCommunicationError = Me.Read(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, id, a, 4, iStartIndex = 0)
                    If oCommunicationError.IsError Then
                        Return oCommunicationError
                    End If
                    If a Is Nothing OrElse a.Length < 4 Then
                        Return New SCommunicationError(ECommunicationError.ERROR_WAS_DATA_MSG)
                    End If

                    Array.Copy(a, 0, aData, iStartIndex, 4)
                    iStartIndex = iStartIndex + 4
                Next
            End If

            Return oCommunicationError

        End Function

        ''' <summary>
        ''' The 32 bytes are read from address 16 of the ID data location in 16-byte chunks. aData
        ''' is replaced only on success.
        ''' </summary>
        Private Function ReadProductionDataRawID(ByRef aData() As Byte) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim aData2(C_PRODUCTION_DATA_LENGTH - 1) As Byte


            oCommunicationError = Me.Read(EnumDataLocation.ROBERT_IXDALIN, aData2, 16, C_PRODUCTION_DATA_LENGTH, 16)
            If Not oCommunicationError.IsError Then
                aData = aData2
            End If

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Liest die Produktionsdaten (32 Byte) aus der CB aus und gibt sie als String zurück.
        ''' </summary>
        ''' <returns>
        ''' String mit 32 Byte Inhalt oder "" wenn ein Fehler aufgetreten ist.
        ''' </returns>
        ''' <remarks></remarks>
        <Obsolete()>
        Public Overrides Function ReadProductionData() As String
            ' Each of the 32 bytes becomes one character through Chr. Any failed or short read
            ' gives "".
            If Not Me.ReadProductionDataFromImage Then

                Return ReadProductionDataID()
            Else
                Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
                Dim aData(C_PRODUCTION_DATA_LENGTH - 1) As Byte

                Dim iStartIndex As Integer = 0

                Dim bBuild() As Integer = {7107, 7111, 7115, 7119, 7123, 7127, 7131, 7135}
                For Each iId As Integer In bBuild
                    Dim a() As Byte = {}
                    oCommunicationError = Me.Read(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, iId, a, 4, iStartIndex = 0)

                    If oCommunicationError.IsError OrElse a Is Nothing OrElse a.Length < 4 Then
                        Return ""
                    End If

                    Array.Copy(a, 0, aData, iStartIndex, 4)
                    iStartIndex = iStartIndex + 4
                Next

                If iStartIndex = C_PRODUCTION_DATA_LENGTH Then
                    Dim sString As String = ""
                    For i As Integer = 0 To C_PRODUCTION_DATA_LENGTH - 1
                        sString = sString & Chr(aData(i))
                    Next i
                    Return sString
                Else
                    Return ""
                End If
            End If
        End Function

        <Obsolete()>
        Private Function ReadProductionDataID() As String
            Dim aData(C_PRODUCTION_DATA_LENGTH - 1) As Byte
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)

            oCommunicationError = Me.Read(EnumDataLocation.ROBERT_IXDALIN, aData, 16, C_PRODUCTION_DATA_LENGTH, 16)
            ' The text is built only if exactly 32 bytes were reported. Otherwise "" is returned.
            If Not oCommunicationError.IsError AndAlso oCommunicationError.AffectedDataBytesOrElements = C_PRODUCTION_DATA_LENGTH Then
                Dim sString As String = ""
                For i As Integer = 0 To C_PRODUCTION_DATA_LENGTH - 1
                    sString = sString & Chr(aData(i))
                Next i
                Return sString
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Liest die Produktionsdaten (32 Byte) aus der CB aus und gibt sie als Hex-String zurück.
        ''' </summary>
        ''' <returns>
        ''' String mit 32 Byte Inhalt oder "" wenn ein Fehler aufgetreten ist.
        ''' </returns>
        ''' <remarks></remarks>
        <Obsolete()>
        Public Overrides Function ReadProductionDataHexString() As String
            ' This is the hex-string variant of the image or block read. It returns 64 uppercase
            ' hex digits, or "" on any failure.
            Dim aData(C_PRODUCTION_DATA_LENGTH - 1) As Byte
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)

            If Not Me.ReadProductionDataFromImage Then

                Return ReadProductionDataHexStringID()
            Else
                Dim iStartIndex As Integer = 0


                Dim bBuild() As Integer = {7107, 7111, 7115, 7119, 7123, 7127, 7131, 7135}
                For Each iId As Integer In bBuild
                    Dim a() As Byte = {}
                    oCommunicationError = Me.Read(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, iId, a, 4, iStartIndex = 0)

                    If oCommunicationError.IsError OrElse a Is Nothing OrElse a.Length < 4 Then
                        Return ""
                    End If

                    Array.Copy(a, 0, aData, iStartIndex, 4)
                    iStartIndex = iStartIndex + 4
                Next

                If iStartIndex = C_PRODUCTION_DATA_LENGTH Then
                    Dim sString As String = ""
                    For i As Integer = 0 To C_PRODUCTION_DATA_LENGTH - 1
                        sString = sString & Format(aData(i), "X2")
                    Next i
                    Return sString
                Else
                    Return ""
                End If
            End If
        End Function

        <Obsolete()>
        Private Function ReadProductionDataHexStringID() As String
            Dim aData(C_PRODUCTION_DATA_LENGTH - 1) As Byte
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)

            oCommunicationError = Me.Read(EnumDataLocation.ROBERT_IXDALIN, aData, 16, C_PRODUCTION_DATA_LENGTH, 16)
            If Not oCommunicationError.IsError AndAlso oCommunicationError.AffectedDataBytesOrElements = C_PRODUCTION_DATA_LENGTH Then
                Dim sString As String = ""
                For i As Integer = 0 To C_PRODUCTION_DATA_LENGTH - 1
                    sString = sString & Format(aData(i), "X2")
                Next i
                Return sString
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' The input must be exactly 64 characters long. Each pair of characters is read by Val as
        ''' a hex number, so "1F" gives 31 and a pair without leading hex digits gives 0 instead of
        ''' an error.
        ''' </summary>
        Public Overrides Function WriteProductionData(ByVal sProductionDataString As String) As SCommunicationError
            Dim aData(C_PRODUCTION_DATA_LENGTH - 1) As Byte
            Dim aCheck(C_PRODUCTION_DATA_LENGTH - 1) As Byte
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)

            If Not sProductionDataString.Length = (C_PRODUCTION_DATA_LENGTH * 2) Then
                ' Fehler: falsche Länge
                Return New SCommunicationError(ECommunicationError.ERROR_WRONG_PARAMETER_LENGTH)
            End If

            ' Prodkutionsdaten zum Schreiben vorbereiten
            For i As Integer = 0 To C_PRODUCTION_DATA_LENGTH - 1

                aData(i) = CByte(Val("&H" & sProductionDataString.Substring(i * 2, 2)))
            Next i

            ' Schreiben
            oCommunicationError = Me.WriteProductionDataRaw(aData)

            Return oCommunicationError

        End Function

        ''' <summary>
        ''' The input must be exactly 32 bytes. The data is staged as eight 4-byte parameters, with
        ''' the image loaded on the first one, then committed, read back and compared byte by byte.
        ''' Any difference gives ERROR_READ_BACK_CHECK_FAILED, and the comparer returns 0 for equal
        ''' arrays.
        ''' </summary>
        Public Overrides Function WriteProductionDataRaw(ByVal aData() As Byte) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)

            Dim aCheck(C_PRODUCTION_DATA_LENGTH - 1) As Byte

            '// フォーマットエラー
            If Not aData.Length = C_PRODUCTION_DATA_LENGTH Then
                Return New SCommunicationError(ECommunicationError.ERROR_WRONG_PARAMETER_LENGTH)
            End If

            Dim iStartIndex As Integer = 0
            Dim bBuild() As Integer = {7107, 7111, 7115, 7119, 7123, 7127, 7131, 7135}
            For Each member As Integer In bBuild
                Dim bW(3) As Byte
                Array.Copy(aData, iStartIndex, bW, 0, 4)
                oCommunicationError = Me.Write(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, member, bW, iStartIndex = 0)

                If oCommunicationError.IsError Then
                    Return oCommunicationError
                End If

                iStartIndex = iStartIndex + 4
            Next

            oCommunicationError = Me.SingleParameterCommit(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION)

            If oCommunicationError.IsError Then
                Return oCommunicationError
            End If

            oCommunicationError = Me.ReadProductionDataRaw(aCheck)
            If oCommunicationError.IsError Then
                Return oCommunicationError

            End If

            If Not (New Utilities.ByteArrayComparer).Compare(aData, aCheck) = 0 Then
                Return New SCommunicationError(ECommunicationError.ERROR_READ_BACK_CHECK_FAILED)
            End If

            Return New SCommunicationError(ECommunicationError.OK)

        End Function

        ''' <summary>
        ''' Same sequence as WriteProductionDataRaw, but the check reads back a hex string and
        ''' compares it ignoring case. An empty read-back gives ERROR_READING_PRODDATA.
        ''' </summary>
        <Obsolete()>
        Public Overrides Function WriteProductionDataHexString(ByVal sProductionDataHexString As String) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim aData(C_PRODUCTION_DATA_LENGTH - 1) As Byte
            Dim sCheckString As String

            '// ASCII-Umwandlung
            If Not sProductionDataHexString.Length = (C_PRODUCTION_DATA_LENGTH * 2) Then
                Return New SCommunicationError(ECommunicationError.ERROR_WRONG_PARAMETER_LENGTH)
            End If

            Dim i As Integer
            For i = 0 To C_PRODUCTION_DATA_LENGTH - 1
                ' Prodkutionsdaten zum Schreiben vorbereiten
                aData(i) = CByte(Val("&H" & sProductionDataHexString.Substring(i * 2, 2)))
            Next i

            ' Schreiben

            Dim iStartIndex As Integer = 0

            Dim iId As Integer
            Dim bBuild() As Integer = {7107, 7111, 7115, 7119, 7123, 7127, 7131, 7135}
            For Each iId In bBuild
                Dim aWriteData(3) As Byte

                Array.Copy(aData, iStartIndex, aWriteData, 0, 4)

                oCommunicationError = Me.Write(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, iId, aWriteData, iStartIndex = 0)

                If oCommunicationError.IsError Then
                    Return oCommunicationError
                End If

                iStartIndex = iStartIndex + 4
            Next

            oCommunicationError = Me.SingleParameterCommit(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION)

            If oCommunicationError.IsError Then
                Return oCommunicationError
            End If

            sCheckString = ReadProductionDataHexString()

            If sCheckString = "" Then
                Return New SCommunicationError(ECommunicationError.ERROR_READING_PRODDATA)
            End If

            If Not sCheckString.ToUpper = sProductionDataHexString.ToUpper Then
                Return New SCommunicationError(ECommunicationError.ERROR_READ_BACK_CHECK_FAILED)
            End If

            Return New SCommunicationError(ECommunicationError.OK)

        End Function

#End Region

#Region "REAssign"

        ''' <summary>
        ''' The default source is the unassigned ID FE, so this overload gives a new device its
        ''' first node address.
        ''' </summary>
        Public Shared Function ReAssigenNode(ByVal oSerial As IPortWrapper, ByVal bNewNodeAddress As Byte) As SCommunicationError
            Return UnknownXCPOnLINControlbox.ReAssigenNode(oSerial, UnknownXCPOnLINControlbox.C_SERVICE_UNASSIGNED_NODE_ID, bNewNodeAddress)
        End Function

        ''' <summary>
        ''' The node at bAddress is pinged, and a collision gives DOWNLOAD_ERROR_LINADDITIONALSLAVE.
        ''' After an echoed ACK, REASSIGNED is sent with the new address, and the node must
        ''' acknowledge again with the old address echoed. The caller's timeouts are restored in
        ''' every case.
        ''' </summary>
        Public Shared Function ReAssigenNode(ByVal oSerial As IPortWrapper, ByVal bAddress As Byte, ByVal bNewNodeAddress As Byte) As SCommunicationError
            Dim aReceivedBytes(5) As Byte

            If Not TypeOf oSerial Is ISharedPortWrapperLIN Then
                Return New SCommunicationError(ECommunicationError.ERROR_CB_DOES_NOT_SUPPORT_SHARED_LIN_COMM)
            End If

            With CType(oSerial, ISharedPortWrapperLIN)
                Dim iWT As Integer = .WriteTimeout
                Dim iRT As Integer = .ReadTimeout
                Try
                    .WriteTimeout = TIMEOUT_CONNECTION_CHECK
                    .ReadTimeout = TIMEOUT_CONNECTION_CHECK

                    Dim iBytes2Write As Integer = .Write(C_PID_SERVICE_DEVICE_SEND, New Byte() {bAddress, C_SERVICE_CMD_PING}, 0, 2)

                    If iBytes2Write < 0 Then
                        Return New SCommunicationError(ECommunicationError.ERROR_COMM_ETC_NO_RESPONCE)
                    End If

                    Dim iBytes2Read As Integer = .Read(C_PID_SERVICE_DEVICE_REQUEST, aReceivedBytes, 0, 6)


                    If iBytes2Read >= 0 AndAlso aReceivedBytes.Length > 1 Then

                        If .BusCollisionDetected Then
                            Return New SCommunicationError(ECommunicationError.DOWNLOAD_ERROR_LINADDITIONALSLAVE)
                        End If

                        If aReceivedBytes(0) = bAddress AndAlso aReceivedBytes(1) = C_SERVICE_ACK Then

                            iBytes2Write = .Write(C_PID_SERVICE_DEVICE_SEND, New Byte() {bAddress, C_SERVICE_CMD_REASSIGNED, bNewNodeAddress}, 0, 3)

                            If iBytes2Write >= 0 Then

                                iBytes2Read = .Read(C_PID_SERVICE_DEVICE_REQUEST, aReceivedBytes, 0, 6)
                                If aReceivedBytes(0) = bAddress AndAlso aReceivedBytes(1) = C_SERVICE_ACK Then
                                    Return New SCommunicationError(ECommunicationError.OK)
                                Else
                                    Return New SCommunicationError(ECommunicationError.ERROR_REASSIGNED)
                                End If


                            Else
                                Return New SCommunicationError(ECommunicationError.ERROR_CANNOT_SEND_REASSIGN_RQ)
                            End If
                        Else
                            Return New SCommunicationError(ECommunicationError.ERROR_REASSIGNED)
                        End If
                    Else
                        Return New SCommunicationError(ECommunicationError.ERROR_COMM_ETC_NO_RESPONCE)
                    End If

                Finally
                    'Kommunikationseigenschaften wiederherstellen
                    .WriteTimeout = iWT
                    .ReadTimeout = iRT
                End Try
            End With
        End Function

        ''' <summary>
        ''' The broadcast S0 frame is sent once, because i is 1 after the first pass. The method
        ''' then waits 7000 ms, even if the write failed.
        ''' </summary>
        Public Shared Function ResolveBusCollision(ByVal oSerial As IPortWrapper) As SCommunicationError
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim i = 0
            Do
                Dim w As Integer = oSerial.Write(C_PID_SERVICE_DEVICE_SEND, New Byte() {C_SERVICE_BROADCAST_NODE_ID, C_SERVICE_CMD_S0}, 0, 2)
                If w < 0 Then
                    oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_COMM_ETC_RESOLVE_BUS_COLLISION)
                    Exit Do
                End If
                i = i + 1
            Loop While i <= 0

            Thread.Sleep(C_WEEDING_TIMEOUT)
            Return oCommunicationError
        End Function

#End Region

#Region "Multicast"

        ''' <summary>
        ''' Before a multicast write, the protected resource for the target location is unlocked
        ''' over a paused, direct exchange. The previous pause state is restored afterwards.
        ''' </summary>
        Public Function PreMulticastWrite(ByVal EDataLocation As IControlBox.EnumDataLocation) As SCommunicationError Implements IMulticastCBDevice.PreMulticastWrite
            Dim oComError As New SCommunicationError(ECommunicationError.OK)
            Dim bPauseMulticast As Boolean = Me.PauseMulticastCommunication

            Try
                Me.PauseMulticastCommunication = True
                Me.ShowVerboseDebugMessage("PreMulticastWrite()", 1)
                oComError = Me.UnlockProtectedRessourceDataLocation(EDataLocation)
            Finally
                Me.PauseMulticastCommunication = bPauseMulticast
            End Try

            Return oComError
        End Function

        ''' <summary>
        ''' With multicast pause cleared, XCP_ON is resent to this node's service address. The
        ''' previous pause state is restored in the Finally block.
        ''' </summary>
        Protected Function UnicastReconnect() As SCommunicationError _
                                         Implements IMulticastCBDevice.UnicastReconnect
            Me.ShowVerboseDebugMessage("   > MulticastStateChange: UnicastReconnect()", 1)
            Dim bPause As Boolean = Me.PauseMulticastCommunication

            Try
                Me.PauseMulticastCommunication = False
                Return Me.PreXCPConnectHookInternal()
            Finally
                Me.PauseMulticastCommunication = bPause
            End Try
        End Function

        ''' <summary>
        ''' Wechselt diese Box welche bereits mit der PID für Unicast des XCP-Channels angewählt ist in die PID Towards All.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Friend Function MulticastConnect() As SCommunicationError _
                                        Implements IMulticastCBDevice.MulticastConnect
            Dim i As Byte = 0

            Me.ShowVerboseDebugMessage("   > MulticastStateChange: MulticastConnect()", 1)

            If Not Me.ControlboxVersionInfo.ServiceAddress Is Nothing _
                AndAlso Me.ControlboxVersionInfo.ServiceAddress(0) <= 7 Then

                i = i Or (1 << Me.ControlboxVersionInfo.ServiceAddress(0))
                Dim iWriteBytes As Integer

                For w As Integer = 0 To 2
                    iWriteBytes = Me.Serial.Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, _
                                                      New Byte() {UnknownXCPOnLINControlbox.C_SERVICE_BROADCAST_NODE_ID, _
                                                                  UnknownXCPOnLINControlbox.C_SERVICE_CMD_XCP_ON, i}, _
                                                      0, 3)
                Next

                If iWriteBytes < 0 Then
                    Return New SCommunicationError(ECommunicationError.ERROR_SEND_CMD_XCP_ON_MC)
                End If

                Return New SCommunicationError(ECommunicationError.OK, iWriteBytes)
            Else
                Return New SCommunicationError(ECommunicationError.ERROR_CB_DO_NOT_HAVE_LIN_ADDRESS)
            End If

        End Function

        ''' <summary>
        ''' This sends nothing on the bus and reports OK.
        ''' </summary>
        Protected Friend Function MulticastDisconnect() As SCommunicationError _
                                            Implements IMulticastCBDevice.MulticastDisconnect
            Return New SCommunicationError(ECommunicationError.OK)
        End Function

        ''' <summary>
        ''' Wechselt alle Boxen in den Multicast-Modus
        ''' </summary>
        ''' <param name="lstControlBoxes">
        ''' Liste der Boxen, welche in den Multicast-Modus wechseln.
        ''' </param>
        Protected Friend Function MulticastConnect(
                            ByVal lstControlBoxes As List(Of IMulticastCBDevice)) _
                                        As SCommunicationError Implements IMulticastCBDevice.MulticastConnect

            ' The node masks of all listed boxes are ORed together: addresses 0, 2 and 5 give
            ' &H25. Boxes without a service address, or with an address of 8 or more, are left
            ' out. The broadcast is written three times, and only the last write count is checked.
            Dim i As Byte = 0

            Me.ShowVerboseDebugMessage("   > MulticastStateChange: MulticastConnectAll()", 1)

            For Each m As IMulticastCBDevice In lstControlBoxes
                If Not m.ControlboxVersionInfo.ServiceAddress Is Nothing _
                    AndAlso m.ControlboxVersionInfo.ServiceAddress(0) < 8 Then
                    i = i Or (1 << m.ControlboxVersionInfo.ServiceAddress(0))
                End If
            Next

            Dim iWriteBytes As Integer

            For w As Integer = 0 To 2
                'Data bytes
                iWriteBytes = Me.Serial.Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND,
                                              New Byte() {UnknownXCPOnLINControlbox.C_SERVICE_BROADCAST_NODE_ID,
                                                          UnknownXCPOnLINControlbox.C_SERVICE_CMD_XCP_ON, i},
                                              0, 3)

            Next

            If iWriteBytes < 0 Then
                Return New SCommunicationError(ECommunicationError.ERROR_SEND_CMD_XCP_ON_MC)
            End If

            Return New SCommunicationError(ECommunicationError.OK, iWriteBytes)
        End Function

        ''' <summary>
        ''' Stoppt Multicast
        ''' </summary>
        ''' <param name="lstControlBoxes">
        ''' Liste der Boxen im Multicast-Modus.
        ''' </param>
        Protected Friend Function MulticastDisconnect(
                            ByVal lstControlBoxes As List(Of IMulticastCBDevice)) _
                                        As SCommunicationError Implements IMulticastCBDevice.MulticastDisconnect
            ' This only logs the state change and reports OK, without any bus traffic.
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Me.ShowVerboseDebugMessage("   > MulticastStateChange: MulticastDisconnectAll()", 1)

            Return oCommunicationError
        End Function

#End Region

#Region "Share Port methodes"

        ''' <summary>
        ''' The first box is used for initialization, so the list must not be empty. Every box is
        ''' pinged in turn. A failure sets an error that later successes never clear, so the result
        ''' is True only if every box echoes its address, acknowledges and matches its stored hash.
        ''' Both timeouts are restored, because initialization changed both.
        ''' </summary>
        Public Shared Function IsOnlineShared(ByVal oPort As IPortWrapper, ByVal liControlBoxes As List(Of ControlBox)) As Boolean
            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)

            Dim iBytes2Write As Integer
            Dim iBytes2Read As Integer

            Dim aReceivedBuffer(5) As Byte
            Dim iSerialReadTimeout As Integer
            Dim iSerialWriteTimeout As Integer

            If Not TypeOf oPort Is ISharedPortWrapperLIN Then
                Return False
            End If

            iSerialReadTimeout = oPort.ReadTimeout
            iSerialWriteTimeout = oPort.WriteTimeout

            oCommunicationError = InitSerialInterface(liControlBoxes.Item(0), oPort)
            If oCommunicationError.IsError Then Return False

            Try
                oPort.ReadTimeout = TIMEOUT_CONNECTION_CHECK
            Catch
                Return False
            End Try

            For Each oControlBox As ControlBox In liControlBoxes
                iBytes2Write = oPort.Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, New Byte() {oControlBox.ControlboxVersionInfo.ServiceAddress(0), UnknownXCPOnLINControlbox.C_SERVICE_CMD_PING}, 0, 2) 'Data bytes


                If iBytes2Write >= 0 Then
                    iBytes2Read = oPort.Read(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_REQUEST, aReceivedBuffer, 0, 7)
                    If iBytes2Read >= 0 AndAlso aReceivedBuffer.Length > 1 Then
                        Dim i As UInt32 = System.BitConverter.ToUInt32(aReceivedBuffer, 2)
                        If aReceivedBuffer(0) = oControlBox.ControlboxVersionInfo.ServiceAddress(0) AndAlso _
                           aReceivedBuffer(1) = UnknownXCPOnLINControlbox.C_SERVICE_ACK AndAlso _
                           oControlBox.ControlboxVersionInfo.UniqueIDHash = i Then

                            CType(oPort, ISharedPortWrapperLIN).ResetWakeUpTime()
                            If Not oCommunicationError.IsError Then oCommunicationError = New SCommunicationError(ECommunicationError.OK)
                        Else
                            oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_INCORRECT_PRODUCT_ID)
                        End If
                    Else
                        oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_READING_PRODDATA)
                    End If
                Else
                    oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_SEND_CMD_XCP_ON_MC)
                End If
            Next

            Try
                oPort.ReadTimeout = iSerialReadTimeout
                oPort.WriteTimeout = iSerialWriteTimeout
            Catch
                Return False
            End Try


            If oCommunicationError.IsError Then Return False
            Return True

        End Function

        ''' <summary>
        ''' aHashID is reset to four zeros first, so the caller sees zeros whenever the ping fails.
        ''' On an echoed ACK, reply bytes 2-5 are copied into it and bit 0 of byte 6 sets
        ''' bMultiCastActive. Otherwise bMultiCastActive keeps the caller's value. The port timeouts
        ''' are restored before the method returns.
        ''' </summary>
        Public Shared Function PingNode(ByVal oPort As IPortWrapper, _
                                        ByVal aAddress As Byte(), _
                                        ByRef bMultiCastActive As Boolean, _
                                        ByRef aHashID As Byte()) As Boolean

            Dim oCommunicationError As New SCommunicationError(ECommunicationError.OK)
            Dim iBytes2Write As Integer
            Dim iBytes2Read As Integer

            Dim aReceivedBuffer(5) As Byte
            Dim iSerialReadTimeout As Integer
            Dim iSerialWriteTimeout As Integer

            ReDim aHashID(3)

            If Not TypeOf oPort Is ISharedPortWrapperLIN Then
                Return False
            End If

            iSerialReadTimeout = oPort.ReadTimeout
            iSerialWriteTimeout = oPort.WriteTimeout

            oCommunicationError = InitSerialInterface(New ControlBox, oPort)
            If oCommunicationError.IsError Then Return False

            Try
                oPort.ReadTimeout = TIMEOUT_CONNECTION_CHECK
            Catch
                Return False
            End Try

            iBytes2Write = oPort.Write(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_SEND, New Byte() {aAddress(0), UnknownXCPOnLINControlbox.C_SERVICE_CMD_PING}, 0, 2) 'Data bytes


            If iBytes2Write >= 0 Then
                iBytes2Read = oPort.Read(UnknownXCPOnLINControlbox.C_PID_SERVICE_DEVICE_REQUEST, aReceivedBuffer, 0, 7)
                If iBytes2Read >= 0 AndAlso aReceivedBuffer.Length > 1 Then

                    If aReceivedBuffer(0) = aAddress(0) AndAlso _
                       aReceivedBuffer(1) = UnknownXCPOnLINControlbox.C_SERVICE_ACK Then
                        CType(oPort, ISharedPortWrapperLIN).ResetWakeUpTime()
                        Array.Copy(aReceivedBuffer, 2, aHashID, 0, 4)
                        bMultiCastActive = (aReceivedBuffer(6) And 1) = 1
                        oCommunicationError = New SCommunicationError(ECommunicationError.OK)
                    Else
                        oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_NO_SLAVES_FOUND)
                    End If
                Else
                    oCommunicationError = New SCommunicationError(ECommunicationError.ERROR_TIMEOUT)
                End If
            Else
                oCommunicationError = New SCommunicationError(ECommunicationError.FAILED)
            End If


            Try
                oPort.ReadTimeout = iSerialReadTimeout
                oPort.WriteTimeout = iSerialWriteTimeout
            Catch
                Return False
            End Try

            If oCommunicationError.IsError Then Return False
            Return True
        End Function

        ''' <summary>
        ''' The method sleeps for 10 ms plus the larger port timeout when the byte count lies just
        ''' past a 128-byte boundary. Example: 130 bytes written with a package size of 6 gives 130
        ''' mod 128 = 2, which is within 6, so with both timeouts at 21 it sleeps 31 ms. A count of
        ''' exactly 128 does not sleep.
        ''' </summary>
        Public Shared Sub XCPDownloadBlockTimingShared(ByVal oPort As IPortWrapper,
                                                       ByVal iBytesWritten As Integer,
                                                       ByVal iPackageSize As Integer)
            Dim i As Integer
            i = iBytesWritten Mod 128
            If iBytesWritten > 128 AndAlso i > 0 AndAlso i <= iPackageSize Then
                Thread.Sleep(10 + Math.Max(oPort.WriteTimeout, oPort.ReadTimeout))
            End If

        End Sub

#End Region

    End Class
End Namespace
