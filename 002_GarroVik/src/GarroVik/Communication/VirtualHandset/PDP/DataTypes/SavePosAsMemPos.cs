/*
 * Saves a position into a memory slot. Byte 1 holds the slot, byte 4 packs state in its low nibble
 * and input state in bit 7, byte 5 holds the motor group mask, and bytes 2 and 3 are zero. Command
 * and RawPackage are virtual, so a subclass can reuse this layout and fill bytes 2 and 3.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using GarroVik.Communication.VirtualHandset.DataTypes;
    using System;

    public class SavePosAsMemPos : IPDPCommand
    {
        private Byte bMemPos;
        private EState enState;
        private EInputState enInputState;
        private EMotorGroups enMotGpMask;

        public SavePosAsMemPos() { }

        /// <summary>
        /// Needs at least six bytes; bits 4 to 6 of byte 4 are discarded, so for example 0x83 gives
        /// state 3 and input state 1.
        /// </summary>
        public SavePosAsMemPos(Byte[] aData)
        {
            bMemPos = aData[1];
            enState = (EState)((aData[4] & 0x0F));
            enInputState = (EInputState)((aData[4] & 0x80) >> 7);
            enMotGpMask = (EMotorGroups)((aData[5]));
        }

        public SavePosAsMemPos(Byte bMemPos, EState enState, EInputState enInputState, EMotorGroups enMotGpMask)
        {
            this.bMemPos = bMemPos;
            this.enState = enState;
            this.enInputState = enInputState;
            this.enMotGpMask = enMotGpMask;
        }

        public virtual EPDPCommands Command { get { return EPDPCommands.SavePositionAsMemPos; } }

        public virtual Byte[] RawPackage
        {
            get
            {
                return new Byte[] {
                    (Byte) Command,
                    bMemPos,
                    0x00,
                    0x00,
                    (Byte) (((Byte)enState & 0x0F) | (((Byte)enInputState << 7) & 0x80)),
                    (Byte)enMotGpMask };
            }
        }

        public Byte MemPos
        {
            get { return bMemPos; }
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
