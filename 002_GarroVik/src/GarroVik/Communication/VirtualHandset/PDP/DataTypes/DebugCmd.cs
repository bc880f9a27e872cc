/*
 * Carries a debug command as an opaque five-byte payload. The byte-array constructor keeps bytes
 * 1–5 of a frame that must be at least six bytes long. RawPackage, which needs that payload,
 * writes it back behind the command code.
 */
using System;

namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    public class DebugCmd : IPDPCommand
    {
        private byte[] aRawInput;

        public DebugCmd()
        { }
        public DebugCmd(byte[] aData)
        {
            aRawInput = new byte[5];
            Array.Copy(aData, 1, aRawInput, 0, 5);
        }

        public virtual EPDPCommands Command => EPDPCommands.DebugCMD;

        public virtual byte[] RawPackage
        {
            get
            {
                byte[] aRaw = new byte[6];
                aRaw[0] = (byte)Command;
                Array.Copy(aRawInput, 0, aRaw, 1, 5);
                return aRaw;
            }
        }
    }
}
