/*
 * Builds, for each instance, a fixed lookup table that groups LOGICdrive diagnostic fault codes
 * under visible fault codes, with a readable text for each diagnostic code. The constructor runs
 * init once, and init fills a SortedDictionary keyed by visible fault, whose values are
 * SVisibleFaultLOGICDrive structs. Each of these structs holds its key, a list of
 * SDiagFaultLOGICDrive pairs (code plus text) and a description. Callers read the table through
 * VisibleHandsetFaults. Each entry's ErrorCode property turns its visible enum member into display
 * text through reflection over FaultDescriptionAttribute, and uses the member name when no such
 * attribute is found.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes.Fault;

namespace GarroVik.Communication.CAN.DataTypes.Fault {
    /// <summary>
    /// Internal visible faults of the LOGICdrive.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class VisibleFaultsLogicDrive
    {
        /// <summary>
        /// The table is keyed by visible fault. SortedDictionary orders entries by the underlying
        /// value of the enum key, so iterating VisibleHandsetFaults yields faults in enum value
        /// order, not in the order init adds them. The instance created here is replaced by init
        /// before any caller can see it.
        /// </summary>
        private SortedDictionary<EVisibleFaultsLOGICDrive, SVisibleFaultLOGICDrive> dictVisibleHandsetFaults =
            new SortedDictionary<EVisibleFaultsLOGICDrive, SVisibleFaultLOGICDrive>();

        /// <summary>
        /// Initializes a new instance of
        /// the <see cref="VisibleFaultsLogicDrive"/> class.
        /// </summary>
        public VisibleFaultsLogicDrive()
        {
            // Because the table is filled in the constructor, each instance holds a complete
            // dictionary and its own list objects from the start. Two instances share no lists, so
            // edits made through one instance's VisibleHandsetFaults never reach another.
            init();
        }


        /// <summary>
        /// Builds the table as a series of steps. Each step assigns a new list of diagnostic faults
        /// and then adds one visible entry that refers to that list. SortedDictionary.Add throws
        /// ArgumentException when the key is already present, so listing one visible fault twice
        /// here makes the constructor throw.
        /// </summary>
        private void init()
        {
            // init starts from an empty dictionary, so running it again rebuilds the table instead
            // of failing on keys left by an earlier run.
            dictVisibleHandsetFaults = new SortedDictionary<EVisibleFaultsLOGICDrive, SVisibleFaultLOGICDrive>();
            List<SDiagFaultLOGICDrive> lstAssociatedFaults = new List<SDiagFaultLOGICDrive>();

            // Each visible fault needs a new list object. SVisibleFaultLOGICDrive stores the list
            // reference it is given, so clearing and refilling one shared list would leave every
            // entry pointing at the last group of diagnostics.
            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_I2T_ERROR, "I2t max value exceeded"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_OVERLOAD, "Power supply overload"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_ANY_SLAVE_HOT, "Slave hot error"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_GEAR_OVERLOAD_ERROR, "Gear overload error raised")
            };
            // This is the first of 24 entries, and its group holds 4 diagnostic faults. Every
            // entry here uses the two-argument constructor, which sets the visible fault's
            // Description to an empty string. Readable text therefore comes from ErrorCode or from
            // the diagnostic descriptions.
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_HOT, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_HOT, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_FACTORY_PARA_ERROR, "No valid factory parameter"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_APPLICATION_PARA_ERROR, "No valid application parameter"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_DOWNLOAD_IN_PROGRESS_ERROR, "Parameter image download in progress")
            };
            // This group holds three parameter-related diagnostic codes; each one keeps its own
            // text, while the visible entry adds none.
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_PAR, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_PAR, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_LOW_MOTOR_SUPPLY_VOLTAGE_ERROR, "Motor supply failed"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_LOW_VOLTAGE_ERROR, "Micro-controller with under-voltage")
            };
            // This group has two diagnostic codes, one for the motor supply and one for the
            // micro-controller supply, and both are reported under one visible fault.
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_SPLY_UNDERVOLTAGE, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_SPLY_UNDERVOLTAGE, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_SELV_ERROR, "Power Supply secondary voltage exceeded")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_SPLY_OVERVOLTAGE, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_SPLY_OVERVOLTAGE, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_MISMATCH, "Parameterized power supply type mismatch detected power supply type"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_CHANGE_ERROR, "Abort on power-on because of detected change from dump power supply to intelligent power supply"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_DUMB_BENCH_ERROR, "Dump power supply on a bench detected"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_MULTI_BENCH_ERROR, "Multi-bench used with more than one power supplies"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_MULTI_ERROR, "Multi power supply setup changed")
            };
            // This group has five diagnostic codes, the second largest in the table together with
            // the communication group below. A consumer that shows only the visible fault cannot
            // tell them apart without reading AssociatedFaults.
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_SPLY_TOPOLOGY, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_SPLY_TOPOLOGY, lstAssociatedFaults));
            
            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_COPY_ERROR, "Dump power supply copy protection error")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_SPLY_COPYPROT, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_SPLY_COPYPROT, lstAssociatedFaults));
            
            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_HOTPLUG_ERROR, "Actuator(s) connected after power-on")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_HOTPLUG, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_HOTPLUG, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_WEDDING_SEQUENCE_ERROR, "Wedding was not successful"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_WEDDING_MOTORCOUNT_ERROR, "Number of detected actuators during wedding does not match predefined number of actuators"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_WEDDING_INCOMPATIBLE_ERROR, "Parameter of actuators does not match wedding requirements")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_WEDDING, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_WEDDING, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_SLAVE_LOST, "Absent CAN real-time data for a slave"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_MASTER_LOST, "Absent CAN real-time data for the master"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_BUSOFF_ERROR, "CAN bus-off detected"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_COM_ERROR, "Power supply communication failed"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_HSBUS_ERROR, "Power supply on handset bus failed")
            };
            // This group has five diagnostic codes, covering lost real-time data for slave or
            // master, bus-off, and two power supply communication failures.
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_CON, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_CON, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_BUS_ID_COLLISION, "CAN IDs bus collisions detected")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_BUSY, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_BUSY, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_COLLISION_DETECTED, "ISP collision detected")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_ISP, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_ISP,  lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_STRAIN_GAUGE_ERROR, "DMS evaluation chain defective"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_CD_SETUP_ERROR, "Actuators with incompatible pinch protection")
            };
            // The AddBy calls here have a space after the opening parenthesis; this has no effect
            // on the call.
            dictVisibleHandsetFaults.Add( EVisibleFaultsLOGICDrive.FLT_VIS_ANTIPINCH, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_ANTIPINCH, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_MOTION_TIMEOUT, "Motion timeout. No movement of actuators detected")
            };
            dictVisibleHandsetFaults.Add( EVisibleFaultsLOGICDrive.FLT_VIS_MOTION_TIMEOUT, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_MOTION_TIMEOUT, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_OVERSPEED, "Over-speed occurred")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_SPEED, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_SPEED, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POSITION_INVALID_ERROR, "Invalid position in operating data memory, e.g. actuator disconnect during movement"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_MISSING_ALIGNMENT_ERROR, "Movement of a slave not possible because of missing position alignment")
            };
            // This group has two diagnostic codes for position problems. The descriptions name an
            // actuator disconnect during movement as one example cause.
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_POSITION_INVALID, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_POSITION_INVALID, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_MOTOR_OVERCURRENT, "Over-current occurred")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_CURRENT, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_CURRENT, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POSITION_DIFFERENCE_ERROR, "Position difference exceeded while driving"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_BLOCK_LEFT_ERROR, "Actuator moved downwards after block detection"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_RUNAWAY_ERROR, "Actuator slipping tolerance exceeded while moving downwards")
            };
            // This group has three diagnostic codes for position monitoring while moving, separate
            // from the speed and current groups around it.
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_POSITION, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_POSITION, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_OVERCURRENT, "Maximum power supply current exceeded")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_SPLY_OVERCURRENT, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_SPLY_OVERCURRENT, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_KB_REFERENCE_MOVEMENT_ERROR, "KB movement sequence not successful"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_KB_REFERENCE_MINDISTANCE_ERROR, "Minimal distance error during KB movement sequence occurred")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_KB_REF, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_KB_REF, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_CURRENT_OFFSET_ERROR, "One of the three current offsets is too high"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_ANY_SLAVE_ERROR, "Slave has an error"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_RUNTIME_ERROR1, "100µs runtime monitoring triggered"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_RUNTIME_ERROR2, "1ms runtime monitoring triggered"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_DATA_IMAGE_LOST, "Operating data memory lost"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_RUNTIME_ERROR3, "10ms runtime monitoring triggered"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_SYSTEM_ERROR1, "ADC overflow error"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_POSITION_ALIGNMENT_ERROR, "Position alignment failed"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_STORE_VERIFY_ERROR, "Verify error while storing operating data"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_CYCLIC_VERIFY_ERROR, "Verify error in operating data while driving")
            };
            // This is the largest group: ten diagnostic codes map to this one visible fault,
            // including the three runtime monitors with 100µs, 1ms and 10ms periods. Reading
            // AssociatedFaults is the only way to tell them apart.
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_INT, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_INT, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_DRIVING_RANGE_OVERRUN, "Valid driving range exceeded"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_SIMULATED_RAMP_ERROR, "X-MAGIC triggered error with ramp stop"),
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_SIMULATED_QUICK_ERROR, "X-MAGIC triggered error with ad-hoc stop (without ramp)")
            };
            // This group mixes one range overrun code with two codes whose texts describe
            // triggered errors, one stopping with a ramp and one without.
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_DRIVING_RANGE_OVERRUN, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_DRIVING_RANGE_OVERRUN, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_WATCHDOG_ERROR, "Watchdog controller reset")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_WATCHDOG, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_WATCHDOG, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_ENABLE_TIMEOUT_ERROR, "Enable not possible for a motor group")
            };
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_ENABLE_TIMEOUT, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_ENABLE_TIMEOUT, lstAssociatedFaults));

            lstAssociatedFaults = new List<SDiagFaultLOGICDrive>()
            {
                new SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive.FLT_TAKE_POSITION_LOST, "Position alignment after power-on lost")
            };
            // This is the last entry. The table now holds 24 visible faults and 56 diagnostic
            // entries. Each diagnostic enum name appears in only one list, so a reverse lookup by
            // name from diagnostic to visible fault finds at most one match.
            dictVisibleHandsetFaults.Add(EVisibleFaultsLOGICDrive.FLT_VIS_INT_TAKE_POS_LOST, new SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive.FLT_VIS_INT_TAKE_POS_LOST, lstAssociatedFaults));
        }

        /// <summary>
        /// Gets the visible handset faults.
        /// </summary>
        /// <value>The visible handset faults.</value>
        public System.Collections.Generic.SortedDictionary<EVisibleFaultsLOGICDrive, SVisibleFaultLOGICDrive> VisibleHandsetFaults
        {
            // The getter returns the live dictionary, not a copy. Callers that add, remove or
            // replace entries change this instance's table for every later reader.
            get
            {
                // The values are structs, so an entry read from the dictionary is a copy. Changing
                // its properties does not change the stored entry, but its AssociatedFaults list
                // is the same object the stored entry holds.
                return dictVisibleHandsetFaults;
            }
        }
    }

    /// <summary>
    /// Defines a single diagnostic described by 
    /// a diagnostic fault with description.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SDiagFaultLOGICDrive
    {
        /// <summary>
        /// Initializes a new instance of
        /// the <see cref="SDiagFaultLOGICDrive"/> struct.
        /// </summary>
        /// <param name="oDiagFault">The diag fault.</param>
        public SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive oDiagFault)
        {
            // This constructor exists for codes without text.
            DiagFault = oDiagFault;
            // Description gets an empty string here, whereas default(SDiagFaultLOGICDrive) leaves
            // Description null. Readers of Description must therefore allow for null.
            Description = "";
        }

        /// <summary>
        /// Initializes a new instance of
        /// the <see cref="SDiagFaultLOGICDrive"/> struct.
        /// </summary>
        /// <param name="oDiagFault">The diag fault.</param>
        /// <param name="sDescription">Fault description.</param>
        public SDiagFaultLOGICDrive(EFaultNumberDiagLOGICDrive oDiagFault, string sDescription)
        {
            DiagFault = oDiagFault;
            // sDescription is stored as given, including null.
            Description = sDescription;
        }

        /// <summary>
        /// The diagnostic fault.
        /// </summary>
        public EFaultNumberDiagLOGICDrive DiagFault { internal set; get; }

        /// <summary>
        /// Description of the diagnostic fault.
        /// </summary>
        public string Description { internal set; get; }
    }

    /// <summary>
    /// Defines a single visible handset fault described by 
    /// a visible fault, a list of diagnostic faults and a description.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public struct SVisibleFaultLOGICDrive
    {
        /// <summary>
        /// Initializes a new instance of
        /// the <see cref="SVisibleFaultLOGICDrive"/> struct.
        /// </summary>
        /// <param name="oVisibleFault">The visible fault.</param>
        /// <param name="lstAssociatedFaults">List of associated diagnostic faults.</param>
        public SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive oVisibleFault, List<SDiagFaultLOGICDrive> lstAssociatedFaults)
        {
            // Without a description the struct keeps only the key and its group of diagnostics,
            // which is how init builds every entry.
            VisibleFault = oVisibleFault;
            // The list reference is stored as passed, without a copy. Later changes the caller
            // makes to that list appear in AssociatedFaults, and a null argument leaves
            // AssociatedFaults null.
            AssociatedFaults = lstAssociatedFaults;
            // Description is set to an empty string, not null, so display code reading it from
            // constructed entries gets a string. A default struct still has null here.
            Description = "";
        }

        /// <summary>
        /// Initializes a new instance of
        /// the <see cref="SVisibleFaultLOGICDrive"/> struct.
        /// </summary>
        /// <param name="oVisibleFault">The visible fault.</param>
        /// <param name="lstAssociatedFaults">List of associated diagnostic faults.</param>
        /// <param name="sDescription">Fault description.</param>
        public SVisibleFaultLOGICDrive(EVisibleFaultsLOGICDrive oVisibleFault, List<SDiagFaultLOGICDrive> lstAssociatedFaults, string sDescription)
        {
            VisibleFault = oVisibleFault;
            AssociatedFaults = lstAssociatedFaults;
            // sDescription is stored as given; ErrorCode does not use it.
            Description = sDescription;
        }

        /// <summary>
        /// The visible fault.
        /// </summary>
        public EVisibleFaultsLOGICDrive  VisibleFault { internal set; get; }

        /// <summary>
        /// List of associated diagnostic faults.
        /// </summary>
        public List<SDiagFaultLOGICDrive> AssociatedFaults { internal set; get; }

        /// <summary>
        /// Description of the diagnostic fault.
        /// </summary>
        public string Description { internal set; get; }

        /// <summary>
        /// Gets the visible handset faults error code.
        /// </summary>
        /// <value>The error code.</value>
        public string ErrorCode
        {
            // The value is computed by reflection on every read and is not cached, so callers that
            // show many faults repeat the lookup each time.
            get
            {
                // This is the fallback result: the member name that ToString gives for the visible
                // fault. For a value that matches no named member, ToString gives its number
                // instead; GetMember then finds nothing, and that number text is returned.
                string sErrorCode = this.VisibleFault.ToString();

                // The lookup runs on the enum type itself, because enum members are its public
                // static fields and attributes attached to a value live on those fields.
                Type type = typeof(EVisibleFaultsLOGICDrive);
                // GetMember returns every public member of the enum type whose name matches, and
                // an empty array when none does.
                var memInfo = type.GetMember(this.VisibleFault.ToString());

                foreach (var m in memInfo)
                {
                    // With inherit set to false, only attributes declared directly on the member
                    // are considered.
                    var attributes = m.GetCustomAttributes(typeof(FaultDescriptionAttribute), false);

                    foreach (var a in attributes)
                    {
                        // The as cast yields null for anything that is not a
                        // FaultDescriptionAttribute, and the null check below skips such entries.
                        var attr = a as FaultDescriptionAttribute;

                        if (attr != null)
                        {
                            // The attribute's Description replaces the fallback name. For example,
                            // a member marked with a description attribute returns that text
                            // instead of its own name.
                            sErrorCode = attr.Description;
                            // break leaves only the inner loop. The outer loop still visits any
                            // further members with the same name, and an attribute found on one of
                            // them would overwrite the result.
                            break;
                        }
                    }

                }

                // The result is the Description of the last matching member's first
                // FaultDescriptionAttribute, or the ToString text when no attribute was found.
                return sErrorCode;
            }
        }
    }
}
