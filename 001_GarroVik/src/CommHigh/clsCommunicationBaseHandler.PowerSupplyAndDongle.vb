' Adds power-supply parameter transfer, build-number reads, dongle detection and the dongle data
' record to the communication handler. Power-supply parameters travel as hex strings:
' uploadPowerSupplyParameter reads raw bytes into one, while downloadPowerSupplyParameter and
' verifyPowerSupplyParameter turn one back into bytes for the control box. The dongle record is a
' fixed-layout byte image with a trailing CRC16-CCITT. buildDongleData fills it from either the
' loaded parameter file or the session firmware, parseDongleData decodes it back into an
' SDongleData, and the two meet through the shared DongleDataImage field. parametrizeDongle writes
' that record and then the EEPROM image; uploadDongle reads the record back and then uploads the
' image.
Option Explicit On

Imports System.IO
Imports GarroVik.Communication
Imports GarroVik.Communication.Accessory

#If IMPORT_SQLSERVER Then
Imports COMMON = Common
#Else
Imports GarroVik.Common
#End If

Imports GarroVik.Common.Structures.FileXmlZip
Imports GarroVik.Common.XmlStructures.UserSettingsVersion0

Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.CAN.Accessory
Imports GarroVik.ObjectData
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.Tools.Utilities

Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler
    Implements IDisposable

    ''' <summary>
    ''' Works only when the first connected control box is a LOGIClink; any other device returns
    ''' kApplInvalidModeOrFunction without touching the box. The commit runs only if bCommit is set
    ''' and the unset itself succeeded, so a failed unset is reported as kCommErr_WriteErro and
    ''' never committed.
    ''' </summary>
    Protected Function unsetParameter(ByRef ErrorPacketInfo As SPacketInfo, ByVal oParameterType As LOGIClink.EParameterLayers, ByVal iParameterID As Integer, ByVal bFirstWrite As Boolean, ByVal bCommit As Boolean) As enCommunicationErrors
        Dim iResult As enCommunicationErrors = 0
        If FirstConnectedControlboxInfo.Controlbox.DeviceType = EDevice.LOGIClink Then
            If CType(FirstConnectedControlboxInfo.Controlbox, LOGIClink).UnsetParameter(oParameterType, iParameterID, bFirstWrite).IsError Then
                iResult = enCommunicationErrors.kCommErr_WriteErro
            End If
            ' The commit targets the same parameter layer that was unset, on the same first
            ' connected box.
            If bCommit Then
                If iResult = 0 Then
                    iResult = commitSingleParameter(FirstConnectedControlboxInfo, oParameterType)
                End If
            End If
        Else
            iResult = enCommunicationErrors.kApplInvalidModeOrFunction
        End If
        Return iResult
    End Function
    ''' <summary>
    ''' The out string is cleared before loading, so a caller never sees a value left over from an
    ''' earlier call, even if the loader fails before assigning it.
    ''' </summary>
    Public Function loadLPCParameterFile(ByVal strPath As String, ByRef sPowerSupplyParameter As String, ByRef sVersion As String) As enCommunicationErrors
        sPowerSupplyParameter = String.Empty
        ' Pumps pending Windows Forms messages once before the blocking file load, so the UI can
        ' repaint first.
        Call System.Windows.Forms.Application.DoEvents()
        Return XmlZipFileHandler.loadLPCParameterFile(strPath, sPowerSupplyParameter, sVersion)
    End Function
    Public Function saveLPCParameterFile(ByVal strFilename As String, ByVal sPowerSupplyParameter As String) As enCommunicationErrors
        Return XmlZipFileHandler.saveLPCParameterFile(strFilename, sPowerSupplyParameter)
    End Function
    ''' <summary>
    ''' Reads up to 256 bytes in a single call and returns them as a hex string. On a read error the
    ''' string is set empty and kCommErr_ReadError is returned.
    ''' </summary>
    Protected Function uploadPowerSupplyParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef sPowerSupplyParameter As String) As enCommunicationErrors
        Dim iReturnCode As enCommunicationErrors = 0

        Dim oCommError As New SCommunicationError(True)

        Dim ReadBuffer(255) As Byte
        oCommError = oConnectedControlboxInfo.Controlbox.Read(ReadBuffer, 0, ReadBuffer.Length)
        If oCommError.IsError Then
            sPowerSupplyParameter = ""
            iReturnCode = enCommunicationErrors.kCommErr_ReadError
        Else
            ' AffectedDataBytesOrElements gives the count actually read, and only that many bytes
            ' are kept. For example, 3 bytes read gives a 3-element array and a hex string built
            ' from those 3 bytes. A count of 0 gives an empty array.
            Dim iBuffReadSize As Integer = oCommError.AffectedDataBytesOrElements
            Dim ReadBufferTrimm(iBuffReadSize - 1) As Byte
            Array.Copy(ReadBuffer, ReadBufferTrimm, iBuffReadSize)
            sPowerSupplyParameter = clsConvert.convertBytesToHexString(ReadBufferTrimm)
        End If
        Return iReturnCode
    End Function
    ''' <summary>
    ''' The hex string is converted before the device check, so a malformed string can fail here
    ''' even for a box that is not a LOGICpower. Only LOGICpower boxes can verify; every other box
    ''' gets kApplInvalidModeOrFunction.
    ''' </summary>
    Protected Function verifyPowerSupplyParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal sPowerSupplyParameter As String, ByVal oVersion As System.Version) As enCommunicationErrors
        Dim iReturnCode As enCommunicationErrors

        Dim oCommError As New SCommunicationError(True)

        Dim VerifyBuffer() As Byte = clsConvert.convertHexStringToBytes(sPowerSupplyParameter)

        If Not (TypeOf oConnectedControlboxInfo.Controlbox Is LOGICpower) Then
            iReturnCode = enCommunicationErrors.kApplInvalidModeOrFunction
        Else
            oCommError = CType(oConnectedControlboxInfo.Controlbox, LOGICpower).Verify(oVersion, VerifyBuffer)
            If oCommError.IsError Then
                ' Every verify failure, whatever its cause, is reported as an invalid checksum.
                iReturnCode = enCommunicationErrors.kCommErr_VerifyInvalidChecksum
            Else
                iReturnCode = 0
            End If
        End If
        Return iReturnCode
    End Function
    ''' <summary>
    ''' Writes the hex-decoded bytes with the given version in a single Write call; any error
    ''' becomes kCommErr_WriteErro.
    ''' </summary>
    Protected Function downloadPowerSupplyParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal sPowerSupplyParameter As String, ByVal oVersion As System.Version) As enCommunicationErrors
        Dim iReturnCode As enCommunicationErrors = 0

        Dim oCommError As New SCommunicationError(True)

        Dim WriteBuffer() As Byte = clsConvert.convertHexStringToBytes(sPowerSupplyParameter)

        oCommError = oConnectedControlboxInfo.Controlbox.Write(oVersion, WriteBuffer, 0, WriteBuffer.Length)

        If oCommError.IsError Then
            iReturnCode = enCommunicationErrors.kCommErr_WriteErro
        End If
        Return iReturnCode
    End Function
    ''' <summary>
    ''' Verification runs only after a successful write and checks the same hex string and version
    ''' against the box. The first nonzero code is returned.
    ''' </summary>
    Protected Function downloadAndVerifyPowerSupplyParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal sPowerSupplyParameter As String, ByVal oVersion As System.Version) As enCommunicationErrors
        Dim iReturnCode As enCommunicationErrors = 0

        iReturnCode = downloadPowerSupplyParameter(oConnectedControlboxInfo, sPowerSupplyParameter, oVersion)

        If iReturnCode = 0 Then
            iReturnCode = verifyPowerSupplyParameter(oConnectedControlboxInfo, sPowerSupplyParameter, oVersion)
        End If

        Return iReturnCode

    End Function

    ''' <summary>
    ''' Every box in the list gets an entry in dictBuildNr, including boxes whose read failed, which
    ''' carry build number 0. Failed boxes are also listed with their error code. Both dictionaries
    ''' are always replaced with new ones. The return value is the error of the last failing box, or
    ''' 0 if none failed.
    ''' </summary>
    Protected Function readBuildNrAllConnectedControlboxList(ByRef dictBuildNr As Dictionary(Of clsConnectedControlboxInfo, Integer), ByRef Optional dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
        If lstConnectedControlboxInfo Is Nothing Then
            ' With no list passed, all boxes of this handler are read.
            lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
        End If

        Dim iResult As enCommunicationErrors = 0
        dictBuildNr = New Dictionary(Of clsConnectedControlboxInfo, Integer)
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        Dim iReadResultSingle As enCommunicationErrors

        Dim BuildNr As Integer
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            iReadResultSingle = readBuildNr(oConnectedControlboxInfo, BuildNr)
            ' Dictionary.Add throws if the same box appears twice in the list.
            dictBuildNr.Add(oConnectedControlboxInfo, BuildNr)
            If Not (iReadResultSingle = 0) Then
                iResult = iReadResultSingle
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, iReadResultSingle)
            End If
        Next
        Return iResult
    End Function

    ''' <summary>
    ''' Returns the build number through intBuildNr, or 0 on any failure. An uninitialized box fails
    ''' at once with kApplControlboxNotInitialized.
    ''' </summary>
    Protected Function readBuildNr(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef intBuildNr As Integer) As enCommunicationErrors
        Dim iResult As enCommunicationErrors = 0

        Dim iCount As Integer = 0
        intBuildNr = 0

        If Not (oConnectedControlboxInfo.IsControlboxInitialized) Then
            iResult = enCommunicationErrors.kApplControlboxNotInitialized
            Return iResult
        End If

        Dim iControlboxIDLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.BUILD_NR, oConnectedControlboxInfo.Controlbox.DeviceType)

        Dim aryBuildNr() As Byte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.BUILD_NR, oConnectedControlboxInfo.Controlbox.DeviceType)
        ' The buffer is zeroed so that stale content cannot leak into the converted number.
        Array.Clear(aryBuildNr, 0, aryBuildNr.Length)

        ' iCount receives the number of bytes the low-level read delivered.
        readIDDataLowLevelRetry(oConnectedControlboxInfo, ECBIDData.BUILD_NR, aryBuildNr, iCount, 1, CType(&HFF, ControlBoxXCP.EXCPErrorPacketCode))

        ' The value is accepted only when exactly the expected ID length arrived. A short or long
        ' read gives kCommErr_GetVersionInfo and leaves intBuildNr at 0.
        If iCount = iControlboxIDLength Then
            intBuildNr = clsConvert.convertByteArray2Int32(aryBuildNr, 0, aryBuildNr.Length, False)
        Else
            iResult = enCommunicationErrors.kCommErr_GetVersionInfo
        End If
        Return iResult
    End Function

    ''' <summary>
    ''' Computes the checksum over the whole array.
    ''' </summary>
    Public Function calculateCRC16CCITT(ByRef aData As Byte()) As Integer
        Return ControlBoxXCP.CalculateCRC16CCITT1021(aData, aData.Length)
    End Function
    ''' <summary>
    ''' Lets a caller checksum just a prefix of a buffer. buildDongleData does the same directly on
    ''' its record, leaving out the last two CRC bytes.
    ''' </summary>
    Public Function calculateCRC16CCITT(ByRef aData As Byte(), ByVal iLength As Integer) As Integer
        Return ControlBoxXCP.CalculateCRC16CCITT1021(aData, iLength)
    End Function

    ''' <summary>
    ''' Dongle support is read from the shared communication object's control box, while
    ''' multi-device support and the dongle state are read from the box passed in. In both early-out
    ''' cases the method returns False and leaves the box's IsDongleConnected flag unchanged. Only
    ''' the polling path writes that flag.
    ''' </summary>
    Protected Function checkIsDongleConnected(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bFastMode As Boolean) As Boolean
        Dim bReturn As Boolean = False
        Dim bFlagDongleIsConnected As Boolean = False

        Dim oDongleConn As EDongleConnectionState = EDongleConnectionState.DISCONNECTED
        Dim iMaxRetries As Integer = 3

        If Not (Me.CBCommunicationObject.ControlBox.ControlboxVersionInfo.DongleSupport) Then
            bFlagDongleIsConnected = False
        ElseIf (Me.IsMultiDeviceSystemConnected OrElse oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport) Then
            bFlagDongleIsConnected = False
            'single controlbox connected --> use direct mode
        Else
            Dim iCount As Integer
            ' Runs from 0 To 3, so at most four reads with a 50 ms pause after each unfinished
            ' attempt, roughly 200 ms of sleeping in the worst case.
            For iCount = 0 To iMaxRetries
                bFlagDongleIsConnected = readIDDongleConnectionState(oConnectedControlboxInfo, oDongleConn)
                ' Polling stops early in two cases: fast mode after a failed read, or any
                ' successful read reporting a nonzero state. Otherwise the loop keeps retrying,
                ' even after a successful read, while the state is still zero.
                If (bFastMode And Not bFlagDongleIsConnected) Or (bFlagDongleIsConnected And oDongleConn <> 0) Then
                    Exit For
                Else
                    System.Threading.Thread.Sleep(50)
                End If
            Next
            ' True only when the last read succeeded and reported CONNECTED; any other state
            ' counts as not connected.
            bReturn = (bFlagDongleIsConnected And oDongleConn = EDongleConnectionState.CONNECTED)
            oConnectedControlboxInfo.IsDongleConnected = bReturn
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' The record is always built for the dongle revision the box reports. Only the download step
    ''' varies: with bVerifyDongleData it is followed by a verify. The EEPROM image goes down only
    ''' after the record succeeded, either verified (with iVerifyImageSize) or plain (with bCommit).
    ''' </summary>
    Protected Function parametrizeDongle(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bCommit As Boolean, ByVal bVerifyDongleData As Boolean, ByVal bVerifyEpromImage As Boolean, ByVal bUseImageFile As Boolean, Optional ByVal iVerifyImageSize As Integer = -1) As enCommunicationErrors
        Dim iResult As enCommunicationErrors = 0

        Dim iSupportedConfigVersion As Integer = 0
        ' If the supported revision cannot be read, revision 0 is used.
        If Not readIDSupportedDongleVersion(oConnectedControlboxInfo, iSupportedConfigVersion) Then
            iSupportedConfigVersion = 0
        End If

        If bVerifyDongleData Then
            If buildDongleData(oConnectedControlboxInfo, iSupportedConfigVersion, bUseImageFile) Then
                iResult = downloadAndVerifyDongleData(oConnectedControlboxInfo)
            Else
                ' A record that cannot be built is reported with this checksum code, and nothing
                ' is downloaded.
                iResult = enCommunicationErrors.kCommErr_InvalidPORChecksum
            End If
        Else
            If buildDongleData(oConnectedControlboxInfo, iSupportedConfigVersion, bUseImageFile) Then
                iResult = downloadDongleData(oConnectedControlboxInfo)
            Else
                iResult = enCommunicationErrors.kCommErr_InvalidPORChecksum
            End If
        End If

        If iResult = 0 Then
            If bVerifyEpromImage Then
                iResult = downloadImageAndVerify(oConnectedControlboxInfo, bUseImageFile, Me.LastCommitError, True, True, iVerifyImageSize)
            Else
                iResult = downloadImage(oConnectedControlboxInfo, bCommit, True, bUseImageFile, Me.LastCommitError, True, True)
            End If
        End If
        Return iResult
    End Function

    ''' <summary>
    ''' Reads and parses the dongle record first, which also stores it on the box. The image upload
    ''' runs only if that succeeded.
    ''' </summary>
    Protected Function uploadDongle(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        Dim iResult As enCommunicationErrors = 0

        iResult = readDongleDataImage(oConnectedControlboxInfo)

        If iResult = 0 Then
            'Upload image from connected dongle
            iResult = uploadImage(oConnectedControlboxInfo, True, -1)
        End If

        Return iResult
    End Function

    ''' <summary>
    ''' Returns the version text from the box's stored dongle record, or empty strings if reading
    ''' the record failed.
    ''' </summary>
    Protected Function readAndGetConnectedDongleVersionInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strConfigVersion As String) As String
        readAndGetConnectedDongleVersionInfo = ""
        strConfigVersion = ""

        If readDongleDataImage(oConnectedControlboxInfo) = 0 Then
            readAndGetConnectedDongleVersionInfo = oConnectedControlboxInfo.getConnectedDongleVersionInfo(strConfigVersion)
        End If
    End Function
    ''' <summary>
    ''' Stores the parsed record on the box on success. On failure it stores a fresh default record
    ''' instead, so no earlier dongle's data survives a failed read.
    ''' </summary>
    Protected Function readDongleDataImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        Dim oParsedDongleData As New clsCommunicationBaseHandler.SDongleData(True)
        Dim iReturnCode As enCommunicationErrors = readDongleDataImage(oConnectedControlboxInfo, oParsedDongleData)
        If iReturnCode = 0 Then
            oConnectedControlboxInfo.ConnectedDongle = oParsedDongleData
        Else
            oConnectedControlboxInfo.ConnectedDongle = New clsCommunicationBaseHandler.SDongleData(True)
        End If
        Return iReturnCode
    End Function
    ''' <summary>
    ''' parseDongleData takes its bytes from the DongleDataImage field rather than from an argument,
    ''' so whatever uploadDongleData leaves there is what gets parsed. Parsing is skipped if the
    ''' upload failed.
    ''' </summary>
    Protected Function readDongleDataImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oParsedDongleData As clsCommunicationBaseHandler.SDongleData) As enCommunicationErrors
        Dim iResult As enCommunicationErrors = 0

        oParsedDongleData = New clsCommunicationBaseHandler.SDongleData(True)

        iResult = uploadDongleData(oConnectedControlboxInfo)

        If iResult = 0 Then
            iResult = parseDongleData(oConnectedControlboxInfo, oParsedDongleData)
        End If

        Return iResult
    End Function

    ''' <summary>
    ''' Writes the built image into the shared DongleDataImage only on success; on failure the
    ''' previous image stays in place.
    ''' </summary>
    Protected Function buildDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal iDongleRev As Integer, ByVal bUseImageFile As Boolean) As Boolean
        Dim btBinaryImage() As Byte = {}
        Dim oDongleData As New clsCommunicationBaseHandler.SDongleData(True)
        Dim bReturn As Boolean = buildDongleData(oConnectedControlboxInfo, iDongleRev, bUseImageFile, btBinaryImage, oDongleData)
        If bReturn Then
            DongleDataImage = btBinaryImage
        End If
        Return bReturn
    End Function
    ''' <summary>
    ''' Builds the dongle record in this order: revision byte, product type (plain, or packed with
    ''' the variant plus a spare byte), config version, build number, display name, branding, file
    ''' name, user/PC info, date/time info, a zero byte, and a CRC16 in the last two bytes. Any
    ''' exception returns False, leaving btBinaryImage untouched and oDongleData holding whatever
    ''' was filled before the exception.
    ''' </summary>
    Public Function buildDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal iDongleRev As Integer, ByVal bUseImageFile As Boolean, ByRef btBinaryImage() As Byte, ByRef oDongleData As clsCommunicationBaseHandler.SDongleData) As Boolean

        Dim bReturn As Boolean = False
        Dim iDataSize As Integer = C_DONGLEDATASIZE_REV2
        Dim iCount As Integer = 0

        oDongleData = New clsCommunicationBaseHandler.SDongleData(True)

        ' Revisions above 1 are clamped to 1, and 1 is then written as revision 0. So any
        ' nonnegative request, for example 2, yields a revision 0 record of C_DONGLEDATASIZE_REV0
        ' bytes.
        If iDongleRev > 1 Then
            iDongleRev = 1
        End If

        If iDongleRev = 0 Then
            iDataSize = C_DONGLEDATASIZE_REV0
        ElseIf iDongleRev = 1 Then
            iDataSize = C_DONGLEDATASIZE_REV0
            iDongleRev = 0
        ElseIf iDongleRev >= 2 Then
            iDataSize = C_DONGLEDATASIZE_REV2
        End If

        ' Fixed-size fields are copied into a zero-filled array, so unused bytes stay 0.
        Dim btData(iDataSize - 1) As Byte
        oDongleData.DongleVersion = iDongleRev
        btData(0) = CType(iDongleRev, Byte)
        iCount += 1

        Try
            Dim iDevice As EDevice

            If bUseImageFile Then
                iDevice = Me.XmlZipFileHandler.ParameterFile.ControlboxTypeEn
            Else
                iDevice = Me.SessionData.getControlbox.DeviceTypeEn
            End If

            Dim iInternalProductType As EInternalProductType
            ' Without a product type for the device, no record can be built and False is returned.
            If Not oConnectedControlboxInfo.getProductType(iDevice, iInternalProductType) Then
                Return False
            End If
            oDongleData.InternalProductType = iInternalProductType
            oDongleData.DeviceType = iDevice

            If iDongleRev = 0 Then
                ' Revision 0 stores the product type as two bytes.
                Array.Copy(clsConvert.convertInteger2ByteArray(CType(iInternalProductType, Integer), 2), 0, btData, iCount, 2)
                iCount += 2
            ElseIf iDongleRev >= 1 Then
                Dim aryProduct As Byte() = New Byte(1) {}

                Dim oVariant As EInternalProductVariant
                If Not oConnectedControlboxInfo.getProductDefaultVariant(iDevice, oVariant) Then
                    oVariant = EInternalProductVariant.NOT_DEFINED
                End If

                aryProduct(0) = CType(iInternalProductType And &HFF, Byte)
                ' Packs 12 bits of product type and 4 bits of variant into two bytes. For example,
                ' type 0x123 with variant 2 gives 0x23 and 0x21. parseDongleData reverses this to
                ' 0x23 + (0x1 << 8) = 0x123 and variant 2.
                aryProduct(1) = CType(((iInternalProductType >> 8) And &HF) + (((oVariant) And &HF) << 4), Byte)

                btData(iCount) = aryProduct(0)
                btData(iCount + 1) = aryProduct(1)
                iCount += 2

                ' Spare byte, left as 0.
                Array.Copy(New Byte(0) {}, 0, btData, iCount, 1)
                iCount += 1
            End If

            Dim oVersion As System.Version
            If bUseImageFile Then
                oVersion = Me.XmlZipFileHandler.ParameterFile.ConfigRevisionVersion
            Else
                oVersion = Me.SessionData.getFirmware.ConfigRevisionVersion
            End If
            oDongleData.ConfigVersion = oVersion
            ' Stored as Major, Minor, Build low byte, Build high byte. For example, 3.2.300
            ' becomes 3, 2, 0x2C, 0x01. A Major or Minor above 255 cannot convert to Byte; the
            ' exception is caught and the method returns False.
            Array.Copy(New Byte() {CType(oVersion.Major, Byte), CType(oVersion.Minor, Byte), CType(oVersion.Build And &HFF, Byte), CType((oVersion.Build And &HFF00) >> 8, Byte)}, 0, btData, iCount, 4)
            iCount += 4

            Dim iBuildNr As Integer = 0
            If bUseImageFile Then
                iBuildNr = Me.XmlZipFileHandler.ParameterFile.BuildNr
            Else
                Dim oParamSet As clsParameterSetCollection = Me.SessionData.getFirmware.ActiveParameterSetCollection
                If Not oParamSet Is Nothing Then
                    iBuildNr = oParamSet.BuildNr
                Else
                    iBuildNr = 0
                End If
            End If
            oDongleData.BuildNr = iBuildNr
            ' Only one byte of the build number is stored, and parseDongleData reads it back as a
            ' single byte.
            Array.Copy(clsConvert.convertInteger2ByteArray(iBuildNr, 1), 0, btData, iCount, 1)
            iCount += 1

            If (iDongleRev >= 1) Then
                Array.Copy(New Byte(0) {}, 0, btData, iCount, 1)
                iCount += 1
            End If

            Dim strDisplayedControlboxName As String = ""
            If bUseImageFile Then
                If Me.XmlZipFileHandler.ParameterFile.HasDisplayedControlboxName Then
                    strDisplayedControlboxName = Me.XmlZipFileHandler.ParameterFile.DisplayedControlboxName
                Else
                    strDisplayedControlboxName = ""
                End If
            Else
                Dim oParamSet As clsParameterSetCollection = Me.SessionData.getFirmware.ActiveParameterSetCollection
                If Not oParamSet Is Nothing Then
                    If oParamSet.HasDisplayedControlboxName Then
                        strDisplayedControlboxName = oParamSet.DisplayedControlboxName
                    Else
                        strDisplayedControlboxName = ""
                    End If
                Else
                    strDisplayedControlboxName = ""
                End If
            End If

            ' Longer names are cut to the field size. Shorter names are zero-padded by the array
            ' below, and parseDongleData trims those NUL characters off again.
            If (strDisplayedControlboxName.Length > C_DONGLEDATA_DISPLAYEDCBNAME_SIZE) Then
                strDisplayedControlboxName = strDisplayedControlboxName.Substring(0, C_DONGLEDATA_DISPLAYEDCBNAME_SIZE)
            End If
            oDongleData.DisplayedControlboxName = strDisplayedControlboxName

            'Charset is ascii! (default in bsl)
            Dim btDisplayedControlboxName(C_DONGLEDATA_DISPLAYEDCBNAME_SIZE - 1) As Byte
            ' Asc uses the current ANSI code page, the same code page parseDongleData decodes
            ' with, so names in that code page round-trip.
            For iCount2 As Integer = 0 To strDisplayedControlboxName.Length - 1
                btDisplayedControlboxName(iCount2) = CType(Asc(CChar(strDisplayedControlboxName.Chars(iCount2))), Byte)
            Next
            Array.Copy(btDisplayedControlboxName, 0, btData, iCount, C_DONGLEDATA_DISPLAYEDCBNAME_SIZE)
            iCount += C_DONGLEDATA_DISPLAYEDCBNAME_SIZE

            ' Branding defaults to &HFF when the session has no active parameter set, and is
            ' stored as two bytes.
            Dim iBranding As enBranding = &HFF
            If bUseImageFile Then
                iBranding = Me.XmlZipFileHandler.ParameterFile.Branding
            Else
                Dim oParamSet As clsParameterSetCollection = Me.SessionData.getFirmware.ActiveParameterSetCollection
                If Not oParamSet Is Nothing Then
                    iBranding = oParamSet.BrandingEn
                Else
                    iBranding = &HFF
                End If
            End If
            oDongleData.Branding = iBranding
            Array.Copy(clsConvert.convertInteger2ByteArray(CType(iBranding, Integer), 2), 0, btData, iCount, 2)
            iCount += 2

            Dim strPath As String = ""
            Dim strFileName As String = ""
            If bUseImageFile Then
                strPath = Me.XmlZipFileHandler.ParameterFile.FilePath.FilePath
            Else
                Dim oParamSet As clsParameterSetCollection = Me.SessionData.getFirmware.ActiveParameterSetCollection
                If Not oParamSet Is Nothing Then
                    strPath = oParamSet.Filepath.FilePath
                Else
                    strPath = ""
                End If
            End If
            ' This shortened path is kept only for an empty path; every non-empty path is replaced
            ' by its bare file name below.
            strFileName = Tools.Utilities.PathHandler.shortenToElipsisString(strPath, C_DONGLEDATA_FILENAME_SIZE)
            If Not strPath = "" Then
                Try
                    strFileName = IO.Path.GetFileName(strPath)
                Catch ex As Exception
                    ' If Path.GetFileName throws, the text after the last backslash is used
                    ' instead. Split always returns at least one element, so the last element is
                    ' always present.
                    Dim strArray() As String = strPath.Split(New Char() {CChar("\")})
                    If strArray.Length >= 1 Then
                        strFileName = strArray(strArray.Length - 1)
                    Else
                        strFileName = strPath
                    End If
                End Try
            Else
                ' With no path at all, the record shows "N/A".
                strFileName = "N/A"
            End If

            ' A name that is too long first loses a ".lpf" ending (four characters,
            ' case-sensitive) before any ellipsis shortening, so a name that fits without the
            ' extension is kept whole.
            If (strFileName.Length > C_DONGLEDATA_FILENAME_SIZE AndAlso strFileName.EndsWith(".lpf")) Then
                strFileName = strFileName.Substring(0, strFileName.Length - 4)
            End If
            If (strFileName.Length > C_DONGLEDATA_FILENAME_SIZE) Then
                strFileName = clsTools.shortenToElipsisString(strFileName, C_DONGLEDATA_FILENAME_SIZE, 0.75, "..")
            End If
            oDongleData.FileName = strFileName

            'Charset is ascii! (default in bsl)
            Dim btFileName(C_DONGLEDATA_FILENAME_SIZE - 1) As Byte
            For iCount2 As Integer = 0 To strFileName.Length - 1
                btFileName(iCount2) = CType(Asc(CChar(strFileName.Chars(iCount2))), Byte)
            Next
            Array.Copy(btFileName, 0, btData, iCount, C_DONGLEDATA_FILENAME_SIZE)
            iCount += C_DONGLEDATA_FILENAME_SIZE

            Dim strParameterizationInfoUserPC As String = ""
            strParameterizationInfoUserPC = generateParametrizationUserInfoString()

            ' The user/PC and date/time texts are truncated and zero-padded to their field sizes,
            ' in the same way as the name fields.
            If strParameterizationInfoUserPC.Length > C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE Then
                strParameterizationInfoUserPC = strParameterizationInfoUserPC.Substring(0, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE)
            End If

            Dim btParameterizationInfoUserPC(C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE - 1) As Byte
            'Charset is ascii! (default in bsl)
            For iCount2 As Integer = 0 To strParameterizationInfoUserPC.Length - 1
                btParameterizationInfoUserPC(iCount2) = CType(Asc(strParameterizationInfoUserPC.Chars(iCount2)), Byte)
            Next
            oDongleData.ParameterizationInfoUserPC = strParameterizationInfoUserPC
            Array.Copy(btParameterizationInfoUserPC, 0, btData, iCount, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE)
            iCount += C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE

            Dim strParameterizationInfoDateTime As String = ""
            ' The date/time text is generated from the first connected box, not necessarily the
            ' box being parametrized.
            strParameterizationInfoDateTime = generateParametrizationDateInfoString(New CBCommunicationDataElement.clsCBIDData(Me.FirstConnectedControlboxInfo))

            If strParameterizationInfoDateTime.Length > C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE Then
                strParameterizationInfoDateTime = strParameterizationInfoDateTime.Substring(0, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE)
            End If

            Dim btParameterizationInfoDateTime(C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE - 1) As Byte
            'Charset is ascii! (default in bsl)
            For iCount2 As Integer = 0 To strParameterizationInfoDateTime.Length - 1
                btParameterizationInfoDateTime(iCount2) = CType(Asc(strParameterizationInfoDateTime.Chars(iCount2)), Byte)
            Next
            oDongleData.ParameterizationInfoDateTime = strParameterizationInfoDateTime
            Array.Copy(btParameterizationInfoDateTime, 0, btData, iCount, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE)
            iCount += C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE

            ' A zero byte follows the text fields; parseDongleData reads this position as
            ' ValidByte.
            Array.Copy(New Byte(0) {}, 0, btData, iCount, 1)
            iCount += 1
            If (iDongleRev >= 1) Then
                Array.Copy(New Byte(0) {}, 0, btData, iCount, 1)
                iCount += 1
            End If

            Dim bOrder As Boolean = True 'Motorola

            ' The CRC covers every byte except the last two, which it then fills.
            Dim iChecksum As Integer = Communication.Base.CB.ControlBoxXCP.CalculateCRC16CCITT1021(btData, btData.Length - 2)
            If bOrder Then
                ' bOrder is fixed to True, so the CRC is stored high byte first. For example,
                ' 0xA1B2 is written as 0xA1 followed by 0xB2.
                btData(btData.Length - 1) = CType(iChecksum And &HFF, Byte)
                btData(btData.Length - 2) = CType((iChecksum And &HFF00) >> 8, Byte)
            Else
                btData(btData.Length - 2) = CType(iChecksum And &HFF, Byte)
                btData(btData.Length - 1) = CType((iChecksum And &HFF00) >> 8, Byte)
            End If
            iCount += 2

            oDongleData.DongleFomat = EDongleFormat.New_Format

            btBinaryImage = btData
            bReturn = True
        Catch ex As Exception
            bReturn = False
        End Try
        Return bReturn
     End Function
    ''' <summary>
    ''' Decodes DongleDataImage field by field, mirroring buildDongleData's offsets. For revision 0
    ''' these are: byte 0 revision, bytes 1–2 type, 3–6 version, 7 build number, then the text
    ''' fields. Any exception, such as an image too short for the offsets, returns
    ''' kCommErr_InvalidDongleDataSize.
    ''' </summary>
    Public Function parseDongleData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oParsedDongleData As clsCommunicationBaseHandler.SDongleData) As enCommunicationErrors
        Dim iReturnCode As enCommunicationErrors = 0
        Dim iCount As Integer = 0

        oParsedDongleData = New clsCommunicationBaseHandler.SDongleData(True)

        Try
            Dim btData() As Byte = Me.DongleDataImage

            ' checkDongleDataValid must accept the image before any field is read. A rejected
            ' image gives format Unknown and the checksum error.
            If checkDongleDataValid(btData) Then
                oParsedDongleData.DongleVersion = btData(0)
                iCount += 1

                ' Revision 0 stores a plain two-byte product type with no variant (read as the
                ' standard variant, as CommBase reads it, so the device is found). Revision 1 and
                ' later use the packed type/variant from buildDongleData, followed by a spare
                ' byte.
                If (oParsedDongleData.DongleVersion = 0) Then
                    oParsedDongleData.InternalProductVariant = EInternalProductVariant.STANDARD
                    oParsedDongleData.InternalProductType = CType(clsConvert.convertByteArray2Int32(btData, iCount, 2, False), EInternalProductType)
                    iCount += 2
                ElseIf (oParsedDongleData.DongleVersion >= 1) Then
                    ' Low byte plus the low nibble of the second byte gives the 12-bit product
                    ' type; the high nibble gives the variant.
                    oParsedDongleData.InternalProductType = CType(btData(iCount) + ((btData(iCount + 1) And &HF) << 8), EInternalProductType)
                    oParsedDongleData.InternalProductVariant = CType((btData(iCount + 1) And &HF0) >> 4, EInternalProductVariant)
                    iCount += 2

                    iCount += 1
                End If

                Dim oDevice As EDevice = 0
                ' An unknown type/variant pair sets DeviceType to UNDEFINED, but parsing still
                ' continues so the remaining fields are filled.
                If oConnectedControlboxInfo.getDeviceType(oParsedDongleData.InternalProductType, oParsedDongleData.InternalProductVariant, oDevice) Then
                    oParsedDongleData.DeviceType = oDevice
                Else
                    oParsedDongleData.DeviceType = EDevice.UNDEFINED
                    iReturnCode = enCommunicationErrors.kCommErr_ImageWrongControlboxType
                End If

                ' Rebuilds Build from the low and high bytes. For example, 0x2C and 0x01 give 300.
                oParsedDongleData.ConfigVersion = New System.Version(CType(btData(iCount + 0), Integer), CType(btData(iCount + 1), Integer), (CType(btData(iCount + 3), Integer) << 8) + CType(btData(iCount + 2), Integer))
                iCount += 4

                oParsedDongleData.BuildNr = clsConvert.convertByteArray2Int32(btData, iCount, 1, False)
                iCount += 1

                ' Skips the spare byte that follows the build number in revision 1 and later.
                If oParsedDongleData.DongleVersion >= 1 Then
                    iCount += 1
                End If

                'Charset is ascii! (default in bsl)
                oParsedDongleData.DisplayedControlboxName = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(btData, iCount, C_DONGLEDATA_DISPLAYEDCBNAME_SIZE).Trim(New Char() {Chr(0)})
                iCount += C_DONGLEDATA_DISPLAYEDCBNAME_SIZE

                oParsedDongleData.Branding = CType(clsConvert.convertByteArray2Int32(btData, iCount, 2, False), enBranding)
                iCount += 2

                'Charenset is ascii! (default in bsl)
                oParsedDongleData.FileName = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(btData, iCount, C_DONGLEDATA_FILENAME_SIZE).Trim(New Char() {Chr(0)})
                iCount += C_DONGLEDATA_FILENAME_SIZE
                oParsedDongleData.ParameterizationInfoUserPC = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(btData, iCount, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE).Trim(New Char() {Chr(0)})
                iCount += C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE
                oParsedDongleData.ParameterizationInfoDateTime = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(btData, iCount, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE).Trim(New Char() {Chr(0)})
                iCount += C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE

                ' Reads the zero byte that buildDongleData writes after the text fields.
                oParsedDongleData.ValidByte = CType(clsConvert.convertByteArray2Int32(btData, iCount, 1, False), Byte)

                iCount += 1

                If oParsedDongleData.DongleVersion >= 1 Then
                    iCount += 1
                End If

                ' A device-type failure noted earlier is reported here as the checksum error, not
                ' as kCommErr_ImageWrongControlboxType, and the format is then left at its
                ' default.
                If iReturnCode = 0 Then
                    oParsedDongleData.DongleFomat = EDongleFormat.New_Format
                Else
                    iReturnCode = enCommunicationErrors.kCommErr_InvalidDongleDataChecksum
                End If
            Else
                oParsedDongleData.DongleFomat = EDongleFormat.Unknown
                iReturnCode = enCommunicationErrors.kCommErr_InvalidDongleDataChecksum
            End If
        Catch ex As Exception
            iReturnCode = enCommunicationErrors.kCommErr_InvalidDongleDataSize
        End Try

        Return iReturnCode
    End Function

End Class
End Namespace
