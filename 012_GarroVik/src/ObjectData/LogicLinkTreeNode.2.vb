' Represents one group in a tree of parameter groups, where each node holds its own parameters and
' child nodes, and renders them as WinForms controls into a panel supplied by the caller. A normal
' node draws a header with select-all, upload and download controls above its own stacked
' parameter panels. A node marked as a select view instead collects the parameters of its whole
' subtree into group boxes, each with a tri-state checkbox under one master checkbox. The tree is
' built first through the add and set methods, then ShowMyParameters renders it, and
' DisposeMyParameters releases the controls and handlers before the next rendering. Validation
' results, allowed-character hints and upload or download requests are passed on to the owner as
' events.
Imports System.Text

Imports Garrovik.UserControls

Namespace ObjectData

Public Class LogicLinkTreeNode

    Private sName As String
    Private sParentGroupName As String
    Private iGroupID As Integer

    ''' <summary>
    ''' Cache of every parameter list in this node's subtree, keyed by group name. It is filled on
    ''' the first select-view build and cleared by DisposeMyParameters so that the next build
    ''' collects it again.
    ''' </summary>
    Private dicParameters As Dictionary(Of String, List(Of LogicLinkParameter)) = Nothing
    Private liNodes As List(Of LogicLinkTreeNode)
    Private liParameters As List(Of LogicLinkParameter)
    Private bSelectView As Boolean = False
    Private bACLGroup As Boolean = False
    Public bValid As Boolean = True
    ''' <summary>
    ''' Names reported invalid through ValidInformation. ShowParameter resets it to a new list on
    ''' each rendering, and the download button is enabled only while it is empty.
    ''' </summary>
    Private liInvalidControl As List(Of String)

    Private elLabel As EnhancedLabel
    Private laSelectText As Label
    Private paSeparator As Panel
    Private btUpload As Button
    Private btDownload As Button
    ''' <summary>
    ''' Its Tag tells the checkbox handlers which view built it. Tag stays Nothing in the normal
    ''' view; in the select view it holds the list of group checkboxes.
    ''' </summary>
    Private cbSelectAll As New CheckBox

    Public Event _ValidUpdate(ByVal bValid As Boolean)
    Public Event _ShowAllowedChars(ByVal bShowInfo As Boolean, ByVal sInfo As String)
    ''' <summary>
    ''' Carries the UUIDs of the selected parameters of this node only. A list with no entries is
    ''' raised when nothing qualifies.
    ''' </summary>
    Public Event _UpLoadParameters(ByVal liSelectedParameter As List(Of Integer))
    Public Event _DownloadParameters(ByVal liSelectedParameter As List(Of Integer))


#Region "properties"

    Public ReadOnly Property GroupName As String
        Get
            GroupName = sName
        End Get
    End Property

    Public ReadOnly Property GroupID As Integer
        Get
            GroupID = iGroupID
        End Get
    End Property

    Public ReadOnly Property Nodes As List(Of LogicLinkTreeNode)
        Get
            Nodes = liNodes
        End Get
    End Property

    Public ReadOnly Property GroupElement As Boolean
        Get
            ' True only when this node has no parameters of its own and at least one child node.
            GroupElement = (liParameters Is Nothing OrElse liParameters.Count = 0) AndAlso (liNodes IsNot Nothing AndAlso liNodes.Count > 0)
        End Get
    End Property

    Public ReadOnly Property MixedElement As Boolean
        Get
            MixedElement = (liParameters Is Nothing OrElse liParameters.Count > 0) AndAlso (liNodes IsNot Nothing AndAlso liNodes.Count > 0)
        End Get
    End Property

    Public ReadOnly Property SelectView As Boolean
        Get
            SelectView = bSelectView
        End Get
    End Property

    Public ReadOnly Property ACL_Group As Boolean
        Get
            ACL_Group = bACLGroup
        End Get
    End Property


    Public ReadOnly Property IsVisible As Boolean
        Get
            Dim bVisible As Boolean = False

            ' This returns False only when the node has neither parameters nor child nodes.
            ' Otherwise the node is visible if any parameter's Active_ACL_Layer is not
            ' None, or if any child node is visible, checked recursively.
            If liParameters Is Nothing OrElse liParameters.Count < 1 Then
                If liNodes Is Nothing OrElse liNodes.Count < 1 Then
                    Return False
                End If
            End If

            For Each oPara As LogicLinkParameter In liParameters
                If oPara.Active_ACL_Layer <> enACL_Layout.None Then
                    bVisible = True
                End If
            Next

            For Each oNode As LogicLinkTreeNode In liNodes
                If oNode.IsVisible Then
                    bVisible = True
                End If
            Next

            Return bVisible
        End Get
    End Property


    ''' <summary>
    ''' True when no parameter has reported itself invalid since the last ShowParameter, or before
    ''' any rendering at all.
    ''' </summary>
    Public ReadOnly Property ValidPanel As Boolean
        Get
            ValidPanel = (liInvalidControl Is Nothing OrElse liInvalidControl.Count = 0)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Both constructors create empty lists, so liNodes and liParameters are never Nothing for
    ''' nodes built here.
    ''' </summary>
    Public Sub New(ByVal sName As String, ByVal iGroupID As Integer, ByVal bACLGroup As Boolean, ByVal sParentGroupName As String)
        Me.sName = sName
        Me.iGroupID = iGroupID
        Me.bACLGroup = bACLGroup
        Me.sParentGroupName = sParentGroupName
        liNodes = New List(Of LogicLinkTreeNode)
        liParameters = New List(Of LogicLinkParameter)
    End Sub


    ''' <summary>
    ''' The name starts empty, which is the one state in which SetGroupName accepts a new name.
    ''' </summary>
    Public Sub New(ByVal iGroupID As Integer, ByVal sParentGroupName As String)
        Me.sName = String.Empty
        Me.iGroupID = iGroupID
        Me.sParentGroupName = sParentGroupName
        liNodes = New List(Of LogicLinkTreeNode)
        liParameters = New List(Of LogicLinkParameter)
    End Sub


#Region "Parameter"

    ''' <summary>
    ''' The panel is reset to fill its parent with scrolling before either layout is added to it.
    ''' The select view replaces the whole content with a split container. The normal view needs
    ''' UpdateSelectAll after ShowHeader, because UpdateSelectAll is the first call that attaches
    ''' the select-all CheckedChanged handler there.
    ''' </summary>
    Public Sub ShowMyParameters(ByRef paParameterPanel As Panel, Optional ByVal bShowAll As Boolean = False)
        paParameterPanel.Size = New Size(0, 0)
        paParameterPanel.Dock = DockStyle.Fill
        paParameterPanel.BackColor = Color.FromArgb(255, 255, 192)
        paParameterPanel.BorderStyle = BorderStyle.None
        paParameterPanel.AutoScroll = True
        paParameterPanel.Padding = New Padding(0, 0, 0, 5)


        If bSelectView Then
            BuildSelectedViewGroup(paParameterPanel, bShowAll)
        Else

            ShowHeader(paParameterPanel)
            ShowParameter(paParameterPanel, bShowAll)
            UpdateSelectAll(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Disposes every control this node created, detaches the parameter events it subscribed to,
    ''' and then recurses into the children. After this call cbSelectAll is Nothing, so
    ''' UpdateSelectAll and the handlers that test it do nothing until a rebuild.
    ''' </summary>
    Public Sub DisposeMyParameters()
        If elLabel IsNot Nothing Then
            elLabel.Dispose()
            elLabel = Nothing
        End If

        If btUpload IsNot Nothing Then
            RemoveHandler btUpload.Click, AddressOf btUpload_Click
            btUpload.Dispose()
            btUpload = Nothing
        End If

        If btDownload IsNot Nothing Then
            RemoveHandler btDownload.Click, AddressOf btDownload_Click
            btDownload.Dispose()
            btDownload = Nothing
        End If

        If laSelectText IsNot Nothing Then
            laSelectText.Dispose()
            laSelectText = Nothing
        End If

        If paSeparator IsNot Nothing Then
            paSeparator.Dispose()
            paSeparator = Nothing
        End If

        ' In the select view the master's Tag owns the group checkboxes, so those are disposed
        ' here as well.
        If cbSelectAll IsNot Nothing Then
            RemoveHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged
            If cbSelectAll.Tag IsNot Nothing Then
                If cbSelectAll.Tag.GetType() Is GetType(List(Of CheckBox)) Then
                    For Each cb As CheckBox In DirectCast(cbSelectAll.Tag, List(Of CheckBox))
                        cb.Dispose()
                    Next
                    cbSelectAll.Tag = Nothing
                End If
            End If
            cbSelectAll.Dispose()
            cbSelectAll = Nothing
        End If

        ' RemoveHandler on a delegate that was never added is a no-op in VB. Because of that, this
        ' node's parameters can be detached both here and again below, where the cached dictionary
        ' holds this same list.
        For Each oParameter As LogicLinkParameter In liParameters
            With oParameter
                RemoveHandler ._SelectedChange, AddressOf UpdateSelectAll
                RemoveHandler ._SelectedChange, AddressOf LLParameterUdpateGrouSelect_Change
                RemoveHandler ._ValidUpdate, AddressOf ValidInformation
                RemoveHandler ._ShowAllowedChars, AddressOf ShowAllowedChars
                .DisposeControlls()
            End With
        Next

        If dicParameters IsNot Nothing Then
            For Each kvPara As KeyValuePair(Of String, List(Of LogicLinkParameter)) In dicParameters
                For Each oParameter As LogicLinkParameter In kvPara.Value
                    With oParameter
                        RemoveHandler ._SelectedChange, AddressOf UpdateSelectAll
                        RemoveHandler ._SelectedChange, AddressOf LLParameterUdpateGrouSelect_Change
                        RemoveHandler ._ValidUpdate, AddressOf ValidInformation
                        RemoveHandler ._ShowAllowedChars, AddressOf ShowAllowedChars
                        .DisposeControlls()
                    End With
                Next
            Next
            ' Dropping the cache forces BuildSelectedViewGroup to gather the subtree again, which
            ' picks up any nodes or parameters added in the meantime.
            dicParameters = Nothing
        End If

        For Each oNode As LogicLinkTreeNode In liNodes
            oNode.DisposeMyParameters()
        Next
    End Sub

    ''' <summary>
    ''' Skips the header completely for nodes with no own parameters. btDownload therefore exists
    ''' only when there are parameters, and ValidInformation relies on that.
    ''' </summary>
    Private Sub ShowHeader(ByRef paParameterPanel As Panel)
        If liParameters Is Nothing OrElse liParameters.Count < 1 Then Exit Sub

        elLabel = New EnhancedLabel()
        elLabel._GradientMode = EnhancedLabel.GradientModeEnum.HorizontalCenter
        elLabel._BorderStyle3D = Border3DStyle.Etched
        elLabel.Size = New Size(395, 30)
        elLabel.Location = New Point(100, 8)
        elLabel.Text = GroupName
        elLabel.TextAlign = ContentAlignment.MiddleCenter
        elLabel.Font = New Font("Microsoft Sans Serif", 9.75!, FontStyle.Bold)
        paParameterPanel.Controls.Add(elLabel)

        btUpload = New Button()
        btUpload.Size = New Size(29, 29)
        btUpload.Location = New Point(70, 8)
        btUpload.Text = ""
        btUpload.Image = My.Resources.export1
        btUpload.FlatStyle = FlatStyle.Flat
        btUpload.BackColor = Color.White

        AddHandler btUpload.Click, AddressOf btUpload_Click
        paParameterPanel.Controls.Add(btUpload)

        btDownload = New Button()
        btDownload.Size = New Size(29, 29)
        btDownload.Location = New Point(496, 8)
        btDownload.Text = ""
        btDownload.Image = My.Resources.import2
        btDownload.FlatStyle = FlatStyle.Flat
        btDownload.BackColor = Color.White

        AddHandler btDownload.Click, AddressOf btDownload_Click
        paParameterPanel.Controls.Add(btDownload)

        laSelectText = New Label()
        laSelectText.AutoSize = True
        laSelectText.TextAlign = ContentAlignment.MiddleLeft
        laSelectText.Location = New Point(5, 5)
        ' A vbCrLf splits the caption over two lines next to the checkbox, which is placed at y
        ' 25.
        laSelectText.Text = "De-/Select" & vbCrLf & "all"

        paParameterPanel.Controls.Add(laSelectText)


        cbSelectAll = New CheckBox
        cbSelectAll.AutoSize = True
        cbSelectAll.Text = ""
        cbSelectAll.Location = New Point(45, 25)
        paParameterPanel.Controls.Add(cbSelectAll)
        cbSelectAll.BringToFront()


        paSeparator = New Panel
        paSeparator.BackColor = Color.DarkGray
        paSeparator.Size = New Size(60, 1)
        ' The separator at y 45 sits just above the y 50 where ShowParameter starts stacking
        ' parameter panels.
        paSeparator.Location = New Point(5, 45)

        paParameterPanel.Controls.Add(paSeparator)


    End Sub

    ''' <summary>
    ''' Stacks the visible parameter panels vertically from y 50, each one offset by the height of
    ''' the panel before it. With heights 30 and 40, the panels land at y 50 and y 80, and a third
    ''' would land at y 120.
    ''' </summary>
    Private Sub ShowParameter(ByRef paParameterPanel As Panel, ByVal bShowAll As Boolean)
        Dim iLowerBorder As Integer = 50
        liInvalidControl = New List(Of String)

        For Each oParameter As LogicLinkParameter In liParameters
            Dim paTemp As Panel = oParameter.FullPanel

            ' bShowAll forces every panel visible. Without it, a panel keeps whatever visibility
            ' the parameter gave it.
            If bShowAll Then
                paTemp.Visible = True
            End If


            ' Hidden panels are still added to the container but are not positioned and get no
            ' event handlers, so they never report validity or selection here.
            If paTemp.Visible Then
                paTemp.Location = New Point(0, iLowerBorder)
                iLowerBorder += oParameter.PanelHeight
                With oParameter
                    AddHandler ._SelectedChange, AddressOf UpdateSelectAll
                    AddHandler ._ValidUpdate, AddressOf ValidInformation
                    AddHandler ._ShowAllowedChars, AddressOf ShowAllowedChars
                End With
            End If

            paParameterPanel.Controls.Add(paTemp)

        Next
    End Sub

    ''' <summary>
    ''' Sets the master checkbox from the visible parameters. For example, three visible parameters
    ''' with two selected give Indeterminate, and with all three selected it becomes Checked. With
    ''' no visible parameters neither flag is set and the state stays as it was. The sender is
    ''' ignored, so Nothing is fine.
    ''' </summary>
    Private Sub UpdateSelectAll(ByVal sender As LogicLinkParameter)
        If cbSelectAll Is Nothing Then
            Exit Sub
        End If

        Dim bAllChecked As Boolean = False
        Dim bAtLeastOneUnchecked As Boolean = False

        For Each oPara As LogicLinkParameter In liParameters
            If oPara.PanelVisible Then
                If oPara.Selected Then
                    bAllChecked = True
                Else
                    bAtLeastOneUnchecked = True
                End If
            End If

            ' Once both a selected and an unselected parameter have been seen, the result is
            ' Indeterminate and the rest of the list cannot change it.
            If bAllChecked AndAlso bAtLeastOneUnchecked Then
                Exit For
            End If
        Next

        ' The CheckedChanged handler is detached while the state is set. Otherwise setting it
        ' would run cbSelectAll_CheckedChanged and push the value back onto every parameter. The
        ' AddHandler below is also where the normal view first wires the master checkbox.
        RemoveHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged

        If bAllChecked AndAlso bAtLeastOneUnchecked Then
            cbSelectAll.CheckState = CheckState.Indeterminate
        ElseIf bAllChecked Then
            cbSelectAll.CheckState = CheckState.Checked
        ElseIf bAtLeastOneUnchecked Then
            cbSelectAll.CheckState = CheckState.Unchecked
        End If

        AddHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged

    End Sub

    ''' <summary>
    ''' Walks the subtree depth first and adds each non-empty parameter list under a group name. The
    ''' root is called with False, so its key is its plain name. Children of a select-view node also
    ''' get plain names, while deeper nodes get "Parent.Name". The value stored is the node's own
    ''' list object, not a copy.
    ''' </summary>
    Private Sub GetAllParameters(ByRef dicAllParameters As Dictionary(Of String, List(Of LogicLinkParameter)), ByVal bUseParentNameAlso As Boolean)
        Dim sGroupName As String

        If bUseParentNameAlso Then
            sGroupName = sParentGroupName & "." & GroupName
        Else
            sGroupName = GroupName
        End If

        If liParameters.Count > 0 Then
            ' For example, if "Inputs" is already taken, the name becomes "Inputs_", then
            ' "Inputs__" if that is taken too.
            While dicAllParameters.ContainsKey(sGroupName)
                ' Each further group with the same key gets one more underscore appended until
                ' the key is free.
                sGroupName = sGroupName & "_"
            End While
            dicAllParameters.Add(sGroupName, liParameters)
        End If

        If liNodes IsNot Nothing AndAlso liNodes.Count > 0 Then
            For Each oNode As LogicLinkTreeNode In liNodes
                oNode.GetAllParameters(dicAllParameters, Not SelectView)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the overview: a fixed 46-pixel top pane holds the master checkbox and title, and a
    ''' scrolling lower pane holds one group box per dictionary entry that has at least one visible
    ''' parameter. Each group checkbox's Tag lists its visible parameters, and each such parameter's
    ''' Tag points back to its group checkbox. The selection handlers use these links to walk in
    ''' both directions.
    ''' </summary>
    Private Sub BuildSelectedViewGroup(ByRef paPanel As Panel, ByVal bShowAll As Boolean)
        Dim spMain As New SplitContainer
        Dim paScroll As DoubleBufferPanel

        If dicParameters Is Nothing Then
            dicParameters = New Dictionary(Of String, List(Of LogicLinkParameter))
            GetAllParameters(dicParameters, False)
        End If


        'setup split panel
        spMain.Dock = DockStyle.Fill
        spMain.Orientation = Orientation.Horizontal
        spMain.FixedPanel = FixedPanel.Panel1
        spMain.SplitterDistance = 46
        spMain.IsSplitterFixed = True
        spMain.Panel1.BackColor = Color.FromArgb(255, 255, 192)
        spMain.Panel2.AutoScroll = False
        spMain.SplitterWidth = 5
        spMain.BackColor = Color.DarkGray

        'Setup Select All
        elLabel = New EnhancedLabel()
        elLabel._GradientMode = EnhancedLabel.GradientModeEnum.HorizontalCenter
        elLabel._BorderStyle3D = Border3DStyle.Etched
        elLabel.Size = New Size(355, 30)
        elLabel.Location = New Point(101, 8)
        elLabel.Text = "Select Overview"
        elLabel.TextAlign = ContentAlignment.MiddleCenter
        elLabel.Font = New Font("Microsoft Sans Serif", 9.75!, FontStyle.Bold)
        spMain.Panel1.Controls.Add(elLabel)

        laSelectText = New Label()
        laSelectText.AutoSize = True
        laSelectText.TextAlign = ContentAlignment.MiddleLeft
        laSelectText.Location = New Point(5, 5)
        laSelectText.Text = "De-/Select" & vbCrLf & "all"

        spMain.Panel1.Controls.Add(laSelectText)

        cbSelectAll = New CheckBox
        cbSelectAll.AutoSize = True
        cbSelectAll.Text = ""
        cbSelectAll.Location = New Point(45, 25)
        ' This Tag being a List(Of CheckBox) is what sends cbSelectAll_CheckedChanged and
        ' GroupSelectUpdateSelectAll down their select-view branches.
        cbSelectAll.Tag = New List(Of CheckBox)
        AddHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged
        spMain.Panel1.Controls.Add(cbSelectAll)
        cbSelectAll.BringToFront()

        'setup parameter view
        paScroll = New DoubleBufferPanel
        paScroll.Size = New Size(0, 0)
        paScroll.Dock = DockStyle.Fill
        paScroll.BackColor = Color.FromArgb(255, 255, 192)
        paScroll.BorderStyle = BorderStyle.None
        paScroll.AutoScroll = True
        paScroll.Padding = New Padding(0, 5, 0, 5)

        Dim liAllParameterGroups As New List(Of GroupBox)

        'setup parameter list
        For Each kv As KeyValuePair(Of String, List(Of LogicLinkParameter)) In dicParameters

            Dim iLowerBorder As Integer
            Dim bLeftView As Boolean = False
            Dim oNewGroup As GroupBox
            Dim cbGroupSelection As CheckBox
            Dim iRightCounter As Integer = 0
            Dim bAtLeastOneParaVisible As Boolean = False

            If kv.Value Is Nothing OrElse kv.Value.Count < 1 Then
                Continue For
            End If


            oNewGroup = New GroupBox
            oNewGroup.Size = New Size(0, 0)
            ' The leading spaces leave room in the caption for the group checkbox, which is placed
            ' over the frame at x 7.
            oNewGroup.Text = "     " & kv.Key
            oNewGroup.Dock = DockStyle.Top
            oNewGroup.AutoSize = True
            oNewGroup.Padding = New Padding(0, 5, 0, 0)

            cbGroupSelection = New CheckBox
            cbGroupSelection.AutoSize = True
            cbGroupSelection.Text = ""
            cbGroupSelection.Tag = New List(Of LogicLinkParameter)
            cbGroupSelection.Location = New Point(7, 0)
            AddHandler cbGroupSelection.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange

            oNewGroup.Controls.Add(cbGroupSelection)
            cbGroupSelection.BringToFront()


            ' Visible panels fill two columns, at x 10 and then x 300, and the row only advances
            ' after a panel is placed at x 300. With panel height h, the first four panels land at
            ' (10,20), (300,20), (10,h+20) and (300,h+20).
            For Each oPara As LogicLinkParameter In kv.Value
                Dim paTemp As Panel = oPara.SelectPanel

                If bShowAll Then
                    paTemp.Visible = True
                End If

                If paTemp.Visible Then
                    iLowerBorder = iRightCounter * paTemp.Size.Height() + 20
                    bAtLeastOneParaVisible = True

                    If bLeftView Then
                        iRightCounter += 1
                        paTemp.Location = New Point(300, iLowerBorder)
                    Else
                        paTemp.Location = New Point(10, iLowerBorder)
                    End If

                    ' These links only cover visible parameters. Hidden ones never affect or
                    ' receive the group state.
                    DirectCast(cbGroupSelection.Tag, List(Of LogicLinkParameter)).Add(oPara)
                    oPara.Tag = cbGroupSelection
                    AddHandler oPara._SelectedChange, AddressOf LLParameterUdpateGrouSelect_Change

                    bLeftView = Not bLeftView
                End If

                oNewGroup.Controls.Add(paTemp)
            Next
            ' Passing the checkbox directly sets the group's initial state without needing a
            ' parameter whose Tag leads to it.
            LLParameterUdpateGrouSelect(Nothing, cbGroupSelection)


            If bAtLeastOneParaVisible Then
                ' Insert at index 0 builds this list in the reverse of dictionary order before the
                ' boxes are added to the scroll panel.
                liAllParameterGroups.Insert(0, oNewGroup)
                DirectCast(cbSelectAll.Tag, List(Of CheckBox)).Add(cbGroupSelection)
            End If


        Next

        For Each gb As GroupBox In liAllParameterGroups
            paScroll.Controls.Add(gb)
        Next

        spMain.Panel2.Controls.Add(paScroll)
        paPanel.Controls.Add(spMain)

        ' Called once every group box exists, so the master state reflects all of the group
        ' checkboxes.
        GroupSelectUpdateSelectAll(Nothing)

    End Sub

    ''' <summary>
    ''' In the normal view (Tag is Nothing), the new value is copied to every visible parameter. In
    ''' the select view, each group checkbox is set and pushed down to its parameters. The recompute
    ''' of the master is skipped (bUpdateGroup False) because the master is the source of the
    ''' change, and each group's own handler is detached so it does not fire a second push.
    ''' </summary>
    Private Sub cbSelectAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cbSelectAll.Tag Is Nothing Then
            Dim bChecked As Boolean = DirectCast(sender, CheckBox).Checked
            For Each oPara As LogicLinkParameter In liParameters
                If oPara.PanelVisible Then
                    oPara.SetSelectedCheckBox(bChecked)
                End If
            Next
        ElseIf cbSelectAll.Tag IsNot Nothing AndAlso cbSelectAll.Tag.GetType() = GetType(List(Of CheckBox)) Then
            For Each oCb As CheckBox In DirectCast(cbSelectAll.Tag, List(Of CheckBox))
                RemoveHandler oCb.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange
                oCb.Checked = cbSelectAll.Checked
                GroupSelectUpdateSelectAll(oCb, False, True)
                AddHandler oCb.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange
            Next
        End If
    End Sub

    Private Sub cbGroupSelectUpdateSelectAll_CheckChange(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GroupSelectUpdateSelectAll(sender, True, True)
    End Sub

    ''' <summary>
    ''' Recomputes the master from the group checkboxes when bUpdateGroup is set, then, when
    ''' bUpdateChildren is set and the sender is a CheckBox, copies that group's Checked value to
    ''' its parameters. An empty group list leaves the master unchanged.
    ''' </summary>
    Private Sub GroupSelectUpdateSelectAll(ByVal sender As Object, Optional ByVal bUpdateGroup As Boolean = True, Optional ByVal bUpdateChildren As Boolean = False)
        Dim bAllSelected As Boolean = False
        Dim bAllUnSelected As Boolean = False
        Dim bMixed As Boolean = False

        If bUpdateGroup Then
            If cbSelectAll Is Nothing OrElse cbSelectAll.Tag Is Nothing OrElse cbSelectAll.Tag.GetType() IsNot GetType(List(Of CheckBox)) Then
                Exit Sub
            End If

            Dim liCB As List(Of CheckBox) = DirectCast(cbSelectAll.Tag, List(Of CheckBox))

            For Each cb As CheckBox In liCB
                If cb.CheckState = CheckState.Checked Then
                    bAllSelected = True
                ElseIf cb.CheckState = CheckState.Unchecked Then
                    bAllUnSelected = True
                Else
                    bMixed = True
                End If

                ' Either a checked and an unchecked group together, or any indeterminate group,
                ' makes the master Indeterminate, so the scan can stop.
                If bAllSelected AndAlso bAllUnSelected Then
                    Exit For
                End If

                If bMixed Then
                    Exit For
                End If
            Next

            RemoveHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged

            If (bAllUnSelected AndAlso bAllSelected) OrElse bMixed Then
                cbSelectAll.CheckState = CheckState.Indeterminate
            ElseIf bAllUnSelected AndAlso Not bAllSelected AndAlso Not bMixed Then
                cbSelectAll.CheckState = CheckState.Unchecked
            ElseIf bAllSelected AndAlso Not bAllUnSelected AndAlso Not bMixed Then
                cbSelectAll.CheckState = CheckState.Checked
            End If

            AddHandler cbSelectAll.CheckedChanged, AddressOf cbSelectAll_CheckedChanged
        End If

        If bUpdateChildren AndAlso sender IsNot Nothing AndAlso sender.GetType() Is GetType(CheckBox) Then
            Dim cbGroup As CheckBox = DirectCast(sender, CheckBox)

            If cbGroup.Tag IsNot Nothing AndAlso cbGroup.Tag.GetType() Is GetType(List(Of LogicLinkParameter)) Then
                Dim liParameters As List(Of LogicLinkParameter) = DirectCast(cbGroup.Tag, List(Of LogicLinkParameter))

                For Each oPara As LogicLinkParameter In liParameters
                    ' Each parameter's selection-change handler is detached while its checkbox is
                    ' set. This keeps the group state from being recomputed from a half-updated
                    ' list for every parameter in turn.
                    RemoveHandler oPara._SelectedChange, AddressOf LLParameterUdpateGrouSelect_Change
                    oPara.SetSelectedCheckBox(cbGroup.Checked)
                    AddHandler oPara._SelectedChange, AddressOf LLParameterUdpateGrouSelect_Change
                Next

            End If
        End If
    End Sub

    Private Sub LLParameterUdpateGrouSelect_Change(ByVal sender As LogicLinkParameter)
        LLParameterUdpateGrouSelect(sender)
    End Sub

    ''' <summary>
    ''' Derives a group checkbox's state from its visible parameters, using the same rule as
    ''' UpdateSelectAll. The group is found through the parameter's Tag or comes from cbGroup during
    ''' the build. A sender without a CheckBox Tag is ignored.
    ''' </summary>
    Private Sub LLParameterUdpateGrouSelect(ByVal sender As LogicLinkParameter, Optional ByVal cbGroup As CheckBox = Nothing)
        Dim cb As CheckBox
        If cbGroup Is Nothing Then
            If sender Is Nothing OrElse sender.Tag Is Nothing OrElse sender.Tag.GetType IsNot GetType(CheckBox) Then
                Exit Sub
            End If
            cb = DirectCast(sender.Tag, CheckBox)
        Else
            cb = cbGroup
        End If

        Dim liPara As List(Of LogicLinkParameter) = DirectCast(cb.Tag, List(Of LogicLinkParameter))
        Dim bChecked As Boolean = False
        Dim bUnChecked As Boolean = False


        For Each oPara As LogicLinkParameter In liPara
            If oPara.PanelVisible Then
                If oPara.Selected Then
                    bChecked = True
                Else
                    bUnChecked = True
                End If
            End If
            If bChecked AndAlso bUnChecked Then
                Exit For
            End If
        Next

        ' Detached so that setting the state here does not run
        ' cbGroupSelectUpdateSelectAll_CheckChange, which would push the group value back onto the
        ' parameters that just produced it.
        RemoveHandler cb.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange

        If bChecked AndAlso bUnChecked Then
            cb.CheckState = CheckState.Indeterminate
        ElseIf bChecked Then
            cb.CheckState = CheckState.Checked
        ElseIf bUnChecked Then
            cb.CheckState = CheckState.Unchecked
        End If

        ' Uses the default arguments, so only the master is recomputed and the group's parameters
        ' are left alone.
        GroupSelectUpdateSelectAll(cb)

        AddHandler cb.CheckedChanged, AddressOf cbGroupSelectUpdateSelectAll_CheckChange
    End Sub


    ''' <summary>
    ''' Each parameter reports by name, so several invalid controls are tracked independently. If
    ''' "A" and "B" are invalid and "A" becomes valid, only "B" remains and download stays disabled.
    ''' The overall result after every report is whether the list is empty.
    ''' </summary>
    Private Sub ValidInformation(ByVal sender As String, ByVal bValid As Boolean)
        If bValid Then
            btDownload.Enabled = True
            If liInvalidControl.Contains(sender) Then
                liInvalidControl.Remove(sender)
            End If
        Else
            btDownload.Enabled = False
            If Not liInvalidControl.Contains(sender) Then
                liInvalidControl.Add(sender)
            End If
        End If
        bValid = liInvalidControl.Count = 0
        btDownload.Enabled = bValid
        RaiseEvent _ValidUpdate(bValid)
    End Sub

    ''' <summary>
    ''' Turns a character range into a hint such as "Allowed:0-9,A-Z" for the owner. Digits and
    ''' letters each collapse to a first-last span, and any other characters except the space are
    ''' listed one by one after the spans.
    ''' </summary>
    Private Sub ShowAllowedChars(ByVal bShowInfo As Boolean, ByVal bHexString As Boolean, ByVal iMinChar As Integer, ByVal iMaxChar As Integer)
        Dim sAllowedChars As New StringBuilder
        sAllowedChars.Append("Allowed:")

        If bHexString Then
            sAllowedChars.Append("0-9, A-F")
        ElseIf iMinChar = &H20 AndAlso iMaxChar = &HFF Then
            sAllowedChars.Append("All characters")
        Else
            Dim sNum1, sNum2, sCap1, sCap2, sCham1, sCham2 As String
            Dim sOther As New StringBuilder

            sNum1 = Nothing
            sNum2 = Nothing
            sCap1 = Nothing
            sCap2 = Nothing
            sCham1 = Nothing
            sCham2 = Nothing

            ' For example, iMinChar &H2D and iMaxChar &H39 give the span "0-9," followed by "-./",
            ' so the result is "Allowed:0-9,-./".
            For i As Integer = iMinChar To iMaxChar
                If &H30 <= i AndAlso i <= &H39 Then '0-9
                    sNum1 = If(sNum1 Is Nothing, Chr(i), sNum1)
                    sNum2 = Chr(i)
                ElseIf &H41 <= i AndAlso i <= &H5A Then 'A-Z
                    sCap1 = If(sCap1 Is Nothing, Chr(i), sCap1)
                    sCap2 = Chr(i)
                ElseIf &H61 <= i AndAlso i <= &H7A Then 'a-z
                    sCham1 = If(sCham1 Is Nothing, Chr(i), sCham1)
                    sCham2 = Chr(i)
                Else
                    Dim sNewChar As String = Chr(i).ToString()

                    If Not sNewChar.Equals(" ") Then
                        sOther.Append(sNewChar)
                    End If


                End If
            Next
            If sNum1 IsNot Nothing AndAlso sNum2 IsNot Nothing Then
                sAllowedChars.Append(sNum1)
                sAllowedChars.Append("-")
                sAllowedChars.Append(sNum2)
                sAllowedChars.Append(",")
            End If
            If sCap1 IsNot Nothing AndAlso sCap2 IsNot Nothing Then
                sAllowedChars.Append(sCap1)
                sAllowedChars.Append("-")
                sAllowedChars.Append(sCap2)
                sAllowedChars.Append(",")
            End If
            If sCham1 IsNot Nothing AndAlso sCham2 IsNot Nothing Then
                sAllowedChars.Append(sCham1)
                sAllowedChars.Append("-")
                sAllowedChars.Append(sCham2)
                sAllowedChars.Append(",")
            End If
            If Not sOther.Length = 0 Then
                sAllowedChars.Append(sOther.ToString())
            Else
                ' With no extra characters, the comma after the last span is removed. A range of
                ' &H30 to &H39 therefore yields "Allowed:0-9".
                sAllowedChars.Remove(sAllowedChars.Length - 1, 1)
            End If
        End If

        RaiseEvent _ShowAllowedChars(bShowInfo, sAllowedChars.ToString())
    End Sub


    ''' <summary>
    ''' Only this node's own parameters are considered, never those of child nodes, and a parameter
    ''' must be both selected and readable.
    ''' </summary>
    Private Sub btUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim liSelectedUUID As New List(Of Integer)
        For Each oPara As LogicLinkParameter In liParameters
            If oPara.Selected AndAlso oPara.ReadAccess Then
                liSelectedUUID.Add(oPara.UUID)
            End If
        Next

        RaiseEvent _UpLoadParameters(liSelectedUUID)
    End Sub

    ''' <summary>
    ''' Same as upload, except that the parameter must be writable instead of readable.
    ''' </summary>
    Private Sub btDownload_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim liSelectedUUID As New List(Of Integer)
        For Each oPara As LogicLinkParameter In liParameters
            If oPara.Selected AndAlso oPara.WriteAccess Then
                liSelectedUUID.Add(oPara.UUID)
            End If
        Next
        RaiseEvent _DownloadParameters(liSelectedUUID)
    End Sub

#End Region

#Region "Structure"

    ''' <summary>
    ''' Depth-first search of this node and all of its descendants for a group ID.
    ''' </summary>
    Public Function ContainsID(ByVal iSearchedID As Integer) As Boolean

        If liNodes IsNot Nothing AndAlso liNodes.Count > 0 Then
            For Each oNode As LogicLinkTreeNode In liNodes
                If oNode.ContainsID(iSearchedID) Then
                    Return True
                End If
            Next
        End If

        If iGroupID = iSearchedID Then Return True

        Return False
    End Function

    ''' <summary>
    ''' At each level, ContainsID picks the one child branch that holds the ID before descending
    ''' into it. Nothing is returned when the ID is absent from this subtree.
    ''' </summary>
    Public Function GetNodeOverID(ByVal iSearchedID As Integer) As LogicLinkTreeNode
        If Not ContainsID(iSearchedID) Then
            Return Nothing
        ElseIf iGroupID = iSearchedID Then
            Return Me
        End If

        If liNodes IsNot Nothing AndAlso liNodes.Count > 0 Then
            For Each oNode As LogicLinkTreeNode In liNodes
                If oNode.ContainsID(iSearchedID) Then
                    Return oNode.GetNodeOverID(iSearchedID)
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing and adds nothing when the ID already exists anywhere in this node's subtree,
    ''' this node included. IDs are only checked for uniqueness within the subtree of the node being
    ''' called.
    ''' </summary>
    Public Function AddNodeToList(ByVal sNodeName As String, ByVal iGroupID As Integer, ByVal bACLGroup As Boolean, ByVal sParentGroupName As String) As LogicLinkTreeNode
        Dim oTempNode As LogicLinkTreeNode = Nothing

        If Not ContainsID(iGroupID) Then
            oTempNode = New LogicLinkTreeNode(sNodeName, iGroupID, bACLGroup, sParentGroupName)
            liNodes.Add(oTempNode)
        End If

        Return oTempNode
    End Function

    Public Function AddNodeToList(ByVal iGroupID As Integer, ByVal sParentGroupName As String) As LogicLinkTreeNode
        Dim oTempNode As LogicLinkTreeNode = Nothing

        If Not ContainsID(iGroupID) Then
            oTempNode = New LogicLinkTreeNode(iGroupID, sParentGroupName)
            liNodes.Add(oTempNode)
        End If

        Return oTempNode
    End Function

    Public Sub AddParameterToList(ByVal oNewPara As LogicLinkParameter)
        liParameters.Add(oNewPara)
    End Sub

    ''' <summary>
    ''' Renames only a node whose name is still empty, as left by the ID-only constructor. Otherwise
    ''' it returns False and keeps the old name.
    ''' </summary>
    Public Function SetGroupName(ByVal sNewName As String) As Boolean
        If Not sName = String.Empty Then
            Return False
        Else
            sName = sNewName
            Return True
        End If
    End Function

    Public Sub SetACLGroup(ByVal bACLGroup As Boolean)
        Me.bACLGroup = bACLGroup
    End Sub

    ''' <summary>
    ''' Once set, this node renders through BuildSelectedViewGroup, and its children add their
    ''' parameters to the overview under their plain names.
    ''' </summary>
    Public Sub SetNodeAsView()
        bSelectView = True
    End Sub

#End Region

End Class

End Namespace
