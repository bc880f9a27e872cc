' Keeps a most-recently-used list of file paths and shows up to five of them as child items under
' a menu item that the caller supplies. Adding or removing a path changes an ArrayList whose last
' entry is the newest, and each change rebuilds the menu so the newest path becomes item 1. Long
' paths are shortened for the item text, while the full path is kept for the tooltip, the Tag and
' the click event. The constructor must run first because it creates the five child items and
' disables the parent menu until a path exists.
Option Explicit On
Imports System.Windows.Forms
Namespace Utilities
Public Class clsMRU
	Private strMRUPath1 As String
	Private strMRUPath2 As String
	Private strMRUPath3 As String
	Private strMRUPath4 As String
	Private strMRUPath5 As String
	Private alMRUList As ArrayList
	''' <summary>
	''' Target display length for shortenPath. A new value only affects item text built on later
	''' rebuilds. With the default of 65, shortening keeps 23 characters from the left and 42 from
	''' the right.
	''' </summary>
	Private intMRULength As Integer = 65
	Public Const C_SUPPORTEDMENUITEMS As Integer = 5
	Private WithEvents oMRUMenu As ToolStripMenuItem
	Private components As System.ComponentModel.IContainer
	Private WithEvents oMRUItem1 As ToolStripMenuItem
	Private WithEvents oMRUItem2 As ToolStripMenuItem
	Private WithEvents oMRUItem3 As ToolStripMenuItem
	Private WithEvents oMRUItem4 As ToolStripMenuItem
	Private WithEvents oMRUItem5 As ToolStripMenuItem

	Public Sub New(ByVal oMRUMenuItem As ToolStripMenuItem)
		' The argument only sets the initial capacity. The list is not capped and keeps growing
		' past five entries, but only the newest five are ever shown.
		alMRUList = New ArrayList(clsMRU.C_SUPPORTEDMENUITEMS)
		oMRUMenu = oMRUMenuItem
		InitializeMru()
	End Sub
	Private Sub InitializeMru()
		components = New System.ComponentModel.Container
		'New menu items are created... controlled by property to allow panel to work with any MenuItem
		oMRUItem1 = New ToolStripMenuItem
		oMRUItem2 = New ToolStripMenuItem
		oMRUItem3 = New ToolStripMenuItem
		oMRUItem4 = New ToolStripMenuItem
		oMRUItem5 = New ToolStripMenuItem
		'This programattically places the items under the MRU parent
		oMRUMenu.DropDownItems.AddRange(New ToolStripItem() {oMRUItem1, oMRUItem2, oMRUItem3, oMRUItem4, oMRUItem5})
		'EnableParent item property set to false to disable trigger
		oMRUMenu.Enabled = False

		oMRUItem1.Text = "&1. "
		oMRUItem1.Visible = False
		oMRUItem1.Enabled = True

		oMRUItem2.Text = "&2. "
		oMRUItem2.Visible = False
		oMRUItem2.Enabled = True

		oMRUItem3.Text = "&3. "
		oMRUItem3.Visible = False
		oMRUItem3.Enabled = True

		oMRUItem4.Text = "&4. "
		oMRUItem4.Visible = False
		oMRUItem4.Enabled = True

		oMRUItem5.Text = "&5. "
		oMRUItem5.Visible = False
		oMRUItem5.Enabled = True
	End Sub

	Public Property MruItemLength() As Integer
		Get
			MruItemLength = intMRULength
		End Get
		Set(ByVal intValue As Integer)
			intMRULength = intValue
		End Set
	End Property
	Public ReadOnly Property MruListArray() As ArrayList
		Get
			MruListArray = alMRUList
		End Get
	End Property
	Public ReadOnly Property MRUPath1() As String
		Get
			MRUPath1 = strMRUPath1
		End Get
	End Property
	Public ReadOnly Property MRUPath2() As String
		Get
			MRUPath2 = strMRUPath2
		End Get
	End Property
	Public ReadOnly Property MRUPath3() As String
		Get
			MRUPath3 = strMRUPath3
		End Get
	End Property
	Public ReadOnly Property MRUPath4() As String
		Get
			MRUPath4 = strMRUPath4
		End Get
	End Property
	Public ReadOnly Property MRUPath5() As String
		Get
			MRUPath5 = strMRUPath5
		End Get
	End Property
	Public ReadOnly Property MenuList() As ToolStripMenuItem
		Get
			MenuList = oMRUMenu
		End Get
	End Property


	''' <summary>
	''' Paths are moved to the end in the order given, so the last one in the collection ends up as
	''' item 1. A path repeated within the collection is kept only once. The menu is rebuilt a
	''' single time, after all paths are added.
	''' </summary>
	Public Sub addMRUFilePathList(ByVal scFilePathList As Collections.Specialized.StringCollection)
		Dim strtmpMRUFilePath As String
		For Each strtmpMRUFilePath In scFilePathList
			If alMRUList.Contains(strtmpMRUFilePath) Then
				alMRUList.Remove(strtmpMRUFilePath)
			End If
			alMRUList.Add(strtmpMRUFilePath)
		Next
		buildMRU()
	End Sub

	Public Sub addMRUFilePath(ByVal strFilePath As String)
		' Removing and then re-adding moves an existing path to the end. Opening a file again
		' therefore promotes it to item 1 rather than listing it twice. The match is exact string
		' equality, so paths differing only in case count as different paths.
		If alMRUList.Contains(strFilePath) Then
			alMRUList.Remove(strFilePath)
		End If
		alMRUList.Add(strFilePath)
		buildMRU()
	End Sub
	Public Sub removeMRUFilePath(ByVal strFilePath As String)
		If alMRUList.Contains(strFilePath) Then
			alMRUList.Remove(strFilePath)
		End If
		' The menu is rebuilt even when the path was not in the list.
		buildMRU()
	End Sub

	Private Sub hideAllMRUs()
		oMRUItem1.Visible = False
		oMRUItem2.Visible = False
		oMRUItem3.Visible = False
		oMRUItem4.Visible = False
		oMRUItem5.Visible = False
	End Sub
	Private Sub buildMRU()
		If alMRUList.Count > 0 Then
			oMRUMenu.Enabled = True
			' Hiding every item first makes slots without a path disappear. For example, going
			' from three paths to two hides item 3.
			Call hideAllMRUs()
			' intCount walks backward from the newest entry while intTicker picks the slot. With
			' seven paths, indices 6 down to 2 fill items 1 to 5, and indices 0 and 1 stay in the
			' list but are not shown.
			Dim intCount As Integer = alMRUList.Count - 1
			Dim intTicker As Integer = 0
			While intTicker < clsMRU.C_SUPPORTEDMENUITEMS And intTicker <= alMRUList.Count - 1
				Select Case intTicker
					Case 0
						Me.oMRUItem1.Text = "&1. " & shortenPath(alMRUList.Item(intCount).ToString)
						Me.oMRUItem1.ToolTipText = alMRUList.Item(intCount).ToString
						Me.strMRUPath1 = CStr(alMRUList.Item(intCount))
						' Text holds the shortened path, while the tooltip, Tag and strMRUPath1
						' keep the full path.
						Me.oMRUItem1.Tag = alMRUList.Item(intCount).ToString
						Me.oMRUItem1.Visible = True
					Case 1
						Me.oMRUItem2.Text = "&2. " & shortenPath(alMRUList.Item(intCount).ToString)
						Me.oMRUItem2.ToolTipText = alMRUList.Item(intCount).ToString
						Me.strMRUPath2 = CStr(alMRUList.Item(intCount))
						Me.oMRUItem2.Tag = alMRUList.Item(intCount).ToString
						Me.oMRUItem2.Visible = True
					Case 2
						Me.oMRUItem3.Text = "&3. " & shortenPath(alMRUList.Item(intCount).ToString)
						Me.oMRUItem3.ToolTipText = alMRUList.Item(intCount).ToString
						Me.strMRUPath3 = CStr(alMRUList.Item(intCount))
						Me.oMRUItem3.Tag = alMRUList.Item(intCount).ToString
						Me.oMRUItem3.Visible = True
					Case 3
						Me.oMRUItem4.Text = "&4. " & shortenPath(alMRUList.Item(intCount).ToString)
						Me.oMRUItem4.ToolTipText = alMRUList.Item(intCount).ToString
						Me.strMRUPath4 = CStr(alMRUList.Item(intCount))
						Me.oMRUItem4.Tag = alMRUList.Item(intCount).ToString
						Me.oMRUItem4.Visible = True
					Case 4
						Me.oMRUItem5.Text = "&5. " & shortenPath(alMRUList.Item(intCount).ToString)
						Me.oMRUItem5.ToolTipText = alMRUList.Item(intCount).ToString
						Me.strMRUPath5 = CStr(alMRUList.Item(intCount))
						Me.oMRUItem5.Tag = alMRUList.Item(intCount).ToString
						Me.oMRUItem5.Visible = True

				End Select
				intCount = intCount - 1
				intTicker = intTicker + 1
			End While
		Else
			Call hideAllMRUs()
			oMRUMenu.Enabled = False
		End If
	End Sub
	Private Function shortenPath(ByVal strMRUValue As String) As String
		Dim intFromLeft As Integer
		Dim intFromRight As Integer
		Dim strFromRight As String
		Dim strReturn As String


		' With the default length of 65, the left part is 23 characters and the right part is 42.
		' A 100-character path becomes its first 23 characters, then " .. ", then its last 42. A
		' path of 42 characters or fewer is returned unchanged.
		intFromLeft = CInt(System.Math.Round(intMRULength * 0.35, 0))
		intFromRight = CInt(System.Math.Round(intMRULength * 0.65, 0))

		If (strMRUValue.Length - intFromRight) > 0 Then
			strFromRight = strMRUValue.Substring(strMRUValue.Length - intFromRight)
			strReturn = strMRUValue.Substring(0, intFromLeft) & " .. " & strFromRight

		Else
			strReturn = strMRUValue
		End If
		Return strReturn
	End Function

	Public Event eventMRUClick(ByVal strMRUPath As String)
	''' <summary>
	''' Each handler raises eventMRUClick with the full path that was stored for its slot at the
	''' last rebuild.
	''' </summary>
	Private Sub mruItem1_click(ByVal sender As Object, ByVal e As EventArgs) Handles oMRUItem1.Click
		RaiseEvent eventMRUClick(Me.MRUPath1)
	End Sub
	Private Sub mruItem2_click(ByVal sender As Object, ByVal e As EventArgs) Handles oMRUItem2.Click
		RaiseEvent eventMRUClick(Me.MRUPath2)
	End Sub
	Private Sub mruItem3_click(ByVal sender As Object, ByVal e As EventArgs) Handles oMRUItem3.Click
		RaiseEvent eventMRUClick(Me.MRUPath3)
	End Sub
	Private Sub mruItem4_click(ByVal sender As Object, ByVal e As EventArgs) Handles oMRUItem4.Click
		RaiseEvent eventMRUClick(Me.MRUPath4)
	End Sub
	Private Sub mruItem5_click(ByVal sender As Object, ByVal e As EventArgs) Handles oMRUItem5.Click
		RaiseEvent eventMRUClick(Me.MRUPath5)
	End Sub
End Class
End Namespace
