Imports System.reflection
Imports System.ComponentModel
Namespace GarroVik.Communication
    ''' <summary>
    ''' Drives the power supply unit through the adapter's HSBUS mode. It covers single-ID EEPROM
    ''' reads and writes, whole-table read, write and verify per configuration version, and the
    ''' operating-time query.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always)> _
    Public Class LOGICpower
        Inherits UnknownDORTERIOControlUnit

#Region "Internal Definitions"

        ''' <summary>
        ''' Classname, necessary for <see cref="IDeviceInformation"></see>-Typefilter
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared C_DEBUG_NAME As String = "LOGICPOWER"
        ''' <summary>
        ''' Shared fields are initialised in textual order, and lstSupportedFWVersions builds its
        ''' upper bound from this string, so it must stay declared above that list. The bound
        ''' becomes "2147483647.2147483647.2147483647", which no three-part firmware version can
        ''' exceed.
        ''' </summary>
        Private Shared C_STRING_INTEGER_MAX As String = Int32.MaxValue.ToString
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LOGICpower"
        Friend Shared C_CONTROLBOX_IDENTIFIER_ALTERNATE As String = "LogicPower"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.LOGICpower
        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.PowerSupply

        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal s As String, ByVal b As Byte(), ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowVerboseDebugMessage(ByVal e As Exception, ByVal s As String, ByVal iDebugLevel As Integer, Optional ByVal bTrace As Boolean = False)
            Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal s As String, ByVal b As Byte())
            Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub

        Private Shared Sub ShowTraceMessage(ByVal e As Exception, ByVal s As String)
            Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

#End Region

#Region "EEPROM definitions for LOGICpower"
        ''' <summary>
        ''' One table entry. Size is the value's byte count and also its length in the flat byte
        ''' layout. AccessLevel gates single-ID reads, VerifyNeeded decides whether Verify compares
        ''' the entry, and Kind decides how the list Write treats it.
        ''' </summary>
        Structure SParameterID
            Dim ID As EPowerConverterLOGICdriveEEPROM_ID
            Dim Size As EParameterIDParameterSize
            Dim AccessLevel As EParameterIDAccessLevel
            Dim VerifyNeeded As EParameterIDVerifyNeeded
            Dim Kind As EParameterKind

            Sub New(ByVal iID As EPowerConverterLOGICdriveEEPROM_ID, ByVal iSize As EParameterIDParameterSize, ByVal iAccessLevel As EParameterIDAccessLevel, ByVal iVerifyNeeded As EParameterIDVerifyNeeded, ByVal eKind As EParameterKind)
                ID = iID
                Size = iSize
                AccessLevel = iAccessLevel
                VerifyNeeded = iVerifyNeeded
                Kind = eKind
            End Sub
        End Structure

        ''' <summary>
        ''' One supported firmware range. configMajorVersion is built as Version(major, 0, 0) so
        ''' that it matches the three-part keys of dicEEPROMParameter. The constructor throws if
        ''' either bound string is not a valid version.
        ''' </summary>
        Structure sVersionsMinMax
            Dim lowestSupportedVersion As System.Version
            Dim highestSupportedVersion As System.Version
            Dim configMajorVersion As System.Version

            Sub New(ByVal lowestSupportedVersion As System.String, ByVal highestSupportedVersion As System.String, ByVal configMajorVersion As Integer)
                Me.lowestSupportedVersion = New System.Version(lowestSupportedVersion)
                Me.highestSupportedVersion = New System.Version(highestSupportedVersion)
                Me.configMajorVersion = New System.Version(configMajorVersion, 0, 0)
            End Sub
        End Structure

        Enum EParameterIDVerifyNeeded
            No = 0
            Yes
        End Enum
        ''' <summary>
        ''' The values are byte counts and are used directly as array lengths and offsets.
        ''' </summary>
        Enum EParameterIDParameterSize
            TWO_BYTES = 2
            FOUR_BYTES = 4
        End Enum

        ''' <summary>
        ''' Single-ID reads accept READ and FULL.
        ''' </summary>
        Enum EParameterIDAccessLevel
            READ = 0
            WRITE
            FULL
        End Enum

        ''' <summary>
        ''' Each value is sent as byte 2 of the read and write frames, so changing a value changes
        ''' which slot in the unit is addressed. Listing 28 and 29 before 19 has no effect; the
        ''' table order decides the data layout.
        ''' </summary>
        Public Enum EPowerConverterLOGICdriveEEPROM_ID
            CALIBRATION_TIME = 0
            OPERATING_DATA_1_MAX_TEMP_POLYFUSE = 1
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

        Public Enum EParameterKind
            Parameter = 0
            ErrorCode
            ProductionData
            OperationTime
        End Enum

#End Region

#Region "Private and protected members"
        ''' <summary>Use this function to write singe bytes to an indexed parameter of the power supply.</summary>
        Protected CMD_WRITE_ID() As Byte = New Byte() {&H97, &H26} '&H9X - where X hold the message length
        ''' <summary>
        ''' The low nibble of the first byte is the frame length: 97 gives 7 bytes, made of the
        ''' 2-byte header, the ID and 4 data bytes.
        ''' </summary>
        Protected CMD_WRITE_ID_LENGTH As Integer = CMD_WRITE_ID(0) And &HF

        ''' <summary>Answer if the write of single bytes was successful.</summary>
        Protected CMD_ANSWER_WRITE_ID_OK() As Byte = New Byte() {&H94, &HB3, &H0} ' &H9X..where X hold the message 
        ''' <summary>
        ''' 94 gives a 4-byte answer; only the 3 bytes stored here are compared.
        ''' </summary>
        Protected CMD_ANSWER_WRITE_ID_OK_LENGTH As Integer = CMD_ANSWER_WRITE_ID_OK(0) And &HF

        ''' <summary>Answer if the write of single bytes was not successful.</summary>
        Protected CMD_ANSWER_WRITE_ID_ERR() As Byte = New Byte() {&H94, &HB3, &HFF} ' &H9X...
        Protected CMD_ANSWER_WRITE_ID_ERR_LENGTH As Integer = CMD_ANSWER_WRITE_ID_ERR(0) And &HF

        ''' <summary>Use this function to read singe bytes from an indexed parameter of the power supply.</summary>
        ''' <remarks></remarks>
        Protected CMD_READ_ID() As Byte = New Byte() {&H93, &H27}
        ''' <summary>
        ''' 93 gives 3 bytes: the 2-byte header and the ID.
        ''' </summary>
        Protected CMD_READ_ID_LENGTH As Integer = CMD_READ_ID(0) And &HF

        ''' <summary>Answer if the write of single bytes was successful.</summary>
        ''' <remarks>Value followed by this command header.</remarks>
        Protected CMD_ANSWER_READ_IT_OK() As Byte = New Byte() {&H97, &HB2} ' &H9X...
        ''' <summary>
        ''' 97 gives 7 bytes; the value starts at byte 2.
        ''' </summary>
        Protected CMD_ANSWER_READ_IT_OK_LENGTH As Integer = CMD_ANSWER_READ_IT_OK(0) And &HF

        ''' <summary>Get the complete operation time.</summary>
        ''' <remarks></remarks>
        Protected CMD_TIMEBASE_OPERATION_TIME() As Byte = New Byte() {&H93, &H24, &H8}
        ''' <summary>
        ''' 93 gives 3 bytes, so this array is the whole command.
        ''' </summary>
        Protected CMD_TIMEBASE_OPERATION_TIME_LENGTH As Integer = CMD_TIMEBASE_OPERATION_TIME(0) And &HF

        ''' <summary>Answer with the complete operation time.</summary>
        ''' <remarks>Value followed by this command header.</remarks>
        Protected CMD_ANSWER_TIMEBASE_OPERATION_TIME() As Byte = New Byte() {&H96, &HF}
        ''' <summary>
        ''' 96 gives 6 bytes; the 4-byte operation time sits at bytes 2 to 5.
        ''' </summary>
        Protected CMD_ANSWER_TIMEBASE_OPERATION_TIME_LENGTH As Integer = CMD_ANSWER_TIMEBASE_OPERATION_TIME(0) And &HF


        ''' <summary>
        ''' Read, Write and Verify all walk this table in its enumeration order. That order, not the
        ''' numeric ID, fixes where each entry sits in the flat byte array and in the list of
        ''' chunks. In the order listed, the 22 entries take 64 bytes: IDs 0 to 7 at 0..15,
        ''' production data 1 to 5 at 16..35, IDs 13 to 16 at 36..51, ID 17 at 52, ID 18 at 54,
        ''' DRIVING_TIME at 56..59, and IDs 28 and 29 at 60 and 62. Inserting or reordering an entry
        ''' shifts every later offset.
        ''' </summary>
        Protected lstEEPROMParameterIDv100 As Dictionary(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID) = New Dictionary(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID) From {
            {EPowerConverterLOGICdriveEEPROM_ID.CALIBRATION_TIME, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.CALIBRATION_TIME, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
            {EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_1_MAX_TEMP_POLYFUSE, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_1_MAX_TEMP_POLYFUSE, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
            {EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_2_HEATING_CONSTANT_POLYFUSE, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_2_HEATING_CONSTANT_POLYFUSE, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
            {EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_3_COOLING_CONSTANT_POLYFUSE, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_3_COOLING_CONSTANT_POLYFUSE, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
            {EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_4_HEATING_CONSTANT_INDOOR_AIR, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_4_HEATING_CONSTANT_INDOOR_AIR, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
            {EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_5_MAX_SENSOR_TEMP_INDOOR_AIR, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_5_MAX_SENSOR_TEMP_INDOOR_AIR, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
            {EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_6_MAX_CURRENT, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_6_MAX_CURRENT, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
            {EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_7_COOLING_CONSTANT_INDOOR_AIR, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_7_COOLING_CONSTANT_INDOOR_AIR, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
            {EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_1, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_1, EParameterIDParameterSize.FOUR_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.No, EParameterKind.ProductionData)},
            {EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_2, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_2, EParameterIDParameterSize.FOUR_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.No, EParameterKind.ProductionData)},
            {EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_3, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_3, EParameterIDParameterSize.FOUR_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.No, EParameterKind.ProductionData)},
            {EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_4, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_4, EParameterIDParameterSize.FOUR_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.No, EParameterKind.ProductionData)},
            {EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_5, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.PRODUCTION_DATA_5, EParameterIDParameterSize.FOUR_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.No, EParameterKind.ProductionData)},
            {EPowerConverterLOGICdriveEEPROM_ID.WATCHDOG_ERROR_LAST_RECORD_TIME, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.WATCHDOG_ERROR_LAST_RECORD_TIME, EParameterIDParameterSize.FOUR_BYTES, EParameterIDAccessLevel.READ, EParameterIDVerifyNeeded.No, EParameterKind.ErrorCode)},
            {EPowerConverterLOGICdriveEEPROM_ID.WATCHDOG_ERROR_DATA, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.WATCHDOG_ERROR_DATA, EParameterIDParameterSize.FOUR_BYTES, EParameterIDAccessLevel.READ, EParameterIDVerifyNeeded.No, EParameterKind.ErrorCode)},
            {EPowerConverterLOGICdriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_LAST_RECORD_TIME, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_LAST_RECORD_TIME, EParameterIDParameterSize.FOUR_BYTES, EParameterIDAccessLevel.READ, EParameterIDVerifyNeeded.No, EParameterKind.ErrorCode)},
            {EPowerConverterLOGICdriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_DATA, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.REAL_TIME_CLOCK_ERROR_DATA, EParameterIDParameterSize.FOUR_BYTES, EParameterIDAccessLevel.READ, EParameterIDVerifyNeeded.No, EParameterKind.ErrorCode)},
            {EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_8_POWERSUPPLY_TYPE, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_8_POWERSUPPLY_TYPE, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
            {EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_9_RESPAWN_TIME, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_9_RESPAWN_TIME, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
            {EPowerConverterLOGICdriveEEPROM_ID.DRIVING_TIME, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.DRIVING_TIME, EParameterIDParameterSize.FOUR_BYTES, EParameterIDAccessLevel.READ, EParameterIDVerifyNeeded.No, EParameterKind.ErrorCode)},
            {EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_10_DUMMY_1, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_10_DUMMY_1, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)},
             {EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_11_DUMMY_2, New SParameterID(EPowerConverterLOGICdriveEEPROM_ID.OPERATING_DATA_11_DUMMY_2, EParameterIDParameterSize.TWO_BYTES, EParameterIDAccessLevel.FULL, EParameterIDVerifyNeeded.Yes, EParameterKind.Parameter)}
        }

        ''' <summary>
        ''' Keys are three-part versions, as built by sVersionsMinMax.configMajorVersion. Version
        ''' equality compares all four parts, and an unset part is -1, so New Version(1, 0, 0, 0)
        ''' would not find this entry. Instance initialisers run top to bottom, so this field must
        ''' stay below lstEEPROMParameterIDv100; declared above it, the entry would hold Nothing.
        ''' </summary>
        Protected dicEEPROMParameter As New Dictionary(Of Version, Dictionary(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID)) From {
            {New Version(1, 0, 0), lstEEPROMParameterIDv100}
        }

        ''' <summary>List of LOGICpower known EEPROM-Parameter-IDs with access information.</summary>
        ''' <remarks></remarks>
        Protected lstEEPROMParameterID As New Dictionary(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID)

#End Region
        Protected Shared lstSupportedFWVersions As List(Of sVersionsMinMax) = New List(Of sVersionsMinMax) From {
             New sVersionsMinMax("1.0.0", C_STRING_INTEGER_MAX & "." & C_STRING_INTEGER_MAX & "." & C_STRING_INTEGER_MAX, 1)
                   }

        Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, EnumDeviceClass.PowerSupply, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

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
        ''' The setter replaces the table used by single-ID reads; any version-based Read, Write or
        ''' Verify overwrites it again.
        ''' </summary>
        Public Property ParameterIDList() As Dictionary(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID)
            Get
                Return lstEEPROMParameterID
            End Get
            Set(ByVal Value As Dictionary(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID))
                lstEEPROMParameterID = Value
            End Set
        End Property


        ''' <summary>
        ''' Returns the shared list itself, so changes made through it affect every instance and
        ''' GetEEPROMParameterIDofVersion.
        ''' </summary>
        Public Shared ReadOnly Property SupportedFWVersions() As List(Of sVersionsMinMax)
            Get
                Return lstSupportedFWVersions
            End Get
        End Property

        Protected Overrides Function InitSerialInterfaceInternal() As SCommunicationError
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)
            ' When the adapter is already marked as in HSBUS_HS mode, nothing is sent. The mode
            ' flag is set only after the mode switch and the filter reset succeed, so after a
            ' failure the next call runs the whole set-up again.
            If oSerial.ActivePortMode = IPortWrapper.EPortMode.USB2LD_HSBUS_HS Then
                Return New SCommunicationError(ECommunicationError.OK)
            Else

                iStatus = USB2LOGICdrive.SwitchMode(oSerial, USB2LOGICdrive.EnumUSB2LogicDriveMode.USB2HSBUS, USB2LOGICdrive.EnumUSB2LogicDriveHSBusMode.POWERSUPPLY)
                If iStatus.IsError Then Return iStatus

                iStatus = USB2LOGICdrive.SetFilter(oSerial, USB2LOGICdrive.EnumUSB2LogicDriveFilter.CLEAR_WHITEBLACKLISTS)
                If iStatus.IsError Then Return iStatus
                USB2LOGICdrive.SendSystemWakeUp(oSerial, 20000)
                oSerial.ActivePortMode = IPortWrapper.EPortMode.USB2LD_HSBUS_HS
                Return New SCommunicationError(ECommunicationError.OK)
            End If
        End Function

        ''' <summary>This functions ensures that the power supply is working and will switch the power
        ''' supply to normal operation mode (from Bootloader).</summary>
        ''' <remarks></remarks>
        Public Function SendSystemWakeUp(ByVal iTime As Integer) As SCommunicationError
            Return USB2LOGICdrive.SendSystemWakeUp(Me.oSerial, iTime)
        End Function


        ''' <summary><b>CAUTION:</b> A first call mostly failed, the second attempt is successful.</summary>
        ''' <returns></returns><remarks></remarks>
        Public Overrides Function IsAlive() As Boolean
            ' At most two checks: the first without waking the unit, the second after a wake-up
            ' call.
            If MyBase.IsAlive(UnknownDORTERIOControlUnit.EControlTypeID.POWERSUPPLY, False) = True Then Return True
            Call SendSystemWakeUp(20000)
            Return MyBase.IsAlive(UnknownDORTERIOControlUnit.EControlTypeID.POWERSUPPLY, False)
        End Function

        ''<summary>Get version information of the attached control box channel.</summary>
        ''<returns>Version info container SVersionInfo.</returns>
        Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
            Dim iStatus As SCommunicationError
            iStatus = Me.GetVersion(UnknownDORTERIOControlUnit.EControlTypeID.POWERSUPPLY, SVersionInfo, True, False)
            ' These fields are set even when reading the version failed, so callers must check the
            ' returned status before relying on SVersionInfo.
            SVersionInfo.DeviceType = "PowerSupply-Unit"
            SVersionInfo.SingleParameterParameterization = IControlBox.EnumSingleParameterParameterization.NATIVE
            Return iStatus
        End Function

        ''' <summary>Use this to get the "compatible" 2 digit version string</summary>
        ''' <returns>The 2 digit version number, combination of main version.sub version</returns>
        Friend Function GetVersionSimpleOld2Digits() As String
            Return MyBase.GetVersionSimpleOld2Digits(UnknownDORTERIOControlUnit.EControlTypeID.POWERSUPPLY)
        End Function

        Friend Function GetVersionSimple() As String
            Return MyBase.GetVersionSimple(UnknownDORTERIOControlUnit.EControlTypeID.POWERSUPPLY)
        End Function

        ''' <summary>This function will read all made process-data parameter from the power
        ''' supply EEPROM.</summary>
        ''' <param name="aReadData"></param>
        ''' <param name="oVersion"></param>
        ''' <returns></returns>
        ''' <remarks>All data must be read or processed at once. This is required to verify if all
        ''' data is available.</remarks>
        Public Overloads Function Read(ByRef aReadData As List(Of Byte()), ByVal oVersion As Version) As SCommunicationError
            Dim iSingleDataReadStatus As New SCommunicationError(ECommunicationError.OK)
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)
            Dim aData As Byte()
            Dim iReadBytesCount As Integer = 0

            ' An unknown version returns INVALID_VERSION without touching aReadData or the serial
            ' interface.
            If dicEEPROMParameter.ContainsKey(oVersion) Then
                iStatus = InitSerialInterfaceInternal()
                If iStatus.IsError Then
                    Return iStatus
                End If

                lstEEPROMParameterID = dicEEPROMParameter.Item(oVersion)

                ' The caller's list is replaced only after the version check and interface set-up
                ' succeed. If a single read fails, aReadData keeps the partial list and the error
                ' is returned.
                aReadData = New List(Of Byte())

                ' Read out of each parameter item of the list
                For Each SParId As KeyValuePair(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID) In lstEEPROMParameterID
                    ' ReDim without Preserve allocates a fresh array on each pass. The list stores
                    ' references, so reusing one buffer would leave every list element pointing at
                    ' the last value read.
                    ReDim aData(SParId.Value.Size - 1)
                    iSingleDataReadStatus = Read(aData, SParId.Key, SParId.Value.Size)
                    If iSingleDataReadStatus.IsError Then
                        Return iSingleDataReadStatus
                    Else
                        aReadData.Add(aData)
                        iReadBytesCount = iReadBytesCount + SParId.Value.Size
                    End If
                Next
                ' The count is the sum of entry sizes, 64 bytes for 1.0.0. The byte-array overload
                ' uses it to size its result.
                Return New SCommunicationError(ECommunicationError.OK, iReadBytesCount)
            Else
                Return New SCommunicationError(ECommunicationError.INVALID_VERSION)
            End If
        End Function

        ''' <summary>This function provides the ability to read a parameter or data structure from EEPROM
        ''' including access rights. Be sure to set Id_address correctly; before using this function.</summary>
        ''' <param name="iParameterID">EEPROM address to read from.</param>
        ''' <param name="aReadData">This is an array of bytes which contains the data read from EEPROM.</param>
        ''' <param name="iBytesToRead">How much bytes do you want to read?</param>
        ''' <returns>How much bytes were really read.</returns>
        ''' <remarks>All bytes must be read or processed at once. This is required to verify if all
        ''' data is available. If you wanna read more than one byte at a time, you have to do this
        ''' with paging (One page is four byte). This means you have to read the value of one page
        ''' four times to get the complete command answer.</remarks>
        Public Overloads Function Read(ByVal iParameterID As Integer, ByRef aReadData() As Byte, ByVal iBytesToRead As Integer, ByVal bFirstRead As Boolean) As SCommunicationError
            Return Read(IControlBox.EnumParameterType.PARAMETER_GLOBAL, iParameterID, aReadData, iBytesToRead, bFirstRead)
        End Function
        ''' <summary>Provides a generalized interface to read a parameter  from EEPROM or RAM by ID-Address.</summary>
        ''' <param name="EParameterType">Read a Parameter or RAM?</param>
        ''' <param name="iParameterID">The relative ID-Address to access an element.</param>
        ''' <param name="aReadData">Returned data from EEPROM.</param>
        ''' <param name="iBytesToRead">Not needed for micromotion.</param>
        ''' <returns></returns><remarks></remarks>
        Public Overrides Function Read(ByVal EParameterType As IControlBox.EnumParameterType, ByVal iParameterID As Integer, ByRef aReadData() As Byte, ByVal iBytesToRead As Integer, ByVal bFirstRead As Boolean) As SCommunicationError
            ' The integer is not range-checked; a value outside the table fails ContainsKey and
            ' gives INVALID_PARAMETER_ID. The caller's iBytesToRead is replaced by the table size,
            ' and aReadData by a new array of that size.
            Dim ePowerConverterLOGICdriveEEPROM_ID As EPowerConverterLOGICdriveEEPROM_ID = iParameterID
            If (Me.ParameterIDList.ContainsKey(ePowerConverterLOGICdriveEEPROM_ID)) Then
                iBytesToRead = ParameterIDList.Item(ePowerConverterLOGICdriveEEPROM_ID).Size
                ReDim aReadData(iBytesToRead - 1)
                Return Me.Read(aReadData, ePowerConverterLOGICdriveEEPROM_ID, iBytesToRead)
            Else
                Return New SCommunicationError(ECommunicationError.INVALID_PARAMETER_ID)
            End If
        End Function

        ''' <summary>Read a byte form the heating power module's Ram 
        ''' The start address of the module to read.</summary>
        ''' <param name="aReadData">Myte to read</param>
        ''' <param name="iIDAddress">ID address to be read</param>
        ''' <param name="iBytesToRead">iByteCount - Count of bytes to be read</param>
        ''' <returns>ECommunicationError.ERR_CMD_READ_VALUE_OUT_OF_RANGE|ECommunicationError.STATUS -> Provided in SCommunicationError.AffectedDataBytesOrElements</returns>
        ''' <remarks></remarks>
        Public Overloads Function Read(ByRef aReadData() As Byte, ByVal iIDAddress As EPowerConverterLOGICdriveEEPROM_ID, ByVal iBytesToRead As Integer) As SCommunicationError
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)

            ' Looks the ID up in the table currently selected. That table is empty until a
            ' version-based Read, Write or Verify, or SetParameterVersion, fills it; until then
            ' every ID gives INVALID_PARAMETER_ID. Entries marked WRITE only are refused with
            ' PARAMETER_NO_READ_ACCESS.
            If Me.ParameterIDList.ContainsKey(iIDAddress) Then
                Dim iParameter As SParameterID = Me.ParameterIDList.Item(iIDAddress)
                If ((iParameter.AccessLevel = EParameterIDAccessLevel.READ) Or (iParameter.AccessLevel = EParameterIDAccessLevel.FULL)) Then
                    '' We wanna read
                    Dim aCommand() As Byte = New Byte(CMD_READ_ID_LENGTH - 1) {}
                    Dim aResponse() As Byte = New Byte(CMD_ANSWER_READ_IT_OK_LENGTH - 1) {}

                    Dim iReadBytesCount As Integer = 0, iReadBytesCountLast As Integer = 4, iAddress As Integer
                    '' Do we wanna write full pages (4 bytes each or less?)

                    iAddress = iBytesToRead - iReadBytesCount
                    ' As in the write path, ReDim Preserve gives a new 3-byte array, so setting
                    ' the ID in byte 2 leaves CMD_READ_ID untouched.
                    aCommand = CMD_READ_ID
                    ReDim Preserve aCommand(CMD_READ_ID_LENGTH - 1)

                    ' Only one page is requested. An iBytesToRead of 2 copies answer bytes 2 and
                    ' 3. A value above 4 still sends the request but ends in
                    ' ERR_CMD_RESPONSE_NB_BYTES_NOK, and 0 sends it and returns OK with a count of
                    ' 0. aReadData must hold at least as many bytes as are copied.
                    If iAddress < 4 Then
                        iReadBytesCountLast = iAddress
                    Else
                        iReadBytesCountLast = 4
                    End If

                    ' Example: reading ID 6 sends 93 27 06. The answer starts with 97 B2, and the
                    ' value follows from byte 2 on.
                    aCommand(2) = iIDAddress
                    iStatus = TransferData(aCommand, CMD_READ_ID_LENGTH, aResponse, CMD_ANSWER_READ_IT_OK_LENGTH, True)
                    If (iStatus.IsError) Then
                        Return iStatus
                    End If

                    If (iStatus.AffectedDataBytesOrElements = CMD_ANSWER_READ_IT_OK_LENGTH) Then
                        If ((aResponse(0) = CMD_ANSWER_READ_IT_OK(0)) _
 And (aResponse(1) = CMD_ANSWER_READ_IT_OK(1))) Then
                            For i As Integer = 0 To iReadBytesCountLast - 1
                                aReadData(iReadBytesCount) = aResponse(i + 2)
                                iReadBytesCount = iReadBytesCount + 1
                            Next
                        Else
                            Return New SCommunicationError(ECommunicationError.ERR_CMD_INVALID_RESPONSE)
                        End If
                    Else
                        Return New SCommunicationError(ECommunicationError.ERR_CMD_RESPONSE_NB_BYTES_NOK)
                    End If

                    ' Check if all is read, leave with "OK"
                    If (iReadBytesCount <> iBytesToRead) Then
                        Return New SCommunicationError(ECommunicationError.ERR_CMD_RESPONSE_NB_BYTES_NOK)
                    Else
                        Return New SCommunicationError(ECommunicationError.OK, iReadBytesCount)
                    End If
                Else
                    Return New SCommunicationError(ECommunicationError.PARAMETER_NO_READ_ACCESS)
                End If
            Else
                Return New SCommunicationError(ECommunicationError.INVALID_PARAMETER_ID)
            End If
        End Function


        ''' <summary>Provides a generalized interface to READ a PROCESS-parameter for a device from
        ''' RAM or EEPROM by ID-Address (not the parameterID!)!!!
        ''' The reading-routine is build for the LOCAL-communication so the iParameterId must be the
        ''' relative address to access an element.</summary>
        ''' <param name="aReadData">The bytearray read from device</param>
        ''' <param name="lAddress">The direct bytewise address (not parameterID!!) to read from</param>
        ''' <param name="iBytesToRead">The count of bytes to read</param>
        ''' <returns>ECommunicationError.ERR_CMD_READ_VALUE_OUT_OF_RANGE , Read => STATUS -> Provided in SCommunicationError.AffectedDataBytesOrElements</returns>
        Public Overrides Function Read(ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer) As SCommunicationError
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)
            Dim oPowerSupplyVersion As New Version

            ' Check dependency and define the version
            iStatus = GetVersion(ControlboxVersionInfo)
            If Not iStatus.IsError Then
                ShowVerboseDebugMessage("Read(): GetVersion(): " & ControlboxVersionInfo.FirmwareVersion.ToString, -1)
            End If

            iStatus = GetEEPROMParameterIDofVersion(ControlboxVersionInfo.FirmwareVersion.ToString, oPowerSupplyVersion)
            If iStatus.IsError Then
                Return iStatus
            End If

            Return Read(oPowerSupplyVersion, aReadData, lAddress, iBytesToRead)
        End Function

        ''' <summary>Provides a generalized interface to READ a PROCESS-parameter for a device from
        ''' RAM or EEPROM by ID-Address (not the parameterID!)!!!
        ''' The reading-routine is build for the LOCAL-communication so the iParameterId must be the
        ''' relative address to access an element.</summary>
        ''' <returns>   
        ''' <para>ECommunicationError.ParameterNoReadAccess, ECommunicationError.InvalidParameterId))</para> 
        ''' <para>ECommunicationError.ERR_CMD_READ_VALUE_OUT_OF_RANGE</para>
        ''' <para>ECommunicationError.ERR_CMD_INVALID_RESPONSE</para>
        ''' <para>ECommunicationError.ERR_CMD_RESPONSE_NB_BYTES_NOK</para>
        ''' <para>ECommunicationError.ERR_COM_WRONG_RESPONSE_DATA</para>
        ''' <para>ECommunicationError.OK => (Provided in SCommunicationError.AffectedDataBytesOrElements)</para></returns>
        ''' <remarks>Do not use Read(aDeviceParameterBytes(), iParameterId, iBytesToRead) here.</remarks>
        Public Overrides Function Read(ByRef oVersion As System.Version, ByRef aReadData() As Byte, ByVal lAddress As Long, ByVal iBytesToRead As Integer) As SCommunicationError
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)
            Dim aPowerSupplyByteArray As New List(Of Byte())


            iStatus = Read(aPowerSupplyByteArray, oVersion)

            If iStatus.IsError() Then
                Return iStatus
            Else
                ' The total from Read equals the sum of the chunk lengths, so the chunks fill
                ' aReadData exactly, in table order.
                ReDim aReadData(iStatus.AffectedDataBytesOrElements - 1)

                Dim iPosition As Integer = 0

                For e01 As Integer = 0 To (aPowerSupplyByteArray.Count - 1)
                    aPowerSupplyByteArray(e01).CopyTo(aReadData, iPosition)
                    iPosition = iPosition + aPowerSupplyByteArray(e01).Length
                Next
                Return New SCommunicationError(ECommunicationError.OK, iStatus.AffectedDataBytesOrElements)
            End If
        End Function

        ''' <summary></summary>
        ''' <param name="aWriteData">array with bytes to write.</param>
        ''' <param name="lAddress">Important: Indexed Address.!</param>
        ''' <param name="iBytesToWrite"></param>
        ''' <returns></returns><remarks></remarks>
        Public Overrides Function Write(ByVal aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer) As SCommunicationError
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)
            Dim oPowerSupplyVersion As New Version

            ' Check dependency and define the version
            iStatus = GetVersion(ControlboxVersionInfo)
            If Not iStatus.IsError Then
                ShowVerboseDebugMessage("Write(): GetVersion(): " & ControlboxVersionInfo.FirmwareVersion.ToString, -1)
            End If

            iStatus = GetEEPROMParameterIDofVersion(ControlboxVersionInfo.FirmwareVersion.ToString, oPowerSupplyVersion)
            If iStatus.IsError Then
                Return iStatus
            End If

            Return Write(oPowerSupplyVersion, aWriteData, lAddress, iBytesToWrite)
        End Function

        ''' <summary></summary>
        ''' <param name="oVersion"></param>
        ''' <param name="aWriteData">array with bytes to write.</param>
        ''' <param name="lAddress">Important: Indexed Address.</param>
        ''' <param name="iBytesToWrite"></param>
        ''' <returns></returns><remarks></remarks>
        Public Overrides Function Write(ByVal oVersion As System.Version, ByVal aWriteData() As Byte, ByVal lAddress As Long, ByVal iBytesToWrite As Integer) As SCommunicationError
            Dim aPowerSupplyByteArray As New List(Of Byte())
            Dim iPosition As Integer = 0

            If Me.dicEEPROMParameter.ContainsKey(oVersion) Then
                Me.lstEEPROMParameterID = dicEEPROMParameter.Item(oVersion)

                ' Copy each data chunk of aWriteBytes to the aPowerSupplyBytes-container
                For Each SParameterID As KeyValuePair(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID) In Me.lstEEPROMParameterID
                    ' The flat array is cut into chunks in table order, so it must hold at least
                    ' the table's total size, 64 bytes for 1.0.0; a shorter array makes Array.Copy
                    ' throw. The resulting chunks are passed to the list overload with
                    ' bOverrideProduction False, so production data stays unchanged and error
                    ' records are zeroed.
                    Dim aParameterData(SParameterID.Value.Size - 1) As Byte
                    Array.Copy(aWriteData, iPosition, aParameterData, 0, SParameterID.Value.Size)
                    iPosition = iPosition + SParameterID.Value.Size
                    aPowerSupplyByteArray.Add(aParameterData)
                Next

                ' And now write the aPowerSupplyBytes to EEPROM
                Return Write(aPowerSupplyByteArray, oVersion, False)
            Else
                Return New SCommunicationError(ECommunicationError.INVALID_VERSION)
            End If
        End Function

        ''' <summary>This function will write all made process-data parameter into the HF module
        ''' once. </summary>
        ''' <param name="aWriteData">Complete new byte array for EEPROM. This array will be handled in a special way.</param>
        ''' <param name="bOverrideProduction"></param>
        ''' <returns></returns>
        ''' <remarks>All data must be handled at once.
        ''' This is required to verify if all data is available.</remarks>
        Public Overloads Function Write(ByRef aWriteData As List(Of Byte()), ByVal oVersion As Version, Optional ByVal bOverrideProduction As Boolean = False) As SCommunicationError
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)
            Dim bOverride As Boolean = False

            If Me.dicEEPROMParameter.ContainsKey(oVersion) Then
                iStatus = InitSerialInterfaceInternal()
                If iStatus.IsError Then
                    Return iStatus
                End If

                Me.lstEEPROMParameterID = dicEEPROMParameter.Item(oVersion)

                ' The list size is checked before anything is sent; a count matching neither form
                ' returns WRONG_EEPROM_DATA_SIZE.
                If (aWriteData.Count = Me.GetEEPROMParameterSize(True)) Then
                    bOverride = True
                ElseIf (aWriteData.Count = Me.GetEEPROMParameterSize(False)) Then
                    bOverride = False
                Else
                    Return New SCommunicationError(ECommunicationError.WRONG_EEPROM_DATA_SIZE)
                End If

                If bOverride Then
                    Dim e00 As Integer = 0
                    For Each SParId As KeyValuePair(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID) In Me.lstEEPROMParameterID
                        ' Parameter entries are always written. Production data is written only
                        ' when bOverrideProduction is True and otherwise stays as stored in the
                        ' unit. The list element at the same position is the one sent, so
                        ' aWriteData must follow the table order.
                        If (lstEEPROMParameterID.Item(SParId.Key).Kind = EParameterKind.Parameter) Or (bOverrideProduction = True And lstEEPROMParameterID.Item(SParId.Key).Kind = EParameterKind.ProductionData) Then
                            ' Write the parameter or production data to EEPROM
                            iStatus = Write(aWriteData(e00), SParId.Key, aWriteData(e00).Length, False)
                            If iStatus.IsError Then
                                Return iStatus
                            End If
                        ElseIf (lstEEPROMParameterID.Item(SParId.Key).Kind = EParameterKind.ErrorCode) Then
                            ' Reset Error codes
                            Dim aErrorCleanParameter(lstEEPROMParameterID.Item(SParId.Key).Size - 1) As Byte
                            For e01 As Integer = 0 To lstEEPROMParameterID.Item(SParId.Key).Size - 1
                                aErrorCleanParameter(e01) = 0
                            Next
                            ' Error-record entries, which include DRIVING_TIME, are overwritten
                            ' with zeros whatever the list holds at their position.
                            iStatus = Write(aErrorCleanParameter, SParId.Key, aErrorCleanParameter.Length, False)
                            If iStatus.IsError Then
                                Return iStatus
                            End If
                        End If
                        ' The index advances for every entry, written or skipped, so list
                        ' positions stay aligned with the table.
                        e00 = e00 + 1
                    Next
                Else
                    Dim e00 As Integer = 0
                    For Each SParId As KeyValuePair(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID) In Me.lstEEPROMParameterID
                        ' This form holds only parameter and production entries, in table order.
                        If (SParId.Value.Kind = EParameterKind.Parameter) Or (SParId.Value.Kind = EParameterKind.ProductionData) Then
                            If (SParId.Value.Kind = EParameterKind.Parameter) Or (bOverrideProduction = True) Then
                                iStatus = Write(aWriteData(e00), SParId.Key, aWriteData(e00).Length, False)
                                If iStatus.IsError Then
                                    Return iStatus
                                End If
                            End If
                            e00 = e00 + 1
                        End If
                    Next
                End If
                ' This is the status of the last write sent, so its byte count covers that entry
                ' only, not the whole table.
                Return iStatus
            Else
                Return New SCommunicationError(ECommunicationError.INVALID_VERSION)
            End If
        End Function

        ''' <summary>This function provides the ability to write to an parameter in EEPROM.
        ''' Be sure to set Id_address correctly; before using this function.</summary>
        ''' <param name="iParameterID">EEPROM address to write</param>
        ''' <param name="aWriteData">Byte to write to EEPROM.</param>
        ''' <returns>bytes real- written.</returns>
        ''' <remarks>All bytes in region must be write at once. This is required for data consistency
        ''' in file.</remarks>
        Public Overloads Function Write(ByVal iParameterID As Integer, ByVal aWriteData() As Byte, ByVal bFirstWrite As Boolean) As SCommunicationError
            Return Write(IControlBox.EnumParameterType.PARAMETER_GLOBAL, iParameterID, aWriteData, bFirstWrite)
        End Function
        ''' <summary>Provides a generalized interface to write parameter to EEPROM  by ID-Address.</summary>
        ''' <param name="oParameterType">Write a Parameter or EEPROM ?</param>
        ''' <param name="iParameterID">The relative ID-Address to access an element.</param>
        ''' <param name="aWriteData">Data to write.</param>
        ''' <returns></returns><remarks>May return :
        ''' 	<list type="bullet">
        ''' 		<item>ECommunicationError.ParameterNoWriteAccess</item>
        ''' 		<item>ECommunicationError.InvalidParameterId</item>
        ''' 		<item>ECommunicationError.ERR_COM_WRITE_ERROR</item>
        ''' 		<item>ECommunicationError.ERR_INVALID_RAM_ADRESS</item>
        ''' 		<item>SCommunicationError.AffectedDataBytesOrElements</item>
        ''' 	</list>
        ''' </remarks>
        Public Overrides Function Write(ByVal oParameterType As IControlBox.EnumParameterType, ByVal iParameterID As Integer, ByVal aWriteData() As Byte, ByVal bFirstWrite As Boolean) As SCommunicationError
            ' The byte count is taken from aWriteData.Length, so the whole array is sent as the
            ' value.
            Return Write(aWriteData, CType(iParameterID, EPowerConverterLOGICdriveEEPROM_ID), aWriteData.Length, bFirstWrite)
        End Function

        ''' <summary>Write a byte or page to the HF module.</summary>
        ''' <param name="aWriteData">Byte array containing the values to write. All values are aligned to start with addresses in a row - the correct bytes associated to the ID-Address will be written to EEPROM.</param>
        ''' <param name="iIDAddress">ID-Address of the module to be written to.</param>
        ''' <param name="iBytesToWrite">Byte count to be written</param>
        ''' <returns>Returns a SCommunicationError object that contains the status of the operation (see SCommunicationError class for more Details). If there's a value greate than 0 available, the data went conform and the value provides the amount of readen data.</returns>
        Public Overloads Function Write(ByVal aWriteData() As Byte, ByVal iIDAddress As EPowerConverterLOGICdriveEEPROM_ID, ByVal iBytesToWrite As Integer, ByVal bFirstWrite As Boolean) As SCommunicationError
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)
            Dim iAddress As Integer
            Dim iRamAddress As Long
            Dim aCommand() As Byte = New Byte(CMD_WRITE_ID_LENGTH - 1) {}
            Dim aResponse() As Byte = New Byte(CMD_ANSWER_WRITE_ID_OK_LENGTH - 1) {}

            Dim iWriteBytesCount As Integer = 0, iWriteBytesCountLast As Integer = 4

            ' Every table entry is 2 or 4 bytes, so for table IDs this loop runs once. An
            ' iBytesToWrite of 0 skips the loop and returns OK with a count of 0. aWriteData must
            ' hold at least iBytesToWrite bytes.
            For iRamAddress = iIDAddress To (iIDAddress + iBytesToWrite - 1) Step +4
                '' Do we wanna write full pages (4 bytes each or less?)

                iAddress = iBytesToWrite - iWriteBytesCount
                ' ReDim Preserve allocates a new 7-byte array and copies the two header bytes into
                ' it, so filling in the ID and data below never changes CMD_WRITE_ID. Without it,
                ' the assignments from index 2 on would run past the 2-byte header array.
                aCommand = CMD_WRITE_ID
                ReDim Preserve aCommand(CMD_WRITE_ID_LENGTH - 1)

                If iAddress < 4 Then
                    iWriteBytesCountLast = iAddress
                Else
                    iWriteBytesCountLast = 4
                End If

                ' Every frame carries 4 data bytes, and a shorter value is padded with zeros.
                ' Example: the 2-byte value AB CD for ID 6 is sent as 97 26 06 AB CD 00 00. The ID
                ' is stored in a single byte, so IDs must fit in 0 to 255.
                aCommand(2) = iIDAddress
                For e02 As Integer = 0 To 4 - 1
                    If ((iWriteBytesCountLast - e02) > 0) Then
                        aCommand(3 + e02) = aWriteData(iRamAddress - iIDAddress + e02)
                    Else
                        aCommand(3 + e02) = 0
                    End If
                Next
                iStatus = TransferData(aCommand, CMD_WRITE_ID_LENGTH, aResponse, CMD_ANSWER_WRITE_ID_OK_LENGTH, True)
                If (iStatus.IsError) Then
                    Return iStatus
                End If

                ' The OK answer and the error answer are both 4 bytes long (low nibble of 94).
                ' Byte 2 then decides the result: 00 counts the page as written, FF returns
                ' ERR_NOT_ALL_BYTES_WRITTEN with the raw answer attached, and anything else is an
                ' invalid response.
                If ((iStatus.AffectedDataBytesOrElements = CMD_ANSWER_WRITE_ID_OK_LENGTH) Or (iStatus.AffectedDataBytesOrElements = CMD_ANSWER_WRITE_ID_ERR_LENGTH)) Then
                    If ((aResponse(0) = CMD_ANSWER_WRITE_ID_OK(0)) _
 And (aResponse(1) = CMD_ANSWER_WRITE_ID_OK(1))) Then
                        If ((aResponse(2) = CMD_ANSWER_WRITE_ID_OK(2))) Then
                            iWriteBytesCount = iWriteBytesCount + iWriteBytesCountLast
                        ElseIf ((aResponse(2) = CMD_ANSWER_WRITE_ID_ERR(2))) Then
                            Return New SCommunicationError(ECommunicationError.ERR_NOT_ALL_BYTES_WRITTEN, New SCommunicationError.SErrorSpecifier(Of Byte())(aResponse))
                        Else
                            Return New SCommunicationError(ECommunicationError.ERR_CMD_INVALID_RESPONSE)
                        End If
                    Else
                        Return New SCommunicationError(ECommunicationError.ERR_CMD_INVALID_RESPONSE)
                    End If
                Else
                    Return New SCommunicationError(ECommunicationError.ERR_CMD_RESPONSE_NB_BYTES_NOK)
                End If
            Next
            Return New SCommunicationError(ECommunicationError.OK, iWriteBytesCount)

        End Function

        ''' <summary></summary>
        ''' <param name="eParameterType"></param>
        ''' <returns>Return value is always ECommunicationError.OK</returns>
        ''' <remarks>This functionality is not implemented for local devices - values direct to EEPROM.</remarks>
        Public Overrides Function SingleParameterCommit(ByVal eParameterType As IControlBox.EnumParameterType) As SCommunicationError
            Return New SCommunicationError(ECommunicationError.OK)
        End Function
        ''' <summary></summary>
        ''' <param name="eParameterType"></param>
        ''' <param name="oCommitError"></param>
        ''' <returns>Return value is always ECommunicationError.OK</returns>
        ''' <remarks>This functionality is not implemented for local devices - values direct to EEPROM.</remarks>
        Public Overrides Function SingleParameterCommit(ByVal eParameterType As IControlBox.EnumParameterType, ByRef oCommitError As ControlBoxXCP.EnumXCPCommitError) As SCommunicationError
            Return New SCommunicationError(ECommunicationError.OK)
        End Function


        ''' <summary>
        ''' Maps a firmware version string to the key of its EEPROM table. The first range in
        ''' lstSupportedFWVersions that contains the version wins, so overlapping ranges must be
        ''' ordered with care. Example: "1.4.2" lies between 1.0.0 and the maximum and yields
        ''' Version(1, 0, 0). A two-part "1.0" has an unset build of -1, compares below 1.0.0 and
        ''' gives INVALID_VERSION. A string that is not a two- to four-part version makes New
        ''' Version throw instead of returning a status.
        ''' </summary>
        Private Function GetEEPROMParameterIDofVersion(ByVal vVersion As String, ByRef vConfigVersion As Version) As SCommunicationError
            Dim vFWVersion As Version = New Version(vVersion)
            For Each oVersion As sVersionsMinMax In lstSupportedFWVersions
                If ((vFWVersion <= oVersion.highestSupportedVersion) And (oVersion.lowestSupportedVersion <= vFWVersion)) Then
                    vConfigVersion = oVersion.configMajorVersion
                    Return New SCommunicationError(ECommunicationError.OK)
                End If
            Next
            Return New SCommunicationError(ECommunicationError.INVALID_VERSION)
        End Function

        ''' <summary>
        ''' Counts entries, not bytes. For the 1.0.0 table this is 22 with error records and 17
        ''' without.
        ''' </summary>
        Private Function GetEEPROMParameterSize(ByVal bErrorCodes As Boolean) As Integer
            Dim iEepromParameterCount As Integer = 0
            For Each SParId As KeyValuePair(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID) In Me.lstEEPROMParameterID
                If SParId.Value.Kind = EParameterKind.Parameter Then
                    iEepromParameterCount = iEepromParameterCount + 1
                ElseIf SParId.Value.Kind = EParameterKind.ProductionData Then
                    iEepromParameterCount = iEepromParameterCount + 1
                ElseIf (SParId.Value.Kind = EParameterKind.ErrorCode) And bErrorCodes Then
                    iEepromParameterCount = iEepromParameterCount + 1
                End If
            Next
            Return iEepromParameterCount
        End Function

        ''' <summary>Verifies the complete parameter space of EEPROM with the given data in the array.</summary>
        ''' <param name="aDataArrayToVerify">Byte array of data to verify.</param>
        ''' <returns></returns>
        ''' <remarks>The verification will be done with the reserverd parameters.</remarks>
        Public Function Verify(ByVal aDataArrayToVerify() As Byte) As SCommunicationError
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)
            Dim oFirmwareVersion As New Version

            ' Check dependency and define the version
            iStatus = GetVersion(ControlboxVersionInfo)
            ' A failed GetVersion ends Verify here with that error.
            If Not iStatus.IsError Then
                ShowVerboseDebugMessage("Verify(): GetVersion(): " & ControlboxVersionInfo.FirmwareVersion.ToString, -1)
            Else : Return iStatus
            End If

            iStatus = GetEEPROMParameterIDofVersion(ControlboxVersionInfo.FirmwareVersion.ToString, oFirmwareVersion)
            If iStatus.IsError Then
                Return iStatus
            End If

            Return Verify(oFirmwareVersion, aDataArrayToVerify)
        End Function

        ''' <summary>Verifies the complete parameter space of EEPROM with the given data in the array.</summary>
        ''' <param name="oVersion"></param>
        ''' <param name="aDataArrayToVerify">Byte array of data to verify.</param>
        ''' <returns></returns>
        ''' <remarks>The verification will be done with the reserverd parameters.</remarks>
        Public Function Verify(ByVal oVersion As System.Version, ByVal aDataArrayToVerify() As Byte) As SCommunicationError
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)
            Dim iDataCounter As Integer = 0
            Dim iBlockCounter As Integer = 0
            Dim aEEPROMParameterList As List(Of Byte()) = New List(Of Byte())

            If Not dicEEPROMParameter.ContainsKey(oVersion) Then
                Return New SCommunicationError(ECommunicationError.INVALID_VERSION)
            End If

            ' Read also selects this version's table into lstEEPROMParameterID, so the loop below
            ' walks the same table order the list was read with.
            iStatus = Me.Read(aEEPROMParameterList, oVersion)
            If iStatus.IsError Then
                Return iStatus
            End If

            For Each SParId As KeyValuePair(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID) In Me.lstEEPROMParameterID
                ' The flat array is split in table order as in Write, so it must hold at least the
                ' table's total size. Every entry consumes its bytes, but only VerifyNeeded
                ' entries are compared. In 1.0.0 these are the twelve 2-byte parameters;
                ' production data and error records are skipped.
                Dim aDataArray(SParId.Value.Size - 1) As Byte

                Array.Copy(aDataArrayToVerify, iDataCounter, aDataArray, 0, SParId.Value.Size)
                iDataCounter = iDataCounter + SParId.Value.Size

                If SParId.Value.VerifyNeeded = EParameterIDVerifyNeeded.Yes Then
                    ' Lengths match by construction here, so ArrayCompare fails only on differing
                    ' content.
                    If Not ArrayCompare(aEEPROMParameterList.Item(iBlockCounter), aDataArray) Then
                        Return New SCommunicationError(ECommunicationError.ERR_EEPROM_WRONG_VERIFICATION)
                    End If
                End If
                iBlockCounter = iBlockCounter + 1
            Next

            'PowerSupply VAlidation OK
            Return iStatus
        End Function

        ''' <summary>Verifies the complete parameter space of EEPROM with the given data in the array.</summary>
        ''' <param name="oVersion"></param>
        ''' <param name="aDataArrayToVerify">Byte array of data to verify.</param>
        ''' <returns></returns>
        ''' <remarks>The verification will be done with the reserverd parameters.</remarks>
        Public Function Verify(ByVal oVersion As System.Version, ByVal aDataArrayToVerify As List(Of Byte())) As SCommunicationError
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)
            Dim iCounter As Integer = 0
            Dim aeepromParameters As List(Of Byte()) = New List(Of Byte())

            If Not dicEEPROMParameter.ContainsKey(oVersion) Then
                Return New SCommunicationError(ECommunicationError.INVALID_VERSION)
            End If

            iStatus = Me.Read(aeepromParameters, oVersion)
            If iStatus.IsError Then
                Return iStatus
            End If

            For Each SParId As KeyValuePair(Of EPowerConverterLOGICdriveEEPROM_ID, SParameterID) In Me.lstEEPROMParameterID
                If SParId.Value.VerifyNeeded = EParameterIDVerifyNeeded.Yes Then
                    ' aDataArrayToVerify needs an element for every table position up to the last
                    ' entry that needs verifying, which is index 21 in 1.0.0. A shorter list
                    ' throws ArgumentOutOfRangeException.
                    If Not ArrayCompare(aeepromParameters(iCounter), aDataArrayToVerify(iCounter)) Then
                        Return New SCommunicationError(ECommunicationError.ERR_EEPROM_WRONG_VERIFICATION)
                    End If
                End If
                iCounter = iCounter + 1
            Next
            'Return End Verification is OK
            Return iStatus
        End Function

        ''' <summary>Gets the time base (complete operationtime of the driver) of the driver into iOperationTime.</summary>
        ''' <param name="iOperationTime">The total operation time of the power supply. Do not confuse with "driving time", which remains on 0 in master source code (current HECB source).</param>
        ''' <returns>This SCommunicationError.OK if all parameter size is wrote.</returns>
        ''' <remarks>DEPRECATED.</remarks>
        ''' 
        Public Function GetOperationTime(ByRef iOperationTime As UInt32) As SCommunicationError
            Dim iStatus As New SCommunicationError(ECommunicationError.OK)
            Dim aCmdTimeBaseOperationTime() As Byte = New Byte(CMD_TIMEBASE_OPERATION_TIME_LENGTH - 1) {}
            Dim aAnswerTimeBaseOperationTime() As Byte = New Byte(CMD_ANSWER_TIMEBASE_OPERATION_TIME_LENGTH - 1) {}
            Dim aTimeBaseOperationTime() As Byte = New Byte(3) {}
            Dim iBackupRetries As Integer = iTransferRetriesData

            iStatus = InitSerialInterfaceInternal()

            If iStatus.IsError Then
                Return iStatus
            End If

            Array.Copy(CMD_TIMEBASE_OPERATION_TIME, aCmdTimeBaseOperationTime, CMD_TIMEBASE_OPERATION_TIME.Length)

            Try
                ' iTransferRetriesData is an instance member. It is set to 3 for this request only
                ' and restored in Finally, which also runs on the early Return and on exceptions.
                iTransferRetriesData = 3
                iStatus = TransferData(aCmdTimeBaseOperationTime, aCmdTimeBaseOperationTime.Length, aAnswerTimeBaseOperationTime, aAnswerTimeBaseOperationTime.Length, True)

                If iStatus.IsError Then
                    Return iStatus
                End If
            Finally
                iTransferRetriesData = iBackupRetries
            End Try

            ' If the transfer itself fails, iOperationTime is left unchanged; on a wrong answer
            ' length it is set to 0. Bytes 2 to 5 of the 6-byte answer carry the value most
            ' significant first: 96 0F 00 00 01 2C gives &H12C = 300. The Array.Reverse below
            ' relies on BitConverter running little-endian.
            If iStatus.AffectedDataBytesOrElements <> CMD_ANSWER_TIMEBASE_OPERATION_TIME_LENGTH Then
                iOperationTime = 0
                Return New SCommunicationError(ECommunicationError.ERR_CMD_RESPONSE_NB_BYTES_NOK)
            End If

            ' Only if we received the right count of answer bytes copy the answer array to the cluster array aTimeBaseOperationTime beginning on position 2
            Array.Copy(aAnswerTimeBaseOperationTime, 2, aTimeBaseOperationTime, 0, 4)

            ' Reverse the array because BitConverter store the bytes in the wrong direction
            Array.Reverse(aTimeBaseOperationTime)

            ' Convert Byte array to UInt32
            iOperationTime = BitConverter.ToUInt32(aTimeBaseOperationTime, 0)
            Return iStatus
        End Function

        Public Function SetParameterVersion(ByVal oVersion As Version) As Boolean
            ' The serial interface is set up first. If that fails, or the version has no table,
            ' False is returned and the current table is kept.
            If InitSerialInterfaceInternal.IsError Then
                Return False
            End If
            If Me.dicEEPROMParameter.ContainsKey(oVersion) Then
                Me.ParameterIDList = dicEEPROMParameter(oVersion)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The same reference, including both Nothing, counts as equal. Exactly one Nothing throws
        ''' on the length check.
        ''' </summary>
        Private Function ArrayCompare(ByVal aArray1 As Byte(), ByVal aArray2 As Byte()) As Boolean

            Dim iCounter As Integer = 0
            If aArray1 Is aArray2 Then
                Return True
            End If
            If aArray1.Length <> aArray2.Length Then
                Return False
            End If
            For Each elem As Byte In aArray1
                If elem <> aArray2(iCounter) Then
                    Return False
                End If
                iCounter = iCounter + 1
            Next
            Return True
        End Function


    End Class
End Namespace
