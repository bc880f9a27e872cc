namespace GarroVik.Communication.Legacy
{
    using System.ComponentModel;
    using Wrapper.Interfaces;

    /// <summary>
    /// Control box "Logic B"
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LogicB : UnknownLogicXControlbox
    {
        #region private
        #region const

        /// <summary>
        /// The base constructor receives this identifier together with EDevice.LogicB, so the two
        /// must stay paired.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "LogicB";
        /// <summary>
        /// The constructor passes EDevice.LogicB directly rather than this constant, so a change
        /// here must also be made there.
        /// </summary>
        internal const Base.DataTypes.EDevice C_CONTROLBOX_ENUM = Base.DataTypes.EDevice.LogicB;

        #endregion
        #endregion
        #region Constructors

        /// <summary>
        /// constructor of the <see cref="LogicB"/> instance
        /// </summary>
        /// <param name="oSerialInterfaceInstance">serial port handler</param>
        public LogicB(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance, Base.DataTypes.EDevice.LogicB, C_CONTROLBOX_IDENTIFIER)
        {
        }
        #endregion
    }
}
