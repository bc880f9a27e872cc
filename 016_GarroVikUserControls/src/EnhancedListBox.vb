''' <summary>
''' A ListBox whose Items property is replaced by a wrapper collection that writes every insertion
''' and removal to the base item list and then raises ItemAdded or ItemRemoved with the affected
''' index. It also has an optional handler that lets the user drag the selected item to a new row.
''' Dragging runs as a chain: MouseMove records the start point and begins a drag, DragOver allows a
''' move, and DragDrop moves the item through the wrapper, so a reorder also raises one ItemRemoved
''' and one ItemAdded. The three drag handlers do nothing unless EnableDragNDropHander is set.
''' </summary>
Public Class EnhancedListBox
    Inherits System.Windows.Forms.ListBox

    ''' <summary>
    ''' Raised after an item is inserted through the wrapper collection; Index is the position the
    ''' item now holds.
    ''' </summary>
    Public Event ItemAdded(ByVal sender As Object, ByVal e As ListBoxItemEventArgs)
    ''' <summary>
    ''' Raised after an item is removed through the wrapper collection; Index is the position the
    ''' item held before removal.
    ''' </summary>
    Public Event ItemRemoved(ByVal sender As Object, ByVal e As ListBoxItemEventArgs)
    ''' <summary>
    ''' Gate for all three drag handlers; it is off by default, so the list behaves as a plain
    ''' ListBox until it is enabled.
    ''' </summary>
    Private bEnableDragNDropHandler As Boolean = False
    Private oEnhancedListboxCollection As EnhancedListboxCollection
    'Drag'n'Drop
    Private iMinMovePixel As Integer = 10
    ''' <summary>
    ''' Client-coordinate point where the current drag began; (-1, -1) means no drag started by this
    ''' control is running, and DragDrop then moves nothing.
    ''' </summary>
    Private oMousePos As New Point(-1, -1)

    Public Sub New()
        MyBase.New()
        ' Without AllowDrop, DragOver and DragDrop are never raised, whatever
        ' EnableDragNDropHander says.
        Me.AllowDrop = True
        ' The wrapper keeps a reference back to this control, so its edits reach the base item
        ' list and raise this control's events.
        Me.oEnhancedListboxCollection = New EnhancedListboxCollection(Me)
    End Sub

    <System.ComponentModel.Description("Enables/Disables Drag'n'Drop handler. Warning: Don't use the SelectedIndexChanged event because it will not fire always if enabled."), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property EnableDragNDropHander() As Boolean
        Get
            EnableDragNDropHander = bEnableDragNDropHandler
        End Get
        Set(ByVal Value As Boolean)
            bEnableDragNDropHandler = Value
        End Set
    End Property

    Public Shadows Sub RefreshItem(ByVal index As Integer)
        MyBase.RefreshItem(index)
    End Sub
    Public Shadows Sub RefreshItems()
        MyBase.RefreshItems()
    End Sub
    ''' <summary>
    ''' Returns the EnhancedListboxCollection
    ''' </summary>
    Public Shadows ReadOnly Property Items() As EnhancedListboxCollection
        Get
            ' This hides the base Items property; code that holds the control as a plain ListBox
            ' still reaches the base collection and raises no ItemAdded or ItemRemoved.
            Items = Me.oEnhancedListboxCollection
        End Get
    End Property
    ''' <summary>
    ''' Returns the ObjectCollection of the base listbox (only for private use)
    ''' </summary>
    Private ReadOnly Property InnerItems() As ObjectCollection
        Get
            ' Lets the nested collection reach the base list, which the shadowing Items property
            ' otherwise hides.
            InnerItems = MyBase.Items
        End Get
    End Property
    ''' <summary>
    ''' Every wrapper insertion reports its index here; an override must call this base method or
    ''' ItemAdded stops firing.
    ''' </summary>
    Protected Overridable Sub OnItemAdded(ByVal index As Integer)
        RaiseEvent ItemAdded(Me, New ListBoxItemEventArgs(index))
    End Sub
    Protected Overridable Sub OnItemRemoved(ByVal index As Integer)
        RaiseEvent ItemRemoved(Me, New ListBoxItemEventArgs(index))
    End Sub

    Private Sub ListBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop
        If Me.EnableDragNDropHander Then
            Dim mOld As SelectionMode = Me.SelectionMode
            Dim iNew As Integer
            Dim iOld As Integer

            Try
                ' Drop coordinates arrive in screen space and are converted so they compare with
                ' oMousePos, which MouseMove stored in client space.
                Dim oDropPos As Point = PointToClient(New Point(e.X, e.Y))
                ' Example: start at (20, 30) and drop at (25, 45) differ by 15 on Y, more than 10,
                ' so the item moves. A drop within 10 pixels on both axes counts as a click and is
                ' ignored, and so is a drop with no recorded start point.
                If Me.oMousePos.X > 0 And Me.oMousePos.Y > 0 And _
                    (Math.Abs(Me.oMousePos.X - oDropPos.X) > Me.iMinMovePixel Or Math.Abs(Me.oMousePos.Y - oDropPos.Y) > Me.iMinMovePixel) Then
                    ' IndexFromPoint returns the row under the drop point, or -1 below the last
                    ' item, which the next check rejects.
                    iNew = Me.IndexFromPoint(oDropPos)
                    iOld = Me.SelectedIndex

                    If iNew >= 0 And iOld >= 0 And Not Me.SelectedItem Is Nothing Then
                        Dim o As Object = Me.SelectedItem

                        ' Selection is switched off while the object is removed and reinserted.
                        ' The old mode is then restored and the same object is selected at its new
                        ' place.
                        Me.SelectionMode = SelectionMode.None
                        ' Goes through the wrapper, so the move raises ItemRemoved for iOld and
                        ' then ItemAdded for iNew.
                        Me.Items.RemoveAt(iOld)
                        Me.Items.Insert(iNew, o)
                        Me.SelectionMode = mOld
                        Me.SelectedItem = o
                    End If
                End If
            Catch ex As Exception
            Finally
                ' Runs even when the move throws, whose exception is discarded above, so the list
                ' is not left with SelectionMode None.
                Me.SelectionMode = mOld
            End Try
        End If
    End Sub

    Private Sub ListBox_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragOver
        ' Unless Effect is set to Move here, DragDrop is not raised on this control.
        If Me.EnableDragNDropHander Then e.Effect = DragDropEffects.Move
    End Sub

    Private Sub SourceListBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If Me.EnableDragNDropHander AndAlso e.Button = MouseButtons.Left AndAlso Not Me.SelectedItem Is Nothing Then
            ' DoDragDrop returns only when the drag ends, so the point recorded at the first
            ' left-button move stays set through the DragDrop handler and is cleared afterwards.
            Me.oMousePos = New Point(e.X, e.Y)
            Me.DoDragDrop(SelectedItem, DragDropEffects.All)
            Me.oMousePos = New Point(-1, -1)
        End If
    End Sub
    ''' <summary>
    ''' ListboxCollection-container-class (Customized Object-Collection-Container)
    ''' </summary>
    Public Class EnhancedListboxCollection
        Implements System.Collections.IEnumerable

        ''' <summary>
        ''' The owning list holds all the data; this class stores nothing but this reference.
        ''' </summary>
        Private oOwnerListbox As EnhancedListBox

        Friend Sub New(ByVal owner As EnhancedListBox)
            Me.oOwnerListbox = owner
        End Sub
        ''' <summary>
        ''' Adds one item at a time, so one ItemAdded fires per element, in order.
        ''' </summary>
        Public Sub AddRange(ByVal items() As Object)
            For Each item As Object In items
                Me.Add(item)
            Next
        End Sub
        Public Sub AddRange(ByVal value As Windows.Forms.ListBox.ObjectCollection)
            For Each item As Object In value
                Me.Add(item)
            Next
        End Sub
        Public Sub Add(ByVal item As Object)
            ' Appending is an insert at Count, so the new last index is what gets reported.
            Me.Insert(Count, item)
        End Sub
        Public Sub Insert(ByVal index As Integer, ByVal item As Object)
            oOwnerListbox.InnerItems.Insert(index, item)
            oOwnerListbox.OnItemAdded(index)
        End Sub
        Public Sub Remove(ByVal item As Object)
            ' An item not in the list gives -1 and is skipped without raising ItemRemoved.
            Dim index As Integer = Me.IndexOf(item)
            If (index > -1) Then
                Me.RemoveAt(index)
            End If
        End Sub
        Public Sub Clear()
            ' Removes from the last index down, so the remaining indexes never shift and each
            ' ItemRemoved reports a position that is valid at that moment; an empty list raises
            ' nothing.
            For i As Integer = Count - 1 To 0 Step -1
                Me.RemoveAt(i)
            Next
        End Sub
        Public Sub RemoveAt(ByVal index As Integer)
            oOwnerListbox.InnerItems.RemoveAt(index)
            oOwnerListbox.OnItemRemoved(index)
        End Sub
        Public Function Contains(ByVal item As Object) As Boolean
            Return oOwnerListbox.InnerItems.Contains(item)
        End Function
        Public Sub CopyTo(ByVal destination() As Object, ByVal arrayIndex As Integer)
            oOwnerListbox.InnerItems.CopyTo(destination, arrayIndex)
        End Sub
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            GetEnumerator = oOwnerListbox.InnerItems.GetEnumerator()
        End Function
        Public Function IndexOf(ByVal value As Object) As Integer
            Return oOwnerListbox.InnerItems.IndexOf(value)
        End Function
        Public ReadOnly Property Count() As Integer
            Get
                Count = oOwnerListbox.InnerItems.Count
            End Get
        End Property
        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Item = oOwnerListbox.InnerItems(index)
            End Get
            Set(ByVal Value As Object)
                ' Replacing an item in place goes straight to the base list and raises neither
                ' ItemAdded nor ItemRemoved.
                oOwnerListbox.InnerItems(index) = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Event data carrying only the index of the added or removed item.
    ''' </summary>
    Public Class ListBoxItemEventArgs
        Inherits EventArgs

        Private iIndex As Integer

        Public Sub New(ByVal index As Integer)
            Me.iIndex = index
        End Sub
        Public ReadOnly Property Index() As Integer
            Get
                Index = iIndex
            End Get
        End Property
    End Class
End Class
