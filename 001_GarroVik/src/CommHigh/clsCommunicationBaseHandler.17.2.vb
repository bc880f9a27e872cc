Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler

#Region " Public Methods "

    ''' <summary>
    ''' Starts or prepares the shunt calibration of a controlbox according to the 'FWC_ABM_ShuntCalibrateChannels' discription file entries but adapted to EPDS.
    ''' If it is done for one channel then it is done for all of them. Each enabled channel has one relais and one mosfet for each half bridge (forward / backward) except channel 10 which has only
    ''' one current to ground which is part of one H-Bridge output to ground. Beside for channel 10 one shunt calibration exists only for each enabled channel and not for each driving direction (forward and backward). 
    ''' </summary>
    ''' <param name="aChannels"></param>
    ''' <param name="aRelaisMosfetAddresses"></param>
    ''' <param name="strShuntCalibFormula"></param>
    ''' <param name="oSShuntCalibrationData"></param>
    ''' <param name="aHWCalibReplace"></param>
    ''' <param name="strHWCalibData"></param>
    ''' <param name="strCalibrateShuntValuesDebugFilePath"></param>
    ''' <returns></returns>
    ''' <remarks>If strCalibrateShuntValuesDebugFilePath is set then a verbous debug output is written</remarks>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function doShuntCalibration(ByVal aChannels As String(),
                                       ByVal aRelaisMosfetAddresses As SRelaisAndMosfetAddresses(),
                                       ByVal strShuntCalibFormula As String,
                                       ByVal oSShuntCalibrationData As SShuntCalibrationData,
                                       Optional ByVal aHWCalibReplace() As String = Nothing,
                                       Optional ByVal strHWCalibData As String = "",
                                       Optional ByVal strCalibrateShuntValuesDebugFilePath As String = "") As enCommunicationErrors

        ' MethodImplOptions.Synchronized locks on this instance, so two calibrations through the
        ' same handler run one after the other and never switch channels at the same time.
        Dim eResult As enCommunicationErrors = 0
        Dim oSBDebug As New System.Text.StringBuilder
        ' Default patch formula. ?i is the channel, ?? the current data string and ? the reversed
        ' hex factor. Each channel owns 4 hex characters starting at 1-based position
        ' ((channel-1)*4)+1. For channel 3 that is characters 9 to 12, so the data string must
        ' hold at least 4 characters per channel.
        Dim strHWCalibDataReplace As String = "REPLACE(""??"";((?i-1)*4)+1;4;""?"")"
        Dim strCurHWCalibData As String = ""
        Dim intMotCurrentScalingFactor As Integer = oSShuntCalibrationData.MotCurrentScalingFactor
        Dim intWarmUpTime As Integer = oSShuntCalibrationData.WarmUpTime
        Dim intSampleRate As Integer = oSShuntCalibrationData.SampleRate
        Dim intSampleSleepTime As Integer = oSShuntCalibrationData.SampleSleepTime
        Dim bCheckIsAlive As Boolean = oSShuntCalibrationData.CheckIsAlive

        If (aChannels Is Nothing OrElse aChannels.Length = 0) Or (aRelaisMosfetAddresses Is Nothing OrElse aRelaisMosfetAddresses.Length = 0) Then
            Return enCommunicationErrors.ERR_IllegalParameter
        ElseIf aChannels.Length <> aRelaisMosfetAddresses.Length Then
            Return enCommunicationErrors.ERR_IllegalParameter
        ElseIf strShuntCalibFormula Is Nothing OrElse (strShuntCalibFormula = "" OrElse strShuntCalibFormula = String.Empty) Then
            Return enCommunicationErrors.ERR_IllegalParameter
        ElseIf aHWCalibReplace IsNot Nothing AndAlso aHWCalibReplace.Length > 0 AndAlso
               ((aHWCalibReplace.Length > 1 And aHWCalibReplace.Length <> aChannels.Length) Or
               (aHWCalibReplace.Length = 1 And aChannels.Length > 1 And Not aHWCalibReplace(0).Contains("?i"))) Then
            Return enCommunicationErrors.ERR_IllegalParameter
        End If

        If bCheckIsAlive = True Then
            ' Check if currently selected connection to the Controlbox is still alive
            checkCBIsAlive(Me.FirstConnectedControlboxInfo, False, Nothing)
        End If

        ' In VB, = "" is also true for Nothing, so a missing string is read from the box as well.
        ' If that read fails, no channel is touched and the read error is returned.
        If strHWCalibData = "" OrElse (strHWCalibData Is String.Empty) Then
            ' read HW calibration data if not read before
            eResult = readHWCalibData(Me.FirstConnectedControlboxInfo, strHWCalibData, False)
        End If

        If eResult = enCommunicationErrors.Success Then
            Try
                ' Save base HW Calib data string
                strCurHWCalibData = strHWCalibData

                ' Prepare debugging
                If strCalibrateShuntValuesDebugFilePath <> "" Then
                    oSBDebug = New System.Text.StringBuilder
                    oSBDebug.AppendLine("************************************************************")
                    oSBDebug.AppendLine("Shunt Calibration: " & Now.ToString)
                    oSBDebug.AppendLine(String.Format("WarmUp: {0}, Sleep: {1}, Scaling Factor: {2}", intWarmUpTime, intSampleSleepTime, intMotCurrentScalingFactor))
                    oSBDebug.AppendLine("Base HW Calib Data: " & strCurHWCalibData)
                    oSBDebug.AppendLine("************************************************************")
                    oSBDebug.AppendLine("")
                End If

                For intChannelIndex As Integer = 0 To aChannels.Length - 1
                    Dim intMotCurrentAddressArrayIndex As Integer = 0
                    ' Channel numbers come in as text. Only 1 to 10 are accepted.
                    Dim intCurrentChannel As Integer = CInt(aChannels(intChannelIndex))
                    ' Check current channel validity
                    If intCurrentChannel <= 0 Or intCurrentChannel > 10 Then
                        Return enCommunicationErrors.ERR_IllegalParameter
                    End If

                    If strCalibrateShuntValuesDebugFilePath <> "" Then
                        oSBDebug.AppendLine("=========================================================")
                        oSBDebug.AppendLine("ShuntCalibration: Channel: " & intCurrentChannel & " @ " & Now.ToString("dd.MM.yyyy HH:mm:ss.fff"))
                        oSBDebug.AppendLine("=========================================================")
                    End If

                    ' set pin
                    Dim oRelaisAndMosfetAddresses As SRelaisAndMosfetAddresses = aRelaisMosfetAddresses(intChannelIndex)
                    ' Actiavate driving direction and PWM of current channel in order to load controlbox shunts of current channel up to maximum
                    eResult = setRelaisAndMosfetChannelPin(True, oRelaisAndMosfetAddresses)
                    ' The Try starts after the switch-on, so the Finally always switches the
                    ' channel off again. This also covers a failed or partly completed switch-on
                    ' and every Return inside.
                    Try
                        If eResult = enCommunicationErrors.Success Then
                            ' wait in order to load the maximum current running through current controlbox shunt and mosfet of current channel
                            For intWarmUpRun As Integer = 0 To intWarmUpTime - 1
                                ' Check if currently selected connection to the Controlbox is still alive
                                If bCheckIsAlive = True Then
                                    checkCBIsAlive(Me.FirstConnectedControlboxInfo, False, Nothing)
                                End If
                                ' WarmUp each channel for one second
                                Garrovik.Tools.Utilities.clsTools.waitMS(1000)
                            Next

                            ' sampling data of current channel and calc statistics
                            Dim oRunningStatistics As New Tools.Utilities.clsRunningStatistics
                            Dim dblCurrentCBCurr As Double = 0.0

                            For intSampleRun As Integer = 0 To intSampleRate - 1
                                Dim aReadBytes() As Byte = New Byte(-1) {}

                                If oRelaisAndMosfetAddresses.IsMotCurrentAddressAvailable Then
                                    aReadBytes = New Byte(1) {}
                                    intMotCurrentAddressArrayIndex = 0
                                    eResult = readDataFromCB(Me.FirstConnectedControlboxInfo, Communication.IControlBox.EnumDataLocation.Eeprom, aReadBytes, oRelaisAndMosfetAddresses.MotCurrentAddress, 2)
                                Else
                                    ' first sample channel gives current at address 38 to 39, second sample gives address 40 to 41 etc
                                    intMotCurrentAddressArrayIndex = 2 * (intCurrentChannel - 1)
                                    eResult = readIDDataRaw(Me.FirstConnectedControlboxInfo, Communication.enCBIDData.r8AD8conversion_1, aReadBytes)
                                End If

                                ' write result into debug sting builder
                                If strCalibrateShuntValuesDebugFilePath <> "" Then
                                    oSBDebug.AppendLine("---------------------------------------------------------")
                                    oSBDebug.AppendLine("  Iteration: " & intSampleRun + 1 & " of " & intSampleRate & " @ " & Now.ToString("dd.MM.yyyy HH:mm:ss.fff"))
                                    If eResult = enCommunicationErrors.Success Then
                                        ' Same formula as the value used for the statistics below;
                                        ' keep both in step.
                                        oSBDebug.AppendLine(String.Format("Chan {0}: current= {1}", intCurrentChannel, Format(((CInt(aReadBytes(intMotCurrentAddressArrayIndex + 1)) << 8) + aReadBytes(intMotCurrentAddressArrayIndex + 0)) * 2 ^ intMotCurrentScalingFactor, "0.000") & " A"))
                                    Else
                                        oSBDebug.AppendLine("  Error: " & eResult.ToString)
                                    End If
                                End If

                                If eResult = enCommunicationErrors.Success Then
                                    ' Two raw bytes with the low byte first, scaled by 2 to the
                                    ' power of MotCurrentScalingFactor. Example: bytes &H34, &H12
                                    ' give &H1234 = 4660. With factor -2 that is 4660 * 0.25 =
                                    ' 1165.
                                    dblCurrentCBCurr = ((CInt(aReadBytes(intMotCurrentAddressArrayIndex + 1)) << 8) + aReadBytes(intMotCurrentAddressArrayIndex + 0)) * 2 ^ intMotCurrentScalingFactor
                                    oRunningStatistics.update(dblCurrentCBCurr)
                                Else
                                    ' not successfully read > exit shunt calibration
                                    Return eResult
                                End If

                                ' The sleep is only between samples. 10 samples with 50 ms sleep
                                ' add 9 * 50 = 450 ms.
                                If intSampleRun < intSampleRate - 1 Then
                                    System.Threading.Thread.Sleep(intSampleSleepTime)
                                End If
                            Next intSampleRun

                            Dim dblCurrentCBAvgCurr As Double = oRunningStatistics.Mean

                            ' determine current(s) within shunt calibration formula
                            Dim strCalcShuntCalibFormula As String = strShuntCalibFormula

                            Dim strCalibFactor As String
                            Dim strCalibFactorHEX As String
                            Dim strCalibFactorReverseHEX As String

                            ' Replace current within ShuntCalibration formula by calculated average current
                            strCalcShuntCalibFormula = strCalcShuntCalibFormula.Replace("?i", intCurrentChannel).Replace("?", dblCurrentCBAvgCurr)
                            ' calculate shunt calibration factor for current channel
                            strCalibFactor = CalcEngine.calcFormulaEngine(strCalcShuntCalibFormula)

                            If strCalibFactor Is Nothing OrElse strCalibFactor = String.Empty Then
                                ' No factor means this channel fails. The Finally below still
                                ' switches the channel off.
                                Return enCommunicationErrors.ERR_OutOfRange
                            End If

                            ' convert calculated shunt calibration factor into reversed hex value string and check factor to be not wider than 2 Byte (valid values are from 0x8001 to 0x7FFF)
                            Dim intCalibFactor As Integer = CInt(strCalibFactor)
                            strCalibFactorHEX = (intCalibFactor And &HFFFF).ToString("X4")
                            ' Only the result is set here and the loop goes on. The string is
                            ' still patched and logged for this channel, and the loop is left at
                            ' the check further down.
                            If intCalibFactor < -&H7FFF OrElse intCalibFactor > &H7FFF Then
                                eResult = enCommunicationErrors.ERR_OutOfRange
                            End If

                            ' Swaps the two bytes so the low byte comes first. Example: 250 gives
                            ' "00FA", which becomes "FA00".
                            strCalibFactorReverseHEX = strCalibFactorHEX.Substring(2, 2) & strCalibFactorHEX.Substring(0, 2)

                            ' update shunt calibration string for all channels
                            If aHWCalibReplace Is Nothing OrElse aHWCalibReplace.Length = 0 Then
                                ' default for parameterfile generated with the ABM runonce generator
                                strCurHWCalibData = strHWCalibDataReplace.Replace("?i", intCurrentChannel).Replace("??", strCurHWCalibData).Replace("?", strCalibFactorReverseHEX)
                            ElseIf aHWCalibReplace.Length = 1 Then
                                '  use only the first given formula
                                strCurHWCalibData = aHWCalibReplace(0).Replace("?i", intCurrentChannel).Replace("??", strCurHWCalibData).Replace("?", strCalibFactorReverseHEX)
                                ' Surrounding double quotes are removed from the evaluated input.
                                ' The default branch above does not trim.
                                strCurHWCalibData = strCurHWCalibData.Trim("""")
                            Else
                                ' use the parsing formula for the current channel
                                strCurHWCalibData = aHWCalibReplace(intChannelIndex).Replace("??", strCurHWCalibData).Replace("?", strCalibFactorReverseHEX)
                                strCurHWCalibData = strCurHWCalibData.Trim(""""c)
                            End If

                            ' FWC_ABM_ShuntCalibrateChannels,51,*H,REPLACE(""??"";((?i-1)*4)+1;4;""?"") Berechnung ?i Channel, ?? aktueller String, ? Eingabefeld bzw. berechnete Formel

                            ' replace current HW point in HW calibration data string
                            strCurHWCalibData = CalcEngine.calcFormulaEngine(strCurHWCalibData)
                            If strCurHWCalibData Is Nothing OrElse strCurHWCalibData = String.Empty Then
                                Return enCommunicationErrors.ERR_OutOfRange
                            End If

                            ' Save HW Calib step result
                            If strCalibrateShuntValuesDebugFilePath <> "" Then
                                oSBDebug.AppendLine("---------------------------------------------------------")
                                oSBDebug.AppendLine("  Average: " & dblCurrentCBAvgCurr & " A")
                                oSBDebug.AppendLine("  Calculated factor is: 0x" & strCalibFactorHEX & " (" & strCalibFactor & ")" & " for " & strCalcShuntCalibFormula)
                                oSBDebug.AppendLine("  New HW calib data string is: " & strCurHWCalibData)
                                oSBDebug.AppendLine("---------------------------------------------------------" & vbNewLine)
                            End If

                            ' Only the width check above gets here with an error. Leaving the loop
                            ' skips the remaining channels, and the write at the end is skipped
                            ' too.
                            If eResult <> enCommunicationErrors.Success Then
                                ' not successfully written > exit shunt calibration
                                Exit For
                            End If
                        End If
                    Finally
                        ' After a successful channel, the switch-off result becomes the result. A
                        ' failed switch-off therefore stops the final write of the calibration
                        ' data. After an error, the reset still runs but the first error is kept.
                        If eResult = enCommunicationErrors.Success Then
                            ' deactivate pin
                            eResult = setRelaisAndMosfetChannelPin(False, oRelaisAndMosfetAddresses)
                        Else
                            ' first reset pin
                            setRelaisAndMosfetChannelPin(False, oRelaisAndMosfetAddresses)
                        End If
                    End Try
                    If eResult <> enCommunicationErrors.Success Then
                        Exit For
                    End If
                Next intChannelIndex
            Catch ex As Exception
                ' Any exception ends up here, for example from a non-numeric channel, the formula
                ' engine, CInt or a too-short byte array. The inner Finally has already switched
                ' the current channel off.
                eResult = enCommunicationErrors.ERR_IllegalParameter
            Finally
                If strCalibrateShuntValuesDebugFilePath <> "" Then
                    oSBDebug.AppendLine("---------------------------------------------------------")
                    oSBDebug.AppendLine("Result: " & eResult.ToString)
                    oSBDebug.AppendLine("---------------------------------------------------------")
                    oSBDebug.AppendLine("")

                    Try
                        ' write debug file
                        My.Computer.FileSystem.WriteAllText(strCalibrateShuntValuesDebugFilePath, oSBDebug.ToString, True)
                    Catch ex As Exception
                        ' ignor file unavailable!
                    End Try
                End If
            End Try

            ' The box is written once, after every channel has succeeded. Any error or early
            ' Return leaves the stored calibration data on the box unchanged.
            If eResult = enCommunicationErrors.Success Then
                ' save new HW calibration data string into Controlbox
                eResult = writeHWCalibData(Me.FirstConnectedControlboxInfo, strCurHWCalibData)
            End If
        End If

        Return eResult
    End Function

    ''' <summary>
    ''' Set Enable, direction and pwm pin according to the current relais and mosfet addresses for the current channel
    ''' </summary>
    ''' <param name="bSet"></param>
    ''' <param name="oRelaisAndMosfetAddresses"></param>
    ''' <returns></returns>
    ''' <remarks>The relais and Mosfet are activated only if the first and the writing of the PWM both succeed. If only the first write succeeds then the relais is deactivated again</remarks>
    Private Function setRelaisAndMosfetChannelPin(ByVal bSet As Boolean, ByVal oRelaisAndMosfetAddresses As SRelaisAndMosfetAddresses) As enCommunicationErrors
        Dim eResult As enCommunicationErrors = 0
        Dim intPWM As Integer = 0
        Dim eDirection As SRelaisAndMosfetAddresses.enDrivingDirection = SRelaisAndMosfetAddresses.enDrivingDirection.NONE
        Dim byEnable As Byte = 0

        ' Switch-on order is enable, then direction, then PWM. Switch-off uses the same order with
        ' 0, NONE and 0.
        If bSet Then
            ' activate enable, direction and pwm pin
            intPWM = &H8000   ' max PWM
            eDirection = SRelaisAndMosfetAddresses.enDrivingDirection.UP
            byEnable = &HFF   ' activate pin
        Else
            ' deactivate all pins
            intPWM = &H0   ' min PWM
            eDirection = SRelaisAndMosfetAddresses.enDrivingDirection.NONE
            byEnable = &H0
        End If
        ' Enable Mot Current Measurement pin
        eResult = writeDataToCB(Me.FirstConnectedControlboxInfo, Communication.IControlBox.EnumDataLocation.Eeprom, byEnable, oRelaisAndMosfetAddresses.EnableMotCurrentMeasurementAddress)

        If eResult = enCommunicationErrors.Success Then
            ' Driving direction pin
            eResult = writeDataToCB(Me.FirstConnectedControlboxInfo, Communication.IControlBox.EnumDataLocation.Eeprom, CByte(eDirection), oRelaisAndMosfetAddresses.DirectionAddress)
            If eResult = enCommunicationErrors.Success Then
                ' PWM pin
                eResult = writeDataToCB(Me.FirstConnectedControlboxInfo, Communication.IControlBox.EnumDataLocation.Eeprom, Garrovik.Tools.Utilities.clsConvert.convertInteger2ByteArray(intPWM, 2), oRelaisAndMosfetAddresses.PWMAddress)
            Else
                ' Reset driving direction to none
                writeDataToCB(Me.FirstConnectedControlboxInfo, Communication.IControlBox.EnumDataLocation.Eeprom, CByte(SRelaisAndMosfetAddresses.enDrivingDirection.NONE), oRelaisAndMosfetAddresses.DirectionAddress)
                ' Reset enable PIN to 0
                writeDataToCB(Me.FirstConnectedControlboxInfo, Communication.IControlBox.EnumDataLocation.Eeprom, CByte(0), oRelaisAndMosfetAddresses.EnableMotCurrentMeasurementAddress)
            End If
        Else
            ' Reset enable PIN to 0
            writeDataToCB(Me.FirstConnectedControlboxInfo, Communication.IControlBox.EnumDataLocation.Eeprom, CByte(0), oRelaisAndMosfetAddresses.EnableMotCurrentMeasurementAddress)
        End If

        Return eResult
    End Function

    ''' <summary>
    ''' Writes one byte at the given address. Without an initialized box nothing is written and 0 is
    ''' returned. Otherwise Write's return value is passed on.
    ''' </summary>
    Public Function testwrite(ByVal iEepromaddress As Integer, ByVal btData As Byte) As Integer
        Dim intRetVal As Integer = 0

        If Me.FirstConnectedControlboxInfo.IsInitialized Then
            ' ---------------------------------
            ' create byte array
            Dim btBuffer(0) As Byte
            btBuffer(0) = btData

            ' overload from IControlBox 
            intRetVal = Me.FirstConnectedControlboxInfo.Controlbox.Write(btBuffer, iEepromaddress, 1)
        End If

        Return intRetVal
    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Sends KillID codes to Controlbox. In EDMS only
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo"></param>
    ''' <returns>The cReturn value</returns>
    ''' <remarks>The kill id code sent to the Controlbox will prevent the Controlbox to operate
    ''' until the correct unlock code is provided</remarks>
    Private Function sendKillIDCodeBootloaderCommand(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bReconnectAfterFlash As Boolean = False) As enCommunicationErrors
        Dim eResult As enCommunicationErrors = 0

        ' Without a loaded flash image no kill code is sent. The box is still re-initialised below
        ' and ERR_DataIncomplete is returned.
        If Me.IsFlashImageFileLoaded Then

            ' Reset active flash if existing
            Me.CommunicationHelper.Flasher(0).CBCommunicationObject = Me.CBCommunicationObject()

            ' Check if currently selected connection to the Controlbox is still alive
            checkCBIsAlive(oConnectedControlboxInfo, False, Nothing)

            ' update connection only if CB already initialized
            If oConnectedControlboxInfo.IsInitialized Then
                oConnectedControlboxInfo.Controlbox.Connect()

                ' Check if currently selected connection to the Controlbox is still alive
                checkCBIsAlive(oConnectedControlboxInfo, False, Nothing)
            End If

            ' Send IDCodeKill commands
            eResult = Me.CommunicationHelper.Flasher(0).killIDCodes()
        Else
            eResult = enCommunicationErrors.ERR_DataIncomplete
        End If

        ' This runs for both branches. Exceptions are swallowed, so the kill result is always
        ' returned. If the wait throws, reinitCB is skipped.
        Try
            ' wait shortly till controlbox is connectable again 
            If bReconnectAfterFlash Then
                ' The wait length comes from the box's minimum reconnect time after a firmware
                ' flash.
                System.Threading.Thread.Sleep(oConnectedControlboxInfo.Controlbox.ReconnectAfterFirmwareFlashTimeoutMin)
            End If

            ' finally re-init controlbox
            Me.reinitCB()
        Catch ex As Exception
            ' something went wrong while initializing the Controlbox or testing the connection
        End Try

        Return eResult
    End Function

#End Region

#Region " Structures "

    ''' <summary>
    ''' Structure containing data of connected donlge
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure SDongleData

        ''' <summary>
        ''' Donglename format constant prefix
        ''' </summary>
        ''' <remarks></remarks>
        Public Const C_DONGLE_PREFIX As String = "DONGLE-"

        ''' <summary>
        ''' Dongle format ENUM. May be e.g. valid
        ''' </summary>
        ''' <remarks>Should contain always at least "unknown"</remarks>
        Public DongleFomat As enDongleFormat

        ''' <summary>
        ''' Dongle version of donglename (or in future special dongle name)
        ''' </summary>
        ''' <remarks></remarks>
        Public DongleVersion As Integer

        ''' <summary>
        ''' Flag to indicate if content shall be treated as valid or not
        ''' </summary>
        ''' <remarks></remarks>
        Public ValidByte As Byte

        ''' <summary>
        ''' Corresponding controlbox type (currently extracted from donglename)
        ''' </summary>
        ''' <remarks></remarks>
        Public InternalProductType As Communication.enInternalProductType

        ''' <summary>
        ''' Corresponding controlbox variant (currently extracted from donglename)
        ''' </summary>
        ''' <remarks></remarks>
        Public InternalProductVariant As Communication.enInternalProductVariant

        ''' <summary>
        ''' Device type the parameter file is targeted to (diag tester variant, external tester, etc.)
        ''' </summary>
        ''' <remarks>Use this type to align e.g. provided diag packages and parameter files</remarks>
        Public DeviceType As Communication.Communication.EnumDevice

        ''' <summary>
        ''' Parameter config version (stored in parameterblock)
        ''' </summary>
        ''' <remarks></remarks>
        Public ConfigVersion As System.Version

        ''' <summary>
        ''' Controlbox name of config derived by project name (or set by user)
        ''' </summary>
        ''' <remarks></remarks>
        Public DisplayedControlboxName As String

        ''' <summary>
        ''' Available controlbox branding of config
        ''' </summary>
        ''' <remarks></remarks>
        Public Branding As ObjectData.enBranding

        ''' <summary>
        ''' Buildnumber of saved parameter file
        ''' </summary>
        ''' <remarks></remarks>
        Public BuildNr As Integer

        ''' <summary>
        ''' Name of the file that shall be opened with e.g. the included configuration
        ''' </summary>
        ''' <remarks>If empty then no file exists</remarks>
        Public FileName As String

        ''' <summary>
        ''' Parameterization info stored in the dongle
        ''' </summary>
        ''' <remarks></remarks>
        Public ParameterizationInfoUserPC As String

        ''' <summary>
        ''' Parameterization time info stored in the dongle
        ''' </summary>
        ''' <remarks></remarks>
        Public ParameterizationInfoDateTime As String

        ''' <summary>
        ''' With bInit = False every field keeps its default. ConfigVersion and the strings are then
        ''' Nothing, and HasDisplayedControlboxName would throw.
        ''' </summary>
        Public Sub New(ByVal bInit As Boolean)
            If bInit Then
                DongleFomat = enDongleFormat.UNKNOWN
                DongleVersion = -1
                ValidByte = CByte(0)
                InternalProductType = CType(-1, Communication.enInternalProductType)
                InternalProductVariant = CType(0, Communication.enInternalProductVariant)
                DeviceType = CType(0, Communication.Communication.EnumDevice)
                ConfigVersion = New Version(0, 0, 0, 0)
                DisplayedControlboxName = ""
                Branding = CType(255, ObjectData.enBranding)
                BuildNr = 0
                FileName = ""
                ParameterizationInfoUserPC = ""
                ParameterizationInfoDateTime = ""
            End If
        End Sub

        ''' <summary>
        ''' Returns if dongle content is valid or not
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsValid As Boolean
            Get
                ' Only the exact value 1 counts as valid. Any other non-zero byte means invalid.
                Return Me.ValidByte = 1
            End Get
        End Property

        Public ReadOnly Property ConfigVersionString As String
            Get
                If Not Me.ConfigVersion Is Nothing Then
                    ' Version.ToString(3) throws unless ConfigVersion has at least major, minor
                    ' and build. The short form below needs major and minor.
                    Return Me.ConfigVersion.ToString(3)
                Else
                    Return Tools.Utilities.clsConvert.getParsedVersion("0.0.0", 3).ToString(3)
                End If
            End Get
        End Property

        Public ReadOnly Property ShortConfigVersionString As String
            Get
                If Not Me.ConfigVersion Is Nothing Then
                    Return Me.ConfigVersion.ToString(2)
                Else
                    Return Tools.Utilities.clsConvert.getParsedVersion("0.0", 2).ToString(2)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Format in a way that the version of different instances can be compared
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ComparableFormattedFWRevision As String
            Get
                If Not Me.ConfigVersion Is Nothing Then
                    Return ObjectData.clsFirmware.getFormattedRevisionString(Me.ConfigVersion)
                Else
                    Return ObjectData.clsFirmware.getFormattedRevisionString(New Version(0, 0, 0, 0))
                End If
            End Get
        End Property

        Public Function getConfigVersionDisplayString(Optional ByVal strConfigStringPattern As String = "Config-Rev. {0}") As String
            ' With an empty pattern, or Nothing, which VB also treats as "", the bare version is
            ' returned. A pattern without {0} is returned without the version.
            If strConfigStringPattern <> "" Then
                Return String.Format(strConfigStringPattern, Me.ConfigVersionString)
            Else
                ' no pattern provided
                Return Me.ConfigVersionString
            End If
        End Function

        ''' <summary>
        ''' Check if controlbox name is set
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property HasDisplayedControlboxName As Boolean
            Get
                ' DisplayedControlboxName must not be Nothing here. Whitespace alone counts as not
                ' set.
                Return Me.DisplayedControlboxName.Trim <> ""
            End Get
        End Property

    End Structure

    ''' <summary>
    ''' Structure to contain the meta data information from the device
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure SControlboxIDDataSummary
        Public ErrorCode As enCommunicationErrors
        Public ParametrizationInfo As String
        Public ProductionData As String
        Public MDFilename As String
        Public MDUserChanged As String
        Public MDDateChanged As String
        Public MDOriginator As String
        Public MDDateCreated As String

        Public Sub New(ByVal oErrorCode As enCommunicationErrors,
                       ByVal sParametrizationInfo As String,
                       ByVal sProductionData As String,
                       ByVal sMDFilename As String,
                       ByVal sMDUserChanged As String,
                       ByVal sMDDateChanged As String,
                       ByVal sMDOriginator As String,
                       ByVal sMDDateCreated As String)
            Me.ErrorCode = oErrorCode
            Me.ParametrizationInfo = sParametrizationInfo
            Me.ProductionData = sProductionData
            Me.MDFilename = sMDFilename
            Me.MDUserChanged = sMDUserChanged
            Me.MDDateChanged = sMDDateChanged
            Me.MDOriginator = sMDOriginator
            Me.MDDateCreated = sMDDateCreated
        End Sub

        ''' <summary>
        ''' Same as the full constructor, but ProductionData is set to "".
        ''' </summary>
        Public Sub New(ByVal oErrorCode As enCommunicationErrors,
                       ByVal sParametrizationInfo As String,
                       ByVal sMDFilename As String,
                       ByVal sMDUserChanged As String,
                       ByVal sMDDateChanged As String,
                       ByVal sMDOriginator As String,
                       ByVal sMDDateCreated As String)
            Me.ErrorCode = oErrorCode
            Me.ParametrizationInfo = sParametrizationInfo
            Me.ProductionData = ""
            Me.MDFilename = sMDFilename
            Me.MDUserChanged = sMDUserChanged
            Me.MDDateChanged = sMDDateChanged
            Me.MDOriginator = sMDOriginator
            Me.MDDateCreated = sMDDateCreated
        End Sub

        Public Overrides Function toString() As String
            Dim oSB As New System.Text.StringBuilder

            oSB.AppendLine("ParameterizationInfo:" & ControlChars.Tab & Me.ParametrizationInfo)
            oSB.AppendLine("ProductionData:" & New String(ControlChars.Tab, 2) & Me.ProductionData)
            ' Creator and change lines are written even when the metadata upload failed.
            If Me.ErrorCode = enCommunicationErrors.Success Then
                oSB.AppendLine("Metadata:")
                oSB.AppendLine("Parameterfile:" & New String(ControlChars.Tab, 2) & Me.MDFilename)
            Else
                oSB.AppendLine("Metadata:" & ControlChars.Tab & "Error uploading metadata")
            End If
            oSB.AppendLine("Created (User):" & New String(ControlChars.Tab, 2) & Me.MDOriginator)
            oSB.AppendLine("Created (Date):" & New String(ControlChars.Tab, 2) & Me.MDDateCreated)
            oSB.AppendLine("Last Change (User):" & New String(ControlChars.Tab, 2) & Me.MDUserChanged)
            oSB.AppendLine("Last Change (Date):" & New String(ControlChars.Tab, 2) & Me.MDDateChanged)

            Return (oSB.ToString)
        End Function

    End Structure

    Public Structure SShuntCalibrationData
        Public MotCurrentScalingFactor As Integer
        Public WarmUpTime As Integer
        Public SampleRate As Integer
        Public SampleSleepTime As Integer
        Public CheckIsAlive As Boolean

        Public Sub New(ByVal iMotCurrentScalingFactor As Integer,
                       ByVal iWarmUpTime As Integer,
                       ByVal iSampleRate As Integer,
                       ByVal iSampleSleepTime As Integer,
                       ByVal bCheckIsAlive As Boolean)
            Me.MotCurrentScalingFactor = iMotCurrentScalingFactor
            Me.WarmUpTime = iWarmUpTime
            Me.SampleRate = iSampleRate
            Me.SampleSleepTime = iSampleSleepTime
            Me.CheckIsAlive = bCheckIsAlive
        End Sub
    End Structure

    Public Structure SRelaisAndMosfetAddresses
        Public Const DIRECTION_BIT_LENGTH As Integer = 2
        Public Const PWM_BYTE_LENGTH As Integer = 2
        Public DirectionAddress As Long                 ' Driving direction usually enum of Bit_0 and Bit_1
        Public PWMAddress As Long                       ' PWM value for dirver pin by Mosfet for one activated relais
        Public EnableMotCurrentMeasurementAddress As Long
        Public MotCurrentAddress As Long

        ''' <summary>
        ''' Semicolon-separated hex addresses in the order direction, PWM, enable and optional motor
        ''' current. Fewer than three fields throw.
        ''' </summary>
        Public Sub New(ByVal strAddresses As String)
            Dim aAddresses() As String = strAddresses.Split(CChar(";"))
            DirectionAddress = Tools.Utilities.clsConvert.convertHexStringToInteger(aAddresses(0))
            PWMAddress = Tools.Utilities.clsConvert.convertHexStringToInteger(aAddresses(1))
            EnableMotCurrentMeasurementAddress = Tools.Utilities.clsConvert.convertHexStringToInteger(aAddresses(2))
            If aAddresses.Length >= 4 Then
                MotCurrentAddress = Tools.Utilities.clsConvert.convertHexStringToInteger(aAddresses(3))
            End If
        End Sub

        Public ReadOnly Property IsMotCurrentAddressAvailable As Boolean
            Get
                ' Address 0, or a missing fourth field, means no direct address. The calibration
                ' then reads the current from the ID data conversion instead.
                Return Me.MotCurrentAddress > 0
            End Get
        End Property

        Public Enum enDrivingDirection As Byte
            NONE = CByte(&H0)
            UP = CByte(&H1)
            DOWN = CByte(&H2)
        End Enum

    End Structure

#End Region

#Region " Enumerations "

    Public Enum enDongleFormat
        UNKNOWN
        VALID
    End Enum

    Public Enum enDongleConnectionState
        UNKNOWN
        CONNECTED
        DISCONNECTED
    End Enum

#End Region

End Class
End Namespace
