' Writes, reads back, verifies and commits parameters on a connected control box, and commits the
' global parameter set, turning the box's low-level SCommunicationError results into pairs of an
' enCommunicationErrors code and an SCommunicationError. Every public method gets the target box
' through clsConnectedControlboxInfo.Controlbox, and reads CBVersionInfo to decide byte order and
' which verify strategy applies. Download and verify call CommitSingleParameter themselves once
' their own steps succeed, so callers do not need to commit separately. All methods except
' ReadIDDataRaw carry MethodImplOptions.Synchronized, so calls on one CommBase instance run one at
' a time. The nested commit calls re-enter the same monitor, which is reentrant.
Option Strict On

Imports System.Runtime.CompilerServices
Imports System.Text
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.Tools
Imports GarroVik.Tools.Utilities
Imports GarroVik.UserControls


Namespace CommHigh
    ''' <summary>
    ''' Stellt alle Grundfunktionalitäten einer physischen Kommunikation bereit.
    ''' </summary>
    ''' <remarks>
    ''' Es handelt sich um eine Absctraktion für die verscheiden Kommunikationswege wie MPT, XPT oder 
    ''' log. File
    ''' </remarks>
    Partial Public Class CommBase
        Implements IDisposable

#Region "Members"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Commits the global parameter.
        ''' </summary>
        ''' <returns>SCommunicationError.</returns>
        ''' REQ.:KB.DatenHandling
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CommitGlobalParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bDongle As Boolean, ByRef oCommitError As EXCPCommitErrors) As (enCommunicationErrors, SCommunicationError)
            ' Default result: it is returned unchanged when the commit succeeds and
            ' SendS0DefaultAdaptive is not called, which happens when bDongle is True or SendS0 is
            ' False.
            Dim returnVal As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.Unknown))
            Dim oError As New SCommunicationError(ECommunicationError.Unknown)
            Dim iEnumErrorCode As enCommunicationErrors = enCommunicationErrors.OK
            Try
                ' The Try/Finally stores oCommitError into LastCommitError even if ParameterCommit
                ' throws, so the caller can inspect it after an exception has propagated.
                oError = oConnectedControlboxInfo.Controlbox.ParameterCommit(CommBase.SendS0, oCommitError)
            Finally
                Me.LastCommitError = oCommitError
            End Try

            If Not oError.IsError Then
                ' After a successful commit, poll IsOnline up to C_DONGLEDATA_FILENAME_SIZE + 1
                ' times, sleeping C_DONGLEDATA_DISPLAYEDCBNAME_SIZE milliseconds between tries.
                ' The loop ends silently whether or not the box came back.
                For ix As Integer = 0 To C_DONGLEDATA_FILENAME_SIZE
                    If oConnectedControlboxInfo.Controlbox.IsOnline Then
                        Exit For
                    Else
                        System.Threading.Thread.Sleep(C_DONGLEDATA_DISPLAYEDCBNAME_SIZE)
                    End If
                Next
            End If

            ' Error mapping: dongle commits get their own code, non-XCP boxes get the generic
            ' commit code, and XCP boxes are inspected for the packet error code below.
            If oError.IsError Then
                If bDongle = False Then
                    If TypeOf oConnectedControlboxInfo.Controlbox Is ControlBoxXCP Then
#If XCP_SERIAL_FLASH_CODES Then
                        ' the box's serial-flash error codes are held by no file of the repo
                        If oError.HasInternalPacketInfo Then
                            ' These two device codes are tested before ERR_CMD_SYNCH, so each one
                            ' returns its own dedicated flash-storage error instead of the generic
                            ' commit error.
                            If Convert.ToByte(oError.InternalPacketInfo.ErrorCode) = InternalXCPErrorCodes.XCP_SERIAL_FLASH_NOT_PRESENT Then
                                iEnumErrorCode = enCommunicationErrors.ERR_CP_FLASH_STORAGE_CHIP_NOT_PRESENT
                                Return (iEnumErrorCode, New SCommunicationError(ECommunicationError.Cb_FLASH_STORAGE_CHIP_NOT_PRESENT, oError))
                            End If
                        End If

                        If oError.HasInternalPacketInfo Then
                            If Convert.ToByte(oError.InternalPacketInfo.ErrorCode) = InternalXCPErrorCodes.XCP_SERIAL_FLASH_EXTERNAL_WRITE_PROTECT Then
                                iEnumErrorCode = enCommunicationErrors.ERR_CP_FLASH_STORAGE_PROTECTED
                                Return (iEnumErrorCode, New SCommunicationError(ECommunicationError.CB_FLASH_STORAGE_PROTECTED, oError))
                            End If
                        End If
#End If

                        If oError.HasInternalPacketInfo Then
                            ' Only ERR_CMD_SYNCH carries a detail word in ErrorCodeDataPacket.
                            ' Every other packet code falls through to the generic commit error.
                            If Convert.ToByte(oError.InternalPacketInfo.ErrorCode) = ControlBoxXCP.EXCPErrorPacketCode.ERR_CMD_SYNCH Then
                                Dim iErrorCodeData As UInt32 = 0
                                Try
                                    ' If ErrorCodeDataPacket is Nothing, ?.Length yields Nothing,
                                    ' the comparison is not True, and the detail word stays 0. It
                                    ' is read as four bytes in the host's byte order.
                                    If oError.InternalPacketInfo.ErrorCodeDataPacket?.Length >= 4 Then
                                        iErrorCodeData = BitConverter.ToUInt32(oError.InternalPacketInfo.ErrorCodeDataPacket, 0)
                                    End If
                                Catch ex As Exception
                                    iErrorCodeData = 0
                                End Try

                                ' In command-line mode the whole detail word is subtracted from
                                ' -2700000 and cast, whether or not the enum defines the resulting
                                ' value. For example, a detail word of 12 returns -2700012.
                                If IsCMDLineMode Then
                                    If iErrorCodeData > 0 Then
                                        Return (CType(-2700000 - CLng(iErrorCodeData), enCommunicationErrors), New SCommunicationError(CType(ECommunicationError.Cb_COMMIT_ERROR_ERROR_CODE, ECommunicationError), oError))
                                    Else
                                        Return (enCommunicationErrors.ERR_CP_COMMIT_PARAMETER_CP_COMMIT, New SCommunicationError(ECommunicationError.Cb_COMMIT_ERROR_ERROR_CODE, oError))
                                    End If
                                Else

                                    ' In VB, negating a UInt32 widens it to Long, so x And -x
                                    ' keeps only the lowest set bit. For example, 12 (binary 1100)
                                    ' gives 4, and 0 gives 0.
                                    Dim iErrorCode As enCommunicationErrors = CType((iErrorCodeData And -iErrorCodeData), enCommunicationErrors)
                                    ' Maps the lowest flag into the negative code range. A flag of
                                    ' 4 gives -2700004, and no flag at all gives exactly -2700000.
                                    iErrorCode = CType(-2700000 - CLng(iErrorCode), enCommunicationErrors)

                                    ' Only enum-defined codes are passed through. An undefined
                                    ' result, and the bare -2700000 from a zero detail word, both
                                    ' fall back to ERR_CP_COMMIT_PARAMETER_CP_COMMIT.
                                    If [Enum].IsDefined(GetType(enCommunicationErrors), iErrorCode) Then
                                        If iErrorCode = CType(-2700000, enCommunicationErrors) Then
                                            returnVal = (enCommunicationErrors.ERR_CP_COMMIT_PARAMETER_CP_COMMIT, New SCommunicationError(CType(ECommunicationError.Cb_COMMIT_ERROR_ERROR_CODE, ECommunicationError), oError))
                                        Else
                                            returnVal = (iErrorCode, New SCommunicationError(CType(ECommunicationError.Cb_COMMIT_ERROR_ERROR_CODE, ECommunicationError), oError))
                                        End If
                                    Else
                                        returnVal = (enCommunicationErrors.ERR_CP_COMMIT_PARAMETER_CP_COMMIT, New SCommunicationError(CType(ECommunicationError.Cb_COMMIT_ERROR_ERROR_CODE, ECommunicationError), oError))
                                    End If
                                    ' Only the lowest flag reaches the return code, so the dialog
                                    ' is where every set flag becomes visible.
                                    ShowCommitErrorDebugInfo(iErrorCodeData)
                                    Return returnVal
                                End If

                            End If
                        End If
                        ' Reached for an XCP box that has no packet info, or whose packet code is
                        ' not ERR_CMD_SYNCH.
                        Return (enCommunicationErrors.ERR_CP_COMMIT_PARAMETER_CP_COMMIT, New SCommunicationError(CType(ECommunicationError.Cb_COMMIT_ERROR_ERROR_CODE, ECommunicationError), oError))
                    Else
                        Return (enCommunicationErrors.ERR_CP_COMMIT_PARAMETER_CP_COMMIT, New SCommunicationError(CType(ECommunicationError.Cb_COMMIT_ERROR_ERROR_CODE, ECommunicationError), oError))
                    End If
                Else
                    Return (enCommunicationErrors.ERR_DONGLE_PROGRAMMING_ERR_CB_DEFAULT_PARAMETER_COMMIT, New SCommunicationError(CType(ECommunicationError.Cb_COMMIT_DEFAULT_PARAM_ERROR, ECommunicationError), oError))
                End If
            Else
                If bDongle = False Then
                    If CommBase.SendS0 Then
                        ' On success, with SendS0 enabled and no dongle, the whole result is
                        ' replaced by SendS0DefaultAdaptive's result.
                        returnVal = SendS0DefaultAdaptive(oConnectedControlboxInfo)
                    End If
                End If
            End If
            Return returnVal
        End Function

        ''' <summary>
        ''' Lists every EXCPCommitErrors flag contained in the commit detail word, and does so only
        ''' when ShowDebugMessagebox is set.
        ''' </summary>
        Private Sub ShowCommitErrorDebugInfo(ByVal uiSubErrorCode As UInt32)
            Dim sWinTitle As String
            Dim strMessages As StringBuilder
            If ShowDebugMessagebox Then
                sWinTitle = "Detailed Commit Error Info"
                strMessages = New StringBuilder("")
                Dim iCount As Integer = 0

                For Each iCommitError As EXCPCommitErrors In [Enum].GetValues(GetType(EXCPCommitErrors))
                    ' Zero-valued members are skipped because x And 0 = 0 would always match. A
                    ' member counts only when all of its bits are set in the word, so multi-bit
                    ' members need every one of their bits present.
                    If CUInt(iCommitError) <> 0 And (uiSubErrorCode And CUInt(iCommitError)) = CUInt(iCommitError) Then
                        strMessages.AppendLine("Error flag set: " + iCommitError.ToString)
                        iCount += 1
                    End If
                Next

                ' The dialog appears only when at least two flags match. For example, a word of 6
                ' matching flags 2 and 4 shows two lines, while a single matching flag shows
                ' nothing.
                If iCount > 1 Then
                    Dim sm As New MessageDialog(sWinTitle, sWinTitle & ":", strMessages.ToString, Windows.Forms.MessageBoxIcon.Exclamation, Windows.Forms.MessageBoxButtons.OK, MessageDialog.UserDefaultButtonEnum.Default)
                    sm.ShowDialog()
                End If

            End If
        End Sub

        ''' <summary>
        ''' Downloads the single parameter.
        ''' </summary>
        ''' <returns>SCommunicationError.</returns>
        ''' REQ.:KB.DatenHandling
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadSingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (parameterWrite As KeyValuePair(Of Integer, Byte()), paramType As EParameterTypes, bCommit As Boolean, bVerify As Boolean),
                                                ByRef oErrorPacketInfo As SPacketInfo) As (enCommunicationErrors, SCommunicationError)
            Dim oError As New SCommunicationError(ECommunicationError.Unknown)
            Dim btarData() As Byte

            ' The value is cloned so that the reversal below does not change the caller's array.
            btarData = CType(parameter.parameterWrite.Value.Clone, Byte())
            ' Bytes are reversed only when the box reports little-endian and the host is
            ' little-endian as well. Every other combination is sent as given.
            If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.little AndAlso BitConverter.IsLittleEndian = True Then

                Array.Reverse(btarData)
            End If

            ' For this overload, bVerify is handed directly to Controlbox.Write as its last
            ' argument. No separate read-back is done here.
            oError = oConnectedControlboxInfo.Controlbox.Write(parameter.paramType, parameter.parameterWrite.Key, btarData, parameter.bVerify)
            If oError.HasInternalPacketInfo Then
                ' oErrorPacketInfo is overwritten only when the error carries packet info.
                ' Otherwise the caller's value stays as it was.
                oErrorPacketInfo = oError.InternalPacketInfo
            End If
            If oError.IsError Then
                Return (enCommunicationErrors.ERR_COMM_COMMUNICATION_DOWNLOAD_SINGLE_PARAMETER, oError)
            Else
                If parameter.bCommit AndAlso Not oError.IsError Then
                    ' The commit runs only after a successful write. Its error replaces the write
                    ' result and decides the final code.
                    oError = CommitSingleParameter(oConnectedControlboxInfo, parameter.paramType).Item2
                    If oError.HasInternalPacketInfo Then
                        oErrorPacketInfo = oError.InternalPacketInfo
                    End If
                End If
            End If
            If oError.IsError Then
                Return (enCommunicationErrors.ERR_COMM_COMMUNICATION_DOWNLOAD_SINGLE_PARAMETER, oError)
            End If
            Return (enCommunicationErrors.OK, oError)

        End Function

        ''' <summary>
        ''' Downloads the single parameter.
        ''' </summary>
        ''' <returns>SCommunicationError.</returns>
        ''' REQ.:KB.DatenHandling
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function DownloadSingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (parameterWrite As List(Of KeyValuePair(Of Integer, Byte())), paramType As EParameterTypes, bCommit As Boolean, bVerify As Boolean, bBreakAfterError As Boolean),
                                                ByRef oErrorPacketInfo As SPacketInfo) As (enCommunicationErrors, SCommunicationError)
            Dim oError As New SCommunicationError(ECommunicationError.Unknown)
            Dim returnVal As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.Unknown))
            Dim btarData() As Byte

            ' True only for the first Write of the batch, and passed as the last argument of Write
            ' and Read. An entry that fails without breaking still clears it.
            Dim bFirstAccess = True
            For Each param In parameter.parameterWrite
                btarData = CType(param.Value.Clone, Byte())
                If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.little AndAlso BitConverter.IsLittleEndian = True Then
                    Array.Reverse(btarData)
                End If

                ' Unlike the single-entry overload, the last argument of Write here is the
                ' first-access flag, not bVerify.
                oError = oConnectedControlboxInfo.Controlbox.Write(parameter.paramType, param.Key, btarData, bFirstAccess)
                If oError.HasInternalPacketInfo Then
                    oErrorPacketInfo = oError.InternalPacketInfo
                End If
                If oError.IsError Then
                    ' returnVal keeps the most recent failure. A later successful entry does not
                    ' reset it to OK.
                    returnVal = (enCommunicationErrors.ERR_COMM_COMMUNICATION_DOWNLOAD_SINGLE_PARAMETER, oError)
                    If parameter.bBreakAfterError Then
                        Exit For
                    End If
                End If

                bFirstAccess = False

                If parameter.bVerify Then
                    ' Inline read-back runs only for DOWNLOAD_ALL_WITHOUT_VERIFY. It compares the
                    ' possibly reversed bytes that were sent against the raw bytes that were read.
                    If oConnectedControlboxInfo.CBVersionInfo.SingleParameterParameterization = ESingleParameterParameterizations.DOWNLOAD_ALL_WITHOUT_VERIFY Then
                        Dim byRead() As Byte = New Byte() {}
                        ' bFirstAccess is already False here, so even the first read-back is not
                        ' flagged as a first access.
                        oError = oConnectedControlboxInfo.Controlbox.Read(parameter.paramType, param.Key, byRead, param.Value.Length, bFirstAccess)
                        If oError.IsError Then
                            returnVal = (enCommunicationErrors.ERR_COMM_COMMUNICATION_VERIFY_SINGLE_PARAMETER, oError)
                            If Not parameter.bBreakAfterError Then
                                Continue For
                            Else
                                Exit For
                            End If
                        ElseIf Not clsConvert.compareArraysEqual(btarData, byRead) Then
                            returnVal = (enCommunicationErrors.ERR_COMM_PARAMETER_VERIFY_READ_DIFFERENCE, New SCommunicationError(ECommunicationError.AppHL_READ_VERIFY_NOT_EQUAL_PARAM))
                            If parameter.bBreakAfterError Then
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next

            ' Commit when bCommit is set and either nothing failed, or bBreakAfterError is set
            ' with more than one entry. For example, with 3 entries where the 2nd fails, the loop
            ' breaks and the commit still runs.
            If parameter.bCommit AndAlso ((parameter.bBreakAfterError And parameter.parameterWrite.Count > 1) Or returnVal.Item1 = enCommunicationErrors.OK) Then
                oError = CommitSingleParameter(oConnectedControlboxInfo, parameter.paramType).Item2
                If oError.HasInternalPacketInfo Then
                    oErrorPacketInfo = oError.InternalPacketInfo
                End If
            ElseIf oConnectedControlboxInfo.CBVersionInfo.SingleParameterParameterization = ESingleParameterParameterizations.DOWNLOAD_ALL_VERIFY Then
                If returnVal.Item1 = enCommunicationErrors.OK AndAlso (parameter.bCommit Or parameter.bVerify) Then
                    oError = CommitSingleParameter(oConnectedControlboxInfo, parameter.paramType).Item2
                    If oError.HasInternalPacketInfo Then
                        oErrorPacketInfo = oError.InternalPacketInfo
                    End If
                End If
            End If

            ' A failed commit only blocks this read-back pass, and the returned pair still comes
            ' from returnVal. When no commit ran, oError is the last write or read result.
            If parameter.bVerify AndAlso Not oError.IsError Then
                If oConnectedControlboxInfo.CBVersionInfo.SingleParameterParameterization = ESingleParameterParameterizations.DOWNLOAD_ALL_VERIFY Then
                    bFirstAccess = True
                    For Each param In parameter.parameterWrite

                        ' Each value is cloned and reversed again in the same way as during the
                        ' write, so the comparison uses the bytes that were actually sent.
                        Dim btarC() As Byte = CType(param.Value.Clone, Byte())
                        If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.little AndAlso BitConverter.IsLittleEndian = True Then
                            Array.Reverse(btarC)
                        End If
                        Dim byRead() As Byte = New Byte() {}
                        oError = oConnectedControlboxInfo.Controlbox.Read(parameter.paramType, param.Key, byRead, param.Value.Length, bFirstAccess)
                        bFirstAccess = False
                        If oError.IsError Then
                            returnVal = (enCommunicationErrors.ERR_COMM_COMMUNICATION_VERIFY_SINGLE_PARAMETER, oError)
                            If Not parameter.bBreakAfterError Then
                                Continue For
                            Else
                                Exit For
                            End If
                        ElseIf Not clsConvert.compareArraysEqual(btarC, byRead) Then
                            returnVal = (enCommunicationErrors.ERR_COMM_PARAMETER_VERIFY_READ_DIFFERENCE, New SCommunicationError(ECommunicationError.AppHL_READ_VERIFY_NOT_EQUAL_PARAM))
                            If parameter.bBreakAfterError Then
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
            Return returnVal
        End Function

        ''' <summary>
        ''' Uploads the single parameter.
        ''' </summary>
        ''' <param name="parameter">The parameter.</param>
        ''' REQ.:KB.DatenHandling
        ''' REQ.:KB.BecomeOnline
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadSingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (keyList As List(Of Integer), paramType As EParameterTypes), ByRef result As (List(Of KeyValuePair(Of Integer, Byte())), SPacketInfo)) As (enCommunicationErrors, SCommunicationError)
            ' Reads 4 bytes per key, in list order, into bufferBack. result is filled with
            ' whatever has been collected, even when an error or exception ends the loop.
            Dim oError As New SCommunicationError(ECommunicationError.Unknown)
            Dim byDownload() As Byte
            Dim bufferBack As New List(Of KeyValuePair(Of Integer, Byte()))

            Dim bFirstRead = True
            Dim oUsedPacket As New SPacketInfo()
            Try
                For Each key In parameter.keyList

                    byDownload = New Byte(3) {}
                    oError = oConnectedControlboxInfo.Controlbox.Read(parameter.paramType, key, byDownload, 4, bFirstRead)
                    ' Errors that CheckErrorForLL_FieldNotSetError accepts do not stop the loop,
                    ' and that key's buffer is still added. Any other error stops at this key
                    ' without adding it.
                    If oError.IsError AndAlso Not CheckErrorForLL_FieldNotSetError(oConnectedControlboxInfo.Controlbox, oError) Then
                        If oError.HasInternalPacketInfo Then
                            oUsedPacket = oError.InternalPacketInfo
                        End If
                        Exit For
                    End If

                    If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.little AndAlso BitConverter.IsLittleEndian = True AndAlso Not IsNothing(byDownload) Then
                        Array.Reverse(byDownload)
                    End If
                    bufferBack.Add(New KeyValuePair(Of Integer, Byte())(key, byDownload))
                    bFirstRead = False
                Next

                ' Packet info is taken from the last read only, whether that read failed or
                ' succeeded.
                If oError.HasInternalPacketInfo Then
                    oUsedPacket = oError.InternalPacketInfo
                End If

                ' oError is the last read's result, so an accepted field-not-set error on the
                ' final key still returns the upload error code, together with the full buffer
                ' list.
                If oError.IsError Then
                    Return (enCommunicationErrors.ERR_COMM_COMMUNICATION_UPLOAD_SINGLE_PARAMETER, oError)
                Else
                    Return (enCommunicationErrors.OK, oError)
                End If
            Finally
                ' Assigned in Finally so that the ByRef result is set on every exit path,
                ' exceptions included.
                result = (bufferBack, oUsedPacket)
            End Try
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function UploadSingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (keys As Integer, paramType As EParameterTypes, bClearError As Boolean), ByRef result As (Byte(), SPacketInfo)) As (enCommunicationErrors, SCommunicationError)
            Dim oError As New SCommunicationError(ECommunicationError.Unknown)
            Dim byDownload As Byte() = New Byte(3) {}
            Dim byDownloadBack As Byte() = New Byte() {}
            Dim uSedPacket As New SPacketInfo()
            ' bClearError serves as the first-read flag of Read for this single key.
            Dim bFirstRead = parameter.bClearError
            Try
                oError = oConnectedControlboxInfo.Controlbox.Read(parameter.paramType, parameter.keys, byDownload, 4, bFirstRead)
                ' An accepted field-not-set error takes the Else branch, so the bytes are still
                ' returned, while the final code below still reports the error.
                If oError.IsError AndAlso Not CheckErrorForLL_FieldNotSetError(oConnectedControlboxInfo.Controlbox, oError) Then
                    If oError.HasInternalPacketInfo Then
                        uSedPacket = oError.InternalPacketInfo
                    End If
                Else
                    If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.little AndAlso BitConverter.IsLittleEndian = True AndAlso Not IsNothing(byDownload) Then
                        Array.Reverse(byDownload)
                    End If
                    byDownloadBack = byDownload
                End If

                If oError.HasInternalPacketInfo Then
                    uSedPacket = oError.InternalPacketInfo
                End If

                If oError.IsError Then
                    Return (enCommunicationErrors.ERR_COMM_COMMUNICATION_UPLOAD_SINGLE_PARAMETER, oError)
                Else
                    Return (enCommunicationErrors.OK, oError)
                End If
            Finally
                result = (byDownloadBack, uSedPacket)
            End Try
        End Function

        ''' <summary>
        ''' Verifies the single parameter.
        ''' </summary>
        ''' <returns>SCommunicationError.</returns>
        ''' REQ.:KB.BecomeOnline
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function VerifySingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal parameter As (paramList As List(Of KeyValuePair(Of Integer, Byte())), bCommit As Boolean, bBreakAfterError As Boolean, paramType As EParameterTypes)) As (enCommunicationErrors, SCommunicationError)
            Dim oError As New SCommunicationError(ECommunicationError.Unknown)
            Dim bFillLeadingZeros As Boolean = False
            ' The first-read flag of Read starts from bBreakAfterError, and it is cleared after
            ' the first entry that gets read.
            Dim bFirstRead As Boolean = parameter.bBreakAfterError
            If oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.WCB Then
                bFillLeadingZeros = True
            End If
            For Each param In parameter.paramList
#If XCP_ID_DATA_TYPES Then
                ' On WCB devices the ECU version entry is skipped. It is neither read nor
                ' compared, and it does not clear bFirstRead.
                If oConnectedControlboxInfo.Controlbox.DeviceType <> EDevice.WCB OrElse param.Key <> CInt(EXCPIDDataTypes.ECUVersion) Then
#Else
                ' the ID number of the ECU version entry is held by no file of the repo: every entry is read
                If True Then
#End If
                    Dim byRead() As Byte = New Byte(3) {}
                    Dim cmpData() As Byte = param.Value

                    ' Reads as many bytes as the expected value holds, or 4 when the expected
                    ' value is empty.
                    Dim iLen As Integer = CInt(IIf(cmpData.Length > 0, cmpData.Length, 4))
                    oError = oConnectedControlboxInfo.Controlbox.Read(parameter.paramType, param.Key, byRead, iLen, bFirstRead)
                    ' For the WCB device class, a field-not-set error skips the check for that
                    ' entry. Every other device class, and every other error, goes through the
                    ' checks below.
                    If oConnectedControlboxInfo.CBVersionInfo.DeviceClass <> EDeviceClasses.WCB OrElse Not CheckErrorForLL_FieldNotSetError(oConnectedControlboxInfo.Controlbox, oError) Then

                        If oError.IsError Then
                            ' Returns at the first read failure and at the first mismatch. The
                            ' remaining entries are not checked.
                            Return (enCommunicationErrors.ERR_COMM_COMMUNICATION_VERIFY_SINGLE_PARAMETER, New SCommunicationError(ECommunicationError.AppHL_READ_VERIFY_ERROR_COM_SINGLE_PARAM, oError))
                        End If

                        If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.little AndAlso BitConverter.IsLittleEndian = True Then
                            Array.Reverse(byRead)
                        End If

                        If oConnectedControlboxInfo.CBVersionInfo.DeviceClass = EDeviceClasses.WCB Then
                            ' For the WCB class, both sides are trimmed with TrimByteArray before
                            ' comparing. The expected side is trimmed from param.Value, not from
                            ' the earlier cmpData.
                            byRead = clsConvert.TrimByteArray(byRead, True, True)
                            cmpData = clsConvert.TrimByteArray(param.Value, True, True)
                        End If

                        ' bFillLeadingZeros is True only for WCB devices and is passed through to the
                        ' comparison.
                        If Not clsConvert.compareArraysEqual(byRead, cmpData, bFillLeadingZeros) Then
                            Return (enCommunicationErrors.ERR_COMM_PARAMETER_VERIFY_READ_DIFFERENCE, New SCommunicationError(ECommunicationError.AppHL_READ_VERIFY_NOT_EQUAL_PARAM))
                        End If
                    End If

                    bFirstRead = False
                End If
            Next
            ' oError is the result of the last entry that was read. A commit therefore runs only
            ' when that read did not fail.
            If parameter.bCommit AndAlso Not oError.IsError Then
                Return CommitSingleParameter(oConnectedControlboxInfo, parameter.paramType)
            Else
                If oError.IsError Then
                    ' A field-not-set error accepted on the last entry ends up here, and is
                    ' reported as a read difference.
                    Return (enCommunicationErrors.ERR_COMM_PARAMETER_VERIFY_READ_DIFFERENCE, oError)
                Else
                    Return (enCommunicationErrors.OK, oError)
                End If
            End If
        End Function

        ''' <summary>
        ''' Commits the single parameter.
        ''' </summary>
        ''' <returns>SCommunicationError.</returns>
        ''' REQ.:KB.BecomeOnline
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function CommitSingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oParameterType As EParameterTypes) As (enCommunicationErrors, SCommunicationError)
            ' Wraps SingleParameterCommit so that any failure maps to
            ' ERR_COMM_COMMUNICATION_COMMIT_SINGLE_PARAMETER while the box's error object is kept.
            Dim oError As New SCommunicationError(ECommunicationError.Unknown)
            oError = oConnectedControlboxInfo.Controlbox.SingleParameterCommit(oParameterType)
            If oError.IsError Then
                Return (enCommunicationErrors.ERR_COMM_COMMUNICATION_COMMIT_SINGLE_PARAMETER, oError)
            Else
                Return (enCommunicationErrors.OK, oError)
            End If
        End Function

        ''' <summary>
        ''' Unlike the methods above, this method has no Synchronized attribute. btar is replaced by
        ''' a buffer that CBIDInfoParser builds for the ID and the device type, and
        ''' ReadIDDataLowLevel fills it.
        ''' </summary>
        Public Function ReadIDDataRaw(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oEnCBID As ECBIDData, ByRef btar() As Byte) As (enCommunicationErrors, SCommunicationError)
            Dim oError As New SCommunicationError(ECommunicationError.Unknown)
            Dim iErrorCode As Integer = 0

            ' The result of IsAlive is not checked, so the read below runs whatever the call
            ' returns.
            oConnectedControlboxInfo.Controlbox.IsAlive()
            btar = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(oEnCBID, oConnectedControlboxInfo.Controlbox.DeviceType)

            ' iErrorCode is passed ByRef-style but not examined afterwards. Only oError.IsError
            ' decides the returned code.
            oError = ReadIDDataLowLevel(oConnectedControlboxInfo, oEnCBID, btar, iErrorCode, 1, EXCPErrorPacketCode.ERR_CP_READ_IDDATA)
            If oError.IsError Then
                Return (enCommunicationErrors.ERR_COMM_COMMUNICATION_READ_ID_DATA, oError)
            Else
                Return (enCommunicationErrors.OK, oError)
            End If
        End Function

#End Region

    End Class

End Namespace
