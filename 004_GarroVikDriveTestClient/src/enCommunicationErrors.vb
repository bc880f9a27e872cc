''' <summary>
''' OK is the only member that is not negative. The numbers have gaps, so casting a raw code that is
''' not listed here gives a value with no member name.
''' </summary>
Public Enum enCommunicationErrors As Long
    OK = 0
    '*********************************************
    '* negativ values for callback function
    '* store class communication errors here
    '* -1 ... -50
    '*********************************************
    USER_CANCEL = -1
    ''' <summary>
    ''' USER_CANCEL, this code and DATA_NOT_AVAILABLE are also negative, so a negative result does
    ''' not by itself mean a fault.
    ''' </summary>
    NO_MODIFICATION_DONE = -2
    ''' <summary>
    ''' Reads or store data but no database connection
    ''' </summary>
    DB_NOT_CONNECTED_ERROR = -3
    ''' <summary>
    ''' Error on using database
    ''' </summary>
    DB_SQL_DML_ERROR = -4
    ''' <summary>
    ''' SW update from the database is required to perform this action
    ''' </summary>
    SW_UPDATE_REQUIRED_ERROR = -5
    CONFIGFILE_OUTDATED_ERROR = -6
    DATA_NOT_AVAILABLE = -7
    WRONG_LICENSE_ERROR = -8
    ''' <summary>
    ''' Could not find the path / file
    ''' </summary>
    FILE_NOT_FOUND_ERROR = -9
    FILE_CREATION_ERROR = -10
    FILE_READ_ERROR = -11
    FILE_SAVE_ERROR = -12
    ''' <summary>
    ''' Error while reading config file due to inconsistent/incompatible data format.
    ''' </summary>
    FILE_INCOMPATIBLE_ERROR = -13
    ''' <summary>
    ''' Another instance of the application is accessing the file.
    ''' </summary>
    FILE_ACCESS_ERROR = -14
    ''' <summary>
    ''' com port / pipe not open
    ''' </summary>
    COMPORT_CLOSED = -15
    COMPORT_ERROR = -16
    CB_COMMUNICATION_ERROR = -17
    INCORRECT_NUMBER_OF_DEVICES_CONNECTED = -18
    CONTROLBOX_APPLPARAM_REVERTED = -19
    CONTROLBOX_NOT_SUPPORTED = -20
    CONTROLBOX_INIT_ERROR = -21
    CONTROLBOX_CONNECT_ERROR = -22
    CONTROLBOX_DISCONNECT_ERROR = -23
    CONTROLBOX_DOWNLOAD_ERROR = -24
    CONTROLBOX_UPLOAD_ERROR = -25
    CONTROLBOX_LCL_UPLOAD_ERROR = -26
    ''' <summary>
    ''' Failed to write the new firmware image to the flash memory of the Control Box.
    ''' </summary>
    CONTROLBOX_COMMIT_ERROR = -27
    ''' <summary>
    ''' The uploaded firmware image did not verify against the expected one.
    ''' </summary>
    CONTROLBOX_VERIFY_ERROR = -28
    CONTROLBOX_VERSIONCHECK_ERROR = -29
    CONTROLBOX_GENERAL_ERROR = -30
    BOOTLOADER_CMD_NOT_SUPPORTED = -31
    ''' <summary>
    ''' Failed to erase flash pages during firmware upgrade procedure
    ''' </summary>
    BOOTLOADER_CMDERASEPAGE_ERROR = -33
    BOOTLOADER_CMDWRITEEEPROM_ERROR = -34
    BOOTLOADER_CMDBLINF_ERROR = -35
    BOOTLOADER_CMDBLWRITERESETV_ERROR = -36
    ''' <summary>
    ''' Failed to write a flash page (64 bytes)
    ''' </summary>
    BOOTLOADER_CMDWRITEPAGE_ERROR = -37
    BOOTLOADER_CMDBLWRITEAPPHDR_ERROR = -38
    BOOTLOADER_CMDREADY_ERROR = -39
    ''' <summary>
    ''' failed to jump into bootloader
    ''' </summary>
    BOOTLOADER_ENTERBL_ERROR = -40

    WRONG_HWCALIBDATA_MERGEPATTERN_ERROR = -44
    WRONG_HWCALIBDATA_ERROR = -45
    HWCALIBDATAFILE_READ_ERROR = -46
    HWCALIBDATA_WRITE_ERROR = -47
    HWCALIBDATA_COMPARE_ERROR = -48
    ''' <summary>
    ''' The DTSERVER codes run from -50 to -57, past the -1 to -50 block named in the header
    ''' comment.
    ''' </summary>
    DTSERVER_SINGLEINSTANCE_MUTEX_ERROR = -50
    DTSERVER_NAMEDPIPE_SERVER_ERROR = -51
    DTSERVER_CONNECTION_ERROR = -52
    DTSERVER_DISCONNECTED_ERROR = -53
    DTSERVER_MEASUREMENT_IN_PROGRESS_ERROR = -54
    DTSERVER_NOT_RUNNING_ERROR = -55
    DTSERVER_SEND_ERROR = -56
    DTSERVER_INVALID_DATA_ERROR = -57

    LCL_NOT_SUPPORTED = -69
    INCOMPATIBLE_CONTROLBOX = -70
    ''' <summary>
    ''' Used to define if parameter is not compatible with actual firmware rev
    ''' </summary>
    INCOMPATIBLE_FIRMWARE_REV = -71
    ''' <summary>
    ''' The file does not contains the correct controlbox type
    ''' </summary>
    WRONG_CONTROLBOX_TYPE_ERROR = -72
    ''' <summary>
    ''' Slave and master CB are different types.  
    ''' </summary>
    MIXED_CONTROLBOX_TYPES_ERROR = -73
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

    ''' <summary>
    ''' These codes repeat the order of the HWCALIBDATA codes at -45 to -48: wrong data, file read,
    ''' write, then compare.
    ''' </summary>
    WRONG_IUCHARACTERISTIC_ERROR = -86
    IUCHARACTERISTICFILE_READ_ERROR = -87
    IUCHARACTERISTIC_WRITE_ERROR = -88
    IUCHARACTERISTIC_COMPARE_ERROR = -89

    WRONG_INTERNALPRODUCTINFO_ERROR = -98
    WRITE_INTERNALPRODUCTINFO_ERROR = -99

    HEXFILE_INCOMPATIBLE_ERROR = -100
    ''' <summary>
    ''' Magic number in the file header does not match with the one sent by the device.  File may belong to another product.
    ''' </summary>
    WRONG_MAGICNUMBER_ERROR = -101
    ''' <summary>
    ''' Device stores the checksum of the flash semi-images before each jump to bootloader.  After a power cycle or reset the image is checked.  If there is a mismatch against the stored one, device may enter a defective state and goes to bootloader after the initial start up.
    ''' </summary>
    FLASHIMAGE_CHECKSUM_ERROR = -102
    BINARY_ADDRESS_ERROR = -105
    RECORDLINE_PREFIX_ERROR = -110
    RECORDLINE_LENGTH_ERROR = -111
    RECORDLINE_OFFSET_ERROR = -112
    RECORDLINE_UNKNOWN_RECTYPE_ERROR = -113
    RECORDLINE_CHECKSUM_ERROR = -114
    CONVERT_GENERAL_ERROR = -120
    CONVERT_CALCULATION_ERROR = -121
    CONVERT_RULES_ERROR = -122
    CONVERT_RULES_LIMITATION_ERROR = -123
    COMPARER_GENERAL_ERROR = -125
    COMPARER_INCOMPATIBLE_PARAMETERFILE = -126
    COMPARER_INCOMPATIBLE_PARAMETERIMAGE = -127
    ID_NOTDEFINED = -130
    ARRAYINDEX_NOTDEFINED = -131
    ''' <summary>
    ''' Parameter data is not valid.  Min/Max/Default parameters may be outdated.
    ''' </summary>
    VALUE_NOT_VALID_ERROR = -132
    CALCULATION_ERROR = -133
    RULE_ERROR = -134
    INSUFFICIENT_ACCESS_RIGHTS = -135
    CONFIGTEST_GENERAL_ERROR = -140
    ''' <summary>
    ''' Test config file was not found in the working directory.  Make sure that any outdated files are deleted manually before re-running application setup utility.
    ''' </summary>
    CONFIGTEST_FILE_NOTFOUND_ERROR = -141
    ''' <summary>
    ''' Driver or Dongle firmware forces the service to reload the config file.  Perform setup again to update the config files.
    ''' </summary>
    CONFIGTEST_INCOMPATIBLE_CBORFW_ERROR = -142

    IMAGEFILE_NOTFOUND_ERROR = -150
    IMAGEFILE_READ_ERROR = -151
    IMAGEFILE_SAVE_ERROR = -152
    IMAGEFILE_INCOMPATIBLE_ERROR = -153
    ''' <summary>
    ''' Its value -136 lies between INSUFFICIENT_ACCESS_RIGHTS and CONFIGTEST_GENERAL_ERROR, outside
    ''' the -150 image file block, so a range test over -150 to -159 does not include it.
    ''' </summary>
    IMAGEFILE_COMPARE_MISMATCH_ERROR = -136

    IMPORT_MISSING_FW_INFO_ERROR = -161
    IMPORT_WRONG_FW_REV_ERROR = -162
    IMPORT_MISSING_PSC_ERROR = -163
    IMPORT_WRONG_PS_ERROR = -164

    EPROMIMAGE_GENERATE_PARSE_ERROR = -170
    EPROMIMAGE_LCL_PARSING_ERROR = -171
    EPROMIMAGE_NOTAVAILABLE_ERROR = -172
    EPROMIMAGE_CRC_MFT_ERROR = -173
    EPROMIMAGE_CRC_OVERALL_ERROR = -174
    EPROMIMAGE_MFT_POINTER_ERROR = -175
    EPROMIMAGE_MFT_IMAGESIZE_ERROR = -176
    EPROMIMAGE_WRONG_P_OR_PG_ORDER_ERROR = -178
    EPROMIMAGE_SIZE_ERROR = -179

    FLASHIMAGE_GENERAL_ERROR = -180
    FLASHIMAGE_PARSING_ERROR = -181
    FLASHIMAGE_READ_ERROR = -182
    FLASHIMAGE_NOT_LOADED_ERROR = -183
    FLASHIMAGE_INCOMPATIBLE_ERROR = -184
    FLASHIMAGE_NOTFOUND_ERROR = -185
    FLASHING_GENERAL_ERROR = -186

    DONGLE_GENERAL_ERROR = -190
    ''' <summary>
    ''' This and DONGLE_NOT_CONNECTED report a state, yet they are negative like the errors, so a
    ''' sign test alone cannot tell them apart from failures.
    ''' </summary>
    DONGLE_CONNECTED = -191
    DONGLE_NOT_CONNECTED = -192
    DONGLE_UNKNOWN_FORMAT_ERROR = -193
    DONGLE_WRONG_CB_TYPE_ERROR = -194
    DONGLE_PARSING_ERROR = -195
    DONGLE_UPLOAD_ERROR = -196
    DONGLE_DOWNLOAD_ERROR = -197
    ''' <summary>
    ''' Dongle firmware failed to write the EEPROM
    ''' </summary>
    DONGLE_COMMIT_ERROR = -198
    ''' <summary>
    ''' Dongle firmware detects that the EEPROM content not same with the buffered one
    ''' </summary>
    DONGLE_VERIFY_ERROR = -199

    SINGLE_HALL_SYSTEM_NOT_SUPPORTED_ERROR = -200
    HWCALIB_ACTID_PULLUP_INVALID_ERROR = -201
    ''' <summary>
    ''' i.e. HallCalib.xml not found under the Configdirectory of the DriveTest
    ''' </summary>
    DRIVETEST_FILE_NOT_FOUND = -220
    DRIVETEST_DATA_NOT_AVAILABLE = -221
    DRIVETEST_FW_NOT_SUPPORTED_ERROR = -222
    DRIVETEST_IDDATA_PARSE_ERROR = -223
    DRIVETEST_AUTOMOVE_NOT_SUCCESSFUL = -224
    DRIVETEST_MEASUREMENT_LIMIT_EXCEEDED = -225
    DRIVETEST_MEASUREMENT_NOT_SUCCESSFUL = -226
    BURNINTESTER_GOTOBOOTLOADER_ERROR = -231
    CONTROLBOX_EEPROM_PROCESSOR_BUG = -240

    CONFIG_EXPORT_ERROR = -250

    ''' <summary>
    ''' Dll function is called in the wrong order 
    ''' </summary>
    BAD_COMMAND_CALL_ERROR = -252
    ''' <summary>
    ''' This is the most negative of the class codes. Only the external library range from -2700000
    ''' lies below it.
    ''' </summary>
    GENERAL_ERROR = -255

    'external dll failure error codes are maped as negative values in the range of 
    'starting from -2700000 
    'so min = -2700000
    'so max = -3000000
    CB_COMMIT_UNKNOWN_ERROR = -2700000 'Control Box Commit Unknown Error range = 2700000
    ''' <summary>
    ''' The offsets from CB_COMMIT_UNKNOWN_ERROR are the single bit values 1, 2, 4, 16, 32 and 64;
    ''' for example -2700032 is -2700000 minus 32.
    ''' </summary>
    CB_COMMIT_FACTORY_PARAMIMAGE_INVALID = -2700001
    CB_COMMIT_FACTORY_PARAM_MINMAX_FAILED = -2700002
    CB_COMMIT_FACTORY_PARAMSETTER_FAILED = -2700004
    '0x0000010 - 0x000FFFF Reserved
    CB_COMMIT_APPL_PARAMIMAGE_INVALID = -2700016
    CB_COMMIT_APPL_PARAM_MINMAX_FAILED = -2700032
    CB_COMMIT_APPL_PARAM_SETTERFAILED = -2700064
    '-2710000 to -29999999 = Dll failure code Range to applicaiton layer now a day is no more than 100000

End Enum
