/*
 * Runs the shared DORTERIO control-unit protocol for this handset and answers IsAlive and the
 * version queries with the HSTOUCHGD control type ID. InitSerialInterfaceInternal returns NoError
 * at once without touching the port. Read forwards to the base and, on success, rebuilds the
 * result around the base's byte count. The two static helpers size and verify a raw parameter
 * image. GetParameterImageSizeUsed counts the used bytes from the block headers and detects an
 * 8-byte tail, and CheckParameterStructure checks both XOR checksums against that count.
 */
using GarroVik.Communication.Base.Accessory;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.ComponentModel;

namespace GarroVik.Communication.UART.Accessory;

/// <summary>
/// Touch FX handset on a GD32 controller. It uses the MISADEX UART bootloader and needs no wake-up
/// frame.
/// </summary>
[EditorBrowsable(EditorBrowsableState.Always)]
public class HSTouchGD32_UART : UnknownDORTERIOControlUnit
{
    internal const string C_CONTROLBOX_IDENTIFIER = "Touch FX";

    internal const EDevice C_CONTROLBOX_ENUM = EDevice.TOUCH_FX_GD32_UART;

    internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.DORTERIOHandsetDevices;

    /// <summary>
    /// Defaults to UART. Both constructors pass the same identity constants to the base and clear
    /// IsCANDevice.
    /// </summary>
    public HSTouchGD32_UART(IPortWrapper oSerialInterfaceInstance)
        : base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
    {
        EBUSType busType = EBUSType.UART;
        IsCANDevice = false;
        BusType = busType;
    }

    public HSTouchGD32_UART(IPortWrapper oSerialInterfaceInstance, EBUSType oBusType)
        : base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
    {
        IsCANDevice = false;
        BusType = oBusType;
    }

    public override EBootloaderClasses SupportedBootloader
    {
        get
        {
            return SupportedBootloaderStatic;
        }
    }

    public static EBootloaderClasses SupportedBootloaderStatic
    {
        get
        {
            return EBootloaderClasses.MISADEX_UART;
        }
    }

    protected override SCommunicationError InitSerialInterfaceInternal()
    {
        return new SCommunicationError(ECommunicationError.NoError);
    }

    internal override bool SupportIdentifyCommand => false;

    public override bool IsAlive()
    {
        return IsAlive(EControlTypeID.HSTOUCHGD, false);
    }

    public override SCommunicationError GetVersion(out StructVersionInfo SVersionInfo)
    {
        return GetVersion(EControlTypeID.HSTOUCHGD, out SVersionInfo, false, false);
    }

    internal string GetVersionSimpleOld2Digits()
    {
        return null;
    }

    internal string GetVersionSimple()
    {
        return GetVersionSimple(EControlTypeID.HSTOUCHGD);
    }

    /// <summary>
    /// Returns the base outcome unchanged, but only after sleeping DISCONNECT_DELAY on the calling
    /// thread, whether or not the switch succeeded.
    /// </summary>
    public override SCommunicationError EnterBootloader()
    {
        SCommunicationError result = base.EnterBootloader();
        System.Threading.Thread.Sleep(DISCONNECT_DELAY);
        return result;
    }

    private SCommunicationError SendPCConnected()
    {
        byte[] data = CMD_SET_CONNECT_PC;
        SCommunicationError result = TransferData(data, CMD_SET_CONNECT_PC_LENGTH, out byte[] _, 0, false);
        // The 100 ms pause runs before the caller gets the connect result.
        System.Threading.Thread.Sleep(100);
        return result;
    }

    private SCommunicationError SendPCDisconnect()
    {
        byte[] data = CMD_SET_DISCONNECT_PC;
        return TransferData(data, CMD_SET_DISCONNECT_PC_LENGTH, out byte[] _, 0, false);
    }

    public override SCommunicationError Read(out byte[] aReadData, long lAddress, int iBytesToRead)
    {
        SCommunicationError result = new SCommunicationError(ECommunicationError.NoError);
        result = base.Read(out aReadData, lAddress, iBytesToRead);
        // A failed base read is returned as it is, so its error code reaches the caller.
        if (result.IsError)
        {
            return result;
        }
        // On success the reply is a fresh NoError result that carries the count of bytes the base
        // reported.
        int affectedDataBytesOrElements = result.AffectedDataBytesOrElements;
        return new SCommunicationError(ECommunicationError.NoError, affectedDataBytesOrElements);
    }

    /// <summary>
    /// Returns false for an empty array, a wrong first byte, a used size outside 1 to 252 or larger
    /// than the array, or a checksum mismatch. A null array throws before any of these checks.
    /// </summary>
    public static bool CheckParameterStructure(byte[] aReadData)
    {
        byte bChecksum = 0;
        if (aReadData.Length != 0 && aReadData[0] == C_MAGICNUMBER)
        {
            int iSizeImmunityParameter = 0;
            int parameterImageSizeUsed = GetParameterImageSizeUsed(aReadData, ref iSizeImmunityParameter);
            if (aReadData.Length >= parameterImageSizeUsed && parameterImageSizeUsed > 0 && parameterImageSizeUsed < 253)
            {
                byte bStoredChecksum = 0;
                // XOR covers the main part except its last byte. bStoredChecksum finishes as that last byte,
                // which is the stored checksum.
                for (int i = 0; i < parameterImageSizeUsed - iSizeImmunityParameter - 1; i++)
                {
                    bChecksum ^= aReadData[i];
                    bStoredChecksum = aReadData[i + 1];
                }
                byte bTailChecksum = 0;
                byte bStoredTailChecksum = 0;
                // The tail is checked only when GetParameterImageSizeUsed accepted one. Otherwise
                // both tail values are 0 and compare equal.
                if (iSizeImmunityParameter > 0)
                {
                    // XORs the seven tail bytes that come before the tail's own checksum, which
                    // sits at index size minus 1.
                    for (int j = 0; j < iSizeImmunityParameter - 1; j++)
                    {
                        bTailChecksum ^= aReadData[parameterImageSizeUsed - iSizeImmunityParameter + j];
                    }
                    bStoredTailChecksum = aReadData[parameterImageSizeUsed - 1];
                }
                if (bChecksum != bStoredChecksum || bTailChecksum != bStoredTailChecksum)
                {
                    return false;
                }
                return true;
            }
            return false;
        }
        return false;
    }

    public static int GetParameterImageSizeUsed(byte[] aReadData)
    {
        int iSizeImmunityParameter = 0;
        return GetParameterImageSizeUsed(aReadData, ref iSizeImmunityParameter);
    }

    /// <summary>
    /// Walks the magic byte, the block count, each block's two header bytes and four bytes per
    /// entry, then five fixed bytes plus a checksum byte, then an optional 8-byte tail. Any
    /// out-of-range index is caught and gives -1, and a wrong magic byte or fewer than four bytes
    /// also gives -1.
    /// </summary>
    public static int GetParameterImageSizeUsed(byte[] aReadData, ref int iSizeImmunityParameter)
    {
        int iSizeUsed = -1;
        try
        {
            if (aReadData.Length >= 4 && aReadData[0] == C_MAGICNUMBER)
            {
                int iBlockCount = aReadData[1];
                iSizeUsed = 1;
                iSizeUsed++;
                // The entry count of each block sits at the second of its two header bytes.
                // Example: 2 blocks with 1 and 0 entries read index 3, giving 2 + 6 = 8, then read
                // index 9, giving 8 + 2 = 10, and the fixed part brings the total to 16.
                for (int i = 1; i <= iBlockCount; i++)
                {
                    int iBlockEntries = aReadData[iSizeUsed + 1];
                    iSizeUsed += 2 + 4 * iBlockEntries;
                }
                iSizeUsed += 5;
                iSizeUsed++;
                int iSizeImmunityTail = 8;
                // The tail is added only when eight bytes remain and the XOR of the first seven
                // equals the eighth. Otherwise iSizeImmunityParameter is set to 0, or left
                // unchanged if the array is too short.
                if (aReadData.Length >= iSizeUsed + iSizeImmunityTail)
                {
                    byte bTailChecksum = 0;
                    for (int j = 0; j < iSizeImmunityTail - 1; j++)
                    {
                        bTailChecksum ^= aReadData[iSizeUsed + j];
                    }
                    if (bTailChecksum == aReadData[iSizeUsed + iSizeImmunityTail - 1])
                    {
                        iSizeUsed += iSizeImmunityTail;
                        iSizeImmunityParameter = iSizeImmunityTail;
                    }
                    else
                    {
                        iSizeImmunityParameter = 0;
                    }
                }
            }
        }
        catch (Exception)
        {
            iSizeUsed = -1;
        }
        // A size above C_OVERALL_PARAMETER_IMAGE_SIZE becomes -2, which callers can tell apart
        // from the -1 parse failure.
        if (iSizeUsed > C_OVERALL_PARAMETER_IMAGE_SIZE)
        {
            return -2;
        }
        return iSizeUsed;
    }
}
