/*
 * Builds and parses the six-byte container/shelf stop packet. Byte 0 is the command code and bytes
 * 1–5 come from one of eight nested sub-command types. Parsing reads byte 1 to pick the
 * sub-command type, then hands the whole buffer to that type's constructor. Building the package
 * asks the held sub-command for its five bytes and puts the command code in front. Every
 * sub-command puts its own code first and the inherited motor group mask last. Only the two height
 * variants fill the middle bytes, with a big-endian 16-bit height; the others send zeros there.
 */
using System;

namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    public class ContainerShelfStop : IPDPCommand
    {
        /// <summary>
        /// Supplies bytes 1–5 of RawPackage, which reads it directly. It must be set before the
        /// package is built: the parameterless constructor and an unmatched sub-command byte both
        /// leave it null.
        /// </summary>
        private ContainerSelfStopCommands oSubCommand;
        /// <summary>
        /// The initializer sets this and nothing in this class assigns it, so it only differs from
        /// ContainerShelfStop if a subclass overrides it.
        /// </summary>
        public virtual EPDPCommands Command { get; private set; } = EPDPCommands.ContainerShelfStop;

        public ContainerShelfStop()
        { }

        /// <summary>
        /// aData is a whole received frame. Byte 0 is not compared with Command, and byte 1 selects
        /// the sub-command. The full buffer is passed on, so each sub-command reads its fields at
        /// frame offsets.
        /// </summary>
        public ContainerShelfStop(byte[] aData)
        {
            switch ((EContainerShelfStop)aData[1])
            {
                case EContainerShelfStop.Set_CBDecide:
                    oSubCommand = new SetCBdecide(aData);
                    break;
                case EContainerShelfStop.Clear_CBDecide:
                    oSubCommand = new ClearCBdecide(aData);
                    break;
                case EContainerShelfStop.SetActHeightAsContainer:
                    oSubCommand = new SetActualHeightContainer(aData);
                    break;
                case EContainerShelfStop.SetActHeightAsShelf:
                    oSubCommand = new SetActualHeightShelf(aData);
                    break;
                case EContainerShelfStop.SetHeightXAsContainer:
                    oSubCommand = new SetHeightXContainer(aData);
                    break;
                case EContainerShelfStop.SetHeightXAsShelf:
                    oSubCommand = new SetHeightXShelf(aData);
                    break;
                case EContainerShelfStop.ClearContainer:
                    oSubCommand = new ClearContainer(aData);
                    break;
                case EContainerShelfStop.ClearShelf:
                    oSubCommand = new ClearShelf(aData);
                    break;
            }
        }

        /// <summary>
        /// Wraps an already built sub-command. RawPackage serialises whatever that instance holds
        /// at the time the package is read.
        /// </summary>
        public ContainerShelfStop(ContainerSelfStopCommands oSubCommand)
        {
            this.oSubCommand = oSubCommand;
        }

        /// <summary>
        /// Copies exactly five bytes from the sub-command, so its sub-package must be at least five
        /// long; every nested type here returns exactly five. Example: ClearShelf with mask M
        /// yields [Command, ClearShelf code, 0, 0, 0, M].
        /// </summary>
        public virtual byte[] RawPackage
        {
            get
            {
                byte[] aRaw = new byte[6];

                aRaw[0] = (byte)Command;
                Array.Copy(oSubCommand.RawSubPackages, 0, aRaw, 1, 5);

                return aRaw;
            }
        }

        /// <summary>
        /// Lets callers test the concrete sub-command type after parsing and read its fields.
        /// </summary>
        public ContainerSelfStopCommands SubCommand => oSubCommand;

        public class SetCBdecide : ContainerSelfStopCommands
        {
            public SetCBdecide() { }
            public SetCBdecide(byte[] aData)
                : base(aData) { }
            public SetCBdecide(GarroVik.Communication.VirtualHandset.DataTypes.EMotorGroups enMotGpMask)
                : base(enMotGpMask) { }


            public override EContainerShelfStop SubCommand =>
                EContainerShelfStop.Set_CBDecide;

            /// <summary>
            /// Only the sub-command code and the motor group mask carry data here; the three middle
            /// bytes are zero. The mask is cast to a byte, so only the low eight bits of its value
            /// go out.
            /// </summary>
            internal override byte[] RawSubPackages =>
                new byte[] { (byte)SubCommand, 0, 0, 0, (byte)enMotGpMask };
        }

        public class ClearCBdecide : ContainerSelfStopCommands
        {
            public ClearCBdecide() { }
            public ClearCBdecide(byte[] aData)
                : base(aData) { }
            public ClearCBdecide(GarroVik.Communication.VirtualHandset.DataTypes.EMotorGroups enMotGpMask)
                : base(enMotGpMask) { }


            public override EContainerShelfStop SubCommand =>
                EContainerShelfStop.Clear_CBDecide;

            internal override byte[] RawSubPackages =>
                new byte[] { (byte)SubCommand, 0, 0, 0, (byte)enMotGpMask };
        }

        public class SetActualHeightContainer : ContainerSelfStopCommands
        {
            public SetActualHeightContainer() { }
            public SetActualHeightContainer(byte[] aData)
                : base(aData) { }
            public SetActualHeightContainer(GarroVik.Communication.VirtualHandset.DataTypes.EMotorGroups enMotGpMask)
                : base(enMotGpMask) { }


            public override EContainerShelfStop SubCommand =>
                EContainerShelfStop.SetActHeightAsContainer;

            internal override byte[] RawSubPackages =>
                new byte[] { (byte)SubCommand, 0, 0, 0, (byte)enMotGpMask };
        }

        public class SetActualHeightShelf : ContainerSelfStopCommands
        {
            public SetActualHeightShelf() { }
            public SetActualHeightShelf(byte[] aData)
                : base(aData) { }
            public SetActualHeightShelf(GarroVik.Communication.VirtualHandset.DataTypes.EMotorGroups enMotGpMask)
                : base(enMotGpMask) { }


            public override EContainerShelfStop SubCommand =>
                EContainerShelfStop.SetActHeightAsShelf;

            internal override byte[] RawSubPackages =>
                new byte[] { (byte)SubCommand, 0, 0, 0, (byte)enMotGpMask };
        }

        public class SetHeightXContainer : ContainerSelfStopCommands
        {
            private short sHeight;

            public SetHeightXContainer() { }
            public SetHeightXContainer(byte[] aData)
                : base(aData)
            {
                // Reads the height big-endian from frame bytes 2 and 3, which are sub-package
                // bytes 1 and 2 once the leading command byte is counted. Example: 0x01, 0x2C
                // gives 0x012C = 300.
                sHeight = (short)((aData[2] << 8) + aData[3]);
            }
            public SetHeightXContainer(short sHeight, GarroVik.Communication.VirtualHandset.DataTypes.EMotorGroups enMotGpMask)
                : base(enMotGpMask)
            {
                this.sHeight = sHeight;
            }


            public override EContainerShelfStop SubCommand =>
                EContainerShelfStop.SetHeightXAsContainer;

            /// <summary>
            /// Writes the height high byte first, mirroring the parsing constructor, so 300
            /// (0x012C) goes out as 0x01, 0x2C. Byte 3 stays zero and the mask comes last.
            /// </summary>
            internal override byte[] RawSubPackages =>
                new byte[] { (byte)SubCommand, (byte)((sHeight & 0xFF00) >> 8), (byte)(sHeight & 0x00FF), 0, (byte)enMotGpMask };
        }

        public class SetHeightXShelf : ContainerSelfStopCommands
        {
            private short sHeight;

            public SetHeightXShelf() { }
            public SetHeightXShelf(byte[] aData)
                : base(aData)
            {
                // Same big-endian read as SetHeightXContainer; the two height types differ only in
                // their sub-command code.
                sHeight = (short)((aData[2] << 8) + aData[3]);
            }
            public SetHeightXShelf(short sHeight, GarroVik.Communication.VirtualHandset.DataTypes.EMotorGroups enMotGpMask)
                : base(enMotGpMask) 
            {
                this.sHeight = sHeight;
            }


            public override EContainerShelfStop SubCommand =>
                EContainerShelfStop.SetHeightXAsShelf;

            internal override byte[] RawSubPackages =>
                new byte[] { (byte)SubCommand, (byte)((sHeight & 0xFF00) >> 8), (byte)(sHeight & 0x00FF), 0, (byte)enMotGpMask };
        }

        public class ClearContainer : ContainerSelfStopCommands
        {
            public ClearContainer() { }
            public ClearContainer(byte[] aData)
                : base(aData) { }
            public ClearContainer(GarroVik.Communication.VirtualHandset.DataTypes.EMotorGroups enMotGpMask)
                : base(enMotGpMask) { }


            public override EContainerShelfStop SubCommand =>
                EContainerShelfStop.ClearContainer;

            internal override byte[] RawSubPackages =>
                new byte[] { (byte)SubCommand, 0, 0, 0, (byte)enMotGpMask };
        }

        public class ClearShelf : ContainerSelfStopCommands
        {
            public ClearShelf() { }
            public ClearShelf(byte[] aData)
                : base(aData) { }
            public ClearShelf(GarroVik.Communication.VirtualHandset.DataTypes.EMotorGroups enMotGpMask)
                : base(enMotGpMask) { }


            public override EContainerShelfStop SubCommand =>
                EContainerShelfStop.ClearShelf;
            
            internal override byte[] RawSubPackages =>
                new byte[] { (byte)SubCommand, 0, 0, 0, (byte)enMotGpMask };
        }
    }
}
