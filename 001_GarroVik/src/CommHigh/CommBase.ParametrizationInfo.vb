' Reads and writes two text records on a connected control box, a user/PC string and a
' parametrization date string, and turns the box's ID data into data elements for callers. Each
' public read or write handles both records in turn: it tries the date record even when the user
' record fails, and reduces the outcome to one summary code plus the detailed error. A device-type
' check picks between a LOGIClink path with fixed-size buffers and a generic ID path whose buffer
' and expected length come from CBIDInfoParser. Methods marked Synchronized lock on the instance,
' so calls that access the device on one CommBase do not overlap.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Runtime.CompilerServices
Imports GarroVik.CBCommunicationDataElement
Imports GarroVik.Communication.Accessory
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.DataTypes
Imports GarroVik.ObjectData.WinTab
Imports GarroVik.Tools
Imports GarroVik.Tools.AlarmHandling
Imports GarroVik.Tools.Utilities

Namespace CommHigh
Partial Public Class CommBase
    Implements IDisposable

#Region " Methods for CB ID 28 Userinfo and CB ID 29 Parametrization Date "

#Region " Read "

    ''' <summary>
    ''' Reads Parametrization Date und User Info (UserPC and parametrization date)
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadParametrizationInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strParametrizationUserDateTimeInfo As String) As (enCommunicationErrors, SCommunicationError)
        Dim commError As New SCommunicationError()
        Dim strUserInfo As String = ""
        Dim strDatetime As String = ""

        ' The user record is read first. If it fails, the date is still read, but the date result
        ' is discarded, so the returned detail is always the user-record error.
        commError = ReadParametrizationUserInfo(oConnectedControlboxInfo, strUserInfo)
        If commError.IsError = False Then
            commError = ReadParametrizationDateTimeInfo(oConnectedControlboxInfo, strDatetime)
        Else
            ' other commands still can be executed even if an error ocurred in previous call
            ReadParametrizationDateTimeInfo(oConnectedControlboxInfo, strDatetime)
        End If

        ' Combines the two strings. For example, user "DOM\abc" and date "X" give "DOM\abc (X)".
        ' An empty date leaves only the user string. If the user read failed, strUserInfo stays
        ' "".
        strParametrizationUserDateTimeInfo = strUserInfo
        If (strDatetime <> "") Then
            strParametrizationUserDateTimeInfo = strParametrizationUserDateTimeInfo & " (" & strDatetime & ")"
        End If

        ' commError is an error whenever either read failed, so any failure yields
        ' ERR_PARAMETRIZATIONDATE_READ.
        If commError.IsError Then
            Return (enCommunicationErrors.ERR_PARAMETRIZATIONDATE_READ, commError)
        Else
            Return (enCommunicationErrors.OK, commError)
        End If
    End Function

    ''' <summary>
    ''' Read parametrization user/pc info from control box
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function ReadParametrizationUserInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strParametrizationUserInfo As String) As SCommunicationError
        Dim commError As New SCommunicationError()
        Dim abIDData As Byte()
        Dim iBytesRead As Integer = 0
        Dim abNumberOfBytesToRead As Integer = 0

        ' Checked before any device access. On this early return the ByRef output is not assigned,
        ' so the caller keeps whatever value it passed in.
        If (oConnectedControlboxInfo.IsControlboxInitialized = False) Then
            Return New SCommunicationError(ECommunicationError.ERR_DEVICE_NOT_INITIALIZED)
        End If

        ' Both the DeviceType and the runtime type must match before the LOGIClink-specific ReadID
        ' with its EEPROM parameter ID is used. Any other combination goes through the generic ID
        ' read.
        If ((oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.LOGICLINK_USB) AndAlso (TypeOf (oConnectedControlboxInfo.Controlbox) Is LOGIClink)) Then
            abIDData = New Byte(C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE - 1) {}
            commError = oConnectedControlboxInfo.Controlbox.ReadID(abIDData, LOGIClink.EParameterID.EEPROM_PARAMETERIZATIONINFO_USERPC, C_DONGLEDATA_PARAMETERIZATIONINFO_USERPC_SIZE)
            If commError.IsError = False Then
                ' Decodes the whole fixed buffer as ASCII and trims NUL padding from both ends.
                ' Bytes above 127 decode as "?".
                strParametrizationUserInfo = System.Text.Encoding.ASCII.GetString(abIDData, 0, abIDData.Length).Trim(CChar(vbNullChar))
            End If
        Else
            ' This is the field length for this device type. It serves as the decode length and as
            ' the byte count the read must return.
            abNumberOfBytesToRead = oConnectedControlboxInfo.CBIDInfoParser.getLength(ECBIDData.PARAMETRIZATION_USER_INFO, oConnectedControlboxInfo.Controlbox.DeviceType, False)
            strParametrizationUserInfo = ""

            abIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PARAMETRIZATION_USER_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)
            ' Zeroing the buffer means that bytes the device does not fill stay NUL and are
            ' removed by the Trim below.
            Array.Clear(abIDData, 0, abIDData.Length)
            commError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.PARAMETRIZATION_USER_INFO, abIDData, iBytesRead, 1, EXCPErrorPacketCode.ERR_NONE)
            If commError.IsError = False Then
                ' Decodes only the expected field length, not the full buffer. This assumes the
                ' created buffer is at least that long, otherwise GetString throws.
                strParametrizationUserInfo = System.Text.Encoding.ASCII.GetString(abIDData, 0, abNumberOfBytesToRead).Trim(CChar(vbNullChar))
            End If
            ' A short read counts as a failure even without a communication error, and the inner
            ' error is wrapped. The output string may already hold the decoded text at this point.
            If commError.IsError OrElse (iBytesRead <> abNumberOfBytesToRead) Then
                Return New SCommunicationError(ECommunicationError.COMLIB_CB_ERR_READ, commError)
            End If
        End If

        Return commError
    End Function

    ''' <summary>
    ''' Read parametrization date information from control box
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function ReadParametrizationDateTimeInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strParametrizationDateTimeInfo As String) As SCommunicationError
        Dim commError As New SCommunicationError()
        Dim iBytesRead As Integer = 0
        Dim abNumberOfBytesToRead As Integer = 0
        Dim abIDData As Byte()

        ' Unlike the user read, the field length is queried and the output is reset to "" before
        ' the initialization check. The caller therefore gets "" on every failure path.
        abNumberOfBytesToRead = oConnectedControlboxInfo.CBIDInfoParser.getLength(ECBIDData.PARAMETRIZATION_DATE_INFO, oConnectedControlboxInfo.Controlbox.DeviceType, False)
        strParametrizationDateTimeInfo = ""

        If (oConnectedControlboxInfo.IsControlboxInitialized = False) Then
            Return New SCommunicationError(ECommunicationError.ERR_DEVICE_NOT_INITIALIZED)
        End If

        If ((oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.LOGICLINK_USB) AndAlso (TypeOf (oConnectedControlboxInfo.Controlbox) Is LOGIClink)) Then
            ' The LOGIClink path uses its own fixed date size and ignores the parser length.
            ' Truncation and trimming are as in the user read.
            abIDData = New Byte(C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE - 1) {}
            commError = oConnectedControlboxInfo.Controlbox.ReadID(abIDData, LOGIClink.EParameterID.EEPROM_PARAMETERIZATIONINFO_DATETIME, C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE)
            If commError.IsError = False Then
                strParametrizationDateTimeInfo = System.Text.Encoding.ASCII.GetString(abIDData, 0, abIDData.Length).Trim(CChar(vbNullChar))
            End If
        Else
            abIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PARAMETRIZATION_DATE_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)
            Array.Clear(abIDData, 0, abIDData.Length)
            commError = ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.PARAMETRIZATION_DATE_INFO, abIDData, iBytesRead, 1, EXCPErrorPacketCode.ERR_NONE)
            If commError.IsError = False Then
                strParametrizationDateTimeInfo = System.Text.Encoding.ASCII.GetString(abIDData, 0, abNumberOfBytesToRead).Trim(CChar(vbNullChar))
            End If
            ' The same length rule applies as for the user record: a mismatch between bytes read
            ' and field length becomes COMLIB_CB_ERR_READ wrapping the inner error.
            If commError.IsError OrElse (iBytesRead <> abNumberOfBytesToRead) Then
                Return New SCommunicationError(ECommunicationError.COMLIB_CB_ERR_READ, commError)
            End If
        End If

        Return commError
    End Function

#End Region

#Region " Write "

    ''' <summary>
    ''' Write parametrization info (User/PC info and date)
    ''' </summary>
    Public Function WriteParametrizationInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)
        Dim commError As New SCommunicationError()
        Dim strUserInfo As String = ""
        Dim strDateInfo As String = ""

        ' Both strings are built from the current environment and clock just before writing. This
        ' method is not itself Synchronized, but the overload it calls is.
        strUserInfo = GenerateParametrizationUserInfoString()
        strDateInfo = GenerateParametrizationDateInfoString(oConnectedControlboxInfo.CBIDInfoParser)

        commError = WriteParametrizationInfo(oConnectedControlboxInfo, strUserInfo, strDateInfo)

        ' Any failure from either write maps to ERR_PARAMETRIZATIONDATE_WRITE. The detailed error
        ' is returned alongside it.
        If commError.IsError Then
            Return (enCommunicationErrors.ERR_PARAMETRIZATIONDATE_WRITE, commError)
        Else
            Return (enCommunicationErrors.OK, commError)
        End If
    End Function

    ''' <summary>
    ''' Write parametrization and date string into flash of control box
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function WriteParametrizationInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, strParametrizationUserInfo As String, strParametrizationDateInfo As String) As SCommunicationError
        Dim commError As New SCommunicationError()

        ' This mirrors the read: the date is written even when the user write fails, and the user
        ' error is the one returned.
        commError = WriteParametrizationUserInfo(oConnectedControlboxInfo, strParametrizationUserInfo)
        If commError.IsError = False Then
            commError = WriteParametrizationDateInfo(oConnectedControlboxInfo, strParametrizationDateInfo)
        Else
            ' other commands still can be executed even if an error ocurred in previous call
            WriteParametrizationDateInfo(oConnectedControlboxInfo, strParametrizationDateInfo)
        End If

        Return commError
    End Function

    ''' <summary>
    ''' Write parametrization user info into control box
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function WriteParametrizationUserInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, strParametrizationInfo As String) As SCommunicationError
        Dim commError As New SCommunicationError()
        Dim abIDData As Byte()
        Dim iBytesRead As Integer = 0
        Dim iNumberOfBytesToWrite As Integer = 0
        Dim idx As Integer

        iNumberOfBytesToWrite = oConnectedControlboxInfo.CBIDInfoParser.getLength(ECBIDData.PARAMETRIZATION_USER_INFO, oConnectedControlboxInfo.Controlbox.DeviceType, False)

        ' Truncates to the device field length. For example, a 40-character string with a field
        ' length of 36 keeps its first 36 characters. This happens before the initialization
        ' check.
        If strParametrizationInfo.Length > iNumberOfBytesToWrite Then
            strParametrizationInfo = strParametrizationInfo.Substring(0, iNumberOfBytesToWrite)
        End If

        If (oConnectedControlboxInfo.IsControlboxInitialized = False) Then
            Return New SCommunicationError(ECommunicationError.ERR_DEVICE_NOT_INITIALIZED)
        End If

        abIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PARAMETRIZATION_USER_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)
        ' Copies each character's Asc code, which comes from the current ANSI code page, into the
        ' buffer. A value above 255 would make CByte throw. Bytes after the string are left as
        ' created by the parser.
        For idx = 0 To strParametrizationInfo.Length - 1
            abIDData(idx) = CByte(Asc(strParametrizationInfo.Chars(idx)))
        Next idx
        commError = WriteIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.PARAMETRIZATION_USER_INFO, abIDData, iBytesRead, 1, EXCPErrorPacketCode.ERR_NONE)
        ' The write is accepted only if the reported byte count equals the full field length, not
        ' the string length. Any mismatch or error is wrapped in COMLIB_CB_ERR_READ.
        If commError.IsError OrElse (iBytesRead <> iNumberOfBytesToWrite) Then
            Return New SCommunicationError(ECommunicationError.COMLIB_CB_ERR_READ, commError)
        End If

        Return commError
    End Function

    ''' <summary>
    ''' Write parametrization date info into control box
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function WriteParametrizationDateInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo, strParametrizationInfo As String) As SCommunicationError
        Dim commError As New SCommunicationError()
        Dim abIDData As Byte()
        Dim iBytesRead As Integer = 0
        Dim iNumberOfBytesToWrite As Integer = 0
        Dim idx As Integer

        ' The same truncation-then-copy scheme as the user write, but sized by the date field
        ' length.
        iNumberOfBytesToWrite = oConnectedControlboxInfo.CBIDInfoParser.getLength(ECBIDData.PARAMETRIZATION_DATE_INFO, oConnectedControlboxInfo.Controlbox.DeviceType, False)
        If strParametrizationInfo.Length > iNumberOfBytesToWrite Then
            strParametrizationInfo = strParametrizationInfo.Substring(0, iNumberOfBytesToWrite)
        End If

        If (oConnectedControlboxInfo.IsControlboxInitialized = False) Then
            Return New SCommunicationError(ECommunicationError.ERR_DEVICE_NOT_INITIALIZED)
        End If

        abIDData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.PARAMETRIZATION_DATE_INFO, oConnectedControlboxInfo.Controlbox.DeviceType)
        For idx = 0 To strParametrizationInfo.Length - 1
            abIDData(idx) = CByte(Asc(strParametrizationInfo.Chars(idx)))
        Next idx
        commError = WriteIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.PARAMETRIZATION_DATE_INFO, abIDData, iBytesRead, 1, EXCPErrorPacketCode.ERR_NONE)
        ' As in the user write, the full date field length must be reported back, otherwise the
        ' inner error is wrapped.
        If commError.IsError OrElse (iBytesRead <> iNumberOfBytesToWrite) Then
            Return New SCommunicationError(ECommunicationError.COMLIB_CB_ERR_READ, commError)
        End If

        Return commError
    End Function

#End Region

#Region " Generate "

    ''' <summary>
    ''' Generate current parametrization string
    ''' </summary>
    Private Function GenerateParametrizationUserInfoString() As String
        Dim strUser As String = ""
        Dim strDomain As String = ""

        strUser = clsSysInfo.getPseudoAnonymous(clsSysInfo.getCurrentEnvironmentUserName())
        If strUser.Length > 20 Then
            strUser = strUser.Substring(0, 20)
        End If
        strDomain = clsSysInfo.getCurrentDomain()
        If strDomain.Length > 15 Then
            strDomain = strDomain.Substring(0, 15)
        End If

        Return strDomain + "\" + strUser
    End Function

    ''' <summary>
    ''' Generate current parametrization date string
    ''' </summary>
    Private Function GenerateParametrizationDateInfoString(oCBIDInfoParser As clsCBIDDataAbstract) As String
        Dim strBufferReadFromCB As String = ""
        Dim iNumberOfBytes As Integer = 0

        ' DONT_CARE is passed because no device type is available here. The resulting length caps
        ' the generated string.
        iNumberOfBytes = oCBIDInfoParser.getLength(ECBIDData.PARAMETRIZATION_DATE_INFO, EDevice.DONT_CARE, False)

        Try
            ' Formats the current time through the German-culture conversion. If that throws, it
            ' falls back to the current culture's short date and short time, joined by a space.
            strBufferReadFromCB = clsConvert.convertLocalDateTimeToGermanCulture(DateTime.Now.ToString(), True, True)
        Catch ex As Exception
            strBufferReadFromCB = DateTime.Now.ToShortDateString() & " " & DateTime.Now.ToShortTimeString()
        End Try

        ' Truncation here keeps the string within the date field even before the writer applies
        ' its own device-specific limit.
        If strBufferReadFromCB.Length > iNumberOfBytes Then
            strBufferReadFromCB = strBufferReadFromCB.Substring(0, iNumberOfBytes)
        End If

        Return strBufferReadFromCB
    End Function

#End Region

#End Region

#Region " Methods for CB ID Reading"

    ''' <summary>
    ''' Wraps the tuple overload and exposes only the element list. The Finally copies the list into
    ''' lstCBIDData even if the inner call throws, and the per-error-code dictionary is discarded.
    ''' </summary>
    Public Function GetCBIDData(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (Boolean, Boolean, List(Of ECBIDData)), ByRef lstCBIDData As List(Of IDataElement)) As (enCommunicationErrors, SCommunicationError)
        Dim combinedIDDataAndErrors As (List(Of IDataElement), Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData))) = (New List(Of IDataElement), New Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData)))
        lstCBIDData = New List(Of IDataElement)
        Try
            Return GetCBIDData(oConnectedControlboxInfo, parameter, combinedIDDataAndErrors)
        Finally
            lstCBIDData = combinedIDDataAndErrors.Item1
        End Try
    End Function

    ''' <summary>
    ''' Item1 asks for a fresh device read of the IDs in Item3, and Item2 is forwarded to the
    ''' parser. The result is always OK. Individual read failures show up only in the dictionary,
    ''' grouped by XCP error code.
    ''' </summary>
    Public Function GetCBIDData(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (Boolean, Boolean, List(Of ECBIDData)), ByRef result As (List(Of IDataElement), Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData)))) As (enCommunicationErrors, SCommunicationError)
        Dim commError As New SCommunicationError()
        Dim dictErrors As New Dictionary(Of EXCPErrorPacketCode, List(Of ECBIDData))
        Dim lstCBIDData As New List(Of IDataElement)

        ' When branding is wrong, nothing is read or parsed, and the caller gets an empty list and
        ' dictionary together with OK.
        If oConnectedControlboxInfo.WrongCBBranding = False Then
            If parameter.Item1 Then
                'Performance enhancement: Reading IDataElements only if GUI needs current values.
                ReadAllIDData(oConnectedControlboxInfo, parameter.Item3, dictErrors)
            End If
            ' Parsing runs only while the COM port is open and otherwise leaves the list empty. It
            ' uses the control box's ID hashtable, whether or not a fresh read happened above.
            If IsCOMPortOpen Then
                'Performance Enhancement: parsing only if GUI needs current values
                lstCBIDData = clsCBIDDataAbstract.parseCBIDData(oConnectedControlboxInfo.ControlboxIDHashtable, oConnectedControlboxInfo.CBIDInfoParser, parameter.Item2, SessionData.IsLDMember)
            End If
        End If
        ' Assigning a new tuple replaces the caller's objects rather than filling the ones it
        ' passed in.
        result = (lstCBIDData, dictErrors)
        Return (enCommunicationErrors.OK, New SCommunicationError)
    End Function

#End Region

End Class
End Namespace
