' Drives a power-supply control unit through a USB-to-bus adapter, reading, writing and verifying
' a table of numbered EEPROM entries. A configuration table gives each entry its size, access
' level, verify flag and kind. The firmware version the unit reports selects a configuration
' version through lstSupportedFWVersions, and that version selects the table in
' dicEEPROMParameter. The bulk Read, Write and Verify overloads assign the chosen table to
' lstEEPROMParameterID and walk it in its enumeration order, so flat byte arrays and lists of
' arrays are laid out entry by entry in that order. Single-entry Read and Write build short
' command frames and send them through TransferData; bulk operations first re-run
' InitSerialInterfaceInternal.
Imports System.ComponentModel
Imports Garrovik.Communication.USB2LogicDrive

Namespace Garrovik.Communication
<EditorBrowsable(EditorBrowsableState.Always)> _
Public Class LogicPower
    Inherits UnknownDORTERIOControlUnit

    ''' <summary>
    ''' Verify compares only entries marked Yes; entries marked No are skipped but still take up
    ''' their position in the data.
    ''' </summary>
    Enum EParameterIDVerifyNeeded
        No
        Yes
    End Enum

    ''' <summary>
    ''' Write(list) writes Parameter entries, writes ProductionData entries only when
    ''' bOverrideProduction is set, and zeroes ErrorCode entries only when the list holds every
    ''' entry; GetEEPROMParameterSize counts entries by the same grouping.
    ''' </summary>
    Enum EParameterKind
        Parameter
        ErrorCode
        ProductionData
        OperationTime
    End Enum

    ''' <summary>
    ''' Each value is the entry's byte count and is used directly as an array length, so 2 gives a
    ''' two-element buffer and 4 a four-element one; a single read answer carries at most four
    ''' payload bytes.
    ''' </summary>
    Enum EParameterIDParameterSize
        TWO_BYTES = 2
        FOUR_BYTES = 4
    End Enum

    ''' <summary>
    ''' The single-entry Read accepts READ and FULL and returns -102 for any other level.
    ''' </summary>
    Enum EParameterIDAccessLevel
        READ
        WRITE
        FULL
    End Enum

    ''' <summary>
    ''' One supported firmware range and the configuration version it maps to;
    ''' GetEEPROMParameterIDofVersion returns configMajorVersion for the first range that holds the
    ''' firmware version, bounds included.
    ''' </summary>
    Structure sVersionsMinMax
        Dim lowestSupportedVersion As Version ' first supported version
        Dim highestSupportedVersion As Version ' latest supported version
        Dim configMajorVersion As Version ' select the config array with this major version

        ''' <summary>
        ''' Both bounds are parsed by System.Version, so they need at least major.minor. The major
        ''' number becomes a three-part Version, such as 1 giving 1.0.0. This matters because
        ''' Version equality compares every component and the keys of dicEEPROMParameter are
        ''' three-part.
        ''' </summary>
        Public Sub New(ByVal lowestSupportedVersion As String, ByVal highestSupportedVersion As String, ByVal configMajorVersion As Integer)
            Me.lowestSupportedVersion = New Version(lowestSupportedVersion)
            Me.highestSupportedVersion = New Version(highestSupportedVersion)
            Me.configMajorVersion = New Version(configMajorVersion, 0, 0)
        End Sub
    End Structure

    ''' <summary>
    ''' Shared initializers run in textual order, so this field must stay above
    ''' lstSupportedFWVersions. That list joins it three times to form the largest possible
    ''' three-part version as an upper bound.
    ''' </summary>
    Private Shared C_STRING_INTEGER_MAX As String = Integer.MaxValue.ToString()

    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LogicPower"
    Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.LogicPower
    Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.PowerSupply

    ''' <summary>
    ''' With the single range from 1.0.0 up to that maximum, firmware 2.3.1 maps to configuration
    ''' 1.0.0, and anything below 1.0.0 yields -29.
    ''' </summary>
    Protected Shared lstSupportedFWVersions As New List(Of sVersionsMinMax) From {
        New sVersionsMinMax(lowestSupportedVersion:="1.0.0", highestSupportedVersion:=C_STRING_INTEGER_MAX & "." & C_STRING_INTEGER_MAX & "." & C_STRING_INTEGER_MAX, configMajorVersion:=1)
    }

    ''' <summary>
    ''' Each *_LENGTH field is the low four bits of the first command byte, so it must be declared
    ''' after its array, since instance initializers also run in order. For example, &amp;H97 And
    ''' &amp;HF gives a seven-byte write frame: two command bytes, the entry ID at index 2, and four
    ''' payload bytes at indices 3 to 6.
    ''' </summary>
    Protected CMD_WRITE_ID() As Byte = {&H97, &H26}
    Protected CMD_WRITE_ID_LENGTH As Integer = (CMD_WRITE_ID(0) And &HF)
    ''' <summary>
    ''' The write answer is four bytes (&amp;H94 And &amp;HF). OK and ERR templates differ only in
    ''' the status byte at index 2, which Write checks after matching the first two bytes.
    ''' </summary>
    Protected CMD_ANSWER_WRITE_ID_OK() As Byte = {&H94, &HB3, &H0}
    Protected CMD_ANSWER_WRITE_ID_OK_LENGTH As Integer = (CMD_ANSWER_WRITE_ID_OK(0) And &HF)
    Protected CMD_ANSWER_WRITE_ID_ERR() As Byte = {&H94, &HB3, &HFF}
    Protected CMD_ANSWER_WRITE_ID_ERR_LENGTH As Integer = (CMD_ANSWER_WRITE_ID_ERR(0) And &HF)

    ''' <summary>
    ''' The read request is three bytes (&amp;H93 And &amp;HF): the two command bytes plus the entry
    ''' ID. The answer is seven bytes (&amp;H97 And &amp;HF), and its indices 2 to 5 carry up to
    ''' four payload bytes.
    ''' </summary>
    Protected CMD_READ_ID() As Byte = {&H93, &H27}
    Protected CMD_READ_ID_LENGTH As Integer = (CMD_READ_ID(0) And &HF)
    Protected CMD_ANSWER_READ_IT_OK() As Byte = {&H97, &HB2}
    Protected CMD_ANSWER_READ_IT_OK_LENGTH As Integer = (CMD_ANSWER_READ_IT_OK(0) And &HF)

    ''' <summary>
    ''' Unlike the read and write templates, this one is already full length at three bytes, so
    ''' GetOperationTime copies it as is; the six-byte answer (&amp;H96 And &amp;HF) holds the time
    ''' value in indices 2 to 5.
    ''' </summary>
    Protected CMD_TIMEBASE_OPERATION_TIME() As Byte = {&H93, &H24, &H8}
    Protected CMD_TIMEBASE_OPERATION_TIME_LENGTH As Integer = (CMD_TIMEBASE_OPERATION_TIME(0) And &HF)
    Protected CMD_ANSWER_TIMEBASE_OPERATION_TIME() As Byte = {&H96, &HF}
    Protected CMD_ANSWER_TIMEBASE_OPERATION_TIME_LENGTH As Integer = (CMD_ANSWER_TIMEBASE_OPERATION_TIME(0) And &HF)

    'configuration version 1
    Protected lstEEPROMParameterIDv100 As Dictionary(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID) = New Dictionary(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID) From {
        {EPowerConverterLogicDriveEEPROM_ID.CALIBRATION_TIME, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.CALIBRATION_TIME, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)},
        {EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_1_MAX_TEMP_POLYFUSE, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_1_MAX_TEMP_POLYFUSE, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)},
        {EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_2_HEATING_CONSTANT_POLYFUSE, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_2_HEATING_CONSTANT_POLYFUSE, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)},
        {EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_3_COOLING_CONSTANT_POLYFUSE, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_3_COOLING_CONSTANT_POLYFUSE, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)},
        {EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_4_HEATING_CONSTANT_INDOOR_AIR, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_4_HEATING_CONSTANT_INDOOR_AIR, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)},
        {EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_5_MAX_SENSOR_TEMP_INDOOR_AIR, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_5_MAX_SENSOR_TEMP_INDOOR_AIR, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)},
        {EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_6_MAX_CURRENT, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_6_MAX_CURRENT, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)},
        {EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_7_COOLING_CONSTANT_INDOOR_AIR, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_7_COOLING_CONSTANT_INDOOR_AIR, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)},
        {EPowerConverterLogicDriveEEPROM_ID.PRODUCTION_DATA_1, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.PRODUCTION_DATA_1, iSize:=EParameterIDParameterSize.FOUR_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.No, eKind:=EParameterKind.ProductionData)},
        {EPowerConverterLogicDriveEEPROM_ID.PRODUCTION_DATA_2, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.PRODUCTION_DATA_2, iSize:=EParameterIDParameterSize.FOUR_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.No, eKind:=EParameterKind.ProductionData)},
        {EPowerConverterLogicDriveEEPROM_ID.PRODUCTION_DATA_3, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.PRODUCTION_DATA_3, iSize:=EParameterIDParameterSize.FOUR_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.No, eKind:=EParameterKind.ProductionData)},
        {EPowerConverterLogicDriveEEPROM_ID.PRODUCTION_DATA_4, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.PRODUCTION_DATA_4, iSize:=EParameterIDParameterSize.FOUR_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.No, eKind:=EParameterKind.ProductionData)},
        {EPowerConverterLogicDriveEEPROM_ID.PRODUCTION_DATA_5, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.PRODUCTION_DATA_5, iSize:=EParameterIDParameterSize.FOUR_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.No, eKind:=EParameterKind.ProductionData)},
        {EPowerConverterLogicDriveEEPROM_ID.WATCHDOG_ERROR_LAST_RECORD_TIME, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.WATCHDOG_ERROR_LAST_RECORD_TIME, iSize:=EParameterIDParameterSize.FOUR_BYTES, iAccessLevel:=EParameterIDAccessLevel.READ, iVerifyNeeded:=EParameterIDVerifyNeeded.No, eKind:=EParameterKind.ErrorCode)},
        {EPowerConverterLogicDriveEEPROM_ID.WATCHDOG_ERROR_DATA, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.WATCHDOG_ERROR_DATA, iSize:=EParameterIDParameterSize.FOUR_BYTES, iAccessLevel:=EParameterIDAccessLevel.READ, iVerifyNeeded:=EParameterIDVerifyNeeded.No, eKind:=EParameterKind.ErrorCode)},
        {EPowerConverterLogicDriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_LAST_RECORD_TIME, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_LAST_RECORD_TIME, iSize:=EParameterIDParameterSize.FOUR_BYTES, iAccessLevel:=EParameterIDAccessLevel.READ, iVerifyNeeded:=EParameterIDVerifyNeeded.No, eKind:=EParameterKind.ErrorCode)},
        {EPowerConverterLogicDriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_DATA, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_DATA, iSize:=EParameterIDParameterSize.FOUR_BYTES, iAccessLevel:=EParameterIDAccessLevel.READ, iVerifyNeeded:=EParameterIDVerifyNeeded.No, eKind:=EParameterKind.ErrorCode)},
        {EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_8_POWERSUPPLY_TYPE, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_8_POWERSUPPLY_TYPE, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)},
        {EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_9_RESPAWN_TIME, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_9_RESPAWN_TIME, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)},
        {EPowerConverterLogicDriveEEPROM_ID.DRIVING_TIME, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.DRIVING_TIME, iSize:=EParameterIDParameterSize.FOUR_BYTES, iAccessLevel:=EParameterIDAccessLevel.READ, iVerifyNeeded:=EParameterIDVerifyNeeded.No, eKind:=EParameterKind.ErrorCode)},
        {EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_10_DUMMY_1, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_10_DUMMY_1, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)},
        {EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_11_DUMMY_2, New SParameterID(iID:=EPowerConverterLogicDriveEEPROM_ID.OPERATING_DATA_11_DUMMY_2, iSize:=EParameterIDParameterSize.TWO_BYTES, iAccessLevel:=EParameterIDAccessLevel.FULL, iVerifyNeeded:=EParameterIDVerifyNeeded.Yes, eKind:=EParameterKind.Parameter)}
        }

    'LogicPower didn't existed in configuration version 2. Config version 1 != 2.
    'Maybe in the future the configuration version must be a multiple of 2 like
    'LogicPower 1
    'LogicLink 2
    'LogicPower 3
    'LogicShift 4 

    'map dictionaries to specific config versions
    Protected dicEEPROMParameter As Dictionary(Of Version, Dictionary(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID)) = New Dictionary(Of Version, Dictionary(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID)) From {
        {New Version(1, 0, 0), lstEEPROMParameterIDv100}
        }

    ''' <summary>
    ''' The active table shared by every Read, Write and Verify path. It starts empty, so the
    ''' single-entry Read returns -1 or -101 until SetParameterVersion, ParameterIDList or a bulk
    ''' Read, Write or Verify assigns a table from dicEEPROMParameter. For 1.0.0 that table has 22
    ''' entries totalling 64 bytes: twelve two-byte and ten four-byte entries.
    ''' </summary>
    Protected lstEEPROMParameterID As Dictionary(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID) = New Dictionary(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID)

    ''' <summary>
    ''' Document Version 1.10 
    ''' ADR Name Def Last change on Proposal CRC ? µC Unit Bytes Change onAge
    ''' </summary>
    ''' <remarks></remarks>
    Enum EPowerConverterLogicDriveEEPROM_ID
        ''' <summary>
        ''' These values are the entry IDs sent as the third byte of read and write frames, so each
        ''' must fit in a byte. The flat data layout follows the order of lstEEPROMParameterIDv100,
        ''' not these numbers, so DRIVING_TIME sits between OPERATING_DATA_9 and OPERATING_DATA_10
        ''' there.
        ''' </summary>
        CALIBRATION_TIME = &H0
        OPERATING_DATA_1_MAX_TEMP_POLYFUSE = &H1
        OPERATING_DATA_2_HEATING_CONSTANT_POLYFUSE = 2
        OPERATING_DATA_3_COOLING_CONSTANT_POLYFUSE = 3
        OPERATING_DATA_4_HEATING_CONSTANT_INDOOR_AIR = 4
        OPERATING_DATA_5_MAX_SENSOR_TEMP_INDOOR_AIR = 5
        OPERATING_DATA_6_MAX_CURRENT = 6
        OPERATING_DATA_7_COOLING_CONSTANT_INDOOR_AIR = 7
        PRODUCTION_DATA_1 = 8
        PRODUCTION_DATA_2 = 9
        PRODUCTION_DATA_3 = 10
        PRODUCTION_DATA_4 = 11
        PRODUCTION_DATA_5 = 12
        WATCHDOG_ERROR_LAST_RECORD_TIME = 13
        WATCHDOG_ERROR_DATA = 14
        REAL_TIME_CLOCK_ERROR_LAST_RECORD_TIME = 15
        REAL_TIME_CLOCK_ERROR_DATA = 16
        OPERATING_DATA_8_POWERSUPPLY_TYPE = 17
        OPERATING_DATA_9_RESPAWN_TIME = 18
        OPERATING_DATA_10_DUMMY_1 = 28
        OPERATING_DATA_11_DUMMY_2 = 29
        DRIVING_TIME = 19
    End Enum

    ''' <summary>
    ''' Passes the port wrapper to the base class with the power-supply device class, enum and
    ''' identifier; no configuration table is selected here.
    ''' </summary>
    Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance, EnumDeviceClass.PowerSupply, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
    End Sub

    ''' <summary>
    ''' Returns the same value as the shared property, which callers can query without an instance.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedBootloader() As EnumBootloaderClass
        Get
            Return SupportedBootloaderStatic
        End Get
    End Property


    Public Shared ReadOnly Property SupportedBootloaderStatic() As EnumBootloaderClass
        Get
            Return EnumBootloaderClass.LD_HSBUS__STM8
        End Get
    End Property


    ''' <summary>
    ''' Setting this replaces the table the single-entry Read consults. The bulk paths reassign it
    ''' from dicEEPROMParameter on every call, so a table set here lasts only until the next bulk
    ''' Read, Write or Verify.
    ''' </summary>
    Public Property ParameterIDList() As Dictionary(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID)
        Get
            Return lstEEPROMParameterID
        End Get
        Set(ByVal value As Dictionary(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID))
            lstEEPROMParameterID = value
        End Set
    End Property


    Public Shared ReadOnly Property SupportedFWVersions() As List(Of sVersionsMinMax)
        Get
            Return lstSupportedFWVersions
        End Get
    End Property


    ''' <summary>
    ''' Returns -5 when the adapter cannot be switched to power-supply bus mode and -6 when its
    ''' filter lists cannot be cleared. The wake-up follows both steps, and 0 reports only that the
    ''' two setup steps succeeded.
    ''' </summary>
    Protected Overrides Function InitSerialInterfaceInternal() As Integer
        If (SwitchUSB2LogicDriveMode(oSerial, USB2LogicDrive.EnumUSB2LogicDriveMode.USB2HSBUS, USB2LogicDrive.EnumUSB2LogicDriveHSBusMode.POWERSUPPLY) <> 0) Then
            Return -5
        End If
        If (SetUSB2LogicDriveFilter(oSerial, USB2LogicDrive.EnumUSB2LogicDriveFilter.CLEAR_WHITEBLACKLISTS) <> 0) Then
            Return -6
        End If
        USB2LogicDrive.SendSystemWakeUp(oSerial, 20000)
        Return 0
    End Function

    ''' <summary>
    ''' Forwards the wake-up to the adapter on this instance's port and returns its result
    ''' unchanged.
    ''' </summary>
    Public Function SendSystemWakeUp(ByVal iTime As Integer) As Integer
        Return USB2LogicDrive.SendSystemWakeUp(oSerial, iTime)
    End Function

    ''' <summary>
    ''' A failed first probe triggers one wake-up and a single second probe, whose answer is
    ''' returned as is.
    ''' </summary>
    Public Overrides Function IsAlive() As Boolean
        If (MyBase.IsAlive(UnknownDORTERIOControlUnit.EControlTypeID.POWERSUPPLY, False) = True) Then
            Return True
        End If
        SendSystemWakeUp(20000)
        Return MyBase.IsAlive(UnknownDORTERIOControlUnit.EControlTypeID.POWERSUPPLY, False)
    End Function


    ''' <summary>
    ''' The device type is set to the fixed text even when the base call fails, and the base call's
    ''' return code is passed back.
    ''' </summary>
    Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As Integer
        Dim iRet As Integer

        iRet = MyBase.GetVersion(UnknownDORTERIOControlUnit.EControlTypeID.POWERSUPPLY, SVersionInfo, True, False)
        SVersionInfo.DeviceType = "PowerSupply-Unit"
        Return iRet

    End Function

    ''' <summary>
    ''' Both simple version helpers pass the power-supply control type to the base class formatters.
    ''' </summary>
    Friend Function GetVersionSimpleOld2Digits() As String
        Return MyBase.GetVersionSimpleOld2Digits(UnknownDORTERIOControlUnit.EControlTypeID.POWERSUPPLY)
    End Function

    Friend Function GetVersionSimple() As String
        Return MyBase.GetVersionSimple(UnknownDORTERIOControlUnit.EControlTypeID.POWERSUPPLY)
    End Function

    ''' <summary>
    ''' Reads every entry of the table for oVersion, one frame per entry, and returns the sum of
    ''' their sizes (64 for 1.0.0), not an entry count. -20 means there is no table for that
    ''' version; any negative from setup or from an entry read is returned at once, leaving
    ''' aReadData partly filled.
    ''' </summary>
    Public Overloads Function Read(ByRef aReadData As List(Of Byte()), ByVal oVersion As Version) As Integer
        Dim iRet As Integer = 0
        Dim aData() As Byte
        Dim lPointer As Integer = 0 'ADR

        ' The version check comes before setup, so -20 is returned without any device traffic.
        If (dicEEPROMParameter.ContainsKey(key:=oVersion) = False) Then
            Return -20
        End If

        iRet = InitSerialInterfaceInternal()
        If (iRet < 0) Then
            Return iRet
        End If

        ' Assigning the table here also changes what the single-entry Read accepts afterwards,
        ' because it checks the same shared field.
        lstEEPROMParameterID = dicEEPROMParameter.Item(key:=oVersion)

        aReadData = New List(Of Byte())

        For Each kvp As KeyValuePair(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID) In lstEEPROMParameterID

            ' Each entry needs a fresh array because the list keeps a reference to it and the
            ' called Read fills the buffer it is given; one reused buffer would make every list
            ' element the last value read.
            ReDim aData(0 To kvp.Value.Size - 1)

            iRet = Read(aData, kvp.Key, kvp.Value.Size)
            If (iRet < 0) Then
                Return iRet
            End If

            aReadData.Add(aData)
            lPointer += kvp.Value.Size
        Next

        ' For table 1.0.0 this is 12 entries of 2 bytes plus 10 of 4 bytes, giving 64.
        Return lPointer
    End Function

    ''' <summary>
    ''' Fixes the parameter type to global and forwards to the overload below.
    ''' </summary>
    Public Overloads Function Read(ByVal iParameterID As Integer, ByRef aReadData() As Byte, ByVal iBytesToRead As Integer, ByVal bFirstRead As Boolean) As Integer
        Return Read(IControlBox.EnumParameterType.PARAMETER_GLOBAL, iParameterID, aReadData, iBytesToRead, bFirstRead)
    End Function


    ''' <summary>
    ''' The caller's iBytesToRead is replaced by the entry's size from the active table, and
    ''' aReadData is reallocated to that size, so callers need not size the buffer. -1 means the ID
    ''' is not in the active table.
    ''' </summary>
    Overrides Function Read(ByVal EParameterType As IControlBox.EnumParameterType, ByVal iParameterID As Integer, ByRef aReadData() As Byte, ByVal iBytesToRead As Integer, ByVal bFirstRead As Boolean) As Integer
        Dim iAddress As EPowerConverterLogicDriveEEPROM_ID = CType(iParameterID, EPowerConverterLogicDriveEEPROM_ID)

        If Not (ParameterIDList.ContainsKey(iAddress)) Then
            Return -1
        End If
        iBytesToRead = ParameterIDList.Item(key:=iAddress).Size
        ReDim aReadData(0 To iBytesToRead - 1)

        Return Read(aReadData:=aReadData, iIDAddress:=iAddress, iBytesToRead:=iBytesToRead)
    End Function


    ''' <summary>
    ''' Sends one read request and takes up to four payload bytes from the answer. For a two-byte
    ''' entry, iBytes is 2 and answer bytes 2 and 3 are copied; with iBytesToRead of 6, only four
    ''' bytes would be copied and -12 returned. aReadData must already hold iBytesToRead elements.
    ''' Codes: -101 unknown ID, -102 no read access, a negative transfer result passed through, -10
    ''' wrong answer length, -11 wrong header, otherwise the byte count.
    ''' </summary>
    Public Overloads Function Read(ByRef aReadData() As Byte, ByVal iIDAddress As EPowerConverterLogicDriveEEPROM_ID, ByVal iBytesToRead As Integer) As Integer

        Dim sParamID As SParameterID
        Dim iBytesLeftToRead As Integer
        Dim iBytesRead As Integer
        Dim aData() As Byte

        If Not (ParameterIDList.ContainsKey(iIDAddress)) Then
            Return -101
        End If

        sParamID = ParameterIDList.Item(key:=iIDAddress)

        If Not (sParamID.AccessLevel = EParameterIDAccessLevel.READ Or sParamID.AccessLevel = EParameterIDAccessLevel.FULL) Then
            Return -102
        End If

        ReDim aData(0 To CMD_READ_ID_LENGTH - 1)
        Dim aReturn(0 To CMD_ANSWER_READ_IT_OK_LENGTH - 1) As Byte

        Dim iByteCounter As Integer = 0
        Dim iBytes As Integer = 4 ' read max 4 bytes at once


        iBytesLeftToRead = iBytesToRead - iByteCounter

        ' Assigning the template and then growing it with ReDim Preserve yields a new three-byte
        ' array, so writing the ID at index 2 leaves the two-byte template field unchanged.
        aData = CMD_READ_ID
        ReDim Preserve aData(0 To CMD_READ_ID_LENGTH - 1)

        ' Table entries are two or four bytes, so iBytes equals the entry size for every table
        ' entry.
        If (iBytesLeftToRead < 4) Then
            iBytes = iBytesLeftToRead
        Else
            iBytes = 4
        End If

        ' The enum value is narrowed to a byte here, which holds for every ID up to 29.
        aData(2) = iIDAddress

        iBytesRead = TransferData(aData, CMD_READ_ID_LENGTH, aReturn, CMD_ANSWER_READ_IT_OK_LENGTH, True)
        If iBytesRead < 0 Then
            Return iBytesRead
        End If

        If Not (iBytesRead = CMD_ANSWER_READ_IT_OK_LENGTH) Then
            Return -10
        End If

        ' Only the two header bytes are checked; the payload starts at index 2.
        If Not (aReturn(0) = CMD_ANSWER_READ_IT_OK(0) And aReturn(1) = CMD_ANSWER_READ_IT_OK(1)) Then
            Return -11
        End If

        For iPointerForPayload As Integer = 0 To iBytes - 1
            aReadData(iByteCounter) = aReturn(2 + iPointerForPayload)
            iByteCounter += 1
        Next

        If Not (iByteCounter = iBytesToRead) Then
            Return -12
        End If

        Return iByteCounter
    End Function

    ''' <summary>
    ''' Resolves the configuration version from the firmware version the unit reports, then reads
    ''' the whole table for it as one flat array. -29 means the firmware lies outside every
    ''' supported range.
    ''' </summary>
    Overrides Function Read(ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer) As Integer
        Dim iRet As Integer = 0
        Dim vConfigVersion As New Version
        iRet = GetVersion(ControlboxVersionInfo)
        iRet = GetEEPROMParameterIDofVersion(vVersion:=ControlboxVersionInfo.FirmwareVersion.ToString, vConfigVersion:=vConfigVersion)
        If (iRet <> 0) Then
            Return iRet
        End If
        iRet = Read(vConfigVersion, aReadData, lAddress, iBytesToRead)

        Return iRet
    End Function

    ''' <summary>
    ''' Joins the per-entry arrays in table order and returns the byte count. For 1.0.0 the result
    ''' is 64 bytes, with CALIBRATION_TIME at offsets 0-1 and OPERATING_DATA_1 at offsets 2-3.
    ''' </summary>
    Overrides Function Read(ByRef oVersion As Version, ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer) As Integer
        Dim iRet As Integer = 0
        Dim iPointerByteArray As Integer = 0
        Dim lstData As New List(Of Byte())

        iRet = Read(aReadData:=lstData, oVersion:=oVersion)
        If (iRet < 0) Then
            Return iRet
        End If

        ' iRet is the summed size from the list read, so the array fits exactly the data copied
        ' below.
        ReDim aReadData(0 To iRet - 1)
        iPointerByteArray = 0

        For Each aData() As Byte In lstData
            aData.CopyTo(aReadData, iPointerByteArray)
            iPointerByteArray += aData.Length
        Next


        Return iRet
    End Function

    ''' <summary>
    ''' Uses the same version lookup as the flat Read, then hands the whole flat array to the
    ''' version-specific Write.
    ''' </summary>
    Overrides Function Write(aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer) As Integer
        Dim iRet As Integer = 0
        Dim vConfigVersion As New Version
        iRet = GetVersion(ControlboxVersionInfo)
        iRet = GetEEPROMParameterIDofVersion(vVersion:=ControlboxVersionInfo.FirmwareVersion.ToString, vConfigVersion:=vConfigVersion)
        If (iRet <> 0) Then
            Return iRet
        End If
        iRet = Write(oVersion:=vConfigVersion, aWriteData:=aWriteData, lAddress:=lAddress, iBytesToWrite:=iBytesToWrite)
        Return iRet
    End Function


    ''' <summary>
    ''' Splits the flat array by the sizes of every table entry, so for 1.0.0 it must hold at least
    ''' 64 bytes or Array.Copy throws. The 22 resulting arrays make the list Write treat the call as
    ''' a full write. That write zeroes the error entries instead of using the bytes at their
    ''' positions and leaves production entries unwritten. -20 means there is no table for the
    ''' version.
    ''' </summary>
    Overrides Function Write(ByVal oVersion As Version, aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer) As Integer
        Dim lstData As New List(Of Byte())
        Dim iRet As Integer
        Dim iPointer As Integer = 0

        If Not (dicEEPROMParameter.ContainsKey(key:=oVersion)) Then
            Return -20
        End If
        lstEEPROMParameterID = dicEEPROMParameter.Item(key:=oVersion)

        For Each kvp As KeyValuePair(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID) In lstEEPROMParameterID
            ' Each entry gets a fresh array, for the same reason as in the list Read.
            Dim aData(0 To kvp.Value.Size - 1) As Byte
            System.Array.Copy(aWriteData, iPointer, aData, 0, kvp.Value.Size)
            iPointer = iPointer + kvp.Value.Size
            lstData.Add(aData)
        Next

        iRet = Write(aWriteData:=lstData, oVersion:=oVersion, bOverrideProduction:=False)
        Return iRet

    End Function


    ''' <summary>
    ''' Writes entries from a list with one array per entry position; the list length chooses
    ''' between a full write and one that skips error entries, and any other count returns -1. The
    ''' result is the last single write's byte count, not a total; for 1.0.0 the last entry is a
    ''' two-byte parameter, so success returns 2.
    ''' </summary>
    Overloads Function Write(ByRef aWriteData As List(Of Byte()), ByVal oVersion As Version, Optional bOverrideProduction As Boolean = False) As Integer
        Dim iRet As Integer
        Dim bWriteAllParameters As Boolean = False

        If Not (dicEEPROMParameter.ContainsKey(key:=oVersion)) Then
            Return -5
        End If
        iRet = InitSerialInterfaceInternal()
        If (iRet < 0) Then
            Return iRet
        End If

        ' The table must be assigned before GetEEPROMParameterSize runs, because that function
        ' counts the shared field.
        lstEEPROMParameterID = dicEEPROMParameter.Item(key:=oVersion)

        ' A list holding all 22 entries for table 1.0.0 also clears the error entries. A list of 17
        ' holds no error entries and writes only the parameter and production entries.
        If (aWriteData.Count = GetEEPROMParameterSize(bErrorCodes:=True)) Then
            bWriteAllParameters = True
        ElseIf (aWriteData.Count = GetEEPROMParameterSize(bErrorCodes:=False)) Then
            bWriteAllParameters = False
        Else
            Return -1
        End If

            ' With a 17-entry list, table positions 0 to 12 use aWriteData(0) to (12). The four
            ' error entries at positions 13 to 16 leave j at 13, so OPERATING_DATA_8 takes
            ' aWriteData(13). DRIVING_TIME is skipped too, so OPERATING_DATA_11 ends on
            ' aWriteData(16).
            Dim j As Integer = 0

            For Each kvp As KeyValuePair(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID) In lstEEPROMParameterID
                ' Production entries take a list slot in both forms, yet they are sent only when
                ' bOverrideProduction is True.
                If (lstEEPROMParameterID(kvp.Key).Kind = EParameterKind.Parameter Or (bOverrideProduction = True And lstEEPROMParameterID(kvp.Key).Kind = EParameterKind.ProductionData)) Then
                    iRet = Write(aWriteData(j), kvp.Key, aWriteData(j).Length, False)
                    If (iRet < 0) Then
                        Return iRet
                    End If
                ElseIf (lstEEPROMParameterID(kvp.Key).Kind = EParameterKind.ErrorCode And bWriteAllParameters = True) Then
                    ' Error entries are cleared by writing zeros of their own size, which is four
                    ' bytes each in table 1.0.0.
                    Dim ErrorCodes(0 To lstEEPROMParameterID(kvp.Key).Size - 1) As Byte
                    For i As Integer = 0 To lstEEPROMParameterID(kvp.Key).Size - 1
                        ErrorCodes(i) = &H0
                    Next
                    iRet = Write(ErrorCodes, kvp.Key, ErrorCodes.Length, False)
                    If (iRet < 0) Then
                        Return iRet
                    End If
                End If
                ' j advances for every entry held in the list, including skipped ones, so
                ' aWriteData(j) always matches the table position.
                If (bWriteAllParameters = True Or lstEEPROMParameterID(kvp.Key).Kind <> EParameterKind.ErrorCode) Then
                    j += 1
                End If
            Next
        Return iRet

    End Function

    ''' <summary>
    ''' Fixes the parameter type to global and forwards.
    ''' </summary>
    Overloads Function Write(ByVal iParameterID As Integer, ByVal aWriteData() As Byte, ByVal bFirstWrite As Boolean) As Integer
        Return Write(IControlBox.EnumParameterType.PARAMETER_GLOBAL, iParameterID, aWriteData, bFirstWrite)
    End Function

    ''' <summary>
    ''' The byte count is the array length, so the whole array is written to the entry.
    ''' </summary>
    Overrides Function Write(ByVal oParameterType As IControlBox.EnumParameterType, ByVal iParameterID As Integer, ByVal aWriteData() As Byte, ByVal bFirstWrite As Boolean) As Integer
        Return Write(aWriteData, iIDAddress:=CType(iParameterID, EPowerConverterLogicDriveEEPROM_ID), iBytesToWrite:=aWriteData.Length, bFirstWrite:=bFirstWrite)
    End Function


    ''' <summary>
    ''' Splits the data into frames of at most four payload bytes and pads a short final chunk with
    ''' zeros. A two-byte value is sent once as ID, two data bytes and two zero bytes. The active
    ''' table is not consulted here. Codes: a negative transfer result passed through, -10 wrong
    ''' answer length, -11 wrong header, -25 error status, -12 any other status, otherwise the bytes
    ''' acknowledged.
    ''' </summary>
    Overloads Function Write(ByVal aWriteData() As Byte, ByVal iIDAddress As EPowerConverterLogicDriveEEPROM_ID, ByVal iBytesToWrite As Integer, ByVal bFirstWrite As Boolean) As Integer
        Dim iBytesLeftToWrite As Integer
        Dim iBytesRead As Integer

        Dim aData() As Byte
        ReDim aData(0 To CMD_WRITE_ID_LENGTH - 1)
        Dim aReturn(0 To CMD_ANSWER_WRITE_ID_OK_LENGTH - 1) As Byte

        Dim iByteCounter As Integer = 0
        Dim iBytes As Integer = 4 ' read max 4 bytes at once

        Dim iStartAddress As Integer = iIDAddress
        For lAddress As Long = iStartAddress To (iStartAddress + iBytesToWrite - 1) Step 4
            iBytesLeftToWrite = iBytesToWrite - iByteCounter

            ' As in Read, ReDim Preserve gives a new seven-byte array, so the template field stays
            ' two bytes.
            aData = CMD_WRITE_ID
            ReDim Preserve aData(0 To CMD_WRITE_ID_LENGTH - 1)

            If (iBytesLeftToWrite < 4) Then
                iBytes = iBytesLeftToWrite
            Else
                iBytes = 4
            End If

            aData(2) = iStartAddress

            For iPointerForPayload As Integer = 0 To 4 - 1
                If (iBytes - iPointerForPayload) > 0 Then
                    ' lAddress - iStartAddress is the current chunk's offset in aWriteData: 0 on
                    ' the first pass and 4 on the second.
                    aData(3 + iPointerForPayload) = aWriteData(lAddress - iStartAddress + iPointerForPayload)
                Else
                    aData(3 + iPointerForPayload) = &H0
                End If
            Next

            iBytesRead = TransferData(aData, CMD_WRITE_ID_LENGTH, aReturn, CMD_ANSWER_WRITE_ID_OK_LENGTH, True)
            If iBytesRead < 0 Then
                Return iBytesRead
            End If

            ' Both answer templates have the same length, so the status byte at index 2 decides
            ' the result below.
            If Not (iBytesRead = CMD_ANSWER_WRITE_ID_OK_LENGTH Or iBytesRead = CMD_ANSWER_WRITE_ID_ERR_LENGTH) Then
                Return -10
            End If
            If Not (aReturn(0) = CMD_ANSWER_WRITE_ID_OK(0) And aReturn(1) = CMD_ANSWER_WRITE_ID_OK(1)) Then
                Return -11
            End If

            Select Case aReturn(2)
                Case CMD_ANSWER_WRITE_ID_OK(2)
                    iByteCounter += iBytes
                Case CMD_ANSWER_WRITE_ID_ERR(2)
                    Return -25
                Case Else
                    Return -12
            End Select
        Next

        Return iByteCounter
    End Function


    ''' <summary>
    ''' Returns 0 without any transfer; every Write already sends its frame immediately.
    ''' </summary>
    Public Overrides Function SingleParameterCommit(ByVal EParameterType As IControlBox.EnumParameterType) As Integer
        Return 0
    End Function


    ''' <summary>
    ''' Parses the firmware version text and returns 0 with vConfigVersion set from the first
    ''' matching range, or -29 when none matches. Ranges are searched in list order, so overlapping
    ''' ranges resolve to the earlier one.
    ''' </summary>
    Private Function GetEEPROMParameterIDofVersion(ByVal vVersion As String, ByRef vConfigVersion As Version) As Integer
        Dim vFWVersion As Version = New Version(vVersion)
        For Each sVersions As sVersionsMinMax In lstSupportedFWVersions
            ' Version comparison goes component by component, so 1.10.0 ranks above 1.9.0.
            If (vFWVersion <= sVersions.highestSupportedVersion And sVersions.lowestSupportedVersion <= vFWVersion) Then
                vConfigVersion = sVersions.configMajorVersion
                Return 0
            End If
        Next
        Return -29
    End Function

    ''' <summary>
    ''' Counts entries, not bytes: every Parameter and ProductionData entry, plus every ErrorCode
    ''' entry when bErrorCodes is True. That gives 22 or 17 for table 1.0.0. The caller must assign
    ''' the active table first.
    ''' </summary>
    Private Function GetEEPROMParameterSize(ByVal bErrorCodes As Boolean) As Integer
        Dim iByteCount As Integer = 0
        For Each kvp As KeyValuePair(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID) In lstEEPROMParameterID
            If (kvp.Value.Kind = EParameterKind.Parameter) Then
                iByteCount += 1
            ElseIf (kvp.Value.Kind = EParameterKind.ProductionData) Then
                iByteCount += 1
            ElseIf (kvp.Value.Kind = EParameterKind.ErrorCode And bErrorCodes = True) Then
                iByteCount += 1
            End If
        Next
        Return iByteCount
    End Function

    ''' <summary>
    ''' Resolves the configuration version from the reported firmware, as the flat Read does, and
    ''' verifies against it.
    ''' </summary>
    Public Function Verify(ByVal aDataArrayToVerify() As Byte) As Integer
        Dim iRet As Integer
        Dim vConfigVersion As New Version
        iRet = GetVersion(ControlboxVersionInfo)
        iRet = GetEEPROMParameterIDofVersion(vVersion:=ControlboxVersionInfo.FirmwareVersion.ToString, vConfigVersion:=vConfigVersion)
        If (iRet <> 0) Then
            Return iRet
        End If
        iRet = Verify(oVersion:=vConfigVersion, aDataArrayToVerify:=aDataArrayToVerify)

        Return iRet
    End Function

    ''' <summary>
    ''' Reads the whole table from the unit and compares it with slices of aDataArrayToVerify taken
    ''' at the flat Read offsets. Only entries flagged Yes are compared, so production and error
    ''' data may differ. Returns -20 for an unknown version, the read's code when it is not
    ''' positive, -28 at the first mismatch, or 0. The array must hold the table's total size (64
    ''' bytes for 1.0.0) or Array.Copy throws.
    ''' </summary>
    Public Function Verify(ByVal oVersion As Version, ByVal aDataArrayToVerify() As Byte) As Integer
        Dim iRet As Integer
        Dim iCounter As Integer = 0
        Dim iCounterVerify As Integer = 0
        Dim lstReadData As New List(Of Byte())

        iRet = 0

        If (dicEEPROMParameter.ContainsKey(key:=oVersion) = False) Then
            Return -20
        End If

        ' The list read reassigns the active table, which the loop below then walks, so both use
        ' the same entry order.
        iRet = Read(aReadData:=lstReadData, oVersion:=oVersion)
        If (iRet <= 0) Then
            Return iRet
        End If

        For Each kvp As KeyValuePair(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID) In lstEEPROMParameterID
            Dim aData(0 To kvp.Value.Size - 1) As Byte
            Array.Copy(aDataArrayToVerify, iCounter, aData, 0, kvp.Value.Size)

            iCounter += kvp.Value.Size

            If (kvp.Value.VerifyNeeded = EParameterIDVerifyNeeded.Yes) Then
                If Not ArrayCompare(lstReadData.Item(iCounterVerify), aData) Then
                    Return -28
                End If
            End If

            ' Advances for skipped entries too, keeping lstReadData aligned with the slices.
            iCounterVerify += 1
        Next

        Return 0
    End Function


    ''' <summary>
    ''' Expects one array per table entry in table order, 22 for 1.0.0. The 17-entry list that Write
    ''' accepts omits the error entries, so its positions would not line up with the read data here.
    ''' </summary>
    Public Function Verify(ByVal oVersion As Version, ByVal aDataArrayToVerify As List(Of Byte())) As Integer
        Dim iRet As Integer
        Dim iCounter As Integer = 0
        Dim lstReadData As New List(Of Byte())

        iRet = 0

        If (dicEEPROMParameter.ContainsKey(key:=oVersion) = False) Then
            Return -20
        End If

        iRet = Read(aReadData:=lstReadData, oVersion:=oVersion)
        If (iRet <= 0) Then
            Return iRet
        End If

        For Each kvp As KeyValuePair(Of EPowerConverterLogicDriveEEPROM_ID, SParameterID) In lstEEPROMParameterID

            If (kvp.Value.VerifyNeeded = EParameterIDVerifyNeeded.Yes) Then
                If Not ArrayCompare(lstReadData.Item(iCounter), aDataArrayToVerify.Item(iCounter)) Then
                    Return -28
                End If
            End If
            iCounter += 1
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Sends the operation-time request once with the transfer retries set to three, then restores
    ''' the previous retry count. Returns the setup error, or -25 with iOperationTime set to 0 when
    ''' the answer is not six bytes; on success it returns 6, the answer length, not 0.
    ''' </summary>
    Function GetOperationTime(ByRef iOperationTime As UInt32) As Integer
        Dim aData(0 To CMD_TIMEBASE_OPERATION_TIME_LENGTH - 1) As Byte
        Dim aReturn(0 To CMD_ANSWER_TIMEBASE_OPERATION_TIME_LENGTH - 1) As Byte
        Dim aTimeValue(0 To 3) As Byte

        Dim iRet As Integer = 0
        Dim iRetry As Integer = Me.iTransferRetriesData

        iRet = InitSerialInterfaceInternal()
        If (iRet < 0) Then
            Return iRet
        End If

        Array.Copy(CMD_TIMEBASE_OPERATION_TIME, aData, CMD_TIMEBASE_OPERATION_TIME.Length)
        Me.iTransferRetriesData = 3 'UNIFLEX does not sometimes not send the startbytes at first command after power up
        iRet = TransferData(aData, aData.Length, aReturn, aReturn.Length, True)
        Me.iTransferRetriesData = iRetry

        If Not (iRet = CMD_ANSWER_TIMEBASE_OPERATION_TIME_LENGTH) Then
            iOperationTime = 0
            Return -25
        End If

        ' The four bytes at indices 2 to 5 are treated as most significant first, and reversing
        ' them lets BitConverter read them on a little-endian machine. For example, 00 00 01 2C
        ' becomes 300.
        Array.Copy(aReturn, 2, aTimeValue, 0, 4)
        Array.Reverse(aTimeValue)
        iOperationTime = BitConverter.ToUInt32(aTimeValue, 0)

        Return iRet
    End Function

    ''' <summary>
    ''' Unlike the ParameterIDList setter, this runs adapter setup first and returns False if setup
    ''' fails, leaving the table unchanged; an unknown version also returns False.
    ''' </summary>
    Function SetParameterVersion(ByVal oVersion As Version) As Boolean
        If (InitSerialInterfaceInternal() < 0) Then
            Return False
        End If

        If (dicEEPROMParameter.ContainsKey(key:=oVersion) = True) Then
            ParameterIDList = dicEEPROMParameter.Item(key:=oVersion)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The same reference, including two Nothing values, counts as equal, and arrays of different
    ''' lengths are unequal; otherwise bytes are compared in order and the first difference returns
    ''' False. A single Nothing argument throws when its Length is read.
    ''' </summary>
    Private Function ArrayCompare(ByVal aArray1() As Byte, ByVal aArray2() As Byte) As Boolean
        Dim iByteCounter As Integer = 0

        If aArray1 Is aArray2 Then
            Return True
        ElseIf Not aArray1.Length = aArray2.Length Then
            Return False
        Else
            For Each asByte In aArray1

                If Not asByte = aArray2(iByteCounter) Then
                    Return False
                End If
                iByteCounter += 1
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' One row of a configuration table. ID repeats the dictionary key, while Size, AccessLevel,
    ''' VerifyNeeded and Kind steer the read, write and verify paths.
    ''' </summary>
    Public Structure SParameterID
        Dim ID As EPowerConverterLogicDriveEEPROM_ID
        Dim Size As EParameterIDParameterSize
        Dim AccessLevel As EParameterIDAccessLevel
        Dim VerifyNeeded As EParameterIDVerifyNeeded
        Dim Kind As EParameterKind

        Sub New(ByVal iID As EPowerConverterLogicDriveEEPROM_ID,
                ByVal iSize As EParameterIDParameterSize,
                ByVal iAccessLevel As EParameterIDAccessLevel,
                ByVal iVerifyNeeded As EParameterIDVerifyNeeded,
                ByVal eKind As EParameterKind)

            ID = iID
            Size = iSize
            AccessLevel = iAccessLevel
            VerifyNeeded = iVerifyNeeded
            Kind = eKind
        End Sub
    End Structure
End Class
End Namespace
