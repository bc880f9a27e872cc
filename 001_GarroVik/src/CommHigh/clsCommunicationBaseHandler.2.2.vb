' Part of the communication base handler that reconnects and initializes control boxes, checks
' connected boxes against the session's firmware and control box lists, plays feedback sounds
' chosen by the user's settings, and moves EEPROM images and parameter data between disk, memory
' and devices. Several device operations come in three layers: a wrapper acting on
' FirstConnectedControlboxInfo, a wrapper acting on the whole ConnectedControlboxInfoList, and a
' per-box worker that both call. The list versions visit every box, keep the last error seen as
' the overall result and record each failing box in a freshly created dictionary. Image loads go
' through a temporary buffer, so the shared EpromImage changes only on success. File formats are
' left to XmlZipFileHandler.
Imports Garrovik.ObjectData
Imports Garrovik.Communication
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.CommHigh
Imports Garrovik.Tools.utilities


Namespace CommHigh
    Partial Public MustInherit Class clsCommunicationBaseHandler

#Region "clsCommHigh"

        ''' <summary> Do internal stuff for every new connection to a device</summary>
        ''' <remarks>Always call "disconnectControlbox" before a new controlbox will be connected. All previous setting inside CommHigh has to be cleared here</remarks>
        Protected Sub reinitCB()
            ' Disconnecting comes first so that what CommHigh held for the previous box is
            ' cleared. The status update then reports no device, so the connection check sees an
            ' empty state before the port is reopened and the box is initialized.
            disconnectControlbox(False)
            Me.CommunicationHelper.CommHigh.ConnectionCheckThread.updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE, ""))
            ' Fast mode is off and the device class is passed as 0. The Boolean result is not
            ' inspected here, so a failed reopen is not reported from this method.
            initControlboxOpenPort(False, 0) ' the detected device here is not checked against the session data...probably here is no device connected
        End Sub

        ''' <summary>First check if COM port is open. Inits CB afterwards.</summary>
        ''' <param name="bFastMode">Should fast mode be used during init</param>
        ''' <param name="oDetectedDeviceEnumClass">The detected device type</param>
        ''' <returns>True = successful, False = error happened</returns>
        Protected Function initControlboxOpenPort(bFastMode As Boolean, oDetectedDeviceEnumClass As Communication.EnumDeviceClass, Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
            ' Starts as True, but every path that reaches the final Return has overwritten it with
            ' the result of initControlbox.
            Dim bolRet As Boolean = True

            ' Only one open attempt is made. The outcome is judged by reading IsCOMPortOpen again
            ' rather than by a return value from openCOMPort.
            If (False = Me.IsCOMPortOpen) Then
                Me.openCOMPort(False)
            End If

            If Me.IsCOMPortOpen = True Then
                ' bBusCollisionDetected is forwarded ByRef, so a collision flag set during init
                ' reaches the caller. When the port stays closed, it keeps whatever value the
                ' caller passed.
                bolRet = initControlbox(bFastMode, oDetectedDeviceEnumClass, bBusCollisionDetected)
            Else
                'Aborting Download process: COM-Port couldn't be opened wait for reconnect
                Return False
            End If

            Return bolRet
        End Function


#End Region

#Region "Central Wrapper functions"

        Public Sub createNewConnectedControlboxInfo()
            ' Delegates to CommunicationHelper, which holds the ConnectedControlboxInfoList that
            ' IsMultiDeviceSystemConnected reads.
            Me.CommunicationHelper.createNewConnectedControlboxInfo()
        End Sub

        Public ReadOnly Property IsMultiDeviceSystemConnected As Boolean
            Get
                ' Counts list entries. An empty list or a single box gives False, and two or more
                ' entries give True.
                Return CommunicationHelper.ConnectedControlboxInfoList.Count > 1
            End Get
        End Property

        Public Function isFirmwareRevisionAvailableInFWList(strFWRev_MajorDotMinor As String) As enCommunicationErrors
            Dim oCommErr As enCommunicationErrors = enCommunicationErrors.NONE

            ' The session lookup uses only strFWRev_MajorDotMinor, so each pass repeats the same
            ' check. An empty box list skips the loop and yields NONE. Otherwise the first False
            ' returns ERR_FIRMWARE_NOT_IN_FWLIST at once.
            For Each oConnectedControlbox As clsConnectedControlboxInfo In Me.ConnectedControlboxInfoList
                'Check if firmware is available in FW list
                If Me.SessionData.isFirmwareAvailable(strFWRev_MajorDotMinor, True) = False Then
                    oCommErr = enCommunicationErrors.ERR_FIRMWARE_NOT_IN_FWLIST
                    Return oCommErr
                End If
            Next

            Return oCommErr
        End Function

        ''' <summary>Checks if the firmware is available in the expected controlbox FW list</summary>
        ''' <param name="bDongle">Check control box or receiver dongle firmware</param>
        ''' <returns>enCommunicationErrors</returns>
        Public Function isCBFirmwareRevisionAvailableInFWList(bDongle As Boolean) As enCommunicationErrors
            Dim oCommErr As enCommunicationErrors = enCommunicationErrors.NONE

            For Each oConnectedControlbox As clsConnectedControlboxInfo In Me.ConnectedControlboxInfoList
                'Check if firmware is available in FW list
                Dim strFwRevMajorDotMinor As String = Me.getComparableFormattedFWRevision(oConnectedControlbox, bDongle)
                Dim oCbType As EnumDevice = getConnectedDeviceType(oConnectedControlbox, bDongle)
                ' Or evaluates both sides, so isFirmwareAvailable still runs when the revision is
                ' empty. Either an empty revision or a missing list entry fails the check at the
                ' first offending box, and later boxes are not examined.
                If strFwRevMajorDotMinor = "" Or Me.SessionData.isFirmwareAvailable(oCbType, strFwRevMajorDotMinor, True) = False Then
                    oCommErr = enCommunicationErrors.ERR_FIRMWARE_NOT_IN_FWLIST
                    Return oCommErr
                End If
            Next

            Return oCommErr
        End Function


        Public Function isConnectedControlboxAvailableInCBList(bDongle As Boolean, Optional ByRef intControlboxID As Integer = -1) As enCommunicationErrors
            Dim oCommErr As enCommunicationErrors = enCommunicationErrors.NONE

            Dim oCbType As EnumDevice
            ' intControlboxID is handed on to the session lookup for each box, so any value the
            ' lookup writes reaches the caller. With an empty list, the caller's value (-1 by
            ' default) is left alone.
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In Me.ConnectedControlboxInfoList
                'Check if CB is available in CB list
                If Not bDongle Then
                    oCbType = oConnectedControlboxInfo.DeviceType
                Else
                    ' Requires ConnectedDongle to be set when bDongle is True; a box without one
                    ' raises an exception here.
                    oCbType = oConnectedControlboxInfo.ConnectedDongle.DeviceType
                End If

                ' Stops at the first box whose type is missing and returns ERR_CB_NOT_IN_CBLIST.
                ' An empty list returns NONE.
                If Me.SessionData.isControlboxTypeAvailableInCBList(oCbType, intControlboxID) = False Then
                    oCommErr = enCommunicationErrors.ERR_CB_NOT_IN_CBLIST
                    Return oCommErr
                End If
            Next

            Return oCommErr
        End Function

        ''' <summary>Wrapper function to play a sound. Automatically handles the settings from the user</summary>
        ''' <param name="oResult">The result of the communication</param>
        Public Sub playSound(oResult As enCommunicationErrors)
            ' IsUSB2LogicDriveConverterConnected is read at call time, so the sound choice follows
            ' the current connection state.
            Me.playSound(IsUSB2LogicDriveConverterConnected, oResult)
        End Sub

        ''' <summary>Wrapper function to play a sound. Automatically handles the settings from the user</summary>
        ''' <param name="bSuccess">The result of the communication</param>
        Public Sub playSound(bSuccess As Boolean)
            Me.playSound(IsUSB2LogicDriveConverterConnected, bSuccess)
        End Sub

        ''' <summary>Wrapper function to play a sound. Automatically handles the settings from the user</summary>
        ''' <param name="oResult">The result of the communication</param>
        Public Sub playSound(bUSB2LogicDriveConnected As Boolean, oResult As enCommunicationErrors)
            ' Only NONE counts as success; any other error code is treated as a failure.
            Me.playSound(bUSB2LogicDriveConnected, (oResult = enCommunicationErrors.NONE))
        End Sub
        Public Sub playSound(bUSB2LogicDriveConnected As Boolean, bSuccess As Boolean)
            ' The settings filter by device: ANY_DEVICE plays for every connection, and LOGICDRIVE
            ' plays only while the converter is connected. For example, a success with the
            ' converter connected and SoundSelectionDownloadSuccess = LOGICDRIVE plays
            ' SoundVariantDownloadSuccess, while the same setting without the converter plays
            ' nothing. Any other selection value is silent in both branches.
            If bUSB2LogicDriveConnected Then
                If (bSuccess And (Me.SoundSelectionDownloadSuccess = enSoundSelection.ANY_DEVICE Or Me.SoundSelectionDownloadSuccess = enSoundSelection.LOGICDRIVE)) Then
                    Me.playSound(Me.SoundVariantDownloadSuccess)
                ElseIf (Not bSuccess And (Me.SoundSelectionDownloadFail = enSoundSelection.ANY_DEVICE Or Me.SoundSelectionDownloadFail = enSoundSelection.LOGICDRIVE)) Then
                    Me.playSound(Me.SoundVariantDownloadFail)
                End If
            Else
                If (bSuccess And Me.SoundSelectionDownloadSuccess = enSoundSelection.ANY_DEVICE) Then
                    Me.playSound(Me.SoundVariantDownloadSuccess)
                ElseIf (Not bSuccess And Me.SoundSelectionDownloadFail = enSoundSelection.ANY_DEVICE) Then
                    Me.playSound(Me.SoundVariantDownloadFail)
                End If
            End If
        End Sub

        ''' <summary>Play a sound defined by the parameter oSoundVariant</summary>
        ''' <param name="oSoundVariant">The sound to be played</param>
        Public Sub playSound(oSoundVariant As enSoundVariant)
            ' Every exception from playback is caught and ignored, so a sound problem cannot
            ' change the communication result. A variant not listed in the Select plays nothing.
            Try
                Select Case oSoundVariant
                    Case enSoundVariant.SystemSound_Asterics : My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Asterisk)
                    Case enSoundVariant.SystemSound_Beep : My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Beep)
                    Case enSoundVariant.SystemSound_Exclamation : My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Exclamation)
                    Case enSoundVariant.SystemSound_Hand : My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Hand)
                    Case enSoundVariant.SystemSound_Question : My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Question)

                    ' Background mode returns at once without waiting for the sound to finish, so
                    ' the caller is not held up.
                    Case enSoundVariant.Success1 : My.Computer.Audio.Play(My.Resources.sound_success1, AudioPlayMode.Background)
                    Case enSoundVariant.Success2 : My.Computer.Audio.Play(My.Resources.sound_success2, AudioPlayMode.Background)
                    Case enSoundVariant.Success3 : My.Computer.Audio.Play(My.Resources.sound_success3, AudioPlayMode.Background)

                    Case enSoundVariant.Error1 : My.Computer.Audio.Play(My.Resources.sound_error1, AudioPlayMode.Background)
                    Case enSoundVariant.Error2 : My.Computer.Audio.Play(My.Resources.sound_error2, AudioPlayMode.Background)
                    Case enSoundVariant.Error3 : My.Computer.Audio.Play(My.Resources.sound_error3, AudioPlayMode.Background)

                    Case enSoundVariant.Attention1 : My.Computer.Audio.Play(My.Resources.sound_attention1, AudioPlayMode.Background)
                    Case enSoundVariant.Attention2 : My.Computer.Audio.Play(My.Resources.sound_attention2, AudioPlayMode.Background)
                    Case enSoundVariant.Attention3 : My.Computer.Audio.Play(My.Resources.sound_attention3, AudioPlayMode.Background)

                    ' Unlike the resource sounds, Console.Beep plays synchronously and blocks the
                    ' calling thread for the length of the tone.
                    Case enSoundVariant.Console_Beep : Console.Beep()
                    ' Beeps at 2000 Hz for 100 ms instead of the default Console.Beep tone.
                    Case enSoundVariant.Console_Beep2 : Console.Beep(2000, 100)
                End Select
            Catch ex As Exception

            End Try

        End Sub

#End Region


#Region "clsControlboxFileHandler"

        Protected Function readAndGetConnectedControlboxVersionInfo(Optional ByRef strConfigVersion As String = "") As String
            ' Single-box form that reads only the first connected box.
            Return readAndGetConnectedControlboxVersionInfo(Me.FirstConnectedControlboxInfo, strConfigVersion)
        End Function

        Protected Function readAndGetConnectedControlboxVersionInfoAllConnectedControlboxList(Optional ByRef dictConfigVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            Return readAndGetConnectedControlboxVersionInfo(Me.ConnectedControlboxInfoList, dictConfigVersion)
        End Function

        Protected Function readAndGetConnectedControlboxVersionInfo(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConfigVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            Dim dictVersionInfo As New Dictionary(Of clsConnectedControlboxInfo, String)
            ' dictConfigVersion is always replaced by a new dictionary, so a dictionary passed in
            ' by the caller is swapped out rather than filled. Both dictionaries are keyed by the
            ' same box objects, and a box listed twice makes Add throw.
            dictConfigVersion = New Dictionary(Of clsConnectedControlboxInfo, String)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim strConfigVersion As String = ""
                ' Boxes are read one after another. The configuration version comes back ByRef per
                ' box and is stored beside that box's display text.
                Dim strCBVersionInfo As String = Me.readAndGetConnectedControlboxVersionInfo(oConnectedControlboxInfo, strConfigVersion)
                dictVersionInfo.Add(oConnectedControlboxInfo, strCBVersionInfo)
                dictConfigVersion.Add(oConnectedControlboxInfo, strConfigVersion)
            Next

            Return dictVersionInfo
        End Function

        ''' <summary>
        ''' Read version information of CB,
        ''' sets Displayed Control box name in Set Connected Controlbox Info and
        ''' returns required display text through configuration
        ''' </summary>
        ''' <param name="strConfigVersion">configuration version from the CB</param>
        ''' <returns>Display text is provided in configuration</returns>
        Private Function readAndGetConnectedControlboxVersionInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByRef strConfigVersion As String = "") As String
            'Read and Save information
            Dim strCBVersionInfo As String = ""

            ' Name and branding are stored on the box info first; the loop and the final display
            ' text both read from that same object.
            Me.readAndSetDisplayedControlboxNameToConnectedCBInfo(oConnectedControlboxInfo)

            'Implemented branding while updating CBInfo
            Me.readAndSetBranding(oConnectedControlboxInfo)

            Dim counter As Integer = 0

            ' Retries at most twice. An empty short info string, or one containing '?', triggers
            ' getVersionFromCB and increments counter. Trace: empty, fetch, counter 1, loop again;
            ' still empty, fetch, counter 2, loop ends without a further check. A usable string on
            ' any pass exits at once.
            Do
                strCBVersionInfo = oConnectedControlboxInfo.CBShortInfoDisplayString
                If (strCBVersionInfo.Trim() = "" Or strCBVersionInfo.Contains("?")) Then
                    Me.getVersionFromCB(oConnectedControlboxInfo)
                    counter += 1
                Else
                    Exit Do
                End If
            Loop While counter <= 1

            'Read required String from the Configuration for display

            Dim CBVersionInfo = Me.getConnectedControlboxVersionInfo(oConnectedControlboxInfo, strConfigVersion, False)

            ' The returned text comes from getConnectedControlboxVersionInfo. strConfigVersion is
            ' handed on to it, so the configuration version it writes reaches the caller.
            Return CBVersionInfo
        End Function

        Protected Function readBinaryImage(strPath As String) As enCommunicationErrors
            ' Starts as an empty array. If the read fails, EpromImage keeps its previous content
            ' and ERR_NOIMAGEFROMFILE is returned.
            Dim aImage(-1) As Byte
            If (clsFileTypes.readBinaryFromHDD(strPath, aImage) = False) Then
                Return enCommunicationErrors.ERR_NOIMAGEFROMFILE
            End If
            Me.EpromImage = aImage

            Return enCommunicationErrors.NONE
        End Function

        Protected Function saveBinaryImage(strPath As String) As enCommunicationErrors

            ' Writes whatever EpromImage currently holds, so an image must have been loaded or
            ' built beforehand.
            If (clsFileTypes.saveBinaryToHDD(strPath, Me.EpromImage, True) = False) Then
                Return enCommunicationErrors.ERR_CANTSAVEEPROMIMAGETOFILE
            End If

            Return enCommunicationErrors.NONE
        End Function

        Protected Function buildBinaryImageAndSave(strPath As String, oController As IPSCreator, oFirmwarePlatform As enFirmwarePlatform, oFirmware As clsFirmware) As enCommunicationErrors
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.NONE

            ' buildImage must succeed before anything touches the disk; otherwise its error is
            ' returned unchanged and no file is written.
            oCommunicationError = buildImage(oController, oFirmwarePlatform, oFirmware)
            If (oCommunicationError <> enCommunicationErrors.NONE) Then
                Return oCommunicationError
            End If

            ' saveBinaryImage writes EpromImage, so this step relies on the image state left by
            ' the build step.
            oCommunicationError = saveBinaryImage(strPath)
            Return oCommunicationError
        End Function

        Public Function readImageFilePSCMetadata(strPath As String, ByRef dictPSCMetadata As Dictionary(Of enMetadataType, String)) As enCommunicationErrors
            Return Me.XmlZipFileHandler.getPSCMetadataFromLPFFile(strPath, dictPSCMetadata)
        End Function

        Public Function readImageFileInfos(strPath As String, ByRef oParameterStructureType As enParameterStructureType, ByRef intControlboxID As Integer, ByRef strFWRevisionOfFile As String) As enCommunicationErrors
            ' Values this overload does not expose are passed as EnumDevice.NONE and -1 for the
            ' firmware ID. Literals passed ByRef are temporary copies, so anything the handler
            ' writes to them is dropped.
            Return Me.XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, EnumDevice.NONE, strFWRevisionOfFile, intControlboxID, -1)
        End Function

        Public Function readImageFileInfos(strPath As String, ByRef oParameterStructureType As enParameterStructureType, ByRef intControlboxID As Integer, ByRef intFWID As Integer) As enCommunicationErrors
            ' This form passes the revision string in empty and returns the numeric firmware ID
            ' instead.
            Return Me.XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, EnumDevice.NONE, "", intControlboxID, intFWID)
        End Function

        Public Function readImageFileInfos(strPath As String, ByRef oParameterStructureType As enParameterStructureType, ByRef oCBTypeOfFile As EnumDevice, ByRef strFWRevisionOfFile As String) As enCommunicationErrors
            ' Returns the device type and revision of the file. The control box and firmware IDs
            ' go in as -1 and are not returned.
            Return Me.XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, oCBTypeOfFile, strFWRevisionOfFile, -1, -1)
        End Function

        Public Function readImageFileInfos(strPath As String, ByRef oParameterStructureType As enParameterStructureType, ByRef oCBTypeOfFile As EnumDevice, ByRef strFWRevisionOfFile As String, ByRef intControlboxID As Integer, ByRef intFWID As Integer) As enCommunicationErrors
            ' Full form, in which every value the handler produces reaches the caller.
            Return Me.XmlZipFileHandler.readImageFileInfos(strPath, oParameterStructureType, oCBTypeOfFile, strFWRevisionOfFile, intControlboxID, intFWID)
        End Function

#End Region


#Region "Parameter/Image handling"

#Region "EEPROM from LPF file"
        Public Function loadEEPROMImageLPFFile(strPath As String) As enCommunicationErrors
            ' Plain load that checks neither branding nor device type.
            Return loadEEPROMImageLPFFile(strPath, False, False)
        End Function

        Public Function loadEEPROMImageLPFFile(strPath As String, bCheckBranding As Boolean, bCheckDeviceType As Boolean) As enCommunicationErrors
            Dim tmpEepromImage() As Byte = {}
            ' Loads into a temporary array, so EpromImage is replaced only when the handler
            ' reports NONE. On any error, the previous image stays in place.
            Dim oCommErr As enCommunicationErrors = Me.XmlZipFileHandler.loadEEPROMImageLPFFile(strPath, bCheckBranding, bCheckDeviceType, tmpEepromImage)
            If (oCommErr = enCommunicationErrors.NONE) Then
                Me.EpromImage = tmpEepromImage
            End If
            Return oCommErr
        End Function

        Public Function loadLPFImageFile(strPath As String, _
                                 oFileCheck As clsXmlZipFileHandler.enFileCheck, _
                                 bCheckBranding As Boolean, _
                                 bCheckDeviceType As Boolean) As enCommunicationErrors
            Dim tmpEepromImage() As Byte = {}
            ' Same as the overload above, with oFileCheck passed on to choose the file check the
            ' handler performs.
            Dim oCommErr As enCommunicationErrors = Me.XmlZipFileHandler.loadEEPROMImageLPFFile(strPath, oFileCheck, bCheckBranding, bCheckDeviceType, tmpEepromImage)
            If (oCommErr = enCommunicationErrors.NONE) Then
                Me.EpromImage = tmpEepromImage
            End If
            Return oCommErr
        End Function
#End Region


#End Region


#Region "Low Level Parameter (LLP) handling"

#Region "HST from LPT file"

        Public Function loadLPTParameterFile(strPath As String, ByRef sHSTouchParameter As String) As enCommunicationErrors
            ' Cleared first, so no value from the caller is passed into the handler.
            sHSTouchParameter = String.Empty

            ' Processes pending window messages before the file work. Queued events can run at
            ' this point, so code reached from here must tolerate being re-entered.
            System.Windows.Forms.Application.DoEvents()

            Return Me.XmlZipFileHandler.loadLPTParameterFile(strPath, sHSTouchParameter)

        End Function

        Public Function saveLPTParameterFile(strFilename As String, sHSTouchParameter As String) As enCommunicationErrors

            Return Me.XmlZipFileHandler.saveLPTParameterFile(strFilename, sHSTouchParameter)

        End Function


        '30.11.2015/5 do the same as for EPROM (a base function will be called that works with lists of Controlboxes)
        Protected Function uploadHSTouchParameter(ByRef sHSTouchParameter As String) As enCommunicationErrors
            ' Single-box form that reads the first connected box.
            Return uploadHSTouchParameter(Me.FirstConnectedControlboxInfo, sHSTouchParameter)
        End Function

        Protected Function uploadHSTouchParameterAllConnectedControlboxList(ByRef dictHSTouchParameter As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return uploadHSTouchParameter(Me.ConnectedControlboxInfoList, dictHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End Function

        Protected Function uploadHSTouchParameter(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictHSTouchParameter As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim oResult As enCommunicationErrors = enCommunicationErrors.NONE

            ' Both output dictionaries are replaced on every call. Every box gets an entry in
            ' dictHSTouchParameter, with an empty string for a failed read, while only failing
            ' boxes enter the error dictionary.
            dictHSTouchParameter = New Dictionary(Of clsConnectedControlboxInfo, String)
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim strHSTouchParameter As String = ""
                Dim oCommErr As enCommunicationErrors = Me.uploadHSTouchParameter(oConnectedControlboxInfo, strHSTouchParameter)
                dictHSTouchParameter.Add(oConnectedControlboxInfo, strHSTouchParameter)
                If (oCommErr <> enCommunicationErrors.NONE) Then
                    ' Keeps the last error seen, so with two failures the code of the second is
                    ' returned. Reading continues for the remaining boxes.
                    oResult = oCommErr
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oCommErr)
                End If
            Next

            Return oResult
        End Function

        Private Function uploadHSTouchParameter(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef sHSTouchParameter As String) As enCommunicationErrors
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.NONE

            'now get one block of 256 bytes
            Dim aByteElement(255) As Byte

            ' Read fills the 256-byte block, and a negative count means failure. The count is not
            ' used further, so any bytes not filled stay zero.
            If oConnectedControlboxInfo.Controlbox.Read(aByteElement, 0, aByteElement.Length) < 0 Then
                sHSTouchParameter = "" '30.05.2011 make sure this is empty
                oCommunicationError = enCommunicationErrors.ERR_CB_READING_LLP
                Return oCommunicationError
            End If

            ' The used size is taken from the content of the block as judged by HSTOUCH, not from
            ' the read count.
            Dim intBlockUsed As Integer = HSTOUCH.GetParameterImageSizeUsed(aByteElement) 'BIS4

            ' The array's upper bound is the count minus one, so the copy holds exactly
            ' intBlockUsed bytes: 40 used bytes give indices 0 to 39, and 0 gives an empty array.
            ' A count above 256 makes Array.Copy throw.
            Dim aByteElementCutted(intBlockUsed - 1) As Byte
            Array.Copy(aByteElement, aByteElementCutted, intBlockUsed)    'copy non free separated
            ' Only the used part is kept, so the string length follows the box's content rather
            ' than the block size.
            sHSTouchParameter = clsConvert.convertBytesToHexString(aByteElementCutted)

            Return oCommunicationError
        End Function


        Protected Function verifyHSTouchParameter(sHSTouchParameter As String) As enCommunicationErrors
            Return verifyHSTouchParameter(Me.FirstConnectedControlboxInfo, sHSTouchParameter)
        End Function

        Protected Function verifyHSTouchParameterAllConnectedControlboxList(sHSTouchParameter As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return verifyHSTouchParameter(Me.ConnectedControlboxInfoList, sHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End Function

        Protected Function verifyHSTouchParameter(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), sHSTouchParameter As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim oResult As enCommunicationErrors = enCommunicationErrors.NONE

            ' The error dictionary is replaced on every call. Every box is verified even after one
            ' fails, and the last error becomes the result.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim oCommErr As enCommunicationErrors = verifyHSTouchParameter(oConnectedControlboxInfo, sHSTouchParameter)
                If (oCommErr <> enCommunicationErrors.NONE) Then
                    oResult = oCommErr
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oCommErr)
                End If
            Next

            Return oResult
        End Function

        Private Function verifyHSTouchParameter(oConnectedControlboxInfo As clsConnectedControlboxInfo, sHSTouchParameter As String) As enCommunicationErrors
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.NONE
            Dim sUploadHSTouchParameter As String = ""

            ' Verification reads the parameters back with the same upload routine, so it sees only
            ' the trimmed used part.
            oCommunicationError = uploadHSTouchParameter(oConnectedControlboxInfo, sUploadHSTouchParameter)
            If (oCommunicationError = enCommunicationErrors.NONE) Then
                ' String.Compare is case-sensitive here, so the expected string must be in the
                ' form convertBytesToHexString produces and cover only the used bytes. A read
                ' failure returns the upload's error instead of ERR_VERIFY_HSTPARAM_FAILED.
                If (String.Compare(sHSTouchParameter, sUploadHSTouchParameter) = 0) Then
                    oCommunicationError = enCommunicationErrors.NONE
                Else
                    oCommunicationError = enCommunicationErrors.ERR_VERIFY_HSTPARAM_FAILED
                End If
            End If

            Return oCommunicationError
        End Function

        Protected Function downloadHSTouchParameter(sHSTouchParameter As String) As enCommunicationErrors
            Return downloadHSTouchParameter(Me.FirstConnectedControlboxInfo, sHSTouchParameter)
        End Function

        Protected Function downloadHSTouchParameterAllConnectedControlboxList(sHSTouchParameter As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return downloadHSTouchParameter(Me.ConnectedControlboxInfoList, sHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End Function

        Protected Function downloadHSTouchParameter(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), sHSTouchParameter As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim oResult As enCommunicationErrors = enCommunicationErrors.NONE

            ' The error dictionary is replaced on every call, and each box is written even after
            ' an earlier box fails.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim oCommErr As enCommunicationErrors = downloadHSTouchParameter(oConnectedControlboxInfo, sHSTouchParameter)
                If (oCommErr <> enCommunicationErrors.NONE) Then
                    oResult = oCommErr
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oCommErr)
                End If
            Next

            Return oResult
        End Function

        Private Function downloadHSTouchParameter(oConnectedControlboxInfo As clsConnectedControlboxInfo, sHSTouchParameter As String) As enCommunicationErrors
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.NONE

            'now set one block of 256 bytes
            Dim aByteList() As Byte = clsConvert.convertHexStringToBytes(sHSTouchParameter)

            ' The converted bytes are written in one call at whatever length the string yields. A
            ' negative return maps to ERR_DEVICE_PARAM_DOWNLOAD.
            If oConnectedControlboxInfo.Controlbox.Write(aByteList, 0, aByteList.Length) < 0 Then
                Return enCommunicationErrors.ERR_DEVICE_PARAM_DOWNLOAD
            End If

            Return enCommunicationErrors.NONE
        End Function

        Protected Function downloadAndVerifyHSTouchParameter(sHSTouchParameter As String) As enCommunicationErrors
            Return downloadAndVerifyHSTouchParameter(Me.FirstConnectedControlboxInfo, sHSTouchParameter)
        End Function

        Protected Function downloadAndVerifyHSTouchParameterAllConnectedControlboxList(sHSTouchParameter As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Return downloadAndVerifyHSTouchParameter(Me.ConnectedControlboxInfoList, sHSTouchParameter, dictConnectedControlboxInfoWithErrors)
        End Function

        Protected Function downloadAndVerifyHSTouchParameter(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), sHSTouchParameter As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim oResult As enCommunicationErrors = enCommunicationErrors.NONE

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                ' Each box is written and read back before the next box is touched.
                Dim oCommErr As enCommunicationErrors = downloadAndVerifyHSTouchParameter(oConnectedControlboxInfo, sHSTouchParameter)
                If (oCommErr <> enCommunicationErrors.NONE) Then
                    oResult = oCommErr
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oCommErr)
                End If
            Next

            Return oResult
        End Function

        Private Function downloadAndVerifyHSTouchParameter(oConnectedControlboxInfo As clsConnectedControlboxInfo, sHSTouchParameter As String) As enCommunicationErrors
            ' Verification runs only after a successful write. A write error is returned as it is,
            ' and no read-back takes place.
            Dim oCommunicationError As enCommunicationErrors = downloadHSTouchParameter(oConnectedControlboxInfo, sHSTouchParameter)
            If (oCommunicationError = enCommunicationErrors.NONE) Then
                oCommunicationError = verifyHSTouchParameter(oConnectedControlboxInfo, sHSTouchParameter)
            End If
            Return oCommunicationError
        End Function

#End Region


#Region "LLP from LLPar/LLParx file"

        Public Function loadAndParseLLPLogicLinkProductionParameterFile(strPath As String, ByRef oLogicLinkDefinition As LogicLinkLLParameterDefinition, ByRef lstLogicLinkParameter As List(Of LogicLinkProductionParameter)) As enCommunicationErrors
            ' Both the definition and the production parameter list come back ByRef from the
            ' handler.
            Return Me.XmlZipFileHandler.loadLLPLOGIClinkProductionParameter(strPath, oLogicLinkDefinition, lstLogicLinkParameter)
        End Function

        Public Function loadAndParseLLPLogicLinkParameterFile(strPath As String, ByRef oLogicLinkParameter As LogicLinkLLParameterDefinition) As enCommunicationErrors
            Return Me.XmlZipFileHandler.loadLLPLOGIClinkParameterFile(strPath, oLogicLinkParameter)

        End Function

        Public Function saveLLPLogicLinkParameterFile(strPath As String, oLogicLinkParameter As LogicLinkLLParameterDefinition) As enCommunicationErrors
            Return Me.XmlZipFileHandler.saveLLPLOGIClinkParameterFile(strPath, oLogicLinkParameter)
        End Function

        Protected Function checkLOGIClinkImageVersion(oLogicLinkLLParameterDefinition As LogicLinkLLParameterDefinition) As enCommunicationErrors
            Dim oCommErr As enCommunicationErrors = enCommunicationErrors.NONE

            ' Only the first connected box is compared, even when several boxes are connected.
            Dim oConnectedControlboxInfo As clsConnectedControlboxInfo = Me.FirstConnectedControlboxInfo()

            'Check if device type is the same. That means compare EPROM image parameter to Controlbox parameter
            Try

                ' Try converting and comparing the LLPar File ControlboxDeviceType with the CurrentConnectedControlboxType
                If oLogicLinkLLParameterDefinition.DeviceTypeEn <> oConnectedControlboxInfo.DeviceType Then
                    ' if convertion or comparation was unsuccessfull
                    oCommErr = enCommunicationErrors.ERR_CONTROLBOX_TYPES_DONT_MATCH
                End If

            Catch ex As Exception
                ' Any exception during the conversion or comparison, including one caused by a
                ' missing first box, is reported as a type mismatch.
                oCommErr = enCommunicationErrors.ERR_CONTROLBOX_TYPES_DONT_MATCH
            End Try

            'Check INI compatibility
            Try
                ' This check runs even after a type mismatch and overwrites the result. A type
                ' mismatch combined with a version mismatch returns ERR_INI_NOT_COMPATIBLE, and an
                ' exception here returns UNDEFINED, so the type error survives only when the
                ' versions agree. Versions are compared as exact, case-sensitive strings.
                If Not String.Equals(oLogicLinkLLParameterDefinition.Version.ToString(), oConnectedControlboxInfo.ComparableFormattedConfigRevision) Then
                    oCommErr = enCommunicationErrors.ERR_INI_NOT_COMPATIBLE
                End If
            Catch ex As Exception
                oCommErr = enCommunicationErrors.UNDEFINED
            End Try


            Return oCommErr
        End Function


        Protected Function uploadLOGIClinkParameter(oParameterType As LogicLink.EnumParameterLayer, lstParameterList As List(Of Integer), ByRef lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte()))) As enCommunicationErrors
            ' Single-box form; lstSingleParameterList comes back ByRef from the per-box routine.
            Return uploadLOGIClinkParameter(Me.FirstConnectedControlboxInfo, oParameterType, lstParameterList, lstSingleParameterList)
        End Function

#End Region

#End Region

    End Class


End Namespace
