Imports GarroVik.UserControls
Imports ToolStripCombo = GarroVik.UserControls.EnhancedToolStripCombobox.EnhancedToolStripCombobox
Imports GarroVik.UserControls.EnhancedToolStripCombobox

''' <summary>
''' The smaller controls: collapsible group box, list box events, dirty-state button, message
''' dialog, toolbar combo box and message timer.
''' </summary>
Public Class OtherControlsTests

    ''' <summary>
    ''' Walks the whole control tree depth-first, so controls nested in panels or other containers
    ''' are found too; the parent itself is never included, and each match comes before its own
    ''' descendants in the list.
    ''' </summary>
    Private Shared Function FindAll(Of T As Control)(ByVal oParent As Control) As List(Of T)
        Dim lst As New List(Of T)
        For Each c As Control In oParent.Controls
            If TypeOf c Is T Then lst.Add(DirectCast(c, T))
            lst.AddRange(FindAll(Of T)(c))
        Next
        Return lst
    End Function

    <Fact>
    Public Sub ExpandableGroupboxOpensAndClosesByItsButton()
        ' The form is shown so the group box gets a handle and lays itself out before its height
        ' is read.
        Using f As New Form()
            Dim gb As New EnhancedGroupbox() With {.Expandable = True, .Text = "Immunity"}
            gb.Controls.Add(New Label() With {.Location = New Point(5, 20), .Size = New Size(100, 60)})
            f.Controls.Add(gb)
            f.Show()
            ' An expandable box starts collapsed: although the label reaches down to y = 80, only
            ' the 15 px caption row shows.
            Assert.Equal(15, gb.Height)

            ' Single also checks that the expand button is the only button inside the box, since
            ' the added label brings none.
            Dim btExpand As Button = FindAll(Of Button)(gb).Single()
            ' Expanded means the box sizes to its contents; collapsed shows only the caption row.
            btExpand.PerformClick()
            Assert.True(gb.AutoSize)
            btExpand.PerformClick()
            Assert.False(gb.AutoSize)
            Assert.Equal(15, gb.Height)
        End Using
    End Sub

    <Fact>
    Public Sub ListboxReportsAddedAndRemovedItems()
        Dim lb As New EnhancedListBox()
        Dim lstEvents As New List(Of String)
        AddHandler lb.ItemAdded, Sub(s, e) lstEvents.Add("+" & e.Index)
        AddHandler lb.ItemRemoved, Sub(s, e) lstEvents.Add("-" & e.Index)

        ' AddRange reports each item at the index it lands on, giving "+0" for COM1 and "+1" for
        ' COM3; the insert then adds another "+1".
        lb.Items.AddRange(New Object() {"COM1", "COM3"})
        lb.Items.Insert(1, "COM2")
        ' Removing an item that is not in the list raises no event, so only COM1's removal adds
        ' "-0".
        lb.Items.Remove("COM9")
        lb.Items.Remove("COM1")
        Assert.Equal({"+0", "+1", "+1", "-0"}, lstEvents)
        Assert.Equal({"COM2", "COM3"}, lb.Items.Cast(Of Object)().Select(Function(o) o.ToString()))
    End Sub

    <Fact>
    Public Sub DirtyButtonEnablesOnWatchedChangeOnly()
        Using f As New Form()
            Dim tbName As New TextBox()
            Dim tbIgnored As New TextBox()
            Dim btSave As New EnhancedButtonD(Nothing)
            f.Controls.AddRange(New Control() {tbName, tbIgnored, btSave})
            btSave.setDirtyMonitored(tbIgnored, False)
            Dim iChanged As Integer = 0
            AddHandler btSave.DirtyStateChangedEvent, Sub(s, e) iChanged += 1

            btSave.startMonitoring()
            tbIgnored.Text = "x"
            Assert.False(btSave._IsDirty)
            tbName.Text = "Desk 1"
            ' The second edit finds the button already dirty, so the event is counted only once,
            ' on the change from clean to dirty.
            tbName.Text = "Desk 2"
            Assert.True(btSave._IsDirty)
            Assert.Equal(1, iChanged)

            btSave.resetDirtyState()
            Assert.False(btSave._IsDirty)
            ' After a reset and a pause, further edits leave the dirty flag off.
            btSave.pauseMonitoring()
            tbName.Text = "Desk 3"
            Assert.False(btSave._IsDirty)
        End Using
    End Sub

    <Fact>
    Public Sub MessageDialogAnswersWithTheClickedButton()
        ' Button2 of YesNo is No, the default here; the message text is looked for in a TextBox.
        Using dlg As New MessageDialog("Flash", "Flash firmware", "Start flashing now?", MessageBoxIcon.Question, MessageBoxButtons.YesNo, MessageDialog.UserDefaultButtonEnum.Button2)
            dlg.Show()
            Dim lstButtons As List(Of Button) = FindAll(Of Button)(dlg)
            Assert.Contains(FindAll(Of TextBox)(dlg), Function(tb) tb.Text = "Start flashing now?")

            ' The ampersand in "&No" marks the access key, so the caption is matched with it.
            lstButtons.First(Function(b) b.Text = "&No").PerformClick()
            Assert.Equal(DialogResult.No, dlg.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub FileSelectionDialogReturnsTheChosenFileOrCancel()
        Dim lstFiles As New List(Of String) From {"parameter.txt", "images.xml", "firmware.hex"}
        Using dlg As New FileSelectionDialog("Open", "Select file to open", "handset.zip", lstFiles, MessageBoxIcon.None, MessageBoxButtons.OKCancel, FileSelectionDialog.UserDefaultButtonEnum.Button1)
            dlg.Show()
            ' Sorted list, first entry preselected.
            Assert.Equal("firmware.hex", dlg.SelectedFile)
            Dim lb As ListBox = FindAll(Of ListBox)(dlg).Single()
            lb.SelectedItem = "parameter.txt"
            FindAll(Of Button)(dlg).First(Function(b) b.Text = "OK").PerformClick()
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Assert.Equal("parameter.txt", dlg.SelectedFile)
        End Using

        ' With an empty list there is nothing to choose, so pressing OK still ends with Cancel.
        Using dlgEmpty As New FileSelectionDialog("Open", "Select file to open", "empty.zip", New List(Of String), MessageBoxIcon.None, MessageBoxButtons.OKCancel, FileSelectionDialog.UserDefaultButtonEnum.Button1)
            dlgEmpty.Show()
            FindAll(Of Button)(dlgEmpty).First(Function(b) b.Text = "OK").PerformClick()
            Assert.Equal(DialogResult.Cancel, dlgEmpty.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub ToolStripComboboxSelectsByStoredValue()
        Dim cb As New ToolStripCombo()
        cb.Items.Add(New EnhancedToolStripComboboxItem(1, Color.Red))
        cb.Items.Add(New EnhancedToolStripComboboxItem(2, Color.Green))
        cb.Items.Add(New EnhancedToolStripComboboxItem(3, Color.Blue))

        ' SelectedItem is given the plain value 2 rather than an item object, and the combo picks
        ' the item that stores that value.
        cb.SelectedItem = 2
        Assert.Equal(2, cb.SelectedValue)
        Assert.Equal(Color.Green, cb.SelectedItemEnhancedToolStripComboboxItem.TextColor)
        Assert.Equal("2", cb.SelectedText)
    End Sub

    ''' <summary>
    ''' Exposes the protected OnTick so a tick can be raised directly, without starting the timer or
    ''' waiting for a message loop.
    ''' </summary>
    Private Class TickingTimer
        Inherits EnhancedTimer
        Public Sub New(ByVal sMessage As String)
            MyBase.New(sMessage)
        End Sub
        Public Sub TickNow()
            OnTick(EventArgs.Empty)
        End Sub
    End Class

    <Fact>
    Public Sub TimerTickCarriesItsMessage()
        Dim t As New TickingTimer("poll COM3")
        Dim lstMessages As New List(Of String)
        ' Each tick's arguments are cast to EnhancedTimer.MyEventArgs to read the message the
        ' timer held at that moment.
        AddHandler t.Tick, Sub(s, e) lstMessages.Add(DirectCast(e, EnhancedTimer.MyEventArgs).Message)
        t.TickNow()
        ' A changed message is carried by the following ticks only.
        t.Message = "poll COM4"
        t.TickNow()
        Assert.Equal({"poll COM3", "poll COM4"}, lstMessages)
    End Sub

End Class
