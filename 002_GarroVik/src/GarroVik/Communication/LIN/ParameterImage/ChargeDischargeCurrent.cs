/*
 * Two scales turn a small integer index into a charge or discharge current, named in milliamps.
 * One is a linear full-range scale of 30 steps; the other is a finer, uneven scale of 60 steps. In
 * both, the enum value is the index and the member name spells out the current.
 */
namespace GarroVik.Communication.LIN.ParameterImage
{
    public enum EChargeDischargeCurrentFullRange
    {
        /// <summary>
        /// Full-range current is 20 mA plus 10 mA per index step: index 8 gives 20 + 8 × 10 = 100
        /// mA, and the top index 29 gives 310 mA.
        /// </summary>
        Current_20mA = 0,
        Current_30mA = 1,
        Current_40mA = 2,
        Current_50mA = 3,
        Current_60mA = 4,
        Current_70mA = 5,
        Current_80mA = 6,
        Current_90mA = 7,
        Current_100mA = 8,
        Current_110mA = 9,
        Current_120mA = 10,
        Current_130mA = 11,
        Current_140mA = 12,
        Current_150mA = 13,
        Current_160mA = 14,
        Current_170mA = 15,
        Current_180mA = 16,
        Current_190mA = 17,
        Current_200mA = 18,
        Current_210mA = 19,
        Current_220mA = 20,
        Current_230mA = 21,
        Current_240mA = 22,
        Current_250mA = 23,
        Current_260mA = 24,
        Current_270mA = 25,
        Current_280mA = 26,
        Current_290mA = 27,
        Current_300mA = 28,
        Current_310mA = 29
    }

    /// <summary>
    /// Sixty indices, 0 to 59, whose currents rise strictly from 9.90 mA to 304.00 mA in uneven
    /// steps, ranging from 0.05 mA to about 10 mA.
    /// </summary>
    public enum EChargeDischargeCurrent
    {
        /// <summary>
        /// The underscore stands for the decimal point: Current_9_90mA means 9.90 mA.
        /// </summary>
        Current_9_90mA = 0,
        Current_15_55mA = 1,
        Current_19_80mA = 2,
        Current_21_15mA = 3,
        Current_26_95mA = 4,
        Current_31_10mA = 5,
        Current_32_45mA = 6,
        Current_38_10mA = 7,
        Current_42_30mA = 8,
        Current_43_40mA = 9,
        Current_49_00mA = 10,
        Current_53_90mA = 11,
        Current_54_25mA = 12,
        Current_59_70mA = 13,
        /// <summary>
        /// Indices 14 and 15 differ by only 0.05 mA, the smallest step in this table.
        /// </summary>
        Current_64_85mA = 14,
        Current_64_90mA = 15,
        Current_70_15mA = 16,
        Current_75_20mA = 17,
        Current_76_20mA = 18,
        Current_80_40mA = 19,
        Current_85_05mA = 20,
        Current_86_80mA = 21,
        Current_90_15mA = 22,
        Current_94_90mA = 23,
        Current_98_00mA = 24,
        Current_99_80mA = 25,
        Current_104_45mA = 26,
        Current_108_50mA = 27,
        Current_109_20mA = 28,
        Current_113_70mA = 29,
        Current_118_35mA = 30,
        Current_119_40mA = 31,
        Current_122_65mA = 32,
        Current_127_15mA = 33,
        Current_129_70mA = 34,
        Current_131_40mA = 35,
        Current_135_75mA = 36,
        Current_139_80mA = 37,
        Current_140_30mA = 38,
        Current_144_00mA = 39,
        Current_147_95mA = 40,
        Current_150_40mA = 41,
        Current_152_00mA = 42,
        Current_160_80mA = 43,
        Current_170_10mA = 44,
        Current_180_30mA = 45,
        Current_189_80mA = 46,
        Current_199_60mA = 47,
        Current_208_90mA = 48,
        Current_218_40mA = 49,
        Current_227_40mA = 50,
        Current_236_70mA = 51,
        Current_245_30mA = 52,
        Current_254_30mA = 53,
        Current_262_80mA = 54,
        Current_271_50mA = 55,
        Current_279_60mA = 56,
        Current_288_00mA = 57,
        Current_295_90mA = 58,
        Current_304_00mA = 59
    }
}
