/*
 * Wraps one S-function sub-command into a six-byte PDP package. Byte 0 is the S_Functions command
 * byte, and bytes 1 to 5 are the sub-command's five-byte sub-package, whose first byte is the
 * sub-command id. When parsing, byte 1 picks which nested class decodes the same array. Each
 * nested class therefore reads its fields at package offsets, one higher than its sub-package
 * offsets.
 */
namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    using GarroVik.Communication.VirtualHandset.DataTypes;
    using System;

    public class SFunctions : IPDPCommand
    {
        private SFunctionsCommands oSubCommand;

        public SFunctions() { }

        public SFunctions(Byte[] aData)
        {
            // Byte 1 selects the sub-command; any other value leaves oSubCommand null, and
            // SubCommand then returns null.
            switch (aData[1])
            {
                case (Byte)ES_Functions.S_Key:
                    oSubCommand = new SKey(aData);
                    break;

                case (Byte)ES_Functions.EnterMenu:
                    oSubCommand = new EnterMenu(aData);
                    break;

                case (Byte)ES_Functions.ExecuteMenu:
                    oSubCommand = new ExecuteMenu(aData);
                    break;
            }
        }

        public SFunctions(SFunctionsCommands oSubCommand)
        {
            this.oSubCommand = oSubCommand;
        }

        /// <summary>
        /// Virtual, so a derived command can reuse this packing with another command byte.
        /// </summary>
        public virtual EPDPCommands Command { get { return EPDPCommands.S_Functions; } }

        public virtual Byte[] RawPackage
        {
            get
            {
                // Copies exactly five sub-package bytes into indices 1 to 5; Array.Copy throws if
                // the sub-command supplies fewer.
                Byte[] aData = new Byte[6];

                aData[0] = (Byte)Command;

                Array.Copy(oSubCommand.RawSubPackages, 0, aData, 1, 5);

                return aData;
            }
        }

        public SFunctionsCommands SubCommand
        {
            get { return oSubCommand; }
        }

        /// <summary>
        /// S_Key sub-command carrying state and input state, packed into sub-package byte 3, which
        /// lands in package byte 4.
        /// </summary>
        public class SKey : SFunctionsCommands
        {
            private EState enState;
            private EInputState enInputState;

            public SKey() { }

            public SKey(Byte[] aData)
            {
                // Reads package byte 4, where RawSubPackages puts its packed byte; for example,
                // 0x81 gives state 1 and input state 1.
                enState = (EState)((aData[4] & 0x0F));
                enInputState = (EInputState)((aData[4] & 0x80) >> 7);
            }

            public SKey(EState enState, EInputState enInputState)
            {
                this.enState = enState;
                this.enInputState = enInputState;
            }

            public override ES_Functions SubCommand { get { return ES_Functions.S_Key; } }
            internal override Byte[] RawSubPackages
            {
                get
                {
                    // Besides the id, only the packed byte is non-zero: state keeps four bits and
                    // input state keeps one.
                    return new Byte[] {
                    (Byte)SubCommand,
                    0x00,
                    0x00,
                    (Byte) (((Byte)enState & 0x0F) | (((Byte)enInputState << 7) & 0x80)),
                    0x00};
                }
            }
            public EState State
            {
                get { return enState; }
            }
            public EInputState InputState
            {
                get { return enInputState; }
            }
        }

        /// <summary>
        /// EnterMenu sub-command carrying a menu type in sub-package byte 1, which is package byte
        /// 2.
        /// </summary>
        public class EnterMenu : SFunctionsCommands
        {
            private Byte bMenuType;

            public EnterMenu() { }

            public EnterMenu(Byte[] aData)
            {
                bMenuType = aData[2];
            }

            public EnterMenu(Byte bMenuType)
            {
                this.bMenuType = bMenuType;
            }

            public override ES_Functions SubCommand { get { return ES_Functions.EnterMenu; } }
            internal override Byte[] RawSubPackages
            {
                get
                {
                    return new Byte[] {
                    (Byte)SubCommand,
                    bMenuType,
                    0x00,
                    0x00,
                    0x00 };
                }
            }
            
            public Byte MenuType
            {
                get { return bMenuType; }
            }
        }

        /// <summary>
        /// ExecuteMenu sub-command carrying three menu layer bytes in sub-package bytes 1 to 3,
        /// which are package bytes 2 to 4; the last sub-package byte stays zero.
        /// </summary>
        public class ExecuteMenu : SFunctionsCommands
        {
            private Byte bMenuLayer0;
            private Byte bMenuLayer1;
            private Byte bMenuLayer2;

            public ExecuteMenu() { }

            /// <summary>
            /// Reads package bytes 2 to 4, so a package built from RawPackage parses back to the
            /// same three layers.
            /// </summary>
            public ExecuteMenu(Byte[] aData)
            {
                bMenuLayer0 = aData[2];
                bMenuLayer1 = aData[3];
                bMenuLayer2 = aData[4];
            }

            public ExecuteMenu(Byte bMenuLayer0, Byte bMenuLayer1, Byte bMenuLayer2)
            { 
                this.bMenuLayer0 = bMenuLayer0;
                this.bMenuLayer1 = bMenuLayer1;
                this.bMenuLayer2 = bMenuLayer2;
            }

            public override ES_Functions SubCommand { get { return ES_Functions.ExecuteMenu; } }
            internal override Byte[] RawSubPackages
            {
                get
                {
                    return new Byte[] {
                    (Byte)SubCommand,
                    bMenuLayer0,
                    bMenuLayer1,
                    bMenuLayer2,
                    0x00 };
                }
            }
            
            public Byte MenuLayer0
            {
                get { return bMenuLayer0; }
            }
            public Byte MenuLayer1
            {
                get { return bMenuLayer1; }
            }
            public Byte MenuLayer2
            {
                get { return bMenuLayer2; }
            }
        }
    }
}
