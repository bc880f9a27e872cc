/*
 * Drives a touch handset over a serial link through the shared DORTERIO control-unit base,
 * supplying its identifier, device enum, device class and Cypress bootloader class. Serial
 * initialization first sends a wake-up burst. IsAlive and the version queries then go through the
 * base with the HSTOUCH2 control type ID. Two static helpers check a raw parameter image read from
 * the device. GetParameterImageSizeUsed walks the block layout to find how many bytes are in use
 * and whether a checksummed 8-byte tail follows, and CheckParameterStructure uses that size to
 * verify the XOR checksums of the main part and of the tail.
 */
using GarroVik.Communication.Base.Accessory;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.ComponentModel;

namespace GarroVik.Communication.UART.Accessory;

[EditorBrowsable(EditorBrowsableState.Always)]
public class HSTOUCH2 : UnknownDORTERIOControlUnit
{
    /// <summary>
    /// These three constants are the identity that both constructors pass to the base.
    /// </summary>
    internal const string C_CONTROLBOX_IDENTIFIER = "HSTOUCH";

    internal const EDevice C_CONTROLBOX_ENUM = EDevice.HSTOUCH_UI;

    internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.DORTERIOHandsetDevices;

    /// <summary>
    /// Sets the bus to UART. Use the other constructor to choose a different bus type. Both
    /// constructors mark the unit as non-CAN.
    /// </summary>
    public HSTOUCH2(IPortWrapper oSerialInterfaceInstance)
        : base(oSerialInterfaceInstance, C_DEVICECLASS_TYPE, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
    {
        EBUSType busType = EBUSType.UART;
        IsCANDevice = false;
        BusType = busType;
    }

    public HSTOUCH2(IPortWrapper oSerialInterfaceInstance, EBUSType oBusType)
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
            return EBootloaderClasses.LD_CYPRESS;
        }
    }

    /// <summary>
    /// Runs the wake-up burst and returns NoError, whatever the transfer reported.
    /// </summary>
    protected override SCommunicationError InitSerialInterfaceInternal()
    {
        WakeUp();
        return new SCommunicationError(ECommunicationError.NoError);
    }

    internal override bool SupportIdentifyCommand => false;

    private void WakeUp()
    {
        // Sends five bytes of value 254 and discards the reply buffer. The transfer's error result
        // is not read.
        TransferData(new byte[5] { 254, 254, 254, 254, 254 }, 5, out byte[] _, 0, true);
    }

    public override bool IsAlive()
    {
        return IsAlive(EControlTypeID.HSTOUCH2, false);
    }

    public override SCommunicationError GetVersion(out StructVersionInfo SVersionInfo)
    {
        return GetVersion(EControlTypeID.HSTOUCH2, out SVersionInfo, false, false);
    }

    internal string GetVersionSimpleOld2Digits()
    {
        return null;
    }

    internal string GetVersionSimple()
    {
        return GetVersionSimple(EControlTypeID.HSTOUCH2);
    }

    /// <summary>
    /// Blocks the calling thread for DISCONNECT_DELAY after the base call, then returns the base
    /// result unchanged, even if it is an error.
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
        // Waits 100 ms after the connect command before returning the transfer result.
        System.Threading.Thread.Sleep(100);
        return result;
    }

    private SCommunicationError SendPCDisconnect()
    {
        byte[] data = CMD_SET_DISCONNECT_PC;
        return TransferData(data, CMD_SET_DISCONNECT_PC_LENGTH, out byte[] _, 0, false);
    }

    /// <summary>
    /// Passes straight to the base read without changing the request or the result.
    /// </summary>
    public override SCommunicationError Read(out byte[] aReadData, long lAddress, int iBytesToRead)
    {
        return base.Read(out aReadData, lAddress, iBytesToRead);
    }

    /// <summary>
    /// Returns true only when the first byte is C_MAGICNUMBER, the used size is between 1 and 252
    /// and fits in the array, and both checksums match. An empty array returns false and a null one
    /// throws. The -1 and -2 error sizes fail the greater-than-zero test.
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
                // XOR covers the main part except its last byte. bStoredChecksum ends up holding that last byte
                // (index size minus immunity minus 1), which is the stored checksum.
                for (int i = 0; i < parameterImageSizeUsed - iSizeImmunityParameter - 1; i++)
                {
                    bChecksum ^= aReadData[i];
                    bStoredChecksum = aReadData[i + 1];
                }
                byte bTailChecksum = 0;
                byte bStoredTailChecksum = 0;
                // With no tail, both tail values stay 0, so only the main checksum decides the
                // result.
                if (iSizeImmunityParameter > 0)
                {
                    // XORs the first seven tail bytes and compares the result with the last byte
                    // of the image, which is the same test GetParameterImageSizeUsed used to
                    // accept the tail.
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
    /// Expected layout: byte 0 is the magic number and byte 1 the block count. Each block has two
    /// header bytes, the second holding its entry count, followed by four bytes per entry. Five
    /// bytes and a checksum byte come after the blocks, then an optional 8-byte tail. Returns -1
    /// for fewer than four bytes, a wrong first byte, or an index past the end, and -2 when the
    /// size exceeds C_OVERALL_PARAMETER_IMAGE_SIZE.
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
                // Example: block count 1 with entry count 2 at index 3 gives 2 + (2 + 8) = 12,
                // then 12 + 5 + 1 = 18. With block count 0 the size is 8.
                for (int i = 1; i <= iBlockCount; i++)
                {
                    int iBlockEntries = aReadData[iSizeUsed + 1];
                    iSizeUsed += 2 + 4 * iBlockEntries;
                }
                iSizeUsed += 5;
                iSizeUsed++;
                int iSizeImmunityTail = 8;
                // The tail counts only if all eight bytes fit and it passes the XOR check.
                // Continuing the example, a 26-byte array whose bytes 18 to 24 XOR to byte 25
                // gives 26. If the tail does not fit, iSizeImmunityParameter keeps whatever value
                // the caller passed in.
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
        // Runs after the catch, but -1 is never above the limit, so only a computed size can
        // become -2.
        if (iSizeUsed > C_OVERALL_PARAMETER_IMAGE_SIZE)
        {
            return -2;
        }
        return iSizeUsed;
    }
}
