namespace GarroVik.Communication.CAN.CB {
    using System.ComponentModel;

    /// <summary>
    /// Controlbox of Hardwarebox 16 - Sled 6 - LOGICdrive
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LOGICdrive : Base.UnknownXCPOnCANControlbox {
        /// <summary>
        /// Primary identifier text for this box. The constructors pass the same literal to the base
        /// class rather than this constant, so changing one without the other makes them disagree.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "LOGICdrive";
        /// <summary>
        /// Second spelling of the identifier, differing only in letter case from the primary one.
        /// </summary>
        internal const string C_CONTROLBOX_ALTERNATIVE_IDENTIFIER = "LogicDrive";
        /// <summary>
        /// Device kind for this type. The constructors repeat the same enum value directly, so both
        /// places must be kept in step.
        /// </summary>
        internal const GarroVik.Communication.Base.DataTypes.EDevice C_CONTROLBOX_ENUM = GarroVik.Communication.Base.DataTypes.EDevice.LOGICdrive;

        /// <summary>
        /// Controlbox LOGICdrive
        /// </summary>
        public LOGICdrive(Wrapper.Interfaces.IPortWrapper oSerialInterfaceInstance)
            : base(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER) {
        }

        /// <summary>
        /// Controlbox LOGICdrive
        /// </summary>
        /// <param name="aSlaveAddress">Addresse der Hardwarebox an die die Telegramme gerichtet werden</param>
        public LOGICdrive(Wrapper.Interfaces.IPortWrapper oSerialInterfaceInstance, byte[] aSlaveAddress)
            : base(oSerialInterfaceInstance, aSlaveAddress, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER) {
        }
    }
}
