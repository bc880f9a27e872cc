namespace GarroVik.Communication.Legacy
{
    using System.ComponentModel;
    using Wrapper.Interfaces;

    /// <summary>
    /// Control box "LogicS"
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LogicS : UnknownLogicXControlbox
    {
        #region private
        #region const

        /// <summary>
        /// The base constructor receives this identifier together with EDevice.LogicS, so the two
        /// must stay paired.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "LogicS";
        /// <summary>
        /// The constructor passes EDevice.LogicS directly rather than this constant, so a change
        /// here must also be made there.
        /// </summary>
        internal const Base.DataTypes.EDevice C_CONTROLBOX_ENUM = Base.DataTypes.EDevice.LogicS;

        #endregion
        #endregion
        #region Constructors

        /// <summary>
        /// constructor of the <see cref="LogicS"/> instance
        /// </summary>
        /// <param name="oSerialInterfaceInstance">serial port handler</param>
        public LogicS(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance, Base.DataTypes.EDevice.LogicS, C_CONTROLBOX_IDENTIFIER)
        {
        }
        #endregion
    }
}
