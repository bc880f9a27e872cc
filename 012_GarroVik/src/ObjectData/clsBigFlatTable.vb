' A container for a flat table of clsFlatTableElement entries together with the lookup lists that
' go with it: structs, PC and FW parameter groups, and PC and FW parameter commons. Each lookup
' setter puts a new "NOT_DEFINED" entry with ID -1 at the front of the list it stores, and the
' getters return that stored list, which is Nothing until its setter has run. The Enum...AL
' properties turn the members of one enum each into a list of name strings, built anew on every
' read.
Namespace ObjectData
''' <summary>
''' Class to provide a flat big table with all defined Buildnumbers and information
''' </summary>
Public Class clsBigFlatTable

    Private oFlatTableElement As clsFlatTableElement
    Private lstFlatTableElements As List(Of clsFlatTableElement)

    Private lstStructs As List(Of clsFWStruct)

    Private lstPCParametergroups As List(Of clsPCParameterGroup)
    Private lstFWParametergroups As List(Of clsFWParametergroup)

    Private lstPCParameterCommons As List(Of clsPCParamCommon)

    Private lstFWParameterCommons As List(Of clsFWParamCommon)

    ''' <summary>
    ''' Only the element list is created; every lookup list stays Nothing until its setter is
    ''' called.
    ''' </summary>
    Public Sub New()
        lstFlatTableElements = New List(Of clsFlatTableElement)
    End Sub

    ''' <summary>
    ''' The caller's list object itself is stored, so later changes the caller makes to it show up
    ''' in BigFlatTableElements.
    ''' </summary>
    Public Sub New(alBFTE As List(Of clsFlatTableElement))
        lstFlatTableElements = New List(Of clsFlatTableElement)
        lstFlatTableElements = alBFTE
    End Sub

    Public Property BigFlatTableElements As List(Of clsFlatTableElement)
        Get
            Return Me.lstFlatTableElements
        End Get
        Set(value As List(Of clsFlatTableElement))
            Me.lstFlatTableElements = value
        End Set
    End Property

    ''' <summary>
    ''' Names come in the order of Enum.GetValues, which is ascending underlying value, and changing
    ''' the returned ArrayList has no effect on the class.
    ''' </summary>
    Public ReadOnly Property EnumMappingTypeAL As ArrayList
        Get
            Dim alList As New ArrayList
            For Each foo As enCalcDirection In [Enum].GetValues(GetType(enCalcDirection))
                alList.Add(foo.ToString())
            Next
            Return alList
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as EnumMappingTypeAL, applied to enDatatypes; the four properties below follow
    ''' it for their own enums.
    ''' </summary>
    Public ReadOnly Property EnumPCParameterTypeAL As ArrayList
        Get
            Dim alList As New ArrayList
            For Each foo As enDatatypes In [Enum].GetValues(GetType(enDatatypes))
                alList.Add(foo.ToString())
            Next
            Return alList
        End Get
    End Property

    Public ReadOnly Property EnumFWParameterCTypeAL As ArrayList
        Get
            Dim alList As New ArrayList
            For Each foo As enParameterDataType In [Enum].GetValues(GetType(enParameterDataType))
                alList.Add(foo.ToString())
            Next
            Return alList
        End Get
    End Property

    Public ReadOnly Property EnumFWParameterTypeAL As ArrayList
        Get
            Dim alList As New ArrayList
            For Each foo As enFWParameterType In [Enum].GetValues(GetType(enFWParameterType))
                alList.Add(foo.ToString())
            Next
            Return alList
        End Get
    End Property

    Public ReadOnly Property EnumParameterarrayAL As ArrayList
        Get
            Dim alList As New ArrayList
            For Each foo As enParameterarray In [Enum].GetValues(GetType(enParameterarray))
                alList.Add(foo.ToString())
            Next
            Return alList
        End Get
    End Property

    Public ReadOnly Property EnumSignedAL As ArrayList
        Get
            Dim alList As New ArrayList
            For Each foo As enSigned In [Enum].GetValues(GetType(enSigned))
                alList.Add(foo.ToString())
            Next
            Return alList
        End Get
    End Property

    ''' <summary>
    ''' The getter does not return the list that was assigned: for 3 structs it returns a new list
    ''' of 4 with NOT_DEFINED at index 0. If Nothing is assigned, AddRange throws
    ''' ArgumentNullException after lstStructs has already been replaced by a list that holds only
    ''' the default.
    ''' </summary>
    Public Property Structs As List(Of clsFWStruct)
        Get
            Return lstStructs
        End Get
        Set(value As List(Of clsFWStruct))

            'Add also the "Not defined" Group with  ID -1 as default 
            Dim oDefault As New clsFWStruct()
            oDefault.ID = -1
            oDefault.StructName = "NOT_DEFINED"
            ' A fresh list on every set keeps repeated assignments from piling up several
            ' NOT_DEFINED entries.
            lstStructs = New List(Of clsFWStruct)
            lstStructs.Add(oDefault)

            lstStructs.AddRange(value)

        End Set
    End Property

    ''' <summary>
    ''' Same rule as Structs: the stored list is the default group with ID -1 followed by the given
    ''' groups.
    ''' </summary>
    Public Property PCParameterGroups As List(Of clsPCParameterGroup)
        Get
            Return lstPCParametergroups
        End Get
        Set(value As List(Of clsPCParameterGroup))

            'Add also the "Not defined" Group with  ID -1 as default 
            Dim oDefault As New clsPCParameterGroup()
            oDefault.ID = -1
            oDefault.Groupname = "NOT_DEFINED"
            lstPCParametergroups = New List(Of clsPCParameterGroup)
            lstPCParametergroups.Add(oDefault)

            lstPCParametergroups.AddRange(value)

        End Set
    End Property

    Public Property FWParameterGroups As List(Of clsFWParametergroup)
        Get
            Return lstFWParametergroups
        End Get
        Set(value As List(Of clsFWParametergroup))

            'Add also the "Not defined" Group with  ID -1 as default 
            Dim oDefault As New clsFWParametergroup()
            oDefault.ID = -1
            oDefault.Groupname = "NOT_DEFINED"
            lstFWParametergroups = New List(Of clsFWParametergroup)
            lstFWParametergroups.Add(oDefault)

            lstFWParametergroups.AddRange(value)

        End Set
    End Property

    Public Property FWParameterCommons As List(Of clsFWParamCommon)
        Get
            Return lstFWParameterCommons
        End Get
        Set(value As List(Of clsFWParamCommon))

            'Add also the "Not defined" Group with  ID -1 as default 
            Dim oDefault As New clsFWParamCommon()
            ' Besides ID -1, this default also gets Order 0 and its text in Description.
            oDefault.ID = -1
            oDefault.Order = 0
            oDefault.Description = "NOT_DEFINED"
            lstFWParameterCommons = New List(Of clsFWParamCommon)
            lstFWParameterCommons.Add(oDefault)

            lstFWParameterCommons.AddRange(value)
        End Set
    End Property

    Public Property PCParameterCommons As List(Of clsPCParamCommon)
        Get
            Return lstPCParameterCommons
        End Get
        Set(value As List(Of clsPCParamCommon))

            'Add also the "Not defined" Group with  ID -1 as default 
            Dim oDefault As New clsPCParamCommon(-1, "NOT_DEFINED")
            lstPCParameterCommons = New List(Of clsPCParamCommon)
            lstPCParameterCommons.Add(oDefault)

            lstPCParameterCommons.AddRange(value)
        End Set
    End Property
End Class
End Namespace
