' Checks that a connected control box matches the selected type and firmware revision, and moves
' the adaptive parameter image to and from the control box through its PIG_SERVICE data location.
' Every method here carries MethodImplOptions.Synchronized, so calls on one CommBase instance run
' one at a time, and the nested calls between these methods re-enter the same lock. Results travel
' as a tuple of an enCommunicationErrors code and an SCommunicationError detail: lower methods
' return OK or a specific code, and callers re-code failures while usually keeping the detail. The
' adaptive path is a write (optionally preceded by BeginParameterDownload), then an optional
' read-back with a byte compare, then ParameterCommit. DownloadAdaptiveImageAndVerify fixes that
' order so that the commit follows a matching read-back.
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.DL.DataTypes
Imports GarroVik.Communication.Controlbox

Namespace CommHigh
    Partial Public Class CommBase
        Implements IDisposable

#Region "Structure & Constant"

#Region "Constant"

#End Region

#End Region

#Region "ImageCheck"

        ''' <param name="settings">
        '''     flag1 : Connect Dongle?  or Disconnect Dongle? 
        '''     flag2 : Check Controlbox?
        '''     flag3 : Check FW REV Level for Factory System Coding ?
        ''' </param>
        ''' <remarks>Does not accept State Chnage </remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CheckImageVersion(oConnectedControlboxInfo As clsConnectedControlboxInfo, settings As (Boolean, Boolean, Boolean)) As (enCommunicationErrors, SCommunicationError)
            '###########################################################################################################
            '#End User#
            'Only to be called within the corresponding start function or within the ehanced function !
            Dim functionReturnValue As (enCommunicationErrors, SCommunicationError) = (CInt(enCommunicationErrors.OK), New SCommunicationError(ECommunicationError.Success))
            '###########################################################################################################
            Dim structRes As New SCommunicationError(ECommunicationError.Success)

            ' Start and stop entries are logged for every outcome that returns normally, including
            ' a failed connect, because this method has no early return.
            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("checkImageVersion", "START", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)

            ' The coding data held now is kept so it can be put back after the checks. Freshly
            ' parsed dongle data is used only during the type and revision comparisons and is not
            ' left on the connection info.
            Dim oOldDongleData As clsCommunicationBaseHandler.SDongleData = oConnectedControlboxInfo.ConnectedDongle

            ' A connect failure is returned unchanged and skips every step below, including the
            ' restore, because ConnectedDongle has not been touched yet.
            functionReturnValue = ConnectControlbox(oConnectedControlboxInfo)
            If functionReturnValue.Item2.IsError = False Then

                '#1 Upload and Parse CodingInfo if required
                If settings.Item1 = True Then
                    ' ParseDongleData fills this fresh SDongleData. It is assigned to
                    ' ConnectedDongle only when both the upload and the parse succeed, so a
                    ' failure leaves the existing coding data in place.
                    Dim structDongle As clsCommunicationBaseHandler.SDongleData = New clsCommunicationBaseHandler.SDongleData(True)
                    structRes = UploadDongleData(oConnectedControlboxInfo)
                    If structRes.IsError = False Then
                        structRes = ParseDongleData(oConnectedControlboxInfo, structDongle)
                        If structRes.IsError = False Then
                            oConnectedControlboxInfo.ConnectedDongle = structDongle
                        Else
                            functionReturnValue = (CInt(enCommunicationErrors.ERROR_UPDATE_CODING_INFO_PARSE), structRes)
                        End If
                    Else
                        ' An upload failure keeps its detail but gets the dongle-upload code, and
                        ' parsing is skipped.
                        functionReturnValue = (CInt(enCommunicationErrors.ERROR_UPLOAD_DONGLE_DATA_FILE), structRes)
                    End If
                End If
                '#2 Check if the selected Controlbox Type is correct.
                '   Selected value use data from the ConvigComboboxes, Actual value use data from the coding
                '   Keep in mind that the Dongle.Controlbox_Type cobo range does not match
                If functionReturnValue.Item2.IsError = False Then
                    ' The selected and actual names are filled by the check and are used only in
                    ' the log entry when they differ.
                    Dim strSelectedControlboxType As String = ""
                    Dim strActualControlboxType As String = ""
                    ' settings.Item2 and settings.Item1 are passed in as the check flags. Any
                    ' result other than OK becomes the incompatible-controlbox warning, and the
                    ' version query and revision check are skipped.
                    If oConnectedControlboxInfo.isCorrectControlboxSetForCBComm(settings.Item2, settings.Item1, strSelectedControlboxType, strActualControlboxType, False) = enCommunicationErrors.OK Then
                        '#3 Update based on version info
                        functionReturnValue = UpdateGetVersionInfo(oConnectedControlboxInfo)
                        ' Only a successful version query leads on to the revision check. A failed
                        ' one is replaced below by ERROR_UPDATE_VERSION_INFO with a
                        ' version-inconsistency detail, so the GetVersion detail does not reach
                        ' the caller.
                        If Not functionReturnValue.Item2.IsError Then
                            '#4 Check if Firmware REV is correct codes for factory
                            Dim strSelectedFWRev As String = ""
                            Dim strActualFWRev As String = ""
                            ' settings.Item3 is read only here, as the extra flag of the revision
                            ' check; the two name strings are filled for the log line below.
                            If oConnectedControlboxInfo.isCorrectFWRevisionSetForCBComm(settings.Item2, settings.Item1, settings.Item3, strSelectedFWRev, strActualFWRev) <> enCommunicationErrors.OK Then
                                ' The warning value is converted with CInt so it fits the same
                                ' first tuple slot as the error codes, paired with an
                                ' Incompatible_Revision detail.
                                functionReturnValue = (CInt(enCommunicationWarnings.WARNING_INCOMPATIBLE_FIRMWARE_REV), New SCommunicationError(ECommunicationError.Incompatible_Revision))
                                Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("INCOMPATIBLE_FIRMWARE_REV", strSelectedFWRev & " <> " & strActualFWRev, "CT-CMD", Tools.Logging.enLogType.Error, Tools.Logging.enLogStatus.Failure)
                            End If

                        Else
                            functionReturnValue = (CInt(enCommunicationErrors.ERROR_UPDATE_VERSION_INFO), New SCommunicationError(ECommunicationError.Communication_Conversion_Inconsistent_Version))
                        End If
                    Else
                        ' Like the revision mismatch, this warning shares the error-code slot and
                        ' carries its own Incompatible_Controlbox detail.
                        functionReturnValue = (CInt(enCommunicationWarnings.WARNING_INCOMPATIBLE_CONTROLBOX), New SCommunicationError(ECommunicationError.Incompatible_Controlbox))
                        Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("INCOMPATIBLE_CONTROLBOX", strSelectedControlboxType & " <> " & strActualControlboxType, "CT-CMD", Tools.Logging.enLogType.Error, Tools.Logging.enLogStatus.Failure)

                    End If
                    'restoring old coding data
                    oConnectedControlboxInfo.ConnectedDongle = oOldDongleData
                End If
            End If

            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("checkImageVersion", "STOP", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)

            Return functionReturnValue

        End Function

        ''' <remarks>Must be synchronized, to avoid that the ConnectDisconnect is executed while the function is running, because of the ParemeterSet! </remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function UpdateGetVersionInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)

            Dim functionReturnValue As (enCommunicationErrors, SCommunicationError)
            Dim returnError As New SCommunicationError(ECommunicationError.Success)
            Dim oVersionInfo As New StructVersionInfo


            ' When the control box is not initialized, nothing is queried and the method still
            ' returns OK with a success detail.
            If oConnectedControlboxInfo.IsControlboxInitialized = True Then

                Try
                    returnError = oConnectedControlboxInfo.Controlbox.GetVersion(oVersionInfo)

                    ' One initial GetVersion call is followed by at most three retries. If every
                    ' call fails, the retries run at counts 1, 2 and 3, with a sleep after the
                    ' first two, and the loop exits right after the third without a final sleep.
                    Dim iRetryCount As Integer = 0
                    Dim iMaxRetries As Integer = 3

                    While returnError.IsError = True
                        iRetryCount += 1
                        returnError = oConnectedControlboxInfo.Controlbox.GetVersion(oVersionInfo)
                        If iRetryCount >= iMaxRetries Then
                            Exit While
                        End If
                        ' The pause between retries is C_DONGLEDATA_FILENAME_SIZE milliseconds. It
                        ' also runs after a retry that succeeded while the count is still below
                        ' three, before the loop condition ends the loop.
                        Thread.Sleep(C_DONGLEDATA_FILENAME_SIZE)
                    End While

                    If returnError.IsError = False Then
                        ' The displayed controlbox name is refreshed only after a successful
                        ' version read, and its result is not checked.
                        ReadDisplayedControlboxName(oConnectedControlboxInfo, True, "")
                    End If


                Catch ex As Exception
                    ' Any exception from the query or from the name refresh becomes a
                    ' CommunicationLayer detail, so the method reports ERROR_GET_VERSION instead
                    ' of throwing.
                    returnError = New SCommunicationError(ECommunicationError.CommunicationLayer, ex)
                End Try


            End If

            If returnError.IsError = True Then
                functionReturnValue = (CInt(enCommunicationErrors.ERROR_GET_VERSION), returnError)
            Else
                functionReturnValue = (CInt(enCommunicationErrors.OK), returnError)
            End If
            Return functionReturnValue

        End Function

#End Region

#Region "Factory-Adaptive Download"

#Region "Download Factory"
        ''' <remarks>Must be synchronized, to avoid that the ConnectDisconnect is executed while the function is running, because of the ParemeterSet! </remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadFactoryImage(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                            aDataWrite As Byte(),
                                             ByRef oCommitError As EXCPCommitErrors) As (enCommunicationErrors, SCommunicationError)

            Try
                ' Delegates to the tuple overload with both flags set to True and hands
                ' oCommitError through by reference.
                Return DownloadFactoryImage(oConnectedControlboxInfo, (aDataWrite, True, True), oCommitError)
            Finally
                ' The Finally block copies into LastCommitError whatever oCommitError holds at
                ' that point, even when the overload throws.
                LastCommitError = oCommitError
            End Try

        End Function

#End Region

#Region "Download Adaptive"

        ''' <remarks>Must be synchronized, to avoid that the ConnectDisconnect is executed while the function is running, because of the ParemeterSet! </remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadAdaptiveImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (aDataWrite As Byte(), bCommit As Boolean, bProtectedView As Boolean)) As (enCommunicationErrors, SCommunicationError)

            '###########################################################################################################
            '#End User #
            'Only to be called within the corresponding start function or within the ehanced function !
            Dim functionReturnValue As (enCommunicationErrors, SCommunicationError) = (CInt(enCommunicationErrors.OK), New SCommunicationError(ECommunicationError.Success))
            '###########################################################################################################
            Dim iWrittenData As Integer = 0

            ' Only START is logged on success; STOP is written only on the two failure paths
            ' below.
            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("downloadAdaptiveImage", "START", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)

            ' A Nothing image is rejected before any device access. WriteAdaptiveDataImage reads
            ' its Length and so relies on this guard.
            If (parameter.aDataWrite Is Nothing) Then
                functionReturnValue = (CInt(enCommunicationErrors.ERROR_ADAPTIVE_NO_IMAGE_FOR_DOWNLOAD), New SCommunicationError(ECommunicationError.No_Data)) ' //'SS.970.H
            Else
                'Download Adaptive Parameter //Byte in Write Function + 1 due to Checksum
                functionReturnValue = WriteAdaptiveDataImage(oConnectedControlboxInfo, (parameter.aDataWrite, parameter.bProtectedView), iWrittenData)

                ' bProtectedView fills WriteAdaptiveDataImage's bBeginDownload slot, so it decides
                ' whether BeginParameterDownload runs before the write. A write failure keeps its
                ' detail but is re-coded as ERROR_ADAPTIVE_DOWNLOAD.
                If functionReturnValue.Item2.IsError = True Then
                    Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("downloadAdaptiveImage", "STOP - ErrorCode " & functionReturnValue.Item2.ToFullString, "CT-CMD", Tools.Logging.enLogType.Error, Tools.Logging.enLogStatus.Failure)
                    functionReturnValue = (CInt(enCommunicationErrors.ERROR_ADAPTIVE_DOWNLOAD), functionReturnValue.Item2)
                Else
                    ' A reported count of zero is not treated as a mismatch; only a positive count
                    ' that differs from the image length fails. For a 512-byte image, 511 written
                    ' fails, while 0 or 512 go on to the commit step.
                    If (Not functionReturnValue.Item2.IsError AndAlso (iWrittenData > 0 AndAlso iWrittenData <> parameter.aDataWrite.Length)) Then
                        Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("downloadAdaptiveImage", "STOP - ByteCount " & functionReturnValue.Item2.ToFullString, "CT-CMD", Tools.Logging.enLogType.Error, Tools.Logging.enLogStatus.Failure)
                        functionReturnValue = (CInt(enCommunicationErrors.ERROR_ADAPTIVE_DOWNLOAD), New SCommunicationError(ECommunicationError.Communication_Conversion_Inconsistent_ParameterName_Length)) 'SS.865.A
                    Else
                        'Do Commit
                        If (parameter.bCommit) Then
                            ' Committing here applies the block without reading it back.
                            ' DownloadAdaptiveImageAndVerify passes False instead and lets the
                            ' verify step commit.
                            functionReturnValue = CommitWrittenAdaptiveDataImage(oConnectedControlboxInfo)
                            'Commit Adaptive Parameter
                        Else
                            ' Without a commit, the written data stays uncommitted and OK is
                            ' reported.
                            functionReturnValue = (CInt(enCommunicationErrors.OK), New SCommunicationError(ECommunicationError.Success))
                        End If
                    End If
                End If
            End If

            Return functionReturnValue

        End Function

#End Region

        ''' <remarks>Must be synchronized, to avoid that the ConnectDisconnect is executed while the function is running, because of the ParemeterSet! </remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadAdaptiveImageAndVerify(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite As Byte()) As (enCommunicationErrors, SCommunicationError)

            ' The download runs with commit off and bProtectedView True, so BeginParameterDownload
            ' precedes the write and nothing is committed yet.
            Dim functionReturnValue As (enCommunicationErrors, SCommunicationError) = DownloadAdaptiveImage(oConnectedControlboxInfo, (aDataWrite, False, True))
            If (functionReturnValue.Item2.IsError) Then
                ' A failed download returns at once, and neither the read-back nor the commit is
                ' attempted.
                Return functionReturnValue
            End If


            ' The verify step reads the block back and commits only if every byte of aDataWrite
            ' matches. Its result, including any commit error, is what the caller receives.
            functionReturnValue = VerifyAdaptiveImage(oConnectedControlboxInfo, (aDataWrite, True))
            Return functionReturnValue


        End Function

        ''' <summary>
        ''' Writes the whole array to PIG_SERVICE from offset 0 and reports the byte count the
        ''' control box says it affected. aDataWrite must not be Nothing, because its Length is
        ''' read.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function WriteAdaptiveDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (aDataWrite As Byte(), bBeginDownload As Boolean), ByRef iWrittenData As Integer) As (enCommunicationErrors, SCommunicationError)

            Dim functionReturnValue As (enCommunicationErrors, SCommunicationError)
            Dim ePIGError As New SCommunicationError(ECommunicationError.Success)

            ' Resetting first means a failed call always hands zero back to the caller's length
            ' check.
            iWrittenData = 0
            ' If BeginParameterDownload fails, the write is skipped and that error is returned.
            If (parameter.bBeginDownload) Then
                ePIGError = oConnectedControlboxInfo.Controlbox.BeginParameterDownload(EParameterTypes.PARAMETER_ADAPTIVE) ' 'Enable Adaptive Parameter Block Write Protection
            End If
            If ePIGError.IsError = False Then
                'Download Adaptive Parameter //Byte in Write Function + 1 due to Checksum
                ePIGError = oConnectedControlboxInfo.Controlbox.Write(EDataLocation.PIG_SERVICE, parameter.aDataWrite, 0L, parameter.aDataWrite.Length)
            End If
            If ePIGError.IsError = True Then
                iWrittenData = 0
                functionReturnValue = (CInt(enCommunicationErrors.ERROR_ADAPTIVE_DOWNLOAD), ePIGError)
            Else
                ' The count comes from the write result rather than from the array length, which
                ' is what lets DownloadAdaptiveImage detect a short write.
                iWrittenData = ePIGError.AffectedDataBytesOrElements
                functionReturnValue = (CInt(enCommunicationErrors.OK), New SCommunicationError(ECommunicationError.Success))
            End If

            Return functionReturnValue
        End Function

        ''' <summary>
        ''' Commits the adaptive parameter block. A failure is coded ERROR_PARAMETER_COMMIT and
        ''' keeps the device's error detail, while success returns a fresh success detail.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CommitWrittenAdaptiveDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)

            Dim functionReturnValue As (enCommunicationErrors, SCommunicationError)
            Dim ePIGError As New SCommunicationError(ECommunicationError.Success)

            ePIGError = oConnectedControlboxInfo.Controlbox.ParameterCommit(EParameterTypes.PARAMETER_ADAPTIVE, True)

            If ePIGError.IsError = True Then
                functionReturnValue = (CInt(enCommunicationErrors.ERROR_PARAMETER_COMMIT), ePIGError)
            Else
                functionReturnValue = (CInt(enCommunicationErrors.OK), New SCommunicationError(ECommunicationError.Success))
            End If


            Return functionReturnValue
        End Function

#End Region

#Region "Read Upload Adaptive Parameter"

        ''' <remarks>Must be synchronized, to avoid that the ConnectDisconnect is executed while the function is running, because of the ParemeterSet! </remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadAdaptiveImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, intEPROMImageSize As Integer) As (enCommunicationErrors, SCommunicationError)

            Dim functionReturnValue As (enCommunicationErrors, SCommunicationError) = (CInt(enCommunicationErrors.OK), New SCommunicationError(ECommunicationError.Success))
            ' This buffer only serves as the ByRef target, because the overload redimensions it to
            ' exactly intEPROMImageSize bytes before reading.
            Dim aDataRead As Byte() = New Byte(intEPROMImageSize) {}

            functionReturnValue = UploadAdaptiveImage(oConnectedControlboxInfo, intEPROMImageSize, aDataRead)
            If Not functionReturnValue.Item2.IsError Then
                ' CommData.EpromImage is replaced only on success, so a failed or rejected upload
                ' leaves the previous image there.
                CommData.EpromImage = aDataRead
            End If

            Return functionReturnValue

        End Function

        ''' <remarks>Must be synchronized, to avoid that the ConnectDisconnect is executed while the function is running, because of the ParemeterSet! </remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadAdaptiveImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, intEPROMImageSize As Integer, ByRef aDataRead As Byte()) As (enCommunicationErrors, SCommunicationError)

            Dim functionReturnValue As (enCommunicationErrors, SCommunicationError) = (CInt(enCommunicationErrors.OK), New SCommunicationError(ECommunicationError.Success))


            ' Sizes of zero or less are rejected before logging or any device access, and
            ' aDataRead is left as it was passed in.
            If intEPROMImageSize <= 0 Then
                functionReturnValue = (CInt(enCommunicationErrors.ERROR_PARAMETER_VALIDATION), New SCommunicationError(ECommunicationError.Argument_Out_Of_Range_BiggerEqual0))
            Else

                Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("uploadAdaptiveImage", "START", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)

                ' ReDim takes the upper bound, so size minus one gives exactly intEPROMImageSize
                ' elements. For 256 that is indices 0 to 255, and the read below requests that
                ' many bytes.
                ReDim aDataRead(intEPROMImageSize - 1)

                functionReturnValue = ReadAdaptiveDataImage(oConnectedControlboxInfo, aDataRead)

                If functionReturnValue.Item2.IsError = True Then
                    ' STOP is logged here only on failure; a successful upload writes no closing
                    ' entry.
                    Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("uploadAdaptiveImage", "STOP", "CT-CMD", Tools.Logging.enLogType.Error, Tools.Logging.enLogStatus.Failure)
                End If

            End If

            Return functionReturnValue
        End Function

        ''' <summary>
        ''' Reads as many bytes as the buffer holds from PIG_SERVICE at offset 0, so the caller sets
        ''' the read size by sizing aDataRead. Failures are coded ERROR_ADAPTIVE_UPLOAD and keep the
        ''' device detail.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ReadAdaptiveDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead As Byte()) As (enCommunicationErrors, SCommunicationError)

            Dim functionReturnValue As (enCommunicationErrors, SCommunicationError)
            Dim ePIGError As New SCommunicationError(ECommunicationError.Success)

            ePIGError = oConnectedControlboxInfo.Controlbox.Read(EDataLocation.PIG_SERVICE, aDataRead, 0L, aDataRead.Length)

            If ePIGError.IsError = True Then
                functionReturnValue = (CInt(enCommunicationErrors.ERROR_ADAPTIVE_UPLOAD), ePIGError)
            Else
                functionReturnValue = (CInt(enCommunicationErrors.OK), New SCommunicationError(ECommunicationError.Success))
            End If
            Return functionReturnValue

        End Function

#End Region

#Region "Verify Adaptive Image"

        ''' <remarks>Must be synchronized, to avoid that the ConnectDisconnect is executed while the function is running, because of the ParemeterSet! </remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifyAdaptiveImage(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                    parameter As (aDataVerify As Byte(), bCommit As Boolean)) As (enCommunicationErrors, SCommunicationError)


            Dim functionReturnValue As (enCommunicationErrors, SCommunicationError) = (CInt(enCommunicationErrors.OK), New SCommunicationError(ECommunicationError.Success))

            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImage", "START", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)

            ' The commit is attempted only after the compare check succeeds. With bCommit False, a
            ' passing check returns its OK result and the block stays uncommitted.
            functionReturnValue = VerifyAdaptiveImageUploadCompareCheck(oConnectedControlboxInfo, parameter.aDataVerify)
            If (Not functionReturnValue.Item2.IsError) Then
                Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImage", "STOP", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)
                ' When committing, the commit result replaces the verify result, so a commit
                ' failure is reported even though the data matched.
                If parameter.bCommit Then
                    ' Parameter is valid ==> Do commit
                    functionReturnValue = CommitWrittenAdaptiveDataImage(oConnectedControlboxInfo)
                End If
            Else
                Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImage", "STOP", "CT-CMD", Tools.Logging.enLogType.Error, Tools.Logging.enLogStatus.Failure)
            End If

            Return functionReturnValue

        End Function

        ''' <remarks>Must be synchronized, to avoid that the ConnectDisconnect is executed while the function is running, because of the ParemeterSet! </remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function VerifyAdaptiveImageUploadCompareCheck(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataVerify As Byte()) As (enCommunicationErrors, SCommunicationError)

            Dim functionReturnValue As (enCommunicationErrors, SCommunicationError) = (CInt(enCommunicationErrors.OK), New SCommunicationError(ECommunicationError.Success))
            Dim intSizeEprom As Integer = 0

            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImageUploadCompareCheck", "START", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)
            ' The size reported by the device decides how much is read back. If
            ' ReadAdaptiveParameterSize fails or gives a negative size, the method returns
            ' ERROR_ADAPTIVE_IMAGE_VERIFY without reading. A size of zero passes this test, but
            ' UploadAdaptiveImage then rejects it with ERROR_PARAMETER_VALIDATION, which is
            ' returned as is.
            If Not ReadAdaptiveParameterSize(oConnectedControlboxInfo, intSizeEprom).IsError AndAlso intSizeEprom >= 0 Then
                'Read Data back uset EEPromImageSize and compare
                Dim aDataRead As Byte() = New Byte(intSizeEprom) {}
                ' After this call, aDataRead holds exactly intSizeEprom bytes, whatever size it
                ' was allocated with above.
                functionReturnValue = UploadAdaptiveImage(oConnectedControlboxInfo, intSizeEprom, aDataRead)
                If Not functionReturnValue.Item2.IsError Then

                    ' An expected image longer than the device block cannot match and fails before
                    ' the compare, which also keeps the loop below inside aDataRead.
                    If (aDataVerify.Length > aDataRead.Length) Then
                        Return (CInt(enCommunicationErrors.ERROR_ADAPTIVE_IMAGE_VERIFY), New SCommunicationError(ECommunicationError.Communication_Conversion_Inconsistent_Parameter_Length))
                    End If


                    ' Only the first aDataVerify.Length bytes are compared, and trailing device
                    ' bytes are ignored. A 10-byte image against a 16-byte block checks indices 0
                    ' to 9, and the first differing byte ends the check.
                    For i As Integer = 0 To aDataVerify.Length - 1
                        'Check if original and read back image are identical
                        If (aDataRead(i) <> aDataVerify(i)) Then
                            Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImageUploadCompareCheck-ByteCompare", "STOP", "CT-CMD", Tools.Logging.enLogType.Error, Tools.Logging.enLogStatus.Failure)
                            ' A content mismatch returns the same code and detail as the length
                            ' failures above and below.
                            Return (CInt(enCommunicationErrors.ERROR_ADAPTIVE_IMAGE_VERIFY), New SCommunicationError(ECommunicationError.Communication_Conversion_Inconsistent_Parameter_Length)) ' 'SS.866.A
                        End If
                    Next
                    Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImageUploadCompareCheck", "STOP", "CT-CMD", Tools.Logging.enLogType.INFORMATION, Tools.Logging.enLogStatus.Success)

                Else
                    ' The upload's own error code is returned unchanged after this log entry.
                    Tools.Logging.clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck-Upload", "STOP", "CT-CMD", Tools.Logging.enLogType.Error, Tools.Logging.enLogStatus.Failure)
                End If
            Else
                Return (CInt(enCommunicationErrors.ERROR_ADAPTIVE_IMAGE_VERIFY), New SCommunicationError(ECommunicationError.Communication_Conversion_Inconsistent_Parameter_Length)) 'SS.866
            End If
            ' Reached after a full match, holding the upload's OK result, or after an upload
            ' failure, holding that failure.
            Return functionReturnValue
        End Function

#End Region

    End Class

End Namespace
