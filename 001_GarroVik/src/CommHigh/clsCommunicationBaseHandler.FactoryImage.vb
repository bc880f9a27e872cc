Imports GarroVik.Tools
Imports GarroVik.Tools.Logging
Imports GarroVik.Communication
Imports GarroVik.ObjectData
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.CommInfo
Imports GarroVik.Tools.Extensions
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq

Namespace CommHigh
    Partial Public MustInherit Class clsCommunicationBaseHandler
        Implements IDisposable

#Region "Private function"

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Downlaod factory image to connected controlbox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">ControlBox container</param>
        ''' <param name="aDataWrite">Data to write</param>
        ''' <param name="bCommit">Flag to mark if the Factory has to be committed to EEPROM</param>
        ''' <returns>
        '''     <see cref="enCommunicationErrors.OK"/> on success, an error code erlse
        ''' </returns>
        ''' <remarks>Use <see cref="clsCommunicationBaseHandler.commitWrittenFactoryDataToCB"></see> to Commit</remarks>
        Protected Function downloadFactoryImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aDataWrite As Byte(), ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean, ByRef oCommitError As ControlBoxXCP.EXCPCommitErrors) As enCommunicationErrors

            Dim intWrittenBytes As Integer = 0

            clsFastDebugLogger.doFastLoggingDebugMode("downloadFactoryImage", "START", "CT-CMD", enLogType.DEBUG, enLogStatus.SUCCESS)

            ' writeFactoryDataToCB reads aDataWrite.Length, so Nothing is rejected first.
            If (aDataWrite Is Nothing) Then
                Return enCommunicationErrors.PARAMETER_IS_NOTHING
            End If

            intWrittenBytes = Me.writeFactoryDataToCB(oConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)

            ' writeFactoryDataToCB returns -1 on any error. A count of 0 passes as success; only a
            ' non-zero count that differs from the array length fails.
            If (intWrittenBytes < 0) Then
                clsFastDebugLogger.doFastLoggingDebugMode("downloadFactoryImage", "STOP - ErrorCode " & CStr(intWrittenBytes), "CT-CMD", enLogType.[ERROR], enLogStatus.FAILURE)
                Return enCommunicationErrors.CB_DOWNLOAD_ERROR
            ElseIf (intWrittenBytes > 0 AndAlso intWrittenBytes <> aDataWrite.Length) Then
                clsFastDebugLogger.doFastLoggingDebugMode("downloadFactoryImage", "STOP - ByteCount " & CStr(intWrittenBytes), "CT-CMD", enLogType.[ERROR], enLogStatus.FAILURE)
                Return enCommunicationErrors.CB_DOWNLOAD_ERROR
            End If

            ' The commit runs only after the whole image has been written.
            If (bCommit) Then
                Return commitWrittenFactoryDataToCB(oConnectedControlboxInfo, oCommitError)
            End If

            Return enCommunicationErrors.OK

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Write, commit and verify factory data to every ControlBox in the connected controlbox info list
        ''' </summary>
        ''' <param name="dictConnectedControlboxInfoWithErrors">[out] Dictionary of connected controlbox info with occured communication errors</param>
        ''' <param name="aDataWrite">Data to write</param>
        ''' <param name="bSendConnect">
        '''     <see langword="True"/> if a "connect" command should be sent to the CB
        '''     <para>
        '''         -If a connect command is sent, the CB stays in data read/write state (PBL is required to write factory data)
        '''     </para>
        ''' </param>
        ''' <param name="lstConnectedControlboxInfo">
        '''     List of Connected CBs to iterate
        '''     <para>
        '''         NOT YET USED and TESTED -> default value "Nothing"
        '''     </para>
        ''' </param>
        ''' <returns>
        '''     <para>
        '''         <see cref="enCommunicationErrors.OK"/> on success, an error code erlse
        '''     </para>
        ''' </returns>
        Protected Function downloadVerifyFactoryImageAllConnectedControlboxList(ByVal aDataWrite As Byte(),
                          Optional ByVal bSendConnect As Boolean = True,
                          Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                          Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If (lstConnectedControlboxInfo Is Nothing) Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim enError As enCommunicationErrors = enCommunicationErrors.OK

            'reset connected controlbox info with errors
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            'Clear last commit error
            Me.LastCommitError = 0

            ' The variable is declared once and reused for every box. Whatever the last call left
            ' in it is ORed into LastCommitError.
            Dim oCommitError As ControlBoxXCP.EXCPCommitErrors
            ' The multicast container covers all boxes of the list for the whole loop and is
            ' disposed at End Using, even when an exception escapes.
            Using New MulticastCBContainer((From oCBInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo Select oCBInfo.Controlbox).ToList)
                For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                    If bSendConnect Then
                        Me.connectControlbox(oConnectedControlboxInfo)
                    End If

                    Dim enErrorCurrent As enCommunicationErrors = Me.downloadFactoryImageAndVerify(oConnectedControlboxInfo, aDataWrite, oCommitError)
                    ' LastCommitError ends up holding the union of the commit flags of all boxes
                    ' in the list.
                    Me.LastCommitError = Me.LastCommitError Or oCommitError

                    ' Processing continues after a failure. enError keeps the code of the last
                    ' failing box, and the dictionary holds every failing box.
                    If enErrorCurrent <> 0 Then
                        enError = enErrorCurrent
                        ' A box listed twice that fails twice makes Dictionary.Add throw.
                        dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enErrorCurrent)
                    End If

                Next ' ControlboxInfo in connected Controlbox Info List
            End Using 'MulticastCBContainer

            Return enError

        End Function

        Protected Function downloadFactoryImageAndVerify(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                         ByVal aDataWrite As Byte(),
                                                         ByRef oCommitError As ControlBoxXCP.EXCPCommitErrors) As enCommunicationErrors

            Dim enError As enCommunicationErrors

            'Write factory data to CB
            enError = downloadFactoryImage(oConnectedControlboxInfo, aDataWrite, False, True, oCommitError)
            ' Every write error collapses to CB_DOWNLOAD_ERROR, including PARAMETER_IS_NOTHING.
            ' The write is called without commit so that the commit happens below.
            If (enError <> enCommunicationErrors.OK) Then
                Return enCommunicationErrors.CB_DOWNLOAD_ERROR
            End If

            ' On LIN, SPI, UART and RS485 the image is committed and the method returns without
            ' verifying. Other port types skip this commit and go to verifyFactoryImage with its
            ' commit flag set.
            If Me.PortType = EPortType.LIN OrElse Me.PortType = EPortType.SPI OrElse Me.PortType = EPortType.UART OrElse Me.PortType = EPortType.RS485 Then

                'Commit factory data to CB
                Return Me.commitWrittenFactoryDataToCB(oConnectedControlboxInfo, oCommitError)

            End If

            'Verify factory data in CB with given factory data, if no error occured
            enError = Me.verifyFactoryImage(oConnectedControlboxInfo, aDataWrite, oCommitError, True)

            Return enError

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Sends "Download Factory" command to every ControlBox in the connected controlbox info list
        ''' </summary>
        ''' <param name="aDataWrite">Data to write</param>
        ''' <param name="dictConnectedControlboxInfo">[out] Dictionary of connected controlbox info with written bytes</param>
        ''' <param name="bBeginParameterDownload">
        '''     Sets value to indicate if <see cref="clsCommunicationBaseHandler.downloadFactoryImage"></see> 
        '''     should send the <see cref="ControlBoxProprietary.beginParameterDownload"></see> command
        ''' </param>
        ''' <param name="lstConnectedControlboxInfo">
        '''     List of Connected CBs to iterate
        '''     <para>
        '''         NOT YET USED and TESTED -> default value "Nothing"
        '''     </para>
        ''' </param>
        ''' <returns>
        '''     0 or the written bytes if no error occured,
        '''     otherwise a negative value
        ''' </returns>
        Protected Function writeFactoryDataToCBAllConnectedControlboxList(ByVal aDataWrite As Byte(),
                          Optional ByVal bBeginParameterDownload As Boolean = True,
                          Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing,
                          Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Integer

            Dim intResult As Integer

            If (lstConnectedControlboxInfo Is Nothing) Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            intResult = 0
            'Reset connected controlbox info
            dictConnectedControlboxInfo = New Dictionary(Of clsConnectedControlboxInfo, Integer)


            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                Dim iWrittenBytes As Integer = Me.writeFactoryDataToCB(oConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
                ' Every box gets an entry, including failures with -1. A box listed twice makes
                ' Dictionary.Add throw.
                dictConnectedControlboxInfo.Add(oConnectedControlboxInfo, iWrittenBytes)

                ' Or evaluates both sides here. The result is the count of the first box that
                ' wrote something, replaced by any later negative count. For example, counts 100,
                ' -1, 100 give -1 and counts 0, 100 give 100.
                If intResult = 0 Or iWrittenBytes < 0 Then
                    intResult = iWrittenBytes
                End If

            Next ' ControlboxInfo in connected Controlbox Info List

            Return intResult

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Writes factory data to the ControlBox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">ControlBox container</param>
        ''' <param name="aDataWrite">Data to write</param>
        ''' <returns>
        '''     Amount of written data in byte, otherwise -1
        ''' </returns>
        ''' <remarks>Use <see cref="clsCommunicationBaseHandler.commitWrittenFactoryDataToCB"></see> to Commit</remarks>
        Protected Function writeFactoryDataToCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                ByVal aDataWrite As Byte(),
                                                Optional ByVal bBeginParameterDownload As Boolean = True) As Integer
            Dim oError As New SCommunicationError

            If bBeginParameterDownload Then
                oError = oConnectedControlboxInfo.Controlbox.beginParameterDownload(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION)
            End If

            ' The write is skipped when beginParameterDownload failed. When it was not requested,
            ' the default error value decides.
            If Not oError.IsError Then
                oError = oConnectedControlboxInfo.Controlbox.Write(EDataLocation.FACTORY, aDataWrite, 0, aDataWrite.Length)
            End If

            If oError.IsError Then
                Return -1
            End If

            ' This is the count the box reports, and it can differ from aDataWrite.Length. Callers
            ' compare the two.
            Return oError.AffectedDataBytesOrElements

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Commit written factory data at every ControlBox in the connected controlboxinfo list
        ''' </summary>
        ''' <param name="dictConnectedControlboxInfoWithErrors">[out] Dictionary of connected controlbox info with occured communication errors</param>
        ''' <param name="lstConnectedControlboxInfo">
        '''     List of Connected CBs to iterate
        '''     <para>
        '''         NOT YET USED and TESTED -> default value "Nothing"
        '''     </para>
        ''' </param>
        ''' <returns>
        '''     <see cref="enCommunicationErrors.OK"/> on success, an error code erlse
        ''' </returns>
        Protected Function commitWrittenFactoryDataToCBAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                            Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If (lstConnectedControlboxInfo Is Nothing) Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim enError As enCommunicationErrors = enCommunicationErrors.OK

            'reset connected controlbox info with errors
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            'Reset last commit error
            Me.LastCommitError = 0

            ' All controlbox of the given list must be commited
            Dim oCommitError As ControlBoxXCP.EXCPCommitErrors
            ' Every box is committed even after an earlier one failed, unlike the config-version
            ' upload, which stops at the first error.
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim enErrorCurrent As enCommunicationErrors = Me.commitWrittenFactoryDataToCB(oConnectedControlboxInfo, oCommitError)
                ' The commit flags are ORed across boxes after being reset to 0 above, so they
                ' describe only this run.
                Me.LastCommitError = Me.LastCommitError Or oCommitError
                If enErrorCurrent <> 0 Then
                    enError = enErrorCurrent
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enErrorCurrent)
                End If
            Next ' ControlboxInfo in connected Controlbox Info List

            Return enError

        End Function

        Protected Function commitWrittenFactoryDataToCB(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                    ByRef oCommitError As ControlBoxXCP.EXCPCommitErrors
                                                    ) As enCommunicationErrors

            Dim enError As enCommunicationErrors = enCommunicationErrors.OK
            Dim oError As New SCommunicationError

            ' oCommitError is passed through to the caller unchanged, whatever the outcome.
            oError = oConnectedControlboxInfo.Controlbox.parameterCommit(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, SendS0, oCommitError)

            If oError.IsError Then
                ' Only an XCP box that reports packet error code 71 gets its failure bitmask
                ' decoded. Every other commit failure becomes CB_COMMIT_ERROR.
                If TypeOf (oConnectedControlboxInfo.Controlbox) Is ControlBoxXCP AndAlso
                    oError.HasInternalPacketInfo AndAlso
                    Convert.ToByte(oError.InternalPacketInfo.ErrorCode) = 71 Then

                    ' Commit failed. Calculating enCommunicationBase... See CB document
                    Dim iErrorBitMask As UInt32 = 0
                    ' If the packet is Nothing, ?.Length yields Nothing, the comparison is not
                    ' True and the mask stays 0. The first four bytes are read in the host's byte
                    ' order.
                    Try
                        'When Length is <4 the PacketHeader was invalid, hence we cannot determine the bit mask
                        If oError.InternalPacketInfo.ErrorCodeDataPacket?.Length >= 4 Then
                            iErrorBitMask = BitConverter.ToUInt32(oError.InternalPacketInfo.ErrorCodeDataPacket, 0)
                        End If
                    Catch ex As Exception
                        ' A mask of 0 leads to the general commit error, or to CB_COMMIT_ERROR in
                        ' command-line mode.
                        iErrorBitMask = 0
                    End Try
                    If IsCMDLineMode Then
                        If iErrorBitMask > 0 Then
                            ' In command-line mode the raw mask is added to CB_COMMIT_ERROR_BASE,
                            ' e.g. mask 12 gives BASE + 12. Unlike the interactive path, this
                            ' subtracts no lowest bit, checks no enum membership and skips the
                            ' debug output.
                            Return CType(enCommunicationErrors.CB_COMMIT_ERROR_BASE + iErrorBitMask, enCommunicationErrors)
                        Else
                            Return enCommunicationErrors.CB_COMMIT_ERROR
                        End If
                    End If
                    Dim bErrorBitFound As Boolean = False
                    ' A BitArray built from one Integer holds 32 bits, and index i matches the
                    ' value 1 << i.
                    Dim oBitArray As New BitArray({BitConverter.ToInt32(BitConverter.GetBytes(iErrorBitMask), 0)})
                    Dim lFoundBit As Long = 0
                    ' The loop looks for the first set bit that is not one of the four reserved
                    ' flags. If the mask is 0 or holds only reserved bits, the result is
                    ' ERROR_CB_COMMIT_GENERAL_ERROR.
                    For i As Integer = 0 To oBitArray.Length - 1
                        If oBitArray(i) Then
                            Select Case CType((1 << i), ControlBoxXCP.EXCPCommitErrors)
                                Case ControlBoxXCP.EXCPCommitErrors.EXCP_ERR_RESERVED_00
                                Case ControlBoxXCP.EXCPCommitErrors.EXCP_ERR_RESERVED_10
                                Case ControlBoxXCP.EXCPCommitErrors.EXCP_ERR_RESERVED_20
                                Case ControlBoxXCP.EXCPCommitErrors.EXCP_ERR_RESERVED_40
                                Case Else
                                    bErrorBitFound = True
                                    lFoundBit = 1L << i
                                    Exit For
                            End Select
                        End If
                    Next
                    If Not bErrorBitFound Then
                        Return enCommunicationErrors.ERROR_CB_COMMIT_GENERAL_ERROR
                    End If
                    ' The bit found by the loop above is used. For example, bit index 2
                    ' gives 4.
                    Dim cnDefinedError As enCommunicationErrors = CType(lFoundBit, enCommunicationErrors)
                    ' The commit error code is CB_COMMIT_ERROR_BASE minus that bit. For example, a
                    ' bit of 4 gives CB_COMMIT_ERROR_BASE - 4.
                    cnDefinedError = CType(enCommunicationErrors.CB_COMMIT_ERROR_BASE - cnDefinedError, enCommunicationErrors)
                    ' If the result is not a named member of enCommunicationErrors, the generic
                    ' CB_COMMIT_ERROR is returned instead.
                    If [Enum].IsDefined(GetType(enCommunicationErrors), cnDefinedError) Then
                        enError = cnDefinedError
                        If enError = enCommunicationErrors.CB_COMMIT_ERROR_BASE Then
                            enError = enCommunicationErrors.CB_COMMIT_ERROR
                        End If
                    Else
                        enError = enCommunicationErrors.CB_COMMIT_ERROR
                    End If

                    If bErrorBitFound Then
                        ' The full mask goes to the debug output, not just the bit used for the
                        ' error code.
                        showCommitErrorDebugInfo(iErrorBitMask)
                    End If
                Else
                    enError = enCommunicationErrors.CB_COMMIT_ERROR
                End If
            Else

                ' The S0 step only runs after a successful commit, and its result becomes the
                ' return value.
                If SendS0 Then
                    enError = sendS0DefaultAdaptive(oConnectedControlboxInfo)
                End If

            End If

            Return enError

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Reads and parses the factory data of every ControlBox in the connected controlbox info list
        ''' </summary>
        ''' <param name="dictDataRead">[out] Parsed factory data per cb</param>
        ''' <param name="bSendConnect"><see langword="True"/> if a "connect" command should be sent to the CB</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">[out] Dictionary with connected CBs which had errors</param>
        ''' <param name="lstConnectedControlboxInfo">List of Connected CBs to iterate</param>
        ''' <returns><see cref="enCommunicationErrors.OK"/> on success, an error code erlse</returns>
        Protected Function uploadFactoryImageAllConnectedControlboxListConfigVersionIndependend(
                                            ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Tuple(Of Version, Dictionary(Of Integer, Decimal))),
                                            Optional ByVal bSendConnect As Boolean = True,
                                            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                            Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                            ) As enCommunicationErrors

            If (lstConnectedControlboxInfo Is Nothing) Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim enError As enCommunicationErrors = enCommunicationErrors.OK
            Dim enErrorCurrent As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Tuple(Of Version, Dictionary(Of Integer, Decimal)))

            Using New MulticastCBContainer((From oCBInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo Select oCBInfo.Controlbox).ToList)
                For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                    Dim oParsedData As Tuple(Of Version, Dictionary(Of Integer, Decimal)) = Nothing
                    Dim oRealConfigVersion As Version = New Version(0, 0, 0)

                    enErrorCurrent = Me.uploadFactoryImageConfigVersionIndependend(oConnectedControlboxInfo, oRealConfigVersion, oParsedData, bSendConnect)

                    If enErrorCurrent = enCommunicationErrors.OK Then
                        ' Only boxes that parsed successfully appear in dictDataRead.
                        dictDataRead.Add(oConnectedControlboxInfo, oParsedData)
                    Else
                        enError = enErrorCurrent
                        dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enError)
                        ' The loop stops at the first failing box. Later boxes are neither read
                        ' nor listed in either dictionary.
                        Exit For
                    End If

                Next ' ControlboxInfo in connected Controlbox Info List
            End Using 'MulticastCBContainer

            Return enError

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Reads the factory data from the cb
        ''' </summary>
        ''' <param name="oParsedData">[Out] Factory data in form of a dictionary</param>
        ''' <param name="oRealConfigVersion">[Out] Config version</param>
        ''' <param name="oConnectedControlboxInfo">ControlBox container</param>
        ''' <returns><see cref="enCommunicationErrors.OK"/> on success, an error code erlse</returns>
        Protected Function uploadFactoryImageConfigVersionIndependend(
                                            ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                            ByRef oRealConfigVersion As Version,
                                            ByRef oParsedData As Tuple(Of Version, Dictionary(Of Integer, Decimal)),
                                            Optional ByVal bSendConnect As Boolean = True) As enCommunicationErrors

            Dim enError As enCommunicationErrors = enCommunicationErrors.OK
            Dim oFactory As IFactoryParameter = Nothing
            ' The version is reset so callers see 0.0.0 on unsupported devices or early failures.
            oRealConfigVersion = New Version(0, 0, 0)

            If (oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.DMS Or
                oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.DMD_INLINE Or
                oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.STS) Then

                'Translate device type to oFactory
                Select Case oConnectedControlboxInfo.Controlbox.DeviceType
                    Case EDevice.DMS
                        oFactory = New Communication.LIN.ParameterImage.FactoryParameterDMS
                    Case EDevice.DMD_INLINE
                        oFactory = New Communication.LIN.ParameterImage.FactoryParameterDMDInline
                    Case Else
                        ' No factory parameter layout is known for STS, so it is rejected like
                        ' the other device types.
                        Return enCommunicationErrors.CB_FUNCTION_NOT_ALLOWED_NOT_SUPPORTED_CB
                End Select

                If bSendConnect Then
                    connectControlbox(oConnectedControlboxInfo)
                End If

                ' The first read is sized from the config version the box reports in its version
                ' info. The header in the data then gives the version actually stored.
                Dim iFactoryDownloadConfigVersion As Version = oConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.FactoryConfigVersion
                Dim iSizeToDownload As Integer = oFactory.getFactoryImageSize(iFactoryDownloadConfigVersion)

                ' Download without header, but note that the controlbox reads the header per default
                enError = uploadFactoryImage(oConnectedControlboxInfo, iSizeToDownload)
                If (enError = enCommunicationErrors.OK) Then
                    ' EpromImage was set by the size-only uploadFactoryImage overload just above.
                    Dim iDataRead As Byte() = Me.EpromImage
                    oRealConfigVersion = iFactoryDownloadConfigVersion
                    ' If the header cannot be read, the whole upload is reported as a parsing
                    ' error, even though the transfer succeeded.
                    If (oFactory.getMFTHeaderConfigVersion(iDataRead, oRealConfigVersion)) Then

                        ' The image is read again only when the stored version differs from the
                        ' reported one and needs a different image size.
                        If (iFactoryDownloadConfigVersion.CompareTo(oRealConfigVersion) <> 0) Then
                            'Previous download was too small, HBCE has a larger parameter image
                            Dim iSizeRead As Integer = oFactory.getFactoryImageSize(oRealConfigVersion)
                            If (iSizeToDownload <> iSizeRead) Then
                                'Download again with correct size
                                enError = uploadFactoryImage(oConnectedControlboxInfo, iSizeRead)

                                ' If the second read fails, enError carries that error and no
                                ' parsing takes place.
                                If (enError = enCommunicationErrors.OK) Then
                                    iDataRead = Me.EpromImage
                                    iFactoryDownloadConfigVersion = oRealConfigVersion
                                End If
                            End If
                        End If

                        If enError = enCommunicationErrors.OK Then
                            'Load Factoryparameters
                            Dim oFactoryDownload As IFactoryParameter = Nothing
                            Select Case oConnectedControlboxInfo.Controlbox.DeviceType
                                Case EDevice.DMS
                                    oFactoryDownload = New Communication.LIN.ParameterImage.FactoryParameterDMS
                                Case EDevice.DMD_INLINE
                                    oFactoryDownload = New Communication.LIN.ParameterImage.FactoryParameterDMDInline
                            End Select
                            Dim lstDataLines As List(Of String) = New List(Of String)
                            Dim dictParsedData As Dictionary(Of Integer, Decimal) = New Dictionary(Of Integer, Decimal)

                            ' Parsing uses the version from the header, not the reported one. The
                            ' text lines are collected but discarded.
                            If (oFactoryDownload.Parse(oRealConfigVersion, iDataRead, lstDataLines, dictParsedData, False)) Then
                                oParsedData = New Tuple(Of Version, Dictionary(Of Integer, Decimal))(oRealConfigVersion, dictParsedData)
                            Else
                                Return enCommunicationErrors.PARAMETER_FILE_PARSING_ERROR
                            End If
                        End If
                    Else
                        Return enCommunicationErrors.PARAMETER_FILE_PARSING_ERROR
                    End If
                End If
            Else
                ' Every other device type is rejected without any communication.
                enError = enCommunicationErrors.CB_FUNCTION_NOT_ALLOWED_NOT_SUPPORTED_CB
            End If

            Return enError

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     reads the factory data from the cbs
        ''' </summary>
        ''' <param name="dictDataRead">[out] Disctionary of data read per cb</param>
        ''' <param name="intEPROMImageSize">Size of factory data</param>
        ''' <param name="bSendConnect">
        '''     <para> If the flag is set true, a connect command is sent to the CB -> Is needed only for Masterslave configuration
        '''     </para>
        ''' </param>
        ''' <param name="lstConnectedControlboxInfo">
        '''     List of Connected CBs to iterate
        '''     <para>
        '''         NOT YET USED and TESTED -> default value "Nothing"
        '''     </para>
        ''' </param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">[out] Disctionary with connected CBs which had errors</param>
        ''' <returns> Error code </returns>
        Protected Function uploadFactoryImageAllConnectedControlboxList(
                                            ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()),
                                            ByVal intEPROMImageSize As Integer,
                                            Optional ByVal bSendConnect As Boolean = True,
                                            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                            Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                            ) As enCommunicationErrors

            If (lstConnectedControlboxInfo Is Nothing) Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())

            Dim enError As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            Dim dictDataReadTemp As Dictionary(Of clsConnectedControlboxInfo, Byte()) = New Dictionary(Of clsConnectedControlboxInfo, Byte())

            Using New MulticastCBContainer((From oCBInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo Select oCBInfo.Controlbox).ToList)

                For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                    If bSendConnect Then
                        Me.connectControlbox(oConnectedControlboxInfo)
                    End If

                    ' The extra element from New Byte(n) is dropped, because uploadFactoryImage
                    ' re-dimensions the array ByRef to intEPROMImageSize.
                    Dim yDataRead As Byte() = New Byte(intEPROMImageSize) {}

                    Dim enErrorCurrent As enCommunicationErrors = Me.uploadFactoryImage(oConnectedControlboxInfo, yDataRead, intEPROMImageSize)

                    ' Processing continues after a failure, so every box in the list ends up with
                    ' an entry.
                    If enErrorCurrent <> 0 Then
                        enError = enErrorCurrent
                        dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enErrorCurrent)
                        ' Failing boxes get an empty array rather than no entry, so callers must
                        ' check the error dictionary and not rely on key presence.
                        dictDataReadTemp.Add(oConnectedControlboxInfo, New Byte() {})
                    Else
                        dictDataReadTemp.Add(oConnectedControlboxInfo, yDataRead)
                    End If

                Next

            End Using 'MulticastCBContainer

            ' The result is published only after the loop. If an exception escapes, the caller
            ' keeps the empty dictionary assigned above.
            dictDataRead = dictDataReadTemp

            Return enError

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Reads factory data from the ControlBox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">ControlBox container</param>
        ''' <param name="intEPROMImageSize">Size in bytes to uploaded</param>
        ''' <returns>
        '''     <see cref="enCommunicationErrors.OK"/> on success, an error code erlse
        ''' </returns>
        Protected Function uploadFactoryImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, intEPROMImageSize As Integer) As enCommunicationErrors
            ' New Byte(n) creates n + 1 elements, but the overload below takes the array ByRef and
            ' re-dimensions it to exactly n. The extra element never reaches the device read.
            Dim yFactoryBootloaderImage = New Byte(intEPROMImageSize) {}
            Dim enError = uploadFactoryImage(oConnectedControlboxInfo, yFactoryBootloaderImage, intEPROMImageSize)
            If enError = 0 Then
                ' EpromImage is replaced only on success, so after a failed read it still holds
                ' the previous image.
                Me.EpromImage = yFactoryBootloaderImage
            End If
            Return enError
        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Reads factory data from the ControlBox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">ControlBox container</param>
        ''' <param name="aDataRead">[out] factory data</param>
        ''' <param name="intEPROMImageSize">[in] image size without zero</param>
        ''' <returns>
        '''     <see cref="enCommunicationErrors.OK"/> on success, an error code erlse
        ''' </returns>
        Protected Function uploadFactoryImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead As Byte(), intEPROMImageSize As Integer) As enCommunicationErrors
            Dim enError As enCommunicationErrors = enCommunicationErrors.OK
            ' A size of zero or below is rejected before any logging or device access.
            If (intEPROMImageSize <= 0) Then
                Return enCommunicationErrors.PARAMETER_OUT_OF_RANGE
            End If

            clsFastDebugLogger.doFastLoggingDebugMode("uploadFactoryImage", "START", "CT-CMD", enLogType.DEBUG, enLogStatus.SUCCESS)


            'Do NOT delete this as its currently necessary
            'Task : 1522(, a previous read could have been interupted and the eprom filled with wrong data from previous read
            ReDim aDataRead(intEPROMImageSize - 1)

            ' The read length comes from aDataRead.Length, so the ReDim above fixes the request to
            ' exactly intEPROMImageSize bytes.
            enError = Me.readFactoryDataFromCB(oConnectedControlboxInfo, aDataRead)

            ' An error occurred
            If enError <> enCommunicationErrors.OK Then
                clsFastDebugLogger.doFastLoggingDebugMode("uploadFactoryImage", "STOP", "CT-CMD", enLogType.[ERROR], enLogStatus.FAILURE)
                ' On failure the caller's array is already the new zero-filled buffer of the
                ' requested size, not the one it passed in.
                Return enError
            End If


            Return enCommunicationErrors.OK
        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Read factory data from Controlbox list
        ''' </summary>
        ''' <param name="aDataReadPrototype">[in] Prototyping of the factory data</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">[out] Dictionary per CB with read errors</param>
        ''' <returns>
        '''     <see cref="enCommunicationErrors.OK"/> on success, an error code erlse
        ''' </returns>
        Protected Function readFactoryDataFromCBAllConnectedControlboxList(aDataReadPrototype As Byte(), ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()),
                                                                           Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                           Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing
                                                                           ) As enCommunicationErrors

            If (lstConnectedControlboxInfo Is Nothing) Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())

            Dim enError As enCommunicationErrors = enCommunicationErrors.OK
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                Dim iDataRead As Byte() = If(aDataReadPrototype Is Nothing, New Byte() {}, New Byte(aDataReadPrototype.Length - 1) {})

                Dim enErrorCurrent As enCommunicationErrors = Me.readFactoryDataFromCB(oConnectedControlboxInfo, iDataRead)
                If enErrorCurrent <> 0 Then
                    enError = enErrorCurrent
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enErrorCurrent)
                Else
                    dictDataRead.Add(oConnectedControlboxInfo, iDataRead)
                End If

            Next ' ControlboxInfo in connected Controlbox Info List

            Return enError

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Reads factory data from the ControlBox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">ControlBox container</param>
        ''' <param name="aDataRead">[out] factory data</param>
        ''' <returns>
        '''     <see cref="enCommunicationErrors.OK"/> on success, an error code erlse
        ''' </returns>
        Protected Function readFactoryDataFromCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead As Byte()) As enCommunicationErrors

            Dim enError As enCommunicationErrors = enCommunicationErrors.OK
            Dim oError As New SCommunicationError

            ' Offset 0 and the full array length are requested. Any communication error is
            ' reported as CB_UPLOAD_ERROR.
            oError = oConnectedControlboxInfo.Controlbox.Read(EDataLocation.FACTORY, aDataRead, 0, aDataRead.Length)

            If (oError.IsError) Then
                Return enCommunicationErrors.CB_UPLOAD_ERROR
            End If

            Return enError

        End Function

        ''' --------------------------------------------------------------------------------
        ''' <summary>
        '''     Verify with first connected controlbox
        ''' </summary>
        ''' <param name="aDataVerify">Data to verify</param>
        ''' <param name="bCommit">Flag to mark if the Factory has to be committed to EEPROM</param>
        ''' <returns>
        '''     <see cref="enCommunicationErrors.OK"/> on success, an error code erlse
        ''' </returns>
        Protected Function verifyFactoryImage(aDataVerify As Byte(), Optional bCommit As Boolean = False) As enCommunicationErrors
            ' Only the first connected box is verified, and LastCommitError is passed as its
            ' commit error.
            Return verifyFactoryImage(FirstConnectedControlboxInfo, aDataVerify, LastCommitError, bCommit)
        End Function

#End Region ' Private Functions

    End Class

End Namespace
