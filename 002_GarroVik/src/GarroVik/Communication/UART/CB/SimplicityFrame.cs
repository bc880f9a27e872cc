/*
 * Connects to a control box over a serial port by passing the port, EDevice.SIMPLICITYframe and
 * the identifier "FRAMEcontrol-SFS" to UnknownXCPOnUARTControlbox. It overrides both
 * reconnect-after-firmware-flash timeout properties. Both return constants of 1000, so the minimum
 * and the maximum are the same value.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class SimplicityFrame : UnknownXCPOnUARTControlbox
    {
        internal const string C_CONTROLBOX_IDENTIFIER = "FRAMEcontrol-SFS";
        /// <summary>
        /// Its text shares nothing with C_CONTROLBOX_IDENTIFIER, and the constructor does not pass
        /// it.
        /// </summary>
        internal const string C_CONTROLBOX_ALTERNATIVE_IDENTIFIER = "SIMPLICITYframe";
        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.SIMPLICITYframe;
        /// <summary>
        /// Default timeout for reconnect after firmware flash
        /// </summary>
        public const int C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN = 1000;
        /// <summary>
        /// Default timeout for reconnect after firmware flash
        /// </summary>
        public const int C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX = 1000;

        public SimplicityFrame(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.SIMPLICITYframe, C_CONTROLBOX_IDENTIFIER)
        {
        }
        ~SimplicityFrame()
        {
        }

        /// <summary>
        /// These getters return public consts, which other assemblies compile in as literals, so a
        /// changed value reaches them only after they are rebuilt.
        /// </summary>
        public override int ReconnectAfterFirmwareFlashTimeoutMin
        {
            get
            {
                return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN;
            }
        }

        /// <summary>
        /// It equals the minimum, so the allowed reconnect window has a single value rather than a
        /// range.
        /// </summary>
        public override int ReconnectAfterFirmwareFlashTimeoutMax
        {
            get
            {
                return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX;
            }
        }
    }
}
