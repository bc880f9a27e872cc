' Supplies one device variant's lookup tables and text templates for the abstract fault-entry base
' class, which uses them to render controlbox fault log entries. Each create override builds one
' protected dictionary: fault number to group, base element length, group to snapshot index per
' version, base element templates, and snapshot templates.
' getControlboxFaultEntryDiagElementPattern chains these tables in turn: the version's minor
' number picks a detail table, the fault number picks a group, the group picks a snapshot index,
' and the index picks a template. The lookup reads the dictionaries without checking for Nothing,
' so the create overrides must have run before it is called. Any missing link in the chain returns
' the template stored under key -1 of the non-diag pattern table and clears the defined flag.
Option Strict On
Option Explicit On
Option Infer On

Imports Garrovik.Communication

Namespace CBCommunicationDataElement

    ''' <summary>
    ''' Holds no state of its own. Each override assigns a fresh dictionary to an inherited field,
    ''' so calling an override a second time replaces the table instead of adding to it.
    ''' </summary>
    Public Class clsControlboxFaultEntryDataLOGICDrive
        Inherits clsControlboxFaultEntryAbstract

        ''' <summary>
        ''' The body is empty, so no table is built here. VB implicitly calls the base class's
        ''' parameterless constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Despite the method name, this fills the fault-number-to-group table. Keys are boxed
        ''' values of the fault-number enum, so a lookup only matches when it uses the same enum
        ''' type; a plain Integer key would not match. Dictionary.Add throws ArgumentException on a
        ''' duplicate key, so each fault may appear only once. Several faults can share a group:
        ''' FAULT_20, 26, 27, 35, 164, 37, 38 and 39 all map to GROUP_8 and so share one snapshot
        ''' template.
        ''' </summary>
        Protected Overrides Sub createFaultEntryDataBaseElementSize()
            dicFaultEntryFaultNumberGroupNumber = New Dictionary(Of System.Enum, System.Enum)()
            ' FAULT_UNDEFINED and FAULT_EMPTY map to GROUP_NONE. That group resolves to snapshot
            ' index -1, which has no template, so both faults end in the fallback with
            ' bFaultEntryDefined False.
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_UNDEFINED, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_NONE)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_EMPTY, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_NONE)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_145, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_1)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_1, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_2)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_2, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_3)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_3, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_4)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_4, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_5)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_5, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_5)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_6, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_6)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_7, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_7)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_33, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_7)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_20, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_8)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_26, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_8)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_27, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_8)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_35, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_8)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_164, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_8)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_37, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_8)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_38, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_8)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_39, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_8)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_14, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_9)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_15, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_10)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_16, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_10)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_19, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_10)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_12, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_11)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_13, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_12)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_17, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_12)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_18, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_13)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_21, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_14)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_22, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_15)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_24, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_16)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_23, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_17)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_70, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_18)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_25, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_19)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_28, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_20)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_29, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_21)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_30, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_21)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_32, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_22)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_34, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_23)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_167, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_24)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_168, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_25)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_40, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_26)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_41, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_27)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_44, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_28)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_45, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_28)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_46, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_29)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_47, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_30)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_48, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_31)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_49, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_32)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_50, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_33)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_51, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_33)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_72, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_34)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_73, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_34)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_66, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_35)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_75, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_36)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_71, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_37)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_80, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_38)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_90, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_39)
            dicFaultEntryFaultNumberGroupNumber.Add(enFaultEntryFaultNumberDiagLOGICDrive.FAULT_110, enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_40)
        End Sub

        ''' <summary>
        ''' Despite the method name, this fills the base element length table. It has a single
        ''' entry, key 1 with value 10. Key 1 is also the only key used in both base pattern tables
        ''' below, so all three tables line up on that key.
        ''' </summary>
        Protected Overrides Sub createFaultEntryGroupAssignment()
            dicFaultEntryDataBaseElementLength = New Dictionary(Of Integer, Integer)()
            dicFaultEntryDataBaseElementLength.Add(1, 10)
        End Sub

        ''' <summary>
        ''' Builds the group-to-snapshot-index tables, keyed by the version's minor number. Only
        ''' minor 0 is registered, so a version with any other minor number gets the fallback for
        ''' every fault. Every group from GROUP_NONE to GROUP_40 is listed once. As a result, any
        ''' fault found in the group table also finds a snapshot index.
        ''' </summary>
        Protected Overrides Sub createFaultEntryDataDetailElementSnapshotAssignment()
            dicFaultEntryDataDetailElement = New Dictionary(Of Integer, Dictionary(Of System.Enum, Integer))()
            Dim dicDetailElement As New Dictionary(Of System.Enum, Integer)()
            ' -1 matches no key in dicFaultEntrySnapshotPattern, so GROUP_NONE always falls
            ' through to the fallback template.
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_NONE, -1)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_10, 1)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_4, 2)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_5, 3)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_6, 4)
            ' GROUP_6 and GROUP_14 share index 4, so both render the "Index= {5+0}" template. The
            ' mapping may point many groups to one template, but each group can appear only once.
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_14, 4)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_15, 5)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_24, 6)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_25, 7)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_9, 8)
            ' Groups mapped to 0 resolve to the " - no further data - " template. They still count
            ' as defined, unlike GROUP_NONE.
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_1, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_2, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_3, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_7, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_8, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_11, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_12, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_13, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_16, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_17, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_18, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_19, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_20, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_21, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_22, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_23, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_26, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_27, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_28, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_29, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_30, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_31, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_32, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_33, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_34, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_35, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_36, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_37, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_38, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_39, 0)
            dicDetailElement.Add(enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_40, 0)
            dicFaultEntryDataDetailElement.Add(0, dicDetailElement)
        End Sub

        ''' <summary>
        ''' Base element templates are stored under key 1 in two forms: a multi-line description,
        ''' and a separate system-time-only string. Inside [[ ]], the formula works on ?? and the
        ''' result is what gets shown.
        ''' </summary>
        Protected Overrides Sub createFaultEntryDataBaseElementPattern()
            dicFaultEntryDataBaseElementPattern = New Dictionary(Of Integer, String)()
            dictFaultEntryDataBaseElementPatternSystemTime = New Dictionary(Of Integer, String)()
            ' Lines are separated by vbCr only. The direction formula shows UP for odd values and
            ' DOWN for even ones, so 5 gives "UP" and 4 gives "DOWN". The time formula splits a
            ' count of seconds into days, hours, minutes and seconds. For example, 3725 gives "0
            ' days 01:02:05": 3725/86400 is 0 days, then 3725/3600 is 1 hour, and the remaining
            ' 125 gives 2 minutes and 5 seconds. Doubled quotes produce the literal quotes the
            ' formula text needs.
            Dim strPattern As String = "Direction= {1+0}[[If(Mod(??;2)>=1;""UP"";""DOWN"")]], position= {2+1}" & vbCr & "System time= {4+3}[[Int(??/86400) & "" days "" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]" & vbCr & "Num of drive-alignments= {8+1}"
            dicFaultEntryDataBaseElementPattern.Add(1, strPattern)
            ' This is the compact form of the same time formula: 90061 gives "1d01:01:01". It
            ' reads its field from the same {4+3} used above. The two strings are
            ' separate, so a change to one formula must be copied to the other by hand.
            Dim strSystemTimePattern As String = "{4+3}[[Int(??/86400) & ""d"" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]"
            dictFaultEntryDataBaseElementPatternSystemTime.Add(1, strSystemTimePattern)
        End Sub

        ''' <summary>
        ''' Snapshot templates are keyed 0 to 8, matching the indexes used in the detail table.
        ''' Index 0 is the placeholder text. No template exists under -1, and that gap is what sends
        ''' GROUP_NONE to the fallback.
        ''' </summary>
        Protected Overrides Sub createFaultEntrySnapshotPattern()
            dicFaultEntrySnapshotPattern = New Dictionary(Of Integer, String)()
            Dim strPattern As String = ""
            strPattern = " - no further data - "
            dicFaultEntrySnapshotPattern.Add(0, strPattern)
            strPattern = "time stamp= {4+1}"
            dicFaultEntrySnapshotPattern.Add(1, strPattern)
            ' MOD(??+2^15;2^16)-2^15 reads a 16-bit unsigned value as signed two's complement. For
            ' example, 65535 gives (65535+32768) mod 65536 = 32767, and 32767 - 32768 = -1. A
            ' value of 100 stays 100. The same formula is applied to all three offsets.
            strPattern = "Offset Iu= {0+1}[[MOD(??+2^15;2^16)-2^15]]" & vbCr & "Offset Iv= {2+1}[[MOD(??+2^15;2^16)-2^15]]" & vbCr & "Offset Iw= {4+1}[[MOD(??+2^15;2^16)-2^15]]"
            dicFaultEntrySnapshotPattern.Add(2, strPattern)
            strPattern = "Lost telegrams= {2+3}"
            dicFaultEntrySnapshotPattern.Add(3, strPattern)
            strPattern = "Index= {5+0}"
            dicFaultEntrySnapshotPattern.Add(4, strPattern)
            strPattern = "Revolution= {2+1}, angle= {4+1}"
            dicFaultEntrySnapshotPattern.Add(5, strPattern)
            strPattern = "Power voltage= {5+0} V (DC)"
            dicFaultEntrySnapshotPattern.Add(6, strPattern)
            ' This template has no label and applies the same signed 16-bit conversion. For
            ' example, 65526 shows as "-10 mA (DC) (estimated)".
            strPattern = "{4+1}[[MOD(??+2^15;2^16)-2^15]] mA (DC) (estimated)"
            dicFaultEntrySnapshotPattern.Add(7, strPattern)
            strPattern = "driving time= {4+1}"
            dicFaultEntrySnapshotPattern.Add(8, strPattern)
        End Sub

        ''' <summary>
        ''' Resolves the snapshot template for one fault by going through version minor, fault
        ''' number, group, snapshot index and template. It sets bFaultEntryDefined through ByRef to
        ''' tell the caller whether that chain succeeded. For example, FAULT_5 goes to GROUP_5, then
        ''' index 3, and returns "Lost telegrams= {2+3}".
        ''' </summary>
        Protected Overrides Function getControlboxFaultEntryDiagElementPattern(oVersion As System.Version, intFaultEntryFaultNumber As Integer, intFaultEntryLength As Integer, ByRef bFaultEntryDefined As Boolean) As String
            Dim strReturn As String = ""
            ' Starts as True and is set to False only at the fallback branch. A successful lookup
            ' therefore leaves it True even when the template is the "no further data"
            ' placeholder.
            bFaultEntryDefined = True
            Dim bFound As Boolean = False
            ' oVersion must not be Nothing, because reading .Minor on it would throw. With the
            ' tables built above, only a minor number of 0 gets past this check.
            If dicFaultEntryDataDetailElement.ContainsKey(oVersion.Minor) Then
                ' CType from Integer to an enum does no range check. A number with no named member
                ' becomes an unnamed enum value, the ContainsKey test below then misses, and the
                ' fallback is used.
                Dim enFaultNumber As enFaultEntryFaultNumberDiagLOGICDrive = CType(intFaultEntryFaultNumber, enFaultEntryFaultNumberDiagLOGICDrive)
                Dim enGroupNumber As enFaultEntryFaultGroupNumberDiagLOGICDrive = enFaultEntryFaultGroupNumberDiagLOGICDrive.GROUP_NONE
                Dim dicDetailElement As Dictionary(Of System.Enum, Integer) = dicFaultEntryDataDetailElement(oVersion.Minor)
                If dicFaultEntryFaultNumberGroupNumber.ContainsKey(enFaultNumber) Then
                    ' The stored value is a boxed System.Enum. CObj then CInt gets its integer
                    ' value, and CType turns that into the group enum, so the key matches the
                    ' group-enum keys of the detail table.
                    enGroupNumber = CType(CInt(CObj(dicFaultEntryFaultNumberGroupNumber(enFaultNumber))), enFaultEntryFaultGroupNumberDiagLOGICDrive)
                    If dicDetailElement.ContainsKey(enGroupNumber) Then
                        Dim intSnapshotIndex As Integer = dicDetailElement(enGroupNumber)
                        ' This check fails only for index -1, that is, GROUP_NONE, because every
                        ' other index stored in the detail table has a template.
                        If dicFaultEntrySnapshotPattern.ContainsKey(intSnapshotIndex) Then
                            bFound = True
                            strReturn = dicFaultEntrySnapshotPattern(intSnapshotIndex)
                        End If
                    End If
                End If
            End If
            ' The fallback branch covers three cases: an unregistered minor number, a fault number
            ' missing from the group table, or the GROUP_NONE index. In each case the template is
            ' read from key -1 of dicFaultEntryDataNonDiagElementPattern, which must already hold
            ' that key, or the indexer throws KeyNotFoundException.
            If Not bFound Then
                bFaultEntryDefined = False
                strReturn = dicFaultEntryDataNonDiagElementPattern(-1)
            End If
            Return strReturn
        End Function

    End Class

End Namespace
