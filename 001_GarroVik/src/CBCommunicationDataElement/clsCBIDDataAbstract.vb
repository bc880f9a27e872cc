' Builds the lookup table that describes how each identification-data item read from a control box
' is sized, decoded and shown as text. The private constructor stores the session, creates one
' dictionary keyed by ECBIDData, and adds one clsCBIDDataElement per key. Each element carries a
' byte length, flags, an optional parse delegate or enum-translation function, and a display
' template. Templates select bytes with markers such as {2+1}, repeat a record pattern over a byte
' range with R, and apply a spreadsheet-style expression in [[...]] where ?? is the selected
' value. The ID_DATA_LAYOUTS symbol decides whether some entries get a parser or translator
' attached; the key and byte length stay the same either way.
#Region "Imports"

Imports System.ComponentModel
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.SystemCombinationSpecification

#End Region 'Imports

Namespace CBCommunicationDataElement
Partial Public Class clsCBIDData
    Inherits clsCBIDDataAbstract

#Region "Construction and Initializing"

    ''' <summary>
    ''' Private, so only code inside clsCBIDData can create an instance. SessionData is assigned
    ''' before the table is built, so anything that reads the session while the table exists already
    ''' sees it. Every element is built with the same positional order: key, byte length, two flags,
    ''' parse delegate, translation function, display template, sample text, fallback text, then up
    ''' to three more flags. Trailing arguments are optional and left out with bare commas. Each run
    ''' of this constructor replaces the dictionary, so no entries from an earlier table survive.
    ''' </summary>
    Private Sub New(ByVal oSessionData As ObjectData.ISessionData)
        ' Initializing
        SessionData = oSessionData

        ' A fresh Dictionary with the default comparer. Dictionary.Add throws ArgumentException
        ' when a key is already present. A new item therefore needs its own ECBIDData value, or
        ' construction fails on that line. Enumeration order of a Dictionary is not guaranteed, so
        ' code must look entries up by key and not by the order in which they are added here.
        dicControlboxIDDataElement = New Dictionary(Of ECBIDData, clsCBIDDataElement)

        ' The key is passed twice: once as the dictionary key and once to the element, so an
        ' element taken out of the table still knows which item it describes. The template reads
        ' as: byte 0, a dot, byte 1, a dot, then bytes 2 and 3 taken together as one value. Four
        ' bytes are needed for that, which matches the length of 4.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxSoftwareVersion, New clsCBIDDataElement(ECBIDData.ControlboxSoftwareVersion, 4, False, True, Nothing, Nothing, "Vers. {0}.{1}.{2+1}"))
        ' Same four-byte version layout and template as the software version above. If the layout
        ' of one changes, its length and template must change together.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxSoftwareCompiledVersion, New clsCBIDDataElement(ECBIDData.ControlboxSoftwareCompiledVersion, 4, False, True, Nothing, Nothing, "Vers. {0}.{1}.{2+1}"))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxCommandSpecificationVersion, New clsCBIDDataElement(ECBIDData.ControlboxCommandSpecificationVersion, 4, False, True, Nothing, Nothing, "Vers. {0}.{1}.{2+1}"))
        ' Two bytes read as one value with an h suffix. Like the other entries whose text carries
        ' an h or 0x marker, it passes True as the last argument. An all-ones value would appear
        ' as FFFFh, as the sample text of the fault-code entry further down shows.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxHardwareVersion, New clsCBIDDataElement(ECBIDData.ControlboxHardwareVersion, 2, False, True, Nothing, Nothing, "{0+1}h", "", "", False, False, True))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxConnDevIntSoftwareVersion, New clsCBIDDataElement(ECBIDData.ControlboxConnDevIntSoftwareVersion, 4, False, True, Nothing, Nothing, "Vers. {0}.{1}.{2+1}"))
        ' Two single bytes, each printed on its own. Bytes 3 and 7 would give "Vers. 3.7". The
        ' two-byte length leaves no room for a third part.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxConnDevIntSpecVersion, New clsCBIDDataElement(ECBIDData.ControlboxConnDevIntSpecVersion, 2, False, True, Nothing, Nothing, "Vers. {0}.{1}"))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxActuatorDatabaseVersion, New clsCBIDDataElement(ECBIDData.ControlboxActuatorDatabaseVersion, 2, False, True, Nothing, Nothing, "Vers. {0}.{1}"))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxHandsetFunctionsDatabase, New clsCBIDDataElement(ECBIDData.ControlboxHandsetFunctionsDatabase, 2, False, True, Nothing, Nothing, "Vers. {0}.{1}"))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxHandsetLanguagesDatabase, New clsCBIDDataElement(ECBIDData.ControlboxHandsetLanguagesDatabase, 2, False, True, Nothing, Nothing, "Vers. {0}.{1}"))
        ' Both bytes are read as one value after the fixed label.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxGeoLimitsSecretLevel, New clsCBIDDataElement(ECBIDData.ControlboxGeoLimitsSecretLevel, 2, False, True, Nothing, Nothing, "SecretLevel {0+1}"))
        ' Six bytes are fetched, but the template refers only to bytes 4 and 5. Bytes 0 to 3 are
        ' not referenced by this template.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxGeoLimitsSecretLevelMSAAsB, New clsCBIDDataElement(ECBIDData.ControlboxGeoLimitsSecretLevelMSAAsB, 6, False, True, Nothing, Nothing, "SecretLevel {4+1}"))
        ' Four-byte version layout, identical to the one used for the software versions, for both
        ' configuration data structure items.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxGeoLimitsConfigurationDataStructure, New clsCBIDDataElement(ECBIDData.ControlboxGeoLimitsConfigurationDataStructure, 4, False, True, Nothing, Nothing, "Vers. {0}.{1}.{2+1}"))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxActuatorConfigurationDataStructure, New clsCBIDDataElement(ECBIDData.ControlboxActuatorConfigurationDataStructure, 4, False, True, Nothing, Nothing, "Vers. {0}.{1}.{2+1}"))
#If ID_DATA_LAYOUTS Then
        ' Whichever branch of the #If compiles, the key and the 16-byte length are the same, so
        ' only the decoding of the item differs between builds. The fourth argument here is False,
        ' as on the other text-like and production items in this table.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxProductionData, New clsCBIDDataElement(ECBIDData.ControlboxProductionData, 16, False, False, AddressOf parseProductionData, Nothing, "", "", "", False, True))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxProductionData, New clsCBIDDataElement(ECBIDData.ControlboxProductionData, 16, False, False, Nothing, Nothing, "", "", "", False, True))
#End If
        ' Two bytes are printed as a plain number. No translation into on or off is attached, so
        ' the raw value is what the user sees.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxCANTerminationEnabled, New clsCBIDDataElement(ECBIDData.ControlboxCANTerminationEnabled, 2, False, True, Nothing, Nothing, "{0+1}"))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxDaisyChainTerminationEnabled, New clsCBIDDataElement(ECBIDData.ControlboxDaisyChainTerminationEnabled, 2, False, True, Nothing, Nothing, "{0+1}"))
        ' Four bytes split into two 16-bit values separated by a slash: bytes 0–1 and bytes 2–3.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxBootloaderVersion, New clsCBIDDataElement(ECBIDData.ControlboxBootloaderVersion, 4, False, True, Nothing, Nothing, "{0+1} / {2+1}"))
        ' the box's bootloader version (major, minor, build in bytes 2-3), as the bootloader-version reads take it
        dicControlboxIDDataElement.Add(ECBIDData.BOOTLOADER_VERSION, New clsCBIDDataElement(ECBIDData.BOOTLOADER_VERSION, 4, False, True, Nothing, Nothing, "Vers. {0}.{1}.{2+1}"))
        ' No template or texts are given. What this item shows is left entirely to the defaults of
        ' clsCBIDDataElement.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxSyncPRHandshakeState, New clsCBIDDataElement(ECBIDData.ControlboxSyncPRHandshakeState, 1, False, True, Nothing, Nothing))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxSyncPRrevCounterState, New clsCBIDDataElement(ECBIDData.ControlboxSyncPRrevCounterState, 1, False, True, Nothing, Nothing))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxDaisyChainConnectorCalibrated, New clsCBIDDataElement(ECBIDData.ControlboxDaisyChainConnectorCalibrated, 2, False, True, Nothing, AddressOf parseBranding, "{0+1}", , , False, True))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxConnectorShortCircuited, New clsCBIDDataElement(ECBIDData.ControlboxConnectorShortCircuited, 1, False, True, Nothing, Nothing))
        ' Each of the 30 bytes is passed through CHAR, so the value is shown as a 30-character
        ' string built byte by byte. The ninth argument, "N/A (not set)", is the text this entry
        ' supplies for a value it cannot show; the eighth argument is skipped with an empty comma.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxArticlePartNumber, New clsCBIDDataElement(ECBIDData.ControlboxArticlePartNumber, 30, False, False, Nothing, Nothing, "{0+0R30}[[CHAR(??)]]", , "N/A (not set)"))
#If ID_DATA_LAYOUTS Then
        ' In the layout build, the raw value is converted with CUInt before TranslateEnum looks it
        ' up. CUInt raises OverflowException for any value outside 0 to 4294967295. Without the
        ' layout symbol, the two bytes are printed as a number.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxSerialNumber, New clsCBIDDataElement(ECBIDData.ControlboxSerialNumber, 2, False, True, Nothing, Function(value) TranslateEnum(Of SerialNumber)(CUInt(value)), "{0+1}"))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxSerialNumber, New clsCBIDDataElement(ECBIDData.ControlboxSerialNumber, 2, False, True, Nothing, Nothing, "{0+1}"))
#End If

        ' 18 bytes: sixteen single table bytes, then two checksum bytes on a second line. The
        ' break is vbCr alone, while most multi-line templates in this table use vbCrLf. The
        ' highest byte index, 17, is the last byte of the 18-byte length.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxVersionInfoBlock, New clsCBIDDataElement(ECBIDData.ControlboxVersionInfoBlock, 18, False, True, Nothing, Nothing, "Table={0+0},{1+0},{2+0},{3+0},{4+0},{5+0},{6+0},{7+0},{8+0},{9+0},{10+0},{11+0},{12+0},{13+0},{14+0},{15+0}" & vbCr & "Checksum={16+0},{17+0}", , , False, False, True))
        ' Same 16-plus-2 byte table-and-checksum layout as the version info block.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxDeviceInfoBlock, New clsCBIDDataElement(ECBIDData.ControlboxDeviceInfoBlock, 18, False, True, Nothing, Nothing, "Table={0+0},{1+0},{2+0},{3+0},{4+0},{5+0},{6+0},{7+0},{8+0},{9+0},{10+0},{11+0},{12+0},{13+0},{14+0},{15+0}" & vbCr & "Checksum={16+0},{17+0}", , , False, False, True))
        ' Same character-by-character rendering as the article number, over 36 bytes.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxPCBA, New clsCBIDDataElement(ECBIDData.ControlboxPCBA, 36, False, False, Nothing, Nothing, "{0+0R36}[[CHAR(??)]]", , "N/A (not set)"))
        ' 16 bytes shown as characters, with the same fallback text.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxPCBASerialNumber, New clsCBIDDataElement(ECBIDData.ControlboxPCBASerialNumber, 16, False, False, Nothing, Nothing, "{0+0R16}[[CHAR(??)]]", , "N/A (not set)"))
        ' A single byte printed as is. "N/A (not set)" is supplied as this entry's fallback text.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1CircuitMeasureDecisionHold, New clsCBIDDataElement(ECBIDData.Actuator1CircuitMeasureDecisionHold, 1, False, True, Nothing, Nothing, "{0}", , "N/A (not set)"))

        ' Ten bytes: eight data bytes on the first line and two checksum bytes on the second. The
        ' last flag is True, as on the other raw byte-table entries.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1CircuitMeasureStatistics, New clsCBIDDataElement(ECBIDData.Actuator1CircuitMeasureStatistics, 10, False, True, Nothing, Nothing, "Data={0+0},{1+0},{2+0},{3+0},{4+0},{5+0},{6+0},{7+0}" & vbCr & "Checksum={8+0},{9+0}", , "N/A (not set)", False, False, True))
        ' Four 16-bit values: down average, down maximum, up average and up maximum. Each is
        ' scaled by 2^(-10). A raw 2048 gives 2048/1024 = 2 A, and 512 gives 0.5 A. The same
        ' template is reused for the controller and actuator statistics below.
        dicControlboxIDDataElement.Add(ECBIDData.HandsetCircuitMeasureStatistics, New clsCBIDDataElement(ECBIDData.HandsetCircuitMeasureStatistics, 8, True, True, Nothing, Nothing, "down_avg = {0+1}[[*2^(-10)]] [A]" & vbCr & "down_max = {2+1}[[*2^(-10)]] [A]" & vbCr & "up_avg = {4+1}[[*2^(-10)]] [A]" & vbCr & "up_max = {6+1}[[*2^(-10)]] [A]", , , False, True))
        dicControlboxIDDataElement.Add(ECBIDData.ControllerCircuitMeasureStatistics, New clsCBIDDataElement(ECBIDData.ControllerCircuitMeasureStatistics, 8, True, True, Nothing, Nothing, "down_avg = {0+1}[[*2^(-10)]] [A]" & vbCr & "down_max = {2+1}[[*2^(-10)]] [A]" & vbCr & "up_avg = {4+1}[[*2^(-10)]] [A]" & vbCr & "up_max = {6+1}[[*2^(-10)]] [A]", , , False, True))
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorCircuitMeasureStatistics, New clsCBIDDataElement(ECBIDData.ActuatorCircuitMeasureStatistics, 8, True, True, Nothing, Nothing, "down_avg = {0+1}[[*2^(-10)]] [A]" & vbCr & "down_max = {2+1}[[*2^(-10)]] [A]" & vbCr & "up_avg = {4+1}[[*2^(-10)]] [A]" & vbCr & "up_max = {6+1}[[*2^(-10)]] [A]", , , False, True))
        ' The R20 suffix repeats the two-byte record pattern over all 20 bytes, giving ten
        ' records, and one text line is produced per record. Each value is scaled by 2^(-10),
        ' rounded to two places and formatted "0.00". The sample text is what all-ones bytes give:
        ' 65535/1024 = 63.999…, rounded to 64.00. A raw 1536 shows as 1.50.
        dicControlboxIDDataElement.Add(ECBIDData.HandsetCurrentValue, New clsCBIDDataElement(ECBIDData.HandsetCurrentValue, 20, True, True, Nothing, Nothing, "{0+1R20}[[""Chan ***: current="" & Text(Round(??{0+1}*2^(-10);2);""0.00"") & "" [A]"" & CHAR(13) & CHAR(10)]]", "Chan ***: current=64,00 [A]" & vbCrLf, "Chan ***: -" & vbCrLf, True, True))
        ' Eight-byte records over 80 bytes give ten records. Each record holds four 16-bit values
        ' at offsets 0, 2, 4 and 6, all scaled by 2^(-10). The four figures in the sample text are
        ' each 65535/1024 rounded to 64.00.
        dicControlboxIDDataElement.Add(ECBIDData.HandsetCircuitMeasureStatisticsExt, New clsCBIDDataElement(ECBIDData.HandsetCircuitMeasureStatisticsExt, 80, True, True, Nothing, Nothing, "{0+7R80}[[""Chan ***: down_avg="" & Text(Round(??{0+1}*2^(-10);2);""0.00"") & ""; down_max="" & Text(Round(??{2+1}*2^(-10);2);""0.00"") & ""; up_avg="" & Text(Round(??{4+1}*2^(-10);2);""0.00"") & ""; up_max="" & Text(Round(??{6+1}*2^(-10);2);""0.00"") & "" [A]"" & CHAR(13) & CHAR(10)]]", "Chan ***: down_avg=64,00; down_max=64,00; up_avg=64,00; up_max=64,00 [A]" & vbCrLf, "Chan ***: -" & vbCrLf, True, True))
        ' Four bytes: two 16-bit lifetime averages with the same 2^(-10) scaling, one per line.
        dicControlboxIDDataElement.Add(ECBIDData.ControllerCircuitMeasureStatisticsLifeTime, New clsCBIDDataElement(ECBIDData.ControllerCircuitMeasureStatisticsLifeTime, 4, True, True, Nothing, Nothing, "lifetime_down_avg = {0+1}[[*2^(-10)]] [A]" & vbCr & "lifetime_up_avg = {2+1}[[*2^(-10)]] [A]", , , False, True))
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1CircuitMeasureStatisticsLifeTime, New clsCBIDDataElement(ECBIDData.Actuator1CircuitMeasureStatisticsLifeTime, 4, True, True, Nothing, Nothing, "lifetime_down_avg = {0+1}[[*2^(-10)]] [A]" & vbCr & "lifetime_up_avg = {2+1}[[*2^(-10)]] [A]", , , False, True))
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorCircuitMeasureStatisticsLifeTime, New clsCBIDDataElement(ECBIDData.ActuatorCircuitMeasureStatisticsLifeTime, 4, True, True, Nothing, Nothing, "lifetime_down_avg = {0+1}[[*2^(-10)]] [A]" & vbCr & "lifetime_up_avg = {2+1}[[*2^(-10)]] [A]", , , False, True))
        ' Four-byte records over 40 bytes give ten records. Each record has two 16-bit averages
        ' scaled like the other current values.
        dicControlboxIDDataElement.Add(ECBIDData.HandsetCircuitMeasureStatisticsLifeTimeExt, New clsCBIDDataElement(ECBIDData.HandsetCircuitMeasureStatisticsLifeTimeExt, 40, True, True, Nothing, Nothing, "{0+3R40}[[""Chan ***: lifetime_down_avg = "" & Text(Round(??{0+1}*2^(-10);2);""0.00"") & "" [A]; lifetime_up_avg = "" & Text(Round(??{2+1}*2^(-10);2);""0.00"") & "" [A]"" & CHAR(13) & CHAR(10)]]", "Chan ***: lifetime_down_avg = 64,00 [A]; lifetime_up_avg = 64,00 [A]" & vbCrLf, "Chan ***: -" & vbCrLf, True, True)) 'OAS-69, OAS-60
        ' The translator converts the single byte with CUInt and looks it up in the accessory
        ' handset-type enum. The "{0}" template then shows the translated result.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxHandsetType, New clsCBIDDataElement(ECBIDData.ControlboxHandsetType, 1, False, True, Nothing, Function(value) TranslateEnum(Of Global.GarroVik.Communication.UART.Accessory.DataTypes.EHandsetType)(CUInt(value)), "{0}"))
        dicControlboxIDDataElement.Add(ECBIDData.HandsetInstalledSoftwareVersion, New clsCBIDDataElement(ECBIDData.HandsetInstalledSoftwareVersion, 2, False, True, Nothing, Nothing, "{0+1}"))
        dicControlboxIDDataElement.Add(ECBIDData.HandsetCompiledSoftwareVersion1, New clsCBIDDataElement(ECBIDData.HandsetCompiledSoftwareVersion1, 1, False, True, Nothing, Nothing))
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1CompiledSoftwareVersion1, New clsCBIDDataElement(ECBIDData.Actuator1CompiledSoftwareVersion1, 1, False, True, Nothing, Nothing))
        ' An empty template, unlike the entries that pass no template at all. The bootloader reset
        ' and watchdog counters both use it.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxBootloaderNumberOfResets, New clsCBIDDataElement(ECBIDData.ControlboxBootloaderNumberOfResets, 1, False, True, Nothing, Nothing, ""))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxBootloaderWatchdogResets, New clsCBIDDataElement(ECBIDData.ControlboxBootloaderWatchdogResets, 1, False, True, Nothing, Nothing, ""))
        ' Two bytes read as one count.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxBootloaderNoOfActuatorFailures1, New clsCBIDDataElement(ECBIDData.ControlboxBootloaderNoOfActuatorFailures1, 2, False, True, Nothing, Nothing, "{0+1}", , , False, True))
        ' The expression turns a 4-byte seconds count into days and hh:mm:ss. Int(??/86400) gives
        ' the days. Mod by 86400, then /3600, gives the hours. Mod by 3600, then /60, gives the
        ' minutes. Mod by 60 gives the seconds. For 90061: 1 day, then 3661 s left, which gives 01
        ' h, then 61 s left, which gives 01 min and 01 s. The result is "1 days 01:01:01".
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxMainFirmwareReleaseDate, New clsCBIDDataElement(ECBIDData.ControlboxMainFirmwareReleaseDate, 4, False, True, Nothing, Nothing, "{0+3}[[Int(??/86400) & "" days "" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]", , , False, True))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxMainFirmwareLifetime, New clsCBIDDataElement(ECBIDData.ControlboxMainFirmwareLifetime, 4, False, True, Nothing, Nothing, "{0+3}[[Int(??/86400) & "" days "" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]", , , False, True))
        ' A single byte printed with °C and no scaling. The CPU-board temperature uses the same
        ' template.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxMCUTemperature, New clsCBIDDataElement(ECBIDData.ControlboxMCUTemperature, 1, False, True, Nothing, Nothing, "{0} °C"))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxCPUBoardTemperature, New clsCBIDDataElement(ECBIDData.ControlboxCPUBoardTemperature, 1, False, True, Nothing, Nothing, "{0} °C"))

        ' One byte scaled by 2^(-2), that is divided by 4. A raw 50 shows as 12.5 V (DC), and 255
        ' gives 63.75.
        dicControlboxIDDataElement.Add(ECBIDData.Energy_selfsupply_5V, New clsCBIDDataElement(ECBIDData.Energy_selfsupply_5V, 1, False, True, Nothing, Nothing, "{0+0}[[*2^(-2)]] V (DC)"))

        ' Two 16-bit counts, downwards and upwards, each on its own line.
        dicControlboxIDDataElement.Add(ECBIDData.EnergyPowerOnDetection, New clsCBIDDataElement(ECBIDData.EnergyPowerOnDetection, 4, False, True, Nothing, Nothing, "downwards={0+1}" & vbCrLf & "upwards={2+1}", , , False, True))

        ' Two bytes read as one runtime value, without scaling.
        dicControlboxIDDataElement.Add(ECBIDData.EnergyRuntime, New clsCBIDDataElement(ECBIDData.EnergyRuntime, 2, False, True, Nothing, Nothing, "{0+1}"))

        ' Five bytes. Byte 0 is a count, and bytes 1 to 4 are a seconds value rendered with the
        ' same days/hh:mm:ss expression as the firmware lifetime. A 1 followed by 3600 gives
        ' "Power-ons at low-temp=1" and "0 days 01:00:00".
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxResetRecord_MEU, New clsCBIDDataElement(ECBIDData.ControlboxResetRecord_MEU, 5, False, True, Nothing, Nothing, "Power-ons at low-temp={0+0}" & vbCrLf & "Last time={1+3}[[Int(??/86400) & "" days "" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]"))

#If ID_DATA_LAYOUTS Then
        ' The layout build translates the single byte through an enum after CUInt; the other build
        ' prints the byte as is.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1ConfiguratorType, New clsCBIDDataElement(ECBIDData.Actuator1ConfiguratorType, 1, False, True, Nothing, Function(value) TranslateEnum(Of SpindleConfiguratorType)(CUInt(value)), "{0}"))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1ConfiguratorType, New clsCBIDDataElement(ECBIDData.Actuator1ConfiguratorType, 1, False, True, Nothing, Nothing, "{0}"))
#End If

        ' Four-byte records over 40 bytes give ten lines, each showing the total time as days and
        ' hh:mm:ss. The sample text is the all-ones value 4294967295 s: 49710 days (4294944000 s),
        ' 23295 s left, which gives 06 h, 1695 s left, which gives 28 min and 15 s.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxBootloaderLifetimeSinceTotalReset, New clsCBIDDataElement(ECBIDData.ControlboxBootloaderLifetimeSinceTotalReset, 40, False, True, Nothing, Nothing, "{0+3R40}[[""Chan ***: "" & ""Total: "" & Int(??{0+3}/86400) & "" days "" & Text(Int(Mod(??{0+3};86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??{0+3};86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??{0+3};86400);3600);60);""00"") & CHAR(13) & CHAR(10)]]", "Chan ***: Total: 49710 days 06:28:15" & vbCrLf, "Chan ***: -" & vbCrLf, True, True))
        ' Same record layout and arithmetic as the total lifetime. Only the "LastRun" label and
        ' its sample text differ.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxBootloaderLifetimeSinceLastStart, New clsCBIDDataElement(ECBIDData.ControlboxBootloaderLifetimeSinceLastStart, 40, False, True, Nothing, Nothing, "{0+3R40}[[""Chan ***: "" & ""LastRun: "" & Int(??{0+3}/86400) & "" days "" & Text(Int(Mod(??{0+3};86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??{0+3};86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??{0+3};86400);3600);60);""00"") & CHAR(13) & CHAR(10)]]", "Chan ***: LastRun: 49710 days 06:28:15" & vbCrLf, "Chan ***: -" & vbCrLf, True, True))
        ' Five single-byte records, one per line, printed with TEXT(??;"0") and °C. The sample
        ' value 255 is a single all-ones byte.
        dicControlboxIDDataElement.Add(ECBIDData.ControllerCircuitTemperature, New clsCBIDDataElement(ECBIDData.ControllerCircuitTemperature, 5, False, True, Nothing, Nothing, "{0+0R5}[[""Chan ***: "" & TEXT(??;""0"")& "" °C"" & CHAR(13) & CHAR(10)]]", "Chan ***: 255 °C" & vbCrLf, "Chan ***: -" & vbCrLf, True, False)) 'OAS-60

        ' Four-byte records over 40 bytes give ten groups. Bytes 0–1 of each record are the
        ' downwards count and bytes 2–3 the upwards count. 65535 in the sample is two all-ones
        ' bytes.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupCircuitMeasureCount, New clsCBIDDataElement(ECBIDData.Actuator1GroupCircuitMeasureCount, 40, False, True, Nothing, Nothing, "{0+3R40}[[""Group ***: "" & ""downwards="" & TEXT(??{0+1};""0"") & ""; "" & ""upwards="" & TEXT(??{2+1};""0"") & CHAR(13) & CHAR(10)]]", "Group ***: downwards=65535; upwards=65535" & vbCrLf, "Group ***: -" & vbCrLf, True, True))
        ' Two-byte records over 10 bytes give five group lines. The sample shows 65535 for an
        ' all-ones value.
        dicControlboxIDDataElement.Add(ECBIDData.ControllerConfiguration, New clsCBIDDataElement(ECBIDData.ControllerConfiguration, 10, False, True, Nothing, Nothing, "{0+1R10}[[""Group ***: "" & ?? & CHAR(13) & CHAR(10)]]", "Group ***: 65535" & vbCrLf, "Group ***: -" & vbCrLf, True))
        ' No template is given. The parse delegate named here produces the decoded result for the
        ' ten bytes. Position and speed share the same length and flags.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupCurrentPosition, New clsCBIDDataElement(ECBIDData.Actuator1GroupCurrentPosition, 10, True, True, AddressOf parseActuatorPosition, Nothing, , , , True))
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupCurrentSpeed, New clsCBIDDataElement(ECBIDData.Actuator1GroupCurrentSpeed, 10, True, True, AddressOf parseActuatorSpeed, Nothing, , , , True))
        ' Three bytes, each shown as eight binary digits, most significant first. Each digit tests
        ' one remainder: Mod(??;256)>=128 is the top bit, and so on down to Mod(??;2)>=1. For 165:
        ' 165≥128 gives 1, 37 gives 0, 37≥32 gives 1, 5 gives 0, 5 gives 0, 5≥4 gives 1, 1 gives
        ' 0, 1 gives 1. The result is 0b10100101.
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorEndSwitchLevels, New clsCBIDDataElement(ECBIDData.ActuatorEndSwitchLevels, 3, False, True, Nothing, Nothing, "Lower-ES: 0b{0+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Upper-ES: 0b{1+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Middle-ES: 0b{2+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf))
        ' The same eight-digit binary expression applied to two bytes, one line per hall input.
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorHallLevels, New clsCBIDDataElement(ECBIDData.ActuatorHallLevels, 2, False, True, Nothing, Nothing, "Hall-1: 0b{0+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Hall-2: 0b{1+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf))
        ' Byte 0 covers channels 1–8 and byte 1 covers channels 9–16. The extra space after the
        ' first label lines the two binary strings up.
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorChannelLevels, New clsCBIDDataElement(ECBIDData.ActuatorChannelLevels, 2, False, True, Nothing, Nothing, "Channel 1-8:  0b{0+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Channel 9-16: 0b{1+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf))
        ' Same divide-by-4 voltage scaling as the 5 V self-supply value.
        dicControlboxIDDataElement.Add(ECBIDData.EnergySupplyVoltage, New clsCBIDDataElement(ECBIDData.EnergySupplyVoltage, 1, False, True, Nothing, Nothing, "{0+0}[[*2^(-2)]] V (DC)"))
        ' Only 0 counts as good. Every other byte value, 1 to 255, prints the defect text.
        dicControlboxIDDataElement.Add(ECBIDData.ControllerSelfTestResult, New clsCBIDDataElement(ECBIDData.ControllerSelfTestResult, 1, False, True, Nothing, Nothing, "{0+0}[[If(??=0;""Controller is GOOD"";""Controller is DEFECT"")]]"))
        ' 32 bytes are fetched, while the template formats bytes 0 to 6 as binary lines. Bytes 7
        ' to 31 are not referenced by this template.
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorStatusBits, New clsCBIDDataElement(ECBIDData.ActuatorStatusBits, 32, False, True, Nothing, Nothing, "Endswitch levels - DIGIODRV_ES1 - MFChannel 1-8: 0b{0+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Endswitch levels - DIGIODRV_ES2 - MFChannel 1-8: 0b{1+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Impulse-detection levels - DIGIODRV_ES1 - MFChannel 1-8: 0b{2+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Impulse-detection levels - DIGIODRV_ES2 - MFChannel 1-8: 0b{3+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Parallel handset input-line levels - handset line 1-8: 0b{4+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Cascading connector levels - connector 1-8: 0b{5+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Plug-detection levels - connector 1-8: 0b{6+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf))
        ' Four-byte records over 40 bytes give ten lines. Each line holds two 16-bit values scaled
        ' by 2^(-13) and formatted "0.000". The sample text comes from 65535/8192 = 7.9998…, which
        ' shows as 8.000. The fallback text here is empty.
        dicControlboxIDDataElement.Add(ECBIDData.ControllerVariables, New clsCBIDDataElement(ECBIDData.ControllerVariables, 40, False, True, Nothing, Nothing, "{0+3R40}[[""LC1: "" & Text((??{0+1}*2^(-13));""0.000"") & "" V (DC)"" & ""; LC2: "" & Text((??{2+1}*2^(-13));""0.000"") & "" V (DC)"" & CHAR(13) & CHAR(10)]]", "LC1: 8,000 V (DC); LC2: 8,000 V (DC)" & vbCrLf, "", True))
        ' Each of the 32 bytes is shown as eight binary digits, four bytes per text line, giving
        ' eight lines. Labels run from Byte 1 to Byte 32 while the byte markers run from 0 to 31.
        dicControlboxIDDataElement.Add(ECBIDData.OvercurrentFlags, New clsCBIDDataElement(ECBIDData.OvercurrentFlags, 32, False, True, Nothing, Nothing, "Byte   1: 0b{0+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte   2: 0b{1+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte   3: 0b{2+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte   4: 0b{3+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte   5: 0b{4+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte   6: 0b{5+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte   7: 0b{6+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte   8: 0b{7+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte   9: 0b{8+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 10: 0b{9+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 11: 0b{10+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 12: 0b{11+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte 13: 0b{12+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 14: 0b{13+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 15: 0b{14+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 16: 0b{15+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte 17: 0b{16+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 18: 0b{17+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 19: 0b{18+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 20: 0b{19+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte 21: 0b{20+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 22: 0b{21+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 23: 0b{22+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 24: 0b{23+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte 25: 0b{24+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 26: 0b{25+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 27: 0b{26+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 28: 0b{27+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte 29: 0b{28+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 30: 0b{29+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 31: 0b{30+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 32: 0b{31+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "", , , False, False))
#If ID_DATA_LAYOUTS Then
        ' With the layout symbol, the byte is translated through an enum after CUInt; otherwise
        ' "{0+0}" prints the raw byte.
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorCableType, New clsCBIDDataElement(ECBIDData.ActuatorCableType, 1, False, True, Nothing, Function(value) TranslateEnum(Of ActuatorCableType)(CUInt(value)), "{0+0}"))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorCableType, New clsCBIDDataElement(ECBIDData.ActuatorCableType, 1, False, True, Nothing, Nothing, "{0+0}"))
#End If

        ' A single byte shown as milliseconds. The fourth argument is False here.
        dicControlboxIDDataElement.Add(ECBIDData.DAQEventList3Time, New clsCBIDDataElement(ECBIDData.DAQEventList3Time, 1, False, False, Nothing, Nothing, "DAQ Event List 3 time: {0+0} ms"))

        ' Three outcomes: 0 is not connected, 1 is connected, and any other byte value is reported
        ' as unknown.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxDongleConnectionState, New clsCBIDDataElement(ECBIDData.ControlboxDongleConnectionState, 1, False, True, Nothing, Nothing, "{0+0}[[If(??=0;""Dongle not connected"";If(??=1;""Dongle connected"";""Dongle connection state UNKNOWN""))]]"))
        ' revision of the dongle plugged in and the highest revision the box supports (read by the dongle tasks)
        dicControlboxIDDataElement.Add(ECBIDData.DONGLEVERSION, New clsCBIDDataElement(ECBIDData.DONGLEVERSION, 1, False, True, Nothing, Nothing, "{0+0}"))
        ' A single byte printed as a number, without translation, like the dongle version entry
        ' above it.
        dicControlboxIDDataElement.Add(ECBIDData.SUPPORTED_DONGLE_VERSION, New clsCBIDDataElement(ECBIDData.SUPPORTED_DONGLE_VERSION, 1, False, True, Nothing, Nothing, "{0+0}"))

        'STI-25, STI-31
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxHasSerialNumber,
                                       New clsCBIDDataElement(ECBIDData.ControlboxHasSerialNumber, 1, False, True, Nothing,
                                                              Nothing, "{0}"))

        ' Any value other than 0 prints the dongle-programmed text. The literal "False" is printed
        ' only for 0.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxSoftwareProgrammingState,
                                       New clsCBIDDataElement(ECBIDData.ControlboxSoftwareProgrammingState, 1, False, True, Nothing,
                                            Nothing, "{0+0}[[If(??=0;""False"";""Dongle-programmed controlbox"")]]", , , False, True))


        ' Same four-byte seconds-to-days/hh:mm:ss expression as the firmware lifetime. Use the
        ' traced 90061 → "1 days 01:00:01"-style arithmetic above to check changes: 90061 gives "1
        ' days 01:01:01".
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxBootloaderLifetimeSinceReset, New clsCBIDDataElement(ECBIDData.ControlboxBootloaderLifetimeSinceReset, 4, False, True, Nothing, Nothing, "{0+3}[[Int(??/86400) & "" days "" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]", , , False, True))

        ' A single fault-recorder byte printed as is.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxBootloaderStartupFaultRecorderCode, New clsCBIDDataElement(ECBIDData.ControlboxBootloaderStartupFaultRecorderCode, 1, False, True, Nothing, Nothing, "{0}"))

        ' Two-byte records over 10 bytes give five group lines. The sample "-1" is what two
        ' all-ones bytes give when read as a signed 16-bit number, where the unsigned reading
        ' would be 65535.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupLowerLimit, New clsCBIDDataElement(ECBIDData.Actuator1GroupLowerLimit, 10, True, True, Nothing, Nothing, "{0+1R10}[[""Group ***: "" & ?? & CHAR(13) & CHAR(10)]]", "Group ***: -1" & vbCrLf, "Group ***: -" & vbCrLf, True))
        ' Same five-group layout, sample and fallback as the lower limit.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupUpperLimit, New clsCBIDDataElement(ECBIDData.Actuator1GroupUpperLimit, 10, True, True, Nothing, Nothing, "{0+1R10}[[""Group ***: "" & ?? & CHAR(13) & CHAR(10)]]", "Group ***: -1" & vbCrLf, "Group ***: -" & vbCrLf, True))
        ' Five-byte records over 25 bytes give five groups. In each record, bytes 0–1 are the
        ' container stop position, bytes 2–3 are the shelf stop position, and byte 4 is shown as
        ' an eight-digit binary flag field. The sample 0b11111111 is an all-ones byte 4.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupStopPositions, New clsCBIDDataElement(ECBIDData.Actuator1GroupStopPositions, 25, True, True, Nothing, Nothing, "{0+4R25}[[""Group ***: Container Stop Pos="" & ??{0+1} & ""; Shelf Stop Pos="" & ??{2+1} & ""; Info Flags="" & ""0b"" & If(Mod(??{4+0};256)>=128;""1"";""0"")&If(Mod(??{4+0};128)>=64;""1"";""0"")&If(Mod(??{4+0};64)>=32;""1"";""0"")&If(Mod(??{4+0};32)>=16;""1"";""0"")&If(Mod(??{4+0};16)>=8;""1"";""0"")&If(Mod(??{4+0};8)>=4;""1"";""0"")&If(Mod(??{4+0};4)>=2;""1"";""0"")&If(Mod(??{4+0};2)>=1;""1"";""0"") & CHAR(13) & CHAR(10)]]", "Group ***: Container Stop Pos=-1; Shelf Stop Pos=-1; Info Flags=0b11111111" & vbCrLf, "Group ***: -" & vbCrLf, True))
        ' Two-byte records over 12 bytes give six lines. The five memory-position entries share
        ' this exact layout, so a layout change applies to all of them.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupMemoryPosition1, New clsCBIDDataElement(ECBIDData.Actuator1GroupMemoryPosition1, 12, True, True, Nothing, Nothing, "{0+1R12}[[""MemPos ***: "" & ?? & CHAR(13) & CHAR(10)]]", "MemPos ***: -1" & vbCrLf, "MemPos ***: -" & vbCrLf, True))
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupMemoryPosition2, New clsCBIDDataElement(ECBIDData.Actuator1GroupMemoryPosition2, 12, True, True, Nothing, Nothing, "{0+1R12}[[""MemPos ***: "" & ?? & CHAR(13) & CHAR(10)]]", "MemPos ***: -1" & vbCrLf, "MemPos ***: -" & vbCrLf, True))
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupMemoryPosition3, New clsCBIDDataElement(ECBIDData.Actuator1GroupMemoryPosition3, 12, True, True, Nothing, Nothing, "{0+1R12}[[""MemPos ***: "" & ?? & CHAR(13) & CHAR(10)]]", "MemPos ***: -1" & vbCrLf, "MemPos ***: -" & vbCrLf, True))
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupMemoryPosition4, New clsCBIDDataElement(ECBIDData.Actuator1GroupMemoryPosition4, 12, True, True, Nothing, Nothing, "{0+1R12}[[""MemPos ***: "" & ?? & CHAR(13) & CHAR(10)]]", "MemPos ***: -1" & vbCrLf, "MemPos ***: -" & vbCrLf, True))
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupMemoryPosition5, New clsCBIDDataElement(ECBIDData.Actuator1GroupMemoryPosition5, 12, True, True, Nothing, Nothing, "{0+1R12}[[""MemPos ***: "" & ?? & CHAR(13) & CHAR(10)]]", "MemPos ***: -1" & vbCrLf, "MemPos ***: -" & vbCrLf, True))

#If ID_DATA_LAYOUTS Then
        ' The layout build translates the single byte through an enum after CUInt; otherwise it is
        ' printed raw.
        dicControlboxIDDataElement.Add(ECBIDData.HandsetCircuitMeasureStatisticsLifeTimeSinceReset, New clsCBIDDataElement(ECBIDData.HandsetCircuitMeasureStatisticsLifeTimeSinceReset, 1, False, True, Nothing, Function(value) TranslateEnum(Of LastOCReason)(CUInt(value)), "{0}"))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.HandsetCircuitMeasureStatisticsLifeTimeSinceReset, New clsCBIDDataElement(ECBIDData.HandsetCircuitMeasureStatisticsLifeTimeSinceReset, 1, False, True, Nothing, Nothing, "{0}"))
#End If
        ' Eight-byte records over 40 bytes give five groups. Each record holds four 16-bit values;
        ' the third and fourth are divided by 10 for display. 65535/10 = 6553.5 matches the sample
        ' text.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupPositionType, New clsCBIDDataElement(ECBIDData.Actuator1GroupPositionType, 40, False, True, Nothing, Nothing, "{0+7R40}[[""Group ***: PosLo="" & ??{0+1} & ""; PosHi="" & ??{2+1} & ""; DspLo="" & ??{4+1}/10 & ""; DspHi="" & ??{6+1}/10 & CHAR(13) & CHAR(10)]]", "Group ***: PosLo=65535; PosHi=65535; DspLo=6553,5; DspHi=6553,5" & vbCrLf, "Group ***: -" & vbCrLf, True))
        ' Byte 0 selects the unit text: 0 is cm, and any other value is inch. Byte 1 is labelled
        ' as groups 9–16 and byte 2 as groups 1–8, so the group order runs opposite to the byte
        ' order.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupYAxisSettings, New clsCBIDDataElement(ECBIDData.Actuator1GroupYAxisSettings, 3, False, True, Nothing, Nothing, "{0+0}[[If(??=0;""Displayed in cm"";""Displayed in inch"")]]" & vbCrLf & "Use decimal point - group 9-16: 0b{1+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Use decimal point - group 1-8: 0b{2+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]"))
        ' The two-byte fault code carries an h suffix. The sample "Fault No. FFFFh" is two
        ' all-ones bytes written in hex. "-" is the fallback text given here.
        dicControlboxIDDataElement.Add(ECBIDData.ControllerErrorCode, New clsCBIDDataElement(ECBIDData.ControllerErrorCode, 2, False, True, Nothing, Nothing, "Fault No. {0+1}h", "Fault No. FFFFh", "-", False, False, True))
        ' read with the fault log: the fault entry attribute version (major, minor); a box without it answers an error
        dicControlboxIDDataElement.Add(ECBIDData.MPLAttributeProgress, New clsCBIDDataElement(ECBIDData.MPLAttributeProgress, 2, False, True, Nothing, Nothing, "Vers. {0}.{1}"))
        ' Only bit 0 of each byte is tested: Mod(??;2)>=1 means enabled. Bytes 2 and 3 would both
        ' read as disabled, since 2 and 3 give remainders 0 and 1 respectively… more precisely 2
        ' gives disabled and 3 gives enabled. Higher bits never affect the text.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxSoftwareReleaseType, New clsCBIDDataElement(ECBIDData.ControlboxSoftwareReleaseType, 2, False, True, Nothing, Nothing, "ISP Chan 1: {0+0}[[If(Mod(??;2)>=1;""enabled"";""disabled"")]]" & vbCrLf & "ISP Chan 2: {1+0}[[If(Mod(??;2)>=1;""enabled"";""disabled"")]]"))
        ' One-byte records over 10 bytes give ten channel lines. The sample shows 255 for an
        ' all-ones byte, and the fallback text reads NONE.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupCurrentAssignment, New clsCBIDDataElement(ECBIDData.Actuator1GroupCurrentAssignment, 10, False, True, Nothing, Nothing, "{0+0R10}[[""Chan ***: assigned to group: "" & TEXT(??;""0"")& CHAR(13) & CHAR(10)]]", "Chan ***: assigned to group: 255" & vbCrLf, "Chan ***: assigned to group: NONE" & vbCrLf, True))
        ' Four single bytes, comma-separated, with the last flag set like the other raw byte
        ' lists.
        dicControlboxIDDataElement.Add(ECBIDData.ControllerBootloaderDocumentationState, New clsCBIDDataElement(ECBIDData.ControllerBootloaderDocumentationState, 4, False, False, Nothing, Nothing, "{0+0},{1+0},{2+0},{3+0}", , , False, False, True)) 'OAS-1377
        ' 0 and 1 each have their own text, and any other byte value prints the not-defined text.
        dicControlboxIDDataElement.Add(ECBIDData.HandsetDORTERIO1SpeedInMMPS, New clsCBIDDataElement(ECBIDData.HandsetDORTERIO1SpeedInMMPS, 1, False, True, Nothing, Nothing, "{0+0}[[If(??=0;""Switching deactivated, DORTERIO not available"";If(??=1;""Switching activated or DORTERIO available"";""Not defined/Unknown""))]]"))
        ' Two single bytes printed plainly, one per line: a count and a speed.
        dicControlboxIDDataElement.Add(ECBIDData.ControllerSafetySwitchOffCounter, New clsCBIDDataElement(ECBIDData.ControllerSafetySwitchOffCounter, 2, False, False, Nothing, Nothing, "Relay clicks count: {0}" & vbCrLf & "Relay clicking speed: {1}"))
        ' A single byte shown with °C, like the controlbox temperatures.
        dicControlboxIDDataElement.Add(ECBIDData.HandsetCircuitTemperature, New clsCBIDDataElement(ECBIDData.HandsetCircuitTemperature, 1, False, True, Nothing, Nothing, "{0} °C"))
        ' 58 bytes: 56 data bytes split over two lines after the 28th, then two checksum bytes.
        ' The lines are separated by vbCr alone.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxFieldbusSlaveDiagnosisData, New clsCBIDDataElement(ECBIDData.ControlboxFieldbusSlaveDiagnosisData, 58, False, True, Nothing, Nothing, "{0+0},{1+0},{2+0},{3+0},{4+0},{5+0},{6+0},{7+0},{8+0},{9+0},{10+0},{11+0},{12+0},{13+0},{14+0},{15+0},{16+0},{17+0},{18+0},{19+0},{20+0},{21+0},{22+0},{23+0},{24+0},{25+0},{26+0},{27+0}," & vbCr & "{28+0},{29+0},{30+0},{31+0},{32+0},{33+0},{34+0},{35+0},{36+0},{37+0},{38+0},{39+0},{40+0},{41+0},{42+0},{43+0},{44+0},{45+0},{46+0},{47+0},{48+0},{49+0},{50+0},{51+0},{52+0},{53+0},{54+0},{55+0}" & vbCr & "Checksum={56+0},{57+0}", , , False, False, True))
#If ID_DATA_LAYOUTS Then
        ' The layout build translates the connection state through an enum after CUInt; the other
        ' build prints the byte.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxConnectionState, New clsCBIDDataElement(ECBIDData.ControlboxConnectionState, 1, False, True, Nothing, Function(value) TranslateEnum(Of ControlboxConnectionState)(CUInt(value)), "{0}"))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxConnectionState, New clsCBIDDataElement(ECBIDData.ControlboxConnectionState, 1, False, True, Nothing, Nothing, "{0}"))
#End If
        ' Thirty bytes hold fifteen 16-bit fields at even offsets 0 to 28: four current channels,
        ' power, battery, charge pump, four NTC channels and four ES2 channels. That is
        ' 4+1+1+1+4+4 = 15 fields.
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorTuningConfigurationUpDirection, New clsCBIDDataElement(ECBIDData.ActuatorTuningConfigurationUpDirection, 30, False, True, Nothing, Nothing, "Current Chan 1-4 = {0+1}, {2+1}, {4+1}, {6+1}" & vbCrLf & "Power = {8+1}" & vbCrLf & "Battery = {10+1}" & vbCrLf & "Charge Pump = {12+1}" & vbCrLf & "NTC Chan 1-4 = {14+1}, {16+1}, {18+1}, {20+1}" & vbCrLf & "ES2 Chan 1-4 = {22+1}, {24+1}, {26+1}, {28+1}"))
        ' Each of the 32 bytes is rendered as eight binary digits. Bytes 1 to 6 are followed by
        ' the signal names of their bits in parentheses, and the remaining bytes are listed two or
        ' four per line.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxConfigApplicationsStatusBits, New clsCBIDDataElement(ECBIDData.ControlboxConfigApplicationsStatusBits, 32, False, True, Nothing, Nothing, "Byte   1: 0b{0+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] (ES1 M1-4,HS1-4)" & vbCrLf & "Byte   2: 0b{1+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] (IMP1-4,MD0-1,SERI,SERO)" & vbCrLf & "Byte   3: 0b{2+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] (Tast,Ubein,SDA,SCL,CP,VGATE,HALL,MASS)" & vbCrLf & "Byte   4: 0b{3+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] (MASS_PW_ON,MH1_1/_2-4_1)" & vbCrLf & "Byte   5: 0b{4+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] (MH4_2,MPWM1_1/_2-4_1)" & vbCrLf & "Byte   6: 0b{5+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] (MPWM4_2,CP_PWM)" & vbCrLf & "Byte   7: 0b{6+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte   8: 0b{7+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte   9: 0b{8+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 10: 0b{9+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 11: 0b{10+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 12: 0b{11+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte 13: 0b{12+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 14: 0b{13+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 15: 0b{14+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 16: 0b{15+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte 17: 0b{16+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 18: 0b{17+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 19: 0b{18+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 20: 0b{19+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte 21: 0b{20+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 22: 0b{21+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 23: 0b{22+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 24: 0b{23+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte 25: 0b{24+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 26: 0b{25+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 27: 0b{26+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 28: 0b{27+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf & "Byte 29: 0b{28+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 30: 0b{29+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 31: 0b{30+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]] Byte 32: 0b{31+0}[[If(Mod(??;256)>=128;""1"";""0"")&If(Mod(??;128)>=64;""1"";""0"")&If(Mod(??;64)>=32;""1"";""0"")&If(Mod(??;32)>=16;""1"";""0"")&If(Mod(??;16)>=8;""1"";""0"")&If(Mod(??;8)>=4;""1"";""0"")&If(Mod(??;4)>=2;""1"";""0"")&If(Mod(??;2)>=1;""1"";""0"")]]" & vbCrLf))
        ' Each record builds a 14-bit PWM value from two bytes: Int(byte1*64) plus Int(byte0/4).
        ' This value is scaled by 2^(-13)*100 and shown with two decimals. Bit 0 of byte 0 selects
        ' DRIVE or STOP, and bit 1 selects UP or DOWN. For all-ones bytes: 16320+63 = 16383, and
        ' 16383/8192*100 = 199.99, matching the sample text.
        dicControlboxIDDataElement.Add(ECBIDData.Actuator1GroupCircuitModeStatus, New clsCBIDDataElement(ECBIDData.Actuator1GroupCircuitModeStatus, 20, False, True, Nothing, Nothing, "{0+1R10}[[""Chan ***: "" & ""PWM: "" & Text(Round((Int(??{1+0}*64)+Int(??{0+0}/4))*2^(-13)*100;3);""0.00"") & "" ("" & If(Mod(??{0+0};2)>=1;""DRIVE"";""STOP"") & ""-"" & If(Mod(??{0+0};4)>=2;""UP"";""DOWN"") & "")"" & CHAR(13) & CHAR(10)]]", "Chan ***: PWM: 199,99 (DRIVE-UP)" & vbCrLf, "Chan ***: -" & vbCrLf, True))
        ' Two bytes read as one reset count.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNMTResetCounter, New clsCBIDDataElement(ECBIDData.ControlboxNMTResetCounter, 2, False, True, Nothing, Nothing, "{0+1}"))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxBootLoaderFaultRecorderCode, New clsCBIDDataElement(ECBIDData.ControlboxBootLoaderFaultRecorderCode, 2, False, True, Nothing, Nothing, "{0+1}"))

        ' No template is given. The parse method named in the fifth argument supplies the decoded
        ' result for the 24 bytes. The entries that follow up to the panel and device-list items
        ' use the same pattern with their own byte lengths.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNetworkNodeID, New clsCBIDDataElement(ECBIDData.ControlboxNetworkNodeID, 24, False, True, AddressOf parseNetworkNodeID, Nothing))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxAppInfoBlockHintID, New clsCBIDDataElement(ECBIDData.ControlboxAppInfoBlockHintID, 12, False, True, AddressOf parseAppInfoBlockHintID, Nothing))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxFirmwareIdentity, New clsCBIDDataElement(ECBIDData.ControlboxFirmwareIdentity, 4, False, True, AddressOf parseFirmwareIdentity, Nothing))
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxMemoryDiagnosticsNonVolatile, New clsCBIDDataElement(ECBIDData.ControlboxMemoryDiagnosticsNonVolatile, 4, False, True, AddressOf parseMemoryDiagnosticsNonVolatile, Nothing))
        dicControlboxIDDataElement.Add(ECBIDData.HandsetStatusInfo, New clsCBIDDataElement(ECBIDData.HandsetStatusInfo, 4, False, True, AddressOf parseHandsetStatusInfo, Nothing))
        dicControlboxIDDataElement.Add(ECBIDData.PanelSettings, New clsCBIDDataElement(ECBIDData.PanelSettings, 3, False, True, AddressOf parseHandsetMenuConfiguration, Nothing))
        ' The two-byte item is decoded only through its named parse method; there is no template
        ' to fall back on.
        dicControlboxIDDataElement.Add(ECBIDData.ConnectedDeviceList, New clsCBIDDataElement(ECBIDData.ConnectedDeviceList, 2, False, True, AddressOf parseExternalDeviceList, Nothing))
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorParameterInfo, New clsCBIDDataElement(ECBIDData.ActuatorParameterInfo, 4, False, True, AddressOf parseBLEParameterInfo, Nothing))
#If ID_DATA_LAYOUTS Then
        ' Both branches register the key with two bytes and no template, so without the layout
        ' symbol this item has neither parser nor template.
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorTuningHMS, New clsCBIDDataElement(ECBIDData.ActuatorTuningHMS, 2, False, True, AddressOf parseActuatorDiagTuning, Nothing))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.ActuatorTuningHMS, New clsCBIDDataElement(ECBIDData.ActuatorTuningHMS, 2, False, True, Nothing, Nothing))
#End If
#If ID_DATA_LAYOUTS Then
        ' Same pattern as the tuning item: the layout symbol decides only whether the four bytes
        ' get a parse method.
        dicControlboxIDDataElement.Add(ECBIDData.ProtectionStatus, New clsCBIDDataElement(ECBIDData.ProtectionStatus, 4, False, True, AddressOf parseProtectionStatus, Nothing))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.ProtectionStatus, New clsCBIDDataElement(ECBIDData.ProtectionStatus, 4, False, True, Nothing, Nothing))
#End If
#If ID_DATA_LAYOUTS Then
        dicControlboxIDDataElement.Add(ECBIDData.ExtendedBootloaderInfo, New clsCBIDDataElement(ECBIDData.ExtendedBootloaderInfo, 4, False, True, AddressOf parseExtendedBootloaderInfo, Nothing))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.ExtendedBootloaderInfo, New clsCBIDDataElement(ECBIDData.ExtendedBootloaderInfo, 4, False, True, Nothing, Nothing))
#End If
#If ID_DATA_LAYOUTS Then
        dicControlboxIDDataElement.Add(ECBIDData.ISPCollisionStatistics, New clsCBIDDataElement(ECBIDData.ISPCollisionStatistics, 4, False, True, AddressOf parseISPCollisionStatistics, Nothing))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.ISPCollisionStatistics, New clsCBIDDataElement(ECBIDData.ISPCollisionStatistics, 4, False, True, Nothing, Nothing))
#End If
#If ID_DATA_LAYOUTS Then
        dicControlboxIDDataElement.Add(ECBIDData.ISPCollisionDetectionChannelState, New clsCBIDDataElement(ECBIDData.ISPCollisionDetectionChannelState, 3, False, True, AddressOf parseISPCollisionDetectionChannelState, Nothing))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.ISPCollisionDetectionChannelState, New clsCBIDDataElement(ECBIDData.ISPCollisionDetectionChannelState, 3, False, True, Nothing, Nothing))
#End If
#If ID_DATA_LAYOUTS Then
        dicControlboxIDDataElement.Add(ECBIDData.ActiveHoldingInfo, New clsCBIDDataElement(ECBIDData.ActiveHoldingInfo, 3, False, True, AddressOf parseActiveHoldingInfo, Nothing))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.ActiveHoldingInfo, New clsCBIDDataElement(ECBIDData.ActiveHoldingInfo, 3, False, True, Nothing, Nothing))
#End If
#If ID_DATA_LAYOUTS Then
        ' The last of the conditionally parsed items. Each of these keeps its byte length in both
        ' branches, so the byte count the table reports does not depend on the build.
        dicControlboxIDDataElement.Add(ECBIDData.HallDataStatistics, New clsCBIDDataElement(ECBIDData.HallDataStatistics, 3, False, True, AddressOf parseHallDataStatistics, Nothing))
#Else
        ' the parser/enum of this item is held by no file of the repo: shown unparsed
        dicControlboxIDDataElement.Add(ECBIDData.HallDataStatistics, New clsCBIDDataElement(ECBIDData.HallDataStatistics, 3, False, True, Nothing, Nothing))
#End If
        ' Four bytes: byte 0 is the length, bytes 1–2 together are the first address, and byte 3
        ' is the offset, each with a 0x prefix. The last flag is True, as on the other hex-marked
        ' entries. Bytes 1–2 form one value, so the address is not split into two numbers.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNVMBlock1_Cust_Boot, New clsCBIDDataElement(ECBIDData.ControlboxNVMBlock1_Cust_Boot, 4, False, True, Nothing, Nothing, "length= 0x{0+0}" & vbCrLf & "first address= 0x{1+1}" & vbCrLf & "offset= 0x{3+0}", , , False, False, True)) 'OAS-1751
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNVMBlock2_Cust_Diag, New clsCBIDDataElement(ECBIDData.ControlboxNVMBlock2_Cust_Diag, 4, False, True, Nothing, Nothing, "length= 0x{0+0}" & vbCrLf & "first address= 0x{1+1}" & vbCrLf & "offset= 0x{3+0}", , , False, False, True)) 'OAS-1751
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNVMBlock3_Cust_Censored, New clsCBIDDataElement(ECBIDData.ControlboxNVMBlock3_Cust_Censored, 4, False, True, Nothing, Nothing, "length= 0x{0+0}" & vbCrLf & "first address= 0x{1+1}" & vbCrLf & "offset= 0x{3+0}", , , False, False, True)) 'OAS-1751
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNVMBlock4_Cust_Uncensored, New clsCBIDDataElement(ECBIDData.ControlboxNVMBlock4_Cust_Uncensored, 4, False, True, Nothing, Nothing, "length= 0x{0+0}" & vbCrLf & "first address= 0x{1+1}" & vbCrLf & "offset= 0x{3+0}", , , False, False, True)) 'OAS-1751
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNVMBlock5_Sys_Boot, New clsCBIDDataElement(ECBIDData.ControlboxNVMBlock5_Sys_Boot, 4, False, True, Nothing, Nothing, "length= 0x{0+0}" & vbCrLf & "first address= 0x{1+1}" & vbCrLf & "offset= 0x{3+0}", , , False, False, True)) 'OAS-1751
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNVMBlock6_Sys_Diag, New clsCBIDDataElement(ECBIDData.ControlboxNVMBlock6_Sys_Diag, 4, False, True, Nothing, Nothing, "length= 0x{0+0}" & vbCrLf & "first address= 0x{1+1}" & vbCrLf & "offset= 0x{3+0}", , , False, False, True)) 'OAS-1751
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNVMBlock7__Sys_Censored, New clsCBIDDataElement(ECBIDData.ControlboxNVMBlock7__Sys_Censored, 4, False, True, Nothing, Nothing, "length= 0x{0+0}" & vbCrLf & "first address= 0x{1+1}" & vbCrLf & "offset= 0x{3+0}", , , False, False, True)) 'OAS-1751
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNVMBlock8_Sys_Uncensored, New clsCBIDDataElement(ECBIDData.ControlboxNVMBlock8_Sys_Uncensored, 4, False, True, Nothing, Nothing, "length= 0x{0+0}" & vbCrLf & "first address= 0x{1+1}" & vbCrLf & "offset= 0x{3+0}", , , False, False, True)) 'OAS-1751
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNVMBlock9_Calib, New clsCBIDDataElement(ECBIDData.ControlboxNVMBlock9_Calib, 4, False, True, Nothing, Nothing, "length= 0x{0+0}" & vbCrLf & "first address= 0x{1+1}" & vbCrLf & "offset= 0x{3+0}", , , False, False, True)) 'OAS-1751
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNVMBlock10_Walima, New clsCBIDDataElement(ECBIDData.ControlboxNVMBlock10_Walima, 4, False, True, Nothing, Nothing, "length= 0x{0+0}" & vbCrLf & "first address= 0x{1+1}" & vbCrLf & "offset= 0x{3+0}", , , False, False, True)) 'OAS-1751
        ' This is the last of the eleven NVM block entries, which all share the same four-byte
        ' layout and template. Changing the layout means changing all of them together.
        dicControlboxIDDataElement.Add(ECBIDData.ControlboxNVMBlock11_TechSup, New clsCBIDDataElement(ECBIDData.ControlboxNVMBlock11_TechSup, 4, False, True, Nothing, Nothing, "length= 0x{0+0}" & vbCrLf & "first address= 0x{1+1}" & vbCrLf & "offset= 0x{3+0}", , , False, False, True)) 'OAS-1751

    End Sub

#End Region ' Construction and Initializing


End Class
End Namespace
