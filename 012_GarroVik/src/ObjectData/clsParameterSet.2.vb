' Models one stored parameter set, plus the runtime tables that tie its values to firmware and PC
' parameter structures. The persisted fields carry field-descriptor attributes for the
' FWParameterSet table, and the shared foreign-key fields link it to firmware,
' parameter-set-collection and test-set-collection rows. Four dictionaries, keyed by common
' parameter IDs, hold the firmware-side and PC-side generic objects and the helper objects for
' each side. Callers fill them through the add methods before lookups, recalculation, reinit,
' copying or XML export read them. The user stick selection is held both as an integer and as an
' enum, and every mutating member updates both.
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.GUICommunication
Imports Garrovik.EpromImage

Namespace ObjectData

    ''' <summary>
    ''' The class attribute binds the type to the FWParameterSet table, and the Serializable mark is
    ''' what lets CloneDeep push the whole object graph through a BinaryFormatter.
    ''' </summary>
    <Serializable()> _
        <clsClassDescriptorAttribut(enTableNames.FWParameterSet)> _
    Public Class clsParameterSet
        Implements IChangeLogInterface
        Implements ICloneable

        ''' <summary>
        ''' None of these shared fields is ever assigned in this class. Each one exists to carry a
        ''' foreign-key attribute naming the local column, the referenced table and the referenced
        ''' key column ID.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> Private Shared oFK_FP_Firmware
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_F_ParametersetcollectionID", enTableNames.FWParameterSetCollection, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> Private Shared oFK_ParametersetcollectionID
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_F_TestsetcollectionID", enTableNames.TestSetCollection, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> Private Shared oFK_TestsetcollectionID

        Private intID As Integer

        Private intFK_FirmwareID As Integer
        ''' <summary>
        ''' It is set only through the Firmware property and is independent of intFK_FirmwareID.
        ''' MetadataSupported reads it to report False for FWInterlock parameter structures.
        ''' </summary>
        Private oFirmware As clsFirmware ' im normalfall ist das gemeinte FW immer erst mal das ab dem die Parametersets lesen. also X.Y.Z wie Parametersets

        Private intFK_ParameterSetCollection As Integer
        Private intFK_TestSetCollection As Integer
        ''' <summary>
        ''' copyParameterSetDetails reads this collection's Firmware to decide whether a missing
        ''' parameter may fall back to its default. When it is Nothing, every missing parameter
        ''' throws.
        ''' </summary>
        Private oPSC As clsParameterSetCollection


        Private intHandset As Integer


        Private intUserStickMask As Integer
        ''' <summary>
        ''' This is the enum copy of intUserStickMask. All hasUserStick overloads and
        ''' getUserStickStringList read only this field, so it must stay in step with the integer.
        ''' </summary>
        Private enUserStickMask As enUserStickColor

        Private intPSGroupNumber As Integer

        Private strDescription, strName, strToolTip As String
        ''' <summary>
        ''' This defaults to True, but MetadataSupported ignores it whenever the linked firmware has
        ''' an FWInterlock parameter structure.
        ''' </summary>
        Private bMetadataSupported As Boolean = True
        Private oMetadata As clsMetadata


        ''' <summary>
        ''' A new instance starts as NotChanged. Assigning ID -1 switches it to NewEntry, and
        ''' setPrimaryKey resets it to NotChanged.
        ''' </summary>
        Private oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged

        Private strUnique As String
        ''' <summary>
        ''' The key is the generic's FWParameterCommonID. recalculate and reinit index it with
        ''' firmware parameter IDs and throw if an entry is absent.
        ''' </summary>
        Private dicFWParameterGenericFW As Dictionary(Of Integer, clsFirmwareParameterGeneric) '= ID des Generics des FWs
        ''' <summary>
        ''' The key is the generic's PCParameterCommonID. copyParameterSetDetails walks all of its
        ''' values.
        ''' </summary>
        Private dicFWParameterGenericPC As Dictionary(Of Integer, clsFirmwareParameterGeneric) '= ID Generics der Parameterstructure des PCs

        ''' <summary>
        ''' These are keyed by the helper's base-argument PC common ID and FW common ID
        ''' respectively. When a key repeats, the first helper added stays.
        ''' </summary>
        Private dicPCParameterHelper, dicFWParameterHelper As Dictionary(Of Integer, clsParameterHelperClass)

        Private _SessionData As ISessionData

        ''' <summary>
        ''' The getters for this list and for the three add, remove and changed lists return a fresh
        ''' empty list while the field is Nothing. Items appended to that returned list are lost
        ''' until a list has been stored through the setter.
        ''' </summary>
        Private lstPC_FW_ParameterGenericsDifferent As List(Of clsFirmwareParameterGeneric)
        Private lstFW_FW_ParameterGenericsDifferent As List(Of clsFirmwareParameterGeneric)
        Private oAutomaticTestRoutinePSSource As clsParameterSet

        Private lstPC_FWParameterGenericsAdd As List(Of clsFirmwareParameterGeneric)
        Private lstPC_FWParameterGenericsRemove As List(Of clsFirmwareParameterGeneric)
        Private lstPC_FWParameterGenericsChanged As List(Of clsFirmwareParameterGeneric)
        ''' <summary>
        ''' PC_FWParameterGenericsRemove falls back to this source set when its own list is unset.
        ''' setConvertSourceParameterSet and getConvertSourceParameterSet are its only other
        ''' accessors.
        ''' </summary>
        Private oConvertPSSource As clsParameterSet


#Region "Constructors"
        ''' <summary>
        ''' Every constructor chains here, so the metadata object and all four lookup dictionaries
        ''' exist before any add or get call. The difference lists stay Nothing.
        ''' </summary>
        Public Sub New()
            Me.oMetadata = New clsMetadata()
            ' A new GUID string, different for every instance. It is set only here and read
            ' through UniqueString.
            Me.strUnique = System.Guid.NewGuid().ToString()
            Me.dicFWParameterGenericFW = New Dictionary(Of Integer, clsFirmwareParameterGeneric)
            Me.dicFWParameterGenericPC = New Dictionary(Of Integer, clsFirmwareParameterGeneric)

            Me.dicPCParameterHelper = New Dictionary(Of Integer, clsParameterHelperClass)
            Me.dicFWParameterHelper = New Dictionary(Of Integer, clsParameterHelperClass)

        End Sub
        ''' <summary>
        ''' This sets SessionData after the base initialisation. getStatesOfUserStickTSItemList
        ''' needs SessionData and fails with a null reference without it.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ISessionData)
            Me.New()
            Me.SessionData = oSessionData
        End Sub
        ''' <summary>
        ''' This also attaches the owning collection, whose Firmware drives the optional-parameter
        ''' check in copyParameterSetDetails.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ISessionData, ByVal oParameterSetCollection As clsParameterSetCollection)
            Me.New()
            Me.SessionData = oSessionData
            Me.ParameterSetCollection = oParameterSetCollection
        End Sub
#End Region


#Region "general properties"
        Public Property SessionData() As ISessionData
            Get
                Return Me._SessionData
            End Get
            Set(ByVal oValue As ISessionData)
                Me._SessionData = oValue
            End Set
        End Property

        ''' <summary>
        ''' The descriptor's default is -1, which is the same value the setter treats as a new,
        ''' unsaved record.
        ''' </summary>
        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.FWParameterSet, True)> _
        Public Property ID() As Integer
            Get
                Return Me.intID
            End Get
            Set(ByVal value As Integer)
                Me.intID = value
                ' Only -1 changes the change log. Any other ID leaves ChangeLog as it was, and
                ' setPrimaryKey bypasses this setter entirely.
                If value = -1 Then
                    Me.ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
                End If
            End Set
        End Property
        'HINT: FW_XY is store as firmwareid of the great parent of parameterset

        <clsFieldDescriptor("S_Description", GetType(String), "", False, enTableNames.FWParameterSet, False), _
        clsFieldDescriptorUserfriendly("Description", 2, GetType(String), ""), _
        clsFieldDescriptorCloneElement(True, True)> _
        Public Property Description() As String
            Get
                Return Me.strDescription
            End Get
            Set(ByVal value As String)
                Me.strDescription = value
            End Set
        End Property

        <clsFieldDescriptor("S_Name", GetType(String), "", False, enTableNames.FWParameterSet, False), _
        clsFieldDescriptorUserfriendly("Name", 1, GetType(String), ""), _
clsFieldDescriptorCloneElement(True, True)> _
        Public Property Name() As String
            Get
                Return Me.strName
            End Get
            Set(ByVal value As String)
                Me.strName = value
            End Set
        End Property

        <clsFieldDescriptor("S_ToolTip", GetType(String), "", False, enTableNames.FWParameterSet, False), _
    clsFieldDescriptorUserfriendly("ToolTip", 3, GetType(String), ""), _
    clsFieldDescriptorCloneElement(True, False)> _
        Public Property ToolTip() As String
            Get
                Return Me.strToolTip
            End Get
            Set(ByVal value As String)
                Me.strToolTip = value
            End Set
        End Property

        ''' <summary>
        ''' The descriptor default for Handset is -1, while UserStickMask and PSGroupNumber default
        ''' to 0.
        ''' </summary>
        <clsFieldDescriptor("Handset", GetType(Integer), -1, False, enTableNames.FWParameterSet, False), _
        clsFieldDescriptorCloneElement(True, False)>
        Public Property Handset() As Integer
            Get
                Return intHandset
            End Get
            Set(ByVal value As Integer)
                intHandset = value
            End Set
        End Property


        <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.FWParameterSet, True), _
        clsFieldDescriptorCloneElement(True, False)>
        Public Property FK_FirmwareID() As Integer
            Get
                Return Me.intFK_FirmwareID
            End Get
            Set(ByVal oValue As Integer)
                Me.intFK_FirmwareID = oValue
            End Set
        End Property

        ''' <summary>
        ''' Assigning this object does not update FK_FirmwareID, and assigning the key does not load
        ''' the object. The two are kept separately.
        ''' </summary>
        Public Property Firmware() As clsFirmware
            Get
                Return Me.oFirmware
            End Get
            Set(ByVal oValue As clsFirmware)
                Me.oFirmware = oValue
            End Set
        End Property

        <clsFieldDescriptor("FK_F_ParameterSetCollectionID", GetType(Integer), -1, False, enTableNames.FWParameterSet, True)>
        Public Property FK_F_ParameterSetcollectionID() As Integer
            Get
                Return Me.intFK_ParameterSetCollection
            End Get
            Set(ByVal value As Integer)
                Me.intFK_ParameterSetCollection = value
            End Set
        End Property

        <clsFieldDescriptor("FK_F_TestSetCollectionID", GetType(Integer), -1, False, enTableNames.FWParameterSet, True)>
        Public Property FK_F_TestSetcollectionID() As Integer
            Get
                Return Me.intFK_TestSetCollection
            End Get
            Set(ByVal value As Integer)
                Me.intFK_TestSetCollection = value
            End Set
        End Property

        <clsFieldDescriptor("UserStickMask", GetType(Integer), 0, False, enTableNames.FWParameterSet, False), _
clsFieldDescriptorCloneElement(True, False)>
        Public Property UserStickMask() As Integer
            Get
                Return Me.intUserStickMask
            End Get
            Set(ByVal value As Integer)
                Me.intUserStickMask = value
                ' The integer is assigned straight into the enum copy, so the hasUserStick checks
                ' see the new bits immediately. This is also the path setPSMetaInfoAndSettings
                ' uses.
                Me.enUserStickMask = value
            End Set
        End Property

        <clsFieldDescriptor("PSGroupNumber", GetType(Integer), 0, False, enTableNames.FWParameterSet, False), _
clsFieldDescriptorCloneElement(True, False)>
        Public Property PSGroupNumber() As Integer
            Get
                Return Me.intPSGroupNumber
            End Get
            Set(ByVal value As Integer)
                Me.intPSGroupNumber = value
            End Set
        End Property

        Public ReadOnly Property UniqueString() As String
            Get
                Return Me.strUnique
            End Get
        End Property

        ''' <summary>
        ''' A parameter set created with the parameterless constructor has no collection until this
        ''' property is set.
        ''' </summary>
        Public Property ParameterSetCollection() As clsParameterSetCollection
            Get
                Return Me.oPSC
            End Get
            Set(ByVal Value As clsParameterSetCollection)
                Me.oPSC = Value
            End Set
        End Property


#End Region

#Region "userstick"

        ''' <summary>
        ''' Every member of enUserStickColor is tested with the bitmask overload, and its name is
        ''' appended followed by a semicolon when all of its bits are present. For example, two
        ''' matching members A and B give "A;B;", which is then trimmed to "A;B".
        ''' </summary>
        Public Function getUserStickStringList() As String
            Dim stRet As String = ""

            For Each eColor As enUserStickColor In System.Enum.GetValues(GetType(enUserStickColor))
                If hasUserStick(eColor) Then
                    stRet &= System.Enum.GetName(GetType(enUserStickColor), eColor) & ";"
                End If
            Next

            ' This drops only the final separator. When no member matches, the empty string is
            ' returned unchanged.
            If stRet.Length > 0 Then stRet = stRet.Substring(0, stRet.Length - 1)

            Return stRet
        End Function

        ''' <summary>
        ''' This compares the whole mask with BLACK, not individual bits.
        ''' </summary>
        Public Function hasUserStick() As Boolean
            Return (Not enUserStickMask = enUserStickColor.BLACK)
        End Function
        ''' <summary>
        ''' The result is true only when every bit of the argument is set in the mask. With a mask
        ''' of 0110b, an argument of 0010b gives True and 0011b gives False.
        ''' </summary>
        Public Function hasUserStick(ByVal oUserStickMask As enUserStickColor) As Boolean
            Return ((enUserStickMask And oUserStickMask) = oUserStickMask)
        End Function
        Public Function hasUserStick(ByVal oUserStick As clsUserstick) As Boolean
            Return ((enUserStickMask And oUserStick.UserStickMaskColor) = oUserStick.UserStickMaskColor)
        End Function

        ''' <summary>
        ''' The colour's bits are ORed in, so enabling an already present colour changes nothing.
        ''' The integer copy is refreshed from the enum.
        ''' </summary>
        Public Sub enableUserStick(ByVal oUserStickMask As enUserStickColor)
            enUserStickMask = enUserStickMask Or oUserStickMask
            intUserStickMask = enUserStickMask
        End Sub
        Public Sub enableUserStick(ByVal oUserStick As clsUserstick)
            enUserStickMask = enUserStickMask Or oUserStick.UserStickMaskColor
            intUserStickMask = enUserStickMask
        End Sub

        ''' <summary>
        ''' Bits are cleared only when the mask is not already BLACK. If clearing leaves 0, the mask
        ''' is set to BLACK. For example, 0110b minus 0010b gives 0100b, and then removing 0100b
        ''' gives 0, which becomes BLACK.
        ''' </summary>
        Public Sub disableUserStick(ByVal oUserStickMask As enUserStickColor)
            If (enUserStickMask <> enUserStickColor.BLACK) Then
                enUserStickMask = enUserStickMask And (Not oUserStickMask)
                intUserStickMask = enUserStickMask
            End If
            If enUserStickMask = 0 Then
                enUserStickMask = enUserStickColor.BLACK
                intUserStickMask = enUserStickMask
            End If
        End Sub
        Public Sub disableUserStick(ByVal oUserStick As clsUserstick)
            If (enUserStickMask <> enUserStickColor.BLACK) Then
                enUserStickMask = enUserStickMask And (Not oUserStick.UserStickMaskColor)
                intUserStickMask = enUserStickMask
            End If
            If enUserStickMask = 0 Then
                enUserStickMask = enUserStickColor.BLACK
                intUserStickMask = enUserStickMask
            End If
        End Sub

        ''' <summary>
        ''' This toggles the stick: it disables the stick when its bits are present and enables it
        ''' otherwise. It always requests ChangedValue and always returns True. A NewEntry record
        ''' keeps NewEntry, because the ChangeLog setter ignores ChangedValue in that state.
        ''' </summary>
        Public Function setUserStickOfPS(ByVal oUS As clsUserstick) As Boolean
            If Me.hasUserStick(oUS) Then
                Me.disableUserStick(oUS)
                Me.ChangeLog = IChangeLogInterface.enChangeLog.ChangedValue
            Else
                Me.enableUserStick(oUS)
                Me.ChangeLog = IChangeLogInterface.enChangeLog.ChangedValue
            End If
            Return True
        End Function

        ''' <summary>
        ''' returns a list of bool status for each cuurently worka UserStick in SessionData
        ''' </summary>
        ''' <returns></returns>
        Public Function getStatesOfUserStickTSItemList() As List(Of Boolean)
            ' The list has one entry per stick in SessionData.UserStickList, in the same order, so
            ' index i answers for the i-th session stick.
            Dim myRet As New List(Of Boolean)
            For Each oUS As clsUserstick In SessionData.UserStickList
                myRet.Add(hasUserStick(oUS))
            Next
            Return myRet
        End Function
#End Region

#Region "metadata"
        Public Property MetadataSupported() As Boolean
            Get
                ' The firmware's structure type overrides the stored flag. With FWInterlock the
                ' property reports False even if True was set.
                If Firmware IsNot Nothing AndAlso Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                    Return False
                Else
                    Return bMetadataSupported
                End If
            End Get
            Set(ByVal value As Boolean)
                Me.bMetadataSupported = value
            End Set
        End Property

        Public Property Metadata() As clsMetadata
            Get
                Return Me.oMetadata
            End Get
            Set(ByVal Value As clsMetadata)
                Me.oMetadata = Value
            End Set
        End Property

        Public Property PC_FW_ParameterGenericsDifferent() As List(Of clsFirmwareParameterGeneric)
            Get
                ' The getter returns a new empty list while unset, as described at the field
                ' declarations.
                If lstPC_FW_ParameterGenericsDifferent Is Nothing Then
                    Return New List(Of clsFirmwareParameterGeneric)
                Else
                    Return lstPC_FW_ParameterGenericsDifferent
                End If
            End Get
            Set(ByVal value As List(Of clsFirmwareParameterGeneric))
                lstPC_FW_ParameterGenericsDifferent = value
            End Set
        End Property

        Public Property FW_FW_ParameterGenericsDifferent() As List(Of clsFirmwareParameterGeneric)
            Get
                If lstFW_FW_ParameterGenericsDifferent Is Nothing Then
                    Return New List(Of clsFirmwareParameterGeneric)
                Else
                    Return lstFW_FW_ParameterGenericsDifferent
                End If
            End Get
            Set(ByVal value As List(Of clsFirmwareParameterGeneric))
                lstFW_FW_ParameterGenericsDifferent = value
            End Set
        End Property

        Public Property AutomaticTestRoutineSourceParameterSet() As clsParameterSet
            Get
                Return oAutomaticTestRoutinePSSource
            End Get
            Set(ByVal value As clsParameterSet)
                oAutomaticTestRoutinePSSource = value
            End Set
        End Property


        Public Property PC_FWParameterGenericsAdd() As List(Of clsFirmwareParameterGeneric)
            Get
                If lstPC_FWParameterGenericsAdd Is Nothing Then
                    Return New List(Of clsFirmwareParameterGeneric)
                Else
                    Return lstPC_FWParameterGenericsAdd
                End If
            End Get
            Set(ByVal value As List(Of clsFirmwareParameterGeneric))
                lstPC_FWParameterGenericsAdd = value
            End Set
        End Property

        Public Property PC_FWParameterGenericsRemove() As List(Of clsFirmwareParameterGeneric)
            Get
                If lstPC_FWParameterGenericsRemove Is Nothing Then
                    ' The fallback chains. If the source set has no list either, its own getter
                    ' consults its own source. The walk ends at the first set with a list or with
                    ' no source, and that last case returns an empty list.
                    If oConvertPSSource Is Nothing Then
                        Return New List(Of clsFirmwareParameterGeneric)
                    Else
                        Return Me.oConvertPSSource.PC_FWParameterGenericsRemove
                    End If
                Else
                    Return lstPC_FWParameterGenericsRemove
                End If

            End Get
            Set(ByVal value As List(Of clsFirmwareParameterGeneric))
                lstPC_FWParameterGenericsRemove = value
            End Set
        End Property

        Public Property PC_FWParameterGenericsChanged() As List(Of clsFirmwareParameterGeneric)
            Get
                If lstPC_FWParameterGenericsChanged Is Nothing Then
                    Return New List(Of clsFirmwareParameterGeneric)
                Else
                    Return lstPC_FWParameterGenericsChanged
                End If
            End Get
            Set(ByVal value As List(Of clsFirmwareParameterGeneric))
                lstPC_FWParameterGenericsChanged = value
            End Set
        End Property

        Public Sub setConvertSourceParameterSet(ByVal oPS As clsParameterSet)
            Me.oConvertPSSource = oPS
        End Sub

        Public Function getConvertSourceParameterSet() As clsParameterSet
            Return Me.oConvertPSSource
        End Function

#End Region

#Region "generic functions for all Objects"
        'a bit mehr overhead für PC aber nicht so viel. für FW lohnt es,f aber ob man das generic auch nur da hat ist die Frage
        'für den anfang mal probieren

        'macht dann keinen Sinn
        'weil die params müssen ja immer erst aus der ctg in die ps gemerged werden und es kann ja immer sein, das noch die alte FWPC-Parameter-link Daten da sind
        'also in der ps das von der ctg noch nicht nachgezogen ist...

        Public Sub clear_FW_FWParameterGenericHashTable()
            ' This replaces the dictionary instead of emptying it. A reference taken earlier
            ' through getHashtableOfFW_FWParameterGeneric still holds the old entries.
            dicFWParameterGenericFW = New Dictionary(Of Integer, clsFirmwareParameterGeneric)
        End Sub
        Public Sub clear_PC_FWParameterGenericHashTable()
            dicFWParameterGenericPC = New Dictionary(Of Integer, clsFirmwareParameterGeneric)
        End Sub

        ''' <summary>
        ''' A missing key gives Nothing rather than an exception. Callers must test the result
        ''' before use.
        ''' </summary>
        Public Function get_FW_FWParameterGenericHT(ByVal intFWCID As Integer) As clsFirmwareParameterGeneric
            Dim oRet As clsFirmwareParameterGeneric
            If Me.dicFWParameterGenericFW.ContainsKey(intFWCID) = True Then
                oRet = dicFWParameterGenericFW(intFWCID)
            Else
                oRet = Nothing
            End If
            Return oRet
        End Function

        Public Function get_PC_FWParameterGenericHT(ByVal intPCCID As Integer) As clsFirmwareParameterGeneric
            Dim oRet As clsFirmwareParameterGeneric
            If Me.dicFWParameterGenericPC.ContainsKey(intPCCID) = True Then
                oRet = dicFWParameterGenericPC(intPCCID)
            Else
                oRet = Nothing
            End If
            Return oRet
        End Function

        ''' <summary>
        ''' The key is the object's FWParameterCommonID. A second generic with the same ID is
        ''' silently ignored, so the first registration wins.
        ''' </summary>
        Public Sub add_FW_FWParameterGenericHT(ByVal oObj As clsFirmwareParameterGeneric)
            If Me.dicFWParameterGenericFW.ContainsKey(oObj.FWParameterCommonID) = False Then
                dicFWParameterGenericFW.Add(oObj.FWParameterCommonID, oObj)
            End If
        End Sub

        ''' <summary>
        ''' This is the PC-side counterpart, keyed by PCParameterCommonID, and it also ignores
        ''' duplicate keys.
        ''' </summary>
        Public Sub add_PC_FWParameterGenericHT(ByVal oObj As clsFirmwareParameterGeneric)
            If Me.dicFWParameterGenericPC.ContainsKey(oObj.PCParameterCommonID) = False Then
                dicFWParameterGenericPC.Add(oObj.PCParameterCommonID, oObj)
            End If
        End Sub

        ''' <summary>
        ''' This returns the live dictionary, not a copy, so changes a caller makes are seen by
        ''' copyParameterSetDetails and by the lookups.
        ''' </summary>
        Public Function getHashtableOfPC_FWParameterGeneric() As Dictionary(Of Integer, clsFirmwareParameterGeneric)
            Return Me.dicFWParameterGenericPC
        End Function
        Public Function getHashtableOfFW_FWParameterGeneric() As Dictionary(Of Integer, clsFirmwareParameterGeneric)
            Return Me.dicFWParameterGenericFW
        End Function

#End Region

#Region "generic helper function"
        Public Sub clearFWParameterHelperHashTable()
            Me.dicFWParameterHelper = New Dictionary(Of Integer, clsParameterHelperClass)
        End Sub
        Public Sub clearPCParameterHelperHashTable()
            Me.dicPCParameterHelper = New Dictionary(Of Integer, clsParameterHelperClass)
        End Sub

        ''' <summary>
        ''' A missing key returns Nothing whatever bFailExpected holds.
        ''' </summary>
        Public Function getFWParameterHelperHT(ByVal intFWCID As Integer, Optional ByVal bFailExpected As Boolean = False) As clsParameterHelperClass
            Dim oRet As clsParameterHelperClass
            If Me.dicFWParameterHelper.ContainsKey(intFWCID) = True Then
                oRet = Me.dicFWParameterHelper(intFWCID)
            Else
                oRet = Nothing
                'CAUTION: do not throw exception if it is not in in hash table!!!!!
            End If
            Return oRet
        End Function

        Public Function getPCParameterHelperHT(ByVal intPCCID As Integer, Optional ByVal bFailExpected As Boolean = False) As clsParameterHelperClass
            Dim oRet As clsParameterHelperClass
            If Me.dicPCParameterHelper.ContainsKey(intPCCID) = True Then
                oRet = Me.dicPCParameterHelper(intPCCID)
            Else
                oRet = Nothing
                'CAUTION: do not throw exception if it is not in in hash table!!!!!
            End If
            Return oRet
        End Function

        ''' <summary>
        ''' The helper is found by the PC common ID. Its getArgument is then asked for the generic
        ''' with the given FW common ID in the PC_VALUE_CHANGED direction. Without a helper, the
        ''' result is Nothing.
        ''' </summary>
        Public Function getFWParamGenericHelperFromPC(ByVal intPCParamCID As Integer, ByVal intFWParamCID As Integer, Optional ByVal bFailExpected As Boolean = False) As clsFirmwareParameterGeneric
            Dim oRet As clsFirmwareParameterGeneric
            If Me.dicPCParameterHelper.ContainsKey(intPCParamCID) Then
                oRet = Me.dicPCParameterHelper(intPCParamCID).getArgument(intFWParamCID, enNotifyDirection.PC_VALUE_CHANGED)
            Else
                oRet = Nothing
            End If
            Return oRet
        End Function

        ''' <summary>
        ''' This mirrors getFWParamGenericHelperFromPC: the helper is keyed by FW common ID and
        ''' queried with the PC common ID in the FW_VALUE_CHANGED direction.
        ''' </summary>
        Public Function getPCParamGenericHelperFromFW(ByVal intFWParamCID As Integer, ByVal intPCParamCID As Integer, Optional ByVal bFailExpected As Boolean = False) As clsFirmwareParameterGeneric
            Dim oRet As clsFirmwareParameterGeneric
            If Me.dicFWParameterHelper.ContainsKey(intFWParamCID) Then
                oRet = Me.dicFWParameterHelper(intFWParamCID).getArgument(intPCParamCID, enNotifyDirection.FW_VALUE_CHANGED)
            Else
                oRet = Nothing
            End If
            Return oRet
        End Function


        ''' <summary>
        ''' The key comes from the helper's getBaseArgumentFWCID. If that key is already present,
        ''' the new helper is dropped.
        ''' </summary>
        Public Sub addFWParameterHelperHT(ByVal oObj As clsParameterHelperClass)
            If Me.dicFWParameterHelper.ContainsKey(oObj.getBaseArgumentFWCID) = False Then
                dicFWParameterHelper.Add(oObj.getBaseArgumentFWCID, oObj)
            End If
        End Sub

        Public Sub addPCParameterHelperHT(ByVal oObj As clsParameterHelperClass)
            If Me.dicPCParameterHelper.ContainsKey(oObj.getBaseArgumentPCCID) = False Then
                dicPCParameterHelper.Add(oObj.getBaseArgumentPCCID, oObj)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Builds a single fragment string: first the XML of every metadata element, then the XML
        ''' of every detail of each FW-side helper's base argument, then the same for the PC-side
        ''' helpers. That string goes to the XML helper together with this set.
        ''' </summary>
        Public Function getPCParameterHelperXml() As String
            Dim strMetadata As String = String.Empty
            Dim strRet As String = String.Empty
            Dim strPSD_XML As String = String.Empty
            Dim strME_XML As String = String.Empty

            ' Metadata can be Nothing after the setter is used. In that case the metadata part is
            ' skipped and only detail XML is collected.
            If Metadata IsNot Nothing AndAlso Metadata.MetadataList IsNot Nothing Then
                For Each oME As clsMetadataElement In Metadata.MetadataList
                    strME_XML = oME.toXML
                    strMetadata &= strME_XML
                Next
            End If

            'pr -02- read parameters and test parameters for FW
            For Each oEnumNames As clsParameterHelperClass In Me.dicFWParameterHelper.Values
                For Each oObjPSD As clsParameterSetDetail In oEnumNames.BaseArgument.ParameterSetDetailList3D

                    strPSD_XML = oObjPSD.toXML()
                    ' Contains is a substring test on everything gathered so far. A fragment
                    ' already present, whether from metadata or from an earlier helper, is not
                    ' appended again.
                    If strMetadata.Contains(strPSD_XML) = False Then 'do not duplicate metadata information (read parameters) also exist in DB
                        strMetadata &= strPSD_XML
                    End If
                Next
            Next

            For Each oEnumNames As clsParameterHelperClass In Me.dicPCParameterHelper.Values
                For Each oObjPSD As clsParameterSetDetail In oEnumNames.BaseArgument.ParameterSetDetailList3D

                    strPSD_XML = oObjPSD.toXML()
                    If strMetadata.Contains(strPSD_XML) = False Then 'do not duplicate metadata information (read parameters) also exist in DB
                        strMetadata &= strPSD_XML
                    End If
                Next
            Next

            Return clsXmlHelper.getXmlStringFromObject(Of clsParameterSet)(Me, Nothing, Nothing, strMetadata, True, True)

        End Function

        ''' <summary>
        ''' Only the local parameter groups are walked. For each non-COMPLEX parameter, every detail
        ''' of the FW-side generic registered under that parameter's ID is notified with
        ''' FW_VALUE_CHANGED.
        ''' </summary>
        Public Sub recalculateLCL_FWtoPC(ByVal oFW As clsFirmware)
            For Each oFWPG As clsFWParametergroup In oFW.FWParameterGroupListLCL
                For Each oFWPF As clsFWParamCommon In oFWPG.FWParameterList
                    If oFWPF.ParameterTypeEn <> enParameterDataType.COMPLEX Then
                        ' Walks nested COMPLEX parameters recursively, and only over the local
                        ' groups. A missing ID in the FW lookup table throws KeyNotFoundException.
                        For Each oPSD As clsParameterSetDetail In Me.dicFWParameterGenericFW(oFWPF.ID).ParameterSetDetailList3D
                            oPSD.notifyObserver(enNotifyDirection.FW_VALUE_CHANGED)
                        Next
                    Else
                        Me.recalculateParameterListRecursivly(oFWPF.FWParamCommonList)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Recursion goes as deep as COMPLEX parameters nest. Leaf parameters use their ID as the
        ''' key into the FW-side generic dictionary.
        ''' </summary>
        Private Sub recalculateParameterListRecursivly(lstFWParameter As List(Of clsFWParamCommon))
            For Each oFWPF As clsFWParamCommon In lstFWParameter
                If oFWPF.ParameterTypeEn = enParameterDataType.COMPLEX Then
                    Me.recalculateParameterListRecursivly(oFWPF.FWParamCommonList)
                Else
                    For Each oPSD As clsParameterSetDetail In Me.dicFWParameterGenericFW(oFWPF.ID).ParameterSetDetailList3D
                        oPSD.notifyObserver(enNotifyDirection.FW_VALUE_CHANGED)
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' The flag chooses between the local groups and FWParameterGroupListGlobal(True). Every
        ''' leaf parameter of the chosen groups then has its details' FirmwareValue reloaded from
        ''' the control box image.
        ''' </summary>
        Public Sub reinit(ByVal bLocalParameterGroupOnly As Boolean, ByVal oControlboxImage As clsControlboxImage, ByVal oFW As clsFirmware)
            Dim lstFWParameterGroup As List(Of clsFWParametergroup)
            If bLocalParameterGroupOnly = True Then
                lstFWParameterGroup = oFW.FWParameterGroupListLCL
            Else
                lstFWParameterGroup = oFW.FWParameterGroupListGlobal(True)
            End If

            For Each oFWPG As clsFWParametergroup In lstFWParameterGroup
                Me.reinitParameterListRecursivly(oFWPG.FWParameterList, oControlboxImage, oFW)
            Next

        End Sub

        Private Sub reinitParameterListRecursivly(lstFWParameter As List(Of clsFWParamCommon), ByVal oControlboxImage As clsControlboxImage, ByVal oFW As clsFirmware)
            Dim intRTC As Integer = 0 '1 not passing the condition in parameter value usage...so always 0 for not recurring parameter structures = currently all but read parameters

            For Each oFWPF As clsFWParamCommon In lstFWParameter
                If oFWPF.ParameterTypeEn <> enParameterDataType.COMPLEX Then
                    For Each oPSD As clsParameterSetDetail In Me.dicFWParameterGenericFW(oFWPF.ID).ParameterSetDetailList3D
                        ' Each stored index is passed reduced by one. A detail with ArrayIndex 3,
                        ' X 1 and Y 2 therefore reads image position 2, 0, 1.
                        oPSD.FirmwareValue = oControlboxImage.getParameterValue(oFW, intRTC, oPSD.FK_F_ParameterID, oPSD.ArrayIndex - 1, oPSD.ArrayIndex_X - 1, oPSD.ArrayIndex_Y - 1)
                    Next
                Else
                    ' The children of a COMPLEX parameter are handled inline here. Only children
                    ' that are themselves COMPLEX recurse, which gives the same result as
                    ' recursing on the child list.
                    For Each oFWPFSub As clsFWParamCommon In oFWPF.FWParamCommonList
                        If oFWPFSub.ParameterTypeEn = enParameterDataType.COMPLEX Then
                            Me.reinitParameterListRecursivly(oFWPFSub.FWParamCommonList, oControlboxImage, oFW)
                        Else

                            For Each oPSD As clsParameterSetDetail In Me.dicFWParameterGenericFW(oFWPFSub.ID).ParameterSetDetailList3D
                                oPSD.FirmwareValue = oControlboxImage.getParameterValue(oFW, intRTC, oPSD.FK_F_ParameterID, oPSD.ArrayIndex - 1, oPSD.ArrayIndex_X - 1, oPSD.ArrayIndex_Y - 1)
                            Next
                        End If

                    Next
                End If

            Next
        End Sub

#Region "copying"
        ''' <summary>
        ''' This overload allows optional parameters to fall back to their defaults.
        ''' </summary>
        Public Sub copyParameterSetDetails(ByVal lstPsDetails As List(Of clsParameterSetDetail))
            Me.copyParameterSetDetails(lstPsDetails, True)
        End Sub

        ''' <summary>
        ''' The caller's details are indexed first, then each detail of every PC-side generic has
        ''' its PC values filled from the matching source detail. A match needs the same
        ''' FK_Parameter_defID and the same array position.
        ''' </summary>
        Public Sub copyParameterSetDetails(ByVal lstPsDetails As List(Of clsParameterSetDetail), ByVal bAllowOptionalParameterSkip As Boolean)
            Dim dicHashIDHashKey As New Dictionary(Of Integer, Dictionary(Of String, clsParameterSetDetail)) 'key=fkPC_ID_common the value(of the pair) is a hashtable with compounded key=ArrayIndex_X-ArrayIndex_Y as string and value of the pair a ParameterSetDetail_Common
            Dim dicHashKey As New Dictionary(Of String, clsParameterSetDetail)
            Dim stKEY As String = String.Empty
            Dim oPSD_Source As clsParameterSetDetail = Nothing

            For Each oPSDetail As clsParameterSetDetail In lstPsDetails
                If dicHashIDHashKey.ContainsKey(oPSDetail.FK_Parameter_defID) Then
                    dicHashKey = dicHashIDHashKey.Item(oPSDetail.FK_Parameter_defID)
                Else
                    dicHashKey = New Dictionary(Of String, clsParameterSetDetail)
                    dicHashIDHashKey.Add(oPSDetail.FK_Parameter_defID, dicHashKey)
                End If
                ' The key joins all three indices. ArrayIndex 2, X 0 and Y 1 give "2-0-1".
                stKEY = oPSDetail.ArrayIndex.ToString & "-" & oPSDetail.ArrayIndex_X.ToString & "-" & oPSDetail.ArrayIndex_Y.ToString
                ' When the source list holds two details for the same parameter and position, the
                ' first one is kept.
                If dicHashKey.ContainsKey(stKEY) = False Then
                    dicHashKey.Add(stKEY, oPSDetail)
                End If
            Next

            For Each oPSG As clsFirmwareParameterGeneric In Me.dicFWParameterGenericPC.Values

                Dim bIsOptionalButNotPresent = False 'False, False =>throw exception
                ' The optional flag is looked up only when both the collection and its firmware
                ' exist. Otherwise it stays False, so a missing source detail throws.
                If Me.ParameterSetCollection IsNot Nothing AndAlso Me.ParameterSetCollection.Firmware IsNot Nothing Then

                    If Me.ParameterSetCollection.Firmware.IsPCParamGenericInHTFromPCCommonID(oPSG.PCParameterCommonID, True, True) Then
                        bIsOptionalButNotPresent = Me.ParameterSetCollection.Firmware.getPCParameterGenericFromPCCommonHT(oPSG.PCParameterCommonID, True, True).IsOptionalPFParameter
                    End If
                Else
                    bIsOptionalButNotPresent = False 'False, False =>throw exception...default settings can be done only with FW parameterstrucures
                End If

                For Each oPSD As clsParameterSetDetail In oPSG.ParameterSetDetailList3D
                    stKEY = oPSD.ArrayIndex.ToString & "-" & oPSD.ArrayIndex_X.ToString & "-" & oPSD.ArrayIndex_Y.ToString
                    If dicHashIDHashKey.ContainsKey(oPSD.FK_Parameter_defID) Then
                        dicHashKey = dicHashIDHashKey.Item(oPSD.FK_Parameter_defID)
                        If dicHashKey.ContainsKey(stKEY) Then
                            oPSD_Source = dicHashKey.Item(stKEY)
                            ' The three raw PC value fields are copied directly.
                            ' setCorrectedPCValueForListOfValue then runs on the copied value.
                            oPSD.PCValueBool = oPSD_Source.PCValueBool
                            oPSD.PCValueByte = oPSD_Source.PCValueByte
                            oPSD.PCValueDec = oPSD_Source.PCValueDec 'do not call  "oPSDC.toPCValue = oSrcPSDC.PCValueDec" because raises an event and may cause infinite loop

                            If oPSD.setCorrectedPCValueForListOfValue() = False Then Continue For

                        Else
                            ' The detail falls back to its default only when skipping is allowed
                            ' and the parameter is optional. Otherwise an exception stops the
                            ' copy. Details handled before the failing one keep their new values.
                            If bAllowOptionalParameterSkip And bIsOptionalButNotPresent Then
                                oPSD.setPCValueToDefault()
                            Else
                                Throw New Exception("Parameter missing: PSDetail of PCParamCommonID:" & oPSD.FK_Parameter_defID)

                            End If
                        End If
                    Else
                        ' This branch covers a parameter ID absent from the source list
                        ' altogether, and it uses the same default-or-throw rule.
                        If bAllowOptionalParameterSkip And bIsOptionalButNotPresent Then
                            oPSD.setPCValueToDefault()
                        Else
                            Throw New Exception("Parameter missing: PCParamCommonID:" & oPSD.FK_Parameter_defID)

                        End If
                    End If
                Next

            Next

        End Sub
#End Region

        ''' <summary>
        ''' The field is written directly, so an ID of -1 here does not produce NewEntry. NotChanged
        ''' is always accepted by the ChangeLog setter.
        ''' </summary>
        Public Sub setPrimaryKey(ByVal intNewID As Integer) Implements IChangeLogInterface.setPrimaryKey
            Me.intID = intNewID
            Me.ChangeLog = IChangeLogInterface.enChangeLog.NotChanged
        End Sub
        Public Property ChangeLog() As IChangeLogInterface.enChangeLog
            Get
                Return Me.oChangeLog
            End Get
            Set(ByVal value As IChangeLogInterface.enChangeLog)
                ' ChangedValue is ignored while the record is NewEntry, and every other assignment
                ' is stored. For example, ID -1 gives NewEntry, a stick toggle leaves it NewEntry,
                ' setPrimaryKey(42) gives NotChanged, and the next toggle gives ChangedValue.
                If value = IChangeLogInterface.enChangeLog.ChangedValue And Me.ChangeLog = IChangeLogInterface.enChangeLog.NewEntry Then
                Else
                    Me.oChangeLog = value
                End If
            End Set
        End Property

        Public Function Clone() As Object Implements ICloneable.Clone

            'need a deep copy of metadata list. shallow copy would change data in the copy too
            Dim lstMetadataDeepCopy As New List(Of clsMetadataElement)
            ' Metadata must not be Nothing here. When no metadata is available, the clone receives
            ' a new clsMetadata with an empty list.
            If Me.Metadata.AreMetadataAvailable Then
                For Each otherME As clsMetadataElement In Me.Metadata.MetadataList
                    lstMetadataDeepCopy.Add(otherME.Clone)
                Next
            End If

            ' MemberwiseClone copies fields by reference, so the clone shares the lookup
            ' dictionaries, helper tables, difference lists, source sets and SessionData with this
            ' set. Only the metadata is rebuilt below.
            Dim oRet As clsParameterSet = Me.MemberwiseClone()
            oRet.Metadata = New clsMetadata()
            oRet.Metadata.MetadataList = lstMetadataDeepCopy

            Return oRet
        End Function

        ''' <summary>
        ''' Every object reachable from this set is serialized and read back as a separate graph,
        ''' which requires each of them to be serializable. The stream starts with 50,000 bytes of
        ''' capacity and grows as needed. Deserialization does not run the constructor, so the copy
        ''' carries the same UniqueString.
        ''' </summary>
        Public Function CloneDeep() As Object
            Dim myStream As New IO.MemoryStream(50 * 1000)
            Dim myBinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            myBinaryFormatter.Serialize(myStream, Me)
            myStream.Seek(0, IO.SeekOrigin.Begin)
            Dim oRet = myBinaryFormatter.Deserialize(myStream)
            myStream.Close()

            Return oRet
        End Function

        ''' <summary>
        ''' The four settings are copied from the other set. Metadata is taken by reference, so both
        ''' sets share one metadata object afterwards, unlike in Clone. ChangeLog is not touched.
        ''' </summary>
        Public Sub setPSMetaInfoAndSettings(ByVal oPS As clsParameterSet) 'HINT: ToolTip, Metadata, Userstick, Handset
            Me.ToolTip = oPS.ToolTip
            Me.Handset = oPS.Handset
            ' Going through the property also refreshes the enum copy that the user stick checks
            ' read.
            Me.UserStickMask = oPS.UserStickMask
            Me.Metadata = oPS.Metadata
        End Sub

        Public Overrides Function ToString() As String
            ' Only the ID is shown. An ID of 42 gives "ParameterSet: 42 " with a trailing space.
            Dim stRet As String = String.Format("ParameterSet: {0} ", Me.intID)
            Return stRet
        End Function
    End Class
End Namespace
