''' <summary>
''' Every member except OK is negative. All values fit in Integer (the lowest is -3000327), so a
''' cast to Integer cannot overflow. Values are explicit, so inserting a member shifts nothing,
''' but changing a value changes what callers compare against.
''' </summary>
Public Enum enCommunicationErrors As Long
    '***************************************************************************************************
    'Achtung: Wenn Fehlercodes umgereiht werden, muss die Zuordnungsdatei addressesCommErrorCodes() in clsAPrAppl.vb entsprechend geändert werden;
    '         sonst werden Problemmeldungen in das falsche Feld des Modules Tab Kopfdaten geschrieben !!! 
    '***************************************************************************************************

    OK = 0              'normaler Programmablauf

    '***************************************************************************************************
    USER_CANCEL = -1    'Aktion wurde durch Benutzer abgebrochen
    ''' <summary>
    ''' USER_CANCEL and NO_MODIFICATION_DONE are negative too, so a test of result &lt; OK
    ''' counts a cancel or an unchanged state as a failure.
    ''' </summary>
    NO_MODIFICATION_DONE = -2 'Es wurden keine Daten veraendert und keine Anpassungen getätigt
    DB_NOT_CONNECTED_ERROR = -3 'Keine Datenbankverbindung
    DB_SQL_DML_ERROR = -4 'SQL-Anweisung nicht erfolgreich
    SW_UPDATE_REQUIRED_ERROR = -5 'Es existiert eine neuere Software-Version, die geladen werden soll/muss
    CONFIGFILE_OUTDATED_ERROR = -6 'Konfigurationsfile ist nicht aktuell
    DATA_NOT_AVAILABLE = -7 'Benötigte Daten nicht verfügbar

    ''' <summary>
    ''' This is kept apart from the LICENSE_* codes at -80 to -85.
    ''' </summary>
    WRONG_LICENSE_ERROR = -8 'Arbeiten mit falschem Lizenz-File
    '***************************************************************************************************

    '***************************************************************************************************
    FILE_NOT_FOUND_ERROR = -9 'Angegebenes File existiert nicht
    FILE_CREATION_ERROR = -10 'Angegebenes File konnte nicht erzeugt werden
    FILE_READ_ERROR = -11 'Angegebenes File konnte nicht gelesen werden
    FILE_SAVE_ERROR = -12 'Angegebenes File konnte nicht geschrieben werden
    FILE_INCOMPATIBLE_ERROR = -13 'File-Version passt nicht 
    FILE_ACCESS_ERROR = -14
    '***************************************************************************************************

    '***************************************************************************************************
    COMPORT_CLOSED = -15
    COMPORT_ERROR = -16
    CB_COMMUNICATION_ERROR = -17 'Control Box reagiert nicht im vorgeschriebenen Zeitraster 
    INCORRECT_NUMBER_OF_DEVICES_CONNECTED = -18 'Falsche Anzahl Geraete an den COM-Port angeschlossen
    CONTROLBOX_APPLPARAM_REVERTED = -19 'Control-Box Software fuer Applikationsparameter zurückgesetzt
    CONTROLBOX_NOT_SUPPORTED = -20 'Control Box wird nicht unterstützt
    '***************************************************************************************************

    '***************************************************************************************************
    CONTROLBOX_INIT_ERROR = -21 'Fehler bei Control Box Initialisierungsphase
    CONTROLBOX_CONNECT_ERROR = -22 'Verbindung zur Control Box konnte nicht hergestellt werden
    CONTROLBOX_DISCONNECT_ERROR = -23 'Verbindung zur Control Box konnte nicht getrennt werden
    CONTROLBOX_DOWNLOAD_ERROR = -24 'Download der des Parametersatzes funktionierte nicht 
    CONTROLBOX_UPLOAD_ERROR = -25 'Upload des Parametersatzes funktionierte nicht (fehlerhaft ausser LCL)
    CONTROLBOX_LCL_UPLOAD_ERROR = -26 'Upload der LCL-Parametersatz funktionierte nicht
    CONTROLBOX_COMMIT_ERROR = -27 'Fehler beim Commitvorgang
    CONTROLBOX_VERIFY_ERROR = -28 'Fehler beim Verifikationsvorgang
    CONTROLBOX_VERSIONCHECK_ERROR = -29 'Fehler bei der Versionskontrolle
    CONTROLBOX_GENERAL_ERROR = -30 'allgemeiner Control-Box Fehler
    BOOTLOADER_CMD_NOT_SUPPORTED = -31 'CT-Bootloader unterstützt gewünschtes Kommando nicht
    BOOTLOADER_CONNECT_ERROR = -32 'Fehler beim Control Box Verbindungsaufbau mit Bootloader
    BOOTLOADER_CMDERASEPAGE_ERROR = -33 'Fehler bei Bootloader Kommando erasePage
    BOOTLOADER_CMDWRITEEEPROM_ERROR = -34 'Fehler bei Bootloader Kommando writeEEProm
    BOOTLOADER_CMDBLINF_ERROR = -35 'Fehler beim Bootloader Kommado blGetInfo 
    BOOTLOADER_CMDBLWRITERESETV_ERROR = -36 'Fehler bei Bootloader Kommando blWriteResetVector 
    BOOTLOADER_CMDWRITEPAGE_ERROR = -37 'Fehler bei Bootloader Kommando writePage
    BOOTLOADER_CMDBLWRITEAPPHDR_ERROR = -38 'Fehler bei Bootloader Kommando blWriteAppHeader 
    BOOTLOADER_CMDREADY_ERROR = -39 'Fehler bei Bootloader Kommando blReady
    BOOTLOADER_ENTERBL_ERROR = -40 'Fehler bei Aktivieren des Bootloaders
    NO_DEVICE_DETECTED_ERROR = -41 'kein Device an Comport angeschlossen
    BOOTLOADER_COMMUNICATION_ERROR = -42 'Bootloader reagiert nicht

    '***************************************************************************************************

    '***************************************************************************************************
    WRONG_HWCALIBDATA_MERGEPATTERN_ERROR = -45 'Mergepattern für HWCalibData passt nicht
    ''' <summary>
    ''' -43 and -44 are unassigned, so this block starts at -45.
    ''' </summary>
    WRONG_HWCALIBDATA_ERROR = -46 'allgemeiner Fehler wenn die Daten für die HW Calibration nicht den Anforderungen entsprechen; siehe sourcecode für genaue Meldung
    HWCALIBDATAFILE_READ_ERROR = -47 'Lesefehler des HWCalibDataFiles (z.B.: Datei nicht gefunden, Datei darf nur read; etc.)
    HWCALIBDATA_WRITE_ERROR = -48 'Schreibfehler beim Download der NPV Daten auf Commonbox
    HWCALIBDATA_COMPARE_ERROR = -49 'Memory_Verify_Fehler beim compare/verify von HWCALIB Daten mit Inhalt aus Commonbox
    '***************************************************************************************************
    SERVER_SINGLEINSTANCE_MUTEX_ERROR = -50
    SERVER_NAMEDPIPE_SERVER_ERROR = -51
    SERVER_CONNECTION_ERROR = -52
    SERVER_DISCONNECTED_ERROR = -53
    SERVER_TASK_IN_PROGRESS_ERROR = -54
    SERVER_NOT_RUNNING_ERROR = -55
    SERVER_SEND_ERROR = -56
    SERVER_INVALID_DATA_ERROR = -57
    SERVER_ALREADY_RUNNING_ERROR = -58

    '***************************************************************************************************
    'Reserve -60 bis -69 für later use
    INCOMPATIBLE_PARAMETER = -67
    ''' <summary>
    ''' The reserve note names -60 to -69, but -67 to -69 are taken here, which leaves only -59
    ''' to -66 free.
    ''' </summary>
    UPLOADED_DATA_INV_ERROR = -68 'hochgeladene Daten nicht plausibel 
    LCL_NOT_SUPPORTED = -69 'Bei ControlBox wird LCL nicht unterstützt

    '***************************************************************************************************
    INCOMPATIBLE_CONTROLBOX = -70 ' Control Box passt nicht für ausgewählten Parametersatz

    INCOMPATIBLE_FIRMWARE_REV = -71 'Firmware nicht kompatibel deswegen anders handeln

    '**** ControlBox Type und ControlBox COMMITED nicht möglich
    WRONG_CONTROLBOX_TYPE_ERROR = -72 'ControlBox Type and Controlbox with Parameter based on unacceptable ferrariVariant 
    MIXED_CONTROLBOX_TYPES_ERROR = -73


    ''' <summary>
    ''' -74 to -78 cover the device, firmware, box type and bootloader checks. -79 follows right
    ''' before the licence block at -80.
    ''' </summary>
    UNKNOWN_DEVICE_TYPE = -74 'angeschlossenes Device  unbekannt z.B.: Handset anstatt Control Box (z.B.: LTS-NG)
    FIRMWARE_REV_NOT_SUPPORTED = -75 'Firmware-Revision nicht kompatibel
    CONTROLBOX_TYPE_NOT_SUPPORTED = -76 'Control-Boxtyp (D oder V) nicht unterstützt
    BOOTLOADER_NOT_SUPPORTED = -77 'Bootloader nicht kompatibel 
    DOWN_OR_UPGRADE_NOT_ALLOWED_ERROR = -78 'Down-/Upgrade-Automatik nicht erlaubt, wegen Sicherheitsabfragen bei LTS-NG und LTS


    COMMUNICATION_OR_ADDRESS_CONFLICT_ERROR = -79 'Adresskonflikt oder geringe Spannungqualität (wegen zu großer Leitungslänge) auf CAN-Bus bei LTS-NG oder LTS

    '***************************************************************************************************
    ' LICENSE Errors
    LICENSE_OUTOFSTOCK_ERROR = -80 ' Openstock sales quantity exceeds limit (codes still available but not Users)
    LICENSE_NOINTERNET_CONNECTION_ERROR = -81 ' no Internet Connection available
    LICENSE_INV_RAK_ERROR = -82 'RAK was not found or is not available
    LICENSE_INV_CUSTOMERID_ERROR = -83 'The RAK or an activation code does not belong to the customer with ID of the logged in user.
    LICENSE_INV_PRODUCTID_ERROR = -84 'An activation code does not belong to the product specified by its ID string.
    LICENSE_GENERAL_ERROR = -85 ' License-Modul: uebrige Fehler
    ' Ende LICENSE Errors
    '***************************************************************************************************

    WRONG_IUCHARACTERISTIC_ERROR = -86 ' allgemeiner Fehler wenn die Daten des IUCharakteristic nicht den Anforderungen entsprechen; siehe sourcecode für genaue Meldung
    IUCHARACTERISTICFILE_READ_ERROR = -87 'Lesefehler des IUCharakteristicFiles (z.B.: Datei nicht gefunden, Datei darf nur read; etc.)

    IUCHARACTERISTIC_WRITE_ERROR = -88 'Schreibfehler beim Download der IUCharacteristic Daten auf Commonbox
    IUCHARACTERISTIC_COMPARE_ERROR = -89 'Memory_Verify_Fehler beim compare/verify von IUCharacteristic Daten mit Inhalt aus Commonbox

    WRONG_IUCHARACTERISTIC_MERGEPATTERN_ERROR = -90 'Mergepattern für IUCharacteristic passt nicht

    ''' <summary>
    ''' -91 to -94 are unassigned.
    ''' </summary>
    WRONG_INTERNALPRODUCTINFO_MERGEPATTERN_ERROR = -95 'Mergepattern für internalproductinfo passt nicht
    WRONG_INTERNALPRODUCTINFO_ERROR = -96 'allgemeiner Fehler wenn die Daten des internalproductinfo nicht den Anforderungen entsprechen; siehe sourcecode für genaue Meldung
    INTERNALPRODUCTINFO_READ_ERROR = -97 'Lesefehler des internalproductinfoes (z.B.: Datei nicht gefunden, Datei darf nur read; etc.)

    INTERNALPRODUCTINFO_WRITE_ERROR = -98 'Schreibfehler beim Download der internalproductinfoes auf Commonbox
    INTERNALPRODUCTINFO_COMPARE_ERROR = -99 'Memory_Verify_Fehler beim compare/verify von internalproductinfo Daten mit Inhalt aus Commonbox

    '***************************************************************************************************
    ' Hexfile
    HEXFILE_INCOMPATIBLE_ERROR = -100 'Hexfile-Version passt nicht
    WRONG_MAGICNUMBER_ERROR = -101 'Magic Number bei File-Fehler
    ''' <summary>
    ''' This code lies in the hexfile block. The other FLASHIMAGE_* codes are at -180 to -185,
    ''' so a range test on that block misses it.
    ''' </summary>
    FLASHIMAGE_CHECKSUM_ERROR = -102 'Checksumme-Fehler im FLASH Image

    ''' <summary>
    ''' -103, -104 and -106 to -109 are unassigned.
    ''' </summary>
    BINARY_ADDRESS_ERROR = -105 'Fehler im Binar-File


    RECORDLINE_PREFIX_ERROR = -110 'Prefix-Fehler in einer Recordzeile
    RECORDLINE_LENGTH_ERROR = -111 'Länge einer Recordzeile falsch
    RECORDLINE_OFFSET_ERROR = -112 'Offset einer Recordzeile ungültig
    RECORDLINE_UNKNOWN_RECTYPE_ERROR = -113 'unbekannter Record-Typ
    RECORDLINE_CHECKSUM_ERROR = -114 'Checksummen-Fehler bei einer Recordzeile

    '***************************************************************************************************
    CONVERT_GENERAL_ERROR = -120 'allgemeiner Konvertierungsfehler
    CONVERT_CALCULATION_ERROR = -121 'Berechnungsfehler bei Konvertierung
    CONVERT_RULES_ERROR = -122 'Regelverletzung aufgetreten
    CONVERT_RULES_LIMITATION_ERROR = -123 'Regel-Verletzung der Konvertierungsgrenzwerte

    COMPARER_GENERAL_ERROR = -125 ' allgemeiner Fehler, siehe Sourcecode für genauere Meldung 
    COMPARER_INCOMPATIBLE_PARAMETERFILE = -126 'wenn z.B.: nur ein Applikationsparamteer ist vorhanden 
    COMPARER_INCOMPATIBLE_PARAMETERIMAGE = -127 'wenn z.B.: Parameterset ist anders or die Zahl der PSet ist anders

    ID_NOTDEFINED = -130 'ID in Mergepattern nicht gefunden/definiert
    ARRAYINDEX_NOTDEFINED = -131 'Arrayelement in Dbo.Parameter nicht gefunden/definiert
    VALUE_NOT_VALID_ERROR = -132 'Daten nicht gültig, Berechnung nicht erfolgreich

    CALCULATION_ERROR = -133 ' Berechnungsfehler bei Konvertierung und average 
    RULE_ERROR = -134 ' conversion rule failed je nach Konvertierungsrulefehler dann unterschiedliche Reaktion im Modul
    INSUFFICIENT_ACCESS_RIGHTS = -135 ' Der Benutzer hat keine ausreichenden Rechte um die Datei zu öffnen.

    '***************************************************************************************************
    CONFIGTEST_GENERAL_ERROR = -140 ' General Fehler bei einem Checktool
    CONFIGTEST_FILE_NOTFOUND_ERROR = -141 ' Dateifehler bei einem Check
    CONFIGTEST_INCOMPATIBLE_CBORFW_ERROR = -142 ' Fehler bei der Kompatibilität für CB und Firmware bei einem check

    '***************************************************************************************************
    ' Imagefile Read and others
    IMAGEFILE_NOTFOUND_ERROR = -150
    IMAGEFILE_READ_ERROR = -151
    IMAGEFILE_SAVE_ERROR = -152
    IMAGEFILE_INCOMPATIBLE_ERROR = -153
    IMAGEFILE_COMPARE_MISMATCH_ERROR = -154


    '***************************************************************************************************
    IMPORT_MISSING_FW_INFO_ERROR = -161 ' Missing Firmware information in File
    ''' <summary>
    ''' -155 to -160 are unassigned. Import codes run from -161 to -164.
    ''' </summary>
    IMPORT_WRONG_FW_REV_ERROR = -162 ' Imported File to a Control Box of the wrong FW rev.
    IMPORT_MISSING_PSC_ERROR = -163 ' Missing Paramset Checksum
    IMPORT_WRONG_PS_ERROR = -164 ' Wrong Paramset

    '***************************************************************************************************
    ' EpromImage
    ' Flash parsing
    ' [1605x-165x.030314]
    EPROMIMAGE_GENERATE_PARSE_ERROR = -170 ' General Fehler bein generierung / Parsing eines Eprom Images
    EPROMIMAGE_LCL_PARSING_ERROR = -171 ' Parsing eines Eprom Images mit LCL
    EPROMIMAGE_NOTAVAILABLE_ERROR = -172 ' Kein Eprom Image verfügbar

    EPROMIMAGE_CRC_MFT_ERROR = -173
    EPROMIMAGE_CRC_OVERALL_ERROR = -174
    EPROMIMAGE_MFT_POINTER_ERROR = -175
    EPROMIMAGE_MFT_IMAGESIZE_ERROR = -176
    ''' <summary>
    ''' -177 is unassigned.
    ''' </summary>
    EPROMIMAGE_WRONG_P_OR_PG_ORDER_ERROR = -178
    EPROMIMAGE_SIZE_ERROR = -179


    ' Flash Image
    FLASHIMAGE_GENERAL_ERROR = -180 'Generelle Fehler während Parsing/Speicher Vorgang
    FLASHIMAGE_PARSING_ERROR = -181 ' Fehler bein parsing eines Flash images
    FLASHIMAGE_READ_ERROR = -182 ' Fehler bein einlesen/ öffnen des Images
    FLASHIMAGE_NOT_LOADED_ERROR = -183 ' Flash image was somehow not loaded
    FLASHIMAGE_INCOMPATIBLE_ERROR = -184
    FLASHIMAGE_NOTFOUND_ERROR = -185


    ' Dongle
    DONGLE_GENERAL_ERROR = -190 'general Fehler beim Dongle
    DONGLE_CONNECTED = -191 'general Fehler beim Dongle
    DONGLE_NOT_CONNECTED = -192 ' no connected dongle 
    DONGLE_UNKNOWN_FORMAT_ERROR = -193 'unknown for Format on read Dongle 
    DONGLE_WRONG_CB_TYPE_ERROR = -194 'the connected dongle data doesn't match the connected control box 
    DONGLE_PARSING_ERROR = -195 'Parsing Error for the Dongle 
    DONGLE_UPLOAD_ERROR = -196
    DONGLE_DOWNLOAD_ERROR = -197
    DONGLE_COMMIT_ERROR = -198
    DONGLE_VERIFY_ERROR = -199
    '***************************************************************************************************

    '***************************************************************************************************
    SINGLE_HALL_SYSTEM_NOT_SUPPORTED_ERROR = -200
    HWCALIB_ACTID_PULLUP_INVALID_ERROR = -201
    CLEAR_DRIVESTATISTICS_ERROR = -202
    '***************************************************************************************************

    '***************************************************************************************************
    FLASHING_INV_DEVICE_TYPE_ERROR = -210
    FLASHING_INV_DEVICE_COUNT_ERROR = -211
    FLASHING_COMMUNICATION_ERROR = -212
    FLASHING_GENERAL_ERROR = -213
    FLASHER_GENERAL_ERROR = -214
    '***************************************************************************************************


    '***************************************************************************************************
    DRIVETEST_FILE_NOT_FOUND = -220
    DRIVETEST_DATA_NOT_AVAILABLE = -221
    DRIVETEST_FW_NOT_SUPPORTED_ERROR = -222
    DRIVETEST_IDDATA_PARSE_ERROR = -223
    DRIVETEST_AUTOMOVE_NOT_SUCCESSFUL = -224
    DRIVETEST_MEASUREMENT_LIMIT_EXCEEDED = -225
    DRIVETEST_MEASUREMENT_NOT_SUCCESSFUL = -226
    '***************************************************************************************************

    BURNINTESTER_GOTOBOOTLOADER_ERROR = -231
    HANDSET_SIMULATOR_ERROR = -232

    CONTROLBOX_EEPROM_PROCESSOR_BUG = -240
    '***************************************************************************************************


    '***************************************************************************************************
    ' Config Export
    CONFIG_EXPORT_ERROR = -250
    '***************************************************************************************************

    '***************************************************************************************************
    BAD_COMMAND_CALL_ERROR = -252

    '***************************************************************************************************
    GENERAL_ERROR = -255 '32-bit Wertebereich ausgefüllt


    ''' <summary>
    ''' These three and the CB_COMMIT_* codes lie far below -255, so a range test on -1 to -255
    ''' misses them.
    ''' </summary>
    INVALID_DATA = -11000 'Data passed in was not valid.
    INVALID_SIZE = -11001 'The supplied buffer was too small.
    INVALID_MERGE_PATTERN = -11002 'The merge pattern is invalid.


    ''' <summary>
    ''' Each code below is -2700000 minus one power of two: 1, 2, 4, 8, 16, 32, 64 or 128.
    ''' Example: FACTORY_PARAM_MINMAX_FAILED = -2700000 - 2 = -2700002.
    ''' </summary>
    CB_COMMIT_UNKNOWN_ERROR = -2700000       'ReturncodeOffset + 0

    ' 27FFFxx -> Parameter process
    CB_COMMIT_FACTORY_PARAMIMAGE_INVALID = -2700001 'ReturncodeOffset + InitState_FactoryImage
    CB_COMMIT_FACTORY_PARAM_MINMAX_FAILED = -2700002      'ReturncodeOffset + MinMaxValue_FactoryImage
    CB_COMMIT_FACTORY_PARAMSETTER_FAILED = -2700004 'ReturncodeOffset + Setter_FactoryImage

    CB_COMMIT_PARAM_OPEN_ERROR = -2700008 'ReturncodeOffset + Open_ParameterFile 

    CB_COMMIT_APPL_PARAMIMAGE_INVALID = -2700016 'ReturncodeOffset + InitState_ApplicationParameterImage
    ''' <summary>
    ''' A result built from two offsets, e.g. -2700000 - 2 - 32 = -2700034, is no member. With
    ''' no Flags attribute, ToString returns the bare number and Enum.IsDefined returns False.
    ''' </summary>
    CB_COMMIT_APPL_PARAM_MINMAX_FAILED = -2700032 'ReturncodeOffset + MinMaxValue_ApplicationParameterImage
    CB_COMMIT_APPL_PARAM_SETTERFAILED = -2700064 'ReturncodeOffset + Setter_ApplicationParameterImage


    ' 27FF0xx -> Commit process
    CB_COMMIT_PARAM_USER_VS_FACTORY_VALUE = -2700128 ' Compare Factory <-> Adaptive --> invalid
    '***************************************************************************************************


    '***************************************************************************************************
    ''' <summary>
    ''' Codes the CommHigh layer (001) names. Where the communication library's ECommunicationError
    ''' holds the same name, the code takes its value, so a library code converts to the same member.
    ''' </summary>
    access_error = -32438
    AlreadySet = -32259
    BinFile_Missing = -17927
    BinPath_Missing = -17929
    BOOTLOADER_NOT_ALIVE = -23068
    BRANDING_not_valid = -32262
    CAL_Actualcurrentoutofrange = -32265
    CAL_Amplifierraisehigherthanmax = -32266
    CAL_DataMissing = -32267
    CAL_Incrementgreaterthan12 = -32268
    CAL_Incrementnotequal = -32269
    CAL_Motorarrowgreaterthanmax = -32270
    CAL_Motorarrowlessthanmin = -32271
    CAL_Nmaxoutof5 = -32272
    CAL_NmotorError = -32273
    CAL_UmaxNmax2DifferenceFailed = -32274
    CAL_UmaxNmax2DifferenceTooHigh = -32275
    CAL_UmaxOutOfRange = -32276
    CAL_UmotorError = -32277
    CAN_BUS_error = -24337
    CAN_handshake_not_initiated = -24339
    CBCmdSendError = -23312
    CBControlBoxInitialized_Or_CheckAliveStatusNotSet = -23313
    CE_CB_ERROR_NOT_POSSIBLE_WRONG_PHASE = -23318
    checksum_error = -32440
    CNF_file_missing_in_specified_folder = -17930
    CommunicationData_Failed = -24347
    CommunicationSetting_Failed = -24349
    communication_error_EnterBootMode = -23080
    communication_error_ExitBootMode = -23081
    Control_Box_Button_Communication_Error = -23330
    convert_failed = -32441
    DB_entry_not_found = -17157
    DB_read_failed = -17158
    dev_close_fail = -28219
    dev_config_fail = -28220
    dev_flush_fail = -28221
    dev_receive_fail = -28222
    dev_send_fail = -28224
    diagnosis_file_error = -17945
    DLL_file_error = -17932
    dll_init_failed = -32442
    dll_internal_error = -32443
    DongleAuthentication_signal_timeout = -22545
    eCommNoValidControlbox = -23340
    eCommParameterMismatch = -32444
    eConnectedControlboxNotConnected = -23341
    EC_COMM_ERR_BOOTLOADER_NOT_CONFIGURED = -23072
    EC_COMM_ERR_CB_NOT_INITIALIZED = -24359
    EC_COMM_ERR_CHECK_HEX_FILE_CONTROLBOX_ID_DIFFERENT = -17933
    EC_COMM_ERR_EEPROM_ACCESS_DENIED = -19721
    EC_COMM_ERR_INVALID_LOCK_INFO_IN_INI = -24360
    EC_COMM_ERR_JOS_INVALID_IMAGE_CONTENT = -19735
    EC_COMM_ERR_NO_IMAGE_AVAILABLE = -19736
    EC_COMM_ERR_XCP_BUSY = -24361
    EC_COMM_ERR_XCP_GENERAL = -24362
    EC_COMM_ERR_XCP_MODE_NOT_VALID_ACT_RESOURCE_PROTECTION_STATUS = -24363
    EC_COMM_ERR_XCP_MODE_NOT_VALID_ACT_SESSION_STATUS = -24364
    EC_COMM_ERR_XCP_NO_WRITE_MEMORY = -24365
    EC_COMM_ERR_XCP_OUT_OF_RANGE = -24366
    EC_COMM_ERR_XCP_PACKET_NOT_ACKNOWLEDGED = -24367
    EC_COMM_ERR_XCP_SEQUENCE = -24368
    EC_COMM_ERR_XCP_UNKNOWN_COMMAND = -24369
    EC_COMM_ERR_XCP_VERIFY_FAILED = -24370
    EC_COMM_ERR_XCP_WRITE_PROTECTED = -24371
    eInvalidFunctionArguments = -17698
    [Error] = -24413
    ErrorDownloadImageFactory = -19747
    ErrorNoImageToSend = -19748
    ErrorVerifyImageFailedFactory = -19749
    ERR_ID_DATA_WRITE = -24393
    ER_DATADOESNOTFITINEPROM = -19742
    EUV_CAP = -32305
    EUV_H1 = -32306
    EUV_H2 = -32307
    EUV_H3 = -32308
    EUV_H4 = -32309
    EUV_X1 = -32310
    EUV_X2 = -32311
    EUV_X3 = -32312
    EUV_X4 = -32313
    eWrongDeviceType = -32446
    eWrongParameterStructureVersion = -32447
    E_COMM_BUILD_DONGLE_IMAGE_ERR = -22546
    E_COMM_CHANNEL_IS_NOT_OPEN_ERR = -24398
    E_COMM_DONGLE_IS_NOT_CONNECTED_ERR = -22547
    E_COMM_POWER_SUPPLY_VERIFY_ERR = -24399
    E_COMM_UNSUPPORTED_DEVICE_ERR = -28187
    E_COMM_WRONG_DEVICE_TYPE_ERR = -24401
    factory_access_protected = -32448
    failBoardConfiguration = -32449
    failBuiltLabel = -32450
    failBuiltLabelforPDFfiles = -17946
    failchangebooting = -32460
    Failcouldnotreadyetdataname_2x_2x = -32331
    failDeviceDriver = -32451
    Failfirmwareversionoflpdfilehigherthanbootsoftware = -17937
    failFoundfaultyADC2ToHigher = -32455
    failFoundfaultyADC2ToLower = -32456
    failFWNoPDFTooHigh = -32452
    failFWNoPDFTooLow = -32453
    FailHexfileStartByte = -20231
    FailHexfileversionnotcompatible = -20232
    failmatchBuildLabel = -32462
    failmatchDriverConfiguration = -32463
    failMotorArrowTooHigh = -32457
    FailMotorArrowTooLow = -32327
    failProductCode = -32458
    failProductCodeCB = -32459
    FailSendinglistoflpdfilestoBL = -23075
    FailSendinglistoflppfilestoBL = -23076
    FailSwitchingCodenotfoundwhileswitchingtoBL = -23077
    FailSwitchingCodenotfoundwhileswitchingtoSA = -32328
    Failtargetdidnotrespond = -32333
    Failtargetdidnotrespondtoreadproductcodewhilematching = -32334
    FailtargetdidnotrespondtoreadproductcodewhileswitchingtoBL = -23078
    FailtargetdidnotrespondtoreadproductcodewhileswitchingtoSA = -32335
    FailTragetDidnotSendStartByte0xAA_NoAnswer = -32329
    failverifyMotorArrow = -32465
    FailWrongBaudrateWLink = -32330
    FATS_file_not_found = -17935
    FIFO_overflow_error = -32325
    FileSystemError = -17938
    file_not_loaded = -17947
    find_dev_fail = -32466
    FlashError = -22790
    general_exception_error = -32467
    HexFile_Missing = -20233
    HexPath_Missing = -17939
    HWCalibrationDataLength = -32340
    IO_interface_not_available = -32349
    IO_read_access_error = -32350
    IO_write_access_error = -32351
    Jos_Missing = -20234
    License_expired = -16643
    License_invalid = -16644
    License_locked = -16645
    License_not_found = -16646
    License_read_failed = -16647
    License_write_failed = -16648
    License_wrong_device = -16649
    LIN_bus_error = -24422
    LIN_response_timeout_error = -24423
    MeasurementRange_Failed = -32360
    MeasurementTable_Failed = -32361
    missing_emergency_stop_error = -32469
    NotSupportedFunction = -28198
    no_longer_supported = -28225
    no_subfolder_allowed_in_mass_storage = -17948
    NumberOfNodesDoNotMatch = -32376
    open_dev_fail = -32470
    ParFile_Missing = -17943
    PcapAuthentication_signal_timeout = -24430
    Pilot_aborted = -32388
    Pilot_failed = -32389
    Pilot_failed_timeout = -24431
    Pilot_not_started = -32390
    Pilot_verify_failed = -32391
    Pilot_waiting_for_message = -32392
    PlausibilityCheck_Failed = -32393
    ProductCodeWrong = -32395
    ProductCodeWrongFormat = -32396
    remove_added_password_first = -32472
    safety_relay_fault = -32473
    Selftest_failed = -32405
    Selftest_procedure_not_processed = -32406
    Selftest_wrong_number_of_measurements = -32407
    Selftest_wrong_number_of_table = -32408
    Session_Timeout = -24468
    sleep_mode_aborted = -32474
    SPI_framing_error = -32402
    SPI_parity_error = -32403
    StorageFileWrongFormat = -17944
    target_device_type_not_valid = -32475
    timeout = -24469
    unexpected_command_error = -32476
    UnknownError = -32424
    UnknownHardware = -32426
    Unknown_Error = -32420
    unsecure_comm_or_math_error = -32478
    unsecure_file_name_error = -17949
    unsecure_file_or_folder_location_error = -17950
    USB_device_busy = -28216
    USB_device_removed = -28217
    USB_signal_timeout = -28218
    version_conflict_bootloader = -23082
    version_conflict_error = -32479
    version_conflict_hardware = -32480
    WRITE_ERROR = -24475
    WrongFormatOfIUCharacteristicData = -32436
    wrong_factory_image_transmission_mode = -19763
    wrong_flash_image_file = -20235
    wrong_folder_content = -17952
    wrong_image_file = -19764
    wrong_mass_storage_handle = -17953
    wrong_mode = -32481
    wrong_parameter = -17699
    wrong_transfer_state = -32482
    ZippWrongFormat = -32437

    ''' <summary>
    ''' Further CommHigh codes, numbered from -3000001 downwards.
    ''' </summary>
    ApplicationSwitching_Failed = -3000001
    BootloaderInitializationError = -3000002
    Bootloader_ConnectError = -3000003
    CBDataDownloadError = -3000004
    CBFirmwareVersionNotSupportXCP_CAN = -3000005
    CBFirmwareVersionNotSupportXCP_UART = -3000006
    CBIDReadFailure = -3000007
    CBImageNotFound = -3000008
    CBInitializeFailed = -3000009
    CBMCUNotSupported = -3000010
    CBNotCalibrated = -3000011
    CBNotSet = -3000012
    CbNotSupported = -3000013
    CB_COMMIT_ERROR = -3000014
    CB_COMMIT_ERROR_BASE = -3000015
    CB_ConnectError = -3000016
    CB_DOWNLOAD_ERROR = -3000017
    CB_FUNCTION_NOT_ALLOWED_NOT_SUPPORTED_CB = -3000018
    CB_INVALID_DATA_LENGTH = -3000019
    CB_NOT_AVAILABLE_IN_CBLIST = -3000020
    CB_UPLOAD_ERROR = -3000021
    CB_WRITE_ERROR = -3000022
    ClearFaultMemoryFailed = -3000023
    CommandNotSupported = -3000024
    CommitData = -3000025
    CompareDongleNotEqual = -3000026
    ControlBoxNotConnected = -3000027
    ControlBoxNotResponding = -3000028
    ControlBoxNotWritable = -3000029
    CONTROLBOX_ERROR = -3000030
    CTR_ERROR_COMMUNICATION_NOT_ALLOWED_OF_BRANDING = -3000031
    CTR_ERROR_PTYPE_NOT_MATCHING = -3000032
    CTR_METADATA_NOT_SUPPORTED_BY_DEVICE = -3000033
    CTR_NO_PARAMETER_DEFINITION_FOUND = -3000034
    DataSizeMismatch = -3000035
    DB_connection_failed = -3000036
    DB_entry_locked = -3000037
    DB_write_failed = -3000038
    DeviceIO = -3000039
    DeviceTypeDoesNotFitData = -3000040
    DEVICE_NOT_SUPPORTED = -3000041
    dev_restart_fail = -3000042
    DifferentDeviceTypes = -3000043
    DifferentDeviceTypesConnected = -3000044
    Disconnect_failed = -3000045
    DongleFilterDoesNotMatch = -3000046
    DONGLE_APPLICATION_ERROR_ENTRY_NOT_FOUND = -3000047
    DONGLE_CUSTOMER_DATA_ERROR_ENTRY_NOT_FOUND = -3000048
    DONGLE_ERROR_ENTRY_NOT_FOUND = -3000049
    DownloadKeySet_Error = -3000050
    DownloadRawData_Error = -3000051
    DownloadSuccess_Error = -3000052
    eCommLOGIClinkError = -3000053
    eCommParameterError = -3000054
    eConfigVersionMismatch = -3000055
    EC_COMM_ERR_UNSPECIFIC_FATAL_ERR = -3000056
    eFwParametergroupWrongOrder = -3000057
    eImageParseImageSizeTooSmall = -3000058
    eImageParseInvalidMagicNumber = -3000059
    eImageParseInvalidMftCrc = -3000060
    eImageParseInvalidOverallCrc = -3000061
    eImageParseNoByteBlock = -3000062
    eImagePArseUnhandledException = -3000063
    eImageParseUnhandledExceptionLCL = -3000064
    eMagicNumberInvalid = -3000065
    eMftCRCInvalid = -3000066
    EnterBootloader_Error = -3000067
    EnterROMBootloader_Error = -3000068
    eOrderOfParametergroupsNotUnique = -3000069
    eOverAllCRCInvalid = -3000070
    eParsingError = -3000071
    EpromImageSizeInvalid = -3000072
    ErrorAreaLocked = -3000073
    ErrorCommitNotOK = -3000074
    ErrorControlboxNotInitialized = -3000075
    ErrorDeviceClassNotImplemented = -3000076
    ErrorDownloadImage = -3000077
    ErrorIgnored = -3000078
    ErrorOnCallingFunction = -3000079
    ErrorReadFromCB = -3000080
    ErrorReadingDisplayedControlboxNameFromCB = -3000081
    ErrorReadLCLFromCB = -3000082
    ErrorReadLCLImageFromCB = -3000083
    ErrorSessionWasAutoClosed = -3000084
    ErrorUploadImage = -3000085
    ErrorVerificationFailed = -3000086
    ErrorVerifyData = -3000087
    ErrorWriteToCB = -3000088
    ErrorWritingDisplayedControlboxNameInCB = -3000089
    ERROR_ADAPTIVE_DOWNLOAD = -3000090
    ERROR_ADAPTIVE_IMAGE_VERIFY = -3000091
    ERROR_ADAPTIVE_NO_IMAGE_FOR_DOWNLOAD = -3000092
    ERROR_ADAPTIVE_UPLOAD = -3000093
    ERROR_CB_COMMIT_GENERAL_ERROR = -3000094
    ERROR_DONGLE_DATA_INVALID = -3000095
    Error_Formula_Engine = -3000096
    Error_General = -3000097
    ERROR_GET_VERSION = -3000098
    ERROR_INVALID_CONFIGDATA = -3000099
    ERROR_INVALID_PRODUCTDATA = -3000100
    Error_NoControlboxDetected = -3000101
    ERROR_PARAMETER_COMMIT = -3000102
    ERROR_PARAMETER_VALIDATION = -3000103
    Error_Parametrization_Test_Mode_Not_Set = -3000104
    ERROR_UPDATE_CODING_INFO_PARSE = -3000105
    ERROR_UPDATE_VERSION_INFO = -3000106
    ERROR_UPLOAD_DONGLE_DATA_FILE = -3000107
    ERR_CLEAR_LAYERS = -3000108
    ERR_COMM_COMMUNICATION_COMMIT_SINGLE_PARAMETER = -3000109
    ERR_COMM_COMMUNICATION_DOWNLOAD_SINGLE_PARAMETER = -3000110
    ERR_COMM_COMMUNICATION_READ_ID_DATA = -3000111
    ERR_COMM_COMMUNICATION_UPLOAD_SINGLE_PARAMETER = -3000112
    ERR_COMM_COMMUNICATION_VERIFY_SINGLE_PARAMETER = -3000113
    ERR_COMM_NOT_POSSIBLE = -3000114
    ERR_COMM_PARAMETER_VERIFY_READ_DIFFERENCE = -3000115
    ERR_CONTROLBOX_NULL = -3000116
    ERR_CP_COMMIT_PARAMETER_CP_COMMIT = -3000117
    ERR_CP_FLASH_STORAGE_CHIP_NOT_PRESENT = -3000118
    ERR_CP_FLASH_STORAGE_PROTECTED = -3000119
    ERR_DEVICE_IO = -3000120
    ERR_DIFFERENT_REVISION = -3000121
    Err_Dongle_Differs = -3000122
    ERR_DONGLE_PROGRAMMING_ERR_CB_DEFAULT_PARAMETER_COMMIT = -3000123
    ERR_FILEIO_INVALID_DATA_SIZE = -3000124
    ERR_FILEIO_NO_DATA_TO_WRITE = -3000125
    ERR_FILE_INCONSISTENCY = -3000126
    ERR_FILE_LOAD = -3000127
    ERR_FILE_SAVE = -3000128
    ERR_FW_VERSION_READ = -3000129
    ERR_ID_DATA_CHECKSUM_NOT_EQUAL = -3000130
    ERR_ID_DATA_READ = -3000131
    ERR_ID_DATA_WRITE_PROTECTED = -3000132
    ERR_INCOMPATIBLE_FILE_DEVICE = -3000133
    ERR_NO_PARAMETER_IMAGE = -3000134
    ERR_ODX_PRODUCT_INFO_READ = -3000135
    ERR_PARAMETRIZATIONDATE_READ = -3000136
    ERR_PARAMETRIZATIONDATE_WRITE = -3000137
    Err_Param_Wrong = -3000138
    ERR_READ_PARAMETER_IO = -3000139
    ERR_UNSPECIFIED_ERROR = -3000140
    ERR_WRITE_PARAMETER_IO = -3000141
    ER_FOOTER_PSCNOK = -3000142
    ER_UNKNOWN_ERROR = -3000143
    E_COMM_CB_VERSION_NOT_SUPPORTED_ERR = -3000144
    E_COMM_DOWNLOAD_DONGLE_DATA_ERR = -3000145
    E_COMM_PARSE_DONGLE_DATA_ERR = -3000146
    E_COMM_POWER_SUPPLY_WRITE_ERR = -3000147
    E_COMM_READ_ERR = -3000148
    E_COMM_UNSET_PARAMETER_WRONG_ANSWER_ERR = -3000149
    E_COMM_UPLOAD_DONGLE_DATA_ERR = -3000150
    FailedRead = -3000151
    FailedWrite = -3000152
    FailedWriteCommit = -3000153
    failFactoryDataBlock0 = -3000154
    FailFIRMWAREREVPDF = -3000155
    FailFirmwareVersionofPDFoldfirmwareversion = -3000156
    failFoundfaultyADC2 = -3000157
    FailProductCodeBLPDF = -3000158
    failProductionDataBlock0 = -3000159
    FailTragetDidnotSendStartByte0xAA = -3000160
    failUnknownPlatform = -3000161
    FaultEntriesReadSuccess_Error = -3000162
    FIFO_underflow_error = -3000163
    file_already_exists = -3000164
    FirmwareUpdate_NotSupported = -3000165
    FIRMWARE_NOT_AVAILABLE = -3000166
    FlashImageNotLoadedError = -3000167
    Flashimage_UndefinedDownload_Error = -3000168
    FWParametergroupOrderNotUnique = -3000169
    GeneralSecurityKeyError = -3000170
    GlobalPassiveWriteError = -3000171
    GlobalPassiveWriteVerificationError = -3000172
    GotoBootloaderError = -3000173
    GUIThreadError = -3000174
    HARDWARE_NOT_INITIALIZED = -3000175
    IncompatibleFirmware = -3000176
    InvalidCalibrationData = -3000177
    InvalidData = -3000178
    InvalidDeviceValue = -3000179
    InvalidInputParameter = -3000180
    InvalidParameter = -3000181
    InvalidPattern = -3000182
    InvalidResponseData = -3000183
    INVALID_EPROM_SIZE = -3000184
    Invalid_IU_Characteristic = -3000185
    IUCharactericLength = -3000186
    kApplControlboxNotInitialized = -3000187
    kApplInvalidModeOrFunction = -3000188
    kCommErr_GetVersionInfo = -3000189
    kCommErr_ImageWrongControlboxType = -3000190
    kCommErr_InvalidDongleDataChecksum = -3000191
    kCommErr_InvalidDongleDataSize = -3000192
    kCommErr_InvalidPORChecksum = -3000193
    kCommErr_ReadError = -3000194
    kCommErr_VerifyInvalidChecksum = -3000195
    kCommErr_WriteErro = -3000196
    KillIDCodesError = -3000197
    KillIDCodes_Error = -3000198
    LIST_WITH_CONNECTED_CONTROLBOX_INFO_EMPTY = -3000199
    LocalFwNotRegisteredOnImage = -3000200
    LOGICDDRIVE_ERROR_CB_CONNECT = -3000201
    LOGICDDRIVE_ERROR_CB_DISCONNECT = -3000202
    login_again = -3000203
    MergeHWCalibrationDataWithCurrentDataFailed = -3000204
    message_too_long = -3000205
    MftCrcNotCorrect = -3000206
    missing_mass_storage_folder = -3000207
    NoCommunicationWithCB = -3000208
    NoComPortAvailable = -3000209
    NoControlboxAvailable = -3000210
    NoFirmwareAvailable = -3000211
    NoImageData = -3000212
    NotSupported_FunctionWorksOnlyForDMSandDMDInline = -3000213
    NO_COMMUNICATION_DEVICES_AT_CB_COMM = -3000214
    No_controlbox_initialized = -3000215
    No_TransferDataAllowed_EEPROMProcessorBugDataFlashNotErasable = -3000216
    num_definition_error = -3000217
    OperationTimeout = -3000218
    OverallCrcNotCorrect = -3000219
    ParameterOrderNotUnique = -3000220
    PARAMETER_FILE_PARSING_ERROR = -3000221
    PARAMETER_FILE_UNKNOWN = -3000222
    PARAMETER_IS_NOTHING = -3000223
    PARAMETER_OUT_OF_RANGE = -3000224
    Pcap_power_up_required_for_button_test = -3000225
    PC_UnsupportedDevice = -3000226
    Pilot_no_response = -3000227
    PRODUCT_TYPE_MISSSMATCHING = -3000228
    ProgramHWCalibDataFailed = -3000229
    rbUnknown = -3000230
    ReadData = -3000231
    ReadIUCharacteristicFailed = -3000232
    ReadWriteError = -3000233
    READ_ERROR = -3000234
    Reprogramming_InitDiagnosticCommand_Failure = -3000235
    REQUESTED_PARAMETERFILES_MISSMATCH_CB = -3000236
    REQUESTED_PARAMETERFILES_MISSMATCH_CBFW = -3000237
    REQUESTED_PARAMETERFILES_MISSMATCH_DONGLE = -3000238
    REQUESTED_PFM_FILETYPE_NOT_SUPPORTED_BY_CB = -3000239
    RetrieveFWVersionInfo = -3000240
    RX_NO_ANSWER = -3000241
    SIZE_NOT_SET = -3000242
    StandardErrorValue = -3000243
    switch_mode_timeout = -3000244
    switch_to_application_failed = -3000245
    switch_to_bootloader_failed = -3000246
    ThreadSynchronizationTimeout = -3000247
    ThreadTimeout = -3000248
    TimeoutError = -3000249
    UnableToConnectBootloader = -3000250
    UnableToConnectCB = -3000251
    UNEXPECTED = -3000252
    UnknownDongleRevision = -3000253
    UnknownXCPCommandOnSerialProtocol = -3000254
    UnsupportedDevice = -3000255
    UpdateRunCounterFailed = -3000256
    userCancelNotAllowed = -3000257
    USM_Generic_Error = -3000258
    USM_Generic_Error_CHECK_CHECKSUM_POSITIONS = -3000259
    USM_Generic_ERROR_CREATING_BINARY_ARRAY = -3000260
    USM_Generic_ERROR_UPLOADING_IMAGE = -3000261
    USM_Port_Dongle_ERROR_DOWNLOAD_FAILED = -3000262
    USM_Port_Dongle_ERROR_UPLOAD_IMAGE = -3000263
    USM_Port_Dongle_ERROR_VERIFY_FAILED = -3000264
    USM_Port_ERROR_DOWNLOAD_FAILED = -3000265
    USM_Port_ERROR_VERIFY_FAILED = -3000266
    USM_Port_Get_Checksum_ERROR = -3000267
    V850CommitError_NoConfig = -3000268
    V850CommitError_UnknownCommitPatternErrorNumber = -3000269
    V850CommitError_UnknownError = -3000270
    V850CommonErrorChip_InvalidFactoryImageConfigVersion = -3000271
    V850CommonErrorChip_ReadFactoryImage_BlCmdError = -3000272
    V850CommonErrorChip_UploadFactoryImage_InvalidParameter = -3000273
    V850CommonErrorChip_VerifyFactoryImage_NoData = -3000274
    V850CommonErrorChip_WriteFactoryImage_BlCmdError = -3000275
    VerificationError = -3000276
    VerifyDataAreDifferent = -3000277
    WarningDoNotExecute = -3000278
    WriteDataError = -3000279
    WriteHWCalibrationDataFailed = -3000280
    WriteInternalProductInfo_failed = -3000281
    WriteIUCharacteristic = -3000282
    WriteIUCharacteristic_failed = -3000283
    WriteProductionDataError = -3000284
    WriteProductionDataForbidden = -3000285
    WrongDataLength = -3000286
    wrong_dev_id = -3000287
    _AddFirmwareImageFileSaveFailed = -3000288
    _UpdateFirmwareNoFirmwareHexFileLoaded = -3000289
    E_LOAD_IMAGE_FILE = -3000302
    E_WRITE_IMAGE_FILE = -3000303
    E_EMBEDDED_DONGLE_DOWNLOAD_IMAGE_FAILED = -3000304
    COMPortNotRecognized = -3000305
    COMPortAccessDenied = -3000306
    COMPortInUse = -3000307
    COMM_ERR_CANCELLED = -3000308
    ' HSTouchTool (009)
    COM_CB_COMMAND_DATA_ERROR = -3000309
    COM_CB_CONFIG_VERSION_ERROR = -3000310
    COM_CB_DEVICE_ID_ERROR = -3000311
    COM_CB_DEVICE_TYPE_ERROR = -3000312
    COM_CB_UNKNOWN_DEVICE = -3000313
    COM_CB_WRONG_CB_DEVICE = -3000314
    COM_ERROR_EXCEPTION = -3000315
    COM_ERROR_READ_ERROR = -3000316
    COM_ERROR_WRITE_ERROR = -3000317
    ERROR_ON_EXPORT_PARAMETER_FILE = -3000318
    ERROR_ON_IMPORT_HS_TOUCH_PARAMETER = -3000319
    ERROR_ON_NO_BUTTON_ELEMENT_SELECTED = -3000320
    ERROR_ON_WRONG_PARAMETER = -3000321
    ERR_NO_OR_UNKNOWN_DEVICE = -3000322
    ERR_PARAMETERFILE_NOT_COMPLETE = -3000323
    INTERNAL_ERROR = -3000324
    NO_FILE_SELECTED = -3000325
    TOOL_ERROR_CHECK_PARAMETER = -3000326
    TOOL_NO_PARAMETER = -3000327
    '***************************************************************************************************

End Enum
