/*
 * Builds a fixed in-memory catalogue of the dynamic-motion faults a handset can show, keyed by
 * EVisibleFaultsDynamicMotion and kept in key order. The constructor calls the overridable init,
 * which fills the dictionary with one SDiagFaultDynamicMotion per fault. Each entry carries a
 * short title, an ERROR or BUSY kind, trigger text, firmware reaction, required user action, and a
 * list of two SVisibleFaultDynamicMotion entries, one for the DMUIB variant and one for DMUIC.
 * Callers read the catalogue through VisibleHandsetFaults. For a single variant entry, ErrorCode
 * finds the code to display by reading a description attribute on the enum field through
 * reflection. It picks the attribute class by system type, picks the text by the B or C variant,
 * and falls back to the enum name.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace GarroVik.Communication.LIN.DataTypes.Fault
{
    /// <summary>
    /// The catalogue is instance state and nothing here is static, so each instance builds and owns
    /// its own dictionary and the lists inside it.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class VisibleFaultsDMS
    {
        /// <summary>
        /// Key order is the numeric order of the enum values, not the order of the Add calls, so
        /// enumerating the dictionary yields faults sorted by enum value. The empty dictionary from
        /// this initializer is replaced in init and remains only if a derived init never assigns
        /// the field.
        /// </summary>
        protected SortedDictionary<EVisibleFaultsDynamicMotion, SDiagFaultDynamicMotion> dictVisibleHandsetFaults = new SortedDictionary<EVisibleFaultsDynamicMotion, SDiagFaultDynamicMotion>();

        public VisibleFaultsDMS()
        {
            // This is a virtual call from the constructor. An override in a derived class runs
            // before that class's constructor body, so it can rely on its field initializers but
            // not on values its constructor sets.
            init();
        }

        /// <summary>
        /// Assigns a brand-new dictionary instead of clearing the old one. Calling init again
        /// therefore leaves any reference taken earlier through VisibleHandsetFaults pointing at
        /// the old, still-filled dictionary. An override that keeps the base entries calls
        /// base.init first. Add throws ArgumentException for a key already present, so replacing a
        /// base entry goes through the indexer, not through another Add.
        /// </summary>
        protected virtual void init()
        {
            dictVisibleHandsetFaults = new SortedDictionary<EVisibleFaultsDynamicMotion, SDiagFaultDynamicMotion>();
            List<SVisibleFaultDynamicMotion> lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>();
            // The variable gets a new list before every entry instead of being cleared and
            // refilled. Each SDiagFaultDynamicMotion keeps a reference to the list it was given,
            // so reusing one list would make every fault share the last set of associated entries.
            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_2, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor Over Current"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_2, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor Over Current")
            };
            // Argument order is fault, kind, Description, Trigger, FWReaction, RequiredAction. The
            // short title goes into Description, the cause text into Trigger, the firmware's
            // reaction into FWReaction, and the user's remedy into RequiredAction. Every fault in
            // this table pairs with exactly two variant entries, DMUIB then DMUIC, whose
            // description repeats the title.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_2, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_2, SDiagFaultDynamicMotion.EType.ERROR, "Motor Over Current", "Motor current overshoot maximal (parameterized) current.", "Hard Stop", "Release Button, try again", lstVisibleFaultFilter));

            // The same pattern repeats for every fault: a fresh list, then one Add. The dictionary
            // key, each list item and the SDiagFaultDynamicMotion all carry the same enum value.
            // Keeping these three in agreement is done by hand, and nothing here checks that they
            // match.
            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_3, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "DC Over Voltage"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_3, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "DC Over Voltage")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_3, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_3, SDiagFaultDynamicMotion.EType.ERROR, "DC Over Voltage", "DC voltage exceeds limit", "Deceleration", "Release button, try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_4, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "LIN Communication"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_4, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "LIN Communication")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_4, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_4, SDiagFaultDynamicMotion.EType.ERROR, "LIN Communication", "Communication timeouts, Checksum/communication errors, short circuit on the communication bus", "Hard Stop", "Release button, try again OR Power Cycle", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_5, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "ISP (Collision)"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_5, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "ISP (Collision)")
            };
            // ERR_5 is classed BUSY, as are ERR_7, ERR_9 and ERR_10. Every other fault in this
            // table is ERROR.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_5, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_5, SDiagFaultDynamicMotion.EType.BUSY, "ISP (Collision)", "Strain gauge sensor or motor current evaluation signaled a collision event", "Hard Stop + Drive Back", "Release button, try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_7, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Power Supply Overtemperatur"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_7, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Power Supply Overtemperatur")
            };

            // This BUSY fault's reaction lets an active movement finish instead of stopping it;
            // ERR_9 and ERR_26 carry the same reaction text.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_7, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_7, SDiagFaultDynamicMotion.EType.BUSY, "Power Supply Overtemperatur", "Power supply voltage deceeds parameterized limit (self-protection feature of DMP240)", "Active movement can be finished", "Cool down power supply (voltage has to be above overtemperature limit), try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_8, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Impulse Detection Timeout"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_8, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Impulse Detection Timeout")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_8, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_8, SDiagFaultDynamicMotion.EType.ERROR, "Impulse Detection Timeout", "No position feedback (impulses) within a configured time.", "Hard Stop", "Reference movement", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_9, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Driving Duty Cycle"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_9, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Driving Duty Cycle")
            };

            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_9, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_9, SDiagFaultDynamicMotion.EType.BUSY, "Driving Duty Cycle", "Operating time (movement) exceeds parameterized limit", "Active movement can be finished", "Wait parameterized time, try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_10, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "MCD Overtemperature"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_10, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "MCD Overtemperature")
            };

            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_10, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_10, SDiagFaultDynamicMotion.EType.BUSY, "MCD Overtemperature", "MCD temperature sensor or µC temperature sensor overshoots parameterized temperature limits", "Deceleration", "Cool down electronic, try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_11, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Cannot Follow (Movement)"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_11, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Cannot Follow (Movement)")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_11, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_11, SDiagFaultDynamicMotion.EType.ERROR, "Cannot Follow (Movement)", "Desired speed/acceleration cannot be achieved.", "Hard Stop", "Release button, try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_12, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Power Stage Overcurrent"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_12, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Power Stage Overcurrent")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_12, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_12, SDiagFaultDynamicMotion.EType.ERROR, "Power Stage Overcurrent", "MOSFET current(s) exceed configured limits.", "Hard Stop", "Release button, try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_13, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "DC Under Voltage"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_13, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "DC Under Voltage")
            };

            // The required action holds two alternatives separated by CRLF, so text shown verbatim
            // puts each one on its own line. ERR_14 and ERR_16 use the same layout with three
            // lines.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_13, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_13, SDiagFaultDynamicMotion.EType.ERROR, "DC Under Voltage", "DC voltage deceeds minimal required operating voltage for the microcontroller", "Hard Stop (Fault cannot be stored in memory)", "Release Button, try again\r\nPower Cycle", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_14, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Out Of Sync"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_14, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Out Of Sync")
            };

            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_14, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_14, SDiagFaultDynamicMotion.EType.ERROR, "Out Of Sync", "If position difference within the system of local position of one or more drives exceeds parameterized limit", "Hard Stop", "Release Button, try again\r\nPower Cycle\r\nReference movement", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_15, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Strain Gauge"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_15, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Strain Gauge")
            };

            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_15, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_15, SDiagFaultDynamicMotion.EType.ERROR, "Strain Gauge", "Strain gauge signal saturates: broken sensor or wires", "Deceleration", "Release Button, try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_16, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Drive State Missmatch"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_16, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Drive State Missmatch")
            };

            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_16, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_16, SDiagFaultDynamicMotion.EType.ERROR, "Drive State Missmatch", "Communication issue during movement with a synchronization problem of the movement sequence/actions between the drives", "Hard Stop", "Release Button, try again\r\nPower Cycle\r\nReference movement", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_17, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Pairing (Wedding Sequence)"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_17, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Pairing (Wedding Sequence)")
            };

            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_17, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_17, SDiagFaultDynamicMotion.EType.ERROR, "Pairing (Wedding Sequence)\u00A0", "Something went wrong during wedding sequence, bus communication errors, faulty actuators, tbd in detail", "Cannot happen during movement", "Power Cycle and/or S0", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_18, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Nodes Incompatible (Wedding Sequence)"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_18, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Nodes Incompatible (Wedding Sequence)")
            };

            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_18, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_18, SDiagFaultDynamicMotion.EType.ERROR, "Nodes Incompatible (Wedding Sequence)", "Parameterization and/or firmware version of drives within a compound are not compatible", "Cannot happen during movement", "Compatible parameterization and/or firmware and/or S0", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_19, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Wrong Number of Drives"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_19, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Wrong Number of Drives")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_19, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_19, SDiagFaultDynamicMotion.EType.ERROR, "Wrong Number of Drives", "Desired number of drives (according parameter) does not match with number of drives within the setup", "Cannot happen during movement", "Number of drives in the setup has to match with desired/parameterized number of drives", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_20, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor short circuit / Open Load"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_20, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor short circuit / Open Load")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_20, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_20, SDiagFaultDynamicMotion.EType.ERROR, "Motor short circuit / Open Load", "Short circuit and/or open load detection of the microcontroller-internal detection mechanism triggered (short circuit or open load on at least one of the 3 phases of the motor)", "Movement cannot be initiated", "No short circuit nor open load on the three phases of the motor", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_21, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Critical FW Condition (SafeState)"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_21, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Critical FW Condition (SafeState)")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_21, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_21, SDiagFaultDynamicMotion.EType.ERROR, "Critical FW Condition (SafeState)", "A critical condition prevents correct firmware execution (watchdog, task runtime error, faulty parameters, motor defect at power-on)", "Hard Stop", "Power Cycle, check parameterization, check motor/windings condition", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_22, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Power Supply Overload"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_22, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Power Supply Overload")
            };

            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_22, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_22, SDiagFaultDynamicMotion.EType.ERROR, "Power Supply Overload", "Power supply overload was detected (DMSystem voltage drop mechanism)", "Hard Stop", "Release Button, try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_23, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor Under Voltage"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_23, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor Under Voltage")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_23, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_23, SDiagFaultDynamicMotion.EType.ERROR, "Motor Under Voltage", "Supply voltage level is too low (according parameter) for driving the motor.", "Hard Stop (or movement won't start)", "Supply voltage has to be above limit, release button, try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_24, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor Speed Too High"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_24, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor Speed Too High")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_24, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_24, SDiagFaultDynamicMotion.EType.ERROR, "Motor Speed Too High", "If motor speed exceeds internal firmware limit of actuator implemenation", "Hard Stop", "Release Button, try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_25, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Invalid Strain Gauge Sensor Count in System"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_25, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Invalid Strain Gauge Sensor Count in System")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_25, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_25, SDiagFaultDynamicMotion.EType.ERROR, "Invalid Strain Gauge Sensor Count in System", "Min/max sensor parameter constraint not fulfilled", "Cannot happen during movement, only at power-on", "Check if enough sensors are connected, check if sensors are broken, check parameterization of min/max sensor parameters", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_26, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Load-depenent Duty Cycle"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_26, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Load-depenent Duty Cycle")
            };

            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_26, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_26, SDiagFaultDynamicMotion.EType.ERROR, "Load-depenent Duty Cycle", "Operating time (movement) exceeds parameterized limit (load dependent)", "Active movement can be finished", "Wait parameterized time, try again", lstVisibleFaultFilter));

            lstVisibleFaultFilter = new List<SVisibleFaultDynamicMotion>
            {
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_27, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Sensor Check"),
                new SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_27, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Sensor Check")
            };

            // ERR_27 gets a dash in each of its trigger, reaction and action fields. So, like
            // every other entry in the table, it never has empty strings there.
            dictVisibleHandsetFaults.Add(EVisibleFaultsDynamicMotion.ERR_27, new SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion.ERR_27, SDiagFaultDynamicMotion.EType.ERROR, "Sensor Check", "-", "-", "-", lstVisibleFaultFilter));
        }

        /// <summary>
        /// Returns the live dictionary itself, not a copy, so adding or removing entries through
        /// this property changes the instance's catalogue. The values are structs, so reading one
        /// yields a copy. That copy's AssociatedFaults is still the same list object that the
        /// dictionary entry holds.
        /// </summary>
        public SortedDictionary<EVisibleFaultsDynamicMotion, SDiagFaultDynamicMotion> VisibleHandsetFaults => dictVisibleHandsetFaults;

        #region Subclass SDiagFaultDynamicMotion
        /// <summary>
        /// A value type describing one catalogue fault. default(SDiagFaultDynamicMotion) has Type
        /// ERROR, the first enum member, with null strings and a null list. Both shorter
        /// constructors instead set Type to BUSY and the strings to empty.
        /// </summary>
        public struct SDiagFaultDynamicMotion
        {
            /// <summary>
            /// ERROR is 0 and BUSY is 1 by declaration order. Reordering the members would change
            /// the Type of a defaulted struct.
            /// </summary>
            public enum EType
            {
                ERROR,
                BUSY
            }

            /// <summary>
            /// Leaves every text empty and classes the fault as BUSY. The list is stored as given,
            /// so a null argument leaves AssociatedFaults null.
            /// </summary>
            public SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion oDiagFault, List<SVisibleFaultDynamicMotion> lstAssociatedFaults)
            {
                DiagFault = oDiagFault;
                Type = EType.BUSY;
                Description = "";
                Trigger = "";
                FWReaction = "";
                RequiredAction = "";
                AssociatedFaults = lstAssociatedFaults;
            }

            /// <summary>
            /// Uses the same defaults as the two-argument form, except that Description takes the
            /// given text.
            /// </summary>
            public SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion oDiagFault, string sDescription, List<SVisibleFaultDynamicMotion> lstAssociatedFaults)
            {
                DiagFault = oDiagFault;
                Type = EType.BUSY;
                Description = sDescription;
                Trigger = "";
                FWReaction = "";
                RequiredAction = "";
                AssociatedFaults = lstAssociatedFaults;
            }

            /// <summary>
            /// The only constructor that sets Type and all the texts; init uses it for every
            /// catalogue entry.
            /// </summary>
            public SDiagFaultDynamicMotion(EVisibleFaultsDynamicMotion oDiagFault, EType oType, string sDescription, string sTrigger, string sFWReaction, string sRequiredAction, List<SVisibleFaultDynamicMotion> lstAssociatedFaults)
            {
                DiagFault = oDiagFault;
                Type = oType;
                Description = sDescription;
                Trigger = sTrigger;
                FWReaction = sFWReaction;
                RequiredAction = sRequiredAction;
                AssociatedFaults = lstAssociatedFaults;
            }

            /// <summary>
            /// Setters are internal, so only code in the same assembly can change a fault. Because
            /// the struct is a value type, such a change applies to the copy it is made on, not to
            /// an entry already stored in a dictionary.
            /// </summary>
            public EVisibleFaultsDynamicMotion DiagFault { get; internal set; }
            public EType Type { get; internal set; }
            /// <summary>
            /// The list is held by reference, so changes made to it through any copy of this struct
            /// are seen by every other copy and by the catalogue.
            /// </summary>
            public List<SVisibleFaultDynamicMotion> AssociatedFaults { get; internal set; }
            public string Description { get; internal set; }
            public string Trigger { get; internal set; }
            public string FWReaction { get; internal set; }
            public string RequiredAction { get; internal set; }
        }
        #endregion

        #region Subclass SVisibleFaultDynamicMotion
        /// <summary>
        /// A value type naming one fault as shown on one handset variant; ErrorCode turns it into
        /// the display code for a given system type.
        /// </summary>
        public struct SVisibleFaultDynamicMotion
        {
            /// <summary>
            /// DMUIB and DMUIC decide which descriptor text ErrorCode reads and which letter
            /// DMUITypeToken returns.
            /// </summary>
            public enum EDMUIType
            {
                DMUIB,
                DMUIC
            }

            /// <summary>
            /// Selects which description attribute class ErrorCode looks for on the enum field.
            /// </summary>
            public enum EDMSystemType
            {
                Dynamic_Motion,
                DMDinline,
            }

            /// <summary>
            /// Leaves Description empty. ErrorCode never reads Description, so it gives the same
            /// result whichever constructor was used.
            /// </summary>
            public SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion oVisibleFault, EDMUIType oDMUIType)
            {
                VisibleFault = oVisibleFault;
                DMUIType = oDMUIType;
                Description = "";
            }

            public SVisibleFaultDynamicMotion(EVisibleFaultsDynamicMotion oVisibleFault, EDMUIType oDMUIType, string sDescription)
            {
                VisibleFault = oVisibleFault;
                DMUIType = oDMUIType;
                Description = sDescription;
            }

            public EDMUIType DMUIType { get; internal set; }

            /// <summary>
            /// Maps the variant to a single letter; for example, DMUIC gives "C". A value outside
            /// the two named members, such as one produced by a cast, gives an empty string.
            /// </summary>
            public string DMUITypeToken
            {
                get
                {
                    switch (DMUIType)
                    {
                        case EDMUIType.DMUIB:
                            return "B";
                        case EDMUIType.DMUIC:
                            return "C";
                        default:
                            return "";
                    }
                }
            }

            /// <summary>
            /// The enum value whose field attributes ErrorCode reads. Together with DMUIType and
            /// the system type passed in, it fully determines the result.
            /// </summary>
            public EVisibleFaultsDynamicMotion VisibleFault { get; internal set; }

            public string Description { get; internal set; }

            public string ErrorCode(EDMSystemType type)
            {
                // The fallback result is the enum name, for example "ERR_2", returned unchanged
                // when no descriptor attribute matches. For a value with no name in the enum,
                // ToString gives its number instead. GetMember then finds nothing, and that number
                // string is returned.
                string err_code = VisibleFault.ToString();

                Type errorType = typeof(EVisibleFaultsDynamicMotion);
                // Each named enum value is a public static field of the enum type. Looking the
                // name up therefore yields the field whose attributes hold the per-variant
                // descriptions.
                var memberInfos = errorType.GetMember(VisibleFault.ToString());
                foreach (var memInfo in memberInfos)
                {
                    object[] attributes;

                    // Chooses the attribute class by system type. An EDMSystemType value outside
                    // the two named members gets an empty array, so the fallback name is returned.
                    switch (type)
                    {
                        case EDMSystemType.Dynamic_Motion:
                            // Passing false for inherit means only attributes declared on the
                            // field itself are read.
                            attributes = memInfo.GetCustomAttributes(typeof(DynamicMotionFaultDescriptionAttribute), false);
                            break;
                        case EDMSystemType.DMDinline:
                            attributes = memInfo.GetCustomAttributes(typeof(DMDinlineFaultDescriptionAttribute), false);
                            break;
                        default:
                            attributes = new object[] { };
                            break;
                    }

                    foreach (var item in attributes)
                    {
                        // Only attributes that implement IFaultDescriptor supply text. The first
                        // such attribute decides the result, and the break below skips any later
                        // ones on the same field.
                        if (item is IFaultDescriptor idesc)
                        {
                            // Worked case: VisibleFault ERR_2, DMUIType DMUIC, system
                            // Dynamic_Motion. If the ERR_2 field carries a
                            // DynamicMotionFaultDescriptionAttribute that implements
                            // IFaultDescriptor, the result is its DescriptionDMUIC; otherwise the
                            // result stays "ERR_2". A DMUIType outside the named members yields an
                            // empty string.
                            switch (DMUIType)
                            {
                                case EDMUIType.DMUIB:
                                    err_code = idesc.DescriptionDMUIB;
                                    break;
                                case EDMUIType.DMUIC:
                                    err_code = idesc.DescriptionDMUIC;
                                    break;
                                default:
                                    err_code = "";
                                    break;
                            }
                            // This exits only the attribute loop, and the outer loop over members
                            // keeps going. If several members matched the name, the last one
                            // carrying a descriptor would decide the result.
                            break;
                        }
                    }
                }
                return err_code;
            }
        }
        #endregion
    }
}
