' Gives GUI callers calibration-data, build-number, diagnosis, fault-entry, key-set and bootloader
' operations from the base communication handler, most of them wrapped in one guard sequence.
' First, pauseCCThreadIfNecessary receives the caller's enCCThreadHandling value. Then the base
' operation runs inside SyncLock on the shared padlock object, so such calls from different
' threads run one at a time. After the lock is released, resumeCCThreadIfNecessary is called with
' Check4Alive. Single-box overloads target FirstConnectedControlboxInfo, list overloads forward
' the optional box list, and the long diagnosis and fault reads run on a pool task with a 300000
' ms wait.
Option Strict On
Option Explicit On

Imports System.Threading.Thread
Imports GarroVik.CBCommunicationDataElement
Imports GarroVik.Communication.BridgeInterface
Imports GarroVik.CommHigh.clsCommonCommunicationHandler
Imports GarroVik.Communication
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.ObjectData
Imports GarroVik.Communication.Base.CB.ControlBoxCAN
Imports CommunicationHelper
Imports Communication.Global
Imports System.Linq
Imports System.Threading.Tasks
Imports GarroVik.ObjectData.clsDiagnosisDataFile

Namespace CommHigh
    Partial Public NotInheritable Class clsCommunicationGUIHandler
        Inherits clsCommunicationBaseHandler

        ''' <summary>
        ''' Writes the byte array to the first connected box through the base handler. The pause
        ''' call comes before SyncLock and the resume call after End SyncLock, so neither helper
        ''' runs while padlock is held. The base result is returned unchanged, including any error.
        ''' </summary>
        Public Overloads Function writeIUCharacteristic(ByVal oCCThreadHandling As enCCThreadHandling, ByVal aIUCharacteristic() As Byte) As enCommunicationErrors
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                result = MyBase.writeIUCharacteristic(FirstConnectedControlboxInfo, aIUCharacteristic)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function

        ''' <summary>
        ''' The base call fills the ByRef strHWCalibData while padlock is held. bIncludeCRC defaults
        ''' to False and is forwarded as given. On a non-OK result the string holds whatever the
        ''' base call left in it, so callers check the result first.
        ''' </summary>
        Public Overloads Function readHWCalibData(ByVal oCCThreadHandling As enCCThreadHandling, ByRef strHWCalibData As String, Optional bIncludeCRC As Boolean = False) As enCommunicationErrors
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                result = MyBase.readHWCalibData(FirstConnectedControlboxInfo, strHWCalibData, bIncludeCRC)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function

        ''' <summary>
        ''' Selected over the Byte() overload when the data is passed as a String. It uses the same
        ''' pause, lock and resume sequence as the other single-box writes.
        ''' </summary>
        Public Overloads Function writeHWCalibData(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strHWCalibDataString As String) As enCommunicationErrors
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                result = MyBase.writeHWCalibData(FirstConnectedControlboxInfo, strHWCalibDataString)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function

        ''' <summary>
        ''' Byte-array form of the calibration write. VB picks this overload or the String one by
        ''' the argument's type, and both end in the base writeHWCalibData for the first connected
        ''' box.
        ''' </summary>
        Public Overloads Function writeHWCalibData(ByVal oCCThreadHandling As enCCThreadHandling, ByVal aHWCalibData() As Byte) As enCommunicationErrors
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                result = MyBase.writeHWCalibData(FirstConnectedControlboxInfo, aHWCalibData)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function

        ''' <summary>
        ''' Forwards the calibration string and merge pattern together to the base merge-and-write
        ''' for the first connected box. The pattern format is described at mergeHWCalibData1 below.
        ''' </summary>
        Public Overloads Function mergeAndWriteHWCalibData(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strHWCalibDataString As String, ByVal strHWCalibDataMergePattern As String) As enCommunicationErrors
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                result = MyBase.mergeAndWriteHWCalibData(FirstConnectedControlboxInfo, strHWCalibDataString, strHWCalibDataMergePattern)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function



        ''' <summary>
        ''' Unlike its neighbours, this takes no thread-handling value and never calls the pause or
        ''' resume helpers; it only serializes on padlock. The merged text comes back through the
        ''' ByRef strMergedHWCalibDataString.
        ''' </summary>
        Public Overloads Function mergeHWCalibData(ByVal strHWCalibDataString As String, ByVal strUploadedHWCalibData As String, ByVal strHWCalibDataMergePattern As String, ByRef strMergedHWCalibDataString As String) As enCommunicationErrors
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            SyncLock padlock
                result = MyBase.mergeHWCalibData(strHWCalibDataString, strUploadedHWCalibData, strHWCalibDataMergePattern, strMergedHWCalibDataString)
            End SyncLock

            Return result
        End Function

        ''' <summary>
        ''' Convenience entry that always uses PauseAndResume for the String write. It passes the
        ''' outcome to playSound before returning it, so the user hears success or failure.
        ''' </summary>
        Public Function writeHWCalibDataTable(ByVal sHWCalibData As String) As enCommunicationErrors
            Dim oCommResult As enCommunicationErrors = writeHWCalibData(enCCThreadHandling.PauseAndResume, sHWCalibData)
            playSound(oCommResult)
            Return oCommResult
        End Function


        '! \param strHWCalibDataTable String as "HW=%xxxxxx%", where %xxxxxx% is the calib data in hex format. Can be read from OnBoardConfigurationTable.
        Public Function compareUploadHWCalibDataTable(strHWCalibDataTable As String) As enCommunicationErrors
            Dim eReturn As enCommunicationErrors = enCommunicationErrors.OK
            Dim strReadData As String = ""
            ' The read uses PauseAndResume, so this comparison performs its own pause, lock and
            ' resume cycle and must not be called while padlock is already held elsewhere in the
            ' sequence.
            eReturn = readHWCalibData(enCCThreadHandling.PauseAndResume, strReadData)
            If eReturn = enCommunicationErrors.OK Then
                ' Comparison ignores letter case. For example, "HW=0a1B" and a read-back of
                ' "HW=0A1b" both become "HW=0A1B" and stay OK, while any other difference becomes
                ' CBNotCalibrated. A failed read is returned as its own error without comparing,
                ' and no sound is played here.
                If strHWCalibDataTable.ToUpper <> strReadData.ToUpper Then
                    eReturn = enCommunicationErrors.CBNotCalibrated
                End If
            End If

            Return eReturn
        End Function

        ''' <summary>
        ''' Overload without the thread-handling argument. It always pauses and resumes, and it
        ''' plays the result sound, like writeHWCalibDataTable.
        ''' </summary>
        Public Overloads Function mergeAndWriteHWCalibData(ByVal strHWCalibDataString As String, ByVal strHWCalibDataMergePattern As String) As enCommunicationErrors
            Dim oCommResult As enCommunicationErrors = mergeAndWriteHWCalibData(enCCThreadHandling.PauseAndResume, strHWCalibDataString, strHWCalibDataMergePattern)
            playSound(oCommResult)
            Return oCommResult
        End Function

        '! Merges HWCalibData with the given values and returns them. A write function call is not needed.
        '! \param strUploadedHWCalibData String as "HW=%xxxxxx%", where %xxxxxx% is the calib data in hex format. Can be read from OnBoardConfigurationTable.
        '! \param strHWCalibDataMergePattern String as "HW=%xxxxxx%", where each digit in %xxxxxx% is either a value (1-f), 'x' for unused value or '.' for passing over the digit. If one calib data string is empty, the other one will be returned. If the string lengths don't match, the shorter string is enlarged with 'x'.

        '! \return Return code indicating communication result. The merged HW calib data is returned in strMergedHWCalibDataString.
        Public Function mergeHWCalibData1(ByVal strHWCalibDataString As String, ByVal strUploadedHWCalibData As String, ByVal strHWCalibDataMergePattern As String, ByRef strMergedHWCalibDataString As String) As enCommunicationErrors
            ' Delegates to the merge overload that skips the pause and resume helpers, then plays
            ' the result sound. The merged string arrives through the same ByRef parameter.
            Dim oCommResult As enCommunicationErrors = mergeHWCalibData(strHWCalibDataString, strUploadedHWCalibData, strHWCalibDataMergePattern, strMergedHWCalibDataString)
            playSound(oCommResult)
            Return oCommResult
        End Function

        '! Reads the BuildNr of first Controlbox.
        '! \param Output variable.
        '! \return Return code indicating communication result.
        Public Overloads Function readBuildNr(ByVal oCCThreadHandling As enCCThreadHandling, ByRef intBuildNr As Integer) As enCommunicationErrors
            ' Build number of the first connected box, returned through intBuildNr. The value is
            ' only meaningful when the result is OK.
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                result = MyBase.readBuildNr(FirstConnectedControlboxInfo, intBuildNr)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function

        '! Reads the BuildNr of every connected Controlbox.
        '! \param oCCThreadHandling Pause and resume connection check thread.
        '! \param Output dictionary with the BuildNr.
        '! \param Output dictionary with errors per CB.
        '! \param lstConnectedControlboxInfo connected control box List
        '! \return Return code indicating communication result.
        Public Overloads Function readBuildNrAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByRef dictBuildNr As Dictionary(Of clsConnectedControlboxInfo, Integer), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Both ByRef dictionaries go straight to the base call, which can use them here
                ' because no lambda is involved. The box list is forwarded as given, including
                ' Nothing.
                result = MyBase.readBuildNrAllConnectedControlboxList(dictBuildNr, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function

        '! Uploads DiagnosisFile and generates DiagnosisData.
        '! \return Return code indicating communication result.
        Public Overloads Function uploadAndGenerateDiagnosisData(ByVal oCCThreadHandling As enCCThreadHandling, oController As ObjectData.IPSCreator, ByRef oDiagnosisData As clsDiagnosisDataFile) As enCommunicationErrors
            ' Runs the diagnosis upload on a pool task and waits for it while padlock stays held.
            ' This keeps other guarded calls from interleaving with the long transfer.
            Dim oReturn As enCommunicationErrors = enCommunicationErrors.OK
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' A temporary object is needed because VB does not allow a ByRef parameter such as
                ' oDiagnosisData to be used inside a lambda. The lambda fills the temporary
                ' object, and it is copied out afterwards.
                Dim oDiagnosisDataTemp As New clsDiagnosisDataFile
                Dim oTask As Task = Task.Run(
                    Sub()
                        ' The lambda writes the captured local oReturn, so the base result becomes
                        ' visible to this thread after the task finishes. An exception in the base
                        ' call surfaces as an AggregateException from Task.Wait.
                        oReturn = MyBase.uploadAndGenerateDiagnosisData(oController, FirstConnectedControlboxInfo, oDiagnosisDataTemp)
                    End Sub)
                ' 300000 ms is five minutes. If the task is still running then, the second Wait
                ' blocks until it ends anyway, and only then is the base result overwritten with
                ' OperationTimeout. The method therefore never returns while the upload is still
                ' running.
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    oReturn = enCommunicationErrors.OperationTimeout
                End If
                ' This is assigned on success and on timeout alike, so after OperationTimeout the
                ' caller gets what the finished upload left in the temporary object.
                oDiagnosisData = oDiagnosisDataTemp

            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return oReturn
        End Function

        '! Sends \ref doUploadAndGenerateDiagnosisData command to every connected CB and reads the DiagnosisFile. Generate DiagnosisData directly for every CB and avoid storing the whole file in memory.
        Public Overloads Function uploadAndGenerateDiagnosisDataAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, oController As IPSCreator, ByRef dictDiagnosisData As Dictionary(Of clsConnectedControlboxInfo, clsDiagnosisDataFile), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' List variant of the diagnosis upload, with the same task, five-minute wait and
            ' OperationTimeout replacement as the single-box version.
            Dim oReturn As enCommunicationErrors = enCommunicationErrors.OK
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Both dictionaries are created fresh because the ByRef parameters cannot be
                ' captured by the lambda passed to Task.Run.
                Dim dictDiagnosisDataTemp As New Dictionary(Of clsConnectedControlboxInfo, clsDiagnosisDataFile)
                Dim dictErrorsTemp As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
                Dim oTask As Task = Task.Run(
                    Sub()
                        oReturn = MyBase.uploadAndGenerateDiagnosisDataAllConnectedControlboxList(oController, dictDiagnosisDataTemp, dictErrorsTemp, lstConnectedControlboxInfo)
                    End Sub)
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    oReturn = enCommunicationErrors.OperationTimeout
                End If
                ' Both ByRef outputs are replaced by the new dictionaries, so any dictionary the
                ' caller passed in is not filled. The error dictionary is assigned even when the
                ' caller omitted that optional argument.
                dictDiagnosisData = dictDiagnosisDataTemp
                dictConnectedControlboxInfoWithErrors = dictErrorsTemp

            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return oReturn
        End Function


        ''' <summary>
        ''' Returns identification data per box, keyed by clsConnectedControlboxInfo. The result has
        ''' no error code; problems show only as missing entries.
        ''' </summary>
        Public Overloads Function getCBIDData(ByVal oCCThreadHandling As enCCThreadHandling, bReadOut As Boolean, Optional bIgnoreSecurity As Boolean = False, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, List(Of IDataElement))
            Dim dictReturn As New Dictionary(Of clsConnectedControlboxInfo, List(Of IDataElement))

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                Dim oTask As Task = Task.Run(Sub()
                                    ' The lambda replaces the captured dictReturn with the base
                                    ' result, so the empty dictionary created above is returned
                                    ' only if the base call is never reached or the timeout branch
                                    ' runs.
                                    dictReturn = MyBase.getCBIDData(bReadOut, bIgnoreSecurity, lstConnectedControlboxInfo:=lstConnectedControlboxInfo)
                                End Sub)
                ' On the five-minute timeout, the code first waits for the task to end, then
                ' discards its result and returns an empty dictionary. Callers cannot tell a
                ' timeout from a call that found no boxes.
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    dictReturn = New Dictionary(Of clsConnectedControlboxInfo, List(Of IDataElement))
                End If
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return dictReturn
        End Function

        '! \return List of fault entries data from several connected Control boxes.
        Public Function getFaultEntries(ByVal oCCThreadHandling As enCCThreadHandling, bReadOut As Boolean, Optional bIgnoreSecurity As Boolean = False, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As List(Of IDataElement)
            ' Uses the same base call, arguments and timeout handling as getFaultEntriesData
            ' below. It returns the fault entries as one list rather than grouped per box.
            Dim lstReturn As New List(Of IDataElement)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                Dim oTask As Task = Task.Run(Sub()
                                    lstReturn = MyBase.getFaultEntriesData(bReadOut, bIgnoreSecurity, lstConnectedControlboxInfo)
                                End Sub)
                ' A timed-out read returns an empty list after the task has finished, dropping
                ' whatever the base call produced.
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    lstReturn = New List(Of IDataElement)
                End If
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return lstReturn
        End Function

        '! \return List of fault entries data from several connected Control boxes.
        Public Overloads Function getFaultEntriesData(ByVal oCCThreadHandling As enCCThreadHandling, bReadOut As Boolean, Optional bIgnoreSecurity As Boolean = False, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As List(Of IDataElement)
            ' The list comes from the base getFaultEntriesData with bReadOut, bIgnoreSecurity and
            ' the optional box list forwarded unchanged.
            Dim lstReturn As New List(Of IDataElement)

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                Dim oTask As Task = Task.Run(Sub()
                                    lstReturn = MyBase.getFaultEntriesData(bReadOut, bIgnoreSecurity, lstConnectedControlboxInfo)
                                End Sub)
                ' Same timeout rule as above: wait until the task ends, then return an empty list
                ' instead of its result.
                If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                    oTask.Wait()
                    lstReturn = New List(Of IDataElement)
                End If
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return lstReturn
        End Function

        '! Sends EnterParametrizationTestMode to the first connected CB.
        Public Overloads Function setParametrizationTestMode(ByVal oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
            ' Only the first connected box is addressed; no box list is accepted here.
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                result = MyBase.setParametrizationTestMode(FirstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function

        '! Sends enable or disable CARB bridge.
        '! \return Return code indicating communication result.
        Public Overloads Function sendBridgeCommand(ByVal oCCThreadHandling As enCCThreadHandling, ByVal enableDisable As ECMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS) As enCommunicationErrors
            ' The enableDisable value is forwarded unchanged to the base sendBridgeCommand for the
            ' first connected box.
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                result = MyBase.sendBridgeCommand(FirstConnectedControlboxInfo, enableDisable)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function

        '! Sends a keyset to the first connected CB.
        '! \return Return code indicating communication result.
        Public Overloads Function DownloadKeySet(ByVal oCCThreadHandling As enCCThreadHandling, bArray() As Byte) As enCommunicationErrors
            ' The key-set bytes are forwarded unchanged to the base call for the first connected
            ' box. This wrapper does not check their length or whether they are Nothing.
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                result = MyBase.DownloadKeySet(FirstConnectedControlboxInfo, bArray)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function

        '! Sends \ref doDownloadKeySet command to every connected CB and write keyset.
        Public Overloads Function DownloadKeySetAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal bArray() As Byte,
                                                                         Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' No task or timeout wraps this call, so the ByRef error dictionary passes straight
            ' through. The caller sees the dictionary the base call builds or fills.
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                result = MyBase.DownloadKeySetAllConnectedControlboxList(bArray, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function


        Public Overloads Function sendEnterROMBootloaderCommand(ByVal oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' The second argument is fixed at True here and in the list variant below, so
                ' callers of these wrappers cannot choose it.
                result = MyBase.sendEnterROMBootloaderCommand(FirstConnectedControlboxInfo, True)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return result
        End Function

        Public Overloads Function sendEnterROMBootloaderCommandtAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                         Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Forwards the optional error dictionary and box list with the same fixed True as
                ' the single-box command.
                result = MyBase.sendEnterROMBootloaderCommandtAllConnectedControlboxList(True, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return result
        End Function

        Public Overloads Function sendGotoBootloaderCommand(ByVal oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Targets FirstConnectedControlboxInfo only. Resume still requests Check4Alive
                ' afterwards, like the other guarded calls.
                result = MyBase.sendGotoBootloaderCommand(FirstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return result
        End Function

        Public Overloads Function sendKillIDCodeBootloaderCommand(ByVal oCCThreadHandling As enCCThreadHandling, Optional bReconnectAfterFlash As Boolean = False) As enCommunicationErrors
            Dim result As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' bReconnectAfterFlash defaults to False and is forwarded unchanged to the base
                ' command.
                result = MyBase.sendKillIDCodeBootloaderCommand(FirstConnectedControlboxInfo, bReconnectAfterFlash)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return result
        End Function

        ''' <summary>
        ''' Runs outside padlock and without the pause or resume helpers. It reaches the connection
        ''' check thread through CommunicationHelper.CommHigh.ConnectionCheckThread.
        ''' </summary>
        Public Async Function stopCBCheckThread() As Task
            ' Awaiting the ContinueWith task completes once the stop task ends, whether it
            ' succeeded or faulted. An exception thrown by stopCBCheckThread is therefore not
            ' rethrown to the caller.
            Await Task.Run(Sub() Me.CommunicationHelper.CommHigh.ConnectionCheckThread.stopCBCheckThread()).ContinueWith(Sub()
                                                                                                                              End Sub)
            ' Task.Delay(0) returns an already completed task, so this await resumes immediately.
            Await Task.Delay(0)
        End Function

        ''' <summary>
        ''' Private forwarder that passes all seven arguments to the base method unchanged. The
        ''' ByRef error dictionary reaches the caller of this method directly.
        ''' </summary>
        Private Overloads Function downloadVerifyVersionCheckOfImageAllConnectedControlboxList(bVerify As Boolean, bVersioncheck As Boolean, bUseImageFileInfo As Boolean, bDownwardCompatibilityOnly As Boolean, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Return MyBase.downloadVerifyVersionCheckOfImageAllConnectedControlboxList(bVerify, bVersioncheck, bUseImageFileInfo, bDownwardCompatibilityOnly, bSendConnect, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
        End Function
    End Class

End Namespace
