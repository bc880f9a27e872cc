/*
 * Lists the visible error codes ERR_0 to ERR_30 and gives each one a display text and an LED
 * pattern through two attribute kinds, DynamicMotionFaultDescription and
 * DMDinlineFaultDescription. A member may carry either attribute or both, and where both appear
 * they mostly hold the same pair. Numbered error texts are paired with RED_BLINK_SLOW_CONT, while
 * the ISP and hot entries use GREEN_BLINK_SLOW_CONT.
 */
using System.ComponentModel;
using GarroVik.Communication.LIN.DataTypes.Fault;

namespace GarroVik.Communication.LIN.DataTypes.Fault;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EVisibleFaultsDynamicMotion
{
    [DynamicMotionFaultDescription("ERR 0", "RED_BLINK_SLOW_CONT")]
    ERR_0,
    [DynamicMotionFaultDescription("ERR 1", "RED_BLINK_SLOW_CONT")]
    ERR_1,
    [DynamicMotionFaultDescription("ERR 2", "RED_BLINK_SLOW_CONT")]
    ERR_2,
    [DynamicMotionFaultDescription("ERR 3", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 3", "RED_BLINK_SLOW_CONT")]
    ERR_3,
    /// <summary>
    /// ERR_4 shows "ERR / CON" instead of its own number, so code that looks up display texts
    /// cannot assume every text follows the "ERR n" form.
    /// </summary>
    [DynamicMotionFaultDescription("ERR / CON", "RED_BLINK_SLOW_CONT")]
    ERR_4,
    /// <summary>
    /// ERR_5 is the last member before the gap: no member has the value 6.
    /// </summary>
    [DynamicMotionFaultDescription("ISP", "GREEN_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ISP", "GREEN_BLINK_SLOW_CONT")]
    ERR_5,
    /// <summary>
    /// The explicit 7 keeps each later value equal to the number in its name, for example ERR_8 is
    /// 8 and ERR_30 is 30.
    /// </summary>
    [DynamicMotionFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")]
    ERR_7 = 7,
    [DynamicMotionFaultDescription("ERR 8", "RED_BLINK_SLOW_CONT")]
    ERR_8,
    [DynamicMotionFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")]
    ERR_9,
    [DynamicMotionFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")]
    ERR_10,
    [DynamicMotionFaultDescription("ERR 11", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 11", "RED_BLINK_SLOW_CONT")]
    ERR_11,
    [DynamicMotionFaultDescription("ERR 12", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 12", "RED_BLINK_SLOW_CONT")]
    ERR_12,
    [DynamicMotionFaultDescription("ERR 13", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 13", "RED_BLINK_SLOW_CONT")]
    ERR_13,
    [DynamicMotionFaultDescription("ERR 14", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 14", "RED_BLINK_SLOW_CONT")]
    ERR_14,
    [DynamicMotionFaultDescription("ERR 15", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 15", "RED_BLINK_SLOW_CONT")]
    ERR_15,
    /// <summary>
    /// ERR_16 has no DMDinline attribute, and neither do ERR_0 to ERR_2, ERR_4, ERR_7, ERR_8,
    /// ERR_22, ERR_24, ERR_25 or ERR_27.
    /// </summary>
    [DynamicMotionFaultDescription("ERR 16", "RED_BLINK_SLOW_CONT")]
    ERR_16,
    [DynamicMotionFaultDescription("ERR 17", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 17", "RED_BLINK_SLOW_CONT")]
    ERR_17,
    [DynamicMotionFaultDescription("ERR 18", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 18", "RED_BLINK_SLOW_CONT")]
    ERR_18,
    [DynamicMotionFaultDescription("ERR 19", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 19", "RED_BLINK_SLOW_CONT")]
    ERR_19,
    [DynamicMotionFaultDescription("ERR 20", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 20", "RED_BLINK_SLOW_CONT")]
    ERR_20,
    [DynamicMotionFaultDescription("ERR 21", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 21", "RED_BLINK_SLOW_CONT")]
    ERR_21,
    [DynamicMotionFaultDescription("ERR 22", "RED_BLINK_SLOW_CONT")]
    ERR_22,
    [DynamicMotionFaultDescription("ERR 23", "RED_BLINK_SLOW_CONT")]
    [DMDinlineFaultDescription("ERR 23", "RED_BLINK_SLOW_CONT")]
    ERR_23,
    [DynamicMotionFaultDescription("ERR 24", "RED_BLINK_SLOW_CONT")]
    ERR_24,
    [DynamicMotionFaultDescription("ERR 25", "RED_BLINK_SLOW_CONT")]
    ERR_25,
    /// <summary>
    /// ERR_26's two attributes differ: the DynamicMotion text depends on whether the handset is new
    /// or old, while the DMDinline text is always hot.
    /// </summary>
    [DynamicMotionFaultDescription("hot for new HS, or ERR 26 for old HS", "GREEN_BLINK_SLOW_CONT for new HS or RED_BLINK_SLOW_CONT for old HS")]
    [DMDinlineFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")]
    ERR_26,
    /// <summary>
    /// Both strings say "no handset output", so this code has no visible text or LED pattern.
    /// </summary>
    [DynamicMotionFaultDescription("no handset output", "no handset output")]
    ERR_27,
    /// <summary>
    /// ERR_28 to ERR_30 carry only the DMDinline attribute and have no
    /// DynamicMotionFaultDescription.
    /// </summary>
    [DMDinlineFaultDescription("ERR 28", "RED_BLINK_SLOW_CONT")]
    ERR_28,
    [DMDinlineFaultDescription("no handset output", "no handset output")]
    ERR_29,
    [DMDinlineFaultDescription("ERR 30", "RED_BLINK_SLOW_CONT")]
    ERR_30
}
