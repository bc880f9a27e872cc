using System;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes.Fault
{
    /// <summary>
    /// The parsed version of the byte array that contains the fault data returned by the DGNNVM_FAULTENTRY command for the FAULTMEMORY STORAGE (readonly!).
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct StructFaultEntry
    {
        public StructFaultEntry(StructFaultEntry other)
        {
            // The struct is copied in one assignment, but the copy shares the same Data array.
            this = other;
        }

        /// <summary>
        /// The device class (DIAG, XCP-CAN or XCP-LIN).
        /// </summary>
        public EDeviceClasses DeviceClass { get; internal set; }

        /// <summary>
        /// Contains the current fault entry number in the device fesponse packet.
        /// </summary>
        public int CurrentFaultEntryNumber { get; internal set; }

        /// <summary>
        /// Contains the fault number (00-FF = 0 - 255), 0xFF if no fault is stored.
        /// </summary>
        public int FaultNumber
        {
            get
            {
                // Null or empty data, and any unrecognised layout, give 0.
                if ((this.Data != null) && (this.Data.Length > 0))
                {
                    switch (this.DeviceClass) 
                    {
                        case EDeviceClasses.XCPOnCANDevices:
                            return this.Data[0];
                        case EDeviceClasses.XCPOnLINDevices:
                            // LIN entries keep the fault number at byte 4. Shorter data gives 0.
                            if (this.Data.Length > 4)
                            {
                                return this.Data[4];
                            }
                            else
                            {
                                return 0;
                            }
                        default: //DIAG
                            // A major version of 0 is recognised only for entries of 14 or 17
                            // bytes, which hold a one-byte number.
                            if (this.DiagVersion.Major == 0)
                            {
                                // DiagVersion is a class, so a null value for DIAG devices throws
                                // here.
                                if ((this.Data.Length == 14) || (this.Data.Length == 17))
                                {
                                    return this.Data[0];
                                }
                            }
                            if (this.DiagVersion.Major > 0)
                            {
                                if (this.Data.Length >= 2)
                                {
                                    // From major version 1, the fault number is a 16-bit
                                    // little-endian value in bytes 0 and 1. For example, 0x34,
                                    // 0x12 gives 0x1234.
                                    return (this.Data[1] << 8) + this.Data[0];
                                }
                            }
                            break;
                    }
                }
                return 0;
            }
        }

        /// <summary>
        /// DiagVersion of the device.
        /// </summary>
        public Version DiagVersion { get; internal set; }

        /// <summary>
        /// The device fault data as byte array.
        /// </summary>
        public byte[] Data { get; internal set; }
    };
}
