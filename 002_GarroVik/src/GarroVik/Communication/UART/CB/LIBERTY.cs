/*
 * Connects to a control box over a serial port by passing the port, EDevice.LIBERTY and the
 * identifier "LIBERTY" to UnknownXCPOnUARTControlbox. It also overrides the two
 * reconnect-after-firmware-flash timeout properties. Both properties return constants of 1000, so
 * the minimum and the maximum are equal.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class LIBERTY : UnknownXCPOnUARTControlbox
    {
        internal const string C_CONTROLBOX_IDENTIFIER = "LIBERTY";
        /// <summary>
        /// It differs from C_CONTROLBOX_IDENTIFIER only in letter case, so the two strings are told
        /// apart only by a case-sensitive comparison.
        /// </summary>
        internal const string C_CONTROLBOX_ALTERNATIVE_IDENTIFIER = "Liberty";
        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.LIBERTY;
        /// <summary>
        /// Default timeout for reconnect after firmware flash
        /// </summary>
        public const int C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN = 1000;
        /// <summary>
        /// Default timeout for reconnect after firmware flash
        /// </summary>
        public const int C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX = 1000;

        public LIBERTY(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.LIBERTY, C_CONTROLBOX_IDENTIFIER)
        {

        }
        ~LIBERTY()
        {
        }

        /// <summary>
        /// This returns a public const, which other assemblies compile in as a literal, so a
        /// changed value reaches them only after they are rebuilt.
        /// </summary>
        public override int ReconnectAfterFirmwareFlashTimeoutMin
        {
            get
            {
                return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN;
            }
        }

        public override int ReconnectAfterFirmwareFlashTimeoutMax
        {
            get
            {
                return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX;
            }
        }
    }
}
