' Drives factory-data reads, factory-image verification, S0 reset and reload-default commands, and
' image downloads across one or many connected control boxes. Each operation returns an
' enCommunicationErrors code. Most operations come in three layers: a wrapper that targets
' FirstConnectedControlboxInfo or ConnectedControlboxInfoList, a list overload that loops over
' boxes, and a single-box overload that does the work. The list overloads can call
' connectControlbox before each box. They keep going after a failure, record every failing box
' with its code in a freshly created ByRef dictionary, and return the last failure seen. The
' single-box download checks EpromImage, writes it with writeDataToCB, checks the returned byte
' count, writes name and parametrization data for non-dongle targets, and commits only on request;
' the verify and version-check paths are built on top of it.
Imports Garrovik.Communication
Imports Garrovik.Communication.clsCommError
Imports Garrovik.Tools
Imports Garrovik.Tools.Logging

Namespace CommHigh

    Partial Public MustInherit Class clsCommunicationBaseHandler

        ''#############################################################################################################################################

#Region "FACTORY IMAGE"


        ''' <summary>
        ''' Reads the factory data
        ''' Wraps the overloaded readFactoryDataFromCB-Routine
        ''' </summary>
        Protected Function readFactoryDataFromCB(ByRef aDataRead As Byte()) As enCommunicationErrors
            ' Forwards to the single-box overload for FirstConnectedControlboxInfo; aDataRead is
            ' passed on ByRef, so the caller receives whatever array that overload leaves in it.
            Return readFactoryDataFromCB(FirstConnectedControlboxInfo, aDataRead)
        End Function

        ''' <summary>
        ''' Reads the factory data
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Function readFactoryDataFromCB(aDataReadPrototype As Byte(), ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' A fresh dictionary replaces anything the caller passed in. Every box starts out
            ' mapped to the same aDataReadPrototype array. The dictionary overload clones it per
            ' box before reading, so one box's read cannot overwrite another box's buffer.
            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())
            For Each oConnectedControlboxInfo In ConnectedControlboxInfoList
                ' Dictionary.Add throws on a duplicate key, so ConnectedControlboxInfoList must
                ' not hold the same box twice. An empty list yields an empty dictionary, no reads
                ' and the zero starting code.
                dictDataRead.Add(oConnectedControlboxInfo, aDataReadPrototype)
            Next

            ' Boxes whose read fails keep the shared prototype array as their value; use
            ' dictConnectedControlboxInfoWithErrors to tell them apart from successful reads.
            Return readFactoryDataFromCB(dictDataRead, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Reads the factory data
        ''' for each cb of the dictionary
        ''' </summary>
        Protected Function readFactoryDataFromCB(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Starts at zero and is overwritten by each failing box's code, so the result is the
            ' last failure in iteration order; with no failures it stays zero. Example: three
            ' boxes returning OK, X, Y give Y, and the error dictionary holds the X and Y boxes.
            Dim enErrorCode As enCommunicationErrors = 0

            ' Always replaced with a new dictionary, so results never accumulate across calls; a
            ' caller that omits the argument cannot see which boxes failed.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' Iterates a ToList snapshot because the loop writes new arrays back into
            ' dictDataRead; enumerating the snapshot keeps those writes off the collection being
            ' walked.
            For Each kvpDataRead In dictDataRead.ToList()
                ' Each read gets its own copy of the entry's buffer; Clone on a Byte array returns
                ' a new array of the same length, so the prototype or caller array stays
                ' untouched.
                Dim aDataRead As Byte() = CType(kvpDataRead.Value.Clone(), Byte())
                Dim ecErrorReturn As enCommunicationErrors = readFactoryDataFromCB(kvpDataRead.Key, aDataRead)

                ' On failure the entry keeps its original buffer rather than the array the failed
                ' read may have partly filled.
                If ecErrorReturn <> enCommunicationErrors.OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(kvpDataRead.Key, ecErrorReturn)
                ElseIf dictDataRead.ContainsKey(kvpDataRead.Key) Then
                    ' Only successful reads replace the entry, so afterwards the dictionary holds
                    ' read data for good boxes and the untouched input for failed ones.
                    dictDataRead(kvpDataRead.Key) = aDataRead
                End If
            Next

            Return enErrorCode
        End Function



        ''' <summary>
        ''' Verifies the factory image
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Function verifyFactoryImageAllConnectedControlboxList(aDataVerify As Byte(), Optional bCommit As Boolean = False, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Passes the shared ConnectedControlboxInfoList itself, so boxes are handled in its
            ' order.
            Return verifyFactoryImage(ConnectedControlboxInfoList, aDataVerify, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Verifies the factory image
        ''' for each cb of the list
        ''' </summary>
        Protected Function verifyFactoryImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), aDataVerify As Byte(), Optional bCommit As Boolean = False, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim enErrorCode As enCommunicationErrors = 0
            Dim ecErrorReturn As enCommunicationErrors

            ' Replaced on every call and filled only with boxes whose verification or commit did
            ' not return OK.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                ' When bSendConnect is set, each box is connected before its check; the return of
                ' connectControlbox is not examined, so a failed connect shows up only through the
                ' verify result.
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                ' Failures do not stop the loop; the remaining boxes are still verified and, when
                ' bCommit is set, committed if they match.
                ecErrorReturn = verifyFactoryImage(oConnectedControlboxInfo, aDataVerify, bCommit)
                If ecErrorReturn <> enCommunicationErrors.OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If
            Next

            Return enErrorCode
        End Function

        ''' <summary>
        ''' Single-box worker: compares the box's factory image with aDataVerify through
        ''' verifyFactoryImageUploadCompareCheck and, on success, optionally commits.
        ''' </summary>
        Private Function verifyFactoryImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataVerify As Byte(), Optional bCommit As Boolean = False) As enCommunicationErrors
            Dim ecErrorCode As enCommunicationErrors = enCommunicationErrors.OK

            ' START/STOP debug entries bracket the comparison; the STOP entry is INFORMATION on a
            ' match and CRITICAL with NOT_OK otherwise.
            clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.OTHER)
            ecErrorCode = verifyFactoryImageUploadCompareCheck(oConnectedControlboxInfo, aDataVerify)

            If ecErrorCode = enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "STOP", "CT-CMD", enLogType.INFORMATION, enLogStatus.OTHER)
                ' Commit runs only after a byte-exact match, so a mismatching factory image is
                ' never committed. A commit error replaces OK as the result.
                If bCommit Then
                    Dim oCommitError As Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors
                    ecErrorCode = commitWrittenFactoryDataToCB(oConnectedControlboxInfo, oCommitError)
                End If
            Else
                ' The compare routine's code is returned as-is, whatever failure it reports.
                clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "STOP", "CT-CMD", enLogType.CRITICAL, enLogStatus.NOT_OK)
            End If

            Return ecErrorCode
        End Function


#End Region

        ''#############################################################################################################################################

#Region "S0 COMMANDS"

        ''' <summary>
        ''' Sends the S0 reset command
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Function sendS0ResetCMDAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Runs on the shared connected list; unlike the download and verify loops, the S0
            ' loops never call connectControlbox first.
            Return sendS0ResetCMD(ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Sends the S0 reset command
        ''' for each cb of the list
        ''' </summary>
        Protected Function sendS0ResetCMD(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim enErrorCode As enCommunicationErrors = 0
            Dim ecErrorReturn As enCommunicationErrors

            ' Fresh error dictionary per call; a box failing the reset is recorded and the loop
            ' continues with the next box.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                ' Boxes receive the command one after another in list order, with no waiting or
                ' retry between them in this loop.
                ecErrorReturn = sendS0ResetCMD(oConnectedControlboxInfo)
                If ecErrorReturn <> enCommunicationErrors.OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If
            Next

            ' Returns the last failing code, or the zero starting value when every box reports OK
            ' or the list is empty.
            Return enErrorCode
        End Function


        ''' <summary>
        ''' Sends the S0 reload default command
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Function sendS0DefaultAdaptiveAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Same shape as the reset pair: shared list, no connect step, per-box errors
            ' collected.
            Return sendS0DefaultAdaptive(ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Sends the S0 reload default command
        ''' for each cb of the list
        ''' </summary>
        Protected Function sendS0DefaultAdaptive(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim enErrorCode As enCommunicationErrors = 0
            Dim ecErrorReturn As enCommunicationErrors

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                ' Each box's reload-default result is checked on its own; an earlier failure does
                ' not skip later boxes.
                ecErrorReturn = sendS0DefaultAdaptive(oConnectedControlboxInfo)
                If ecErrorReturn <> enCommunicationErrors.OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If
            Next

            ' As in sendS0ResetCMD, the last failure in list order is what the caller sees.
            Return enErrorCode
        End Function


#End Region

        ''#############################################################################################################################################

#Region "RESTART BROADCAST"


#End Region

        ''#############################################################################################################################################

#Region "DOWNLOAD IMAGE"

        ''' <summary>
        ''' Downloads Image
        ''' Wraps the overloaded Downloadimage-Routine
        ''' </summary>
        Protected Function downloadImage(bUseImageFileInfo As Boolean, _
                                         Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            ' Forwards bUseImageFileInfo and bDongle to the three-argument single-box overload for
            ' FirstConnectedControlboxInfo.
            Return downloadImage(FirstConnectedControlboxInfo, _
                                    bUseImageFileInfo, _
                                    bDongle)
        End Function

        ''' <summary>
        ''' Downloads Image
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Function downloadImageAllConnectedControlboxList(bUseImageFileInfo As Boolean, _
                                                                   Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Uses the list overload with bSendConnect, so each box may be connected before its
            ' download.
            Return downloadImage(ConnectedControlboxInfoList, _
                                 bUseImageFileInfo, _
                                 bSendConnect, _
                                 dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Downloads the image for a list of connected controlboxinfos
        ''' for each cb of the list
        ''' </summary>
        Protected Function downloadImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                            bUseImageFileInfo As Boolean, _
                                            Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim enErrorCode As enCommunicationErrors = 0
            Dim ecErrorReturn As enCommunicationErrors

            ' Replaced per call; every failed box is recorded with its own code while the loop
            ' continues.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                ' bDongle is fixed to False here, so this loop never produces the dongle-specific
                ' error codes.
                ecErrorReturn = downloadImage(oConnectedControlboxInfo, _
                                              bUseImageFileInfo, _
                                              False)

                If ecErrorReturn <> enCommunicationErrors.OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If

            Next

            Return enErrorCode
        End Function





        ''' <summary>
        ''' Downloads Image
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Function downloadImageAllConnectedControlboxList(bCommit As Boolean, bBeginParameterDownload As Boolean, bUseImageFileInfo As Boolean, Optional ByVal bWriteDisplayedControlboxName As Boolean = True, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Forwards every flag unchanged, in the same order, to the list overload below.
            Return downloadImage(ConnectedControlboxInfoList, bCommit, bBeginParameterDownload, bUseImageFileInfo, bWriteDisplayedControlboxName, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Downloads the image for a list of connected controlboxinfos
        ''' for each cb of the list
        ''' </summary>
        Protected Function downloadImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), bCommit As Boolean, bBeginParameterDownload As Boolean, bUseImageFileInfo As Boolean, Optional ByVal bWriteDisplayedControlboxName As Boolean = True, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim enErrorCode As enCommunicationErrors = 0
            Dim ecErrorReturn As enCommunicationErrors

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                ' The arguments are positional: bDongle is False and bWriteDisplayedControlboxName
                ' comes last. Swapping them would put the name flag into the dongle slot, which
                ' skips the name and parametrization writes and changes the error codes.
                ecErrorReturn = downloadImage(oConnectedControlboxInfo, _
                                              bCommit, _
                                              bBeginParameterDownload, _
                                              bUseImageFileInfo, _
                                              False, _
                                              bWriteDisplayedControlboxName)
                If ecErrorReturn <> enCommunicationErrors.OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If


            Next

            Return enErrorCode
        End Function

        Protected Function downloadImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, bCommit As Boolean, bBeginParameterDownload As Boolean, bUseImageFileInfo As Boolean, _
                                           Optional ByVal bDongle As Boolean = False, Optional bWriteDisplayedControlboxName As Boolean = True) As enCommunicationErrors
            ' Holds writeDataToCB's return: a negative value is logged as an error code, otherwise
            ' it is logged as a byte count.
            Dim intResult As Integer = 0

            clsFastDebugLogger.doFastLoggingDebugMode("downloadImage", "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.OTHER)
            ' Checked before any write; a missing image returns E_LOAD_IMAGE_FILE after the START
            ' log entry, with no STOP entry.
            If EpromImage Is Nothing Then
                Return enCommunicationErrors.E_LOAD_IMAGE_FILE
            End If
            ' bBeginParameterDownload is passed straight through to writeDataToCB together with
            ' the whole EpromImage.
            intResult = writeDataToCB(oConnectedControlboxInfo, EpromImage, bBeginParameterDownload)

            ' Negative results count as write failures; the target type picks the returned code,
            ' and the raw code appears only in the log.
            If intResult < 0 Then
                clsFastDebugLogger.doFastLoggingDebugMode("downloadImage", "STOP - ErrorCode " & intResult, "CT-CMD", enLogType.CRITICAL, enLogStatus.NOT_OK)
                If Not bDongle Then
                    Return enCommunicationErrors.E_WRITE_IMAGE_FILE
                Else
                    Return enCommunicationErrors.E_EMBEDDED_DONGLE_DOWNLOAD_IMAGE_FAILED
                End If
            ElseIf intResult > 0 AndAlso intResult <> EpromImage.Length Then
                clsFastDebugLogger.doFastLoggingDebugMode("downloadImage", "STOP - ByteCount " & intResult, "CT-CMD", enLogType.CRITICAL, enLogStatus.NOT_OK)
                If Not bDongle Then
                    Return enCommunicationErrors.E_WRITE_IMAGE_FILE
                Else
                    Return enCommunicationErrors.E_EMBEDDED_DONGLE_DOWNLOAD_IMAGE_FAILED
                End If
            End If

            ' Dongle targets skip the displayed-name and parametrization writes. The outcome of
            ' those two calls does not change the returned code.
            If Not bDongle Then
                If bWriteDisplayedControlboxName Then
                    writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, bUseImageFileInfo)
                End If
                writeParametrizationInfos(oConnectedControlboxInfo)
            End If

            ' Without bCommit the method returns OK once the write checks pass; with it, the
            ' commit routine's result becomes the return value.
            If bCommit Then
                Return commitWrittenDataToCB(oConnectedControlboxInfo, bDongle)
            End If
            Return enCommunicationErrors.OK
        End Function


#End Region

        ''#############################################################################################################################################

#Region "DOWNLOAD IMAGE 2"

        ''' <summary>
        ''' Downloads Image, Checks Version and Verifys
        ''' Wraps the overloaded Downloadimage-Routine
        ''' </summary>
        Protected Overridable Function downloadVerifyVersionCheckOfImage(ByVal bVerify As Boolean, ByVal bVersioncheck As Boolean, bUseImageFileInfo As Boolean, bDownwardCompatibilityOnly As Boolean, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            ' Forwards iVerifyImageSize to the single-box worker. The list overload has no such
            ' parameter, so list callers always use the default of -1.
            Return downloadVerifyVersionCheckOfImage(FirstConnectedControlboxInfo, _
                                                    bVerify, _
                                                    bVersioncheck, _
                                                    bUseImageFileInfo, _
                                                    bDownwardCompatibilityOnly, _
                                                    iVerifyImageSize)
        End Function

        ''' <summary>
        ''' Downloads Image, Checks Version and Verifys
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Overridable Function downloadVerifyVersionCheckOfImageAllConnectedControlboxList(ByVal bVerify As Boolean, ByVal bVersioncheck As Boolean, bUseImageFileInfo As Boolean, bDownwardCompatibilityOnly As Boolean, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Passes the shared connected list; bSendConnect decides whether each box is connected
            ' before its version check.
            Return downloadVerifyVersionCheckOfImage(ConnectedControlboxInfoList, _
                                    bVerify, _
                                    bVersioncheck, _
                                    bUseImageFileInfo, _
                                    bDownwardCompatibilityOnly, _
                                    bSendConnect, _
                                    dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Downloads Image, Checks Version and Verifys
        ''' for each cb of the list
        ''' </summary>
        Protected Overridable Function downloadVerifyVersionCheckOfImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                                                    ByVal bVerify As Boolean, _
                                                                    ByVal bVersioncheck As Boolean, _
                                                                    bUseImageFileInfo As Boolean, _
                                                                    bDownwardCompatibilityOnly As Boolean, _
                                                                    Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim enErrorCode As enCommunicationErrors = 0
            Dim ecErrorReturn As enCommunicationErrors

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' Each box is connected when requested and processed in turn; a version-check or
            ' download failure is recorded and the loop moves on.
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                ecErrorReturn = downloadVerifyVersionCheckOfImage(oConnectedControlboxInfo, _
                                                        bVerify, _
                                                        bVersioncheck, _
                                                        bUseImageFileInfo, _
                                                        bDownwardCompatibilityOnly)
                If ecErrorReturn <> enCommunicationErrors.OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If
            Next

            Return enErrorCode
        End Function


        ''' <summary>
        ''' Single-box sequence: an optional version check, then either download-and-verify or a
        ''' committed download without verification.
        ''' </summary>
        Private Function downloadVerifyVersionCheckOfImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bVerify As Boolean, _
                                                    ByVal bVersioncheck As Boolean, _
                                                    bUseImageFileInfo As Boolean, _
                                                    bDownwardCompatibilityOnly As Boolean, _
                                                    Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors

            Dim ecErrorCode As enCommunicationErrors = enCommunicationErrors.OK

            ' The version check runs first with its second argument fixed at False; a non-OK
            ' result means nothing is written to that box.
            If bVersioncheck Then
                ecErrorCode = checkImageVersion(oConnectedControlboxInfo, False, bUseImageFileInfo, bDownwardCompatibilityOnly)
            End If

            If ecErrorCode = enCommunicationErrors.OK Then
                If bVerify Then
                    ' Verify path: writes without commit, then runs verifyImage with
                    ' iVerifyImageSize passed through.
                    ecErrorCode = downloadImageAndVerify(oConnectedControlboxInfo, bUseImageFileInfo, False, True, iVerifyImageSize)
                Else
                    ' Non-verify path: writes with bCommit and bBeginParameterDownload both True,
                    ' bDongle False and name writing on, so the image is committed without a
                    ' read-back check.
                    ecErrorCode = downloadImage(oConnectedControlboxInfo, True, True, bUseImageFileInfo, False, True)
                End If
            End If

            Return ecErrorCode
        End Function

#End Region

        ''#############################################################################################################################################

#Region "DOWNLOAD AND VERIFY IMAGE"

        ''' <summary>
        ''' Downloads the image with the image filename or the prepared dictionary stored image and verifies it
        ''' Wraps the overloaded Downloadimage-Routine
        ''' </summary>
        Protected Function downloadImageAndVerify(bUseImageFileInfo As Boolean, _
                                                  Optional ByVal bDongle As Boolean = False, _
                                                  Optional bWriteDisplayedControlboxName As Boolean = True, _
                                                  Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            ' Forwards to the private single-box worker for FirstConnectedControlboxInfo; among
            ' the download-and-verify entries in this file, only this wrapper can request dongle
            ' handling.
            Return downloadImageAndVerify(FirstConnectedControlboxInfo, bUseImageFileInfo, bDongle, bWriteDisplayedControlboxName, iVerifyImageSize)
        End Function

        ''' <summary>
        ''' Downloads the image with the image filename or the prepared dictionary stored image and verifies it
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Function downloadImageAndVerifyAllConnectedControlboxList(bUseImageFileInfo As Boolean, Optional bWriteDisplayedControlboxName As Boolean = True, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return downloadImageAndVerify(ConnectedControlboxInfoList, bUseImageFileInfo, bWriteDisplayedControlboxName, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function


        ''' <summary>
        ''' Downloads the image with the image filename or the prepared dictionary stored image and verifies it
        ''' for each cb of the list
        ''' </summary>
        Protected Function downloadImageAndVerify(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), bUseImageFileInfo As Boolean, _
                                                  Optional bWriteDisplayedControlboxName As Boolean = True, _
                                                  Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim enErrorCode As enCommunicationErrors = 0
            Dim ecErrorReturn As enCommunicationErrors

            ' Fresh error dictionary per call, filled only with failing boxes.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                ' bDongle is fixed to False and iVerifyImageSize to -1 for every box in the list.
                ecErrorReturn = downloadImageAndVerify(oConnectedControlboxInfo, _
                                                       bUseImageFileInfo, _
                                                       False, _
                                                       bWriteDisplayedControlboxName, _
                                                       -1)
                If ecErrorReturn <> enCommunicationErrors.OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If
            Next

            Return enErrorCode
        End Function


        ''' <summary>
        ''' Downloads without committing, then verifies; the verification result is returned.
        ''' </summary>
        Private Function downloadImageAndVerify(oConnectedControlboxInfo As clsConnectedControlboxInfo, bUseImageFileInfo As Boolean, _
                                                Optional ByVal bDongle As Boolean = False, _
                                                Optional bWriteDisplayedControlboxName As Boolean = True, _
                                                Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim ecErrorCode As enCommunicationErrors

            ' This write uses bCommit False and bBeginParameterDownload True.
            ecErrorCode = downloadImage(oConnectedControlboxInfo, _
                                        False, _
                                        True, _
                                        bUseImageFileInfo, _
                                        bDongle, _
                                        bWriteDisplayedControlboxName)
            ' Every download failure, including a missing EpromImage (E_LOAD_IMAGE_FILE), is
            ' collapsed to the generic write-failure code for the target type, and verifyImage is
            ' not called.
            If ecErrorCode <> enCommunicationErrors.OK Then
                If Not bDongle Then
                    Return enCommunicationErrors.E_WRITE_IMAGE_FILE
                Else
                    Return enCommunicationErrors.E_EMBEDDED_DONGLE_DOWNLOAD_IMAGE_FAILED
                End If
            End If

            ' Runs only after a successful write, and its code is returned unchanged, whether OK
            ' or not.
            ecErrorCode = verifyImage(oConnectedControlboxInfo, _
                                      True, _
                                      bDongle, _
                                      iVerifyImageSize)
            Return ecErrorCode
        End Function

#End Region

        ''#############################################################################################################################################

#Region "BUILD IMAGE"

        ''' <summary>
        ''' Builds the image
        ''' Wraps the overloaded buildImage-Routine
        ''' </summary>
        ''' <param name="oController"></param>
        Public Overloads Function buildImage(
            oController As ObjectData.IPSCreator,
            oFirmwarePlatform As ObjectData.enFirmwarePlatform,
            oFirmware As ObjectData.clsFirmware) As enCommunicationErrors
            ' Forwards the three arguments plus False and Nothing to the five-parameter buildImage
            ' overload; this wrapper adds no checks of its own.
            Return buildImage(oController, oFirmwarePlatform, oFirmware, False, Nothing)

        End Function

#End Region

    End Class

End Namespace
