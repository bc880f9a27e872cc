/*
 * Extends the save-position command with a signed 16-bit height, stored big-endian in bytes 2 and
 * 3, which the base package leaves zero; memory slot, state and mask keep their base bytes.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using GarroVik.Communication.VirtualHandset.DataTypes;
    using System;

    public class SaveAbitraryPosAsMemPos : SavePosAsMemPos
    {
        private Int16 iHeight;

        public SaveAbitraryPosAsMemPos() : base() { }

        public SaveAbitraryPosAsMemPos(Byte[] aData) : base(aData)
        {
            // For example, bytes 0x03,0xE8 give 1000; values from 0x8000 upward wrap to negative
            // through the Int16 cast.
            iHeight = (Int16)((aData[2] << 8) + aData[3]);
        }

        public SaveAbitraryPosAsMemPos(Byte bMemPos, Int16 iHeight, EState enState, EInputState enInputState, EMotorGroups enMotGpMask)
            : base(bMemPos, enState, enInputState, enMotGpMask)
        {
            this.iHeight = iHeight;
        }

        /// <summary>
        /// Overriding Command makes the base RawPackage emit this command byte.
        /// </summary>
        public override EPDPCommands Command { get { return EPDPCommands.SaveAbitraryPositionAsMemPos; } }

        public override Byte[] RawPackage
        {
            get
            {
                Byte[] aData = base.RawPackage;

                aData[2] = (Byte)((iHeight & 0xFF00) >> 8);
                aData[3] = (Byte)((iHeight & 0xFF));

                return aData;
            }
        }
        public Int16 Height
        {
            get { return iHeight; }
        }
    }
}
