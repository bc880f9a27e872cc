/*
 * Connects to a control box over a serial port by passing the port, EDevice.COMPACT_2 and the
 * identifier "COMPACT-2" to UnknownXCPOnUARTControlbox, which handles everything after
 * construction. The eco and eco-plus identifier strings are declared alongside, but the
 * constructor does not pass them.
 */
using GarroVik.Communication.UART;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.UART.Base;

namespace GarroVik.Communication.UART.CB
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class CompactBasic : UnknownXCPOnUARTControlbox
    {
        #region Class members

        /// <summary>
        /// uart identifier: COMPACT-2
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "COMPACT-2";
        /// <summary>
        /// uart identifier: COMPACT-e-2
        /// </summary>
        internal const string C_CONTROLBOX_ECO_IDENTIFIER = "COMPACT-e-2";
        /// <summary>
        /// uart identifier: COMPACT-e+-2
        /// </summary>
        internal const string C_CONTROLBOX_ECO_PLUS_IDENTIFIER = "COMPACT-e+-2";

        #endregion

        /// <summary>
        /// This is the same value the constructor hands to the base directly, written out in full
        /// rather than read through this constant.
        /// </summary>
        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.COMPACT_2;

        public CompactBasic(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.COMPACT_2, C_CONTROLBOX_IDENTIFIER)
        {
        }
    }
}
