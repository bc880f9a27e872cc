''' <summary>
''' A Button that doubles as a dirty-state indicator: it starts disabled and becomes enabled once a
''' monitored input control in its form, or in its parent container, reports a change. As an
''' IExtenderProvider it adds a DirtyMonitored property to supported controls, kept in a hashtable
''' keyed by control and defaulting to True. startMonitoring walks the control tree and attaches
''' change handlers, and stoppMonitoring walks the same tree to detach them; pauseMonitoring and
''' resumeMonitoring only flip a flag that the handlers check. Every handler funnels into
''' notifyRaiseEvents, which enables the button and raises the events, while resetDirtyState
''' disables it again. The scope must be chosen before starting and stays fixed until stopping.
''' </summary>
<System.ComponentModel.ProvideProperty("DirtyMonitored", GetType(System.Windows.Forms.Control)), System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.Button))> _
Public Class EnhancedButtonD
    Inherits System.Windows.Forms.Button
    Implements System.ComponentModel.IExtenderProvider

    Public Sub New()
        MyBase.New()

        ' Enabled is the dirty flag (_IsDirty returns it), so a new button starts in the clean
        ' state.
        Me.Enabled = False
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Chains to the parameterless constructor; registering with the container lets the
        ' designer's components collection dispose the button with the form.
        Me.New()

        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

        Me.Enabled = False
    End Sub

    ''' <summary>
    ''' Maps each control to its boxed DirtyMonitored Boolean; a control with no entry is treated as
    ''' True by getDirtyMonitored.
    ''' </summary>
    Private oDirtyStateHT As New Hashtable

    ''' <summary>
    ''' Checked by every change handler: False while paused or stopped, so attached handlers return
    ''' without doing anything.
    ''' </summary>
    Private bMonitoring As Boolean = False

    ''' <summary>
    ''' True from startMonitoring until stoppMonitoring, whether running or paused; it blocks scope
    ''' changes in that span.
    ''' </summary>
    Private bStarted_RunningOrPaused As Boolean = False
    Private bMonitoringButtonClicks As Boolean = False

    ''' <summary>
    ''' Tells the designer which controls get the DirtyMonitored property: the listed input types
    ''' plus Button, but never another EnhancedButtonD. For example, a Label or Panel returns False.
    ''' </summary>
    Public Function CanExtend(ByVal target As Object) As Boolean Implements System.ComponentModel.IExtenderProvider.CanExtend
        Dim tempflag As Boolean = False
        If TypeOf target Is System.Windows.Forms.Control And Not TypeOf target Is EnhancedButtonD Then
            If TypeOf target Is System.Windows.Forms.TextBox Then tempflag = True
            If TypeOf target Is System.Windows.Forms.MaskedTextBox Then tempflag = True
            If TypeOf target Is System.Windows.Forms.RichTextBox Then tempflag = True
            If TypeOf target Is System.Windows.Forms.ComboBox Then tempflag = True
            If TypeOf target Is System.Windows.Forms.DateTimePicker Then tempflag = True
            If TypeOf target Is System.Windows.Forms.CheckBox Then tempflag = True
            If TypeOf target Is System.Windows.Forms.RadioButton Then tempflag = True
            If TypeOf target Is System.Windows.Forms.NumericUpDown Then tempflag = True
            If TypeOf target Is System.Windows.Forms.MonthCalendar Then tempflag = True
            If TypeOf target Is System.Windows.Forms.Button Then tempflag = True
            If TypeOf target Is System.Windows.Forms.DataGridView Then tempflag = True
        End If
        Return tempflag
    End Function

    <System.ComponentModel.DefaultValueAttribute(True)> _
    Public Function getDirtyMonitored(ByVal ctrl As System.Windows.Forms.Control) As Boolean
        ' A missing entry returns True, matching the DefaultValue attribute, so controls that were
        ' never set are monitored.
        If oDirtyStateHT(ctrl) Is Nothing Then
            Return True
        Else
            getDirtyMonitored = CBool(oDirtyStateHT(ctrl))
        End If
    End Function

    ''' <summary>
    ''' The flag is read only when startMonitoring or stoppMonitoring walks the controls, so a
    ''' change takes effect at the next walk.
    ''' </summary>
    Public Sub setDirtyMonitored(ByVal ctrl As System.Windows.Forms.Control, ByVal value As Boolean)
        oDirtyStateHT(ctrl) = value
    End Sub

    ''' <summary>
    ''' Passed with both events: AffectingControl is the control whose change was detected, or this
    ''' button for setDirtyState and resetDirtyState.
    ''' </summary>
    Public Structure EnhancedButtonDirtyStateArgs
        Public AffectingControl As Object
        Public DirtyState As Boolean
    End Structure

    ''' <summary>
    ''' Form scope walks everything under FindForm; ParentControl limits the walk to the children of
    ''' Me.Parent.
    ''' </summary>
    Private oMonitoringScope As DirtyButtonScopeEnum = DirtyButtonScopeEnum.Form
    Public Enum DirtyButtonScopeEnum
        Form = 0
        ParentControl = 1
    End Enum

    <System.ComponentModel.DescriptionAttribute("Gets or sets the scope of monitoring"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property _MonitoringScope() As DirtyButtonScopeEnum
        Get
            _MonitoringScope = oMonitoringScope
        End Get
        Set(ByVal Value As DirtyButtonScopeEnum)
            ' stoppMonitoring detaches by walking the tree chosen by the current scope, so the
            ' scope stays fixed while started, including while paused.
            If bStarted_RunningOrPaused Then
                Throw New System.Exception("You cannot change the DirtyButton's MonitoringScope while the DirtyButton is monitoring. Please call the DirtyButton.EndMonitoring method first!")
            End If

            oMonitoringScope = Value
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute("Gets the dirty state"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public ReadOnly Property _IsDirty() As Boolean
        Get
            ' Reading Enabled directly means that setting Enabled from outside changes the dirty
            ' state without raising either event.
            Return Enabled
        End Get
    End Property

    <System.ComponentModel.DescriptionAttribute("Gets the state of monitoring is started or paused"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public ReadOnly Property _IsStarted() As Boolean
        Get
            Return bStarted_RunningOrPaused
        End Get
    End Property

    <System.ComponentModel.DescriptionAttribute("Gets the state of active monitoring"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public ReadOnly Property _IsMonitoring() As Boolean
        Get
            ' Started and not paused; after stoppMonitoring both flags are False, so this and
            ' _IsPaused both return False.
            Return bStarted_RunningOrPaused And bMonitoring
        End Get
    End Property

    <System.ComponentModel.DescriptionAttribute("Gets the paused state"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public ReadOnly Property _IsPaused() As Boolean
        Get
            Return bStarted_RunningOrPaused And Not bMonitoring
        End Get
    End Property

    <System.ComponentModel.DescriptionAttribute("Monitoring of button clicks ?"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property _MonitoringButtonClicks() As Boolean
        Get
            ' Button Click handlers are attached whatever this value is; it is only tested inside
            ' HandleButtonClick, so it can be switched while monitoring runs.
            _MonitoringButtonClicks = bMonitoringButtonClicks
        End Get
        Set(ByVal Value As Boolean)
            bMonitoringButtonClicks = Value
        End Set
    End Property

    ''' <summary>
    ''' Raised only on a transition: clean to dirty in notifyRaiseEvents, dirty to clean in
    ''' resetDirtyState.
    ''' </summary>
    Public Event DirtyStateChangedEvent(ByVal sender As Object, ByVal e As EnhancedButtonDirtyStateArgs)
    ''' <summary>
    ''' Raised for every detected change, including changes that arrive while the button is already
    ''' dirty.
    ''' </summary>
    Public Event DirtyStateEvent(ByVal sender As Object, ByVal e As EnhancedButtonDirtyStateArgs)

    ''' <summary>
    ''' Each call attaches another set of handlers, and AddHandler does not skip duplicates, so
    ''' calls should be paired one-to-one with stoppMonitoring.
    ''' </summary>
    Public Sub startMonitoring()
        bMonitoring = True
        bStarted_RunningOrPaused = True

        If oMonitoringScope = DirtyButtonScopeEnum.ParentControl Then
            ' Me.Parent or FindForm must already be set, so the button has to be placed on its
            ' form before monitoring starts.
            addOrRemoveHandlers(Me.Parent, False)
        Else
            addOrRemoveHandlers(Me.FindForm, False)
        End If
    End Sub

    ''' <summary>
    ''' Handlers stay attached while paused; they just see bMonitoring False and ignore the change.
    ''' </summary>
    Public Sub pauseMonitoring()
        bMonitoring = False
    End Sub

    Public Sub resumeMonitoring()
        bMonitoring = True
    End Sub

    Public Sub stoppMonitoring()
        bMonitoring = False
        bStarted_RunningOrPaused = False

        ' Detaches using the same scope that startMonitoring used, which the _MonitoringScope
        ' setter keeps unchanged while started.
        If oMonitoringScope = DirtyButtonScopeEnum.ParentControl Then
            addOrRemoveHandlers(Me.Parent, True)
        Else
            addOrRemoveHandlers(Me.FindForm, True)
        End If
    End Sub

    ''' <summary>
    ''' Has an effect only when dirty: it disables the button and raises DirtyStateChangedEvent with
    ''' DirtyState False, but no DirtyStateEvent.
    ''' </summary>
    Public Sub resetDirtyState()
        If Me.Enabled Then
            Dim arg As New EnhancedButtonDirtyStateArgs
            arg.AffectingControl = Me
            arg.DirtyState = False
            Me.Enabled = False
            RaiseEvent DirtyStateChangedEvent(Me, arg)
        End If
    End Sub

    ''' <summary>
    ''' Marks the button dirty by hand, whether or not monitoring runs, with this button as
    ''' AffectingControl.
    ''' </summary>
    Public Sub setDirtyState()
        notifyRaiseEvents(Me)
    End Sub

    ''' <summary>
    ''' Example: TextBox1 changes while the button is clean, so Enabled becomes True and both events
    ''' fire with TextBox1 as AffectingControl. A second change only raises DirtyStateEvent.
    ''' </summary>
    Private Sub notifyRaiseEvents(ByVal sender As Object)
        Dim arg As New EnhancedButtonDirtyStateArgs
        If Not Enabled Then
            arg.AffectingControl = sender
            arg.DirtyState = True
            ' Enabled is set before the events are raised, so subscribers already read _IsDirty as
            ' True.
            Me.Enabled = True

            RaiseEvent DirtyStateEvent(Me, arg)
            RaiseEvent DirtyStateChangedEvent(Me, arg)
        Else
            arg.AffectingControl = sender
            arg.DirtyState = True

            RaiseEvent DirtyStateEvent(Me, arg)
        End If
    End Sub

    ''' <summary>
    ''' Walks the direct children of ParentControl and attaches or detaches, per RemoveFlag, the
    ''' handler that fits each control's change event. It descends only into the listed container
    ''' types, so inputs inside any other kind of container are not visited. A false DirtyMonitored
    ''' entry skips that control in both directions.
    ''' </summary>
    Private Sub addOrRemoveHandlers(ByVal ParentControl As System.Windows.Forms.Control, ByVal RemoveFlag As Boolean)
        For Each tempcontrol As System.Windows.Forms.Control In ParentControl.Controls
            If TypeOf tempcontrol Is System.Windows.Forms.TextBox Or _
                TypeOf tempcontrol Is System.Windows.Forms.MaskedTextBox Or _
                TypeOf tempcontrol Is System.Windows.Forms.RichTextBox Then
                If getDirtyMonitored(tempcontrol) Then
                    If RemoveFlag Then
                        ' Exceptions thrown while detaching are ignored so that the walk goes on
                        ' over the remaining controls.
                        Try
                            RemoveHandler tempcontrol.TextChanged, AddressOf Me.HandleThis
                        Catch ex As Exception
                        End Try
                    Else
                        AddHandler tempcontrol.TextChanged, AddressOf Me.HandleThis
                    End If
                End If

            ElseIf TypeOf tempcontrol Is System.Windows.Forms.ComboBox Then
                If getDirtyMonitored(tempcontrol) Then
                    If RemoveFlag Then
                        removeSpecialHandlerCombobox(CType(tempcontrol, System.Windows.Forms.ComboBox))
                    Else
                        addSpecialHandlerCombobox(CType(tempcontrol, System.Windows.Forms.ComboBox))
                    End If
                End If

            ElseIf TypeOf tempcontrol Is System.Windows.Forms.DateTimePicker Then
                If getDirtyMonitored(tempcontrol) Then
                    If RemoveFlag Then
                        removeSpecialHandlerDateTimePicker(CType(tempcontrol, System.Windows.Forms.DateTimePicker))
                    Else
                        addSpecialHandlerDateTimePicker(CType(tempcontrol, System.Windows.Forms.DateTimePicker))
                    End If
                End If

            ElseIf TypeOf tempcontrol Is System.Windows.Forms.CheckBox Then
                If getDirtyMonitored(tempcontrol) Then
                    If RemoveFlag Then
                        removeSpecialHandlerCheckBox(CType(tempcontrol, System.Windows.Forms.CheckBox))
                    Else
                        addSpecialHandlerCheckBox(CType(tempcontrol, System.Windows.Forms.CheckBox))
                    End If
                End If

            ElseIf TypeOf tempcontrol Is System.Windows.Forms.RadioButton Then
                If getDirtyMonitored(tempcontrol) Then
                    If RemoveFlag Then
                        removeSpecialHandlerRadioButton(CType(tempcontrol, System.Windows.Forms.RadioButton))
                    Else
                        addSpecialHandlerRadioButton(CType(tempcontrol, System.Windows.Forms.RadioButton))
                    End If
                End If

            ElseIf TypeOf tempcontrol Is System.Windows.Forms.NumericUpDown Then
                If getDirtyMonitored(tempcontrol) Then
                    If RemoveFlag Then
                        removeSpecialHandlerNumericUpDown(CType(tempcontrol, System.Windows.Forms.NumericUpDown))
                    Else
                        addSpecialHandlerNumericUpDown(CType(tempcontrol, System.Windows.Forms.NumericUpDown))
                    End If
                End If

            ElseIf TypeOf tempcontrol Is System.Windows.Forms.MonthCalendar Then
                If getDirtyMonitored(tempcontrol) Then
                    If RemoveFlag Then
                        removeSpecialHandlerMonthCalendar(CType(tempcontrol, System.Windows.Forms.MonthCalendar))
                    Else
                        addSpecialHandlerMonthCalendar(CType(tempcontrol, System.Windows.Forms.MonthCalendar))
                    End If
                End If

            ElseIf TypeOf tempcontrol Is System.Windows.Forms.DataGridView Then
                If getDirtyMonitored(tempcontrol) Then
                    If RemoveFlag Then
                        removeSpecialHandlerDataGridView(CType(tempcontrol, System.Windows.Forms.DataGridView))
                    Else
                        addSpecialHandlerDataGridView(CType(tempcontrol, System.Windows.Forms.DataGridView))
                    End If
                End If
            ElseIf TypeOf tempcontrol Is System.Windows.Forms.Button Then
                ' Skips this button itself, so its own clicks never mark the form dirty.
                If tempcontrol IsNot Me Then
                    If getDirtyMonitored(tempcontrol) Then
                        If RemoveFlag Then
                            removeSpecialHandlerButton(CType(tempcontrol, System.Windows.Forms.Button))
                        Else
                            addSpecialHandlerButton(CType(tempcontrol, System.Windows.Forms.Button))
                        End If
                    End If
                End If

            ElseIf TypeOf tempcontrol Is System.Windows.Forms.Panel Or _
                TypeOf tempcontrol Is System.Windows.Forms.GroupBox Or _
                TypeOf tempcontrol Is System.Windows.Forms.TabControl Or _
                TypeOf tempcontrol Is System.Windows.Forms.TabPage Or _
                TypeOf tempcontrol Is System.Windows.Forms.SplitContainer Or _
                TypeOf tempcontrol Is System.Windows.Forms.FlowLayoutPanel Or _
                TypeOf tempcontrol Is System.Windows.Forms.TableLayoutPanel Then
                ' Recurses with the same RemoveFlag; a SplitContainer's panels and a TabControl's
                ' pages are themselves Panel or TabPage, so the walk reaches their children too.
                addOrRemoveHandlers(tempcontrol, RemoveFlag)
            End If
        Next
    End Sub

    Private Sub addSpecialHandlerDateTimePicker(ByVal TempControl As System.Windows.Forms.DateTimePicker)
        AddHandler TempControl.ValueChanged, AddressOf Me.HandleThis
    End Sub

    Private Sub removeSpecialHandlerDateTimePicker(ByVal TempControl As System.Windows.Forms.DateTimePicker)
        Try
            RemoveHandler TempControl.ValueChanged, AddressOf Me.HandleThis
        Catch ex As Exception
        End Try
    End Sub

    Private Sub addSpecialHandlerCombobox(ByVal TempControl As System.Windows.Forms.ComboBox)
        AddHandler TempControl.SelectedIndexChanged, AddressOf Me.HandleThis
    End Sub

    Private Sub removeSpecialHandlerCombobox(ByVal TempControl As System.Windows.Forms.ComboBox)
        Try
            RemoveHandler TempControl.SelectedIndexChanged, AddressOf Me.HandleThis
        Catch ex As Exception
        End Try
    End Sub

    Private Sub addSpecialHandlerCheckBox(ByVal TempControl As System.Windows.Forms.CheckBox)
        AddHandler TempControl.CheckedChanged, AddressOf Me.HandleThis
    End Sub

    Private Sub removeSpecialHandlerCheckBox(ByVal TempControl As System.Windows.Forms.CheckBox)
        Try
            RemoveHandler TempControl.CheckedChanged, AddressOf Me.HandleThis
        Catch ex As Exception
        End Try
    End Sub

    Private Sub addSpecialHandlerRadioButton(ByVal TempControl As System.Windows.Forms.RadioButton)
        AddHandler TempControl.CheckedChanged, AddressOf Me.HandleThis
    End Sub

    Private Sub removeSpecialHandlerRadioButton(ByVal TempControl As System.Windows.Forms.RadioButton)
        Try
            RemoveHandler TempControl.CheckedChanged, AddressOf Me.HandleThis
        Catch ex As Exception
        End Try
    End Sub

    Private Sub addSpecialHandlerNumericUpDown(ByVal TempControl As System.Windows.Forms.NumericUpDown)
        AddHandler TempControl.ValueChanged, AddressOf Me.HandleThis
    End Sub

    Private Sub removeSpecialHandlerNumericUpDown(ByVal TempControl As System.Windows.Forms.NumericUpDown)
        Try
            RemoveHandler TempControl.ValueChanged, AddressOf Me.HandleThis
        Catch ex As Exception
        End Try
    End Sub

    Private Sub addSpecialHandlerMonthCalendar(ByVal TempControl As System.Windows.Forms.MonthCalendar)
        ' DateChanged passes DateRangeEventArgs, so it needs its own handler with that signature
        ' instead of HandleThis.
        AddHandler TempControl.DateChanged, AddressOf Me.HandleMonthCalendar
    End Sub

    Private Sub removeSpecialHandlerMonthCalendar(ByVal TempControl As System.Windows.Forms.MonthCalendar)
        Try
            RemoveHandler TempControl.DateChanged, AddressOf Me.HandleMonthCalendar
        Catch ex As Exception
        End Try
    End Sub

    Private Sub addSpecialHandlerButton(ByVal TempControl As System.Windows.Forms.Button)
        ' Clicks on other buttons are routed to HandleButtonClick, which also requires
        ' _MonitoringButtonClicks.
        AddHandler TempControl.Click, AddressOf Me.HandleButtonClick
    End Sub

    Private Sub removeSpecialHandlerButton(ByVal TempControl As System.Windows.Forms.Button)
        Try
            RemoveHandler TempControl.Click, AddressOf Me.HandleButtonClick
        Catch ex As Exception
        End Try
    End Sub

    Private Sub addSpecialHandlerDataGridView(ByVal TempControl As System.Windows.Forms.DataGridView)
        ' Cell edits are caught through CurrentCellDirtyStateChanged; user row deletions come
        ' through a separate event with its own handler.
        AddHandler TempControl.CurrentCellDirtyStateChanged, AddressOf Me.HandleThis
        AddHandler TempControl.UserDeletedRow, AddressOf Me.HandleDataGridViewRowDelete
    End Sub

    Private Sub removeSpecialHandlerDataGridView(ByVal TempControl As System.Windows.Forms.DataGridView)
        Try
            RemoveHandler TempControl.CurrentCellDirtyStateChanged, AddressOf Me.HandleThis
            RemoveHandler TempControl.UserDeletedRow, AddressOf Me.HandleDataGridViewRowDelete
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shared handler for every event with a plain EventArgs signature; the sender becomes the
    ''' AffectingControl.
    ''' </summary>
    Private Sub HandleThis(ByVal sender As Object, ByVal e As System.EventArgs)
        If bMonitoring Then
            notifyRaiseEvents(sender)
        End If
    End Sub

    ''' <summary>
    ''' Needed only because UserDeletedRow uses DataGridViewRowEventArgs; it behaves like
    ''' HandleThis.
    ''' </summary>
    Private Sub HandleDataGridViewRowDelete(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs)
        If bMonitoring Then
            notifyRaiseEvents(sender)
        End If
    End Sub

    Private Sub HandleMonthCalendar(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs)
        If bMonitoring Then
            notifyRaiseEvents(sender)
        End If
    End Sub

    Private Sub HandleButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Requires both active monitoring and the button-click option, so a click while paused or
        ' with the option off is ignored.
        If bMonitoring And bMonitoringButtonClicks Then
            notifyRaiseEvents(sender)
        End If
    End Sub

End Class
