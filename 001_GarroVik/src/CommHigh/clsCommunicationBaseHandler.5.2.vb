Option Explicit On
Option Strict On

Imports Garrovik.CommHigh.clsControlboxParameterIDEntry
Imports Garrovik.Tools.Logging
Imports Garrovik.Tools
Imports Garrovik.Tools.IO

Imports Garrovik.FlashTool.cBootLoader1_025
Imports Garrovik.Communication
Imports Garrovik.Communication.ICommDevice
Imports Garrovik.Communication.IControlBox
Imports Garrovik.Communication.IControlBox.enumParameterIdType

Namespace CommHigh
#If UseLessScope Then
    Partial Public MustInherit Class clsCommunicationBaseHandler
#Else
Partial Public MustInherit Class clsCommunicationBaseHandler
#End If
#Region "Static Memory"
    Private Const C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE As Integer = 16
#End Region '0Static Memory

#Region "ADAPTIVE-TRANSFER"
    Protected Function uploadAdaptiveImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal intEPROMImageSize As Integer) As enCommunicationErrors
        Dim aDataRead As Byte()
        Dim intErrorcode As enCommunicationErrors

        ReDim aDataRead(intEPROMImageSize)
        intErrorcode = uploadAdaptiveImage(oConnectedControlboxInfo, aDataRead, intEPROMImageSize)
        If intErrorcode = enCommunicationErrors.NoError Then
            Me.EpromImage = aDataRead
        End If

        uploadAdaptiveImage = intErrorcode
    End Function
    Private Function uploadAdaptiveImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead As Byte(), ByVal intEPROMImageSize As Integer) As enCommunicationErrors
        Dim intErrorcode As enCommunicationErrors = enCommunicationErrors.NoError


        '#####################
        ' Check Memory size
        '#####################
        If intEPROMImageSize <= 0 Then
            uploadAdaptiveImage = enCommunicationErrors.ErrorNoValidData
            Return uploadAdaptiveImage
        End If

        '#####################
        ' READ Data from CB
        '#####################

        clsFastDebugLogger.doFastLoggingDebugMode("uploadAdaptiveImage", "START", "CT-CMD", enLogType.Info, enLogStatus.OK)

        ReDim aDataRead(intEPROMImageSize - 1)
        intErrorcode = readAdaptiveDataFromCB(oConnectedControlboxInfo, aDataRead)
        If intErrorcode <> enCommunicationErrors.NoError Then
            clsFastDebugLogger.doFastLoggingDebugMode("uploadAdaptiveImage", "STOP", "CT-CMD", enLogType.Fatal, enLogStatus.NOK)
            uploadAdaptiveImage = intErrorcode
            Return uploadAdaptiveImage
        End If

        uploadAdaptiveImage = enCommunicationErrors.NoError
    End Function
    Protected Function readAdaptiveDataFromCB(ByRef aDataRead As Byte()) As enCommunicationErrors
        readAdaptiveDataFromCB = readAdaptiveDataFromCB(FirstConnectedControlboxInfo, aDataRead)
    End Function
    Protected Function readAdaptiveDataFromCB(ByVal aDataReadPrototype As Byte(), ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
            dictDataRead.Add(oConnectedControlboxInfo, aDataReadPrototype)
        Next
        readAdaptiveDataFromCB = readAdaptiveDataFromCB(dictDataRead, dictConnectedControlboxInfoWithErrors)
    End Function
    Protected Function readAdaptiveDataFromCB(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim intErrorcode As enCommunicationErrors = enCommunicationErrors.NoError
        Dim aDataRead As Byte()
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each kvp As KeyValuePair(Of clsConnectedControlboxInfo, Byte()) In dictDataRead.ToList()
            aDataRead = CType(kvp.Value.Clone(), Byte())
            intErrorcode = readAdaptiveDataFromCB(kvp.Key, aDataRead)
            If intErrorcode <> enCommunicationErrors.NoError Then
                readAdaptiveDataFromCB = intErrorcode
                dictConnectedControlboxInfoWithErrors.Add(kvp.Key, intErrorcode)
            Else
                If dictDataRead.ContainsKey(kvp.Key) Then
                    dictDataRead(kvp.Key) = aDataRead
                End If
            End If
        Next
    End Function
    Private Function readAdaptiveDataFromCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead As Byte()) As enCommunicationErrors
        Dim intErrorcode As enCommunicationErrors = enCommunicationErrors.NoError
        Dim oControlBox As ControlBox = oConnectedControlboxInfo.Controlbox

        '#####################
        ' READ Data from CB
        '#####################
        If oControlBox.Read(IControlBox.EnumDataLocation.enAdaptiveData, aDataRead, 0, aDataRead.Length) < 0 Then
            readAdaptiveDataFromCB = enCommunicationErrors.ErrorControlBoxRead
            Exit Function
        End If

        readAdaptiveDataFromCB = intErrorcode
    End Function
    Protected Function verifyAdaptiveImage(ByVal aDataVerify As Byte(), Optional ByVal bCommit As Boolean = False) As enCommunicationErrors
        verifyAdaptiveImage = verifyAdaptiveImage(FirstConnectedControlboxInfo, aDataVerify, bCommit)
    End Function
    Protected Function verifyAdaptiveImageAllConnectedControlboxList(ByVal aDataVerify As Byte(), Optional ByVal bCommit As Boolean = False, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        verifyAdaptiveImageAllConnectedControlboxList = verifyAdaptiveImage(ConnectedControlboxInfoList, aDataVerify, bCommit, bSendConnect, dictConnectedControlboxInfoWithErrors)
    End Function
    Protected Function verifyAdaptiveImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal aDataVerify As Byte(), Optional ByVal bCommit As Boolean = False, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim intErrorcode As enCommunicationErrors = enCommunicationErrors.NoError
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            If bSendConnect Then
                Call connectControlbox(oConnectedControlboxInfo)
            End If

            intErrorcode = verifyAdaptiveImage(oConnectedControlboxInfo, aDataVerify, bCommit)
            If intErrorcode <> enCommunicationErrors.NoError Then
                verifyAdaptiveImage = intErrorcode
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, intErrorcode)
            End If
        Next
    End Function
    Private Function verifyAdaptiveImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aDataVerify As Byte(), Optional ByVal bCommit As Boolean = False) As enCommunicationErrors
        Dim intErrorcode As enCommunicationErrors = enCommunicationErrors.NoError

        '#####################
        ' UPLOAD-Compare-CHECK
        '#####################
        clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImage", "START", "CT-CMD", enLogType.Info, enLogStatus.OK)
        intErrorcode = verifyAdaptiveImageUploadCompareCheck(oConnectedControlboxInfo, aDataVerify)
        If intErrorcode <> enCommunicationErrors.NoError Then
            clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImage", "STOP", "CT-CMD", enLogType.Fatal, enLogStatus.NOK)
        Else
            clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImage", "STOP", "CT-CMD", enLogType.Info, enLogStatus.OK)

            If bCommit Then
                intErrorcode = commitWrittenAdaptiveDataToCB(oConnectedControlboxInfo)
            End If
        End If

        verifyAdaptiveImage = intErrorcode
    End Function
    Private Function verifyAdaptiveImageUploadCompareCheck(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aDataVerify As Byte()) As enCommunicationErrors
        Dim intErrorcode As enCommunicationErrors = enCommunicationErrors.NoError
        Dim intRawParameterSize As Integer
        Dim aDataRead As Byte()

        clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImageUploadCompareCheck", "START", "CT-CMD", enLogType.Info, enLogStatus.OK)
        intRawParameterSize = readAdaptiveParameterSize(oConnectedControlboxInfo)
        If intRawParameterSize < 0 Then
            intErrorcode = enCommunicationErrors.ErrorVerificationWasUnsuccessful
            clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck-Upload", "STOP", "CT-CMD", enLogType.Fatal, enLogStatus.NOK)
            Return intErrorcode
        End If


        ReDim aDataRead(intRawParameterSize)
        intErrorcode = uploadAdaptiveImage(oConnectedControlboxInfo, aDataRead, intRawParameterSize)
        If intErrorcode = enCommunicationErrors.NoError Then
            If aDataVerify.Length > aDataRead.Length Then
                Return enCommunicationErrors.ErrorVerificationWasUnsuccessful
            End If

            For i As Integer = 0 To aDataVerify.Length - 1
                If aDataRead(i) <> aDataVerify(i) Then
                    clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImageUploadCompareCheck-ByteCompare", "STOP", "CT-CMD", enLogType.Fatal, enLogStatus.NOK)
                    Return enCommunicationErrors.ErrorVerificationWasUnsuccessful
                End If
            Next

            clsFastDebugLogger.doFastLoggingDebugMode("verifyAdaptiveImageUploadCompareCheck", "STOP", "CT-CMD", enLogType.Info, enLogStatus.OK)
        Else
            clsFastDebugLogger.doFastLoggingDebugMode("verifyImageUploadCompareCheck-Upload", "STOP", "CT-CMD", enLogType.Fatal, enLogStatus.NOK)
        End If

        verifyAdaptiveImageUploadCompareCheck = intErrorcode
    End Function
#End Region '0ADAPTIVE-TRANSFER

#Region "FACTORY-TRANSFER"
    Protected Function downloadFactoryImage(ByVal aDataWrite As Byte()) As enCommunicationErrors
        downloadFactoryImage = downloadFactoryImage(FirstConnectedControlboxInfo, aDataWrite)
    End Function
    Protected Function downloadFactoryImageAllConnectedControlboxList(ByVal aDataWrite As Byte(), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        downloadFactoryImageAllConnectedControlboxList = downloadFactoryImage(ConnectedControlboxInfoList, aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
    End Function
    Protected Function downloadFactoryImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal aDataWrite As Byte(), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim intErrorcode As enCommunicationErrors = enCommunicationErrors.NoError
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            If bSendConnect Then
                Call connectControlbox(oConnectedControlboxInfo)
            End If

            intErrorcode = downloadFactoryImage(oConnectedControlboxInfo, aDataWrite)
            If intErrorcode <> enCommunicationErrors.NoError Then
                downloadFactoryImage = intErrorcode
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, intErrorcode)
            End If
        Next
    End Function
    Private Function downloadFactoryImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aDataWrite() As Byte) As enCommunicationErrors
        Return Me.downloadFactoryImage(oConnectedControlboxInfo, aDataWrite, True, True)
    End Function
    Protected Function downloadFactoryImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aDataWrite() As Byte, ByVal bCommit As Boolean, ByVal bBeginParameterDownload As Boolean) As enCommunicationErrors
        Dim intErrorcode As enCommunicationErrors = enCommunicationErrors.NoError
        Dim intBytesWritten As Integer = 0

        clsFastDebugLogger.doFastLoggingDebugMode("downloadFactoryImage", "START", "CT-CMD", enLogType.Info, enLogStatus.OK)
        If aDataWrite Is Nothing Then
            downloadFactoryImage = enCommunicationErrors.ErrorControlBoxMissingProfile
            Exit Function
        End If


        '######################
        ' WRITE Data to CB
        '######################
        intBytesWritten = writeFactoryDataToCB(oConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
        If intBytesWritten < 0 Then
            clsFastDebugLogger.doFastLoggingDebugMode("downloadFactoryImage", "STOP - ErrorCode " & CType(intBytesWritten, String), "CT-CMD", enLogType.Fatal, enLogStatus.NOK)
            downloadFactoryImage = enCommunicationErrors.ErrorControlBoxWrite
            Exit Function
        ElseIf intBytesWritten > 0 Then
            If intBytesWritten <> aDataWrite.Length Then
                clsFastDebugLogger.doFastLoggingDebugMode("downloadFactoryImage", "STOP - ByteCount " & CType(intBytesWritten, String), "CT-CMD", enLogType.Fatal, enLogStatus.NOK)
                downloadFactoryImage = enCommunicationErrors.ErrorControlBoxWrite
                Exit Function
            End If
        End If


        If bCommit Then
            downloadFactoryImage = commitWrittenFactoryDataToCB(oConnectedControlboxInfo)
            Exit Function
        End If

        downloadFactoryImage = enCommunicationErrors.NoError
    End Function
    Protected Function downloadFactoryImageAndVerify(ByVal aDataWrite As Byte()) As enCommunicationErrors
        Return downloadFactoryImageAndVerify(FirstConnectedControlboxInfo, aDataWrite)
    End Function
    Protected Function downloadVerifyFactoryImageAllConnectedControlboxList(ByVal aDataWrite As Byte(), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return downloadVerifyFactoryImage(ConnectedControlboxInfoList, aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
    End Function
    Protected Function downloadVerifyFactoryImage(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal aDataWrite As Byte(), Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim intErrorcode As enCommunicationErrors = enCommunicationErrors.NoError
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            If bSendConnect Then
                Call connectControlbox(oConnectedControlboxInfo)
            End If

            intErrorcode = downloadFactoryImageAndVerify(oConnectedControlboxInfo, aDataWrite)
            If intErrorcode <> enCommunicationErrors.NoError Then
                downloadVerifyFactoryImage = intErrorcode
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, intErrorcode)
            End If
        Next
    End Function
    Private Function downloadFactoryImageAndVerify(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aDataWrite As Byte()) As enCommunicationErrors
        Dim intErrorcode As enCommunicationErrors = enCommunicationErrors.NoError

        intErrorcode = downloadFactoryImage(oConnectedControlboxInfo, aDataWrite, False, True)
        If intErrorcode <> enCommunicationErrors.NoError Then
            downloadFactoryImageAndVerify = enCommunicationErrors.ErrorControlBoxWrite
            Exit Function
        End If


        '######################
        ' VERIFY-RUTINE
        '######################
        intErrorcode = verifyFactoryImage(oConnectedControlboxInfo, aDataWrite, True)
        downloadFactoryImageAndVerify = intErrorcode
    End Function

    Protected Function writeFactoryDataToCB(ByVal aDataWrite As Byte(), Optional ByVal bBeginParameterDownload As Boolean = True) As Integer
        writeFactoryDataToCB = writeFactoryDataToCB(FirstConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
    End Function
    Protected Function writeFactoryDataToCBAllConnectedControlboxList(ByVal aDataWrite As Byte(), Optional ByVal bBeginParameterDownload As Boolean = True, Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer
        writeFactoryDataToCBAllConnectedControlboxList = writeFactoryDataToCB(ConnectedControlboxInfoList, aDataWrite, bBeginParameterDownload, dictConnectedControlboxInfo)
    End Function
    Protected Function writeFactoryDataToCB(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal aDataWrite As Byte(), Optional ByVal bBeginParameterDownload As Boolean = True, Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer
        Dim intBytesWritten As Integer = 0

        dictConnectedControlboxInfo = New Dictionary(Of clsConnectedControlboxInfo, Integer)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            intBytesWritten = writeFactoryDataToCB(oConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
            dictConnectedControlboxInfo.Add(oConnectedControlboxInfo, intBytesWritten)

            If writeFactoryDataToCB = 0 Or intBytesWritten < 0 Then
                writeFactoryDataToCB = intBytesWritten
            End If
        Next

    End Function
    Private Function writeFactoryDataToCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aDataWrite As Byte(), Optional ByVal bBeginParameterDownload As Boolean = True) As Integer
        Dim intBytesWritten As Integer = 0

        If bBeginParameterDownload Then
            intBytesWritten = oConnectedControlboxInfo.Controlbox.BeginParameterDownload(IControlBox.EnumParameterType.Factory)
        End If

        If intBytesWritten = 0 Then
            intBytesWritten = oConnectedControlboxInfo.Controlbox.Write(IControlBox.EnumDataLocation.enFactoryData, aDataWrite, 0, aDataWrite.Length)
        End If

        writeFactoryDataToCB = intBytesWritten
    End Function
    Protected Function commitWrittenFactoryDataToCB(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return commitWrittenFactoryDataToCB(ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
    End Function
    Protected Function commitWrittenFactoryDataToCB(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim intLastErrorCodeReturn As enCommunicationErrors = enCommunicationErrors.NoError
        Dim intErrorcode As enCommunicationErrors

        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            intErrorcode = commitWrittenFactoryDataToCB(oConnectedControlboxInfo)
            If intErrorcode <> enCommunicationErrors.NoError Then
                intLastErrorCodeReturn = intErrorcode
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, intErrorcode)
            End If
        Next

        commitWrittenFactoryDataToCB = intLastErrorCodeReturn
    End Function
    Private Function commitWrittenFactoryDataToCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        Dim intLastErrorCodeReturn As enCommunicationErrors = enCommunicationErrors.NoError
        Dim enumErrorCodeXCP As Communication.ControlBoxXCP.EnumXCPCommitError

        If oConnectedControlboxInfo.Controlbox.ParameterCommit(IControlBox.EnumParameterType.Factory, SendS0, enumErrorCodeXCP) < 0 Then
            If TypeOf (oConnectedControlboxInfo.Controlbox) Is Communication.ControlBoxXCP Then
                '+++++++++++++++++++++
                ' READ ErrorCodes
                '+++++++++++++++++++++
                If CByte(oConnectedControlboxInfo.Controlbox.ErrorPacketInfo.ErrorCode) = 71 Then
                    Dim intErrorCodeFromSrg As UInt32 = 0

                    Try
                        If oConnectedControlboxInfo.Controlbox.ErrorPacketInfo.ErrorCodeDataPacket.Length >= 4 Then
                            intErrorCodeFromSrg = BitConverter.ToUInt32(oConnectedControlboxInfo.Controlbox.ErrorPacketInfo.ErrorCodeDataPacket, 0)
                        End If
                    Catch ex As Exception
                        intErrorCodeFromSrg = 0
                    End Try

                    '+++++++++++++++++++++
                    ' Interpretation
                    '+++++++++++++++++++++
                    If IsCMDLineMode Then
                        If intErrorCodeFromSrg > 0 Then
                            intLastErrorCodeReturn = CType(enCommunicationErrors.ErrorSrgFlash + intErrorCodeFromSrg, enCommunicationErrors)
                        Else
                            intLastErrorCodeReturn = enCommunicationErrors.ErrorParameterCommit
                        End If
                    Else
                        Dim bitcompare As Boolean = False

                        Dim bitRefCode As New BitArray(New Integer() {BitConverter.ToInt32(BitConverter.GetBytes(intErrorCodeFromSrg), 0)})
                        Dim enumErrorCode As Communication.ControlBoxXCP.EnumXCPCommitError

                        For intBit As Integer = 0 To bitRefCode.Length - 1
                            If bitRefCode(intBit) = True Then
                                enumErrorCode = CType(1 << intBit, Communication.ControlBoxXCP.EnumXCPCommitError)
                                Select Case enumErrorCode
                                    Case Communication.ControlBoxXCP.EnumXCPCommitError.ERR_SRG_FLASH_ERASE
                                    Case Communication.ControlBoxXCP.EnumXCPCommitError.ERR_SRG_FLASH_WRITE
                                    Case Communication.ControlBoxXCP.EnumXCPCommitError.ERR_SRG_FLASH_VERIFY
                                    Case Communication.ControlBoxXCP.EnumXCPCommitError.ERR_SRG_FLASH_CRCERROR
                                    Case Else
                                        bitcompare = True
                                End Select

                                If bitcompare Then
                                    Exit For
                                End If
                            End If
                        Next

                        If Not bitcompare Then
                            intLastErrorCodeReturn = enCommunicationErrors.ErrorCommitIfFatal
                        Else
                            '+++++++++++++++++++++
                            ' Single Bit
                            '+++++++++++++++++++++
                            Dim enumSingleBit As enCommunicationErrors = CType(intErrorCodeFromSrg And -intErrorCodeFromSrg, enCommunicationErrors)
                            enumSingleBit = CType(enCommunicationErrors.ErrorSrgFlash - enumSingleBit, enCommunicationErrors)
                            If System.Enum.IsDefined(GetType(enCommunicationErrors), enumSingleBit) Then
                                intLastErrorCodeReturn = CType(enumSingleBit, enCommunicationErrors)
                                If intLastErrorCodeReturn = enCommunicationErrors.ErrorSrgFlash Then
                                    intLastErrorCodeReturn = enCommunicationErrors.ErrorParameterCommit
                                End If
                            Else
                                intLastErrorCodeReturn = enCommunicationErrors.ErrorParameterCommit
                            End If

                            '+++++++++++++++++++++
                            ' Debug information
                            '+++++++++++++++++++++
                            If bitcompare Then
                                showCommitErrorDebugInfo(intErrorCodeFromSrg)
                            End If
                        End If
                    End If

                Else
                    intLastErrorCodeReturn = enCommunicationErrors.ErrorParameterCommit
                End If
            Else
                intLastErrorCodeReturn = enCommunicationErrors.ErrorParameterCommit
            End If
        Else
            If SendS0 Then
                intLastErrorCodeReturn = sendS0DefaultAdaptive(oConnectedControlboxInfo)
            End If
        End If

        commitWrittenFactoryDataToCB = intLastErrorCodeReturn
    End Function

    Protected Function uploadFactoryImage(ByVal intEPROMImageSize As Integer) As enCommunicationErrors
        Return uploadFactoryImage(FirstConnectedControlboxInfo, intEPROMImageSize)
    End Function
    Protected Function uploadFactoryImageAllConnectedControlboxList(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal intEPROMImageSize As Integer, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
            dictDataRead.Add(oConnectedControlboxInfo, New Byte() {})
        Next
        uploadFactoryImageAllConnectedControlboxList = uploadFactoryImage(dictDataRead, intEPROMImageSize, bSendConnect, dictConnectedControlboxInfoWithErrors)
    End Function
    Protected Function uploadFactoryImage(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal intEPROMImageSize As Integer, Optional ByVal bSendConnect As Boolean = True, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim intErrorcode As enCommunicationErrors = enCommunicationErrors.NoError
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        Dim aDataRead As Byte()
        Dim dictDataReadNew As New Dictionary(Of clsConnectedControlboxInfo, Byte())
        For Each kvP As KeyValuePair(Of clsConnectedControlboxInfo, Byte()) In dictDataRead
            If bSendConnect Then
                Call connectControlbox(kvP.Key)
            End If

            ReDim aDataRead(intEPROMImageSize)
            intErrorcode = uploadFactoryImage(kvP.Key, aDataRead, intEPROMImageSize)
            If intErrorcode <> enCommunicationErrors.NoError Then
                uploadFactoryImage = intErrorcode
                dictConnectedControlboxInfoWithErrors.Add(kvP.Key, intErrorcode)
                dictDataReadNew.Add(kvP.Key, New Byte() {})
            Else
                dictDataReadNew.Add(kvP.Key, aDataRead)
            End If
        Next
        dictDataRead = dictDataReadNew
    End Function
    Protected Function uploadFactoryImage(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal intEPROMImageSize As Integer) As enCommunicationErrors
        Dim aDataRead As Byte()
        Dim intErrorcode As enCommunicationErrors

        ReDim aDataRead(intEPROMImageSize)
        intErrorcode = uploadFactoryImage(oConnectedControlboxInfo, aDataRead, intEPROMImageSize)
        If intErrorcode = enCommunicationErrors.NoError Then
            Me.EpromImage = aDataRead
        End If

        uploadFactoryImage = intErrorcode
    End Function
#End Region '0FACTORY-TRANSFER

#Region "RESTART / RESET"
#End Region '0RESTART / RESET


End Class
End Namespace
