' Keeps the image byte arrays, flash parsers and parameter data that the higher communication
' layer works on, and wraps file loading and saving so each result comes back as an
' enCommunicationErrors code paired with an SCommunicationError. Most file methods pass the call
' to the clsXmlZipFileHandler held by the session data. They then convert the returned code
' through the same Select Case. Flash image files are parsed into IFlasher objects kept in
' Flasher. The query and delegate methods read entry 0 or walk that list, so a load method must
' succeed before they give anything useful. The shared ErrorMapping turns a bare code into the
' same pair.
Option Strict On
Option Explicit On
Option Infer Off

Imports GarroVik.Communication.DataTypes
Imports GarroVik.Communication.General
Imports GarroVik.Communication.Accessory
Imports GarroVik.Communication.Accessory.LOGIClink
Imports GarroVik.FlashTool
Imports GarroVik.FlashTool.DataTypes
Imports GarroVik.FlashTool.Parser
Imports GarroVik.ObjectData
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Tools.Utilities

Namespace CommHigh
    ''' <summary>
    ''' One instance works on one session object. SessionData must be set before any file method
    ''' runs, because XmlZipFileHandler is read from it on every call. State sits in plain fields
    ''' behind pass-through properties, so callers can swap whole arrays and lists, and no locking
    ''' is done around them.
    ''' </summary>
    Public Class CommData

#Region "Inner Classes"
        ''' <summary>
        ''' Carries five shunt calibration settings. As a Structure it is copied on assignment, so
        ''' changing a copy leaves the original alone. A default instance has every integer at 0 and
        ''' CheckIsAlive False.
        ''' </summary>
        Public Structure SShuntCalibrationData
            Public MotCurrentScalingFactor As Integer
            Public WarmUpTime As Integer
            Public SampleRate As Integer
            Public SampleSleepTime As Integer
            Public CheckIsAlive As Boolean

            ''' <summary>
            ''' Copies each argument into its field in declaration order. No range checks are made,
            ''' so zero or negative times and rates are stored as given.
            ''' </summary>
            Public Sub New(ByVal iMotCurrentScalingFactor As Integer, ByVal iWarmUpTime As Integer, ByVal iSampleRate As Integer, ByVal iSampleSleepTime As Integer, ByVal bCheckIsAlive As Boolean)
                MotCurrentScalingFactor = iMotCurrentScalingFactor
                WarmUpTime = iWarmUpTime
                SampleRate = iSampleRate
                SampleSleepTime = iSampleSleepTime
                CheckIsAlive = bCheckIsAlive
            End Sub
        End Structure

        ''' <summary>
        ''' Groups the addresses taken from one semicolon-separated text, together with the
        ''' constants and direction enum used alongside them. As a Structure, a default instance has
        ''' every address at 0.
        ''' </summary>
        Public Structure SRelaisAndMosfetAddresses

            ''' <summary>
            ''' Stored as a Byte, so NONE, being 0, is also the value of a variable of this type
            ''' that was never set.
            ''' </summary>
            Enum enDrivingDirection As Byte
                NONE = 0
                UP = 1
                DOWN = 2
            End Enum

            Public DirectionAddress As Long
            Public PWMAddress As Long
            Public EnableMotCurrentMeasurementAddress As Long
            Public MotCurrentAddress As Long
            ''' <summary>
            ''' Treats 0 as "no address", which is what the constructor leaves when the fourth field
            ''' is missing. A negative converted value also counts as unavailable, because the test
            ''' is strictly greater than zero.
            ''' </summary>
            Public ReadOnly Property IsMotCurrentAddressAvailable As Boolean
                Get
                    Return MotCurrentAddress > 0
                End Get
            End Property
            Public Const DIRECTION_BIT_LENGTH As Integer = 2
            Public Const PWM_BYTE_LENGTH As Integer = 2



            ''' <summary>
            ''' Expects at least three fields. The text is split on ';' and indexes 0, 1 and 2 are
            ''' read with no length check, so fewer fields throw IndexOutOfRangeException, and a
            ''' Nothing text fails at Split. Example: "a;b;c" sets three addresses and leaves
            ''' MotCurrentAddress at 0, so IsMotCurrentAddressAvailable is False. "a;b;c;d" also
            ''' fills MotCurrentAddress. Fields past the fourth are ignored.
            ''' </summary>
            Public Sub New(ByVal strAddresses As String)
                Dim arrAddresses As String() = strAddresses.Split(";"c)
                DirectionAddress = clsConvert.convertHexStringToInteger(arrAddresses(0))
                PWMAddress = clsConvert.convertHexStringToInteger(arrAddresses(1))
                EnableMotCurrentMeasurementAddress = clsConvert.convertHexStringToInteger(arrAddresses(2))
                ' This length check is what makes the fourth field optional. Without it a
                ' three-field text would throw on index 3.
                If arrAddresses.Length >= 4 Then
                    MotCurrentAddress = clsConvert.convertHexStringToInteger(arrAddresses(3))
                End If
            End Sub
        End Structure
#End Region

#Region "Members for public Properties"
        ''' <summary>
        ''' Backing fields for the properties below. Apart from Flasher, which the constructor
        ''' fills, they start as Nothing or zero until a load method or a caller assigns them.
        ''' </summary>
        Private _SessionData As ISessionData
        Private _EpromImage As Byte()
        Private _AdaptiveImage As Byte()
        Private _FactoryImage As Byte()
        Private _LCLImage As Byte()
        Private _DongleDataImage As Byte()
        Private _LL_Productionparameter As List(Of LogicLinkProductionParameter)
        ''' <summary>
        ''' Enum field, so it holds the enum's zero value until LoadLLPImageFile copies the layer
        ''' from a definition that loaded successfully.
        ''' </summary>
        Private _LL_SelectedLayer As EParameterLayers
        ''' <summary>
        ''' Holds one IFlasher per loaded flash file. Most query methods check only entry 0 to
        ''' decide whether anything is loaded.
        ''' </summary>
        Private _Flasher As List(Of IFlasher)
        ''' <summary>
        ''' Written only through SetUpDownloadDeviceCountDelegate.
        ''' </summary>
        Private _UpDownloadDeviceCountDelegate As Action(Of Integer, Integer)

#End Region


        ''' <summary>
        ''' Shared, so callers without a CommData instance can use it.
        ''' LoadAndParseHexFiles_AutoFlasherFormat also uses it. Each case returns the input code
        ''' unchanged as Item1 and a new SCommunicationError as Item2. Most codes pair with the
        ''' ECommunicationError of the same name. For example, timeout gives (timeout,
        ''' SCommunicationError(ECommunicationError.timeout)). Several codes share one Item2 value,
        ''' so only Item1 tells them apart. Callers that need the exact cause must switch on Item1,
        ''' not on Item2.
        ''' </summary>
        Public Shared ErrorMapping As Func(Of enCommunicationErrors, (enCommunicationErrors, SCommunicationError)) = Function(o As enCommunicationErrors)
                Select Case o
                    Case enCommunicationErrors.OK
                        ' OK is the only code that maps to NoError. Every other branch, including
                        ' Case Else, produces an error value.
                        Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                    Case enCommunicationErrors.open_dev_fail
                        Return (enCommunicationErrors.open_dev_fail, New SCommunicationError(ECommunicationError.open_dev_fail))
                    Case enCommunicationErrors.find_dev_fail
                        Return (enCommunicationErrors.find_dev_fail, New SCommunicationError(ECommunicationError.find_dev_fail))
                    Case enCommunicationErrors.dev_send_fail
                        Return (enCommunicationErrors.dev_send_fail, New SCommunicationError(ECommunicationError.dev_send_fail))
                    Case enCommunicationErrors.dev_receive_fail
                        Return (enCommunicationErrors.dev_receive_fail, New SCommunicationError(ECommunicationError.dev_receive_fail))
                    Case enCommunicationErrors.dev_close_fail
                        Return (enCommunicationErrors.dev_close_fail, New SCommunicationError(ECommunicationError.dev_close_fail))
                    Case enCommunicationErrors.dev_restart_fail
                        ' The names differ here: a device restart failure is reported with the
                        ' dev_reset_failed value.
                        Return (enCommunicationErrors.dev_restart_fail, New SCommunicationError(ECommunicationError.dev_reset_failed))
                    Case enCommunicationErrors.access_error
                        Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                    Case enCommunicationErrors.message_too_long
                        ' A message that is too long is reported with the buffer_overflow value.
                        Return (enCommunicationErrors.message_too_long, New SCommunicationError(ECommunicationError.buffer_overflow))
                    Case enCommunicationErrors.convert_failed
                        Return (enCommunicationErrors.convert_failed, New SCommunicationError(ECommunicationError.convert_failed))
                    Case enCommunicationErrors.FIFO_overflow_error
                        Return (enCommunicationErrors.FIFO_overflow_error, New SCommunicationError(ECommunicationError.FIFO_overflow_error))
                    Case enCommunicationErrors.FIFO_underflow_error
                        ' An underflow is reported with wrong_file_content.
                        ' missing_mass_storage_folder and FailTragetDidnotSendStartByte0xAA share
                        ' this Item2, so Item2 alone cannot separate these three causes.
                        Return (enCommunicationErrors.FIFO_underflow_error, New SCommunicationError(ECommunicationError.wrong_file_content))
                    Case enCommunicationErrors.unexpected_command_error
                        Return (enCommunicationErrors.unexpected_command_error, New SCommunicationError(ECommunicationError.unexpected_command_error))
                    Case enCommunicationErrors.missing_emergency_stop_error
                        Return (enCommunicationErrors.missing_emergency_stop_error, New SCommunicationError(ECommunicationError.missing_emergency_stop_error))
                    Case enCommunicationErrors.safety_relay_fault
                        Return (enCommunicationErrors.safety_relay_fault, New SCommunicationError(ECommunicationError.safety_relay_fault))
                    Case enCommunicationErrors.SPI_framing_error
                        Return (enCommunicationErrors.SPI_framing_error, New SCommunicationError(ECommunicationError.SPI_framing_error))
                    Case enCommunicationErrors.SPI_parity_error
                        Return (enCommunicationErrors.SPI_parity_error, New SCommunicationError(ECommunicationError.SPI_parity_error))
                    Case enCommunicationErrors.LIN_bus_error
                        Return (enCommunicationErrors.LIN_bus_error, New SCommunicationError(ECommunicationError.LIN_bus_error))
                    Case enCommunicationErrors.LIN_response_timeout_error
                        Return (enCommunicationErrors.LIN_response_timeout_error, New SCommunicationError(ECommunicationError.LIN_response_timeout_error))
                    Case enCommunicationErrors.CAN_BUS_error
                        Return (enCommunicationErrors.CAN_BUS_error, New SCommunicationError(ECommunicationError.CAN_BUS_error))
                    Case enCommunicationErrors.CAN_handshake_not_initiated
                        Return (enCommunicationErrors.CAN_handshake_not_initiated, New SCommunicationError(ECommunicationError.CAN_handshake_not_initiated))
                    Case enCommunicationErrors.USB_signal_timeout
                        Return (enCommunicationErrors.USB_signal_timeout, New SCommunicationError(ECommunicationError.USB_signal_timeout))
                    Case enCommunicationErrors.PcapAuthentication_signal_timeout
                        Return (enCommunicationErrors.PcapAuthentication_signal_timeout, New SCommunicationError(ECommunicationError.PcapAuthentication_signal_timeout))
                    Case enCommunicationErrors.DongleAuthentication_signal_timeout
                        Return (enCommunicationErrors.DongleAuthentication_signal_timeout, New SCommunicationError(ECommunicationError.DongleAuthentication_signal_timeout))
                    Case enCommunicationErrors.Pcap_power_up_required_for_button_test
                        ' Shares ProcessApplicationNotStarted with
                        ' FailFirmwareVersionofPDFoldfirmwareversion further down.
                        Return (enCommunicationErrors.Pcap_power_up_required_for_button_test, New SCommunicationError(ECommunicationError.ProcessApplicationNotStarted))
                    Case enCommunicationErrors.Control_Box_Button_Communication_Error
                        Return (enCommunicationErrors.Control_Box_Button_Communication_Error, New SCommunicationError(ECommunicationError.Control_Box_Button_Communication_Error))
                    Case enCommunicationErrors.wrong_mode
                        Return (enCommunicationErrors.wrong_mode, New SCommunicationError(ECommunicationError.wrong_mode))
                    Case enCommunicationErrors.checksum_error
                        Return (enCommunicationErrors.checksum_error, New SCommunicationError(ECommunicationError.checksum_error))
                    Case enCommunicationErrors.login_again
                        ' A request to log in again is reported with the password_error value.
                        Return (enCommunicationErrors.login_again, New SCommunicationError(ECommunicationError.password_error))
                    Case enCommunicationErrors.wrong_mass_storage_handle
                        Return (enCommunicationErrors.wrong_mass_storage_handle, New SCommunicationError(ECommunicationError.wrong_mass_storage_handle))
                    Case enCommunicationErrors.timeout
                        Return (enCommunicationErrors.timeout, New SCommunicationError(ECommunicationError.timeout))
                    Case enCommunicationErrors.Session_Timeout
                        Return (enCommunicationErrors.Session_Timeout, New SCommunicationError(ECommunicationError.Session_Timeout))
                    Case enCommunicationErrors.remove_added_password_first
                        Return (enCommunicationErrors.remove_added_password_first, New SCommunicationError(ECommunicationError.remove_added_password_first))
                    Case enCommunicationErrors.wrong_transfer_state
                        Return (enCommunicationErrors.wrong_transfer_state, New SCommunicationError(ECommunicationError.wrong_transfer_state))
                    Case enCommunicationErrors.wrong_parameter
                        Return (enCommunicationErrors.wrong_parameter, New SCommunicationError(ECommunicationError.wrong_parameter))
                    Case enCommunicationErrors.no_longer_supported
                        Return (enCommunicationErrors.no_longer_supported, New SCommunicationError(ECommunicationError.no_longer_supported))
                    Case enCommunicationErrors.FATS_file_not_found
                        Return (enCommunicationErrors.FATS_file_not_found, New SCommunicationError(ECommunicationError.FATS_file_not_found))
                    Case enCommunicationErrors.BRANDING_not_valid
                        Return (enCommunicationErrors.BRANDING_not_valid, New SCommunicationError(ECommunicationError.BRANDING_not_valid))
                    Case enCommunicationErrors.target_device_type_not_valid
                        Return (enCommunicationErrors.target_device_type_not_valid, New SCommunicationError(ECommunicationError.target_device_type_not_valid))
                    Case enCommunicationErrors.wrong_factory_image_transmission_mode
                        Return (enCommunicationErrors.wrong_factory_image_transmission_mode, New SCommunicationError(ECommunicationError.wrong_factory_image_transmission_mode))
                    Case enCommunicationErrors.factory_access_protected
                        Return (enCommunicationErrors.factory_access_protected, New SCommunicationError(ECommunicationError.factory_access_protected))
                    Case enCommunicationErrors.general_exception_error
                        Return (enCommunicationErrors.general_exception_error, New SCommunicationError(ECommunicationError.general_exception_error))
                    Case enCommunicationErrors.file_already_exists
                        ' Maps to general_failure. Pilot_no_response, DB_connection_failed,
                        ' DB_write_failed, wrong_dev_id, unknown_error and every unlisted code
                        ' give the same Item2.
                        Return (enCommunicationErrors.file_already_exists, New SCommunicationError(ECommunicationError.general_failure))
                    Case enCommunicationErrors.communication_error_EnterBootMode
                        Return (enCommunicationErrors.communication_error_EnterBootMode, New SCommunicationError(ECommunicationError.communication_error_EnterBootMode))
                    Case enCommunicationErrors.communication_error_ExitBootMode
                        Return (enCommunicationErrors.communication_error_ExitBootMode, New SCommunicationError(ECommunicationError.communication_error_ExitBootMode))
                    Case enCommunicationErrors.missing_mass_storage_folder
                        Return (enCommunicationErrors.missing_mass_storage_folder, New SCommunicationError(ECommunicationError.wrong_file_content))
                    Case enCommunicationErrors.dll_internal_error
                        Return (enCommunicationErrors.dll_internal_error, New SCommunicationError(ECommunicationError.dll_internal_error))
                    Case enCommunicationErrors.dll_init_failed
                        Return (enCommunicationErrors.dll_init_failed, New SCommunicationError(ECommunicationError.dll_init_failed))
                    Case enCommunicationErrors.diagnosis_file_error
                        Return (enCommunicationErrors.diagnosis_file_error, New SCommunicationError(ECommunicationError.diagnosis_file_error))
                    Case enCommunicationErrors.DLL_file_error
                        Return (enCommunicationErrors.DLL_file_error, New SCommunicationError(ECommunicationError.DLL_file_error))
                    Case enCommunicationErrors.IO_interface_not_available
                        Return (enCommunicationErrors.IO_interface_not_available, New SCommunicationError(ECommunicationError.IO_interface_not_available))
                    Case enCommunicationErrors.IO_read_access_error
                        Return (enCommunicationErrors.IO_read_access_error, New SCommunicationError(ECommunicationError.IO_read_access_error))
                    Case enCommunicationErrors.IO_write_access_error
                        Return (enCommunicationErrors.IO_write_access_error, New SCommunicationError(ECommunicationError.IO_write_access_error))
                    Case enCommunicationErrors.MeasurementRange_Failed
                        Return (enCommunicationErrors.MeasurementRange_Failed, New SCommunicationError(ECommunicationError.MeasurementRange_Failed))
                    Case enCommunicationErrors.MeasurementTable_Failed
                        Return (enCommunicationErrors.MeasurementTable_Failed, New SCommunicationError(ECommunicationError.MeasurementTable_Failed))
                    Case enCommunicationErrors.CommunicationData_Failed
                        Return (enCommunicationErrors.CommunicationData_Failed, New SCommunicationError(ECommunicationError.CommunicationData_Failed))
                    Case enCommunicationErrors.CommunicationSetting_Failed
                        Return (enCommunicationErrors.CommunicationSetting_Failed, New SCommunicationError(ECommunicationError.CommunicationSetting_Failed))
                    Case enCommunicationErrors.HexPath_Missing
                        Return (enCommunicationErrors.HexPath_Missing, New SCommunicationError(ECommunicationError.HexPath_Missing))
                    Case enCommunicationErrors.HexFile_Missing
                        Return (enCommunicationErrors.HexFile_Missing, New SCommunicationError(ECommunicationError.HexFile_Missing))
                    Case enCommunicationErrors.ParFile_Missing
                        Return (enCommunicationErrors.ParFile_Missing, New SCommunicationError(ECommunicationError.ParFile_Missing))
                    Case enCommunicationErrors.BinPath_Missing
                        Return (enCommunicationErrors.BinPath_Missing, New SCommunicationError(ECommunicationError.BinPath_Missing))
                    Case enCommunicationErrors.Jos_Missing
                        Return (enCommunicationErrors.Jos_Missing, New SCommunicationError(ECommunicationError.Jos_Missing))
                    Case enCommunicationErrors.BinFile_Missing
                        Return (enCommunicationErrors.BinFile_Missing, New SCommunicationError(ECommunicationError.BinFile_Missing))
                    Case enCommunicationErrors.FlashError
                        Return (enCommunicationErrors.FlashError, New SCommunicationError(ECommunicationError.FlashError))
                    Case enCommunicationErrors.ApplicationSwitching_Failed
                        ' An application switch failure is reported as BootModeJumpFailure.
                        Return (enCommunicationErrors.ApplicationSwitching_Failed, New SCommunicationError(ECommunicationError.BootModeJumpFailure))
                    Case enCommunicationErrors.ProductCodeWrongFormat
                        Return (enCommunicationErrors.ProductCodeWrongFormat, New SCommunicationError(ECommunicationError.ProductCodeWrongFormat))
                    Case enCommunicationErrors.ProductCodeWrong
                        Return (enCommunicationErrors.ProductCodeWrong, New SCommunicationError(ECommunicationError.ProductCodeWrong))
                    Case enCommunicationErrors.FailWrongBaudrateWLink
                        Return (enCommunicationErrors.FailWrongBaudrateWLink, New SCommunicationError(ECommunicationError.FailWrongBaudrateWLink))
                    Case enCommunicationErrors.Failcouldnotreadyetdataname_2x_2x
                        Return (enCommunicationErrors.Failcouldnotreadyetdataname_2x_2x, New SCommunicationError(ECommunicationError.Failcouldnotreadyetdataname_2x_2x))
                    Case enCommunicationErrors.Failtargetdidnotrespond
                        Return (enCommunicationErrors.Failtargetdidnotrespond, New SCommunicationError(ECommunicationError.Failtargetdidnotrespond))
                    Case enCommunicationErrors.FailSendinglistoflppfilestoBL
                        Return (enCommunicationErrors.FailSendinglistoflppfilestoBL, New SCommunicationError(ECommunicationError.FailSendinglistoflppfilestoBL))
                    Case enCommunicationErrors.FailSendinglistoflpdfilestoBL
                        Return (enCommunicationErrors.FailSendinglistoflpdfilestoBL, New SCommunicationError(ECommunicationError.FailSendinglistoflpdfilestoBL))
                    Case enCommunicationErrors.FailSwitchingCodenotfoundwhileswitchingtoSA
                        Return (enCommunicationErrors.FailSwitchingCodenotfoundwhileswitchingtoSA, New SCommunicationError(ECommunicationError.FailSwitchingCodenotfoundwhileswitchingtoSA))
                    Case enCommunicationErrors.FailtargetdidnotrespondtoreadproductcodewhileswitchingtoSA
                        Return (enCommunicationErrors.FailtargetdidnotrespondtoreadproductcodewhileswitchingtoSA, New SCommunicationError(ECommunicationError.FailtargetdidnotrespondtoreadproductcodewhileswitchingtoSA))
                    Case enCommunicationErrors.FailSwitchingCodenotfoundwhileswitchingtoBL
                        Return (enCommunicationErrors.FailSwitchingCodenotfoundwhileswitchingtoBL, New SCommunicationError(ECommunicationError.FailSwitchingCodenotfoundwhileswitchingtoBL))
                    Case enCommunicationErrors.FailtargetdidnotrespondtoreadproductcodewhileswitchingtoBL
                        Return (enCommunicationErrors.FailtargetdidnotrespondtoreadproductcodewhileswitchingtoBL, New SCommunicationError(ECommunicationError.FailtargetdidnotrespondtoreadproductcodewhileswitchingtoBL))
                    Case enCommunicationErrors.FailHexfileversionnotcompatible
                        Return (enCommunicationErrors.FailHexfileversionnotcompatible, New SCommunicationError(ECommunicationError.FailHexfileversionnotcompatible))
                    Case enCommunicationErrors.FailTragetDidnotSendStartByte0xAA
                        ' The first of the two "start byte" codes shares wrong_file_content. The
                        ' _NoAnswer variant below keeps its own value.
                        Return (enCommunicationErrors.FailTragetDidnotSendStartByte0xAA, New SCommunicationError(ECommunicationError.wrong_file_content))
                    Case enCommunicationErrors.FailHexfileStartByte
                        Return (enCommunicationErrors.FailHexfileStartByte, New SCommunicationError(ECommunicationError.FailHexfileStartByte))
                    Case enCommunicationErrors.Failfirmwareversionoflpdfilehigherthanbootsoftware
                        Return (enCommunicationErrors.Failfirmwareversionoflpdfilehigherthanbootsoftware, New SCommunicationError(ECommunicationError.Failfirmwareversionoflpdfilehigherthanbootsoftware))
                    Case enCommunicationErrors.FailTragetDidnotSendStartByte0xAA_NoAnswer
                        Return (enCommunicationErrors.FailTragetDidnotSendStartByte0xAA_NoAnswer, New SCommunicationError(ECommunicationError.FailTragetDidnotSendStartByte0xAA_NoAnswer))
                    Case enCommunicationErrors.FailProductCodeBLPDF
                        ' Reported as HexFile_Missing, the same Item2 as HexFile_Missing itself
                        ' and the three switch_* codes near the end.
                        Return (enCommunicationErrors.FailProductCodeBLPDF, New SCommunicationError(ECommunicationError.HexFile_Missing))
                    Case enCommunicationErrors.FailFIRMWAREREVPDF
                        ' Reported with Control_Box_Button_Communication_Error, which the button
                        ' communication code also uses.
                        Return (enCommunicationErrors.FailFIRMWAREREVPDF, New SCommunicationError(ECommunicationError.Control_Box_Button_Communication_Error))
                    Case enCommunicationErrors.FailFirmwareVersionofPDFoldfirmwareversion
                        Return (enCommunicationErrors.FailFirmwareVersionofPDFoldfirmwareversion, New SCommunicationError(ECommunicationError.ProcessApplicationNotStarted))
                    Case enCommunicationErrors.failBuiltLabel
                        Return (enCommunicationErrors.failBuiltLabel, New SCommunicationError(ECommunicationError.failBuiltLabel))
                    Case enCommunicationErrors.failProductionDataBlock0
                        ' The block-0 codes map to the production and factory block values, whose
                        ' names have no trailing 0.
                        Return (enCommunicationErrors.failProductionDataBlock0, New SCommunicationError(ECommunicationError.failproductiondatablock))
                    Case enCommunicationErrors.failFactoryDataBlock0
                        Return (enCommunicationErrors.failFactoryDataBlock0, New SCommunicationError(ECommunicationError.failfactorydatablock))
                    Case enCommunicationErrors.failDeviceDriver
                        Return (enCommunicationErrors.failDeviceDriver, New SCommunicationError(ECommunicationError.failDeviceDriver))
                    Case enCommunicationErrors.failBoardConfiguration
                        Return (enCommunicationErrors.failBoardConfiguration, New SCommunicationError(ECommunicationError.failBoardConfiguration))
                    Case enCommunicationErrors.failmatchBuildLabel
                        Return (enCommunicationErrors.failmatchBuildLabel, New SCommunicationError(ECommunicationError.failmatchBuildLabel))
                    Case enCommunicationErrors.failmatchDriverConfiguration
                        Return (enCommunicationErrors.failmatchDriverConfiguration, New SCommunicationError(ECommunicationError.failmatchDriverConfiguration))
                    Case enCommunicationErrors.wrong_flash_image_file
                        Return (enCommunicationErrors.wrong_flash_image_file, New SCommunicationError(ECommunicationError.wrong_flash_image_file))
                    Case enCommunicationErrors.failProductCode
                        Return (enCommunicationErrors.failProductCode, New SCommunicationError(ECommunicationError.failProductCode))
                    Case enCommunicationErrors.failFWNoPDFTooHigh
                        Return (enCommunicationErrors.failFWNoPDFTooHigh, New SCommunicationError(ECommunicationError.failFWNoPDFTooHigh))
                    Case enCommunicationErrors.failFWNoPDFTooLow
                        Return (enCommunicationErrors.failFWNoPDFTooLow, New SCommunicationError(ECommunicationError.failFWNoPDFTooLow))
                    Case enCommunicationErrors.failFoundfaultyADC2
                        ' The ADC2 code maps to failFoundfaultyADC. The ToLower and ToHigher
                        ' variants keep their own ADC2 values.
                        Return (enCommunicationErrors.failFoundfaultyADC2, New SCommunicationError(ECommunicationError.failFoundfaultyADC))
                    Case enCommunicationErrors.failProductCodeCB
                        Return (enCommunicationErrors.failProductCodeCB, New SCommunicationError(ECommunicationError.failProductCodeCB))
                    Case enCommunicationErrors.failFoundfaultyADC2ToLower
                        Return (enCommunicationErrors.failFoundfaultyADC2ToLower, New SCommunicationError(ECommunicationError.failFoundfaultyADC2ToLower))
                    Case enCommunicationErrors.failFoundfaultyADC2ToHigher
                        Return (enCommunicationErrors.failFoundfaultyADC2ToHigher, New SCommunicationError(ECommunicationError.failFoundfaultyADC2ToHigher))
                    Case enCommunicationErrors.failMotorArrowTooHigh
                        Return (enCommunicationErrors.failMotorArrowTooHigh, New SCommunicationError(ECommunicationError.failMotorArrowTooHigh))
                    Case enCommunicationErrors.failverifyMotorArrow
                        Return (enCommunicationErrors.failverifyMotorArrow, New SCommunicationError(ECommunicationError.failverifyMotorArrow))
                    Case enCommunicationErrors.failchangebooting
                        Return (enCommunicationErrors.failchangebooting, New SCommunicationError(ECommunicationError.failchangebooting))
                    Case enCommunicationErrors.failUnknownPlatform
                        ' failUnknownPlatform and num_definition_error both give
                        ' UnknownPlatformFail.
                        Return (enCommunicationErrors.failUnknownPlatform, New SCommunicationError(ECommunicationError.UnknownPlatformFail))
                    Case enCommunicationErrors.FailMotorArrowTooLow
                        Return (enCommunicationErrors.FailMotorArrowTooLow, New SCommunicationError(ECommunicationError.FailMotorArrowTooLow))
                    Case enCommunicationErrors.UnknownHardware
                        Return (enCommunicationErrors.UnknownHardware, New SCommunicationError(ECommunicationError.UnknownHardware))
                    Case enCommunicationErrors.PlausibilityCheck_Failed
                        Return (enCommunicationErrors.PlausibilityCheck_Failed, New SCommunicationError(ECommunicationError.PlausibilityCheck_Failed))
                    Case enCommunicationErrors.Failtargetdidnotrespondtoreadproductcodewhilematching
                        Return (enCommunicationErrors.Failtargetdidnotrespondtoreadproductcodewhilematching, New SCommunicationError(ECommunicationError.Failtargetdidnotrespondtoreadproductcodewhilematching))
                    Case enCommunicationErrors.CNF_file_missing_in_specified_folder
                        Return (enCommunicationErrors.CNF_file_missing_in_specified_folder, New SCommunicationError(ECommunicationError.CNF_file_missing_in_specified_folder))
                    Case enCommunicationErrors.StorageFileWrongFormat
                        Return (enCommunicationErrors.StorageFileWrongFormat, New SCommunicationError(ECommunicationError.StorageFileWrongFormat))
                    Case enCommunicationErrors.ZippWrongFormat
                        Return (enCommunicationErrors.ZippWrongFormat, New SCommunicationError(ECommunicationError.ZippWrongFormat))
                    Case enCommunicationErrors.FileSystemError
                        Return (enCommunicationErrors.FileSystemError, New SCommunicationError(ECommunicationError.FileSystemError))
                    Case enCommunicationErrors.version_conflict_error
                        Return (enCommunicationErrors.version_conflict_error, New SCommunicationError(ECommunicationError.version_conflict_error))
                    Case enCommunicationErrors.version_conflict_bootloader
                        Return (enCommunicationErrors.version_conflict_bootloader, New SCommunicationError(ECommunicationError.version_conflict_bootloader))
                    Case enCommunicationErrors.version_conflict_hardware
                        Return (enCommunicationErrors.version_conflict_hardware, New SCommunicationError(ECommunicationError.version_conflict_hardware))
                    Case enCommunicationErrors.sleep_mode_aborted
                        Return (enCommunicationErrors.sleep_mode_aborted, New SCommunicationError(ECommunicationError.sleep_mode_aborted))
                    Case enCommunicationErrors.wrong_image_file
                        Return (enCommunicationErrors.wrong_image_file, New SCommunicationError(ECommunicationError.wrong_image_file))
                    Case enCommunicationErrors.wrong_folder_content
                        Return (enCommunicationErrors.wrong_folder_content, New SCommunicationError(ECommunicationError.wrong_folder_content))
                    Case enCommunicationErrors.failBuiltLabelforPDFfiles
                        Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                    Case enCommunicationErrors.num_definition_error
                        Return (enCommunicationErrors.num_definition_error, New SCommunicationError(ECommunicationError.UnknownPlatformFail))
                    Case enCommunicationErrors.Selftest_procedure_not_processed
                        Return (enCommunicationErrors.Selftest_procedure_not_processed, New SCommunicationError(ECommunicationError.Selftest_procedure_not_processed))
                    Case enCommunicationErrors.Selftest_wrong_number_of_measurements
                        Return (enCommunicationErrors.Selftest_wrong_number_of_measurements, New SCommunicationError(ECommunicationError.Selftest_wrong_number_of_measurements))
                    Case enCommunicationErrors.Selftest_wrong_number_of_table
                        Return (enCommunicationErrors.Selftest_wrong_number_of_table, New SCommunicationError(ECommunicationError.Selftest_wrong_number_of_table))
                    Case enCommunicationErrors.Selftest_failed
                        Return (enCommunicationErrors.Selftest_failed, New SCommunicationError(ECommunicationError.Selftest_failed))
                    Case enCommunicationErrors.no_subfolder_allowed_in_mass_storage
                        Return (enCommunicationErrors.no_subfolder_allowed_in_mass_storage, New SCommunicationError(ECommunicationError.no_subfolder_allowed_in_mass_storage))
                    Case enCommunicationErrors.unsecure_file_name_error
                        Return (enCommunicationErrors.unsecure_file_name_error, New SCommunicationError(ECommunicationError.unsecure_file_name_error))
                    Case enCommunicationErrors.unsecure_file_or_folder_location_error
                        Return (enCommunicationErrors.unsecure_file_or_folder_location_error, New SCommunicationError(ECommunicationError.unsecure_file_or_folder_location_error))
                    Case enCommunicationErrors.unsecure_comm_or_math_error
                        Return (enCommunicationErrors.unsecure_comm_or_math_error, New SCommunicationError(ECommunicationError.unsecure_comm_or_math_error))
                    Case enCommunicationErrors.WrongFormatOfIUCharacteristicData
                        Return (enCommunicationErrors.WrongFormatOfIUCharacteristicData, New SCommunicationError(ECommunicationError.WrongFormatOfIUCharacteristicData))
                    Case enCommunicationErrors.NumberOfNodesDoNotMatch
                        Return (enCommunicationErrors.NumberOfNodesDoNotMatch, New SCommunicationError(ECommunicationError.NumberOfNodesDoNotMatch))
                    Case enCommunicationErrors.AlreadySet
                        Return (enCommunicationErrors.AlreadySet, New SCommunicationError(ECommunicationError.AlreadySet))
                    Case enCommunicationErrors.Pilot_not_started
                        Return (enCommunicationErrors.Pilot_not_started, New SCommunicationError(ECommunicationError.Pilot_not_started))
                    Case enCommunicationErrors.Pilot_aborted
                        Return (enCommunicationErrors.Pilot_aborted, New SCommunicationError(ECommunicationError.Pilot_aborted))
                    Case enCommunicationErrors.Pilot_waiting_for_message
                        Return (enCommunicationErrors.Pilot_waiting_for_message, New SCommunicationError(ECommunicationError.Pilot_waiting_for_message))
                    Case enCommunicationErrors.Pilot_failed_timeout
                        Return (enCommunicationErrors.Pilot_failed_timeout, New SCommunicationError(ECommunicationError.Pilot_failed_timeout))
                    Case enCommunicationErrors.Pilot_failed
                        Return (enCommunicationErrors.Pilot_failed, New SCommunicationError(ECommunicationError.Pilot_failed))
                    Case enCommunicationErrors.file_not_loaded
                        Return (enCommunicationErrors.file_not_loaded, New SCommunicationError(ECommunicationError.file_not_loaded))
                    Case enCommunicationErrors.Pilot_verify_failed
                        Return (enCommunicationErrors.Pilot_verify_failed, New SCommunicationError(ECommunicationError.Pilot_verify_failed))
                    Case enCommunicationErrors.Pilot_no_response
                        ' A pilot with no response is reported as general_failure. The other
                        ' Pilot_* codes keep their own values.
                        Return (enCommunicationErrors.Pilot_no_response, New SCommunicationError(ECommunicationError.general_failure))
                    Case enCommunicationErrors.CAL_NmotorError
                        Return (enCommunicationErrors.CAL_NmotorError, New SCommunicationError(ECommunicationError.CAL_NmotorError))
                    Case enCommunicationErrors.CAL_UmotorError
                        Return (enCommunicationErrors.CAL_UmotorError, New SCommunicationError(ECommunicationError.CAL_UmotorError))
                    Case enCommunicationErrors.CAL_Nmaxoutof5
                        Return (enCommunicationErrors.CAL_Nmaxoutof5, New SCommunicationError(ECommunicationError.CAL_Nmaxoutof5))
                    Case enCommunicationErrors.CAL_Incrementnotequal
                        Return (enCommunicationErrors.CAL_Incrementnotequal, New SCommunicationError(ECommunicationError.CAL_Incrementnotequal))
                    Case enCommunicationErrors.CAL_Actualcurrentoutofrange
                        Return (enCommunicationErrors.CAL_Actualcurrentoutofrange, New SCommunicationError(ECommunicationError.CAL_Actualcurrentoutofrange))
                    Case enCommunicationErrors.CAL_Motorarrowlessthanmin
                        Return (enCommunicationErrors.CAL_Motorarrowlessthanmin, New SCommunicationError(ECommunicationError.CAL_Motorarrowlessthanmin))
                    Case enCommunicationErrors.CAL_Motorarrowgreaterthanmax
                        Return (enCommunicationErrors.CAL_Motorarrowgreaterthanmax, New SCommunicationError(ECommunicationError.CAL_Motorarrowgreaterthanmax))
                    Case enCommunicationErrors.CAL_UmaxNmax2DifferenceTooHigh
                        Return (enCommunicationErrors.CAL_UmaxNmax2DifferenceTooHigh, New SCommunicationError(ECommunicationError.CAL_UmaxNmax2DifferenceTooHigh))
                    Case enCommunicationErrors.CAL_Amplifierraisehigherthanmax
                        Return (enCommunicationErrors.CAL_Amplifierraisehigherthanmax, New SCommunicationError(ECommunicationError.CAL_Amplifierraisehigherthanmax))
                    Case enCommunicationErrors.CAL_Incrementgreaterthan12
                        Return (enCommunicationErrors.CAL_Incrementgreaterthan12, New SCommunicationError(ECommunicationError.CAL_Incrementgreaterthan12))
                    Case enCommunicationErrors.CAL_UmaxOutOfRange
                        Return (enCommunicationErrors.CAL_UmaxOutOfRange, New SCommunicationError(ECommunicationError.CAL_UmaxOutOfRange))
                    Case enCommunicationErrors.CAL_UmaxNmax2DifferenceFailed
                        Return (enCommunicationErrors.CAL_UmaxNmax2DifferenceFailed, New SCommunicationError(ECommunicationError.CAL_UmaxNmax2DifferenceFailed))
                    Case enCommunicationErrors.CAL_DataMissing
                        Return (enCommunicationErrors.CAL_DataMissing, New SCommunicationError(ECommunicationError.CAL_DataMissing))
                    Case enCommunicationErrors.DB_connection_failed
                        ' Only DB_read_failed and DB_entry_not_found keep their own values. The
                        ' connection and write failures fall to general_failure.
                        Return (enCommunicationErrors.DB_connection_failed, New SCommunicationError(ECommunicationError.general_failure))
                    Case enCommunicationErrors.DB_read_failed
                        Return (enCommunicationErrors.DB_read_failed, New SCommunicationError(ECommunicationError.DB_read_failed))
                    Case enCommunicationErrors.DB_write_failed
                        Return (enCommunicationErrors.DB_write_failed, New SCommunicationError(ECommunicationError.general_failure))
                    Case enCommunicationErrors.DB_entry_not_found
                        Return (enCommunicationErrors.DB_entry_not_found, New SCommunicationError(ECommunicationError.DB_entry_not_found))
                    Case enCommunicationErrors.DB_entry_locked
                        ' A locked entry gives the same Item2 as a missing one,
                        ' DB_entry_not_found.
                        Return (enCommunicationErrors.DB_entry_locked, New SCommunicationError(ECommunicationError.DB_entry_not_found))
                    Case enCommunicationErrors.License_not_found
                        Return (enCommunicationErrors.License_not_found, New SCommunicationError(ECommunicationError.License_not_found))
                    Case enCommunicationErrors.License_invalid
                        Return (enCommunicationErrors.License_invalid, New SCommunicationError(ECommunicationError.License_invalid))
                    Case enCommunicationErrors.License_expired
                        Return (enCommunicationErrors.License_expired, New SCommunicationError(ECommunicationError.License_expired))
                    Case enCommunicationErrors.License_wrong_device
                        Return (enCommunicationErrors.License_wrong_device, New SCommunicationError(ECommunicationError.License_wrong_device))
                    Case enCommunicationErrors.License_read_failed
                        Return (enCommunicationErrors.License_read_failed, New SCommunicationError(ECommunicationError.License_read_failed))
                    Case enCommunicationErrors.License_write_failed
                        Return (enCommunicationErrors.License_write_failed, New SCommunicationError(ECommunicationError.License_write_failed))
                    Case enCommunicationErrors.License_locked
                        Return (enCommunicationErrors.License_locked, New SCommunicationError(ECommunicationError.License_locked))
                    Case enCommunicationErrors.USB_device_removed
                        Return (enCommunicationErrors.USB_device_removed, New SCommunicationError(ECommunicationError.USB_device_removed))
                    Case enCommunicationErrors.wrong_dev_id
                        Return (enCommunicationErrors.wrong_dev_id, New SCommunicationError(ECommunicationError.general_failure))
                    Case enCommunicationErrors.USB_device_busy
                        Return (enCommunicationErrors.USB_device_busy, New SCommunicationError(ECommunicationError.USB_device_busy))
                    Case enCommunicationErrors.dev_flush_fail
                        Return (enCommunicationErrors.dev_flush_fail, New SCommunicationError(ECommunicationError.dev_flush_fail))
                    Case enCommunicationErrors.dev_config_fail
                        Return (enCommunicationErrors.dev_config_fail, New SCommunicationError(ECommunicationError.dev_config_fail))
                    Case enCommunicationErrors.unknown_error
                        Return (enCommunicationErrors.unknown_error, New SCommunicationError(ECommunicationError.general_failure))
                    Case enCommunicationErrors.switch_to_application_failed
                        ' switch_to_application_failed, switch_to_bootloader_failed and
                        ' switch_mode_timeout are all reported as HexFile_Missing.
                        Return (enCommunicationErrors.switch_to_application_failed, New SCommunicationError(ECommunicationError.HexFile_Missing))
                    Case enCommunicationErrors.switch_to_bootloader_failed
                        Return (enCommunicationErrors.switch_to_bootloader_failed, New SCommunicationError(ECommunicationError.HexFile_Missing))
                    Case enCommunicationErrors.switch_mode_timeout
                        Return (enCommunicationErrors.switch_mode_timeout, New SCommunicationError(ECommunicationError.HexFile_Missing))
                    Case enCommunicationErrors.EUV_X1
                        Return (enCommunicationErrors.EUV_X1, New SCommunicationError(ECommunicationError.EUV_X1))
                    Case enCommunicationErrors.EUV_X2
                        Return (enCommunicationErrors.EUV_X2, New SCommunicationError(ECommunicationError.EUV_X2))
                    Case enCommunicationErrors.EUV_X3
                        Return (enCommunicationErrors.EUV_X3, New SCommunicationError(ECommunicationError.EUV_X3))
                    Case enCommunicationErrors.EUV_X4
                        Return (enCommunicationErrors.EUV_X4, New SCommunicationError(ECommunicationError.EUV_X4))
                    Case enCommunicationErrors.EUV_H1
                        Return (enCommunicationErrors.EUV_H1, New SCommunicationError(ECommunicationError.EUV_H1))
                    Case enCommunicationErrors.EUV_H2
                        Return (enCommunicationErrors.EUV_H2, New SCommunicationError(ECommunicationError.EUV_H2))
                    Case enCommunicationErrors.EUV_H3
                        Return (enCommunicationErrors.EUV_H3, New SCommunicationError(ECommunicationError.EUV_H3))
                    Case enCommunicationErrors.EUV_H4
                        Return (enCommunicationErrors.EUV_H4, New SCommunicationError(ECommunicationError.EUV_H4))
                    Case enCommunicationErrors.EUV_CAP
                        Return (enCommunicationErrors.EUV_CAP, New SCommunicationError(ECommunicationError.EUV_CAP))
                    ' Any code without its own Case lands here. Item1 keeps the original value and
                    ' Item2 is general_failure, so no input code raises an exception.
                    Case Else
                        Return (o, New SCommunicationError(ECommunicationError.general_failure))
                End Select
            End Function

#Region "Constructor"

        ''' <summary>
        ''' Creates an empty Flasher list first. Members that walk Flasher, such as
        ''' SetFlashFirmwarePercentageDelegate, then see Count 0 rather than Nothing before any
        ''' image is loaded. The session is only stored, with no handler call, so a Nothing session
        ''' fails later at the first use of XmlZipFileHandler.
        ''' </summary>
        Public Sub New(ByVal sessionData As ISessionData)
            Flasher = New List(Of IFlasher)
            Me.SessionData = sessionData
        End Sub

#End Region

#Region "Properties"


        '"External Fields with Behaviour"
        Friend Property SessionData As ISessionData
            Get
                ' Friend, so only code in the same assembly can read the session.
                ' XmlZipFileHandler and LoadLDDDiagnosisFile depend on it.
                Return _SessionData
            End Get
            Set(ByVal value As ISessionData)
                _SessionData = value
            End Set
        End Property
        ''' <summary>
        ''' Set on success by ReadBinaryImage(path), LoadEEPROMImageLPFFile and LoadLPFImageFile.
        ''' Written to disk by SaveBinaryImage(path). Arrays are reference types, so the getter
        ''' returns the stored array itself and a caller's changes show up in later saves.
        ''' </summary>
        Public Property EpromImage As Byte()
            Get
                Return _EpromImage
            End Get
            Set(ByVal value As Byte())
                _EpromImage = value
            End Set
        End Property
        ''' <summary>
        ''' Plain storage. The methods in this class neither fill nor read it; only callers use it,
        ''' through this property.
        ''' </summary>
        Public Property AdaptiveImage As Byte()
            Get
                Return _AdaptiveImage
            End Get
            Set(ByVal value As Byte())
                _AdaptiveImage = value
            End Set
        End Property
        ''' <summary>
        ''' Set by ReadBinaryFactoryImage and LoadEEPROMImageLFPFile(path) only after a successful
        ''' read, and saved by SaveBinaryFactoryImage. Failed reads leave the previous array in
        ''' place.
        ''' </summary>
        Public Property FactoryImage As Byte()
            Get
                Return _FactoryImage
            End Get
            Set(ByVal value As Byte())
                _FactoryImage = value
            End Set
        End Property
        ''' <summary>
        ''' Plain storage, set and read only through this property.
        ''' </summary>
        Public Property LCLImage As Byte()
            Get
                Return _LCLImage
            End Get
            Set(ByVal value As Byte())
                _LCLImage = value
            End Set
        End Property
        ''' <summary>
        ''' Plain storage, set and read only through this property.
        ''' </summary>
        Public Property DongleDataImage As Byte()
            Get
                Return _DongleDataImage
            End Get
            Set(ByVal value As Byte())
                _DongleDataImage = value
            End Set
        End Property

        ''' <summary>
        ''' Replaced as a whole by LoadLLPImageFile when loading succeeds. It stays Nothing until
        ''' then unless a caller assigns it.
        ''' </summary>
        Public Property LL_Productionparameter As List(Of LogicLinkProductionParameter)
            Get
                Return _LL_Productionparameter
            End Get
            Set(ByVal value As List(Of LogicLinkProductionParameter))
                _LL_Productionparameter = value
            End Set
        End Property
        ''' <summary>
        ''' Set together with LL_Productionparameter by LoadLLPImageFile, so the two describe the
        ''' same loaded file after a success.
        ''' </summary>
        Public Property LL_SelectedLayer As EParameterLayers
            Get
                Return _LL_SelectedLayer
            End Get
            Set(ByVal value As EParameterLayers)
                _LL_SelectedLayer = value
            End Set
        End Property

        ''' <summary>
        ''' The public setter lets callers replace the list, even with Nothing. The
        ''' IsFlashImageFileLoaded checks handle Nothing, but the percentage and device-count
        ''' setters read Flasher.Count directly and would throw.
        ''' </summary>
        Public Property Flasher As List(Of IFlasher)
            Get
                Return _Flasher
            End Get
            Set(ByVal value As List(Of IFlasher))
                _Flasher = value
            End Set
        End Property

        ''' <summary>
        ''' Resolved through SessionData on every access, not cached. Replacing SessionData changes
        ''' the handler for the next call, and a Nothing SessionData raises NullReferenceException
        ''' here.
        ''' </summary>
        Protected ReadOnly Property XmlZipFileHandler As GarroVik.SQLDBXMLStore.clsXmlZipFileHandler
            Get
                Return SessionData.XMLZipFileHandler
            End Get
        End Property

        ''' <summary>
        ''' Private. SetUpDownloadDeviceCountDelegate is its only writer in this class.
        ''' </summary>
        Private Property UpDownloadDeviceCountDelegate As Action(Of Integer, Integer)
            Get
                Return _UpDownloadDeviceCountDelegate
            End Get
            Set(ByVal value As Action(Of Integer, Integer))
                _UpDownloadDeviceCountDelegate = value
            End Set
        End Property
#End Region



        'Image File Handler
        Public Function ReadBinaryFactoryImage(ByVal strPath As String) As (enCommunicationErrors, SCommunicationError)
            'Read Factory Image from file
            Dim arrFactoryImage As Byte() = {}
            ' Reads into a local array through the ByRef overload of ReadBinaryImage. FactoryImage
            ' is replaced only after a successful read, so a failure keeps the previous factory
            ' image.
            Dim oResult As (enCommunicationErrors, SCommunicationError) = ReadBinaryImage(strPath, arrFactoryImage)

            'if the read transaction was successful -> transfer to the correct Image property
            If (oResult.Item2.IsError = False) Then
                ' Success is judged by Item2.IsError, the same test the flash loaders use to stop.
                FactoryImage = arrFactoryImage
            End If

            Return oResult
        End Function
        ''' <summary>
        ''' Writes FactoryImage with saveBinaryToHDD, passing the True flag unchanged. Any failure
        ''' there is reported only as wrong_folder_content, with no finer cause.
        ''' </summary>
        Public Function SaveBinaryFactoryImage(ByVal strPath As String) As (enCommunicationErrors, SCommunicationError)
            'Write Factory Image to file
            If GarroVik.ObjectData.clsFileTypes.saveBinaryToHDD(strPath, FactoryImage, True) = False Then
                Return (enCommunicationErrors.wrong_folder_content, New SCommunicationError(ECommunicationError.wrong_folder_content))
            Else
                Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
            End If
        End Function
        ''' <summary>
        ''' Reads the file into a local array and stores it in EpromImage only on success. A failed
        ''' read returns wrong_image_file and leaves EpromImage as it was.
        ''' </summary>
        Public Function ReadBinaryImage(ByVal strPath As String) As (enCommunicationErrors, SCommunicationError)
            Dim btarEEPROMImage2 As Byte() = {}
            If (clsFileTypes.readBinaryFromHDD(strPath, btarEEPROMImage2) = True) Then
                Me.EpromImage = btarEEPROMImage2
            Else
                Return (enCommunicationErrors.wrong_image_file, New SCommunicationError(ECommunicationError.wrong_image_file))
            End If
            Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
        End Function
        ''' <summary>
        ''' btImage is assigned only on success, so on failure the caller's variable keeps whatever
        ''' it held before the call. ReadBinaryFactoryImage calls this overload with its own local
        ''' array.
        ''' </summary>
        Public Function ReadBinaryImage(ByVal strPath As String, ByRef btImage As Byte()) As (enCommunicationErrors, SCommunicationError)
            Dim btarEEPROMImage2 As Byte() = {}
            If (clsFileTypes.readBinaryFromHDD(strPath, btarEEPROMImage2) = True) Then
                btImage = btarEEPROMImage2
            Else
                Return (enCommunicationErrors.wrong_image_file, New SCommunicationError(ECommunicationError.wrong_image_file))
            End If
            Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
        End Function
        ''' <summary>
        ''' Writes the current EpromImage. Like the factory save, any write failure becomes
        ''' wrong_folder_content.
        ''' </summary>
        Public Function SaveBinaryImage(ByVal strPath As String) As (enCommunicationErrors, SCommunicationError)
            'Write EEPROM Image to file
            If GarroVik.ObjectData.clsFileTypes.saveBinaryToHDD(strPath, Me.EpromImage, True) = False Then
                Return (enCommunicationErrors.wrong_folder_content, New SCommunicationError(ECommunicationError.wrong_folder_content))
            Else
                Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
            End If
        End Function
        ''' <summary>
        ''' Same as the overload above, but writes the array the caller passes instead of
        ''' EpromImage, so no class state is read.
        ''' </summary>
        Public Function SaveBinaryImage(ByVal strPath As String, ByVal btImage As Byte()) As (enCommunicationErrors, SCommunicationError)
            'Write EEPROM Image to file
            If GarroVik.ObjectData.clsFileTypes.saveBinaryToHDD(strPath, btImage, True) = False Then
                Return (enCommunicationErrors.wrong_folder_content, New SCommunicationError(ECommunicationError.wrong_folder_content))
            Else
                Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
            End If
        End Function

        ''' <summary>
        ''' The metadata dictionary goes ByRef to the handler, so getPSCMetadataFromLPFFile decides
        ''' whether it is created or filled. Any code other than OK keeps Item1 and gets
        ''' wrong_file_content. For example, access_error comes back as (access_error,
        ''' wrong_file_content), unlike the image loaders below, which keep access_error in both
        ''' parts.
        ''' </summary>
        Public Function ReadImageFilePSCMetadata(ByVal strPath As String, ByRef dictPSCMetadata As Dictionary(Of enMetadataType, String)) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.getPSCMetadataFromLPFFile(strPath, dictPSCMetadata)

            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_file_content))
            End Select
        End Function

        ''' <summary>
        ''' Returns structure type, control box ID and firmware revision text. The device is passed
        ''' as the fixed EDevice.UNKNOWN and the firmware ID as the literal -1, so this overload
        ''' gives the caller no device type or firmware ID.
        ''' </summary>
        Public Function ReadImageFileInfos(ByVal strPath As String,
                                           ByRef oParameterStructureType As ObjectData.enParameterStructureType,
                                           ByRef intControlboxID As Integer, ByRef strFWRevisionOfFile As String) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, EDevice.UNKNOWN, strFWRevisionOfFile, intControlboxID, -1)

            ' All four ReadImageFileInfos overloads convert the same way: OK becomes NoError, and
            ' any other code keeps Item1 with wrong_file_content as Item2.
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_file_content))
            End Select
        End Function
        ''' <summary>
        ''' Differs from the overload above only in the type of the last parameter. Passing an
        ''' Integer selects this one, which returns the firmware ID and sends an empty revision
        ''' string and EDevice.UNKNOWN to the handler.
        ''' </summary>
        Public Function ReadImageFileInfos(ByVal strPath As String,
                                           ByRef oParameterStructureType As ObjectData.enParameterStructureType,
                                           ByRef intControlboxID As Integer, ByRef intFWID As Integer) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, EDevice.UNKNOWN, "", intControlboxID, intFWID)

            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_file_content))
            End Select
        End Function

        ''' <summary>
        ''' Returns the device type and revision text. Control box ID and firmware ID are sent as
        ''' the literal -1.
        ''' </summary>
        Public Function ReadImageFileInfos(ByVal strPath As String,
                                           ByRef oParameterStructureType As ObjectData.enParameterStructureType,
                                           ByRef oCBTypeOfFile As EDevice,
                                           ByRef strFWRevisionOfFile As String) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, oCBTypeOfFile, strFWRevisionOfFile, -1, -1)

            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_file_content))
            End Select
        End Function
        ''' <summary>
        ''' The only overload that passes every output ByRef from the caller to the handler, so all
        ''' five values can come back.
        ''' </summary>
        Public Function ReadImageFileInfos(ByVal strPath As String,
                                           ByRef oParameterStructureType As ObjectData.enParameterStructureType,
                                           ByRef oCBTypeOfFile As EDevice,
                                           ByRef strFWRevisionOfFile As String,
                                           ByRef intControlboxID As Integer, ByRef intFWID As Integer) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, oCBTypeOfFile, strFWRevisionOfFile, intControlboxID, intFWID)

            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_file_content))
            End Select
        End Function

        ''' <summary>
        ''' Convenience form with branding and device-type checks both turned off.
        ''' </summary>
        Public Function LoadEEPROMImageLPFFile(ByVal strPath As String) As (enCommunicationErrors, SCommunicationError)
            Return LoadEEPROMImageLPFFile(strPath, False, False)
        End Function
        ''' <summary>
        ''' Loads through the handler into a local array and copies it to EpromImage only on OK. A
        ''' failure of any kind leaves EpromImage unchanged.
        ''' </summary>
        Public Function LoadEEPROMImageLPFFile(ByVal strPath As String, ByVal bCheckBranding As Boolean, ByVal bCheckDeviceType As Boolean) As (enCommunicationErrors, SCommunicationError)
            Dim btarEEPROMImage2 As Byte() = {}
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.loadEEPROMImageLPFFile(strPath, bCheckBranding, bCheckDeviceType, btarEEPROMImage2)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Me.EpromImage = btarEEPROMImage2
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                ' Only these two failure codes keep a matching Item2. Every other failure is
                ' reported as wrong_image_file with the original code still in Item1. For example,
                ' checksum_error from the handler gives (checksum_error, wrong_image_file).
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function


#Region "LoadEEPROMImageLFPFile"
        ''' <summary>
        ''' Loads into a local array and copies it to FactoryImage only when Item2 reports no error.
        ''' The LPF loader above fills EpromImage instead, so the swapped letters in the name decide
        ''' which image is replaced.
        ''' </summary>
        Public Function LoadEEPROMImageLFPFile(ByVal strPath As String) As (enCommunicationErrors, SCommunicationError)
            Dim arrFactoryImage As Byte() = {}
            Dim oResult As (enCommunicationErrors, SCommunicationError) = LoadEEPROMImageLFPFile(strPath, arrFactoryImage)

            'if the load transaction was successful -> transfer to the correct Image property
            If (oResult.Item2.IsError = False) Then
                FactoryImage = arrFactoryImage
            End If

            Return oResult
        End Function

        ''' <summary>
        ''' Does not touch FactoryImage. It hands the caller's array to
        ''' loadEEPROMFactoryImageLFPFile and converts the result with the same three-way Select
        ''' Case as LoadEEPROMImageLPFFile.
        ''' </summary>
        Public Function LoadEEPROMImageLFPFile(ByVal strPath As String, ByRef btarFactoryImage As Byte()) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.loadEEPROMFactoryImageLFPFile(strPath, btarFactoryImage)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function


#End Region
        ''' <summary>
        ''' Like LoadEEPROMImageLPFFile, but also forwards an enFileCheck value to the handler's
        ''' five-argument load. EpromImage is replaced only on OK.
        ''' </summary>
        Public Function LoadLPFImageFile(ByVal strPath As String, ByVal oFileCheck As GarroVik.SQLDBXMLStore.clsXmlZipFileHandler.enFileCheck, ByVal bCheckBranding As Boolean, ByVal bCheckDeviceType As Boolean) As (enCommunicationErrors, SCommunicationError)
            Dim btarEEPROMImage2 As Byte() = {}
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.loadEEPROMImageLPFFile(strPath, oFileCheck, bCheckBranding, bCheckDeviceType, btarEEPROMImage2)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Me.EpromImage = btarEEPROMImage2
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function
        ''' <summary>
        ''' The adaptive definition goes ByRef so the handler can fill or replace it. No class state
        ''' changes. The result follows the OK / failBuiltLabelforPDFfiles / access_error /
        ''' wrong_image_file pattern.
        ''' </summary>
        Public Function LoadAndParseLDAAdaptiveParameterFile(ByVal strPath As String, ByRef oAdaptiveParameter As GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.loadLDAAdaptiveParameterFile(strPath, oAdaptiveParameter)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function
        ''' <summary>
        ''' Saves the adaptive definition. A failed save is still reported with wrong_image_file as
        ''' Item2 whenever the code is not one of the two kept failure codes.
        ''' </summary>
        Public Function SaveLDAAdaptiveParameterFile(ByVal strPath As String, ByVal oAdaptiveParameter As GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.saveLDAAdaptiveParameterFile(strPath, oAdaptiveParameter)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function

        ''' <summary>
        ''' One of two overloads that differ only in the definition type. The compile-time type of
        ''' the argument picks the handler overload, so a variable declared as the AF definition
        ''' always takes this path.
        ''' </summary>
        Public Function LoadAndParseLFPFactoryParameterFile(ByVal strPath As String, ByRef oFactoryParameter As GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.loadLFPFactoryParameterFile(strPath, oFactoryParameter)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function

        ''' <summary>
        ''' Despite the LDF spelling in its own name, this calls saveLFPFactoryParameterFile. The
        ''' handler decides the file format from the definition type.
        ''' </summary>
        Public Function SaveLDFFactoryParameterFile(ByVal strPath As String, ByVal oFactoryParameter As GarroVik.ObjectData.clsLOGICdriveAFParameterDefinition) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.saveLFPFactoryParameterFile(strPath, oFactoryParameter)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function


        ''' <summary>
        ''' Same as the load above, but for the factory parameter set definition type.
        ''' </summary>
        Public Function LoadAndParseLFPFactoryParameterFile(ByVal strPath As String, ByRef oFactoryParameter As GarroVik.ObjectData.clsLOGICdrive2FactoryParameterSetDefinition) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.loadLFPFactoryParameterFile(strPath, oFactoryParameter)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function

        ''' <summary>
        ''' Saves the factory parameter set definition through the matching handler overload, with
        ''' the same result conversion as the other saves.
        ''' </summary>
        Public Function SaveLDFFactoryParameterFile(ByVal strPath As String, ByVal oFactoryParameter As GarroVik.ObjectData.clsLOGICdrive2FactoryParameterSetDefinition) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.saveLFPFactoryParameterFile(strPath, oFactoryParameter)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function


        '"NEW Flash Image and Parameter File Loader"
        Public Sub SortFlasher()
            ' Reorders Flasher so that entries parsed by LOGIClinkHexFileParser whose app header
            ' names a known DeviceInterface come first, and all other entries follow. Each group
            ' keeps its original order. Example: [A LOGIClink/Unknown, B Intel hex, C
            ' LOGIClink/known] becomes [C, A, B]. If entry 0 is not loaded, the loop is skipped
            ' and Flasher becomes an empty list, dropping every entry. So call this only after a
            ' successful load.
            Dim sortedFlasher As New List(Of IFlasher)
            Dim CBUnknown As New List(Of IFlasher)
            If IsFlashImageFileLoaded Then
                Dim iKount As Integer = 0
                For Each tmpFlasher As IFlasher In Flasher
                    ' Entries with any other parser type, including SolleDex and
                    ' IntelHexFileParser, always go to the second group.
                    If TypeOf tmpFlasher.FlashImageParser Is LOGIClinkHexFileParser Then
                        If DirectCast(tmpFlasher.FlashImageParser, LOGIClinkHexFileParser).LOGIClinkAppHeader.DeviceInterface <> EInterface.Unknown Then
                            sortedFlasher.Add(tmpFlasher)
                        Else
                            CBUnknown.Add(tmpFlasher)
                        End If
                    Else
                        CBUnknown.Add(tmpFlasher)
                    End If
                    iKount += 1
                Next
            End If
            ' Appending the second group after the first gives a stable partition, not a full
            ' sort.
            sortedFlasher.AddRange(CBUnknown)
            ' Assigns a new list rather than reordering in place, so any reference a caller took
            ' to the old list keeps the old order.
            Flasher = sortedFlasher
        End Sub


        ''' <summary>
        ''' Each tuple holds a file path and a backup flag passed to ReadFlashImageString. Every
        ''' file is read as text by loadHexDataFile and parsed with IntelHexFileParser. The loop
        ''' stops at the first failure. Flasher is replaced only when every file succeeds, so a
        ''' failure keeps the flashers loaded earlier. A missing file is reported as Pilot_failed,
        ''' the same code a parser failure can give. An empty input list returns OK and makes
        ''' Flasher an empty list.
        ''' </summary>
        <Obsolete>
        Public Function LoadAndParseHexFiles_AutoFlasherFormat(ByVal lstFilePath As List(Of Tuple(Of String, Boolean))) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
            Dim lstFlasher As List(Of GarroVik.FlashTool.IFlasher) = New List(Of GarroVik.FlashTool.IFlasher)()
            Dim ii As Integer = 0
            For Each oFilePath As Tuple(Of String, Boolean) In lstFilePath
                Dim strFilePath As String = oFilePath.Item1
                Dim bBackup As Boolean = oFilePath.Item2
                If My.Computer.FileSystem.FileExists(strFilePath) Then
                    'Read Flash Image from file and return general info about the image (Number Of devices etc.)
                    'create Flasher with Intel Hex file parser, since this is the only file version with backup information
                    Dim strHexData As String = ""
                    ' Inside this block the local named Flasher hides the Flasher property. The
                    ' assignment after the loop refers to the property again, because the local is
                    ' out of scope there.
                    Dim Flasher As IFlasher = New clsFlasher(New IntelHexFileParser)
                    Dim commErrTmp As enCommunicationErrors = XmlZipFileHandler.loadHexDataFile(strFilePath, strHexData)
                    If (commErrTmp = enCommunicationErrors.OK) Then
                        commErrTmp = CType(Flasher.ReadFlashImageString(strHexData, bBackup), enCommunicationErrors)
                        If (commErrTmp = enCommunicationErrors.OK) Then
                            lstFlasher.Add(Flasher)
                        ElseIf Not (commErrTmp = enCommunicationErrors.wrong_flash_image_file Or commErrTmp = enCommunicationErrors.Pilot_failed) AndAlso commErrTmp <> enCommunicationErrors.OK Then
                            commErrTmp = enCommunicationErrors.Pilot_failed_timeout
                        End If
                    End If
                    ' Only failures overwrite commErr, so a later success cannot hide an earlier
                    ' error. The loop exits before that could happen anyway.
                    If commErrTmp <> enCommunicationErrors.OK Then commErr = ErrorMapping(commErrTmp)
                Else
                    'thats the point where the ControlBOX will be disconnected ... no meaningful error message can be displayed
                    commErr = (enCommunicationErrors.Pilot_failed, New SCommunicationError(ECommunicationError.Pilot_failed))
                End If

                ' Checked after every file, so one bad entry stops the remaining paths from being
                ' read.
                If commErr.Item2.IsError Then Exit For
                ii += 1
            Next

            ' On failure, lstFlasher may already hold flashers for earlier files. They are dropped
            ' with the list, not merged into Flasher.
            If Not commErr.Item2.IsError Then Flasher = lstFlasher
            Return commErr
        End Function

        ''' <summary>
        ''' Hands every existing file to a LOGIClinkHexFileParser through ReadFlashImageFile,
        ''' whatever its extension. Unlike the hex variant, ErrorMapping is not used.
        ''' wrong_flash_image_file and Pilot_failed keep their values, and every other code becomes
        ''' Pilot_failed_timeout. A missing file gives Pilot_failed. Flasher is replaced only when
        ''' all files succeed.
        ''' </summary>
        <Obsolete>
        Public Function LoadAndParseBinFiles_AutoFlasherFormat(ByVal lstFilePath As List(Of Tuple(Of String, Boolean))) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
            Dim lstFlasher As List(Of GarroVik.FlashTool.IFlasher) = New List(Of GarroVik.FlashTool.IFlasher)()
            Dim ii As Integer = 0
            For Each oFilePath As Tuple(Of String, Boolean) In lstFilePath
                Dim strFilePath As String = oFilePath.Item1
                Dim bBackup As Boolean = oFilePath.Item2
                If My.Computer.FileSystem.FileExists(strFilePath) Then
                    'Read Flash Image from file and return general info about the image (Number Of devices etc.)
                    'start with Intel Hex file parser and parse as long the file signature is wrong
                    Dim Flasher As IFlasher = New clsFlasher(New LOGIClinkHexFileParser)
                    ' The parser reads the file by path itself here, so the XML zip handler is not
                    ' involved for this format.
                    Dim commErrTmp As enCommunicationErrors = CType(Flasher.ReadFlashImageFile(strFilePath), enCommunicationErrors)
                    If (commErrTmp = enCommunicationErrors.OK) Then
                        lstFlasher.Add(Flasher)
                    ElseIf (commErrTmp = enCommunicationErrors.wrong_flash_image_file) Then
                        commErr = (enCommunicationErrors.wrong_flash_image_file, New SCommunicationError(ECommunicationError.wrong_flash_image_file))
                    ElseIf (commErrTmp = enCommunicationErrors.Pilot_failed) Then
                        commErr = (enCommunicationErrors.Pilot_failed, New SCommunicationError(ECommunicationError.Pilot_failed))
                    ElseIf (commErrTmp <> enCommunicationErrors.OK) Then
                        commErr = (enCommunicationErrors.Pilot_failed_timeout, New SCommunicationError(ECommunicationError.Pilot_failed_timeout))
                    End If
                Else
                    'thats the point where the ControlBOX will be disconnected ... no meaningful error message can be displayed
                    commErr = (enCommunicationErrors.Pilot_failed, New SCommunicationError(ECommunicationError.Pilot_failed))
                End If

                ' Same early stop as the hex variant. The first failing file ends the loop, and
                ' its error is what the caller gets.
                If commErr.Item2.IsError Then Exit For
                ii += 1
            Next

            If Not commErr.Item2.IsError Then Flasher = lstFlasher
            Return commErr
        End Function

        ''' <summary>
        ''' Parses Intel hex text already in memory. A non-empty string replaces Flasher with a
        ''' one-entry list before parsing, so earlier flashers are gone even when parsing fails.
        ''' IsFlashImageFileLoaded then depends on whether FlashData was set. An empty string
        ''' returns Pilot_failed and leaves Flasher alone. In Visual Basic, Nothing compares equal
        ''' to "", so a Nothing string takes that path too.
        ''' </summary>
        Public Function ParseFlashImageString(ByVal strHexData As String) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
            Dim ObjHexParser As IHexFileParser

            If (strHexData <> "") Then
                ObjHexParser = New IntelHexFileParser
                Flasher = New List(Of IFlasher) From {
                    New clsFlasher(ObjHexParser)
                }
                Dim commErrTmp As enCommunicationErrors = CType(Flasher.Item(0).ReadFlashImageString(strHexData), enCommunicationErrors)

                ' wrong_flash_image_file and Pilot_failed keep their own value. Any other non-OK
                ' code becomes Pilot_failed_timeout. For example, a parser returning
                ' checksum_error yields (Pilot_failed_timeout,
                ' SCommunicationError(Pilot_failed_timeout)).
                If commErrTmp = enCommunicationErrors.wrong_flash_image_file Then
                    commErr = (enCommunicationErrors.wrong_flash_image_file, New SCommunicationError(ECommunicationError.wrong_flash_image_file))
                ElseIf commErrTmp = enCommunicationErrors.Pilot_failed Then
                    commErr = (enCommunicationErrors.Pilot_failed, New SCommunicationError(ECommunicationError.Pilot_failed))
                ElseIf commErrTmp <> enCommunicationErrors.OK Then
                    commErr = (enCommunicationErrors.Pilot_failed_timeout, New SCommunicationError(ECommunicationError.Pilot_failed_timeout))
                End If
            Else
                'file is not existent
                commErr = (enCommunicationErrors.Pilot_failed, New SCommunicationError(ECommunicationError.Pilot_failed))
            End If

            If commErr.Item2.IsError Then
                ' Clears only the local variable. Flasher(0) still holds the parser that failed.
                ObjHexParser = Nothing
            End If

            Return commErr
        End Function

        ''' <summary>
        ''' Picks a parser for each file by its extension, reads the files in order and stops at the
        ''' first failure. The new list goes to Flasher only when every file succeeds. On failure
        ''' Flasher keeps its earlier contents. An empty path list returns OK and makes Flasher an
        ''' empty list.
        ''' </summary>
        Public Function LoadAndParseFlashHexFile(ByVal lstFilePath As List(Of String)) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
            Dim ObjHexParser As IHexFileParser
            Dim lstFlasher As List(Of IFlasher) = New List(Of IFlasher)()
            Dim booFlasherWithJosFormat As Boolean = False


            For Each Item As String In lstFilePath
                ' Reset for each file, so a .jos file earlier in the list does not make later
                ' files be read through the zip route.
                booFlasherWithJosFormat = False

                If (My.Computer.FileSystem.FileExists(Item)) Then
                    ' The extension test ignores case once the dot is stripped. "FW.BIN" gives
                    ' "bin" and selects LOGIClinkHexFileParser with the path. ".jos" selects
                    ' SolleDex. Anything else, including ".hex" or no extension, falls to
                    ' IntelHexFileParser.
                    If System.IO.Path.GetExtension(Item).Replace(".", "").ToLower = "bin" Then
                        ObjHexParser = New LOGIClinkHexFileParser(Item)
                    ElseIf System.IO.Path.GetExtension(Item).Replace(".", "").ToLower = "jos" Then
                        ObjHexParser = New SolleDex()
                        booFlasherWithJosFormat = True
                    Else
                        ObjHexParser = New IntelHexFileParser
                    End If

                    Dim commErrTmp As enCommunicationErrors = enCommunicationErrors.OK
                    Dim Flasher As IFlasher = New clsFlasher(ObjHexParser)
                    ' Added before the read. If the read fails, the whole lstFlasher is dropped,
                    ' so the half-read entry never reaches Flasher.
                    lstFlasher.Add(Flasher)
                    If booFlasherWithJosFormat Then
                        Dim Content As String = String.Empty
                        'Actually it doesn't make needed since they contain only one Flasher 
                        'this is Just an InterMediate solution , since on the final 
                        'Solution must be While use Tmp file stored on HDD
                        commErrTmp = clsFileTypes.loadZipFileToString(clsFileTypes.EnumEncr.Brand, Content, Item, "Images.xml")
                        If commErrTmp = enCommunicationErrors.OK Then
                            commErrTmp = CType(Flasher.ReadFlashImageString(Content), enCommunicationErrors)
                            ' Set whenever the text was loaded, whether or not parsing succeeded,
                            ' because the string route carries no path.
                            ' GetFlashImageFileInfoSimple reads FilePath for every entry.
                            Flasher.FlashImageParser.FilePath = Item 'just in time for avoiding an error message for Accessories parser  
                        End If
                    Else
                        commErrTmp = CType(Flasher.ReadFlashImageFile(Item), enCommunicationErrors)
                    End If

                    ' A failure from loadZipFileToString also goes through this conversion. For
                    ' example, access_error while reading the archive is reported as
                    ' Pilot_failed_timeout.
                    If commErrTmp = enCommunicationErrors.wrong_flash_image_file Then
                        commErr = (enCommunicationErrors.wrong_flash_image_file, New SCommunicationError(ECommunicationError.wrong_flash_image_file))
                    ElseIf commErrTmp = enCommunicationErrors.Pilot_failed Then
                        commErr = (enCommunicationErrors.Pilot_failed, New SCommunicationError(ECommunicationError.Pilot_failed))
                    ElseIf commErrTmp <> enCommunicationErrors.OK Then
                        commErr = (enCommunicationErrors.Pilot_failed_timeout, New SCommunicationError(ECommunicationError.Pilot_failed_timeout))
                    End If
                Else
                    'file is not existent
                    commErr = (enCommunicationErrors.Pilot_failed, New SCommunicationError(ECommunicationError.Pilot_failed))
                End If
                ' Leaves the loop on the first error, so later paths in the list are not checked,
                ' not even for existence.
                If commErr.Item2.IsError Then
                    ObjHexParser = Nothing
                    Exit For
                End If
            Next


            ' Flasher is assigned only on full success. A partial load never replaces a previously
            ' loaded set.
            If Not commErr.Item2.IsError Then
                Flasher = lstFlasher
            End If

            Return commErr
        End Function

        ''' <summary>
        ''' Same parser choice as the list overload, for one file. Flasher is replaced by a
        ''' one-entry list before the read, so a failed read still drops earlier flashers. Only a
        ''' missing file leaves Flasher untouched, returning Pilot_failed.
        ''' </summary>
        Public Function LoadAndParseFlashHexFile(ByVal strPath As String) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
            Dim ObjHexParser As IHexFileParser
            Dim booFlasherWithJosFormat As Boolean = False



            If (My.Computer.FileSystem.FileExists(strPath)) Then
                If System.IO.Path.GetExtension(strPath).Replace(".", "").ToLower = "bin" Then
                    ObjHexParser = New LOGIClinkHexFileParser(strPath)
                ElseIf System.IO.Path.GetExtension(strPath).Replace(".", "").ToLower = "jos" Then
                    ObjHexParser = New SolleDex()
                    booFlasherWithJosFormat = True
                Else
                    ObjHexParser = New IntelHexFileParser
                End If


                Dim commErrTmp As enCommunicationErrors = enCommunicationErrors.OK
                Flasher = New List(Of IFlasher) From {
                    New clsFlasher(ObjHexParser)
                }
                If booFlasherWithJosFormat Then
                    Dim Content As String = String.Empty
                    ' Same zip-entry read as in the list overload. A failure here skips parsing
                    ' and is converted by the checks below.
                    commErrTmp = clsFileTypes.loadZipFileToString(clsFileTypes.EnumEncr.Brand, Content, strPath, "Images.xml")
                    If commErrTmp = enCommunicationErrors.OK Then
                        commErrTmp = CType(Flasher.Item(0).ReadFlashImageString(Content), enCommunicationErrors)
                        ' Set after the string parse for the same reason as in the list overload:
                        ' the path is otherwise never given to the parser.
                        Flasher.Item(0).FlashImageParser.FilePath = strPath 'just in time for avoiding an error message for Accessories parser  
                    End If
                Else
                    commErrTmp = CType(Flasher.Item(0).ReadFlashImageFile(strPath), enCommunicationErrors)
                End If
                ' Same three-way conversion as the list overload: the two kept codes pass through,
                ' and everything else non-OK becomes Pilot_failed_timeout.
                If commErrTmp = enCommunicationErrors.wrong_flash_image_file Then
                    commErr = (enCommunicationErrors.wrong_flash_image_file, New SCommunicationError(ECommunicationError.wrong_flash_image_file))
                ElseIf commErrTmp = enCommunicationErrors.Pilot_failed Then
                    commErr = (enCommunicationErrors.Pilot_failed, New SCommunicationError(ECommunicationError.Pilot_failed))
                ElseIf commErrTmp <> enCommunicationErrors.OK Then
                    commErr = (enCommunicationErrors.Pilot_failed_timeout, New SCommunicationError(ECommunicationError.Pilot_failed_timeout))
                End If
            Else
                'file is not existent
                commErr = (enCommunicationErrors.Pilot_failed, New SCommunicationError(ECommunicationError.Pilot_failed))
            End If

            If commErr.Item2.IsError Then
                ObjHexParser = Nothing
            End If

            Return commErr
        End Function

        ''' <summary>
        ''' Scans every entry, not only entry 0, and returns True at the first header whose platform
        ''' is CT315 or LDA2_Atmega64. The ?. operators turn a missing parser or header into
        ''' Nothing, which matches no Case, so such entries are skipped. A Nothing Flasher throws in
        ''' the loop, and the Catch returns False.
        ''' </summary>
        Public Function IsLegacyDeviceFlashImageLoaded() As Boolean
            Try
                For Each ItemFlasher As IFlasher In Flasher
                    Select Case ItemFlasher.FlashImageParser?.AppInfoHeader?.TargetPlatform
                        Case ETargetPlatformType.CT315
                            Return True
                        Case ETargetPlatformType.LDA2_Atmega64
                            Return True
                    End Select
                Next
            Catch ex As Exception
                Return False
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Describes entry 0 only. When it is not loaded or has no AppInfoHeader, a fixed English
        ''' message is returned instead of an empty string, so callers cannot test for an empty
        ''' result to detect absence.
        ''' </summary>
        Public Function GetAppHeader() As String
            Dim appheader As String = "No Flash image file Loaded or Flash image doesn't contain an AppHeader"
            ' AndAlso keeps Flasher(0) from being read when nothing is loaded, since
            ' IsFlashImageFileLoaded already checks Count and the parser.
            If (IsFlashImageFileLoaded AndAlso Not Flasher(0).FlashImageParser.AppInfoHeader Is Nothing) Then
                appheader = Flasher(0).FlashImageParser.AppInfoHeader.ToString
            End If

            Return appheader
        End Function

        ''' <summary>
        ''' Looks at entry 0 only. The result is True when its header reports one of the two listed
        ''' MCU types together with a boot build. Any other MCU type, an application build, a
        ''' missing header or no loaded image gives False.
        ''' </summary>
        Public Function IsFlashImageNotReFlashableWithCT() As Boolean
            If (IsFlashImageFileLoaded AndAlso Not Flasher.Item(0).FlashImageParser.AppInfoHeader Is Nothing) Then
                Return (Flasher.Item(0).FlashImageParser.AppInfoHeader.MCUType = EMCUFamilyType.P32PIC24FV32KA301 Or
                    Flasher.Item(0).FlashImageParser.AppInfoHeader.MCUType = EMCUFamilyType.P32PIC24FV32KA305) AndAlso
                    (Flasher.Item(0).FlashImageParser.AppInfoHeader.BuildType = EBuildType.boot)
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Shorthand for index 0. Several per-index methods below use this entry-0 check as their
        ''' guard.
        ''' </summary>
        Public ReadOnly Property IsFlashImageFileLoaded() As Boolean
            Get
                Return IsFlashImageFileLoaded(0)
            End Get
        End Property
        ''' <summary>
        ''' True only when the first flasher was loaded through a SolleDex and that parser
        ''' reports BootloaderOnly. Other parser types always give False.
        ''' </summary>
        Public ReadOnly Property IsFlashImageBootloaderOnlyLoaded() As Boolean
            Get
                If IsFlashImageFileLoaded Then
                    Dim josParser As SolleDex = TryCast(Flasher(0).FlashImageParser, SolleDex)
                    If Not josParser Is Nothing Then
                        ' TryCast gives Nothing for other parser types, so no exception is raised
                        ' for them.
                        Return josParser.BootloaderOnly
                    Else
                        Return False
                    End If
                End If
                Return False
            End Get
        End Property
        ''' <summary>
        ''' Returns EProductLine.Unknown when entry 0 is not loaded or has no
        ''' AppInfoHeader.
        ''' </summary>
        Public Function GetFlashImageProductLine() As EProductLine
            ' Reads entry 0 only. The product lines of later entries are never consulted.
            If IsFlashImageFileLoaded AndAlso Not Flasher(0).FlashImageParser.AppInfoHeader Is Nothing Then
                Return Flasher(0).FlashImageParser.AppInfoHeader.ProductLine
            End If
            Return DataTypes.EProductLine.Unknown
        End Function
        ''' <summary>
        ''' All four checks must pass, evaluated left to right with AndAlso: list present, index
        ''' below Count, parser present, FlashData present. Example: with two entries, index 2 fails
        ''' the Count test and returns False without indexing. A negative index passes Count &gt;
        ''' iIndex and the indexer then throws ArgumentOutOfRangeException, so pass 0 or more.
        ''' </summary>
        Public ReadOnly Property IsFlashImageFileLoaded(ByVal iIndex As Integer) As Boolean
            Get
                Return Not Flasher Is Nothing AndAlso Flasher.Count > iIndex AndAlso Not Flasher(iIndex).FlashImageParser Is Nothing AndAlso Not Flasher(iIndex).FlashImageParser.FlashData Is Nothing
            End Get
        End Property

        Public Function SaveFlashImageToHDD(ByVal strPath As String) As (enCommunicationErrors, SCommunicationError)
            ' Saves entry 0, the same as SaveFlashImageToHDD(path, 0).
            Return SaveFlashImageToHDD(strPath, 0)
        End Function
        ''' <summary>
        ''' Writes the raw FlashImageData of the chosen entry. FlashData is cast with CType to
        ''' DataTypes.FlashImageStructure, so FlashData of any other type throws
        ''' InvalidCastException instead of returning an error pair. An entry that is not loaded
        ''' gives file_not_loaded, and a failed write gives wrong_folder_content.
        ''' </summary>
        Public Function SaveFlashImageToHDD(ByVal strPath As String, ByVal iIndex As Integer) As (enCommunicationErrors, SCommunicationError)
            'Write Image to file
            If IsFlashImageFileLoaded(iIndex) Then
                If GarroVik.ObjectData.clsFileTypes.saveBinaryToHDD(strPath, CType(Flasher(iIndex).FlashImageParser.FlashData, DataTypes.FlashImageStructure).FlashImageData, True) = False Then
                    Return (enCommunicationErrors.wrong_folder_content, New SCommunicationError(ECommunicationError.wrong_folder_content))
                Else
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                End If
            Else
                'No data available
                Return (enCommunicationErrors.file_not_loaded, New SCommunicationError(ECommunicationError.file_not_loaded))
            End If
        End Function

        Public Function GetFlashImageFWRev() As Version
            ' Entry 0 form of GetFlashImageFWRev.
            Return GetFlashImageFWRev(0)
        End Function
        ''' <summary>
        ''' Builds one text covering every entry. Each entry is "&lt;name&gt; &lt;version&gt; -
        ''' &lt;path&gt;" followed by vbNewLine, and entries are joined with ", ". Example: two
        ''' entries give "N1 V1 - P1" &amp; vbNewLine &amp; ", N2 V2 - P2" &amp; vbNewLine. A single
        ''' entry is returned as it is. Any exception, such as an entry with no header or path, is
        ''' swallowed and "" is returned, because the assignment never ran.
        ''' </summary>
        Public Function GetFlashImageFileInfoSimple() As String
            Dim FileInfoSimple As String = ""
            If (IsFlashImageFileLoaded) Then
                Try
                    FileInfoSimple = Flasher.Select(Function(a) a.FlashImageParser.AppInfoHeader.DeviceOrFirmwareName & " " & a.FlashImageParser.AppInfoHeader.AppVersion4String & " - " & a.FlashImageParser.FilePath.ToString & vbNewLine).Aggregate(Function(a, b) CStr(IIf(b = "", "", a & ", " & b)))
                Catch ex As Exception

                End Try
            End If

            Return FileInfoSimple
        End Function
        ''' <summary>
        ''' Returns Version(0, 0, 0) when the entry is not loaded or has no header. Otherwise it
        ''' returns whatever AppVersion holds, so callers can compare against a zero version to
        ''' detect the "nothing loaded" case.
        ''' </summary>
        Public Function GetFlashImageFWRev(ByVal iIndex As Integer) As Version
            If IsFlashImageFileLoaded(iIndex) AndAlso Not Flasher(iIndex).FlashImageParser.AppInfoHeader Is Nothing Then
                Return Flasher(iIndex).FlashImageParser.AppInfoHeader.AppVersion
            End If

            Return New Version(0, 0, 0)
        End Function
        ''' <summary>
        ''' Adds one string per loaded entry, using each parser's ToString. Entries failing
        ''' IsFlashImageFileLoaded(index) are skipped, so a list position may differ from the
        ''' Flasher index. If entry 0 is not loaded the result is empty, even when later entries are
        ''' loaded.
        ''' </summary>
        Public Function GetFlashImageFileInfo() As List(Of String)
            Dim strFlashInfo As New List(Of String)
            If (IsFlashImageFileLoaded) Then
                Dim iKount As Integer = 0
                Dim delFlashInfo As IFlasher
                While (iKount < Flasher.Count)
                    delFlashInfo = Flasher.Item(iKount)
                    If IsFlashImageFileLoaded(iKount) Then
                        strFlashInfo.Add(delFlashInfo.FlashImageParser.ToString)
                    End If
                    iKount += 1
                End While
            End If
            Return strFlashInfo
        End Function
        ''' <summary>
        ''' Returns "" when entry 0 is not loaded. Otherwise it reads the entry at iIndex directly,
        ''' so iIndex must be below Flasher.Count or Item throws.
        ''' </summary>
        Private Function GetFlashImageFileInfo(ByVal iIndex As Integer) As String
            If (Not IsFlashImageFileLoaded) Then
                Return ""
            End If

            Return Flasher.Item(iIndex).FlashImageParser.ToString
        End Function
        Public Function SetFlashFirmwareInfoDelegate(ByVal oFlashInfoDelegate As Action(Of String)) As Boolean
            ' Attaches the delegate to entry 0 only. Use the indexed overload for the other
            ' entries.
            Return SetFlashFirmwareInfoDelegate(oFlashInfoDelegate, 0)
        End Function
        ''' <summary>
        ''' Returns False without assigning anything when entry 0 is not loaded. Otherwise it stores
        ''' the delegate on the entry at iIndex and returns True. iIndex must be a valid index, or
        ''' Item throws.
        ''' </summary>
        Public Function SetFlashFirmwareInfoDelegate(ByVal oFlashInfoDelegate As Action(Of String), ByVal iIndex As Integer) As Boolean
            If (Not IsFlashImageFileLoaded) Then
                Return False
            End If

            Flasher.Item(iIndex).InfoUpdateDelegate = oFlashInfoDelegate
            Return True
        End Function

        ''' <summary>
        ''' Gives every entry the same delegate. The return value is that of the last index: an
        ''' empty list skips the loop and returns False. Every call tests entry 0, so either all
        ''' calls succeed or none do. Flasher.Count is read directly, so a Nothing Flasher throws.
        ''' </summary>
        Public Function SetFlashFirmwarePercentageDelegate(ByVal oFlashPercentageDelegate As Action(Of Integer)) As Boolean
            Dim boolRetVal As Boolean = False
            For iKount As Integer = 0 To Flasher.Count - 1
                boolRetVal = SetFlashFirmwarePercentageDelegate(oFlashPercentageDelegate, iKount)
            Next

            Return boolRetVal
        End Function
        ''' <summary>
        ''' Same guard as the info delegate: entry 0 must be loaded, and then the entry at iIndex is
        ''' assigned without further checks.
        ''' </summary>
        Public Function SetFlashFirmwarePercentageDelegate(ByVal oFlashPercentageDelegate As Action(Of Integer), ByVal iIndex As Integer) As Boolean
            If (Not IsFlashImageFileLoaded) Then
                Return False
            End If

            Flasher.Item(iIndex).PercentageUpdateDelegate = oFlashPercentageDelegate
            Return True
        End Function

        ''' <summary>
        ''' Works like the percentage version: one delegate for every entry, the last call's result
        ''' returned, and False for an empty list.
        ''' </summary>
        Public Function SetFlashFirmwareDeviceCountDelegate(ByVal oFlashDeviceCountDelegate As Action(Of Integer, Integer)) As Boolean
            Dim boolRetVal As Boolean = False
            For iKount As Integer = 0 To Flasher.Count - 1
                boolRetVal = SetFlashFirmwareDeviceCountDelegate(oFlashDeviceCountDelegate, iKount)
            Next

            Return boolRetVal
        End Function
        ''' <summary>
        ''' Stores a two-integer callback on the entry at iIndex once entry 0 is known to be loaded.
        ''' Otherwise it returns False.
        ''' </summary>
        Public Function SetFlashFirmwareDeviceCountDelegate(ByVal oFlashDeviceCountDelegate As Action(Of Integer, Integer), ByVal iIndex As Integer) As Boolean
            If (Not IsFlashImageFileLoaded) Then
                Return False
            End If

            Flasher.Item(iIndex).DeviceCountUpdate = oFlashDeviceCountDelegate
            Return True
        End Function

        ''' <summary>
        ''' Only stores the delegate, Nothing included, and always returns True.
        ''' </summary>
        Public Function SetUpDownloadDeviceCountDelegate(ByVal oUpDownloadDeviceCountDelegate As Action(Of Integer, Integer)) As Boolean
            Me.UpDownloadDeviceCountDelegate = oUpDownloadDeviceCountDelegate
            Return True
        End Function

#Region "HW Calib Data"
        ''' <summary>
        ''' Clears the output string first, so a failed load does not return text left from the
        ''' caller's earlier value unless the handler sets one. Application.DoEvents processes
        ''' pending Windows Forms messages on the calling thread before the load. That lets the UI
        ''' repaint, but it also lets other event handlers run and call back into this object.
        ''' </summary>
        Public Function LoadIUCharacteristicFile(ByVal strPath As String, ByRef strIUCharacteristic As String) As (enCommunicationErrors, SCommunicationError)
            strIUCharacteristic = ""
            Application.DoEvents()
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.loadIUCharacteristicFile(strPath, strIUCharacteristic)
            ' Same conversion as the image loaders: two failure codes keep their own Item2, and
            ' the rest become wrong_image_file with Item1 unchanged.
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function

        ''' <summary>
        ''' Saves the characteristic text through the handler. Any failure other than the two kept
        ''' codes is reported with wrong_image_file as Item2.
        ''' </summary>
        Public Function SaveIUCharacteristicTable(ByVal strFilename As String, ByVal sIUCharacteristic As String) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.saveIUCharacteristicTable(strFilename, sIUCharacteristic)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function

        ''' <summary>
        ''' Returns the handler's bare code, unlike the IU methods above, which build a pair. A
        ''' caller that needs an SCommunicationError can pass the code through ErrorMapping, which
        ''' keeps same-named values instead of collapsing them to wrong_image_file.
        ''' </summary>
        Public Function LoadHWCalibDataFile(ByVal strPath As String, ByRef strHWCalibData As String) As enCommunicationErrors
            strHWCalibData = ""
            Application.DoEvents()
            ' The output is cleared and DoEvents runs before this call, as in
            ' LoadIUCharacteristicFile.
            Return XmlZipFileHandler.loadHWCalibDataFile(strPath, strHWCalibData)
        End Function

        Public Function SaveHWCalibDataTable(ByVal strFilename As String, ByVal sHWCalibData As String) As enCommunicationErrors
            ' Bare-code counterpart of the load above. No conversion is applied.
            Return XmlZipFileHandler.saveHWCalibDataTable(strFilename, sHWCalibData)
        End Function

#End Region

#Region "Diagnosis Data"
        ''' <summary>
        ''' Replaces the caller's object with a new clsDiagnosisDataFile bound to this SessionData
        ''' before loading. The caller always gets a new instance back, even when the load fails,
        ''' and any object passed in is no longer referenced by the argument.
        ''' </summary>
        Public Function LoadLDDDiagnosisFile(ByVal strPath As String, ByRef oDiagnosisData As GarroVik.ObjectData.clsDiagnosisDataFile) As (enCommunicationErrors, SCommunicationError)
            oDiagnosisData = New GarroVik.ObjectData.clsDiagnosisDataFile(SessionData)
            Application.DoEvents()
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.loadLDDDiagnosisFile(strPath, oDiagnosisData)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function
        ''' <summary>
        ''' Saves several diagnosis records in one call. The list overload and the single-object
        ''' overload below go to separate handler overloads, chosen by the argument's compile-time
        ''' type.
        ''' </summary>
        Public Function SaveLDDDiagnosisFile(ByVal strPath As String, ByVal lstDiagnosisData As List(Of GarroVik.ObjectData.clsDiagnosisDataFile)) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.saveLDDDiagnosisFile(strPath, lstDiagnosisData)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function
        ''' <summary>
        ''' Single-record form, with the same result conversion as the list form.
        ''' </summary>
        Public Function SaveLDDDiagnosisFile(ByVal strPath As String, ByVal oDiagnosisData As GarroVik.ObjectData.clsDiagnosisDataFile) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.saveLDDDiagnosisFile(strPath, oDiagnosisData)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function
#End Region

#Region "Touch Parameter Data"
        ''' <summary>
        ''' Starts from a new STouchParameter built with True. Because it is a Structure passed
        ''' ByRef, the caller's variable is overwritten with this fresh value before the handler
        ''' fills it, so values passed in are not kept.
        ''' </summary>
        Public Function LoadLPTParameterFile(ByVal strPath As String, ByRef oTouchParameter As GarroVik.SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter) As (enCommunicationErrors, SCommunicationError)
            oTouchParameter = New GarroVik.SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter(True)
            Application.DoEvents()
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.loadLPTParameterFile(strPath, oTouchParameter)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function

        ''' <summary>
        ''' Saves the touch parameters with the usual three-way result conversion. A Structure
        ''' argument is passed by value, so the handler works on a copy.
        ''' </summary>
        Public Function SaveLPTParameterFile(ByVal strFilename As String, ByVal oTouchParameter As GarroVik.SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.saveLPTParameterFile(strFilename, oTouchParameter)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function
#End Region

        ''' <summary>
        ''' Returns the handler's bare code and leaves LL_Productionparameter and LL_SelectedLayer
        ''' unchanged. LoadLLPImageFile is the variant that stores the results on this object.
        ''' </summary>
        Public Function LoadAndParseLLPLOGIClinkProductionParameterFile(ByVal strPath As String, ByRef oLOGIClinkDefinition As GarroVik.ObjectData.LOGIClinkLLParameterDefinition, ByRef lstLOGIClinkParameter As List(Of GarroVik.ObjectData.LogicLinkProductionParameter)) As enCommunicationErrors
            Return XmlZipFileHandler.loadLLPLOGIClinkProductionParameter(strPath, oLOGIClinkDefinition, lstLOGIClinkParameter)
        End Function

        Public Function LoadAndParseLLPLOGIClinkParameterFile(ByVal strPath As String, ByRef oLOGIClinkParameter As GarroVik.ObjectData.LOGIClinkLLParameterDefinition) As enCommunicationErrors
            ' Loads only the definition, without the production parameter list, and returns the
            ' handler's code unchanged.
            Return XmlZipFileHandler.loadLLPLOGIClinkParameterFile(strPath, oLOGIClinkParameter)
        End Function
        Public Function SaveLLPLOGIClinkParameterFile(ByVal strPath As String, ByVal oLogicLinkParameter As GarroVik.ObjectData.LOGIClinkLLParameterDefinition) As enCommunicationErrors
            ' Bare-code save. No pair is built, so callers use ErrorMapping if they need one.
            Return XmlZipFileHandler.saveLLPLOGIClinkParameterFile(strPath, oLogicLinkParameter)
        End Function

        ''' <summary>
        ''' Loads into new local objects and copies the parameter list and the definition's
        ''' Parameter_Layer into the LL_ properties only on OK. A failed load therefore keeps the
        ''' previous list and selected layer together.
        ''' </summary>
        Public Function LoadLLPImageFile(ByVal strPath As String, ByVal oFileCheck As GarroVik.SQLDBXMLStore.clsXmlZipFileHandler.enFileCheck, ByVal bCheckBranding As Boolean, ByVal bCheckDeviceType As Boolean) As enCommunicationErrors
            Dim oLLDefinition As New GarroVik.ObjectData.LOGIClinkLLParameterDefinition
            Dim lstloGarroVik As New List(Of LogicLinkProductionParameter)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.loadLLPLOGIClinkProductionParameter(strPath, oLLDefinition, lstloGarroVik)

            If commErr = enCommunicationErrors.OK Then
                ' The list is stored by reference, so a caller that later edits
                ' LL_Productionparameter changes the same list the handler returned.
                LL_Productionparameter = lstloGarroVik
                LL_SelectedLayer = oLLDefinition.Parameter_Layer
            End If

            Return commErr
        End Function

        'parameter File for powersupply unit
        Public Function LoadLPCParameterFile(ByVal strPath As String, ByRef sPowerSupplyParameter As String, ByRef sVersion As String) As (enCommunicationErrors, SCommunicationError)
            ' Only the parameter text is cleared before loading. sVersion keeps its incoming value
            ' unless the handler assigns it.
            sPowerSupplyParameter = ""
            Application.DoEvents()
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.loadLPCParameterFile(strPath, sPowerSupplyParameter, sVersion)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function

        ''' <summary>
        ''' Saves the power supply parameter text with the same three-way result conversion as the
        ''' other parameter files.
        ''' </summary>
        Public Function SaveLPCParameterFile(ByVal strFilename As String, ByVal sPowerSupplyParameter As String) As (enCommunicationErrors, SCommunicationError)
            Dim commErr As enCommunicationErrors = XmlZipFileHandler.saveLPCParameterFile(strFilename, sPowerSupplyParameter)
            Select Case commErr
                Case enCommunicationErrors.OK
                    Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NoError))
                Case enCommunicationErrors.failBuiltLabelforPDFfiles
                    Return (enCommunicationErrors.failBuiltLabelforPDFfiles, New SCommunicationError(ECommunicationError.failBuiltLabelforPDFfiles))
                Case enCommunicationErrors.access_error
                    Return (enCommunicationErrors.access_error, New SCommunicationError(ECommunicationError.access_error))
                Case Else
                    Return (commErr, New SCommunicationError(ECommunicationError.wrong_image_file))
            End Select
        End Function

    End Class

End Namespace
