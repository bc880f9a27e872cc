/*
 * Represents the LogicK control box: its constructor hands the port wrapper, the LogicK device
 * value and the "LogicK" identifier to the shared UnknownLogicXControlbox base, and the class
 * itself only adds constants.
 */
namespace GarroVik.Communication.Legacy
{
    using System.ComponentModel;
    using Wrapper.Interfaces;

    /// <summary>
    /// Control box "LogicK"
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public class LogicK : UnknownLogicXControlbox
    {
        #region private

        #region const

        /// <summary>
        /// Private, so only code inside this class can read it.
        /// </summary>
        private const string CLASS_VERSION = "1.0.0.0";
        /// <summary>
        /// Confirm byte 0xE9 (233 decimal); unlike Flex's internal one, it is private to this
        /// class.
        /// </summary>
        private const byte CONTROLBOX_CONFIRMBYTE = 0xE9;
        /// <summary>
        /// Passed to the base constructor as this box's identifier string.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "LogicK";
        internal const Base.DataTypes.EDevice C_CONTROLBOX_ENUM = Base.DataTypes.EDevice.LogicK;

        #endregion
        #endregion

        #region Constructors

        /// <summary>
        /// constructor of the <see cref="LogicK"/> instance
        /// </summary>
        /// <param name="oSerialInterfaceInstance">serial port handler</param>
        public LogicK(IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance, Base.DataTypes.EDevice.LogicK, C_CONTROLBOX_IDENTIFIER)
        {
        }
        #endregion
    }
}
