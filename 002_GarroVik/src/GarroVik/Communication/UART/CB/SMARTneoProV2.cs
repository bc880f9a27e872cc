/*
 * Connects to a control box over a serial port by passing the port, EDevice.SMARTneoProV2 and the
 * identifier "SMARTneo2G-pro" to UnknownXCPOnUARTControlbox. The class also declares numbered,
 * CBC-pro-OV and numbered sga identifiers built on the "SMARTneo2G-pro" stem. The constructor
 * passes none of these.
 */
namespace GarroVik.Communication.UART.CB
{
    using GarroVik.Communication.Base.DataTypes;
    using GarroVik.Communication.UART.Base;
    using GarroVik.Communication.Wrapper.Interfaces;
    
    /// <summary>
    /// Always is the default browsable state, so this attribute keeps the class shown in editor
    /// completion lists.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class SMARTneoProV2 : UnknownXCPOnUARTControlbox
    {
        #region Class members

        /// <summary>
        /// Identifier SMARTneo2G_pro: "SMARTneo2G-pro"
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "SMARTneo2G-pro";

        /// <summary>
        /// Identifier SMARTneo2G-pro-1
        /// </summary>
        internal const string C_CONTROLBOX_1_IDENTIFIER = "SMARTneo2G-pro-1";

        /// <summary>
        /// Identifier SMARTneo2G-pro-2
        /// </summary>
        internal const string C_CONTROLBOX_2_IDENTIFIER = "SMARTneo2G-pro-2";

        /// <summary>
        /// Identifier CBC-pro-OV-1
        /// </summary>
        internal const string C_CONTROLBOX_OV1_IDENTIFIER = "CBC-pro-OV-1";

        /// <summary>
        /// Identifier CBC-pro-OV-2
        /// </summary>
        internal const string C_CONTROLBOX_OV2_IDENTIFIER = "CBC-pro-OV-2";

        /// <summary>
        /// Identifier SMARTneo2G-pro-sga-1
        /// </summary>
        internal const string C_CONTROLBOX_1_SGA_IDENTIFIER = "SMARTneo2G-pro-sga-1";

        /// <summary>
        /// Identifier SMARTneo2G-pro-sga-2
        /// </summary>
        internal const string C_CONTROLBOX_2_SGA_IDENTIFIER = "SMARTneo2G-pro-sga-2";

        #endregion

        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.SMARTneoProV2;

        /// <summary>
        /// The base receives only the primary identifier together with the EDevice value. The
        /// CBC-pro-OV constants have the same text as in SMARTneoPro, so they alone cannot tell the
        /// two classes apart.
        /// </summary>
        public SMARTneoProV2(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.SMARTneoProV2, C_CONTROLBOX_IDENTIFIER)
        {
        }
        /// <summary>
        /// The finalizer body is empty. By C# rules it still calls the base class Finalize, so any
        /// base cleanup still runs.
        /// </summary>
        ~SMARTneoProV2()
        {
        }
    }
}
