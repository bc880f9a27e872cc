Imports System.IO.Ports
Imports System.Text
Imports System.Threading
Imports System.Windows
Imports System.Windows.Forms
Imports System.Management
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Imports Lipowsky.Logic.Communication
Imports Lipowsky.Logic.Communication.Extensions
Imports Lipowsky.Library.LIN

Namespace GarroVik.Communication

Partial Public Class ControlBox

#Region "Class Attributes, ENUM Structures"

  ''' <summary>
  ''' Values kept by the parameterless constructor: type None, class None, name "None".
  ''' </summary>
  Private oCBType As EnumDevice = EnumDevice.None
  Private oDeviceClass As EnumDeviceClass = EnumDeviceClass.None
  Private strCBName As String = "None"
  Private bRaiseDoEvents As Boolean = False
  ''' <summary>
  ''' Defaults for ReconnectAfterFlashing, in milliseconds. Min is the wait before the first connect
  ''' attempt; Max is the total budget from the start of the call.
  ''' </summary>
  Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN As Integer = 2000
  Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX As Integer = 6000
  ''' <summary>
  ''' Sleep step of WaitMS; it also bounds how far WaitMS can overshoot the requested time.
  ''' </summary>
  Private Const WAIT_THREAD_SLEEP_TIME As Integer = 10

#End Region

#Region "PROTECTED CLASS FIELDS"

  Protected oControlboxVersionInfo As New IControlBox.StructVersionInfo(True)

  Protected dicSupportedCBNameEnum As New Dictionary(Of String, EnumDevice)
  Protected dicSupportedCBType2ProdInfo As New Dictionary(Of EnumDevice, IControlBox.SProduct)
  ''' <summary>
  ''' These start empty. Until they are filled, the lookups below fall back to None, NotDefined or
  ''' "Unknown".
  ''' </summary>
  Protected dicSupportedCBVariantName As New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))

  ''' <summary>
  ''' Shared by every instance of every derived class. Stays Nothing until ConnectEncr is first
  ''' assigned; after that it is never Nothing, since the setter stores an empty array for Nothing.
  ''' </summary>
  <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
  Protected Shared oConnectEncr As Byte() = Nothing

#End Region

#Region "PUBLIC INITILASITZER"

  ' Purpose: Instantiate the ControllBoxClass without device information
  Public Sub New()
    ControlboxVersionInfo = New IControlBox.StructVersionInfo(True)
  End Sub

  ' Purpose: Instantiate the ControllBoxClass
  ' Inputs: Device class, device type and device name
  Protected Sub New(ByVal oDeviceClass As EnumDeviceClass, ByVal oCBType As EnumDevice, ByVal sCBName As String)
    MyBase.New()
    ControlboxVersionInfo = New IControlBox.StructVersionInfo(True)
    Me.oDeviceClass = oDeviceClass
    Me.oCBType = oCBType
    strCBName = sCBName
  End Sub

  ''' <summary>
  ''' Returns the supported product information of a device
  ''' </summary>
  Public Shared Function GetSupportedProduct(device As EnumDevice) As IControlBox.SProduct
    ' These two dictionaries only receive the ByRef outputs of the merge, which are then
    ' discarded.
    Dim dicSupportedCBNameEnum As New Dictionary(Of String, EnumDevice)
    Dim dicSupportedCBVariantName As New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
    Dim dicSupportedCBType2ProdInfo As Dictionary(Of EnumDevice, IControlBox.SProduct) = New Dictionary(Of EnumDevice, IControlBox.SProduct)

    ' Rebuilds the whole merged table on every call, repeating the work of all three sources each
    ' time.
    dicSupportedCBType2ProdInfo = GetSupportedProducts(dicSupportedCBNameEnum, dicSupportedCBVariantName)

    ' An unsupported device yields an UNKNOWN product instead of Nothing, unlike GetProductInfo.
    If dicSupportedCBType2ProdInfo IsNot Nothing AndAlso dicSupportedCBType2ProdInfo.ContainsKey(device) Then
      Return dicSupportedCBType2ProdInfo(device)

    Else
      Return New IControlBox.SProduct(enInternalProductType.UNKNOWN, New List(Of enInternalProductVariant), EnumFWPlatformType.UNKNOWN, EnumProductLine.UNKNOWN)
    End If

  End Function


  ''' <summary>
  ''' Returns a collection with supported product information
  ''' </summary>
  Public Shared Function GetSupportedProducts() As Dictionary(Of EnumDevice, IControlBox.SProduct)
    Dim dicSupportedCBNameEnum As New Dictionary(Of String, EnumDevice)
    Dim dicSupportedCBVariantName As New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))

    Return GetSupportedProducts(dicSupportedCBNameEnum, dicSupportedCBVariantName)
  End Function

  ''' <summary>
  ''' Merges the tables of three sources. ControlBoxXCP is taken whole; UnknownLogicXControlbox and
  ''' then UnknownCBXXControlbox only add keys that are still missing, so on a duplicate key the
  ''' earlier source wins. Both ByRef arguments are replaced, not appended to.
  ''' </summary>
  Public Shared Function GetSupportedProducts(ByRef dicSupportedCBNameEnum As Dictionary(Of String, EnumDevice), ByRef dicSupportedCBVariantName As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))) As Dictionary(Of EnumDevice, IControlBox.SProduct)
    Dim dicSupportedCBType2ProdInfo As New Dictionary(Of EnumDevice, IControlBox.SProduct)
    dicSupportedCBNameEnum = New Dictionary(Of String, EnumDevice)
    dicSupportedCBVariantName = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
    Dim dicSupportedCBXXNameEnum As New Dictionary(Of String, EnumDevice)
    Dim dicSupportedCBXXVariantName As New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
    Dim dicSupportedCBXXType2ProdInfo As Dictionary(Of EnumDevice, IControlBox.SProduct)

    dicSupportedCBXXType2ProdInfo = ControlBoxXCP.GetSupportedProducts(dicSupportedCBXXNameEnum, dicSupportedCBXXVariantName)
    ' From here on the output dictionaries are the same objects ControlBoxXCP handed back; the
    ' loops below add to them.
    dicSupportedCBNameEnum = dicSupportedCBXXNameEnum
    dicSupportedCBVariantName = dicSupportedCBXXVariantName
    dicSupportedCBType2ProdInfo = dicSupportedCBXXType2ProdInfo
    ' Fresh dictionaries so the next source cannot write into the ones already merged.
    dicSupportedCBXXNameEnum = New Dictionary(Of String, EnumDevice)
    dicSupportedCBXXVariantName = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))

    dicSupportedCBXXType2ProdInfo = UnknownLogicXControlbox.GetSupportedProducts(dicSupportedCBXXNameEnum, dicSupportedCBXXVariantName)

    ' Existing keys are skipped because Add throws ArgumentException on a duplicate key.
    For Each key In dicSupportedCBXXNameEnum
      If Not dicSupportedCBNameEnum.ContainsKey(key.Key) Then
        dicSupportedCBNameEnum.Add(key.Key, key.Value)
      End If
    Next key

    For Each key In dicSupportedCBXXVariantName
      If Not dicSupportedCBVariantName.ContainsKey(key.Key) Then
        dicSupportedCBVariantName.Add(key.Key, key.Value)
      End If
    Next key

    For Each key In dicSupportedCBXXType2ProdInfo
      If Not dicSupportedCBType2ProdInfo.ContainsKey(key.Key) Then
        dicSupportedCBType2ProdInfo.Add(key.Key, key.Value)
      End If
    Next key

    dicSupportedCBXXNameEnum = New Dictionary(Of String, EnumDevice)
    dicSupportedCBXXVariantName = New Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
    dicSupportedCBXXType2ProdInfo = UnknownCBXXControlbox.GetSupportedProducts(dicSupportedCBXXNameEnum, dicSupportedCBXXVariantName)

    For Each key In dicSupportedCBXXNameEnum
      If Not dicSupportedCBNameEnum.ContainsKey(key.Key) Then
        dicSupportedCBNameEnum.Add(key.Key, key.Value)
      End If
    Next key

    For Each key In dicSupportedCBXXVariantName
      If Not dicSupportedCBVariantName.ContainsKey(key.Key) Then
        dicSupportedCBVariantName.Add(key.Key, key.Value)
      End If
    Next key

    For Each key In dicSupportedCBXXType2ProdInfo
      If Not dicSupportedCBType2ProdInfo.ContainsKey(key.Key) Then
        dicSupportedCBType2ProdInfo.Add(key.Key, key.Value)
      End If
    Next key

    Return dicSupportedCBType2ProdInfo
  End Function

  ''' <summary>
  ''' Fixed mapping from device type to communication class. Any type not listed, including plain
  ''' Unknown, yields None.
  ''' </summary>
  Public Shared Function GetDeviceTypeClassEnum(oDeviceType As EnumDevice) As EnumDeviceClass
    Dim oDeviceClass As EnumDeviceClass = EnumDeviceClass.None

    Select Case oDeviceType
      ' case for unknown controlbox
      Case EnumDevice.UnknownXCP
        oDeviceClass = EnumDeviceClass.XCPDevices

      Case EnumDevice.UnknownXCPOnCAN
        oDeviceClass = EnumDeviceClass.XCPOnCANDevices

      Case EnumDevice.UnknownXCPOnLIN
        oDeviceClass = EnumDeviceClass.XCPOnLINDevices

      Case EnumDevice.UnknownHandsetDevice
        oDeviceClass = EnumDeviceClass.DORTERIOHandsetDevices

      Case EnumDevice.UnknownTestDevice
        oDeviceClass = EnumDeviceClass.TestDevices

      Case EnumDevice.BasicS, EnumDevice.CBCRenlatix, EnumDevice.CBCLAZBOY, EnumDevice.FLEXBasic, EnumDevice.FLEXComfort, EnumDevice.COMPACT_2, EnumDevice.COMPACT_3, EnumDevice.CBCKB, EnumDevice.SMART_2, EnumDevice.SMART_2_KB, EnumDevice.LIBERTY, EnumDevice.SIMPLICITYframe, EnumDevice.SMARTneo, EnumDevice.SMARTneoPro, EnumDevice.SMARTneoKB, EnumDevice.SMARTneoKBPro, EnumDevice.SMARTneoProV2, EnumDevice.SMARTneoKBV2, EnumDevice.SMARTneoKBProV2, EnumDevice.SMARTneoSga, EnumDevice.SMARTneoSgaV2, EnumDevice.SMARTneo3G
        oDeviceClass = EnumDeviceClass.XCPDevices

      Case EnumDevice.LOGICdrive, EnumDevice.LOGICdrive_KB
        oDeviceClass = EnumDeviceClass.XCPOnCANDevices

      Case EnumDevice.Dynamic_Motion, EnumDevice.DMDinline
        oDeviceClass = EnumDeviceClass.XCPOnLINDevices

      Case EnumDevice.HSTOUCH, EnumDevice.HSCLAZ, EnumDevice.HSCOV
        oDeviceClass = EnumDeviceClass.DORTERIOHandsetDevices

      Case EnumDevice.LOGICpower
        oDeviceClass = EnumDeviceClass.PowerSupply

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


  <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
  Public Shared WriteOnly Property ConnectEncr As Byte()
    Set(value As Byte())
      ' Nothing is stored as an empty array, so readers of oConnectEncr need no null check after
      ' the first assignment.
      If value Is Nothing Then
        oConnectEncr = {}
      Else
        oConnectEncr = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' ReconnectAfterFlashing reads both timeouts through these overridable properties, so a derived
  ''' class changes its flash timing here.
  ''' </summary>
  Public Overridable ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMin As Integer Implements IControlBox.ReconnectAfterFirmwareFlashTimeoutMin
    Get
      Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN
    End Get
  End Property

  Public Overridable ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMax As Integer Implements IControlBox.ReconnectAfterFirmwareFlashTimeoutMax
    Get
      Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX
    End Get
  End Property

  Public Property ControlboxVersionInfo As IControlBox.StructVersionInfo Implements IControlBox.ControlboxVersionInfo
    Get
      Return oControlboxVersionInfo
    End Get
    Set(ByVal value As IControlBox.StructVersionInfo)
      oControlboxVersionInfo = value
    End Set
  End Property

  Public Overridable ReadOnly Property MulticastActive As Boolean
    Get
      Return False
    End Get
  End Property

  Public ReadOnly Property DeviceType As EnumDevice Implements IControlBox.DeviceType
    Get
      Return GetDeviceTypeEnum()
    End Get
  End Property

  Public ReadOnly Property DeviceClassType As EnumDeviceClass Implements IControlBox.DeviceClassType
    Get
      Return GetDeviceClassEnum()
    End Get
  End Property

  ''' <summary>
  ''' Only the three XCP classes map to a firmware family; every other class, including None, gives
  ''' Unknown.
  ''' </summary>
  Public Overridable ReadOnly Property FWPlatformType As enFirmwareFamily
    Get
      Select Case DeviceClassType
        Case EnumDeviceClass.XCPDevices
          Return enFirmwareFamily.BasicSFamily
        Case EnumDeviceClass.XCPOnCANDevices
          Return enFirmwareFamily.LOGICdriveFamily
        Case EnumDeviceClass.XCPOnLINDevices
          Return enFirmwareFamily.LOGICdrive2_0Family
        Case Else
          Return enFirmwareFamily.Unknown
      End Select
    End Get
  End Property

  ' Display of the device to the customers within the GUI
  Public ReadOnly Property DeviceDisplayName As String
    Get
      ' Falls back to the raw device name when DisplayName is Nothing.
      If Not Me.DisplayName Is Nothing Then
        Return Me.DisplayName
      Else
        Return ControlboxVersionInfo.DeviceName
      End If
    End Get
  End Property

  Private ReadOnly Property DisplayName As String
    Get
      ' DeviceType is the type fixed by the constructor, not one derived again from the version
      ' info.
      Select Case Me.DeviceType
        Case EnumDevice.SMARTneo, EnumDevice.SMARTneoPro, EnumDevice.SMARTneoV2, EnumDevice.SMARTneoProV2
          Return ControlboxVersionInfo.DisplayName
        Case EnumDevice.Unknown
          Return ControlboxVersionInfo.DeviceName
        Case EnumDevice.UnknownXCP, EnumDevice.UnknownLogicX, EnumDevice.UnknownCBXX, EnumDevice.UnknownTestDevice, EnumDevice.UnknownXCPOnCAN, EnumDevice.UnknownXCPOnLIN
          ' The compare is case-insensitive: a DeviceName of "unknown" is returned as it is, while
          ' "ABC" becomes "Unknown (ABC)". DeviceName must not be Nothing here, because ToUpper is
          ' called on it.
          Return IIf(ControlboxVersionInfo.DeviceName.ToUpper.CompareTo("Unknown".ToUpper) = 0, ControlboxVersionInfo.DeviceName, "Unknown (" & ControlboxVersionInfo.DeviceName & ")")
        Case Else
          Return ControlboxVersionInfo.DisplayName
      End Select
    End Get
  End Property


  ''' <summary>
  ''' Covers every Unknown type, including UnknownHandsetDevice, which DisplayName does not treat as
  ''' unknown.
  ''' </summary>
  Public ReadOnly Property IsAnUnknownControlboxType As Boolean
    Get
      Dim bAnUnknownControlboxType As Boolean = False

      Select Case Me.DeviceType
        Case EnumDevice.Unknown, EnumDevice.UnknownXCP, EnumDevice.UnknownLogicX, EnumDevice.UnknownCBXX, EnumDevice.UnknownTestDevice, EnumDevice.UnknownXCPOnCAN, EnumDevice.UnknownXCPOnLIN, EnumDevice.UnknownHandsetDevice
          bAnUnknownControlboxType = True
      End Select

      Return bAnUnknownControlboxType
    End Get
  End Property

  <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
  Public Property CustomStationID As String
    Get
      Return Me.oControlboxVersionInfo.CustomStationID
    End Get
    Set(value As String)
      Me.oControlboxVersionInfo.CustomStationID = value
    End Set
  End Property

  <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
  Public Property Branding As Integer
    Get
      Return Me.oControlboxVersionInfo.Branding
    End Get
    Set(value As Integer)
      Me.oControlboxVersionInfo.Branding = value
    End Set
  End Property

  Public Property RaiseDoEvents As Boolean
    Get
      Return bRaiseDoEvents
    End Get
    Set(value As Boolean)
      bRaiseDoEvents = value
    End Set
  End Property

  ''' <summary>
  ''' False only for a multicast device that sits in a MulticastCBContainerBase; every other device
  ''' may retry.
  ''' </summary>
  Protected ReadOnly Property RetriesOnFailSupported As Boolean
    Get
      ' AndAlso keeps the order safe: the casts to IMulticastCBDevice run only after
      ' IsAssignableFrom has confirmed them, and TypeOf is False for a Nothing container.
      If GetType(IMulticastCBDevice).IsAssignableFrom(Me.GetType) AndAlso
        CType(Me, IMulticastCBDevice).Container IsNot Nothing AndAlso
        TypeOf CType(Me, IMulticastCBDevice).Container Is MulticastCBContainerBase Then
        Return False
      Else
        Return True
      End If
    End Get
  End Property

#End Region

#Region "Connecting and Disconnection"
  ''' <summary>
  ''' The serial interface to use has to be initialized first (class name specific)
  ''' </summary>
  Public Overridable Function InitSerialInterface() As SCommunicationError Implements IControlBox.InitSerialInterface, IDevice.InitSerialInterface
    ' In the base class InitSerialInterface and Disconnect report success, but Connect reports not
    ' supported, so a plain ControlBox never connects.
    Return New SCommunicationError(ECommunicationError.SUCCESS)
  End Function

  ''' <summary>
  ''' Public connection function to establish a communication channel to the controlbox.
  ''' </summary>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  ''' <remarks>The interface has to be initalized first (9600 bps)</remarks>
  Public Overridable Function Connect() As SCommunicationError Implements IControlBox.Connect, IDevice.Connect
    ' ReconnectAfterFlashing calls this repeatedly; with this default it runs until the max
    ' timeout and returns -1.
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Public disconnect function to close the communication channel to the controlbox.
  ''' </summary>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function Disconnect() As SCommunicationError Implements IControlBox.Disconnect, IDevice.Disconnect
    Return New SCommunicationError(ECommunicationError.SUCCESS)
  End Function

#End Region

#Region "Data transfer"

  ''' <summary>
  ''' Command is used to communicate to the controlbox. It sends aPacketToSend (iBytesToSend) to the controlbox
  ''' and receives into aPacketToReceive (iBytesToReceive)
  ''' </summary>
  ''' <param name="aPacketToSend">Byte array to send to controlbox</param>
  ''' <param name="iBytesToSend">Length to send of the byte array</param>
  ''' <param name="aPacketToReceive">Byte array with received data</param>
  ''' <param name="iBytesToReceive">Length to receive</param>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Friend Overridable Function Command(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As SCommunicationError Implements IControlBox.Command
    Command = New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Reads (Data) in BYTE from the device into the array aReadData, bytes count iBytesToRead from device address lAddress.
  ''' If error -> ErrorPacket provides more detailed information
  ''' </summary>
  ''' <param name="EDataLocation">Defines the location to read from</param>
  ''' <param name="aReadData">aReadData is on input a byte array with the reference to the output array</param>
  ''' <param name="lAddress">Memory address of the device to start reading from</param>
  ''' <param name="iBytesToRead">Length to read in bytes</param>
  ''' <param name="oErrorPacket">Doesn't need to be set if read is used as XCP command. Defines the packet type which should be used for the next received packet, in this case the error packet</param>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function Read(EDataLocation As IControlBox.EnumDataLocation, ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError Implements IControlBox.Read
    ' An omitted oErrorPacket arrives as a default SErrorPacket with PacketType UNKNOWN and
    ' Nothing arrays.
    Read = New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Reads (Data) in BYTE from the device into the array aReadData, bytes count iBytesToRead from device address lAddress.
  ''' If error -> ErrorPacket provides more detailed information
  ''' </summary>
  ''' <param name="EDataLocation">Defines the location to read from</param>
  ''' <param name="aReadData">aReadData is on input a byte array with the reference to the output array</param>
  ''' <param name="lAddress">Memory address of the device to start reading from</param>
  ''' <param name="iBytesToRead">Length to read in bytes</param>
  ''' <param name="iReadChunkSize">Length to read in bytes</param>
  ''' <param name="oErrorPacket">Doesn't need to be set if read is used as XCP command. Defines the packet type which should be used for the next received packet, in this case the error packet</param>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function Read(EDataLocation As IControlBox.EnumDataLocation, ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer, iReadChunkSize As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError Implements IControlBox.Read
    ' not all controlbox types have supported of chunking of read defined
    Return Read(EDataLocation, aReadData, lAddress, iBytesToRead, oErrorPacket)
  End Function

  ''' <summary>
  ''' Reads (Data) in BYTE from the device into the array aReadData, bytes count iBytesToRead from device with address type Enum lAddress.
  ''' </summary>
  ''' <param name="aReadData">aReadData is on input a byte array with the reference to the output array</param>
  ''' <param name="lAddress">Address defined as enum</param>
  ''' <param name="iBytesToRead">Length to read in bytes</param>
  ''' <param name="oErrorPacket">Doesn't need to be set if read is used as XCP command. Defines the packet type which should be used for the next received packet, in this case the error packet</param>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function ReadID(ByRef aReadData() As Byte, lAddress As [Enum], iBytesToRead As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError Implements IControlBox.ReadID
    ReadID = New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Reads (Data) in BYTE from the device into the array aReadData, bytes count iBytesToRead from device with address type Enum lAddress.
  ''' </summary>
  ''' <param name="aReadData">aReadData is on input a byte array with the reference to the output array</param>
  ''' <param name="lAddress">Address defined as enum</param>
  ''' <param name="iBytesToRead">Length to read in bytes</param>
  ''' <param name="iReadChunkSize">Length to read in bytes</param>
  ''' <param name="oErrorPacket">Doesn't need to be set if read is used as XCP command. Defines the packet type which should be used for the next received packet, in this case the error packet</param>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function ReadID(ByRef aReadData() As Byte, lAddress As [Enum], iBytesToRead As Integer, iReadChunkSize As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError Implements IControlBox.ReadID
    ' The chunk size is dropped here, as it is in the chunked Read overload; chunked reading needs
    ' an override of that overload.
    Return ReadID(aReadData, lAddress, iBytesToRead, oErrorPacket)
  End Function


  Public Overridable Function Read(ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer) As SCommunicationError Implements IControlBox.Read
    Read = New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' oVersion is ignored unless a derived class overrides this.
  ''' </summary>
  Public Overridable Function Read(ByRef oVersion As Version, ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer) As SCommunicationError Implements IControlBox.Read
    ' To define a version handling
    Return Read(aReadData, lAddress, iBytesToRead)
  End Function

  Public Overridable Function Read(EParameterType As IControlBox.EnumParameterType, iParameterID As Integer, ByRef aReadData() As Byte, iBytesToRead As Integer, bFirstRead As Boolean) As SCommunicationError Implements IControlBox.Read
    'PARAMETER_UNIT_VERSION device uid
    'PARAMETER_GLOBAL_VERSION global uid
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Begin Parameterdatabase download, after BeginParameterDownload, parameters can be written.
  ''' </summary>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function SingleBeginParameterDownload(EParameterType As IControlBox.EnumParameterType) As SCommunicationError Implements IControlBox.SingleBeginParameterDownload
    'Not in XCP
    SingleBeginParameterDownload = New SCommunicationError(ECommunicationError.SUCCESS)
  End Function

  ''' <summary>
  ''' Commit/store transfered parameters on deviceside into non-volatile memory.
  ''' IMPORTANT: ALWAYS CALL BeginParameterDownload() ONCE BEFORE FIRST PARAMETER WRTIE.
  ''' </summary>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function SingleParameterCommit(EParameterType As IControlBox.EnumParameterType) As SCommunicationError Implements IControlBox.SingleParameterCommit
    ' The commit error is passed as Nothing and whatever comes back is discarded.
    Return SingleParameterCommit(EParameterType, Nothing)
  End Function

  ''' <summary>
  ''' Commit/store transfered parameters on deviceside into non-volatile memory.
  ''' IMPORTANT: ALWAYS CALL BeginParameterDownload() ONCE BEFORE FIRST PARAMETER WRTIE.
  ''' </summary>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function SingleParameterCommit(EParameterType As IControlBox.EnumParameterType, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As SCommunicationError Implements IControlBox.SingleParameterCommit
    'Not in XCP
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function Write(EDataLocation As IControlBox.EnumDataLocation, aWriteData() As Byte, lAddress As Long, iBytesToWrite As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError Implements IControlBox.Write
    Write = New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function Write(aWriteData() As Byte, lAddress As Long, iBytesToWrite As Integer) As SCommunicationError Implements IControlBox.Write
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function Write(oVersion As Version, aWriteData() As Byte, lAddress As Long, iBytesToWrite As Integer) As SCommunicationError Implements IControlBox.Write
    Return Write(aWriteData, lAddress, iBytesToWrite)
  End Function

  Public Overridable Function Write(EParameterType As IControlBox.EnumParameterType, iParameterID As Integer, aWriteData() As Byte, bFirstRead As Boolean) As SCommunicationError Implements IControlBox.Write
    'PARAMETER_UNIT_VERSION device uid
    'PARAMETER_GLOBAL_VERSION global uid
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Returns true if device response to alive command, otherwise Falses
  ''' </summary>
  Public Overridable Function IsOnline() As Boolean Implements IControlBox.IsOnline
    ' IsOnline and SendBurst both reduce to IsAlive, which is False in the base class.
    Return Me.IsAlive
  End Function

  Public Overridable Function SendBurst() As Boolean Implements IControlBox.SendBurst
    Return Me.IsAlive
  End Function

  Public Overridable Function IsAlive() As Boolean Implements IControlBox.IsAlive, IDevice.IsAlive
    IsAlive = False
  End Function

  Public Overridable Function IsDongleConnected() As Boolean Implements IControlBox.IsDongleConnected
    Return False
  End Function

  ''' <summary>
  ''' Returns Firmware, software and Parameterdatabase version, branding ID, Type of the controlbox 
  ''' </summary>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError Implements IControlBox.GetVersion
    GetVersion = New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function IdentifyDrive() As SCommunicationError Implements IControlBox.IdentifyDrive
    'On none non-can controlboxes, no leds on sensor drives exists
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Returns checksum from address lAddress + length lBlockSize from controlbox
  ''' </summary>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function GetChecksum(ByRef EChecksumType As IControlBox.EnumChecksumType, ByRef lCalculatedChecksum As Long, lAddress As Long, lBlockSize As Long) As SCommunicationError Implements IControlBox.GetChecksum
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

#End Region

#Region "Standard XCP and CCP Commands"
  ''' <summary>
  ''' Begin Parameterdatabase download, after BeginParameterDownload, parameters can be written.
  ''' </summary>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function BeginParameterDownload() As SCommunicationError Implements IControlBox.BeginParameterDownload
    ' Start with the global parameterdatabase to ensure backward compatibility with older firmware, 
    ' where not all parameterdatabases where available
    Return BeginParameterDownload(IControlBox.EnumParameterType.PARAMETER_GLOBAL)
  End Function

    ''' <summary>
    ''' Begin Parameterdatabase download, after BeginParameterDownload, parameters can be written.
    ''' </summary>
    ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
    Public Overridable Function BeginParameterDownload(ParameterType As IControlBox.EnumParameterType) As SCommunicationError Implements IControlBox.BeginParameterDownload
        ' overwritten via virtual polymorphism by controllbox classes
        Return New SCommunicationError(ECommunicationError.SUCCESS)
    End Function


#Region "Commit"
  ''' <summary>
  ''' Commits (Stores) parameter changes into non-voatile memory (EEPROM) of the controlbox
  ''' </summary>
  ''' <param name="bAvoidS0">If SERVO0 command should be avoided</param>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function ParameterCommit(ByVal bAvoidS0 As Boolean) As SCommunicationError Implements IControlBox.ParameterCommit
    ' The three shorter ParameterCommit overloads all end in the four-argument one, defaulting to
    ' PARAMETER_GLOBAL and a Nothing commit error. Overriding that one covers all of them.
    Return ParameterCommit(IControlBox.EnumParameterType.PARAMETER_GLOBAL, bAvoidS0)
  End Function

  ''' <summary>
  ''' Commits (Stores) parameter changes into non-voatile memory (EEPROM) of the controlbox
  ''' </summary>
  ''' <param name="ParameterType">The ParameterType to be committed</param>
  ''' <param name="bAvoidS0">If SERVO0 command should be avoided</param>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function ParameterCommit(ParameterType As IControlBox.EnumParameterType, ByVal bAvoidS0 As Boolean) As SCommunicationError Implements IControlBox.ParameterCommit
    Return ParameterCommit(ParameterType, bAvoidS0, Nothing)
  End Function

  ''' <summary>
  ''' Commits (Stores) parameter changes into non-voatile memory (EEPROM) of the controlbox
  ''' </summary>
  ''' <param name="bAvoidS0">If SERVO0 command should be avoided</param>
  ''' <param name="oCommitError">If commit fails reason is written into oCommitError, else oCommitError is set to none</param>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function ParameterCommit(ByVal bAvoidS0 As Boolean, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As SCommunicationError Implements IControlBox.ParameterCommit
    Return ParameterCommit(IControlBox.EnumParameterType.PARAMETER_GLOBAL, bAvoidS0, oCommitError)
  End Function

    ''' <summary>
    ''' Commits (Stores) parameter changes into non-voatile memory (EEPROM) of the controlbox
    ''' </summary>
    ''' <param name="ParameterType">The ParameterType to be committed</param>
    ''' <param name="bAvoidS0">If SERVO0 command should be avoided</param>
    ''' <param name="oCommitError">If commit fails reason is written into oCommitError, else oCommitError is set to none</param>
    ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
    Public Overridable Function ParameterCommit(ParameterType As IControlBox.EnumParameterType, ByVal bAvoidS0 As Boolean, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As SCommunicationError Implements IControlBox.ParameterCommit
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

#End Region
#End Region

#Region "CBX Specific COMMANDS"

  ''' <summary>
  ''' Used to start an usermode command on the device
  ''' </summary>
  ''' <param name="aUserCommand">Usermode command to executed</param>
  ''' <param name="aReceivedData">UserCommand can return a return value, else this parameter can be ignored</param>
  ''' <param name="iDataBytesToReceive">Length of the return value expected. If the userdefined return is larger then iDataBytesToReceive only iDataBytesToReceive is delivered</param>
  Public Overridable Function UserCommand(ByVal aUserCommand() As Byte, ByRef aReceivedData() As Byte, ByVal iDataBytesToReceive As Integer) As SCommunicationError Implements IControlBox.UserCommand
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Used to start an usermode command on the device
  ''' </summary>
  ''' <param name="aCommand">Usermode command to executed</param>
  Public Overridable Function UserCommand(ByVal aCommand() As Byte) As SCommunicationError Implements IControlBox.UserCommand
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Friend Overridable Function WriteInternalProductInfo(aInternalProductInfo() As Byte) As SCommunicationError Implements IControlBox.WriteInternalProductInfo
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Friend Overridable Function WriteIUCharacteristic(aIUCharacteristic() As Byte) As SCommunicationError Implements IControlBox.WriteIUCharacteristic
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function


  Friend Overridable Function WriteHWCalibrationData(aHWCalibrationData() As Byte) As SCommunicationError Implements IControlBox.WriteHWCalibrationData
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function SetParametrizationTestMode() As SCommunicationError Implements IControlBox.SetParametrizationTestMode
    Return New SCommunicationError(ECommunicationError.SUCCESS)
  End Function

  Public Overridable Function SendS0ResetCommand() As SCommunicationError Implements IControlBox.SendS0ResetCommand
    Return New SCommunicationError(ECommunicationError.SUCCESS)
  End Function

  Public Overridable Function SendS0ReloadDefault() As SCommunicationError Implements IControlBox.SendS0ReloadDefault
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function RestartDevice() As SCommunicationError Implements IControlBox.RestartDevice
    Return New SCommunicationError(ECommunicationError.SUCCESS)
  End Function

  Public Overridable Function ClearFaultMemory() As SCommunicationError Implements IControlBox.ClearFaultMemory
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function ClearCurrents() As SCommunicationError Implements IControlBox.ClearCurrents
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function ClearDriveStatistics() As SCommunicationError Implements IControlBox.ClearDriveStatistics
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

#End Region

#Region "Object and Class specific Functions and Hlper"

  ''' <summary>
  ''' Wait that keeps the UI message loop running. Ticks are 100 ns, so \ 10000 gives milliseconds:
  ''' 25,000,000 elapsed ticks are 2500 ms. A zero or negative lMilliseconds returns at once. The
  ''' returned time can exceed the request by about one sleep step plus message handling.
  ''' </summary>
  Friend Shared Function WaitMS(lMilliseconds As Long) As Long
    Dim lNow As Long = Date.Now.Ticks

    While (Date.Now.Ticks - lNow) \ 10000 < lMilliseconds
      Thread.Sleep(WAIT_THREAD_SLEEP_TIME)
      ' DoEvents can run other event handlers, including ones that call back into this object,
      ' before the wait ends.
      Application.DoEvents()
    End While

    Return (Date.Now.Ticks - lNow) \ 10000
  End Function

  ''' <summary>
  ''' Base answers only: -1 without a timeout, 0 with one.
  ''' </summary>
  Friend Overridable Function WaitForBytesReceived(ByVal iBytesToReceive As Integer) As Long Implements IControlBox.WaitForBytesReceived
    Return -1
  End Function

  Friend Overridable Function WaitForBytesReceived(ByVal iBytesToReceive As Integer, ByVal iTimeout As Integer) As Long Implements IControlBox.WaitForBytesReceived
    Return 0
  End Function

  ''' <summary>
  ''' Returns the milliseconds from the start of the call until Connect succeeded, or -1 once the
  ''' max timeout has passed. With the defaults it sleeps 2000 ms, then tries Connect about every
  ''' 150 ms until 6000 ms have passed since the call began, leaving roughly 4000 ms of retries. It
  ''' blocks the calling thread without pumping messages, unlike WaitMS.
  ''' </summary>
  Public Function ReconnectAfterFlashing() As Long Implements IControlBox.ReconnectAfterFlashing
    Dim lNow As Long = Date.Now.Ticks
    Dim iWaitTime As Integer = 150

    Threading.Thread.Sleep(Me.ReconnectAfterFirmwareFlashTimeoutMin)
    ' Connect is attempted at least once, even when Min already reaches Max.
    While Connect.IsError
      If iWaitTime >= 0 Then
        Threading.Thread.Sleep(iWaitTime)
      End If
      ' Elapsed time counts from before the initial sleep, so Min is part of the Max budget.
      If (Date.Now.Ticks - lNow) \ 10000 >= Me.ReconnectAfterFirmwareFlashTimeoutMax Then
        Return -1
      End If
    End While

    Return (Date.Now.Ticks - lNow) \ 10000
  End Function

  Public Overridable Function EnterBootloader() As SCommunicationError Implements IControlBox.EnterBootloader
    Return New SCommunicationError(ECommunicationError.SUCCESS)
  End Function

  Public Overridable Function EnterROMBootloader() As SCommunicationError Implements IControlBox.EnterROMBootloader
    Return New SCommunicationError(ECommunicationError.SUCCESS)
  End Function

  Public Overridable Function GotoBootloader() As SCommunicationError Implements IControlBox.GotoBootloader
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Name, type and class come from the constructor; the parameterless one leaves "None",
  ''' EnumDevice.None and EnumDeviceClass.None.
  ''' </summary>
  Public Function GetDeviceTypeName() As String Implements IControlBox.GetDeviceTypeName
    Return Me.strCBName
  End Function

  Public Function GetDeviceTypeEnum() As EnumDevice Implements IControlBox.GetDeviceTypeEnum
    Return Me.oCBType
  End Function

  Public Function GetDeviceClassEnum() As EnumDeviceClass Implements IControlBox.GetDeviceClassEnum
    Return Me.oDeviceClass
  End Function

  Public Overridable Function ReadProductionData(ByRef sData As String) As SCommunicationError Implements IControlBox.ReadProductionData
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function ReadProductionDataRaw(ByRef aData() As Byte) As SCommunicationError Implements IControlBox.ReadProductionDataRaw
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Returns Production Data from Controlbox in a HEX String (Unicode) format.
  ''' For BasicS,BasicK,BasicC,FlexS,FlexComfort, Liberty, Simplicity and SmartS.
  ''' Several cases in implementation: Production String empty, invalid XML, valid XML length to small (&lt;20)
  ''' </summary>
  <Obsolete>
  Public Overridable Function ReadProductionData() As String Implements IControlBox.ReadProductionData
    Return ""
  End Function

  ''' <summary>
  ''' Returns Production Data from Controlbox in a HEX String (Unicode) format.
  ''' For BasicS,BasicK,BasicC,FlexS,FlexComfort, Liberty, Simplicity and SmartS.
  ''' Several cases in implementation: Production String empty, invalid XML, valid XML length to small (&lt;20)
  ''' </summary>
  <Obsolete>
  Public Overridable Function ReadProductionDataHexString() As String Implements IControlBox.ReadProductionDataHexString
    Return ""
  End Function

  ''' <summary>
  ''' Writes Production Data from Controlbox in a HEX String (Unicode) format.
  ''' For BasicS,BasicK,BasicC,FlexS,FlexComfort, Liberty, Simplicity and SmartS.
  ''' HexString Data is translated into a byte array (Unicode) and stored in IMU_V.
  ''' </summary>
  ''' <param name="sProductionDataString">HexString (0..9,A..F)</param>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function WriteProductionData(sProductionDataString As String) As SCommunicationError Implements IControlBox.WriteProductionData
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Writes Production Data from Controlbox in a raw format.
  ''' For BasicS,BasicK,BasicC,FlexS,FlexComfort, Liberty, Simplicity and SmartS.
  ''' Byte array is stored in IMU_V.
  ''' </summary>
  ''' <param name="aData">ASCII HEX (0..9, not A..F)</param>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  Public Overridable Function WriteProductionDataRaw(aData() As Byte) As SCommunicationError Implements IControlBox.WriteProductionDataRaw
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  ''' <summary>
  ''' Writes Production Data from Controlbox in a HEX String (Unicode) format.
  ''' For BasicS,BasicK,BasicC,FlexS,FlexComfort, Liberty, Simplicity and SmartS.
  ''' HexString Data is translated into a byte array (Unicode) and stored in IMU_V.
  ''' </summary>
  ''' <param name="sProductionDataHexString">HexString</param>
  ''' <returns>ErrorNumber > 0 and ErrorDescription if failure, 0 and "" if success</returns>
  <Obsolete>
  Public Overridable Function WriteProductionDataHexString(sProductionDataHexString As String) As SCommunicationError Implements IControlBox.WriteProductionDataHexString
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function ReadNumberOfLoggedFaults(ByRef iLoggedFaults As Integer) As SCommunicationError Implements IControlBox.ReadNumberOfLoggedFaults
    ' Reports zero faults with SUCCESS, while the other fault readers here report not supported.
    iLoggedFaults = 0
    Return New SCommunicationError(ECommunicationError.SUCCESS)
  End Function

  Public Overridable Function ReadFaultEntryDiagVersion(ByRef DiagVersion As Version) As SCommunicationError Implements IControlBox.ReadFaultEntryDiagVersion
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function ReadFaultEntries(ByRef SFaultEntries As List(Of IControlBox.StructFaultEntry)) As SCommunicationError Implements IControlBox.ReadFaultEntries
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function
  Public Overridable Function ReadFaultEntry(ByRef aDataRead() As Byte, ByVal iFaultEntryNumber As Integer, ByRef iFaultEntryLength As Integer) As SCommunicationError
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

  Public Overridable Function ReadFaultEntryLength(ByRef iFaultEntryLength As Integer) As SCommunicationError
    ' -1 marks the length as unknown alongside the not-supported result.
    iFaultEntryLength = -1
    Return New SCommunicationError(ECommunicationError.IUNCTION_NOT_SUPORTED)
  End Function

#End Region

#Region "Print Current Device Version Info and shared information"

  ' Device Class Information
  Public Shared ReadOnly Property SupportedDevices As List(Of IControlBox.SDeviceClassification)
    Get
      ' A new list on each call, built in this order: XCP, XCP on CAN, XCP on LIN, DORTERIO, PDP.
      Dim oListOfSupportedDevices As New List(Of IControlBox.SDeviceClassification)

      oListOfSupportedDevices.AddRange(UnknownXCPControlbox.SupportedDevices)
      oListOfSupportedDevices.AddRange(UnknownXCPOnCANControlbox.SupportedDevices)
      oListOfSupportedDevices.AddRange(UnknownXCPOnLINControlbox.SupportedDevices)
      oListOfSupportedDevices.AddRange(UnknownDORTERIOControlUnit.SupportedDevices)
      oListOfSupportedDevices.AddRange(UnknownPDPControlUnit.SupportedDevices)

      Return oListOfSupportedDevices
    End Get
  End Property

  ''' <summary>
  ''' Returns the bootloader type of the device
  ''' </summary>
  ''' <returns>BootloaderClass</returns>
  Public Overridable ReadOnly Property SupportedBootloader As EnumBootloaderClass
    Get
      ' Instance access to the shared value, so a derived class can override it.
      Return SupportedBootloaderStatic
    End Get
  End Property

  Public Shared ReadOnly Property SupportedBootloaderStatic As EnumBootloaderClass
    Get
      'no production firmware should be flashed using this class
      Return EnumBootloaderClass.None
    End Get
  End Property

  Friend Overridable Property SupportedDeviceTypeDeviceVariantDisplayNames As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay)))
    Get
      Return Me.dicSupportedCBVariantName
    End Get
    Set(value As Dictionary(Of enInternalProductType, Dictionary(Of enInternalProductVariant, List(Of IControlBox.SDeviceDisplay))))
      Me.dicSupportedCBVariantName = value
    End Set
  End Property

  Friend Overridable Property SupportedCBType2ProdInfo As Dictionary(Of EnumDevice, IControlBox.SProduct)
    Get
      Return Me.dicSupportedCBType2ProdInfo
    End Get
    Set(value As Dictionary(Of EnumDevice, IControlBox.SProduct))
      Me.dicSupportedCBType2ProdInfo = value
    End Set
  End Property

  Public Function GetProductInfo(oDevice As EnumDevice) As IControlBox.SProduct Implements IControlBox.GetProductInfo
    ' Unsupported devices give Nothing here, whereas GetSupportedProduct gives an UNKNOWN product.
    If Me.SupportedCBType2ProdInfo.ContainsKey(oDevice) Then
      Return Me.SupportedCBType2ProdInfo(oDevice)
    End If
    Return Nothing
  End Function

  Public Function GetProductType(oDevice As EnumDevice) As enInternalProductType Implements IControlBox.GetProductType
    If SupportedCBType2ProdInfo.ContainsKey(oDevice) Then
      Return Me.SupportedCBType2ProdInfo(oDevice).InternalProductType
    End If
    Return enInternalProductType.NotDefined
  End Function

  ''' <summary>
  ''' Resolution rule shared with GetDeviceDefinition and both GetDeviceType overloads. A single
  ''' entry wins whatever the channel count. With several entries, the first whose MFChannels equals
  ''' the request wins. Example: entries with 2 and 4 channels give the second type for iMFChannels
  ''' 4, and Unknown for 3. Missing keys or a Nothing list give None.
  ''' </summary>
  Public Function GetDeviceType(ByVal oProdType As enInternalProductType, ByVal oProdVariant As enInternalProductVariant, ByVal iMFChannels As Integer) As EnumDevice Implements IControlBox.GetDeviceType
    If Me.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(oProdType) AndAlso
      Me.SupportedDeviceTypeDeviceVariantDisplayNames(oProdType).ContainsKey(oProdVariant) Then
      Dim oListOfDevices As List(Of IControlBox.SDeviceDisplay) = Me.SupportedDeviceTypeDeviceVariantDisplayNames(oProdType)(oProdVariant)
      If oListOfDevices Is Nothing Then
        Return EnumDevice.None
      Else
        If oListOfDevices.Count = 1 Then
          Return oListOfDevices(0).DeviceType
        Else
          Dim oDevice As EnumDevice = EnumDevice.Unknown
          For Each oDeviceDisplay In oListOfDevices
            If oDeviceDisplay.MFChannels = iMFChannels Then
              oDevice = oDeviceDisplay.DeviceType
              Exit For
            End If
          Next
          Return oDevice
        End If
      End If
    End If
    Return EnumDevice.None
  End Function

  Public Function GetDeviceDisplayName(ByVal oProductType As enInternalProductType, ByVal oProductVariant As enInternalProductVariant, ByVal iMFChannels As Integer) As String Implements IControlBox.GetDeviceDisplayName
    If Me.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(oProductType) AndAlso
      Me.SupportedDeviceTypeDeviceVariantDisplayNames(oProductType).ContainsKey(oProductVariant) Then
      ' Keys are checked first because GetDeviceDefinition indexes both dictionaries directly and
      ' would throw KeyNotFoundException.
      Return GetDeviceDefinition(oProductType, oProductVariant, iMFChannels).DisplayName
    End If
    Return "Unknown"
  End Function

  Public Function GetDongleDeviceDisplayName(ByVal oProductType As enInternalProductType, ByVal oProductVariant As enInternalProductVariant, ByVal iMFChannels As Integer) As String Implements IControlBox.GetDongleDeviceDisplayName
    If Me.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(oProductType) AndAlso
      Me.SupportedDeviceTypeDeviceVariantDisplayNames(oProductType).ContainsKey(oProductVariant) Then
      Return GetDeviceDefinition(oProductType, oProductVariant, iMFChannels).DongleDisplayName
    End If
    Return "Unknown"
  End Function

  ''' <summary>
  ''' Precondition: both keys exist. A Nothing list, or several entries with no channel match,
  ''' yields a placeholder with "Unknown" in both names.
  ''' </summary>
  Private Function GetDeviceDefinition(ByVal oProductType As enInternalProductType, ByVal oProductVariant As enInternalProductVariant, ByVal iMFChannels As Integer) As IControlBox.SDeviceDisplay
    Dim oDeviceDefinition As IControlBox.SDeviceDisplay

    Dim oListOfDevices As List(Of IControlBox.SDeviceDisplay) = Me.SupportedDeviceTypeDeviceVariantDisplayNames(oProductType)(oProductVariant)
    If oListOfDevices Is Nothing Then
      oDeviceDefinition = New IControlBox.SDeviceDisplay(EnumDevice.Unknown, "Unknown", "Unknown")
    Else
      If oListOfDevices.Count = 1 Then
        oDeviceDefinition = oListOfDevices(0)
      Else
        For Each oDevice In oListOfDevices
          If oDevice.MFChannels = iMFChannels Then
            oDeviceDefinition = oDevice
            Return oDeviceDefinition
          End If
        Next
        oDeviceDefinition = New IControlBox.SDeviceDisplay(EnumDevice.Unknown, "Unknown", "Unknown")
      End If
    End If
    Return oDeviceDefinition
  End Function

  Friend Overridable Property SupportedDeviceNameEnums As Dictionary(Of String, EnumDevice)
    Get
      Return Me.dicSupportedCBNameEnum
    End Get

    Set(value As Dictionary(Of String, EnumDevice))
      Me.dicSupportedCBNameEnum = value
    End Set

  End Property

  Friend Function GetDeviceType(SVersionInfo As IControlBox.StructVersionInfo) As EnumDevice
    Return GetDeviceType(Me, SVersionInfo)
  End Function

  Friend Function GetDeviceType() As EnumDevice
    Return GetDeviceType(Me, Me.ControlboxVersionInfo)
  End Function

  ''' <summary>
  ''' Lookup order: exact device name first, then product type and variant from the parsed product
  ''' info, then the class-specific unknown type. Any exception inside gives plain Unknown instead.
  ''' </summary>
  Friend Function GetDeviceType(oDevice As ControlBox, sDeviceName As String, sProductInfo As String) As EnumDevice
    Try
      ' Parsed before the name check, so an exception here returns Unknown even when the name
      ' alone would have matched.
      Dim ProdInfo As New SInternalProductInfo(sProductInfo)

      If sDeviceName IsNot Nothing AndAlso oDevice.SupportedDeviceNameEnums.ContainsKey(sDeviceName) Then
        Return oDevice.SupportedDeviceNameEnums(sDeviceName)

      ElseIf oDevice.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(ProdInfo.InternalProductType) AndAlso
        oDevice.SupportedDeviceTypeDeviceVariantDisplayNames(ProdInfo.InternalProductType).ContainsKey(ProdInfo.ProductVariant) Then
        Dim oListOfDevices As List(Of IControlBox.SDeviceDisplay) = oDevice.SupportedDeviceTypeDeviceVariantDisplayNames(ProdInfo.InternalProductType)(ProdInfo.ProductVariant)

        If oListOfDevices Is Nothing Then
          Return GetUnknownDeviceType(oDevice)

        Else
          If oListOfDevices.Count = 1 Then
            Return oListOfDevices(0).DeviceType
          Else
            ' Used when no channel count matches: the class-specific unknown type, not plain
            ' Unknown.
            Dim oDeviceType As EnumDevice = oDevice.GetUnknownDeviceType(oDevice)

            For Each oDeviceDisplay In oListOfDevices
              If oDeviceDisplay.MFChannels = ProdInfo.MFChannels Then
                oDeviceType = oDeviceDisplay.DeviceType
                Exit For
              End If
            Next
            Return oDeviceType
          End If
        End If
      Else
        Return GetUnknownDeviceType(oDevice)
      End If

    Catch ex As Exception
      Return EnumDevice.Unknown
    End Try
  End Function

  ''' <summary>
  ''' Same lookup order as the string overload, fed from version info; overridable so a class can
  ''' change the rule.
  ''' </summary>
  Friend Overridable Function GetDeviceType(oDevice As ControlBox, SVersionInfo As IControlBox.StructVersionInfo) As EnumDevice
    Try
      If SVersionInfo.DeviceName IsNot Nothing AndAlso oDevice.SupportedDeviceNameEnums.ContainsKey(SVersionInfo.DeviceName) Then
        Return oDevice.SupportedDeviceNameEnums(SVersionInfo.DeviceName)

      ElseIf oDevice.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(SVersionInfo.InternalProductType) AndAlso
        oDevice.SupportedDeviceTypeDeviceVariantDisplayNames(SVersionInfo.InternalProductType).ContainsKey(SVersionInfo.ProductVariant) Then
        Dim oListOfDevices As List(Of IControlBox.SDeviceDisplay) = oDevice.SupportedDeviceTypeDeviceVariantDisplayNames(SVersionInfo.InternalProductType)(SVersionInfo.ProductVariant)

        If oListOfDevices Is Nothing Then
          Return GetUnknownDeviceType(oDevice)
        Else
          If oListOfDevices.Count = 1 Then
            Return oListOfDevices(0).DeviceType
          Else
            Dim oDeviceType As EnumDevice = oDevice.GetUnknownDeviceType(oDevice)
            For Each oDeviceDisplay In oListOfDevices
              If oDeviceDisplay.MFChannels = SVersionInfo.MFChannels Then
                oDeviceType = oDeviceDisplay.DeviceType
                Exit For
              End If
            Next
            Return oDeviceType
          End If
        End If
      Else
        Return GetUnknownDeviceType(oDevice)
      End If

    Catch ex As Exception
      Return EnumDevice.Unknown
    End Try
  End Function

  ''' <summary>
  ''' Checks run in this order and the first match wins. A class not listed here, such as
  ''' UnknownPDPControlUnit, gives plain Unknown.
  ''' </summary>
  Private Function GetUnknownDeviceType(oDevice As ControlBox) As EnumDevice
    If TypeOf oDevice Is UnknownXCPControlbox Then
      Return EnumDevice.UnknownXCP

    ElseIf TypeOf oDevice Is UnknownXCPOnCANControlbox Then
      Return EnumDevice.UnknownXCPOnCAN

    ElseIf TypeOf oDevice Is UnknownXCPOnLINControlbox Then
      ' A PRC control unit on LIN is identified by firmware version. Versions from 1.0 up to but
      ' not including 2.0 give Dynamic_Motion; from 2.0 up to but not including 3.0 give
      ' DMDinline. Anything below 1.0 or from 3.0 on falls through to UnknownXCPOnLIN. Example:
      ' 1.9 gives Dynamic_Motion, 2.0 gives DMDinline.
      If oDevice.ControlboxVersionInfo.ProductType = EnumPhysicalDevice.PRC_CONTROL_UNIT Then
        If oDevice.ControlboxVersionInfo.FirmwareVersion.CompareTo(New Version(1, 0)) >= 0 AndAlso oDevice.ControlboxVersionInfo.FirmwareVersion.CompareTo(New Version(2, 0)) < 0 Then
          Return EnumDevice.Dynamic_Motion
        ElseIf oDevice.ControlboxVersionInfo.FirmwareVersion.CompareTo(New Version(2, 0)) >= 0 AndAlso oDevice.ControlboxVersionInfo.FirmwareVersion.CompareTo(New Version(3, 0)) < 0 Then
          Return EnumDevice.DMDinline
        End If
      End If
      Return EnumDevice.UnknownXCPOnLIN

    ElseIf TypeOf oDevice Is UnknownDORTERIOControlUnit Then
      Return EnumDevice.UnknownHandsetDevice

    ElseIf TypeOf oDevice Is UnknownLogicXControlbox Then
      Return EnumDevice.UnknownLogicX

    ElseIf TypeOf oDevice Is UnknownCBXXControlbox Then
      Return EnumDevice.UnknownCBXX
    End If

    Return EnumDevice.Unknown

  End Function

  ''' <summary>
  ''' Overridable entry point; the base behaviour is the shared routine below.
  ''' </summary>
  Friend Overridable Sub SetDeviceDisplayName(oDevice As ControlBox, ByRef SVersionInfo As IControlBox.StructVersionInfo)
    SetDeviceDisplayNameCB(oDevice, SVersionInfo)
  End Sub

  ''' <summary>
  ''' DisplayName is always set. It comes from the variant table when the product type is defined
  ''' and listed, otherwise from the raw DeviceName. It is "Unknown" when the list is Nothing or no
  ''' channel count matches.
  ''' </summary>
  Public Shared Sub SetDeviceDisplayNameCB(oDevice As ControlBox, ByRef SVersionInfo As IControlBox.StructVersionInfo)
    If Not SVersionInfo.InternalProductType = enInternalProductType.NotDefined AndAlso
    oDevice.SupportedDeviceTypeDeviceVariantDisplayNames.ContainsKey(SVersionInfo.InternalProductType) AndAlso
      oDevice.SupportedDeviceTypeDeviceVariantDisplayNames(SVersionInfo.InternalProductType).ContainsKey(SVersionInfo.ProductVariant) Then
      Dim oListOfDevices As List(Of IControlBox.SDeviceDisplay) = oDevice.SupportedDeviceTypeDeviceVariantDisplayNames(SVersionInfo.InternalProductType)(SVersionInfo.ProductVariant)
      If oListOfDevices Is Nothing Then
        SVersionInfo.DisplayName = "Unknown"
      Else
        If oListOfDevices.Count = 1 Then
          SVersionInfo.DisplayName = oListOfDevices(0).DisplayName
        Else
          ' Stays False when no entry matches the channel count.
          Dim bUnknown As Boolean = False
          For Each oDeviceDisplay In oListOfDevices
            If oDeviceDisplay.MFChannels = SVersionInfo.MFChannels AndAlso
              oDeviceDisplay.MFChannels = SVersionInfo.MFChannels Then
              SVersionInfo.DisplayName = oDeviceDisplay.DisplayName
              bUnknown = True
              Exit For
            End If
          Next
          If bUnknown = False Then
            SVersionInfo.DisplayName = "Unknown"
          End If
        End If
      End If
    Else
      SVersionInfo.DisplayName = SVersionInfo.DeviceName
    End If
    ' Runs on every path. DisplayName is reassigned above first, so repeated calls do not stack
    ' the suffix.
    AddDeviceDisplayNameSuffix(oDevice, SVersionInfo)
  End Sub

  ''' <summary>
  ''' Only SMART_NEO and SMART_NEO_2G in the COMPACT_ECO variant get a suffix, chosen by
  ''' SensorEnabled; every other product keeps its name unchanged.
  ''' </summary>
  Private Shared Sub AddDeviceDisplayNameSuffix(oDevice As ControlBox, ByRef SVersionInfo As IControlBox.StructVersionInfo)
    Select Case SVersionInfo.InternalProductType
      Case enInternalProductType.SMART_NEO, enInternalProductType.SMART_NEO_2G
        Select Case SVersionInfo.ProductVariant
          Case enInternalProductVariant.COMPACT_ECO
            If SVersionInfo.SensorEnabled Then
              SVersionInfo.DisplayName &= SMARTneo.C_CONTROLBOX_OV_SENSORENABLED_SUFFIX
            Else
              SVersionInfo.DisplayName &= SMARTneo.C_CONTROLBOX_OV_SENSORNOTENABLED_SUFFIX
            End If
        End Select

    End Select
  End Sub

#End Region

#Region "Shared Methods"

  ' Purpose: Prints Object/Class information for debugging
  Public Overrides Function toString() As String
    Dim lastStr As String = "DeviceClass: {0} DeviceType: {1} DeviceName: {2} NNID: {3} SendAddress: {4} ReceiveAddress: {5}"
    ' Upper bound 5 gives six slots, matching placeholders {0} to {5}.
    Dim infoArray(5) As Object

    infoArray(0) = GetDeviceClassEnum.ToString
    infoArray(1) = GetDeviceTypeEnum.ToString
    infoArray(2) = GetDeviceTypeName()
    With ControlboxVersionInfo
      infoArray(3) = .NetworkNodeIdentification.ToString
    End With
    ' Both addresses must be set, because BitConverter.ToString throws on Nothing.
    infoArray(4) = BitConverter.ToString(ControlboxVersionInfo.SendAddress)
    infoArray(5) = BitConverter.ToString(ControlboxVersionInfo.ReceiveAddress)
    Return String.Format(lastStr, infoArray)
  End Function

#End Region

End Class

End Namespace
