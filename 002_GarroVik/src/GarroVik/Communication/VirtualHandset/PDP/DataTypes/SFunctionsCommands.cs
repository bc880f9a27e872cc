/*
 * Abstract base for S-function sub-commands; each one supplies its sub-command id and its
 * sub-package bytes.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using System;

    public abstract class SFunctionsCommands
    {
        public abstract ES_Functions SubCommand { get; }
        internal abstract Byte[] RawSubPackages { get; }
    }
}
