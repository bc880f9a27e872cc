' Reads bootloader and firmware versions, checks that connected control boxes match the expected
' image and firmware, and writes, commits or reads back adaptive parameter images. Most operations
' come in three forms: one that targets FirstConnectedControlboxInfo, one that targets
' ConnectedControlboxInfoList, and one that loops over a caller-supplied list. The list form calls
' the per-box overload for each entry and collects failures in a ByRef dictionary keyed by the
' box, which it always replaces with a fresh instance. Each box is handled on its own, so one
' failure does not stop the loop, and the last failure seen becomes the overall result.
Imports Garrovik.ObjectData
Imports Garrovik.Tools.Logging
Imports Garrovik.Communication

Namespace CommHigh

    Partial Public MustInherit Class clsCommunicationBaseHandler

#Region "Bootloader Information calls..."
        ''' <summary>
        ''' Returns the short bootloader info per box and fills dictBootloaderVersion with the
        ''' matching version strings. Both dictionaries use Dictionary.Add, so the same box listed
        ''' twice throws ArgumentException.
        ''' </summary>
        Protected Function getBootloaderVersionInfo(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictBootloaderVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            Dim dictBootloaderVersionInfo As New Dictionary(Of clsConnectedControlboxInfo, String)

            ' The ByRef dictionary is always replaced, so a dictionary passed in by the caller is
            ' never filled in place; read the returned reference instead.
            dictBootloaderVersion = New Dictionary(Of clsConnectedControlboxInfo, String)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim strBLVersion As String = ""
                Dim strBLInfo As String = getBootloaderVersionInfo(oConnectedControlboxInfo, strBLVersion)
                dictBootloaderVersionInfo.Add(oConnectedControlboxInfo, strBLInfo)
                dictBootloaderVersion.Add(oConnectedControlboxInfo, strBLVersion)
            Next

            Return dictBootloaderVersionInfo
        End Function

        ''' <summary>
        ''' When the box already has bootloader info, its cached strings are used with no device
        ''' traffic. Otherwise the bootloader is queried first, and the strings are still taken from
        ''' the box object afterwards. If the query fails, both outputs are set to "".
        ''' </summary>
        Protected Function getBootloaderVersionInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByRef strBootloaderVersion As String = "") As String
            Dim strBootloaderInfo As String
            Dim oBootloaderInfo As IBootloader.StructBootloaderInfo

            ' Starts at "" so the result is defined on every branch, even though both branches
            ' assign it again.
            strBootloaderInfo = ""
            If oConnectedControlboxInfo.HasBootloaderInf Then
                strBootloaderInfo = oConnectedControlboxInfo.BootloaderShortInfoString
                strBootloaderVersion = oConnectedControlboxInfo.BootloaderVersionString
            Else
                oBootloaderInfo = New IBootloader.StructBootloaderInfo
                If getBootloaderInfo(oBootloaderInfo) Then
                    strBootloaderInfo = oConnectedControlboxInfo.BootloaderShortInfoString
                    strBootloaderVersion = oConnectedControlboxInfo.BootloaderVersionString
                Else
                    strBootloaderInfo = ""
                    strBootloaderVersion = ""
                End If

            End If

            Return strBootloaderInfo
        End Function

        ''' <summary>
        ''' Returns False when the communication object has no bootloader or when any step throws.
        ''' Connect must come before GetVersion.
        ''' </summary>
        Private Function getBootloaderInfo(ByRef oBootloaderInfo As IBootloader.StructBootloaderInfo) As Boolean
            Dim bOk As Boolean

            ' Check pointer
            If (CBCommunicationObject.Bootloader Is Nothing) Then
                ' Pointer not valid
                bOk = False
            Else
                Try
                    CBCommunicationObject.Bootloader.Connect()
                    ' The inner Finally makes sure Disconnect runs even when GetVersion throws, so
                    ' the bootloader is not left connected. The exception still reaches the outer
                    ' Catch and turns the result into False.
                    Try
                        bOk = CBCommunicationObject.Bootloader.GetVersion(oBootloaderInfo)
                    Finally
                        CBCommunicationObject.Bootloader.Disconnect()
                    End Try

                    ' Mark as successful
                    bOk = True
                Catch ex As Exception
                    ' Failed to identify bootloader
                    bOk = False
                End Try
            End If

            Return bOk
        End Function
#End Region

#Region "Bootloader Version calls..."
        ''' <summary>
        ''' Single-box shortcut that reads the bootloader version of the first connected control
        ''' box.
        ''' </summary>
        Protected Function readBLVersion(ByRef oBLVersion As Version) As Boolean
            Return readBLVersion(Me.FirstConnectedControlboxInfo, oBLVersion)
        End Function

        ''' <summary>
        ''' Reads every box in ConnectedControlboxInfoList. The error list is passed ByVal, so
        ''' failed boxes are only visible to a caller that supplies its own list instance.
        ''' </summary>
        Protected Function readBLVersionAllConnectedControlboxList(ByRef dictBLVersion As Dictionary(Of clsConnectedControlboxInfo, Version), Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Return readBLVersion(Me.ConnectedControlboxInfoList, dictBLVersion, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Returns True only if every box was read. Successful boxes go into dictBLVersion, and
        ''' failed boxes are appended to the error list instead. An empty input list gives True and
        ''' an empty dictionary.
        ''' </summary>
        Protected Function readBLVersion(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictBLVersion As Dictionary(Of clsConnectedControlboxInfo, Version), Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Dim bOK As Boolean = True

            ' Without a caller list, a local list is created so the Add calls below never hit
            ' Nothing. That list is discarded when the method returns.
            If lstConnectedControlboxInfoWithErrors Is Nothing Then
                lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
            End If
            ' Always a new dictionary, so entries from an earlier call never leak into this
            ' result.
            dictBLVersion = New Dictionary(Of clsConnectedControlboxInfo, Version)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim oBLVersion As New Version
                If readBLVersion(oConnectedControlboxInfo, oBLVersion) Then
                    dictBLVersion.Add(oConnectedControlboxInfo, oBLVersion)
                Else
                    bOK = False
                    lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
                End If
            Next

            Return bOK
        End Function

        ''' <summary>
        ''' Tries the bootloader-version ID first and falls back to the firmware-version ID when
        ''' that read reports an error. Any exception, for example a buffer shorter than the indexes
        ''' used, gives False.
        ''' </summary>
        Protected Function readBLVersion(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oBLVersion As Version) As Boolean
            Dim bOK As Boolean = False
            Dim aDataRead() As Byte
            Dim iError As Integer = 0

            ' The parser sizes the buffer for this ID. Clearing it makes unread bytes zero rather
            ' than leftover content.
            aDataRead = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.CBID_BOOT_LOADER_VERSION)
            Array.Clear(aDataRead, 0, aDataRead.Length)

            ' A negative return from the low-level read marks failure; zero or any positive value
            ' is accepted.
            iError = readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.CBID_BOOT_LOADER_VERSION, aDataRead)
            Try
                If iError >= 0 Then
                    ' Major comes from byte 0 and minor from byte 1, with build fixed at 0. For
                    ' example, bytes 3 and 7 give version 3.7.0.
                    oBLVersion = New Version(CInt(aDataRead(0)), CInt(aDataRead(1)), 0)

                    bOK = True
                Else
                    aDataRead = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.CBID_FIRMWARE_VERSION)
                    Array.Clear(aDataRead, 0, aDataRead.Length)

                    iError = readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.CBID_FIRMWARE_VERSION, aDataRead)
                    If iError >= 0 Then
                        ' Build is the little-endian 16-bit value from bytes 2 and 3. For example,
                        ' bytes {2, 5, 0x34, 0x12} give (0x12 << 8) + 0x34 = 4660, so the version
                        ' is 2.5.4660.
                        oBLVersion = New Version(CInt(aDataRead(0)), CInt(aDataRead(1)), CInt(CInt(aDataRead(3)) << 8) + CInt(aDataRead(2)))

                        bOK = True
                    Else
                        ' When both reads fail, the ByRef output is still set to a defined 0.0.0
                        ' so callers never see Nothing.
                        oBLVersion = New Version(0, 0, 0)

                        bOK = False
                    End If
                End If

            Catch ex As Exception
                bOK = False
            End Try

            Return bOK
        End Function
#End Region

#Region "Check Version calls..."
        ''' <summary>
        ''' Checks that the first connected control box answers a version request.
        ''' </summary>
        Protected Function getVersionFromCB() As enCommunicationErrors
            Return getVersionFromCB(Me.FirstConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Runs the version check on every box in ConnectedControlboxInfoList.
        ''' </summary>
        Protected Function getVersionFromCBAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return getVersionFromCB(Me.ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Returns COM_OK only when no box failed; otherwise it returns the error of the last
        ''' failing box. Each failure is added under its box, so a duplicate box in the list makes
        ''' Dictionary.Add throw.
        ''' </summary>
        Protected Function getVersionFromCB(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim iErrorCode As enCommunicationErrors

            iErrorCode = enCommunicationErrors.COM_OK
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim iError As enCommunicationErrors = getVersionFromCB(oConnectedControlboxInfo)
                If iError <> enCommunicationErrors.COM_OK Then
                    iErrorCode = iError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iError)
                End If
            Next

            Return iErrorCode
        End Function

        ''' <summary>
        ''' Queries the version with retries and, on a clean answer, updates the box's displayed
        ''' name. A box that is not initialized keeps iError at -1 and so reports ERR_CB_VERSION.
        ''' </summary>
        Private Function getVersionFromCB(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Dim iError As Integer = -1
            Dim iErrorCode As enCommunicationErrors
            Dim oControlboxInfo As IControlBox.StructVersionInfo

            iErrorCode = enCommunicationErrors.COM_OK
            oControlboxInfo = New IControlBox.StructVersionInfo()
            ' Check if one connected ControlBox is initialized
            If oConnectedControlboxInfo.IsInitialized Then
                Try
                    ' Try to connect to the ControlBox and read the version info
                    iError = oConnectedControlboxInfo.Controlbox.GetVersion(oControlboxInfo)

                    ' One initial call plus up to three retries. Tracing a box that keeps failing:
                    ' intI 1 sleeps, intI 2 sleeps, intI 3 exits, which makes four calls and 100
                    ' ms of sleep. A retry that succeeds while intI is below 3 still sleeps 50 ms
                    ' before the While test ends the loop.
                    Dim intI As Integer = 0
                    Dim intMaxLoops As Integer = 3
                    While (iError <> 0)
                        intI += 1
                        iError = oConnectedControlboxInfo.Controlbox.GetVersion(oControlboxInfo)
                        If intI >= intMaxLoops Then
                            Exit While
                        Else
                            Threading.Thread.Sleep(50)
                        End If

                    End While

                    ' The displayed name is refreshed only for an exact 0 result.
                    If iError = 0 Then
                        ' OK get string for ControlBox Type
                        readAndSetDisplayedControlboxNameToConnectedCBInfo(oConnectedControlboxInfo)
                    End If
                Catch ex As Exception
                    ' Any exception from the control box is treated like a failed read.
                    iError = -1
                End Try
            End If

            ' Only negative codes map to ERR_CB_VERSION. A positive code left after the retries
            ' returns COM_OK, although the name was not refreshed.
            If Not (iError >= 0) Then
                ' Not a ControlBox found!
                iErrorCode = enCommunicationErrors.ERR_CB_VERSION
            End If

            Return iErrorCode
        End Function

        ''' <summary>
        ''' Image-version check for the first connected box. Only this form lets the caller request
        ''' the dongle path.
        ''' </summary>
        Protected Function checkImageVersion(bDongle As Boolean, bUseImageFileInfo As Boolean, bDownwardCompatibilityOnly As Boolean) As enCommunicationErrors
            Return checkImageVersion(Me.FirstConnectedControlboxInfo, bDongle, bUseImageFileInfo, bDownwardCompatibilityOnly)
        End Function

        ''' <summary>
        ''' Runs the image-version check on every box in ConnectedControlboxInfoList.
        ''' </summary>
        Protected Function checkImageVersionAllConnectedControlboxList(bUseImageFileInfo As Boolean, bDownwardCompatibilityOnly As Boolean, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return checkImageVersion(Me.ConnectedControlboxInfoList, bUseImageFileInfo, bDownwardCompatibilityOnly, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Every box is checked with bDongle False. The result is COM_OK or the last box error,
        ''' with per-box failures collected in the ByRef dictionary.
        ''' </summary>
        Protected Function checkImageVersion(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), bUseImageFileInfo As Boolean, bDownwardCompatibilityOnly As Boolean, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim iErrorCode As enCommunicationErrors

            iErrorCode = enCommunicationErrors.COM_OK
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim iError As enCommunicationErrors = checkImageVersion(oConnectedControlboxInfo, False, bUseImageFileInfo, bDownwardCompatibilityOnly)
                If iError <> enCommunicationErrors.COM_OK Then
                    iErrorCode = iError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iError)
                End If
            Next

            Return iErrorCode
        End Function

        ''' <summary>
        ''' Connects, optionally reads the dongle, then checks the control box type and then the
        ''' firmware revision, stopping at the first non-OK code. Incompatibilities are logged with
        ''' the expected and found values before the code is returned.
        ''' </summary>
        Protected Function checkImageVersion(oConnectedControlboxInfo As clsConnectedControlboxInfo, bDongle As Boolean, bUseImageFileInfo As Boolean, bDownwardCompatibilityOnly As Boolean) As enCommunicationErrors
            Dim iErrorCode As enCommunicationErrors
            Dim oCurrentDongleInfo As clsCommunicationBaseHandler.SDongleData

            iErrorCode = enCommunicationErrors.COM_OK
            ' START and STOP log entries bracket the whole check, whatever the outcome.
            clsFastDebugLogger.doFastLoggingDebugMode("checkImageVersion", "START", "CT-CMD", enLogType.Debug, enLogStatus.None)
            ' Save current dongle data to be able to restore this dongle information at the end
            oCurrentDongleInfo = oConnectedControlboxInfo.ConnectedDongle

            ' Connecting must succeed before anything else. If it fails, its code is returned
            ' unchanged and the dongle data is never touched.
            iErrorCode = connectControlbox(oConnectedControlboxInfo)
            If iErrorCode = enCommunicationErrors.COM_OK Then
                If bDongle Then
                    ' The fresh dongle record is assigned to the box only when both the upload and
                    ' the parse succeed, so a failure leaves the saved dongle in place.
                    Dim oDongleInfo As New clsCommunicationBaseHandler.SDongleData(True)

                    iErrorCode = uploadDongleData(oConnectedControlboxInfo)
                    If iErrorCode = enCommunicationErrors.COM_OK Then
                        iErrorCode = parseDongleData(oConnectedControlboxInfo, oDongleInfo)
                        If iErrorCode = enCommunicationErrors.COM_OK Then
                            oConnectedControlboxInfo.ConnectedDongle = oDongleInfo
                        End If
                    End If
                End If

                ' This block is entered only when connect and dongle handling succeeded. That is
                ' also the only case where the dongle field may have been changed and needs
                ' restoring.
                If iErrorCode = enCommunicationErrors.COM_OK Then
                    Dim strExpectedControlBoxType As String = ""
                    Dim strFoundControlBoxType As String = ""

                    ' The expected and found type strings are filled through ByRef parameters and
                    ' used only for the log line at 279.
                    iErrorCode = isCorrectControlboxSetForCBComm(oConnectedControlboxInfo, bUseImageFileInfo, bDongle, strExpectedControlBoxType, strFoundControlBoxType, False)
                    If iErrorCode = enCommunicationErrors.COM_OK Then
                        ' Read version infos
                        iErrorCode = getVersionFromCB(oConnectedControlboxInfo)
                        If iErrorCode = enCommunicationErrors.COM_OK Then
                            Dim strExpectedFirmwareRev As String = ""
                            Dim strFoundFirmwareRev As String = ""
                            ' The revision check gets no box argument, so it depends on state held
                            ' elsewhere in the class rather than on this box object.
                            iErrorCode = isCorrectFWRevisionSetForCBComm(False, bDongle, bDownwardCompatibilityOnly, strExpectedFirmwareRev, strFoundFirmwareRev)
                            If iErrorCode <> enCommunicationErrors.COM_OK Then
                                clsFastDebugLogger.doFastLoggingDebugMode("INCOMPATIBLE_FIRMWARE_REV", strExpectedFirmwareRev & " <> " & strFoundFirmwareRev, "CT-CMD", enLogType.Message, enLogStatus.Info)
                            End If
                        Else
                            ' Any failure of the version read is reported as ERR_CB_READ_VERSION,
                            ' replacing the original code.
                            iErrorCode = enCommunicationErrors.ERR_CB_READ_VERSION
                        End If
                    Else
                        clsFastDebugLogger.doFastLoggingDebugMode("INCOMPATIBLE_CONTROLBOX", strExpectedControlBoxType & " <> " & strFoundControlBoxType, "CT-CMD", enLogType.Message, enLogStatus.Info)
                    End If

                    ' Set previously saved dongle information back to the ControlboxInfo class
                    oConnectedControlboxInfo.ConnectedDongle = oCurrentDongleInfo
                End If
            End If
            clsFastDebugLogger.doFastLoggingDebugMode("checkImageVersion", "STOP", "CT-CMD", enLogType.Debug, enLogStatus.None)

            Return iErrorCode
        End Function
#End Region

#Region "LOGIC.dac V2 Adaptive Parameters and LOGIC.drive V2 Factory Parameters"
        ''' <summary>
        ''' Delegates to XmlZipFileHandler and passes its result code through unchanged. The loaded
        ''' definition is returned through oAdaptiveParameter.
        ''' </summary>
        Public Function loadAndParseLDAAdaptiveParameterFile(strPath As String, ByRef oAdaptiveParameter As clsLOGICdriveAFParameterDefinition) As enCommunicationErrors
            Return XmlZipFileHandler.loadLDAAdaptiveParameterFile(strPath, oAdaptiveParameter)
        End Function

        ''' <summary>
        ''' Delegates saving of the adaptive parameter file to XmlZipFileHandler.
        ''' </summary>
        Public Function saveLDAAdaptiveParameterFile(strPath As String, oAdaptiveParameter As clsLOGICdriveAFParameterDefinition) As enCommunicationErrors
            Return XmlZipFileHandler.saveLDAAdaptiveParameterFile(strPath, oAdaptiveParameter)
        End Function

        ''' <summary>
        ''' Delegates loading of the factory parameter file to XmlZipFileHandler and fills
        ''' oFactoryParameter through ByRef.
        ''' </summary>
        Public Function loadAndParseLDFFactoryParameterFile(strPath As String, ByRef oFactoryParameter As clsLOGICdriveAFParameterDefinition) As enCommunicationErrors
            Return XmlZipFileHandler.loadLDFFactoryParameterFile(strPath, oFactoryParameter)
        End Function

        ''' <summary>
        ''' Delegates saving of the factory parameter file to XmlZipFileHandler.
        ''' </summary>
        Public Function saveLDFFactoryParameterFile(strPath As String, oFactoryParameter As clsLOGICdriveAFParameterDefinition) As enCommunicationErrors
            Return XmlZipFileHandler.saveLDFFactoryParameterFile(strPath, oFactoryParameter)
        End Function
#End Region

#Region "Download and verify image to CB..."
        ''' <summary>
        ''' Writes and commits the image on the first connected box.
        ''' </summary>
        Protected Function downloadAdaptiveImage(aDataWrite() As Byte) As enCommunicationErrors
            Return downloadAdaptiveImage(Me.FirstConnectedControlboxInfo, aDataWrite)
        End Function

        ''' <summary>
        ''' Writes and commits the image on every box in ConnectedControlboxInfoList.
        ''' </summary>
        Protected Function downloadAdaptiveImageAllConnectedControlboxList(aDataWrite() As Byte, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return downloadAdaptiveImage(Me.ConnectedControlboxInfoList, aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' When bSendConnect is set, each box is connected before its download. The connect result
        ''' is not checked, so only the download's own code decides whether the box counts as
        ''' failed.
        ''' </summary>
        Protected Function downloadAdaptiveImage(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), aDataWrite() As Byte, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim iErrorCode As enCommunicationErrors

            iErrorCode = enCommunicationErrors.COM_OK
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                Dim iError As enCommunicationErrors = downloadAdaptiveImage(oConnectedControlboxInfo, aDataWrite)
                If iError <> enCommunicationErrors.COM_OK Then
                    iErrorCode = iError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iError)
                End If
            Next

            Return iErrorCode
        End Function

        ''' <summary>
        ''' Default per-box download: begins a parameter download, writes, then commits.
        ''' </summary>
        Private Function downloadAdaptiveImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite() As Byte) As enCommunicationErrors
            Return downloadAdaptiveImage(oConnectedControlboxInfo, aDataWrite, True, True)
        End Function

        ''' <summary>
        ''' bCommit controls whether the written data is committed. bBeginParameterDownload controls
        ''' whether a download session is opened before writing. Leaving out the commit is how the
        ''' verify path checks data before committing.
        ''' </summary>
        Protected Function downloadAdaptiveImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite() As Byte, bCommit As Boolean, bBeginParameterDownload As Boolean) As enCommunicationErrors
            Dim iErrorCode As enCommunicationErrors
            Dim iByteCount As Integer = 0

            clsFastDebugLogger.doFastLoggingDebugMode("downloadAdaptiveImage", "START", "CT-CMD", enLogType.Debug, enLogStatus.None)

            ' A Nothing image is rejected before any device call.
            If (aDataWrite Is Nothing) Then
                ' No image data!!!
                iErrorCode = enCommunicationErrors.ERR_CB_IMAGE_IS_EMPTY
            Else
                ' write the data
                iByteCount = writeAdaptiveDataToCB(oConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
                ' A negative count is an error from the start of the download or from the write
                ' itself.
                If (iByteCount < 0) Then
                    ' Write error detected!!!
                    clsFastDebugLogger.doFastLoggingDebugMode("downloadAdaptiveImage", "STOP - ErrorCode " & CStr(iByteCount), "CT-CMD", enLogType.Message, enLogStatus.Info)
                    ' Any failed or short write is reported as ERR_CB_WRITE_EEPROM. The logged
                    ' text keeps the raw value to help diagnosis.
                    iErrorCode = enCommunicationErrors.ERR_CB_WRITE_EEPROM
                ElseIf (iByteCount > 0) AndAlso iByteCount <> aDataWrite.Length Then
                    ' Write error detected!!!
                    clsFastDebugLogger.doFastLoggingDebugMode("downloadAdaptiveImage", "STOP - ByteCount " & CStr(iByteCount), "CT-CMD", enLogType.Message, enLogStatus.Info)
                    iErrorCode = enCommunicationErrors.ERR_CB_WRITE_EEPROM
                Else
                    If bCommit Then
                        iErrorCode = commitWrittenAdaptiveDataToCB(oConnectedControlboxInfo)
                    Else
                        iErrorCode = enCommunicationErrors.COM_OK
                    End If
                End If
            End If

            Return iErrorCode
        End Function

        ''' <summary>
        ''' Write-then-verify for the first connected box.
        ''' </summary>
        Protected Function downloadAdaptiveImageAndVerify(aDataWrite() As Byte) As enCommunicationErrors
            Return downloadAdaptiveImageAndVerify(Me.FirstConnectedControlboxInfo, aDataWrite)
        End Function

        ''' <summary>
        ''' Write-then-verify for every box in ConnectedControlboxInfoList.
        ''' </summary>
        Protected Function downloadVerifyAdaptiveImageAllConnectedControlboxList(aDataWrite() As Byte, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return downloadVerifyAdaptiveImage(Me.ConnectedControlboxInfoList, aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Same loop as the plain download, but each box goes through write-then-verify. The
        ''' connect result is again not used.
        ''' </summary>
        Protected Function downloadVerifyAdaptiveImage(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), aDataWrite() As Byte, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim iErrorCode As enCommunicationErrors

            iErrorCode = enCommunicationErrors.COM_OK
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If
                Dim iError As enCommunicationErrors = downloadAdaptiveImageAndVerify(oConnectedControlboxInfo, aDataWrite)
                If iError <> enCommunicationErrors.COM_OK Then
                    iErrorCode = iError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iError)
                End If
            Next

            Return iErrorCode
        End Function

        ''' <summary>
        ''' Writes without committing, then calls verifyAdaptiveImage with the same bytes, and that
        ''' result becomes the box result.
        ''' </summary>
        Private Function downloadAdaptiveImageAndVerify(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite() As Byte) As enCommunicationErrors
            Dim iErrorCode As enCommunicationErrors

            iErrorCode = downloadAdaptiveImage(oConnectedControlboxInfo, aDataWrite, False, True)
            If iErrorCode <> enCommunicationErrors.COM_OK Then
                ' Any write failure, including ERR_CB_IMAGE_IS_EMPTY, is folded into
                ' ERR_CB_WRITE_EEPROM.
                iErrorCode = enCommunicationErrors.ERR_CB_WRITE_EEPROM
            Else
                iErrorCode = verifyAdaptiveImage(oConnectedControlboxInfo, aDataWrite, True)
            End If

            Return iErrorCode
        End Function

        ''' <summary>
        ''' Raw write to the first connected box. The byte count or a negative error is returned as
        ''' is.
        ''' </summary>
        Protected Function writeAdaptiveDataToCB(aDataWrite() As Byte, Optional bBeginParameterDownload As Boolean = True) As Integer
            Return writeAdaptiveDataToCB(Me.FirstConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
        End Function

        Protected Function writeAdaptiveDataToCBAllConnectedControlboxList(aDataWrite() As Byte, Optional bBeginParameterDownload As Boolean = True, Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer
            Return writeAdaptiveDataToCB(Me.ConnectedControlboxInfoList, aDataWrite, bBeginParameterDownload, dictConnectedControlboxInfo)
        End Function

        ''' <summary>
        ''' Returns one combined count: the first nonzero count, replaced by any later negative one.
        ''' For example, counts 100, 100, -2 give -2, and counts 0, 50 give 50. The per-box counts
        ''' stay in the dictionary.
        ''' </summary>
        Protected Function writeAdaptiveDataToCB(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), aDataWrite() As Byte, Optional bBeginParameterDownload As Boolean = True, Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer
            Dim iNumberOfWrittenBytes As Integer

            iNumberOfWrittenBytes = 0
            dictConnectedControlboxInfo = New Dictionary(Of clsConnectedControlboxInfo, Integer)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim iByteCount As Integer = writeAdaptiveDataToCB(oConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
                dictConnectedControlboxInfo.Add(oConnectedControlboxInfo, iByteCount)
                ' The Or evaluates both conditions on every pass. Once a negative value is stored,
                ' only another negative value can replace it.
                If iNumberOfWrittenBytes = 0 Or iByteCount < 0 Then
                    iNumberOfWrittenBytes = iByteCount
                End If
            Next

            Return iNumberOfWrittenBytes
        End Function

        ''' <summary>
        ''' The write runs only when the begin step was skipped or returned 0. Any other begin
        ''' result is returned in place of a byte count, so a negative begin code reaches the caller
        ''' as a write error.
        ''' </summary>
        Private Function writeAdaptiveDataToCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite() As Byte, Optional bBeginParameterDownload As Boolean = True) As Integer
            Dim iNumberOfWrittenBytes As Integer = 0

            If bBeginParameterDownload Then
                iNumberOfWrittenBytes = oConnectedControlboxInfo.Controlbox.BeginParameterDownload(IControlBox.EnumParameterType.Adaptive)
            End If

            If iNumberOfWrittenBytes = 0 Then
                ' The whole array is written from offset 0 to the adaptive EEPROM location, with a
                ' new error packet for each call. A Nothing array here throws on .Length.
                iNumberOfWrittenBytes = oConnectedControlboxInfo.Controlbox.Write(IControlBox.EnumDataLocation.EEPROM_N0_ADAPTIVE, aDataWrite, 0, aDataWrite.Length, New ControlBox.SErrorPacket())
            End If

            Return iNumberOfWrittenBytes
        End Function

        ''' <summary>
        ''' Commits the adaptive data on every box in ConnectedControlboxInfoList.
        ''' </summary>
        Protected Function commitWrittenAdaptiveDataToCB(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return commitWrittenAdaptiveDataToCB(Me.ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Commits each box in turn. Failures are collected per box, and the last one is returned.
        ''' </summary>
        Protected Function commitWrittenAdaptiveDataToCB(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim iErrorCode As enCommunicationErrors

            iErrorCode = enCommunicationErrors.COM_OK
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim iError As enCommunicationErrors = commitWrittenAdaptiveDataToCB(oConnectedControlboxInfo)
                If iError <> enCommunicationErrors.COM_OK Then
                    iErrorCode = iError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iError)
                End If
            Next

            Return iErrorCode
        End Function

        ''' <summary>
        ''' Any negative return from ParameterCommit is reported as ERR_CB_COMMIT_EEPROM, and zero
        ''' or positive counts as success.
        ''' </summary>
        Private Function commitWrittenAdaptiveDataToCB(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Dim iErrorCode As enCommunicationErrors

            iErrorCode = enCommunicationErrors.COM_OK
            If oConnectedControlboxInfo.Controlbox.ParameterCommit(IControlBox.EnumParameterType.Adaptive, True) < 0 Then
                ' Error on parameter commit!!!
                iErrorCode = enCommunicationErrors.ERR_CB_COMMIT_EEPROM
            End If

            Return iErrorCode
        End Function
#End Region

#Region "Upload and verify image from CB..."
        ''' <summary>
        ''' Reads the adaptive image from the first connected box.
        ''' </summary>
        Protected Function uploadAdaptiveImage(intEPROMImageSize As Integer) As enCommunicationErrors
            Return uploadAdaptiveImage(Me.FirstConnectedControlboxInfo, intEPROMImageSize)
        End Function

        ''' <summary>
        ''' Seeds the read dictionary with one empty array per box in ConnectedControlboxInfoList,
        ''' so the overload below knows which boxes to read.
        ''' </summary>
        Protected Function uploadAdaptiveImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), intEPROMImageSize As Integer, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In Me.ConnectedControlboxInfoList
                dictDataRead.Add(oConnectedControlboxInfo, New Byte() {})
            Next
            ' The seeded dictionary is replaced by the overload, and the caller receives the new
            ' instance through ByRef.
            Return uploadAdaptiveImage(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Uses the keys of dictDataRead as the boxes to read and ignores the existing values. A
        ''' failed box gets an empty array, and a successful box gets the filled buffer.
        ''' </summary>
        Protected Function uploadAdaptiveImage(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), intEPROMImageSize As Integer, Optional bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim iErrorCode As enCommunicationErrors

            iErrorCode = enCommunicationErrors.COM_OK
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' A separate dictionary is built because assigning values to dictDataRead while
            ' enumerating it would invalidate the enumerator.
            Dim dictDataReadTemp As New Dictionary(Of clsConnectedControlboxInfo, Byte())

            For Each oConnectedControlboxInfoDataRead As KeyValuePair(Of clsConnectedControlboxInfo, Byte()) In dictDataRead
                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfoDataRead.Key)
                End If
                ' A VB array declaration gives the upper bound, so the buffer has
                ' intEPROMImageSize + 1 bytes. For example, 256 gives 257 elements, indexes 0
                ' through 256.
                Dim aDataRead(intEPROMImageSize) As Byte
                Dim iError As enCommunicationErrors = uploadAdaptiveImage(oConnectedControlboxInfoDataRead.Key, aDataRead, intEPROMImageSize)
                If iError <> enCommunicationErrors.COM_OK Then
                    iErrorCode = iError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfoDataRead.Key, iError)
                    dictDataReadTemp.Add(oConnectedControlboxInfoDataRead.Key, New Byte() {})
                Else
                    dictDataReadTemp.Add(oConnectedControlboxInfoDataRead.Key, aDataRead)
                End If
            Next
            ' Swapping the reference at the end makes the caller see only the new results, in the
            ' same box order as the input.
            dictDataRead = dictDataReadTemp

            Return iErrorCode
        End Function
#End Region

    End Class

End Namespace
