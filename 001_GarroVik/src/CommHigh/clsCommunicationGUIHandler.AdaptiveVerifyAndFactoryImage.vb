Option Strict On
Option Explicit On

Imports GarroVik.Communication
Imports System.IO.Ports
Imports System.Threading
Imports Tools
Imports GarroVik.Communication.CommandHandling
Imports GarroVik.ObjectData

Namespace CommHigh

    Partial Public NotInheritable Class clsCommunicationGUIHandler
        Inherits clsCommunicationBaseHandler

#Region "Public functions for data transfer: EpromImage upload control box -> software"

        ''' <summary>
        ''' uploads the factory data from all connected control box.
        ''' </summary>
        ''' <param name="oCCThreadHandling">Pausing or resuming CC-thread sending and receiving</param>
        ''' <param name="dictDataRead">The dictionary with the data read from the control box</param>
        ''' <param name="intEPROMImageSize">size of the EPROM image to read</param>
        ''' <returns>CommunicationErrors: 0 = NoError</returns>
#If GUI_PER_BOX_OVERLOADS Then
        ' left out of the build: the per-box overload this calls is held by no file of the repo
        Public Overloads Function uploadAdaptiveImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                      ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()),
                                                                      ByVal intEPROMImageSize As Integer,
                                                                      Optional bSendConnect As Boolean = True,
                                                                      Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                      Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                                                     ) As enCommunicationErrors

            ' After the loop this holds only the result of the last box, because every box
            ' overwrites it. For example, if box A fails and box B succeeds, NoError is returned
            ' and A's error appears only in dictConnectedControlboxInfoWithErrors.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK
            ' The CC thread is paused before padlock is taken and resumed after it is released.
            ' The per-box calls below pass DontPauseResumeCCThread so the thread is not paused or
            ' resumed again for each box.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            ' Every public transfer in this class holds padlock for its whole wait. A second
            ' caller on another thread blocks here for up to five minutes.
            SyncLock padlock
                ' These are locals because Visual Basic does not allow a ByRef parameter to be
                ' used inside a lambda. They are copied to the ByRef parameters after the wait.
                Dim dictDataReadTemp As New Dictionary(Of clsConnectedControlboxInfo, Byte())
                Dim dictErrorsReadTemp As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

                ' The 300000 ms (five minutes) covers the whole box list, not each box. Wait only
                ' stops waiting: the task is not cancelled and can still be talking to boxes after
                ' TimeoutError is returned. An exception thrown inside the task comes out of Wait
                ' as an AggregateException.
                If Task.Run(Sub()
                                Dim oKeyList As New List(Of clsConnectedControlboxInfo)

                                ' The caller's list is used as is, not copied. Changing it while
                                ' the loop runs makes For Each throw InvalidOperationException.
                                If lstConnectedControlboxInfo IsNot Nothing Then
                                    oKeyList = lstConnectedControlboxInfo
                                Else
                                    ' Without a caller list, the box list is read once when the
                                    ' task starts, so boxes that connect during the run are not
                                    ' included.
                                    Dim lstConnectedControlboxes As New List(Of clsConnectedControlboxInfo)(Me.ConnectedControlboxInfoList)
                                    For Each oConnectedControlBox As clsConnectedControlboxInfo In lstConnectedControlboxes
                                        oKeyList.Add(oConnectedControlBox)
                                    Next
                                End If

                                ' An empty list skips the loop, so NoError is returned with empty
                                ' dictionaries.
                                For Each oKey As clsConnectedControlboxInfo In oKeyList
                                    ' The fourth argument False is the only difference from the
                                    ' factory uploads, which pass True.
                                    CommunicationError = uploadAdaptiveImage(enCCThreadHandling.NONE, oKey, Nothing, False, intEPROMImageSize, 0, True, bSendConnect)
                                    ' Add throws ArgumentException if the same box appears twice
                                    ' in the list, which ends the run for all later boxes.
                                    dictErrorsReadTemp.Add(oKey, CommunicationError)
                                Next
                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                    ' no changes to CommunciationError
                Else
                    ' This replaces the last box's result. The error dictionary then lists only
                    ' the boxes that finished before the time-out.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

                ' Assigned on time-out too, so the caller always receives non-null dictionaries.
                dictDataRead = dictDataReadTemp
                dictConnectedControlboxInfoWithErrors = dictErrorsReadTemp
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function
#End If

#End Region

#Region "Public functions for data transfer: EpromImageverify software -> control box"

        ''' <summary>
        ''' verifies the factory data from the currently connected control box.
        ''' The verify data can only optionally be comitted. If bCommit is specified,
        ''' then the communication busystate is checked and a busy error is returned if
        ''' the control box is currently not responding.
        ''' </summary>
        ''' <param name="oCCThreadHandling">Pausing or resuming CC-thread sending and receiving</param>
        ''' <param name="aDataVerify">data verify</param>
        ''' <param name="bCommit">The verified data should be committed</param>
        ''' <returns>CommunicationErrors: 0 = NoError</returns>
        Public Overloads Function verifyAdaptiveImage(ByVal oCCThreadHandling As enCCThreadHandling,
                                            aDataVerify As Byte(),
                                            Optional bCommit As Boolean = False) As enCommunicationErrors

            ' Stays NoError unless the delegated verify or the time-out replaces it.
            Dim oCommErr As enCommunicationErrors = enCommunicationErrors.OK

            ' Paused outside the lock and resumed with Check4Alive after it, even on time-out.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                Dim oTask As Task = Task.Run(Sub()
                                ' Delegates to the base task for the first connected box. The
                                ' thread handling is done only in this method.
                                oCommErr = verifyAdaptiveImage(FirstConnectedControlboxInfo, aDataVerify, bCommit)
                            End Sub)
                If oTask.Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                    ' no changes to CommunciationError
                Else
                    oTask.Wait()
                    ' The task is not cancelled, so TimeoutError is returned once the verify
                    ' has finished.
                    oCommErr = enCommunicationErrors.TimeoutError
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommErr

        End Function

        ''' <summary>
        ''' Verifies the adaptive imageall connected control box list.
        ''' </summary>
        ''' <param name="oCCThreadHandling">Pausing or resuming CC-thread sending and receiving</param>
        ''' <param name="aDataVerify">The data to verify.</param>
        ''' <param name="bCommit">if set to <c>true</c> [b commit].</param>
        ''' <param name="bSendConnect">if set to <c>true</c> [b send connect].</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The dictionary with the connected controlbox infos that has errors.</param>
        ''' <param name="lstConnectedControlboxInfo">The list of connected controlbox info.</param>
        ''' <returns>The error during the verify to the connected controlboxes.</returns>
#If GUI_PER_BOX_OVERLOADS Then
        ' left out of the build: the per-box overload this calls is held by no file of the repo
        Public Overloads Function verifyAdaptiveImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                      aDataVerify As Byte(),
                                                                      Optional bCommit As Boolean = False,
                                                                      Optional bSendConnect As Boolean = True,
                                                                      Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                      Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                                                     ) As enCommunicationErrors

            ' Like the adaptive upload for all boxes, this returns the last box's result and keeps
            ' each box's result in the dictionary.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK
            pauseCCThreadIfNecessary(oCCThreadHandling)


            ' padlock is held for the whole run, up to five minutes, blocking every other transfer
            ' in this class.
            SyncLock padlock
                ' Local, because the ByRef dictionary cannot be captured by the lambda. It is
                ' copied out after the wait.
                Dim dict = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

                If Task.Run(Sub()
                                Dim oKeyList As New List(Of clsConnectedControlboxInfo)

                                ' The caller's list is used directly. A duplicate box in it makes
                                ' dict.Add throw and stops the run.
                                If lstConnectedControlboxInfo IsNot Nothing Then
                                    oKeyList = lstConnectedControlboxInfo
                                Else
                                    ' The box list is taken once per run, so boxes that connect
                                    ' later are skipped.
                                    Dim lstConnectedControlboxes As New List(Of clsConnectedControlboxInfo)(Me.ConnectedControlboxInfoList)
                                    For Each oConnectedControlBox As clsConnectedControlboxInfo In lstConnectedControlboxes
                                        oKeyList.Add(oConnectedControlBox)
                                    Next
                                End If

                                For Each oKey As clsConnectedControlboxInfo In oKeyList
                                    ' DontPauseResumeCCThread is passed because this method
                                    ' already paused the CC thread.
                                    CommunicationError = verifyAdaptiveImage(enCCThreadHandling.NONE, oKey, Nothing, False, aDataVerify, 0, bSendConnect, bCommit)
                                    dict.Add(oKey, CommunicationError)
                                Next

                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                Else
                    ' On time-out, dict holds only the boxes verified so far, and the task keeps
                    ' running.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

                ' Assigned even after a time-out, so the caller gets a non-null dictionary.
                dictConnectedControlboxInfoWithErrors = dict
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function
#End If

#End Region

#Region "Public functions for factory data transfer: software -> control box (read/write)"

        ''' <summary>
        ''' Downloads the factory image.
        ''' </summary>
        ''' <param name="oCCThreadHandling">Pausing or resuming CC-thread sending and receiving</param>
        ''' <param name="aDataWrite">The data to write.</param>
        ''' <returns>CommunicationError: 0 = NoError</returns>
        Public Overloads Function downloadFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling,
                                             aDataWrite As Byte()
                                            ) As enCommunicationErrors

            ' Stays NoError unless the download or the time-out sets it.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            ' Pause and resume sit outside the lock, so the CC thread stays paused while this call
            ' waits for padlock.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock

                If Task.Run(Sub()
                                ' The base task for the first connected box; this method already
                                ' holds padlock, so the task must not call a locking overload.
                                CommunicationError = downloadFactoryImage(aDataWrite)
                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                    ' no changes to CommunciationError
                Else
                    ' The task is not cancelled. The download can still finish after TimeoutError
                    ' is returned.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function
        ''' <summary>
        ''' Downloads the factory image.
        ''' </summary>
        ''' <param name="oCCThreadHandling">Pausing or resuming CC-thread sending and receiving</param>
        ''' <param name="aDataWrite">The data to write.</param>
        ''' <returns>CommunicationError: 0 = NoError</returns>
        Public Overloads Function downloadFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling,
                                             oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                             aDataWrite As Byte(),
                                             bCommit As Boolean,
                                             bBeginParameterDownload As Boolean) As enCommunicationErrors

            ' Stays NoError unless the download or the time-out sets it.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            ' Paused before waiting for padlock and resumed with Check4Alive afterwards.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock

                If Task.Run(Sub()
                                CommunicationError = downloadFactoryImage(oConnectedControlboxInfo, aDataWrite, bCommit, bBeginParameterDownload, LastCommitError)
                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                    ' no changes to CommunciationError
                Else
                    ' Reported as a time-out even if the task later completes the download.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function

        ''' <summary>
        ''' Downloads the factory image to all connected control box list.
        ''' </summary>
        ''' <param name="oCCThreadHandling">The o cc thread handling.</param>
        ''' <param name="aDataWrite">The data to write.</param>
        ''' <param name="bSendConnect">if set to <c>true</c> [b send connect].</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The dictionary with the connected controlbox info that has errors.</param>
        ''' <param name="lstConnectedControlboxInfo">The list with the connected controlbox infos.</param>
        ''' <returns>CommunicationError: the CommunicationError</returns>
        Public Overloads Function downloadFactoryImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                       aDataWrite As Byte(),
                                                                       Optional bSendConnect As Boolean = True,
                                                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                       Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                                                      ) As enCommunicationErrors

            ' Holds only the last box's result. The full per-box results go to dict.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK
            pauseCCThreadIfNecessary(oCCThreadHandling)

            ' padlock is held for up to five minutes, so every other transfer in this class waits.
            SyncLock padlock
                ' Local, because the ByRef dictionary cannot be used inside the lambda.
                Dim dict = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

                If Task.Run(Sub()
                                Dim oKeyList As New List(Of clsConnectedControlboxInfo)

                                ' The caller's list is not copied. A repeated box in it makes
                                ' dict.Add throw.
                                If lstConnectedControlboxInfo IsNot Nothing Then
                                    oKeyList = lstConnectedControlboxInfo
                                Else
                                    ' The box list is read once at task start, so later
                                    ' connections are not included.
                                    Dim lstConnectedControlboxes As New List(Of clsConnectedControlboxInfo)(Me.ConnectedControlboxInfoList)
                                    For Each oConnectedControlBox As clsConnectedControlboxInfo In lstConnectedControlboxes
                                        oKeyList.Add(oConnectedControlBox)
                                    Next
                                End If

                                For Each oKey As clsConnectedControlboxInfo In oKeyList
                                    ' The commit flag False is the only difference from
                                    ' downloadVerifyFactoryImageAllConnectedControlboxList, which
                                    ' passes True.
                                    CommunicationError = downloadFactoryImage(oKey, aDataWrite, False, bSendConnect, LastCommitError)
                                    dict.Add(oKey, CommunicationError)
                                Next

                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                Else
                    ' dict then lists only the boxes done before the five minutes ran out. The
                    ' task is not cancelled.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

                dictConnectedControlboxInfoWithErrors = dict
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function

        ''' <summary>
        ''' Downloads the factory image to all connected control box list.
        ''' </summary>
        ''' <param name="oCCThreadHandling">The o cc thread handling.</param>
        ''' <param name="aDataWrite">The data to write.</param>
        ''' <param name="bSendConnect">if set to <c>true</c> [b send connect].</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The dictionary with the connected controlbox info that has errors.</param>
        ''' <param name="lstConnectedControlboxInfo">The list with the connected controlbox infos.</param>
        ''' <returns>CommunicationError: the CommunicationError</returns>
        Public Overloads Function downloadVerifyFactoryImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                             aDataWrite As Byte(),
                                                                             Optional bSendConnect As Boolean = True,
                                                                             Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                             Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                                                            ) As enCommunicationErrors

            ' Returns the last box's result, and each box's result is kept in dict.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK
            pauseCCThreadIfNecessary(oCCThreadHandling)

            ' padlock is held for the whole run of up to five minutes.
            SyncLock padlock
                ' Local, because the ByRef dictionary cannot be captured by the lambda.
                Dim dict = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

                If Task.Run(Sub()
                                Dim oKeyList As New List(Of clsConnectedControlboxInfo)

                                ' The caller's list is used directly. A repeated box in it makes
                                ' dict.Add throw.
                                If lstConnectedControlboxInfo IsNot Nothing Then
                                    oKeyList = lstConnectedControlboxInfo
                                Else
                                    ' The box list is taken once when the task starts.
                                    Dim lstConnectedControlboxes As New List(Of clsConnectedControlboxInfo)(Me.ConnectedControlboxInfoList)
                                    For Each oConnectedControlBox As clsConnectedControlboxInfo In lstConnectedControlboxes
                                        oKeyList.Add(oConnectedControlBox)
                                    Next
                                End If

                                For Each oKey As clsConnectedControlboxInfo In oKeyList
                                    ' Passes True as the commit flag, where the plain download
                                    ' for all boxes passes False.
                                    CommunicationError = downloadFactoryImage(oKey, aDataWrite, True, bSendConnect, LastCommitError)
                                    dict.Add(oKey, CommunicationError)
                                Next

                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                Else
                    ' dict holds only the boxes handled before the time-out.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

                dictConnectedControlboxInfoWithErrors = dict
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function

        ''' <summary>
        ''' Writes the factorydata into program memory (also allows different versions).
        ''' </summary>
        ''' <param name="oCCThreadHandling">Pausing or resuming CC-thread sending and receiving</param>
        ''' <param name="aDataWrite">The data to write, if an error occurs this will be the data read and not the data written</param>
        ''' <param name="bBeginParameterDownload">If set to <c>true</c> we begin the parameter download to the storage pages.</param>
        ''' <returns>DataOffset: the first byte which can't be written into a physical memory, 
        ''' a negative value or 0 represents unsuccessfull write operation
        ''' if everything is performed correctly CommunicationError.NoError will be returned
        ''' </returns>
        Public Overloads Function writeFactoryDataToCB(ByVal oCCThreadHandling As enCCThreadHandling,
                                             aDataWrite As Byte(),
                                             Optional bBeginParameterDownload As Boolean = True) _
            As Integer

            ' Starts at 0, which the summary counts as a failed write, until the task returns an
            ' offset.
            Dim intOffset As Integer = 0

            ' Paused before waiting for padlock and resumed with Check4Alive after releasing it.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock

                If Task.Run(Sub()
                                intOffset = writeFactoryDataToCB(FirstConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                    ' no changes to intOffset
                Else
                    ' -99 is negative, so a caller that tests for a failed write also treats a
                    ' time-out as failed.
                    intOffset = -99
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return intOffset
        End Function

        ''' <summary>
        ''' Writes the factorydata into program memory (also allows different versions).
        ''' </summary>
        ''' <param name="oCCThreadHandling">Pausing or resuming CC-thread sending and receiving</param>
        ''' <param name="aDataWrite">The data to write, if an error occurs this will be the data read and not the data written</param>
        ''' <param name="bBeginParameterDownload">If set to <c>true</c> we begin the parameter download to the storage pages.</param>
        ''' <param name="dictConnectedControlboxInfo">The dicitionary with the controlboxinfo and the data offset: the first byte which can't be written into a physical memory, 
        ''' a negative value or 0 represents unsuccessfull write operation
        ''' if the write operation was performed correctly the commuicationerror from clsCommunicationErrors.NoError will be added to
        ''' the dictionary</param>
        ''' <param name="lstConnectedControlboxInfo">The list with the connected comport controlbox info.</param>
        ''' <returns>DataOffset: the first byte which can't be written into a physical memory, 
        ''' a negative value or 0 represents unsuccessfull write operation</returns>
        Public Overloads Function writeFactoryDataToCBAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                       ByRef aDataWrite As Byte(),
                                                                       Optional bBeginParameterDownload As Boolean = True,
                                                                       Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing,
                                                                       Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                                                      ) As Integer

            ' After the loop this holds the offset of the last box only. Each box's offset is in
            ' dictConnectedControlboxInfo.
            Dim intOffset As Integer = 0

            pauseCCThreadIfNecessary(oCCThreadHandling)

            ' padlock is held for the whole run of up to five minutes.
            SyncLock padlock
                ' A zero-length array, so an empty box list returns an empty aDataWrite rather
                ' than Nothing.
                Dim aDataWriteTemp(-1) As Byte
                ' The caller's data, because the ByRef parameter cannot be used inside the lambda.
                Dim aDataWriteSource As Byte() = aDataWrite
                Dim dictTemp As Dictionary(Of clsConnectedControlboxInfo, Integer)

                ' Local, because the ByRef dictionary cannot be used inside the lambda.
                dictTemp = New Dictionary(Of clsConnectedControlboxInfo, Integer)

                If Task.Run(Sub()
                                Dim oKeyList As New List(Of clsConnectedControlboxInfo)

                                ' The caller's list is used as is. A repeated box in it makes
                                ' dictTemp.Add throw.
                                If lstConnectedControlboxInfo IsNot Nothing Then
                                    oKeyList = lstConnectedControlboxInfo
                                Else
                                    ' The box list is read once when the task starts.
                                    Dim lstConnectedControlboxes As New List(Of clsConnectedControlboxInfo)(Me.ConnectedControlboxInfoList)
                                    For Each oConnectedControlBox As clsConnectedControlboxInfo In lstConnectedControlboxes
                                        oKeyList.Add(oConnectedControlBox)
                                    Next
                                End If

                                For Each oKey As clsConnectedControlboxInfo In oKeyList
                                    'Set amount of bytes to write.
                                    aDataWriteTemp = CType(aDataWriteSource.Clone(), Byte())
                                    ReDim Preserve aDataWriteTemp(483)
                                    intOffset = writeFactoryDataToCB(oKey, aDataWriteTemp, bBeginParameterDownload)
                                    ' After this, the buffer is all zeros. Each box's pass starts
                                    ' from a fresh 484-byte copy of the caller's data (indexes 0
                                    ' to 483) made above.
                                    Array.Clear(aDataWriteTemp, 0, aDataWriteTemp.Length)
                                    ' The offset is stored whether the write succeeded or not. A
                                    ' value of 0 or below marks a failed write.
                                    dictTemp.Add(oKey, intOffset)
                                Next

                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                Else
                    ' -99 stays negative so it falls in the documented failure range. dictTemp
                    ' then holds only the boxes done before the time-out.
                    intOffset = -99
                End If

                ' The caller receives the last buffer: 484 bytes if at least one box was handled,
                ' or zero length otherwise.
                aDataWrite = aDataWriteTemp
                dictConnectedControlboxInfo = dictTemp
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return intOffset

        End Function

        ''' <summary>
        ''' Commits written factory data for the listed boxes, or all connected boxes when the list
        ''' is Nothing. It passes both optional parameters straight to the overload without a Task,
        ''' so no five-minute limit applies here.
        ''' </summary>
        Public Overloads Function commitWrittenFactoryDataToCBAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                               Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                               Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                                                              ) As enCommunicationErrors
            ' The result comes directly from the overload and is never replaced by a time-out
            ' value.
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock

                ' This runs on the calling thread while padlock is held, so ByRef parameters can
                ' be passed directly without temporary copies.
                oCommunicationError = commitWrittenFactoryDataToCBAllConnectedControlboxList(dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)

            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommunicationError
        End Function

#End Region

#Region "Public functions for data transfer: EPROMImage Software -> control box"

        ''' <summary>
        ''' uploads the factory data from a control box to the software.
        ''' The commands are not
        ''' blocked... if an active command is executing, it can change and 
        ''' can be processed or aborted. Also it is possible to run several
        ''' commands in parallel. No busy flags must therefor be evaluated.
        ''' </summary>
        ''' <param name="oCCThreadHandling">Pausing or resuming CC-thread sending and receiving</param>
        ''' <param name="intEPROMImageSize">The size of the EPROM Image which should be read</param>
        ''' <returns>CommunicationErrors: 0 = NoError</returns>
#If GUI_PER_BOX_OVERLOADS Then
        ' left out of the build: the per-box overload this calls is held by no file of the repo
        Public Overloads Function uploadFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling,
                                           intEPROMImageSize As Integer) As enCommunicationErrors

            ' Stays NoError unless the upload or the time-out sets it.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            ' Paused outside the lock and resumed with Check4Alive after it.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock

                If Task.Run(Sub()
                                ' This is the same call as the adaptive upload, except the fourth
                                ' argument is True. No box is given, so the overload picks its own
                                ' target.
                                CommunicationError = uploadAdaptiveImage(enCCThreadHandling.NONE, Nothing, Nothing, True, intEPROMImageSize, 0, True)
                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                    ' no changes to CommunciationError
                Else
                    ' The task is not cancelled, so the upload may still finish after TimeoutError
                    ' is returned.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function
#End If

        ''' <summary>
        ''' This is the same as the overload above, but the upload goes to the given box.
        ''' </summary>
#If GUI_PER_BOX_OVERLOADS Then
        ' left out of the build: the per-box overload this calls is held by no file of the repo
        Public Overloads Function uploadFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling,
                                           oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                           intEPROMImageSize As Integer) As enCommunicationErrors

            ' Stays NoError unless the upload or the time-out sets it.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                If Task.Run(Sub()
                                CommunicationError = uploadAdaptiveImage(enCCThreadHandling.NONE, oConnectedControlboxInfo, Nothing, True, intEPROMImageSize, 0, True)
                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                    ' no changes to CommunciationError
                Else
                    ' Reported as a time-out even if the task finishes later.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function
#End If

        ''' <summary>
        ''' Uploads the factory image all connected controlbox list.
        ''' </summary>
        ''' <param name="oCCThreadHandling">The o cc thread handling.</param>
        ''' <param name="dictDataRead">The dictionary with the checksum from the adaptive image with the controlboxinfo.</param>
        ''' <param name="intEPROMImageSize">Size of the EPROM image.</param>
        ''' <param name="bSendConnect">if set to <c>true</c> [b send connect].</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The dictionary with the connected controlbox info that has errors.</param>
        ''' <param name="lstConnectedControlboxInfo">The list with the connected controlbox infos.</param>
        ''' <returns>CommunicationError: the CommunicationError</returns>
#If GUI_PER_BOX_OVERLOADS Then
        ' left out of the build: the per-box overload this calls is held by no file of the repo
        Public Overloads Function uploadFactoryImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                     ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()),
                                                                     intEPROMImageSize As Integer,
                                                                     Optional bSendConnect As Boolean = True,
                                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                     Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                                                    ) As enCommunicationErrors

            ' Returns the last box's result. Each box's result is in
            ' dictConnectedControlboxInfoWithErrors.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            ' padlock is held for the whole run of up to five minutes.
            SyncLock padlock

                ' Locals, because the ByRef dictionaries cannot be used inside the lambda. They
                ' are copied out after the wait, including on time-out.
                Dim dictDataReadTemp As New Dictionary(Of clsConnectedControlboxInfo, Byte())
                Dim dictErrorsReadTemp As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

                If Task.Run(Sub()
                                Dim oKeyList As New List(Of clsConnectedControlboxInfo)

                                ' The caller's list is used directly. A repeated box in it makes
                                ' Add throw and stops the run.
                                If lstConnectedControlboxInfo IsNot Nothing Then
                                    oKeyList = lstConnectedControlboxInfo
                                Else
                                    ' The box list is read once when the task starts.
                                    Dim lstConnectedControlboxes As New List(Of clsConnectedControlboxInfo)(Me.ConnectedControlboxInfoList)
                                    For Each oConnectedControlBox As clsConnectedControlboxInfo In lstConnectedControlboxes
                                        oKeyList.Add(oConnectedControlBox)
                                    Next
                                End If

                                For Each oKey As clsConnectedControlboxInfo In oKeyList
                                    ' The fourth argument is True here and False in the adaptive
                                    ' upload for all boxes.
                                    CommunicationError = uploadAdaptiveImage(enCCThreadHandling.NONE, oKey, Nothing, True, intEPROMImageSize, 0, True, bSendConnect)
                                    dictErrorsReadTemp.Add(oKey, CommunicationError)

                                Next

                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                    ' no changes to CommunciationError
                Else
                    ' The error dictionary then holds only the boxes done before the time-out.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

                dictDataRead = dictDataReadTemp
                dictConnectedControlboxInfoWithErrors = dictErrorsReadTemp

            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function
#End If

        ''' <summary>
        ''' Uploads the factory image all connected controlbox list config version independend.
        ''' </summary>
        ''' <param name="oCCThreadHandling">The o cc thread handling.</param>
        ''' <param name="dictDataRead">The dictionary with the data from the factory image with the controlboxinfo in a version independed structure mode.</param>
        ''' <param name="bSendConnect">if set to <c>true</c> [b send connect].</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The dictionary with the connected controlbox info that has errors.</param>
        ''' <param name="lstConnectedControlboxInfo">The list with the connected controlbox infos.</param>
        ''' <returns>The errors during the upload for the connected controlboxes.</returns>
#If GUI_PER_BOX_OVERLOADS Then
        ' left out of the build: the per-box overload this calls is held by no file of the repo
        Public Overloads Function uploadFactoryImageAllConnectedControlboxListConfigVersionIndependend(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                                             ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Tuple(Of Version, Dictionary(Of Integer, [Decimal]))),
                                                                                             Optional bSendConnect As Boolean = True,
                                                                                             Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                                             Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                                                                            ) As enCommunicationErrors
            ' Returns the last box's result. Each box's result is in
            ' dictConnectedControlboxInfoWithErrors.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            ' padlock is held for the whole run of up to five minutes.
            SyncLock padlock

                ' Locals, because the ByRef parameters cannot be captured by the lambda.
                Dim dictDataReadTemp As New Dictionary(Of clsConnectedControlboxInfo, Tuple(Of Version, Dictionary(Of Integer, [Decimal])))
                Dim dictErrorsReadTemp As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

                If Task.Run(Sub()
                                Dim oKeyList As New List(Of clsConnectedControlboxInfo)

                                ' The caller's list is used directly. Duplicates make Add throw.
                                If lstConnectedControlboxInfo IsNot Nothing Then
                                    oKeyList = lstConnectedControlboxInfo
                                Else
                                    ' The box list is read once when the task starts.
                                    Dim lstConnectedControlboxes As New List(Of clsConnectedControlboxInfo)(Me.ConnectedControlboxInfoList)
                                    For Each oConnectedControlBox As clsConnectedControlboxInfo In lstConnectedControlboxes
                                        oKeyList.Add(oConnectedControlBox)
                                    Next
                                End If

                                For Each oKey As clsConnectedControlboxInfo In oKeyList
                                    CommunicationError = uploadFactoryImageConfigVersionIndependend(enCCThreadHandling.NONE, True, oKey, Nothing, Nothing, bSendConnect)
                                    dictErrorsReadTemp.Add(oKey, CommunicationError)

                                Next
                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                Else
                    ' The error dictionary then covers only the boxes done before the time-out.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

                dictDataRead = dictDataReadTemp
                dictConnectedControlboxInfoWithErrors = dictErrorsReadTemp

            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function
#End If

        ''' <summary>
        ''' Uploads the factory image to a connected controlbox in a version independend mode.
        ''' </summary>
        ''' <param name="oCCThreadHandling">The o cc thread handling.</param>
        ''' <param name="oRealConfigVersion">The real version of the factory config.</param>
        ''' <param name="oParsedData">The parsed data.</param>
        ''' <param name="bSendConnect">if set to <c>true</c> [b send connect].</param>
        ''' <returns>The communication error during the upload of the image data</returns>
#If GUI_PER_BOX_OVERLOADS Then
        ' left out of the build: the per-box overload this calls is held by no file of the repo
        Public Overloads Function uploadFactoryImageConfigVersionIndependend(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                   oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                                   ByRef oRealConfigVersion As Version,
                                                                   ByRef oParsedData As Tuple(Of Version, Dictionary(Of Integer, [Decimal])),
                                                                   Optional bSendConnect As Boolean = True) As enCommunicationErrors
            ' Stays NoError unless the upload or the time-out sets it.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' Starts at 0.0.0, so the caller receives a non-null version even if the task
                ' never sets one.
                Dim oRealConfigVersionTemp As New Version(0, 0, 0)
                ' Stays Nothing unless the task assigns it, so a caller must test for Nothing
                ' after a failure or time-out.
                Dim oParsedDataTemp As Tuple(Of Version, Dictionary(Of Integer, [Decimal])) = Nothing

                If Task.Run(Sub()
                                ' The captured locals are passed ByRef, which is allowed for
                                ' locals but not for this method's own ByRef parameters.
                                CommunicationError = uploadFactoryImageConfigVersionIndependend(enCCThreadHandling.NONE, True, oConnectedControlboxInfo, oRealConfigVersionTemp, oParsedDataTemp, bSendConnect)
                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                    ' no changes to CommunciationError
                Else
                    ' The task is not cancelled and may still change the temporary values after
                    ' this point.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

                ' Copied out after the wait, including on time-out.
                oRealConfigVersion = oRealConfigVersionTemp
                oParsedData = oParsedDataTemp
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function
#End If

        ''' <summary>
        ''' Reads the factory image 
        ''' aDataRead = Bytearray to store the factory read data
        ''' </summary>
        ''' <param name="oCCThreadHandling">Pausing or resuming CC-thread sending and receiving</param>
        ''' <param name="aDataRead">The data read</param>
        ''' <returns>CommunicationErrors: 0 = NoError</returns>
        Public Overloads Function readFactoryDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling,
                                              ByRef aDataRead As Byte()) As enCommunicationErrors

            ' Stays NoError unless the read or the time-out sets it.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock
                ' The caller's array, whose length sets how many bytes are read. aDataRead
                ' receives whatever aData holds after the wait.
                Dim aData As Byte() = aDataRead

                If Task.Run(Sub()
                                CommunicationError = readFactoryDataFromCB(aData)
                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                Else
                    ' The task is not cancelled, so the read may still complete after TimeoutError
                    ' is returned.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

                aDataRead = aData
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function

        ''' <summary>
        ''' Reads the factory data from all connected controlboxes
        ''' </summary>
        ''' <param name="oCCThreadHandling">Pausing or resuming CC-thread sending and receiving</param>
        ''' <param name="aDataReadPrototype">The data prototype to read form the controlboxes</param>
        ''' <param name="dictDataRead">The dictionary with data that where read</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The connected controlboxes with the communication errors</param>
        ''' <param name="lstConnectedControlboxInfo">The list of the connected controlboxes where the read should used 
        ''' if the list is null all controlboxes in the network will used</param>
        ''' <returns>CommunicationErrors: 0 = NoError</returns>
        Public Overloads Function readFactoryDataFromCBAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                        aDataReadPrototype As Byte(),
                                                                        ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()),
                                                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                        Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                                                       ) As enCommunicationErrors


            ' Returns the last box's result. Each box's result is in
            ' dictConnectedControlboxInfoWithErrors.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            ' padlock is held for the whole run of up to five minutes.
            SyncLock padlock
                ' Locals, because the ByRef dictionaries cannot be used inside the lambda.
                Dim dictDataReadTemp As New Dictionary(Of clsConnectedControlboxInfo, Byte())
                Dim dictErrorsReadTemp As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

                If Task.Run(Sub()
                                Dim oKeyList As New List(Of clsConnectedControlboxInfo)

                                ' The caller's list is used as is. A repeated box in it makes Add
                                ' throw.
                                If lstConnectedControlboxInfo IsNot Nothing Then
                                    oKeyList = lstConnectedControlboxInfo
                                Else
                                    ' The box list is read once when the task starts.
                                    Dim lstConnectedControlboxes As New List(Of clsConnectedControlboxInfo)(Me.ConnectedControlboxInfoList)
                                    For Each oConnectedControlBox As clsConnectedControlboxInfo In lstConnectedControlboxes
                                        oKeyList.Add(oConnectedControlBox)
                                    Next
                                End If

                                For Each oKey As clsConnectedControlboxInfo In oKeyList
                                    ' Each box gets its own copy of the prototype, so the arrays
                                    ' in dictDataRead are not shared. ReDim Preserve then fixes
                                    ' the length at 484 bytes. For example, a 600-byte prototype
                                    ' keeps only its first 484 bytes, and a 100-byte one is padded
                                    ' with 384 zero bytes.
                                    Dim aData As Byte() = If(aDataReadPrototype Is Nothing, Nothing, CType(aDataReadPrototype.Clone(), Byte()))

                                    'Set amount of bytes to read. We just read the first 2 write-banks of data over the RAM-addresses.
                                    'Adjust length of the ByteArray
                                    ReDim Preserve aData(483)
                                    CommunicationError = readFactoryDataFromCB(oKey, aData)
                                    dictErrorsReadTemp.Add(oKey, CommunicationError)
                                    ' The data is stored even when the read failed, so check the
                                    ' matching entry in the error dictionary before using it.
                                    dictDataReadTemp.Add(oKey, aData)

                                Next

                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                Else
                    ' Both dictionaries then cover only the boxes done before the time-out.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

                dictDataRead = dictDataReadTemp
                dictConnectedControlboxInfoWithErrors = dictErrorsReadTemp
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function

        ''' <summary>
        ''' verifies the factory data from the currently connected control box.
        ''' The verify data can only optionally be comitted. If bCommit is specified,
        ''' then the communication busystate is checked and a busy error is returned if
        ''' the control box is currently not responding.
        ''' </summary>
        ''' <param name="oCCThreadHandling">Pausing or resuming CC-thread sending and receiving</param>
        ''' <param name="aDataVerify">data verify</param>
        ''' <param name="bCommit">The verified data should be committed</param>
        ''' <returns>CommunicationErrors: 0 = NoError</returns>
        Public Overloads Function verifyFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling,
                                           aDataVerify As Byte(),
                                           Optional bCommit As Boolean = False) As enCommunicationErrors

            ' Stays NoError unless the verify or the time-out sets it.
            Dim oCommErr As enCommunicationErrors = enCommunicationErrors.OK

            ' Paused outside the lock and resumed with Check4Alive after it, even on time-out.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock padlock

                Dim oTask As Task = Task.Run(Sub()
                                ' Delegates to the base task for the first connected box. The
                                ' thread handling is done only in this method.
                                oCommErr = verifyFactoryImage(aDataVerify, bCommit)
                            End Sub)
                If oTask.Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                    ' no changes to CommunciationError
                Else
                    oTask.Wait()
                    ' The task is not cancelled, so TimeoutError is returned once the verify
                    ' has finished.
                    oCommErr = enCommunicationErrors.TimeoutError
                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommErr

        End Function

        ''' <summary>
        ''' Verifies the factory image all connected control box list.
        ''' </summary>
        ''' <param name="oCCThreadHandling">The o cc thread handling.</param>
        ''' <param name="aDataVerify">The data to verify.</param>
        ''' <param name="bCommit">if set to <c>true</c> [b commit].</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">The dictionary with the conncetedcontrolboxinfo with an error code.</param>
        ''' <param name="lstConnectedControlboxInfo">The list of connected controlbox info.</param>
        ''' <returns>The error during the verify to the connected controlboxes.</returns>
#If GUI_PER_BOX_OVERLOADS Then
        ' left out of the build: the per-box overload this calls is held by no file of the repo
        Public Overloads Function verifyFactoryImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                     aDataVerify As Byte(),
                                                                     Optional bCommit As Boolean = False,
                                                                     Optional bSendConnect As Boolean = True,
                                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                     Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                                                    ) As enCommunicationErrors

            ' Returns the last box's result. Each box's result is in dict.
            Dim CommunicationError As enCommunicationErrors = enCommunicationErrors.OK
            pauseCCThreadIfNecessary(oCCThreadHandling)


            ' padlock is held for the whole run of up to five minutes.
            SyncLock padlock
                ' Local, because the ByRef dictionary cannot be captured by the lambda.
                Dim dict = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

                If Task.Run(Sub()
                                Dim oKeyList As New List(Of clsConnectedControlboxInfo)

                                ' The caller's list is used directly. A repeated box in it makes
                                ' dict.Add throw.
                                If lstConnectedControlboxInfo IsNot Nothing Then
                                    oKeyList = lstConnectedControlboxInfo
                                Else
                                    ' The box list is read once when the task starts.
                                    Dim lstConnectedControlboxes As New List(Of clsConnectedControlboxInfo)(Me.ConnectedControlboxInfoList)
                                    For Each oConnectedControlBox As clsConnectedControlboxInfo In lstConnectedControlboxes
                                        oKeyList.Add(oConnectedControlBox)
                                    Next
                                End If

                                For Each oKey As clsConnectedControlboxInfo In oKeyList
                                    CommunicationError = verifyFactoryImage(enCCThreadHandling.NONE, oKey, Nothing, False, aDataVerify, 0, bSendConnect, bCommit)
                                    dict.Add(oKey, CommunicationError)
                                Next

                            End Sub).Wait(TimeSpan.FromMilliseconds(300000)) = True Then
                Else
                    ' dict then holds only the boxes verified before the time-out.
                    CommunicationError = enCommunicationErrors.TimeoutError
                End If

                dictConnectedControlboxInfoWithErrors = dict
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return CommunicationError

        End Function
#End If

#End Region

    End Class

End Namespace
