' Gathers identification summaries for connected controlboxes and reads or writes their production
' data, internal product info, metadata and IU characteristic table. Most public wrappers follow
' one pattern: pause the background thread as oCCThreadHandling asks, call the base-class or inner
' overload while holding the shared padlock, then resume with a Check4Alive state. Methods that
' chain several device calls work differently. They open long-term communication once, pass
' enCCThreadHandling.NONE to each inner call so nothing is paused and resumed per step, and
' release the session at the end. Results come back as enCommunicationErrors codes, with data
' returned through ByRef arguments or dictionaries keyed by clsConnectedControlboxInfo.
Option Strict On
Option Explicit On
Option Infer On

Imports GarroVik.Communication
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.BaseHandler
Imports GarroVik.Communication.Diag
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.GroupHandler
Imports GarroVik.Communication.Enums
Imports GarroVik.Exceptions
Imports GarroVik.ObjectData

Namespace CommHigh

    Partial Public NotInheritable Class clsCommunicationGUIHandler
        Inherits clsCommunicationBaseHandler

        ''' <summary>
        ''' Builds a new summary dictionary and picks the collection path from the device class of
        ''' the first connected controlbox. BMS and LD walk every entry of
        ''' ConnectedControlboxInfoList, and LOGICDONGLE handles only the first entry. Any other
        ''' class reads from the first controlbox and adds at most one entry, under a newly created
        ''' key.
        ''' </summary>
        Public Overloads Sub uploadControlboxIDDataSummary(oSessionData As ISessionData, _
                                                  bIsSoftwareActivated As Boolean, _
                                                  ByRef dictCBSummary As Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary))

            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK
            ' Shared by all branches. BMS overwrites it per controlbox, LOGICDONGLE and the
            ' fallback branch set it once, and the LD branch passes it on still empty.
            Dim strTypePlateString As String = ""
            ' Opens one long-term session for all reads below; every branch falls through to the
            ' matching releaseLongTermCommunication at the end.
            setLongTermCommunication()
            ' The ByRef dictionary is always replaced, so anything the caller passed in is
            ' dropped. It comes back empty when the fallback branch finds no dongle and the
            ' software is not activated.
            dictCBSummary = New Dictionary(Of clsConnectedControlboxInfo, SControlboxIDDataSummary)
            If FirstConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.BMS Then

                For Each oCCInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
                    Dim strParamFileNameCurrBMS As String = ""
                    Dim strParamFileNameConfigCurrBMS As String = ""
                    Dim strParamFileNameBackupCurrBMS As String = ""
                    Dim strParamFileNameControlboxCurrBMS As String = ""
                    Dim strBMSStatus As String = ""
                    ' Reset per controlbox so an error from the previous entry is not stored in
                    ' this entry's summary.
                    oCommunicationError = enCommunicationErrors.OK

                    ' For example, node identification 12 gives the type-plate text "Network
                    ' Serial: 12".
                    strTypePlateString = "Network Serial: " & oCCInfo.Controlbox.ControlboxVersionInfo.NetworkNodeIdentification.ToString

                    Dim strParameterParsedBMSInfo As String = ""
                    ' Metadata is uploaded only when the parametrization info was read. Otherwise
                    ' the status and file-name fields stay empty and the stored error stays OK.
                    If readParametrizationInfos(enCCThreadHandling.PAUSEANDRESUME, oCCInfo, strParameterParsedBMSInfo) Then
                        oCommunicationError = uploadMetaData(enCCThreadHandling.PAUSEANDRESUME, oCCInfo, strBMSStatus, strParamFileNameCurrBMS, strParamFileNameConfigCurrBMS, _
                                                             strParamFileNameBackupCurrBMS, strParamFileNameControlboxCurrBMS)
                    End If

                    ' A controlbox already present as a key, by the dictionary's equality for
                    ' clsConnectedControlboxInfo, keeps its first summary and is not added again.
                    If Not dictCBSummary.ContainsKey(oCCInfo) Then
                        dictCBSummary.Add(oCCInfo, New SControlboxIDDataSummary(oCommunicationError, strParameterParsedBMSInfo, strTypePlateString, strBMSStatus, strParamFileNameCurrBMS, strParamFileNameConfigCurrBMS, strParamFileNameBackupCurrBMS, strParamFileNameControlboxCurrBMS))
                    End If

                Next

            ElseIf FirstConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.LD Then
                For Each oCCInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
                    ' "-" is the placeholder for each file-name field, none of which this branch
                    ' fills in.
                    Dim strParamFileNameCurrLD As String = "-"
                    Dim strParamFileNameConfigCurrLD As String = "-"
                    Dim strParamFileNameBackupCurrLD As String = "-"
                    Dim strParamFileNameControlboxCurrLD As String = "-"
                    Dim strParamFileNameLocalCurrLD As String = "-"
                    Dim strParameterParsedLDInfo As String = ""

                    ' The connect pauses the thread, so the read below uses NONE and does not
                    ' pause again. The read's Boolean result is ignored: a summary is added even
                    ' when it fails, carrying whatever text strParameterParsedLDInfo holds and the
                    ' initial OK code.
                    connectControlbox(enCCThreadHandling.PAUSE, oCCInfo)

                    readParametrizationInfos(enCCThreadHandling.NONE, oCCInfo, strParameterParsedLDInfo)

                    If Not dictCBSummary.ContainsKey(oCCInfo) Then
                        dictCBSummary.Add(oCCInfo, New SControlboxIDDataSummary(oCommunicationError, strParameterParsedLDInfo, strTypePlateString, strParamFileNameLocalCurrLD, strParamFileNameCurrLD, strParamFileNameConfigCurrLD, strParamFileNameBackupCurrLD, strParamFileNameControlboxCurrLD))
                    End If

                Next

            ElseIf FirstConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.LOGICDONGLE Then

                ' Dongle detail fields are never filled on this path, so the summary carries empty
                ' strings for them.
                Dim strDongleParamInfo As String = ""
                Dim strDongleParamFilename As String = ""
                Dim strDonglValidity As String = ""
                Dim strDongleStatus As String = ""
                Dim strDongleSerial As String = ""

                Dim oCCInfo As clsConnectedControlboxInfo = FirstConnectedControlboxInfo


                ' The type-plate text comes from the production data only for LD members, and the
                ' read's return code is not checked. Otherwise the text stays empty.
                If SessionData.IsLDMember Then
                    readProductionData(FirstConnectedControlboxInfo, strTypePlateString, False)


                Else
                    strTypePlateString = ""
                End If


                Dim strParameterParsedDongleInfo As String = ""
                ' As in the LD branch, the read's Boolean result is ignored and the summary is
                ' stored with the code still OK.
                readParametrizationInfos(enCCThreadHandling.PAUSEANDRESUME, oCCInfo, strParameterParsedDongleInfo)

                If Not dictCBSummary.ContainsKey(oCCInfo) Then
                    dictCBSummary.Add(oCCInfo, New SControlboxIDDataSummary(oCommunicationError, strParameterParsedDongleInfo, strTypePlateString, strDongleSerial, strDongleParamInfo, strDongleParamFilename, strDonglValidity, strDongleStatus))
                End If

            Else 'D-TOOL, LD_OLD, SimpleBoot-PTool
                ' Fallback for every other device class: the parsed serial number becomes the
                ' type-plate text of whichever summary is added below.
                strTypePlateString = readIDDataParsed(enCCThreadHandling.PAUSEANDRESUME, ECBIDData.SERIALNUMBER)

                ' A connected dongle takes priority over the controlbox's own parametrization. The
                ' key is a new clsConnectedControlboxInfo wrapping an empty ControlBox, so it
                ' matches no entry of ConnectedControlboxInfoList.
                If Me.checkIsDongleConnected(enCCThreadHandling.PAUSEANDRESUME, False) Then
                    'If LogicDongle is connected ...
                    If FirstConnectedControlboxInfo.ConnectedDongle.IsValid Then
                        ' Both dongle values come from the dongle recorded on the first connected
                        ' controlbox.
                        Dim dongleInfo As String = FirstConnectedControlboxInfo.getConnectedDongleParametrizationInfos()
                        Dim dongleFilename As String = FirstConnectedControlboxInfo.getConnectedDongleFileName
                        dictCBSummary.Add(New clsConnectedControlboxInfo(New ControlBox(), oSessionData), New SControlboxIDDataSummary(enCommunicationErrors.OK, dongleInfo, strTypePlateString, dongleFilename, "N/A", "", "N/A", ""))
                        oCommunicationError = enCommunicationErrors.OK
                    Else
                        ' An invalid dongle still produces a summary, with "Invalid data" texts
                        ' and ERROR_DONGLE_DATA_INVALID as its code.
                        dictCBSummary.Add(New clsConnectedControlboxInfo(New ControlBox(), oSessionData), New SControlboxIDDataSummary(enCommunicationErrors.ERROR_DONGLE_DATA_INVALID, "Invalid data", strTypePlateString, "Invalid data", "N/A", "", "N/A", ""))
                        oCommunicationError = enCommunicationErrors.ERROR_DONGLE_DATA_INVALID
                    End If
                Else 'when no dongle is connected
                    ' Without a dongle, a summary is added only when the software is activated.
                    If bIsSoftwareActivated Then
                        Dim strParamFileNameCurr As String = ""
                        Dim strParamFileNameConfig As String = ""
                        Dim strParamFileNameBackup As String = ""
                        Dim strParamFileNameControlbox As String = ""
                        Dim strACStatus As String = ""

                        Dim strParameterParsedCBInfo As String = ""
                        ' Metadata is uploaded only if the parametrization read succeeds. The
                        ' upload uses the overload that reads from the first connected controlbox.
                        If readParametrizationInfos(enCCThreadHandling.PAUSEANDRESUME, strParameterParsedCBInfo) Then
                            oCommunicationError = uploadMetaData(enCCThreadHandling.PAUSEANDRESUME, strACStatus, strParamFileNameCurr, strParamFileNameConfig, strParamFileNameBackup, _
                                                             strParamFileNameControlbox)
                        End If


                        dictCBSummary.Add(New clsConnectedControlboxInfo(New ControlBox(), oSessionData), New SControlboxIDDataSummary(oCommunicationError, strParameterParsedCBInfo, strTypePlateString, strACStatus, strParamFileNameCurr, strParamFileNameConfig, strParamFileNameBackup, strParamFileNameControlbox))
                    End If

                End If
            End If

            ' Ends the long-term session opened at the start and leaves the connection in the
            ' Check4Alive state.
            releaseLongTermCommunication(enConnectionState.Check4Alive)
        End Sub


        ''' <summary>
        ''' Reads the metadata list of the given controlbox and copies each recognised element into
        ''' the ByRef field for its metadata type, then returns the code of the last read attempt.
        ''' </summary>
        Public Overloads Function uploadMetaData(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                 ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                  ByRef strFilename As String, ByRef strUserChanged As String, ByRef strDateChanged As String, _
                                                  ByRef strUserCreator As String, ByRef strDateCreator As String) As enCommunicationErrors

            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK
            Dim lstMetadata As New List(Of clsMetadataElement)
            ' Two attempts at most, i = 0 and i = 1. An OK on the first exits the loop. If both
            ' fail, the second error is returned, and whatever lstMetadata holds afterwards is
            ' still mapped below.
            For i = 0 To 1
                oCommunicationError = readMetadata(oCCThreadHandling, oConnectedControlboxInfo, lstMetadata)
                If (oCommunicationError = enCommunicationErrors.OK) Then Exit For
            Next

            ' A field whose metadata type is absent keeps the value the caller passed in, and
            ' unknown types are ignored. If a type appears twice, the later element overwrites the
            ' earlier one.
            For Each oMetadata As clsMetadataElement In lstMetadata
                Select Case oMetadata.MetadataTypeEn
                    Case enMetadataType.PARAMFILE : strFilename = oMetadata.Value
                    Case enMetadataType.[USER] : strUserChanged = oMetadata.Value
                    Case enMetadataType.DATETIMEOFCHANGE : strDateChanged = oMetadata.Value
                    Case enMetadataType.ORIGINATOR : strUserCreator = oMetadata.Value
                    Case enMetadataType.CREATIONDATE : strDateCreator = oMetadata.Value
                End Select
            Next

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Same two-attempt read and field mapping as the overload above, but the metadata comes
        ''' from the first connected controlbox.
        ''' </summary>
        Public Overloads Function uploadMetaData(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                       ByRef strFilename As String, ByRef strUserChanged As String, ByRef strDateChanged As String, _
                                                       ByRef strUserCreator As String, ByRef strDateCreator As String) As enCommunicationErrors

            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK
            Dim lstMetadata As New List(Of clsMetadataElement)
            For i = 0 To 1
                oCommunicationError = readMetadataFirstConnectedControlbox(oCCThreadHandling, lstMetadata)
                If (oCommunicationError = enCommunicationErrors.OK) Then Exit For
            Next

            For Each oMetadata As clsMetadataElement In lstMetadata
                Select Case oMetadata.MetadataTypeEn
                    Case enMetadataType.PARAMFILE : strFilename = oMetadata.Value
                    Case enMetadataType.[USER] : strUserChanged = oMetadata.Value
                    Case enMetadataType.DATETIMEOFCHANGE : strDateChanged = oMetadata.Value
                    Case enMetadataType.ORIGINATOR : strUserCreator = oMetadata.Value
                    Case enMetadataType.CREATIONDATE : strDateCreator = oMetadata.Value
                End Select
            Next

            Return oCommunicationError
        End Function

#Region "ID Firmware Version"
        ''' <summary>
        ''' The pause happens before the padlock is taken and the resume after it is released, so
        ''' the lock covers only the device exchange. The base-class success flag is returned
        ''' unchanged.
        ''' </summary>
        Public Overloads Function readIDFWVersion(ByVal oCCThreadHandling As enCCThreadHandling, ByRef oFWVersion As Version) As Boolean
            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim bResult As Boolean = False

            SyncLock Me.padlock
                bResult = MyBase.readIDFWVersion(FirstConnectedControlboxInfo, oFWVersion)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return bResult
        End Function
#End Region

#Region "ID Firmware Version for all connected ControlBoxes"
        ''' <summary>
        ''' Both optional lists are forwarded unchanged, Nothing included, so the inner overload
        ''' decides what a missing list means.
        ''' </summary>
        Public Overloads Function readIDFWVersionAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByRef dictVersionInfo As Dictionary(Of clsConnectedControlboxInfo, Version), Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

            pauseCCThreadIfNecessary(oCCThreadHandling)
            Dim bResult As Boolean = False
            SyncLock Me.padlock
                bResult = readIDFWVersionAllConnectedControlboxList(dictVersionInfo, lstConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return bResult
        End Function
#End Region

#Region "ID Production Data (Serial No., Material No., Part No, etc..)"
        ''' <summary>
        ''' Writes sHexString, unchanged, as production data to the first connected controlbox only.
        ''' </summary>
        Public Overloads Function writeProductionData(ByVal oCCThreadHandling As enCCThreadHandling, ByVal sHexString As String) As enCommunicationErrors
            Dim oCommError As enCommunicationErrors = enCommunicationErrors.OK
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock Me.padlock
                oCommError = MyBase.writeProductionData(FirstConnectedControlboxInfo, sHexString)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return oCommError
        End Function

        ''' <summary>
        ''' Returns the per-controlbox error dictionary built by the inner overload; the optional
        ''' list is passed through as given.
        ''' </summary>
        Public Overloads Function writeProductionDataAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByVal sHexString As String, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            Dim Result As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock Me.padlock
                Result = writeProductionDataAllConnectedControlboxList(sHexString, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return Result
        End Function

        Public Overloads Function readProductionData(ByVal oCCThreadHandling As enCCThreadHandling, ByRef strProductionData As String) As enCommunicationErrors
            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK
            ' Cleared before the read so the caller does not get back its own earlier text if the
            ' inner call leaves the argument untouched.
            strProductionData = ""
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock Me.padlock
                oCommunicationError = readProductionData(FirstConnectedControlboxInfo, strProductionData, False)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommunicationError
        End Function

        Public Overloads Function readProductionDataAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByRef dictProductionData As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK
            ' A new dictionary is created for the inner overload to fill, so the caller's earlier
            ' contents are dropped.
            dictProductionData = New Dictionary(Of clsConnectedControlboxInfo, String)

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Me.padlock
                oCommunicationError = readProductionDataAllConnectedControlboxList(dictProductionData, False, Nothing, lstConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' The parsed production text is the return value, and the type-plate serial comes back
        ''' through sTypePlateSerial. The remaining inner arguments are fixed to an empty string and
        ''' False.
        ''' </summary>
        Public Overloads Function readIDProductionDataParsed(ByVal oCCThreadHandling As enCCThreadHandling, ByRef sTypePlateSerial As String) As String
            Dim strResult As String = ""
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock Me.padlock
                strResult = readIDProductionDataParsed(FirstConnectedControlboxInfo, sTypePlateSerial, "", False)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return strResult
        End Function

        Public Overloads Function readIDProductionDataParsedAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
            Dim Result As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing
            pauseCCThreadIfNecessary(oCCThreadHandling)
            SyncLock Me.padlock
                Result = MyBase.readIDProductionDataParsedAllConnectedControlboxList(False, lstConnectedControlboxInfo)
            End SyncLock
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            Return Result
        End Function
#End Region

#Region "Product Info"
        ''' <summary>
        ''' Writes the product info text. On success it also writes an empty displayed controlbox
        ''' name, reinitialises the controlbox and plays the result sound. This overload brackets
        ''' the work with long-term communication instead of a pause: PAUSE and PAUSEANDRESUME open
        ''' the session, RESUME and PAUSEANDRESUME release it. That lets a caller spread one session
        ''' over two calls; NONE does neither.
        ''' </summary>
        Public Overloads Function writeInternalProductInfo(ByVal strProductInfo As String, Optional ByVal oCCThreadHandling As enCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME) As enCommunicationErrors
            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            If oCCThreadHandling = enCCThreadHandling.PAUSE Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then setLongTermCommunication()

            ' NONE, because the long-term session above already covers this write.
            oCommunicationError = writeInternalProductInfo(enCCThreadHandling.NONE, strProductInfo)

            'Type Plate Serial Number Writing & Verification
            If oCommunicationError = enCommunicationErrors.OK Then
                ' The results of the name write and the reinit are ignored; only the product-info
                ' write result is returned.
                writeAndVerifyDisplayedControlboxName(enCCThreadHandling.NONE, "")
                reinitCB(enCCThreadHandling.NONE)

                ' The sound is played only on success here, whereas the structured overload plays
                ' it for any write result.
                playSound(oCommunicationError)
            End If

            If oCCThreadHandling = enCCThreadHandling.RESUME Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then releaseLongTermCommunication(enConnectionState.Check4Alive)

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Validates the hex fields of oInternalProductInfo before anything is sent. The device is
        ''' contacted, inside its own long-term session, only if the code is still OK after all
        ''' checks.
        ''' </summary>
        Public Overloads Function writeInternalProductInfo(ByVal oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors
            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            Dim iResult As Integer = 1
            Dim iRelCnt As Integer = -1
            Dim iVal As Integer
            Dim iPCBRev As Integer
            Dim iMbCnt As Integer
            Dim iSwVer As Integer
            Dim iCompVer As Integer
            Dim iReserv As Integer

            If iResult <> 0 Then
                Try
                    ' First matches the product-type text, case-insensitively, against the names
                    ' of EInternalProductType. On a match iRelCnt takes the enum's numeric value
                    ' and the search stops; an exception during the search resets iRelCnt to -1.
                    For Each oEnum As EInternalProductType In [Enum].GetValues(GetType(EInternalProductType))
                        If [Enum].GetName(GetType(EInternalProductType), oEnum).ToLower() = oInternalProductInfo.InternalProductTypeHex.ToLower Then
                            iRelCnt = oEnum
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    iRelCnt = -1
                End Try
                ' With no name match, the text is read as hexadecimal: "1A" gives Val("&H1A") =
                ' 26, and a conversion exception sets ERROR_INVALID_PRODUCTDATA. When a name did
                ' match, the Else branch sets ERROR_INVALID_PRODUCTDATA.
                If iRelCnt < 0 Then
                    Try
                        iRelCnt = CInt(Val("&H" + oInternalProductInfo.InternalProductTypeHex))
                    Catch ex As Exception
                        oCommunicationError = enCommunicationErrors.ERROR_INVALID_PRODUCTDATA
                    End Try
                Else
                    oCommunicationError = enCommunicationErrors.ERROR_INVALID_PRODUCTDATA
                End If
                ' Each field has its own Try, so one failed conversion does not skip the others.
                ' For example, PCBRevisionHex "0A" converts to 10; whichever field fails, the code
                ' becomes the same ERROR_INVALID_PRODUCTDATA.
                Try
                    iPCBRev = CInt(Val("&H" + oInternalProductInfo.PCBRevisionHex))
                Catch ex As Exception
                    oCommunicationError = enCommunicationErrors.ERROR_INVALID_PRODUCTDATA
                End Try
                Try
                    iMbCnt = CInt(Val("&H" + oInternalProductInfo.UnusedDataHex))
                Catch ex As Exception
                    oCommunicationError = enCommunicationErrors.ERROR_INVALID_PRODUCTDATA
                End Try
                Try
                    iSwVer = CInt(Val("&H" + oInternalProductInfo.MFChannelsHex))
                Catch ex As Exception
                    oCommunicationError = enCommunicationErrors.ERROR_INVALID_PRODUCTDATA
                End Try
                Try
                    iCompVer = CInt(Val("&H" + oInternalProductInfo.PWMChannelsHex))
                Catch ex As Exception
                    oCommunicationError = enCommunicationErrors.ERROR_INVALID_PRODUCTDATA
                End Try
                Try
                    iVal = CInt(Val("&H" + oInternalProductInfo.ProductVariantHex))
                Catch ex As Exception
                    oCommunicationError = enCommunicationErrors.ERROR_INVALID_PRODUCTDATA
                End Try
                Try
                    iReserv = CInt(Val("&H" + oInternalProductInfo.ReservedDataHex))
                Catch ex As Exception
                    oCommunicationError = enCommunicationErrors.ERROR_INVALID_PRODUCTDATA
                End Try
            End If

            ' Nothing is sent and no session is opened unless every check above left the code at
            ' OK.
            If oCommunicationError = enCommunicationErrors.OK Then
                setLongTermCommunication()

                ' NONE, because the long-term session opened just above covers the write.
                oCommunicationError = writeInternalProductInfo(enCCThreadHandling.NONE, oInternalProductInfo)

                If oCommunicationError = enCommunicationErrors.OK Then
                    writeAndVerifyDisplayedControlboxName(enCCThreadHandling.NONE, "")
                    reinitCB(enCCThreadHandling.NONE)
                End If

                ' Plays the sound for the write result, whether it succeeded or not.
                playSound(oCommunicationError)

                releaseLongTermCommunication(enConnectionState.Check4Alive)
            End If

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Fills the struct from the first connected controlbox under the padlock, pausing and
        ''' resuming as oCCThreadHandling asks.
        ''' </summary>
        Public Overloads Function readInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling, ByRef oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors
            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Me.padlock
                oCommunicationError = MyBase.readInternalProductInfo(FirstConnectedControlboxInfo, oInternalProductInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' The error dictionary is ByRef, so the inner overload can hand one back even when the
        ''' caller passed Nothing.
        ''' </summary>
        Public Overloads Function readInternalProductInfoAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, ByRef oInternalProductInfo As SInternalProductInfo, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Me.padlock
                oCommunicationError = readInternalProductInfoAllConnectedControlboxList(oInternalProductInfo, dictConnectedControlboxInfoWithErrors, lstConnectedControlboxInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Text form of the read above. The inner overload works on the first connected controlbox
        ''' and is given False as its last argument.
        ''' </summary>
        Public Overloads Function readInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling, ByRef strInternalProductInfo As String) As enCommunicationErrors
            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Me.padlock
                oCommunicationError = readInternalProductInfo(FirstConnectedControlboxInfo, strInternalProductInfo, False)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Serialises the struct with ToHexString and sends that text. The structured overload
        ''' above reaches the device through this method.
        ''' </summary>
        Public Overloads Function writeInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling, ByVal oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors
            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Me.padlock
                oCommunicationError = MyBase.writeInternalProductInfo(FirstConnectedControlboxInfo, oInternalProductInfo.ToHexString)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' The string overload with optional handling reaches the device through this method, which
        ''' sends strProdInfo unchanged.
        ''' </summary>
        Public Overloads Function writeInternalProductInfo(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strProdInfo As String) As enCommunicationErrors
            'Set Error
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Me.padlock
                oCommunicationError = MyBase.writeInternalProductInfo(FirstConnectedControlboxInfo, strProdInfo)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommunicationError
        End Function
#End Region

#Region "IU-Charakteristic"
        ''' <summary>
        ''' Writes the table with its own pause and resume, then plays the sound for whatever code
        ''' results.
        ''' </summary>
        Public Function writeIUCharacteristicTable(ByVal strIUCharacteristicTable As String) As enCommunicationErrors
            Dim oCommunicationError As enCommunicationErrors = writeIUCharacteristic(enCCThreadHandling.PAUSEANDRESUME, strIUCharacteristicTable)
            playSound(oCommunicationError)
            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Reads the table back and compares it with the given text ignoring case, so "0a1b" equals
        ''' "0A1B". A mismatch becomes ERROR_INVALID_CONFIGDATA, and a failed read returns its own
        ''' code without comparing.
        ''' </summary>
        Public Function compareUploadIUCharacteristicTable(ByVal strIUCharacteristicTable As String) As enCommunicationErrors
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            Dim sTableFromCB As String = ""
            ' bIncludeCRC = False, so the text read back excludes the CRC.
            oCommunicationError = readIUCharacteristic(enCCThreadHandling.PAUSEANDRESUME, sTableFromCB, False)

            If oCommunicationError = enCommunicationErrors.OK Then
                'compare table from DB-file with table from CB
                If strIUCharacteristicTable.ToUpper <> sTableFromCB.ToUpper Then
                    oCommunicationError = enCommunicationErrors.ERROR_INVALID_CONFIGDATA
                End If
            End If

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' bIncludeCRC is forwarded to the base read; compareUploadIUCharacteristicTable calls this
        ''' with False.
        ''' </summary>
        Public Overloads Function readIUCharacteristic(ByVal oCCThreadHandling As enCCThreadHandling, ByRef strIUCharacteristic As String, _
                                           Optional ByVal bIncludeCRC As Boolean = False) As enCommunicationErrors
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Me.padlock
                oCommunicationError = MyBase.readIUCharacteristic(FirstConnectedControlboxInfo, strIUCharacteristic, bIncludeCRC)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommunicationError
        End Function

        ''' <summary>
        ''' Sends the characteristic string unchanged to the first connected controlbox under the
        ''' padlock.
        ''' </summary>
        Public Overloads Function writeIUCharacteristic(ByVal oCCThreadHandling As enCCThreadHandling, ByVal strIUCharacteristicString As String) As enCommunicationErrors
            Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Me.padlock
                oCommunicationError = MyBase.writeIUCharacteristic(FirstConnectedControlboxInfo, strIUCharacteristicString)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oCommunicationError
        End Function
#End Region

    End Class

End Namespace
