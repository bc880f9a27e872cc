Imports Garrovik.Communication
Imports Garrovik.Communication.clsCommError
Imports Garrovik.Tools
Imports Garrovik.Tools.Logging

Namespace CommHigh

    Partial Public MustInherit Class clsCommunicationBaseHandler

        ''#############################################################################################################################################

#Region "FACTORY IMAGE"

        ''' <summary>
        ''' Uploads the factory image of the given controlbox
        ''' </summary>
        Private Function uploadFactoryImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead As Byte(), intEPROMImageSize As Integer) As enCommunicationErrors
            Dim ecErrorCode As enCommunicationErrors = enCommunicationErrors.S_OK

            ' Rejects 0 and negative sizes, so the ReDim below never produces an empty or invalid
            ' buffer.
            If intEPROMImageSize <= 0 Then
                Return enCommunicationErrors.E_INVALID_PARAMETER
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("uploadFactoryImage", "START", "CT-CMD", enLogType.INFO, enLogStatus.ONLY_MESSAGEBOXTEXT)
            ' ReDim without Preserve replaces the caller's array, so any array passed in is
            ' discarded. The result holds exactly intEPROMImageSize bytes, indices 0 to size - 1.
            ReDim aDataRead(intEPROMImageSize - 1)
            ecErrorCode = readFactoryDataFromCB(oConnectedControlboxInfo, aDataRead)

            If ecErrorCode <> enCommunicationErrors.S_OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("uploadFactoryImage", "STOP", "CT-CMD", enLogType.CRITICAL, enLogStatus.NOT_OK)
                Return ecErrorCode
            End If

            Return enCommunicationErrors.S_OK
        End Function

        ''' <summary>
        ''' Reads the factory data
        ''' Wraps the overloaded readFactoryDataFromCB-Routine
        ''' </summary>
        Protected Function readFactoryDataFromCB(ByRef aDataRead As Byte()) As enCommunicationErrors
            ' Acts only on FirstConnectedControlboxInfo and never calls connectControlbox, unlike
            ' the list overloads.
            Return readFactoryDataFromCB(FirstConnectedControlboxInfo, aDataRead)
        End Function

        ''' <summary>
        ''' Reads the factory data
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Function readFactoryDataFromCB(aDataReadPrototype As Byte(), ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())
            For Each oConnectedControlboxInfo In ConnectedControlboxInfoList
                ' Every box gets the same array reference. This is only harmless because the
                ' dictionary overload clones before reading. A box listed twice in
                ' ConnectedControlboxInfoList makes Add throw ArgumentException.
                dictDataRead.Add(oConnectedControlboxInfo, aDataReadPrototype)
            Next

            Return readFactoryDataFromCB(dictDataRead, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Reads the factory data
        ''' for each cb of the dictionary
        ''' </summary>
        Protected Function readFactoryDataFromCB(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' enErrorCode starts at 0 and is returned unchanged when no box fails.
            Dim enErrorCode As enCommunicationErrors = 0

            ' Always replaced with a new dictionary, so entries passed in by the caller are lost.
            ' When the optional argument is omitted, the per-box errors are dropped.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' ToList() takes a snapshot because the loop assigns dictDataRead(key). On .NET
            ' Framework, changing a value while enumerating the dictionary itself invalidates the
            ' enumerator and throws InvalidOperationException.
            For Each kvpDataRead In dictDataRead.ToList()
                ' Each read goes into a fresh copy, so the prototype array that the other overload
                ' stores under every key is never written to. The length of the copy sets how many
                ' bytes are read. A Nothing value makes Clone throw NullReferenceException.
                Dim aDataRead As Byte() = CType(kvpDataRead.Value.Clone(), Byte())
                Dim ecErrorReturn As enCommunicationErrors = readFactoryDataFromCB(kvpDataRead.Key, aDataRead)

                ' A failed box keeps its original array in dictDataRead. Its entry then still
                ' holds the prototype content, so callers must check
                ' dictConnectedControlboxInfoWithErrors before using the data.
                If ecErrorReturn <> enCommunicationErrors.S_OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(kvpDataRead.Key, ecErrorReturn)
                ElseIf dictDataRead.ContainsKey(kvpDataRead.Key) Then
                    dictDataRead(kvpDataRead.Key) = aDataRead
                End If
            Next

            Return enErrorCode
        End Function

        Private Function readFactoryDataFromCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead As Byte()) As enCommunicationErrors
            Dim ecErrorCode As enCommunicationErrors = enCommunicationErrors.S_OK
            Dim sErrorPacket As ControlBox.SErrorPacket

            ' The buffer length decides how many bytes are read from offset 0 of the factory data.
            ' Only a negative return counts as failure, and the error packet is not inspected.
            If oConnectedControlboxInfo.Controlbox.Read(IControlBox.EnumDataLocation.FACTORY_DATA, aDataRead, 0, aDataRead.Length, sErrorPacket) < 0 Then
                ecErrorCode = enCommunicationErrors.E_READ_IMAGE_FILE
            End If

            Return ecErrorCode
        End Function

        ''' <summary>
        ''' Verifies the factory image
        ''' Wraps the overloaded verifyFactoryImage-Routine
        ''' </summary>
        Protected Function verifyFactoryImage(aDataVerify As Byte(), Optional bCommit As Boolean = False) As enCommunicationErrors
            ' Only the first connected box is verified, and no connect is sent beforehand.
            Return verifyFactoryImage(FirstConnectedControlboxInfo, aDataVerify, bCommit)
        End Function

        ''' <summary>
        ''' Verifies the factory image
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Function verifyFactoryImageAllConnectedControlboxList(aDataVerify As Byte(), Optional bCommit As Boolean = False, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return verifyFactoryImage(ConnectedControlboxInfoList, aDataVerify, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Verifies the factory image
        ''' for each cb of the list
        ''' </summary>
        Protected Function verifyFactoryImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), aDataVerify As Byte(), Optional bCommit As Boolean = False, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim enErrorCode As enCommunicationErrors = 0
            Dim ecErrorReturn As enCommunicationErrors

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' Every box is attempted even after a failure. The return value is the code of the
            ' last failing box, and earlier codes survive only in
            ' dictConnectedControlboxInfoWithErrors.
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    ' The result of connectControlbox is not checked. Only the error of the
                    ' following step is recorded for the box.
                    connectControlbox(oConnectedControlboxInfo)
                End If
                ecErrorReturn = verifyFactoryImage(oConnectedControlboxInfo, aDataVerify, bCommit)
                If ecErrorReturn <> enCommunicationErrors.S_OK Then
                    enErrorCode = ecErrorReturn
                    ' A box listed twice that fails both times makes Add throw ArgumentException.
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If
            Next

            Return enErrorCode
        End Function

        Private Function verifyFactoryImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataVerify As Byte(), Optional bCommit As Boolean = False) As enCommunicationErrors
            Dim ecErrorCode As enCommunicationErrors = enCommunicationErrors.S_OK

            clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "START", "CT-CMD", enLogType.INFO, enLogStatus.ONLY_MESSAGEBOXTEXT)
            ecErrorCode = verifyFactoryImageUploadCompareCheck(oConnectedControlboxInfo, aDataVerify)

            If ecErrorCode = enCommunicationErrors.S_OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "STOP", "CT-CMD", enLogType.INFO, enLogStatus.ONLY_MESSAGEBOXTEXT)
                ' Commit runs only after a byte-exact match, so a mismatching factory image is
                ' never committed. A commit error replaces S_OK as the result.
                If bCommit Then
                    ecErrorCode = commitWrittenFactoryDataToCB(oConnectedControlboxInfo)
                End If
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "STOP", "CT-CMD", enLogType.CRITICAL, enLogStatus.NOT_OK)
            End If

            Return ecErrorCode
        End Function

        ''' <summary>
        ''' Uploads the factory image and compares it byte by byte with the given data
        ''' </summary>
        Private Function verifyFactoryImageUploadCompareCheck(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataVerify As Byte()) As enCommunicationErrors
            Dim ecErrorCode As enCommunicationErrors = enCommunicationErrors.S_OK

            clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck", "START", "CT-CMD", enLogType.INFO, enLogStatus.ONLY_MESSAGEBOXTEXT)
            Dim intFactoryParameterSize As Integer = readFactoryParameterSize(oConnectedControlboxInfo)

            ' A size of 0 passes this check but is rejected by uploadFactoryImage, so the result
            ' is then E_INVALID_PARAMETER rather than E_VERIFY_IMAGE_FILE.
            If intFactoryParameterSize >= 0 Then
                ' The size + 1 buffer allocated here is replaced by the ReDim in
                ' uploadFactoryImage, so the compared array has exactly intFactoryParameterSize
                ' bytes. If the box reports 128, aDataVerify must also be 128 bytes long,
                ' otherwise the length check fails.
                Dim aDataRead(intFactoryParameterSize) As Byte
                ecErrorCode = uploadFactoryImage(oConnectedControlboxInfo, aDataRead, intFactoryParameterSize)

                If ecErrorCode = enCommunicationErrors.S_OK Then
                    ' Checked before the loop so the byte comparison never indexes past the end of
                    ' aDataVerify. aDataVerify must not be Nothing.
                    If aDataVerify.Length <> aDataRead.Length Then
                        Return enCommunicationErrors.E_VERIFY_IMAGE_FILE
                    End If

                    For intIndex As Integer = 0 To aDataRead.Length - 1
                        ' Stops at the first differing byte. The position of the mismatch is not
                        ' reported.
                        If aDataRead(intIndex) <> aDataVerify(intIndex) Then
                            clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck-ByteCompare", "STOP", "CT-CMD", enLogType.CRITICAL, enLogStatus.NOT_OK)
                            Return enCommunicationErrors.E_VERIFY_IMAGE_FILE
                        End If
                    Next

                    clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck", "STOP", "CT-CMD", enLogType.INFO, enLogStatus.ONLY_MESSAGEBOXTEXT)
                Else
                    clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck-Upload", "STOP", "CT-CMD", enLogType.CRITICAL, enLogStatus.NOT_OK)
                End If
            Else
                ecErrorCode = enCommunicationErrors.E_VERIFY_IMAGE_FILE
                clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImageUploadCompareCheck-Upload", "STOP", "CT-CMD", enLogType.CRITICAL, enLogStatus.NOT_OK)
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
            Return sendS0ResetCMD(ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Sends the S0 reset command
        ''' for each cb of the list
        ''' </summary>
        Protected Function sendS0ResetCMD(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim enErrorCode As enCommunicationErrors = 0
            Dim ecErrorReturn As enCommunicationErrors

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' The S0 loops do not call connectControlbox, unlike the download and verify loops.
            ' Every box is attempted, and the last failure code is returned.
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                ecErrorReturn = sendS0ResetCMD(oConnectedControlboxInfo)
                If ecErrorReturn <> enCommunicationErrors.S_OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If
            Next

            Return enErrorCode
        End Function

        Private Function sendS0ResetCMD(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Dim ecErrorCode As enCommunicationErrors = enCommunicationErrors.S_OK

            ' Any negative return from the box is reported as E_SEND_S0_COMMAND.
            If oConnectedControlboxInfo.Controlbox.SendS0ResetCommand() < 0 Then
                ecErrorCode = enCommunicationErrors.E_SEND_S0_COMMAND
            End If

            Return ecErrorCode
        End Function

        ''' <summary>
        ''' Sends the S0 reload default command
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Function sendS0DefaultAdaptiveAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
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
                ecErrorReturn = sendS0DefaultAdaptive(oConnectedControlboxInfo)
                If ecErrorReturn <> enCommunicationErrors.S_OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If
            Next

            Return enErrorCode
        End Function

        Private Function sendS0DefaultAdaptive(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Dim ecErrorCode As enCommunicationErrors = enCommunicationErrors.S_OK

            ' Reload default uses the same error code as reset, so the code alone does not tell
            ' the two commands apart.
            If oConnectedControlboxInfo.Controlbox.SendS0ReloadDefault() < 0 Then
                ecErrorCode = enCommunicationErrors.E_SEND_S0_COMMAND
            End If

            Return ecErrorCode
        End Function

#End Region

        ''#############################################################################################################################################

#Region "RESTART BROADCAST"

        ''' <summary>
        ''' Sends the restart broadcast over the serial port
        ''' </summary>
        Protected Function sendRestartBroadcast() As enCommunicationErrors
            ' Sent once over the serial port of CBCommunicationObject rather than addressed to
            ' each connected box. A zero or positive return counts as success.
            If USB2LogicDrive.SendRestartBroadcast(CBCommunicationObject.SerialPort, USB2LogicDrive.EnumUSB2LogicDriveBroadcastRestartCMD.RESTART) >= 0 Then
                Return enCommunicationErrors.S_OK
            End If

            Return enCommunicationErrors.E_SEND_RESTART_BROADCAST
        End Function

#End Region

        ''#############################################################################################################################################

#Region "DOWNLOAD IMAGE"

        ''' <summary>
        ''' Downloads Image
        ''' Wraps the overloaded Downloadimage-Routine
        ''' </summary>
        Protected Function downloadImage(bUseImageFileInfo As Boolean, _
                                         Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            ' Only the first connected box is written, and this path always commits.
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

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' Every box is attempted even after a failure. The last failing code is returned, and
            ' earlier codes are kept only in the error dictionary.
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                ' bDongle is fixed to False, so every box in the list is committed and gets its
                ' displayed name written.
                ecErrorReturn = downloadImage(oConnectedControlboxInfo, _
                                              bUseImageFileInfo, _
                                              False)

                If ecErrorReturn <> enCommunicationErrors.S_OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If

            Next

            Return enErrorCode
        End Function


        ''' <summary>
        ''' Short form used by downloadImage(bUseImageFileInfo, bDongle) and by the matching list
        ''' loop. It always sets bCommit, bBeginParameterDownload and bWriteDisplayedControlboxName
        ''' to True. A three-argument call resolves to this overload. Adding a fourth Boolean
        ''' switches to the overload whose second parameter is bCommit, which shifts the meaning of
        ''' every argument.
        ''' </summary>
        Private Function downloadImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, bUseImageFileInfo As Boolean, _
                                       Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            Return downloadImage(oConnectedControlboxInfo, True, True, _
                                 bUseImageFileInfo, bDongle, True)

        End Function


        ''' <summary>
        ''' Downloads Image
        ''' Wraps the overloaded Downloadimage-Routine
        ''' </summary>
        Protected Function downloadImage(bCommit As Boolean, bBeginParameterDownload As Boolean, bUseImageFileInfo As Boolean, _
                                         Optional ByVal bDongle As Boolean = False, Optional bWriteDisplayedControlboxName As Boolean = True) As enCommunicationErrors
            ' Only the first connected box is written, and no connect is sent beforehand.
            Return downloadImage(FirstConnectedControlboxInfo, _
                                    bCommit, _
                                    bBeginParameterDownload, _
                                    bUseImageFileInfo, _
                                    bDongle, _
                                    bWriteDisplayedControlboxName)
        End Function

        ''' <summary>
        ''' Downloads Image
        ''' for each cb of ConnectedControlboxInfoList
        ''' </summary>
        Protected Function downloadImageAllConnectedControlboxList(bCommit As Boolean, bBeginParameterDownload As Boolean, bUseImageFileInfo As Boolean, Optional ByVal bWriteDisplayedControlboxName As Boolean = True, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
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
            ' Every box is attempted even after a failure. The last failing code is returned, and
            ' earlier codes are kept only in the error dictionary.
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                ' bDongle is fixed to False. Dongle downloads exist only in the single-box
                ' overloads.
                ecErrorReturn = downloadImage(oConnectedControlboxInfo, _
                                              bCommit, _
                                              bBeginParameterDownload, _
                                              bUseImageFileInfo, _
                                              False, _
                                              bWriteDisplayedControlboxName)
                If ecErrorReturn <> enCommunicationErrors.S_OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If


            Next

            Return enErrorCode
        End Function

        Protected Function downloadImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, bCommit As Boolean, bBeginParameterDownload As Boolean, bUseImageFileInfo As Boolean, _
                                           Optional ByVal bDongle As Boolean = False, Optional bWriteDisplayedControlboxName As Boolean = True) As enCommunicationErrors
            Dim intResult As Integer = 0

            clsFastDebugLogger.doFastLoggingDebugMode("downloadImage", "START", "CT-CMD", enLogType.INFO, enLogStatus.ONLY_MESSAGEBOXTEXT)
            ' Checked before writeDataToCB, so nothing is written without a loaded image.
            If EpromImage Is Nothing Then
                Return enCommunicationErrors.E_LOAD_IMAGE_FILE
            End If
            intResult = writeDataToCB(oConnectedControlboxInfo, EpromImage, bBeginParameterDownload)

            If intResult < 0 Then
                clsFastDebugLogger.doFastLoggingDebugMode("downloadImage", "STOP - ErrorCode " & intResult, "CT-CMD", enLogType.CRITICAL, enLogStatus.NOT_OK)
                ' bDongle only selects which error code is reported. The list loops always pass
                ' False, so the dongle code can only come from single-box calls.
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

            ' Dongle downloads skip the displayed name and the parametrization infos. Both run
            ' only after a successful image write and before any commit.
            If Not bDongle Then
                If bWriteDisplayedControlboxName Then
                    writeAndVerifyDisplayedControlboxName(oConnectedControlboxInfo, bUseImageFileInfo)
                End If
                writeParametrizationInfos(oConnectedControlboxInfo)
            End If

            ' Without bCommit the written data is left uncommitted and S_OK is returned.
            ' Committing is then up to the caller.
            If bCommit Then
                Return commitWrittenDataToCB(oConnectedControlboxInfo, bDongle)
            End If
            Return enCommunicationErrors.S_OK
        End Function


#End Region

        ''#############################################################################################################################################

#Region "DOWNLOAD IMAGE 2"

        ''' <summary>
        ''' Downloads Image, Checks Version and Verifys
        ''' Wraps the overloaded Downloadimage-Routine
        ''' </summary>
        Protected Overridable Function downloadVerifyVersionCheckOfImage(ByVal bVerify As Boolean, ByVal bVersioncheck As Boolean, bUseImageFileInfo As Boolean, bDownwardCompatibilityOnly As Boolean, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            ' Only the first connected box is handled, and no connect is sent beforehand.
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
            ' Every box is attempted even after a failure. The last failing code is returned, and
            ' earlier codes are kept only in the error dictionary.
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                ' iVerifyImageSize is not forwarded, so list runs always use the default of -1.
                ecErrorReturn = downloadVerifyVersionCheckOfImage(oConnectedControlboxInfo, _
                                                        bVerify, _
                                                        bVersioncheck, _
                                                        bUseImageFileInfo, _
                                                        bDownwardCompatibilityOnly)
                If ecErrorReturn <> enCommunicationErrors.S_OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If
            Next

            Return enErrorCode
        End Function


        Private Function downloadVerifyVersionCheckOfImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bVerify As Boolean, _
                                                    ByVal bVersioncheck As Boolean, _
                                                    bUseImageFileInfo As Boolean, _
                                                    bDownwardCompatibilityOnly As Boolean, _
                                                    Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors

            Dim ecErrorCode As enCommunicationErrors = enCommunicationErrors.S_OK

            ' A failed version check returns before anything is written to the box.
            If bVersioncheck Then
                ecErrorCode = checkImageVersion(oConnectedControlboxInfo, False, bUseImageFileInfo, bDownwardCompatibilityOnly)
            End If

            If ecErrorCode = enCommunicationErrors.S_OK Then
                ' With bVerify, writing and checking go through downloadImageAndVerify. Without
                ' it, the image is written and committed in one step with no read-back.
                If bVerify Then
                    ecErrorCode = downloadImageAndVerify(oConnectedControlboxInfo, bUseImageFileInfo, False, True, iVerifyImageSize)
                Else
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
            ' Only the first connected box is handled, and no connect is sent beforehand.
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

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' Every box is attempted even after a failure. The last failing code is returned, and
            ' earlier codes are kept only in the error dictionary.
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                ' bDongle False and iVerifyImageSize -1 are fixed for every box in the list.
                ecErrorReturn = downloadImageAndVerify(oConnectedControlboxInfo, _
                                                       bUseImageFileInfo, _
                                                       False, _
                                                       bWriteDisplayedControlboxName, _
                                                       -1)
                If ecErrorReturn <> enCommunicationErrors.S_OK Then
                    enErrorCode = ecErrorReturn
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ecErrorReturn)
                End If
            Next

            Return enErrorCode
        End Function


        Private Function downloadImageAndVerify(oConnectedControlboxInfo As clsConnectedControlboxInfo, bUseImageFileInfo As Boolean, _
                                                Optional ByVal bDongle As Boolean = False, _
                                                Optional bWriteDisplayedControlboxName As Boolean = True, _
                                                Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim ecErrorCode As enCommunicationErrors

            ' bCommit is False here, so this write is not committed by downloadImage. The only
            ' step that follows is verifyImage.
            ecErrorCode = downloadImage(oConnectedControlboxInfo, _
                                        False, _
                                        True, _
                                        bUseImageFileInfo, _
                                        bDongle, _
                                        bWriteDisplayedControlboxName)
            ' Every download failure is mapped here, so E_LOAD_IMAGE_FILE from a missing
            ' EpromImage reaches the caller as E_WRITE_IMAGE_FILE or as the dongle code.
            ' Verification is never attempted after a failed write.
            If ecErrorCode <> enCommunicationErrors.S_OK Then
                If Not bDongle Then
                    Return enCommunicationErrors.E_WRITE_IMAGE_FILE
                Else
                    Return enCommunicationErrors.E_EMBEDDED_DONGLE_DOWNLOAD_IMAGE_FAILED
                End If
            End If

            ' Reached only after a successful write. bDongle and iVerifyImageSize are passed on
            ' unchanged.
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
            Return buildImage(oController, oFirmwarePlatform, oFirmware, False, Nothing)

        End Function

#End Region

    End Class

End Namespace
