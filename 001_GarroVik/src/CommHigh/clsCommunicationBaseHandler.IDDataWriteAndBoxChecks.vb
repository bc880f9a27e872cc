' Reads and writes ID data on connected control boxes, and runs device and firmware checks either
' on the first connected box or across a list of boxes. The low-level read and write both gate on
' an open COM port, an initialised box and a live box, probing liveness once through
' checkCBIsAlive. They then take lengths (and, for writes, the address) from the box's
' CBIDInfoParser and call that box's Controlbox. writeIDData pads the caller's bytes into a buffer
' of the parser's size before the low-level write, and writeAndRetryIDDataLowLevel repeats the
' low-level write. The *AllConnectedControlboxList variants loop over a box list, defaulting to
' ConnectedControlboxInfoList, and report the last failure plus per-box results. Members marked
' MethodImplOptions.Synchronized hold this handler's instance lock while they run.
Option Explicit On

Imports GarroVik.Communication
Imports GarroVik.CBCommunicationDataElement
Imports System.Runtime.CompilerServices
Imports GarroVik.Communication.CommunicationHelper
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports UserControls
Imports Tools


Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler
    Implements IDisposable


#Region "Declarations"

#Region "Fields"

#End Region

#Region "Properties"

#Region "Not impl. Public Properties"


#End Region

#Region "Overridable Public Properties"

#End Region

#Region "Overridable Protected Properties"

#End Region

#Region "Not Overridable Public Properties"



#End Region

#Region "Not Overridable Protected Properties"

#End Region

#End Region

#Region "Functions"

#Region "Not impl. Public Functions"

#End Region

#Region "Overridable Public Functions"

#End Region

#Region "Overridable Protected Functions"

#End Region

#Region "Not Overridable Public Functions"


#End Region

#Region "Not Overridable Protected Functions"

#End Region

#End Region

#End Region


#Region "New"

#End Region

#Region "Methods"

#Region "Not impl. Public Methods"

#End Region

#Region "Overridable Public Methods"

#End Region

#Region "Overridable Protected Methods"

#End Region

#Region "Not Overridable Public Methods"


#End Region

#Region "Not Overridable Protected Methods"

#End Region

#End Region

#Region "Events"

#Region "public Events"

#End Region

#End Region

#Region "Event Handling"

#Region "not implemented Handles"

#End Region

#End Region

#Region "Not Impl. Interface Implementations"

#End Region

#Region "Impl. or Overriden Interface Implementations"

#Region "Not overridable Interface Implementations"

#Region "IDisposable Interface Implementation"

#End Region

#End Region

#End Region

#Region "Classes"

#End Region

    ''' <summary> Method to call the OMessageconfig read method via the current parameterkind, device and devicetype </summary>
    ''' <param name="iResult">        </param>
    ''' <param name="aDataRead">      </param>
    ''' <param name="oErrorCode"></param>
    ''' <remarks></remarks>
    Private Function readIDDataLowLevel(oConnectedControlboxInfo As clsConnectedControlboxInfo, oCBID As ECBIDData, ByRef aDataRead() As Byte,
                                   ByRef iResult As Integer,
                                   _
                                       Optional ByRef oErrorCode As ControlBoxXCP.EXCPErrorPacketCode =
                                       ControlBoxXCP.EXCPErrorPacketCode.NOT_SET) As _
        SCommunicationError
        ' Starts as SUCCESS so that the value returned at the end is whatever ReadID produced;
        ' every early exit below returns its own fresh error instead.
        Dim oCommunicationError As _
                New SCommunicationError(ECommunicationError.SUCCESS)
        Dim oPacketInfo As New SPacketInfo
        Dim iLength, iOffset As Integer

        ' Preconditions are checked in the order port, initialisation, liveness, and the first one
        ' that fails sets iResult to -1 and returns its matching ECommunicationError, so a closed
        ' port is reported even if the box is also uninitialised.
        If Not IsCOMPortOpen Then
            iResult = -1
            Return New SCommunicationError(ECommunicationError.DEVICE_NOT_OPEN)
        ElseIf Not oConnectedControlboxInfo.IsControlboxInitialized Then
            iResult = -1
            Return New SCommunicationError(ECommunicationError.CB_NOT_YET_INITIALIZED)
        End If

        ' A box not marked alive gets one liveness probe with multicast paused so the traffic goes
        ' to this box only; the earlier PauseMulticastCommunication value is restored in Finally,
        ' so a caller that had already paused multicast keeps it paused and an exception in the
        ' probe cannot leave the flag changed.
        If Not oConnectedControlboxInfo.IsControlboxAlive Then
            'enable only to me
            Dim bTmp As Boolean = CommunicationHelper.CBCommunicationObject.PauseMulticastCommunication
            Try
                CommunicationHelper.CBCommunicationObject.PauseMulticastCommunication = True
                checkCBIsAlive(oConnectedControlboxInfo, False, Nothing)
            Finally
                CommunicationHelper.CBCommunicationObject.PauseMulticastCommunication = bTmp
            End Try

            ' The flag is read again after the probe; if it is still False the read is abandoned
            ' with DEVICE_IS_NOT_ALIVE before any data request is sent.
            If Not oConnectedControlboxInfo.IsControlboxAlive Then
                iResult = -1
                Return New SCommunicationError(ECommunicationError.DEVICE_IS_NOT_ALIVE)
            End If
        End If

        Try
            ' The length comes from this box's parser for this ID and this box's device type, so
            ' the same ID can have different sizes on different device types.
            With oConnectedControlboxInfo.CBIDInfoParser
                iLength = .getLength(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType, False)
                iOffset = .getLength(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType, False) 'due to problems with set data points value
            End With

            'due to problems with set data points value
            If aDataRead IsNot Nothing AndAlso aDataRead.Length <> iLength Then
                ' ReDim without Preserve discards the caller's contents and leaves exactly iLength
                ' bytes, e.g. an 8-byte array for a 12-byte ID becomes 12 zero bytes; only an
                ' already allocated buffer is resized, a Nothing buffer goes to ReadID unchanged.
                ReDim aDataRead(iLength - 1)
            End If

            ' ReadID fills aDataRead, which is ByRef all the way back to the caller, so this is
            ' how the caller receives the bytes.
            oCommunicationError = oConnectedControlboxInfo.Controlbox.ReadID(aDataRead, oCBID, iLength, iOffset)

            ' Packet info is only copied when present; otherwise the check below reads a
            ' default-constructed SPacketInfo.
            If oCommunicationError.HasInternalPacketInfo Then
                oPacketInfo = oCommunicationError.InternalPacketInfo
            End If

            Try
                ' Only an XCP answer that is itself an error packet updates oErrorCode, converting
                ' the packet's error code to a byte and storing it as EXCPErrorPacketCode; in
                ' every other case the caller's value, NOT_SET by default, stays, and a failed
                ' conversion is swallowed by the inner Try.
                If oCommunicationError.ErrorCode = ECommunicationError.CB_XCP_ANSWER_ERROR AndAlso oPacketInfo.IsErrorPacket Then
                    oErrorCode = Convert.ToByte(oPacketInfo.ErrorCode)
                End If

            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' An exception from the parser, the resize or ReadID becomes EXCEPTION_THROWN carrying
            ' the exception, with iResult -1, instead of propagating.
            iResult = -1
            Return New SCommunicationError(ECommunicationError.EXCEPTION_THROWN, ex)
        End Try

        ' iResult is -1 for any error, otherwise the count of affected bytes or elements reported
        ' by the box, which callers can compare with the parser length to spot short reads.
        If oCommunicationError.IsError Then
            iResult = -1
        Else
            iResult = oCommunicationError.AffectedDataBytesOrElements
        End If

        Return oCommunicationError
    End Function

    ''' <summary> Method to write data of the oCurrentParameterKind device-specific location valid for all connected ControlBoxes with the <B>OMessageConfig</B> block </summary>
    ''' <param name="oCBID">                           </param>
    ''' <param name="aDataWrite">                      </param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">If any error occurs, it holds the SN and the corresponding error code of the ControlboxInfo object</param>
    ''' <returns>error code of type enCommunicationErrors, Nothing if everything is fine</returns>
    ''' <remarks></remarks>
    Protected Function writeIDDataAllConnectedControlboxList(oCBID As ECBIDData, aDataWrite() As Byte,
                                                         Optional ByRef dictConnectedControlboxInfoWithErrors As _
                                                             Dictionary(Of clsConnectedControlboxInfo,
                                                                 enCommunicationErrors) = Nothing,
                                                         Optional lstConnectedControlboxInfo As List(Of _
                                                             clsConnectedControlboxInfo) = Nothing) _
        As enCommunicationErrors

        ' Without an explicit list every box in ConnectedControlboxInfoList is written.
        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        Dim oErrorCode As enCommunicationErrors = enCommunicationErrors.OK
        ' The out dictionary is always replaced with a new one, so anything the caller passed in
        ' is dropped and a run with no failures leaves it empty.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, _
                                                                enCommunicationErrors)


        ' Boxes are written one after another; a failure on one box does not stop the rest.
        For Each oItem In lstConnectedControlboxInfo

            Dim oErrorTmp As enCommunicationErrors = writeIDData(oItem, oCBID, aDataWrite)

            If Not oErrorTmp = enCommunicationErrors.OK Then
                ' The return value is the last failure in list order: with three boxes where the
                ' second fails with CB_WRITE_ERROR and the third with CB_INVALID_DATA_LENGTH,
                ' CB_INVALID_DATA_LENGTH is returned and both failing boxes are in the dictionary.
                oErrorCode = oErrorTmp
                ' Dictionary.Add throws ArgumentException if the same box object occurs twice in
                ' the list and fails both times.
                dictConnectedControlboxInfoWithErrors.Add(oItem, oErrorTmp)
            End If
        Next

        Return oErrorCode
    End Function

    ''' <summary> Method to write the data of the oCurrentParameterKind device over device-specific location addresses </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <param name="oCBID">                  </param>
    ''' <param name="aDataWrite">     </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function writeIDData(oConnectedControlboxInfo As clsConnectedControlboxInfo, oCBID As ECBIDData,
                                   aDataWrite() As Byte) _
        As enCommunicationErrors

        Dim oErrorCode As enCommunicationErrors = enCommunicationErrors.OK

        Dim iWrittenBytes As Integer = 0

        ' iLength is the byte count a successful write must report back; it comes from the
        ' parser's result-code length for this ID, not from aDataWrite.Length.
        Dim iLength As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType)

        ' The parser supplies a buffer of the full size for this ID and device type; the caller's
        ' bytes are laid over its start, so shorter input keeps the parser-created content in the
        ' tail.
        Dim data() As Byte = _
            oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(oCBID, _
                                                                                          oConnectedControlboxInfo.Controlbox.DeviceType)

        'check data bounds
        If data.Length < aDataWrite.Length Then
            ' Input longer than the parser buffer is rejected before anything is sent; aDataWrite
            ' must not be Nothing, since its Length is read here outside the Try.
            Return enCommunicationErrors.CB_INVALID_DATA_LENGTH
        End If

        Try
            ' Example: a 16-byte buffer and 10 input bytes give bytes 0 to 9 from the caller and
            ' bytes 10 to 15 as created by the parser, and the whole 16-byte buffer is handed to
            ' the low-level write.
            Array.Copy(aDataWrite, 0, data, 0, aDataWrite.Length)
            iWrittenBytes = writeIDDataLowLevel(oConnectedControlboxInfo, oCBID, data)

        Catch ex As Exception
            ' An exception counts as -1 and is then handled like any other negative result.
            iWrittenBytes = -1
        End Try

        ' The distinct negative codes of writeIDDataLowLevel (-1 to -5) are not passed on: any
        ' written count other than iLength, a short write included, gives CB_WRITE_ERROR.
        If Not iWrittenBytes = iLength Then
            oErrorCode = _
                enCommunicationErrors.CB_WRITE_ERROR
        Else
            oErrorCode = _
                enCommunicationErrors.OK
        End If
        Return oErrorCode
    End Function

    ''' <summary>    </summary>
    ''' <param name="oCBID">                                  </param>
    ''' <param name="aDataWrite">                             </param>
    ''' <param name="lstConnectedControlboxInfoWithErrors">   </param>
    ''' <param name="lstConnectedControlboxInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function writeIDDataLowLevelAllConnectedControlboxList(oCBID As ECBIDData, aDataWrite() As Byte,
                                                                     Optional lstConnectedControlboxInfoWithErrors _
                                                                         As List(Of clsConnectedControlboxInfo) = Nothing,
                                                                     Optional lstConnectedControlboxInfo As List(Of _
                                                                         clsConnectedControlboxInfo) = Nothing) _
        As Dictionary(Of clsConnectedControlboxInfo, Integer)

        ' Defaults to every connected box, as in the other list methods.
        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        Dim dictConnectedControlboxInfoWithResult As New Dictionary(Of clsConnectedControlboxInfo, _
                                                                      Integer)
        ' The error list is ByVal, so a list created here is never seen by the caller; failures
        ' reach the caller only through a list it supplies, which is appended to without being
        ' cleared first.
        If lstConnectedControlboxInfoWithErrors Is Nothing Then
            lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
        End If


        For Each oItem In lstConnectedControlboxInfo

            ' Unlike writeIDData, the caller's bytes go straight to the low-level write, with no
            ' padding to the parser size and no length check.
            Dim iResultTmp As Integer = _
                writeIDDataLowLevel(oItem, oCBID, aDataWrite)

            ' Every box gets an entry with its raw result, a byte count on success or one of the
            ' negative codes of writeIDDataLowLevel; Add throws if a box occurs twice in the list.
            dictConnectedControlboxInfoWithResult.Add(oItem, iResultTmp)
            ' Only negative results count as errors here; a short but non-negative count is not
            ' added to the error list.
            If iResultTmp < 0 Then
                lstConnectedControlboxInfoWithErrors.Add(oItem)
            End If
        Next

        Return dictConnectedControlboxInfoWithResult
    End Function

    ''' <summary>    </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <param name="oCBID">            </param>
    ''' <param name="aDataRead">    </param>
    ''' <param name="intResult">       </param>
    ''' <param name="iRetries">     </param>
    ''' <param name="oErrorCode">   </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function writeAndRetryIDDataLowLevel(oConnectedControlboxInfo As clsConnectedControlboxInfo, oCBID As ECBIDData, ByRef aDataRead() As Byte, ByRef intResult As Integer, Optional ByVal iRetries As Integer = 1, Optional ByRef oErrorCode As ControlBoxXCP.EXCPErrorPacketCode = ControlBoxXCP.EXCPErrorPacketCode.NOT_SET) As Boolean
        Dim bRet As Boolean = False
        intResult = 0

        ' A negative retry count is clamped to 0; the loop runs iRetries + 1 times, so the default
        ' of 1 allows at most two attempts.
        If iRetries < 0 Then iRetries = 0

        Try

            For iLoop As Integer = 0 To iRetries
                intResult = writeIDDataLowLevel(oConnectedControlboxInfo, oCBID, aDataRead, oErrorCode)

                ' Success means the box reported exactly the parser's full length for this ID; any
                ' other count, a negative error code included, leads to another attempt.
                If intResult = oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType, False) Then
                    bRet = True
                    Exit For
                ElseIf oErrorCode = ControlBoxXCP.EXCPErrorPacketCode.WRITE_ACCESS_DENIED_READONLY Then
                    ' A read-only refusal from the box ends the loop at once, since repeating
                    ' cannot succeed; oErrorCode is not reset between attempts, so the value
                    ' checked can be one set by an earlier attempt.
                    Exit For
                End If
            Next

        Catch ex As Exception
            ' intResult keeps the result of the last attempt made, while an exception simply
            ' reports False.
            bRet = False
        End Try

        Return bRet
    End Function

    ''' <summary> Method to write data of the current parameterkind device-specific location </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <param name="oCBID">          </param>
    ''' <param name="aDataWrite">     </param>
    ''' <param name="oErrorCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function writeIDDataLowLevel(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                           oCBID As ECBIDData,
                                           aDataWrite() As Byte,
                                           _
                                               Optional ByRef oErrorCode As ControlBoxXCP.EXCPErrorPacketCode =
                                               ControlBoxXCP.EXCPErrorPacketCode.NOT_SET) _
        As Integer

        Dim oCommunicationError As _
                New SCommunicationError(ECommunicationError.SUCCESS)
        Dim oPacketInfo As New SPacketInfo

        ' Return codes are -4 read-only ID, -1 port closed, -2 not initialised, -3 not alive, -5
        ' communication error, otherwise the affected byte count; the read-only check comes first,
        ' so a read-only ID gives -4 even with the port closed and never reaches the device.
        If oConnectedControlboxInfo.CBIDInfoParser.getIsReadOnly(oCBID) Then
            Return -4
        ElseIf Not IsCOMPortOpen Then 'nothing to do
            Return -1
        ElseIf Not oConnectedControlboxInfo.IsControlboxInitialized Then
            Return -2
        End If

        ' Unlike readIDDataLowLevel, multicast is not paused around this liveness probe.
        If Not oConnectedControlboxInfo.IsControlboxAlive Then

            ' The second argument is True only for the W4P_USB, W6_UDP_OVER_USB,
            ' W6_UDP_OVER_USB_EDIT_MODE and HS_TOUCH port types; Or evaluates all four
            ' comparisons.
            checkCBIsAlive(oConnectedControlboxInfo, _
                           PortType = EPortType.W4P_USB Or _
                           PortType = EPortType.W6_UDP_OVER_USB Or _
                           PortType = EPortType.W6_UDP_OVER_USB_EDIT_MODE Or _
                           PortType = EPortType.HS_TOUCH, _
                           Nothing)

            ' Still not alive after the probe means nothing is written and -3 is returned.
            If Not oConnectedControlboxInfo.IsControlboxAlive Then
                Return -3
            End If
        End If

        ' The write goes to the ID data (as CommBase's WriteIDDataLowLevel writes it), at the
        ' parser's address for this ID and with the parser's full length for this device type.
        oCommunicationError = oConnectedControlboxInfo.Controlbox.Write(EDataLocation.ID, aDataWrite, oConnectedControlboxInfo.CBIDInfoParser.getAddress(oCBID), oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType, False))

        ' Same error-packet handling as the read path: oErrorCode changes only for an XCP
        ' error-packet answer, and a failed conversion leaves it untouched.
        If oCommunicationError.HasInternalPacketInfo Then
            oPacketInfo = oCommunicationError.InternalPacketInfo
        End If

        Try
            If oCommunicationError.ErrorCode = ECommunicationError.CB_XCP_ANSWER_ERROR AndAlso oPacketInfo.IsErrorPacket Then
                oErrorCode = Convert.ToByte(oPacketInfo.ErrorCode)
            End If

        Catch ex As Exception
            'nop
        End Try

        ' Every communication error collapses to -5, so a caller only learns the XCP error code
        ' through oErrorCode, not the precise ECommunicationError.
        If oCommunicationError.IsError Then
            Return -5
        Else
            Return oCommunicationError.AffectedDataBytesOrElements
        End If
    End Function


    ''' <summary>Returns the version information of the ControlboxInfo object which stores the information of the first device</summary>
    ''' <param name="strConfigVersion">        The version string of Config.bin</param>
    ''' <param name="bUseImageFileInfo"></param>
    ''' <returns>Version information string with SN and device type</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function getConnectedControlboxVersionInfo(Optional ByRef strConfigVersion As _
                                                                      String = "",
                                                                  Optional ByVal bUseImageFileInfo As _
                                                                      Boolean = False) As String

        ' Synchronized locks on this handler instance, so concurrent callers run one at a time;
        ' the work is delegated to the first connected box only.
        Return FirstConnectedControlboxInfo.getConnectedControlboxVersionInfo(strConfigVersion, bUseImageFileInfo)
    End Function


    ''' <summary>Returns the version information of each ControlboxInfo object which stores the information of all devices of the list</summary>
    ''' <param name="strConfigVersion">        The version string of Config.bin</param>
    ''' <param name="bUseImageFileInfo"></param>
    ''' <returns>Version information string with SN and device type</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function getConnectedControlboxVersionInfoAllConnectedControlboxList(Optional ByRef strConfigVersion As _
                                                                      String = "",
                                                                  Optional ByVal bUseImageFileInfo As _
                                                                      Boolean = False, Optional lstConnectedControlboxInfo As List(Of _
                                                             clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)

        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        Dim dictVersionInfos As New Dictionary(Of clsConnectedControlboxInfo, String)

        ' strConfigVersion and bUseImageFileInfo are passed to each box in list order; Add throws
        ' if a box appears twice in the list.
        For Each oItem In lstConnectedControlboxInfo
            Dim strVersionInfo As String = oItem.getConnectedControlboxVersionInfo(strConfigVersion, bUseImageFileInfo)
            dictVersionInfos.Add(oItem, strVersionInfo)

        Next

        Return dictVersionInfos
    End Function

    ''' <summary>If all ControlBoxes have the correct device (check also device class) and device typ selected and set to the GlobalData, "False" is returned</summary>
    ''' <param name="oParameterType">Set Parameterkind which will be compared with GlobalData.CurrentParameterKind, if delivered as missing value, GlobalData.CurrentParameterKind will be compared with ControlBoxes device and devicetype</param>
    ''' <returns>Returns a error code of type enCommunicationErrors, or nothing if there is no error</returns>
    ''' <remarks></remarks>
    Public Function isCorrectControlboxSetForCBComm(oParameterType As EnumParameterKind) As enCommunicationErrors
        ' Only the first connected box is checked; the list variant checks every box.
        Return FirstConnectedControlboxInfo.isCorrectControlboxSetForCBComm(oParameterType)
    End Function


    ''' <summary>If all ControlBoxes have the correct device (check also device class) and device typ selected and set to the GlobalData, "false" is returned</summary>
    ''' <returns>Returns a error code of type enCommunicationErrors, or nothing if there is no error</returns>
    ''' <remarks></remarks>
    Public Function isCorrectControlboxSetForCBCommAllConnectedControlboxList(oParameterType As EnumParameterKind, Optional ByRef lstConnectedControlboxInfoWithoutErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional lstConnectedControlboxInfo As List(Of _
                                                             clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        Dim oErrorCode As enCommunicationErrors = enCommunicationErrors.OK

        ' Both out lists are replaced with new lists before the empty-list check, so even the
        ' NO_COMMUNICATION_DEVICES_AT_CB_COMM return hands back two empty lists.
        lstConnectedControlboxInfoWithoutErrors = New List(Of clsConnectedControlboxInfo)
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)

        ' An empty box list is an error of its own rather than a success with nothing checked.
        If lstConnectedControlboxInfo.Count = 0 Then

            Return enCommunicationErrors.NO_COMMUNICATION_DEVICES_AT_CB_COMM
        End If

            For Each oItem In lstConnectedControlboxInfo

                Dim oCheckConnectedControlboxError As enCommunicationErrors = _
                    oItem.isCorrectControlboxSetForCBComm(oParameterType)

                ' Each box lands in exactly one of the two lists; the returned code is that of the
                ' last failing box, or OK if none failed.
                If Not oCheckConnectedControlboxError = enCommunicationErrors.OK Then
                    oErrorCode = oCheckConnectedControlboxError
                    lstConnectedControlboxInfoWithErrors.Add(oItem)

                Else
                    lstConnectedControlboxInfoWithoutErrors.Add(oItem)
                End If
            Next

            Return oErrorCode
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function isCorrectControlboxSetForCBComm(bUseImageFileInfo As Boolean, bDongle As Boolean, _
                                           Optional ByRef sCB As String = "", _
                                                           Optional ByRef sCompare As String = "",
                                                           Optional bCheckHSTouch As Boolean = False) As enCommunicationErrors

        ' The caller's sCB, sCompare and bCheckHSTouch are passed through to the first box's
        ' check, ByRef strings included.
        Return FirstConnectedControlboxInfo.isCorrectControlboxSetForCBComm(bUseImageFileInfo, bDongle, sCB, sCompare, bCheckHSTouch)
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function isCorrectControlboxSetForCBCommAllConnectedControlboxList(bUseImageFileInfo As Boolean, bDongle As Boolean, _
                                           Optional ByRef lstConnectedControlboxInfoWithoutErrors As List(Of clsConnectedControlboxInfo) = Nothing, _
                                                           Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        Dim oErrorCode As enCommunicationErrors = enCommunicationErrors.OK

        lstConnectedControlboxInfoWithoutErrors = New List(Of clsConnectedControlboxInfo)
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)

        If lstConnectedControlboxInfo.Count = 0 Then
            Return enCommunicationErrors.NO_COMMUNICATION_DEVICES_AT_CB_COMM
        End If

        For Each oItem In lstConnectedControlboxInfo

            ' The list variant passes empty strings and False for bCheckHSTouch, so per-box
            ' comparison strings are not collected and the HS touch check is not requested.
            Dim oCheckConnectedControlboxError As enCommunicationErrors = oItem.isCorrectControlboxSetForCBComm(bUseImageFileInfo, bDongle, "", "", False)

            If Not oCheckConnectedControlboxError = enCommunicationErrors.OK Then
                oErrorCode = oCheckConnectedControlboxError
                lstConnectedControlboxInfoWithErrors.Add(oItem)

            Else
                lstConnectedControlboxInfoWithoutErrors.Add(oItem)
            End If
        Next

        Return oErrorCode
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function isCorrectFWRevisionSetForCBCommAllConnectedControlboxListAlt(bUseImageFileRev As Boolean, bDongle As Boolean, bDownwardCompatibilityOnly As Boolean, _
                                           Optional ByRef lstConnectedControlboxInfoWithoutErrors As List(Of clsConnectedControlboxInfo) = Nothing, _
                                           Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

        ' This dictionary is replaced inside the callee, which assigns a new one through its ByRef
        ' parameter, so the keys copied below come from that replacement.
        Dim dictConnectedControlboxInfoWithErrors As New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        ' This wrapper has no list parameter and always checks ConnectedControlboxInfoList.
        Dim oResult As enCommunicationErrors = isCorrectFWRevisionSetForCBCommAllConnectedControlboxList _
                                                (bUseImageFileRev, bDongle, bDownwardCompatibilityOnly, lstConnectedControlboxInfoWithoutErrors, dictConnectedControlboxInfoWithErrors, ConnectedControlboxInfoList)

        ' Flattens the per-box error codes to a plain list of failing boxes for callers that only
        ' need to know which boxes failed.
        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
        For Each oError As KeyValuePair(Of clsConnectedControlboxInfo, enCommunicationErrors) In dictConnectedControlboxInfoWithErrors
            lstConnectedControlboxInfoWithErrors.Add(oError.Key)
        Next

        Return oResult

    End Function

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function isCorrectFWRevisionSetForCBCommAllConnectedControlboxList(bUseImageFileRev As Boolean, bDongle As Boolean, bDownwardCompatibilityOnly As Boolean, _
                                           Optional ByRef lstConnectedControlboxInfoWithoutErrors As List(Of clsConnectedControlboxInfo) = Nothing, _
                                           Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        Dim oErrorCode As enCommunicationErrors = enCommunicationErrors.OK

        lstConnectedControlboxInfoWithoutErrors = New List(Of clsConnectedControlboxInfo)
        ' Failing boxes are kept together with their own codes, so callers can tell which box
        ' failed how, while the return value carries only the last failure.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        If lstConnectedControlboxInfo.Count = 0 Then
            Return enCommunicationErrors.NO_COMMUNICATION_DEVICES_AT_CB_COMM
        End If

        For Each oItem In lstConnectedControlboxInfo

            ' Empty strings are passed for the two trailing arguments, so no per-box comparison
            ' details are collected.
            Dim oCheckConnectedControlboxError As enCommunicationErrors = oItem.isCorrectFWRevisionSetForCBComm(bUseImageFileRev, bDongle, bDownwardCompatibilityOnly, "", "")

            If Not oCheckConnectedControlboxError = enCommunicationErrors.OK Then
                oErrorCode = oCheckConnectedControlboxError
                dictConnectedControlboxInfoWithErrors.Add(oItem, oCheckConnectedControlboxError)

            Else
                lstConnectedControlboxInfoWithoutErrors.Add(oItem)
            End If
        Next

        Return oErrorCode
    End Function

    ''' <summary>If all ControlBoxes have the correct device (check also device class) and device typ selected and set to the GlobalData, "False" is returned</summary>
    ''' <param name="oParameterType">Set Parameterkind which will be compared with GlobalData.CurrentParameterKind, if delivered as missing value, GlobalData.CurrentParameterKind will be compared with ControlBoxes device and devicetype</param>
    ''' <returns>Returns a error code of type enCommunicationErrors, or nothing if there is no error</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function isCorrectFWRevisionSetForCBCommAllConnectedControlboxList(oParameterType As EnumParameterKind, oAdaptiveFactoryParameterfileVersion As Version, Optional ByRef lstConnectedControlboxInfoWithoutErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, Optional lstConnectedControlboxInfo As List(Of _
                                                             clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

        If lstConnectedControlboxInfo Is Nothing Then
            lstConnectedControlboxInfo = ConnectedControlboxInfoList
        End If

        Dim oErrorCode As enCommunicationErrors = enCommunicationErrors.OK

        lstConnectedControlboxInfoWithoutErrors = New List(Of clsConnectedControlboxInfo)
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        If lstConnectedControlboxInfo.Count = 0 Then

            Return enCommunicationErrors.NO_COMMUNICATION_DEVICES_AT_CB_COMM
        End If

        For Each oItem In lstConnectedControlboxInfo

            ' Each box is checked against the same parameter kind and the same Version object.
            Dim oCheckError As enCommunicationErrors = _
                oItem.isCorrectFWRevisionSetForCBComm(oParameterType, oAdaptiveFactoryParameterfileVersion)

            If Not oCheckError = enCommunicationErrors.OK Then
                oErrorCode = oCheckError
                dictConnectedControlboxInfoWithErrors.Add(oItem, oCheckError)

            Else
                lstConnectedControlboxInfoWithoutErrors.Add(oItem)
            End If
        Next

        Return oErrorCode
    End Function

    ''' <summary>
    ''' Not Synchronized itself, so only the call to the list method runs under the instance lock;
    ''' the flattening of its result into the error list runs after the lock is released.
    ''' </summary>
    Public Function isCorrectFWRevisionSetForCBCommAllConnectedControlboxListAlt(oParameterType As EnumParameterKind, oAdaptiveFactoryParameterfileVersion As Version, Optional ByRef lstConnectedControlboxInfoWithoutErrors As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

        Dim dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = New Dictionary(Of _
            clsConnectedControlboxInfo, enCommunicationErrors)
        ' As in the other Alt wrapper, ConnectedControlboxInfoList is always checked, and the
        ' callee replaces the local dictionary through the ByRef parameter.
        Dim oResult As enCommunicationErrors = isCorrectFWRevisionSetForCBCommAllConnectedControlboxList _
            (oParameterType, oAdaptiveFactoryParameterfileVersion, lstConnectedControlboxInfoWithoutErrors, _
                                                dictConnectedControlboxInfoWithErrors, ConnectedControlboxInfoList)

        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
        For Each oError As KeyValuePair(Of clsConnectedControlboxInfo, enCommunicationErrors) In dictConnectedControlboxInfoWithErrors
            lstConnectedControlboxInfoWithErrors.Add(oError.Key)

        Next
        Return oResult
    End Function


End Class
End Namespace
