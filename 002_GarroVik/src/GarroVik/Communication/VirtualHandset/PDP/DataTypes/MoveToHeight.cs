/*
 * Movement command that adds a signed 16-bit height, stored big-endian in bytes 1 and 2, on top of
 * the base movement layout.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using GarroVik.Communication.VirtualHandset.DataTypes;
    using System;

    public class MoveToHeight : BasicMovemCommands
    {
        private Int16 iHeight;

        public MoveToHeight() : base() { }

        public MoveToHeight(Byte[] aData) : base(aData)
        {
            // High byte comes first: 0x01,0x2C gives 300, and 0xFF,0x38 gives 65336, which the
            // Int16 cast wraps to -200.
            iHeight = (Int16)((aData[1] << 8) + aData[2]);
        }

        public MoveToHeight(Int16 iHeight, Byte bSpeed, EState enState, EInputState enInputState, EMotorGroups enMotGpMask)
            : base(bSpeed, enState, enInputState, enMotGpMask)
        {
            this.iHeight = iHeight;
        }

        public override EPDPCommands Command { get { return EPDPCommands.MoveToHeight; } }

        public override Byte[] RawPackage
        {
            get
            {
                Byte[] aData = base.RawPackage;

                // Masking the sign-extended value still yields bytes 0xFF and 0x38 for -200, so
                // the height round-trips with the parsing constructor.
                aData[1] = (Byte)((iHeight & 0xFF00) >> 8);
                aData[2] = (Byte)((iHeight & 0xFF));

                return aData;
            }
        }
        public Int16 Height
        {
            get { return iHeight; }
        }

    }
}
