Imports Garrovik.LIN.Protocols

Namespace Garrovik.Communication

''' <summary>
''' Contract for one control box connection. Integer results follow the status convention in the
''' member docs, where 0 (ComSuccess) means success. Several members also return data or error
''' details through ByRef arguments.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Interface IControlBox

#Region "Enums"

    ''' <summary>
    ''' Definition of the read location when a read command should be executed from low level.
    ''' Aligned with the ControlBox
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute>
    Enum EnumDataLocation As Byte
        ''' <summary>
        ''' Not used...
        ''' </summary>
        RAM = &H0
        ''' <summary>
        ''' Read location is from parameter metadata (local or global)
        ''' </summary>
        PARAMETER_GLOBAL = &H1
        ''' <summary>
        ''' Read location is through ID
        ''' </summary>
        ID = &H2
        ''' <summary>
        ''' Not used
        ''' </summary>
        PARAMETER_LOCAL = &H3
        ''' <summary>
        ''' Read location is for the fault entries
        ''' </summary>
        FAULT_MEMORY = &H4
        ''' <summary>
        ''' Note for FM4 platform devices: There is no possibility to read the complete Flash memory address space due to
        ''' usage of caching data. The Runtime Parameter is needed to address the complete Flash memory.
        ''' Therefore keep this information in mind!
        ''' </summary>
        FLASH = &H5
        ''' <summary>
        ''' Read location is from parameter metadata (local or global), valid for runtime parameter data after parameters have been read from flash into RAM
        ''' </summary>
        PARAMETER_RUNTIME = &H6
        ''' <summary>
        ''' Read location is for the EEPROM memory area (for F+E rev. 8 or newer commands only)
        ''' </summary>
        EEPROM = &H7
        ''' <summary>
        ''' Write location for the production parameter data (to write "factory parameter" data).
        ''' The location can only be written through the serial interface. Once the serial number has been
        ''' written into the device, the "Production Test Parameter" location is no longer available.
        ''' </summary>
        PRODUCTION_TEST_PARAMETER = &H10
        ''' <summary>
        ''' For write commands only... If the write command was successful return value from
        ''' ControlBox will indicate that the test was (or would have been...) successful. This also
        ''' triggers the sort band verification code.
        ''' </summary>
        PRODUCTION_TEST_RESULTS = &H11
        ''' <summary>
        ''' These two are listed after PRODUCTION_TEST_PARAMETER but have lower values. Each value
        ''' is the location byte aligned with the control box, so keep the explicit numbers and
        ''' never renumber or sort them.
        ''' </summary>
        LOGICDRIVE_FACTORY = &H9
        LOGICDRIVE_ADAPTIVE = &HA
    End Enum

    ''' <summary>
    ''' Definitiojn of the parameter metadata type to be read
    ''' </summary>
    ''' <remarks>Aligned with ControlBox with F+E revision 8 or newer)</remarks>
    <System.ComponentModel.EditorBrowsableAttribute>
    <Flags>
    Enum EnumParameterType As Integer
        ''' <summary>
        ''' Each type is a single bit, so types can be combined, e.g. PARAMETER_GLOBAL Or
        ''' PARAMETER_RUNTIME = &amp;H11. Do not cast to or from EnumDataLocation: PARAMETER_RUNTIME
        ''' is &amp;H10 here but 6 there, and &amp;H10 there is PRODUCTION_TEST_PARAMETER.
        ''' </summary>
        PARAMETER_GLOBAL = &H1
        PARAMETER_FACTORY_OR_PRODUCTION = &H2
        PARAMETER_ADAPTIVE = &H4
        PARAMETER_SYSTEM = &H8
        PARAMETER_RUNTIME = &H10
    End Enum

    <System.ComponentModel.EditorBrowsableAttribute>
    Enum EnumChecksumType As Byte
        ''' <summary>
        ''' Codes run 0 to 9 without gaps, and USER_DEFINED sits apart at 255, the top of the Byte
        ''' range.
        ''' </summary>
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

    <System.ComponentModel.EditorBrowsableAttribute>
    <Flags>
    Enum EnumSerialNumberType
        ''' <summary>
        ''' The first member is 0 in a Flags enum, so HasFlag(SERIALNUMBERTYPE_PARAMETER) is True
        ''' for every value; test it with = instead. NetworkNodeIdentification compares with =, and
        ''' a combined value there falls through to 0.
        ''' </summary>
        SERIALNUMBERTYPE_PARAMETER = 0
        SERIALNUMBERTYPE_UNIQUEIDHASH = (1 << 0)
    End Enum

#End Region

    ''' <summary>
    ''' StructVersionInfo is a structure, so this property returns a copy. Setting a field on the
    ''' result does not change the stored value; assign a whole structure to change it.
    ''' </summary>
    Property ControlboxVersionInfo As StructVersionInfo

    ''' <summary>
    ''' Aligned with ControlBox
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsableAttribute>
    <System.Runtime.InteropServices.ComVisible(True)>
    Structure StructVersionInfo
        ''' <summary>
        ''' Version and device details as filled in by GetVersion. Copying the structure copies
        ''' field values only, so the List, the byte arrays and the Version objects stay shared
        ''' between copies.
        ''' </summary>
        Public DeviceClass As Garrovik.Communication.EnumDeviceClass
        Public MultiDeviceSupport As Boolean
        Public CANDevice As Boolean
        Public DeviceName As String
        Public DisplayName As String
        Public DeviceType As String
        Public InternalProductType As enInternalProductType
        Public ProductVariant As enInternalProductVariant
        Public ProductLine As Garrovik.Communication.EnumProductLine
        Public FirmwarePlatformType As Garrovik.Communication.EnumFWPlatformType
        ''' <summary>
        ''' Custom build number
        ''' </summary>
        ''' <remarks>Only used in special cases</remarks>
        Public FirmwareVersion As System.Version
        ''' <summary>
        ''' Firmware security level. 
        ''' </summary>
        ''' <remarks>A higher secret level contains an updated fix which is not available in earlier secret levels.</remarks>
        Public SecretLevel As Integer
        ''' <summary>
        ''' The OS version indicates the fixed part of the control box software... 
        ''' If ever a serious bug or issue needs to be fixed in all products of the product line
        ''' (for example LC5M, LC6, ESMART, Library...), a patch is applied to all control box
        ''' devices. This patch leads to an increase in software version (which is identical for the
        ''' whole product line) not in Firmware version (custom build number) which can be
        ''' different for customer specific products. 
        ''' </summary>
        ''' <remarks>The current minimum requirement is LC5 Classic (OS 1.2.0.3) </remarks>
        Public OSVersion As System.Version
        Public ConfigVersion As System.Version
        Public AdaptiveConfigVersion As System.Version
        Public FactoryConfigVersion As System.Version
        Public ModuleSupport As Boolean
        Public BLEFirmwareVersion As System.Version
        Public WIFIFirmwareVersion As System.Version
        Public ExternalDeviceList As List(Of SExtDeviceItem)
        Public UserCMDProtocolVersion As System.Version
        Public BootloaderVersion As System.Version
        Public DiagVersion As System.Version
        Public ProductionInfo As Byte()
        Public AdditionalInfo As String
        Public SendAddress As Byte()
        Public ReceiveAddress As Byte()
        Public NetworkNodeIdentification As SNetworkNodeIdentification
        ''' <summary>
        ''' Currently possible Branding values SIMPLICITY=0x2f
        ''' </summary>
        Public Branding As Integer

        Public PWMChannels As Integer
        Public MFChannels As Integer
        Public Endianess As enEndian

        Public SensorEnabled As Boolean

        Public Sub New(ByVal bInit As Boolean)
            If bInit Then
                Me.DeviceClass = Garrovik.Communication.EnumDeviceClass.None
                Me.MultiDeviceSupport = False
                Me.CANDevice = False
                Me.DeviceName = ""
                Me.DisplayName = ""
                Me.DeviceType = ""
                Me.InternalProductType = enInternalProductType.UNKNOWN
                Me.FirmwareVersion = New System.Version(0, 0, 0, 0)
                Me.SecretLevel = 0
                ' This is the same Version instance as FirmwareVersion. System.Version is
                ' immutable, so neither field can change the other through it.
                Me.ConfigVersion = Me.FirmwareVersion
                Me.FactoryConfigVersion = New System.Version(0, 0, 0, 0)
                Me.AdaptiveConfigVersion = New System.Version(0, 0, 0, 0)
                Me.ModuleSupport = False
                Me.BLEFirmwareVersion = New System.Version(0, 0, 0, 0)
                Me.WIFIFirmwareVersion = New System.Version(0, 0, 0, 0)
                Me.ExternalDeviceList = New List(Of SExtDeviceItem)
                ' This version has only two components, so ToString() gives "0.0" and Build and
                ' Revision are -1, unlike the four-part zero versions around it.
                Me.UserCMDProtocolVersion = New System.Version(0, 0)
                Me.OSVersion = New System.Version(0, 0, 0, 0)
                Me.BootloaderVersion = New System.Version(0, 0, 0, 0)
                Me.DiagVersion = New System.Version(0, 0, 0, 0)
                Me.ProductionInfo = New Byte() {}
                Me.ProductVariant = enInternalProductVariant.STANDARD
                Me.ProductLine = Garrovik.Communication.EnumProductLine.UNKNOWN
                Me.FirmwarePlatformType = Garrovik.Communication.EnumFWPlatformType.UNKNOWN
                Me.AdditionalInfo = ""
                Me.SendAddress = New Byte() {}
                Me.ReceiveAddress = New Byte() {}
                Me.NetworkNodeIdentification = New SNetworkNodeIdentification()
                Me.Branding = &HFFFF
                Me.PWMChannels = 0
                Me.MFChannels = 0
                Me.SensorEnabled = False
                ' Set explicitly because UNKNOWN is -1, not the enum default 0.
                Me.Endianess = enEndian.UNKNOWN
            End If
        End Sub
    End Structure


    ''' <summary>
    ''' if this class changes, the authorization for dongle programming can get lost! 
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute>
    Structure SNetworkNodeIdentification

        ''' <summary>
        ''' In older firmware versions, the NetworkNodeIdentification reflects the serial number of the device programmed and used on factory level.
        ''' This serial number could only be read on factory level.
        ''' In the newer firmware version, this serial number is replaced with a unique ID taken from the device. This applies to devices based on FM4 platform only (LC6).
        ''' </summary>
        Public ValidBitsInUniqueID As Integer

        ''' <summary>
        ''' UniqueID is a 64-bit ULong, so more than 64 valid bits cannot be held without loss. For
        ''' example, 96 valid bits gives True and exactly 64 gives False.
        ''' </summary>
        Public ReadOnly Property UniqueIDDuplicatesPossible As Boolean
            Get
                Return ValidBitsInUniqueID > 64
            End Get
        End Property

        ''' <summary>
        ''' Serial number which is programmed into parameter
        ''' </summary>
        Public NetworkSerial As UInteger
        Public NetworkSerialType As EnumSerialNumberType
        Public UniqueIDHash As UInteger
        Public UniqueID As ULong
        Public UniqueIDRawData As Byte()
        ''' <summary>
        ''' Picks the identifier by exact NetworkSerialType: either the parameter serial (a UInteger
        ''' widened to ULong) or UniqueID. Any other value, including a combination of both flags,
        ''' returns 0.
        ''' </summary>
        Public ReadOnly Property NetworkNodeIdentification As ULong
            Get
                Select Case Me.NetworkSerialType
                    Case EnumSerialNumberType.SERIALNUMBERTYPE_PARAMETER
                        Return Me.NetworkSerial
                    Case EnumSerialNumberType.SERIALNUMBERTYPE_UNIQUEIDHASH
                        Return Me.UniqueID
                    Case Else
                        Return 0
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Returns the decimal text of NetworkNodeIdentification, so an unmatched serial type
        ''' prints "0".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.NetworkNodeIdentification.ToString()
        End Function
    End Structure

    ''' <summary>
    ''' UNKNOWN is -1, so BigEndian = 0 and LittleEndian = 1. An uninitialised enEndian field
    ''' therefore reads as BigEndian, not UNKNOWN.
    ''' </summary>
    Enum enEndian
        UNKNOWN = -1
        BigEndian
        LittleEndian
    End Enum

    ''' <summary>
    ''' One fault memory entry stored as raw bytes. The fault number is decoded from Data according
    ''' to DeviceClass and DiagVersion.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute>
    Structure StructFaultEntry
        Public DeviceClass As Garrovik.Communication.EnumDeviceClass
        ''' <summary>
        ''' XCP-on-CAN entries take Data(0). Diag major 0 takes Data(0) only for 14 or 17 bytes.
        ''' Major above 0 reads a little-endian 16-bit value, e.g. Data = {&amp;H34, &amp;H12} gives
        ''' &amp;H1234 = 4660. Null or empty Data gives 0. For non-XCP entries with data,
        ''' DiagVersion must be set, because its Major is read.
        ''' </summary>
        ReadOnly Property FaultNumber As Integer
            Get
                If Me.Data IsNot Nothing AndAlso Me.Data.Length > 0 Then
                    Select Case Me.DeviceClass
                        Case Garrovik.Communication.EnumDeviceClass.XCPOnCANDevices
                            Return Me.Data(0)
                        Case Else
                            'Drives based on diag..
                            '(eBASIC AC drive short output 14 InfoByte, LIC01 short output 17 Info Byte)
                            If Me.DiagVersion.Major = 0 And (Me.Data.Length = 14 Or Me.Data.Length = 17) Then
                                Return Data(0)
                            ElseIf Me.DiagVersion.Major > 0 And Data.Length >= 2 Then
                                Return (CInt(Data(1)) << 8) + Data(0)
                            Else
                                ' Reached for major 0 with any other length, and for major above 0
                                ' with a single byte.
                                Return &H0 'don't care
                            End If
                    End Select
                Else
                    Return 0 'don't care
                End If
            End Get
        End Property
        Public CurrentFaultEntryNumber As Integer
        Public DiagVersion As Version
        Public Data As Byte()

    End Structure

#Region "Public Interface"

    Function InitSerialInterface() As Integer

    ''' <summary>
    ''' Prepares the ControlBox for communication (Initialization of ControlBox. Starting the communication timer etc.)
    ''' </summary>
    ''' <returns>ComSuccess = 0</returns>
    ''' <remarks></remarks>
    Function Connect() As Integer

    ''' <summary>
    ''' Disconnects from ControlBox (Terminates the communication timer and resets ControlBox and releases the serial port)
    ''' </summary>
    ''' <returns>ComSuccess = 0</returns>
    ''' <remarks></remarks>
    Function Disconnect() As Integer

    ''' <summary>
    ''' Executes a manual command towards to the controlbox 
    ''' </summary>
    ''' <param name="aPacketToSend">Frame to send</param>
    ''' <param name="iBytesToSend">Bytes to send</param>
    ''' <param name="aPacketToReceive">Receive byte array (reference)</param>
    ''' <param name="iBytesToReceive">Bytes to receive</param>
    ''' <returns>iResult</returns>
    ''' <remarks></remarks>
    Function Command(ByRef aPacketToSend() As Byte, iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, iBytesToReceive As Integer) As Integer

#Region "Unified Read"

    ''' <summary>
    ''' Read function
    ''' </summary>
    ''' <param name="EDataLocation">Read Location (for the read command) See <see cref="EnumDataLocation"/></param>
    ''' <param name="aReadData">Byte array for read data</param>
    ''' <param name="lAddress">Address to be read from </param>
    ''' <param name="iBytesToRead">How many bytes to read</param>
    ''' <param name="oErrorPacket">In case of error (timeout or global negative response) the packet is returned so appropriate errormessage can be displayed</param>
    ''' <returns><see cref="ComSuccess"/> = 0</returns>
    ''' <remarks>
    ''' <para>To be used from traceability with other locations than parameters (for parameter use read with parametertype)</para>
    ''' </remarks>
    Function Read(EDataLocation As EnumDataLocation, ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As Integer

    ''' <summary>
    ''' The ID is typed as System.Enum, so members such as enCBIDData can be passed without a cast.
    ''' The interface itself does not restrict which enum is given.
    ''' </summary>
    Function ReadID(ByRef aReadData() As Byte, lAddress As [Enum], iBytesToRead As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As Integer

    ''' <summary>
    ''' Read function for reading parameter from the ControlBox. <see cref="ComBusy"/>, the dialog is blocked during reading process...
    ''' <param name="aReadData">Byte array for read data </param>
    ''' <param name="lAddress">Address to be read</param>
    ''' <param name="iBytesToRead">Number of bytes to read</param>
    ''' </summary>
    Function Read(ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer) As Integer
    ''' <summary>
    ''' Read function to be used from application when version number increase is ok in file browser.
    ''' Works in combination with <see cref="StructVersionInfo"/> file and <see cref="Garrovik.Communication.CCommunication"/>
    ''' </summary>
    ''' <param name="oVersion">Version of communication </param>
    ''' <param name="aReadData">Byte array for read data </param>
    ''' <param name="lAddress">Address to be read</param>
    ''' <param name="iBytesToRead">Amount of data to read</param>
    ''' <returns></returns>
    Function Read(ByRef oVersion As Version, ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer) As Integer

    ''' <summary>
    ''' Reads by parameter ID rather than by address. EParameterType is a flags value, not the
    ''' location byte used by the address-based Read.
    ''' </summary>
    Function Read(EParameterType As EnumParameterType, iParameterID As Integer, ByRef aReadData() As Byte, iBytesToRead As Integer, bFirstRead As Boolean) As Integer

#End Region

#Region "Unified Write"
    ''' <summary>
    ''' Write function
    ''' </summary>
    ''' <param name="EDataLocation">See <see cref="EnumDataLocation"/></param>
    ''' <param name="aWriteData">Byte array for write data (data to be written)</param>
    ''' <param name="lAddress">Starting address for the write sequence</param>
    ''' <param name="iBytesToWrite">How many bytes to write</param>
    ''' <param name="oErrorPacket">In case of error (timeout or global negative response) the packet is returned so appropriate error message can be displayed</param>
    ''' <returns><see cref="ComSuccess"/> = 0</returns>
    ''' <remarks>1.0.2.6</remarks>
    Function Write(EDataLocation As EnumDataLocation, aWriteData() As Byte, lAddress As Long, iBytesToWrite As Integer, Optional ByRef oErrorPacket As ControlBox.SErrorPacket = Nothing) As Integer

    ''' <summary>
    ''' Write function for writing parameter to the ControlBox. <see cref="ComBusy"/>, the dialog is blocked during writing process...
    ''' <param name="aWriteData">byte array containing the data to be written</param>
    ''' <param name="lAddress">Address for the parameter data (Least significant byte first)</param>
    ''' <param name="iBytesToWrite">Number of bytes to write</param>
    ''' <remarks>Aligned with ControlBox ..But should not be used due to mismatch with other communication functions</remarks>
    ''' </summary>
    Function Write(aWriteData() As Byte, lAddress As Long, iBytesToWrite As Integer) As Integer

    ''' <summary>
    ''' Write function to be used from application when version number increase is ok in file browser.
    ''' Works in combination with <see cref="StructVersionInfo"/> file and <see cref="Garrovik.Communication.CCommunication"/>
    ''' </summary>
    ''' <param name="oVersion">Version of communication</param>
    ''' <param name="aWriteData">byte array for write data </param>
    ''' <param name="lAddress">Start address for the writevalue</param>
    ''' <param name="iBytesToWrite">Amount of bytes to be written</param>
    ''' <returns><see cref="ComSuccess"/> = 0</returns>
    ''' <remarks>1.0.6.8</remarks>
    Function Write(oVersion As Version, aWriteData() As Byte, lAddress As Long, iBytesToWrite As Integer) As Integer

    ''' <summary>
    ''' Counterpart of the ID-based Read. There is no byte-count argument, so the length is not
    ''' given separately from aWriteData.
    ''' </summary>
    Function Write(EParameterType As EnumParameterType, iParameterID As Integer, aWriteData() As Byte, bFirstWrite As Boolean) As Integer

#End Region

    ''' <summary>
    ''' Check if the ControlBox responds on status
    ''' </summary>
    ''' <returns><see cref="ComFalse"/></returns>
    ''' <remarks>1.0.2.6</remarks>
    Function IsAlive() As Boolean

    ''' <summary>
    ''' Returns if dongle is inserted and supplying power to ControlBox device
    ''' </summary>
    ''' <remarks>1.0.8.0</remarks>
    Function IsDongleConnected() As Boolean

    Function GetProductInfo(oDevice As EnumDevice) As SProduct

    Function GetProductType(oDevice As EnumDevice) As enInternalProductType

    Function GetDeviceType(oProdType As enInternalProductType, oProdVariant As enInternalProductVariant, iMFChannels As Integer) As EnumDevice

    Function GetDeviceDisplayName(oProdType As enInternalProductType, oProductVariant As enInternalProductVariant, iMFChannels As Integer) As String

    Function GetDongleDeviceDisplayName(oProdType As enInternalProductType, oProductVariant As enInternalProductVariant, iMFChannels As Integer) As String

    Function IsOnline() As Boolean

    ''' <summary>
    ''' Check to see if a burstmode command is present.
    ''' </summary>
    ''' <returns>Returns <see cref="ComTrue"/> if any burstmode command is present</returns>
    ''' <remarks>1.0.2.6, IS not checking for burst specifics...</remarks>
    Function SendBurst() As Boolean

    ''' <summary>
    ''' Getversion object
    ''' </summary>
    ''' <param name="SVersionInfo">The structure should include the information needed by the application</param>
    ''' <returns>When finished it returns the structure filled with following information:
    ''' <para><seealso cref="StructVersionInfo"/></para>
    ''' </returns>
    Function GetVersion(ByRef SVersionInfo As StructVersionInfo) As Integer

    ''' <summary>
    ''' Both the checksum type and lCalculatedChecksum are ByRef and may be changed by the call.
    ''' Pass variables: a constant or expression argument receives a temporary, and any update is
    ''' lost. The Long result holds a CRC_32 value up to &amp;HFFFFFFFF without going negative.
    ''' </summary>
    Function GetChecksum(ByRef EChecksumType As EnumChecksumType, ByRef lCalculatedChecksum As Long, lAddress As Long, lBlockSize As Long) As Integer

    ''' <summary>
    ''' Preparation for sending all parameters to the ControlBox (Parameter download to ControlBox. All local and global parameters)
    ''' </summary>
    ''' <returns><see cref="ComSuccess"/> = 0</returns>
    ''' <remarks>1.0.1.0</remarks>
    Function BeginParameterDownload() As Integer
    ''' <summary>
    ''' Preparation for sending parameters of a given type
    ''' </summary>
    ''' <param name="ParameterType"></param>
    ''' <returns><see cref="ComSuccess"/> = 0</returns>
    ''' <remarks>1.0.1.0</remarks>
    Function BeginParameterDownload(ParameterType As EnumParameterType) As Integer

    ''' <summary>
    ''' There are four overloads: with or without a parameter type, and with or without
    ''' oCommitError. Only the oCommitError forms return the XCP commit error detail alongside the
    ''' Integer status.
    ''' </summary>
    Function ParameterCommit(bAvoidS0 As Boolean) As Integer
    Function ParameterCommit(ParameterType As EnumParameterType, bAvoidS0 As Boolean) As Integer
    Function ParameterCommit(bAvoidS0 As Boolean, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As Integer 'XCP NRC
    Function ParameterCommit(ParameterType As EnumParameterType, bAvoidS0 As Boolean, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As Integer 'XCP NRC

    ''' <summary>
    ''' Writes the parameters from RAM to the EEPROM in the CB (global parmeters, F+S section and "all local parameters" = production parameters)
    ''' Independent on S0Begin, S0End parameter, but dependends on Requirement_S0_INI_Reset_Parameter_to_RX_TX_Channel
    ''' and updates S154_Parameter_in_EEPROM_Updated if necessary
    ''' </summary>
    ''' <returns><see cref="ComSuccess"/> = 0</returns>
    ''' <remarks>1.0.1.0</remarks>
    Function SingleParameterCommit(EParameterType As EnumParameterType) As Integer

    ''' <summary>
    ''' The command is implemented as is in ControlBox... NB Do not use overload of UserCommand with Error packet.
    ''' </summary>
    ''' <param name="aUserCommand">Command to send</param>
    ''' <param name="aReceivedData">Array for storing the response</param>
    ''' <param name="iDataBytesToReceive">Bytes to be expected in respone</param>
    ''' <returns><see cref="ComSuccess"/> = 0</returns>
    ''' <remarks>1.0.1.0 Aligned with ControlBox</remarks>
    Function UserCommand(aUserCommand() As Byte, ByRef aReceivedData() As Byte, iDataBytesToReceive As Integer) As Integer

    ''' <summary>
    ''' This form has no receive buffer, so any response data is not handed back to the caller. Use
    ''' the three-argument form when the response is needed.
    ''' </summary>
    Function UserCommand(aCommand() As Byte) As Integer

    Function WaitForBytesReceived(iBytesToReceive As Integer) As Long
    Function WaitForBytesReceived(iBytesToReceive As Integer, iTimeout As Integer) As Long

    ''' <summary>
    ''' Command to write SW revision into factory section of parameter. (Not committed, just stored in RAM... to save: ParamCommit())
    ''' </summary>
    ''' <param name="aInternalProductInfo"></param>
    ''' <returns></returns>
    ''' <remarks>1.0.1.0 Aligned with ControlBox</remarks>
    Function WriteInternalProductInfo(aInternalProductInfo() As Byte) As Integer

    Function WriteIUCharacteristic(aIUCharacteristic() As Byte) As Integer

    Function WriteHWCalibrationData(aHWCalibrationData As Byte()) As Integer

    Function SendS0ResetCommand() As Integer

    Function SendS0ReloadDefault() As Integer

    Function ClearFaultMemory() As Integer

    Function ClearCurrents() As Integer

    Function ClearDriveStatistics() As Integer

    Function SetParametrizationTestMode() As Integer

    ''' <summary>
    ''' Aligned with ControlBox
    ''' </summary>
    ''' <returns>Product name as string or <see cref="ControlBoxXCP.EnumOldComError"/> if there is an error (high byte) plus command (low byte)</returns>
    ''' <remarks>1.0.0.4</remarks>
    Function GetDeviceTypeName() As String

    ''' <summary>
    ''' Enter bootloader without the waiting time
    ''' </summary>
    ''' <returns>Error value if an error occured when trying to enter Bootlaoder</returns>
    ''' <remarks>1.0.4.1</remarks>
    Function EnterBootloader() As Integer

    ''' <summary>
    ''' Enter bootloader without the waiting time
    ''' </summary>
    ''' <returns>Error value if an error occured when trying to enter Bootlaoder</returns>
    ''' <remarks>1.0.4.1</remarks>
    Function GotoBootloader() As Integer

    Function GetDeviceTypeEnum() As EnumDevice
    Function GetDeviceClassEnum() As EnumDeviceClass

    Function ReadProductionData() As String
    Function ReadProductionDataHexString() As String
    Function WriteProductionData(sProductionDataString As String) As Integer
    ''' <summary>
    ''' StructFaultEntry.FaultNumber reads DiagVersion.Major for non-XCP entries, so entries need a
    ''' diag version before their numbers can be decoded.
    ''' </summary>
    Function ReadFaultEntryDiagVersion(ByRef DiagVersion As Version) As Integer
    Function ReadNumberOfLoggedFaults() As Integer
    ''' <summary>
    ''' The list is passed ByRef, so the implementation may fill the given instance or replace it.
    ''' </summary>
    Function ReadFaultEntries(ByRef SFaultEntries As List(Of StructFaultEntry)) As Integer

    ''' <summary>
    ''' Classification key for a device. The five-argument constructor chains through Me.New with
    ''' MultiDeviceSupport False; only the six-argument form can set it True.
    ''' </summary>
    Structure SDeviceClassification
        Public InternalProductType As enInternalProductType
        Public DeviceClass As EnumDeviceClass
        Public DeviceType As EnumDevice
        Public MultiDeviceSupport As Boolean
        Public ProductLine As EnumProductLine
        Public FirmwarePlatformType As EnumFWPlatformType
        Public Sub New(oDeviceClass As EnumDeviceClass, oProductType As enInternalProductType, oDeviceType As EnumDevice, oProductLine As EnumProductLine, oFirmwarePlatformType As EnumFWPlatformType)
            Me.New(oDeviceClass, oProductType, oDeviceType, oProductLine, oFirmwarePlatformType, False)
        End Sub
        Public Sub New(oDeviceClass As EnumDeviceClass, oProductType As enInternalProductType, oDeviceType As EnumDevice, oProductLine As EnumProductLine, oFirmwarePlatformType As EnumFWPlatformType, bMultiDeviceSupport As Boolean)
            Me.DeviceClass = oDeviceClass
            Me.InternalProductType = oProductType
            Me.DeviceType = oDeviceType
            Me.ProductLine = oProductLine
            Me.FirmwarePlatformType = oFirmwarePlatformType
            Me.MultiDeviceSupport = bMultiDeviceSupport
        End Sub
    End Structure

    Structure SProduct
        Public InternalProductType As enInternalProductType
        Public ProductVariants As List(Of enInternalProductVariant)
        ''' <summary>
        ''' The given list is stored as a reference, not copied. Later changes to it by the caller
        ''' show through ProductVariants.
        ''' </summary>
        Public Sub New(oProductType As enInternalProductType, lstProductVariants As List(Of enInternalProductVariant))
            Me.InternalProductType = oProductType
            Me.ProductVariants = lstProductVariants
        End Sub
    End Structure

    Structure SDeviceDisplay
        Public DeviceType As EnumDevice
        Public DisplayName As String
        Public DongleDisplayName As String
        Public MFChannels As Integer

        Public Sub New(oDeviceType As EnumDevice, iNumberOfMFChannels As Integer, sDisplayName As String, sDongleDisplayName As String)
            Me.DeviceType = oDeviceType
            Me.DisplayName = sDisplayName
            Me.DongleDisplayName = sDongleDisplayName
            Me.MFChannels = iNumberOfMFChannels
        End Sub

        ''' <summary>
        ''' Without a channel count, MFChannels is 0.
        ''' </summary>
        Public Sub New(oDeviceType As EnumDevice, sDisplayName As String, sDongleDisplayName As String)
            Me.DeviceType = oDeviceType
            Me.DisplayName = sDisplayName
            Me.DongleDisplayName = sDongleDisplayName
            Me.MFChannels = 0
        End Sub
    End Structure

    ''' <summary>
    ''' One entry of ExternalDeviceList. The parameterless default leaves both versions Nothing.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute>
    Structure SExtDeviceItem
        Public InternalProductType As enAllInternalProductType
        Public FWVersion As Version
        Public ConfigVersion As Version
        Public Sub New(ByVal iInternalProductType As enAllInternalProductType, ByVal oFWVersion As Version, ByVal oConfigVersion As Version)
            Me.InternalProductType = iInternalProductType
            Me.FWVersion = oFWVersion
            Me.ConfigVersion = oConfigVersion
        End Sub
        Public Overrides Function ToString() As String
            Return "ProdType: " & Me.InternalProductType.ToString() & " FW-Rev. " & Convert.ToString(Me.FWVersion) & " Config-Rev. " & Convert.ToString(Me.ConfigVersion)
        End Function
    End Structure

#End Region

End Interface
End Namespace
