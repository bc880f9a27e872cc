' Passes controlbox commands from this layer to oCommBase and wraps their per-controlbox outcomes
' in CommTaskFlow objects. Most public methods bind an oCommBase method to a delegate, set up a
' CommTaskControl with SendConnect NONE, and hand both to an ExecuteTaskFlow_* helper. The two
' helpers shown here loop over SelectedControlboxList inside a MulticastCBContainer, add one
' device entry per controlbox to a new flow built from the caller's flow, and keep the last non-OK
' result as the overall result. GetCBIDDataSingleCastRetry has its own loop and, when multicast
' was active, does a second read pass per EEPROM error group. Every public method except
' ReadHasControlboxEEPROMProcessorBugDataFlashNotErasable is marked Synchronized, so those calls
' on one instance run one at a time.
Option Strict On
Imports System.ComponentModel
Imports Communication
Imports ObjectData
Imports Tools
Imports Communication.Base.CB
Imports GarroVik.CommHigh
Imports CommData
Imports GarroVik.Communication.Base.CB
Imports System.Threading
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.DataTypes
Imports System.Runtime.CompilerServices
Imports GarroVik.CBCommunicationDataElement

Namespace CommHigh

    Partial Public MustInherit Class CommAbstract(Of X)
        Implements IDisposable


#Region "Public Commands ICommandLayer"


#Region "Public Get Commands ICommandLayer"

#Region "Public Get Commands for ControlboxData to read"

        ''' <summary>
        ''' Reads CBID data from every selected controlbox in two passes. The first pass reads each
        ''' box once with lstCBIDFilter. If multicast was active, the second pass rereads each box
        ''' once for each EEPROM error group it reported, using that group's IDs as the filter. A
        ''' second-pass list replaces the stored list only when it is longer.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> Private Function GetCBIDDataSingleCastRetry(ByVal bReadOut As Boolean, ByRef dictCBIDData As Dictionary(Of clsConnectedControlboxInfo, List(Of IDataElement)), Optional ByVal bIgnoreSecurity As Boolean = False, Optional lstCBIDFilter As List(Of ECBIDData) = Nothing, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            Dim DefaultErrorCode As enCommunicationErrors = enCommunicationErrors.OK
            ' Starts as OK/None. Each non-OK box result overwrites it, so the overall result is
            ' the last failing box in selection order, not the first one.
            Dim Result As (code As enCommunicationErrors, result As SCommunicationError) = (DefaultErrorCode, New SCommunicationError(ECommunicationError.None))
            ' Holds each box's EEPROM error groups (error code to the IDs that failed with it).
            ' These are kept even when the read failed, and they drive the second pass.
            Dim lstSingleCastResults As New List(Of (cbInfo As clsConnectedControlboxInfo, IDtoEEPROMErrors As Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData))))

            Dim bResultMultiCast As Boolean = False
            Dim lstSelectedControlboxes As List(Of clsConnectedControlboxInfo) = Me.SelectedControlboxList

            ' The caller's dictionary is always replaced, never merged into.
            dictCBIDData = New Dictionary(Of clsConnectedControlboxInfo, List(Of IDataElement))

            ' The new flow starts from flow?.Clone, which is Nothing when no flow was passed. The
            ' caller's variable is only reassigned at the end.
            Dim newFlow As New CommTaskFlow(Of X)(Me.Self, CType(flow?.Clone, CommTaskFlow(Of X)))


            '--------------------------------------------------------------
            '.. multicast
            With New MulticastCBContainer(lstSelectedControlboxes.Select(Function(x) x.Controlbox).ToList)

                ' Captured inside the With block because it decides, after the loop, whether the
                ' retry pass runs at all.
                bResultMultiCast = .MulticastActive

                For Each CurrentControlboxInfo As clsConnectedControlboxInfo In lstSelectedControlboxes

                    '.. cbVersion
                    CurrentControlboxInfo.Controlbox.IsAlive()

                    ' IsAlive is called before the branding check. A box with wrong branding gets
                    ' an empty list and an OK device entry, so it never makes the overall result
                    ' fail.
                    If CurrentControlboxInfo.WrongCBBranding = False Then

                        '.. Filter
                        Dim ListCBIDData As (lstCBIDData As List(Of IDataElement), ControlBoxEEPROMErrors As Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData))) = (New List(Of IDataElement), New Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData)))

                        '.. newFlow
                        Dim ResultTemp As (code As enCommunicationErrors, result As SCommunicationError) = oCommBase.GetCBIDData(CurrentControlboxInfo, (bReadOut, bIgnoreSecurity, lstCBIDFilter), ListCBIDData)
                        ' If the same info occurs twice in the selection, the first read's list is
                        ' kept here. A device entry is still added for every occurrence.
                        If dictCBIDData.ContainsKey(CurrentControlboxInfo) = False Then
                            dictCBIDData.Add(CurrentControlboxInfo, ListCBIDData.lstCBIDData)
                        End If

                        lstSingleCastResults.Add((CurrentControlboxInfo, ListCBIDData.ControlBoxEEPROMErrors))

                        ' The flow records the first-pass list. Replacements made in the second
                        ' pass only reach dictCBIDData, not the flow.
                        newFlow.AddDevice(ResultTemp.code, ResultTemp.result, CurrentControlboxInfo, ListCBIDData.lstCBIDData)

                        '.. Fehler eintragen
                        If ResultTemp.code <> enCommunicationErrors.OK Then
                            Result = ResultTemp
                        End If


                    Else
                        dictCBIDData.Add(CurrentControlboxInfo, New List(Of IDataElement))
                        newFlow.AddDevice(enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.None), CurrentControlboxInfo, New List(Of IDataElement))
                    End If

                Next
            End With


            ' The retry runs only when multicast was active and at least one entry was stored,
            ' including the empty entries for wrongly branded boxes.
            If bResultMultiCast = True Then
                If dictCBIDData?.Count > 0 Then
                    For Each currentresults In lstSingleCastResults
                        Dim CurrentControlboxInfo As clsConnectedControlboxInfo = currentresults.cbInfo

                        If currentresults.IDtoEEPROMErrors IsNot Nothing Then
                            For Each CurrentError In currentresults.IDtoEEPROMErrors
                                ' Groups with PACKET_ERROR_ILLEGAL_ADDRESS are never retried. Each
                                ' other error code triggers one extra read limited to that code's
                                ' ID list.
                                If Not CurrentError.Key = EXCPErrorPacketCode.PACKET_ERROR_ILLEGAL_ADDRESS Then

                                    '.. cbVersion
                                    Dim CurrentControlboxInfoTemp As clsConnectedControlboxInfo = CurrentControlboxInfo
                                    CurrentControlboxInfoTemp.Controlbox.IsAlive()

                                    If CurrentControlboxInfoTemp.WrongCBBranding = False Then

                                        '.. Filter
                                        Dim lstCBIDFilterTemp As List(Of ECBIDData) = CurrentError.Value
                                        ' Each retry gets fresh containers, so lists from earlier
                                        ' groups cannot leak into this read.
                                        Dim ListCBIDDataTemp As (lstCBIDData As List(Of IDataElement), ControlBoxEEPROMErrors As Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData))) = (New List(Of IDataElement), New Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData)))

                                        '.. newFlow
                                        oCommBase.GetCBIDData(CurrentControlboxInfoTemp, (bReadOut, bIgnoreSecurity, lstCBIDFilterTemp), ListCBIDDataTemp)
                                        ' The retry's return code is ignored; only the element
                                        ' count matters. Example: stored list of 3 elements, retry
                                        ' returns 5, so the entry becomes the 5-element list. If
                                        ' the retry returns 3 or fewer, the stored list stays.
                                        If dictCBIDData.ContainsKey(CurrentControlboxInfoTemp) = True Then
                                            If dictCBIDData(CurrentControlboxInfoTemp).Count < ListCBIDDataTemp.lstCBIDData.Count Then
                                                dictCBIDData.Remove(CurrentControlboxInfoTemp)
                                                dictCBIDData.Add(CurrentControlboxInfoTemp, ListCBIDDataTemp.lstCBIDData)
                                            End If
                                        End If

                                    Else
                                        ' A box found wrongly branded during the retry has its
                                        ' entry emptied, even if the first pass returned data.
                                        dictCBIDData(CurrentControlboxInfoTemp) = New List(Of IDataElement)

                                    End If
                                End If
                            Next
                        End If

                    Next
                End If
            End If

            '.. result
            newFlow.OverallResult = Result
            ' The flow is both written back through ByRef and returned, so the caller can use
            ' either.
            flow = newFlow

            Return flow

        End Function

#End Region

        ''' <summary>
        ''' Returns the fault entries per selected controlbox, unsorted.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> Public Function GetFaultEntriesDataUnsorted(ByVal bReadOut As Boolean, ByRef lstFaultEntries As List(Of (ClsConnectedControlboxInfo As clsConnectedControlboxInfo, List(Of IDataElement))), Optional ByVal bIgnoreSecurity As Boolean = False, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            '.. initialize FaultEntryList (preparation ... not relevant for the process)
            lstFaultEntries = New List(Of (clsConnectedControlboxInfo, List(Of IDataElement)))

            ' The delegate gets (bReadOut, bIgnoreSecurity) and fills a list per call.
            ' ExecuteTaskFlow_T_VList fills lstFaultEntries as controlbox/list pairs, and no
            ' sorting is applied here.
            Dim Command As CommandDelegateRead(Of (Boolean, Boolean), List(Of IDataElement)) = AddressOf Me.oCommBase.GetFaultEntriesData
            Dim taskControler As New CommTaskControl

            ' In the helpers shown below, NONE means neither ConnectControlbox nor IsAlive is
            ' called before the command.
            taskControler.SendConnect = CommTaskControl.EConnect.NONE

            flow = ExecuteTaskFlow_T_VList(Command, taskControler, (bReadOut, bIgnoreSecurity), lstFaultEntries, flow)

            Return flow

        End Function

        ''' <summary>
        ''' Returns the fault entries of all selected controlboxes. With multicast support the data is sorted with system time ascending
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> Public Function GetFaultEntriesData(ByVal bReadOut As Boolean, ByRef lstFaultEntries As List(Of IDataElement), Optional ByVal bIgnoreSecurity As Boolean = False, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            ' Receives the grouped controlbox/list pairs, which are then flattened into
            ' lstFaultEntries.
            Dim lstFailedData As New List(Of (ClsConnectedControlboxInfo As clsConnectedControlboxInfo, List(Of IDataElement)))

            '.. initialize FaultEntryList (preparation ... not relevant for the process)
            lstFaultEntries = New List(Of IDataElement)

            Dim Command As CommandDelegateRead(Of (Boolean, Boolean), List(Of IDataElement)) = AddressOf Me.oCommBase.GetFaultEntriesData
            Dim taskControler As New CommTaskControl

            taskControler.SendConnect = CommTaskControl.EConnect.NONE

            flow = ExecuteTaskFlow_T_VList(Command, taskControler, (bReadOut, bIgnoreSecurity), lstFailedData, flow)
            ' SelectMany joins the inner lists in group order. Without the sort below, entries
            ' stay grouped by controlbox.
            lstFaultEntries = lstFailedData.SelectMany(Function(innerList) innerList.Item2).ToList

            If Not SelectedControlboxList Is Nothing Then
                ' One selected box with MultiCastSupport is enough to sort the whole merged list,
                ' including entries from boxes without support. Lists with 0 or 1 entry are left
                ' as they are.
                If SelectedControlboxList.Any(Function(o As clsConnectedControlboxInfo) o.Controlbox.ControlboxVersionInfo.MultiCastSupport) Then
                    If lstFaultEntries?.Count > 1 Then
                        lstFaultEntries.Sort(New clsFaultEntryComparer(New clsSystemTimeComparer, ListSortDirection.Ascending))
                    End If
                End If
            End If

            Return flow

        End Function


        ''' <summary>
        ''' Passes enableDisable unchanged to oCommBase.SendBridgeCommand for each controlbox
        ''' through ExecuteTaskFlow_T_None.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> Public Function SendBridgeCommand(ByVal enableDisable As ControlBoxXCP.ECMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            Dim Command As Func(Of clsConnectedControlboxInfo, ControlBoxXCP.ECMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS, (code As enCommunicationErrors, result As SCommunicationError)) = AddressOf oCommBase.SendBridgeCommand
            Dim taskControler As New CommTaskControl

            taskControler.SendConnect = CommTaskControl.EConnect.NONE

            Return Me.ExecuteTaskFlow_T_None(Command, taskControler, enableDisable, flow)

        End Function

#End Region

#Region "Public Set Commands ICommandLayer"

#Region "Public Download"

        ''' <summary>
        ''' The same byte array is handed to oCommBase.DownloadKeySet for every controlbox through
        ''' ExecuteTaskFlow_T_None.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> Public Function DownloadKeySet(ByVal bArray() As Byte, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            Dim Command As Func(Of clsConnectedControlboxInfo, Byte(), (code As enCommunicationErrors, result As SCommunicationError)) = AddressOf Me.oCommBase.DownloadKeySet
            Dim taskControler As New CommTaskControl

            taskControler.SendConnect = CommTaskControl.EConnect.NONE

            Return Me.ExecuteTaskFlow_T_None(Command, taskControler, bArray, flow)

        End Function

#End Region

#End Region

#End Region

#Region "Bootloader"


        ''' <summary>
        ''' bLinOnly is forwarded to oCommBase.SendEnterROMBootloaderCommand for each controlbox.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> Public Function SendEnterROMBootloaderCommand(ByVal bLinOnly As Boolean, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            Dim Command As Func(Of clsConnectedControlboxInfo, Boolean, (code As enCommunicationErrors, result As SCommunicationError)) = AddressOf Me.oCommBase.SendEnterROMBootloaderCommand
            Dim taskControler As New CommTaskControl

            taskControler.SendConnect = CommTaskControl.EConnect.NONE

            Return Me.ExecuteTaskFlow_T_None(Command, taskControler, bLinOnly, flow)

        End Function

        ''' <summary>
        ''' Runs through ExecuteTaskFlow_None_None, so every selected box is attempted even after a
        ''' failure.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> Public Function SendGotoBootloaderCommand(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            Dim Command As Func(Of clsConnectedControlboxInfo, (code As enCommunicationErrors, result As SCommunicationError)) = AddressOf Me.oCommBase.SendGotoBootloaderCommand
            Dim taskControler As New CommTaskControl

            taskControler.SendConnect = CommTaskControl.EConnect.NONE

            Return Me.ExecuteTaskFlow_None_None(Command, taskControler, flow)

        End Function

        ''' <summary>
        ''' The Finally block runs after the flow has been computed, or after an exception has been
        ''' thrown. When bReconnectAfterFlash is set, it first blocks this thread for the first
        ''' connected box's ReconnectAfterFirmwareFlashTimeoutMin, then always calls ReinitCB.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> Public Function SendKillIDCodeBootloaderCommand(Optional ByVal bReconnectAfterFlash As Boolean = False, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            Try
                Dim Command As Func(Of clsConnectedControlboxInfo, (code As enCommunicationErrors, result As SCommunicationError)) = AddressOf Me.oCommBase.SendKillIDCodeBootloaderCommand
                Dim taskControler As New CommTaskControl

                taskControler.SendConnect = CommTaskControl.EConnect.NONE

                Return Me.ExecuteTaskFlow_None_None(Command, taskControler, flow)

            Finally


                ' Any exception from the wait or from ReinitCB is dropped, so it cannot replace
                ' the returned flow or the command's own exception.
                Try
                    If bReconnectAfterFlash Then
                        Thread.Sleep(Me.oCommBase.FirstConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin)
                    End If

                    Me.oCommBase.ReinitCB()
                Catch ex As Exception

                End Try

            End Try

        End Function

        ''' <summary>
        ''' Unlike the methods around it, this one has no Synchronized attribute, so it is not
        ''' serialised with them by the instance lock.
        ''' </summary>
        Public Function ReadHasControlboxEEPROMProcessorBugDataFlashNotErasable(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            Dim Command As Func(Of clsConnectedControlboxInfo, (code As enCommunicationErrors, result As SCommunicationError)) = AddressOf Me.oCommBase.ReadHasControlboxEEPROMProcessorBugDataFlashNotErasable
            Dim taskControler As New CommTaskControl

            taskControler.SendConnect = CommTaskControl.EConnect.NONE

            Return Me.ExecuteTaskFlow_None_None(Command, taskControler, flow)

        End Function

#End Region

#Region "Parametrization Functions"

        ''' <summary>
        ''' Sends oCommBase.SetParametrizationTestMode to every selected box with no connect or
        ''' alive check first.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> Public Function SetParametrizationTestMode(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            Dim Command As Func(Of clsConnectedControlboxInfo, (code As enCommunicationErrors, result As SCommunicationError)) = AddressOf Me.oCommBase.SetParametrizationTestMode
            Dim taskControler As New CommTaskControl

            taskControler.SendConnect = CommTaskControl.EConnect.NONE

            Return Me.ExecuteTaskFlow_None_None(Command, taskControler, flow)

        End Function

#End Region

        ''' <summary>
        ''' Makes one oCommBase.doShuntCalibration call rather than a per-box loop. The single
        ''' result is recorded against FirstConnectedControlboxInfo, with Nothing as its data list.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> Public Function doShuntCalibration(aChannels() As String, aRelaisMosfetAddresses() As CommData.SRelaisAndMosfetAddresses, strShuntCalibFormula As String, oSShuntCalibrationData As CommData.SShuntCalibrationData, Optional aHWCalibReplace() As String = Nothing, Optional strHWCalibData As String = "", Optional strCalibrateShuntValuesDebugFilePath As String = "", Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
            '.. flow
            Dim newFlow As New CommTaskFlow(Of X)(Me.Self, CType(flow?.Clone, CommTaskFlow(Of X)))
            Dim Result As (code As enCommunicationErrors, result As SCommunicationError)
            ' Every argument, including the optional debug file path and the calibration-replace
            ' data, is forwarded unchanged.
            Result = oCommBase.doShuntCalibration(aChannels, aRelaisMosfetAddresses, strShuntCalibFormula, oSShuntCalibrationData, aHWCalibReplace, strHWCalibData, strCalibrateShuntValuesDebugFilePath)
            newFlow.AddDevice(Result.code, Result.result, Me.oCommBase.FirstConnectedControlboxInfo, Nothing)
            ' With a single call, the overall result is simply that call's result.
            newFlow.OverallResult = Result

            flow = newFlow
            Return flow
        End Function

#Region "Private Execute Task Flow Methods"

        ''' <summary>
        ''' Loops over the selected boxes like ExecuteTaskFlow_None_None, but also passes
        ''' taskControl to the command. It stops early when BreakOnFirstLostDevice is set.
        ''' </summary>
        Protected Function ExecuteTaskFlow_TaskControl_None(command As Func(Of clsConnectedControlboxInfo, CommTaskControl, (code As enCommunicationErrors, result As SCommunicationError)), taskControl As CommTaskControl, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            Dim DefaultErrorCode As enCommunicationErrors = enCommunicationErrors.OK
            Dim Result As (code As enCommunicationErrors, result As SCommunicationError) = (DefaultErrorCode, New SCommunicationError(ECommunicationError.None))

            Dim newFlow As New CommTaskFlow(Of X)(Me.Self, CType(flow?.Clone, CommTaskFlow(Of X)))

            '.. multicast
            With New MulticastCBContainer(Me.SelectedControlboxList.Select(Function(x) x.Controlbox).ToList)

                For Each CurrentControlboxInfo As clsConnectedControlboxInfo In Me.SelectedControlboxList


                    ' CONNECT calls ConnectControlbox and ISALIVE calls IsAlive; any other value
                    ' does neither. Their outcomes are not checked, so the command runs anyway.
                    If taskControl.SendConnect = CommTaskControl.EConnect.CONNECT Then
                        oCommBase.ConnectControlbox(CurrentControlboxInfo)
                    ElseIf taskControl.SendConnect = CommTaskControl.EConnect.ISALIVE Then
                        CurrentControlboxInfo.Controlbox.IsAlive()
                    End If

                    Dim ResultTemp As (code As enCommunicationErrors, result As SCommunicationError) = command(CurrentControlboxInfo, taskControl)

                    newFlow.AddDevice(ResultTemp.code, ResultTemp.result, CurrentControlboxInfo, Nothing)

                    ' The last non-OK box wins, as in the other loops.
                    If ResultTemp.code <> enCommunicationErrors.OK Then
                        Result = ResultTemp
                    End If

                    ' When set, the loop stops after the first controlbox whose command did not
                    ' succeed.
                    If taskControl.BreakOnFirstLostDevice AndAlso ResultTemp.code <> enCommunicationErrors.OK Then Exit For

                Next

            End With

            ' Boxes skipped by the early exit have no device entry in the flow at all.
            newFlow.OverallResult = Result
            flow = newFlow

            Return newFlow

        End Function

        ''' <summary>
        ''' Runs a parameterless per-box command on each selected controlbox with no early exit.
        ''' With an empty selection, the flow has no devices and an OK overall result.
        ''' </summary>
        Protected Function ExecuteTaskFlow_None_None(command As Func(Of clsConnectedControlboxInfo, (code As enCommunicationErrors, result As SCommunicationError)), taskControl As CommTaskControl, Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)

            Dim DefaultErrorCode As enCommunicationErrors = enCommunicationErrors.OK
            Dim Result As (code As enCommunicationErrors, result As SCommunicationError) = (DefaultErrorCode, New SCommunicationError(ECommunicationError.None))

            Dim newFlow As New CommTaskFlow(Of X)(Me.Self, CType(flow?.Clone, CommTaskFlow(Of X)))

            '.. multicast
            With New MulticastCBContainer(Me.SelectedControlboxList.Select(Function(x) x.Controlbox).ToList)

                For Each CurrentControlboxInfo As clsConnectedControlboxInfo In Me.SelectedControlboxList


                    If taskControl.SendConnect = CommTaskControl.EConnect.CONNECT Then
                        oCommBase.ConnectControlbox(CurrentControlboxInfo)
                    ElseIf taskControl.SendConnect = CommTaskControl.EConnect.ISALIVE Then
                        CurrentControlboxInfo.Controlbox.IsAlive()
                    End If

                    ' The command gets only the box info; taskControl affects only the connect
                    ' step above.
                    Dim ResultTemp As (code As enCommunicationErrors, result As SCommunicationError) = command(CurrentControlboxInfo)

                    newFlow.AddDevice(ResultTemp.code, ResultTemp.result, CurrentControlboxInfo, Nothing)

                    If ResultTemp.code <> enCommunicationErrors.OK Then
                        Result = ResultTemp
                    End If

                Next

            End With

            ' The overall result is OK unless at least one box returned a non-OK code.
            newFlow.OverallResult = Result
            ' The same object is assigned to the ByRef flow and returned.
            flow = newFlow

            Return newFlow

        End Function

#End Region

    End Class

End Namespace
