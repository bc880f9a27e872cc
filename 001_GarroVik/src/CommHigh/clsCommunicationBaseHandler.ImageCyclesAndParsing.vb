' Runs the image cycles of the handler against one or more connected control boxes: it builds an
' EEPROM image from parameter data, downloads and verifies or commits it, uploads it back, and
' parses uploaded bytes into parameter set collections. The shared Me.EpromImage field is the hub.
' buildImage and every successful uploadImage replace it, and verification compares a CRC or
' uploaded bytes against it, so loops over several boxes clone and restore it around steps that
' overwrite it. The list methods call a per-box method for each entry, optionally connecting
' first, return the last non-zero error and record each failing box in an error dictionary. Zero
' in enCommunicationErrors means success, and commit results are OR-ed into LastCommitError.
#Region "Imports"

Imports System.Runtime.CompilerServices
Imports GarroVik.Cif
Imports GarroVik.Cif.Types
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.ExtentionMethods
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.EpromImage
Imports GarroVik.GUICommunication
Imports GarroVik.ObjectData
Imports GarroVik.Tools
Imports GarroVik.Tools.Logging
#End Region

Namespace CommHigh

    Partial Public MustInherit Class clsCommunicationBaseHandler
        Implements IDisposable

#Region "GUI Download Cycle"

        ''' <summary>
        ''' Downloads and verifies or commits the current image on every box of the list and returns
        ''' the error of the last failing box, or zero if none failed. The ByRef error dictionary is
        ''' always replaced by a new one, so a caller's dictionary is never reused.
        ''' </summary>
        Protected Function downloadImageAndVerifyAllConnectedControlboxList(bUseImageFileInfo As Boolean, Optional bWriteDisplayedControlboxName As Boolean = True, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            ' A missing list falls back to the handler's own ConnectedControlboxInfoList, so the
            ' default call covers all connected boxes.
            If lstConnectedControlboxInfo Is Nothing Then lstConnectedControlboxInfo = ConnectedControlboxInfoList

            Dim lastError As enCommunicationErrors = CType(0, enCommunicationErrors)
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' LastCommitError is cleared once here and then OR-ed per box below, so after the loop
            ' it holds the commit error bits of all boxes together, not just the last one.
            LastCommitError = CType(0, EXCPCommitErrors)
            Dim oCommitError As EXCPCommitErrors

            'Multicast container owns and manages all the connection of the cbs 
            Using oContainer As MulticastCBContainer = New MulticastCBContainer((From x As clsConnectedControlboxInfo In lstConnectedControlboxInfo Select x.Controlbox).ToList)

                ' The boxes are handled one after another inside the Using block. The container is
                ' disposed when the block is left, including when an exception escapes the loop.
                For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                    If bSendConnect Then 'Just connect if used with presetup methods for combitest
                        connectControlbox(oConnectedControlboxInfo)
                    End If

                    ' oCommitError is passed ByRef and receives the commit outcome of this box
                    ' before it is merged into LastCommitError.
                    Dim lastDownloadVerifyError As enCommunicationErrors = downloadImageAndVerify(oConnectedControlboxInfo, bUseImageFileInfo, oCommitError, bWriteDisplayedControlboxName:=bWriteDisplayedControlboxName)
                    LastCommitError = CType(LastCommitError Or oCommitError, EXCPCommitErrors)

                    ' A failure does not stop the loop, so later boxes are still processed. Each
                    ' box may appear only once in the list, because Dictionary.Add throws on a
                    ' second failing entry for the same key.
                    If lastDownloadVerifyError <> CType(0, enCommunicationErrors) Then
                        lastError = lastDownloadVerifyError
                        dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, lastDownloadVerifyError)
                    End If
                Next
            End Using

            'Return the value of the last error
            Return lastError
        End Function

        ''' <summary>
        ''' Downloads the image to one box, then either commits it directly or verifies it by
        ''' read-back and commits on success, depending on the port type. The result is zero on
        ''' success, or the download, verify or commit error.
        ''' </summary>
        Protected Function downloadImageAndVerify(oConnectedControlboxInfo As clsConnectedControlboxInfo, bUseImageFileInfo As Boolean, ByRef oCommitError As GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors, Optional bDongle As Boolean = False, Optional bWriteDisplayedControlboxName As Boolean = True, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors

            'Start Download the PSC data to the CB
            ' Return back the lastError
            ' Negative means > error
            ' Positive means > warning
            Dim lastError As enCommunicationErrors = downloadImage(oConnectedControlboxInfo, False, True, bUseImageFileInfo, oCommitError, bDongle, bWriteDisplayedControlboxName)

            ' Any non-zero result from downloadImage, warning or error, is mapped to a single
            ' DOWNLOAD_FAILED code (the dongle variant when bDongle is set), so the specific cause
            ' is not passed on to the caller.
            If lastError <> CType(0, enCommunicationErrors) Then
                If Not bDongle Then
                    Return enCommunicationErrors.USM_Port_ERROR_DOWNLOAD_FAILED
                Else
                    Return enCommunicationErrors.USM_Port_Dongle_ERROR_DOWNLOAD_FAILED
                End If
            End If

            ' On the Ethernet, CAN-Ethernet and USB RNDIS/CDC port types the written data is
            ' committed without a read-back verify, and bDongle is passed as False here. Every
            ' other port type goes through verifyImage with bCommit True, which commits only if
            ' verification passed.
            If PortType = EPortType.CAN_ETHERNET_Interface OrElse
                PortType = EPortType.ETHERNET_Interface OrElse
                PortType = EPortType.USB_RNDIS_Interface OrElse
                PortType = EPortType.USB_CDC_Interface Then
                lastError = commitWrittenDataToCB(oConnectedControlboxInfo, oCommitError, False)
            Else
                lastError = verifyImage(oConnectedControlboxInfo, oCommitError, True, bDongle, iVerifyImageSize)
            End If

            Return lastError

        End Function

#End Region


#Region "GUI Upload Cycle"

        ''' <summary>
        ''' Convenience overload that builds the image without comparing its size to a box.
        ''' </summary>
        Public Overloads Function buildImage(oController As IPSCreator, oFirmwarePlatform As EFirmwareFamily, oFirmware As clsFirmware) As enCommunicationErrors
            Return buildImage(oController, oFirmwarePlatform, oFirmware, False, Nothing)
        End Function

        ''' <summary>
        ''' Builds the EEPROM image from the controller's parameter data. On success it stores the
        ''' image in Me.EpromImage and optionally checks its size against the given box. On failure
        ''' Me.EpromImage is left unchanged.
        ''' </summary>
        Public Overloads Function buildImage(oController As IPSCreator, oFirmwarePlatform As EFirmwareFamily, oFirmware As clsFirmware, Optional bCheckSizeToCB As Boolean = False, Optional oConnectedControlboxInfo As clsConnectedControlboxInfo = Nothing) As enCommunicationErrors

            'In case of missing checksum possitions a negative number will be given back containing the missing index
            Dim iChecksumsMissing As Integer = 0

            Dim btEpromImage() As Byte = {}
            If Not EpromImageHandler.buildEEPROMImage(oController, oFirmwarePlatform, oFirmware, btEpromImage, True, False, iChecksumsMissing) Then
                ' The builder reports missing checksum positions as a negative count, so a
                ' negative value selects the checksum-position error. Any other failure is
                ' reported as a generic array-creation error.
                If iChecksumsMissing < 0 Then
                    Return enCommunicationErrors.USM_Generic_Error_CHECK_CHECKSUM_POSITIONS
                Else
                    Return enCommunicationErrors.USM_Generic_ERROR_CREATING_BINARY_ARRAY
                End If
            Else
                Me.EpromImage = btEpromImage
                If bCheckSizeToCB Then
                    ' The size check result becomes the return value, so a build that succeeded
                    ' can still return a non-zero code when the image does not fit.
                    Return checkEPROMSize(True, oConnectedControlboxInfo)
                Else
                    Return enCommunicationErrors.OK
                End If
            End If

        End Function

        ''' <summary>
        ''' Uploads the image from every box of the list. dictDataRead gets one entry per box: the
        ''' uploaded bytes, or an empty array if that box failed. The method returns the last
        ''' failing box's error.
        ''' </summary>
        Protected Function uploadImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then lstConnectedControlboxInfo = ConnectedControlboxInfoList

            ' dictDataRead is first reset to an empty dictionary and then replaced by the filled
            ' temporary one at the end, so the caller only ever sees either an empty result or the
            ' complete one.
            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())
            Dim iLastError As enCommunicationErrors = CType(0, enCommunicationErrors)
            ' The counter is 1-based for progress reporting. With three boxes the delegate
            ' receives (1,3), (2,3) and (3,3).
            Dim iDeviceCounter = 1
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            Dim dictTmpDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()) = New Dictionary(Of clsConnectedControlboxInfo, Byte())
            'Multicast container owns and manages all the connection of the cbs 
            Using oContainer As MulticastCBContainer = New MulticastCBContainer((From x As clsConnectedControlboxInfo In lstConnectedControlboxInfo Select x.Controlbox).ToList)

                For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                    If bSendConnect Then 'Just connect if used with presetup methods for combitest
                        connectControlbox(oConnectedControlboxInfo)
                    End If

                    'We are inside a async call so just fire and forget all events.
                    UpDownloadDeviceCounteDelegate?.BeginInvoke(iDeviceCounter, lstConnectedControlboxInfo.Count, Nothing, Nothing)

                    ' The Boolean argument selects the overload that looks up the image size
                    ' itself, with bDongle False and no fixed size.
                    Dim iLastDataReadError As enCommunicationErrors = uploadImage(oConnectedControlboxInfo, False)
                    If iLastDataReadError <> CType(0, enCommunicationErrors) Then
                        iLastError = iLastDataReadError
                        dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iLastDataReadError)
                        dictTmpDataRead.Add(oConnectedControlboxInfo, New Byte() {})
                    Else
                        ' uploadImage assigns a freshly allocated array to Me.EpromImage on each
                        ' success, so each box's entry refers to its own array even though the
                        ' same field is read every time.
                        dictTmpDataRead.Add(oConnectedControlboxInfo, Me.EpromImage)
                    End If
                    iDeviceCounter += 1
                Next
            End Using

            'Save the collected data to the out reference 
            dictDataRead = dictTmpDataRead

            Return iLastError

        End Function

        ''' <summary>
        ''' Uploads the image of one box, first resolving how many bytes to read. A positive
        ''' iVerifyImageSize is used as given. Zero or negative, such as the default -1, makes the
        ''' method ask for the image size via getGlobalParameterImageSize, with the first argument
        ''' set to the inverse of bDongle.
        ''' </summary>
        Protected Function uploadImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional bDongle As Boolean = False, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors

            Dim iImageSize As Integer = iVerifyImageSize

            If iImageSize <= 0 Then
                iImageSize = getGlobalParameterImageSize(Not bDongle, oConnectedControlboxInfo)
            End If

            ' A size that still is not positive, for example when the lookup failed, returns the
            ' upload error without touching the box.
            If iImageSize > 0 Then
                Return uploadImage(oConnectedControlboxInfo, iImageSize, bDongle)
            Else
                Return enCommunicationErrors.USM_Generic_ERROR_UPLOADING_IMAGE 'Was "Get Version Error"
            End If

        End Function

        ''' <summary>
        ''' Variant that takes a per-box image size from dictEPROMImageSize and uses the size lookup
        ''' for boxes that are not in it. It uses no multicast container and reports no progress.
        ''' Unlike the other list uploads, it adds no dictDataRead entry for a failing box, so
        ''' failed boxes are simply missing from the result.
        ''' </summary>
        Protected Function uploadImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), dictEPROMImageSize As Dictionary(Of clsConnectedControlboxInfo, Integer), Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then lstConnectedControlboxInfo = ConnectedControlboxInfoList

            Dim lastError As enCommunicationErrors = CType(0, enCommunicationErrors)
            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim lastDataReadError As enCommunicationErrors = CType(0, enCommunicationErrors)

                If bSendConnect Then 'Just connect if used with presetup methods for combitest
                    connectControlbox(oConnectedControlboxInfo)
                End If

                Dim iImageSize As Integer = 0

                If dictEPROMImageSize.ContainsKey(oConnectedControlboxInfo) Then
                    iImageSize = dictEPROMImageSize(oConnectedControlboxInfo)
                    ' Passing an Integer selects the fixed-size overload. Even a size of zero or
                    ' less stays on that path and returns the generic error there, with no
                    ' fallback lookup.
                    lastDataReadError = uploadImage(oConnectedControlboxInfo, iImageSize)
                Else
                    ' Boxes without an entry in the size dictionary fall back to the overload that
                    ' reads the image size from the box.
                    lastDataReadError = uploadImage(oConnectedControlboxInfo)
                End If

                If lastDataReadError <> CType(0, enCommunicationErrors) Then
                    lastError = lastDataReadError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, lastDataReadError)
                Else
                    dictDataRead.Add(oConnectedControlboxInfo, Me.EpromImage)
                End If
            Next

            Return lastError

        End Function

        ''' <summary>
        ''' Variant that reads the same number of bytes from every box. Failing boxes get an empty
        ''' array in dictDataRead, as in the first list upload.
        ''' </summary>
        Protected Function uploadImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), intEPROMImageSize As Integer, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then lstConnectedControlboxInfo = ConnectedControlboxInfoList

            Dim lastError As enCommunicationErrors = CType(0, enCommunicationErrors)
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            Dim dictTmpDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()) = New Dictionary(Of clsConnectedControlboxInfo, Byte())

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                If bSendConnect Then 'Just connect if used with presetup methods for combitest
                    connectControlbox(oConnectedControlboxInfo)
                End If

                Dim iLastDataReadError As enCommunicationErrors = uploadImage(oConnectedControlboxInfo, intEPROMImageSize)
                If iLastDataReadError <> CType(0, enCommunicationErrors) Then
                    lastError = iLastDataReadError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iLastDataReadError)
                    dictTmpDataRead.Add(oConnectedControlboxInfo, New Byte() {})
                Else
                    dictTmpDataRead.Add(oConnectedControlboxInfo, Me.EpromImage)
                End If
            Next

            'Save the collected data to the out reference 
            dictDataRead = dictTmpDataRead

            Return lastError
        End Function

        ''' <summary>
        ''' Reads exactly intEPROMImageSize bytes from one box into a new buffer. On success the
        ''' buffer becomes Me.EpromImage and zero is returned. On failure the previous Me.EpromImage
        ''' stays in place.
        ''' </summary>
        Protected Function uploadImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, intEPROMImageSize As Integer, Optional bDongle As Boolean = False) As enCommunicationErrors
            Dim lastDataReadError As enCommunicationErrors = CType(0, enCommunicationErrors)
            If intEPROMImageSize <= 0 Then 'Prevent reading garbage data if something went wrong with size 0xFFFFFFFF is read
                ' The guard rejects the size before any buffer is allocated or any read is sent.
                Return enCommunicationErrors.USM_Generic_Error
            End If

            'Start Upload EPROMData from Connected CB
            ' Return back the lastError 
            ' Negative means > error 
            ' Positive means > warning
            clsFastDebugLogger.doFastLoggingDebugMode("uploadImage", "START", "CT-CMD")

            Dim btTempArray() As Byte
            ' ReDim takes the upper bound, so size minus one gives a buffer of exactly the
            ' requested length. For example, 4096 gives indices 0 to 4095.
            ReDim btTempArray(intEPROMImageSize - 1)
            ' The buffer is passed to readDataFromCB, which determines the returned error and the
            ' buffer contents.
            lastDataReadError = readDataFromCB(oConnectedControlboxInfo, btTempArray)
            If lastDataReadError <> CType(0, enCommunicationErrors) Then
                clsFastDebugLogger.doFastLoggingDebugMode("uploadImage", "STOP", "CT-CMD", enLogType.Error, enLogStatus.[Error])

                ' Without a dongle the read error is passed on unchanged. With a dongle every read
                ' failure becomes the single dongle upload error.
                If Not bDongle Then
                    Return lastDataReadError
                Else
                    Return enCommunicationErrors.USM_Port_Dongle_ERROR_UPLOAD_IMAGE
                End If
            End If

            Me.EpromImage = btTempArray

            Return CType(0, enCommunicationErrors)
        End Function

#End Region

#Region "GUI Verify Cycle"

        ''' <summary>
        ''' Verifies the current image against every box of the list and optionally commits it on
        ''' each box that passes. The method returns the last failing box's error and records each
        ''' failure in the error dictionary.
        ''' </summary>
        Protected Function verifyImageAllConnectedControlboxList(Optional bCommit As Boolean = False, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then lstConnectedControlboxInfo = ConnectedControlboxInfoList
            Dim iLastError As enCommunicationErrors = CType(0, enCommunicationErrors)
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            Dim oCommitError As EXCPCommitErrors

            If bCommit Then
                ' LastCommitError is only cleared when committing. A verify-only run leaves the
                ' value from an earlier commit untouched.
                LastCommitError = CType(0, EXCPCommitErrors)
            End If

            'Multicast container owns and manages all the connection of the cbs 
            Using oContainer As MulticastCBContainer = New MulticastCBContainer((From x As clsConnectedControlboxInfo In lstConnectedControlboxInfo Select x.Controlbox).ToList)

                For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                    If bSendConnect Then 'Just connect if used with presetup methods for combitest
                        connectControlbox(oConnectedControlboxInfo)
                    End If
                    ' The upload-compare verify replaces Me.EpromImage with the bytes read from
                    ' the box. Cloning before and restoring after each box keeps every box
                    ' compared against the same original image.
                    Dim btEpromImageBupClone() As Byte = DirectCast(Me.EpromImage.Clone, Byte())

                    Dim lastVerifyError As enCommunicationErrors = verifyImage(oConnectedControlboxInfo, oCommitError, bCommit)
                    If bCommit Then LastCommitError = CType(LastCommitError Or oCommitError, EXCPCommitErrors)
                    Me.EpromImage = btEpromImageBupClone
                    If lastVerifyError <> CType(0, enCommunicationErrors) Then
                        iLastError = lastVerifyError
                        dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, lastVerifyError)
                    End If
                Next
            End Using

            Return iLastError
        End Function

        ''' <summary>
        ''' Verifies one box either by comparing CRCs or by uploading and comparing bytes, as
        ''' selected by UseCRCCheck. Only if verification returns zero and bCommit is set does the
        ''' method commit, and then the commit's result becomes the return value.
        ''' </summary>
        Protected Function verifyImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oCommitError As EXCPCommitErrors, Optional bCommit As Boolean = False, Optional bDongle As Boolean = False, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim lastError As enCommunicationErrors = CType(0, enCommunicationErrors)

            clsFastDebugLogger.doFastLoggingDebugMode("verifyImage", "START", "CT-CMD")

            If UseCRCCheck Then
                lastError = verifyImageCRC(oConnectedControlboxInfo, bDongle)
            Else
                lastError = verifyImageUploadCompareCheck(oConnectedControlboxInfo, bDongle, iVerifyImageSize)
            End If

            If lastError = CType(0, enCommunicationErrors) Then
                clsFastDebugLogger.doFastLoggingDebugMode("verifyImage", "STOP", "CT-CMD")

                If bCommit Then
                    lastError = commitWrittenDataToCB(oConnectedControlboxInfo, oCommitError, bDongle)
                End If
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("verifyImage", "STOP", "CT-CMD", enLogType.Error, enLogStatus.[Error])
            End If

            Return lastError
        End Function

        ''' <summary>
        ''' Uploads the box's image and compares it byte by byte with a backup of the local image.
        ''' On any mismatch it puts the backup back into Me.EpromImage and returns a VERIFY_FAILED
        ''' code. On success Me.EpromImage holds the uploaded array, whose content equals the
        ''' backup.
        ''' </summary>
        Private Function verifyImageUploadCompareCheck(oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional bDongle As Boolean = False, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim lastError As enCommunicationErrors = CType(0, enCommunicationErrors)
            Dim btEpromImageBup() As Byte = DirectCast(Me.EpromImage.Clone, Byte())
            clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck", "START", "CT-CMD")
            'Full Size
            lastError = uploadImage(oConnectedControlboxInfo, bDongle, iVerifyImageSize)
            If lastError = CType(0, enCommunicationErrors) Then
                'Compare Array
                If btEpromImageBup.Length <> Me.EpromImage.Length Then
                    Me.EpromImage = btEpromImageBup
                    If Not bDongle Then
                        Return enCommunicationErrors.USM_Port_ERROR_VERIFY_FAILED
                    Else
                        Return enCommunicationErrors.USM_Port_Dongle_ERROR_VERIFY_FAILED
                    End If
                Else
                    Dim uploadedImage As Byte() = DirectCast(Me.EpromImage.Clone, Byte())
                    ' The loop stops at the first differing index, so only the first mismatch is
                    ' logged.
                    For intIndex As Integer = 0 To uploadedImage.Length - 1
                        If uploadedImage(intIndex) <> btEpromImageBup(intIndex) Then
                            Me.EpromImage = btEpromImageBup

                            clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck-ByteCompare", "STOP", "CT-CMD", enLogType.Error, enLogStatus.[Error])

                            If Not bDongle Then
                                Return enCommunicationErrors.USM_Port_ERROR_VERIFY_FAILED
                            Else
                                Return enCommunicationErrors.USM_Port_Dongle_ERROR_VERIFY_FAILED
                            End If
                        End If
                    Next

                    clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck", "STOP", "CT-CMD")
                End If
            Else
                ' When the upload itself fails, its error is returned unchanged, without the
                ' dongle mapping used above. Me.EpromImage is untouched in this case because
                ' uploadImage assigns it only on success.
                clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck-Upload", "STOP", "CT-CMD", enLogType.Error, enLogStatus.[Error])
            End If

            Return lastError
        End Function

        ''' <summary>
        ''' Verifies one box by computing a CRC-16-CCITT over the whole local image and comparing it
        ''' with the checksum the box computes. The two only match if the box checksums the same
        ''' number of bytes, starting at address zero, as the local image holds.
        ''' </summary>
        Private Function verifyImageCRC(oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional bDongle As Boolean = False) As enCommunicationErrors
            Dim lastError As enCommunicationErrors = CType(0, enCommunicationErrors)
            Dim iCalculatedChecksum As Integer
            Dim iCBChecksum As Long


            clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC", "START", "CT-CMD")

            iCalculatedChecksum = calculateCRC16CCITT(Me.EpromImage)

            'Size
            lastError = connectControlbox(oConnectedControlboxInfo)
            If lastError <> CType(0, enCommunicationErrors) Then GoTo quickEnd
            lastError = getChecksumFromCB(oConnectedControlboxInfo, iCBChecksum)
            If lastError <> CType(0, enCommunicationErrors) Then
                clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC-GetChecksum", "STOP", "CT-CMD", enLogType.Error, enLogStatus.[Error])
                GoTo quickEnd
            End If
            Try
                ' CInt throws an OverflowException when the box's Long value lies outside the
                ' Integer range. That exception is caught below and turned into the generic error
                ' instead of a verify failure.
                If iCalculatedChecksum <> CInt(iCBChecksum) Then
                    clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC-Checksum", "STOP", "CT-CMD", enLogType.Error, enLogStatus.[Error])
                    If Not bDongle Then
                        Return enCommunicationErrors.USM_Port_ERROR_VERIFY_FAILED
                    Else
                        Return enCommunicationErrors.USM_Port_Dongle_ERROR_VERIFY_FAILED
                    End If
                End If

            Catch ex As Exception
                clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC-ChecksumException", "STOP", "CT-CMD", enLogType.Error, enLogStatus.[Error])
                Return enCommunicationErrors.USM_Generic_Error
            End Try
            clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC", "STOP", "CT-CMD")

quickEnd:
            Return lastError
        End Function


        ''' <summary>
        ''' Asks the box for a CRC-16-CCITT over lBlockSize bytes starting at lAddress and returns
        ''' it through lCalculatedChecksum. With the defaults, the range starts at address zero and
        ''' its length is the image size read from the box.
        ''' </summary>
        Private Function getChecksumFromCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef lCalculatedChecksum As Long, Optional lAddress As Long = 0, Optional lBlockSize As Long = -1) As enCommunicationErrors
            Dim oReturnValue As New SCommunicationError(ECommunicationError.NoError)
            Dim iLastError As enCommunicationErrors = CType(0, enCommunicationErrors)

            If lBlockSize <= 0 Then lBlockSize = readGlobalParameterImageSize(oConnectedControlboxInfo)

            oReturnValue = oConnectedControlboxInfo.Controlbox.GetChecksum(EChecksumType.CRC_16_CCITT, lCalculatedChecksum, lAddress, lBlockSize) 'Error Handling is inside

            'Get transmitted checksum from CB
            If oReturnValue.IsError Then iLastError = CType(enCommunicationErrors.USM_Port_Get_Checksum_ERROR, enCommunicationErrors)

            Return iLastError
        End Function

#End Region

#Region "Parsing Functions"

        ''' <summary>
        ''' Parses an EEPROM image (the given bytes, or Me.EpromImage when none are passed) into a
        ''' parameter set collection for the session firmware, then recalculates parameters and
        ''' checks limits. The platform family decides whether a new collection is built and swapped
        ''' in, or the firmware's active collection is cleared and filled in place. Any family other
        ''' than the three handled returns the generic error before parsing.
        ''' </summary>
        Public Function parseImage(oController As IPSCreator, oFWPlatform As EFirmwareFamily, Optional ByRef bEpromImage As Byte() = Nothing, Optional ByVal strCustomControlboxName As String = "", Optional bIgnoreCRCErrors As Boolean = False) As enCommunicationErrors
            Dim intLastError As enCommunicationErrors = CType(0, enCommunicationErrors) 'Default value / no error
            Dim oFirmware As clsFirmware = SessionData.getFirmware
            Dim btEpromImage As Byte()
            If bEpromImage Is Nothing Then
                btEpromImage = Me.EpromImage
            Else
                btEpromImage = bEpromImage
            End If

            Dim oParameterSetCollection As clsParameterSetCollection = Nothing
            ' The BasicS and LOGICdrive families both build a new, unchanged-state collection from
            ' the session firmware and customer. The firmware keeps its current collection until
            ' the swap after parsing.
            If oFWPlatform = EFirmwareFamily.BasicSFamily Then
                oParameterSetCollection = oController.createParameterSetCollection(oFirmware, SessionData.Customer, , IChangeLogInterface.enChangeLog.NotChanged)
            ElseIf oFWPlatform = EFirmwareFamily.LOGICdriveFamily Then
                oParameterSetCollection = oController.createParameterSetCollection(oFirmware, SessionData.Customer, , IChangeLogInterface.enChangeLog.NotChanged)
            ElseIf oFWPlatform = EFirmwareFamily.LOGICdrive2_0Family Then
                ' For LOGICdrive 2.0 no separate collection is built. The firmware's own active collection is
                ' reset and filled in place.
                If oController.createNewCleanPSC(oFirmware) Then
                    'The firmware object already holds the target PSC, refer to it
                    oParameterSetCollection = oFirmware.ActiveParameterSetCollection
                Else
                    Return enCommunicationErrors.USM_Generic_Error
                End If
            Else
                Return enCommunicationErrors.USM_Generic_Error
            End If

            ' parseEpromImage fills oParameterSetCollection and returns the parse result.
            ' bIgnoreCRCErrors is passed through to it.
            intLastError = EpromImageHandler.parseEpromImage(oController, oFWPlatform, btEpromImage, oParameterSetCollection, bIgnoreCRCErrors)

            If intLastError = enCommunicationErrors.OK Then
                ' A parse that reports OK but leaves no collection or no ParameterSetList is still
                ' treated as a failure, so the steps below can rely on both being present.
                If oParameterSetCollection Is Nothing OrElse oParameterSetCollection.ParameterSetList Is Nothing Then
                    intLastError = enCommunicationErrors.USM_Generic_Error
                End If
            End If

            If intLastError = enCommunicationErrors.OK Then
                ' The same timestamp, in the fixed yyyy-MM-dd HH:mm:ss format, is used for the
                ' collection tooltip and for every set's tooltip.
                Dim strDateTime As String = Now.ToString("yyyy-MM-dd HH:mm:ss")

                ' The new BasicS/LOGICdrive collection is recalculated, limit checked and given rule
                ' observers for each set before it replaces the firmware's collection.
                If oFWPlatform = EFirmwareFamily.BasicSFamily Or oFWPlatform = EFirmwareFamily.LOGICdriveFamily Then
                    oParameterSetCollection.ToolTip = "PSC uploaded @ " + strDateTime
                    oParameterSetCollection.DisplayedControlboxName = strCustomControlboxName
                    ' For these families the new collection is passed explicitly to calculation
                    ' and limit checking, because it is not yet the firmware's collection at this
                    ' point.
                    oController.calculateAllParameters(oFirmware, enNotifyDirection.PC_VALUE_CHANGED, oParameterSetCollection)
                    oController.checkAllLimits(oFirmware, oParameterSetCollection)
                    For Each oParameterSet As clsParameterSet In oParameterSetCollection.ParameterSetList
                        oParameterSet.ToolTip = "PS uploaded @ " + strDateTime
                        oController.registerRuleObserverParseRulesLimitation(oFirmware, oParameterSet)
                    Next
                    If Not oFWPlatform = EFirmwareFamily.LOGICdrive2_0Family Then oFirmware.replaceParameterSetcollection(oParameterSetCollection)
                    ' After the swap the set at index 0 is selected as the active one.
                    oFirmware.setParameterSetCollection(0)
                ElseIf oFWPlatform = EFirmwareFamily.LOGICdrive2_0Family Then
                    oParameterSetCollection.ToolTip = "PSC uploaded @ " + strDateTime
                    ' For LOGICdrive 2.0 no collection is passed, so calculation and limit checks
                    ' work on the firmware's active collection, which is the one that was just
                    ' filled. The custom box name and the per-set tooltips and observers are not
                    ' applied on this path.
                    oController.calculateAllParameters(oFirmware, enNotifyDirection.PC_VALUE_CHANGED)
                    oController.checkAllLimits(oFirmware)
                End If
            End If
            Return intLastError
        End Function

        ''' <summary>
        ''' MethodImplOptions.Synchronized on an instance method takes a lock on the handler
        ''' instance, so concurrent calls on the same handler run one after another.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function parseLCL(oController As IPSCreator, oFWPlatform As EFirmwareFamily, oFirmware As clsFirmware, Optional ByRef btLCLImage As Byte() = Nothing) As enCommunicationErrors

            Dim intLastError As enCommunicationErrors = CType(0, enCommunicationErrors) 'Default value / no error
            Dim btTmpImage As Byte()
            If btLCLImage Is Nothing Then
                ' Without explicit bytes the handler's LCLImage is parsed.
                btTmpImage = Me.LCLImage
            Else
                btTmpImage = btLCLImage
            End If

            intLastError = EpromImageHandler.parseLCLImage(oController, oFWPlatform, oFirmware, btTmpImage)

            If intLastError = enCommunicationErrors.OK Then
                ' After a successful parse every set in the session firmware's active collection
                ' is recalculated from firmware to PC values. This uses SessionData.getFirmware,
                ' not the oFirmware argument, so both must refer to the same firmware for the
                ' recalculation to cover the parsed data.
                For Each oParameterSet As clsParameterSet In SessionData.getFirmware.ActiveParameterSetCollection.ParameterSetList
                    oParameterSet.recalculateLCL_FWtoPC(SessionData.getFirmware)
                Next
            End If
            Return intLastError
        End Function

#End Region

    End Class

End Namespace
