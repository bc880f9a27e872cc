/*
 * Connects to a control box over a serial port by passing the port, EDevice.SMARTneoPro and the
 * identifier "SMARTneo-pro" to UnknownXCPOnUARTControlbox, which does all further handling. The
 * class also declares numbered, CBC-pro-OV and numbered sga identifier strings. The constructor
 * gives none of these to the base.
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
    public class SMARTneoPro : UnknownXCPOnUARTControlbox
    {
        #region Class members

        /// <summary>
        /// Identifier SMARTneo_pro: "SMARTneo-pro"
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "SMARTneo-pro";

        /// <summary>
        /// Identifier SMARTneo-pro-1
        /// </summary>
        internal const string C_CONTROLBOX_1_IDENTIFIER = "SMARTneo-pro-1";

        /// <summary>
        /// Identifier SMARTneo-pro-2
        /// </summary>
        internal const string C_CONTROLBOX_2_IDENTIFIER = "SMARTneo-pro-2";

        /// <summary>
        /// Identifier CBC-pro-OV-1
        /// </summary>
        internal const string C_CONTROLBOX_OV1_IDENTIFIER = "CBC-pro-OV-1";

        /// <summary>
        /// Identifier CBC-pro-OV-2
        /// </summary>
        internal const string C_CONTROLBOX_OV2_IDENTIFIER = "CBC-pro-OV-2";

        /// <summary>
        /// Identifier SMARTneo-pro-sga-1
        /// </summary>
        internal const string C_CONTROLBOX_1_SGA_IDENTIFIER = "SMARTneo-pro-sga-1";

        /// <summary>
        /// Identifier SMARTneo-pro-sga-2
        /// </summary>
        internal const string C_CONTROLBOX_2_SGA_IDENTIFIER = "SMARTneo-pro-sga-2";

        #endregion

        internal const EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.SMARTneoPro;

        /// <summary>
        /// Only C_CONTROLBOX_IDENTIFIER reaches the base. The CBC-pro-OV strings have the same text
        /// as those in SMARTneoProV2, so those strings alone cannot tell the two classes apart.
        /// </summary>
        public SMARTneoPro(IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, GarroVik.Communication.Base.DataTypes.EDevice.SMARTneoPro, C_CONTROLBOX_IDENTIFIER)
        {
        }
        /// <summary>
        /// Empty apart from the implicit call to the base Finalize.
        /// </summary>
        ~SMARTneoPro()
        {
        }
    }
}
