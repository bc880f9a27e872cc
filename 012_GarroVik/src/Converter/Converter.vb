' Converts the parameter sets of a source firmware revision into those of a target revision,
' copying values parameter by parameter and recording which parameters were added, removed or
' changed. clsFWRevisionConverter.convert chooses the path. For an interlock target it walks from
' the target endpoint down its precursor chain to the base, converting the source endpoint's first
' parameter set into each layer's first set. For other targets it pairs collections and sets by
' index. Both paths end in convertPS, which matches parameters by common ID, remaps array indices
' when shapes differ, clamps values to target limits and stores the result lists on the parameter
' sets. clsConversionFormula is a persisted formula record that splits its limitation string
' lazily into one triple per source parameter, and clsSampleEventArguments carries one string for
' events.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports GarroVik.Utilities
Imports GarroVik.ObjectData
Imports GarroVik.ObjectData.enParameterStructureType


Namespace Converter
    ''' <summary>
    ''' Holds one source and one target revision. Both must be stored before convert runs, because
    ''' the SourceFirmware and TargetFirmware getters dereference the stored fields and raise
    ''' NullReferenceException when they are Nothing.
    ''' </summary>
    Public Class clsFWRevisionConverter
        ''' <summary>
        ''' These raw fields can differ from what the public properties return, since the getters
        ''' redirect to an interlock endpoint. convertFWInterlock reads _oTargetFirmwareRev directly
        ''' to get the revision as it was stored.
        ''' </summary>
        Private _oSourceFirmwareRev As clsFirmware
        Private _oTargetFirmwareRev As clsFirmware


        ''' <summary>
        ''' Every other constructor chains here, so SessionData is always set. It is needed to
        ''' resolve firmware by ID and parameter definitions by common ID.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ISessionData)
            MyBase.new()
            Me.SessionData = oSessionData
        End Sub


        ''' <summary>
        ''' Leaves the target empty. It must be supplied later, either through TargetFirmware or
        ''' through the two-argument convert overload.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ISessionData, ByVal oSourceFWRevision As clsFirmware)
            Me.New(oSessionData)
            Me._oSourceFirmwareRev = oSourceFWRevision
        End Sub

        Public Sub New(ByVal oSessionData As ISessionData, ByVal oSourceFWRevision As clsFirmware,
                       ByVal oTargetFWRevision As clsFirmware)
            Me.New(oSessionData)
            Me._oSourceFirmwareRev = oSourceFWRevision
            Me._oTargetFirmwareRev = oTargetFWRevision
        End Sub

#Region "Constructor"

#End Region

#Region "Attributes"

        Private bDesignMode As Boolean = False

        <System.ComponentModel.Browsable(False)>
        Protected ReadOnly Property DesignMode As Boolean
            Get
                Return bDesignMode
            End Get
        End Property

        ''' <summary>
        ''' The session is the lookup source for firmware revisions (getFirmware) and for common
        ''' parameter definitions (getPCParameterCommonHT) throughout the conversion.
        ''' </summary>
        Protected Property SessionData As ISessionData

#End Region


#Region "Properties"

        ''' <summary>
        ''' The setter stores the revision exactly as given. Only the getter applies the endpoint
        ''' redirection, so reading the property back can return a different object than the one
        ''' assigned.
        ''' </summary>
        Public Property SourceFirmware As clsFirmware
            Get
                ' Returns the endpoint of the stored source revision when it has one, and the
                ' revision itself otherwise.
                If Not Me._oSourceFirmwareRev.FWInterlockEndpoint Is Nothing Then
                    Return Me._oSourceFirmwareRev.FWInterlockEndpoint
                Else
                    Return Me._oSourceFirmwareRev
                End If
            End Get
            Set(value As clsFirmware)
                Me._oSourceFirmwareRev = value
            End Set
        End Property


        ''' <summary>
        ''' Redirects to the interlock endpoint the same way SourceFirmware does. convert's
        ''' interlock branch starts its layer walk from that endpoint.
        ''' </summary>
        Public Property TargetFirmware As clsFirmware
            Get
                If Not Me._oTargetFirmwareRev.FWInterlockEndpoint Is Nothing Then
                    Return Me._oTargetFirmwareRev.FWInterlockEndpoint
                Else
                    Return Me._oTargetFirmwareRev
                End If
            End Get
            Set(value As clsFirmware)
                Me._oTargetFirmwareRev = value
            End Set
        End Property

#End Region

#Region "Functions"

        ''' <summary>
        '''  Kick off the conversion for ALL ParameterSets + ParameterSetCollection by using the Converter defined in the Database
        ''' </summary>
        ''' <param name="oController"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function convert(ByVal oController As IPSCreator, ByVal oTargetFirmwareRev As clsFirmware) As Boolean
            ' Overwrites any target passed to the constructor before running the normal
            ' conversion, so the object keeps this target for later calls.
            Me._oTargetFirmwareRev = oTargetFirmwareRev
            Return Me.convert(oController)
        End Function


        ''' <summary>
        '''  Kick off the conversion for ALL ParameterSets + ParameterSetCollection by using the Converter defined above
        ''' </summary>
        ''' <param name="oController"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function convert(ByVal oController As IPSCreator) As Boolean

            ' For an interlock target, the source endpoint must have an active collection with at
            ' least one set. Otherwise the method returns False and the target is left untouched.
            If Me.TargetFirmware.ParameterStructureTypeEn = FWInterlock Then
                If Me.SourceFirmware.FWInterlockEndpoint.ActiveParameterSetCollection Is Nothing OrElse
                   Me.SourceFirmware.FWInterlockEndpoint.ActiveParameterSetCollection.ParameterSetCount = 0 Then
                    Return False
                End If

                Dim blnConvertFWInterlockOK As Boolean = True
                Dim [continue] As Boolean = False
                ' Walks from the target endpoint toward the base and stops at the first layer
                ' whose conversion returns False. Example: endpoint E has precursor P, and P is
                ' the base. convertFWInterlock runs for E and then for P, and the loop ends after
                ' P with True.
                Dim oCurrentTargetFW As clsFirmware = Me.TargetFirmware.FWInterlockEndpoint
                Do
                    blnConvertFWInterlockOK = convertFWInterlock(oController, oCurrentTargetFW)
                    If blnConvertFWInterlockOK = False Then
                        Exit Do
                    End If

                    If Not oCurrentTargetFW.IsFWInterlockBase Then
                        oCurrentTargetFW = oCurrentTargetFW.FWInterlockPrecursor
                    Else
                        [continue] = True
                    End If
                Loop Until [continue] = True
                Return blnConvertFWInterlockOK
            Else
                ' Non-interlock targets are converted collection by collection, paired by list
                ' index.
                Return Me.convertMultiPSC(oController)
            End If
        End Function

        ''' <summary>
        ''' Converts the first set of the source endpoint into the first set of oCurrentTargetFW. It
        ''' returns False when that layer has no active collection, which ends the loop in convert.
        ''' The input-layer argument is the first set of the raw stored target. So convertPS resets
        ''' the result lists and runs its removal pass only for a layer whose first set is that same
        ''' object, and every other layer appends its findings to those lists.
        ''' </summary>
        Public Function convertFWInterlock(ByVal oController As IPSCreator, ByVal oCurrentTargetFW As clsFirmware) As Boolean
            Dim blnSuccess As Boolean = False

            If oCurrentTargetFW.ActiveParameterSetCollection IsNot Nothing AndAlso
               oCurrentTargetFW.ActiveParameterSetCollection IsNot Nothing Then
                Dim oSourcePS As clsParameterSet = Me.SourceFirmware.FWInterlockEndpoint.ActiveParameterSetCollection.ParameterSetList(0)
                Dim oTargetPS_CurrentFW As clsParameterSet = oCurrentTargetFW.ActiveParameterSetCollection.ParameterSetList(0)
                Dim oCompareTargetPS_CurrentFW As clsParameterSet = Me._oTargetFirmwareRev.ActiveParameterSetCollection.ParameterSetList(0)
                blnSuccess = Me.convertPS(oController, oSourcePS, Me.SourceFirmware.FWInterlockEndpoint,
                                         oCompareTargetPS_CurrentFW, oTargetPS_CurrentFW, oCurrentTargetFW)
            End If
            Return blnSuccess
        End Function

        ''' <summary>
        ''' Starting Conversion for ogf specific ParameterSet
        ''' </summary>
        ''' <param name="oController"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function convertMultiPSC(ByVal oController As IPSCreator) As Boolean
            ' Needs at least one collection on each side. It takes ActualBuildNr on both revisions
            ' from their first collection. The result is the And of every paired collection's
            ' conversion.
            Dim blnSuccess As Boolean = False

            If Me.TargetFirmware.ParameterSetCollectionCount > 0 And
                Me.SourceFirmware.ParameterSetCollectionCount > 0 Then

                blnSuccess = True
                Me.TargetFirmware.ActualBuildNr = Me.TargetFirmware.ParameterSetCollectionList(0).BuildNr
                Me.SourceFirmware.ActualBuildNr = Me.SourceFirmware.ParameterSetCollectionList(0).BuildNr

                ' Pairs collections by index. Example: target has 3 collections and source has 2.
                ' Pairs 0 and 1 are converted, index 2 is only logged, and any surplus source
                ' collections are never visited.
                For iCounter As Integer = 0 To Me.TargetFirmware.ParameterSetCollectionList.Count - 1
                    If Me.SourceFirmware.ParameterSetCollectionList.Count - 1 >= iCounter Then
                        ' Now convert all containing ParameterSets via the defined converter
                        blnSuccess = blnSuccess And
                            convertPSC(oController, Me.SourceFirmware.ParameterSetCollectionList(iCounter),
                                       Me.TargetFirmware.ParameterSetCollectionList(iCounter))
                    Else
                        ' Logging does not clear blnSuccess, so a count mismatch alone still lets
                        ' the method return True.
                        Tools.Logging.clsHandledExceptionReport.logLog(Of GarroVik.Logging.clsLog)("clsFWRevisionConverter -> convertMultiPSC: Different PSC count of _oTargetFirmwareRev and _oSourceFirmwareRev")
                    End If
                Next iCounter
            End If

            Return blnSuccess
        End Function


        ''' <summary>
        ''' Pairs the sets of two collections by index. For each pair it copies the descriptive
        ''' fields (name, tooltip, group number, stick mask, handset, metadata) and then converts
        ''' the parameter values. Surplus target sets are logged, and surplus source sets are
        ''' ignored.
        ''' </summary>
        Private Function convertPSC(ByVal oController As IPSCreator,
                                    ByVal oSourcePSC As clsParameterSetCollection, ByVal oTargetPSC As clsParameterSetCollection) As Boolean
            Dim blnSuccess As Boolean = False

            ' Both collections must contain sets. Otherwise the method returns False without
            ' touching either side.
            If oSourcePSC.ParameterSetCount > 0 And oTargetPSC.ParameterSetCount > 0 Then
                blnSuccess = True

                Dim iCount As Integer = oTargetPSC.ParameterSetList.Count - 1
                Dim oTargetPS As clsParameterSet
                Dim oSourcePS As clsParameterSet
                For i As Integer = 0 To iCount
                    If oSourcePSC.ParameterSetList.Count - 1 >= i Then
                        oTargetPS = oTargetPSC.ParameterSetList(i)
                        oSourcePS = oSourcePSC.ParameterSetList(i)

                        oTargetPS.Name = oSourcePS.Name
                        oTargetPS.ToolTip = oSourcePS.ToolTip

                        oTargetPS.PSGroupNumber = oSourcePS.PSGroupNumber

                        oTargetPS.UserStickMask = oSourcePS.UserStickMask

                        oTargetPS.Handset = oSourcePS.Handset

                        oTargetPS.Metadata.MetadataList = oSourcePS.Metadata.MetadataList

                        ' Each set is resolved through its own FK_FirmwareID, so array sizes and
                        ' limits come from that set's revision rather than from the converter's
                        ' stored source and target.
                        Dim oFirmware_Src As clsFirmware = Me.SessionData.getFirmware(oSourcePS.FK_FirmwareID, True)
                        Dim oFirmware_Tgt As clsFirmware = Me.SessionData.getFirmware(oTargetPS.FK_FirmwareID, True)

                        ' The target set is passed twice so that convertPS treats it as its own
                        ' input layer. That resets its result lists and runs the removal pass for
                        ' every pair.
                        blnSuccess = blnSuccess And
                                convertPS(oController, oSourcePS, oFirmware_Src,
                                          oTargetPS, oTargetPS, oFirmware_Tgt)
                    Else
                        Tools.Logging.clsHandledExceptionReport.logLog(Of GarroVik.Logging.clsLog)("clsFWRevisionConverter -> convertPSC: Different PS count of oTargetPS and oSourcePS")
                    End If
                Next i
            End If
            Return blnSuccess
        End Function


        ''' <summary>
        '''  Convert a ParameterSet by comparing the current ParameterSets of the given Firmware
        '''  and searching for the configured Converter in the Database
        ''' </summary>
        ''' <param name="oTargetPSInputLayer">Has to contain the previous Target ParameterSet,
        '''                                    in which the Source ParameterSet will be converted into </param>
        ''' <returns></returns>
        ''' <remarks>Target ParameterSet will be converted into target Firmware</remarks>
        Private Function convertPS(ByVal oController As IPSCreator,
                                    ByVal oSourcePSInputLayer As clsParameterSet, ByVal oFirmwareInputLayer_Src As clsFirmware,
                                    ByVal oTargetPSInputLayer As clsParameterSet, ByVal oTargetPS As clsParameterSet, ByVal oFirmware_Tgt As clsFirmware) As Boolean
            ' Nothing below assigns False, so the method returns True whenever it runs to the end.
            ' Adjusted or unmatched parameters are reported only through the four result lists.
            Dim blnSuccess As Boolean = True

            Dim oParamGenericSrc As clsFirmwareParameterGeneric = Nothing
            Dim oParamGenericTgt As clsFirmwareParameterGeneric = Nothing
            ' Target parameters that have no usable source counterpart, either missing or of a
            ' different value type, end up here and later in PC_FWParameterGenericsAdd.
            Dim addPCParameterCollection As New Generic.List(Of clsFirmwareParameterGeneric)
            ' Source parameters that no target layer defines end up here and later in
            ' PC_FWParameterGenericsRemove.
            Dim removePCParameterCollection As New Generic.List(Of clsFirmwareParameterGeneric)
            ' Target parameters whose values were clamped, reshaped or rejected by a value list.
            ' The same parameters are tracked on the source side in the next list.
            Dim changedPCParameterCollectionTarget As New Generic.List(Of clsFirmwareParameterGeneric)
            Dim changedPCParameterCollectionSource As New Generic.List(Of clsFirmwareParameterGeneric)
            Dim type_Tgt As Type
            Dim type_Src As Type
            Dim oPSDetailSource As clsParameterSetDetail
            Dim oPCSrcCommon As clsPCParamCommon
            Dim oPCTgtCommon As clsPCParamCommon
            Dim oPSSrcParamGenericTgt As clsPCParameterGeneric
            Dim oPSTgtParamGenericTgt As clsPCParameterGeneric

            ' Array indices are 1-based here. They are reset to 1 for each parameter, and clamping
            ' uses a size as the largest valid index.
            Dim i_Tgt As Integer = 1
            Dim j_Tgt As Integer = 1
            Dim k_Tgt As Integer = 1
            ' Tracks the source layer where the current target parameter was found. It is not
            ' reset between parameters, so the next parameter's branch test reads the layer left
            ' by the previous search.
            Dim oCurrentSrcFirmware As clsFirmware = oFirmwareInputLayer_Src
            Dim oSourcePS As clsParameterSet = oSourcePSInputLayer

            ' Pumps pending Windows Forms messages once per parameter set, so the UI stays
            ' responsive during long conversions.
            Application.DoEvents()


            ' to keep track of the Parameters, which are plausible with the given Type and within the correct Value-Range
            For Each oParamGeneric_Target As clsFirmwareParameterGeneric In oTargetPS.getHashtableOfPC_FWParameterGeneric.Values
                '----------------------------- Begin Source ------------------------------
                If oCurrentSrcFirmware.ParameterStructureTypeEn = FWInterlock Then
                    Dim [continue] As Boolean = False
                    Dim oCurrentFirmware As clsFirmware = oFirmwareInputLayer_Src
                    ' Example: input layer E has precursor P, which is the base. A parameter
                    ' present only in P misses in E, is found in P, and oCurrentSrcFirmware
                    ' becomes P. A parameter present in no layer leaves oParamGenericSrc as
                    ' Nothing once the base is reached.
                    Do
                        oSourcePS = oCurrentFirmware.ActiveParameterSetCollection.ParameterSetList(0)
                        ' Each target parameter is searched from the input layer down, and
                        ' oCurrentSrcFirmware keeps the layer where it was found. The removal
                        ' pass after the main loop walks the input source set.
                        oParamGenericSrc = oSourcePS.get_PC_FWParameterGenericHT(oParamGeneric_Target.PCParameterCommonID)
                        If oParamGenericSrc IsNot Nothing Then
                            oCurrentSrcFirmware = oCurrentFirmware
                            Exit Do
                        End If

                        If Not oCurrentFirmware.IsFWInterlockBase Then
                            oCurrentFirmware = oCurrentFirmware.FWInterlockPrecursor
                        Else
                            [continue] = True
                        End If
                    Loop Until [continue] = True
                Else
                    ' Without interlock layering, the source parameter is looked up in oSourcePS
                    ' only, by the target parameter's common ID.
                    oParamGenericSrc = oSourcePS.get_PC_FWParameterGenericHT(oParamGeneric_Target.PCParameterCommonID)
                End If

                ' The target definition is needed both in the matched branch and in the unmatched
                ' branch, where local parameters are kept out of the add list.
                oPCTgtCommon = Me.SessionData.getPCParameterCommonHT(oParamGeneric_Target.PCParameterCommonID)
                i_Tgt = 1
                j_Tgt = 1
                k_Tgt = 1
                Dim flagForArraySizeDimensionChange As Boolean = False

                ' A source counterpart exists. Values are copied element by element unless a local
                ' flag, a differing definition or a type mismatch sends the parameter elsewhere.
                If oParamGenericSrc IsNot Nothing Then '--> ParameterGeneric was found = same paramter was also in
                    oPCSrcCommon = Me.SessionData.getPCParameterCommonHT(oParamGenericSrc.PCParameterCommonID)




                    ' Local parameters on either side are skipped completely. They land in none of
                    ' the result lists and keep their target values.
                    If oPCSrcCommon.IsLocalParameter Or oPCTgtCommon.IsLocalParameter Then
                        Continue For
                    End If

                    ' When the two definitions differ, the target parameter goes to the add list
                    ' in the Else branch below, without any value copy.
                    If oPCSrcCommon.ID = oPCTgtCommon.ID Then
                        ' The firmware-level definitions supply the array sizes, value lists and
                        ' absolute limits used below. The source definition comes from the layer
                        ' where the parameter was found.
                        oPSSrcParamGenericTgt = oCurrentSrcFirmware.getPCParameterGenericFromPCCommonHT(oPCSrcCommon, True,
                                                                                                        False)
                        oPSTgtParamGenericTgt = oFirmware_Tgt.getPCParameterGenericFromPCCommonHT(oPCTgtCommon, True, False)

                        For Each oPSDetailTarget As clsParameterSetDetail In oParamGeneric_Target.ParameterSetDetailList3D
                            Dim ArraySizeOver As Boolean = False
                            type_Tgt = oPSDetailTarget.PCValueType
                            ' When the shapes are identical, each target element reads the source
                            ' element at the same index.
                            If oPSSrcParamGenericTgt.ArraySize = oPSTgtParamGenericTgt.ArraySize And
                                oPSSrcParamGenericTgt.ArraySize_X = oPSTgtParamGenericTgt.ArraySize_X And
                                oPSSrcParamGenericTgt.ArraySize_Y = oPSTgtParamGenericTgt.ArraySize_Y Then
                                '----------------------------- End Source ------------------------------
                                i_Tgt = oPSDetailTarget.ArrayIndex
                                j_Tgt = oPSDetailTarget.ArrayIndex_X
                                k_Tgt = oPSDetailTarget.ArrayIndex_Y
                            Else
                                ' A differing shape marks the whole parameter as changed after the
                                ' element loop, even if every individual value is copied
                                ' unaltered.
                                flagForArraySizeDimensionChange = True
                                If oParamGeneric_Target.IsMultiDimensional Then
                                    ' Detects X and Y dimensions swapped between the revisions and
                                    ' swaps the indices to match. Example: source X=4, Y=2 and
                                    ' target X=2, Y=4. Target element (X=2, Y=3) reads source
                                    ' element (X=3, Y=2).
                                    If oPSSrcParamGenericTgt.ArraySize = oPSTgtParamGenericTgt.ArraySize And
                                        oPSSrcParamGenericTgt.ArraySize_X = oPSTgtParamGenericTgt.ArraySize_Y And
                                        oPSSrcParamGenericTgt.ArraySize_Y = oPSTgtParamGenericTgt.ArraySize_X Then
                                        '----------------------------- End Source ------------------------------
                                        i_Tgt = oPSDetailTarget.ArrayIndex
                                        j_Tgt = oPSDetailTarget.ArrayIndex_Y
                                        k_Tgt = oPSDetailTarget.ArrayIndex_X
                                    Else
                                        ' For any other reshaping, each index is clamped to the
                                        ' source size. Example: source ArraySize_X is 3 and target
                                        ' is 5. Target X indices 4 and 5 both read source X=3,
                                        ' while X=1 to 3 map directly.
                                        i_Tgt = oPSDetailTarget.ArrayIndex
                                        j_Tgt = oPSDetailTarget.ArrayIndex_X
                                        k_Tgt = oPSDetailTarget.ArrayIndex_Y

                                        If oPSDetailTarget.ArrayIndex > oPSSrcParamGenericTgt.ArraySize Then
                                            i_Tgt = oPSSrcParamGenericTgt.ArraySize
                                            ArraySizeOver = True
                                        End If
                                        If oPSDetailTarget.ArrayIndex_X > oPSSrcParamGenericTgt.ArraySize_X Then
                                            j_Tgt = oPSSrcParamGenericTgt.ArraySize_X
                                            ArraySizeOver = True
                                        End If
                                        If oPSDetailTarget.ArrayIndex_Y > oPSSrcParamGenericTgt.ArraySize_Y Then
                                            k_Tgt = oPSSrcParamGenericTgt.ArraySize_Y
                                            ArraySizeOver = True
                                        End If
                                    End If
                                Else
                                    ' Only ArraySize counts for one-dimensional parameters.
                                    ' Example: target size 8 and source size 5. Target elements 6
                                    ' to 8 all read source element 5. When the target is smaller,
                                    ' indices map unchanged.
                                    i_Tgt = oPSDetailTarget.ArrayIndex
                                    If oPSTgtParamGenericTgt.ArraySize > oPSSrcParamGenericTgt.ArraySize Then
                                        If oPSDetailTarget.ArrayIndex > oPSSrcParamGenericTgt.ArraySize Then
                                            i_Tgt = oPSSrcParamGenericTgt.ArraySize
                                            ArraySizeOver = True
                                        End If
                                    Else
                                        i_Tgt = oPSDetailTarget.ArrayIndex
                                    End If
                                    j_Tgt = 1
                                    k_Tgt = 1
                                End If
                            End If

                            If (True Or Not ArraySizeOver) Then
                                '----------------------------- End Source ------------------------------
                                oPSDetailSource = oParamGenericSrc.getParametersetDetail(i_Tgt, j_Tgt, k_Tgt)
                                type_Src = oPSDetailSource.PCValueType

                                If type_Tgt Is type_Src Then
                                    ' Um die Werte in den korrekten Bereich zu bringen (unabhängig vom Source-Wert)
                                    If oPSTgtParamGenericTgt.HasListOfValues <> oPSSrcParamGenericTgt.HasListOfValues Then
                                        If Not changedPCParameterCollectionTarget.Contains(oParamGeneric_Target) Then
                                            changedPCParameterCollectionTarget.Add(oParamGeneric_Target)
                                        End If
                                        If Not changedPCParameterCollectionSource.Contains(oParamGenericSrc) Then
                                            changedPCParameterCollectionSource.Add(oParamGenericSrc)
                                        End If

                                    ElseIf oPSTgtParamGenericTgt.HasListOfValues And
                                            oPSSrcParamGenericTgt.HasListOfValues And
                                            Not oPSTgtParamGenericTgt.isValueDefinedInListOfValue(oPSDetailSource, type_Src) Then
                                        ' Reached when both sides have value lists but the source
                                        ' value is not among the target's allowed values. The
                                        ' target element keeps its value and the parameter is
                                        ' marked changed.
                                        If Not changedPCParameterCollectionTarget.Contains(oParamGeneric_Target) Then
                                            changedPCParameterCollectionTarget.Add(oParamGeneric_Target)
                                        End If
                                        If Not changedPCParameterCollectionSource.Contains(oParamGenericSrc) Then
                                            changedPCParameterCollectionSource.Add(oParamGenericSrc)
                                        End If

                                    ElseIf type_Tgt Is GetType(Boolean) Then
                                        ' Boolean values are copied without any range check.
                                        oPSDetailTarget.PCValueBool = oPSDetailSource.PCValueBool

                                    ElseIf type_Tgt Is GetType(Byte) Then
                                        ' Any exception in this block, such as an
                                        ' OverflowException from Convert.ToUInt32 on a negative
                                        ' limit, is caught. The target element keeps its current
                                        ' value and the parameter is marked changed.
                                        Try
                                            ' Limits of 0 and 0 mean the target has no range, so
                                            ' the value is copied as is. Example: with limits 10
                                            ' to 200, a source value of 250 becomes 200, 5 becomes
                                            ' 10 (both marked changed), and 50 is copied.
                                            If oPSTgtParamGenericTgt.AbsoluteMinValue = 0 And
                                               oPSTgtParamGenericTgt.AbsoluteMaxValue = 0 Then
                                                oPSDetailTarget.PCValueByte = oPSDetailSource.PCValueByte
                                            ElseIf (oPSDetailSource.PCValueByte > oPSTgtParamGenericTgt.AbsoluteMaxValue) Then
                                                oPSDetailTarget.PCValueByte = System.Convert.ToUInt32(oPSTgtParamGenericTgt.AbsoluteMaxValue)
                                                If Not changedPCParameterCollectionTarget.Contains(
                                                        oParamGeneric_Target) Then
                                                    changedPCParameterCollectionTarget.Add(
                                                        oParamGeneric_Target)
                                                End If
                                                If Not changedPCParameterCollectionSource.Contains(
                                                        oParamGenericSrc) Then
                                                    changedPCParameterCollectionSource.Add(
                                                        oParamGenericSrc)
                                                End If

                                            ElseIf (oPSDetailSource.PCValueByte < oPSTgtParamGenericTgt.AbsoluteMinValue) Then

                                                oPSDetailTarget.PCValueByte = System.Convert.ToUInt32(oPSTgtParamGenericTgt.AbsoluteMinValue)
                                                If Not changedPCParameterCollectionTarget.Contains(
                                                        oParamGeneric_Target) Then
                                                    changedPCParameterCollectionTarget.Add(
                                                        oParamGeneric_Target)
                                                End If
                                                If Not changedPCParameterCollectionSource.Contains(
                                                        oParamGenericSrc) Then
                                                    changedPCParameterCollectionSource.Add(
                                                        oParamGenericSrc)
                                                End If
                                            Else
                                                oPSDetailTarget.PCValueByte =
                                                    oPSDetailSource.PCValueByte
                                            End If
                                        Catch ex As Exception
                                            If Not changedPCParameterCollectionTarget.Contains(
                                                    oParamGeneric_Target) Then
                                                changedPCParameterCollectionTarget.Add(oParamGeneric_Target)
                                            End If
                                            If Not changedPCParameterCollectionSource.Contains(
                                                    oParamGenericSrc) Then
                                                changedPCParameterCollectionSource.Add(oParamGenericSrc)
                                            End If
                                        End Try

                                    ElseIf type_Tgt Is GetType(Decimal) Then
                                        ' Follows the same clamping rule as Byte, on decimal
                                        ' values. Example: with limits -5 to 5, a source value of
                                        ' 7.5 becomes 5 and -8 becomes -5, both marked changed,
                                        ' while 2.5 is copied.
                                        If oPSTgtParamGenericTgt.AbsoluteMinValue = 0 And oPSTgtParamGenericTgt.AbsoluteMaxValue = 0 Then
                                            oPSDetailTarget.PCValueDec = oPSDetailSource.PCValueDec

                                        ElseIf (oPSDetailSource.PCValueDec > oPSTgtParamGenericTgt.AbsoluteMaxValue) Then
                                            If Not (oPSTgtParamGenericTgt.AbsoluteMinValue = 0 And oPSTgtParamGenericTgt.AbsoluteMaxValue = 0) Then
                                                oPSDetailTarget.PCValueDec = oPSTgtParamGenericTgt.AbsoluteMaxValue
                                                If Not changedPCParameterCollectionTarget.Contains(oParamGeneric_Target) Then
                                                    changedPCParameterCollectionTarget.Add(oParamGeneric_Target)
                                                End If
                                                If Not changedPCParameterCollectionSource.Contains(oParamGenericSrc) Then
                                                    changedPCParameterCollectionSource.Add(oParamGenericSrc)
                                                End If
                                            End If

                                        ElseIf (oPSDetailSource.PCValueDec < oPSTgtParamGenericTgt.AbsoluteMinValue) Then
                                            If Not (oPSTgtParamGenericTgt.AbsoluteMinValue = 0 And oPSTgtParamGenericTgt.AbsoluteMaxValue = 0) Then
                                                oPSDetailTarget.PCValueDec = oPSTgtParamGenericTgt.AbsoluteMinValue
                                            End If
                                            If Not changedPCParameterCollectionTarget.Contains(oParamGeneric_Target) Then
                                                changedPCParameterCollectionTarget.Add(oParamGeneric_Target)
                                            End If
                                            If Not changedPCParameterCollectionSource.Contains(oParamGenericSrc) Then
                                                changedPCParameterCollectionSource.Add(oParamGenericSrc)
                                            End If
                                        Else
                                            oPSDetailTarget.PCValueDec = oPSDetailSource.PCValueDec
                                        End If
                                    Else
                                        ' For every other value type, the Boolean and Byte fields
                                        ' are copied raw and the decimal field is clamped. Unlike
                                        ' the Byte and Decimal branches, clamping here does not
                                        ' mark the parameter changed.
                                        oPSDetailTarget.PCValueBool = oPSDetailSource.PCValueBool
                                        oPSDetailTarget.PCValueByte = oPSDetailSource.PCValueByte
                                        If oPSTgtParamGenericTgt.AbsoluteMinValue = 0 And oPSTgtParamGenericTgt.AbsoluteMaxValue = 0 Then
                                            oPSDetailTarget.PCValueDec = oPSDetailSource.PCValueDec

                                        ElseIf (oPSDetailSource.PCValueDec > oPSTgtParamGenericTgt.AbsoluteMaxValue) Then
                                            If Not (oPSTgtParamGenericTgt.AbsoluteMinValue = 0 And oPSTgtParamGenericTgt.AbsoluteMaxValue = 0) Then
                                                oPSDetailTarget.PCValueDec = oPSTgtParamGenericTgt.AbsoluteMaxValue
                                            End If
                                        ElseIf (oPSDetailSource.PCValueDec < oPSTgtParamGenericTgt.AbsoluteMinValue) Then
                                            If Not (oPSTgtParamGenericTgt.AbsoluteMinValue = 0 And oPSTgtParamGenericTgt.AbsoluteMaxValue = 0) Then
                                                oPSDetailTarget.PCValueDec = oPSTgtParamGenericTgt.AbsoluteMinValue
                                            End If
                                        Else
                                            oPSDetailTarget.PCValueDec = oPSDetailSource.PCValueDec
                                        End If
                                    End If
                                Else
                                    ' A value-type mismatch on any element puts the target
                                    ' parameter in the add list once. The Contains check prevents
                                    ' a duplicate entry from later elements.
                                    If Not addPCParameterCollection.Contains(oParamGeneric_Target) Then
                                        'Disable request via TFSID 1501 and 1553
                                        '(3D Param fuer andere Firmware nicht weitergeben, übernahme verweigern!)
                                        addPCParameterCollection.Add(oParamGeneric_Target)
                                    End If
                                End If
                            End If
                        Next oPSDetailTarget

                        ' Marks a reshaped parameter as changed once, after all its elements have
                        ' been processed.
                        If flagForArraySizeDimensionChange Then
                            flagForArraySizeDimensionChange = False
                            If Not changedPCParameterCollectionTarget.Contains(oParamGeneric_Target) Then
                                changedPCParameterCollectionTarget.Add(oParamGeneric_Target)
                            End If
                            If Not changedPCParameterCollectionSource.Contains(oParamGenericSrc) Then
                                changedPCParameterCollectionSource.Add(oParamGenericSrc)
                            End If
                        End If
                    Else
                        ' The definitions differ by ID, so the target parameter is treated as new.
                        addPCParameterCollection.Add(oParamGeneric_Target)
                    End If
                Else
                    ' The target parameter is new, with no source counterpart. Local parameters
                    ' are left out of the add list, consistent with the skip above.
                    If Not oPCTgtCommon.IsLocalParameter Then
                        addPCParameterCollection.Add(oParamGeneric_Target)
                    End If
                End If
            Next

            '' Handle dynamic Limits
            changedPCParameterCollectionTarget.AddRange(oController.checkAndSetDynamicLimits(oFirmware_Tgt, oTargetPS, True, Nothing))

            ' The removal pass runs only when the input-layer target is the target set itself,
            ' which is always true from convertPSC. It walks the input source set and looks each
            ' parameter up in the target. A source parameter missing there, or missing in every
            ' target layer for interlock firmware, is queued for removal.
            If oTargetPSInputLayer Is oTargetPS Then
                '' to keep track of the Parameters, which arenot available in the Target-PS (FW->Remove)
                For Each oParamGeneric_Target As clsFirmwareParameterGeneric In oSourcePSInputLayer.getHashtableOfPC_FWParameterGeneric.Values
                    If oFirmware_Tgt.ParameterStructureTypeEn = FWInterlock Then
                        Dim [continue] As Boolean = False
                        Dim oCurrentFirmware As clsFirmware = oFirmware_Tgt

                        ' Searches from oFirmware_Tgt down to the base. A parameter found in any
                        ' precursor layer therefore does not count as removed.
                        Do
                            oParamGenericTgt = oCurrentFirmware.ActiveParameterSetCollection.ParameterSetList(0).
                                               get_PC_FWParameterGenericHT(oParamGeneric_Target.PCParameterCommonID)
                            If oParamGenericTgt IsNot Nothing Then
                                Exit Do
                            End If

                            If Not oCurrentFirmware.IsFWInterlockBase Then
                                oCurrentFirmware = oCurrentFirmware.FWInterlockPrecursor
                            Else
                                [continue] = True
                            End If
                        Loop Until [continue] = True
                    Else
                        oParamGenericTgt = oTargetPS.get_PC_FWParameterGenericHT(oParamGeneric_Target.PCParameterCommonID)
                    End If
                    If oParamGenericTgt Is Nothing Then
                        oPCSrcCommon = Me.SessionData.getPCParameterCommonHT(oParamGeneric_Target.PCParameterCommonID)
                        ' A parameter with no known common definition is not listed, and neither
                        ' is a local one.
                        If Not oPCSrcCommon Is Nothing AndAlso Not oPCSrcCommon.IsLocalParameter Then
                            removePCParameterCollection.Add(oParamGeneric_Target)
                        End If
                    End If
                Next
            End If

            ' The lists are replaced with empty ones only in the same-object case. In every other
            ' call AddRange appends to the existing lists, so they must already exist on both sets
            ' or AddRange raises NullReferenceException. In the interlock walk the endpoint layer
            ' is converted first.
            If oTargetPSInputLayer Is oTargetPS Then
                oTargetPSInputLayer.PC_FWParameterGenericsAdd = New Generic.List(Of clsFirmwareParameterGeneric)
                oSourcePSInputLayer.PC_FWParameterGenericsRemove = New Generic.List(Of clsFirmwareParameterGeneric)
                oTargetPSInputLayer.PC_FWParameterGenericsChanged = New Generic.List(Of clsFirmwareParameterGeneric)
                oSourcePSInputLayer.PC_FWParameterGenericsChanged = New Generic.List(Of clsFirmwareParameterGeneric)
            End If
            oTargetPSInputLayer.PC_FWParameterGenericsAdd.AddRange(addPCParameterCollection)
            oSourcePSInputLayer.PC_FWParameterGenericsRemove.AddRange(removePCParameterCollection)
            oTargetPSInputLayer.PC_FWParameterGenericsChanged.AddRange(changedPCParameterCollectionTarget)
            oSourcePSInputLayer.PC_FWParameterGenericsChanged.AddRange(changedPCParameterCollectionSource)
            ' Links the target input layer to the source set it was converted from, after all
            ' result lists are filled.
            oTargetPSInputLayer.setConvertSourceParameterSet(oSourcePSInputLayer)

            Return blnSuccess
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Guideline for the formulas: (IMPORTANT)
    ''' Add '(*100)' to CrossPoints regarding '3Hz Tilt Trend '
    ''' Add '(/100)' regarding Parameters with DependencyType = enDependencyType.Dynamic and ParameterUnit = enParamUnit.cmGPSSpeed
    ''' </summary>
    ''' 
    <SQLDBXMLStore.clsClassDescriptor(SQLDBXMLStore.enTableNames.ConversionFormula)>
    Public Class clsConversionFormula
        Implements SQLDBXMLStore.ISerializationInterface
        Implements IComparable(Of clsConversionFormula)


#Region "Attributes"

        Private intID As Integer = -1
        Private bUserSelected As Boolean
        Private iPS As Integer = 0
        Private intTargetPCCommonID As Integer = -1
        Private oTargetParameter As clsPCParamCommon
        ''' <summary>
        ''' Set through SourceParameter, which triggers the rule parsing. The number of rules is
        ''' expected to match the number of entries here.
        ''' </summary>
        Private lstSourceParameter As Generic.List(Of clsPCParamCommon)
        Private sFormula As String
        Private sRules3DLimitation As String
        ''' <summary>
        ''' Starts as a zero-length jagged array and is replaced on every parse.
        ''' </summary>
        Private arSeparated3DRulesLimitation(-1)() As String
        ''' <summary>
        ''' Nothing means the rules have not been parsed yet. The two read-only accessors below use
        ''' this as their trigger to parse lazily.
        ''' </summary>
        Private lstRules3DLimitation As Generic.List(Of String()) = Nothing
        Private sDescription As String
        Private iOrder As Integer = -1

#End Region

#Region "Properties"

        <SQLDBXMLStore.clsFieldDescriptor("ID", GetType(Int32), -1, True, SQLDBXMLStore.enTableNames.ConversionFormula, True)>
        Public Property ID As Integer
            Get
                Return intID
            End Get
            Set(value As Integer)
                intID = value
            End Set
        End Property

        <SQLDBXMLStore.clsFieldDescriptor("UserSelected", GetType(Boolean), False, False, SQLDBXMLStore.enTableNames.ConversionFormula, False)>
        Public Property UserSelected As Boolean
            Get
                Return bUserSelected
            End Get
            Set(value As Boolean)
                bUserSelected = value
            End Set
        End Property

        <SQLDBXMLStore.clsFieldDescriptor("Order", GetType(Int32), -1, False, SQLDBXMLStore.enTableNames.ConversionFormula, False)>
        Public Property Order As Integer
            Get
                Return iOrder
            End Get
            Set(value As Integer)
                iOrder = value
            End Set
        End Property


        ''' <summary>
        ''' Persisted under the column name ParameterSet rather than the property name.
        ''' </summary>
        <SQLDBXMLStore.clsFieldDescriptor("ParameterSet", GetType(Int32), 0, False, SQLDBXMLStore.enTableNames.ConversionFormula, False)>
        Public Property ParameterSetCounter As Integer
            Get
                Return iPS
            End Get
            Set(value As Integer)
                iPS = value
            End Set
        End Property

        <SQLDBXMLStore.clsFieldDescriptor("Description", GetType(String), "", False, SQLDBXMLStore.enTableNames.ConversionFormula, False)>
        Public Property Description As String
            Get
                Return sDescription
            End Get
            Set(value As String)
                sDescription = value
            End Set
        End Property

        ''' <summary>
        ''' The getter prefers the ID of an attached TargetParameter object over the stored ID.
        ''' While an object is attached, assigning here changes only the stored ID and not the value
        ''' read back.
        ''' </summary>
        <SQLDBXMLStore.clsFieldDescriptor("TargetPCCommonID", GetType(Int32), -1, False, SQLDBXMLStore.enTableNames.ConversionFormula, False)>
        Public Property TargetParameterPCCommonID As Integer
            Get
                If Not oTargetParameter Is Nothing Then
                    Return Me.oTargetParameter.ID
                Else
                    Return Me.intTargetPCCommonID
                End If
            End Get
            Set(value As Integer)
                intTargetPCCommonID = value
            End Set
        End Property

        Public Property TargetParameter As clsPCParamCommon
            Get
                Return oTargetParameter
            End Get
            Set(value As clsPCParamCommon)
                oTargetParameter = value
            End Set
        End Property

        Public Property SourceParameter As Generic.List(Of clsPCParamCommon)
            Get
                Return lstSourceParameter
            End Get
            Set(value As Generic.List(Of clsPCParamCommon))
                ' Parsing happens immediately because rule splitting depends on the number of
                ' source parameters. With a non-empty limitation string, assigning Nothing here
                ' raises NullReferenceException when Count is read.
                lstSourceParameter = value
                Me.parseRulesLimitation()
            End Set
        End Property

        <SQLDBXMLStore.clsFieldDescriptor("Formula", GetType(String), "", False, SQLDBXMLStore.enTableNames.ConversionFormula, False)>
        Public Property Formula As String
            Get
                Return sFormula
            End Get
            Set(value As String)
                sFormula = value
            End Set
        End Property

        Public ReadOnly Property IsRulesLimitationAvailable As Boolean
            Get
                ' Visual Basic's string equality treats Nothing as equal to "", so an unset
                ' limitation string also counts as unavailable.
                Return Not Me.Rules3DLimitation = ""
            End Get
        End Property

        <SQLDBXMLStore.clsFieldDescriptor("Limitation", GetType(String), "", False, SQLDBXMLStore.enTableNames.ConversionFormula, False)>
        Public Property Rules3DLimitation As String
            Get
                Return sRules3DLimitation
            End Get
            Set(value As String)
                ' Assigning a new string does not reparse. Parsed results from an earlier parse
                ' stay cached until SourceParameter is assigned again.
                sRules3DLimitation = value
            End Set
        End Property

        Public ReadOnly Property SeparatedRulesLimitation As String()()
            Get
                ' Parses on first access. With no rules, the result is two empty arrays rather
                ' than zero entries.
                If Me.lstRules3DLimitation Is Nothing Then
                    Me.parseRulesLimitation()
                End If

                Return Me.arSeparated3DRulesLimitation
            End Get
        End Property

        Public ReadOnly Property RulesLimitationList As Generic.List(Of String())
            Get
                If Me.lstRules3DLimitation Is Nothing Then
                    Me.parseRulesLimitation()
                End If

                Return Me.lstRules3DLimitation
            End Get
        End Property

        ''' <summary>
        ''' Splits the limitation string on ";" into one rule per source parameter, then each rule
        ''' on "|" into exactly three fields. Extra fields are dropped and missing ones become "?".
        ''' Example: "a|b;c" with 2 sources gives {a,b,?} and {c,?,?}. With 3 sources the counts
        ''' differ, so the list stays empty and the array keeps its two empty defaults. With 0
        ''' sources, only a single rule is parsed, and a string such as "a;b" keeps the defaults.
        ''' </summary>
        Private Sub parseRulesLimitation()
            Me.lstRules3DLimitation = New Generic.List(Of String())
            ReDim Me.arSeparated3DRulesLimitation(1)
            Me.arSeparated3DRulesLimitation(0) = New String() {}
            Me.arSeparated3DRulesLimitation(1) = New String() {}

            If Me.IsRulesLimitationAvailable = True Then
                Dim arSeparatedRules() As String = Me.sRules3DLimitation.Split(";")
                If Me.SourceParameter.Count <= 0 OrElse
                   arSeparatedRules.Length = Me.SourceParameter.Count Then
                    If Me.SourceParameter.Count = 0 And arSeparatedRules.Length > 1 Then
                    Else

                        ' At least one slot is always used, so the zero-source case stores its
                        ' single rule at index 0.
                        Dim iCount As Integer = IIf(Me.SourceParameter.Count > 0, Me.SourceParameter.Count, 1)
                        ReDim Me.arSeparated3DRulesLimitation(iCount - 1)
                        For j As Integer = 0 To iCount - 1
                            Dim arSeparatedLimitations(2) As String
                            Dim arSeparatedRule() As String = arSeparatedRules(j).Split("|")
                            ' Example: "x|y|z|w" keeps {x,y,z}. "x|y" becomes {x,y,?}.
                            If arSeparatedRule.Length > 3 Then
                                arSeparatedLimitations = New String() {arSeparatedRule(0), arSeparatedRule(1), arSeparatedRule(2)}
                            ElseIf arSeparatedRule.Length = 3 Then
                                arSeparatedLimitations = arSeparatedRule
                            ElseIf arSeparatedRule.Length = 2 Then
                                arSeparatedLimitations = New String() {arSeparatedRule(0), arSeparatedRule(1), "?"}
                            ElseIf arSeparatedRule.Length = 1 Then
                                arSeparatedLimitations = New String() {arSeparatedRule(0), "?", "?"}
                            Else
                                arSeparatedLimitations = New String(2) {}
                            End If
                            Me.arSeparated3DRulesLimitation(j) = arSeparatedLimitations
                            Me.lstRules3DLimitation.Add(arSeparatedLimitations)
                        Next

                    End If
                End If
            End If
        End Sub

#End Region

#Region "Functions"

        ''' <summary>
        ''' Returns 0 only when both formulas have the same TargetParameter object, the same formula
        ''' and limitation strings, and the same source objects in the same order, compared by
        ''' reference. It never returns a positive value, so it serves as an equality test rather
        ''' than an ordering.
        ''' </summary>
        Public Function CompareTo(ByVal other As clsConversionFormula) As Integer Implements IComparable(Of clsConversionFormula).CompareTo
            If Not Me.TargetParameter Is other.TargetParameter Then
                Return -1
            ElseIf Not Me.Formula = other.Formula Then
                Return -1
            ElseIf Not Me.Rules3DLimitation = other.Rules3DLimitation Then
                Return -1
            ElseIf Not Me.SourceParameter.Count = other.SourceParameter.Count Then
                Return -1
            Else
                For i As Integer = 0 To Me.SourceParameter.Count - 1
                    If Not Me.SourceParameter(i) Is other.SourceParameter(i) Then
                        Return -1
                    End If
                Next
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Serializes the attributed properties through the XML helper, then inserts a
        ''' SourceParameter block before the type's closing tag. Example: sources with IDs 12 and 40
        ''' produce Parameter elements carrying ID="12" and ID="40". Only the IDs are written, and
        ''' SourceParameter must not be Nothing.
        ''' </summary>
        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
            Dim sb As New System.Text.StringBuilder
            sb.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Of clsConversionFormula)(Me, Nothing, Nothing, Nothing, True, False))

            Dim sXmlClosing As String = SQLDBXMLStore.clsXmlHelper.getClosingTagFromObject(Me.GetType)

            Dim sAdditionalXmlBlock As New System.Text.StringBuilder

            sAdditionalXmlBlock.Append(SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("SourceParameter"))
            For Each oParameter As clsPCParamCommon In Me.SourceParameter
                Dim sParameter As String = " ID=""" & oParameter.ID.ToString & """"
                sAdditionalXmlBlock.Append(SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("Parameter", sParameter))
                sAdditionalXmlBlock.Append(SQLDBXMLStore.clsXmlHelper.getClosingTag("Parameter"))
            Next
            sAdditionalXmlBlock.Append(SQLDBXMLStore.clsXmlHelper.getClosingTag("SourceParameter"))


            sb.Append(sAdditionalXmlBlock.ToString)
            sb.Append(sXmlClosing)

            Return sb.ToString
        End Function

#End Region

    End Class

End Namespace

Namespace Utilities

    ''' <summary>
    ''' Event data carrying a single string, which listeners can both read and replace through Data.
    ''' </summary>
    Public Class clsSampleEventArguments
        Inherits EventArgs

        Private m_strData As String

        Public Sub New(ByVal strData As String)
            m_strData = strData
        End Sub

        Public Property Data As String
            Get
                Return m_strData
            End Get
            Set(ByVal value As String)
                m_strData = value
            End Set
        End Property
    End Class
End Namespace
