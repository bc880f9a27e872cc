' Issues control box commands and runs shunt calibration for the shared CommBase class. The
' commands cover switching to the bootloader, clearing ID codes through the flasher, reading an
' EEPROM processor bug flag and entering parametrization test mode. Each method returns a tuple of
' an enCommunicationErrors code and an SCommunicationError. The Synchronized attribute locks on
' the instance, so on one CommBase these methods never interleave with each other or with other
' synchronized members. Shunt calibration reads the HW calibration string, then handles each
' channel in turn: it switches the channel's relay on, warms up and samples the motor current. It
' then evaluates a formula, splices the resulting factor into the string and switches the relay
' off. The string is written back only once every channel has succeeded.
Imports System.Runtime.CompilerServices
Imports System.Text
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Utilities

Namespace CommHigh
Partial Public Class CommBase
    Implements IDisposable

#Region "Definitions for commands"

    ''' <summary>
    ''' Sends the command to switch to the Bootloader
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">Information of the controlbox we want send the command to.</param>
    ''' <returns>ECommunicationError with the appropiate error or ECommunicationError.Success</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function SendGotoBootloaderCommand(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)
        '************************************************
        Dim mError As enCommunicationErrors = enCommunicationErrors.CBCmdSendError
        ' Starts as a send error. For device types other than the two accepted below, no command
        ' is sent, and this value is what the final IsError check sees.
        Dim rError As New SCommunicationError(ECommunicationError.CBCmdSendError, False)
        ' Only CBF and OPT_ADAPTER_ISOLATOR devices accept the bootloader switch. Any other type
        ' gets CBMCUNotSupported.
        Select Case oConnectedControlboxInfo.Controlbox.DeviceType
            Case EDevice.CBF
                mError = enCommunicationErrors.OK
            Case EDevice.OPT_ADAPTER_ISOLATOR
                mError = enCommunicationErrors.OK
            Case Else
                mError = enCommunicationErrors.CBMCUNotSupported
        End Select
        ' The command and the reinit below run only for supported devices.
        If mError = enCommunicationErrors.OK Then
            rError = oConnectedControlboxInfo.Controlbox.GotoBootloader
            If rError.IsError Then
                mError = enCommunicationErrors.GotoBootloaderError
            End If

            ' ReinitCB runs even when GotoBootloader reported an error. Any exception from it is
            ' swallowed, so the command result is still returned.
            Try
                'the CB has gone to the bootloader, so we need to reinit the CB 
                'to be tollerant to the case the user wants to disconnect with his hand
                Me.ReinitCB()
            Catch ex As Exception

            End Try
        End If


        ' The specific code is returned only when rError is an error. Otherwise the pair is
        ' normalised to OK with the returned SCommunicationError.
        If rError.IsError Then
            Return (mError, rError)
        Else
            Return (enCommunicationErrors.OK, rError)
        End If

    End Function

    ''' <summary>
    ''' Sends the command to call the function KillIDCodes of the Bootloader
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">Information of the controlbox we want send the command to.</param>
    ''' <returns>ECommunicationError with the appropiate error or ECommunicationError.Success</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function SendKillIDCodeBootloaderCommand(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)
        '************************************************
        Dim mError As enCommunicationErrors = enCommunicationErrors.OK
        ' Defaults to success and is replaced by the KillIDCodes result or by the not-loaded
        ' error.
        Dim rError As New SCommunicationError(ECommunicationError.Success)
        ' If CommData is Nothing the null-conditional yields Nothing, which If treats as False, so
        ' the not-loaded error branch runs.
        If Me.CommData?.IsFlashImageFileLoaded Then
            ' The first flasher is given this instance's communication object, so KillIDCodes
            ' talks over the same channel as the rest of CommBase.
            Me.CommData.Flasher(0).CBCommunicationObject = Me.CBCommunicationObject
            ' The alive check runs first. If the box is initialized it is connected and checked
            ' again, so its state reflects the fresh connection. KillIDCodes is attempted in
            ' either case.
            Me.CheckCBIsAlive(oConnectedControlboxInfo, False, EDeviceClasses.NONE)
            If oConnectedControlboxInfo.IsControlboxInitialized Then
                oConnectedControlboxInfo.Controlbox.Connect()
                Me.CheckCBIsAlive(oConnectedControlboxInfo, False, EDeviceClasses.NONE)
            End If

            ' A result other than NoError from KillIDCodes is treated as failure.
            rError = New SCommunicationError(Me.CommData.Flasher(0).KillIDCodes())
            ' Any error from KillIDCodes maps to KillIDCodesError.
            If rError.IsError Then
                mError = enCommunicationErrors.KillIDCodesError
            Else
                'KillIDCodes was successful
            End If
        Else
            ' KillIDCodes is not attempted without a loaded flash image.
            mError = enCommunicationErrors.FlashImageNotLoadedError
            rError = New SCommunicationError(ECommunicationError.FLASHIMAGE_NOTLOADED_ERROR)
        End If
        
        ' Same normalisation as the bootloader command: the specific code only accompanies an
        ' actual error.
        If rError.IsError Then
            Return (mError, rError)
        Else
            Return (enCommunicationErrors.OK, rError)
        End If
    End Function

    ''' <summary>
    ''' Reads the EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH ID entry. A stored value of exactly 1
    ''' returns WriteDataError with EventCounterEEPROMProcessorBug. A read failure counts as "not
    ''' set" and returns OK paired with the read error, so callers that check only the first item
    ''' see success.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadHasControlboxEEPROMProcessorBugDataFlashNotErasable(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)
        '************************************************
        Dim rError As New SCommunicationError(ECommunicationError.Success)
        ' The buffer is sized by the ID parser for this entry and device type. The result length
        ' below comes from the same parser.
        Dim aReturnStatus() As Byte
        Dim returnStatusWORD As Int32 = 0
        Dim hasEEPROMProcessorBugDataFlashNotErasable As Boolean = False
        ' Computed before the initialization check, so it touches Controlbox.DeviceType even when
        ' the method then returns early.
        Dim byteLengthOfReturnStatus As Integer = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH, oConnectedControlboxInfo.Controlbox.DeviceType)

        ' Nothing is read from an uninitialized box.
        If oConnectedControlboxInfo.IsControlboxInitialized = False Then
            Return (enCommunicationErrors.CBControlBoxInitialized_Or_CheckAliveStatusNotSet, New SCommunicationError(ECommunicationError.CBControlBoxInitialized_Or_CheckAliveStatusNotSet))
        End If

        'Create a byte array to hold all relevant information
        aReturnStatus = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH, oConnectedControlboxInfo.Controlbox.DeviceType)
        'And clear the contents
        Array.Clear(aReturnStatus, 0, aReturnStatus.Length)
        ' Fills aReturnStatus from the device. rError carries the communication result.
        rError = Me.ReadIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH, aReturnStatus, returnStatusWORD, 1, EXCPErrorPacketCode.NONE)

        If rError.IsError = False Then
            'Convert the byte array into an integer
            returnStatusWORD = clsConvert.convertByteArray2Int32(aReturnStatus, 0, byteLengthOfReturnStatus, False)
            'Check the value
            hasEEPROMProcessorBugDataFlashNotErasable = (returnStatusWORD = 1)
        Else
            'Error in communication and assume its not set
            hasEEPROMProcessorBugDataFlashNotErasable = False
        End If

        ' A detected bug takes precedence over rError, which is discarded in that case.
        If hasEEPROMProcessorBugDataFlashNotErasable Then
            Return (enCommunicationErrors.WriteDataError, New SCommunicationError(ECommunicationError.EventCounterEEPROMProcessorBug))
        Else
            Return (enCommunicationErrors.OK, rError)
        End If

    End Function


    ''' <summary>
    ''' Sets the parametrizationtestmode
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function SetParametrizationTestMode(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)
        '************************************************
        Dim mError As enCommunicationErrors = enCommunicationErrors.OK
        ' Stays Success when the box is initialized and the command succeeds.
        Dim rError As New SCommunicationError(ECommunicationError.Success)
        ' The command is sent only to an initialized box.
        If oConnectedControlboxInfo.IsControlboxInitialized Then
            rError = oConnectedControlboxInfo.Controlbox.SetParametrizationTestMode()
            If rError.IsError Then
                ' A failed command gets the same enCommunicationErrors code as the uninitialized
                ' case, so only the second item tells the two apart.
                mError = enCommunicationErrors.CBControlBoxInitialized_Or_CheckAliveStatusNotSet
            End If
        Else
            rError = New SCommunicationError(ECommunicationError.CBControlBoxInitialized_Or_CheckAliveStatusNotSet)
            mError = enCommunicationErrors.CBControlBoxInitialized_Or_CheckAliveStatusNotSet
        End If
        
        ' Returns OK with the command result when it is not an error.
        If rError.IsError Then
            Return (mError, rError)
        Else
            Return (enCommunicationErrors.OK, rError)
        End If
    End Function

    ''' <summary>
    ''' Calibrates the motor current shunt of each listed channel. aChannels and
    ''' aRelaisMosfetAddresses are parallel arrays. strShuntCalibFormula turns the averaged current
    ''' into a factor. aHWCalibReplace optionally overrides the default splice template.
    ''' strHWCalibData is read from the device when empty. A non-empty debug path appends a log. Any
    ''' validation failure returns UnknownError without touching the hardware.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function doShuntCalibration(aChannels() As String, aRelaisMosfetAddresses() As CommData.SRelaisAndMosfetAddresses, strShuntCalibFormula As String, oSShuntCalibrationData As CommData.SShuntCalibrationData, Optional aHWCalibReplace() As String = Nothing, Optional strHWCalibData As String = "", Optional strCalibrateShuntValuesDebugFilePath As String = "") As (enCommunicationErrors, SCommunicationError)
        ' Holds the running result tuple. Each step overwrites it, and it is the method's return
        ' value.
        Dim mError As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError(ECommunicationError.Success))
        Dim sb As New StringBuilder
        ' The default splice template. "?i" becomes the channel, "??" the current calibration
        ' string and "?" the new factor, in that order, so "?i" is consumed before the single "?".
        ' Example: for channel 3 the start position ((3-1)*4)+1 evaluates to 9 and 4 characters
        ' are replaced.
        Dim strSearchPattern As String = "REPLACE(""??"";((?i-1)*4)+1;4;""?"")"
        Dim StrHWCalibResult As String = ""
        Dim motCurrentScalingFactor As Integer = oSShuntCalibrationData.MotCurrentScalingFactor
        Dim warmUpTime As Integer = oSShuntCalibrationData.WarmUpTime
        Dim sampleRate As Integer = oSShuntCalibrationData.SampleRate
        Dim sampleSleepTime As Integer = oSShuntCalibrationData.SampleSleepTime
        Dim checkIsAlive As Boolean = oSShuntCalibrationData.CheckIsAlive
        ' Either array being Nothing or empty is rejected.
        If (aChannels Is Nothing OrElse aChannels.Length = 0) Or (aRelaisMosfetAddresses Is Nothing OrElse aRelaisMosfetAddresses.Length = 0) Then
            Return (enCommunicationErrors.UnknownError, New SCommunicationError(ECommunicationError.UnknownError))
        ElseIf aChannels.Length <> aRelaisMosfetAddresses.Length Then
            Return (enCommunicationErrors.UnknownError, New SCommunicationError(ECommunicationError.UnknownError))
        ElseIf strShuntCalibFormula Is Nothing OrElse strShuntCalibFormula = "" OrElse strShuntCalibFormula = String.Empty Then
            Return (enCommunicationErrors.UnknownError, New SCommunicationError(ECommunicationError.UnknownError))
            'no valid arguments and no hard error checked that here
        ElseIf (aHWCalibReplace?.Length > 0 And (((aHWCalibReplace?.Length > 1) And (aHWCalibReplace?.Length <> aChannels?.Length)) Or ((aHWCalibReplace?.Length = 1) And (aChannels?.Length > 1) And Not aHWCalibReplace?(0).Contains("?i")))) Then
            Return (enCommunicationErrors.UnknownError, New SCommunicationError(ECommunicationError.UnknownError))
        Else
            ' Optional keep-alive before the device read.
            If checkIsAlive Then
                Me.CheckCBIsAlive(Me.FirstConnectedControlboxInfo, False, EDeviceClasses.NONE)
            End If

            ' If no calibration string is supplied it is read from the first connected box. mError
            ' takes that result, and an error there skips calibration and is returned.
            If strHWCalibData = "" OrElse strHWCalibData Is String.Empty Then
                'if the calibration data is not given, then read it 
                'but do not modify it and prepare it to exactly indent to 
                '72 Bytes the shunt data
                mError = ReadHWCalibrationData(Me.FirstConnectedControlboxInfo, False, strHWCalibData)
            End If

            ' The channel loop runs only with valid base calibration data.
            If Not mError.Item2.IsError Then
                Try
                    ' StrHWCalibResult accumulates. Each channel's splice works on the string
                    ' produced for the previous channel.
                    StrHWCalibResult = strHWCalibData
                    ' The log is built only when a debug path is given and is written in the outer
                    ' Finally.
                    If strCalibrateShuntValuesDebugFilePath <> "" Then
                        sb = New StringBuilder
                        sb.AppendLine("************************************************************")
                        sb.AppendLine("Shunt Calibration: " & Date.Now.ToString)
                        sb.AppendLine($"WarmUp: {warmUpTime}, Sleep: {sampleSleepTime}, Scaling Factor: {motCurrentScalingFactor}")
                        sb.AppendLine("Base HW Calib Data: " & StrHWCalibResult)
                        sb.AppendLine("************************************************************")
                        sb.AppendLine("")
                    End If


                    'Loop on every channel
                    For idx = 0 To aChannels.Length - 1
                        ' Byte offset of this channel's current within the read buffer.
                        Dim iCurrentPhyChannel As Integer = 0
                        ' A non-numeric channel string makes CInt throw, which the outer Catch
                        ' turns into UnknownError. Channels outside 1..10 return before their
                        ' relay is switched. Relays of earlier channels have already been switched
                        ' off by their own Finally.
                        Dim intChannel As Integer = CInt(aChannels(idx))
                        If intChannel <= 0 Or intChannel > 10 Then
                            Return (enCommunicationErrors.UnknownError, New SCommunicationError(ECommunicationError.UnknownError))
                        End If
                        If strCalibrateShuntValuesDebugFilePath <> "" Then
                            sb.AppendLine("=========================================================")
                            sb.AppendLine("ShuntCalibration: Channel: " & intChannel & " @ " & Date.Now.ToString("dd.MM.yyyy HH:mm:ss.fff"))
                            sb.AppendLine("=========================================================")
                        End If
                        ' The address entry at the same index as the channel.
                        Dim oRelaisMosfetAddresses As CommData.SRelaisAndMosfetAddresses = aRelaisMosfetAddresses(idx)

                        'turn Relais on to avoid any current loss to higher channels 
                        mError = Me.setRelaisAndMosfetChannelPin(True, oRelaisMosfetAddresses)
                        ' The inner Try guarantees the Finally switches this channel's relay off
                        ' on every exit path: Exit Try, Exit For, Return or an exception.
                        Try
                            If mError.Item2.IsError Then
                                ' If the relay could not be switched on, measuring is skipped. The
                                ' error then stops the loop after the Finally.
                                Exit Try
                            End If
                            '*****************************************************
                            'We have to warmUp
                            For i = 0 To warmUpTime - 1
                                ' Each warm-up step waits 1000 ms, so warmUpTime counts seconds.
                                ' For example, 5 gives about 5 s, with an optional alive check
                                ' each second.
                                If checkIsAlive Then
                                    Me.CheckCBIsAlive(Me.FirstConnectedControlboxInfo, False, EDeviceClasses.NONE)
                                End If
                                clsTools.waitMS(1000)
                            Next

                            '*****************************************************
                            'Now get sample values to mitigate signal noise
                            Dim rs As New clsRunningStatistics
                            ' Despite its name this holds a single sample. rs does the averaging.
                            Dim avgCurrentMeasured As Double = 0
                            For i = 0 To sampleRate - 1
                                Dim aData() As Byte = {}
                                ' With a dedicated address, two bytes are read from external RAM
                                ' into aData(0..1), so the offset is 0.
                                If oRelaisMosfetAddresses.IsMotCurrentAddressAvailable Then
                                    ReDim aData(1)
                                    iCurrentPhyChannel = 0
                                    mError = Me.ReadData(Me.FirstConnectedControlboxInfo, (EDataLocation.EXTERNAL_RAM, oRelaisMosfetAddresses.MotCurrentAddress, 2), aData)
                                Else
                                    ' Otherwise the whole MOT_CURRENTS block is read, with two
                                    ' bytes per channel. Example: channel 3 uses offset 4, bytes 4
                                    ' and 5.
                                    iCurrentPhyChannel = 2 * (intChannel - 1)
                                    mError = Me.ReadIDDataRaw(Me.FirstConnectedControlboxInfo, ECBIDData.MOT_CURRENTS, aData)
                                End If
                                If strCalibrateShuntValuesDebugFilePath <> "" Then
                                    sb.AppendLine("---------------------------------------------------------")
                                    sb.AppendLine("  Iteration: " & i + 1 & " of " & sampleRate & " @ " & Date.Now.ToString("dd.MM.yyyy HH:mm:ss.fff"))
                                    If Not mError.Item2.IsError Then
                                        ' Logs the same little-endian value and scaling as the
                                        ' calculation below.
                                        sb.AppendLine($"Chan {intChannel}: current= {Format(((CInt(aData(iCurrentPhyChannel + 1)) << 8) + CInt(aData(iCurrentPhyChannel + 0))) * 2 ^ motCurrentScalingFactor, "0.000") & " A"}")
                                    Else
                                        sb.AppendLine("  Error: " & mError.ToString())
                                    End If
                                End If
                                If Not mError.Item2.IsError Then
                                    ' The value is (high << 8 + low) * 2^scaling. Example: low
                                    ' 0x10 and high 0x02 give 528, and with a scaling factor of -8
                                    ' that is 2.0625 A.
                                    avgCurrentMeasured = ((CInt(aData(iCurrentPhyChannel + 1)) << 8) + CInt(aData(iCurrentPhyChannel + 0))) * (2 ^ motCurrentScalingFactor)
                                Else
                                    ' The first failed read ends the method. The inner Finally
                                    ' still switches the relay off, and the outer Finally writes
                                    ' the log.
                                    Return mError
                                End If

                                ' Sleeps between samples but not after the last one.
                                rs.update(avgCurrentMeasured)
                                If i < sampleRate - 1 Then
                                    Threading.Thread.Sleep(sampleSleepTime)
                                End If
                            Next

                            ' The mean of all samples is the value fed into the formula.
                            Dim avgCurrent As Double = rs.Mean

                            '*****************************************************
                            'Check if the resulting calibration data is inside the bounds 
                            Dim strHWCalibShuntFactor As String = strShuntCalibFormula
                            ' "?i" is replaced before "?", so the channel number is not
                            ' overwritten by the current.
                            strHWCalibShuntFactor = strHWCalibShuntFactor.Replace("?i", intChannel).Replace("?", avgCurrent)
                            ' The formula engine returns its result as a string. Nothing or empty
                            ' means evaluation failed.
                            Dim resultCalibFactor As String = Me.CalcEngine.calcFormulaEngine(strHWCalibShuntFactor)
                            If resultCalibFactor Is Nothing OrElse resultCalibFactor = String.Empty Then
                                Return (enCommunicationErrors.Error, New SCommunicationError(ECommunicationError.CalibrationFormulaEvaluationError))
                            End If
                            ' CInt rounds, and X4 pads to at least four hex digits. Example:
                            ' "1234.6" becomes 1235, which is "04D3". Values above 0xFFFF or
                            ' negative ones give more digits and set the error, and the loop exits
                            ' after logging.
                            Dim strResultCalibFactor As String = CInt(resultCalibFactor).ToString("X4")
                            If strResultCalibFactor.Length > 4 Then
                                mError = (enCommunicationErrors.Error, New SCommunicationError(ECommunicationError.CalibrationFormulaEvaluationError))
                            End If
                            ' Swaps the byte order into little-endian. Example: "04D3" becomes
                            ' "D304".
                            Dim correctShuntCalibFactor As String = strResultCalibFactor.Substring(2, 2) & strResultCalibFactor.Substring(0, 2)

                            'now we have the right shunt calib factor
                            'we need to update the HW calib data with it
                            'we rely on DSo to deliver a correct string with correct 72Bytes 
                            'for the shunt calibration data
                            'also for performance reasons simple replace should work
                            If aHWCalibReplace Is Nothing OrElse aHWCalibReplace.Length = 0 Then
                                ' The default template locates the channel's 4-character slot by
                                ' channel number.
                                StrHWCalibResult = strSearchPattern.Replace("?i", intChannel).Replace("??", StrHWCalibResult).Replace("?", correctShuntCalibFactor)
                            ElseIf aHWCalibReplace.Length = 1 Then
                                ' A single custom template is reused for every channel through
                                ' "?i". Surrounding quotes are trimmed before evaluation.
                                StrHWCalibResult = aHWCalibReplace(0).Replace("?i", intChannel).Replace("??", StrHWCalibResult).Replace("?", correctShuntCalibFactor)
                                StrHWCalibResult = StrHWCalibResult.Trim(""""c)
                            Else
                                ' Per-channel templates are picked by loop index and get no "?i"
                                ' substitution.
                                StrHWCalibResult = aHWCalibReplace(idx).Replace("??", StrHWCalibResult).Replace("?", correctShuntCalibFactor)
                                StrHWCalibResult = StrHWCalibResult.Trim(""""c)
                            End If

                            'Now always evaluate it.
                            StrHWCalibResult = Me.CalcEngine.calcFormulaEngine(StrHWCalibResult)
                            ' An evaluation failure returns at once. The relay is still switched
                            ' off in the Finally.
                            If StrHWCalibResult Is Nothing OrElse StrHWCalibResult = String.Empty Then
                                Return (enCommunicationErrors.Error, New SCommunicationError(ECommunicationError.CalibrationFormulaEvaluationError))
                            End If
                            If strCalibrateShuntValuesDebugFilePath <> "" Then
                                sb.AppendLine("---------------------------------------------------------")
                                sb.AppendLine("  Average: " & avgCurrent & " A")
                                sb.AppendLine("  Calculated factor is: 0x" & strResultCalibFactor & " (" & resultCalibFactor & ") for " & strHWCalibShuntFactor)
                                sb.AppendLine("  New HW calib data string is: " & StrHWCalibResult)
                                sb.AppendLine("---------------------------------------------------------" & vbNewLine)
                            End If
                            ' Exit For leaves via the Finally, so the relay is switched off and
                            ' the error is kept.
                            If mError.Item2.IsError Then
                                ' get out, there has been an error
                                Exit For
                            End If
                        Finally
                            ' On success, the relay-off result becomes the result, so a failure to
                            ' switch off also stops calibration. After an earlier error the relay
                            ' is still switched off, but the earlier error is kept.
                            If Not mError.Item2.IsError Then
                                'turn Relais off before we exit method
                                mError = Me.setRelaisAndMosfetChannelPin(False, oRelaisMosfetAddresses)
                            Else
                                'turn Relais off before we exit method
                                Call Me.setRelaisAndMosfetChannelPin(False, oRelaisMosfetAddresses)
                            End If
                        End Try

                        ' Stops after the first failing channel, so later channels are never
                        ' energised.
                        If mError.Item2.IsError Then
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    ' Any exception, including a failed CInt, becomes UnknownError carrying the
                    ' exception.
                    mError = (enCommunicationErrors.UnknownError, New SCommunicationError(ECommunicationError.Error, ex))
                Finally
                    ' The log is appended to the file on both success and failure. Errors writing
                    ' the file are ignored.
                    If strCalibrateShuntValuesDebugFilePath <> "" Then
                        sb.AppendLine("---------------------------------------------------------")
                        sb.AppendLine("Result: " & mError.ToString)
                        sb.AppendLine("---------------------------------------------------------")
                        sb.AppendLine("")
                        Try
                            My.Computer.FileSystem.WriteAllText(strCalibrateShuntValuesDebugFilePath, sb.ToString(), True)
                        Catch enast As Exception
                        End Try
                    End If
                End Try
                ' The calibration string is written to the device only after all channels succeed,
                ' so a partial calibration is never stored.
                If Not mError.Item2.IsError Then
                    mError = WriteHWCalibrationData(Me.FirstConnectedControlboxInfo, StrHWCalibResult)
                End If
            End If
        End If
        ' Returns the last error, or the write result on success.
        Return mError
    End Function

#End Region

End Class
End Namespace
