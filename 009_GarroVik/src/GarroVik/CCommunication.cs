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
            /// <summary>
            /// Layouts the button rules know (USER key) but no radio button selects; the image
            /// stores only types 0..3.
            /// </summary>
            HSCTOUCH = 4,
            HSCTOUCH_TT_WRK = 5,
        };
        public enum EnDMUIHSTouchType : byte
        {
            STANDARD = 0x00,
            ALVELIA = 0x01,
            ENDURANCE = 0x02
        };
        public enum EnKey : byte
        {
            /// <summary>
            /// UNKNOWN sits outside the key codes 0x00-0x10.
            /// </summary>
            UNKNOWN = 0xff,
            ARROW_UP = 0x00,
            ARROW_UP1 = 0x01,
            ARROW_DOWN = 0x02,
            ARROW_DOWN1 = 0x03,

            ONE = 0x04,
            TWO = 0x05,
            THREE = 0x06,
            FOUR = 0x07,
            FIVE = 0x08,
            SIX = 0x09,

            SLEEP = 0x0A,
            USER = 0x0B,
            LIFEBELT = 0x0C,

            /// <summary>
            /// Function keys of the HSCTOUCH_UD_WRK layout.
            /// </summary>
            F1 = 0x0D,
            F2 = 0x0E,
            F3 = 0x0F,
            F4 = 0x10,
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
