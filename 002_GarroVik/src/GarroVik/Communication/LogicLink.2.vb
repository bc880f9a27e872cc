' Adapts a device reached through a LOGIClinkAPINet.LOGIClink object to the ControlBox base class
' and the IBootloader interface. The port wrapper given to the constructor is kept in oSerial, and
' every device call goes through LOGIClinkDevice, which casts that wrapper to
' LOGICLink_PortWrapper and takes its device object on each access. Connect runs
' InitSerialInterface, opens the port, connects (encrypted when a key is set), checks liveness and
' loads parameters. Read and Write then map parameter layers to API access levels, and
' SingleParameterCommit stores a layer. Many methods turn the API status into 0 on LL_OK and -1
' otherwise. FlashFirmwareThreading runs FlashFirmware on a background thread, and the two share
' the bFlashingFinished flag.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Threading


Namespace Garrovik.Communication

  ''' <summary>
  ''' Nothing beyond construction works unless the wrapper passed in is a LOGICLink_PortWrapper,
  ''' because every device access casts oSerial to that type.
  ''' </summary>
  <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)> _
  Public Class LogicLink
    Inherits ControlBox
    Implements IBootloader

#Region "Deklarationen"
    ''' <summary>
    ''' Länge der Produktionsdaten in Bytes
    ''' </summary>
    ''' <remarks></remarks>
    Private Const C_PRODUCTION_DATA_LENGTH As Integer = 16
    ''' <summary>
    ''' Konvertierung des konstanten Werts der maximalen Ganzzahl eines Integer
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared C_STRING_INTEGER_MAX As String = Int32.MaxValue.ToString()

    ''' <summary>
    ''' Identifier der Steuerbox
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LOGIClink"
    ''' <summary>
    ''' Device enum and identifier that the public constructor passes to the base class; derived
    ''' classes can supply their own through the protected constructor.
    ''' </summary>
    Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.LOGIClink
    Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.LOGIClink
#End Region 'Deklarationen

#Region "Öffentliche Funktionen und Unterroutinen"
    ''' <summary>
    ''' The wrapper is taken ByRef but is only stored, so the caller's variable is not changed.
    ''' </summary>
    Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
      MyClass.New(oSerialInterfaceInstance, EnumDeviceClass.LOGIClink, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
    End Sub
    ''' <summary>
    ''' Lets derived classes pass another device class, type and name while reusing the same setup.
    ''' The wrapper type is not checked here; InitSerialInterface checks it before a connection is
    ''' attempted.
    ''' </summary>
    Protected Sub New(ByRef oSerialInterfaceInstance As IPortWrapper, ByVal oDeviceClass As EnumDeviceClass, ByVal oCBType As EnumDevice, ByVal sCBName As String)
      MyBase.New(oDeviceClass, oCBType, sCBName)
      ' Value reported through IBootloader.MaxDataSize; nothing else in this class reads it.
      MaxDataSize = 255
      BootloaderVersionInfo = New IBootloader.StructBootloaderInfo(True)
      oSerial = oSerialInterfaceInstance
    End Sub


    ''' <summary>
    ''' Each read builds a new one-element list, so a caller that changes the returned list does not
    ''' affect later reads.
    ''' </summary>
    Public Shared ReadOnly Property SupportedDevices As List(Of IControlBox.SDeviceClassification)
      Get
        Dim oSupportList As New List(Of IControlBox.SDeviceClassification)
        oSupportList.Add(New IControlBox.SDeviceClassification(EnumDeviceClass.LOGIClink, enInternalProductType.NotDefined, EnumDevice.LOGIClink, EnumProductLine.OFFICE, EnumFWPlatformType.OFFICE, False))
        SupportedDevices = oSupportList
      End Get
    End Property
    ''' <summary>
    ''' Forwards to the shared property, so code with or without an instance gets the same
    ''' bootloader class.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedBootloader As EnumBootloaderClass
      Get
        Return SupportedBootloaderStatic
      End Get
    End Property
    Public Shared ReadOnly Property SupportedBootloaderStatic As EnumBootloaderClass
      Get
        SupportedBootloaderStatic = EnumBootloaderClass.LOGICLINK_API_FLASHER
      End Get
    End Property

    ''' <summary>
    ''' DirectCast throws InvalidCastException if oSerial holds another IPortWrapper; Connect avoids
    ''' this by calling InitSerialInterface first, which returns -5 for a wrong type.
    ''' </summary>
    Protected ReadOnly Property LOGIClinkPortWrapper As LOGICLink_PortWrapper
      Get
        Return DirectCast(oSerial, LOGICLink_PortWrapper)
      End Get
    End Property
    ''' <summary>
    ''' Not cached: every access reads the device object from the wrapper again, so a wrapper that
    ''' replaces its device is picked up at once.
    ''' </summary>
    Protected ReadOnly Property LOGIClinkDevice As LOGIClinkAPINet.LOGIClink
      Get
        LOGIClinkDevice = LOGIClinkPortWrapper.LOGIClinkDevice
      End Get
    End Property


    ''' <summary>
    ''' Initialisierung des seriellen Interfaces
    ''' </summary>
    ''' <returns>Fehlercode <0 bei einem Fehler, 0 bei erfolgreicher Ausführung</returns>
    ''' <remarks>von IControlBox geerbte Unterroutine zur Initialisierung des
    ''' seriellen Interfaces, um einen erfolgreichen Verbindungsaufbau zu garantieren.
    ''' </remarks>
    Public Overrides Function InitSerialInterface() As Integer
      ' Results: -5 for a wrong wrapper type, -10 for any exception while clearing buffers or
      ' inside the hook, and otherwise whatever the hook returns.
      Try
        If Not TypeOf (oSerial) Is LOGICLink_PortWrapper Then
          Return -5
        End If
        ' The output buffer is cleared before the input buffer, and both are cleared before the
        ' hook runs, so the hook starts with empty buffers.
        With oSerial
          'Reset aller internen Steuerparameter
          .DiscardOutBuffer()

          'PortName, BaudRate und Parity müssen vor jeder Verbindung initialisiert werden, da sie durch die Auswahl der Kommunikationsoberfläche unterschiedlich sein können.
          'Dies erfolgt in der virtuellen Unterroutine "InitSerialInterfaceInternal"

          .DiscardInBuffer()
        End With
        ' The hook's value is returned unchanged, so a derived class can make Connect fail with -5
        ' by returning any negative number.
        Return InitSerialInterfaceInternal()
      Catch ex As Exception
        Return -10
      End Try
    End Function
    ''' <summary>
    ''' The default hook has no port settings to apply and reports success.
    ''' </summary>
    Protected Overridable Function InitSerialInterfaceInternal() As Integer
      Return 0
    End Function

    ''' <summary>
    ''' Reinterprets the bytes as 32-bit unsigned words with BitConverter in machine byte order.
    ''' Example: a 16-byte key gives 4 words, and bytes 4 to 7 form word 1. On a little-endian
    ''' machine, bytes 01 00 00 00 give the value 1.
    ''' </summary>
    Public Function ConvertToUInt32Array(ByVal inputElements As Byte()) As UInt32()
      Dim resultElements((inputElements.Length / 4) - 1) As UInt32

      'Kopieren in das Ergebnis-Array
      For index As Integer = 0 To inputElements.Length - 1 Step 4
        ' The loop steps by 4, so index / 4 is always a whole number here (0, 1, 2, 3 for 16
        ' bytes).
        resultElements(index / 4) = BitConverter.ToUInt32(inputElements, index)
      Next

      Return resultElements
    End Function

    ''' <summary>
    ''' The values are distinct powers of two, so they can be combined with Or; NONE stands for no
    ''' controller.
    ''' </summary>
    <Flags()> _
    Public Enum EnumControllerType As Byte
      NONE = 0
      LOGIClink = 1
      BLE = 2   'Bluetooth
      WIFI = 4
    End Enum

    ''' <summary>
    ''' Verbinde mit der ControlBox
    ''' </summary>
    ''' <returns>Fehlercode <0 bei einem Fehler, 0 bei erfolgreicher Ausführung</returns>
    ''' <remarks></remarks>
    Public Overrides Function Connect() As Integer
      ' Return codes: -5 when interface setup fails, -20 when no interface is found, -21 when the
      ' API rejects the connect, -10 when the uptime query fails, and 0 otherwise.
      Connect = 0
      Dim oConnectResult As LOGIClinkAPINet.ll_status_t = 0

      'Interface-Initialisierungen durchführen
      If InitSerialInterface() < 0 Then
        Return -5
      End If

      'Verbindungsaufbau starten
      With Me.LOGIClinkPortWrapper
        ' If no interface has been found yet, the port is opened when it is closed. InterfaceFound
        ' is then checked again right away, so a successful Open can make the second check pass.
        If Not .InterfaceFound Then
          If Not .IsOpen Then .Open()
          'Verbindung testen, erst nachdem die Verbindung als Offline gekennzeichnet wurde
          '(Mechanismus, um die Verbindung nicht bei jedem Aufruf testen zu müssen)
        End If
        If .InterfaceFound Then
          ' The encrypted path is taken only when oConnectEncr is a byte array. Its bytes are
          ' packed into 32-bit words, so a 16-byte key is sent as 4 words.
          If oConnectEncr IsNot Nothing AndAlso TypeOf (oConnectEncr) Is Byte() Then
            'Es müssen erst 16 Key-Bytes gesendet/akzeptiert werden, dann IsOpen!
            oConnectResult = LOGIClinkDevice.Connect_Encrypted(.LL_Interface.LL_Inferface, .LL_Interface.LL_Address, ConvertToUInt32Array(oConnectEncr))

            'Link bereits aufgebaut / Key schon geschickt
            If oConnectResult = LOGIClinkAPINet.ll_status_t.LL_ERR_ALREADY_CONNECTED Then
              ' If the encrypted request reports that a link already exists, a plain Connect is
              ' issued instead to reuse that link, and its status decides the outcome.
              oConnectResult = LOGIClinkDevice.Connect(.LL_Interface.LL_Inferface, .LL_Interface.LL_Address)
            End If

          Else
            oConnectResult = LOGIClinkDevice.Connect(.LL_Interface.LL_Inferface, .LL_Interface.LL_Address)
          End If
          ' Both status 0 and LL_WARN_ALREADY_OPEN count as success; any other status returns -21
          ' before the liveness check.
          Select Case oConnectResult
            Case 0, LOGIClinkAPINet.ll_status_t.LL_WARN_ALREADY_OPEN
              'Nothing to do / Execute on common action block
            Case Else
              Return -21  'Connect failed
          End Select
        Else
          Return -20  'Network adapter not found
        End If
      End With
      'Device alive?
      If Not Me.IsAlive Then Return -10 'Device not alive

      ' Connect returns 0 whatever status this load reports.
      oConnectResult = LOGIClinkDevice.LoadParametersFromLL()

      Return 0
    End Function

    ''' <summary>
    ''' Trenne die Verbindung zur ControlBox
    ''' </summary>
    ''' <returns>Fehlercode <0 bei einem Fehler, 0 bei erfolgreicher Ausführung</returns>
    ''' <remarks></remarks>
    Public Overrides Function Disconnect() As Integer
      Try
        ' Any exception from the API is swallowed, so Disconnect reports 0 even when the device
        ' could not be reached.
        LOGIClinkDevice.Disconnect()
      Catch ex As Exception

      End Try

      Return 0
    End Function

    ''' <summary>
    ''' The device counts as alive when the uptime query returns LL_OK; the uptime value itself is
    ''' discarded.
    ''' </summary>
    Public Overrides Function IsAlive() As Boolean
      'Device alive?
      Dim iUptime As UInt32
      IsAlive = LOGIClinkDevice.GetUptime(iUptime) = LOGIClinkAPINet.ll_status_t.LL_OK
    End Function

    ''' <summary>
    ''' Online and alive are the same here, so each call sends an uptime query to the device.
    ''' </summary>
    Public Overrides Function IsOnline() As Boolean
      Return IsAlive()
    End Function

    ''' <summary>
    ''' Reads three version strings from the wrapper, fills the caller's structure, and caches it in
    ''' ControlboxVersionInfo. New Version(String) throws on a string it cannot parse, and no Try
    ''' surrounds these calls, so such an exception reaches the caller.
    ''' </summary>
    Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As Integer
      Dim SVersionInfoInternal As New IControlBox.StructVersionInfo(True)

      Dim DeviceVersionStr, LogicLink_BLE_VersionStr, LogicLink_WIFI_VersionStr As String
      Dim oProductLine As Communication.EnumProductLine = EnumProductLine.UNKNOWN
      Dim oFWPlatform As Communication.EnumFWPlatformType = EnumFWPlatformType.UNKNOWN
      Dim DeviceName As String = GetDeviceTypeName()

      DeviceVersionStr = LOGIClinkPortWrapper.GetLOGIClinkVersion.ToString()
      LogicLink_BLE_VersionStr = LOGIClinkPortWrapper.GetBLEVersion.ToString()
      LogicLink_WIFI_VersionStr = LOGIClinkPortWrapper.GetWIFIVersion.ToString()
      oProductLine = EnumProductLine.OFFICE
      oFWPlatform = EnumFWPlatformType.OFFICE

      ' Fields with no counterpart on this device are set to zero versions and empty address
      ' arrays.
      SVersionInfo.FactoryConfigVersion = New Version(0, 0, 0, 0)
      SVersionInfo.AdaptiveConfigVersion = New Version(0, 0, 0, 0)
      SVersionInfo.UserCMDProtocolVersion = New Version(0, 0)
      SVersionInfo.OSVersion = New Version(0, 0, 0, 0)
      SVersionInfo.BootloaderVersion = New Version(0, 0, 0, 0)
      SVersionInfo.DiagVersion = New Version(0, 0, 0, 0)
      SVersionInfo.SendAddress = New Byte() {}
      SVersionInfo.ReceiveAddress = New Byte() {}
      SVersionInfo.NetworkNodeIdentification = New IControlBox.SNetworkNodeIdentification
      SVersionInfo.CANDevice = False 'ist kein CAN Gerät

      'set controller type
      SVersionInfo.DeviceClass = EnumDeviceClass.LOGIClink
      SVersionInfo.FirmwareVersion = New System.Version(DeviceVersionStr)
      SVersionInfo.SecretLevel = 0
      SVersionInfo.ConfigVersion = New Version(SVersionInfo.FirmwareVersion.Major, SVersionInfo.FirmwareVersion.Minor, 0)
      SVersionInfo.DeviceName = DeviceName
      SVersionInfo.DisplayName = DeviceName
      SVersionInfo.DeviceType = "LOGIClink-Unit"
      SVersionInfo.ProductVariant = enInternalProductVariant.STANDARD
      SVersionInfo.ProductLine = oProductLine
      SVersionInfo.FirmwarePlatformType = oFWPlatform
      SVersionInfo.Endianess = IControlBox.enEndian.LittleEndian
      SVersionInfo.AdditionalInfo = ""

      SVersionInfo.ModuleSupport = True
      SVersionInfo.BLEFirmwareVersion = New System.Version(LogicLink_BLE_VersionStr)
      SVersionInfo.WIFIFirmwareVersion = New System.Version(LogicLink_WIFI_VersionStr)

      SVersionInfo.ExternalDeviceList = New List(Of IControlBox.SExtDeviceItem) 'Liste der angeschlossenen externen Geräte (LOGIClink nur Weiterleitung; kein Wissen darüber)

      'Herstellerspezifische Änderung des DisplayNames (vorher muss DisplayName gesetzt werden)
      Call SetDeviceDisplayName(Me, SVersionInfo)

      ' Stored after SetDeviceDisplayName has run, so the cached info holds the adjusted display
      ' name.
      ControlboxVersionInfo = SVersionInfo
      GetVersion = 0
    End Function

    ''' <summary>
    ''' Shared and needs no connection: it creates its own API object just to read the header
    ''' information of a firmware file. On failure the ByRef outputs keep their incoming values and
    ''' -1 is returned.
    ''' </summary>
    Public Shared Function GetFWFileInfo(ByVal sFlashFilePath As String, ByRef deviceType As EnumInterface, ByRef iVersion As UInt32, _
                                         ByRef localChanges As Byte, ByRef minHWRev As Byte, ByRef maxHWRev As Byte, _
                                         ByRef appVersion As Version) As Integer
      Dim oApiDevice As New LOGIClinkAPINet.LOGIClink
      Dim FwFileInfo As New LOGIClinkAPINet.ll_fw_file_info_t()
      Dim oRetVal As LOGIClinkAPINet.ll_status_t

      oRetVal = oApiDevice.GetFwFileInfo(sFlashFilePath, FwFileInfo)
      If oRetVal = LOGIClinkAPINet.ll_status_t.LL_OK Then
        iVersion = FwFileInfo.internalVersion
        localChanges = FwFileInfo.localChanges
        minHWRev = FwFileInfo.minHwRev
        maxHWRev = FwFileInfo.maxHwRev
        ' Built from the file's major, minor and patch fields as a three-part Version, for example
        ' 2.1.5.
        appVersion = New Version(FwFileInfo.app_ver_major, FwFileInfo.app_ver_minor, FwFileInfo.app_patch_level)
        ' The device the file targets is stored as an EnumInterface value (0 for the core, 1 for
        ' the BLE module, and so on).
        deviceType = FwFileInfo.deviceToFlash
      End If

      ' IIf evaluates both branches and returns Object, which is converted to Integer on return: 0
      ' for LL_OK, -1 otherwise.
      GetFWFileInfo = IIf(oRetVal = LOGIClinkAPINet.ll_status_t.LL_OK, 0, -1)
    End Function

    ''' <summary>
    ''' Passes the status code to the API's own text lookup; this needs the wrapper's device object
    ''' to exist.
    ''' </summary>
    Public Function GetErrorDescription(ByVal statuscode As LOGIClinkAPINet.ll_status_t) As String
      GetErrorDescription = LOGIClinkDevice.GetErrorDescription(statuscode)
    End Function

    ' This function is used to return all Parameters of the requested layer back
    ' to default
    ' See layer desicion in "LogicLinkCommon.h"
    ' Supported layers are
    ' (1<<0) LAYER_FACTORY_OR_PRODUCTION
    ' (1<<1) LAYER_SYSTEM
    ' (1<<2) LAYER_RUNTIME
    Public Function ClearLayer(ByVal EParameterType As IControlBox.EnumParameterType) As Integer
      ' By default the layers above the requested one are included.
      Return ClearLayer(EParameterType, True)
    End Function
    Public Function ClearLayer(ByVal EParameterType As IControlBox.EnumParameterType, ByVal bAllLayerAbove As Boolean) As Integer
      ' Maps the internal status to this class's convention: LL_OK gives 0, and any other status,
      ' including an invalid layer, gives -1.
      Return IIf(ClearLayerInternal(EParameterType, bAllLayerAbove) = LOGIClinkAPINet.ll_status_t.LL_OK, 0, -1)
    End Function
    ''' <summary>
    ''' With bAllLayerAbove set, Factory recurses into System, which recurses into Runtime, and the
    ''' deepest status travels back up. If that status is not LL_OK, the Select ends and the label
    ''' is reached anyway, so the failing status is returned. Any other layer value returns
    ''' LL_ERR_INVALID_ARGUMENT.
    ''' </summary>
    Private Function ClearLayerInternal(ByVal EParameterType As IControlBox.EnumParameterType, ByVal bAllLayerAbove As Boolean) As LOGIClinkAPINet.ll_status_t
      Dim oRetVal As LOGIClinkAPINet.ll_status_t = 0

      Select Case EParameterType
        Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
          'If the LAYER_FACTORY_OR_PRODUCTION is set all subsequent levels maybe need to be deleted
          If bAllLayerAbove Then
            oRetVal = ClearLayerInternal(IControlBox.EnumParameterType.PARAMETER_SYSTEM, True)
          End If
          If oRetVal = LOGIClinkAPINet.ll_status_t.LL_OK Then _
            GoTo default_layer1
        Case IControlBox.EnumParameterType.PARAMETER_SYSTEM
          'If the LAYER_SYSTEM is set all subsequent levels maybe need to be deleted
          If bAllLayerAbove Then
            oRetVal = ClearLayerInternal(IControlBox.EnumParameterType.PARAMETER_RUNTIME, True)
          End If
          If oRetVal = LOGIClinkAPINet.ll_status_t.LL_OK Then _
            GoTo default_layer1

        Case IControlBox.EnumParameterType.PARAMETER_RUNTIME
          GoTo default_layer1

        Case Else
          Return LOGIClinkAPINet.ll_status_t.LL_ERR_INVALID_ARGUMENT
      End Select

default_layer1:

      Return oRetVal
    End Function

    Public Function RestartDevice() As Integer
      ' Always resets the core LOGIClink interface, whichever interface the connection uses.
      Return IIf(LOGIClinkDevice.ResetDevice(LOGIClinkAPINet.ll_intf.LL_INTERFACE_LOGIClink) = LOGIClinkAPINet.ll_status_t.LL_OK, 0, -1)
    End Function

    ''' <summary>
    ''' Each of the 16 bytes becomes one character through Chr, which uses the current ANSI code
    ''' page. Example: bytes 0x41 0x42 begin the string "AB". An empty result means the read failed.
    ''' </summary>
    Public Overrides Function ReadProductionData() As String
      Dim bytBuffer(C_PRODUCTION_DATA_LENGTH - 1) As Byte
      Dim strRomID As String = ""

      'Serielle Nummer anfordern
      ReadProductionData = ""

      'String als ASCII (Dez-Zahlen) zurückgeben anstatt als Hex-Zahlen!
      If GetProductionSerial(bytBuffer) = 0 Then
        For index As Integer = 0 To C_PRODUCTION_DATA_LENGTH - 1
          strRomID &= Chr(bytBuffer(index)).ToString
        Next

        Return strRomID
      End If

      'Bei Fehlern leeren String zurückgeben!
      Return ""
    End Function
    Public Overrides Function ReadProductionDataHexString() As String
      ' Each byte becomes two uppercase hex digits, so 16 bytes give 32 characters; for example
      ' 0x0A becomes "0A".
      Dim bytBuffer(C_PRODUCTION_DATA_LENGTH - 1) As Byte 'Der Productiondatensatz ist maximal 128Bit Lang. Die Rückgabedaten sind nicht gelschlüsselt!
      Dim strSerialNumber As String = ""

      'Serielle Nummer anfordern
      ReadProductionDataHexString = ""

      If GetProductionSerial(bytBuffer) = 0 Then
        For intPos As Integer = 0 To C_PRODUCTION_DATA_LENGTH - 1
          strSerialNumber &= Format(bytBuffer(intPos), "X2")
        Next
        Return strSerialNumber
      End If

      'Bei Fehlern leeren String zurückgeben!
      Return ""
    End Function

    ''' <summary>
    ''' Return codes: -10 when the length is wrong, -20 when sending fails, -30 when the read-back
    ''' is empty, -40 when the read-back differs, and 0 on success. A character whose Asc code is
    ''' outside 0 to 255 makes CByte throw OverflowException.
    ''' </summary>
    Public Overrides Function WriteProductionData(ByVal sProductionDataString As String) As Integer
      Dim bytBuffer(C_PRODUCTION_DATA_LENGTH - 1) As Byte
      Dim strTemp As String

      'Prüfungen, ob Daten akzeptable Formatierungen aufweisen
      '1) 16 Zeichen (bzw 16 Bytes)
      If sProductionDataString.Length <> C_PRODUCTION_DATA_LENGTH Then Return -10

      'Umwandeln in Bytebuffer
      For index As Integer = 0 To sProductionDataString.Length - 1
        bytBuffer(index) = CByte(Asc(sProductionDataString.Substring(index, 1)))
      Next

      'Seriennummer versenden
      If SetProductionSerial(bytBuffer) <> 0 Then Return -20

      'Serielle Nummer prüfen
      strTemp = ReadProductionData()
      'Fälle mit unterschiedlichen Fehlercodes
      If strTemp = "" Then Return -30
      ' The check relies on Chr in ReadProductionData undoing Asc, so only characters that survive
      ' that round trip can pass.
      If strTemp <> sProductionDataString Then Return -40

      'Alles OK            
      Return 0

    End Function

    'This function returns the production serial from the eeprom of the logicink devices
    Public Function GetProductionSerial(ByRef productionSerialData As Byte()) As Integer
      ' ReDim gives the caller a new 16-byte array through ByRef, so the size of the array passed
      ' in does not matter.
      ReDim productionSerialData(C_PRODUCTION_DATA_LENGTH - 1)
      Return IIf(LOGIClinkDevice.GetProductionSerial(productionSerialData) = LOGIClinkAPINet.ll_status_t.LL_OK, 0, -1)
    End Function
    'This function sets the production serial to the eeprom of the logicink devices
    Public Function SetProductionSerial(ByVal productionSerialData As Byte()) As Integer
      ' Exactly 16 bytes are required; WriteProductionData always passes an array of that size.
      If productionSerialData.Length <> C_PRODUCTION_DATA_LENGTH Then
        Return -10
      End If
      Return IIf(LOGIClinkDevice.SetProductionSerial(productionSerialData) = LOGIClinkAPINet.ll_status_t.LL_OK, 0, -1)
    End Function
    Public Function GetParametersStructureJSON(ByRef sJSONString As String) As Integer
      ' The API fills the ByRef string; it is only meaningful when 0 is returned.
      Return IIf(LOGIClinkDevice.GetParametersStructureJSON(sJSONString) = LOGIClinkAPINet.ll_status_t.LL_OK, 0, -1)
    End Function

    ''' <summary>
    ''' Generic entry point: undefined values give -1, and defined values go to the typed overload
    ''' through an Integer conversion.
    ''' </summary>
    Public Overrides Function ReadID(ByRef aReadData As Byte(), ByVal lAddress As [Enum], ByVal iBytesToRead As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As Integer
      If Not [Enum].IsDefined(GetType(LogicLink.EnumParameterID), lAddress) Then Return -1
      Return ReadID(aReadData, CType(CInt(lAddress), LogicLink.EnumParameterID), iBytesToRead, oErrorPacket)
    End Function
    ''' <summary>
    ''' Always reads from the factory/production layer and does not load parameters first
    ''' (bFirstRead is False), so it relies on a load done earlier, for example by Connect.
    ''' </summary>
    Public Overloads Function ReadID(ByRef aReadData As Byte(), ByVal lAddress As LogicLink.EnumParameterID, ByVal iBytesToRead As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As Integer
      If Not [Enum].IsDefined(GetType(LogicLink.EnumParameterID), lAddress) Then Return -1
      Return Read(IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION, lAddress, aReadData, iBytesToRead, False)
    End Function

    ''' <summary>
    ''' Shortcut for the runtime layer.
    ''' </summary>
    Public Overloads Function Read(ByVal iParameterID As Integer, ByRef aReadData() As Byte, ByVal iBytesToRead As Integer, ByVal bFirstRead As Boolean) As Integer
      Return Read(IControlBox.EnumParameterType.PARAMETER_RUNTIME, iParameterID, aReadData, iBytesToRead, bFirstRead)
    End Function
    ''' <summary>
    ''' Steps run in order: an optional load (-30 if it fails), then the layer choice (-10 for an
    ''' unknown layer), then GetFieldEx. CUInt throws OverflowException for a negative ID.
    ''' </summary>
    Public Overrides Function Read(ByVal EParameterType As IControlBox.EnumParameterType, ByVal iParameterID As Integer, ByRef aReadData() As Byte, ByVal iBytesToRead As Integer, ByVal bFirstRead As Boolean) As Integer
      Dim oRetVal As LOGIClinkAPINet.ll_status_t = 0
      If iParameterID > Integer.MaxValue Then
        Return -20
      End If

      If bFirstRead Then
        oRetVal = LOGIClinkDevice.LoadParametersFromLL()

        If oRetVal <> LOGIClinkAPINet.ll_status_t.LL_OK Then
          Return -30
        End If
      End If

      Select Case EParameterType
        Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
          oRetVal = LOGIClinkDevice.GetFieldEx(True, CUInt(iParameterID), LOGIClinkAPINet.ll_parameter_access_level_t.LL_ACCESS_FACTORY_OR_PRODUCTION, aReadData)
        Case IControlBox.EnumParameterType.PARAMETER_SYSTEM
          oRetVal = LOGIClinkDevice.GetFieldEx(True, CUInt(iParameterID), LOGIClinkAPINet.ll_parameter_access_level_t.LL_ACCESS_SYSTEM, aReadData)
        Case IControlBox.EnumParameterType.PARAMETER_RUNTIME
          oRetVal = LOGIClinkDevice.GetFieldEx(True, CUInt(iParameterID), LOGIClinkAPINet.ll_parameter_access_level_t.LL_ACCESS_RUNTIME, aReadData)
        Case Else
          Return -10

      End Select

      ' LL_ERR_NOTHING_TO_LOAD_OR_COMMIT is returned as its raw status value, not as -1, with the
      ' data set to Nothing, so callers can tell "no data" apart from a failure.
      If oRetVal = LOGIClinkAPINet.ll_status_t.LL_ERR_NOTHING_TO_LOAD_OR_COMMIT Then
        aReadData = Nothing
        Return oRetVal
      Else
        Return IIf(oRetVal = LOGIClinkAPINet.ll_status_t.LL_OK, 0, -1)
      End If
    End Function

    ''' <summary>
    ''' Shortcut for the runtime layer.
    ''' </summary>
    Public Overloads Function Write(ByVal iParameterID As Integer, ByVal aWriteData As Byte(), ByVal bFirstWrite As Boolean) As Integer
      Return Write(IControlBox.EnumParameterType.PARAMETER_RUNTIME, iParameterID, aWriteData, bFirstWrite)
    End Function
    ''' <summary>
    ''' Same load-then-select order as Read, with the same -30 and -10 codes. Values are only set
    ''' through SetFieldEx; storing them is a separate StoreParametersToLL call, which
    ''' SingleParameterCommit makes.
    ''' </summary>
    Public Overrides Function Write(ByVal EParameterType As IControlBox.EnumParameterType, ByVal iParameterID As Integer, ByVal aWriteData As Byte(), ByVal bFirstWrite As Boolean) As Integer
      Dim oRetVal As LOGIClinkAPINet.ll_status_t = 0

      'Parameter vom Gerät laden
      If bFirstWrite Then
        oRetVal = LOGIClinkDevice.LoadParametersFromLL()

        If oRetVal <> LOGIClinkAPINet.ll_status_t.LL_OK Then
          Return -30
        End If
      End If

      Select Case EParameterType
        Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
          oRetVal = LOGIClinkDevice.SetFieldEx(True, CUInt(iParameterID), LOGIClinkAPINet.ll_parameter_access_level_t.LL_ACCESS_FACTORY_OR_PRODUCTION, aWriteData)
        Case IControlBox.EnumParameterType.PARAMETER_SYSTEM
          oRetVal = LOGIClinkDevice.SetFieldEx(True, CUInt(iParameterID), LOGIClinkAPINet.ll_parameter_access_level_t.LL_ACCESS_SYSTEM, aWriteData)
        Case IControlBox.EnumParameterType.PARAMETER_RUNTIME
          oRetVal = LOGIClinkDevice.SetFieldEx(True, CUInt(iParameterID), LOGIClinkAPINet.ll_parameter_access_level_t.LL_ACCESS_RUNTIME, aWriteData)
        Case Else
          Return -10
      End Select

      Write = IIf(oRetVal = LOGIClinkAPINet.ll_status_t.LL_OK, 0, -1)
    End Function

    ''' <summary>
    ''' First, at least one known layer bit must be set, or -1 is returned. The Select then needs an
    ''' exact match, so a combination such as FACTORY Or RUNTIME passes the first check but returns
    ''' -10.
    ''' </summary>
    Public Overrides Function SingleParameterCommit(ByVal EParameterType As IControlBox.EnumParameterType) As Integer
      Dim oRetVal As LOGIClinkAPINet.ll_status_t = 0
      Dim oLlParameterAccessLevelT As LOGIClinkAPINet.ll_parameter_access_level_t = LOGIClinkAPINet.ll_parameter_access_level_t.LL_ACCESS_RUNTIME
      If Not ((EParameterType And IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) = IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION) And
         Not ((EParameterType And IControlBox.EnumParameterType.PARAMETER_SYSTEM) = IControlBox.EnumParameterType.PARAMETER_SYSTEM) And
         Not ((EParameterType And IControlBox.EnumParameterType.PARAMETER_RUNTIME) = IControlBox.EnumParameterType.PARAMETER_RUNTIME) Then
        'No parameter set --> Error
        Return -1
      End If

      Select Case EParameterType
        Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
          ' Numeric access levels: 2 for factory, 1 for system and 0 for runtime, passed to
          ' StoreParametersToLL.
          oLlParameterAccessLevelT = 2
        Case IControlBox.EnumParameterType.PARAMETER_SYSTEM
          oLlParameterAccessLevelT = 1
        Case IControlBox.EnumParameterType.PARAMETER_RUNTIME
          oLlParameterAccessLevelT = 0
        Case Else
          Return -10
      End Select

      oRetVal = LOGIClinkDevice.StoreParametersToLL(oLlParameterAccessLevelT)
      Return IIf(oRetVal = LOGIClinkAPINet.ll_status_t.LL_OK, 0, -1)
    End Function

    ''' <summary>
    ''' Uses the same layer-to-level mapping as SingleParameterCommit. It sets the user ID field and
    ''' the date field, then stores the layer, returning -10, -20 or -100 depending on which step
    ''' failed.
    ''' </summary>
    Private Function WriteParameterizationInfo(ByVal EParameterType As IControlBox.EnumParameterType) As Integer
      Dim oLlParameterAccessLevelT As LOGIClinkAPINet.ll_parameter_access_level_t = LOGIClinkAPINet.ll_parameter_access_level_t.LL_ACCESS_RUNTIME

      'Change the parametrization time and user based on the set layer
      Select Case EParameterType
        Case IControlBox.EnumParameterType.PARAMETER_FACTORY_OR_PRODUCTION
          oLlParameterAccessLevelT = 2
        Case IControlBox.EnumParameterType.PARAMETER_SYSTEM
          oLlParameterAccessLevelT = 1
        Case IControlBox.EnumParameterType.PARAMETER_RUNTIME
          oLlParameterAccessLevelT = 0
        Case Else
          Return -10
      End Select

      'prepare data for setting
      Dim UserID As String = Environment.MachineName
      ' The machine name is cut to 20 characters and the user name to 15, so the joined text is at
      ' most 36 characters. Example: machine "PC7" and user "op" give "PC7 op".
      Dim sUsername As String = Environment.UserName
      If sUsername.Length > 15 Then sUsername = sUsername.Substring(0, 15)
      If UserID.Length > 20 Then UserID = UserID.Substring(0, 20)

      'The In parameter needs to be in ascii format in order to show it as text
      Dim strUserID As Byte() = System.Text.Encoding.ASCII.GetBytes(UserID + " " + sUsername)
      ' ASCII encoding turns any non-ASCII character into '?'; the fixed format always gives 16
      ' characters.
      Dim strtime As Byte() = System.Text.Encoding.ASCII.GetBytes(DateTime.Now.ToString("dd.MM.yyyy HH:mm"))

      'Set user ID to LOGIClink
      If LOGIClinkDevice.SetField(LOGIClinkAPINet.ControllerLoader_Data_Definitions.USER_ID, oLlParameterAccessLevelT, strUserID) <> LOGIClinkAPINet.ll_status_t.LL_OK Then
        Return -10
      ElseIf LOGIClinkDevice.SetField(LOGIClinkAPINet.ControllerLoader_Data_Definitions.DATE, oLlParameterAccessLevelT, strtime) <> LOGIClinkAPINet.ll_status_t.LL_OK Then
        Return -20
      ElseIf LOGIClinkDevice.StoreParametersToLL(oLlParameterAccessLevelT) <> LOGIClinkAPINet.ll_status_t.LL_OK Then
        Return -100
      Else
        Return 0
      End If
    End Function

#End Region

#Region "Funktionen der niederen Layer"
    ''' <summary>
    ''' Enumeration für den Typ des Parameterzugriffs in Reflection auf die Parameterzugriffslayer-Enums.
    ''' Ermöglicht es, eine ProzedurFunktion shared zu machen und auf die Layer-Enums nicht als String zugreifen zu müssen.
    ''' </summary>
    ''' <remarks></remarks>
    <Flags()> Enum EnumParameterLayer
      ''' <summary>
      ''' UNKNOWN and NONE share the value 0, so they are aliases. The other values are single bits
      ''' and can be combined.
      ''' </summary>
      UNKNOWN = 0
      NONE = 0
      PRODUCTION_PARAMETER = 2
      SYSTEM_PARAMETER = 8
      RUNTIME_PARAMETER = 16
    End Enum

    'IDs for the production data definition
    Enum EnumParameterID
      '4 Byte Level parameters
      UserID = LOGIClinkAPINet.ControllerLoader_Data_Definitions.USER_ID
      ''' <summary>
      ''' The values come straight from the API's field definitions, so ReadID can pass them to
      ''' GetFieldEx unchanged.
      ''' </summary>
      DateID = LOGIClinkAPINet.ControllerLoader_Data_Definitions.[DATE]
    End Enum

    '      LOGIClink_Core = interface to LL core and to devices that supports a LOGIClink interface (f.ex. the LOGIC diagnosis tool)
    '      BLE_Module = interface to BLE module and to devices basing on a BLE connection.
    Enum EnumInterface
      ''' <summary>
      ''' Numbered 0 to 3 in declaration order; GetFWFileInfo fills this type from the file's
      ''' target-device field.
      ''' </summary>
      LOGIClink_Core = 0
      BLE_Module
      BLE_FWSD
      WIFI_Module
    End Enum

#End Region 'Funktionen der niederen Layer

#Region "Applikation"
    ''' <summary>
    ''' Set once by the constructor and read through the LOGIClinkPortWrapper cast.
    ''' </summary>
    Friend oSerial As IPortWrapper
    Private flashingBackgroundThread As Thread
    ''' <summary>
    ''' Set by FlashFirmware's Finally block and polled by FlashFirmwareThreading to end its wait
    ''' loop.
    ''' </summary>
    Private bFlashingFinished As Boolean = False
    ''' <summary>
    ''' The flag is set inside FlashFirmware's Finally block, before its result reaches iReturn. The
    ''' Join after the loop is what makes sure the lambda has assigned iReturn before it is
    ''' returned.
    ''' </summary>
    Public Function FlashFirmwareThreading(ByVal sFilePath As String) As Integer
      Dim iReturn As Integer
      'FlashFirmware as background task...
      flashingBackgroundThread = New Thread(Sub()
                                              iReturn = FlashFirmware(sFilePath)
                                            End Sub)
      flashingBackgroundThread.IsBackground = True
      bFlashingFinished = False
      flashingBackgroundThread.Start()

      'Wait for flashingBackgroundThread to finish
      While Not bFlashingFinished
        ' DoEvents processes pending window messages while the firmware update runs; the 150 ms
        ' sleep sets the polling interval.
        System.Windows.Forms.Application.DoEvents()
        System.Threading.Thread.Sleep(150)
      End While

      flashingBackgroundThread.Join()
      Return iReturn
    End Function
    ''' <summary>
    ''' The progress handler is attached before the update and removed in Finally, whatever the
    ''' outcome. An exception from the API still passes through Finally, so the flag is set and the
    ''' waiting loop ends.
    ''' </summary>
    Public Function FlashFirmware(ByVal sFilePath As String) As Integer
      Dim oResult As LOGIClinkAPINet.ll_status_t = 0
      Try

        'Enable flashmessages
        LOGIClinkDevice.setOnFwUpdateProgressCallback()
        AddHandler LOGIClinkDevice.FwUpdateProgressCbEvent, AddressOf LL_FwUpdateProgressCallback
        oResult = LOGIClinkDevice.UpdateFirmware(sFilePath)
      Finally
        bFlashingFinished = True
        RemoveHandler LOGIClinkDevice.FwUpdateProgressCbEvent, AddressOf LL_FwUpdateProgressCallback
      End Try
      'Ignore NoResponse error
      If oResult = LOGIClinkAPINet.ll_status_t.LL_ERR_UPDATE_NO_RESPONSE_FROM_DEVICE AndAlso My.Settings.IGNORE_LL_FLASH_NORESPONSE_ERROR Then
        Return 0
      Else
        Return IIf(oResult = LOGIClinkAPINet.ll_status_t.LL_OK, 0, -1)
      End If
    End Function
    ''' <summary>
    ''' Progress events are received and ignored. Because the method is Shared, RemoveHandler with
    ''' the same AddressOf matches the delegate that was added.
    ''' </summary>
    Public Shared Sub LL_FwUpdateProgressCallback(ByVal sender As Object, ByVal e As LOGIClinkAPINet.fwUpdateProgress)
    End Sub

#End Region 'Applikation

#Region "IBootloader Implementation"
    ''' <summary>
    '''     Enters the bootloader mode for the connected device.
    ''' </summary>
    '''
    ''' <returns>
    '''     Always 0
    ''' </returns>
    Public Overrides Function EnterBootloader() As Integer
      ' No device command is sent; the API's UpdateFirmware handles the update, so there is no
      ' separate bootloader mode to enter.
      Return 0
    End Function

    ''' <summary>
    ''' No address offset is applied for this device.
    ''' </summary>
    Public ReadOnly Property AddressOffset As Byte Implements IBootloader.AddressOffset
      Get
        Return 0
      End Get
    End Property

    Private _MaxDataSize As Integer
    ''' <summary>
    ''' Plain storage; the constructor sets it to 255.
    ''' </summary>
    Public Property MaxDataSize As Integer Implements IBootloader.MaxDataSize
      Get
        Return _MaxDataSize
      End Get
      Set(ByVal value As Integer)
        _MaxDataSize = value
      End Set
    End Property

    Private _BootloaderVersionInfo As IBootloader.StructBootloaderInfo
    ''' <summary>
    ''' The constructor fills it with a new structure, and the single-Version GetVersion overload
    ''' refreshes it.
    ''' </summary>
    Public Property BootloaderVersionInfo As IBootloader.StructBootloaderInfo Implements IBootloader.BootloaderVersionInfo
      Get
        BootloaderVersionInfo = _BootloaderVersionInfo
      End Get
      Set(ByVal value As IBootloader.StructBootloaderInfo)
        _BootloaderVersionInfo = value
      End Set
    End Property

    ''' <summary>
    ''' Backing field for InfoUpdateDelegate; it stays Nothing until a caller assigns a delegate.
    ''' </summary>
    Private oBootloaderInfoUpdateDelegate As IBootloader.delegateFlashToolInfoUpdate
    ''' <summary>
    '''     Functions to set or get the InfoUpdateDelegate, 
    ''' </summary>
    Public Property InfoUpdateDelegate As IBootloader.delegateFlashToolInfoUpdate Implements IBootloader.InfoUpdateDelegate
      Get
        Return oBootloaderInfoUpdateDelegate
      End Get
      Set(delegateReference As IBootloader.delegateFlashToolInfoUpdate)
        oBootloaderInfoUpdateDelegate = delegateReference
      End Set
    End Property

    ''' <summary>
    ''' When no delegate is set, the message is dropped silently.
    ''' </summary>
    Protected Sub DoInvokeInfoUpdate(strInfo As String)
      If InfoUpdateDelegate IsNot Nothing Then
        InfoUpdateDelegate.Invoke(strInfo)
      End If
    End Sub

    ''' <summary>
    ''' Uses the same cast as the other members, so it throws InvalidCastException when the stored
    ''' wrapper is another type.
    ''' </summary>
    Public ReadOnly Property Port As IPortWrapper
      Get
        Return LOGIClinkPortWrapper
      End Get
    End Property

    ''' <summary>
    ''' Maps the IBootloader connect onto the ControlBox Connect, with the same return codes.
    ''' </summary>
    Function BootloaderConnect() As Integer Implements IBootloader.Connect
      Return Connect()
    End Function

    ''' <summary>
    ''' Maps the IBootloader disconnect onto Disconnect, which always returns 0.
    ''' </summary>
    Function BootloaderDisconnect() As Integer Implements IBootloader.Disconnect
      Return Disconnect()
    End Function

    ''' <summary>
    ''' The timeout is ignored; the info is built locally.
    ''' </summary>
    Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo, ByVal iTimeout As Integer) As Integer Implements IBootloader.GetBootloaderInfo
      Return GetBootloaderInfo(oBootloaderInfo)
    End Function

    ''' <summary>
    ''' Builds fresh info with no device traffic beyond the wrapper's version query; the result is
    ''' always 0.
    ''' </summary>
    Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As Integer
      oBootloaderInfo = New IBootloader.StructBootloaderInfo(True)
      oBootloaderInfo.MultiDeviceSupport = False
      oBootloaderInfo.SWVersion = LOGIClinkPortWrapper.GetLOGIClinkVersion
      oBootloaderInfo.BootloaderType = EnumBootloader.LOGIClinkAPI
      Return 0
    End Function

    ''' <summary>
    ''' Same value as SupportedBootloaderStatic.
    ''' </summary>
    Function GetDeviceType() As EnumBootloaderClass Implements IBootloader.GetDeviceType
      Return EnumBootloaderClass.LOGICLINK_API_FLASHER
    End Function


    ''' <summary>
    ''' The Version returned through the dummy argument is discarded; only the info structure
    ''' reaches the caller.
    ''' </summary>
    Private Overloads Function GetVersion(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As Boolean Implements IBootloader.GetVersion
      'Erstellen einer dummy Variable um die aufzurufende funktion zu parametrisieren, diese wird nicht verwendet
      Return GetVersion(New Version, oBootloaderInfo)
    End Function

    ''' <summary>
    ''' VB copies a property passed ByRef back after the call, so this updates BootloaderVersionInfo
    ''' as well as the caller's Version.
    ''' </summary>
    Private Overloads Function GetVersion(ByRef oBootloaderVersion As Version) As Boolean Implements IBootloader.GetVersion
      'Bootloader-Infos werden in BootloaderVersionInfo übernommen
      Return GetVersion(oBootloaderVersion, BootloaderVersionInfo)
    End Function

    ''' <summary>
    ''' The version is reset to 0.0 first, so a failed info read leaves a zero version. Because
    ''' GetBootloaderInfo returns 0, the method returns True with the wrapper's LOGIClink version.
    ''' </summary>
    Public Overloads Function GetVersion(ByRef oBootloaderVersion As Version, ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As Boolean
      'Version auf 0 zurücksetzen zur Fehlervermeidung
      oBootloaderVersion = New Version

      If GetBootloaderInfo(oBootloaderInfo) < 0 Then
        Return False
      End If

      oBootloaderVersion = oBootloaderInfo.SWVersion
      Return True
    End Function

    ''' <summary>
    ''' Nothing to restore; it only reports success.
    ''' </summary>
    Function RestoreTimeout() As Boolean Implements IBootloader.RestoreTimeout
      Return True
    End Function

    ''' <summary>
    '''     Sets the timeouts for the Get- & SetParameterRequests.
    ''' </summary>
    '''
    ''' <param name="intTimeout">
    '''     Timeout to use.
    ''' </param>
    '''
    Function SetTimeout(intTimeout As Integer) As Boolean Implements IBootloader.SetTimeout
      ' The timeout value is not applied; the method only reports success.
      Return True
    End Function

    ''' <summary>
    ''' Plain backing store for the IBootloader retry count.
    ''' </summary>
    Private _BootloaderTransferRetriesData As Integer
    Public Property TransferRetriesData As Integer Implements IBootloader.TransferRetriesData
      Get
        TransferRetriesData = _BootloaderTransferRetriesData
      End Get
      Set(value As Integer)
        _BootloaderTransferRetriesData = value
      End Set
    End Property

    ''' <summary>
    ''' Plain backing store for the raw-packet retry count.
    ''' </summary>
    Private _BootloaderTransferRetriesRawPacket As Integer
    Public Property TransferRetriesRawPacket As Integer Implements IBootloader.TransferRetriesRawPacket
      Get
        TransferRetriesRawPacket = _BootloaderTransferRetriesRawPacket
      End Get
      Set(value As Integer)
        _BootloaderTransferRetriesRawPacket = value
      End Set
    End Property

    ''' <summary>
    ''' Plain backing store for ReadTimeout; SetTimeout does not change it.
    ''' </summary>
    Private _BootloaderReadTimeout As Integer
    Public Property ReadTimeout As Integer Implements IBootloader.ReadTimeout
      Get
        ReadTimeout = _BootloaderReadTimeout
      End Get
      Set(value As Integer)
        _BootloaderReadTimeout = value
      End Set
    End Property

    ''' <summary>
    ''' Plain backing store for WriteTimeout; SetTimeout does not change it.
    ''' </summary>
    Private _BootloaderWriteTimeout As Integer
    Public Property WriteTimeout As Integer Implements IBootloader.WriteTimeout
      Get
        WriteTimeout = _BootloaderWriteTimeout
      End Get
      Set(value As Integer)
        _BootloaderWriteTimeout = value
      End Set
    End Property

#End Region ' IBootloader Implementation 

  End Class 'LogicLink

End Namespace 'Communication
