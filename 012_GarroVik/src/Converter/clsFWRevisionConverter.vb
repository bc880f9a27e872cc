Imports System.Windows.Forms
Imports System.ComponentModel

Imports Garrovik.Tools.Logging

Namespace Converter
    ''' <summary>
    ''' Copies parameter values of a source firmware revision into a target revision. It works
    ''' either along a firmware interlock chain, with one parameter set per firmware, or pairwise
    ''' over several parameter set collections.
    ''' </summary>
    Public Class clsFWRevisionConverter
        Private _oSourceFirmwareRev As ObjectData.clsFirmware
        Private _oTargetFirmwareRev As ObjectData.clsFirmware
        Private bDesignMode As Boolean = False
        Private _SessionData As ObjectData.ISessionData

        ''' <summary>
        ''' Source and target firmware stay unset here. Both must be assigned before convert,
        ''' because SourceFirmware and TargetFirmware read their fields without a null check.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ObjectData.ISessionData)
            ' constructor to be used from DataBaseAccess
            SessionData = oSessionData
        End Sub

        Public Sub New(ByVal oSessionData As ObjectData.ISessionData, oSourceFWRevision As ObjectData.clsFirmware)
            Me.New(oSessionData)
            _oSourceFirmwareRev = oSourceFWRevision
        End Sub

        Public Sub New(ByVal oSessionData As ObjectData.ISessionData, oSourceFWRevision As ObjectData.clsFirmware, oTargetFWRevision As ObjectData.clsFirmware)
            Me.New(oSessionData)
            _oSourceFirmwareRev = oSourceFWRevision
            _oTargetFirmwareRev = oTargetFWRevision
        End Sub


#Region "Properties"
        <Browsable(False)>
        Protected ReadOnly Property DesignMode() As Boolean
            Get
                Return bDesignMode
            End Get
        End Property

        Protected Property SessionData() As ObjectData.ISessionData
            Get
                Return _SessionData
            End Get
            Set(ByVal value As ObjectData.ISessionData)
                _SessionData = value
            End Set
        End Property

        Public Property SourceFirmware As ObjectData.clsFirmware
            Get
                ' Returns the source's interlock endpoint, or the source itself when it has no
                ' endpoint, as TargetFirmware does.
                If _oSourceFirmwareRev.FWInterlockEndpoint IsNot Nothing Then
                    Return _oSourceFirmwareRev.FWInterlockEndpoint
                Else
                    Return _oSourceFirmwareRev
                End If
            End Get
            Set(value As ObjectData.clsFirmware)
                _oSourceFirmwareRev = value
            End Set
        End Property

        Public Property TargetFirmware() As ObjectData.clsFirmware
            Get
                ' ensure that TargetFirmware is always the endpoint of a FWInterlock linkage
                If _oTargetFirmwareRev.FWInterlockEndpoint IsNot Nothing Then
                    Return _oTargetFirmwareRev.FWInterlockEndpoint
                Else
                    Return _oTargetFirmwareRev
                End If
            End Get
            Set(ByVal value As ObjectData.clsFirmware)
                ' Stores the firmware as given. The getter resolves the interlock endpoint on
                ' every read, while convertFWInterlock writes into the first parameter set of this
                ' stored firmware.
                _oTargetFirmwareRev = value
            End Set
        End Property


#End Region

        Public Function convert(ByVal oController As ObjectData.IPSCreator, ByVal oTargetFirmwareRev As ObjectData.clsFirmware) As Boolean
            ' Sets the field directly, so the stored target is exactly the passed firmware and
            ' TargetFirmware then resolves its endpoint.
            Me._oTargetFirmwareRev = oTargetFirmwareRev
            Return Me.convert(oController)
        End Function

        ''' <summary>
        ''' Picks the path from the target's structure type. For an interlock target the source
        ''' endpoint must hold at least one parameter set; otherwise False is returned and nothing
        ''' is changed.
        ''' </summary>
        Public Function convert(ByVal oController As ObjectData.IPSCreator) As Boolean
            If TargetFirmware.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock Then
                If SourceFirmware.FWInterlockEndpoint.ActiveParameterSetCollection Is Nothing OrElse SourceFirmware.FWInterlockEndpoint.ActiveParameterSetCollection.ParameterSetCount = 0 Then
                    Return False
                Else
                    Dim res As Boolean = True
                    Dim oFWBase As Boolean = False
                    ' Conversion starts at the newest layer and walks back through
                    ' FWInterlockPrecursor, so every layer down to and including the base is
                    ' visited once.
                    Dim oCurrentTargetFWRev = TargetFirmware.FWInterlockEndpoint
                    Do
                        res = convertFWInterlock(oController, oCurrentTargetFWRev)
                        If res Then
                            ' The base is converted before the loop ends. The chain must reach a
                            ' firmware with IsFWInterlockBase set; a failed layer stops the walk
                            ' and its False is returned.
                            If Not oCurrentTargetFWRev.IsFWInterlockBase Then oCurrentTargetFWRev = oCurrentTargetFWRev.FWInterlockPrecursor Else oFWBase = True
                        Else
                            ' break
                            Exit Do
                        End If
                    Loop Until oFWBase
                    Return res
                End If

            Else
                Return convertMultiPSC(oController)
            End If
        End Function
        ''' <summary>
        ''' Each interlock layer holds a single parameter set. The source is always the first set of
        ''' the source endpoint. Values are written into the first set of the stored target
        ''' firmware, and the current layer's set is passed as the input layer that receives the
        ''' collected lists.
        ''' </summary>
        Public Function convertFWInterlock(ByVal oController As ObjectData.IPSCreator, ByVal oCurrentTargetFW As ObjectData.clsFirmware) As Boolean
            ' converting the firmware interlock target fw, each FW element has only one parameter set
            Dim bRes = False
            If oCurrentTargetFW.ActiveParameterSetCollection IsNot Nothing AndAlso oCurrentTargetFW.ActiveParameterSetCollection IsNot Nothing Then
                Dim oSourcePS As ObjectData.clsParameterSet = SourceFirmware.FWInterlockEndpoint.ActiveParameterSetCollection.ParameterSetList(0)
                Dim oInputLayerCurrentTargetPS As ObjectData.clsParameterSet = oCurrentTargetFW.ActiveParameterSetCollection.ParameterSetList(0)
                Dim oTargetPS As ObjectData.clsParameterSet = Me._oTargetFirmwareRev.ActiveParameterSetCollection.ParameterSetList(0)
                bRes = convertPS(oController, oSourcePS, SourceFirmware.FWInterlockEndpoint, oTargetPS, oInputLayerCurrentTargetPS, oCurrentTargetFW)
            End If
            Return bRes
        End Function

        ''' <summary>
        ''' Pairs parameter set collections by index. If either side is empty, False is returned
        ''' without changing anything.
        ''' </summary>
        Public Function convertMultiPSC(ByVal oController As ObjectData.IPSCreator) As Boolean
            ' convert parameters of previous FW revision to target FW revision
            Dim bRes = False
            If Me.TargetFirmware.ParameterSetCollectionCount > 0 And Me.SourceFirmware.ParameterSetCollectionCount > 0 Then
                bRes = True
                ' set the version of the first PSC in the targetFW to the firmware
                Me.TargetFirmware.ActualBuildNr = Me.TargetFirmware.ParameterSetCollectionList(0).BuildNr
                ' The source firmware is changed too: its ActualBuildNr is overwritten with the
                ' build number of its first collection.
                Me.SourceFirmware.ActualBuildNr = Me.SourceFirmware.ParameterSetCollectionList(0).BuildNr
                For i As Integer = 0 To Me.TargetFirmware.ParameterSetCollectionList.Count - 1
                    ' Target collections beyond the source count keep their values and are only
                    ' logged; surplus source collections are ignored. Neither case changes the
                    ' result.
                    If Me.SourceFirmware.ParameterSetCollectionList.Count - 1 >= i Then
                        ' And, not AndAlso, so every pair is converted even after one has failed.
                        bRes = bRes And convertPSC(oController, Me.SourceFirmware.ParameterSetCollectionList(i), Me.TargetFirmware.ParameterSetCollectionList(i))
                    Else
                        clsHandledExceptionReport.logLog(Of Garrovik.Logging.clsLog)("clsFWRevisionConverter -> convertMultiPSC: Different PSC count of _oTargetFirmwareRev and _oSourceFirmwareRev")
                    End If
                Next
            End If
            Return bRes
        End Function

        ''' <summary>
        ''' Pairs parameter sets by index like convertMultiPSC. Name, tooltip, group, stick mask,
        ''' handset and metadata are taken over before the values.
        ''' </summary>
        Private Function convertPSC(ByVal oController As ObjectData.IPSCreator, ByVal oSourcePSC As ObjectData.clsParameterSetCollection, oTargetPSC As ObjectData.clsParameterSetCollection) As Boolean
            Dim bRes As Boolean = False
            If oSourcePSC.ParameterSetCount > 0 And oTargetPSC.ParameterSetCount > 0 Then
                bRes = True
                Dim oTargetPS As ObjectData.clsParameterSet
                Dim oSourcePS As ObjectData.clsParameterSet
                Dim oSourceFW As ObjectData.clsFirmware
                Dim oTargetFW As ObjectData.clsFirmware

                For i As Integer = 0 To oTargetPSC.ParameterSetList.Count - 1
                    If oSourcePSC.ParameterSetList.Count - 1 >= i Then
                        oTargetPS = oTargetPSC.ParameterSetList(i)
                        oSourcePS = oSourcePSC.ParameterSetList(i)
                        oTargetPS.Name = oSourcePS.Name
                        oTargetPS.ToolTip = oSourcePS.ToolTip
                        oTargetPS.PSGroupNumber = oSourcePS.PSGroupNumber
                        oTargetPS.UserStickMask = oSourcePS.UserStickMask
                        oTargetPS.Handset = oSourcePS.Handset
                        oTargetPS.Metadata.MetadataList = oSourcePS.Metadata.MetadataList
                        ' Firmware is looked up per parameter set by its own FK_FirmwareID, not
                        ' taken from SourceFirmware or TargetFirmware.
                        oSourceFW = SessionData.getFirmware(oSourcePS.FK_FirmwareID, True)
                        oTargetFW = SessionData.getFirmware(oTargetPS.FK_FirmwareID, True)

                        ' The target set is passed as its own input layer, so the removal pass and
                        ' the list reset in convertPS run for every set here.
                        bRes = bRes And convertPS(oController, oSourcePS, oSourceFW, oTargetPS, oTargetPS, oTargetFW)
                    Else
                        clsHandledExceptionReport.logLog(Of Garrovik.Logging.clsLog)("clsFWRevisionConverter -> convertPSC: Different PS count of oTargetPS and oSourcePS")
                    End If
                Next
            End If
            Return bRes
        End Function

        ''' <summary>
        ''' For every parameter of the target set, finds the matching source parameter, maps array
        ''' cells, copies values within the target's absolute limits and collects parameters to add,
        ''' review or remove. Local parameters are never converted or listed. Type and limit
        ''' problems go to the lists and do not change the result; bRes stays True on every path
        ''' that returns. Dynamic limits are applied after all values are written, and their changes
        ''' are added to the review list.
        ''' </summary>
        Private Function convertPS(ByVal oController As ObjectData.IPSCreator, ByVal oSourcePSInputLayer As ObjectData.clsParameterSet, ByVal oFirmwareInputLayer_Src As ObjectData.clsFirmware,
                                   ByVal oTargetPSInputLayer As ObjectData.clsParameterSet, ByVal oTargetPS As ObjectData.clsParameterSet, ByVal oFirmware_Tgt As ObjectData.clsFirmware) As Boolean
            Dim bRes = True
            Dim oSourcePCFWParameter As ObjectData.clsFirmwareParameterGeneric = Nothing
            Dim oTargetPCFWParameter As ObjectData.clsFirmwareParameterGeneric = Nothing
            Dim olstPCParameterAdd As New Generic.List(Of ObjectData.clsFirmwareParameterGeneric)
            Dim olstPCParameterRemove As New Generic.List(Of ObjectData.clsFirmwareParameterGeneric)
            Dim olstTargetParamChanged As New Generic.List(Of ObjectData.clsFirmwareParameterGeneric)
            Dim olstSourceParamChanged As New Generic.List(Of ObjectData.clsFirmwareParameterGeneric)
            Dim oType_Src As System.Type
            Dim oType_Tgt As System.Type
            Dim oPSD_Src As ObjectData.clsParameterSetDetail
            Dim oPCParamCommon As ObjectData.clsPCParamCommon
            Dim oPCParamCommonTarget As ObjectData.clsPCParamCommon
            Dim oPCParam_Src As ObjectData.clsPCParameterGeneric
            Dim oPCParam_Tgt As ObjectData.clsPCParameterGeneric
            ' Array indices are 1-based: the last valid index equals the array size, which is why
            ' the clamping below uses the size itself.
            Dim iSrcIndex As Integer = 1
            Dim iSrcIndex_x As Integer = 1
            Dim iSrcIndex_y As Integer = 1
            Dim oFW_Src As ObjectData.clsFirmware
            Dim oPS_Src As ObjectData.clsParameterSet

            ' Used as given for a non-interlock source; an interlock source replaces both per
            ' parameter during the chain walk.
            oFW_Src = oFirmwareInputLayer_Src
            oPS_Src = oSourcePSInputLayer

            ' Pumps pending window messages once per parameter set to keep the UI responsive;
            ' event handlers can run at this point.
            Windows.Forms.Application.DoEvents()
            Dim bArraySizeMismatch As Boolean
            For Each oPCFWParam As ObjectData.clsFirmwareParameterGeneric In oTargetPS.getHashtableOfPC_FWParameterGeneric.Values         ' find all FW parameter that are not yet part of the param object
                                                                                                                                          ' the source PS is searched including all precursor FW interlock firmwares
                                                                                                                                          ' source PS could be more recent as target PS, 
                                                                                                                                          ' in this case a previous parameter version needs to be used for the conversion

                If oFirmwareInputLayer_Src.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock Then
                    ' ensure that the last firmware version in the INTERLOCK_FW_Table supporting this parameter is used
                    Dim bFWBase As Boolean = False
                    ' Walks from the source endpoint towards the base, and the newest layer
                    ' holding the parameter wins. oFW_Src records that layer so its array sizes
                    ' are used. If no layer has the parameter, oSourcePCFWParameter ends as
                    ' Nothing.
                    Dim oCurrentFW = oFirmwareInputLayer_Src
                    Do
                        oPS_Src = oCurrentFW.ActiveParameterSetCollection.ParameterSetList(0)
                        oSourcePCFWParameter = oPS_Src.get_PC_FWParameterGenericHT(oPCFWParam.PCParameterCommonID)
                        If oSourcePCFWParameter IsNot Nothing Then
                            oFW_Src = oCurrentFW
                            Exit Do
                        Else
                            If Not oCurrentFW.IsFWInterlockBase Then oCurrentFW = oCurrentFW.FWInterlockPrecursor Else bFWBase = True
                        End If
                    Loop Until bFWBase
                Else
                    oSourcePCFWParameter = oPS_Src.get_PC_FWParameterGenericHT(oPCFWParam.PCParameterCommonID)
                End If

                ' Looked up before the source check because the not-found branch also needs to
                ' know whether the target is local.
                oPCParamCommonTarget = SessionData.getPCParameterCommonHT(oPCFWParam.PCParameterCommonID)
                ' Reset per parameter so no index or mismatch state carries over from the previous
                ' one.
                iSrcIndex = 1
                iSrcIndex_x = 1
                iSrcIndex_y = 1
                bArraySizeMismatch = False
                If oSourcePCFWParameter IsNot Nothing Then
                    ' skip Local parameters
                    oPCParamCommon = SessionData.getPCParameterCommonHT(oSourcePCFWParameter.PCParameterCommonID)
                    ' Or evaluates both sides; a local parameter on either side is skipped
                    ' entirely, neither converted nor listed.
                    If oPCParamCommon.IsLocalParameter Or oPCParamCommonTarget.IsLocalParameter Then
                        Continue For
                    Else
                        ' test if PCParameterCommonID does match
                        If oPCParamCommon.ID = oPCParamCommonTarget.ID Then
                            ' Source array sizes come from the layer where the parameter was
                            ' found, target sizes from the target firmware.
                            oPCParam_Src = oFW_Src.getPCParameterGenericFromPCCommonHT(oPCParamCommon, True, False)
                            oPCParam_Tgt = oFirmware_Tgt.getPCParameterGenericFromPCCommonHT(oPCParamCommonTarget, True, False)

                            ' One detail per array cell; each target cell reads one source cell.
                            For Each oPSD_Tgt As ObjectData.clsParameterSetDetail In oPCFWParam.ParameterSetDetailList3D
                                ' set default converterflag to false; if a specific target value does not exist in source parameter set the value is taken form the SPL
                                ' and the converter flag is set. see handling below
                                Dim bConverterFlag As Boolean = False
                                oType_Tgt = oPSD_Tgt.PCValueType

                                ' refined handling of array expansion
                                If oPCParam_Src.ArraySize = oPCParam_Tgt.ArraySize And oPCParam_Src.ArraySize_X = oPCParam_Tgt.ArraySize_X And oPCParam_Src.ArraySize_Y = oPCParam_Tgt.ArraySize_Y Then
                                    ' source and traget SPL have equal array structure
                                    iSrcIndex = oPSD_Tgt.ArrayIndex
                                    iSrcIndex_x = oPSD_Tgt.ArrayIndex_X
                                    iSrcIndex_y = oPSD_Tgt.ArrayIndex_Y
                                Else
                                    ' Any differing dimension marks the whole parameter for review
                                    ' after the cell loop, even when every cell maps directly.
                                    bArraySizeMismatch = True
                                    If oPCFWParam.IsMultiDimensional Then
                                        ' 2-Dim arrays have an X & Y dimension
                                        If oPCParam_Src.ArraySize = oPCParam_Tgt.ArraySize And oPCParam_Src.ArraySize_X = oPCParam_Tgt.ArraySize_Y And oPCParam_Src.ArraySize_Y = oPCParam_Tgt.ArraySize_X Then
                                            ' special case: swap source array layout since source and target arrays are defined in swapped axis
                                            iSrcIndex = oPSD_Tgt.ArrayIndex
                                            ' Example: source X=3, Y=4 and target X=4, Y=3; target
                                            ' cell (4, 2) reads source cell (2, 4).
                                            iSrcIndex_x = oPSD_Tgt.ArrayIndex_Y
                                            iSrcIndex_y = oPSD_Tgt.ArrayIndex_X
                                        Else
                                            iSrcIndex = oPSD_Tgt.ArrayIndex
                                            iSrcIndex_x = oPSD_Tgt.ArrayIndex_X
                                            iSrcIndex_y = oPSD_Tgt.ArrayIndex_Y
                                            ' Each axis is clamped on its own to the last source
                                            ' index; for example, target X=6 on a source with X=4
                                            ' reads X=4.
                                            If oPSD_Tgt.ArrayIndex > oPCParam_Src.ArraySize Then
                                                iSrcIndex = oPCParam_Src.ArraySize
                                                bConverterFlag = True
                                            End If
                                            If oPSD_Tgt.ArrayIndex_X > oPCParam_Src.ArraySize_X Then
                                                iSrcIndex_x = oPCParam_Src.ArraySize_X
                                                bConverterFlag = True
                                            End If
                                            If oPSD_Tgt.ArrayIndex_Y > oPCParam_Src.ArraySize_Y Then
                                                iSrcIndex_y = oPCParam_Src.ArraySize_Y
                                                bConverterFlag = True
                                            End If
                                        End If
                                    Else
                                        ' One-Dim arrays have only a single dimensional (usually X-axis)
                                        iSrcIndex = oPSD_Tgt.ArrayIndex
                                        ' Only a longer target needs clamping. Example: source
                                        ' size 6, target size 10; target cells 7 to 10 all repeat
                                        ' source cell 6.
                                        If oPCParam_Tgt.ArraySize > oPCParam_Src.ArraySize Then
                                            If oPSD_Tgt.ArrayIndex > oPCParam_Src.ArraySize Then
                                                iSrcIndex = oPCParam_Src.ArraySize
                                                bConverterFlag = True
                                            End If
                                        Else
                                            iSrcIndex = oPSD_Tgt.ArrayIndex
                                        End If
                                        ' A one-dimensional parameter always reads X and Y index
                                        ' 1.
                                        iSrcIndex_x = 1
                                        iSrcIndex_y = 1
                                    End If
                                End If
                                If True Or bConverterFlag = False Then
                                    ' converter flag check temporarily removed for OS compatible version control
                                    ' convert only if source and target parameter are of the same type
                                    oPSD_Src = oSourcePCFWParameter.getParametersetDetail(iSrcIndex, iSrcIndex_x, iSrcIndex_y)
                                    oType_Src = oPSD_Src.PCValueType
                                    ' Is compares the exact value type; a changed type puts the
                                    ' parameter in the add list instead of copying.
                                    If oType_Tgt Is oType_Src Then
                                        ' When exactly one side has a list of values, the value is
                                        ' not copied and the pair is only listed for review; the
                                        ' target keeps its own value.
                                        If oPCParam_Tgt.HasListOfValues Xor oPCParam_Src.HasListOfValues Then
                                            ' check if one of the parameter has a ListOfValues and the other not
                                            ' add the param to the list of parameter where the type has changed -> user action required
                                            If Not olstSourceParamChanged.Contains(oSourcePCFWParameter) Then olstSourceParamChanged.Add(oSourcePCFWParameter)
                                            If Not olstTargetParamChanged.Contains(oPCFWParam) Then olstTargetParamChanged.Add(oPCFWParam)
                                        ElseIf oPCParam_Tgt.HasListOfValues And oPCParam_Src.HasListOfValues And Not oPCParam_Tgt.isValueDefinedInListOfValue(oPSD_Src, oType_Src) Then
                                            ' the source value is not defined in the list of values
                                            If Not olstSourceParamChanged.Contains(oSourcePCFWParameter) Then olstSourceParamChanged.Add(oSourcePCFWParameter)
                                            ' A source value missing from the target's list of
                                            ' values is likewise not copied.
                                            If Not olstTargetParamChanged.Contains(oPCFWParam) Then olstTargetParamChanged.Add(oPCFWParam)
                                        ElseIf oType_Tgt Is GetType(Boolean) Then
                                            ' convert the value
                                            oPSD_Tgt.PCValueBool = oPSD_Src.PCValueBool
                                        ElseIf oType_Tgt Is GetType(Byte) Then
                                            ' check of absolute Min and Max limits
                                            Try
                                                ' Min and max both 0 means no limits are defined, so
                                                ' the value is copied as is; a real range of exactly
                                                ' 0 to 0 cannot be expressed.
                                                If oPCParam_Tgt.AbsoluteMinValue = 0 And oPCParam_Tgt.AbsoluteMaxValue = 0 Then
                                                    oPSD_Tgt.PCValueByte = oPSD_Src.PCValueByte
                                                Else
                                                    ' Out-of-range values are clamped to the nearer
                                                    ' limit and the pair is listed for review. Example:
                                                    ' limits 10 to 200 with source 250 gives 200.
                                                    If oPSD_Src.PCValueByte > oPCParam_Tgt.AbsoluteMaxValue Then
                                                        oPSD_Tgt.PCValueByte = CUInt(oPCParam_Tgt.AbsoluteMaxValue)
                                                        ' add the parameter to the list that needs more consideration (user action etc.)
                                                        If Not olstSourceParamChanged.Contains(oSourcePCFWParameter) Then olstSourceParamChanged.Add(oSourcePCFWParameter)
                                                        If Not olstTargetParamChanged.Contains(oPCFWParam) Then olstTargetParamChanged.Add(oPCFWParam)
                                                    ElseIf oPSD_Src.PCValueByte < oPCParam_Tgt.AbsoluteMinValue Then
                                                        oPSD_Tgt.PCValueByte = CUInt(oPCParam_Tgt.AbsoluteMinValue)
                                                        ' add the parameter to the list that needs more consideration (user action etc.)
                                                        If Not olstSourceParamChanged.Contains(oSourcePCFWParameter) Then olstSourceParamChanged.Add(oSourcePCFWParameter)
                                                        If Not olstTargetParamChanged.Contains(oPCFWParam) Then olstTargetParamChanged.Add(oPCFWParam)
                                                    Else
                                                        oPSD_Tgt.PCValueByte = oPSD_Src.PCValueByte
                                                    End If
                                                End If
                                            Catch ex As Exception
                                                ' add the parameter to the list that needs more consideration (user action etc.)
                                                If Not olstSourceParamChanged.Contains(oSourcePCFWParameter) Then olstSourceParamChanged.Add(oSourcePCFWParameter)
                                                ' Any exception while limiting the value lists the
                                                ' pair for review instead of ending the conversion.
                                                If Not olstTargetParamChanged.Contains(oPCFWParam) Then olstTargetParamChanged.Add(oPCFWParam)
                                            End Try
                                        ElseIf oType_Tgt Is GetType(Decimal) Then
                                            If oPCParam_Tgt.AbsoluteMinValue = 0 And oPCParam_Tgt.AbsoluteMaxValue = 0 Then
                                                ' if max-min-values are not defined convert the value
                                                oPSD_Tgt.PCValueDec = oPSD_Src.PCValueDec
                                            ElseIf oPSD_Src.PCValueDec > oPCParam_Tgt.AbsoluteMaxValue Then
                                                If Not (oPCParam_Tgt.AbsoluteMinValue = 0 And oPCParam_Tgt.AbsoluteMaxValue = 0) Then
                                                    oPSD_Tgt.PCValueDec = oPCParam_Tgt.AbsoluteMaxValue
                                                    ' add the parameter to the list that needs more consideration (user action etc.)
                                                    If Not olstSourceParamChanged.Contains(oSourcePCFWParameter) Then olstSourceParamChanged.Add(oSourcePCFWParameter)
                                                    If Not olstTargetParamChanged.Contains(oPCFWParam) Then olstTargetParamChanged.Add(oPCFWParam)
                                                End If
                                            ElseIf oPSD_Src.PCValueDec < oPCParam_Tgt.AbsoluteMinValue Then
                                                If Not (oPCParam_Tgt.AbsoluteMinValue = 0 And oPCParam_Tgt.AbsoluteMaxValue = 0) Then oPSD_Tgt.PCValueDec = oPCParam_Tgt.AbsoluteMinValue
                                                ' add the parameter to the list that needs more consideration (user action etc.)
                                                If Not olstSourceParamChanged.Contains(oSourcePCFWParameter) Then olstSourceParamChanged.Add(oSourcePCFWParameter)
                                                If Not olstTargetParamChanged.Contains(oPCFWParam) Then olstTargetParamChanged.Add(oPCFWParam)
                                            Else
                                                oPSD_Tgt.PCValueDec = oPSD_Src.PCValueDec
                                            End If
                                        Else
                                            ' Other value types copy all three value fields. The
                                            ' Byte field is copied without a limit check, and a
                                            ' clamped Decimal here is not listed for review.
                                            oPSD_Tgt.PCValueBool = oPSD_Src.PCValueBool
                                            oPSD_Tgt.PCValueByte = oPSD_Src.PCValueByte
                                            If oPCParam_Tgt.AbsoluteMinValue = 0 And oPCParam_Tgt.AbsoluteMaxValue = 0 Then
                                                ' if max-min-values are not defined convert the value
                                                oPSD_Tgt.PCValueDec = oPSD_Src.PCValueDec
                                            ElseIf oPSD_Src.PCValueDec > oPCParam_Tgt.AbsoluteMaxValue Then
                                                If Not (oPCParam_Tgt.AbsoluteMinValue = 0 And oPCParam_Tgt.AbsoluteMaxValue = 0) Then oPSD_Tgt.PCValueDec = oPCParam_Tgt.AbsoluteMaxValue
                                            ElseIf oPSD_Src.PCValueDec < oPCParam_Tgt.AbsoluteMinValue Then
                                                If Not (oPCParam_Tgt.AbsoluteMinValue = 0 And oPCParam_Tgt.AbsoluteMaxValue = 0) Then oPSD_Tgt.PCValueDec = oPCParam_Tgt.AbsoluteMinValue
                                            Else
                                                oPSD_Tgt.PCValueDec = oPSD_Src.PCValueDec
                                            End If
                                        End If
                                    Else
                                        ' add the parameter to the list which will just be added to the target FW Parameterset
                                        If Not olstPCParameterAdd.Contains(oPCFWParam) Then olstPCParameterAdd.Add(oPCFWParam)
                                    End If
                                End If
                            Next
                            ' Added once per parameter, after all its cells, so the lists hold it
                            ' only once.
                            If bArraySizeMismatch Then
                                bArraySizeMismatch = False
                                If Not olstSourceParamChanged.Contains(oSourcePCFWParameter) Then olstSourceParamChanged.Add(oSourcePCFWParameter)
                                If Not olstTargetParamChanged.Contains(oPCFWParam) Then olstTargetParamChanged.Add(oPCFWParam)
                            End If
                        Else
                            ' the PCParameterCommon differs from the source to target PS
                            '   then simply add the parameter to the list which will just be added to the target FW Parameterset 
                            olstPCParameterAdd.Add(oPCFWParam)
                        End If  ' oPCParamCommon.ID = oPCParamCommonTarget.ID
                    End If  ' Local Parameter
                ElseIf Not oPCParamCommonTarget.IsLocalParameter Then
                    ' this PCparameter is not defined inside of the source PS -> then add the parameter to the list which will just be added to the target FW Parameterset 
                    olstPCParameterAdd.Add(oPCFWParam)
                End If
            Next
            ' call boundary checking of all parameter after the conversion and add those parameter to the list of changed parameter that have limits limited
            olstTargetParamChanged.AddRange(oController.checkAndSetDynamicLimits(oFirmware_Tgt,
                                                                                 oTargetPS,
                                                                                 True,
                                                                                 Nothing))

            ' In the multi-collection path this is true for every set. In the interlock path it is
            ' true only for the layer whose set is the stored target set, so removals are
            ' collected once.
            If oTargetPSInputLayer Is oTargetPS Then
                ' !! Only do the part possibly removing parameters (because of default values new to a parameter set) once per parameter set
                ' !! In a FW interlock ParameterSet encapsulation, only remove the parameter that are not default values in any precrsor parameter set
                ' check if all generic parameter of the source ps are defined in the target fw and if not add it to the list of removed paramaters
                For Each oPCFWParam As ObjectData.clsFirmwareParameterGeneric In oSourcePSInputLayer.getHashtableOfPC_FWParameterGeneric.Values
                    ' A source parameter counts as present if any target layer down to the base
                    ' holds it.
                    If oFirmware_Tgt.ParameterStructureTypeEn = ObjectData.enParameterStructureType.FWInterlock Then
                        Dim bFWBase As Boolean = False
                        Dim oCurrentFW = oFirmware_Tgt
                        Do
                            oTargetPCFWParameter = oCurrentFW.ActiveParameterSetCollection.ParameterSetList(0).get_PC_FWParameterGenericHT(oPCFWParam.PCParameterCommonID)
                            If oTargetPCFWParameter IsNot Nothing Then
                                Exit Do
                            Else
                                If Not oCurrentFW.IsFWInterlockBase Then oCurrentFW = oCurrentFW.FWInterlockPrecursor Else bFWBase = True
                            End If
                        Loop Until bFWBase
                    Else
                        oTargetPCFWParameter = oTargetPSInputLayer.get_PC_FWParameterGenericHT(oPCFWParam.PCParameterCommonID)
                    End If
                    If oTargetPCFWParameter Is Nothing Then
                        '   then add the parameter to the list which will just be removed
                        oPCParamCommon = SessionData.getPCParameterCommonHT(oPCFWParam.PCParameterCommonID)
                        ' Parameters without a common entry and local parameters are never offered
                        ' for removal.
                        If oPCParamCommon IsNot Nothing AndAlso Not oPCParamCommon.IsLocalParameter Then
                            ' if not part of the parameter set dsiplay the list to the user to get a confirmation for removal 
                            olstPCParameterRemove.Add(oPCFWParam)
                        End If
                    End If
                Next
            End If
            ' The lists are only replaced here. On other calls new entries are appended to the
            ' lists already on the input-layer sets, so those lists must exist beforehand.
            If oTargetPSInputLayer Is oTargetPS Then
                ' !! Only do the part initializing the List of Parameter changed, removed, added (because of default values new to a parameter set, in case that common PSC and PS are allowed) for only once per parameter set
                ' !! In a FW interlock ParameterSet encapsulation, only addd all parameter of each PCParamCommon only once, for the PCParamCommon with only default values in any precrsor parameter set
                oTargetPSInputLayer.PC_FWParameterGenericsAdd = New Generic.List(Of ObjectData.clsFirmwareParameterGeneric)
                ' The source set is changed as well: its remove and changed lists from any earlier
                ' conversion are dropped.
                oSourcePSInputLayer.PC_FWParameterGenericsRemove = New Generic.List(Of ObjectData.clsFirmwareParameterGeneric)
                oTargetPSInputLayer.PC_FWParameterGenericsChanged = New Generic.List(Of ObjectData.clsFirmwareParameterGeneric)
                oSourcePSInputLayer.PC_FWParameterGenericsChanged = New Generic.List(Of ObjectData.clsFirmwareParameterGeneric)
            End If
            oTargetPSInputLayer.PC_FWParameterGenericsAdd.AddRange(olstPCParameterAdd)
            oSourcePSInputLayer.PC_FWParameterGenericsRemove.AddRange(olstPCParameterRemove)
            oTargetPSInputLayer.PC_FWParameterGenericsChanged.AddRange(olstTargetParamChanged)
            oSourcePSInputLayer.PC_FWParameterGenericsChanged.AddRange(olstSourceParamChanged)
            ' Links the source set to the target input layer after the lists are filled.
            oTargetPSInputLayer.setConvertSourceParameterSet(oSourcePSInputLayer)
            Return bRes
        End Function



    End Class
End Namespace
