/*
 * Builds a fixed lookup table that maps each EVisibleFaults value to the list of EFaultNumberDiag
 * codes grouped under it, with optional text for each code. The constructor calls init, which
 * replaces the dictionary with a new empty one and adds one SVisibleFault per key in the order the
 * regions appear. Callers then read the finished table through VisibleHandsetFaults. Each
 * SVisibleFault holds its own key, its own list of SDiagFault values and a description, and its
 * ErrorCode property turns the key's numeric value into a short code string. Per-channel entries
 * cover channels 1 to 12, group entries cover the groups listed, and the remaining codes are
 * gathered into a set of shared entries.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace GarroVik.Communication.UART.DataTypes.Fault
{
    /// <summary>
    /// EditorBrowsableState.Always keeps this class offered by IntelliSense in code editors; it has
    /// no effect on how the table is built or read at run time.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class VisibleFaults
    {
        /// <summary>
        /// Pairs one diagnostic code with a description that holds a non-null string once a
        /// constructor or the setter has run. As a struct it is copied by value, so changing
        /// Description on an element read from a list changes only that copy. An instance made with
        /// default(SDiagFault) runs neither constructor, so its Description getter returns null.
        /// </summary>
        public struct SDiagFault
        {
            /// <summary>
            /// Public and writable; assigning it changes only the struct copy it is called on, not
            /// an element still held in a list.
            /// </summary>
            public EFaultNumberDiag DiagFault;
            /// <summary>
            /// Private backing field, so every assignment after construction has to pass through
            /// the setter's null-to-empty rule.
            /// </summary>
            string sDescription;

            /// <summary>
            /// Calling this() first zero-fills both fields, then the body stores the code and an
            /// empty description, so a SDiagFault made this way reports "" rather than null.
            /// </summary>
            public SDiagFault(EFaultNumberDiag oDiagFault)
                : this()
            {
                this.DiagFault = oDiagFault;
                // The literal is already non-null, so it is written straight to the field and the
                // setter's check is not needed here.
                this.sDescription = "";
            }
            /// <summary>
            /// Chaining to the one-argument constructor stores the code and assigns every field
            /// before this body calls the Description setter; C# struct definite-assignment rules
            /// require all fields to be assigned before an instance member is used inside a struct
            /// constructor, and the chain satisfies that.
            /// </summary>
            public SDiagFault(EFaultNumberDiag oDiagFault, string sDescription)
                : this(oDiagFault)
            {
                // Goes through the setter, so new SDiagFault(code, null) ends up with Description
                // equal to "" rather than null.
                this.Description = sDescription;
            }

            /// <summary>
            /// The getter hands back the stored text unchanged; only the setter changes what is
            /// stored, and it turns null into an empty string.
            /// </summary>
            public string Description
            {
                get { return sDescription; }
                set
                {
                    // Only null is replaced; an empty or whitespace string is kept as given, so
                    // callers can compare or concatenate Description without a null check.
                    if (value == null)
                    {
                        // Reassigning the value parameter only changes the local copy that the
                        // next statement stores.
                        value = "";
                    }
                    sDescription = value;
                }
            }
        }

        /// <summary>
        /// One table entry: its own EVisibleFaults code, the diagnostic codes grouped under it and
        /// a description. Each read from the dictionary yields a copy of the struct, but
        /// AssociatedFaults is a reference to a List, so every copy shares one list object. Adding
        /// or removing SDiagFault elements through any copy changes what the stored entry holds,
        /// whereas reassigning VisibleFault or Description on a copy does not.
        /// </summary>
        public struct SVisibleFault
        {
            /// <summary>
            /// In every entry init builds, this equals the dictionary key it is stored under, and
            /// ErrorCode reads it. Nothing enforces the match, so a new Add has to pass the same
            /// EVisibleFaults member as the key and as this field.
            /// </summary>
            public EVisibleFaults VisibleFault;
            /// <summary>
            /// Holds whatever list object the constructor received, without copying it. Each Add in
            /// init passes a freshly created list, so no two entries share one. A
            /// default-initialised SVisibleFault leaves this null.
            /// </summary>
            public List<SDiagFault> AssociatedFaults;
            /// <summary>
            /// Private backing field for Description, kept non-null by the constructors and the
            /// setter in the same way as in SDiagFault.
            /// </summary>
            string sDescription;

            /// <summary>
            /// Stores the given list as passed, null included, and sets an empty description. Every
            /// entry in init uses this overload, so each stored entry starts with Description equal
            /// to "".
            /// </summary>
            public SVisibleFault(EVisibleFaults oVisibleFault, List<SDiagFault> lstAssociatedFaults)
                : this()
            {
                this.VisibleFault = oVisibleFault;
                // The caller's list object itself becomes AssociatedFaults, so later changes the
                // caller makes to that list are seen through this entry.
                this.AssociatedFaults = lstAssociatedFaults;
                this.sDescription = "";
            }
            /// <summary>
            /// Chains to the two-argument constructor so that all fields are assigned before the
            /// Description setter runs, and then applies the setter's null-to-empty rule to the
            /// passed text.
            /// </summary>
            public SVisibleFault(EVisibleFaults oVisibleFault, List<SDiagFault> lstAssociatedFaults, string sDescription)
                : this(oVisibleFault, lstAssociatedFaults)
            {
                this.Description = sDescription;
            }

            /// <summary>
            /// Same null-to-empty rule as SDiagFault.Description: setting null stores "", and any
            /// other string is stored unchanged.
            /// </summary>
            public string Description
            {
                get { return sDescription; }
                set
                {
                    if (value == null)
                    {
                        value = "";
                    }
                    sDescription = value;
                }
            }

            /// <summary>
            /// Computed on every read from VisibleFault's underlying integer rather than stored, so
            /// it follows any later change to that field. The result is one of three forms: "E"
            /// followed by the number, "HOT", or "NOT DISPLAYED".
            /// </summary>
            public string ErrorCode
            {
                get
                {
                    // Inclusive on both ends: 0 and 99 qualify, while negative values and 100 or
                    // more fall through to the checks below.
                    if ((int)VisibleFault >= 0 && (int)VisibleFault <= 99)
                    {
                        // No zero padding is added: a value of 7 gives "E7", 42 gives "E42" and 0
                        // gives "E0", so the strings differ in length.
                        return "E" + ((int)VisibleFault).ToString();
                    }
                    else if (VisibleFault == EVisibleFaults.FLT_VIS_HOT)
                    {
                        // Reached only when FLT_VIS_HOT's numeric value lies outside 0 to 99. If
                        // it lay inside that range, the first branch would return an E code for it
                        // instead of this text.
                        return "HOT";
                    }
                    else
                    {
                        // Every other value, whether negative or above 99 and not FLT_VIS_HOT,
                        // gets this same fixed text, so those codes cannot be told apart by
                        // ErrorCode alone.
                        return "NOT DISPLAYED";
                    }
                }
            }
        }
        /// <summary>
        /// Keyed by EVisibleFaults. The default comparer orders enum keys by their underlying
        /// numeric values, so enumerating the table returns entries in ascending code order
        /// whatever order init adds them in. The empty dictionary created here is replaced by the
        /// one init builds.
        /// </summary>
        SortedDictionary<EVisibleFaults, SVisibleFault> dictVisibleHandsetFaults = new SortedDictionary<EVisibleFaults, SVisibleFault>();
        /// <summary>
        /// Runs init once, so each new instance holds its own fully built table, and its lists and
        /// entries are not shared with any other instance.
        /// </summary>
        public VisibleFaults()
        {
            // After this call returns, VisibleHandsetFaults holds every entry added in init, and
            // nothing in this class adds or removes entries later.
            init();
        }

        /// <summary>
        /// Builds the whole table in one pass. For each visible code it creates a new list of
        /// SDiagFault values and adds one SVisibleFault under that code. SortedDictionary.Add
        /// throws ArgumentException when the key is already present, so listing an EVisibleFaults
        /// member twice here makes the constructor throw. A member never listed gets no entry: the
        /// indexer throws KeyNotFoundException for it, while TryGetValue returns false.
        /// </summary>
        private void init()
        {
            // Starting from a new empty dictionary means the table holds exactly the entries added
            // below.
            dictVisibleHandsetFaults = new SortedDictionary<EVisibleFaults, SVisibleFault>();

            // Reused scratch variable. Each block assigns a brand-new list before passing it on,
            // so every entry gets a separate list even though the variable name is shared. Adding
            // to the variable's current list after its Add call would change the entry just
            // registered.
            List<SDiagFault> lstAssociatedSubFaults;

            #region INTERNAL ERROR
            // Per-channel entries for channels 1 to 12, each listing four codes for its channel in
            // the same order. The first and third codes carry relay-test descriptions, and the
            // other two get empty descriptions. Blocks differ only in the channel number, so the
            // _M suffix, the chN in the text and the _CHANN key must all change together when a
            // block is copied.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M1, "relay fault for legacy relay-test: relay sticks in ON position ch1"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M1, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch1"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M1),
                                                };
            // The key and the struct's VisibleFault are both FLT_VIS_INTERNAL_ERROR_CHAN1, which
            // keeps the entry's own code equal to the key it is stored under.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN1, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN1, lstAssociatedSubFaults));

            // Same four-code layout as channel 1, with _M2 codes and ch2 in both descriptions.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M2, "relay fault for legacy relay-test: relay sticks in ON position ch2"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M2),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M2, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch2"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M2),
                                                };
            // List keeps insertion order, so code reading AssociatedFaults by index sees the
            // relay-sticks-on code at index 0 and the relay-off-or-no-contact code at index 3.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN2, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN2, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M3, "relay fault for legacy relay-test: relay sticks in ON position ch3"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M3),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M3, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch3"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M3),
                                                };
            // Worked lookup: the entry under FLT_VIS_INTERNAL_ERROR_CHAN3 has
            // AssociatedFaults.Count equal to 4, and its element 0 has a Description ending in
            // "ch3".
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN3, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN3, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M4, "relay fault for legacy relay-test: relay sticks in ON position ch4"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M4),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M4, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch4"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M4),
                                                };
            // Channel 4 entry; its second and fourth SDiagFault values have Description "" because
            // they were built with the one-argument constructor.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN4, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN4, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M5, "relay fault for legacy relay-test: relay sticks in ON position ch5"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M5),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M5, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch5"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M5),
                                                };
            // Channel 5 entry, built the same way as channels 1 to 4.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN5, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN5, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M6, "relay fault for legacy relay-test: relay sticks in ON position ch6"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M6),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M6, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch6"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M6),
                                                };
            // Channel 6 entry; each of these Add calls would throw if the same CHAN key had
            // already been added above.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN6, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN6, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M7, "relay fault for legacy relay-test: relay sticks in ON position ch7"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M7),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M7, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch7"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M7),
                                                };
            // Channel 7 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN7, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN7, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M8, "relay fault for legacy relay-test: relay sticks in ON position ch8"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M8),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M8, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch8"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M8),
                                                };
            // Channel 8 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN8, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN8, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M9, "relay fault for legacy relay-test: relay sticks in ON position ch9"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M9),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M9, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch9"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M9),
                                                };
            // Channel 9 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN9, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN9, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M10, "relay fault for legacy relay-test: relay sticks in ON position ch10"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M10),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M10, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch10"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M10),
                                                };
            // Channel 10 entry; from here the suffixes are two digits, and the ch10 text is
            // matched to the _M10 codes.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN10, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN10, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M11, "relay fault for legacy relay-test: relay sticks in ON position ch11"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M11),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M11, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch11"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M11),
                                                };
            // Channel 11 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN11, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN11, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_ON_M12, "relay fault for legacy relay-test: relay sticks in ON position ch12"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOSFET_DEFECT_M12),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M12, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch12"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M12),
                                                };
            // Channel 12 entry, the last per-channel entry of this kind, so this region adds
            // twelve entries in total.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN12, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN12, lstAssociatedSubFaults));

            #endregion

            #region DEFECT
            // Per-channel entries for channels 1 to 12, each grouping two codes for the same
            // channel, FLT_SC_CH_ and FLT_IMP_TIMEOUT_, both with empty descriptions.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M1),
                                                };
            // Worked lookup: the entry under FLT_VIS_DEFECT_CHAN1 has Count 2, holding
            // FLT_SC_CH_M1 at index 0 and FLT_IMP_TIMEOUT_M1 at index 1.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN1, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN1, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M2),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M2),
                                                };
            // Channel 2 defect entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN2, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN2, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M3),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M3),
                                                };
            // Channel 3 defect entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN3, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN3, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M4),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M4),
                                                };
            // Channel 4 defect entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN4, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN4, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M5),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M5),
                                                };
            // Channel 5 defect entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN5, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN5, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M6),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M6),
                                                };
            // Channel 6 defect entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN6, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN6, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M7),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M7),
                                                };
            // Channel 7 defect entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN7, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN7, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M8),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M8),
                                                };
            // Channel 8 defect entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN8, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN8, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M9),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M9),
                                                };
            // Channel 9 defect entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN9, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN9, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M10),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M10),
                                                };
            // Channel 10 defect entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN10, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN10, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M11),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M11),
                                                };
            // Channel 11 defect entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN11, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN11, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SC_CH_M12),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMP_TIMEOUT_M12),
                                                };
            // Channel 12 defect entry, so this region adds twelve entries.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CHAN12, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CHAN12, lstAssociatedSubFaults));
            #endregion

            #region OVERCURRENT/SHORT-CIRCUIT
            // One-to-one mapping per channel: each visible overcurrent code for channels 1 to 12
            // holds exactly one diagnostic code with the same channel number, so
            // AssociatedFaults.Count is 1 for each and the description is "".
            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M1) };
            // A collection initializer with a single element still creates a separate list object
            // for each entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN1, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN1, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M2) };
            // Channel 2 overcurrent entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN2, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN2, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M3) };
            // Channel 3 overcurrent entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN3, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN3, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M4) };
            // Channel 4 overcurrent entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN4, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN4, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M5) };
            // Channel 5 overcurrent entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN5, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN5, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M6) };
            // Channel 6 overcurrent entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN6, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN6, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M7) };
            // Channel 7 overcurrent entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN7, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN7, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M8) };
            // Channel 8 overcurrent entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN8, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN8, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M9) };
            // Channel 9 overcurrent entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN9, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN9, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M10) };
            // Channel 10 overcurrent entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN10, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN10, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M11) };
            // Channel 11 overcurrent entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN11, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN11, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_M12) };
            // Channel 12 overcurrent entry; the group-level overcurrent codes are registered
            // separately below.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN12, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_CHAN12, lstAssociatedSubFaults));
            #endregion

            #region ACTUATOR NOT CONNECTED
            // Another one-to-one mapping: each FLT_VIS_ACT_NC_CHAN key for channels 1 to 12 holds
            // only the FLT_NC_ code for the same channel, with an empty description.
            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M1) };
            // Worked lookup: the entry under FLT_VIS_ACT_NC_CHAN1 has Count 1 and holds FLT_NC_M1.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN1, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN1, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M2) };
            // Channel 2 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN2, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN2, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M3) };
            // Channel 3 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN3, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN3, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M4) };
            // Channel 4 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN4, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN4, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M5) };
            // Channel 5 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN5, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN5, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M6) };
            // Channel 6 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN6, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN6, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M7) };
            // Channel 7 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN7, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN7, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M8) };
            // Channel 8 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN8, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN8, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M9) };
            // Channel 9 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN9, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN9, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M10) };
            // Channel 10 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN10, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN10, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M11) };
            // Channel 11 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN11, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN11, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_NC_M12) };
            // Channel 12 entry, so this region adds twelve entries.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_NC_CHAN12, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_NC_CHAN12, lstAssociatedSubFaults));
            #endregion

            #region OVERCURRENT/SHORT-CIRCUIT GROUPS
            // Group entries exist only for groups 1 to 7, each holding one code. The overcurrent
            // codes for groups 8 to 12 are placed instead in the shared FLT_VIS_OVERCURRENT entry
            // further down.
            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G1) };
            // Worked lookup: the entry under FLT_VIS_OVERCURRENT_GRP1 holds only
            // FLT_OVERCURRENT_G1.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP1, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP1, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G2) };
            // Group 2 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP2, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP2, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G3) };
            // Group 3 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP3, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP3, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G4) };
            // Group 4 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP4, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP4, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G5) };
            // Group 5 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP5, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP5, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G6) };
            // Group 6 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP6, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP6, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G7) };
            // Group 7 entry, the last dedicated group overcurrent entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP7, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_GRP7, lstAssociatedSubFaults));
            #endregion

            #region SYNCHRONIZATION
            // Dedicated entries exist only for synchronisation groups 1 to 5. The codes for groups
            // 6 to 12 are collected with descriptions under FLT_VIS_NOT_DISPLAYED1 near the end.
            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_SYNC_G1) };
            // Group 1 entry; each of these five entries holds one code with an empty description.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_SYNC_GRP1, new SVisibleFault(EVisibleFaults.FLT_VIS_SYNC_GRP1, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_SYNC_G2) };
            // Group 2 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_SYNC_GRP2, new SVisibleFault(EVisibleFaults.FLT_VIS_SYNC_GRP2, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_SYNC_G3) };
            // Group 3 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_SYNC_GRP3, new SVisibleFault(EVisibleFaults.FLT_VIS_SYNC_GRP3, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_SYNC_G4) };
            // Group 4 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_SYNC_GRP4, new SVisibleFault(EVisibleFaults.FLT_VIS_SYNC_GRP4, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_SYNC_G5) };
            // Group 5 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_SYNC_GRP5, new SVisibleFault(EVisibleFaults.FLT_VIS_SYNC_GRP5, lstAssociatedSubFaults));
            #endregion

            #region SAFETY-SWITCH INTERRUPTED
            // One entry gathers 38 codes: 12 per-channel cutoff codes, 12 group cutoff codes, two
            // LCDATA cutoff codes and 12 per-channel lower safety-switch codes. The blank lines
            // only separate these sets, and all 38 have empty descriptions.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M2),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M3),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M4),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M5),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M6),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M7),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M8),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M9),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M10),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M11),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_M12),

                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G2),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G3),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G4),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G5),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G6),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G7),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G8),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G9),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G10),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G11),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_G12),

                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_LCDATA_AN1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CUTOFF_LCDATA_AN2),

                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M2),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M3),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M4),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M5),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M6),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M7),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M8),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M9),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M10),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M11),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M12),
                                                };
            // Stored under FLT_VIS_COLLISION_PROTECTION, so any of the 38 codes above, traced back
            // through this table, leads to this single entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_COLLISION_PROTECTION, new SVisibleFault(EVisibleFaults.FLT_VIS_COLLISION_PROTECTION, lstAssociatedSubFaults));
            #endregion

            #region OTHERS
            // Twelve codes, one per channel, each with a description naming its channel, all
            // gathered under one visible code rather than split per channel as in the regions
            // above.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M1, "actuator changed ch1"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M2, "actuator changed ch2"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M3, "actuator changed ch3"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M4, "actuator changed ch4"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M5, "actuator changed ch5"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M6, "actuator changed ch6"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M7, "actuator changed ch7"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M8, "actuator changed ch8"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M9, "actuator changed ch9"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M10, "actuator changed ch10"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M11, "actuator changed ch11"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RESDET_M12, "actuator changed ch12"),
                                                };
            // Worked lookup: the entry under FLT_VIS_ACT_CHG has Count 12, with element 0
            // described as "actuator changed ch1" and element 11 as "actuator changed ch12".
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACT_CHG, new SVisibleFault(EVisibleFaults.FLT_VIS_ACT_CHG, lstAssociatedSubFaults));

            // Seven codes of different kinds share this entry: the total-current cutoff code, the
            // group overcurrent codes for groups 8 to 12 that have no entry of their own above,
            // and a power-output-control stop code. All seven carry descriptions.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_TOTCURRENT_CUTOFF, "total-current cutoff"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G8, "overcurrent grp8"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G9, "overcurrent grp9"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G10, "overcurrent grp10"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G11, "overcurrent grp11"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_OVERCURRENT_G12, "overcurrent grp12"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOTMGMT_POCTL, "stop due to power-output control"),
                                                };
            // With this entry, each group overcurrent code from 1 to 12 appears exactly once in
            // the table: groups 1 to 7 in their own entries and groups 8 to 12 here.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT, lstAssociatedSubFaults));

            // Two codes with empty descriptions share this entry.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SQUEEZELINE),
                                                    new SDiagFault(EFaultNumberDiag.FLT_DEVICE_NC_LOGIC_CONNECTOR_DATA),
                                                };
            // Stored under FLT_VIS_DEVICE_OR_CABLE_NC.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEVICE_OR_CABLE_NC, new SVisibleFault(EVisibleFaults.FLT_VIS_DEVICE_OR_CABLE_NC, lstAssociatedSubFaults));

            // Single-code entry with an empty description.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_AUTHENTICATION),
                                                };
            // Stored under FLT_VIS_AUTHENTICATION_FAILED; Count is 1.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_AUTHENTICATION_FAILED, new SVisibleFault(EVisibleFaults.FLT_VIS_AUTHENTICATION_FAILED, lstAssociatedSubFaults));

            // A single code whose description covers any channel, unlike the per-channel
            // overcurrent entries registered earlier.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_OCSC_DRIVING_ANY, "overcurrent or short-circuit while driving on any channel"),
                                                };
            // Stored under FLT_VIS_OVERCURRENT_OR_SHORT_CIRCUIT, a key distinct from
            // FLT_VIS_OVERCURRENT above, so the two do not collide in Add.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_OVERCURRENT_OR_SHORT_CIRCUIT, new SVisibleFault(EVisibleFaults.FLT_VIS_OVERCURRENT_OR_SHORT_CIRCUIT, lstAssociatedSubFaults));

            // Single-code entry.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_VOLTAGE_TOO_LOW),
                                                };
            // Stored under FLT_VIS_VOLTAGE_TOO_LOW.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_VOLTAGE_TOO_LOW, new SVisibleFault(EVisibleFaults.FLT_VIS_VOLTAGE_TOO_LOW, lstAssociatedSubFaults));

            // Holds one code, FLT_SELV, with an empty description.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SELV),
                                                };
            // Stored under FLT_VIS_VOLTAGE_TOO_HIGH.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_VOLTAGE_TOO_HIGH, new SVisibleFault(EVisibleFaults.FLT_VIS_VOLTAGE_TOO_HIGH, lstAssociatedSubFaults));


            // Single-code entry.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_BATTERY_LOW),
                                                };
            // Stored under FLT_VIS_BATTERY_LOW.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_BATTERY_LOW, new SVisibleFault(EVisibleFaults.FLT_VIS_BATTERY_LOW, lstAssociatedSubFaults));


            // Single-code entry.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_BATTERY_NC),
                                                };
            // Stored under FLT_VIS_BATTERY_NOT_CONNECTED, a key separate from FLT_VIS_BATTERY_LOW.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_BATTERY_NOT_CONNECTED, new SVisibleFault(EVisibleFaults.FLT_VIS_BATTERY_NOT_CONNECTED, lstAssociatedSubFaults));

            // Thirteen codes: a configuration-changed code for each of groups 1 to 12, followed by
            // FLT_ACTUATOR_CONFIG_INVALID, all with empty descriptions.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G2),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G3),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G4),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G5),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G6),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G7),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G8),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G9),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G10),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G11),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G12),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ACTUATOR_CONFIG_INVALID),
                                                };
            // Worked lookup: the entry under FLT_VIS_ACTUATOR_CONFIG_CHANGED has Count 13, with
            // FLT_ACTUATOR_CONFIG_INVALID as the last element at index 12.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_ACTUATOR_CONFIG_CHANGED, new SVisibleFault(EVisibleFaults.FLT_VIS_ACTUATOR_CONFIG_CHANGED, lstAssociatedSubFaults));

            // Twenty-six codes: 12 per-channel, 12 group and two LCDATA configuration codes. These
            // mirror the first three sets of the 38-code entry above but use the _CONFIG_ codes
            // and have no safety-switch set.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M2),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M3),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M4),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M5),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M6),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M7),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M8),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M9),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M10),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M11),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_M12),

                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G2),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G3),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G4),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G5),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G6),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G7),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G8),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G9),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G10),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G11),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_G12),

                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_LCDATA_AN1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ISP_CONFIG_LCDATA_AN2),
                                                };
            // Stored under FLT_VIS_COLLISION_PROTECTION_CONFIG, separate from
            // FLT_VIS_COLLISION_PROTECTION, so cutoff codes and configuration codes resolve to
            // different entries.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_COLLISION_PROTECTION_CONFIG, new SVisibleFault(EVisibleFaults.FLT_VIS_COLLISION_PROTECTION_CONFIG, lstAssociatedSubFaults));
            
            // Twelve group codes from the FLT_RST_SWITCH_OR_POS_ family, groups 1 to 12.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G2),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G3),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G4),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G5),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G6),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G7),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G8),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G9),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G10),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G11),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G12),
                                                };
            // Stored under FLT_VIS_RST_SWITCH_OR_POS.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_RST_SWITCH_OR_POS, new SVisibleFault(EVisibleFaults.FLT_VIS_RST_SWITCH_OR_POS, lstAssociatedSubFaults));

            // Twelve group codes from the plain FLT_RST_SWITCH_ family. No code here also appears
            // in the list just above, so each of these codes leads back to only one of the two
            // entries.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G1),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G2),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G3),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G4),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G5),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G6),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G7),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G8),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G9),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G10),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G11),
                                                    new SDiagFault(EFaultNumberDiag.FLT_RST_SWITCH_G12),
                                                };
            // Stored under FLT_VIS_RST_SWITCH.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_RST_SWITCH, new SVisibleFault(EVisibleFaults.FLT_VIS_RST_SWITCH, lstAssociatedSubFaults));

            // Thirteen codes in four blank-line-separated sets of 2, 1, 4 and 6, all with empty
            // descriptions, gathered under one internal-error code that is separate from the
            // twelve per-channel internal-error entries at the top.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_CRC_FLASH),
                                                    new SDiagFault(EFaultNumberDiag.FLT_CRC_EEPROM),

                                                    new SDiagFault(EFaultNumberDiag.FLT_POWERFAIL_SAVEDATA_ERR),

                                                    new SDiagFault(EFaultNumberDiag.FLT_HWINIT),
                                                    new SDiagFault(EFaultNumberDiag.FLT_HANDSETDRV_HWINIT),
                                                    new SDiagFault(EFaultNumberDiag.FLT_IMPDETDRV_HWINIT),
                                                    new SDiagFault(EFaultNumberDiag.FLT_MOTDRV_HWINIT),

                                                    new SDiagFault(EFaultNumberDiag.FLT_WATCHDOG_RESET),
                                                    new SDiagFault(EFaultNumberDiag.FLT_TASK_LIFE_CONTROL_RESET),
                                                    new SDiagFault(EFaultNumberDiag.FLT_VCC_LOW),
                                                    new SDiagFault(EFaultNumberDiag.FLT_OSCILLATION_STOP),
                                                    new SDiagFault(EFaultNumberDiag.FLT_CHARGE_PUMP_VOLT),
                                                    new SDiagFault(EFaultNumberDiag.FLT_ASSERT),
                                                };
            // Stored under FLT_VIS_INTERNAL_ERROR, a key distinct from every
            // FLT_VIS_INTERNAL_ERROR_CHAN key, so the Add does not throw for a duplicate.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_INTERNAL_ERROR, new SVisibleFault(EVisibleFaults.FLT_VIS_INTERNAL_ERROR, lstAssociatedSubFaults));

            // Control boxes 2, 3 and 4 each get their own visible code holding one described code.
            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_DEFECT_CB2, "fault reported by cascaded control box 2") };
            // Worked lookup: the entry under FLT_VIS_DEFECT_CB2 holds only FLT_DEFECT_CB2,
            // described as "fault reported by cascaded control box 2".
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CB2, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CB2, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_DEFECT_CB3, "fault reported by cascaded control box 3") };
            // Box 3 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CB3, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CB3, lstAssociatedSubFaults));

            lstAssociatedSubFaults = new List<SDiagFault> { new SDiagFault(EFaultNumberDiag.FLT_DEFECT_CB4, "fault reported by cascaded control box 4") };
            // Box 4 entry.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_DEFECT_CB4, new SVisibleFault(EVisibleFaults.FLT_VIS_DEFECT_CB4, lstAssociatedSubFaults));

            // Three codes with descriptions, all prefixed "general cascading problems:".
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_TOO_MANY_SLAVES, "general cascading problems: too many slaves found"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_COMLOST, "general cascading problems: Communication Lost"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_CAS_PARAM_CHECK, "general cascading problems: incompatible firmware/cascading revision"),
                                                };
            // Stored under FLT_VIS_CAS_ERROR.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_CAS_ERROR, new SVisibleFault(EVisibleFaults.FLT_VIS_CAS_ERROR, lstAssociatedSubFaults));

            // Seven codes with empty descriptions: four over-temperature codes and three
            // duty-cycle codes.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_OVERTEMP_MOSFET),
                                                    new SDiagFault(EFaultNumberDiag.FLT_OVERTEMP_RECTIFIER),
                                                    new SDiagFault(EFaultNumberDiag.FLT_OVERTEMP_MOTOR),
                                                    new SDiagFault(EFaultNumberDiag.FLT_OVERTEMP_POWERSUPPLY),
                                                    new SDiagFault(EFaultNumberDiag.FLT_DUTYCYCLE),
                                                    new SDiagFault(EFaultNumberDiag.FLT_DUTYCYCLE_DRIVING),
                                                    new SDiagFault(EFaultNumberDiag.FLT_DUTYCYCLE_WELLNESS),
                                                };
            // FLT_VIS_HOT is the one key ErrorCode names explicitly, so this entry's ErrorCode is
            // "HOT" whenever its numeric value lies outside 0 to 99.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_HOT, new SVisibleFault(EVisibleFaults.FLT_VIS_HOT, lstAssociatedSubFaults));


            // Synchronisation codes for groups 6 to 12, each described, which complete the set
            // begun by the five dedicated group entries above, so groups 1 to 12 each appear once
            // in the table.
            lstAssociatedSubFaults = new List<SDiagFault>
                                                {
                                                    new SDiagFault(EFaultNumberDiag.FLT_SYNC_G6, "synchronization lost grp6"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SYNC_G7, "synchronization lost grp7"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SYNC_G8, "synchronization lost grp8"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SYNC_G9, "synchronization lost grp9"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SYNC_G10, "synchronization lost grp10"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SYNC_G11, "synchronization lost grp11"),
                                                    new SDiagFault(EFaultNumberDiag.FLT_SYNC_G12, "synchronization lost grp12"),
                                                };
            // Stored under FLT_VIS_NOT_DISPLAYED1. Its ErrorCode follows the same numeric rules as
            // every other key: "NOT DISPLAYED" only if the value is outside 0 to 99 and is not
            // FLT_VIS_HOT.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_NOT_DISPLAYED1, new SVisibleFault(EVisibleFaults.FLT_VIS_NOT_DISPLAYED1, lstAssociatedSubFaults));

            // Thirty-six described codes: lower limit-switch events for channels 1 to 12, upper
            // limit-switch events for channels 1 to 12, then undercurrent for channels 1 to 12.
            // The shallower indentation does not change how the list is built.
            lstAssociatedSubFaults = new List<SDiagFault>
            {
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M1, "lower limit-switch event ch1"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M2, "lower limit-switch event ch2"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M3, "lower limit-switch event ch3"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M4, "lower limit-switch event ch4"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M5, "lower limit-switch event ch5"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M6, "lower limit-switch event ch6"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M7, "lower limit-switch event ch7"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M8, "lower limit-switch event ch8"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M9, "lower limit-switch event ch9"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M10, "lower limit-switch event ch10"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M11, "lower limit-switch event ch11"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_LOWER_M12, "lower limit-switch event ch12"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M1, "upper limit-switch event ch1"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M2, "upper limit-switch event ch2"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M3, "upper limit-switch event ch3"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M4, "upper limit-switch event ch4"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M5, "upper limit-switch event ch5"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M6, "upper limit-switch event ch6"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M7, "upper limit-switch event ch7"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M8, "upper limit-switch event ch8"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M9, "upper limit-switch event ch9"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M10, "upper limit-switch event ch10"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M11, "upper limit-switch event ch11"),
                new SDiagFault(EFaultNumberDiag.FLT_ENDSWTCH_UPPER_M12, "upper limit-switch event ch12"),

                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M1, "undercurrent ch1"),
                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M2, "undercurrent ch2"),
                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M3, "undercurrent ch3"),
                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M4, "undercurrent ch4"),
                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M5, "undercurrent ch5"),
                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M6, "undercurrent ch6"),
                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M7, "undercurrent ch7"),
                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M8, "undercurrent ch8"),
                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M9, "undercurrent ch9"),
                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M10, "undercurrent ch10"),
                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M11, "undercurrent ch11"),
                new SDiagFault(EFaultNumberDiag.FLT_UNDERCURRENT_M12, "undercurrent ch12"),
            };
            // This is the last Add; once it returns, init is finished and the table holds every
            // entry listed above.
            dictVisibleHandsetFaults.Add(EVisibleFaults.FLT_VIS_NOT_DISPLAYED2, new SVisibleFault(EVisibleFaults.FLT_VIS_NOT_DISPLAYED2, lstAssociatedSubFaults));
            #endregion
        }

        /// <summary>
        /// Returns the live dictionary rather than a copy, so callers that add, remove or replace
        /// entries change the table this instance holds. Reading an entry through the indexer
        /// yields a copy of the struct: to change its Description, a caller must assign the
        /// modified struct back under its key, while changes to its AssociatedFaults list take
        /// effect at once.
        /// </summary>
        public SortedDictionary<EVisibleFaults, SVisibleFault> VisibleHandsetFaults
        {
            get { return this.dictVisibleHandsetFaults; }
        }
    }
}
