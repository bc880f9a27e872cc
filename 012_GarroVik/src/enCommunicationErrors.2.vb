''' <summary>
''' OK is the only member that is not below zero. Treat every number as fixed: changing or
''' reusing one alters the meaning of codes already returned, stored or logged.
''' </summary>
Public Enum enCommunicationErrors As Long
    ' Annotation:
    ' * Probably all "uncommented" error messages are somewhere implemented and defined.
    ' * Only the commenting of those messages are missing so far

    OK = 0
    ''' <summary>
    ''' USER_CANCEL and NO_MODIFICATION_DONE are negative like the real failures, so a plain
    ''' below-zero test counts them as errors too.
    ''' </summary>
    USER_CANCEL = -1
    NO_MODIFICATION_DONE = -2
    DB_NOT_CONNECTED_ERROR = -3                 ' used in ParameterChangeComparerController.vb, clsDataStore.vb
    DB_SQL_DML_ERROR = -4                       ' used in clsDataStore.vb
    SW_UPDATE_REQUIRED_ERROR = -5
    CONFIGFILE_OUTDATED_ERROR = -6
    DATA_NOT_AVAILABLE = -7
    WRONG_LICENSE_ERROR = -8
    FILE_NOT_FOUND_ERROR = -9
    FILE_CREATION_ERROR = -10
    FILE_READ_ERROR = -11
    FILE_SAVE_ERROR = -12
    FILE_INCOMPATIBLE_ERROR = -13
    FILE_ACCESS_ERROR = -14

    ' SCON - Serial Communication Errors
    COMPORT_CLOSED = -15                         ' Could not open COM-port
    COMPORT_ERROR = -16                          ' COMPort couldn't be accessed first in DTM.New or implicit first access to the comport later during measurement
    CB_COMMUNICATION_ERROR = -17                 ' Protocoll and application communication problems like timeout, device not found, ...
    INCORRECT_NUMBER_OF_DEVICES_CONNECTED = -18
    CONTROLBOX_APPLPARAM_REVERTED = -19
    CONTROLBOX_NOT_SUPPORTED = -20

    ' ControlBox Specific Communication Errors
    CONTROLBOX_INIT_ERROR = -21
    CONTROLBOX_CONNECT_ERROR = -22
    CONTROLBOX_DISCONNECT_ERROR = -23
    CONTROLBOX_DOWNLOAD_ERROR = -24
    CONTROLBOX_UPLOAD_ERROR = -25
    CONTROLBOX_LCL_UPLOAD_ERROR = -26
    CONTROLBOX_COMMIT_ERROR = -27
    CONTROLBOX_VERIFY_ERROR = -28
    CONTROLBOX_VERSIONCHECK_ERROR = -29
    CONTROLBOX_GENERAL_ERROR = -30

    ' ControlBox Bootloader specific communication errors
    BOOTLOADER_CMD_NOT_SUPPORTED = -31
    ''' <summary>
    ''' -32 is not assigned; the bootloader codes go from -31 straight to -33.
    ''' </summary>
    BOOTLOADER_CMDERASEPAGE_ERROR = -33
    BOOTLOADER_CMDWRITEEEPROM_ERROR = -34
    BOOTLOADER_CMDBLINF_ERROR = -35
    BOOTLOADER_CMDBLWRITERESETV_ERROR = -36
    BOOTLOADER_CMDWRITEPAGE_ERROR = -37
    BOOTLOADER_CMDBLWRITEAPPHDR_ERROR = -38
    BOOTLOADER_CMDREADY_ERROR = -39
    BOOTLOADER_ENTERBL_ERROR = -40

    ' Calibration
    ' - free: -41
    ' - free: -42
    ' - free: -43
    WRONG_HWCALIBDATA_MERGEPATTERN_ERROR = -44
    WRONG_HWCALIBDATA_ERROR = -45
    HWCALIBDATAFILE_READ_ERROR = -46
    HWCALIBDATA_WRITE_ERROR = -47
    HWCALIBDATA_COMPARE_ERROR = -48
    ' - free: -49

    ' Measurement apllication errors
    DTSERVER_SINGLEINSTANCE_MUTEX_ERROR = -50
    DTSERVER_NAMEDPIPE_SERVER_ERROR = -51
    DTSERVER_CONNECTION_ERROR = -52
    DTSERVER_DISCONNECTED_ERROR = -53
    DTSERVER_MEASUREMENT_IN_PROGRESS_ERROR = -54
    DTSERVER_NOT_RUNNING_ERROR = -55
    DTSERVER_SEND_ERROR = -56
    DTSERVER_INVALID_DATA_ERROR = -57

    ''' <summary>
    ''' Codes -58 to -68 are not assigned.
    ''' </summary>
    LCL_NOT_SUPPORTED = -69                      ' used in clsControlboxV4.vb

    ''' <summary>
    ''' The next blocks follow in tens: the -70s for compatibility and the -80s for licences.
    ''' </summary>
    INCOMPATIBLE_CONTROLBOX = -70
    INCOMPATIBLE_FIRMWARE_REV = -71
    WRONG_CONTROLBOX_TYPE_ERROR = -72
    MIXED_CONTROLBOX_TYPES_ERROR = -73                          ' used in Navigation PlugIn
    UNKNOWN_DEVICE_TYPE = -74
    FIRMWARE_REV_NOT_SUPPORTED = -75
    CONTROLBOX_TYPE_NOT_SUPPORTED = -76
    BOOTLOADER_NOT_SUPPORTED = -77
    DOWN_OR_UPGRADE_NOT_ALLOWED_ERROR = -78
    COMMUNICATION_OR_ADDRESS_CONFICT_ERROR = -79

    LICENSE_OUTOFSTOCK_ERROR = -80
    LICENSE_NOINTERNET_CONNECTION_ERROR = -81
    LICENSE_INV_RAK_ERROR = -82
    LICENSE_INV_CUSTOMERID_ERROR = -83
    LICENSE_INV_PRODUCTID_ERROR = -84
    LICENSE_GENERAL_ERROR = -85

    ' IU Characteristic
    WRONG_IUCHARACTERISTIC_ERROR = -86                          ' used in NutRunner_Note_Controller_Base.vb
    IUCHARACTERISTICFILE_READ_ERROR = -87
    IUCHARACTERISTIC_WRITE_ERROR = -88
    IUCHARACTERISTIC_COMPARE_ERROR = -89

    ' ControlBox Specific Errors
    WRONG_INTERNALPRODUCTINFO_ERROR = -98
    WRITE_INTERNALPRODUCTINFO_ERROR = -99

    ' Binary Image Parsing Errors 
    HEXFILE_INCOMPATIBLE_ERROR = -100
    WRONG_MAGICNUMBER_ERROR = -101
    FLASHIMAGE_CHECKSUM_ERROR = -102                            ' used in Primary ControlBox
    '    - free -103
    '    - free -104
    BINARY_ADDRESS_ERROR = -105

    ' Record file (.hex) parsing errors  -110 to -115
    RECORDLINE_PREFIX_ERROR = -110
    RECORDLINE_LENGTH_ERROR = -111
    RECORDLINE_OFFSET_ERROR = -112
    RECORDLINE_UNKNOWN_RECTYPE_ERROR = -113
    RECORDLINE_CHECKSUM_ERROR = -114

    ' VersionCheck
    CONVERT_GENERAL_ERROR = -120                                ' used in DataStore.vb an clsImageFileCollection.vb
    CONVERT_CALCULATION_ERROR = -121
    CONVERT_RULES_ERROR = -122
    CONVERT_RULES_LIMITATION_ERROR = -123                       ' used in ControlBox.vb

    ' Comparer
    COMPARER_GENERAL_ERROR = -125
    COMPARER_INCOMPATIBLE_PARAMETERFILE = -126
    COMPARER_INCOMPATIBLE_PARAMETERIMAGE = -127

    ''' <summary>
    ''' General value and rule errors continue from -130. IMAGEFILE_COMPARE_MISMATCH_ERROR below
    ''' also lies in this range, at -136.
    ''' </summary>
    ID_NOTDEFINED = -130
    ARRAYINDEX_NOTDEFINED = -131
    VALUE_NOT_VALID_ERROR = -132                                ' used e.g. for min max error
    CALCULATION_ERROR = -133
    RULE_ERROR = -134                                           ' used in EepromImage.vb, Convert.vb and ControlBox.validateParamter
    INSUFFICIENT_ACCESS_RIGHTS = -135
    CONFIGTEST_GENERAL_ERROR = -140
    CONFIGTEST_FILE_NOTFOUND_ERROR = -141
    CONFIGTEST_INCOMPATIBLE_CBORFW_ERROR = -142

    IMAGEFILE_NOTFOUND_ERROR = -150
    IMAGEFILE_READ_ERROR = -151
    IMAGEFILE_SAVE_ERROR = -152
    IMAGEFILE_INCOMPATIBLE_ERROR = -153                          ' used in clsImageFileCollection, clsParameterImageCollection
    ''' <summary>
    ''' Listed with the -150 image-file codes but valued -136, so do not infer a code's group
    ''' from its numeric range.
    ''' </summary>
    IMAGEFILE_COMPARE_MISMATCH_ERROR = -136


    ''' <summary>
    ''' -160 is not assigned; the import codes start at -161.
    ''' </summary>
    IMPORT_MISSING_FW_INFO_ERROR = -161
    IMPORT_WRONG_FW_REV_ERROR = -162
    IMPORT_MISSING_PSC_ERROR = -163
    IMPORT_WRONG_PS_ERROR = -164

    EPROMIMAGE_GENERATE_PARSE_ERROR = -170
    EPROMIMAGE_LCL_PARSING_ERROR = -171
    EPROMIMAGE_NOTAVAILABLE_ERROR = -172                        ' used in clsControllBox.vb
    EPROMIMAGE_CRC_MFT_ERROR = -173
    EPROMIMAGE_CRC_OVERALL_ERROR = -174
    EPROMIMAGE_MFT_POINTER_ERROR = -175
    EPROMIMAGE_MFT_IMAGESIZE_ERROR = -176
    ''' <summary>
    ''' -177 is not assigned.
    ''' </summary>
    EPROMIMAGE_WRONG_P_OR_PG_ORDER_ERROR = -178                 ' used in clsControlBox.vb
    EPROMIMAGE_SIZE_ERROR = -179                                ' used in clsControlBox.vb


    ' Convert to bin (-180 to -184 )
    FLASHIMAGE_GENERAL_ERROR = -180                             ' clsControllBox.createFlashImageFromParameterImage
    FLASHIMAGE_PARSING_ERROR = -181
    FLASHIMAGE_READ_ERROR = -182
    FLASHIMAGE_NOT_LOADED_ERROR = -183                          ' used in clstrackManager.vb
    FLASHIMAGE_INCOMPATIBLE_ERROR = -184                        ' used in clsControlBox.DownloadApplicationImage
    FLASHIMAGE_NOTFOUND_ERROR = -185

    ' Communication specific errors for HostCommands
    FLASHING_GENERAL_ERROR = -186

    ' DONGLE Errors:
    DONGLE_GENERAL_ERROR = -190
    DONGLE_CONNECTED = -191
    DONGLE_NOT_CONNECTED = -192
    DONGLE_UNKNOWN_FORMAT_ERROR = -193
    DONGLE_WRONG_CB_TYPE_ERROR = -194
    DONGLE_PARSING_ERROR = -195
    DONGLE_UPLOAD_ERROR = -196
    DONGLE_DOWNLOAD_ERROR = -197
    DONGLE_COMMIT_ERROR = -198
    DONGLE_VERIFY_ERROR = -199

    ' Calibration errors
    SINGLE_HALL_SYSTEM_NOT_SUPPORTED_ERROR = -200
    HWCALIB_ACTID_PULLUP_INVALID_ERROR = -201

    ' Drivetest errors
    DRIVETEST_FILE_NOT_FOUND = -220
    DRIVETEST_DATA_NOT_AVAILABLE = -221
    DRIVETEST_FW_NOT_SUPPORTED_ERROR = -222
    DRIVETEST_IDDATA_PARSE_ERROR = -223
    DRIVETEST_AUTOMOVE_NOT_SUCCESSFUL = -224
    DRIVETEST_MEASUREMENT_LIMIT_EXCEEDED = -225
    DRIVETEST_MEASUREMENT_NOT_SUCCESSFUL = -226

    ' BurninTester errors
    BURNINTESTER_GOTOBOOTLOADER_ERROR = -231

    ' "Hardware bug" in EEPROM-Prozessor
    CONTROLBOX_EEPROM_PROCESSOR_BUG = -240

    ' auto Configuration "export" errors
    CONFIG_EXPORT_ERROR = -250

    BAD_COMMAND_CALL_ERROR = -252
    ''' <summary>
    ''' -255 is the lowest of the small codes; only the commit codes below it are further from
    ''' zero.
    ''' </summary>
    GENERAL_ERROR = -255


    'CB Errors for Commit
    CB_COMMIT_UNKNOWN_ERROR = -2700000
    ''' <summary>
    ''' Commit codes are -2700000 minus one bit. Factory failures use 1, 2 and 4, application
    ''' failures use 16, 32 and 64, and 8 is not used. E.g. -2700000 - 16 = -2700016.
    ''' </summary>
    CB_COMMIT_FACTORY_PARAMIMAGE_INVALID = -2700001
    CB_COMMIT_FACTORY_PARAM_MINMAX_FAILED = -2700002
    CB_COMMIT_FACTORY_PARAMSETTER_FAILED = -2700004
    CB_COMMIT_APPL_PARAMIMAGE_INVALID = -2700016
    CB_COMMIT_APPL_PARAM_MINMAX_FAILED = -2700032
    CB_COMMIT_APPL_PARAM_SETTERFAILED = -2700064
End Enum
