' Groups parameter sets under one firmware, customer and control box, with descriptive fields,
' change tracking, XML output and cloning. The firmware object is loaded lazily through
' SessionData from FK_FirmwareID, so SessionData or an assigned Firmware must exist before any
' member that reads Firmware is used. When that firmware's structure type is FWInterlock, the
' metadata, the metadata-support flag and the extended parameter blocks are read from and written
' to the firmware object. The diagnosis flag instead depends on whether the firmware is the
' interlock base, and otherwise lives on the base's active collection. addParameterSet points each
' set back at this collection, and resetChangeLog pushes one change state down through the sets,
' their generic parameters and their details. Clone rebuilds the set list, the metadata and the
' extended blocks on a shallow copy, while CloneDeep does a full binary-serialization round trip.
Imports System.Text
Imports Garrovik.Logging
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Tools.Logging

Namespace ObjectData
    ''' <summary>
    ''' Represents a <see cref="clsParameterSetCollection"/> object.
    ''' </summary>
    <Serializable()>
    <clsClassDescriptorAttribut(enTableNames.FWParameterSetCollection)>
    Public Class clsParameterSetCollection
        Implements ISerializationInterface
        Implements IChangeLogInterface
        Implements ICloneable

        ''' <summary>
        ''' Leaves SessionData as Nothing, so reading Firmware before assigning one would call
        ''' getFirmware on Nothing and throw a NullReferenceException.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Stores the session that the Firmware getter uses to fetch the firmware by FK_FirmwareID.
        ''' </summary>
        Public Sub New(oSessionData As ISessionData)
            Me.New()
            SessionData = oSessionData
        End Sub

        ''' <summary>
        ''' Clone copies this reference as it is, so a clone fetches its firmware through the same
        ''' session as the original.
        ''' </summary>
        Public Property SessionData As ISessionData


        'Primarykey
        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.FWParameterSetCollection, True)>
        Public Property ID As Integer
            Get
                Return Me.intID
            End Get
            Set(ByVal value As Integer)
                Me.intID = value
                ' Only the value -1 sets ChangeLog to NewEntry; other IDs leave ChangeLog as it
                ' was. setPrimaryKey writes intID directly so that assigning a real key does not
                ' pass through this rule.
                If value = -1 Then
                    ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
                End If
            End Set
        End Property
        Protected intID As Integer

        <clsFieldDescriptor("FK_CustomerID", GetType(Integer), -1, False, enTableNames.FWParameterSetCollection, True)>
        <clsFieldDescriptorCloneElement(True)>
        Public Property FK_CustomerID As Integer
            Get
                Return Me.intFKCustomerID
            End Get
            Set(ByVal value As Integer)
                Me.intFKCustomerID = value
            End Set
        End Property
        Protected intFKCustomerID As Integer
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_CustomerID", enTableNames.Customer, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFKCustomer As Object

        <clsFieldDescriptor("FK_ControlBoxID", GetType(Integer), -1, False, enTableNames.FWParameterSetCollection, True)>
        <clsFieldDescriptorCloneElement(True)>
        Public Property FK_ControlBoxID As Integer
            Get
                Return Me.intFK_ControlboxID
            End Get
            Set(ByVal value As Integer)
                Me.intFK_ControlboxID = value
            End Set
        End Property
        Protected intFK_ControlboxID As Integer
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_ControlBoxID", enTableNames.ControlBox, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFKControlbox As Object


        <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.FWParameterSetCollection, True)>
        <clsFieldDescriptorCloneElement(True)>
        Public Property FK_FirmwareID As Integer
            Get
                Return Me.intFK_FirmwareID
            End Get
            Set(ByVal value As Integer)
                Me.intFK_FirmwareID = value
            End Set
        End Property
        Protected intFK_FirmwareID As Integer
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFK_FP_Firmware As Object

        ''' <summary>
        ''' Cached firmware instance; the Firmware getter checks it against FK_FirmwareID on every
        ''' read.
        ''' </summary>
        Private oFirmware As clsFirmware

        <clsFieldDescriptor("S_Description", GetType(String), "", False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorUserfriendly("Description", 2, GetType(String))>
        <clsFieldDescriptorCloneElement(True)>
        Public Property Description As String
            Get
                Return Me.strDescription
            End Get
            Set(ByVal value As String)
                Me.strDescription = value
            End Set
        End Property
        Protected strDescription As String

        <clsFieldDescriptor("S_Name", GetType(String), "", False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorUserfriendly("Name", 1, GetType(String))>
        <clsFieldDescriptorCloneElement(True, True)>
        Public Property Name As String
            Get
                Return Me.strName
            End Get
            Set(ByVal value As String)
                Me.strName = value
            End Set
        End Property
        Protected strName As String

        <clsFieldDescriptor("S_ToolTip", GetType(String), "", False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorUserfriendly("ToolTip", 3, GetType(String))>
        <clsFieldDescriptorCloneElement(True)>
        Public Property ToolTip As String
            Get
                Return Me.strToolTip
            End Get
            Set(ByVal value As String)
                Me.strToolTip = value
            End Set
        End Property
        Protected strToolTip As String

        <clsFieldDescriptor("BuildNr", GetType(Integer), -1, False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorCloneElement(True)>
        Public Property BuildNr As Integer
            Get
                Return Me.intBuildNr
            End Get
            Set(ByVal value As Integer)
                Me.intBuildNr = value
            End Set
        End Property
        Protected intBuildNr As Integer

        <clsFieldDescriptor("Branding", GetType(Integer), -1, False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorCloneElement(True)>
        Public Property Branding As Integer
            Get
                Return Me.intBranding
            End Get
            Set(ByVal value As Integer)
                Me.intBranding = value
            End Set
        End Property
        Protected intBranding As Integer
        Public ReadOnly Property BrandingEn As enBranding
            Get
                ' The stored integer is cast without a range check, so a value with no matching
                ' enBranding member is passed through as it is.
                Return CType(intBranding, enBranding)
            End Get
        End Property

        Public ReadOnly Property HasDisplayedControlboxName As Boolean
            Get
                ' A name of only whitespace counts as absent; for example "   " trims to "" and
                ' gives False.
                Return Me.strDisplayedControlboxName.Trim <> ""
            End Get
        End Property

        <clsFieldDescriptor("CustomStationID", GetType(String), "", False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorCloneElement(True)>
        Public Property DisplayedControlboxName As String
            Get
                Return strDisplayedControlboxName
            End Get
            Set(value As String)
                ' Turning Nothing into "" keeps the Trim call in HasDisplayedControlboxName from
                ' meeting a null string.
                If value Is Nothing Then
                    strDisplayedControlboxName = ""
                Else
                    strDisplayedControlboxName = value
                End If
            End Set
        End Property
        Protected strDisplayedControlboxName As String = ""

        Public ReadOnly Property UniqueString As String
            Get
                ' MemberwiseClone in Clone copies this field and the serialization round trip in
                ' CloneDeep keeps it, so both kinds of copy report the same UniqueString as their
                ' source.
                Return Me.strUnique
            End Get
        End Property
        ''' <summary>
        ''' A new GUID string at construction, different for every instance.
        ''' </summary>
        Private strUnique As String = System.Guid.NewGuid().ToString()

        Public ReadOnly Property HasFilepath As Boolean
            Get
                ' Filepath starts as an SFilePath built from an empty string, so both Has
                ' properties report on that value until a real path is assigned.
                Return Filepath.HasFilePath
            End Get
        End Property
        Public ReadOnly Property HasContainerFilepath As Boolean
            Get
                Return Filepath.HasContainerFilePath
            End Get
        End Property

        ''' <summary>
        ''' Is the file initial loaded from?
        ''' Only set property using clsDBDAO.loadParameterSetCollectionNew().
        ''' Only read property using clsDataProvider.getParameterSetCollectionforVisualisation() or in handling of preparing FC parameters for download / upload to or from drive controller.
        ''' </summary>
        ''' <remarks>Path to file ONLY, not the set name within file.</remarks>
        Public Property Filepath As SFilePath
            Get
                Return Me.oFilePath
            End Get
            Set(value As SFilePath)
                Me.oFilePath = value
            End Set
        End Property
        Private oFilePath As SFilePath = New SFilePath("")
        Private strInnerFileName As String = ""
        ''' <summary>
        ''' Used only when the firmware is the interlock base; in every other case the flag is kept
        ''' on the base's active collection.
        ''' </summary>
        Private bIsDiagnosisFile As Boolean = False
        Public Property IsDiagnosisFile As Boolean
            Get
                ' Firmware must not be Nothing here. A collection under a non-base firmware reads
                ' and writes the flag on the base's active collection, so all of them share that
                ' one value.
                If Firmware.IsFWInterlockBase Then
                    Return bIsDiagnosisFile
                Else
                    Return Firmware.FWInterlockBase.ActiveParameterSetCollection.IsDiagnosisFile
                End If
            End Get
            Set(value As Boolean)
                If Firmware.IsFWInterlockBase Then
                    bIsDiagnosisFile = value
                Else
                    Firmware.FWInterlockBase.ActiveParameterSetCollection.IsDiagnosisFile = value
                End If
            End Set
        End Property


        ''' <summary>
        ''' Can be the initial firmware object, which is injected with the fetched object!
        ''' Additonally: Always set in PCParameterSet_Helper.xsl, initially to prepare PCParameterSet_Helper.xml for parameterset handling in firmware
        ''' </summary>
        Public Property Firmware As clsFirmware
            Get
                ' There are three cases. If nothing is cached, the firmware is fetched for the
                ' current key. If the key is positive but differs from the cached ID, the firmware
                ' is fetched again; for example, key 12 with cached ID 7 loads firmware 12. If the
                ' key is 0 or negative, it takes the cached firmware's ID, so this getter can
                ' change FK_FirmwareID.
                If Me.oFirmware Is Nothing Then
                    Me.oFirmware = SessionData.getFirmware(Me.FK_FirmwareID, True)
                Else
                    If Me.FK_FirmwareID > 0 Then
                        If Me.oFirmware.ID <> Me.FK_FirmwareID Then
                            Me.oFirmware = SessionData.getFirmware(Me.FK_FirmwareID, True)
                        End If
                    Else
                        ' This branch runs only when oFirmware was found to be non-Nothing above,
                        ' so the key is always copied here.
                        If Me.oFirmware IsNot Nothing Then
                            Me.FK_FirmwareID = Me.oFirmware.ID
                        End If
                    End If
                End If

                Return Me.oFirmware
            End Get
            Set(value As clsFirmware)
                ' With no positive key, any firmware is accepted and the next get copies its ID
                ' into FK_FirmwareID. With a positive key the IDs must match. For example, key 5
                ' with value.ID 6 throws, naming the collection ID and both firmware IDs. Passing
                ' Nothing while the key is positive throws when value.ID is read.
                If Me.FK_FirmwareID <= 0 Then
                    Me.oFirmware = value
                Else
                    If value.ID <> Me.FK_FirmwareID Then
                        Throw New Exception("FK_FirmwareID is different to firmware object id in PSC " + CStr(Me.ID) + " for firmware id / FK_FirmwareID: " + CStr(value.ID) + " / " + CStr(Me.FK_FirmwareID))
                    End If
                    Me.oFirmware = value
                End If
            End Set
        End Property

        Private oParameterSet As clsParameterSet

        ''' <summary>
        ''' List of parameter sets in this collection.
        ''' </summary>
        ''' <value>List of parameter sets in this collection.</value>
        Public ReadOnly Property ParameterSetList As List(Of clsParameterSet)
            Get
                Return Me.lstParameterSet
            End Get
        End Property
        ''' <summary>
        ''' clearParameterSetList replaces this field with a new list, so a reference taken earlier
        ''' from ParameterSetList keeps the old sets.
        ''' </summary>
        Private lstParameterSet As List(Of clsParameterSet) = New List(Of clsParameterSet)

        ''' <summary>
        ''' Each set goes through addParameterSet so its parent reference points here. The sets are
        ''' copied into a fresh list rather than keeping the caller's list object, and duplicates in
        ''' the input are kept.
        ''' </summary>
        Public Sub setParametersetList(lstParametersets As List(Of clsParameterSet))
            clearParameterSetList()
            For Each oPS As clsParameterSet In lstParametersets
                addParameterSet(oPS)
            Next
        End Sub
        Public Sub clearParameterSetList()
            ' A new list is created instead of calling Clear, so any list previously handed out,
            ' such as the one shared by a MemberwiseClone, is left unchanged.
            Me.lstParameterSet = New List(Of clsParameterSet)
        End Sub

        Public Sub addParameterSet(oPS As clsParameterSet)
            ' The back-reference is set before adding. There is no duplicate check, so adding the
            ' same set twice lists it twice.
            oPS.ParameterSetCollection = Me 'Set new parent object
            Me.lstParameterSet.Add(oPS)
        End Sub

        Public Sub removeParameterSet(oPS As clsParameterSet)
            ' List.Remove takes out only the first matching entry, and the removed set's
            ' ParameterSetCollection still points at this collection.
            If Me.ParameterSetList.Contains(oPS) Then
                Me.lstParameterSet.Remove(oPS)
            End If
        End Sub

        ''' <summary>
        ''' Count for the number of parameter sets contained in this collection.
        ''' </summary>
        ''' <value>Count for the number of parameter sets contained in this collection.</value>
        Public ReadOnly Property ParameterSetCount As Integer
            Get
                ' Returns 0 for a Nothing list instead of throwing.
                If Me.ParameterSetList Is Nothing Then
                    Return 0
                Else
                    Return Me.ParameterSetList.Count
                End If
            End Get
        End Property

        Public Property MetadataSupported As Boolean
            Get
                ' For FWInterlock firmware the flag lives on the firmware object. In every other
                ' case, including no firmware, it is the local field, which starts as True.
                If Me.Firmware IsNot Nothing Then
                    If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Return Me.Firmware.MetadataSupportedFWInterlock
                    Else
                        Return Me.bMetadataSupported
                    End If
                Else
                    Return Me.bMetadataSupported
                End If
            End Get
            Set(ByVal value As Boolean)
                If Me.Firmware IsNot Nothing Then
                    If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Me.Firmware.MetadataSupportedFWInterlock = value
                    Else
                        Me.bMetadataSupported = value
                    End If
                Else
                    Me.bMetadataSupported = value
                End If
            End Set
        End Property

        Private bMetadataSupported As Boolean = True
        Public Property Metadata As clsMetadata
            Get
                ' Uses the same routing as MetadataSupported: FWInterlock firmware keeps the
                ' metadata on the firmware object, and otherwise the local oMetadata is used.
                If Me.Firmware IsNot Nothing Then
                    If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Return Me.Firmware.MetadataFWInterlock
                    Else
                        Return Me.oMetadata
                    End If
                Else
                    Return Me.oMetadata
                End If
            End Get
            Set(ByVal value As clsMetadata)
                If Me.Firmware IsNot Nothing Then
                    If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Me.Firmware.MetadataFWInterlock = value
                    Else
                        Me.oMetadata = value
                    End If
                Else
                    Me.oMetadata = value
                End If
            End Set
        End Property
        Private oMetadata As clsMetadata = New clsMetadata
        Public Sub deleteAllMetadata(Optional bPermanent As Boolean = False)
            ' For FWInterlock firmware the work is done on the endpoint's active collection rather
            ' than on this instance. Firmware must not be Nothing, because its structure type is
            ' read right away.
            Dim oPSC As clsParameterSetCollection = Me
            Dim oFW As clsFirmware = oPSC.Firmware

            If oFW.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                oPSC = oFW.FWInterlockEndpoint.ActiveParameterSetCollection
            End If

            'Remove all metadata from collection
            oPSC.Metadata.clearAllMetadata()
            If bPermanent Then
                ' Inside this If, Not bPermanent is always False, so a permanent delete turns off
                ' metadata support for the collection; a non-permanent delete leaves the support
                ' flags alone.
                oPSC.MetadataSupported = Not bPermanent
            End If            'This is a hard hold - delete all future saves. 

            'Remove all metadata from PS children
            For Each oPS As clsParameterSet In oPSC.ParameterSetList
                ' Each child set's metadata is cleared in the same call, and with bPermanent each
                ' child's support is also turned off.
                oPS.Metadata.clearAllMetadata()
                If bPermanent Then
                    oPS.MetadataSupported = Not bPermanent
                End If   'This is a hard hold - delete all future saves. 
            Next
        End Sub
        Public Sub setMetadataSizeReductionLevel(ByVal oSizeReductionLevel As enMetadataSizeReduction)
            ' The target collection is chosen the same way as in deleteAllMetadata, so for
            ' FWInterlock firmware the endpoint's active collection receives the new level.
            Dim oPSC As clsParameterSetCollection = Me
            Dim oFW As clsFirmware = oPSC.Firmware

            If oFW.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                oPSC = oFW.FWInterlockEndpoint.ActiveParameterSetCollection
            End If


            'Set size reduction level of collection metadata
            For Each oM As clsMetadataElement In oPSC.Metadata.MetadataList
                oM.SizeReductionLevel = oSizeReductionLevel
            Next

            'Set size reduction level of PS children metadata
            For Each oPS As clsParameterSet In oPSC.ParameterSetList
                ' A child set whose MetadataList is Nothing is skipped; the collection's own list
                ' above is looped over without such a check.
                If oPS.Metadata.MetadataList IsNot Nothing Then
                    For Each oM As clsMetadataElement In oPS.Metadata.MetadataList
                        oM.SizeReductionLevel = oSizeReductionLevel
                    Next
                End If
            Next
        End Sub


        Public ReadOnly Property HasFWInterlockExtendedParameterBlock As Boolean
            Get
                ' False whenever there is no firmware or the firmware is not FWInterlock.
                If Me.Firmware IsNot Nothing Then
                    If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Return Me.Firmware.HasFWInterlockExtendedParameterBlock
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End Get
        End Property

        Public Property FWInterlockExtendedParameterBlockList As List(Of clsExtendedParameterBlock)
            Get
                If Me.Firmware IsNot Nothing Then
                    If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Return Me.Firmware.FWInterlockExtendedParameterBlockList
                    Else
                        ' For non-FWInterlock firmware a new empty list is logged and returned on
                        ' each read, so adding to it changes nothing stored. With no firmware an
                        ' empty list is returned without logging.
                        clsHandledExceptionReport.logLog(Of clsLog)("clsParameterSetCollection -> FWInterlockExtendedParameterBlockList -> supported for FWInterlock only")
                        Return New List(Of clsExtendedParameterBlock) 'return empty List
                    End If
                Else
                    Return New List(Of clsExtendedParameterBlock) 'return empty List
                End If
            End Get
            Set(value As List(Of clsExtendedParameterBlock))
                ' With no firmware the assigned list is dropped without logging; for
                ' non-FWInterlock firmware it is dropped and logged.
                If Me.Firmware IsNot Nothing Then
                    If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Me.Firmware.FWInterlockExtendedParameterBlockList = value
                    Else
                        clsHandledExceptionReport.logLog(Of clsLog)("clsParameterSetCollection -> FWInterlockExtendedParameterBlockList -> supported for FWInterlock only")
                    End If
                End If
            End Set
        End Property

        Public Sub clearFWInterlockExtendedParameterBlockList()
            ' The clear, add and remove methods all follow the same rule: they do nothing when
            ' there is no firmware, and log and do nothing for non-FWInterlock firmware.
            If Me.Firmware IsNot Nothing Then
                If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                    Me.Firmware.clearFWInterlockExtendedParameterBlockList()
                Else
                    clsHandledExceptionReport.logLog(Of clsLog)("clsParameterSetCollection -> clearFWInterlockExtendedParameterBlockList -> supported for FWInterlock only")
                End If
            End If
        End Sub

        Public Sub addFWInterlockExtendedParameterBlock(oExtendedParameterBlock As clsExtendedParameterBlock)
            If Me.Firmware IsNot Nothing Then
                If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                    Me.Firmware.addFWInterlockExtendedParameterBlock(oExtendedParameterBlock)
                Else
                    clsHandledExceptionReport.logLog(Of clsLog)("clsParameterSetCollection -> addFWInterlockExtendedParameterBlock -> supported for FWInterlock only")
                End If
            End If
        End Sub

        Public Sub removeFWInterlockExtendedParameterBlock(oExtendedParameterBlock As clsExtendedParameterBlock)
            If Me.Firmware IsNot Nothing Then
                If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                    Me.Firmware.removeFWInterlockExtendedParameterBlock(oExtendedParameterBlock)
                Else
                    clsHandledExceptionReport.logLog(Of clsLog)("clsParameterSetCollection -> removeFWInterlockExtendedParameterBlock -> supported for FWInterlock only")
                End If
            End If
        End Sub


        ''' <summary>
        ''' The ParameterSets in this ParameterSetCollection object are in XML representation necessary for displaying them for configuration 
        ''' and to tell a Drive Controller which values to write to functional or machine parameters when calling a ParameterSet function 
        ''' of the firmware.
        ''' To add the ParameterSets to a ParameterSetCollection use clsParameterSet.getPCParameterHelperXML().
        ''' </summary>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            ' Appends each set's helper XML in list order, then the metadata elements. For
            ' FWInterlock firmware, metadata is written only when this firmware is the interlock
            ' base. The combined fragment is passed with this object to
            ' clsXmlHelper.getXmlStringFromObject.
            Dim oSB As New StringBuilder
            For Each oPS As clsParameterSet In Me.lstParameterSet
                oSB.Append(oPS.getPCParameterHelperXml())
            Next
            Dim sXMLMetadata As String = String.Empty
            If Me.Firmware IsNot Nothing Then
                If Me.Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                    If Me.Firmware.IsFWInterlockBase AndAlso Me.Metadata.AreMetadataAvailable Then
                        For Each M As clsMetadataElement In Me.Metadata.MetadataList
                            oSB.Append(M.toXML)
                        Next
                    Else

                    End If
                Else
                    If Me.Metadata.AreMetadataAvailable Then
                        For Each M As clsMetadataElement In Me.Metadata.MetadataList
                            oSB.Append(M.toXML)
                        Next
                    Else

                    End If
                End If
            Else
                If Me.Metadata.AreMetadataAvailable Then
                    For Each M As clsMetadataElement In Me.Metadata.MetadataList
                        oSB.Append(M.toXML)
                    Next
                Else

                End If
            End If
            Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, oSB.ToString, True, True)

        End Function

        ''' <summary>
        ''' Builds the same kind of output as toXML but for a single set. Metadata is appended
        ''' without checking the firmware type, so for FWInterlock firmware it comes from the
        ''' firmware object through the Metadata property.
        ''' </summary>
        Public Function getXMLforPS(oPS As clsParameterSet) As String
            Dim oSB As New StringBuilder
            oSB.Append(oPS.getPCParameterHelperXml())
            If Me.Metadata.AreMetadataAvailable Then
                For Each M As clsMetadataElement In Me.Metadata.MetadataList
                    oSB.Append(M.toXML)
                Next
            Else

            End If
            Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, oSB.ToString, True, True)

        End Function

        ''' <summary>
        ''' Sets this collection's state and then the state of every set in the list. Because of the
        ''' ChangeLog setter rule, passing ChangedValue leaves this collection at NewEntry if it is
        ''' already there.
        ''' </summary>
        Public Sub resetChangeLog(Optional ByVal oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged)
            Me.ChangeLog = oChangeLog
            For Each oPS As clsParameterSet In Me.ParameterSetList
                Me.resetChangeLog(oPS, oChangeLog)
            Next
        End Sub

        Private Sub resetChangeLog(ByVal oPS As clsParameterSet, Optional ByVal oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged)
            ' The cascade reaches each set, every generic parameter in both its FW and PC
            ' hashtables, and every detail in each parameter's ParameterSetDetailList3D.
            oPS.ChangeLog = oChangeLog
            For Each oKey As clsFirmwareParameterGeneric In oPS.getHashtableOfFW_FWParameterGeneric.Values
                oKey.ChangeLog = oChangeLog
                For Each oPSD As clsParameterSetDetail In oKey.ParameterSetDetailList3D
                    oPSD.ChangeLog = oChangeLog
                Next
            Next

            For Each oKey As clsFirmwareParameterGeneric In oPS.getHashtableOfPC_FWParameterGeneric.Values
                oKey.ChangeLog = oChangeLog
                For Each oPSD As clsParameterSetDetail In oKey.ParameterSetDetailList3D
                    oPSD.ChangeLog = oChangeLog
                Next
            Next
        End Sub

        ''' <summary>
        ''' DO NOT USE!
        ''' </summary>
        ''' <param name="intNewID"></param>
        Public Sub setPrimaryKey(ByVal intNewID As Integer) Implements IChangeLogInterface.setPrimaryKey
            ' Writes the field directly, bypassing the ID setter, so even -1 does not mark a new
            ' entry; the state then becomes NotChanged.
            Me.intID = intNewID
            Me.ChangeLog = IChangeLogInterface.enChangeLog.NotChanged
        End Sub

        Public Property ChangeLog As IChangeLogInterface.enChangeLog
            Get
                Return Me.oChangeLog
            End Get
            Set(ByVal value As IChangeLogInterface.enChangeLog)
                ' ChangedValue is ignored while the state is NewEntry. For example, a collection
                ' whose ID was set to -1 and is then edited stays at NewEntry. Every other change,
                ' including NewEntry to NotChanged, is applied.
                If value = IChangeLogInterface.enChangeLog.ChangedValue And Me.ChangeLog = IChangeLogInterface.enChangeLog.NewEntry Then
                Else
                    Me.oChangeLog = value
                End If
            End Set
        End Property
        Private oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim lstPS As New List(Of clsParameterSet)
            ' The sets are cloned before the shallow copy is made and are attached at the end
            ' through setParametersetList, which gives the clone a new list and points each cloned
            ' set at the clone.
            For Each oPS As clsParameterSet In Me.ParameterSetList
                lstPS.Add(oPS.Clone)
            Next

            ' MemberwiseClone copies every field by reference. The clone therefore shares
            ' SessionData, the firmware object, strUnique and, until they are replaced below, the
            ' set list and the metadata.
            Dim oClone As clsParameterSetCollection = MemberwiseClone()
            ' Without available metadata the clone keeps the same oMetadata reference as the
            ' original. With it, a new clsMetadata is filled with cloned elements.
            If Me.Metadata.AreMetadataAvailable Then
                Dim lstMetaData As New List(Of clsMetadataElement)
                For Each M As clsMetadataElement In Me.Metadata.MetadataList
                    lstMetaData.Add(M.Clone)
                Next
                oClone.oMetadata = New clsMetadata
                oClone.Metadata.MetadataList = lstMetaData
            End If
            If Me.HasFWInterlockExtendedParameterBlock Then
                ' The list is copied first because the clone shares the firmware object, and the
                ' clear call on the next line empties that shared firmware's list. The cloned
                ' blocks are then added back to the same firmware.
                Dim lstExtendedParameterBlock As New List(Of clsExtendedParameterBlock)(Me.FWInterlockExtendedParameterBlockList)
                oClone.clearFWInterlockExtendedParameterBlockList()
                For Each oExtendedParameterBlock As clsExtendedParameterBlock In lstExtendedParameterBlock
                    oClone.addFWInterlockExtendedParameterBlock(oExtendedParameterBlock.Clone)
                Next
            End If


            oClone.setParametersetList(lstPS)
            Return oClone
        End Function
        Public Function CloneDeep() As Object
            ' Serializes the whole object graph and deserializes it into independent copies. Every
            ' object reachable from here, SessionData and the firmware included, must be
            ' serializable or Serialize throws. The 50000 is only the stream's starting capacity,
            ' which grows as needed.
            Dim ms As New IO.MemoryStream(50000)
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            bf.Serialize(ms, Me)
            ms.Seek(0, IO.SeekOrigin.Begin)
            Dim obj = bf.Deserialize(ms)
            ms.Close()
            Return obj
        End Function
        ''' <summary>
        ''' Copies the descriptive fields and the file path only; ID, FK_ControlBoxID, FK_FirmwareID
        ''' and the parameter sets are not copied.
        ''' </summary>
        Public Sub setPSCMetaInfoAndSettings(oPSC As clsParameterSetCollection)
            Me.Branding = oPSC.Branding
            Me.BuildNr = oPSC.BuildNr
            Me.FK_CustomerID = oPSC.FK_CustomerID
            Me.Name = oPSC.Name
            Me.ToolTip = oPSC.ToolTip
            Me.Description = oPSC.Description
            Me.DisplayedControlboxName = oPSC.DisplayedControlboxName
            Me.Filepath = oPSC.Filepath
            ' With no firmware, the metadata is not copied at all. MultiPS and every other
            ' non-FWInterlock type share the source's clsMetadata reference instead of cloning it.
            If Me.Firmware IsNot Nothing Then
                Select Case Me.Firmware.ParameterStructureTypeEn
                    Case enParameterStructureType.FWInterlock
                        '------------------------------------------------------------------------------------------------------------
                        'IMPORTANT ONLY PSC part for FW_Interlock types is clone the psc meta data to FWInterlock endpoints objects
                        '------------------------------------------------------------------------------------------------------------
                    Case enParameterStructureType.MultiPS
                        Me.Metadata = oPSC.Metadata
                    Case Else
                        Me.Metadata = oPSC.Metadata
                End Select
            End If
        End Sub

        Public Overrides Function ToString() As String
            ' Shows only the ID, with a trailing space; for example ID 42 gives
            ' "ParameterSetCollection: 42 ".
            Return String.Format("ParameterSetCollection: {0} ", Me.intID)
        End Function

    End Class
End Namespace
