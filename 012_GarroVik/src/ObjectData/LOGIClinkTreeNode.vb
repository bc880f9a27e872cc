' Represents one node in a tree of parameter groups, renders the node's parameters into a WinForms
' panel, and passes the user's selection actions to the hosting form through events. The tree is
' built with AddNodeToList and AddParameterToList, and nodes are found by group ID through a
' recursive subtree search. A node has two display modes. The normal view shows a header with
' upload, download and delete buttons, a select-all box, and the parameter panels of this node or
' of its children. The select view, switched on by SetNodeAsView, shows every parameter group of
' the subtree as a group box with its own checkbox, plus a global select-all and a filter.
' Selection moves through three levels (parameter, group checkbox, select-all) in both directions,
' and handlers are detached while a state is set in code. DisposeMyParameters removes the controls
' and handlers again, recursively.
Imports System.Text
Imports System.Windows.Forms
Imports GarroVik.UserControls
Namespace ObjectData

Public Class LOGIClinkTreeNode

#Region "Events"

  'event to notify the form that the user wants to upload seleted parameter
  Public Event _UpLoadParameters(ByVal sender As LOGIClinkTreeNode, ByVal liSelectedParameter As List(Of Integer))
  'event to notify the form that the user wants to download seleted parameter
  Public Event _DownloadParameters(ByVal sender As LOGIClinkTreeNode, ByVal liSelectedParameter As List(Of Integer))
  'event to notify the form that the user wants to delete seleted parameter
  Public Event _DeleteParameters(ByVal sender As LOGIClinkTreeNode, ByVal liSelectedParameter As List(Of Integer))
  'event to notify the form that the mouse is over a parameter to show a parameterinfo
  Public Event _ShowParameterHint(ByVal sHint As String)
  'event to notify the form that the mouse is over the scaling or an allowedcharinfo to show the information in the infobox
  Public Event _ShowScalingAndAllowedCharInfo(ByVal sFactor As String, ByVal sAllowedChar As String)

#End Region

  ''' <summary>
  ''' Keys are group names. Below the select-view root, deeper groups use "parent.name", and a name
  ''' already present gets underscores appended until it is unique. BuildSelectedViewGroup fills it
  ''' lazily, and DisposeMyParameters resets it to Nothing so it is collected again.
  ''' </summary>
  Private dicParameters As Dictionary(Of String, List(Of LOGIClinkParameter)) = Nothing 'container, containing all parameter in all parametergroups with its used name
  ''' <summary>
  ''' Children in insertion order, which is also the order of searching, of layout in
  ''' ShowAllMySubGroups and of collection in GetAllParameters.
  ''' </summary>
  Private liNodes As List(Of LOGIClinkTreeNode) 'list with all childnodes when the element is a group (groupelement or mixedelement)
  ''' <summary>
  ''' Own parameters. When this list is not empty, LiUniqParameters ignores the child list.
  ''' </summary>
  Private liParameters As List(Of LOGIClinkParameter) 'list with all parameters when the element is a mixedelement
  ''' <summary>
  ''' ShowAllMySubGroups rebuilds this from every child's parameters, visible or not.
  ''' LiUniqParameters falls back to it when this node has no parameters of its own.
  ''' </summary>
  Private liChildParameters As List(Of LOGIClinkParameter) 'list with all child parameter when the element is a groupelement
  Private sName As String 'groupname
  ''' <summary>
  ''' Read only as the key prefix in GetAllParameters, so it is the name passed at construction, not
  ''' the name of the actual parent node.
  ''' </summary>
  Private sParentGroupName As String 'parentgroupname
  Private iGroupID As Integer 'ID from the group
  ''' <summary>
  ''' Set only by SetNodeAsView. It switches ShowMyParameters to the grouped select view and
  ''' UpdateSelect to the group-aware refresh.
  ''' </summary>
  Private bSelectView As Boolean = False 'true if the node has receive the command for a selectview
  Private bACLGroup As Boolean = False 'true if it is a ACL parametergroup
  Private bLogicLinkConnected As Boolean = False 'true if LOGIClink is connected
  Public bValid As Boolean = True 'true if this parametergroup contains parameter or child groups with parameters
  ''' <summary>
  ''' Despite the name, EnableGUI stores its argument here, and the action buttons can be enabled
  ''' only while it is True.
  ''' </summary>
  Private bLockGUI As Boolean = False 'true if device is initialized
  ''' <summary>
  ''' Remembers the last selection-based enable request so EnableGUI can apply it again when the
  ''' lock flag changes.
  ''' </summary>
  Private bEnableButtons As Boolean = False 'true if button parameters are selected -> bLockGUI not included!
  ''' <summary>
  ''' BuildSelectedViewGroup replaces it with a new instance, and cbFilterSelected_CheckedChanged
  ''' walks its group boxes.
  ''' </summary>
  Private paParameterGroupView As New DoubleBufferPanel 'panel for a selectview
  Private oToolTip As ToolTip = Nothing 'tooltip for the upload/download/delete buttons
  Private elLabel As EnhancedLabel 'groupname label
  Private laSelectText As Label 'select all label
  Private laFilterText As Label 'only selection label
  Private paSeparator As Panel 'paenl as separator line
  Private btUpload As Button 'button for uploading
  Private btDownload As Button 'button for download
  Private btDelete As Button 'buton for deteing
  ''' <summary>
  ''' In the select view its Tag holds the list of group checkboxes. In the normal view the Tag
  ''' stays Nothing, and that is how cbSelectAll_CheckedChanged tells the two modes apart.
  ''' </summary>
  Private cbSelectAll As CheckBox 'checkbox for deselect/select all parameter
  Private cbFilterSelected As CheckBox 'checkbox for filter the selected parameter

#Region "Properties"

  ''' <summary>
  ''' Own parameters take precedence. Only when there are none does the list gathered by
  ''' ShowAllMySubGroups apply. With neither, a fresh empty list is returned, so callers can iterate
  ''' without null checks. Select-all, the action buttons and disposal all work on this set.
  ''' </summary>
  Private ReadOnly Property LiUniqParameters As List(Of LOGIClinkParameter)
    Get
      Return If(liParameters IsNot Nothing AndAlso liParameters.Count > 0, liParameters, If(liChildParameters IsNot Nothing AndAlso liChildParameters.Count > 0, liChildParameters, New List(Of LOGIClinkParameter)))
    End Get
  End Property


#End Region

#Region "Read only properties"

  ''' <summary>
  ''' Counts own parameters only; parameters of child groups are not included.
  ''' </summary>
  Public ReadOnly Property ContainsParameter() As Integer
    Get
      Return If(liParameters IsNot Nothing AndAlso liParameters.Count > 0, liParameters.Count, 0)
    End Get
  End Property

  Public ReadOnly Property GroupName() As String
    Get
      Return sName
    End Get
  End Property

  Public ReadOnly Property GroupID() As Integer
    Get
      Return iGroupID
    End Get
  End Property

  Public ReadOnly Property Nodes() As List(Of LOGIClinkTreeNode)
    Get
      Return liNodes
    End Get
  End Property

  ''' <summary>
  ''' A pure group has children but no parameters of its own. Both constructors create the lists, so
  ''' in practice this means an empty parameter list and at least one child.
  ''' </summary>
  Public ReadOnly Property GroupElement() As Boolean
    Get
      Return ((liParameters Is Nothing OrElse liParameters.Count = 0) AndAlso (liNodes IsNot Nothing AndAlso liNodes.Count > 0))
    End Get
  End Property

  Public ReadOnly Property MixedElement() As Boolean
    Get
      Return ((liParameters Is Nothing OrElse liParameters.Count > 0) AndAlso (liNodes IsNot Nothing AndAlso liNodes.Count > 0))
    End Get
  End Property

  ''' <summary>
  ''' True only for a pure group whose children are all leaves. A child with an empty parameter
  ''' list, or with children of its own, makes the result False. Such a node can show all its
  ''' children's parameters on one page, the way ShowAllMySubGroups lays them out.
  ''' </summary>
  Public ReadOnly Property ShowChildParameter() As Boolean
    Get
      If Me.GroupElement Then
        For Each oSubNode As LOGIClinkTreeNode In liNodes
          If (oSubNode.liParameters IsNot Nothing AndAlso oSubNode.liParameters.Count = 0) OrElse (oSubNode.liNodes IsNot Nothing AndAlso oSubNode.liNodes.Count > 0) Then
            Return False
          End If
        Next
        Return True
      End If
      Return False
    End Get
  End Property

  Public ReadOnly Property SelectView() As Boolean
    Get
      Return bSelectView
    End Get
  End Property

  Public ReadOnly Property ACL_Group() As Boolean
    Get
      Return bACLGroup
    End Get
  End Property

  ''' <summary>
  ''' Recursive. A node counts as visible when any own parameter panel is visible or any descendant
  ''' node is visible. A node with neither parameters nor children returns False at once.
  ''' </summary>
  Public ReadOnly Property IsVisible() As Boolean
    Get
      Dim bHasVisibleParameter As Boolean = False
      If liParameters Is Nothing OrElse liParameters.Count < 1 Then
        If liNodes Is Nothing OrElse liNodes.Count < 1 Then
          Return False
        End If
      End If
      For Each oPara As LOGIClinkParameter In liParameters
        If oPara.PanelVisible Then bHasVisibleParameter = True
      Next
      For Each oNode As LOGIClinkTreeNode In liNodes
        If oNode.IsVisible Then bHasVisibleParameter = True
      Next
      Return bHasVisibleParameter
    End Get
  End Property

#End Region

#Region "Public Functions without arguments"

  ''' <summary>
  ''' init constructor
  ''' </summary>
  ''' <param name="sName">name of the group</param>
  Public Sub New(ByVal sName As String, ByVal iGroupID As Integer, ByVal bACLGroup As Boolean, ByVal sParentGroupName As String)
    ' All three lists are created up front, so later methods can iterate and Add without null
    ' checks.
    liNodes = New List(Of LOGIClinkTreeNode)
    liParameters = New List(Of LOGIClinkParameter)
    liChildParameters = New List(Of LOGIClinkParameter)
    Me.sName = sName
    Me.iGroupID = iGroupID
    Me.bACLGroup = bACLGroup
    Me.sParentGroupName = sParentGroupName
  End Sub

  ''' <summary>
  ''' Creates an unnamed group. The name stays empty so SetGroupName can assign it once later.
  ''' </summary>
  Public Sub New(ByVal iGroupID As Integer, ByVal sParentGroupName As String)
    liNodes = New List(Of LOGIClinkTreeNode)
    liParameters = New List(Of LOGIClinkParameter)
    liChildParameters = New List(Of LOGIClinkParameter)
    sName = String.Empty
    Me.iGroupID = iGroupID
    Me.sParentGroupName = sParentGroupName
  End Sub

  ''' <summary>
  ''' shows this parametergroup in a given panel
  ''' </summary>
  ''' <param name="paParameterPanel">panel to show</param>
  Public Sub ShowMyParameters(ByRef paParameterPanel As Panel)
    ' A zero size combined with Fill docking lets the parent's client area decide the size. The
    ' bottom padding leaves a gap under the last scrolled element.
    paParameterPanel.Size = New Size(0, 0)
    paParameterPanel.Dock = DockStyle.Fill
    paParameterPanel.BackColor = Color.FromArgb(255, 255, 192)
    paParameterPanel.BorderStyle = BorderStyle.None
    paParameterPanel.AutoScroll = True
    paParameterPanel.Padding = New Padding(0, 0, 0, 5)
    ' Select-view nodes get the grouped overview; other nodes get the header plus their own
    ' parameter panels. The final UpdateSelectAll sets the select-all state from the current
    ' selection and also attaches the select-all handler, which ShowHeader does not attach itself.
    If bSelectView Then
      BuildSelectedViewGroup(paParameterPanel)
    Else
      ShowHeader(paParameterPanel)
      ShowParameter(paParameterPanel)
      UpdateSelectAll(Nothing)
    End If
  End Sub

  ''' <summary>
  ''' Removes what ShowMyParameters, ShowAllMySubGroups or BuildSelectedViewGroup created. Each
  ''' handler is removed before disposal so a disposed node stops reacting to parameter events.
  ''' Fields are set to Nothing so the Is Nothing guards elsewhere skip them. The call recurses into
  ''' every child.
  ''' </summary>
  Public Sub DisposeMyParameters()
    'dispose header
    If elLabel IsNot Nothing Then
      elLabel.Dispose()
      elLabel = Nothing
    End If
    If btUpload IsNot Nothing Then
      RemoveHandler btUpload.Click, AddressOf btUpload_Click
      ' Clearing the tooltip text detaches it from the button before disposal. This relies on
      ' oToolTip having been created together with the buttons in ShowHeader.
      oToolTip.SetToolTip(btUpload, "")
      btUpload.Dispose()
      btUpload = Nothing
    End If
    If btDownload IsNot Nothing Then
      RemoveHandler btDownload.Click, AddressOf btDownload_Click
      oToolTip.SetToolTip(btDownload, "")
      btDownload.Dispose()
      btDownload = Nothing
    End If
    If btDelete IsNot Nothing Then
      RemoveHandler btDelete.Click, AddressOf btDelete_Click
      oToolTip.SetToolTip(btDelete, "")
      btDelete.Dispose()
      btDelete = Nothing
    End If
    If laSelectText IsNot Nothing Then
      laSelectText.Dispose()
      laSelectText = Nothing
    End If
    If laFilterText IsNot Nothing Then
      laFilterText.Dispose()
      laFilterText = Nothing
    End If
    If paSeparator IsNot Nothing Then
      paSeparator.Dispose()
      paSeparator = Nothing
    End If
    If cbSelectAll IsNot Nothing Then
      RemoveHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged
      ' Only the select-view list of group checkboxes is dropped here; the normal view never sets
      ' a Tag on this box.
      If cbSelectAll.Tag IsNot Nothing AndAlso cbSelectAll.Tag.GetType Is GetType(List(Of CheckBox)) Then
        cbSelectAll.Tag = Nothing
      End If
      cbSelectAll.Dispose()
      cbSelectAll = Nothing
    End If
    If cbFilterSelected IsNot Nothing Then
      RemoveHandler cbFilterSelected.CheckedChanged, AddressOf cbFilterSelected_CheckedChanged
      cbFilterSelected.Dispose()
      cbFilterSelected = Nothing
    End If
    'dispose all parameter
    For Each oPara As LOGIClinkParameter In LiUniqParameters
      RemoveHandler oPara._SelectedChange, AddressOf UpdateSelectAll
      RemoveHandler oPara._SelectedChange, AddressOf LLParameterUdpateGroupSelect_Change
      RemoveHandler oPara._ParameterHint, AddressOf ShowParameterHint
      RemoveHandler oPara._ShowScalingAndAllowedCharInfo, AddressOf ShowScalingAndAllowedCharInfo
      oPara.DisposeControlls()
    Next
    'dispose allparameter dictionary
    If dicParameters IsNot Nothing Then
      For Each oParaGroupKVP As KeyValuePair(Of String, List(Of LOGIClinkParameter)) In dicParameters
        For Each oPara As LOGIClinkParameter In oParaGroupKVP.Value
          RemoveHandler oPara._SelectedChange, AddressOf UpdateSelectAll
          RemoveHandler oPara._SelectedChange, AddressOf LLParameterUdpateGroupSelect_Change
          RemoveHandler oPara._ParameterHint, AddressOf ShowParameterHint
          RemoveHandler oPara._ShowScalingAndAllowedCharInfo, AddressOf ShowScalingAndAllowedCharInfo
          oPara.DisposeControlls()
        Next
      Next
      dicParameters = Nothing
    End If
    'disposechild nodes
    For Each oNode As LOGIClinkTreeNode In liNodes
      oNode.DisposeMyParameters()
    Next
    'dispose panel with all "groupboxes"
    If paParameterGroupView IsNot Nothing Then
      paParameterGroupView.Dispose()
      paParameterGroupView = Nothing
    End If
    'dispose tooltip
    If oToolTip IsNot Nothing Then
      oToolTip.Dispose()
      oToolTip = Nothing
    End If
  End Sub

#End Region

#Region "Public function with arguments"

  ''' <summary>
  ''' Searches the whole subtree, including this node itself. Children are checked before this node,
  ''' but since the result is only True or False the order does not change it. Example: root 1 has
  ''' children 2 and 3, and node 3 has child 7; ContainsID(7) on the root is True through child 3.
  ''' </summary>
  Public Function ContainsID(ByVal iSearchedID As Integer) As Boolean
    If liNodes IsNot Nothing AndAlso liNodes.Count > 0 Then
      For Each oNode As LOGIClinkTreeNode In liNodes
        If oNode.ContainsID(iSearchedID) Then
          Return True
        End If
      Next
    End If
    If iGroupID = iSearchedID Then
      Return True
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Returns Nothing early when the subtree lacks the ID. Otherwise it descends into the first
  ''' child whose subtree holds the ID, and every level repeats a subtree search. Example: root 1
  ''' &gt; 3 &gt; 7. GetNodeOverID(7) finds the root is not 7, child 2 fails ContainsID, child 3
  ''' succeeds, and the recursion in node 3 returns node 7.
  ''' </summary>
  Public Function GetNodeOverID(ByVal iSearchedID As Integer) As LOGIClinkTreeNode
    If Not ContainsID(iSearchedID) Then
      Return Nothing
    ElseIf iGroupID = iSearchedID Then
      Return Me
    End If
    If liNodes IsNot Nothing AndAlso liNodes.Count > 0 Then
      For Each oNode As LOGIClinkTreeNode In liNodes
        If oNode.ContainsID(iSearchedID) Then
          Return oNode.GetNodeOverID(iSearchedID)
        End If
      Next
    End If
    Return Nothing
  End Function

  ''' <summary>
  ''' add a child group
  ''' </summary>
  ''' <param name="sNodeName">groupname to add</param>
  ''' <returns>the added node, nothing if the ID already exists</returns>
  Public Function AddNodeToList(ByVal sNodeName As String, ByVal iGroupID As Integer, ByVal bACLGroup As Boolean, ByVal sParentGroupName As String) As LOGIClinkTreeNode
    Dim oNode As LOGIClinkTreeNode = Nothing
    ' The uniqueness check covers only this node and its descendants. When the ID is already
    ' there, nothing is added and the caller receives Nothing.
    If ContainsID(iGroupID) = False Then
      oNode = New LOGIClinkTreeNode(sNodeName, iGroupID, bACLGroup, sParentGroupName)
      liNodes.Add(oNode)
    End If
    Return oNode
  End Function
  ''' <summary>
  ''' Same as above for an unnamed group, which can later be named through SetGroupName.
  ''' </summary>
  Public Function AddNodeToList(ByVal iGroupID As Integer, ByVal sParentGroupName As String) As LOGIClinkTreeNode
    Dim oNode As LOGIClinkTreeNode = Nothing
    If ContainsID(iGroupID) = False Then
      oNode = New LOGIClinkTreeNode(iGroupID, sParentGroupName)
      liNodes.Add(oNode)
    End If
    Return oNode
  End Function

  ''' <summary>
  ''' add a parameter to the list
  ''' </summary>
  ''' <param name="oNewPara">paraeter to add</param>
  Public Sub AddParameterToList(ByVal oNewPara As LOGIClinkParameter)
    ' No duplicate check is made. The order of adding is the order in which ShowParameter stacks
    ' the panels.
    liParameters.Add(oNewPara)
  End Sub

  ''' <summary>
  ''' set the groupname
  ''' </summary>
  ''' <param name="sNewName">name to set</param>
  ''' <returns>true if changed</returns>
  Public Function SetGroupName(ByVal sNewName As String) As Boolean
    ' A name can be set once. A node that already has a non-empty name keeps it, and the call
    ' reports False.
    If Not sName = String.Empty Then
      Return False
    End If
    sName = sNewName
    Return True
  End Function

  Public Sub SetACLGroup(ByVal bACLGroup As Boolean)
    Me.bACLGroup = bACLGroup
  End Sub

  ''' <summary>
  ''' Must be called before ShowMyParameters, because the flag is read there to choose the select
  ''' view.
  ''' </summary>
  Public Sub SetNodeAsView()
    bSelectView = True
  End Sub

  ''' <summary>
  ''' Refresh entry for the owner after parameter selection changed outside this node. In the select
  ''' view, every group checkbox is recomputed from its parameters and then the select-all box;
  ''' otherwise the flat select-all logic runs.
  ''' </summary>
  Public Sub UpdateSelect()
    If bSelectView Then
      GroupSelectUpdateSelectAll(Nothing, True, False, True)
    Else
      UpdateSelectAll(Nothing)
    End If
  End Sub

#End Region

#Region "Private Functions"

  ''' <summary>
  ''' Builds the header row of the normal view. Upload sits at x 68, the name label spans x 98 to
  ''' 635, download is at 637 and delete at 677. The select-all label and box are at the left, and a
  ''' separator lies at y 45, just above where the parameter panels start at y 50. The select-all
  ''' handler is not attached here; UpdateSelectAll attaches it.
  ''' </summary>
  Private Sub ShowHeader(ByRef paParameterPanel As Panel)
    oToolTip = New ToolTip()
    'groupheader
    elLabel = New EnhancedLabel()
    elLabel._GradientMode = EnhancedLabel.GradientModeEnum.UpCenterDown
    elLabel._BorderStyle3D = Border3DStyle.Etched
    elLabel.Size = New System.Drawing.Size(537, 30)
    elLabel.Location = New System.Drawing.Point(98, 8)
    elLabel.Text = GroupName
    elLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    elLabel.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
    paParameterPanel.Controls.Add(elLabel)
    'upload button
    btUpload = New Button()
    btUpload.Size = New Size(29, 29)
    btUpload.Location = New Point(68, 8)
    btUpload.Text = ""
    btUpload.Image = My.Resources.export1
    btUpload.FlatStyle = FlatStyle.Flat
    btUpload.BackColor = Color.White
    AddHandler btUpload.Click, AddressOf btUpload_Click
    oToolTip.SetToolTip(btUpload, "Upload this panel")
    paParameterPanel.Controls.Add(btUpload)
    'download button
    btDownload = New Button()
    btDownload.Size = New Size(29, 29)
    btDownload.Location = New Point(637, 8)
    btDownload.Text = ""
    btDownload.Image = My.Resources.import2
    btDownload.FlatStyle = FlatStyle.Flat
    btDownload.BackColor = Color.White
    AddHandler btDownload.Click, AddressOf btDownload_Click
    oToolTip.SetToolTip(btDownload, "Download this panel")
    paParameterPanel.Controls.Add(btDownload)
    btDelete = New Button()
    btDelete.Size = New Size(29, 29)
    btDelete.Location = New Point(677, 8)
    btDelete.Text = ""
    btDelete.Image = My.Resources.delete2
    btDelete.FlatStyle = FlatStyle.Flat
    btDelete.BackColor = Color.White
    AddHandler btDelete.Click, AddressOf btDelete_Click
    oToolTip.SetToolTip(btDelete, "Delete from this panel")
    paParameterPanel.Controls.Add(btDelete)
    'select all label
    laSelectText = New Label()
    laSelectText.AutoSize = True
    laSelectText.TextAlign = ContentAlignment.MiddleLeft
    laSelectText.Location = New Point(5, 5)
    laSelectText.Text = "De-/Select" & vbCrLf & "all"
    paParameterPanel.Controls.Add(laSelectText)
    'select all checkbox
    cbSelectAll = New CheckBox()
    cbSelectAll.AutoSize = True
    cbSelectAll.Text = ""
    cbSelectAll.Location = New Point(45, 25)
    paParameterPanel.Controls.Add(cbSelectAll)
    ' Keeps the checkbox on top where it overlaps the two-line label placed in the same corner.
    cbSelectAll.BringToFront()
    'separator
    paSeparator = New Panel()
    paSeparator.BackColor = Color.DarkGray
    paSeparator.Size = New Size(60, 1)
    paSeparator.Location = New Point(5, 45)
    paParameterPanel.Controls.Add(paSeparator)
  End Sub

  ''' <summary>
  ''' Stacks the own visible parameter panels downward from y 50, each advancing by its PanelHeight.
  ''' Heights 40 and 60 give y 50 and 90, and the next panel would be at 150. Hidden panels are
  ''' still added but are neither positioned nor wired to events, so they take no space.
  ''' </summary>
  Private Sub ShowParameter(ByRef paParameterPanel As Panel)
    Dim iDis As Integer = 50
    For Each oPara As LOGIClinkParameter In liParameters
      Dim paFullPanel As Panel = oPara.FullPanel
      If paFullPanel.Visible Then
        paFullPanel.Location = New Point(0, iDis)
        iDis += oPara.PanelHeight
        AddHandler oPara._SelectedChange, AddressOf UpdateSelectAll
        AddHandler oPara._ParameterHint, AddressOf ShowParameterHint
        AddHandler oPara._ShowScalingAndAllowedCharInfo, AddressOf ShowScalingAndAllowedCharInfo
      End If
      paParameterPanel.Controls.Add(paFullPanel)
    Next
  End Sub

  ''' <summary>
  ''' Computes a tri-state summary over the visible parameters of LiUniqParameters. A mix gives
  ''' Indeterminate, all selected gives Checked, none selected gives Unchecked, and the buttons
  ''' follow. With three visible and two selected, the box turns Indeterminate and the buttons may
  ''' be enabled. With no visible parameter, neither flag is set and the state and buttons stay as
  ''' they were. The loop stops once both flags are known.
  ''' </summary>
  Private Sub UpdateSelectAll(ByVal sender As LOGIClinkParameter)
    Dim bChecked As Boolean = False
    Dim bUnchecked As Boolean = False
    If cbSelectAll IsNot Nothing Then
      For Each oPara As LOGIClinkParameter In LiUniqParameters
        If oPara.PanelVisible Then
          If oPara.Selected Then
            bChecked = True
          Else
            bUnchecked = True
          End If
        End If
        If bChecked AndAlso bUnchecked Then Exit For
      Next
      ' The handler is detached while the state is set, so this change made in code does not run
      ' cbSelectAll_CheckedChanged and push the selection back onto every parameter. Re-attaching
      ' it afterwards is also where the normal view first gets the handler.
      RemoveHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged
      If bChecked AndAlso bUnchecked Then
        cbSelectAll.CheckState = CheckState.Indeterminate
        EnableUpDownload(True)
      ElseIf bChecked Then
        cbSelectAll.CheckState = CheckState.Checked
        EnableUpDownload(True)
      ElseIf bUnchecked Then
        cbSelectAll.CheckState = CheckState.Unchecked
        EnableUpDownload(False)
      End If
      AddHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged
    End If
  End Sub

  ''' <summary>
  ''' Recursively collects parameter lists into the dictionary. Only nodes with own parameters add
  ''' an entry; pure groups contribute through their children. Each node passes Not SelectView to
  ''' its children, so below the direct children of the select-view root the keys become
  ''' sParentGroupName, a dot, then GroupName. Example: view root, child "Motor", grandchild "Speed"
  ''' built with parent name "Motor" give keys "Motor" and "Motor.Speed".
  ''' </summary>
  Private Sub GetAllParameters(ByRef dicAllParameters As Dictionary(Of String, List(Of LOGIClinkParameter)), ByVal bUseParentNameAlso As Boolean)
    Dim sName As String
    If bUseParentNameAlso Then
      sName = sParentGroupName & "." & GroupName
    Else
      sName = GroupName
    End If
    If liParameters.Count > 0 Then
      ' Duplicate keys are made unique by appending underscores: a second "Motor" becomes
      ' "Motor_", a third "Motor__". The node's own list object is stored, so the dictionary
      ' shares it.
      While dicAllParameters.ContainsKey(sName)
        sName = sName & "_"
      End While
      dicAllParameters.Add(sName, liParameters)
    End If
    If liNodes IsNot Nothing AndAlso liNodes.Count > 0 Then
      For Each oNodes As LOGIClinkTreeNode In liNodes
        oNodes.GetAllParameters(dicAllParameters, Not SelectView)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Builds the select view. A fixed header in Panel1 holds the title, select-all and the "show
  ''' only chosen" filter. Below it, a scrolling panel holds one auto-sized group box per dictionary
  ''' entry that has a visible parameter. The wiring forms a three-level chain: each parameter's Tag
  ''' points to its group checkbox, each group checkbox's Tag lists its parameters, and
  ''' cbSelectAll.Tag lists the group checkboxes.
  ''' </summary>
  Private Sub BuildSelectedViewGroup(ByRef paPanel As Panel)
    Dim oSplit As New SplitContainer()
    'get the parameter
    If dicParameters Is Nothing Then
      dicParameters = New Dictionary(Of String, List(Of LOGIClinkParameter))
      GetAllParameters(dicParameters, False)
    End If
    'fill split container
    oSplit.Dock = DockStyle.Fill
    oSplit.Orientation = Orientation.Horizontal
    oSplit.FixedPanel = FixedPanel.Panel1
    ' Fixes the header height at 46 pixels so it stays in place while only the inner group panel
    ' scrolls.
    oSplit.SplitterDistance = 46
    oSplit.IsSplitterFixed = True
    oSplit.Panel1.BackColor = Color.FromArgb(255, 255, 192)
    oSplit.Panel2.AutoScroll = False
    oSplit.SplitterWidth = 5
    oSplit.BackColor = Color.DarkGray
    'groupheader
    elLabel = New EnhancedLabel()
    elLabel._GradientMode = EnhancedLabel.GradientModeEnum.UpCenterDown
    elLabel._BorderStyle3D = Border3DStyle.Etched
    elLabel.Size = New System.Drawing.Size(537, 30)
    elLabel.Location = New System.Drawing.Point(98, 8)
    elLabel.Text = "Select Overview"
    elLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    elLabel.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
    oSplit.Panel1.Controls.Add(elLabel)
    'select all label
    laSelectText = New Label()
    laSelectText.AutoSize = True
    laSelectText.TextAlign = ContentAlignment.MiddleLeft
    laSelectText.Location = New Point(5, 5)
    laSelectText.Text = "De-/Select" & vbCrLf & "all"
    oSplit.Panel1.Controls.Add(laSelectText)
    'select all checkbox
    cbSelectAll = New CheckBox()
    cbSelectAll.AutoSize = True
    cbSelectAll.Text = ""
    cbSelectAll.Location = New Point(45, 25)
    ' Starts empty and is filled with each shown group's checkbox below. Its presence marks the
    ' select view for the other handlers.
    cbSelectAll.Tag = New List(Of CheckBox)
    AddHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged
    oSplit.Panel1.Controls.Add(cbSelectAll)
    cbSelectAll.BringToFront()
    'fitler label
    laFilterText = New Label()
    laFilterText.AutoSize = True
    laFilterText.TextAlign = ContentAlignment.MiddleRight
    laFilterText.Location = New Point(653, 5)
    laFilterText.Text = "Show only" & vbCrLf & "chosen"
    oSplit.Panel1.Controls.Add(laFilterText)
    'filter checkbox
    cbFilterSelected = New CheckBox()
    cbFilterSelected.AutoSize = True
    cbFilterSelected.Text = ""
    cbFilterSelected.Location = New Point(648, 25)
    cbFilterSelected.Tag = New List(Of CheckBox)
    AddHandler cbFilterSelected.CheckedChanged, AddressOf cbFilterSelected_CheckedChanged
    oSplit.Panel1.Controls.Add(cbFilterSelected)
    cbFilterSelected.BringToFront()
    'setup panel for  groups
    paParameterGroupView = New DoubleBufferPanel()
    paParameterGroupView.Size = New Size(0, 0)
    paParameterGroupView.Dock = DockStyle.Fill
    paParameterGroupView.BackColor = Color.FromArgb(255, 255, 192)
    paParameterGroupView.BorderStyle = BorderStyle.None
    paParameterGroupView.AutoScroll = True
    paParameterGroupView.Padding = New Padding(0, 5, 0, 5)
    'for all parametergroups add a groupbox
    Dim liTempGroups As New List(Of GroupBox)
    For Each oParaGroupKVP As KeyValuePair(Of String, List(Of LOGIClinkParameter)) In dicParameters
      ' Toggles with each visible parameter to alternate between the left column (x 10) and the
      ' right column (x 360).
      Dim bFirst As Boolean = False
      If oParaGroupKVP.Value IsNot Nothing AndAlso oParaGroupKVP.Value.Count > 0 Then
        Dim oNewGroup As New GroupBox()
        oNewGroup.Size = New Size(0, 0)
        ' The leading spaces leave room for the group checkbox placed at x 7 over the caption.
        oNewGroup.Text = "     " & oParaGroupKVP.Key
        oNewGroup.Dock = DockStyle.Top
        oNewGroup.AutoSize = True
        oNewGroup.Padding = New Padding(0, 5, 0, 0)
        'add a checkbox
        Dim cbSelectGroupParameter As New CheckBox()
        cbSelectGroupParameter.AutoSize = True
        cbSelectGroupParameter.Text = ""
        ' Filled below with the group's visible parameters only.
        cbSelectGroupParameter.Tag = New List(Of LOGIClinkParameter)
        cbSelectGroupParameter.Location = New Point(7, 0)
        AddHandler cbSelectGroupParameter.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange
        oNewGroup.Controls.Add(cbSelectGroupParameter)
        ' The group box Tag lets the filter read this group's selection state.
        oNewGroup.Tag = cbSelectGroupParameter
        cbSelectGroupParameter.BringToFront()
        Dim iY As Integer = 0
        Dim bHasVisibleParameter As Boolean = False
        For Each oPara As LOGIClinkParameter In oParaGroupKVP.Value
          Dim paSelectPanel As Panel = oPara.SelectPanel
          If paSelectPanel.Visible Then
            ' The row offset is computed before iY advances, so each pair shares a row. With a
            ' panel height of 25, the panels land at (10,20), (360,20), (10,45) and (360,45).
            Dim iX As Integer = iY * paSelectPanel.Size.Height + 20
            bHasVisibleParameter = True
            If bFirst Then
              iY += 1
              'build panel with two parameter in one line
              paSelectPanel.Location = New Point(360, iX)
            Else
              paSelectPanel.Location = New Point(10, iX)  'build panel with one parameter per line
            End If
            ' Only visible parameters join the group list and get the back-reference, so hidden
            ' ones neither affect the tri-state nor receive group clicks.
            CType(cbSelectGroupParameter.Tag, List(Of LOGIClinkParameter)).Add(oPara)
            oPara.Tag = cbSelectGroupParameter
            AddHandler oPara._SelectedChange, AddressOf LLParameterUdpateGroupSelect_Change
            bFirst = Not bFirst
          End If
          oNewGroup.Controls.Add(paSelectPanel)
        Next
        ' Sets the initial group state from the current selection. cbGroup is given so no sender
        ' is needed, and the select-all update is left to the final call below.
        LLParameterUdpateGroupSelect(Nothing, cbSelectGroupParameter)
        ' A group without any visible parameter is neither shown nor registered with select-all.
        If bHasVisibleParameter Then
          ' Inserting at the front reverses the collection order before the boxes are added with
          ' DockStyle.Top, whose stacking depends on the order in which they are added.
          liTempGroups.Insert(0, oNewGroup)
          CType(cbSelectAll.Tag, List(Of CheckBox)).Add(cbSelectGroupParameter)
        End If

      End If
    Next
    For Each oGroup As GroupBox In liTempGroups
      paParameterGroupView.Controls.Add(oGroup)
    Next
    'add to split then panel
    oSplit.Panel2.Controls.Add(paParameterGroupView)
    paPanel.Controls.Add(oSplit)
    'update selection
    GroupSelectUpdateSelectAll(Nothing, True, False, False)
  End Sub

  ''' <summary>
  ''' The mode is chosen by the Tag. In the normal view, the clicked state is applied to every
  ''' visible parameter and to the buttons. In the select view, each group checkbox gets the same
  ''' state and its parameters follow through the children step of GroupSelectUpdateSelectAll. The
  ''' group handler is detached meanwhile so no group recomputes select-all part way through the
  ''' loop.
  ''' </summary>
  Private Sub cbSelectAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
    If cbSelectAll.Tag Is Nothing Then
      Dim bSelect As Boolean = CType(sender, CheckBox).Checked
      For Each oPara As LOGIClinkParameter In LiUniqParameters
        If oPara.PanelVisible Then
          oPara.SetSelectedCheckBox(bSelect)
        End If
      Next
      EnableUpDownload(bSelect)
    ElseIf cbSelectAll.Tag IsNot Nothing AndAlso cbSelectAll.Tag.GetType Is GetType(List(Of CheckBox)) Then
      For Each cbGroupSelect As CheckBox In CType(cbSelectAll.Tag, List(Of CheckBox))
        RemoveHandler cbGroupSelect.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange
        cbGroupSelect.Checked = cbSelectAll.Checked
        GroupSelectUpdateSelectAll(cbGroupSelect, False, True, False)
        AddHandler cbGroupSelect.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange
      Next
    End If
  End Sub

  ''' <summary>
  ''' While the filter is ticked, group boxes whose checkbox is Unchecked are hidden; Checked and
  ''' Indeterminate groups stay. Unticking shows every group again. Layout is suspended so the
  ''' docked boxes reflow once. Visibility is evaluated only when the filter box itself changes.
  ''' </summary>
  Private Sub cbFilterSelected_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
    Dim bChecked As Boolean = cbFilterSelected.Checked
    If paParameterGroupView.Controls.Count >= 1 Then
      paParameterGroupView.SuspendLayout()
      For Each oOb As Object In paParameterGroupView.Controls
        ' The type check keeps any non-group control out of the cast.
        If oOb.GetType Is GetType(GroupBox) Then
          Dim oGr As GroupBox = CType(oOb, GroupBox)
          If bChecked Then
            If oGr.Tag.GetType Is GetType(CheckBox) Then
              If CType(oGr.Tag, CheckBox).CheckState = CheckState.Unchecked Then
                oGr.Visible = False
              End If
            End If
          Else
            oGr.Visible = True
          End If
        End If
      Next
      paParameterGroupView.ResumeLayout()
    End If
  End Sub

  ''' <summary>
  ''' Handles a user click on a group checkbox: recompute select-all, then push the group's state to
  ''' its parameters.
  ''' </summary>
  Private Sub cbGroupSelectUpdateSelectAll_CheckChange(ByVal sender As Object, ByVal e As EventArgs)
    GroupSelectUpdateSelectAll(sender, True, True, False)
  End Sub

  ''' <summary>
  ''' Central select-view sync; the flags choose which steps run, in this order. bUpdateGroups
  ''' without bUpdateChildren recomputes every group checkbox from its visible parameters.
  ''' bUpdateGroup recomputes select-all from the group checkboxes. bUpdateChildren without
  ''' bUpdateGroups pushes the sender group's Checked to its parameters. UpdateSelect runs steps one
  ''' and two; the build end and LLParameterUdpateGroupSelect run step two; select-all clicks run
  ''' step three; group clicks run two and three.
  ''' </summary>
  Private Sub GroupSelectUpdateSelectAll(ByVal sender As Object, Optional ByVal bUpdateGroup As Boolean = True, Optional ByVal bUpdateChildren As Boolean = False, Optional ByVal bUpdateGroups As Boolean = False)
    Dim bChecked As Boolean = False
    Dim bUnchecked As Boolean = False
    Dim bIndeterminate As Boolean = False
    Dim liAllCheckbox As List(Of CheckBox) = Nothing
    If bUpdateChildren = False AndAlso bUpdateGroups Then
      If liAllCheckbox Is Nothing Then
        ' Without the select-view list of group checkboxes, the method returns before any later
        ' step.
        If cbSelectAll Is Nothing OrElse cbSelectAll.Tag Is Nothing OrElse cbSelectAll.Tag.GetType IsNot GetType(List(Of CheckBox)) Then
          Return
        Else
          liAllCheckbox = CType(cbSelectAll.Tag, List(Of CheckBox))
        End If
      End If
      If liAllCheckbox Is Nothing OrElse liAllCheckbox.Count = 0 Then
        Return
      End If
      For Each cb As CheckBox In liAllCheckbox
        If cb.Tag Is Nothing OrElse cb.Tag.GetType IsNot GetType(List(Of LOGIClinkParameter)) Then
          Continue For
        Else
          Dim liParameter As List(Of LOGIClinkParameter) = CType(cb.Tag, List(Of LOGIClinkParameter))
          Dim bGroupChecked As Boolean = False
          Dim bGroupUnchecked As Boolean = False
          For Each oPara As LOGIClinkParameter In liParameter
            If oPara.PanelVisible Then
              If oPara.Selected Then
                bGroupChecked = True
              Else
                bGroupUnchecked = True
              End If
            End If
            If bGroupChecked AndAlso bGroupUnchecked Then Exit For
          Next
          ' Setting the state must not fire the group click handler, which would push the state
          ' back onto the parameters.
          RemoveHandler cb.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange
          If bGroupChecked AndAlso bGroupUnchecked Then
            cb.CheckState = CheckState.Indeterminate
          ElseIf bGroupChecked Then
            cb.CheckState = CheckState.Checked
          ElseIf bGroupUnchecked Then
            cb.CheckState = CheckState.Unchecked
          End If
          AddHandler cb.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange
        End If
      Next
    End If
    If bUpdateGroup Then
      If liAllCheckbox Is Nothing Then
        If cbSelectAll Is Nothing OrElse cbSelectAll.Tag Is Nothing OrElse cbSelectAll.Tag.GetType IsNot GetType(List(Of CheckBox)) Then
          Return
        Else
          liAllCheckbox = CType(cbSelectAll.Tag, List(Of CheckBox))
        End If
      End If
      ' Any Indeterminate group, or a mix of Checked and Unchecked, ends the scan and makes
      ' select-all Indeterminate. Example: groups Checked, Checked, Unchecked give Indeterminate
      ' with the buttons enabled, while all Unchecked gives Unchecked and disables them. An empty
      ' list sets nothing.
      For Each cb As CheckBox In liAllCheckbox
        If cb.CheckState = CheckState.Checked Then
          bChecked = True
        ElseIf cb.CheckState = CheckState.Unchecked Then
          bUnchecked = True
        Else
          bIndeterminate = True
        End If
        If bChecked AndAlso bUnchecked Then Exit For
        If bIndeterminate Then Exit For
      Next
      RemoveHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged
      If bUnchecked AndAlso bChecked OrElse bIndeterminate Then
        cbSelectAll.CheckState = CheckState.Indeterminate
        EnableUpDownload(True)
      ElseIf bUnchecked AndAlso bChecked = False AndAlso bIndeterminate = False Then
        cbSelectAll.CheckState = CheckState.Unchecked
        EnableUpDownload(False)
      ElseIf bChecked AndAlso bUnchecked = False AndAlso bIndeterminate = False Then
        cbSelectAll.CheckState = CheckState.Checked
        EnableUpDownload(True)
      End If
      AddHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged
    End If
    ' Each parameter's group handler is detached while its checkbox is set, so the group checkbox
    ' is not recomputed once per parameter during the push.
    If bUpdateChildren AndAlso bUpdateGroups = False AndAlso sender IsNot Nothing AndAlso sender.GetType Is GetType(CheckBox) Then
      Dim cbSelecter As CheckBox = CType(sender, CheckBox)
      If cbSelecter.Tag IsNot Nothing AndAlso cbSelecter.Tag.GetType Is GetType(List(Of LOGIClinkParameter)) Then
        Dim liParameter As List(Of LOGIClinkParameter) = CType(cbSelecter.Tag, List(Of LOGIClinkParameter))
        For Each oPara As LOGIClinkParameter In liParameter
          RemoveHandler oPara._SelectedChange, AddressOf LLParameterUdpateGroupSelect_Change
          oPara.SetSelectedCheckBox(cbSelecter.Checked)
          AddHandler oPara._SelectedChange, AddressOf LLParameterUdpateGroupSelect_Change
        Next
      End If
    End If
  End Sub

  ''' <summary>
  ''' A parameter's selection changed in the select view: update that parameter's group checkbox,
  ''' then select-all.
  ''' </summary>
  Private Sub LLParameterUdpateGroupSelect_Change(ByVal sender As LOGIClinkParameter)
    LLParameterUdpateGroupSelect(sender, Nothing, True)
  End Sub

  ''' <summary>
  ''' Finds the group checkbox from the argument, or else from the parameter's Tag back-reference,
  ''' and returns when neither exists. It then applies the same tri-state rule as UpdateSelectAll to
  ''' the group's visible parameters; a group with two visible parameters, one selected, becomes
  ''' Indeterminate. With bUpdateGroupBox set, select-all is recomputed while this group's handler
  ''' is still detached.
  ''' </summary>
  Private Sub LLParameterUdpateGroupSelect(ByVal sender As LOGIClinkParameter, Optional ByVal cbGroup As CheckBox = Nothing, Optional ByVal bUpdateGroupBox As Boolean = False)
    Dim cbCurrentGroup As CheckBox
    If cbGroup Is Nothing Then
      If sender IsNot Nothing AndAlso sender.Tag IsNot Nothing AndAlso sender.Tag.GetType Is GetType(CheckBox) Then
        cbCurrentGroup = CType(sender.Tag, CheckBox)
      Else
        Return
      End If
    Else
      cbCurrentGroup = cbGroup
    End If
    ' The Tag is expected to hold this group's parameter list, as set in BuildSelectedViewGroup.
    Dim liParameter As List(Of LOGIClinkParameter) = CType(cbCurrentGroup.Tag, List(Of LOGIClinkParameter))
    Dim bChecked As Boolean = False
    Dim bUnchecked As Boolean = False
    For Each oPara As LOGIClinkParameter In liParameter
      If oPara.PanelVisible Then
        If oPara.Selected Then
          bChecked = True
        Else
          bUnchecked = True
        End If
      End If
      If bChecked AndAlso bUnchecked Then Exit For
    Next
    RemoveHandler cbCurrentGroup.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange
    If bChecked AndAlso bUnchecked Then
      cbCurrentGroup.CheckState = CheckState.Indeterminate
    ElseIf bChecked Then
      cbCurrentGroup.CheckState = CheckState.Checked
    ElseIf bUnchecked Then
      cbCurrentGroup.CheckState = CheckState.Unchecked
    End If
    If bUpdateGroupBox Then GroupSelectUpdateSelectAll(cbCurrentGroup)
    AddHandler cbCurrentGroup.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange
  End Sub

  ''' <summary>
  ''' Forwards a parameter's hint to the form unchanged.
  ''' </summary>
  Private Sub ShowParameterHint(ByVal sHint As String)
    RaiseEvent _ShowParameterHint(sHint)
  End Sub

  ''' <summary>
  ''' Turns a parameter's character limits into a short text for the info box. Hex strings get a
  ''' fixed text, a bound of -1 gives an empty string, and 32 to 255 gives "All characters". Any
  ''' other range is summarised as digit, upper-case and lower-case sub-ranges followed by the other
  ''' characters in code order. Example: 48 to 90 gives 0-9, then :;&lt;=&gt;?@ as extras, then A-Z,
  ''' so the text is "Allowed:0-9,A-Z,:;&lt;=&gt;?@".
  ''' </summary>
  Private Sub ShowScalingAndAllowedCharInfo(ByVal sFactor As String, ByVal bHexString As Boolean, ByVal iMinChar As Integer, ByVal iMaxChar As Integer)
    Dim sAllowedChar As String
    Dim sbAllowedChar As New StringBuilder
    If bHexString Then
      sbAllowedChar.Append("Allowed:0-9, A-F")
    ElseIf iMinChar = -1 OrElse iMaxChar = -1 Then
      ' Setting the builder to Nothing signals the empty text to the code below.
      sbAllowedChar = Nothing
    Else
      sbAllowedChar.Append("Allowed:")
      If iMinChar = 32 AndAlso iMaxChar = 255 Then
        sbAllowedChar.Append("All characters")
      Else
        Dim sID_From As String = Nothing
        Dim sID_To As String = Nothing
        Dim sIU_From As String = Nothing
        Dim sIU_To As String = Nothing
        Dim sil_From As String = Nothing
        Dim sil_To As String = Nothing
        Dim sbSC As New StringBuilder
        ' Each class keeps only the first and last character met, so 65 to 70 reports A-F. Spaces
        ' are left out of the extras.
        For i As Integer = iMinChar To iMaxChar
          If &H30 <= i AndAlso i <= &H39 Then 'numbers 0-9
            If sID_From Is Nothing Then
              sID_From = Chr(i)
            End If
            sID_To = Chr(i)
          ElseIf &H41 <= i AndAlso i <= &H5A Then 'uppercase A-Z
            If sIU_From Is Nothing Then
              sIU_From = Chr(i)
            End If
            sIU_To = Chr(i)
          ElseIf &H61 <= i AndAlso i <= &H7A Then 'lowercase a-z
            If sil_From Is Nothing Then
              sil_From = Chr(i)
            End If
            sil_To = Chr(i)
          Else
            Dim cCharacter As Char = Chr(i)
            Dim sCharacter As String = cCharacter.ToString
            If Not sCharacter.Equals(" ") Then
              sbSC.Append(sCharacter)
            End If
          End If
        Next
        If sID_From IsNot Nothing AndAlso sID_To IsNot Nothing Then
          sbAllowedChar.Append(sID_From)
          sbAllowedChar.Append("-")
          sbAllowedChar.Append(sID_To)
          sbAllowedChar.Append(",")
        End If
        If sIU_From IsNot Nothing AndAlso sIU_To IsNot Nothing Then
          sbAllowedChar.Append(sIU_From)
          sbAllowedChar.Append("-")
          sbAllowedChar.Append(sIU_To)
          sbAllowedChar.Append(",")
        End If
        If sil_From IsNot Nothing AndAlso sil_To IsNot Nothing Then
          sbAllowedChar.Append(sil_From)
          sbAllowedChar.Append("-")
          sbAllowedChar.Append(sil_To)
          sbAllowedChar.Append(",")
        End If
        ' Without extras, the comma after the last sub-range is removed, so 48 to 57 gives
        ' "Allowed:0-9".
        If sbSC.Length <> 0 Then
          sbAllowedChar.Append(sbSC.ToString)
        Else
          sbAllowedChar.Remove(sbAllowedChar.Length - 1, 1)
        End If
      End If
    End If
    If sbAllowedChar IsNot Nothing Then
      sAllowedChar = sbAllowedChar.ToString
    Else
      sAllowedChar = ""
    End If
    RaiseEvent _ShowScalingAndAllowedCharInfo(sFactor, sAllowedChar)
  End Sub

  ''' <summary>
  ''' Collects the UUIDs of every selected parameter in LiUniqParameters, hidden ones included, and
  ''' raises them with this node. The handler of the event decides what happens with them. Download
  ''' and delete collect in the same way.
  ''' </summary>
  Private Sub btUpload_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim liSelectedParameter As New List(Of Integer)
    For Each oPara As LOGIClinkParameter In LiUniqParameters
      If oPara.Selected Then
        liSelectedParameter.Add(oPara.UUID)
      End If
    Next
    RaiseEvent _UpLoadParameters(Me, liSelectedParameter)
  End Sub

  ''' <summary>
  ''' Same collection as upload, raised as _DownloadParameters.
  ''' </summary>
  Private Sub btDownload_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim liSelectedParameter As New List(Of Integer)
    For Each oPara As LOGIClinkParameter In LiUniqParameters
      If oPara.Selected Then
        liSelectedParameter.Add(oPara.UUID)
      End If
    Next
    RaiseEvent _DownloadParameters(Me, liSelectedParameter)
  End Sub

  ''' <summary>
  ''' Same collection as upload, raised as _DeleteParameters.
  ''' </summary>
  Private Sub btDelete_Click(ByVal sender As Object, ByVal e As EventArgs)
    Dim liSelectedParameter As New List(Of Integer)
    For Each oPara As LOGIClinkParameter In LiUniqParameters
      If oPara.Selected Then
        liSelectedParameter.Add(oPara.UUID)
      End If
    Next
    RaiseEvent _DeleteParameters(Me, liSelectedParameter)
  End Sub

  ''' <summary>
  ''' Each button is enabled only when a selection exists, the connection flag is set and EnableGUI
  ''' has passed True. The request is stored whatever the connection and GUI state, so EnableGUI can
  ''' apply it again. Without header buttons, as in the select view, the method returns before
  ''' storing anything.
  ''' </summary>
  Private Sub EnableUpDownload(ByVal bEnable As Boolean)
    If btUpload Is Nothing OrElse btDownload Is Nothing OrElse btDelete Is Nothing Then Return
    btUpload.Enabled = bEnable AndAlso bLogicLinkConnected AndAlso bLockGUI
    btDownload.Enabled = bEnable AndAlso bLogicLinkConnected AndAlso bLockGUI
    btDelete.Enabled = bEnable AndAlso bLogicLinkConnected AndAlso bLockGUI
    bEnableButtons = bEnable

  End Sub

  ''' <summary>
  ''' Changing the lock flag applies the last selection request again, so the buttons update without
  ''' recomputing the selection.
  ''' </summary>
  Public Sub EnableGUI(ByVal bEnable As Boolean)
    bLockGUI = bEnable
    EnableUpDownload(bEnableButtons)
  End Sub

  ''' <summary>
  ''' Normal view for a pure group: the header, then for each child a caption label at x 147
  ''' followed by that child's parameter panels, stacked as in ShowParameter, with a 10-pixel gap
  ''' after each child. Example: one child with panels 40 and 60 high puts the caption at 50, the
  ''' panels at 80 and 120, and the next caption at 190. All children's parameters, hidden ones too,
  ''' go into liChildParameters so select-all and the buttons treat them as this node's.
  ''' </summary>
  Public Sub ShowAllMySubGroups(ByRef paParameterPanel As Panel)
    If liNodes IsNot Nothing OrElse liNodes.Count <> 0 Then
      paParameterPanel.Size = New Size(0, 0)
      paParameterPanel.Dock = DockStyle.Fill
      paParameterPanel.BackColor = Color.FromArgb(255, 255, 192)
      paParameterPanel.BorderStyle = BorderStyle.None
      paParameterPanel.AutoScroll = True
      paParameterPanel.Padding = New Padding(0, 0, 0, 5)
      ShowHeader(paParameterPanel)
      Dim iDis As Integer = 50
      liChildParameters = New List(Of LOGIClinkParameter)
      For Each oNode As LOGIClinkTreeNode In liNodes
        elLabel = New EnhancedLabel()
        elLabel._GradientMode = EnhancedLabel.GradientModeEnum.UpCenterDown
        elLabel._BorderStyle3D = Border3DStyle.Etched
        elLabel.Size = New System.Drawing.Size(473, 30)
        elLabel.Location = New System.Drawing.Point(147, iDis)
        elLabel.Text = oNode.GroupName
        elLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        elLabel.Font = New Font("Microsoft Sans Serif", 8.0, FontStyle.Bold)
        paParameterPanel.Controls.Add(elLabel)
        iDis += 30
        For Each oPara As LOGIClinkParameter In oNode.liParameters
          Dim paFullPanel As Panel = oPara.FullPanel
          liChildParameters.Add(oPara)
          If paFullPanel.Visible Then
            paFullPanel.Location = New Point(0, iDis)
            iDis += oPara.PanelHeight
            AddHandler oPara._SelectedChange, AddressOf UpdateSelectAll
            AddHandler oPara._ParameterHint, AddressOf ShowParameterHint
            AddHandler oPara._ShowScalingAndAllowedCharInfo, AddressOf ShowScalingAndAllowedCharInfo
          End If
          paParameterPanel.Controls.Add(paFullPanel)
        Next
        iDis += 10
      Next
      ' Sets select-all from the gathered parameters and attaches its handler, as ShowMyParameters
      ' does.
      UpdateSelectAll(Nothing)
    End If
  End Sub

  ''' <summary>
  ''' Stores the connection flag and re-evaluates select-all, which applies button enabling again
  ''' whenever a selection state can be derived.
  ''' </summary>
  Public Sub UpdateLogicLinkConnected(ByVal bConnected As Boolean)
    bLogicLinkConnected = bConnected
    UpdateSelectAll(Nothing)
  End Sub

#End Region

End Class

End Namespace
