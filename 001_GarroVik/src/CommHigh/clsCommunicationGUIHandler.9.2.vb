' Gives the GUI thread-coordinated access to connected control boxes: displayed-name reads and
' writes, firmware version and production data reads, a per-box ID and metadata summary, and
' validated writes of internal product info. Most public functions follow one pattern. They pass
' the caller's oCCThreadHandling to pauseCCThreadIfNecessary, take the shared padlock, and call
' the overload of the same name that has no thread-handling argument. After releasing the lock
' they call resumeCCThreadIfNecessary with Check4Alive. The summary and product-info routines
' instead wrap several device calls between setLongTermCommunication and
' releaseLongTermCommunication, making the inner calls with PAUSEANDRESUME or NONE.
Imports Garrovik.Communication
Imports Garrovik.ObjectData



Namespace CommHigh
    Partial Public Class clsCommunicationGUIHandler
        Inherits clsCommunicationBaseHandler
#Region "Members"
#End Region

#Region "Methods"
#Region "Control box information"
#Region "Control box displayed name"
        ''' <summary>
        ''' Read the current display name shown on the LCD of the connected control box
        ''' </summary>
        ''' <param name="oCCThreadHandling"></param>
        ''' <param name="dictDisplayedControlboxName">current displayed name of control box, key is CB identification Data</param>
        ''' <param name="lstConnectedControlboxInfoWithErrors">returns list off control boxes where reading control data failed</param>
        ''' <returns>success?</returns>
        ''' <remarks></remarks>
        Public Function readDisplayedControlboxNameAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByRef dictDisplayedControlboxName As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' Stays False only if the delegated call throws; otherwise the inner result replaces
            ' it.
            Dim bRet As Boolean = False

            ' The order is pause, then lock, then resume after the lock is released, so resume
            ' never runs while this thread still holds padlock.
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' The dictionary and the error list are ByRef here and in the inner call, so
                ' whatever the inner overload assigns or creates reaches the caller.
                bRet = readDisplayedControlboxNameAllConnectedControlboxList(dictDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRet
        End Function
        ''' <summary>
        ''' Same wrapper as the all-boxes variant, but limited to the boxes in
        ''' lstConnectedControlboxInfo.
        ''' </summary>
        Public Function readDisplayedControlboxName(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictDisplayedControlboxName As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Dim bRet As Boolean = False

            ' The same handling value governs both the pause here and the resume below, so one
            ' value decides both ends.
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Delegates with the explicit box list; the dictionary is filled per box and
                ' failed boxes go to the error list.
                bRet = readDisplayedControlboxName(lstConnectedControlboxInfo, dictDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRet
        End Function

        ''' <summary>
        ''' Write a customized control box name in the control box parametrization string
        ''' </summary>
        ''' <param name="strCustomControlboxName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function writeAndVerifyDisplayedControlboxName(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strCustomControlboxName As String) As Boolean
            ' Overwritten by the inner call's result.
            Dim bRet As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Single-box form: no box list and no error list, so it reports one overall
                ' success flag.
                bRet = writeAndVerifyDisplayedControlboxName(strCustomControlboxName)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRet
        End Function
        ''' <summary>
        ''' The control box name is a user input. IT allows cutomized names.
        ''' The name is displayed on the lcd of the display controller, Therefore, it can only display a fixed number of characters
        ''' </summary>
        ''' <param name="strDisplayedControlboxName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strDisplayedControlboxName As String, Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' Result of the all-boxes write-and-verify; false does not say which box failed, only
            ' the error list does.
            Dim bRet As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' lstConnectedControlboxInfoWithErrors is ByRef, so a list created by the inner
                ' call is returned even when the caller passed Nothing.
                bRet = writeAndVerifyDisplayedControlboxNameAllConnectedControlboxList(strDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRet
        End Function
        ''' <summary>
        ''' Write-and-verify for an explicit subset of boxes; same locking pattern as the other
        ''' wrappers.
        ''' </summary>
        Public Function writeAndVerifyDisplayedControlboxName(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal strDisplayedControlboxName As String, Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Dim bRet As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' The box list is passed as given; an empty list is handled by the inner overload.
                bRet = writeAndVerifyDisplayedControlboxName(lstConnectedControlboxInfo, strDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRet
        End Function

        ''' <summary>
        ''' Old version of funtion which wrote the name into the control box paramters without checking that this information was really stored and independ wether the information was changed or not
        ''' </summary>
        ''' <param name="strCustomControlboxName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function writeDisplayedControlboxName(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strCustomControlboxName As String) As Boolean
            ' Unlike the AndVerify wrappers, these write-only forms return whatever the unverified
            ' write reports.
            Dim bRet As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Inner single-box write without read-back, per the summary above.
                bRet = writeDisplayedControlboxName(strCustomControlboxName)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRet
        End Function
        ''' <summary>
        ''' Write-only counterpart of the all-boxes AndVerify wrapper; failures are reported through
        ''' the ByRef error list.
        ''' </summary>
        Public Function writeDisplayedControlboxNameAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strDisplayedControlboxName As String, Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Dim bRet As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                bRet = writeDisplayedControlboxNameAllConnectedControlboxList(strDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRet
        End Function
        ''' <summary>
        ''' Write-only form for an explicit box list.
        ''' </summary>
        Public Function writeDisplayedControlboxName(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal strDisplayedControlboxName As String, Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Dim bRet As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Delegates under padlock like every wrapper in this region.
                bRet = writeDisplayedControlboxName(lstConnectedControlboxInfo, strDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRet
        End Function
#End Region
#End Region

#Region "Products"
#Region "Meta data"
        ''' <summary>
        ''' Builds one summary per control box, keyed by box info. Which boxes are summarised, and
        ''' how, depends only on the device class of the first connected box.
        ''' </summary>
        Public Sub uploadControlboxIDDataSummary(ByVal oSessionData As ISessionData, ByVal bIsSoftwareActivated As Boolean, ByRef dictCBSummary As Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary))
            ' Starts at 0; the Dongle branch never changes it, so its summary always carries 0.
            Dim eErrorcode As enCommunicationErrors = 0
            Dim strIDData As String = ""

            ' Holds communication for the whole multi-read sequence; the inner calls still pass
            ' PAUSEANDRESUME, and the release at the end closes the bracket.
            setLongTermCommunication()

            ' Replaces any dictionary the caller passed in, so the result only ever holds entries
            ' from this call.
            dictCBSummary = New Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary)
            ' Mixed device classes are not split: every box in ConnectedControlboxInfoList is
            ' treated as a data recorder if the first one is.
            If FirstConnectedControlboxInfo.DeviceClassType = Communication.Communication.EnumDeviceClass.DataRecoder Then

                ' One summary per connected box; the strings are declared inside the loop so they
                ' start empty for each box.
                For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
                    Dim strFilename As String = ""
                    Dim strUserChanged As String = ""
                    Dim strDateChanged As String = ""
                    Dim strUserCreator As String = ""
                    Dim strDateCreator As String = ""

                    ' ID data for recorders is just a text label plus the network node
                    ' identification, not read from production data.
                    strIDData = "Network Serial: " & oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.NetworkNodeIdentification.ToString
                    Dim strParametrizationInfo As String = ""
                    ' Reset per box so an error from the previous box is not recorded against this
                    ' one.
                    eErrorcode = 0
                    ' Metadata is read only after the parametrization info read succeeds; on
                    ' failure the entry keeps error 0 with empty metadata strings.
                    If readParametrizationInfos(enCCThreadHandling.PAUSEANDRESUME, oConnectedControlboxInfo, strParametrizationInfo) Then
                        eErrorcode = uploadMetaData(enCCThreadHandling.PAUSEANDRESUME, oConnectedControlboxInfo,
                                        strDateCreator, strDateChanged, strUserCreator, strUserChanged, strFilename)
                    End If

                    ' Guards Add against a box that appears twice in the list (by the key's
                    ' equality), which would otherwise throw ArgumentException.
                    If Not dictCBSummary.ContainsKey(oConnectedControlboxInfo) Then
                        dictCBSummary.Add(oConnectedControlboxInfo, New SControlboxIDDataSummary(eErrorcode, strParametrizationInfo, strIDData,
                                          strDateCreator, strDateChanged, strUserCreator, strUserChanged, strFilename))
                    End If
                Next
            ElseIf FirstConnectedControlboxInfo.DeviceClassType = Communication.Communication.EnumDeviceClass.Dongle Then
                ' Dongle path: only the first connected box is summarised, and its metadata
                ' strings stay empty because no metadata read is made.
                Dim strDateCreator As String = ""
                Dim strDateChanged As String = ""
                Dim strUserCreator As String = ""
                Dim strUserChanged As String = ""
                Dim strFilename As String = ""

                Dim oControlbox As clsConnectedControlboxInfo = FirstConnectedControlboxInfo
                ' Production data is read only for sessions where IsLDMember is set; others get an
                ' empty ID string.
                If SessionData.IsLDMember Then
                    strIDData = readProductionDataHexString()
                Else
                    strIDData = ""
                End If

                Dim strParametrizationInfo As String = ""
                ' The success flag is ignored; strParametrizationInfo is stored with whatever the
                ' call left in it, empty if nothing was assigned.
                If Me.readParametrizationInfos(enCCThreadHandling.PAUSEANDRESUME, oControlbox, strParametrizationInfo) Then
                End If
                If Not dictCBSummary.ContainsKey(oControlbox) Then
                    dictCBSummary.Add(oControlbox, New SControlboxIDDataSummary(eErrorcode, strParametrizationInfo, strIDData,
                                              strFilename, strDateCreator, strDateChanged, strUserCreator, strUserChanged))
                End If

            Else
                ' Fallback for any other device class: the ID data is the parsed production date.
                strIDData = readIDDataParsed(enCCThreadHandling.PAUSEANDRESUME, enCBIDData.ProductionDate)

                ' A connected dongle takes priority over software activation; with neither, no
                ' entry is added and the dictionary stays empty.
                If Me.checkIsDongleConnected(enCCThreadHandling.PAUSEANDRESUME, False) Then
                    ' Old parametrizations have been stored in terms of the dongle
                    ' But now it is only a parameter which you fetch from a specific control box
                    If checkIsDongleDataValid() Then
                        ' Parametrization info and file name come from the dongle, not from a
                        ' control box.
                        Dim strParametrizationInfo As String = getConnectedDongleParametrizationInfos()
                        Dim strFilename As String = getConnectedDongleFileName()

                        ' The key is a new info object around a new ControlBox rather than a
                        ' connected box, so callers cannot look this entry up by an existing box.
                        dictCBSummary.Add(New clsConnectedControlboxInfo(New ControlBox(), oSessionData), New SControlboxIDDataSummary(0, strParametrizationInfo, strIDData, strFilename, "N/A", "", "N/A", ""))
                        eErrorcode = 0
                    Else
                        ' Invalid dongle data still yields exactly one entry, with -193 as error
                        ' code and "Invalid data" in the text fields, so the GUI has a row to
                        ' show.
                        dictCBSummary.Add(New clsConnectedControlboxInfo(New ControlBox(), oSessionData), New SControlboxIDDataSummary(-193, "Invalid data", strIDData, "Invalid data", "N/A", "", "N/A", ""))
                        eErrorcode = -193
                    End If
                ElseIf bIsSoftwareActivated Then
                    ' Software-activated path with no dongle: metadata comes from the first
                    ' connected control box.
                    Dim strUserCreator As String = ""
                    Dim strDateCreator As String = ""
                    Dim strUserChanged As String = ""
                    Dim strDateChanged As String = ""
                    Dim strFilename As String = ""

                    Dim strParametrizationInfo As String = ""
                    ' The empty Then branch means metadata is read only when the parametrization
                    ' read succeeds; otherwise eErrorcode stays 0.
                    If Not Me.readParametrizationInfos(enCCThreadHandling.PAUSEANDRESUME, strParametrizationInfo) Then
                    Else
                        eErrorcode = uploadMetaData(enCCThreadHandling.PAUSEANDRESUME, strFilename, strDateCreator, strDateChanged, strUserCreator, strUserChanged)
                    End If
                    ' Always adds exactly one entry in this branch, keyed by a fresh info object
                    ' like the dongle case.
                    dictCBSummary.Add(New clsConnectedControlboxInfo(New ControlBox(), oSessionData), New SControlboxIDDataSummary(eErrorcode, strParametrizationInfo, strIDData, strFilename, strDateCreator, strDateChanged, strUserCreator, strUserChanged))
                End If

            End If

            ' Ends the bracket opened by setLongTermCommunication; Check4Alive is the state handed
            ' back as in the wrappers.
            releaseLongTermCommunication(enConnectionState.Check4Alive)
        End Sub

        ''' <summary>
        ''' Reads metadata from one box and spreads it into the ByRef strings; the return value is
        ''' the error of the last read attempt.
        ''' </summary>
        Public Function uploadMetaData(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                         ByRef strFilename As String, ByRef strUserChanged As String, ByRef strDateChanged As String, ByRef strUserCreator As String, ByRef strDateCreator As String) As enCommunicationErrors
            ' Overwritten by the first read, so NONE is never returned without a read having run.
            Dim eErrorCode As enCommunicationErrors = enCommunicationErrors.NONE

            Dim lstMetadataElement As New List(Of clsMetadataElement)
            ' At most two attempts: stops after the first NONE, otherwise returns the second
            ' attempt's error.
            For i As Integer = 0 To 1
                ' The same list instance is passed to both attempts.
                eErrorCode = Me.readMetadata(oCCThreadHandling, oConnectedControlboxInfo, lstMetadataElement)

                If eErrorCode = enCommunicationErrors.NONE Then
                    Exit For
                End If
            Next

            ' Elements are read even if both attempts failed. Later elements of the same type
            ' overwrite earlier ones, unknown types are ignored, and strings with no matching
            ' element keep the caller's values.
            For Each oMetadataElement As clsMetadataElement In lstMetadataElement
                Select Case oMetadataElement.MetadataTypeEn
                    Case enMetadataType.FileName
                        strFilename = oMetadataElement.Value
                    Case enMetadataType.DateChanged
                        strUserChanged = oMetadataElement.Value
                    Case enMetadataType.UserChanged
                        strDateChanged = oMetadataElement.Value
                    Case enMetadataType.ProductNameCreator
                        strUserCreator = oMetadataElement.Value
                    Case enMetadataType.DateCreated
                        strDateCreator = oMetadataElement.Value
                End Select
            Next

            Return eErrorCode
        End Function
        ''' <summary>
        ''' Same two-attempt read and mapping as the overload above, but reads from the first
        ''' connected control box instead of a given one.
        ''' </summary>
        Public Function uploadMetaData(ByVal oCCThreadHandling As enCCThreadHandling, ByRef strFilename As String, ByRef strUserChanged As String, ByRef strDateChanged As String, ByRef strUserCreator As String, ByRef strDateCreator As String) As enCommunicationErrors
            Dim eErrorCode As enCommunicationErrors = enCommunicationErrors.NONE

            Dim lstMetadataElement As New List(Of clsMetadataElement)
            For i As Integer = 0 To 1
                ' No box argument; the target is chosen by readMetadataFirstConnectedControlbox.
                eErrorCode = Me.readMetadataFirstConnectedControlbox(oCCThreadHandling, lstMetadataElement)

                If eErrorCode = enCommunicationErrors.NONE Then
                    Exit For
                End If
            Next

            ' The same type-to-parameter mapping as the per-box overload, so both fill their
            ' outputs the same way.
            For Each oMetadataElement As clsMetadataElement In lstMetadataElement
                Select Case oMetadataElement.MetadataTypeEn
                    Case enMetadataType.FileName
                        strFilename = oMetadataElement.Value
                    Case enMetadataType.DateChanged
                        strUserChanged = oMetadataElement.Value
                    Case enMetadataType.UserChanged
                        strDateChanged = oMetadataElement.Value
                    Case enMetadataType.ProductNameCreator
                        strUserCreator = oMetadataElement.Value
                    Case enMetadataType.DateCreated
                        strDateCreator = oMetadataElement.Value
                End Select
            Next

            Return eErrorCode
        End Function

#End Region
#End Region

#Region "Set firmware"
        ''' <summary>
        ''' Read the user readable firmware version form the controlbox. The version number is the whole version number not only the ID/FW parts of it
        ''' ID/FW parts are accessed later with IDFWVersion.Split()
        ''' </summary>
        ''' <param name="oFWVersion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function readIDFWVersion(ByVal oCCThreadHandling As enCCThreadHandling, ByRef oFWVersion As Version) As Boolean
            ' Returns the inner result; oFWVersion is ByRef, so the version reaches the caller.
            Dim bRet As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Inner call without thread handling, run under padlock.
                bRet = readIDFWVersion(oFWVersion)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRet
        End Function
        ''' <summary>
        ''' Here lstConnectedControlboxInfoWithErrors is ByVal. The inner call can add to a list the
        ''' caller supplies, but a list it creates when Nothing is passed is not returned.
        ''' </summary>
        Public Function readIDFWVersionAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByRef dictVersionInfo As Dictionary(Of clsConnectedControlboxInfo, Version), Optional lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Dim bRet As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Fills dictVersionInfo (ByRef) with one version per box that was read.
                bRet = readIDFWVersionAllConnectedControlboxList(dictVersionInfo, lstConnectedControlboxInfoWithErrors)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRet
        End Function
        ''' <summary>
        ''' Explicit-list form; the error list is ByVal here too, so the caller must pass a list to
        ''' see failures.
        ''' </summary>
        Public Function readIDFWVersion(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictVersionInfo As Dictionary(Of clsConnectedControlboxInfo, Version), Optional lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            Dim bRet As Boolean = False

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Delegates under padlock with the given box list.
                bRet = readIDFWVersion(lstConnectedControlboxInfo, dictVersionInfo, lstConnectedControlboxInfoWithErrors)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bRet
        End Function
#End Region

#Region "Read control box data (CBData)"
        ''' <summary>
        ''' Returns the inner string, or "" if the inner call throws before assignment.
        ''' </summary>
        Public Function readProductionDataHexString(ByVal oCCThreadHandling As enCCThreadHandling) As String
            Dim strRet As String = ""

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Same name without arguments: the inner single-box read.
                strRet = readProductionDataHexString()
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return strRet
        End Function
        ''' <summary>
        ''' Pauses before declaring the result; the dictionary comes only from the inner call and
        ''' has no default.
        ''' </summary>
        Public Function readProductionDataHexStringAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling) As Dictionary(Of clsConnectedControlboxInfo, String)
            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim dictRet As Dictionary(Of clsConnectedControlboxInfo, String)
            SyncLock padlock
                ' The inner call creates the dictionary, keyed by box info.
                dictRet = readProductionDataHexStringAllConnectedControlboxList()
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return dictRet
        End Function
        ''' <summary>
        ''' Same as the all-boxes form, restricted to lstConnectedControlboxInfo.
        ''' </summary>
        Public Function readProductionDataHexString(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, String)
            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim dictRet As Dictionary(Of clsConnectedControlboxInfo, String)
            SyncLock padlock
                dictRet = readProductionDataHexString(lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return dictRet
        End Function

        ''' <summary>
        ''' Parsed counterpart of the hex read; same lock and resume pattern.
        ''' </summary>
        Public Function readIDProductionDataParsed(ByVal oCCThreadHandling As enCCThreadHandling) As String
            Dim strRet As String = ""

            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock padlock
                ' Inner parsed read for the single-box case.
                strRet = readIDProductionDataParsed()
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return strRet
        End Function
        ''' <summary>
        ''' All-boxes parsed read; returns the inner dictionary unchanged.
        ''' </summary>
        Public Function readIDProductionDataParsedAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling) As Dictionary(Of clsConnectedControlboxInfo, String)
            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim dictRet As Dictionary(Of clsConnectedControlboxInfo, String)
            SyncLock padlock
                dictRet = readIDProductionDataParsedAllConnectedControlboxList()
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return dictRet
        End Function
        ''' <summary>
        ''' Explicit-list parsed read.
        ''' </summary>
        Public Function readIDProductionDataParsed(ByVal oCCThreadHandling As enCCThreadHandling, ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As Dictionary(Of clsConnectedControlboxInfo, String)
            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim dictRet As Dictionary(Of clsConnectedControlboxInfo, String)
            SyncLock padlock
                dictRet = readIDProductionDataParsed(lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return dictRet
        End Function
#End Region

#Region "Disable output during input detection"
        ''' <summary>
        ''' Unlike the wrappers, this uses the handling value to decide whether to open and close
        ''' long-term communication itself. PAUSE only opens it and RESUME only closes it, so a
        ''' caller can hold communication across several calls.
        ''' </summary>
        Public Overloads Function writeInternalProductInfo(ByVal strProductInfo As String, Optional ByVal oCCThreadHandling As enCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME) As enCommunicationErrors
            Dim eErrorCode As enCommunicationErrors = 0
            ' The operator is Or, not OrElse, so both comparisons are evaluated; the result is the
            ' same for these simple checks.
            If oCCThreadHandling = enCCThreadHandling.PAUSE Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then
                setLongTermCommunication()
            End If

            ' Passes NONE because communication is already held here or by the caller; pausing
            ' again inside would be redundant.
            eErrorCode = writeInternalProductInfo(enCCThreadHandling.NONE, strProductInfo)
            ' Follow-up steps run only when the write returned 0; a failed write leaves the box as
            ' it was and plays no sound.
            If eErrorCode = 0 Then
                ' Resets the displayed name to an empty string after a product-info change; its
                ' success flag is not checked.
                writeAndVerifyDisplayedControlboxName(enCCThreadHandling.NONE, "")
                reinitCB(enCCThreadHandling.NONE)
                ' eErrorCode is always 0 at this point, so this overload only ever plays the
                ' success sound.
                playSound(eErrorCode)
            End If
            If oCCThreadHandling = enCCThreadHandling.RESUME Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then
                releaseLongTermCommunication(enConnectionState.Check4Alive)
            End If

            Return eErrorCode
        End Function
        ''' <summary>
        ''' Checks every hex field of the struct before any device communication; any parse failure
        ''' returns UserInput without opening long-term communication.
        ''' </summary>
        Public Overloads Function writeInternalProductInfo(ByVal oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors
            Dim eErrorCode As enCommunicationErrors = 0

            ' -1 marks "no enum name matched", which triggers the hex fallback below.
            Dim nProductType As Integer = -1
            If True Then
                Try
                    ' First accepts the text as an enum member name, compared case-insensitively,
                    ' so a name typed in any case selects that member's value.
                    For Each eEnumval As enInternalProductType In [Enum].GetValues(GetType(enInternalProductType))
                        If [Enum].GetName(GetType(enInternalProductType), eEnumval).ToLower = oInternalProductInfo.InternalProductTypeHex.ToLower Then
                            nProductType = eEnumval
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    nProductType = -1
                End Try
                ' Hex fallback: "1A" becomes Val("&H1A") = 26. Val returns 0 for text that does
                ' not start with hex digits instead of throwing, so the Catch fires only when the
                ' conversion itself raises.
                If nProductType < 0 Then
                    Try
                        nProductType = CInt(Val("&H" & oInternalProductInfo.InternalProductTypeHex))
                    Catch ex As Exception
                        eErrorCode = enCommunicationErrors.UserInput
                    End Try
                End If
                Dim nPCBRevision As Integer
                Try
                    ' Each remaining field is parsed the same way. A failure sets UserInput but
                    ' parsing continues, so eErrorCode only records that some field failed.
                    nPCBRevision = CInt(Val("&H" & oInternalProductInfo.PCBRevisionHex))
                Catch ex As Exception
                    eErrorCode = enCommunicationErrors.UserInput
                End Try
                ' The write below sends oInternalProductInfo itself, so these parsed integers only
                ' serve as a check that the fields convert.
                Dim nUnusedData As Integer
                Try
                    nUnusedData = CInt(Val("&H" & oInternalProductInfo.UnusedDataHex))
                Catch ex As Exception
                    eErrorCode = enCommunicationErrors.UserInput
                End Try
                Dim nMFChannels As Integer
                Try
                    nMFChannels = CInt(Val("&H" & oInternalProductInfo.MFChannelsHex))
                Catch ex As Exception
                    eErrorCode = enCommunicationErrors.UserInput
                End Try
                Dim nPWMChannels As Integer
                Try
                    nPWMChannels = CInt(Val("&H" & oInternalProductInfo.PWMChannelsHex))
                Catch ex As Exception
                    eErrorCode = enCommunicationErrors.UserInput
                End Try
                Dim nProductVariant As Integer
                Try
                    nProductVariant = CInt(Val("&H" & oInternalProductInfo.ProductVariantHex))
                Catch ex As Exception
                    eErrorCode = enCommunicationErrors.UserInput
                End Try
                Dim nReservedData As Integer
                Try
                    ' Last field checked; any earlier failure has already set UserInput.
                    nReservedData = CInt(Val("&H" & oInternalProductInfo.ReservedDataHex))
                Catch ex As Exception
                    eErrorCode = enCommunicationErrors.UserInput
                End Try
            End If


            ' Device access happens only when every field converted; otherwise UserInput is
            ' returned without touching the box.
            If eErrorCode = 0 Then
                ' This overload always opens and closes long-term communication itself; there is
                ' no thread-handling parameter.
                setLongTermCommunication()

                ' NONE again, because long-term communication is held for the duration of this
                ' block.
                eErrorCode = writeInternalProductInfo(enCCThreadHandling.NONE, oInternalProductInfo)
                If eErrorCode = 0 Then
                    ' Same follow-up as the string overload: clear the displayed name, then
                    ' reinitialise the box; neither result is checked.
                    writeAndVerifyDisplayedControlboxName(enCCThreadHandling.NONE, "")
                    reinitCB(enCCThreadHandling.NONE)
                End If
                ' Plays a sound for success and for failure alike, unlike the string overload,
                ' which plays only on success.
                playSound(eErrorCode)
                ' Always released once opened here, including after a failed write.
                releaseLongTermCommunication(enConnectionState.Check4Alive)
            End If

            Return eErrorCode
        End Function
#End Region
#End Region
    End Class
End Namespace
