/*
 * Lists the visible fault codes, with each member's value equal to the number in its name. Each
 * member is tagged with DynamicMotionFaultDescription, DMDinlineFaultDescription or both, and each
 * attribute holds two strings: a text and a name such as RED_BLINK_SLOW_CONT. Code that reads one
 * attribute type therefore finds only the members that declare it. IFaultDescriptor at the end
 * declares a pair of read-write description strings.
 */
using System.ComponentModel;

namespace GarroVik.Communication.LIN.DataTypes.Fault
{
[EditorBrowsable(EditorBrowsableState.Always)]
public enum EVisibleFaultsDynamicMotion  
{
    // error numbers follow the value of fastcode
    // we are not using re_pos_poles anymore

    [DynamicMotionFaultDescription("ERR 0",  "RED_BLINK_SLOW_CONT")]
    ERR_0 = 0,

    [DynamicMotionFaultDescription("ERR 1",  "RED_BLINK_SLOW_CONT")]
    ERR_1 = 1,

    [DynamicMotionFaultDescription("ERR 2",  "RED_BLINK_SLOW_CONT")]
    ERR_2 = 2,

    /// <summary>
    /// ERR_3 is the first member with both attribute types; every paired member except ERR_26
    /// repeats the same two strings in both.
    /// </summary>
    [DynamicMotionFaultDescription("ERR 3",  "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 3",      "RED_BLINK_SLOW_CONT")]
    ERR_3 = 3,

    /// <summary>
    /// Value 4 breaks the ERR n text pattern of its neighbours: its text is ERR / CON.
    /// </summary>
    [DynamicMotionFaultDescription("ERR / CON",  "RED_BLINK_SLOW_CONT")]
    ERR_4 = 4,

    /// <summary>
    /// Only the ISP and hot entries use GREEN_BLINK_SLOW_CONT, apart from ERR_26, whose strings
    /// name both cases; ERR texts use the red name.
    /// </summary>
    [DynamicMotionFaultDescription("ISP",        "GREEN_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ISP",            "GREEN_BLINK_SLOW_CONT")]
    ERR_5 = 5,

    /* HOT not E7 */
    [DynamicMotionFaultDescription("hot",        "GREEN_BLINK_SLOW_CONT")]
    ERR_7 = 7,

    /// <summary>
    /// No member has value 6, so a code of 6 cast to this enum is an unnamed value and
    /// Enum.IsDefined returns false for it.
    /// </summary>
    [DynamicMotionFaultDescription( "ERR 8",    "RED_BLINK_SLOW_CONT")]
    ERR_8 = 8,

    [DynamicMotionFaultDescription("hot",        "GREEN_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("hot",            "GREEN_BLINK_SLOW_CONT")]
    ERR_9 = 9,

    [DynamicMotionFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("hot",     "GREEN_BLINK_SLOW_CONT")]
    ERR_10 = 10,

    [DynamicMotionFaultDescription("ERR 11", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 11",     "RED_BLINK_SLOW_CONT")]
    ERR_11 = 11,

    [DynamicMotionFaultDescription("ERR 12", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 12",     "RED_BLINK_SLOW_CONT")]
    ERR_12 = 12,

    [DynamicMotionFaultDescription("ERR 13", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 13",     "RED_BLINK_SLOW_CONT")]
    ERR_13 = 13,

    [DynamicMotionFaultDescription("ERR 14", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 14",     "RED_BLINK_SLOW_CONT")]
    ERR_14 = 14,

    [DynamicMotionFaultDescription("ERR 15", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 15",     "RED_BLINK_SLOW_CONT")]
    ERR_15 = 15,

    [DynamicMotionFaultDescription("ERR 16", "RED_BLINK_SLOW_CONT")]
    ERR_16 = 16,

    [DynamicMotionFaultDescription("ERR 17", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 17",     "RED_BLINK_SLOW_CONT")]
    ERR_17 = 17,

    [DynamicMotionFaultDescription("ERR 18", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 18",     "RED_BLINK_SLOW_CONT")]
    ERR_18 = 18,

    [DynamicMotionFaultDescription("ERR 19", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 19",     "RED_BLINK_SLOW_CONT")]
    ERR_19 = 19,

    [DynamicMotionFaultDescription("ERR 20", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 20",     "RED_BLINK_SLOW_CONT")]
    ERR_20 = 20,

    [DynamicMotionFaultDescription("ERR 21", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 21",     "RED_BLINK_SLOW_CONT")]
    ERR_21 = 21,

    [DynamicMotionFaultDescription("ERR 22", "RED_BLINK_SLOW_CONT")]
    ERR_22 = 22,

    [DynamicMotionFaultDescription("ERR 23", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 23",     "RED_BLINK_SLOW_CONT")]
    ERR_23 = 23,

    [DynamicMotionFaultDescription("ERR 24", "RED_BLINK_SLOW_CONT")]
    ERR_24 = 24,

    [DynamicMotionFaultDescription("ERR 25", "RED_BLINK_SLOW_CONT")]
    ERR_25 = 25,

    /// <summary>
    /// ERR_26 is the only member whose two attributes differ: the DynamicMotion strings describe
    /// both a new and an old HS case, while the inline one gives only hot with the green name.
    /// </summary>
    [DynamicMotionFaultDescription("hot for new HS, or ERR 26 for old HS", "GREEN_BLINK_SLOW_CONT for new HS or RED_BLINK_SLOW_CONT for old HS")]
    [DMDinlineFaultDescription("hot",                                      "GREEN_BLINK_SLOW_CONT")]
    ERR_26 = 26,

    // error 27 is handset removed error
    [DynamicMotionFaultDescription("no handset output", "no handset output")]
    ERR_27 = 27,

    /// <summary>
    /// ERR_28 through ERR_30 carry only DMDinlineFaultDescription, while ERR_27 carries only the
    /// DynamicMotion one, so reading the other attribute type on them returns nothing.
    /// </summary>
    [DMDinlineFaultDescription("ERR 28", "RED_BLINK_SLOW_CONT")]
    ERR_28 = 28,

    /* handset removed on 24V */
    [DMDinlineFaultDescription("no handset output", "no handset output")]
    ERR_29 = 29,

    [DMDinlineFaultDescription("ERR 30", "RED_BLINK_SLOW_CONT")]
    ERR_30 = 30

}


/// <summary>
/// Any implementer must expose both DescriptionDMUIC and DescriptionDMUIB as readable and writable
/// strings.
/// </summary>
public interface IFaultDescriptor
{
    string DescriptionDMUIC { get; set; }
    string DescriptionDMUIB { get; set; }
}
}
