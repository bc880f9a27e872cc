/*
 * Models the COMPACTneo V1.00 factory firmware image. It holds raw fields placed by FwField
 * attributes, plus read-only properties that view parts of ControlRegister by name through the
 * base class's bit-field helpers. Writes into those bits go through SetBitField, as the
 * PC-to-firmware converter does.
 */
using GarroVik.Communication.UART.DataTypes.Parameter;
using GarroVik.Communication.Base.DataTypes;
using System;

namespace GarroVik.Communication.UART.Parameter
{
    /// <summary>
    /// Factory parameter image for COMPACTneo V1.00.
    /// </summary>
    public class COMAPCTneo_FactoryFWImage_V100 : FactoryFwImage 
    {
        public const string C_FACTORY_CONFIG_VERSION = "1.0.0";

        [FwField(4, 4)]
        public uint ControlRegister;
        
        [FwField(50, 4)]
        public uint Voltage;
        #region FW Fields

        [FwField(8, 2)]
        public byte[] CustomBlock = new byte[8];

        #endregion

        #region Constructor

        public COMAPCTneo_FactoryFWImage_V100() : base(EFactoryImageStructure.LD2_STRUCTURE, EDevice.COMPACTneo, new Version(C_FACTORY_CONFIG_VERSION)) { }
        public COMAPCTneo_FactoryFWImage_V100(byte[] data) : base(EFactoryImageStructure.LD2_STRUCTURE, EDevice.COMPACTneo, data) { }

        #endregion

        #region Bitfield manipulating properties

        /// <summary>
        /// Getter only. This property and Gain both read ControlRegister, in ranges that do not
        /// overlap: bits 0 to 3 here and bits 4 to 6 for Gain.
        /// </summary>
        [BitField(0, 4)]
        public byte ModeBits
        {
            get => GetBitField("ControlRegister", 0, 4);
        }

        [BitField(4, 3)]
        public byte Gain
        {
            get => GetBitField("ControlRegister", 4, 3);
        }

        #endregion
    }
}
