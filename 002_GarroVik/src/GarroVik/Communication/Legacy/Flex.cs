/*
 * Represents the Flex control box by passing the given port wrapper, the FLEX device value and the
 * "FLEX" identifier to the shared UnknownLogicXControlbox base constructor.
 */
namespace GarroVik.Communication.Legacy
{
    using System.ComponentModel;

    /// <summary>
    /// Control box "Flex"
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class Flex : UnknownLogicXControlbox
    {
        #region private
        #region const

        /// <summary>
        /// Passed to the base constructor as this box's identifier string.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "FLEX";
        /// <summary>
        /// Holds the same device value that the constructor passes directly.
        /// </summary>
        internal const Base.DataTypes.EDevice C_CONTROLBOX_ENUM = Base.DataTypes.EDevice.FLEX;
        internal const byte CONTROLBOX_CONFIRMBYTE_FLEX = 197;

        /// <summary>
        /// The two addresses lie two bytes apart (0x03B8, then 0x03BA), so this field has at most
        /// two bytes before the next one begins.
        /// </summary>
        internal const int EEPROM_WERKAUFTRAG_FLEX = 0x03B8;
        internal const int EEPROM_SERIAL_FLEX = 0x03BA;

        #endregion
        #endregion
        #region Constructors

        /// <summary>
        /// constructor of the <see cref="Flex"/> instance
        /// </summary>
        /// <param name="oSerialInterfaceInstance">serial port handler</param>
        public Flex(Wrapper.Interfaces.IPortWrapper oSerialInterfaceInstance) : base(oSerialInterfaceInstance, Base.DataTypes.EDevice.FLEX, C_CONTROLBOX_IDENTIFIER)
        {
        }
        #endregion
    }
}
