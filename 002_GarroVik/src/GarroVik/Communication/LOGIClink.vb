' Adapts a device reached through the LOGIClinkAPI object to the ControlBox and IBootloader
' contracts used elsewhere in the program. Connect is the entry point. It checks that oSerial is a
' LOGIClink_PortWrapper and clears its buffers, opens the port if no interface has been found yet,
' connects on a worker thread while the message loop keeps running, probes liveness through the
' uptime call, and then loads the parameter set. Read, Write, UnsetParameter, ClearLayers and
' SingleParameterCommit map the caller's parameter type or layer onto an API access level, can
' reload parameters first, and turn each ll_status_t into an SCommunicationError plus an
' ErrorPacketInfo record. FlashFirmwareThreading runs FlashFirmware on a worker thread, forwards
' API progress events as percentages through PercentageUpdate, and always disconnects afterwards.
Option Explicit On
Option Infer Off
Imports System.IO
Imports System.Runtime.InteropServices
Imports GarroVik.Communication.Communication

Namespace GarroVik.Communication
    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Class LOGIClink
        Inherits ControlBox
        Implements IBootloader

        ''' <summary>
        ''' The 16-byte length sizes the buffer that GetProductionSerial fills. It is also the exact
        ''' key length ConnectLOGIClink requires before it takes the encrypted connect path.
        ''' </summary>
        Private Const C_PRODUCTION_DATA_LENGTH As Integer = 16

        ''' <summary>
        ''' These two constants are what the ReconnectAfterFirmwareFlashTimeout overrides return.
        ''' FlashFirmware does not use them: its post-flash sleep names
        ''' ControlBox.C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN explicitly.
        ''' </summary>
        Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN As Integer = 5000
        Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX As Integer = 7000

        ''' <summary>
        ''' Every local debug and trace wrapper below prepends this tag to its message.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "LOGICLINK"
        ''' <summary>
        ''' The two public constructors pass C_CONTROLBOX_ENUM and C_CONTROLBOX_IDENTIFIER to the
        ''' base ControlBox constructor. Derived classes can pass their own values through the
        ''' protected constructors instead.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LOGIClink"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.LOGIClink
        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.LOGIClink

        ''' <summary>
        ''' Flag values can be combined, for example LOGIClink Or BLE gives &amp;H3.
        ''' </summary>
        <Flags>
        Public Enum EnumControllerType As Byte
            NONE = &H0
            LOGIClink = &H1
            BLE = &H2
            WIFI = &H4
        End Enum

        ''' <summary>
        ''' GetFWFileInfo converts the file's deviceToFlash value to this type, which tells the
        ''' caller which component a firmware file targets.
        ''' </summary>
        Public Enum EnumInterface
            LOGIClink_Core
            BLE_Module
            BLE_FWSD
            WIFI_Module
        End Enum

        ''' <summary>
        ''' Holds the port wrapper passed to the constructor. LOGIClinkPortWrapper and Port cast it
        ''' to LOGIClink_PortWrapper, so any other IPortWrapper fails in those members.
        ''' InitSerialInterface rejects such a wrapper before Connect goes further.
        ''' </summary>
        Friend oSerial As IPortWrapper

        ''' <summary>
        ''' The values are bit flags, but ClearLayersInternal and UnsetParameter use Select Case on
        ''' exact values. Only SYSTEM_PARAMETER, PRODUCTION_PARAMETER and RUNTIME_PARAMETER are
        ''' acted on; a combination such as &amp;H18 falls to the unsupported branch.
        ''' </summary>
        <Flags>
        Public Enum EnumParameterLayer
            UNKNOWN = &H0
            PRODUCTION_PARAMETER = &H2
            SYSTEM_PARAMETER = &H8
            RUNTIME_PARAMETER = &H10
            HARDCODED_PARAMETER = &H20
            RUNTIME_ACL = &H40
        End Enum

        ''' <summary>
        ''' ReadID accepts only values defined in this enum and reads them from the production
        ''' layer.
        ''' </summary>
        Public Enum EnumParameterID AS Integer
            UserID = &H1000091
            DateID = &H1000092
        End Enum

        ''' <summary>
        ''' These six private overloads forward to the Communication helpers with C_DEBUG_NAME as
        ''' the source name.
        ''' </summary>
        Private Shared Sub ShowVerboseDebugMessage(s As String, iDebugLevel As Integer, Optional bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(s As String, b As Byte(), iDebugLevel As Integer, Optional bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(e As Exception, s As String, iDebugLevel As Integer, Optional bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowTraceMessage(s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        Private Shared Sub ShowTraceMessage(s As String, b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        Private Shared Sub ShowTraceMessage(e As Exception, s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

        Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMin() As Integer
            Get
                Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN
            End Get
        End Property

        Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMax() As Integer
            Get
                Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX
            End Get
        End Property

        ''' <summary>
        ''' Chains to the protected constructor, which already assigns Communication.oConnectEncr.
        ''' The assignment below sets the same value again.
        ''' </summary>
        Public Sub New(oSerialInterfaceInstance As IPortWrapper)
            MyClass.New(oSerialInterfaceInstance, EnumDeviceClass.LOGIClink, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            ConnectEncr = Communication.oConnectEncr
        End Sub

        ''' <summary>
        ''' The supplied array replaces the default that the chained protected constructor assigns.
        ''' ConnectLOGIClink uses the encrypted connect only when the key it reads is exactly
        ''' C_PRODUCTION_DATA_LENGTH bytes long.
        ''' </summary>
        Public Sub New(oSerialInterfaceInstance As IPortWrapper, oEncr As Byte())
            MyClass.New(oSerialInterfaceInstance, EnumDeviceClass.LOGIClink, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            ConnectEncr = oEncr
        End Sub

        ''' <summary>
        ''' Lets a derived class choose its own device class, device enum and name while keeping the
        ''' port wrapper handling of this class.
        ''' </summary>
        Protected Sub New(oSerialInterfaceInstance As IPortWrapper, oDeviceClass As EnumDeviceClass, oCBType As EnumDevice, sCBName As String)
            MyBase.New(oDeviceClass, oCBType, sCBName)
            oSerial = oSerialInterfaceInstance
            ConnectEncr = Communication.oConnectEncr
        End Sub

        Protected Sub New(oSerialInterfaceInstance As IPortWrapper, oDeviceClass As EnumDeviceClass, oCBType As EnumDevice, sCBName As String, oEncr As Byte())
            MyBase.New(oDeviceClass, oCBType, sCBName)
            oSerial = oSerialInterfaceInstance
            ConnectEncr = oEncr
        End Sub

        ''' <summary>
        ''' Builds a new single-entry list on every call, so a caller that changes the list does not
        ''' affect later calls.
        ''' </summary>
        Public Shared ReadOnly Property SupportedDevices() As List(Of IControlBox.SDeviceClassification)
            Get
                Return New List(Of IControlBox.SDeviceClassification) From {
                    New IControlBox.SDeviceClassification(EnumDeviceClass.LOGIClink, enInternalProductType.NotDefined, EnumDevice.LOGIClink, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False)
                }
            End Get
        End Property

        Public Overrides ReadOnly Property SupportedBootloader As EnumBootloaderClass
            Get
                Return SupportedBootloaderStatic
            End Get
        End Property

        ''' <summary>
        ''' Shared so the bootloader class can be queried without an instance; the instance override
        ''' returns the same value.
        ''' </summary>
        Public Shared ReadOnly Property SupportedBootloaderStatic As EnumBootloaderClass
            Get
                Return EnumBootloaderClass.LOGICLINK_API_FLASHER
            End Get
        End Property

        ''' <summary>
        ''' DirectCast throws InvalidCastException when oSerial holds another IPortWrapper type.
        ''' When oSerial is Nothing it yields Nothing, and the member access that follows fails.
        ''' </summary>
        Protected ReadOnly Property LOGIClinkPortWrapper() As LOGIClink_PortWrapper
            Get
                Return DirectCast(oSerial, LOGIClink_PortWrapper)
            End Get
        End Property

        ''' <summary>
        ''' Each access calls LOGIClinkAPI.getInstance, so all instances of this class issue their
        ''' calls through whatever object that returns.
        ''' </summary>
        Protected Shared ReadOnly Property LOGIClinkDevice() As LOGIClinkAPI
            Get
                Return LOGIClinkAPI.getInstance
            End Get
        End Property

        Public Overrides Function InitSerialInterface() As SCommunicationError
            Try
                ' TypeOf ... Is is False for Nothing, so a missing wrapper also returns
                ' SPECIALIZED_SERIAL_INTERFACE_REQUIRED rather than throwing.
                If Not TypeOf oSerial Is LOGIClink_PortWrapper Then
                    Return New SCommunicationError(ECommunicationError.SPECIALIZED_SERIAL_INTERFACE_REQUIRED)
                Else
                    With oSerial
                        ' Both buffers are discarded before the hook runs, so a subclass hook
                        ' starts with empty buffers.
                        .DiscardOutBuffer()
                        .DiscardInBuffer()
                    End With
                    ' Overridable hook; the base version below reports success without doing
                    ' anything.
                    Return InitSerialInterfaceInternal()
                End If
            Catch ex As Exception
                ShowVerboseDebugMessage(ex, "InitSerialInterface()", -1)
                Return New SCommunicationError(ECommunicationError.INIT_SERIAL_INTERFACE_EXCEPTION, ex)
            End Try
        End Function

        Protected Overridable Function InitSerialInterfaceInternal() As SCommunicationError
            Return New SCommunicationError(ECommunicationError.NONE)
        End Function

        ''' <summary>
        ''' Remembers the last percentage sent to PercentageUpdate so repeated progress events with
        ''' the same rounded value are dropped. FlashFirmware does not reset it, so its value
        ''' carries over to the next flash.
        ''' </summary>
        Dim iLastPercentage As Integer = 0

        ''' <summary>
        ''' Registered as the API progress handler for the duration of FlashFirmware. It runs on
        ''' whichever thread raises the API event, and so does the PercentageUpdate call it makes.
        ''' </summary>
        Public Sub LL_FwUpdateProgressCallback(sender As Object, e As LOGIClinkAPINet.fwUpdateProgress)
            ShowVerboseDebugMessage("LL_FwUpdateProgressCallback(): Progress: " + e.progress.ToString + " / " + e.total.ToString, -1)
            ' The / operator divides as floating point and the conversion to Integer rounds half
            ' to even. For example, progress 1 of total 3 gives 33.33 and reports 33, and 5 of 8
            ' gives 62.5 and reports 62.
            Dim iPercentage As Integer = CType(((e.progress / e.total) * 100), Integer)
            ' Only a change in the rounded value reaches the listener. Many small progress steps
            ' within one percent produce a single update.
            If iLastPercentage = iPercentage Then
                'Not for listener
            Else
                iLastPercentage = iPercentage
                DoInvokePercentageUpdate(iLastPercentage)
            End If
        End Sub

        Public Overrides Function Connect() As SCommunicationError
            Dim retval As New SCommunicationError(ECommunicationError.NONE)
            ' The initial NONE value is overwritten; any error from InitSerialInterface ends
            ' Connect before the port is touched.
            retval = InitSerialInterface()
            If retval.IsError Then
                Return retval
            End If
            Dim bAlive As Boolean
            Try
                ' The port is opened only when the wrapper has not found an interface yet and is
                ' still closed. An already found interface is used as it is.
                If LOGIClinkPortWrapper.InterfaceFound = False Then
                    If LOGIClinkPortWrapper.IsOpen = False Then
                        LOGIClinkPortWrapper.Open()
                    End If
                End If
                ' The connect runs on a worker thread while this thread keeps pumping window
                ' messages. A rescan triggered by an invalid handle comes back here as
                ' LOGICLINK_RUNTIME_RESET.
                retval = ConnectLOGIClinkThreading()
                If retval.IsError Then
                    Return retval
                End If
                ' A successful connect is not enough: the device must also answer the uptime
                ' query, or Connect reports InitializationTimeoutReached.
                bAlive = IsAlive()
            Catch ex As Exception
                ShowVerboseDebugMessage("Connected failed with this message: " + ex.Message, -1)
                Return New SCommunicationError(ECommunicationError.INIT_SERIAL_INTERFACE_EXCEPTION, ex)
            End Try
            If bAlive = False Then
                Return New SCommunicationError(ECommunicationError.InitializationTimeoutReached)
            End If
            ' Loads the device parameters into the API after every successful connect. This is why
            ' ReadID can read with bFirstRead False. The status of this load is not checked.
            LOGIClinkDevice.LoadParametersFromLLEx()
            Return retval
        End Function

        ''' <summary>
        ''' Requires an interface already found by the port wrapper and uses its interface and
        ''' address. The connect is encrypted only when oConnectEncr is a byte array of exactly
        ''' C_PRODUCTION_DATA_LENGTH bytes; any other value, including Nothing, uses the plain
        ''' connect.
        ''' </summary>
        Private Function ConnectLOGIClink() As SCommunicationError
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0

            If LOGIClinkPortWrapper.InterfaceFound Then
                If oConnectEncr IsNot Nothing AndAlso TypeOf oConnectEncr Is Byte() AndAlso oConnectEncr.Length = C_PRODUCTION_DATA_LENGTH Then
                    IStatus = LOGIClinkDevice.Connect_Encrypted(LOGIClinkPortWrapper.LOGIClinkDeviceAddress.LL_Inferface, LOGIClinkPortWrapper.LOGIClinkDeviceAddress.LL_Address, oConnectEncr)
                Else
                    IStatus = LOGIClinkDevice.Connect(LOGIClinkPortWrapper.LOGIClinkDeviceAddress.LL_Inferface, LOGIClinkPortWrapper.LOGIClinkDeviceAddress.LL_Address)
                End If
            Else
                ' No API call is made when the wrapper has not found a device.
                Return New SCommunicationError(ECommunicationError.CONTROLLER_NOT_FOUND)
            End If
            Select Case IStatus
                ' A zero status and LL_CONFIGURATION_MISMATCH are both treated as a successful
                ' connection.
                Case 0, LOGIClinkAPINet.ll_status_t.LL_CONFIGURATION_MISMATCH
                    Return New SCommunicationError(ECommunicationError.NONE)
                Case LOGIClinkAPINet.ll_status_t.LL_ERROR_INVALID_HANDLE
                    'LOGICLINK Runtime was reset -> scan again for a new handle
                    LOGIClinkPortWrapper.ScanNew()
                    ' The caller gets LOGICLINK_RUNTIME_RESET instead of the generic connection
                    ' error, after the wrapper has been told to scan for a new handle.
                    Return New SCommunicationError(ECommunicationError.LOGICLINK_RUNTIME_RESET)
                Case Else
                    Return New SCommunicationError(ECommunicationError.CONTROLLER_CONNECTION_ERROR)
            End Select
        End Function

        ''' <summary>
        ''' The result and the finished flag are captured locals shared with the worker. The loop
        ''' polls every 25 ms while Application.DoEvents keeps the UI responsive, and Join makes
        ''' sure the worker has fully ended before retval is returned. There is no timeout: the wait
        ''' lasts as long as ConnectLOGIClink does, and the flag is set only after it returns.
        ''' </summary>
        Private Function ConnectLOGIClinkThreading() As SCommunicationError
            Dim retval As New SCommunicationError(ECommunicationError.NONE)
            Dim bConnectLOGIClinkFinished As Boolean = False

            Dim ConnectLOGIClinkThread As New Threading.Thread(Sub()
                                                                   retval = ConnectLOGIClink()
                                                                   bConnectLOGIClinkFinished = True
                                                               End Sub)
            ' As a background thread, the worker does not keep the process alive on shutdown.
            ConnectLOGIClinkThread.IsBackground = True
            ConnectLOGIClinkThread.Start()

            Do Until bConnectLOGIClinkFinished = True
                ' DoEvents lets queued UI events run here, so handlers can call back into this
                ' object while the connect is still in progress.
                Application.DoEvents()
                Threading.Thread.Sleep(25)
            Loop
            ConnectLOGIClinkThread.Join()

            Return retval
        End Function

        ''' <summary>
        ''' Any exception from the API disconnect is swallowed, and NONE is returned in every case.
        ''' FlashFirmwareThreading relies on that when it disconnects after a failed flash.
        ''' </summary>
        Public Overrides Function Disconnect() As SCommunicationError
            Try
                LOGIClinkDevice.Disconnect()
            Catch ex As Exception

            End Try

            Return New SCommunicationError(ECommunicationError.NONE)
        End Function

        ''' <summary>
        ''' Liveness means only that the uptime query returned LL_SUCCESS; the uptime value itself
        ''' is discarded.
        ''' </summary>
        Public Overrides Function IsAlive() As Boolean
            Dim uiSecondsSinceStartup As UInt32
            If LOGIClinkDevice.GetUptime(uiSecondsSinceStartup) = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Overrides Function IsOnline() As Boolean
            Return IsAlive()
        End Function

        ''' <summary>
        ''' Builds the version record from the port wrapper's component versions. Fields these
        ''' devices do not have are filled with zero versions or empty arrays. The result is also
        ''' cached in ControlboxVersionInfo. Nothing here is wrapped in a Try, so parse errors reach
        ''' the caller.
        ''' </summary>
        Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
            Dim strDeviceTypeName As String
            Dim strLOGIClinkVersion, strBLEVersion, strWIFIVersion As String
            Dim oProductLine As EnumProductLine = EnumProductLine.UNKNOWN
            Dim oFirmwarePlatformType As EnumFWPlatformType = EnumFWPlatformType.UNKNOWN
            Dim enProductVariant As enInternalProductVariant = enInternalProductVariant.STANDARD

            strDeviceTypeName = GetDeviceTypeName()
            ' The three version objects are turned into strings and parsed back below with New
            ' Version. A string that Version cannot parse makes GetVersion throw.
            strLOGIClinkVersion = LOGIClinkPortWrapper.GetLOGIClinkVersion.ToString
            strBLEVersion = LOGIClinkPortWrapper.GetBLEVersion.ToString
            strWIFIVersion = LOGIClinkPortWrapper.GetWIFIVersion.ToString

            enProductVariant = LOGIClinkPortWrapper.GetProductVariant
            oProductLine = EnumProductLine.OFFICE
            oFirmwarePlatformType = EnumFWPlatformType.OFFICE

            SVersionInfo.FactoryConfigVersion = New Version(0, 0, 0, 0)
            SVersionInfo.AdaptiveConfigVersion = New Version(0, 0, 0, 0)
            SVersionInfo.UserCMDProtocolVersion = New Version(0, 0)

            SVersionInfo.BootloaderVersion = New Version(0, 0, 0, 0)
            SVersionInfo.DiagVersion = New Version(0, 0, 0, 0)
            SVersionInfo.SendAddress = New Byte() {}
            SVersionInfo.ReceiveAddress = New Byte() {}

            SVersionInfo.NetworkNodeIdentification = Nothing 'These devices have no parameterized serial

            SVersionInfo.CANDevice = False
            SVersionInfo.BusType = IControlBox.EnumBUSType.LL
            SVersionInfo.DongleSupport = False
            SVersionInfo.ShowSecretLevel = True

            SVersionInfo.DeviceClass = EnumDeviceClass.LOGIClink
            Dim Version As New System.Version(strLOGIClinkVersion)
            SVersionInfo.FirmwareVersion = Version
            SVersionInfo.SecretLevel = IIf(Version.Revision = 0, 0, Version.Revision)
            SVersionInfo.ConfigVersion = New System.Version(SVersionInfo.FirmwareVersion.Major, SVersionInfo.FirmwareVersion.Minor, 0)
            SVersionInfo.DeviceName = strDeviceTypeName
            ' The display name gets a suffix from the variant: variant value 0 turns a name X into
            ' X-Pers, COMPACT_ECO gives X-Corp, and every other variant keeps the plain name.
            If (enProductVariant = 0) Then
                SVersionInfo.DisplayName = strDeviceTypeName + "-Pers"
            ElseIf (enProductVariant = enInternalProductVariant.COMPACT_ECO) Then
                SVersionInfo.DisplayName = strDeviceTypeName + "-Corp"
            Else
                SVersionInfo.DisplayName = strDeviceTypeName
            End If

            SVersionInfo.CustomStationID = "" ' Not needed at this version
            SVersionInfo.DeviceType = "LOGIClink-Unit"

            SVersionInfo.ProductVariant = enProductVariant  'LOGIClink



            SVersionInfo.ProductLine = oProductLine
            SVersionInfo.FirmwarePlatformType = oFirmwarePlatformType
            SVersionInfo.Endianess = IControlBox.EnumEndian.LittleEndian
            SVersionInfo.SingleParameterParameterization = IControlBox.EnumSingleParameterParameterization.NATIVE
            SVersionInfo.AdditionalInfo = ""
            SVersionInfo.ModuleSupport = True ' This LOGIClink supports modules

            ' The BLE and WIFI strings are parsed the same way as the main version, with the same
            ' exceptions on malformed text.
            SVersionInfo.BLEFirmwareVersion = New Version(strBLEVersion)
            SVersionInfo.WIFIFirmwareVersion = New Version(strWIFIVersion)
            SVersionInfo.ExternalDeviceList = New List(Of IControlBox.SExtDeviceItem)

            ' Stores the filled record on the base class as well as returning it through the ByRef
            ' argument.
            ControlboxVersionInfo = SVersionInfo

            Return New SCommunicationError(ECommunicationError.NONE)
        End Function

        ''' <summary>
        ''' Retrieve the version information's of the LOGIClink API
        ''' </summary>
        ''' <param name="sFlashFilePath">Path to the flash file to get the version for</param>
        ''' <param name="deviceType">Devicetype of the file (LOGIClink, BLE, ...)</param>
        ''' <param name="iVersion">Version of the file</param>
        ''' <param name="localChanges">true if RC-Build, false if ReleaseBuild</param>
        ''' <param name="minHWRev">Minimum hardware revision supported by this file</param>
        ''' <param name="maxHWRev">Maximum hardware revision supported by this file</param>
        ''' <param name="appVersion">Application version of LOGIClink</param>
        ''' <returns></returns>
        Public Shared Function GetFWFileInfo(sFlashFilePath As String, ByRef deviceType As LOGIClink.EnumInterface, ByRef iVersion As UInt32, ByRef localChanges As Byte, ByRef minHWRev As Byte, ByRef maxHWRev As Byte, ByRef appVersion As Version) As SCommunicationError
            ' Shared, because it only inspects a file through the API and needs no connection
            ' state. The ByRef outputs are assigned only on LL_SUCCESS; on failure the caller's
            ' values stay as they were.
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0
            Dim fwFileInfo As New LOGIClinkAPINet.ll_fw_file_info_t

            IStatus = LOGIClinkDevice.GetFWFileInfo(sFlashFilePath, fwFileInfo)

            If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                iVersion = fwFileInfo.internalVersion
                localChanges = fwFileInfo.localChanges
                minHWRev = fwFileInfo.minHwRev
                maxHWRev = fwFileInfo.maxHwRev
                ' The application version has three parts. For example, major 2, minor 5 and patch
                ' 1 give Version 2.5.1 with Revision -1.
                appVersion = New Version(fwFileInfo.app_ver_major, fwFileInfo.app_ver_minor, fwFileInfo.app_patch_level)
                deviceType = fwFileInfo.deviceToFlash
            End If

            If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then Return New SCommunicationError(ECommunicationError.NONE)
            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
        End Function

        ''' <summary>
        ''' Get Error Description for given statuscode.
        ''' Persistent String may change between LOGIClinkAPI.dll-versions.
        ''' </summary>
        ''' <param name="statuscode">LOGIClinkAPI.dll status code type</param>
        ''' <returns></returns>
        Public Function GetErrorDescription(statuscode As LOGIClinkAPINet.ll_status_t) As String
            ' Used by every method here that builds an ErrorPacketInfo, so the packet text comes
            ' from the API for the given status.
            Return LOGIClinkDevice.GetErrorDescription(statuscode)
        End Function

        ''' <summary>
        ''' Clear Device Production, System, RuntimeOverwrite Layer. The current settings are overwritten.        
        ''' You need to reload current device information after calling this function.
        ''' </summary>
        ''' <returns>Return Value SCommunicationError(Of LOGIClinkAPINet.ll_status_t)</returns>
        ''' <remarks>Runtime settings are not saved in flash! You need to reload device information after change the architecture!</remarks>
        Public Function ClearLayers(EParameterLayer As LOGIClink.EnumParameterLayer) As SCommunicationError
            ' With bClearActiveLayer False the named layer itself is kept. For
            ' PRODUCTION_PARAMETER, only the runtime layer and then the system layer are
            ' invalidated and stored, and the production layer stays untouched.
            Return ClearLayers(EParameterLayer, True, False)
        End Function

        ''' <summary>
        ''' Clear Device Production, System, RuntimeOverwrite and/or Active RuntimeOverwrite Layer. Before returning successfully, 
        ''' The current settings are overwritten. You need to reload current device information after calling this function.
        ''' </summary>
        ''' <param name="EParameterLayer">EnumParameterLayer.PRODUCTION_PARAMETER, this value defines that all layer above are deleted from memory AND flash</param>
        ''' <returns>Return Value SCommunicationError(Of LOGIClinkAPINet.ll_status_t)</returns>
        ''' <remarks>Only Active RuntimeOverwrite is only cleared and not saved in flash! You need to reload device information after change the architecture!</remarks>
        Public Function ClearLayers(EParameterLayer As LOGIClink.EnumParameterLayer, bAllLayerAbove As Boolean, bClearActiveLayer As Boolean) As SCommunicationError
            ' Always calls the internal method with bFirstAccess True, so the parameters are
            ' reloaded once before any layer is touched.
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0

            IStatus = ClearLayersInternal(EParameterLayer, bAllLayerAbove, bClearActiveLayer, True)

            If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then Return New SCommunicationError(ECommunicationError.NONE)
            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
        End Function

        ''' <summary>
        ''' Recursive. Clearing a layer with bAllLayerAbove first clears the layer above it:
        ''' PRODUCTION recurses into SYSTEM, which recurses into RUNTIME. Each layer is invalidated
        ''' and stored before control returns to the layer below. The recursive calls pass
        ''' bFirstAccess False so the reload happens only at the outermost level.
        ''' </summary>
        Private Function ClearLayersInternal(EParameterLayer As LOGIClink.EnumParameterLayer, bAllLayerAbove As Boolean, bClearActiveLayer As Boolean, Optional bFirstAccess As Boolean = True) As LOGIClinkAPINet.ll_status_t
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0

            ' Reset at every recursion level, so after the outermost call returns it reflects only
            ' that call's final status.
            ErrorPacketInfo = Nothing

            If bFirstAccess = True Then
                IStatus = LOGIClinkDevice.LoadParametersFromLLEx()
            End If

            ' If the reload fails, no layer is touched and the failed load status is what gets
            ' recorded and returned.
            If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                Select Case EParameterLayer
                    Case EnumParameterLayer.SYSTEM_PARAMETER
                        ' A failure while clearing the layers above leaves IStatus non-success, so
                        ' this layer is then skipped.
                        If bAllLayerAbove = True Then
                            IStatus = ClearLayersInternal(EnumParameterLayer.RUNTIME_PARAMETER, True, True, False)  'RUNTIME_PARAMETER and all under needs to be cleared
                        End If
                        If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS And bClearActiveLayer = True Then
                            ' Invalidate marks the layer's parameters as cleared, and the store
                            ' that follows writes the layer back. Both steps are needed for the
                            ' clear to reach the device.
                            IStatus = LOGIClinkDevice.InvalidateParametersOnLayer(LOGIClinkAPINet.ll_parameter_access_level_t.SYSTEM_PARAMETER)
                            If IStatus <> LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                                Return IStatus
                            End If
                            IStatus = LOGIClinkDevice.StoreParametersToLLEx(LOGIClinkAPINet.ll_parameter_access_level_t.SYSTEM_PARAMETER)
                        End If
                    Case EnumParameterLayer.PRODUCTION_PARAMETER
                        If bAllLayerAbove = True Then
                            IStatus = ClearLayersInternal(EnumParameterLayer.SYSTEM_PARAMETER, True, True, False)  'SYSTEM_PARAMETER and all under needs to be cleared
                        End If
                        If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS And bClearActiveLayer = True Then
                            IStatus = LOGIClinkDevice.InvalidateParametersOnLayer(LOGIClinkAPINet.ll_parameter_access_level_t.PRODUCTION_PARAMETER)
                            If IStatus <> LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                                Return IStatus
                            End If
                            IStatus = LOGIClinkDevice.StoreParametersToLLEx(LOGIClinkAPINet.ll_parameter_access_level_t.PRODUCTION_PARAMETER)
                        End If
                    ' Runtime is the top layer, so bAllLayerAbove has nothing to recurse into and
                    ' is ignored here.
                    Case EnumParameterLayer.RUNTIME_PARAMETER
                        If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS And bClearActiveLayer = True Then
                            IStatus = LOGIClinkDevice.InvalidateParametersOnLayer(LOGIClinkAPINet.ll_parameter_access_level_t.RUNTIME_PARAMETER)
                            If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                                IStatus = LOGIClinkDevice.StoreParametersToLLEx(LOGIClinkAPINet.ll_parameter_access_level_t.RUNTIME_PARAMETER)
                            End If
                        End If
                    Case Else
                        ' HARDCODED_PARAMETER, RUNTIME_ACL and combined flag values end here. They
                        ' return before ErrorPacketInfo is filled.
                        Return LOGIClinkAPINet.ll_status_t.LL_ERROR_NOT_SUPPORTED
                End Select
            End If

            If IStatus <> LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.ERROR_MESSAGE, IStatus, GetErrorDescription(IStatus))
            End If

            Return IStatus
        End Function

        ''' <summary>
        ''' Resets only the LOGIClink interface through the API. Callers must reconnect afterwards,
        ''' because nothing here re-establishes the connection.
        ''' </summary>
        Public Overrides Function RestartDevice() As SCommunicationError
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0

            IStatus = LOGIClinkDevice.ResetDevice(LOGIClinkAPINet.ll_intf.LL_LOGIClink)

            If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then Return New SCommunicationError(ECommunicationError.NONE)
            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
        End Function

        ''' <summary>
        ''' Clears one parameter field on a layer in the API's loaded parameter set; no store call
        ''' follows here. With bFirstWrite the parameters are reloaded on a worker thread first. The
        ''' production layer uses the Ex variant of the invalidate call, as the production cases of
        ''' Read and Write do.
        ''' </summary>
        Public Function UnsetParameter(EParameterLayer As LOGIClink.EnumParameterLayer, iParameterID As Integer, bFirstWrite As Boolean) As SCommunicationError
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0

            ErrorPacketInfo = Nothing

            If bFirstWrite Then
                IStatus = LoadParameterFromLL()
                If IStatus <> LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                    Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
                End If
            End If

            Select Case EParameterLayer
                Case EnumParameterLayer.SYSTEM_PARAMETER
                    ' CType to UInt32 throws OverflowException for a negative parameter ID, and
                    ' nothing here catches it.
                    IStatus = LOGIClinkDevice.InvalidateParameterContainingField(CType(iParameterID, UInt32), LOGIClinkAPINet.ll_parameter_access_level_t.SYSTEM_PARAMETER)
                Case EnumParameterLayer.PRODUCTION_PARAMETER
                    IStatus = LOGIClinkDevice.InvalidateParameterContainingFieldEx(CType(iParameterID, UInt32), LOGIClinkAPINet.ll_parameter_access_level_t.PRODUCTION_PARAMETER)
                Case EnumParameterLayer.RUNTIME_PARAMETER
                    IStatus = LOGIClinkDevice.InvalidateParameterContainingField(CType(iParameterID, UInt32), LOGIClinkAPINet.ll_parameter_access_level_t.RUNTIME_PARAMETER)
                Case Else
                    Return New SCommunicationError(ECommunicationError.NOT_SUPPORTED)
            End Select

            ' A packet is recorded for success as well as for failure, so the caller can always
            ' read the API's description of the last status.
            If IStatus <> LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.ERROR_MESSAGE, IStatus, GetErrorDescription(IStatus))
            Else
                ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.SUCCESS_MESSAGE, IStatus, GetErrorDescription(IStatus))
            End If

            If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then Return New SCommunicationError(ECommunicationError.NONE)
            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
        End Function

        ''' <summary>
        ''' Each of the 16 bytes becomes one character through Chr. Values 0 to 127 map to ASCII;
        ''' higher values depend on the current code page. The loop bound of 15 matches the 16-byte
        ''' buffer that GetProductionSerial always allocates.
        ''' </summary>
        Public Overrides Function ReadProductionData(ByRef sData As String) As SCommunicationError
            Dim retval As New SCommunicationError(ECommunicationError.NONE)
            Dim aProductionData(C_PRODUCTION_DATA_LENGTH - 1) As Byte
            retval = GetProductionSerial(aProductionData)
            If Not retval.IsError Then
                sData = ""
                For i As Integer = 0 To 15
                    sData = sData & Chr(aProductionData(i))
                Next
                Return retval
            Else
                Return retval
            End If
        End Function

        <Obsolete>
        Public Overrides Function ReadProductionData() As String
            Dim retval As New SCommunicationError(ECommunicationError.NONE)
            Dim aProductionData(C_PRODUCTION_DATA_LENGTH - 1) As Byte
            retval = GetProductionSerial(aProductionData)
            If Not retval.IsError Then
                Dim sData As String = ""
                For i As Integer = 0 To 15
                    sData = sData & Chr(aProductionData(i))
                Next
                Return sData
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' The caller's array is replaced, not filled: GetProductionSerial reallocates it to 16
        ''' bytes.
        ''' </summary>
        Public Overrides Function ReadProductionDataRaw(ByRef aData As Byte()) As SCommunicationError
            Return GetProductionSerial(aData)
        End Function

        <Obsolete>
        Public Overrides Function ReadProductionDataHexString() As String
            Dim retval As New SCommunicationError(ECommunicationError.NONE)
            Dim aProductionData(C_PRODUCTION_DATA_LENGTH - 1) As Byte
            retval = GetProductionSerial(aProductionData)
            If Not retval.IsError Then
                Dim sData As String = ""
                For i As Integer = 0 To 15
                    sData = sData & Format(aProductionData(i), "X2")
                Next
                Return sData
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Get the Production Serial Number of the device.
        ''' </summary>
        ''' <param name="productionSerialData">16 Byte array passed as reference.</param>
        ''' <returns></returns>
        Public Function GetProductionSerial(ByRef productionSerialData As Byte()) As SCommunicationError
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0

            ReDim productionSerialData(C_PRODUCTION_DATA_LENGTH - 1)
            IStatus = LOGIClinkDevice.GetProductionSerial(productionSerialData)

            If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then Return New SCommunicationError(ECommunicationError.NONE)
            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
        End Function

        ''' <summary>
        ''' Retrieve the JSON parameterization string detailing the parameter structure of the device.
        ''' </summary>
        ''' <param name="sJSONString">Reference to parameterization structure string</param>
        ''' <returns></returns>
        Public Function GetParametersStructureJSON(ByRef sJSONString As String) As SCommunicationError
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0

            IStatus = LOGIClinkDevice.GetParametersStructureJSON(sJSONString)

            If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then Return New SCommunicationError(ECommunicationError.NONE)

            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
        End Function

        ''' <summary>
        ''' A ByRef parameter cannot be captured by a lambda in VB. The value is therefore copied
        ''' into the local sJSON, the worker fills that local, and after Join the result is copied
        ''' back into sJSONString. Polling every 200 ms means the call takes at least one 200 ms
        ''' wait.
        ''' </summary>
        Public Function GetParametersStructureJSONThreading(ByRef sJSONString As String) As SCommunicationError
            Dim iStatus As LOGIClinkAPINet.ll_status_t = 0
            Dim bGetParametersStructureJSONFinished As Boolean = False
            Dim sJSON As String = sJSONString

            Dim GetParametersStructureJSONThread As New Threading.Thread(Sub()
                                                                             iStatus = LOGIClinkDevice.GetParametersStructureJSON(sJSON)
                                                                             bGetParametersStructureJSONFinished = True
                                                                         End Sub)
            GetParametersStructureJSONThread.IsBackground = True
            GetParametersStructureJSONThread.Start()

            Do Until bGetParametersStructureJSONFinished = True
                Application.DoEvents()
                Threading.Thread.Sleep(200) 'Low executing time 20-200ms
            Loop
            GetParametersStructureJSONThread.Join()
            sJSONString = sJSON

            If iStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then Return New SCommunicationError(ECommunicationError.NONE)

            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(iStatus))
        End Function

        ''' <summary>
        ''' Key download is not available for this device class; every call reports
        ''' DOWNLOADKEY_NOT_SUPPORTED.
        ''' </summary>
        Protected Function DownloadKeySetEncrytped(bArray() As Byte) As SCommunicationError
            Return New SCommunicationError(ECommunicationError.DOWNLOADKEY_NOT_SUPPORTED)
        End Function

        ''' <summary>
        ''' Private implementation, so it is reachable only through an IBootloader reference and
        ''' forwards to the protected method.
        ''' </summary>
        Private Function IBootloader_DownloadKeySetEncrytped(bArray As Byte()) As SCommunicationError Implements IBootloader.DownloadKeySetEncrytped
            Return DownloadKeySetEncrytped(bArray)
        End Function

        ''' <summary>
        ''' Accepts any Enum through the base signature but only passes on values that are defined
        ''' members of EnumParameterID. Another enum type, or an undefined value such as CType(5,
        ''' EnumParameterID), returns PARAMETER_NOT_SUPPORTED.
        ''' </summary>
        Public Overrides Function ReadID(ByRef aReadData() As Byte, lAddress As [Enum], iBytesToRead As Integer, Optional ByRef  oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError
            If Not TypeOf lAddress Is EnumParameterID OrElse Not System.Enum.IsDefined(GetType(EnumParameterID), lAddress) Then
                Return New SCommunicationError(ECommunicationError.PARAMETER_NOT_SUPPORTED)
            End If
            Return ReadID(aReadData, DirectCast(lAddress, EnumParameterID), iBytesToRead, oErrorPacket)
        End Function

        Public Overloads Function ReadID(ByRef aReadData() As Byte, lAddress As EnumParameterID, iBytesToRead As Integer, Optional ByRef  oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError
            If Not System.Enum.IsDefined(GetType(EnumParameterID), lAddress) Then
                Return New SCommunicationError(ECommunicationError.PARAMETER_NOT_SUPPORTED)
            End If
            ' Reads the production layer without reloading, so it uses the parameters loaded by
            ' Connect or by an earlier first read.
            Return Read(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, CInt(lAddress), aReadData, iBytesToRead, False)
        End Function


        ''' <summary>
        ''' The short overload always reads the runtime layer.
        ''' </summary>
        Public Overloads Function Read(iParameterID As Integer, ByRef aReadData As Byte(), iBytesToRead As Integer, bFirstRead As Boolean) As SCommunicationError
            Return Read(IControlBox.EnumParameterType.PARAMETER_RUNTIME, iParameterID, aReadData, iBytesToRead, bFirstRead)
        End Function

        ''' <summary>
        ''' Maps the parameter type to an API access level. Runtime and system reads use GetField;
        ''' production, hardcoded and RUNTIME_ACL use GetFieldEx, with RUNTIME_ACL reading the
        ''' runtime level. Other types return NOT_SUPPORTED without setting ErrorPacketInfo.
        ''' </summary>
        Public Overrides Function Read(EParameterType As IControlBox.EnumParameterType, iParameterID As Integer, ByRef aReadData() As Byte, iBytesToRead As Integer, bFirstRead As Boolean) As SCommunicationError
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0

            ErrorPacketInfo = Nothing

            If iParameterID > Int32.MaxValue Then
                Return New SCommunicationError(ECommunicationError.PARAMETER_ID_OUT_OF_RANGE)
            End If

            ' Pass bFirstRead True for the first read of a batch so the API reloads parameters
            ' from the device once. Later reads with False reuse the loaded set.
            If bFirstRead = True Then
                IStatus = LoadParameterFromLL()
                If IStatus <> LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                    ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.ERROR_MESSAGE, IStatus, GetErrorDescription(IStatus))
                    Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
                End If
            End If

            Select Case EParameterType
                Case IControlBox.EnumParameterType.PARAMETER_RUNTIME
                    IStatus = LOGIClinkDevice.GetField(CType(iParameterID, UInt32), LOGIClinkAPINet.ll_parameter_access_level_t.RUNTIME_PARAMETER, aReadData)
                Case IControlBox.EnumParameterType.PARAMETER_SYSTEM
                    IStatus = LOGIClinkDevice.GetField(CType(iParameterID, UInt32), LOGIClinkAPINet.ll_parameter_access_level_t.SYSTEM_PARAMETER, aReadData)
                Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
                    IStatus = LOGIClinkDevice.GetFieldEx(CType(iParameterID, UInt32), LOGIClinkAPINet.ll_parameter_access_level_t.PRODUCTION_PARAMETER, aReadData)
                Case IControlBox.EnumParameterType.PARAMETER_HARDCODED
                    IStatus = LOGIClinkDevice.GetFieldEx(CType(iParameterID, UInt32), LOGIClinkAPINet.ll_parameter_access_level_t.HARDCODED_PARAMETER, aReadData)
                Case IControlBox.EnumParameterType.PARAMETER_RUNTIME_ACL
                    IStatus = LOGIClinkDevice.GetFieldEx(CType(iParameterID, UInt32), LOGIClinkAPINet.ll_parameter_access_level_t.RUNTIME_PARAMETER, aReadData)
                Case Else
                    Return New SCommunicationError(ECommunicationError.NOT_SUPPORTED)
            End Select

            ' An unset field is kept apart from other failures. The output array becomes
            ' zero-length, the packet is marked as a success message, and the caller gets
            ' LOGICLINK_FIELD_NOT_SET instead of LOGIClinkError.
            If IStatus = LOGIClinkAPINet.ll_status_t.LL_ERROR_NO_FIELD_FOUND Then
                ShowVerboseDebugMessage("Read(): Error in LOGIClink Read function (0x30002): Field not set! Override value with null", -1)
                ReDim aReadData(-1)
                ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.SUCCESS_MESSAGE, IStatus, GetErrorDescription(IStatus))
                Return New SCommunicationError(ECommunicationError.LOGICLINK_FIELD_NOT_SET, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
            Else
                If IStatus <> LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                    ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.ERROR_MESSAGE, IStatus, GetErrorDescription(IStatus))
                Else
                    ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.SUCCESS_MESSAGE, IStatus, GetErrorDescription(IStatus))
                End If
                ' This debug line is written for every status other than no-field-found, including
                ' LL_SUCCESS.
                ShowVerboseDebugMessage("Read(): GetErrorDescription():->Error in LOGIClink Read function: -> " + GetErrorDescription(IStatus), -1)

                If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then Return New SCommunicationError(ECommunicationError.NONE)
                Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
            End If
        End Function

        ''' <summary>
        ''' The short overload always writes the runtime layer.
        ''' </summary>
        Public Overloads Function Write(iParameterID As Integer, aWriteData As Byte(), bFirstWrite As Boolean) As SCommunicationError
            Return Write(IControlBox.EnumParameterType.PARAMETER_RUNTIME, iParameterID, aWriteData, bFirstWrite)
        End Function

        ''' <summary>
        ''' Changes the API's loaded parameter set; SingleParameterCommit is the call here that
        ''' stores a layer with StoreParametersToLLEx. Only the system, production and runtime types
        ''' can be written; hardcoded and RUNTIME_ACL return NOT_SUPPORTED.
        ''' </summary>
        Public Overrides Function Write(EParameterType As IControlBox.EnumParameterType, iParameterID As Integer, aWriteData() As Byte, bFirstWrite As Boolean) As SCommunicationError
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0

            ErrorPacketInfo = Nothing

            If bFirstWrite Then
                IStatus = LoadParameterFromLL()
                If IStatus <> LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                    ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.ERROR_MESSAGE, IStatus, GetErrorDescription(IStatus))
                    Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
                End If
            End If

            Select Case EParameterType
                Case IControlBox.EnumParameterType.PARAMETER_SYSTEM
                    IStatus = LOGIClinkDevice.SetField(CType(iParameterID, UInt32), LOGIClinkAPINet.ll_parameter_access_level_t.SYSTEM_PARAMETER, aWriteData)
                Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
                    IStatus = LOGIClinkDevice.SetFieldEx(CType(iParameterID, UInt32), LOGIClinkAPINet.ll_parameter_access_level_t.PRODUCTION_PARAMETER, aWriteData)
                Case IControlBox.EnumParameterType.PARAMETER_RUNTIME
                    IStatus = LOGIClinkDevice.SetField(CType(iParameterID, UInt32), LOGIClinkAPINet.ll_parameter_access_level_t.RUNTIME_PARAMETER, aWriteData)
                Case Else
                    Return New SCommunicationError(ECommunicationError.NOT_SUPPORTED)
            End Select

            If IStatus <> LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.ERROR_MESSAGE, IStatus, GetErrorDescription(IStatus))
            Else
                ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.SUCCESS_MESSAGE, IStatus, GetErrorDescription(IStatus))
            End If

            If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then Return New SCommunicationError(ECommunicationError.NONE)
            Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
        End Function

        Public Overrides Function SingleParameterCommit(EParameterType As IControlBox.EnumParameterType) As SCommunicationError
            ' Passes Nothing for the ByRef commit error, which for an enum is its default value.
            Return SingleParameterCommit(EParameterType, Nothing)
        End Function

        Public Overrides Function SingleParameterCommit(EParameterType As IControlBox.EnumParameterType, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As SCommunicationError
            Dim iIndex As Integer = 0
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0
            Dim ParameterLayer As LOGIClinkAPINet.ll_parameter_access_level_t = 0

            ErrorPacketInfo = Nothing

            ' The guard passes if any of the three bits is set, but the Select below matches exact
            ' values only. For example, PARAMETER_SYSTEM Or PARAMETER_RUNTIME passes the guard and
            ' still returns NOT_SUPPORTED from Case Else.
            If Not ((EParameterType And IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) = IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) And Not ((EParameterType And IControlBox.EnumParameterType.PARAMETER_SYSTEM) = IControlBox.EnumParameterType.PARAMETER_SYSTEM) And Not ((EParameterType And IControlBox.EnumParameterType.PARAMETER_RUNTIME) = IControlBox.EnumParameterType.PARAMETER_RUNTIME) Then
                Return New SCommunicationError(ECommunicationError.NOT_SUPPORTED)
            Else
                ShowVerboseDebugMessage("SingleParameterCommit(): Error in LOGIClink SingleParameterCommit function for writing ParameterizationInfo: -> " & iIndex.ToString, -1)

                Select Case EParameterType
                    Case IControlBox.EnumParameterType.PARAMETER_SYSTEM : ParameterLayer = LOGIClinkAPINet.ll_parameter_access_level_t.SYSTEM_PARAMETER
                    Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION : ParameterLayer = LOGIClinkAPINet.ll_parameter_access_level_t.PRODUCTION_PARAMETER
                    Case IControlBox.EnumParameterType.PARAMETER_RUNTIME : ParameterLayer = LOGIClinkAPINet.ll_parameter_access_level_t.RUNTIME_PARAMETER
                    Case Else : Return New SCommunicationError(ECommunicationError.NOT_SUPPORTED)
                End Select
                ' The store call receives only the access level, so it covers the whole layer,
                ' including every field written or invalidated since the last load.
                IStatus = LOGIClinkDevice.StoreParametersToLLEx(ParameterLayer)

                If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then
                    ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.SUCCESS_MESSAGE, IStatus, GetErrorDescription(IStatus))
                    Return New SCommunicationError(ECommunicationError.NONE)
                Else
                    ErrorPacketInfo = New SErrorPacket(EnumDeviceClass.LOGIClink, EnumPacketType.ERROR_MESSAGE, IStatus, GetErrorDescription(IStatus))
                    Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
                End If
            End If
        End Function

        ''' <summary>
        ''' Reloads parameters on a background thread and polls every 200 ms with DoEvents until it
        ''' finishes. Read, Write and UnsetParameter use it on their first access; Connect and
        ''' ClearLayersInternal call the load directly on the calling thread.
        ''' </summary>
        Private Function LoadParameterFromLL() As LOGIClinkAPINet.ll_status_t
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0
            Dim bLoadLoadParameterFinished As Boolean = False

            Dim LoadParameterThread As New Threading.Thread(Sub()
                                                                IStatus = LOGIClinkDevice.LoadParametersFromLLEx()
                                                                bLoadLoadParameterFinished = True
                                                            End Sub)
            LoadParameterThread.IsBackground = True
            LoadParameterThread.Start()

            Do Until bLoadLoadParameterFinished = True
                Application.DoEvents()
                Threading.Thread.Sleep(200)
            Loop
            LoadParameterThread.Join()
            Return IStatus
        End Function

        ''' <summary>
        ''' Download of the new firmware with the help of LOGIClinkAPI
        ''' </summary>
        ''' <param name="sFilePath">Absolute path to Logicmodule.bafw file</param>
        ''' <returns></returns>
        ''' <remarks>Take the bafw file from the installation path</remarks>
        Public Function FlashFirmwareThreading(sFilePath As String) As SCommunicationError
            Dim retval As New SCommunicationError(ECommunicationError.NONE)
            Dim bFlashFirmwareFinished As Boolean = False

            Dim oFlashException As Exception = Nothing
            Dim FlashFirmwareThread As New Threading.Thread(Sub()
                                                                Try
                                                                    retval = FlashFirmware(sFilePath)
                                                                Catch ex As Exception
                                                                    oFlashException = ex
                                                                Finally
                                                                    ' Set in Finally so the wait loop ends even when
                                                                    ' FlashFirmware throws.
                                                                    bFlashFirmwareFinished = True
                                                                End Try
                                                            End Sub)
            FlashFirmwareThread.IsBackground = True
            FlashFirmwareThread.Start()

            Do Until bFlashFirmwareFinished = True
                Application.DoEvents()
                Threading.Thread.Sleep(150) 'Min. delay needed
            Loop
            FlashFirmwareThread.Join()

            Disconnect()
            ' Capture and Throw preserve the worker's stack trace. Disconnect has already run by
            ' this point.
            If oFlashException IsNot Nothing Then System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(oFlashException).Throw()

            If retval.IsError = False Then
                ' Sent here so listeners see a final 100, since rounded progress events from the
                ' API may stop short of it.
                DoInvokePercentageUpdate(100)
            End If

            Return retval
        End Function

        ''' <summary>
        ''' Download of the new firmware with the help of LOGIClinkAPI
        ''' </summary>
        ''' <param name="sFilePath">Absolute path to Logicmodule.bafw file</param>        
        ''' <returns></returns>
        ''' <remarks>Take the bafw file from the installation path</remarks>
        Public Function FlashFirmware(sFilePath As String) As SCommunicationError
            Dim IStatus As LOGIClinkAPINet.ll_status_t = 0
            Dim bIgnoreErrorNoResponse As Boolean

            Try
                LOGIClinkDevice.RegisterFwUpdateProgressCbEvent(AddressOf LL_FwUpdateProgressCallback)
                IStatus = LOGIClinkDevice.UpdateFirmware(sFilePath)
            Finally
                LOGIClinkDevice.DeregisterFwUpdateProgressCbEvent(AddressOf LL_FwUpdateProgressCallback)
                Threading.Thread.Sleep(CType(ControlBox.C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN, Integer)) 'Delay after flashing
            End Try

            ' The IGNORE_LL_FLASH_NORESPONSE_ERROR application setting decides whether a device
            ' that stops answering during the flash counts as success.
            bIgnoreErrorNoResponse = Utilities.clsSettings.getConfigBoolean(My.Settings, Utilities.clsSettings.ESettingsSectionGroup.ApplicationSettings, "IGNORE_LL_FLASH_NORESPONSE_ERROR", True, False)

            ' When the setting is True, LL_ERROR_NO_RESPONSE is reported as NONE. All other
            ' statuses except LL_SUCCESS become LOGIClinkError.
            If IStatus = LOGIClinkAPINet.ll_status_t.LL_ERROR_NO_RESPONSE AndAlso bIgnoreErrorNoResponse = True Then
                Return New SCommunicationError(ECommunicationError.NONE)
            Else
                If IStatus = LOGIClinkAPINet.ll_status_t.LL_SUCCESS Then Return New SCommunicationError(ECommunicationError.NONE)
                Return New SCommunicationError(ECommunicationError.LOGIClinkError, New SCommunicationError.SErrorSpecifier(Of LOGIClinkAPINet.ll_status_t)(IStatus))
            End If


        End Function


        ''' <summary>
        ''' There is no separate bootloader mode to enter; flashing goes straight through the API in
        ''' FlashFirmware, so this always reports success.
        ''' </summary>
        Public Overrides Function EnterBootloader() As SCommunicationError
            Return New SCommunicationError(ECommunicationError.NONE)
        End Function

#Region "Bootloader"

        ''' <summary>
        ''' Always zero for this device.
        ''' </summary>
        Public ReadOnly Property AddressOffset As Byte Implements IBootloader.AddressOffset
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Both multicast address properties start as empty arrays and keep the exact array
        ''' reference they are given.
        ''' </summary>
        Private _SendAddressPPPMulticast As Byte() = {}

        Public Property SendAddressPPPMulticast As Byte() Implements IBootloader.SendAddressPPPMulticast
            Get
                Return _SendAddressPPPMulticast
            End Get
            Set(md As Byte())
                _SendAddressPPPMulticast = md
            End Set
        End Property

        Private _ReceiveAddressPPPMulticast As Byte() = {}

        Public Property ReceiveAddressPPPMulticast As Byte() Implements IBootloader.ReceiveAddressPPPMulticast
            Get
                Return _ReceiveAddressPPPMulticast
            End Get
            Set(md As Byte())
                _ReceiveAddressPPPMulticast = md
            End Set
        End Property

        ''' <summary>
        ''' Accepts any address and reports success without storing it.
        ''' </summary>
        Public Overridable Function SetAddress(aAddress As Byte) As Boolean Implements IBootloader.SetAddress
            Return True
        End Function

        ''' <summary>
        ''' Defaults to 255 and can be changed through MaxDataSize.
        ''' </summary>
        Private _MaxDataSize As Integer = 255

        Public Property MaxDataSize As Integer Implements IBootloader.MaxDataSize
            Get
                Return _MaxDataSize
            End Get
            Set(value As Integer)
                _MaxDataSize = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as a default info record. The interface GetVersion(ByRef Version) overload
        ''' replaces it after every call.
        ''' </summary>
        Private _BootloaderVersionInfo As New IBootloader.StructBootloaderInfo(True)

        Public Property BootloaderVersionInfo As IBootloader.StructBootloaderInfo Implements IBootloader.BootloaderVersionInfo
            Set(value As IBootloader.StructBootloaderInfo)
                _BootloaderVersionInfo = value
            End Set
            Get
                Return _BootloaderVersionInfo
            End Get
        End Property

        ''' <summary>
        ''' Goes through the same DirectCast as LOGIClinkPortWrapper, so it throws when oSerial is
        ''' not a LOGIClink_PortWrapper.
        ''' </summary>
        Public ReadOnly Property Port As IPortWrapper Implements IBootloader.Port
            Get
                Return LOGIClinkPortWrapper
            End Get
        End Property

        ''' <summary>
        ''' The retry counts and timeouts for the bootloader interface are plain stored values that
        ''' start at zero.
        ''' </summary>
        Private _BootloaderTransferRetriesData As Integer
        Property TransferRetriesData As Integer Implements IBootloader.TransferRetriesData
            Get
                Return _BootloaderTransferRetriesData
            End Get
            Set(value As Integer)
                _BootloaderTransferRetriesData = value
            End Set
        End Property

        Private _BootloaderTransferRetriesRawPacket As Integer
        Property TransferRetriesRawPacket As Integer Implements IBootloader.TransferRetriesRawPacket
            Get
                Return _BootloaderTransferRetriesRawPacket
            End Get
            Set(value As Integer)
                _BootloaderTransferRetriesRawPacket = value
            End Set
        End Property

        Private _BootloaderReadTimeout As Integer
        Property ReadTimeout As Integer Implements IBootloader.ReadTimeout
            Get
                Return _BootloaderReadTimeout
            End Get
            Set(value As Integer)
                _BootloaderReadTimeout = value
            End Set
        End Property

        Private _BootloaderWriteTimeout As Integer
        Property WriteTimeout As Integer Implements IBootloader.WriteTimeout
            Get
                Return _BootloaderWriteTimeout
            End Get
            Set(value As Integer)
                _BootloaderWriteTimeout = value
            End Set
        End Property

        ''' <summary>
        ''' Set this property to get information messages (i.e. "Loading file... Erase sector name etc... )
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>The information message is formated and translated dependend on the object initialization.</remarks>
        Private oBootloaderInfoUpdateDelegate As Action(Of String)
        ''' <summary>
        ''' DoInvokeInfoUpdate invokes this only when it is set, so leaving it Nothing is allowed.
        ''' </summary>
        Public Property InfoUpdateDelegate As Action(Of String) Implements IBootloader.InfoUpdate
            Get
                Return oBootloaderInfoUpdateDelegate
            End Get
            Set(value As Action(Of String))
                Me.oBootloaderInfoUpdateDelegate = value
            End Set
        End Property

        Protected Sub DoInvokeInfoUpdate(strInfo As String)
            If InfoUpdateDelegate IsNot Nothing Then InfoUpdateDelegate.Invoke(strInfo)
        End Sub

        ''' <summary>
        ''' Set this property to get the percentage of the bootloader (i.e. erase flash, write firmware etc)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private oBootloaderPercentageUpdateDelegate As Action(Of Integer)
        ''' <summary>
        ''' Receives the percentages from LL_FwUpdateProgressCallback and the final 100 from
        ''' FlashFirmwareThreading. Leaving it Nothing simply drops them.
        ''' </summary>
        Public Property PercentageUpdate As Action(Of Integer) Implements IBootloader.PercentageUpdate
            Get
                Return oBootloaderPercentageUpdateDelegate
            End Get
            Set(value As Action(Of Integer))
                oBootloaderPercentageUpdateDelegate = value
            End Set
        End Property

        Protected Sub DoInvokePercentageUpdate(iPercentage As Integer)
            If PercentageUpdate IsNot Nothing Then PercentageUpdate.Invoke(iPercentage)
        End Sub

        ''' <summary>
        ''' The bootloader connect and disconnect are the normal device Connect and Disconnect, so
        ''' the full Connect sequence, including the parameter load, runs here too.
        ''' </summary>
        Public Function BootloaderConnect() As SCommunicationError Implements IBootloader.Connect
            Return Connect()
        End Function

        Public Function BootloaderDisconnect() As SCommunicationError Implements IBootloader.Disconnect
            Return Disconnect()
        End Function

        Public Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo, iTimeout As Integer) As SCommunicationError
            Return GetBootloaderInfo(oBootloaderInfo)
        End Function

        ''' <summary>
        ''' Builds a new info record on each call, taking SWVersion from the port wrapper's
        ''' LOGIClink version. It returns NONE whenever the wrapper call does not throw.
        ''' </summary>
        Public Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As SCommunicationError
            oBootloaderInfo = New IBootloader.StructBootloaderInfo(True)
            oBootloaderInfo.MultiDeviceSupport = False
            oBootloaderInfo.MultiCastSupport = False
            oBootloaderInfo.SWVersion = LOGIClinkPortWrapper.GetLOGIClinkVersion
            oBootloaderInfo.BootloaderType = EnumBootloader.LOGIClinkAPI
            Return New SCommunicationError(ECommunicationError.NONE)
        End Function

        Public Function GetDeviceType() As EnumBootloaderClass Implements IBootloader.GetDeviceType
            Return EnumBootloaderClass.LOGICLINK_API_FLASHER
        End Function

        ''' <summary>
        ''' Private interface implementation that returns only the success flag; the version it
        ''' fetches is discarded.
        ''' </summary>
        Private Overloads Function GetVersion(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As Boolean Implements IBootloader.GetVersion
            Dim oVersion As New System.Version
            Return GetVersion(oVersion, oBootloaderInfo)
        End Function

        ''' <summary>
        ''' The Finally copies the record into BootloaderVersionInfo even when GetVersion throws; in
        ''' that case the record may still hold its default values.
        ''' </summary>
        Private Overloads Function GetVersion(ByRef oBootloaderVersion As Version) As Boolean Implements IBootloader.GetVersion
            Dim oBootloaderInfo As New IBootloader.StructBootloaderInfo(True)

            Try
                Return GetVersion(oBootloaderVersion, oBootloaderInfo)
            Finally
                BootloaderVersionInfo = oBootloaderInfo
            End Try
        End Function

        ''' <summary>
        ''' GetBootloaderInfo returns only NONE, so this returns True unless an exception escapes.
        ''' On any path the version output is first reset to an empty Version.
        ''' </summary>
        Public Overloads Function GetVersion(ByRef oBootloaderVersion As Version, ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As Boolean
            Dim retval As New SCommunicationError(ECommunicationError.NONE)
            Dim bSuccess As Boolean = False

            oBootloaderVersion = New Version

            retval = GetBootloaderInfo(oBootloaderInfo)
            If retval.IsError = False Then
                oBootloaderVersion = oBootloaderInfo.SWVersion
                bSuccess = True
            Else
                bSuccess = False
            End If
            Return bSuccess
        End Function

        ''' <summary>
        ''' Timeouts have no effect for this device, so both timeout methods report success without
        ''' doing anything.
        ''' </summary>
        Public Function RestoreTimeout() As Boolean Implements IBootloader.RestoreTimeout
            Return True
        End Function

        Public Function SetTimeout(intTimeout As Integer) As Boolean Implements IBootloader.SetTimeout
            Return True
        End Function

#End Region 'Bootloader
    End Class
End Namespace
