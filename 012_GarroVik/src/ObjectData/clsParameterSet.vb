' Holds one parameter set. Its persisted columns are declared through field-descriptor attributes,
' and it also keeps a user-stick bitmask, metadata and a change-log state. For each set it keeps
' dictionaries of firmware parameter generics, one keyed by firmware common ID and one by PC
' common ID, and two dictionaries of helper objects that link the two sides. Callers fill these
' with the add methods first. Then reinit loads firmware values from a controlbox image,
' recalculateLCL_FWtoPC pushes firmware changes to observers, and copyParameterSetDetails copies
' PC values in from an outside detail list.
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.EpromImage
Imports GarroVik.GUICommunication

Namespace ObjectData

''' <summary>
''' The class attribute binds the type to the FWParameterSet table. Serializable lets CloneDeep push
''' the whole object graph through BinaryFormatter.
''' </summary>
<Serializable(), clsClassDescriptor(enTableNames.FWParameterSet)>
Public Class clsParameterSet
    Implements IChangeLogInterface, ICloneable

#Region "Members"
    ''' <summary>
    ''' These shared fields hold no data in the code shown. Their attributes declare foreign-key
    ''' links from the set's FK_ columns to the "ID" column of the Firmware,
    ''' parameter-set-collection and test-set-collection tables.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False,
    "ID")>
    Private Shared oFK_FP_Firmware

    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_F_ParametersetcollectionID", enTableNames.FWParameterSetCollection, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False,
    "ID")>
    Private Shared oFK_ParametersetcollectionID

    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_F_TestsetcollectionID", enTableNames.TestSetCollection, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False,
    "ID")>
    Private Shared oFK_TestsetcollectionID

    Private intID As Integer
    Private intFK_FirmwareID As Integer
    ''' <summary>
    ''' Object reference that sits beside the stored FK_FirmwareID. Nothing here keeps the two in
    ''' step, and MetadataSupported reads only this object.
    ''' </summary>
    Private oFirmware As clsFirmware
    Private intFK_ParameterSetCollection As Integer
    Private intFK_TestSetCollection As Integer
    Private oPSC As clsParameterSetCollection

    Private intHandset As Integer
    Private intUserStickMask As Integer
    ''' <summary>
    ''' Typed copy of intUserStickMask that the bitwise user-stick methods work on. Every mutator
    ''' writes the result back to the integer so the persisted UserStickMask property stays equal to
    ''' it.
    ''' </summary>
    Private enUserStickMask As enUserStickColor
    Private intPSGroupNumber As Integer

    'Metainfos
    Private strDescription As String
    Private strName As String
    Private strToolTip As String
    ''' <summary>
    ''' Stored default, which MetadataSupported overrides for some firmware structure types.
    ''' </summary>
    Private bMetadataSupported As Boolean = True

    Private oMetadata As clsMetadata
    ''' <summary>
    ''' A set starts as NotChanged. Assigning ID = -1 marks it NewEntry, and setPrimaryKey returns
    ''' it to NotChanged.
    ''' </summary>
    Private oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged

    Private strUnique As String
    ''' <summary>
    ''' Generics keyed by FWParameterCommonID. reinit and the recalculate methods index this
    ''' dictionary directly, so every non-complex firmware parameter they visit needs an entry.
    ''' </summary>
    Private dicFWParameterGenericFW As Dictionary(Of Integer, clsFirmwareParameterGeneric)
    ''' <summary>
    ''' Generics keyed by PCParameterCommonID. copyParameterSetDetails walks its values as the
    ''' targets of the copy.
    ''' </summary>
    Private dicFWParameterGenericPC As Dictionary(Of Integer, clsFirmwareParameterGeneric)
    ''' <summary>
    ''' Helper objects keyed by the PC common ID of their base argument. The FW dictionary below
    ''' uses the FW common ID instead.
    ''' </summary>
    Private dicPCParameterHelper As New Dictionary(Of Integer, clsParameterHelperClass)
    Private dicFWParameterHelper As New Dictionary(Of Integer, clsParameterHelperClass)

    Private _SessionData As ISessionData

    Private lstPC_FW_ParameterGenericsDifferent As List(Of clsFirmwareParameterGeneric)
    Private lstFW_FW_ParameterGenericsDifferent As List(Of clsFirmwareParameterGeneric)
    ''' <summary>
    ''' Another parameter set that is only stored and returned here; no method in this class reads
    ''' it.
    ''' </summary>
    Private oAutomaticTestRoutinePSSource As clsParameterSet

    Private lstPC_FWParameterGenericsAdd As List(Of clsFirmwareParameterGeneric)
    Private lstPC_FWParameterGenericsRemove As List(Of clsFirmwareParameterGeneric)
    Private lstPC_FWParameterGenericsChanged As List(Of clsFirmwareParameterGeneric)

    ''' <summary>
    ''' Fallback source that PC_FWParameterGenericsRemove reads when its own list was never
    ''' assigned.
    ''' </summary>
    Private oConvertPSSource As clsParameterSet
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Both generic dictionaries start empty. Metadata gets an empty clsMetadata, so Clone and
    ''' getPCParameterHelperXml can read it without a null check on a fresh set.
    ''' </summary>
    Public Sub New()

        dicFWParameterGenericFW = New Dictionary(Of Integer, clsFirmwareParameterGeneric)
        dicFWParameterGenericPC = New Dictionary(Of Integer, clsFirmwareParameterGeneric)

        oMetadata = New clsMetadata
        ' A new GUID string, different for every set.
        strUnique = Guid.NewGuid().ToString()

    End Sub

    Public Sub New(ByVal oSessionData As ISessionData)
        MyClass.New()

        SessionData = oSessionData
    End Sub

    ''' <summary>
    ''' Keeping the collection matters later, because copyParameterSetDetails reads its Firmware to
    ''' decide whether a PC parameter is optional.
    ''' </summary>
    Public Sub New(ByVal oSessionData As ISessionData, ByVal oParameterSetCollection As clsParameterSetCollection)
        MyClass.New()

        SessionData = oSessionData
        Me.ParameterSetCollection = oParameterSetCollection

    End Sub

#End Region

#Region "Properties"

    Public Property SessionData() As ISessionData
        Get
            Return _SessionData
        End Get
        Set(ByVal value As ISessionData)
            _SessionData = value

        End Set
    End Property

    ''' <summary>
    ''' ID setter: setting -1 also flags the set as NewEntry. Any other value leaves ChangeLog as it
    ''' was.
    ''' </summary>
    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.FWParameterSet, True)>
    Public Property ID() As Integer
        Get
            Return intID
        End Get
        Set(ByVal Value As Integer)
            intID = Value

            If (Value = -1) Then
                ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
            End If
        End Set
    End Property

    <clsFieldDescriptor("S_Description", GetType(String), "", False, enTableNames.FWParameterSet, False),
   clsFieldDescriptorUserfriendly("Description", 2, GetType(String), ""),
   clsFieldDescriptorCloneElement(True, True)>
    Public Property Description() As String
        Get
            Return strDescription
        End Get
        Set(ByVal Value As String)
            strDescription = Value
        End Set
    End Property

    <clsFieldDescriptor("S_Name", GetType(String), "", False, enTableNames.FWParameterSet, False),
     clsFieldDescriptorUserfriendly("Name", 1, GetType(String), ""),
     clsFieldDescriptorCloneElement(True, True)>
    Public Property Name() As String
        Get
            Return strName
        End Get
        Set(ByVal Value As String)
            strName = Value
        End Set
    End Property

    <clsFieldDescriptor("S_ToolTip", GetType(String), "", False, enTableNames.FWParameterSet, False),
     clsFieldDescriptorUserfriendly("ToolTip", 3, GetType(String), ""),
     clsFieldDescriptorCloneElement(True, False)>
    Public Property ToolTip() As String
        Get
            Return strToolTip
        End Get
        Set(ByVal Value As String)
            strToolTip = Value
        End Set
    End Property

    <clsFieldDescriptor("Handset", GetType(Integer), -1, False, enTableNames.FWParameterSet, False),
    clsFieldDescriptorCloneElement(True, False)>
    Public Property Handset() As Integer
        Get
            Return intHandset
        End Get
        Set(ByVal Value As Integer)
            intHandset = Value
        End Set
    End Property

    <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.FWParameterSet, True),
    clsFieldDescriptorCloneElement(True, False)>
    Public Property FK_FirmwareID() As Integer
        Get
            Return intFK_FirmwareID
        End Get
        Set(ByVal Value As Integer)
            intFK_FirmwareID = Value
        End Set
    End Property

    Public Property Firmware() As clsFirmware
        Get
            Return oFirmware
        End Get
        Set(ByVal Value As clsFirmware)
            oFirmware = Value
        End Set
    End Property

    <clsFieldDescriptor("FK_F_ParameterSetCollectionID", GetType(Integer), -1, False, enTableNames.FWParameterSet, True)>
    Public Property FK_F_ParameterSetcollectionID() As Integer
        Get
            Return intFK_ParameterSetCollection
        End Get
        Set(ByVal Value As Integer)
            intFK_ParameterSetCollection = Value
        End Set
    End Property

    <clsFieldDescriptor("FK_F_TestSetCollectionID", GetType(Integer), -1, False, enTableNames.FWParameterSet, True)>
    Public Property FK_F_TestSetcollectionID() As Integer
        Get
            Return intFK_TestSetCollection
        End Get
        Set(ByVal Value As Integer)
            intFK_TestSetCollection = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter casts the integer to the enum so both mask fields always carry the same bits
    ''' after a load or an assignment.
    ''' </summary>
    <clsFieldDescriptor("UserStickMask", GetType(Integer), 0, False, enTableNames.FWParameterSet, False),
    clsFieldDescriptorCloneElement(True, False)>
    Public Property UserStickMask() As Integer
        Get
            Return intUserStickMask
        End Get
        Set(ByVal Value As Integer)
            intUserStickMask = Value
            enUserStickMask = CType(Value, enUserStickColor)
        End Set
    End Property

    <clsFieldDescriptor("PSGroupNumber", GetType(Integer), 0, False, enTableNames.FWParameterSet, False),
    clsFieldDescriptorCloneElement(True, False)>
    Public Property PSGroupNumber() As Integer
        Get
            Return intPSGroupNumber
        End Get
        Set(ByVal Value As Integer)
            intPSGroupNumber = Value
        End Set
    End Property

    Public ReadOnly Property UniqueString() As String
        Get
            Return strUnique
        End Get
    End Property

    Public Property ParameterSetCollection() As clsParameterSetCollection
        Get
            Return oPSC
        End Get
        Set(ByVal Value As clsParameterSetCollection)
            oPSC = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Tests every value of enUserStickColor against the mask, joins the names of the ones that
    ''' match with ";" and drops the last separator. For example, two matches A and B give "A;" then
    ''' "A;B;", which is returned as "A;B". With no match it returns an empty string.
    ''' </summary>
    Public Function getUserStickStringList() As String
        Dim strRet As String = ""
        For Each oStickColor As enUserStickColor In [Enum].GetValues(GetType(enUserStickColor))
            If (hasUserStick(oStickColor)) Then
                strRet = strRet + [Enum].GetName(GetType(enUserStickColor), oStickColor) + ";"
            End If
        Next

        If (strRet.Length > 0) Then strRet = strRet.Substring(0, strRet.Length - 1)

        Return strRet
    End Function

    ''' <summary>
    ''' True whenever the mask differs from BLACK, the value disableUserStick falls back to once no
    ''' bits remain.
    ''' </summary>
    Public Function hasUserStick() As Boolean
        Return enUserStickMask <> enUserStickColor.BLACK
    End Function
    ''' <summary>
    ''' True only when every bit of the argument is set in the mask. For example, with a mask of 6
    ''' and a flag of 2, 6 And 2 = 2, so the result is True; a flag of 1 gives 0 and False. A
    ''' zero-valued argument always matches.
    ''' </summary>
    Public Function hasUserStick(ByVal oUserStickMask As enUserStickColor) As Boolean
        Return (enUserStickMask And oUserStickMask) = oUserStickMask
    End Function
    Public Function hasUserStick(ByVal oUserStick As clsUserstick) As Boolean
        Return (enUserStickMask And oUserStick.UserStickMaskColor) = oUserStick.UserStickMaskColor
    End Function
    ''' <summary>
    ''' ORs the flag into the mask and writes the result back to the integer field. Enabling a flag
    ''' that is already set changes nothing.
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
    ''' Clears the given bits unless the mask already equals BLACK. If nothing is left, the mask
    ''' becomes BLACK so hasUserStick() reports no stick.
    ''' </summary>
    Public Sub disableUserStick(ByVal oUserStickMask As enUserStickColor)
        If (enUserStickMask <> enUserStickColor.BLACK) Then
            enUserStickMask = enUserStickMask And (Not oUserStickMask)
            intUserStickMask = enUserStickMask
        End If
        If (enUserStickMask = 0) Then
            enUserStickMask = enUserStickColor.BLACK
            intUserStickMask = enUserStickMask
        End If
    End Sub
    Public Sub disableUserStick(ByVal oUserStick As clsUserstick)
        If (enUserStickMask <> enUserStickColor.BLACK) Then
            enUserStickMask = enUserStickMask And (Not oUserStick.UserStickMaskColor)
            intUserStickMask = enUserStickMask
        End If
        If (enUserStickMask = 0) Then
            enUserStickMask = enUserStickColor.BLACK
            intUserStickMask = enUserStickMask
        End If
    End Sub

    ''' <summary>
    ''' Toggles the stick: a set flag is cleared and a clear flag is set. It marks the set
    ''' ChangedValue, which the ChangeLog setter ignores while the set is still NewEntry. The result
    ''' is True on both paths.
    ''' </summary>
    Public Function setUserStickOfPS(ByVal oUS As clsUserstick) As Boolean
        If (hasUserStick(oUS)) Then
            disableUserStick(oUS)
            ChangeLog = IChangeLogInterface.enChangeLog.ChangedValue
        Else
            enableUserStick(oUS)
            ChangeLog = IChangeLogInterface.enChangeLog.ChangedValue
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns one Boolean per entry of the session's user-stick list, in list order, so the result
    ''' lines up index for index with that list. SessionData must be assigned first.
    ''' </summary>
    Public Function getStatesOfUserStickTSItemList() As List(Of Boolean)
        Dim lstBoolRet As New List(Of Boolean)
        For Each oUS As clsUserstick In SessionData.UserStickList
            lstBoolRet.Add(hasUserStick(oUS))
        Next

        Return lstBoolRet
    End Function

    ''' <summary>
    ''' Firmware with an FWInterlock or SinglePS parameter structure always reports False, whatever
    ''' was stored. With no Firmware object, or any other structure type, the stored flag is
    ''' returned.
    ''' </summary>
    Public Property MetadataSupported() As Boolean
        Get
            If (Firmware IsNot Nothing) Then
                If (Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock) Or _
                    (Firmware.ParameterStructureTypeEn = enParameterStructureType.SinglePS) Then
                    Return False
                Else
                    Return bMetadataSupported
                End If
            Else
                Return bMetadataSupported
            End If

        End Get
        Set(ByVal value As Boolean)
            bMetadataSupported = value
        End Set
    End Property

    Public Property Metadata() As clsMetadata
        Get
            Return oMetadata
        End Get
        Set(ByVal value As clsMetadata)
            oMetadata = value

        End Set
    End Property

    ''' <summary>
    ''' When unset, the getter returns a new empty list that is not stored. Items added to it are
    ''' lost, so callers must assign a list through the setter.
    ''' </summary>
    Public Property PC_FW_ParameterGenericsDifferent() As List(Of clsFirmwareParameterGeneric)
        Get
            If (lstPC_FW_ParameterGenericsDifferent Is Nothing) Then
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
            If (lstFW_FW_ParameterGenericsDifferent Is Nothing) Then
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
            If (lstPC_FWParameterGenericsAdd Is Nothing) Then
                Return New List(Of clsFirmwareParameterGeneric)
            Else
                Return lstPC_FWParameterGenericsAdd
            End If
        End Get
        Set(ByVal value As List(Of clsFirmwareParameterGeneric))
            lstPC_FWParameterGenericsAdd = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other lists, an unset list here falls back to the convert-source set's own
    ''' getter. That lookup can chain through several sets before it ends in an empty list.
    ''' </summary>
    Public Property PC_FWParameterGenericsRemove() As List(Of clsFirmwareParameterGeneric)
        Get
            If (lstPC_FWParameterGenericsRemove Is Nothing) Then
                If (oConvertPSSource Is Nothing) Then
                    Return New List(Of clsFirmwareParameterGeneric)
                Else
                    Return oConvertPSSource.PC_FWParameterGenericsRemove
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
            If (lstPC_FWParameterGenericsChanged Is Nothing) Then
                Return New List(Of clsFirmwareParameterGeneric)

            Else
                Return lstPC_FWParameterGenericsChanged
            End If
        End Get
        Set(ByVal value As List(Of clsFirmwareParameterGeneric))
            lstPC_FWParameterGenericsChanged = value
        End Set
    End Property
    ''' <summary>
    ''' Sets the fallback used by PC_FWParameterGenericsRemove.
    ''' </summary>
    Public Sub setConvertSourceParameterSet(ByVal oPS As clsParameterSet)
        oConvertPSSource = oPS
    End Sub
    Public Function getConvertSourceParameterSet() As clsParameterSet
        Return oConvertPSSource
    End Function
    ''' <summary>
    ''' Replaces the dictionary instead of clearing it. A reference obtained earlier through
    ''' getHashtableOfFW_FWParameterGeneric keeps the old contents.
    ''' </summary>
    Public Sub clear_FW_FWParameterGenericHashTable()
        dicFWParameterGenericFW = New Dictionary(Of Integer, clsFirmwareParameterGeneric)
    End Sub

    Public Sub clear_PC_FWParameterGenericHashTable()
        dicFWParameterGenericPC = New Dictionary(Of Integer, clsFirmwareParameterGeneric)
    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown ID instead of throwing, unlike the direct indexing in reinit
    ''' and recalculate.
    ''' </summary>
    Public Function get_FW_FWParameterGenericHT(ByVal intFWCID As Integer) As clsFirmwareParameterGeneric
        If (dicFWParameterGenericFW.ContainsKey(intFWCID)) Then
            Return dicFWParameterGenericFW.Item(intFWCID)
        Else
            Return Nothing
        End If
    End Function


    Public Function get_PC_FWParameterGenericHT(ByVal intPCCID As Integer) As clsFirmwareParameterGeneric
        If (dicFWParameterGenericPC.ContainsKey(intPCCID)) Then
            Return dicFWParameterGenericPC.Item(intPCCID)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Keyed by the object's FWParameterCommonID. A second object with the same ID is silently
    ''' ignored, so the first one added wins.
    ''' </summary>
    Public Sub add_FW_FWParameterGenericHT(ByVal oObj As clsFirmwareParameterGeneric)
        If (Not dicFWParameterGenericFW.ContainsKey(oObj.FWParameterCommonID)) Then dicFWParameterGenericFW.Add(oObj.FWParameterCommonID, oObj)
    End Sub

    ''' <summary>
    ''' Same rule as the FW variant, but keyed by PCParameterCommonID.
    ''' </summary>
    Public Sub add_PC_FWParameterGenericHT(ByVal oObj As clsFirmwareParameterGeneric)
        If (Not dicFWParameterGenericPC.ContainsKey(oObj.PCParameterCommonID)) Then dicFWParameterGenericPC.Add(oObj.PCParameterCommonID, oObj)
    End Sub

    ''' <summary>
    ''' Returns the live dictionary, not a copy, so changes the caller makes affect this set.
    ''' </summary>
    Public Function getHashtableOfPC_FWParameterGeneric() As Dictionary(Of Integer, clsFirmwareParameterGeneric)
        Return dicFWParameterGenericPC
    End Function

    Public Function getHashtableOfFW_FWParameterGeneric() As Dictionary(Of Integer, clsFirmwareParameterGeneric)
        Return dicFWParameterGenericFW
    End Function

    Public Sub clearFWParameterHelperHashTable()
        dicFWParameterHelper = New Dictionary(Of Integer, clsParameterHelperClass)
    End Sub

    Public Sub clearPCParameterHelperHashTable()
        dicPCParameterHelper = New Dictionary(Of Integer, clsParameterHelperClass)
    End Sub

    ''' <summary>
    ''' Plain lookup by firmware common ID that returns Nothing when absent. The optional flag has
    ''' no effect on the result.
    ''' </summary>
    Public Function getFWParameterHelperHT(ByVal intFWCID As Integer, Optional ByVal bFailExpected As Boolean = False) As clsParameterHelperClass
        If (dicFWParameterHelper.ContainsKey(intFWCID)) Then
            Return dicFWParameterHelper.Item(intFWCID)
        Else
            Return Nothing
        End If
    End Function


    Public Function getPCParameterHelperHT(ByVal intPCCID As Integer, Optional ByVal bFailExpected As Boolean = False) As clsParameterHelperClass
        If (dicPCParameterHelper.ContainsKey(intPCCID)) Then
            Return dicPCParameterHelper.Item(intPCCID)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Finds the helper registered under the PC common ID and asks it for the argument with the
    ''' given firmware common ID, in the PC_VALUE_CHANGED direction. It returns Nothing only when no
    ''' helper exists; what getArgument returns for an unknown ID is up to the helper.
    ''' </summary>
    Public Function getFWParamGenericHelperFromPC(ByVal intPCParamCID As Integer, ByVal intFWParamCID As Integer, Optional ByVal bFailExpected As Boolean = False) As clsFirmwareParameterGeneric
        If (dicPCParameterHelper.ContainsKey(intPCParamCID)) Then
            Return dicPCParameterHelper(intPCParamCID).getArgument(intFWParamCID, enNotifyDirection.PC_VALUE_CHANGED)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Mirror of the method above: the lookup starts from the FW helper dictionary and uses the
    ''' FW_VALUE_CHANGED direction.
    ''' </summary>
    Public Function getPCParamGenericHelperFromFW(ByVal intFWParamCID As Integer, ByVal intPCParamCID As Integer, Optional ByVal bFailExpected As Boolean = False) As clsFirmwareParameterGeneric
        If (dicFWParameterHelper.ContainsKey(intFWParamCID)) Then
            Return dicFWParameterHelper(intFWParamCID).getArgument(intPCParamCID, enNotifyDirection.FW_VALUE_CHANGED)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Keyed by the base argument's FW common ID. The first helper registered for an ID is kept.
    ''' </summary>
    Public Sub addFWParameterHelperHT(ByVal oObj As clsParameterHelperClass)
        If (Not dicFWParameterHelper.ContainsKey(oObj.getBaseArgumentFWCID)) Then dicFWParameterHelper.Add(oObj.getBaseArgumentFWCID, oObj)
    End Sub

    Public Sub addPCParameterHelperHT(ByVal oObj As clsParameterHelperClass)
        If (Not dicPCParameterHelper.ContainsKey(oObj.getBaseArgumentPCCID)) Then dicPCParameterHelper.Add(oObj.getBaseArgumentPCCID, oObj)
    End Sub


    ''' <summary>
    ''' Builds one string of XML fragments: every metadata element first, then the parameter-set
    ''' details of each FW helper's base argument, then those of each PC helper's. It passes this
    ''' string to clsXmlHelper together with the set itself.
    ''' </summary>
    Public Function getPCParameterHelperXml() As String
        Dim strRet As String = String.Empty
        Dim strtmpRet As String = String.Empty
        Dim strtmpRet1 As String = String.Empty
        Dim strKeyRet As String = String.Empty

        If (Me.Metadata IsNot Nothing AndAlso Me.Metadata.MetadataList IsNot Nothing) Then
            ' get metainfo for PS
            For Each oMeta As clsMetadataElement In Me.Metadata.MetadataList
                strKeyRet = oMeta.toXML
                strRet = strRet & strKeyRet
            Next
        End If


        ' A detail reachable from both a FW and a PC helper would give the same fragment twice.
        ' The Contains test drops a fragment already present anywhere in the accumulated text,
        ' including inside a longer fragment.
        For Each oPH As clsParameterHelperClass In dicFWParameterHelper.Values

            With oPH.BaseArgument

                For Each oPSDetail As clsParameterSetDetail In CType(.ParameterSetDetailList3D, IEnumerable)
                    strtmpRet1 = oPSDetail.toXML
                    If (Not strRet.Contains(strtmpRet1)) Then strRet = strRet & strtmpRet1

                Next

            End With

        Next

        For Each oPH As clsParameterHelperClass In dicPCParameterHelper.Values

            With oPH.BaseArgument

                For Each oPSDetail As clsParameterSetDetail In CType(.ParameterSetDetailList3D, IEnumerable)
                    strtmpRet1 = oPSDetail.toXML
                    If (Not strRet.Contains(strtmpRet1)) Then strRet = strRet & strtmpRet1

                Next

            End With

        Next

        ' The accumulated fragments go to the helper as extra content alongside the serialized
        ' set.
        Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, strRet, True, True)
    End Function

    ''' <summary>
    ''' Only local parameter groups are handled; nested complex parameters are walked recursively.
    ''' Every non-complex parameter ID reached must be present in the FW dictionary, otherwise the
    ''' indexer throws KeyNotFoundException.
    ''' </summary>
    Public Sub recalculateLCL_FWtoPC(ByVal oFW As clsFirmware)
        For Each oFWPG As clsFWParametergroup In oFW.FWParameterGroupListLCL
            For Each oFWP As clsFWParamCommon In oFWPG.FWParameterList
                ' check parameter type and process only if not complex
                If (oFWP.ParameterTypeEn <> enParameterDataType.COMPLEX) Then
                    ' process every array parameterSet detail
                    For Each oPSD As clsParameterSetDetail In CType(Me.dicFWParameterGenericFW(oFWP.ID).ParameterSetDetailList3D, IEnumerable)
                        ' recalculate value
                        oPSD.notifyObserver(enNotifyDirection.FW_VALUE_CHANGED)
                    Next
                Else
                    ' Complex parameters carry no details of their own. Their children are walked
                    ' with the recursive helper, which applies the same rule at every depth.
                    recalculateParameterListRecursivly(oFWP.FWParamCommonList)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Notifies each detail of every non-complex parameter, at any nesting depth, with
    ''' FW_VALUE_CHANGED. A missing FW dictionary entry throws, as in the public caller.
    ''' </summary>
    Private Sub recalculateParameterListRecursivly(ByVal lstFWParameter As List(Of clsFWParamCommon))
        For Each oFWP As clsFWParamCommon In lstFWParameter
            If (oFWP.ParameterTypeEn = enParameterDataType.COMPLEX) Then
                recalculateParameterListRecursivly(oFWP.FWParamCommonList)
            Else
                For Each oPSD As clsParameterSetDetail In CType(Me.dicFWParameterGenericFW(oFWP.ID).ParameterSetDetailList3D, IEnumerable)
                    oPSD.notifyObserver(enNotifyDirection.FW_VALUE_CHANGED)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reloads the FirmwareValue of every detail, either from the firmware's local parameter groups
    ''' only or from its global group list. The FW dictionary must already hold an entry for every
    ''' non-complex parameter in those groups.
    ''' </summary>
    Public Sub reinit(ByVal bLocalParameterGroupOnly As Boolean, _
                       ByVal oControlboxImage As IControlboxImage, _
                       ByVal oFW As clsFirmware)

        Dim lstFWPG As List(Of clsFWParametergroup)

        If (bLocalParameterGroupOnly) Then
            ' reinit local parameter groups only
            lstFWPG = oFW.FWParameterGroupListLCL
        Else
            ' reinit all parameter groups
            lstFWPG = oFW.FWParameterGroupListGlobal(True)
        End If


        For Each oFWPG As clsFWParametergroup In lstFWPG
            reinitParameterListRecursivly(oFWPG.FWParameterList, oControlboxImage, oFW)

        Next
    End Sub

    ''' <summary>
    ''' Reads each value from the controlbox image. It handles the first complex level inline and
    ''' recurses for complex parameters nested deeper, so any depth is covered.
    ''' </summary>
    Private Sub reinitParameterListRecursivly(ByVal lstFWParameter As List(Of clsFWParamCommon), _
                                              ByVal oControlboxImage As IControlboxImage, _
                                              ByVal oFW As clsFirmware)
        ' The image ID passed to getParameterValue stays 0 for every call.
        Dim intImageID As Integer = 0

        For Each oFWP As clsFWParamCommon In lstFWParameter
            If (oFWP.ParameterTypeEn <> enParameterDataType.COMPLEX) Then
                ' not complex, value has to be set with first call to Controlbox image

                For Each oPSDetail As clsParameterSetDetail In CType(Me.dicFWParameterGenericFW.Item(oFWP.ID).ParameterSetDetailList3D, IEnumerable)
                    ' Detail indexes are 1-based while the image is read with 0-based indexes. For
                    ' example, ArrayIndex 1, X 1, Y 1 is read as 0, 0, 0. A missing dictionary
                    ' entry throws KeyNotFoundException.
                    oPSDetail.FirmwareValue = oControlboxImage.getParameterValue(oFW, intImageID, oPSDetail.FK_F_ParameterID, oPSDetail.ArrayIndex - 1, oPSDetail.ArrayIndex_X - 1, oPSDetail.ArrayIndex_Y - 1)
                Next

            Else

                ' A complex parameter's children are either nested complex parameters, which
                ' recurse, or plain and array parameters, which are read directly.
                For Each oFWComplex As clsFWParamCommon In oFWP.FWParamCommonList
                    If (oFWComplex.ParameterTypeEn = enParameterDataType.COMPLEX) Then
                        reinitParameterListRecursivly(oFWComplex.FWParamCommonList, oControlboxImage, oFW)

                    Else
                        ' complex is not complex, may be array

                        For Each oPSDetail As clsParameterSetDetail In CType(Me.dicFWParameterGenericFW.Item(oFWComplex.ID).ParameterSetDetailList3D, IEnumerable)
                            oPSDetail.FirmwareValue = oControlboxImage.getParameterValue(oFW, intImageID, oPSDetail.FK_F_ParameterID, oPSDetail.ArrayIndex - 1, oPSDetail.ArrayIndex_X - 1, oPSDetail.ArrayIndex_Y - 1)
                        Next
                    End If
                Next
            End If
        Next
    End Sub

#Region "From PC to FW"

    ''' <summary>
    ''' Default overload: optional PC parameters that are missing from the source list get their
    ''' default value instead of causing an exception.
    ''' </summary>
    Public Sub copyParameterSetDetails(ByVal lstPsDetails As List(Of clsParameterSetDetail))

        copyParameterSetDetails(lstPsDetails, True)

    End Sub


    ''' <summary>
    ''' Copies PC values from an outside detail list into the details of every PC-keyed generic of
    ''' this set. Matching uses the parameter definition ID plus the three array indexes.
    ''' </summary>
    Public Sub copyParameterSetDetails(ByVal lstPsDetails As List(Of clsParameterSetDetail), ByVal bAllowOptionalParameterSkip As Boolean)
        Dim dicPsDetailList_With_ParameterID As New System.Collections.Generic.Dictionary(Of Integer, System.Collections.Generic.Dictionary(Of String, clsParameterSetDetail))

        Dim dicPsDetailList As New System.Collections.Generic.Dictionary(Of String, clsParameterSetDetail)
        Dim strKey As String = String.Empty
        Dim oSourcéPSDetail As clsParameterSetDetail = Nothing


        ' put everything in hashtable with key  ID+Arrayindex
        For Each oPSDetail As clsParameterSetDetail In lstPsDetails
            ' Builds a two-level index: definition ID, then a key made of "ArrayIndex-X-Y". For
            ' example, ArrayIndex 2, X 1, Y 1 gives "2-1-1". If the source has a duplicate key,
            ' only the first detail with that key is kept.
            If (dicPsDetailList_With_ParameterID.ContainsKey(oPSDetail.FK_Parameter_defID)) Then
                dicPsDetailList = dicPsDetailList_With_ParameterID.Item(oPSDetail.FK_Parameter_defID)
            Else
                dicPsDetailList = New System.Collections.Generic.Dictionary(Of String, clsParameterSetDetail)

                dicPsDetailList_With_ParameterID.Add(oPSDetail.FK_Parameter_defID, dicPsDetailList)
            End If

            '  dispatch key
            strKey = oPSDetail.ArrayIndex.ToString & "-" & oPSDetail.ArrayIndex_X.ToString & "-" & oPSDetail.ArrayIndex_Y.ToString

            ' put in Hashtable
            If (Not dicPsDetailList.ContainsKey(strKey)) Then dicPsDetailList.Add(strKey, oPSDetail)
        Next


        ' The targets are the values of the PC dictionary, so generics registered only in the FW
        ' dictionary are not touched.
        For Each oFirmwareParameterGeneric As clsFirmwareParameterGeneric In dicFWParameterGenericPC.Values
            ' test if parameternotflexible  only used for PC parameters
            Dim bOptionalPC As Boolean = False
            ' A parameter counts as optional only when the collection's firmware knows its PC
            ' common ID and marks it optional. Without a collection or firmware, every parameter
            ' is mandatory.
            If (Me.ParameterSetCollection IsNot Nothing AndAlso Me.ParameterSetCollection.Firmware IsNot Nothing) Then
                ' first test if component in fdesystem and db is really complete
                If (Me.ParameterSetCollection.Firmware.IsPCParamGenericInHTFromPCCommonID(oFirmwareParameterGeneric.PCParameterCommonID, True, True)) Then
                    bOptionalPC = Me.ParameterSetCollection.Firmware.getPCParameterGenericFromPCCommonHT(oFirmwareParameterGeneric.PCParameterCommonID, True, True).IsOptionalPFParameter

                End If

            Else
                bOptionalPC = False
            End If

            ' search all PSDetails of that parameter
            For Each oPSDetail As clsParameterSetDetail In CType(oFirmwareParameterGeneric.ParameterSetDetailList3D, IEnumerable)

                ' Builds the same key format as the index above so target and source details line
                ' up.
                strKey = oPSDetail.ArrayIndex.ToString & "-" & oPSDetail.ArrayIndex_X.ToString & "-" & oPSDetail.ArrayIndex_Y.ToString

                ' first look if PSDETAIL is there at all
                If (dicPsDetailList_With_ParameterID.ContainsKey(oPSDetail.FK_Parameter_defID)) Then

                    dicPsDetailList = dicPsDetailList_With_ParameterID.Item(oPSDetail.FK_Parameter_defID)

                    ' if so look if it contains the correct value

                    If (dicPsDetailList.ContainsKey(strKey)) Then
                        ' Only the Boolean, byte and decimal PC values are copied; everything else
                        ' on the target detail stays as it was.
                        oSourcéPSDetail = dicPsDetailList.Item(strKey)

                        ' copy the PC values
                        oPSDetail.PCValueBool = oSourcéPSDetail.PCValueBool
                        oPSDetail.PCValueByte = oSourcéPSDetail.PCValueByte
                        oPSDetail.PCValueDec = oSourcéPSDetail.PCValueDec

                        ' A False result skips to the next detail of this generic.
                        If (Not oPSDetail.setCorrectedPCValueForListOfValue) Then
                            Continue For
                        End If

                    Else

                        ' did not find the value
                        ' set default value when optional parameter
                        If (bAllowOptionalParameterSkip And bOptionalPC) Then
                            oPSDetail.setPCValueToDefault()
                        Else
                            Throw New Exception("Parameter missing: PSDetail of PCParamCommonID:" & oPSDetail.FK_Parameter_defID)
                        End If

                    End If

                Else
                    If (bAllowOptionalParameterSkip And bOptionalPC) Then
                        oPSDetail.setPCValueToDefault()
                    Else
                        Throw New Exception("Parameter missing: PCParamCommonID:" & oPSDetail.FK_Parameter_defID)
                    End If

                End If

            Next oPSDetail
        Next
    End Sub

#End Region

#Region "Methods IChangeLogInterface "
    ''' <summary>
    ''' Writes the field directly, so the ID = -1 rule in the property does not run. Resetting to
    ''' NotChanged clears a NewEntry state once the store has assigned a key.
    ''' </summary>
    Public Sub setPrimaryKey(ByVal intNewID As Integer) Implements IChangeLogInterface.setPrimaryKey
        intID = intNewID

        ChangeLog = IChangeLogInterface.enChangeLog.NotChanged
    End Sub

    ''' <summary>
    ''' ChangedValue never overwrites NewEntry, so a set that has not been saved yet stays new
    ''' however often it is edited. Every other assignment goes through.
    ''' </summary>
    Public Property ChangeLog() As IChangeLogInterface.enChangeLog
        Get
            Return oChangeLog
        End Get
        Set(ByVal Value As IChangeLogInterface.enChangeLog)
            ' only set changed if not new
            If (Value = IChangeLogInterface.enChangeLog.ChangedValue And ChangeLog = IChangeLogInterface.enChangeLog.NewEntry) Then
                ' do nothing

            Else
                oChangeLog = Value
            End If

        End Set
    End Property


#End Region

#Region "Method Clone() defined in ICloneable"

    ''' <summary>
    ''' Only the metadata elements are copied one by one. MemberwiseClone shares everything else
    ''' with the original: the dictionaries, lists, Firmware, collection, session data and even the
    ''' unique GUID string.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        ' clone data first
        Dim oNewMetadataList As New List(Of clsMetadataElement)
        If Metadata.AreMetadataAvailable Then
            For Each oMetadataElement As clsMetadataElement In Me.Metadata.MetadataList
                oNewMetadataList.Add(CType(oMetadataElement.Clone, clsMetadataElement))
            Next
        End If
        ' clone reference object
        Dim oNewMyClass As clsParameterSet = CType(MemberwiseClone(), clsParameterSet)
        ' add cloned data
        oNewMyClass.Metadata = New clsMetadata
        ' A fresh clsMetadata holding the cloned elements keeps edits to the clone's metadata from
        ' reaching the original.
        oNewMyClass.Metadata.MetadataList = oNewMetadataList
        Return oNewMyClass
    End Function


    ''' <summary>
    ''' Produces a full copy by serializing the whole object graph with BinaryFormatter and reading
    ''' it back. Every object reachable through instance fields, including session data, firmware
    ''' and helpers, must be serializable or Serialize throws. Shared fields are not part of the
    ''' copy.
    ''' </summary>
    Function CloneDeep() As Object
        ' Construct a temporary memory stream
        Dim strMemoryStream As New IO.MemoryStream(50000)

        ' Construct a temporary formatter
        Dim oBinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()

        ' Serialize the object graph to the stream
        oBinaryFormatter.Serialize(strMemoryStream, Me)

        ' Rewind the stream
        strMemoryStream.Seek(0, IO.SeekOrigin.Begin)

        ' Use the formatter to create a clone.

        Dim oNewObject As Object = oBinaryFormatter.Deserialize(strMemoryStream)

        ' Close the stream
        strMemoryStream.Close()

        Return oNewObject
    End Function

    ''' <summary>
    ''' Copies tooltip, handset, user-stick mask and metadata, but not name or description. The mask
    ''' goes through its property, so the enum copy is updated too. The metadata object is assigned
    ''' by reference and is then shared by both sets.
    ''' </summary>
    Public Sub setPSMetaInfoAndSettings(ByVal oPS As clsParameterSet)
        Me.ToolTip = oPS.ToolTip
        Me.Handset = oPS.Handset
        Me.UserStickMask = oPS.UserStickMask
        Me.Metadata = oPS.Metadata

    End Sub



#End Region

    ''' <summary>
    ''' Returns the database ID with a trailing space, for example "ParameterSet: 5 " for ID 5.
    ''' </summary>
    Public Overrides Function ToString() As String

        Return String.Format("ParameterSet: {0} ", intID)

    End Function

End Class
End Namespace
