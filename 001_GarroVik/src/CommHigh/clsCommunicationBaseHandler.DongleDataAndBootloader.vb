' Manages the dongle-data and bootloader side of the communication handler for each connected
' control box. Reads of single ID values (dongle connection state, dongle versions, bootloader
' version) all follow one pattern: look up the expected reply length, allocate and clear a buffer,
' call readIDDataLowLevel, and accept the value only if the reply is error-free and of the
' expected size. Dongle data moves through the shared DongleDataImage property: uploadDongleData
' fills it, downloadDongleData writes it back, and the verify methods snapshot it, re-upload, and
' compare or CRC-check the result. The bootloader methods detect bootloaders, wrap each one in a
' clsConnectedControlboxInfo, and query aliveness and versions across a list that defaults to
' ConnectedControlboxInfoList.
Imports GarroVik.Communication
Imports GarroVik.Tools.Utilities.clsConvert
Imports GarroVik.LanguageTextHandling
Imports GarroVik.ObjectData
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes


Namespace CommHigh

Partial Public MustInherit Class clsCommunicationBaseHandler
    Implements IDisposable

    ' Offset and length constants the ID-data reads below use.
    Private Const LENGTH_ZERO As Integer = 0
    ''' <summary>
    ''' ONEBYTE - ONEBYTE is used as an index, so it evaluates to the first byte (0).
    ''' </summary>
    Private Const ONEBYTE As Integer = 1

    ''' <summary>
    ''' Backing field for BootloaderFullRangeScan; it is only passed to the limited bootloader scan
    ''' in initBootloader, not to the unrestricted one.
    ''' </summary>
    Private _BootloaderFullRangeScan As Boolean


    ''' <summary>
    ''' Treats the last two bytes as a big-endian CRC16 and compares it with calculateCRC16CCITT
    ''' over all preceding bytes. For example, a 10-byte array with bytes 8 and 9 equal to &amp;H12
    ''' and &amp;H34 yields &amp;H1234, checked against the CRC of bytes 0 to 7. A Nothing array or
    ''' one too short to index throws, and the Catch turns that into False.
    ''' </summary>
    Private Function checkDongleDataValid(btar() As Byte) As Boolean

        Dim blnValid As Boolean = False

        Try
            blnValid = False
            
            Dim iVersionType As Integer
            Dim iCRC16value As Integer

            iVersionType = btar(ONEBYTE - ONEBYTE)
            ' High byte sits at Length - 2 and low byte at Length - 1; CInt before the shift keeps
            ' the byte from overflowing.
            iCRC16value = ((CInt(btar(btar.Length - 2)) << 8) + btar(btar.Length - 1))

            Dim iCalculatedCRC16 As Integer = calculateCRC16CCITT(btar, (btar.Length - 2))

            blnValid = iCRC16value = iCalculatedCRC16

        Catch ex As Exception
            blnValid = False
        End Try

        Return blnValid
    End Function


    ''' <summary>
    ''' Returns True when a reply of exactly the expected length was received and decoded, despite
    ''' the variable's name; otherwise False with the state left at UNKNOWN.
    ''' </summary>
    Private Function readIDDongleConnectionState(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                 ByRef iDongleConnectionState As EDongleConnectionState) As Boolean

        Dim oCommError As New SCommunicationError
        Dim blnInvalidDataReceived As Boolean = False
        Dim bytCBIDData() As Byte
        Dim iReceivedDataLength As Integer = 0

        Dim bytControlboxIDLength As Integer

        iDongleConnectionState = EDongleConnectionState.UNKNOWN
        ' Checked before any parser call, so an uninitialized box never reaches
        ' Controlbox.DeviceType.
        If Not oConnectedControlboxInfo.IsControlboxInitialized Then Return False

        bytControlboxIDLength = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.ControlboxDongleConnectionState, _
                                                                                                          oConnectedControlboxInfo.Controlbox.DeviceType)

        bytCBIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.ControlboxDongleConnectionState, _
                                                                                             oConnectedControlboxInfo.Controlbox.DeviceType)
        ' Zeroing the buffer means any byte the low-level read does not fill decodes as 0.
        Array.Clear(bytCBIDData, LENGTH_ZERO, bytCBIDData.Length)


        oCommError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.ControlboxDongleConnectionState, bytCBIDData, iReceivedDataLength)
        ' A short or long reply counts as failure even if the transport reports no error.
        If Not oCommError.IsError AndAlso iReceivedDataLength = bytControlboxIDLength Then

            ' iReceivedDataLength is reused here to hold the decoded value, not a length.
            iReceivedDataLength = convertByteArray2Int32(bytCBIDData, 0, bytControlboxIDLength, False)
            ' A reply value outside the enum is reported as DISCONNECTED, not UNKNOWN, so only a
            ' failed read yields UNKNOWN.
            If [Enum].IsDefined(GetType(EDongleConnectionState), iReceivedDataLength) Then
                iDongleConnectionState = CType(iReceivedDataLength, EDongleConnectionState)
            Else
                iDongleConnectionState = EDongleConnectionState.DISCONNECTED
            End If

            blnInvalidDataReceived = True
        Else
            blnInvalidDataReceived = False
        End If

        Return blnInvalidDataReceived
    End Function


    ''' <summary>
    ''' Same read pattern as readIDDongleConnectionState, but for the supported dongle version.
    ''' iDongleVersion is left untouched unless True is returned. Here the expected length is looked
    ''' up before the initialization test.
    ''' </summary>
    Private Function readIDSupportedDongleVersion(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                  ByRef iDongleVersion As Integer) As Boolean

        Dim oCommError As New SCommunicationError
        Dim blnInvalidDataReceived As Boolean = False
        Dim bytCBIDData() As Byte
        Dim iReceivedDataLength As Integer = 0
        Dim bytControlboxIDLength As Integer

        bytControlboxIDLength = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.SUPPORTED_DONGLE_VERSION, _
                                                                                                          oConnectedControlboxInfo.Controlbox.DeviceType)

        If Not oConnectedControlboxInfo.IsControlboxInitialized Then Return False

        bytCBIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.SUPPORTED_DONGLE_VERSION, _
                                                                                             oConnectedControlboxInfo.Controlbox.DeviceType)
        Array.Clear(bytCBIDData, LENGTH_ZERO, bytCBIDData.Length)

        oCommError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.SUPPORTED_DONGLE_VERSION, bytCBIDData, iReceivedDataLength)
        If Not oCommError.IsError AndAlso iReceivedDataLength = bytControlboxIDLength Then

            iDongleVersion = convertByteArray2Int32(bytCBIDData, 0, bytControlboxIDLength, False)
            blnInvalidDataReceived = True
        Else
            blnInvalidDataReceived = False
        End If

        Return blnInvalidDataReceived
    End Function


    ''' <summary>
    ''' Reads the dongle version the same way; uploadDongleData depends on it to pick the read size.
    ''' On failure iDongleVersion keeps its previous value.
    ''' </summary>
    Private Function readIDDongleVersion(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                         ByRef iDongleVersion As Integer) As Boolean

        Dim oCommError As New SCommunicationError
        Dim blnInvalidDataReceived As Boolean = False
        Dim bytCBIDData() As Byte
        Dim iReceivedDataLength As Integer = 0
        Dim bytControlboxIDLength As Integer

        bytControlboxIDLength = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.DONGLEVERSION, _
                                                                                                          oConnectedControlboxInfo.Controlbox.DeviceType)

        If Not oConnectedControlboxInfo.IsControlboxInitialized Then Return False

        bytCBIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.DONGLEVERSION, _
                                                                                             oConnectedControlboxInfo.Controlbox.DeviceType)
        Array.Clear(bytCBIDData, LENGTH_ZERO, bytCBIDData.Length)

        oCommError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.DONGLEVERSION, bytCBIDData, iReceivedDataLength)
        If Not oCommError.IsError AndAlso iReceivedDataLength = bytControlboxIDLength Then

            iDongleVersion = convertByteArray2Int32(bytCBIDData, 0, bytControlboxIDLength, False)
            blnInvalidDataReceived = True
        Else
            blnInvalidDataReceived = False
        End If

        Return blnInvalidDataReceived
    End Function

    ''' <summary>
    ''' Overwrites the dongle data area with zeros. The buffer has 145 bytes, all 0 from Visual
    ''' Basic array initialization, of which C_DONGLEDATASIZE_REV0 bytes are written using the same
    ''' 83 argument that upload and download pass.
    ''' </summary>
    Protected Function formatDongle(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK
        Dim oCommError As New SCommunicationError
        Dim bytarDongleData(144) As Byte
        Dim iLengthOfDataToWrite As Integer = C_DONGLEDATASIZE_REV0

        ' And evaluates both operands; either a missing initialization or a closed COM port ends
        ' the call before any traffic.
        If Not (oConnectedControlboxInfo.IsControlboxInitialized And Me.IsCOMPortOpen) Then Return enCommunicationErrors.ReadWriteError

        ' checkCBIsAlive refreshes IsControlboxAlive, which the next line reads.
        checkCBIsAlive(oConnectedControlboxInfo, False)
        If Not oConnectedControlboxInfo.IsControlboxAlive Then Return enCommunicationErrors.ReadWriteError
        
        '----------------------------------------------------------
        ' Formatdongle data to 0
        '----------------------------------------------------------
        oCommError = oConnectedControlboxInfo.Controlbox.Write(EDataLocation.DONGLE_DATA, bytarDongleData, 83, iLengthOfDataToWrite)
        ' Success requires the box to confirm exactly the requested byte count; a partial write is
        ' a ReadWriteError.
        If Not oCommError.IsError AndAlso oCommError.AffectedDataBytesOrElements = iLengthOfDataToWrite Then
            oCommunicationError = enCommunicationErrors.OK
        Else
            oCommunicationError = enCommunicationErrors.ReadWriteError
        End If

        Return oCommunicationError
    End Function


    ''' <summary>
    ''' Reads the dongle data into DongleDataImage. The dongle version is read first and decides the
    ''' size. If that read fails, the call returns before touching DongleDataImage, so the previous
    ''' image survives. Every later failure leaves it as an empty array or Nothing.
    ''' </summary>
    Private Function uploadDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK
        Dim oCommError As New SCommunicationError
        Dim iLengthOfDataToRead As Integer = C_DONGLEDATASIZE_REV0
        Dim bytarDongleData(iLengthOfDataToRead - 1) As Byte
        Dim iDongleVersion As Integer = 0

        If Not readIDDongleVersion(oConnectedControlboxInfo, iDongleVersion) Then Return enCommunicationErrors.ControlBoxNotConnected

        ' From here on, an early return leaves an empty array rather than the old image.
        DongleDataImage = New Byte() {}

        ' Only versions 0 and 1 pass this range test, and both end up reading
        ' C_DONGLEDATASIZE_REV0 bytes. Any other version, including 2 and negatives, returns
        ' DataSizeMismatch.
        If iDongleVersion >= 0 And iDongleVersion <= 1 Then
            If iDongleVersion = 0 Then
                iLengthOfDataToRead = C_DONGLEDATASIZE_REV0
            ElseIf iDongleVersion = 1 Then
                iLengthOfDataToRead = C_DONGLEDATASIZE_REV0 'Because RAM value in VM is given by emulator and In .rom template file there will be different size values, atm said to work with size from previous version
                iDongleVersion = 0

            ElseIf iDongleVersion >= 2 Then
                iLengthOfDataToRead = C_DONGLEDATASIZE_REV2
            End If

            bytarDongleData = New Byte(iLengthOfDataToRead - 1) {}
        Else
            '2.2 TD.2763.17
            Return enCommunicationErrors.DataSizeMismatch
        End If

        ' Unlike the write paths, an unreachable box here reports ControlBoxNotConnected rather
        ' than ReadWriteError.
        If Not (oConnectedControlboxInfo.IsControlboxInitialized And Me.IsCOMPortOpen) Then Return enCommunicationErrors.ControlBoxNotConnected
        
        ' The read proceeds if the box is alive or, failing that, if checkIsDongleConnected
        ' reports the dongle attached; only both failing aborts.
        checkCBIsAlive(oConnectedControlboxInfo, False)
        ' 2.3.0 TD.5181.71
        If Not (oConnectedControlboxInfo.IsControlboxAlive) AndAlso Not checkIsDongleConnected(oConnectedControlboxInfo, False) Then Return enCommunicationErrors.ControlBoxNotConnected
        '----------------------------------------------------------
        ' read dongle data
        '----------------------------------------------------------
        oCommError = oConnectedControlboxInfo.Controlbox.Read(EDataLocation.DONGLE_DATA, bytarDongleData, 83, iLengthOfDataToRead)
        ' More bytes than requested are accepted (>=), while the write paths demand an exact
        ' count.
        If Not oCommError.IsError AndAlso oCommError.AffectedDataBytesOrElements >= iLengthOfDataToRead Then
            DongleDataImage = bytarDongleData
            oCommunicationError = enCommunicationErrors.OK
        Else
            ' A failed read sets Nothing rather than an empty array, so callers must test for
            ' Nothing before using Length.
            DongleDataImage = Nothing
            oCommunicationError = enCommunicationErrors.ControlBoxNotConnected
        End If

        Return oCommunicationError
    End Function


    ''' <summary>
    ''' Writes DongleDataImage back to the dongle area. A missing or too-short image is rejected
    ''' before any communication. A longer image is accepted, but only its first
    ''' C_DONGLEDATASIZE_REV0 bytes are written.
    ''' </summary>
    Private Function downloadDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK
        Dim oCommError As New SCommunicationError
        Dim iLengthOfDataToWrite As Integer = C_DONGLEDATASIZE_REV0
        Dim bytarDongleData() As Byte

        bytarDongleData = DongleDataImage
        If bytarDongleData Is Nothing OrElse bytarDongleData.Length < iLengthOfDataToWrite Then Return enCommunicationErrors.ReadWriteError

        If Not (oConnectedControlboxInfo.IsControlboxInitialized And Me.IsCOMPortOpen) Then Return enCommunicationErrors.ReadWriteError

        '----------------------------------------------------------
        ' write dongle data
        '----------------------------------------------------------
        checkCBIsAlive(oConnectedControlboxInfo, False)
        ' As in formatDongle, the alive flag is refreshed immediately before it is tested.
        If Not oConnectedControlboxInfo.IsControlboxAlive Then Return enCommunicationErrors.ReadWriteError

        oCommError = oConnectedControlboxInfo.Controlbox.Write(EDataLocation.DONGLE_DATA, bytarDongleData, 83, iLengthOfDataToWrite)
        ' Only an exact byte count confirmed by the box counts as success.
        If Not oCommError.IsError AndAlso oCommError.AffectedDataBytesOrElements = iLengthOfDataToWrite Then
            oCommunicationError = enCommunicationErrors.OK
        Else
            oCommunicationError = enCommunicationErrors.ReadWriteError
        End If

        Return oCommunicationError
    End Function


    ''' <summary>
    ''' Writes the image and, only if that succeeds, reads it back and compares byte by byte. On a
    ''' clean pass DongleDataImage ends up holding the bytes read from the box.
    ''' </summary>
    Private Function downloadAndVerifyDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

        oCommunicationError = Me.downloadDongleData(oConnectedControlboxInfo)
        If oCommunicationError = enCommunicationErrors.OK Then
            oCommunicationError = verifyDongleDataUploadCompareCheck(oConnectedControlboxInfo)
        End If

        Return oCommunicationError
    End Function


    ''' <summary>
    ''' Runs the CRC and content check on freshly uploaded dongle data, then hands off to
    ''' verifyImage only if that passed. bCommit and iVerifyImageSize, which defaults to -1, are
    ''' forwarded unchanged along with LastCommitError.
    ''' </summary>
    Protected Function verifyDongleParameterFileAndDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                              ByVal bUseImageFileInfo As Boolean, _
                                                              Optional ByVal bCommit As Boolean = False, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
        ' The first failing stage's error is returned, and verifyImage is never reached after a
        ' dongle-data failure.
        Dim eCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

        eCommunicationError = verifyDongleDataUploadFormatAndCRC(oConnectedControlboxInfo, bUseImageFileInfo)
        If eCommunicationError = enCommunicationErrors.OK Then
            eCommunicationError = Me.verifyImage(oConnectedControlboxInfo, Me.LastCommitError, bCommit, True, iVerifyImageSize)
        End If

        Return eCommunicationError
    End Function


    ''' <summary>
    ''' Compares the current DongleDataImage with what the box returns on a fresh upload. A snapshot
    ''' is cloned first because uploadDongleData replaces DongleDataImage. With no image beforehand
    ''' the snapshot is empty, so any successful upload differs in length and fails verification.
    ''' </summary>
    Private Function verifyDongleDataUploadCompareCheck(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK
        ' A bound of -1 declares a zero-length array, not Nothing, so the Length comparison below
        ' never throws on the snapshot.
        Dim bytarDongleData(-1) As Byte

        If Me.DongleDataImage IsNot Nothing Then bytarDongleData = CType(Me.DongleDataImage.Clone, Byte())

        ' If the upload fails, its error is returned and DongleDataImage is left as
        ' uploadDongleData set it, not restored.
        oCommunicationError = uploadDongleData(oConnectedControlboxInfo)
        ' A successful upload guarantees DongleDataImage is not Nothing, so its Length can be read
        ' safely.
        If oCommunicationError = enCommunicationErrors.OK Then

            '----------------------------------
            ' Check if something was uploaded
            '----------------------------------
            If bytarDongleData.Length <> Me.DongleDataImage.Length Then
                Me.DongleDataImage = bytarDongleData
                Return enCommunicationErrors.VerificationError
            End If

            ' A length mismatch restores the snapshot before returning. Past that point both
            ' arrays have equal length, so indexing bytarDongleData in the loop stays in range.
            Dim bytarDongleDataCheck() As Byte = CType(Me.DongleDataImage.Clone, Byte())

            ' BugFix 8.1.2007
            For iDataIndex As Integer = 0 To bytarDongleDataCheck.Length - 1
                '----------------------------------
                ' compare uploaded data
                '----------------------------------
                If bytarDongleDataCheck(iDataIndex) <> bytarDongleData(iDataIndex) Then
                    ' On a mismatch, DongleDataImage gets back the image as it was before the
                    ' upload, not the bytes read back from the box.
                    Me.DongleDataImage = bytarDongleData
                    Return enCommunicationErrors.VerificationError
                End If
            Next
        End If

        ' Reaching here with OK means every byte matched, and DongleDataImage keeps the uploaded
        ' copy.
        Return oCommunicationError
    End Function


    ''' <summary>
    ''' Uploads the dongle data and checks it in two stages: first the trailing CRC via
    ''' checkDongleDataValid, then a field-level comparison. The comparison pits the parsed upload
    ''' against a freshly built expected SDongleData. bUseImageFileInfo is passed to buildDongleData
    ''' and decides what that expected data is built from.
    ''' </summary>
    Private Function verifyDongleDataUploadFormatAndCRC(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bUseImageFileInfo As Boolean) As enCommunicationErrors

        Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK

        Dim bytarDongleImage() As Byte = New Byte() {}

        If Me.DongleDataImage IsNot Nothing Then bytarDongleImage = CType(Me.DongleDataImage.Clone, Byte())

        ' Any upload failure is returned unchanged, and the CRC and parse stages are skipped.
        oCommunicationError = uploadDongleData(oConnectedControlboxInfo)
        If oCommunicationError = enCommunicationErrors.OK Then

            Dim bytarDongleData() As Byte = CType(Me.DongleDataImage.Clone, Byte())

            ' check checksum
            If Not checkDongleDataValid(bytarDongleData) Then Return enCommunicationErrors.VerificationError

            '--------------------------------------------------------------------------------------
            ' Parse the dongle data in a SDongleData instance and compare with the original file
            '--------------------------------------------------------------------------------------
            Dim oTempDongleData As New SDongleData(True)
            ' parseDongleData fills oTempDongleData. Only OK or UnknownDongleRevision continue to
            ' the comparison; any other result is returned as is.
            oCommunicationError = parseDongleData(oConnectedControlboxInfo, oTempDongleData)

            ' 2.3.0 TD.4310.80 
            If oCommunicationError = enCommunicationErrors.OK Or oCommunicationError = enCommunicationErrors.UnknownDongleRevision Then

                ' The dongle data is available in oTempDongleData, to build a new byte array, there is a method to do it:
                ' buildDongleData, for this call a new instance of SDongleData has to be created (otherwise the changes in the parameter
                ' oDongleDataParsed will not be visible to the caller)
                Dim oTempDongleData2 As New SDongleData(True)
                ' The parsed DongleVersion drives the build, and the empty byte array is what is
                ' passed as the source data. A failed build is reported as VerificationError.
                Dim blnValid As Boolean = buildDongleData(oConnectedControlboxInfo, oTempDongleData.DongleVersion, bUseImageFileInfo, New Byte() {}, oTempDongleData2)
                If blnValid Then
                    ' The comparison result replaces the parse result, so an UnknownDongleRevision
                    ' parse followed by a matching comparison returns whatever compareDongleData
                    ' reports.
                    oCommunicationError = oTempDongleData.compareDongleData(oTempDongleData2)
                Else
                    Return enCommunicationErrors.VerificationError
                End If
            End If
        End If

        Return oCommunicationError
    End Function


    ''' <summary>
    ''' Checks isBootloaderAlive on every entry of the given list, defaulting to
    ''' ConnectedControlboxInfoList. Failing entries go into the out list, which is always replaced
    ''' by a new list. An empty list returns True with an empty out list.
    ''' </summary>
    Protected Function isBootloaderAliveAllConnectedControlboxList(Optional ByRef lstNotConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

        If lstConnectedControlboxInfo Is Nothing Then lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        Dim bResult As Boolean = True
        lstNotConnectedControlboxInfo = New List(Of clsConnectedControlboxInfo)

        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

            If Not oConnectedControlboxInfo.isBootloaderAlive() Then
                bResult = False
                lstNotConnectedControlboxInfo.Add(oConnectedControlboxInfo)
            End If
        Next

        Return bResult
    End Function


    ''' <summary>
    ''' Convenience overload: detected bootloaders are added to ConnectedControlboxInfoList, and the
    ''' list passed for the ByRef result is a temporary whose contents are discarded.
    ''' </summary>
    Protected Function initBootloader(ByVal oLimitedDetectedDeviceEnumClass As EBootloaderClasses, _
                                      Optional ByVal oDeviceClassification As EDeviceClassifications = EDeviceClassifications.All) As Boolean

        Return initBootloader(oLimitedDetectedDeviceEnumClass, _
                              False, _
                              New List(Of clsConnectedControlboxInfo), _
                              oDeviceClassification)
    End Function

    ''' <summary>
    ''' Only affects initBootloader when a specific bootloader class is requested; a request for
    ''' None ignores it.
    ''' </summary>
    Property BootloaderFullRangeScan() As Boolean
        Get
            Return _BootloaderFullRangeScan
        End Get
        Set(ByVal Value As Boolean)
            _BootloaderFullRangeScan = Value
        End Set
    End Property

    ''' <param name="oDeviceClassification">See enum <see cref="EDeviceClassifications"></see></param>
    Protected Function initBootloader(ByVal oLimitedDetectedDeviceEnumClass As EBootloaderClasses, _
                                      ByVal bDoNotAddToConnectedDeviceList As Boolean, _
                                      ByRef lstConnectedBootloader As List(Of clsConnectedControlboxInfo), _
                                      Optional ByVal oDeviceClassification As EDeviceClassifications = EDeviceClassifications.All) As Boolean

        ' Detects connected bootloaders, wraps each one in a new clsConnectedControlboxInfo, and
        ' optionally makes them the connected-device list. True means the detected class is
        ' supported and every bootloader in BootloaderList reports IsAlive.
        Dim bChecksOK As Boolean = False
        Dim oConnectedBootloaderClass As EBootloaderClasses = EBootloaderClasses.None
        lstConnectedBootloader = New List(Of clsConnectedControlboxInfo)
        ' createNewConnectedControlboxInfo runs before detection, whether or not a bootloader is
        ' found afterward.
        If Not bDoNotAddToConnectedDeviceList Then createNewConnectedControlboxInfo()

        Dim bReturnValue As Boolean

        ' None means an unrestricted detection filtered only by classification; any other class
        ' limits the scan and also passes BootloaderFullRangeScan.
        Select Case oLimitedDetectedDeviceEnumClass
            Case EBootloaderClasses.None
                oConnectedBootloaderClass = CBCommunicationObject.GetConnectedBootloader(oDeviceClassification)
            Case Else
                oConnectedBootloaderClass = CBCommunicationObject.GetConnectedBootloader(oLimitedDetectedDeviceEnumClass, Me.BootloaderFullRangeScan, oDeviceClassification)
        End Select

        ' Only None and USBBootloader are rejected; every other class, listed or not, sets
        ' bChecksOK True. The extra Case groups change nothing in the result.
        Select Case oConnectedBootloaderClass
            Case EBootloaderClasses.None, EBootloaderClasses.USBBootloader
                bChecksOK = False
            Case EBootloaderClasses.SerialBootloader, EBootloaderClasses.SerialXL, _
                 EBootloaderClasses.SystemXL, EBootloaderClasses.SRV06x, EBootloaderClasses.VGEM, _
                EBootloaderClasses.CBC06x, EBootloaderClasses.SystemLITE, EBootloaderClasses.CBCMOB
                bChecksOK = True
            Case EBootloaderClasses.SRV063, EBootloaderClasses.MVR1D, EBootloaderClasses.Combi3 _
                    , EBootloaderClasses.MDF1, EBootloaderClasses.MDF2
                bChecksOK = True
            Case Else
                bChecksOK = True
        End Select

        ' When detection is rejected, this False is returned with lstConnectedBootloader left
        ' empty and the connected list unchanged.
        bReturnValue = bChecksOK

        If bChecksOK Then

            Dim oControlboxInfoList As New List(Of clsConnectedControlboxInfo)

            ' Entries are kept in BootloaderList order. An empty BootloaderList with a supported
            ' class returns True and leaves ConnectedControlboxInfoList unchanged.
            For Each oBootloader As Communication.Base.BL.IBootloader In CBCommunicationObject.BootloaderList
                Dim oConnectedControlboxInfo As New clsConnectedControlboxInfo(SessionData)
                oConnectedControlboxInfo.Bootloader = oBootloader

                ' A bootloader that is not alive makes the result False, but it is still added to
                ' the list so callers can see it.
                If bChecksOK Then bReturnValue = bReturnValue And CType(oBootloader, Communication.Base.IDevice).IsAlive
                oControlboxInfoList.Add(oConnectedControlboxInfo)
            Next

            lstConnectedBootloader = oControlboxInfoList

            ' The connected list is replaced, not merged, and only when adding is allowed and at
            ' least one bootloader was found.
            If Not bDoNotAddToConnectedDeviceList AndAlso oControlboxInfoList.Count > 0 Then
                Me.ConnectedControlboxInfoList = oControlboxInfoList
            End If
        End If

        Return bReturnValue
    End Function


    ''' <summary>
    ''' Builds two dictionaries keyed by the same entries: the returned one maps each entry to its
    ''' short info string, and the ByRef one maps it to the software version string. Entries whose
    ''' info cannot be read map to empty strings rather than being omitted. The same instance
    ''' appearing twice in the list makes Dictionary.Add throw.
    ''' </summary>
    Protected Function getBootloaderVersionInfoAllConnectedControlboxList(Optional ByRef dictBootloaderVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)

        If lstConnectedControlboxInfo Is Nothing Then lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        Dim dictBootloaderInfo As New Dictionary(Of clsConnectedControlboxInfo, String)
        dictBootloaderVersion = New Dictionary(Of clsConnectedControlboxInfo, String)

        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim strBootloaderVersion As String = ""
            Dim strInfo As String = getBootloaderVersionInfo(oConnectedControlboxInfo, strBootloaderVersion)
            dictBootloaderInfo.Add(oConnectedControlboxInfo, strInfo)
            dictBootloaderVersion.Add(oConnectedControlboxInfo, strBootloaderVersion)
        Next

        Return dictBootloaderInfo
    End Function


    ''' <summary>
    ''' Uses the bootloader's cached info when it is already initialized; otherwise reads it via
    ''' readBootloaderInfo. Both strings come from the bootloader object's properties, not from the
    ''' local StructBootloaderInfo. On a failed read both are empty.
    ''' </summary>
    Protected Function getBootloaderVersionInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                Optional ByRef strBootloaderVersion As String = "") As String

        Dim strBootloaderInfo As String = ""
        If oConnectedControlboxInfo.IsBootloaderInitialized Then
            strBootloaderInfo = oConnectedControlboxInfo.BootloaderShortInfoString
            strBootloaderVersion = oConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.SWVersion.ToString
        Else
            Dim bResult As Boolean
            Dim oBootloaderVersionInfo As New Communication.Base.BL.DataTypes.StructBootloaderInfo

            bResult = Me.readBootloaderInfo(oConnectedControlboxInfo, oBootloaderVersionInfo)
            If bResult Then
                strBootloaderInfo = oConnectedControlboxInfo.BootloaderShortInfoString
                strBootloaderVersion = oConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.SWVersion.ToString
            Else
                strBootloaderInfo = ""
                strBootloaderVersion = ""
            End If
        End If

        Return strBootloaderInfo
    End Function


    ''' <summary>
    ''' Connects, calls GetVersion, and disconnects; the result is GetVersion's Boolean. If Connect
    ''' or GetVersion throws, the Catch returns False and Disconnect is skipped for that call.
    ''' </summary>
    Private Function readBootloaderInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oBootloaderInfo As Communication.Base.BL.DataTypes.StructBootloaderInfo) As Boolean

        If oConnectedControlboxInfo.Bootloader Is Nothing Then Return False

        Try
            CType(oConnectedControlboxInfo.Bootloader, Communication.Base.IDevice).Connect()

            ' Assigning to the function name sets the return value without leaving the method, so
            ' Disconnect still runs.
            readBootloaderInfo = oConnectedControlboxInfo.Bootloader.GetVersion(oBootloaderInfo)

            CType(oConnectedControlboxInfo.Bootloader, Communication.Base.IDevice).Disconnect()
        Catch ex As Exception
            readBootloaderInfo = False
        End Try
    End Function

    
    ''' <summary>
    ''' Reads the bootloader version of every entry, storing successes in dictBLVersion and
    ''' reporting False if any read fails. Failing entries are only visible to the caller when a
    ''' list was passed in; if it is omitted, the new list created here is local and discarded.
    ''' </summary>
    Protected Function readBLVersionAllConnectedControlboxList(ByRef dictBLVersion As Dictionary(Of clsConnectedControlboxInfo, Version), Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

        If lstConnectedControlboxInfo Is Nothing Then lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        Dim bResult As Boolean = True
        If lstConnectedControlboxInfoWithErrors Is Nothing Then lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
        dictBLVersion = New Dictionary(Of clsConnectedControlboxInfo, Version)

        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim oBLVersion As New Version
            Dim bOK As Boolean = readBLVersion(oConnectedControlboxInfo, oBLVersion)
            If bOK Then
                dictBLVersion.Add(oConnectedControlboxInfo, oBLVersion)
            Else
                bResult = False
                lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
            End If
        Next
        Return bResult
    End Function


    ''' <summary>
    ''' Tries the BOOTLOADERVERSION ID first and falls back to BOOTLOADER_VERSION only when that
    ''' read reports an error. No initialization check is made before Controlbox.DeviceType is used.
    ''' Any exception, such as a reply buffer too short to index, returns False and may leave
    ''' oBLVersion unchanged.
    ''' </summary>
    Protected Function readBLVersion(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                     ByRef oBLVersion As Version) As Boolean

        Dim oCommError As New SCommunicationError
        Dim blnReturnValue As Boolean = False
        Dim bytCBIDData() As Byte
        Dim iReceivedDataLength As Integer = 0

        bytCBIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.BOOTLOADERVERSION, _
                                                                                             oConnectedControlboxInfo.Controlbox.DeviceType)
        Array.Clear(bytCBIDData, LENGTH_ZERO, bytCBIDData.Length)

        oCommError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.BOOTLOADERVERSION, bytCBIDData, iReceivedDataLength)

        Try
            ' A byte count can never be negative, so this test adds nothing beyond IsError. A
            ' short reply still yields a version built from the zeroed buffer bytes.
            If Not oCommError.IsError AndAlso iReceivedDataLength >= LENGTH_ZERO Then

                ' A valid BOOTLOADERVERSION reply gives major and minor from bytes 0 and 1, with the
                ' build always 0. Only a failed read falls through to BOOTLOADER_VERSION.
                Dim val As Version = New Version(bytCBIDData(0), bytCBIDData(1), 0)
                oBLVersion = val
                blnReturnValue = True

            Else

                bytCBIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.BOOTLOADER_VERSION, _
                                                                                                     oConnectedControlboxInfo.Controlbox.DeviceType)
                Array.Clear(bytCBIDData, LENGTH_ZERO, bytCBIDData.Length)

                oCommError = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.BOOTLOADER_VERSION, bytCBIDData, iReceivedDataLength)

                If Not oCommError.IsError AndAlso iReceivedDataLength >= LENGTH_ZERO Then

                    ' In this layout the build is little-endian in bytes 2 and 3. For example,
                    ' byte 2 = &H34 and byte 3 = &H12 give build &H1234 = 4660.
                    Dim val As Version = New Version(bytCBIDData(0), _
                                                bytCBIDData(1), _
                                                ((CInt(bytCBIDData(3)) << 8) + bytCBIDData(2)))

                    oBLVersion = val
                    blnReturnValue = True
                Else
                    ' On total failure the version is set to 0.0.0, so callers get a defined value
                    ' even when False is returned.
                    oBLVersion = New Version(0, 0, 0)
                    blnReturnValue = False
                End If

            End If

        Catch ex As Exception
            blnReturnValue = False
        End Try

        Return blnReturnValue
    End Function

    ''' <summary>
    ''' Fetches the control box version info and, on success, refreshes the displayed control box
    ''' name. An uninitialized box returns OK without any communication, and any remaining error
    ''' maps to ControlBoxNotResponding.
    ''' </summary>
    Private Function updateGetVersionInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim oCommunicationError As enCommunicationErrors = enCommunicationErrors.OK
        Dim oCommError As New SCommunicationError
        Dim oVersionInfo As New Communication.Base.CB.DataTypes.StructVersionInfo

        If Not oConnectedControlboxInfo.IsControlboxInitialized Then Return oCommunicationError

        Try
            oCommError = oConnectedControlboxInfo.Controlbox.GetVersion(oVersionInfo)

            Dim iRetryNumber As Integer = 0
            ' After a failed first call this makes at most three more attempts, four calls in all,
            ' sleeping C_DONGLEDATA_FILENAME_SIZE milliseconds after the first and second retries.
            ' The third retry exits without sleeping.
            While oCommError.IsError
                iRetryNumber += 1
                oCommError = oConnectedControlboxInfo.Controlbox.GetVersion(oVersionInfo)

                If iRetryNumber >= 3 Then Exit While
                System.Threading.Thread.Sleep(C_DONGLEDATA_FILENAME_SIZE)
            End While

            If Not oCommError.IsError Then
                ' 2.2 TD.3692.80
                readAndSetDisplayedControlboxNameToConnectedCBInfo(oConnectedControlboxInfo)
            End If

        Catch ex As Exception
            ' Exceptions from GetVersion or the name refresh are wrapped as unknownError, so they
            ' also end up as ControlBoxNotResponding.
            oCommError = New SCommunicationError(ECommunicationError.unknownError, ex)
        End Try

        If oCommError.IsError Then
            Return enCommunicationErrors.ControlBoxNotResponding
        End If

        Return oCommunicationError
    End Function


End Class

End Namespace
