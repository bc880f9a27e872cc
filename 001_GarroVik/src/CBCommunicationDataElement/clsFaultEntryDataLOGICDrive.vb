' Describes how fault entries from a drive device are turned into text. Each drive fault number is
' mapped to a fault group, each group to a snapshot number, and each snapshot number to a text
' pattern. Those patterns mix placeholders with bracketed spreadsheet-style formulas. The
' overrides fill dictionaries that are not declared in this class, and getDiagElementPattern walks
' them in the order version minor, fault number, group, snapshot number, pattern text. Only fault
' entry type 1 (base length value 10) and version minor 0 are registered. createSnapshotPattern
' creates FaultElementUnit and createBaseElementPattern adds to it, so the snapshot method has to
' run first or the base units are discarded.
Imports GarroVik.Communication.Base.DataTypes.Fault
Imports GarroVik.Communication.CAN.DataTypes.Fault

Namespace CBCommunicationDataElement

    ''' <summary>
    ''' Concrete fault entry description for this drive type. All of its behaviour comes from the
    ''' overrides below, which populate lookup tables held in fields declared outside this class
    ''' rather than reading bytes themselves.
    ''' </summary>
    Public Class clsFaultEntryDataLOGICDrive
        Inherits clsFaultEntryAbstract

        ''' <summary>
        ''' Keys for single fault entry elements, used in the per-element pattern dictionaries, in
        ''' FaultElementUnit and as header entries. Members up to DEVICE_IDENTIFIER take 1 to 5;
        ''' SYSTEM_TIME restarts at 100 and each later member counts up by one, so DRIVING_TIME is
        ''' 114. Inserting a member in the middle shifts the value of every member after it.
        ''' </summary>
        Public Enum EFaultElements
            FAULT_NUM = 1
            FAULT_TYPE
            FAULT_TYPE_NUM
            SNAPSHOT_NUM
            DEVICE_IDENTIFIER
            SYSTEM_TIME = 100
            DIRECTION
            POSITION
            TIME_STAMP
            NUM_OF_DRIVE_ALLIGNMENTS
            OFFSET_IU
            OFFSET_IV
            OFFSET_IW
            LOST_TELEGRAMS
            INDEX
            REVOLUTION
            ANGLE
            POWER_VOLTAGE
            DC_ESTIMATED
            DRIVING_TIME
        End Enum

        ''' <summary>
        ''' Only the base constructor is called here; every table of this class is built by the
        ''' overrides below.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Builds dicFaultNumberGroupNumber, the first stage of the lookup in
        ''' getDiagElementPattern: each drive fault number is mapped to the group whose snapshot
        ''' layout it shares. The table is replaced by a new dictionary on each call. Dictionary.Add
        ''' throws ArgumentException on a repeated key, so each fault number may appear only once,
        ''' while one group may be the target of many fault numbers.
        ''' </summary>
        Protected Overrides Sub createBaseElementSize()
            dicFaultNumberGroupNumber = New Dictionary(Of System.Enum, System.Enum)
            ' ADDITIONAL_INFO and RESERVED land in group NONE, which the snapshot table maps to
            ' -1. No snapshot pattern has key -1, so getDiagElementPattern reports these faults
            ' with the unknown-entry text.
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.ADDITIONAL_INFO, EFaultGroupNumberDiagLOGICDrive.NONE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.RESERVED, EFaultGroupNumberDiagLOGICDrive.NONE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_BEGIN, EFaultGroupNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_BEGIN)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_RESET, EFaultGroupNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_RESET)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_INCREMENT, EFaultGroupNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_INCREMENT)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_SKIP_FAULTY_COMMAND, EFaultGroupNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_SKIP_FAULTY_COMMAND)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.REALIGNMENT_OUT_OF_RANGE_SKIP_FAULTY_COMMAND, EFaultGroupNumberDiagLOGICDrive.REALIGNMENT_OUT_OF_RANGE_SKIP_FAULTY_COMMAND)
            ' Numbered variants such as the _2 entries point at the group of their base fault, so
            ' they get the same snapshot layout and text. CONTROL_WORD_START_DRIVE_IGNORED has
            ' eight fault numbers feeding one group.
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.REALIGNMENT_OUT_OF_RANGE_SKIP_FAULTY_COMMAND_2, EFaultGroupNumberDiagLOGICDrive.REALIGNMENT_OUT_OF_RANGE_SKIP_FAULTY_COMMAND)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.SHORTCUT_OR_DEFECTIVE_ASSEMBLY_IS_APPARENT, EFaultGroupNumberDiagLOGICDrive.SHORTCUT_OR_DEFECTIVE_ASSEMBLY_IS_APPARENT)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_SET_TIMER_EXPIRED, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_SET_TIMER_EXPIRED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_SET_TIMER_EXPIRED_2, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_SET_TIMER_EXPIRED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED_2, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED_3, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED_4, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED_5, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED_6, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED_7, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED_8, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_DECREMENT, EFaultGroupNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_DECREMENT)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND, EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND_2, EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND_3, EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_REALIGNMENT_IGNORED, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_REALIGNMENT_IGNORED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.PROCEED_TO_OPERATIONAL_DISABLE, EFaultGroupNumberDiagLOGICDrive.PROCEED_TO_OPERATIONAL_DISABLE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.PROCEED_TO_OPERATIONAL_DISABLE_2, EFaultGroupNumberDiagLOGICDrive.PROCEED_TO_OPERATIONAL_DISABLE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.PROCEED_TO_READY_TO_OPERATE_DISABLE, EFaultGroupNumberDiagLOGICDrive.PROCEED_TO_READY_TO_OPERATE_DISABLE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.EVALUATE_LOST_TELEGRAMS, EFaultGroupNumberDiagLOGICDrive.EVALUATE_LOST_TELEGRAMS)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.READY_SIGNAL_MISSING, EFaultGroupNumberDiagLOGICDrive.READY_SIGNAL_MISSING)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.EMERGENCY_STOP, EFaultGroupNumberDiagLOGICDrive.EMERGENCY_STOP)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.STOP_TO_READY_TO_OPERATE_DISABLE, EFaultGroupNumberDiagLOGICDrive.STOP_TO_READY_TO_OPERATE_DISABLE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CONTROL_WORD_POSITION_PROTECTED_IGNORED, EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_POSITION_PROTECTED_IGNORED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.CALIBATION_COUNTER_IS_TOO_HIGH, EFaultGroupNumberDiagLOGICDrive.CALIBATION_COUNTER_IS_TOO_HIGH)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.ASSEMBLY_LOSS_RESET, EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_RESET)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.ASSEMBLY_LOSS_CONTINUE_WITH_MOVABLE, EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_CONTINUE_WITH_MOVABLE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.ASSEMBLY_LOSS_CONTINUE_WITH_MOVABLE_2, EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_CONTINUE_WITH_MOVABLE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.ASSEMBLY_LOSS_DECREMENT, EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_DECREMENT)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.ASSEMBLY_LOSS_INCREMENT, EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_INCREMENT)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.S7CAN_INTERFACE_NODESTATE_NOT_OPERATIONAL, EFaultGroupNumberDiagLOGICDrive.S7CAN_INTERFACE_NODESTATE_NOT_OPERATIONAL)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.S7CAN_CHANNEL_INCONSISTENT_ADDRESSES, EFaultGroupNumberDiagLOGICDrive.S7CAN_CHANNEL_INCONSISTENT_ADDRESSES)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.FINAL_DRIVE_ALERT_MODE_ACTIVATED, EFaultGroupNumberDiagLOGICDrive.FINAL_DRIVE_ALERT_MODE_ACTIVATED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.FINAL_DRIVE_ALERT_MODE_DEACTIVATED, EFaultGroupNumberDiagLOGICDrive.FINAL_DRIVE_ALERT_MODE_DEACTIVATED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.SHORT_CIRCUIT_IN_SENSOR_CABLE, EFaultGroupNumberDiagLOGICDrive.SHORT_CIRCUIT_IN_SENSOR_CABLE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.SHORT_CIRCUIT_IN_SENSOR_CABLE_2, EFaultGroupNumberDiagLOGICDrive.SHORT_CIRCUIT_IN_SENSOR_CABLE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.SHORT_CIRCUIT_GET_LATCH_STATE, EFaultGroupNumberDiagLOGICDrive.SHORT_CIRCUIT_GET_LATCH_STATE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.SHORT_CIRCUIT_SWITCH_OFF, EFaultGroupNumberDiagLOGICDrive.SHORT_CIRCUIT_SWITCH_OFF)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.MAGNET_FRONT_PANEL_MALFUNCTION, EFaultGroupNumberDiagLOGICDrive.MAGNET_FRONT_PANEL_MALFUNCTION)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.MAGNET_BACK_PANEL_MALFUNCTION, EFaultGroupNumberDiagLOGICDrive.MAGNET_BACK_PANEL_MALFUNCTION)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR, EFaultGroupNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_2, EFaultGroupNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_THIS_DIRECTION_DISABLED, EFaultGroupNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_THIS_DIRECTION_DISABLED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_THIS_DIRECTION_DISABLED_2, EFaultGroupNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_THIS_DIRECTION_DISABLED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_INCREMENT, EFaultGroupNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_INCREMENT)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.WITHOUT_MESSAGES_MESSAGE_BUFFER_NOT_FREE, EFaultGroupNumberDiagLOGICDrive.WITHOUT_MESSAGES_MESSAGE_BUFFER_NOT_FREE)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.WITHOUT_MESSAGES_TRANSMIT_INDEX_INVALID, EFaultGroupNumberDiagLOGICDrive.WITHOUT_MESSAGES_TRANSMIT_INDEX_INVALID)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.S7CAN_INTERFACE_LONG_OPERATION_TIME, EFaultGroupNumberDiagLOGICDrive.S7CAN_INTERFACE_LONG_OPERATION_TIME)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.REALIGNMENT_OUT_OF_RANGE_MOVE_IGNORED, EFaultGroupNumberDiagLOGICDrive.REALIGNMENT_OUT_OF_RANGE_MOVE_IGNORED)
            dicFaultNumberGroupNumber.Add(EFaultNumberDiagLOGICDrive.RECOVERY_EXECUTE_LOST_COMMANDS, EFaultGroupNumberDiagLOGICDrive.RECOVERY_EXECUTE_LOST_COMMANDS)
        End Sub

        ''' <summary>
        ''' Builds dicFaultBaseElementLength, keyed by fault entry type. Only type 1 is registered,
        ''' with the value 10. The same key 1 is used for all four base pattern dictionaries filled
        ''' in createBaseElementPattern, so the keys of these tables line up.
        ''' </summary>
        Protected Overrides Sub createFaultEntryGroupAssignment()
            'define the length of each fault entry type
            dicFaultBaseElementLength = New Dictionary(Of Integer, Integer)
            dicFaultBaseElementLength.Add(1, 10)
        End Sub

        ''' <summary>
        ''' Builds dicFaultDetailElement, the second lookup stage. The outer key is the version
        ''' minor number that getDiagElementPattern checks. The inner dictionary maps a fault group
        ''' to a snapshot number, which is also the key into dicFaultSnapshotPattern and
        ''' FaultElementPatternDetail. Every group that dicFaultNumberGroupNumber produces has an
        ''' entry here, so for minor 0 a registered fault number always gets past this stage.
        ''' </summary>
        Protected Overrides Sub createDetailElementSnapshotAssignment()
            dicFaultDetailElement = New Dictionary(Of Integer, Dictionary(Of System.Enum, Integer))
            Dim dicSnapshot As New Dictionary(Of [Enum], Integer)
            ' -1 has no pattern in createSnapshotPattern, so a group mapped to it makes the lookup
            ' fail and the generic unknown text is returned.
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.NONE, -1)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND, 1)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_SKIP_FAULTY_COMMAND, 2)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.REALIGNMENT_OUT_OF_RANGE_SKIP_FAULTY_COMMAND, 3)
            ' This group and EVALUATE_LOST_TELEGRAMS share snapshot 4, so both are shown with the
            ' "Index= ..." pattern.
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.SHORTCUT_OR_DEFECTIVE_ASSEMBLY_IS_APPARENT, 4)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.EVALUATE_LOST_TELEGRAMS, 4)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.READY_SIGNAL_MISSING, 5)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.S7CAN_INTERFACE_NODESTATE_NOT_OPERATIONAL, 6)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.S7CAN_CHANNEL_INCONSISTENT_ADDRESSES, 7)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_DECREMENT, 8)
            ' Snapshot 0 is the " - no further data - " text. Every group from here to the end of
            ' the table uses it.
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_BEGIN, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_RESET, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.HANDLING_UNIT_LEVEL_INCREMENT, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_SET_TIMER_EXPIRED, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_START_DRIVE_IGNORED, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_REALIGNMENT_IGNORED, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.PROCEED_TO_OPERATIONAL_DISABLE, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.PROCEED_TO_READY_TO_OPERATE_DISABLE, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.EMERGENCY_STOP, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.STOP_TO_READY_TO_OPERATE_DISABLE, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.CONTROL_WORD_POSITION_PROTECTED_IGNORED, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.CALIBATION_COUNTER_IS_TOO_HIGH, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_RESET, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_CONTINUE_WITH_MOVABLE, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_DECREMENT, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.ASSEMBLY_LOSS_INCREMENT, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.FINAL_DRIVE_ALERT_MODE_ACTIVATED, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.FINAL_DRIVE_ALERT_MODE_DEACTIVATED, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.SHORT_CIRCUIT_IN_SENSOR_CABLE, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.SHORT_CIRCUIT_GET_LATCH_STATE, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.SHORT_CIRCUIT_SWITCH_OFF, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.MAGNET_FRONT_PANEL_MALFUNCTION, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.MAGNET_BACK_PANEL_MALFUNCTION, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_THIS_DIRECTION_DISABLED, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.DRIVE_OPERABILITY_ERROR_INCREMENT, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.WITHOUT_MESSAGES_MESSAGE_BUFFER_NOT_FREE, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.WITHOUT_MESSAGES_TRANSMIT_INDEX_INVALID, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.S7CAN_INTERFACE_LONG_OPERATION_TIME, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.REALIGNMENT_OUT_OF_RANGE_MOVE_IGNORED, 0)
            dicSnapshot.Add(EFaultGroupNumberDiagLOGICDrive.RECOVERY_EXECUTE_LOST_COMMANDS, 0)
            ' Registered only under minor version 0. A version with any other minor number finds
            ' no snapshot table, so every fault number is reported as unknown.
            dicFaultDetailElement.Add(0, dicSnapshot)
        End Sub

        ''' <summary>
        ''' Fills the base-element tables for entry type 1. They hold the full multi-line text, a
        ''' separate system-time pattern with its (4, 4) pair, and a per-element pattern dictionary.
        ''' Text inside [[ ]] is a spreadsheet-style formula with ?? as its operand. The per-element
        ''' strings repeat fragments of the full text, so a change to one layout has to be mirrored
        ''' in the other.
        ''' </summary>
        Protected Overrides Sub createBaseElementPattern()

            dicFaultBaseElementPattern = New Dictionary(Of Integer, String)
            dictFaultBaseElementPatternSystemTime = New Dictionary(Of Integer, String)
            dictFaultBaseElementSystemTime = New Dictionary(Of Integer, Tuple(Of Integer, Integer))
            ' Each FaultElementPatternBase value pairs an element-to-pattern dictionary with an
            ' optional delegate from bytes to element texts. Every entry this class adds leaves
            ' the delegate Nothing, so only the string patterns are supplied.
            FaultElementPatternBase = New Dictionary(Of Integer, Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String))))

            Dim strError As String
            ' Direction uses Mod(??;2)>=1, so for whole numbers only the lowest bit decides: 3
            ' gives "UP" and 4 gives "DOWN". System time splits a count of seconds into days and
            ' hh:mm:ss. For 90061 that is 1 day, with 3661 left giving 01 hours, then 61 giving 01
            ' minutes and 01 seconds, so the text reads "1 days 01:01:01". Lines are separated by
            ' vbCr alone.
            strError = "Direction= {1+0}[[If(Mod(??;2)>=1;""UP"";""DOWN"")]], position= {2+1}" & vbCr &
                "System time= {4+3}[[Int(??/86400) & "" days "" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]" & vbCr &
                "Num of drive-alignments= {8+1}"
            dicFaultBaseElementPattern.Add(1, strError)
            ' Same time formula in compact form, without the " days " wording: 90061 renders as
            ' "1d01:01:01".
            Dim strSystemTime As String = "{4+3}[[Int(??/86400) & ""d"" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]"
            dictFaultBaseElementPatternSystemTime.Add(1, strSystemTime)
            ' The pair (4, 4) is stored for entry type 1 next to the system-time pattern, which
            ' uses the {4+3} placeholder. If that field moves, both have to change together.
            dictFaultBaseElementSystemTime.Add(1, New Tuple(Of Integer, Integer)(4, 4))

            ' Per-element copy of the four base fields. SYSTEM_TIME here uses the compact "d"
            ' format, not the " days " wording of the full text.
            FaultElementPatternBase.Add(1,
                                            New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(
                                            New Dictionary(Of [Enum], String) From {
                                            {EFaultElements.DIRECTION, "{1+0}[[If(Mod(??;2)>=1;""UP"";""DOWN"")]]"},
                                            {EFaultElements.POSITION, "{2+1}"},
                                            {EFaultElements.SYSTEM_TIME, "{4+3}[[Int(??/86400) & ""d"" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]"},
                                            {EFaultElements.NUM_OF_DRIVE_ALLIGNMENTS, "{8+1}"}},
                                             Nothing))

            ' FaultElementUnit is not created in this method. In this class it is created by
            ' createSnapshotPattern, which replaces it with a new dictionary, so that method has
            ' to run before this one for these four empty units to survive. The ContainsKey guards
            ' keep Add from throwing when a key is already present.
            If Not FaultElementUnit.ContainsKey(EFaultElements.DIRECTION) Then FaultElementUnit.Add(EFaultElements.DIRECTION, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.POSITION) Then FaultElementUnit.Add(EFaultElements.POSITION, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.SYSTEM_TIME) Then FaultElementUnit.Add(EFaultElements.SYSTEM_TIME, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.NUM_OF_DRIVE_ALLIGNMENTS) Then FaultElementUnit.Add(EFaultElements.NUM_OF_DRIVE_ALLIGNMENTS, "")
        End Sub

        ''' <summary>
        ''' Builds a new list on each call holding every EFaultElements member. That includes
        ''' FAULT_NUM through DEVICE_IDENTIFIER, which have no pattern in this class. Callers may
        ''' change the returned list without affecting later calls.
        ''' </summary>
        Public Overrides ReadOnly Property FaultElementHeader As List(Of System.Enum)

            Get
                Dim lst As New List(Of System.Enum)
                ' Enum.GetValues returns members sorted by value, so SYSTEM_TIME (100) comes
                ' before DIRECTION (101) even though the base text prints direction first.
                For Each oEnum As EFaultElements In [Enum].GetValues(GetType(EFaultElements))
                    lst.Add(oEnum)
                Next
                Return lst
            End Get
        End Property

        ''' <summary>
        ''' Builds the snapshot tables keyed 0 to 8. dicFaultSnapshotPattern holds the full text
        ''' returned by getDiagElementPattern, FaultElementPatternDetail holds per-element patterns
        ''' for keys 1 to 8, and FaultElementUnit records a unit per element. All three are
        ''' recreated here, so their earlier contents are dropped.
        ''' </summary>
        Protected Overrides Sub createSnapshotPattern()
            dicFaultSnapshotPattern = New Dictionary(Of Integer, Object)
            FaultElementPatternDetail = New Dictionary(Of Integer, Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String))))
            FaultElementUnit = New Dictionary(Of [Enum], String)

            Dim strError As String = ""

            ' Snapshot 0 has text only and gets no FaultElementPatternDetail entry.
            strError = " - no further data - "
            dicFaultSnapshotPattern.Add(0, strError)

            ' Snapshot 1 is reached only from the ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND group, whose
            ' three fault numbers all land here. Each snapshot block follows the same steps: the
            ' full text goes into dicFaultSnapshotPattern and the per-element fragments into
            ' FaultElementPatternDetail under the same key. The block then ends with a guarded
            ' unit entry.
            strError = "time stamp= {4+1}"
            FaultElementPatternDetail.Add(1,
                                            New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(
                                            New Dictionary(Of [Enum], String) From {
                                            {EFaultElements.TIME_STAMP, "{4+1}"}},
                                             Nothing))
            dicFaultSnapshotPattern.Add(1, strError)
            If Not FaultElementUnit.ContainsKey(EFaultElements.TIME_STAMP) Then FaultElementUnit.Add(EFaultElements.TIME_STAMP, "")

            ' Snapshot 2 is reached only from DRIVE_OPERABILITY_ERROR_SKIP_FAULTY_COMMAND. The
            ' formula reads a 16-bit unsigned value as signed: 65526 gives (65526+32768) mod 65536
            ' = 32758, minus 32768 = -10, while 32767 stays 32767.
            strError = "Offset Iu= {0+1}[[MOD(??+2^15;2^16)-2^15]]" & vbCr &
                "Offset Iv= {2+1}[[MOD(??+2^15;2^16)-2^15]]" & vbCr &
                "Offset Iw= {4+1}[[MOD(??+2^15;2^16)-2^15]]"
            FaultElementPatternDetail.Add(2,
                                            New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(
                                            New Dictionary(Of [Enum], String) From {
                                            {EFaultElements.OFFSET_IU, "{0+1}[[MOD(??+2^15;2^16)-2^15]]"},
                                            {EFaultElements.OFFSET_IV, "{2+1}[[MOD(??+2^15;2^16)-2^15]]"},
                                            {EFaultElements.OFFSET_IW, "{4+1}[[MOD(??+2^15;2^16)-2^15]]"}},
                                             Nothing))
            dicFaultSnapshotPattern.Add(2, strError)
            If Not FaultElementUnit.ContainsKey(EFaultElements.OFFSET_IU) Then FaultElementUnit.Add(EFaultElements.OFFSET_IU, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.OFFSET_IV) Then FaultElementUnit.Add(EFaultElements.OFFSET_IV, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.OFFSET_IW) Then FaultElementUnit.Add(EFaultElements.OFFSET_IW, "")

            ' Snapshot 3 is reached only through the REALIGNMENT_OUT_OF_RANGE_SKIP_FAULTY_COMMAND
            ' group, which both of its fault numbers map to.
            strError = "Lost telegrams= {2+3}"
            FaultElementPatternDetail.Add(3,
                                            New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(
                                            New Dictionary(Of [Enum], String) From {
                                            {EFaultElements.LOST_TELEGRAMS, "{2+3}"}},
                                             Nothing))
            dicFaultSnapshotPattern.Add(3, strError)
            If Not FaultElementUnit.ContainsKey(EFaultElements.LOST_TELEGRAMS) Then FaultElementUnit.Add(EFaultElements.LOST_TELEGRAMS, "")

            strError = "Index= {5+0}"
            FaultElementPatternDetail.Add(4,
                                            New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(
                                            New Dictionary(Of [Enum], String) From {
                                            {EFaultElements.INDEX, "{5+0}"}},
                                             Nothing))
            dicFaultSnapshotPattern.Add(4, strError)
            If Not FaultElementUnit.ContainsKey(EFaultElements.INDEX) Then FaultElementUnit.Add(EFaultElements.INDEX, "")

            ' Snapshot 5 is used only by the READY_SIGNAL_MISSING group.
            strError = "Revolution= {2+1}, angle= {4+1}"
            FaultElementPatternDetail.Add(5,
                                            New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(
                                            New Dictionary(Of [Enum], String) From {
                                            {EFaultElements.REVOLUTION, "{2+1}"},
                                            {EFaultElements.ANGLE, "{4+1}"}},
                                             Nothing))
            dicFaultSnapshotPattern.Add(5, strError)
            If Not FaultElementUnit.ContainsKey(EFaultElements.REVOLUTION) Then FaultElementUnit.Add(EFaultElements.REVOLUTION, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.ANGLE) Then FaultElementUnit.Add(EFaultElements.ANGLE, "")

            ' Snapshot 6 comes from S7CAN_INTERFACE_NODESTATE_NOT_OPERATIONAL. Snapshots 6 and 7
            ' are the only ones with a non-empty unit. The full text repeats that unit, so the
            ' string and the FaultElementUnit entry have to change together.
            strError = "Power voltage= {5+0} V (DC)"
            FaultElementPatternDetail.Add(6,
                                            New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(
                                            New Dictionary(Of [Enum], String) From {
                                            {EFaultElements.POWER_VOLTAGE, "{5+0}"}},
                                             Nothing))
            dicFaultSnapshotPattern.Add(6, strError)
            If Not FaultElementUnit.ContainsKey(EFaultElements.POWER_VOLTAGE) Then FaultElementUnit.Add(EFaultElements.POWER_VOLTAGE, "V (DC)")

            ' Snapshot 7 comes from S7CAN_CHANNEL_INCONSISTENT_ADDRESSES. It uses the same signed
            ' 16-bit conversion as the offsets: a raw 65436 gives (65436+32768) mod 65536 = 32668,
            ' minus 32768 = -100 mA. Unlike the other snapshots, the text carries no label before
            ' the value.
            strError = "{4+1}[[MOD(??+2^15;2^16)-2^15]] mA (DC) (estimated)"
            FaultElementPatternDetail.Add(7,
                                            New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(
                                            New Dictionary(Of [Enum], String) From {
                                            {EFaultElements.DC_ESTIMATED, "{4+1}[[MOD(??+2^15;2^16)-2^15]]"}},
                                             Nothing))
            dicFaultSnapshotPattern.Add(7, strError)
            If Not FaultElementUnit.ContainsKey(EFaultElements.DC_ESTIMATED) Then FaultElementUnit.Add(EFaultElements.DC_ESTIMATED, "mA (DC) (estimated)")

            ' Snapshot 8 is reached only from the HANDLING_UNIT_LEVEL_DECREMENT group.
            strError = "driving time= {4+1}"
            FaultElementPatternDetail.Add(8,
                                            New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(
                                            New Dictionary(Of [Enum], String) From {
                                            {EFaultElements.DRIVING_TIME, "{4+1}"}},
                                             Nothing))
            dicFaultSnapshotPattern.Add(8, strError)
            If Not FaultElementUnit.ContainsKey(EFaultElements.DRIVING_TIME) Then FaultElementUnit.Add(EFaultElements.DRIVING_TIME, "")

        End Sub

        ''' <summary>
        ''' Resolves the text pattern for one fault entry. The version minor selects the snapshot
        ''' table, the fault number selects a group, the group selects a snapshot number and that
        ''' number selects the text. A miss at any step yields the unknown text with
        ''' bFaultEntryDefined = False. iSnapshotNumber stays -1 unless a group was found; once
        ''' found, it holds that group's number even if no pattern exists for it.
        ''' </summary>
        Protected Overrides Function getDiagElementPattern(ByVal oVersion As Version, ByVal intFaultNumber As Integer, ByVal intFaultEntryLength As Integer, ByRef bFaultEntryDefined As Boolean, ByRef iSnapshotNumber As Integer, Optional ByRef dFullReplaceDelegate As Func(Of Byte(), String) = Nothing) As String
            Dim strError As String = "" 'no error allowed!!!
            bFaultEntryDefined = True
            iSnapshotNumber = -1
            Dim bFaultEntryFound As Boolean = False
            ' The implicit Integer-to-enum conversion accepts any number, and an undefined value
            ' simply misses the ContainsKey check. Lookups match only keys of this same enum type,
            ' because boxed enum keys compare by type and value.
            Dim eFaultNumber As EFaultNumberDiagLOGICDrive = intFaultNumber
            Dim eFaultGroupNumber As EFaultGroupNumberDiagLOGICDrive = EFaultGroupNumberDiagLOGICDrive.NONE
            ' oVersion is read without a Nothing check, so passing Nothing raises
            ' NullReferenceException; only minor 0 finds a table.
            If dicFaultDetailElement.ContainsKey(oVersion.Minor) Then
                Dim dicSnapshot As Dictionary(Of [Enum], Integer) = dicFaultDetailElement(oVersion.Minor)
                If dicFaultNumberGroupNumber.ContainsKey(eFaultNumber) Then
                    eFaultGroupNumber = dicFaultNumberGroupNumber(eFaultNumber)
                    If dicSnapshot.ContainsKey(eFaultGroupNumber) Then
                        Dim intSnapshotNumber As Integer = dicSnapshot(eFaultGroupNumber)
                        ' Set before the pattern check. For ADDITIONAL_INFO the chain reaches
                        ' group NONE and snapshot -1, finds no pattern, and the caller gets -1
                        ' together with the unknown text.
                        iSnapshotNumber = intSnapshotNumber
                        If dicFaultSnapshotPattern.ContainsKey(intSnapshotNumber) Then
                            bFaultEntryFound = True
                            strError = dicFaultSnapshotPattern(intSnapshotNumber)
                        End If
                    End If
                End If
            End If
            ' The fallback overwrites both results, so the caller gets a fixed message instead of
            ' an empty string.
            If Not bFaultEntryFound Then
                bFaultEntryDefined = False
                strError = "Unknown fault entry format or no data available:"
            End If
            Return strError
        End Function

        ''' <summary>
        ''' Returns an empty pattern dictionary with no delegate and sets both flags False for every
        ''' input, so this class offers no CSV element layout.
        ''' </summary>
        Public Overrides Function getCSVDataElementPattern(ByVal oFEET As Global.GarroVik.Communication.CBCommunicationDataElement.clsFaultEntryAbstractBase.enFaultEntryElementType, ByVal oVersion As Version, ByVal intFaultNumber As Integer, ByRef bCSVPatternSupported As Boolean, ByRef bFaultEntryDefined As Boolean) As Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))
            Dim dicFaultElementPattern As New Dictionary(Of [Enum], String)
            bCSVPatternSupported = False
            bFaultEntryDefined = False
            Return New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, Nothing)
        End Function

        ''' <summary>
        ''' Returns an empty string for every version and fault number.
        ''' </summary>
        Public Overrides Function getDisplayText(ByVal oVersion As Version, ByVal intFaultNumber As Integer) As String
            Return ""
        End Function

    End Class
End Namespace
