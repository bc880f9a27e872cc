/*
 * Abstract base for sub-commands that carry a motor group mask, read from package byte 5, plus a
 * sub-command id and sub-package bytes that each subclass supplies.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using GarroVik.Communication.VirtualHandset.DataTypes;
    using System;

    public abstract class ContainerSelfStopCommands
    {
        public EMotorGroups enMotGpMask;

        public ContainerSelfStopCommands() { }

        public ContainerSelfStopCommands(Byte[] aData)
        {
            enMotGpMask = (EMotorGroups)((aData)[5]);
        }

        public ContainerSelfStopCommands(EMotorGroups enMotGpMask)
        {
            this.enMotGpMask = enMotGpMask;
        }

        public abstract EContainerShelfStop SubCommand { get; }
        internal abstract Byte[] RawSubPackages { get; }

    }
}
