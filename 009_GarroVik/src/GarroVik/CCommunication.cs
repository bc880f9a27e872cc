using System.IO.Ports;


namespace GarroVik
{
    namespace HSTouchTool
    {
        /// <summary>
        /// Values are explicit and 2 is not used, so keep the numbers fixed when adding members.
        /// </summary>
        public enum EnHSTouchType
        {
            HSTOUCH_UD = 0,
            HSTOUCH_IL = 1,
            HSCTOUCH_UD_WRK = 3,
        };
        public enum EnDMUIHSTouchType : byte
        {
            STANDARD = 0x00,
            WORKRITE = 0x01,
            /// <summary>
            /// The same handset under its newer name (Alvelia, formerly Workrite).
            /// </summary>
            ALVELIA = WORKRITE,
            ENDURANCE = 0x02
        };
        public enum EnKey : byte
        {
            /// <summary>
            /// UNKNOWN sits outside the key codes 0x00-0x0C.
            /// </summary>
            UNKNOWN = 0xff,
            UP1 = 0x00,
            UP2 = 0x01,
            DOWN1 = 0x02,
            DOWN2 = 0x03,

            MEMO1 = 0x04,
            MEMO2 = 0x05,
            MEMO3 = 0x06,
            MEMO4 = 0x07,
            MEMO5 = 0x08,
            MEMO6 = 0x09,

            SKEY = 0x0A,
            USER = 0x0B,
            LIFEBELT = 0x0C,
        };
        /// <summary>
        /// Values are implicit, so TOUCH is 0 and TOUCH_UI is 1.
        /// </summary>
        public enum EnDeviceFamily
        {
            TOUCH,
            TOUCH_UI
        };
    }
}
