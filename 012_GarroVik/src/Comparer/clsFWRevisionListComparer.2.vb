' Compares a source firmware revision with one or more target revisions and keeps only the targets
' whose compared parameter values differ from the source and from every other target already kept.
' doCompare wraps each firmware in a clsFWRevListElement that shares one comparer collection and
' one group list. It adds these elements to a HashSet whose equality comparer runs the parameter
' comparison, so each Add compares the new element with all elements already stored. The groups
' are then rebuilt and filled by comparing the source with each kept target, and the collection is
' reinitialized with the kept firmwares. The comparer collection must be created and initialized
' before the elements are built, because they take their element lists from it.
Imports Garrovik.ObjectData

Namespace Comparer
    Public Class clsFWRevisionListComparer
        Inherits clsFWRevisionComparerAbstract

        ''' <summary>
        ''' Pairs one firmware with the shared comparer collection, the shared group list and that
        ''' firmware's own collection element list, and holds the outcome of the last Equals call in
        ''' which it was passed as x.
        ''' </summary>
        Public Class clsFWRevListElement
            Dim oFW As clsFirmware
            Dim oComparerCollection As clsFWRevisionComparerAbstract.clsComparerCollection

            Dim lstResultCE As New List(Of clsFWRevisionComparerAbstract.clsComparerElement)
            ''' <summary>
            ''' Starts True, so an element that has never been passed as x reports no difference.
            ''' </summary>
            Dim bLastResult As Boolean = True
            Dim lstFWParameterGenericPC_Src As New List(Of clsFirmwareParameterGeneric)
            Dim lstFWParameterGenericPC_Tgt As New List(Of clsFirmwareParameterGeneric)
            Dim lstComparerPCGroupList As List(Of clsFWRevisionComparerAbstract.clsComparerGroup)
            ''' <summary>
            ''' Despite the suffix, this holds the element list of whichever firmware the element
            ''' wraps; for a target, doCompare passes that target's entry of
            ''' ComparerCollectionElementList_Tgt.
            ''' </summary>
            Dim lstComparerCollectionElementList_Src As List(Of clsFWRevisionComparerAbstract.clsComparerCollectionElement)

            Public Sub New(ByVal oFirmware As clsFirmware,
                           ByVal oComparerCollection As clsFWRevisionComparerAbstract.clsComparerCollection,
                           ByVal lstComparerPCGroups As List(Of clsFWRevisionComparerAbstract.clsComparerGroup),
                           ByVal lstComparerCollectionElementList As List(Of clsFWRevisionComparerAbstract.clsComparerCollectionElement))

                oFW = oFirmware
                Me.oComparerCollection = oComparerCollection
                lstComparerPCGroupList = lstComparerPCGroups
                lstComparerCollectionElementList_Src = lstComparerCollectionElementList

            End Sub

            Public Property Firmare As clsFirmware
                Get
                    Return oFW
                End Get
                Set(ByVal value As clsFirmware)
                    oFW = value
                End Set
            End Property

            Public Property ComparerCollection As clsFWRevisionComparerAbstract.clsComparerCollection
                Get
                    Return oComparerCollection
                End Get
                Set(ByVal value As clsFWRevisionComparerAbstract.clsComparerCollection)
                    oComparerCollection = value
                End Set
            End Property

            Public ReadOnly Property ComparerPCGroupList As List(Of clsFWRevisionComparerAbstract.clsComparerGroup)
                Get
                    Return lstComparerPCGroupList
                End Get

            End Property

            Public Property FWParameterGenericPC_Src As List(Of clsFirmwareParameterGeneric)
                Get
                    Return lstFWParameterGenericPC_Src
                End Get
                Set(ByVal value As List(Of clsFirmwareParameterGeneric))
                    lstFWParameterGenericPC_Src = value
                End Set
            End Property

            Public Property FWParameterGenericPC_Tgt As List(Of clsFirmwareParameterGeneric)
                Get
                    Return lstFWParameterGenericPC_Tgt
                End Get
                Set(ByVal value As List(Of clsFirmwareParameterGeneric))
                    lstFWParameterGenericPC_Tgt = value
                End Set
            End Property

            Public Property ComparerElementResultList As List(Of clsFWRevisionComparerAbstract.clsComparerElement)
                Get
                    Return lstResultCE
                End Get
                Set(ByVal value As List(Of clsFWRevisionComparerAbstract.clsComparerElement))
                    lstResultCE = value
                End Set
            End Property

            Public Property LastResult As Boolean
                Get
                    Return bLastResult
                End Get
                Set(ByVal value As Boolean)
                    bLastResult = value
                End Set
            End Property

            Public Property ComparerCollectionElementList As List(Of clsFWRevisionComparerAbstract.clsComparerCollectionElement)
                Get
                    Return lstComparerCollectionElementList_Src
                End Get
                Set(ByVal value As List(Of clsFWRevisionComparerAbstract.clsComparerCollectionElement))
                    lstComparerCollectionElementList_Src = value
                End Set
            End Property

        End Class

        ''' <summary>
        ''' The type parameter T is not used by any member; equality is defined only for
        ''' clsFWRevListElement.
        ''' </summary>
        Public Class clsFWRevListElementComparer(Of T)
            Implements IEqualityComparer(Of clsFWRevListElement)

            ''' <summary>
            ''' This is not a pure test: it resets x's result lists, writes each differing parameter
            ''' into the groups of x and sets x.LastResult, so every call records its differences
            ''' into those groups again.
            ''' </summary>
            Public Overloads Function Equals(ByVal x As clsFWRevListElement, ByVal y As clsFWRevListElement) As Boolean Implements IEqualityComparer(Of clsFWRevListElement).Equals
                Dim oFWRevListElementX As clsFWRevListElement = x
                Dim oFWRevListElementY As clsFWRevListElement = y
                Dim bResult As Boolean = True

                oFWRevListElementX.FWParameterGenericPC_Src = New List(Of clsFirmwareParameterGeneric)
                oFWRevListElementX.FWParameterGenericPC_Tgt = New List(Of clsFirmwareParameterGeneric)
                oFWRevListElementX.ComparerElementResultList = New List(Of clsFWRevisionComparerAbstract.clsComparerElement)

                ' The loop does not stop at the first difference, so one call records every
                ' changed parameter; parameters for which isPCCommonInPCCommonHT is false are
                ' skipped.
                For Each oComparerGroup As clsFWRevisionComparerAbstract.clsComparerGroup In oFWRevListElementX.ComparerPCGroupList

                    For Each oPCCommon As clsPCParamCommon In oComparerGroup.PCGroup.PCParameterList

                        If oFWRevListElementX.ComparerCollection.isPCCommonInPCCommonHT(oPCCommon) Then

                            Dim eComparerResult As clsFWRevisionComparerAbstract.enComparerResult = clsFWRevisionComparerAbstract.enComparerResult.Equal
                            Dim lstFWParamGeneric_Src As New List(Of clsFirmwareParameterGeneric)
                            Dim lstFWParamGeneric_Tgt As New List(Of clsFirmwareParameterGeneric)
                            ' Compares this one parameter between the element lists of x and y;
                            ' the source and target values involved come back in the two local
                            ' lists.
                            Dim bCompareResultOK As Boolean = clsFWRevisionComparerAbstract.doComparePCValues(oPCCommon, oFWRevListElementX.ComparerCollectionElementList,
                                                                                                              oFWRevListElementY.ComparerCollectionElementList,
                                                                                                             lstFWParamGeneric_Src,
                                                                                                             lstFWParamGeneric_Tgt,
                                                                                                             eComparerResult)

                            ' Whatever doComparePCValues left in eComparerResult, a difference is
                            ' recorded as Changed.
                            eComparerResult = clsFWRevisionComparerAbstract.enComparerResult.Changed

                            If Not bCompareResultOK Then

                                bResult = False
                                oComparerGroup.addDiffPCParameterCommon(oPCCommon, lstFWParamGeneric_Src, lstFWParamGeneric_Tgt, eComparerResult)

                                ' Flags the collection when a difference lies in a parameter the
                                ' current security role cannot see, unless that parameter sets
                                ' IgnoreHiddenCompare; this method only ever sets the flag and
                                ' never clears it.
                                If Not oPCCommon.IgnoreHiddenCompare AndAlso Not oFWRevListElementX.ComparerCollection.isParameterVisible4CurrentSecurityRole(oPCCommon) Then
                                    oFWRevListElementX.ComparerCollection.LastCompareResultWithinHiddenParameter = True
                                End If

                            End If


                        End If

                    Next

                Next

                oFWRevListElementX.LastResult = bResult

                Return bResult

            End Function

            ''' <summary>
            ''' A constant hash puts every element in the same bucket, so HashSet must call Equals
            ''' against each stored element and distinctness depends entirely on the parameter
            ''' comparison; the number of comparisons grows with the square of the number of
            ''' targets.
            ''' </summary>
            Public Overloads Function GetHashCode(ByVal obj As clsFWRevListElement) As Integer Implements IEqualityComparer(Of clsFWRevListElement).GetHashCode
                Return 0
            End Function
        End Class

        Private _oSourceFirmwareRev As clsFirmware
        ''' <summary>
        ''' Starts empty, so with the session-only constructor the target loop in doCompare runs
        ''' zero times.
        ''' </summary>
        Private _lstTargetFirmwareRevs As New List(Of clsFirmware)

        Sub New(ByVal oSessionData As ISessionData)
            MyBase.New(oSessionData)
        End Sub

        Sub New(ByVal oSessionData As ISessionData, ByVal oControlbox As clsControlbox, ByVal oSourceFWRevision As clsFirmware,
                                       ByVal oTargetFWRevision As clsFirmware)
            Me.New(oSessionData)
            _oControlbox = oControlbox
            _oSourceFirmwareRev = oSourceFWRevision
            ' Wraps the single target in a one-item list so doCompare handles both constructors
            ' the same way.
            _lstTargetFirmwareRevs = New List(Of clsFirmware) From {
                oTargetFWRevision
            }
        End Sub

        Sub New(ByVal oSessionData As ISessionData, ByVal oControlbox As clsControlbox, ByVal oSourceFWRevision As clsFirmware,
                                       ByVal lstTargetFWRevision As List(Of clsFirmware))
            Me.New(oSessionData)
            _oControlbox = oControlbox
            _oSourceFirmwareRev = oSourceFWRevision
            ' Stores the caller's list itself, so changes the caller makes before doCompare are
            ' seen by it.
            _lstTargetFirmwareRevs = lstTargetFWRevision
        End Sub


        Public Property SourceFirmware As clsFirmware
            Get
                Return _oSourceFirmwareRev
            End Get
            Set(value As clsFirmware)
                _oSourceFirmwareRev = value
            End Set
        End Property

        Public Property TargetFirmware As List(Of clsFirmware)
            Get
                Return _lstTargetFirmwareRevs
            End Get
            Set(value As List(Of clsFirmware))
                _lstTargetFirmwareRevs = value
            End Set
        End Property

        ''' <summary>
        ''' Also assigns the inherited oComparerCollection field; a null source or target leaves the
        ''' matching collection property as the constructor set it.
        ''' </summary>
        Private Function createComparerCollection() As clsFWRevisionComparerAbstract.clsComparerCollection
            oComparerCollection = New clsFWRevisionComparerAbstract.clsComparerCollection(SessionData)

            If SourceFirmware IsNot Nothing Then
                oComparerCollection.Firmware_Src = SourceFirmware
            End If
            If TargetFirmware IsNot Nothing Then
                oComparerCollection.Firmware_Tgt = TargetFirmware
            End If

            Return oComparerCollection

        End Function

        ''' <summary>
        ''' Returns True only when no target was kept, that is, when there were no targets or every
        ''' target matched the source.
        ''' </summary>
        Overrides Function doCompare() As Boolean

            oComparerCollection = createComparerCollection()
            oComparerCollection.initComparerCollectionForCompare()

            lstComparerPCGroups = New List(Of clsFWRevisionComparerAbstract.clsComparerGroup)
            lstComparerPCGroups = createPCParameterGroupComparer(oComparerCollection, Nothing)


            Dim gFWRevListElementComparer As New clsFWRevListElementComparer(Of clsFWRevListElement)
            ' With the source added first, each target is compared with the source and with every
            ' target kept before it; Add returns False and drops a target that equals any of them.
            Dim hsFWRevisions As New HashSet(Of clsFWRevListElement)(gFWRevListElementComparer)

            Dim oFWRevSource As New clsFWRevListElement(SourceFirmware, oComparerCollection, lstComparerPCGroups, oComparerCollection.ComparerCollectionElementList_Src)
            hsFWRevisions.Add(oFWRevSource)

            Dim iIDX As Integer = 0
            For Each oFWTarget As clsFirmware In TargetFirmware
                ' iIDX pairs the i-th target firmware with the i-th entry of
                ' ComparerCollectionElementList_Tgt, so that list must follow the order and count
                ' of TargetFirmware.
                Dim oFWRevTarget As New clsFWRevListElement(oFWTarget, oComparerCollection, lstComparerPCGroups, oComparerCollection.ComparerCollectionElementList_Tgt(iIDX))
                hsFWRevisions.Add(oFWRevTarget)
                iIDX += 1
            Next

            ' The groups filled above also hold differences between targets and of dropped targets,
            ' so the reported groups are built afresh from the source against each kept target.
            lstComparerPCGroups = New List(Of clsFWRevisionComparerAbstract.clsComparerGroup)
            lstComparerPCGroups = createPCParameterGroupComparer(oComparerCollection, Nothing)
            ' A new source element is needed so that, as x in Equals, it writes its differences
            ' into the rebuilt group list rather than the earlier one.
            Dim oFWRevSourceDiff As New clsFWRevListElement(SourceFirmware, oComparerCollection, lstComparerPCGroups, oComparerCollection.ComparerCollectionElementList_Src)
            For Each oFWRevKept As clsFWRevListElement In hsFWRevisions
                ' This is a reference check that skips only the original source element, the
                ' single stored element that is not a kept target.
                If oFWRevKept IsNot oFWRevSource Then
                    gFWRevListElementComparer.Equals(oFWRevSourceDiff, oFWRevKept)
                End If
            Next

            ' Makes the rebuilt groups, holding only source-to-kept-target differences, the groups
            ' that the collection reports.
            oComparerCollection.ComparerPCGroupsList = lstComparerPCGroups

            Dim lstResult As New List(Of clsFirmware)()
            ' Collects the kept target firmwares in the order the HashSet enumerates them, which
            ' need not match the order of TargetFirmware.
            hsFWRevisions.ToList().ForEach(Sub(oFWRev)
                                               If oFWRev.Firmare IsNot SourceFirmware Then
                                                   lstResult.Add(oFWRev.Firmare)
                                               End If
                                           End Sub)
            oComparerCollection.reinitComparerCollectionList(SourceFirmware, lstResult)

            ' For example, with source S and targets A equal to S, B different from S, and C equal
            ' to B: A and C are dropped, the set holds S and B, Count is 2, and the result is
            ' False.
            Return (hsFWRevisions.Count <= 1)

        End Function

    End Class

End Namespace
