/*
 * Abstract base requiring a display-information sub-command id and its raw sub-package bytes.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using System;

    public abstract class DisplayInfoCommands
    {
        public abstract EDisplayInformation SubCommand { get; }
        internal abstract Byte[] RawSubPackages { get; }
    }
}
