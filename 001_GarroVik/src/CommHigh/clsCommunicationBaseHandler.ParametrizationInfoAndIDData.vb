' Reads and writes the parametrization user and date strings on connected controlboxes, and reads
' controlbox ID data into each box's stored table before parsing it into data element lists.
' Writing runs from the list-level method through the Boolean writeParametrizationInfos, which
' builds both strings, into the Integer overload, which writes the user info first and then the
' date info, each through writeIDDataLowLevel. Reading runs from the list-level getCBIDData inside
' a MulticastCBContainer to the per-box getCBIDData. That method may call readIDDataFromCBAll,
' which stores raw buffers through setControlboxIDData, and then parses ControlboxIDHashtable.
' Failed IDs are gathered by error code so that a multicast session can read them again box by
' box.
Option Explicit On
Option Strict On
Option Infer Off

Imports GarroVik.Communication
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Accessory
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports GarroVik.Tools
Imports GarroVik.Tools.Utilities

Namespace CommHigh


    Partial Public MustInherit Class clsCommunicationBaseHandler
        Implements IDisposable

#Region "Fields"

#End Region

#Region "Write Parametrization Infos CB-Read/Write"

        ''' <summary>liest die Parametrization User Info aus der CB aus.</summary>
        ''' <returns>Returncode</returns>
        Private Function readParametrizationUserInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strParametrizationUserInfo As String) As Integer
            Dim bufBinaryList As Byte()
            Dim oSCommunicationError As New SCommunicationError()
            Dim iReturnValue As Integer = 0
            Dim iLengthOfID As Integer = 0

            ' Return codes: -1 if the box is not initialized and -2 if the read fails. On success
            ' the method returns whatever iReturnValue holds after the read, which in the generic
            ' branch is passed to readIDDataLowLevelRetry as its result-code argument.
            If (Not oConnectedControlboxInfo.IsControlboxInitialized) Then
                Return -1
            End If

            ' LOGIClink boxes are read with their own parameter ID and a fixed buffer size. If
            ' that read fails, the ByRef string keeps the caller's value, because only the other
            ' branch clears it first.
            If (oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.LOGIClink) AndAlso (TypeOf oConnectedControlboxInfo.Controlbox Is LOGIClink) Then
                bufBinaryList = New Byte(C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE - 1) {}
                oSCommunicationError = oConnectedControlboxInfo.Controlbox.ReadID(bufBinaryList, LOGIClink.EParameterID.DONGLEDATA_PARAMETERIZATIONINFO_USERPC, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE)
                If (Not oSCommunicationError.IsError) Then
                    ' The whole fixed-size buffer is decoded, and Trim(NullChar) strips the zero
                    ' padding from both ends. ASCII decoding turns any byte above 127 into '?'.
                    strParametrizationUserInfo = System.Text.Encoding.ASCII.GetString(bufBinaryList, 0, bufBinaryList.Length).Trim(ControlChars.NullChar)
                Else
                    iReturnValue = -2
                End If
            Else
                ' The parser gives the text length, and only that many bytes are decoded later, so
                ' any extra bytes in the parser-created buffer are ignored.
                iLengthOfID = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.PARAMETRIZATION_USER_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)
                strParametrizationUserInfo = ""
                bufBinaryList = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PARAMETRIZATION_USER_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)
                ' The buffer is zeroed so that a shorter reply leaves only NUL padding, which the
                ' Trim after a successful read removes.
                Array.Clear(bufBinaryList, 0, bufBinaryList.Length)
                If (Not readIDDataLowLevelRetry(oConnectedControlboxInfo, ECBIDData.PARAMETRIZATION_USER_INFO, bufBinaryList, iReturnValue, 1)) Then
                    iReturnValue = -2
                Else
                    strParametrizationUserInfo = System.Text.Encoding.ASCII.GetString(bufBinaryList, 0, iLengthOfID).Trim(ControlChars.NullChar)
                End If
            End If

            Return iReturnValue
        End Function

        ''' <summary>liest die Date-Info der Parameterisierung über Low-Level-Funktionen unnd parst die Daten ein.
        ''' </summary>
        ''' <returns>Returncode</returns>
        Private Function readParametrizationDateTimeInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strParametrizationDateTimeInfo As String) As Integer
            Dim bufBinaryList As Byte()
            Dim oSCommunicationError As New SCommunicationError()
            Dim iReturnValue As Integer = 0
            Dim iLengthOfID As Integer = 0

            ' The length lookup and the reset of the output string come before the initialization
            ' check, so the caller receives "" even when -1 is returned.
            iLengthOfID = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.PARAMETRIZATION_DATE_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)
            strParametrizationDateTimeInfo = ""

            If (Not oConnectedControlboxInfo.IsControlboxInitialized) Then
                Return -1
            End If

            ' This mirrors the user-info read, using the date/time parameter ID and the date/time
            ' buffer size constant.
            If (oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.LOGIClink) AndAlso (TypeOf oConnectedControlboxInfo.Controlbox Is LOGIClink) Then
                bufBinaryList = New Byte(C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE - 1) {}
                oSCommunicationError = oConnectedControlboxInfo.Controlbox.ReadID(bufBinaryList, LOGIClink.EParameterID.DONGLEDATA_PARAMETERIZATIONINFO_DATETIME, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE)
                If (Not oSCommunicationError.IsError) Then
                    strParametrizationDateTimeInfo = System.Text.Encoding.ASCII.GetString(bufBinaryList, 0, bufBinaryList.Length).Trim(ControlChars.NullChar)
                Else
                    iReturnValue = -2
                End If
            Else
                bufBinaryList = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PARAMETRIZATION_DATE_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)
                Array.Clear(bufBinaryList, 0, bufBinaryList.Length)
                If (Not readIDDataLowLevelRetry(oConnectedControlboxInfo, ECBIDData.PARAMETRIZATION_DATE_INFO, bufBinaryList, iReturnValue, 1)) Then
                    iReturnValue = -2
                Else
                    strParametrizationDateTimeInfo = System.Text.Encoding.ASCII.GetString(bufBinaryList, 0, iLengthOfID).Trim(ControlChars.NullChar)
                End If
            End If

            Return iReturnValue
        End Function

        ''' <summary>schreibt die UserId und DateInfo über Low-Level-Funktionen in die Controlbox
        ''' </summary>
        ''' <returns>Returncode</returns>
        Protected Function writeParametrizationInfosAllConnectedControlboxList(Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' Starts as True, so an empty list reports success. Every box is attempted even after
            ' an earlier failure.
            Dim bWriteOK As Boolean = True

            If (lstConnectedControlboxInfo Is Nothing) Then
                lstConnectedControlboxInfo = ConnectedControlboxInfoList
            End If

            ' The error list is always replaced with a new list, even if the caller passed one in.
            ' Afterwards it holds exactly the boxes whose write returned a negative code.
            lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                If (Not writeParametrizationInfos(oConnectedControlboxInfo)) Then
                    bWriteOK = False
                    lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
                End If
            Next

            Return bWriteOK
        End Function

        Protected Function writeParametrizationInfos(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
            Dim strParametrizationUserInfo As String = ""
            Dim strParametrizationDateInfo As String = ""
            Dim bReturnVal As Boolean = True

            ' The user string does not depend on the box. The date string is capped by the parser
            ' of this particular box.
            strParametrizationUserInfo = generateParametrizationUserInfoString()
            strParametrizationDateInfo = generateParametrizationDateInfoString(oConnectedControlboxInfo.CBIDInfoParser)

            ' Both -1 (not initialized) and -2 (length mismatch) count as failure here. Any value
            ' of zero or more counts as success.
            If (writeParametrizationInfos(oConnectedControlboxInfo, strParametrizationUserInfo, strParametrizationDateInfo) < 0) Then
                bReturnVal = False
            End If

            Return bReturnVal
        End Function

        ''' <summary>schreibt die UserId und DateInfo über Low-Level-Funktionen in die Controlbox
        ''' </summary>
        ''' <returns>Returncode</returns>
        Private Function writeParametrizationInfos(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strParametrizationUserInfo As String, ByVal strParametrizationDateInfo As String) As Integer
            Dim iReturnValue As Integer = 0

            iReturnValue = writeParametrizationUserInfo(oConnectedControlboxInfo, strParametrizationUserInfo)
            ' The date info is written even when the user info write failed, but the first failure
            ' code is the one returned. For example, if the user write gives -2 and the date write
            ' succeeds, the result is -2.
            If (iReturnValue >= 0) Then
                iReturnValue = writeParametrizationDateInfo(oConnectedControlboxInfo, strParametrizationDateInfo)
            Else
                writeParametrizationDateInfo(oConnectedControlboxInfo, strParametrizationDateInfo)
            End If

            Return iReturnValue
        End Function

        Private Function writeParametrizationUserInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strParametrizationInfo As String) As Integer
            Dim bufBinaryList As Byte()
            Dim iLength As Integer
            Dim i As Integer
            Dim iReturnValue As Integer = 0
            ' The string is cut to the parser's result length for this ID before it is copied. The
            ' cut happens before the initialization check, so it runs even when -1 follows.
            Dim iMaximumLengthOfID As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.PARAMETRIZATION_USER_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)

            If (strParametrizationInfo.Length > iMaximumLengthOfID) Then
                strParametrizationInfo = strParametrizationInfo.Substring(0, iMaximumLengthOfID)
            End If

            If (Not oConnectedControlboxInfo.IsControlboxInitialized) Then
                Return -1
            End If

            bufBinaryList = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PARAMETRIZATION_USER_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)

            ' Each character is stored as its Asc code at the same index, starting at byte 0.
            ' Bytes after the string keep whatever the parser-created buffer holds, because unlike
            ' the read methods this one does not call Array.Clear.
            For i = 0 To strParametrizationInfo.Length - 1
                bufBinaryList(i) = CByte(Asc(strParametrizationInfo.Chars(i)))
            Next

            ' writeIDDataLowLevel returns a count. Success means it equals the parser's getLength
            ' for this ID. For example, with an expected length of 40, a result of 40 returns 40
            ' and a result of 39 returns -2.
            iReturnValue = writeIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.PARAMETRIZATION_USER_INFO, bufBinaryList)

            iLength = oConnectedControlboxInfo.CBIDInfoParser.getLength(ECBIDData.PARAMETRIZATION_USER_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)
            If (iReturnValue <> iLength) Then
                Return -2
            Else
                Return iReturnValue
            End If
        End Function

        Private Function writeParametrizationDateInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strParametrizationInfo As String) As Integer
            Dim bufBinaryList As Byte()
            Dim iLength As Integer
            Dim i As Integer
            Dim iReturnValue As Integer = 0
            ' Same truncation and copy as the user-info write, sized by the
            ' PARAMETRIZATION_DATE_INFO entry for this device type.
            Dim iMaximumLengthOfID As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.PARAMETRIZATION_DATE_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)

            If (strParametrizationInfo.Length > iMaximumLengthOfID) Then
                strParametrizationInfo = strParametrizationInfo.Substring(0, iMaximumLengthOfID)
            End If

            If (Not oConnectedControlboxInfo.IsControlboxInitialized) Then
                Return -1
            End If

            bufBinaryList = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PARAMETRIZATION_DATE_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)

            For i = 0 To strParametrizationInfo.Length - 1
                bufBinaryList(i) = CByte(Asc(strParametrizationInfo.Chars(i)))
            Next

            iReturnValue = writeIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.PARAMETRIZATION_DATE_INFO, bufBinaryList)

            ' A negative error code from the write also differs from the expected length, so it is
            ' reported as -2 as well.
            iLength = oConnectedControlboxInfo.CBIDInfoParser.getLength(ECBIDData.PARAMETRIZATION_DATE_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)
            If (iReturnValue <> iLength) Then
                Return -2
            Else
                Return iReturnValue
            End If
        End Function

        Private Function generateParametrizationUserInfoString() As String
            Dim strID As String = ""
            Dim strDomain As String = ""

            ' The user part is the result of clsSysInfo.getPseudoAnonymous on the environment user
            ' name, limited to 20 characters.
            strID = clsSysInfo.getPseudoAnonymous(clsSysInfo.getCurrentEnvironmentUserName())
            If (strID.Length > 20) Then
                strID = strID.Substring(0, 20)
            End If

            ' The domain is limited to 15 characters, so the full "domain\id" string is at most 15
            ' + 1 + 20 = 36 characters. A further cut to the parser's length later removes
            ' characters from the end, which is the id part.
            strDomain = clsSysInfo.getCurrentDomain()
            If (strDomain.Length > 15) Then
                strDomain = strDomain.Substring(0, 15)
            End If

            Return strDomain + "\" + strID
        End Function

        Private Function generateParametrizationDateInfoString(oCBIDInfoParser As CBCommunicationDataElement.clsCBIDDataAbstract) As String
            Dim strDateTime As String = ""
            ' The limit is looked up with EDevice.DONT_CARE rather than the actual device.
            ' writeParametrizationDateInfo truncates again with the device-specific length.
            Dim iMaxLength As Integer = oCBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.PARAMETRIZATION_DATE_INFO, EDevice.DONT_CARE)

            Try
                ' Any exception from the German-culture conversion falls back to the short date
                ' and short time in the current culture, joined by a space.
                strDateTime = clsConvert.convertLocalDateTimeToGermanCulture(Date.Now.ToString(), True, True)
            Catch ex As Exception
                strDateTime = Date.Now.ToShortDateString() & " " & Date.Now.ToShortTimeString
            End Try

            If (strDateTime.Length > iMaxLength) Then
                strDateTime = strDateTime.Substring(0, iMaxLength)
            End If

            Return strDateTime
        End Function

#End Region

#Region "IDDATA-Read/Write"

        ''' <summary>
        ''' liest alle Daten aus einer Controlbox aus und speichert diese in der entsprechenden Datenstruktur.
        ''' </summary>
        ''' <param name="lstCBIDFilter">Optionaler Filter mit Liste der CBIDs, die gelesen werden sollen.
        ''' Wenn nichts übergeben wird, dann werden alle IDs ausgelesen.</param>
        Private Function readIDDataFromCBAll(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                             Optional ByVal lstCBIDFilter As List(Of ECBIDData) = Nothing,
                                             Optional ByRef dictFailedToReadIDs As Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData)) = Nothing) As Boolean
            ' Walks every ECBIDData value and tries to read each one into the box's ID table. An
            ' ID is skipped if it is not in a non-empty filter, is ignored for this device class,
            ' is TYPETAG without a dongle, is FAULTENTRY, or has no buffer the parser can create.
            Dim bufBinaryList As Byte()
            Dim oSCommunicationError As New SCommunicationError()
            Dim bSuccess As Boolean = True

            ' The dictionary is created before the early return, so callers always receive an
            ' empty dictionary rather than Nothing.
            dictFailedToReadIDs = New Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData))

            ' OrElse keeps a Nothing box from being dereferenced. The outer Or still evaluates
            ' IsCOMPortOpen, which does not use the box.
            If ((oConnectedControlboxInfo Is Nothing) OrElse (Not oConnectedControlboxInfo.IsControlboxAlive)) _
                Or (Not IsCOMPortOpen) Then
                Return False
            End If

            Dim iResultCode As Integer = 0
            ' The dongle state is checked once before the loop, and that one result decides the
            ' TYPETAG case for the whole run.
            Dim bIsDongleConnected As Boolean = checkIsDongleConnected(oConnectedControlboxInfo, False)

            For Each eVal As ECBIDData In [Enum].GetValues(GetType(ECBIDData))
                Dim iReadOutErrorCode As EXCPErrorPacketCode

                'nur die Daten aus dem Filter lesen, wenn er gesetzt wurde
                If ((lstCBIDFilter?.Count > 0) AndAlso
                    lstCBIDFilter?.Contains(eVal) = False) Then

                    ' This is reached only when the filter is non-empty and does not contain eVal.
                    ' With a Nothing filter, the nullable comparison yields Nothing, which AndAlso
                    ' treats as False, so every ID is read. An empty filter also reads every ID.
                    Continue For
                End If

                ' An ID may carry several IDDefaultIgnoreAttribute instances. It is skipped if any
                ' one of them ignores the box's DeviceClassType.
                If GetType(ECBIDData).GetField(eVal.ToString).IsDefined(GetType(IDDefaultIgnoreAttribute), False) Then
                    Dim bIsIgnoredForThisDeviceClassType As Boolean = False

                    For Each oAttribute As Attribute In GetType(ECBIDData).GetField(eVal.ToString).GetCustomAttributes(GetType(IDDefaultIgnoreAttribute), False)
                        If TypeOf oAttribute Is IDDefaultIgnoreAttribute Then
                            If (DirectCast(oAttribute, IDDefaultIgnoreAttribute).IsIgnored(oConnectedControlboxInfo.Controlbox.DeviceClassType)) Then
                                bIsIgnoredForThisDeviceClassType = True
                            End If
                        End If
                    Next
                    If (bIsIgnoredForThisDeviceClassType) Then
                        Continue For
                    End If
                End If

                ' This loop never reads FAULTENTRY. TYPETAG is read only when the dongle check
                ' above succeeded.
                Select Case eVal
                    Case ECBIDData.TYPETAG
                        If (Not bIsDongleConnected) Then
                            Continue For
                        End If
                    Case ECBIDData.FAULTENTRY
                        Continue For
                End Select

                Try
                    ' If the parser throws for an ID on this device type, the ID is skipped
                    ' silently and is not recorded in dictFailedToReadIDs.
                    bufBinaryList = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(eVal, oConnectedControlboxInfo.Controlbox.DeviceType)
                Catch ex As Exception
                    Continue For
                End Try

                ' UNKNOWN_ERROR serves as the "nothing reported" marker. If it is still unchanged
                ' after the retry call, the ID is not added to the failure dictionary below.
                iReadOutErrorCode = EXCPErrorPacketCode.UNKNOWN_ERROR
                If (Not readIDDataLowLevelRetry(oConnectedControlboxInfo, eVal, bufBinaryList, iResultCode, 0, iReadOutErrorCode)) Then
                    Select Case iReadOutErrorCode

                        ' These codes leave no data stored for the ID and do not change bSuccess.
                        ' They are still recorded in dictFailedToReadIDs below.
                        Case EXCPErrorPacketCode.ID_UNKNOWN, EXCPErrorPacketCode.PAR_UNKNOWN
                            'Unbekannte IDs können immer dann bei älteren Controlboxen (die noch mit älteren Firmwareversionen bestückt sind), auftreten.
                            'Wir müssen diese also ignorieren können.

                        Case Else
                            ' Without multicast, a dead box ends the whole loop with False. The
                            ' remaining IDs are not read, and the current ID is not recorded,
                            ' because Exit For skips the recording step.
                            If (Not oConnectedControlboxInfo.Controlbox.MulticastActive) Then
                                If (Not checkCBIsAlive(oConnectedControlboxInfo)) Then
                                    bSuccess = False
                                    Exit For
                                Else
                                    iResultCode = 0
                                    ' If the box is still alive, one more direct read is made. On
                                    ' failure the stored entry is set to Nothing, so no earlier
                                    ' buffer remains for this ID.
                                    oSCommunicationError = readIDDataLowLevel(oConnectedControlboxInfo, eVal, bufBinaryList, iResultCode)

                                    If Not oSCommunicationError.IsError AndAlso
                                       iResultCode >= 0 Then

                                        oConnectedControlboxInfo.setControlboxIDData(eVal, bufBinaryList)
                                    Else
                                        oConnectedControlboxInfo.setControlboxIDData(eVal, Nothing)
                                        bSuccess = False
                                    End If
                                End If
                            Else
                                ' In multicast mode there is no immediate second read. The failure
                                ' is recorded by error code, and the list-level getCBIDData reads
                                ' those IDs again afterwards.
                                bSuccess = False
                            End If
                    End Select
                Else
                    oConnectedControlboxInfo.setControlboxIDData(eVal, bufBinaryList)
                End If

                ' Enum.IsDefined keeps undefined codes out of the dictionary. Because the code
                ' comes from the retry call, an ID is listed even when the direct second read then
                ' stored data.
                If iReadOutErrorCode <> EXCPErrorPacketCode.UNKNOWN_ERROR AndAlso [Enum].IsDefined(GetType(EXCPErrorPacketCode), iReadOutErrorCode) Then
                    If Not dictFailedToReadIDs.ContainsKey(iReadOutErrorCode) Then
                        dictFailedToReadIDs.Add(iReadOutErrorCode, New List(Of ECBIDData))
                    End If
                    dictFailedToReadIDs(iReadOutErrorCode).Add(eVal)
                End If
                ' Pending window messages are processed after each ID, so the UI keeps responding
                ' during a long read.
                System.Windows.Forms.Application.DoEvents()
            Next

            Return bSuccess
        End Function

        ''' <summary>
        ''' Läd alle IDDaten entweder nur aus dem Performanceset hinter der Controlbox oder liest sie auch aus
        ''' dem Archivset aus, abhängig vom Parameter bReadOut.
        ''' </summary>
        ''' <param name="bReadOut">True, wenn die Liste aus dem Archivset geladen werden soll, oder False, wenn sie nur aus dem Performanceset geladen werden soll.</param>
        ''' <returns>Die gelesene Liste</returns>
        Protected Function getCBIDData(ByVal bReadOut As Boolean,
                                       Optional ByVal bIgnoreSecurity As Boolean = False,
                                       Optional ByVal lstCBIDFilter As List(Of ECBIDData) = Nothing,
                                       Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, List(Of GarroVik.CBCommunicationDataElement.IDataElement))

            ' Returns one entry per box: the parsed element list, or an empty list for a wrongly
            ' branded box. When multicast was active, IDs that failed with a recorded error code
            ' are read again in a second pass.
            Dim bIsMulticastActive As Boolean = False
            Dim dictConnectedControlboxInfoAndData As New Dictionary(Of clsConnectedControlboxInfo, List(Of GarroVik.CBCommunicationDataElement.IDataElement))

            If (lstConnectedControlboxInfo Is Nothing) Then
                lstConnectedControlboxInfo = ConnectedControlboxInfoList
            End If

            Dim dictFailedToReadIDsAll As New Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData))

            ' The container covers all listed boxes and is disposed when the first pass ends.
            ' MulticastActive is captured beforehand because it is used after disposal.
            Using oMulticastCBContainer As New MulticastCBContainer(lstConnectedControlboxInfo.Select(Function(x) x.Controlbox).ToList())
                bIsMulticastActive = oMulticastCBContainer.MulticastActive
                For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                    ' The return value of IsAlive is ignored. The call is made before
                    ' WrongCBBranding is checked.
                    oConnectedControlboxInfo.Controlbox.IsAlive()

                    If Not oConnectedControlboxInfo.WrongCBBranding Then
                        Dim listData As List(Of GarroVik.CBCommunicationDataElement.IDataElement)

                        Dim dictFailedToReadIDs As Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData)) = Nothing
                        ' Each box's failures are merged by error code. AddRange does not remove
                        ' duplicates, so if two boxes both fail ID X with code C, the list for C
                        ' holds X twice.
                        listData = getCBIDData(oConnectedControlboxInfo, bReadOut, bIgnoreSecurity, lstCBIDFilter, dictFailedToReadIDs)
                        For Each oFailed As KeyValuePair(Of EXCPErrorPacketCode, List(Of ECBIDData)) In dictFailedToReadIDs
                            If Not dictFailedToReadIDsAll.ContainsKey(oFailed.Key) Then
                                dictFailedToReadIDsAll.Add(oFailed.Key, New List(Of ECBIDData))
                            End If
                            dictFailedToReadIDsAll(oFailed.Key).AddRange(oFailed.Value)
                        Next

                        ' If a box appears twice in the input list, the first result is kept.
                        If Not dictConnectedControlboxInfoAndData.ContainsKey(oConnectedControlboxInfo) Then
                            dictConnectedControlboxInfoAndData.Add(oConnectedControlboxInfo, listData)
                        End If
                    Else
                        dictConnectedControlboxInfoAndData.Add(oConnectedControlboxInfo, New List(Of GarroVik.CBCommunicationDataElement.IDataElement))
                    End If
                Next
            End Using

            If bIsMulticastActive AndAlso dictFailedToReadIDsAll?.Count > 0 Then
                For Each oError As KeyValuePair(Of EXCPErrorPacketCode, List(Of ECBIDData)) In dictFailedToReadIDsAll
                    'Teilaspekte von Pakettausch werden für KWP-IDs akzeptiert und wollen nochmal auf eine andere Art gelesen werden
                    If oError.Key <> EXCPErrorPacketCode.ID_UNKNOWN Then
                        ' Each code's IDs are read again on every non-misbranded box, not only on
                        ' the boxes that failed. This happens after the multicast container has
                        ' been disposed.
                        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                            oConnectedControlboxInfo.Controlbox.IsAlive()
                            If Not oConnectedControlboxInfo.WrongCBBranding Then
                                Dim listData As List(Of GarroVik.CBCommunicationDataElement.IDataElement)

                                ' The filter limits only which IDs are read. The returned list is
                                ' a parse of the box's whole ID table, so its count is comparable
                                ' with the first pass. The failure dictionary is passed as
                                ' Nothing, and the new dictionary the callee assigns is discarded.
                                listData = getCBIDData(oConnectedControlboxInfo, bReadOut, bIgnoreSecurity, oError.Value, Nothing)

                                ' The stored list is replaced only if the new one is longer. For
                                ' example, 10 elements from the first pass and 12 after the retry
                                ' means the retry result is used, while 10 against 10 keeps the
                                ' original.
                                If dictConnectedControlboxInfoAndData.ContainsKey(oConnectedControlboxInfo) AndAlso
                                    dictConnectedControlboxInfoAndData(oConnectedControlboxInfo).Count < listData.Count Then

                                    dictConnectedControlboxInfoAndData.Remove(oConnectedControlboxInfo)
                                    dictConnectedControlboxInfoAndData.Add(oConnectedControlboxInfo, listData)
                                End If
                            ElseIf Not dictConnectedControlboxInfoAndData.ContainsKey(oConnectedControlboxInfo) Then
                                dictConnectedControlboxInfoAndData.Add(oConnectedControlboxInfo, New List(Of GarroVik.CBCommunicationDataElement.IDataElement))
                            End If
                        Next
                    End If
                Next
            End If
            Return dictConnectedControlboxInfoAndData
        End Function

        Private Function getCBIDData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                     ByVal bReadOut As Boolean,
                                     Optional ByVal bIgnoreSecurity As Boolean = False,
                                     Optional ByVal lstCBIDFilter As List(Of ECBIDData) = Nothing,
                                     Optional ByRef dictFailedToReadIDs As Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData)) = Nothing) As List(Of GarroVik.CBCommunicationDataElement.IDataElement)

            ' Both outputs start empty. A wrongly branded box returns them unchanged, without any
            ' read.
            Dim lstCBIDData As New List(Of GarroVik.CBCommunicationDataElement.IDataElement)
            dictFailedToReadIDs = New Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData))

            If oConnectedControlboxInfo.WrongCBBranding Then
                Return lstCBIDData
            End If

            ' With bReadOut False, nothing is read from the box and only the already stored ID
            ' table is parsed. The Boolean result of readIDDataFromCBAll is not used here.
            If bReadOut Then
                readIDDataFromCBAll(oConnectedControlboxInfo, lstCBIDFilter, dictFailedToReadIDs)
            End If

            ' With the COM port closed, an empty list is returned even if data was just stored.
            ' Parsing receives bIgnoreSecurity and the session's IsLDMember flag.
            If IsCOMPortOpen Then
                lstCBIDData = GarroVik.CBCommunicationDataElement.clsCBIDDataAbstract.parseCBIDData(oConnectedControlboxInfo.ControlboxIDHashtable, oConnectedControlboxInfo.CBIDInfoParser, bIgnoreSecurity, SessionData.IsLDMember)
            End If
            Return lstCBIDData
        End Function

        ''' <summary>lädt alle Faultentries und gibt diese als Liste zurück
        ''' Dabei werden alle Faultentries aller Controlboxen in der Session gelesen und zusammengefasst
        ''' </summary>
        Protected Function getFaultEntriesData(ByVal bReadOut As Boolean,
                                               Optional ByVal bIgnoreSecurity As Boolean = False,
                                               Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As List(Of GarroVik.CBCommunicationDataElement.IDataElement)
            ' Concatenates the fault entries of all listed boxes, using the per-box overload, in
            ' list order.
            Dim lstFaultEntryData As New List(Of GarroVik.CBCommunicationDataElement.IDataElement)
            Dim bIsMultiDeviceSupport As Boolean = False

            If (lstConnectedControlboxInfo Is Nothing) Then
                lstConnectedControlboxInfo = ConnectedControlboxInfoList
            End If

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                ' The flag is overwritten on each pass, so only the last box in the list decides
                ' whether the combined list is sorted. An empty list leaves it False.
                bIsMultiDeviceSupport = oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport
                lstFaultEntryData.AddRange(getFaultEntriesData(oConnectedControlboxInfo, bReadOut, bIgnoreSecurity))

            Next

            If (bIsMultiDeviceSupport) Then
                ' Sorts ascending by system time through clsFaultEntryComparer, which interleaves
                ' the entries of the different boxes by time.
                lstFaultEntryData.Sort(New CBCommunicationDataElement.clsFaultEntryComparer(New CBCommunicationDataElement.clsSystemTimeComparer, ListSortDirection.Ascending))
            End If

            Return lstFaultEntryData
        End Function

#End Region

    End Class

End Namespace
