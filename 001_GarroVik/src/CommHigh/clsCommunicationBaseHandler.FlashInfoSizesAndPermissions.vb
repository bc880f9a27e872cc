' Reports the loaded flash images and wires progress callbacks into each flasher held by
' CommunicationHelper. It also reads parameter-image sizes from connected control boxes, falling
' back to sizes defined in the session database. It decides whether communication with each
' control box is allowed, first by the parameter context (product type and variant) and then by
' branding and visibility. The list-level methods use ConnectedControlboxInfoList when no list is
' passed, call the per-box overload for each entry, and collect the results in a dictionary or in
' allowed and not-allowed lists. The size readers return -1 for a box that is not initialized and
' -2 for a failed read. Only positive values are real sizes.
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.Frames
Imports GarroVik.Communication.Communication
Imports GarroVik.FlashTool
Imports GarroVik.ObjectData
Imports GarroVik.ObjectData.BusinessObjects.BC
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.Tools.Logging
Imports GarroVik.Tools.Utilities

Namespace CommHigh
    Partial Public MustInherit Class clsCommunicationBaseHandler
        Implements IDisposable


#Region "Properties"

        ''' <summary>
        ''' Builds one "name version - path" line (ending in CRLF) per flasher and joins them with
        ''' ", ". Only the overall IsFlashImageFileLoaded flag is checked, not each flasher. Any
        ''' exception, such as a flasher without a parser or header, or Aggregate on an empty
        ''' sequence, is swallowed, and the method returns an empty string.
        ''' </summary>
        Public Function getFlashImageFileInfoSimple() As String

            Dim sFlashImageInfo As String = ""

            If Me.IsFlashImageFileLoaded Then
                Try
                    sFlashImageInfo = Me.CommunicationHelper.Flasher.Select(Function(a) a.FlashImageParser.AppInfoHeader.DeviceOrFirmwareName & " " & a.FlashImageParser.AppInfoHeader.AppVersion4String & " - " & a.FlashImageParser.FilePath.ToString & vbCrLf).Aggregate(Function(a, b) IIf(b = "", "", a & ", " & b))
                Catch ex As Exception

                End Try
            End If

            Return sFlashImageInfo
        End Function

        ''' <summary>
        ''' Returns Version 0.0.0 when that flasher has no loaded image or no app info header, so
        ''' callers can compare against that value instead of handling Nothing.
        ''' </summary>
        Public Function getFlashImageFWRev(iIndex As Integer) As Version
            If Me.IsFlashImageFileLoaded(iIndex) AndAlso Not Me.CommunicationHelper.Flasher(iIndex).FlashImageParser.AppInfoHeader Is Nothing Then
                Return Me.CommunicationHelper.Flasher(iIndex).FlashImageParser.AppInfoHeader.AppVersion
            End If
            Return New Version(0, 0, 0)
        End Function

        ''' <summary>
        ''' iIndex is advanced by hand alongside the For Each so the indexed loaded-check matches
        ''' the current flasher. Flashers without an image are skipped, so positions in the returned
        ''' list need not equal flasher indices.
        ''' </summary>
        Public Function getFlashImageFileInfo() As List(Of String)

            Dim lstInfo As New List(Of String)
            Dim iIndex As Integer

            If Me.IsFlashImageFileLoaded Then
                iIndex = 0
                For Each oFlasher As IFlasher In Me.CommunicationHelper.Flasher
                    If Me.IsFlashImageFileLoaded(iIndex) Then
                        lstInfo.Add(oFlasher.FlashImageParser.ToString)
                    End If
                    iIndex += 1
                Next
            End If

            Return lstInfo
        End Function
        ''' <summary>
        ''' Per-index variant: returns the parser's ToString text, or an empty string when that
        ''' flasher has no loaded image.
        ''' </summary>
        Private Function getFlashImageFileInfo(iIndex As Integer) As String

            Dim sInfo As String = ""

            If Me.IsFlashImageFileLoaded(iIndex) Then
                sInfo = Me.CommunicationHelper.Flasher(iIndex).FlashImageParser.ToString
            End If

            Return sInfo
        End Function
        ''' <summary>
        ''' Always targets the flasher at index 0.
        ''' </summary>
        Public Function setFlashFirmwareInfoDelegate(oFlashInfoDelegate As Action(Of String)) As Boolean
            Return Me.setFlashFirmwareInfoDelegate(oFlashInfoDelegate, 0)
        End Function
        ''' <summary>
        ''' The guard uses the parameterless IsFlashImageFileLoaded, not the per-index check used by
        ''' getFlashImageFWRev, so the delegate is assigned whenever any image is loaded.
        ''' </summary>
        Public Function setFlashFirmwareInfoDelegate(oFlashInfoDelegate As Action(Of String), iIndex As Integer) As Boolean
            If Not Me.IsFlashImageFileLoaded Then
                Return False
            End If
            Me.CommunicationHelper.Flasher(iIndex).InfoUpdateDelegate = oFlashInfoDelegate
            Return True
        End Function

        ''' <summary>
        ''' Assigns the same delegate to every flasher. The result is that of the last call, so it
        ''' is False when there are no flashers (the loop body never runs) or when no image is
        ''' loaded. Every call tests the same overall flag, so all calls return the same value.
        ''' </summary>
        Public Function setFlashFirmwarePercentageDelegate(oFlashPercentageDelegate As Action(Of Integer)) As Boolean
            Dim bReturn As Boolean = False

            For i As Integer = 0 To Me.CommunicationHelper.Flasher.Count - 1
                bReturn = Me.setFlashFirmwarePercentageDelegate(oFlashPercentageDelegate, i)
            Next
            Return bReturn
        End Function

        ''' <summary>
        ''' Same guard as the info-delegate setter: the overall loaded flag, not the one for iIndex.
        ''' </summary>
        Public Function setFlashFirmwarePercentageDelegate(oFlashPercentageDelegate As Action(Of Integer), iIndex As Integer) As Boolean

            If Not Me.IsFlashImageFileLoaded Then
                Return False
            End If
            Me.CommunicationHelper.Flasher(iIndex).PercentageUpdateDelegate = oFlashPercentageDelegate
            Return True
        End Function

        ''' <summary>
        ''' Same pattern as the percentage setter: sets the device-count callback on every flasher
        ''' and returns the last result, which is False for an empty flasher list.
        ''' </summary>
        Public Function setFlashFirmwareDeviceCounteDelegate(oFlashDeviceCountDelegate As Action(Of Integer, Integer)) As Boolean
            Dim bReturn As Boolean = False

            For i As Integer = 0 To Me.CommunicationHelper.Flasher.Count - 1
                bReturn = Me.setFlashFirmwareDeviceCounteDelegate(oFlashDeviceCountDelegate, i)
            Next
            Return bReturn
        End Function
        Public Function setFlashFirmwareDeviceCounteDelegate(oFlashDeviceCountDelegate As Action(Of Integer, Integer), iIndex As Integer) As Boolean

            If Not Me.IsFlashImageFileLoaded Then
                Return False
            End If
            Me.CommunicationHelper.Flasher(iIndex).DeviceCountUpdate = oFlashDeviceCountDelegate
            Return True
        End Function
        ''' <summary>
        ''' Stores the callback on the handler itself, not on a flasher, so it needs no loaded image
        ''' and always reports True.
        ''' </summary>
        Public Function setUpDownloadDeviceCounteDelegate(oUpDownloadDeviceCounteDelegate As Action(Of Integer, Integer)) As Boolean
            Me.UpDownloadDeviceCounteDelegate = oUpDownloadDeviceCounteDelegate
            Return True
        End Function

        ''' <summary>
        ''' The result width iBytes comes from the ID parser for this device type before the
        ''' initialization check. Only that many leading bytes of the buffer are converted to Int32.
        ''' Returns -1 if the box is not initialized and -2 if the retried ID read fails.
        ''' </summary>
        Private Function readFactoryParameterSize(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer

            Dim i As Integer = 0
            Dim arrIDData As Byte()
            Dim iBytes As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)

            If Not oConnectedControlboxInfo.IsControlboxInitialized Then
                Return -1
            End If
            arrIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)

            ' Zeroes the buffer so any bytes the read does not fill convert as zero rather than as
            ' leftover content.
            Array.Clear(arrIDData, 0, arrIDData.Length)

            If Me.readIDDataLowLevelRetry(oConnectedControlboxInfo, ECBIDData.MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM, arrIDData, i, 1, ControlBoxXCP.EXCPErrorPacketCode.NO_ERROR) Then
                i = clsConvert.convertByteArray2Int32(arrIDData, 0, iBytes, False)
            Else
                Return -2
            End If

            Return i

        End Function
        ''' <summary>
        ''' Same read-and-convert sequence as readFactoryParameterSize, for the adaptive-parameter
        ''' length item, with the same -1 and -2 results.
        ''' </summary>
        Private Function readAdaptiveParameterSize(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer

            Dim i As Integer = 0
            Dim arrIDData As Byte()
            Dim iBytes As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)

            If Not oConnectedControlboxInfo.IsControlboxInitialized Then
                Return -1
            End If
            arrIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)

            Array.Clear(arrIDData, 0, arrIDData.Length)

            If Me.readIDDataLowLevelRetry(oConnectedControlboxInfo, ECBIDData.MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM, arrIDData, i, 1, ControlBoxXCP.EXCPErrorPacketCode.NO_ERROR) Then
                i = clsConvert.convertByteArray2Int32(arrIDData, 0, iBytes, False)
            Else
                Return -2
            End If

            Return i

        End Function
        ''' <summary>
        ''' Same sequence for the local-parameter length item, with the same -1 and -2 results.
        ''' </summary>
        Private Function readLocalParameterSize(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer

            Dim i As Integer = 0
            Dim arrIDData As Byte()
            Dim iBytes As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.LENGTH_OF_LOCAL_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)

            If Not oConnectedControlboxInfo.IsControlboxInitialized Then
                Return -1
            End If
            arrIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.LENGTH_OF_LOCAL_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)

            Array.Clear(arrIDData, 0, arrIDData.Length)

            If Me.readIDDataLowLevelRetry(oConnectedControlboxInfo, ECBIDData.LENGTH_OF_LOCAL_PARAM, arrIDData, i, 1, ControlBoxXCP.EXCPErrorPacketCode.NO_ERROR) Then
                i = clsConvert.convertByteArray2Int32(arrIDData, 0, iBytes, False)
            Else
                Return -2
            End If

            Return i

        End Function

        ''' <summary>
        ''' Reads the global parameter size of each box into a dictionary keyed by the box info.
        ''' Entries may hold -1 or -2. Dictionary.Add throws if the same info object appears twice
        ''' in the list.
        ''' </summary>
        Protected Function readGlobalParameterImageSize(Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, Integer)

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim dictSizes As New Dictionary(Of clsConnectedControlboxInfo, Integer)
            Dim iSize As Integer
            For Each oControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                iSize = Me.readGlobalParameterImageSize(oControlboxInfo)
                dictSizes.Add(oControlboxInfo, iSize)
            Next

            Return dictSizes
        End Function
        ''' <summary>
        ''' Per-box read of the global-parameter length item. This is the value
        ''' getGlobalParameterImageSize retries and that checkEPROMSize compares against the loaded
        ''' EPROM image.
        ''' </summary>
        Protected Function readGlobalParameterImageSize(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer

            Dim i As Integer = 0
            Dim arrIDData As Byte()
            Dim iBytes As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_FOR_GLOBAL_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)
            If Not oConnectedControlboxInfo.IsControlboxInitialized Then
                Return -1
            End If
            arrIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_FOR_GLOBAL_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)
            Array.Clear(arrIDData, 0, arrIDData.Length)
            If Me.readIDDataLowLevelRetry(oConnectedControlboxInfo, ECBIDData.MAX_AVAILABLE_LENGTH_FOR_GLOBAL_PARAM, arrIDData, i, 1, ControlBoxXCP.EXCPErrorPacketCode.NO_ERROR) Then
                i = clsConvert.convertByteArray2Int32(arrIDData, 0, iBytes, False)
            Else
                Return -2
            End If
            Return i
        End Function


        ''' <summary>
        ''' Returns 0 when no EPROM image is loaded; otherwise returns its length in bytes.
        ''' </summary>
        Public Function getEPROMImageSize() As Integer
            If Me.EpromImage Is Nothing Then
                Return 0
            End If
            Return Me.EpromImage.Length
        End Function

        ''' <summary>
        ''' Dictionary form of the per-box size lookup below, with the same duplicate-key rule as
        ''' readGlobalParameterImageSize.
        ''' </summary>
        Protected Function getGlobalParameterImageSize(bReadSizeFromCB As Boolean, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, Integer)

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim dictSizes As New Dictionary(Of clsConnectedControlboxInfo, Integer)
            Dim iSize As Integer
            For Each oControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                iSize = Me.getGlobalParameterImageSize(bReadSizeFromCB, oControlboxInfo)
                dictSizes.Add(oControlboxInfo, iSize)
            Next

            Return dictSizes
        End Function
        ''' <summary>
        ''' Returns the box-reported size when positive; otherwise returns the database size, which
        ''' may still be 0. With bReadSizeFromCB False, fResult stays 0 and the database path is
        ''' always taken.
        ''' </summary>
        Protected Function getGlobalParameterImageSize(bReadSizeFromCB As Boolean, oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer

            Dim fResult As Integer = 0
            Dim iCount As Integer

            clsFastDebugLogger.doFastLoggingDebugMode("getEpromImageSize", "START", "CT-CMD", enLogType.ACTIVITY_APP, enLogStatus.SUCCESS)
            If bReadSizeFromCB Then
                ' Up to four reads: the counter rises after each non-positive result, and the loop
                ' stops once it passes 3. For example, -2, -2, -2, -2 gives counts 1, 2, 3, 4 and
                ' leaves the loop with -2, which then triggers the database fallback.
                iCount = 0
                Do
                    fResult = Me.readGlobalParameterImageSize(oConnectedControlboxInfo)
                    If fResult > 0 Then
                        Exit Do
                    End If
                    iCount += 1
                    If iCount > 3 Then
                        Exit Do
                    End If
                Loop
            End If

            If fResult <= 0 Then
                fResult = Me.getDatabaseDefinedGlobalParameterImageSize(oConnectedControlboxInfo)
            End If

            ' The STOP log entry is written with error status when neither source yields a
            ' positive size.
            If fResult > 0 Then
                clsFastDebugLogger.doFastLoggingDebugMode("getEpromImageSize", "STOP", "CT-CMD", enLogType.ACTIVITY_APP, enLogStatus.SUCCESS)
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("getEpromImageSize", "STOP", "CT-CMD", enLogType.General, enLogStatus.[Error])
            End If

            Return fResult
        End Function

        ''' <summary>
        ''' Looks up the control box by device type and the firmware matching the box's config
        ''' version string. The firmware's EpromImageSize takes priority over the control box's. If
        ''' neither is positive or the control box is not found, the result is 0. When oFirmware is
        ''' Nothing, the null-conditional comparison is not True, so the control box size is used.
        ''' </summary>
        Private Function getDatabaseDefinedGlobalParameterImageSize(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Integer
            Dim fResult As Integer = 0
            Dim oControlbox As clsControlbox
            Dim oFirmware As clsFirmware


            oControlbox = Me.SessionData.getControlbox(oConnectedControlboxInfo.Controlbox.GetDeviceTypeEnum, True)

            If Not oControlbox Is Nothing Then
                'get firmware for current config version
                oFirmware = Me.SessionData.getFirmware(oControlbox, oConnectedControlboxInfo.ConfigVersionString, True)

                'check if firmware and EpromImageSize is defined
                If oFirmware?.EpromImageSize > 0 Then
                    fResult = oFirmware.EpromImageSize
                ElseIf oControlbox?.EpromImageSize > 0 Then
                    fResult = oControlbox.EpromImageSize
                Else
                    fResult = 0
                End If
            Else
                fResult = 0
            End If

            Return fResult
        End Function

        ''' <summary>
        ''' OK only when a positive size was found and the loaded EPROM image has exactly that
        ''' length. A missing EpromImage makes the null-conditional comparison not True, so the
        ''' result is INVALID_EPROM_SIZE.
        ''' </summary>
        Private Function checkEPROMSize(bReadEpromSizeFromCB As Boolean, oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Dim fCBEpromSize As Integer

            fCBEpromSize = Me.getGlobalParameterImageSize(bReadEpromSizeFromCB, oConnectedControlboxInfo)
            If fCBEpromSize > 0 AndAlso Me.EpromImage?.Length = fCBEpromSize Then
                Return enCommunicationErrors.OK
            End If
            Return enCommunicationErrors.INVALID_EPROM_SIZE
        End Function


#End Region

#Region "Brand"

        ''' <summary>
        ''' Synchronized locks on this instance for the whole call. The ByRef dictionary is always
        ''' replaced with a new one before the empty-list check, so callers receive an empty
        ''' dictionary for an empty list. The returned status is the error of the last failing box
        ''' in list order; earlier errors are kept only in the dictionary.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Overloads Function isCBCommunicationAllowedOfParameterContextAllConnectedControlboxList(bUseImageFileInfo As Boolean, bDongle As Boolean, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim enCommunicationError As enCommunicationErrors
            Dim enCBCommunicationStatus As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            If lstConnectedControlboxInfo.Count = 0 Then
                Return enCommunicationErrors.LIST_WITH_CONNECTED_CONTROLBOX_INFO_EMPTY
            End If

            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                enCommunicationError = Me.isCBCommunicationAllowedOfParameterContext(oConnectedControlboxInfo, bUseImageFileInfo, bDongle)
                If enCommunicationError <> enCommunicationErrors.OK Then
                    enCBCommunicationStatus = enCommunicationError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enCommunicationError)
                End If
            Next

            Return enCBCommunicationStatus

        End Function

        ''' <summary>
        ''' Takes the parameter context from the loaded XML zip parameter file, or from the session
        ''' firmware's active parameter set. A missing active set returns PARAMETER_FILE_UNKNOWN. A
        ''' missing or empty context imposes no restriction and returns OK. The same instance lock
        ''' is re-entered here from the list method, which Monitor allows.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function isCBCommunicationAllowedOfParameterContext(oConnectedControlboxInfo As clsConnectedControlboxInfo, bUseImageFileInfo As Boolean, bDongle As Boolean) As enCommunicationErrors
            Dim enCBCommunicationStatus As enCommunicationErrors = enCommunicationErrors.OK
            Dim dictParameterContext As New Dictionary(Of enParameterContextType, SEncodedPValue)

            If bUseImageFileInfo Then
                dictParameterContext = Me.XmlZipFileHandler?.ParameterFile?.ParameterContext
            Else
                Dim oParameterSet = SessionData.getFirmware.ActiveParameterSetCollection
                If oParameterSet Is Nothing Then
                    dictParameterContext = New Dictionary(Of enParameterContextType, SEncodedPValue)
                    Return enCommunicationErrors.PARAMETER_FILE_UNKNOWN
                End If

                dictParameterContext = oParameterSet.ParameterContext
            End If

            If dictParameterContext Is Nothing OrElse dictParameterContext.Count = 0 Then
                Return enCommunicationErrors.OK
            End If

            Dim eProductType As EInternalProductType = EInternalProductType.NotDefined
            Dim eProductVariant As EInternalProductVariant = EInternalProductVariant.NO_DEFINITION
            Dim bIsGenericProductType As Boolean = False

            'check if current control box has a generic product type
            If GetType(EInternalProductType).GetField(If(oConnectedControlboxInfo.Controlbox?.ControlboxVersionInfo.InternalProductType.ToString, ""))?.IsDefined(GetType(GenericProductTypeAttribute), False) Then
                bIsGenericProductType = True
            End If

            '[START] get/check the encodedPValue information form the parameter context
            For Each oKVP In dictParameterContext
                ' Context values may be Integer or Decimal. Decimals are truncated with Int, so
                ' 3.7 becomes 3. Any other type leaves the product type at NotDefined or the
                ' variant at NO_DEFINITION.
                Select Case oKVP.Key
                    Case enParameterContextType.PRODUCT_TYPE
                        Select Case oKVP.Value.ParameterType
                            Case GetType(Integer)
                                eProductType = CInt(oKVP.Value.Value)
                            Case GetType(Decimal)
                                eProductType = Int(CDec(oKVP.Value.Value))
                            Case Else
                                eProductType = EInternalProductType.NotDefined
                        End Select

                        ' A product type named in the context can also mark the check as generic,
                        ' but only if it is a defined enum value whose field carries the
                        ' attribute.
                        If eProductType <> EInternalProductType.NotDefined AndAlso [Enum].IsDefined(GetType(EInternalProductType), eProductType) AndAlso GetType(EInternalProductType).GetField(eProductType.ToString).IsDefined(GetType(GenericProductTypeAttribute), False) Then
                            bIsGenericProductType = True
                        End If

                    Case enParameterContextType.PRODUCT_VARIANT_TYPE
                        Select Case oKVP.Value.ParameterType
                            Case GetType(Integer)
                                eProductVariant = CInt(oKVP.Value.Value)
                            Case GetType(Decimal)
                                eProductVariant = Int(CDec(oKVP.Value.Value))
                            Case Else
                                eProductVariant = EInternalProductVariant.NO_DEFINITION
                        End Select

                    Case enParameterContextType.PAR_CONTEXT_UNDEFINED
                        'DO Nothing
                End Select
            Next
            '[END] get/check the encodedPValue information form the parameter context


            'Check for product type and product variant [START]
            If bIsGenericProductType = False Then
                ' The match runs only for a non-generic, defined product type above NotDefined in
                ' enum order. Both type and variant must equal the box's values. If the context
                ' gives no variant, NO_DEFINITION is compared, so a box with any other variant is
                ' rejected. A Nothing Controlbox makes both comparisons not True, and the method
                ' returns OK.
                If eProductType <> EInternalProductType.NotDefined AndAlso eProductType >= EInternalProductType.NotDefined Then
                    If oConnectedControlboxInfo.Controlbox?.ControlboxVersionInfo.InternalProductType <> eProductType Then
                        Return enCommunicationErrors.PRODUCT_TYPE_MISSSMATCHING
                    End If
                    If oConnectedControlboxInfo.Controlbox?.ControlboxVersionInfo.ProductVariant <> eProductVariant Then
                        Return enCommunicationErrors.PRODUCT_TYPE_MISSSMATCHING
                    End If
                End If
            End If
            'Check for product type and product variant [END]


            Return enCBCommunicationStatus

        End Function


        ''' <summary>
        ''' Rebuilds both ByRef lists on each call and sorts every box into one of them. Returns
        ''' False if any box is not allowed. An empty list returns True with both lists empty.
        ''' </summary>
        Protected Function isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(Optional ByRef lstAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstNotAllowedConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim bBrandingAllowed = True

            lstNotAllowedConnectedControlboxInfo = New List(Of clsConnectedControlboxInfo)
            lstAllowedConnectedControlboxInfo = New List(Of clsConnectedControlboxInfo)

            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo

                If Not Me.isCBCommunicationAllowedOfBranding(oConnectedControlboxInfo) Then
                    bBrandingAllowed = False
                    lstNotAllowedConnectedControlboxInfo.Add(oConnectedControlboxInfo)
                Else
                    lstAllowedConnectedControlboxInfo.Add(oConnectedControlboxInfo)
                End If
            Next

            Return bBrandingAllowed
        End Function
        ''' <summary>
        ''' The outcome is also stored on the info object as WrongCBBranding. A rejection raises
        ''' DEVICE_DETECTION_INVALID through BeginInvoke, so the notification runs asynchronously
        ''' and this method does not wait for it.
        ''' </summary>
        Protected Function isCBCommunicationAllowedOfBranding(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean

            oConnectedControlboxInfo.WrongCBBranding = Not Me.checkIfCBCommunicationIsAllowed(oConnectedControlboxInfo)

            If oConnectedControlboxInfo.WrongCBBranding Then
                CommInfoUpdateDelegate?.BeginInvoke(ECommInfoUpdate.DEVICE_DETECTION_INVALID, "", "", Nothing, Nothing)
            End If

            Return Not oConnectedControlboxInfo.WrongCBBranding
        End Function

        ''' <summary>
        ''' The shortcuts come first: recognize-all mode, LD membership, then the COM server,
        ''' gateway module and service gateway device classes, which are allowed without reading
        ''' branding or visibility.
        ''' </summary>
        Private Function checkIfCBCommunicationIsAllowed(oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean

            If Me.IsRecognitionOfAllCBAllowed Then
                Return True
            End If

            'for members even master database break
            If Me.SessionData.IsLDMember Then
                Return True
            End If

            If oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.COM_SERVER Or
                    oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.GW_MODULE Or
                    oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.SERVICE_DEVICES_GTW Then
                Return True
            End If

            Dim oCBBranding As enBranding = Nothing

            oCBBranding = oConnectedControlboxInfo.Branding

            ' A cached branding of 0 or less is replaced by one read from the box. If that read
            ' fails, the cached value stays, so a 0 branding still counts as allowed by the
            ' branding term below.
            If oCBBranding <= 0 Then
                Dim oReadCBBranding As enBranding = Nothing
                If Me.readIDBrandingParsed(oConnectedControlboxInfo, oReadCBBranding) Then
                    ' CB Branding read - OK
                    oCBBranding = oReadCBBranding
                End If
            End If

            Dim bIsVisible As Boolean = False
            ' RecognizeRivalryCB makes every device visible. Otherwise a fixed device list
            ' decides, and any other device falls back to the database control box's IsVisible
            ' flag. A device missing from the database is treated as invisible.
            If Me.RecognizeRivalryCB = True Then
                bIsVisible = True
            Else
                Select Case oConnectedControlboxInfo.Controlbox.DeviceType
                    Case EDevice.UNKNOWN, EDevice.SB_200, EDevice.RDW2_STD_DOLPHINV1, EDevice.RDW2_STD_WILDCATV1, EDevice.ACP, EDevice.RDW2_STD_LAB_V1
                        bIsVisible = False
                    Case EDevice.RDW2_STD_LAB_V2
                        bIsVisible = False
                    Case EDevice.RDW2_STD_DOLPHIN, EDevice.RDW2_STD_WILDCAT_KG, EDevice.RDW2_STD_WILDCAT_V2               'Check if the device is already on Rivalry (DRW)
                        bIsVisible = True
                    Case EDevice.DRW_MODULE, EDevice.DRW_MOTOR, EDevice.DRW_BREAKOUT_BOX                 'Check if the device is already on Rivalry (DRW)
                        bIsVisible = True
                    Case EDevice.SDDU                  'Check if the device is SDDU
                        bIsVisible = True
                    Case EDevice.KNOWN_DEVICE_OR_ERROR_OR_DONGLE     'Dongle
                        bIsVisible = True
                    Case EDevice.S_CON_TOOL
                        bIsVisible = True
                    Case EDevice.CANTOOL, EDevice.DCI_CONF_TOOL, EDevice.MESSAGE_CREATOR, EDevice.GBCT_DB, EDevice.DRW_KVASER           'Check if the Device is CAN Tool (DRW/CAO2) or DB Editor
                        bIsVisible = True
                    Case EDevice.IUM                   'check if the CB Type an TCU
                        bIsVisible = True
                    Case Else
                        Dim oControlbox As clsControlbox = Me.SessionData.getControlbox(oConnectedControlboxInfo.Controlbox.DeviceType, True)
                        If oControlbox Is Nothing Then
                            bIsVisible = False
                        Else
                            bIsVisible = oControlbox.IsVisible
                        End If
                End Select
            End If

            ' VB's Or and And evaluate every operand, so the permission lookup runs even when an
            ' earlier term is already True. Branding passes if all brandings are recognized, the
            ' branding is 0, or the user's branding permits it, and the device must also be
            ' visible.
            Return (Me.RecognizeAllBrandings Or oCBBranding = 0 Or Me.isUserActionPermittedForUserBranding(oCBBranding)) And bIsVisible

        End Function
        ''' <summary>
        ''' A branding of 0 is not permitted here. Admin and Service are permitted for any customer.
        ''' Any other branding is permitted only when it equals the session customer's BrandingEn.
        ''' </summary>
        Private Function isUserActionPermittedForUserBranding(oCBBranding As enBranding) As Boolean

            Dim bResult As Boolean

            If oCBBranding = 0 Then
                bResult = False

            ElseIf oCBBranding = enBranding.Admin Then
                bResult = True

            ElseIf oCBBranding = enBranding.Service Then
                bResult = True

            ElseIf oCBBranding = Me.SessionData.Customer.Branding.BrandingEn Then
                bResult = True

            Else
                bResult = False
            End If

            Return bResult
        End Function


#End Region

    End Class
End Namespace
