using System;

namespace LOGIClinkAPINet
{
#region Enums LinAPI

/// <summary>
/// Implicit numbering 0..3; reordering changes the byte sent for flashing.
/// </summary>
public enum ll_device_t : byte
{
    ll_core,        //!<Core device
    ll_ble_fw,      //!<BLE device application firmware
    ll_ble_fwsd,     //!<BLE device bootloader
    ll_wifi,         //!<WiFi device
    // names the communication library uses
    BLE = ll_ble_fw,
    WIFI = ll_wifi,
    ll_device_all = 0xFF
};

public enum ll_version_t : ushort
{
    ll_personal = 2,        //!<Tablogic Dot
    ll_corporate = 3,        //!<Tablogic Dot+
    // names the communication library uses
    STANDARD = ll_personal,
    COMPACT_ECO_ATMEL = ll_corporate
};

/// <summary>
/// Bit values match ll_intf, so old and new names convert to the same byte.
/// </summary>
public enum ll_interfaces_t : byte
{
    [Obsolete("Obsolete : ll_intf_usb is deprecated and will be removed in future versions " +
       " use ll_intf_flag_usb!")]
    ll_intf_usb = 0x01,
    [Obsolete("Obsolete : ll_intf_nfc is deprecated and will be removed in future versions " +
       " use ll_intf_flag_nfc!")]
    ll_intf_nfc = 0x02,
    [Obsolete("Obsolete : ll_intf_ble is deprecated and will be removed in future versions " +
       " use ll_intf_flag_ble!")]
    ll_intf_ble = 0x04,
    [Obsolete("Obsolete : ll_intf_wifi is deprecated and will be removed in future versions " +
       " use ll_intf_flag_wifi!")]
    ll_intf_wifi = 0x08,
    [Obsolete("Obsolete : ll_intf_logiclink_system is deprecated and will be removed in future versions " +
       " use ll_intf_flag_logiclink_system!")]
    ll_intf_logiclink_system = 0x80               //!<Internal, System FW component
};

/// <summary>
/// Interfaces
/// </summary>
public enum ll_intf : byte
{
    /// <summary>
    /// Single-bit values that can be combined as a mask.
    /// </summary>
    ll_intf_flag_usb = 0x01,            //!<USB interface
    ll_intf_flag_nfc = 0x02,            //!<NFC interface
    ll_intf_flag_ble = 0x04,            //!<BLE interface
    ll_intf_flag_wifi = 0x08,           //!<WiFi interface
    ll_intf_flag_logiclink_system = 0x80,            //!<Internal, System FW component
    ll_intf_lin = 0x10,             //!<LIN tunnel
    ll_intf_may_responde = 0x20,    //!<any interface that may answer (reset after replug)
    // names the communication library uses
    USB = ll_intf_flag_usb,
    INTF_USB = ll_intf_flag_usb,
    Core = ll_intf_flag_logiclink_system
};


public enum loopback_intf_t : byte
{
    LOOPBACK_NONE = 0x00,
    LOOPBACK_UART = 0x01,
    LOOPBACK_CAN = 0x02,
    LOOPBACK_LIN = 0x03
};

public enum uart_parity : byte
{
    UART_PARITY_NONE = 0x00,
    UART_PARITY_EVEN = 0x01,
    UART_PARITY_ODD = 0x02,
    /// <summary>
    /// Marks the end of the range rather than a parity mode.
    /// </summary>
    UART_PARITY_LAST = 0x03,
    // names the communication library uses
    ll_uart_none = UART_PARITY_NONE,
    ll_uart_even = UART_PARITY_EVEN
};
/*!< Event type */
public enum ll_event_t : byte
{
    /// <summary>
    /// Members after this are numbered implicitly, so inserting or reordering shifts every later
    /// event code.
    /// </summary>
    ll_evt_None = 0,
    /**<
   * @event
   * \b LED Event.
   * \b Note: Events are generated when the LED state changes.
    */
    ll_evt_Led,

    /**< \b Table \b occupancy event
    * - data = #LOGIClinkAPI.ll_occupancy_t */
    ll_evt_TableOcc,

    /**< \b USB \b Connection \b Status \b Change \b Event.
    * - \b Note: Events are generated when the USB connection state changes.
      - data = #LOGIClinkAPI.LOGIClinkAPI.ll_usb_conn_t  */

    ll_evt_UsbConn,

    /**< \b Table \b Height \b Change \b Event 
    * - data = #LOGIClinkAPI.LOGIClinkAPI.ll_table_height_t 
   */
    ll_evt_Height,
    /*!< Occupancy of the desk has changed 
    * - \b Note: Events are generated when the invalidated user state
    * has been dropped
     - data = #LOGIClinkAPI.LOGIClinkAPI.LOCILinkAPI.ll_user_state_t  */
    ll_evt_User,

    /**<
    * @event
    * \b NFC \b Change \b Event.
    * \b Note: Events are generated when a new card is detected or the last known card is removed.
    *  data = #LOGIClinkAPI.ll_nfc_uid_t */
    ll_evt_Nfc,
      
    /**< \b Note : This event is in fact not proper event,
    * that just tells an upper layer that there are some data
    * in EVT_DISPATCH_DATA_* of the internal buffer. After reading of data
    * from event API function, everything is returned back to unknown
    * state. 
    *  data = #LOGIClinkAPI.LOGIClinkAPI.ll_dispatch_data_t */
    ll_evt_DispatchedDataRecv,

    /**<
    * @event
    * \b Display \b error , data = #LOGIClinkAPI.ll_error_t */
    ll_evt_DisplayedError,
    /**< \b Button \b Clicked \b event,
    * data = #LOGIClinkAPI.ll_buttons_t */
    ll_evt_Buttons,
    /// <summary>
    /// Carries a bleGadgetStatus describing a connect, disconnect or discovery event.
    /// </summary>
    ll_evt_BleStatus,

    /**< \b Event \b default \b gadget \b Handler \b false. \b BLE
    * \b Gap, data = #LOGIClinkAPI.ll_gap_t*/
    ll_evt_BleGap,
      
    /**<  \b Fail \b default \b gadget \b Handler \b false, \b BLE
    * \b Gatt, data = #LOGIClinkAPI.ll_gatt_t */
    ll_evt_BleGatt,
    /**< \b ACNN \b failed \b timeout \b accrued. 
    *  data = #LOGIClinkAPI.ParameterConn_t 
    * - \b Note message is sent back to sender. */
    ll_evt_BlePConn,
      
    /**< \b Data \b received \b From \b BLE \b Service \b 0 */
    ll_evt_BleNotify0,
    /// <summary>
    /// Notify slots run contiguously, so the slot index equals the code minus ll_evt_BleNotify0.
    /// </summary>
    ll_evt_BleNotify1,
    ll_evt_BleNotify2,
    ll_evt_BleNotify3,
    ll_evt_BleNotify4,
    ll_evt_BleNotify5,
    ll_evt_BleNotify6,
    ll_evt_BleNotify7,
    ll_evt_BleNotify8,
    ll_evt_BleNotify9,
    ll_evt_BleNotify10,
    ll_evt_BleNotify11,
    ll_evt_BleNotify12,
    ll_evt_BleNotify13,
    ll_evt_BleNotify14,
    ll_evt_BleNotify15,
    ll_evt_BleNotify16,
    ll_evt_BleNotify17,
    ll_evt_BleNotify18,
    ll_evt_BleNotify19,
    /// <summary>
    /// Code follows ll_evt_BleNotify19; adding notify slots renumbers everything from here.
    /// </summary>
    ll_evt_WifiStatus,
    ll_evt_LinResponse,
    ll_evt_LinDirectRead,
    ll_evt_LinWakeUpComplete,
    ll_evt_LinJumboComplete,
    ll_evt_bulk,
    ll_evt_pir,
    ll_evt_crc_missmatch,
    ll_evt_s0_state,
    ll_event_lin_idle_detected,
    // names the communication library uses
    ll_event_lin_rx_frame = ll_evt_LinResponse,
    ll_event_lin_wakeup = ll_evt_LinWakeUpComplete,
    ll_event_lin_error = ll_evt_crc_missmatch
};

public enum ll_led_t : byte
{
    [Obsolete("Obsolete : ll_led_none is deprecated and will be removed in future versions " +
       " use ll_led_flag_none!")]
    ll_led_none = 0x00,
    [Obsolete("Obsolete : ll_led_green is deprecated and will be removed in future versions " +
       " use ll_led_flag_green!")]
    ll_led_green = 0x01,
    [Obsolete("Obsolete : ll_led_red is deprecated and will be removed in future versions " +
       " use ll_led_flag_red!")]
    ll_led_red = 0x02,
    [Obsolete("Obsolete : ll_led_all is deprecated and will be removed in future versions " +
       " use ll_led_flag_all!")]
    ll_led_all = 0xFF,

    /// <summary>
    /// Duplicates the obsolete values, so both names map to the same byte.
    /// </summary>
    ll_led_flag_none = 0x00,
    ll_led_flag_green = 0x01,
    ll_led_flag_red = 0x02,
    /// <summary>
    /// All bits set, so every LED is selected.
    /// </summary>
    ll_led_flag_all = 0xFF,
    LL_LED_CAN = 0x04
};

/* BLE API possible values */
public enum ll_ble_status : byte
{
    /// <summary>
    /// Only ll_ble_status_bootloader restricts calls to firmware update.
    /// </summary>
    ll_ble_status_none = 0,
    /**< \b BLE \b intf: device is ready to act normally - sending SD and FW version on-demand */
    ll_ble_status_normal,
    /**< \b BLE \b intf: device is in dfu mode - only ll_ble_updateFWBLE(...) API function call is valid   */
    ll_ble_status_bootloader,
};

public enum ll_occupancy_t : byte
{
    ll_not_occupied = 0,
    ll_occupied
};

public enum ll_table_position_t : byte
{
    /// <summary>
    /// Zero means no valid position; the named positions are distinct bits.
    /// </summary>
    ll_table_position_invalid = 0,
    ll_table_position_sitting = 0x01,
    ll_table_position_standing = 0x02
};

public enum ll_user_activity_t : byte
{
    /// <summary>
    /// Zero is the unknown default; a cleared struct reads as unknown.
    /// </summary>
    ll_user_activity_unknown = 0,
    ll_user_activity_active,
    ll_user_activity_inactive,
    ll_user_activity_away
};

#endregion Enums LinAPI

#region Bitfield Masks LinAPI
/* Parameters definitions
--------------------------------------------------------------------------*/
// LL_PAR_BUTTONS_SETTINGS
public enum ll_systemParameterButtonsSettingsFlag_t : ushort
{
    ll_par_buttons_settings_flag_none = 0x0000,
    ll_par_buttons_settings_flag_enabled = 0x0001,
    /// <summary>
    /// Includes the enabled bit, so testing for enabled_for_user must compare both bits.
    /// </summary>
    ll_par_buttons_settings_flag_enabled_for_user = 0x0003, //Enabled btn + can be used for user profile
    ll_par_buttons_settings_flag_api_bindable = 0x0004, //Can be bound to different feature by API
    ll_par_buttons_settings_flag_automovement_enabled = 0x0008,
    ll_par_buttons_settings_flag_automovement_must_hold = 0x0010,
    /// <summary>
    /// Bit 0x0020 is not assigned here.
    /// </summary>
    ll_par_buttons_settings_flag_switch_up_down = 0x0040,
    /// <summary>
    /// Takes effect only when the button is bound.
    /// </summary>
    ll_par_buttons_settings_flag_stop_movement_when_binded = 0x0080 //Movement will be cancelled when button is binded and pressed by user
};

// LL_PAR_PD_SETTINGS
public enum ll_systemParameterPDSettingsFlag_t : byte
{
    /// <summary>
    /// Independent bits combined into one byte parameter.
    /// </summary>
    ll_par_PD_settings_flag_none = 0x00,
    ll_par_PD_settings_flag_user_settable_event_timeout = 0x01,
    ll_par_PD_settings_flag_user_must_be_logged_to_set = 0x02,
    ll_par_PD_settings_flag_disable_default_timeout_for_logged = 0x04
};

// LL_PAR_PD_SET_SOURCE
public enum ll_systemParameterPDSetSourceFlag_t : byte
{
    ll_par_PD_set_source_flag_none = 0x00,
    ll_par_PD_set_source_flag_sensor = 0x01,
    ll_par_PD_set_source_flag_login = 0x02,
    ll_par_PD_set_source_flag_buttons = 0x04,
    /// <summary>
    /// Combine these to choose which sources can set presence.
    /// </summary>
    ll_par_PD_set_source_flag_height_change = 0x08,
};

// LL_PAR_PD_CLEAR_SOURCE
public enum ll_systemParameterPDClearSourceFlag_t : byte
{
    ll_par_PD_clear_source_flag_none = 0x00,
    /// <summary>
    /// Bits may be combined; each one adds a clear condition.
    /// </summary>
    ll_par_PD_clear_source_flag_default_timeot = 0x01,
    ll_par_PD_clear_source_flag_user_inactive_timeot = 0x02,
    ll_par_PD_clear_source_flag_user_away_timeout = 0x04,
    ll_par_PD_clear_source_flag_user_logout = 0x08
};

// LL_PAR_USER_SETTINGS_FLAG
public enum ll_systemParameterUserSettingsFlag_t : byte
{
    ll_par_user_settings_flag_none = 0x00,
    ll_par_user_settings_flag_settable_inactive_timeout = 0x01,
    ll_par_user_settings_flag_settable_away_timeout = 0x02,
    ll_par_user_settings_flag_login_allowed = 0x04,
    /// <summary>
    /// Bits combine into one parameter byte.
    /// </summary>
    ll_par_user_settings_flag_logout_when_no_intf = 0x08
};

// LL_PAR_NFC_SETTINGS
public enum ll_systemParameterNFCSettingsFlag_t : byte
{
    ll_par_NFC_settings_flag_none = 0x00,   //!< no flags 
    /**Behave as taster, NFC login that is on the table will remain logged even the NFC changes. 
    * Logoff happens after the NFC is removed (In case that there is no another valid NFC id on table)*/
    ll_par_NFC_settings_flag_behave_as_taster = 0x01,
    /**NFC field must stay uninterrupted entire time in detector field*/
    ll_par_NFC_settings_flag_logoff_is_complete = 0x02
};

#endregion Bitfield Masks LinAPI

#region ENUM general errors
/// <summary>
/// Int-backed so device codes, negative host errors and grouped ranges share one type.
/// </summary>
public enum ll_status_t
    {
        ll_status_success = (0), // //!< No error occurred

        ll_status_ll_command_unknown       = 0x0001, // //!< Addressed LOGIClink command is unknown
        ll_status_ll_command_unimplemented = 0x0002, // //!< Addressed LOGIClink command is not implemented
        ll_status_ll_command_not_allowed   = 0x0003, // //!< Execution of addressed LOGIClink command is not allowed
        ll_status_ll_command_invalid_length= 0x0004, // //!< Length of addressed LOGIClink command / data does not match expected value
        ll_status_ll_command_user_not_logged= 0x0005, // //!< User is not logged and addressed command requires logged user
        ll_status_ll_command_parameter_not_valid = 0x0006 , // //!< Addressed command parameter / LOGIClink parameter is not valid
        ll_status_ll_operation_not_allowed      = 0x0007 , // //!< Execution of addressed LOGIClink operation is not allowed
        ll_status_ll_login_info_invalid         = 0x0008 , // //!< User did not send mandatory login message
        ll_status_ll_another_user_logged        = 0x0009 , // //!< Another user is already logged and addressed command requires session handover
        ll_status_ll_login_not_allowed          = 0x000A , // //!< Addressed login is not allowed to be performed
        /// <summary>
        /// 0x000B is not assigned.
        /// </summary>
        ll_status_ll_data_not_found             = 0x000C , // //!< Addressed LOGIClink data was not found
        ll_status_ll_unknown              = 0x000D , // //!< Unknown error
        ll_status_ll_service_unavailable  = 0x000E, // //!< Addressed service is not available
        ll_status_ll_out_of_space         = 0x000F, // //!< LOGIClink ran out of space
        ll_status_ll_not_owner            = 0x0010, // //!< Connected device is not bonded to the desk
        ll_status_ll_missing_bootloader   = 0x0011, // //!< Requested subsystem is missing the bootloader
        ll_status_ll_hash_mismatch        = 0x0012, // //!< Hash at the end of firmware image is wrong
        ll_status_ll_timeout              = 0x0013 , // //!< Addressed operation timeouted

        /// <summary>
        /// Negative codes come from the host side; positive small codes come from the device.
        /// </summary>
        ll_status_error              = (-1),  //!< General error
        ll_status_compiler_func_compability  = (-2),  //!< Error when using compiler function compability such as inline/cdecl

        ll_status_busy              = (-200),  //!< Device is busy response after polling
        ll_status_no_response       = (-201),  //!< Device did not send response after polling
        ll_status_communication_lost= (-202),  //!< Device did not send response after polling
        ll_status_memory_allocation_error= (-203),  //!< Cannot allocate memory
        ll_status_not_connected     = (-204),  //!< Interface objects does not initialized
        ll_status_not_initialized   = (-205),  //!< Interface objects does not initialized
        ll_status_already_initialized= (-206),  //!< Interface objects already initialized
        ll_status_already_connected = (-207),  //!< Interface already connected to device
        ll_status_invalid_parameter = (-208),  //!< Function parameters are not valid
        ll_status_not_enough_space  = (-209),  //!< Too small space, not enough space
        ll_status_unexpected_size_of_response= (-210),  //!< Response from device does not correspond with length of expected data
        ll_status_ll_incompatible_fw_hw  = (-211), //!< FW does not correspond with HW version
        ll_status_file_problem       = (-212),  //!< File not found or file robbed
        ll_status_execution_of_function_not_allowed = (-213),  //!< Error when execution of function not allowed (missing confirm ID for destructive functions)

        /* BLE API related */
        ll_ble_status_svc_handler_missing = (0x1001),
        ll_ble_status_softdevice_not_enabled = (0x1002),
        ll_ble_status_internal = (0x1003),
        ll_ble_status_no_mem = (0x1004),
        ll_ble_status_not_found = (0x1005),
        ll_ble_status_not_supported = (0x1006),
        ll_ble_status_invalid_param = (0x1007),
        ll_ble_status_invalid_state = (0x1008),
        ll_ble_status_invalid_length = (0x1009),
        /// <summary>
        /// Continues from 0x1009 to 0x1010, skipping 0x100A..0x100F.
        /// </summary>
        ll_ble_status_invalid_flags = (0x1010),
        ll_ble_status_invalid_data = (0x1011),
        ll_ble_status_invalid_data_size = (0x1012),
        ll_ble_status_timeout = (0x1013),
        ll_ble_status_null = (0x1014),
        ll_ble_status_forbidden = (0x1015),
        ll_ble_status_invalid_addr = (0x1016),
        ll_ble_status_busy = (0x1017),
        ll_ble_status_conn_count = (0x1018),
        ll_ble_status_resources = (0x1019),
        ll_ble_status_not_paired = (0x1020),
        ll_ble_status_notification_not_enabled = (0x1021),
        /// <summary>
        /// Negative, so it sits in the host-error range despite the BLE name.
        /// </summary>
        ll_ble_status_connection_timeout = -10,

        ll_ble_status_not_enabled = (0x4001),
        ll_ble_status_invalid_conn_handle = (0x4002),
        ll_ble_status_invalid_attr_handle = (0x4003),
        ll_ble_status_no_tx_packets = (0x4004),
        ll_ble_status_invalid_role = (0x4005),

        ll_ble_status_invalid_ble_addr = (0x4202),
        ll_ble_status_whitelist_in_use = (0x4203),

        ll_ble_status_subscribe_fail = (0x5000),
        ll_ble_status_no_free_ports = (0x5001),
        ll_ble_status_already_subscribed = (0x5002),
        ll_ble_status_unsubscribe_fail = (0x5003),
        ll_ble_status_subscribe_not_exist = (0x5004),
        ll_ble_status_no_bootloader = (0x5005),
        ll_ble_status_flash = (0x5006),
        ll_ble_status_hash = (0x5007),
        ll_ble_status_whitelist_not_supported = (0x5008),

        /// <summary>
        /// Set apart from the 0x1000-0x5008 BLE groups.
        /// </summary>
        ll_ble_status_no_response = (0x000CABE),

        /* API - Profile related  */
        ll_status_profile_non_valid                             = (0x0010000), //!< Profile having some error , not fatal(No changes in parameters has been done)
        /// <summary>
        /// Implicit values count up from 0x10000, so this is 0x10001 and reordering shifts the
        /// rest.
        /// </summary>
        ll_status_profile_non_valid_uid,                                 //!< Profile having wrong uid length 
        ll_status_profile_non_valid_occupation_timeout,                  //!< Profile having wrong ocupation timeout , not fatal
        ll_status_profile_non_valid_inactive_timeout,                    //!< Profile having wrong inactive timeout , not fatal
        ll_status_profile_non_valid_away_timeout,                        //!< Profile having wrong away timeout, not fatal
        ll_status_profile_non_valid_buttons_settings_mask,               //!< Profile buttons settings mask , bound from Flash without Mask, else fatal
        ll_status_profile_non_valid_buttons_settings,                    //!< Profile having forbidden moving and changes of settings are not accepted (can't move hight, no errors)
        ll_status_profile_non_valid_preferred_sitting_standing_parameters,  //!< Release only
        ll_status_profile_non_valid_inactive_away_timeout,               //!< Profile having wrong away timeout , not fatal
        /// <summary>
        /// Ends the profile block at 0x10009.
        /// </summary>
        ll_status_profile_invalid_NFC_length,                      //!< Received profile NFC so profile can't be stored 

        /* API - Wifi related  */
        ll_wifi_status_invalid_packet_length  = (0x0020001),  //!< Invalid packet length when sending mqtt publish
        ll_wifi_status_connection_err         = (0x0020002), //!< Connection error
        ll_wifi_status_disconnect_err         = (0x0020003), //!< Disconnection error
        ll_wifi_status_mqtt_connect_err       = (0x0020004), //!< MQTT connection error
        ll_wifi_status_mqtt_disconnect_err    = (0x0020005), //!< MQTT disconnection error
        ll_wifi_status_mqtt_publish_err       = (0x0020006), //!< MQTT publish error
        ll_wifi_status_invalid_packet         = (0x0020007), //!< Invalid packet in MQTT publich
        ll_wifi_status_invalid_layer          = (0x0020008), //!< Invalid layer in MQTT packet
        ll_wifi_status_invalid_function       = (0x0020009), //!< Invalid function in MQTT packet
        ll_wifi_status_filesystem_in_use      = (0x002000A), //!< File system in use
        ll_wifi_status_writting_to_file_err   = (0x002000B), //!< Error writing to file
        ll_wifi_status_receiving_file_err     = (0x002000C), //!< Error receiving file
        ll_wifi_status_mqtt_server_not_verified    = (0x002000D), //!< MQTT server not verified
        ll_wifi_status_not_connected          = (0x002000E),   //!< Error in request, device is not connected to wifi
        ll_wifi_status_mqtt_invalid_credentials    = (0x002000F), //!< MQTT has failed on mqqt_psk.txt file
        ll_wifi_status_cant_write_param       = (0x0020010), //!< Wifi device can't write the parameter
        ll_wifi_status_cant_read_param        = (0x0020011), //!< Wifi device can't read the parameter
        ll_wifi_status_unsuported_acl        = (0x0020012), //!< Unsuported ACL operation
        ll_wifi_status_invalid_ip_address     = (0x0020013), //!< Ip address is invalid

        /* API - Parameters related  */
        ll_status_parameter_unknown_field             = (0x0030000),   //!< Parameters unknown field
        ll_status_parameter_unknown_parameter         = (0x0030001),   //!< Parameters are unknown prameter
        ll_status_parameter_field_value_not_setted    = (0x0030002),   //!< Parameters are not initialized
        ll_status_parameter_field_wrong_value_or_not_enough_space = (0x0030003), //!< Parameters fields using wrong values or not enough space in memory or in parameter
        ll_status_parameter_operation_not_allowed     = (0x0030004),   //!< Parameters or operation not allowed on that parameter
        ll_status_parameter_non_valid_inactive_away_timeout      = (0x0030005),   //!< Parameters problem , away timeout is smaller or equal as inactive timeout , not fatal
        ll_status_parameter_non_valid_preferred_sitting_standing= (0x0030006),   //!< Parameters problem , preferred height standing is smaller or equal as preferred height sitting , not fatal
        ll_status_parameter_field_does_not_exists_on_requested_access_level = (0x0030007), //!< Parameters field of structure does not exist on the requested access level
        ll_status_parameter_incompatible_version          = (0x0030008),   //!< Parameters version is incompatible
        ll_status_parameter_incompatible_hw               = (0x0030009),   //!< Parameters are incompatible with the hardware
        ll_status_parameter_immutable_for_API             = (0x003000A),  //!< Parameter cannot be changed through the API
        ll_status_parameter_uninitialized                 = (0x0030002),  //!< Parameters field was never set

        // names the communication library uses
        Ok = ll_status_success,
        LL_STATUS_OK = ll_status_success,
        LLSuccess = ll_status_success,
        SUCCESS = ll_status_success,
        ll_status_ok = ll_status_success,
        LL_STATUS_NONE = ll_status_not_initialized,
        ComNotOperational = ll_status_not_connected,
        ComNoResponse = ll_status_no_response,
        ComDeviceAlreadyConnected = ll_status_already_connected,
        ll_error_already_connected = ll_status_already_connected,
        ComCanNotSend = ll_status_ll_operation_not_allowed,
        ParUninitialized = ll_status_parameter_uninitialized,
        NO_SUCH_INTERFACE = ll_status_ll_data_not_found,
        ll_error_device_busy = ll_status_busy,
        ll_error_service_mode = ll_status_ll_command_not_allowed,
        ll_error_lin = ll_status_error,
        ll_service_unavailable = ll_status_ll_service_unavailable
    };
    #endregion ENUM general errors

public enum ll_nfc_state_t : byte
{
    ll_nfc_detected = 0,
    /// <summary>
    /// Bit 7 carries the removed flag, so the state values are 0x00 and 0x80.
    /// </summary>
    ll_nfc_removed = (0x80)  //bit 7 is NFC state bit, bits 6..2 reserved, bits 1..0 in NFC states
};



/// <summary>
/// IDs are not in value order; 0x17 and 0x1A sit among lower groups.
/// </summary>
public enum ll_parameterID_t : byte
{
    ll_par_none = 0,
    ll_par_buttons_settings = 0x01,
    ll_par_buttons_doubleclick_timeout = 0x02,
    ll_par_buttons_num_click_autodrive = 0x03,
    ll_par_buttons_bind_interfaces = 0x04,

    ll_par_pd_settings = 0x05,
    ll_par_pd_set_source = 0x06,
    ll_par_pd_clear_source = 0x07,
    ll_par_pd_dac_value = 0x17,
    ll_par_pd_default_timeout = 0x08,

    ll_par_ble_settings = 0x1A,
    ll_par_ble_name = 0x09,
    ll_par_ble_pairing_key = 0x0A,
    ll_par_ble_adv_timeout = 0x0B,
    ll_par_ble_adv_interval = 0x0C,

    ll_par_user_inactive_timeout = 0x0D,
    ll_par_user_away_timeout = 0x0E,
    ll_par_user_settings = 0x0F,
    ll_par_user_minimal_login_time = 0x10,

    /// <summary>
    /// A byte value, full range 0 to 255.
    /// </summary>
    ll_par_led_intensity = 0x11,         //!<Set the LED max. intensity (0-255) 

    ll_par_led_events_effects = 0x12,    //!< Turn led per-event effects on/off (1-on, 0-off)
    ll_par_led_states_effects = 0x13,    //!< Turn led state effects on/off (1-on, 0-off)

    ll_par_nfc_settings = 0x14,
    ll_par_nfc_timings = 0x15,
    ll_par_nfc_app_name = 0x16,

    ll_par_production_serial = 0x18,
    ll_par_parameters_access_modes = 0x19,
    ll_par_custom_encription_key = 0x1B,
    ll_par_config_tool_bulk = 0x1C
};

public enum ll_parameter_access_level_t : byte
{
    /// <summary>
    /// The working copy in RAM is the default one offered by the API.
    /// </summary>
    ll_parameter_access_ram_active = 0,     //!<Working copy, offered ALWAYS as primary copy by API
    ll_parameter_access_nvm_user = 1,       //!<Documented user interface against NVM memory
    ll_parameter_access_nvm_production = 2,  //!<Undocumented, internal-only interface to manipulate the NVM memory for production purposes
    ll_parameter_access_hardcoded = 3,     //!<Undocumented, internal interface to manipulate hardcoded parameters that doesn't exist in NVM (dynamic values)
    // names the communication library uses
    AppRW = ll_parameter_access_ram_active,
    OemRWE = ll_parameter_access_nvm_user,
    ProductProtected = ll_parameter_access_nvm_production,
    HardCoded = ll_parameter_access_hardcoded
};

public enum ll_parameter_source_t : byte
{
    /// <summary>
    /// Records where a parameter value came from.
    /// </summary>
    ll_parameter_source_default = 0,          //!< Created by the default profile.
    ll_parameter_source_intf = 1,             //!< Set by a direct user interaction with the device. Can be via NFC/BLE/USB or directly via buttons.
    ll_parameter_source_logged = 2,           //!< User identification (NFC uid) was seen by intf. This is the first to change between NFCS.
    ll_parameter_source_ram_buff = 3,         //!< Generic profile with parameters that are loaded from RAM of MCU.
    ll_parameter_source_flash_buff = 4        //!< Generic profile with parameters that are loaded from NVM of MCU.
};
}
