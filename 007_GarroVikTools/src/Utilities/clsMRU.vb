Imports System.ComponentModel

Namespace Utilities
''' <summary>
''' MRU Class Handles the display and routing of the Most Recent Used Menu Items
''' </summary>
''' <remarks></remarks>
Public Class clsMRU
    ' Holds string of recently used files
    Dim strMRUPath1 As String
    Dim strMRUPath2 As String
    Dim strMRUPath3 As String
    Dim strMRUPath4 As String
    Dim strMRUPath5 As String
    ''' <summary>
    ''' Holds the oldest path first and the newest last. It may hold more than five entries, but
    ''' only the last five are shown.
    ''' </summary>
    Dim alMRUList As ArrayList
    ''' <summary>
    ''' Display length used by doShortenPath; 65 gives a 23-character head and a 42-character tail.
    ''' </summary>
    Dim intMRULength As Integer = 65
    Public Const C_SUPPORTEDMENUITEMS As Integer = 5

#Region "Component Designer Generated Code"

    Private components As IContainer

    WithEvents oMRUMenu As ToolStripMenuItem
    WithEvents oMRUItem1 As ToolStripMenuItem
    WithEvents oMRUItem2 As ToolStripMenuItem
    WithEvents oMRUItem3 As ToolStripMenuItem
    WithEvents oMRUItem4 As ToolStripMenuItem
    WithEvents oMRUItem5 As ToolStripMenuItem

#End Region

    Public Sub New(ByVal oMRUMenuItem As ToolStripMenuItem)
        ' Five is only the initial capacity, not a limit.
        alMRUList = New ArrayList(C_SUPPORTEDMENUITEMS)
        ' Attach the ToolStripMenuItem to the MRU class
        oMRUMenu = oMRUMenuItem
        ' Initialzie the MRU Menu Items
        InitializeMru()
    End Sub

    Private Sub InitializeMru()
        components = New Container()
        Me.oMRUItem1 = New ToolStripMenuItem
        Me.oMRUItem2 = New ToolStripMenuItem
        Me.oMRUItem3 = New ToolStripMenuItem
        Me.oMRUItem4 = New ToolStripMenuItem
        Me.oMRUItem5 = New ToolStripMenuItem
        ' The five items are added once here and reused; doBuildMRU only changes their text,
        ' tooltip and visibility.
        oMRUMenu.DropDownItems.AddRange(New ToolStripItem() {Me.oMRUItem1, Me.oMRUItem2, Me.oMRUItem3, Me.oMRUItem4, Me.oMRUItem5})

        ' The parent menu stays disabled until the first path is added.
        oMRUMenu.Enabled = False

        ' The ampersand makes the digit the item's keyboard access key.
        Me.oMRUItem1.Text = "&1. "
        Me.oMRUItem1.Visible = False
        oMRUItem1.Enabled = True

        Me.oMRUItem2.Text = "&2. "
        Me.oMRUItem2.Visible = False
        oMRUItem2.Enabled = True

        Me.oMRUItem3.Text = "&3. "
        Me.oMRUItem3.Visible = False
        oMRUItem3.Enabled = True

        Me.oMRUItem4.Text = "&4. "
        Me.oMRUItem4.Visible = False
        oMRUItem4.Enabled = True

        Me.oMRUItem5.Text = "&5. "
        Me.oMRUItem5.Visible = False
        oMRUItem5.Enabled = True
    End Sub

    ''' <summary>
    ''' Property gets and sets the length of the MRU Path's displayed in the dropdown menu.  Default is set to 65 but can be changed.
    ''' </summary>
    ''' <value>Integer value </value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MruItemLength() As Integer
        Get
            Return intMRULength
        End Get
        Set(ByVal Value As Integer)
            ' Takes effect at the next add or remove; items already shown keep their old text.
            intMRULength = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy. Changes made through it do not update the menu until the
    ''' next add or remove.
    ''' </summary>
    Public ReadOnly Property MruListArray() As ArrayList
        Get
            Return alMRUList
        End Get
    End Property

    ''' <summary>
    ''' Most Recently used file path 1
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MRUPath1() As String
        Get
            Return strMRUPath1
        End Get
    End Property

    ''' <summary>
    ''' Most Recently used file path 2
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MRUPath2() As String
        Get
            Return strMRUPath2
        End Get
    End Property

    ''' <summary>
    ''' Most Recently used file path 3
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MRUPath3() As String
        Get
            Return strMRUPath3
        End Get
    End Property

    ''' <summary>
    ''' Most Recently used file path 4
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MRUPath4() As String
        Get
            Return strMRUPath4
        End Get
    End Property

    ''' <summary>
    ''' Most Recently used file path 5
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MRUPath5() As String
        Get
            Return strMRUPath5
        End Get
    End Property

    ''' <summary>
    ''' The Menu Item associated with the MRU
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MenuList() As ToolStripMenuItem
        Get
            ' Pass back the menu item object
            Return oMRUMenu
        End Get
    End Property

    ''' <summary>
    ''' Entries are added in collection order, so the last one in the collection becomes item 1.
    ''' </summary>
    Public Sub addMRUFilePathList(ByVal scFilePathList As Specialized.StringCollection)
        Dim i As System.Collections.Specialized.StringEnumerator
        i = scFilePathList.GetEnumerator

        ' Add the files to the MRU array list
        Do While i.MoveNext
            Dim strMRUValue As String = i.Current
            ' Add the new item
            If alMRUList.Contains(strMRUValue) Then alMRUList.Remove(strMRUValue)
            alMRUList.Add(strMRUValue)
        Loop

        ' Build the display MRU
        doBuildMRU()
    End Sub

    Public Sub addMRUFilePath(ByVal strFilePath As String)
        ' Add the new item
        If alMRUList.Contains(strFilePath) Then alMRUList.Remove(strFilePath)
        ' Contains and Remove use case-sensitive string equality, so re-adding a path moves it to
        ' the end as the most recent entry rather than duplicating it.
        alMRUList.Add(strFilePath)

        ' Build the display MRU
        doBuildMRU()
    End Sub

    ''' <summary>
    ''' A path not in the list leaves the list unchanged, but the menu is still rebuilt.
    ''' </summary>
    Public Sub removeMRUFilePath(ByVal strFilePath As String)
        ' Remove the item
        If alMRUList.Contains(strFilePath) Then alMRUList.Remove(strFilePath)
        doBuildMRU()
    End Sub

    Private Sub hideAllMRUs()
        ' Hide all the menu items
        oMRUItem1.Visible = False
        oMRUItem2.Visible = False
        oMRUItem3.Visible = False
        oMRUItem4.Visible = False
        oMRUItem5.Visible = False
    End Sub

    Private Sub doBuildMRU()
        ' Build the MRU Menu Items. Items of removed paths are hidden even when none is left.
        hideAllMRUs()
        oMRUMenu.Enabled = alMRUList.Count > 0
        If alMRUList.Count > 0 Then
            Dim x As Integer
            ' Walks back from the newest entry. (Count − 1) − x is 0 for the newest, so it goes to
            ' item 1; entries sixth from the end and older fall outside the cases and are not
            ' shown.
            For x = alMRUList.Count - 1 To 0 Step -1
                Select Case (alMRUList.Count - 1) - x
                    Case 0
                        ' Assign the shortened path to the MenuItem
                        oMRUItem1.Text = "&1. " & doShortenPath(alMRUList.Item(x).ToString)
                        ' But make the Tooltip the full filepath
                        oMRUItem1.ToolTipText = alMRUList.Item(x).ToString
                        ' The full path is kept apart from the item text, which may be shortened.
                        ' The click handlers raise these full paths.
                        strMRUPath1 = CType(alMRUList.Item(x), String)
                        oMRUItem1.Visible = True
                    Case 1
                        ' Assign the shortened path to the MenuItem
                        oMRUItem2.Text = "&2. " & doShortenPath(alMRUList.Item(x).ToString)
                        ' But make the Tooltip the full filepath
                        oMRUItem2.ToolTipText = alMRUList.Item(x).ToString
                        strMRUPath2 = CType(alMRUList.Item(x), String)
                        oMRUItem2.Visible = True
                    Case 2
                        ' Assign the shortened path to the MenuItem
                        oMRUItem3.Text = "&3. " & doShortenPath(alMRUList.Item(x).ToString)
                        ' But make the Tooltip the full filepath
                        oMRUItem3.ToolTipText = alMRUList.Item(x).ToString
                        strMRUPath3 = CType(alMRUList.Item(x), String)
                        oMRUItem3.Visible = True
                    Case 3
                        ' Assign the shortened path to the MenuItem
                        oMRUItem4.Text = "&4. " & doShortenPath(alMRUList.Item(x).ToString)
                        ' But make the Tooltip the full filepath
                        oMRUItem4.ToolTipText = alMRUList.Item(x).ToString
                        strMRUPath4 = CType(alMRUList.Item(x), String)
                        oMRUItem4.Visible = True
                    Case 4
                        ' Assign the shortened path to the MenuItem
                        oMRUItem5.Text = "&5. " & doShortenPath(alMRUList.Item(x).ToString)
                        ' But make the Tooltip the full filepath
                        oMRUItem5.ToolTipText = alMRUList.Item(x).ToString
                        strMRUPath5 = CType(alMRUList.Item(x), String)
                        oMRUItem5.Visible = True
                End Select

            Next
        End If
    End Sub

    ''' <summary>
    ''' With length 65, j = round(22.75) = 23 and i = round(42.25) = 42.
    ''' </summary>
    Private Function doShortenPath(ByVal strMRUValue As String) As String
        Dim i As Integer
        Dim j As Integer
        ' 35% of text  from Start
        j = CInt(Math.Round(intMRULength * 0.35, 0))
        ' 65% of text from End
        i = CInt(Math.Round(intMRULength * 0.65, 0))
        ' Get the difference between the string and the First 35% and Last 65% amounts
        Dim k As Integer = (strMRUValue.Length) - i
        ' A path is shortened only when it is longer than i. A 100-character path becomes its
        ' first 23 characters, " .. " and its last 42, 69 characters in all.
        If k > 0 Then
            Dim lastString As String = strMRUValue.Substring(strMRUValue.Length - i)
            Dim firstString As String = strMRUValue.Substring(0, j)
            Return firstString & " .. " & lastString
        Else
            ' Don't change the string
            Return strMRUValue
        End If

    End Function

    ''' <summary>
    ''' Call the event from the child
    ''' </summary>
    ''' <param name="strMRUPath"></param>
    ''' <remarks></remarks>
    Public Event eventMRUClick(ByVal strMRUPath As String)

    ''' <summary>
    ''' Raise the events to be displayed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub mruItem1_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles oMRUItem1.Click
        ' Raises the full path last stored for this slot, not the shortened text.
        RaiseEvent eventMRUClick(MRUPath1)
    End Sub

    Private Sub mruItem2_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles oMRUItem2.Click
        RaiseEvent eventMRUClick(MRUPath2)
    End Sub

    Private Sub mruitem3_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles oMRUItem3.Click
        RaiseEvent eventMRUClick(MRUPath3)
    End Sub

    Private Sub mruItem4_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles oMRUItem4.Click
        RaiseEvent eventMRUClick(MRUPath4)
    End Sub

    Private Sub mruItem5_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles oMRUItem5.Click
        RaiseEvent eventMRUClick(MRUPath5)
    End Sub
End Class
End Namespace
