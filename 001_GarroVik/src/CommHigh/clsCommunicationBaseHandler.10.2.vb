'-------------------------------------------------------------------------------
' Description
'-------------------------------------------------------------------------------
' This File contains the basic functionality for all CommunicationHandlers 
'-------------------------------------------------------------------------------

Imports System.Threading
Imports Garrovik.Communication.ControlBoxXCP
Imports Garrovik.Communication
Imports Garrovik.ObjectData
Imports Garrovik.Tools
Imports Garrovik.Tools.Utilities
Imports Garrovik.Tools.Utilities.clsConvert
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Tools.FlashTool

Namespace CommHigh

Partial Public MustInherit Class clsCommunicationBaseHandler


#Region "Members and Properties for CommDevice"



    ''' <summary>
    ''' Short form that works on FirstConnectedControlboxInfo. The other short overloads in this
    ''' region follow the same pattern and take the first connected control box when no info object
    ''' is passed.
    ''' </summary>
    Public Function getConnectedDongleVersionInfo(Optional ByRef strConfigVersion As String = "") As String
        Return getConnectedDongleVersionInfo(FirstConnectedControlboxInfo, strConfigVersion)
    End Function

    ''' <summary>
    ''' Builds a label from the dongle data already cached in ConnectedDongle, without reading the
    ''' hardware. The result is "DONGLE-" plus a name plus ShortConfigVersionString. The name is
    ''' chosen in this order: the name stored on the dongle, then the session control box's
    ''' CustomInfo for the dongle's branding, then getDeviceDisplayName, then nothing.
    ''' strConfigVersion receives the "Config-Rev. {0}" text, or "" when the dongle is not usable.
    ''' </summary>
    Public Function getConnectedDongleVersionInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByRef strConfigVersion As String = "") As String
        Dim strTemp As String

        strTemp = ""

        ' Check Dongle-Version

        If Not oConnectedControlboxInfo.ConnectedDongle.DongleFomat = enDongleFormat.VALID Then
            strConfigVersion = ""
            Return "DONGLE-Unknown"
        End If

        ' Both checks give the same result. A dongle whose format parsed as VALID but whose
        ' IsValid is False still yields "DONGLE-Unknown" and an emptied strConfigVersion.
        If Not oConnectedControlboxInfo.ConnectedDongle.IsValid Then
            strConfigVersion = ""
            Return "DONGLE-Unknown"
        End If

        ' A name written onto the dongle by buildDongleData wins over any session lookup, giving
        ' "DONGLE-<name> <short version>".
        If oConnectedControlboxInfo.ConnectedDongle.HasDisplayedControlboxName Then
            strConfigVersion = oConnectedControlboxInfo.ConnectedDongle.getConfigVersionDisplayString("Config-Rev. {0}")
            Return "DONGLE-" & oConnectedControlboxInfo.ConnectedDongle.DisplayedControlboxName & " " & oConnectedControlboxInfo.ConnectedDongle.ShortConfigVersionString
        End If

        ' get controlboxname from sessiondata
        Dim oControlbox As clsControlbox

        oControlbox = SessionData.getControlbox(oConnectedControlboxInfo.ConnectedDongle.DeviceType, False)

        ' No matching control box in the session data. The display name is looked up with the
        ' DEFAULT variant here, while the branch further down passes the dongle's own
        ' InternalProductVariant.
        If oControlbox Is Nothing Then
            strConfigVersion = oConnectedControlboxInfo.ConnectedDongle.getConfigVersionDisplayString("Config-Rev. {0}")
            Dim strDisplayName As String = ""
            If getDeviceDisplayName(oConnectedControlboxInfo, oConnectedControlboxInfo.ConnectedDongle.InternalProductType, enInternalProductVariant.DEFAULT, True, strDisplayName) Then
                strTemp = strDisplayName & " " & oConnectedControlboxInfo.ConnectedDongle.ShortConfigVersionString
            Else
                ' If no display name is found, the leading space is kept, so the label reads
                ' "DONGLE- <short version>".
                strTemp = " " & oConnectedControlboxInfo.ConnectedDongle.ShortConfigVersionString
            End If
            Return "DONGLE-" & strTemp
        End If

        ' CustomInfo is selected by the branding the session maps from the dongle's branding
        ' value, so the same control box can give a different text per branding.
        strTemp = oControlbox.CustomInfo(SessionData.getBranding(oConnectedControlboxInfo.ConnectedDongle.Branding))

        ' A CustomInfo that is empty or only whitespace counts as missing and falls through to
        ' getDeviceDisplayName.
        If Not strTemp.Trim = "" Then
            strTemp = strTemp & " " & oConnectedControlboxInfo.ConnectedDongle.ShortConfigVersionString
        Else
            Dim strDisplayName As String = ""
            If getDeviceDisplayName(oConnectedControlboxInfo, oConnectedControlboxInfo.ConnectedDongle.InternalProductType, oConnectedControlboxInfo.ConnectedDongle.InternalProductVariant, True, strDisplayName) Then
                strTemp = strDisplayName & " " & oConnectedControlboxInfo.ConnectedDongle.ShortConfigVersionString
            Else
                strTemp = " " & oConnectedControlboxInfo.ConnectedDongle.ShortConfigVersionString
            End If
        End If

        ' The config version text is set on both paths after a session control box was found,
        ' whichever name source was used.
        strConfigVersion = oConnectedControlboxInfo.ConnectedDongle.getConfigVersionDisplayString("Config-Rev. {0}")
        Return "DONGLE-" & strTemp
    End Function

    Public Function getConnectedDongleParametrizationInfos() As String
        Return getConnectedDongleParametrizationInfos(FirstConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Joins the user/PC text and the date text with one space and drops whichever is Nothing. Both
    ''' Nothing gives "". Empty strings are not Nothing, so UserPC "" with date "X" still gives "
    ''' X".
    ''' </summary>
    Public Function getConnectedDongleParametrizationInfos(oConnectedControlboxInfo As clsConnectedControlboxInfo) As String

        If oConnectedControlboxInfo.ConnectedDongle.ParameterizationInfoUserPC Is Nothing Then
            If oConnectedControlboxInfo.ConnectedDongle.ParameterizationInfoDateTime Is Nothing Then
                Return ""
            Else
                Return oConnectedControlboxInfo.ConnectedDongle.ParameterizationInfoDateTime
            End If
        Else
            If oConnectedControlboxInfo.ConnectedDongle.ParameterizationInfoDateTime Is Nothing Then
                Return oConnectedControlboxInfo.ConnectedDongle.ParameterizationInfoUserPC
            Else
                Return oConnectedControlboxInfo.ConnectedDongle.ParameterizationInfoUserPC & " " & oConnectedControlboxInfo.ConnectedDongle.ParameterizationInfoDateTime
            End If
        End If

    End Function


    Public Function getConnectedDongleFileName() As String
        Return getConnectedDongleFileName(FirstConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Maps a Nothing file name to "", so callers can concatenate the result directly.
    ''' </summary>
    Public Function getConnectedDongleFileName(oConnectedControlboxInfo As clsConnectedControlboxInfo) As String

        If oConnectedControlboxInfo.ConnectedDongle.FileName Is Nothing Then
            Return ""
        Else
            Return oConnectedControlboxInfo.ConnectedDongle.FileName
        End If

    End Function

    ''' <summary>
    ''' Returns the flag cached by the last checkIsDongleConnected call for the first control box.
    ''' It does not query the device.
    ''' </summary>
    Public ReadOnly Property IsDongleConnected As Boolean
        Get
            Return FirstConnectedControlboxInfo.IsDongleConnected
        End Get
    End Property

    Protected Function checkIsDongleConnected(bFastMode As Boolean) As Boolean
        Return checkIsDongleConnected(FirstConnectedControlboxInfo, bFastMode)
    End Function

    ''' <summary>
    ''' checks if Dongle ic connected and gathers the information about if and what dongle is plugged into the controlbox
    ''' </summary>
    Protected Function checkIsDongleConnected(oConnectedControlboxInfo As clsConnectedControlboxInfo, bFastMode As Boolean) As Boolean
        ' Define Locals
        Dim boolResult As Boolean = False
        ' Holds the result of the most recent read attempt only. Earlier attempts are overwritten.
        Dim boolRequestResult As Boolean = False                ' Holds result of INS Connect Call
        Dim iDongleConnectionState As enDongleConnectionState = enDongleConnectionState.DISCONNECTED
        ' The loop runs 0 To iRetry, so there are up to four read attempts in total.
        Dim iRetry As Integer = 3

        ' DeviceClassType is tested as a bit flag. Returning here leaves
        ' oConnectedControlboxInfo.IsDongleConnected unchanged, so the cached flag keeps its
        ' previous value.
        If (oConnectedControlboxInfo.DeviceClassType And enUnifiedDeviceClass.Sensormodules) = enUnifiedDeviceClass.Sensormodules Then
            ' NO dongle connectivity handler supported for sensormodules
            Return False
        End If

        ' Same early exit for multi-device setups, detected either globally or from the control
        ' box's version info. The cached flag is again left untouched.
        If IsMultiDeviceSystemConnected OrElse oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport Then
            ' No dongle connectivity handler supported for multi device system
            Return False
        End If

        'Read Dongle connection state
        For iCount As Integer = 0 To iRetry
            ' Each call resets the state to DISCONNECTED first, so a failed attempt never carries
            ' over a state from an earlier attempt.
            boolRequestResult = readIDDongleConnectionState(oConnectedControlboxInfo, iDongleConnectionState)

            ' In fast mode the first failed transfer ends the loop without the pause below, and
            ' the result is then False.
            If bFastMode And Not boolRequestResult Then
                Exit For
            End If
            ' The enum takes part in a Boolean And, so any non-zero state value ends the retries
            ' once the read succeeded. This is not limited to CONNECTED.
            If boolRequestResult And iDongleConnectionState Then
                Exit For
            End If
            ' The pause in milliseconds equals C_DONGLEDATA_FILENAME_SIZE. It also runs after the
            ' last attempt when no exit was taken.
            Thread.Sleep(C_DONGLEDATA_FILENAME_SIZE)
        Next

        ' Only a successful read that reported exactly CONNECTED counts. A successful read with
        ' any other state, including UNKNOWN, gives False.
        boolResult = boolRequestResult And (iDongleConnectionState = enDongleConnectionState.CONNECTED)

        ' Stores the outcome so IsDongleConnected can report it later without another device read.
        oConnectedControlboxInfo.IsDongleConnected = boolResult

        Return boolResult
    End Function

    ''' <summary>
    ''' Fills dataimage for readback later and fills EPROM-Image of connectedcontrolbox 1
    ''' </summary>
    Protected Function parametrizeDongle(bCommit As Boolean, bVerifyDongleData As Boolean, bVerifyEpromImage As Boolean, bUseImageFile As Boolean, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
        ' Uses FirstConnectedControlboxInfo and passes iVerifyImageSize through unchanged (-1 when
        ' omitted).
        Return parametrizeDongle(FirstConnectedControlboxInfo, bCommit, bVerifyDongleData, bVerifyEpromImage, bUseImageFile, iVerifyImageSize)
    End Function

    ''' <summary>
    ''' Fills dataimage for readback later and fills EPROM-Image of connectedcontrolbox 1
    ''' </summary>
    Protected Function parametrizeDongle(oConnectedControlboxInfo As clsConnectedControlboxInfo, bCommit As Boolean, bVerifyDongleData As Boolean, bVerifyEpromImage As Boolean, bUseImageFile As Boolean, Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors
        ' Define Locals
        Dim iResult As enCommunicationErrors = 0
        ' Revision reported by the control box. buildDongleData later lowers any value above 1 to
        ' 1 and then maps 1 to the revision-0 layout.
        Dim iDongleRev As Integer = 0

        ' A failed read is not an error here. Parametrization continues with revision 0.
        If Not readIDSupportedDongleVersion(oConnectedControlboxInfo, iDongleRev) Then
            ' Failed to read SupportedDongleVersion - Fallback to rev 0
            iDongleRev = 0
        End If

        ' Download dongle data
        If bVerifyDongleData Then
            ' The three-argument buildDongleData stores the new image in DongleDataImage before
            ' the download runs. If building fails, nothing is downloaded and
            ' NO_VALID_INFORMATION_AVAILABLE is returned.
            If buildDongleData(oConnectedControlboxInfo, iDongleRev, bUseImageFile) Then
                iResult = downloadAndVerifyDongleData(oConnectedControlboxInfo)
            Else
                iResult = enCommunicationErrors.NO_VALID_INFORMATION_AVAILABLE
            End If
        Else
            ' Builds the same data as the verified path. Only the download call differs, skipping
            ' the read-back check.
            If buildDongleData(oConnectedControlboxInfo, iDongleRev, bUseImageFile) Then
                iResult = downloadDongleData(oConnectedControlboxInfo)
            Else
                iResult = enCommunicationErrors.NO_VALID_INFORMATION_AVAILABLE
            End If
        End If

        ' The EPROM image is written only after the dongle data went through without error.
        ' Otherwise the first error code is returned unchanged.
        If iResult = enCommunicationErrors.NO_ERROR Then
            '--------------------------------------------------------------
            ' Download image complete                                      
            '--------------------------------------------------------------
            If bVerifyEpromImage Then
                ' bCommit is only passed to downloadImage. The verifying path does not take it.
                iResult = downloadImageAndVerify(oConnectedControlboxInfo, bUseImageFile, True, True, iVerifyImageSize)
            Else
                iResult = downloadImage(oConnectedControlboxInfo, bCommit, True, bUseImageFile, True, True)
            End If
        End If

        Return iResult
    End Function

    Protected Function uploadDongle() As enCommunicationErrors
        Return uploadDongle(FirstConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Reads and parses the dongle data into ConnectedDongle first. The image upload runs only if
    ''' that read and parse returned NO_ERROR, and its code then becomes the result.
    ''' </summary>
    Protected Function uploadDongle(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        ' Define Locals
        Dim iResult As enCommunicationErrors = 0

        iResult = readDongleDataImage(oConnectedControlboxInfo)

        If iResult = enCommunicationErrors.NO_ERROR Then
            iResult = uploadImage(oConnectedControlboxInfo, True, -1)
        End If

        Return iResult
    End Function

    Protected Function readAndGetConnectedDongleVersionInfo(ByRef strConfigVersion As String) As String
        Return readAndGetConnectedDongleVersionInfo(FirstConnectedControlboxInfo, strConfigVersion)
    End Function

    ''' <summary>
    ''' Refreshes ConnectedDongle from the device before formatting. The read's error code is
    ''' ignored; on failure ConnectedDongle has already been replaced by a fresh SDongleData(True),
    ''' so the label reflects that instead of stale data.
    ''' </summary>
    Protected Function readAndGetConnectedDongleVersionInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strConfigVersion As String) As String
        readDongleDataImage(oConnectedControlboxInfo)
        Return getConnectedDongleVersionInfo(oConnectedControlboxInfo, strConfigVersion)
    End Function

    Protected Function readDongleDataImage() As enCommunicationErrors
        Return readDongleDataImage(FirstConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Keeps ConnectedDongle in step with the device. On success it takes the parsed data; on any
    ''' error it is reset to a new SDongleData(True), so a partly parsed object is never cached.
    ''' </summary>
    Protected Function readDongleDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        ' Define Locals
        Dim oParsedDongleData As SDongleData = New SDongleData(True)
        Dim iResult As enCommunicationErrors

        iResult = readDongleDataImage(oConnectedControlboxInfo, oParsedDongleData)

        If iResult = enCommunicationErrors.NO_ERROR Then
            oConnectedControlboxInfo.ConnectedDongle = oParsedDongleData
            Return iResult
        Else
            oConnectedControlboxInfo.ConnectedDongle = New SDongleData(True)
            Return iResult
        End If

    End Function


    Protected Function readDongleDataImage(ByRef oParsedDongleData As SDongleData) As enCommunicationErrors
        Return readDongleDataImage(FirstConnectedControlboxInfo, oParsedDongleData)
    End Function

    ''' <summary>
    ''' Uploads, then decodes whatever parseDongleData finds in DongleDataImage. An upload error
    ''' skips parsing and leaves oParsedDongleData as the fresh instance created above.
    ''' </summary>
    Protected Function readDongleDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oParsedDongleData As SDongleData) As enCommunicationErrors
        ' Define Locals
        Dim iResult As enCommunicationErrors = 0

        oParsedDongleData = New SDongleData(True)

        iResult = uploadDongleData(oConnectedControlboxInfo)
        If iResult = enCommunicationErrors.NO_ERROR Then
            iResult = parseDongleData(oConnectedControlboxInfo, oParsedDongleData)
        End If

        Return iResult
    End Function

    ''' <summary>
    ''' Creates a Valid Dongledata information set and binary image
    ''' </summary>
    Public Function buildDongleData(iDongleRev As Integer, bUseImageFile As Boolean, ByRef btBinaryImage As Byte(), ByRef oDongleData As SDongleData) As Boolean
        Return buildDongleData(FirstConnectedControlboxInfo, iDongleRev, bUseImageFile, btBinaryImage, oDongleData)
    End Function

    Public Function buildDongleData(iDongleRev As Integer, bUseImageFile As Boolean) As Boolean
        Return buildDongleData(FirstConnectedControlboxInfo, iDongleRev, bUseImageFile)
    End Function

    ''' <summary>
    ''' Builds into local buffers and copies the image to DongleDataImage only on success. A failed
    ''' build leaves the previous DongleDataImage in place, and the built SDongleData is discarded.
    ''' </summary>
    Protected Function buildDongleData(oConnectedControlboxInfo As clsConnectedControlboxInfo, iDongleRev As Integer, bUseImageFile As Boolean) As Boolean

        Dim btImage As Byte() = New Byte() {}
        Dim oDongleData As New SDongleData(True)
        Dim boolResult As Boolean

        boolResult = buildDongleData(oConnectedControlboxInfo, iDongleRev, bUseImageFile, btImage, oDongleData)
        If boolResult Then
            DongleDataImage = btImage
        End If

        Return boolResult
    End Function
    ''' <summary>
    ''' Creates a Valid Dongledata information set and binary image
    ''' </summary>
    Protected Function buildDongleData(oConnectedControlboxInfo As clsConnectedControlboxInfo, iDongleRev As Integer, bUseImageFile As Boolean, ByRef btBinaryImage As Byte(), ByRef oDongleData As SDongleData) As Boolean
        ' Define Locals
        Dim iProductType As enInternalProductType
        Dim iInternalProductVariant As enInternalProductVariant
        Dim boolResult As Boolean = False
        ' Default size. It stays in effect only for a revision value that matches none of the
        ' branches below.
        Dim iDongleSize As Integer = C_DONGLEDATASIZE_REV2
        Dim iPos As Integer = 0

        oDongleData = New SDongleData(True)

        If iDongleRev > 1 Then
            ' After this clamp, the next branch maps 1 to 0. A call with 0, 1 or 5 therefore
            ' always builds the revision-0 layout at C_DONGLEDATASIZE_REV0 bytes.
            iDongleRev = 1 ' Lower this value to the highest supported version here.
        End If

        If iDongleRev = 0 Then
            ' THIS MODULE IS ONLY CALLED IF A STDTOOL IS CONNECTED.
            ' A STDTOOL WILL SHOW LEGACY VERSION 0 ONLY
            ' TO FAKE ACCESS TO THE SIGNATURE V1 DATA WE HAVE TO LEAVE OUT
            ' THE CORRESPONDING PARTS OF THE DATASTREAM
            iDongleSize = C_DONGLEDATASIZE_REV0
        ElseIf iDongleRev = 1 Then
            ' THIS MODULE IS ONLY CALLED IF A STDTOOL IS CONNECTED.
            ' A STDTOOL WILL SHOW LEGACY VERSION 0 ONLY
            ' TO FAKE ACCESS TO THE SIGNATURE V1 DATA WE HAVE TO LEAVE OUT
            ' THE CORRESPONDING PARTS OF THE DATASTREAM
            iDongleSize = C_DONGLEDATASIZE_REV0
            ' Lowered again so the version byte and all later revision checks in this method
            ' follow the revision-0 layout.
            iDongleRev = 0
        ElseIf iDongleRev >= 2 Then
            iDongleSize = C_DONGLEDATASIZE_REV2
        End If

        ' VB array bounds are inclusive, so this allocates exactly iDongleSize bytes, all zero.
        ' Unwritten gaps and short string fields therefore stay zero-filled.
        Dim btImage(iDongleSize - 1) As Byte

        oDongleData.DongleVersion = iDongleRev
        ' Byte 0 holds the layout revision. parseDongleData reads it first to choose the layout.
        btImage(0) = iDongleRev

        iPos += 1

        Dim oControlboxDevice As Communication.Communication.EnumDevice

        Try
            If bUseImageFile Then
                ' The device type comes from the loaded parameter file when building from an image
                ' file, otherwise from the session's current control box. The same source choice
                ' repeats for every field below.
                oControlboxDevice = XmlZipFileHandler.ParameterFile.ControlboxTypeEn
            Else
                oControlboxDevice = SessionData.getControlbox.DeviceTypeEn
            End If
            If getProductType(oConnectedControlboxInfo, oControlboxDevice, iProductType) Then

                oDongleData.InternalProductType = CType(iProductType, enInternalProductType)
                oDongleData.DeviceType = oControlboxDevice

                '################################################################################################
                ' Formated Dongle Format
                '################################################################################################

                ' ProductType
                ' ProductVariant
                If iDongleRev = 0 Then
                    ' Revision 0: product type as two bytes at offsets 1–2, with no variant. The
                    ' parser sets the variant to DEFAULT for this layout.
                    Array.Copy(clsConvert.convertInteger2ByteArray(CType(oDongleData.InternalProductType, Int32), 2), 0, btImage, iPos, 2)
                    iPos += 2
                ElseIf iDongleRev >= 1 Then
                    ' The variant falls back to DEFAULT when no default variant is known for the
                    ' device.
                    If Not getProductDefaultVariant(oConnectedControlboxInfo, oControlboxDevice, iInternalProductVariant) Then
                        iInternalProductVariant = enInternalProductVariant.DEFAULT
                    End If

                    ' Product Type and Variant are combined here
                    Dim byteArray(1) As Byte
                    ' Revision 1 or higher packs a 12-bit type and a 4-bit variant into two bytes.
                    ' For example, type &H123 with variant 2 gives &H23 and then &H1 + &H20 =
                    ' &H21; the parser recovers &H123 and 2 from these.
                    byteArray(0) = CType(oDongleData.InternalProductType And &HFFS, Byte)
                    byteArray(1) = CType(((oDongleData.InternalProductType >> 8) And &HFS) + ((iInternalProductVariant << 4) And &HF0S), Byte)
                    btImage(iPos) = byteArray(0)
                    btImage(iPos + 1) = byteArray(1)
                    iPos += 2
                    ' Dummy byte
                    Array.Copy(New Byte() {0}, 0, btImage, iPos, 1)
                    ' The padding byte keeps the following fields at the offsets the parser skips
                    ' over for revision 1 or higher.
                    iPos += 1

                End If

                ' Config Example 5.2.18
                Dim oVersionInfo As Version
                oVersionInfo = Nothing

                If bUseImageFile Then
                    oVersionInfo = XmlZipFileHandler.ParameterFile.ConfigRevisionVersion
                Else
                    oVersionInfo = SessionData.getFirmware().ConfigRevisionVersion
                End If

                oDongleData.ConfigVersion = oVersionInfo

                ' Four bytes: Major, Minor, then Build low byte and high byte. For version 5.2.18
                ' this writes 5, 2, 18, 0. Major or Minor above 255 makes the Byte conversion
                ' throw, which the Catch turns into False.
                Array.Copy({CType(oDongleData.ConfigVersion.Major, Byte), CType(oDongleData.ConfigVersion.Minor, Byte), CType(oDongleData.ConfigVersion.Build And &HFF, Byte), CType((oDongleData.ConfigVersion.Build And &HFF00) >> 8, Byte)}, 0, btImage, iPos, 4)
                iPos += 4

                ' BuildNr
                Dim iBuildNr As Integer = Nothing
                Dim oPSC As clsParameterSetCollection

                iBuildNr = Nothing

                If bUseImageFile Then
                    ' Without an active parameter set collection, build number 0 is written.
                    iBuildNr = XmlZipFileHandler.ParameterFile.BuildNr
                Else
                    oPSC = SessionData.getFirmware.ActiveParameterSetCollection

                    If oPSC IsNot Nothing Then
                        iBuildNr = oPSC.BuildNr
                    Else
                        iBuildNr = 0
                    End If
                End If

                oDongleData.BuildNr = iBuildNr

                ' The build number occupies a single byte.
                Array.Copy(clsConvert.convertInteger2ByteArray(oDongleData.BuildNr, 1), 0, btImage, iPos, 1)
                iPos += 1
                If iDongleRev >= 1 Then
                    ' Dummy byte
                    Array.Copy(New Byte() {0}, 0, btImage, iPos, 1)
                    iPos += 1

                End If
                Dim strDisplayedControlboxName As String = ""
                Dim oParameterSetCollection As clsParameterSetCollection

                oParameterSetCollection = Nothing
                If bUseImageFile Then
                    If XmlZipFileHandler.ParameterFile.HasDisplayedControlboxName Then
                        strDisplayedControlboxName = XmlZipFileHandler.ParameterFile.DisplayedControlboxName
                    Else
                        strDisplayedControlboxName = ""
                    End If
                Else
                    oParameterSetCollection = SessionData.getFirmware.ActiveParameterSetCollection

                    If oParameterSetCollection IsNot Nothing Then
                        If oParameterSetCollection.HasDisplayedControlboxName Then
                            strDisplayedControlboxName = oParameterSetCollection.DisplayedControlboxName
                        Else
                            strDisplayedControlboxName = ""
                        End If
                    Else
                        strDisplayedControlboxName = ""
                    End If
                End If

                ' Truncated to the fixed field size. Shorter names leave the rest of the field
                ' zero, and the parser strips those zero characters.
                If strDisplayedControlboxName.Length > C_DONGLEDATA_DISPLAYEDCBNAME_SIZE Then
                    strDisplayedControlboxName = strDisplayedControlboxName.Substring(0, C_DONGLEDATA_DISPLAYEDCBNAME_SIZE)
                End If

                oDongleData.DisplayedControlboxName = strDisplayedControlboxName

                Dim btDisplayedControlboxName(C_DONGLEDATA_DISPLAYEDCBNAME_SIZE - 1) As Byte

                For i As Integer = 0 To strDisplayedControlboxName.Length - 1
                    ' Each character becomes its Asc code in a single byte. The parser decodes
                    ' with the current culture's ANSI code page, so round-tripping depends on both
                    ' sides using the same code page.
                    btDisplayedControlboxName(i) = CType(Asc(strDisplayedControlboxName(i)), Byte)
                Next
                Array.Copy(btDisplayedControlboxName, 0, btImage, iPos, C_DONGLEDATA_DISPLAYEDCBNAME_SIZE)
                iPos += C_DONGLEDATA_DISPLAYEDCBNAME_SIZE

                ' 255 is written when no branding is available from the chosen source.
                Dim oBranding As enBranding = CType(255, enBranding)

                If bUseImageFile Then
                    oBranding = XmlZipFileHandler.ParameterFile.Branding
                Else
                    oParameterSetCollection = SessionData.getFirmware.ActiveParameterSetCollection

                    If oParameterSetCollection IsNot Nothing Then
                        oBranding = oParameterSetCollection.BrandingEn
                    Else
                        oBranding = CType(255, enBranding)
                    End If
                End If

                oDongleData.Branding = oBranding

                ' Branding is stored as two bytes, the same width the parser reads back.
                Array.Copy(clsConvert.convertInteger2ByteArray(CType(oDongleData.Branding, Int32), 2), 0, btImage, iPos, 2)
                iPos += 2
                Dim strFilePath As String = ""
                Dim strFilename As String = ""

                If bUseImageFile Then
                    strFilePath = XmlZipFileHandler.ParameterFile.FilePath.FilePath
                Else
                    oParameterSetCollection = SessionData.getFirmware.ActiveParameterSetCollection

                    If oParameterSetCollection IsNot Nothing Then
                        strFilePath = oParameterSetCollection.Filepath.FilePath
                    Else
                        strFilePath = ""
                    End If
                End If

                strFilename = clsFileSystem.getElipsisReduceFile(strFilePath, C_DONGLEDATA_FILENAME_SIZE, True)
                If Not strFilePath = "" Then
                    Try
                        ' Only the last path segment is stored. An empty path stores the text
                        ' "N/A".
                        strFilename = IO.Path.GetFileName(strFilePath)
                    Catch ex As Exception
                        ' Fallback when GetFileName throws. Split always returns at least one
                        ' element, so the last segment is taken.
                        Dim strTok As String() = strFilePath.Split("\"c)

                        If strTok.Length >= 1 Then
                            strFilename = strTok(strTok.Length - 1)
                        Else
                            strFilename = strFilePath
                        End If

                    End Try
                Else
                    strFilename = "N/A"
                End If

                If strFilename.Length > C_DONGLEDATA_FILENAME_SIZE Then
                    ' The ".lpf" extension is dropped only when the name does not fit. With a
                    ' field of 8, "abcdefgh.lpf" (12 characters) becomes "abcdefgh" and then fits
                    ' without shortening. The check is case-sensitive.
                    If strFilename.EndsWith(".lpf") Then
                        strFilename = strFilename.Substring(0, strFilename.Length - 4)
                    End If
                End If

                If strFilename.Length > C_DONGLEDATA_FILENAME_SIZE Then
                    ' Applied only if the name is still too long after removing the extension.
                    strFilename = clsTools.shortenToElipsisString(strFilename, C_DONGLEDATA_FILENAME_SIZE, 0.75, "..")
                End If

                oDongleData.FileName = strFilename
                Dim btFileName(C_DONGLEDATA_FILENAME_SIZE - 1) As Byte

                For i As Integer = 0 To strFilename.Length - 1
                    btFileName(i) = CType(Asc(strFilename(i)), Byte)
                Next
                Array.Copy(btFileName, 0, btImage, iPos, C_DONGLEDATA_FILENAME_SIZE)
                iPos += C_DONGLEDATA_FILENAME_SIZE

                Dim strParameterizationInfoUserPC As String = ""
                ' The user/PC text is truncated to its field and zero-padded the same way as the
                ' name fields.
                strParameterizationInfoUserPC = generateParametrizationUserInfoString()
                If strParameterizationInfoUserPC.Length > C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE Then
                    strParameterizationInfoUserPC = strParameterizationInfoUserPC.Substring(0, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE)
                End If
                Dim btParameterizationInfoUserPC(C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE - 1) As Byte
                For i As Integer = 0 To strParameterizationInfoUserPC.Length - 1
                    btParameterizationInfoUserPC(i) = CType(Asc(strParameterizationInfoUserPC(i)), Byte)
                Next
                oDongleData.ParameterizationInfoUserPC = strParameterizationInfoUserPC
                Array.Copy(btParameterizationInfoUserPC, 0, btImage, iPos, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE)
                iPos += C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE

                Dim strParameterizationInfoDateTime As String = ""
                ' The date text follows the same truncate-and-pad rule with its own field size.
                strParameterizationInfoDateTime = generateParametrizationDateInfoString()
                If strParameterizationInfoDateTime.Length > C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE Then
                    strParameterizationInfoDateTime = strParameterizationInfoDateTime.Substring(0, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE)
                End If
                Dim btParameterizationInfoDateTime(C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE - 1) As Byte
                For i As Integer = 0 To strParameterizationInfoDateTime.Length - 1
                    btParameterizationInfoDateTime(i) = CType(Asc(strParameterizationInfoDateTime(i)), Byte)
                Next
                oDongleData.ParameterizationInfoDateTime = strParameterizationInfoDateTime
                Array.Copy(btParameterizationInfoDateTime, 0, btImage, iPos, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE)
                iPos += C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE

                ' ValidByte
                Array.Copy(New Byte() {0}, 0, btImage, iPos, 1)
                iPos += 1

                If iDongleRev >= 1 Then
                    ' Dummy byte
                    Array.Copy(New Byte() {0}, 0, btImage, iPos, 1)
                    iPos += 1

                End If

                ' Check Space and add CRC
                Dim iCRCAddByte As Integer = 1
                ' The CRC covers every byte except the last two. Those two bytes are still zero at
                ' this point, and the intervening zero fields are included.
                Dim iCRC As Integer = calculateCRC16CCITT(btImage, btImage.Length - 2)
                If iCRCAddByte <> 0 Then
                    ' With iCRCAddByte = 1, the high byte goes to Length-2 and the low byte to
                    ' Length-1. This is the order checkDongleDataValid reads back.
                    btImage(btImage.Length - 1) = CType(iCRC And &HFF, Byte)
                    btImage(btImage.Length - 2) = CType((iCRC And &HFF00) >> 8, Byte)
                Else
                    btImage(btImage.Length - 2) = CType(iCRC And &HFF, Byte)
                    btImage(btImage.Length - 1) = CType((iCRC And &HFF00) >> 8, Byte)
                End If
                iPos += 2

                ' Only a fully built image marks the data VALID and is handed back through
                ' btBinaryImage. On failure btBinaryImage keeps the caller's value.
                oDongleData.DongleFomat = enDongleFormat.VALID
                btBinaryImage = btImage

                boolResult = True
            Else
                ' Get Product Type Failed
                boolResult = False
            End If

        Catch ex As Exception
            ' Unknown Dongle Type
            boolResult = False
        End Try

        Return boolResult
    End Function

    Public Function parseDongleData(ByRef oParsedDongleData As SDongleData) As enCommunicationErrors
        Return parseDongleData(FirstConnectedControlboxInfo, oParsedDongleData)
    End Function

    ''' <summary>
    ''' Decodes DongleDataImage into a new SDongleData, starting with a fresh instance so failures
    ''' return defaults. Outcomes: NO_ERROR with DongleFomat VALID; DATA_CORRUPTED for a CRC
    ''' mismatch or an unknown device type (fields are still filled in the latter case);
    ''' RUNTPIME_ERROR when decoding throws, for example when an image passes the CRC but is too
    ''' short for the fields.
    ''' </summary>
    Protected Function parseDongleData(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oParsedDongleData As SDongleData) As enCommunicationErrors

        Dim iResult As enCommunicationErrors = 0
        Dim iPos As Integer = 0

        oParsedDongleData = New SDongleData(True)

        ' Define Locals
        Try
            Dim btImage As Byte() = DongleDataImage

            ' A Nothing or one-byte image makes the check throw internally and return False, which
            ' ends here as DATA_CORRUPTED.
            If checkDongleDataValid(btImage) Then
                oParsedDongleData.DongleVersion = btImage(0)
                iPos += 1
                If oParsedDongleData.DongleVersion = 0 Then
                    oParsedDongleData.InternalProductVariant = enInternalProductVariant.DEFAULT
                    ' Revision 0: two-byte product type at offsets 1–2. There is no variant on the
                    ' dongle, so DEFAULT is assumed.
                    oParsedDongleData.InternalProductType = CType(convertByteArray2Int32(btImage, iPos, 2, False), enInternalProductType)
                    iPos += 2
                ElseIf oParsedDongleData.DongleVersion >= 1 Then
                    ' The low byte gives type bits 0–7, and the low nibble of the next byte gives
                    ' bits 8–11. The high nibble of that byte is the variant.
                    oParsedDongleData.InternalProductType = btImage(iPos) + ((btImage(iPos + 1) And &HF) << 8)
                    oParsedDongleData.InternalProductVariant = (btImage(iPos + 1) And &HF0) >> 4
                    iPos += 2
                    ' Unused Byte
                    iPos += 1
                End If


                ' Need DeviceType from oParsedDongleData.InternalProductType AND oParsedDongleData.InternalProductVariant ...
                Dim oControlboxDevice As Communication.Communication.EnumDevice = 0

                ' The device type is derived from type and variant rather than stored. Failure
                ' marks it dev_UNDEFINED, and parsing continues so the remaining fields are still
                ' filled.
                If getDeviceType(oConnectedControlboxInfo, oParsedDongleData.InternalProductType, oParsedDongleData.InternalProductVariant, oControlboxDevice) Then
                    oParsedDongleData.DeviceType = oControlboxDevice
                Else
                    oParsedDongleData.DeviceType = Communication.Communication.EnumDevice.dev_UNDEFINED
                    iResult = enCommunicationErrors.NO_ERROR_BUT_INVALID_DEVICETYPE
                End If

                ' Rebuilds Build from the low byte at +2 and the high byte at +3, mirroring the
                ' writer. Bytes 5, 2, 18, 0 give version 5.2.18.
                oParsedDongleData.ConfigVersion = New Version(btImage(iPos + 0), btImage(iPos + 1), (CInt(btImage(iPos + 3)) << 8) + btImage(iPos + 2))
                iPos += 4
                oParsedDongleData.BuildNr = convertByteArray2Int32(btImage, iPos, 1, False)
                iPos += 1
                If oParsedDongleData.DongleVersion >= 1 Then
                    ' Dummy Byte
                    iPos += 1
                End If
                ' Zero padding in the fixed-size field is trimmed, so a name shorter than the
                ' field comes back at its original length.
                oParsedDongleData.DisplayedControlboxName = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(btImage, iPos, C_DONGLEDATA_DISPLAYEDCBNAME_SIZE).Trim(New Char() {ChrW(0)})
                iPos += C_DONGLEDATA_DISPLAYEDCBNAME_SIZE
                oParsedDongleData.Branding = CType(convertByteArray2Int32(btImage, iPos, 2, False), enBranding)
                iPos += 2
                oParsedDongleData.FileName = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(btImage, iPos, C_DONGLEDATA_FILENAME_SIZE).Trim(New Char() {ChrW(0)})
                iPos += C_DONGLEDATA_FILENAME_SIZE
                oParsedDongleData.ParameterizationInfoUserPC = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(btImage, iPos, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE).Trim(New Char() {ChrW(0)})
                iPos += C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE
                oParsedDongleData.ParameterizationInfoDateTime = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.ANSICodePage).GetString(btImage, iPos, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE).Trim(New Char() {ChrW(0)})
                iPos += C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE
                ' The valid byte is read but not used to decide validity. Only the CRC and the
                ' device type lookup affect the result.
                oParsedDongleData.ValidByte = CType(convertByteArray2Int32(btImage, iPos, 1, False), Byte)
                iPos += 1
                If oParsedDongleData.DongleVersion >= 1 Then
                    ' Dummy Byte
                    iPos += 1
                End If

                ' An invalid device type is reported as DATA_CORRUPTED, and DongleFomat keeps its
                ' default.
                If iResult = enCommunicationErrors.NO_ERROR Then
                    oParsedDongleData.DongleFomat = enDongleFormat.VALID
                Else
                    iResult = enCommunicationErrors.DATA_CORRUPTED
                End If
            Else
                ' Invalid Dongleformat
                oParsedDongleData.DongleFomat = enDongleFormat.UNKNOWN
                iResult = enCommunicationErrors.DATA_CORRUPTED
            End If

        Catch ex As Exception
            iResult = enCommunicationErrors.RUNTPIME_ERROR
        End Try

        Return iResult
    End Function

    ''' <summary>
    ''' Compares the CRC stored big-endian in the last two bytes with the CRC computed over all
    ''' preceding bytes. Any exception, such as a Nothing or one-byte array, yields False.
    ''' </summary>
    Private Function checkDongleDataValid(btar As Byte()) As Boolean
        Dim boolResult As Boolean

        Try
            ' Check CRC for valid data
            boolResult = False

            ' Check id
            Dim id As Integer = btar(0)
            Dim iCRC As Integer = (CInt(btar(btar.Length - 2)) << 8) + (btar(btar.Length - 1))
            Dim iCalcCRC As Integer = calculateCRC16CCITT(btar, btar.Length - 2)
            boolResult = (iCRC = iCalcCRC)

        Catch ex As Exception
            boolResult = False
        End Try

        Return boolResult
    End Function

    Protected Function readIDDongleConnectionState(ByRef iDongleConnectionState As enDongleConnectionState) As Boolean
        Return readIDDongleConnectionState(FirstConnectedControlboxInfo, iDongleConnectionState)
    End Function

    ''' <summary>
    ''' Queries the control box for the dongle connection state. True means a reply of the expected
    ''' length arrived, not that a dongle is present. On any failure the state stays DISCONNECTED.
    ''' </summary>
    Protected Function readIDDongleConnectionState(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef iDongleConnectionState As enDongleConnectionState) As Boolean

        ' Define Locals Section 1
        Dim boolResult As Boolean = False
        Dim boolResult2 As Boolean = False
        Dim iResult As Int32 = 0
        Dim iResultCodeLength As Integer
        Dim CBIDData As Byte()

        iDongleConnectionState = enDongleConnectionState.DISCONNECTED

        ' An uninitialized control box is not queried at all, so the caller's retry loop sees a
        ' failed read.
        If oConnectedControlboxInfo.IsInitialized = False Then
            Return False
        End If

        '----------------------------------------------------------------------------------------------------------
        iResultCodeLength = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.DongleConnectionState)
        ' The expected result length and a buffer of matching size both come from the control
        ' box's ID parser for this ID.
        CBIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.DongleConnectionState)
        System.Array.Clear(CBIDData, 0, CBIDData.Length)

        iResult = readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.DongleConnectionState, CBIDData, CType(255, EnumXCPErrorPacketCode))

        ' Success is judged by the returned value equalling the expected result-code length. Any
        ' other value leaves the state DISCONNECTED and returns False.
        If iResult = iResultCodeLength Then
            iResult = convertByteArray2Int32(CBIDData, 0, iResultCodeLength, False)

            ' Numbers outside the enum become UNKNOWN instead of being cast to an undefined enum
            ' value. The method still returns True in that case.
            If System.Enum.IsDefined(GetType(enDongleConnectionState), iResult) Then
                iDongleConnectionState = iResult
            Else
                iDongleConnectionState = enDongleConnectionState.UNKNOWN
            End If

            boolResult2 = True
        Else
            boolResult2 = False
        End If

        Return boolResult2
    End Function

    ''' <summary>
    ''' Reads back the supported dongle version
    ''' </summary>
    Protected Function readIDSupportedDongleVersion(ByRef iDongleVersion As Integer) As Boolean
        ' Short form for FirstConnectedControlboxInfo. parametrizeDongle treats a False result as
        ' revision 0.
        Return readIDSupportedDongleVersion(FirstConnectedControlboxInfo, iDongleVersion)
    End Function

#End Region

End Class


End Namespace
