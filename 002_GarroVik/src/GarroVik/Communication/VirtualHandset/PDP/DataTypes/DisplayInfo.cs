/*
 * Builds and parses the six-byte display information packet. Byte 0 is the command code and bytes
 * 1–5 come from one of six nested sub-command types. The byte-array constructor dispatches on byte
 * 1 and passes the whole frame to the chosen type, which reads its fields from bytes 2–4. Building
 * the package asks the held sub-command for five bytes and prefixes the command code. Every
 * sub-package starts with its sub-command code and ends with a zero byte, and no parser here reads
 * frame byte 5.
 */
using System;

namespace GarroVik.Communication.VirtualHandset.PDP.DataTypes
{
    public class DisplayInfo : HSControlCommand
    {
        /// <summary>
        /// Supplies bytes 1–5 of RawPackage and must be set before that property is read. The
        /// parameterless constructor and a sub-command byte matching no case both leave it null.
        /// </summary>
        private DisplayInfoCommands oSubCommand;

        public DisplayInfo()
        { }
        /// <summary>
        /// Unlike DisplayHeight, this does not pass aData to the HSControlCommand constructor, so
        /// the base's parameterless constructor runs. Byte 0 is not compared with Command.
        /// </summary>
        public DisplayInfo(byte[] aData)
        {
            switch ((EDisplayInformation)aData[1])
            {
                case (EDisplayInformation.CriticalError):
                    oSubCommand = new DisInf_CriticalError(aData);
                    break;
                case (EDisplayInformation.Error_):
                    oSubCommand = new DisInf_Error(aData);
                    break;
                case (EDisplayInformation.Warning):
                    oSubCommand = new DisInf_Warning(aData);
                    break;
                case (EDisplayInformation.Information):
                    oSubCommand = new DisInf_Information(aData);
                    break;
                case (EDisplayInformation.State):
                    oSubCommand = new DisInf_State(aData);
                    break;
                case (EDisplayInformation.Menu):
                    oSubCommand = new DisInf_Menu(aData);
                    break;
            }
        }
        /// <summary>
        /// RawPackage reads this instance each time it is built, so the package reflects the values
        /// that sub-command holds.
        /// </summary>
        public DisplayInfo(DisplayInfoCommands oSubCommand)
        {
            this.oSubCommand = oSubCommand;
        }

        public override EPDPCommands Command => EPDPCommands.DisplayInformation;

        /// <summary>
        /// Builds a fresh array rather than starting from base.RawPackage, so nothing the base
        /// encodes appears in this package. The result is Command followed by the five sub-package
        /// bytes.
        /// </summary>
        public override byte[] RawPackage
        {
            get
            {
                byte[] aRaw = new byte[6];
                aRaw[0] = (byte)Command;
                Array.Copy(oSubCommand.RawSubPackages, 0, aRaw, 1, 5);
                return aRaw;
            }
        }

        public DisplayInfoCommands SubCommand => oSubCommand;

        public class DisInf_CriticalError : DisplayInfoCommands
        {
            private byte bVersion;
            private ushort uErrorCode;

            public DisInf_CriticalError()
            { }
            public DisInf_CriticalError(byte[] aData)
            {
                bVersion = aData[2];
                // The error code is big-endian in frame bytes 3 and 4, so 0x01, 0x02 gives 0x0102
                // = 258. The version is taken unchanged from byte 2.
                uErrorCode = (ushort)((aData[3] << 8) + aData[4]);
            }
            public DisInf_CriticalError(byte bVersion, ushort uErrorCode)
            {
                this.bVersion = bVersion;
                this.uErrorCode = uErrorCode;
            }

            public override EDisplayInformation SubCommand => EDisplayInformation.CriticalError;

            internal override byte[] RawSubPackages
            {
                get
                {
                    // The layout is [code, version, error high, error low, 0]. An error code of
                    // 258 serialises as 0x01, 0x02 at indices 2 and 3, one position lower than the
                    // parse offsets because RawPackage adds the command byte in front.
                    return new byte[] {
                            (byte)SubCommand,
                            bVersion,
                            (byte)((uErrorCode & 0xFF00) >> 8),
                            (byte)(uErrorCode & 0x00FF),
                            0
                        };
                }
            }

            public byte Version => bVersion;
            public ushort ErrorCode => uErrorCode;
        }

        /// <summary>
        /// Same fields, layout and big-endian error code as DisInf_CriticalError, differing only in
        /// the sub-command code; DisInf_Warning follows the same pattern.
        /// </summary>
        public class DisInf_Error : DisplayInfoCommands
        {
            private byte bVersion;
            private ushort uErrorCode;

            public DisInf_Error()
            { }
            public DisInf_Error(byte[] aData)
            {
                bVersion = aData[2];
                uErrorCode = (ushort)((aData[3] << 8) + aData[4]);
            }
            public DisInf_Error(byte bVersion, ushort uErrorCode)
            {
                this.bVersion = bVersion;
                this.uErrorCode = uErrorCode;
            }

            public override EDisplayInformation SubCommand => EDisplayInformation.Error_;

            internal override byte[] RawSubPackages
            {
                get
                {
                    return new byte[] {
                            (byte)SubCommand,
                            bVersion,
                            (byte)((uErrorCode & 0xFF00) >> 8),
                            (byte)(uErrorCode & 0x00FF),
                            0
                        };
                }
            }

            public byte Version => bVersion;
            public ushort ErrorCode => uErrorCode;
        }

        public class DisInf_Warning : DisplayInfoCommands
        {
            private byte bVersion;
            private ushort uErrorCode;

            public DisInf_Warning()
            { }
            public DisInf_Warning(byte[] aData)
            {
                bVersion = aData[2];
                uErrorCode = (ushort)((aData[3] << 8) + aData[4]);
            }
            public DisInf_Warning(byte bVersion, ushort uErrorCode)
            {
                this.bVersion = bVersion;
                this.uErrorCode = uErrorCode;
            }

            public override EDisplayInformation SubCommand => EDisplayInformation.Warning;

            internal override byte[] RawSubPackages
            {
                get
                {
                    return new byte[] {
                            (byte)SubCommand,
                            bVersion,
                            (byte)((uErrorCode & 0xFF00) >> 8),
                            (byte)(uErrorCode & 0x00FF),
                            0
                        };
                }
            }

            public byte Version => bVersion;
            public ushort ErrorCode => uErrorCode;
        }

        public class DisInf_Information : DisplayInfoCommands
        {
            private byte bVersion;
            private byte bInformationCode;
            private byte bArgument;

            public DisInf_Information()
            { }
            public DisInf_Information(byte[] aData)
            {
                // Three single bytes from frame bytes 2–4 with no multi-byte combining; they
                // return in the same order at sub-package indices 1–3.
                bVersion = aData[2];
                bInformationCode = aData[3];
                bArgument = aData[4];
            }
            public DisInf_Information(byte bVersion, byte bInformationCode, byte bArgument)
            {
                this.bVersion = bVersion;
                this.bInformationCode = bInformationCode;
                this.bArgument = bArgument;
            }

            public override EDisplayInformation SubCommand => EDisplayInformation.Information;

            internal override byte[] RawSubPackages
            {
                get
                {
                    return new byte[] {
                            (byte)SubCommand,
                            bVersion,
                            bInformationCode,
                            bArgument,
                            0
                        };
                }
            }

            public byte Version => bVersion;
            public byte InformationCode => bInformationCode;
            public byte Argument => bArgument;
        }

        public class DisInf_State : DisplayInfoCommands
        {
            private byte bVersion;
            private byte bInformationCode;

            public DisInf_State()
            { }
            public DisInf_State(byte[] aData)
            {
                // Reads only bytes 2 and 3. RawSubPackages writes zero where frame byte 4 was, so
                // whatever byte 4 held is lost when a parsed state frame is serialised again.
                bVersion = aData[2];
                bInformationCode = aData[3];
            }
            public DisInf_State(byte bVersion, byte bInformationCode)
            {
                this.bVersion = bVersion;
                this.bInformationCode = bInformationCode;
            }

            public override EDisplayInformation SubCommand => EDisplayInformation.State;

            internal override byte[] RawSubPackages
            {
                get
                {
                    return new byte[] {
                            (byte)SubCommand,
                            bVersion,
                            bInformationCode,
                            0,
                            0
                        };
                }
            }

            public byte Version => bVersion;
            public byte InformationCode => bInformationCode;
        }

        public class DisInf_Menu : DisplayInfoCommands
        {
            private byte bMenuLayer0;
            private byte bMenuLayer1;
            private byte bMenuLayer2;

            public DisInf_Menu()
            { }
            public DisInf_Menu(byte[] aData)
            {
                // Menu layers 0–2 map in order to frame bytes 2–4 and go back out at sub-package
                // indices 1–3.
                bMenuLayer0 = aData[2];
                bMenuLayer1 = aData[3];
                bMenuLayer2 = aData[4];
            }
            public DisInf_Menu(byte bMenuLayer0, byte bMenuLayer1, byte bMenuLayer2)
            {
                this.bMenuLayer0 = bMenuLayer0;
                this.bMenuLayer1 = bMenuLayer1;
                this.bMenuLayer2 = bMenuLayer2;
            }

            public override EDisplayInformation SubCommand => EDisplayInformation.Menu;

            internal override byte[] RawSubPackages
            {
                get
                {
                    return new byte[] {
                            (byte)SubCommand,
                            bMenuLayer0,
                            bMenuLayer1,
                            bMenuLayer2,
                            0
                        };
                }
            }

            public byte MenuLayer0 => bMenuLayer0;
            public byte MenuLayer1 => bMenuLayer1;
            public byte MenuLayer2 => bMenuLayer2;
        }
    }
}
