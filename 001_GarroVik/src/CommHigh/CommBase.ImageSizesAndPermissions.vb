' Works out image sizes for a connected control box and decides whether the program may talk to
' it. Sizes are read from the box's ID data through ReadIDDataLowLevel and decoded with
' clsConvert; when the box gives no usable size, the code falls back to sizes defined for the
' firmware or the control box in the session database. Permission combines session flags, device
' class, branding (read from the box when not yet known) and per-device visibility. A separate
' check compares product type and variant from a parameter context with the box's version info.
' Metadata upload reads an offset/length pair, checks it against the global parameter image size,
' then reads and parses that block.
#Region "Imports"

Imports System.IO
Imports System.Runtime.CompilerServices
Imports GarroVik.SQLDBXMLStore

Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.EpromImage
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Logging
Imports GarroVik.Tools.Utilities
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.XCP.DataTypes
Imports GarroVik.Communication.Dongle.CommandProtocol
Imports GarroVik.Communication.Communication

#End Region

Namespace CommHigh

    Partial Public Class CommBase
        Implements IDisposable

#Region " Declarations "

#End Region

#Region "ProtectionRoutines"

#Region "ImageInfo"

        ''' <summary>
        ''' Reads the local parameter length entry from the box's ID data. If the box is not
        ''' initialized, the output stays 0 and a config error is returned. If the read fails, the
        ''' output is -2, so a caller can tell a failed read from an uninitialized box.
        ''' </summary>
        Private Function ReadLocalParameterSize(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                ByRef iImageSize As Int32) As SCommunicationError
            Dim oError As New SCommunicationError(ECommunicationError.NONE)

            Dim aByte() As Byte
            Dim iOffset As Integer = 0
            ' Set before any early return, so the ByRef output is always defined.
            iImageSize = 0

            If Not oConnectedControlboxInfo.IsControlboxInitialized Then
                Return New SCommunicationError(ECommunicationError.GET_IMAGE_SIZE_CONFIG_NOT_DEFINED)
            End If

            ' iSize is the number of result bytes the parser defines for this ID entry on this
            ' device type. Only that many bytes, counted from index 0 of the buffer, are decoded
            ' below.
            Dim iSize As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.LENGTH_OF_LOCAL_PARAM, _
                                                                                                             oConnectedControlboxInfo.Controlbox.DeviceType)
            aByte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.LENGTH_OF_LOCAL_PARAM, _
                                                                                           oConnectedControlboxInfo.Controlbox.DeviceType)
            ' Clearing makes any bytes the read does not fill decode as zero instead of leftover
            ' content.
            System.Array.Clear(aByte, 0, aByte.Length)

            oError = ReadIDDataLowLevel(oConnectedControlboxInfo, _
                                        ECBIDData.LENGTH_OF_LOCAL_PARAM, _
                                        aByte, _
                                        iOffset, _
                                        1, ControlBoxXCP.EXCPErrorPacketCode.NONE)

            If Not oError.IsError Then
                ' Decodes iSize bytes starting at index 0 into the size. The False argument is
                ' passed through to clsConvert unchanged.
                iImageSize = clsConvert.convertByteArray2Int32(aByte, 0, iSize, False)
            Else
                ' -2 marks a failed device read and differs from the 0 used when the box is not
                ' initialized.
                iImageSize = -2
            End If

            Return oError

        End Function

        ''' <summary>
        ''' Same pattern as ReadLocalParameterSize, but for the maximum length available for global
        ''' parameters. GetGlobalParameterImageSize calls it repeatedly in its retry loop and treats
        ''' any value of 0 or less as unusable.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function ReadGlobalParameterImageSize(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                     ByRef iEpromSize As Int32) As SCommunicationError
            Dim oError As New SCommunicationError(ECommunicationError.NONE)
            Dim aByte() As Byte
            Dim iOffset As Integer = 0
            iEpromSize = 0

            If Not oConnectedControlboxInfo.IsControlboxInitialized Then
                Return New SCommunicationError(ECommunicationError.GET_IMAGE_SIZE_CONFIG_NOT_DEFINED)
            End If

            Dim iSize As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_FOR_GLOBAL_PARAM, _
                                                                                                             oConnectedControlboxInfo.Controlbox.DeviceType)
            aByte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.MAX_AVAILABLE_LENGTH_FOR_GLOBAL_PARAM, _
                                                                                           oConnectedControlboxInfo.Controlbox.DeviceType)
            System.Array.Clear(aByte, 0, aByte.Length)

            oError = ReadIDDataLowLevel(oConnectedControlboxInfo, _
                                        ECBIDData.MAX_AVAILABLE_LENGTH_FOR_GLOBAL_PARAM, _
                                        aByte, _
                                        iOffset, _
                                        1, ControlBoxXCP.EXCPErrorPacketCode.NONE)

            If Not oError.IsError Then
                iEpromSize = clsConvert.convertByteArray2Int32(aByte, 0, iSize, False)
            Else
                iEpromSize = -2
            End If

            Return oError

        End Function

        ''' <summary>
        ''' EpromImageSize will be returned
        ''' </summary>
        ''' <returns>fileSize or 0 if no image is loaded</returns>
        Public Function GetEPROMImageSize() As Integer

            ' The null-conditional chain returns 0 when CommData or its EpromImage is Nothing;
            ' otherwise it returns the image array's length.
            GetEPROMImageSize = If(CommData?.EpromImage?.Length, 0)

        End Function

        ''' <summary>
        ''' Returns local image size
        ''' This image size is used for file size creation
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo"></param>
        ''' <param name="iEpromSize"></param>
        ''' <returns>
        ''' </returns>
        ''' <remarks>
        ''' This function is used in DONGLE,..., NON-CRITICAL SYNC (Retrieve, UploadOnly) and Licensing Tool. See also EnableUI call which leads here
        ''' </remarks>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function GetGlobalParameterImageSize(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                    ByVal bReadSizeFromCB As Boolean, _
                                                    ByRef iEpromSize As Int32) As SCommunicationError

            ' oError stays NONE when bReadSizeFromCB is False. iImageSize then stays 0, which
            ' forces the database fallback below.
            Dim oError As New SCommunicationError(ECommunicationError.NONE)
            Dim iImageSize As Integer = 0

            clsFastDebugLogger.doFastLoggingDebugMode("getEpromImageSize", _
                                                      "START", _
                                                      "CT-CMD", _
                                                      enLogType.General, _
                                                      enLogStatus.OTHER)

            If bReadSizeFromCB Then
                'Retry down loading of Image Size ..sometimes the image size was not received was 0 ,retry 3 times 
                Dim iRetry As Integer = 0
                ' 0 To 3 allows at most four reads: the first one plus three retries. A read that
                ' succeeds but yields 0 is retried like a failed one. After the loop, oError holds
                ' only the result of the last attempt.
                For iRetry = 0 To 3
                    oError = ReadGlobalParameterImageSize(oConnectedControlboxInfo, iImageSize)
                    If iImageSize > 0 Then
                        'Exit retry loop
                        Exit For
                    End If
                Next
            End If

            ' The database fallback runs when the last device read failed or gave no positive
            ' size. It replaces oError with its own result, which is always NONE. Example: four
            ' reads that return 0 followed by a firmware definition of 65536 give iEpromSize 65536
            ' and no error.
            If (oError.IsError OrElse iImageSize <= 0) Then
                oError = GetDatabaseDefinedGlobalParameterImageSize(oConnectedControlboxInfo, _
                                                                    iImageSize)
            End If

            ' Success or failure is logged from the final size alone, whatever oError holds.
            If (iImageSize > 0) Then
                clsFastDebugLogger.doFastLoggingDebugMode("getEpromImageSize", _
                                                          "STOP", _
                                                          "CT-CMD", _
                                                          enLogType.General, _
                                                          enLogStatus.OTHER)
            Else
                clsFastDebugLogger.doFastLoggingDebugMode("getEpromImageSize", _
                                                          "STOP", _
                                                          "CT-CMD", _
                                                          enLogType.ERROR, _
                                                          enLogStatus.FAILURE)
            End If

            ' The output is assigned only once, so callers never see the intermediate -2 from a
            ' failed read.
            iEpromSize = iImageSize

            Return oError

        End Function

        ''' <summary>
        ''' Looks up the control box definition by device type enum, then that box's firmware for
        ''' the connected config version string. The firmware's EpromImageSize wins over the control
        ''' box's. If neither is positive, or no control box definition exists, the size is 0. The
        ''' returned error is always NONE, so callers detect failure only by a size of 0.
        ''' </summary>
        Private Function GetDatabaseDefinedGlobalParameterImageSize(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                                    ByRef iEpromSize As Int32) As SCommunicationError

            Dim oError As New SCommunicationError(ECommunicationError.NONE)
            iEpromSize = 0

            Dim oControlbox As clsControlbox = SessionData.getControlbox(oConnectedControlboxInfo.Controlbox.GetDeviceTypeEnum(), True)
            If (Not oControlbox Is Nothing) Then

                'Load from Firmware
                Dim oFirmware As clsFirmware = SessionData.getFirmware(oControlbox, _
                                                                       oConnectedControlboxInfo.ConfigVersionString, _
                                                                       True)

                ' When oFirmware is Nothing, the lifted comparison yields Nothing, which If treats
                ' as False, so control falls through to the control box definition.
                If oFirmware?.EpromImageSize > 0 Then
                    'Firmware definition
                    iEpromSize = oFirmware.EpromImageSize
                ElseIf oControlbox?.EpromImageSize > 0 Then
                    'Controlbox definition
                    iEpromSize = oControlbox.EpromImageSize
                Else
                    iEpromSize = 0
                End If
            Else
                iEpromSize = 0
            End If

            Return oError

        End Function

#End Region

#Region "ConnectedControlBoxInfo"

        ''' <summary>
        ''' Wraps the Boolean overload and maps a refusal to the branding-not-allowed code and
        ''' CBBRANDING_NOT_MATCHING. The result is also returned through allowed.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function IsCBCommunicationAllowedOfBranding(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                           ByRef allowed As Boolean) As (enCommunicationErrors, SCommunicationError)

            allowed = IsCBCommunicationAllowedOfBranding(oConnectedControlboxInfo)

            If allowed Then
                Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NONE))
            Else
                Return (enCommunicationErrors.CTR_ERROR_COMMUNICATION_NOT_ALLOWED_OF_BRANDING, _
                        New SCommunicationError(ECommunicationError.CBBRANDING_NOT_MATCHING))
            End If

        End Function

        ''' <summary>
        ''' Runs CheckIfCBCommunicationIsAllowed, stores its negation in WrongCBBranding on the info
        ''' object, and returns the check's result. On refusal it also raises
        ''' DEVICE_DETECTION_INVALID asynchronously through BeginInvoke when a delegate is set.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function IsCBCommunicationAllowedOfBranding(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean

            ' The local holds True when communication is refused, despite its name.
            Dim bCBCommunicationIsAllowedOfBranding As Boolean = Not CheckIfCBCommunicationIsAllowed(oConnectedControlboxInfo)
            oConnectedControlboxInfo.WrongCBBranding = bCBCommunicationIsAllowedOfBranding

            If bCBCommunicationIsAllowedOfBranding Then
                'Report Warning to UI
                CommInfoUpdateDelegate?.BeginInvoke(ECommInfoUpdate.DEVICE_DETECTION_INVALID, "", "", Nothing, Nothing)
            End If
            Return Not oConnectedControlboxInfo.WrongCBBranding

        End Function

        ''' <summary>
        ''' If true, communication with the CB is allowed
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CheckIfCBCommunicationIsAllowed(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                        ByRef allowed As Boolean) As (enCommunicationErrors, SCommunicationError)

            ' Same error mapping as the branding wrapper, but without the side effects on
            ' WrongCBBranding and the UI.
            allowed = CheckIfCBCommunicationIsAllowed(oConnectedControlboxInfo)

            If allowed Then
                Return (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NONE))
            Else
                Return (enCommunicationErrors.CTR_ERROR_COMMUNICATION_NOT_ALLOWED_OF_BRANDING, _
                        New SCommunicationError(ECommunicationError.CBBRANDING_NOT_MATCHING))
            End If

        End Function

        ''' <summary>
        ''' If true, communication with the CB is allowed
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CheckIfCBCommunicationIsAllowed(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean

            ' Checks run in order and the first match wins. The global recognition flag and
            ' session membership allow everything, and the three drive-control classes are always
            ' allowed. Everything else must pass both the branding rule and the visibility rule.
            If IsRecognitionOfAllCBAllowed Then
                Return True
            ElseIf SessionData.IsLDMember Then
                Return True
            ElseIf oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.AUGER_DRIVE_CONTROL _
               Or oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.AMP_DRIVE_CONTROL _
               Or oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.VARIABLE_FREQUENCY_DRIVE_CONTROL Then
                Return True
            Else
                ' A branding of 0 or less means it is not yet known, so it is read from the box.
                ' If that read fails, the value from the info object is kept.
                Dim oBranding As enBranding = -1
                oBranding = oConnectedControlboxInfo.Branding
                If oBranding <= 0 Then
                    'CheckIfCBCommunicationIsAllowed may be called before Branding is available
                    'So read Branding via EXT_ID_BRANDING
                    Dim brandingOld As enBranding = 0
                    Dim oResult As (enCommunicationErrors, SCommunicationError) = ReadBranding(oConnectedControlboxInfo, False, brandingOld)
                    If Not oResult.Item2.IsError Then
                        oBranding = brandingOld
                    End If
                End If

                Dim isVisible As Boolean = False

                ' Check visibility. ID_BRANDING shall not be used here as race condition possible.
                If RecognizeRivalryCB = True Then
                    ' testing only
                    isVisible = True
                Else
                    ' Some device types are fixed as hidden and the listed families are fixed as
                    ' visible. Any other type uses IsVisible from its control box definition and
                    ' counts as hidden when no definition exists.
                    Select Case oConnectedControlboxInfo.Controlbox.DeviceType
                        Case EDevice.UNSPECIFIC, EDevice.DSM4, EDevice.X2, EDevice.IPClient, EDevice.DSM5, EDevice.DSM6
                            isVisible = False
                        Case EDevice.DONGLE_V1
                            isVisible = False
                        Case EDevice.R430_0, EDevice.R430_1, EDevice.R430_2
                            isVisible = True
                        Case EDevice.R470_0, EDevice.R470_1, EDevice.R470_2
                            isVisible = True
                        Case EDevice.Metrotech440ph
                            isVisible = True
                        Case EDevice.HFU3L
                            isVisible = True
                        Case EDevice.HFU3L_H1
                            isVisible = True
                        Case EDevice.ToolboxVariant4ch _
                            , EDevice.ToolboxVariant8ch _
                            , EDevice.ToolboxVariant2ch _
                            , EDevice.ToolboxVariant1ch _
                            , EDevice.Broadband
                            isVisible = True
                        Case EDevice.AllCommandBox
                            isVisible = True
                        Case Else
                            Dim oControlbox As clsControlbox
                            oControlbox = SessionData.getControlbox(oConnectedControlboxInfo.Controlbox.DeviceType, True)

                            If oControlbox Is Nothing Then
                                isVisible = False
                            Else
                                isVisible = oControlbox.IsVisible
                            End If
                    End Select
                End If

                ' Or and And do not short-circuit, so IsUserActionPermittedForUserBranding always
                ' runs. Example: a visible R430 reporting branding 0, with RecognizeAllBrandings
                ' False, gives (False Or False Or False) And True, which is False.
                Return (RecognizeAllBrandings Or oBranding = enBranding.DEBUG_BRANDING Or IsUserActionPermittedForUserBranding(oBranding)) And isVisible
            End If

        End Function

        ''' <summary>
        ''' Branding 0 is always refused, and the two advanced and extended debug brandings are
        ''' always accepted. Any other value must equal the session customer's branding.
        ''' </summary>
        Private Function IsUserActionPermittedForUserBranding(ByVal oCBBranding As enBranding) As Boolean

            If oCBBranding = 0 Then
                Return False
            End If

            If oCBBranding = enBranding.STANDARD_BRANDING_DEBUG_ADVANCED Then
                Return True
            End If

            If oCBBranding = enBranding.EXTENDED_DEBUG_BRANDING Then
                Return True
            End If

            If oCBBranding = SessionData.Customer.Branding.BrandingEn Then
                Return True
            Else
                Return False
            End If

        End Function

#End Region

#Region "ParameterSet"
        ''' <summary>
        ''' Check Cb trying to communicate against CB_HW_Context parameters
        ''' GUI/Api call:		Read/Write parameter + Download/Firmware Upgrade
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">Datastruct informed about CB and SW including active parameters</param>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Private Function IsCBCommunicationAllowedOfParameterContext(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                                   ByVal bUseImageFileInfo As Boolean, _
                                                                   ByVal bDongle As Boolean) As (enCommunicationErrors, SCommunicationError)

            ' The context comes from the loaded image file's parameter file when bUseImageFileInfo
            ' is set, or otherwise from the session firmware's active parameter set collection. A
            ' missing active collection is an error, but a missing or empty context passes with no
            ' check.
            Dim oError As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.NONE))

            Dim dicParameterContext As New Dictionary(Of enParameterContextType, SEncodedPValue)

            If bUseImageFileInfo Then
                dicParameterContext = XmlZipFileHandler?.ParameterFile?.ParameterContext
            Else
                Dim oParamCollection As clsParameterSetCollection = SessionData.getFirmware().ActiveParameterSetCollection
                If oParamCollection Is Nothing Then
                    'no active parameter to handle
                    dicParameterContext = New Dictionary(Of enParameterContextType, SEncodedPValue)
                    Return (enCommunicationErrors.CTR_NO_PARAMETER_DEFINITION_FOUND, _
                            New SCommunicationError(ECommunicationError.ID_NO_ACTIVE_PARAMCOL_FOUND))
                Else
                    dicParameterContext = oParamCollection.ParameterContext
                End If
            End If

            If dicParameterContext Is Nothing OrElse dicParameterContext.Count = 0 Then
                Return (enCommunicationErrors.OK, _
                        New SCommunicationError(ECommunicationError.NONE))
            End If

            ' Zero means the context gave no product type or variant.
            Dim iPType As EInternalProductType = 0
            Dim iPVariant As EInternalProductVariant = 0
            Dim bIsGenericOrEmpty As Boolean = False

            ' Reflection on the enum member name checks whether the box's own product type carries
            ' GenericProductTypeAttribute. An undefined value or a missing Controlbox makes
            ' GetField return Nothing, and ?. then turns the test into False.
            If GetType(EInternalProductType).GetField(If(oConnectedControlboxInfo.Controlbox?.ControlboxVersionInfo.InternalProductType.ToString(), ""))?.IsDefined(GetType(GenericProductTypeAttribute), False) Then
                bIsGenericOrEmpty = True
            End If

            ' PT and PV values may be Integer or Decimal. Decimals are floored, so 12.7 becomes
            ' 12, and any other value type counts as 0.
            For Each item As KeyValuePair(Of enParameterContextType, SEncodedPValue) In dicParameterContext
                Select Case item.Key
                    Case enParameterContextType.PT
                        'GetCB HW Adapter ProductType
                        Select Case item.Value.ParameterType
                            Case GetType(Integer)
                                iPType = CInt(item.Value.Value)
                            Case GetType(Decimal)
                                iPType = Convert.ToInt32(Math.Floor(CDec(item.Value.Value)))
                            Case Else
                                iPType = 0
                        End Select

                        ' A generic product type named in the context also disables the match.
                        ' IsDefined is checked first because GetField on an undefined number's
                        ' string returns Nothing.
                        If iPType <> 0 AndAlso [Enum].IsDefined(GetType(EInternalProductType), iPType) AndAlso GetType(EInternalProductType).GetField(iPType.ToString()).IsDefined(GetType(GenericProductTypeAttribute), False) Then
                            bIsGenericOrEmpty = True
                        End If

                    Case enParameterContextType.PV
                        'GetCB HW Adapter ProductVariant
                        Select Case item.Value.ParameterType
                            Case GetType(Integer)
                                iPVariant = CInt(item.Value.Value)
                            Case GetType(Decimal)
                                iPVariant = Convert.ToInt32(Math.Floor(CDec(item.Value.Value)))
                            Case Else
                                iPVariant = 0
                        End Select

                    Case enParameterContextType.BinaryRevision
                        'ignore no check ever ->PASSED
                End Select
            Next

            ' If either side is generic, nothing is compared. A missing or negative type also
            ' passes. Otherwise both type and variant must match. Example: context PT 5 with no PV
            ' against a box of type 5, variant 3 fails, because the absent variant counts as 0. A
            ' Nothing Controlbox makes the comparisons Nothing, which If treats as passing.
            If bIsGenericOrEmpty = False Then
                'ProductType
                If (iPType = 0) OrElse (iPType < 0) Then
                    Return oError
                End If

                If oConnectedControlboxInfo.Controlbox?.ControlboxVersionInfo.InternalProductType <> iPType Then
                    Return (enCommunicationErrors.CTR_ERROR_PTYPE_NOT_MATCHING, _
                           New SCommunicationError(ECommunicationError.CB_IMAGE_FILE_PRODUCTTYPE_NOT_MATCHING))
                End If

                'ProductVariant
                If oConnectedControlboxInfo.Controlbox?.ControlboxVersionInfo.ProductVariant <> iPVariant Then
                    Return (enCommunicationErrors.CTR_ERROR_PTYPE_NOT_MATCHING, _
                           New SCommunicationError(ECommunicationError.CB_IMAGE_FILE_PRODUCTTYPE_NOT_MATCHING))
                End If
            End If

            Return oError

        End Function

#End Region


#Region "Metadata"

        ''' <summary>
        ''' Supported only for the three dongle device classes; any other class gets a not-supported
        ''' error. Reads the metadata offset and length from ID data, checks them against the global
        ''' parameter image size, reads that range from the box and parses it with a parser chosen
        ''' by device class. On any failure the output is an empty list with userCancelNotAllowed.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadMetadataFromCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                              ByRef lstMetadata As List(Of clsMetadataElement)) As (enCommunicationErrors, SCommunicationError)

            Dim oError As New SCommunicationError(ECommunicationError.NONE)

            If oConnectedControlboxInfo.Controlbox.DeviceClassType <> EDeviceClasses.SLAVE_DONGLE_SM _
            AndAlso oConnectedControlboxInfo.Controlbox.DeviceClassType <> EDeviceClasses.MASTER_DONGLE_SM _
            AndAlso oConnectedControlboxInfo.Controlbox.DeviceClassType <> EDeviceClasses.DONGLE Then

                Return (enCommunicationErrors.CTR_METADATA_NOT_SUPPORTED_BY_DEVICE, _
                       New SCommunicationError(ECommunicationError.METADATA_READ_CB_HARDWARE_MODULE_NOT_SUPPORTED))
            End If

            Dim lstReadMetadata As New List(Of clsMetadataElement)

            Dim aByte() As Byte
            Dim iOffset As Integer = 0

            aByte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.EE_IMAGE_METADATA_OFFSET_AND_LENGTH, _
                                                                                           oConnectedControlboxInfo.Controlbox.DeviceType)

            oError = ReadIDDataLowLevel(oConnectedControlboxInfo, _
                                       ECBIDData.EE_IMAGE_METADATA_OFFSET_AND_LENGTH, _
                                       aByte, _
                                       iOffset, _
                                       1, ControlBoxXCP.EXCPErrorPacketCode.NONE)

            Dim iEpromImageOffsetMetadata As Integer = -1
            Dim iEpromImageSizeMetadata As Integer = -1

            ' Each value is two bytes: the offset at index 0 and the length at index 2. A value
            ' that fails checkByteLimits, or a failed read, leaves -1.
            If Not oError.IsError AndAlso iOffset >= 0 Then
                If clsConvert.checkByteLimits(aByte, 0, 2) Then
                    iEpromImageOffsetMetadata = clsConvert.convertByteArray2Int32(aByte, 0, 2, False)
                Else
                    iEpromImageOffsetMetadata = -1
                End If
                If clsConvert.checkByteLimits(aByte, 2, 2) Then
                    iEpromImageSizeMetadata = clsConvert.convertByteArray2Int32(aByte, 2, 2, False)
                Else
                    iEpromImageSizeMetadata = -1
                End If
            End If

            Dim iEpromSize As Integer = 0
            ' This replaces the ID read's error. A failed ID read is still caught later, because
            ' its length of -1 fails the check for a length of 0 or more.
            oError = GetGlobalParameterImageSize(oConnectedControlboxInfo, _
                                                    True, _
                                                    iEpromSize)

            ' Rejects a block that starts or ends at or beyond the image size. Example: size 8192,
            ' offset 8000 and length 300 give 8300 >= 8192, which is rejected.
            If Not oError.IsError AndAlso (iEpromImageOffsetMetadata >= iEpromSize _
                                      Or (iEpromImageOffsetMetadata + iEpromImageSizeMetadata) >= iEpromSize) Then

                oError = New SCommunicationError(ECommunicationError.EPROM_IMAGE_CMD_READ_HEADER_INCORRECT)
            End If


            If Not oError.IsError AndAlso iEpromImageSizeMetadata >= 0 Then
                ' A VB array bound is the upper index, so a length of 100 allocates and reads 101
                ' bytes.
                Dim aImageMetadata() As Byte = New Byte(iEpromImageSizeMetadata) {}

                oError = oConnectedControlboxInfo.Controlbox.Read(aImageMetadata, iEpromImageOffsetMetadata, aImageMetadata.Length)

                If Not oError.IsError Then
                    ' The DONGLE class and the slave class both parse with DONGLE_STRUCTURE1; only
                    ' the master class uses MASTER_DONGLE_STRUCTURE.
                    Dim eParameterStructureType As ObjectData.enParameterStructureType = ObjectData.enParameterStructureType.DONGLE_STRUCTURE1

                    If oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.SLAVE_DONGLE_SM Then
                        eParameterStructureType = ObjectData.enParameterStructureType.DONGLE_STRUCTURE1
                    ElseIf oConnectedControlboxInfo.Controlbox.DeviceClassType = EDeviceClasses.MASTER_DONGLE_SM Then
                        eParameterStructureType = ObjectData.enParameterStructureType.MASTER_DONGLE_STRUCTURE
                    End If

                    lstReadMetadata = clsEpromImageHandler.parseMetdata(eParameterStructureType, _
                                                                            enMetadataScope.EPROM_IMAGE, _
                                                                            aImageMetadata)
                Else
                    oError = New SCommunicationError(ECommunicationError.EPROM_IMAGE_CMD_READ_HEADER_INCORRECT)
                End If
            Else
                oError = New SCommunicationError(ECommunicationError.EPROM_IMAGE_CMD_READ_HEADER_INCORRECT)
            End If

            ' The caller always gets a list, and it is empty on failure.
            If oError.IsError Then
                lstMetadata = New List(Of clsMetadataElement)
                Return (enCommunicationErrors.userCancelNotAllowed, oError)
            Else
                lstMetadata = lstReadMetadata
                Return (enCommunicationErrors.OK, oError)
            End If

        End Function

#End Region

#End Region

    End Class

End Namespace
