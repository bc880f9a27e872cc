' Builds a fixed lookup table that groups low-level diagnostic fault codes under the visible fault
' each one is reported as. The constructor runs init, which fills a sorted dictionary keyed by
' visible fault. Each key holds one SVisibleFaultLOGICDrive, and each of those carries its own
' list of SDiagFaultLOGICDrive entries with English descriptions. Callers read the table through
' VisibleHandsetFaults. A visible fault's display code comes from ErrorCode, which looks for a
' FaultDescriptionAttribute on the matching enum member and falls back to the member name.
Imports System.ComponentModel

Namespace GarroVik.Communication
<EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
Public Class clsVisibleFaultsLogicDrive
#Region "test"
    ''' <summary>
    ''' The key is the visible fault. A SortedDictionary with an enum key compares the underlying
    ''' numeric values, so enumeration follows the enum's values, not the order in which init adds
    ''' entries. init replaces this instance before any caller can see it.
    ''' </summary>
    Private dictVisibleHandsetFaults As New SortedDictionary(Of enVisibleFaultsLOGICDrive, SVisibleFaultLOGICDrive)


    ''' <summary>
    ''' Structure to assign a additional description to the fault
    ''' </summary>
    Public Structure SDiagFaultLOGICDrive
        ''' <summary>
        ''' Because the struct is a value type, reading an element out of a list yields a copy, and
        ''' changes to that copy do not reach the stored element.
        ''' </summary>
        Public DiagFault As enFaultNumberDiagLOGICDrive

        ''' <summary>
        ''' Leaves the description unset, so Description returns Nothing rather than an empty string
        ''' until it is assigned through the property.
        ''' </summary>
        Sub New(ByVal oDiagFault As enFaultNumberDiagLOGICDrive)
            Me.DiagFault = oDiagFault
        End Sub

        ''' <summary>
        ''' Goes through the Description property, so a Nothing argument is stored as an empty
        ''' string. Every diagnostic entry built in init uses this overload.
        ''' </summary>
        Sub New(ByVal oDiagFault As enFaultNumberDiagLOGICDrive, ByVal sDescription As String)
            Me.DiagFault = oDiagFault
            Me.Description = sDescription
        End Sub

        ''' <summary>
        ''' Only the Description property touches this field. In a default-initialised struct it is
        ''' Nothing.
        ''' </summary>
        Private sDescription As String
        Public Property Description As String
            Get
                Return sDescription
            End Get
            Set(ByVal Value As String)
                ' Maps Nothing to an empty string, so readers of an assigned description need not
                ' check for Nothing.
                If Value Is Nothing Then Value = ""
                sDescription = Value
            End Set
        End Property

    End Structure

    ''' <summary>
    ''' Structure for visible Faults
    ''' </summary>
    Public Structure SVisibleFaultLOGICDrive
        ''' <summary>
        ''' In init this is the same value as the dictionary key the entry is stored under. Both
        ''' must stay equal when groups are added.
        ''' </summary>
        Public VisibleFault As enVisibleFaultsLOGICDrive

        ''' <summary>
        ''' Holds the reference to the list passed in, not a copy. Copies of this struct therefore
        ''' share one list, and adding to it through any copy changes what every holder sees.
        ''' </summary>
        Public AssociatedFaults As List(Of SDiagFaultLOGICDrive)

        ''' <summary>
        ''' init uses this overload for every group, so Description is left unset and returns
        ''' Nothing for all visible-fault entries in the table.
        ''' </summary>
        Sub New(ByVal oVisibleFault As enVisibleFaultsLOGICDrive, ByVal lstAssociatedFaults As List(Of SDiagFaultLOGICDrive))
            Me.VisibleFault = oVisibleFault
            Me.AssociatedFaults = lstAssociatedFaults
        End Sub

        ''' <summary>
        ''' Sets the description through the property, turning Nothing into an empty string.
        ''' </summary>
        Sub New(ByVal oVisibleFault As enVisibleFaultsLOGICDrive, ByVal lstAssociatedFaults As List(Of SDiagFaultLOGICDrive), ByVal sDescription As String)
            Me.VisibleFault = oVisibleFault
            Me.AssociatedFaults = lstAssociatedFaults
            Me.Description = sDescription
        End Sub
        Private sDescription As String
        Public Property Description As String
            Get
                Return sDescription
            End Get
            Set(ByVal Value As String)
                ' Same rule as in the diagnostic struct: Nothing becomes an empty string on
                ' assignment.
                If Value Is Nothing Then Value = ""
                sDescription = Value
            End Set
        End Property
        ''' <summary>
        ''' Returns the text of a FaultDescriptionAttribute on the matching enum member if there is
        ''' one, otherwise the member name. The reflection lookup runs on every read, and nothing is
        ''' cached.
        ''' </summary>
        Public ReadOnly Property ErrorCode As String
            Get
                ' This is the fallback when no attribute is found. Take a value such as 99 that
                ' names no member: ToString gives "99", GetMember returns an empty array, both
                ' loops are skipped, and "99" is returned.
                Dim strValue As String = VisibleFault.ToString
                ' Looks up the enum member by its name. For a named enum value this yields the
                ' field of that name.
                Dim fi As System.Reflection.MemberInfo() = GetType(enVisibleFaultsLOGICDrive).GetMember(VisibleFault.ToString)
                For Each fiTmp In fi
                    ' False means only attributes declared on the member itself are read, not
                    ' inherited ones. The type filter means only FaultDescriptionAttribute
                    ' instances come back.
                    Dim oAtt As Object() = fiTmp.GetCustomAttributes(GetType(FaultDescriptionAttribute), False)
                    For Each a As Object In oAtt
                        If TypeOf a Is FaultDescriptionAttribute Then
                            strValue = CType(a, FaultDescriptionAttribute).Description
                            ' Leaves only the inner loop, so the first attribute found on a member
                            ' is used. The outer loop still goes on to any further members with
                            ' the same name.
                            Exit For
                        End If
                    Next
                Next

                Return strValue
            End Get
        End Property
    End Structure


    ''' <summary>
    ''' Returns the instance held by this object, not a copy, so entries a caller adds or removes
    ''' are seen by every later reader. The indexer throws KeyNotFoundException for a visible fault
    ''' with no group, so TryGetValue or ContainsKey suits keys that may be absent.
    ''' </summary>
    Public ReadOnly Property VisibleHandsetFaults As SortedDictionary(Of enVisibleFaultsLOGICDrive, SVisibleFaultLOGICDrive)
        Get

            Return dictVisibleHandsetFaults
        End Get
    End Property

#End Region


    ''' <summary>
    ''' The table is complete once the constructor returns; init is private and is called only here.
    ''' </summary>
    Public Sub New()
        init()
    End Sub

    ''' <summary>
    ''' Builds the whole table. Each group follows the same steps: create a new list, add the
    ''' diagnostic faults with their descriptions, then add one entry whose key and VisibleFault are
    ''' the same enum value. Dictionary.Add throws ArgumentException if a visible fault is added
    ''' twice, so each key may appear in only one group.
    ''' </summary>
    Private Sub init()
        ' Starts from an empty dictionary, so a repeated run of init would not collide with keys
        ' from earlier entries.
        dictVisibleHandsetFaults = New SortedDictionary(Of enVisibleFaultsLOGICDrive, SVisibleFaultLOGICDrive)
        Dim lstDiagFaults As New List(Of SDiagFaultLOGICDrive)

        ' Each group needs a fresh list. The struct keeps the list reference, so reusing and
        ' clearing one list would change or empty the groups already stored.
        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        ' The order of the Add calls sets the order of AssociatedFaults within a group, because a
        ' List keeps insertion order, unlike the dictionary around it.
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_I2T_ERROR, "I2t max value exceeded"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_OVERLOAD, "Power supply overload"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_ANY_SLAVE_HOT, "Slave hot error"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_GEAR_OVERLOAD_ERROR, "Gear overload error raised"))
        ' The key and VisibleFault are the same value here and in every group below; ErrorCode
        ' uses VisibleFault, lookups use the key.
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_HOT, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_HOT, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_FACTORY_PARA_ERROR, "No valid factory parameter"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_APPLICATION_PARA_ERROR, "No valid application parameter"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_DOWNLOAD_IN_PROGRESS_ERROR, "Parameter image download in progress"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_PAR, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_PAR, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_LOW_MOTOR_SUPPLY_VOLTAGE_ERROR, "Motor supply failed"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_LOW_VOLTAGE_ERROR, "Micro-controller with under-voltage"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_SPLY_UNDERVOLTAGE, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_SPLY_UNDERVOLTAGE, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_SELV_ERROR, "Power Supply secondary voltage exceeded"))
        ' A group may hold a single diagnostic fault; it still gets its own List instance.
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_SPLY_OVERVOLTAGE, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_SPLY_OVERVOLTAGE, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_MISMATCH, "Parameterized power supply type mismatch detected power supply type"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_CHANGE_ERROR, "Abort on power-on because of detected change from dump power supply to intelligent power supply"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_DUMB_BENCH_ERROR, "Dump power supply on a bench detected"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_MULTI_BENCH_ERROR, "Multi-bench used with more than one power supplies"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_MULTI_ERROR, "Multi power supply setup changed"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_SPLY_TOPOLOGY, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_SPLY_TOPOLOGY, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_COPY_ERROR, "Dump power supply copy protection error"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_SPLY_COPYPROT, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_SPLY_COPYPROT, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_HOTPLUG_ERROR, "Actuator(s) connected after power-on"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_HOTPLUG, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_HOTPLUG, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_WEDDING_SEQUENCE_ERROR, "Wedding was not successful"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_WEDDING_MOTORCOUNT_ERROR, "Number of detected actuators during wedding does not match predefined number of actuators"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_WEDDING_INCOMPATIBLE_ERROR, "Parameter of actuators does not match wedding requirements"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_WEDDING, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_WEDDING, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_SLAVE_LOST, "Absent CAN real-time data for a slave"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_MASTER_LOST, "Absent CAN real-time data for the master"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_BUSOFF_ERROR, "CAN bus-off detected"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_COM_ERROR, "Power supply communication failed"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_HSBUS_ERROR, "Power supply on handset bus failed"))
        ' A caller looking up FLT_VIS_CON gets these five diagnostic faults as AssociatedFaults,
        ' with Count equal to 5.
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_CON, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_CON, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_BUS_ID_COLLISION, "CAN IDs bus collisions detected"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_BUSY, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_BUSY, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_COLLISION_DETECTED, "ISP collision detected"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_ISP, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_ISP, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_STRAIN_GAUGE_ERROR, "DMS evaluation chain defective"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_CD_SETUP_ERROR, "Actuators with incompatible pinch protection"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_ANTIPINCH, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_ANTIPINCH, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_MOTION_TIMEOUT, "Motion timeout. No movement of actuators detected"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_MOTION_TIMEOUT, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_MOTION_TIMEOUT, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_OVERSPEED, "Over-speed occurred"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_SPEED, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_SPEED, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POSITION_INVALID_ERROR, "Invalid position in operating data memory, e.g. actuator disconnect during movement"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_MISSING_ALIGNMENT_ERROR, "Movement of a slave not possible because of missing position alignment"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_POSITION_INVALID, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_POSITION_INVALID, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_MOTOR_OVERCURRENT, "Over-current occurred"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_CURRENT, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_CURRENT, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POSITION_DIFFERENCE_ERROR, "Position difference exceeded while driving"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_BLOCK_LEFT_ERROR, "Actuator moved downwards after block detection"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_RUNAWAY_ERROR, "Actuator slipping tolerance exceeded while moving downwards"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_POSITION, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_MOTSAFETY_POSITION, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POWER_SUPPLY_OVERCURRENT, "Maximum power supply current exceeded"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_SPLY_OVERCURRENT, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_SPLY_OVERCURRENT, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_KB_REFERENCE_MOVEMENT_ERROR, "KB movement sequence not successful"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_KB_REFERENCE_MINDISTANCE_ERROR, "Minimal distance error during KB movement sequence occurred"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_KB_REF, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_KB_REF, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_CURRENT_OFFSET_ERROR, "One of the three current offsets is too high"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_ANY_SLAVE_ERROR, "Slave has an error"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_RUNTIME_ERROR1, "100µs runtime monitoring triggered"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_RUNTIME_ERROR2, "1ms runtime monitoring triggered"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_DATA_IMAGE_LOST, "Operating data memory lost"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_RUNTIME_ERROR3, "10ms runtime monitoring triggered"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_SYSTEM_ERROR1, "ADC overflow error"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_POSITION_ALIGNMENT_ERROR, "Position alignment failed"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_STORE_VERIFY_ERROR, "Verify error while storing operating data"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_CYCLIC_VERIFY_ERROR, "Verify error in operating data while driving"))
        ' Ten diagnostic faults share FLT_VIS_INT, making it the largest group. Their order in
        ' AssociatedFaults follows these Add calls.
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_INT, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_INT, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_DRIVING_RANGE_OVERRUN, "Valid driving range exceeded"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_SIMULATED_RAMP_ERROR, "X-MAGIC triggered error with ramp stop"))
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_SIMULATED_QUICK_ERROR, "X-MAGIC triggered error with ad-hoc stop (without ramp)"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_DRIVING_RANGE_OVERRUN, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_DRIVING_RANGE_OVERRUN, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_WATCHDOG_ERROR, "Watchdog controller reset"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_WATCHDOG, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_WATCHDOG, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_ENABLE_TIMEOUT_ERROR, "Enable not possible for a motor group"))
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_ENABLE_TIMEOUT, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_ENABLE_TIMEOUT, lstDiagFaults))

        lstDiagFaults = New List(Of SDiagFaultLOGICDrive)
        lstDiagFaults.Add(New SDiagFaultLOGICDrive(enFaultNumberDiagLOGICDrive.FLT_TAKE_POSITION_LOST, "Position alignment after power-on lost"))
        ' This group is added last, but because the dictionary sorts by enum value, its position
        ' when enumerating depends on the numeric value of FLT_VIS_INT_TAKE_POS_LOST.
        dictVisibleHandsetFaults.Add(enVisibleFaultsLOGICDrive.FLT_VIS_INT_TAKE_POS_LOST, New SVisibleFaultLOGICDrive(enVisibleFaultsLOGICDrive.FLT_VIS_INT_TAKE_POS_LOST, lstDiagFaults))
    End Sub
End Class
End Namespace
