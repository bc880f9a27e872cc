using System.Runtime.InteropServices;

namespace LOGIClinkAPINet
{
    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ble_uuid_t
    {
        /// <summary>
        /// Only a 16-bit UUID fits; type tells how uuid is to be read.
        /// </summary>
        public ushort uuid;
        public byte type;       
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ble_char_props_t
    {
        /// <summary>
        /// C# bool marshals as a 4-byte value by default in structs, not one byte.
        /// </summary>
        public bool broadcast;                         /**< Broadcasting of the value is permitted. */
        public bool read;                              /**< Reading the value is permitted. */
        public bool writeWoResp;              /**< Writing the value with Write Command is permitted. */
        public bool write;                    /**< Writing the value with Write Request is permitted and write authentication is not required. */
        public bool notify;                            /**< Notifications of the value are permitted. */
        public bool indicate;                          /**< Indications of the value are permitted. */
        public bool authSignedWr;             /**< Writing the value with authenticated Signed Write Command is permitted. */
    };
    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ble_char_t
    {
        public ble_uuid_t uuid;
        public ble_char_props_t charProps;
        /// <summary>
        /// Marshals as 4 bytes by default, like the properties above.
        /// </summary>
        public bool charExtProps;                        /**< Additional characteristic properties are defined. */
        public ushort handleDecl;                        /**< Handle of this characteristic. */
        public ushort handleValue;                       /**< Handle of the Characteristic Value attribute. */
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ble_char_db_t
    {
        public ble_char_t characteristic;
        /// <summary>
        /// Handle of the client characteristic configuration descriptor used to enable notify or
        /// indicate.
        /// </summary>
        public ushort cccdHandle;
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ble_gattc_handle_range
    {
        /// <summary>
        /// Both ends are inclusive, so a single handle has start equal to end.
        /// </summary>
        public ushort start_handle;  /**< Start handle inclusive.          */
        public ushort end_handle;    /**< End handle inclusive.          */
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ble_handle_range_t
    {
        public ushort startHandle;   /*!< Service range start Handle    */
        public ushort endHandle;     /*!< Service range end Handle*/
    };

    [StructLayout(LayoutKind.Sequential)]
    unsafe public struct ble_srv_t
    {
        public ble_uuid_t srvUuid;               /*!< Service UUID    */
        public byte charCount;                    /*!< Characteristics count*/
        public ble_handle_range_t handleRange; /*!< Service handle range in database*/
        /// <summary>
        /// Managed array; charCount is the number of valid entries.
        /// </summary>
        public ble_char_db_t[] charateristics;
    };
}
