' Decides whether a source firmware revision and a list of target revisions all have the same PC
' parameter values. compare builds a comparer collection from the source and targets and wraps
' each revision in a clsFWRevListElement. The elements go into a HashSet whose comparer,
' clsFWRevListElementComparer, runs the parameter comparison inside Equals and writes differences
' into the shared comparer groups as a side effect. A second pass rebuilds the groups from the
' source against every target that stayed in the set, and stores them on the collection.
Imports GarroVik.ObjectData
Namespace Comparer
    ''' <summary>
    ''' Callers set the source and targets, through a constructor or the properties, before calling
    ''' compare.
    ''' </summary>
    Public Class clsFWRevisionListComparer
        Inherits clsFWRevisionComparerAbstract

        Private _oSourceFirmwareRev As clsFirmware
        Private _lstTargetFirmwareRevs As List(Of clsFirmware)

        ''' <summary>
        ''' Starts with an empty target list, so compare with no targets returns True.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ISessionData)
            MyBase.New(oSessionData)
            _lstTargetFirmwareRevs = New List(Of clsFirmware)
        End Sub

        ''' <summary>
        ''' Wraps the single target in a one-element list so compare handles both cases the same
        ''' way.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ISessionData, ByVal oControlbox As clsControlbox, ByVal oSourceFWRevision As clsFirmware, ByVal oTargetFWRevision As clsFirmware)
            Me.New(oSessionData)
            _oControlbox = oControlbox
            _oSourceFirmwareRev = oSourceFWRevision
            _lstTargetFirmwareRevs = New List(Of clsFirmware) From {oTargetFWRevision}
        End Sub

        ''' <summary>
        ''' Keeps the caller's list reference, so later changes the caller makes to that list show
        ''' up in TargetFirmware.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ISessionData, ByVal oControlbox As clsControlbox, ByVal oSourceFWRevision As clsFirmware, ByVal lstTargetFWRevision As List(Of clsFirmware))
            Me.New(oSessionData)
            _oControlbox = oControlbox
            _oSourceFirmwareRev = oSourceFWRevision
            _lstTargetFirmwareRevs = lstTargetFWRevision
        End Sub

        Public Property SourceFirmware As clsFirmware
            Get
                Return _oSourceFirmwareRev
            End Get
            Set(ByVal value As clsFirmware)
                _oSourceFirmwareRev = value
            End Set
        End Property
        Public Property TargetFirmware As List(Of clsFirmware)
            Get
                Return _lstTargetFirmwareRevs
            End Get
            Set(ByVal value As List(Of clsFirmware))
                _lstTargetFirmwareRevs = value
            End Set
        End Property

        ''' <summary>
        ''' Assigns the inherited oComparerCollection field as well as returning it. A null source
        ''' or target list leaves the matching Firmware_Src or Firmware_Tgt unset.
        ''' </summary>
        Private Function createComparerCollection() As clsComparerCollection
            oComparerCollection = New clsComparerCollection(SessionData)
            If Not (SourceFirmware Is Nothing) Then
                oComparerCollection.Firmware_Src = SourceFirmware
            End If
            If Not (TargetFirmware Is Nothing) Then
                oComparerCollection.Firmware_Tgt = TargetFirmware
            End If
            Return oComparerCollection
        End Function

        ''' <summary>
        ''' Returns True only when the set ends with just the source element, meaning every target
        ''' equalled the source.
        ''' </summary>
        Public Overrides Function compare() As Boolean
            oComparerCollection = createComparerCollection()
            oComparerCollection.initComparerCollectionForCompare()
            '# 0. Create Common PC objects:
            lstComparerPCGroups = New List(Of clsComparerGroup)
            ' Group order and contents come from the collection just initialised; Equals1 appends
            ' differences to these group objects.
            lstComparerPCGroups = createPCParameterGroupComparer(oComparerCollection, Nothing)

            Dim oFWRevElementListComparer As New clsFWRevListElementComparer(Of clsFWRevListElement)
            ' Because GetHashCode1 always returns 0, every Add falls into one bucket and is
            ' checked with Equals1 against the elements already held, so each Add runs a full
            ' parameter comparison.
            Dim oFWComparerResultHashSet As New HashSet(Of clsFWRevListElement)(oFWRevElementListComparer)

            ' Added first, so every target is compared against the source before any other
            ' element.
            Dim firstElement As New clsFWRevListElement(SourceFirmware, oComparerCollection, lstComparerPCGroups, oComparerCollection.ComparerCollectionElementList_Src)
            oFWComparerResultHashSet.Add(firstElement)

            ' # 1. Compare it & save result
            Dim nCounter As Integer = 0
            For Each oTargetFirmware As clsFirmware In TargetFirmware
                ' nCounter pairs each target with the target element list at the same position in
                ' ComparerCollectionElementList_Tgt.
                Dim oComparerResultElement As New clsFWRevListElement(oTargetFirmware, oComparerCollection, lstComparerPCGroups, oComparerCollection.ComparerCollectionElementList_Tgt(nCounter))
                '# if return, add it to list
                '# Otherwise it's already existing
                oFWComparerResultHashSet.Add(oComparerResultElement)
                ' Example: the source S is held. Target A has the same values, so Equals1(S, A)
                ' returns True and A is dropped. Target B differs from S, so B is kept. The set
                ' ends with two elements and compare returns False.
                nCounter += 1
            Next
            ' The groups filled above also hold differences between targets and of dropped targets,
            ' so the reported groups are built afresh from the source against each kept target.
            lstComparerPCGroups = New List(Of clsComparerGroup)
            lstComparerPCGroups = createPCParameterGroupComparer(oComparerCollection, Nothing)
            ' A fresh source element bound to the fresh groups, so the diffs recorded below come
            ' only from the source against kept targets.
            Dim oSourceDiffElement As New clsFWRevListElement(SourceFirmware, oComparerCollection, lstComparerPCGroups, oComparerCollection.ComparerCollectionElementList_Src)
            For Each oKeptElement As clsFWRevListElement In oFWComparerResultHashSet
                ' The return value is ignored; the call is made only for the diffs it records in
                ' lstComparerPCGroups. The reference check skips the original source element.
                If oKeptElement IsNot firstElement Then oFWRevElementListComparer.Equals1(oSourceDiffElement, oKeptElement)
            Next
            oComparerCollection.ComparerPCGroupsList = lstComparerPCGroups
            '# create an equal list
            Dim lstEqualResult As New List(Of clsFirmware)
            ' Collects the firmware of each kept element except the source, which is matched by
            ' reference.
            oFWComparerResultHashSet.ToList.ForEach(Sub(o)
                                                        If Not o.Firmare Is SourceFirmware Then lstEqualResult.Add(o.Firmare)
                                                    End Sub)
            oComparerCollection.reinitComparerCollectionList(SourceFirmware, lstEqualResult)
            ' The source element is never removed, so the count is at least 1.
            Return oFWComparerResultHashSet.Count <= 1
        End Function
        '# Sub Class(es), Structures, Enums:
        Public Class clsFWRevListElement
            ''' <summary>
            ''' Holds the revision this element stands for in the comparison.
            ''' </summary>
            Private oFW As clsFirmware
            Private oComparerCollection As clsComparerCollection
            ''' <summary>
            ''' Reset by Equals1 on each call where this element is the first argument.
            ''' </summary>
            Private lstResultCE As New List(Of clsComparerElement)
            ''' <summary>
            ''' Set by Equals1 to the outcome of the last call where this element was the first
            ''' argument.
            ''' </summary>
            Private bLastResult As Boolean = True
            Private lstFWParameterGenericPC_Src As New List(Of clsFirmwareParameterGeneric)
            Private lstFWParameterGenericPC_Tgt As New List(Of clsFirmwareParameterGeneric)
            ''' <summary>
            ''' Shared with every element built in the same pass, so diffs from all comparisons
            ''' accumulate in the same groups.
            ''' </summary>
            Private lstComparerPCGroupList As List(Of clsComparerGroup)
            ''' <summary>
            ''' Holds whichever element list the constructor received, source or target, despite the
            ''' _Src suffix.
            ''' </summary>
            Private lstComparerCollectionElementList_Src As List(Of clsComparerCollectionElement)

            Public Sub New(oFirmware As clsFirmware, oComparerCollection As clsComparerCollection, lstComparerPCGroups As List(Of clsComparerGroup), lstComparerCollectionElementList As List(Of clsComparerCollectionElement))
                Me.oFW = oFirmware
                Me.oComparerCollection = oComparerCollection
                Me.lstComparerPCGroupList = lstComparerPCGroups
                Me.lstComparerCollectionElementList_Src = lstComparerCollectionElementList
            End Sub

            Public Property Firmare() As clsFirmware
                Get
                    Return oFW
                End Get
                Set(ByVal value As clsFirmware)
                    oFW = value
                End Set
            End Property
            Public Property ComparerCollection() As clsComparerCollection
                Get
                    Return oComparerCollection
                End Get
                Set(ByVal value As clsComparerCollection)
                    oComparerCollection = value
                End Set
            End Property
            Public ReadOnly Property ComparerPCGroupList() As List(Of clsComparerGroup)
                Get
                    Return lstComparerPCGroupList
                End Get
            End Property
            Public Property FWParameterGenericPC_Src() As List(Of clsFirmwareParameterGeneric)
                Get
                    Return lstFWParameterGenericPC_Src
                End Get
                Set(ByVal value As List(Of clsFirmwareParameterGeneric))
                    lstFWParameterGenericPC_Src = value
                End Set
            End Property
            Public Property FWParameterGenericPC_Tgt() As List(Of clsFirmwareParameterGeneric)
                Get
                    Return lstFWParameterGenericPC_Tgt
                End Get
                Set(ByVal value As List(Of clsFirmwareParameterGeneric))
                    lstFWParameterGenericPC_Tgt = value
                End Set
            End Property
            Public Property ComparerElementResultList() As List(Of clsComparerElement)
                Get
                    Return lstResultCE
                End Get
                Set(ByVal value As List(Of clsComparerElement))
                    lstResultCE = value
                End Set
            End Property
            Public Property LastResult() As Boolean
                Get
                    Return bLastResult
                End Get
                Set(ByVal value As Boolean)
                    bLastResult = value
                End Set
            End Property
            Public Property ComparerCollectionElementList() As List(Of clsComparerCollectionElement)
                Get
                    Return lstComparerCollectionElementList_Src
                End Get
                Set(ByVal value As List(Of clsComparerCollectionElement))
                    lstComparerCollectionElementList_Src = value
                End Set
            End Property
        End Class
        'End Class clsFWRevListElement

        'Start Class Compare for FW rev list
        Public Class clsFWRevListElementComparer(Of T As clsFWRevListElement)
            Implements IEqualityComparer(Of clsFWRevListElement)
            ''' <summary>
            ''' Compares each PC parameter in x's groups that the collection's
            ''' isPCCommonInPCCommonHT accepts, using x's and y's element lists. It returns True
            ''' only when no accepted parameter differs. Besides answering the HashSet, it records
            ''' every difference in the group that owns the parameter.
            ''' </summary>
            Public Function Equals1(ByVal x As clsFWRevListElement, ByVal y As clsFWRevListElement) As Boolean Implements IEqualityComparer(Of clsFWRevListElement).Equals
                Dim bRc As Boolean = True
                With x
                    ' Clears x's per-comparison lists so results from earlier calls with x as the
                    ' first argument do not carry over.
                    .FWParameterGenericPC_Src = New List(Of clsFirmwareParameterGeneric)
                    .FWParameterGenericPC_Tgt = New List(Of clsFirmwareParameterGeneric)
                    .ComparerElementResultList = New List(Of clsComparerElement)
                    For Each oComparerPCGroup As clsComparerGroup In .ComparerPCGroupList
                        For Each oComparerPCParamCommon As clsPCParamCommon In oComparerPCGroup.PCGroup.PCParameterList
                            If .ComparerCollection.isPCCommonInPCCommonHT(oComparerPCParamCommon) Then
                                Dim eLastCompareResult = enComparerResult.Equal
                                Dim lstFWParameterGenericPC_Tgt As New List(Of clsFirmwareParameterGeneric)
                                Dim lstFWParameterGenericPC_Src As New List(Of clsFirmwareParameterGeneric)
                                ' comparePCValues fills the two local lists with the generic
                                ' parameters it compared, and they are then passed to
                                ' addDiffPCParameterCommon.
                                Dim bResult As Boolean = comparePCValues(oComparerPCParamCommon, .ComparerCollectionElementList, DirectCast(y, clsFWRevListElement).ComparerCollectionElementList, lstFWParameterGenericPC_Tgt, lstFWParameterGenericPC_Src, eLastCompareResult)
                                ' Differences are always recorded as Changed, whatever
                                ' comparePCValues left in eLastCompareResult.
                                eLastCompareResult = enComparerResult.Changed
                                If Not bResult Then
                                    bRc = False
                                    oComparerPCGroup.addDiffPCParameterCommon(oComparerPCParamCommon, lstFWParameterGenericPC_Tgt, lstFWParameterGenericPC_Src, eLastCompareResult)
                                    ' Marks the collection when a differing parameter is hidden
                                    ' from the current security role, unless the parameter opts
                                    ' out with IgnoreHiddenCompare. The flag is only set here and
                                    ' never cleared.
                                    If Not oComparerPCParamCommon.IgnoreHiddenCompare AndAlso Not .ComparerCollection.isParameterVisible4CurrentSecurityRole(oComparerPCParamCommon) Then
                                        .ComparerCollection.LastCompareResultWithinHiddenParameter = True
                                    End If
                                End If
                            End If
                        Next
                    Next
                    ' Stored on x, the element already held by the set or the source diff element,
                    ' not on y.
                    .LastResult = bRc
                End With
                Return bRc
            End Function
            ''' <summary>
            ''' A constant hash code makes Equals1 the only test of membership, at the cost of
            ''' comparing each new element with every stored one.
            ''' </summary>
            Public Function GetHashCode1(ByVal obj As clsFWRevListElement) As Integer Implements IEqualityComparer(Of clsFWRevListElement).GetHashCode
                Return 0
            End Function
        End Class
    End Class
End Namespace
