/*
 * Movement command that adds a percentage in byte 1 to the base movement layout; the value is a
 * raw byte, and nothing here limits it to 0 to 100.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using GarroVik.Communication.VirtualHandset.DataTypes;
    using System;

    public class MoveToPercentage : BasicMovemCommands
    {
        private Byte bPercentage;

        public MoveToPercentage() : base() { }

        public MoveToPercentage(Byte[] aData) : base(aData)
        {
            bPercentage = aData[1];
        }

        public MoveToPercentage(Byte bPercentage, Byte bSpeed, EState enState, EInputState enInputState, EMotorGroups enMotGpMask)
            : base(bSpeed, enState, enInputState, enMotGpMask)
        {
            this.bPercentage = bPercentage;
        }

        public override EPDPCommands Command { get { return EPDPCommands.MoveToPercentage; } }

        public override Byte[] RawPackage
        {
            get
            {
                // Starts from the base package, whose bytes 1 and 2 are zero, and overwrites only
                // byte 1.
                Byte[] aData = base.RawPackage;

                aData[1] = bPercentage;

                return aData;
            }
        }
        public Byte Percentage
        {
            get { return bPercentage; }
        }
    }
}
