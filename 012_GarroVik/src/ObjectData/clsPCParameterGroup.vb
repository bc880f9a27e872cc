' Holds one node of a tree of parameter groups, each owning parameters and child groups, and
' answers visibility questions for it against a firmware, a customer and a security role.
' isAnyParameterVisible and hasChildObjectsRecursively walk the tree depth-first and stop at the
' first match, while hasChildObjectsAnyFW ignores firmware entirely. The FWVisible setter parses
' its string into a per-firmware lookup that isParameterGroupVisible reads later, so that property
' must be set before visibility is asked. toXML needs SessionData set and writes each helper's
' help text into the shared zip handler only once per helper ID.
#Region "Imports"

Imports System.Collections.Generic

Imports System.Text
Imports Garrovik.SQLDBXMLStore

#End Region ' Imports

Namespace ObjectData
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.PCParameterGroup)> _
Public Class clsPCParameterGroup
    Implements ISerializationInterface, ICloneable

#Region "Fields"

    ''' <summary>
    ''' The attribute links the ParentID column to the ID of the same table, which is what makes
    ''' groups a tree; the three fields below carry the view, parameter definition and control box
    ''' links the same way.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "ParentID", enTableNames.PCParameterGroup, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oParentParamGroup As Object

    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_P_ViewID", enTableNames.View, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oFK_P_View As Object

    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_Param_defID", enTableNames.PCParameterDefinition, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oFK_Param_defID As Object

    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.XML, "FK_ControlBoxID", enTableNames.ControlBox, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, True, "ID")> _
    Private Shared oFKControlbox As Object

    Private intID As Integer

    Private intOrder As Integer

    Private intParentID As Integer

    ''' <summary>
    ''' Nullable so that an unset definition can be told apart; FKParam_defID reports it as -1.
    ''' </summary>
    Private intParamdefID As Integer?

    Private intTreeIconIndex As Integer?

    Private intParameterTableID As Integer

    Private intFK_P_ViewID As Integer

    Private strFWVisible As String

    ''' <summary>
    ''' Maps a firmware ID to whether the group is shown, with key 0 as the fallback for firmware
    ''' not listed; it is filled only by the FWVisible setter.
    ''' </summary>
    Private dictFWVisible As New Dictionary(Of Integer, Boolean)

    Private strGroupname As String

    Private lstPCParameterCommon As New List(Of clsPCParamCommon)

    ''' <summary>
    ''' Child groups in display order as added; the visibility and child checks recurse through this
    ''' list.
    ''' </summary>
    Private oPCParametergroup As clsPCParameterGroup
    Private lstPCParametergroup As New List(Of clsPCParameterGroup)

    Private bLocalGroup As Boolean = False

    Private bShowSubGroups As Boolean = False

    Private bShowInBaseGroup As Boolean = False

    ''' <summary>
    ''' Source of the group texts; when Nothing, the text properties fall back to the group name or
    ''' to an empty string.
    ''' </summary>
    Private oHelper As clsHelper

    Private lstHelperList As New List(Of clsHelper)


    ''' <summary>
    ''' Gives access to the current customer and the zip file handler; isParameterGroupVisible and
    ''' toXML read it, so it must be assigned before either runs.
    ''' </summary>
    Private _SessionData As ISessionData = Nothing

#End Region ' Fields

#Region "Properties"

    Public Property SessionData() As ISessionData
        Get
            Return _SessionData
        End Get
        Set(ByVal value As ISessionData)
            _SessionData = value
        End Set
    End Property

    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.PCParameterGroup, True)> _
    Public Property ID() As Integer
        Get
            Return intID
        End Get
        Set(ByVal value As Integer)
            intID = value
        End Set
    End Property


    <clsFieldDescriptor("ParentID", GetType(Integer), -1, False, enTableNames.PCParameterGroup, True)> _
    Public Property ParentID() As Integer?
        Get
            Return intParentID
        End Get
        Set(ByVal value As Integer?)
            intParentID = value
        End Set
    End Property

    ''' <summary>
    ''' Reads back -1 when no definition was ever set, matching the descriptor's default.
    ''' </summary>
    <clsFieldDescriptor("FK_Param_defID", GetType(Integer), -1, False, enTableNames.PCParameterGroup, True)> _
    Public Property FKParam_defID() As Integer
        Get
            Return intParamdefID.GetValueOrDefault(-1)
        End Get
        Set(ByVal value As Integer)
            intParamdefID = value
        End Set
    End Property

    <clsFieldDescriptor("P_Order", GetType(Integer), -1, False, enTableNames.PCParameterGroup, False)> _
    Public Property Order() As Integer
        Get
            Return intOrder
        End Get
        Set(ByVal value As Integer)
            intOrder = value
        End Set
    End Property

    <clsFieldDescriptor("TreeIcon", GetType(Integer), Nothing, False, enTableNames.PCParameterGroup, False)> _
    Public Property TreeIconIndex() As Integer
        Get
            Return intTreeIconIndex
        End Get
        Set(ByVal value As Integer)
            intTreeIconIndex = value
        End Set
    End Property

    <clsFieldDescriptor("FK_P_ViewID", GetType(Integer), 1, False, enTableNames.PCParameterGroup, True)> _
    Public Property FK_P_ViewID() As Integer
        Get
            Return intFK_P_ViewID
        End Get
        Set(ByVal value As Integer)
            intFK_P_ViewID = value
        End Set
    End Property

    ''' <summary>
    ''' Comma-separated firmware IDs, each optionally prefixed with "!" to hide the group on that
    ''' firmware.
    ''' </summary>
    <clsFieldDescriptor("FW_Visible", GetType(String), "", False, enTableNames.PCParameterGroup, False)> _
    Public Property FWVisible() As String
        Get
            Return strFWVisible
        End Get
        Set(ByVal value As String)
            strFWVisible = value

            ' An empty value leaves the previous lookup untouched, so visibility keeps whatever an
            ' earlier value gave.
            If strFWVisible <> "" Then
                Dim txt() As String = strFWVisible.Split(","c)
                ' The lookup is rebuilt from scratch, so entries from an earlier value do not
                ' survive.
                dictFWVisible = New Dictionary(Of Integer, Boolean)
                For Each stmp As String In txt
                    Dim bStatus As Boolean = True
                    ' For example "3,!5" gives 3 → True and 5 → False, and then key 0 → True is
                    ' added after the loop.
                    If stmp.StartsWith("!") Then
                        bStatus = False
                        stmp = stmp.Substring(1, stmp.Length - 1)
                    End If
                    Try
                        ' An empty entry, from ",," or from a bare "!", sets the fallback key 0,
                        ' so "!" alone hides the group on every firmware that is not listed.
                        If stmp = "" Then
                            If Not dictFWVisible.ContainsKey(0) Then
                                dictFWVisible.Add(0, bStatus)
                            End If
                        Else
                            Dim ntmp As Integer = CInt(stmp)
                            ' With duplicates the first entry wins, so in "4,!4" firmware 4 stays
                            ' visible.
                            If Not dictFWVisible.ContainsKey(ntmp) Then
                                dictFWVisible.Add(ntmp, bStatus)
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Next
                ' Ensures a fallback exists: firmware not listed is visible unless the string gave
                ' an explicit empty entry.
                If Not dictFWVisible.ContainsKey(0) Then
                    dictFWVisible.Add(0, True)
                End If
            End If


        End Set
    End Property

    <clsFieldDescriptor("ParameterTableID", GetType(Integer), -1, False, enTableNames.PCParameterGroup, True)> _
    Public Property ParameterTableID() As Integer
        Get
            Return intParameterTableID
        End Get
        Set(ByVal value As Integer)
            intParameterTableID = value
        End Set
    End Property

    <clsFieldDescriptor("P_LocalGroup", GetType(Boolean), False, False, enTableNames.PCParameterGroup, False)> _
    Public Property IsLocalGroup As Boolean
        Get
            Return bLocalGroup
        End Get
        Set(value As Boolean)
            bLocalGroup = value
        End Set
    End Property

    <clsFieldDescriptor("P_ShowSubGroups", GetType(Boolean), False, False, enTableNames.PCParameterGroup, False)> _
    Public Property ShowSubGroups As Boolean
        Get
            Return bShowSubGroups
        End Get
        Set(value As Boolean)
            bShowSubGroups = value
        End Set
    End Property

    <clsFieldDescriptor("P_ShowInBaseGroup", GetType(Boolean), False, False, enTableNames.PCParameterGroup, False)> _
    Public Property ShowInBaseGroup As Boolean
        Get
            Return bShowInBaseGroup
        End Get
        Set(ByVal value As Boolean)
            bShowInBaseGroup = value
        End Set
    End Property

    Public Property PCParameterList() As List(Of clsPCParamCommon)
        Get
            Return lstPCParameterCommon
        End Get
        Set(ByVal value As List(Of clsPCParamCommon))
            lstPCParameterCommon = value
        End Set
    End Property


    ''' <summary>
    ''' Returns only the direct parameters that the given firmware maps, keeping their order;
    ''' sub-groups are not included.
    ''' </summary>
    Public Function getPCParameterList(oFW As clsFirmware) As List(Of clsPCParamCommon)
        Dim lstParameters As New List(Of clsPCParamCommon)
        For Each opcc As clsPCParamCommon In lstPCParameterCommon
            If oFW.IsPCParamCommInParameterFirmwareMappingHTOfPCCommID(opcc.ID, True, False) Then
                Dim oParamFWMapping As clsParameterFirmwareMapping = oFW.getParameterFirmwareMappingHTOfPCCommID(opcc.ID, True, False)
                lstParameters.Add(opcc)
            End If
        Next
        Return lstParameters
    End Function

    ''' <summary>
    ''' True once any parameter mapped by the firmware, in this group or any descendant, may be
    ''' shown to the customer; parameters the firmware does not map are ignored.
    ''' </summary>
    Public Function isAnyParameterVisible(oFW As clsFirmware, oCustomer As clsCustomer) As Boolean
        Dim bHasVisibleSubElements As Boolean = False

        For Each opcc As clsPCParamCommon In lstPCParameterCommon

            If oFW.IsPCParamCommInParameterFirmwareMappingHTOfPCCommID(opcc.ID, True, False) Then

                ' A parameter counts as visible right away for a non-local group, for a missing
                ' customer, or when the customer's local display mode is neither Disable nor
                ' Permission.
                If Not IsLocalGroup OrElse oCustomer Is Nothing OrElse (oCustomer.ShowLCLEnum <> enLCLDisplay.Disable AndAlso oCustomer.ShowLCLEnum <> enLCLDisplay.Permission) Then
                    bHasVisibleSubElements = True
                    Exit For
                End If

                ' With Disable the loop stops at the first mapped parameter with False, but the
                ' sub-groups are still checked below.
                If IsLocalGroup AndAlso Not oCustomer Is Nothing AndAlso oCustomer.ShowLCLEnum = enLCLDisplay.Disable Then
                    bHasVisibleSubElements = False
                    Exit For
                End If

                ' With Permission a parameter counts only if the firmware has a generic parameter
                ' for it that is visible; otherwise the loop moves on to the next one.
                If IsLocalGroup AndAlso Not oCustomer Is Nothing AndAlso oCustomer.ShowLCLEnum = enLCLDisplay.Permission Then
                    bHasVisibleSubElements = False
                    If oFW.IsPCParamGenericInHTFromPCCommonID(opcc.ID, True, False) AndAlso oFW.getPCParameterGenericFromPCCommonHT(opcc.ID, True, False).IsVisible Then
                        bHasVisibleSubElements = True
                        Exit For
                    End If
                End If

            End If
        Next


        ' Sub-groups are consulted only when no direct parameter qualified, and each one applies
        ' the same rules to its own IsLocalGroup flag.
        If Not bHasVisibleSubElements Then
            For Each ocg As clsPCParameterGroup In lstPCParametergroup
                bHasVisibleSubElements = ocg.isAnyParameterVisible(oFW, oCustomer)
                If bHasVisibleSubElements Then Exit For
            Next
        End If

        Return bHasVisibleSubElements

    End Function


    Public Property PCParametergroupList() As List(Of clsPCParameterGroup)
        Get
            Return lstPCParametergroup
        End Get
        Set(ByVal value As List(Of clsPCParameterGroup))
            lstPCParametergroup = value
        End Set
    End Property

    Public Sub addPCParameterCommon(ByVal oPCParamCommon As clsPCParamCommon)
        lstPCParameterCommon.Add(oPCParamCommon)
    End Sub

    Public Sub addPCParameterCommonList(ByVal oPCParamCommonList As List(Of clsPCParamCommon))
        lstPCParameterCommon.AddRange(oPCParamCommonList)
    End Sub

    Public Sub removePCParameterCommon(ByVal oPCParamCommon As clsPCParamCommon)
        lstPCParameterCommon.Remove(oPCParamCommon)
    End Sub

    Public Sub addParametergroup(ByVal oPCParamGroup As clsPCParameterGroup)
        lstPCParametergroup.Add(oPCParamGroup)
    End Sub

    Public Sub addParametergroupList(ByVal oPCParamGroupList As List(Of clsPCParameterGroup))
        lstPCParametergroup.AddRange(oPCParamGroupList)
    End Sub

    Public Sub removeParametergroup(ByVal oPCParamGroup As clsPCParameterGroup)
        lstPCParametergroup.Remove(oPCParamGroup)
    End Sub

    ''' <summary>
    ''' Looks only at direct children; the children may themselves be empty.
    ''' </summary>
    Public Function hasSubGroups() As Boolean
        Return lstPCParametergroup.Count > 0
    End Function

    ''' <summary>
    ''' Firmware-independent test for whether any parameter exists in the subtree; called with no
    ''' argument it checks this group, and the optional group lets the recursion read another node's
    ''' private lists.
    ''' </summary>
    Public Function hasChildObjectsAnyFW(Optional ByVal oPCGrpTMP As clsPCParameterGroup = Nothing) As Boolean
        Dim bHasChildObjects As Boolean = False
        Dim lstPCCs As List(Of clsPCParamCommon)
        Dim lstPCGrps As List(Of clsPCParameterGroup)

        If oPCGrpTMP Is Nothing Then
            lstPCCs = lstPCParameterCommon
            lstPCGrps = lstPCParametergroup
        Else
            lstPCCs = oPCGrpTMP.lstPCParameterCommon
            lstPCGrps = oPCGrpTMP.lstPCParametergroup
        End If

        ' Direct parameters settle the answer without descending, while a chain of groups that
        ' holds no parameters at all returns False.
        If lstPCCs.Count > 0 Then
            bHasChildObjects = True
        ElseIf lstPCGrps.Count > 0 Then
            For Each ocg As clsPCParameterGroup In lstPCGrps
                bHasChildObjects = bHasChildObjects Or hasChildObjectsAnyFW(ocg)
                If bHasChildObjects = True Then Exit For
            Next
        End If

        Return bHasChildObjects
    End Function

    ''' <summary>
    ''' Decides whether the group is shown, checked in this order: the role bypass, the customer's
    ''' local display mode, then the per-firmware lookup filled by FWVisible.
    ''' </summary>
    Public Function isParameterGroupVisible(oFW As clsFirmware, oSecurityRole As clsSecurityrole) As Boolean

        Try
            Dim bVisible As Boolean = True


            ' A role that is LD with level 2 or higher sees every group, before any customer or
            ' firmware rule applies.
            If oSecurityRole.IsLD AndAlso oSecurityRole.LDLevel >= 2 Then
                Return True
            End If


            ' SessionData is read only for local groups, since AndAlso short-circuits for the
            ' rest.
            If IsLocalGroup AndAlso Not SessionData.Customer Is Nothing AndAlso SessionData.Customer.ShowLCLEnum = enLCLDisplay.Disable Then
                Return False
            End If

            ' A firmware listed in FWVisible uses its own entry; otherwise key 0 applies, and with
            ' no entries at all the group is visible, as when FWVisible was never set.
            If Not oFW Is Nothing AndAlso dictFWVisible.ContainsKey(oFW.ID) Then
                bVisible = dictFWVisible(oFW.ID)
            ElseIf dictFWVisible.ContainsKey(0) Then
                bVisible = dictFWVisible(0)
            Else
                bVisible = True
            End If


            Return bVisible

        Catch ex As Exception
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Like hasChildObjectsAnyFW but counts only parameters the firmware maps; with
    ''' bCheckVisibleElements a parameter also needs a visible generic parameter on that firmware.
    ''' </summary>
    Public Function hasChildObjectsRecursively(oFW As clsFirmware, Optional ByVal oPCGrpTMP As clsPCParameterGroup = Nothing, Optional bCheckVisibleElements As Boolean = False, Optional bCheckVisibleLCLLinkedElements As Boolean = False) As Boolean

        Dim bHasChildObjects As Boolean = False
        Dim lstPCCs As List(Of clsPCParamCommon)
        Dim lstPCGrps As List(Of clsPCParameterGroup)

        If oPCGrpTMP Is Nothing Then
            lstPCCs = lstPCParameterCommon
            lstPCGrps = lstPCParametergroup
        Else
            lstPCCs = oPCGrpTMP.lstPCParameterCommon
            lstPCGrps = oPCGrpTMP.lstPCParametergroup
        End If

        If lstPCCs.Count > 0 Then
            For Each opcc As clsPCParamCommon In lstPCCs
                If oFW.IsPCParamCommInParameterFirmwareMappingHTOfPCCommID(opcc.ID, False, False) Then
                    Dim oParamFWMapping As clsParameterFirmwareMapping = oFW.getParameterFirmwareMappingHTOfPCCommID(opcc.ID, False, False)
                    If bCheckVisibleElements Then
                        Dim oGenParameter As clsPCParameterGeneric = oFW.getPCParameterGenericFromPCCommonHT(opcc, False, False)

                        ' With the local-link flag, a writable local parameter that references
                        ' another generic parameter is judged by that referenced parameter's
                        ' visibility instead of its own.
                        If bCheckVisibleLCLLinkedElements AndAlso opcc.IsLocalParameter AndAlso Not oGenParameter Is Nothing AndAlso oGenParameter.HasPCGenericReferenceForLocalParameter AndAlso Not oGenParameter.IsLocalParameterReadonly Then
                            Dim oGenLCLParameter As clsPCParameterGeneric = oGenParameter.getPCGenericReferenceForLocalParameter
                            If Not oGenLCLParameter Is Nothing Then
                                bHasChildObjects = bHasChildObjects Or oGenLCLParameter.IsVisible
                            End If
                        ElseIf Not oGenParameter Is Nothing Then
                            bHasChildObjects = bHasChildObjects Or oGenParameter.IsVisible
                        End If
                    Else
                        bHasChildObjects = True
                    End If
                End If

                If bHasChildObjects Then Exit For
            Next
        End If

        ' As in isAnyParameterVisible, sub-groups are searched only when no direct parameter
        ' qualified, and the search stops at the first hit.
        If Not bHasChildObjects And lstPCGrps.Count > 0 Then
            For Each ocg As clsPCParameterGroup In lstPCGrps
                bHasChildObjects = bHasChildObjects Or hasChildObjectsRecursively(oFW, ocg, bCheckVisibleElements, bCheckVisibleLCLLinkedElements)
                If bHasChildObjects = True Then Exit For
            Next
        End If

        Return bHasChildObjects
    End Function


    Public Property Groupname As String
        Get
            Return strGroupname
        End Get
        Set(value As String)
            strGroupname = value
        End Set
    End Property

    ''' <summary>
    ''' The helper's short text, falling back to the group name; the long text below follows the
    ''' same rule, while tooltip and text area fall back to an empty string.
    ''' </summary>
    Public ReadOnly Property Group_ShortText As String
        Get
            If Not oHelper Is Nothing Then
                Return oHelper.Shorttext
            Else
                Return strGroupname
            End If

        End Get
    End Property

    Public ReadOnly Property Group_LongText As String
        Get
            If Not oHelper Is Nothing Then
                Return oHelper.Longtext
            Else
                Return strGroupname
            End If
        End Get
    End Property

    Public ReadOnly Property Group_Tooltip As String
        Get
            If Not oHelper Is Nothing Then
                Return oHelper.Toottip
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property Group_Textarea As String
        Get
            If Not oHelper Is Nothing Then
                Return oHelper.Textarea
            Else
                Return ""
            End If
        End Get
    End Property

    Public Property Helper As clsHelper
        Get
            Return oHelper
        End Get
        Set(ByVal value As clsHelper)
            oHelper = value
        End Set
    End Property

    Public Property HelperList As List(Of clsHelper)
        Get
            Return lstHelperList
        End Get
        Set(ByVal value As List(Of clsHelper))
            lstHelperList = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("{0}", strGroupname)
    End Function

    ''' <summary>
    ''' Initialised to an empty builder for each new instance.
    ''' </summary>
    Public Property HelpXMLElement As New Text.StringBuilder

#End Region ' Properties

#Region "Methods"


    ''' <summary>
    ''' Wraps each direct parameter in an object that carries only its ID, so the group XML refers
    ''' to parameters rather than embedding them.
    ''' </summary>
    Private Function getPCCommonDummyList() As ArrayList
        Dim oDummyList As New ArrayList

        For Each oPCC As clsPCParamCommon In Me.PCParameterList
            Dim oDummy As New clsPCCDummy
            oDummy.ID = oPCC.ID
            oDummyList.Add(oDummy)
        Next

        Return oDummyList
    End Function

    ''' <summary>
    ''' Builds this group's XML as its own fields, then parameter ID references, then sub-groups
    ''' serialised recursively, then the closing tag; as a side effect the help XML is appended to
    ''' the session's zip handler.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML

        Dim sb As New System.Text.StringBuilder

        ' A helper is created when missing so that Helper.ID can serve as the key that
        ' deduplicates help output.
        If Helper Is Nothing Then
            Helper = New clsHelper
        End If

        '' Parametergroup XML content
        sb.Append(clsXmlHelper.getXmlStringFromObject(Of clsPCParameterGroup)(Me, Nothing, Nothing, Nothing, False, False))
        ' Fetched once because it closes both the main element and the help copy.
        Dim sClosingTag As String = clsXmlHelper.getClosingTagFromObject(Me.GetType)

        '' Helper XML content
        Dim sbHelper As New Text.StringBuilder
        For Each oHElp As clsHelper In Me.HelperList
            sbHelper.Append(oHElp.toXML())
        Next

        ' '' HEL file content
        Dim oZipHandler As clsXmlZipFileHandler = Me.SessionData.XMLZipFileHandler
        ' The help copy holds only the group fields and its helpers, written for the first group
        ' with a given helper ID; a later group sharing that ID adds nothing to the help XML.
        If Not oZipHandler.ExportedPCGroupHelper.Contains(Me.Helper.ID) Then
            oZipHandler.HelpXml.Append(sb.ToString())
            oZipHandler.HelpXml.Append(sbHelper.ToString())
            oZipHandler.HelpXml.Append(sClosingTag)
            oZipHandler.ExportedPCGroupHelper.Add(Me.Helper.ID)
        End If

        sb.Append(clsXmlHelper.getXmlStringFromObjectArrayList(getPCCommonDummyList()))
        ' Sub-groups go through their own toXML, so each one also contributes its help XML once.
        sb.Append(clsXmlHelper.getXmlStringFromObjectArrayList(Of clsPCParameterGroup)(Me.lstPCParametergroup))

        sb.Append(sClosingTag)

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Shallow copy: the parameter, sub-group and helper lists are shared with the original, so
    ''' adding to one adds to both.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

    ''' <summary>
    ''' Deep copy by a binary serialise-and-deserialise round trip, which needs every object
    ''' reachable from the group to be serialisable; the 50000 is only the starting capacity of the
    ''' stream.
    ''' </summary>
    Public Function CloneDeep() As Object
        Dim memstream As New IO.MemoryStream(50000)
        Dim formatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter = _
            New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        formatter.Serialize(memstream, Me)
        memstream.Seek(0, System.IO.SeekOrigin.Begin)
        CloneDeep = formatter.Deserialize(memstream)
        memstream.Close()
    End Function

#End Region ' Methods

End Class ' clsPCParameterGroup
End Namespace
