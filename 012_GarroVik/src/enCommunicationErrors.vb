''' <summary>
''' Every member except OK is negative. All values fit in Integer (the lowest is -2700128), so a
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

End Enum
