Imports System.ComponentModel

Namespace GarroVik.Communication

#Region "CLASS: VISIBLE FAULTS"

    ''' <summary>
    ''' Builds one lookup table from each code the handset can display (enVisibleFaults) to the
    ''' diagnostic faults (enFaultNumberDiag) that raise it. The constructor fills the table through
    ''' init, and callers read it through VisibleHandsetFaults; no other code in the class adds or
    ''' removes entries. After a successful construction the table holds 82 keys and 305 diagnostic
    ''' entries in total. Lookup works by visible code only, so finding the visible code for a given
    ''' diagnostic fault means scanning each entry's AssociatedFaults. EditorBrowsableState.Always
    ''' keeps the class listed in IntelliSense.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class clsVisibleFaults
        ''' <summary>
        ''' SortedDictionary orders by the enum's numeric value. Enumerating the table therefore
        ''' yields visible faults in code order, not in the order init adds them. Keys must be
        ''' unique: a second Add with the same enVisibleFaults member throws ArgumentException, and
        ''' construction of the class fails.
        ''' </summary>
        Private dictVisibleHandsetFaults As New SortedDictionary(Of enVisibleFaults, SVisibleFault)

        ''' <summary>
        ''' Each instance builds its own full table. Changes made through one instance's
        ''' VisibleHandsetFaults do not reach another instance.
        ''' </summary>
        Public Sub New()
            ' Constructor 
            init()
        End Sub

        ''' <summary>
        ''' Every block below follows the same three steps: point lstAsso_Faults at a new list, add
        ''' that code's SDiagFault entries, then Add the key together with an SVisibleFault whose
        ''' VisibleFault field is the same enum member as the key. Key and field agree in every
        ''' block. If they ever differed, ErrorCode would report a different code from the one the
        ''' entry was looked up under. The order of the blocks has no effect on enumeration order,
        ''' but the order of Add calls inside a block fixes the index of each diagnostic fault in
        ''' that entry's list.
        ''' </summary>
        Private Sub init()
            ' This replaces the field's initial dictionary, so init always starts from an empty
            ' table. Running it a second time would discard all earlier entries rather than
            ' collide with them.
            dictVisibleHandsetFaults = New SortedDictionary(Of enVisibleFaults, SVisibleFault) ' key will be the error number
            ' The variable is only a handle for the list currently being built. Once a list has
            ' been passed to an SVisibleFault, the dictionary entry holds it, so pointing this
            ' variable at a new list leaves the entries already added untouched.
            Dim lstAsso_Faults As New List(Of SDiagFault)

            ' Each visible fault needs a fresh list. SVisibleFault keeps a reference to the list
            ' it is given, so clearing and refilling one shared list would make every entry show
            ' the last group's diagnostic faults.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Channel 1's relay and MOSFET diagnostics all show as one internal-error code for
            ' that channel. The same four-entry pattern repeats for channels 2 to 12, each under
            ' its own FLT_VIS_INTERNAL_ERROR_CHANn key. In each group, only the first and third
            ' entries carry a description.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M1, "relay fault for legacy relay-test: relay sticks in ON position ch1"))
            ' The MOSFET entry carries no text, so for channel 1, AssociatedFaults(1).Description
            ' reads Nothing, while indices 0 and 2 hold the two relay-test texts.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M1, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch1"))
            ' This is index 3, the last of the channel's four entries, so AssociatedFaults.Count
            ' is 4 for each internal-error channel code.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M1))
            ' After this Add, TryGetValue(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN1, x) returns
            ' True, and x.AssociatedFaults(0).DiagFault is FLT_RELAY_STICKS_ON_M1.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN1, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN1, lstAsso_Faults))

            ' For each channel, the M-suffix of the diagnostics, the "chN" text and the CHANn key
            ' must name the same channel. No code cross-checks them, so a mismatch would quietly
            ' file one channel's faults under another channel's code.
            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M2, "relay fault for legacy relay-test: relay sticks in ON position ch2"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M2))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M2, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch2"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M2))
            ' Channel 2's list is a separate object from channel 1's, so adding to
            ' x.AssociatedFaults for CHAN2 leaves the CHAN1 entry unchanged.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN2, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN2, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M3, "relay fault for legacy relay-test: relay sticks in ON position ch3"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M3))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M3, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch3"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M3))
            ' The relay texts differ between channels only in the trailing "chN", so code that
            ' tells channels apart by description has to parse that suffix.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN3, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN3, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M4, "relay fault for legacy relay-test: relay sticks in ON position ch4"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M4))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M4, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch4"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M4))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN4, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN4, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M5, "relay fault for legacy relay-test: relay sticks in ON position ch5"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M5))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M5, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch5"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M5))
            ' Index positions match across all twelve channels: index 0 is always the sticks-on
            ' relay fault and index 3 the relay-off-or-MOSFET fault, so the same index can be used
            ' for any CHANn entry.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN5, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN5, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M6, "relay fault for legacy relay-test: relay sticks in ON position ch6"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M6))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M6, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch6"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M6))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN6, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN6, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M7, "relay fault for legacy relay-test: relay sticks in ON position ch7"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M7))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M7, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch7"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M7))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN7, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN7, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M8, "relay fault for legacy relay-test: relay sticks in ON position ch8"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M8))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M8, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch8"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M8))
            ' The same four-entry layout continues through channel 8 with no deviation in order.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN8, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN8, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M9, "relay fault for legacy relay-test: relay sticks in ON position ch9"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M9))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M9, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch9"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M9))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN9, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN9, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M10, "relay fault for legacy relay-test: relay sticks in ON position ch10"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M10))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M10, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch10"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M10))
            ' Channels 10 to 12 follow the same pattern. Their "ch10" to "ch12" texts have two
            ' digits after "ch", so a parser must not assume a single digit.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN10, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN10, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M11, "relay fault for legacy relay-test: relay sticks in ON position ch11"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M11))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M11, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch11"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M11))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN11, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN11, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_ON_M12, "relay fault for legacy relay-test: relay sticks in ON position ch12"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOSFET_DEFECT_M12))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_M12, "digital I/O supported relay test: relay sticks in off position or no contact in on position ch12"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RELAY_OFF_OR_MOSFET_NO_CONT_M12))
            ' This completes the per-channel internal errors: 12 keys holding 48 diagnostic
            ' entries, 24 of them with text and 24 whose Description reads Nothing.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN12, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR_CHAN12, lstAsso_Faults))

            ' Short-circuit and impulse time-out on a channel share one defect code. This
            ' two-entry pattern repeats for channels 1 to 12.
            lstAsso_Faults = New List(Of SDiagFault)
            ' In each defect list, index 0 is the short-circuit fault and index 1 the impulse
            ' time-out. Both are built without text, so neither has a Description.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M1))
            ' Each FLT_VIS_DEFECT_CHANn entry ends up with AssociatedFaults.Count = 2.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN1, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN1, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M2))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M2))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN2, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN2, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M3))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M3))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN3, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN3, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M4))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M4))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN4, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN4, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M5))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M5))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN5, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN5, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M6))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M6))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN6, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN6, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M7))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M7))
            ' Same two-entry layout for channel 7. A handset showing this code cannot say whether
            ' a short-circuit or a time-out occurred; only the list can narrow it.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN7, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN7, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M8))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M8))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN8, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN8, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M9))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M9))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN9, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN9, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M10))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M10))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN10, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN10, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M11))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M11))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN11, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN11, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SC_CH_M12))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMP_TIMEOUT_M12))
            ' After channel 12 the defect codes add 12 keys and 24 diagnostic entries, none with
            ' text.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CHAN12, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CHAN12, lstAsso_Faults))

            ' Each channel's overcurrent has its own visible code, with exactly one diagnostic
            ' fault behind it, for channels 1 to 12.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Each overcurrent list holds a single entry, so AssociatedFaults(0).DiagFault
            ' identifies the cause directly, and AssociatedFaults(1) would throw
            ' ArgumentOutOfRangeException.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M1))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN1, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN1, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M2))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN2, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN2, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M3))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN3, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN3, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M4))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN4, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN4, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M5))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN5, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN5, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M6))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN6, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN6, lstAsso_Faults))

            ' The per-channel overcurrent codes are kept apart from FLT_VIS_OVERCURRENT, which is
            ' filled further down with total-current and group faults only.
            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M7))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN7, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN7, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M8))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN8, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN8, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M9))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN9, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN9, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M10))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN10, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN10, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M11))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN11, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN11, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_M12))
            ' Channel overcurrent ends at 12 keys, each with exactly one entry and no description.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN12, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_CHAN12, lstAsso_Faults))

            ' Each channel's not-connected fault has its own visible code, one diagnostic fault
            ' each, for channels 1 to 12.
            lstAsso_Faults = New List(Of SDiagFault)
            ' The not-connected fault for channel 1 is the single entry of FLT_VIS_ACT_NC_CHAN1.
            ' The key pattern uses ACT_NC, while the diagnostic name uses NC_Mn.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M1))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN1, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN1, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M2))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN2, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN2, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M3))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN3, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN3, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M4))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN4, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN4, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M5))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN5, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN5, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M6))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN6, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN6, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M7))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN7, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN7, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M8))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN8, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN8, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M9))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN9, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN9, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M10))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN10, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN10, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M11))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN11, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN11, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_NC_M12))
            ' The not-connected block ends here with 12 one-entry keys. Up to this point the table
            ' holds 48 keys and 96 diagnostic entries.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_NC_CHAN12, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_NC_CHAN12, lstAsso_Faults))

            ' Only groups 1 to 7 get their own overcurrent code. Groups 8 to 12 are folded into
            ' FLT_VIS_OVERCURRENT further down, together with the total-current cutoff.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Each group code holds one entry. No key in this block carries FLT_OVERCURRENT_G8 to
            ' G12, so a lookup for those diagnostics has to look inside FLT_VIS_OVERCURRENT.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G1))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP1, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP1, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G2))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP2, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP2, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G3))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP3, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP3, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G4))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP4, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP4, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G5))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP5, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP5, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G6))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP6, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP6, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G7))
            ' Group 7 is the last group with its own overcurrent key. This block adds 7 keys.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP7, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_GRP7, lstAsso_Faults))

            ' Only groups 1 to 5 get their own synchronisation code. Groups 6 to 12 go under
            ' FLT_VIS_NOT_DISPLAYED1 further down.
            lstAsso_Faults = New List(Of SDiagFault)
            ' The five synchronisation lists for groups 1 to 5 are built without text, unlike the
            ' group 6 to 12 entries further down, which each carry a description.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G1))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_SYNC_GRP1, New SVisibleFault(enVisibleFaults.FLT_VIS_SYNC_GRP1, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G2))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_SYNC_GRP2, New SVisibleFault(enVisibleFaults.FLT_VIS_SYNC_GRP2, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G3))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_SYNC_GRP3, New SVisibleFault(enVisibleFaults.FLT_VIS_SYNC_GRP3, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G4))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_SYNC_GRP4, New SVisibleFault(enVisibleFaults.FLT_VIS_SYNC_GRP4, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G5))
            ' The synchronisation block adds 5 keys, bringing the count of keys in this style to
            ' 60 before the shared codes start.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_SYNC_GRP5, New SVisibleFault(enVisibleFaults.FLT_VIS_SYNC_GRP5, lstAsso_Faults))

            ' Cut-offs for all 12 channels, all 12 groups, both LCDATA inputs and the lower safety
            ' switch of every channel share this one collision-protection code. The handset code
            ' alone cannot tell which of these 38 sources tripped; only the diagnostic list
            ' separates them.
            lstAsso_Faults = New List(Of SDiagFault)
            ' The list layout is fixed by the order of these Adds: indices 0 to 11 are the channel
            ' cut-offs M1 to M12, 12 to 23 are the group cut-offs, 24 and 25 are the LCDATA
            ' inputs, and 26 to 37 are the lower safety switches.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M2))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M3))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M4))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M5))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M6))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M7))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M8))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M9))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M10))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M11))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_M12))
            ' A group cut-off Gn sits at index 11 + n. For example, FLT_ISP_CUTOFF_G2 is at index
            ' 13.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G2))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G3))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G4))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G5))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G6))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G7))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G8))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G9))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G10))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G11))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_G12))
            ' The two LCDATA inputs sit at indices 24 and 25, between the group cut-offs and the
            ' safety switches.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_LCDATA_AN1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CUTOFF_LCDATA_AN2))
            ' The lower safety switch for channel n sits at index 25 + n, so M1 is at 26 and M12
            ' at 37, the final entry.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M2))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M3))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M4))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M5))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M6))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M7))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M8))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M9))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M10))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M11))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SFTYSWITCH_LOWER_M12))
            ' None of the 38 entries carries text, so a display of this code can only name a
            ' source by its enum member, not by a description.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_COLLISION_PROTECTION, New SVisibleFault(enVisibleFaults.FLT_VIS_COLLISION_PROTECTION, lstAsso_Faults))

            ' An actuator change on any of the 12 channels shows as a single shared code. The
            ' per-channel description is the only place the channel is named.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Channel n sits at index n - 1, and its text is "actuator changed chN". For example,
            ' index 4 holds FLT_RESDET_M5 with "actuator changed ch5".
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M1, "actuator changed ch1"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M2, "actuator changed ch2"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M3, "actuator changed ch3"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M4, "actuator changed ch4"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M5, "actuator changed ch5"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M6, "actuator changed ch6"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M7, "actuator changed ch7"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M8, "actuator changed ch8"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M9, "actuator changed ch9"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M10, "actuator changed ch10"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M11, "actuator changed ch11"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RESDET_M12, "actuator changed ch12"))
            ' FLT_VIS_ACT_CHG ends with 12 entries, all with descriptions.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACT_CHG, New SVisibleFault(enVisibleFaults.FLT_VIS_ACT_CHG, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            ' The total-current cutoff, overcurrent in groups 8 to 12 and the power-output stop
            ' all share FLT_VIS_OVERCURRENT. These entries are separate from the per-channel and
            ' per-group overcurrent codes above.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_TOTCURRENT_CUTOFF, "total-current cutoff"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G8, "overcurrent grp8"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G9, "overcurrent grp9"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G10, "overcurrent grp10"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G11, "overcurrent grp11"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERCURRENT_G12, "overcurrent grp12"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOTMGMT_POCTL, "stop due to power-output control"))
            ' Each of the seven entries has its own text, so this shared code can be broken down
            ' for display from Description alone.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            ' The squeeze line and a missing logic-connector device both surface as the same
            ' device-or-cable code.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SQUEEZELINE))
            ' The logic-connector fault is index 1, after the squeeze line at index 0. Neither
            ' entry carries text.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_DEVICE_NC_LOGIC_CONNECTOR_DATA))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEVICE_OR_CABLE_NC, New SVisibleFault(enVisibleFaults.FLT_VIS_DEVICE_OR_CABLE_NC, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            ' Authentication failure is a single-entry code with no description.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_AUTHENTICATION))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_AUTHENTICATION_FAILED, New SVisibleFault(enVisibleFaults.FLT_VIS_AUTHENTICATION_FAILED, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            ' This is the one single-entry code in the general section, apart from the control-box
            ' codes, that carries a description.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OCSC_DRIVING_ANY, "overcurrent or short-circuit while driving on any channel"))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_OVERCURRENT_OR_SHORT_CIRCUIT, New SVisibleFault(enVisibleFaults.FLT_VIS_OVERCURRENT_OR_SHORT_CIRCUIT, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            ' A single diagnostic with no text. The low-voltage code is unrelated to
            ' FLT_VIS_BATTERY_LOW, which has its own key further down.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_VOLTAGE_TOO_LOW))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_VOLTAGE_TOO_LOW, New SVisibleFault(enVisibleFaults.FLT_VIS_VOLTAGE_TOO_LOW, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            ' The high-voltage key is fed by FLT_SELV. This line is the only link between that
            ' diagnostic and the visible code, so renaming either enum member must keep this
            ' pairing.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SELV))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_VOLTAGE_TOO_HIGH, New SVisibleFault(enVisibleFaults.FLT_VIS_VOLTAGE_TOO_HIGH, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            ' The battery-low code holds one entry and no description.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_BATTERY_LOW))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_BATTERY_LOW, New SVisibleFault(enVisibleFaults.FLT_VIS_BATTERY_LOW, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            ' The battery-not-connected key uses the diagnostic FLT_BATTERY_NC, the same NC style
            ' as the channel not-connected faults but a separate key.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_BATTERY_NC))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_BATTERY_NOT_CONNECTED, New SVisibleFault(enVisibleFaults.FLT_VIS_BATTERY_NOT_CONNECTED, lstAsso_Faults))

            ' Configuration changes in any of the 12 groups, plus an invalid configuration, share
            ' one code. These are 13 entries in total.
            lstAsso_Faults = New List(Of SDiagFault)
            ' A group's config-changed fault Gn sits at index n - 1, so G1 is at 0 and G12 is at
            ' 11.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G2))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G3))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G4))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G5))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G6))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G7))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G8))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G9))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G10))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G11))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_CHANGED_G12))
            ' The invalid-configuration fault comes last, at index 12, after all group entries.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ACTUATOR_CONFIG_INVALID))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_ACTUATOR_CONFIG_CHANGED, New SVisibleFault(enVisibleFaults.FLT_VIS_ACTUATOR_CONFIG_CHANGED, lstAsso_Faults))

            ' This covers the same 12 channels, 12 groups and two LCDATA inputs as collision
            ' protection, but for configuration faults. There are no safety-switch entries here,
            ' so it has 26 entries where the cut-off list has 38.
            lstAsso_Faults = New List(Of SDiagFault)
            ' The layout matches the first 26 entries of the cut-off list: Mn at n - 1, Gn at 11 +
            ' n, LCDATA at 24 and 25. Index i below 26 names the same source in both lists.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M2))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M3))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M4))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M5))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M6))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M7))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M8))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M9))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M10))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M11))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_M12))
            ' The group configuration faults start at index 12. For example, FLT_ISP_CONFIG_G5 is
            ' at index 16.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G2))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G3))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G4))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G5))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G6))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G7))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G8))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G9))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G10))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G11))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_G12))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_LCDATA_AN1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ISP_CONFIG_LCDATA_AN2))
            ' Indices 26 and up do not exist here. Code that reuses a cut-off index of 26 to 37 on
            ' this list would throw.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_COLLISION_PROTECTION_CONFIG, New SVisibleFault(enVisibleFaults.FLT_VIS_COLLISION_PROTECTION_CONFIG, lstAsso_Faults))

            ' Switch-or-position faults for groups 1 to 12 have their own code, kept apart from
            ' the switch-only faults in the next block.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Group n sits at index n - 1, for a count of 12, none with text.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G2))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G3))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G4))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G5))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G6))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G7))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G8))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G9))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G10))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G11))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_OR_POS_G12))
            ' This key is distinct from FLT_VIS_RST_SWITCH, so a switch-or-position fault in group
            ' 3 and a switch-only fault in group 3 show as different handset codes.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_RST_SWITCH_OR_POS, New SVisibleFault(enVisibleFaults.FLT_VIS_RST_SWITCH_OR_POS, lstAsso_Faults))

            ' Switch-only faults for groups 1 to 12. This is a separate visible code from the
            ' switch-or-position block above, although it covers the same groups.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Indices line up with the block above: index i in either list refers to group i + 1.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G1))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G2))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G3))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G4))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G5))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G6))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G7))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G8))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G9))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G10))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G11))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_RST_SWITCH_G12))
            ' Switch-only faults close with 12 entries and no descriptions.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_RST_SWITCH, New SVisibleFault(enVisibleFaults.FLT_VIS_RST_SWITCH, lstAsso_Faults))

            ' Memory CRC, hardware initialisation, reset, supply, oscillator and assertion faults
            ' all collapse into one general internal error. It is separate from the per-channel
            ' internal errors at the top of init.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Index order is CRC faults at 0 to 1, the power-fail save error at 2, the
            ' hardware-init faults at 3 to 6, the resets at 7 to 8, then supply, oscillator,
            ' charge pump and assert at 9 to 12.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_CRC_FLASH))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_CRC_EEPROM))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_POWERFAIL_SAVEDATA_ERR))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_HWINIT))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_HANDSETDRV_HWINIT))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_IMPDETDRV_HWINIT))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_MOTDRV_HWINIT))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_WATCHDOG_RESET))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_TASK_LIFE_CONTROL_RESET))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_VCC_LOW))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OSCILLATION_STOP))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_CHARGE_PUMP_VOLT))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ASSERT))
            ' FLT_VIS_INTERNAL_ERROR holds 13 entries, none with text.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_INTERNAL_ERROR, New SVisibleFault(enVisibleFaults.FLT_VIS_INTERNAL_ERROR, lstAsso_Faults))

            ' Each cascaded control box from 2 to 4 has its own visible code, with one diagnostic
            ' fault behind it.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Codes exist for boxes 2, 3 and 4 only; init adds no key for a box 1. Each list holds
            ' one entry with a description naming the box.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_DEFECT_CB2, "fault reported by cascaded control box 2"))
            ' The box number appears in the key name, the diagnostic name and the description, and
            ' all three must agree.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CB2, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CB2, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_DEFECT_CB3, "fault reported by cascaded control box 3"))
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CB3, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CB3, lstAsso_Faults))

            lstAsso_Faults = New List(Of SDiagFault)
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_DEFECT_CB4, "fault reported by cascaded control box 4"))
            ' Box 4 is the last per-box code. Problems not tied to one box go to FLT_VIS_CAS_ERROR
            ' below.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_DEFECT_CB4, New SVisibleFault(enVisibleFaults.FLT_VIS_DEFECT_CB4, lstAsso_Faults))

            ' Cascading faults that are not tied to a single box share one code: too many slaves,
            ' lost communication and a failed parameter check.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Index 0 is too many slaves, 1 is lost communication and 2 is the parameter check.
            ' Each text starts with the same "general cascading problems:" prefix, so the specific
            ' cause follows the colon.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_TOO_MANY_SLAVES, "general cascading problems: too many slaves found"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_COMLOST, "general cascading problems: Communication Lost"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_CAS_PARAM_CHECK, "general cascading problems: incompatible firmware/cascading revision"))
            ' FLT_VIS_CAS_ERROR ends with three described entries.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_CAS_ERROR, New SVisibleFault(enVisibleFaults.FLT_VIS_CAS_ERROR, lstAsso_Faults))

            ' Temperature and duty-cycle faults map to FLT_VIS_HOT, which ErrorCode renders as
            ' "HOT" rather than as an E number.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Indices 0 to 3 are the four over-temperature faults and 4 to 6 are the duty-cycle
            ' faults, giving 7 entries, none with text.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERTEMP_MOSFET))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERTEMP_RECTIFIER))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERTEMP_MOTOR))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_OVERTEMP_POWERSUPPLY))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_DUTYCYCLE))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_DUTYCYCLE_DRIVING))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_DUTYCYCLE_WELLNESS))
            ' The rendered text for this key depends on where FLT_VIS_HOT sits numerically, which
            ' is decided in ErrorCode, not here.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_HOT, New SVisibleFault(enVisibleFaults.FLT_VIS_HOT, lstAsso_Faults))

            ' Synchronisation loss for groups 6 to 12 is kept in the table under
            ' FLT_VIS_NOT_DISPLAYED1. Its ErrorCode reads "NOT DISPLAYED" only while that enum
            ' value lies outside 0..99 and differs from FLT_VIS_HOT.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Group n sits at index n - 6, so G6 is at 0 and G12 is at 6. Each entry carries its
            ' own text, unlike the group 1 to 5 sync codes above.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G6, "synchronization lost grp6"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G7, "synchronization lost grp7"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G8, "synchronization lost grp8"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G9, "synchronization lost grp9"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G10, "synchronization lost grp10"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G11, "synchronization lost grp11"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_SYNC_G12, "synchronization lost grp12"))
            ' A caller that shows only E numbers and "HOT" can still reach these seven faults
            ' through the table, because they are stored like any other entry.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_NOT_DISPLAYED1, New SVisibleFault(enVisibleFaults.FLT_VIS_NOT_DISPLAYED1, lstAsso_Faults))

            ' This holds 36 entries in a fixed order: lower limit switches for channels 1 to 12,
            ' then upper limit switches for channels 1 to 12, then undercurrent for channels 1 to
            ' 12. Code that indexes AssociatedFaults by position relies on that order.
            lstAsso_Faults = New List(Of SDiagFault)
            ' Lower limit switch Mn sits at index n - 1.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M1, "lower limit-switch event ch1"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M2, "lower limit-switch event ch2"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M3, "lower limit-switch event ch3"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M4, "lower limit-switch event ch4"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M5, "lower limit-switch event ch5"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M6, "lower limit-switch event ch6"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M7, "lower limit-switch event ch7"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M8, "lower limit-switch event ch8"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M9, "lower limit-switch event ch9"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M10, "lower limit-switch event ch10"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M11, "lower limit-switch event ch11"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_LOWER_M12, "lower limit-switch event ch12"))
            ' Upper limit switch Mn sits at index 11 + n. For example, upper channel 3 is index
            ' 14.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M1, "upper limit-switch event ch1"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M2, "upper limit-switch event ch2"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M3, "upper limit-switch event ch3"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M4, "upper limit-switch event ch4"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M5, "upper limit-switch event ch5"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M6, "upper limit-switch event ch6"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M7, "upper limit-switch event ch7"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M8, "upper limit-switch event ch8"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M9, "upper limit-switch event ch9"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M10, "upper limit-switch event ch10"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M11, "upper limit-switch event ch11"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_ENDSWTCH_UPPER_M12, "upper limit-switch event ch12"))
            ' Undercurrent Mn sits at index 23 + n. For example, channel 12 is index 35, the final
            ' entry.
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M1, "undercurrent ch1"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M2, "undercurrent ch2"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M3, "undercurrent ch3"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M4, "undercurrent ch4"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M5, "undercurrent ch5"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M6, "undercurrent ch6"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M7, "undercurrent ch7"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M8, "undercurrent ch8"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M9, "undercurrent ch9"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M10, "undercurrent ch10"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M11, "undercurrent ch11"))
            lstAsso_Faults.Add(New SDiagFault(enFaultNumberDiag.FLT_UNDERCURRENT_M12, "undercurrent ch12"))
            ' This is the last Add. Every entry in this list carries a description, and the key
            ' holds the largest list in the table, 36 entries.
            dictVisibleHandsetFaults.Add(enVisibleFaults.FLT_VIS_NOT_DISPLAYED2, New SVisibleFault(enVisibleFaults.FLT_VIS_NOT_DISPLAYED2, lstAsso_Faults))
        End Sub

        ''' <summary>
        ''' This hands out the live dictionary, not a copy. ReadOnly only stops callers from
        ''' replacing the reference itself. Any Add, Remove or change to an entry's list made by one
        ''' caller is seen by every later reader of this instance.
        ''' </summary>
        Public ReadOnly Property VisibleHandsetFaults() As SortedDictionary(Of enVisibleFaults, SVisibleFault)
            Get
                ' init runs only from New and is private, so this reference does not change after
                ' construction, and a caller may keep it instead of reading the property again.
                Return dictVisibleHandsetFaults
            End Get
        End Property

        ''' <summary>
        ''' Entries are stored by value inside List(Of SDiagFault). To change one, read list(i) into
        ''' a variable, change it, and assign it back to list(i). Changing a copy leaves the stored
        ''' entry as it was.
        ''' </summary>
        Public Structure SDiagFault
            ''' <summary>
            ''' This public field can be set directly. A default SDiagFault holds the enum's zero
            ''' member here.
            ''' </summary>
            Public DiagFault As enFaultNumberDiag                 ' Diagnostic error number
            ''' <summary>
            ''' This backing field starts as Nothing and is written only through the Description
            ''' setter.
            ''' </summary>
            Private sDescription As String
            ''' <summary>
            ''' This reads as Nothing when the fault was built with the one-argument constructor.
            ''' The setter's Nothing-to-"" conversion only runs on assignment, so callers that
            ''' concatenate or compare must allow for Nothing.
            ''' </summary>
            Public Property Description() As String
                Get
                    ' The getter returns the field as stored and does no conversion of its own.
                    Return sDescription
                End Get
                Set(ByVal NewDescription As String)
                    ' Any assignment, including one from the two-argument constructor with a
                    ' Nothing argument, stores "" instead. After a set, the getter never returns
                    ' Nothing.
                    If NewDescription Is Nothing Then NewDescription = ""
                    ' The field is assigned only from this setter, so once any set has run, it
                    ' holds a non-Nothing string.
                    sDescription = NewDescription
                End Set
            End Property


            ''' <summary>
            ''' This leaves Description unassigned, so reading it returns Nothing, not "". Most
            ''' entries in init are built this way.
            ''' </summary>
            Public Sub New(ByVal oDiagFault As enFaultNumberDiag)
                ' The With block assigns only DiagFault. sDescription keeps its default of Nothing
                ' because a structure constructor leaves unassigned fields at their default
                ' values.
                With Me
                    DiagFault = oDiagFault
                End With
            End Sub
            ''' <summary>
            ''' This goes through the Description property rather than the field, so a Nothing
            ''' argument is stored as "".
            ''' </summary>
            Public Sub New(ByVal oDiagFault As enFaultNumberDiag, ByVal sDescription As String)
                With Me
                    DiagFault = oDiagFault
                    ' The parameter is named sDescription, like the private field, and hides it
                    ' inside this constructor. The right-hand side is therefore the argument, and
                    ' the field is reached only through the property.
                    Description = sDescription
                End With
            End Sub
        End Structure

        ''' <summary>
        ''' This is a value type. Reading an entry from VisibleHandsetFaults yields a copy, so
        ''' setting Description or reassigning AssociatedFaults on that copy leaves the stored entry
        ''' unchanged unless it is written back through the indexer. The list that AssociatedFaults
        ''' points to is shared, though, so adding to or removing from it does change what the table
        ''' holds.
        ''' </summary>
        Public Structure SVisibleFault
            ''' <summary>
            ''' This public field holds the same enum member as the dictionary key in every entry
            ''' built by init. ErrorCode reads this field, not the key.
            ''' </summary>
            Public VisibleFault As enVisibleFaults                                   ' VisibleFaults number
            ''' <summary>
            ''' A default-initialised SVisibleFault has AssociatedFaults = Nothing and VisibleFault
            ''' equal to the enum's zero value. TryGetValue on a missing key returns exactly that,
            ''' and its ErrorCode then reads "E0". Test the TryGetValue result before using the
            ''' entry.
            ''' </summary>
            Public AssociatedFaults As List(Of SDiagFault)                          ' more than one
            ''' <summary>
            ''' The backing field starts as Nothing, because the constructors that init uses never
            ''' assign it.
            ''' </summary>
            Private sDescription As String
            ''' <summary>
            ''' Every entry in init is built with the two-argument constructor, so each Description
            ''' here returns Nothing until a caller sets it on the stored entry. Setting it on a
            ''' copy has no effect on the stored entry.
            ''' </summary>
            Public Property Description() As String
                Get
                    ' The getter does no conversion and returns Nothing or whatever the setter
                    ' stored.
                    Return sDescription
                End Get
                Set(ByVal NewDescription As String)
                    ' This applies the same Nothing-to-"" rule as SDiagFault.Description.
                    If NewDescription Is Nothing Then NewDescription = ""
                    sDescription = NewDescription
                End Set
            End Property

            ''' <summary>
            ''' The code text is worked out from VisibleFault on every read and is not cached, so
            ''' assigning VisibleFault changes the next result at once.
            ''' </summary>
            Public ReadOnly Property ErrorCode() As String
                Get
                    Dim sErrorCode As String
                    ' The 0..99 test runs before the HOT test, so FLT_VIS_HOT reads "HOT" only
                    ' while its enum value lies outside 0..99. A value inside that range would
                    ' come out as an "E" code. There is no zero padding: a value of 7 gives "E7",
                    ' 42 gives "E42", and 0 gives "E0". `And` evaluates both comparisons, but both
                    ' are plain casts, so nothing depends on short-circuiting.
                    If CInt(VisibleFault) >= 0 And CInt(VisibleFault) <= 99 Then
                        ' Because the value is 0 to 99, ToString yields one or two plain digits
                        ' with no sign or separator.
                        sErrorCode = "E" & CInt(VisibleFault).ToString
                    ElseIf VisibleFault = enVisibleFaults.FLT_VIS_HOT Then
                        ' This branch is reached only when the value is outside 0 to 99, so "HOT"
                        ' never replaces an E number.
                        sErrorCode = "HOT"
                    Else
                        ' Every value below 0 or above 99, other than FLT_VIS_HOT, lands here. An
                        ' enum member meant to appear on the handset as an E number therefore has
                        ' to be numbered 0..99.
                        sErrorCode = "NOT DISPLAYED"
                    End If
                    ' Assigning to the property name inside its own Get sets the return value in
                    ' VB. It does not call the property again.
                    ErrorCode = sErrorCode
                End Get
            End Property

            ''' <summary>
            ''' This stores the caller's list reference as it is, without copying. Later changes to
            ''' that list show up in this fault. The order of AssociatedFaults is the order in which
            ''' the entries were added.
            ''' </summary>
            Public Sub New(ByVal oVisibleFault As enVisibleFaults, ByVal lstAssociatedFaults As List(Of SDiagFault))
                ' With Me writes straight to this instance's fields during construction.
                ' Description is not touched and stays Nothing.
                With Me
                    VisibleFault = oVisibleFault
                    ' The same list object becomes reachable from both the caller's variable and
                    ' this field. In init, the caller's variable is pointed at a new list right
                    ' afterwards, so only the entry keeps this one.
                    AssociatedFaults = lstAssociatedFaults
                End With
            End Sub

            ''' <summary>
            ''' Description is set through the property, so a Nothing argument is stored as "".
            ''' </summary>
            Public Sub New(ByVal oVisibleFault As enVisibleFaults, ByVal lstAssociatedFaults As List(Of SDiagFault), ByVal sDescription As String)
                With Me
                    VisibleFault = oVisibleFault
                    AssociatedFaults = lstAssociatedFaults
                    ' As in SDiagFault, the parameter sDescription hides the field of the same
                    ' name, so this line passes the argument through the setter.
                    Description = sDescription
                End With
            End Sub
        End Structure

    End Class

#End Region


End Namespace
