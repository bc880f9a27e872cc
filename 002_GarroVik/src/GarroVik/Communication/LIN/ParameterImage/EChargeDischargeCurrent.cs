/*
 * Indexed table of charge/discharge currents: each value is an index from 0x00 to 0x3B, and the
 * name encodes the current in mA with an underscore as the decimal point. For example,
 * Current_9_90mA is 9.90 mA at index 0. By the summary's formulas this gives an LIF setting of
 * 9.90 + 8 = 17.90 and a DM switch-off limit of 9.90 - 0.2 = 9.70.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

/// <summary>
/// {0} - index
/// {1} - charge / discharge current [mA,A,uA]
/// {2} - LIF setting (charge current +8) [mA,A,uA]
/// {3} - DM switch off limit (charge current - 0.2) [mA,A,uA]
/// </summary>
public enum EChargeDischargeCurrent
{
    Current_9_90mA = 0x0000,
    Current_15_55mA = 0x0001,
    Current_19_80mA = 0x0002,
    Current_21_15mA = 0x0003,
    Current_26_95mA = 0x0004,
    Current_31_10mA = 0x0005,
    Current_32_45mA = 0x0006,
    Current_38_10mA = 0x0007,
    Current_42_30mA = 0x0008,
    Current_43_40mA = 0x0009,
    Current_49_00mA = 0x000A,
    Current_53_90mA = 0x000B,
    Current_54_25mA = 0x000C,
    Current_59_70mA = 0x000D,
    /// <summary>
    /// Current_64_85mA and Current_64_90mA are only 0.05 mA apart but keep separate indices, 0x0E
    /// and 0x0F.
    /// </summary>
    Current_64_85mA = 0x000E,
    Current_64_90mA = 0x000F,
    Current_70_15mA = 0x0010,
    Current_75_20mA = 0x0011,
    Current_76_20mA = 0x0012,
    Current_80_40mA = 0x0013,
    Current_85_05mA = 0x0014,
    Current_86_80mA = 0x0015,
    Current_90_15mA = 0x0016,
    Current_94_90mA = 0x0017,
    Current_98_00mA = 0x0018,
    Current_99_80mA = 0x0019,
    Current_104_45mA = 0x001A,
    Current_108_50mA = 0x001B,
    Current_109_20mA = 0x001C,
    Current_113_70mA = 0x001D,
    Current_118_35mA = 0x001E,
    Current_119_40mA = 0x001F,
    Current_122_65mA = 0x0020,
    Current_127_15mA = 0x0021,
    Current_129_70mA = 0x0022,
    Current_131_40mA = 0x0023,
    Current_135_75mA = 0x0024,
    Current_139_80mA = 0x0025,
    Current_140_30mA = 0x0026,
    Current_144_00mA = 0x0027,
    Current_147_95mA = 0x0028,
    Current_150_40mA = 0x0029,
    Current_152_00mA = 0x002A,
    /// <summary>
    /// From this entry on, the spacing widens to roughly 8 to 10 mA per step, for example 152.00 to
    /// 160.80 to 170.10.
    /// </summary>
    Current_160_80mA = 0x002B,
    Current_170_10mA = 0x002C,
    Current_180_30mA = 0x002D,
    Current_189_80mA = 0x002E,
    Current_199_60mA = 0x002F,
    Current_208_90mA = 0x0030,
    Current_218_40mA = 0x0031,
    Current_227_40mA = 0x0032,
    Current_236_70mA = 0x0033,
    Current_245_30mA = 0x0034,
    Current_254_30mA = 0x0035,
    Current_262_80mA = 0x0036,
    Current_271_50mA = 0x0037,
    Current_279_60mA = 0x0038,
    Current_288_00mA = 0x0039,
    Current_295_90mA = 0x003A,
    /// <summary>
    /// 0x3B (59) is the highest index, so the table holds 60 entries in rising current order.
    /// </summary>
    Current_304_00mA = 0x003B,
}
