/*
 * Movement command whose package is exactly the base six-byte layout with the Up command byte;
 * parsing and the fields all come from BasicMovemCommands, and bytes 1 and 2 stay zero.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using GarroVik.Communication.VirtualHandset.DataTypes;
    using System;

    public class Up : BasicMovemCommands
    {
        public Up() : base() { }

        public Up(Byte[] aData) : base(aData) { }

        public Up(Byte bSpeed, EState enState, EInputState enInputState, EMotorGroups enMotGpMask)
            : base(bSpeed, enState, enInputState, enMotGpMask)
        {}

        public override EPDPCommands Command { get { return EPDPCommands.Up; } }

        public override Byte[] RawPackage
        {
            get
            {
                return base.RawPackage;
            }
        }
    }
}
