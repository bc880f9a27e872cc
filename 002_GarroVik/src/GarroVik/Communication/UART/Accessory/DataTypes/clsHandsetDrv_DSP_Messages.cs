/*
 * Decodes bit flags from handset display messages into named booleans. SMenuItems reads ten flags
 * from the first two bytes of a byte array. The 32-bit message and blink structs overlay one uint
 * with several per-handset views at offset 0, so a value written to the outer Data field is read
 * back through whichever view the caller picks. Each flag property masks one bit and passes the
 * result to Convert.ToBoolean, which gives true for any nonzero value. Nothing in these structs
 * records which view fits a value, and the same bit has a different name in each view.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace GarroVik.Communication.UART.Accessory.DataTypes;

/// <summary>
/// Exposes bits 0 to 7 of byte 0 as S0 to S7 and bits 0 and 1 of byte 1 as S8 and S9. A
/// default-constructed instance has a null array, so its properties throw NullReferenceException.
/// </summary>
[EditorBrowsable(EditorBrowsableState.Always)]
public struct SMenuItems
{
    /// <summary>
    /// An array of two or more bytes is kept by reference, so later changes the caller makes to it
    /// show up in the properties.
    /// </summary>
    private byte[] aDataArray;

    /// <summary>
    /// Example: aDataArray[0] = 0x05 makes S0 and S2 true and S1 and S3 to S7 false.
    /// </summary>
    public bool S0 => Convert.ToBoolean(aDataArray[0] & 1);

    public bool S1 => Convert.ToBoolean(aDataArray[0] & 2);

    public bool S2 => Convert.ToBoolean(aDataArray[0] & 4);

    public bool S3 => Convert.ToBoolean(aDataArray[0] & 8);

    public bool S4 => Convert.ToBoolean(aDataArray[0] & 0x10);

    public bool S5 => Convert.ToBoolean(aDataArray[0] & 0x20);

    public bool S6 => Convert.ToBoolean(aDataArray[0] & 0x40);

    public bool S7 => Convert.ToBoolean(aDataArray[0] & 0x80);

    /// <summary>
    /// S8 and S9 read the second byte, which the constructor guarantees is present.
    /// </summary>
    public bool S8 => Convert.ToBoolean(aDataArray[1] & 1);

    public bool S9 => Convert.ToBoolean(aDataArray[1] & 2);

    public SMenuItems(byte[] aDataArrays)
    {
        aDataArray = aDataArrays;
        // A shorter array is replaced by a zero-padded copy of length two, so S8 and S9 read
        // false. For example, {0x05} becomes {0x05, 0x00}. In that case the caller's array is no
        // longer linked. A null argument throws at the Length check.
        if (aDataArray.Length < 2)
        {
            Array.Resize(ref aDataArray, 2);
        }
    }

    public override string ToString()
    {
        // Breaks the text into two lines after S4.
        return $"S0:{S0},S1:{S1},S2:{S2},S3:{S3},S4:{S4}\r\nS5:{S5},S6:{S6},S7:{S7},S8:{S8},S9:{S9}";
    }
}
/// <summary>
/// Four-byte union. Data and the three read-only views share offset 0, so setting Data loads a
/// value, and each view reads the same 32 bits under its own flag names.
/// </summary>
[StructLayout(LayoutKind.Explicit, Size = 4, Pack = 1)]
[EditorBrowsable(EditorBrowsableState.Always)]
public struct SHandsetDrv_DSP_Msgs
{
    [FieldOffset(0)]
    public uint Data;

    [FieldOffset(0)]
    public readonly SHandsetDrv_DSP_MsgsHSU HSU;

    [FieldOffset(0)]
    public readonly SHandsetDrv_DSP_Msgs_HSCLAZ HSCLAZ;

    [FieldOffset(0)]
    public readonly SHandsetDrv_DSP_Msgs_HSCW HSCW;

    public override string ToString()
    {
        // GetBytes follows the machine's byte order, so on a little-endian host the least
        // significant byte of Data is printed first.
        byte[] bytes = BitConverter.GetBytes(Data);
        string strBits = "";
        for (int i = 0; i < 4; i++)
        {
            for (int iBit = 7; iBit >= 0; iBit--)
            {
                // Prints each byte most significant bit first, with Math.Pow giving masks from 128
                // down to 1. Example: Data = 0x00000102 on little-endian prints 00000010 00000001
                // 00000000 00000000.
                strBits += ((bytes[i] & (byte)Math.Pow(2.0, iBit)) == 0) ? "0" : "1";
            }
            // A space goes only between the four groups, so the result is always 35 characters
            // long.
            if (i < 3)
            {
                strBits += " ";
            }
        }
        return strBits;
    }
}
/// <summary>
/// Its properties read bits 0 to 8 of the word and ignore higher bits. Bit 0 here is the same bit
/// that HSCLAZ reads as MassGreen and HSCW reads as SafeZone.
/// </summary>
[StructLayout(LayoutKind.Explicit, Size = 4, Pack = 1)]
[EditorBrowsable(EditorBrowsableState.Always)]
public struct SHandsetDrv_DSP_MsgsHSU
{
    [FieldOffset(0)]
    private uint Data;

    public bool ContainerStop => Convert.ToBoolean(Data & 1u);

    public bool Reset => Convert.ToBoolean(Data & 2u);

    public bool FlexMemory => Convert.ToBoolean(Data & 4u);

    public bool AutoMove => Convert.ToBoolean(Data & 8u);

    public bool Info => Convert.ToBoolean(Data & 0x10u);

    public bool PinCode => Convert.ToBoolean(Data & 0x20u);

    public bool Unused1 => Convert.ToBoolean(Data & 0x40u);

    public bool Unused2 => Convert.ToBoolean(Data & 0x80u);

    public bool DecimalPoint => Convert.ToBoolean(Data & 0x100u);

    /// <summary>
    /// Unused1 and Unused2 are left out of the text.
    /// </summary>
    public override string ToString()
    {
        return $"ContStp:{ContainerStop},Rst:{Reset},FlexMem:{FlexMemory},AutMov:{AutoMove},Info:{Info},Pin:{PinCode},DecPt:{DecimalPoint}";
    }
}
/// <summary>
/// Six flags in bits 0 to 5, in green/red pairs for mass, back heating and seat heating.
/// </summary>
[StructLayout(LayoutKind.Explicit, Size = 4, Pack = 1)]
[EditorBrowsable(EditorBrowsableState.Always)]
public struct SHandsetDrv_DSP_Msgs_HSCLAZ
{
    [FieldOffset(0)]
    private uint Data;

    public bool MassGreen => Convert.ToBoolean(Data & 1u);

    public bool MassRed => Convert.ToBoolean(Data & 2u);

    public bool HeatBackGreen => Convert.ToBoolean(Data & 4u);

    public bool HeatBackRed => Convert.ToBoolean(Data & 8u);

    public bool HeatSeatGreen => Convert.ToBoolean(Data & 0x10u);

    public bool HeatSeatRed => Convert.ToBoolean(Data & 0x20u);

    public override string ToString()
    {
        return $"MassGrn:{MassGreen},MassRed:{MassRed},HeatBackGrn:{HeatBackGreen},HeatBackRed:{HeatBackRed},HeatSeatGrn:{HeatSeatGreen},HeatSeatRed:{HeatSeatRed}";
    }
}
/// <summary>
/// The widest view, covering bits 0 to 25. Bits 13 to 15 and bit 23 are named Unused1 to Unused4,
/// and ToString leaves them out.
/// </summary>
[StructLayout(LayoutKind.Explicit, Size = 4, Pack = 1)]
[EditorBrowsable(EditorBrowsableState.Always)]
public struct SHandsetDrv_DSP_Msgs_HSCW
{
    [FieldOffset(0)]
    private uint Data;

    public bool SafeZone => Convert.ToBoolean(Data & 1u);

    public bool Preset => Convert.ToBoolean(Data & 2u);

    public bool Preset1 => Convert.ToBoolean(Data & 4u);

    public bool Preset2 => Convert.ToBoolean(Data & 8u);

    public bool Preset3 => Convert.ToBoolean(Data & 0x10u);

    public bool Preset4 => Convert.ToBoolean(Data & 0x20u);

    public bool Preset5 => Convert.ToBoolean(Data & 0x40u);

    public bool Preset6 => Convert.ToBoolean(Data & 0x80u);

    public bool DecimalPoint => Convert.ToBoolean(Data & 0x100u);

    public bool Inch => Convert.ToBoolean(Data & 0x200u);

    public bool Centimeter => Convert.ToBoolean(Data & 0x400u);

    public bool Max => Convert.ToBoolean(Data & 0x800u);

    public bool Min => Convert.ToBoolean(Data & 0x1000u);

    public bool Unused1 => Convert.ToBoolean(Data & 0x2000u);

    public bool Unused2 => Convert.ToBoolean(Data & 0x4000u);

    public bool Unused3 => Convert.ToBoolean(Data & 0x8000u);

    public bool Reset => Convert.ToBoolean(Data & 0x10000u);

    public bool Arrow => Convert.ToBoolean(Data & 0x20000u);

    public bool Service => Convert.ToBoolean(Data & 0x40000u);

    public bool ContainerStop => Convert.ToBoolean(Data & 0x80000u);

    public bool FlexMemory => Convert.ToBoolean(Data & 0x100000u);

    public bool Ergotrainer => Convert.ToBoolean(Data & 0x200000u);

    public bool Info => Convert.ToBoolean(Data & 0x400000u);

    public bool Unused4 => Convert.ToBoolean(Data & 0x800000u);

    /// <summary>
    /// Lock and PinCode are bits 24 and 25, the two lowest bits of the top byte.
    /// </summary>
    public bool Lock => Convert.ToBoolean(Data & 0x1000000);

    public bool PinCode => Convert.ToBoolean(Data & 0x2000000);

    public override string ToString()
    {
        // Prints three lines: presets, units and markers, then function flags.
        return $"SafeZ:{SafeZone},PSet:{Preset},PSet1:{Preset1},PSet2:{Preset2},PSet3:{Preset3},PSet4:{Preset4},PSet5:{Preset5},PSet6:{Preset6}\r\nDecPt:{DecimalPoint},Inch:{Inch},CM:{Centimeter},Max:{Max},Min:{Min},Rst:{Reset},Arrow:{Arrow},Service:{Service}\r\nContStp:{ContainerStop},FlexMem:{FlexMemory},ErgoTr:{Ergotrainer},Info:{Info},Lock:{Lock},Pin:{PinCode}";
    }
}
/// <summary>
/// Same overlay as SHandsetDrv_DSP_Msgs but for blink state. It adds CMD at bit 31, which none of
/// the message views read. There is no ToString override, so printing the outer struct gives its
/// type name.
/// </summary>
[StructLayout(LayoutKind.Explicit, Size = 4, Pack = 1)]
[EditorBrowsable(EditorBrowsableState.Always)]
public struct SHandsetDrv_DSP_Blink
{
    [FieldOffset(0)]
    public uint Data;

    [FieldOffset(0)]
    public readonly SHandsetDrv_DSP_Blink_HSU HSU;

    [FieldOffset(0)]
    public readonly SHandsetDrv_DSP_Blink_HSCLAZ HSCLAZ;

    [FieldOffset(0)]
    public readonly SHandsetDrv_DSP_Blink_HSCW HSCW;

    /// <summary>
    /// Example: Data = 0x80000001 gives CMD true and, through HSU, ContainerStop true.
    /// </summary>
    public bool CMD => Convert.ToBoolean(Data & 0x80000000u);
}
/// <summary>
/// Uses the same bit positions as the message HSU view, plus CMD at bit 31, which its ToString
/// includes.
/// </summary>
[StructLayout(LayoutKind.Explicit, Size = 4, Pack = 1)]
[EditorBrowsable(EditorBrowsableState.Always)]
public struct SHandsetDrv_DSP_Blink_HSU
{
    [FieldOffset(0)]
    private uint Data;

    public bool ContainerStop => Convert.ToBoolean(Data & 1u);

    public bool Reset => Convert.ToBoolean(Data & 2u);

    public bool FlexMemory => Convert.ToBoolean(Data & 4u);

    public bool AutoMove => Convert.ToBoolean(Data & 8u);

    public bool Info => Convert.ToBoolean(Data & 0x10u);

    public bool PinCode => Convert.ToBoolean(Data & 0x20u);

    public bool Unused1 => Convert.ToBoolean(Data & 0x40u);

    public bool Unused2 => Convert.ToBoolean(Data & 0x80u);

    public bool DecimalPoint => Convert.ToBoolean(Data & 0x100u);

    public bool CMD => Convert.ToBoolean(Data & 0x80000000u);

    public override string ToString()
    {
        return $"ContStp:{ContainerStop},Rst:{Reset},FlexMem:{FlexMemory},AutMov:{AutoMove},Info:{Info},Pin:{PinCode},DecPt:{DecimalPoint},CMD:{CMD}";
    }
}
/// <summary>
/// Uses the same bits 0 to 5 as the message HSCLAZ view, plus CMD at bit 31. Its ToString uses
/// shorter labels than the message view.
/// </summary>
[StructLayout(LayoutKind.Explicit, Size = 4, Pack = 1)]
[EditorBrowsable(EditorBrowsableState.Always)]
public struct SHandsetDrv_DSP_Blink_HSCLAZ
{
    [FieldOffset(0)]
    private uint Data;

    public bool MassGreen => Convert.ToBoolean(Data & 1u);

    public bool MassRed => Convert.ToBoolean(Data & 2u);

    public bool HeatBackGreen => Convert.ToBoolean(Data & 4u);

    public bool HeatBackRed => Convert.ToBoolean(Data & 8u);

    public bool HeatSeatGreen => Convert.ToBoolean(Data & 0x10u);

    public bool HeatSeatRed => Convert.ToBoolean(Data & 0x20u);

    public bool CMD => Convert.ToBoolean(Data & 0x80000000u);

    public override string ToString()
    {
        return $"MasGrn:{MassGreen},MasRed:{MassRed},HtBackGrn:{HeatBackGreen},HtBackRed:{HeatBackRed},HtSeatGrn:{HeatSeatGreen},HtSeatRed:{HeatSeatRed},CMD:{CMD}";
    }
}
