' Builds and holds a set of device parameters described by a JSON document or restored from a
' saved definition. CreateParameters checks the JSON structure version, deserializes the text,
' turns each field into a LogicLinkParameter under a group, applies the active layer to every
' parameter and then builds a tree of group nodes carrying those parameters. State is kept in
' three lists: ordinary parameters, ACL parameters, and their union in that order. A UUID-keyed
' dictionary over the union and an ID-keyed dictionary over groups are rebuilt from these lists,
' so the lists must be filled first. Values move in and out as byte arrays by UUID, and
' UpdateACLSetting spreads each ACL value onto the parameters it governs.
Imports Garrovik.Tools.Utilities
Imports Garrovik.JSON_Parser
Imports Garrovik.ObjectData
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports System.Runtime.InteropServices.Marshal
Imports Garrovik.Communication.LogicLink

Public Class LogicLinkParameterCollection
    Public Const ENUM_SPLIT = ";"c
    Public Const ENUM_ENTRY_SPLIT = ":"c
    ''' <summary>
    ''' ID of the root tree node created in CreateTreeNodes; it is negative, and group IDs are built
    ''' from list counts and multiples of them, so it cannot clash with a group.
    ''' </summary>
    Public Const NODE_ID_GENERAL As Integer = -10
    ''' <summary>
    ''' The only JSONStructureVersion that CheckJSONVersion accepts; the comparison is exact
    ''' equality of System.Version values.
    ''' </summary>
    Public Const JSON_VERSION = "0.0.1"

    ''' <summary>
    ''' Ordinary parameters followed by ACL parameters; Nothing before loading and after
    ''' ClearCollection.
    ''' </summary>
    Private liAllParameters As List(Of LogicLinkParameter) = Nothing
    Private liParameters As List(Of LogicLinkParameter) = Nothing
    Private liACLParameters As List(Of LogicLinkParameter) = Nothing
    Private liGroups As List(Of LogicLinkGroups) = Nothing
    ''' <summary>
    ''' Rebuilt from liAllParameters by GenerateDictionary and from liGroups by
    ''' GenerateGroupDictionary, never edited on their own.
    ''' </summary>
    Private dicAllParameter As Dictionary(Of Integer, LogicLinkParameter) = Nothing
    Private dicGroups As Dictionary(Of Integer, LogicLinkGroups) = Nothing
    Private tnParameterTreeNode As LogicLinkTreeNode = Nothing
    Private iSafe As Integer
    Private eLanguage As SRG.clsCultureSettings.enLanguage
    Public ReadOnly Property Parameters As List(Of LogicLinkParameter)
        Get
            Return liAllParameters
        End Get
    End Property
    Public ReadOnly Property CollectionIsEmpty As Boolean
        Get
            ' Checks only the three lists, so it is true after construction and after
            ' ClearCollection.
            Return Me.liParameters Is Nothing AndAlso Me.liACLParameters Is Nothing AndAlso Me.liGroups Is Nothing
        End Get
    End Property
    Public ReadOnly Property ParameterTreeNode As LogicLinkTreeNode
        Get
            Return Me.tnParameterTreeNode
        End Get
    End Property
    ''' <summary>
    ''' Builds a new list on each call, in ACL list order; it needs liACLParameters to be set, which
    ''' the JSON path does only when an ACL group was present.
    ''' </summary>
    Public ReadOnly Property UUID_ACL_List As List(Of Integer)
        Get
            Dim aliRet As New List(Of Integer)
            For Each oItem As LogicLinkParameter In Me.liACLParameters
                aliRet.Add(oItem.UUID)
            Next

            Return aliRet
        End Get
    End Property
    Public ReadOnly Property ParameterUserID As Integer
        Get
            ' -1 means no non-ACL field named "User" was seen while loading; ParameterDateID does
            ' the same for "Date".
            If Me.llpUser Is Nothing Then
                Return -1
            Else
                Return Me.llpUser.UUID
            End If
        End Get
    End Property
    Public ReadOnly Property ParameterDateID As Integer
        Get
            If Me.llpDate Is Nothing Then
                Return -1
            Else
                Return Me.llpDate.UUID
            End If
        End Get
    End Property
    Public ReadOnly Property ConfigVersion As Version
        Get
            Return Me.vConfigVersion
        End Get
    End Property

    Private dConvert As ConvertToLanguage
    Private vConfigVersion As Version
    Public ReadOnly Property ParameterDictionary As Dictionary(Of Integer, LogicLinkParameter)
        Get
            Return Me.dicAllParameter
        End Get
    End Property
    Public ReadOnly Property GroupDictionary As Dictionary(Of Integer, LogicLinkGroups)
        Get
            Return Me.dicGroups
        End Get
    End Property
    ''' <summary>
    ''' Stores the delegate and version only; no list is created, so CollectionIsEmpty stays true
    ''' until CreateParameters or SetLoadSet.
    ''' </summary>
    Sub New(dConvert As ConvertToLanguage, vConfigVersion As Version)
        Me.dConvert = dConvert
        Me.vConfigVersion = vConfigVersion
    End Sub
    Public Delegate Function ConvertToLanguage(sInput As String, sDefault As String) As String
    Private llpUser As LogicLinkParameter = Nothing
    Private llpDate As LogicLinkParameter = Nothing
    ''' <summary>
    ''' Returns 0 on success, -1 when the JSON version is missing or different, and -2 when
    ''' deserializing or building throws. Existing lists are added to rather than replaced, so a
    ''' second call without ClearCollection adds to the current groups and parameters. An exception
    ''' from CreateTreeNodes is not caught here and reaches the caller.
    ''' </summary>
    Public Function CreateParameters(sReceivedString As String, enActiveLayer As Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers) As Integer
        If Not CheckJSONVersion(sReceivedString) Then
            Return -1
        End If
        If ParseStringToParameter(sReceivedString) < 0 Then
            Return -2
        End If
        ChangeActiveParameterLayer(enActiveLayer)
        CreateTreeNodes()

        Return 0
    End Function
    ''' <summary>
    ''' Applies to ordinary and ACL parameters alike, since both are in the union list.
    ''' </summary>
    Public Sub ChangeActiveParameterLayer(neNewLayer As Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers)
        For Each oItem As LogicLinkParameter In Me.liAllParameters
            oItem.SetNewActiveLayer(neNewLayer)
        Next
    End Sub
    ''' <summary>
    ''' Only ordinary parameters that are Selected can match, and the first match wins. A Nothing
    ''' value marks the parameter as not set without converting anything. A negative conversion
    ''' result is passed back unchanged, and ParameterNotSet keeps its previous value. -52 means no
    ''' selected parameter has this UUID.
    ''' </summary>
    Public Function SetParameterOverID(iID As Integer, aValue As Byte()) As Integer
        Dim iRet As Integer
        Dim bParaNotSet As Boolean
        For Each oPara As LogicLinkParameter In Me.liParameters
            If oPara.UUID = iID AndAlso oPara.Selected Then

                If aValue Is Nothing Then
                    bParaNotSet = True
                    iRet = 0
                Else
                    bParaNotSet = False
                    iRet = oPara.ConvertAllToString(aValue)
                End If

                If iRet < 0 Then
                    'Error
                    Return iRet
                Else
                    oPara.ParameterNotSet = bParaNotSet
                    ' Runs only after the value is stored and ParameterNotSet is updated, so the
                    ' check sees the new state.
                    oPara.CheckUploadedValue()
                    Return 0
                End If
            End If
        Next
        Return -52
    End Function

    ''' <summary>
    ''' Like SetParameterOverID but searches the ACL list and ignores Selected. After a successful
    ''' conversion the flag is reset to false, so an earlier not-set mark is cleared.
    ''' </summary>
    Public Function SetACLOverID(iUUID As Integer, aValue As Byte()) As Integer
        Dim iRet As Integer
        For Each oPara As LogicLinkParameter In Me.liACLParameters
            If oPara.UUID = iUUID Then
                If aValue Is Nothing Then
                    oPara.ParameterNotSet = True
                    iRet = 0
                Else
                    iRet = oPara.ConvertAllToString(aValue)
                End If

                If iRet < 0 Then
                    'Error
                    Return iRet
                Else
                    oPara.ParameterNotSet = aValue Is Nothing
                    Return 0
                End If
            End If
        Next
        Return -52
    End Function

    Public Sub ActivateSuperUser()
        ' Unlike the other loops, this one tolerates an unloaded or empty collection.
        If Not Me.liAllParameters Is Nothing AndAlso Me.liAllParameters.Count > 0 Then
            For Each oPara As LogicLinkParameter In Me.liAllParameters
                oPara.ActivateSuperUser(True)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A parameter counts as found only when ConvertAllToArray returns a positive count. Otherwise
    ''' the search goes on to later parameters with the same UUID, and -15 is returned if none
    ''' yields data. aValue is assigned only on success.
    ''' </summary>
    Public Function GetParameterOverID(iID As Integer, ByRef aValue As Byte()) As Integer
        Dim aTmp() As Byte = {}
        For Each oPara As LogicLinkParameter In Me.liParameters
            If oPara.UUID = iID AndAlso oPara.ConvertAllToArray(aTmp) > 0 Then
                aValue = aTmp
                Return 0
            End If
        Next
        Return -15
    End Function
    ''' <summary>
    ''' The chosen layer is stored with the set and is applied again by SetLoadSet through
    ''' Parameter_Layer.
    ''' </summary>
    Public Function GetSaveSet(enParameterLayer As Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers) As LogicLinkLLParameterDefinition
        Return New LogicLinkLLParameterDefinition(Me.liAllParameters, Me.liGroups, Me.vConfigVersion, enParameterLayer)
    End Function
    ''' <summary>
    ''' Rebuilds all state from a saved definition instead of JSON. Parameters are split by their
    ''' ACLParameter flag, and User and Date are taken only from the ordinary ones. Here the tree is
    ''' built before the layer is applied, the reverse of CreateParameters. It always returns True;
    ''' duplicate UUIDs or group IDs make the dictionary builders throw instead.
    ''' </summary>
    Public Function SetLoadSet(oLogicLinkParameterDefinition As LogicLinkLLParameterDefinition) As Boolean

        Me.liAllParameters = oLogicLinkParameterDefinition.Parameters
        GenerateDictionary()
        ' Set to empty lists rather than Nothing, so UUID_ACL_List and UpdateACLSetting work even
        ' when the set has no ACL entries.
        Me.liACLParameters = New List(Of LogicLinkParameter)
        Me.liParameters = New List(Of LogicLinkParameter)
        For Each llpTmp As LogicLinkParameter In Me.liAllParameters
            If llpTmp.ACLParameter Then
                Me.liACLParameters.Add(llpTmp)
            Else
                Me.liParameters.Add(llpTmp)
                If llpTmp.ParameterName.Equals("User") Then
                    Me.llpUser = llpTmp
                ElseIf llpTmp.ParameterName.Equals("Date") Then
                    Me.llpDate = llpTmp
                End If
            End If
        Next

        Me.liGroups = oLogicLinkParameterDefinition.Groups
        GenerateGroupDictionary()

        Me.vConfigVersion = oLogicLinkParameterDefinition.ConfigVersion
        CreateTreeNodes()
        For Each llpTmp As LogicLinkParameter In Me.liAllParameters
            llpTmp.SetNewActiveLayer(oLogicLinkParameterDefinition.Parameter_Layer)
        Next
        Return True
    End Function
    ''' <summary>
    ''' Each parameter's controls are disposed before the lists are dropped, so the panels they
    ''' built cannot be reused afterwards.
    ''' </summary>
    Public Sub ClearCollection()
        If Not Me.liAllParameters Is Nothing Then
            For Each oPara As LogicLinkParameter In Me.liAllParameters
                oPara.DisposeControlls()
            Next
            Me.liAllParameters.Clear()
            Me.liAllParameters = Nothing
        End If
        If Not Me.dicAllParameter Is Nothing Then
            Me.dicAllParameter.Clear()
            Me.dicAllParameter = Nothing
        End If
        If Not Me.liParameters Is Nothing Then
            Me.liParameters.Clear()
            Me.liParameters = Nothing
        End If
        If Not Me.liACLParameters Is Nothing Then
            Me.liACLParameters.Clear()
            Me.liACLParameters = Nothing
        End If
        If Not Me.liGroups Is Nothing Then
            Me.liGroups.Clear()
            Me.liGroups = Nothing
        End If
        If Not Me.dicGroups Is Nothing Then
            dicGroups.Clear()
            dicGroups = Nothing
        End If
    End Sub
    ''' <summary>
    ''' For each ACL parameter, every parameter whose ACL_UUID equals that ACL parameter's UUID
    ''' receives the three rights decoded from its value. A value that CInt cannot convert throws.
    ''' It always returns 0.
    ''' </summary>
    Public Function UpdateACLSetting() As Integer
        For Each oItem As LogicLinkParameter In Me.liACLParameters
            For Each oSubItem As LogicLinkParameter In Me.liAllParameters
                If oSubItem.ACL_UUID = oItem.UUID Then
                    Dim sTmp As String = IIf(oItem.Value = String.Empty, "0", oItem.Value)
                    ' Each ACL value packs three 2-bit rights: bits 0-1 for OEM (production layer), bits 2-3 for
                    ' serviceIN (system layer), bits 4-5 for customer (runtime layer). For example, 45 (binary 101101) gives
                    ' OEM 1, serviceIN 3 and customer 2. An empty value counts as 0, which
                    ' clears all three.
                    oSubItem.SetACL(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.PRODUCTION_PARAMETER, CInt(sTmp) And 3)
                    oSubItem.SetACL(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.SYSTEM_PARAMETER, (CInt(sTmp) >> 2) And 3)
                    oSubItem.SetACL(Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER, (CInt(sTmp) >> 4) And 3)
                End If
            Next
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Only ordinary parameters are reset; ACL values and flags are kept.
    ''' </summary>
    Public Sub ResetValues()
        For Each oItem As LogicLinkParameter In Me.liParameters
            oItem.Value = ""
            oItem.Selected = False
            oItem.ParameterNotSet = False
        Next
    End Sub
#Region "Private Methods"
    ''' <summary>
    ''' Any exception from deserializing or building becomes -1, and lists filled before the failure
    ''' stay as they are. The parameter dictionary is built inside CreateParameterJSON; only the
    ''' group dictionary is built here.
    ''' </summary>
    Private Function ParseStringToParameter(sInputString As String) As Integer
        Try
            Dim serializer As System.Web.Script.Serialization.JavaScriptSerializer = New System.Web.Script.Serialization.JavaScriptSerializer()
            Dim roParameter As RootObject = serializer.Deserialize(Of RootObject)(sInputString)

            CreateParameterJSON(roParameter)
            GenerateGroupDictionary()
        Catch ex As Exception
            Return -1
        End Try

        Return 0
    End Function
    ''' <summary>
    ''' Linear search that returns the first group with this ID, or Nothing.
    ''' </summary>
    Private Function GetGroup(GroupNumber As Integer) As LogicLinkGroups
        For Each hpGroup As LogicLinkGroups In Me.liGroups
            If hpGroup.ID = GroupNumber Then Return hpGroup
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Stacks the visible panels from the top with a 50 px margin, below the headline label that
    ''' DrawHeadLine places at y 8 with height 30. Hidden panels take no slot. For example, with 40
    ''' px panels the third visible one lands at 2*40+50 = 130. The offset uses the current panel's
    ''' height, so the rows only line up when all panels share one height.
    ''' </summary>
    Private Sub DrawParameters(ByRef paParameters As Panel)
        Dim iCounter As Integer = 0
        Dim iPosY As Integer
        For Each oItem As LogicLinkParameter In Me.liAllParameters
            Dim paContainer As Panel = oItem.FullPanel

            If paContainer.Visible Then
                iPosY = iCounter * paContainer.Size.Height + 50
                iCounter += 1

                paContainer.Location = New Point(0, iPosY)
                paParameters.Controls.Add(paContainer)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same layout as DrawParameters, using each parameter's SelectPanel instead of FullPanel.
    ''' </summary>
    Private Sub DrawParametersSelection(ByRef paParameters As Panel)
        Dim iCounter As Integer = 0
        Dim iPosY As Integer
        For Each oItem As LogicLinkParameter In Me.liAllParameters
            Dim paContainer As Panel = oItem.SelectPanel

            If paContainer.Visible Then
                iPosY = iCounter * paContainer.Size.Height + 50
                iCounter += 1

                paContainer.Location = New Point(0, iPosY)
                paParameters.Controls.Add(paContainer)
            End If
        Next
    End Sub
    ''' <summary>
    ''' The zero size is overridden by Dock Fill. AutoScroll lets the stacked panels below the
    ''' visible area be reached, and the click handler lets the panel take focus.
    ''' </summary>
    Private Sub DrawHeadLine(ByRef paParameters As Panel)
        paParameters.Size = New System.Drawing.Size(0, 0)
        paParameters.Dock = DockStyle.Fill
        paParameters.BackColor = System.Drawing.Color.FromArgb(255, 255, 192)
        paParameters.BorderStyle = BorderStyle.Fixed3D
        paParameters.AutoScroll = True
        AddHandler paParameters.Click, AddressOf paParameterPanel_Click

        Dim enToolMenue As New UserControls.EnhancedLabel
        enToolMenue._GradientMode = UserControls.EnhancedLabel.GradientModeEnum.ForwardDiagonal
        enToolMenue._BorderStyle3D = Border3DStyle.Etched

        enToolMenue.Size = New Size(455, 30)
        enToolMenue.Location = New Point(70, 8)
        enToolMenue.Text = "LOGICLink"
        enToolMenue.TextAlign = ContentAlignment.MiddleCenter
        enToolMenue.Font = New Font("Microsoft Sans Serif", 9.75F, FontStyle.Bold)

        paParameters.Controls.Add(enToolMenue)
    End Sub
    Private Sub paParameterPanel_Click(sender As Object, e As EventArgs)
        ' Late-bound call on an Object sender; it relies on the sender being a control.
        sender.Focus()
    End Sub
    ''' <summary>
    ''' The root node is labelled with the config version and gets NODE_ID_GENERAL. Groups are
    ''' processed in list order. A group listed in an earlier group's subgroup list gets a
    ''' placeholder node under that parent; when its own entry comes up, the existing node is
    ''' completed with its name and ACL group. This relies on parents coming before their subgroups
    ''' in liGroups, which is how DisassembleSubGroups and BuildACLInfos add them.
    ''' </summary>
    Private Sub CreateTreeNodes()
        Me.tnParameterTreeNode = New LogicLinkTreeNode(vConfigVersion.ToString, NODE_ID_GENERAL, False, String.Empty)
        Me.tnParameterTreeNode.SetNodeAsView()
        For Each llgGroup As LogicLinkGroups In Me.liGroups
            Dim tnNewNode As LogicLinkTreeNode
            If tnParameterTreeNode.ContainsID(llgGroup.ID) Then
                tnNewNode = tnParameterTreeNode.GetNodeOverID(llgGroup.ID)
                tnNewNode.SetGroupName(llgGroup.ShowName)
                tnNewNode.SetACLGroup(llgGroup.ACL_Group)
            Else
                tnNewNode = tnParameterTreeNode.AddNodeToList(llgGroup.ShowName, llgGroup.ID, llgGroup.ACL_Group, tnParameterTreeNode.GroupName)
            End If

            If Not llgGroup.ListOfSubGroups Is Nothing AndAlso llgGroup.ListOfSubGroups.Count > 0 Then
                'Subgroup vorhanden
                For Each iGroupID As Integer In llgGroup.ListOfSubGroups
                    tnNewNode.AddNodeToList(iGroupID, llgGroup.ShowName)
                Next
            End If
        Next

        ' Parameters with GroupID -1 are not attached to any node. A GroupID with no matching node
        ' throws and stops the tree build.
        For Each llpPara As LogicLinkParameter In Me.liParameters
            If llpPara.GroupID = -1 Then
                'Root
            Else
                Dim tnParent As LogicLinkTreeNode
                If tnParameterTreeNode.ContainsID(llpPara.GroupID) Then
                    tnParent = tnParameterTreeNode.GetNodeOverID(llpPara.GroupID)
                Else
                    Throw New Exception("Das sollte nicht pasieren!? Daten fehlerhaft?")
                End If
                tnParent.AddParameterToList(llpPara)
            End If
        Next

        ' The If operator substitutes an empty list, because the JSON path leaves liACLParameters
        ' Nothing when there is no ACL group.
        For Each llpPara As LogicLinkParameter In If(Me.liACLParameters, New List(Of LogicLinkParameter)())
            If llpPara.GroupID = -1 Then
                'Root
            Else
                Dim tnParent As LogicLinkTreeNode
                If tnParameterTreeNode.ContainsID(llpPara.GroupID) Then
                    tnParent = tnParameterTreeNode.GetNodeOverID(llpPara.GroupID)
                Else
                    Throw New Exception("Das sollte nicht pasieren!? Daten fehlerhaft?")
                End If
                tnParent.AddParameterToList(llpPara)
            End If
        Next
    End Sub
#Region "JSON"
    ''' <summary>
    ''' Each top-level key except "ACL" (matched case-insensitively) becomes a main group whose ID
    ''' is liGroups.Count at that moment; that count includes subgroups added by earlier keys. The
    ''' ACL entry is deferred until all ordinary groups exist, and only the first parameter under it
    ''' is used. The union list then holds ordinary parameters before ACL ones. A duplicate UUID
    ''' makes Dictionary.Add throw, which reaches ParseStringToParameter and yields -1.
    ''' </summary>
    Private Sub CreateParameterJSON(roParameter As RootObject)
        Dim bACLFound As Boolean = False

        For Each kvGroup As KeyValuePair(Of String, List(Of Parameter)) In roParameter.DictionaryGroups
            If kvGroup.Key.Equals("ACL", StringComparison.CurrentCultureIgnoreCase) Then
                bACLFound = True
            Else
                If Me.liGroups Is Nothing Then
                    Me.liGroups = New List(Of LogicLinkGroups)
                End If

                If Me.liParameters Is Nothing Then
                    Me.liParameters = New List(Of LogicLinkParameter)
                End If
                Dim llgMainGroup As New LogicLinkGroups(Me.liGroups.Count, -1, kvGroup.Key, -1, False)
                Me.liGroups.Add(llgMainGroup)
                BuildParameters(kvGroup.Value, llgMainGroup)
            End If
        Next

        If bACLFound Then
            BuildACLInfos(roParameter.DictionaryGroups("ACL").Item(0))
        End If

        Me.liAllParameters = New List(Of LogicLinkParameter)
        If Not Me.liParameters Is Nothing AndAlso Me.liParameters.Count > 0 Then
            Me.liAllParameters.AddRange(Me.liParameters)
        End If
        If Not Me.liACLParameters Is Nothing AndAlso Me.liACLParameters.Count > 0 Then
            Me.liAllParameters.AddRange(Me.liACLParameters)
        End If
        GenerateDictionary()
    End Sub

    ''' <summary>
    ''' The ACL UUID and the three layer IDs of a JSON parameter are shared by all of its fields.
    ''' With exactly one subgroup, the fields go straight into the main group, and fields named
    ''' "User" or "Date" are remembered. With several subgroups, each becomes its own group; a
    ''' parameter with none adds nothing. Fields with an unknown type are skipped.
    ''' </summary>
    Private Sub BuildParameters(liJSONParameters As List(Of Parameter), ByRef llgMainGroup As LogicLinkGroups)
        For Each Para As Parameter In liJSONParameters
            Dim iParaACLUUID As Integer = Para.ACLfieldUUID
            Dim sParaDescription As String = Para.ParameterDescription
            Dim iRuntImeID As Integer = Para.RuntimeParameterID
            Dim iSystemID As Integer = Para.SystemParameterID
            Dim iProductionID As Integer = Para.prodParameterID

            If Para.Subgroups.Count = 1 Then
                For Each oTmp As Field In Para.Subgroups.Item(0).Fields
                    Dim llpParaTmp As New LogicLinkParameter
                    If oTmp.Name.Equals("User") Then
                        If JSONParaToLLPara(oTmp, llpParaTmp, iParaACLUUID, llgMainGroup.ID, iRuntImeID, iSystemID, iProductionID, False) Then
                            Me.llpUser = llpParaTmp
                            Me.liParameters.Add(llpUser)
                        End If
                    ElseIf oTmp.Name.Equals("Date") Then
                        If JSONParaToLLPara(oTmp, llpParaTmp, iParaACLUUID, llgMainGroup.ID, iRuntImeID, iSystemID, iProductionID, False) Then
                            Me.llpDate = llpParaTmp
                            Me.liParameters.Add(llpDate)
                        End If
                    Else
                        If JSONParaToLLPara(oTmp, llpParaTmp, iParaACLUUID, llgMainGroup.ID, iRuntImeID, iSystemID, iProductionID, False) Then
                            Me.liParameters.Add(llpParaTmp)
                        End If
                    End If
                Next
            ElseIf Para.Subgroups.Count > 1 Then
                ' Base address is main ID * 100 + position * 10; for example, main group 3 and the
                ' parameter at index 2 give 320.
                DisassembleSubGroups(Para.Subgroups, sParaDescription, llgMainGroup, llgMainGroup.ID * 100 + liJSONParameters.IndexOf(Para) * 10, iParaACLUUID, iRuntImeID, iSystemID, iProductionID)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Sibling subgroups take consecutive IDs starting at iChildAddress, and each one's children
    ''' start at its ID * 10. For example, base 320 gives siblings 320 and 321, and the children of
    ''' 320 start at 3200. Each group is added to liGroups before its children are recursed into, so
    ''' parents always come first. ParentGroup is the parent's name followed by a dot.
    ''' </summary>
    Private Sub DisassembleSubGroups(oParentSubGroup As List(Of Subgroup), sPreviousGroup As String, llgParent As LogicLinkGroups, iChildAddress As Integer, iParaACLUUID As Integer, iRuntImeID As Integer, iSystemID As Integer, iProductionID As Integer)
        For Each oSubGroup As Subgroup In oParentSubGroup
            Dim iFirstChildAddress As Integer = 0

            Dim llgNew As New LogicLinkGroups(iChildAddress, iParaACLUUID, oSubGroup.SubgroupDescription, -1, False)
            llgNew.ParentGroup = sPreviousGroup & "."
            llgParent.AddIDToSubGroups(llgNew.ID)

            iFirstChildAddress = iChildAddress * 10
            iChildAddress += 1
            Me.liGroups.Add(llgNew)
            If Not oSubGroup.Subgroups Is Nothing AndAlso oSubGroup.Subgroups.Count > 0 Then
                DisassembleSubGroups(oSubGroup.Subgroups, llgNew.ShowName, llgNew, iFirstChildAddress, iParaACLUUID, iRuntImeID, iSystemID, iProductionID)
                iFirstChildAddress += 1
            End If
            If Not oSubGroup.Fields Is Nothing AndAlso oSubGroup.Fields.Count > 0 Then

                For Each oTmp As Field In oSubGroup.Fields
                    Dim llpParaTmp As New LogicLinkParameter

                    If JSONParaToLLPara(oTmp, llpParaTmp, iParaACLUUID, llgNew.ID, iRuntImeID, iSystemID, iProductionID, False) Then
                        Me.liParameters.Add(llpParaTmp)
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' The master "ACL" group takes ID liGroups.Count, so at least one ordinary group must have
    ''' created liGroups first. Each subgroup's ID is master ID * 100 plus the master's subgroup
    ''' count, read before the new ID is registered. For example, master 4 gives 400, 401 and so on.
    ''' All fields become ACL parameters in a new list that replaces any earlier one.
    ''' </summary>
    Private Sub BuildACLInfos(paACL As Parameter)
        Dim iParaACLUUID As Integer = paACL.ACLfieldUUID
        Dim sParaDescription As String = paACL.ParameterDescription
        Dim iRuntImeID As Integer = paACL.RuntimeParameterID
        Dim iSystemID As Integer = paACL.SystemParameterID
        Dim iProductionID As Integer = paACL.prodParameterID

        Dim llgMasterGroup As New LogicLinkGroups(Me.liGroups.Count, iParaACLUUID, "ACL", paACL.SizeInBytes, True)
        Me.liGroups.Add(llgMasterGroup)

        Me.liACLParameters = New List(Of LogicLinkParameter)
        For Each oTmp As Subgroup In paACL.Subgroups
            Dim llgNew As New LogicLinkGroups(llgMasterGroup.ID * 100 + llgMasterGroup.SubGroupCount, iParaACLUUID, oTmp.SubgroupDescription, -1, True)
            llgMasterGroup.AddIDToSubGroups(llgNew.ID)
            Me.liGroups.Add(llgNew)
            For Each jsField As Field In oTmp.Fields
                Dim llaACLTmp As New LogicLinkParameter
                If JSONParaToLLPara(jsField, llaACLTmp, iParaACLUUID, llgNew.ID, iRuntImeID, iSystemID, iProductionID, True) Then
                    Me.liACLParameters.Add(llaACLTmp)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' The caller's instance is always replaced by a new parameter. False is returned only for an
    ''' unrecognized type, and the caller then leaves the parameter out. "Numeric range" sets no
    ''' type flag; its range and factor come from the common code below.
    ''' </summary>
    Private Function JSONParaToLLPara(oTmp As Field, ByRef oPara As LogicLinkParameter, _
                                      iParaACLUUID As Integer, iGrouID As Integer, iRuntImeID As Integer, iSystemID As Integer, iProductionID As Integer, _
                                      Optional bACLParameter As Boolean = False) As Boolean

        oPara = New LogicLinkParameter
        oPara.UUID = oTmp.UUID
        oPara.ACL_UUID = iParaACLUUID
        oPara.GroupID = iGrouID
        oPara.RunTimeParaID = iRuntImeID
        oPara.SystemParaID = iSystemID
        oPara.ProductionParaID = iProductionID
        oPara.ParameterName = oTmp.Name
        oPara.SizeInStructBytes = oTmp.SizeInStructureInBytes
        oPara.OffsetInStructBytes = oTmp.OffsetInStructureInBytes
        oPara.SizeInBits = oTmp.FieldDescription.ActualSizeInBits
        oPara.OffsetInBits = oTmp.FieldDescription.BitOffset

        oPara.Hint = oTmp.FieldDescription.Hint
        oPara.ACLParameter = bACLParameter

        Select Case oTmp.FieldDescription.Type
            Case "ByteArray"
                oPara.UseAsByteArray = True
                oPara.MaxLength = oTmp.FieldDescription.NumberOfElements
                oPara.MinLength = 0
            Case "Numeric flags"
                If oTmp.FieldDescription.UseEnumFlags Then
                    oPara.UseEnumFlags = True
                Else
                    oPara.UseEnum = True
                End If
            Case "Numeric range"
            Case "String"
                oPara.UseAsString = True
                oPara.MinLength = oTmp.FieldDescription.MinLength
                oPara.MaxLength = oTmp.FieldDescription.MaxLength
            Case Else
                Return False
        End Select

        ' A single allowed range becomes Min/Max; no range, several ranges, or a byte array leave
        ' both at 0.
        If Not oTmp.FieldDescription.AllowedRanges Is Nothing AndAlso oTmp.FieldDescription.AllowedRanges.Count = 1 AndAlso oPara.UseAsByteArray = False Then
            oPara.MinValue = oTmp.FieldDescription.AllowedRanges(0).Min
            oPara.MaxValue = oTmp.FieldDescription.AllowedRanges(0).Max
        Else
            oPara.MinValue = 0
            oPara.MaxValue = 0
        End If

        If oTmp.FieldDescription.Units IsNot Nothing AndAlso oTmp.FieldDescription.Units.Length > 0 Then
            ' The whole pattern is optional, so Match always succeeds at position 0 and captures
            ' only a leading number; units that start with a letter give an empty capture.
            Dim rgFactor As Regex = New Regex("(?<Factor>[0-9\.]+)?")
            Dim mMatch As Match

            mMatch = rgFactor.Match(oTmp.FieldDescription.Units)
            If mMatch.Groups("Factor").Value.Length > 0 Then
                ' For example, Units "0.1V" gives Factor 0.1, scales a 0..1000 range to 0..100,
                ' and leaves Unit "V". The text is converted with the en-US/de-DE pair passed to
                ' clsConvert.
                oPara.Factor = clsConvert.convertObjectToCulture(mMatch.Groups("Factor").Value, GetType(Double), "en-US", "de-DE")
                oPara.MinValue *= oPara.Factor
                oPara.MaxValue *= oPara.Factor
            Else
                oPara.Factor = 0
            End If

            oPara.Unit = oTmp.FieldDescription.Units.Remove(0, mMatch.Groups("Factor").Value.Length)
        Else
            oPara.Unit = Nothing
            oPara.Factor = 0
        End If

        If Not oTmp.FieldDescription.UsedEnum Is Nothing Then
            Dim lituTexts As New List(Of Tuple(Of Integer, String, String))
            ' Names in the JSON list are shortened in place before the tuples are built, so the
            ' stored names lack the shared prefix.
            GenerateReadableTexts(oTmp.FieldDescription.UsedEnum)
            For Each oEnum As AllowedEnum In oTmp.FieldDescription.UsedEnum
                ' For flag enums, entries with value 0 are dropped, since they name no bit; plain
                ' enums keep every entry.
                If oPara.UseEnumFlags = False OrElse (oPara.UseEnumFlags AndAlso oEnum.Value_Flag > 0) Then
                    lituTexts.Add(Tuple.Create(Of Integer, String, String)(oEnum.Value_Flag, oEnum.Description, oEnum.Name))
                End If
            Next
            oPara.LLEnum = New LogicLinkEnum(lituTexts)
        Else
            oPara.LLEnum = Nothing
        End If

        Return True

    End Function
    ''' <summary>
    ''' Removes the longest run of leading underscore-separated parts shared by all names, but
    ''' always keeps at least the last part of each name, and joins the rest with spaces. The
    ''' reference split is the first one with the most parts. For example, "MODE_FAST_ON" and
    ''' "MODE_SLOW" become "FAST ON " and "SLOW ", each with a trailing space. An empty list leaves
    ''' aBase Nothing, skips the loop and changes nothing.
    ''' </summary>
    Private Sub GenerateReadableTexts(ByRef liEnum As List(Of AllowedEnum))
        Dim liAllKeys As New List(Of String())
        Dim strbName As Text.StringBuilder
        Dim aBase As String()
        Dim bEqual As Boolean
        Dim bFound As Boolean
        Dim iCount As Integer

        aBase = Nothing
        For Each oEnum As AllowedEnum In liEnum

            liAllKeys.Add(oEnum.Name.Split("_"c))
            If aBase Is Nothing OrElse aBase.Length < liAllKeys.Last.Length Then
                aBase = liAllKeys.Last
            End If
        Next

        iCount = 0
        Do Until bFound OrElse aBase Is Nothing
            bEqual = True
            For Each oItem As String() In liAllKeys
                ' The length test stops before the last part of any name; for the single name
                ' "A_B", iCount stays at 0 and the result is "B ".
                If iCount >= oItem.Length - 1 OrElse Not oItem(iCount).Equals(aBase(iCount)) Then
                    bEqual = False
                    Exit For
                End If
            Next

            If bEqual Then
                iCount += 1
            Else
                bFound = True
            End If
        Loop
        For cnt = 0 To liEnum.Count - 1
            strbName = New Text.StringBuilder
            For iTmp = iCount To liAllKeys(cnt).Count - 1
                strbName.Append(liAllKeys(cnt)(iTmp) & " ")
            Next

            liEnum(cnt).Name = strbName.ToString
        Next
    End Sub

    Private Function CheckJSONVersion(sJSONInput As String) As Boolean
        ' Expects exactly one space after the colon, so compact JSON without it does not match and
        ' the method returns False.
        Dim rgVersion As New Regex(".*""JSONStructureVersion"": ""(?<Version>[0-9\.]+)""")
        Dim mtSearch As MatchCollection

        mtSearch = rgVersion.Matches(sJSONInput)
        If mtSearch.Count > 0 Then
            Dim vJSONFileVersion As New Version(mtSearch(0).Groups("Version").Value)
            Dim vSupportedVersion As New Version(LogicLinkParameterCollection.JSON_VERSION)

            If Not vJSONFileVersion = vSupportedVersion Then
                Return False
            End If
        Else
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Needs liAllParameters to be set; Dictionary.Add throws ArgumentException on a repeated UUID.
    ''' </summary>
    Private Sub GenerateDictionary()
        Me.dicAllParameter = New Dictionary(Of Integer, LogicLinkParameter)
        For Each llpTmp As LogicLinkParameter In Me.liAllParameters
            Me.dicAllParameter.Add(llpTmp.UUID, llpTmp)
        Next
    End Sub

    ''' <summary>
    ''' Same rule for group IDs: a repeated ID makes Add throw.
    ''' </summary>
    Private Sub GenerateGroupDictionary()
        Me.dicGroups = New Dictionary(Of Integer, LogicLinkGroups)
        For Each llgGroup As LogicLinkGroups In Me.liGroups
            Me.dicGroups.Add(llgGroup.ID, llgGroup)
        Next
    End Sub
#End Region
#End Region

End Class
