/*
 * Movement command that adds a memory position number in byte 1 to the base movement layout and
 * leaves byte 2 zero.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using GarroVik.Communication.VirtualHandset.DataTypes;
    using System;

    public class MoveToMemPos : BasicMovemCommands
    {
        private Byte bMemPos;

        public MoveToMemPos() : base() { }

        public MoveToMemPos(Byte[] aData) : base(aData)
        {
            // Byte 1 is read after the base constructor has taken speed, state and mask from bytes
            // 3 to 5.
            bMemPos = aData[1];
        }

        public MoveToMemPos(Byte bMemPos, Byte bSpeed, EState enState, EInputState enInputState, EMotorGroups enMotGpMask)
            : base(bSpeed, enState, enInputState, enMotGpMask)
        {
            this.bMemPos = bMemPos;
        }

        public override EPDPCommands Command { get { return EPDPCommands.MoveToMemPos; } }

        public override Byte[] RawPackage
        {
            get
            {
                // The base builds a new array on each call, so writing byte 1 here never alters a
                // package returned earlier.
                Byte[] aData = base.RawPackage;

                aData[1] = bMemPos;

                return aData;
            }
        }
        public Byte MemPos
        {
            get { return bMemPos; }
        }
    }
}
