/*
 * Evenly stepped current choices: index n, from 0x00 to 0x1D, stands for 20 + 10·n mA. The 30
 * entries cover 20 mA to 310 mA, for example 0x0A is 120 mA.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

public enum EChargeDischargeCurrentFullRange
{
    Current_20mA = 0x0000,
    Current_30mA = 0x0001,
    Current_40mA = 0x0002,
    Current_50mA = 0x0003,
    Current_60mA = 0x0004,
    Current_70mA = 0x0005,
    Current_80mA = 0x0006,
    Current_90mA = 0x0007,
    Current_100mA = 0x0008,
    Current_110mA = 0x0009,
    Current_120mA = 0x000A,
    Current_130mA = 0x000B,
    Current_140mA = 0x000C,
    Current_150mA = 0x000D,
    Current_160mA = 0x000E,
    Current_170mA = 0x000F,
    Current_180mA = 0x0010,
    Current_190mA = 0x0011,
    Current_200mA = 0x0012,
    Current_210mA = 0x0013,
    Current_220mA = 0x0014,
    Current_230mA = 0x0015,
    Current_240mA = 0x0016,
    Current_250mA = 0x0017,
    Current_260mA = 0x0018,
    Current_270mA = 0x0019,
    Current_280mA = 0x001A,
    Current_290mA = 0x001B,
    Current_300mA = 0x001C,
    Current_310mA = 0x001D,
}
