' Builds the lookup tables that turn a diagnostic fault number from a controlbox fault entry into
' a display template, then walks those tables to pick one template. The chain runs from fault
' number to group number through dicFaultNumberGroupNumber, from group to template key through the
' per-version link table in dicFaultDetailElement, and from template key to text through
' dicFaultSnapshotPattern. Separate tables hold a base element length and two base element
' patterns, all keyed by 1. Each create method assigns a new dictionary before adding entries, and
' the lookup function needs the three chain tables built before it runs. When any step of the
' chain misses, the function returns the generic non-diagnostic pattern and reports the entry as
' undefined through its ByRef flag.
Imports Garrovik.Communication

Namespace CBCommunicationDataElement
''' <summary>
''' Supplies concrete tables for the abstract fault entry parent by overriding its protected create
''' and lookup members. The class declares no fields of its own; every table it fills is reached
''' through members it does not declare.
''' </summary>
Public Class clsControlboxFaultEntryData
    Inherits clsControlboxFaultEntryAbstract

#Region "Constructor"

    ''' <summary>
    ''' Adds no setup of its own, so each table below exists only after its overriding create method
    ''' has been called.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Creates the group numbers assigned to a specific fault entry fault Number.
    ''' </summary>
    ''' <remarks>
    ''' The information is used to access the fault specific snapshot elements.
    ''' </remarks>
    Protected Overrides Sub createFaultEntryGroupAssignment()

        ' A new dictionary is assigned before the Add calls, so running this method again rebuilds
        ' the table instead of throwing on the first repeated key. Within one run each key may
        ' appear only once, because Dictionary.Add throws ArgumentException on a duplicate key.
        ' Such a throw would stop the build partway and leave a partly filled table behind, so
        ' check for duplicates before adding a line.
        Me.dicFaultNumberGroupNumber = New Dictionary(Of System.Enum, System.Enum)

        ' Fault numbers -1 and -2 are negative Integers cast into the fault number enum. CType to
        ' an enum type accepts any value of the underlying type and does not check that a member
        ' with that value exists. These keys are therefore valid dictionary entries whether or not
        ' the enum names them.
        Me.dicFaultNumberGroupNumber.Add(CType(-1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(0, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(-2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(0, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 1 takes twelve keys from 0 to 2816 in steps of 256. Traced with version minor 0:
        ' fault 768 finds group 1 here, group 1 links to template 0, and the channel text that
        ' opens with the MOSFET temperature is returned.
        Me.dicFaultNumberGroupNumber.Add(CType(0, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(256, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(512, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(768, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1024, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1280, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1536, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1792, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2048, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2304, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2560, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2816, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 2 uses the same twelve steps of 256 shifted up by one, from 1 to 2817. Fault 1025
        ' leaves remainder 1 after division by 256, so it resolves to group 2 and, like group 1,
        ' to template 0. The remainder gives a quick check when a new line is added to one of
        ' these first four blocks.
        Me.dicFaultNumberGroupNumber.Add(CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(257, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(513, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(769, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1025, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1281, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1537, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1793, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2049, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2305, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2561, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2817, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 3 continues the series with remainder 2, from 2 to 2818. Fault 2050 gives 2050 -
        ' 8*256 = 2, so it lands here and, under minor 0, on template 0.
        Me.dicFaultNumberGroupNumber.Add(CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(258, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(514, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(770, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1026, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1282, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1538, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1794, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2050, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2306, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2562, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2818, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 4 closes the first series with remainder 3, from 3 to 2819. No non-negative key
        ' below 3072 has a remainder above 3 in this table, so a fault such as 4 or 260 finds no
        ' group and ends in the generic pattern.
        Me.dicFaultNumberGroupNumber.Add(CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(259, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(515, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(771, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1027, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1283, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1539, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(1795, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2051, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2307, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2563, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(2819, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 5 starts a second series at 3072 with the same step of 256, up to 5888, all with
        ' remainder 0. Version minor 0 still links it to template 0, so fault 4096 shows the same
        ' channel text as fault 0 even though the two faults land in different groups.
        Me.dicFaultNumberGroupNumber.Add(CType(3072, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(3328, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(3584, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(3840, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4096, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4352, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4608, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4864, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5120, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5376, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5632, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5888, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 6 mirrors group 5 with remainder 1, from 3073 to 5889. Groups 1 to 11 all link to
        ' one template under minor 0, so splitting them into groups changes the chosen text only
        ' if a link table for another minor sends them to different templates.
        Me.dicFaultNumberGroupNumber.Add(CType(3073, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(3329, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(3585, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(3841, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4097, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4353, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4609, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4865, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5121, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5377, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5633, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5889, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 7 takes remainder 2 in the second series, from 3074 to 5890. Unlike the first
        ' series, this one has no run with remainder 3, so fault 3075 finds no group.
        Me.dicFaultNumberGroupNumber.Add(CType(3074, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(3330, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(3586, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(3842, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4098, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4354, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4610, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(4866, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5122, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5378, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5634, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(5890, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 8 begins at 6144 and steps by 256 to 8960, twelve keys, all with remainder 0. A
        ' number in between, such as 6145, is absent and ends in the generic pattern.
        Me.dicFaultNumberGroupNumber.Add(CType(6144, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(6400, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(6656, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(6912, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(7168, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(7424, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(7680, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(7936, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(8192, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(8448, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(8704, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(8960, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 9 is a run of twelve consecutive numbers from 33048 to 33059 rather than a
        ' step-256 series. Its keys sit above those of groups 10 and 11, so the order of lines in
        ' this method does not follow numeric key order. That makes no difference to a dictionary,
        ' but a search for a given number has to cover the whole method.
        Me.dicFaultNumberGroupNumber.Add(CType(33048, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33049, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33050, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33051, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33052, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33053, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33054, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33055, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33056, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33057, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33058, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33059, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 10 covers 33024 to 33035, and group 11 takes the next twelve numbers up to 33047.
        ' The span 33024 to 33059 is therefore one unbroken run split three ways, into groups 10,
        ' 11 and 9 in that numeric order. Fault 33036 lands in group 11, not group 10.
        Me.dicFaultNumberGroupNumber.Add(CType(33024, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33025, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33026, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33027, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33028, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33029, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33030, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33031, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33032, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33033, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33034, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33035, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' 33036 directly follows group 10's last key 33035. Groups 9, 10 and 11 all link to
        ' template 0 under minor 0, so within this class the split has no visible effect on the
        ' chosen template.
        Me.dicFaultNumberGroupNumber.Add(CType(33036, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33037, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33038, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33039, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33040, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33041, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33042, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33043, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33044, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33045, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33046, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(33047, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 12 is another step-256 series, from 9216 to 12032. It is the first group in key
        ' order that links to a template other than 0. Under minor 0 it goes to template 3, the
        ' channel text that reads an Actuator-ID instead of a MOSFET temperature, so fault 9472
        ' traces to that text.
        Me.dicFaultNumberGroupNumber.Add(CType(9216, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(9472, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(9728, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(9984, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(10240, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(10496, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(10752, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(11008, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(11264, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(11520, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(11776, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(12032, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 13 mixes two shapes: seven step-256 keys from 12288 to 13824 and, further down,
        ' five consecutive keys starting at 15873. Under minor 0 it links to template 1, the
        ' sum-overcurrent text, so fault 12544 and fault 15875 show the same template.
        Me.dicFaultNumberGroupNumber.Add(CType(12288, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(12544, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(12800, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(13056, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(13312, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(13568, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(13824, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        ' 15873 to 15877 sit between 15872 (group 20) and 15878 (group 21), so three groups share
        ' one stretch of seven consecutive numbers. Changing any of these seven keys requires
        ' checking the neighbouring blocks as well.
        Me.dicFaultNumberGroupNumber.Add(CType(15873, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15874, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15875, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15876, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15877, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 14 starts with five step-256 keys from 14080 to 15104 and then takes seven
        ' consecutive keys from 32768. Traced under minor 0, fault 14336 reaches the text with
        ' minimum and maximum position records.
        Me.dicFaultNumberGroupNumber.Add(CType(14080, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(14336, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(14592, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(14848, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15104, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        ' 32768 is the first key in this table at or above 2^15. It and 32769 to 32774 sit below
        ' the 33024 run of groups 10, 11 and 9, and no group claims the numbers in between, so
        ' fault 32775 ends in the generic pattern.
        Me.dicFaultNumberGroupNumber.Add(CType(32768, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(32769, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(32770, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(32771, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(32772, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(32773, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(32774, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 15 begins a block of consecutive numbers at 15360 and takes twelve of them, 15360
        ' to 15371; group 16 continues at 15372. Both link to template 4 under minor 0, the
        ' channel text that starts with a strain gauge value.
        Me.dicFaultNumberGroupNumber.Add(CType(15360, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15361, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15362, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15363, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15364, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15365, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15366, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15367, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15368, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15369, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15370, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15371, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 16 takes 15372 to 15383, straight after group 15. The boundary between the two
        ' groups falls inside a consecutive run, so it can only be read from these lines and not
        ' derived from the numbers.
        Me.dicFaultNumberGroupNumber.Add(CType(15372, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15373, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15374, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15375, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15376, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15377, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15378, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15379, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15380, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15381, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15382, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15383, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 17 holds only 15384 and 15385, the two numbers between groups 16 and 18. Fault
        ' 15385 still resolves to template 4 under minor 0, like its neighbours.
        Me.dicFaultNumberGroupNumber.Add(CType(15384, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(17, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15385, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(17, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 18 begins at 15386 and, like groups 15 to 17, links to template 4 under minor 0.
        ' Faults 15360, 15384 and 15386 therefore produce the same strain gauge text although they
        ' lie in three different groups.
        Me.dicFaultNumberGroupNumber.Add(CType(15386, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15387, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15388, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15389, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15390, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(3103, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15392, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15393, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15394, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15395, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15396, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15397, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 19 covers 15616 to 15627, twelve consecutive keys. It links to template 3 under
        ' minor 0, the Actuator-ID channel text that it shares with group 12.
        Me.dicFaultNumberGroupNumber.Add(CType(15616, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15617, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15618, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15619, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15620, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15621, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15622, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15623, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15624, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15625, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15626, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(15627, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 20 holds only 15872, which links to template 1 under minor 0. The next number,
        ' 15873, belongs to group 13, which also links to template 1, so both faults show the
        ' sum-overcurrent text.
        Me.dicFaultNumberGroupNumber.Add(CType(15872, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(20, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 21 holds only 15878, the number after group 13's last key 15877, and links to
        ' template 5, the system oriented text. Faults 15877 and 15878 are therefore adjacent
        ' numbers that show different templates.
        Me.dicFaultNumberGroupNumber.Add(CType(15878, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(21, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Groups 22 and 23 each hold one key, 16128 and 16129, and both link to template 5 under
        ' minor 0.
        Me.dicFaultNumberGroupNumber.Add(CType(16128, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(22, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(16129, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(23, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Groups 24 and 25 are single keys 256 apart, 16384 and 16640. Under minor 0, 16384 goes
        ' to template 5 and 16640 goes to template 1, so these two neighbouring groups show
        ' different text.
        Me.dicFaultNumberGroupNumber.Add(CType(16384, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(24, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(16640, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(25, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Groups 26 to 29 continue with single keys 256 apart: 16896, 17152, 17408 and 17664. All
        ' four link to template 5 under minor 0.
        Me.dicFaultNumberGroupNumber.Add(CType(16896, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(26, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(17152, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(27, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(17408, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(28, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17664, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(29, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 30 begins at 17920 and links to template 3 under minor 0, so these faults show the
        ' Actuator-ID channel text.
        Me.dicFaultNumberGroupNumber.Add(CType(17920, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17921, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17922, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17923, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17924, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17925, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17926, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17927, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17928, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17929, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17930, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17931, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(17933, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 31 covers 18176 to 18187, twelve consecutive keys, and links to template 4 under
        ' minor 0. Fault 18180 therefore shows the strain gauge channel text.
        Me.dicFaultNumberGroupNumber.Add(CType(18176, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18177, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18178, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18179, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18180, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18181, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18182, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18183, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18184, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18185, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18186, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18187, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 32 starts at 18188, directly after group 31's last key, and takes the twelve
        ' numbers up to 18199.
        Me.dicFaultNumberGroupNumber.Add(CType(18188, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18189, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18190, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18191, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18192, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18193, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18194, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18195, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18196, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18197, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18198, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18199, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(32, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 33 holds 18200 and 18201, which close the consecutive run that started at 18176.
        ' Like group 31, it links to template 4 under minor 0.
        Me.dicFaultNumberGroupNumber.Add(CType(18200, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(33, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18201, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(33, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Groups 34 and 35 hold twelve consecutive keys each, 18432 to 18443 and 18688 to 18699,
        ' with first keys 256 apart. Traced under minor 0, fault 18440 resolves to group 34 and
        ' then to the MOSFET channel text of template 0.
        Me.dicFaultNumberGroupNumber.Add(CType(18432, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18433, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18434, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18435, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18436, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18437, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18438, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18439, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18440, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18441, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18442, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18443, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 35 starts exactly 256 above group 34's first key and has the same length. Under
        ' minor 0 it leads to the same template as group 34.
        Me.dicFaultNumberGroupNumber.Add(CType(18688, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18689, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18690, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18691, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18692, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18693, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18694, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18695, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18696, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18697, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18698, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(18699, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Groups 36 to 47 take one key each, from 20736 to 20747, in step with the group number:
        ' fault 20736 + k lands in group 36 + k for k from 0 to 11. For example, fault 20740 gives
        ' group 40, which links to template 5 under minor 0.
        Me.dicFaultNumberGroupNumber.Add(CType(20736, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(36, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(20737, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(37, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(20738, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(38, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(20739, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(39, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(20740, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(40, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(20741, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(41, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(20742, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(42, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(20743, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(43, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(20744, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(44, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(20745, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(45, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(20746, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(46, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' 20747 is the last of this run of one-key groups. Fault 20748 has no entry and ends in
        ' the generic pattern.
        Me.dicFaultNumberGroupNumber.Add(CType(20747, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(47, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 48 takes three step-256 keys: 23040, 23296 and 23552. Traced under minor 0, fault
        ' 23296 selects template 6, the cascading slave text, which repeats the time, temperature
        ' and voltage lines of the base pattern.
        Me.dicFaultNumberGroupNumber.Add(CType(23040, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(48, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(23296, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(48, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(23552, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(48, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Groups 49 to 51 are the single keys 23808, 23809 and 23810, one group each, and all link
        ' to template 5 under minor 0.
        Me.dicFaultNumberGroupNumber.Add(CType(23808, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(49, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(23809, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(50, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(23810, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(51, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Groups 52 to 55 follow the same one-key-per-group rule starting at 25600: fault 25600 +
        ' k lands in group 52 + k for k from 0 to 3.
        Me.dicFaultNumberGroupNumber.Add(CType(25600, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(52, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(25601, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(53, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(25602, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(54, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        Me.dicFaultNumberGroupNumber.Add(CType(25603, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(55, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


        ' Group 56 breaks the one-key rule and takes three numbers, 25604 to 25606. These are the
        ' last keys of the table, and all three link to template 5 under minor 0.
        Me.dicFaultNumberGroupNumber.Add(CType(25604, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(56, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(25605, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(56, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))
        Me.dicFaultNumberGroupNumber.Add(CType(25606, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag), CType(56, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag))


    End Sub


    ''' <summary>
    ''' Creates an instance of a dictionary storing the length of the fault entry element
    ''' for different controlbox versions. 
    ''' </summary>
    ''' <remarks>
    ''' With regard different controlbox versions the fault entry length might change.
    ''' </remarks>
    Protected Overrides Sub createFaultEntryDataBaseElementSize()

        ' As with the other create methods, the dictionary is replaced rather than cleared, so any
        ' reference held to the previous instance keeps its old entries.
        Me.dicFaultBaseElementLength = New Dictionary(Of Integer, Integer)

        ' This is the only entry: key 1 with value 8. A lookup with any other key finds nothing
        ' here. Its key space is separate from dicFaultDetailElement, whose only outer key is 0.
        Me.dicFaultBaseElementLength.Add(1, 8)

    End Sub

    ''' <summary>
    ''' Creates an instance of a dictionary assigning a fault entry snapshot pattern or multiple snapshot patterns to each fault entry group and the corresponding fault entry snapshot pattern for different controlbox versions. 
    ''' </summary>
    ''' <remarks>
    ''' The contents of the fault entry is read from the same field of the communication. However the interpretation
    ''' of the contents is done by the snapshot pattern assigned to a fault entry group.
    ''' </remarks>
    Protected Overrides Sub createFaultEntryDataDetailElementSnapshotAssignment()

        ' The outer key is compared with oVersion.Minor when a pattern is requested. The inner
        ' values are keys into dicFaultSnapshotPattern. Template 0 serves groups 1 to 11, 34
        ' and 35. Template 1 serves groups 13, 20 and 25, and template 2 serves group 14. Template
        ' 3 serves groups 12, 19 and 30. Template 4 serves groups 15 to 18, 31 and 33. Template 5
        ' serves groups 21 to 24, 26 to 29, 36 to 47 and 49 to 56, and template 6 serves only
        ' group 48. Inner keys must be Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag values, because a key of
        ' any other enum type never matches the lookup.
        Me.dicFaultDetailElement = New Dictionary(Of Integer, Dictionary(Of System.Enum, Integer))

        'Create instance of Dictionary (system oriented fault message)
        Dim dictFaultEnumPatternLinkSystem As New Dictionary(Of System.Enum, Integer)

        'This dictionary should always contain all groups of any fault number
        ' 0_Fault Entry not valid/ result of abort message
        dictFaultEnumPatternLinkSystem.Add(CType(0, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), -1)

        ' 1_Internal Control HW  (12)
        dictFaultEnumPatternLinkSystem.Add(CType(1, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 2_ HW close values notable (13) 
        dictFaultEnumPatternLinkSystem.Add(CType(2, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 3_Fault Entry detection of MOSFET-error(15)
        dictFaultEnumPatternLinkSystem.Add(CType(3, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 4_Fault Entry Current Controller Error(14)
        dictFaultEnumPatternLinkSystem.Add(CType(4, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 5_Fault Entry Current Controller Error(14)
        dictFaultEnumPatternLinkSystem.Add(CType(5, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 6_Fault Entry Current Controller Error(14)
        dictFaultEnumPatternLinkSystem.Add(CType(6, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 7_Fault Entry Current Controller Error(14)
        dictFaultEnumPatternLinkSystem.Add(CType(7, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 8_Fault Entry Current Controller Error(14)
        dictFaultEnumPatternLinkSystem.Add(CType(8, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 9_Fault Entry Internal Controlbox State Machine Error(17)
        dictFaultEnumPatternLinkSystem.Add(CType(9, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 10_Fault Entry Internal Controlbox State Machine Error(17)
        dictFaultEnumPatternLinkSystem.Add(CType(10, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 11_Fault Entry Internal Controlbox State Machine Error(17)
        dictFaultEnumPatternLinkSystem.Add(CType(11, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 12_Fault Entry Fault Pattern Shaking(16)
        dictFaultEnumPatternLinkSystem.Add(CType(12, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 3)
        ' 13_Fault Entry Fault Pattern Shaking Controlbox Power Supply System Error(24)
        dictFaultEnumPatternLinkSystem.Add(CType(13, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 1)
        ' 14_Fault Entry Fault Pattern Shaking Controlbox Power Supply System Error(24)
        dictFaultEnumPatternLinkSystem.Add(CType(14, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 2)
        ' 15_Fault Entry Fault Pattern Shaking Controlbox Power Supply System Error(24)
        dictFaultEnumPatternLinkSystem.Add(CType(15, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 4)
        ' 16_Fault Entry Fault Pattern Shaking Controlbox Power Supply System Error(24)
        dictFaultEnumPatternLinkSystem.Add(CType(16, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 4)
        ' 17_Fault Entry Fault Pattern Shaking Controlbox Power Supply System Error(24)
        dictFaultEnumPatternLinkSystem.Add(CType(17, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 4)
        ' 18_"Undervoltage(U<1) with net-prefault (25)"
        dictFaultEnumPatternLinkSystem.Add(CType(18, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 4)
        ' 19_"Overvoltage(U>2) with net-prefault (25)"
        dictFaultEnumPatternLinkSystem.Add(CType(19, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 3)
        ' 20_"Net overvoltage on (spontaneous)(U>2) without net-prefault (18)"
        dictFaultEnumPatternLinkSystem.Add(CType(20, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 1)
        ' 21_"Instability of controlbox internal powersupply (net up/down) (18)"
        dictFaultEnumPatternLinkSystem.Add(CType(21, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 22_"Instability of controlbox internal powersupply (net up/down) (18)/ "
        dictFaultEnumPatternLinkSystem.Add(CType(22, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 23_"Instability of controlbox internal powersupply (net up/down) (18)"
        dictFaultEnumPatternLinkSystem.Add(CType(23, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 24_"Group dip caught (net up/down) (19)"
        dictFaultEnumPatternLinkSystem.Add(CType(24, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 25_"Group dip caught (net up/down) (19)" (Solenoid+ var PMM)
        dictFaultEnumPatternLinkSystem.Add(CType(25, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 1)
        ' 26_"Instability of controlbox internal powersupply (net up/down) (18)"
        dictFaultEnumPatternLinkSystem.Add(CType(26, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 27_"Instability of controlbox internal powersupply (net up/down) (18)/ "
        dictFaultEnumPatternLinkSystem.Add(CType(27, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 28_"Instability of controlbox internal powersupply (net up/down) (18)"
        dictFaultEnumPatternLinkSystem.Add(CType(28, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 29_"Group dip caught (net up/down) (19)"
        dictFaultEnumPatternLinkSystem.Add(CType(29, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 30_Fault Entry Fuse Fault & rectifiers thermal overload (T>100°C) (20)
        dictFaultEnumPatternLinkSystem.Add(CType(30, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 3)
        ' 31_Fault Entry Fault Pattern Shaking Controlbox Power Supply System Error(24)
        dictFaultEnumPatternLinkSystem.Add(CType(31, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 4)
        ' " 33_Fessgh group dip caught (net up/down) (19)"
        dictFaultEnumPatternLinkSystem.Add(CType(33, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 4)
        ' 34_Fault Entry Channel feedback detected..
        dictFaultEnumPatternLinkSystem.Add(CType(34, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 35_Fault Entry LLSyncLost derived ActuatorFault
        dictFaultEnumPatternLinkSystem.Add(CType(35, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 0)
        ' 36_Fault Entry Cascading AUX-Fault
        dictFaultEnumPatternLinkSystem.Add(CType(36, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 37_Fault Entry Cascading Not-Aus
        dictFaultEnumPatternLinkSystem.Add(CType(37, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 38_Fault Entry Cascading Overall-Fehler
        dictFaultEnumPatternLinkSystem.Add(CType(38, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 39_Fault Entry Cascading SLOW-Master-Fehler
        dictFaultEnumPatternLinkSystem.Add(CType(39, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 40_Fault Entry Cascading Stop-Fehler
        dictFaultEnumPatternLinkSystem.Add(CType(40, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 41_Fault Entry Cascading Abschalt-Fehler
        dictFaultEnumPatternLinkSystem.Add(CType(41, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 42_Fault Entry Cascading Drive-Disable-Fehler
        dictFaultEnumPatternLinkSystem.Add(CType(42, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 43_Fault Entry Cascading SLOW-Fehler
        dictFaultEnumPatternLinkSystem.Add(CType(43, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 44_Fault Entry Cascading Verzögerungs-Fehler
        dictFaultEnumPatternLinkSystem.Add(CType(44, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 45_Fault Entry Cascading NSU-LastError
        dictFaultEnumPatternLinkSystem.Add(CType(45, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 46_Fault Entry Cascading NE-Fehler
        dictFaultEnumPatternLinkSystem.Add(CType(46, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 47_Fault Entry Cascading UVSP-Fehler
        dictFaultEnumPatternLinkSystem.Add(CType(47, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 48_Fault Entry Cascading UVLP-Fehler or Cascading NE-L
        dictFaultEnumPatternLinkSystem.Add(CType(48, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 6)
        ' 49_Fault Entry Cascading UVHP-Fehler
        dictFaultEnumPatternLinkSystem.Add(CType(49, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 50_Fault Entry LL-MasterError/ Ring-Error
        dictFaultEnumPatternLinkSystem.Add(CType(50, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 51_Fault Entry LL-SlaveError/ Ring-Error
        dictFaultEnumPatternLinkSystem.Add(CType(51, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 52_Fault Entry LL-SyncMasterError/ Ring-Error
        dictFaultEnumPatternLinkSystem.Add(CType(52, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 53_Fault Entry LL-SyncSlaveError/ Ring-Error
        dictFaultEnumPatternLinkSystem.Add(CType(53, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 54_Fault Entry LL-SyncError sync Error unknown/ Ring-Error
        dictFaultEnumPatternLinkSystem.Add(CType(54, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 55_Fault Entry Cascading Not-Aus
        dictFaultEnumPatternLinkSystem.Add(CType(55, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)
        ' 56_Fault Entry Cascading Overall-Fehler
        dictFaultEnumPatternLinkSystem.Add(CType(56, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag), 5)

        ' The link table is stored under outer key 0 only, so
        ' getControlboxFaultEntryDiagElementPattern resolves a template only when oVersion.Minor
        ' is 0, and any other minor goes straight to the generic pattern. To serve another minor,
        ' add another inner dictionary under that key.
        Me.dicFaultDetailElement.Add(0, dictFaultEnumPatternLinkSystem)

    End Sub


    ''' <summary>
    ''' Creates an instance of a dictionary storing the pattern of the fault entry element
    ''' for different controlbox versions. With regard different controlbox versions 
    ''' the interpretation of the fault entry snapshot fields might change.
    ''' </summary>
    ''' <remarks>
    ''' With regard different controlbox versions the interpretation of the fault entry
    ''' snapshot fields might change.
    ''' </remarks>
    Protected Overrides Sub createFaultEntryDataBaseElementPattern()

        ' The full base pattern and a shorter system time pattern are rebuilt together, both keyed
        ' by 1 only, the same key as the base element length table.
        Me.dicFaultBaseElementPattern = New Dictionary(Of Integer, String)
        dictFaultBaseElementPatternSystemTime = New Dictionary(Of Integer, String)

        ' The template text is built by appending lines. vbCr alone ends each line, and the last
        ' line gets none, so the pattern has no trailing break.
        Dim strVersion1_Pattern As String = ""

        ' The system time line wraps a spreadsheet-style expression in [[ ]], with ?? marking
        ' where a value goes and ; as the argument separator. Each ChrW(34) supplies a double
        ' quote, so days, 00 and : become quoted literals inside the expression. Traced with ?? =
        ' 90061: Int(90061/86400) = 1, Mod leaves 3661, and 3661/3600 gives hour 1. The remaining
        ' 61 gives minute 1 and second 1, so the text reads 1 days 01:01:01.
        strVersion1_Pattern &= "System time= " & "{2+3}[[Int(??/86400) & " & ChrW(34) & " days " & ChrW(34) & " & Text(Int(Mod(??;86400)/3600);" & ChrW(34) & "00" & ChrW(34) & ") & " & ChrW(34) & ":" & ChrW(34) & " & Text(Int(Mod(Mod(??;86400);3600)/60);" & ChrW(34) & "00" & ChrW(34) & ") & " & ChrW(34) & ":" & ChrW(34) & " & Text(Mod(Mod(Mod(??;86400);3600);60);" & ChrW(34) & "00" & ChrW(34) & ")]]" & vbCr
        ' {6} has no +n part and no [[ ]] formula follows it, so nothing in this text converts the
        ' value before the °C unit.
        strVersion1_Pattern &= "Rectifier temp= {6} °C" & vbCr
        ' 2^(-2) is a factor of one quarter, so ?? = 100 gives 25, shown before V (DC). This last
        ' line has no vbCr.
        strVersion1_Pattern &= "Power voltage= {7+0}[[??*2^(-2)]] V (DC)"

        Me.dicFaultBaseElementPattern.Add(1, strVersion1_Pattern)

        ' Uses the same arithmetic as the system time line of the full pattern, but with d instead
        ' of days and no label, so ?? = 90061 gives 1d01:01:01.
        Dim strVersion1_SystemTime As String = "{2+3}[[Int(??/86400) & " & ChrW(34) & "d" & ChrW(34) & " & Text(Int(Mod(??;86400)/3600);" & ChrW(34) & "00" & ChrW(34) & ") & " & ChrW(34) & ":" & ChrW(34) & " & Text(Int(Mod(Mod(??;86400);3600)/60);" & ChrW(34) & "00" & ChrW(34) & ") & " & ChrW(34) & ":" & ChrW(34) & " & Text(Mod(Mod(Mod(??;86400);3600);60);" & ChrW(34) & "00" & ChrW(34) & ")]]"

        dictFaultBaseElementPatternSystemTime.Add(1, strVersion1_SystemTime)

    End Sub


    ''' <summary>
    ''' Creates an instance of a dictionary assigning a fault entry snapshot pattern to each   
    ''' fault entry snapshot pattern for different controlbox versions. 
    ''' </summary>
    ''' <remarks>
    ''' The contents of the fault entry is read from the same field of the communication. However the interpretation
    ''' of the contents is done by the snapshot pattern assigned to a snapshot type.
    ''' </remarks>
    Protected Overrides Sub createFaultEntrySnapshotPattern()

        ' The values are typed Object, but the lookup function assigns them directly to a String,
        ' so each value is converted to String when returned; all values stored here are strings.
        ' Keys 0 to 6 are the template numbers that the link table refers to.
        Me.dicFaultSnapshotPattern = New Dictionary(Of Integer, Object)

        'insert initial pattern that do not undergo any changes
        Dim strPattern As String = ""

        ''Pattern for channel oriented fault
        strPattern = "Channel oriented fault:" & vbCr
        ' Template 0 is built from field references in braces and formulas in [[ ]]. This method
        ' only stores the text, and nothing here evaluates the braces or formulas.
        strPattern &= "MOSFET temp_max= {0+0} °C" & vbCr
        ' The factor 2^(-2) scales the current by one quarter.
        strPattern &= "Current motor log_time_avg= {2+0}[[*2^(-2)]] [A]" & vbCr
        ' ?? - Int(??/64)*64 keeps the remainder after division by 64, the low six bits. With ?? =
        ' 200 this gives 200 - 3*64 = 8, and 8*2^(-2) = 2.
        strPattern &= "Current motor last_up_avg= {3+0}[[(??-(Int(??/64)*64))*2^(-2)]]" & vbCr
        ' Int(Mod(??;256)/64) takes bits 6 and 7 of the low byte and adds the low four bits of the
        ' high byte times 4. With ?? = 837, Mod gives 69 and Int(69/64) = 1; Int(837/256) = 3,
        ' whose low four bits are 3, and 3*4 = 12. Then 1 + 12 = 13, and 13*2^(-2) = 3.25.
        strPattern &= "Current motor last_up_max= {3+1}[[((Int((Mod(??;256))/64))+(((Int(??/256))-(Int((Int(??/256))/16)*16))*4))*2^(-2)]]" & vbCr
        ' This uses the top four bits of the low byte plus the low two bits of the high byte times
        ' 16. With ?? = 837, Int(69/16) = 4; 3 - Int(3/4)*4 = 3, and 3*16 = 48. Then 4 + 48 = 52,
        ' and 52*2^(-2) = 13.
        strPattern &= "Current motor last_down_avg= {4+1}[[((Int((Mod(??;256))/16))+(((Int(??/256))-(Int((Int(??/256))/4)*4))*16))*2^(-2)]]" & vbCr
        ' Int(??/4) drops the low two bits before scaling, so ?? = 200 gives 50 and then 12.5, and
        ' 203 also gives 12.5.
        strPattern &= "Current motor last_down_max= {5+0}[[(Int(??/4))*2^(-2)]]" & vbCr
        ' UP is chosen only when Int(??/128) equals exactly 1, that is for ?? from 128 to 255. A
        ' value of 100 gives DOWN, and so does 300, whose quotient is 2. The position formula
        ' returns ?? unchanged up to 16383 and abs(32768-??) above that: 500 stays 500, 32760
        ' becomes 8, and 16384 gives abs(16384) = 16384.
        strPattern &= "Direction= {7+0}[[If(Int(??/128)=1;" & ChrW(34) & "UP" & ChrW(34) & ";" & ChrW(34) & "DOWN" & ChrW(34) & ")]], position= {6+1}[[If(??>(16384-1);abs(32768-??);??)]]"
        ' Add would throw on a repeated key, so each template number appears once. Reusing
        ' strPattern is harmless because each assignment and each &= produce a new string, and the
        ' Add has already stored the finished text.
        Me.dicFaultSnapshotPattern.Add(0, strPattern)

        ''Pattern for sumOc oriented fault
        strPattern = "Sum-overcurrent oriented fault:" & vbCr
        ' Template 1 keeps template 0's layout except for the current lines near the top. The log
        ' time current reads {1+0} instead of {2+0}, and a new channel number line reads {2+0}
        ' with no formula.
        strPattern &= "MOSFET temp_max= {0+0} °C" & vbCr
        strPattern &= "Current_max motor log_time_avg= {1+0}[[*2^(-2)]] [A]" & vbCr
        strPattern &= "Channel num of current_max= {2+0}" & vbCr
        strPattern &= "Current motor last_up_avg= {3+0}[[(??-(Int(??/64)*64))*2^(-2)]] [A]" & vbCr
        strPattern &= "Current motor last_up_max= {3+1}[[((Int((Mod(??;256))/64))+(((Int(??/256))-(Int((Int(??/256))/16)*16))*4))*2^(-2)]] [A]" & vbCr
        strPattern &= "Current motor last_down_avg= {4+1}[[((Int((Mod(??;256))/16))+(((Int(??/256))-(Int((Int(??/256))/4)*4))*16))*2^(-2)]] [A]" & vbCr
        strPattern &= "Current motor last_down_max= {5+0}[[(Int(??/4))*2^(-2)]] [A]" & vbCr
        strPattern &= "Direction= {7+0}[[If(Int(??/128)=1;" & ChrW(34) & "UP" & ChrW(34) & ";" & ChrW(34) & "DOWN" & ChrW(34) & ")]], position= {6+1}[[If(??>(16384-1);abs(32768-??);??)]]"
        Me.dicFaultSnapshotPattern.Add(1, strPattern)

        ''Pattern for group/syncLost oriented fault
        strPattern = "Group/synchronisation-lost oriented fault:" & vbCr
        ' Template 2 reads two position records instead of one. The minimum record uses {1+0} for
        ' direction and {0+1} for position, and the maximum record uses {4+0} and {3+1}. The
        ' formulas match template 0, so 130 still gives UP and 32760 still gives 8.
        strPattern &= "Min pos log_time: " & "direction= {1+0}[[If(Int(??/128)=1;" & ChrW(34) & "UP" & ChrW(34) & ";" & ChrW(34) & "DOWN" & ChrW(34) & ")]], position= {0+1}[[If(??>(16384-1);abs(32768-??);??)]]" & vbCr
        strPattern &= "Current motor (min pos) log_time_avg= {2+0}[[*2^(-2)]] [A]" & vbCr
        ' Both channel numbers come from the same field, {7+0}. This line keeps the low four bits
        ' with ?? - Int(??/16)*16, and the final line takes Int(??/16). With ?? = 90 this line
        ' gives 90 - 80 = 10, and the final line gives 5.
        strPattern &= "Channel num of current (min pos)= {7+0}[[??-(Int(??/16)*16)]]" & vbCr
        strPattern &= "Max pos log_time: " & "direction= {4+0}[[If(Int(??/128)=1;" & ChrW(34) & "UP" & ChrW(34) & ";" & ChrW(34) & "DOWN" & ChrW(34) & ")]], position= {3+1}[[If(??>(16384-1);abs(32768-??);??)]]" & vbCr
        strPattern &= "Current motor (max pos) log_time_avg= {5+0}[[*2^(-2)]] [A]" & vbCr
        ' Int(??/16) yields only the upper four bits while ?? stays below 256; a larger value
        ' would carry its higher bits into this number too.
        strPattern &= "Channel num of current (max pos)= {7+0}[[Int(??/16)]]"
        Me.dicFaultSnapshotPattern.Add(2, strPattern)

        ''Pattern for channel oriented fault
        strPattern = "Channel oriented fault:" & vbCr
        ' Template 3 opens with an Actuator-ID read from {0+1}, with no formula, instead of the
        ' MOSFET temperature. Its current, direction and position lines use the same bit formulas
        ' as template 0.
        strPattern &= "Actuator-ID= {0+1}" & vbCr
        strPattern &= "Current motor log_time_avg= {2+0}[[??*2^(-2)]] [A]" & vbCr
        strPattern &= "Current motor last_up_avg= {3+0}[[(??-(Int(??/64)*64))*2^(-2)]] [A]" & vbCr
        strPattern &= "Current motor last_up_max= {3+1}[[((Int((Mod(??;256))/64))+(((Int(??/256))-(Int((Int(??/256))/16)*16))*4))*2^(-2)]] [A]" & vbCr
        strPattern &= "Current motor last_down_avg= {4+1}[[((Int((Mod(??;256))/16))+(((Int(??/256))-(Int((Int(??/256))/4)*4))*16))*2^(-2)]] [A]" & vbCr
        strPattern &= "Current motor last_down_max= {5+0}[[(Int(??/4))*2^(-2)]] [A]" & vbCr
        strPattern &= "Direction= {7+0}[[If(Int(??/128)=1;" & ChrW(34) & "UP" & ChrW(34) & ";" & ChrW(34) & "DOWN" & ChrW(34) & ")]], position= {6+1}[[If(??>(16384-1);abs(32768-??);??)]]"
        Me.dicFaultSnapshotPattern.Add(3, strPattern)

        ''Pattern for channel oriented fault
        strPattern = "Channel oriented fault:" & vbCr
        ' Template 4 replaces the first line with a strain gauge value from {0+0}, shown without a
        ' formula. Its remaining lines use the same fields and bit formulas as templates 0 and 3.
        strPattern &= "Strain gauge value= {0+0}" & vbCr
        strPattern &= "Current motor log_time_avg= {2+0}[[*2^(-2)]] [A]" & vbCr
        strPattern &= "Current motor last_up_avg= {3+0}[[(??-(Int(??/64)*64))*2^(-2)]] [A]" & vbCr
        strPattern &= "Current motor last_up_max= {3+1}[[((Int((Mod(??;256))/64))+(((Int(??/256))-(Int((Int(??/256))/16)*16))*4))*2^(-2)]] [A]" & vbCr
        strPattern &= "Current motor last_down_avg= {4+1}[[((Int((Mod(??;256))/16))+(((Int(??/256))-(Int((Int(??/256))/4)*4))*16))*2^(-2)]] [A]" & vbCr
        strPattern &= "Current motor last_down_max= {5+0}[[(Int(??/4))*2^(-2)]] [A]" & vbCr
        strPattern &= "Direction= {7+0}[[If(Int(??/128)=1;" & ChrW(34) & "UP" & ChrW(34) & ";" & ChrW(34) & "DOWN" & ChrW(34) & ")]], position= {6+1}[[If(??>(16384-1);abs(32768-??);??)]]"
        Me.dicFaultSnapshotPattern.Add(4, strPattern)

        ''Pattern for system oriented fault
        strPattern = "System oriented/generalized fault:" & vbCr
        ' Template 5 describes the controlbox as a whole: maximum current, maximum motor
        ' temperature, sum current and a driving time, with channel numbers attached to the two
        ' maxima.
        strPattern &= "MOSFET temp_max= {0+0} °C" & vbCr
        strPattern &= "Current motor max (controlbox)= {1+0}[[*2^(-2)]] [A]" & vbCr
        ' Field {3+0} is shared between this line and the motor temperature channel line. The low
        ' four bits go here, and Int(??/16) goes there. With ?? = 35, this line gives 35 - 32 = 3
        ' and the other gives 2.
        strPattern &= "Channel num current_max= {3+0}[[??-(Int(??/16)*16)]]" & vbCr
        strPattern &= "Motor temp_max (controlbox)= {2+0} °C" & vbCr
        strPattern &= "Channel num motor_temp_max= {3+0}[[Int(??/16)]]" & vbCr
        strPattern &= "Sum-current motor log_time (controlbox)= {4+0}[[*2^(-2)]] [A]" & vbCr
        ' {5+2} is the only field reference in these templates with +2. It has no formula, and as
        ' the last line it ends without vbCr.
        strPattern &= "Driving time last longest compl. cycle= {5+2}"
        Me.dicFaultSnapshotPattern.Add(5, strPattern)

        ''Pattern for cascading fault
        strPattern = "Cascading slave fault:" & vbCr
        ' Template 6 repeats the three lines of the key 1 base pattern word for word (system time,
        ' rectifier temperature and power voltage) after a slave fault code from {0+1}. An edit to
        ' one copy of those lines is not carried over to the other.
        strPattern &= "Slave fault code= {0+1}" & vbCr
        strPattern &= "System time= " & "{2+3}[[Int(??/86400) & " & ChrW(34) & " days " & ChrW(34) & " & Text(Int(Mod(??;86400)/3600);" & ChrW(34) & "00" & ChrW(34) & ") & " & ChrW(34) & ":" & ChrW(34) & " & Text(Int(Mod(Mod(??;86400);3600)/60);" & ChrW(34) & "00" & ChrW(34) & ") & " & ChrW(34) & ":" & ChrW(34) & " & Text(Mod(Mod(Mod(??;86400);3600);60);" & ChrW(34) & "00" & ChrW(34) & ")]]" & vbCr
        strPattern &= "Rectifier temp= {6} °C" & vbCr
        strPattern &= "Power voltage= {7+0}[[??*2^(-2)]] V (DC)"
        Me.dicFaultSnapshotPattern.Add(6, strPattern)

    End Sub


    ''' <summary>
    ''' Provides the pattern of the diagnostic fault entry element.
    ''' </summary>
    ''' <param name="oVersion"></param>
    ''' <param name="intFaultEntryFaultNumber"></param>
    ''' <param name="intFaultEntryLength"></param>
    ''' <param name="bFaultEntryDefined"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function getControlboxFaultEntryDiagElementPattern(ByVal oVersion As Version, _
                                                                                ByVal intFaultEntryFaultNumber As Integer, _
                                                                                ByVal intFaultEntryLength As Integer, _
                                                                                ByRef bFaultEntryDefined As Boolean) As String
        ' ret starts empty but is always overwritten, either by a template found through the chain
        ' or by the generic pattern in the fallback.
        Dim ret As String = ""
        ' The ByRef flag is set to True first and reset to False only in the fallback, so the
        ' caller sees True exactly when a snapshot template was found.
        bFaultEntryDefined = True
        Dim bFaultEntryDiagDataDefined As Boolean = False

        ' oVersion must not be Nothing, because its Minor is read without a check. Only Minor
        ' takes part in the lookup; Major, Build and Revision are ignored, so versions 1.0 and 5.0
        ' resolve the same way.
        If Me.dicFaultDetailElement.ContainsKey(oVersion.Minor) Then
            ' The Integer becomes an enum value whether or not the enum declares it. The cast
            ' cannot fail, so an unknown number is caught only by the ContainsKey check on the
            ' group table.
            Dim oFaultNumber As Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag = CType(intFaultEntryFaultNumber, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag)
            ' Group 0 is only a starting value. It is replaced when the fault number is found and
            ' is not read otherwise.
            Dim oGroupNumber As Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag = CType(0, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag)
            ' Item cannot throw here, because ContainsKey with the same key has just succeeded.
            ' For minor 0, this is the single link table built in
            ' createFaultEntryDataDetailElementSnapshotAssignment.
            Dim dictGroupidentifier As Dictionary(Of System.Enum, Integer) = Me.dicFaultDetailElement.Item(oVersion.Minor)
            ' Lookup is by exact fault number, with no range or mask matching, so every new fault
            ' number needs its own line in the group table. Keys are boxed System.Enum values, and
            ' enum equality compares type as well as value, so only keys of type
            ' Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumberDiag can match.
            If Me.dicFaultNumberGroupNumber.ContainsKey(oFaultNumber) Then
                ' The stored group is boxed as System.Enum, so it goes through CInt back to
                ' Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag. The link dictionary below only matches keys of
                ' that same enum type.
                oGroupNumber = CType(Convert.ToInt32(Me.dicFaultNumberGroupNumber.Item(oFaultNumber)), Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultGroupNumberDiag)
                ' A group that the link table for this minor does not list stops the chain here
                ' without an exception, and the fallback then supplies the text.
                If dictGroupidentifier.ContainsKey(oGroupNumber) Then
                    ' Example with minor 0: fault 23296 gives group 48, and this line reads
                    ' template key 6.
                    Dim intSnapshotKey As Integer = dictGroupidentifier.Item(oGroupNumber)
                    If Me.dicFaultSnapshotPattern.ContainsKey(intSnapshotKey) Then
                        ' The flag is set only after all three lookups have matched, so a partial
                        ' match never counts as a defined entry.
                        bFaultEntryDiagDataDefined = True
                        ' The stored Object is converted to String by this assignment.
                        ret = Me.dicFaultSnapshotPattern.Item(intSnapshotKey)
                    End If
                End If
            End If
        End If

        If bFaultEntryDiagDataDefined = False Then
            bFaultEntryDefined = False
            ' Every fault number that cannot be resolved to a snapshot template ends here. That
            ' covers a number not in the group table, a group with no link for oVersion.Minor, and
            ' a link to a key with no template. Fault numbers -1 and -2 always end here: they map
            ' to group 0, which links to -1, and no template has key -1. The generic pattern is the
            ' fault base's unknown-format entry (key 0 of dicFaultNonDiagElementPattern).
            ret = Me.dicFaultNonDiagElementPattern(0)
        End If
        ' The returned text comes from one of two sources, chosen by bFaultEntryDiagDataDefined,
        ' and the caller receives the same choice through bFaultEntryDefined.
        Return ret

    End Function


#End Region

End Class
End Namespace
