' Reads and writes identification data on one or more connected control boxes, and clears their
' statistics, fault and current logs. Each operation has three layers. A private worker takes one
' clsConnectedControlboxInfo and does the actual I/O. A protected shortcut routes to
' FirstConnectedControlboxInfo. A list overload runs the worker over ConnectedControlboxInfoList
' or a given list and collects failing boxes in a dictionary. Reads all follow one order: size a
' buffer through the box's CBIDInfoParser, zero it, fill it with readIDDataLowLevel, then decode
' it into a Version, a branding enum or an uppercase hex string. Writes of the internal product
' info validate a hex string, turn it into eight bytes and send them through the box's
' IControlBox. IU characteristic files are loaded and saved by XmlZipFileHandler.
Option Explicit On
Option Strict On

Imports Garrovik.Communication.ControlBoxXCP
Imports Garrovik.Communication

Namespace CommHigh

Partial Public MustInherit Class clsCommunicationBaseHandler

#Region "Class members"

#Region "declarations"
    'CONSTANT MEMBERS

#End Region

#End Region

#Region "Private methods"
    ''' <summary>
    ''' Liest die Firmwareversion aus den Identdaten
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <param name="oFWVersion"></param>
    ''' <returns>true / false</returns>
    ''' <remarks></remarks>
    Private Function readIDFWVersion(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oFWVersion As Version) As Boolean
        ' Decodes the first four bytes of the Id block into a Version. The result is True only
        ' when readIDDataLowLevel reports a non-negative count and decoding does not throw.
        Dim bSuccess As Boolean = False

        Dim iNumberOfReadBytes As Integer = 0

        'get Id
        Dim bIDTemp As Byte() = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.Id)
        ' The buffer is zeroed before the read, so any bytes the read leaves unfilled decode as 0.
        Array.Clear(bIDTemp, 0, bIDTemp.Length)

        'Read Id
        iNumberOfReadBytes = readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.Id, bIDTemp, EnumXCPErrorPacketCode.Undefined)

        Try
            ' Any non-negative count passes, including 0, and the count is not compared with four.
            ' Bytes 2, 5, 0x34, 0x12 give major 2, minor 5 and build (0x12 << 8) + 0x34 = 4660, so
            ' version 2.5.4660; bytes 2 and 3 form a little-endian 16-bit build number.
            If iNumberOfReadBytes >= 0 Then
                'build version number
                oFWVersion = New Version(CInt(bIDTemp(0)), CInt(bIDTemp(1)), (CInt(bIDTemp(3)) << 8) + bIDTemp(2))
                bSuccess = True
            Else
                'schlechter Wert nachgelagerter funktionen kann vermieden werden
                oFWVersion = New Version(0, 0, 0)
                ' On a failed read the caller still gets the non-null 0.0.0 version, but the
                ' result stays False.
                bSuccess = False
            End If
        Catch ex As Exception
            ' A buffer shorter than four bytes throws IndexOutOfRangeException and lands here.
            ' oFWVersion is then not assigned and keeps whatever the caller passed in.
            bSuccess = False
        End Try

        Return bSuccess
    End Function

    ''' <summary>
    ''' Ermittelt das Branding aus der SWS
    ''' </summary>
    ''' <remarks></remarks>
    Private Function readAndSetBranding(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As Boolean
        'Branding
        Dim oBranding As ObjectData.enBranding = ObjectData.enBranding.Undefined

        ' readIDBrandingParsed yields Undefined on every failure path; the branch below replaces
        ' that with Standard before storing.
        Dim bSuccess As Boolean = readIDBrandingParsed(oConnectedControlboxInfo, oBranding)

        If bSuccess Then
            ' Only a successful read stores the decoded brand on the box.
            oConnectedControlboxInfo.Branding = oBranding
            Return bSuccess
        Else
            'schlechter Wert nachgelagerter funktionen kann vermieden werden
            oConnectedControlboxInfo.Branding = ObjectData.enBranding.Standard
            ' After a failure the box carries Standard, so later code sees a usable brand, but
            ' False is still returned so callers can tell the value is a fallback.
            Return bSuccess
        End If

    End Function

    ''' <summary>
    ''' liest das Branding aus der SWS und formatiert es aufs Enum
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <param name="oBrandingEn"></param>
    ''' <returns>true / false</returns>
    ''' <remarks></remarks>
    Private Function readIDBrandingParsed(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oBrandingEn As ObjectData.enBranding) As Boolean

        Dim iNumberOfReadBytes As Integer = 0

        ' An uninitialised box is not queried at all. It yields Undefined and False with no retry.
        If Not oConnectedControlboxInfo.IsInitialized Then
            oBrandingEn = ObjectData.enBranding.Undefined
            Return False
        Else

            'get Branding
            Dim abBrandingTemp As Byte() = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.Branding)
            ' Zeroed so that bytes left unfilled by the read count as 0 in the Int32 conversion.
            Array.Clear(abBrandingTemp, 0, abBrandingTemp.Length)

            'Read branding
            iNumberOfReadBytes = readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.Branding, abBrandingTemp, EnumXCPErrorPacketCode.Undefined)

            If iNumberOfReadBytes >= 0 Then
                Dim iBrandingInt As Integer = 0
                ' The whole buffer from offset 0 is folded into a single Int32; the final argument
                ' is passed as False.
                iBrandingInt = Tools.Utilities.clsConvert.convertByteArray2Int32(abBrandingTemp, 0, abBrandingTemp.Length, False)

                ' CType to an enum does not check that the value is a defined member, so an
                ' unknown code from the box passes through unchanged as an enum value.
                oBrandingEn = CType(iBrandingInt, ObjectData.enBranding)
            ElseIf checkCBIsAlive(oConnectedControlboxInfo, False, Communication.Communication.EnumDeviceClass.ControlBox) Then
                ' When the first read fails but checkCBIsAlive reports the box, the read is
                ' repeated up to three times and stops at the first non-negative count. For
                ' example, retries that fail, fail, then succeed cost two 2 ms sleeps.
                For retries = 0 To 2
                    iNumberOfReadBytes = readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.Branding, abBrandingTemp, EnumXCPErrorPacketCode.Undefined)
                    If iNumberOfReadBytes >= 0 Then
                        Exit For
                    Else
                        ' The sleep also follows the last failed attempt, so three failed retries
                        ' wait 6 ms in total.
                        Threading.Thread.Sleep(2)
                    End If
                Next

                ' Only the final attempt's count decides. The buffer is not re-zeroed between
                ' attempts.
                If iNumberOfReadBytes >= 0 Then
                    Dim iBrandingInt As Integer = 0
                    iBrandingInt = Tools.Utilities.clsConvert.convertByteArray2Int32(abBrandingTemp, 0, abBrandingTemp.Length, False)

                    oBrandingEn = CType(iBrandingInt, ObjectData.enBranding)
                Else
                    oBrandingEn = ObjectData.enBranding.Undefined
                    Return False
                End If
            Else
                ' A box that fails the read and does not answer checkCBIsAlive gets no retries.
                oBrandingEn = ObjectData.enBranding.Undefined
                Return False
            End If

        End If

        ' Reached only from the two successful decode paths.
        Return True

    End Function
#End Region
    
#Region "Internal Product Info"

    ''' <summary>
    ''' Acts on the single box FirstConnectedControlboxInfo.
    ''' </summary>
    Protected Function readInternalProductInfo(ByRef oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors
        Return readInternalProductInfo(FirstConnectedControlboxInfo, oInternalProductInfo)
    End Function
    ''' <summary>
    ''' Applies the same read to every entry of ConnectedControlboxInfoList.
    ''' </summary>
    Protected Function readInternalProductInfoAllConnectedControlboxList(ByRef oInternalProductInfo As SInternalProductInfo, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return readInternalProductInfo(ConnectedControlboxInfoList, oInternalProductInfo, dictConnectedControlboxInfoWithErrors)
    End Function
    Protected Function readInternalProductInfo(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef oInternalProductInfo As SInternalProductInfo, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Starts at NoError, so an empty list returns NoError with an empty error dictionary.
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.NoError
        ' The caller's dictionary is replaced, not added to. A box listed twice that fails both
        ' times makes Add throw ArgumentException.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            ' The shared output is overwritten by every box. After the loop it holds the last
            ' box's value, or a default SInternalProductInfo if that box failed.
            Dim eError = readInternalProductInfo(oConnectedControlboxInfo, oInternalProductInfo)
            If eError <> enCommunicationErrors.NoError Then
                ' Each failure overwrites eRetVal, so the return value is the error of the last
                ' failing box in list order.
                eRetVal = eError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, eError)
            End If
        Next oConnectedControlboxInfo
        Return eRetVal
    End Function
    Private Function readInternalProductInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors

        Dim strInternalProductinfo As String = ""
        ' A default struct is assigned first so the output is defined even when the read fails.
        oInternalProductInfo = New SInternalProductInfo()

        Dim eRetVal As enCommunicationErrors = readInternalProductInfo(oConnectedControlboxInfo, strInternalProductinfo)
        If eRetVal = enCommunicationErrors.NoError Then
            ' Only a successful read builds the struct, from the hex string produced by the string
            ' overload.
            oInternalProductInfo = New SInternalProductInfo(strInternalProductinfo)
        End If

        Return eRetVal

    End Function

    ''' <summary>
    ''' Reads the internal product info parameter (ID 31) of the control box. Corresponds to MAC address, if a GSM modem is connected.
    ''' </summary>
    ''' <param name="strInternalProductInfo">String containing the collected contents of bytes</param>
    ''' <returns>Error number or Negative Value in case of Failure</returns>
    ''' <remarks>
    ''' </remarks>
    Protected Function readInternalProductInfo(ByRef strInternalProductInfo As String, Optional ByVal bIncludeCRC As Boolean = False) As enCommunicationErrors
        Return readInternalProductInfo(FirstConnectedControlboxInfo, strInternalProductInfo, bIncludeCRC)
    End Function
    Protected Function readInternalProductInfoAllConnectedControlboxList(ByRef strInternalProductInfo As String, Optional ByVal bIncludeCRC As Boolean = False, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Runs the string read over ConnectedControlboxInfoList, keeping the CRC choice.
        Return readInternalProductInfo(ConnectedControlboxInfoList, strInternalProductInfo, bIncludeCRC, dictConnectedControlboxInfoWithErrors)
    End Function
    Protected Function readInternalProductInfo(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef strInternalProductInfo As String, Optional ByVal bIncludeCRC As Boolean = False, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.NoError
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            ' The string is reset and refilled per box. It ends with the last box's string, which
            ' is empty if that box failed.
            Dim eError = readInternalProductInfo(oConnectedControlboxInfo, strInternalProductInfo, bIncludeCRC)
            If eError <> enCommunicationErrors.NoError Then
                eRetVal = eError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, eError)
            End If
        Next oConnectedControlboxInfo
        Return eRetVal
    End Function
    Private Function readInternalProductInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strInternalProductInfo As String, Optional ByVal bIncludeCRC As Boolean = False) As enCommunicationErrors
        ' Defaults to DataParsingError; only a read of exactly the expected length can change it
        ' to NoError.
        Dim oStatus As enCommunicationErrors = enCommunicationErrors.DataParsingError
        Dim aReadBytes As Byte()
        ' The expected length is the parser's result code length for SecurityTransponder, the same
        ' ID used for the buffer and the read below.
        Dim iNumberOfRequestedBytes As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.SecurityTransponder)

        'Daten erst initializeren, falls Mitglied einer Klasse initializieren
        strInternalProductInfo = ""

        'Check if Controlbox has been initialized
        If Not oConnectedControlboxInfo.IsInitialized Then
            ' Returned before any I/O, with the output string already emptied.
            Return enCommunicationErrors.ErrorSerialPortNotOpen
        End If

        aReadBytes = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.SecurityTransponder)

        ' Zeroed so unfilled positions format as 00.
        Array.Clear(aReadBytes, 0, aReadBytes.Length)

        Dim iNumberOfReadBytes As Integer = readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.SecurityTransponder, aReadBytes, EnumXCPErrorPacketCode.Undefined)
        ' Exact equality is required: a short read, a long read or a negative error count all end
        ' as DataParsingError.
        If iNumberOfReadBytes = iNumberOfRequestedBytes Then
            Try
                Dim iMaxIndex As Integer = 0
                ' With bIncludeCRC every byte is converted; otherwise the last two bytes are left
                ' out. A 10-byte buffer gives indices 0 to 9, which is 20 characters, or indices 0
                ' to 7, which is 16 characters.
                If bIncludeCRC Then
                    iMaxIndex = aReadBytes.Length - 1
                Else
                    iMaxIndex = aReadBytes.Length - 3
                End If

                For i As Integer = 0 To iMaxIndex
                    ' "X2" writes each byte as exactly two hex digits, so 10 becomes 0A. The
                    ' string length is therefore twice the number of bytes converted.
                    strInternalProductInfo &= Format(aReadBytes(i), "X2")
                Next i
                strInternalProductInfo = strInternalProductInfo.ToUpper()

                oStatus = enCommunicationErrors.NoError

            Catch ex As Exception
                ' The partial string is discarded, so a half-built value is not returned.
                strInternalProductInfo = ""
                oStatus = enCommunicationErrors.DataParsingError
            End Try
        Else
            oStatus = enCommunicationErrors.DataParsingError
        End If

        Return oStatus
    End Function

    Protected Function writeInternalProductInfo(ByVal oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors
        ' Writes to the single box FirstConnectedControlboxInfo.
        Return writeInternalProductInfo(FirstConnectedControlboxInfo, oInternalProductInfo)
    End Function
    Protected Function writeInternalProductInfoAllConnectedControlboxList(ByVal oInternalProductInfo As SInternalProductInfo, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return writeInternalProductInfo(ConnectedControlboxInfoList, oInternalProductInfo, dictConnectedControlboxInfoWithErrors)
    End Function
    Protected Function writeInternalProductInfo(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal oInternalProductInfo As SInternalProductInfo, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Same loop pattern as the read list overloads. An empty list gives NoError, and the last
        ' failing box's error is returned.
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.NoError
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            ' The same value is written to every box. A failure on one box does not stop the
            ' writes to the rest.
            Dim eError = writeInternalProductInfo(oConnectedControlboxInfo, oInternalProductInfo)
            If eError <> enCommunicationErrors.NoError Then
                eRetVal = eError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, eError)
            End If
        Next oConnectedControlboxInfo
        Return eRetVal
    End Function
    Private Function writeInternalProductInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oInternalProductInfo As SInternalProductInfo) As enCommunicationErrors
        ' The struct is turned into text with ToHexString and goes through the string path, so it
        ' faces the same length and hex checks.
        Return writeInternalProductInfo(oConnectedControlboxInfo, oInternalProductInfo.ToHexString())
    End Function
    ''' <summary>
    ''' Writes the internal product info parameter (ID 31, SecurityTransponder) to the control box. Corresponds to MAC address, if GSM modem is connected.
    ''' </summary>
    ''' <param name="strInternalProductInfo">String containing the collected contents of bytes</param>
    ''' <returns>Errorcodes or 0 in case of success</returns>
    ''' <remarks></remarks>
    Protected Function writeInternalProductInfo(ByVal strInternalProductInfo As String) As enCommunicationErrors
        Return writeInternalProductInfo(FirstConnectedControlboxInfo, strInternalProductInfo)
    End Function
    Protected Function writeInternalProductInfoAllConnectedControlboxList(ByVal strInternalProductInfo As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Runs the string write over ConnectedControlboxInfoList.
        Return writeInternalProductInfo(ConnectedControlboxInfoList, strInternalProductInfo, dictConnectedControlboxInfoWithErrors)
    End Function
    Protected Function writeInternalProductInfo(ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal strInternalProductInfo As String, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.NoError
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            ' Each box receives the same string and is validated and parsed separately.
            Dim eError = writeInternalProductInfo(oConnectedControlboxInfo, strInternalProductInfo)
            If eError <> enCommunicationErrors.NoError Then
                eRetVal = eError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, eError)
            End If
        Next oConnectedControlboxInfo
        Return eRetVal
    End Function
    Private Function writeInternalProductInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strInternalProductInfo As String) As enCommunicationErrors
        Dim oRetVal As enCommunicationErrors

        ' An empty string is rejected with ErrorWrongControlboxSettingValue before any length
        ' check.
        If strInternalProductInfo <> "" Then
            Dim bIsHexSeparatedString As Boolean = False

            ' The length must equal C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE exactly. Any
            ' other length returns at once without contacting the box.
            If strInternalProductInfo.Length = C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE Then
                bIsHexSeparatedString = True
                For i As Integer = 0 To strInternalProductInfo.Length - 1
                    ' Case-insensitive hex test: each character is upper-cased and looked up in
                    ' the digit set, and the first non-hex character ends the scan.
                    If Not "0123456789ABCDEF".ToUpper().Contains(CStr(strInternalProductInfo.Chars(i)).ToUpper()) Then
                        bIsHexSeparatedString = False
                    End If
                    If bIsHexSeparatedString = False Then
                        Exit For
                    End If
                Next i

            Else
                Return enCommunicationErrors.ErrorWrongControlboxSettingValue
            End If

            If bIsHexSeparatedString = True Then
                ' Upper bound 7 gives the eight bytes that the byte overload requires.
                Dim abInternalProductInfo(7) As Byte
                For i As Integer = 0 To 7
                    ' Character pairs at offsets 0, 2, … 14 are read as hex through Val with an &H
                    ' prefix, so "0A1B…" yields 0x0A, 0x1B and so on. Only the first 16 characters
                    ' are used.
                    abInternalProductInfo(i) = CByte(Val("&H" & strInternalProductInfo.Substring((i * 2), 2)))
                Next

                ' The byte overload performs the actual write and reports the box's answer.
                oRetVal = writeInternalProductInfo(oConnectedControlboxInfo, abInternalProductInfo)
            Else
                oRetVal = enCommunicationErrors.ErrorWrongControlboxSettingValue
            End If
        Else
            oRetVal = enCommunicationErrors.ErrorWrongControlboxSettingValue
        End If

        Return oRetVal
    End Function
    Private Function writeInternalProductInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aInternalProductInfo As Byte()) As enCommunicationErrors
        ' Starts as not responding; only a zero result from WriteInternalProductInfo turns it into
        ' NoError.
        Dim oRetVal As enCommunicationErrors = enCommunicationErrors.ErrorControlboxNotResponding
        Dim oControlbox As Communication.IControlBox

        'Test der Kommunikation
        If Not oConnectedControlboxInfo.IsInitialized Then
            ' An uninitialised box is written through a fresh UnknownXCPControlbox on
            ' CBCommunicationObject.SerialPort instead of the stored Controlbox.
            oControlbox = New Communication.UnknownXCPControlbox(CBCommunicationObject.SerialPort)
        Else
            'Test der Kommunikation
            oControlbox = oConnectedControlboxInfo.Controlbox
        End If

        ' Nothing and any length other than 8 are rejected after the control box object is chosen
        ' but before Connect is called.
        If aInternalProductInfo Is Nothing Then
            Return enCommunicationErrors.ErrorWrongControlboxSettingValue
        End If

        If Not aInternalProductInfo.Length = 8 Then
            Return enCommunicationErrors.ErrorWrongControlboxSettingValue
        End If

        ' A non-zero Connect result does not abort; the box is polled with checkCBIsAlive instead.
        ' VB Or does not short-circuit, so the check runs at every loop test, including the one
        ' where iRetry has reached 3. That gives up to four checks and three 50 ms sleeps.
        If oControlbox.Connect() <> 0 Then
            Dim iRetry As Integer = 0
            Do Until iRetry >= 3 Or checkCBIsAlive(oConnectedControlboxInfo, False, Communication.Communication.EnumDeviceClass.ControlBox)
                Threading.Thread.Sleep(50)
                iRetry += 1
            Loop
        End If

        ' The write is attempted whatever the polling found. Only 0 counts as success; any other
        ' value maps to ErrorControlboxNotResponding.
        If oControlbox.WriteInternalProductInfo(aInternalProductInfo) = 0 Then
            oRetVal = enCommunicationErrors.NoError
        Else
            oRetVal = enCommunicationErrors.ErrorControlboxNotResponding
        End If

        Return oRetVal 'No Exception was raised
    End Function

#End Region

    ''' <summary>
    ''' Clears the control box's drive statistics
    ''' </summary>
    ''' <returns>Error number or Negative Value in case of Failure</returns>
    ''' <remarks></remarks>
    Protected Function clearDriveStatistics() As enCommunicationErrors
        ' Clears the statistics of FirstConnectedControlboxInfo only.
        Return clearDriveStatistics(FirstConnectedControlboxInfo)
    End Function
    '''<summary>
    '''Clears the control box's drive statistics for all connected control boxes
    '''</summary>
    '''<returns>Error number or Negative Value in case of Failure</returns>
    '''<remarks></remarks>
    Protected Function clearDriveStatisticsAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return clearDriveStatistics(ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
    End Function
    ''' <summary>
    ''' Clears the control box's drive statistics for given control boxes
    ''' </summary>
    ''' <returns>Error number or Negative Value in case of Failure</returns>
    ''' <remarks></remarks>
    Protected Function clearDriveStatistics(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Starts at NoError; an empty list returns NoError and an empty dictionary.
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.NoError
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            ' Every box is cleared even after an earlier box failed. The last failure's code is
            ' returned and every failing box is recorded.
            Dim eError = clearDriveStatistics(oConnectedControlboxInfo)
            If eError <> enCommunicationErrors.NoError Then
                eRetVal = eError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, eError)
            End If
        Next oConnectedControlboxInfo
        Return eRetVal
    End Function
    '''<summary>
    '''Clears the control box's drive statistics, private implementation
    '''</summary>
    '''<returns>Error number or Negative Value in case of Failure</returns>
    '''<remarks></remarks>
    Private Function clearDriveStatistics(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim oRetVal As enCommunicationErrors = enCommunicationErrors.NoError

        ' Only a negative return counts as failure, so 0 and positive values both give NoError.
        ' There is no IsInitialized branch here; the stored Controlbox is called directly.
        If oConnectedControlboxInfo.Controlbox.ClearDriveStatistics() < 0 Then
            oRetVal = enCommunicationErrors.ErrorWithControlbox_SaveCommand
        End If

        Return oRetVal
    End Function
    ''' <summary>
    ''' Clears the control box's fault memory
    ''' </summary>
    ''' <returns>Error number or Negative Value in case of Failure</returns>
    ''' <remarks></remarks>
    Protected Function clearFaultMemory() As enCommunicationErrors
        Return clearFaultMemory(FirstConnectedControlboxInfo)
    End Function
    '''<summary>
    '''Clears the control box's fault memory for all connected control boxes
    '''</summary>
    '''<returns>Error number or Negative Value in case of Failure</returns>
    '''<remarks></remarks>
    Protected Function clearFaultMemoryAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return clearFaultMemory(ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
    End Function
    ''' <summary>
    ''' Clears the control box's fault memory for given control boxes
    ''' </summary>
    ''' <returns>Error number or Negative Value in case of Failure</returns>
    ''' <remarks></remarks>
    Protected Function clearFaultMemory(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Same aggregation as the drive statistics list overload: every box is attempted and the
        ' last failure's code is returned.
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.NoError
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim eError = clearFaultMemory(oConnectedControlboxInfo)
            If eError <> enCommunicationErrors.NoError Then
                eRetVal = eError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, eError)
            End If
        Next oConnectedControlboxInfo
        Return eRetVal
    End Function
    '''<summary>
    '''Clears the control box's fault memory, private implementation
    '''</summary>
    '''<returns>Error number or Negative Value in case of Failure</returns>
    '''<remarks></remarks>
    Private Function clearFaultMemory(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim oRetVal As enCommunicationErrors = enCommunicationErrors.NoError

        ' Same rule as clearDriveStatistics: only a negative result maps to
        ' ErrorWithControlbox_SaveCommand.
        If oConnectedControlboxInfo.Controlbox.ClearFaultMemory() < 0 Then
            oRetVal = enCommunicationErrors.ErrorWithControlbox_SaveCommand
        End If

        Return oRetVal
    End Function

    ''' <summary>
    ''' Clears the control box's  measured currents
    ''' </summary>
    ''' <returns>Error number or Negative Value in case of Failure</returns>
    ''' <remarks></remarks>
    Protected Function clearLoggedCurrents() As enCommunicationErrors
        Return clearLoggedCurrents(FirstConnectedControlboxInfo)
    End Function
    '''<summary>
    '''Clears the control box's  measured currents for all connected control boxes
    '''</summary>
    '''<returns>Error number or Negative Value in case of Failure</returns>
    '''<remarks></remarks>
    Protected Function clearLoggedCurrentsAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return clearLoggedCurrents(ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
    End Function
    ''' <summary>
    ''' Clears the control box's  measured currents for given control boxes
    ''' </summary>
    ''' <returns>Error number or Negative Value in case of Failure</returns>
    ''' <remarks></remarks>
    Protected Function clearLoggedCurrents(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Same aggregation pattern: every box is attempted and each failure is recorded in the
        ' replaced dictionary.
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.NoError
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim eError = clearLoggedCurrents(oConnectedControlboxInfo)
            If eError <> enCommunicationErrors.NoError Then
                eRetVal = eError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, eError)
            End If
        Next oConnectedControlboxInfo
        Return eRetVal
    End Function
    '''<summary>
    '''Clears the control box's  measured currents, private implementation
    '''</summary>
    '''<returns>Error number or Negative Value in case of Failure</returns>
    '''<remarks></remarks>
    Private Function clearLoggedCurrents(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

        Dim oRetVal As enCommunicationErrors = enCommunicationErrors.NoError

        ' Only a negative result from ClearCurrents maps to ErrorWithControlbox_SaveCommand; any
        ' other value is NoError.
        If oConnectedControlboxInfo.Controlbox.ClearCurrents() < 0 Then
            oRetVal = enCommunicationErrors.ErrorWithControlbox_SaveCommand
        End If

        Return oRetVal
    End Function

#Region "IU Characteristic"
    Public Function loadIUCharacteristicFile(ByVal strPath As String, ByRef strIUCharacteristic As String) As enCommunicationErrors
        ' Cleared first, so the output starts empty; the handler receives it by reference and may
        ' set it.
        strIUCharacteristic = String.Empty
        ' Lets pending window messages be processed before the file is loaded.
        Application.DoEvents()
        Return XmlZipFileHandler.loadIUCharacteristicFile(strPath, strIUCharacteristic)
    End Function

    Public Function saveIUCharacteristicTable(ByVal strFilename As String, sIUCharacteristic As String) As enCommunicationErrors
        ' Saving goes straight to XmlZipFileHandler, with no call to checkIUCharacteristic first.
        Return XmlZipFileHandler.saveIUCharacteristicTable(strFilename, sIUCharacteristic)
    End Function

    ''' <summary>Überprüft den übergebenen IU Characteristics String</summary>
    ''' <param name="strIUCharacteristicString">Zu prüfender String</param>
    ''' <returns>Errorcode</returns>
    Public Function checkIUCharacteristic(ByVal strIUCharacteristicString As String) As enCommunicationErrors
        Dim eReturn As enCommunicationErrors = enCommunicationErrors.NoError

        ' Exactly 32 characters are required. A Nothing argument makes Length throw
        ' NullReferenceException instead of returning an error code.
        If strIUCharacteristicString.Length <> 32 Then
            eReturn = enCommunicationErrors.FileContentError
        End If


        ' The character scan is reached only while eReturn compares equal to 0; a length failure
        ' has already set FileContentError.
        If eReturn = 0 Then
            For Each c In strIUCharacteristicString
                ' Char.ToLower makes the check case-insensitive.
                ' "0123456789abcdefABCDEF0123456789" passes, while a single 'g' anywhere returns
                ' FileContentError.
                Select Case Char.ToLower(c)
                    Case "0"c To "9"c, "a"c To "f"c
                        'ok
                    Case Else
                        eReturn = enCommunicationErrors.FileContentError
                        Exit For

                End Select
            Next
        End If


        Return eReturn
    End Function

    ''' <summary>Empfängt den IU Characteristics String</summary>
    ''' <param name="strIUCharacteristic"></param>
    ''' <param name="bIncludeCRC"></param>
    ''' <returns>Errorcode</returns>
    Protected Function readIUCharacteristic(ByRef strIUCharacteristic As String, Optional ByVal bIncludeCRC As Boolean = False) As enCommunicationErrors
        ' Reads from FirstConnectedControlboxInfo only.
        Return readIUCharacteristic(FirstConnectedControlboxInfo, strIUCharacteristic, bIncludeCRC)
    End Function
    'Overload to get IU Characteristic of all connected ControlBoxes and return it in a dictionary. The first error (if any) is returned from the function and, in addtion all ControlBoxes which return an error are in the second dictionary
    Protected Function readIUCharacteristicAllConnectedControlboxList(ByRef dictIUCharacteristic As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByVal bIncludeCRC As Boolean = False, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return readIUCharacteristic(ConnectedControlboxInfoList, dictIUCharacteristic, bIncludeCRC, dictConnectedControlboxInfoWithErrors)
    End Function
    'Overload to get IU Characreristics of given ControlBoxes and return all ControlBoxes in a dictionary, which return an error. The first error (if any) is returned from the function and, in addtion all ControlBoxes which return an error are in the second dictionary
    Protected Function readIUCharacteristic(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef dictIUCharacteristic As Dictionary(Of clsConnectedControlboxInfo, String), Optional ByVal bIncludeCRC As Boolean = False, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim eRetVal As enCommunicationErrors = enCommunicationErrors.NoError
        ' Both output dictionaries are replaced on every call, so earlier contents are lost.
        dictIUCharacteristic = New Dictionary(Of clsConnectedControlboxInfo, String)
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
        For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim strIUCharacteristic As String = ""
            Dim eError = readIUCharacteristic(oConnectedControlboxInfo, strIUCharacteristic, bIncludeCRC)
            ' Every box gets an entry, including failed ones, whose string is empty. A box listed
            ' twice makes this Add throw ArgumentException even when both reads succeed.
            dictIUCharacteristic.Add(oConnectedControlboxInfo, strIUCharacteristic)
            If eError <> enCommunicationErrors.NoError Then
                ' Overwritten by each failure, so the returned code belongs to the last failing
                ' box in list order.
                eRetVal = eError
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, eError)
            End If
        Next oConnectedControlboxInfo
        Return eRetVal
    End Function
    'Overload for given ConnectedControlboxInfo object
    Private Function readIUCharacteristic(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef strIUCharacteristic As String, Optional ByVal bIncludeCRC As Boolean = False) As enCommunicationErrors
        ' Defaults to ErrorParsingData; only a read of the exact expected length can change it.
        Dim eReturn As enCommunicationErrors = enCommunicationErrors.ErrorParsingData
        Dim abRawBytes As Byte()
        ' The expected length is the parser's result code length for IUCharacteristic, the same ID
        ' used for the buffer and the read.
        Dim iNumberOfRequestedBytes As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(enCBIDData.IUCharacteristic)

        'Daten erst initializeren, falls Mitglied einer Klasse initializieren
        strIUCharacteristic = ""

        'Check if Controlbox has been initialized
        If Not oConnectedControlboxInfo.IsInitialized Then
            ' Returned before any I/O, with the output already emptied.
            Return enCommunicationErrors.ErrorSerialPortNotOpen
        End If

        abRawBytes = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.IUCharacteristic)

        ' Zeroed so unfilled positions format as 00.
        Array.Clear(abRawBytes, 0, abRawBytes.Length)

        Dim iNumberOfReadBytes As Integer = readIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.IUCharacteristic, abRawBytes, EnumXCPErrorPacketCode.Undefined)

        ' A short, long or negative count leaves an empty string and ErrorParsingData.
        If iNumberOfReadBytes = iNumberOfRequestedBytes Then
            Try
                Dim iMaxIndex As Integer = 0

                ' Without bIncludeCRC the last two bytes are left out. For an 18-byte buffer that
                ' leaves 16 bytes, which is 32 hex characters, the length checkIUCharacteristic
                ' accepts.
                If bIncludeCRC Then
                    iMaxIndex = (abRawBytes.Length - 1)
                Else
                    iMaxIndex = (abRawBytes.Length - 3)
                End If

                For i As Integer = 0 To iMaxIndex
                    ' Each byte becomes two hex digits, so 255 becomes FF.
                    strIUCharacteristic &= Format(abRawBytes(i), "X2")
                Next

                strIUCharacteristic = strIUCharacteristic.ToUpper()

                eReturn = enCommunicationErrors.NoError

            Catch ex As Exception
                ' The partially built string is discarded, so a failure returns an empty string
                ' with ErrorParsingData.
                strIUCharacteristic = ""
                eReturn = enCommunicationErrors.ErrorParsingData
            End Try

        Else
            eReturn = enCommunicationErrors.ErrorParsingData
        End If

        Return eReturn
    End Function

#End Region

End Class

End Namespace
