' Talks to a PIC serial bootloader. Each command is framed as STX, command byte, payload, CRC16
' and ETX, any control byte inside the frame gets a DLE in front, and the reply is read back,
' unescaped and checked. GetBootloaderInfo is needed first: it parses the info frame, reads the
' device ID from flash and looks the part up in the device and config-word tables that the
' constructor builds. The resulting StructPICBootloaderInfo travels inside
' IBootloader.StructBootloaderInfo, and the high-level memory routines cast it back. Those
' routines cut memory into chunks sized by GetMaxReadDataSize or GetMaxWriteDataSize and pass each
' chunk to a one-command method, which runs through TransferData, BuildBootloaderCommand and
' TransferRawPacket. Read timeout and retry counts are shared base-class state that TransferData
' and ReadRawDataBytes change for one call and then restore.
Option Strict On
Option Explicit On

Imports System.IO.Ports
Imports System.Threading
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms


Namespace GarroVik.Communication
	
	
	''' <summary>
	''' The PIC wire protocol and per-instance lookup tables of supported parts are added here on
	''' top of the serial port, timeouts, retry counts and progress delegates inherited from
	''' UnknownBootloader.
	''' </summary>
	<EditorBrowsable(EditorBrowsableState.Always)>
	Public Class PICBootloader
		Inherits UnknownBootloader
		
		' ###################################################################
		
		Private Const WAIT_THREAD_SLEEP_TIME As Integer = 10
		Private Const RECEIVE_THREAD_SLEEP_TIME As Integer = 5
		Private Const TIMEOUT_READ As Integer = 100
		Private Const TIMEOUT_WRITE As Integer = 100
		Private Const TIMEOUT_CONNECTION_CHECK As Integer = 100
		''' <summary>
		''' Serves as milliseconds per second in CalculateReceiveTimeout, which turns a byte count
		''' into the transfer time at the current baud rate.
		''' </summary>
		Private Const TIMEOUT_PARAMETER_COMMIT As Integer = 1000
		Private Const TRANSFER_RETRIES_RAW_PACKET As Integer = 0
		Private Const TRANSFER_RETRIES_DATA As Integer = 2
		Private Const TRANSFER_RETRIES_CONNECTION_CHECK As Integer = 5
		''' <summary>
		''' TransferData adds this to the computed transfer time as a fixed margin for the device to
		''' answer.
		''' </summary>
		Private Const DISCONNECT_DELAY As Integer = 500
		''' <summary>
		''' Read timeout in milliseconds that applies only while SendReadSTXEcho waits for the STX
		''' echo; the caller's timeout is put back afterwards.
		''' </summary>
		Private Const SYNC_WAIT_TIME As Integer = 50
		''' <summary>
		''' ReadRawDataPacket sleeps this many milliseconds before any read of 64 (&amp;H40) bytes
		''' or more, so that most of the chunk is already buffered.
		''' </summary>
		Private Const BOOTLOADER_READ_LARGE_RAW_PACKET_TIMEOUT As Integer = 150
		''' <summary>
		''' Lower bound for the per-command timeout set by TransferData, and the value it uses when
		''' no reply is expected.
		''' </summary>
		Private Const BOOTLOADER_COMMAND_TIMEOUT_GENERAL As Integer = 250
		
		' ###################################################################
		
#Region "Singleton (Shared) Member Variables"
		
		''' <summary>
		''' Tag passed with every debug and trace message from the shadowing helpers below.
		''' </summary>
		Private Shared C_DEBUG_NAME As String = "PICBOOTLOADER"
		
#End Region
		
#Region "Shared Methods"
		
		''' <summary>
		''' The Shadows overloads let calls in this class leave out the tag; each one forwards to
		''' the Communication module together with C_DEBUG_NAME.
		''' </summary>
		Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
			Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
		End Sub
		
		Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b() As Byte, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
			Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
		End Sub
		
		Private Shared Shadows Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
			Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
		End Sub
		
		Private Shared Shadows Sub ShowTraceMessage(ByVal s As String)
			Communication.ShowTraceMessage(C_DEBUG_NAME, s)
		End Sub
		
		Private Shared Shadows Sub ShowTraceMessage(ByVal s As String, ByVal b() As Byte)
			Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
		End Sub
		
		Private Shared Shadows Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
			Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
		End Sub
		
#End Region
		
		' ###################################################################
		
#Region "Enumerations & Structures"
		
		''' <summary>
		''' EscapeControlCharacters tests frame bytes against this enum with Enum.IsDefined, so its
		''' three values must stay equal to the CTRL_ byte fields that build and parse frames.
		''' </summary>
		Private Enum EControlCharaters As Byte
			CTRL_STX_START_OF_TEXT = &HF
			CTRL_ETX_END_OF_TEXT = &H4
			CTRL_DLE_DATA_LINK_ESCAPE = &H5
		End Enum
		
		<EditorBrowsable(EditorBrowsableState.Always)>
		Public Enum enBootloaderCommands As Integer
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
		''' Selects which part of flash ReadFlashMemory reads: everything, everything except the
		''' boot block, or the boot block alone.
		''' </summary>
		Public Enum enFlashMemoryArea As Integer
			OVERALL_FLASH_MEMORY = 0
			EXCLUDE_BOOTLOADER = 1
			BOOTLOADER_ONLY = 2
		End Enum
		
		<EditorBrowsable(EditorBrowsableState.Always)>
		Public Enum enMCU_Model As Integer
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
		
		
		' Taken from BootloaderInterface.h of PIC Bootloader source code
		Public Structure StructPICBootloaderInfo
			
			''' <summary>
			''' Built from bytes 2 and 3 of the info frame as major and minor, with build 0.
			''' </summary>
			Public BootloaderVersion As System.Version
			''' <summary>
			''' Size of the boot block, taken from bytes 0 and 1 of the info frame; EndBootAddress
			''' and GetMaxPacketSize depend on it.
			''' </summary>
			Public BootblockBytes As Integer
			Public FamilyID As enMCU_Model
			''' <summary>
			''' Byte 4 of the info frame fills bits 0 to 7 and the high nibble of byte 5 fills bits
			''' 8 to 11. Bit &amp;H100 is read as encryption, and bit &amp;H1 decides
			''' HasEraseFlashCommand for PIC16.
			''' </summary>
			Public CommandMask As UInt32
			''' <summary>
			''' Three bytes from offset 6 of the info frame; together with EndBootAddress it keeps
			''' the flash write and read routines away from the boot block.
			''' </summary>
			Public StartBootAddress As Integer
			
			''' <summary>
			''' Read from flash by ReadDeviceID4PIC18_PIC24_PIC32, or taken from bytes 10 and 11 of
			''' a 12-byte info frame.
			''' </summary>
			Public DeviceID As Integer
			''' <summary>
			''' Copy of the matching table entry; GetBootloaderInfo sets it only when the family and
			''' device ID are found, and returns an error otherwise.
			''' </summary>
			Public DeviceDB As StructDeviceDatabase
			''' <summary>
			''' Stays Nothing when the config-word table has no list for the part, so callers must
			''' test it before use.
			''' </summary>
			Public ConfigWords As List(Of StructConfigWords)
			
			
			''' <summary>
			''' Exclusive end of the boot block. For example, StartBootAddress 0 with BootblockBytes
			''' &amp;H800 gives &amp;H800, the first address that WriteFlashMemory programs.
			''' </summary>
			Public ReadOnly Property EndBootAddress() As Integer
				Get
					Return StartBootAddress + BootblockBytes
				End Get
			End Property
			
			''' <summary>
			''' Returns 2 for PIC16 and 1 for every other family; the flash read, write, erase and
			''' hex-address conversion code scale addresses by it.
			''' </summary>
			Public ReadOnly Property BytesPerAddressFlash() As Integer
				Get
					Select Case FamilyID
						Case enMCU_Model.MCU_MODEL_PIC16
							Return 2
						Case enMCU_Model.MCU_MODEL_PIC18
							Return 1
						Case enMCU_Model.MCU_MODEL_PIC24
							Return 2
						Case enMCU_Model.MCU_MODEL_PIC32
							Return 1
						Case Else
							Return 1
					End Select
				End Get
			End Property
			
			''' <summary>
			''' Holds the bits an erased flash word keeps; EraseFlashMemory ANDs it with BlankValue
			''' to get the fill pattern, e.g. &amp;H3FFF for PIC16. The PIC32 literal &amp;HFFFFFFFF
			''' is the Integer -1, so all 32 bits stay set.
			''' </summary>
			Public ReadOnly Property FlashWordMask() As Integer
				Get
					Select Case FamilyID
						Case enMCU_Model.MCU_MODEL_PIC16
							Return &H3FFF
						Case enMCU_Model.MCU_MODEL_PIC18
							Return &HFFFF
						Case enMCU_Model.MCU_MODEL_PIC24
							Return &HFFFFFF
						Case enMCU_Model.MCU_MODEL_PIC32
							Return &HFFFFFFFF
						Case Else
							Return &HFFFF
					End Select
				End Get
			End Property
			
			''' <summary>
			''' Mask of the implemented bits in one config word per family: one byte for PIC16 and
			''' PIC18, two for PIC24, all 32 bits for PIC32.
			''' </summary>
			Public ReadOnly Property ConfigWordMask() As Integer
				Get
					Select Case FamilyID
						Case enMCU_Model.MCU_MODEL_PIC16
							Return &HFF
						Case enMCU_Model.MCU_MODEL_PIC18
							Return &HFF
						Case enMCU_Model.MCU_MODEL_PIC24
							Return &HFFFF
						Case enMCU_Model.MCU_MODEL_PIC32
							Return &HFFFFFFFF
						Case Else
							Return &HFF
					End Select
					
				End Get
			End Property
			
			''' <summary>
			''' The Integer -1, with every bit set, so that BlankValue And FlashWordMask yields the
			''' erased value of one flash word for the family.
			''' </summary>
			Public ReadOnly Property BlankValue() As Integer
				Get
					Return &HFFFFFFFF
				End Get
			End Property
			
			''' <summary>
			''' Bit 8 of CommandMask, which comes from bit 4 of info byte 5. When it is set,
			''' WriteFlashMemory requires MAC bytes, and GetMaxPacketSize and GetMaxWriteDataSize
			''' reserve room for them.
			''' </summary>
			Public ReadOnly Property HasEncryption() As Boolean
				Get
					Return (CommandMask And &H100) <> 0
				End Get
			End Property
			
			''' <summary>
			''' Only a PIC16 whose CommandMask lacks bit 0 reports False, and every other family
			''' counts as having the erase command. When this is False, EraseFlashMemory writes
			''' blank data instead.
			''' </summary>
			Public ReadOnly Property HasEraseFlashCommand() As Boolean
				Get
					If FamilyID = enMCU_Model.MCU_MODEL_PIC16 AndAlso (CommandMask And &H1) = 0 Then
						Return False
					Else
						Return True
					End If
				End Get
			End Property
			
			''' <summary>
			''' The maximum number of bytes that can be sent to the device in a bootloader packet.
			''' </summary>
			Public ReadOnly Property MaxPacketSize() As Integer
				Get
					Return GetMaxPacketSize()
				End Get
			End Property
			
			''' <summary>
			''' EndBootAddress - StartBootAddress is simply BootblockBytes. Example for the default
			''' branch (PIC18 and others): BootblockBytes 1024 without encryption gives 1024 - 16 =
			''' 1008, or 965 with encryption.
			''' </summary>
			Private Function GetMaxPacketSize() As Integer
				' MAX_MULTI_BLOCK_SIZE in Bootloader.h
				
				Dim iMaxPacketSize As Integer = 0
				With Me
					Select Case .FamilyID
						Case enMCU_Model.MCU_MODEL_PIC16
							iMaxPacketSize = 90
						Case enMCU_Model.MCU_MODEL_PIC24, enMCU_Model.MCU_MODEL_dsPIC30, enMCU_Model.MCU_MODEL_dsPIC33
							' For PIC24 and dsPIC parts, a boot block larger than &HFFFF gives a
							' fixed &H7000. Otherwise the boot block size minus 1024 is used, e.g.
							' &H1000 yields 3072.
							If (.EndBootAddress - .StartBootAddress) > &HFFFF Then
								' Support ET-Bootloader, erase / write entire flash area in off-board mode
								' when bl resides at the end of flash.
								iMaxPacketSize = &H7000
							Else
								iMaxPacketSize = .EndBootAddress - .StartBootAddress - 1024
							End If
						Case enMCU_Model.MCU_MODEL_PIC32
							iMaxPacketSize = .EndBootAddress - .StartBootAddress - 2048
						Case Else
							Dim iExtraPacketDataSize As Integer = 16
							If .HasEncryption Then
								iExtraPacketDataSize += 43
							End If
							iMaxPacketSize = .EndBootAddress - .StartBootAddress - iExtraPacketDataSize
					End Select
				End With
				Return iMaxPacketSize
			End Function
			
		End Structure
		
		''' <summary>
		''' Base data structures for data from PIC bootloaders
		''' </summary>
		''' <remarks>See also DB_Config.pdf on Apps_Bootloader PIC bootloader</remarks>
		Public Structure StructDeviceDatabase
			''' <summary>
			''' Key of the inner dictionary in dicDeviceDatabaseDevices, and the value
			''' GetBootloaderInfo compares with the ID read from the part.
			''' </summary>
			Public DeviceID As Integer
			Public FamilyID As enMCU_Model
			Public PartName As String
			Public BytePerWordFlash As Integer
			Public WriteFlashBlockSize As Integer
			Public EraseFlashBlockSize As Integer
			''' <summary>
			''' Each Start and End pair describes one memory area. The loops in ReadFlashMemory,
			''' ReadEEPROM and the EEPROM erase routines stop before End, and HasEEPROM and
			''' HasUserMemory treat an End of 0 as no such area.
			''' </summary>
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
			''' InitEntries widens each Integer address argument into the Long fields.
			''' </summary>
			Public Sub New(ByVal iDeviceID As Integer, ByVal oFamiliyID As enMCU_Model, ByVal sPartName As String, ByVal iBytePerWordFlash As Integer, ByVal iWriteFlashBlockSize As Integer, ByVal iEraseFlashBlockSize As Integer, ByVal iStartFlash As Integer, ByVal iEndFlash As Integer, ByVal iStartEE As Integer, ByVal iEndEE As Integer, ByVal iStartUser As Integer, ByVal iEndUser As Integer, ByVal iStartConfig As Integer, ByVal iEndConfig As Integer, ByVal iStartDeviceID As Integer, ByVal iEndDeviceID As Integer, ByVal iDeviceIDMask As Integer, ByVal iStartGPR As Integer, ByVal iEndGPR As Integer)
				InitEntries(iDeviceID, oFamiliyID, sPartName, iBytePerWordFlash, iWriteFlashBlockSize, iEraseFlashBlockSize, iStartFlash, iEndFlash, iStartEE, iEndEE, iStartUser, iEndUser, iStartConfig, iEndConfig, iStartDeviceID, iEndDeviceID, iDeviceIDMask, iStartGPR, iEndGPR)
			End Sub
			
			''' <summary>
			''' Splits on commas and needs exactly 19 fields, in the order of the InitEntries
			''' parameters: device ID, family as its integer value, part name, then the sizes and
			''' address bounds. Any other field count throws, and a non-numeric field makes CInt
			''' throw.
			''' </summary>
			Public Sub New(ByVal sDatabaseString As String)
				Dim btarEntries() As String = sDatabaseString.Split(CChar(","))
				If btarEntries.Length = 19 Then
					InitEntries(CInt(btarEntries(0)), CType(CInt(btarEntries(1)), enMCU_Model), btarEntries(2), CInt(btarEntries(3)), CInt(btarEntries(4)), CInt(btarEntries(5)), CInt(btarEntries(6)), CInt(btarEntries(7)), CInt(btarEntries(8)), CInt(btarEntries(9)), CInt(btarEntries(10)), CInt(btarEntries(11)), CInt(btarEntries(12)), CInt(btarEntries(13)), CInt(btarEntries(14)), CInt(btarEntries(15)), CInt(btarEntries(16)), CInt(btarEntries(17)), CInt(btarEntries(18)))
				Else
					Throw New Exception("Database string not correct for StructDeviceDatabase. Requires 19 entries separated by colons in a pre-defined order.")
				End If
			End Sub
			
			''' <summary>
			''' Shared by both constructors so that the field assignment lives in one place.
			''' </summary>
			Private Sub InitEntries(ByVal iDeviceID As Integer, ByVal oFamiliyID As enMCU_Model, ByVal sPartName As String, ByVal iBytePerWordFlash As Integer, ByVal iWriteFlashBlockSize As Integer, ByVal iEraseFlashBlockSize As Integer, ByVal iStartFlash As Integer, ByVal iEndFlash As Integer, ByVal iStartEE As Integer, ByVal iEndEE As Integer, ByVal iStartUser As Integer, ByVal iEndUser As Integer, ByVal iStartConfig As Integer, ByVal iEndConfig As Integer, ByVal iStartDeviceID As Integer, ByVal iEndDeviceID As Integer, ByVal iDeviceIDMask As Integer, ByVal iStartGPR As Integer, ByVal iEndGPR As Integer)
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
			''' EndEE defaults to 0, which means no EEPROM, so ReadEEPROM, WriteEEPROM and
			''' EraseEEPROM return eeBL_ERROR_NO_EEPROM_STORAGE_AVAILABLE.
			''' </summary>
			Public ReadOnly Property HasEEPROM() As Boolean
				Get
					Return EndEE > 0
				End Get
			End Property
			
			Public ReadOnly Property HasUserMemory() As Boolean
				Get
					Return EndUser > 0
				End Get
			End Property
			
			''' <summary>
			''' True when the config range lies inside flash; EraseFlashMemory then leaves the top
			''' erase block alone. PIC16 always reports False.
			''' </summary>
			Public ReadOnly Property HasConfigAsFlash() As Boolean
				Get
					If FamilyID = enMCU_Model.MCU_MODEL_PIC16 Then
						Return False
					Else
						Return (EndConfig > 0) AndAlso (StartConfig < EndFlash) And (EndConfig <= EndFlash)
					End If
				End Get
			End Property
			
			''' <summary>
			''' True when the config range starts at or after EndFlash, outside program flash.
			''' </summary>
			Public ReadOnly Property HasConfigAsFuses() As Boolean
				Get
					If FamilyID = enMCU_Model.MCU_MODEL_PIC16 Then
						Return False
					Else
						Return (EndConfig > 0) AndAlso (StartConfig >= EndFlash) And (EndConfig >= EndFlash)
					End If
				End Get
			End Property
			
			Public ReadOnly Property HasConfig() As Boolean
				Get
					Return HasConfigAsFuses Or HasConfigAsFlash
				End Get
			End Property
			
			''' <summary>
			''' Config fuses that sit outside flash count as readable, except on PIC16.
			''' </summary>
			Public ReadOnly Property HasConfigReadCommand() As Boolean
				Get
					Return HasConfigAsFuses And FamilyID <> enMCU_Model.MCU_MODEL_PIC16
				End Get
			End Property
			
			''' <summary>
			''' Used in the exception that InitDeviceDatabaseData raises for a duplicate entry.
			''' </summary>
			Public Overrides Function ToString() As String
				Dim s As String
				s = String.Format("FamilyID: {0}, DeviceID {1}, PartName: {2}", Me.FamilyID, Me.DeviceID, Me.PartName)
				Return s
			End Function
			
			
		End Structure
		
		
		''' <summary>
		''' Contains the configuration words for every family ID.
		''' </summary>
		''' <remarks>See also DB_Config.pdf on PIC Bootloader</remarks>
		Public Structure StructConfigWords
			
			Public DeviceID As Integer
			Public FamilyID As enMCU_Model
			Public ConfigName As String
			''' <summary>
			''' Address of the config word in the device address space; DefaultValue and
			''' ImplementedBits are stored as given.
			''' </summary>
			Public Address As Integer
			Public DefaultValue As Integer
			Public ImplementedBits As Integer
			
			Public Sub New(ByVal iDeviceID As Integer, ByVal oFamiliyID As enMCU_Model, ByVal sConfigName As String, ByVal iAddress As Integer, ByVal iDefaultValue As Integer, ByVal iImplementedBits As Integer)
				InitEntries(iDeviceID, oFamiliyID, sConfigName, iAddress, iDefaultValue, iImplementedBits)
			End Sub
			
			''' <summary>
			''' Same scheme as StructDeviceDatabase: exactly 6 comma-separated fields (device ID,
			''' family, name, address, default value, implemented bits), and any other count throws.
			''' </summary>
			Public Sub New(ByVal sDatabaseString As String)
				Dim btarEntries() As String = sDatabaseString.Split(CChar(","))
				If btarEntries.Length = 6 Then
					InitEntries(CInt(btarEntries(0)), CType(CInt(btarEntries(1)), enMCU_Model), btarEntries(2), CInt(btarEntries(3)), CInt(btarEntries(4)), CInt(btarEntries(5)))
				Else
					Throw New Exception("Database string not correct for StructConfigWordsDatabase. Requires 6 entries separated by colons in a pre-defined order.")
				End If
			End Sub
			
			Private Sub InitEntries(ByVal iDeviceID As Integer, ByVal oFamiliyID As enMCU_Model, ByVal sConfigName As String, ByVal iAddress As Integer, ByVal iDefaultValue As Integer, ByVal iImplementedBits As Integer)
				DeviceID = iDeviceID
				FamilyID = oFamiliyID
				ConfigName = sConfigName
				Address = iAddress
				DefaultValue = iDefaultValue
				ImplementedBits = iImplementedBits
			End Sub
			
			
			Public Overrides Function ToString() As String
				Dim s As String
				s = String.Format("FamilyID: {0}, DeviceID {1}, Address: {2}", Me.FamilyID, Me.DeviceID, Me.Address)
				Return s
			End Function
			
		End Structure
		
#End Region
		
		' ###################################################################
		
#Region "Member Variables"
		
		
		''' <summary>
		''' Outer key is the enMCU_Model value as Integer and inner key is the device ID;
		''' InitDeviceDatabaseData fills it and GetBootloaderInfo reads it.
		''' </summary>
		Private dicDeviceDatabaseDevices As New Dictionary(Of Integer, Dictionary(Of Integer, StructDeviceDatabase))
		''' <summary>
		''' Uses the same two keys, but each device maps to a list of config words kept in insertion
		''' order.
		''' </summary>
		Private dicDeviceDatabaseConfigBits As New Dictionary(Of Integer, Dictionary(Of Integer, List(Of StructConfigWords)))
		
		
#End Region
		
#Region "Constructors"
		
		
		
#Region "Properties"
		
		''' <summary>
		''' When True, TransferRawPacket first sends STX alone and waits for its echo, then sends
		''' the rest of the frame. ReadRawDataPacket is then told that the reply no longer starts
		''' with STX.
		''' </summary>
		Private bUseSTXEcho As Boolean = True
		Private Property UseSTXEcho() As Boolean
			Get
				Return bUseSTXEcho
			End Get
			Set(ByVal Value As Boolean)
				bUseSTXEcho = Value
			End Set
		End Property
		
#End Region
		
#Region "Bootloader Commands"
		
		''' <summary>
		''' While this is False, GetBootloaderInfo rejects PIC16 parts as unsupported after parsing
		''' their info frame.
		''' </summary>
		Private Const C_PIC16_SUPPORT_ENABLED As Boolean = False
		
		''' <summary>
		''' Framing bytes; they must match EControlCharaters so that EscapeControlCharacters escapes
		''' exactly the bytes the frame reader treats as special.
		''' </summary>
		Private CTRL_STX_START_OF_TEXT As Byte = CByte(&HF)
		Private CTRL_ETX_END_OF_TEXT As Byte = CByte(&H4)
		Private CTRL_DLE_DATA_LINK_ESCAPE As Byte = CByte(&H5)
		
		''' <summary>
		''' Wire byte for both the PIC16 and the PIC18 info request.
		''' </summary>
		Private CMD_READ_BOOTLOADER_INFO As Byte = CByte(&H0)
		
		''' <summary>
		''' Expected info payload sizes: the 12-byte form adds a device ID at offsets 10 and 11.
		''' GetBootloaderInfo requests 10 bytes.
		''' </summary>
		Private CMD_READ_BOOTLOADER_INFO_PIC16_RESPONSE_LENGTH As Integer = 12
		Private CMD_READ_BOOTLOADER_INFO_PIC18_RESPONSE_LENGTH As Integer = 10
		
		''' <summary>
		''' Each *_LENGTH counts the command byte plus the fixed payload, so callers size the
		''' payload as LENGTH - 1. For a flash read that is 6 bytes: 3 address bytes, a zero byte
		''' and a 16-bit count.
		''' </summary>
		Private CMD_READ_FLASH_MEMORY As Byte = CByte(&H1)
		Private CMD_READ_FLASH_MEMORY_LENGTH As Integer = 7
		
		Private CMD_READ_FLASH_MEMORY_CRC As Byte = CByte(&H2)
		Private CMD_READ_FLASH_MEMORY_CRC_LENGTH As Integer = 7
		
		''' <summary>
		''' Payload of 5 bytes: 3 address bytes, a zero byte and a one-byte block count.
		''' </summary>
		Private CMD_ERASE_FLASH_MEMORY As Byte = CByte(&H3)
		Private CMD_ERASE_FLASH_MEMORY_LENGTH As Integer = 6
		
		''' <summary>
		''' Fixed part of 5 bytes (address, zero byte, block count) that comes before the flash
		''' data.
		''' </summary>
		Private CMD_WRITE_FLASH_MEMORY As Byte = CByte(&H4)
		Private CMD_WRITE_FLASH_MEMORY_LENGTH_WITHOUT_DATA As Integer = 6
		
		Private CMD_READ_EEPROM As Byte = CByte(&H5)
		Private CMD_READ_EEPROM_LENGTH As Integer = 7
		
		''' <summary>
		''' Fixed part of 6 bytes (address, zero byte, 16-bit byte count) that comes before the
		''' EEPROM data; EraseEEPROM reuses it.
		''' </summary>
		Private CMD_WRITE_EEPROM As Byte = CByte(&H6)
		Private CMD_WRITE_EEPROM_LENGTH_WITHOUT_DATA As Integer = 7
		
		''' <summary>
		''' Fixed part of 5 bytes (address, zero byte, one-byte count) that comes before the fuse
		''' data.
		''' </summary>
		Private CMD_WRITE_CONFIG_FUSES As Byte = CByte(&H7)
		Private CMD_WRITE_CONFIG_FUSES_LENGTH_WITHOUT_DATA As Integer = 6
		
		''' <summary>
		''' Command byte only, with no payload.
		''' </summary>
		Private CMD_RUN_APPLICATION_FIRMWARE As Byte = CByte(&H8)
		Private CMD_RUN_APPLICATION_FIRMWARE_LENGTH As Integer = 1
		
#End Region
		
#End Region
		
		' ###################################################################
		
#Region "Methods"
		
		''' <summary>
		''' Initializes a new PIC bootloader communication instance.
		''' </summary>
		''' <param name="oSerialInterfaceInstance"></param>
		''' <remarks>Before calling this constructor, the language extension IPortWrapper must be called at the beginning of the project, see
		''' <see cref="SerialPortWrapper.RegisterLanguageExtensions"></see></remarks>
		Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
			' Serial is assigned before the tables are built. The tables are created per instance,
			' so every new instance parses them again.
			MyBase.New()
			Serial = oSerialInterfaceInstance
			
			' Throws if the built-in list holds the same device twice within one family.
			InitDeviceDatabaseData()
		End Sub
		
		''' <summary>
		''' The delegates feed DoInvokeInfoUpdate and DoInvokePercentageUpdate, which the read,
		''' write and erase routines call to report progress.
		''' </summary>
		Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal dInfoUpdate As Action(Of String), ByVal dPercentageUpdate As Action(Of Integer))
			Me.New(oSerialInterfaceInstance)
			InfoUpdateDelegate = dInfoUpdate
			PercentageUpdate = dPercentageUpdate
		End Sub
		
		
		
		
		''' <summary>
		''' Both dictionaries are replaced first, so a second call rebuilds the tables from scratch
		''' instead of colliding with old entries.
		''' </summary>
		Private Sub InitDeviceDatabaseData()
			dicDeviceDatabaseDevices = New Dictionary(Of Integer, Dictionary(Of Integer, StructDeviceDatabase))
			dicDeviceDatabaseConfigBits = New Dictionary(Of Integer, Dictionary(Of Integer, List(Of StructConfigWords)))
			
			' Initialize device data structure
			Dim listDeviceDatabase As New List(Of StructDeviceDatabase)
			' Each string goes through the 19-field string constructor, which throws on a
			' malformed entry.
			listDeviceDatabase.Add(New StructDeviceDatabase("672,4,PIC18F46K22,2,64,64,0,65536,15728640,15729664,2097152,2097160,3145728,3145742,4194302,4194304,65504,0,3896"))
			listDeviceDatabase.Add(New StructDeviceDatabase("680,4,PIC18F45K22,2,64,64,0,32768,15728640,15728896,2097152,2097160,3145728,3145742,4194302,4194304,65504,0,1536"))
			listDeviceDatabase.Add(New StructDeviceDatabase("688,4,PIC18F44K22,2,64,64,0,16384,15728640,15728896,2097152,2097160,3145728,3145742,4194302,4194304,65504,0,768"))
			
			' Entries are grouped by family, then keyed by device ID; a second entry for the same
			' family and device throws instead of overwriting the first.
			For Each oEntry As StructDeviceDatabase In listDeviceDatabase
				' Database for device information
				Dim dicDeviceDatabaseDataFamilyID As Dictionary(Of Integer, StructDeviceDatabase)
				If Not dicDeviceDatabaseDevices.ContainsKey(CInt(oEntry.FamilyID)) Then
					dicDeviceDatabaseDataFamilyID = New Dictionary(Of Integer, StructDeviceDatabase)
					dicDeviceDatabaseDevices.Add(CInt(oEntry.FamilyID), dicDeviceDatabaseDataFamilyID)
				Else
					dicDeviceDatabaseDataFamilyID = dicDeviceDatabaseDevices(CInt(oEntry.FamilyID))
				End If
				If Not dicDeviceDatabaseDataFamilyID.ContainsKey(oEntry.DeviceID) Then
					dicDeviceDatabaseDataFamilyID.Add(oEntry.DeviceID, oEntry)
				Else
					Throw New Exception("Device entry already available in DeviceDataBase: " & oEntry.ToString())
				End If
			Next oEntry
			
			' Initial config words database
			Dim listConfigWordsDB As New List(Of StructConfigWords)
			' Six-field strings. Several entries share one device ID and family, and they end up
			' in one list in the order listed.
			listConfigWordsDB.Add(New StructConfigWords("672,4,CONFIG1H,3145729,37,255"))
			listConfigWordsDB.Add(New StructConfigWords("672,4,CONFIG2L,3145730,31,31"))
			listConfigWordsDB.Add(New StructConfigWords("672,4,CONFIG2H,3145731,63,63"))
			listConfigWordsDB.Add(New StructConfigWords("672,4,CONFIG3H,3145733,191,191"))
			listConfigWordsDB.Add(New StructConfigWords("672,4,CONFIG4L,3145734,133,197"))
			listConfigWordsDB.Add(New StructConfigWords("672,4,CONFIG5L,3145736,15,15"))
			listConfigWordsDB.Add(New StructConfigWords("672,4,CONFIG5H,3145737,192,192"))
			listConfigWordsDB.Add(New StructConfigWords("672,4,CONFIG6L,3145738,15,15"))
			listConfigWordsDB.Add(New StructConfigWords("672,4,CONFIG6H,3145739,224,224"))
			listConfigWordsDB.Add(New StructConfigWords("672,4,CONFIG7L,3145740,15,15"))
			listConfigWordsDB.Add(New StructConfigWords("672,4,CONFIG7H,3145741,64,64"))
			
			listConfigWordsDB.Add(New StructConfigWords("680,4,CONFIG1H,3145729,37,255"))
			listConfigWordsDB.Add(New StructConfigWords("680,4,CONFIG2L,3145730,31,31"))
			listConfigWordsDB.Add(New StructConfigWords("680,4,CONFIG2H,3145731,63,63"))
			listConfigWordsDB.Add(New StructConfigWords("680,4,CONFIG3H,3145733,191,191"))
			listConfigWordsDB.Add(New StructConfigWords("680,4,CONFIG4L,3145734,133,197"))
			listConfigWordsDB.Add(New StructConfigWords("680,4,CONFIG5L,3145736,15,15"))
			listConfigWordsDB.Add(New StructConfigWords("680,4,CONFIG5H,3145737,192,192"))
			listConfigWordsDB.Add(New StructConfigWords("680,4,CONFIG6L,3145738,15,15"))
			listConfigWordsDB.Add(New StructConfigWords("680,4,CONFIG6H,3145739,224,224"))
			listConfigWordsDB.Add(New StructConfigWords("680,4,CONFIG7L,3145740,15,15"))
			listConfigWordsDB.Add(New StructConfigWords("680,4,CONFIG7H,3145741,64,64"))
			
			listConfigWordsDB.Add(New StructConfigWords("688,4,CONFIG1H,3145729,37,255"))
			listConfigWordsDB.Add(New StructConfigWords("688,4,CONFIG2L,3145730,31,31"))
			listConfigWordsDB.Add(New StructConfigWords("688,4,CONFIG2H,3145731,63,63"))
			listConfigWordsDB.Add(New StructConfigWords("688,4,CONFIG3H,3145733,191,191"))
			listConfigWordsDB.Add(New StructConfigWords("688,4,CONFIG4L,3145734,133,197"))
			listConfigWordsDB.Add(New StructConfigWords("688,4,CONFIG5L,3145736,3,3"))
			listConfigWordsDB.Add(New StructConfigWords("688,4,CONFIG5H,3145737,192,192"))
			listConfigWordsDB.Add(New StructConfigWords("688,4,CONFIG6L,3145738,3,3"))
			listConfigWordsDB.Add(New StructConfigWords("688,4,CONFIG6H,3145739,224,224"))
			listConfigWordsDB.Add(New StructConfigWords("688,4,CONFIG7L,3145740,3,3"))
			listConfigWordsDB.Add(New StructConfigWords("688,4,CONFIG7H,3145741,64,64"))
			
			For Each oConfigWordsEntry As StructConfigWords In listConfigWordsDB
				Dim dicDeviceDatabaseDataFamilyID As Dictionary(Of Integer, List(Of StructConfigWords))
				If Not dicDeviceDatabaseConfigBits.ContainsKey(CInt(oConfigWordsEntry.FamilyID)) Then
					dicDeviceDatabaseDataFamilyID = New Dictionary(Of Integer, List(Of StructConfigWords))
					dicDeviceDatabaseConfigBits.Add(CInt(oConfigWordsEntry.FamilyID), dicDeviceDatabaseDataFamilyID)
				Else
					dicDeviceDatabaseDataFamilyID = dicDeviceDatabaseConfigBits(CInt(oConfigWordsEntry.FamilyID))
				End If
				Dim listDataConfigWordsEntries As List(Of StructConfigWords)
				' Config words for the same device are appended to one list, so callers see them
				' in the order of the listing above.
				If Not dicDeviceDatabaseDataFamilyID.ContainsKey(oConfigWordsEntry.DeviceID) Then
					listDataConfigWordsEntries = New List(Of StructConfigWords)
					dicDeviceDatabaseDataFamilyID.Add(oConfigWordsEntry.DeviceID, listDataConfigWordsEntries)
				Else
					listDataConfigWordsEntries = dicDeviceDatabaseDataFamilyID(oConfigWordsEntry.DeviceID)
				End If
				listDataConfigWordsEntries.Add(oConfigWordsEntry)
			Next oConfigWordsEntry
		End Sub
		
		''' <summary>
		''' GetBootloaderInfo calls this before every info request. Both buffers are discarded first
		''' so that bytes received under the old settings are not read as a reply. Any exception
		''' becomes eeCOMERR_UNKNOWN.
		''' </summary>
		Protected Overrides Function InitSerialInterface() As SCommunicationError
			Try
				With Me.Serial
					.DiscardOutBuffer()
					.DiscardInBuffer()
					' Line settings follow: DTR off, 115200 baud, 8 data bits, no parity, one stop
					' bit.
					.DtrEnable = False
					' was 9600
					.BaudRate = 115200
					.Parity = SerialPortWrapper.EParity.None
					.DataBits = 8
					.StopBits = SerialPortWrapper.EStopBits.One
					' The base-class timeouts are applied here; TransferData later changes the
					' read timeout per command through SetTimeout and RestoreTimeout.
					.ReadTimeout = Me.iTimeoutRead
					.WriteTimeout = Me.iTimeoutWrite
				End With
			Catch e As Exception
				ShowVerboseDebugMessage(e, "InitSerialInterface()", -1)
				Return New SCommunicationError(ECommunicationError.eeCOMERR_UNKNOWN, e)
			End Try
			Return New SCommunicationError(ECommunicationError.eeNO_ERROR)
		End Function
		
		''' <summary>
		''' Returns <see cref="Communication.EnumBootloaderClass.PIC"/>
		''' </summary>
		Public Overrides Function GetDeviceType() As Communication.EnumBootloaderClass
			Return Communication.EnumBootloaderClass.PIC
		End Function
		
		
		''' <summary>
		''' Transfer a frame to/from bootloader 
		''' 1.) Send Packet
		''' 2.) Read echoed STX
		''' 3.) Read answer packet
		''' </summary>
		''' <param name="aPacketToSend"></param>
		''' <param name="iBytesToSend">The bytes to send including STX ... ETX</param>
		''' <param name="aPacketToReceive">Byte array including escaping characters</param>
		''' <param name="iBytesToReceive">Count of bytes to receive </param>
		''' <param name="bReceivePacketIncludesCRC"></param>
		Friend Function TransferRawPacket(ByVal aPacketToSend() As Byte, ByVal iBytesToSend As Integer, ByRef aPacketToReceive() As Byte, ByVal iBytesToReceive As Integer, Optional ByVal bReceivePacketIncludesCRC As Boolean = True) As SCommunicationError
			' Holds the count from the latest attempt only: 1 after a received STX echo, and the
			' frame length after a framed read.
			Dim iBytesRead As Integer = 0
			Dim bUsedSTXEcho As Boolean = False
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			
			Dim bTransferTryout As Boolean = False
			
			Try
				' The loop runs TransferRetriesRawPacket + 1 attempts with no early exit, so every
				' attempt resends the packet and only the outcome of the last attempt is reported.
				' With a retry count of 0 there is exactly one attempt.
				Dim iTransferRetries As Integer = TransferRetriesRawPacket
				For iTransferCount As Integer = 0 To iTransferRetries
					' Without DiscardOutBuffer, test runs and software updates were unstable.
					Serial.DiscardInBuffer()
					Serial.DiscardOutBuffer()
					
					' Without the echo, the whole frame is written in one go, including its
					' leading STX.
					If Not Me.UseSTXEcho Then
						Serial.Write(aPacketToSend, 0, iBytesToSend)
						' Write method will wait for all bytes to be sent
					Else
						' A failed echo ends the transfer at once, with no further attempt.
						oCommError = SendReadSTXEcho()
						iBytesRead = oCommError.AffectedDataBytesOrElements
						If oCommError.IsError Then
							Return oCommError
						End If
						
						' Index 1 skips the STX that SendReadSTXEcho has already sent.
						Serial.Write(aPacketToSend, 1, aPacketToSend.Length - 1)
						' Write method will wait for all bytes to be sent
						bUsedSTXEcho = True
					End If
					
					
					' When a reply is expected, a framed read follows. Not bUsedSTXEcho tells the
					' reader whether the reply still begins with STX, because in echo mode that
					' STX has already been consumed.
					If iBytesToReceive > 0 Then
						' Runs until receive-timeout is reached (read timeout)
						oCommError = ReadEscapedRawDataPacket(aPacketToReceive, Not bUsedSTXEcho, bReceivePacketIncludesCRC)
						iBytesRead = oCommError.AffectedDataBytesOrElements
					Else
						' When no reply is expected, whatever is buffered at this moment is taken
						' without waiting and becomes the receive array.
						Dim iBytesToRead As Integer = Serial.BytesToRead
						If iBytesToRead > 0 Then
							Dim btarReceiveTemp(iBytesToRead - 1) As Byte
							Serial.Read(btarReceiveTemp, 0, iBytesToRead)
							iBytesRead = iBytesToRead
							If iBytesToRead >= iBytesToReceive Then
								aPacketToReceive = btarReceiveTemp
							Else
								Array.Copy(btarReceiveTemp, aPacketToReceive, iBytesToRead)
							End If
						End If
					End If
					
					' An error-free attempt that got nothing sets bTransferTryout, and a later one
					' that got bytes clears it, so the flag reflects the latest error-free
					' attempt. Example: RunApplication in echo mode gets iBytesRead 1 from the
					' echo and succeeds; without the echo and with nothing buffered, it ends as a
					' read timeout.
					If Not oCommError.IsError AndAlso iBytesRead <= 0 Then
						bTransferTryout = True
					End If
					
					If Not oCommError.IsError AndAlso bTransferTryout AndAlso iBytesRead > 0 Then
						bTransferTryout = False
					End If
				Next
				
				' An error from the last attempt takes priority over the empty-read timeout; on
				' success, the byte count of the last attempt is returned.
				If oCommError.IsError Then
					Return oCommError
				ElseIf bTransferTryout Then
					Return New SCommunicationError(ECommunicationError.eeBL_ERROR_READ_PACKET_TIMEOUT)
				Else
					Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesRead)
				End If
				
			Catch e As Exception
				ShowVerboseDebugMessage(e, "TransferRawPacket()", -1)
				Return New SCommunicationError(ECommunicationError.eeCOMERR_UNKNOWN, e)
			End Try
		End Function
		
		''' <summary>
		''' Sends and reads STX or returns an error.
		''' </summary>
		Private Function SendReadSTXEcho() As SCommunicationError
			Dim iBytesRead As Integer = 0
			Dim iExpectedBytesToBeRead As Integer = 1
			Dim btarBytesToReceive(iExpectedBytesToBeRead - 1) As Byte
			' WAIT_THREAD_SLEEP_TIME (10) doubles as the attempt limit: iSyncTryout runs from 0 to
			' 10, so STX is sent up to 11 times.
			Dim iReceiveTryoutsForSync As Integer = WAIT_THREAD_SLEEP_TIME
			Dim bReceiveTransferTimeout As Boolean = False
			Dim iCommandTimeout As Integer
			Dim iSyncBytesReceived As Integer = 0
			
			' The caller's read timeout is saved and put back in Finally, so the short
			' SYNC_WAIT_TIME applies only to the echo wait, even if an exception is thrown.
			iCommandTimeout = Me.ReadTimeout
			Dim iTransferRetries As Integer = TransferRetriesRawPacket
			
			Try
				Me.ReadTimeout = SYNC_WAIT_TIME
				For iSyncTryout As Integer = 0 To iReceiveTryoutsForSync
					ReDim btarBytesToReceive(iExpectedBytesToBeRead - 1)
					' Both buffers are cleared before every STX, so a late echo or junk from an
					' earlier attempt is not taken as this attempt's echo.
					Serial.DiscardInBuffer()
					Serial.DiscardOutBuffer()
					' No need to delay after write action, read function will return until no
					' data is available - or timeout exceeds.
					ShowVerboseDebugMessage("SendReadSTXEcho(): Send STX", 1)
					Serial.Write(New Byte() {CTRL_STX_START_OF_TEXT}, 0, 1)
					' A non-negative result from WaitForBytesReceived means a byte arrived within
					' the read timeout.
					If WaitForBytesReceived(1) >= 0 Then
						iBytesRead = Serial.Read(btarBytesToReceive, 0, iExpectedBytesToBeRead)
						If iBytesRead = iExpectedBytesToBeRead Then
							' A matching echo clears any timeout flagged by earlier attempts, so
							' one good echo after timeouts still counts as success.
							If btarBytesToReceive(0) = CTRL_STX_START_OF_TEXT Then
								' Cleanup of previous errors
								bReceiveTransferTimeout = False
								ShowVerboseDebugMessage("SendReadSTXEcho(): Received STX", 1)
								Exit For
							Else
								' Junk bytes are counted across attempts. A message is logged for
								' each while the count is below 10, one suppression notice appears
								' at 10, and a count above 25 fails with
								' eeBL_ERROR_NO_EXPECTED_ECHO.
								iSyncBytesReceived += 1
								If iSyncBytesReceived < WAIT_THREAD_SLEEP_TIME Then
									ShowVerboseDebugMessage("SendReadSTXEcho(): Expected STX, received junk", 0)
								ElseIf iSyncBytesReceived = WAIT_THREAD_SLEEP_TIME Then
									ShowVerboseDebugMessage("SendReadSTXEcho(): Expected STX, received junk: (further messages suppressed)", 0)
								ElseIf iSyncBytesReceived > WAIT_THREAD_SLEEP_TIME + 15 Then
									Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO)
								End If
								' Junk on the final attempt fails with eeBL_ERROR_NO_EXPECTED_ECHO
								' instead of falling out of the loop as a success.
								If iSyncTryout = iReceiveTryoutsForSync Then
									Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO)
								End If
							End If
						Else
							' A short read is only logged; the next attempt sends STX again.
							ShowVerboseDebugMessage("SendReadSTXEcho(): iBytesReceived <> iBytesToReceive: ToRecieve: " & (iExpectedBytesToBeRead + 1) & " / Received: " & (iBytesRead + 1), 0)
						End If
					Else
						' Timeout while receiving STX
						ShowVerboseDebugMessage("SendReadSTXEcho(): Timeout receiving STX", 0)
						' The flag becomes True only once the attempt index reaches
						' TransferRetriesRawPacket; with a retry count of 0, any timeout sets it.
						' Only a later matching echo clears it.
						bReceiveTransferTimeout = iSyncTryout >= TransferRetriesRawPacket
					End If
				Next iSyncTryout
				
			Catch e As Exception
				ShowVerboseDebugMessage(e, "SendReadSTXEcho()", -1)
				Return New SCommunicationError(ECommunicationError.eeCOMERR_UNKNOWN, e)
			Finally
				Me.ReadTimeout = iCommandTimeout
			End Try
			' On success the count is the single echoed byte, which TransferRawPacket treats as
			' proof that the device answered.
			If bReceiveTransferTimeout = True Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_READ_PACKET_TIMEOUT)
			Else
				Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesRead)
			End If
		End Function
		
		''' <summary>
		''' Validates a frame collected by ReadRawDataPacket, whose bytes are already unescaped. The
		''' frame must start with STX and end with ETX. When a CRC is expected, the two bytes before
		''' ETX must equal the CRC16 over the bytes between STX and those two. Example: in a 6-byte
		''' frame STX, C, D, CRC, CRC, ETX, the CRC is read at index 3 and computed over indexes 1
		''' and 2. On success the caller's buffer receives the whole frame, STX and ETX included.
		''' </summary>
		Private Function ReadEscapedRawDataPacket(ByRef aPacketToReceiveBuf() As Byte, Optional ByVal bDataLeftStartsWithSTX As Boolean = True, Optional ByVal bReceivePacketIncludesCRC As Boolean = True) As SCommunicationError
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			Dim aReceivedPacket() As Byte = New Byte() {}
			Dim iBytesRead As Integer
			Dim bCRCErrorReceiving As Boolean = False
			oCommError = ReadRawDataPacket(aReceivedPacket, bDataLeftStartsWithSTX)
			iBytesRead = oCommError.AffectedDataBytesOrElements
			If oCommError.IsError Then
				Return oCommError
			ElseIf iBytesRead <> aReceivedPacket.Length Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_READ_PACKET_INVALID_DATA)
			ElseIf aReceivedPacket.Length < 1 OrElse aReceivedPacket(0) <> CTRL_STX_START_OF_TEXT Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO)
			ElseIf aReceivedPacket.Length < 1 OrElse aReceivedPacket(aReceivedPacket.Length - 1) <> CTRL_ETX_END_OF_TEXT Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO)
			End If
			
			If bReceivePacketIncludesCRC = True Then
				
				' Fewer than 4 bytes cannot hold STX, two CRC bytes and ETX, so such a frame
				' counts as a checksum error.
				If aReceivedPacket.Length < 4 Then
					' No regular CRC possible for packet
					bCRCErrorReceiving = True
				Else
					Dim iReceivedCrc As Integer = UnknownBootloader.ConvertByteArray2Int(aReceivedPacket, aReceivedPacket.Length - 3, 2, False, False)
					Dim iCCITT1021CrcCalculated As Integer = UnknownBootloader.CalculateCRC16CCITT1021_PIC(aReceivedPacket, 1, aReceivedPacket.Length - 4, 0)
					If iReceivedCrc <> iCCITT1021CrcCalculated Then
						bCRCErrorReceiving = True
						ShowVerboseDebugMessage("ReadEscapedRawDataPacket(): RECEIVE Packet " & BitConverter.ToString(aReceivedPacket, 0), 0)
					Else
						bCRCErrorReceiving = False
					End If
				End If
				If bCRCErrorReceiving = True Then
					Return New SCommunicationError(ECommunicationError.eeBL_ERROR_READ_PACKET_CHECKSUM)
				End If
			End If
			
			' The returned count is the full frame length, which TransferData compares with its
			' expected packet length.
			aPacketToReceiveBuf = aReceivedPacket
			Return New SCommunicationError(ECommunicationError.eeNO_ERROR, aPacketToReceiveBuf.Length)
		End Function
		
		''' <summary>
		''' Reads bytes from serial interface until buffer is filled with data 4096 bytes readable by app.
		''' Does not read bytes after the packet if ETX is reached except a partial packet is read. In this
		''' case only the available length of bytes will be read.
		''' For testing, if bytes are at the input buffer.
		''' </summary>
		''' <param name="aPacketToReceiveBuf"></param>
		''' <param name="bDataLeftStartsWithSTX">If data is left on the buffer, it must start with STX if true, else any byte is 
		''' accepted</param>
		''' <returns>If a byte array smaller than the packet size was passed to this method, 0 bytes are accepted for reading.</returns>
		''' <remarks></remarks>
		Private Function ReadRawDataPacket(ByRef aPacketToReceiveBuf() As Byte, Optional ByVal bDataLeftStartsWithSTX As Boolean = True) As SCommunicationError
			' Collects the unescaped frame: the STX (if read here), the data bytes and the closing
			' ETX. DLE bytes that act as escapes are not stored.
			Dim aReceivedBytes As New List(Of Byte)
			Dim iBytesReceived As Integer = 0
			Dim iBytesToRead As Integer = 0
			Dim bReadTimeout As Boolean = False
			Dim iNumJunkBytes As Integer = 0
			' Number of bytes to request next: 1 while hunting for STX, then the count already
			' buffered, and 0 once ETX has been stored, which ends the loop.
			Dim iReadPacketLen As Integer = 1
			
			Try
				Dim iTransferCount As Integer = 0 ' retry counter
				' Carries a DLE that ended one chunk into the next chunk, so that the first byte
				' of the next chunk is taken as data.
				Dim bDLEFound As Boolean = False ' last byte was DLE
				While (iReadPacketLen > 0) And (bReadTimeout = False)
					ReDim aPacketToReceiveBuf(iReadPacketLen - 1)
					' Large requests first wait BOOTLOADER_READ_LARGE_RAW_PACKET_TIMEOUT (150 ms)
					' so that most of the chunk has arrived.
					If iReadPacketLen >= &H40 Then
						System.Threading.Thread.Sleep(BOOTLOADER_READ_LARGE_RAW_PACKET_TIMEOUT)
					End If
					If WaitForBytesReceived(iReadPacketLen) >= 0 Then
						' When the echo has already consumed the STX, there is no STX hunt, and
						' each read takes everything buffered instead of one byte.
						If bDataLeftStartsWithSTX = False Then
							iBytesToRead = Serial.BytesToRead
							If iBytesToRead > 0 Then
								ReDim aPacketToReceiveBuf(iBytesToRead - 1)
								iReadPacketLen = iBytesToRead
							End If
						End If
						iBytesReceived = Serial.Read(aPacketToReceiveBuf, 0, iReadPacketLen)
						
						Dim sTextToShow As String = ""
						For iByteCount As Integer = 0 To aPacketToReceiveBuf.Length - 1
							sTextToShow = sTextToShow & Format(aPacketToReceiveBuf(iByteCount), "X2") & " "
						Next iByteCount
						ShowVerboseDebugMessage("ReadRawDataPacket(): Received: " & sTextToShow, -1)
						ShowVerboseDebugMessage("ReadRawDataPacket(): ToRecieve: " & iReadPacketLen & " / Received: " & iBytesReceived, 1)
						
						If iBytesReceived = iReadPacketLen Then
							' The STX hunt applies only while an STX is expected, nothing is
							' collected yet and a single byte was read. After STX, the next
							' request is the buffered byte count, or 1 if the buffer is empty.
							If (bDataLeftStartsWithSTX AndAlso aReceivedBytes.Count = 0 And iBytesReceived = 1) Then
								If aPacketToReceiveBuf(0) = CTRL_STX_START_OF_TEXT Then
									aReceivedBytes.AddRange(aPacketToReceiveBuf)
									iReadPacketLen = Serial.BytesToRead
									If iReadPacketLen <> 0 Then
										Continue While
									Else
										iReadPacketLen = 1
									End If
								Else
									' Bytes before STX are skipped one at a time. A message is
									' logged for each while the count is below 10, a suppression
									' notice appears at 10, and more than 100 such bytes fail with
									' eeBL_ERROR_NO_EXPECTED_ECHO.
									iNumJunkBytes += 1
									If iNumJunkBytes < WAIT_THREAD_SLEEP_TIME Then
										ShowVerboseDebugMessage("ReadRawDataPacket(): Expected STX, received junk:", 0)
									ElseIf iNumJunkBytes = WAIT_THREAD_SLEEP_TIME Then
										ShowVerboseDebugMessage("ReadRawDataPacket(): Expected STX, received junk: (further messages suppressed)", 0)
									ElseIf iNumJunkBytes > 100 Then
										Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO)
									End If
									Continue While
								End If
							Else
								' Unescaping rules: an unescaped DLE marks the next byte as data
								' and is dropped, and an unescaped STX aborts because a new frame
								' began without ETX. An unescaped ETX is stored and ends the read,
								' and any other byte is stored. Example: for the chunk 05 04 22
								' 04, the first 04 is data after the DLE, 22 is data and the last
								' 04 is ETX, so 04 22 04 is appended.
								Dim iIndex As Integer = 0
								Dim bEscapedDataCharacterIncoming As Boolean = False
								For Each sReceivedByte As Byte In aPacketToReceiveBuf
									iIndex = iIndex + 1
									' The first byte of a chunk is escaped if the previous chunk
									' ended in DLE; otherwise the carry flag is cleared.
									If iIndex = 1 And bDLEFound Then
										bEscapedDataCharacterIncoming = True
										bDLEFound = False
									Else
										bDLEFound = False
									End If
									' A DLE in the last position of a chunk is remembered for the
									' next chunk, as well as being handled in this one.
									If aPacketToReceiveBuf.Length = iIndex And sReceivedByte = CTRL_DLE_DATA_LINK_ESCAPE Then
										bDLEFound = True
									End If
									' For last byte run into 2. loop (bDLEFound-variable)
									If bEscapedDataCharacterIncoming = False And sReceivedByte = CTRL_DLE_DATA_LINK_ESCAPE Then
										bEscapedDataCharacterIncoming = True
									ElseIf bEscapedDataCharacterIncoming = False And sReceivedByte = CTRL_STX_START_OF_TEXT Then
										' Raw data packet is concatenated; data left at the input buffer must start
										' with a STX
										ShowVerboseDebugMessage("ReadRawDataPacket(): Received STX, expecting data or ETX:", 0)
										Return New SCommunicationError(ECommunicationError.eeBL_ERROR_READ_PACKET_MISSING_ETX_FOUND_STX)
									ElseIf bEscapedDataCharacterIncoming = False And sReceivedByte = CTRL_ETX_END_OF_TEXT Then
										ShowVerboseDebugMessage("ReadRawDataPacket(): Recieved ETX:", 1)
										' A request length of 0 ends the outer While; any bytes
										' after ETX in this chunk are ignored.
										iReadPacketLen = 0
										bEscapedDataCharacterIncoming = False
										aReceivedBytes.Add(sReceivedByte)
										Exit For
									Else
										bEscapedDataCharacterIncoming = False
										aReceivedBytes.Add(sReceivedByte)
										' Near the end of the chunk, the next request is sized to
										' what is buffered, and to at least 1, so the next
										' WaitForBytesReceived waits for more data.
										If iIndex >= aPacketToReceiveBuf.Length - 1 Then
											iReadPacketLen = Serial.BytesToRead
											If iReadPacketLen <= 0 Then
												iReadPacketLen = 1
											End If
										End If
									End If
								Next sReceivedByte
								' Adds 1 when the STX was not read here, to match the STX that
								' Finally inserts.
								ShowVerboseDebugMessage("ReadRawDataPacket(): Received unescaped packet size: " & (aReceivedBytes.Count + CInt(IIf(bDataLeftStartsWithSTX, 0, 1))), 1)
							End If
						Else
							' iBytesReceived <> iReadPacketLen and no read timeout
							' Buffer was still empty, so try again.
						End If
					Else
						' Receive timeout
						ShowVerboseDebugMessage("ReadRawDataPacket(): Receive-timeout of " & Me.iTimeoutRead & "ms exceeded.", 0)
						' Each timeout counts as one try, and the loop ends once the count reaches
						' TransferRetriesRawPacket: a retry count of 0 ends it at the first
						' timeout, a count of 2 at the third.
						bReadTimeout = (iTransferCount >= TransferRetriesRawPacket)
						iTransferCount += 1
					End If
				End While
				
			Catch e As Exception
				ShowVerboseDebugMessage(e, "ReadRawDataPacket()", -1)
				Return New SCommunicationError(ECommunicationError.eeCOMERR_UNKNOWN, e)
			Finally
				' Runs on every exit, including the early Returns and exceptions. A missing STX is
				' inserted at index 0 when one was consumed earlier, so callers always see frames
				' starting with STX, and the ByRef buffer always holds what was collected.
				If bDataLeftStartsWithSTX = False And aReceivedBytes.Count > 0 Then
					aReceivedBytes.Insert(0, CTRL_STX_START_OF_TEXT)
				End If
				aPacketToReceiveBuf = aReceivedBytes.ToArray
			End Try
			
			'' Errors
			
			If bReadTimeout = True Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_READ_PACKET_TIMEOUT)
			End If
			Return New SCommunicationError(ECommunicationError.eeNO_ERROR, aPacketToReceiveBuf.Length)
		End Function
		
		''' <summary>
		''' </summary>
		''' <param name="aPacketToReceiveBuf">Escaped data packet</param>
		Private Function ReadRawDataBytes(ByRef aPacketToReceiveBuf() As Byte, ByVal iBytesToReceive As Integer, ByVal iRetries As Integer, ByVal iTimeout As Integer) As SCommunicationError
			' Reads a fixed number of bytes with no framing or unescaping. The caller's timeout
			' and retry count are applied to the shared properties for this call only and restored
			' in Finally.
			Dim aReceivedBytes() As Byte = New Byte() {}
			Dim bReadTimeout As Boolean = False
			Dim iReadTimeout As Integer
			Dim iTransferRetries As Integer
			
			Try
				Dim iTransferCount As Integer = 0
				iReadTimeout = Me.ReadTimeout
				iTransferRetries = Me.TransferRetriesRawPacket
				Try
					' A negative iTimeout keeps the current read timeout.
					If iTimeout >= 0 Then
						Me.ReadTimeout = iTimeout
					Else
						Me.ReadTimeout = iReadTimeout
					End If
				Catch oSerialPortException As Exception
					Return New SCommunicationError(ECommunicationError.eeCOMERR_UNKNOWN, oSerialPortException)
				End Try
				' TransferRetriesRawPacket is overwritten for the loop below and restored in
				' Finally.
				Me.TransferRetriesRawPacket = iRetries
				
				ReDim aReceivedBytes(iBytesToReceive - 1)
				
				' The loop ends at the first read that returns all requested bytes; a short read
				' is retried without a message.
				For iTransferCount = 0 To Me.TransferRetriesRawPacket
					If WaitForBytesReceived(iBytesToReceive) >= 0 Then
						If Serial.Read(aReceivedBytes, 0, iBytesToReceive) = iBytesToReceive Then
							aPacketToReceiveBuf = aReceivedBytes
							Exit For
						End If
					Else
						' Receive timeout
						ShowVerboseDebugMessage("ReadRawDataBytes(): Receive-timeout of " & Me.iTimeoutRead & "ms exceeded.", 0)
						' A timeout is reported only when it happens on the last attempt.
						bReadTimeout = iTransferCount >= Me.TransferRetriesRawPacket
					End If
				Next iTransferCount
				
			Catch e As Exception
				ShowVerboseDebugMessage(e, "ReadRawDataBytes()", -1)
				Return New SCommunicationError(ECommunicationError.eeCOMERR_UNKNOWN, e)
			Finally
				' The ByRef buffer is set on every exit; after a failure it holds a zero-filled
				' array of the requested size.
				aPacketToReceiveBuf = aReceivedBytes
				Try
					Me.ReadTimeout = iReadTimeout
				Catch
				End Try
				Me.TransferRetriesRawPacket = iTransferRetries
			End Try
			
			'' Errors
			
			If bReadTimeout = True Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_READ_PACKET_TIMEOUT)
			End If
			Return New SCommunicationError(ECommunicationError.eeNO_ERROR, aPacketToReceiveBuf.Length)
		End Function
		
		''' <summary>
		''' Transfers a complete command to the bootloader and reads the expected answer
		''' </summary>
		''' <param name="iDataBytesToReceive">Data bytes to be received starting after the command byte</param>
		Friend Overloads Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByVal aDataToSend() As Byte, ByVal iDataOffsetToSend As Integer, ByVal iDataPageSizeOrDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer) As SCommunicationError
			' Derives the page number from the offset. Example: offset 128 with page size 64 gives
			' page 2, while offset 100 fails with eeBL_ERROR_WRITE_UNALIGNED_DATA. A page size of
			' 0 skips the check and uses page 0.
			Dim iDataPageNumToSend As Integer = 0
			
			If iDataPageSizeOrDataBytesToSend > 0 AndAlso iDataOffsetToSend Mod iDataPageSizeOrDataBytesToSend <> 0 Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_WRITE_UNALIGNED_DATA)
			End If
			
			If iDataPageSizeOrDataBytesToSend > 0 Then
				iDataPageNumToSend = iDataOffsetToSend \ iDataPageSizeOrDataBytesToSend
			End If
			
			Return TransferData(oBootloaderCommand, aDataToSend, iDataOffsetToSend, iDataPageSizeOrDataBytesToSend, iDataPageNumToSend, aDataToReceive, iDataBytesToReceive)
		End Function
		
		''' <param name="btarSendCommandPacket">Send command packet starting with STX of 
		''' len=10 bytes, if bytes are escaped, 1 byte is added (10,11).</param>
		''' <param name="btarPayload">Complete payload (without CRC) to bytes to be send</param>
		Private Function BuildBootloaderCommand(ByVal oBootloaderCommand As enBootloaderCommands, ByVal btarPayload() As Byte, ByRef btarSendCommandPacket() As Byte) As SCommunicationError
			' Frame layout before escaping: STX, command byte, payload, CRC low, CRC high, ETX.
			' iCommadPacketCrcLen and iEndOfTextLen together account for the three trailing bytes.
			Dim iCommandPacketLen As Integer = 0
			Dim bCommandByte As Byte = CByte(&H0)
			Dim iCommandByteLen As Integer = 1
			Dim iCommadPacketCrcLen As Integer = 1
			Dim iStartOfTextLen As Integer = 1
			Dim iEndOfTextLen As Integer = 2
			ReDim btarSendCommandPacket(-1)
			
			Select Case oBootloaderCommand
				Case enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC16, enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC18
					' The info and run commands send no payload; ReDim replaces only the local
					' ByVal reference, so the caller's array is untouched.
					ReDim btarPayload(-1)
					bCommandByte = CMD_READ_BOOTLOADER_INFO
					
				Case enBootloaderCommands.CMD_ERASE_FLASH_MEMORY
					bCommandByte = CMD_ERASE_FLASH_MEMORY
					
				Case enBootloaderCommands.CMD_READ_EEPROM
					bCommandByte = CMD_READ_EEPROM
					
				Case enBootloaderCommands.CMD_READ_FLASH_MEMORY
					bCommandByte = CMD_READ_FLASH_MEMORY
					
				Case enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC
					bCommandByte = CMD_READ_FLASH_MEMORY_CRC
					
				Case enBootloaderCommands.CMD_RUN_APPLICATION_FIRMWARE
					ReDim btarPayload(-1)
					bCommandByte = CMD_RUN_APPLICATION_FIRMWARE
					
				Case enBootloaderCommands.CMD_WRITE_CONFIG_FUSES
					bCommandByte = CMD_WRITE_CONFIG_FUSES
					
				Case enBootloaderCommands.CMD_WRITE_EEPROM
					bCommandByte = CMD_WRITE_EEPROM
					
				Case enBootloaderCommands.CMD_WRITE_FLASH_MEMORY
					bCommandByte = CMD_WRITE_FLASH_MEMORY
					
				Case Else
					Return New SCommunicationError(ECommunicationError.eeBL_ERROR_UNKNOWN_COMMAND)
			End Select
			
			If iCommandPacketLen >= 0 Then
				Try
					' Example: a flash read with its 6-byte payload gives 1 + 1 + 6 + 2 + 1 = 11
					' bytes before escaping.
					iCommandPacketLen = iCommandByteLen + iCommadPacketCrcLen + btarPayload.Length + iEndOfTextLen + iStartOfTextLen
					ReDim btarSendCommandPacket(iCommandPacketLen - 1)
					btarSendCommandPacket(0) = CTRL_STX_START_OF_TEXT
					btarSendCommandPacket(1) = bCommandByte
					Array.Copy(btarPayload, 0, btarSendCommandPacket, 2, btarPayload.Length)
					' The CRC covers the command byte and the payload, from index 1 for length - 4
					' bytes. BitConverter yields the low byte first on little-endian hosts, and
					' only the two lowest bytes of the 32-bit result are stored.
					Dim btarCrc() As Byte = BitConverter.GetBytes(UnknownBootloader.CalculateCRC16CCITT1021_PIC(btarSendCommandPacket, 1, btarSendCommandPacket.Length - 4, 0))
					btarSendCommandPacket(btarSendCommandPacket.Length - 3) = btarCrc(0)
					btarSendCommandPacket(btarSendCommandPacket.Length - 2) = btarCrc(1)
					btarSendCommandPacket(btarSendCommandPacket.Length - 1) = CTRL_ETX_END_OF_TEXT
					
					' Add data-link escape for control characters within payload
					btarSendCommandPacket = EscapeControlCharacters(btarSendCommandPacket)
					
				Catch e As Exception
					btarSendCommandPacket = New Byte() {}
					Return New SCommunicationError(ECommunicationError.eeCOMERR_UNKNOWN, e)
				End Try
			Else
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_SEND_PACKET_INVALID)
			End If
			' The returned count is the length before escaping, not the length of the escaped
			' array.
			Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iCommandPacketLen)
		End Function
		
		''' <summary>
		''' Puts a DLE before every STX, ETX or DLE value except at the first and last positions,
		''' which hold the frame's own STX and ETX; the CRC bytes are escaped like data. Example: 0F
		''' 04 05 33 C1 C2 04 becomes 0F 05 04 05 05 33 C1 C2 04.
		''' </summary>
		Private Function EscapeControlCharacters(ByVal btarSendCommandPacket() As Byte) As Byte()
			Dim listBytes As New List(Of Byte)
			For iByteCount As Integer = 0 To btarSendCommandPacket.Length - 1
				Dim bDataByte As Byte = btarSendCommandPacket(iByteCount)
				' Enum.IsDefined accepts the Byte value because the enum's underlying type is also
				' Byte.
				If System.Enum.IsDefined(GetType(EControlCharaters), bDataByte) AndAlso
					iByteCount <> 0 And iByteCount <> btarSendCommandPacket.Length - 1 Then
					listBytes.Add(CTRL_DLE_DATA_LINK_ESCAPE)
				End If
				listBytes.Add(bDataByte)
				
			Next
			Return listBytes.ToArray()
		End Function
		
		''' <summary>
		''' Transfers a complete command to the bootloader and reads the expected answer
		''' Sends the command data, reads the echo, reads the answer data
		''' </summary>
		''' <param name="oBootloaderCommand"></param>
		''' <param name="aDataToSend"></param>
		''' <param name="iDataOffsetToSend"></param>
		''' <param name="iDataPageSizeOrDataBytesToSend">The page or block size is used to identify if it is necessary to calculate an additional
		''' checksum for the send data: It has to be considered for example flash write commands since the checksum is only
		''' calculated for the block or page sent at once.</param>
		''' <param name="iDataPageNumToSend">If there are more pages or blocks to transfer this number has to be added sequentially.
		''' The number of the sequentially sent pages is used for the checksum of the bootloader command. </param>
		''' <param name="aDataToReceive"></param>
		''' <param name="iDataBytesToReceive">In some cases the answer can be longer than the requested bytes - e.g. 
		''' In any case the receiving method should check the number of bytes (4096 bytes readable at buffer) returned!</param>
		Friend Overloads Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByVal aDataToSend() As Byte, ByVal iDataOffsetToSend As Integer, ByVal iDataPageSizeOrDataBytesToSend As Integer, ByVal iDataPageNumToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer) As SCommunicationError
			' Main path: validate the sizes, build the frame and choose a timeout. It then tries
			' up to iTransferRetriesData + 1 times until a reply of the expected length arrives.
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			
			Dim aSendCommandPacket() As Byte
			Dim iDataBytesRead As Integer
			Dim i As Integer
			Dim btarReceivePacket() As Byte
			Dim bNoExpectedEcho As Boolean = False
			Dim bErrorOccured As Boolean = False
			Dim iPacketLen As Integer
			Dim iTransferTimeout As Integer
			Dim bifUsePaket2ReceiveDataBytes As Boolean = True
			
			' Negative sizes are rejected with eeBL_ERROR_WRITE_UNALIGNED_DATA.
			If iDataPageSizeOrDataBytesToSend < 0 Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_WRITE_UNALIGNED_DATA)
			ElseIf iDataBytesToReceive < 0 Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_WRITE_UNALIGNED_DATA)
			Else
				' Build command packet for the given command and send it to the device
				bifUsePaket2ReceiveDataBytes = Not (oBootloaderCommand = enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC)
				' Expected unescaped reply length: none when 0 bytes are requested, otherwise data
				' + 4 (STX, two CRC bytes, ETX). Flash CRC reads use data + 2, because their frame
				' carries no CRC and is not checked. Example: a 1-byte write echo expects 5 bytes.
				If iDataBytesToReceive <= 0 Then
					iPacketLen = 0
					btarReceivePacket = Nothing
				Else
					If bifUsePaket2ReceiveDataBytes = True Then
						iPacketLen = iDataBytesToReceive + 4
					Else
						iPacketLen = iDataBytesToReceive + 2
					End If
					
					ReDim btarReceivePacket(iPacketLen - 1)
				End If
				aSendCommandPacket = New Byte() {}
				' A command that BuildBootloaderCommand does not know ends here with
				' eeBL_ERROR_UNKNOWN_COMMAND.
				oCommError = BuildBootloaderCommand(oBootloaderCommand, aDataToSend, aSendCommandPacket)
				If oCommError.IsError Then
					Return oCommError
				End If
				
				Select Case oBootloaderCommand
					Case enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC16, enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC18, enBootloaderCommands.CMD_READ_EEPROM, enBootloaderCommands.CMD_WRITE_EEPROM, enBootloaderCommands.CMD_READ_FLASH_MEMORY, enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC, enBootloaderCommands.CMD_WRITE_FLASH_MEMORY, enBootloaderCommands.CMD_ERASE_FLASH_MEMORY, enBootloaderCommands.CMD_WRITE_CONFIG_FUSES, enBootloaderCommands.CMD_RUN_APPLICATION_FIRMWARE
						' OK
					Case Else
						Return New SCommunicationError(ECommunicationError.eeBL_ERROR_UNKNOWN_COMMAND)
				End Select
				
				iTransferTimeout = BOOTLOADER_COMMAND_TIMEOUT_GENERAL
				
				' Calculate maximum timeout
				If iPacketLen > 0 Then
					' The transfer time for twice the reply length plus DISCONNECT_DELAY, with
					' BOOTLOADER_COMMAND_TIMEOUT_GENERAL as the floor. Example at 115200 baud: a
					' 68-byte reply gives 136 × 10 × 1000 / 115200 ≈ 12, so 512 ms.
					iTransferTimeout = CalculateReceiveTimeout(iPacketLen * 2) + DISCONNECT_DELAY
					If iTransferTimeout < BOOTLOADER_COMMAND_TIMEOUT_GENERAL Then
						iTransferTimeout = BOOTLOADER_COMMAND_TIMEOUT_GENERAL
					End If
				End If
				
				Select Case oBootloaderCommand
					Case enBootloaderCommands.CMD_WRITE_EEPROM, enBootloaderCommands.CMD_ERASE_FLASH_MEMORY, enBootloaderCommands.CMD_WRITE_FLASH_MEMORY, enBootloaderCommands.CMD_WRITE_CONFIG_FUSES
						' Commands that program or erase get at least 8 ms per byte of
						' iDataPageSizeOrDataBytesToSend. Example: a 64-byte flash write has a
						' 69-byte payload and a 5-byte reply, so 552 ms beats the 501 ms computed
						' above.
						If iDataPageSizeOrDataBytesToSend * 8 > iTransferTimeout Then
							iTransferTimeout = iDataPageSizeOrDataBytesToSend * 8
						End If
					Case enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC16, enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC18, enBootloaderCommands.CMD_READ_EEPROM, enBootloaderCommands.CMD_READ_FLASH_MEMORY, enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC, enBootloaderCommands.CMD_RUN_APPLICATION_FIRMWARE
						' OK
					Case Else
						Return New SCommunicationError(ECommunicationError.eeBL_ERROR_UNKNOWN_COMMAND)
				End Select
				
				' Send command packet and receive answer
				SetTimeout(iTransferTimeout)
				
				' Let the windows event queue be handled
				Application.DoEvents()
				
				' iTransferRetriesData is base-class state, and each attempt resends the whole
				' frame.
				For i = 0 To iTransferRetriesData
					' Returns no: of bytes to read from packet for
					'            data (0) or command echo (>0)
					'    even if
					'        no data bytes are to be transferred
					'        TransferData butes read do not match requested size on
					'           physical packet size level.
					'        raw data packet does not fit to buffer size
					'            the return value is than the overall packet length
					'            read but not beween iDataOffsetToSend and 
					'            iDataOffsetToSend+iDataPageSizeOrDataBytesToSend
					oCommError = TransferRawPacket(aSendCommandPacket, aSendCommandPacket.Length, btarReceivePacket, iPacketLen, bifUsePaket2ReceiveDataBytes)
					' btarReceivePacket is passed ByRef and replaced by the reader's array, so
					' after the call its length is the frame length actually received.
					iDataBytesRead = oCommError.AffectedDataBytesOrElements
					
					' Let the windows event queue be handled
					Application.DoEvents()
					
					' Attempt messages start with the second attempt.
					If (Me.InfoUpdateDelegate IsNot Nothing) And (i > 0) Then
						Me.DoInvokeInfoUpdate("  Attempt: " & (i + 1))
					End If
					' Commands without a reply succeed on the first error-free attempt.
					If oCommError.IsError = False AndAlso iPacketLen = 0 Then
						iDataBytesRead = iPacketLen
						Exit For
					End If
					If oCommError.IsError = False Then
						' Only a frame of exactly the expected length counts. Its data is copied
						' from index 1 to skip STX, so aDataToReceive must hold at least
						' iDataBytesToReceive bytes. A wrong length is retried, and if every
						' attempt has a wrong length the result is eeCOMERR_RECEIVE_DATA.
						If iDataBytesRead = iPacketLen Then
							bNoExpectedEcho = False
							Array.Copy(btarReceivePacket, 1, aDataToReceive, 0, iDataBytesToReceive)
							iDataBytesRead = iDataBytesToReceive
							Exit For
						Else
							bNoExpectedEcho = True
						End If
					End If
				Next
				' On the normal path, the per-command timeout set before the loop is restored
				' here.
				RestoreTimeout()
				
			End If
			
			'' Errors
			
			' Read timeouts are thrown back as empty- or too less packets
			If oCommError.IsError Then
				' A transport error from the last attempt takes priority over the length check.
				Return oCommError
			ElseIf bNoExpectedEcho Then
				Return New SCommunicationError(ECommunicationError.eeCOMERR_RECEIVE_DATA)
			ElseIf bErrorOccured Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_RECEIVE_DATA, New SCommunicationError.SErrorSpecifier(Of Byte())(aDataToReceive))
			End If
			' On success the count is the number of data bytes copied, or 0 when no reply was
			' expected.
			Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iDataBytesRead)
		End Function
		
		Friend Overloads Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByVal aDataToSend() As Byte, ByVal iDataPageSizeOrDataBytesToSend As Integer, ByRef aDataToReceive() As Byte, ByVal iDataBytesToReceive As Integer) As SCommunicationError
			' The payload is sent whole from offset 0, with its length as page size, which drives
			' the write timeout; the third argument lands in the page-number slot.
			Return TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, iDataPageSizeOrDataBytesToSend, aDataToReceive, iDataBytesToReceive)
		End Function
		
		Friend Overloads Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByRef aDataToSend() As Byte, ByVal iDataPageSizeOrDataBytesToSend As Integer) As SCommunicationError
			' Send-only: offset 0 always passes the alignment check, and no reply is expected.
			Return TransferData(oBootloaderCommand, aDataToSend, 0, iDataPageSizeOrDataBytesToSend, New Byte() {}, 0)
		End Function
		
		Friend Overloads Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByVal iDataBytesToReceive As Integer, ByRef aDataToReceive() As Byte) As SCommunicationError
			' Receive-only: empty payload, page size 0, and iDataBytesToReceive data bytes
			' expected.
			Return TransferData(oBootloaderCommand, New Byte() {}, 0, 0, 0, aDataToReceive, iDataBytesToReceive)
		End Function
		
		Friend Overloads Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands, ByVal aDataToSend() As Byte, ByVal iDataPageSizeToSend As Integer, ByRef aDataToReceive() As Byte) As SCommunicationError
			' The number of bytes expected is the current length of aDataToReceive.
			Return TransferData(oBootloaderCommand, aDataToSend, 0, aDataToSend.Length, iDataPageSizeToSend, aDataToReceive, aDataToReceive.Length)
		End Function
		
		Friend Overloads Function TransferData(ByVal oBootloaderCommand As enBootloaderCommands) As SCommunicationError
			' No payload and no reply; RunApplication uses this form.
			Return TransferData(oBootloaderCommand, New Byte() {}, 0, 0, 0, New Byte() {}, 0)
		End Function
		
		
		
		''' <summary>
		''' Receives and expands the bootloader informations if avaialble
		''' </summary>
		''' <param name="oBootloaderInfo"></param>
		''' <remarks>Output parameter does not need to be initialized</remarks>
		Friend Overrides Function GetBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As SCommunicationError
			' Wraps the PIC-specific result. SpecificBootloaderInfo carries the
			' StructPICBootloaderInfo that the high-level memory routines cast back, so their
			' argument must come from here.
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			Dim oPICBootloaderInfo As New StructPICBootloaderInfo
			oBootloaderInfo = New IBootloader.StructBootloaderInfo(True)
			oCommError = GetBootloaderInfo(oPICBootloaderInfo)
			If oCommError.IsError = False Then
				oBootloaderInfo.BootloaderType = Communication.EnumBootloader.PIC
				' FamilyID is stored boxed as [Enum] in the generic structure.
				oBootloaderInfo.MCUModel = CType(oPICBootloaderInfo.FamilyID, [Enum])
				oBootloaderInfo.SWVersion = oPICBootloaderInfo.BootloaderVersion
				oBootloaderInfo.SpecificBootloaderInfo = oPICBootloaderInfo
			End If
			Return oCommError
		End Function
		
		''' <summary>
		''' Sequence: reset the serial settings, request the 10-byte info frame and parse it, then
		''' read the device ID from flash for PIC18, PIC24 and PIC32 and look the part up in both
		''' tables. Any step that fails returns its error.
		''' </summary>
		Private Overloads Function GetBootloaderInfo(ByRef oBootloaderInfo As StructPICBootloaderInfo) As SCommunicationError
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			Dim btarReceiveBuffer() As Byte = New Byte(0) {}
			
			Dim iBytesRead As Integer
			Me.DoInvokeInfoUpdate("Reading bootloader info...")
			
			' Re-initialize serial interface
			oBootloaderInfo = New StructPICBootloaderInfo
			' The serial settings are reapplied on every call, so a port left at other settings is
			' reset here.
			oCommError = InitSerialInterface()
			If oCommError.IsError = False Then
				
				' Read bootloader info from device
				ReDim btarReceiveBuffer(CMD_READ_BOOTLOADER_INFO_PIC18_RESPONSE_LENGTH - 1)
				'' Using PIC16 firmware for PIC18 devices
				' A PIC18 will return 10 bytes starting with 10,0 instead of
				' PIC16 12 bytes payload with DeviceID at bytes 
				' and DeviceIDMask @ 11,12
				oCommError = TransferData(enBootloaderCommands.CMD_READ_BOOTLOADER_INFO_PIC18, btarReceiveBuffer.Length, btarReceiveBuffer)
				' The count is the number of data bytes TransferData copied, 10 on success.
				iBytesRead = oCommError.AffectedDataBytesOrElements
				If oCommError.IsError Then
					Return oCommError
				End If
				
				Application.DoEvents()
				
				' When no bytes came back, the result stays successful with FamilyID left at
				' MCU_MODEL_UNKNOWN, and the Select below turns that into
				' eeBL_ERROR_UNSUPPORTED_BOOTLOADER_DEVICE.
				If iBytesRead > 0 Then
					If ParsePICBootloaderInformation(btarReceiveBuffer, oBootloaderInfo) = False Then
						oCommError = New SCommunicationError(ECommunicationError.eeBL_ERROR_READ_INFO_INVALID)
					End If
				Else
					oCommError = New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesRead)
				End If
				
				If oCommError.IsError Then
					Return oCommError
				End If
				
				' Calculation must be done with signed integer values (see below), therefore, iDeviceID is defined as integer
				Dim iDeviceID4PIC18_PIC24_PIC32 As Integer
				' Stays -1 because ParsePICBootloaderInformation is called without its optional
				' ByRef argument.
				Dim iDeviceID4PIC16 As Integer = -1
				
				' Check FamilyID and properties of bootloader on this device
				Select Case oBootloaderInfo.FamilyID
					Case enMCU_Model.MCU_MODEL_PIC18, enMCU_Model.MCU_MODEL_PIC24, enMCU_Model.MCU_MODEL_PIC32
						' Read device ID from flash memory
						oCommError = ReadDeviceID4PIC18_PIC24_PIC32(oBootloaderInfo.FamilyID, iDeviceID4PIC18_PIC24_PIC32)
						If oCommError.IsError Then
							Return oCommError
						Else
							' A negative ID is reported as eeBL_ERROR_READ_INFO_INVALID, with the
							' value attached.
							If iDeviceID4PIC18_PIC24_PIC32 >= 0 Then
								oBootloaderInfo.DeviceID = iDeviceID4PIC18_PIC24_PIC32
							Else
								oCommError = New SCommunicationError(ECommunicationError.eeBL_ERROR_READ_INFO_INVALID, New SCommunicationError.SErrorSpecifier(Of Integer)(iDeviceID4PIC18_PIC24_PIC32))
							End If
						End If
						
					Case enMCU_Model.MCU_MODEL_PIC16
						' C_PIC16_SUPPORT_ENABLED is False, so PIC16 parts end as unsupported.
						If C_PIC16_SUPPORT_ENABLED Then
							' Read device ID from data field of first frame
							' This serial number is not used at the moment, but might be used in the future. 
							oBootloaderInfo.DeviceID = iDeviceID4PIC16
						Else
							oCommError = New SCommunicationError(ECommunicationError.eeBL_ERROR_UNSUPPORTED_BOOTLOADER_DEVICE)
						End If
						
					Case Else
						oCommError = New SCommunicationError(ECommunicationError.eeBL_ERROR_UNSUPPORTED_BOOTLOADER_DEVICE)
				End Select
				If oCommError.IsError = False Then
					' The part must be present at both levels of the device table. The config
					' words are optional, and ConfigWords stays Nothing when they are absent.
					If dicDeviceDatabaseDevices.ContainsKey(CInt(oBootloaderInfo.FamilyID)) AndAlso dicDeviceDatabaseDevices(CInt(oBootloaderInfo.FamilyID)).ContainsKey(oBootloaderInfo.DeviceID) Then
						oBootloaderInfo.DeviceDB = dicDeviceDatabaseDevices(CInt(oBootloaderInfo.FamilyID))(oBootloaderInfo.DeviceID)
						
						If dicDeviceDatabaseConfigBits.ContainsKey(CInt(oBootloaderInfo.FamilyID)) AndAlso dicDeviceDatabaseConfigBits(CInt(oBootloaderInfo.FamilyID)).ContainsKey(oBootloaderInfo.DeviceID) Then
							oBootloaderInfo.ConfigWords = dicDeviceDatabaseConfigBits(CInt(oBootloaderInfo.FamilyID))(oBootloaderInfo.DeviceID)
						End If
						
						Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesRead)
						
					Else
						ShowVerboseDebugMessage("GetBootloaderInfo(): " & String.Format("DeviceDB does Not contain necessary information about the connected PIC device: Family :  {0} / DeviceID: {1}", oBootloaderInfo.FamilyID, oBootloaderInfo.DeviceID), 0)
						' An unknown family or device ID is logged with both values and reported
						' as unsupported.
						Return New SCommunicationError(ECommunicationError.eeBL_ERROR_UNSUPPORTED_BOOTLOADER_DEVICE)
					End If
					
				End If
				
			End If
			
			Return oCommError
		End Function
		
		''' <summary>
		''' Reads the device ID from the flash memory of PIC18, PIC24 and PIC32 devices.
		''' </summary>
		''' <returns>Returns the DeviceID as affected elements, or an error.</returns>
		Private Function ReadDeviceID4PIC18_PIC24_PIC32(ByVal oFamilyID As enMCU_Model, ByRef iDeviceID4PIC18_PIC24_PIC32 As Integer) As SCommunicationError
			' Reads the ID with one flash-read command at a fixed per-family address and decodes
			' it per family. iBytesToReadPerWord is the count sent to the device and the buffer
			' size; iReadBytes is the length the reply must have.
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			Dim lngDeviceIDAddress As Int64
			Dim iReadBytes As Integer
			Dim iBytesToReadPerWord As Integer
			Dim btarDeviceIDAddress(0) As Byte
			iDeviceID4PIC18_PIC24_PIC32 = 0
			Me.DoInvokeInfoUpdate("Reading device ID...")
			
			Select Case oFamilyID
				
				Case enMCU_Model.MCU_MODEL_PIC18
					' Read device ID from device
					iBytesToReadPerWord = 2
					iReadBytes = iBytesToReadPerWord
					lngDeviceIDAddress = &H3FFFFE
					
				Case enMCU_Model.MCU_MODEL_PIC24
					' Read device ID from flash memory
					iBytesToReadPerWord = 2
					iReadBytes = iBytesToReadPerWord * 2
					lngDeviceIDAddress = &HFF0000
					
				Case enMCU_Model.MCU_MODEL_PIC32
					' Read device ID from flash memory
					iBytesToReadPerWord = 1
					iReadBytes = iBytesToReadPerWord * 4
					lngDeviceIDAddress = &HBFC00010
					
				Case enMCU_Model.MCU_MODEL_PIC16
					Return New SCommunicationError(ECommunicationError.eeBL_ERROR_UNSUPPORTED_BOOTLOADER_DEVICE)
					
				Case Else
					Return New SCommunicationError(ECommunicationError.eeBL_ERROR_UNSUPPORTED_BOOTLOADER_DEVICE)
			End Select
			
			ReDim btarDeviceIDAddress(iBytesToReadPerWord - 1)
			' The count goes to ReadFlashMemory as the number of bytes to receive, so on success
			' the reply holds iBytesToReadPerWord data bytes.
			oCommError = ReadFlashMemory(lngDeviceIDAddress, iBytesToReadPerWord, btarDeviceIDAddress)
			Dim iBytesReadLen As Integer = oCommError.AffectedDataBytesOrElements
			If oCommError.IsError Then
				Return oCommError
			Else
				If iBytesReadLen > 0 Then
					
					' A reply of any other length sets the ID to -2 and returns
					' eeCOMERR_RECEIVE_DATA.
					If iBytesReadLen = iReadBytes Then
						Select Case oFamilyID
							' PIC18: the two bytes form a 16-bit value with the high byte at index
							' 1, and the low 5 bits are shifted out. Example: bytes 34 12 give
							' &H1234 >> 5 = &H91 (145).
							Case enMCU_Model.MCU_MODEL_PIC18
								' Byte 1 is the high byte, byte 0 the low byte; the lower 5 bits hold the revision
								iDeviceID4PIC18_PIC24_PIC32 = CInt(((CInt(btarDeviceIDAddress(1)) And &HFF) << 8) Or (CInt(btarDeviceIDAddress(0)) And &HFF)) >> 5
								Dim iDeviceIDHighByte As Integer = CInt(btarDeviceIDAddress(0)) And &HE0
								
							' PIC24: bytes 0 and 1 form the ID, low byte first; for example, 34 12
							' gives &H1234.
							Case enMCU_Model.MCU_MODEL_PIC24
								' Byte 0: AAAAAAAA, Byte 1: 000AAAAA, Byte 2: AAAAAAAA, Byte 3: 00000000, unimplemented
								
								iDeviceID4PIC18_PIC24_PIC32 = CInt(btarDeviceIDAddress(0)) Or CInt(btarDeviceIDAddress(1)) << 8
								Dim iDeviceIDThirdByte As Integer = CInt(btarDeviceIDAddress(2))
								Dim iUnimplementedFourthByte As Integer = CInt(btarDeviceIDAddress(3))
								
							' PIC32: the low nibble of byte 2 becomes bits 4 to 7, and the high
							' nibble of byte 1 becomes bits 0 to 3. Example: byte 2 = &H07 and
							' byte 1 = &H5A give &H75.
							Case enMCU_Model.MCU_MODEL_PIC32
								iDeviceID4PIC18_PIC24_PIC32 = CInt(btarDeviceIDAddress(2) And &HF) << 4 Or CInt(btarDeviceIDAddress(1) And &HF0) >> 4
								Dim iDeviceIDHighNibble As Integer = CInt(btarDeviceIDAddress(3)) << 4
								Dim iDeviceIDMasked As Integer = CInt(btarDeviceIDAddress(2)) And &HF
								
							Case enMCU_Model.MCU_MODEL_PIC16
								Return New SCommunicationError(ECommunicationError.eeBL_ERROR_UNSUPPORTED_BOOTLOADER_DEVICE)
								
							Case Else
								Return New SCommunicationError(ECommunicationError.eeBL_ERROR_UNSUPPORTED_BOOTLOADER_DEVICE)
						End Select
					Else
						iDeviceID4PIC18_PIC24_PIC32 = -2
						Return New SCommunicationError(ECommunicationError.eeCOMERR_RECEIVE_DATA)
					End If
				Else
					iDeviceID4PIC18_PIC24_PIC32 = -2
					Return New SCommunicationError(ECommunicationError.eeCOMERR_RECEIVE_DATA)
				End If
			End If
			' The ID is also returned as the affected element count.
			Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iDeviceID4PIC18_PIC24_PIC32)
		End Function
		
		''' <summary>
		''' Parse bootloader information frame for PIC18, PIC24 (16-bit PIC) and PIC32.
		''' </summary>
		''' <remarks>Takes bytes of firmware version 2.0 or higher with 12 bytes protocol and returns also
		''' the PIC16 DeviceID</remarks>
		Private Function ParsePICBootloaderInformation(ByVal aBytesToReceive() As Byte, ByRef oBootloaderInfo As StructPICBootloaderInfo, Optional ByRef iDeviceID4PIC16 As Integer = -1) As Boolean
			' Info frame layout: bytes 0-1 boot block size, 2-3 version, 4 plus the high nibble of
			' 5 command mask, low nibble of 5 family, 6-8 boot start address, 9 must be 0, and
			' 10-11 device ID in the 12-byte form. Any other length, a nonzero byte 9 or an
			' exception gives False.
			Dim bResult As Boolean = False
			oBootloaderInfo = New StructPICBootloaderInfo()
			
			Try
				If ((aBytesToReceive.Length = CMD_READ_BOOTLOADER_INFO_PIC16_RESPONSE_LENGTH) Or (aBytesToReceive.Length = CMD_READ_BOOTLOADER_INFO_PIC18_RESPONSE_LENGTH)) AndAlso (aBytesToReceive(9) = 0) Then
					With oBootloaderInfo
						.BootblockBytes = UnknownBootloader.ConvertByteArray2Int(aBytesToReceive, 0, 2, False, False)
						.BootloaderVersion = New System.Version(CInt(aBytesToReceive(2)), CInt(aBytesToReceive(3)), 0)
						
						' Example: byte 4 = &H03 and byte 5 = &H24 give CommandMask &H203
						' (encryption bit clear, erase bit set) and family 4, PIC18.
						.CommandMask = CUInt(aBytesToReceive(4) Or ((aBytesToReceive(5) And &HF0) << 4))
						
						.FamilyID = CType(aBytesToReceive(5) And &HF, enMCU_Model)
						
						.StartBootAddress = UnknownBootloader.ConvertByteArray2Int(aBytesToReceive, 6, 3, False, False)
						
						If aBytesToReceive.Length = CMD_READ_BOOTLOADER_INFO_PIC16_RESPONSE_LENGTH Then
							' The offset is WAIT_THREAD_SLEEP_TIME, whose value 10 matches the
							' position of the device ID.
							iDeviceID4PIC16 = UnknownBootloader.ConvertByteArray2Int(aBytesToReceive, WAIT_THREAD_SLEEP_TIME, 2, False, False)
							.DeviceID = iDeviceID4PIC16
							bResult = True
						Else
							bResult = True
						End If
					End With
				Else
					' wrong params
					bResult = False
				End If
				
				
			Catch e As Exception
				bResult = False
				
			End Try
			
			Return bResult
			
		End Function
		
		''' <summary>
		''' Reads all of flash into a buffer of EndFlash - StartFlash bytes, one chunk per command.
		''' The chunk size comes from GetMaxReadDataSize and is trimmed at the end of flash. Areas
		''' skipped by oBootloaderArea stay zero, and a zero-length reply stops the read with
		''' eeBL_ERROR_READ_PACKET_TIMEOUT.
		''' </summary>
		Public Function ReadFlashMemory(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByRef btarFlashData() As Byte, Optional ByVal oBootloaderArea As PICBootloader.enFlashMemoryArea = PICBootloader.enFlashMemoryArea.EXCLUDE_BOOTLOADER) As SCommunicationError
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			
			Dim iFlashSize As Integer
			
			Dim iBytesRead As Integer
			Dim iBytesToReceive As Integer
			
			Dim iWordsToReceive As Integer
			Dim lngReadAddress As Int64
			
			Dim iMaxSizeToRead As Integer
			
			iFlashSize = CInt(oPICBootloaderInfo.DeviceDB.EndFlash - oPICBootloaderInfo.DeviceDB.StartFlash)
			ReDim btarFlashData(iFlashSize - 1)
			
			iMaxSizeToRead = GetMaxReadDataSize(oBootloaderInf, iFlashSize)
			
			lngReadAddress = oPICBootloaderInfo.DeviceDB.StartFlash
			
			' The trimming below only ever reduces this value and never resets it, so a trimmed
			' size carries over to any later pass.
			iBytesToReceive = iMaxSizeToRead
			
			Me.DoInvokeInfoUpdate("Reading flash memory...")
			
			' Addresses are device addresses; after each pass, IncrementFlashAddressByBytes
			' converts the bytes read back into an address step.
			While lngReadAddress < oPICBootloaderInfo.DeviceDB.EndFlash
				
				' Save current read address for which memory will be read from the device
				Dim lngAddressToRead As Int64 = lngReadAddress
				
				Select Case oBootloaderArea
					
					' Addresses from StartBootAddress up to, but not including, EndBootAddress are
					' not read and stay zero in the buffer.
					Case PICBootloader.enFlashMemoryArea.EXCLUDE_BOOTLOADER
						' Do NOT overwrite Bootloader
						If (((lngReadAddress >= oPICBootloaderInfo.StartBootAddress) And (lngReadAddress < oPICBootloaderInfo.EndBootAddress))) Then
							' Do not read bootloader flash memory section
							lngReadAddress = oPICBootloaderInfo.EndBootAddress
							Continue While
						End If
						
					' BOOTLOADER_ONLY jumps from below the boot block to its start, and leaves the
					' loop once the address is beyond EndBootAddress.
					Case PICBootloader.enFlashMemoryArea.BOOTLOADER_ONLY
						' Clear application - just leave bootloader
						If lngReadAddress < oPICBootloaderInfo.StartBootAddress Then
							lngReadAddress = oPICBootloaderInfo.StartBootAddress
						ElseIf lngReadAddress > oPICBootloaderInfo.EndBootAddress Then
							Exit While
						End If
						
					Case PICBootloader.enFlashMemoryArea.OVERALL_FLASH_MEMORY
						
				End Select
				
				'' Calculate read address an word to be gathered from the memory
				'' Be sure not to overwrite the bootloader
				Select Case oPICBootloaderInfo.FamilyID
					' PIC24: the remaining range is converted at 3 bytes per 2 addresses, so &H100
					' addresses left give 384 bytes. The count sent is those bytes divided by
					' BytePerWordFlash.
					Case enMCU_Model.MCU_MODEL_PIC24
						If CalculateAddressRangeFlashBytes(oBootloaderInf, lngReadAddress, oPICBootloaderInfo.DeviceDB.EndFlash) <= iBytesToReceive Then
							iBytesToReceive = CalculateAddressRangeFlashBytes(oBootloaderInf, lngReadAddress, oPICBootloaderInfo.DeviceDB.EndFlash)
						End If
						iWordsToReceive = CInt(iBytesToReceive / oPICBootloaderInfo.DeviceDB.BytePerWordFlash)
						
					' PIC32 addresses are byte addresses, so the remaining distance is the byte
					' count directly.
					Case enMCU_Model.MCU_MODEL_PIC32
						If (oPICBootloaderInfo.DeviceDB.EndFlash - lngReadAddress) <= iBytesToReceive Then
							iBytesToReceive = CInt(oPICBootloaderInfo.DeviceDB.EndFlash - lngReadAddress)
						End If
						iWordsToReceive = CInt(iBytesToReceive / oPICBootloaderInfo.DeviceDB.BytePerWordFlash)
						' The address sent is ORed with &H80000000, while lngReadAddress keeps the
						' plain address for placement and stepping.
						lngAddressToRead = lngReadAddress Or CInt(&H80000000)
						
					Case Else
						' PIC16, PIC18,...
						
						' Address calculation: Baseline/Midrange: 2 bytes per address
						If (oPICBootloaderInfo.DeviceDB.EndFlash - lngReadAddress) * oPICBootloaderInfo.BytesPerAddressFlash <= iBytesToReceive Then
							iBytesToReceive = CInt((oPICBootloaderInfo.DeviceDB.EndFlash - lngReadAddress) * oPICBootloaderInfo.BytesPerAddressFlash)
						End If
						iWordsToReceive = CInt(iBytesToReceive / oPICBootloaderInfo.BytesPerAddressFlash)
						
				End Select
				
				'' Read data block (to receive data block and echo
				Dim btarData(iBytesToReceive - 1) As Byte
				' The count is passed where ReadFlashMemory expects the number of bytes to
				' receive.
				oCommError = ReadFlashMemory(lngAddressToRead, iWordsToReceive, btarData)
				iBytesRead = oCommError.AffectedDataBytesOrElements
				If oCommError.IsError Then
					Return oCommError
				ElseIf iBytesRead > 0 Then
					' The data lands at index StartFlash + lngReadAddress of the result buffer.
					Array.Copy(btarData, 0, btarFlashData, CInt(oPICBootloaderInfo.DeviceDB.StartFlash + lngReadAddress), iBytesRead)
				Else
					oCommError = New SCommunicationError(ECommunicationError.eeBL_ERROR_READ_PACKET_TIMEOUT)
					Exit While
				End If
				
				' Example for PIC16: 128 bytes at 2 bytes per address advance the address by 64.
				lngReadAddress = IncrementFlashAddressByBytes(oBootloaderInf, lngReadAddress, iBytesToReceive)
				iBytesRead = 0
			End While
			
			If oCommError.IsError Then
				Return oCommError
			Else
				Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesRead)
			End If
		End Function
		
		''' <summary>
		''' Computes bytes × 10 × 1000 / baud, that is ten bit times per byte in milliseconds.
		''' Example: 136 bytes at 115200 baud give about 12 ms, since CInt rounds.
		''' </summary>
		Private Function CalculateReceiveTimeout(ByVal iBytes As Integer) As Integer
			Dim iBaud As Integer = Serial.BaudRate
			Return CInt(iBytes * WAIT_THREAD_SLEEP_TIME * TIMEOUT_PARAMETER_COMMIT / iBaud)
		End Function
		
		''' <summary>
		''' Chunk size for reads. A per-family ceiling comes first, then the limits from the packet
		''' size and from half the port's read buffer (room for DLE escapes), and the result is
		''' rounded down to even. Example for PIC18 with MaxPacketSize 1008, size 65536 and a
		''' ReadBufferSize of 4096: 65534, then 1000; the 2048 buffer limit does not apply, so the
		''' result is 1000.
		''' </summary>
		Private Function GetMaxReadDataSize(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByVal iSize As Integer) As Integer
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			Dim iMaxSize As Integer
			Select Case oPICBootloaderInfo.FamilyID
				Case enMCU_Model.MCU_MODEL_PIC24
					'' MAX_PAYLOAD_SIZE for PIC24/Bootloader.h
					If iSize > &H2FFF4 Then
						iMaxSize = &H2FFF4
					Else
						iMaxSize = CInt(iSize / 3 * 3)
					End If
				Case enMCU_Model.MCU_MODEL_PIC32
					If iSize > &H3FFF0 Then
						iMaxSize = &H3FFF0
					Else
						iMaxSize = CInt(iSize / 4 * 4)
					End If
				Case Else
					' Other families are capped at &HFFFE, the largest even value that fits the
					' two-byte count field of the read command.
					If iSize > &HFFFE Then
						iMaxSize = &HFFFE
					Else
						iMaxSize = iSize
					End If
			End Select
			
			' A size above the packet limit is set to 4 below that limit, i.e. MaxPacketSize - 8.
			Dim iMaxReceiveSysSize As Integer = oPICBootloaderInfo.MaxPacketSize - 4
			If iMaxSize > iMaxReceiveSysSize Then
				iMaxSize = iMaxReceiveSysSize - 4
			End If
			
			' Get data length of receive fifo buffer and divide it by factor of 2 because of escaping control characters
			Dim iMaxReceiveFifoBufferSize As Integer = CInt(Serial.ReadBufferSize / 2)
			' Half the read buffer, because every byte may arrive with a DLE in front.
			If (iMaxSize > iMaxReceiveFifoBufferSize) Then
				iMaxSize = iMaxReceiveFifoBufferSize
			End If
			
			' Decrease by one if odd
			If iMaxSize Mod 2 = 1 Then
				' An odd size drops by one, e.g. 1001 becomes 1000.
				iMaxSize -= 1
			End If
			
			Return iMaxSize
		End Function
		
		''' <summary>
		''' Reads flash memory from bootloader command separated address
		''' </summary>
		''' <param name="lngAddress"></param>
		''' <param name="iDataBytesToReceive">Minimum data bytes to receive from the device</param>
		''' <param name="btarFlashData"></param>
		Public Function ReadFlashMemory(ByVal lngAddress As Int64, ByVal iDataBytesToReceive As Integer, ByRef btarFlashData() As Byte) As SCommunicationError
			Dim btarPayload(CMD_READ_FLASH_MEMORY_LENGTH - 1 - 1) As Byte
			Me.DoInvokeInfoUpdate("Reading flash memory...")
			
			Dim btarAddress() As Byte = BitConverter.GetBytes(lngAddress)
			btarPayload(0) = btarAddress(0)
			btarPayload(1) = btarAddress(1)
			btarPayload(2) = btarAddress(2)
			btarPayload(3) = CByte(&H0)
			Dim btarDataBytesToReceive() As Byte = BitConverter.GetBytes(iDataBytesToReceive)
			btarPayload(4) = btarDataBytesToReceive(0)
			btarPayload(5) = btarDataBytesToReceive(1)
			
			' btarFlashData must hold at least iDataBytesToReceive bytes for the copy inside
			' TransferData.
			Return TransferData(enBootloaderCommands.CMD_READ_FLASH_MEMORY, btarPayload, CMD_READ_FLASH_MEMORY_LENGTH - 1, btarFlashData, iDataBytesToReceive)
		End Function
		
		''' <summary>
		''' Number of buffer bytes that a device address range occupies. Example: &amp;H100
		''' addresses give 256 bytes for PIC18, 512 for PIC16, 384 for PIC24 and dsPIC, and 256 for
		''' PIC32.
		''' </summary>
		Private Function CalculateAddressRangeFlashBytes(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByVal lngStartAddress As Int64, ByVal lngEndAddress As Int64) As Integer
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			Dim iReadBytes As Integer
			
			Select Case oPICBootloaderInfo.FamilyID
				Case enMCU_Model.MCU_MODEL_PIC16, enMCU_Model.MCU_MODEL_PIC18
					iReadBytes = CInt((lngEndAddress - lngStartAddress) * oPICBootloaderInfo.BytesPerAddressFlash)
				Case enMCU_Model.MCU_MODEL_PIC24, enMCU_Model.MCU_MODEL_dsPIC30, enMCU_Model.MCU_MODEL_dsPIC33
					iReadBytes = CInt((lngEndAddress - lngStartAddress) / 2 * 3)
				Case enMCU_Model.MCU_MODEL_PIC32
					iReadBytes = CInt(lngEndAddress - lngStartAddress)
				Case Else
					iReadBytes = CInt((lngEndAddress - lngStartAddress) * oPICBootloaderInfo.BytesPerAddressFlash)
			End Select
			
			Return iReadBytes
		End Function
		
		Private Function IncrementFlashAddressByBytes(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByVal lngFlashAddress As Int64, ByVal iBytes As Integer) As Int64
			Dim lngIncrementedFlashAddress As Int64 = lngFlashAddress
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			
			Select Case oPICBootloaderInfo.FamilyID
				Case enMCU_Model.MCU_MODEL_PIC24, enMCU_Model.MCU_MODEL_dsPIC30, enMCU_Model.MCU_MODEL_dsPIC33
					' PIC24 and dsPIC advance by bytes / BytePerWordFlash × 2 addresses; for
					' example, 384 bytes at 3 bytes per word give +256.
					lngIncrementedFlashAddress = CLng(lngFlashAddress + iBytes / oPICBootloaderInfo.DeviceDB.BytePerWordFlash * 2)
				Case Else
					' Other families advance by bytes / BytesPerAddressFlash. CLng converts the
					' result and rounds a fraction of exactly .5 to the nearest even integer.
					lngIncrementedFlashAddress = CLng(lngFlashAddress + iBytes / oPICBootloaderInfo.BytesPerAddressFlash)
			End Select
			
			Return lngIncrementedFlashAddress
		End Function
		
		''' <summary>
		''' Step to the next instruction word: 1 address for PIC16, 4 for PIC32 and 2 for every
		''' other family.
		''' </summary>
		Private Function IncrementFlashAddressByInstructionWord(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByVal lngFlashAddress As Int64) As Int64
			Dim lngIncrementedFlashAddress As Int64 = lngFlashAddress
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			
			
			Select Case oPICBootloaderInfo.FamilyID
				Case enMCU_Model.MCU_MODEL_PIC16
					lngIncrementedFlashAddress = lngFlashAddress + CInt(1)
				Case enMCU_Model.MCU_MODEL_PIC32
					lngIncrementedFlashAddress = lngFlashAddress + CInt(4)
				Case enMCU_Model.MCU_MODEL_PIC18, enMCU_Model.MCU_MODEL_PIC24, enMCU_Model.MCU_MODEL_dsPIC30, enMCU_Model.MCU_MODEL_dsPIC33
					lngIncrementedFlashAddress = lngFlashAddress + CInt(2)
				Case Else
					lngIncrementedFlashAddress = lngFlashAddress + CInt(2)
			End Select
			
			Return lngIncrementedFlashAddress
		End Function
		
		''' <summary>
		''' Requests iBlocks 16-bit CRCs starting at lngAddress. The reply carries 2 bytes per
		''' block, so 4 blocks give 8 bytes, and TransferData does not CRC-check that frame.
		''' </summary>
		Public Function ReadFlashCRC(ByVal lngAddress As Int64, ByVal iBlocks As Integer, ByRef btarCRCData() As Byte) As SCommunicationError
			Dim btarPayload(CMD_READ_FLASH_MEMORY_CRC_LENGTH - 1 - 1) As Byte
			Me.DoInvokeInfoUpdate("Reading flash CRCs...")
			
			Dim btarAddress() As Byte = BitConverter.GetBytes(lngAddress)
			btarPayload(0) = btarAddress(0)
			btarPayload(1) = btarAddress(1)
			btarPayload(2) = btarAddress(2)
			btarPayload(3) = CByte(&H0)
			Dim btarDataBytesToReceive() As Byte = BitConverter.GetBytes(iBlocks)
			btarPayload(4) = btarDataBytesToReceive(0)
			btarPayload(5) = btarDataBytesToReceive(1)
			
			Return TransferData(enBootloaderCommands.CMD_READ_FLASH_MEMORY_CRC, btarPayload, CMD_READ_FLASH_MEMORY_CRC_LENGTH - 1, btarCRCData, iBlocks * 2)
		End Function
		
		''' <summary>
		''' Erases flash from the top down in groups of erase blocks. It uses the erase command, or,
		''' for PIC16 parts without one, writes blank words. The loop stops at the first error.
		''' </summary>
		Public Function EraseFlashMemory(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, Optional ByVal bExcludeBootloaderArea As Boolean = True) As SCommunicationError
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			
			Dim iMaxEraseBlocks As Integer
			
			Dim iWordsToEraseMax As Integer
			Dim iBytesErased As Integer
			
			' Up to 4 erase blocks per command when the erase command exists.
			iWordsToEraseMax = 4
			
			Dim iPayloadLen As Integer = 7
			Me.DoInvokeInfoUpdate("Erasing flash memory...")
			
			' Without an erase command, the group size depends on the packet room left after a
			' 7-byte header. Example: MaxPacketSize 90, EraseFlashBlockSize 32 and 2 bytes per
			' address give (90 - 7) / 64 ≈ 1.3, so 1 block.
			If oPICBootloaderInfo.HasEraseFlashCommand = False Then
				iWordsToEraseMax = CInt((oPICBootloaderInfo.MaxPacketSize - iPayloadLen) / (oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize * oPICBootloaderInfo.BytesPerAddressFlash))
			End If
			
			Dim lngEraseAddress As Int64 = oPICBootloaderInfo.DeviceDB.EndFlash
			
			While lngEraseAddress > oPICBootloaderInfo.DeviceDB.StartFlash
				
				' When config words sit in flash, the first pass moves the address down one block,
				' so the top block is never erased. Example: EndFlash &H10000 with 64-byte blocks
				' starts the walk at &HFFC0.
				If oPICBootloaderInfo.DeviceDB.HasConfigAsFlash AndAlso lngEraseAddress > oPICBootloaderInfo.DeviceDB.EndFlash - oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize Then
					lngEraseAddress = lngEraseAddress - oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize
				End If
				' Near the bottom, the group shrinks to what is left. Example: with StartFlash 0,
				' current address &H100, 64-byte blocks and 4 per group, exactly 4 blocks are
				' erased and address 0 is reached.
				If lngEraseAddress - oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize * iWordsToEraseMax <= oPICBootloaderInfo.DeviceDB.StartFlash Then
					iMaxEraseBlocks = CInt((lngEraseAddress - oPICBootloaderInfo.DeviceDB.StartFlash) / (oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize))
				Else
					iMaxEraseBlocks = iWordsToEraseMax
				End If
				' PIC24 keeps one block back when the remainder below the group would be smaller
				' than the larger of &H200 and one erase block.
				If oPICBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC24 Then
					Dim lngMaxEraseAreaForPacket As Int64 = &H200
					If lngMaxEraseAreaForPacket < oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize Then
						lngMaxEraseAreaForPacket = oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize
					End If
					If lngEraseAddress - (oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize * iMaxEraseBlocks) < lngMaxEraseAreaForPacket Then
						iMaxEraseBlocks -= 1
					End If
				End If
				
				If iMaxEraseBlocks > 0 Then
					If oPICBootloaderInfo.HasEraseFlashCommand Then
						' Sends the start address of the highest block in the group, together with
						' the block count.
						oCommError = EraseFlashMemory(lngEraseAddress - oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize, iMaxEraseBlocks)
						iBytesErased = oCommError.AffectedDataBytesOrElements
					Else
						' Example: PIC16 gives &H3FFF, so each word is sent as FF 3F.
						Dim iBlankWordValue As Integer = oPICBootloaderInfo.BlankValue And oPICBootloaderInfo.FlashWordMask
						Dim iWordsToProgram As Integer = CInt((oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize * iMaxEraseBlocks) / oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize)
						' First address of the group; the loop below advances it one word per step
						' and adds two bytes per word.
						Dim lngEraseWriteAddress As Int64 = lngEraseAddress - (oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize * iMaxEraseBlocks)
						Dim bytBlankArray As New List(Of Byte)
						While lngEraseWriteAddress < lngEraseAddress
							If oPICBootloaderInfo.BytesPerAddressFlash = 2 Then
								lngEraseWriteAddress += 1
							ElseIf oPICBootloaderInfo.BytesPerAddressFlash = 1 Then
								lngEraseWriteAddress += 2
							Else
								lngEraseWriteAddress += 2
							End If
							bytBlankArray.Add(CByte(iBlankWordValue And &HFF))
							bytBlankArray.Add(CByte((iBlankWordValue >> 8) And &HFF))
						End While
						' After the fill loop, the address equals the top of the group. When
						' bExcludeBootloaderArea is set, a group whose top lies inside the boot
						' block is skipped.
						If bExcludeBootloaderArea AndAlso (lngEraseWriteAddress >= oPICBootloaderInfo.StartBootAddress) And (lngEraseWriteAddress <= oPICBootloaderInfo.EndBootAddress) Then
							' Skip bootloader area
							Continue While
						End If
						oCommError = WriteFlashMemory(lngEraseWriteAddress, bytBlankArray.ToArray(), iWordsToProgram)
						iBytesErased = oCommError.AffectedDataBytesOrElements
						
					End If
					If oCommError.IsError Then
						Exit While
					Else
						' Function EraseFlashMemory returns only 1 iBytesErased at the moment. This
						' line should not be needed
						oCommError = New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesErased)
					End If
				End If
				' The walk moves down by the size of the group just handled.
				lngEraseAddress -= oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize * iMaxEraseBlocks
			End While
			If oCommError.IsError Then
				Return oCommError
			End If
			Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesErased)
		End Function
		
		''' <summary>
		''' Payload: the three low address bytes, a zero byte and the low byte of the block count,
		''' so counts above 255 wrap. The device must echo the command byte.
		''' </summary>
		Public Function EraseFlashMemory(ByVal lngAddress As Int64, ByVal iBlockSizedPages As Integer) As SCommunicationError
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			
			Dim btarPayload(CMD_ERASE_FLASH_MEMORY_LENGTH - 1 - 1) As Byte
			Dim btarReceiveBuffer(1 - 1) As Byte
			Dim iBytesErased As Integer
			Me.DoInvokeInfoUpdate("Erasing flash memory...")
			
			Dim btarAddress() As Byte = BitConverter.GetBytes(lngAddress)
			btarPayload(0) = btarAddress(0)
			btarPayload(1) = btarAddress(1)
			btarPayload(2) = btarAddress(2)
			btarPayload(3) = CByte(&H0)
			btarPayload(4) = CByte(iBlockSizedPages And CByte(&HFF))
			
			oCommError = TransferData(enBootloaderCommands.CMD_ERASE_FLASH_MEMORY, btarPayload, CMD_ERASE_FLASH_MEMORY_LENGTH - 1, btarReceiveBuffer, 1)
			iBytesErased = oCommError.AffectedDataBytesOrElements
			If oCommError.IsError Then
				Return oCommError
			ElseIf iBytesErased = 1 AndAlso btarReceiveBuffer(0) = CMD_ERASE_FLASH_MEMORY Then
				Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesErased)
			ElseIf iBytesErased > 1 Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO)
			Else
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO, iBytesErased)
			End If
		End Function
		
		''' <param name="btarFlashData">A byte pattern - 0x01 means one byte in Big Endian Order 0xFF 0xFF for 16-bit. 
		''' A grouping in LSB and MSB is not performed as it will some bytes for 24-Bit- or 32-bits- PICs not filled installed.</param>
		Public Function WriteFlashMemory(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByVal btarFlashData() As Byte) As SCommunicationError
			
			' Encrypting bootloaders need MAC bytes, which this overload cannot supply, so they
			' are refused with eeBL_ERROR_MAC_SHORTAGE.
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			
			If oPICBootloaderInfo.HasEncryption Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_MAC_SHORTAGE)
			Else
				Return WriteFlashMemory(oBootloaderInf, btarFlashData, New Byte() {})
			End If
		End Function
		
		''' <summary>
		''' </summary>
		''' <param name="btarFlashData"></param>
		''' <param name="btarMacData">Encryption identifier which is calculated based on the selected encryption scheme. The MAC is Not calculated
		''' in the bootloader interface but must be calculated by the application programmer. The MAC must be calculated on the payload of a command 
		''' (WRITE_FLASH_MEMORY) with blank bytes filled up to a full WriteBlockSize.</param>
		''' <remarks></remarks>
		Public Function WriteFlashMemory(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByVal btarFlashData() As Byte, ByVal btarMacData() As Byte) As SCommunicationError
			' Writes everything outside the boot block and indexes btarFlashData by device
			' address. A boot block at 0 means EndBootAddress up to EndFlash is written, and a
			' boot block at the end means 0 up to StartBootAddress. A boot block in the middle
			' means the range below is written first, then the range above if the first write
			' succeeded.
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			
			Dim iBytesProgrammed As Integer
			Me.DoInvokeInfoUpdate("Writing flash memory...")
			
			' Example: StartBootAddress 0, BootblockBytes &H800 and EndFlash &H10000 write from
			' offset &H800 with length &HF800.
			If oPICBootloaderInfo.StartBootAddress = 0 Then
				oCommError = WriteFlashMemory(oBootloaderInf, oPICBootloaderInfo.EndBootAddress, btarFlashData, oPICBootloaderInfo.EndBootAddress, CInt(oPICBootloaderInfo.DeviceDB.EndFlash - oPICBootloaderInfo.EndBootAddress), btarMacData)
				iBytesProgrammed = oCommError.AffectedDataBytesOrElements
				
			ElseIf oPICBootloaderInfo.EndBootAddress = oPICBootloaderInfo.DeviceDB.EndFlash Then
				oCommError = WriteFlashMemory(oBootloaderInf, 0, btarFlashData, 0, oPICBootloaderInfo.StartBootAddress, btarMacData)
				iBytesProgrammed = oCommError.AffectedDataBytesOrElements
				
			ElseIf oPICBootloaderInfo.StartBootAddress > 0 And oPICBootloaderInfo.EndBootAddress < oPICBootloaderInfo.DeviceDB.EndFlash Then
				oCommError = WriteFlashMemory(oBootloaderInf, 0, btarFlashData, 0, oPICBootloaderInfo.StartBootAddress, btarMacData)
				iBytesProgrammed = oCommError.AffectedDataBytesOrElements
				If Not oCommError.IsError AndAlso iBytesProgrammed >= 0 Then
					oCommError = WriteFlashMemory(oBootloaderInf, oPICBootloaderInfo.EndBootAddress, btarFlashData, oPICBootloaderInfo.EndBootAddress, CInt(oPICBootloaderInfo.DeviceDB.EndFlash - oPICBootloaderInfo.EndBootAddress), btarMacData)
					iBytesProgrammed = oCommError.AffectedDataBytesOrElements
				End If
			Else
				' Any other layout, such as a boot block that ends past EndFlash, is rejected as
				' invalid.
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_SEND_PACKET_INVALID)
			End If
			If oCommError.IsError Then
				Return oCommError
			End If
			Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesProgrammed)
		End Function
		
		''' <summary>
		''' Writes flash memory in bootloader specific CMD_WRITE_FLASH_MEMORY commands. It collects and sends data
		''' until max packet size is reached or flash block is filled. Additionally, data filled must always be at least one
		''' of two MAC-identifier sizes parted.
		''' </summary>
		''' <param name="btarMacData">Encryption identifier which is calculated based on the selected encryption scheme.</param>
		Public Function WriteFlashMemory(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByVal lngFlashWriteStartAddress As Int64, ByVal btarFlashData() As Byte, ByVal iOffset As Integer, ByVal iLength As Integer, ByVal btarMacData() As Byte) As SCommunicationError
			' Walks the data byte by byte in write blocks of WriteFlashBlockSize ×
			' BytesPerAddressFlash bytes. Blocks holding only &HFF are never sent. Other blocks
			' are gathered and sent in one command when the next block would reach iMaxSize, when
			' a blank block breaks the run of addresses, or at the last byte.
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			' Becomes True as soon as the current block holds a byte other than &HFF.
			Dim bUseData As Boolean = False
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			' Blocks waiting to be sent together; lngWriteFlashAddress is the address of their
			' first byte.
			Dim lstAggregatedData As New List(Of Byte)
			' Bytes of the block currently being scanned.
			Dim lstPendingData As New List(Of Byte)
			Dim iMaxSize As Integer = GetMaxWriteDataSize(oBootloaderInf)
			
			Dim iBytesProgrammed As Integer
			Dim iPercentage As Integer = 0
			Dim iLastPercentage As Integer = 0
			Me.DoInvokeInfoUpdate("Writing flash memory...")
			
			' PIC16 without an erase command: the range is widened to whole erase blocks. Example:
			' offset 70, length 10 and 32-byte erase blocks give offset 64 and length 32.
			If oPICBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC16 AndAlso Not oPICBootloaderInfo.HasEraseFlashCommand Then
				Dim iMod As Integer = (iOffset Mod oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize)
				iOffset = iOffset - iMod
				iLength += iMod
				If (iOffset + iLength) Mod oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize <> 0 Then
					iLength += oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize - ((iOffset + iLength) Mod oPICBootloaderInfo.DeviceDB.EraseFlashBlockSize)
				End If
			ElseIf oPICBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC32 Then
				' Two leading dummy bytes for PIC32
				lstAggregatedData.Add(CByte(&H0))
				' Only the first command gets the two dummy bytes, because the list is replaced
				' after each send; they count toward the address advance.
				lstAggregatedData.Add(CByte(&H0))
			End If
			' The range, possibly widened above, must lie inside btarFlashData.
			If iOffset < 0 Or iOffset + iLength > btarFlashData.Length Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_WRITE_UNALIGNED_DATA)
			End If
			Dim lngWriteFlashAddress As Int64 = lngFlashWriteStartAddress
			For iByteCount As Integer = 0 To iLength - 1
				Dim btActualByte As Byte = btarFlashData(iOffset + iByteCount)
				If (bUseData = False) And (btActualByte <> &HFF) Then
					' Decide to use data
					bUseData = True
				End If
				lstPendingData.Add(btActualByte)
				
				' Handle encryption
				If oPICBootloaderInfo.HasEncryption Then
					' Encrypted writes need a MAC array. At each block boundary of the absolute
					' index, one MAC byte is added ahead of that block's data. Example: with
					' offset 0 and 64-byte blocks, byte 128 takes btarMacData(2).
					If btarMacData IsNot Nothing AndAlso btarMacData.Length > 0 Then
						' Add MAC if data chunk is filled with code
						If ((iOffset + iByteCount) Mod oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize = 0) Then
							lstAggregatedData.Add(btarMacData(CInt((iOffset + iByteCount) / oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize)))
						End If
					Else
						' No MACs for write to encrypted flash memory
						Return New SCommunicationError(ECommunicationError.eeBL_ERROR_MAC_SHORTAGE)
					End If
				End If
				
				Dim bReadBlock As Boolean = False
				Dim bIncreaseFlashAddress As Boolean = False
				' Example for PIC18 with 64-byte write blocks: a block ends after every 64 bytes.
				If lstPendingData.Count Mod (oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize * oPICBootloaderInfo.BytesPerAddressFlash) = 0 Then
					If bUseData Then
						' At end of every write block
						lstAggregatedData.AddRange(lstPendingData)
						lstPendingData = New List(Of Byte)
						bUseData = False
					Else
						' No data are available for this block;
						' but we have to increase the flash address!
						bReadBlock = True
						' A blank block must not be sent. If data is already gathered, it is
						' flushed now, because the next data will not continue at the following
						' address.
						bIncreaseFlashAddress = (lstAggregatedData.Count > 0)
					End If
				End If
				
				' Check to write and delivery if required
				If bIncreaseFlashAddress Or ((lstAggregatedData.Count Mod (oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize * oPICBootloaderInfo.BytesPerAddressFlash) = 0) And ((lstAggregatedData.Count + (oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize * oPICBootloaderInfo.BytesPerAddressFlash)) >= iMaxSize)) Or iByteCount = iLength - 1 Then
					' PIC24 counts blocks as gathered bytes / (BytePerWordFlash ×
					' BytesPerAddressFlash) / WriteFlashBlockSize. Other families use gathered
					' bytes / block bytes, so 192 bytes in 64-byte blocks give 3.
					Dim iBlocksToProgram As Integer
					If oPICBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC24 Then
						iBlocksToProgram = CInt((lstAggregatedData.Count / (oPICBootloaderInfo.DeviceDB.BytePerWordFlash * oPICBootloaderInfo.BytesPerAddressFlash)) / oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize)
					Else
						iBlocksToProgram = CInt(lstAggregatedData.Count / (oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize * oPICBootloaderInfo.BytesPerAddressFlash))
					End If
					
					' Sent at the address of the first gathered byte.
					oCommError = WriteFlashMemory(lngWriteFlashAddress, lstAggregatedData.ToArray(), iBlocksToProgram)
					iBytesProgrammed = oCommError.AffectedDataBytesOrElements
					If oCommError.IsError Then
						Exit For
					Else
						' Advances by the number of bytes just sent.
						lngWriteFlashAddress += lstAggregatedData.Count
						lstAggregatedData = New List(Of Byte)
					End If
				End If
				
				' Progress is a whole percent of the bytes scanned and is reported only when it
				' changes. Example: byte 99 of 200 gives 99 / 199 × 100 ≈ 50.
				If iLength - 1 = 0 Then
					' E.g. iLength = 1
					iPercentage = 100
				Else
					' E.g. for index iByteCount 7 and iLength - 1 = 99  % = 7/99 * 100
					iPercentage = CInt((iByteCount / (iLength - 1)) * 100)
				End If
				If iLastPercentage <> iPercentage Then
					iLastPercentage = iPercentage
					Me.DoInvokePercentageUpdate(iLastPercentage)
				End If
				
				' The blank block is skipped after any flush above, so the flushed data keeps its
				' own address and the next data starts past the blank block.
				If bReadBlock Then
					lngWriteFlashAddress += lstPendingData.Count
					lstPendingData = New List(Of Byte)
					bUseData = False
				End If
			Next
			If oCommError.IsError Then
				Return oCommError
			Else
				Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesProgrammed)
			End If
		End Function
		
		''' <summary>
		''' Largest data size for one write command; WriteEEPROM and EraseEEPROM also use it as
		''' their chunk size. It starts from MaxPacketSize - 4, is capped at half the write buffer
		''' to leave room for DLE escapes, and is made even. If that allows 256 or more write
		''' blocks, it is replaced by iMaxDataSize × 256. Example for PIC18 with MaxPacketSize 1008,
		''' 64-byte blocks and a WriteBufferSize of 2048: 1004.
		''' </summary>
		Private Function GetMaxWriteDataSize(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo) As Integer
			Dim iMaxDataSize As Integer
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			' iMaxDataSize is one write block as sent, and it matters only for the × 256 case at
			' the end.
			iMaxDataSize = oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize
			Dim iMaxPacketSize As Integer = oPICBootloaderInfo.MaxPacketSize - 4
			' Assembled data in RAM includes all dummy/filler bytes as data length is determined by data
			' pointers defining start and end address
			Select Case oPICBootloaderInfo.FamilyID
				Case enMCU_Model.MCU_MODEL_PIC16
					iMaxDataSize = iMaxDataSize * 2
				Case enMCU_Model.MCU_MODEL_PIC24
					' PIC24 sends 1.5 times the block size, e.g. 96 for a 64-byte block.
					iMaxDataSize = oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize + (oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize >> 1)
			End Select
			
			' Add data for MAC if encrypted bootloader
			If oPICBootloaderInfo.HasEncryption Then
				' 16 extra bytes for the MAC on encrypting bootloaders.
				iMaxDataSize = iMaxDataSize + 16
			End If
			
			Dim iMaxTransmitBufferSize As Integer = CInt(Serial.WriteBufferSize / 2)
			If iMaxPacketSize > iMaxTransmitBufferSize Then
				iMaxPacketSize = iMaxTransmitBufferSize
			End If
			
			' Check data length, if is odd -> even it
			If iMaxPacketSize Mod 2 = 1 Then
				iMaxPacketSize -= 1
			End If
			
			' Depends on device
			If iMaxPacketSize / oPICBootloaderInfo.DeviceDB.WriteFlashBlockSize >= &H100 Then
				' Example: PIC24 with MaxPacketSize &H7000 and 64-byte blocks gives 28668 / 64 ≈
				' 448 blocks when the write buffer does not cap it, so the size becomes 96 × 256 =
				' 24576.
				iMaxPacketSize = iMaxDataSize * &H100
			End If
			
			Return iMaxPacketSize
		End Function
		
		''' <summary>
		''' Writes data aligned to CMD_WRITE_FLASH_MEMORY_BLOCK_LEN*iBlocks long
		''' </summary>
		Public Function WriteFlashMemory(ByVal lngAddress As Int64, ByVal btarFlashData() As Byte, ByVal iBlocks As Integer) As SCommunicationError
			' Payload: the three low address bytes, a zero byte, the low byte of iBlocks, then the
			' data. The device must echo the command byte.
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			' An upper bound of 4 + data length gives 5 + data length bytes, e.g. 69 for 64 data
			' bytes.
			Dim btarPayload(CMD_WRITE_FLASH_MEMORY_LENGTH_WITHOUT_DATA - 1 + btarFlashData.Length - 1) As Byte
			Dim btarReceiveBuffer(0) As Byte
			Dim iBytesProgrammed As Integer
			Me.DoInvokeInfoUpdate("Writing flash memory...")
			
			Dim btarAddress() As Byte = BitConverter.GetBytes(lngAddress)
			btarPayload(0) = btarAddress(0)
			btarPayload(1) = btarAddress(1)
			btarPayload(2) = btarAddress(2)
			btarPayload(3) = CByte(&H0)
			btarPayload(4) = CByte(iBlocks And CByte(&HFF))
			Array.Copy(btarFlashData, 0, btarPayload, 5, btarFlashData.Length)
			
			' The payload length is passed as the size, which sets the 8 ms per byte floor for the
			' write timeout.
			oCommError = TransferData(enBootloaderCommands.CMD_WRITE_FLASH_MEMORY, btarPayload, btarPayload.Length, btarReceiveBuffer, 1)
			iBytesProgrammed = oCommError.AffectedDataBytesOrElements
			If oCommError.IsError Then
				Return oCommError
			ElseIf iBytesProgrammed = 1 AndAlso btarReceiveBuffer(0) = CMD_WRITE_FLASH_MEMORY Then
				Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesProgrammed)
			ElseIf iBytesProgrammed > 1 Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO)
			Else
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO, iBytesProgrammed)
			End If
		End Function
		
		''' <summary>
		''' Reads all of EEPROM in chunks from GetMaxReadDataSize into a buffer of EndEE - StartEE
		''' bytes. An empty reply stops the read with eeCOMERR_RECEIVE_DATA.
		''' </summary>
		Public Function ReadEEPROM(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByRef btarEEPROMData() As Byte) As SCommunicationError
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			Dim iEEPROMSize As Integer
			Dim iBytesRead As Integer
			
			iEEPROMSize = CInt(oPICBootloaderInfo.DeviceDB.EndEE - oPICBootloaderInfo.DeviceDB.StartEE)
			' The buffer is sized before the HasEEPROM check, so a part whose EEPROM bounds are
			' both 0 gets an empty array back.
			ReDim btarEEPROMData(iEEPROMSize - 1)
			
			If oPICBootloaderInfo.DeviceDB.HasEEPROM = False Then
				oCommError = New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EEPROM_STORAGE_AVAILABLE)
			Else
				Me.DoInvokeInfoUpdate("Writing EEPROM memory...")
				
				Dim lngReadEEPROMAddress As Int64 = oPICBootloaderInfo.DeviceDB.StartEE
				Dim lngEEPROMEndAddress As Int64 = oPICBootloaderInfo.DeviceDB.EndEE
				
				Dim iMaxSizeToRead As Integer = GetMaxReadDataSize(oBootloaderInf, iEEPROMSize)
				Dim iBytesToRead As Integer = iMaxSizeToRead
				
				' PIC24 requests half the chunk size.
				If oPICBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC24 Then
					iBytesToRead = iBytesToRead >> 1
				End If
				
				While lngReadEEPROMAddress < lngEEPROMEndAddress
					Dim btarTempEEPROMData() As Byte
					
					Dim lngReadAddressEEPROM As Int64 = lngReadEEPROMAddress
					
					' The last chunk is shortened. Example: 256 bytes of EEPROM read in 100-byte
					' chunks come as 100, 100 and 56.
					If oPICBootloaderInfo.DeviceDB.EndEE - lngReadAddressEEPROM < iMaxSizeToRead Then
						iBytesToRead = CInt(lngEEPROMEndAddress - lngReadAddressEEPROM)
						If oPICBootloaderInfo.FamilyID = enMCU_Model.MCU_MODEL_PIC24 Then
							iBytesToRead = iBytesToRead >> 1
						End If
					End If
					
					ReDim btarTempEEPROMData(iBytesToRead - 1)
					oCommError = ReadEEPROM(lngReadAddressEEPROM, iBytesToRead, btarTempEEPROMData)
					iBytesRead = oCommError.AffectedDataBytesOrElements
					If oCommError.IsError Then
						Exit While
					ElseIf iBytesRead > 0 Then
						' Offsets in the buffer are relative to StartEE.
						Array.Copy(btarTempEEPROMData, 0, btarEEPROMData, CInt(lngReadEEPROMAddress - oPICBootloaderInfo.DeviceDB.StartEE), iBytesRead)
					Else
						oCommError = New SCommunicationError(ECommunicationError.eeCOMERR_RECEIVE_DATA)
						Exit While
					End If
					' Advances by the count requested, which for PIC24 is half the chunk.
					lngReadEEPROMAddress += iBytesToRead
					iBytesRead = 0
				End While
				If oCommError.IsError Then
					Return oCommError
				Else
					Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesRead)
				End If
			End If
			Return oCommError
		End Function
		
		''' <summary>
		''' Uses the same payload as a flash read: the three low address bytes, a zero byte and a
		''' 16-bit count.
		''' </summary>
		Public Function ReadEEPROM(ByVal lngAddress As Int64, ByVal iBytesToRead As Integer, ByRef btarEEPROMData() As Byte) As SCommunicationError
			Dim btarPayload(CMD_READ_EEPROM_LENGTH - 1 - 1) As Byte
			Me.DoInvokeInfoUpdate("Writing EEPROM memory...")
			
			Dim btarAddress() As Byte = BitConverter.GetBytes(lngAddress)
			btarPayload(0) = btarAddress(0)
			btarPayload(1) = btarAddress(1)
			btarPayload(2) = btarAddress(2)
			btarPayload(3) = CByte(&H0)
			
			Dim btarBytesToRead() As Byte = BitConverter.GetBytes(iBytesToRead)
			btarPayload(4) = btarBytesToRead(0)
			btarPayload(5) = btarBytesToRead(1)
			
			Return TransferData(enBootloaderCommands.CMD_READ_EEPROM, btarPayload, CMD_READ_EEPROM_LENGTH - 1, btarEEPROMData, iBytesToRead)
		End Function
		
		''' <param name="btarEEPROMData">A byte pattern - 0x01 means one byte in Big Endian Order 0xFF 0xFF for 16-bit. 
		''' A grouping in LSB and MSB is not performed as it will some bytes for 24-Bit- or 32-bits- PICs not filled installed.</param>
		Public Function WriteEEPROM(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByVal btarEEPROMData() As Byte, ByVal iOffset As Integer, ByVal iLength As Integer) As SCommunicationError
			' Writes iLength bytes of btarEEPROMData, starting at iOffset, in chunks of
			' GetMaxWriteDataSize, always from StartEE onward: data index iOffset + n goes to
			' StartEE + n. Example: offset 16, length 40 and chunk 32 write 32 bytes at StartEE,
			' then 8 at StartEE + 32.
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			
			Dim lngWriteEEPROMAddress As Int64
			
			Dim iMaxEEPROMSize As Integer
			Dim iMaxWriteDataSize As Integer
			
			Dim iBytesProgrammed As Integer
			
			iMaxEEPROMSize = CInt(oPICBootloaderInfo.DeviceDB.EndEE - oPICBootloaderInfo.DeviceDB.StartEE)
			If oPICBootloaderInfo.DeviceDB.HasEEPROM = False Then
				oCommError = New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EEPROM_STORAGE_AVAILABLE)
			ElseIf iLength > iMaxEEPROMSize Then
				oCommError = New SCommunicationError(ECommunicationError.eeBL_ERROR_SEND_PACKET_INVALID)
			Else
				Me.DoInvokeInfoUpdate("Writing EEPROM memory...")
				Dim lstAggregatedData As New List(Of Byte)
				iMaxWriteDataSize = GetMaxWriteDataSize(oBootloaderInf)
				lngWriteEEPROMAddress = oPICBootloaderInfo.DeviceDB.StartEE
				For iCount As Integer = 0 To iLength - 1
					Dim bytActByte As Byte = btarEEPROMData(iOffset + iCount)
					
					lstAggregatedData.Add(bytActByte)
					
					' A chunk is sent when it reaches the chunk size or at the last byte.
					If lstAggregatedData.Count Mod iMaxWriteDataSize = 0 Or iCount = iLength - 1 Then
						oCommError = WriteEEPROM(lngWriteEEPROMAddress, lstAggregatedData.ToArray(), lstAggregatedData.Count)
						iBytesProgrammed = oCommError.AffectedDataBytesOrElements
						If oCommError.IsError Then
							Exit For
						Else
							lngWriteEEPROMAddress += lstAggregatedData.Count
							lstAggregatedData = New List(Of Byte)
						End If
					End If
				Next
				If oCommError.IsError Then
					Return oCommError
				Else
					Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesProgrammed)
				End If
			End If
			Return oCommError
		End Function
		
		''' <summary>
		''' Payload: the three low address bytes, a zero byte, the 16-bit count, then the data. The
		''' device must echo the command byte.
		''' </summary>
		Public Function WriteEEPROM(ByVal lngAddress As Int64, ByVal btarEEPROMData() As Byte, ByVal iBytesToWrite As Integer) As SCommunicationError
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			' 6 + data length bytes.
			Dim btarPayload(CMD_WRITE_EEPROM_LENGTH_WITHOUT_DATA - 1 + btarEEPROMData.Length - 1) As Byte
			Dim btarReceiveBuffer(0) As Byte
			Dim iBytesProgrammed As Integer
			Me.DoInvokeInfoUpdate("Writing EEPROM memory...")
			
			Dim btarAddress() As Byte = BitConverter.GetBytes(lngAddress)
			btarPayload(0) = btarAddress(0)
			btarPayload(1) = btarAddress(1)
			btarPayload(2) = btarAddress(2)
			btarPayload(3) = CByte(&H0)
			
			Dim btarBytesToWrite() As Byte = BitConverter.GetBytes(iBytesToWrite)
			btarPayload(4) = btarBytesToWrite(0)
			btarPayload(5) = btarBytesToWrite(1)
			
			Array.Copy(btarEEPROMData, 0, btarPayload, 6, btarEEPROMData.Length)
			
			oCommError = TransferData(enBootloaderCommands.CMD_WRITE_EEPROM, btarPayload, btarPayload.Length, btarReceiveBuffer, 1)
			iBytesProgrammed = oCommError.AffectedDataBytesOrElements
			If oCommError.IsError Then
				Return oCommError
			ElseIf iBytesProgrammed = 1 AndAlso btarReceiveBuffer(0) = CMD_WRITE_EEPROM Then
				Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesProgrammed)
			ElseIf iBytesProgrammed > 1 Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO)
			Else
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO, iBytesProgrammed)
			End If
		End Function
		
		Public Function EraseEEPROM(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByVal iBytesToErase As Integer) As SCommunicationError
			
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			Dim iBytesProgrammed As Integer
			
			Dim iEEPROMSize As Integer = CInt(oPICBootloaderInfo.DeviceDB.EndEE - oPICBootloaderInfo.DeviceDB.StartEE)
			If oPICBootloaderInfo.DeviceDB.HasEEPROM = False Then
				oCommError = New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EEPROM_STORAGE_AVAILABLE)
			Else
				Me.DoInvokeInfoUpdate("Erasing EEPROM memory...")
				
				Dim lngEraseEEPROMAddress As Int64 = oPICBootloaderInfo.DeviceDB.StartEE
				Dim lngMaxEraseValue As Int64 = oPICBootloaderInfo.DeviceDB.EndEE - 1
				
				' iBytesToErase must be positive for the loop to advance. Example: 100 bytes of
				' EEPROM erased in steps of 32 come as 32, 32, 32 and 4.
				For lngAddress As Int64 = lngEraseEEPROMAddress To lngMaxEraseValue Step iBytesToErase
					Dim iBytesToEraseActValue As Integer = iBytesToErase
					If lngAddress + iBytesToErase > oPICBootloaderInfo.DeviceDB.EndEE Then
						iBytesToEraseActValue = CInt(oPICBootloaderInfo.DeviceDB.EndEE - lngAddress)
					End If
					oCommError = EraseEEPROM(lngAddress, iBytesToEraseActValue)
					iBytesProgrammed = oCommError.AffectedDataBytesOrElements
					If oCommError.IsError Then
						Exit For
					End If
				Next
				If oCommError.IsError Then
					Return oCommError
				Else
					Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesProgrammed)
				End If
			End If
			Return oCommError
		End Function
		
		Public Function EraseEEPROM(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo) As SCommunicationError
			
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			Dim iBytesProgrammed As Integer
			
			Dim iEEPROMSize As Integer = CInt(oPICBootloaderInfo.DeviceDB.EndEE - oPICBootloaderInfo.DeviceDB.StartEE)
			If oPICBootloaderInfo.DeviceDB.HasEEPROM = False Then
				oCommError = New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EEPROM_STORAGE_AVAILABLE)
			Else
				Me.DoInvokeInfoUpdate("Erasing EEPROM memory...")
				
				' The step is the write chunk size from GetMaxWriteDataSize.
				Dim iMaxWriteDataSize As Integer = GetMaxWriteDataSize(oBootloaderInf)
				
				Dim lngEraseEEPROMAddress As Int64 = oPICBootloaderInfo.DeviceDB.StartEE
				Dim lngMaxEraseValue As Int64 = oPICBootloaderInfo.DeviceDB.EndEE - 1
				
				For lngAddress As Int64 = lngEraseEEPROMAddress To lngMaxEraseValue Step iMaxWriteDataSize
					Dim iMaxWriteDataSizeActValue As Integer = iMaxWriteDataSize
					If lngAddress + iMaxWriteDataSize > oPICBootloaderInfo.DeviceDB.EndEE Then
						iMaxWriteDataSizeActValue = CInt(oPICBootloaderInfo.DeviceDB.EndEE - lngAddress)
					End If
					oCommError = EraseEEPROM(lngAddress, iMaxWriteDataSizeActValue)
					iBytesProgrammed = oCommError.AffectedDataBytesOrElements
					If oCommError.IsError Then
						Exit For
					End If
				Next
				If oCommError.IsError Then
					Return oCommError
				Else
					Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesProgrammed)
				End If
			End If
			Return oCommError
		End Function
		
		''' <summary>
		''' EEPROM is erased by sending &amp;HFF with the write command: 6 header bytes plus
		''' iBytesToErase bytes of &amp;HFF.
		''' </summary>
		Public Function EraseEEPROM(ByVal lngAddress As Int64, ByVal iBytesToErase As Integer) As SCommunicationError
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			Dim btarPayload(CMD_WRITE_EEPROM_LENGTH_WITHOUT_DATA - 1 + iBytesToErase - 1) As Byte
			Dim btarReceiveBuffer(0) As Byte
			Dim iBytesProgrammed As Integer
			Dim bEEPROMEraseValueOne As Byte = CByte(&HFF)
			Me.DoInvokeInfoUpdate("Erasing EEPROM memory...")
			
			Dim btarAddress() As Byte = BitConverter.GetBytes(lngAddress)
			btarPayload(0) = btarAddress(0)
			btarPayload(1) = btarAddress(1)
			btarPayload(2) = btarAddress(2)
			btarPayload(3) = CByte(&H0)
			
			Dim btarBytesToWrite() As Byte = BitConverter.GetBytes(iBytesToErase)
			btarPayload(4) = btarBytesToWrite(0)
			btarPayload(5) = btarBytesToWrite(1)
			
			For iIndex As Integer = 0 To iBytesToErase - 1
				btarPayload(iIndex + 6) = bEEPROMEraseValueOne
			Next
			
			oCommError = TransferData(enBootloaderCommands.CMD_WRITE_EEPROM, btarPayload, btarPayload.Length, btarReceiveBuffer, 1)
			iBytesProgrammed = oCommError.AffectedDataBytesOrElements
			If oCommError.IsError Then
				Return oCommError
			ElseIf iBytesProgrammed = 1 AndAlso btarReceiveBuffer(0) = CMD_WRITE_EEPROM Then
				Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesProgrammed)
			ElseIf iBytesProgrammed > 1 Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO)
			Else
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO, iBytesProgrammed)
			End If
		End Function
		
		''' <summary>
		''' Payload: the three low address bytes, a zero byte, the low byte of iBytesToWrite, then
		''' the fuse data. The device must echo the command byte.
		''' </summary>
		Public Function WriteConfigFuses(ByVal lngAddress As Int64, ByVal btarConfigFusesData() As Byte, ByVal iBytesToWrite As Integer) As SCommunicationError
			Dim oCommError As New SCommunicationError(ECommunicationError.eeNO_ERROR)
			Dim btarPayload(CMD_WRITE_CONFIG_FUSES_LENGTH_WITHOUT_DATA - 1 + btarConfigFusesData.Length - 1) As Byte
			Dim btarReceiveBuffer(0) As Byte
			Dim iBytesProgrammed As Integer
			
			Dim btarAddress() As Byte = BitConverter.GetBytes(lngAddress)
			btarPayload(0) = btarAddress(0)
			btarPayload(1) = btarAddress(1)
			btarPayload(2) = btarAddress(2)
			btarPayload(3) = CByte(&H0)
			btarPayload(4) = CByte(iBytesToWrite And &HFF)
			Array.Copy(btarConfigFusesData, 0, btarPayload, 5, btarConfigFusesData.Length)
			
			oCommError = TransferData(enBootloaderCommands.CMD_WRITE_CONFIG_FUSES, btarPayload, btarPayload.Length, btarReceiveBuffer, 1)
			iBytesProgrammed = oCommError.AffectedDataBytesOrElements
			If oCommError.IsError Then
				Return oCommError
			ElseIf iBytesProgrammed = 1 AndAlso btarReceiveBuffer(0) = CMD_WRITE_CONFIG_FUSES Then
				Return New SCommunicationError(ECommunicationError.eeNO_ERROR, iBytesProgrammed)
			ElseIf iBytesProgrammed > 1 Then
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO)
			Else
				Return New SCommunicationError(ECommunicationError.eeBL_ERROR_NO_EXPECTED_ECHO, iBytesProgrammed)
			End If
		End Function
		
		''' <summary>
		''' No reply is expected, so success depends on TransferRawPacket seeing the STX echo or any
		''' buffered byte.
		''' </summary>
		Public Function RunApplication() As SCommunicationError
			Me.DoInvokeInfoUpdate("Run application...")
			Return TransferData(enBootloaderCommands.CMD_RUN_APPLICATION_FIRMWARE)
		End Function
		
		''' <summary>
		''' Returns True when the address is out of range and False when it maps; on True,
		''' lngDeviceAddress is left unchanged. Flash is tested first, using the address divided by
		''' BytesPerAddressFlash. The EEPROM, config and user areas use the hex address itself,
		''' minus StartFlash on PIC16, and every bound is inclusive.
		''' </summary>
		Public Function ConvertHexFileAddressToDeviceAddress(ByVal oBootloaderInf As IBootloader.StructBootloaderInfo, ByVal lngHexAddress As Long, ByRef lngDeviceAddress As Int64) As Boolean
			Dim oPICBootloaderInfo As StructPICBootloaderInfo = CType(oBootloaderInf.SpecificBootloaderInfo, StructPICBootloaderInfo)
			
			Dim bAddressOutOfRange As Boolean = False
			' CLng rounds a half to even, so for PIC16 the hex address &H1001 gives 2048.5 and
			' then 2048, the same result as &H1000.
			Dim lngAddress As Long = CLng(lngHexAddress / oPICBootloaderInfo.BytesPerAddressFlash)
			
			' Convert hex file address per memory area
			Dim lngConfigHexAddress As Int64
			Dim lngEEPROMHexAddress As Int64
			Dim lngUserIDsHexAddress As Int64
			Select Case oPICBootloaderInfo.FamilyID
				Case enMCU_Model.MCU_MODEL_PIC16
					lngConfigHexAddress = lngHexAddress - oPICBootloaderInfo.DeviceDB.StartFlash
					lngEEPROMHexAddress = lngHexAddress - oPICBootloaderInfo.DeviceDB.StartFlash
					lngUserIDsHexAddress = lngHexAddress - oPICBootloaderInfo.DeviceDB.StartFlash
				Case Else
					lngConfigHexAddress = lngHexAddress
					lngEEPROMHexAddress = lngHexAddress
					lngUserIDsHexAddress = lngHexAddress
			End Select
			
			If (lngAddress >= oPICBootloaderInfo.DeviceDB.StartFlash) And (lngAddress <= oPICBootloaderInfo.DeviceDB.EndFlash) Then
				lngDeviceAddress = lngAddress
				bAddressOutOfRange = False
				
			ElseIf (lngEEPROMHexAddress >= oPICBootloaderInfo.DeviceDB.StartEE) And (lngEEPROMHexAddress <= oPICBootloaderInfo.DeviceDB.EndEE) Then
				
				lngDeviceAddress = lngEEPROMHexAddress
				bAddressOutOfRange = False
				
			ElseIf (lngConfigHexAddress >= oPICBootloaderInfo.DeviceDB.StartConfig) And (lngConfigHexAddress <= oPICBootloaderInfo.DeviceDB.EndConfig) Then
				
				lngDeviceAddress = lngConfigHexAddress
				bAddressOutOfRange = False
				
			ElseIf (lngUserIDsHexAddress >= oPICBootloaderInfo.DeviceDB.StartUser) And (lngUserIDsHexAddress <= oPICBootloaderInfo.DeviceDB.EndUser) Then
				lngDeviceAddress = lngUserIDsHexAddress
				bAddressOutOfRange = False
				
			Else
				bAddressOutOfRange = True
				
			End If
			
			Return bAddressOutOfRange
		End Function
		
#End Region
		
	End Class
	
End Namespace
