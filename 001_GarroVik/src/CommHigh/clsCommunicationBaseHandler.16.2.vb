' Reads and writes controlbox data over the open communication link: the fault memory, the
' parametrization user and date-time stamp, and the EEPROM data-flash flag. It also sends the
' test-mode, bridge and bootloader commands. Most entry points come in three shapes: one for the
' first connected box, one for the whole connected list, and a per-box private worker; the list
' versions replace a ByRef list or dictionary with the boxes that failed. Each per-box worker
' builds a request buffer with the box's CBIDInfoParser, calls readIDDataLowLevel,
' readAndRetryIDDataLowLevel or writeIDDataLowLevel, then decodes or checks the bytes. The
' parametrization helpers return C_NO_ERR or more on success, -1 for an uninitialized box and -2
' for a failed transfer; the bridge and bootloader commands call reinitCB afterwards.
Imports Garrovik.CBCommunicationDataElement
Imports Garrovik.CBFlashObject
Imports Garrovik.Communication
Imports Garrovik.Communication.CBCommunicationDataElement
Imports Garrovik.Communication.ControlBoxXCP
Imports Garrovik.ObjectData
Imports Garrovik.Tools.Utilities
Imports System.Text
Imports System.Windows.Forms
Imports Garrovik.CBFlashFiles
Imports System.Runtime.InteropServices.Marshal

Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler

#Region "Members"

#Region "Private members"

    ''' <summary>
    ''' Buffer length used for the date-time read on the dongle path, where the size is fixed rather
    ''' than taken from the CBID parser.
    ''' </summary>
    Private Const C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE As Integer = 8 * 2 '8 registers Each has 2 characters

#Region "Fillalgo"


#End Region

#End Region

#End Region

#Region "Accessors"

#Region "Protected accessors"

    'Dieser Bereich ist für die Eigenschaften eingedacht (public, private...)
    '======================================================================================================
#End Region

#End Region ' Properties

#Region "Methods"

#Region "Private methods"

    ''' <summary>
    ''' Reads all Faultentries of Controlbox.
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">The connected control box information.</param>
    ''' <returns></returns>
    Private Function readAllFaultEntries(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean

        ' Never changes, so the function returns True whenever it reaches the end and has stored a
        ' new FaultEntries list.
        Dim bOK As Boolean = True
        Dim lErr As Integer
        Dim arrbIDData() As Byte
        Dim nNumberOfFW As Integer = 0
        Dim iCBIDOfFirstEntry As Integer = 0
        Dim ctrlBasedFaultEntry As IFaultElement
        Dim oFaultEntryTemplate As clsControlboxFaultEntryAbstract

        ' Built locally and only assigned to FaultEntries at the end, so any early Return False
        ' leaves the box's previous entries untouched.
        Dim lstFaultEntries As New List(Of IDataElement)

        'Checks
        '--------------------------------------------------------------------
        If Not oConnectedControlboxInfo.IsInitialized Or Not Me.IsCOMPortOpen _
        Then Return False
        ' Refreshes IsControlboxAlive before the check on the next line; without it that check
        ' would read a stale state.
        checkCBIsAlive(oConnectedControlboxInfo, False, Nothing)
        ' A box that is not responding is not queried further, and its stored fault list stays as
        ' it was.
        If Not oConnectedControlboxInfo.IsControlboxAlive Then Return False

        'Check if FaultMemory is enabled
        '--------------------------------------------------------------------
        'FaultMemoryEnabledByte
        arrbIDData = oConnectedControlboxInfo.CBIDInfoParser. _
                        createByteArrayForControlboxID( _
                        enCBIDData.FaultMemoryEnabledByte)
        ' The first byte of this reply is used below as the number of stored fault entries; a
        ' negative lErr means the read failed.
        lErr = readIDDataLowLevel(oConnectedControlboxInfo, _
                                  enCBIDData.FaultMemoryEnabledByte, _
                                  arrbIDData, EnumXCPErrorPacketCode.No_Packet)


        ' If this read fails, False is returned and the previous FaultEntries stay in place.
        If lErr >= 0 Then
            'No check necessary, because Release does only run with FW version 2.0 or higher and this
            'and higher versions do always have this parameter

            nNumberOfFW = arrbIDData(0) 'only 1 byte value

            ' Because the count comes from a single byte, it is in the range 0 to 255, so only the
            ' positive and zero branches can occur.
            If nNumberOfFW > 0 Then
                ' Picks the fault-entry template by indexing the connected box info with its
                ' firmware platform; without a template no entry can be built, so the read stops.
                oFaultEntryTemplate = oConnectedControlboxInfo(oConnectedControlboxInfo.FWPlatformType)
                ' Returns before FaultEntries is assigned, keeping the old list.
                If oFaultEntryTemplate Is Nothing Then Return False

                'Read all FaultEntries
                '--------------------------------------------------------------------
                'FaultEntriesCBIDRangeMin
                arrbIDData = oConnectedControlboxInfo.CBIDInfoParser. _
                                createByteArrayForControlboxID( _
                                enCBIDData.FaultEntriesCBIDRangeMin)
                ' The first byte of this reply is the CBID of the first fault entry; each
                ' ReadFaultEntry call below gets it together with the entry index.
                lErr = readIDDataLowLevel(oConnectedControlboxInfo, _
                                          enCBIDData.FaultEntriesCBIDRangeMin, _
                                          arrbIDData, EnumXCPErrorPacketCode.No_Packet)


                If lErr >= 0 Then
                    'No check necessary, because Release does only run with FW version 2.0 or higher and this
                    'and higher versions do always have this parameter
                    iCBIDOfFirstEntry = arrbIDData(0)


                    ' Defaults to 0.0.0 and stays there unless the firmware version read below
                    ' succeeds; the flag records whether a real version was obtained.
                    Dim FWVersionFaultEntryFlash As New System.Version(0, 0, 0)
                    Dim boFWVersionFaultEntryFlashIsAvailable As Boolean = False

                    arrbIDData = oConnectedControlboxInfo.CBIDInfoParser. _
                                            createByteArrayForControlboxID(enCBIDData.FWVersion)
                    'In erster Annahme wird die Version aus der CB gelesen
                    If readAndRetryIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.FWVersion, arrbIDData, lErr, 1, EnumXCPErrorPacketCode.No_Packet) Then
                        ' Builds major.minor.0 from the first two reply bytes, for example bytes 2
                        ' and 5 give version 2.5.0; a reply shorter than two bytes falls into the
                        ' Catch and keeps 0.0.0.
                        Try
                            FWVersionFaultEntryFlash = New System.Version(arrbIDData(0), arrbIDData(1), 0)
                            boFWVersionFaultEntryFlashIsAvailable = True
                        Catch ex As Exception
                            FWVersionFaultEntryFlash = New Version(0, 0, 0)
                        End Try
                    Else
                        FWVersionFaultEntryFlash = New Version(0, 0, 0)
                    End If


                    ' Reads entries 0 to count-1; with a count of 3 the loop reads indexes 0, 1
                    ' and 2.
                    For i As Integer = 0 To nNumberOfFW - 1

                        ' A fresh buffer is created for each entry, so every fault element gets
                        ' its own byte array rather than a shared one.
                        arrbIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID( _
                                            iCBIDOfFirstEntry)
                        ' A failed entry read is skipped without ending the loop, so the list can
                        ' hold fewer entries than the count byte reported.
                        lErr = oConnectedControlboxInfo.Controlbox.ReadFaultEntry(arrbIDData, i, iCBIDOfFirstEntry)
                        ' Only entries read successfully are turned into fault elements; for
                        ' example, if entry 1 of 3 fails, the list holds entries 0 and 2.
                        If lErr >= clsConstants.C_NO_ERR Then
                            ' Entries get version 0.0.0 whenever the firmware version could not be
                            ' read.
                            If Not boFWVersionFaultEntryFlashIsAvailable Then
                                FWVersionFaultEntryFlash = New Version(0, 0, 0)
                            End If
                            ' XCP boxes use the overload that also takes the node identification
                            ' from the box's version info; all other platforms use the overload
                            ' without it.
                            If oConnectedControlboxInfo.FWPlatformType = enFirmwarePlatform.XCP Then
                                ctrlBasedFaultEntry = clsControlboxFaultEntryAbstract. _
                                    createFaultEntryDiagElement( _
                                        oConnectedControlboxInfo.FWPlatformType, _
                                        oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo. _
                                                    NetworkNodeIdentification.ToString(), _
                                        FWVersionFaultEntryFlash, _
                                        arrbIDData, i, _
                                        iCBIDOfFirstEntry, _
                                        oFaultEntryTemplate)
                            Else
                                ctrlBasedFaultEntry = clsControlboxFaultEntryAbstract.createFaultEntryDiagElement( _
                                    oConnectedControlboxInfo.FWPlatformType, _
                                    FWVersionFaultEntryFlash, _
                                    arrbIDData, i, _
                                    iCBIDOfFirstEntry, _
                                    oFaultEntryTemplate)

                            End If
                            ' Entries are added in index order, so list position matches the order
                            ' of successful reads.
                            lstFaultEntries.Add(ctrlBasedFaultEntry)
                        End If
                    Next
                Else
                    Return False
                End If
            ElseIf nNumberOfFW = 0 Then
                ' With no stored faults, a single no-fault element is stored, so FaultEntries is
                ' never left empty after a successful read.
                Dim oNoFaultEntry As IFaultElement = clsControlboxFaultEntryAbstract.createNoFaultFaultEntryDiagElement( _
                                        oConnectedControlboxInfo.FWPlatformType, _
                                        oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo. _
                                                    NetworkNodeIdentification.ToString())
                ' Gives the placeholder an empty byte array as its raw data, so code reading
                ' RawData sees zero bytes rather than Nothing.
                DirectCast(oNoFaultEntry, IDataElement).RawData = New Byte() {}
                lstFaultEntries.Add(oNoFaultEntry)
            End If
        Else
            Return False
        End If
        ' Replaces the previous list completely; nothing from the earlier read is merged in.
        oConnectedControlboxInfo.FaultEntries = lstFaultEntries
        Return bOK

    End Function
#End Region

#Region "Protected methods"

#Region "Read"

    ''' <summary>
    ''' Reads the combined user and date text of the first connected box only.
    ''' </summary>
    Protected Function readParametrizationInfos(ByRef strParametrizationUserDateTimeInfo As String) As Boolean
        Return readParametrizationInfos(Me.FirstConnectedControlboxInfo, strParametrizationUserDateTimeInfo)
    End Function

    ''' <summary>
    ''' Runs the list version over every connected box and returns its combined result.
    ''' </summary>
    Protected Function readParametrizationInfosAllConnectedControlboxList(ByRef dictParametrizationUserDateTimeInfo As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Return readParametrizationInfos(Me.ConnectedControlboxInfoList, dictParametrizationUserDateTimeInfo, lstConnectedControlboxInfoWithErrors)
    End Function

    ''' <summary>
    ''' Returns False if any box failed; the dictionary then holds only the boxes that succeeded,
    ''' and the error list holds the rest.
    ''' </summary>
    Protected Function readParametrizationInfos(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                                ByRef dictParametrizationUserDateTimeInfo As Dictionary(Of clsConnectedControlboxInfo, String),
                                                Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Dim bOK As Boolean = True
        ' Both ByRef outputs are replaced with new collections on every call, so results from an
        ' earlier call are never mixed in.
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
        ' Keyed by box; the same box appearing twice in the input list would make Dictionary.Add
        ' throw.
        dictParametrizationUserDateTimeInfo = New Dictionary(Of clsConnectedControlboxInfo, String)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim strDate As String = ""
            ' A box whose read fails is not added to the dictionary even though strDate may hold
            ' partial text.
            If Me.readParametrizationInfos(oConnectedControlboxInfo, strDate) Then
                dictParametrizationUserDateTimeInfo.Add(oConnectedControlboxInfo, strDate)
            Else
                bOK = False
                lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
            End If
        Next
        Return bOK
    End Function

    ''' <summary>
    ''' Reads the user/PC text and the date-time text of one box and joins them into a single
    ''' display string; returns False if either read failed.
    ''' </summary>
    Protected Function readParametrizationInfos(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                ByRef strParametrizationUserDateTimeInfo As String) As Boolean
        Dim bOK As Boolean = True
        Dim lErr As Integer = C_NO_ERR
        Dim strParametrizationUserInfo As String = ""
        Dim strParametrizationDateTimeInfo As String = ""

        ' The user read runs first; its error code takes precedence in the result.
        lErr = readParametrizationUserInfo(oConnectedControlboxInfo, strParametrizationUserInfo)
        If lErr >= C_NO_ERR Then
            lErr = readParametrizationDateTimeInfo(oConnectedControlboxInfo, strParametrizationDateTimeInfo)
        Else
            ' The date is still read after a failed user read so the output string is as complete
            ' as possible, but the user error stays in lErr.
            readParametrizationDateTimeInfo(oConnectedControlboxInfo, strParametrizationDateTimeInfo)

        End If

        ' The result is the user text followed by the date in brackets, for example user text U
        ' and date text D give "U (D)".
        strParametrizationUserDateTimeInfo = strParametrizationUserInfo
        ' An empty date leaves just the user text, without empty brackets.
        If strParametrizationDateTimeInfo <> "" Then strParametrizationUserDateTimeInfo &= " (" & strParametrizationDateTimeInfo & ")"

        ' Any negative code from either read makes the whole call report failure.
        If lErr < C_NO_ERR Then bOK = False

        Return bOK
    End Function

    ''' <summary>
    ''' Reads the parametrization user infos (user-id and pc-name).
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">The connected control box information.</param>
    ''' <param name="strParametrizationUserInfo"></param>
    ''' <returns></returns>
    Private Function readParametrizationUserInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                         ByRef strParametrizationUserInfo As String) As Integer
        ' Returns C_NO_ERR or more on success, -1 when the box is not initialized, and -2 when the
        ' read fails.
        Dim lErr As Integer = C_NO_ERR
        Dim arrbIDData() As Byte
        Dim iSizeOfID As Integer

        ' For an uninitialized box the ByRef string is left as the caller passed it.
        If Not oConnectedControlboxInfo.IsInitialized Then
            Return -1
        End If
        'Old Version - No Value Feedback
        If oConnectedControlboxInfo.DeviceType = Communication.Communication.EnumDevice.Dongle AndAlso
            TypeOf oConnectedControlboxInfo.Controlbox Is LogicLink Then

            ' Dongles with a LogicLink box use a fixed-size buffer and a direct ReadID, whose
            ' result is compared with C_NO_ERR exactly.
            arrbIDData = New Byte(C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE - 1) {}
            lErr = oConnectedControlboxInfo.Controlbox.ReadID(arrbIDData, Communication.LogicLink.EnumParameterID.ParametrizationUserPC, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE, Nothing)
            If lErr = C_NO_ERR Then
                ' Decodes the whole buffer as ASCII and trims NUL characters from both ends, which
                ' removes padding in unused bytes.
                strParametrizationUserInfo = System.Text.Encoding.ASCII.GetString(arrbIDData, 0, arrbIDData.Length).Trim(vbNullChar)
            Else
                lErr = -2
            End If

        Else 'New version - Read with return value
            ' Length of the meaningful part of the reply, used below to decode only that many
            ' bytes.
            iSizeOfID = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID( _
                                enCBIDData.ParametrizationUserPC)

            strParametrizationUserInfo = ""

            arrbIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(
                                 enCBIDData.ParametrizationUserPC)

            ' Zeroes the request buffer so bytes that are not filled by the reply trim away as
            ' NULs.
            Array.Clear(arrbIDData, 0, arrbIDData.Length)
            If readAndRetryIDDataLowLevel(oConnectedControlboxInfo,
                                          enCBIDData.ParametrizationUserPC,
                                          arrbIDData,
                                          lErr, 1,
                                          EnumXCPErrorPacketCode.No_Packet) Then

                ' Decodes only the first iSizeOfID bytes; the read allows one retry before giving
                ' up.
                strParametrizationUserInfo = System.Text.Encoding.ASCII.GetString(arrbIDData, 0, iSizeOfID).Trim(vbNullChar)
            Else
                lErr = -2
            End If

        End If

        Return lErr
    End Function

    ''' <summary>
    ''' Reads only the date-time text of the first connected box.
    ''' </summary>
    Protected Function readParametrizationDateTimeInfo(ByRef strParametrizationDateTimeInfo As String) As Integer
        Return readParametrizationDateTimeInfo(Me.FirstConnectedControlboxInfo, strParametrizationDateTimeInfo)
    End Function

    ''' <summary>
    ''' Same return codes as the user read: -1 for an uninitialized box, -2 for a failed read.
    ''' </summary>
    Private Function readParametrizationDateTimeInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                     ByRef strParametrizationDateTimeInfo As String) As Integer
        Dim lErr As Integer = C_NO_ERR
        Dim arrbIDData() As Byte
        Dim iSizeOfID As Integer

        iSizeOfID = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(
                            enCBIDData.ParametrizationDateTime)

        ' Cleared before the initialization check, so the caller receives an empty string on every
        ' failure path.
        strParametrizationDateTimeInfo = ""

        ' An empty string here makes the combined text show no bracketed date.
        If Not oConnectedControlboxInfo.IsInitialized Then
            Return -1
        End If
        'Old Version - No Value Feedback
        If oConnectedControlboxInfo.DeviceType = Communication.Communication.EnumDevice.Dongle AndAlso
            TypeOf oConnectedControlboxInfo.Controlbox Is LogicLink Then

            ' Length comes from C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE, 16 bytes.
            arrbIDData = New Byte(C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE - 1) {}
            lErr = oConnectedControlboxInfo.Controlbox.ReadID(arrbIDData, Communication.LogicLink.EnumParameterID.ParametrizationDateTime, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE, Nothing)
            If lErr = C_NO_ERR Then
                ' Unused trailing bytes are NUL and are trimmed from the result.
                strParametrizationDateTimeInfo = System.Text.Encoding.ASCII.GetString(arrbIDData, 0, arrbIDData.Length).Trim(vbNullChar)
            Else
                lErr = -2
            End If
        Else 'New version - Read with return value
            arrbIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(
                                enCBIDData.ParametrizationDateTime)

            ' Zeroed so a short reply leaves only NULs after the text.
            Array.Clear(arrbIDData, 0, arrbIDData.Length)
            If readAndRetryIDDataLowLevel(oConnectedControlboxInfo,
                                          enCBIDData.ParametrizationDateTime,
                                          arrbIDData,
                                          lErr, 1,
                                          EnumXCPErrorPacketCode.No_Packet) Then

                ' Uses the size computed at the start of the method to limit decoding to the
                ' meaningful bytes.
                strParametrizationDateTimeInfo = System.Text.Encoding.ASCII.GetString(arrbIDData, 0, iSizeOfID).Trim(vbNullChar)
            Else
                lErr = -2

            End If
        End If

        Return lErr
    End Function

#End Region

#Region "Write"

    ''' <summary>
    ''' Writes the current user/PC and date-time stamp to the first connected box only.
    ''' </summary>
    Protected Function writeParametrizationInfos() As Boolean
        Return writeParametrizationInfos(Me.FirstConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Runs the list version over every connected box and returns its combined result.
    ''' </summary>
    Protected Function writeParametrizationInfosAllConnectedControlboxList(Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Return writeParametrizationInfos(Me.ConnectedControlboxInfoList, lstConnectedControlboxInfoWithErrors)
    End Function

    ''' <summary>
    ''' Returns False if any box failed; the ByRef error list is always replaced and holds the
    ''' failed boxes.
    ''' </summary>
    Protected Function writeParametrizationInfos(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                                 Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Dim bOK As Boolean = True
        ' A new list is assigned even when every write succeeds, so callers see an empty list
        ' rather than stale entries.
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            If Not Me.writeParametrizationInfos(oConnectedControlboxInfo) Then
                bOK = False
                lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
            End If
        Next
        Return bOK
    End Function

    ''' <summary>
    ''' Builds the stamp texts for this box and writes them; the date text is truncated using this
    ''' box's own CBID parser.
    ''' </summary>
    Private Function writeParametrizationInfos(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
        Dim strParametrizationUserInfo As String = ""
        Dim strParametrizationDateInfo As String = ""
        Dim bOK As Boolean = True
        ' The user/PC text is the same for every box because it comes from the local machine.
        strParametrizationUserInfo = generateParametrizationUserInfoString()
        strParametrizationDateInfo = generateParametrizationDateInfoString(oConnectedControlboxInfo)
        If writeParametrizationInfos(oConnectedControlboxInfo, strParametrizationUserInfo, strParametrizationDateInfo) < C_NO_ERR Then bOK = False
        Return bOK
    End Function

    ''' <summary>
    ''' Returns the user write's code if that failed, otherwise the date write's code.
    ''' </summary>
    Private Function writeParametrizationInfos(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                               ByVal strParametrizationUserInfo As String,
                                               ByVal strParametrizationDateInfo As String) As Integer
        Dim lErr As Integer = C_NO_ERR

        lErr = writeParametrizationUserInfo(oConnectedControlboxInfo, strParametrizationUserInfo)
        If lErr >= C_NO_ERR Then
            ' On success the returned value is the date write's result, which is the byte count
            ' when the write matched.
            lErr = writeParametrizationDateInfo(oConnectedControlboxInfo, strParametrizationDateInfo)
        Else
            ' The date is still written after a failed user write; its result is ignored so the
            ' user error is the one reported.
            writeParametrizationDateInfo(oConnectedControlboxInfo, strParametrizationDateInfo)
        End If

        Return lErr
    End Function

    ''' <summary>
    ''' Returns -1 for an uninitialized box, -2 when the write does not report the expected length,
    ''' otherwise the byte count from writeIDDataLowLevel.
    ''' </summary>
    Private Function writeParametrizationUserInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                  ByVal strParametrizationInfo As String) As Integer
        Dim lErr As Integer = C_NO_ERR
        Dim arrbIDData() As Byte
        Dim iSizeOfID As Integer

        iSizeOfID = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(
                            enCBIDData.ParametrizationUserPC)

        ' Truncation happens before the initialization check; for example, a 36-character text
        ' with an ID size of 32 keeps the first 32 characters.
        If strParametrizationInfo.Length > iSizeOfID Then strParametrizationInfo = strParametrizationInfo.Substring(0, iSizeOfID)

        If Not oConnectedControlboxInfo.IsInitialized Then
            Return -1
        End If

        arrbIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(
                            enCBIDData.ParametrizationUserPC)
        ' Copies each character as its Asc code into the start of the buffer; bytes after the text
        ' keep whatever createByteArrayForControlboxID put there.
        For i As Integer = 0 To strParametrizationInfo.Length - 1
            arrbIDData(i) = Asc(strParametrizationInfo.Chars(i))
        Next
        ' The whole buffer is sent, not just the text bytes.
        lErr = writeIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.ParametrizationUserPC, arrbIDData, EnumXCPErrorPacketCode.No_Packet)


        ' Success is judged by the returned value equalling the ID's expected length from
        ' getLength, not just by a non-negative code.
        If lErr <> oConnectedControlboxInfo.CBIDInfoParser.getLength(enCBIDData.ParametrizationUserPC, False) Then
            Return -2
        End If
        Return lErr
    End Function

    ''' <summary>
    ''' Same flow and return codes as writeParametrizationUserInfo, for the date-time ID.
    ''' </summary>
    Private Function writeParametrizationDateInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                  ByVal strParametrizationInfo As String) As Integer
        Dim lErr As Integer = C_NO_ERR
        Dim arrbIDData() As Byte
        Dim iSizeOfID As Integer

        iSizeOfID = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(
                            enCBIDData.ParametrizationDateTime)

        ' Cuts the date text to the ID size, which generateParametrizationDateInfoString has
        ' already applied once.
        If strParametrizationInfo.Length > iSizeOfID Then strParametrizationInfo = strParametrizationInfo.Substring(0, iSizeOfID)

        If Not oConnectedControlboxInfo.IsInitialized Then
            Return -1
        End If

        arrbIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(
                            enCBIDData.ParametrizationDateTime)
        ' Each character becomes one byte in the buffer, starting at index 0.
        For i As Integer = 0 To strParametrizationInfo.Length - 1
            arrbIDData(i) = Asc(strParametrizationInfo.Chars(i))
        Next
        lErr = writeIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.ParametrizationDateTime, arrbIDData, EnumXCPErrorPacketCode.No_Packet)


        ' A write that returns a byte count other than the expected length, including any negative
        ' error code, is mapped to -2.
        If lErr <> oConnectedControlboxInfo.CBIDInfoParser.getLength(enCBIDData.ParametrizationDateTime, False) Then
            Return -2
        End If
        Return lErr
    End Function

    ''' <summary>
    ''' Builds "PCname user" from the local machine; the PC name is capped at 15 and the user name
    ''' at 20 characters, so the result is at most 36 characters.
    ''' </summary>
    Private Function generateParametrizationUserInfoString() As String
        Dim strUserID As String = ""
        Dim strPCName As String = ""
        Dim strUserPCInfo As String = ""
        strUserID = clsSysInfo.getCurrentEnvironmentUserName()
        ' A 25-character user name keeps its first 20 characters.
        If strUserID.Length > 20 Then strUserID = strUserID.Substring(0, 20)
        strPCName = clsSysInfo.getPCName()
        ' An 18-character PC name keeps its first 15 characters.
        If strPCName.Length > 15 Then strPCName = strPCName.Substring(0, 15)
        ' The PC name comes first, separated from the user name by a single space (character
        ' 0x20).
        strUserPCInfo = strPCName & Chr(&H20) & strUserID
        Return strUserPCInfo
    End Function

    ''' <summary>
    ''' Builds the date text for the first connected box by wrapping it in a new clsControlboxIDData
    ''' and passing that to an overload.
    ''' </summary>
    Private Function generateParametrizationDateInfoString() As String
        Return generateParametrizationDateInfoString(New clsControlboxIDData(Me.FirstConnectedControlboxInfo))
    End Function

    ''' <summary>
    ''' Uses this box's CBID parser so the text is cut to this box's date-time ID size.
    ''' </summary>
    Private Function generateParametrizationDateInfoString(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As String
        Return generateParametrizationDateInfoString(oConnectedControlboxInfo.CBIDInfoParser)
    End Function

    ''' <summary>
    ''' Produces the current local date and time as text, no longer than the date-time ID of the
    ''' given parser.
    ''' </summary>
    Private Function generateParametrizationDateInfoString(ByVal oCBIDInfoParser As clsControlboxIDDataAbstract) As String
        Dim strDateTime As String = ""
        Dim iSizeOfID As Integer

        iSizeOfID = oCBIDInfoParser.getResultCodeLengthOfControlboxID(
                        enCBIDData.ParametrizationDateTime)

        ' The German-culture conversion gives the same text format whatever the PC's regional
        ' settings.
        Try
            ' Using local date and time with german culture, so the format is always the same
            strDateTime = clsConvert.convertLocalDateTimeToGermanCulture(Now.ToString(), True, True)
        Catch ex As Exception
            ' If the conversion throws, falls back to the short date, a space and the short time
            ' in the current culture, so the format can then differ between PCs.
            strDateTime = Now.ToShortDateString() & Chr(&H20) & Now.ToShortTimeString()
        End Try

        ' Keeps the text within the ID size so the write loop fits it into the buffer.
        If strDateTime.Length > iSizeOfID Then strDateTime = strDateTime.Substring(0, iSizeOfID)
        Return strDateTime
    End Function

#End Region

#Region "Parametrization test mode"

    ''' <summary>
    ''' Checks every connected box for the EEPROM data-flash flag.
    ''' </summary>
    Protected Function readHasControlboxEEPROMProcessorBugDataFlashNotErasable(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return readHasControlboxEEPROMProcessorBugDataFlashNotErasable(Me.ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
    End Function

    ''' <summary>
    ''' Returns ERR_CANNOT_ERASE_EEPROM if at least one box has the flag and 0 otherwise; the
    ''' dictionary lists exactly the flagged boxes.
    ''' </summary>
    Protected Function readHasControlboxEEPROMProcessorBugDataFlashNotErasable(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Stays 0 unless a flagged box is found, and once set it is never reset for later boxes.
        Dim lErr As enCommunicationErrors = 0
        ' Replaced on every call; the same box listed twice would make Dictionary.Add throw.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            ' A True result adds the box with ERR_CANNOT_ERASE_EEPROM. False comes from a failed
            ' read as well as from a value other than 1.
            If readHasControlboxEEPROMProcessorBugDataFlashNotErasable(oConnectedControlboxInfo) Then
                lErr = enCommunicationErrors.ERR_CANNOT_ERASE_EEPROM
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, lErr)
            End If
        Next
        Return lErr
    End Function

    ''' <summary>
    ''' Returns True only when the read succeeds and the decoded value is exactly 1; an
    ''' uninitialized box or failed read gives False.
    ''' </summary>
    Private Function readHasControlboxEEPROMProcessorBugDataFlashNotErasable(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
        Dim lErr As Integer = C_NO_ERR
        Dim arrbIDData() As Byte
        Dim iValue As Integer = 0
        Dim bHasEEPROMBug As Boolean = False
        ' Number of reply bytes decoded into the integer below.
        Dim iSizeOfID As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.EEPROMProcessorBugDataFlashNotErasable)

        ' An uninitialized box counts as not flagged, so it never appears in the error dictionary.
        If Not oConnectedControlboxInfo.IsInitialized Then
            Return False
        End If

        arrbIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(
                 enCBIDData.EEPROMProcessorBugDataFlashNotErasable)
        Array.Clear(arrbIDData, 0, arrbIDData.Length)
        ' Allows one retry; the buffer is cleared first so bytes not filled by the reply read as
        ' zero.
        If readAndRetryIDDataLowLevel(oConnectedControlboxInfo,
                                      enCBIDData.EEPROMProcessorBugDataFlashNotErasable,
                                      arrbIDData, lErr, 1,
                                      EnumXCPErrorPacketCode.No_Packet) Then

            ' Converts the first iSizeOfID bytes to an integer; any value other than 1, such as 0
            ' or 2, means no flag.
            iValue = clsConvert.convertByteArray2Int32(arrbIDData, 0, iSizeOfID, False)
            bHasEEPROMBug = (iValue = 1)
        Else
            bHasEEPROMBug = False
        End If

        Return bHasEEPROMBug

    End Function

    ''' <summary>
    ''' Sets the parametrization test mode.
    ''' </summary>
    Protected Overridable Function setParametrizationTestMode(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Sets test mode on every connected box and returns the list version's result.
        Return setParametrizationTestMode(Me.ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
    End Function

    ''' <summary>
    ''' Sets the parametrization test mode.
    ''' </summary>
    ''' <returns>
    ''' If an error occurred, an integer less than zero is returned, which
    ''' represents the respective error code.
    '''    - (-30) = ERR_SET_PARAMETRIZATION_TEST_MODE
    ''' </returns>
    Protected Overridable Function setParametrizationTestMode(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Holds the last failing code seen, so the result reflects the final box that failed.
        Dim lErr As enCommunicationErrors = 0
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            ' Each box is tried even after an earlier one failed.
            Dim lErrReturn = Me.setParametrizationTestMode(oConnectedControlboxInfo)
            If (lErrReturn <> enCommunicationErrors.C_NO_ERR) Then
                ' The dictionary gets the failing box with its code; successful boxes are not
                ' added.
                lErr = lErrReturn
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, lErr)
            End If
        Next
        Return lErr
    End Function

    ''' <summary>
    ''' Returns C_NO_ERR when the box accepted the command, otherwise
    ''' ERR_SET_PARAMETRIZATION_TEST_MODE.
    ''' </summary>
    Private Function setParametrizationTestMode(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        Dim lErr As enCommunicationErrors = 0
        ' An uninitialized box is reported as failed without sending anything.
        If oConnectedControlboxInfo.IsInitialized Then
            If oConnectedControlboxInfo.Controlbox.SetParametrizationTestMode() < C_NO_ERR Then
                lErr = enCommunicationErrors.ERR_SET_PARAMETRIZATION_TEST_MODE
            End If
        Else
            lErr = enCommunicationErrors.ERR_SET_PARAMETRIZATION_TEST_MODE
        End If
        Return lErr
    End Function

#End Region

#Region "ControlBoxXCP"
    ''' <summary>
    ''' Sends the control box to activate the serial interface as bridge for external tools.
    ''' </summary>
    Protected Function sendBridgeCommand(ByVal enableDisable As EnumCMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS) As enCommunicationErrors
        Return sendBridgeCommand(Me.FirstConnectedControlboxInfo, enableDisable)
    End Function

    ''' <summary>
    ''' Sends the given control box to activate the serial interface as bridge for external tools.
    ''' </summary>
    Private Function sendBridgeCommand(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal enableDisable As EnumCMD_SUB_USER_COMMAND_MANAGE_ADAPTER_INTERFACE_SETTINGS) As enCommunicationErrors
        ' Stays C_NO_ERR unless the bridge command reports a negative result.
        Dim lErr As enCommunicationErrors = C_NO_ERR
        Dim oControlBox As IControlBox = Nothing

        ' For an uninitialized box a new UnknownXCPControlbox is created on the handler's serial
        ' port, so the command can still be sent; otherwise the box's own object is used.
        If Not oConnectedControlboxInfo.IsInitialized _
        AndAlso Not TypeOf oControlBox Is UnknownXCPControlbox Then
            ' The temporary box shares the handler's serial port.
            oControlBox = New UnknownXCPControlbox(Me.CBCommunicationObject.SerialPort)
        Else
            oControlBox = oConnectedControlboxInfo.Controlbox
        End If
        ' The command is only sent while the COM port is open; otherwise C_NO_ERR is returned
        ' without sending.
        If lErr = C_NO_ERR AndAlso Not oControlBox Is Nothing AndAlso Me.IsCOMPortOpen Then
            ' The box is cast to ControlBoxXCP, so a box of another type throws
            ' InvalidCastException here; a negative reply maps to ERR_SEND_BRIDGE_COMMAND.
            If CType(oControlBox, ControlBoxXCP).ManageAdapterInterface(EnumCMD_USER_SUB_COMMAND_MANAGE_ADAPTER_INTERFACE_OPERATION_MODE.XcpCommandsAvailable, enableDisable) < clsConstants.C_NO_ERR Then
                lErr = enCommunicationErrors.ERR_SEND_BRIDGE_COMMAND
            End If
            ' Reinitializes the connection whether or not the command succeeded; any exception
            ' from reinitCB is swallowed so only the command's result is reported.
            Try
                Me.reinitCB()
            Catch ex As Exception

            End Try
        End If
        Return lErr
    End Function

#End Region

#Region "TEBurnIn"

    ''' <summary>
    ''' Returns True only when a temporary TEBurnIn device on the serial port connects and reports
    ''' itself alive.
    ''' </summary>
    Protected Function checkTestDevices() As Boolean
        Dim boReturnValue As Boolean = True
        Dim _tEBurnIn As TEBurnIn = Nothing
        ' Only LD members may run this check; everyone else gets False without any port access.
        If Not Me.SessionData.IsLDMember Then Return False
        ' A new device object is created on the handler's serial port for this check only.
        _tEBurnIn = New TEBurnIn(Me.CBCommunicationObject.SerialPort)
        ' A negative connect result means failure; otherwise the alive state decides the result.
        If _tEBurnIn.Connect() < 0 Then
            boReturnValue = False
        Else
            boReturnValue = _tEBurnIn.IsAlive
        End If
        ' Disconnects in both branches so the serial port is released after the check.
        _tEBurnIn.Disconnect()
        Return boReturnValue
    End Function

#End Region

#Region "Bootloader"

    ''' <summary>
    ''' Sends the bootloader command to the first connected box.
    ''' </summary>
    Protected Function sendGotoBootloaderCommand() As enCommunicationErrors
        Return sendGotoBootloaderCommand(Me.FirstConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Only GMH5000 and TEBurnIn devices are sent the command; any other device type returns
    ''' C_UNDEFINED_ERR without contacting the box.
    ''' </summary>
    Private Function sendGotoBootloaderCommand(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        Dim lErr As enCommunicationErrors = C_NO_ERR

        ' Acts as a whitelist: the device type decides whether the command is allowed at all.
        Select Case oConnectedControlboxInfo.DeviceType
            Case Communication.Communication.EnumDevice.GMH5000
                lErr = clsConstants.C_NO_ERR
            Case Communication.Communication.EnumDevice.TEBurnIn
                lErr = clsConstants.C_NO_ERR
            ' Any other device type skips both the command and the reinitialization below.
            Case Else
                lErr = enCommunicationErrors.C_UNDEFINED_ERR
        End Select

        ' Reached only for the two allowed device types.
        If lErr = C_NO_ERR Then
            If oConnectedControlboxInfo.Controlbox.GotoBootloader() < C_NO_ERR Then
                lErr = enCommunicationErrors.ERR_GOTO_BOOTLOADER
            End If
            ' The connection is reinitialized after the bootloader request even when the request
            ' failed; exceptions from reinitCB are ignored.
            Try
                Me.reinitCB()
            Catch ex As Exception

            End Try
        End If

        Return lErr
    End Function

    ''' <summary>
    ''' Passes the first connected box and the reconnect flag, which defaults to False, on to the
    ''' per-box overload.
    ''' </summary>
    Protected Function sendKillIDCodeBootloaderCommand(Optional bReconnectAfterFlash As Boolean = False) As enCommunicationErrors
        Return sendKillIDCodeBootloaderCommand(Me.FirstConnectedControlboxInfo, bReconnectAfterFlash)
    End Function

#End Region

#End Region

#End Region


End Class
End Namespace
