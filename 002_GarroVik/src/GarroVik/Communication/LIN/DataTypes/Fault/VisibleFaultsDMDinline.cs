/*
 * Builds a fixed, in-memory table that maps codes of EVisibleFaultsDynamicMotion to their
 * diagnostic records, as a subclass of VisibleFaultsDMS. The constructor runs the base constructor
 * and then init. init replaces dictVisibleHandsetFaults with a new SortedDictionary and fills it
 * with one SDiagFaultDynamicMotion per listed code. Each record carries an EType (ERROR or BUSY),
 * a short name, three descriptive strings and a list of two SVisibleFaultDynamicMotion items for
 * the same code, one for EDMUIType.DMUIB and one for EDMUIType.DMUIC.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarroVik.Communication.LIN.DataTypes.Fault
{
    /// <summary>
    /// Always keeps the class listed in editor member lists and IntelliSense, which is the same
    /// result as having no EditorBrowsable attribute.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class VisibleFaultsDMDinline : VisibleFaultsDMS
    {
        /// <summary>
        /// The base constructor completes before init is called here, so the table built by init is
        /// what the instance holds once construction returns. Any dictionary assigned earlier is
        /// dropped by the assignment at the start of init.
        /// </summary>
        public VisibleFaultsDMDinline() : base()
        {
            init();
        }

        /// <summary>
        /// Every entry is added with Add, which throws ArgumentException on a repeated key. Each
        /// EVisibleFaultsDynamicMotion value may therefore appear only once. Pasting a second ERR_5
        /// block, for example, would make every construction of this class throw.
        /// </summary>
        protected override void init()
        {
            // A new dictionary is created rather than an existing one reused, so a second call to
            // init cannot trip the duplicate-key check. SortedDictionary enumerates in ascending
            // key order, which for an enum is its underlying numeric value, not the order of the
            // Add calls below.
            dictVisibleHandsetFaults = new SortedDictionary<EVisibleFaultsDynamicMotion, SDiagFaultDynamicMotion>();
            List<SVisibleFaultDynamicMotion> visibleFaultDMList = new List<SVisibleFaultDynamicMotion>();
            // Each block builds a fresh list just before its Add, so every record is handed its
            // own list instance and no two records share one. In every block the list holds two
            // items for the same code: DMUIB first, then DMUIC, both with the same label text.
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_3, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "VS Over Voltage"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_3, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "VS Over Voltage"),
            };
            // Argument order for each record is the key again, the EType, a short name, three
            // descriptive strings, then the list. The record's own code and the dictionary key are
            // written separately and nothing here checks that they match, so both must be changed
            // together.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_3, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_3, SDiagFaultDynamicMotion.EType.ERROR, "VS Over Voltage", "VS voltage exceeds limit", "Deceleration", "Release button, try again", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_5, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "ISP (Collision)"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_5, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "ISP (Collision)")
            };
            // ERR_5 is the first of the three entries typed BUSY; the others are ERR_9 and ERR_10,
            // and every remaining entry is ERROR. A caller filtering on EType.BUSY gets exactly
            // these three codes, and a filter on ERROR gets the other seventeen.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_5, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_5, SDiagFaultDynamicMotion.EType.BUSY, "ISP (Collision)", "External sensor, or strain gauge sensor, or motor current evaluation signaled a collision event", "Hard Stop + Drive Back", "Release button, try again", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_9, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Driving Duty Cycle"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_9, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Driving Duty Cycle")
            };
            // Worked lookup: dictVisibleHandsetFaults[EVisibleFaultsDynamicMotion.ERR_9] returns
            // the BUSY record named "Driving Duty Cycle". Its list holds the DMUIB item and then
            // the DMUIC item, both labelled "Driving Duty Cycle".
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_9, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_9, SDiagFaultDynamicMotion.EType.BUSY, "Driving Duty Cycle", "Operating time (movement) exceeds parameterized limit", "Active movement can be finished", "Wait parameterized time, try again", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_10, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "MCD Overtemperature"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_10, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "MCD Overtemperature")
            };
            // ERR_10 uses the same third descriptive string as ERR_29 further down. They are
            // separate literals, so editing one does not change the other.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_10, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_10, SDiagFaultDynamicMotion.EType.BUSY, "MCD Overtemperature", "MCD temperature sensor or ÂµC temperature sensor overshoots parameterized temperature limits", "Deceleration", "Cool down electronic, try again", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_11, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Cannot Follow (Movement)"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_11, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Cannot Follow (Movement)")
            };
            // ERR_11 and ERR_12 share the same second and third descriptive strings, "Hard Stop"
            // and "Release button, try again". Only their names and first descriptive strings
            // differ.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_11, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_11, SDiagFaultDynamicMotion.EType.ERROR, "Cannot Follow (Movement)", "Desired speed/acceleration cannot be achieved.", "Hard Stop", "Release button, try again", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_12, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Power Stage Overcurrent"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_12, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Power Stage Overcurrent"),
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_12, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_12, SDiagFaultDynamicMotion.EType.ERROR, "Power Stage Overcurrent", "MOSFET current(s) exceed configured limits.", "Hard Stop", "Release button, try again", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_13, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "VS Under Voltage"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_13, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "VS Under Voltage"),
            };
            // The third descriptive string is built with Environment.NewLine, so it spans two
            // lines. The separator is the platform's line ending, "\r\n" on Windows and "\n" on
            // Unix-like systems. Anything that splits or compares this text must allow for either.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_13, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_13, SDiagFaultDynamicMotion.EType.ERROR, "VS Under Voltage", "VS voltage deceeds minimal required operating voltage for the microcontroller", "Hard Stop", "Release Button, try again" + Environment.NewLine + "Power Cycle", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_14, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Out Of Sync"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_14, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Out Of Sync"),
            };
            // The same pattern is used here with three lines, "Release Button, try again", "Power
            // Cycle" and "Reference movement", joined by two Environment.NewLine separators.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_14, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_14, SDiagFaultDynamicMotion.EType.ERROR, "Out Of Sync", "If position difference within the system of local position of one or more drives exceeds parameterized limit", "Hard Stop", "Release Button, try again" + Environment.NewLine + "Power Cycle" + Environment.NewLine + "Reference movement", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_15, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Strain Gauge"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_15, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Strain Gauge")
            };
            // The keys jump from ERR_15 to ERR_17. Enum members with no Add in this method have no
            // entry, so the dictionary indexer throws KeyNotFoundException for them, while
            // TryGetValue returns false and ContainsKey returns false.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_15, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_15, SDiagFaultDynamicMotion.EType.ERROR, "Strain Gauge", "Strain gauge signal saturates: broken sensor or wires", "Deceleration", "Release Button, try again", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_17, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Pairing (Wedding Sequence)"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_17, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Pairing (Wedding Sequence)"),
            };
            // ERR_17, ERR_18, ERR_19 and ERR_29 all use "Cannot happen during movement" as the
            // second descriptive string. Code that groups records by that text would put these
            // four together.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_17, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_17, SDiagFaultDynamicMotion.EType.ERROR, "Pairing (Wedding Sequence)Â\u00A0", "Pairing error. Bus communication error between drives of a compound", "Cannot happen during movement", "Power Cycle and/or S0", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_18, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Nodes Incompatible (Wedding Sequence)"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_18, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Nodes Incompatible (Wedding Sequence)"),
            };
            // ERR_18's third descriptive string joins alternatives with "and/or" inside one
            // literal. It is stored as a single string, not as separate options.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_18, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_18, SDiagFaultDynamicMotion.EType.ERROR, "Nodes Incompatible (Wedding Sequence)", "Parameterization and/or firmware version of drives within a compound are not compatible", "Cannot happen during movement", "Compatible parameterization and/or firmware and/or S0", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_19, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Wrong Number of Drives"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_19, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Wrong Number of Drives"),
            };
            // ERR_19's third descriptive string is a full sentence rather than a short action.
            // Nothing here limits string length, so any display of these texts has to handle
            // sentence-length values.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_19, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_19, SDiagFaultDynamicMotion.EType.ERROR, "Wrong Number of Drives", "Desired number of drives (according parameter) does not match with number of drives within the setup", "Cannot happen during movement", "Number of drives in the setup has to match with desired/parameterized number of drives", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_20, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor short circuit / Open Load"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_20, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor short circuit / Open Load"),
            };
            // ERR_20's first descriptive string is one of the longest in the table and contains
            // its own parenthetical. It is still one literal passed unchanged to the record.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_20, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_20, SDiagFaultDynamicMotion.EType.ERROR, "Motor short circuit / Open Load", "Short circuit and/or open load detection of the microcontroller-internal detection mechanism triggered (short circuit or open load on at least one of the 3 phases of the motor)", "Movement cannot be initiated", "No short circuit nor open load on the three phases of the motor", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_21, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Critical FW Condition (SafeState)"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_21, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Critical FW Condition (SafeState)"),
            };
            // ERR_21's third descriptive string lists three actions separated by commas on a
            // single line. ERR_13 and ERR_14 instead split their actions with Environment.NewLine,
            // so line-based handling only applies to those two.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_21, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_21, SDiagFaultDynamicMotion.EType.ERROR, "Critical FW Condition (SafeState)", "A critical condition prevents correct firmware execution (watchdog, task runtime, critical position difference of drives in a compound, motor defect, VDDext failed, communication cache full, network error, persistent storage error, fw assertion)", "Hard Stop", "Power Cycle, check parameterization, check motor/windings condition", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_23, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor Under Voltage"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_23, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor Under Voltage"),
            };
            // The second descriptive string includes a parenthetical alternative in the same
            // literal. It is one string, not two reactions.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_23, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_23, SDiagFaultDynamicMotion.EType.ERROR, "Motor Under Voltage", "Supply voltage level is too low (according parameter) for driving the motor.", "Hard Stop (or movement won't start)", "Supply voltage has to be above limit, release button, try again", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_26, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Load-depenent Duty Cycle"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_26, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Load-depenent Duty Cycle")
            };
            // ERR_26 repeats ERR_9's second and third descriptive strings but is typed ERROR
            // rather than BUSY. The two codes therefore differ in EType even though their reaction
            // and recovery texts match.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_26, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_26, SDiagFaultDynamicMotion.EType.ERROR, "Load-depenent Duty Cycle", "Operating time (movement) exceeds parameterized limit (load dependent)", "Active movement can be finished", "Wait parameterized time, try again", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_27, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Sensor Check"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_27, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Sensor Check")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_27, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_27, SDiagFaultDynamicMotion.EType.ERROR, "Sensor Check", "-", "-", "-", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_28, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "External Collision Sensor"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_28, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "External Collision Sensor")
            };
            // ERR_28 and ERR_30 both give "Hard Stop" as the second descriptive string and are
            // typed ERROR. Their lists follow the same DMUIB-then-DMUIC layout as every other
            // entry.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_28, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_28, SDiagFaultDynamicMotion.EType.ERROR, "External Collision Sensor", "External collision sensor communication/connection error or sensor reported an error", "Hard Stop", "check external collision sensor connection, try again", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_29, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Active Holding"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_29, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Active Holding")
            };
            // ERR_29 is added after ERR_28, but its position in enumeration depends only on its
            // enum value, because the dictionary sorts by key.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_29, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_29, SDiagFaultDynamicMotion.EType.ERROR, "Active Holding", "Temperatur threshold for active holding exceeded", "Cannot happen during movement", "Cool down electronic, try again", visibleFaultDMList));
            visibleFaultDMList = new List<SVisibleFaultDynamicMotion>() {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_30, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Stop Movement"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_30, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Stop Movement")
            };
            // This is the last Add. After it the table holds 20 records, for ERR_3, 5, 9, 10, 11,
            // 12, 13, 14, 15, 17, 18, 19, 20, 21, 23, 26, 27, 28, 29 and 30. Each record has a
            // two-item list, so there are 40 SVisibleFaultDynamicMotion items in total.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_30, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_30, SDiagFaultDynamicMotion.EType.ERROR, "Stop Movement", "Firmware detected an issue according to EN60335", "Hard Stop", "Release button try again", visibleFaultDMList));
        }
    }

}
