namespace GarroVik.Communication.CAN.CB {
    using System.ComponentModel;

    /// <summary>
    /// Controlbox of Hardwarebox 16 - Sled 6 - LOGICdriveKB
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LOGICdriveKB : Base.UnknownXCPOnCANControlbox {
        /// <summary>
        /// Primary identifier text, with a hyphen. The constructors pass this same literal to the
        /// base class, so a change here must be repeated there.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "LOGICdrive-KB";
        /// <summary>
        /// Second spelling without the hyphen and with a capital D. It differs from the primary
        /// identifier by more than letter case.
        /// </summary>
        internal const string C_CONTROLBOX_ALTERNATIVE_IDENTIFIER = "LOGICDriveKB";
        /// <summary>
        /// Device kind for this type. The constructors repeat LOGICdrive_KB directly, so both
        /// places must change together.
        /// </summary>
        internal const GarroVik.Communication.Base.DataTypes.EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.LOGICdrive_KB;

        /// <summary>
        /// Controlbox LOGICdriveKB
        /// </summary>
        public LOGICdriveKB(Wrapper.Interfaces.IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER) {
        }

        /// <summary>
        /// Controlbox LOGICdriveKB
        /// </summary>
        /// <param name="aSlaveAddress">Addresse der Hardwarebox an die die Telegramme gerichtet werden</param>
        public LOGICdriveKB(Wrapper.Interfaces.IPortWrapper oSerialInterfaceInstance, byte[] aSlaveAddress)
            : base(oSerialInterfaceInstance, aSlaveAddress, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER) {
        }
    }
}
