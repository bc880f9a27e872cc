' Builds, reads back, verifies and parses controlbox memory images for the communication handler,
' using EpromImage and LCLImage as shared working buffers. buildImage fills EpromImage from the
' parameter model. The uploadImage overloads replace that buffer with bytes read from a box, and
' verifyImage checks a box either by comparing a fresh read-back with a saved copy or by comparing
' CRC values, then optionally commits. Batch variants loop over boxes, optionally reconnect each
' one, record per-box errors in a dictionary and return only the last error seen. parseImage and
' parseLCL turn a byte image back into parameter sets, defaulting to the shared buffers when no
' array is passed.
Option Strict On

Imports Garrovik.FlashTool
Imports Garrovik.Tools
Imports Garrovik.EpromImage
Imports System.Windows.Forms
Imports Garrovik.ObjectData
Imports Garrovik.GUICommunication
Imports System.Runtime.CompilerServices
Imports Garrovik.Communication
Imports Garrovik.Tools.Logging
Imports Garrovik.Communication.ControlboxSwitchOnVoltageMonitor

Namespace CommHigh
    Partial Public MustInherit Class clsCommunicationBaseHandler

#Region "Build and upload/parse"
        ''' <summary>
        ''' Builds an image from the firmware model and stores it in EpromImage only on success, so
        ''' a failed build leaves the previous buffer in place. With bCheckSizeToCB, the result of
        ''' checkEPROMSize for the given box is returned instead of NO_ERROR;
        ''' oConnectedControlboxInfo may stay Nothing when no size check is requested.
        ''' </summary>
        Public Function buildImage(ByVal oController As IPSCreator, ByVal oFirmwarePlatform As enFirmwarePlatform, ByVal oFirmware As clsFirmware, Optional ByVal bCheckSizeToCB As Boolean = False, Optional ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo = Nothing) As enCommunicationErrors
            Dim iConcernedEPROMPointerCB As Integer = 0
            Dim arrEpromImage(-1) As Byte

            If Not EpromImageHandler.buildEEPROMImage(oController, oFirmwarePlatform, oFirmware, arrEpromImage, True, False, iConcernedEPROMPointerCB) Then
                ' The build reports through iConcernedEPROMPointerCB as well as its return value.
                ' A negative value left in it after a failed build yields ERR_FORCE_CC_UPDATE;
                ' zero or more, including the untouched initial 0, yields ERR_BUILD_EEPROM_IMAGE.
                If iConcernedEPROMPointerCB < 0 Then
                    Return enCommunicationErrors.ERR_FORCE_CC_UPDATE
                Else
                    Return enCommunicationErrors.ERR_BUILD_EEPROM_IMAGE
                End If
            End If

            EpromImage = arrEpromImage

            If bCheckSizeToCB Then
                Return Me.checkEPROMSize(True, oConnectedControlboxInfo)
            Else
                Return enCommunicationErrors.NO_ERROR
            End If

        End Function

        Protected Function uploadImage(Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            ' Binds to the overload taking a box, a dongle flag and an optional size, so the size
            ' defaults to -1 and is queried from the first connected box.
            Return uploadImage(FirstConnectedControlboxInfo, bDongle)
        End Function

        ''' <summary>
        ''' Seeds one empty entry per connected box so the dictionary-driven overload knows which
        ''' boxes to read. On return, each key maps to that box's read image, or to an empty array
        ''' if its upload failed. A box listed twice would make Dictionary.Add throw.
        ''' </summary>
        Protected Function uploadImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList

                dictDataRead.Add(oConnectedControlboxInfo, New Byte() {})
            Next

            Return uploadImage(dictDataRead, bSendConnect, dictConnectedControlboxInfoWithErrors)

        End Function

        ''' <summary>
        ''' Reads every box named by the keys of dictDataRead; the incoming values are ignored.
        ''' Results go into a new dictionary that replaces the caller's one at the end, so the
        ''' dictionary being enumerated is never modified. Every failing box is listed in
        ''' dictConnectedControlboxInfoWithErrors, but the return value holds only the last failure,
        ''' e.g. if boxes A and C fail with different codes, C's code is returned.
        ''' </summary>
        Protected Function uploadImage(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim eLastError As enCommunicationErrors = enCommunicationErrors.NO_ERROR
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            Dim dictDataReadStore As New Dictionary(Of clsConnectedControlboxInfo, Byte())

            For Each kvp As KeyValuePair(Of clsConnectedControlboxInfo, Byte()) In dictDataRead
                If bSendConnect Then
                    ' The connect result is discarded; only the upload error decides this box's
                    ' outcome.
                    connectControlbox(kvp.Key)
                End If

                ' No size is passed, so this binds to the overload that queries the image size
                ' from the box itself.
                Dim eError As enCommunicationErrors = uploadImage(kvp.Key)
                If eError <> enCommunicationErrors.NO_ERROR Then
                    eLastError = eError
                    dictConnectedControlboxInfoWithErrors.Add(kvp.Key, eError)
                    dictDataReadStore.Add(kvp.Key, New Byte() {})
                Else
                    ' EpromImage holds this box's read at this point and is overwritten by the
                    ' next box's upload, so it must be captured inside the loop.
                    dictDataReadStore.Add(kvp.Key, EpromImage)
                End If
            Next

            dictDataRead = dictDataReadStore
            Return eLastError
        End Function


        ''' <summary>
        ''' A positive iVerifyImageSize is used as is and skips the device query. Zero or negative,
        ''' including the default -1, asks the box via getGlobalParameterImageSize with Not bDongle
        ''' as its first argument. E.g. -1 and a query result of 4096 give a 4096-byte read; a query
        ''' result of 0 returns ERR_READ_IMAGE_SIZE without any read.
        ''' </summary>
        Protected Function uploadImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bDongle As Boolean = False, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim iImageSize As Integer = iVerifyImageSize
            If iImageSize <= 0 Then
                iImageSize = getGlobalParameterImageSize(Not bDongle, oConnectedControlboxInfo)
            End If

            If iImageSize > 0 Then
                Return uploadImage(oConnectedControlboxInfo, iImageSize, bDongle)
            Else
                Return enCommunicationErrors.ERR_READ_IMAGE_SIZE
            End If
        End Function

        ''' <summary>
        ''' Calls the private reader directly with a fixed size, so no size is queried from the
        ''' device.
        ''' </summary>
        Protected Function uploadImage(ByVal intEPROMImageSize As Integer, Optional ByVal bDongle As Boolean = False) As enCommunicationErrors
            Return uploadImage(FirstConnectedControlboxInfo, intEPROMImageSize, bDongle)
        End Function

        ''' <summary>
        ''' Variant with a per-box size table. Boxes found in dictEPROMImageSize are read with their
        ''' listed size, and all others fall back to the device-queried size. dictEPROMImageSize
        ''' must not be Nothing, because ContainsKey is called on it for every box. This variant
        ''' loops over ConnectedControlboxInfoList directly and fills dictDataRead itself instead of
        ''' seeding and delegating.
        ''' </summary>
        Protected Function uploadImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal dictEPROMImageSize As Dictionary(Of clsConnectedControlboxInfo, Integer), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim eLastError As enCommunicationErrors = enCommunicationErrors.NO_ERROR

            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList

                Dim eError As enCommunicationErrors = enCommunicationErrors.NO_ERROR
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                Dim iEPROMImageSize As Integer = 0

                If dictEPROMImageSize.ContainsKey(oConnectedControlboxInfo) Then

                    iEPROMImageSize = dictEPROMImageSize(oConnectedControlboxInfo)
                    ' With Option Strict On an Integer cannot convert to the Boolean dongle flag,
                    ' so this binds to the private size overload. A listed size of 0 or less
                    ' therefore returns ERR_UNKNOWN rather than falling back to a device query.
                    eError = uploadImage(oConnectedControlboxInfo, iEPROMImageSize)
                Else
                    eError = uploadImage(oConnectedControlboxInfo)
                End If
                If eError <> enCommunicationErrors.NO_ERROR Then
                    eLastError = eError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, eError)
                    dictDataRead.Add(oConnectedControlboxInfo, New Byte() {})
                Else
                    dictDataRead.Add(oConnectedControlboxInfo, EpromImage)
                End If
            Next

            Return eLastError
        End Function

        ''' <summary>
        ''' Seeds one empty entry per connected box and delegates to the fixed-size dictionary
        ''' overload, so every box is read with the same intEPROMImageSize.
        ''' </summary>
        Protected Function uploadImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal intEPROMImageSize As Integer, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList

                dictDataRead.Add(oConnectedControlboxInfo, New Byte() {})
            Next

            Return uploadImage(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)

        End Function

        ''' <summary>
        ''' Same per-box choice as the size-table list variant, but driven by the caller's keys.
        ''' Listed sizes bind to the private reader, unlisted boxes use the device query. The result
        ''' dictionary replaces dictDataRead only after the loop completes.
        ''' </summary>
        Protected Function uploadImage(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal dictEPROMImageSize As Dictionary(Of clsConnectedControlboxInfo, Integer), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim eLastError As enCommunicationErrors = enCommunicationErrors.NO_ERROR
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            Dim dictDataReadStore As New Dictionary(Of clsConnectedControlboxInfo, Byte())
            For Each kvp As KeyValuePair(Of clsConnectedControlboxInfo, Byte()) In dictDataRead

                Dim eError As enCommunicationErrors = enCommunicationErrors.NO_ERROR
                If bSendConnect Then
                    connectControlbox(kvp.Key)
                End If
                Dim iEPROMImageSize As Integer = 0

                If dictEPROMImageSize.ContainsKey(kvp.Key) Then

                    iEPROMImageSize = dictEPROMImageSize(kvp.Key)

                    eError = uploadImage(kvp.Key, iEPROMImageSize)
                Else

                    eError = uploadImage(kvp.Key)
                End If

                If eError <> enCommunicationErrors.NO_ERROR Then
                    eLastError = eError
                    dictConnectedControlboxInfoWithErrors.Add(kvp.Key, eError)
                    dictDataReadStore.Add(kvp.Key, New Byte() {})
                Else
                    dictDataReadStore.Add(kvp.Key, EpromImage)
                End If
            Next

            dictDataRead = dictDataReadStore
            Return eLastError
        End Function

        ''' <summary>
        ''' Reads each keyed box with one shared size. A size of 0 or less makes every box fail with
        ''' ERR_UNKNOWN, and each of them is listed in the error dictionary.
        ''' </summary>
        Protected Function uploadImage(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal intEPROMImageSize As Integer, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim eLastError As enCommunicationErrors = enCommunicationErrors.NO_ERROR

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            Dim dictDataReadStore As New Dictionary(Of clsConnectedControlboxInfo, Byte())

            For Each kvp As KeyValuePair(Of clsConnectedControlboxInfo, Byte()) In dictDataRead
                If bSendConnect Then
                    connectControlbox(kvp.Key)
                End If

                Dim eError As enCommunicationErrors = uploadImage(kvp.Key, intEPROMImageSize)
                If eError <> enCommunicationErrors.NO_ERROR Then
                    eLastError = eError
                    dictConnectedControlboxInfoWithErrors.Add(kvp.Key, eError)
                    dictDataReadStore.Add(kvp.Key, New Byte() {})
                Else
                    dictDataReadStore.Add(kvp.Key, EpromImage)
                End If
            Next

            dictDataRead = dictDataReadStore
            Return eLastError

        End Function

        ''' <summary>
        ''' Every upload path ends in this reader. It allocates a fresh buffer of exactly
        ''' intEPROMImageSize bytes, lets readDataFromCB fill it, and makes it the new EpromImage
        ''' only on success, so a failed read leaves the previous image untouched.
        ''' </summary>
        Private Function uploadImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal intEPROMImageSize As Integer, Optional ByVal bDongle As Boolean = False) As enCommunicationErrors

            Dim eError As enCommunicationErrors = enCommunicationErrors.NO_ERROR
            If intEPROMImageSize <= 0 Then

                Return enCommunicationErrors.ERR_UNKNOWN
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("uploadImage", "START", "CT-CMD", enLogType.LOG_DEBUG, enLogStatus.W_GOOD)

                ' VB array bounds are upper indices, so size - 1 gives exactly intEPROMImageSize
                ' elements, e.g. 2048 gives indices 0 to 2047.
                Dim arrEpromImage(intEPROMImageSize - 1) As Byte

                eError = readDataFromCB(oConnectedControlboxInfo, arrEpromImage)
                If eError <> enCommunicationErrors.NO_ERROR Then
                    clsFastDebugLogger.doFastLoggingDebugMode("uploadImage", "STOP", "CT-CMD", enLogType.LOG_ERROR, enLogStatus.W_BAD)
                    ' For dongle firmware updates, any read error is replaced by one dedicated
                    ' code, so the specific cause from readDataFromCB is not passed on.
                    If bDongle Then
                        Return enCommunicationErrors.ERR_UPLOAD_EEPROM_4_DONGLE_FW_UPDATE
                    Else
                        Return eError
                    End If
                End If
                EpromImage = arrEpromImage

            End If

            Return enCommunicationErrors.NO_ERROR
        End Function
#End Region


#Region "Verify"
        ''' <summary>
        ''' Verifies the first connected box, passing the commit flag, dongle flag and size through
        ''' unchanged.
        ''' </summary>
        Protected Function verifyImage(Optional ByVal bCommit As Boolean = False, Optional ByVal bDongle As Boolean = False, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Return verifyImage(FirstConnectedControlboxInfo, bCommit, bDongle, iVerifyImageSize)
        End Function

        Protected Function verifyImageAllConnectedControlboxList(Optional ByVal bCommit As Boolean = False, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return verifyImage(ConnectedControlboxInfoList, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Verifies every listed box against the same reference image. Each per-box verify may
        ''' replace EpromImage with what it read back, so a clone taken before the call is restored
        ''' afterwards; without that restore, the next box would be checked against the previous
        ''' box's contents. Dongle flag and size are not passed, so their defaults apply, and only
        ''' the last error is returned.
        ''' </summary>
        Protected Function verifyImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByVal bCommit As Boolean = False, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim eLastError As enCommunicationErrors = enCommunicationErrors.NO_ERROR
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                Dim bEpromImageStore As Byte() = CType(EpromImage.Clone(), Byte())
                Dim eError As enCommunicationErrors = verifyImage(oConnectedControlboxInfo, bCommit)
                EpromImage = bEpromImageStore
                If eError <> enCommunicationErrors.NO_ERROR Then
                    eLastError = eError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, eError)
                End If
            Next
            Return eLastError
        End Function

        ''' <summary>
        ''' UseCRCCheck selects the check: either a CRC comparison with a checksum computed by the
        ''' box, or a full read-back compared byte by byte. Commit happens only after a passed check
        ''' and only with bCommit; a commit failure then becomes the returned error.
        ''' iVerifyImageSize affects only the read-back path.
        ''' </summary>
        Protected Function verifyImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bCommit As Boolean = False, Optional ByVal bDongle As Boolean = False, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors

            Dim eError As enCommunicationErrors = enCommunicationErrors.NO_ERROR

            clsFastDebugLogger.doFastLoggingDebugMode("verifyImage", "START", "CT-CMD", enLogType.LOG_DEBUG, enLogStatus.W_GOOD)

            If UseCRCCheck Then
                eError = verifyImageCRC(oConnectedControlboxInfo, bDongle)
            Else
                eError = verifyImageUploadCompareCheck(oConnectedControlboxInfo, bDongle, iVerifyImageSize)
            End If

            ' Verify ok, now commit it to the control
            If eError = enCommunicationErrors.NO_ERROR Then
                clsFastDebugLogger.doFastLoggingDebugMode("verifyImage", "STOP", "CT-CMD", enLogType.LOG_DEBUG, enLogStatus.W_GOOD)
                If bCommit Then
                    eError = commitWrittenDataToCB(oConnectedControlboxInfo, bDongle)
                End If
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("verifyImage", "STOP", "CT-CMD", enLogType.LOG_ERROR, enLogStatus.W_BAD)
            End If

            Return eError

        End Function

        ''' <summary>
        ''' Saves a clone of the reference image, reads the box, then compares the lengths and every
        ''' byte. On any mismatch the saved clone is put back into EpromImage; on success EpromImage
        ''' keeps the read-back array, whose bytes equal the reference.
        ''' </summary>
        Private Function verifyImageUploadCompareCheck(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bDongle As Boolean = False, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
            Dim eError As enCommunicationErrors = enCommunicationErrors.NO_ERROR

            Dim bEpromImageStore As Byte() = CType(EpromImage.Clone(), Byte())

            clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck", "START", "CT-CMD", enLogType.LOG_DEBUG, enLogStatus.W_GOOD)

            eError = uploadImage(oConnectedControlboxInfo, bDongle, iVerifyImageSize)

            If eError = enCommunicationErrors.NO_ERROR Then

                ' check if images are of same size
                If bEpromImageStore.Length <> EpromImage.Length Then
                    ' Restores the reference before returning, so callers still hold the built
                    ' image. The length test must come before the byte loop, which indexes both
                    ' arrays by the read-back length; e.g. a 4096-byte reference against an
                    ' 8192-byte read returns ERR_CHECK_VERIFY here.
                    EpromImage = bEpromImageStore
                    If bDongle Then
                        Return enCommunicationErrors.ERR_COMPARE_EEPROM_DONGLE_FW_UPDATE
                    Else
                        Return enCommunicationErrors.ERR_CHECK_VERIFY
                    End If
                End If

                'compare all bytes
                Dim bEpromImage() As Byte = CType(EpromImage.Clone(), Byte())
                ' Returns at the first differing byte, so a single changed byte at any index fails
                ' the whole verify.
                For iByteCounter As Integer = 0 To bEpromImage.Length - 1
                    If bEpromImage(iByteCounter) <> bEpromImageStore(iByteCounter) Then

                        EpromImage = bEpromImageStore

                        clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck-ByteCompare", "STOP", "CT-CMD", enLogType.LOG_ERROR, enLogStatus.W_BAD)

                        If bDongle Then
                            Return enCommunicationErrors.ERR_COMPARE_EEPROM_DONGLE_FW_UPDATE
                        Else
                            Return enCommunicationErrors.ERR_CHECK_VERIFY
                        End If
                    End If
                Next

                clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck", "STOP", "CT-CMD", enLogType.LOG_DEBUG, enLogStatus.W_GOOD)
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck-Upload", "STOP", "CT-CMD", enLogType.LOG_ERROR, enLogStatus.W_BAD)
                ' The upload's own error is returned unchanged, including ERR_READ_IMAGE_SIZE when
                ' the size query yields nothing usable.
                Return eError
            End If

            Return eError
        End Function

        ''' <summary>
        ''' Computes CRC-16/CCITT over the local EpromImage and asks the box for its checksum over
        ''' the whole image: address 0 and block size -1 make getChecksumFromCB read the size from
        ''' the box. The box is connected here regardless of any bSendConnect used by the caller,
        ''' and a connect or checksum error is returned as is.
        ''' </summary>
        Private Function verifyImageCRC(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bDongle As Boolean = False) As enCommunicationErrors

            Dim eError As enCommunicationErrors = enCommunicationErrors.NO_ERROR
            Dim lCheckSumCalculatedDevice As Long
            Dim iCheckSumCalculatedPC As Integer

            clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC", "START", "CT-CMD", enLogType.LOG_DEBUG, enLogStatus.W_GOOD)

            iCheckSumCalculatedPC = calculateCRC16CCITT(EpromImage)

            eError = connectControlbox(oConnectedControlboxInfo)
            If eError = enCommunicationErrors.NO_ERROR Then
                eError = getChecksumFromCB(oConnectedControlboxInfo, lCheckSumCalculatedDevice, 0, -1)
                If eError <> enCommunicationErrors.NO_ERROR Then
                    clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC-GetChecksum", "STOP", "CT-CMD", enLogType.LOG_ERROR, enLogStatus.W_BAD)
                    Return eError
                End If
            Else
                Return eError
            End If

            Try
                ' The device value arrives as a Long. CInt throws when that value lies outside the
                ' Integer range, and the Catch turns this into ERR_UNKNOWN instead of a checksum
                ' mismatch.
                If iCheckSumCalculatedPC <> CInt(lCheckSumCalculatedDevice) Then
                    clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC-Checksum", "STOP", "CT-CMD", enLogType.LOG_ERROR, enLogStatus.W_BAD)
                    If bDongle Then
                        Return enCommunicationErrors.ERR_COMPARE_EEPROM_DONGLE_FW_UPDATE
                    Else
                        Return enCommunicationErrors.ERR_CHECK_VERIFY
                    End If
                End If
            Catch ex As Exception
                clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC-ChecksumException", "STOP", "CT-CMD", enLogType.LOG_ERROR, enLogStatus.W_BAD)
                Return enCommunicationErrors.ERR_UNKNOWN
            End Try

            clsFastDebugLogger.doFastLoggingDebugMode("verifyImageCRC", "STOP", "CT-CMD", enLogType.LOG_DEBUG, enLogStatus.W_GOOD)

            Return eError


        End Function

        ''' <summary>
        ''' A block size of 0 or less is replaced by the image size read from the box. GetChecksum
        ''' signals failure with a negative return, which maps to ERR_COMMUNICATION;
        ''' lCalculatedChecksum should only be used when NO_ERROR comes back.
        ''' </summary>
        Private Function getChecksumFromCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef lCalculatedChecksum As Long, Optional ByVal lAddress As Long = 0, Optional ByVal lBlockSize As Long = -1) As enCommunicationErrors
            Dim eError As enCommunicationErrors = enCommunicationErrors.NO_ERROR

            'check for invalid block size-> read out block size from device parameters
            If lBlockSize <= 0 Then
                lBlockSize = readGlobalParameterImageSize(oConnectedControlboxInfo)
            End If

            ' Now get the check sum
            If oConnectedControlboxInfo.Controlbox.GetChecksum(IControlBox.EnumChecksumType.ChecksumType_FileChecksum, lCalculatedChecksum, lAddress, lBlockSize) < 0 Then
                eError = enCommunicationErrors.ERR_COMMUNICATION
            End If

            Return eError

        End Function
#End Region


#Region "Parse Image"
        ''' <summary>
        ''' Parses an image into a parameter set collection whose origin depends on the platform.
        ''' MC9S08JM16 gets a freshly created collection; MC32 gets a clean collection created in
        ''' the session firmware and taken from its active collection; any other platform returns
        ''' ERR_UNKNOWN before parsing. bEpromImage is used when it is not Nothing, otherwise the
        ''' shared EpromImage; an empty array is not Nothing and is parsed as given.
        ''' </summary>
        Public Function parseImage(ByVal oController As IPSCreator, ByVal oFWPlatform As enFirmwarePlatform, Optional ByRef bEpromImage() As Byte = Nothing, Optional ByVal strCustomControlboxName As String = "", Optional bIgnoreCRCErrors As Boolean = False) As enCommunicationErrors
            Dim eError As enCommunicationErrors = enCommunicationErrors.NO_ERROR
            Dim oFirmware As clsFirmware = SessionData.getFirmware()
            Dim bEpromImageToParse() As Byte

            If bEpromImage Is Nothing Then
                bEpromImageToParse = EpromImage
            Else
                bEpromImageToParse = bEpromImage
            End If

            Dim oParameterSetCollection As clsParameterSetCollection = Nothing
            If oFWPlatform = enFirmwarePlatform.MC9S08JM16 Then
                oParameterSetCollection = oController.createParameterSetCollection(oFirmware, SessionData.Customer, False, IChangeLogInterface.enChangeLog.NoChangeLog)
            ElseIf oFWPlatform = enFirmwarePlatform.MC32 Then
                If oController.createNewCleanPSC(oFirmware, False) Then
                    oParameterSetCollection = oFirmware.ActiveParameterSetCollection
                Else
                    Return enCommunicationErrors.ERR_UNKNOWN
                End If
            Else
                Return enCommunicationErrors.ERR_UNKNOWN
            End If

            eError = EpromImageHandler.parseEpromImage(oController, oFWPlatform, bEpromImageToParse, oParameterSetCollection, bIgnoreCRCErrors)

            If eError = enCommunicationErrors.NO_ERROR Then
                ' A successful parse still fails if no collection or set list exists, so the steps
                ' below can iterate ParameterSetList without a null check.
                If oParameterSetCollection Is Nothing OrElse oParameterSetCollection.ParameterSetList Is Nothing Then
                    eError = enCommunicationErrors.ERR_UNKNOWN
                End If
            End If

            If eError = enCommunicationErrors.NO_ERROR Then
                ' One timestamp string is shared by the collection tooltip and every set tooltip,
                ' so all of them show the same upload time.
                Dim strToolTip As String = Now.ToString()

                If oFWPlatform = enFirmwarePlatform.MC9S08JM16 Then
                    oParameterSetCollection.ToolTip = "PSC uploaded @ " & strToolTip
                    oParameterSetCollection.DisplayedControlboxName = strCustomControlboxName

                    ' Berechne parameter zur anzeige
                    ' Vorsicht Uploaded müssen die globalen werte nicht gesetzt werden,
                    ' Da es sich um alten Controlboxen stand handeln kann.
                    oController.calculateAllParameters(oFirmware, enNotifyDirection.UI, oParameterSetCollection, False, True)

                    ' Überprüfe die WErte auf Grenzen
                    oController.checkAllLimits(oFirmware, Nothing, False, False, Nothing)

                    For Each oPS As clsParameterSet In oParameterSetCollection.ParameterSetList
                        oPS.ToolTip = "PS uploaded @ " & strToolTip

                        ' Regel anwendbarkeit/Wertebereiche überwachen
                        oController.registerRuleObserverParseRulesLimitation(oFirmware, oPS)
                    Next

                    ' Within this branch the platform is MC9S08JM16, so this test always passes,
                    ' and the parsed collection is handed to the firmware before index 0 is
                    ' selected.
                    If oFWPlatform <> enFirmwarePlatform.MC32 Then
                        oFirmware.replaceParameterSetcollection(oParameterSetCollection)
                    End If
                    oFirmware.setParameterSetCollection(0)

                ElseIf oFWPlatform = enFirmwarePlatform.MC32 Then
                    ' For MC32 the parse already wrote into the firmware's active collection, so
                    ' calculateAllParameters gets Nothing instead of a collection. Unlike the
                    ' other branch, no per-set tooltips, rule observers or displayed name are set.
                    oParameterSetCollection.ToolTip = "PSC uploaded @ " & strToolTip

                    'Berechne parameter zur anzeige
                    oController.calculateAllParameters(oFirmware, enNotifyDirection.UI, Nothing, False, True)

                    'Überprüfe die WErte auf Grenzen
                    oController.checkAllLimits(oFirmware, Nothing, False, False, Nothing)


                End If
            End If
            Return eError

        End Function


#End Region

#Region "Parse LCL"

        ''' <summary>
        ''' Synchronized on an instance method locks on Me, so two parseLCL calls on the same
        ''' handler never run at the same time; other members are not covered by this lock.
        ''' btLCLImage is parsed when it is not Nothing, otherwise LCLImage is parsed.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function parseLCL(ByVal oController As IPSCreator, ByVal oFWPlatform As enFirmwarePlatform, ByVal oFirmware As clsFirmware, Optional ByRef btLCLImage() As Byte = Nothing) As enCommunicationErrors

            Dim eError As enCommunicationErrors = enCommunicationErrors.NO_ERROR
            Dim btLCLImageToParse() As Byte

            If btLCLImage Is Nothing Then
                btLCLImageToParse = LCLImage
            Else
                btLCLImageToParse = btLCLImage
            End If

            eError = EpromImageHandler.parseLCLImage(oController, oFWPlatform, oFirmware, btLCLImageToParse)

            ' After a successful parse, every set in the session firmware's active collection is
            ' recalculated; this collection comes from SessionData, not from the oFirmware
            ' argument.
            If eError = enCommunicationErrors.NO_ERROR Then
                For Each ops As clsParameterSet In SessionData.getFirmware.ActiveParameterSetCollection.ParameterSetList
                    ops.recalculateLCL_FWtoPC(SessionData.getFirmware)
                Next
            End If

            Return eError
        End Function

        ''' <summary>
        ''' Reads the LCL image of the first connected box through the per-box overload.
        ''' </summary>
        Protected Function uploadLCL(ByVal oController As IPSCreator, Optional ByVal bIgnoreCBSizeCheck As Boolean = False) As enCommunicationErrors
            Return uploadLCL(oController, FirstConnectedControlboxInfo, bIgnoreCBSizeCheck)
        End Function

        ''' <summary>
        ''' Seeds one empty entry per connected box and delegates, so on return every connected box
        ''' has an entry holding its LCL bytes, or an empty array on failure.
        ''' </summary>
        Protected Function uploadLCLAllConnectedControlboxList(ByVal oController As IPSCreator, ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByVal bIgnoreCBSizeCheck As Boolean = False, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList

                dictDataRead.Add(oConnectedControlboxInfo, New Byte() {})
            Next

            Return uploadLCL(oController, dictDataRead, bIgnoreCBSizeCheck, bSendConnect, dictConnectedControlboxInfoWithErrors)

        End Function

        ''' <summary>
        ''' Follows the pattern of the image batch reads. The keys of dictDataRead pick the boxes, a
        ''' new dictionary replaces it after the loop, every failure is listed per box, and only the
        ''' last error is returned.
        ''' </summary>
        Protected Function uploadLCL(ByVal oController As IPSCreator, ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByVal bIgnoreCBSizeCheck As Boolean = False, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim eLastError As enCommunicationErrors = enCommunicationErrors.NO_ERROR

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            Dim dictDataReadStore As New Dictionary(Of clsConnectedControlboxInfo, Byte())

            For Each kvp As KeyValuePair(Of clsConnectedControlboxInfo, Byte()) In dictDataRead
                If bSendConnect Then
                    connectControlbox(kvp.Key)
                End If

                Dim eError As enCommunicationErrors = uploadLCL(oController, kvp.Key, bIgnoreCBSizeCheck)
                If eError <> enCommunicationErrors.NO_ERROR Then
                    eLastError = eError
                    dictConnectedControlboxInfoWithErrors.Add(kvp.Key, eError)
                    dictDataReadStore.Add(kvp.Key, New Byte() {})
                Else
                    ' The value of LCLImage right after this box's upload is what gets stored for
                    ' it, so it must be captured before the next iteration.
                    dictDataReadStore.Add(kvp.Key, LCLImage)
                End If
            Next

            dictDataRead = dictDataReadStore
            Return eLastError
        End Function
#End Region


    End Class
End Namespace
