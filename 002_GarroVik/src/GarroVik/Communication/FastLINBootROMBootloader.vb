Namespace Garrovik.Communication
''' <summary>Specific bootloader class representing a bootloader of a FastLIN BootROM.</summary> 
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> Public Class FastLINBootROMBootloader
    Inherits UnknownBootloader


#Region "Enums and structs"

    ''' <summary>Enums available for BSL Phase I and II.</summary>
    Public Enum EnumFastLINBSLPhase
        ''' <summary>Identifies the Fast LIN Bootloader Phase I string</summary>
        PHASE_I
        ''' <summary>Identifies the Fast LIN Bootloader Phase II string</summary>
        PHASE_II
    End Enum

    ''' <summary>Enums available for BSL communication modes</summary>
    Public Enum EnumFastLINBSLCommunicationMode As Byte
        ''' <summary>Identifies the Mode 0</summary>
        Mode0 = &H0
        ''' <summary>Identifies the Mode 1</summary>
        Mode1 = &H1
        ''' <summary>Identifies the Mode 2</summary>
        Mode2 = &H2
        ''' <summary>Identifies the Mode 3</summary>
        Mode3 = &H3
        ''' <summary>Identifies the Mode 4</summary>
        Mode4 = &H4
        ''' <summary>Identifies the Mode 6</summary>
        Mode6 = &H6
        ''' <summary>Identifies the Mode A</summary>
        ModeA = &HA
    End Enum

    ''' <summary>Enums available for Error Packet Code</summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> Public Enum EnumErrorPacketCode As Byte
        ''' <summary>Acknowledge</summary>
        C_ACKNOWLEDGE = &H50
        ''' <summary>Block Type Code Error</summary>
        C_BLOCKTYPE_ERROR = &HFF
        ''' <summary>Block Checksum Error</summary>
        C_CHECKSUM_ERROR = &HFE
        ''' <summary>Protection Error</summary>
        C_PROTECTION_ERROR = &HFD
        ''' <summary>Combined Offset Error</summary>
        C_COMBINED_OFFSET_ERROR = &HFB
        ''' <summary>ID Offset Error</summary>
        C_ID_OFFSET_ERROR = &HFA
        ''' <summary>In-Page Offset Error</summary>
        C_IN_PAGE_OFFSET_ERROR = &HF9
    End Enum

    ''' <summary>Structure for Chip ID data</summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> Public Structure StructChipID
        Public SFR_ID As Byte
        Public CHIP_ID2 As Byte
        Public CHIP_ID1 As Byte
        Public CHIP_ID0 As Byte

        ''' <summary>Enum for Chip Id package type (ref to Chip Id 0 register)</summary> 
        Public PKG_TYPE As EnumChipID_PKG_TYPE
        ''' <summary>Enum for DMA (ref to Chip Id 0 register)</summary> 
        Public DMA As Boolean
        ''' <summary>Enum for Drive Phases (ref to Chip Id 0 register)</summary> 
        Public Phases As EnumChipID_Phases
        ''' <summary>Enum for OPAMP (ref to Chip Id 0 register)</summary> 
        Public OP_AMP As Boolean
        ''' <summary>Enum for Chip Id Max Frequency (ref to Chip Id 0 register)</summary> 
        Public MaxFrequency As EnumChipID_Max_Freq
        ''' <summary>Reserved field</summary> 
        Public Reserved_ChipID0 As Boolean
        ''' <summary>Enum for EEPROM_Size (ref to Chip Id 1 register)</summary> 
        Public EEPROM_Size As EnumChipID_EEPROM_Size
        ''' <summary>Enum for NVM Size (ref to Chip Id 1 register)</summary> 
        Public NVM_Size As EnumChipID_NVM_Size
        ''' <summary>Enum for Variant Id (ref to Chip Id 2 register)</summary> 
        Public VariantID As Integer
        ''' <summary>Enum for RAM Id (ref to Chip Id 2 register)</summary> 
        Public RAMID As EnumChipID_RAM_ID
        ''' <summary>Enum for Reserved (ref to Chip Id 2 register)</summary> 
        Public Reserved_ChipID2 As Integer

        Public Sub New(ByVal bSFR_ID As Byte, ByVal bCHIP_ID2 As Byte, ByVal bCHIP_ID1 As Byte, ByVal bCHIP_ID0 As Byte)
            SFR_ID = bSFR_ID
            CHIP_ID2 = bCHIP_ID2
            CHIP_ID1 = bCHIP_ID1
            CHIP_ID0 = bCHIP_ID0
            ' The derived fields are filled only by parseData. Changing the raw bytes later needs
            ' another call, and a default-constructed struct stays all zero.
            parseData()
        End Sub

        ''' <summary>
        ''' Bit layout. ID0: bits 0-1 package, bit 2 DMA, bit 3 phases, bit 4 op-amp, bits 5-6 max
        ''' frequency, bit 7 reserved. ID1: low nibble EEPROM, high nibble NVM. ID2: low nibble
        ''' variant, bits 4-5 RAM, bits 6-7 reserved. Example: ID0 = 0x6C gives VQFN_48, DMA, three
        ''' phases, no op-amp and FREQ_40MHZ.
        ''' </summary>
        Public Sub parseData()
            'Converting CHIP_ID0 register data into Enum values (Chip ID0 register)
            PKG_TYPE = CType(CHIP_ID0 And &H3, EnumChipID_PKG_TYPE)
            DMA = ((CHIP_ID0 And &H4) >> 2) <> 0
            Phases = CType(((CHIP_ID0 And &H8) >> 3), EnumChipID_Phases)
            OP_AMP = ((CHIP_ID0 And &H10) >> 4) <> 0
            MaxFrequency = CType(((CHIP_ID0 And &H60) >> 5), EnumChipID_Max_Freq)
            Reserved_ChipID0 = ((CHIP_ID0 And &H80) >> 7) <> 0

            'Converting CHIP_ID1 register data into Enum values (Chip ID1 register)
            EEPROM_Size = CType((CHIP_ID1 And &HF), EnumChipID_EEPROM_Size)
            ' Both nibbles cover 0-15, and both size enums name all sixteen values. The one-bit
            ' and two-bit fields are likewise fully covered by their enums, so no cast here yields
            ' an unnamed value.
            NVM_Size = CType(((CHIP_ID1 And &HF0) >> 4), EnumChipID_NVM_Size)

            'Converting CHIP_ID2 register data into Enum values (Chip ID2 register)
            VariantID = (CHIP_ID2 And &HF)
            RAMID = CType(((CHIP_ID2 And &H30) >> 4), EnumChipID_RAM_ID)
            Reserved_ChipID2 = (CHIP_ID2 And &HC0) >> 6
        End Sub

    End Structure

    ''' <summary>Enums available for Chip ID reading (ref to Chip Id 0 and 1 registers)</summary> 
    Public Enum EnumChipID_PKG_TYPE
        VQFN_48 = &H0
        RESERVED01 = &H1
        RESERVED10 = &H2
        RESERVED11 = &H3
    End Enum
    ''' <summary>Enums available for Chip ID reading (ref to Chip Id 0 registers)</summary> 
    Public Enum EnumChipID_Phases As Integer
        BRIDGEDRIVER_PHASES_2 = &H0
        BRIDGEDIRVER_PHASES_3 = &H1
    End Enum
    ''' <summary>Enums available for Chip ID reading (ref to Chip Id 0 registers)</summary> 
    Public Enum EnumChipID_Max_Freq As Integer
        RESERVED = &H0
        FREQ_20MHZ = &H1
        FREQ_24MHZ = &H2
        FREQ_40MHZ = &H3
    End Enum
    ''' <summary>Enums available for Chip ID reading (ref to Chip Id 1 registers)</summary> 
    Public Enum EnumChipID_EEPROM_Size As Integer
        ''' <summary>
        ''' The value times 4 kB gives the EEPROM size; for example, 0x3 is 12 kB.
        ''' </summary>
        EEPROM_SIZE_0Kbyte = &H0
        EEPROM_SIZE_4Kbyte = &H1
        EEPROM_SIZE_8Kbyte = &H2
        EEPROM_SIZE_12Kbyte = &H3
        EEPROM_SIZE_16Kbyte = &H4
        EEPROM_SIZE_20Kbyte = &H5
        EEPROM_SIZE_24Kbyte = &H6
        EEPROM_SIZE_28Kbyte = &H7
        EEPROM_SIZE_32Kbyte = &H8
        EEPROM_SIZE_36Kbyte = &H9
        EEPROM_SIZE_40Kbyte = &HA
        EEPROM_SIZE_44Kbyte = &HB
        EEPROM_SIZE_48Kbyte = &HC
        EEPROM_SIZE_52Kbyte = &HD
        EEPROM_SIZE_56Kbyte = &HE
        EEPROM_SIZE_60Kbyte = &HF
    End Enum
    ''' <summary>Enums available for Chip ID reading (ref to Chip Id 1 registers)</summary> 
    Public Enum EnumChipID_NVM_Size As Integer
        ''' <summary>
        ''' Not linear: sizes rise in 4 kB steps within groups of four, with 16 kB jumps (36 to 52,
        ''' 64 to 84, 96 to 116). Look sizes up by member rather than computing them.
        ''' </summary>
        NVM_SIZE_24Kbyte = &H0
        NVM_SIZE_28Kbyte = &H1
        NVM_SIZE_32Kbyte = &H2
        NVM_SIZE_36Kbyte = &H3
        NVM_SIZE_52Kbyte = &H4
        NVM_SIZE_56Kbyte = &H5
        NVM_SIZE_60Kbyte = &H6
        NVM_SIZE_64Kbyte = &H7
        NVM_SIZE_84Kbyte = &H8
        NVM_SIZE_88Kbyte = &H9
        NVM_SIZE_92Kbyte = &HA
        NVM_SIZE_96Kbyte = &HB
        NVM_SIZE_116Kbyte = &HC
        NVM_SIZE_120Kbyte = &HD
        NVM_SIZE_124Kbyte = &HE
        NVM_SIZE_128Kbyte = &HF
    End Enum
    ''' <summary>Enums available for Chip ID reading (ref to Chip Id 2 registers)</summary> 
    Public Enum EnumChipID_RAM_ID As Integer
        ''' <summary>
        ''' Codes 0 and 3 both stand for 3 kB.
        ''' </summary>
        RAM_ID_3kB = &H0
        RAM_ID_4kB = &H1
        RAM_ID_6kB = &H2
        RAM_ID_3kB_1 = &H3
    End Enum

    ''' <summary>Enums available for Transfer Block Type</summary>
    Public Enum EnumTransferBlockType As Byte
        ''' <summary>Header Data Block</summary>
        HEADER = &H0
        ''' <summary>Data Block</summary>
        DATA = &H1
        ''' <summary>eor eot Data Block</summary>
        EOT = &H2
    End Enum

    ''' <summary>Enums available for Option Byte (Mode A)</summary>
    Public Enum EnumOptionModeA As Byte
        ''' <summary>
        ''' Sent in byte 6 of a Mode A frame; the value selects the command branch in
        ''' PerformPhaseII_ModeA.
        ''' </summary>
        GET_CHIP_ID = &H0
        NVM_PAGE_CHECKSUM_CHECK = &H10
        NVM_MASS_CHECKSUM_CHECK = &H18
        PAGE_100TP_CHECKSUM_CHECK = &H50
        NVM_PAGE_READ = &HC0
        PAGE_100TP_READ = &HF0
    End Enum

    ''' <summary>Enums available for Option Byte (Mode 6)</summary>
    Public Enum EnumOptionMode6_NVMType As Byte
        ''' <summary>
        ''' Shifted into bit 7 of the Mode 6 password byte.
        ''' </summary>
        NVM_Linearly = &H0
        NVM_Non_Linearly_And_Linearly = &H1
    End Enum

    ''' <summary>Enums available for Option Byte (Mode 4)</summary>
    Public Enum EnumOptionMode4 As Byte
        ''' <summary>
        ''' Sent in byte 6 of the Mode 4 frame.
        ''' </summary>
        NVM_PAGE_ERASE = &H0
        NVM_SECTOR_ERASE = &H40
        NVM_MASS_ERASE = &HC0
    End Enum

    ''' <summary>Enums available for Option Byte (Mode 0)</summary>
    Public Enum EnumOptionMode0 As Byte
        RAM_DOWNLOAD = &H0
        ''' <summary>
        ''' This value also forces the RAM address to RAM_PRELOADING_100TP_ADDRESS_OFFSET and limits
        ''' the data to 127 bytes.
        ''' </summary>
        RAM_CONFIGURATION_SECTOR_DOWNLOAD = &HF0
    End Enum

    ''' <summary>Enums available for selecting the Pass/Fail identificator</summary>
    Public Enum EnumPassFailIdentifator As Byte
        ''' <summary>Pass</summary>
        Pass = &H0
        ''' <summary>Fail</summary>
        Fail = &H80
    End Enum

    ''' <summary>Enums available for selecting Configuration Sector Page (Mode 0)</summary>
    Public Enum EnumConfigurationSectorPage As Byte
        ''' <summary>
        ''' Sent as byte 5 of a Mode 0 header, byte 2 of a 100TP checksum frame and byte 5 of a
        ''' 100TP read frame.
        ''' </summary>
        PAGE1_100TP = &H11
        PAGE2_100TP = &H12
        PAGE3_100TP = &H13
        PAGE4_100TP = &H14
        PAGE5_100TP = &H15
        PAGE6_100TP = &H16
        PAGE7_100TP = &H17
        PAGE8_100TP = &H18
    End Enum

    ''' <summary>Structure for 100TP data to be written to RAM</summary>
    Public Structure StructCSPageData
        ''' <summary>
        ''' WriteCSPageData packs these in list order as offset/data pairs after a count byte.
        ''' </summary>
        Public AddressOffset As Byte
        Public DataByte As Byte
    End Structure
#End Region

#Region "Constants"
    ''' <summary>
    ''' Sent during Phase I; a single reply byte is expected.
    ''' </summary>
    Private Const C_TESTBYTE As Byte = &H80

    ''' <summary>
    ''' Timeouts are in milliseconds, applied through ReadTimeout and restored at the end of each
    ''' call.
    ''' </summary>
    Private Const PHASE_I_SYNC_WAIT_TIME As Integer = 100
    Private Const PHASE_II_DEFAULT_TIME As Integer = 50
    Private Const PHASE_II_NVM_MASS_CHECKSUM_CHECK_TIME As Integer = 150
    ''' <summary>
    ''' Sectors are 4096 bytes; 0x20 pages per sector times 128 bytes gives the same 4096.
    ''' </summary>
    Private Const NVM_SECTOR_SIZE As Integer = &H1000
    ''' <summary>
    ''' NVM_PAGE_SIZE and CS_PAGE_100TP_PAGE_SIZE are both 128. Mode A, Mode 2 and the alignment
    ''' helper use the latter for NVM pages, so the two must stay equal.
    ''' </summary>
    Private Const NVM_PAGE_SIZE As Integer = &H80

    ''' <summary>
    ''' This is the codeflash base. Mode A addresses are sent relative to it, and every Phase II
    ''' range check rejects anything below it.
    ''' </summary>
    Private Const NVM_STARTING_ADDRESS_NSA As Integer = &H11000000

    ''' <summary>
    ''' Also used as the 1024 multiplier that turns the NVM_Device_Size kB count into bytes in
    ''' NVM_Number_of_Sectors.
    ''' </summary>
    Private Const RAM_PRELOADING_100TP_ADDRESS_OFFSET As Integer = &H400
    Private Const CS_PAGE_100TP_PAGE_SIZE As Integer = &H80
    Private Const NVM_NUMBER_OF_PAGES_PER_SECTOR As Integer = &H20

#End Region

    ''' <summary>
    ''' Set only by the constructors that take an address offset; otherwise it stays 0.
    ''' </summary>
    Private oCurrentAddressOffset As Byte = 0

#Region "Public" 'Byte components: <Byte 2><Byte 1><Byte 0>

#Region "External NVM Definitions"

    ''' <summary>Enum for definition of NVM size for devices</summary>
    Public Enum EnumNVMSizes As Integer
        ''' <summary>36kB NVM memory</summary>
        NVM_SIZE_36kB = 36
        ''' <summary>64kB NVM memory</summary>
        NVM_SIZE_64kB = &H40
        ''' <summary>128kB NVM memory</summary>
        NVM_SIZE_128kB = &H80
    End Enum

    'Flash and NVM sizes and borders for Piston Devices
#Region "PISTON NVM Definitions"

    ''' <summary>Enum to define NVM sizes (linear, starting at 0)</summary>
    Public Enum EnumNVM_CFLASH_LinearSize As Integer
        ''' <summary>36kB NVM memory</summary>
        NVM_CODEFLASH_SIZE_36kB = &H8000
        ''' <summary>64kB NVM memory</summary>
        NVM_CODEFLASH_SIZE_64kB = &HF000
        ''' <summary>128kB NVM memory</summary>
        NVM_CODEFLASH_SIZE_128kB = &H1F000
    End Enum

    ''' <summary>Enum to define NVM sizes (by address space)</summary>
    Public Enum EnumNVM_DFLASH_Size As Integer
        ''' <summary>36kB NVM memory</summary>
        NVM_DATAFLASH_SIZE_36kB = &H11008000
        ''' <summary>64kB NVM memory</summary>
        NVM_DATAFLASH_SIZE_64kB = &H1100F000
        ''' <summary>128kB NVM memory</summary>
        NVM_DATAFLASH_SIZE_128kB = &H1101F000
    End Enum

    ''' <summary>Property to get the NVM size of the currently connected piston device (in Bytes)</summary>
    Public Property NVM_Device_Size As EnumNVMSizes = EnumNVMSizes.NVM_SIZE_128kB

    ''' <summary>Property to get the NVM (dataflash) end address of the currently connected piston device (in Bytes)</summary>
    Public ReadOnly Property NVM_DataFlash_End_Address As Integer
        Get
            Return NVM_DataFlash_Starting_Address + NVM_DataFlash_Size - 1
        End Get
    End Property

    ''' <summary>Property to get the NVM end address of the currently connected piston device (in Bytes)</summary>
    Public ReadOnly Property NVM_End_Address As Integer
        Get
            ' Every Phase II range check uses this inclusive end.
            Return NVM_DataFlash_End_Address
        End Get
    End Property

    ''' <summary>Property to get the NVM (dataflash) size of the currently connected piston device (in Bytes)</summary>
    Public ReadOnly Property NVM_DataFlash_Size As Integer

        Get
            Dim iReturnValue As Integer

            Select Case NVM_Device_Size
                Case EnumNVMSizes.NVM_SIZE_36kB
                    iReturnValue = CInt(EnumNVMSizes.NVM_SIZE_36kB) * 1024 - CInt(EnumNVM_CFLASH_LinearSize.NVM_CODEFLASH_SIZE_36kB)
                Case EnumNVMSizes.NVM_SIZE_64kB
                    iReturnValue = CInt(EnumNVMSizes.NVM_SIZE_64kB) * 1024 - CInt(EnumNVM_CFLASH_LinearSize.NVM_CODEFLASH_SIZE_64kB)
                Case EnumNVMSizes.NVM_SIZE_128kB
                    iReturnValue = CInt(EnumNVMSizes.NVM_SIZE_128kB) * 1024 - CInt(EnumNVM_CFLASH_LinearSize.NVM_CODEFLASH_SIZE_128kB)
                Case Else
                    iReturnValue = 0
            End Select

            Return iReturnValue
        End Get
    End Property

    ''' <summary>Property to get the NVM (dataflash) starting address (NSA) of the currently connected piston device (in Bytes)</summary>
    Public ReadOnly Property NVM_DataFlash_Starting_Address As Integer
        Get
            Dim iReturnValue As Integer

            Select Case NVM_Device_Size
                Case EnumNVMSizes.NVM_SIZE_36kB
                    iReturnValue = EnumNVM_DFLASH_Size.NVM_DATAFLASH_SIZE_36kB
                Case EnumNVMSizes.NVM_SIZE_64kB
                    iReturnValue = EnumNVM_DFLASH_Size.NVM_DATAFLASH_SIZE_64kB
                Case EnumNVMSizes.NVM_SIZE_128kB
                    iReturnValue = EnumNVM_DFLASH_Size.NVM_DATAFLASH_SIZE_128kB
                Case Else
                    iReturnValue = 0
            End Select

            Return iReturnValue
        End Get
    End Property

    ''' <summary>Property to get the NVM (codeflash) starting address (NSA) of the currently connected piston device (in Bytes)</summary>
    Public ReadOnly Property NVM_Starting_Address As Integer
        Get
            ' Always the fixed NSA, whatever NVM_Device_Size is.
            Return NVM_STARTING_ADDRESS_NSA
        End Get
    End Property

    ''' <summary>Property to get the NVM codeflash size of the currently connected piston device (in Bytes)</summary>
    Public ReadOnly Property NVM_CodeFlash_Size As Integer
        Get
            Dim iReturnValue As Integer

            Select Case NVM_Device_Size
                Case EnumNVMSizes.NVM_SIZE_36kB
                    iReturnValue = EnumNVM_CFLASH_LinearSize.NVM_CODEFLASH_SIZE_36kB
                Case EnumNVMSizes.NVM_SIZE_64kB
                    iReturnValue = EnumNVM_CFLASH_LinearSize.NVM_CODEFLASH_SIZE_64kB
                Case EnumNVMSizes.NVM_SIZE_128kB
                    iReturnValue = EnumNVM_CFLASH_LinearSize.NVM_CODEFLASH_SIZE_128kB
                Case Else
                    iReturnValue = 0
            End Select

            Return iReturnValue
        End Get
    End Property

    ''' <summary>Property to get the NVM (codeflash) end address of the currently connected piston device (in Bytes)</summary>
    Public ReadOnly Property NVM_CodeFlash_End_Address As Integer
        Get
            ' Inclusive end. Example for 128 kB: 0x11000000 + 0x1F000 - 1 = 0x1101EFFF.
            Return NVM_Starting_Address + NVM_CodeFlash_Size - 1
        End Get
    End Property

    ''' <summary>Property to get the NVM number of Sectors of the currently connected piston device</summary>
    Public ReadOnly Property NVM_Number_of_Sectors As Integer
        Get
            ' kB times 1024, divided by 4096. Example: 128 kB gives 32 sectors and 36 kB gives 9.
            Return CInt(NVM_Device_Size) * RAM_PRELOADING_100TP_ADDRESS_OFFSET \ NVM_SECTOR_SIZE
        End Get
    End Property

#End Region

#End Region

    ''' <summary>
    ''' No address offset is given, so AddressOffset stays 0.
    ''' </summary>
    Public Sub New(oSerialInterfaceInstance As IPortWrapper)
        oSerial = oSerialInterfaceInstance
    End Sub

    Public Sub New(oSerialInterfaceInstance As IPortWrapper, oAddressOffset As Byte)
        oSerial = oSerialInterfaceInstance
        setTransmitReceiveAddress(oAddressOffset)
    End Sub

    ''' <summary>
    ''' The delegate receives the progress texts passed to DoInvokeInfoUpdate.
    ''' </summary>
    Public Sub New(oSerialInterfaceInstance As IPortWrapper, ByVal dInfoUpdate As IBootloader.delegateFlashToolInfoUpdate)
        oSerial = oSerialInterfaceInstance
        InfoUpdateDelegate = dInfoUpdate
    End Sub

    Public Sub New(oSerialInterfaceInstance As IPortWrapper, oAddressOffset As Byte, ByVal dInfoUpdate As IBootloader.delegateFlashToolInfoUpdate)
        oSerial = oSerialInterfaceInstance
        InfoUpdateDelegate = dInfoUpdate
        setTransmitReceiveAddress(oAddressOffset)
    End Sub

    Private Sub setTransmitReceiveAddress(ByVal oAddressOffset As Byte)
        oCurrentAddressOffset = oAddressOffset
    End Sub

    Public Overrides ReadOnly Property AddressOffset As Byte
        Get
            Return oCurrentAddressOffset
        End Get
    End Property

    ''' <summary>
    ''' Returns -10 if any setting throws; 0 means every setting was applied.
    ''' </summary>
    Protected Overrides Function InitSerialInterface() As Integer
        Try
            With oSerial
                'Clear in- and output buffers
                .DiscardOutBuffer()
                .DiscardInBuffer()

                'Don't use Dtr
                .DtrEnable = False

                'Fast LIN comm is always 19200,N,8,1
                .BaudRate = 19200
                .Parity = SerialPortWrapper.EParity.None
                .DataBits = 8
                .StopBits = SerialPortWrapper.EStopBits.One

                'Set timeouts to initial values
                .ReadTimeout = iTimeoutRead
                .WriteTimeout = iTimeoutWrite
            End With
        Catch ex As Exception
            Return -10
        End Try

        Return 0
    End Function

    ''' <summary>Returns the type of device as EnumBootloaderClass</summary>
    Public Overrides Function GetDeviceType() As EnumBootloaderClass
        Return EnumBootloaderClass.FASTLIN_BOOTROM
    End Function

    ''' <summary>Returns a new StructBootloaderInfo with the bootloader info in the .SpecificBootloadeInfo property.</summary>
    Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As Integer
        Dim oChipIDStruct As New StructChipID
        Dim iRetVal As Integer
        ' The struct is replaced up front, so the caller gets a fresh one even on failure. Type,
        ' version and chip ID are filled only when the whole chain succeeds.
        oBootloaderInfo = New IBootloader.StructBootloaderInfo(True)

        iRetVal = GetBootloaderInfo(oChipIDStruct)

        If iRetVal >= 0 Then
            oBootloaderInfo.BootloaderType = EnumBootloader.FASTLIN_BOOTROM
            oBootloaderInfo.SWVersion = New Version(1, 0, 0) ' Not available
            oBootloaderInfo.SpecificBootloaderInfo = oChipIDStruct
        End If

        Return iRetVal
    End Function

    Private Overloads Function GetBootloaderInfo(ByRef SChipID As StructChipID) As Integer
        Dim iRetVal As Integer = 0
        Dim aReceivedData(0) As Byte

        DoInvokeInfoUpdate("Reading bootloader info...")

        'Start reading...

        '1) First initialize serial port to 19,200bps 8-N-1
        iRetVal = InitSerialInterface()

        If iRetVal >= 0 Then
            '2) Perform Phase I (Synchronization) and detect the bootloader
            iRetVal = PerformPhaseI()

            If iRetVal >= 0 Then
                '3) Performing Phase II, mode A (to get chip ID)
                iRetVal = GetChipID(SChipID)
            End If
        End If

        Return iRetVal
    End Function

    ''' <summary>Performs Phase I startup of the communication model.</summary>
    ''' <return>
    ''' <list type="bullet">
    ''' <item>Integer value containing the number of received bytes in case of communication with Fast LIN Bootloader or 
    ''' '-7' in case of no Fast LIN Bootloader response</item>
    ''' <item>'-10' in case of InvalidOperationException due to disabled or not opened port</item>
    ''' <item>'-20' in case of Timeout occurred </item>
    ''' <item>'-1' for other Exception events</item>
    ''' </list>
    ''' </return>
    Friend Function PerformPhaseI() As Integer 'EnumFastLINProgrammerMode
        Dim iReadFirst As Long
        Dim aReadBytes() As Byte = New Byte(0) {}
        Dim iNumBytesRead As Integer
        Dim iExpectedNumBytesToRead As Integer = 1
        Dim aReadExpectedFirst() As Byte
        Dim iSaveReadTimeout As Integer
        Dim bTimeoutExpired As Boolean = False

        'Synch header for Fast LIN: 0Ah

        'Phase I synchronization
        iSaveReadTimeout = ReadTimeout
        Try
            Try
                'No synch header is transmitted to reset the hardware state machine to a state where it expects a Sync header.
                'During Phase I, MK10DX256 will wait for Sync header for a predefined time.
                ReadTimeout = PHASE_I_SYNC_WAIT_TIME 'Override the read timeout, 100ms is better for phase I
            Catch ex As Exception 'InvalidOperationExceptions
                Return -10
            End Try

            ReDim aReadExpectedFirst(0)
            ' The test byte goes out through TransferRawPacket with the 100 ms timeout in force.
            ' It is sent again on each raw attempt until one byte is read or the attempts run out.
            iReadFirst = TransferRawPacket(New Byte() {C_TESTBYTE}, 1, aReadBytes, 1)

            If iReadFirst >= 0 Then
                'Try to read expectedBytes bytes from port
                iNumBytesRead = oSerial.Read(aReadExpectedFirst, 0, iExpectedNumBytesToRead)
                'If exactly timeout, i.e. expected bytes received, check if the response are not only digits, that way we know it is not a repeting C_RESETBYTE
                If iNumBytesRead = iExpectedNumBytesToRead AndAlso aReadExpectedFirst(0) <> &H50 AndAlso aReadExpectedFirst.Length > 0 Then

                End If
            Else ' 'No successful transfer recognized
                bTimeoutExpired = True

            End If

        Catch ex As Exception
            Return -1
        Finally
            'Restore read timeout
            Try
                ' Restored in Finally so the 100 ms value never outlives this call, including on
                ' the early Return -10 and on exceptions.
                ReadTimeout = iSaveReadTimeout
            Catch ex As Exception 'InvalidOperationExceptions
                iNumBytesRead = -20
            End Try
        End Try

        If bTimeoutExpired Then 'Didn't receive a TESTBYTE echo result immediatly
            Return -7 'No response from a Fast Lin Bootloader
        Else
            Return iNumBytesRead 'Return the last successful transferred packet
        End If

    End Function

    ''' <summary>Returns the Chip ID</summary>
    ''' <param name="SChipID">Output variable containing the Chip ID struct.</param>
    ''' <returns>
    ''' <list type="bullet">
    ''' <item>'0' or positive integer value in case of success,</item>
    ''' <item>'-10' in case of InvalidOperationException due to disabled or not opened port</item>
    ''' <item>'-20' in case of Timeout occurred (Those Exceptions returns the number of bytes whish have been transmitted/received until the exception occurs)</item>
    ''' <item>'-1' for other Exception events</item>
    ''' <item>'-100' to '-120' and -254 for error codes received by the Fast LIN Bootloader</item>
    ''' </list>
    ''' </returns>
    Friend Function GetChipID(ByRef SChipID As StructChipID) As Integer
        '0) Instantiate transfer data arrays
        Dim aDataReceived As Byte() = New Byte() {}
        Dim iRetVal As Integer = 0

        'Perfoming Phase II, mode A (to get chip ID)

        iRetVal = PerformPhaseII_ModeA(EnumOptionModeA.GET_CHIP_ID, aDataReceived, 0, EnumConfigurationSectorPage.PAGE1_100TP)

        If iRetVal = 4 And aDataReceived IsNot Nothing AndAlso aDataReceived.Length = 4 Then
            ' The reply order is SFR_ID, CHIP_ID2, CHIP_ID1, CHIP_ID0, which matches the
            ' constructor's parameter order.
            SChipID = New StructChipID(aDataReceived(0), aDataReceived(1), aDataReceived(2), aDataReceived(3))
        ElseIf iRetVal > 0 Then
            ' Any other positive result, such as a wrong count or a reply without payload, is
            ' reported as -10.
            iRetVal = -10
        End If

        Return iRetVal
    End Function

    ''' <summary>Checks if the programmed NVM pages (optionally length longing in multiple of PAGE (128Bytes)) pages have the same checksum.</summary>
    ''' <param name="aData">Data to be checked</param>
    ''' <param name="iNumberOfPages">Number of pages to check</param>
    ''' <param name="iStartAddress">Starting address of the checksum check</param>
    Friend Function ChecksumNVMPageCheck(ByVal iStartAddress As Integer, ByVal iNumberOfPages As Integer, ByVal aData As Byte()) As Integer
        Dim iRetVal As Integer = 0
        Dim aDataOnePage(CS_PAGE_100TP_PAGE_SIZE - 1) As Byte

        ' Only whole 128-byte pages are checked. Trailing bytes are ignored, and data shorter than
        ' 128 bytes returns 0 without sending a request.
        For i = 0 To (aData.Length \ CS_PAGE_100TP_PAGE_SIZE) - 1 'Iterate only through number of pages in terms of data length arrived

            Dim aDataReceived As Byte() = New Byte() {}
            'Less number of byes copied if data is not multiple of PAGE
            If aData.Length >= i * CS_PAGE_100TP_PAGE_SIZE + CS_PAGE_100TP_PAGE_SIZE Then
                Array.Copy(aData, i * CS_PAGE_100TP_PAGE_SIZE, aDataOnePage, 0, CS_PAGE_100TP_PAGE_SIZE)
                iRetVal = PerformPhaseII_ModeA(EnumOptionModeA.NVM_PAGE_CHECKSUM_CHECK, aDataReceived, iStartAddress, EnumConfigurationSectorPage.PAGE1_100TP, aDataOnePage)
            Else
                iRetVal = -100
            End If
            'Exit if any error, more detailed error in first iRetVal byte
            If iRetVal <> 4 Then Exit For
            iStartAddress += CS_PAGE_100TP_PAGE_SIZE

        Next

        ' Stops at the first result other than a pass (4) and returns it; otherwise returns the
        ' last page's result.
        Return iRetVal
    End Function
    ''' <summary>
    ''' A single request: only the first 128 bytes, after realignment, are checksummed.
    ''' </summary>
    Friend Function ChecksumNVMPageCheck(ByVal iStartAddress As Integer, ByVal aData As Byte()) As Integer
        Dim aDataReceived As Byte() = New Byte() {}
        Return PerformPhaseII_ModeA(EnumOptionModeA.NVM_PAGE_CHECKSUM_CHECK, aDataReceived, iStartAddress, EnumConfigurationSectorPage.PAGE1_100TP, aData)
    End Function

    ''' <summary>Checks if the programmed NVM pages (optionally length longing in multiple of PAGE (128Bytes)) pages have the same checksum.</summary>
    ''' <param name="aData">Data to be checked</param>
    ''' <param name="iStartAddress">Starting address of the checksum check</param>
    Friend Function ChecksumNVMMassCheck(ByVal iStartAddress As Integer, ByVal aData As Byte()) As Integer
        ' The checksum covers the whole array and is sent with both address bytes zero.
        Dim aDataReceived As Byte() = New Byte() {}
        Return PerformPhaseII_ModeA(EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK, aDataReceived, iStartAddress, EnumConfigurationSectorPage.PAGE1_100TP, aData)
    End Function

    ''' <summary>Checks if the programmed Configuration Sector Page data has the same checksum.</summary>
    ''' <param name="aData">Data to be checked</param>
    Friend Function Checksum100TPPageCheck(ByVal oConfigurationSectorPage As EnumConfigurationSectorPage, ByVal aData As Byte()) As Integer
        Dim aDataReceived As Byte() = New Byte() {}
        Return PerformPhaseII_ModeA(EnumOptionModeA.PAGE_100TP_CHECKSUM_CHECK, aDataReceived, 0, oConfigurationSectorPage, aData)
    End Function


    Friend Function ReadNVMPage(ByVal iStartAddress As Integer, ByVal iNumberOfPages As Integer, ByRef aData As Byte()) As Integer
        Dim aDataOnePage(CS_PAGE_100TP_PAGE_SIZE - 1) As Byte
        Dim iRetVal As Integer = 0

        ' Each page read lands in a fresh 128-byte array. aData grows by 128 only after a
        ' successful read, so on failure it holds the pages read so far. With iNumberOfPages below
        ' 1, nothing is sent and 0 is returned.
        For i = 1 To iNumberOfPages
            '3a)Reading NVM
            iRetVal = PerformPhaseII_ModeA(EnumOptionModeA.NVM_PAGE_READ, aDataOnePage, iStartAddress, EnumConfigurationSectorPage.PAGE1_100TP, Nothing)
            If iRetVal <= 0 Then Exit For

            ReDim Preserve aData(i * CS_PAGE_100TP_PAGE_SIZE - 1)
            Array.Copy(aDataOnePage, 0, aData, (i - 1) * CS_PAGE_100TP_PAGE_SIZE, CS_PAGE_100TP_PAGE_SIZE)
            ' Adding 128 from any start address reaches the next page, because the read address is
            ' truncated to its page.
            iStartAddress += CS_PAGE_100TP_PAGE_SIZE
        Next

        Return iRetVal
    End Function

    Friend Function ReadNVMPage(ByVal iStartAddress As Integer, ByRef aData As Byte()) As Integer
        ' On success aData holds 128 bytes, and the result of 129 includes the acknowledge byte.
        Return PerformPhaseII_ModeA(EnumOptionModeA.NVM_PAGE_READ, aData, iStartAddress, EnumConfigurationSectorPage.PAGE1_100TP, Nothing)
    End Function

    Friend Function ReadConfigurationSector100TPPage(ByVal oConfigurationSectorPage As EnumConfigurationSectorPage, ByRef aData As Byte()) As Integer
        ' The start address is not used for 100TP pages; success returns 129 with 128 bytes in
        ' aData.
        Return PerformPhaseII_ModeA(EnumOptionModeA.PAGE_100TP_READ, aData, 0, oConfigurationSectorPage, Nothing)

    End Function

    ''' <summary>Performs Phase II "A" Mode 10</summary>
    ''' <param name="oOptionByte">Mode option</param>
    ''' <param name="aUploadedDataBytes">If successful, returns the Data (it is not used to download data)</param>
    ''' <param name="iStartAddress">If applicable, start address for the data download</param>
    ''' <param name="oCSPage">If applicable, configuration sector page to be read</param>
    ''' <param name="aData">Data to be checked</param>
    ''' <return>As integer based on "Phase II, Mode A Return Code values" table</return>
    Friend Function PerformPhaseII_ModeA(ByVal oOptionByte As EnumOptionModeA,
                                         ByRef aUploadedDataBytes As Byte(),
                                         Optional ByVal iStartAddress As Integer = 0,
                                         Optional ByVal oCSPage As EnumConfigurationSectorPage = EnumConfigurationSectorPage.PAGE1_100TP,
                                         Optional ByVal aData As Byte() = Nothing) As Integer

        Dim iSaveReadTimeout As Integer
        Dim aTransmitRaw() As Byte = New Byte() {}
        Dim iRawTxDataToSendLength As Integer
        Dim aReceivedRaw() As Byte = New Byte() {}
        Dim iRawRxExpectedDataLength As Integer
        Dim iRawRxReceivedDataLength As Integer
        Dim oErrorPacket As New ControlBox.SErrorPacket
        Dim aChksum As UInt16() = New UInt16() {}
        Dim iRepeats As Integer = 1
        Dim aModeAData As Byte() = New Byte() {}
        Dim iChecksumIndex As Integer = 0

        aModeAData = aData

        If CInt(oOptionByte) = 0 AndAlso aModeAData IsNot Nothing Then Return -4

        ' This is the whole-page count of the data before any realignment.
        If CInt(oOptionByte) <> 0 AndAlso aModeAData IsNot Nothing Then iChecksumIndex = aModeAData.Length \ CS_PAGE_100TP_PAGE_SIZE

        Select Case oOptionByte
            Case EnumOptionModeA.GET_CHIP_ID
                iRepeats = 1

            Case EnumOptionModeA.NVM_PAGE_CHECKSUM_CHECK
                ' When the address was realigned, aModeAData is now a padded copy, and the page
                ' count is recounted from it.
                If GetPageAlignedAddressAndData(iStartAddress, aModeAData) > 0 Then iChecksumIndex = aModeAData.Length \ CS_PAGE_100TP_PAGE_SIZE
                ' iChecksumIndex counts whole pages, so the end check tests the address just past
                ' the last whole page. The result is -5 for an address out of range and -6 for
                ' missing or oversized data.
                If iStartAddress < NVM_STARTING_ADDRESS_NSA Or iStartAddress > NVM_End_Address Or (iStartAddress + (iChecksumIndex * CS_PAGE_100TP_PAGE_SIZE)) > NVM_End_Address Then
                    Return -5
                ElseIf aModeAData Is Nothing OrElse aModeAData.Length > (NVM_End_Address - NVM_STARTING_ADDRESS_NSA) Then
                    Return -6
                End If
                iRepeats = 1
                ReDim aChksum(iRepeats - 1)
                For i = 0 To iRepeats - 1
                    ' iRepeats is 1, so each call computes and sends one checksum, over bytes 0 to
                    ' 127 of the possibly realigned data.
                    aChksum(i) = CalculateInverted16BitChecksum(aModeAData, i * CS_PAGE_100TP_PAGE_SIZE, CS_PAGE_100TP_PAGE_SIZE)
                Next

            Case EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK

                iRepeats = 1
                If GetPageAlignedAddressAndData(iStartAddress, aModeAData) > 0 Then iChecksumIndex = aModeAData.Length \ CS_PAGE_100TP_PAGE_SIZE

                If iStartAddress < NVM_STARTING_ADDRESS_NSA Or iStartAddress > NVM_End_Address Or (iStartAddress + (iChecksumIndex * CS_PAGE_100TP_PAGE_SIZE)) > NVM_End_Address Then
                    Return -5
                ElseIf aModeAData Is Nothing OrElse aModeAData.Length > (NVM_End_Address - NVM_STARTING_ADDRESS_NSA) Then
                    Return -6
                End If
                ReDim aChksum(0)
                ' The mass check covers the whole array, including zero bytes added by
                ' realignment.
                aChksum(0) = CalculateInverted16BitChecksum(aModeAData)

            Case EnumOptionModeA.PAGE_100TP_CHECKSUM_CHECK
                iRepeats = 1
                ReDim aChksum(0)
                ' Uses the first 128 bytes of aData, which must be supplied for this option.
                aChksum(0) = CalculateInverted16BitChecksum(aModeAData, 0, CS_PAGE_100TP_PAGE_SIZE)

            Case EnumOptionModeA.NVM_PAGE_READ
                iRepeats = 1

            Case EnumOptionModeA.PAGE_100TP_READ
                iRepeats = 1

            Case Else
                ' Returns -7 for an option value that has no named member.
                Return -7
        End Select

        'Are there data sent/received expected?

        'Except the GET CHIP ID the size of the data is more than one Flash page?
        'Then the CS is calculated for each subsequent page and based on that checking are
        'performed (e.g. Mode 14 is performed several times and CS is added by +0x40 Hex)

        Try
            'Save the current read timeout
            iSaveReadTimeout = ReadTimeout
            ' The mass checksum check gets 150 ms for the reply; every other option gets 50 ms.
            If oOptionByte = EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK Then
                ReadTimeout = PHASE_II_NVM_MASS_CHECKSUM_CHECK_TIME 'Override the read timeout for PHASE II
            Else
                ReadTimeout = PHASE_II_DEFAULT_TIME
            End If

            For i = 0 To iRepeats - 1
                'Get the expected data bytes of the command
                ReDim aTransmitRaw(7)
                aTransmitRaw(0) = 0 'start byte
                aTransmitRaw(1) = &HA 'SYNCHRONIZTION_BYTE
                Dim iCSIndexedStartAddressOne As Integer

                Select Case (oOptionByte)
                    Case EnumOptionModeA.GET_CHIP_ID
                        aTransmitRaw(2) = 0
                        aTransmitRaw((3)) = 0
                        aTransmitRaw((4)) = 0
                        aTransmitRaw((5)) = 0
                        ReDim aReceivedRaw(5) '6 bytes returned
                        iRawRxExpectedDataLength = aReceivedRaw.Length
                    Case EnumOptionModeA.NVM_PAGE_CHECKSUM_CHECK
                        iCSIndexedStartAddressOne = iStartAddress + (i * CS_PAGE_100TP_PAGE_SIZE) - NVM_Starting_Address
                        ' Mode A addresses are page numbers relative to NSA, high byte first.
                        ' offset >> 15 is the page >> 8, and (offset >> 7) And &HFF is the low
                        ' page byte. Example: 0x11008080 gives offset 0x8080, page 0x101, bytes 01
                        ' 01. An offset of 0x800000 or more overflows CByte, and the outer Catch
                        ' then returns -1.
                        aTransmitRaw((2)) = CByte(iCSIndexedStartAddressOne >> 15)
                        aTransmitRaw((3)) = CByte((iCSIndexedStartAddressOne >> 7) And &HFF)
                        ' The checksum goes out high byte first, in bytes 4 and 5.
                        aTransmitRaw((4)) = CByte((aChksum(i) And &HFF00) >> 8)
                        aTransmitRaw((5)) = CByte(aChksum(i) And &HFF)
                        ReDim aReceivedRaw(5)
                        iRawRxExpectedDataLength = aReceivedRaw.Length
                    Case EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK
                        aTransmitRaw((2)) = 0
                        aTransmitRaw((3)) = 0
                        aTransmitRaw((4)) = CByte((aChksum(0) And &HFF00) >> 8)
                        aTransmitRaw((5)) = CByte(aChksum(0) And &HFF)
                        ReDim aReceivedRaw(5)
                        iRawRxExpectedDataLength = aReceivedRaw.Length
                    Case EnumOptionModeA.PAGE_100TP_CHECKSUM_CHECK
                        aTransmitRaw((2)) = CByte(oCSPage)
                        aTransmitRaw((3)) = 0
                        aTransmitRaw((4)) = CByte((aChksum(0) And &HFF00) >> 8)
                        aTransmitRaw((5)) = CByte(aChksum(0) And &HFF)
                        ReDim aReceivedRaw(5)
                        iRawRxExpectedDataLength = aReceivedRaw.Length
                    Case EnumOptionModeA.NVM_PAGE_READ
                        ' The shift drops the low seven bits, so an unaligned address reads the
                        ' page that contains it. For example, 0x110000A3 reads the page at
                        ' 0x11000080.
                        Dim iCSIndexedStartAddress As Integer = iStartAddress - NVM_Starting_Address
                        aTransmitRaw((2)) = CByte(iCSIndexedStartAddress >> 15)
                        aTransmitRaw((3)) = CByte((iCSIndexedStartAddress >> 7) And &HFF)
                        aTransmitRaw((4)) = 0
                        aTransmitRaw((5)) = 0
                        ' The reply is the acknowledge byte plus 128 data bytes. Only its length
                        ' is checked below.
                        ReDim aReceivedRaw(128) '129 bytes returned
                        iRawRxExpectedDataLength = aReceivedRaw.Length
                    Case EnumOptionModeA.PAGE_100TP_READ
                        aTransmitRaw((2)) = 0
                        aTransmitRaw((3)) = 0
                        aTransmitRaw((4)) = 0
                        ' The 100TP read carries the page code in byte 5, whereas the 100TP
                        ' checksum check carries it in byte 2.
                        aTransmitRaw((5)) = CByte(oCSPage)
                        ReDim aReceivedRaw(128) '129 bytes returned
                        iRawRxExpectedDataLength = aReceivedRaw.Length
                    Case Else
                        Return -7
                End Select

                aTransmitRaw((6)) = CByte(oOptionByte) 'Add an option byte
                ' Bytes 0 to 6 are XORed into byte 7.
                aTransmitRaw(aTransmitRaw.Length - 1) = CalculateXORChecksum(aTransmitRaw) 'Add a checksum
                iRawTxDataToSendLength = 8

                oErrorPacket = New ControlBox.SErrorPacket
                iRawRxReceivedDataLength = TransferEncapsulatedLINData(aTransmitRaw, iRawTxDataToSendLength, aReceivedRaw, iRawRxExpectedDataLength, oErrorPacket)

                If iRawRxReceivedDataLength > 0 Then
                    '6) Check returned data
                    If aReceivedRaw(0) = CByte(EnumErrorPacketCode.C_ACKNOWLEDGE) Then
                        Select Case (oOptionByte)
                            Case EnumOptionModeA.GET_CHIP_ID
                                ' A six-byte reply is the acknowledge, four payload bytes and an
                                ' XOR over the first five. For chip ID the payload order is
                                ' SFR_ID, CHIP_ID2, CHIP_ID1, CHIP_ID0.
                                If aReceivedRaw.Length = 6 AndAlso aReceivedRaw(aReceivedRaw.Length - 1) = CalculateXORChecksum(aReceivedRaw, 0, aReceivedRaw.Length - 1) Then
                                    ReDim aUploadedDataBytes(3)
                                    Array.Copy(aReceivedRaw, 1, aUploadedDataBytes, 0, 4)
                                    iRawRxReceivedDataLength = 4
                                Else
                                    iRawRxReceivedDataLength = -30 'Failure response
                                End If
                            Case EnumOptionModeA.NVM_PAGE_CHECKSUM_CHECK, EnumOptionModeA.NVM_MASS_CHECKSUM_CHECK, EnumOptionModeA.PAGE_100TP_CHECKSUM_CHECK
                                If aReceivedRaw.Length = 6 AndAlso aReceivedRaw(aReceivedRaw.Length - 1) = CalculateXORChecksum(aReceivedRaw, 0, aReceivedRaw.Length - 1) Then
                                    ' Pass (0x00) turns the result into 4. Any other identifier
                                    ' leaves the raw count of 6 as the result and leaves
                                    ' aUploadedDataBytes as passed in.
                                    If aReceivedRaw(1) = EnumPassFailIdentifator.Pass Then
                                        ReDim aUploadedDataBytes(3)
                                        Array.Copy(aReceivedRaw, 1, aUploadedDataBytes, 0, 4)
                                        iRawRxReceivedDataLength = 4
                                    End If
                                Else
                                    iRawRxReceivedDataLength = -30 'Failure response
                                End If
                            Case EnumOptionModeA.NVM_PAGE_READ
                                If aReceivedRaw.Length = 129 Then
                                    ReDim aUploadedDataBytes(127)
                                    Array.Copy(aReceivedRaw, 1, aUploadedDataBytes, 0, 128)
                                Else
                                    ' Returns -35 for any reply length other than 129, whether
                                    ' shorter or longer.
                                    iRawRxReceivedDataLength = -35 'Failure response
                                End If
                            Case EnumOptionModeA.PAGE_100TP_READ
                                If aReceivedRaw.Length = 129 Then
                                    ReDim aUploadedDataBytes(127)
                                    Array.Copy(aReceivedRaw, 1, aUploadedDataBytes, 0, 128)
                                Else
                                    iRawRxReceivedDataLength = -35 'Failure response
                                End If
                            Case Else
                                Return -7
                        End Select
                    Else
                        '5) Byte confirms error event (command not accepted)
                        iRawRxReceivedDataLength = -50
                        ' Byte 0 was not the acknowledge; the result is -50 and no further repeat
                        ' is sent.
                        Exit For
                    End If
                Else
                    'There is a package error
                    If iRawRxReceivedDataLength = 0 Then Exit For 'If 0 returned, then don't repeate it
                End If
            Next

        Catch ex As Exception 'InvalidOperationExceptions
            Return -1 'No usefull info can be returned
        Finally
            Try
                'Restore read timeout
                ReadTimeout = iSaveReadTimeout
            Catch ex As Exception 'InvalidOperationExceptions
                ' Setting the variable in Finally only changes the result when the Try block ran
                ' to its end. A Return inside the Try has already fixed the value it returns.
                iRawRxReceivedDataLength = -20
            End Try
        End Try

        Return iRawRxReceivedDataLength

    End Function

    ''' <summary>Performs Phase II Mode 6</summary>
    ''' <param name="oNVMType">Type of Nonvolatile memory to be Mass Erased</param>
    ''' <param name="bt7BitUserPassword">User password to erase the data</param>
    ''' <return>As integer based on "Phase II, Mode 6 Return Code values" table</return>
    Friend Function PerformPhaseII_Mode6(ByVal oNVMType As EnumOptionMode6_NVMType, ByVal bt7BitUserPassword As Byte) As Integer
        ' The NVM type goes into bit 7 and the password into bits 0-6. Example: type 1 with
        ' password 0x25 gives 0xA5. A password with bit 7 set overrides a type of 0.
        Return PerformPhaseII_Mode6(CByte(CByte(oNVMType) << 7) Or bt7BitUserPassword)
    End Function

    ''' <summary>Performs Phase II Mode 6</summary>
    ''' <param name="btUserPassword">User password to erase the data</param>
    ''' <return>As integer based on "Phase II, Mode 6 Return Code values" table</return>
    Friend Function PerformPhaseII_Mode6(ByVal btUserPassword As Byte) As Integer
        Dim iSaveReadTimeout As Integer
        Dim aTransmitRaw() As Byte = New Byte() {}
        Dim iRawTxDataToSendLength As Integer
        Dim aReceivedRaw() As Byte = New Byte() {}
        Dim iRawRxExpectedDataLength As Integer
        Dim iRawRxReceivedDataLength As Integer
        Dim oErrorPacket As New ControlBox.SErrorPacket

        '4) Send Phase II command header
        Try
            'Save the current read timeout
            iSaveReadTimeout = ReadTimeout
            Try
                ' If changing the timeout throws, the result is -10, and the outer Finally still
                ' tries to restore the saved value.
                ReadTimeout = PHASE_II_DEFAULT_TIME 'Override the read timeout for PHASE II
            Catch ex As Exception 'InvalidOperationExceptions
                Return -10
            End Try

            'Get the expected data bytes of the command
            ReDim aTransmitRaw(7)
            aTransmitRaw(0) = 0 'start byte
            aTransmitRaw(1) = &H6 'Send Mode 6 command
            ' The password sits in byte 2; bytes 3-6 are zero and byte 7 is the XOR.
            aTransmitRaw(2) = btUserPassword
            aTransmitRaw(3) = 0
            aTransmitRaw(4) = 0
            aTransmitRaw(5) = 0
            aTransmitRaw(6) = 0 'OptionByte
            aTransmitRaw(aTransmitRaw.Length - 1) = CalculateXORChecksum(aTransmitRaw) 'The last byte is a checksum

            iRawTxDataToSendLength = 8
            ReDim aReceivedRaw(0) '1 byte returned
            iRawRxExpectedDataLength = aReceivedRaw.Length
            oErrorPacket = New ControlBox.SErrorPacket
            iRawRxReceivedDataLength = TransferEncapsulatedLINData(aTransmitRaw, iRawTxDataToSendLength, aReceivedRaw, iRawRxExpectedDataLength, oErrorPacket)

            If iRawRxReceivedDataLength > 0 Then
                '6) Check returned data
                If aReceivedRaw(0) = CByte(EnumErrorPacketCode.C_ACKNOWLEDGE) Then
                    '7) Mode accepted

                ElseIf aReceivedRaw(0) = CByte(EnumErrorPacketCode.C_PROTECTION_ERROR) Then
                    'Protection Error means that the memory is locked

                End If
            Else
                'There is a package error
            End If

        Catch ex As Exception 'InvalidOperationExceptions
            Return -1 'No usefull info can be returned
        Finally
            Try
                'Restore read timeout
                ReadTimeout = iSaveReadTimeout
            Catch ex As Exception 'InvalidOperationExceptions
                iRawRxReceivedDataLength = -20
            End Try
        End Try

        Return iRawRxReceivedDataLength
    End Function

    ''' <summary>Performs Phase II Mode 4</summary>
    ''' <param name="iStartAddress">Starting address to be erased</param>
    ''' <param name="oOptionByte">Mode option (Erase Page, Erase Sector, Mass Erase)</param>
    ''' <param name="iNumberOfPagesOrSectors">Number of Pages or Sectors to berased (Ignored for Mass Erase)</param>
    ''' <return>As integer based on "Phase II, Mode 4 Return Code values" table</return>
    ''' <remarks> NOTE: Mass Erase usually depends on the number of block to erase (around 20ms for all sectors)</remarks>
    Friend Function PerformPhaseII_Mode4(ByVal iStartAddress As Integer, ByVal oOptionByte As EnumOptionMode4, Optional iNumberOfPagesOrSectors As Integer = 1) As Integer
        Dim iSaveReadTimeout As Integer
        Dim aTransmitRaw() As Byte = New Byte() {}
        Dim iRawTxDataToSendLength As Integer
        Dim aReceivedRaw() As Byte = New Byte() {}
        Dim iRawRxExpectedDataLength As Integer
        Dim iRawRxReceivedDataLength As Integer
        Dim oErrorPacket As New ControlBox.SErrorPacket
        Select Case oOptionByte
            Case EnumOptionMode4.NVM_PAGE_ERASE
                ' Rounds down to the unit start. Example: for a page erase, 0x110000A3 becomes
                ' 0x11000080; for a sector erase, 0x11001234 becomes 0x11001000.
                iStartAddress = iStartAddress - iStartAddress Mod NVM_PAGE_SIZE
            Case EnumOptionMode4.NVM_SECTOR_ERASE
                iStartAddress = iStartAddress - iStartAddress Mod NVM_SECTOR_SIZE
            Case EnumOptionMode4.NVM_MASS_ERASE
                'Nothing to do here
            Case Else
                Return -4
        End Select

        If oOptionByte <> EnumOptionMode4.NVM_MASS_ERASE Then
            ' -5 means the start is out of range, -6 that the sectors run past the end, -7 that
            ' the pages run past the end. The address just past the last erased unit must not
            ' exceed NVM_End_Address. Mass erase skips these checks.
            If iStartAddress < NVM_STARTING_ADDRESS_NSA Or iStartAddress > NVM_End_Address Then 'Start address must be > NSA
                Return -5
            ElseIf oOptionByte = EnumOptionMode4.NVM_SECTOR_ERASE AndAlso (iStartAddress + (iNumberOfPagesOrSectors * NVM_SECTOR_SIZE)) > NVM_End_Address Then
                Return -6
            ElseIf CInt(oOptionByte) = 0 AndAlso (iStartAddress + iNumberOfPagesOrSectors * NVM_PAGE_SIZE) > NVM_End_Address Then
                Return -7
            End If
        End If

        ' Zero or negative counts, and every mass erase, send exactly one frame. The range checks
        ' above ran with the original count.
        If iNumberOfPagesOrSectors < 1 Or oOptionByte = EnumOptionMode4.NVM_MASS_ERASE Then iNumberOfPagesOrSectors = 1

        '4) Send Phase II command header
        Try
            'Save the current read timeout
            iSaveReadTimeout = ReadTimeout
            Try
                If oOptionByte = EnumOptionMode4.NVM_MASS_ERASE Then
                    ' Allows 4.5 ms per sector plus 4.5 ms and a 10 ms margin, with a floor of 50
                    ' ms. Example: 32 sectors give 4.5 + 144 + 10 = 158.5, rounded up to 159 ms.
                    ReadTimeout = CInt(Math.Max(50, Math.Ceiling(((4.5 + NVM_Number_of_Sectors * 4.5)) + 10))) 'Override the read timeout for PHASE II (need 4.5ms/Sector +10 ms as margin)
                Else
                    ReadTimeout = PHASE_II_DEFAULT_TIME 'Override the read timeout for PHASE II
                End If
            Catch ex As Exception 'InvalidOperationExceptions
                Return -10
            End Try

            ' One frame goes out per page or sector, and each must be acknowledged before the
            ' next. The loop stops at the first failure and returns that frame's result.
            For i = 1 To iNumberOfPagesOrSectors

                'Step to the next page/sector after the first one; if mass erase, the start address is not used
                Select Case oOptionByte
                    Case EnumOptionMode4.NVM_SECTOR_ERASE
                        If i > 1 Then iStartAddress += NVM_SECTOR_SIZE
                    Case EnumOptionMode4.NVM_PAGE_ERASE
                        If i > 1 Then iStartAddress += NVM_PAGE_SIZE
                    Case EnumOptionMode4.NVM_MASS_ERASE
                        ' Mass erase always sends address 0.
                        iStartAddress = 0
                End Select

                aTransmitRaw = New Byte(7) {}
                aTransmitRaw(0) = 0 'start byte
                aTransmitRaw(1) = &H4 'Send Mode 4 command
                ' Mode 4 sends the absolute 32-bit address, high byte first; for example,
                ' 0x11001000 goes out as 11 00 10 00. Mode A instead sends a page number relative
                ' to NSA.
                aTransmitRaw(2) = CByte((iStartAddress And &HFF000000) >> 24)
                aTransmitRaw(3) = CByte((iStartAddress And &HFF0000) >> 16)
                aTransmitRaw(4) = CByte((iStartAddress And &HFF00) >> 8)
                aTransmitRaw(5) = CByte(iStartAddress And &HFF)
                ' 0x00, 0x40 or 0xC0 selects page, sector or mass erase.
                aTransmitRaw(6) = CByte(oOptionByte) 'Add an option byte
                aTransmitRaw(aTransmitRaw.Length - 1) = CalculateXORChecksum(aTransmitRaw) 'Add checksum


                iRawTxDataToSendLength = 8
                aReceivedRaw = New Byte() {0} '1 byte returned
                iRawRxExpectedDataLength = aReceivedRaw.Length
                oErrorPacket = New ControlBox.SErrorPacket
                iRawRxReceivedDataLength = TransferEncapsulatedLINData(aTransmitRaw, iRawTxDataToSendLength, aReceivedRaw, iRawRxExpectedDataLength, oErrorPacket)

                If iRawRxReceivedDataLength > 0 Then
                    '6) Check returned data
                    If aReceivedRaw(0) = CByte(EnumErrorPacketCode.C_ACKNOWLEDGE) Then
                        '7) Mode accepted

                        'Continue erasing with the next page/sector/ return
                    Else
                        '5) Byte confirm Error Event (command not accepted)
                        iRawRxReceivedDataLength = -50
                        Exit For
                    End If

                Else
                    'There is a package error
                    Exit For
                End If
            Next

        Catch ex As Exception 'InvalidOperationExceptions
            Return -1 'No usefull info can be returned
        Finally
            Try
                'Restore read timeout
                ReadTimeout = iSaveReadTimeout
            Catch ex As Exception 'InvalidOperationExceptions
                iRawRxReceivedDataLength = -20
            End Try
        End Try

        Return iRawRxReceivedDataLength
    End Function

    ''' <summary>Performs Phase II Mode 3</summary>
    ''' <return>As integer based on "Phase II, Mode 3 Return Code values" table</return>
    Friend Function PerformPhaseII_Mode3() As Integer
        Dim iSaveReadTimeout As Integer
        Dim aTransmitRaw() As Byte = New Byte() {}
        Dim iRawTxDataToSendLength As Integer
        Dim aReceivedRaw() As Byte = New Byte() {}
        Dim iRawRxExpectedDataLength As Integer
        Dim iRawRxReceivedDataLength As Integer
        Dim oErrorPacket As New ControlBox.SErrorPacket

        '4) Send Phase II command header
        Try
            'Save the current read timeout
            iSaveReadTimeout = ReadTimeout
            Try
                ReadTimeout = PHASE_II_DEFAULT_TIME 'Override the read timeout for PHASE II
            Catch ex As Exception 'InvalidOperationExceptions
                Return -10
            End Try

            'Get the expected data bytes of the command
            ReDim aTransmitRaw(7)
            aTransmitRaw(0) = 0 'start byte
            ' Mode 3 sends only the mode byte with zero parameters and expects one reply byte.
            aTransmitRaw(1) = &H3 'Send Mode 3 command
            aTransmitRaw(2) = 0
            aTransmitRaw(3) = 0
            aTransmitRaw(4) = 0
            aTransmitRaw(5) = 0
            aTransmitRaw(6) = 0 'OptionByte
            aTransmitRaw(aTransmitRaw.Length - 1) = CalculateXORChecksum(aTransmitRaw) 'The last byte is a checksum

            iRawTxDataToSendLength = 8
            ReDim aReceivedRaw(0) '1 byte returned
            iRawRxExpectedDataLength = aReceivedRaw.Length
            oErrorPacket = New ControlBox.SErrorPacket
            iRawRxReceivedDataLength = TransferEncapsulatedLINData(aTransmitRaw, iRawTxDataToSendLength, aReceivedRaw, iRawRxExpectedDataLength, oErrorPacket)

            If iRawRxReceivedDataLength > 0 Then
                '6) Check returned data
                If aReceivedRaw(0) = CByte(EnumErrorPacketCode.C_ACKNOWLEDGE) Then
                    '7) Mode accepted

                End If
            Else
                'There is a package error
            End If

        Catch ex As Exception 'InvalidOperationExceptions
            Return -1 'No usefull info can be returned
        Finally
            Try
                'Restore read timeout
                ReadTimeout = iSaveReadTimeout
            Catch ex As Exception 'InvalidOperationExceptions
                iRawRxReceivedDataLength = -20
            End Try
        End Try

        Return iRawRxReceivedDataLength
    End Function

    'Get all data needed to be flashed to NVM to be page 128Byte aligned
    'Updates address and data
    Private Function GetPageAlignedAddressAndData(ByRef iAddress As Integer, ByRef aData As Byte()) As Integer
        ' When the address is already aligned, the caller's array comes back unchanged, even if
        ' its length is not a multiple of 128.
        Dim aAlignedData As Byte() = aData
        ' aData must not be Nothing, because its Length is read before any check.
        Dim iNumberofPages As Integer = aAlignedData.Length \ CS_PAGE_100TP_PAGE_SIZE
        Dim iAddressOffset As Integer = iAddress Mod &H80

        ' Example: address 0x11000050 with 100 bytes gives an offset of 80. The address becomes
        ' 0x11000000, 80 zero bytes go in front, and the resulting 180 bytes are padded with 76
        ' zeros to 256. The function returns 80.
        If iAddressOffset > 0 Then
            'Lower the address
            iAddress -= iAddressOffset
            'Add lower offset
            Dim iNumberOfBytes As Integer = iAddressOffset + aData.Length

            'Check if page aligned if not, count what else to add bytes (pad array)
            Dim iMissingBytes As Integer = (CS_PAGE_100TP_PAGE_SIZE - (iNumberOfBytes Mod &H80)) Mod &H80
            'Add if needed for page alignment
            iNumberOfBytes += iMissingBytes

            'Create the aligned data array
            ReDim aAlignedData(iNumberOfBytes - 1)
            'Clear the first bytes down to alignment
            For i = 0 To iAddressOffset - 1
                aAlignedData(i) = 0
            Next
            'Move the data
            Array.Copy(aData, 0, aAlignedData, iAddressOffset, aData.Length)

            'Update parameter
            iNumberofPages = aAlignedData.Length \ CS_PAGE_100TP_PAGE_SIZE

            If iMissingBytes > 0 Then
                For i = 0 To iMissingBytes - 1 'Fill the end of the last page with zero (alignment padding)
                    aAlignedData(aAlignedData.Length - iMissingBytes + i) = 0
                Next
            End If

            ' The caller's variable now refers to a new array; the original array is not modified.
            aData = aAlignedData
        End If

        ' Positive only when realignment happened, and callers use that to recount pages. A
        ' negative address gives a non-positive Mod and is left as it is.
        Return iAddressOffset
    End Function

    ''' <summary>Performs Phase II Mode 2</summary>
    ''' <param name="iStartAddress">Starting address of the download data</param>
    ''' <param name="aData">Data to be downloaded. Length can be any size, data will be transfered in block of 128Byte packets with necessary protocol attributes (Page align incoming data to Address)</param>
    ''' <return>As integer based on "Phase II, Mode 2 Return Code values" table</return>
    Friend Function PerformPhaseII_Mode2(ByVal iStartAddress As Integer, ByVal aData As Byte()) As Integer
        Dim iSaveReadTimeout As Integer
        Dim aTransmitRaw() As Byte = New Byte() {}
        Dim iRawTxDataToSendLength As Integer
        Dim iRawRxExpectedDataLength As Integer
        Dim iRawRxReceivedDataLength As Integer
        Dim oErrorPacket As New ControlBox.SErrorPacket

        Dim iSaveTransferRetriesRawPacket As Integer
        Dim iSaveTransferRetriesData As Integer

        Dim oBlockType As EnumTransferBlockType = EnumTransferBlockType.HEADER
        Dim bHasNextPage As Boolean = False 'Array.Length > 128: Get the length of bytes then
        Dim bDownloadSuccess As Boolean = False
        Dim iPageSize As Integer = CS_PAGE_100TP_PAGE_SIZE

        Dim aDataReceived As Byte() = New Byte() {}
        Dim aModeAData As Byte() = New Byte() {}
        Dim iDataAdded As Integer = 0
        Dim iChecksumIndex As Integer = 0

        aModeAData = aData

        ' For data that is already aligned only whole pages are counted, so a partial last page
        ' lies outside the end check.
        iChecksumIndex = aModeAData.Length \ CS_PAGE_100TP_PAGE_SIZE
        If GetPageAlignedAddressAndData(iStartAddress, aModeAData) > 0 Then iChecksumIndex = aModeAData.Length \ CS_PAGE_100TP_PAGE_SIZE

        ' Same limits as Mode A: -5 for the address range, -6 for missing or oversized data.
        If iStartAddress < NVM_STARTING_ADDRESS_NSA Or iStartAddress > NVM_End_Address Or (iStartAddress + (iChecksumIndex * CS_PAGE_100TP_PAGE_SIZE)) > NVM_End_Address Then
            Return -5
        ElseIf aModeAData Is Nothing OrElse aModeAData.Length > (NVM_End_Address - NVM_STARTING_ADDRESS_NSA) Then
            Return -6
        End If

        '4) Send Phase II command header
        Try
            'Save the current read timeout
            iSaveReadTimeout = ReadTimeout
            'When downloading data to non-volatile memories time-outs may occur due to bad NVM status. It is reasonable that the Fast LIN slave responses to repeating Fast LIN frames during such a bad NVM status by repeating the same status byte increasing 
            'Bootloader FLASH Program Modes 1-3, Interface Architectural Specification.pdf Page 14
            iSaveTransferRetriesRawPacket = TransferRetriesRawPacket
            iSaveTransferRetriesData = TransferRetriesData
            Try
                ReadTimeout = PHASE_II_DEFAULT_TIME 'Override the read timeout for PHASE II
            Catch ex As Exception 'InvalidOperationExceptions
                Return -10
            End Try
            ' Both retry counts drop to 1 for the download and are restored in Finally, including
            ' after an exception.
            TransferRetriesRawPacket = 1
            TransferRetriesData = 1

            'Send download data here

            bHasNextPage = (aModeAData.Length > CS_PAGE_100TP_PAGE_SIZE)
            'Get the expected data bytes of the command
            Do
                ' Block order is HEADER, then one DATA block per full page while more than 128
                ' bytes remain, then one EOT with the last 1 to 128 bytes. Example: 300 bytes send
                ' HEADER, two DATA blocks, and an EOT of 44 bytes padded to 128.
                Select Case oBlockType
                    Case EnumTransferBlockType.HEADER
                        'Send header block
                        ReDim aTransmitRaw(7)
                        aTransmitRaw(0) = CByte(oBlockType)
                        aTransmitRaw(1) = &H2 'Send Mode 2 command
                        aTransmitRaw(2) = CByte((iStartAddress And &HFF000000) >> 24)
                        aTransmitRaw(3) = CByte((iStartAddress And &HFF0000) >> 16)
                        aTransmitRaw(4) = CByte((iStartAddress And &HFF00) >> 8)
                        aTransmitRaw(5) = CByte(iStartAddress And &HFF)
                        ' 0x82 when more than one page follows, 0x83 for a single block.
                        aTransmitRaw(6) = CByte(IIf(bHasNextPage, &H82, &H83)) 'C Checksum

                        iRawTxDataToSendLength = 8
                        If bHasNextPage Then
                            oBlockType = EnumTransferBlockType.DATA
                        Else
                            oBlockType = EnumTransferBlockType.EOT
                        End If
                    Case EnumTransferBlockType.DATA
                        'Check if there is any data left

                        If aModeAData.Length <= iDataAdded + CS_PAGE_100TP_PAGE_SIZE Then
                            oBlockType = EnumTransferBlockType.EOT
                            ' Continue Do jumps to the Loop Until test, not back to the top. It
                            ' carries on only because bDownloadSuccess is still False and
                            ' iRawRxReceivedDataLength still holds the previous frame's positive
                            ' reply, so the next pass builds the EOT block.
                            Continue Do
                        Else
                            ' A DATA frame is the type byte, 128 data bytes and the XOR: 130
                            ' bytes.
                            ReDim aTransmitRaw(129)
                            aTransmitRaw(0) = CByte(oBlockType)

                            Array.Copy(aModeAData, iDataAdded, aTransmitRaw, 1, iPageSize)
                            iDataAdded += iPageSize

                            iRawTxDataToSendLength = 130

                        End If

                    Case EnumTransferBlockType.EOT
                        'Check if there is any data left
                        Dim iLastPageSize As Byte = CByte(aModeAData.Length - iDataAdded)

                        ' A multi-page EOT is always 131 bytes: type, length, data zero-padded to
                        ' 128, and the XOR. Single-block transfers send only the length plus 3
                        ' bytes.
                        If bHasNextPage Then
                            ReDim aTransmitRaw(130)
                            aTransmitRaw(0) = CByte(oBlockType)
                            aTransmitRaw(1) = iLastPageSize
                            'Data length index will always be 128 for last block or less
                            Array.Copy(aModeAData, iDataAdded, aTransmitRaw, 2, iLastPageSize)
                            iDataAdded += iLastPageSize

                            'Clear the rest of the array
                            For i = 2 + iLastPageSize To 130
                                aTransmitRaw(i) = 0
                            Next

                            iRawTxDataToSendLength = 131

                        Else 'Less than one full page data or EOT
                            ' Example: 44 bytes give a 47-byte frame, and empty data gives a
                            ' 3-byte EOT with length 0.
                            ReDim aTransmitRaw(iLastPageSize + 3 - 1)
                            aTransmitRaw(0) = CByte(oBlockType)
                            aTransmitRaw(1) = CByte(iLastPageSize)
                            Array.Copy(aModeAData, iDataAdded, aTransmitRaw, 2, iLastPageSize)
                            iDataAdded += iLastPageSize

                            iRawTxDataToSendLength = iLastPageSize + 3

                        End If
                        ' This is set while the EOT frame is built, before it is sent. The loop
                        ' stops after the EOT reply whatever that reply was, and the method
                        ' returns that reply's result.
                        bDownloadSuccess = True

                End Select

                ' The XOR of every byte except the last, for header, data and EOT blocks alike.
                aTransmitRaw(aTransmitRaw.Length - 1) = CalculateXORChecksum(aTransmitRaw) 'Add CS

                aDataReceived = New Byte() {0}
                iRawRxExpectedDataLength = aDataReceived.Length
                oErrorPacket = New ControlBox.SErrorPacket
                iRawRxReceivedDataLength = TransferEncapsulatedLINData(aTransmitRaw, iRawTxDataToSendLength, aDataReceived, iRawRxExpectedDataLength, oErrorPacket)
                ' The loop stops on any result of 0 or less: negative values exit below, and 0
                ' ends it through the Loop Until test.
                If iRawRxReceivedDataLength > 0 Then
                    '6) Check returned data
                    If aDataReceived(0) = CByte(EnumErrorPacketCode.C_ACKNOWLEDGE) Then
                        '7) Mode accepted

                    Else
                        '5) Byte confirm Error Event (command not accepted)
                        iRawRxReceivedDataLength = -50
                        Exit Do
                    End If
                Else
                    'There is a package error
                    If iRawRxReceivedDataLength <> 0 Then Exit Do
                End If

            Loop Until bDownloadSuccess Or iRawRxReceivedDataLength <= 0

        Catch ex As Exception 'InvalidOperationExceptions
            Return -1 'No usefull info can be returned
        Finally
            Try
                'Restore read timeout
                ReadTimeout = iSaveReadTimeout
            Catch ex As Exception 'InvalidOperationExceptions
                iRawRxReceivedDataLength = -20
            End Try
            TransferRetriesRawPacket = iSaveTransferRetriesRawPacket
            TransferRetriesData = iSaveTransferRetriesData
        End Try

        Return iRawRxReceivedDataLength
    End Function

    ''' <summary>Performs Phase II Mode 1</summary>
    ''' <return>As integer based on "Phase II, Mode 1 Return Code values" table</return>
    Friend Function PerformPhaseII_Mode1() As Integer
        Dim iSaveReadTimeout As Integer
        Dim aTransmitRaw() As Byte = New Byte() {}
        Dim iRawTxDataToSendLength As Integer
        Dim aReceivedRaw() As Byte = New Byte() {}
        Dim iRawRxExpectedDataLength As Integer
        Dim iRawRxReceivedDataLength As Integer = 0
        Dim oErrorPacket As New ControlBox.SErrorPacket

        '4) Send Phase II command header
        Try
            'Save the current read timeout
            iSaveReadTimeout = ReadTimeout
            Try
                ReadTimeout = PHASE_II_DEFAULT_TIME 'Override the read timeout for PHASE II
            Catch ex As Exception 'InvalidOperationExceptions
                Return -10
            End Try

            'Get the expected data bytes of the command
            ReDim aTransmitRaw(7)
            aTransmitRaw(0) = 0 'start byte
            ' Mode 1 sends only the mode byte with zero parameters and expects one reply byte.
            aTransmitRaw(1) = &H1 'Send Mode 1 command
            aTransmitRaw(2) = 0
            aTransmitRaw(3) = 0
            aTransmitRaw(4) = 0
            aTransmitRaw(5) = 0
            aTransmitRaw(6) = 0 'OptionByte
            aTransmitRaw(aTransmitRaw.Length - 1) = CalculateXORChecksum(aTransmitRaw) 'The last byte is a checksum

            iRawTxDataToSendLength = 8
            ReDim aReceivedRaw(0) '1 byte returned
            iRawRxExpectedDataLength = aReceivedRaw.Length
            oErrorPacket = New ControlBox.SErrorPacket
            iRawRxReceivedDataLength = TransferEncapsulatedLINData(aTransmitRaw, iRawTxDataToSendLength, aReceivedRaw, iRawRxExpectedDataLength, oErrorPacket)

            If iRawRxReceivedDataLength > 0 Then
                '6) Check returned data
                If aReceivedRaw(0) = CByte(EnumErrorPacketCode.C_ACKNOWLEDGE) Then
                    '7) Mode accepted

                Else
                    '9) Byte confirm protection error...
                    iRawRxReceivedDataLength = -50
                End If
            Else
                'There is a package error
            End If

        Catch ex As Exception 'InvalidOperationExceptions
            Return -1 'No usefull info can be returned
        Finally
            Try
                'Restore read timeout
                ReadTimeout = iSaveReadTimeout
            Catch ex As Exception 'InvalidOperationExceptions
                iRawRxReceivedDataLength = -20
            End Try
        End Try

        Return iRawRxReceivedDataLength
    End Function

#Region "100TP Data Download"


    ''' <summary>Writes data to the Configuration Sector 1 100TP Page</summary>
    ''' <param name="CSPage">100TP Page. Must be from PAGE1_100TP to PAGE8_100TP.</param>
    ''' <param name="lstCSPageData">List of structures containing Address Offset and DataByte to be written</param>
    ''' <return>As integer based on "Phase II, Mode 0 Return Code values" table</return>
    Friend Function WriteCSPageData(ByVal CSPage As EnumConfigurationSectorPage, ByVal lstCSPageData As List(Of StructCSPageData)) As Integer
        Dim iPreloadedPageAddress As Integer = RAM_PRELOADING_100TP_ADDRESS_OFFSET
        Dim iDataCount As Integer = 0
        Dim aCompleteData As Byte() = New Byte() {}

        ' A count byte followed by the pairs, so n entries give 2n + 1 bytes; for example, 3
        ' entries give 7. Mode 0 accepts at most 127 bytes, which is 63 pairs. CByte throws on a
        ' count above 255 before any transfer.
        ReDim aCompleteData(lstCSPageData.Count * 2)
        iDataCount = lstCSPageData.Count
        aCompleteData(0) = CByte(iDataCount)
        Dim i As Integer = 1    'Byte 0 is length of data, the pairs start at index 1
        For Each byteData As StructCSPageData In lstCSPageData
            aCompleteData(i) = byteData.AddressOffset
            aCompleteData(i + 1) = byteData.DataByte
            i += 2
        Next

        ' The page travels in the Mode 0 header, where the start address is replaced by the
        ' preload offset again.
        Return PerformPhaseII_Mode0(iPreloadedPageAddress, EnumOptionMode0.RAM_CONFIGURATION_SECTOR_DOWNLOAD, aCompleteData, CSPage)
    End Function


    ''' <summary>Performs Phase II Mode 0</summary>
    ''' <param name="iStartAddress">Starting address of the download data</param>
    ''' <param name="aData">Data to be downloaded. Length can be <= 128Byte in RAM_CONFIGURATION_SECTOR_DOWNLOAD mode or any length in RAM_DOWNLOAD option mode byte</param>
    ''' <param name="oOptionByte">Configuration Sector Page selection byte (1-8)</param>
    ''' <return>As integer based on "Phase II, Mode 0 Return Code values" table</return>
    Friend Function PerformPhaseII_Mode0(ByVal iStartAddress As Integer, ByVal oOptionByte As EnumOptionMode0, ByVal aData As Byte(), Optional ByVal oCSPage As EnumConfigurationSectorPage = EnumConfigurationSectorPage.PAGE1_100TP) As Integer
        Dim iSaveReadTimeout As Integer
        Dim aTransmitRaw() As Byte = New Byte() {}
        Dim iRawTxDataToSendLength As Integer
        Dim iRawRxExpectedDataLength As Integer
        Dim iRawRxReceivedDataLength As Integer
        Dim oErrorPacket As New ControlBox.SErrorPacket

        Dim iSaveTransferRetriesRawPacket As Integer
        Dim iSaveTransferRetriesData As Integer

        Dim oBlockType As EnumTransferBlockType = EnumTransferBlockType.HEADER
        Dim bHasNextPage As Boolean = False 'Array.Length > 128: Get the length of bytes then
        Dim bDownloadSuccess As Boolean = False
        Dim iPageSize As Byte = 128 'The preloaded pages 100TP are always containing 128x1B packets (128 bytes)

        Dim aDataReceived As Byte() = New Byte() {}
        Dim iDataAdded As Integer = 0

        ' Computed before the header is built; the configuration-sector path forces it back to
        ' False.
        bHasNextPage = (aData.Length > CS_PAGE_100TP_PAGE_SIZE)

        Try
            'Save the current read timeout
            iSaveReadTimeout = ReadTimeout
            'When downloading data to non-volatile memories time-outs may occur due to bad NVM status. It is reasonable that the Fast LIN slave responses to repeating Fast LIN frames during such a bad NVM status by repeating the same status byte increasing 
            'Bootloader FLASH Program Modes 1-3, Interface Architectural Specification.pdf Page 14
            iSaveTransferRetriesRawPacket = TransferRetriesRawPacket
            iSaveTransferRetriesData = TransferRetriesData
            Try
                ReadTimeout = PHASE_II_DEFAULT_TIME 'Override the read timeout for PHASE II
            Catch ex As Exception 'InvalidOperationExceptions
                Return -10
            End Try
            TransferRetriesRawPacket = 1
            TransferRetriesData = 1

            'Send download data here

            'Get the expected data bytes of the command
            Do
                Select Case oBlockType
                    Case EnumTransferBlockType.HEADER
                        'Send header block
                        If oOptionByte = EnumOptionMode0.RAM_CONFIGURATION_SECTOR_DOWNLOAD Then 'Preloading option byte
                            ' The caller's start address is ignored for configuration-sector
                            ' downloads. Data over 127 bytes returns -15 before anything is sent,
                            ' and Finally still restores the timeout and the retry counts.
                            iStartAddress = RAM_PRELOADING_100TP_ADDRESS_OFFSET
                            If aData.Length > &H7F Then Return -15 'OutOfNVMMemory
                            iPageSize = aData.Length
                            bHasNextPage = False
                        Else
                            If bHasNextPage Then
                                iPageSize = 128
                            Else
                                iPageSize = aData.Length
                            End If

                        End If


                        ReDim aTransmitRaw(7)
                        aTransmitRaw(0) = CByte(oBlockType)
                        aTransmitRaw(1) = &H0 'Send Mode 0 command
                        ' Only the low 16 bits of the start address are sent, high byte first:
                        ' 0x400 goes out as 04 00.
                        aTransmitRaw(2) = CByte((iStartAddress And &HFF00) >> 8)
                        aTransmitRaw(3) = CByte(iStartAddress And &HFF)
                        ' Byte 4 is the length of the frame that follows the header: data + 3 for
                        ' a single EOT block, or 128 + 2 for a DATA block. Example: 7 bytes of
                        ' configuration data give 10.
                        aTransmitRaw(4) = CByte(iPageSize + CByte(IIf(bHasNextPage, 2, 3))) 'C Checksum included
                        If oOptionByte = EnumOptionMode0.RAM_CONFIGURATION_SECTOR_DOWNLOAD Then 'Preloading option byte
                            aTransmitRaw(5) = CByte(oCSPage)
                        Else
                            aTransmitRaw(5) = 0
                        End If
                        ' 0x00 for a RAM download, 0xF0 for a configuration-sector download.
                        aTransmitRaw(6) = oOptionByte

                        iRawTxDataToSendLength = 8
                        If bHasNextPage Then
                            oBlockType = EnumTransferBlockType.DATA
                        Else
                            oBlockType = EnumTransferBlockType.EOT
                        End If
                    Case EnumTransferBlockType.DATA
                        'Check if there is any data left

                        If aData.Length <= iDataAdded + CS_PAGE_100TP_PAGE_SIZE Then
                            oBlockType = EnumTransferBlockType.EOT
                            ' Continue Do goes to the Loop Until test. The loop carries on into
                            ' the EOT block only because the previous frame left a positive reply
                            ' count and bDownloadSuccess is still False.
                            Continue Do
                        Else
                            ReDim aTransmitRaw(129)
                            aTransmitRaw(0) = CByte(oBlockType)

                            ' iPageSize is 128 here, because only a multi-page transfer reaches
                            ' the DATA blocks.
                            Array.Copy(aData, iDataAdded, aTransmitRaw, 1, iPageSize)
                            iDataAdded += iPageSize

                            iRawTxDataToSendLength = 130

                        End If

                    Case EnumTransferBlockType.EOT
                        'Check if there is any data left
                        Dim iLastPageSize As Byte = CByte(aData.Length - iDataAdded)

                        If bHasNextPage Then
                            ReDim aTransmitRaw(130)
                            aTransmitRaw(0) = CByte(oBlockType)
                            aTransmitRaw(1) = iLastPageSize
                            'Data length index will always be 128 for last block or less
                            Array.Copy(aData, iDataAdded, aTransmitRaw, 2, iLastPageSize)
                            iDataAdded += iLastPageSize

                            'Clear the rest of the array
                            For i = 2 + iLastPageSize To 130
                                aTransmitRaw(i) = 0
                            Next

                            iRawTxDataToSendLength = 131

                        Else 'Don't need Full 128Bytes
                            ' Configuration-sector data always takes this path, so its frame is
                            ' the data length plus 3 bytes.
                            ReDim aTransmitRaw(iLastPageSize + 3 - 1)
                            aTransmitRaw(0) = CByte(oBlockType)
                            aTransmitRaw(1) = CByte(iLastPageSize)
                            Array.Copy(aData, iDataAdded, aTransmitRaw, 2, iLastPageSize)
                            iDataAdded += iLastPageSize

                            iRawTxDataToSendLength = iLastPageSize + 3

                        End If
                        ' This is set before the EOT frame is sent, so the loop ends after that
                        ' frame's reply and returns its result.
                        bDownloadSuccess = True

                End Select

                aTransmitRaw(aTransmitRaw.Length - 1) = CalculateXORChecksum(aTransmitRaw) 'Add CS

                aDataReceived = New Byte() {0}
                iRawRxExpectedDataLength = aDataReceived.Length
                oErrorPacket = New ControlBox.SErrorPacket
                iRawRxReceivedDataLength = TransferEncapsulatedLINData(aTransmitRaw, iRawTxDataToSendLength, aDataReceived, iRawRxExpectedDataLength, oErrorPacket)
                If iRawRxReceivedDataLength > 0 Then
                    '6) Check returned data
                    If aDataReceived(0) = CByte(EnumErrorPacketCode.C_ACKNOWLEDGE) Then
                        '7) Mode accepted

                    Else
                        '5) Byte confirm Error Event (command not accepted)
                        iRawRxReceivedDataLength = -50
                        Exit Do
                    End If
                Else
                    'There is a package error
                    If iRawRxReceivedDataLength <> 0 Then Exit Do
                End If

            Loop Until bDownloadSuccess Or iRawRxReceivedDataLength <= 0

        Catch ex As Exception 'InvalidOperationExceptions
            Return -1 'No usefull info can be returned
        Finally
            Try
                'Restore read timeout
                ReadTimeout = iSaveReadTimeout
            Catch ex As Exception 'InvalidOperationExceptions
                iRawRxReceivedDataLength = -20
            End Try
            TransferRetriesRawPacket = iSaveTransferRetriesRawPacket
            TransferRetriesData = iSaveTransferRetriesData
        End Try

        Return iRawRxReceivedDataLength
    End Function

#End Region


#End Region

#Region "Private" 'Byte components: <Byte 2><Byte 1><Byte 0>

    Private Function CalculateInverted16BitChecksum(ByVal aData As Byte()) As UInt16
        ' Sums the whole array, so any zero padding added by realignment is included.
        Return CalculateInverted16BitChecksum(aData, 0, aData.Length)
    End Function

    Private Function CalculateInverted16BitChecksum(ByVal aData As Byte(), ByVal iStartIndex As Integer, ByVal iLength As Integer) As UInt16
        Dim iChksumRet As UInt16 = 0
        Dim iIncrement As Integer = iStartIndex
        ' XORs little-endian 16-bit words and then inverts the result. Example: bytes 01 02 03 04
        ' give words 0x0201 and 0x0403, XOR 0x0602, returned as 0xF9FD. An odd trailing byte is
        ' left out, the range is clipped to the array end, and fewer than two bytes give 0xFFFF.
        For iIncrement = iStartIndex To Math.Min(iStartIndex + iLength, aData.Length) - 2 Step 2
            iChksumRet = iChksumRet Xor BitConverter.ToUInt16(aData, iIncrement)
        Next
        'Return the reversed CS data (~complement then) 1 = 0, 0 = 1
        Return CUShort(Not iChksumRet)
    End Function

    ''' <summary>Calculates the XOR checksum of the Fast LIN packet</summary>
    Private Function CalculateXORChecksum(ByVal aData As Byte()) As Byte
        ' The last byte is the checksum slot and is excluded. Example: the GET_CHIP_ID frame 00 0A
        ' 00 00 00 00 00 gives 0x0A; the mass-erase frame 00 04 00 00 00 00 C0 gives 0xC4.
        Return CalculateXORChecksum(aData, 0, aData.Length - 1)
    End Function

    ''' <summary>Calculates the XOR checksum of iLength bytes starting at iStartIndex</summary>
    Private Function CalculateXORChecksum(ByVal aData As Byte(), ByVal iStartIndex As Integer, ByVal iLength As Integer) As Byte
        Dim iChksumRet As Byte = 0
        Dim iIncrement As Integer = iStartIndex
        ' An iLength of 0 or less runs no iterations and returns 0.
        For iIncrement = iStartIndex To iStartIndex + iLength - 1
            iChksumRet = iChksumRet Xor aData(iIncrement)
        Next
        Return iChksumRet
    End Function

    ''' <summary>De-/encapsulates taken data into the Fast LIN packet</summary>
    Private Function EncapsulateFastLINPacket(ByVal aDataToSend As Byte(), ByRef aPacketToSend As Byte()) As Integer
        ' Encapsulation adds no framing. aPacketToSend becomes a reference to the same array, so
        ' the command bytes built by the Phase II methods go out unchanged.
        aPacketToSend = aDataToSend
        Return aPacketToSend.Length
    End Function

    ''' <summary>De-/encapsulates taken data out of the Fast LIN packet</summary>
    Private Function DecapsulateFastLINPacket(ByVal aPacketReceived As Byte(), ByRef aDataReceived As Byte()) As Integer
        aDataReceived = aPacketReceived
        Return aDataReceived.Length
    End Function

    ''' <summary>
    ''' Because of Shadows, code typed as UnknownBootloader calls the base member of this name, not
    ''' this one.
    ''' </summary>
    Private Shadows Function CheckSuccessResponse(ByVal aDataReceived As Byte(), ByRef aErrorCodeDataPacket As Byte()) As Boolean
        Dim bRetVal As Boolean = False

        If aDataReceived IsNot Nothing AndAlso aDataReceived.Length = 1 Then
            aErrorCodeDataPacket = New Byte() {aDataReceived(0)}
            ' Replies of any length other than one, including the six-byte and 129-byte Mode A
            ' replies, are never treated as success here.
            bRetVal = (aDataReceived(0) = EnumErrorPacketCode.C_ACKNOWLEDGE)
        End If

        Return bRetVal
    End Function

    Private Shadows Function CheckDataErrorMessage(ByVal aDataReceived As Byte(), ByRef oErrorPacketCode As EnumErrorPacketCode, ByRef aErrorCodeDataPacket As Byte()) As Boolean
        Dim bRetVal As Boolean = False

        If aDataReceived IsNot Nothing AndAlso aDataReceived.Length = 1 Then
            ' Any byte is cast, so an unrecognised code yields an EnumErrorPacketCode value with
            ' no named member.
            oErrorPacketCode = CType(aDataReceived(0), EnumErrorPacketCode)
            aErrorCodeDataPacket = New Byte() {aDataReceived(0)}
            bRetVal = (aDataReceived(0) <> EnumErrorPacketCode.C_ACKNOWLEDGE)
        End If

        Return bRetVal
    End Function

    ''' <summary>Performs a communication in terms of a Request Data Packets and a Response Data Packets encapsulated in Fast LIN.</summary>
    ''' <param name="aDataToSend">Byte array containing the data to be sent.</param>
    ''' <param name="iDataBytesToSend">Number of bytes from aDataToSend which shall be sent.</param>
    ''' <param name="aDataToReceive">Byte array containing the data fo the responce.</param>
    ''' <param name="iDataBytesToReceive">Number of response data bytes to be received.</param>
    ''' <returns>Number of bytes transmitted/received, '-x' in case of fail </returns>
    ''' <remarks></remarks>
    Friend Function TransferEncapsulatedLINData(ByVal aDataToSend() As Byte, ByVal iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer, ByRef oPacketInfo As ControlBox.SErrorPacket) As Integer

        Return TransferData(True, aDataToSend, iDataBytesToSend, aDataToReceive, iDataBytesToReceive, oPacketInfo)
    End Function

    ''' <summary>Performs a communication in terms of a Raw Data Packets encapsulated in Fast LIN.</summary>
    ''' <param name="aDataToSend">Byte array containing the data to be sent.</param>
    ''' <param name="iDataBytesToSend">Number of bytes from aDataToSend which shall be sent.</param>
    ''' <param name="aDataToReceive">Byte array containing the data fo the responce.</param>
    ''' <param name="iDataBytesToReceive">Number of response data bytes to be received.</param>
    ''' <returns>Number of bytes transmitted/received, '-x' in case of fail </returns>
    ''' <remarks></remarks>
    Friend Overloads Function TransferData(ByVal bCapsulatedLINPacket As Boolean, ByVal aDataToSend() As Byte, ByVal iDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer, ByRef oPacketInfo As ControlBox.SErrorPacket) As Integer

        Dim iIncrement As Integer
        Dim aPacketToSend() As Byte = aDataToSend
        Dim aPacketToReceive() As Byte
        Dim iNumBytesSent As Integer
        Dim iNumBytesReceived, iNumRxBytesReceived As Integer
        Dim bTxFailure As Boolean = False
        Dim bRxFailure As Boolean = False
        Dim bByteRxFailure As Boolean = False

        Dim aErrorCodeDataPacket() As Byte = New Byte() {}
        Dim oErrorEvent As EnumErrorPacketCode
        Dim iRxLengthEncapsulated As Integer = 0

        'Encapsulate the data into Fast LIN packet
        If bCapsulatedLINPacket Then EncapsulateFastLINPacket(aDataToSend, aPacketToSend)

        ' More than 255 bytes is refused with -5 before anything is sent. The largest frame built
        ' in this class is the 131-byte multi-page EOT block.
        If iDataBytesToSend < 0 Or iDataBytesToSend > &HFF Then
            Return -5 'Invalid number of data to send
        End If

        ' With nothing to receive, the raw transfer only writes, and the method returns 0 after
        ' the first send.
        If iDataBytesToReceive <= 0 Then
            iNumBytesReceived = 0
            aPacketToReceive = Nothing
        Else
            ' iNumRxBytesReceived is still 0 here, so the receive buffer is exactly
            ' iDataBytesToReceive long.
            iNumBytesReceived = iDataBytesToReceive + iNumRxBytesReceived
            ReDim aPacketToReceive(iNumBytesReceived - 1)
        End If


        ' Runs up to iTransferRetriesData + 1 times, but only a data packet of the wrong length
        ' loops again. Acknowledge, error reply and no reply all leave after the first pass.
        For iIncrement = 0 To iTransferRetriesData 'Repeat the Transfer process as long as data received is not what was expected iTransferRetriesData times plus 1

            ' The whole aPacketToSend array is written. iDataBytesToSend is only range-checked, so
            ' callers must size the array to the frame length.
            iNumBytesSent = TransferRawPacket(aPacketToSend, aPacketToSend.Length, aPacketToReceive, iNumBytesReceived)

            'No response expected
            If iNumBytesReceived = 0 Then Return 0

            'If the event was like "target doesn't answer" then Exit For (don't repeat Transfer process: it doesn't make
            'sense to repeat the process as data format response is wrong nevertheless, in case data format is OK nor protocol, nor firmware
            'will be able to decide on the content of the response data packet (as it is ambiguous) as only for the case of error responses
            'exists a protocol). In almost all cases in which the data format is wrong, the application don't know
            'the cause (protocol level, hardwre level or firmware level). The bytes sent and bytes received can be the only clue then. So user/SW 
            'developer has to take a decision (i.e. to repeat the process or to "abandon it, fight, to continue the final goal") that process 
            'must be responsibility of the application (unless some pre-known well defined protocol logic would help) and, in all other cases, 
            'response data is wrong as any response is required or expected (and its content has no sense...), that case can be left to firmware

            If iNumBytesSent > 0 Then

                'If there are received bytes
                '(this happens when "the package has been succesfully transmitted and the response was a CNotAcknowledge --errpr response--" or,
                'if response data has been obtained (at least the Ack Response --1 byte--)...

                bByteRxFailure = False

                If bCapsulatedLINPacket Then

                    ' The decapsulated array is handed back through the caller's ByRef buffer.
                    ' Callers such as PerformPhaseII_ModeA therefore see the reply as actually
                    ' received, which can be shorter or longer than the array they allocated.
                    iNumRxBytesReceived = DecapsulateFastLINPacket(aPacketToReceive, aDataToReceive)
                End If

                ' Only a one-byte reply is sorted into acknowledge or error; longer replies are
                ' data packets even when byte 0 is 0x50. A one-byte reply other than 0x50 ends as
                ' -254, so a positive result for a one-byte request always means the byte was the
                ' acknowledge.
                If CheckSuccessResponse(aPacketToReceive, aErrorCodeDataPacket) Then
                    bTxFailure = False

                    'Check if length of RX data packet ack is correct
                    oPacketInfo.PacketType = ControlBox.EnumPacketType.SUCCESS_MESSAGE
                    oPacketInfo.RawDataPacket = aPacketToReceive
                    oPacketInfo.ErrorCodeDataPacket = aErrorCodeDataPacket
                    oPacketInfo.DateTimeString = Now.ToString

                    Exit For

                ElseIf CheckDataErrorMessage(aPacketToReceive, oErrorEvent, aErrorCodeDataPacket) Then 'The Message is a valid CNotAcknowledge (error response) 
                    'NOTE: "not CAck" as there is "data packet head" which must be "CAck" or "CNotAcknowlege"... there is no chance for a wrong "data packet head"
                    bTxFailure = True

                    oPacketInfo.PacketType = ControlBox.EnumPacketType.ERROR_MESSAGE
                    oPacketInfo.ErrorCode = oErrorEvent

                    oPacketInfo.ErrorCodeDataPacket = aErrorCodeDataPacket
                    oPacketInfo.RawDataPacket = aPacketToReceive
                    oPacketInfo.DateTimeString = Now.ToString

                    Exit For

                Else
                    'Just passing data bytes
                    bTxFailure = False
                    oPacketInfo.PacketType = ControlBox.EnumPacketType.DATA_PACKET
                    oPacketInfo.ErrorCodeDataPacket = New Byte() {}
                    oPacketInfo.RawDataPacket = aPacketToReceive
                    oPacketInfo.DateTimeString = Now.ToString
                    ' A data packet counts as good only when its length equals the requested
                    ' length exactly.
                    bByteRxFailure = (iDataBytesToReceive <> iNumRxBytesReceived)

                    If Not bByteRxFailure Then 'Data is good...
                        Exit For
                    End If

                End If

            Else
                'Always data should be obtained. In case the target didn't response for any reason, a fail is registered
                bRxFailure = True
                ' A transfer with no bytes at all is not repeated here; the raw layer has already
                ' retried the frame.
                Exit For 'If a fail happens, don't keep on trying or repeating the process on receiving a response, time is precious
            End If
        Next

        ' When several flags are set, the precedence is wrong length -1, then no reply -2, then
        ' error reply -254. Otherwise the received byte count is returned.
        If bByteRxFailure Then
            Return -1
        ElseIf bRxFailure Then
            Return -2
        ElseIf bTxFailure Then
            Return -254
        Else
            ' iRxLengthEncapsulated stays 0, so success returns the number of bytes received: for
            ' example 1 for an acknowledge, 6 for a Mode A checksum reply and 129 for a page read.
            Return IIf(iNumBytesSent > 0, iNumBytesSent - iRxLengthEncapsulated, iNumBytesSent)
        End If

    End Function


    ''' <summary>Initiates a raw data packet transfer for either Receive or Transmit. </summary>
    ''' <param name="aPacketToSend">Reference byte array containing the raw data to be sent. This parameter will be update with the raw data really send.</param>
    ''' <param name="iBytesToSend">Number of bytes from aPacketToSend which shall be sent.</param>
    ''' <param name="aPacketToReceive">Reference byte array which will contain the received raw data.</param>
    ''' <param name="iBytesToReceive">Number of bytes expected to be received.</param>
    ''' <return>Number of transmitted bytes or number of received bytes or number of transmitted bytes</return>
    ''' <remarks>Does not throw an exception but returns negative value in case of error.</remarks>
    ''' <remarks>Both parameters aPacketToSend and aPacketToReceive are valid as source or target, but not as both.</remarks>
    Friend Shadows Function TransferRawPacket(ByRef aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer) As Integer

        Dim iBytesTransferred As Integer = 0 'This variable contains the number of bytes transferred in either reception or transmission

        Dim iIncrement As Integer

        Try
            ' Runs iTransferRetriesRawPacket + 1 attempts of the same frame.
            For iIncrement = 0 To iTransferRetriesRawPacket
                'Throw away any input or output data left in serial port buffers
                oSerial.DiscardInBuffer()
                ' Both buffers are emptied before every attempt, so bytes left from a previous
                ' frame or a late reply are not read as this frame's answer.
                oSerial.DiscardOutBuffer()

                oSerial.Write(aPacketToSend, 0, iBytesToSend)

                'Try to receive data only if requested
                If iBytesToReceive > 0 Then

                    If WaitForBytesReceived(iBytesToReceive) >= 0 Then
                        'Moving out all bytes received from port into aPacketToReceive
                        iBytesTransferred = oSerial.Read(aPacketToReceive, 0, iBytesToReceive)
                        ' A short read falls through to the next attempt. After the last attempt,
                        ' the short count is what gets returned.
                        If iBytesTransferred <> iBytesToReceive Then
                            'Fail, not all expected bytes received: try again
                        Else
                            'Success
                            Exit For
                        End If
                    Else
                        'This means that not all bytes are available
                        System.Windows.Forms.Application.DoEvents() 'Give other threads a chance to run

                        'Try to read every available byte from port
                        Dim iBytesAlreadyReceived As Integer = oSerial.BytesToRead
                        If iBytesAlreadyReceived > 0 Then
                            Dim aFullPacketToReceive() As Byte = New Byte(iBytesAlreadyReceived - 1) {}
                            oSerial.Read(aFullPacketToReceive, 0, iBytesAlreadyReceived)
                            iBytesTransferred = iBytesAlreadyReceived
                            'If actually more bytes have been received than expected, return packet with all received bytes
                            'But if less bytes are received than expected, return incompletely received packet
                            If iBytesAlreadyReceived >= iBytesToReceive Then
                                ' A packet longer than requested replaces the caller's buffer.
                                ' Downstream length checks such as Length = 6 or 129 then reject
                                ' the over-long reply.
                                aPacketToReceive = aFullPacketToReceive
                                Exit For
                            Else
                                aPacketToReceive = New Byte(iBytesAlreadyReceived - 1) {}
                                Array.Copy(aFullPacketToReceive, aPacketToReceive, iBytesAlreadyReceived)
                            End If
                        End If
                    End If

                Else
                    Exit For 'No reception required, transmit data and exit
                End If

            Next

            ' Returns the count of the last attempt only. It is 0 when nothing was read, and also
            ' 0 for write-only transfers with iBytesToReceive of 0 or less.
            Return iBytesTransferred
        Catch ex As Exception
            ' Any exception from the port calls ends all remaining attempts with -1.
            Return -1
        End Try

    End Function


#End Region

End Class
End Namespace
