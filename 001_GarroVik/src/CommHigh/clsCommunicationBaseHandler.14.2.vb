' Writes IU characteristic and hardware calibration data to control boxes, reads calibration data
' and displayed names back, and merges new calibration data with what a box already holds. Each
' operation comes in layers: a Protected wrapper that targets FirstConnectedControlboxInfo, a list
' overload that runs the per-box Private worker over ConnectedControlboxInfoList or a given list
' and collects failures, and the Private worker that talks to one box. String inputs are validated
' as fixed-length hex, turned into byte arrays and handed to the byte worker, which connects and
' writes through IControlBox. Merging chains the per-box read, the pattern-driven mergeHWCalibData
' and the per-box string write in that order. Calibration files are loaded and saved through
' XmlZipFileHandler.
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports Garrovik.Communication
Imports Garrovik.ObjectData

Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler

#Region "Const/Member/Property"

#Region "constants"
    ''' <summary>
    ''' Here this value serves as the Thread.Sleep delay, in milliseconds, between liveness checks
    ''' after a failed Connect, so the 7 checks wait about 350 ms in total.
    ''' </summary>
    Private Const C_DONGLEDATA_FILENAME_SIZE As Int32 = 50
    ''' <summary>
    ''' Byte length (16) an IU characteristic must have; the string form therefore needs 32 hex
    ''' characters.
    ''' </summary>
    Private Const C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE As Int32 = &H10
#End Region

#End Region

#Region "IU Characteristic (IU ID Information) Coding  Related"

#Region "Overloaded Function writeIUCharacteristic"
    ''' <summary>
    ''' Targets FirstConnectedControlboxInfo; the result is that box's status from the Private
    ''' string worker.
    ''' </summary>
    Protected Function writeIUCharacteristic(ByVal strIUCharacteristicString As String) As enCommunicationErrors
        Return writeIUCharacteristic(FirstConnectedControlboxInfo, strIUCharacteristicString)
    End Function


#End Region

#Region "Overloaded Function writeIUCharacteristicAllConnectedControlboxList"
    ''' <summary>
    ''' Runs the string write over ConnectedControlboxInfoList; the ByRef dictionary comes back
    ''' holding each box that failed, with its error.
    ''' </summary>
    Protected Function writeIUCharacteristicAllConnectedControlboxList(ByVal strIUCharacteristicString As String, _
                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return writeIUCharacteristic(ConnectedControlboxInfoList, strIUCharacteristicString, dictConnectedControlboxInfoWithErrors)
    End Function

#End Region

#Region "Overloaded Function writeIUCharacteristic"
    ''' <summary>
    ''' Writes the same string to every box in the list in order, without stopping at a failure. The
    ''' return value is the error of the last box that failed, or the enum's zero value when none
    ''' failed or the list is empty.
    ''' </summary>
    Protected Function writeIUCharacteristic(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal strIUCharacteristicString As String, _
                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim enError As enCommunicationErrors = Nothing
        Dim enErrorForConnectedControlboxInfo As enCommunicationErrors = Nothing

        ' The caller's dictionary is replaced on every call, so failures from an earlier call do
        ' not carry over.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            enErrorForConnectedControlboxInfo = writeIUCharacteristic(oConnectedControlboxInfo, strIUCharacteristicString)
            ' A box is recorded only when its status is nonzero; a list holding the same box twice
            ' makes Dictionary.Add throw on its second failure.
            If enErrorForConnectedControlboxInfo <> 0 Then
                enError = enErrorForConnectedControlboxInfo
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enErrorForConnectedControlboxInfo)
            End If
        Next
        ' With several failures only the last one is returned; the others are visible only in the
        ' dictionary.
        Return enError
    End Function

    ''' <summary>
    ''' Validates the string as exactly 32 hex digits in either case, converts each pair to one byte
    ''' and passes the 16-byte array to the byte worker. Every format problem returns
    ''' IUCharacteristicFormatMismatch before any box is touched.
    ''' </summary>
    Private Function writeIUCharacteristic(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strIUCharacteristicString As String) As enCommunicationErrors

        ' In VB a Nothing string also equals "", so Nothing ends here with a format mismatch too.
        If Not strIUCharacteristicString = "" Then

            ',check wether string complies to standards and/or convert it to byte array
            Dim bIsHexString As Boolean = False
            Dim aIUCharacteristicByteArray() As Byte
            Dim index As Int32 = 0


            ' Length is checked first; any length other than 32 is rejected without scanning the
            ' characters.
            If strIUCharacteristicString.Length = (&H10 * 2) Then
                bIsHexString = True
                For index = 0 To strIUCharacteristicString.Length - 1
                    ' Each character is upper-cased before the lookup, so a to f pass as well; the
                    ' first character outside the hex set ends the scan.
                    If Not "0123456789ABCDEF".ToUpper.Contains(CStr(strIUCharacteristicString(index)).ToUpper) Then
                        bIsHexString = False
                    End If
                    If Not bIsHexString Then
                        Exit For
                    End If
                Next

            Else
                Return enCommunicationErrors.IUCharacteristicFormatMismatch
            End If

            If Not bIsHexString Then
                Return enCommunicationErrors.IUCharacteristicFormatMismatch
            End If

            ReDim aIUCharacteristicByteArray(C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE - 1)
            For index = 0 To C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE - 1
                ' Characters index*2 and index*2+1 are parsed as hex through Val; for example "1F"
                ' at positions 2 and 3 gives byte 31 at index 1.
                aIUCharacteristicByteArray(index) = CByte(Val("&H" & strIUCharacteristicString.Substring(index * 2, 2)))
            Next

            Return writeIUCharacteristic(oConnectedControlboxInfo, aIUCharacteristicByteArray)
        Else
            Return enCommunicationErrors.IUCharacteristicFormatMismatch
        End If
    End Function

#End Region

#Region "Overloaded Function writeIUCharacteristic"
    ''' <summary>
    ''' Byte-array write to FirstConnectedControlboxInfo.
    ''' </summary>
    Protected Function writeIUCharacteristic(ByVal aIUCharacteristic() As Byte) As enCommunicationErrors
        Return writeIUCharacteristic(FirstConnectedControlboxInfo, aIUCharacteristic)
    End Function
#End Region

#Region "Overloaded Function writeIUCharacteristicAllConnectedControlboxList"
    ''' <summary>
    ''' Passes the byte array unchanged to each box in ConnectedControlboxInfoList.
    ''' </summary>
    Protected Function writeIUCharacteristicAllConnectedControlboxList(ByVal aIUCharacteristic() As Byte, _
                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return writeIUCharacteristic(ConnectedControlboxInfoList, aIUCharacteristic, dictConnectedControlboxInfoWithErrors)
    End Function
#End Region

#Region "Overloaded Function writeIUCharacteristic"
    ''' <summary>
    ''' Mirrors the string list overload: every box is tried, each failure is collected and the last
    ''' nonzero status is returned.
    ''' </summary>
    Protected Function writeIUCharacteristic(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal aIUCharacteristic() As Byte, _
                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim enError As enCommunicationErrors = Nothing
        Dim enErrorForConnectedControlboxInfo As enCommunicationErrors = Nothing

        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            enErrorForConnectedControlboxInfo = writeIUCharacteristic(oConnectedControlboxInfo, aIUCharacteristic)
            If enErrorForConnectedControlboxInfo <> 0 Then
                enError = enErrorForConnectedControlboxInfo
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enErrorForConnectedControlboxInfo)
            End If
        Next
        Return enError
    End Function

    ''' <summary>
    ''' Writes a 16-byte IU characteristic to one box. The result becomes OK only when
    ''' WriteIUCharacteristic returns 0.
    ''' </summary>
    Private Function writeIUCharacteristic(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aIUCharacteristic() As Byte) As enCommunicationErrors
        Dim enError As enCommunicationErrors = enCommunicationErrors.IUCharacteristicWriteError

        Dim oControlbox As IControlBox
        ' A box that is not initialized is still written, through a new UnknownXCPControlbox on
        ' CBCommunicationObject.SerialPort instead of its own Controlbox.
        If Not oConnectedControlboxInfo.IsInitialized Then
            oControlbox = New UnknownXCPControlbox(CBCommunicationObject.SerialPort)
        Else
            oControlbox = oConnectedControlboxInfo.Controlbox
        End If

        If aIUCharacteristic Is Nothing Then
            Return enCommunicationErrors.IUCharacteristicFormatMismatch
        End If


        ' Anything but exactly 16 bytes is refused with IUCharacteristicFormatMismatch.
        If (Not (aIUCharacteristic.Length = C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE)) Then
            Return enCommunicationErrors.IUCharacteristicFormatMismatch
        End If

        ',write IU characteristic
        For iByteCounter As Int32 = 0 To aIUCharacteristic.Length - 1

        Next

        ' A nonzero Connect result starts a wait of up to 7 rounds of checkCBIsAlive, sleeping
        ' after each negative answer. The write below runs whether or not the box came alive, so
        ' its status alone decides the result.
        If oControlbox.Connect() <> 0 Then
            Dim iCounter As Int32 = 0
            ' Or is not short-circuit in VB, so checkCBIsAlive is evaluated on every test,
            ' including the final one where iCounter has reached 7.
            Do Until iCounter >= 7 Or checkCBIsAlive(oConnectedControlboxInfo, False, Nothing)
                Thread.Sleep(C_DONGLEDATA_FILENAME_SIZE)
                iCounter += 1
            Loop
        End If

        ' Any nonzero device return maps to IUCharacteristicWriteError; the device code itself is
        ' not passed on.
        If oControlbox.WriteIUCharacteristic(aIUCharacteristic) = 0 Then
            enError = enCommunicationErrors.OK
        Else
            enError = enCommunicationErrors.IUCharacteristicWriteError
        End If
        Return enError
    End Function

#End Region

#End Region

#Region "HW Calibrationdata Coding Related"

#Region "Sub loadHWCalibDataFile (overloaded)"
    ''' <summary>
    ''' Clears the output first so no value from the caller survives, then lets XmlZipFileHandler
    ''' fill it.
    ''' </summary>
    Public Function loadHWCalibDataFile(ByVal strPath As String, ByRef strHWCalibData As String) As enCommunicationErrors

        strHWCalibData = String.Empty

        'to flush the dots on screen during loadFile
        Application.DoEvents()

        ' Application.DoEvents above pumps pending window messages so the screen updates before
        ' this blocking load; the status comes straight from XmlZipFileHandler.
        Return XmlZipFileHandler.loadHWCalibDataFile(strPath, strHWCalibData)

    End Function
#End Region

#Region "Sub saveHWCalibDataFile (overloaded)"
    ''' <summary>
    ''' Saves through XmlZipFileHandler and returns its status unchanged; no format check happens
    ''' here, checkHWCalibData can be called first.
    ''' </summary>
    Public Function saveHWCalibDataTable(ByVal strFilename As String, _
                                 ByVal sHWCalibData As String) As enCommunicationErrors

        Return XmlZipFileHandler.saveHWCalibDataTable(strFilename, sHWCalibData)

    End Function
#End Region

#Region "Sub checkHWCalibData"
    ''' <summary>
    ''' Accepts exactly 112 characters, all hex digits in either case; anything else gives
    ''' DataFormatMismatch. The string must not be Nothing, because Length is read directly.
    ''' </summary>
    Public Function checkHWCalibData(ByVal strHWCalibDataString As String) As enCommunicationErrors
        Dim enError As enCommunicationErrors = Nothing

        If strHWCalibDataString.Length <> (56 * 2) Then
            enError = enCommunicationErrors.DataFormatMismatch
        End If

        ' enError starts at the enum's zero value, so the character scan runs only when the length
        ' check passed and OK is that zero value.
        If enError = enCommunicationErrors.OK Then
            For Each c In strHWCalibDataString
                ' The empty cases accept digits and a to f and move on; the first other character
                ' sets the error and stops the scan.
                Select Case Char.ToLower(c)
                    Case "0"c
                    Case "1"c
                    Case "2"c
                    Case "3"c
                    Case "4"c
                    Case "5"c
                    Case "6"c
                    Case "7"c
                    Case "8"c
                    Case "9"c
                    Case "a"c
                    Case "b"c
                    Case "c"c
                    Case "d"c
                    Case "e"c
                    Case "f"c
                    Case Else
                        enError = enCommunicationErrors.DataFormatMismatch
                        Exit For
                End Select
            Next
        End If

        Return enError
    End Function
#End Region

#Region "Function readHWCalibData (overloaded)"
    ''' <summary>
    ''' Reads from FirstConnectedControlboxInfo; bIncludeCRC keeps the last two bytes in the hex
    ''' string.
    ''' </summary>
    Protected Function readHWCalibData(ByRef strHWCalibData As String, _
                                       Optional ByVal bIncludeCRC As Boolean = False) As enCommunicationErrors
        Return readHWCalibData(FirstConnectedControlboxInfo, strHWCalibData, bIncludeCRC)
    End Function
#End Region

#Region "Function readHWCalibData overloaded AllConnectedControlboxList"
    ''' <summary>
    ''' Reads every box of ConnectedControlboxInfoList into dictHWCalibData, keyed by box.
    ''' </summary>
    Protected Function readHWCalibDataAllConnectedControlboxList(ByRef dictHWCalibData As Dictionary(Of clsConnectedControlboxInfo, String), _
                                                        Optional bIncludeCRC As Boolean = False, _
                                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return readHWCalibData(ConnectedControlboxInfoList, dictHWCalibData, bIncludeCRC, dictConnectedControlboxInfoWithErrors)
    End Function


#End Region

#Region "Function readHWCalibData (overloaded)"
    ''' <summary>
    ''' Unlike the write overloads, every box gets an entry in dictHWCalibData, failed ones with an
    ''' empty string, so callers must check dictConnectedControlboxInfoWithErrors to tell them
    ''' apart. Both dictionaries are recreated on each call.
    ''' </summary>
    Protected Function readHWCalibData(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictHWCalibData As Dictionary(Of clsConnectedControlboxInfo, String), _
                                       Optional ByVal bIncludeCRC As Boolean = False, _
                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim enError As enCommunicationErrors = Nothing
        Dim enErrorForConnectedControlboxInfo As enCommunicationErrors = Nothing
        Dim strHWCalibDataForConnectedControlboxInfoError As String

        dictHWCalibData = New Dictionary(Of clsConnectedControlboxInfo, String)
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            strHWCalibDataForConnectedControlboxInfoError = ""
            enErrorForConnectedControlboxInfo = readHWCalibData(oConnectedControlboxInfo, strHWCalibDataForConnectedControlboxInfoError, bIncludeCRC)
            ' Add throws if the list names the same box twice.
            dictHWCalibData.Add(oConnectedControlboxInfo, strHWCalibDataForConnectedControlboxInfoError)

            If enErrorForConnectedControlboxInfo <> 0 Then
                enError = enErrorForConnectedControlboxInfo
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enErrorForConnectedControlboxInfo)
            End If
        Next
        Return enError
    End Function

    ''' <summary>
    ''' Reads the hardware variant data of one initialized box and renders it as uppercase hex, two
    ''' characters per byte.
    ''' </summary>
    Private Function readHWCalibData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strHWCalibData As String, _
                                       Optional ByVal bIncludeCRC As Boolean = False) As enCommunicationErrors
        Dim enError As enCommunicationErrors = enCommunicationErrors.IDWriteError
        Dim aControlInfo() As Byte
        ' Evaluated before the IsInitialized check, so the box's CBIDInfoParser must be usable
        ' even for an uninitialized box.
        Dim expectedResultData As Int32 = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.giuHwVarData)

        strHWCalibData = ""

        ' Uninitialized boxes return DeviceNotRead with an empty string; reads get no
        ' UnknownXCPControlbox fallback, unlike the writes.
        If Not oConnectedControlboxInfo.IsInitialized Then
            Return enCommunicationErrors.DeviceNotRead
        End If

        aControlInfo = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.giuHwVarData)
        ' Zeroing the buffer makes bytes that the low-level read leaves untouched show as 00.
        Array.Clear(aControlInfo, 0, aControlInfo.Length)

        ',since this function was implemented to evaluate a readControlInfo
        'result, then this result shall be used to fill the control info data.
        Dim xcpErrorCode As ControlBoxXCP.EnumXCPErrorPacketCode = ControlBoxXCP.EnumXCPErrorPacketCode.ERR_NONE
        ' Success needs the count returned by readIDDataLowLevel to equal the parser's expected
        ' length exactly; any other count gives IDWriteError.
        If readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.giuHwVarData, aControlInfo, xcpErrorCode) = expectedResultData Then
            Try
                Dim iterationNumber As Integer = 0

                ' With bIncludeCRC the whole buffer is formatted; without it the last two bytes
                ' are left out. For a 58-byte buffer that gives 116 or 112 characters, and 112 is
                ' the length the calibration writes and checkHWCalibData expect.
                If bIncludeCRC Then
                    iterationNumber = aControlInfo.Length - 1
                Else
                    iterationNumber = aControlInfo.Length - 3
                End If

                For i As Integer = 0 To iterationNumber
                    strHWCalibData += Format(aControlInfo(i), "X2")
                Next
                strHWCalibData = strHWCalibData.ToUpper
                enError = enCommunicationErrors.OK
            Catch ex As Exception
                strHWCalibData = ""
                enError = enCommunicationErrors.IDWriteError
            End Try
        Else
            enError = enCommunicationErrors.IDWriteError
        End If
        Return enError
    End Function
#End Region

#Region "Function writeHWCalibData (overloaded)"
    ''' <summary>
    ''' Writes a hex string to FirstConnectedControlboxInfo.
    ''' </summary>
    Protected Function writeHWCalibData(ByVal strHWCalibDataString As String) As enCommunicationErrors
        Return writeHWCalibData(FirstConnectedControlboxInfo, strHWCalibDataString)
    End Function
#End Region

#Region "Function writeHWCalibData overload AllConnectedConnectedControlboxList"
    ''' <summary>
    ''' Writes one hex string to every box in ConnectedControlboxInfoList.
    ''' </summary>
    Protected Function writeHWCalibDataAllConnectedControlboxList(ByVal strHWCalibDataString As String, _
                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return writeHWCalibData(ConnectedControlboxInfoList, strHWCalibDataString, dictConnectedControlboxInfoWithErrors)
    End Function
#End Region

#Region "FunctionwriteHWCalibData(overloadedasstring)"
    ''' <summary>
    ''' The string is validated once per box, so a malformed string fails every box with
    ''' DataFormatMismatch and each one lands in the error dictionary.
    ''' </summary>
    Protected Function writeHWCalibData(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal strHWCalibDataString As String, _
                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim enError As enCommunicationErrors = Nothing
        Dim enErrorForConnectedControlboxInfo As enCommunicationErrors = Nothing

        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            enErrorForConnectedControlboxInfo = writeHWCalibData(oConnectedControlboxInfo, strHWCalibDataString)
            If enErrorForConnectedControlboxInfo <> 0 Then
                enError = enErrorForConnectedControlboxInfo
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enErrorForConnectedControlboxInfo)
            End If
        Next
        Return enError
    End Function

    ''' <summary>
    ''' Same pipeline as the IU characteristic string worker but for 56 bytes: exactly 112 hex
    ''' characters, otherwise DataFormatMismatch.
    ''' </summary>
    Private Function writeHWCalibData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strHWCalibDataString As String) As enCommunicationErrors
        If Not strHWCalibDataString = "" Then

            ',check wether string complies to standards and/or convert it to byte array
            Dim bIsHexString As Boolean = False
            Dim auHWVariantCode() As Byte
            Dim index As Int32 = 0


            ' For example, a 110-character string is rejected here without any character scan.
            If strHWCalibDataString.Length = (56 * 2) Then
                bIsHexString = True
                For index = 0 To strHWCalibDataString.Length - 1
                    If Not "0123456789ABCDEF".ToUpper.Contains(CStr(strHWCalibDataString(index)).ToUpper) Then
                        bIsHexString = False
                    End If
                    If Not bIsHexString Then
                        Exit For
                    End If
                Next

            Else
                Return enCommunicationErrors.DataFormatMismatch
            End If

            If Not bIsHexString Then
                Return enCommunicationErrors.DataFormatMismatch
            End If

            ReDim auHWVariantCode(56 - 1)
            For index = 0 To (56 - 1)
                ' Byte index comes from characters index*2 and index*2+1; "A0" becomes 160.
                auHWVariantCode(index) = CByte(Val("&H" & strHWCalibDataString.Substring(index * 2, 2)))
            Next

            Return writeHWCalibData(oConnectedControlboxInfo, auHWVariantCode)
        Else
            Return enCommunicationErrors.DataFormatMismatch
        End If
    End Function
#End Region

#Region "Function writeHWCalibData (overloaded as byte())"
    ''' <summary>
    ''' Byte-array write to FirstConnectedControlboxInfo.
    ''' </summary>
    Protected Function writeHWCalibData(ByVal aHWCalibData() As Byte) As enCommunicationErrors
        Return writeHWCalibData(FirstConnectedControlboxInfo, aHWCalibData)
    End Function
#End Region

#Region "Function writeHWCalibData overloaded AliConnectedControlboxList"
    Protected Function writeHWCalibDataAllConnectedControlboxList(ByVal aHWCalibData() As Byte, _
                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return writeHWCalibData(ConnectedControlboxInfoList, aHWCalibData, dictConnectedControlboxInfoWithErrors)
    End Function
#End Region

#Region "Function writeHWCalibData (overloaded as byte())"
    ''' <summary>
    ''' Every box is tried; the last nonzero status is returned and each failing box is recorded
    ''' with its status.
    ''' </summary>
    Protected Function writeHWCalibData(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal aHWCalibData() As Byte, _
                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim enError As enCommunicationErrors = Nothing
        Dim enErrorForConnectedControlboxInfo As enCommunicationErrors = Nothing
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            enErrorForConnectedControlboxInfo = writeHWCalibData(oConnectedControlboxInfo, aHWCalibData)

            If enErrorForConnectedControlboxInfo <> 0 Then
                enError = enErrorForConnectedControlboxInfo
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enErrorForConnectedControlboxInfo)
            End If
        Next

        Return enError
    End Function

    ''' <summary>
    ''' Writes exactly 56 bytes to one box; Nothing or any other length gives DataFormatMismatch
    ''' before Connect is called, and only a zero return from WriteHWCalibrationData gives OK.
    ''' </summary>
    Private Function writeHWCalibData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aHWCalibData() As Byte) As enCommunicationErrors
        Dim enError As enCommunicationErrors = enCommunicationErrors.WriteHWCalibDataError
        Dim oControlbox As IControlBox
        ' An uninitialized box is written through a new UnknownXCPControlbox on
        ' CBCommunicationObject.SerialPort, as for the IU characteristic.
        If Not oConnectedControlboxInfo.IsInitialized Then
            oControlbox = New UnknownXCPControlbox(CBCommunicationObject.SerialPort)
        Else
            oControlbox = oConnectedControlboxInfo.Controlbox
        End If

        If aHWCalibData Is Nothing Then
            Return enCommunicationErrors.DataFormatMismatch
        End If


        If (Not (aHWCalibData.Length = (56))) Then
            Return enCommunicationErrors.DataFormatMismatch
        End If

        For iByteCounter As Int32 = 0 To aHWCalibData.Length - 1

        Next

        ' Same connect-and-wait as the IU characteristic write: up to 7 liveness checks, then the
        ' write is attempted regardless.
        If oControlbox.Connect() <> 0 Then
            Dim iCounter As Int32 = 0
            Do Until iCounter >= 7 Or checkCBIsAlive(oConnectedControlboxInfo, False, Nothing)
                Thread.Sleep(C_DONGLEDATA_FILENAME_SIZE)
                iCounter += 1
            Loop
        End If

        ' Any nonzero device return collapses to WriteHWCalibDataError.
        If oControlbox.WriteHWCalibrationData(aHWCalibData) = 0 Then
            enError = enCommunicationErrors.OK
        Else
            enError = enCommunicationErrors.WriteHWCalibDataError
        End If
        Return enError
    End Function
#End Region

#End Region

#Region "HWCalibDataMerging Related"
#Region "Function mergeHWCalibDataString"
    ''' <summary>
    ''' Merges into and writes to FirstConnectedControlboxInfo.
    ''' </summary>
    Protected Function mergeAndWriteHWCalibData(ByVal strHWCalibDataString As String, _
                                                ByVal strHWCalibDataMergePattern As String) As enCommunicationErrors
        Return mergeAndWriteHWCalibData(FirstConnectedControlboxInfo, strHWCalibDataString, strHWCalibDataMergePattern)
    End Function
#End Region

#Region "Function mergeAndWriteHWCalibData overloaded AllConnectedControlboxList"
    Protected Function mergeAndWriteHWCalibDataAllConnectedControlboxList(ByVal strHWCalibDataString As String, _
                                                     ByVal strHWCalibDataMergePattern As String, _
                                                     Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return mergeAndWriteHWCalibData(ConnectedControlboxInfoList, strHWCalibDataString, strHWCalibDataMergePattern, dictConnectedControlboxInfoWithErrors)
    End Function
#End Region

#Region "Function mergeAndWriteHWCalibData"
    ''' <summary>
    ''' Runs read, merge and write per box with the same pattern; each box merges against its own
    ''' uploaded data, so the written bytes can differ between boxes.
    ''' </summary>
    Protected Function mergeAndWriteHWCalibData(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal strHWCalibDataString As String, _
                                                ByVal strHWCalibDataMergePattern As String, _
                                                Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim enError As enCommunicationErrors = Nothing
        Dim enErrorForConnectedControlboxInfo As enCommunicationErrors = Nothing

        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            enErrorForConnectedControlboxInfo = mergeAndWriteHWCalibData(oConnectedControlboxInfo, strHWCalibDataString, strHWCalibDataMergePattern)

            If enErrorForConnectedControlboxInfo <> 0 Then
                enError = enErrorForConnectedControlboxInfo
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enErrorForConnectedControlboxInfo)
            End If
        Next
        Return enError
    End Function

    ''' <summary>
    ''' Steps run strictly in order and stop at the first non-OK status, which is returned: the
    ''' box's current data is read, merged with the new string, and the merged string goes through
    ''' the validating string write.
    ''' </summary>
    Private Function mergeAndWriteHWCalibData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strHWCalibDataString As String, _
                                             ByVal strHWCalibDataMergePattern As String) As enCommunicationErrors

        Dim enError As enCommunicationErrors = Nothing
        Dim strUploadedHWCalibDataString As String = ""
        Dim strMergeHWCalibDataStringError As String = ""


        ' bIncludeCRC False drops the last two bytes so the uploaded string can match the length
        ' mergeHWCalibData checks.
        enError = readHWCalibData(oConnectedControlboxInfo, strUploadedHWCalibDataString, False)
        If enError = enCommunicationErrors.OK Then

            ' strMergeHWCalibDataStringError must start empty, because the merge appends to its
            ' ByRef output instead of resetting it.
            enError = mergeHWCalibData(strHWCalibDataString, strUploadedHWCalibDataString, strHWCalibDataMergePattern, strMergeHWCalibDataStringError)
            If enError = enCommunicationErrors.OK Then
                enError = writeHWCalibData(oConnectedControlboxInfo, strMergeHWCalibDataStringError)
            End If
        End If

        Return enError
    End Function
#End Region

#Region "Function mergeHWCalibData"
    ''' <summary>
    ''' Builds a merged hex string from a pattern of tokens, each an optional decimal count followed
    ''' by '*' for bytes from strHWCalibDataString or '#' for bytes from strUploadedHWCalibData; a
    ''' bare marker counts as 1. Counts must add up to 56 and both inputs must be 112 characters.
    ''' Example: "4*52#" copies characters 0 to 7 from the new data and 8 to 111 from the uploaded
    ''' data.
    ''' </summary>
    Protected Function mergeHWCalibData(ByVal strHWCalibDataString As String, ByVal strUploadedHWCalibData As String, ByVal strHWCalibDataMergePattern As String, _
                                        ByRef strMergedHWCalibDataString As String) As enCommunicationErrors
        Dim enError As enCommunicationErrors = Nothing
        Dim bNumberStarted As Boolean = False
        Dim iCountDataBytes As Int32 = 0
        Dim iDataCounter As Int32 = 0
        Dim strNbrTmpString As String = ""
        Dim iTmpNbrValue As Int32 = 0
        Dim oPrevChar As Char = "-"c
        Dim lstMergePattern As New List(Of String)

        Try
            ' First pass tokenizes the pattern into lstMergePattern and sums byte counts in
            ' iCountDataBytes; the first character that is neither digit, '*' nor '#' stops with
            ' WrongIUCharacteristicMergeString.
            For Each char_tmpChar In strHWCalibDataMergePattern
                If char_tmpChar >= CChar("0") And char_tmpChar <= CChar("9") Then
                    bNumberStarted = True
                    strNbrTmpString &= char_tmpChar
                Else
                    ' A number followed by a marker becomes one token, for example "12#"; leading
                    ' zeros vanish through CInt.
                    If (char_tmpChar = "*"c Or char_tmpChar = "#"c) And bNumberStarted Then
                        bNumberStarted = False
                        iTmpNbrValue = CInt(strNbrTmpString)
                        lstMergePattern.Add(iTmpNbrValue.ToString & char_tmpChar.ToString)
                        oPrevChar = char_tmpChar
                    ElseIf (char_tmpChar = "*"c Or char_tmpChar = "#"c) And Not bNumberStarted Then
                        iTmpNbrValue = 1
                        If Not char_tmpChar = oPrevChar Then
                            lstMergePattern.Add("1" & char_tmpChar.ToString)
                            oPrevChar = char_tmpChar
                        Else
                            'oPrevChar is included in last substring in lstMergePattern
                            lstMergePattern(lstMergePattern.Count - 1) = CStr(CInt(lstMergePattern.Item(lstMergePattern.Count - 1).Remove(lstMergePattern.Item(lstMergePattern.Count - 1).Length - 1, 1)) + 1) & char_tmpChar
                        End If
                    Else
                        'erroneous format
                        enError = enCommunicationErrors.WrongIUCharacteristicMergeString
                        Exit For
                    End If
                    ' Digits after the last marker never reach this point, so they are neither
                    ' counted nor turned into a token.
                    iCountDataBytes += iTmpNbrValue
                    strNbrTmpString = ""
                End If
            Next

            ' Success here is the enum's zero value; &H38 * 2 is the same 112 as 56 * 2.
            If enError = enCommunicationErrors.OK Then
                If Not iCountDataBytes = 56 Then
                    enError = enCommunicationErrors.WrongIUCharacteristicMergeString
                ElseIf Not strHWCalibDataString.Length = (&H38 * 2) Then
                    enError = enCommunicationErrors.DataFormatMismatch
                ElseIf strUploadedHWCalibData.Length <> (&H38 * 2) Then
                    enError = enCommunicationErrors.DataFormatMismatch
                End If
            End If

            If enError = enCommunicationErrors.OK Then
                Dim i As Int32 = 0
                For Each charnbr In lstMergePattern
                    ' pospart is the token's byte count; i advances by twice that, so each token
                    ' continues where the previous one ended, at the same offset in both source
                    ' strings.
                    Dim pospart As Int32 = CInt(charnbr.Remove(charnbr.Length - 1, 1))

                    Select Case CChar(charnbr.Substring(charnbr.Length - 1, 1))
                        Case "*"c
                            strMergedHWCalibDataString &= strHWCalibDataString.Substring(i, pospart * 2)
                        Case "#"c
                            strMergedHWCalibDataString &= strUploadedHWCalibData.Substring(i, pospart * 2)
                        Case Else
                            enError = enCommunicationErrors.WrongIUCharacteristicMergeString
                            Exit For
                    End Select
                    i += pospart * 2
                Next
            End If

        Catch ex As Exception
            ' Any exception, for example CInt overflow on a very long digit run, becomes
            ' GenericError; the output may already hold partial text then.
            enError = enCommunicationErrors.GenericError
        End Try

        Return enError
    End Function
#End Region


#End Region

#Region "Display Control box name"
#Region "Function readDisplayedControlboxName (overloaded)"

    ''' <summary>
    ''' Synchronized locks the handler instance, so these public reads do not overlap on the same
    ''' handler.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function readDisplayedControlboxName(ByVal oPSC As clsParameterSetCollection) As Boolean
        Return readDisplayedControlboxName(FirstConnectedControlboxInfo, oPSC)
    End Function

    ''' <summary>
    ''' Stores the read name on oPSC, or an empty name when the read fails; oPSC may be Nothing, and
    ''' then only the success flag is returned.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function readDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oPSC As clsParameterSetCollection) As Boolean
        Dim strDisplayedControlboxName As String = ""
        Dim bReadDisplayedControlboxNameSuccess As Boolean = False

        bReadDisplayedControlboxNameSuccess = readDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName)
        If (Not oPSC Is Nothing) And bReadDisplayedControlboxNameSuccess Then
            oPSC.DisplayedControlboxName = strDisplayedControlboxName
        ElseIf Not oPSC Is Nothing Then
            oPSC.DisplayedControlboxName = ""
        End If
        Return bReadDisplayedControlboxNameSuccess

    End Function
#End Region
#Region "Function readDisplayedControlboxName (overloaded)"
    ''' <summary>
    ''' Reads the name of FirstConnectedControlboxInfo into the ByRef string.
    ''' </summary>
    Protected Function readDisplayedControlboxName(ByRef strDisplayedControlboxName As String) As Boolean
        Return readDisplayedControlboxName(FirstConnectedControlboxInfo, strDisplayedControlboxName)
    End Function
#End Region
#Region "Function readDisplayedControlboxName overload AllConnectedControlboxList"
    Protected Function readDisplayedControlboxNameAllConnectedControlboxList(ByRef dictDisplayedControlboxName As Dictionary(Of clsConnectedControlboxInfo, String), _
                                                        Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Return readDisplayedControlboxName(ConnectedControlboxInfoList, dictDisplayedControlboxName, lstConnectedControlboxInfoWithErrors)
    End Function
#End Region

#Region "Function readDisplayedControlboxName(overloaded as byte())"
    ''' <summary>
    ''' Returns False if any box failed. Only successful boxes enter dictDisplayedControlboxName,
    ''' failing ones go to the error list, and both collections are recreated on every call.
    ''' </summary>
    Protected Function readDisplayedControlboxName(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictDisplayedControlboxName As Dictionary(Of clsConnectedControlboxInfo, String), _
                                                        Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Dim bIsDisplayedControlboxNameRead As Boolean = True
        Dim strDisplayedControlboxName As String = ""

        lstConnectedControlboxInfoWithErrors = New List(Of clsConnectedControlboxInfo)
        dictDisplayedControlboxName = New Dictionary(Of clsConnectedControlboxInfo, String)

        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            strDisplayedControlboxName = ""
            If readDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName) Then
                dictDisplayedControlboxName.Add(oConnectedControlboxInfo, strDisplayedControlboxName)
            Else
                bIsDisplayedControlboxNameRead = False
                lstConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo)
            End If
        Next
        Return bIsDisplayedControlboxNameRead
    End Function

    ''' <summary>
    ''' Reads the displayed name bytes through readAndRetryIDDataLowLevel; only when
    ''' expectedResultData afterwards equals the parser's length are the bytes decoded as ASCII and
    ''' trimmed of NUL characters at both ends.
    ''' </summary>
    Private Function readDisplayedControlboxName(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strDisplayedControlboxName As String) As Boolean
        Dim aControlInfo() As Byte
        Dim expectedResultData As Int32 = 0
        Dim iLength As Int32 = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.giuDisplayedCBName)

        strDisplayedControlboxName = ""

        If Not oConnectedControlboxInfo.IsInitialized Then
            Return False
        End If

        aControlInfo = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.giuDisplayedCBName)
        Array.Clear(aControlInfo, 0, aControlInfo.Length)

        Dim xcpErrorCode As ControlBoxXCP.EnumXCPErrorPacketCode = ControlBoxXCP.EnumXCPErrorPacketCode.ERR_NONE
        ' expectedResultData starts at 0 and is compared with iLength after this call.
        readAndRetryIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.giuDisplayedCBName, aControlInfo, expectedResultData, 1, xcpErrorCode)

        ' A length mismatch returns False with the name left empty.
        If expectedResultData = iLength Then
            strDisplayedControlboxName = Encoding.ASCII.GetString(aControlInfo, 0, iLength).Trim(Chr(0))
        Else
            Return False
        End If

        ' A zero length counts as failure even when the lengths matched; a name made only of NUL
        ' bytes still returns True with an empty string.
        Return expectedResultData > 0

    End Function

    ''' <summary>
    ''' Copies the read name into DisplayedControlboxName. A non-empty name forces True; an empty
    ''' name resets the property to "" and keeps the read's own result, which can be True for an
    ''' all-NUL name.
    ''' </summary>
    Private Function readAndSetDisplayedControlboxNameToConnectedCBInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
        Dim strDisplayedControlboxName As String = ""
        Dim bOK As Boolean = False

        bOK = readDisplayedControlboxName(oConnectedControlboxInfo, strDisplayedControlboxName)
        If Not strDisplayedControlboxName = "" Then
            oConnectedControlboxInfo.DisplayedControlboxName = strDisplayedControlboxName
            bOK = True
        Else
            oConnectedControlboxInfo.DisplayedControlboxName = ""
        End If
        Return bOK
    End Function
#End Region

#Region "Sub writeDisplayedControlboxName"
    ''' <summary>
    ''' Writes the name to FirstConnectedControlboxInfo.
    ''' </summary>
    Protected Function writeDisplayedControlboxName(ByVal strDisplayedControlboxName As String) As Boolean
        Return writeDisplayedControlboxName(FirstConnectedControlboxInfo, strDisplayedControlboxName)
    End Function
#End Region
#End Region

End Class
End Namespace
