' Writes controlbox ID data to connected controlboxes and checks that the session's expected
' controlbox type and firmware revision match the connected hardware or its dongle. Each operation
' comes as a single-box worker plus wrappers that call it for FirstConnectedControlboxInfo or loop
' it over ConnectedControlboxInfoList, collecting per-box results into dictionaries or lists.
' Writes go through a guarded low-level method that checks read-only status, port state,
' initialization and liveness before calling Controlbox.Write with the address and length from
' CBIDInfoParser. The type and revision checks compare against either the session library data or
' the image parameter file, and fall back to the image file when the session has no controlbox or
' firmware.
Imports System.IO
Imports System.IO.IsolatedStorage
Imports Garrovik.ObjectData
Imports System.Environment
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Communication
Imports Garrovik.CBCommunicationDataElement
Imports System.Runtime.CompilerServices

Namespace CommHigh
    Partial Public MustInherit Class clsCommunicationBaseHandler

        ''' <summary>
        ''' Success means the low-level write returned exactly the parser's result-code length for
        ''' this ID; otherwise the result is CB_DATA_NOT_CORRECT, and an oversized input is refused
        ''' before anything is sent.
        ''' </summary>
        Private Function writeIDData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oCBID As enCBIDData, ByVal aDataWrite As Byte()) As enCommunicationErrors
            Dim oRet As enCommunicationErrors = 0
            Dim iLength As Integer = 0
            Dim iLengthRead As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(oCBID)
            ' The parser supplies the full-size buffer for the ID, so a shorter input fills only
            ' the front and the remaining bytes keep whatever this array already holds.
            Dim aDataRead As Byte() = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(oCBID)

            ' For example, an 8-byte ID buffer accepts 5 input bytes (copied to indexes 0 to 4),
            ' but 10 input bytes return NONE_CORRECT_CB_PARAMETER without any write.
            If aDataRead.Length < aDataWrite.Length Then
                Return enCommunicationErrors.NONE_CORRECT_CB_PARAMETER
            End If

            Try
                Array.Copy(aDataWrite, 0, aDataRead, 0, aDataWrite.Length)
                ' Resolves to the private four-argument overload, with the error-code output left
                ' at its default.
                iLength = writeIDDataLowLevel(oConnectedControlboxInfo, oCBID, aDataRead)
            Catch ex As Exception
                ' An exception from the copy or the write becomes -1 so the length check below
                ' reports the write as failed instead of throwing.
                iLength = -1
            End Try

            If iLength = iLengthRead Then
                oRet = 0
            Else
                oRet = enCommunicationErrors.CB_DATA_NOT_CORRECT
            End If

            Return oRet
        End Function

        ''' <summary>
        ''' Targets only FirstConnectedControlboxInfo and returns the raw low-level result, which is
        ''' a byte count or an enCommunicationErrors value converted to Integer.
        ''' </summary>
        Protected Function writeIDDataLowLevel(ByVal oCBID As enCBIDData, ByVal aDataWrite As Byte()) As Integer
            Return writeIDDataLowLevel(FirstConnectedControlboxInfo, oCBID, aDataWrite)
        End Function

        ''' <summary>
        ''' Same write applied to every entry of ConnectedControlboxInfoList; see the list overload
        ''' for how results and failures are reported.
        ''' </summary>
        Protected Function writeIDDataLowLevelAllConnectedControlboxList(ByVal oCBID As enCBIDData, ByVal aDataWrite As Byte(), Optional ByVal lstConnectedControlboxInfoWithErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing) As System.Collections.Generic.Dictionary(Of clsConnectedControlboxInfo, Integer)
            Return writeIDDataLowLevel(ConnectedControlboxInfoList, oCBID, aDataWrite, lstConnectedControlboxInfoWithErrors)
        End Function

        ''' <summary>
        ''' Unlike writeIDData, the buffer is passed as given, not copied into a parser-sized array,
        ''' while the length sent to the device is still the parser length for the ID.
        ''' </summary>
        Protected Function writeIDDataLowLevel(ByVal lstConnectedControlboxInfo As System.Collections.Generic.List(Of clsConnectedControlboxInfo), ByVal oCBID As enCBIDData, ByVal aDataWrite As Byte(), Optional ByVal lstConnectedControlboxInfoWithErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing) As System.Collections.Generic.Dictionary(Of clsConnectedControlboxInfo, Integer)
            Dim dictRet As New System.Collections.Generic.Dictionary(Of clsConnectedControlboxInfo, Integer)

            ' The error list is ByVal, so a list supplied by the caller receives the failing
            ' boxes; when omitted, failures go into a local list that is discarded.
            If lstConnectedControlboxInfoWithErrors Is Nothing Then lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim iLength As Integer = writeIDDataLowLevel(oConnectedControlboxInfo, oCBID, aDataWrite)
                ' Dictionary.Add throws on a duplicate key, so the same box appearing twice in the
                ' input list aborts the loop with an exception.
                dictRet.Add(oConnectedControlboxInfo, iLength)

                ' Only negative results count as failures here; a non-negative code that differs
                ' from the expected length still appears only in the returned dictionary.
                If iLength < 0 Then
                    lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
                End If
            Next
            Return dictRet
        End Function

        ''' <summary>
        ''' Runs the write iRetries + 1 times at most: the default of 1 gives two attempts, and any
        ''' negative value is clamped to 0, giving exactly one attempt.
        ''' </summary>
        Private Function writeAndRetryIDDataLowLevel(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oCBID As enCBIDData, ByRef aDataRead As Byte(), ByRef intResult As Integer, _
                                                     Optional ByVal iRetries As Integer = 1, _
                                                     Optional ByRef oErrorCode As ControlBoxXCP.EnumXCPErrorPacketCode = 255) As Boolean
            Dim ret As Boolean = False
            ' intResult is ByRef and ends up holding the result of the last attempt made, so the
            ' caller can inspect it even when False is returned.
            intResult = 0

            If (iRetries < 0) Then
                iRetries = 0
            End If

            Try
                For iRetry As Integer = 0 To iRetries
                    ' oErrorCode is passed through by reference, so after the loop it holds the
                    ' device error code from the attempt that last reported one.
                    intResult = writeIDDataLowLevel(oConnectedControlboxInfo, oCBID, aDataRead, oErrorCode)

                    ' Check results
                    If (intResult = oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID)) Then
                        ' A write counts as successful when the returned count equals the parser
                        ' length for the ID, which ends the retry loop at once.
                        ret = True
                        Exit For
                    Else
                        ' Do not retry if write-access is denied (S3-Data is not writeable).
                        If (oErrorCode = ControlBoxXCP.EnumXCPErrorPacketCode.ERR_XCP_WRITE_ADDRESS_RANGE) Then
                            Exit For
                        End If
                    End If
                Next

            Catch ex As Exception
                ' Any exception during the attempts yields False; intResult keeps the value from
                ' the last attempt that completed.
                ret = False
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' The guards run in a fixed order: a read-only ID is rejected even when no port is open,
        ''' and liveness is checked only after initialization.
        ''' </summary>
        Private Function writeIDDataLowLevel(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oCBID As enCBIDData, ByVal aDataWrite As Byte(), _
                                             Optional ByRef oErrorCode As ControlBoxXCP.EnumXCPErrorPacketCode = 255) As Integer
            Dim iRet As Integer
            Dim oErrorpacket As New ControlBox.SErrorPacket

            If oConnectedControlboxInfo.CBIDInfoParser.getIsReadOnly(oCBID) = True Then
                ' The enum code is returned through the Integer result, so callers must tell error
                ' codes apart from byte counts by comparing with the expected length.
                Return enCommunicationErrors.CB_SET_VARIABLES_NOT_CORRECT
            End If

            If (Me.IsCOMPortOpen = False) Then
                Return enCommunicationErrors.DEVICE_NOT_CONNECTED
            End If

            If oConnectedControlboxInfo.IsInitialized = False Then
                Return enCommunicationErrors.CB_NOT_INITIALIZED
            End If

            If oConnectedControlboxInfo.IsControlboxAlive = False Then
                ' A box marked dead gets one fresh liveness probe before the write is refused, so
                ' a box that has just recovered can still be written.
                checkCBIsAlive(oConnectedControlboxInfo, False, Nothing)
                If oConnectedControlboxInfo.IsControlboxAlive = False Then
                    Return enCommunicationErrors.CB_NOT_RESPONDING
                End If
            End If

            ' The target is always RAM, and the address and length come from the parser for this
            ' ID, not from aDataWrite.
            iRet = oConnectedControlboxInfo.Controlbox.Write(IControlBox.EnumDataLocation.RAM, aDataWrite, oConnectedControlboxInfo.CBIDInfoParser.getAddress(oCBID), oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID), oErrorpacket)

            ' The ByRef error code is overwritten only for results up to 250; for larger results
            ' the caller's value, default 255, stays as it was.
            If iRet <= 250 Then
                oErrorCode = oErrorpacket.ErrorCode
            End If
            Return iRet

        End Function

        ''' <summary>
        ''' Synchronized locks on the handler instance, so these calls are serialized per handler,
        ''' and the nested calls below re-enter the same lock.
        ''' </summary>
        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function getConnectedControlboxVersionInfo(Optional ByRef strConfigVersion As String = "", _
                                                   Optional ByVal bUseImageFileInfo As Boolean = False) As String
            Return getConnectedControlboxVersionInfo(Me.FirstConnectedControlboxInfo, strConfigVersion, bUseImageFileInfo)
        End Function

        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function getConnectedControlboxVersionInfoAllConnectedControlboxList(Optional ByRef strConfigVersion As String = "", _
                                                                             Optional ByVal bUseImageFileInfo As Boolean = False) As System.Collections.Generic.Dictionary(Of clsConnectedControlboxInfo, String)
            ' strConfigVersion is shared by every box in the loop, so on return it holds the
            ' config version string of the last box in the list.
            Return getConnectedControlboxVersionInfo(ConnectedControlboxInfoList, strConfigVersion, bUseImageFileInfo)
        End Function

        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function getConnectedControlboxVersionInfo(lstConnectedControlboxInfo As System.Collections.Generic.List(Of clsConnectedControlboxInfo), _
                                                   Optional ByRef strConfigVersion As String = "", _
                                                   Optional ByVal bUseImageFileInfo As Boolean = False) As System.Collections.Generic.Dictionary(Of clsConnectedControlboxInfo, String)
            Dim dictRet As New Dictionary(Of clsConnectedControlboxInfo, String)
            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim strItem As String = getConnectedControlboxVersionInfo(oConnectedControlboxInfo, strConfigVersion, bUseImageFileInfo)
                ' Dictionary.Add throws if the same box appears twice in the input list.
                dictRet.Add(oConnectedControlboxInfo, strItem)
            Next
            Return dictRet
        End Function

        ''' <summary>
        ''' Every return path also sets strConfigVersion from the box's config version display
        ''' string, using the same format.
        ''' </summary>
        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function getConnectedControlboxVersionInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                   Optional ByRef strConfigVersion As String = "", _
                                                   Optional ByVal bUseImageFileInfo As Boolean = False) As String
            Dim sRet As String = ""

            ' Cached ControlboxName available?
            If oConnectedControlboxInfo.HasDisplayedControlboxName = True Then
                ' When a cached display name exists, no session or type lookup happens;
                ' HSTOUCH_DIN devices additionally get their Bluetooth and WiFi firmware versions
                ' appended with three components each.
                strConfigVersion = oConnectedControlboxInfo.getConfigVersionDisplayString("Config-Rev. {0}")
                If (oConnectedControlboxInfo.DeviceType = Garrovik.Communication.Communication.EnumDevice.HSTOUCH_DIN) Then
                    Return (oConnectedControlboxInfo.CBShortInfoDisplayString & String.Format(" (BT: {0} WI: {1})", oConnectedControlboxInfo.BLEFirmwareVersion.ToString(3), oConnectedControlboxInfo.WIFIFirmwareVersion.ToString(3)))
                Else
                    Return (oConnectedControlboxInfo.CBShortInfoDisplayString)
                End If
            End If

            ' Create Image-based or DB-based display
            Dim oControlbox As clsControlbox = Me.SessionData.getControlbox
            ' The type is checked without dongle. On a mismatch or without a session controlbox, a
            ' controlbox matching the connected device type replaces the session one.
            Dim iCorrectResult As Integer = Me.isCorrectControlboxSetForCBComm(oConnectedControlboxInfo, bUseImageFileInfo, False)
            ' The session controlbox is replaced when the type check fails or there is none, but
            ' the replacement is used only for this call and is not written back to the session.
            If iCorrectResult <> enCommunicationErrors.NONE OrElse oControlbox Is Nothing Then
                ' If no controlbox exists for the connected device type, the method returns the
                ' same short display string as the cached path.
                Dim controlbox As clsControlbox = Me.SessionData.getControlbox(oConnectedControlboxInfo.DeviceType, False)

                If (controlbox Is Nothing) Then
                    strConfigVersion = oConnectedControlboxInfo.getConfigVersionDisplayString("Config-Rev. {0}")
                    If (oConnectedControlboxInfo.DeviceType = Garrovik.Communication.Communication.EnumDevice.HSTOUCH_DIN) Then
                        Return (oConnectedControlboxInfo.CBShortInfoDisplayString & String.Format(" (BT: {0} WI: {1})", oConnectedControlboxInfo.BLEFirmwareVersion.ToString(3), oConnectedControlboxInfo.WIFIFirmwareVersion.ToString(3)))  ' e.g. Bluetooth: 1.1.0
                    Else
                        Return (oConnectedControlboxInfo.CBShortInfoDisplayString)
                    End If
                Else
                    oControlbox = controlbox
                End If
            End If

            ' CustomInfo receives the branding resolved from the box's Branding value, so boxes of
            ' one type but different brandings can produce different text.
            sRet = oControlbox.CustomInfo(Me.SessionData.getBranding(oConnectedControlboxInfo.Branding))

            ' A custom text of only whitespace counts as empty; for example, "Alpha" becomes
            ' "Alpha " followed by the firmware revision string, while "  " falls back to
            ' CBShortInfoDisplayString.
            If sRet.Trim <> "" Then
                sRet = sRet & " " & oConnectedControlboxInfo.FirmwareRevisionString
            Else
                sRet = oConnectedControlboxInfo.CBShortInfoDisplayString
            End If

            strConfigVersion = oConnectedControlboxInfo.getConfigVersionDisplayString("Config-Rev. {0}")

            Return sRet
        End Function

        ''' <summary>
        ''' The sCB and sCompare arguments are passed on to the single-box overload, which receives
        ''' them ByVal.
        ''' </summary>
        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function isCorrectControlboxSetForCBComm(ByVal bUseImageFileInfo As Boolean, ByVal bDongle As Boolean, Optional ByVal sCB As String = "", Optional ByVal sCompare As String = "", Optional ByVal bCheckHSTouch As Boolean = False) As enCommunicationErrors
            Return isCorrectControlboxSetForCBComm(FirstConnectedControlboxInfo, bUseImageFileInfo, bDongle, sCB, sCompare, bCheckHSTouch)
        End Function

        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function isCorrectControlboxSetForCBCommAllConnectedControlboxList(ByVal bUseImageFileInfo As Boolean, ByVal bDongle As Boolean, Optional ByRef lstConnectedControlboxInfoWithoutErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstConnectedControlboxInfoWithErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            ' The list overload always replaces both ByRef lists with new ones, so a caller's
            ' existing lists are never appended to.
            Return isCorrectControlboxSetForCBComm(ConnectedControlboxInfoList, bUseImageFileInfo, bDongle, lstConnectedControlboxInfoWithoutErrors, lstConnectedControlboxInfoWithErrors)
        End Function

        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function isCorrectControlboxSetForCBComm(lstConnectedControlboxInfo As System.Collections.Generic.List(Of clsConnectedControlboxInfo), ByVal bUseImageFileInfo As Boolean, ByVal bDongle As Boolean, Optional ByRef lstConnectedControlboxInfoWithoutErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstConnectedControlboxInfoWithErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Dim ret As enCommunicationErrors = 0

            lstConnectedControlboxInfoWithoutErrors = New List(Of clsConnectedControlboxInfo)
            lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)

            ' An empty list is a type mismatch rather than a vacuous success, so callers cannot
            ' pass the check while no box is connected.
            If lstConnectedControlboxInfo.Count = 0 Then
                Return enCommunicationErrors.CB_TYPE_NOT_CORRECT
            End If


            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim ret2 As enCommunicationErrors = isCorrectControlboxSetForCBComm(oConnectedControlboxInfo, bUseImageFileInfo, bDongle)
                If (ret2 <> enCommunicationErrors.NONE) Then
                    ' When several boxes fail, the returned code is the one from the last failing
                    ' box; the per-box outcome is available only as membership in the two lists.
                    ret = ret2
                    lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
                Else
                    lstConnectedControlboxInfoWithoutErrors.Add(oConnectedControlboxInfo)
                End If
            Next


            Return ret
        End Function

        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Private Function isCorrectControlboxSetForCBComm(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bUseImageFileInfo As Boolean, ByVal bDongle As Boolean, Optional ByVal sCB As String = "", Optional ByVal sCompare As String = "", Optional ByVal bCheckHSTouch As Boolean = False) As enCommunicationErrors
            Dim ret As enCommunicationErrors = enCommunicationErrors.NONE
            Dim sDeviceType As Garrovik.Communication.Communication.EnumDevice = -1

            ' Without a session controlbox, the expected type is always taken from the image
            ' parameter file.
            If Me.SessionData.getControlbox Is Nothing Then bUseImageFileInfo = True

            ' The expected type has three sources: HSTOUCH_DIN when bCheckHSTouch is set,
            ' otherwise the parameter file type in image mode, otherwise the session controlbox
            ' type. This runs before the Try, so a failure here reaches the caller as an
            ' exception.
            If bCheckHSTouch = True Then sDeviceType = Garrovik.Communication.Communication.EnumDevice.HSTOUCH_DIN Else If bUseImageFileInfo = True Then sDeviceType = Me.XmlZipFileHandler.ParameterFile.ControlboxTypeEn Else sDeviceType = Me.SessionData.getControlbox.DeviceTypeEn

            Try
                If bDongle = False Then
                    sCB = sDeviceType.ToString
                    sCompare = oConnectedControlboxInfo.DeviceType.ToString
                    If sDeviceType <> oConnectedControlboxInfo.DeviceType Then  ' Vergleich mit Connected gerät. Bei newFW ist aber kein Connected, soll aber dennoch nur das File einchecken, welches an der HW angesteckt ist
                        ret = enCommunicationErrors.CB_TYPE_NOT_CORRECT
                    End If
                Else
                    ' In dongle mode the expected type is compared with the dongle's type instead
                    ' of the controlbox's, and a dongle whose format is not VALID always fails the
                    ' type check.
                    If oConnectedControlboxInfo.ConnectedDongle.DongleFomat = enDongleFormat.VALID Then
                        sCB = sDeviceType.ToString
                        sCompare = oConnectedControlboxInfo.ConnectedDongle.DeviceType.ToString
                        If sDeviceType <> oConnectedControlboxInfo.ConnectedDongle.DeviceType Then
                            ret = enCommunicationErrors.CB_TYPE_NOT_CORRECT
                        End If
                    Else
                        ret = enCommunicationErrors.CB_TYPE_NOT_CORRECT
                    End If
                End If

            Catch ex As Exception
                ' Any exception, for example while reading the dongle data, is reported as a type
                ' mismatch and not rethrown.
                ret = enCommunicationErrors.CB_TYPE_NOT_CORRECT
            End Try

            Return ret
        End Function

        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function isCorrectFWRevisionSetForCBComm(ByVal bUseImageFileRev As Boolean, ByVal bDongle As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByVal sCB As String = "", Optional ByVal sCompare As String = "") As enCommunicationErrors
            Return isCorrectFWRevisionSetForCBComm(Me.FirstConnectedControlboxInfo, bUseImageFileRev, bDongle, bDownwardCompatibilityOnly, sCB, sCompare)
        End Function

        ''' <summary>
        ''' Runs the same check over ConnectedControlboxInfoList and flattens the per-box error
        ''' dictionary into a plain list, discarding the individual codes.
        ''' </summary>
        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function isCorrectFWRevisionSetForCBCommAllConnectedControlboxListAlt(ByVal bUseImageFileRev As Boolean, ByVal bDongle As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByRef lstConnectedControlboxInfoWithoutErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstConnectedControlboxInfoWithErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Dim dictConnectedControlboxInfoWithErrors As System.Collections.Generic.Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = New Generic.Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            Dim enErg As enCommunicationErrors = isCorrectFWRevisionSetForCBComm(ConnectedControlboxInfoList, bUseImageFileRev, bDongle, bDownwardCompatibilityOnly, lstConnectedControlboxInfoWithoutErrors, dictConnectedControlboxInfoWithErrors)
            lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
            For Each kvp As KeyValuePair(Of clsConnectedControlboxInfo, enCommunicationErrors) In dictConnectedControlboxInfoWithErrors
                lstConnectedControlboxInfoWithErrors.Add(kvp.Key)
            Next
            Return enErg
        End Function

        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function isCorrectFWRevisionSetForCBCommAllConnectedControlboxList(ByVal bUseImageFileRev As Boolean, ByVal bDongle As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByRef lstConnectedControlboxInfoWithoutErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef dictConnectedControlboxInfoWithErrors As System.Collections.Generic.Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Keeps the per-box error codes in the dictionary, for callers that need to know why
            ' each box failed.
            Return isCorrectFWRevisionSetForCBComm(ConnectedControlboxInfoList, bUseImageFileRev, bDongle, bDownwardCompatibilityOnly, lstConnectedControlboxInfoWithoutErrors, dictConnectedControlboxInfoWithErrors)
        End Function

        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function isCorrectFWRevisionSetForCBComm(lstConnectedControlboxInfo As System.Collections.Generic.List(Of clsConnectedControlboxInfo), ByVal bUseImageFileRev As Boolean, ByVal bDongle As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByRef lstConnectedControlboxInfoWithoutErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstConnectedControlboxInfoWithErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
            Dim dictConnectedControlboxInfoWithErrors As System.Collections.Generic.Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = New Generic.Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' Passing a Dictionary binds this call to the dictionary overload, which does the real
            ' loop; the keys are then copied into a new list in the dictionary's enumeration
            ' order.
            Dim enErg As enCommunicationErrors = isCorrectFWRevisionSetForCBComm(lstConnectedControlboxInfo, bUseImageFileRev, bDongle, bDownwardCompatibilityOnly, lstConnectedControlboxInfoWithoutErrors, dictConnectedControlboxInfoWithErrors)
            lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
            For Each kvp As KeyValuePair(Of clsConnectedControlboxInfo, enCommunicationErrors) In dictConnectedControlboxInfoWithErrors
                lstConnectedControlboxInfoWithErrors.Add(kvp.Key)
            Next
            Return enErg
        End Function

        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Function isCorrectFWRevisionSetForCBComm(lstConnectedControlboxInfo As System.Collections.Generic.List(Of clsConnectedControlboxInfo), ByVal bUseImageFileRev As Boolean, ByVal bDongle As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByRef lstConnectedControlboxInfoWithoutErrors As System.Collections.Generic.List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef dictConnectedControlboxInfoWithErrors As System.Collections.Generic.Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing _
                                         ) As enCommunicationErrors
            Dim ret As enCommunicationErrors = 0

            ' Both ByRef outputs are always replaced with new instances, so a caller's existing
            ' collections are never appended to.
            lstConnectedControlboxInfoWithoutErrors = New List(Of clsConnectedControlboxInfo)
            dictConnectedControlboxInfoWithErrors = New Generic.Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            If lstConnectedControlboxInfo.Count = 0 Then
                ' An empty box list fails with CONFIG_VERSION_NOT_CORRECT, so an empty connection
                ' list never passes as a revision match.
                Return enCommunicationErrors.CONFIG_VERSION_NOT_CORRECT
            End If

            For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim ret2 As enCommunicationErrors = isCorrectFWRevisionSetForCBComm(oConnectedControlboxInfo, bUseImageFileRev, bDongle, bDownwardCompatibilityOnly)
                If (ret2 <> enCommunicationErrors.NONE) Then
                    ' The returned code is the one from the last failing box, while the dictionary
                    ' keeps each failing box's own code.
                    ret = ret2
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, ret2)
                Else
                    lstConnectedControlboxInfoWithoutErrors.Add(oConnectedControlboxInfo)
                End If
            Next

            Return ret
        End Function

        ''' <summary>
        ''' Works in two stages: it first picks the reference revision from the image file or the
        ''' library, applying interlock major/minor rules, and then compares strings with the box or
        ''' its dongle only if the first stage passed. The first stage is outside the Try, so
        ''' exceptions there propagate.
        ''' </summary>
        <MethodImplAttribute(MethodImplOptions.Synchronized)> _
        Private Function isCorrectFWRevisionSetForCBComm(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bUseImageFileRev As Boolean, ByVal bDongle As Boolean, ByVal bDownwardCompatibilityOnly As Boolean, Optional ByVal sCB As String = "", Optional ByVal sCompare As String = "") As enCommunicationErrors
            Dim ret As enCommunicationErrors = enCommunicationErrors.NONE
            Dim sConfigVersion As String = ""
            Dim firmware As clsFirmware
            ' 0. bUseImageFileRev Manipulation: if no firmware Object is present (new FW) then bUseImageFileRev = TRUE
            ' This approach is used to grep the current firmware object: 
            ' SWF and Img: bUseImageFileRev = TRUE --> justdevelopers cannot check in a FW until ImgId=Null
            ' New: gives the possibility to -after clicking "Grep from HW" (ConfigVersion!) - check in newFW-data into DB (without ImgId)

            ' 1. case newFW
            If Me.SessionData.getFirmware Is Nothing Then bUseImageFileRev = True

            ' Image mode compares against the parameter file; the interlock class is checked by
            ' version numbers, and every other class gets the file's Revision string for the later
            ' comparison.
            If bUseImageFileRev = True Then
                ' Mit initialisertem Control arbeiten
                If oConnectedControlboxInfo.DeviceClassType = Garrovik.Communication.Communication.EnumDeviceClass.CB_INTERLOCK Then
                    sCB = oConnectedControlboxInfo.ComparableFormattedConfigRevision
                    sCompare = Me.XmlZipFileHandler.ParameterFile.FWInterlockBaseConfigVersion

                    ' Interlock boxes must share the major version of the parameter file's
                    ' interlock base config version; for example, box 3.4 against base 4.0 fails
                    ' at once.
                    If (oConnectedControlboxInfo.ConfigVersion.Major <> Me.XmlZipFileHandler.ParameterFile.FWInterlockBaseConfigVersionAsVersion.Major) Then
                        ret = enCommunicationErrors.CONFIG_VERSION_NOT_CORRECT

                    ElseIf (bDownwardCompatibilityOnly = True) Then
                        ' Im ImageMode müsste case_interlock_active angegeben sein und FWInterlockActive.Minor < ParameterFile.FWInterlockActiveMinor
                        If (oConnectedControlboxInfo.ConfigVersion.Minor > Me.XmlZipFileHandler.ParameterFile.FWInterlockActiveConfigVersionAsVersion.Minor) Then
                            ret = enCommunicationErrors.CONFIG_VERSION_NOT_CORRECT
                        End If
                    Else
                        sConfigVersion = Me.XmlZipFileHandler.ParameterFile.Revision
                    End If
                Else
                    sConfigVersion = Me.XmlZipFileHandler.ParameterFile.Revision
                End If
            Else
                ' Bibliothek konsultieren
                If oConnectedControlboxInfo.DeviceClassType = Garrovik.Communication.Communication.EnumDeviceClass.CB_INTERLOCK Then


                    ' The library lookup first tries the firmware matching the box's config
                    ' version and otherwise falls back to the session firmware, which was not
                    ' Nothing at the check above, since a missing one forces image mode.
                    firmware = Me.SessionData.getFirmware(oConnectedControlboxInfo.ConfigVersionString, True)
                    If (firmware Is Nothing) Then
                        firmware = Me.SessionData.getFirmware
                    End If
                    ' The comparison uses the firmware's FWInterlockBase entry, not the firmware
                    ' itself, with the same major-equal and downward minor rules as image mode.
                    firmware = firmware.FWInterlockBase
                    sCB = oConnectedControlboxInfo.ComparableFormattedConfigRevision
                    sCompare = firmware.Revision
                    If oConnectedControlboxInfo.ConfigVersion.Major <> firmware.RevisionVersion.Major Then
                        ret = enCommunicationErrors.CONFIG_VERSION_NOT_CORRECT
                    ElseIf (bDownwardCompatibilityOnly = True) Then
                        ' Im Library-Mode müsste case_interlock_active_base (oConnectedControlboxInfo.DeviceClassType) angegeben sein und FWInterlockBase.Minor <= Firmware.Minor
                        If oConnectedControlboxInfo.ConfigVersion.Minor > firmware.RevisionVersion.Minor Then
                            ret = enCommunicationErrors.CONFIG_VERSION_NOT_CORRECT
                        End If
                    Else
                        sConfigVersion = firmware.Revision
                    End If
                Else
                    ' Non-interlock boxes in library mode are compared with the session firmware's
                    ' own revision string.
                    sConfigVersion = Me.SessionData.getFirmware.Revision
                End If
            End If

            If ret = enCommunicationErrors.NONE Then
                Try

                    If bDongle = False Then
                        sCB = oConnectedControlboxInfo.ComparableFormattedConfigRevision
                        sCompare = sConfigVersion

                        ' Prüfung nur bei aneinanderhängenden Versionen vornehmen
                        If oConnectedControlboxInfo.DeviceClassType <> Garrovik.Communication.Communication.EnumDeviceClass.CB_INTERLOCK AndAlso String.Equals(sConfigVersion, oConnectedControlboxInfo.ComparableFormattedConfigRevision) = False Then
                            ret = enCommunicationErrors.CONFIG_VERSION_NOT_CORRECT
                        End If
                    Else
                        ' In dongle mode the dongle's formatted firmware revision must equal the
                        ' reference string exactly, also for interlock boxes.
                        If oConnectedControlboxInfo.ConnectedDongle.DongleFomat = enDongleFormat.VALID Then
                            sCB = oConnectedControlboxInfo.ConnectedDongle.ComparableFormattedFWRevision
                            sCompare = sConfigVersion
                            If String.Equals(sConfigVersion, oConnectedControlboxInfo.ConnectedDongle.ComparableFormattedFWRevision) = False Then
                                ret = enCommunicationErrors.CONFIG_VERSION_NOT_CORRECT
                            End If
                        Else
                            ' A dongle whose format is not VALID is accepted here, unlike the type
                            ' check, where an invalid dongle always fails.
                            ret = enCommunicationErrors.NONE
                        End If
                    End If

                Catch ex As Exception
                    ' An exception during the comparison, for example while reading dongle data,
                    ' is reported as NONE_CORRECT_CB_PARAMETER rather than as a version mismatch.
                    ret = enCommunicationErrors.NONE_CORRECT_CB_PARAMETER
                End Try
            End If

            Return ret
        End Function

        Function getComparableFormattedFWRevision(ByVal bDongle As Boolean) As String
            Return getComparableFormattedFWRevision(Me.FirstConnectedControlboxInfo, bDongle)
        End Function

        ''' <summary>
        ''' Returns the same revision string the revision check compares in the chosen mode: the
        ''' box's formatted config revision, or the dongle's formatted firmware revision when
        ''' bDongle is set.
        ''' </summary>
        Function getComparableFormattedFWRevision(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bDongle As Boolean) As String
            If bDongle = False Then
                Return oConnectedControlboxInfo.ComparableFormattedConfigRevision
            Else
                Return oConnectedControlboxInfo.ConnectedDongle.ComparableFormattedFWRevision
            End If
        End Function

        Function getConnectedDeviceType(ByVal bDongle As Boolean) As Garrovik.Communication.Communication.EnumDevice
            Return getConnectedDeviceType(Me.FirstConnectedControlboxInfo, bDongle)
        End Function

        ''' <summary>
        ''' Selects the device type the type check compares in the chosen mode: the box's own type,
        ''' or the dongle's type when bDongle is set.
        ''' </summary>
        Function getConnectedDeviceType(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bDongle As Boolean) As Garrovik.Communication.Communication.EnumDevice
            If bDongle = False Then
                Return oConnectedControlboxInfo.DeviceType
            Else
                Return oConnectedControlboxInfo.ConnectedDongle.DeviceType
            End If
        End Function

        ''' <summary>
        ''' Reads the device class of FirstConnectedControlboxInfo, the value that decides whether
        ''' the interlock version rules apply.
        ''' </summary>
        Function getConnectedControlboxDeviceClassType() As Garrovik.Communication.Communication.EnumDeviceClass
            Return getConnectedControlboxDeviceClassType(Me.FirstConnectedControlboxInfo)
        End Function

        Function getConnectedControlboxDeviceClassType(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Garrovik.Communication.Communication.EnumDeviceClass
            Return oConnectedControlboxInfo.DeviceClassType
        End Function

    End Class
End Namespace
