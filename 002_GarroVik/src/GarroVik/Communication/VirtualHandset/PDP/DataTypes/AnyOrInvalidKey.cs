/*
 * Builds a PDP command that carries only its command byte: the package is that byte followed by
 * five zeros, and the byte-array constructor ignores its input.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using System;

    public class AnyOrInvalidKey : IPDPCommand
    {
        public AnyOrInvalidKey() { }

        public AnyOrInvalidKey(Byte[] aData)
        { }

        public EPDPCommands Command
        {
            get { return EPDPCommands.AnyOrInvalidKey; }
        }

        public Byte[] RawPackage
        {
            get
            {
                return new Byte[] { (Byte)Command, 0x00, 0x00, 0x00, 0x00, 0x00 };
            }
        }
    }
}
