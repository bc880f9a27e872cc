' Compares firmware parameter data of a source against one or more target firmwares and shows the
' differences as rows of an EnhancedDataGridView. clsComparerCollection creates one
' clsComparerCollectionElement per parameter set of the source and of each target, walking
' precursor chains, and builds grid columns and rows from that element list in creation order.
' doComparePCValues gives the verdict for one PC parameter, and createPCParameterGroupComparer
' builds clsComparerGroup objects; doCompare is left to derived classes. The collection is its own
' enumerator: MoveNext and Current walk the groups assigned through ComparerPCGroupsList and yield
' ready grid rows, which fillEDGVWithData adds to the grid. Headers, rows and conversion formulas
' are written to XML by clsHeader, clsComparerElement and the collection, and header array and row
' arrays must be sized from the same layout and element lists.
Namespace Comparer
    Public MustInherit Class clsFWRevisionComparerAbstract
        ''' <summary>
        ''' Backing field of Controlbox; createPCParameterGroupComparer reads its top-level group
        ''' list when called without a base group, so it must be set before that call.
        ''' </summary>
        Protected _oControlbox As ObjectData.clsControlbox

        ''' <summary>
        ''' Shared output of createPCParameterGroupComparer: every recursion level appends to this
        ''' one list and it is also the return value; nothing but the constructor replaces it, so
        ''' repeated calls accumulate groups.
        ''' </summary>
        Protected lstComparerPCGroups As List(Of clsComparerGroup)

        ''' <summary>
        ''' Collection created in the constructor from the session data; the ComparerCollection
        ''' property can replace it with another instance.
        ''' </summary>
        Protected oComparerCollection As clsComparerCollection
        ''' <summary>Indicates that icons shall be shown in the table (EDGV) or not.</summary>
        Protected bShowIcons As Boolean = False
        ''' <summary>Indicates that a row selection column shall be shown in the table (EDGV) or not.</summary>
        Protected bShowRowSelection As Boolean = False
        ''' <summary>Indicates that a selection column shall be shown in the table (EDGV) or not.</summary>
        Protected bShowSelection As Boolean = False

        ''' <summary>
        ''' Derived classes supply the comparison itself; nothing in this class calls it.
        ''' </summary>
        Public MustOverride Function doCompare() As Boolean

        ''' <summary>
        ''' SessionData is assigned before the collection is created because the collection
        ''' constructor receives it; the group list starts empty and is filled by
        ''' createPCParameterGroupComparer.
        ''' </summary>
        Public Sub New(oSessionData As ObjectData.ISessionData)
            SessionData = oSessionData
            lstComparerPCGroups = New List(Of clsComparerGroup)
            oComparerCollection = New clsComparerCollection(SessionData)
        End Sub

        ''' <summary>
        ''' Session context handed to the collection, where its Customer and SecurityRole feed the
        ''' visibility checks.
        ''' </summary>
        Protected Property SessionData As ObjectData.ISessionData
        ''' <summary>
        ''' Contains the data which shall be compared to the target data. The compare direction is from the 
        ''' source FW to the target FW.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Controlbox() As ObjectData.clsControlbox
            Get
                Return _oControlbox
            End Get
            Set(value As ObjectData.clsControlbox)
                _oControlbox = value
            End Set
        End Property

        Public Property ComparerCollection() As clsComparerCollection
            Get
                Return oComparerCollection
            End Get
            Set(value As clsComparerCollection)
                oComparerCollection = value
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the member variable which indicates that icons shall be shown in the table or not.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ShowIcons As Boolean
            Get
                Return bShowIcons
            End Get
            Set(value As Boolean)
                bShowIcons = value
            End Set
        End Property

        ''' <summary>
        ''' Returns or sets the member variable which indicates that the row selection columns shall be shown
        ''' in the table or not.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ShowRowSelection As Boolean
            Get
                Return bShowRowSelection
            End Get
            Set(value As Boolean)
                bShowRowSelection = value
            End Set
        End Property

        Public Property ShowSelection As Boolean
            Get
                Return bShowSelection
            End Get
            Set(value As Boolean)
                bShowSelection = value
            End Set
        End Property

        ''' <summary>
        ''' Decides for one PC parameter (oPCC) whether it differs between the source and target
        ''' element lists. The return is True only when every checked pair matches; oCompareResult
        ''' receives the first non-Equal verdict reached: Changed for a different array shape or
        ''' value, Removed when the source has the parameter and the chosen target element doesn't,
        ''' Added when the source lacks it. Every firmware parameter object found is collected into
        ''' the two ByRef lists without duplicates, so the caller can store them with the verdict.
        ''' </summary>
        Protected Shared Function doComparePCValues(ByVal oPCC As ObjectData.clsPCParamCommon,
                                                    ByVal lstSourceCollection As List(Of clsComparerCollectionElement),
                                                    ByVal lstTargetCollection As List(Of clsComparerCollectionElement),
                                                    ByRef lstFWParamGenPC_Src As List(Of ObjectData.clsFirmwareParameterGeneric),
                                                    ByRef lstFWParamGenPC_Tgt As List(Of ObjectData.clsFirmwareParameterGeneric),
                                                    ByRef oCompareResult As enComparerResult) _
                                                    As Boolean

            ' Running verdict: it starts True and is only ever ANDed or set False, so one mismatch
            ' in any pass makes the method return False.
            Dim bCompareResult As Boolean = True
            Dim bInterlockSource As Boolean = False
            Dim bInterlockTarget As Boolean = False

            ' Starts Equal; inside the loop every later assignment first checks for Equal, so the
            ' first different verdict wins and later passes can't overwrite it.
            oCompareResult = enComparerResult.Equal

            ' The ByRef output lists are always replaced with new ones, so whatever the caller
            ' passed in is discarded.
            lstFWParamGenPC_Src = New List(Of ObjectData.clsFirmwareParameterGeneric)
            lstFWParamGenPC_Tgt = New List(Of ObjectData.clsFirmwareParameterGeneric)

            Dim oFWParamGenPC_Src As ObjectData.clsFirmwareParameterGeneric = Nothing
            Dim oPCParamGenPC_Src As ObjectData.clsPCParameterGeneric = Nothing

            Dim oFWParamGenPC_Tgt As ObjectData.clsFirmwareParameterGeneric = Nothing
            Dim oPCParamGenPC_Tgt As ObjectData.clsPCParameterGeneric = Nothing

            Dim oComparerCollectionElement As clsComparerCollectionElement
            Dim oPSDetail_Tgt As ObjectData.clsParameterSetDetail

            ' Upper bound of the pass loop (0 To this value): a chained source or target needs
            ' only one pass, otherwise there is one pass per source element. Example: three
            ' unchained source elements give 0 To 2, three passes.
            Dim iInterlockCheckCount As Integer = 0
            Dim bSourceIsFirmware As Boolean = False

            ' A chained (FWInterlock) source is searched as a whole for the first element holding
            ' the parameter, so one pass is enough.
            If (lstSourceCollection.Count > 0) AndAlso (lstSourceCollection(0).Firmware.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock) Then
                iInterlockCheckCount = 0
                bInterlockSource = True
            Else
                ' Unchained source: one pass per element. An empty list gives -1, so with an
                ' unchained target the loop never runs and the method returns True with Equal.
                iInterlockCheckCount = lstSourceCollection.Count - 1
            End If

            ' A chained target also forces a single pass, even when the source has several
            ' unchained elements; its search scans every target element in the same way.
            If (lstTargetCollection.Count > 0) AndAlso (lstTargetCollection(0).Firmware.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock) Then
                iInterlockCheckCount = 0
                bInterlockTarget = True
            Else
                If (lstTargetCollection.Count < lstTargetCollection.Count) Then
                    Dim lstPSCTempXChange As List(Of clsComparerCollectionElement) = lstSourceCollection
                    lstSourceCollection = lstTargetCollection
                    lstTargetCollection = lstPSCTempXChange

                    iInterlockCheckCount = lstTargetCollection.Count - 1
                    bSourceIsFirmware = True
                End If
            End If

            ' Each pass pairs one source lookup with one target lookup, sets the verdict and
            ' records the objects it found in the output lists.
            For iInterlockCount = 0 To iInterlockCheckCount
                ''''''''''''''' GENERIC FIRMWARE AND GENERIC PC '''''''''''''''''''''
                oComparerCollectionElement = Nothing
                ' Chained source: scan the elements in the order doPSListChanges added them, which
                ' starts at the given firmware and walks toward the chain base, until one has both
                ' objects. If none has both, the values of the last element checked remain and the
                ' Else branch below treats the parameter as missing in the source.
                If (bInterlockSource) Then
                    For i = 0 To lstSourceCollection.Count - 1
                        oComparerCollectionElement = lstSourceCollection.Item(i)
                        If (oComparerCollectionElement IsNot Nothing) Then
                            With oComparerCollectionElement

                                Dim oFW As ObjectData.clsFirmware = oComparerCollectionElement.Firmware
                                Dim lstPSC_Src As ObjectData.clsParameterSetCollection = oComparerCollectionElement.ParameterSetCollection
                                Dim lstPS_Src As ObjectData.clsParameterSet = oComparerCollectionElement.ParameterSet
                                ' The firmware-side object comes from the element's parameter set
                                ' and the PC-side definition from its firmware; values can only be
                                ' compared when both exist.
                                oFWParamGenPC_Src = lstPS_Src.get_PC_FWParameterGenericHT(oPCC.ID)
                                oPCParamGenPC_Src = oFW.getPCParameterGenericFromPCCommonHT(oPCC, True, False)

                            End With
                        Else
                            oFWParamGenPC_Src = Nothing
                            oPCParamGenPC_Src = Nothing
                        End If
                        If ((oFWParamGenPC_Src IsNot Nothing) And (oPCParamGenPC_Src IsNot Nothing)) Then Exit For
                    Next
                Else
                    ' Unchained source: the pass number picks the element, so pass 2 looks at the
                    ' third source element.
                    oComparerCollectionElement = lstSourceCollection(iInterlockCount)
                    If (oComparerCollectionElement IsNot Nothing) Then
                        With oComparerCollectionElement

                            Dim oFW As ObjectData.clsFirmware = oComparerCollectionElement.Firmware
                            Dim lstPSC_Src As ObjectData.clsParameterSetCollection = oComparerCollectionElement.ParameterSetCollection
                            Dim lstPS_Src As ObjectData.clsParameterSet = oComparerCollectionElement.ParameterSet
                            oFWParamGenPC_Src = lstPS_Src.get_PC_FWParameterGenericHT(oPCC.ID)
                            oPCParamGenPC_Src = oFW.getPCParameterGenericFromPCCommonHT(oPCC, True, False)
                        End With
                    Else
                        oFWParamGenPC_Src = Nothing
                        oPCParamGenPC_Src = Nothing
                    End If
                End If

                ' Parameter present in the source: look it up in the target and compare.
                If ((oFWParamGenPC_Src IsNot Nothing) And (oPCParamGenPC_Src IsNot Nothing)) Then
                    ' The array shape comes from the source's PC definition; total size, X and Y
                    ' are all compared against the target's before any value is read.
                    Dim iCurrentArraySize As Integer = oPCParamGenPC_Src.ArraySize
                    Dim iCurrentArraySize_X As Integer = oPCParamGenPC_Src.ArraySize_X
                    Dim iCurrentArraySize_Y As Integer = oPCParamGenPC_Src.ArraySize_Y

                    Dim oComparerCollectionElementTgt As clsComparerCollectionElement = Nothing
                    ' Chained target: scan for the first element with both objects, as for a
                    ' chained source.
                    If (bInterlockTarget) Then
                        For i = 0 To lstTargetCollection.Count - 1
                            oComparerCollectionElementTgt = lstTargetCollection.Item(i)
                            If (oComparerCollectionElementTgt IsNot Nothing) Then
                                With oComparerCollectionElementTgt
                                    Dim oFW As ObjectData.clsFirmware = oComparerCollectionElementTgt.Firmware
                                    Dim lstPSC_Tgt As ObjectData.clsParameterSetCollection = oComparerCollectionElementTgt.ParameterSetCollection
                                    Dim lstPS_Tgt As ObjectData.clsParameterSet = oComparerCollectionElementTgt.ParameterSet
                                    oFWParamGenPC_Tgt = lstPS_Tgt.get_PC_FWParameterGenericHT(oPCC.ID)
                                    oPCParamGenPC_Tgt = oFW.getPCParameterGenericFromPCCommonHT(oPCC, True, False)
                                End With
                            End If
                            If ((oFWParamGenPC_Tgt IsNot Nothing) And (oPCParamGenPC_Tgt IsNot Nothing)) Then Exit For
                        Next
                    Else
                        ' Unchained target: use the element at the same index as the source pass,
                        ' falling back to the first target element when the target list is
                        ' shorter. Example: three source elements and one target element compare
                        ' all three against target element 0.
                        If (iInterlockCount <= (lstTargetCollection.Count - 1)) Then
                            oComparerCollectionElementTgt = lstTargetCollection(iInterlockCount)
                        Else
                            oComparerCollectionElementTgt = lstTargetCollection(0)
                        End If
                        If (oComparerCollectionElementTgt IsNot Nothing) Then
                            With oComparerCollectionElementTgt
                                Dim oFW As ObjectData.clsFirmware = oComparerCollectionElementTgt.Firmware
                                Dim lstPSC_Tgt As ObjectData.clsParameterSetCollection = oComparerCollectionElementTgt.ParameterSetCollection
                                Dim lstPS_Tgt As ObjectData.clsParameterSet = oComparerCollectionElementTgt.ParameterSet
                                oFWParamGenPC_Tgt = lstPS_Tgt.get_PC_FWParameterGenericHT(oPCC.ID)
                                oPCParamGenPC_Tgt = oFW.getPCParameterGenericFromPCCommonHT(oPCC, True, False)
                            End With
                        Else
                            oFWParamGenPC_Tgt = Nothing
                            oPCParamGenPC_Tgt = Nothing
                        End If
                    End If

                    ' Both sides have the parameter: compare shape first, then values.
                    If ((oFWParamGenPC_Tgt IsNot Nothing) And (oPCParamGenPC_Tgt IsNot Nothing)) Then
                        Dim iNewArraySize As Integer = oPCParamGenPC_Tgt.ArraySize
                        Dim iNewArraySize_X As Integer = oPCParamGenPC_Tgt.ArraySize_X
                        Dim iNewArraySize_Y As Integer = oPCParamGenPC_Tgt.ArraySize_Y

                        ' Any difference in total size, X or Y marks the parameter Changed without
                        ' comparing the values element by element.
                        If ((iCurrentArraySize <> iNewArraySize) _
                            Or (iCurrentArraySize_X <> iNewArraySize_X) _
                            Or (iCurrentArraySize_Y <> iNewArraySize_Y)) Then

                            bCompareResult = False
                            If (oCompareResult = enComparerResult.Equal) Then oCompareResult = enComparerResult.Changed
                        Else
                            ' Walk every array element of the source and fetch the target element
                            ' at the same index, X and Y position; the loop stops at the first
                            ' mismatch.
                            For Each oParameterSet As ObjectData.clsParameterSetDetail In oFWParamGenPC_Src.ParameterSetDetailList3D
                                ''''''''''''''' A P P. P A R A M E T E R   V A L U E S ''''''''''''''''''''
                                oPSDetail_Tgt = oFWParamGenPC_Tgt.getParametersetDetail _
                                    (oParameterSet.ArrayIndex, oParameterSet.ArrayIndex_X, oParameterSet.ArrayIndex_Y)

                                ' Same value type on both sides (compared as Type objects): use
                                ' the matching accessor. Decimal values on both sides are read
                                ' through the default indexer with the source's DecimalPlaces, not
                                ' the target's own.
                                If (oPCParamGenPC_Src.PCValueType Is oPCParamGenPC_Tgt.PCValueType) Then
                                    If (oPCParamGenPC_Src.PCValueType Is GetType(Decimal)) Then
                                        Dim oCompDecimal As Boolean = oParameterSet(oPCParamGenPC_Src.DecimalPlaces) = oPSDetail_Tgt(oPCParamGenPC_Src.DecimalPlaces)
                                        Dim bRelation As Boolean = (oParameterSet.MappingTypeEnum = ObjectData.enPCFWRelationtype.EINS_ZU_EINS)
                                        If (Not oCompDecimal And bRelation) Then
                                            bCompareResult = bCompareResult And oCompDecimal
                                        Else
                                            bCompareResult = bCompareResult And oCompDecimal
                                        End If
                                    ElseIf (oPCParamGenPC_Src.PCValueType Is GetType(Boolean)) Then
                                        ' Boolean parameters compare their PCValueBool values
                                        ' directly.
                                        bCompareResult = bCompareResult And (oParameterSet.PCValueBool = oPSDetail_Tgt.PCValueBool)
                                    ElseIf (oPCParamGenPC_Src.PCValueType Is GetType(Byte)) Then
                                        ' Byte parameters compare their PCValueByte values
                                        ' directly.
                                        bCompareResult = bCompareResult And (oParameterSet.PCValueByte = oPSDetail_Tgt.PCValueByte)
                                    Else
                                        ' Any value type other than Decimal, Boolean or Byte
                                        ' counts as a mismatch, even when both sides share that
                                        ' type.
                                        bCompareResult = False
                                    End If
                                Else
                                    ' Different value types: bTypeFlag stays True only when each
                                    ' side's type is one of Decimal, Boolean and Byte; Char or any
                                    ' other type on either side clears it and the parameter counts
                                    ' as different.
                                    Dim bTypeFlag As Boolean = True

                                    If (oPCParamGenPC_Src.PCValueType Is GetType(Decimal)) Then
                                        Dim oNewDecimalValue As Decimal = oParameterSet(oPCParamGenPC_Src.DecimalPlaces)
                                    ElseIf (oPCParamGenPC_Src.PCValueType Is GetType(Boolean)) Then
                                        Try
                                            Dim dValue As Decimal = CDec(oParameterSet.PCValueBool)
                                        Catch ex As Exception
                                            bTypeFlag = False
                                        End Try
                                    ElseIf (oPCParamGenPC_Src.PCValueType Is GetType(Byte)) Then
                                        Try
                                            Dim dValue As Decimal = CDec(oParameterSet.PCValueByte)
                                        Catch ex As Exception
                                            bTypeFlag = False
                                        End Try
                                    ElseIf (oPCParamGenPC_Src.PCValueType Is GetType(Char)) Then
                                        bTypeFlag = False
                                    Else
                                        bTypeFlag = False
                                    End If

                                    If (oPCParamGenPC_Tgt.PCValueType Is GetType(Decimal)) Then
                                        Dim oNewDecimalValue As Decimal = oPSDetail_Tgt(oPCParamGenPC_Tgt.DecimalPlaces)
                                    ElseIf (oPCParamGenPC_Tgt.PCValueType Is GetType(Boolean)) Then
                                        Try
                                            Dim dValue As Decimal = CDec(oPSDetail_Tgt.PCValueBool)
                                        Catch ex As Exception
                                            bTypeFlag = False
                                        End Try
                                    ElseIf (oPCParamGenPC_Tgt.PCValueType Is GetType(Byte)) Then
                                        Try
                                            Dim dValue As Decimal = CDec(oPSDetail_Tgt.PCValueByte)
                                        Catch ex As Exception
                                            bTypeFlag = False
                                        End Try
                                    ElseIf (oPCParamGenPC_Tgt.PCValueType Is GetType(Char)) Then
                                        bTypeFlag = False
                                    Else
                                        bTypeFlag = False
                                    End If

                                    ' Both types accepted: compare the two values through the
                                    ' default indexer, both read with the source's DecimalPlaces
                                    ' as in the same-type Decimal case.
                                    If (bTypeFlag) Then
                                        bCompareResult = bCompareResult And (oParameterSet(oPCParamGenPC_Src.DecimalPlaces) = oPSDetail_Tgt(oPCParamGenPC_Src.DecimalPlaces))
                                    Else
                                        bCompareResult = False
                                    End If
                                End If

                                ' Stop at the first differing array element; the remaining
                                ' elements can't turn the verdict back to True.
                                If (bCompareResult = False) Then Exit For
                            Next

                            ' A value mismatch in this pass yields Changed, unless an earlier pass
                            ' already set a verdict.
                            If ((bCompareResult = False) And (oCompareResult = enComparerResult.Equal)) Then
                                oCompareResult = enComparerResult.Changed
                            End If
                        End If
                    Else
                        ' The source has the parameter but the selected target element doesn't:
                        ' the parameter counts as Removed.
                        bCompareResult = False
                        If (oCompareResult = enComparerResult.Equal) Then
                            oCompareResult = enComparerResult.Removed
                        End If
                    End If
                Else
                    ' Parameter missing in the source: look it up in the target the same way, only
                    ' to decide the return value.
                    Dim bFoundParamInT As Boolean = False
                    Dim oComparerCollectionElementTgt As clsComparerCollectionElement = Nothing

                    If (bInterlockTarget) Then
                        For i = 0 To lstTargetCollection.Count - 1
                            oComparerCollectionElementTgt = lstTargetCollection.Item(i)
                            If (oComparerCollectionElementTgt IsNot Nothing) Then
                                With oComparerCollectionElementTgt
                                    Dim oFW As ObjectData.clsFirmware = oComparerCollectionElementTgt.Firmware
                                    Dim lstPSC_Tgt As ObjectData.clsParameterSetCollection = oComparerCollectionElementTgt.ParameterSetCollection
                                    Dim lstPS_Tgt As ObjectData.clsParameterSet = oComparerCollectionElementTgt.ParameterSet
                                    oFWParamGenPC_Tgt = lstPS_Tgt.get_PC_FWParameterGenericHT(oPCC.ID)
                                    oPCParamGenPC_Tgt = oFW.getPCParameterGenericFromPCCommonHT(oPCC, True, False)
                                End With
                            End If
                            If ((oFWParamGenPC_Tgt IsNot Nothing) And (oPCParamGenPC_Tgt IsNot Nothing)) Then Exit For
                        Next
                    Else
                        If (iInterlockCount <= (lstTargetCollection.Count - 1)) Then
                            oComparerCollectionElementTgt = lstTargetCollection(iInterlockCount)
                        Else
                            oComparerCollectionElementTgt = lstTargetCollection(0)
                        End If

                        If (oComparerCollectionElementTgt IsNot Nothing) Then
                            With oComparerCollectionElementTgt
                                Dim oFW As ObjectData.clsFirmware = oComparerCollectionElementTgt.Firmware
                                Dim lstPSC_Tgt As ObjectData.clsParameterSetCollection = oComparerCollectionElementTgt.ParameterSetCollection
                                Dim lstPS_Tgt As ObjectData.clsParameterSet = oComparerCollectionElementTgt.ParameterSet
                                oFWParamGenPC_Tgt = lstPS_Tgt.get_PC_FWParameterGenericHT(oPCC.ID)
                                oPCParamGenPC_Tgt = oFW.getPCParameterGenericFromPCCommonHT(oPCC, True, False)
                            End With
                        Else
                            oFWParamGenPC_Tgt = Nothing
                            oPCParamGenPC_Tgt = Nothing
                        End If
                    End If
                    If ((oFWParamGenPC_Tgt IsNot Nothing) And (oPCParamGenPC_Tgt IsNot Nothing)) Then
                        bFoundParamInT = True
                    End If

                    ' Only a target that has the parameter makes the return False; when neither
                    ' side has it, the return stays as it was, yet oCompareResult still becomes
                    ' Added if it was Equal.
                    If (bFoundParamInT) Then
                        bCompareResult = False
                    End If

                    If (oCompareResult = enComparerResult.Equal) Then
                        oCompareResult = enComparerResult.Added
                    End If
                End If

                ' When the source and target lists were exchanged above, each side's findings go
                ' into the other output list so the outputs keep the caller's orientation.
                ' Contains keeps duplicates out when several passes find the same object, e.g.
                ' target element 0 reused for each source pass beyond the target list's length.
                If (bSourceIsFirmware) Then
                    If ((oFWParamGenPC_Src IsNot Nothing) AndAlso (Not lstFWParamGenPC_Tgt.Contains(oFWParamGenPC_Src))) Then lstFWParamGenPC_Tgt.Add(oFWParamGenPC_Src)
                    If ((oFWParamGenPC_Tgt IsNot Nothing) AndAlso (Not lstFWParamGenPC_Src.Contains(oFWParamGenPC_Tgt))) Then lstFWParamGenPC_Src.Add(oFWParamGenPC_Tgt)
                Else
                    If ((oFWParamGenPC_Src IsNot Nothing) AndAlso (Not lstFWParamGenPC_Src.Contains(oFWParamGenPC_Src))) Then lstFWParamGenPC_Src.Add(oFWParamGenPC_Src)
                    If ((oFWParamGenPC_Tgt IsNot Nothing) AndAlso (Not lstFWParamGenPC_Tgt.Contains(oFWParamGenPC_Tgt))) Then lstFWParamGenPC_Tgt.Add(oFWParamGenPC_Tgt)
                End If
            Next
            ' After an exchange, Added and Removed are mirrored so the verdict still reads from
            ' the caller's source toward its target; Equal and Changed read the same in both
            ' directions and stay.
            If (bSourceIsFirmware) Then
                Select Case (oCompareResult)
                    Case enComparerResult.Removed
                        oCompareResult = enComparerResult.Added
                    Case enComparerResult.Added
                        oCompareResult = enComparerResult.Removed
                    Case enComparerResult.Equal
                    Case enComparerResult.Changed
                End Select
            End If
            Return bCompareResult
        End Function

        'C O M P A R E   G R O U P   P C
        Protected Function createPCParameterGroupComparer(oComparerCollection As clsComparerCollection, Optional oPCGroupBase As ObjectData.clsPCParameterGroup = Nothing) As List(Of clsComparerGroup)
            ' Builds one clsComparerGroup per shared (non-local) PC parameter group that has child
            ' objects in any firmware, depth first: a qualifying group is added before its
            ' subgroups, and subgroups of a group that doesn't qualify are never visited. Without
            ' oPCGroupBase the walk starts at Controlbox's top-level group list.
            Dim lstPCParameterGroups As List(Of ObjectData.clsPCParameterGroup)

            If (oPCGroupBase Is Nothing) Then
                lstPCParameterGroups = Controlbox.PCParameterGroupList
            Else
                lstPCParameterGroups = oPCGroupBase.PCParametergroupList
            End If

            For Each oPCParamGroup As ObjectData.clsPCParameterGroup In lstPCParameterGroups
                ' hasChildObjectsAnyFW is called with Nothing; a group qualifies only if it isn't
                ' local and that check returns True.
                If ((oPCParamGroup.IsLocalGroup = False) AndAlso (oPCParamGroup.hasChildObjectsAnyFW(Nothing) = True)) Then
                    Dim oComparerGroup As New clsComparerGroup(oComparerCollection, oPCParamGroup, oPCParamGroup.Groupname)
                    lstComparerPCGroups.Add(oComparerGroup)

                    If (oPCParamGroup.hasSubGroups = True) Then
                        ' The recursive call appends to the same field list it would return, so
                        ' its return value can be ignored here.
                        createPCParameterGroupComparer(oComparerCollection, oPCParamGroup)
                    End If
                End If
            Next

            ' Returns the shared field, so callers also get every group added by earlier calls.
            Return lstComparerPCGroups
        End Function
#Region "Collections and containers"

        ''' <summary>
        ''' Holds the parameter-set elements of one source and several target firmwares and turns
        ''' compare results into grid columns, rows and XML. It is an IEnumerable whose enumerator
        ''' yields the distinct PC parameter definitions from the first init, and its own
        ''' IEnumerator whose MoveNext and Current walk the groups in ComparerPCGroupsList and yield
        ''' grid rows. Because the cursor lives in the instance, only one row walk can run at a
        ''' time; Reset starts it over.
        ''' </summary>
        Public Class clsComparerCollection
            Implements IEnumerable
            Implements IEnumerator
            Implements SQLDBXMLStore.ISerializationInterface
            ''' <summary>
            ''' SingleTarget flag; createNewEDGV turns combined chain columns on for rows whenever
            ''' this is False.
            ''' </summary>
            Private bUseSingleTarget As Boolean = True
            Private oFirmware_Src As ObjectData.clsFirmware
            ''' <summary>
            ''' Target firmwares; each gets its own element list in lstCCE_Tgt, in this order.
            ''' </summary>
            Private oFirmware_Tgt As List(Of ObjectData.clsFirmware)
            ''' <summary>
            ''' Every element in creation order: source elements first, then each target's. Header
            ''' and row data columns are built from this list in this order.
            ''' </summary>
            Private lstCCE As List(Of clsComparerCollectionElement) = New List(Of clsComparerCollectionElement)
            ''' <summary>
            ''' Elements of the source firmware, or of every firmware in its chain.
            ''' </summary>
            Private lstCCE_Src As List(Of clsComparerCollectionElement) = New List(Of clsComparerCollectionElement)
            ''' <summary>
            ''' One element list per target firmware; its Count is the number of targets, not the
            ''' number of parameter sets.
            ''' </summary>
            Private lstCCE_Tgt As List(Of List(Of clsComparerCollectionElement)) = New List(Of List(Of clsComparerCollectionElement))

            Private _lstConversionFormula As List(Of Converter.clsConversionFormula) = New List(Of Converter.clsConversionFormula)

            ''' <summary>
            ''' Distinct non-local PC parameter definitions keyed by ID, filled only on first init;
            ''' GetEnumerator returns its values.
            ''' </summary>
            Private dicPCCommon As Dictionary(Of Integer, ObjectData.clsPCParamCommon) = New Dictionary(Of Integer, ObjectData.clsPCParamCommon)

            Private lstComparerPCGroups As List(Of clsComparerGroup)
            Private bHideInvisibleParameter As Boolean = True
            ''' <summary>
            ''' Set during row enumeration when a hidden parameter not flagged IgnoreHiddenCompare
            ''' was skipped; within this class only the constructor clears it, Reset doesn't.
            ''' </summary>
            Private bLastResultWithinHiddenParameters As Boolean = False


            ''' <summary>
            ''' Column layout: the key is the slot, the value the column kind. The DATASECTION slot
            ''' stands for all data columns, and later slots shift by their count minus one.
            ''' </summary>
            Private sdicHeader As SortedDictionary(Of Integer, clsHeader.enHeaderMode) = New SortedDictionary(Of Integer, clsHeader.enHeaderMode)
            Private dicHeaderTitles As Dictionary(Of clsHeader.enHeaderMode, String) = New Dictionary(Of clsHeader.enHeaderMode, String)
            ''' <summary>
            ''' Icon per compare result; the same Image instances are placed into every row.
            ''' </summary>
            Private dicComparerImages As Dictionary(Of enComparerResult, Image) = New Dictionary(Of enComparerResult, Image)
            Private imgUnknown As Image
            Private imgExpandIcon As Image = Nothing
            Private imgCollapseIcon As Image = Nothing
            Private oEnhDataGridView As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridView
            Private _SessionData As ObjectData.ISessionData

            ''' <summary>
            ''' Enumerator cursor: index of the current group in lstComparerPCGroups; -1 means
            ''' before the first row.
            ''' </summary>
            Private intGroupPosition As Integer = -1
            ''' <summary>
            ''' Index of the current entry within that group's diff dictionary; reset to -1 when
            ''' moving to a new group.
            ''' </summary>
            Private intPCCPosition As Integer = -1
            ''' <summary>
            ''' Number of data columns when they aren't combined: the element count after an init,
            ''' or the count given for a diff file.
            ''' </summary>
            Private intPSDataCount As Integer = 0

            Private arEDGVHeader As clsHeader()
            ''' <summary>
            ''' Whether rows combine a chain's elements into one column; set by createNewEDGV and
            ''' read when rows are built, so rows built before a grid exists use False.
            ''' </summary>
            Private bShowCombinedPSFWInterlock As Boolean = False
            ''' <summary>
            ''' True once a grid was created from a stored diff file; sizing then uses
            ''' intPSDataCount instead of the element lists.
            ''' </summary>
            Private bDiffFile As Boolean = False
            Protected Property SessionData As ObjectData.ISessionData
                Get
                    Return _SessionData
                End Get
                Set(value As ObjectData.ISessionData)
                    _SessionData = value
                End Set
            End Property
            ''' <summary>
            ''' Used when SingleTarget must differ from its default True; the public constructor
            ''' runs first.
            ''' </summary>
            Protected Sub New(ByVal oSessionData As ObjectData.ISessionData, ByVal bSingleTarget As Boolean)
                Me.New(oSessionData)
                bUseSingleTarget = bSingleTarget
            End Sub
            Protected Property SingleTarget As Boolean
                Get
                    Return bUseSingleTarget
                End Get
                Set(value As Boolean)
                    bUseSingleTarget = value
                End Set
            End Property

            ''' <summary>
            ''' Loads the icons, empties all lists, clears the hidden-parameter flag and sets
            ''' default header titles, the default layout with the diff column and the result icons.
            ''' </summary>
            Public Sub New(ByVal oSessionData As ObjectData.ISessionData)
                SessionData = oSessionData

                imgUnknown = My.Resources.Resources.unknown
                imgCollapseIcon = My.Resources.Resources.plain_green
                imgExpandIcon = My.Resources.Resources.plain_red

                '-- INITIALIZE --
                dicPCCommon = New Dictionary(Of Integer, ObjectData.clsPCParamCommon)
                lstCCE = New List(Of clsComparerCollectionElement)
                lstCCE_Src = New List(Of clsComparerCollectionElement)
                lstCCE_Tgt = New List(Of List(Of clsComparerCollectionElement))
                lstComparerPCGroups = New List(Of clsComparerGroup)
                LastCompareResultWithinHiddenParameter = False

                buildNewHeaderTitleDict()
                buildNewHeaderDict(False)
                buildComparerImages()
            End Sub

            Public Property HeaderTitles As Dictionary(Of clsHeader.enHeaderMode, String)
                Get
                    Return dicHeaderTitles
                End Get
                Set(value As Dictionary(Of clsHeader.enHeaderMode, String))
                    dicHeaderTitles = value
                End Set
            End Property

            Public Property HeaderDictionary As SortedDictionary(Of Integer, clsHeader.enHeaderMode)
                Get
                    Return sdicHeader
                End Get
                Set(value As SortedDictionary(Of Integer, clsHeader.enHeaderMode))
                    sdicHeader = value
                End Set
            End Property

            Public Property ComparerImageDictionary As Dictionary(Of enComparerResult, Image)
                Get
                    Return dicComparerImages
                End Get
                Set(value As Dictionary(Of enComparerResult, Image))
                    dicComparerImages = value
                End Set
            End Property

            Public Property Firmware_Src As ObjectData.clsFirmware
                Get
                    Return oFirmware_Src
                End Get
                Set(value As ObjectData.clsFirmware)
                    oFirmware_Src = value
                End Set
            End Property

            ''' <summary>
            ''' In case of a one-to-one-comparison this property defines the target firmware. In case of a comparison for
            '''   Class 30 firmwares the property contains the most recent common bootloader combined with the selected 
            '''   target firmware.
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks>
            ''' The bootloader part of the Class 30 firmware is defined by the FW-revision and the minor diag revision.
            ''' </remarks>
            Public Property Firmware_Tgt As List(Of ObjectData.clsFirmware)
                Get
                    Return oFirmware_Tgt
                End Get
                Set(value As List(Of ObjectData.clsFirmware))
                    oFirmware_Tgt = value
                End Set
            End Property

            Public Property ConversionFormula As List(Of Converter.clsConversionFormula)
                Get
                    Return _lstConversionFormula
                End Get
                Set(value As List(Of Converter.clsConversionFormula))
                    ' Stores a new list sorted by Order, so toXML writes formulas in that order
                    ' and later changes to the caller's list don't show here; the value must not
                    ' be Nothing.
                    _lstConversionFormula = value.OrderBy(Function(ByVal x) x.Order).ToList
                End Set
            End Property

            Public Property ShowInvisibleParameter As Boolean
                Get
                    Return bHideInvisibleParameter
                End Get
                Set(value As Boolean)
                    bHideInvisibleParameter = value
                End Set
            End Property

            Public Property LastCompareResultWithinHiddenParameter As Boolean
                Get
                    Return bLastResultWithinHiddenParameters
                End Get
                Set(value As Boolean)
                    bLastResultWithinHiddenParameters = value
                End Set
            End Property

            Public Property ComparerPCGroupsList() As List(Of clsComparerGroup)
                Get
                    Return lstComparerPCGroups
                End Get
                Set(value As List(Of clsComparerGroup))
                    lstComparerPCGroups = value
                End Set
            End Property

            Public ReadOnly Property EnhancedDataGridView As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridView
                Get
                    Return oEnhDataGridView
                End Get
            End Property

            ''' <summary>
            ''' Default title per column kind; createNewEDGV falls back to Export for a missing
            ''' ROWSELECTION title and getEDGVHeaderExtended to an empty text.
            ''' </summary>
            Private Sub buildNewHeaderTitleDict()
                dicHeaderTitles = New Dictionary(Of clsHeader.enHeaderMode, String)
                dicHeaderTitles.Add(clsHeader.enHeaderMode.GROUP, "Group")
                dicHeaderTitles.Add(clsHeader.enHeaderMode.PARAMETER, "Parameter")
                dicHeaderTitles.Add(clsHeader.enHeaderMode.DATASECTION, "Data")
                dicHeaderTitles.Add(clsHeader.enHeaderMode.ICON, "Diff.")
                dicHeaderTitles.Add(clsHeader.enHeaderMode.ROWSELECTION, "Export")
                dicHeaderTitles.Add(clsHeader.enHeaderMode.SELECTION, "Use")
                dicHeaderTitles.Add(clsHeader.enHeaderMode.NOT_SPECIFIED, "")
            End Sub

            ''' <summary>
            ''' Default layout: Group at slot 0, Parameter at 1, data columns at 2 and, unless
            ''' hidden, the diff icon at 3.
            ''' </summary>
            Private Sub buildNewHeaderDict(bHideDiffColumn As Boolean)
                sdicHeader = New SortedDictionary(Of Integer, clsHeader.enHeaderMode)
                sdicHeader.Add(0, clsHeader.enHeaderMode.GROUP)
                sdicHeader.Add(1, clsHeader.enHeaderMode.PARAMETER)
                sdicHeader.Add(2, clsHeader.enHeaderMode.DATASECTION)
                If (Not bHideDiffColumn) Then
                    sdicHeader.Add(3, clsHeader.enHeaderMode.ICON)
                End If
            End Sub
            ''' <summary>
            ''' Layout for selection grids; it sets the same slots as buildNewHeaderDict.
            ''' </summary>
            Private Sub buildNewSelectionHeaderDict(bHideDiffColumn As Boolean)
                sdicHeader = New SortedDictionary(Of Integer, clsHeader.enHeaderMode)
                sdicHeader.Add(0, clsHeader.enHeaderMode.GROUP)
                sdicHeader.Add(1, clsHeader.enHeaderMode.PARAMETER)
                sdicHeader.Add(2, clsHeader.enHeaderMode.DATASECTION)
                If (Not bHideDiffColumn) Then
                    sdicHeader.Add(3, clsHeader.enHeaderMode.ICON)
                End If
            End Sub
            ''' <summary>
            ''' One icon for each of the four results, looked up in getEDGVRowExtended.
            ''' </summary>
            Private Sub buildComparerImages()
                dicComparerImages = New Dictionary(Of enComparerResult, Image)
                dicComparerImages.Add(enComparerResult.Equal, My.Resources.check)
                dicComparerImages.Add(enComparerResult.Added, My.Resources.add)
                dicComparerImages.Add(enComparerResult.Changed, My.Resources.warning)
                dicComparerImages.Add(enComparerResult.Removed, My.Resources._error)

            End Sub

            ''' <summary>
            ''' Rebuilds every element list from Firmware_Src and Firmware_Tgt and refills
            ''' dicPCCommon; the source is processed first so its elements lead lstCCE and the first
            ''' data columns.
            ''' </summary>
            Public Sub initComparerCollectionForCompare()
                '-- INITIALIZE --
                dicPCCommon = New Dictionary(Of Integer, ObjectData.clsPCParamCommon)
                lstCCE = New List(Of clsComparerCollectionElement)
                lstCCE_Src = New List(Of clsComparerCollectionElement)
                lstCCE_Tgt = New List(Of List(Of clsComparerCollectionElement))

                If (Firmware_Src IsNot Nothing) Then
                    doPSListChanges(Firmware_Src, True, True)
                End If

                ' -- FIRMWARE TARGET --
                If (Firmware_Tgt IsNot Nothing) Then
                    For Each oFW As ObjectData.clsFirmware In Firmware_Tgt
                        doPSListChanges(oFW, False, True)
                    Next
                End If
            End Sub

            ''' <summary>
            ''' Needs at least one source element and at least as many target firmwares as source
            ''' elements. Example: a source with 2 parameter sets and 1 target gives 1 &gt;= 2, so
            ''' False.
            ''' </summary>
            Public ReadOnly Property IsComparePossible As Boolean
                Get
                    Return (lstCCE_Src.Count >= 1) And (lstCCE_Tgt.Count >= lstCCE_Src.Count)
                End Get
            End Property


            ''' <summary>
            ''' Like initComparerCollectionForCompare, but from the given firmwares and without
            ''' touching dicPCCommon, which keeps the definitions of the first init; Firmware_Src
            ''' and Firmware_Tgt aren't changed, so visibility checks still use them.
            ''' </summary>
            Public Sub reinitComparerCollectionList(ByVal oSourceFW As ObjectData.clsFirmware, ByVal lstTargetFW As List(Of ObjectData.clsFirmware))
                '-- INITIALIZE --
                lstCCE = New List(Of clsComparerCollectionElement)
                lstCCE_Src = New List(Of clsComparerCollectionElement)
                lstCCE_Tgt = New List(Of List(Of clsComparerCollectionElement))

                If (oSourceFW IsNot Nothing) Then
                    doPSListChanges(oSourceFW, True, False)
                End If

                ' -- FIRMWARE TARGET --
                If (lstTargetFW IsNot Nothing) Then
                    For Each oFW As ObjectData.clsFirmware In lstTargetFW
                        doPSListChanges(oFW, False, False)
                    Next
                End If
            End Sub

            ''' <summary>
            ''' Adds the elements of one firmware. All elements created in one call share one new
            ''' GUID, which later lets header and row building merge a chain into one column.
            ''' </summary>
            Private Sub doPSListChanges(ByVal oFW As ObjectData.clsFirmware, ByVal bSource As Boolean, ByVal bFirstInit As Boolean)
                Dim lstCCE2Add As New List(Of clsComparerCollectionElement)
                Dim oGUID As Guid = Guid.NewGuid

                ' ParameterStructure 2 selects the chain walk: the firmware and each
                ' FWInterlockPrecursor down to the one flagged IsFWInterlockBase all add elements,
                ' starting with the given firmware.
                If (oFW.ParameterStructure = 2) Then
                    Dim bInterlockExit As Boolean = False
                    Dim oFWTemp As ObjectData.clsFirmware = oFW

                    If (bSource) Then
                        ' A chained source appends to the existing source list in place; a chained
                        ' target gets a fresh list.
                        lstCCE2Add = lstCCE_Src
                    Else
                        lstCCE2Add = New List(Of clsComparerCollectionElement)
                    End If

                    Do
                        doPSListChangesInternal(oFWTemp, IIf((bSource), clsComparerCollectionElement.enAssignment.Source, clsComparerCollectionElement.enAssignment.Target), oGUID, bFirstInit, lstCCE2Add)

                        If (Not oFWTemp.IsFWInterlockBase) Then
                            oFWTemp = oFWTemp.FWInterlockPrecursor
                        Else
                            bInterlockExit = True
                        End If
                    Loop Until (bInterlockExit)

                    ' A chained target's list is added once, after the whole chain, so the chain
                    ' counts as one target in lstCCE_Tgt.
                    If (bSource = False) Then
                        lstCCE_Tgt.Add(lstCCE2Add)
                    End If
                Else
                    ' Unchained: a source replaces the source list, a target adds one list.
                    doPSListChangesInternal(oFW, IIf((bSource), clsComparerCollectionElement.enAssignment.Source, clsComparerCollectionElement.enAssignment.Target), oGUID, bFirstInit, lstCCE2Add)
                    If (bSource) Then
                        lstCCE_Src = lstCCE2Add
                    Else
                        lstCCE_Tgt.Add(lstCCE2Add)
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Creates one element per parameter set in each of the firmware's parameter set
            ''' collections and appends it to both the given list and lstCCE.
            ''' </summary>
            Private Sub doPSListChangesInternal(ByVal oFW As ObjectData.clsFirmware, ByVal oAssignment As clsComparerCollectionElement.enAssignment, ByVal oGUID As Guid, ByVal bFirstInit As Boolean, ByVal lstCCE2Add As List(Of clsComparerCollectionElement))
                Dim oComparerCollectionElement As clsComparerCollectionElement
                Dim oPCC As ObjectData.clsPCParamCommon

                For Each oPSC As ObjectData.clsParameterSetCollection In oFW.ParameterSetCollectionList
                    For Each oPS As ObjectData.clsParameterSet In oPSC.ParameterSetList

                        oComparerCollectionElement = New clsComparerCollectionElement(oGUID, oAssignment, oFW, oPSC, oPS)
                        lstCCE2Add.Add(oComparerCollectionElement)
                        lstCCE.Add(oComparerCollectionElement)

                        ' On first init, registers every non-local PC parameter of the firmware;
                        ' this repeats for each parameter set, but addPCCommonHT ignores IDs
                        ' already present.
                        If (bFirstInit) Then
                            For Each oPCGeneric As ObjectData.clsPCParameterGeneric In oFW.PCParameterGenericList
                                oPCC = oPCGeneric.PCParamCommon
                                If (oPCC.IsLocalParameter = False) Then
                                    addPCCommonHT(oPCC)
                                End If
                            Next
                        End If
                    Next
                Next

                ' The non-combined data column count equals all elements created so far, source
                ' and targets together.
                intPSDataCount = lstCCE.Count
            End Sub
            Private Sub addPCCommonHT(ByVal oPCCommon As ObjectData.clsPCParamCommon)
                ' Keyed by ID, so the first definition seen for an ID is kept and later ones are
                ' ignored.
                If (Not dicPCCommon.ContainsKey(oPCCommon.ID)) Then
                    dicPCCommon.Add(oPCCommon.ID, oPCCommon)
                End If
            End Sub

            Public Function isPCCommonInPCCommonHT(ByVal oPCCommon As ObjectData.clsPCParamCommon) As Boolean
                Return dicPCCommon.ContainsKey(oPCCommon.ID)
            End Function

            ''' <summary>
            ''' Returns the source collection of all parameter sets. If the property is empty a new List(Of clsComparerCollectionElement)
            ''' will be created and returned.
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property ComparerCollectionElementList_Src As List(Of clsComparerCollectionElement)
                Get
                    ' The fallback list isn't stored, so adding to it changes nothing here.
                    If (lstCCE_Src IsNot Nothing) Then
                        Return lstCCE_Src
                    Else
                        Return New List(Of clsComparerCollectionElement)
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Returns the main target collection of all parameter sets if the compare ist not restricted with a "single target".
            ''' A restriction (SingleTarget) is given if the source and the target are not the same and one of them is a Class 30.
            ''' In this case the most recent boot loader will be combined with the selected Class 30 firmware. All firmwares of the
            ''' same revision are stored as a collection of firmware objects in the property "Firmware_Tgt". If the property is empty 
            ''' a new List(Of List(Of clsComparerCollectionElement)) will be created and returned.
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property ComparerCollectionElementList_Tgt As List(Of List(Of clsComparerCollectionElement))
                Get
                    If (lstCCE_Tgt IsNot Nothing) Then
                        Return lstCCE_Tgt
                    Else
                        ' The fallback holds one empty target list, so its Count is 1.
                        Return New List(Of List(Of clsComparerCollectionElement))({New List(Of clsComparerCollectionElement)})
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Returns the complete collection of all available parameter sets. If the property is empty a new 
            ''' List(Of clsComparerCollectionElement) will be created and returned.
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property ComparerCollectionElementList As List(Of clsComparerCollectionElement)
                Get
                    If (lstCCE IsNot Nothing) Then
                        Return lstCCE
                    Else
                        Return New List(Of clsComparerCollectionElement)
                    End If
                End Get
            End Property

            Private ReadOnly Property ParameterSetCount As Integer
                Get
                    Return intPSDataCount
                End Get
            End Property

            ''' <summary>
            ''' Number of combined data columns of the source: one for a chain, otherwise one per
            ''' parameter set.
            ''' </summary>
            Private Function getSourceDataColumnCount() As Integer
                Dim lstSrc As List(Of clsComparerCollectionElement) = ComparerCollectionElementList_Src
                ' Example: a chained source of three firmwares with two parameter sets each has 6
                ' elements but gives one column.
                If (lstSrc.Count > 0) AndAlso (lstSrc(0).Firmware.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock) Then
                    Return 1
                End If
                Return lstSrc.Count
            End Function
            Public Function isCCLTCustomer() As Boolean
                Return isCCLTCustomer(SessionData.Customer)
            End Function

            Public Function isCCLTCustomer(ByVal oCustomer As ObjectData.clsCustomer) As Boolean
                Return oCustomer.CCLT
            End Function

            ''' <summary>
            ''' Checks the session's current security role with the rules of
            ''' isParameterVisible4SecurityRole.
            ''' </summary>
            Public Function isParameterVisible4CurrentSecurityRole(ByVal oPCCommon As ObjectData.clsPCParamCommon) As Boolean
                Return isParameterVisible4SecurityRole(oPCCommon, SessionData.SecurityRole)
            End Function

            ''' <summary>
            ''' Starts from the firmware-independent visibility. With a role given,
            ''' firmware-specific definitions decide: if source and target both map the parameter,
            ''' it is visible when either definition allows it; if only one side maps it, that side
            ''' decides; if neither does, the independent result stays. Any exception falls back to
            ''' the independent result.
            ''' </summary>
            Public Function isParameterVisible4SecurityRole(ByVal oPCCommon As ObjectData.clsPCParamCommon, ByVal oSecurityRole As ObjectData.clsSecurityrole) As Boolean
                Dim bVisible4SecurityRole As Boolean = oPCCommon.isParameterFWIndependentVisible4SecurityRole(oSecurityRole)

                If (oSecurityRole IsNot Nothing) Then
                    Try
                        ' And rather than AndAlso evaluates both side checks; each is itself
                        ' guarded against a missing firmware.
                        If (((Firmware_Src IsNot Nothing) AndAlso (isPCParamCommInParameterFirmwareMappingHTOfPCCommID(Firmware_Src, oPCCommon.ID))) _
                            And ((Firmware_Tgt IsNot Nothing) AndAlso (isPCParamCommInParameterFirmwareMappingHTOfPCCommID(Firmware_Tgt, oPCCommon.ID)))) Then
                            Dim oPCGeneric_Src As ObjectData.clsPCParameterGeneric = getPCParameterGenericFromPCCommonHT(Firmware_Src, oPCCommon)
                            Dim oPCGeneric_Tgt As ObjectData.clsPCParameterGeneric = getPCParameterGenericFromPCCommonHT(Firmware_Tgt, oPCCommon)
                            bVisible4SecurityRole = (oPCGeneric_Src.isParameterVisible4SecurityRole(oSecurityRole) Or oPCGeneric_Tgt.isParameterVisible4SecurityRole(oSecurityRole))
                        ElseIf ((Firmware_Src IsNot Nothing) AndAlso (isPCParamCommInParameterFirmwareMappingHTOfPCCommID(Firmware_Src, oPCCommon.ID))) Then
                            bVisible4SecurityRole = getPCParameterGenericFromPCCommonHT(Firmware_Src, oPCCommon).isParameterVisible4SecurityRole(oSecurityRole)
                        ElseIf ((Firmware_Tgt IsNot Nothing) AndAlso (isPCParamCommInParameterFirmwareMappingHTOfPCCommID(Firmware_Tgt, oPCCommon.ID))) Then
                            bVisible4SecurityRole = getPCParameterGenericFromPCCommonHT(Firmware_Tgt, oPCCommon).isParameterVisible4SecurityRole(oSecurityRole)
                        End If
                    Catch ex As Exception
                        bVisible4SecurityRole = oPCCommon.isParameterFWIndependentVisible4SecurityRole(oSecurityRole)
                    End Try
                End If

                Return bVisible4SecurityRole
            End Function

            ''' <summary>
            ''' True as soon as any firmware in the list maps the ID; False for an empty list.
            ''' </summary>
            Private Function isPCParamCommInParameterFirmwareMappingHTOfPCCommID(ByVal lstFirmware As List(Of ObjectData.clsFirmware), ByVal iPCCID As Integer) As Boolean
                Dim bExist As Boolean = False

                For Each oFirmware As ObjectData.clsFirmware In lstFirmware
                    bExist = isPCParamCommInParameterFirmwareMappingHTOfPCCommID(oFirmware, iPCCID)
                    If (bExist) Then Exit For
                Next

                Return bExist
            End Function

            ''' <summary>
            ''' A chained firmware is searched from itself down to its chain base; the first
            ''' firmware that maps the ID ends the search with True.
            ''' </summary>
            Private Function isPCParamCommInParameterFirmwareMappingHTOfPCCommID(ByVal oFirmware As ObjectData.clsFirmware, ByVal iPCCID As Integer) As Boolean
                If (oFirmware.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock) Then
                    Dim oFWInterlock As ObjectData.clsFirmware = oFirmware
                    Dim bReadFlag As Boolean = False
                    Do
                        If (oFWInterlock.IsPCParamCommInParameterFirmwareMappingHTOfPCCommID(iPCCID, True, False)) Then
                            Return True
                        Else
                            If (Not oFWInterlock.IsFWInterlockBase) Then
                                oFWInterlock = oFWInterlock.FWInterlockPrecursor
                            Else
                                bReadFlag = True
                            End If
                        End If
                    Loop Until (bReadFlag)

                    Return False
                Else
                    Return oFirmware.IsPCParamCommInParameterFirmwareMappingHTOfPCCommID(iPCCID, True, False)
                End If
            End Function

            ''' <summary>
            ''' Returns the first definition found in list order, or Nothing if no firmware has one.
            ''' </summary>
            Private Function getPCParameterGenericFromPCCommonHT(ByVal lstFirmware As List(Of ObjectData.clsFirmware), ByVal oPCCommon As ObjectData.clsPCParamCommon) As ObjectData.clsPCParameterGeneric
                Dim oPCParameterGeneric As ObjectData.clsPCParameterGeneric = Nothing

                For Each oFirmware As ObjectData.clsFirmware In lstFirmware
                    oPCParameterGeneric = getPCParameterGenericFromPCCommonHT(oFirmware, oPCCommon)
                    If (oPCParameterGeneric IsNot Nothing) Then Exit For
                Next

                Return oPCParameterGeneric
            End Function
            ''' <summary>
            ''' Walks a chain like the mapping check and returns the nearest definition, so a newer
            ''' firmware's definition shadows an older one.
            ''' </summary>
            Private Function getPCParameterGenericFromPCCommonHT(ByVal oFirmware As ObjectData.clsFirmware, ByVal oPCCommon As ObjectData.clsPCParamCommon) As ObjectData.clsPCParameterGeneric
                If (oFirmware.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock) Then
                    Dim oPCParameterGeneric As ObjectData.clsPCParameterGeneric = Nothing
                    Dim oFWInterlock As ObjectData.clsFirmware = oFirmware
                    Dim bReadFlag As Boolean = False
                    Do
                        oPCParameterGeneric = oFWInterlock.getPCParameterGenericFromPCCommonHT(oPCCommon, True, False)
                        If (oPCParameterGeneric IsNot Nothing) Then Exit Do
                        If (Not oFWInterlock.IsFWInterlockBase) Then
                            oFWInterlock = oFWInterlock.FWInterlockPrecursor
                        Else
                            bReadFlag = True
                        End If
                    Loop Until (bReadFlag)

                    Return oPCParameterGeneric
                Else
                    Return oFirmware.getPCParameterGenericFromPCCommonHT(oPCCommon, True, False)
                End If
            End Function

            ''' <summary>
            ''' Builds a new read-only grid row for the entry at the cursor; valid only after
            ''' MoveNext returned True. The row's Tag is the compare element, which
            ''' fillEDGVWithData, doHighlightRowsOfEDGV and toXML read back.
            ''' </summary>
            Public ReadOnly Property Current As Object Implements System.Collections.IEnumerator.Current
                Get
                    Dim oComparerGroup As clsComparerGroup = lstComparerPCGroups(intGroupPosition)
                    Dim oComparerElement As clsComparerElement = oComparerGroup.PCParameterCommonDiffsList.Values(intPCCPosition)
                    Dim oRowArray As Object() = getEDGVRowExtended(oComparerGroup, oComparerElement)

                    Dim tmpRow As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewRow = New Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewRow()
                    tmpRow.ReadOnly = True
                    tmpRow.Tag = oComparerElement

                    ' Removed parameters can't be deselected: their selection box is disabled and
                    ' checked.
                    If (oComparerElement.CompareResult = enComparerResult.Removed) Then
                        tmpRow.IsSelectionRowDisabled = True
                        tmpRow.SetRowSelectionState = True
                    End If

                    ' CreateCells uses the current grid's columns, so createNewEDGV must have run
                    ' and the value array must match its column count.
                    tmpRow.CreateCells(EnhancedDataGridView, oRowArray)

                    Return tmpRow
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                ' Advances the cursor fields in place through getNextElement.
                Return getNextElement(intGroupPosition, intPCCPosition)
            End Function

            ''' <summary>
            ''' Moves to the next parameter the current security role may see, crossing group
            ''' boundaries. Example: from (-1,-1) it tries group 0 entry 0; if group 0 is empty it
            ''' moves on to group 1 entry 0. Each skipped parameter or finished group adds one
            ''' recursion level. Returns False once the group index passes the last group.
            ''' </summary>
            Private Function getNextElement(ByRef intGroupPos As Integer, ByRef intPCCPos As Integer) As Boolean
                Dim bReadSuccess As Boolean = False

                ' First call after Reset: enter group 0; the entry index becomes 0 just below.
                If (intGroupPos = -1) Then
                    intGroupPos += 1
                    intPCCPos = -1
                End If

                intPCCPos += 1

                ' A group index past the last group ends the walk with False.
                If (lstComparerPCGroups.Count >= (intGroupPos + 1)) Then
                    Dim oGroup As clsComparerGroup = lstComparerPCGroups(intGroupPos)
                    If (oGroup.PCParameterCommonDiffsList.Count >= (intPCCPos + 1)) Then
                        Dim oPCC As ObjectData.clsPCParamCommon = oGroup.PCParameterCommonDiffsList.Values(intPCCPos).PCParamCommon
                        If (isParameterVisible4CurrentSecurityRole(oPCC)) Then
                            bReadSuccess = True
                        Else
                            ' Skipped hidden parameters set the flag unless marked to be ignored,
                            ' so callers can tell the shown rows leave something out.
                            If (Not oPCC.IgnoreHiddenCompare) Then
                                LastCompareResultWithinHiddenParameter = True
                            End If
                            bReadSuccess = getNextElement(intGroupPos, intPCCPos)
                        End If
                    Else
                        ' Entry index past the end of this group: move to the next group and try
                        ' again.
                        intGroupPos += 1
                        intPCCPos = -1
                        bReadSuccess = getNextElement(intGroupPos, intPCCPos)
                    End If
                End If

                Return bReadSuccess
            End Function

            ''' <summary>
            ''' Puts the cursor before the first row; fillEDGVWithData calls it before each fill.
            ''' </summary>
            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                intGroupPosition = -1
                intPCCPosition = -1
            End Sub

            Private Function GetEnumerator_PCGroupsWithPCCommons() As System.Collections.IEnumerator
                Return lstComparerPCGroups.GetEnumerator()
            End Function

            Private Function GetEnumerator_CCElement_Src() As System.Collections.IEnumerator
                Return lstCCE_Src.GetEnumerator()
            End Function

            ''' <summary>
            ''' Flattens the per-target lists into one sequence in target order.
            ''' </summary>
            Private Function GetEnumerator_CCElement_Tgt() As System.Collections.IEnumerator
                Dim lstCCE_Univ As List(Of clsComparerCollectionElement) = New List(Of clsComparerCollectionElement)
                For Each lstCCE As List(Of clsComparerCollectionElement) In lstCCE_Tgt
                    lstCCE_Univ.AddRange(lstCCE)
                Next
                Return lstCCE_Univ.GetEnumerator()
            End Function

            Private Function GetEnumerator_CCElement() As System.Collections.IEnumerator
                Return lstCCE.GetEnumerator()
            End Function

            ''' <summary>
            ''' For Each over the collection yields the PC parameter definitions from dicPCCommon,
            ''' not grid rows; rows come only from MoveNext and Current.
            ''' </summary>
            Private Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
                Return dicPCCommon.Values.GetEnumerator
            End Function

            ''' <summary>
            ''' Header array of the last grid created; toXML writes it.
            ''' </summary>
            Public ReadOnly Property EDGVHeader As clsHeader()
                Get
                    Return arEDGVHeader
                End Get
            End Property
            ''' <summary>
            ''' Builds a grid for stored diff data from a given header array. The data column count
            ''' is intPSCount when it is 0 or more, otherwise the number of DATASECTION headers.
            ''' Example: headers Group, Parameter, Data, Data, Diff give 2.
            ''' </summary>
            Public Function createNewEDGV_FromLPDDiffFile(ByVal bUserSelectionEDGV As Boolean, ByVal bShowCombinedPSForSingleTargetFWInterlock As Boolean, ByVal bHideDiffColumn As Boolean, ByVal bHideGroupColoumn As Boolean, ByVal arHeader As clsHeader(), Optional ByVal intPSCount As Integer = -1, Optional ByVal intGroupColumnIndex As Integer = 0) As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridView
                Dim intDataOccurrences As Integer = 0
                If intPSCount >= 0 Then
                    intDataOccurrences = intPSCount
                Else
                    Dim intCount As Integer = 0
                    For Each oHeaderItem In arHeader
                        If (oHeaderItem.HeaderModeEnum = clsHeader.enHeaderMode.DATASECTION) Then
                            intCount += 1
                        End If
                    Next

                    intDataOccurrences = intCount
                End If

                Me.intPSDataCount = intDataOccurrences
                ' bDiffFile makes row sizing use intPSDataCount and lets fillEDGVWithData select
                ' rows by highlight.
                Me.bDiffFile = True

                ' The CB-count flag is passed as False; it only affects generated headers, and
                ' here the headers are given.
                Return createNewEDGV(bUserSelectionEDGV, bShowCombinedPSForSingleTargetFWInterlock, False, bHideDiffColumn, bHideGroupColoumn, intGroupColumnIndex, arHeader)
            End Function
            ''' <summary>
            ''' Generates the headers from the element lists, so an init must have run for the data
            ''' columns to match the elements.
            ''' </summary>
            Public Function createNewEDGV_FromCompareResult(ByVal bUserSelectionEDGV As Boolean, ByVal bShowCombinedPSForSingleTargetFWInterlock As Boolean, bShowCBCount As Boolean, ByVal bHideDiffColumn As Boolean, ByVal bHideGroupColoumn As Boolean, Optional ByVal intGroupColumnIndex As Integer = 0) As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridView
                Return createNewEDGV(bUserSelectionEDGV, bShowCombinedPSForSingleTargetFWInterlock, bShowCBCount, bHideDiffColumn, bHideGroupColoumn, intGroupColumnIndex, Nothing)
            End Function
            ''' <summary>
            ''' Creates a fresh grid, stores it as EnhancedDataGridView and adds one column per
            ''' header. The header array is generated unless given, and is kept as EDGVHeader for
            ''' toXML.
            ''' </summary>
            Private Function createNewEDGV(ByVal bUserSelectionEDGV As Boolean, ByVal bShowCombinedPSForSingleTargetFWInterlock As Boolean, bShowCBCount As Boolean, ByVal bHideDiffColumn As Boolean, ByVal bHideGroupColoumn As Boolean, ByVal intGroupColumnIndex As Integer, Optional ByVal arHeader As clsHeader() = Nothing) As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridView
                ' Rows combine chain columns when requested or whenever SingleTarget is False;
                ' getEDGVRowExtended reads this field.
                Me.bShowCombinedPSFWInterlock = bShowCombinedPSForSingleTargetFWInterlock Or Not SingleTarget
                oEnhDataGridView = New Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridView
                oEnhDataGridView.ComparerMethod = Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridView.enComparerMethod.LowerCaseComparer
                oEnhDataGridView.bindData(Nothing, Nothing)

                ' The layout is rebuilt on every call, so an earlier HeaderDictionary assignment
                ' is replaced.
                If (bUserSelectionEDGV) Then
                    buildNewSelectionHeaderDict(bHideDiffColumn)
                Else
                    buildNewHeaderDict(bHideDiffColumn)
                End If

                setGUISettingsForEnhancedDataGridView(oEnhDataGridView, bUserSelectionEDGV)

                Dim intHeaderColumnCounter As Integer = 0
                Dim intDataSectionPosition As Integer = 0
                Dim intIconColumnPosition As Integer = 0
                Dim intICounterDataSectionCorrection As Integer = 0

                If (arHeader Is Nothing) Then
                    arHeader = getEDGVHeaderExtended(bShowCombinedPSForSingleTargetFWInterlock, bShowCBCount, intICounterDataSectionCorrection, intDataSectionPosition)
                End If

                arEDGVHeader = arHeader

                For Each oHeaderItem As clsHeader In arEDGVHeader
                    Dim oColumn As System.Windows.Forms.DataGridViewColumn
                    Select Case (oHeaderItem.HeaderMode)
                        Case clsHeader.enHeaderMode.GROUP
                            oColumn = New Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewColumn()
                        Case clsHeader.enHeaderMode.PARAMETER
                            ' Selection grids put the export check boxes into the parameter
                            ' column; its header text comes from the ROWSELECTION title and
                            ' defaults to Export.
                            If (bUserSelectionEDGV) Then
                                Dim oParameterColumn As New Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewColumn() With {
                                    .ShowRowSelectionCheckboxCells = True,
                                    .ShowCheckboxCells = False
                                }
                                Dim strCheckboxCellsHeader As String = "Export"
                                If (HeaderTitles.ContainsKey(clsHeader.enHeaderMode.ROWSELECTION)) Then
                                    strCheckboxCellsHeader = HeaderTitles(clsHeader.enHeaderMode.ROWSELECTION)
                                End If
                                oParameterColumn.CheckboxCellsHeader = strCheckboxCellsHeader
                                oColumn = oParameterColumn
                            Else
                                oColumn = New Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewColumn()
                            End If

                        Case clsHeader.enHeaderMode.DATASECTION
                            oColumn = New Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewColumn()
                        Case clsHeader.enHeaderMode.ICON
                            ' The icon column is flagged as the diff column for the grid.
                            oColumn = New Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewImageColumn()
                            CType(oColumn, Garrovik.UserControls.EnhancedDataGridView.IEnhancedDataGridViewColumn).IsDiffRow = True
                        Case clsHeader.enHeaderMode.ROWSELECTION
                            oColumn = New Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewDisableCheckBoxColumn()
                        Case clsHeader.enHeaderMode.SELECTION
                            oColumn = New Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewDisableCheckBoxColumn()
                        Case clsHeader.enHeaderMode.NOT_SPECIFIED
                            oColumn = New Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewColumn()
                        Case Else
                            oColumn = New Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewColumn()
                    End Select

                    ' The name offset grows by one after each data column, so names skip numbers
                    ' but stay unique. Example: Group, Parameter, two data columns and Icon are
                    ' named column0, column1, column2, column4, column6.
                    oColumn.Name = "column" + (intHeaderColumnCounter + intIconColumnPosition).ToString
                    oColumn.HeaderText = oHeaderItem.HeaderText
                    ' The header object travels with the column in its Tag.
                    oColumn.Tag = oHeaderItem

                    If (oHeaderItem.HeaderMode = clsHeader.enHeaderMode.DATASECTION) Then intIconColumnPosition += 1
                    oEnhDataGridView.Columns.Add(oColumn)
                    intHeaderColumnCounter += 1
                Next

                ' intGroupColumnIndex must be a valid column index; the same index names the
                ' grouping column.
                If (bHideGroupColoumn) Then
                    oEnhDataGridView.Columns.Item(intGroupColumnIndex).Visible = False
                End If
                oEnhDataGridView.setGroupColumn(intGroupColumnIndex)
                ' The grid's Tag points back here, which the highlighting in fillEDGVWithData and
                ' doHighlightRowsOfEDGV relies on.
                oEnhDataGridView.Tag = Me

                Return oEnhDataGridView
            End Function

            ''' <summary>
            ''' Expands the layout into one clsHeader per real column. Upper bound: layout slots
            ''' minus one, minus the DATASECTION slot, plus the data column count. Example: Group,
            ''' Parameter, Data, Icon with 3 separate data columns gives 4-1-1+3 = 5, an array of 6:
            ''' Group 0, Parameter 1, data 2 to 4, Icon 5.
            ''' </summary>
            Private Function getEDGVHeaderExtended(ByVal bShowCombinedPSForSingleTargetFWInterlock As Boolean, bShowCBCount As Boolean, ByRef intDataSectionIndexCorrection As Integer, ByRef intDataSectionPosition As Integer) As clsHeader()
                Dim intRealCount As Integer = HeaderDictionary.Count - 1
                If (HeaderDictionary.ContainsValue(clsHeader.enHeaderMode.DATASECTION)) Then
                    intRealCount -= 1
                End If

                ' Combined: one column for the source (one if chained) plus one per target
                ' firmware; otherwise one per element.
                If ((bShowCombinedPSForSingleTargetFWInterlock) And (Not bDiffFile)) Then
                    intRealCount += getSourceDataColumnCount()
                    intRealCount += ComparerCollectionElementList_Tgt.Count
                Else
                    intRealCount += ParameterSetCount
                End If

                ' Dim with upper bound intRealCount gives intRealCount + 1 slots.
                Dim arHeader(intRealCount) As clsHeader

                intDataSectionIndexCorrection = 0
                intDataSectionPosition = -1
                ' SortedDictionary enumerates slots in key order, so the shift caused by the data
                ' columns is known before later slots are placed.
                For Each oTagSrc As Object In HeaderDictionary
                    Dim oTag As KeyValuePair(Of Integer, clsHeader.enHeaderMode) = CType(oTagSrc, KeyValuePair(Of Integer, clsHeader.enHeaderMode))
                    Dim intPosition As Integer = oTag.Key + intDataSectionIndexCorrection
                    Dim intRealCount2 As Integer = arHeader.Length - 1
                    Dim strHeaderText As String = ""

                    ' A missing title gives an empty text for non-data headers; data headers take
                    ' their text from the elements instead.
                    If (HeaderTitles.ContainsKey(oTag.Value)) Then
                        strHeaderText = HeaderTitles(oTag.Value)
                    End If

                    Select Case (oTag.Value)
                        Case clsHeader.enHeaderMode.GROUP
                            arHeader(oTag.Key + intDataSectionIndexCorrection) = New clsHeader(strHeaderText, clsHeader.enHeaderMode.GROUP, oTag.Key + intDataSectionIndexCorrection)
                        Case clsHeader.enHeaderMode.PARAMETER
                            arHeader(oTag.Key + intDataSectionIndexCorrection) = New clsHeader(strHeaderText, clsHeader.enHeaderMode.PARAMETER, oTag.Key + intDataSectionIndexCorrection)
                        Case clsHeader.enHeaderMode.DATASECTION
                            intDataSectionPosition = oTag.Key
                            Dim intDataCount As Integer = 0
                            ' Data headers come from lstCCE in creation order: source elements
                            ' first, then the targets.
                            Dim oCCEEnumerator As IEnumerator = GetEnumerator_CCElement()
                            Dim oOldGUID As Guid = Guid.Empty
                            Dim strOldAssignment As String = String.Empty

                            While (oCCEEnumerator.MoveNext())
                                Dim oHeader As clsComparerCollectionElement = CType(oCCEEnumerator.Current, clsComparerCollectionElement)
                                ' Combined mode: a new column starts only when Assignment or GUID
                                ' changes, so all elements of one chain share a column; its text
                                ' is the first element's header string, prefixed with CB and the
                                ' column number when bShowCBCount is set. Elements of unchained
                                ' firmwares still get one column each.
                                If (bShowCombinedPSForSingleTargetFWInterlock) AndAlso (oHeader.Firmware.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock) Then
                                    If ((strOldAssignment <> oHeader.Assignment.ToString) OrElse (Not oOldGUID.Equals(oHeader.GUID))) Then
                                        intDataCount += 1
                                        Dim oComparerTagExchangeObject As clsComparerTagExchangeObject = getComparerTagExchangeObject(oHeader.Firmware, intDataCount)

                                        ' Data headers fill array slots Key to Key + count - 1.
                                        arHeader(oTag.Key + intDataCount - 1) = New clsHeader(CStr(IIf(bShowCBCount, "CB " + intDataCount.ToString + ": ", "")) + oHeader.getHeaderString, clsHeader.enHeaderMode.DATASECTION, oTag.Key + intDataCount, oComparerTagExchangeObject)
                                    End If
                                    strOldAssignment = oHeader.Assignment.ToString
                                    oOldGUID = oHeader.GUID
                                Else
                                    Dim oComparerTagExchangeObject As clsComparerTagExchangeObject
                                    intDataCount += 1
                                    oComparerTagExchangeObject = getComparerTagExchangeObject(oHeader.Firmware, intDataCount)
                                    arHeader(oTag.Key + intDataCount - 1) = New clsHeader(oHeader.getHeaderString, clsHeader.enHeaderMode.DATASECTION, oTag.Key + intDataCount, oComparerTagExchangeObject)
                                End If
                            End While

                            ' Shifts later slots by the data columns beyond the one slot reserved.
                            ' Example: 3 data columns at slot 2 move Icon from 3 to 5.
                            intDataSectionIndexCorrection += (intDataCount - 1)
                        Case clsHeader.enHeaderMode.ICON
                            arHeader(oTag.Key + intDataSectionIndexCorrection) = New clsHeader(strHeaderText, clsHeader.enHeaderMode.ICON, oTag.Key + intDataSectionIndexCorrection)
                        Case clsHeader.enHeaderMode.ROWSELECTION
                            arHeader(oTag.Key + intDataSectionIndexCorrection) = New clsHeader(strHeaderText, clsHeader.enHeaderMode.ROWSELECTION, oTag.Key + intDataSectionIndexCorrection)
                        Case clsHeader.enHeaderMode.SELECTION
                            arHeader(oTag.Key + intDataSectionIndexCorrection) = New clsHeader(strHeaderText, clsHeader.enHeaderMode.SELECTION, oTag.Key + intDataSectionIndexCorrection)
                        Case clsHeader.enHeaderMode.NOT_SPECIFIED
                            arHeader(oTag.Key + intDataSectionIndexCorrection) = New clsHeader(strHeaderText, clsHeader.enHeaderMode.NOT_SPECIFIED, oTag.Key + intDataSectionIndexCorrection)
                        Case Else
                            arHeader(oTag.Key + intDataSectionIndexCorrection) = New clsHeader("", clsHeader.enHeaderMode.NOT_SPECIFIED, oTag.Key + intDataSectionIndexCorrection)
                    End Select
                Next

                Return arHeader
            End Function

            ''' <summary>
            ''' Gives each data header a tag with firmware and column number. If the firmware
            ''' already carries a tag object, a shallow copy is used, so setting CBCount doesn't
            ''' change the firmware's own tag.
            ''' </summary>
            Private Function getComparerTagExchangeObject(ByVal oFW As ObjectData.clsFirmware, ByVal intCount As Integer) As clsComparerTagExchangeObject
                Dim oNewComparerTagExchangeObject As clsComparerTagExchangeObject = Nothing
                If (oFW.Tag Is Nothing) OrElse (Not TypeOf (oFW.Tag) Is clsComparerTagExchangeObject) Then
                    oNewComparerTagExchangeObject = New clsComparerTagExchangeObject(oFW, intCount)
                Else
                    oNewComparerTagExchangeObject = CType(CType(oFW.Tag, clsComparerTagExchangeObject).Clone, clsComparerTagExchangeObject)
                    oNewComparerTagExchangeObject.CBCount = intCount
                End If

                Return oNewComparerTagExchangeObject
            End Function

            ''' <summary>
            ''' Display grids get white columns, selection grids preselect rows with differences;
            ''' fonts, colours and row behaviour are the same for both.
            ''' </summary>
            Private Sub setGUISettingsForEnhancedDataGridView(ByVal oEnhDataGridView As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridView, ByVal bUserSelectionEDGV As Boolean)
                If (bUserSelectionEDGV = False) Then
                    oEnhDataGridView.GeneralColumnBackColor = System.Drawing.Color.White
                Else
                    oEnhDataGridView.PreSelectionRowSelectionMode = Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridView.enPreSelectionRowSelectionMode.PRESELECTED_ON_DIFFERENCES
                End If

                oEnhDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

                oEnhDataGridView.CollapseIcon = imgCollapseIcon
                oEnhDataGridView.ExpandIcon = imgExpandIcon

                Dim dataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle

                '-- GROUP, PARAMETER AND DATASECTION TEXT --
                '-- TEXT --
                dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window
                dataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
                dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
                dataGridViewCellStyle1.SelectionForeColor = Drawing.SystemColors.HighlightText
                oEnhDataGridView.DefaultCellStyle = dataGridViewCellStyle1

                ' The same style object serves normal and alternating rows, so both look alike.
                oEnhDataGridView.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1

                Dim dataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle

                dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
                dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Desktop
                dataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
                dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
                dataGridViewCellStyle2.SelectionForeColor = Drawing.SystemColors.HighlightText
                oEnhDataGridView.RowHeadersDefaultCellStyle = dataGridViewCellStyle2

                oEnhDataGridView.GridColor = System.Drawing.SystemColors.Control
                oEnhDataGridView.RowTemplate.Height = 19
                oEnhDataGridView.BackgroundColor = System.Drawing.SystemColors.Window
                oEnhDataGridView.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
                oEnhDataGridView.RowHeadersVisible = False
                oEnhDataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                oEnhDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                oEnhDataGridView.AllowUserToAddRows = False
                oEnhDataGridView.AllowUserToDeleteRows = False
                oEnhDataGridView.AllowUserToResizeRows = False
                oEnhDataGridView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                oEnhDataGridView.ClearGroups()
                oEnhDataGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            End Sub

            ''' <summary>
            ''' Builds the cell values of one row in the column order of getEDGVHeaderExtended. Data
            ''' values come from the element's stored array when UseStoredDataRowDataSection is set;
            ''' otherwise they are read from each element and kept in EDGVDataRowDataSection for
            ''' later rebuilding and for toXML.
            ''' </summary>
            Private Function getEDGVRowExtended(ByVal oComparerGroup As clsComparerGroup, ByVal oComparerElement As clsComparerElement) As Object()
                Dim oPCParamCommon As ObjectData.clsPCParamCommon = oComparerElement.PCParamCommon
                Dim oImage As Image = Nothing
                ' Icons are looked up only when the layout has an icon slot; the Tag set here is
                ' written onto the shared image from ComparerImageDictionary.
                If HeaderDictionary.ContainsValue(clsHeader.enHeaderMode.ICON) Then
                    Select Case (oComparerElement.CompareResult)
                        Case enComparerResult.Equal
                            oImage = ComparerImageDictionary(enComparerResult.Equal)
                            oImage.Tag = enComparerResult.Equal.ToString
                        Case enComparerResult.Added
                            oImage = ComparerImageDictionary(enComparerResult.Added)
                            oImage.Tag = enComparerResult.Added.ToString
                        Case enComparerResult.Changed
                            oImage = ComparerImageDictionary(enComparerResult.Changed)
                            oImage.Tag = enComparerResult.Changed.ToString
                        Case enComparerResult.Removed
                            oImage = ComparerImageDictionary(enComparerResult.Removed)
                            oImage.Tag = enComparerResult.Removed.ToString
                        Case Else
                            If (imgUnknown IsNot Nothing) Then
                                oImage = imgUnknown
                                oImage.Tag = "Unknown"
                            Else
                                oImage = ComparerImageDictionary(enComparerResult.Equal)
                                oImage.Tag = enComparerResult.Equal.ToString
                            End If
                    End Select
                End If


                Dim intRealCount As Integer = HeaderDictionary.Count - 1
                If (HeaderDictionary.ContainsValue(clsHeader.enHeaderMode.DATASECTION)) Then
                    intRealCount -= 1
                End If

                ' Sizes the array exactly as getEDGVHeaderExtended does, since CreateCells matches
                ' cells to columns.
                If ((bShowCombinedPSFWInterlock) And (Not bDiffFile)) Then
                    intRealCount += getSourceDataColumnCount()
                    intRealCount += ComparerCollectionElementList_Tgt.Count
                Else
                    intRealCount += ParameterSetCount
                End If


                Dim tmpRow(intRealCount) As Object
                Dim intRealPosition As Integer = 0
                Dim intPosition As Integer = 0
                For Each oSrcData As Object In HeaderDictionary
                    Dim oTag As KeyValuePair(Of Integer, clsHeader.enHeaderMode) = CType(oSrcData, KeyValuePair(Of Integer, clsHeader.enHeaderMode))
                    intPosition = oTag.Key + intRealPosition
                    Select Case (oTag.Value)
                        Case clsHeader.enHeaderMode.GROUP
                            tmpRow(oTag.Key + intRealPosition) = oComparerGroup.PCGroupName
                        Case clsHeader.enHeaderMode.PARAMETER
                            tmpRow(oTag.Key + intRealPosition) = oPCParamCommon.ParameterName
                        Case clsHeader.enHeaderMode.DATASECTION
                            Dim intCount As Integer = 0
                            ' Stored values: cell Key + i gets value i, and intCount ends at the
                            ' value count for the shift below.
                            If oComparerElement.UseStoredDataRowDataSection Then
                                For Each sValue As String In oComparerElement.EDGVDataRowDataSection
                                    tmpRow(oTag.Key + intCount) = sValue
                                    intCount += 1
                                Next
                            Else
                                Dim oCCEEnumerator As IEnumerator = GetEnumerator_CCElement()
                                Dim lstEDGVRowDataSection As New List(Of String)
                                Dim oOldGUID As Guid = Guid.Empty
                                Dim strOldAssignment As String = String.Empty

                                While (oCCEEnumerator.MoveNext())
                                    Dim oCEC As clsComparerCollectionElement = CType(oCCEEnumerator.Current, clsComparerCollectionElement)

                                    ' Combined chain column: at the start of each run of equal
                                    ' Assignment and GUID, search that run and take the first
                                    ' value other than N/A. Runs are contiguous and begin with the
                                    ' newest firmware of the chain, so a newer value wins; if no
                                    ' element has the parameter the cell shows N/A.
                                    If (bShowCombinedPSFWInterlock) AndAlso (oCEC.Firmware.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock) Then
                                        Dim strOldValue As String = String.Empty

                                        If ((strOldAssignment <> oCEC.Assignment.ToString) OrElse (Not oOldGUID.Equals(oCEC.GUID))) Then
                                            intCount += 1
                                            Dim bFound As Boolean = False
                                            Dim oCCEEnumerator2 As IEnumerator = GetEnumerator_CCElement()
                                            While (oCCEEnumerator2.MoveNext())
                                                Dim oCEC2 As clsComparerCollectionElement = CType(oCCEEnumerator2.Current, clsComparerCollectionElement)
                                                If (oCEC.Assignment = oCEC2.Assignment) Then
                                                    If (oCEC.GUID.Equals(oCEC2.GUID)) Then
                                                        bFound = True
                                                        strOldValue = oCEC2.getPCValue(oPCParamCommon)
                                                        ' Continue While skips the bFound exit below, so the
                                                        ' search moves on within the run; the first element
                                                        ' after the run then ends it.
                                                        If (strOldValue = "N/A") Then Continue While
                                                        Exit While
                                                    End If
                                                End If

                                                If (bFound) Then
                                                    Exit While
                                                End If
                                            End While
                                        End If

                                        ' Only the first element of a run leaves strOldValue set;
                                        ' later elements of the same run write nothing.
                                        If (strOldValue <> String.Empty) Then
                                            lstEDGVRowDataSection.Add(strOldValue)
                                            tmpRow(oTag.Key + intCount - 1) = strOldValue
                                            strOldValue = String.Empty
                                        End If
                                        strOldAssignment = oCEC.Assignment.ToString
                                        oOldGUID = oCEC.GUID
                                    Else
                                        intCount += 1
                                        ' getPCValue joins array elements with semicolons, e.g.
                                        ' 1;2;3, or returns N/A.
                                        Dim strValue As String = oCEC.getPCValue(oPCParamCommon)
                                        lstEDGVRowDataSection.Add(strValue)
                                        tmpRow(oTag.Key + intCount - 1) = strValue
                                    End If
                                End While

                                ' Kept so toXML can write the shown values;
                                ' UseStoredDataRowDataSection isn't set here, so the next build
                                ' reads the elements again.
                                oComparerElement.EDGVDataRowDataSection = lstEDGVRowDataSection.ToArray()
                            End If

                            ' Shifts later slots the same way as getEDGVHeaderExtended does.
                            intRealPosition += intCount - 1
                        Case clsHeader.enHeaderMode.ICON
                            tmpRow(oTag.Key + intRealPosition) = oImage
                        Case clsHeader.enHeaderMode.ROWSELECTION
                            tmpRow(oTag.Key + intRealPosition) = False
                        Case clsHeader.enHeaderMode.SELECTION
                            tmpRow(oTag.Key + intRealPosition) = False
                        Case clsHeader.enHeaderMode.NOT_SPECIFIED
                            tmpRow(oTag.Key + intRealPosition) = Nothing
                        Case Else
                            tmpRow(oTag.Key + intRealPosition) = Nothing
                    End Select
                Next

                Return tmpRow
            End Function

            ''' <summary>
            ''' Fills the grid created by createNewEDGV.
            ''' </summary>
            Public Sub fillEDGVWithData(ByVal bRowSelectionStateDiff As Boolean, Optional ByVal oCustomer4VisibleParamHighlight As ObjectData.clsCustomer = Nothing)
                fillEDGVWithData(EnhancedDataGridView, bRowSelectionStateDiff, oCustomer4VisibleParamHighlight)
            End Sub

            ''' <summary>
            ''' Adds one row per visible parameter, sets highlight and selection state, then sorts
            ''' by column 1 ascending. Existing rows aren't removed, so a second call adds the rows
            ''' again.
            ''' </summary>
            Public Sub fillEDGVWithData(ByVal oEnhancedDataGridView As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridView, ByVal bRowSelectionStateDiff As Boolean, Optional ByVal oCustomer4VisibleParamHighlight As ObjectData.clsCustomer = Nothing)
                Me.Reset()

                Dim bFound As Boolean = False

                While (Me.MoveNext())
                    Dim oDataRow As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewRow = CType(Me.Current, Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewRow)
                    bFound = False

                    Dim oCEE As clsComparerElement = Nothing

                    If (oDataRow.Tag IsNot Nothing) Then
                        oCEE = TryCast(oDataRow.Tag, clsComparerElement)
                        If (oCEE IsNot Nothing) Then
                            If (oCustomer4VisibleParamHighlight IsNot Nothing) Then
                                Dim bFW_DependentHighlightingExist As Boolean = False
                                ' The grid's Tag is set to its collection by createNewEDGV, so
                                ' grids made here use the firmware-specific visibility for the
                                ' customer's default role.
                                If (oEnhancedDataGridView.Tag IsNot Nothing) AndAlso (oCustomer4VisibleParamHighlight.DefaultSecurityRole IsNot Nothing) Then
                                    Dim oComparerCollection As clsComparerCollection = TryCast(oEnhancedDataGridView.Tag, clsComparerCollection)
                                    If (oComparerCollection IsNot Nothing) Then
                                        If (oComparerCollection.isParameterVisible4SecurityRole(oCEE.PCParamCommon, oCustomer4VisibleParamHighlight.DefaultSecurityRole)) Then
                                            oDataRow.IsHightLightRow = True
                                            bFW_DependentHighlightingExist = True
                                        Else
                                            oDataRow.IsHightLightRow = False
                                            bFW_DependentHighlightingExist = True
                                        End If
                                    End If
                                End If

                                If (Not bFW_DependentHighlightingExist) Then
                                    ' Fallback when the grid has no collection tag or the customer
                                    ' has no default role.
                                    If (oCEE.PCParamCommon.isParameterFWIndependentVisible4Customer(oCustomer4VisibleParamHighlight)) Then
                                        oDataRow.IsHightLightRow = True
                                    Else
                                        oDataRow.IsHightLightRow = False
                                    End If
                                End If
                            End If

                            ' Only rows with stored data values restore their earlier UserSelected
                            ' state.
                            If (oCEE.UseStoredDataRowDataSection) Then
                                bFound = oCEE.UserSelected
                            End If
                        End If
                    End If

                    oEnhancedDataGridView.Rows.Add(oDataRow)
                    ' Without diff-based selection the restored flag decides (False for freshly
                    ' compared rows); with it, only diff-file grids select the rows that aren't
                    ' highlighted.
                    If (bRowSelectionStateDiff = False) Then
                        oDataRow.SetRowSelectionState = bFound
                    Else
                        If (bDiffFile) Then
                            'LPD-Diff
                            oDataRow.SetRowSelectionState = (Not oDataRow.IsHightLightRow)
                        End If
                    End If

                    ' Removed rows always end up selected, overriding the state set above.
                    If ((oCEE IsNot Nothing) AndAlso (oCEE.CompareResult = enComparerResult.Removed)) Then
                        oDataRow.SetRowSelectionState = True
                    End If
                End While

                ' Column 1 is the Parameter slot in both default layouts.
                oEnhancedDataGridView.Sort(oEnhancedDataGridView.Columns(1), System.ComponentModel.ListSortDirection.Ascending)
            End Sub

            ''' <summary>
            ''' Recomputes highlighting of existing rows for a customer and optionally resets
            ''' selection. A row is changed only when a customer is given and the row is an enhanced
            ''' row with a Tag.
            ''' </summary>
            Public Sub doHighlightRowsOfEDGV(ByVal oEnhDGV As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridView, ByVal oCustomer4VisibleParamHighlight As ObjectData.clsCustomer, _
                                             ByVal bRefreshSelection As Boolean, ByVal oSelectionType As GUICommunication.enSelection)
                If (oEnhDGV Is Nothing) Then Exit Sub

                For Each oDR As DataGridViewRow In oEnhDGV.Rows
                    Dim oDataRow As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewRow = TryCast(oDR, Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewRow)
                    If ((oDataRow IsNot Nothing) AndAlso (oCustomer4VisibleParamHighlight IsNot Nothing) AndAlso (oDR.Tag IsNot Nothing)) Then
                        Dim oCEE As clsComparerElement = TryCast(oDR.Tag, clsComparerElement)
                        If (oCEE IsNot Nothing) Then
                            Dim bFW_DependentHighlightingExist As Boolean = False

                            If (oEnhDGV.Tag IsNot Nothing) Then
                                Dim oComparerCollection As clsComparerCollection = TryCast(oEnhDGV.Tag, clsComparerCollection)
                                If (oComparerCollection IsNot Nothing) Then
                                    If (oCustomer4VisibleParamHighlight.DefaultSecurityRole IsNot Nothing) Then
                                        If (oComparerCollection.isParameterVisible4SecurityRole(oCEE.PCParamCommon, oCustomer4VisibleParamHighlight.DefaultSecurityRole)) Then
                                            oDataRow.IsHightLightRow = True
                                            bFW_DependentHighlightingExist = True
                                        Else
                                            oDataRow.IsHightLightRow = False
                                            bFW_DependentHighlightingExist = True
                                        End If
                                    End If
                                End If
                            End If

                            If (Not bFW_DependentHighlightingExist) Then
                                If (oCEE.PCParamCommon.isParameterFWIndependentVisible4Customer(oCustomer4VisibleParamHighlight)) Then
                                    oDataRow.IsHightLightRow = True
                                Else
                                    oDataRow.IsHightLightRow = False
                                End If
                            End If
                        End If

                        If (bRefreshSelection) Then
                            ' NONE clears and ALL sets every row; ADDED and CHANGED only add rows
                            ' with that result and leave the others as they are; AUTOMATIC selects
                            ' rows that aren't highlighted plus every Added row.
                            Select Case (oSelectionType)
                                Case GUICommunication.enSelection.NONE
                                    oDataRow.SetRowSelectionState = False
                                Case GUICommunication.enSelection.ALL
                                    oDataRow.SetRowSelectionState = True
                                Case GUICommunication.enSelection.ADDED
                                    If ((oCEE IsNot Nothing) AndAlso (oCEE.CompareResult = enComparerResult.Added)) Then
                                        oDataRow.SetRowSelectionState = True
                                    End If
                                Case GUICommunication.enSelection.CHANGED
                                    If ((oCEE IsNot Nothing) AndAlso (oCEE.CompareResult = enComparerResult.Changed)) Then
                                        oDataRow.SetRowSelectionState = True
                                    End If
                                Case GUICommunication.enSelection.AUTOMATIC
                                    oDataRow.SetRowSelectionState = Not oDataRow.IsHightLightRow
                                    If ((oCEE IsNot Nothing) AndAlso (oCEE.CompareResult = enComparerResult.Added)) Then
                                        oDataRow.SetRowSelectionState = True
                                    End If
                            End Select

                            ' Removed rows are forced selected after any choice.
                            If ((oCEE IsNot Nothing) AndAlso (oCEE.CompareResult = enComparerResult.Removed)) Then
                                oDataRow.SetRowSelectionState = True
                            End If
                        End If
                    End If
                Next

                oEnhDGV.refreshView()
            End Sub

            ''' <summary>
            ''' Writes the current grid: the header collection, one entry per row holding a compare
            ''' element, then the conversion formulas in Order. Needs a grid from createNewEDGV,
            ''' whose header array is EDGVHeader.
            ''' </summary>
            Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
                Dim strXML As String = String.Empty
                Dim sbXML As New Text.StringBuilder

                If (EnhancedDataGridView.Rows.Count < 0) Then
                    Return ""
                Else
                    sbXML.Append(SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("HeaderCollection"))
                    For Each oHeaderItem In EDGVHeader
                        sbXML.Append(oHeaderItem.toXML())
                    Next
                    sbXML.Append(SQLDBXMLStore.clsXmlHelper.getClosingTag("HeaderCollection"))

                    sbXML.Append(SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("ComparerCollection"))
                    For Each oDR As Garrovik.UserControls.EnhancedDataGridView.EnhancedDataGridViewRow In EnhancedDataGridView.Rows
                        If (oDR.Tag IsNot Nothing) Then
                            Dim oCComparerElement As clsComparerElement = TryCast(oDR.Tag, clsComparerElement)
                            If (oCComparerElement IsNot Nothing) Then
                                ' Copies the on-screen selection into the element before writing,
                                ' so the stored entry reflects what the user ticked.
                                oCComparerElement.UserSelected = oDR.IsRowSelected
                                sbXML.Append(oCComparerElement.toXML)
                            End If
                        End If
                    Next
                    sbXML.Append(SQLDBXMLStore.clsXmlHelper.getClosingTag("ComparerCollection"))
                    sbXML.Append(vbNewLine + SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("Conversion"))
                    For Each oConvertionFormula As Converter.clsConversionFormula In ConversionFormula
                        sbXML.Append(oConvertionFormula.toXML)
                    Next
                    sbXML.Append(SQLDBXMLStore.clsXmlHelper.getClosingTag("Conversion"))
                    strXML += sbXML.ToString

                    Return strXML
                End If

            End Function
        End Class

        ''' <summary>
        ''' Describes one grid column: text, kind and column number, plus an optional Tag such as a
        ''' clsComparerTagExchangeObject. ColumnNumber, HeaderText and HeaderMode carry storage
        ''' descriptors; HeaderMode exposes the kind as an Integer for that, HeaderModeEnum as the
        ''' enum.
        ''' </summary>
        <SQLDBXMLStore.clsClassDescriptorAttribut(SQLDBXMLStore.enTableNames.HeaderElement)> _
        Public Class clsHeader
            Implements SQLDBXMLStore.ISerializationInterface

            Public Sub New()
            End Sub
            Public Sub New(ByVal strDisplayHeaderText As String, ByVal oUsedHeaderMode As enHeaderMode, ByVal intColumnNumber As Integer)
                strHeaderText = strDisplayHeaderText
                oHeaderMode = oUsedHeaderMode
                intColumn = intColumnNumber
            End Sub
            Public Sub New(ByVal strDisplayHeaderText As String, ByVal oUsedHeaderMode As enHeaderMode, ByVal intColumnNumber As Integer, ByVal oTag As Object)
                Me.New(strDisplayHeaderText, oUsedHeaderMode, intColumnNumber)
                Me.oTagObject = oTag
            End Sub

            <SQLDBXMLStore.clsFieldDescriptor("Column", GetType(Integer), 0, False, SQLDBXMLStore.enTableNames.HeaderElement, False)> _
            Public Property ColumnNumber() As Integer
                Get
                    Return intColumn
                End Get
                Set(value As Integer)
                    intColumn = value
                End Set
            End Property
            <SQLDBXMLStore.clsFieldDescriptor("HeaderText", GetType(String), "", False, SQLDBXMLStore.enTableNames.HeaderElement, False)> _
            Public Property HeaderText() As String
                Get
                    Return strHeaderText
                End Get
                Set(value As String)
                    strHeaderText = value
                End Set
            End Property

            Public Property HeaderModeEnum() As enHeaderMode
                Get
                    Return oHeaderMode
                End Get
                Set(value As enHeaderMode)
                    oHeaderMode = value
                End Set
            End Property

            <SQLDBXMLStore.clsFieldDescriptor("HeaderMode", GetType(Integer), 0, False, SQLDBXMLStore.enTableNames.HeaderElement, False)> _
            Public Property HeaderMode() As Integer
                Get
                    Return oHeaderMode
                End Get
                Set(value As Integer)
                    oHeaderMode = CType(value, enHeaderMode)
                End Set
            End Property

            Public Property Tag() As Object
                Get
                    Return oTagObject
                End Get
                Set(value As Object)
                    oTagObject = value
                End Set
            End Property

            Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
                Dim strXML As String = Nothing
                Return SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, strXML, True, True)
            End Function

            Public Overrides Function ToString() As String
                Return HeaderText
            End Function

            Private intColumn As Integer = 0
            Private strHeaderText As String = ""
            Private oHeaderMode As enHeaderMode = enHeaderMode.NOT_SPECIFIED
            Private oTagObject As Object

            ''' <summary>
            ''' HeaderMode stores these numeric values, so they must stay stable.
            ''' </summary>
            Public Enum enHeaderMode
                NOT_SPECIFIED = 0
                GROUP = 1
                PARAMETER = 2
                DATASECTION = 3
                ICON = 4
                ROWSELECTION = 5
                SELECTION = 6
            End Enum
        End Class

        ''' <summary>
        ''' Carries a firmware, a CB serial number and a CB count to label a data column; a CBCount
        ''' of -1 and an empty serial mean not set.
        ''' </summary>
        Public Class clsComparerTagExchangeObject
            Implements ICloneable

            Public Sub New()
            End Sub

            Public Sub New(ByVal oFirmware As ObjectData.clsFirmware, ByVal strCBSerialNumber As String)
                oFW = oFirmware
                sCBSerialNumber = strCBSerialNumber
            End Sub

            Public Sub New(ByVal oFirmware As ObjectData.clsFirmware, ByVal intCBCount As Integer)
                oFW = oFirmware
                iCBCount = intCBCount
            End Sub
            Public Sub New(ByVal oFirmware As ObjectData.clsFirmware, ByVal strCBSerialNumber As String, ByVal intCBCount As Integer)
                oFW = oFirmware
                sCBSerialNumber = strCBSerialNumber
                iCBCount = intCBCount
            End Sub

            Public Property Firmware() As ObjectData.clsFirmware
                Get
                    Return oFW
                End Get
                Set(value As ObjectData.clsFirmware)
                    oFW = value
                End Set
            End Property

            Public Property CBSerialNumber() As String
                Get
                    Return sCBSerialNumber
                End Get
                Set(value As String)
                    sCBSerialNumber = value
                End Set
            End Property

            Public Property CBCount() As Integer
                Get
                    Return iCBCount
                End Get
                Set(value As Integer)
                    iCBCount = value
                End Set
            End Property

            Public Overrides Function ToString() As String
                ' Example: CBCount 2 with no serial gives CB 2; CBCount -1 with a serial gives
                ' Ser.: followed by it; both give CB 2: Ser.: followed by the serial.
                Dim returnString As String = CStr(IIf((CBCount >= 0), "CB " + CBCount.ToString, ""))
                If (returnString <> "") And (CBSerialNumber <> "") Then returnString += ": "
                returnString += CStr(IIf(CBSerialNumber <> "", "Ser.: " + CBSerialNumber, ""))
                Return returnString
            End Function

            Private oFW As ObjectData.clsFirmware = Nothing
            Private sCBSerialNumber As String = ""
            Private iCBCount As Integer = -1

            ''' <summary>
            ''' Shallow copy: the firmware reference is shared by both objects.
            ''' </summary>
            Public Function Clone() As Object Implements System.ICloneable.Clone
                Return Me.MemberwiseClone
            End Function
        End Class

        ''' <summary>
        ''' Verdict per parameter from source to target: Removed when the source has it and the
        ''' target lacks it, Added when the source lacks it, Changed for a different shape or value.
        ''' </summary>
        Public Enum enComparerResult
            Equal
            Added
            Removed
            Changed
        End Enum
#End Region
#Region "Classes comparer elements"
        ''' <summary>
        ''' One parameter set of one firmware, marked as source or target side; the GUID groups the
        ''' elements created in one doPSListChanges call.
        ''' </summary>
        Public Class clsComparerCollectionElement
            Private oUniqueIdentifier As Guid
            Private oFW As ObjectData.clsFirmware
            Private oPSC As ObjectData.clsParameterSetCollection
            Private oPS As ObjectData.clsParameterSet
            Private oAssignment As enAssignment = enAssignment.Source


            Public Sub New(ByVal oGUID As Guid, ByVal oFAssignment As enAssignment, ByVal oFirmware As ObjectData.clsFirmware, ByVal oParameterSetCollection As ObjectData.clsParameterSetCollection, ByVal oParameterSet As ObjectData.clsParameterSet)
                oUniqueIdentifier = oGUID
                oAssignment = oFAssignment
                oFW = oFirmware
                oPSC = oParameterSetCollection
                oPS = oParameterSet
            End Sub

            Public Property GUID() As Guid
                Get
                    Return oUniqueIdentifier
                End Get
                Set(value As Guid)
                    oUniqueIdentifier = value
                End Set
            End Property

            Public Property Firmware() As ObjectData.clsFirmware
                Get
                    Return oFW
                End Get
                Set(value As ObjectData.clsFirmware)
                    oFW = value
                End Set
            End Property

            Public Property ParameterSetCollection() As ObjectData.clsParameterSetCollection
                Get
                    Return oPSC
                End Get
                Set(value As ObjectData.clsParameterSetCollection)
                    oPSC = value
                End Set
            End Property

            Public Property ParameterSet() As ObjectData.clsParameterSet
                Get
                    Return oPS
                End Get
                Set(value As ObjectData.clsParameterSet)
                    oPS = value
                End Set
            End Property

            Public ReadOnly Property Assignment As enAssignment
                Get
                    Return oAssignment
                End Get
            End Property

            Public Function getElement() As ObjectData.clsParameterSet
                Return oPS
            End Function

            ''' <summary>
            ''' Reads the shown value of a PC parameter from this element: each array element is
            ''' rendered through the list of values when the definition has one, otherwise as a
            ''' number with the definition's decimal places, joined with semicolons. Gives N/A when
            ''' the parameter set or the firmware lacks the parameter.
            ''' </summary>
            Public Function getPCValue(ByVal oPCC As ObjectData.clsPCParamCommon) As String
                Dim returnString As String = ""
                Dim oFWParamGenPC As ObjectData.clsFirmwareParameterGeneric = oPS.get_PC_FWParameterGenericHT(oPCC.ID)
                Dim oPCParamGenPC As ObjectData.clsPCParameterGeneric = oFW.getPCParameterGenericFromPCCommonHT(oPCC, True, False)

                If (oFWParamGenPC IsNot Nothing) And (oPCParamGenPC IsNot Nothing) Then
                    For Each oParameterSetD As ObjectData.clsParameterSetDetail In oFWParamGenPC.ParameterSetDetailList3D
                        If (oPCParamGenPC.HasListOfValues) Then
                            returnString += oPCParamGenPC.getReadableValueStringOfListOfValuesElement(oParameterSetD) + ";"
                        Else
                            returnString += oParameterSetD.getPCValueAsString(oPCParamGenPC.DecimalPlaces, True, 1D, False, False) + ";"
                        End If
                    Next
                    ' Drops the trailing separator; an array with no elements gives an empty
                    ' string.
                    If (returnString.EndsWith(";")) Then
                        returnString = returnString.Remove(returnString.Length - 1, 1)
                    End If
                Else
                    returnString = C_VALUE_NOT_AVAILABLE_VALUE
                End If

                Return returnString
            End Function
            Public Function getHeaderString() As String
                ' Parameter set name and firmware display text; when the collection has a
                ' container path or a file path, Filepath goes on a second line.
                Return Me.oPS.Name + " (" + Me.oFW.toDisplayString + ")" + IIf((ParameterSetCollection.HasContainerFilepath), vbNewLine + ParameterSetCollection.Filepath.ToString, IIf((ParameterSetCollection.HasFilepath), vbNewLine + ParameterSetCollection.Filepath.ToString, "")).ToString
            End Function

            Public Overrides Function ToString() As String
                Return oFW.toDisplayString + vbNewLine + Me.oPSC.Name + vbNewLine + Me.oPS.Name
            End Function

            ''' <summary>
            ''' Also matched literally in getEDGVRowExtended to skip missing values within a chain.
            ''' </summary>
            Public Const C_VALUE_NOT_AVAILABLE_VALUE As String = "N/A"
            Public Enum enAssignment
                Source
                Target
            End Enum

        End Class

        ''' <summary>
        ''' Collects the compare elements of one PC parameter group, keyed by PC parameter
        ''' definition; the collection's row enumerator reads them in the dictionary's enumeration
        ''' order.
        ''' </summary>
        Public Class clsComparerGroup
            Private lstPCParameterCommonDiffs As Dictionary(Of ObjectData.clsPCParamCommon, clsComparerElement) = New Dictionary(Of ObjectData.clsPCParamCommon, clsComparerElement)
            Private oComparerParameterSetList As clsComparerCollection

            ''' <summary>
            ''' The member variable contains a link to all affected parameters of a firmware object.
            ''' </summary>
            Private oPCGroup As ObjectData.clsPCParameterGroup
            Private strPCGroupName As String = ""


            Public Sub New()
            End Sub

            Public Sub New(ByVal strPCParamGroupName As String)
                strPCGroupName = strPCParamGroupName
            End Sub

            Public Sub New(ByVal oComparerCollection As clsComparerCollection, ByVal oPCParameterGroup As ObjectData.clsPCParameterGroup, ByVal strPCParamGroupName As String)
                oPCGroup = oPCParameterGroup
                strPCGroupName = strPCParamGroupName
            End Sub

            ''' <summary>
            ''' Counts every stored element, whatever its verdict.
            ''' </summary>
            Public ReadOnly Property Diffs As Integer
                Get
                    Return lstPCParameterCommonDiffs.Count
                End Get
            End Property

            Public Property ComparerParameterSetCollection() As clsComparerCollection
                Get
                    Return oComparerParameterSetList
                End Get
                Set(value As clsComparerCollection)
                    oComparerParameterSetList = value
                End Set
            End Property

            Public Property PCGroupName() As String
                Get
                    Return strPCGroupName
                End Get
                Set(value As String)
                    strPCGroupName = value
                End Set
            End Property

            Public Property PCGroup() As ObjectData.clsPCParameterGroup
                Get
                    Return oPCGroup
                End Get
                Set(value As ObjectData.clsPCParameterGroup)
                    oPCGroup = value
                    ' Setting PCGroup also overwrites PCGroupName with the group's name.
                    strPCGroupName = oPCGroup.Groupname
                End Set
            End Property

            Public Property PCParameterCommonDiffsList() As Dictionary(Of ObjectData.clsPCParamCommon, clsComparerElement)
                Get
                    Return lstPCParameterCommonDiffs
                End Get
                Set(value As Dictionary(Of ObjectData.clsPCParamCommon, clsComparerElement))
                    lstPCParameterCommonDiffs = value
                End Set
            End Property

            ''' <summary>
            ''' The member function adds a diff-parameter to the internal list of diffs. If the parameter is already
            ''' contained, its source and target lists are extended.
            ''' </summary>
            Public Sub addDiffPCParameterCommon(ByVal oPCComparerElement As clsComparerElement)
                ' On a repeat key the given element itself isn't stored; only its lists and
                ' verdict are merged through the other overload.
                If (Not lstPCParameterCommonDiffs.ContainsKey(oPCComparerElement.PCParamCommon)) Then
                    lstPCParameterCommonDiffs.Add(oPCComparerElement.PCParamCommon, oPCComparerElement)
                Else
                    addDiffPCParameterCommon(oPCComparerElement.PCParamCommon, oPCComparerElement.FWParamGenericPC_Src_List, oPCComparerElement.FWParamGenericPC_Tgt_List, oPCComparerElement.CompareResult)
                End If
            End Sub

            ''' <summary>
            ''' Needs PCGroup to be set, since the group name comes from it. A repeat parameter has
            ''' its existing lists extended in place and gets a new element with the new verdict,
            ''' whose UserSelected and stored row data start reset. Example: an entry with 1 source
            ''' object merged with one holding 2 ends with 3.
            ''' </summary>
            Public Sub addDiffPCParameterCommon(ByVal oPCParameterCommon As ObjectData.clsPCParamCommon, ByVal lstFWParameterGenericPC_Src As List(Of ObjectData.clsFirmwareParameterGeneric), ByVal lstFWParameterGenericPC_Tgt As List(Of ObjectData.clsFirmwareParameterGeneric), ByVal oCompareResult As enComparerResult)
                If (Not lstPCParameterCommonDiffs.ContainsKey(oPCParameterCommon)) Then
                    Dim oCE As New clsComparerElement(Me.PCGroup.Groupname, oPCParameterCommon, lstFWParameterGenericPC_Src, lstFWParameterGenericPC_Tgt, oCompareResult)

                    lstPCParameterCommonDiffs.Add(oPCParameterCommon, oCE)
                Else
                    Dim tmpComparerElement As clsComparerElement = lstPCParameterCommonDiffs(oPCParameterCommon)
                    Dim lstFWParameterSrc As List(Of ObjectData.clsFirmwareParameterGeneric)
                    Dim lstFWParameterTgt As List(Of ObjectData.clsFirmwareParameterGeneric)

                    lstFWParameterSrc = tmpComparerElement.FWParamGenericPC_Src_List
                    lstFWParameterTgt = tmpComparerElement.FWParamGenericPC_Tgt_List
                    lstFWParameterSrc.AddRange(lstFWParameterGenericPC_Src)
                    lstFWParameterTgt.AddRange(lstFWParameterGenericPC_Tgt)

                    lstPCParameterCommonDiffs.Remove(oPCParameterCommon)
                    Dim tmpCE As New clsComparerElement(Me.PCGroup.Groupname, oPCParameterCommon, lstFWParameterSrc, lstFWParameterTgt, oCompareResult)
                    lstPCParameterCommonDiffs.Add(oPCParameterCommon, tmpCE)

                End If
            End Sub
        End Class

        ''' <summary>
        ''' Result data for one PC parameter: group name, definition, firmware parameter objects of
        ''' both sides and the verdict. ID, UserSelected, PCCommonID, PCGroupName and
        ''' CompareResultValue carry storage descriptors; EDGVDataRowDataSection keeps the shown
        ''' values.
        ''' </summary>
        <SQLDBXMLStore.clsClassDescriptorAttribut(SQLDBXMLStore.enTableNames.ComparerElement)> _
        Public Class clsComparerElement
            Implements SQLDBXMLStore.ISerializationInterface
            Implements ICloneable

            Public Sub New()

            End Sub

            Public Sub New(ByVal strPCParameterGroupName As String, ByVal oPCParameterCommon As ObjectData.clsPCParamCommon, _
                           ByVal lstFWParameterGenericPC_Src As List(Of ObjectData.clsFirmwareParameterGeneric), ByVal lstFWParameterGenericPC_Tgt As List(Of ObjectData.clsFirmwareParameterGeneric), ByVal oCompareResult As enComparerResult)
                strPCGroupName = strPCParameterGroupName
                _oPCC = oPCParameterCommon

                _lstFWGenericPC_Src = lstFWParameterGenericPC_Src
                _lstFWGenericPC_Tgt = lstFWParameterGenericPC_Tgt
                _oCompareResult = oCompareResult
            End Sub

            <SQLDBXMLStore.clsFieldDescriptor("ID", GetType(Integer), -1, True, SQLDBXMLStore.enTableNames.ComparerElement, True)> _
            Public Property ID() As Integer
                Get
                    Return _intID
                End Get
                Set(value As Integer)
                    _intID = value
                End Set
            End Property

            <SQLDBXMLStore.clsFieldDescriptor("UserSelected", GetType(Boolean), False, False, SQLDBXMLStore.enTableNames.ComparerElement, False)> _
            Public Property UserSelected() As Boolean
                Get
                    Return _bUserSelected
                End Get
                Set(value As Boolean)
                    _bUserSelected = value
                End Set
            End Property

            <SQLDBXMLStore.clsFieldDescriptor("PCCommonID", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.ComparerElement, False)> _
            Public Property PCCommonID() As Integer
                Get
                    ' Elements without a definition object return the stored ID instead.
                    If (PCParamCommon IsNot Nothing) Then
                        Return PCParamCommon.ID
                    Else
                        Return intPCCommonID
                    End If
                End Get
                Set(value As Integer)
                    intPCCommonID = value
                End Set
            End Property

            <SQLDBXMLStore.clsFieldDescriptor("PCGroupName", GetType(String), "", False, SQLDBXMLStore.enTableNames.ComparerElement, False)> _
            Public Property PCGroupName() As String
                Get
                    Return strPCGroupName
                End Get
                Set(value As String)
                    strPCGroupName = value
                End Set
            End Property

            Public Property PCParamCommon() As ObjectData.clsPCParamCommon
                Get
                    Return _oPCC
                End Get
                Set(value As ObjectData.clsPCParamCommon)
                    _oPCC = value
                End Set
            End Property

            Public Property UseStoredDataRowDataSection() As Boolean
                Get
                    Return bUseStoredDataRowDataSection
                End Get
                Set(value As Boolean)
                    bUseStoredDataRowDataSection = value
                End Set
            End Property

            Public Property EDGVDataRowDataSection() As String()
                Get
                    Return _starEDGVRowDataSection
                End Get
                Set(value As String())
                    _starEDGVRowDataSection = value
                End Set
            End Property

            Public Property FWParamGenericPC_Src_List() As List(Of ObjectData.clsFirmwareParameterGeneric)
                Get
                    Return _lstFWGenericPC_Src
                End Get
                Set(value As List(Of ObjectData.clsFirmwareParameterGeneric))
                    _lstFWGenericPC_Src = value
                End Set
            End Property

            Public Property FWParamGenericPC_Tgt_List() As List(Of ObjectData.clsFirmwareParameterGeneric)
                Get
                    Return _lstFWGenericPC_Tgt
                End Get
                Set(value As List(Of ObjectData.clsFirmwareParameterGeneric))
                    _lstFWGenericPC_Tgt = value
                End Set
            End Property

            <SQLDBXMLStore.clsFieldDescriptor("CompareResultValue", GetType(Integer), 0, False, SQLDBXMLStore.enTableNames.ComparerElement, False)> _
            Public Property CompareResultValue() As Integer
                Get
                    Return _oCompareResult
                End Get
                Set(value As Integer)
                    ' Integer view of the verdict for storage; the cast accepts any integer.
                    If (_oCompareResult <> value) Then
                        _oCompareResult = CType(value, enComparerResult)
                    End If
                End Set
            End Property

            Public ReadOnly Property CompareResult() As enComparerResult
                Get
                    Return _oCompareResult
                End Get
            End Property

            Private _intID As Integer = -1
            Private _oPCC As ObjectData.clsPCParamCommon
            Private intPCCommonID As Integer = -1
            Private _lstFWGenericPC_Src As List(Of ObjectData.clsFirmwareParameterGeneric) = New List(Of ObjectData.clsFirmwareParameterGeneric)
            Private _lstFWGenericPC_Tgt As List(Of ObjectData.clsFirmwareParameterGeneric) = New List(Of ObjectData.clsFirmwareParameterGeneric)
            Private _oCompareResult As enComparerResult = enComparerResult.Equal
            Private strPCGroupName As String = ""
            Private _bUserSelected As Boolean = False

            Private bUseStoredDataRowDataSection As Boolean = False
            Private _starEDGVRowDataSection As String()

            ''' <summary>
            ''' Writes the shown values with their positions, then each source and target firmware
            ''' parameter object with its current array sizes, and hands the text to
            ''' getXmlStringFromObject as extra content. EDGVDataRowDataSection must be set, which
            ''' getEDGVRowExtended does when it reads the elements.
            ''' </summary>
            Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
                Dim strEDGVRowDataSection As String = String.Empty
                strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("EDGVDataRowDataSection")
                Dim iPosition As Integer = 0
                For Each oSrcValue As String In Me.EDGVDataRowDataSection
                    Dim strAttibutes As String = " Counter=" + Chr(34) + iPosition.ToString + Chr(34)
                    ' Values are escaped for XML before going into an attribute.
                    strAttibutes += " Value=""" + SQLDBXMLStore.clsXmlHelper.checkAndReplaceXMLEntities(oSrcValue) + Chr(34) + " "

                    strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("EDGVDataRowDataElement", strAttibutes)
                    strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getClosingTag("EDGVDataRowDataElement")

                    iPosition += 1
                Next
                strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getClosingTag("EDGVDataRowDataSection")

                strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("Source")
                Dim intCount As Integer = 0
                For Each oFWParamGeneric As ObjectData.clsFirmwareParameterGeneric In FWParamGenericPC_Src_List
                    ' Each object's current array sizes go into attributes next to its own XML.
                    Dim strAttribute As String = " Counter=" + Chr(34) + intCount.ToString + Chr(34) + " ArraySize=" + Chr(34) + oFWParamGeneric.Current_ArraySize.ToString + Chr(34) _
                        + " ArraySize_X=" + Chr(34) + oFWParamGeneric.Current_ArraySize_X.ToString + Chr(34) _
                        + " ArraySize_Y=" + Chr(34) + oFWParamGeneric.Current_ArraySize_Y.ToString + Chr(34) + " "
                    strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("ComparerElementData", strAttribute)
                    strEDGVRowDataSection += oFWParamGeneric.toXML
                    strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getClosingTag("ComparerElementData")
                    intCount += 1
                Next
                strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getClosingTag("Source")

                strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("Target")
                Dim intCount2 As Integer = 0
                For Each oFWParamGeneric2 As ObjectData.clsFirmwareParameterGeneric In FWParamGenericPC_Tgt_List
                    Dim strAttribute As String = " Counter=" + Chr(34) + intCount2.ToString + Chr(34) + " ArraySize=" + Chr(34) + oFWParamGeneric2.Current_ArraySize.ToString + Chr(34) _
                        + " ArraySize_X=" + Chr(34) + oFWParamGeneric2.Current_ArraySize_X.ToString + Chr(34) _
                        + " ArraySize_Y=" + Chr(34) + oFWParamGeneric2.Current_ArraySize_Y.ToString + Chr(34) + " "
                    strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("ComparerElementData", strAttribute)
                    strEDGVRowDataSection += oFWParamGeneric2.toXML
                    strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getClosingTag("ComparerElementData")
                    intCount2 += 1
                Next
                strEDGVRowDataSection += SQLDBXMLStore.clsXmlHelper.getClosingTag("Target")

                Return SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, strEDGVRowDataSection, True, True)
            End Function

            Public Function Clone() As Object Implements System.ICloneable.Clone
                ' Shallow copy: the lists and the definition are shared by both objects.
                Return Me.MemberwiseClone
            End Function
        End Class
#End Region

    End Class
End Namespace
