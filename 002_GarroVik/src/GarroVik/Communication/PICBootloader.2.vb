Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Garrovik.Communication
''' <summary>
''' Implements a serial bootloader client on top of UnknownBootloader. Each public read, write and
''' erase call splits its memory range into packets and builds a framed command: STX, command byte,
''' payload, CRC16 and ETX, with DLE escaping. The frame is sent through oSerial and a framed reply
''' is checked. Device geometry comes from StructPICBootloaderInfo, which GetBootloaderInfo must
''' fill first, because every range-based method casts SpecificBootloaderInfo to that structure.
''' </summary>
<EditorBrowsable(EditorBrowsableState.Always)> Public Class PICBootloader
    Inherits UnknownBootloader

    ''' <summary>
    ''' Read timeout in milliseconds used only while SendReadSTXEcho waits for the echoed start
    ''' byte; the caller's timeout is restored afterwards.
    ''' </summary>
    Private Const SYNC_WAIT_TIME As Integer = 50   'ms

    ''' <summary>
    ''' Pause in milliseconds that ReadRawDataPacket inserts before it waits for 64 or more bytes at
    ''' once.
    ''' </summary>
    Private Const BOOTLOADER_READ_LARGE_RAW_PACKET_TIMEOUT As Integer = 150   'ms
    ''' <summary>
    ''' Lower bound in milliseconds for the per-command timeout computed in TransferData; derived
    ''' timeouts below it are raised to it.
    ''' </summary>
    Private Const BOOTLOADER_COMMAND_TIMEOUT_GENERAL As Integer = 250  'ms

    ''' <summary>
    ''' Device table keyed first by FamilyID and then by DeviceID; GetBootloaderInfo looks up both
    ''' keys and fails with -40 when either is absent.
    ''' </summary>
    Private dicDeviceDatabaseDevices As New Dictionary(Of Integer, Dictionary(Of Integer, StructDeviceDatabase))
    ''' <summary>
    ''' Configuration-word table with the same two keys as dicDeviceDatabaseDevices, but each leaf
    ''' holds every StructConfigWords row for that device in insertion order.
    ''' </summary>
    Private dicDeviceDatabaseConfigBits As New Dictionary(Of Integer, Dictionary(Of Integer, List(Of StructConfigWords)))

    ''' <summary>
    ''' Selects the send path in TransferRawPacket. When True, a lone STX is sent and must be echoed
    ''' before the rest of the packet follows; when False, the whole packet is written at once.
    ''' </summary>
    Private bUseSTXEcho As Boolean = True
    Private Property UseSTXEcho As Boolean
        Get
            UseSTXEcho = bUseSTXEcho
        End Get
        Set(value As Boolean)
            bUseSTXEcho = value
        End Set
    End Property

#Region "Bootloader commands"

    ''' <summary>
    ''' Logical command set used by the TransferData overloads. These values are not what goes on
    ''' the wire: BuildBootloaderCommand maps each one to a CMD_* byte field below, so
    ''' CMD_READ_FLASH_MEMORY, which is 4 here, is sent as wire byte 1.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always)> Public Enum enBootloaderCommands As Integer
        CMD_READ_BOOTLOADER_INFO_PIC16 = 0
        CMD_READ_BOOTLOADER_INFO_PIC18 = 1
        CMD_READ_EEPROM = 2
        CMD_WRITE_EEPROM = 3
        CMD_READ_FLASH_MEMORY = 4
        CMD_READ_FLASH_MEMORY_CRC = 5
        CMD_WRITE_FLASH_MEMORY = 6
        CMD_ERASE_FLASH_MEMORY = 7
        CMD_WRITE_CONFIG_FUSES = 8
        CMD_RUN_APPLICATION_FIRMWARE = 9
    End Enum

    ''' <summary>
    ''' Framing bytes of the serial protocol. EscapeControlCharacters tests bytes against this enum
    ''' with Enum.IsDefined, so any member added here is also escaped with DLE inside packets.
    ''' </summary>
    Private Enum EControlCharaters As Byte
        CTRL_STX_START_OF_TEXT = &HF
        CTRL_ETX_END_OF_TEXT = &H4
        CTRL_DLE_DATA_LINK_ESCAPE = &H5
    End Enum

    Private Const C_PIC16_SUPPORT_ENABLED As Boolean = False

    ''' <summary>
    ''' Byte copies of the framing values, used when frames are built and checked.
    ''' </summary>
    Private CTRL_STX_START_OF_TEXT As Byte = EControlCharaters.CTRL_STX_START_OF_TEXT
    Private CTRL_ETX_END_OF_TEXT As Byte = EControlCharaters.CTRL_ETX_END_OF_TEXT
    Private CTRL_DLE_DATA_LINK_ESCAPE As Byte = EControlCharaters.CTRL_DLE_DATA_LINK_ESCAPE

    ''' <summary>
    ''' Wire command bytes sent after STX, each paired with a *_LENGTH value that counts the command
    ''' byte plus its fixed payload. Request builders allocate LENGTH - 1 payload bytes, so
    ''' CMD_READ_FLASH_MEMORY_LENGTH 7 yields a 6-byte payload. The write and erase helpers compare
    ''' their one-byte reply with these same values.
    ''' </summary>
    Private CMD_READ_BOOTLOADER_INFO As Byte = 0
    ''' <summary>
    ''' Expected data bytes of the info reply once framing is removed; ParsePICBootloaderInformation
    ''' accepts only 12 or 10, and only the 12-byte form carries a device ID at offset 10.
    ''' </summary>
    Private CMD_READ_BOOTLOADER_INFO_PIC16_RESPONSE_LENGTH As Integer = 12
    Private CMD_READ_BOOTLOADER_INFO_PIC18_RESPONSE_LENGTH As Integer = 10
    Private CMD_READ_FLASH_MEMORY As Byte = 1
    Private CMD_READ_FLASH_MEMORY_LENGTH As Integer = 7
    Private CMD_READ_FLASH_MEMORY_CRC As Byte = 2
    Private CMD_READ_FLASH_MEMORY_CRC_LENGTH As Integer = 7
    Private CMD_ERASE_FLASH_MEMORY As Byte = 3
    Private CMD_ERASE_FLASH_MEMORY_LENGTH As Integer = 6
    Private CMD_WRITE_FLASH_MEMORY As Byte = 4
    ''' <summary>
    ''' For data-carrying commands the constant covers the command byte and header only;
    ''' WriteFlashMemory adds the data length, giving 5 header bytes plus the data.
    ''' </summary>
    Private CMD_WRITE_FLASH_MEMORY_LENGTH_WITHOUT_DATA As Integer = 6
    Private CMD_READ_EEPROM As Byte = 5
    Private CMD_READ_EEPROM_LENGTH As Integer = 7
    Private CMD_WRITE_EEPROM As Byte = 6
    Private CMD_WRITE_EEPROM_LENGTH_WITHOUT_DATA As Integer = 7
    Private CMD_WRITE_CONFIG_FUSES As Byte = 7
    Private CMD_WRITE_CONFIG_FUSES_LENGTH_WITHOUT_DATA As Integer = 6
    Private CMD_RUN_APPLICATION_FIRMWARE As Byte = 8
    Private CMD_RUN_APPLICATION_FIRMWARE_LENGTH As Integer = 1


#End Region

#Region "Types"

    ''' <summary>
    ''' Family codes as decoded from the low nibble of byte 5 of the info reply; the numeric value
    ''' is also the outer key in both database dictionaries.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always)> Public Enum enMCU_Model As Integer
        MCU_MODEL_UNKNOWN = 0
        MCU_MODEL_BASELINE = 1
        MCU_MODEL_PIC16 = 2
        MCU_MODEL_PIC17 = 3
        MCU_MODEL_PIC18 = 4
        MCU_MODEL_PIC24 = 5
        MCU_MODEL_dsPIC30 = 6
        MCU_MODEL_dsPIC33 = 7
        MCU_MODEL_PIC32 = 8
    End Enum

    ''' <summary>
    ''' Chooses which part of flash ReadFlashMemory collects, relative to the range from
    ''' StartBootAddress to EndBootAddress.
    ''' </summary>
    Public Enum enFlashMemoryArea As Integer
        OVERALL_FLASH_MEMORY = 0
        EXCLUDE_BOOTLOADER = 1
        BOOTLOADER_ONLY = 2
    End Enum

    ''' <summary>
    ''' One device row with addresses in the device's own units. The read, write and erase loops
    ''' stop before an end field, while ConvertHexFileAddressToDeviceAddress accepts an address
    ''' equal to it.
    ''' </summary>
    Public Structure StructDeviceDatabase
        Public DeviceID As Integer
        Public FamilyID As enMCU_Model
        Public PartName As String
        Public BytePerWordFlash As Integer
        Public WriteFlashBlockSize As Integer
        Public EraseFlashBlockSize As Integer
        Public StartFlash As Long
        Public EndFlash As Long
        Public StartEE As Long
        Public EndEE As Long
        Public StartUser As Long
        Public EndUser As Long
        Public StartConfig As Integer
        Public EndConfig As Integer
        Public StartDeviceID As Integer
        Public EndDeviceID As Integer
        Public DeviceIDMask As Integer
        Public StartGPR As Long
        Public EndGPR As Long

        ''' <summary>
        ''' Takes Integer arguments although several fields are Long, so every address given through
        ''' this constructor must fit in 32 bits.
        ''' </summary>
        Public Sub New(iDeviceID As Integer, oFamiliyID As enMCU_Model, sPartName As String, iBytePerWordFlash As Integer, iWriteFlashBlockSize As Integer, iEraseFlashBlockSize As Integer, iStartFlash As Integer, iEndFlash As Integer, iStartEE As Integer, iEndEE As Integer, iStartUser As Integer, iEndUser As Integer, iStartConfig As Integer, iEndConfig As Integer, iStartDeviceID As Integer, iEndDeviceID As Integer, iDeviceIDMask As Integer, iStartGPR As Integer, iEndGPR As Integer)

            InitEntries(iDeviceID, oFamiliyID, sPartName, iBytePerWordFlash, iWriteFlashBlockSize, iEraseFlashBlockSize, iStartFlash, iEndFlash, iStartEE, iEndEE, iStartUser, iEndUser, iStartConfig, iEndConfig, iStartDeviceID, iEndDeviceID, iDeviceIDMask, iStartGPR, iEndGPR)
        End Sub

        ''' <summary>
        ''' Parses a row of 19 comma-separated fields in the same order as the InitEntries
        ''' parameters. CInt throws on a non-numeric field, and the second field becomes enMCU_Model
        ''' by its numeric value. Any other field count throws.
        ''' </summary>
        Public Sub New(sDatabaseString As String)
            Dim asSplit As String() = sDatabaseString.Split(","c)

            If asSplit.Length = 19 Then
                InitEntries(CInt(asSplit(0)), CInt(asSplit(1)), asSplit(2), CInt(asSplit(3)), CInt(asSplit(4)), CInt(asSplit(5)), CInt(asSplit(6)), CInt(asSplit(7)), CInt(asSplit(8)), CInt(asSplit(9)), CInt(asSplit(10)), CInt(asSplit(11)), CInt(asSplit(12)), CInt(asSplit(13)), CInt(asSplit(14)), CInt(asSplit(15)), CInt(asSplit(16)), CInt(asSplit(17)), CInt(asSplit(18)))
            Else
                Throw New Exception("Database string not correct for StructDeviceDatabase. Requires 19 entries separated by colons in a pre-defined order.")
            End If
        End Sub

        ''' <summary>
        ''' Shared by both constructors, so the positional order of a database string and the typed
        ''' argument list are kept in one place.
        ''' </summary>
        Private Sub InitEntries(iDeviceID As Integer, oFamiliyID As enMCU_Model, sPartName As String, iBytePerWordFlash As Integer, iWriteFlashBlockSize As Integer, iEraseFlashBlockSize As Integer, iStartFlash As Integer, iEndFlash As Integer, iStartEE As Integer, iEndEE As Integer, iStartUser As Integer, iEndUser As Integer, iStartConfig As Integer, iEndConfig As Integer, iStartDeviceID As Integer, iEndDeviceID As Integer, iDeviceIDMask As Integer, iStartGPR As Integer, iEndGPR As Integer)

            DeviceID = iDeviceID
            FamilyID = oFamiliyID
            PartName = sPartName
            BytePerWordFlash = iBytePerWordFlash
            WriteFlashBlockSize = iWriteFlashBlockSize
            EraseFlashBlockSize = iEraseFlashBlockSize
            StartFlash = iStartFlash
            EndFlash = iEndFlash
            StartEE = iStartEE
            EndEE = iEndEE
            StartUser = iStartUser
            EndUser = iEndUser
            StartConfig = iStartConfig
            EndConfig = iEndConfig
            StartDeviceID = iStartDeviceID
            EndDeviceID = iEndDeviceID
            DeviceIDMask = iDeviceIDMask
            StartGPR = iStartGPR
            EndGPR = iEndGPR
        End Sub

        ''' <summary>
        ''' A device counts as having EEPROM only when EndEE is positive; an EndEE of 0 makes
        ''' ReadEEPROM, WriteEEPROM and EraseEEPROM return -45.
        ''' </summary>
        Public ReadOnly Property HasEEPROM As Boolean
            Get
                HasEEPROM = EndEE > 0
            End Get
        End Property

        Public ReadOnly Property HasUserMemory As Boolean
            Get
                HasUserMemory = EndUser > 0
            End Get
        End Property

        ''' <summary>
        ''' Config memory counts as part of flash only when its range lies inside flash.
        ''' MCU_MODEL_PIC16 is always treated as having neither placement.
        ''' </summary>
        Public ReadOnly Property HasConfigAsFlash As Boolean
            Get
                If FamilyID = enMCU_Model.MCU_MODEL_PIC16 Then
                    HasConfigAsFlash = False
                Else
                    HasConfigAsFlash = ((EndConfig > 0) AndAlso ((StartConfig < EndFlash) And (EndConfig <= EndFlash)))
                End If
            End Get
        End Property

        Public ReadOnly Property HasConfigAsFuses As Boolean
            Get
                If FamilyID = enMCU_Model.MCU_MODEL_PIC16 Then
                    HasConfigAsFuses = False
                Else
                    ' Example with the first table row: EndConfig 3145742 is positive, and both
                    ' StartConfig 3145728 and EndConfig are at or above EndFlash 65536, so the
                    ' result is True and HasConfigAsFlash is False.
                    HasConfigAsFuses = ((EndConfig > 0) AndAlso ((StartConfig >= EndFlash) And (EndConfig >= EndFlash)))
                End If
            End Get
        End Property

        ''' <summary>
        ''' True when either placement applies; both are False for MCU_MODEL_PIC16 or when EndConfig
        ''' is 0.
        ''' </summary>
        Public ReadOnly Property HasConfig As Boolean
            Get
                HasConfig = HasConfigAsFuses Or HasConfigAsFlash
            End Get
        End Property

        ''' <summary>
        ''' The family test repeats the one inside HasConfigAsFuses, so the result equals
        ''' HasConfigAsFuses.
        ''' </summary>
        Public ReadOnly Property HasConfigReadCommand As Boolean
            Get
                HasConfigReadCommand = HasConfigAsFuses And (FamilyID <> enMCU_Model.MCU_MODEL_PIC16)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return (String.Format("FamilyID: {0}, DeviceID {1}, PartName: {2}", FamilyID, DeviceID, PartName))
        End Function
    End Structure

    ''' <summary>
    ''' One configuration register of a device: its address, its default value and a mask of
    ''' implemented bits. InitDeviceDatabaseData groups these per device.
    ''' </summary>
    Public Structure StructConfigWords
        Public DeviceID As Integer
        Public FamilyID As enMCU_Model
        Public ConfigName As String
        Public Address As Integer
        Public DefaultValue As Integer
        Public ImplementedBits As Integer

        Public Sub New(iDeviceID As Integer, oFamiliyID As enMCU_Model, sConfigName As String, iAddress As Integer, iDefaultValue As Integer, iImplementedBits As Integer)
            InitEntries(iDeviceID, oFamiliyID, sConfigName, iAddress, iDefaultValue, iImplementedBits)
        End Sub

        ''' <summary>
        ''' Parses six comma-separated fields in InitEntries order; any other count throws.
        ''' </summary>
        Public Sub New(sDatabaseString As String)
            Dim asSplit As String() = sDatabaseString.Split(","c)

            If asSplit.Length = 6 Then
                InitEntries(CInt(asSplit(0)), CInt(asSplit(1)), asSplit(2), CInt(asSplit(3)), CInt(asSplit(4)), CInt(asSplit(5)))
            Else
                Throw New Exception("Database string not correct for StructConfigWordsDatabase. Requires 6 entries separated by colons in a pre-defined order.")
            End If
        End Sub

        Private Sub InitEntries(iDeviceID As Integer, oFamiliyID As enMCU_Model, sConfigName As String, iAddress As Integer, iDefaultValue As Integer, iImplementedBits As Integer)

            DeviceID = iDeviceID
            FamilyID = oFamiliyID
            ConfigName = sConfigName
            Address = iAddress
            DefaultValue = iDefaultValue
            ImplementedBits = iImplementedBits
        End Sub

        Public Overrides Function ToString() As String
            Return (String.Format("FamilyID: {0}, DeviceID {1}, Address: {2}", FamilyID, DeviceID, Address))
        End Function
    End Structure

    ''' <summary>
    ''' Device description assembled by GetBootloaderInfo from the info reply, the device-ID read
    ''' and the database lookup. Every range method receives it boxed inside
    ''' IBootloader.StructBootloaderInfo.SpecificBootloaderInfo.
    ''' </summary>
    Public Structure StructPICBootloaderInfo
        Public BootloaderVersion As Version
        Public BootblockBytes As Integer
        Public FamilyID As enMCU_Model
        ''' <summary>
        ''' Bits 0 to 7 come from reply byte 4 and bits 8 to 11 from the high nibble of byte 5.
        ''' HasEraseFlashCommand tests bit 0 and HasEncryption tests bit 8.
        ''' </summary>
        Public CommandMask As UInt32
        Public StartBootAddress As Integer
        Public DeviceID As Integer
        Public DeviceDB As StructDeviceDatabase
        Public ConfigWords As List(Of StructConfigWords)


        ''' <summary>
        ''' Exclusive end of the boot block, e.g. StartBootAddress 0 and BootblockBytes 1024 give
        ''' 1024, which ReadFlashMemory and WriteFlashMemory then treat as the first address after
        ''' the boot block.
        ''' </summary>
        Public ReadOnly Property EndBootAddress As Integer
            Get
                EndBootAddress = StartBootAddress + BootblockBytes
            End Get
        End Property

        ''' <summary>
        ''' Bytes of flash data per device address unit. ReadFlashMemory,
        ''' IncrementFlashAddressByBytes and the write loop multiply or divide by it to convert
        ''' between byte counts and addresses; unlisted families use 1.
        ''' </summary>
        Public ReadOnly Property BytesPerAddressFlash As Integer
            Get
                Select Case FamilyID
                    Case enMCU_Model.MCU_MODEL_PIC16
                        BytesPerAddressFlash = 2
                    Case enMCU_Model.MCU_MODEL_PIC18
                        BytesPerAddressFlash = 1
                    Case enMCU_Model.MCU_MODEL_PIC24
                        BytesPerAddressFlash = 2
                    Case enMCU_Model.MCU_MODEL_PIC32
                        BytesPerAddressFlash = 1
                    Case Else
                        BytesPerAddressFlash = 1
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Mask applied to BlankValue when EraseFlashMemory fills flash without an erase command;
        ''' only the low two bytes of the masked value are written per word.
        ''' </summary>
        Public ReadOnly Property FlashWordMask As Integer
            Get
                Select Case FamilyID
                    Case enMCU_Model.MCU_MODEL_PIC16
                        FlashWordMask = &H3FFF
                    Case enMCU_Model.MCU_MODEL_PIC18
                        FlashWordMask = &HFFFF
                    Case enMCU_Model.MCU_MODEL_PIC24
                        FlashWordMask = &HFFFFFF
                    Case enMCU_Model.MCU_MODEL_PIC32
                        FlashWordMask = &HFFFFFFFF
                    Case Else
                        FlashWordMask = &HFFFF
                End Select
            End Get
        End Property

        Public ReadOnly Property ConfigWordMask As Integer
            Get
                Select Case FamilyID
                    Case enMCU_Model.MCU_MODEL_PIC16
                        ConfigWordMask = &HFF
                    Case enMCU_Model.MCU_MODEL_PIC18
                        ConfigWordMask = &HFF
                    Case enMCU_Model.MCU_MODEL_PIC24
                        ConfigWordMask = &HFFFF
                    Case enMCU_Model.MCU_MODEL_PIC32
                        ConfigWordMask = &HFFFFFFFF
                    Case Else
                        ConfigWordMask = &HFF
                End Select
            End Get
        End Property

        ''' <summary>
        ''' &amp;HFFFFFFFF as an Integer literal is -1, so every bit is set and ANDing it with a
        ''' mask returns the mask itself, e.g. &amp;H3FFF for MCU_MODEL_PIC16.
        ''' </summary>
        Public ReadOnly Property BlankValue As Integer
            Get
                BlankValue = &HFFFFFFFF
            End Get
        End Property

        ''' <summary>
        ''' Bit 8 of CommandMask. When it is set, the data-only WriteFlashMemory overload refuses
        ''' with -70, the byte loop requires MAC data, and GetMaxPacketSize reserves 43 extra header
        ''' bytes in its default branch.
        ''' </summary>
        Public ReadOnly Property HasEncryption As Boolean
            Get
                HasEncryption = ((CommandMask And &H100) <> &H0)
            End Get
        End Property

        ''' <summary>
        ''' Only MCU_MODEL_PIC16 with bit 0 of CommandMask clear reports no erase command; every
        ''' other combination returns True. EraseFlashMemory falls back to writing blank words when
        ''' this is False.
        ''' </summary>
        Public ReadOnly Property HasEraseFlashCommand As Boolean
            Get
                If (FamilyID = enMCU_Model.MCU_MODEL_PIC16) AndAlso ((CommandMask And &H1) = &H0) Then
                    HasEraseFlashCommand = False
                Else
                    HasEraseFlashCommand = True
                End If
            End Get
        End Property

        ''' <summary>
        ''' Feeds GetMaxReadDataSize, GetMaxWriteDataSize and the run length in EraseFlashMemory.
        ''' </summary>
        Public ReadOnly Property MaxPacketSize As Integer
            Get
                MaxPacketSize = GetMaxPacketSize()
            End Get
        End Property

        ''' <summary>
        ''' Derives the largest packet from the boot block size, since EndBootAddress -
        ''' StartBootAddress equals BootblockBytes. Default branch example: 1024 bytes without
        ''' encryption give 1024 - 16 = 1008, with encryption 1024 - 59 = 965. The MCU_MODEL_PIC16
        ''' branch is a fixed 90 bytes.
        ''' </summary>
        Private Function GetMaxPacketSize() As Integer
            Dim iMaxPacketSize As Integer = 0
            Dim oFamilyID As enMCU_Model = FamilyID
            Dim iStartBootAddress As Integer = StartBootAddress
            Dim iEndBootAddress As Integer = EndBootAddress
            Dim bHasEncryption As Boolean = ((CommandMask And &H100) <> &H0)

            Select Case oFamilyID
                Case enMCU_Model.MCU_MODEL_PIC16
                    iMaxPacketSize = &H5A

                Case enMCU_Model.MCU_MODEL_PIC24, enMCU_Model.MCU_MODEL_dsPIC30, enMCU_Model.MCU_MODEL_dsPIC33
                    ' Boot blocks larger than &HFFFF bytes are capped at &H7000; smaller ones lose
                    ' 1024 bytes, so 4096 gives 3072.
                    If (iEndBootAddress - iStartBootAddress) > &HFFFF Then
                        iMaxPacketSize = &H7000
                    Else
                        iMaxPacketSize = (iEndBootAddress - iStartBootAddress) - 1024
                    End If

                Case enMCU_Model.MCU_MODEL_PIC32
                    ' Example: a 16384-byte boot block gives 14336.
                    iMaxPacketSize = (iEndBootAddress - iStartBootAddress) - (2 * 1024)

                Case Else
                    Dim iHeaderBytes As Integer = 16

                    If bHasEncryption Then iHeaderBytes += 43

                    iMaxPacketSize = (iEndBootAddress - iStartBootAddress) - iHeaderBytes

            End Select

            GetMaxPacketSize = iMaxPacketSize
        End Function
    End Structure


#End Region

#Region "Constructor"

    ''' <summary>
    ''' Stores the port wrapper and builds the device tables; the serial settings are applied later
    ''' by InitSerialInterface during GetBootloaderInfo.
    ''' </summary>
    Public Sub New(oSerialInterfaceInstance As IPortWrapper)
        MyBase.New()

        Me.oSerial = oSerialInterfaceInstance
        Me.InitDeviceDatabaseData()
    End Sub

    ''' <summary>
    ''' Chains to the other constructor, then stores the callback that DoInvokeInfoUpdate uses for
    ''' progress text.
    ''' </summary>
    Public Sub New(oSerialInterfaceInstance As IPortWrapper, dInfoUpdate As IBootloader.delegateFlashToolInfoUpdate)
        Me.New(oSerialInterfaceInstance)
        Me.InfoUpdateDelegate = dInfoUpdate
    End Sub

    ''' <summary>
    ''' Fills both lookup tables from fixed rows. Devices are grouped by FamilyID and then keyed by
    ''' DeviceID, so the three rows here, all family 4, end up in one inner dictionary with keys
    ''' 672, 680 and 688.
    ''' </summary>
    Private Sub InitDeviceDatabaseData()
        Dim listDeviceDatabaseDevices As List(Of StructDeviceDatabase)
        Dim listDeviceDatabaseConfigBits As List(Of StructConfigWords)
        Dim listConfigBits As List(Of StructConfigWords)
        Dim dicConfigBits As Dictionary(Of Integer, List(Of StructConfigWords))
        Dim dictDevice As Dictionary(Of Integer, StructDeviceDatabase)

        ' The tables are replaced rather than cleared, so calling this again discards any earlier
        ' content.
        Me.dicDeviceDatabaseDevices = New Dictionary(Of Integer, Dictionary(Of Integer, PICBootloader.StructDeviceDatabase))
        Me.dicDeviceDatabaseConfigBits = New Dictionary(Of Integer, Dictionary(Of Integer, List(Of PICBootloader.StructConfigWords)))

        listDeviceDatabaseDevices = New List(Of StructDeviceDatabase)
        ' Each row lists the 19 fields in StructDeviceDatabase constructor order, starting with
        ' DeviceID, FamilyID and PartName.
        listDeviceDatabaseDevices.Add(New StructDeviceDatabase("672,4,PIC18F46K22,2,64,64,0,65536,15728640,15729664,2097152,2097160,3145728,3145742,4194302,4194304,65504,0,3896"))
        listDeviceDatabaseDevices.Add(New StructDeviceDatabase("680,4,PIC18F45K22,2,64,64,0,32768,15728640,15728896,2097152,2097160,3145728,3145742,4194302,4194304,65504,0,1536"))
        listDeviceDatabaseDevices.Add(New StructDeviceDatabase("688,4,PIC18F44K22,2,64,64,0,16384,15728640,15728896,2097152,2097160,3145728,3145742,4194302,4194304,65504,0,768"))

        ' A repeated FamilyID and DeviceID pair throws, which aborts construction; the table holds
        ' exactly one row per device.
        For Each dbEntry As StructDeviceDatabase In listDeviceDatabaseDevices
            If Me.dicDeviceDatabaseDevices.ContainsKey(dbEntry.FamilyID) = False Then
                dictDevice = New Dictionary(Of Integer, StructDeviceDatabase)
                Me.dicDeviceDatabaseDevices.Add(dbEntry.FamilyID, dictDevice)
            Else
                dictDevice = Me.dicDeviceDatabaseDevices.Item(dbEntry.FamilyID)
            End If

            If (dictDevice.ContainsKey(dbEntry.DeviceID) = False) Then
                dictDevice.Add(dbEntry.DeviceID, dbEntry)
            Else
                Throw New Exception("Device entry already available in DeviceDataBase: " & dbEntry.ToString)
            End If
        Next dbEntry

        listDeviceDatabaseConfigBits = New List(Of StructConfigWords)
        ' Each row holds DeviceID, FamilyID, register name, address, default value and
        ' implemented-bit mask, in StructConfigWords order.
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("672,4,CONFIG1H,3145729,37,255"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("672,4,CONFIG2L,3145730,31,31"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("672,4,CONFIG2H,3145731,63,63"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("672,4,CONFIG3H,3145733,191,191"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("672,4,CONFIG4L,3145734,133,197"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("672,4,CONFIG5L,3145736,15,15"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("672,4,CONFIG5H,3145737,192,192"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("672,4,CONFIG6L,3145738,15,15"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("672,4,CONFIG6H,3145739,224,224"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("672,4,CONFIG7L,3145740,15,15"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("672,4,CONFIG7H,3145741,64,64"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("680,4,CONFIG1H,3145729,37,255"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("680,4,CONFIG2L,3145730,31,31"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("680,4,CONFIG2H,3145731,63,63"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("680,4,CONFIG3H,3145733,191,191"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("680,4,CONFIG4L,3145734,133,197"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("680,4,CONFIG5L,3145736,15,15"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("680,4,CONFIG5H,3145737,192,192"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("680,4,CONFIG6L,3145738,15,15"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("680,4,CONFIG6H,3145739,224,224"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("680,4,CONFIG7L,3145740,15,15"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("680,4,CONFIG7H,3145741,64,64"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("688,4,CONFIG1H,3145729,37,255"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("688,4,CONFIG2L,3145730,31,31"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("688,4,CONFIG2H,3145731,63,63"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("688,4,CONFIG3H,3145733,191,191"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("688,4,CONFIG4L,3145734,133,197"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("688,4,CONFIG5L,3145736,3,3"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("688,4,CONFIG5H,3145737,192,192"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("688,4,CONFIG6L,3145738,3,3"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("688,4,CONFIG6H,3145739,224,224"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("688,4,CONFIG7L,3145740,3,3"))
        listDeviceDatabaseConfigBits.Add(New StructConfigWords("688,4,CONFIG7H,3145741,64,64"))

        ' Config rows are appended per device in list order, so a device's ConfigWords list keeps
        ' the order of the rows above; repeated rows are accepted here.
        For Each dbEntry As StructConfigWords In listDeviceDatabaseConfigBits
            If Me.dicDeviceDatabaseConfigBits.ContainsKey(dbEntry.FamilyID) = False Then
                dicConfigBits = New Dictionary(Of Integer, List(Of StructConfigWords))
                Me.dicDeviceDatabaseConfigBits.Add(dbEntry.FamilyID, dicConfigBits)
            Else
                dicConfigBits = Me.dicDeviceDatabaseConfigBits(dbEntry.FamilyID)
            End If

            If dicConfigBits.ContainsKey(dbEntry.DeviceID) = False Then
                listConfigBits = New List(Of StructConfigWords)
                dicConfigBits.Add(dbEntry.DeviceID, listConfigBits)
            Else
                listConfigBits = dicConfigBits.Item(dbEntry.DeviceID)
            End If

            listConfigBits.Add(dbEntry)
        Next dbEntry
    End Sub

#End Region

#Region "Transfer data"

    ''' <summary>
    ''' Prepares the port before the first command. Both buffers are emptied, DTR is held low and
    ''' the line is set to 115200 baud, 8 data bits, no parity and one stop bit, using the
    ''' instance's read and write timeouts. Any exception from the wrapper becomes -10, which
    ''' GetBootloaderInfo returns unchanged.
    ''' </summary>
    Protected Overrides Function InitSerialInterface() As Integer
        Try
            With Me.oSerial
                .DiscardOutBuffer()
                .DiscardInBuffer()
                .DtrEnable = False

                .BaudRate = 115200
                .Parity = SerialPortWrapper.EParity.None
                .DataBits = 8
                .StopBits = SerialPortWrapper.EStopBits.One

                .ReadTimeout = Me.iTimeoutRead
                .WriteTimeout = Me.iTimeoutWrite
            End With
        Catch ex As Exception
            Return (-10)
        End Try

        Return (0)
    End Function

    ''' <summary>
    ''' Reports this implementation's class to the generic bootloader layer.
    ''' </summary>
    Public Overrides Function GetDeviceType() As EnumBootloaderClass
        GetDeviceType = Communication.EnumBootloaderClass.PIC
    End Function

    ''' <summary>
    ''' Sends one framed packet and collects one reply, repeating the whole exchange up to
    ''' TransferRetriesRawPacket + 1 times until the result is positive. With iBytesToReceive above
    ''' 0 the result is the unescaped reply length from ReadEscapedRawDataPacket; otherwise it is
    ''' the count of bytes already waiting. Exceptions give -1, and a negative echo result is
    ''' returned at once without retrying.
    ''' </summary>
    Friend Function TransferRawPacket(aPacketToSend As Byte(), iBytesToSend As Integer, ByRef aPacketToReceive As Byte(), iBytesToReceive As Integer, Optional bReceivePacketIncludesCRC As Boolean = True) As Integer
        Dim iResult As Integer = 0
        Dim iRetries As Integer = 0
        Dim bEchoTimeouted As Boolean = False

        Try
            For iRetries = 0 To TransferRetriesRawPacket
                ' Stale bytes from an earlier exchange are dropped before each attempt, so they
                ' cannot be read as part of this reply.
                Me.oSerial.DiscardInBuffer()
                Me.oSerial.DiscardOutBuffer()

                If (Me.UseSTXEcho = False) Then
                    Me.oSerial.Write(aPacketToSend, 0, iBytesToSend)
                Else
                    ' On the echo path only STX goes out first; after a confirmed echo the packet
                    ' is written from index 1, so STX is not sent twice.
                    iResult = SendReadSTXEcho()

                    If (iResult < 0) Then
                        Return (iResult)
                    End If

                    Me.oSerial.Write(aPacketToSend, 1, aPacketToSend.Length - 1)
                    ' This makes the reader run with bDataLeftStartsWithSTX False, so it reads
                    ' without waiting for a leading STX and prepends one afterwards, which keeps
                    ' the frame checks in ReadEscapedRawDataPacket valid.
                    bEchoTimeouted = True
                End If

                If (iBytesToReceive > 0) Then
                    iResult = ReadEscapedRawDataPacket(aPacketToReceive, Not bEchoTimeouted, bReceivePacketIncludesCRC)
                Else
                    ' With no reply expected nothing is awaited; any bytes already in the input
                    ' buffer are read, and since iBytesToReceive is 0 here a nonempty read
                    ' replaces aPacketToReceive.
                    Dim iBytesToRead As Integer = Me.oSerial.BytesToRead

                    If iBytesToRead > 0 Then
                        Dim aData As Byte() = New Byte(iBytesToRead - 1) {}
                        Me.oSerial.Read(aData, 0, iBytesToRead)
                        iResult = iBytesToRead

                        If iBytesToRead >= iBytesToReceive Then
                            aPacketToReceive = aData
                        Else
                            Array.Copy(aData, aPacketToReceive, iBytesToRead)
                        End If
                    End If
                End If

                If (iResult > 0) Then Exit For
            Next iRetries

            Return (iResult)
        Catch exc As Exception
            Return (-1)
        End Try
    End Function

    ''' <summary>
    ''' Synchronises with the device by sending one STX and waiting for it to come back, with the
    ''' read timeout lowered to SYNC_WAIT_TIME for up to 11 rounds. Returns 1 once the echo arrives
    ''' and -8 after 10 wrong bytes. Returns -7 when the last failed wait came at or after round
    ''' TransferRetriesRawPacket, and -1 on an exception. Finally restores the original ReadTimeout
    ''' on every exit.
    ''' </summary>
    Private Function SendReadSTXEcho() As Integer
        Dim iResult As Integer = 0
        Dim iBytesToRead As Integer = 1
        Dim aData As Byte()
        Dim iQuerySyncRetry As Integer = 10
        Dim bEchoTimeout As Boolean = False
        Dim iReadTimeoutCurrent As Integer
        Dim iDataBytesReadErrors As Integer = 0
        Dim iRetries As Integer
        Dim iTransferRetriesOriginal As Integer

        iReadTimeoutCurrent = Me.ReadTimeout
        iTransferRetriesOriginal = Me.TransferRetriesRawPacket

        Try
            Me.ReadTimeout = SYNC_WAIT_TIME

            For iRetries = 0 To iQuerySyncRetry
                ReDim aData(iBytesToRead - 1)

                ' Both buffers are cleared each round, so a late echo from an earlier round is not
                ' taken for the current one.
                Me.oSerial.DiscardInBuffer()
                Me.oSerial.DiscardOutBuffer()

                Me.oSerial.Write(New Byte() {EControlCharaters.CTRL_STX_START_OF_TEXT}, 0, 1)

                If (Me.WaitForBytesReceived(1) >= 0) Then
                    iResult = Me.oSerial.Read(aData, 0, iBytesToRead)

                    If iResult <> iBytesToRead Then
                        Continue For
                    End If

                    If aData(0) = EControlCharaters.CTRL_STX_START_OF_TEXT Then
                        bEchoTimeout = False
                        Exit For
                    Else
                        ' Bytes other than STX count toward a limit of 10 across all rounds;
                        ' reaching it ends synchronisation with -8 even if rounds remain.
                        iDataBytesReadErrors += 1

                        If iDataBytesReadErrors >= 10 Then
                            Return (-8)
                        End If
                    End If

                Else
                    bEchoTimeout = (iRetries >= Me.TransferRetriesRawPacket)
                End If
            Next iRetries
        Catch ex As Exception
            Return (-1)
        Finally
            Me.ReadTimeout = iReadTimeoutCurrent
        End Try

        If bEchoTimeout Then
            iResult = -7
        Else
            iResult = iBytesToRead
        End If

        Return (iResult)
    End Function

    ''' <summary>
    ''' Reads one frame and validates it. A negative reader result is passed through; -99 means the
    ''' count differs from the buffer length, -2 a missing leading STX, -3 a missing trailing ETX
    ''' and -4 a failed CRC. On success aPacketToReceiveBuf receives the whole unescaped frame, STX
    ''' and ETX included, and its length is returned.
    ''' </summary>
    Private Function ReadEscapedRawDataPacket(ByRef aPacketToReceiveBuf As Byte(), Optional bDataLeftStartsWithSTX As Boolean = True, Optional bReceivePacketIncludesCRC As Boolean = True) As Integer
        Dim iResult As Integer
        Dim aPacketTempBuf As Byte() = New Byte() {}
        Dim bChecksumError As Boolean = False

        iResult = ReadRawDataPacket(aPacketTempBuf, bDataLeftStartsWithSTX)

        If iResult < 0 Then
            Return (iResult)
        ElseIf (iResult <> aPacketTempBuf.Length) Then
            Return (-99)
        ElseIf (aPacketTempBuf.Length < 1) OrElse (aPacketTempBuf(0) <> Me.CTRL_STX_START_OF_TEXT) Then
            Return (-2)
        ElseIf (aPacketTempBuf.Length < 1) OrElse (aPacketTempBuf(aPacketTempBuf.Length - 1) <> Me.CTRL_ETX_END_OF_TEXT) Then
            Return (-3)
        End If

        ' The frame is STX, body, two CRC bytes and ETX. The CRC is taken over the body, from
        ' index 1 for Length - 4 bytes, and compared with the two bytes before ETX. Example: a
        ' 14-byte frame has its body at indices 1 to 10, CRC at 11 and 12 and ETX at 13. Frames
        ' under 4 bytes cannot hold this layout and are rejected.
        If (bReceivePacketIncludesCRC) Then
            If aPacketTempBuf.Length < 4 Then
                bChecksumError = True
            ElseIf ConvertByteArray2Int(aPacketTempBuf, aPacketTempBuf.Length - 1 - 2, 2, False, False) = CalculateCRC16CCITT1021_PIC(aPacketTempBuf, 1, aPacketTempBuf.Length - 1 - 3, 0) Then
                bChecksumError = False
            Else
                bChecksumError = True
            End If

            If bChecksumError Then
                Return (-4)
            End If
        End If

        aPacketToReceiveBuf = aPacketTempBuf
        ReadEscapedRawDataPacket = aPacketToReceiveBuf.Length
    End Function

    ''' <summary>
    ''' Collects one frame from the port and removes DLE escapes as it goes. In STX mode the first
    ''' single byte read must be STX; otherwise the first chunk is whatever is already waiting.
    ''' Reading stops at the first unescaped ETX, which is kept. Returns the frame length, -7 after
    ''' too many failed waits, -8 after 10 non-STX start bytes, -9 on an unescaped STX inside the
    ''' frame and -1 on an exception.
    ''' </summary>
    Private Function ReadRawDataPacket(ByRef aPacketToReceiveBuf As Byte(), Optional bDataLeftStartsWithSTX As Boolean = True) As Integer
        Dim aPacketTempBuf As List(Of Byte) = New List(Of Byte)
        Dim iBytesRead As Integer = 0
        Dim bReadTimeout As Boolean = False
        Dim iBytesReadErrors As Integer = 0
        Dim iBytesToRead As Integer = 1

        Try
            Dim iRetries As Integer = 0
            Dim bDLECtrlCharEscape As Boolean = False

            ' iBytesToRead starts at 1 and is later set to the port's waiting count, never below
            ' 1; it drops to 0 only when ETX is seen, which ends the loop.
            While (iBytesToRead > 0) And (bReadTimeout = False)
                Dim aData4OneTime As Byte() = New Byte(iBytesToRead - 1) {}

                ' Large chunks are preceded by a fixed pause before the wait begins.
                If (iBytesToRead >= 64) Then
                    System.Threading.Thread.Sleep(BOOTLOADER_READ_LARGE_RAW_PACKET_TIMEOUT)
                End If

                If Me.WaitForBytesReceived(iBytesToRead) >= 0 Then
                    ' Outside STX mode the chunk size follows whatever has actually arrived, so
                    ' one read can take several bytes at once.
                    If (Not bDataLeftStartsWithSTX) Then
                        Dim iBytesToReadTemp As Integer = Me.oSerial.BytesToRead
                        If (iBytesToReadTemp > 0) Then
                            aData4OneTime = New Byte(iBytesToReadTemp - 1) {}
                            iBytesToRead = iBytesToReadTemp
                        End If
                    End If

                    iBytesRead = Me.oSerial.Read(aData4OneTime, 0, iBytesToRead)

                    Dim sTemp As String = ""
                    For iBatchIndex As Integer = 0 To aData4OneTime.Length - 1
                        sTemp &= Format(aData4OneTime(iBatchIndex), "X2") & " "
                    Next iBatchIndex

                    If iBytesRead = iBytesToRead Then
                        If bDataLeftStartsWithSTX Then

                            ' While the frame is empty, a single byte is treated as the start
                            ' candidate. STX is kept and the next chunk size is taken from the
                            ' bytes waiting; any other byte is dropped and counted.
                            If aPacketTempBuf.Count = 0 And iBytesRead = 1 Then
                                If aData4OneTime(0) = EControlCharaters.CTRL_STX_START_OF_TEXT Then
                                    aPacketTempBuf.AddRange(aData4OneTime)
                                    iBytesToRead = Me.oSerial.BytesToRead
                                    If iBytesToRead = 0 Then iBytesToRead = 1
                                    Continue While
                                Else
                                    iBytesReadErrors += 1

                                    If iBytesReadErrors >= 10 Then
                                        Return (-8)
                                    End If

                                    Continue While
                                End If
                            End If

                        End If

                        ' A DLE marks the next byte as literal data and is itself not stored.
                        ' bDLECtrlCharEscape carries a DLE that ended one chunk over to the first
                        ' byte of the next chunk, so an escape split across two reads still
                        ' applies. Example: chunks ending in 05 and starting with 04 store 04 as
                        ' data instead of ending the frame.
                        Dim iByteCount As Integer = 0

                        Dim bUnescapeNextDataByte As Boolean = False

                        For Each bData As Byte In aData4OneTime
                            iByteCount += 1

                            ' bUnescapeNextDataByte starts each chunk as False, so this carried
                            ' flag is the only way an escape survives a chunk boundary.
                            If iByteCount = 1 And bDLECtrlCharEscape Then
                                bUnescapeNextDataByte = True
                                bDLECtrlCharEscape = False
                            Else
                                bDLECtrlCharEscape = False
                            End If

                            If (aData4OneTime.Length = iByteCount) And bData = EControlCharaters.CTRL_DLE_DATA_LINK_ESCAPE Then
                                bDLECtrlCharEscape = True
                            End If

                            If (Not bUnescapeNextDataByte) And (bData = EControlCharaters.CTRL_DLE_DATA_LINK_ESCAPE) Then
                                bUnescapeNextDataByte = True
                            ElseIf (Not bUnescapeNextDataByte) And (bData = EControlCharaters.CTRL_STX_START_OF_TEXT) Then
                                Return (-9)
                            ElseIf (Not bUnescapeNextDataByte) And (bData = EControlCharaters.CTRL_ETX_END_OF_TEXT) Then
                                iBytesToRead = 0
                                bUnescapeNextDataByte = False
                                aPacketTempBuf.Add(bData)
                                Exit For
                            Else
                                bUnescapeNextDataByte = False
                                aPacketTempBuf.Add(bData)

                                ' Near the end of a chunk the next chunk size is refreshed from
                                ' the port, with 1 as a floor so the loop keeps waiting for ETX.
                                If (iByteCount >= (aData4OneTime.Length - 1)) Then
                                    iBytesToRead = Me.oSerial.BytesToRead
                                    If iBytesToRead <= 0 Then iBytesToRead = 1
                                End If
                            End If
                        Next
                    End If
                Else
                    ' iRetries is not reset after a successful read, so the limit of
                    ' TransferRetriesRawPacket + 1 failed waits applies to the whole frame
                    ' combined.
                    bReadTimeout = (iRetries >= Me.TransferRetriesRawPacket)
                    iRetries += 1
                End If
            End While
        Catch exc As Exception
            Return (-1)

        Finally
            ' Finally runs on every exit, including the -8 and -9 returns, so the caller's buffer
            ' always receives the bytes gathered so far. Outside STX mode a leading STX is put
            ' back so the later frame checks see a complete frame.
            If Not bDataLeftStartsWithSTX Then
                If aPacketTempBuf.Count > 0 Then
                    aPacketTempBuf.Insert(0, EControlCharaters.CTRL_STX_START_OF_TEXT)
                End If
            End If

            aPacketToReceiveBuf = aPacketTempBuf.ToArray
        End Try

        If (bReadTimeout) Then
            Return (-7)
        Else
            ReadRawDataPacket = aPacketToReceiveBuf.Length
        End If
    End Function

    Private Function ReadRawDataBytes(ByRef aPacketToReceiveBuf As Byte(), iBytesToReceive As Integer, iRetries As Integer, iTimeout As Integer) As Integer
        Dim aTempBuf() As Byte = New Byte() {}
        Dim iRetryCount As Integer = 0
        Dim bReadTimeout As Boolean = False
        Dim iReadTimeoutCurrent As Integer
        Dim iTransferRetriesOriginal As Integer

        iReadTimeoutCurrent = Me.ReadTimeout
        iTransferRetriesOriginal = Me.TransferRetriesRawPacket

        Try
            If iTimeout >= 0 Then
                Me.ReadTimeout = iTimeout
            Else
                Me.ReadTimeout = iReadTimeoutCurrent
            End If
        Catch exc As Exception
            Return (-1)
        End Try

        Me.TransferRetriesRawPacket = iRetries

        Try
            ReDim aTempBuf(iBytesToReceive - 1)

            For iRetryCount = 0 To Me.TransferRetriesRawPacket
                If (Me.WaitForBytesReceived(iBytesToReceive) >= 0) Then
                    If Me.oSerial.Read(aTempBuf, 0, iBytesToReceive) <> iBytesToReceive Then
                        Continue For
                    Else
                        aPacketToReceiveBuf = aTempBuf
                        Exit For
                    End If
                Else
                    bReadTimeout = (iRetryCount >= Me.TransferRetriesRawPacket)
                End If
            Next iRetryCount

        Catch exc As Exception
            Return (-1)

        Finally
            aPacketToReceiveBuf = aTempBuf

            Try
                Me.ReadTimeout = iReadTimeoutCurrent
            Catch ex As Exception

            End Try

            Me.TransferRetriesRawPacket = iTransferRetriesOriginal
        End Try

        If bReadTimeout Then
            Return (-7)
        End If

        ReadRawDataBytes = aPacketToReceiveBuf.Length
    End Function

    ''' <summary>
    ''' Page-aligned entry point: iDataOffsetToSend must be a whole multiple of the page size, else
    ''' -26, and the page number is the quotient. For example, offset 192 with page size 64 gives
    ''' page 3. With a page size of 0 the check is skipped and page 0 is used.
    ''' </summary>
    Friend Function TransferData(oBootloaderCommand As enBootloaderCommands, aDataToSend() As Byte, iDataOffsetToSend As Integer, iDataPageSizeOrDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, iDataBytesToReceive As Integer) As Integer
        Dim iDataPageNumToSend As Integer = 0

        If (iDataPageSizeOrDataBytesToSend > 0) AndAlso (iDataOffsetToSend Mod iDataPageSizeOrDataBytesToSend <> 0) Then
            Return (-26)
        ElseIf (iDataPageSizeOrDataBytesToSend > 0) Then
            iDataPageNumToSend = iDataOffsetToSend \ iDataPageSizeOrDataBytesToSend
        End If

        TransferData = TransferData(oBootloaderCommand, aDataToSend, iDataOffsetToSend, iDataPageSizeOrDataBytesToSend, iDataPageNumToSend, aDataToReceive, iDataBytesToReceive)
    End Function

    ''' <summary>
    ''' Builds the wire frame STX, command byte, payload, CRC16 and ETX, then escapes it. The CRC
    ''' covers only the command byte and payload, from index 1 for Length - 4 bytes, and is computed
    ''' before escaping. Example: a 6-byte payload gives 11 bytes before escaping, with the CRC over
    ''' indices 1 to 7. Returns the unescaped length, -25 for an unmapped command or -33 if assembly
    ''' throws.
    ''' </summary>
    Private Function BuildBootloaderCommand(oBootloaderCommand As enBootloaderCommands, btarPayload() As Byte, ByRef btarSendCommandPacket() As Byte) As Integer

        Dim iResult As Integer = 0
        Dim bBootloaderCommand As Byte = &H0
        Dim iLengthFieldSTX As Integer = 1
        Dim iLengthFieldCMD As Integer = 1
        Dim iLengthFieldETX As Integer = 1
        Dim iLengthFieldCRC16 As Integer = 2

        btarSendCommandPacket = New Byte() {}

        Select Case oBootloaderCommand
            Case enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC16, enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC18
                ' These commands carry no payload. Reassigning the ByVal array parameter discards
                ' any data passed in without touching the caller's array.
                ReDim btarPayload(-1)
                bBootloaderCommand = Me.CMD_READ_BOOTLOADER_INFO

            Case enBootloaderCommands.CMD_ERASE_FLASH_MEMORY
                bBootloaderCommand = Me.CMD_ERASE_FLASH_MEMORY

            Case enBootloaderCommands.CMD_READ_EEPROM
                bBootloaderCommand = Me.CMD_READ_EEPROM

            Case enBootloaderCommands.CMD_READ_FLASH_MEMORY
                bBootloaderCommand = Me.CMD_READ_FLASH_MEMORY

            Case enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC
                bBootloaderCommand = Me.CMD_READ_FLASH_MEMORY_CRC

            Case enBootloaderCommands.CMD_RUN_APPLICATION_FIRMWARE
                ReDim btarPayload(-1)
                bBootloaderCommand = Me.CMD_RUN_APPLICATION_FIRMWARE

            Case enBootloaderCommands.CMD_WRITE_CONFIG_FUSES
                bBootloaderCommand = Me.CMD_WRITE_CONFIG_FUSES

            Case enBootloaderCommands.CMD_WRITE_EEPROM
                bBootloaderCommand = Me.CMD_WRITE_EEPROM

            Case enBootloaderCommands.CMD_WRITE_FLASH_MEMORY
                bBootloaderCommand = Me.CMD_WRITE_FLASH_MEMORY

            Case Else
                iResult = -25

        End Select

        If iResult >= 0 Then
            Try

                iResult = iLengthFieldSTX + iLengthFieldCMD + btarPayload.Length + iLengthFieldCRC16 + iLengthFieldETX

                ReDim btarSendCommandPacket(iResult - 1)
                btarSendCommandPacket(0) = Me.CTRL_STX_START_OF_TEXT
                btarSendCommandPacket(1) = bBootloaderCommand

                Array.Copy(btarPayload, 0, btarSendCommandPacket, 2, btarPayload.Length)

                ' Only the first two bytes from BitConverter.GetBytes are placed, in
                ' BitConverter's host order, which is low byte first on little-endian machines.
                Dim btarCRC16 As Byte() = BitConverter.GetBytes(CalculateCRC16CCITT1021_PIC(btarSendCommandPacket, 1, btarSendCommandPacket.Length - (1 + iLengthFieldCRC16 + iLengthFieldETX), 0))

                btarSendCommandPacket(btarSendCommandPacket.Length - (iLengthFieldCRC16 + iLengthFieldETX)) = btarCRC16(0)
                btarSendCommandPacket(btarSendCommandPacket.Length - (iLengthFieldCRC16 + iLengthFieldETX) + 1) = btarCRC16(1)

                btarSendCommandPacket(btarSendCommandPacket.Length - 1) = Me.CTRL_ETX_END_OF_TEXT

                ' Escaping runs last, so the CRC stays over raw bytes. Transmission uses the
                ' escaped array's length, not the value this function returns.
                btarSendCommandPacket = EscapeControlCharacters(btarSendCommandPacket)
            Catch exc As Exception
                ReDim btarSendCommandPacket(-1)
                iResult = -33
            End Try
        End If

        Return (iResult)
    End Function

    ''' <summary>
    ''' Inserts a DLE before every byte equal to STX, ETX or DLE, except at the first and last
    ''' positions, which hold the real frame markers. Example: wire command byte 4 equals ETX, so a
    ''' write-flash frame starts 0F 05 04 on the wire. ReadRawDataPacket reverses this rule on the
    ''' receive side.
    ''' </summary>
    Private Function EscapeControlCharacters(btarSendCommandPacket() As Byte) As Byte()
        Dim lstBytes As New List(Of Byte)

        For iIndex As Integer = 0 To btarSendCommandPacket.Length - 1
            Dim bCurrentDataByte As Byte = btarSendCommandPacket(iIndex)

            If [Enum].IsDefined(GetType(EControlCharaters), bCurrentDataByte) Then
                If (iIndex <> 0) And (Not iIndex = btarSendCommandPacket.Length - 1) Then
                    lstBytes.Add(Me.CTRL_DLE_DATA_LINK_ESCAPE)
                End If
            End If

            lstBytes.Add(bCurrentDataByte)
        Next iIndex

        Return lstBytes.ToArray
    End Function

    ''' <summary>
    ''' Core exchange for all commands: it validates sizes, builds the frame and derives a receive
    ''' timeout. It then retries TransferRawPacket up to iTransferRetriesData + 1 times until the
    ''' unescaped reply has exactly the expected length. On success the data bytes after STX go to
    ''' aDataToReceive and their count is returned. A reply that never matches gives -1, negative
    ''' sizes give -5 or -6, and an unknown command gives -25.
    ''' </summary>
    Friend Function TransferData(oBootloaderCommand As enBootloaderCommands, aDataToSend() As Byte, iDataOffsetToSend As Integer, iDataPageSizeOrDataBytesToSend As Integer, iDataPageNumToSend As Integer, ByRef aDataToReceive() As Byte, iDataBytesToReceive As Integer) As Integer
        Dim iResult As Integer
        Dim aPacketToSend() As Byte
        Dim aPacketToReceive() As Byte
        Dim iRetries As Integer
        Dim iBytesRead As Integer

        Dim bLastFrameToReceive As Boolean = False
        Dim bReadPacketError As Boolean = False
        Dim iBytesToReceiveExtended As Integer
        Dim iReceiveTimeout As Integer
        Dim bReceivePacketIncludesCRC As Boolean = True

        If iDataPageSizeOrDataBytesToSend < 0 Then
            Return (-5)
        ElseIf iDataBytesToReceive < 0 Then
            Return (-6)
        End If

        ' Only the flash CRC command has a reply without its own packet CRC, so its expected frame
        ' is the data plus STX and ETX; every other reply adds STX, two CRC bytes and ETX.
        bReceivePacketIncludesCRC = (oBootloaderCommand <> enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC)

        If (iDataBytesToReceive) <= 0 Then
            iBytesToReceiveExtended = 0
            aPacketToReceive = Nothing
        Else
            If bReceivePacketIncludesCRC Then
                ' Example: a 1-byte status reply is expected as a 4-byte frame, and a 16-byte
                ' flash-CRC reply as an 18-byte frame.
                iBytesToReceiveExtended = iDataBytesToReceive + (1 + 2 + 1)
            Else
                iBytesToReceiveExtended = iDataBytesToReceive + (1 + 1)
            End If
            ReDim aPacketToReceive(iBytesToReceiveExtended - 1)
        End If

        'Build bootloader send command
        ReDim aPacketToSend(-1)
        iResult = BuildBootloaderCommand(oBootloaderCommand, aDataToSend, aPacketToSend)

        Select Case oBootloaderCommand
            Case enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC16, enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC18,
                 enBootloaderCommands.CMD_READ_EEPROM, enBootloaderCommands.CMD_READ_FLASH_MEMORY,
                 enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC, enBootloaderCommands.CMD_WRITE_EEPROM,
                 enBootloaderCommands.CMD_WRITE_FLASH_MEMORY, enBootloaderCommands.CMD_ERASE_FLASH_MEMORY,
                 enBootloaderCommands.CMD_WRITE_CONFIG_FUSES, enBootloaderCommands.CMD_RUN_APPLICATION_FIRMWARE

            Case Else
                Return (-25)
        End Select

        If (iResult < 0) Then
            Return (iResult)
        End If

        'Calculate expected receive timeout
        iReceiveTimeout = BOOTLOADER_COMMAND_TIMEOUT_GENERAL

        ' The timeout covers twice the expected frame length at the current baud rate, enough for
        ' a reply in which every byte is escaped, plus DISCONNECT_DELAY. It is never less than
        ' BOOTLOADER_COMMAND_TIMEOUT_GENERAL.
        If iBytesToReceiveExtended > 0 Then
            iReceiveTimeout = CalculateReceiveTimeout(iBytesToReceiveExtended * 2) + DISCONNECT_DELAY

            If iReceiveTimeout < BOOTLOADER_COMMAND_TIMEOUT_GENERAL Then
                iReceiveTimeout = BOOTLOADER_COMMAND_TIMEOUT_GENERAL
            End If
        End If

        Select Case oBootloaderCommand
            Case enBootloaderCommands.CMD_WRITE_EEPROM, enBootloaderCommands.CMD_WRITE_FLASH_MEMORY,
                 enBootloaderCommands.CMD_ERASE_FLASH_MEMORY, enBootloaderCommands.CMD_WRITE_CONFIG_FUSES

                ' Commands that program or erase memory get at least 8 ms per byte of request
                ' size; the 69-byte request of a 64-byte flash write gives 552 ms.
                If (iDataPageSizeOrDataBytesToSend * 8) > iReceiveTimeout Then
                    iReceiveTimeout = iDataPageSizeOrDataBytesToSend * 8
                End If

            ' Read, info and start commands keep the timeout derived from the reply size.
            Case enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC16, enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC18,
                 enBootloaderCommands.CMD_READ_EEPROM, enBootloaderCommands.CMD_READ_FLASH_MEMORY,
                 enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC, enBootloaderCommands.CMD_RUN_APPLICATION_FIRMWARE

            Case Else
                Return (-25)

        End Select

        ' The timeout is set once for all retries, and RestoreTimeout runs after the loop on every
        ' path that reaches this point.
        SetTimeout(iReceiveTimeout)

        ' DoEvents keeps the Windows Forms message loop responsive during the blocking exchange,
        ' which also lets UI handlers run in the middle of a command.
        Application.DoEvents()

        'Transfer prepared data packets
        For iRetries = 0 To Me.iTransferRetriesData
            iBytesRead = Me.TransferRawPacket(aPacketToSend, aPacketToSend.Length, aPacketToReceive, iBytesToReceiveExtended, bReceivePacketIncludesCRC)
            Application.DoEvents()

            ' From the second attempt on, the attempt number is reported through the progress
            ' callback.
            If (Me.InfoUpdateDelegate IsNot Nothing) And (iRetries > 0) Then
                DoInvokeInfoUpdate("  Attempt: " & CStr(iRetries + 1))
            End If

            ' Commands without a reply finish after the first send and return 0.
            If (iBytesToReceiveExtended = 0) Then
                iBytesRead = iBytesToReceiveExtended
                Exit For
            End If

            ' The unescaped frame must match the expected length exactly; any other length,
            ' including a negative code, counts as a failed attempt and the exchange is repeated.
            If iBytesRead <> iBytesToReceiveExtended Then
                bReadPacketError = True

                Dim sTemp As String = ""
                For iBatchIndex As Integer = 0 To aPacketToReceive.Length - 1
                    sTemp &= Format(aPacketToReceive(iBatchIndex), "X2") & " "
                Next iBatchIndex
            Else
                bReadPacketError = False
                ' Index 0 of the reply is STX, so the payload starts at 1. Copying exactly
                ' iDataBytesToReceive bytes leaves out the CRC and ETX at the end.
                Array.Copy(aPacketToReceive, 1, aDataToReceive, 0, iDataBytesToReceive)
                iBytesRead = iDataBytesToReceive
                Exit For
            End If
        Next

        RestoreTimeout()

        If bReadPacketError Then
            Return (-1)
        ElseIf bLastFrameToReceive Then
            Return (-2)
        End If

        Return (iBytesRead)
    End Function

    ''' <summary>
    ''' Sends aDataToSend with its own length as the size that sets the write timeout; the third
    ''' argument is passed on in the page-number position of the seven-argument overload. The read,
    ''' write and erase request builders use this form.
    ''' </summary>
    Friend Function TransferData(oBootloaderCommand As enBootloaderCommands, aDataToSend() As Byte, iDataPageSizeOrDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, iDataBytesToReceive As Integer) As Integer
        TransferData = TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, iDataPageSizeOrDataBytesToSend, aDataToReceive, iDataBytesToReceive)
    End Function

    ''' <summary>
    ''' Send-only form that routes through the page-checked overload with offset 0, so the alignment
    ''' test always passes, and expects no reply.
    ''' </summary>
    Friend Function TransferData(oBootloaderCommand As enBootloaderCommands, ByRef aDataToSend() As Byte, iDataPageSizeOrDataBytesToSend As Integer) As Integer
        TransferData = TransferData(oBootloaderCommand, aDataToSend, 0, iDataPageSizeOrDataBytesToSend, New Byte() {}, 0)
    End Function

    ''' <summary>
    ''' Receive-only form with an empty payload, used for the info request.
    ''' </summary>
    Friend Function TransferData(oBootloaderCommand As enBootloaderCommands, iDataBytesToReceive As Integer, ByRef aDataToReceive() As Byte) As Integer
        TransferData = TransferData(oBootloaderCommand, New Byte() {}, 0, 0, 0, aDataToReceive, iDataBytesToReceive)
    End Function

    ''' <summary>
    ''' The expected reply size is taken from the length of aDataToReceive, so the caller must size
    ''' that array first.
    ''' </summary>
    Friend Function TransferData(oBootloaderCommand As enBootloaderCommands, aDataToSend() As Byte, iDataPageSizeToSend As Integer, ByRef aDataToReceive() As Byte) As Integer
        TransferData = TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, iDataPageSizeToSend, aDataToReceive, aDataToReceive.Length)
    End Function

    ''' <summary>
    ''' Command-only form, used by RunApplication.
    ''' </summary>
    Friend Function TransferData(oBootloaderCommand As enBootloaderCommands) As Integer
        TransferData = TransferData(oBootloaderCommand, New Byte() {}, 0, 0, 0, New Byte() {}, 0)
    End Function


    ''' <summary>
    ''' Public entry for device identification. It runs the detailed query and, on success, copies
    ''' family, version and the full StructPICBootloaderInfo into the generic structure that the
    ''' range methods later cast back.
    ''' </summary>
    Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As Integer
        Dim oPICBootloaderInfo As New PICBootloader.StructPICBootloaderInfo
        Dim iResult As Integer

        ' The generic structure is reset before the query, so a failure leaves no data from an
        ' earlier device.
        oBootloaderInfo = New IBootloader.StructBootloaderInfo(True)

        iResult = GetBootloaderInfo(oPICBootloaderInfo)

        If (iResult >= 0) Then
            oBootloaderInfo.BootloaderType = Communication.EnumBootloader.PIC
            oBootloaderInfo.MCUModel = oPICBootloaderInfo.FamilyID
            oBootloaderInfo.SWVersion = oPICBootloaderInfo.BootloaderVersion
            oBootloaderInfo.SpecificBootloaderInfo = oPICBootloaderInfo
        End If

        GetBootloaderInfo = iResult
    End Function

    ''' <summary>
    ''' Configures the port and requests the 10-byte info reply, then parses it. For
    ''' MCU_MODEL_PIC18, PIC24 and PIC32 it reads the device ID from flash, then looks up the device
    ''' row and its config words. Returns -10 from port setup, a transfer error, -50 for an
    ''' unparsable reply or -60 for other families. The device-ID error is passed on, and -40 means
    ''' the device is not in the table.
    ''' </summary>
    Private Overloads Function GetBootloaderInfo(ByRef oBootloaderInfo As PICBootloader.StructPICBootloaderInfo) As Integer
        Dim iResult As Integer = 0
        Dim btarReceiveBuffer() As Byte = New Byte(0) {}

        DoInvokeInfoUpdate("Reading bootloader info...")

        oBootloaderInfo = New PICBootloader.StructPICBootloaderInfo

        iResult = Me.InitSerialInterface()
        If iResult < 0 Then Return (iResult)

        'For PIC18 support we have to first read response for a PIC18 device and then adapt if necessary
        ReDim btarReceiveBuffer(Me.CMD_READ_BOOTLOADER_INFO_PIC18_RESPONSE_LENGTH - 1)
        iResult = Me.TransferData(enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC18, btarReceiveBuffer.Length, btarReceiveBuffer)
        Application.DoEvents()

        ' A zero or negative transfer result is returned as is; a positive one means exactly 10
        ' data bytes arrived.
        If (iResult > 0) Then
            If (Me.ParsePICBootloaderInformation(btarReceiveBuffer, oBootloaderInfo) = False) Then
                Return (-50)
            End If
        Else
            Return (iResult)
        End If

        Select Case oBootloaderInfo.FamilyID
            Case enMCU_Model.MCU_MODEL_PIC18, enMCU_Model.MCU_MODEL_PIC24, enMCU_Model.MCU_MODEL_PIC32
                Dim iDeviceID As Integer = ReadDeviceID4PIC18_PIC24_PIC32(oBootloaderInfo.FamilyID)

                If iDeviceID >= 0 Then
                    oBootloaderInfo.DeviceID = iDeviceID
                Else
                    Return (iDeviceID)
                End If

            ' MCU_MODEL_PIC16 keeps the DeviceID from the info reply, which
            ' ParsePICBootloaderInformation fills only from a 12-byte reply.
            Case enMCU_Model.MCU_MODEL_PIC16

            Case Else
                Return (-60)

        End Select

        ' iResult still holds the positive transfer length here, so the lookup always runs on this
        ' path.
        If (iResult >= 0) Then
            If (Me.dicDeviceDatabaseDevices.ContainsKey(oBootloaderInfo.FamilyID)) AndAlso (Me.dicDeviceDatabaseDevices(oBootloaderInfo.FamilyID).ContainsKey(oBootloaderInfo.DeviceID)) Then
                oBootloaderInfo.DeviceDB = Me.dicDeviceDatabaseDevices(oBootloaderInfo.FamilyID)(oBootloaderInfo.DeviceID)

                ' A device without config rows still succeeds; ConfigWords then stays Nothing.
                If (Me.dicDeviceDatabaseConfigBits.ContainsKey(oBootloaderInfo.FamilyID)) AndAlso (Me.dicDeviceDatabaseConfigBits(oBootloaderInfo.FamilyID).ContainsKey(oBootloaderInfo.DeviceID)) Then
                    oBootloaderInfo.ConfigWords = Me.dicDeviceDatabaseConfigBits(oBootloaderInfo.FamilyID)(oBootloaderInfo.DeviceID)
                End If
            Else
                iResult = -40
            End If
        End If

        Return (iResult)
    End Function

    ''' <summary>
    ''' Reads the ID word from a family-specific flash address through ReadFlashMemory and extracts
    ''' the DeviceID bits. Returns the ID, -2 when the read fails or returns a count other than
    ''' iBytes2Read, or -60 for families without an ID address here.
    ''' </summary>
    Private Function ReadDeviceID4PIC18_PIC24_PIC32(oFamilyID As enMCU_Model) As Integer
        Dim iResult As Integer
        Dim iDeviceID As Integer
        Dim aDataToReceive As Byte() = New Byte() {}
        Dim aBytes2Read As Byte() = New Byte(CMD_READ_FLASH_MEMORY_LENGTH - 1 - 1) {}
        Dim iAddress2Read As Integer
        Dim iBytes2Read As Integer
        Dim iBytesForDeviceID As Long

        DoInvokeInfoUpdate("Reading device ID...")

        Select Case oFamilyID
            Case enMCU_Model.MCU_MODEL_PIC18
                iAddress2Read = 2
                iBytes2Read = iAddress2Read
                iBytesForDeviceID = &H3FFFFE

            Case enMCU_Model.MCU_MODEL_PIC24
                iAddress2Read = 2
                iBytes2Read = (iAddress2Read * 2)
                iBytesForDeviceID = &HFF0000

            Case enMCU_Model.MCU_MODEL_PIC32
                iAddress2Read = 1
                iBytes2Read = iAddress2Read * 4
                iBytesForDeviceID = &HBF80F220

            Case enMCU_Model.MCU_MODEL_PIC16
                Return (-60)

            Case Else
                Return (-60)
        End Select

        ReDim aDataToReceive(iAddress2Read - 1)
        ' The second argument is the count of reply bytes, so the read returns iAddress2Read
        ' bytes, which are compared with iBytes2Read below.
        iResult = Me.ReadFlashMemory(iBytesForDeviceID, iAddress2Read, aDataToReceive)

        If iResult > 0 Then
            If iResult = iBytes2Read Then
                Select Case oFamilyID
                    Case enMCU_Model.MCU_MODEL_PIC18
                        ' The two bytes form a little-endian 16-bit word whose low five bits are
                        ' dropped by the shift. Example: bytes &H00 and &H54 give &H5400, and
                        ' &H5400 >> 5 = 672, a key in the device table.
                        iDeviceID = ((aDataToReceive(1) And &HFF) << 8) Or (aDataToReceive(0) And &HFF)
                        iDeviceID = iDeviceID >> 5
                        Dim bRevision As Byte = aDataToReceive(0)
                        Exit Select

                    Case enMCU_Model.MCU_MODEL_PIC24
                        iDeviceID = aDataToReceive(0) Or (aDataToReceive(1) << 8)
                        Dim bDev As Byte = aDataToReceive(3)
                        Dim bRev As Byte = aDataToReceive(2)
                        Exit Select

                    Case enMCU_Model.MCU_MODEL_PIC32
                        ' The low nibble of byte 2 becomes the high four bits and the high nibble
                        ' of byte 1 the low four bits, e.g. byte 1 = &H30 and byte 2 = &H05 give
                        ' &H53.
                        iDeviceID = ((aDataToReceive(2) And &HF) << 4) Or ((aDataToReceive(1) And &HF0) >> 4)
                        Dim bRev As Byte = aDataToReceive(3) << 4
                        Dim bShift1 As Byte = aDataToReceive(2)
                        Exit Select

                    Case Else
                        Return (-60)
                End Select
            Else
                ' A read that succeeded with an unexpected byte count is reported the same way as
                ' a failed read.
                iDeviceID = -2
            End If
        Else
            iDeviceID = -2
        End If

        Return (iDeviceID)
    End Function

    ''' <summary>
    ''' Decodes the info reply. Bytes 0-1 hold the boot block size, bytes 2 and 3 the version major
    ''' and minor, and byte 4 with the high nibble of byte 5 the command mask. The low nibble of
    ''' byte 5 is the family, bytes 6-8 the boot start address, and byte 9 must be 0. Only a 12-byte
    ''' reply adds a device ID from bytes 10-11. Any other length or an exception returns False.
    ''' </summary>
    Private Function ParsePICBootloaderInformation(aBytesToReceive() As Byte, ByRef oBootloaderInfo As PICBootloader.StructPICBootloaderInfo, Optional ByRef iDeviceID4PIC16 As Integer = -1) As Boolean
        ParsePICBootloaderInformation = False
        oBootloaderInfo = New PICBootloader.StructPICBootloaderInfo

        Try
            If ((aBytesToReceive.Length = CMD_READ_BOOTLOADER_INFO_PIC16_RESPONSE_LENGTH) Or
               (aBytesToReceive.Length = CMD_READ_BOOTLOADER_INFO_PIC18_RESPONSE_LENGTH)) AndAlso (aBytesToReceive(9) = 0) Then
                oBootloaderInfo.BootblockBytes = ConvertByteArray2Int(aBytesToReceive, &H0, 2, False, False)
                oBootloaderInfo.BootloaderVersion = New Version(aBytesToReceive(2), aBytesToReceive(3), 0)
                ' Example: byte 4 = &H12 and byte 5 = &H14 give CommandMask &H112 and FamilyID 4,
                ' so HasEncryption is True and the family is MCU_MODEL_PIC18.
                oBootloaderInfo.CommandMask = aBytesToReceive(4) Or ((aBytesToReceive(5) And &HF0) << 4)
                oBootloaderInfo.FamilyID = aBytesToReceive(5) And &HF
                oBootloaderInfo.StartBootAddress = ConvertByteArray2Int(aBytesToReceive, 6, 3, False, False)

                If aBytesToReceive.Length = CMD_READ_BOOTLOADER_INFO_PIC16_RESPONSE_LENGTH Then
                    iDeviceID4PIC16 = ConvertByteArray2Int(aBytesToReceive, 10, 2, False, False)
                    oBootloaderInfo.DeviceID = iDeviceID4PIC16
                    Return (True)
                Else
                    Return (True)
                End If
            Else
                Return (False)
            End If
        Catch exc As Exception
            Return (False)
        End Try
    End Function

#End Region


#Region "Read Flash"

    ''' <summary>
    ''' Reads flash from StartFlash up to EndFlash in chunks sized by GetMaxReadDataSize. Each chunk
    ''' is placed at its address minus StartFlash in btarFlashData, which is first resized to the
    ''' whole range. Returns 0 when every chunk succeeds, otherwise the failing chunk's result;
    ''' bytes of skipped areas stay 0.
    ''' </summary>
    Public Function ReadFlashMemory(oBootloaderInf As IBootloader.StructBootloaderInfo, ByRef btarFlashData() As Byte, Optional oBootloaderArea As enFlashMemoryArea = enFlashMemoryArea.EXCLUDE_BOOTLOADER) As Integer
        Dim iMaxFlashBytesToReceive As Integer
        Dim iBytes2Read As Integer
        Dim lngAddress2Read As Long
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        Dim btarFlashBytes() As Byte
        Dim iBytesRead As Integer
        Dim iFlashWordsToRead As Integer

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)
        iMaxFlashBytesToReceive = oBootloaderInfo.DeviceDB.EndFlash - oBootloaderInfo.DeviceDB.StartFlash
        ReDim btarFlashData(iMaxFlashBytesToReceive - 1)

        iBytes2Read = GetMaxReadDataSize(oBootloaderInf, iMaxFlashBytesToReceive)
        lngAddress2Read = oBootloaderInfo.DeviceDB.StartFlash

        DoInvokeInfoUpdate("Reading flash memory...")

        Do While lngAddress2Read < oBootloaderInfo.DeviceDB.EndFlash
            Dim lngFlashAddress As Long
            lngFlashAddress = lngAddress2Read

            Select Case oBootloaderArea
                Case enFlashMemoryArea.EXCLUDE_BOOTLOADER
                    ' The boot block is jumped over in one step; with StartBootAddress 0 and
                    ' BootblockBytes 1024 the first pass moves straight to 1024.
                    If (lngAddress2Read >= oBootloaderInfo.StartBootAddress) And (lngAddress2Read < oBootloaderInfo.EndBootAddress) Then
                        lngAddress2Read = oBootloaderInfo.EndBootAddress
                        Continue Do
                    End If
                Case enFlashMemoryArea.BOOTLOADER_ONLY
                    If (lngAddress2Read < oBootloaderInfo.StartBootAddress) Then
                        lngAddress2Read = oBootloaderInfo.StartBootAddress
                    ElseIf (lngAddress2Read > oBootloaderInfo.EndBootAddress) Then
                        Exit Do
                    End If
            End Select

            Select Case oBootloaderInfo.FamilyID
                Case enMCU_Model.MCU_MODEL_PIC24
                    ' The final chunk is shortened to what remains before EndFlash, with the
                    ' address span converted to bytes by CalculateAddressRangeFlashBytes.
                    If (CalculateAddressRangeFlashBytes(oBootloaderInf, lngAddress2Read, oBootloaderInfo.DeviceDB.EndFlash) <= iBytes2Read) Then iBytes2Read = CalculateAddressRangeFlashBytes(oBootloaderInf, lngAddress2Read, oBootloaderInfo.DeviceDB.EndFlash)
                    iFlashWordsToRead = iBytes2Read / oBootloaderInfo.DeviceDB.BytePerWordFlash
                    lngFlashAddress = lngAddress2Read

                Case enMCU_Model.MCU_MODEL_PIC32
                    If (oBootloaderInfo.DeviceDB.EndFlash - lngAddress2Read) <= iBytes2Read Then
                        iBytes2Read = oBootloaderInfo.DeviceDB.EndFlash - lngAddress2Read
                    End If
                    iFlashWordsToRead = iBytes2Read / oBootloaderInfo.DeviceDB.BytePerWordFlash
                    lngFlashAddress = lngAddress2Read Or &H80000000

                Case Else
                    'PIC16, PIC18
                    If (oBootloaderInfo.DeviceDB.EndFlash - lngAddress2Read) * oBootloaderInfo.BytesPerAddressFlash <= iBytes2Read Then iBytes2Read = (oBootloaderInfo.DeviceDB.EndFlash - lngAddress2Read) * oBootloaderInfo.BytesPerAddressFlash
                    ' Example with one byte per address: EndFlash 32768, current address 32000 and
                    ' a chunk of 1000 give a last chunk of 768 bytes, requested as 768 words.
                    iFlashWordsToRead = iBytes2Read / oBootloaderInfo.BytesPerAddressFlash
                    lngFlashAddress = lngAddress2Read

            End Select

            ReDim btarFlashBytes(iBytes2Read - 1)
            iBytesRead = ReadFlashMemory(lngFlashAddress, iFlashWordsToRead, btarFlashBytes)

            If (iBytesRead > 0) Then
                ' The address advances by iBytes2Read rather than by the count returned, and
                ' IncrementFlashAddressByBytes converts that count back into address units for the
                ' family.
                Array.Copy(btarFlashBytes, 0, btarFlashData, CInt(lngAddress2Read - oBootloaderInfo.DeviceDB.StartFlash), iBytesRead)
                lngAddress2Read = Me.IncrementFlashAddressByBytes(oBootloaderInf, lngAddress2Read, iBytes2Read)
                ' Reset so that a fully successful pass ends with 0.
                iBytesRead = 0
            Else
                Exit Do
            End If
        Loop

        Return (iBytesRead)
    End Function

    ''' <summary>
    ''' Transmission time for iBytes at the current baud rate, counting ten bit times per byte
    ''' (start, eight data, stop) and scaled by TIMEOUT_PARAMETER_COMMIT. The quotient is rounded on
    ''' assignment to Integer.
    ''' </summary>
    Private Function CalculateReceiveTimeout(iBytes As Integer) As Integer
        Dim iBaudrate As Integer = Me.oSerial.BaudRate
        Dim iTimeout As Integer = (iBytes * 10 * TIMEOUT_PARAMETER_COMMIT) / iBaudrate

        Return (iTimeout)
    End Function


    ''' <summary>
    ''' Chooses a read chunk size in four steps: a family cap, then the packet limit, then half the
    ''' port's read buffer, and finally an even count. Example for one byte per address, a 1024-byte
    ''' boot block and no encryption: 32768 passes the family cap. MaxPacketSize 1008 minus 4 gives
    ''' 1004, which 32768 exceeds, so the result becomes 1000 before the buffer check.
    ''' </summary>
    Private Function GetMaxReadDataSize(oBootloaderInf As IBootloader.StructBootloaderInfo, iSize As Integer) As Integer
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        Dim iResult As Integer

        Dim iMaxPacketSize As Integer
        Dim iMaxBufferSize As Integer

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)

        Select Case oBootloaderInfo.FamilyID
            Case enMCU_Model.MCU_MODEL_PIC24
                Const UNDEF_FLASH_WIDTH_PIC24_DIVISOR As Integer = 3

                If iSize > 196596 Then
                    iResult = 196596
                Else
                    ' Truncates to a multiple of three, matching the three bytes per two addresses
                    ' used by CalculateAddressRangeFlashBytes; 1000 becomes 999.
                    iResult = (iSize \ UNDEF_FLASH_WIDTH_PIC24_DIVISOR) * UNDEF_FLASH_WIDTH_PIC24_DIVISOR
                End If

            Case enMCU_Model.MCU_MODEL_PIC32
                If iSize > &H3FFF0 Then
                    iResult = &H3FFF0
                Else
                    ' Truncates to whole 4-byte units.
                    iResult = (iSize \ 4) * 4
                End If

            Case Else
                'PIC16, PIC18
                If iSize > &HFFFE Then
                    iResult = &HFFFE
                Else
                    iResult = iSize
                End If

        End Select

        'Packet size restriction
        iMaxPacketSize = oBootloaderInfo.MaxPacketSize - 4

        If (iResult > iMaxPacketSize) Then
            ' When the limit applies, four more bytes come off, so the chunk ends up at
            ' MaxPacketSize - 8.
            iResult = iMaxPacketSize - 4
        End If

        'Serial restrictions
        iMaxBufferSize = Me.oSerial.ReadBufferSize / 2

        If iResult > iMaxBufferSize Then
            iResult = iMaxBufferSize
        End If

        ' An odd count is lowered by one, e.g. 999 from the three-byte rounding becomes 998.
        If (iResult Mod 2) = 1 Then
            iResult -= 1
        End If

        Return (iResult)
    End Function

#Region "ReadFlash Address Handling"

    ''' <summary>
    ''' Sends one flash read request with a 6-byte payload: three address bytes, low first on
    ''' little-endian hosts, then a zero byte, then a two-byte count. Only the low 24 bits of the
    ''' address and the low 16 bits of the count are sent. The reply must hold exactly
    ''' iDataBytesToReceive bytes; the result is that count or a negative TransferData code.
    ''' </summary>
    Public Function ReadFlashMemory(lngAddress As Long, iDataBytesToReceive As Integer, ByRef btarFlashData() As Byte) As Integer
        Dim btarAddress As Byte()
        Dim btarSizeToRead As Byte() = New Byte() {}
        Dim btarReadFlashCmd() As Byte = New Byte(CMD_READ_FLASH_MEMORY_LENGTH - 1 - 1) {}

        DoInvokeInfoUpdate("Reading flash memory...")

        'Convert to byte array
        btarAddress = BitConverter.GetBytes(lngAddress)
        btarReadFlashCmd(0) = btarAddress(0)
        btarReadFlashCmd(1) = btarAddress(1)
        btarReadFlashCmd(2) = btarAddress(2)
        btarReadFlashCmd(3) = &H0

        'Convert to byte array
        btarSizeToRead = BitConverter.GetBytes(iDataBytesToReceive)
        btarReadFlashCmd(4) = btarSizeToRead(0)
        btarReadFlashCmd(5) = btarSizeToRead(1)

        'Read flash
        Return (TransferData(enBootloaderCommands.CMD_READ_FLASH_MEMORY, btarReadFlashCmd, CMD_READ_FLASH_MEMORY_LENGTH - 1, btarFlashData, iDataBytesToReceive))
    End Function

    ''' <summary>
    ''' Converts an address span into data bytes for the family. For MCU_MODEL_PIC24 and the two
    ''' dsPIC models, &amp;H400 addresses give (1024 / 2) * 3 = 1536 bytes; MCU_MODEL_PIC32 uses the
    ''' span unchanged.
    ''' </summary>
    Private Function CalculateAddressRangeFlashBytes(oBootloaderInf As IBootloader.StructBootloaderInfo, lngStartAddress As Long, lngEndAddress As Long) As Integer
        Dim iResult As Integer
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)

        Select Case oBootloaderInfo.FamilyID
            Case enMCU_Model.MCU_MODEL_PIC16, enMCU_Model.MCU_MODEL_PIC18
                iResult = (lngEndAddress - lngStartAddress) * oBootloaderInfo.BytesPerAddressFlash

            Case enMCU_Model.MCU_MODEL_PIC24, enMCU_Model.MCU_MODEL_dsPIC30, enMCU_Model.MCU_MODEL_dsPIC33
                Const UNDEF_FLASH_WIDTH_PIC24_DIVISOR As Integer = 2
                Const UNDEF_FLASH_WIDTH_PIC24_MULTIPLICAND As Integer = 3
                iResult = ((lngEndAddress - lngStartAddress) / UNDEF_FLASH_WIDTH_PIC24_DIVISOR) * UNDEF_FLASH_WIDTH_PIC24_MULTIPLICAND

            Case enMCU_Model.MCU_MODEL_PIC32
                iResult = (lngEndAddress - lngStartAddress)

            Case Else
                iResult = (lngEndAddress - lngStartAddress) * oBootloaderInfo.BytesPerAddressFlash

        End Select

        Return (iResult)
    End Function

    ''' <summary>
    ''' Inverse of CalculateAddressRangeFlashBytes for advancing a read. With two bytes per address,
    ''' 64 bytes move the address by 32; for the PIC24 group the step is bytes / BytePerWordFlash *
    ''' 2.
    ''' </summary>
    Private Function IncrementFlashAddressByBytes(oBootloaderInf As IBootloader.StructBootloaderInfo, lngFlashAddress As Long, iBytes As Integer) As Long
        Dim lngResult As Long = lngFlashAddress
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)

        Select Case oBootloaderInfo.FamilyID
            Case enMCU_Model.MCU_MODEL_PIC24, enMCU_Model.MCU_MODEL_dsPIC30, enMCU_Model.MCU_MODEL_dsPIC33
                lngResult = lngFlashAddress + ((iBytes / oBootloaderInfo.DeviceDB.BytePerWordFlash) * 2)

            Case Else
                lngResult = lngFlashAddress + (iBytes / oBootloaderInfo.BytesPerAddressFlash)

        End Select

        Return (lngResult)
    End Function

    Private Function IncrementFlashAddressByInstructionWord(oBootloaderInf As IBootloader.StructBootloaderInfo, lngFlashAddress As Long) As Long
        Dim lngResult As Long = lngFlashAddress
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)

        Select Case oBootloaderInfo.FamilyID
            Case enMCU_Model.MCU_MODEL_PIC16
                lngResult = lngFlashAddress + 1

            Case enMCU_Model.MCU_MODEL_PIC32
                lngResult = lngFlashAddress + 4

            Case enMCU_Model.MCU_MODEL_PIC18, enMCU_Model.MCU_MODEL_PIC24, enMCU_Model.MCU_MODEL_dsPIC30, enMCU_Model.MCU_MODEL_dsPIC33
                lngResult = lngFlashAddress + 2

            Case Else
                lngResult = lngFlashAddress + 2

        End Select

        Return (lngResult)
    End Function

#End Region

#End Region

#Region "Read Flash CRC"

    ''' <summary>
    ''' Requests one CRC per block starting at lngAddress, using the 6-byte payload layout of
    ''' ReadFlashMemory with a block count in place of the byte count. The reply must hold two bytes
    ''' per block and carries no packet CRC, which TransferData arranges for this command; 8 blocks
    ''' expect 16 bytes.
    ''' </summary>
    Public Function ReadFlashCRC(lngAddress As Long, iBlocks As Integer, ByRef btarCRCData() As Byte) As Integer
        Dim btarAddress As Byte()
        Dim btarSizeToRead As Byte() = New Byte() {}
        Dim btarReadFlashCmd() As Byte = New Byte(CMD_READ_FLASH_MEMORY_CRC_LENGTH - 1 - 1) {}

        DoInvokeInfoUpdate("Reading flash CRCs...")

        'Convert to byte array
        btarAddress = BitConverter.GetBytes(lngAddress)
        btarReadFlashCmd(0) = btarAddress(0)
        btarReadFlashCmd(1) = btarAddress(1)
        btarReadFlashCmd(2) = btarAddress(2)
        btarReadFlashCmd(3) = &H0

        'Convert to byte array
        btarSizeToRead = BitConverter.GetBytes(iBlocks)
        btarReadFlashCmd(4) = btarSizeToRead(0)
        btarReadFlashCmd(5) = btarSizeToRead(1)

        'Read flash CRC
        Return (TransferData(enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC, btarReadFlashCmd, CMD_READ_FLASH_MEMORY_CRC_LENGTH - 1, btarCRCData, iBlocks * 2))
    End Function

#End Region

#Region "Erase Flash"

    ''' <summary>
    ''' Erases flash from EndFlash down to StartFlash in runs of up to iMaxBlocks2Erase erase
    ''' blocks. Devices with an erase command get one CMD_ERASE_FLASH_MEMORY request per run; others
    ''' have each run overwritten with blank words through WriteFlashMemory. Returns 0 when every
    ''' run succeeds, else the first negative result.
    ''' </summary>
    Public Function EraseFlashMemory(oBootloaderInf As IBootloader.StructBootloaderInfo, Optional bExcludeBootloaderArea As Boolean = True) As Integer
        Dim iResult As Integer
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)

        Dim iMaxBlocks2Erase As Integer = 4
        Dim iCommandBytes As Integer = 7

        Dim lngCurrentFlashAddress As Long
        Dim iBlocks2Erase As Integer

        DoInvokeInfoUpdate("Erasing flash memory...")

        If oBootloaderInfo.HasEraseFlashCommand = False Then
            ' Without an erase command each run travels as write data, so its length is limited to
            ' the erase blocks that fit in one packet. Example: MaxPacketSize 90, block size 32
            ' and two bytes per address give (90 - 7) / 64, which rounds to 1 block.
            iMaxBlocks2Erase = (oBootloaderInfo.MaxPacketSize - iCommandBytes) / (oBootloaderInfo.DeviceDB.EraseFlashBlockSize * oBootloaderInfo.BytesPerAddressFlash)
        End If

        ' Erasure proceeds downward from the top of flash.
        lngCurrentFlashAddress = oBootloaderInfo.DeviceDB.EndFlash

        While lngCurrentFlashAddress > oBootloaderInfo.DeviceDB.StartFlash
            'Last page of Config memory containing ID and
            'configuration words must be excluded from erase
            If (oBootloaderInfo.DeviceDB.HasConfigAsFlash) AndAlso (lngCurrentFlashAddress > (oBootloaderInfo.DeviceDB.EndFlash - oBootloaderInfo.DeviceDB.EraseFlashBlockSize)) Then
                lngCurrentFlashAddress -= oBootloaderInfo.DeviceDB.EraseFlashBlockSize
            End If

            'Special case for Flash page Erase not at boundary limit
            If (lngCurrentFlashAddress - (oBootloaderInfo.DeviceDB.EraseFlashBlockSize * iMaxBlocks2Erase)) <= oBootloaderInfo.DeviceDB.StartFlash Then
                ' Near StartFlash the run shrinks to the blocks left; at StartFlash + 192 with
                ' 64-address blocks, four blocks would overshoot, so 3 are erased.
                iBlocks2Erase = (lngCurrentFlashAddress - oBootloaderInfo.DeviceDB.StartFlash) / oBootloaderInfo.DeviceDB.EraseFlashBlockSize
            Else
                iBlocks2Erase = iMaxBlocks2Erase
            End If

            If oBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC24 Then
                'PIC24: the first page is not erased
                Dim lngMinFirstPageEraseSizePIC24 As Long = 512
                ' The protected lowest region is at least 512 addresses or one erase block,
                ' whichever is larger. A run that would reach into it loses one block, and when no
                ' block is left the loop ends.
                If lngMinFirstPageEraseSizePIC24 < oBootloaderInfo.DeviceDB.EraseFlashBlockSize Then
                    lngMinFirstPageEraseSizePIC24 = oBootloaderInfo.DeviceDB.EraseFlashBlockSize
                End If

                If ((lngCurrentFlashAddress - (oBootloaderInfo.DeviceDB.EraseFlashBlockSize * iBlocks2Erase)) < lngMinFirstPageEraseSizePIC24) Then
                    iBlocks2Erase -= 1
                End If

                If iBlocks2Erase <= 0 Then Exit While

            End If

            If iBlocks2Erase > 0 Then
                If (oBootloaderInfo.HasEraseFlashCommand) Then
                    ' The address sent is one erase block below lngCurrentFlashAddress, the start
                    ' of the highest block in this run, together with the block count.
                    iResult = EraseFlashMemory(lngCurrentFlashAddress - (oBootloaderInfo.DeviceDB.EraseFlashBlockSize), iBlocks2Erase)
                Else
                    'Erase by filling memory with blank value
                    Dim iNoOp16Bit As Integer = oBootloaderInfo.BlankValue And oBootloaderInfo.FlashWordMask
                    ' Number of write blocks covered by the run, used as the block count of the
                    ' write command.
                    Dim iBlocks As Integer = (oBootloaderInfo.DeviceDB.EraseFlashBlockSize * iBlocks2Erase) / oBootloaderInfo.DeviceDB.WriteFlashBlockSize
                    Dim lngFlashAddress As Long = lngCurrentFlashAddress - (oBootloaderInfo.DeviceDB.EraseFlashBlockSize * iBlocks2Erase)
                    Dim btarFlashBytes As New List(Of Byte)

                    ' Emits two blank bytes per step, low byte first; with two bytes per address a
                    ' step covers one address, otherwise two. With mask &H3FFF each word becomes
                    ' &HFF, &H3F, so a 32-address block yields 64 bytes.
                    While (lngFlashAddress < lngCurrentFlashAddress)
                        If oBootloaderInfo.BytesPerAddressFlash = 2 Then    'PIC16, dsPIC30, PIC24
                            lngFlashAddress += 1
                        ElseIf oBootloaderInfo.BytesPerAddressFlash = 1 Then  'PIC18, PIC32
                            lngFlashAddress += 2
                        Else
                            lngFlashAddress += 2
                        End If

                        btarFlashBytes.Add(iNoOp16Bit And &HFF)
                        btarFlashBytes.Add((iNoOp16Bit >> 8) And &HFF)
                    End While

                    ' When bExcludeBootloaderArea is set, runs whose end address falls inside the
                    ' boot block are skipped rather than written.
                    If (bExcludeBootloaderArea) AndAlso (lngFlashAddress >= oBootloaderInfo.StartBootAddress) And (lngFlashAddress <= oBootloaderInfo.EndBootAddress) Then
                        lngCurrentFlashAddress -= oBootloaderInfo.DeviceDB.EraseFlashBlockSize * iBlocks2Erase
                        Continue While
                    End If

                    iResult = WriteFlashMemory(lngCurrentFlashAddress - (oBootloaderInfo.DeviceDB.EraseFlashBlockSize * iBlocks2Erase), btarFlashBytes.ToArray, iBlocks)
                End If

                ' A failure ends the loop with its code; success is set back to 0, so a one-byte
                ' reply count is not returned as the result.
                If (iResult < 0) Then
                    Exit While
                Else
                    iResult = 0
                End If
            End If

            ' Moves down by the run just handled.
            lngCurrentFlashAddress -= oBootloaderInfo.DeviceDB.EraseFlashBlockSize * iBlocks2Erase
        End While

        Return (iResult)
    End Function

    ''' <summary>
    ''' Sends one erase request: three address bytes, a zero byte, and the page count truncated to 8
    ''' bits, so at most 255 pages per call. A one-byte reply is expected and gives 1; otherwise the
    ''' TransferData code is returned.
    ''' </summary>
    Public Function EraseFlashMemory(lngAddress As Long, iBlockSizedPages As Integer) As Integer
        Dim iResult As Integer
        Dim btarAddress As Byte()
        Dim btarWriteFlashCmd() As Byte = New Byte(CMD_ERASE_FLASH_MEMORY_LENGTH - 1 - 1) {}
        Dim btarFlashData As Byte() = New Byte(0) {}
        Dim iBytesRead As Integer

        DoInvokeInfoUpdate("Erasing flash memory...")

        'Convert to byte array
        btarAddress = BitConverter.GetBytes(lngAddress)
        btarWriteFlashCmd(0) = btarAddress(0)
        btarWriteFlashCmd(1) = btarAddress(1)
        btarWriteFlashCmd(2) = btarAddress(2)
        btarWriteFlashCmd(3) = &H0

        'Convert to uint8
        btarWriteFlashCmd(4) = iBlockSizedPages And &HFF

        'Erase flash
        iBytesRead = TransferData(enBootloaderCommands.CMD_ERASE_FLASH_MEMORY, btarWriteFlashCmd, CMD_ERASE_FLASH_MEMORY_LENGTH - 1, btarFlashData, 1)

        If (iBytesRead = 1 AndAlso btarFlashData(0) = CMD_ERASE_FLASH_MEMORY) Then
            iResult = iBytesRead
        ElseIf (iBytesRead > 1) Then
            iResult = -25
        Else
            iResult = iBytesRead
        End If

        Return iResult
    End Function

#End Region

#Region "Write Flash"

    ''' <summary>
    ''' Entry for unencrypted images. Devices reporting encryption get -70 because this path has no
    ''' MAC data; all others continue with an empty MAC array.
    ''' </summary>
    Public Function WriteFlashMemory(oBootloaderInf As IBootloader.StructBootloaderInfo, btarFlashData() As Byte) As Integer
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        Dim iResult As Integer

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)

        If (oBootloaderInfo.HasEncryption) Then
            Return (-70)
        End If

        iResult = WriteFlashMemory(oBootloaderInf, btarFlashData, New Byte() {})

        Return (iResult)
    End Function

    ''' <summary>
    ''' Writes the whole image except the boot block, with btarFlashData indexed by device address,
    ''' so offset and start address are the same value. With the boot block at 0, one write runs
    ''' from EndBootAddress to EndFlash. With the boot block ending at EndFlash, one write runs from
    ''' 0 to StartBootAddress. A boot block in the middle gets both writes, the second only if the
    ''' first succeeded. Any other layout gives -100.
    ''' </summary>
    Public Function WriteFlashMemory(oBootloaderInf As IBootloader.StructBootloaderInfo, btarFlashData() As Byte, btarMacData() As Byte) As Integer
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        Dim iResult As Integer

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)

        DoInvokeInfoUpdate("Writing flash memory...")

        If (oBootloaderInfo.StartBootAddress = 0) Then
            iResult = WriteFlashMemory(oBootloaderInf, oBootloaderInfo.EndBootAddress, btarFlashData, oBootloaderInfo.EndBootAddress, oBootloaderInfo.DeviceDB.EndFlash - oBootloaderInfo.EndBootAddress, btarMacData)
        ElseIf (oBootloaderInfo.EndBootAddress = oBootloaderInfo.DeviceDB.EndFlash) Then
            iResult = WriteFlashMemory(oBootloaderInf, 0, btarFlashData, 0, oBootloaderInfo.StartBootAddress, btarMacData)
        ElseIf (oBootloaderInfo.StartBootAddress > 0) And (oBootloaderInfo.EndBootAddress < oBootloaderInfo.DeviceDB.EndFlash) Then
            iResult = WriteFlashMemory(oBootloaderInf, 0, btarFlashData, 0, oBootloaderInfo.StartBootAddress, btarMacData)
            If (iResult >= 0) Then iResult = WriteFlashMemory(oBootloaderInf, oBootloaderInfo.EndBootAddress, btarFlashData, oBootloaderInfo.EndBootAddress, oBootloaderInfo.DeviceDB.EndFlash - oBootloaderInfo.EndBootAddress, btarMacData)
        Else
            Return (-100)
        End If

        Return (iResult)
    End Function

    ''' <summary>
    ''' Streams iLength bytes from iOffset in write-block units, dropping blocks that are all
    ''' &amp;HFF and grouping the rest into packets of at most iMaxDataPerPacket bytes.
    ''' lstFlashBuffer holds the block being filled, lstFlashBytes the packet being built and
    ''' lngFlashAddress that packet's device address. Returns the last write result or the first
    ''' negative one. -199 means the range lies outside btarFlashData, and -70 means encryption
    ''' without MAC data.
    ''' </summary>
    Public Function WriteFlashMemory(oBootloaderInf As IBootloader.StructBootloaderInfo, lngFlashWriteStartAddress As Long, btarFlashData() As Byte, iOffset As Integer, iLength As Integer, btarMacData() As Byte) As Integer
        Dim bHasContent As Boolean = False
        Dim iResult As Integer
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        Dim lngFlashAddress As Long
        Dim lstFlashBuffer As List(Of Byte)
        Dim lstFlashBytes As List(Of Byte)
        Dim iMaxDataPerPacket As Integer

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)

        lstFlashBuffer = New List(Of Byte)
        lstFlashBytes = New List(Of Byte)
        iMaxDataPerPacket = Me.GetMaxWriteDataSize(oBootloaderInf)

        DoInvokeInfoUpdate("Writing flash memory...")

        ' Without an erase command the range is widened to whole erase blocks. Example with block
        ' size 32, offset 40 and length 50: the alignment of 8 moves the offset to 32 and the
        ' length to 58. Then 90 mod 32 = 26 adds 6 more, covering 32 to 95.
        If oBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC16 AndAlso Not oBootloaderInfo.HasEraseFlashCommand Then
            Dim iOffsetAlignment As Integer = iOffset Mod oBootloaderInfo.DeviceDB.EraseFlashBlockSize
            iOffset -= iOffsetAlignment
            iLength += iOffsetAlignment

            If (iOffset + iLength) Mod oBootloaderInfo.DeviceDB.EraseFlashBlockSize <> 0 Then
                iLength += (oBootloaderInfo.DeviceDB.EraseFlashBlockSize - ((iOffset + iLength) Mod oBootloaderInfo.DeviceDB.EraseFlashBlockSize))
            End If
        ElseIf oBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC32 Then 'header for MaxPacketSize calculation
            ' Two zero bytes start the first packet and count toward its size.
            lstFlashBytes.Add(&H0)
            lstFlashBytes.Add(&H0)
        End If

        ' The range check runs after the widening above, so the widened range must also fit in
        ' btarFlashData.
        If (iOffset < 0) Or ((iOffset + iLength) > btarFlashData.Length) Then
            Return (-199)
        End If

        lngFlashAddress = lngFlashWriteStartAddress

        'This loop handles abstraction of programming additional bytes over write flash block size
        For iByteCount As Integer = 0 To iLength - 1
            Dim bData As Byte = btarFlashData(iOffset + iByteCount)

            ' bHasContent records whether the current block holds any byte other than &HFF.
            If Not bHasContent And (bData <> &HFF) Then
                bHasContent = True
            End If

            lstFlashBuffer.Add(bData)

            If oBootloaderInfo.HasEncryption Then
                If (btarMacData IsNot Nothing) AndAlso (btarMacData.Length > 0) Then
                    ' One MAC byte goes into the packet at the start of each write block, taken
                    ' from btarMacData at byte position / WriteFlashBlockSize, so btarMacData
                    ' needs an entry for every block in the range.
                    If ((iOffset + iByteCount) Mod oBootloaderInfo.DeviceDB.WriteFlashBlockSize) = 0 Then
                        lstFlashBytes.Add(btarMacData((iOffset + iByteCount) / oBootloaderInfo.DeviceDB.WriteFlashBlockSize))
                    End If
                Else
                    Return (-70)
                End If
            End If

            Dim bClearLoopCycle As Boolean = False
            Dim bFlashWriteAddressInc As Boolean = False

            ' A block is complete when the buffer reaches WriteFlashBlockSize *
            ' BytesPerAddressFlash bytes. A block with content joins the packet. A blank block is
            ' discarded, and if a packet is pending it is flushed first, because the skipped block
            ' breaks the address run.
            If lstFlashBuffer.Count Mod (oBootloaderInfo.DeviceDB.WriteFlashBlockSize * oBootloaderInfo.BytesPerAddressFlash) = 0 Then
                If bHasContent Then
                    lstFlashBytes.AddRange(lstFlashBuffer)
                    lstFlashBuffer = New List(Of Byte)
                    bHasContent = False
                Else
                    bClearLoopCycle = True
                    bFlashWriteAddressInc = (lstFlashBytes.Count > 0)
                End If
            End If

            ' VB evaluates And before Or. A packet is therefore sent when a blank block forces a
            ' flush, when the packet holds whole blocks and one more would reach
            ' iMaxDataPerPacket, or on the last byte. Example with 64-byte blocks and a limit of
            ' 1004: at 960 bytes, 960 + 64 is at least 1004, so 15 blocks go out.
            If bFlashWriteAddressInc Or (lstFlashBytes.Count Mod (oBootloaderInfo.DeviceDB.WriteFlashBlockSize * oBootloaderInfo.BytesPerAddressFlash) = 0) And ((lstFlashBytes.Count + (oBootloaderInfo.DeviceDB.WriteFlashBlockSize * oBootloaderInfo.BytesPerAddressFlash)) >= iMaxDataPerPacket) Or (iByteCount = (iLength - 1)) Then
                Dim iWriteFlashBlocks As Integer

                If oBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC24 Then
                    ' For MCU_MODEL_PIC24 the count also divides by BytePerWordFlash, so it counts
                    ' blocks of words. Other families count blocks of WriteFlashBlockSize *
                    ' BytesPerAddressFlash bytes, e.g. 960 / 64 = 15.
                    iWriteFlashBlocks = (lstFlashBytes.Count / (oBootloaderInfo.DeviceDB.BytePerWordFlash * oBootloaderInfo.BytesPerAddressFlash)) / oBootloaderInfo.DeviceDB.WriteFlashBlockSize
                Else
                    iWriteFlashBlocks = (lstFlashBytes.Count / (oBootloaderInfo.DeviceDB.WriteFlashBlockSize * oBootloaderInfo.BytesPerAddressFlash))
                End If

                iResult = WriteFlashMemory(lngFlashAddress, lstFlashBytes.ToArray, iWriteFlashBlocks)

                If (iResult < 0) Then Exit For

                ' The address moves past the sent packet first, so the blank-block skip below
                ' starts after the flushed data.
                lngFlashAddress += lstFlashBytes.Count
                lstFlashBytes = New List(Of Byte)
            End If

            ' A discarded blank block still occupies address space, so the address moves past it
            ' without anything being sent.
            If bClearLoopCycle Then
                lngFlashAddress += lstFlashBuffer.Count
                lstFlashBuffer = New List(Of Byte)
                bHasContent = False
            End If
        Next iByteCount

        Return (iResult)
    End Function


    ''' <summary>
    ''' Write packet size: MaxPacketSize minus 4, limited to half the port's write buffer and made
    ''' even. If that would hold 256 or more write blocks, it becomes 256 units of the family's
    ''' block size instead. Example: MaxPacketSize 1008 gives 1004, and 1004 / 64 stays below 256,
    ''' so 1004 is used.
    ''' </summary>
    Private Function GetMaxWriteDataSize(oBootloaderInf As IBootloader.StructBootloaderInfo) As Integer
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        Dim iBlockSizePerPacket As Integer
        Dim iMaxPacketSize As Integer
        Dim iMaxBufferSize As Integer

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)

        'Base flash block size restriction
        iBlockSizePerPacket = oBootloaderInfo.DeviceDB.WriteFlashBlockSize
        iMaxPacketSize = oBootloaderInfo.MaxPacketSize - 4

        Select Case oBootloaderInfo.FamilyID
            Case enMCU_Model.MCU_MODEL_PIC16
                ' Two bytes per address on this family, so a block takes twice its word count in
                ' bytes.
                iBlockSizePerPacket *= 2

            Case enMCU_Model.MCU_MODEL_PIC24 'PIC24: 1.5 * base flash block size restriction
                ' One and a half times the block size, e.g. 128 becomes 192.
                iBlockSizePerPacket = oBootloaderInfo.DeviceDB.WriteFlashBlockSize + (oBootloaderInfo.DeviceDB.WriteFlashBlockSize >> 1)

        End Select

        ' 16 bytes are added per block when encryption is on.
        If (oBootloaderInfo.HasEncryption) Then iBlockSizePerPacket += 16

        'Serial restrictions
        iMaxBufferSize = Me.oSerial.WriteBufferSize / 2

        If iMaxPacketSize > iMaxBufferSize Then
            iMaxPacketSize = iMaxBufferSize
        End If

        If (iMaxPacketSize Mod 2) = 1 Then
            iMaxPacketSize -= 1
        End If

        If (iMaxPacketSize / oBootloaderInfo.DeviceDB.WriteFlashBlockSize) >= 256 Then
            iMaxPacketSize = iBlockSizePerPacket * 256
        End If

        Return (iMaxPacketSize)
    End Function


#Region "Write Flash Address Handling"

    ''' <summary>
    ''' Sends one write packet: three address bytes, a zero byte, the block count truncated to 8
    ''' bits, then the data. A one-byte reply is expected; the result is 1 once it arrives, or the
    ''' negative TransferData code.
    ''' </summary>
    Public Function WriteFlashMemory(lngAddress As Long, btarFlashData() As Byte, iBlocks As Integer) As Integer
        Dim btarAddress As Byte()
        Dim btarWriteFlashCmd() As Byte = New Byte(CMD_WRITE_FLASH_MEMORY_LENGTH_WITHOUT_DATA - 1 + btarFlashData.Length - 1) {}
        Dim btarFlashDataReceive As Byte() = New Byte(0) {}
        Dim iBytesRead As Integer

        DoInvokeInfoUpdate("Writing flash memory...")

        'Convert to byte array
        btarAddress = BitConverter.GetBytes(lngAddress)
        btarWriteFlashCmd(0) = btarAddress(0)
        btarWriteFlashCmd(1) = btarAddress(1)
        btarWriteFlashCmd(2) = btarAddress(2)
        btarWriteFlashCmd(3) = &H0

        'Convert to uint8
        btarWriteFlashCmd(4) = iBlocks And &HFF

        'Add payload
        Array.Copy(btarFlashData, 0, btarWriteFlashCmd, 5, btarFlashData.Length)

        'Write flash
        iBytesRead = TransferData(enBootloaderCommands.CMD_WRITE_FLASH_MEMORY, btarWriteFlashCmd, btarWriteFlashCmd.Length, btarFlashDataReceive, 1)

        If (iBytesRead = 1 AndAlso btarFlashDataReceive(0) = CMD_WRITE_FLASH_MEMORY) Then
            Return (iBytesRead)
        ElseIf (iBytesRead > 1) Then
            Return (-25)
        End If

        Return (iBytesRead)
    End Function

#End Region

#End Region

#Region "Read EEPROM"

    ''' <returns>positive number of bytes on success, negative error code on failure</returns>
    Public Function ReadEEPROM(oBootloaderInf As IBootloader.StructBootloaderInfo, ByRef btarEEPROMData() As Byte) As Integer
        Dim iBytesRead As Integer
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        Dim iMaxEEPROMDataBytesToReceive As Integer

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)
        ' The output array is sized to the whole EEPROM range before HasEEPROM is checked, so with
        ' EndEE equal to StartEE it is already empty when -45 comes back.
        iMaxEEPROMDataBytesToReceive = oBootloaderInfo.DeviceDB.EndEE - oBootloaderInfo.DeviceDB.StartEE
        ReDim btarEEPROMData(iMaxEEPROMDataBytesToReceive - 1)

        If oBootloaderInfo.DeviceDB.HasEEPROM = False Then Return (-45)

        DoInvokeInfoUpdate("Writing EEPROM memory...")

        Dim lngEEPROMStartAddress As Long = oBootloaderInfo.DeviceDB.StartEE
        Dim lngEEPROMEndAddress As Long = oBootloaderInfo.DeviceDB.EndEE
        ' Chunk size follows the same rules as flash reads; for MCU_MODEL_PIC24 it is halved, both
        ' here and for the shortened last chunk.
        Dim iBytes2ReadInit As Integer = Me.GetMaxReadDataSize(oBootloaderInf, iMaxEEPROMDataBytesToReceive)
        Dim lngCurrentAddress As Long = lngEEPROMStartAddress
        Dim iBytes2Read As Integer = iBytes2ReadInit

        If oBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC24 Then
            iBytes2Read >>= 1
        End If

        ' Each chunk lands at its address minus StartEE. A fully successful pass returns 0 because
        ' iBytesRead is reset after each chunk, while a failure returns that chunk's code.
        While lngCurrentAddress < lngEEPROMEndAddress
            Dim lngCurrentEEPROMAddress As Long = lngCurrentAddress

            ' The last chunk is shortened to what remains, so a 1024-byte range read in chunks of
            ' 1000 ends with a 24-byte read.
            If (oBootloaderInfo.DeviceDB.EndEE - lngCurrentEEPROMAddress) < iBytes2ReadInit Then
                iBytes2Read = lngEEPROMEndAddress - lngCurrentEEPROMAddress

                If oBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC24 Then
                    iBytes2Read >>= 1
                End If
            End If

            Dim btarEEPROMDataBuffer() As Byte = New Byte(iBytes2Read - 1) {}
            Dim iBytes2ReadCurrent As Integer = iBytes2Read

            iBytesRead = ReadEEPROM(lngCurrentEEPROMAddress, iBytes2ReadCurrent, btarEEPROMDataBuffer)

            If iBytesRead > 0 Then
                Array.Copy(btarEEPROMDataBuffer, 0, btarEEPROMData, CInt(lngCurrentAddress - lngEEPROMStartAddress), iBytesRead)
                lngCurrentAddress += iBytes2Read
                iBytesRead = 0
            Else
                Exit While
            End If
        End While

        ReadEEPROM = iBytesRead
    End Function

#Region "Read EEPROM Address Handling"

    ''' <summary>
    ''' Uses the 6-byte request layout of ReadFlashMemory: three address bytes, a zero byte and a
    ''' two-byte count. The reply must hold exactly iBytesToRead bytes.
    ''' </summary>
    Public Function ReadEEPROM(lngAddress As Long, iBytesToRead As Integer, ByRef btarEEPROMData() As Byte) As Integer
        Dim btarAddress As Byte()
        Dim btarSizeToRead As Byte() = New Byte() {}
        Dim btarReadEEPROMCmd() As Byte = New Byte(CMD_READ_EEPROM_LENGTH - 1 - 1) {}

        DoInvokeInfoUpdate("Writing EEPROM memory...")

        'Convert to byte array
        btarAddress = BitConverter.GetBytes(lngAddress)
        btarReadEEPROMCmd(0) = btarAddress(0)
        btarReadEEPROMCmd(1) = btarAddress(1)
        btarReadEEPROMCmd(2) = btarAddress(2)
        btarReadEEPROMCmd(3) = &H0

        'Convert to byte array
        btarSizeToRead = BitConverter.GetBytes(iBytesToRead)
        btarReadEEPROMCmd(4) = btarSizeToRead(0)
        btarReadEEPROMCmd(5) = btarSizeToRead(1)

        'Read EEPROM
        Return (TransferData(enBootloaderCommands.CMD_READ_EEPROM, btarReadEEPROMCmd, CMD_READ_EEPROM_LENGTH - 1, btarEEPROMData, iBytesToRead))
    End Function

#End Region

#End Region

#Region "Write EEPROM"

    ''' <summary>
    ''' Write EEPROM abstraction layer
    ''' </summary>
    ''' <param name="oBootloaderInf">Bootloader Info data structure where the information is stored</param>
    ''' <param name="btarEEPROMData">EEPROM data buffer holding the data to write</param>
    ''' <param name="iOffset">Offset in the EEPROM data buffer where the data to write starts</param>
    ''' <param name="iLength">Amount of bytes to write in the EEPROM data buffer </param>
    ''' <returns>positive number of bytes on success, negative error code on failure</returns>
    Public Function WriteEEPROM(oBootloaderInf As IBootloader.StructBootloaderInfo, btarEEPROMData() As Byte, iOffset As Integer, iLength As Integer) As Integer
        Dim lngCurrentEEPROMAddress As Long
        Dim iResult As Integer
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        Dim iMaxEEPROMDataBytesToReceive As Integer
        Dim btarEEPROMDataBuffer As List(Of Byte)
        Dim iMaxDataPerPacket As Integer

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)
        iMaxEEPROMDataBytesToReceive = (oBootloaderInfo.DeviceDB.EndEE - oBootloaderInfo.DeviceDB.StartEE)

        If oBootloaderInfo.DeviceDB.HasEEPROM = False Then Return (-45)
        ' Writing always begins at StartEE; iOffset only selects where in btarEEPROMData the data
        ' is taken from.
        If iLength > iMaxEEPROMDataBytesToReceive Then Return (-48)

        DoInvokeInfoUpdate("Writing EEPROM memory...")

        btarEEPROMDataBuffer = New List(Of Byte)
        iMaxDataPerPacket = Me.GetMaxWriteDataSize(oBootloaderInf)
        lngCurrentEEPROMAddress = oBootloaderInfo.DeviceDB.StartEE

        For iByteCount As Integer = 0 To iLength - 1
            Dim bData As Byte = btarEEPROMData(iOffset + iByteCount)

            btarEEPROMDataBuffer.Add(bData)

            ' Packets are cut every iMaxDataPerPacket bytes and at the last byte. For example, 256
            ' bytes with a limit of 100 go out as 100, 100 and 56 at StartEE, StartEE + 100 and
            ' StartEE + 200. Returns the last result, 0 for a zero length, or the first negative
            ' one.
            If (btarEEPROMDataBuffer.Count Mod iMaxDataPerPacket = 0) Or (iByteCount = (iLength - 1)) Then
                iResult = WriteEEPROM(lngCurrentEEPROMAddress, btarEEPROMDataBuffer.ToArray, btarEEPROMDataBuffer.Count)

                If (iResult < 0) Then
                    Exit For
                End If

                lngCurrentEEPROMAddress += btarEEPROMDataBuffer.Count
                btarEEPROMDataBuffer = New List(Of Byte)
            End If
        Next

        Return (iResult)
    End Function

#Region "Write EEPROM Address Handling"

    ''' <summary>
    ''' Sends one EEPROM write with six header bytes: three address bytes, a zero byte and a
    ''' two-byte length, followed by the data. The length field comes from iBytesToWrite while the
    ''' whole of btarEEPROMData is copied, and the shown callers pass the array's length for both. A
    ''' one-byte reply is expected.
    ''' </summary>
    Public Function WriteEEPROM(lngAddress As Long, btarEEPROMData() As Byte, iBytesToWrite As Integer) As Integer
        Dim btarAddress As Byte()
        Dim btarWriteEEPROMCmd() As Byte = New Byte(CMD_WRITE_EEPROM_LENGTH_WITHOUT_DATA - 1 + btarEEPROMData.Length - 1) {}
        Dim btarEEPROMDataReceive As Byte() = New Byte(0) {}
        Dim iBytesRead As Integer

        DoInvokeInfoUpdate("Writing EEPROM memory...")

        'Convert to byte array
        btarAddress = BitConverter.GetBytes(lngAddress)
        btarWriteEEPROMCmd(0) = btarAddress(0)
        btarWriteEEPROMCmd(1) = btarAddress(1)
        btarWriteEEPROMCmd(2) = btarAddress(2)
        btarWriteEEPROMCmd(3) = &H0

        'Convert to byte array
        Dim btarEEPROMLength() As Byte = BitConverter.GetBytes(iBytesToWrite)
        btarWriteEEPROMCmd(4) = btarEEPROMLength(0)
        btarWriteEEPROMCmd(5) = btarEEPROMLength(1)

        'Add payload
        Array.Copy(btarEEPROMData, 0, btarWriteEEPROMCmd, 6, btarEEPROMData.Length)

        'Write EEPROM
        iBytesRead = TransferData(enBootloaderCommands.CMD_WRITE_EEPROM, btarWriteEEPROMCmd, btarWriteEEPROMCmd.Length, btarEEPROMDataReceive, 1)

        If (iBytesRead = 1 AndAlso btarEEPROMDataReceive(0) = CMD_WRITE_EEPROM) Then
            Return (iBytesRead)
        ElseIf (iBytesRead > 1) Then
            Return (-25)
        End If

        Return (iBytesRead)
    End Function

#End Region

    ''' <summary>
    ''' Overwrites the whole EEPROM range with &amp;HFF in steps of iBytesToErase, trimming the last
    ''' step to EndEE; iBytesToErase must be positive for the loop to advance. Example: a 1024-byte
    ''' range with steps of 300 erases 300, 300, 300 and 124 bytes.
    ''' </summary>
    Public Function EraseEEPROM(oBootloaderInf As IBootloader.StructBootloaderInfo, iBytesToErase As Integer) As Integer
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        Dim iResult As Integer
        Dim iMaxEEPROMDataBytesToReceive As Integer
        Dim lngCurrentEEPROMAddress As Long

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)
        iMaxEEPROMDataBytesToReceive = (oBootloaderInfo.DeviceDB.EndEE - oBootloaderInfo.DeviceDB.StartEE)

        If oBootloaderInfo.DeviceDB.HasEEPROM = False Then Return (-45)

        DoInvokeInfoUpdate("Erasing EEPROM memory...")

        For lngCurrentEEPROMAddress = oBootloaderInfo.DeviceDB.StartEE To (oBootloaderInfo.DeviceDB.EndEE - 1) Step iBytesToErase
            Dim iLengthToErase As Integer = iBytesToErase

            'Last Block
            If (lngCurrentEEPROMAddress + iBytesToErase) > oBootloaderInfo.DeviceDB.EndEE Then
                iLengthToErase = oBootloaderInfo.DeviceDB.EndEE - lngCurrentEEPROMAddress
            End If

            iResult = EraseEEPROM(lngCurrentEEPROMAddress, iLengthToErase)

            If (iResult < 0) Then
                Exit For
            End If
        Next

        Return (iResult)
    End Function

    ''' <summary>
    ''' Same as the overload above, but the step is the write packet size from GetMaxWriteDataSize.
    ''' </summary>
    Public Function EraseEEPROM(oBootloaderInf As IBootloader.StructBootloaderInfo) As Integer
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        Dim iResult As Integer
        Dim iMaxEEPROMDataBytesToReceive As Integer
        Dim lngCurrentEEPROMAddress As Long
        Dim iMaxDataPerPacket As Integer

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)
        iMaxEEPROMDataBytesToReceive = (oBootloaderInfo.DeviceDB.EndEE - oBootloaderInfo.DeviceDB.StartEE)

        If oBootloaderInfo.DeviceDB.HasEEPROM = False Then Return (-45)

        DoInvokeInfoUpdate("Erasing EEPROM memory...")

        iMaxDataPerPacket = Me.GetMaxWriteDataSize(oBootloaderInf)

        For lngCurrentEEPROMAddress = oBootloaderInfo.DeviceDB.StartEE To (oBootloaderInfo.DeviceDB.EndEE - 1) Step iMaxDataPerPacket
            Dim iLengthToErase As Integer = iMaxDataPerPacket

            'Last Block
            If (lngCurrentEEPROMAddress + iMaxDataPerPacket) > oBootloaderInfo.DeviceDB.EndEE Then
                iLengthToErase = oBootloaderInfo.DeviceDB.EndEE - lngCurrentEEPROMAddress
            End If

            iResult = EraseEEPROM(lngCurrentEEPROMAddress, iLengthToErase)

            If (iResult < 0) Then
                Exit For
            End If
        Next

        Return (iResult)
    End Function

#Region "Erase EEPROM Address Handling"

    ''' <summary>
    ''' Erasing is a CMD_WRITE_EEPROM request whose payload is iBytesToErase bytes of &amp;HFF,
    ''' after the same six header bytes that WriteEEPROM uses.
    ''' </summary>
    Public Function EraseEEPROM(lngAddress As Long, iBytesToErase As Integer) As Integer
        Dim btarAddress As Byte()
        Dim btarWriteEEPROMCmd() As Byte = New Byte(CMD_WRITE_EEPROM_LENGTH_WITHOUT_DATA - 1 + iBytesToErase - 1) {}
        Dim btarEEPROMDataReceive As Byte() = New Byte(0) {}
        Dim iBytesRead As Integer
        Dim btValueInit As Byte = &HFF

        DoInvokeInfoUpdate("Erasing EEPROM memory...")

        'Convert to byte array
        btarAddress = BitConverter.GetBytes(lngAddress)
        btarWriteEEPROMCmd(0) = btarAddress(0)
        btarWriteEEPROMCmd(1) = btarAddress(1)
        btarWriteEEPROMCmd(2) = btarAddress(2)
        btarWriteEEPROMCmd(3) = &H0

        'Convert to byte array
        Dim btarEEPROMLength() As Byte = BitConverter.GetBytes(iBytesToErase)
        btarWriteEEPROMCmd(4) = btarEEPROMLength(0)
        btarWriteEEPROMCmd(5) = btarEEPROMLength(1)

        'Add payload
        For iByteCount As Integer = 0 To iBytesToErase - 1
            btarWriteEEPROMCmd(6 + iByteCount) = btValueInit
        Next

        'Write EEPROM
        iBytesRead = TransferData(enBootloaderCommands.CMD_WRITE_EEPROM, btarWriteEEPROMCmd, btarWriteEEPROMCmd.Length, btarEEPROMDataReceive, 1)

        If (iBytesRead = 1 AndAlso btarEEPROMDataReceive(0) = CMD_WRITE_EEPROM) Then
            Return (iBytesRead)
        ElseIf (iBytesRead > 1) Then
            Return (-25)
        End If

        Return (iBytesRead)
    End Function

#End Region

#End Region

#Region "Write Configuration Fuses"

    ''' <summary>
    ''' Sends configuration data to lngAddress: three address bytes, a zero byte and a count byte
    ''' from iBytesToWrite truncated to 8 bits, then all of btarConfigFusesData. The request size
    ''' sets the 8 ms per byte minimum timeout in TransferData, and a one-byte reply is expected.
    ''' </summary>
    Public Function WriteConfigFuses(lngAddress As Long, btarConfigFusesData() As Byte, iBytesToWrite As Integer) As Integer
        Dim btarAddress As Byte()
        Dim btarWriteConfigFusesCmd() As Byte = New Byte(CMD_WRITE_CONFIG_FUSES_LENGTH_WITHOUT_DATA - 1 + btarConfigFusesData.Length - 1) {}
        Dim btarConfigFusesDataReceive As Byte() = New Byte(0) {}
        Dim iBytesRead As Integer

        'Convert to byte array
        btarAddress = BitConverter.GetBytes(lngAddress)
        btarWriteConfigFusesCmd(0) = btarAddress(0)
        btarWriteConfigFusesCmd(1) = btarAddress(1)
        btarWriteConfigFusesCmd(2) = btarAddress(2)
        btarWriteConfigFusesCmd(3) = &H0

        'Convert to uint8
        btarWriteConfigFusesCmd(4) = iBytesToWrite And &HFF

        'Add payload
        Array.Copy(btarConfigFusesData, 0, btarWriteConfigFusesCmd, 5, btarConfigFusesData.Length)

        'Write config fuses
        iBytesRead = TransferData(enBootloaderCommands.CMD_WRITE_CONFIG_FUSES, btarWriteConfigFusesCmd, btarWriteConfigFusesCmd.Length, btarConfigFusesDataReceive, 1)

        If (iBytesRead = 1 AndAlso btarConfigFusesDataReceive(0) = CMD_WRITE_CONFIG_FUSES) Then
            Return (iBytesRead)
        ElseIf (iBytesRead > 1) Then
            Return (-25)
        End If

        Return (iBytesRead)
    End Function

#End Region

#Region "Run Application"

    ''' <summary>
    ''' Sends the start command with no payload and expects no reply, so TransferData returns 0
    ''' after the first send.
    ''' </summary>
    Public Function RunApplication() As Integer
        DoInvokeInfoUpdate("Run application...")

        'Use current UseSTXEcho setting
        Return (TransferData(enBootloaderCommands.CMD_RUN_APPLICATION_FIRMWARE))
    End Function

#End Region


#Region "General Info and Conversion Functions"

    ''' <summary>
    ''' Maps an address from an image file to a device address and returns True when it falls in
    ''' none of the regions, so False means success. Flash is tried first, using the address divided
    ''' by BytesPerAddressFlash. EEPROM, config and user-ID ranges follow with the raw address,
    ''' offset by StartFlash for MCU_MODEL_PIC16. lngDeviceAddress is left unchanged when nothing
    ''' matches.
    ''' </summary>
    Public Function ConvertHexFileAddressToDeviceAddress(oBootloaderInf As IBootloader.StructBootloaderInfo, lngHexAddress As Long, ByRef lngDeviceAddress As Long) As Boolean
        Dim oBootloaderInfo As PICBootloader.StructPICBootloaderInfo
        Dim bNotInRange As Boolean
        Dim lngDeviceAddressFlash As Long
        Dim lngDeviceAddressEEPROM As Long
        Dim lngDeviceAddressConfigFuses As Long
        Dim lngDeviceAddressUserIDs As Long

        oBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, PICBootloader.StructPICBootloaderInfo)

        bNotInRange = False

        'Program memory
        lngDeviceAddressFlash = (lngHexAddress / oBootloaderInfo.BytesPerAddressFlash)

        Select Case oBootloaderInfo.FamilyID
            Case enMCU_Model.MCU_MODEL_PIC16
                'Data memory
                lngDeviceAddressEEPROM = (lngHexAddress - oBootloaderInfo.DeviceDB.StartFlash)
                lngDeviceAddressConfigFuses = (lngHexAddress - oBootloaderInfo.DeviceDB.StartFlash)
                lngDeviceAddressUserIDs = (lngHexAddress - oBootloaderInfo.DeviceDB.StartFlash)

            Case Else
                'Data memory
                lngDeviceAddressEEPROM = lngHexAddress
                lngDeviceAddressConfigFuses = lngHexAddress
                lngDeviceAddressUserIDs = lngHexAddress

        End Select

        'Address computing
        If (lngDeviceAddressFlash >= oBootloaderInfo.DeviceDB.StartFlash) And (lngDeviceAddressFlash <= oBootloaderInfo.DeviceDB.EndFlash) Then
            ' Ranges are tested with inclusive upper bounds in this order, so an address valid for
            ' two regions maps to the earlier one. The flash value comes from a Double division
            ' rounded to even on assignment to Long; with two bytes per address, &H1001 gives
            ' 2048.5, stored as 2048.
            lngDeviceAddress = lngDeviceAddressFlash
            bNotInRange = False
        ElseIf (lngDeviceAddressEEPROM >= oBootloaderInfo.DeviceDB.StartEE) And (lngDeviceAddressEEPROM <= oBootloaderInfo.DeviceDB.EndEE) Then
            lngDeviceAddress = lngDeviceAddressEEPROM
            bNotInRange = False
        ElseIf (lngDeviceAddressConfigFuses >= oBootloaderInfo.DeviceDB.StartConfig) And (lngDeviceAddressConfigFuses <= oBootloaderInfo.DeviceDB.EndConfig) Then
            lngDeviceAddress = lngDeviceAddressConfigFuses
            bNotInRange = False
        ElseIf (lngDeviceAddressUserIDs >= oBootloaderInfo.DeviceDB.StartUser) And (lngDeviceAddressUserIDs <= oBootloaderInfo.DeviceDB.EndUser) Then
            lngDeviceAddress = lngDeviceAddressUserIDs
            bNotInRange = False
        Else
            bNotInRange = True
        End If

        Return (bNotInRange)
    End Function

#End Region

End Class

End Namespace
