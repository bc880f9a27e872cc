' Defines the contract for a control box or handset reached over a bus (EnumBUSType lists UART,
' CAN, LIN and LL). It extends IDevice with raw commands, memory and parameter reads and writes,
' parameter download and commit, fault memory, production data and bootloader entry, and most of
' these calls return an SCommunicationError. The nested structures carry what those calls
' exchange: GetVersion fills a StructVersionInfo, which holds SExtDeviceItem entries and an
' SNetworkNodeIdentification, and ReadFaultEntries fills a list of StructFaultEntry. The enums fix
' selectors such as data location, checksum type, bus type and endianness, and three of them are
' marked Flags. The structures hold plain state, and their ToString and ToFullString methods
' render tab-padded diagnostic text.
Imports GarroVik.CommunicationPackets
Imports System.Management

Namespace GarroVik.Communication

    ''' <summary>
    ''' Interface definition for Devices behind as well as devices
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Interface IControlBox
        Inherits IDevice

#Region "PropertiesAndStructureDefinitions"
        ''' <summary>
        ''' Version and capability record of the connected device, of the StructVersionInfo type
        ''' declared below, which is also the type GetVersion hands back ByRef.
        ''' </summary>
        Property ControlboxVersionInfo As StructVersionInfo

        ''' <summary>
        ''' One externally attached device as listed in StructVersionInfo.ExternalDeviceList: a
        ''' product type plus firmware and configuration versions. Unlike the other records here it
        ''' uses enProductType, not enInternalProductType.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        Structure SExtDeviceItem
            Public InternalProductType As enProductType
            Public FWVersion As Version
            Public ConfigVersion As Version

            ''' <summary>
            ''' Copies the three arguments without validation; either Version may be Nothing,
            ''' because both string methods below use ?.ToString on them.
            ''' </summary>
            Public Sub New(
             ByVal iInternalProductType As enProductType,
             ByVal oFWVersion As Version,
             ByVal oConfigVersion As Version)
                Me.InternalProductType = iInternalProductType
                Me.FWVersion = oFWVersion
                Me.ConfigVersion = oConfigVersion
            End Sub

            ''' <summary>
            ''' Writes one labelled line per field, each label followed by tab characters (Chr(9)),
            ''' with shorter labels getting more tabs. A Version that is Nothing prints as nothing
            ''' after the tabs, because ?.ToString yields Nothing and &amp; treats it as an empty
            ''' string.
            ''' </summary>
            Public Function ToFullString() As String
                Dim sbuilder As New System.Text.StringBuilder()

                sbuilder.AppendLine("InternalProductType:" & New String(Chr(9), 1) & InternalProductType.ToString)
                sbuilder.AppendLine("FWVersion:" & New String(Chr(9), 3) & FWVersion?.ToString())
                sbuilder.AppendLine("ConfigVersion:" & New String(Chr(9), 2) & ConfigVersion?.ToString)

                Return sbuilder.ToString
            End Function

            Public Overrides Function ToString() As String
                Return "ProdType: " & InternalProductType.ToString & " FW-Rev. " & FWVersion?.ToString() & " Config-Rev. " & ConfigVersion?.ToString
            End Function
        End Structure

        ''' <summary>
        ''' Classification record that ties an internal product type to its device class, device
        ''' type, product line and firmware platform, plus a MultiDeviceSupport flag.
        ''' </summary>
        Structure SDeviceClassification
            Public InternalProductType As enInternalProductType
            Public DeviceClass As EnumDeviceClass
            Public DeviceType As EnumDevice
            Public MultiDeviceSupport As Boolean
            Public ProductLine As EnumProductLine
            Public FirmwarePlatformType As EnumFWPlatformType

            ''' <summary>
            ''' Shorter constructor that chains to the six-argument form with MultiDeviceSupport
            ''' False. The arguments put the device class first and the product type second, which
            ''' differs from the field order, so positional calls need care.
            ''' </summary>
            Public Sub New(
             ByVal oDeviceClass As EnumDeviceClass,
             ByVal oProductType As enInternalProductType,
             ByVal oDeviceType As EnumDevice,
             ByVal oProductLine As EnumProductLine,
             ByVal oFirmwarePlatformType As EnumFWPlatformType)
                Me.New(oDeviceClass, oProductType, oDeviceType, oProductLine, oFirmwarePlatformType, False)
            End Sub

            ''' <summary>
            ''' Full constructor; it assigns every field directly and checks nothing.
            ''' </summary>
            Public Sub New(
             ByVal oDeviceClass As EnumDeviceClass,
             ByVal oProductType As enInternalProductType,
             ByVal oDeviceType As EnumDevice,
             ByVal oProductLine As EnumProductLine,
             ByVal oFirmwarePlatformType As EnumFWPlatformType,
             ByVal bMultiDeviceSupport As Boolean)
                Me.DeviceClass = oDeviceClass
                Me.InternalProductType = oProductType
                Me.DeviceType = oDeviceType
                Me.ProductLine = oProductLine
                Me.FirmwarePlatformType = oFirmwarePlatformType
                Me.MultiDeviceSupport = bMultiDeviceSupport
            End Sub
        End Structure

        ''' <summary>
        ''' Product description of the kind GetProductInfo returns: internal product type, firmware
        ''' platform, product line and a list of product variants.
        ''' </summary>
        Structure SProduct
            Public InternalProductType As enInternalProductType
            Public FWPlatformType As EnumFWPlatformType
            Public ProductLine As EnumProductLine
            Public ProductVariants As List(Of enInternalProductVariant)

            Public Sub New(
             ByVal oProductType As enInternalProductType,
         ByVal lstProductVariants As List(Of enInternalProductVariant),
             ByVal oFWPlatform As EnumFWPlatformType,
             ByVal oProductLine As EnumProductLine)
                Me.InternalProductType = oProductType
                Me.FWPlatformType = oFWPlatform
                Me.ProductLine = oProductLine
                ' Stores the caller's list reference, not a copy. The caller and every copy of
                ' this structure therefore see later changes to that one list, and Nothing is kept
                ' as is.
                Me.ProductVariants = lstProductVariants
            End Sub

        End Structure

        ''' <summary>
        ''' Display data for one EnumDevice: a normal display name, a dongle display name and an
        ''' MFChannels count.
        ''' </summary>
        Structure SDeviceDisplay
            Public DeviceType As EnumDevice
            Public DisplayName As String
            Public DongleDisplayName As String
            Public MFChannels As Integer

            ''' <summary>
            ''' The four-argument form takes the channel count before the two names. The
            ''' three-argument form below takes no count and sets MFChannels to 0.
            ''' </summary>
            Public Sub New(
             ByVal oDeviceType As EnumDevice,
             ByVal iNumberOfMFChannels As Integer,
             ByVal sDisplayName As String,
             ByVal sDongleDisplayName As String)
                Me.DeviceType = oDeviceType
                Me.DisplayName = sDisplayName
                Me.DongleDisplayName = sDongleDisplayName
                Me.MFChannels = iNumberOfMFChannels
            End Sub

            Public Sub New(
             ByVal oDeviceType As EnumDevice,
             ByVal sDisplayName As String,
             ByVal sDongleDisplayName As String)
                Me.DeviceType = oDeviceType
                Me.DisplayName = sDisplayName
                Me.DongleDisplayName = sDongleDisplayName
                Me.MFChannels = 0
            End Sub

        End Structure

        ''' <summary>
        ''' Full identification of a connected device: class and type, bus, names, product data,
        ''' component versions, addresses, channel counts and feature flags. ComVisible exposes its
        ''' fields to COM clients. Reference-type fields start as Nothing unless the New(True)
        ''' constructor is used.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        <System.Runtime.InteropServices.ComVisible(True)>
        Structure StructVersionInfo
            Public DeviceClass As EnumDeviceClass
            Public MultiDeviceSupport As Boolean
            Public MultiCastSupport As Boolean
            Public DongleSupport As Boolean
            Public ShowSecretLevel As Boolean
            Public BusType As EnumBUSType
            Public CANDevice As Boolean
            Public DeviceName As String
            Public DisplayName As String
            Public CustomStationID As String
            ''' <summary>
            ''' A String here, whereas the interface's DeviceType property returns EnumDevice;
            ''' ToFullString prints this text as is.
            ''' </summary>
            Public DeviceType As String
            Public InternalProductType As enInternalProductType
            Public ProductType As enProductType
            Public ProductVariant As enInternalProductVariant
            Public ProductLine As EnumProductLine
            Public FirmwarePlatformType As EnumFWPlatformType
            Public FirmwareVersion As Version
            Public SecretLevel As Integer
            Public ConfigVersion As Version
            Public FactoryConfigVersion As Version
            Public AdaptiveConfigVersion As Version
            Public ModuleSupport As Boolean
            Public BLEFirmwareVersion As Version
            Public WIFIFirmwareVersion As Version
            ''' <summary>
            ''' ToFullString prints one indented SExtDeviceItem.ToString line per entry, and it
            ''' skips the whole block when the list is empty or Nothing.
            ''' </summary>
            Public ExternalDeviceList As List(Of SExtDeviceItem)
            Public UserCMDProtocolVersion As Version
            Public BootloaderVersion As Version
            Public DiagVersion As Version
            Public ProductionInfo As Byte()
            Public AdditionalInfo As String
            ''' <summary>
            ''' The address fields are byte arrays with no fixed length here. ToFullString prints
            ''' them as hyphen-separated hex; for example, {&amp;H01, &amp;HA2} prints as 01-A2.
            ''' </summary>
            Public SendAddress As Byte()
            Public ReceiveAddress As Byte()
            Public SendAddressPPPMulticast As Byte()
            Public ReceiveAddressPPPMulticast As Byte()
            Public ServiceAddress As Byte()
            ''' <summary>
            ''' A separate field from SNetworkNodeIdentification.UniqueIDHash; nothing in this
            ''' structure keeps the two in step.
            ''' </summary>
            Public UniqueIDHash As UInt32
            Public NetworkNodeIdentification As SNetworkNodeIdentification
            Public Branding As Integer
            Public PWMChannels As Integer
            Public MFChannels As Integer
            ''' <summary>
            ''' An unset field holds 0, which is BigEndian, because UNKNOWN is -1; only New(True)
            ''' sets UNKNOWN explicitly.
            ''' </summary>
            Public Endianess As EnumEndian
            Public SingleParameterParameterization As EnumSingleParameterParameterization
            Public SensorEnabled As Boolean
            Public DriveIdentificationSupport As Boolean
            Public UniqueDeviceIdentifier As UInt64

            ''' <summary>
            ''' Visual Basic structures cannot declare a parameterless constructor, so a Boolean
            ''' selects initialisation. New(True) gives fields a defined start: empty strings and
            ''' arrays, a new empty list, zero versions, UNKNOWN enums, the STANDARD variant and
            ''' Branding &amp;HFFFF (65535). New(False), like a plain Dim, leaves strings, arrays,
            ''' lists and versions as Nothing and numbers at 0. CustomStationID stays Nothing in
            ''' both cases.
            ''' </summary>
            Public Sub New(ByVal bInit As Boolean)
                If (bInit) Then
                    Me.DeviceClass = EnumDeviceClass.None
                    Me.MultiDeviceSupport = False
                    Me.DongleSupport = False
                    Me.ShowSecretLevel = False
                    Me.CANDevice = False
                    Me.BusType = EnumBUSType.UNKNOWN
                    Me.DeviceName = ""
                    Me.DisplayName = ""
                    Me.DeviceType = ""
                    Me.InternalProductType = enInternalProductType.UNKNOWN
                    Me.ProductType = enProductType.UNKNOWN
                    Me.FirmwareVersion = New Version(0, 0, 0, 0)
                    Me.SecretLevel = 0
                    ' Both fields refer to one Version object. Version is immutable, so assigning
                    ' a new value to either field later leaves the other unchanged.
                    Me.ConfigVersion = Me.FirmwareVersion
                    Me.FactoryConfigVersion = New Version(0, 0, 0, 0)
                    Me.AdaptiveConfigVersion = New Version(0, 0, 0, 0)
                    Me.ModuleSupport = False
                    Me.BLEFirmwareVersion = New Version(0, 0, 0, 0)
                    Me.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
                    Me.ExternalDeviceList = New List(Of SExtDeviceItem)
                    ' A two-component version, so it prints as 0.0 while the other versions print
                    ' as 0.0.0.0.
                    Me.UserCMDProtocolVersion = New Version(0, 0)
                    Me.BootloaderVersion = New Version(0, 0, 0, 0)
                    Me.DiagVersion = New Version(0, 0, 0, 0)
                    ' An empty array rather than Nothing, so ToFullString still prints the
                    ' ProductionInfo label, with an empty value after it. The address arrays set
                    ' below behave the same way.
                    Me.ProductionInfo = {}
                    Me.ProductVariant = enInternalProductVariant.STANDARD
                    Me.ProductLine = EnumProductLine.UNKNOWN
                    Me.FirmwarePlatformType = EnumFWPlatformType.UNKNOWN
                    Me.AdditionalInfo = ""
                    Me.SendAddress = {}
                    Me.ReceiveAddress = {}
                    Me.ServiceAddress = {}
                    Me.UniqueIDHash = 0
                    Me.UniqueDeviceIdentifier = 0
                    ' The parameterless structure value gives zero numbers,
                    ' NETWORKNUMBERTYPE_PARAMETER (0) and a Nothing UniqueIDRawData array.
                    Me.NetworkNodeIdentification = New SNetworkNodeIdentification()
                    Me.Branding = &HFFFF
                    Me.PWMChannels = 0
                    Me.MFChannels = 0
                    Me.SensorEnabled = False
                    Me.MultiCastSupport = False
                    Me.DriveIdentificationSupport = False
                    Me.SendAddressPPPMulticast = {}
                    Me.ReceiveAddressPPPMulticast = {}
                    Me.Endianess = EnumEndian.UNKNOWN
                    SingleParameterParameterization = EnumSingleParameterParameterization.NOT_SUPPORTED
                End If
            End Sub

            ''' <summary>
            ''' Returns only the type line, ending in a line break. It is Handset for either handset
            ''' device class and ControlBox for every other class, None included.
            ''' </summary>
            Public Overrides Function ToString() As String
                Dim sbuilder As New System.Text.StringBuilder()

                If DeviceClass = EnumDeviceClass.DORTERIOHandsetDevices Or DeviceClass = EnumDeviceClass.PDPHandsetDevices Then
                    sbuilder.AppendLine("Type:" & New String(Chr(9), 3) & "Handset")
                Else
                    sbuilder.AppendLine("Type:" & New String(Chr(9), 3) & "ControlBox")
                End If
                Return sbuilder.ToString
            End Function

            ''' <summary>
            ''' Builds a multi-line report in five groups separated by blank lines: identity,
            ''' versions and support flags, identifiers and addresses, channels and external
            ''' devices, then production data. Each value sits on its own label line, padded with
            ''' tab characters.
            ''' </summary>
            Public Function ToFullString() As String
                Dim sbuilder As New System.Text.StringBuilder()

                If DeviceClass = EnumDeviceClass.DORTERIOHandsetDevices Or DeviceClass = EnumDeviceClass.PDPHandsetDevices Then
                    sbuilder.AppendLine("Type:" & New String(Chr(9), 3) & "Handset")
                Else
                    sbuilder.AppendLine("Type:" & New String(Chr(9), 3) & "ControlBox")
                End If
                sbuilder.AppendLine("DeviceClass:" & New String(Chr(9), 2) & DeviceClass.ToString)
                sbuilder.AppendLine("DeviceType:" & New String(Chr(9), 2) & DeviceType.ToString())
                sbuilder.AppendLine("BusType:" & New String(Chr(9), 3) & BusType.ToString)
                sbuilder.AppendLine("DeviceName:" & New String(Chr(9), 2) & DeviceName.ToString())
                sbuilder.AppendLine("DisplayName:" & New String(Chr(9), 2) & DisplayName.ToString())
                ' IIf evaluates both branches, so CustomStationID is read on both sides without a
                ' member call; a value that is Nothing or empty prints as "-".
                sbuilder.AppendLine("CustomStationID:" & New String(Chr(9), 2) & IIf((CustomStationID <> ""), CustomStationID, "-"))
                sbuilder.AppendLine("Branding:" & New String(Chr(9), 3) & Branding.ToString())
                sbuilder.AppendLine("ProductLine:" & New String(Chr(9), 2) & ProductLine.ToString())
                sbuilder.AppendLine("ProductType:" & New String(Chr(9), 2) & ProductType.ToString())
                ' The variant text comes from clsProductVariant, which also receives the internal
                ' product type, rather than from the variant enum's own ToString.
                sbuilder.AppendLine("ProductVariant:" & New String(Chr(9), 2) & clsProductVariant.GetProductVariantAsString(Me.InternalProductType, Me.ProductVariant))

                sbuilder.AppendLine()

                sbuilder.AppendLine("MultiDeviceSupport:" & New String(Chr(9), 1) & MultiDeviceSupport.ToString())
                sbuilder.AppendLine("MultiCastSupport:" & New String(Chr(9), 2) & MultiCastSupport.ToString())
                sbuilder.AppendLine("DongleSupport:" & New String(Chr(9), 2) & DongleSupport.ToString())
                sbuilder.AppendLine("FirmwarePlatformType:" & New String(Chr(9), 1) & FirmwarePlatformType.ToString())
                sbuilder.AppendLine("Endianess:" & New String(Chr(9), 2) & Endianess.ToString())
                sbuilder.AppendLine("FirmwareVersion:" & New String(Chr(9), 2) & FirmwareVersion?.ToString())
                sbuilder.AppendLine("SecretLevel:" & New String(Chr(9), 2) & SecretLevel.ToString())
                sbuilder.AppendLine("ConfigVersion:" & New String(Chr(9), 2) & ConfigVersion?.ToString())
                sbuilder.AppendLine("FactoryConfigVersion:" & New String(Chr(9), 1) & FactoryConfigVersion?.ToString())
                sbuilder.AppendLine("AdaptiveConfigVersion:" & New String(Chr(9), 1) & AdaptiveConfigVersion?.ToString())
                sbuilder.AppendLine("UserCMDProtocolVersion:" & New String(Chr(9), 1) & UserCMDProtocolVersion?.ToString())
                sbuilder.AppendLine("BootloaderVersion:" & New String(Chr(9), 2) & BootloaderVersion?.ToString())
                sbuilder.AppendLine("DiagVersion:" & New String(Chr(9), 2) & DiagVersion?.ToString())
                sbuilder.AppendLine("ModuleSupport:" & New String(Chr(9), 2) & ModuleSupport.ToString())
                sbuilder.AppendLine("BLEFirmwareVersion:" & New String(Chr(9), 1) & BLEFirmwareVersion?.ToString())
                sbuilder.AppendLine("WIFIFirmwareVersion:" & New String(Chr(9), 1) & WIFIFirmwareVersion?.ToString())

                sbuilder.AppendLine()

                ' Prints this structure's own UniqueIDHash, not the one inside
                ' NetworkNodeIdentification.
                sbuilder.AppendLine("UniqueIDHash:" & New String(Chr(9), 2) & UniqueIDHash.ToString())
                sbuilder.AppendLine("DriveIdentificationSupport:" & New String(Chr(9), 1) & DriveIdentificationSupport.ToString())
                ' UniqueDeviceIdentifier is printed only when drive identification is supported,
                ' so its 0 default never appears for devices without that support.
                If DriveIdentificationSupport Then
                    sbuilder.AppendLine("UniqueDeviceIdentifier:" & New String(Chr(9), 1) & UniqueDeviceIdentifier.ToString())
                End If
                ' SNetworkNodeIdentification.ToString returns only NetworkNumber, so the unique ID
                ' fields of that record do not show here.
                sbuilder.AppendLine("NetworkNodeIdentification:" & New String(Chr(9), 1) & NetworkNodeIdentification.ToString())

                ' Each address array is printed only when it is not Nothing; an empty array gives
                ' the label followed by an empty value.
                If Not (SendAddress Is Nothing) Then
                    sbuilder.AppendLine("SendAddress:" & New String(Chr(9), 2) & BitConverter.ToString(SendAddress))
                End If
                If Not (ReceiveAddress Is Nothing) Then
                    sbuilder.AppendLine("ReceiveAddress:" & New String(Chr(9), 2) & BitConverter.ToString(ReceiveAddress))
                End If
                If Not (SendAddressPPPMulticast Is Nothing) Then
                    sbuilder.AppendLine("SendAddressPPPMulticast:" & New String(Chr(9), 1) & BitConverter.ToString(SendAddressPPPMulticast))
                End If
                If Not (ReceiveAddressPPPMulticast Is Nothing) Then
                    ' This label is long enough that zero tabs are appended.
                    sbuilder.AppendLine("ReceiveAddressPPPMulticast:" & New String(Chr(9), 0) & BitConverter.ToString(ReceiveAddressPPPMulticast))
                End If
                If Not (ServiceAddress Is Nothing) Then
                    sbuilder.AppendLine("ServiceAddress:" & New String(Chr(9), 2) & BitConverter.ToString(ServiceAddress))
                End If

                sbuilder.AppendLine()

                sbuilder.AppendLine("SingleParamParameterization:" & New String(Chr(9), 1) & SingleParameterParameterization.ToString)

                sbuilder.AppendLine("PWMChannels:" & New String(Chr(9), 2) & PWMChannels.ToString())
                sbuilder.AppendLine("MFChannels:" & New String(Chr(9), 2) & MFChannels.ToString())
                sbuilder.AppendLine("SensorEnabled:" & New String(Chr(9), 2) & SensorEnabled.ToString())
                ' If the list is Nothing, ?.Count yields Nothing, the comparison and Not stay
                ' Nothing, and If treats that as False, so the block is skipped. With one or more
                ' items the comparison is False and Not makes it True.
                If Not (ExternalDeviceList?.Count < 1) Then
                    sbuilder.AppendLine("ExternalDeviceList:")
                    For Each DevItem In ExternalDeviceList
                        sbuilder.AppendLine(New String(Chr(9), 2) & DevItem.ToString)
                    Next
                End If

                sbuilder.AppendLine()

                If Not (ProductionInfo Is Nothing) Then
                    sbuilder.AppendLine("ProductionInfo:" & New String(Chr(9), 2) & BitConverter.ToString(ProductionInfo))
                End If
                ' An empty AdditionalInfo prints as a dash, the same as CustomStationID above.
                sbuilder.AppendLine("AdditionalInfo:" & New String(Chr(9), 2) & IIf((AdditionalInfo.ToString <> ""), AdditionalInfo.ToString(), "-"))

                Return sbuilder.ToString
            End Function

        End Structure

        ''' <summary>
        ''' One raw fault-memory entry, tagged with the device class and diagnostic version that
        ''' FaultNumber needs to decode Data.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        Structure StructFaultEntry
            Public DeviceClass As EnumDeviceClass
            Public CurrentFaultEntryNumber As Integer
            ''' <summary>
            ''' FaultNumber reads DiagVersion.Major for device classes other than XCP on CAN or LIN,
            ''' so this field must be set before the property is read for those classes.
            ''' </summary>
            Public DiagVersion As Version
            Public Data As Byte()

            ''' <summary>
            ''' Decoding depends on the class. For XCP on CAN it is byte 0. For XCP on LIN it is
            ''' byte 4, provided more than four bytes exist. Otherwise, with major version 0, only
            ''' 14- or 17-byte entries decode, as byte 0; with a higher major, two or more bytes
            ''' decode little-endian, e.g. {&amp;H34, &amp;H12, ...} gives &amp;H1234 = 4660.
            ''' Nothing, an empty array or any other shape yields 0, so 0 also means undecodable.
            ''' </summary>
            Public ReadOnly Property FaultNumber As Integer
                Get
                    If Not (Data Is Nothing) AndAlso (Data.Length > 0) Then
                        Select Case Me.DeviceClass
                            Case EnumDeviceClass.XCPOnCANDevices
                                Return CInt(Data(0))
                            Case EnumDeviceClass.XCPOnLINDevices
                                If Data.Length > 4 Then
                                    Return CInt(Data(4))
                                Else
                                    Return 0
                                End If
                            Case Else
                                If ((Me.DiagVersion.Major = 0) And ((Data.Length = 14) Or (Data.Length = 17))) Then
                                    Return CInt(Data(0))
                                ElseIf ((Me.DiagVersion.Major > 0) And (Data.Length >= 2)) Then
                                    Return (CInt(Data(1)) << 8) + Data(0)
                                Else
                                    Return 0
                                End If
                        End Select
                    End If
                    Return 0
                End Get
            End Property

        End Structure

        ''' <summary>
        ''' Node identity on the bus: a network number with its type, plus a unique ID in hashed,
        ''' 64-bit and raw byte form.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        Structure SNetworkNodeIdentification
            'Unique ID info
            Public ValidBitsInUniqueID As Integer
            Public NetworkNumber As UInt32
            Public NetworkSerialType As EnumNetworkNumberType
            Public UniqueIDHash As UInt32
            Public UniqueID As UInt64
            Public UniqueIDRawData() As Byte

            ''' <summary>
            ''' UniqueID is a UInt64 and holds at most 64 bits. When the device reports more valid
            ''' bits, e.g. 96, two nodes can end up with the same stored UniqueID, and this property
            ''' returns True.
            ''' </summary>
            Public ReadOnly Property UniqueIDDuplicatesPossible As Boolean
                Get
                    Return ValidBitsInUniqueID > 64
                End Get
            End Property

            ''' <summary>
            ''' Returns only NetworkNumber as decimal text; the unique ID fields are left out.
            ''' </summary>
            Public Overrides Function ToString() As String
                Return NetworkNumber.ToString()
            End Function
        End Structure

        ''' <summary>
        ''' Marked Flags, so the values combine with Or. NETWORKNUMBERTYPE_PARAMETER is 0 and is
        ''' therefore also what a value with no bits set reads as.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        <System.Flags()>
        Enum EnumNetworkNumberType
            NETWORKNUMBERTYPE_PARAMETER = &H0
            NETWORKNUMBERTYPE_UNIQUEIDHASH = &H1
            NETWORKNUMBERTYPE_NODE_NUMBER = &H2
        End Enum

        ''' <summary>
        ''' Each member is a distinct bit, so a mask such as PARAMETER_GLOBAL Or PARAMETER_ADAPTIVE
        ''' (1 + 4 = 5) names several parameter areas at once. The download, commit and parameter
        ''' read/write members take this type.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        <System.Flags()>
        Enum EnumParameterType
            PARAMETER_GLOBAL = 1
            PARAMETER_FACTORY_OR_PRODUCTION = 2
            PARAMETER_ADAPTIVE = 4
            PARAMETER_SYSTEM = 8
            PARAMETER_RUNTIME = &H10
            PARAMETER_HARDCODED = &H20
            PARAMETER_RUNTIME_ACL = &H40
        End Enum

        ''' <summary>
        ''' NOT_SUPPORTED is 0, which is both an unset field's value and what
        ''' StructVersionInfo.New(True) assigns.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        <System.Flags()>
        Enum EnumSingleParameterParameterization
            NOT_SUPPORTED = 0
            NATIVE = 1
            IMAGE_MERGE = 2
        End Enum

        ''' <summary>
        ''' Stored in one byte. USER_DEFINED takes the top value 255, well apart from CRC_32 (9).
        ''' GetChecksum takes this type ByRef, so an implementation can hand back the type it used.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        Enum EnumChecksumType As Byte
            NONE = 0
            ADD_11 = 1
            ADD_12 = 2
            ADD_14 = 3
            ADD_22 = 4
            ADD_24 = 5
            ADD_44 = 6
            CRC_16 = 7
            CRC_16_CCITT = 8
            CRC_32 = 9
            USER_DEFINED = 255
        End Enum

        ''' <summary>
        ''' UNKNOWN is 0, which is what an unset BusType field holds.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        Enum EnumBUSType
            UNKNOWN = 0
            UART = 1
            CAN = 2
            LIN = 3
            LL = 4
        End Enum

        ''' <summary>
        ''' UNKNOWN is 0; the following members number on implicitly, so CONNECTED is 1 and
        ''' DISCONNECTED is 2.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        Enum EnumDongleConnectionState
            UNKNOWN = 0
            CONNECTED
            DISCONNECTED
        End Enum

        ''' <summary>
        ''' UNKNOWN is 0 and VALID is implicitly 1.
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        Enum EnumDongleFormat
            UNKNOWN = 0
            VALID
        End Enum

        ''' <summary>
        ''' A byte-sized selector for the location-based Read and Write overloads. The values are
        ''' not contiguous: no member has 8, and the two production-test locations sit at &amp;H10
        ''' and &amp;H11, after FACTORY_PARAMETER (9) and LOGICDRIVE_ADAPTIVE (10).
        ''' </summary>
        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        Enum EnumDataLocation As Byte
            RAM = 0
            PARAMETER_GLOBAL = 1
            ID = 2
            PARAMETER_LOCAL = 3
            FAULT_MEMORY = 4                    ' Faults
            FLASH = 5
            PARAMETER_RUNTIME = 6
            EEPROM = 7
            PRODUCTION_TEST_PARAMETER = &H10
            PRODUCTION_TEST_RESULTS = &H11
            FACTORY_PARAMETER = 9
            LOGICDRIVE_ADAPTIVE = 10
        End Enum

        <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
        Enum EnumEndian
            ''' <summary>
            ''' UNKNOWN is -1 rather than 0, so a zeroed field reads as BigEndian.
            ''' </summary>
            UNKNOWN = -1
            BigEndian = 0
            LittleEndian = 1
        End Enum

#End Region

#Region "Methods"

        ''' <summary>
        ''' Shadows makes this declaration, and the other Shadows members below, hide any same-named
        ''' member inherited through IDevice, so calls through an IControlBox reference bind here.
        ''' </summary>
        Shadows Function InitSerialInterface() As SCommunicationError

        Shadows Function Connect() As SCommunicationError

        Shadows Function Disconnect() As SCommunicationError

        ''' <summary>
        ''' The lowest-level exchange, described by a send buffer and count and a receive buffer and
        ''' count. Both arrays are ByRef, so an implementation may replace either array object
        ''' instead of only filling it.
        ''' </summary>
        Function Command(ByRef aPacketToSend() As Byte,
                        ByVal iBytesToSend As Integer,
                        ByRef aPacketToReceive() As Byte,
                        ByVal iBytesToReceive As Integer) As SCommunicationError
        ''' <summary>
        ''' oErrorPacket is Optional and ByRef, so callers may leave it out or pass a variable to
        ''' receive error details; aReadData is ByRef, so the result may be a new array.
        ''' </summary>
        Function Read(ByVal EDataLocation As EnumDataLocation,
                        ByRef aReadData() As Byte,
                        ByVal lAddress As Long,
                        ByVal iBytesToRead As Integer,
                        Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError

        ''' <summary>
        ''' Matches the overload above and adds iReadChunkSize as an extra integer argument.
        ''' </summary>
        Function Read(ByVal EDataLocation As EnumDataLocation,
                        ByRef aReadData() As Byte,
                        ByVal lAddress As Long,
                        ByVal iBytesToRead As Integer,
                        ByVal iReadChunkSize As Integer,
                        Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError

        ''' <summary>
        ''' The address is typed [Enum], so any enumeration value compiles here; which enum values
        ''' are meaningful is up to the implementation.
        ''' </summary>
        Function ReadID(ByRef aReadData() As Byte,
                        ByVal lAddress As [Enum],
                        ByVal iBytesToRead As Integer,
                        Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError

        Function ReadID(ByRef aReadData() As Byte,
                        ByVal lAddress As [Enum],
                        ByVal iBytesToRead As Integer,
                        ByVal iReadChunkSize As Integer,
                        Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError

        ''' <summary>
        ''' Read memory.
        ''' </summary>
        ''' <param name="aReadData">Data to be read</param>
        ''' <param name="lAddress">Memory address</param>
        ''' <param name="iBytesToRead">Size of data to read in bytes.</param>
        ''' <returns>Communication error</returns>
        Function Read(ByRef aReadData() As Byte,
                      ByVal lAddress As Long,
                      ByVal iBytesToRead As Integer) As SCommunicationError

        ''' <summary>
        ''' oVersion is ByRef, so besides the data this overload can hand a Version back to the
        ''' caller.
        ''' </summary>
        Function Read(ByRef oVersion As Version,
                      ByRef aReadData() As Byte,
                      ByVal lAddress As Long,
                      ByVal iBytesToRead As Integer) As SCommunicationError

        ''' <summary>
        ''' Addresses data by parameter area and ID instead of by memory address, and passes a
        ''' caller-chosen bFirstRead flag along.
        ''' </summary>
        Function Read(ByVal EParameterType As EnumParameterType,
                            ByVal iParameterID As Integer,
                            ByRef aReadData() As Byte,
                            ByVal iBytesToRead As Integer,
                            ByVal bFirstRead As Boolean) As SCommunicationError

        ''' <summary>
        ''' aWriteData is ByVal, so the implementation cannot replace the caller's array, though it
        ''' can still change its elements.
        ''' </summary>
        Function Write(ByVal EDataLocation As EnumDataLocation,
                            ByVal aWriteData() As Byte,
                            ByVal lAddress As Long,
                            ByVal iBytesToWrite As Integer,
                            Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As SCommunicationError

        ''' <summary>
        ''' Write memory.
        ''' </summary>
        ''' <param name="aWriteData">Data to be written</param>
        ''' <param name="lAddress">Memory address</param>
        ''' <param name="iBytesToWrite">Size of data to write in bytes.</param>
        ''' <returns>Communication error</returns>
        Function Write(ByVal aWriteData() As Byte,
                       ByVal lAddress As Long,
                       ByVal iBytesToWrite As Integer) As SCommunicationError

        Function Write(ByVal oVersion As Version,
                       ByVal aWriteData() As Byte,
                       ByVal lAddress As Long,
                       ByVal iBytesToWrite As Integer) As SCommunicationError

        ''' <summary>
        ''' Unlike the matching parameter Read, this takes no byte count, and it passes a
        ''' bFirstWrite flag in place of bFirstRead.
        ''' </summary>
        Function Write(ByVal EParameterType As EnumParameterType,
                            ByVal iParameterID As Integer,
                            ByVal aWriteData() As Byte,
                            ByVal bFirstWrite As Boolean) As SCommunicationError

        Shadows Function IsAlive() As Boolean

        Function IsDongleConnected() As Boolean

        ''' <summary>
        ''' GetProductInfo and GetProductType map an EnumDevice back to product data; the next three
        ''' members go the other way, from product data to device and names.
        ''' </summary>
        Function GetProductInfo(ByVal oDevice As EnumDevice) As SProduct

        Function GetProductType(ByVal oDevice As EnumDevice) As enInternalProductType

        ''' <summary>
        ''' This and the two display-name lookups take the same triple (product type, variant, MF
        ''' channel count), matching the fields SDeviceDisplay pairs with a device.
        ''' </summary>
        Function GetDeviceType(ByVal oProdType As enInternalProductType, ByVal oProdVariant As enInternalProductVariant, ByVal iMFChannels As Integer) As EnumDevice

        Function GetDeviceDisplayName(ByVal oProdType As enInternalProductType, ByVal oProductVariant As enInternalProductVariant, ByVal iMFChannels As Integer) As String

        Function GetDongleDeviceDisplayName(ByVal oProdType As enInternalProductType, ByVal oProductVariant As enInternalProductVariant, ByVal iMFChannels As Integer) As String

        Function IsOnline() As Boolean

        Function SendBurst() As Boolean

        ''' <summary>
        ''' StructVersionInfo is a value type, so ByRef is how the filled record reaches the caller;
        ''' a ByVal parameter would only change a copy.
        ''' </summary>
        Function GetVersion(ByRef SVersionInfo As StructVersionInfo) As SCommunicationError

        Function IdentifyDrive() As SCommunicationError

        ''' <summary>
        ''' Type and checksum are both ByRef outputs; the address and block size give the memory
        ''' range as Long values.
        ''' </summary>
        Function GetChecksum(ByRef EChecksumType As EnumChecksumType, ByRef lCalculatedChecksum As Long, ByVal lAddress As Long, ByVal lBlockSize As Long) As SCommunicationError

        '' ++++++++++++++++++++++++++++++++++++++
        '' Multiple Parameter ( list parametrization )
        '' ++++++++++++++++++++++++++++++++++++++
        Function BeginParameterDownload() As SCommunicationError

        ''' <summary>
        ''' Same as the parameterless form, but it names the parameter area with an
        ''' EnumParameterType mask.
        ''' </summary>
        Function BeginParameterDownload(ParameterType As EnumParameterType) As SCommunicationError

        ''' <summary>
        ''' There are four ParameterCommit overloads, covering each combination of an optional
        ''' parameter area and an optional ByRef EnumXCPCommitError output; bAvoidS0 appears in all
        ''' of them.
        ''' </summary>
        Function ParameterCommit(ByVal bAvoidS0 As Boolean) As SCommunicationError

        Function ParameterCommit(ByVal ParameterType As EnumParameterType, ByVal bAvoidS0 As Boolean) As SCommunicationError

        Function ParameterCommit(ByVal bAvoidS0 As Boolean, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As SCommunicationError

        Function ParameterCommit(ByVal ParameterType As EnumParameterType, ByVal bAvoidS0 As Boolean, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As SCommunicationError

        '++++++++++++++++++++++++++++++++++++++
        ' Single Parameter
        '++++++++++++++++++++++++++++++++++++++
        Function SingleParameterCommit(ByVal EParameterType As EnumParameterType, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As SCommunicationError

        ''' <summary>
        ''' The single-parameter commit comes in two forms, with and without a ByRef commit error
        ''' output, mirroring the list-parametrization commits above.
        ''' </summary>
        Function SingleParameterCommit(ByVal EParameterType As EnumParameterType) As SCommunicationError

        Function SingleBeginParameterDownload(ByVal EParameterType As EnumParameterType) As SCommunicationError

        ''' <summary>
        ''' Two forms: this one takes a receive buffer, ByRef, with an expected byte count, while
        ''' the one-argument form below only sends.
        ''' </summary>
        Function UserCommand(ByVal aUserCommand() As Byte, ByRef aReceivedData() As Byte, ByVal iDataBytesToReceive As Integer) As SCommunicationError

        Function UserCommand(ByVal aCommand() As Byte) As SCommunicationError

        ''' <summary>
        ''' Returns a Long; the second overload adds an explicit timeout, in units the
        ''' implementation defines.
        ''' </summary>
        Function WaitForBytesReceived(ByVal iBytesToReceive As Integer) As Long

        Function WaitForBytesReceived(ByVal iBytesToReceive As Integer, ByVal iTimeout As Integer) As Long

        Function WriteInternalProductInfo(ByVal aInternalProductInfo() As Byte) As SCommunicationError

        Function WriteIUCharacteristic(ByVal aIUCharacteristic() As Byte) As SCommunicationError

        Function WriteHWCalibrationData(ByVal aHWCalibrationData() As Byte) As SCommunicationError

        Function SendS0ResetCommand() As SCommunicationError

        Function SendS0ReloadDefault() As SCommunicationError

        ''' <summary>
        ''' Restarts the device.
        ''' </summary>
        Function RestartDevice() As SCommunicationError

        Function ClearFaultMemory() As SCommunicationError

        Function ClearCurrents() As SCommunicationError

        Function ClearDriveStatistics() As SCommunicationError

        Function SetParametrizationTestMode() As SCommunicationError

        Function GetDeviceTypeName() As String

        Function EnterBootloader() As SCommunicationError

        Function EnterROMBootloader() As SCommunicationError

        Function GotoBootloader() As SCommunicationError

        ''' <summary>
        ''' A pair of bounds exposed by the implementation, alongside ReconnectAfterFlashing, which
        ''' returns a Long.
        ''' </summary>
        ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMin() As Integer

        ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMax() As Integer

        Function ReconnectAfterFlashing() As Long

        ''' <summary>
        ''' Both this method and the DeviceType property below return EnumDevice, and
        ''' GetDeviceClassEnum likewise pairs with DeviceClassType.
        ''' </summary>
        Function GetDeviceTypeEnum() As EnumDevice

        Function GetDeviceClassEnum() As EnumDeviceClass

        ReadOnly Property DeviceType() As EnumDevice

        ReadOnly Property DeviceClassType() As EnumDeviceClass

        Function ReadProductionData(ByRef sData As String) As SCommunicationError

        Function ReadProductionDataRaw(ByRef aData() As Byte) As SCommunicationError

        ''' <summary>
        ''' Obsolete without a message, so callers get a compiler warning; the ByRef overloads above
        ''' return an SCommunicationError instead of a bare string.
        ''' </summary>
        <Obsolete()>
        Function ReadProductionData() As String

        <Obsolete()>
        Function ReadProductionDataHexString() As String

        Function WriteProductionData(ByVal sProductionDataString As String) As SCommunicationError

        Function WriteProductionDataRaw(ByVal aData() As Byte) As SCommunicationError

        <Obsolete()>
        Function WriteProductionDataHexString(ByVal sProductionDataHexString As String) As SCommunicationError

        ''' <summary>
        ''' Returns its Version ByRef; StructFaultEntry.FaultNumber decodes differently depending on
        ''' DiagVersion.Major.
        ''' </summary>
        Function ReadFaultEntryDiagVersion(ByRef DiagVersion As Version) As SCommunicationError

        Function ReadNumberOfLoggedFaults(ByRef iLoggedFaults As Integer) As SCommunicationError

        ''' <summary>
        ''' ByRef, so the implementation can supply a new list object rather than only add to the
        ''' caller's.
        ''' </summary>
        Function ReadFaultEntries(ByRef SFaultEntries As List(Of StructFaultEntry)) As SCommunicationError

#End Region

    End Interface

End Namespace
