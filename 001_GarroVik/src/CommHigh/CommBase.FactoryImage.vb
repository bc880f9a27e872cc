' Moves the factory parameter image between the application and a connected controlbox: writing
' it, reading it back, checking it and committing it. Downloads go through WriteFactoryDataImage,
' which can start parameter programming mode before writing. The written image is then either
' committed directly or passed to VerifyFactoryImage, which checks it and then calls
' CommitWrittenFactoryDataImage. Uploads allocate a buffer of the requested size and fill it
' through ReadFactoryDataImage; the single-size overload also stores the bytes in
' CommData.EpromImage, which UploadFactoryImageConfigVersionIndependend then parses. Every public
' method is synchronized on the instance, so calls on one CommBase run one at a time and may nest,
' and each commit path copies its commit error into LastCommitError.
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Wrapper.Base.Port
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Tools.Logging
Imports System.Reflection
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports GarroVik.Helper
Imports GarroVik.UserControls
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.Communication.Wrapper.Base

Imports System.Drawing
Imports GarroVik.Communication.Base.CB.ControlBoxXCP

Namespace CommHigh
Partial Public Class CommBase
    Implements IDisposable

#Region "Partial Implementation Factory Image"
#Region "Export Factory Image"
    ''' <summary>
    ''' Synchronized locks the instance for the whole call, and because that lock is reentrant the
    ''' nested calls to WriteFactoryDataImage and CommitWrittenFactoryDataImage do not block. The
    ''' verify flag is forwarded as the write's programming-mode switch, so it only decides whether
    ''' BeginParameterDownload runs first.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function DownloadFactoryImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (aData As Byte(), doCommit As Boolean, verify As Boolean), ByRef oCommitError As EXCPCommitErrors) As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError)
        Dim oResult As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)
        Dim nWrittenData As Integer = 0

        clsFastDebugLogger.doFastLoggingDebugMode("downloadFactoryImage", "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.Success)

        ' A missing image is rejected before any device traffic; an empty array passes this check
        ' and goes on to the write.
        If parameter.aData Is Nothing Then
            Return (enCommunicationErrors.V850CommonErrorChip_VerifyFactoryImage_NoData, New SCommunicationError(ECommunicationError.V850_FactoryImageNoData))
        End If

        'download image
        oResult = WriteFactoryDataImage(oConnectedControlboxInfo, (parameter.aData, parameter.verify), nWrittenData)
        ' A write failure is returned with the write error code but keeps the device's own error
        ' text.
        If oResult.oErrorText.IsError Then
            clsFastDebugLogger.doFastLoggingDebugMode("downloadFactoryImage", "STOP - ErrorCode " + oResult.oErrorText.ToFullString, "CT-CMD", enLogType.Error, enLogStatus.Failure)
            Return (enCommunicationErrors.V850CommonErrorChip_WriteFactoryImage_BlCmdError, oResult.oErrorText)
        End If

        ' The byte count is only compared when the device reported a nonzero count, so a reported
        ' count of 0 is accepted as success. Example: a 2048-byte image reported as 2000 written
        ' gives a length error, while a report of 0 passes.
        If Not oResult.oErrorText.IsError AndAlso nWrittenData > 0 AndAlso
        nWrittenData <> parameter.aData.Length Then
            clsFastDebugLogger.doFastLoggingDebugMode("downloadFactoryImage", "STOP - ByteCount " + oResult.oErrorText.ToFullString, "CT-CMD", enLogType.Error, enLogStatus.Failure)
            Return (enCommunicationErrors.V850CommonErrorChip_WriteFactoryImage_BlCmdError, New SCommunicationError(ECommunicationError.InternApp_LengthError))
        End If

        ' Commit is optional so callers can check the image before committing. The Finally copies
        ' oCommitError into LastCommitError even if the commit throws.
        If parameter.doCommit Then
            Try
                Return CommitWrittenFactoryDataImage(oConnectedControlboxInfo, oCommitError)
            Finally
                LastCommitError = oCommitError
            End Try
        End If

        ' Reached only when no commit was requested, so the image is written but not committed.
        Return (enCommunicationErrors.OK, New SCommunicationError)
    End Function

    ''' <summary>
    ''' Always downloads without committing and with programming mode begun, then commits through
    ''' one of two paths, so the image is committed at most once.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function DownloadFactoryImageAndVerify(oConnectedControlboxInfo As clsConnectedControlboxInfo, aDataWrite As Byte(), ByRef oCommitError As EXCPCommitErrors) As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError)
        Dim oResult As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)

        Try
            oResult = DownloadFactoryImage(oConnectedControlboxInfo, (aDataWrite, False, True), oCommitError)
            If oResult.oErrorText.IsError Then
                Return oResult
            End If

            ' On simulated hardware and the LIN port types the image is committed straight away
            ' without the verify step. On every other port VerifyFactoryImage runs its check and
            ' commits only if that check passes.
            If (PortType = EPortType.SimulationHardware OrElse PortType = EPortType.Lin OrElse PortType = EPortType.LinSimulator OrElse PortType = EPortType.ComLinSimulator) Then
                oResult = CommitWrittenFactoryDataImage(oConnectedControlboxInfo, oCommitError)
            Else
                oResult = VerifyFactoryImage(oConnectedControlboxInfo, (aDataWrite, True), oCommitError)
            End If
        Finally
            ' Runs even when an earlier step failed or threw, so LastCommitError holds whatever
            ' the last commit attempt left in oCommitError, or its incoming value if no commit
            ' ran.
            LastCommitError = oCommitError
        End Try

        Return oResult
    End Function
#End Region

    ''' <summary>
    ''' Writes the whole array from offset 0 in one Write call. iWrittenData is reset first so
    ''' callers never see a stale count. On success it takes the device's affected-byte count, which
    ''' DownloadFactoryImage compares with the array length.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function WriteFactoryDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (aData As Byte(), setParameterProgrammingMode As Boolean), ByRef iWrittenData As Integer) As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError)
        Dim officialError As New SCommunicationError()
        iWrittenData = 0

        ' If programming mode is requested and fails to start, the write is skipped and that error
        ' is returned.
        If parameter.setParameterProgrammingMode Then
            officialError = oConnectedControlboxInfo.Controlbox.BeginParameterDownload(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION)
        End If

        'download image
        If Not officialError.IsError Then
            officialError = oConnectedControlboxInfo.Controlbox.Write(EDataLocation.FactoryImage, parameter.aData, 0&, parameter.aData.Length)
        End If

        If officialError.IsError Then
            iWrittenData = 0
            Return (enCommunicationErrors.V850CommonErrorChip_WriteFactoryImage_BlCmdError, officialError)
        Else
            iWrittenData = officialError.AffectedDataBytesOrElements
        End If
        Return (enCommunicationErrors.OK, New SCommunicationError)
    End Function

    ''' <summary>
    ''' Commits the factory/production parameter set and turns a failed commit into an application
    ''' error code. Only a ControlBoxXCP failure carrying packet error code &amp;H47 is decoded
    ''' further. Every other failure becomes V850CommitError_UnknownError with the raw result
    ''' attached.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function CommitWrittenFactoryDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oCommitError As EXCPCommitErrors) As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError)
        Dim oResult As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)
        Dim oCommitResult As New SCommunicationError

        'ParameterCommit
        Try
            oCommitResult = oConnectedControlboxInfo.Controlbox.ParameterCommit(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, SendS0, oCommitError)
        Finally
            ' Copied in Finally so LastCommitError is updated even when ParameterCommit throws.
            LastCommitError = oCommitError
        End Try

        If oCommitResult.IsError Then
            If TypeOf (oConnectedControlboxInfo.Controlbox) Is ControlBoxXCP Then
                If oCommitResult.HasInternalPacketInfo AndAlso
                Convert.ToByte(oCommitResult.InternalPacketInfo.ErrorCode) = CByte(&H47) Then
                    'V850 custom commit error, for no configuration
                    Dim nCommitIssues As UInteger = 0

                    Try
                        ' The detail word is the first four bytes of the error data packet, read
                        ' as a UInt32. A missing or shorter packet, or a conversion exception,
                        ' leaves it at 0, which later maps to an unknown-error result.
                        If oCommitResult.InternalPacketInfo.ErrorCodeDataPacket?.Length >= 4 Then
                            nCommitIssues = BitConverter.ToUInt32(oCommitResult.InternalPacketInfo.ErrorCodeDataPacket, 0)
                        End If
                    Catch ex As Exception
                        nCommitIssues = 0
                    End Try

                    ' In command-line mode the raw value is added as an offset to both base codes.
                    ' Example: a detail value of 2 returns V850CommitError_NoConfig + 2 and
                    ' V850_CommitErrorNoCfg + 2.
                    If IsCMDLineMode Then
                        If nCommitIssues > 0 Then
                            Return (CType(enCommunicationErrors.V850CommitError_NoConfig + nCommitIssues, enCommunicationErrors), New SCommunicationError(CType(ECommunicationError.V850_CommitErrorNoCfg + nCommitIssues, ECommunicationError)))
                        Else
                            Return (enCommunicationErrors.V850CommitError_UnknownError, New SCommunicationError(ECommunicationError.V850_CommitErrorUnknownError, oCommitResult))
                        End If
                    End If

                    ' Each set bit is checked against the four named EXCPCommitErrors values. The
                    ' first bit whose value 1 << i matches none of them marks the pattern as
                    ' unrecognised and stops the scan.
                    Dim bMessageError = False
                    Dim oCurrentBitArray As Collections.BitArray = New BitArray(New Integer() {BitConverter.ToInt32(BitConverter.GetBytes(nCommitIssues), 0)})
                    For i As Integer = 0 To oCurrentBitArray.Length - 1
                        If oCurrentBitArray(i) = True Then
                            Select Case CType(1 << i, EXCPCommitErrors)
                                Case EXCPCommitErrors.NoError
                                Case EXCPCommitErrors.SWVersion
                                Case EXCPCommitErrors.NoConfig
                                Case EXCPCommitErrors.ParameterError
                                Case Else
                                    bMessageError = True
                                    Exit For
                            End Select
                        End If
                    Next

                    If bMessageError = True Then
                        Return (enCommunicationErrors.V850CommitError_UnknownCommitPatternErrorNumber, New SCommunicationError(ECommunicationError.V850_CommitErrorUnknownCommitPatternErrorNumber, oCommitResult))
                    End If

                    ' n And -n keeps only the lowest set bit, so when several issues are flagged
                    ' the lowest one decides the code. Example: 6 (bits 1 and 2) gives 2, so code
                    ' becomes V850CommitError_NoConfig - 2.
                    Dim code As enCommunicationErrors = CType((nCommitIssues And -nCommitIssues), enCommunicationErrors)
                    code = CType(enCommunicationErrors.V850CommitError_NoConfig - code, enCommunicationErrors)

                    ' The subtracted code is used only if it names a defined member. A detail
                    ' value of 0 leaves code equal to V850CommitError_NoConfig, which is reported
                    ' as an unknown error.
                    If [Enum].IsDefined(GetType(enCommunicationErrors), code) Then
                        If code = enCommunicationErrors.V850CommitError_NoConfig Then
                            oResult = (enCommunicationErrors.V850CommitError_UnknownError, New SCommunicationError(ECommunicationError.V850_CommitErrorUnknownError, oCommitResult))
                        Else
                            ' The text error is offset from V850_CommitErrorNoCfg by the same
                            ' amount as the code, so the two enums stay aligned.
                            oResult = (code, New SCommunicationError(CType(ECommunicationError.V850_CommitErrorNoCfg - (enCommunicationErrors.V850CommitError_NoConfig - code), ECommunicationError)))
                        End If
                    Else
                        oResult = (enCommunicationErrors.V850CommitError_UnknownError, New SCommunicationError(ECommunicationError.V850_CommitErrorUnknownError, oCommitResult))
                    End If

                    If Not bMessageError Then
                        Return oResult
                    End If

                    'show the debug messages
                    ShowCommitErrorDebugInfo(nCommitIssues)

                    Return oResult
                End If

                Return (enCommunicationErrors.V850CommitError_UnknownError, New SCommunicationError(ECommunicationError.V850_CommitErrorUnknownError, oCommitResult))

            Else 'if no V850 controlbox
                Return (enCommunicationErrors.V850CommitError_UnknownError, New SCommunicationError(ECommunicationError.V850_CommitErrorUnknownError, oCommitResult))
            End If
        ElseIf SendS0 Then
            ' After a successful commit, SendS0 decides whether the default S0 step runs; when it
            ' does, its result is returned instead of OK.
            Return SendS0DefaultAdaptive(oConnectedControlboxInfo)
        End If

        Return oResult
    End Function

    ''' <summary>
    ''' Reads and parses the factory image of DMS and DMD_Inline devices without knowing in advance
    ''' which config version the device holds. It first sizes the read from the controlbox's
    ''' reported FactoryConfigVersion and then takes the actual version from the image's MFT header.
    ''' It reads again only if that version implies a different image size. oParsedData is assigned
    ''' only when parsing succeeds.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UploadFactoryImageConfigVersionIndependend(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oParsedData As Tuple(Of System.Version, Dictionary(Of Integer, Decimal))) As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError)
        Dim oResult As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)

        Dim factoryImage As IFactoryParameter = Nothing
        Dim ConfigVersion = New Version(0, 0, 0)

        ' DIG passes this check but falls to Case Else below and is reported as not supported,
        ' like any device type outside the check.
        If oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.DMS Or oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.DMD_Inline Or oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.DIG Then
            'intentionally no various version because for CommUnit - FW48 we need only a single reading without the footer

            Select Case oConnectedControlboxInfo.Controlbox.DeviceType
                Case EDevice.DMS : factoryImage = New Communication.LIN.ParameterImage.FactoryParameterDMS
                Case EDevice.DMD_Inline : factoryImage = New Communication.LIN.ParameterImage.FactoryParameterDMDInline
                Case Else : Return (enCommunicationErrors.NotSupported_FunctionWorksOnlyForDMSandDMDInline, New SCommunicationError(ECommunicationError.InternApp_NotSupported))
            End Select

            Dim initialFactoryConfigVersion = oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.FactoryConfigVersion
            Dim factoryImageLength As Integer = factoryImage.GetFactoryImageSize(initialFactoryConfigVersion)

            oResult = UploadFactoryImage(oConnectedControlboxInfo, factoryImageLength)
            If oResult.oErrorText.IsError Then
                Return oResult
            End If

            ' UploadFactoryImage leaves its bytes in CommData.EpromImage, so the image is taken
            ' from there after each upload.
            Dim eepromImg = CommData.EpromImage
            ConfigVersion = initialFactoryConfigVersion

            If Not factoryImage.GetMFTHeaderConfigVersion(eepromImg, ConfigVersion) Then
                Return (enCommunicationErrors.V850CommonErrorChip_InvalidFactoryImageConfigVersion, New SCommunicationError(ECommunicationError.V850_FactoryImageConfigVersionInvalid))
            Else
                ' If the header version differs but gives the same size, the first upload is kept
                ' and parsed with the header's version. Example: a reported version sized at 256
                ' bytes and a header version sized at 300 bytes triggers a second, 300-byte read.
                If Not initialFactoryConfigVersion.CompareTo(ConfigVersion) = 0 Then
                    Dim factoryImageLengthNext As Integer = factoryImage.GetFactoryImageSize(ConfigVersion)
                    If Not factoryImageLength = factoryImageLengthNext Then
                        oResult = UploadFactoryImage(oConnectedControlboxInfo, factoryImageLengthNext)
                        If oResult.oErrorText.IsError Then
                            Return oResult
                        End If
                        eepromImg = CommData.EpromImage
                        initialFactoryConfigVersion = ConfigVersion
                    End If
                End If
            End If

            If oResult.oErrorText.IsError Then
                Return oResult
            End If

            ' A fresh parser of the same device type parses the final image with the header's
            ' version. A parse failure is reported as an invalid config version.
            Dim fIparameter As IFactoryParameter = Nothing
            Select Case oConnectedControlboxInfo.Controlbox.DeviceType
                Case EDevice.DMS : fIparameter = New Communication.LIN.ParameterImage.FactoryParameterDMS
                Case EDevice.DMD_Inline : fIparameter = New Communication.LIN.ParameterImage.FactoryParameterDMDInline
            End Select
            Dim oParsedParameter As New List(Of String)
            Dim oDictParsedValues As New Dictionary(Of Integer, Decimal)
            If fIparameter.Parse(ConfigVersion, eepromImg, oParsedParameter, oDictParsedValues, False) Then
                oParsedData = New Tuple(Of System.Version, Dictionary(Of Integer, Decimal))(ConfigVersion, oDictParsedValues)
            Else
                Return (enCommunicationErrors.V850CommonErrorChip_InvalidFactoryImageConfigVersion, New SCommunicationError(ECommunicationError.V850_FactoryImageConfigVersionInvalid))
            End If
        Else
            Return (enCommunicationErrors.NotSupported_FunctionWorksOnlyForDMSandDMDInline, New SCommunicationError(ECommunicationError.InternApp_NotSupported))
        End If

        Return oResult
    End Function

#Region "Import Factory Image"
    ''' <summary>
    ''' Stores the read bytes in CommData.EpromImage only on success, so a failed read leaves the
    ''' previous image there.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UploadFactoryImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, intEPROMImageSize As Integer) As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError)
        Dim oResult As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)

        ' This array is replaced by the overload's ReDim, so only intEPROMImageSize decides how
        ' many bytes are read.
        Dim aDataToRead As Byte() = New Byte(intEPROMImageSize) {}
        oResult = UploadFactoryImage(oConnectedControlboxInfo, intEPROMImageSize, aDataToRead)
        If Not oResult.oErrorText.IsError Then
            CommData.EpromImage = aDataToRead
        End If
        Return oResult
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UploadFactoryImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, intEPROMImageSize As Integer, ByRef aDataRead As Byte()) As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError)
        Dim oResult As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)

        ' Sizes of 0 or less are rejected before logging or device access.
        If intEPROMImageSize <= 0 Then
            Return (enCommunicationErrors.V850CommonErrorChip_UploadFactoryImage_InvalidParameter, New SCommunicationError(ECommunicationError.V850_EpromSizeInvalid))
        End If

        clsFastDebugLogger.doFastLoggingDebugMode("uploadFactoryImage", "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.Success)

        ' ReDim takes the upper bound, so the buffer holds exactly intEPROMImageSize bytes: a size
        ' of 512 gives indices 0 to 511.
        ReDim aDataRead(intEPROMImageSize - 1)

        'Read Factory Image
        oResult = ReadFactoryDataImage(oConnectedControlboxInfo, aDataRead)
        If (oResult.oErrorText.IsError) Then
            clsFastDebugLogger.doFastLoggingDebugMode("uploadFactoryImage", "STOP", "CT-CMD", enLogType.Error, enLogStatus.Failure)
        End If

        Return oResult
    End Function

    ''' <summary>
    ''' Reads as many bytes as aDataRead already holds, starting at offset 0, so the caller must
    ''' size the array first. On success the caller's array holds the data and a fresh OK result is
    ''' returned.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadFactoryDataImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead As Byte()) As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError)
        Dim oOfficialError As New SCommunicationError()

        'Read Factory Image:
        oOfficialError = oConnectedControlboxInfo.Controlbox.Read(EDataLocation.FactoryImage, aDataRead, 0, aDataRead.Length)
        If oOfficialError.IsError Then
            Return (enCommunicationErrors.V850CommonErrorChip_ReadFactoryImage_BlCmdError, oOfficialError)
        Else
            Return (enCommunicationErrors.OK, New SCommunicationError)
        End If
    End Function
#End Region

#Region "Verify Factory Image"
    ''' <summary>
    ''' Passes the written bytes to VerifyFactoryImageUploadCompareCheck, and any error it returns
    ''' is passed back unchanged without committing. Only when that check succeeds and doCommit is
    ''' set does it commit, recording the commit error in LastCommitError.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function VerifyFactoryImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (aDataWrite As Byte(), doCommit As Boolean), ByRef oCommitError As EXCPCommitErrors) As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError)
        Dim oResult As (oErrorCode As enCommunicationErrors, oErrorText As SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)

        clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "START", "CT-CMD", enLogType.INFORMATION, enLogStatus.Success)

        oResult = VerifyFactoryImageUploadCompareCheck(oConnectedControlboxInfo, parameter.aDataWrite)
        If oResult.oErrorText.IsError Then
            clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "STOP", "CT-CMD", enLogType.Error, enLogStatus.Failure)
        Else
            clsFastDebugLogger.doFastLoggingDebugMode("verifyFactoryImage", "STOP", "CT-CMD", enLogType.INFORMATION, enLogStatus.Success)
            If parameter.doCommit Then
                'ParameterCommit
                Try
                    oResult = CommitWrittenFactoryDataImage(oConnectedControlboxInfo, oCommitError)
                Finally
                    LastCommitError = oCommitError
                End Try

            End If
        End If

        Return oResult
    End Function
#End Region
#End Region

End Class
End Namespace
