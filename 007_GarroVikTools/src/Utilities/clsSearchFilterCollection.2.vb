#Region "Imports statements"
Imports System.ComponentModel
Imports System.Reflection

#End Region

Namespace Utilities
#Region "Sortable List"
    ''' <summary>
    ''' <para>
    ''' This class wraps any class that implements <see cref="System.Collections.IList">System.Collections.IList</see>
    ''' and provides filtering and sorting.
    ''' </para>
    ''' <para>
    ''' It is based on the classes called clsFilteredList
    ''' and clsSortedList
    ''' </para>
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' Those versions were implementing the <see cref="System.Collections.IList">System.Collections.IList</see>
    ''' interface - this is more generic and more useful in rapid application developemnt.
    ''' It also means that these classes can be more easily used for data binding.
    ''' This version supports sorting on more than one property.
    ''' </para>
    ''' </remarks>
    Public Class clsSearchFilterCollection
        Implements IBindingList, IComponent

#Region " Declarative support "
        ''' <summary>
        ''' Declares enumeration values to specify the types of constant comparison
        ''' values can be used in items returned from the custom
        ''' collection's <c>Item</c> Property. See <see cref="IndexOf"/> for
        ''' a complete description.
        ''' </summary>
        Public Enum FilterOperandEnum
            Equals = 0
            NotEquals = 1
            ''' <summary>
            ''' Includes and NotIncludes compare the string forms as substrings, while Equals and
            ''' NotEquals use Object.Equals on the raw values.
            ''' </summary>
            Includes = 2
            NotIncludes = 3
        End Enum
#End Region

#Region " Declarations "
        ''' <summary>
        ''' Wraps <see cref="System.Collections.IList">System.Collections.IList</see> interface
        ''' for use by reflection
        ''' </summary>
        ''' <remarks>
        ''' By tying this class into IList and dealing with are objects
        ''' we need to do all this reflection crap eventually (sort by property
        ''' name etc.)
        ''' </remarks>
        Private oIBaseList As IList
        ''' <summary>
        ''' Hashtable in which the key is the name of the
        ''' property we can use to sort on, and the value
        ''' is the PropertyDescriptor so we can call the
        ''' getValue method
        ''' </summary>
        Private htPropertyHashTable As New Hashtable
        ''' <summary>
        ''' Used to modify the base list if the list
        ''' supports more detailed (binding) notifications
        ''' </summary>
        Private oIBindingList As IBindingList
        ''' <summary>
        ''' Our filtered list
        ''' </summary>
        Private alFilteredList As ArrayList
        ''' <summary>
        ''' Determine if the list is filtered
        ''' </summary>
        Private bIsFiltered As Boolean = False
        ''' <summary>
        ''' Determines if the list is sorted
        ''' </summary>
        Private bIsSorted As Boolean = False
        ''' <summary>
        ''' Sort by this descriptor
        ''' </summary>
        Private oSortByPropertyDescriptor As PropertyDescriptor
        ''' <summary>
        ''' As above but holds the full name (xx.yy.zz)
        ''' </summary>
        Private strFullPropertyName As String = String.Empty
        ''' <summary>
        ''' What direction are we sorting on
        ''' </summary>
        Private oSortDirection As System.ComponentModel.ListSortDirection = ListSortDirection.Ascending
        ''' <summary>
        ''' Holds our list sorted by property name and value
        ''' </summary>
        Private slSortedList As New ArrayList
        ''' <summary>
        ''' Determines if the list supports binding
        ''' </summary>
        Private bSupportsBinding As Boolean
        ''' <summary>
        ''' Holds the site for the component when it is hosted
        ''' on a designer surface (such as in this app!)
        ''' </summary>
        Private oISite As ISite = Nothing
        ''' <summary>
        ''' Returned by findChild when a nested object on the searched path is Nothing
        ''' </summary>
        Private Shared ReadOnly oMissingOwner As New Object

#End Region

#Region "events"
        ''' <summary>
        ''' ListChanged carries both this class's own filter and sort notifications and the events
        ''' forwarded from a binding source.
        ''' </summary>
        Event ListChanged As ListChangedEventHandler Implements IBindingList.ListChanged
        Event Disposed As EventHandler Implements IComponent.Disposed

#End Region

#Region "constructors"

        ''' <summary>
        ''' A Sortable, Filterable List object without a base list.
        ''' Use <see cref="setBaseList"/> to set the list to wrap.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' set the base list
        ''' </summary>
        Public Sub setBaseList(ByRef list As IList)
            ' Replacing the list keeps the property cache, filter and sort state as they were.
            If Me.oIBindingList IsNot Nothing Then
                RemoveHandler Me.oIBindingList.ListChanged, AddressOf Me.SourceChanged
                Me.oIBindingList = Nothing
                Me.bSupportsBinding = False
            End If
            Me.oIBaseList = list

            If TypeOf Me.BaseList Is IBindingList Then
                Me.bSupportsBinding = True
                Me.oIBindingList = CType(Me.BaseList, IBindingList)
                AddHandler Me.oIBindingList.ListChanged, AddressOf Me.SourceChanged
            End If
        End Sub


        ''' <summary>
        ''' A Sortable, Filterable List object 
        ''' </summary>
        ''' <param name="List">Collection of objects to wrap 
        ''' and sunsequently sort
        ''' </param>
        Public Sub New(ByRef list As IList)
            Me.oIBaseList = list

            ' No filter exists yet in a constructor, so BaseList here is the list just passed in.
            ' Through this handler the source list keeps a reference to this wrapper.
            If TypeOf Me.BaseList Is IBindingList Then
                Me.bSupportsBinding = True
                Me.oIBindingList = CType(Me.BaseList, IBindingList)
                AddHandler Me.oIBindingList.ListChanged, AddressOf Me.SourceChanged
            End If
        End Sub
#End Region

#Region " IList implementation for sort and filtered lists"
        ''' <summary>
        ''' Returns the correct <c>System.Collections.IList</c> implementation
        ''' for the current state of the data (sorted or filtered or both)
        ''' Sort and Filter really act on this list - not the base list
        ''' </summary>
        Public ReadOnly Property BaseList() As IList
            Get
                ' Every IList member that goes through BaseList sees the filtered ArrayList while
                ' a filter is active and the wrapped list otherwise. IIf evaluates both arguments,
                ' which is harmless here because both are plain fields.
                Return CType(IIf(bIsFiltered, alFilteredList, oIBaseList), IList)
            End Get
        End Property
        ''' <summary>
        ''' Returns <see langword="true"/> if the current collection
        ''' is of a fixed size. Otherwise returns <c>False</c>.
        ''' By definition, arrays are a fixed size.
        ''' </summary>
        Public ReadOnly Property IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
            Get
                ' While filtered this reports the filtered ArrayList's value, not the wrapped
                ' list's.
                Return BaseList.IsFixedSize
            End Get
        End Property
        ''' <summary>
        ''' Returns <see langword="true"/> if the current collection
        ''' is can be modified. Otherwise returns <c>False</c>.
        ''' </summary>
        Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
            Get
                ' This reports the wrapped list's value, and True while no list is set. Add, Insert,
                ' Remove and the Item setter forward to BaseList.
                Return Me.oIBaseList Is Nothing OrElse Me.oIBaseList.IsReadOnly
            End Get
        End Property
        ''' <summary>
        ''' Gets or sets an item at the specified index. Not intended as 
        ''' primary means of setting items. Use the Add and Insert
        ''' methods for such purposes.
        ''' </summary>
        ''' <param name="index">The index of the item</param>
        ''' <value>The item to place at the specified index</value>
        Public Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
            Get
                ' A negative index yields Nothing instead of an exception. An index past the end
                ' of the sorted list also yields Nothing through getSortedItem, while the unsorted
                ' path relies on BaseList's own bounds check.
                If index < 0 Then
                    Return Nothing
                Else
                    'repoint the index to the shadow array if neccessary
                    If Me.IsSorted Then
                        Return Me.getSortedItem(index)
                    Else
                        Return Me.BaseList(index)
                    End If
                End If
            End Get
            Set(ByVal value As Object)
                'if the list is sorted, the item we need to set needs
                'to be located and the index translated.
                If Me.IsSorted Then
                    ' The sorted position is mapped back to a BaseList position by reference
                    ' lookup. With duplicate items, IndexOf finds the first one.
                    Dim baseIndex As Integer = Me.BaseList.IndexOf(Me.getSortedItem(index))
                    Me.BaseList(baseIndex) = value

                    ' A binding source raises ListChanged, and SourceChanged re-sorts for any
                    ' change other than an add. Only plain lists need the explicit sort here.
                    If Not Me.bSupportsBinding Then
                        'we need to re-sort this list
                        Me.doSort()
                    End If

                    Return
                End If

                'set the item
                Me.BaseList(index) = value
            End Set
        End Property
        ''' <summary>
        ''' Adds an item to the collection and returns the index.
        ''' </summary>
        ''' <param name="oValue">The <c>Object</c> to add to the collection.</param>
        Public Function Add(ByVal oValue As Object) As Integer Implements System.Collections.IList.Add
            ' While filtered, BaseList is the filtered ArrayList, so the item is added there and
            ' also to the wrapped list. Insert and Remove act on BaseList alone.
            Dim intIndex As Integer = Me.BaseList.Add(oValue)
            If Me.bIsFiltered Then
                Me.oIBaseList.Add(oValue)
            End If
            Return intIndex
        End Function
        ''' <summary>
        ''' Clears the collection of all items
        ''' </summary>
        Public Sub Clear() Implements System.Collections.IList.Clear
            Me.BaseList.Clear()

            ' Emptying the cache makes the next getPropertyDescriptor rebuild it from the list or
            ' item type.
            Me.htPropertyHashTable = New Hashtable
        End Sub
        ''' <summary>
        ''' Returns True if the passed object is in the list.
        ''' </summary>
        ''' <param name="oValue">The Object to test</param>
        Public Function Contains(ByVal oValue As Object) As Boolean Implements System.Collections.IList.Contains
            Return BaseList.Contains(oValue)
        End Function
        ''' <summary>
        ''' Returns the index of a given Object in the collection.
        ''' Call this method to determine the existence
        ''' of an object in the collection based on the comparison
        ''' conditional used by the <see cref="ApplyFilter">ApplyFilter Method</see>.
        ''' </summary>
        ''' <param name="oValue">The <c>Object</c> to locate in the collection.</param>
        Public Function IndexOf(ByVal oValue As Object) As Integer Implements System.Collections.IList.IndexOf
            If Me.IsSorted Then
                'repoint the index to the shadow array
                Dim intCounter As Integer = 0

                ' Positions are those of slSortedList, matching the Item getter while sorted. The
                ' first item for which Equals holds wins.
                For Each oListItem As ListItem In Me.slSortedList
                    If oListItem.Item.Equals(oValue) Then
                        Return intCounter
                    End If

                    intCounter += 1
                Next

                'not found
                Return -1
            Else
                'pass to the BaseList
                Return Me.BaseList.IndexOf(oValue)
            End If
        End Function
        ''' <summary>
        ''' Inserts an object into the collection at the specified index
        ''' </summary>
        ''' <param name="index">The index at which to insert the object</param>
        ''' <param name="oValue">The <c>Object</c> to insert into the collection.</param>
        Public Sub Insert(ByVal index As Integer, ByVal oValue As Object) Implements System.Collections.IList.Insert
            Me.BaseList.Insert(index, oValue)
        End Sub
        ''' <summary>
        ''' Removes a given object from the collection
        ''' </summary>
        ''' <param name="oValue">The <c>Object</c> to remove from the collection.</param>
        Public Sub Remove(ByVal oValue As Object) Implements System.Collections.IList.Remove
            Me.BaseList.Remove(oValue)
        End Sub
        ''' <summary>
        ''' Removes the specified object from the collection.
        ''' </summary>
        ''' <param name="index">The discrete index at which to remove the object.</param>
        Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
            Dim intIndex As Integer = index

            If Me.IsSorted Then
                'locate the item in the shadow array, and fire the event
                Dim obj As Object = Me.getSortedItem(intIndex)
                intIndex = Me.BaseList.IndexOf(obj)

                ' An item not found in BaseList leaves every list unchanged.
                If intIndex >= 0 Then
                    If Me.bIsFiltered Then
                        ' intIndex came from BaseList, which is alFilteredList while filtered, so
                        ' this removes the same item from the filtered view.
                        Me.alFilteredList.RemoveAt(intIndex)
                    End If

                    'remove the item
                    Me.oIBaseList.Remove(obj)

                    'the shadow array is stored in display order
                    intIndex = index
                    ' A binding source re-sorts through SourceChanged.
                    If Not Me.bSupportsBinding Then
                        Me.slSortedList.RemoveAt(intIndex)
                    End If
                End If
            Else
                'just handle the removal
                Dim obj As Object = Me.BaseList(intIndex)
                ' The same split applies here: the item is found in BaseList but removed from the
                ' wrapped list by reference, then dropped from the filtered list at its view
                ' position.
                Me.oIBaseList.Remove(obj)

                If Me.bIsFiltered Then
                    Me.alFilteredList.RemoveAt(intIndex)
                End If
            End If

            ' A binding source reports the deletion through SourceChanged.
            If Not Me.bSupportsBinding Then
                RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.ItemDeleted, intIndex))
            End If
        End Sub
        ''' <summary>
        ''' Returns an <c>IEnumerator</c> that can iterate through the list.
        ''' </summary>
        ''' <remarks>If the collection is sorted, return a special enumerator
        ''' that uses the sorted list as opposed to the underlying BaseList
        ''' </remarks>
        Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            If Me.IsSorted Then
                ' The enumerator reads slSortedList itself, not a copy, so a re-sort during
                ' enumeration changes what it yields.
                Return New SortedEnumerator(Me.slSortedList, Me.SortDirection)
            Else
                ' Unsorted enumeration walks BaseList, which means only the filtered items while a
                ' filter is active.
                Return Me.BaseList.GetEnumerator
            End If
        End Function
#End Region

#Region " Sort and Filter private and public methods "

        ''' <summary>
        ''' Applies an additional filter parameter to the details
        ''' already in the filter collection applyAdditionalFilter
        ''' will take the values already in the filter collection and
        ''' further filter them down, depending upon the parameters passed in.
        ''' Subsequent calls to GetEnumerator, will enumerate using this new
        ''' criteria. ApplyAdditionalFilter can be called many times to apply
        ''' consecutive filters to the master list.
        ''' Calling removefilter, will add back the values into the filter
        ''' collection.
        ''' </summary>
        ''' <param name="strProperty">The property/field name to sort upon</param>
        ''' <param name="oCompareValue">The value of the property/field to sort upon</param>
        ''' <remarks>applyAdditionalFilter is identical to calling applyAdditionalFilter 
        ''' and explictly specifying <see cref="FilterOperandEnum.Equals">equals</see>.</remarks>
        Public Sub applyAdditionalFilter(ByVal strProperty As String, _
    ByVal oCompareValue As Object)
            Me.applyAdditionalFilter(strProperty, oCompareValue, _
            FilterOperandEnum.Equals)
        End Sub


        ''' <summary>
        ''' Applies an additional filter parameter to the details
        ''' already in the filter collection applyAdditionalFilter
        ''' will take the values already in the filter collection and
        ''' further filter them down, depending upon the parameters passed in.
        ''' Subsequent calls to GetEnumerator, will enumerate using this new
        ''' criteria. ApplyAdditionalFilter can be called many times to apply
        ''' consecutive filters to the master list.
        ''' Calling removefilter, will add back the values into the filter
        ''' collection.
        ''' </summary>
        ''' <param name="strProperty">The property/field name to filter upon</param>
        ''' <param name="oCompareValue">The value of the property/field to filter upon</param>
        ''' <param name="oFilterEnum">The comparison operator
        ''' </param>
        Public Sub applyAdditionalFilter(ByVal strProperty As String, _
        ByVal oCompareValue As Object, _
        ByVal oFilterEnum As FilterOperandEnum)

            Dim oPropertyDescriptor As PropertyDescriptor

            'get the property descriptor from the strProperty name
            oPropertyDescriptor = getPropertyDescriptor(strProperty)

            ' A name that is not in the property cache leaves the filter unchanged and raises no
            ' event.
            If Not oPropertyDescriptor Is Nothing Then
                ' This narrows the current filtered list; without an active filter it starts from
                ' the full wrapped list. Either way the result is a new ArrayList that replaces
                ' alFilteredList.
                If Me.bIsFiltered Then
                    Me.alFilteredList = _
                    CType(Me.addToFilteredList(New ArrayList, _
                                     Me.alFilteredList, _
                                     strProperty, _
                                     oCompareValue, _
                                     oFilterEnum), _
                            ArrayList)

                Else
                    Me.alFilteredList = _
                        CType(Me.addToFilteredList(New ArrayList, _
                                         Me.oIBaseList, _
                                         strProperty, _
                                         oCompareValue, _
                                         oFilterEnum), _
                                ArrayList)
                End If

                Me.bIsFiltered = True

                'if the list is also sorted, re-sort it
                If Me.IsSorted Then
                    ' slSortedList still refers to items of the previous view, so it must be
                    ' rebuilt from the new BaseList.
                    Me.doSort()
                End If

                ' Reset tells bound controls to re-read every row, since any number of rows may
                ' have left the view.
                RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, 0))

            End If
        End Sub
        ''' <summary>
        ''' Shared helper for method with same name (with optional filter operand
        ''' enumeration. ApplyAdditionalFilter calls this shared method, which is 
        ''' also called by applyfilter. Abstracting this code to a shared method 
        ''' makes it easier to maintain and debug.
        ''' </summary>
        ''' <param name="oFilteredList">The filteredlist object to pass in.</param>
        ''' <param name="oBaseList"></param>
        ''' <param name="strProperty"></param>
        ''' <param name="oCompareValue"></param>
        ''' <param name="oFilterEnum"></param>
        ''' <remarks></remarks>
        Private Function addToFilteredList(ByVal oFilteredList As IList, _
        ByVal oBaseList As IList, _
        ByVal strProperty As String, _
        ByVal oCompareValue As Object, _
        ByVal oFilterEnum As FilterOperandEnum) As IList

            Dim oVal As Object
            Dim oPropertyDescriptor As PropertyDescriptor

            'get the property descriptor from the strProperty name
            oPropertyDescriptor = getPropertyDescriptor(strProperty)

            'loop through the values, and add to the 
            'filtered list as necessary, based upon the 
            'filter operand type
            For Each oItem As Object In oBaseList
                oVal = Me.getValue(oItem, oPropertyDescriptor, strProperty)

                Select Case oFilterEnum
                    Case FilterOperandEnum.Equals
                        ' Object.Equals is type-aware: a boxed Integer 5 is not equal to a Long 5
                        ' or to the string "5", so the compare value must have the property's
                        ' exact type. A property value of Nothing equals only a compare value of
                        ' Nothing.
                        If Object.Equals(oVal, oCompareValue) Then
                            oFilteredList.Add(oItem)
                        End If

                    Case FilterOperandEnum.NotEquals
                        If Not Object.Equals(oVal, oCompareValue) Then
                            oFilteredList.Add(oItem)
                        End If

                    Case FilterOperandEnum.Includes
                        ' Any exception here, including one from a Nothing compare value or
                        ' property value, is swallowed and the item is left out. With a Nothing
                        ' compare value both Includes and NotIncludes produce an empty list.
                        Try
                            Dim strValue As String = oVal.ToString
                            Dim strCompareValue As String = oCompareValue.ToString
                            ' This is a substring test at any position, and LastIndexOf(String) is
                            ' case-sensitive and culture-sensitive. Example: "Smithson" includes
                            ' "son" but not "Son".
                            If strValue.LastIndexOf(strCompareValue) <> -1 Then
                                oFilteredList.Add(oItem)
                            End If
                        Catch
                            'one of the values couldn't be converted to string
                        End Try

                    Case FilterOperandEnum.NotIncludes
                        Try
                            Dim strValue As String = oVal.ToString
                            Dim strCompareValue As String = oCompareValue.ToString
                            If strValue.LastIndexOf(strCompareValue) = -1 Then
                                oFilteredList.Add(oItem)
                            End If
                        Catch
                            'one of the values couldn't be converted to string
                        End Try
                End Select
            Next

            Return oFilteredList
        End Function


        ''' <summary>
        ''' <para>
        ''' Basic overload of the <c>Apply Filter</c> method. This overload allows the caller to
        ''' Filter directly on a simple string or another <c>System.Object</c> without
        ''' having to construct another custom collection.
        ''' </para>
        ''' </summary>
        ''' <param name="strProperty">The property/field name to filter upon</param>
        ''' <param name="oCompareValue">The value of the property/field to filter upon</param>
        ''' <remarks>All enumerations are identical to calling ApplyFilter and explictly specifying 
        ''' <c>Filter.Equals
        ''' </c>.</remarks>
        Public Sub applyFilter(ByVal strProperty As String, _
                                     ByVal oCompareValue As Object)

            Me.applyFilter(strProperty, oCompareValue, _
            FilterOperandEnum.Equals)
        End Sub
        ''' <summary>
        ''' <para>
        ''' Basic overload of the <c>Apply Filter</c> method. This overload allows the caller to
        ''' Filter directly on a simple string or another <c>System.Object</c> without
        ''' having to construct another custom collection.
        ''' </para>
        ''' </summary>
        ''' <param name="strProperty">The property/field name to filter upon</param>
        ''' <param name="oCompareValue">The value of the property/field to filter upon</param>
        ''' <param name="oFilterEnum">The comparison operator
        ''' </param>
        Public Sub applyFilter(ByVal strProperty As String, _
                            ByVal oCompareValue As Object, _
                            ByVal oFilterEnum As FilterOperandEnum)


            Dim oPropertyDescriptor As PropertyDescriptor
            Dim oListItem As Object
            Dim oObjValue As Object

            'get the property descriptor from the strProperty name
            oPropertyDescriptor = getPropertyDescriptor(strProperty)


            If Not oPropertyDescriptor Is Nothing Then
                Me.alFilteredList = New ArrayList

                ' This always starts from the full wrapped list, so any earlier filter is
                ' discarded rather than combined.
                For Each oListItem In Me.oIBaseList
                    oObjValue = Me.getValue(oListItem, oPropertyDescriptor, strProperty)

                    Select Case oFilterEnum
                        Case FilterOperandEnum.Equals
                            ' The same comparison rules as addToFilteredList apply: Equals is
                            ' type-aware, and a Nothing property value equals only a Nothing compare value.
                            If Object.Equals(oObjValue, oCompareValue) Then
                                Me.alFilteredList.Add(oListItem)
                            End If

                        Case FilterOperandEnum.NotEquals
                            If Not Object.Equals(oObjValue, oCompareValue) Then
                                Me.alFilteredList.Add(oListItem)
                            End If

                        Case FilterOperandEnum.Includes
                            Try
                                Dim strValue As String = oObjValue.ToString
                                Dim strCompareValue As String = oCompareValue.ToString
                                If strValue.LastIndexOf(strCompareValue) <> -1 Then
                                    Me.alFilteredList.Add(oListItem)
                                End If
                            Catch
                                'one of the values couldn't be converted to string
                            End Try

                        Case FilterOperandEnum.NotIncludes
                            Try
                                Dim strValue As String = oObjValue.ToString
                                Dim strCompareValue As String = oCompareValue.ToString
                                If strValue.LastIndexOf(strCompareValue) = -1 Then
                                    Me.alFilteredList.Add(oListItem)
                                End If
                            Catch
                                'one of the values couldn't be converted to string
                            End Try
                    End Select
                Next oListItem

                Me.bIsFiltered = True

                'if the list is also sorted, re-sort it
                If Me.IsSorted Then
                    Me.doSort()
                End If

                RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, 0))

            End If
        End Sub
        ''' <summary>
        ''' Removes any filters acting upon the list and resets the collection to
        ''' its base values.
        ''' </summary>
        Public Sub RemoveFilter()
            ' Without an active filter this is a no-op and raises no ListChanged.
            If Me.bIsFiltered Then
                Me.alFilteredList = Nothing
                Me.bIsFiltered = False

                If Me.IsSorted Then
                    ' Re-sorting makes slSortedList hold the full wrapped list again instead of
                    ' the removed filtered items.
                    Me.doSort()
                End If

                RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, 0))
            End If
        End Sub
        ''' <summary>
        ''' Applies a property sort to the list.
        ''' Sorting is handled by the clsshadowList class that simply holds a 
        ''' value (used as the sort criterion) and an object (reference to the 
        ''' list intem from which the value came from.
        ''' </summary>
        ''' <param name="strProperty">The full (possibly dotted) name of the property
        ''' (or field in Field terminology) to sort on.</param>
        ''' <param name="oDirection">Direction to sort (Ascending or Descending)
        ''' Sort Order Direction. <c>Ascending</c> sorts from smallest value to 
        ''' largest. <c>Descending</c>, sorts from largest to smallest.
        ''' </param>
        ''' <remarks></remarks>
        Public Sub applySort(ByVal strProperty As String, _
                             ByVal oDirection As ListSortDirection)

            ' The descriptor comes from the cache by full name. An unknown name gives Nothing, and
            ' doSort then orders by the items themselves. strFullPropertyName is kept so getValue
            ' can locate nested owners.
            oSortByPropertyDescriptor = getPropertyDescriptor(strProperty)
            strFullPropertyName = strProperty
            ApplySort(oSortByPropertyDescriptor, oDirection)
        End Sub
        ''' <summary>
        ''' Applies a property sort to the list.
        ''' Sorting is handled by the clsshadowList class that simply holds a 
        ''' value (used as the sort criterion) and an object (reference to the 
        ''' list intem from which the value came from.
        ''' </summary>
        ''' <param name="oDirection">Direction to sort Ascending or Descending
        ''' Sort Order Direction. <c>Ascending</c> sorts from smallest value to 
        ''' largest. <c>Descending</c>, sorts from largest to smallest.
        ''' </param>
        ''' <param name="oProperty">PropertyDescriptor objecty representing the sort
        ''' property</param>
        ''' <remarks></remarks>
        Public Sub ApplySort(ByVal oProperty As PropertyDescriptor, ByVal oDirection As ListSortDirection) Implements System.ComponentModel.IBindingList.ApplySort

            ' When a binding control calls this directly, strFullPropertyName keeps whatever
            ' applySort last stored. getValue uses it only for items whose type is not the
            ' descriptor's ComponentType.
            Me.oSortByPropertyDescriptor = oProperty
            Me.oSortDirection = oDirection
            Me.doSort()
        End Sub

        ''' <summary>
        ''' This private support method actually performs the sort for us and passed 
        ''' back the new ArrayList. It can be called from either overload of the 
        ''' public ApplySort method.
        ''' </summary>
        ''' <remarks>Logic to capture null value check and set appropriate 'falsies'
        ''' added 5/16/2007</remarks>
        Private Sub doSort()

            'empty the sorted list
            Me.slSortedList.Clear()

            Dim oListItem As Object
            Dim oNewListItem As Object

            'If there is no sort property we just build the index list.
            If Me.oSortByPropertyDescriptor Is Nothing Then
                ' With no descriptor each item is its own key, so ordering follows
                ' ListItem.CompareTo on the items: IComparable if implemented, else equality, else
                ' ToString.
                For Each oListItem In Me.BaseList
                    Me.slSortedList.Add(New ListItem(oListItem, oListItem))
                Next

            Else
                Dim oValueType As Type = Nothing

                For Each oListItem In Me.BaseList
                    oNewListItem = Me.getValue(oListItem, oSortByPropertyDescriptor, Me.strFullPropertyName)

                    ' The first non-null value fixes the type used to pick substitutes for later
                    ' nulls. Example: values Nothing, "b", "a" give keys "", "b", "a", and the
                    ' ascending order is "", "a", "b".
                    If oNewListItem IsNot Nothing AndAlso oValueType Is Nothing Then
                        oValueType = oNewListItem.GetType
                    ElseIf oNewListItem Is Nothing AndAlso oValueType IsNot Nothing Then
                        ' Nulls become DateTime.MinValue or an empty string, so they sort before
                        ' real values when ascending. For any other type getNullEquivalent returns
                        ' Nothing and the key stays Nothing.
                        oNewListItem = getNullEquivalent(oValueType)
                    ElseIf oNewListItem Is Nothing AndAlso oValueType Is Nothing Then
                        ' A null seen before any non-null value starts one scan for the first
                        ' non-null value to fix the key type. If every value is Nothing the type
                        ' falls back to String, so every key becomes an empty string. After this
                        ' branch oValueType is set, so the scan runs at most once per sort.
                        For Each oTempItem In Me.BaseList
                            Dim oTempFakeValue As Object = Me.getValue(oTempItem, oSortByPropertyDescriptor, strFullPropertyName)
                            If oTempFakeValue Is Nothing Then
                                Continue For
                            Else
                                oValueType = oTempFakeValue.GetType()
                                Exit For
                            End If
                        Next
                        If oValueType Is Nothing Then
                            oValueType = GetType(String)
                        End If
                        oNewListItem = getNullEquivalent(oValueType)
                    End If

                    Me.slSortedList.Add(New ListItem(oNewListItem, oListItem))
                Next

            End If
            'Sort the ArrayList.
            Me.slSortedList.Sort()
            'If sorting is descending, reverse the list.
            If Me.SortDirection = ListSortDirection.Descending Then
                ' The descending order is stored physically, so index 0 of slSortedList holds the
                ' largest key. Item, IndexOf and SortedEnumerator all read the list in stored
                ' order. ArrayList.Sort is not stable, so items with equal keys may change their
                ' relative order on each re-sort.
                Me.slSortedList.Reverse()
            End If

            'OK, enough processing. The list is now sorted
            Me.bIsSorted = True

            'notify subscribers that the list has changed
            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, 0))
        End Sub
        ''' <summary>
        ''' Private method that allows me to undo the sort, once it has been applied to the collection of objects.
        ''' </summary>
        Private Sub undoSort()
            Me.slSortedList.Clear()
            Me.oSortByPropertyDescriptor = Nothing
            Me.oSortDirection = ListSortDirection.Ascending
            Me.bIsSorted = False

            'notify subscribers that the list has changed
            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, 0))
        End Sub
#End Region


#Region " ICollection implementation "
        ''' <summary>
        ''' The original count of all items in the collection.
        ''' </summary>
        Public ReadOnly Property BaseListCount() As Integer
            Get
                Return Me.oIBaseList.Count
            End Get
        End Property
        ''' <summary>
        ''' Returns the current number of elements listed in the collection.
        ''' </summary>
        ''' <remarks>This returns the number of ALL elements in the collection
        ''' (regardless of whether it is sorted or filtered.</remarks>
        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                ' This counts BaseList, so the result is the number of filtered items while a
                ' filter is active. BaseListCount always gives the wrapped list's count.
                Return Me.BaseList.Count
            End Get
        End Property
        ''' <summary>
        ''' Copies all elements of the collection to a one-dimensional
        ''' <c>System.Array</c>, starting at the specified index of the target array.
        ''' </summary>
        ''' <param name="array">A one-dimensional <c>System.Array</c> that is the
        ''' <i>destination</i> of the elements copied from the collection.
        ''' <see cref="System.Array">System.Array</see></param>
        ''' <param name="index">The index in array at which copying begins.</param>
        Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
            ' Items are copied in BaseList order, not in sorted order.
            Me.BaseList.CopyTo(array, index)
        End Sub
        ''' <summary>
        ''' Returns <see langword="true"/> if the current collection
        ''' is synchronized. Otherwise returns <c>False</c>.
        ''' </summary>
        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                Return Me.BaseList.IsSynchronized
            End Get
        End Property
        ''' <summary>
        ''' Specifies the object against which synchronization is performed.
        ''' </summary>
        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                ' SyncRoot switches object when a filter is applied or removed, so a lock taken
                ' before the change is not on the same object as one taken after.
                Return Me.BaseList.SyncRoot
            End Get
        End Property

#End Region

#Region " Support methods (private and public) "

        ''' <summary>
        ''' Get the 'null value' equivalents for the most
        ''' frequently sorted types base sort mechanism)
        ''' </summary>
        ''' <param name="oType">The type to be compared against</param>
        ''' <returns>The 'null value' equivalent</returns>
        ''' <remarks>
        ''' To extend the null value equivalents, alter this method
        ''' adding in more types as needed.
        ''' </remarks>
        Private Function getNullEquivalent(ByVal oType As Type) As Object
            ' Select Case True runs the first Case whose condition is True, and types are matched
            ' by identity. Any other type, including numeric types, gets Nothing.
            Select Case True
                Case oType Is GetType(System.DateTime)
                    Return System.DateTime.MinValue

                Case oType Is GetType(String)
                    Return String.Empty

                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Find a property descriptor for the passed property. This is a
        ''' 'top level' property. It does NOT drill through sublevels
        ''' and find child properties. However the property can have any number
        ''' of dots in it to find sub (nested) objects.
        ''' </summary>
        ''' <param name="strProperty">The full property name to find. It can be dotted.
        ''' </param>
        ''' <returns>The property descriptor</returns>
        ''' <remarks>
        ''' Loops through all the properties in the sort list the first time.
        ''' On subsequent calls the properties are found in the hashtable of
        ''' properties stored by name. If the collection has no items, uses
        ''' the .NET framework type fields to see if there is a default indexed
        ''' property, in which case it will use the return type of this to 
        ''' find the property descriptors needed.
        ''' </remarks>
        Private Function getPropertyDescriptor(ByVal strProperty As String) As PropertyDescriptor
            Dim oType As Type = Nothing

            ' An empty name returns Nothing, while a name of Nothing makes .Length throw.
            If Not strProperty.Length > 0 Then
                Return Nothing
            End If

            'empty the hashtable if needed and fill with all sort properties
            If Me.htPropertyHashTable.Count = 0 Then
                Dim props As PropertyDescriptorCollection = Nothing

                ' For a typed list the element type comes from the default indexed property.
                ' Example: List(Of T) exposes Item returning T, so T is scanned, with dotted names
                ' for nested reference properties. An ArrayList, or BaseList while filtered, has
                ' Item returning Object, which yields no properties and leaves the table empty for
                ' the fallback below.
                For Each mi As MemberInfo In Me.BaseList.GetType.GetDefaultMembers
                    If mi.MemberType = MemberTypes.Property Then
                        'if there is a default indexed property (such as 
                        'in the generic collection) - find the property
                        'based upon the type of the default property.
                        oType = CType(mi, PropertyInfo).GetGetMethod.ReturnType

                        'add into the hastable
                        hashProperties(oType, Me.htPropertyHashTable)
                        ' Only the first default property is used.
                        Exit For
                    End If
                Next

                'we couldn't find in the hashtable (don't know the list type)
                'so, if the list contains at least one item, get the type 
                'from the 1st item and use that to find the property details.
                If Me.htPropertyHashTable.Count = 0 Then
                    If Me.BaseList.Count > 0 Then
                        ' This fallback uses only the runtime type of the first item and hashes
                        ' only its top-level names. Dotted names are not available on this path,
                        ' and later items of other types are not considered.
                        oType = Me.BaseList.Item(0).GetType
                        props = TypeDescriptor.GetProperties(oType)

                        For Each prop As PropertyDescriptor In props
                            Me.htPropertyHashTable.Item(prop.Name) = prop
                        Next

                    Else
                        ' An empty list with no typed indexer cannot be described. The table stays
                        ' empty, so the next call tries again.
                        Throw New Exception("Could not determine the item type in the collection")
                    End If
                End If
            End If

            'finally, if we have found any properties, find the
            'one we are interested in in the hashtable
            If Me.htPropertyHashTable.ContainsKey(strProperty) Then
                ' Hashtable keys compare by String.Equals, so the name is case-sensitive and must
                ' match the full dotted form, such as "Address.City".
                Return CType(Me.htPropertyHashTable.Item(strProperty), PropertyDescriptor)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Creates a hashtable property set - in which the hash key is the propertyname
        ''' and the value is the PropertyDesciptor - the property descriptor can be used to extract 
        ''' the actual value of the property
        ''' </summary>
        ''' <param name="itemType">The type of the object that is to be analysed</param>
        ''' <remarks></remarks>
        Private Sub hashProperties(ByVal itemType As Type, ByVal oPropertyHash As Hashtable)
            hashProperties(String.Empty, itemType, oPropertyHash)
        End Sub

        ''' <summary>
        ''' Creates a hashtable property set - in which the hash key is the propertyname
        ''' and the value is the PropertyDesciptor - the property descriptor can be used to extract 
        ''' the actual value of the property
        ''' </summary>
        ''' <param name="propertyNamePrefix">The current full property qualifier (prefix) (xx.yy)</param>
        ''' <param name="itemType">The type of the object that is to be analysed</param>
        ''' <param name="oPropertyHash">The hashtable to which the property name and descriptor combination
        ''' is to be added</param>
        ''' <remarks></remarks>
        Private Sub hashProperties(ByVal propertyNamePrefix As String, ByVal itemType As Type, ByVal oPropertyHash As Hashtable)
            Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(itemType)

            For Each prop As PropertyDescriptor In props
                ' A property of the same type as the one being scanned throws, at every level of
                ' the recursion.
                If prop.PropertyType Is itemType Then
                    Throw New SystemException("Nested types are not supported")
                End If

                If isSortableType(prop.PropertyType) Then
                    ' Example: prefix "Address" and property "City" give "Address.City". At the
                    ' top level the name has no prefix.
                    Dim fullPropName As String = CType(IIf(propertyNamePrefix.Length > 0, propertyNamePrefix & "." & prop.Name, prop.Name), String)

                    'if the property is a 'nested' type - drill down (recursively) until we have just 'normal' properties
                    'this only works for types without reentrancy (more than one time through)
                    'nested lists are not sortable anyway
                    If isNestedType(prop.PropertyType) Then
                        ' Nested reference types are not hashed themselves, only their leaf
                        ' properties, so "Address" alone is not a valid sort or filter name.
                        hashProperties(fullPropName, prop.PropertyType, oPropertyHash)
                    Else
                        'add into the hash
                        oPropertyHash.Add(fullPropName, prop)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Determines if the passed item is a type we can 
        ''' hash and sort on
        ''' </summary>
        ''' <param name="oType">The type to be tested</param>
        ''' <returns>True if we can sort on the type, false if not</returns>
        ''' <remarks></remarks>
        Private Function isSortableType(ByVal oType As Type) As Boolean
            ' Only ArrayList and CollectionBase subclasses are excluded. Other collection types,
            ' such as generic lists, pass this test and are then descended into as nested types.
            If Not oType.Equals(GetType(System.Collections.ArrayList)) AndAlso Not oType.IsSubclassOf(GetType(CollectionBase)) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Determines if the passed item is a true nested type
        ''' </summary>
        ''' <param name="oType">The type to be tested</param>
        ''' <returns>True | False</returns>
        ''' <remarks></remarks>
        Private Function isNestedType(ByVal oType As Type) As Boolean
            ' Value types, including DateTime, Decimal and enums, are leaves, and so are String
            ' and Object. Every other reference type is descended into.
            If Not oType.IsValueType AndAlso _
                                        Not oType.Equals(GetType(String)) AndAlso _
                                        Not oType.Equals(GetType(System.Object)) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Returns the underlying object held in the ListItem class at index
        ''' position
        ''' </summary>
        ''' <param name="index">The index into the ArrayList object</param>
        Private Function getSortedItem(ByVal index As Integer) As Object
            ' An index at or past Count yields Nothing. A negative index is passed to ArrayList,
            ' which throws.
            If index < Me.slSortedList.Count Then
                Return CType(Me.slSortedList(index), ListItem).Item
            End If

            'no item returned if index out of range
            Return Nothing
        End Function

        ''' <summary>
        ''' Finds nested objects. Invokes itself recursively. This method 
        ''' is useful when passed an object and you want to extract a 
        ''' sub object
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <param name="oProperty"></param>
        ''' <param name="strFullPropertyName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function findChild(ByVal obj As Object, ByVal oProperty As PropertyDescriptor, ByVal strFullPropertyName As String) As Object
            Return findChild(obj, oProperty, strFullPropertyName, String.Empty)
        End Function

        ''' <summary>
        ''' Finds nested objects. Invokes itself recursivelys. This method is
        ''' useful when passed an object and you want to extract a 
        ''' sub object
        ''' </summary>
        ''' <param name="obj">The object to analyse</param>
        ''' <param name="oProperty">The principal property we are searching for</param>
        ''' <param name="strFullPropertyName">The full name of the property such as XX.YY 
        ''' where XX is the root object and YY is the property to be analysed.</param>
        ''' <param name="recursiveName">Used to form the full name as we descend deeper and deeper</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function findChild(ByVal obj As Object, ByVal oProperty As PropertyDescriptor, ByVal strFullPropertyName As String, ByVal recursiveName As String) As Object
            Dim myPropertyInfo() As PropertyInfo
            'Retrieve the child properties
            myPropertyInfo = obj.GetType.GetProperties
            For Each oPropInfo As PropertyInfo In myPropertyInfo
                Dim oMethodInfo As MethodInfo = oPropInfo.GetGetMethod
                ' A match needs both the dotted path built so far and the getter's return type to
                ' equal the descriptor's. The object that owns the leaf property is returned.
                ' Example: for "Address.City" on a root item, "City" at the root does not match.
                ' Address is descended with the prefix "Address.", and there "Address.City"
                ' matches, so the Address instance is returned.
                If recursiveName & oPropInfo.Name = strFullPropertyName AndAlso oMethodInfo.ReturnType Is oProperty.PropertyType Then
                    'found the right combination, so return the original object nested one level up
                    Return obj
                ElseIf isSortableType(oMethodInfo.ReturnType) AndAlso isNestedType(oMethodInfo.ReturnType) Then
                    ' The nested getter is invoked on the live object. A nested value of Nothing
                    ' on the searched path yields oMissingOwner, so the value reads as Nothing.
                    Dim oChild As Object = oPropInfo.GetGetMethod.Invoke(obj, Nothing)

                    If oChild Is Nothing Then
                        If strFullPropertyName.StartsWith(recursiveName & oPropInfo.Name & ".", StringComparison.Ordinal) Then
                            Return oMissingOwner
                        End If
                    Else
                        Dim retObject As Object = findChild(oChild, oProperty, strFullPropertyName, recursiveName & oPropInfo.Name & ".")

                        If retObject IsNot Nothing Then 'we found it, pass it back up the chain
                            Return retObject
                        End If
                    End If
                End If
            Next

            'didnt find anything so we're exiting.
            'only way to get to this is to come out of the end of the function
            'so if nothing was found
            Return Nothing
        End Function

        ''' <summary>
        ''' Wrapper method that returns a value from the PropertyDescriptor
        ''' </summary>
        ''' <param name="obj">Object to extract the property from</param>
        ''' <param name="oProperty">The instance of PropertyDescriptor
        ''' to be used to retrieve the data</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function getValue(ByVal obj As Object, _
                                  ByVal oProperty As PropertyDescriptor, ByVal strFullPropertyName As String) As Object
            Dim myObj As Object

            myObj = obj
            ' This is an exact type comparison, not assignability. Items whose runtime type
            ' differs from the descriptor's ComponentType, including subclasses, take the
            ' reflection path through findChild. When no owner is found an exception is thrown,
            ' which stops the whole filter or sort.
            If myObj.GetType Is oProperty.ComponentType Then
                Return oProperty.GetValue(myObj)
            Else
                'The initial object is a sub-class, the flattened list returns only the root object, so the properties need reformating.
                Dim propObj As Object = Me.findChild(obj, oProperty, strFullPropertyName)

                If propObj Is oMissingOwner Then
                    Return Nothing
                ElseIf propObj IsNot Nothing Then
                    Return oProperty.GetValue(propObj)
                Else
                    'The property needs reformating.
                    Throw New Exception("Could not find child property")
                End If
            End If
        End Function

#End Region

#Region " IComponent Interface implementation "

        Public Property Site() As System.ComponentModel.ISite Implements System.ComponentModel.IComponent.Site
            Get
                Return Me.oISite
            End Get
            Set(ByVal value As System.ComponentModel.ISite)
                Me.oISite = value
            End Set
        End Property

        Sub Dispose() Implements System.IDisposable.Dispose
            If Me.oIBindingList IsNot Nothing Then
                RemoveHandler Me.oIBindingList.ListChanged, AddressOf Me.SourceChanged
            End If
            RaiseEvent Disposed(Me, EventArgs.Empty)
        End Sub

#End Region

#Region " IBindingList Interface implementation "
        ''' <summary>
        ''' This returns Nothing for a plain source list, matching AllowNew reporting False.
        ''' </summary>
        Public Function AddNew() As Object Implements System.ComponentModel.IBindingList.AddNew
            If Me.bSupportsBinding Then
                Return Me.oIBindingList.AddNew()
            Else
                Return Nothing
            End If
        End Function

        Public Sub AddIndex(ByVal oProperty As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.AddIndex
            If Me.bSupportsBinding Then
                Me.oIBindingList.AddIndex(oProperty)
            End If
        End Sub

        Public Sub RemoveIndex(ByVal oProperty As System.ComponentModel.PropertyDescriptor) Implements System.ComponentModel.IBindingList.RemoveIndex
            If Me.bSupportsBinding Then
                Me.oIBindingList.RemoveIndex(oProperty)
            End If
        End Sub


        Public ReadOnly Property SortDirection() As System.ComponentModel.ListSortDirection Implements System.ComponentModel.IBindingList.SortDirection
            Get
                Return Me.oSortDirection
            End Get
        End Property

        Public ReadOnly Property SortProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.IBindingList.SortProperty
            Get
                Return Me.oSortByPropertyDescriptor
            End Get
        End Property

        Public ReadOnly Property IsSorted() As Boolean Implements IBindingList.IsSorted
            Get
                Return Me.bIsSorted
            End Get
        End Property

        Public Sub RemoveSort() Implements System.ComponentModel.IBindingList.RemoveSort
            If Me.IsSorted Then
                Me.undoSort()
            End If
        End Sub

        Public ReadOnly Property AllowEdit() As Boolean Implements System.ComponentModel.IBindingList.AllowEdit
            Get
                If Me.bSupportsBinding Then
                    Return Me.oIBindingList.AllowEdit
                Else
                    Return False
                End If
            End Get
        End Property

        Public ReadOnly Property AllowNew() As Boolean Implements System.ComponentModel.IBindingList.AllowNew
            Get
                If Me.bSupportsBinding Then
                    Return Me.oIBindingList.AllowNew
                Else
                    Return False
                End If
            End Get
        End Property

        Public ReadOnly Property AllowRemove() As Boolean Implements System.ComponentModel.IBindingList.AllowRemove
            Get
                If Me.bSupportsBinding Then
                    Return Me.oIBindingList.AllowRemove
                Else
                    Return False
                End If
            End Get
        End Property

        Public ReadOnly Property SupportsChangeNotification() As Boolean Implements System.ComponentModel.IBindingList.SupportsChangeNotification
            Get
                ' This is always True because this class raises ListChanged itself for filter and
                ' sort changes, and forwards the source's events when the source is a binding
                ' list.
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsSearching() As Boolean Implements System.ComponentModel.IBindingList.SupportsSearching
            Get
                If Me.bSupportsBinding Then
                    Return Me.oIBindingList.SupportsSearching
                Else
                    Return False
                End If
            End Get
        End Property

        Public ReadOnly Property SupportsSorting() As Boolean Implements System.ComponentModel.IBindingList.SupportsSorting
            Get
                ' Sorting is done here, whether or not the source list can sort.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The index comes from the source list, so it is a source position, not a position in the
        ''' filtered or sorted view.
        ''' </summary>
        Public Function Find(ByVal oProperty As System.ComponentModel.PropertyDescriptor, ByVal oKey As Object) As Integer Implements System.ComponentModel.IBindingList.Find
            If Me.bSupportsBinding Then
                Return Me.oIBindingList.Find(oProperty, oKey)
            Else
                Return -1
            End If
        End Function


#End Region

#Region " Binding / notification functions "

        Private Sub SourceChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            ' Without a sort the source event is forwarded unchanged, so its indexes are source
            ' positions. While sorted, any change other than an add with a sort property and no
            ' filter rebuilds slSortedList and reports Reset.
            If Me.IsSorted Then
                If e.ListChangedType = ListChangedType.ItemAdded AndAlso Not Me.bIsFiltered AndAlso Me.oSortByPropertyDescriptor IsNot Nothing Then
                    'a new object????
                    Dim objKey As Object

                    If Me.SortDirection = ComponentModel.ListSortDirection.Ascending Then
                        'retrieve the key, then insert the items
                        Dim objItem As Object

                        ' The key is read straight from the descriptor, not through getValue, so
                        ' no nested owner lookup happens here.
                        objKey = Me.oSortByPropertyDescriptor.GetValue(Me.BaseList(e.NewIndex))
                        objItem = Me.BaseList.Item(e.NewIndex)       'forces a circular swap ;) but allows us to add to the list

                        Me.slSortedList.Add(New ListItem(objKey, objItem))
                    Else
                        'retrieve the key, then insert at 0
                        Dim objItem As Object

                        objItem = Me.oSortByPropertyDescriptor.GetValue(Me.BaseList(e.NewIndex))
                        Me.slSortedList.Insert(0, New ListItem(objItem, Me.BaseList.Item(e.NewIndex)))
                    End If

                    RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.ItemAdded, CType(IIf(Me.SortDirection = ComponentModel.ListSortDirection.Ascending, Me.slSortedList.Count - 1, 0), Integer)))

                Else
                    'just re-sort
                    Me.doSort()
                End If
            Else
                'just re-raise the event
                RaiseEvent ListChanged(Me, e)
            End If
        End Sub

#End Region

#Region " Nested Helper classes "
        Private Class ListItem
            Implements IComparable

            ' instance variables that are actually properties
            Public oItem As Object
            Public oKey As Object

            ''' <summary>
            ''' Constructor.
            ''' </summary>
            ''' <param name="key">Object to use as the key.</param>
            ''' <remarks>ListItem class that simply holds a 
            ''' value (used as the sort criterion) and an object (reference to the 
            ''' list intem from which the value came from.
            ''' </remarks>
            Public Sub New(ByRef key As Object, ByRef item As Object)
                Me.Key = key
                Me.Item = item
            End Sub

            Public Property Key() As Object
                Get
                    Return Me.oKey
                End Get
                Set(ByVal Value As Object)
                    Me.oKey = Value
                End Set
            End Property

            Public Property Item() As Object
                Get
                    Return Me.oItem
                End Get
                Set(ByVal Value As Object)
                    Me.oItem = Value
                End Set
            End Property

            ' implements the IComparable Interface so
            ' I can use this class in standard Sort
            ' method of ArrayList.
            Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                ' obj must be a ListItem, otherwise the cast throws.
                Dim rhs As Object = CType(obj, ListItem).Key

                If Me.Key Is Nothing Then
                    ' A Nothing key sorts before any other key.
                    Return CType(IIf(rhs Is Nothing, 0, -1), Integer)
                ElseIf TypeOf Me.Key Is IComparable Then
                    ' Keys of mixed types, for example Integer and String, make the built-in
                    ' CompareTo throw ArgumentException, which ArrayList.Sort reports as
                    ' InvalidOperationException.
                    Return CType(Me.Key, IComparable).CompareTo(rhs)

                ElseIf Me.Key.Equals(rhs) Then
                    Return 0

                Else
                    ' Keys without IComparable fall back to a culture-sensitive comparison of
                    ' their ToString results.
                    Return Me.Key.ToString.CompareTo(rhs.ToString)

                End If
            End Function

            Public Overrides Function ToString() As String
                Return Me.Key.ToString()
            End Function
        End Class

        ' Class for iterating through a sorted class. 
        ' We need this to provide for JIT evaluation 
        ' on shadowList requests. 
        Private Class SortedEnumerator
            Implements IEnumerator

            'Instance variables.
            Private intIndex As Integer
            Private alSortIndexList As ArrayList
            Private oSortOrderDirection As ListSortDirection

            'Constructor.
            Public Sub New(ByVal alSortIndex As ArrayList, _
                           ByVal oDirection As ListSortDirection)
                ' This holds the live list with no version check, so changes made during
                ' enumeration are not detected.
                alSortIndexList = alSortIndex
                oSortOrderDirection = oDirection
                Reset()
            End Sub

            Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
                Get
                    ' Reading Current before the first MoveNext, at index -1, throws from
                    ' ArrayList.
                    Return CType(Me.alSortIndexList.Item(Me.intIndex), ListItem).Item
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                ' Count is read on every call, so the walk follows the list's current length.
                If Me.intIndex < Me.alSortIndexList.Count - 1 Then
                    Me.intIndex += 1
                    Return True
                Else
                    Return False
                End If
            End Function

            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                Me.intIndex = -1
            End Sub

        End Class

#End Region

    End Class
#End Region

End Namespace
