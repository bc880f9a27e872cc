/*
 * Shared base for movement commands that put speed, state, input state and motor group mask into a
 * fixed six-byte package. Subclasses supply the command byte and may fill bytes 1 and 2 after
 * calling the base RawPackage, which builds a fresh array on every call.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using GarroVik.Communication.VirtualHandset.DataTypes;
    using System;

    public abstract class BasicMovemCommands : IPDPCommand
    {
        private Byte bSpeed;
        private EState enState;
        private EInputState enInputState;
        private EMotorGroups enMotGpMask;

        public abstract EPDPCommands Command { get; }

        public BasicMovemCommands() { }

        public BasicMovemCommands(Byte[] aData)
        {
            // Needs at least six bytes; bytes 1 and 2 are left for subclasses to read.
            this.bSpeed = aData[3];
            // Byte 4 packs state in its low nibble and input state in bit 7, and bits 4 to 6 are
            // dropped; for example, 0x82 gives state 2 and input state 1.
            enState = (EState)((aData[4] & 0x0F));
            enInputState = (EInputState)((aData[4] & 0x80) >> 7);
            enMotGpMask = (EMotorGroups)((aData[5]));
        }

        public BasicMovemCommands(Byte bSpeed, EState enState, EInputState enInputState, EMotorGroups enMotGpMask)
        {
            this.bSpeed = bSpeed;
            this.enState = enState;
            this.enInputState = enInputState;
            this.enMotGpMask = enMotGpMask;
        }

        public virtual Byte[] RawPackage
        {
            get
            {
                return new Byte[] { 
                    (Byte)Command,
                    0x00,
                    0x00,
                    bSpeed,
                    (Byte) (((Byte)enState & 0x0F) | (((Byte)enInputState << 7) & 0x80)),
                    (Byte)enMotGpMask };
            }
        }

        public Byte Speed
        {
            get { return bSpeed; }
        }
        public EState State
        {
            get { return enState; }
        }
        public EInputState InputState
        {
            get { return enInputState; }
        }
        public EMotorGroups MotGpMask 
        {
            get { return enMotGpMask; }
        }
    }
}
