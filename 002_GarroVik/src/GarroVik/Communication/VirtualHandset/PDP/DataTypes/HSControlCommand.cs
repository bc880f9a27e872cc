/*
 * Base for commands whose only payload is byte 5, which holds the transmission type in bit 0 and
 * the active flag in bit 1. Bytes 1 to 4 are always zero, and subclasses supply only the command
 * byte.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using System;

    public abstract class HSControlCommand : IPDPCommand
    {
        private ETransmissionType enTransmissionType;
        private bool bActive;

        public abstract EPDPCommands Command { get; }

        public HSControlCommand() { }

        public HSControlCommand(Byte[] aData)
        {
            // Other bits of byte 5 are ignored, so 0x03 yields transmission type 1 and active
            // true.
            enTransmissionType = (ETransmissionType)((aData)[5] & 0x01);
            bActive = ((aData)[5] & 0x02) != 0;
        }

        public HSControlCommand(ETransmissionType enTransmissionType, bool bActive)
        {
            this.enTransmissionType = enTransmissionType;
            this.bActive = bActive;
        }

        public virtual Byte[] RawPackage
        {
            get
            {
                // A transmission type above 1 loses its higher bits here, because only bit 0 is
                // kept.
                return new Byte[] { 
                    (Byte)Command,
                    0x00,
                    0x00,
                    0x00,
                    0x00,
                    (Byte)(((Byte)TransmissionType & 0x01) | (bActive ? 0x02 : 0x00)) };
            }
        }

        public ETransmissionType TransmissionType
        {
            get { return enTransmissionType; }
        }
        public Boolean Active
        {
            get { return bActive; }
        }
    }
}
