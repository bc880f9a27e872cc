Imports System.ComponentModel

Namespace GarroVik.Communication

    ''' <summary>
    ''' EditorBrowsableState.Always keeps this type listed in IntelliSense. Every member has an
    ''' explicit value, so each name keeps its numeric code even if members are reordered. An
    ''' integer with no member, such as 6 or anything above 29, still converts to this enum with
    ''' CType, but the result has no name and no description attribute.
    ''' </summary>
    <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Enum enVisibleFaultsDynamicMotion
        ''' <summary>
        ''' Each code carries a DynamicMotionFaultDescription, a DMDinlineFaultDescription or both.
        ''' The first string is a text; the second is a name such as RED_BLINK_SLOW_CONT, or for
        ''' ERR_27 and ERR_29 a text again.
        ''' </summary>
        <DynamicMotionFaultDescription("ERR 0", "RED_BLINK_SLOW_CONT")>
        ERR_0 = 0
        <DynamicMotionFaultDescription("ERR 1", "RED_BLINK_SLOW_CONT")>
        ERR_1 = 1
        <DynamicMotionFaultDescription("ERR 2", "RED_BLINK_SLOW_CONT")>
        ERR_2 = 2
        ''' <summary>
        ''' ERR_3 is the lowest code that also carries a DMDinlineFaultDescription. In every member
        ''' that carries both attributes, the two give exactly the same pair of strings.
        ''' </summary>
        <DynamicMotionFaultDescription("ERR 3", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 3", "RED_BLINK_SLOW_CONT")>
        ERR_3 = 3
        ''' <summary>
        ''' The text of ERR_4 does not follow the ERR n form, so the code number cannot be read back
        ''' from this text.
        ''' </summary>
        <DynamicMotionFaultDescription("ERR / CON", "RED_BLINK_SLOW_CONT")>
        ERR_4 = 4
        ''' <summary>
        ''' ERR_5 is the first green code. From 0 to 29 the only green codes are 5, 7, 9 and 10, and
        ''' every other member with a colour name uses red.
        ''' </summary>
        <DynamicMotionFaultDescription("ISP", "GREEN_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ISP", "GREEN_BLINK_SLOW_CONT")>
        ERR_5 = 5
        ''' <summary>
        ''' Value 6 has no member. ERR_7, ERR_9 and ERR_10 share the text hot.
        ''' </summary>
        <DynamicMotionFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")>
        ERR_7 = 7
        ''' <summary>
        ''' ERR_8 sits between the green hot codes but stays red with its own text, so the hot codes
        ''' do not form one unbroken range.
        ''' </summary>
        <DynamicMotionFaultDescription("ERR 8", "RED_BLINK_SLOW_CONT")>
        ERR_8 = 8
        <DynamicMotionFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")>
        ERR_9 = 9
        <DynamicMotionFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("hot", "GREEN_BLINK_SLOW_CONT")>
        ERR_10 = 10
        <DynamicMotionFaultDescription("ERR 11", "RED_BLINK_SLOW_CONT")>
        ERR_11 = 11
        <DynamicMotionFaultDescription("ERR 12", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 12", "RED_BLINK_SLOW_CONT")>
        ERR_12 = 12
        <DynamicMotionFaultDescription("ERR 13", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 13", "RED_BLINK_SLOW_CONT")>
        ERR_13 = 13
        <DynamicMotionFaultDescription("ERR 14", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 14", "RED_BLINK_SLOW_CONT")>
        ERR_14 = 14
        <DynamicMotionFaultDescription("ERR 15", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 15", "RED_BLINK_SLOW_CONT")>
        ERR_15 = 15
        <DynamicMotionFaultDescription("ERR 16", "RED_BLINK_SLOW_CONT")>
        ERR_16 = 16
        <DynamicMotionFaultDescription("ERR 17", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 17", "RED_BLINK_SLOW_CONT")>
        ERR_17 = 17
        <DynamicMotionFaultDescription("ERR 18", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 18", "RED_BLINK_SLOW_CONT")>
        ERR_18 = 18
        <DynamicMotionFaultDescription("ERR 19", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 19", "RED_BLINK_SLOW_CONT")>
        ERR_19 = 19
        <DynamicMotionFaultDescription("ERR 20", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 20", "RED_BLINK_SLOW_CONT")>
        ERR_20 = 20
        <DynamicMotionFaultDescription("ERR 21", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 21", "RED_BLINK_SLOW_CONT")>
        ERR_21 = 21
        <DynamicMotionFaultDescription("ERR 22", "RED_BLINK_SLOW_CONT")>
        ERR_22 = 22
        <DynamicMotionFaultDescription("ERR 23", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 23", "RED_BLINK_SLOW_CONT")>
        ERR_23 = 23
        <DynamicMotionFaultDescription("ERR 24", "RED_BLINK_SLOW_CONT")>
        ERR_24 = 24
        <DynamicMotionFaultDescription("ERR 25", "RED_BLINK_SLOW_CONT")>
        ERR_25 = 25
        <DynamicMotionFaultDescription("ERR 26", "RED_BLINK_SLOW_CONT")>
        <DMDinlineFaultDescription("ERR 26", "RED_BLINK_SLOW_CONT")>
        ERR_26 = 26
        ''' <summary>
        ''' Asking ERR_27 for a DMDinlineFaultDescription through reflection finds no attribute. The
        ''' matching inline text sits on ERR_29, under a different code.
        ''' </summary>
        <DynamicMotionFaultDescription("no handset output", "no handset output")>
        ERR_27 = 27
        ''' <summary>
        ''' ERR_28 and ERR_29 carry only DMDinlineFaultDescription. Codes 0 to 2, 4, 7, 8, 11, 16,
        ''' 22, 24, 25 and 27 carry only DynamicMotionFaultDescription.
        ''' </summary>
        <DMDinlineFaultDescription("ERR 28", "RED_BLINK_SLOW_CONT")>
        ERR_28 = 28
        ''' <summary>
        ''' As the last member, ERR_29 bounds the enum. A range check from 0 to 29 admits every
        ''' member, but it also admits 6, which has no name.
        ''' </summary>
        <DMDinlineFaultDescription("no handset output", "no handset output")>
        ERR_29 = 29
    End Enum

End Namespace
