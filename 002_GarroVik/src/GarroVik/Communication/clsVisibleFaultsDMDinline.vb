' Builds the fixed table of visible faults for one drive variant, keyed by fault code, in place of
' the inherited one. The constructor calls the overridden init. init replaces the inherited
' dictVisibleHandsetFaults with a new SortedDictionary and adds nineteen entries to it. Each entry
' pairs an enum code with a kind (ERROR or BUSY), four text fields and a two-item list that
' repeats the fault's title for the DMUIB and DMUIC types. Because the dictionary is sorted,
' enumerating it yields keys in ascending enum order, whatever order the Add calls below run in.
Option Strict Off
Option Explicit On


Namespace GarroVik.Communication
''' <summary>
''' EditorBrowsableState.Always keeps the class listed in IntelliSense for code that references this
''' assembly; it has no effect at run time.
''' </summary>
<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)> _
Public Class clsVisibleFaultsDMDinline
    Inherits clsVisibleFaultsDynamicMotion


    '======================================================================
    ' C O N S T R U C T O R
    '----------------------------------------------------------------------

    ''' <summary>
    ''' Loads list of predefined faults and properties.
    ''' </summary>
    Sub New()
        ' This call runs only after the base constructor has finished, so whatever the base class
        ' set up is already in place and the dictionary built here is what callers see afterwards.
        ' Because init is overridable, a class deriving from this one that overrides init would
        ' have its own version run at this point instead.
        init()
    End Sub

    ''' <summary>
    ''' Loads list of predefined faults and properties.
    ''' </summary>
    Protected Overrides Sub init()


        ' A fresh dictionary is assigned rather than added to, so running init again rebuilds the
        ' table instead of failing. SortedDictionary.Add throws ArgumentException for a key
        ' already present, so each enum code may be added only once per run. Reading a code that
        ' is not added below through the indexer throws KeyNotFoundException, while TryGetValue
        ' returns False.
        dictVisibleHandsetFaults = New SortedDictionary(Of enVisibleFaultsDynamicMotion, SDiagFaultDynamicMotion)

        'ERR_03 VS – Overvoltage**
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaults As New List(Of SVisibleFaultDynamicMotion)

        ' This variable is reused for ERR_5 below. That works because it is reassigned to a new
        ' list first, so the ERR_5 items never land in the list handed to the ERR_3 entry. Calling
        ' Clear there instead would empty that list.
        _lVisibleFaults = New List(Of SVisibleFaultDynamicMotion)
        ' Every fault in this table lists the DMUIB type first and DMUIC second, each with the
        ' same text as the fault title. Code that walks the list therefore sees exactly two items
        ' in that order.
        _lVisibleFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_3, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "VS Over Voltage"))
        _lVisibleFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_3, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "VS Over Voltage"))

        ' Arguments run: code, kind, title, cause, drive reaction, remedy, visible list. The code
        ' passed inside the entry must match the dictionary key, or a lookup by key and the
        ' entry's own code would disagree. ERR_3 is an ERROR kind whose reaction is Deceleration
        ' rather than a stop.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_3, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_3, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "VS Over Voltage", _
                                                                                        "VS voltage exceeds limit", _
                                                                                        "Deceleration", _
                                                                                        "Release button, try again", _
                                                                                        _lVisibleFaults))

        'ERR_05 ISP (Current Spike Peak threshold exceeded) – Collision
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        _lVisibleFaults = New List(Of SVisibleFaultDynamicMotion)
        ' Same two-type pattern as ERR_3, with the short title ISP (Collision) on both items.
        _lVisibleFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_5, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "ISP (Collision)"))
        _lVisibleFaults.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_5, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "ISP (Collision)"))

        ' ERR_5 is the first BUSY kind. In this table only ERR_5, ERR_9 and ERR_10 use BUSY, and
        ' every other code uses ERROR, so code that branches on EType treats these three apart.
        ' Its reaction is the only one that pairs a hard stop with driving back.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_5, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_5, SDiagFaultDynamicMotion.EType.BUSY, _
                                                                              "ISP (Collision)", _
                                                                              "External sensor, or strain gauge sensor, or motor current evaluation signaled a collision event", _
                                                                              "Hard Stop + Drive Back", _
                                                                              "Release button, try again", _
                                                                              _lVisibleFaults))

        'ERR_09 Temporal Load (Duty Cycle High threshold exceeded)
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER9 As List(Of SVisibleFaultDynamicMotion)

        ' From here on each fault has its own named list variable, so no list object is shared
        ' between two entries.
        _lVisibleFaultsER9 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER9.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_9, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Driving Duty Cycle"))
        _lVisibleFaultsER9.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_9, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Driving Duty Cycle"))

        ' A BUSY kind whose reaction lets the current movement finish and whose remedy is to wait
        ' a parameterised time. ERR_26 further down carries the same reaction and remedy texts but
        ' is an ERROR kind, so EType, not the text, separates them.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_9, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_9, SDiagFaultDynamicMotion.EType.BUSY, _
                                                                                         "Driving Duty Cycle", _
                                                                                         "Operating time (movement) exceeds parameterized limit", _
                                                                                         "Active movement can be finished", _
                                                                                         "Wait parameterized time, try again", _
                                                                                         _lVisibleFaultsER9))

        'ERR_010 MCD Overtemperature
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER10 As List(Of SVisibleFaultDynamicMotion)

        ' Two items, DMUIB then DMUIC, both titled MCD Overtemperature.
        _lVisibleFaultsER10 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER10.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_10, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "MCD Overtemperature"))
        _lVisibleFaultsER10.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_10, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "MCD Overtemperature"))

        ' The third and last BUSY entry. Its remedy text matches ERR_29's word for word, yet
        ' ERR_29 is ERROR. Code that needs to tell them apart must use the key or EType, not the
        ' remedy string.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_10, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_10, SDiagFaultDynamicMotion.EType.BUSY, _
                                                                                        "MCD Overtemperature", _
                                                                                        "MCD temperature sensor or µC temperature sensor overshoots parameterized temperature limits", _
                                                                                        "Deceleration", _
                                                                                         "Cool down electronic, try again", _
                                                                                        _lVisibleFaultsER10))

        'ERR_011 Cannot follow (movement)
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER11 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_11 in the usual DMUIB, DMUIC order.
        _lVisibleFaultsER11 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER11.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_11, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Cannot Follow (Movement)"))
        _lVisibleFaultsER11.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_11, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Cannot Follow (Movement)"))

        ' An ERROR kind with Hard Stop as its reaction. Most ERROR entries pair it with the same
        ' release-and-retry remedy.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_11, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_11, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Cannot Follow (Movement)", _
                                                                                        "Desired speed/acceleration cannot be achieved.", _
                                                                                        "Hard Stop", _
                                                                                        "Release button, try again", _
                                                                                        _lVisibleFaultsER11))

        'ERR_012 Power Stage Overcurrent
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER12 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_12, both titled Power Stage Overcurrent.
        _lVisibleFaultsER12 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER12.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_12, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Power Stage Overcurrent"))
        _lVisibleFaultsER12.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_12, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Power Stage Overcurrent"))

        ' An ERROR kind with a Hard Stop reaction. Apart from the code and title, it differs from
        ' ERR_11 only in its cause text.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_12, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_12, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Power Stage Overcurrent", _
                                                                                        "MOSFET current(s) exceed configured limits.", _
                                                                                        "Hard Stop", _
                                                                                        "Release button, try again", _
                                                                                        _lVisibleFaultsER12))

        'ERR_013 VS Undervoltage
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER13 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_13, titled VS Under Voltage like ERR_3's over-voltage pair.
        _lVisibleFaultsER13 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER13.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_13, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "VS Under Voltage"))
        _lVisibleFaultsER13.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_13, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "VS Under Voltage"))

        ' The remedy is two steps joined by vbNewLine, which is a carriage return plus line feed.
        ' Splitting it on vbNewLine gives release and retry, then power cycle. A single-line
        ' display has to allow for the break.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_13, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_13, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "VS Under Voltage", _
                                                                                        "VS voltage deceeds minimal required operating voltage for the microcontroller", _
                                                                                        "Hard Stop", _
                                                                                        "Release Button, try again" & vbNewLine & "Power Cycle", _
                                                                                        _lVisibleFaultsER13))

        'ERR_014 Out of Sync (Simultanious Movement)
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER14 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_14 with the short title Out Of Sync.
        _lVisibleFaultsER14 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER14.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_14, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Out Of Sync"))
        _lVisibleFaultsER14.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_14, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Out Of Sync"))

        ' The remedy splits on vbNewLine into three steps: release and retry, power cycle, then
        ' reference movement. This is the only entry here with three lines.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_14, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_14, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                         "Out Of Sync", _
                                                                                         "If position difference within the system of local position of one or more drives exceeds parameterized limit", _
                                                                                         "Hard Stop", _
                                                                                         "Release Button, try again" & vbNewLine & "Power Cycle" & vbNewLine & "Reference movement", _
                                                                                         _lVisibleFaultsER14))

        'ERR_015 Strain Gauge
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER15 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_15, both titled Strain Gauge.
        _lVisibleFaultsER15 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER15.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_15, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Strain Gauge"))
        _lVisibleFaultsER15.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_15, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Strain Gauge"))

        ' The reaction is Deceleration although the kind is ERROR, which shows that the reaction
        ' text and EType vary independently. ERR_3 has the same pairing.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_15, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_15, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Strain Gauge", _
                                                                                        "Strain gauge signal saturates: broken sensor or wires", _
                                                                                        "Deceleration", _
                                                                                        "Release Button, try again", _
                                                                                        _lVisibleFaultsER15))

        'ERR_017 Pairing (Wedding Sequence)
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER17 As List(Of SVisibleFaultDynamicMotion)

        ' The list items carry the plain title, without the extra character appended to the entry
        ' title below.
        _lVisibleFaultsER17 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER17.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_17, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Pairing (Wedding Sequence)"))
        _lVisibleFaultsER17.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_17, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Pairing (Wedding Sequence)"))

        ' ChrW(160), a non-breaking space, is appended to this title only. That makes it one
        ' character longer than the DMUIB/DMUIC text, so an exact equality test between title and
        ' list text fails for this code alone. String.Trim treats the character as white space and
        ' removes it.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_17, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_17, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Pairing (Wedding Sequence)" & ChrW(160), _
                                                                                        "Pairing error. Bus communication error between drives of a compound", _
                                                                                        "Cannot happen during movement", _
                                                                                        "Power Cycle and/or S0", _
                                                                                        _lVisibleFaultsER17))

        'ERR_018 Nodes Incompatible (Wedding sequence)
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER18 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_18, both with the full Wedding Sequence title.
        _lVisibleFaultsER18 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER18.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_18, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Nodes Incompatible (Wedding Sequence)"))
        _lVisibleFaultsER18.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_18, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Nodes Incompatible (Wedding Sequence)"))

        ' The reaction text Cannot happen during movement is shared with ERR_17, ERR_19 and
        ' ERR_29. Here the remedy gives its alternatives on one line, joined by and/or rather than
        ' vbNewLine.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_18, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_18, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Nodes Incompatible (Wedding Sequence)", _
                                                                                        "Parameterization and/or firmware version of drives within a compound are not compatible", _
                                                                                        "Cannot happen during movement", _
                                                                                        "Compatible parameterization and/or firmware and/or S0", _
                                                                                        _lVisibleFaultsER18))

        'ERR_019 Wrong Number of Drives (Wedding Sequence)
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER19 As List(Of SVisibleFaultDynamicMotion)

        ' The list items say Wrong Number of Drives without the Wedding Sequence suffix that the
        ' section comment carries.
        _lVisibleFaultsER19 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER19.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_19, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Wrong Number of Drives"))
        _lVisibleFaultsER19.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_19, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Wrong Number of Drives"))

        ' An ERROR kind whose reaction and remedy both refer to a state checked outside movement.
        ' The remedy is a condition to satisfy rather than an action to retry.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_19, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_19, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Wrong Number of Drives", _
                                                                                        "Desired number of drives (according parameter) does not match with number of drives within the setup", _
                                                                                        "Cannot happen during movement", _
                                                                                        "Number of drives in the setup has to match with desired/parameterized number of drives", _
                                                                                        _lVisibleFaultsER19))

        'ERR_020 Motor short circuit / Open load
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER20 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_20 with the combined short-circuit / open-load title.
        _lVisibleFaultsER20 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER20.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_20, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor short circuit / Open Load"))
        _lVisibleFaultsER20.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_20, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor short circuit / Open Load"))

        ' The reaction says movement cannot be initiated, and the remedy is again a condition
        ' rather than an action. The cause is one long line with no vbNewLine.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_20, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_20, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Motor short circuit / Open Load", _
                                                                                        "Short circuit and/or open load detection of the microcontroller-internal detection mechanism triggered (short circuit or open load on at least one of the 3 phases of the motor)", _
                                                                                        "Movement cannot be initiated", _
                                                                                        "No short circuit nor open load on the three phases of the motor", _
                                                                                        _lVisibleFaultsER20))

        'ERR_021 Critical FW Condition (SafeState)
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER21 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_21, both titled Critical FW Condition (SafeState).
        _lVisibleFaultsER21 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER21.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_21, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Critical FW Condition (SafeState)"))
        _lVisibleFaultsER21.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_21, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Critical FW Condition (SafeState)"))

        ' This cause text is the longest in the table, a comma-separated list inside parentheses
        ' on one line, so width-limited displays must wrap or cut it. The remedy likewise packs
        ' three actions into one comma-separated line.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_21, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_21, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Critical FW Condition (SafeState)", _
                                                                                        "A critical condition prevents correct firmware execution (watchdog, task runtime, critical position difference of drives in a compound, motor defect, VDDext failed, communication cache full, network error, persistent storage error, fw assertion)", _
                                                                                        "Hard Stop", _
                                                                                        "Power Cycle, check parameterization, check motor/windings condition", _
                                                                                        _lVisibleFaultsER21))

        'ERR_023 Motor Under Voltage
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER23 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_23, both titled Motor Under Voltage.
        _lVisibleFaultsER23 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER23.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_23, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Motor Under Voltage"))
        _lVisibleFaultsER23.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_23, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Motor Under Voltage"))

        ' The reaction string covers two outcomes, a hard stop during motion or no start at all,
        ' in one line.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_23, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_23, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Motor Under Voltage", _
                                                                                        "Supply voltage level is too low (according parameter) for driving the motor.", _
                                                                                        "Hard Stop (or movement won't start)", _
                                                                                        "Supply voltage has to be above limit, release button, try again", _
                                                                                        _lVisibleFaultsER23))

        'ERR_026 Load-depenent Duty Cycle
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER26 As List(Of SVisibleFaultDynamicMotion)

        ' The title text is used as written in both list items and in the entry, so all three
        ' match exactly.
        _lVisibleFaultsER26 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER26.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_26, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Load-depenent Duty Cycle"))
        _lVisibleFaultsER26.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_26, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Load-depenent Duty Cycle"))

        ' The same reaction and remedy as ERR_9, but an ERROR kind instead of BUSY, and the cause
        ' adds load dependence.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_26, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_26, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Load-depenent Duty Cycle", _
                                                                                        "Operating time (movement) exceeds parameterized limit (load dependent)", _
                                                                                        "Active movement can be finished", _
                                                                                        "Wait parameterized time, try again", _
                                                                                        _lVisibleFaultsER26))

        'ERR_027 Sensor Check
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER27 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_27, both titled Sensor Check.
        _lVisibleFaultsER27 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER27.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_27, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Sensor Check"))
        _lVisibleFaultsER27.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_27, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Sensor Check"))

        ' Cause, reaction and remedy each hold a single hyphen, so display code receives non-empty
        ' strings for this code. Only the title and the list items carry its name.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_27, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_27, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Sensor Check", _
                                                                                        "-", _
                                                                                        "-", _
                                                                                        "-", _
                                                                                        _lVisibleFaultsER27))

        'ERR_028 External Collision Sensor
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER28 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_28, both titled External Collision Sensor.
        _lVisibleFaultsER28 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER28.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_28, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "External Collision Sensor"))
        _lVisibleFaultsER28.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_28, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "External Collision Sensor"))

        ' An ERROR kind with a Hard Stop reaction. This remedy is the only one that starts with a
        ' lower-case letter, which matters only to case-sensitive comparisons.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_28, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_28, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "External Collision Sensor", _
                                                                                        "External collision sensor communication/connection error or sensor reported an error", _
                                                                                        "Hard Stop", _
                                                                                        "check external collision sensor connection, try again", _
                                                                                        _lVisibleFaultsER28))

        'ERR_029 Active Holding
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim _lVisibleFaultsER29 As List(Of SVisibleFaultDynamicMotion)

        ' Two items for ERR_29, both titled Active Holding.
        _lVisibleFaultsER29 = New List(Of SVisibleFaultDynamicMotion)
        _lVisibleFaultsER29.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_29, SVisibleFaultDynamicMotion.EDMUIType.DMUIB, "Active Holding"))
        _lVisibleFaultsER29.Add(New SVisibleFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_29, SVisibleFaultDynamicMotion.EDMUIType.DMUIC, "Active Holding"))

        ' This is the last Add. Once it runs, the dictionary holds nineteen keys, each with its
        ' own two-item list. Its reaction matches the other entries whose fault is checked outside
        ' movement.
        dictVisibleHandsetFaults.Add(enVisibleFaultsDynamicMotion.ERR_29, New SDiagFaultDynamicMotion(enVisibleFaultsDynamicMotion.ERR_29, SDiagFaultDynamicMotion.EType.ERROR, _
                                                                                        "Active Holding", _
                                                                                        "Temperatur threshold for active holding exceeded", _
                                                                                        "Cannot happen during movement", _
                                                                                        "Cool down electronic, try again", _
                                                                                        _lVisibleFaultsER29))


    End Sub
End Class
End Namespace
