' Holds one firmware parameterization in memory: header fields mapped to a table through
' descriptor attributes, a list of parameter sets linked back to this collection, a per-context
' dictionary of encoded values, and metadata. The firmware is loaded on demand through SessionData
' using FK_FirmwareID, so SessionData has to be set before anything reads Firmware, and most
' members here read it. When that firmware uses the FWInterlock structure, these members hand
' their state to the firmware or to an interlock collection instead of this object's own fields:
' metadata, metadata support, extended parameter blocks, and the diagnosis flag. The ChangeLog
' state, cascaded by resetChangeLog, records what needs saving. Clone, CloneDeep and toXML build
' copies and the XML form from the same tree.
Imports ICSharpCode.SharpZipLib.Zip
Imports GarroVik.ObjectData
Imports GarroVik.SQLDBXMLStore
Imports System.Text.RegularExpressions

Namespace ObjectData

    ''' <summary>
    ''' A collection of multiple parameters for multiple firmwares as blueprint for the digifort firmware parametrizaton.
    ''' This collection represents a "Firmwareparametrisierung" in GarroVik. It holds multiple SSC-parameterset definitions. If MULTIPS is
    ''' supported, multiple digifort parametersets where defined for each SSC-parameterset in the collection.
    ''' 
    ''' This collection is used for work with a complete parameterset collection in memory. No connection to database table is made here.
    ''' This data are loaded from database or xml file by CSQLDBXMLStore class. The object tree contains a lot of properties for easy 
    ''' configuration of data in the object tree. Furthermore methods are implemented to configure the object tree in an easy way.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable>
    <clsClassDescriptor(enTableNames.FWParameterSetCollection)>
    Public Class clsParameterSetCollection
        Implements ISerializationInterface
        Implements ICloneable
        Implements IChangeLogInterface

        ''' <summary>
        ''' These shared fields carry foreign-key descriptors for the firmware, control box and
        ''' customer keys, each relating the key to the ID column of its target table; the
        ''' attributes, not the field values, hold that information.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFK_FP_Firmware As Object

        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_ControlBoxID", enTableNames.ControlBox, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFKControlbox As Object

        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_CustomerID", enTableNames.Customer, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFKCustomer As Object

        ''' <summary>
        ''' Backing fields for the descriptor-mapped properties; a new instance leaves the integers
        ''' at 0 and these strings at Nothing until assigned.
        ''' </summary>
        Protected intID As Integer
        Protected intFKCustomerID As Integer
        Protected intFK_FirmwareID As Integer
        Protected intFK_ControlboxID As Integer
        Protected strDescription As String
        Protected strName As String
        Protected strToolTip As String
        Protected intBuildNr As Integer
        Protected intBranding As Integer
        Private oParameterSet As clsParameterSet
        ''' <summary>
        ''' Starts empty and the setter never stores Nothing, so HasDisplayedControlboxName can call
        ''' Trim without a null check.
        ''' </summary>
        Protected strDisplayedControlboxName As String = ""

        ''' <summary>
        ''' Key of entry, if stored to data base
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.FWParameterSetCollection, True)>
        Public Property ID As Integer
            Get
                Return intID
            End Get
            Set(value As Integer)
                intID = value
                ' Assigning -1 marks the object as NewEntry; because of the rule in the ChangeLog
                ' setter, later ChangedValue assignments are then ignored until setPrimaryKey or
                ' resetChangeLog sets another state.
                If value = -1 Then
                    ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
                End If
            End Set
        End Property

        ''' <summary>
        ''' Foregin key
        ''' </summary>
        ''' <remarks></remarks>
        <clsFieldDescriptor("FK_CustomerID", GetType(Integer), -1, False, enTableNames.FWParameterSetCollection, True)>
        <clsFieldDescriptorCloneElement(True, False)>
        Public Property FK_CustomerID As Integer
            Get
                Return intFKCustomerID
            End Get
            Set(value As Integer)
                intFKCustomerID = value
            End Set
        End Property

        ''' <summary>
        ''' Foregin key
        ''' </summary>
        ''' <remarks></remarks>
        <clsFieldDescriptor("FK_ControlBoxID", GetType(Integer), -1, False, enTableNames.FWParameterSetCollection, True)>
        <clsFieldDescriptorCloneElement(True, False)>
        Public Property FK_ControlBoxID As Integer
            Get
                Return intFK_ControlboxID
            End Get
            Set(value As Integer)
                intFK_ControlboxID = value
            End Set
        End Property

        ''' <summary>
        ''' Foregin key for firmware
        ''' </summary>
        ''' <remarks></remarks>
        <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.FWParameterSetCollection, True)>
        <clsFieldDescriptorCloneElement(True, False)>
        Public Property FK_FirmwareID As Integer
            Get
                Return intFK_FirmwareID
            End Get
            Set(value As Integer)
                intFK_FirmwareID = value
            End Set
        End Property

        ''' <summary>
        ''' Text for description
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        <clsFieldDescriptor("S_Description", GetType(String), "", False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorUserfriendly("Description", 2, GetType(String), "")>
        <clsFieldDescriptorCloneElement(True, False)>
        Public Property Description As String
            Get
                Return strDescription
            End Get
            Set(value As String)
                strDescription = value
            End Set
        End Property

        ''' <summary>
        ''' Name of parameter set
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        <clsFieldDescriptor("S_Name", GetType(String), "", False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorUserfriendly("Name", 1, GetType(String), "")>
        <clsFieldDescriptorCloneElement(True, True)>
        Public Property Name As String
            Get
                Return strName
            End Get
            Set(value As String)
                strName = value
            End Set
        End Property

        ''' <summary>
        ''' Tooltip of ParamterSetCollection
        ''' </summary>
        ''' <remarks></remarks>
        <clsFieldDescriptor("S_ToolTip", GetType(String), "", False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorUserfriendly("ToolTip", 3, GetType(String), "")>
        <clsFieldDescriptorCloneElement(True, False)>
        Public Property ToolTip As String
            Get
                Return strToolTip
            End Get
            Set(value As String)
                strToolTip = value
            End Set
        End Property

        ''' <summary>
        ''' BuildNr of ParamterSetCollection
        ''' </summary>
        ''' <remarks></remarks>
        <clsFieldDescriptor("BuildNr", GetType(Integer), -1, False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorCloneElement(True, False)>
        Public Property BuildNr As Integer
            Get
                Return intBuildNr
            End Get
            Set(value As Integer)
                intBuildNr = value
            End Set
        End Property

        ''' <summary>
        ''' Branding
        ''' </summary>
        ''' <remarks></remarks>
        <clsFieldDescriptor("Branding", GetType(Integer), -1, False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorCloneElement(True, False)>
        Public Property Branding As Integer
            Get
                Return intBranding
            End Get
            Set(value As Integer)
                intBranding = value
            End Set
        End Property

        ''' <summary>
        ''' Branding as enum
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property BrandingEn As enBranding
            Get
                ' The stored integer is converted implicitly; a value with no matching enBranding
                ' member is still returned as that number.
                Return Branding
            End Get
        End Property

        ''' <summary>
        ''' Custom Stationname
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property HasDisplayedControlboxName As Boolean
            Get
                ' Trim makes a name of only spaces count as absent.
                Return strDisplayedControlboxName.Trim <> ""
            End Get
        End Property

        ''' <summary>
        ''' Custom ControlboxName
        ''' </summary>
        ''' <remarks></remarks>
        <clsFieldDescriptor("CustomStationID", GetType(String), "", False, enTableNames.FWParameterSetCollection, False)>
        <clsFieldDescriptorCloneElement(True, False)>
        Public Property DisplayedControlboxName As String
            Get
                Return strDisplayedControlboxName
            End Get
            Set(value As String)
                ' Nothing is stored as an empty string, which keeps the Trim call in
                ' HasDisplayedControlboxName valid.
                If value Is Nothing Then
                    strDisplayedControlboxName = ""
                ElseIf value.Contains(Convert.ToChar(0)) Then
                    Dim arrParts As String() = value.Split(Convert.ToChar(0))
                    If Not arrParts Is Nothing AndAlso arrParts.Count >= 1 Then
                        strDisplayedControlboxName = arrParts(0)
                    Else
                        strDisplayedControlboxName = value.Replace(Convert.ToChar(0), "")
                    End If
                    ' Any remaining Unicode control or format characters (\p{C}) are removed after
                    ' the cut, e.g. tabs or line breaks.
                    strDisplayedControlboxName = Regex.Replace(strDisplayedControlboxName, "\p{C}+", String.Empty)
                Else
                    ' With no NUL present, only the \p{C} characters are stripped, so "A" & vbTab
                    ' & "B" becomes "AB".
                    strDisplayedControlboxName = Regex.Replace(value, "\p{C}+", String.Empty)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Holds one encoded value per context type; the getter recreates an empty dictionary if
        ''' Nothing was assigned, so callers never receive Nothing.
        ''' </summary>
        Dim dicParameterContext As New Dictionary(Of enParameterContextType, SEncodedPValue)
        Public Property ParameterContext As Dictionary(Of enParameterContextType, SEncodedPValue)
            Get
                If dicParameterContext Is Nothing Then
                    dicParameterContext = New Dictionary(Of enParameterContextType, SEncodedPValue)
                End If
                Return dicParameterContext
            End Get
            Set(value As Dictionary(Of enParameterContextType, SEncodedPValue))
                dicParameterContext = value
            End Set
        End Property

        ''' <summary>
        ''' Replaces the dictionary instead of clearing it, so a reference obtained earlier from
        ''' ParameterContext keeps its old entries.
        ''' </summary>
        Public Sub clearParameterContext()
            ParameterContext = New Dictionary(Of enParameterContextType, SEncodedPValue)
        End Sub

        Public Sub removeParameterContext(oParameterContext As enParameterContextType)
            If ParameterContext Is Nothing Then
                ParameterContext = New Dictionary(Of enParameterContextType, SEncodedPValue)
            End If
            ' Removing a context type that is not present does nothing.
            If ParameterContext.ContainsKey(oParameterContext) Then
                ParameterContext.Remove(oParameterContext)
            End If
        End Sub


        ''' <summary>
        ''' Remove followed by Add gives insert-or-replace semantics; Add alone would throw
        ''' ArgumentException for a key that already exists.
        ''' </summary>
        Public Sub updateParameteContextValue(oParameterContext As enParameterContextType, oValue As SEncodedPValue)
            If ParameterContext Is Nothing Then
                ParameterContext = New Dictionary(Of enParameterContextType, SEncodedPValue)
            End If
            If ParameterContext.ContainsKey(oParameterContext) Then
                ParameterContext.Remove(oParameterContext)
            End If
            ParameterContext.Add(oParameterContext, oValue)
        End Sub


        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            MyBase.New()
            ' A new GUID string, different for every collection.
            strUnique = Guid.NewGuid().ToString()
            ' Each instance gets its own metadata object, which is used whenever the firmware is
            ' missing or not of the FWInterlock type.
            oMetadata = New clsMetadata
        End Sub

        ''' <summary>
        ''' Use this overload whenever Firmware will be read, because the Firmware getter looks the
        ''' firmware up through SessionData.
        ''' </summary>
        Public Sub New(oSessionData As ISessionData)
            Me.New()
            SessionData = oSessionData
        End Sub
        Public Property SessionData As ISessionData

        ''' <summary>
        ''' Holding unique string for PSC
        ''' </summary>
        ''' <remarks></remarks>
        Dim strUnique As String
        ''' <summary>
        ''' Set once in the constructor; MemberwiseClone in Clone and the formatter round trip in
        ''' CloneDeep both copy the field, so copies report the same string as their source.
        ''' </summary>
        Public ReadOnly Property UniqueString As String
            Get
                Return strUnique
            End Get
        End Property

        ''' <summary>
        ''' Check, if filepath is set
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property HasFilepath As Boolean
            Get
                Return Filepath.HasFilePath
            End Get
        End Property

        ''' <summary>
        ''' Check, if container filepath is set
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property HasContainerFilepath As Boolean
            Get
                Return Filepath.HasContainerFilePath
            End Get
        End Property

        ''' <summary>
        ''' This is the physical file path in filesystem, if the PSC was loaded from file.
        ''' </summary>
        ''' <remarks></remarks>
        Dim oFilePath As New SFilePath("")
        ''' <summary>
        ''' Copied along with the other header values by setPSCMetaInfoAndSettings.
        ''' </summary>
        Public Property Filepath As SFilePath
            Get
                Return oFilePath
            End Get
            Set(value As SFilePath)
                oFilePath = value
            End Set
        End Property

        ''' <summary>
        ''' This is the filename of the firmware parametrization as file inside the container (e.g. zip)
        ''' </summary>
        ''' <remarks></remarks>
        Dim strInnerFileName As String = ""

        ''' <summary>
        ''' Used only when the firmware is itself the FWInterlock base; otherwise the property below
        ''' redirects.
        ''' </summary>
        Dim bIsDiagnosisFile As Boolean = False
        Public Property IsDiagnosisFile As Boolean
            Get
                ' For any other firmware the flag is read from and written to the active
                ' collection of the firmware's FWInterlock base, so the value lives on that
                ' collection rather than here; Firmware must not be Nothing.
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

        Dim oFirmware As clsFirmware

        Public Property Firmware As clsFirmware
            Get
                ' Three cases: nothing cached loads FK_FirmwareID; a cache whose ID differs from a
                ' positive key reloads, e.g. key 5 with cached ID 3 loads firmware 5; a key of 0
                ' or less with a cached firmware adopts that firmware's ID as the key, so reading
                ' this property can change FK_FirmwareID.
                If oFirmware Is Nothing Then
                    oFirmware = SessionData.getFirmware(FK_FirmwareID, True)
                ElseIf FK_FirmwareID > 0 AndAlso Not oFirmware.ID = FK_FirmwareID Then
                    oFirmware = SessionData.getFirmware(FK_FirmwareID, True)
                ElseIf FK_FirmwareID <= 0 AndAlso Not oFirmware Is Nothing Then
                    FK_FirmwareID = oFirmware.ID
                End If
                Return oFirmware
            End Get
            Set(value As clsFirmware)
                ' With no key yet, any firmware is accepted and the next getter read copies its ID
                ' into FK_FirmwareID; with a key set, a firmware whose ID differs raises an
                ' exception and a matching one is cached.
                If FK_FirmwareID <= 0 Then
                    oFirmware = value
                ElseIf Not value.ID = FK_FirmwareID Then
                    '<Exception>: 02.033.018
                    Throw New Exception("FK_FirmwareID is different to firmware object id in PSC " & ID & " for firmware id / FK_FirmwareID: " & value.ID & " / " & FK_FirmwareID)
                Else
                    oFirmware = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' ParameterSetList returns this live list, so items added to it directly do not get the
        ''' back-reference that addParameterSet sets.
        ''' </summary>
        Private lstParameterSet As New List(Of clsParameterSet)
        Public ReadOnly Property ParameterSetList As List(Of clsParameterSet)
            Get
                Return lstParameterSet
            End Get
        End Property

        ''' <summary>
        ''' The passed list object is not kept; its items are added one by one to a new list, and
        ''' each item is pointed at this collection.
        ''' </summary>
        Public Sub setParametersetList(ByVal lstParametersets As List(Of clsParameterSet))
            clearParameterSetList()
            For Each oPS In lstParametersets
                addParameterSet(oPS)
            Next
        End Sub

        ''' <summary>
        ''' Assigns a new list rather than clearing the current one; Clone depends on this so that
        ''' the clone stops sharing the source's list after MemberwiseClone.
        ''' </summary>
        Public Sub clearParameterSetList()
            lstParameterSet = New List(Of clsParameterSet)
        End Sub

        Public Sub addParameterSet(ByVal oPS As clsParameterSet)
            ' The back-reference is set before the set is added, so each set reached through this
            ' list refers to this collection.
            oPS.ParameterSetCollection = Me
            lstParameterSet.Add(oPS)
        End Sub

        Public Sub removeParameterSet(ByVal oPS As clsParameterSet)
            ' Removing a set that is not present does nothing; the removed set keeps its
            ' ParameterSetCollection reference.
            If ParameterSetList.Contains(oPS) Then
                lstParameterSet.Remove(oPS)
            End If
        End Sub

        Public ReadOnly Property ParameterSetCount As Integer
            Get
                ' Returns 0 rather than failing if the list is Nothing.
                If ParameterSetList Is Nothing Then
                    Return 0
                Else
                    Return ParameterSetList.Count
                End If
            End Get
        End Property

        ''' <summary>
        ''' This indicates, if the firmware does not support metadata, while collection was loaded or generated with metadata-information.
        ''' If collection has a belonging firmware object, then this value is calculated overlapping with the firmware property value.
        ''' So while the collection was loaded and the firmware is not metadata-capable the firmware give the final indication, that 
        ''' the user can edit the collection without metadata-treatment.
        ''' 
        ''' </summary>
        ''' <remarks></remarks>
        Dim bMetadataSupported As Boolean = True
        ''' <summary>
        ''' For FWInterlock firmware the flag is stored on the firmware; otherwise the local field,
        ''' which starts as True, is used, including when no firmware can be resolved.
        ''' </summary>
        Public Property MetadataSupported As Boolean
            Get
                If Not Firmware Is Nothing Then
                    If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Return Firmware.MetadataSupportedFWInterlock
                    Else
                        Return bMetadataSupported
                    End If
                Else
                    Return bMetadataSupported
                End If
            End Get
            Set(value As Boolean)
                If Not Firmware Is Nothing Then
                    If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Firmware.MetadataSupportedFWInterlock = value
                    Else
                        bMetadataSupported = value
                    End If
                Else
                    bMetadataSupported = value
                End If
            End Set
        End Property

        Dim oMetadata As clsMetadata
        ''' <summary>
        ''' Same routing as MetadataSupported: FWInterlock firmware holds the metadata, so the
        ''' object created in the constructor is bypassed for that type.
        ''' </summary>
        Public Property Metadata As clsMetadata
            Get
                If Not Firmware Is Nothing Then
                    If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Return Firmware.MetadataFWInterlock
                    Else
                        Return oMetadata
                    End If
                Else
                    Return oMetadata
                End If
            End Get
            Set(value As clsMetadata)
                If Not Firmware Is Nothing Then
                    If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Firmware.MetadataFWInterlock = value
                    Else
                        oMetadata = value
                    End If
                Else
                    oMetadata = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' For FWInterlock firmware the work is done on the active collection of the firmware's
        ''' FWInterlock endpoint instead of this one; Firmware must not be Nothing.
        ''' </summary>
        Public Sub deleteAllMetadata(Optional ByVal bPermanent As Boolean = False)
            Dim oPSC As clsParameterSetCollection = Me
            If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                oPSC = Firmware.FWInterlockEndpoint.ActiveParameterSetCollection
            End If

            oPSC.Metadata.clearAllMetadata()
            ' With bPermanent True, metadata support is also switched off (Not True gives False)
            ' for the collection and, in the loop below, for each set; without it only the
            ' contents are cleared.
            If bPermanent = True Then
                '<Exception>: 02.014.005
                oPSC.MetadataSupported = Not bPermanent
            End If

            For Each oPS In oPSC.ParameterSetList
                oPS.Metadata.clearAllMetadata()
                If bPermanent = True Then
                    '<Exception>: 02.014.005
                    oPS.MetadataSupported = Not bPermanent
                End If
            Next
        End Sub

        ''' <summary>
        ''' Chooses the target collection the same way as deleteAllMetadata, then applies the level
        ''' to its collection-level elements and to each set's elements.
        ''' </summary>
        Public Sub setMetadataSizeReductionLevel(ByVal oSizeReductionLevel As enMetadataSizeReduction)
            Dim oPSC As clsParameterSetCollection = Me
            If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                oPSC = Firmware.FWInterlockEndpoint.ActiveParameterSetCollection
            End If

            For Each mdElement In oPSC.Metadata.MetadataList
                mdElement.SizeReductionLevel = oSizeReductionLevel
            Next
            For Each oPS In oPSC.ParameterSetList
                ' Sets whose metadata list is Nothing are skipped.
                If Not oPS.Metadata.MetadataList Is Nothing Then
                    For Each oElement In oPS.Metadata.MetadataList
                        oElement.SizeReductionLevel = oSizeReductionLevel
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' False whenever no firmware is resolved or its structure type is not FWInterlock.
        ''' </summary>
        Public ReadOnly Property HasFWInterlockExtendedParameterBlock As Boolean
            Get
                If Not Firmware Is Nothing Then
                    If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Return Firmware.HasFWInterlockExtendedParameterBlock
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' For other firmware types the getter returns a new empty list on each call, so items
        ''' added to it are not kept, and the setter does nothing.
        ''' </summary>
        Public Property FWInterlockExtendedParameterBlockList As List(Of clsExtendedParameterBlock)
            Get
                If Not Firmware Is Nothing Then
                    If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Return Firmware.FWInterlockExtendedParameterBlockList
                    Else
                        Return New List(Of clsExtendedParameterBlock)
                    End If
                Else
                    Return New List(Of clsExtendedParameterBlock)
                End If
            End Get
            Set(value As List(Of clsExtendedParameterBlock))
                If Not Firmware Is Nothing Then
                    If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                        Firmware.FWInterlockExtendedParameterBlockList = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Like the add and remove methods below, this does nothing unless the firmware is of the
        ''' FWInterlock type.
        ''' </summary>
        Public Sub clearFWInterlockExtendedParameterBlockList()
            If Not Firmware Is Nothing Then
                If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                    Firmware.clearFWInterlockExtendedParameterBlockList()
                End If
            End If
        End Sub

        Public Sub addFWInterlockExtendedParameterBlock(oExtendedParameterBlock As clsExtendedParameterBlock)
            If Not Firmware Is Nothing Then
                If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                    Firmware.addFWInterlockExtendedParameterBlock(oExtendedParameterBlock)
                End If
            End If
        End Sub

        Public Sub removeFWInterlockExtendedParameterBlock(oExtendedParameterBlock As clsExtendedParameterBlock)
            If Not Firmware Is Nothing Then
                If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                    Firmware.removeFWInterlockExtendedParameterBlock(oExtendedParameterBlock)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the inner XML as each set's helper XML followed by the metadata elements, then
        ''' has clsXmlHelper wrap it together with this object's own fields.
        ''' </summary>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            Dim oStr As New System.Text.StringBuilder
            For Each oPS In lstParameterSet
                oStr.Append(oPS.getPCParameterHelperXml)
            Next
            If Not Firmware Is Nothing Then
                If Firmware.ParameterStructureTypeEn = enParameterStructureType.FWInterlock Then
                    ' For FWInterlock firmware the metadata elements are written only when the
                    ' firmware is the interlock base; other structure types and a missing firmware
                    ' write them whenever metadata is available.
                    If Firmware.IsFWInterlockBase AndAlso Metadata.AreMetadataAvailable Then
                        For Each oMDElement In Metadata.MetadataList
                            oStr.Append(oMDElement.toXML)
                        Next
                    End If
                Else
                    If Metadata.AreMetadataAvailable Then
                        For Each oMDElement In Metadata.MetadataList
                            oStr.Append(oMDElement.toXML)
                        Next
                    End If
                End If
            Else
                If Metadata.AreMetadataAvailable Then
                    For Each oMDElement In Metadata.MetadataList
                        oStr.Append(oMDElement.toXML)
                    Next
                End If
            End If
            Return clsXmlHelper.getXmlStringFromObject(Of clsParameterSetCollection)(Me, Nothing, Nothing, oStr.ToString, True, True)
        End Function

        ''' <summary>
        ''' Uses the same envelope as toXML but includes only the given set, and writes metadata
        ''' whenever it is available, without the interlock-base check.
        ''' </summary>
        Public Function getXMLforPS(oPS As clsParameterSet) As String
            Dim oStr As New System.Text.StringBuilder

            oStr.Append(oPS.getPCParameterHelperXml)

            If Metadata.AreMetadataAvailable Then
                For Each oMDElement In Metadata.MetadataList
                    oStr.Append(oMDElement.toXML)
                Next
            End If
            Return clsXmlHelper.getXmlStringFromObject(Of clsParameterSetCollection)(Me, Nothing, Nothing, oStr.ToString, True, True)
        End Function

        ''' <summary>
        ''' Sets the state on the collection, then on each set, and on every generic parameter and
        ''' detail beneath it; the collection itself still refuses ChangedValue while it is a
        ''' NewEntry.
        ''' </summary>
        Public Sub resetChangeLog(Optional ByVal oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged)
            ChangeLog = oChangeLog
            For Each oPS In ParameterSetList
                resetChangeLog(oPS, oChangeLog)
            Next
        End Sub

        Private Sub resetChangeLog(ByVal oPS As clsParameterSet, Optional ByVal oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged)
            oPS.ChangeLog = oChangeLog
            ' Parameters are reached through both the FW and the PC hashtables, and the detail
            ' entries through each parameter's 3D detail list.
            For Each oFirmwareParameterGeneric In oPS.getHashtableOfFW_FWParameterGeneric.Values
                oFirmwareParameterGeneric.ChangeLog = oChangeLog
                Dim o As clsParameterSetDetail
                For Each o In oFirmwareParameterGeneric.ParameterSetDetailList3D
                    o.ChangeLog = oChangeLog
                Next
            Next
            For Each oFirmwareParameterGeneric In oPS.getHashtableOfPC_FWParameterGeneric.Values
                oFirmwareParameterGeneric.ChangeLog = oChangeLog
                Dim o As clsParameterSetDetail
                For Each o In oFirmwareParameterGeneric.ParameterSetDetailList3D
                    o.ChangeLog = oChangeLog
                Next
            Next
        End Sub

        ''' <summary>
        ''' Set primary key method
        ''' </summary>
        ''' <param name="intNewID"></param>
        ''' <remarks>
        ''' This method is called from SQLDBXMLStore
        ''' </remarks>
        Public Sub setPrimaryKey(ByVal intNewID As Integer) Implements IChangeLogInterface.setPrimaryKey
            ' ID is assigned first; even if the new ID were -1 and the ID setter chose NewEntry,
            ' the next line ends in NotChanged.
            ID = intNewID
            ChangeLog = IChangeLogInterface.enChangeLog.NotChanged
        End Sub

        Dim oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged

        ''' <summary>
        ''' Flag which indicates, if data are changed and need to be saved.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property ChangeLog As IChangeLogInterface.enChangeLog
            Get
                Return oChangeLog
            End Get
            Set(ByVal value As IChangeLogInterface.enChangeLog)
                ' Only a ChangedValue assignment while the state is NewEntry is ignored, so the
                ' entry stays NewEntry; NotChanged followed by ChangedValue, or NewEntry followed
                ' by NotChanged, is stored.
                If value <> IChangeLogInterface.enChangeLog.ChangedValue Or Not ChangeLog = IChangeLogInterface.enChangeLog.NewEntry Then
                    oChangeLog = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Deep clone of the collection
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Sets are cloned first; MemberwiseClone then copies every field, including the
            ' firmware cache, SessionData, the unique string and the list references, and the
            ' steps below replace what must not stay shared.
            Dim lstPS As New List(Of clsParameterSet)
            For Each oPS In ParameterSetList
                lstPS.Add(CType(oPS.Clone, clsParameterSet))
            Next
            Dim oPSC As clsParameterSetCollection = MemberwiseClone()
            ' A new dictionary holding the same entries, so adding or removing context types on
            ' the clone leaves the source's dictionary unchanged.
            oPSC.ParameterContext = New Dictionary(Of enParameterContextType, SEncodedPValue)(ParameterContext)

            ' Only when metadata is available does the clone get its own metadata with cloned
            ' elements; otherwise it shares the source's metadata object. For FWInterlock
            ' firmware, Metadata resolves to the firmware shared with the source, so the cloned
            ' elements go into that firmware's metadata.
            If Metadata.AreMetadataAvailable Then
                oPSC.oMetadata = New clsMetadata
                Dim lstMetadataElements As New List(Of clsMetadataElement)
                For Each oMDElement In Metadata.MetadataList
                    lstMetadataElements.Add(oMDElement.Clone)
                Next
                oPSC.Metadata.MetadataList = lstMetadataElements
            End If
            If HasFWInterlockExtendedParameterBlock Then
                ' A snapshot is taken first because the clone shares the source's firmware, so
                ' clearing on the clone empties the same list this loop reads from.
                Dim lstExtParamBlocks As New List(Of clsExtendedParameterBlock)(FWInterlockExtendedParameterBlockList)
                oPSC.clearFWInterlockExtendedParameterBlockList()
                For Each oExtParamBlock In lstExtParamBlocks
                    oPSC.addFWInterlockExtendedParameterBlock(CType(oExtParamBlock.Clone, clsExtendedParameterBlock))
                Next
            End If
            ' Gives the clone a new list holding the cloned sets, each pointed back at the clone
            ' rather than at the source.
            oPSC.setParametersetList(lstPS)
            Return oPSC
        End Function

        ''' <summary>
        ''' Creates a clone with a binaryformatter mechanism
        ''' </summary>
        ''' <returns>Object</returns>
        ''' <remarks>This method is stable, if a serializable class needs to be copied by value</remarks>
        Public Function CloneDeep() As Object

            ' Serializes the whole object graph reachable from this instance, so each referenced
            ' object must be serializable or Serialize throws; 50000 is only the stream's initial
            ' capacity, which grows as needed.
            Dim ms As New System.IO.MemoryStream(50000)
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            bf.Serialize(ms, Me)
            ' Rewinding is required because Serialize leaves the position at the end, where
            ' Deserialize would find no data.
            ms.Seek(0, System.IO.SeekOrigin.Begin)
            Dim oCloned As Object = bf.Deserialize(ms)
            ms.Close()
            Return oCloned
        End Function

        ''' <summary>
        ''' Methods assign some PSC meta information beside of the ParameterSets. => Is used to exchange parameterstructure
        ''' while calling of archive-files and synchronization tasks
        ''' </summary>
        ''' <param name="oPSC"></param>
        ''' <remarks></remarks>
        Public Sub setPSCMetaInfoAndSettings(ByVal oPSC As clsParameterSetCollection)
            ' Copies header values only; ID, the firmware and control box keys, the parameter sets
            ' and the parameter context are left as they are.
            Me.Branding = oPSC.Branding
            Me.BuildNr = oPSC.BuildNr
            Me.FK_CustomerID = oPSC.FK_CustomerID
            Me.Name = oPSC.Name
            Me.ToolTip = oPSC.ToolTip
            Me.Description = oPSC.Description
            ' The value passes through this object's setter, so the NUL and control-character
            ' cleanup is applied again.
            Me.DisplayedControlboxName = oPSC.DisplayedControlboxName
            Me.Filepath = oPSC.Filepath
            If Not Me.Firmware Is Nothing Then
                ' For FWInterlock firmware the metadata is left alone because it is held by the
                ' firmware; for other types this collection takes the other collection's metadata
                ' object itself, and with no firmware resolved metadata is not copied.
                Select Case Me.Firmware.ParameterStructureTypeEn
                    Case enParameterStructureType.FWInterlock
                    Case enParameterStructureType.MultiPS
                        Me.Metadata = oPSC.Metadata
                    Case Else
                        Me.Metadata = oPSC.Metadata
                End Select
            End If
        End Sub

        Public Overrides Function toString() As String
            ' Formats the database key, e.g. "ParameterSetCollection: 12 " with a trailing space.
            Return String.Format("ParameterSetCollection: {0} ", intID)
        End Function

    End Class

End Namespace
