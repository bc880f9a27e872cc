' Wraps an IList and exposes a filtered and/or sorted view of it to data binding through
' IBindingList. Filtering copies the matching items into a private ArrayList, and while it is
' active every list operation goes through that copy via BaseList. Sorting builds a separate list
' of key/item pairs from BaseList, and the indexer, IndexOf and the enumerator read positions from
' it. Property names given as strings, including dotted paths into nested objects, are resolved
' through a descriptor table built lazily from the list's indexer type or its first item, and
' values are read by reflection. When the wrapped list is itself an IBindingList, its ListChanged
' events are hooked so the sort stays current and the events are re-raised to binders.
Imports System.ComponentModel

Namespace Utilities

Public Class clsSearchFilterCollection
    Implements IBindingList, IComponent

    ''' <summary>
    ''' The wrapped list; adds and removals always reach it, while the filtered copy only holds
    ''' references to the same item objects.
    ''' </summary>
    Private oIBaseList As IList

    ''' <summary>
    ''' Maps a property name, or a dotted path such as Address.City for nested objects, to its
    ''' PropertyDescriptor. It is filled once, on the first lookup while empty, and is rebuilt only
    ''' after Clear replaces it.
    ''' </summary>
    Private htPropertyHashTable As New Hashtable

    ' types being walked by hashProperties
    Private alHashTypes As New ArrayList

    ' internal list of the BaseList
    Private oIBindingList As IBindingList

    ' Filter Fields
    Private alFilteredList As ArrayList
    ''' <summary>
    ''' While True, BaseList returns alFilteredList, so Count, Contains, Insert, CopyTo and the
    ''' unsorted indexer all act on the filtered copy.
    ''' </summary>
    Private bIsFiltered As Boolean = False

    ' Sort Fields
    Private bIsSorted As Boolean = False
    ''' <summary>
    ''' When Nothing while sorted, doSort uses each item as its own key.
    ''' </summary>
    Private oSortByPropertyDescriptor As PropertyDescriptor
    ''' <summary>
    ''' Dotted path handed to getValue and findChild; only applySort(String, ...) sets it, so a sort
    ''' applied through IBindingList.ApplySort keeps whatever path was stored before.
    ''' </summary>
    Private strFullPropertyName As String = String.Empty
    Private oSortDirection As ListSortDirection = ListSortDirection.Ascending
    ''' <summary>
    ''' ListItem pairs in view order; when IsSorted, a position in this list is the position callers
    ''' see.
    ''' </summary>
    Private slSortedList As New ArrayList

    ''' <summary>
    ''' True when the wrapped list is an IBindingList; the IBindingList members then delegate to it,
    ''' and its change events drive SourceChanged.
    ''' </summary>
    Private bSupportsBinding As Boolean

    ''' <summary>
    ''' Pairs a sort key with its item so that ArrayList.Sort orders the items by key through
    ''' CompareTo.
    ''' </summary>
    Private Class ListItem
        Implements IComparable

        Public oItem As Object
        Public oKey As Object

        Public Sub New(ByRef key As Object, ByRef item As Object)
            Me.Key = key
            Me.Item = item
        End Sub 'New

        Public Property Key() As Object
            Get
                Return oKey
            End Get
            Set(ByVal Value As Object)
                oKey = Value
            End Set
        End Property

        Public Property Item() As Object
            Get
                Return oItem
            End Get
            Set(ByVal Value As Object)
                oItem = Value
            End Set
        End Property 'Item

        ''' <summary>
        ''' Nothing keys sort before any other key and equal each other. A comparable key uses its
        ''' own CompareTo, so Integer keys 9 and 10 compare numerically, giving -1. A comparable key
        ''' set against a key of another type can throw, depending on that type's CompareTo.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim objectToCompare As Object = CType(obj, ListItem).Key
            If Key() Is Nothing Then
                If objectToCompare Is Nothing Then Return 0
                Return -1
            End If
            If objectToCompare Is Nothing Then Return 1
            If TypeOf Key() Is IComparable Then
                Return (CType(Key(), IComparable)).CompareTo(objectToCompare)
            End If
            ' For keys that are not comparable and not equal, the fallback is a culture-sensitive
            ' comparison of their ToString text.
            If Key().Equals(objectToCompare) Then
                Return 0
            Else
                Return Key().ToString().CompareTo(objectToCompare.ToString())
            End If
        End Function 'CompareTo

        Public Overrides Function ToString() As String
            Return Key().ToString()
        End Function 'ToString
    End Class 'ListItem


#Region " IEnumerator Class "

    ''' <summary>
    ''' Yields the Item of each ListItem in the stored order of the sorted list, which doSort has
    ''' already reversed for a descending sort.
    ''' </summary>
    Private Class SortedEnumerator
        Implements IEnumerator

        Private intIndex As Integer
        Private alSortIndexList As ArrayList
        Private oSortOrderDirection As ListSortDirection

        ''' <summary>
        ''' Keeps a reference to the caller's ArrayList rather than a copy, so it sees later changes
        ''' to slSortedList.
        ''' </summary>
        Public Sub New(ByVal alSortIndex As ArrayList, ByVal oDirection As ListSortDirection)
            alSortIndexList = alSortIndex
            oSortOrderDirection = oDirection
            ' Starting at -1 makes the first MoveNext land on index 0.
            Reset()
        End Sub

        ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                Return CType(alSortIndexList.Item(intIndex), ListItem).Item()
            End Get
        End Property


        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' With three entries, MoveNext steps through indices 0, 1 and 2, then returns False
            ' and leaves the index at 2.
            If intIndex < alSortIndexList.Count - 1 Then
                intIndex = intIndex + 1
                Return True
            End If
            Return False
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            intIndex = -1
        End Sub
    End Class

#End Region

    ''' <summary>
    ''' Equals and NotEquals compare with Object.Equals; Includes and NotIncludes test whether the
    ''' ToString text of the compare value occurs in the ToString text of the property value.
    ''' </summary>
    Public Enum FilterOperandEnum
        [Equals]
        NotEquals
        Includes
        NotIncludes
    End Enum

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Unhooks the previous bound list first, so its events no longer reach SourceChanged once the
    ''' new list is in place. The filter, the sort and the property table are left as they are.
    ''' </summary>
    Public Sub setBaseList(ByRef list As IList)
        If Not oIBindingList Is Nothing Then
            RemoveHandler oIBindingList.ListChanged, AddressOf SourceChanged
            oIBindingList = Nothing
            bSupportsBinding = False
        End If
        oIBaseList = list

        If TypeOf (Me.BaseList) Is IBindingList Then
            bSupportsBinding = True
            oIBindingList = DirectCast(Me.BaseList, IBindingList)
            AddHandler oIBindingList.ListChanged, AddressOf SourceChanged
        End If
    End Sub

    ''' <summary>
    ''' Same hookup as setBaseList, with no earlier list to release.
    ''' </summary>
    Public Sub New(ByRef list As IList)
        oIBaseList = list

        If TypeOf (Me.BaseList) Is IBindingList Then
            bSupportsBinding = True
            oIBindingList = DirectCast(Me.BaseList, IBindingList)
            AddHandler oIBindingList.ListChanged, AddressOf SourceChanged
        End If
    End Sub

    Public ReadOnly Property BaseList() As IList
        Get
            ' IIf evaluates both branches, which is harmless here because both are plain field
            ' reads.
            Return IIf(bIsFiltered, alFilteredList, oIBaseList)
        End Get
    End Property

    'IList
    Public ReadOnly Property IsFixedSize() As Boolean Implements IList.IsFixedSize
        Get
            Return BaseList.IsFixedSize
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements IList.IsReadOnly
        Get
            ' Reports on the wrapped list even while filtered, and is True when there is no
            ' wrapped list.
            Return oIBaseList Is Nothing OrElse oIBaseList.IsReadOnly
        End Get
    End Property


    ''' <summary>
    ''' While sorted, index is a position in slSortedList; a negative index, or one past the end of
    ''' the sorted list, yields Nothing instead of throwing.
    ''' </summary>
    Public Property Item(ByVal index As Integer) As Object Implements IList.Item
        Get
            If index < 0 Then
                Return Nothing
            End If

            If IsSorted Then
                Return getSortedItem(index)
            Else
                Return BaseList.Item(index)
            End If
        End Get
        Set(ByVal value As Object)
            If IsSorted Then
                Dim intIndex As Integer
                ' Maps the view position to a BaseList position via IndexOf, which finds the first
                ' Equals match. With a sorted view [B, A] over [A, B], setting index 0 writes to
                ' position 1.
                intIndex = BaseList.IndexOf(getSortedItem(index))
                BaseList.Item(intIndex) = value
                ' If not binding; resort
                If Not bSupportsBinding Then
                    doSort()
                End If
            Else
                BaseList.Item(index) = value
            End If
        End Set
    End Property



    Public Function Add(ByVal oValue As Object) As Integer Implements IList.Add
        ' The returned index is a position in BaseList, not in the sorted view.
        Dim intIndex As Integer = BaseList.Add(oValue)
        ' While filtered, BaseList is the filtered list, so the item goes to the wrapped list too.
        If bIsFiltered Then
            oIBaseList.Add(oValue)
        End If
        Return intIndex
    End Function

    ''' <summary>
    ''' Empties BaseList, which is the filtered copy while filtered. It also drops the property
    ''' table, so the next name lookup rebuilds it from the list as it is then.
    ''' </summary>
    Public Sub Clear() Implements IList.Clear
        BaseList.Clear()
        htPropertyHashTable = New Hashtable
    End Sub


    Public Function Contains(ByVal oValue As Object) As Boolean Implements IList.Contains
        Return BaseList.Contains(oValue)
    End Function


    ''' <summary>
    ''' While sorted, a linear scan by Equals gives the position in the view, or -1 when no entry
    ''' matches.
    ''' </summary>
    Public Function IndexOf(ByVal oValue As Object) As Integer Implements IList.IndexOf
        If IsSorted Then
            Dim intCounter As Integer = 0
            For Each li As ListItem In slSortedList
                If li.Item().Equals(oValue) Then Return intCounter
                intCounter += 1
            Next
            Return -1
        Else
            Return BaseList.IndexOf(oValue)
        End If
    End Function


    ''' <summary>
    ''' The position is taken as a BaseList position and is not mapped through the sort.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal oValue As Object) Implements IList.Insert
        BaseList.Insert(index, oValue)
    End Sub


    Public Sub Remove(ByVal oValue As Object) Implements IList.Remove
        BaseList.Remove(oValue)
    End Sub


    ''' <summary>
    ''' Turns a view position into an item. While sorted, the item's BaseList position is used to
    ''' drop it from the filtered copy, and it is removed from the wrapped list by value. When
    ''' unsorted, the item is read at the position, removed from the wrapped list by value, and then
    ''' removed from the filtered copy at that same position. For example, an unsorted filtered view
    ''' [X, Y] with index 1 removes Y from both lists.
    ''' </summary>
    Public Sub RemoveAt(ByVal index As Integer) Implements IList.RemoveAt
        Dim intIndex As Integer
        intIndex = index

        If IsSorted Then
            Dim oObject As Object
            oObject = getSortedItem(intIndex)
            intIndex = BaseList.IndexOf(oObject)

            If intIndex >= 0 Then
                If bIsFiltered Then
                    alFilteredList.RemoveAt(intIndex)
                End If

                ' Remove by value deletes only the first Equals match in the wrapped list.
                oIBaseList.Remove(oObject)

                ' note: there is (possibly, by bug) no way to map to sortedIndex (except
                ' perhaps by way of  GetEnumerator, thus, assumed sortedIndex = index
                intIndex = index
                ' A bound source has already resorted through SourceChanged
                If Not bSupportsBinding Then
                    slSortedList.RemoveAt(intIndex)
                End If
            End If
        Else
            Dim oObject As Object = BaseList.Item(intIndex)
            oIBaseList.Remove(oObject)

            If bIsFiltered Then
                BaseList.RemoveAt(intIndex)
            End If
        End If

        ' The event carries the view index that was passed in.
        RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.ItemDeleted, intIndex))
    End Sub

#Region " Applying Filter & Sort "

    ''' <summary>
    ''' Shadows any inherited GetEnumerator so that For Each over this list follows the sorted order
    ''' while a sort is active.
    ''' </summary>
    Public Shadows Function GetEnumerator() As IEnumerator Implements IList.GetEnumerator
        If IsSorted Then
            Return New SortedEnumerator(slSortedList, SortDirection)
        Else
            Return BaseList.GetEnumerator
        End If
    End Function


    Public Sub applyAdditionalFilter(ByVal strProperty As String, ByVal oCompareValue As Object)
        ' Defaults to the Equals operand.
        applyAdditionalFilter(strProperty, oCompareValue, FilterOperandEnum.Equals)
    End Sub

    ''' <summary>
    ''' Narrows the current filtered copy when one exists, otherwise starts from the wrapped list,
    ''' so successive calls combine as AND. City Equals Oslo followed by Age NotEquals 30 keeps only
    ''' items that pass both tests.
    ''' </summary>
    Public Sub applyAdditionalFilter(ByVal strProperty As String, ByVal oCompareValue As Object, ByVal oFilterEnum As FilterOperandEnum)
        ' The descriptor only gates the call: an unknown name changes nothing and raises no event.
        Dim oPropertyDescriptor As PropertyDescriptor = getPropertyDescriptor(strProperty)
        If Not oPropertyDescriptor Is Nothing Then

            If bIsFiltered Then
                ' addToFilteredList returns before the assignment, so if it throws, the previous
                ' filtered copy stays in place.
                alFilteredList = addToFilteredList(New ArrayList, alFilteredList, strProperty, oCompareValue, oFilterEnum)
            Else
                alFilteredList = addToFilteredList(New ArrayList, oIBaseList, strProperty, oCompareValue, oFilterEnum)
            End If

            bIsFiltered = True
            ' Re-sorting makes slSortedList hold only the filtered items.
            If IsSorted Then doSort()

            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, 0))
        End If

    End Sub


    ''' <summary>
    ''' Appends each item of oBaseList that passes the test to oFilteredList and returns that same
    ''' list. The tests are the same ones applyFilter applies inline.
    ''' </summary>
    Private Function addToFilteredList(ByVal oFilteredList As IList, ByVal oBaseList As IList, ByVal strProperty As String, ByVal oCompareValue As Object, ByVal oFilterEnum As FilterOperandEnum) As IList

        Dim oPropertyDescriptor As PropertyDescriptor = getPropertyDescriptor(strProperty)

        Dim oValue As Object
        Dim oObject As Object

        For Each oObject In oBaseList

            ' getValue throws when an item has no property at the stored path, and the exception
            ' propagates out of the filter call.
            oValue = getValue(oObject, oPropertyDescriptor, strProperty)

            Select Case oFilterEnum
                Case FilterOperandEnum.Equals

                    ' Object.Equals treats two Nothing values as equal, and boxed values must
                    ' match in both type and value, so an Integer 5 does not equal a Long 5.
                    If Object.Equals(oValue, oCompareValue) Then
                        oFilteredList.Add(oObject)
                    End If

                Case FilterOperandEnum.NotEquals
                    If Not Object.Equals(oValue, oCompareValue) Then
                        oFilteredList.Add(oObject)
                    End If

                Case FilterOperandEnum.Includes
                    ' A Nothing value or compare value makes ToString throw, and the catch
                    ' silently leaves that item out. An item whose property is Nothing is
                    ' therefore dropped by both Includes and NotIncludes.
                    Try
                        Dim strValue As String
                        Dim strCompareValue As String
                        strValue = oValue.ToString
                        strCompareValue = oCompareValue.ToString
                        ' LastIndexOf is a case-sensitive substring search, so "Stockholm"
                        ' includes "holm" at position 5 but does not include "HOLM".
                        If strValue.LastIndexOf(strCompareValue) <> -1 Then
                            oFilteredList.Add(oObject)
                        End If
                    Catch
                    End Try

                Case FilterOperandEnum.NotIncludes
                    Try
                        Dim strValue As String
                        Dim strCompareValue As String
                        strValue = oValue.ToString
                        strCompareValue = oCompareValue.ToString
                        If strValue.LastIndexOf(strCompareValue) = -1 Then
                            oFilteredList.Add(oObject)
                        End If
                    Catch
                    End Try
            End Select
        Next

        Return oFilteredList
    End Function

    Public Sub applyFilter(ByVal strProperty As String, ByVal oCompareValue As Object)
        applyFilter(strProperty, oCompareValue, FilterOperandEnum.Equals)
    End Sub


    ''' <summary>
    ''' Always filters the whole wrapped list, replacing any earlier filter rather than narrowing
    ''' it.
    ''' </summary>
    Public Sub applyFilter(ByVal strProperty As String, ByVal oCompareValue As Object, ByVal oFilterEnum As FilterOperandEnum)
        Dim oPropertyDescriptor As PropertyDescriptor = getPropertyDescriptor(strProperty)

        If Not oPropertyDescriptor Is Nothing Then
            alFilteredList = New ArrayList

            Dim oValue As Object
            Dim oObject As Object

            For Each oObject In oIBaseList

                oValue = getValue(oObject, oPropertyDescriptor, strProperty)

                Select Case oFilterEnum
                    Case FilterOperandEnum.Equals

                        If Object.Equals(oValue, oCompareValue) Then
                            alFilteredList.Add(oObject)
                        End If

                    Case FilterOperandEnum.NotEquals
                        If Not Object.Equals(oValue, oCompareValue) Then
                            alFilteredList.Add(oObject)
                        End If

                    Case FilterOperandEnum.Includes
                        Try
                            Dim strValue As String
                            Dim strCompareValue As String
                            strValue = oValue.ToString
                            strCompareValue = oCompareValue.ToString
                            If strValue.LastIndexOf(strCompareValue) <> -1 Then
                                alFilteredList.Add(oObject)
                            End If
                        Catch
                        End Try

                    Case FilterOperandEnum.NotIncludes
                        Try
                            Dim strValue As String
                            Dim strCompareValue As String
                            strValue = oValue.ToString
                            strCompareValue = oCompareValue.ToString
                            If strValue.LastIndexOf(strCompareValue) = -1 Then
                                alFilteredList.Add(oObject)
                            End If
                        Catch
                        End Try
                End Select
            Next

            ' Set only after the new list is complete, so BaseList switches to it in one step.
            bIsFiltered = True
            If IsSorted Then doSort()

            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, 0))
        End If
    End Sub


    ''' <summary>
    ''' Does nothing when no filter is active. Otherwise the sort is rebuilt over the full wrapped
    ''' list before binders are told to reset.
    ''' </summary>
    Public Sub RemoveFilter()
        If bIsFiltered Then
            alFilteredList = Nothing
            bIsFiltered = False
            If IsSorted Then
                doSort()
            End If
            RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, 0))
        End If
    End Sub


    ''' <summary>
    ''' An unknown name yields a Nothing descriptor, and doSort then sorts the items by themselves.
    ''' </summary>
    Public Sub applySort(ByVal strProperty As String, ByVal oDirection As ListSortDirection)
        oSortByPropertyDescriptor = getPropertyDescriptor(strProperty)
        strFullPropertyName = strProperty
        ApplySort(oSortByPropertyDescriptor, oDirection)
    End Sub


    ''' <summary>
    ''' The entry point used by binders. The descriptor alone is stored, and getValue may need the
    ''' stored dotted path when an item's type differs from the descriptor's component type.
    ''' </summary>
    Public Sub ApplySort(ByVal oProperty As PropertyDescriptor, ByVal oDirection As ListSortDirection) Implements IBindingList.ApplySort
        oSortByPropertyDescriptor = oProperty
        oSortDirection = oDirection
        doSort()
    End Sub

    ''' <summary>
    ''' Rebuilds slSortedList from BaseList in its current state, sorts it by key, reverses it for a
    ''' descending sort, marks the list sorted and raises Reset.
    ''' </summary>
    Private Sub doSort()

        slSortedList.Clear()

        ' With no descriptor, each item is its own key and is ordered by IComparable or by its
        ' text.
        If oSortByPropertyDescriptor Is Nothing Then

            For Each obj As Object In BaseList

                slSortedList.Add(New ListItem(obj, obj))

            Next

        Else

            ' and build the sorted list
            Dim oPropertyType As Type = Nothing
            For Each oObject As Object In BaseList
                Dim oKey As Object = getValue(oObject, oSortByPropertyDescriptor, strFullPropertyName)

                ' A Nothing key triggers a scan once, to learn the property's type from the first
                ' non-Nothing key. After that, Nothing keys become DateTime.MinValue for a
                ' DateTime property, String.Empty for a String property, or stay Nothing for other
                ' types, which CompareTo places first.
                If Not oKey Is Nothing OrElse Not oPropertyType Is Nothing Then
                    If oKey Is Nothing Then
                        oKey = getNullEquivalent(oPropertyType)
                    End If
                Else
                    ' obviously, this may take a while if all members
                    ' keyed on a null value of a given type
                    For Each oInnerObject As Object In BaseList
                        Dim oInnerKey As Object = getValue(oInnerObject, oSortByPropertyDescriptor, strFullPropertyName)
                        If Not oInnerKey Is Nothing Then
                            oPropertyType = oInnerKey.GetType
                            Exit For
                        End If
                    Next
                    ' When every key is Nothing, the type falls back to String, so all keys become
                    ' String.Empty and compare as equal.
                    If oPropertyType Is Nothing Then
                        oPropertyType = GetType(String)
                    End If
                    oKey = getNullEquivalent(oPropertyType)
                End If

                slSortedList.Add(New ListItem(oKey, oObject))

            Next

        End If

        ' ArrayList.Sort is not a stable sort, so items with equal keys can come out in any
        ' relative order.
        slSortedList.Sort()
        If SortDirection = ListSortDirection.Descending Then
            slSortedList.Reverse()
        End If

        ' Set even when no descriptor was given, so IsSorted alone does not mean a property sort
        ' is in effect.
        bIsSorted = True

        RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, 0))
    End Sub


    ''' <summary>
    ''' Also resets the direction to Ascending and clears the descriptor, but keeps
    ''' strFullPropertyName.
    ''' </summary>
    Private Sub undoSort()
        slSortedList.Clear()
        oSortByPropertyDescriptor = Nothing
        oSortDirection = ListSortDirection.Ascending
        bIsSorted = False
        RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.Reset, 0))
    End Sub

    ''' <summary>
    ''' Counts the wrapped list whatever the filter, while Count reports the filtered view.
    ''' </summary>
    Public ReadOnly Property BaseListCount() As Integer
        Get
            Return oIBaseList.Count
        End Get
    End Property

    Public ReadOnly Property Count() As Integer Implements IList.Count
        Get
            Return BaseList.Count
        End Get
    End Property

    ' ICollection
    Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements IList.CopyTo
        ' Copies in BaseList order, not in the sorted order.
        BaseList.CopyTo(array, index)
    End Sub

    Public ReadOnly Property IsSynchronized() As Boolean Implements IList.IsSynchronized
        Get
            Return BaseList.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements IList.SyncRoot
        Get
            Return BaseList.SyncRoot
        End Get
    End Property

#End Region

#Region " Private Utility Methods "

    ''' <summary>
    ''' Supplies the replacement for a Nothing sort key: DateTime.MinValue for DateTime,
    ''' String.Empty for String, and Nothing for every other type.
    ''' </summary>
    Private Function getNullEquivalent(ByVal oType As Type) As Object
        If Type.GetType(GetType(DateTime).ToString).Equals(oType) Then
            Return DateTime.MinValue
        ElseIf Type.GetType(GetType(String).ToString).Equals(oType) Then
            Return String.Empty
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' An empty name returns Nothing. The table is filled on the first non-empty lookup, preferably
    ''' from the return type of the list type's default indexer.
    ''' </summary>
    Private Function getPropertyDescriptor(ByVal strProperty As String) As PropertyDescriptor

        Dim oDefaultType As Type = Nothing
        Dim defaultCharacteristics() As System.Reflection.MemberInfo

        If strProperty.Length > 0 Then

            If htPropertyHashTable.Count = 0 Then

                ' Get the item properties
                Dim oPropertyCollection As PropertyDescriptorCollection = Nothing

                ' For a collection whose Item returns an Employee type with Name and Address
                ' properties, where Address holds Street and City, the keys become Name,
                ' Address.Street and Address.City.
                Dim theType As Type = BaseList.GetType

                defaultCharacteristics = theType.GetDefaultMembers()

                Dim defaultProperty As System.Reflection.MemberInfo
                For Each defaultProperty In defaultCharacteristics
                    If defaultProperty.MemberType = Reflection.MemberTypes.Property Then
                        oDefaultType = (CType(defaultProperty, System.Reflection.PropertyInfo)).GetGetMethod.ReturnType

                        hashProperties(oDefaultType, htPropertyHashTable)
                        Exit For
                    End If

                Next defaultProperty

                ' The fallback reads only the first item's top-level properties, so dotted paths
                ' are not registered by this route; with no items at all, it throws.
                If htPropertyHashTable.Count = 0 Then    ' ...try another way

                    If BaseList.Count > 0 Then
                        oDefaultType = BaseList.Item(0).GetType
                        oPropertyCollection = TypeDescriptor.GetProperties(oDefaultType)
                        Dim oPropertyDescriptor As PropertyDescriptor
                        For Each oPropertyDescriptor In oPropertyCollection
                            htPropertyHashTable(oPropertyDescriptor.Name) = oPropertyDescriptor
                        Next

                    Else
                        ' if it is not possible to get a type for the List member, then we cannot
                        ' determine what the bound property is like to be -- bad scenario)... we give up
                        Throw New Exception("Could not determine the item type in the collection")
                    End If
                End If
            End If

            ' Unknown names give Nothing, which callers treat as a no-op (filters) or as a sort by
            ' the items themselves (applySort).
            If htPropertyHashTable.ContainsKey(strProperty) Then
                Return htPropertyHashTable.Item(strProperty)
            End If

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Empties the stack of types being walked before a fresh walk from the top.
    ''' </summary>
    Private Sub hashProperties(ByVal itemType As Type, ByVal oPropertyHash As Hashtable)
        alHashTypes.Clear()
        hashProperties(String.Empty, itemType, oPropertyHash)
    End Sub

    ' propertyNamePrefix is used in case we are recursing this routine
    ' to load with sub-class members
    Private Sub hashProperties(ByVal propertyNamePrefix As String, ByVal itemType As Type, ByVal oPropertyHash As Hashtable)
        Dim oPropertyCollection As PropertyDescriptorCollection = TypeDescriptor.GetProperties(itemType)
        Dim oPropertyDescriptor As PropertyDescriptor
        Dim strPropertyName As String
        ' Pushes the type for the cycle test below; the matching Remove at the end pops it once
        ' its properties are done.
        alHashTypes.Add(itemType)
        For Each oPropertyDescriptor In oPropertyCollection
            ' A property of a type already being walked, here or further up, would recurse
            ' forever, so the whole table build fails instead.
            If oPropertyDescriptor.PropertyType Is itemType OrElse alHashTypes.Contains(oPropertyDescriptor.PropertyType) Then
                ' needs to insure that no infinite loop results,
                ' e.g. an employee that has for a property a supervisor
                ' that is an employee, etc.
                ' for now, we bail on an exception!
                Throw New SystemException("Nested types are not supported")
            End If

            ' Properties typed as ArrayList or as a CollectionBase subclass are skipped entirely.
            If isSortableType(oPropertyDescriptor.PropertyType) Then

                ' Nested names join with dots, so City under prefix Address becomes Address.City.
                strPropertyName = IIf(propertyNamePrefix.Length > 0, propertyNamePrefix & "." & oPropertyDescriptor.Name, oPropertyDescriptor.Name)
                ' if the PropertyType could be broken down further 
                ' (e.g. not a string or valuetype) then traverse into it...

                If isNestedType(oPropertyDescriptor.PropertyType) Then
                    hashProperties(strPropertyName, oPropertyDescriptor.PropertyType, oPropertyHash)
                Else
                    oPropertyHash.Add(strPropertyName, oPropertyDescriptor)
                End If
            End If
        Next
        alHashTypes.Remove(itemType)
    End Sub

    ''' <summary>
    ''' Rejects ArrayList and CollectionBase subclasses; every other type counts as sortable.
    ''' </summary>
    Private Function isSortableType(ByVal oType As Type) As Boolean

        If oType.Equals(GetType(ArrayList)) _
           OrElse oType.IsSubclassOf(GetType(CollectionBase)) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Value types, String and Object are leaves; classes, interfaces and arrays are descended
    ''' into.
    ''' </summary>
    Private Function isNestedType(ByVal oType As Type) As Boolean
        If oType.IsValueType _
           OrElse oType.Equals(GetType(String)) _
           OrElse oType.Equals(GetType(Object)) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing for an index at or past the end of the sorted list.
    ''' </summary>
    Private Function getSortedItem(ByVal index As Integer) As Object
        If index < slSortedList.Count Then
            Return CType(slSortedList(index), ListItem).Item
        End If
        Return Nothing
    End Function


    ' PropertyDescriptor is passed into the sort since the object class may not have the 
    ' same members as the properties of the same you want to sort; 
    ' e.g. coll of type Array; Array.Length is method, but not a member of Array element
    ' anyway, it appears to be necessary to descend into the sub-object to get the
    ' correct property corresponding to the property (e.g. first name) that
    ' we get from the PropertyDescriptor

    Private Function findChild(ByVal obj As Object, ByVal oProperty As PropertyDescriptor, ByVal strFullPropertyName As String) As Object
        Return findChild(obj, oProperty, strFullPropertyName, String.Empty)
    End Function

    ''' <summary>
    ''' Depth-first search by reflection for the object that owns the property named by the full
    ''' path. A property matches when the accumulated prefix plus its name equals the path and its
    ''' getter returns the descriptor's type. For Address.City, the root's Address property does not
    ''' match, so its value is searched with prefix "Address.", where City matches and the Address
    ''' object is returned. Getters are invoked along the way.
    ''' </summary>
    Private Function findChild(ByVal obj As Object, ByVal oProperty As PropertyDescriptor, ByVal strFullPropertyName As String, ByVal recursiveName As String) As Object

        ' A Nothing child ends that branch, and the search continues with the next sibling
        ' property.
        If obj Is Nothing Then
            Return Nothing
        End If

        Dim propertyCollection() As System.Reflection.PropertyInfo
        propertyCollection = obj.GetType.GetProperties()

        Dim objChild As Object

        For Each p As System.Reflection.PropertyInfo In propertyCollection
            Dim propertyMethod As System.Reflection.MethodInfo = p.GetGetMethod
            If (recursiveName & p.Name) = strFullPropertyName _
              AndAlso propertyMethod.ReturnType() Is oProperty.PropertyType Then

                Return obj
            Else
                If isSortableType(propertyMethod.ReturnType) _
                  AndAlso (isNestedType(propertyMethod.ReturnType)) Then

                    objChild = findChild(p.GetGetMethod.Invoke(obj, Nothing), oProperty, strFullPropertyName, recursiveName & p.Name & ".")
                    If Not objChild Is Nothing Then
                        Return objChild
                    End If

                End If
            End If


        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Reads the value straight from the item only when the item's exact runtime type is the
    ''' descriptor's component type. A derived type or a nested path goes through findChild, and
    ''' when no owner is found it throws.
    ''' </summary>
    Private Function getValue(ByVal obj As Object, ByVal oProperty As PropertyDescriptor, ByVal strFullPropertyName As String) As Object
        Dim val As Object
        If obj.GetType Is oProperty.ComponentType Then
            val = oProperty.GetValue(obj)
        Else
            Dim objSuper As Object = findChild(obj, oProperty, strFullPropertyName)
            If Not objSuper Is Nothing Then
                val = oProperty.GetValue(objSuper)
            Else
                Throw New Exception("Could not find child property")
            End If
        End If

        Return val
    End Function

#End Region

    ''' <summary>
    ''' Handles change events from the wrapped bound list. When no sort is active, the original
    ''' event args are forwarded as they are, so their indices are positions in the wrapped list.
    ''' </summary>
    Private Sub SourceChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
        ' While sorted, an added item is not placed by key: it goes to the end of an ascending
        ' view or the front of a descending one, and its key is read straight from the descriptor,
        ' not through getValue. Any other change, or an add while filtered or with no sort
        ' property, rebuilds the whole sort and raises Reset.
        If IsSorted Then
            If e.ListChangedType = ListChangedType.ItemAdded AndAlso Not bIsFiltered AndAlso Not oSortByPropertyDescriptor Is Nothing Then
                If Me.SortDirection = ListSortDirection.Ascending Then
                    slSortedList.Add(New ListItem(oSortByPropertyDescriptor.GetValue(BaseList(e.NewIndex)), BaseList(e.NewIndex)))
                Else
                    slSortedList.Insert(0, New ListItem(oSortByPropertyDescriptor.GetValue(BaseList(e.NewIndex)), BaseList(e.NewIndex)))
                End If
                RaiseEvent ListChanged(Me, New ListChangedEventArgs(ListChangedType.ItemAdded, IIf(Me.SortDirection = ListSortDirection.Ascending, slSortedList.Count - 1, 0)))
            Else
                doSort()
            End If

        Else
            RaiseEvent ListChanged(Me, e)
        End If
    End Sub

    ' IComponent
    Public Event Disposed As EventHandler Implements IComponent.Disposed

    ''' <summary>
    ''' Only stores the site; nothing else in the class reads it.
    ''' </summary>
    Public Property Site() As ISite Implements IComponent.Site
        Get
            Return oISite
        End Get
        Set(ByVal Value As ISite)
            oISite = Value
        End Set
    End Property
    Private oISite As ISite = Nothing

    ''' <summary>
    ''' Removing the handler drops the wrapped list's delegate to this instance, so its later
    ''' changes no longer reach SourceChanged.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not oIBindingList Is Nothing Then
            RemoveHandler oIBindingList.ListChanged, AddressOf SourceChanged
        End If
        RaiseEvent Disposed(Me, EventArgs.Empty)
    End Sub

    ' IBindingList
    Public Function AddNew() As Object Implements IBindingList.AddNew
        ' The new item is created by the bound list, so any resulting ItemAdded event arrives
        ' through SourceChanged. An unbound list returns Nothing.
        If bSupportsBinding Then
            Return oIBindingList.AddNew
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Index hints are passed to a bound list and ignored otherwise.
    ''' </summary>
    Public Sub AddIndex(ByVal oProperty As PropertyDescriptor) Implements IBindingList.AddIndex
        If bSupportsBinding Then
            oIBindingList.AddIndex(oProperty)
        End If
    End Sub

    Public Sub RemoveIndex(ByVal oProperty As PropertyDescriptor) Implements IBindingList.RemoveIndex
        If bSupportsBinding Then
            oIBindingList.RemoveIndex(oProperty)
        End If
    End Sub

    Public ReadOnly Property SortDirection() As ListSortDirection Implements IBindingList.SortDirection
        Get
            Return oSortDirection
        End Get
    End Property

    Public ReadOnly Property SortProperty() As PropertyDescriptor Implements IBindingList.SortProperty
        Get
            Return oSortByPropertyDescriptor
        End Get
    End Property

    Public ReadOnly Property IsSorted() As Boolean Implements IBindingList.IsSorted
        Get
            Return bIsSorted
        End Get
    End Property

    Public Sub RemoveSort() Implements IBindingList.RemoveSort
        If IsSorted Then
            undoSort()
        End If
    End Sub

    Public ReadOnly Property AllowEdit() As Boolean Implements IBindingList.AllowEdit
        Get
            ' Edit, add and remove are allowed only when a bound list allows them; an unbound list
            ' reports False for all three.
            Return bSupportsBinding AndAlso oIBindingList.AllowEdit
        End Get
    End Property

    Public ReadOnly Property AllowNew() As Boolean Implements IBindingList.AllowNew
        Get
            Return bSupportsBinding AndAlso oIBindingList.AllowNew
        End Get
    End Property

    Public ReadOnly Property AllowRemove() As Boolean Implements IBindingList.AllowRemove
        Get
            Return bSupportsBinding AndAlso oIBindingList.AllowRemove
        End Get
    End Property

    Public ReadOnly Property SupportsChangeNotification() As Boolean Implements IBindingList.SupportsChangeNotification
        Get
            ' Always True, because this class raises its own ListChanged for filters and sorts
            ' even when the wrapped list cannot.
            Return True
        End Get
    End Property

    Public ReadOnly Property SupportsSearching() As Boolean Implements IBindingList.SupportsSearching
        Get
            Return bSupportsBinding AndAlso oIBindingList.SupportsSearching
        End Get
    End Property

    Public ReadOnly Property SupportsSorting() As Boolean Implements IBindingList.SupportsSorting
        Get
            ' Always True, because sorting is done here and not by the wrapped list.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A bound list answers the search, so the result is a position in the wrapped list rather than
    ''' in the filtered or sorted view. An unbound list always yields -1.
    ''' </summary>
    Public Function Find(ByVal oProperty As PropertyDescriptor, ByVal oKey As Object) As Integer Implements IBindingList.Find
        If bSupportsBinding Then
            Return oIBindingList.Find(oProperty, oKey)
        End If

        'If a binding source is not accessible we could always find the item in the list.
        'It will be slower than using IBindingList.Find since the list may not be sorted
        'For now this is not too big of an issue since we are supposed to have the core data 
        'management functionality being supported by some kind of binding anyway. Will address
        'if needed at a later point.

        Return -1
    End Function


    ' Event Propogation
    Public Shadows Event ListChanged As ListChangedEventHandler Implements IBindingList.ListChanged
End Class

End Namespace
