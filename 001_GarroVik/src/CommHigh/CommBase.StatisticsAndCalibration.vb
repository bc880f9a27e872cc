' Wraps maintenance operations for a connected controlbox: clearing drive statistics, fault memory
' and logged currents, and reading, checking and writing the IU characteristic and the hardware
' calibration table. Each public operation returns a tuple of a high-level enCommunicationErrors
' code and the underlying SCommunicationError, so callers get both a summary and the low-level
' cause. Reads go through ReadIDDataLowLevel into a byte buffer sized by the CBIDInfoParser and
' come back as an uppercase hex string. Writes take the same hex text, check it, convert it to
' bytes and pass it to a byte overload, which connects and writes. Most operations are marked
' Synchronized, so they lock on the CommBase instance and run one at a time per instance, and
' nested calls between them on one thread are allowed because the lock is reentrant.
#Region "Imports"

Imports GarroVik.Communication
Imports System.Runtime.CompilerServices
Imports GarroVik.Communication.CB.DiagnosticRequest
#End Region

Namespace CommHigh
    Partial Public Class CommBase
        Implements IDisposable

#Region "Definitions"

#End Region

#Region "Read and Write Device specific Data"

        ''' <summary>
        ''' Any exception from the lookup is swallowed and reported as EDevice.Undefined, so callers
        ''' cannot tell an unknown device from a failed lookup.
        ''' </summary>
        Function GetDeviceTypeFromProductInfo(ByVal sDeviceName As String, ByVal sProductInfo As String) As Communication.Base.DataTypes.EDevice
            Try
                Return CBCommunicationObject.GetDeviceType(sDeviceName, sProductInfo)
            Catch oEX As Exception
                Return Communication.Base.DataTypes.EDevice.Undefined
            End Try
        End Function

#Region "Driving Statistics"

        ''' <summary>
        ''' Synchronized holds the instance lock for the whole call, serialising it against the
        ''' other Synchronized members here. The controlbox's own error is passed back unchanged as
        ''' the second tuple item; on failure the first item is UpdateRunCounterFailed, otherwise
        ''' OK.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function ClearDriveStatistics(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, Communication.Base.DataTypes.SCommunicationError)
            Dim oError As New Communication.Base.DataTypes.SCommunicationError

            oError = oConnectedControlboxInfo.Controlbox.ClearDriveStatistics()
            If oError.IsError Then Return (enCommunicationErrors.UpdateRunCounterFailed, oError)

            Return (enCommunicationErrors.OK, oError)
        End Function

#End Region

#Region "Fault Memory"

        ''' <summary>
        ''' Same pattern as ClearDriveStatistics: one controlbox command under the instance lock,
        ''' with its error returned alongside the summary code.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function ClearFaultMemory(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, Communication.Base.DataTypes.SCommunicationError)
            Dim oError As New Communication.Base.DataTypes.SCommunicationError

            oError = oConnectedControlboxInfo.Controlbox.ClearFaultMemory()
            If oError.IsError Then Return (enCommunicationErrors.UpdateRunCounterFailed, oError)

            Return (enCommunicationErrors.OK, oError)
        End Function

#End Region

#Region "Currents"

        ''' <summary>
        ''' Same pattern again, for the stored current log; no initialization check is made before
        ''' calling the controlbox.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function ClearLoggedCurrents(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, Communication.Base.DataTypes.SCommunicationError)
            Dim oError As New Communication.Base.DataTypes.SCommunicationError

            oError = oConnectedControlboxInfo.Controlbox.ClearCurrents()
            If oError.IsError Then Return (enCommunicationErrors.UpdateRunCounterFailed, oError)

            Return (enCommunicationErrors.OK, oError)
        End Function

#End Region

#Region "IU Characteristic"

        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function ReadIUCharacteristic(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bIncludeCRC As Boolean, ByRef strIUCharacteristic As String) As (enCommunicationErrors, Communication.Base.DataTypes.SCommunicationError)
            Dim oError As New Communication.Base.DataTypes.SCommunicationError
            Dim aIUCharacteristic() As Byte = Nothing
            Dim iResultCodeLenght As Integer = 0
            ' The expected result length of the IU working table depends on the device type, so it
            ' is looked up before the read and compared with the length the read reports.
            Dim iResultCodeLenghtExpected As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(Communication.Base.DataTypes.ECBIDData.IU_CHARACTERISTIC_WORKING_TABLE, oConnectedControlboxInfo.Controlbox.DeviceType)

            strIUCharacteristic = ""

            ' The ByRef output has already been emptied, so a caller never sees stale text when no
            ' read is attempted.
            If Not oConnectedControlboxInfo.IsControlboxInitialized Then Return (enCommunicationErrors.CBNotSet, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.NotConnectedToControlbox))

            ' The buffer size comes from the parser's layout of the IU table for this device type;
            ' zeroing it means any bytes the read leaves untouched are 0.
            aIUCharacteristic = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(Communication.Base.DataTypes.ECBIDData.IU_CHARACTERISTIC_WORKING_TABLE, oConnectedControlboxInfo.Controlbox.DeviceType)
            Array.Clear(aIUCharacteristic, 0, aIUCharacteristic.Length)

            ' ReadIDDataLowLevel fills the buffer in place and sets iResultCodeLenght to the
            ' number of result bytes it received.
            oError = Me.ReadIDDataLowLevel(oConnectedControlboxInfo, Communication.Base.DataTypes.ECBIDData.IU_CHARACTERISTIC_WORKING_TABLE, aIUCharacteristic, iResultCodeLenght, 1, Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode.Undefined)
            ' Only a successful read whose reported length equals the expected length is converted
            ' to text.
            If Not oError.IsError AndAlso iResultCodeLenght = iResultCodeLenghtExpected Then
                'Check data and consider that not all data from structure
                Try
                    Dim iMax As Integer = 0
                    ' The last two bytes are treated as the CRC: with bIncludeCRC every byte is
                    ' encoded, without it the loop stops two bytes early. For an N-byte buffer
                    ' this gives 2N or 2(N-2) characters, e.g. 18 bytes give 36 or 32.
                    If bIncludeCRC Then
                        iMax = aIUCharacteristic.Length - 1
                    Else
                        iMax = aIUCharacteristic.Length - 3
                    End If
                    For iLoop = 0 To iMax
                        ' X2 renders each byte as exactly two hex digits with a leading zero, so
                        ' byte 10 becomes 0A and the text length stays twice the byte count.
                        strIUCharacteristic = strIUCharacteristic & Format(aIUCharacteristic(iLoop), "X2")
                    Next
                    strIUCharacteristic = strIUCharacteristic.ToUpper
                Catch oEX As Exception
                    ' An exception during conversion clears the partial text and becomes an
                    ' Exception communication error, so the method returns a read failure instead
                    ' of throwing.
                    strIUCharacteristic = ""
                    oError = New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.Exception, oEX)
                End Try
            End If

            If oError.IsError Then Return (enCommunicationErrors.ReadIUCharacteristicFailed, oError)

            Return (enCommunicationErrors.OK, oError)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function WriteIUCharacteristic(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strIUCharacteristicString As String) As (enCommunicationErrors, Communication.Base.DataTypes.SCommunicationError)
            ' Empty input is rejected with the same code as a wrong length, before any device
            ' access.
            If strIUCharacteristicString <> "" Then
                'Check data if valid
                Dim bIsValid As Boolean = False
                Dim aIUChar() As Byte = Nothing

                ' Exactly 32 characters are required, two hex digits for each of the 16 bytes
                ' filled below. The test is case-insensitive because both the allowed set and each
                ' character are uppercased, and the loop stops at the first non-hex character.
                If strIUCharacteristicString.Length = 32 Then
                    bIsValid = True
                    For iLoop = 0 To strIUCharacteristicString.Length - 1
                        If "0123456789ABCDEF".ToUpper.Contains(CStr(strIUCharacteristicString(iLoop)).ToUpper) = False Then
                            bIsValid = False
                        End If
                        If bIsValid = False Then
                            Exit For
                        End If
                    Next
                Else
                    Return (enCommunicationErrors.IUCharactericLength, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.WriteCBParameterFailed))
                End If

                If bIsValid = False Then Return (enCommunicationErrors.IUCharactericLength, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.WriteCBParameterFailed))

                ' The buffer is sized from the same constant that the byte overload requires as
                ' its length, while the loop below fills its first 16 entries.
                ReDim aIUChar(C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE - 1)

                For iLoop As Integer = 0 To 16 - 1
                    ' Each character pair is parsed as hex through the &H prefix, e.g. "A5" at
                    ' positions 0-1 becomes byte 165 at index 0; the check above means Val only
                    ' ever sees hex pairs.
                    aIUChar(iLoop) = CByte(Val("&H" & strIUCharacteristicString.Substring(iLoop * 2, 2)))
                Next

                ' The byte overload is also Synchronized; the lock is reentrant, so holding it
                ' here does not block.
                Return WriteIUCharacteristic(oConnectedControlboxInfo, aIUChar)
            Else
                Return (enCommunicationErrors.IUCharactericLength, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.WriteCBParameterFailed))
            End If
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function WriteIUCharacteristic(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aIUCharacteristic() As Byte) As (enCommunicationErrors, Communication.Base.DataTypes.SCommunicationError)
            Dim oError As New Communication.Base.DataTypes.SCommunicationError
            Dim oCB As Communication.Base.CB.IControlBox

            ' Without an initialized controlbox the write still goes ahead through an
            ' UnknownXCPOnUARTControlbox built on the shared serial port, so this path does not
            ' depend on oConnectedControlboxInfo having been set up.
            If Not oConnectedControlboxInfo.IsControlboxInitialized Then
                oCB = New UART.Base.UnknownXCPOnUARTControlbox(CBCommunicationObject.SerialPort)
            Else
                oCB = oConnectedControlboxInfo.Controlbox
            End If

            ' Input is checked after the controlbox object is chosen but before any connection
            ' attempt, so bad input never reaches the port.
            If aIUCharacteristic Is Nothing Then Return (enCommunicationErrors.IUCharactericLength, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.WriteCBParameterFailed))
            If aIUCharacteristic.Length <> C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE Then Return (enCommunicationErrors.IUCharactericLength, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.WriteCBParameterFailed))

            'Connect
            oError = oCB.Connect()
            If oError.IsError Then
                Dim iRetry As Integer = 0
                ' A failed Connect is followed by up to seven 50 ms waits, ending early once
                ' CheckCBIsAlive reports no error. Because VB's Or evaluates both sides,
                ' CheckCBIsAlive is also called when iRetry reaches 7, giving at most eight
                ' liveness checks and about 350 ms of sleep.
                Do Until iRetry >= 7 Or CheckCBIsAlive(oConnectedControlboxInfo, False, Communication.Base.DataTypes.EDeviceClasses.None).Item2.IsError = False
                    System.Threading.Thread.Sleep(50)
                    iRetry += 1
                Loop
            End If

            ' The write is attempted whether or not the connection recovered; its own error alone
            ' decides the result.
            oError = oCB.WriteIUCharacteristic(aIUCharacteristic)

            If oError.IsError Then Return (enCommunicationErrors.WriteIUCharacteristic, oError)

            Return (enCommunicationErrors.OK, oError)
        End Function

        ''' <summary>
        ''' Checks IU text without touching the device: a length other than 32 or any character
        ''' outside 0-9 and a-f in either case gives IUCharactericLength, anything else OK. Unlike
        ''' the write path it is not Synchronized.
        ''' </summary>
        Public Function CheckIUCharacteristic(ByVal strIUCharacteristicString As String) As enCommunicationErrors
            Dim eError As enCommunicationErrors = enCommunicationErrors.OK

            If strIUCharacteristicString.Length <> 32 Then Return enCommunicationErrors.IUCharactericLength

            If eError = enCommunicationErrors.OK Then
                For Each ch As Char In strIUCharacteristicString
                    ' Lowercasing first lets the a-f range also accept upper-case digits; Case
                    ' ranges compare code points, so only these sixteen characters pass.
                    Select Case Char.ToLower(ch)
                        Case "0"c To "9"c     '0-9
                        Case "a"c To "f"c
                        Case Else
                            Return enCommunicationErrors.IUCharactericLength    'Not valid character
                    End Select
                Next
            End If

            Return eError
        End Function

#End Region

#Region "HW Calibration"

        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function ReadHWCalibrationData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal bIncludeCRC As Boolean, ByRef strHWCalibData As String) As (enCommunicationErrors, Communication.Base.DataTypes.SCommunicationError)
            Dim oError As New Communication.Base.DataTypes.SCommunicationError
            Dim aHWCalibDataData() As Byte = Nothing
            Dim iResultCodeLenght As Integer = 0
            ' Same flow as ReadIUCharacteristic, but for the HW calibration table, whose expected
            ' length also depends on the device type.
            Dim iResultCodeLenghtExpected As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(Communication.Base.DataTypes.ECBIDData.HW_CALIBRATION_DATA_TABLE, oConnectedControlboxInfo.Controlbox.DeviceType)

            strHWCalibData = ""

            If Not oConnectedControlboxInfo.IsControlboxInitialized Then Return (enCommunicationErrors.CBNotSet, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.NotConnectedToControlbox))

            aHWCalibDataData = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(Communication.Base.DataTypes.ECBIDData.HW_CALIBRATION_DATA_TABLE, oConnectedControlboxInfo.Controlbox.DeviceType)
            Array.Clear(aHWCalibDataData, 0, aHWCalibDataData.Length)

            oError = Me.ReadIDDataLowLevel(oConnectedControlboxInfo, Communication.Base.DataTypes.ECBIDData.HW_CALIBRATION_DATA_TABLE, aHWCalibDataData, iResultCodeLenght, 1, Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode.Undefined)
            If Not oError.IsError AndAlso iResultCodeLenght = iResultCodeLenghtExpected Then
                'Check data and consider that not all data from structure
                Try
                    Dim iMax As Integer = 0
                    ' As with the IU table, leaving out the CRC drops the last two bytes, i.e.
                    ' four hex characters, from the text.
                    If bIncludeCRC Then
                        iMax = aHWCalibDataData.Length - 1
                    Else
                        iMax = aHWCalibDataData.Length - 3
                    End If
                    For iLoop = 0 To iMax
                        strHWCalibData = strHWCalibData & Format(aHWCalibDataData(iLoop), "X2")
                    Next
                    strHWCalibData = strHWCalibData.ToUpper
                Catch oEX As Exception
                    strHWCalibData = ""
                    oError = New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.Exception, oEX)
                End Try
            End If

            ' Any read failure or conversion exception ends here with the controlbox or exception
            ' error as the second item.
            If oError.IsError Then Return (enCommunicationErrors.ReadIUCharacteristicFailed, oError)

            Return (enCommunicationErrors.OK, oError)
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function WriteHWCalibrationData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strHWCalibDataString As String) As (enCommunicationErrors, Communication.Base.DataTypes.SCommunicationError)
            ' 112 hex characters encode the 56 bytes the byte overload requires; empty,
            ' wrong-length or non-hex input is refused with HWCalibrationDataLength before any
            ' device access.
            If strHWCalibDataString <> "" Then
                Dim bIsValid As Boolean = False
                Dim aHWCalibData() As Byte = Nothing

                'Check data if valid
                If strHWCalibDataString.Length = 112 Then
                    bIsValid = True
                    For iLoop = 0 To strHWCalibDataString.Length - 1
                        If "0123456789ABCDEF".ToUpper.Contains(CStr(strHWCalibDataString(iLoop)).ToUpper) = False Then
                            bIsValid = False
                        End If
                        If bIsValid = False Then
                            Exit For
                        End If
                    Next
                Else
                    Return (enCommunicationErrors.HWCalibrationDataLength, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.HWCalibrationDataLength))
                End If

                If bIsValid = False Then Return (enCommunicationErrors.HWCalibrationDataLength, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.HWCalibrationDataLength))

                ReDim aHWCalibData(0 To 56 - 1)

                For iLoop As Integer = 0 To 56 - 1
                    ' Character pair i becomes byte i, e.g. characters 110-111 fill index 55, the
                    ' last byte.
                    aHWCalibData(iLoop) = CByte(Val("&H" & strHWCalibDataString.Substring(iLoop * 2, 2)))
                Next

                Return WriteHWCalibrationData(oConnectedControlboxInfo, aHWCalibData)
            Else
                Return (enCommunicationErrors.HWCalibrationDataLength, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.HWCalibrationDataLength))
            End If
        End Function

        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function WriteHWCalibrationData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aHWCalibData() As Byte) As (enCommunicationErrors, Communication.Base.DataTypes.SCommunicationError)
            Dim oError As New Communication.Base.DataTypes.SCommunicationError
            Dim oCB As Communication.Base.CB.IControlBox

            ' Same fallback as the IU write: an uninitialized connection still writes through a
            ' generic controlbox on the shared serial port.
            If Not oConnectedControlboxInfo.IsControlboxInitialized Then
                oCB = New UART.Base.UnknownXCPOnUARTControlbox(CBCommunicationObject.SerialPort)
            Else
                oCB = oConnectedControlboxInfo.Controlbox
            End If

            If aHWCalibData Is Nothing Then Return (enCommunicationErrors.HWCalibrationDataLength, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.HWCalibrationDataLength))
            ' The length is fixed at 56 here; the string overload always produces exactly that
            ' many bytes.
            If aHWCalibData.Length <> 56 Then Return (enCommunicationErrors.HWCalibrationDataLength, New Communication.Base.DataTypes.SCommunicationError(Communication.Base.DataTypes.ECommunicationError.HWCalibrationDataLength))

            'Connect
            oError = oCB.Connect()
            If oError.IsError Then
                Dim iRetry As Integer = 0
                ' Same bounded retry as the IU write: up to eight liveness checks with seven 50 ms
                ' waits, and the write below runs regardless of the outcome.
                Do Until iRetry >= 7 Or CheckCBIsAlive(oConnectedControlboxInfo, False, Communication.Base.DataTypes.EDeviceClasses.None).Item2.IsError = False
                    System.Threading.Thread.Sleep(50)
                    iRetry += 1
                Loop
            End If

            oError = oCB.WriteHWCalibrationData(aHWCalibData)

            If oError.IsError Then Return (enCommunicationErrors.WriteHWCalibrationDataFailed, oError)

            Return (enCommunicationErrors.OK, oError)
        End Function

        ''' <summary>
        ''' Reads the current table without its CRC, combines it with the supplied data according to
        ''' the merge pattern, and writes the merged text through the string overload, which checks
        ''' it again. The nested read and write re-enter the same instance lock, so no other
        ''' Synchronized operation can run between them.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function MergeWriteHWCalibrationData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal strHWCalibDataString As String, ByVal strHWCalibDataMergePattern As String) As (enCommunicationErrors, Communication.Base.DataTypes.SCommunicationError)
            Dim oError As New Communication.Base.DataTypes.SCommunicationError
            Dim oResult As (enCommunicationErrors, Communication.Base.DataTypes.SCommunicationError)
            Dim strReadHWCalibData As String = ""
            Dim strHWCalibDataToWrite As String = ""

            ' Passing False leaves the two CRC bytes out of the text handed to the merge.
            oResult = ReadHWCalibrationData(oConnectedControlboxInfo, False, strReadHWCalibData)
            If Not oResult.Item2.IsError Then
                'Merge with pattern and write it then
                oError = MergeHWCalibrationData(strHWCalibDataString, strReadHWCalibData, strHWCalibDataMergePattern, strHWCalibDataToWrite)

                If oError.IsError Then
                    ' Merge errors are mapped to caller-facing codes: a bad pattern to
                    ' MergeHWCalibrationDataWithCurrentDataFailed, bad data to
                    ' HWCalibrationDataLength and anything else to CBInitializeFailed, with the
                    ' merge error returned alongside.
                    Select Case oError.ErrorCode
                        Case Communication.Base.DataTypes.ECommunicationError.WRONG_HWCALIBDATA_MERGEPATTERN_ERROR
                            Return (enCommunicationErrors.MergeHWCalibrationDataWithCurrentDataFailed, oError)
                        Case Communication.Base.DataTypes.ECommunicationError.WRONG_HWCALIBDATA_ERROR
                            Return (enCommunicationErrors.HWCalibrationDataLength, oError)
                        Case Else
                            Return (enCommunicationErrors.CBInitializeFailed, oError)
                    End Select
                End If
                'Write to Controlbox
                Return WriteHWCalibrationData(oConnectedControlboxInfo, strHWCalibDataToWrite)
            Else
                ' A failed read is returned unchanged, and nothing is merged or written.
                Return oResult
            End If
        End Function

        ''' <summary>
        ''' Checks HW calibration text without touching the device: exactly 112 hex characters in
        ''' either case give OK, anything else gives HWCalibrationDataLength.
        ''' </summary>
        Public Function CheckHWCalibrationData(ByVal strHWCalibDataString As String) As enCommunicationErrors
            Dim eError As enCommunicationErrors = enCommunicationErrors.OK

            If strHWCalibDataString.Length <> 112 Then Return enCommunicationErrors.HWCalibrationDataLength

            If eError = enCommunicationErrors.OK Then
                For Each ch As Char In strHWCalibDataString
                    Select Case Char.ToLower(ch)
                        Case "0"c To "9"c     '0-9
                        Case "a"c To "f"c
                        Case Else
                            Return enCommunicationErrors.HWCalibrationDataLength    'Not valid character
                    End Select
                Next
            End If

            Return eError
        End Function

#End Region

#End Region

    End Class
End Namespace
