Option Explicit On
Option Strict On

Imports GarroVik.Communication
Imports GarroVik.Communication.Base.DataTypes
Imports System.Threading

Imports GarroVik.Tools.Utilities
Imports GarroVik.ObjectData

Imports System.Text

Namespace CommHigh

    Partial Public MustInherit Class clsCommunicationBaseHandler
        Implements IDisposable

        ''' <summary>
        ''' Class to store dongle data.
        ''' </summary>
        ''' <remarks></remarks>
        Public Structure SDongleData

            Public Const C_DONGLE_PREFIX As String = "DONGLE-"

            Public DongleFomat As Base.CB.DataTypes.EDongleFormat
            Public DongleVersion As Integer
            Public ValidByte As Byte
            Public InternalProductType As EInternalProductType
            Public InternalProductVariant As EInternalProductVariant
            Public DeviceType As EDevice
            Public ConfigVersion As Version
            Public DisplayedControlboxName As String
            Public Branding As enBranding
            Public BuildNr As Integer

            ''' <summary>
            ''' Only for internal use to store the file name for the dongle file
            ''' </summary>
            ''' <remarks></remarks>
            Public FileName As String

            ''' <summary>
            ''' Dongle data for parameterization drawer.
            ''' </summary>
            ''' <remarks></remarks>
            Public ParameterizationInfoUserPC As String

            ''' <summary>
            ''' Dongle data for parameterization drawer.
            ''' </summary>
            ''' <remarks></remarks>
            Public ParameterizationInfoDateTime As String

            ''' <summary>
            ''' Structures cannot declare a parameterless Sub New, hence the flag. With False, the
            ''' strings stay Nothing, yet HasDisplayedControlboxName and ToFullString call members
            ''' on them.
            ''' </summary>
            Sub New(bInit As Boolean)
                If bInit Then
                    Me.DongleFomat = Base.CB.DataTypes.EDongleFormat.UNKNOWN
                    Me.DongleVersion = -1
                    ' Only exactly 1 counts as valid in IsValid. Any other value is invalid.
                    Me.ValidByte = 0 'invalid
                    Me.InternalProductType = EInternalProductType.UNKNOWN
                    Me.InternalProductVariant = EInternalProductVariant.PART_1
                    Me.DeviceType = EDevice.UNINIT
                    Me.ConfigVersion = New Version(0, 0, 0, 0)
                    Me.DisplayedControlboxName = ""
                    Me.Branding = enBranding.ANY
                    Me.BuildNr = 0
                    Me.FileName = ""

                    'Parameterization infos.
                    Me.ParameterizationInfoUserPC = ""
                    Me.ParameterizationInfoDateTime = ""

                End If
            End Sub

            Public ReadOnly Property IsValid() As Boolean
                Get
                    Return (Me.ValidByte = 1)
                End Get
            End Property

            Public ReadOnly Property ConfigVersionString As String
                Get
                    ' ConfigVersion is Nothing in a default instance or after New(False). The
                    ' fallback then yields "0.0.0".
                    If Not IsNothing(Me.ConfigVersion) Then
                        ' ToString(3) needs a Version with at least Major, Minor and Build; one
                        ' with fewer components throws here.
                        Return Me.ConfigVersion.ToString(3)
                    Else
                        Return clsConvert.getParsedVersion("0.0.0", 3).ToString(3)
                    End If
                End Get
            End Property

            Public ReadOnly Property ShortConfigVersionString As String
                Get
                    If Not IsNothing(Me.ConfigVersion) Then
                        Return Me.ConfigVersion.ToString(2)
                    Else
                        Return clsConvert.getParsedVersion("0.0", 2).ToString(2)
                    End If
                End Get
            End Property

            Public ReadOnly Property ComparableFormattedFWRevision As String
                Get
                    Dim strRevisionString As String = ""

                    If Not Me.ConfigVersion Is Nothing Then
                        strRevisionString = clsFirmware.getFormattedRevisionString(Me.ConfigVersion)
                    Else
                        strRevisionString = clsFirmware.getFormattedRevisionString(New Version(0, 0, 0, 0))
                    End If

                    Return strRevisionString
                End Get
            End Property

            ''' <summary>
            ''' Provides a formatted text for GUI usage, that can be completed by the dongle's version.
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function getConfigVersionDisplayString(Optional ByVal strConfigStringPattern As String = "Config-Rev. {0}") As String
                ' The pattern must contain "{0}". For example, the default gives "Config-Rev.
                ' 1.2.3". An empty pattern returns the bare version.
                If strConfigStringPattern <> "" Then
                    Return String.Format(strConfigStringPattern, Me.ConfigVersionString)
                Else
                    Return Me.ConfigVersionString
                End If
            End Function

            Public ReadOnly Property HasDisplayedControlboxName() As Boolean
                Get
                    Return (Me.DisplayedControlboxName.Trim <> "")
                End Get
            End Property

            ''' <summary>
            ''' This sub compares two SDongleData stuctures.
            ''' </summary>
            ''' <param name="oParsedDongleData"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function compareDongleData(ByVal oParsedDongleData As clsCommunicationBaseHandler.SDongleData) As enCommunicationErrors
                Dim iRetVal As enCommunicationErrors = enCommunicationErrors.OK

                ' The leading 1 = 1 only lets every real condition start with AndAlso. ValidByte,
                ' InternalProductVariant, BuildNr, FileName and the parameterization info are not
                ' compared. VB string "=" treats Nothing and "" as equal.
                If Not (1 = 1 _
                    AndAlso Me.DongleFomat = oParsedDongleData.DongleFomat _
                    AndAlso Me.DongleVersion = oParsedDongleData.DongleVersion _
                    AndAlso Me.InternalProductType = oParsedDongleData.InternalProductType _
                    AndAlso Me.DeviceType = oParsedDongleData.DeviceType _
                    AndAlso Me.Branding = oParsedDongleData.Branding _
                    AndAlso Me.ConfigVersion = oParsedDongleData.ConfigVersion _
                    AndAlso Me.DisplayedControlboxName = oParsedDongleData.DisplayedControlboxName) _
                Then
                    iRetVal = enCommunicationErrors.Err_Dongle_Differs
                End If

                Return iRetVal
            End Function

            ''' <summary>
            ''' Represents dongle data as string.
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Function ToFullString() As String
                Dim sb As New Text.StringBuilder

                ' The tab counts only align the value column for the different label lengths.
                sb.AppendLine("DongleFomat:" & New String(ControlChars.Tab, 2) & Me.DongleFomat.ToString)
                sb.AppendLine("DongleVersion:" & New String(ControlChars.Tab, 2) & Me.DongleVersion.ToString)
                sb.AppendLine("ValidByte:" & New String(ControlChars.Tab, 2) & Me.ValidByte.ToString)

                sb.AppendLine("InternalProductType:" & New String(ControlChars.Tab, 1) & Me.InternalProductType.ToString)
                sb.AppendLine("InternalProductVariant:" & New String(ControlChars.Tab, 1) & ProductVariant.GetProductVariantAsString(InternalProductType, InternalProductVariant))

                sb.AppendLine("DeviceType:" & New String(ControlChars.Tab, 2) & Me.DeviceType.ToString)
                ' The null-conditional prints an empty value for a Nothing ConfigVersion. The
                ' string fields below call ToString on themselves, which throws if they are
                ' Nothing.
                sb.AppendLine("ConfigVersion:" & New String(ControlChars.Tab, 2) & Me.ConfigVersion?.ToString)
                sb.AppendLine("DisplayedControlboxName:" & New String(ControlChars.Tab, 1) & Me.DisplayedControlboxName.ToString)
                sb.AppendLine("Branding:" & New String(ControlChars.Tab, 3) & Me.Branding.ToString)
                sb.AppendLine("BuildNr:" & New String(ControlChars.Tab, 3) & Me.BuildNr.ToString)
                sb.AppendLine("FileName:" & New String(ControlChars.Tab, 3) & Me.FileName.ToString)

                sb.AppendLine("ParameterizationInfoUserPC:" & New String(ControlChars.Tab, 0) & Me.ParameterizationInfoUserPC.ToString)
                sb.AppendLine("ParameterizationInfoDateTime:" & New String(ControlChars.Tab, 0) & Me.ParameterizationInfoDateTime.ToString)

                Return sb.ToString
            End Function
        End Structure

        ''' <summary>
        ''' The local data struktur to get extended ID info
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Structure SControlboxIDDataSummary
            Public ErrorCode As enCommunicationErrors
            Public ParametrizationInfo As String
            Public ProductionData As String
            Public MDFilename As String
            Public MDUserChanged As String
            Public MDDateChanged As String
            Public MDOriginator As String
            Public MDDateCreated As String

            Public Sub New(ByVal oErrorCode As enCommunicationErrors, _
                           ByVal sParametrizationInfo As String, _
                           ByVal sProductionData As String, _
                           ByVal sMDFilename As String, _
                           ByVal sMDUserChanged As String, _
                           ByVal sMDDateChanged As String, _
                           ByVal sMDOriginator As String, _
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

            Public Sub New(ByVal oErrorCode As enCommunicationErrors, _
                           ByVal sParametrizationInfo As String, _
                           ByVal sMDFilename As String, _
                           ByVal sMDUserChanged As String, _
                           ByVal sMDDateChanged As String, _
                           ByVal sMDOriginator As String, _
                           ByVal sMDDateCreated As String)
                Me.ErrorCode = oErrorCode
                Me.ParametrizationInfo = sParametrizationInfo
                ' This overload is for callers without production data; it stores "" so ToString
                ' never prints Nothing.
                Me.ProductionData = ""
                Me.MDFilename = sMDFilename
                Me.MDUserChanged = sMDUserChanged
                Me.MDDateChanged = sMDDateChanged
                Me.MDOriginator = sMDOriginator
                Me.MDDateCreated = sMDDateCreated
            End Sub

            Public Overrides Function ToString() As String
                Dim sb As New Text.StringBuilder

                sb.AppendLine("ParameterizationInfo:" & vbTab & Me.ParametrizationInfo)
                sb.AppendLine("ProductionData:" & New String(ControlChars.Tab, 2) & Me.ProductionData)
                ' The parameter file name is shown only on success. Creator and change lines are
                ' always printed, even with the error text.
                If Me.ErrorCode = enCommunicationErrors.OK Then
                    sb.AppendLine("Metadata:")
                    sb.AppendLine("Parameterfile:" & New String(ControlChars.Tab, 2) & Me.MDFilename)
                Else
                    sb.AppendLine("Metadata:" & vbTab & "Error uploading metadata")
                End If
                sb.AppendLine("Created (User):" & New String(ControlChars.Tab, 2) & Me.MDOriginator)
                sb.AppendLine("Created (Date):" & New String(ControlChars.Tab, 2) & Me.MDDateCreated)
                sb.AppendLine("Last Change (User):" & New String(ControlChars.Tab, 2) & Me.MDUserChanged)
                sb.AppendLine("Last Change (Date):" & New String(ControlChars.Tab, 2) & Me.MDDateChanged)

                Return sb.ToString
            End Function
        End Structure

        ''' <summary>
        ''' The local data struktur for the shunt calibration process
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Structure SShuntCalibrationData
            Public MotCurrentScalingFactor As Integer
            Public WarmUpTime As Integer
            Public SampleRate As Integer
            Public SampleSleepTime As Integer
            Public CheckIsAlive As Boolean

            'Constructor with needed informations
            Public Sub New(ByVal iMotCurrentScalingFactor As Integer, _
                           ByVal iWarmUpTime As Integer, _
                           ByVal iSampleRate As Integer, _
                           ByVal iSampleSleepTime As Integer, ByVal bCheckIsAlive As Boolean)
                Me.MotCurrentScalingFactor = iMotCurrentScalingFactor
                Me.WarmUpTime = iWarmUpTime
                Me.SampleRate = iSampleRate
                Me.SampleSleepTime = iSampleSleepTime
                Me.CheckIsAlive = bCheckIsAlive
            End Sub

        End Structure

        'Holds adresses for the relais
        Public Structure SRelaisAndMosfetAddresses

            ''' <summary>
            ''' The address for the driving direction bit pair for the relais in the CB
            ''' </summary>
            ''' <remarks>
            ''' </remarks>
            Public DirectionAddress As Long

            ''' <summary>
            ''' The address for the PWM for the mosfets in the CB
            ''' </summary>
            ''' <remarks>
            ''' </remarks>
            Public PWMAddress As Long

            ''' <summary>
            ''' The address for the mot current measurement needs to be enabled for "MagicBoxes" in the CB
            ''' </summary>
            ''' <remarks>
            ''' </remarks>
            Public EnableMotCurrentMeasurementAddress As Long

            Public MotCurrentAddress As Long

            ''' <summary>
            ''' Constructor which gets a string of addresses as a parameter
            ''' </summary>
            Public Sub New(ByVal strAddresses As String)
                'relDirection = 0;125;126;125;126
                Dim aAddresses() As String = strAddresses.Split(CChar(";"))

                'Relais direction
                Me.DirectionAddress = clsConvert.convertHexStringToInteger(aAddresses(0))

                'MOSFET PWM
                Me.PWMAddress = clsConvert.convertHexStringToInteger(aAddresses(1))

                'Enables the mot current measurement
                Me.EnableMotCurrentMeasurementAddress = clsConvert.convertHexStringToInteger(aAddresses(2))

                ' The fourth field is optional. Without it, MotCurrentAddress stays 0 and the
                ' current is read from the MEASCURRENT block instead. The first three fields are
                ' required, otherwise indexing throws.
                If aAddresses.Length >= 4 Then
                    Me.MotCurrentAddress = clsConvert.convertHexStringToInteger(aAddresses(3))
                End If
            End Sub
            Public ReadOnly Property IsMotCurrentAddressAvailable() As Boolean
                Get
                    ' Address 0 means "not set", so a dedicated current register at address 0
                    ' cannot be used.
                    Return ((Me.MotCurrentAddress > 0))
                End Get
            End Property

            Public Enum enDrivingDirection As Byte
                NONE = 0
                UP = 1
                DOWN = 2
            End Enum

            ''' <summary>
            ''' The max. bit length
            ''' </summary>
            ''' <remarks>
            ''' </remarks>
            Public Const DIRECTION_BIT_LENGTH As Integer = 2

            ''' <summary>
            ''' The byte length of the PWM address
            ''' </summary>
            ''' <remarks>
            ''' </remarks>
            Public Const PWM_BYTE_LENGTH As Integer = 2

        End Structure

        ''' <summary>
        ''' Sets the controlbox into test mode 
        ''' Only possible for dongle-less controlbox devices.
        ''' </summary>
        Protected Function setParametrizationTestMode(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
            Dim iRetVal As enCommunicationErrors = enCommunicationErrors.OK
            Dim sCommunicationError As New SCommunicationError

            'To prevent that we set the parametrization test mode in a degenerated state
            If oConnectedControlboxInfo.IsControlboxInitialized = True Then
                ' The same error code comes back whether the box is uninitialised or the command
                ' failed, so callers cannot tell the two apart.
                sCommunicationError = oConnectedControlboxInfo.Controlbox.SetParametrizationTestMode()

                If sCommunicationError.IsError Then
                    iRetVal = enCommunicationErrors.Error_Parametrization_Test_Mode_Not_Set
                End If
            Else
                'the controlbox has to be initialized
                iRetVal = enCommunicationErrors.Error_Parametrization_Test_Mode_Not_Set
            End If

            Return iRetVal
        End Function

        ''' <summary>
        ''' Does the shunt calibration for a complete "MagicBoxGSI" device based on the given threshold value.
        ''' Remember: Only one core can define the shunt calibration value.
        ''' Supports the new HW calib data structure format and multiple "?i" replaces in the new data format.
        ''' </summary>
        <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
        Public Function doShuntCalibration(ByVal aChannels() As String, ByVal aRelaisMosfetAddresses() As SRelaisAndMosfetAddresses, ByVal strShuntCalibFormula As String, ByVal oSShuntCalibrationData As SShuntCalibrationData, Optional ByVal aHWCalibReplace() As String = Nothing, _
                                           Optional ByVal strHWCalibData As String = "", Optional ByVal strCalibrateShuntValuesDebugFilePath As String = "") As enCommunicationErrors

            ' Default HW calib template, used when aHWCalibReplace is empty. Each channel owns 4
            ' hex characters (2 bytes) of the calib data string, starting at ((channel-1)*4)+1.
            ' For example, channel 3 gets characters 9 to 12. Placeholders are replaced in the
            ' order "?i", then "??", then "?". If "??" were not replaced before "?", each of its
            ' two "?" would receive the hex value. The Synchronized attribute locks the instance
            ' for the whole call, so calibrations on the same handler run one after another.
            Const strADCDataConvert As String = "REPLACE(""??"";((?i-1)*4)+1;4;""?"")"

            Dim iRetVal As enCommunicationErrors = enCommunicationErrors.OK
            Dim oTextFileWriter As StringBuilder = New StringBuilder()
            Dim strLoadHWCalibDataString As String = ""

            'variable delarations
            Dim iIndex As Integer = 0
            Dim iRelaisMosfetCurrentChannelAddress As Integer = 0

            'read out the parameters
            Dim iMotCurrentScalingFactor As Integer = oSShuntCalibrationData.MotCurrentScalingFactor
            Dim iWarmUpTime As Integer = oSShuntCalibrationData.WarmUpTime
            Dim iSampleRate As Integer = oSShuntCalibrationData.SampleRate
            Dim iSampleSleepTime As Integer = oSShuntCalibrationData.SampleSleepTime
            Dim bCheckIsAlive As Boolean = oSShuntCalibrationData.CheckIsAlive


            If (aChannels Is Nothing OrElse aChannels.Length = 0) Or (aRelaisMosfetAddresses Is Nothing OrElse aRelaisMosfetAddresses.Length = 0) Then
                Return enCommunicationErrors.Err_Param_Wrong
            End If

            If aChannels.Length <> aRelaisMosfetAddresses.Length Then
                Return enCommunicationErrors.Err_Param_Wrong
            End If

            If strShuntCalibFormula Is Nothing OrElse strShuntCalibFormula = "" OrElse strShuntCalibFormula = String.Empty Then
                Return enCommunicationErrors.Err_Param_Wrong
            End If

            'Verify the hw calib data replace parameter
            If aHWCalibReplace?.Length > 0 AndAlso _
                ((aHWCalibReplace?.Length > 1 AndAlso aHWCalibReplace?.Length <> aChannels?.Length) OrElse _
                 (aHWCalibReplace?.Length = 1 AndAlso aChannels?.Length > 1 AndAlso Not aHWCalibReplace?(0).Contains("?i"))) Then
                Return enCommunicationErrors.Err_Param_Wrong
            End If

            'check if alive
            If bCheckIsAlive = True Then
                checkCBIsAlive(FirstConnectedControlboxInfo, False, EDeviceClasses.None)
            End If

            'check if HW Calib data sent, otherwise read it from the CB
            If strHWCalibData = "" OrElse strHWCalibData Is String.Empty Then
                'load the HW Calib data
                iRetVal = readHWCalibData(FirstConnectedControlboxInfo, strHWCalibData, False)
            End If

            'calibrate only if no error occured
            If iRetVal = enCommunicationErrors.OK Then
                Try
                    strLoadHWCalibDataString = strHWCalibData

                    ' All debug logging depends on the path being non-empty. Nothing touches the
                    ' file system otherwise.
                    If strCalibrateShuntValuesDebugFilePath <> "" Then
                        'add the header
                        oTextFileWriter = New StringBuilder()
                        oTextFileWriter.AppendLine("************************************************************")
                        oTextFileWriter.AppendLine("Shunt Calibration: " & Now.ToString())
                        oTextFileWriter.AppendLine(String.Format("WarmUp: {0}, Sleep: {1}, Scaling Factor: {2}", iWarmUpTime, iSampleSleepTime, iMotCurrentScalingFactor))
                        oTextFileWriter.AppendLine("Base HW Calib Data: " & strLoadHWCalibDataString)
                        oTextFileWriter.AppendLine("************************************************************")
                        oTextFileWriter.AppendLine("")
                    End If

                    'calibrate the channels loop
                    For iIndex = 0 To aChannels.Length - 1

                        'get the mot current measurement switch channel address (relevant for MagicBoxes ITS, FSA and HDI)
                        'THIS address is the first in a bit, thus it is not necessary to add anything to the setbit
                        iRelaisMosfetCurrentChannelAddress = 0

                        'read the current address for the channel
                        Dim iChannelInt As Integer = CInt(aChannels(iIndex))
                        ' Channels must be 1 to 10. A non-numeric entry makes CInt throw, which
                        ' becomes Error_General. No channel is switched on at this point.
                        If iChannelInt <= 0 Or iChannelInt > 10 Then
                            Return enCommunicationErrors.Err_Param_Wrong
                        End If

                        'add additional debug info
                        If strCalibrateShuntValuesDebugFilePath <> "" Then
                            oTextFileWriter.AppendLine("=========================================================")
                            oTextFileWriter.AppendLine("ShuntCalibration: Channel: " & iChannelInt & " @ " & Now.ToString("dd.MM.yyyy HH:mm:ss.fff"))
                            oTextFileWriter.AppendLine("=========================================================")
                        End If

                        'get the relais and mosfet adresses
                        Dim oRelaisAndMosfetAddresses As SRelaisAndMosfetAddresses = aRelaisMosfetAddresses(iIndex)

                        'activate channel
                        iRetVal = setRelaisAndMosfetChannelPin(True, oRelaisAndMosfetAddresses)
                        Try
                            ' Warm-up runs WarmUpTime waits of 1000 ms each, so 5 means about 5 s.
                            ' Zero or less skips the warm-up.
                            If iRetVal = enCommunicationErrors.OK Then
                                'warm up the measurement controller
                                For iWarmUpCount As Integer = 0 To iWarmUpTime - 1
                                    'check if alive
                                    If bCheckIsAlive = True Then
                                        checkCBIsAlive(FirstConnectedControlboxInfo, False, EDeviceClasses.None)
                                    End If

                                    'wait 1 sec
                                    clsTools.waitMS(1000)
                                Next

                                'stat object
                                Dim oRunningStatistics As New clsRunningStatistics()

                                Dim fValue As Double = 0
                                ' SampleRate is a count of reads, not a frequency. The wait of
                                ' SampleSleepTime ms comes only between reads, so 10 samples at
                                ' 100 ms add about 900 ms.
                                For iSample As Integer = 0 To iSampleRate - 1
                                    Dim abtReadIDCBReturnData() As Byte = {}

                                    If oRelaisAndMosfetAddresses.IsMotCurrentAddressAvailable Then
                                        ' A dedicated current address returns just the 2 bytes of
                                        ' this channel, so the offset into the buffer is 0.
                                        abtReadIDCBReturnData = New Byte(1) {0, 0}
                                        iRelaisMosfetCurrentChannelAddress = 0
                                        iRetVal = readDataFromCB(FirstConnectedControlboxInfo, Base.CB.DataTypes.EDataLocation.NONE, abtReadIDCBReturnData, oRelaisAndMosfetAddresses.MotCurrentAddress, 2)
                                    Else
                                        ' Without a dedicated current address, each channel's 2
                                        ' bytes sit inside the MEASCURRENT block at offset
                                        ' 2*(channel-1). For example, channel 3 reads bytes 4 and
                                        ' 5.
                                        iRelaisMosfetCurrentChannelAddress = 2 * (iChannelInt - 1)

                                        'get the current value for the current channel
                                        'no add tempory data back to the measurement add 3 for each channel, because there are 2 input and one output and ther is also a empty byte
                                        iRetVal = readIDDataRaw(FirstConnectedControlboxInfo, ECBIDData.MEASCURRENT, abtReadIDCBReturnData)
                                    End If

                                    'add additional debug info
                                    If strCalibrateShuntValuesDebugFilePath <> "" Then
                                        oTextFileWriter.AppendLine("---------------------------------------------------------")
                                        oTextFileWriter.AppendLine("  Iteration: " & iSample + 1 & " of " & iSampleRate & " @ " & Now.ToString("dd.MM.yyyy HH:mm:ss.fff"))

                                        If iRetVal = enCommunicationErrors.OK Then
                                            oTextFileWriter.AppendLine(String.Format("Chan {0}: current= {1}", iChannelInt, Format((CInt(abtReadIDCBReturnData(iRelaisMosfetCurrentChannelAddress + 1)) * 256 + CInt(abtReadIDCBReturnData(iRelaisMosfetCurrentChannelAddress))) * Math.Pow(2, iMotCurrentScalingFactor), "0.000") & " A"))
                                        Else
                                            oTextFileWriter.AppendLine("  Error: " & iRetVal.ToString())
                                        End If
                                    End If

                                    If iRetVal = enCommunicationErrors.OK Then
                                        ' The raw value is little endian: the byte at the offset
                                        ' is low and the one after it is high. The value is scaled
                                        ' by 2^MotCurrentScalingFactor. For example, bytes {&H10,
                                        ' &H02} give 528; with a factor of -3 that becomes 66.
                                        fValue = (CInt(abtReadIDCBReturnData(iRelaisMosfetCurrentChannelAddress + 1)) * 256 + CInt(abtReadIDCBReturnData(iRelaisMosfetCurrentChannelAddress))) * Math.Pow(2, iMotCurrentScalingFactor)
                                        oRunningStatistics.update(fValue)
                                    Else
                                        ' Returning here still runs the inner Finally, which
                                        ' switches the channel off, and the outer Finally, which
                                        ' writes the debug log. writeHWCalibData is skipped, so no
                                        ' calibration data reaches the box.
                                        Return iRetVal
                                    End If

                                    'sleep after the last iteration
                                    If iSample < iSampleRate - 1 Then
                                        ' Sleeps between reads, not after the last one.
                                        Thread.Sleep(iSampleSleepTime)
                                    End If
                                Next

                                'calculate and calibrate the shunt value
                                Dim fAvgValue As Double = oRunningStatistics.Mean

                                'calculate value for calibration 
                                Dim strValue As String = strShuntCalibFormula
                                ' "?i" must be replaced before "?", because "?" also matches the
                                ' start of "?i". In the other order the channel placeholder would
                                ' become the mean followed by a stray "i". For example, with the
                                ' formula "?*?i", channel 2 and a mean of 1.5, this gives "1.5*2".
                                ' CStr formats the mean with the current culture's decimal
                                ' separator.
                                strValue = strValue.Replace("?i", CStr(iChannelInt)).Replace("?", CStr(fAvgValue))
                                Dim strCalculatedValue As String = CalcEngine.calcFormulaEngine(strValue)

                                If strCalculatedValue Is Nothing OrElse strCalculatedValue = String.Empty Then
                                    ' Like the other early returns, this skips writeHWCalibData.
                                    ' Channel switch-off and logging still run in the Finally
                                    ' blocks.
                                    Return enCommunicationErrors.Error_Formula_Engine
                                End If

                                'calibrate value to be written into controlbox
                                Dim strCalibHex As String = CInt(strCalculatedValue).ToString("X4")
                                If strCalibHex.Length > 4 Then
                                    iRetVal = enCommunicationErrors.Error_Formula_Engine
                                End If

                                'convert calibration value - write little endian - low byte, high byte
                                Dim strCalibHexString As String = strCalibHex.Substring(2, 2) + strCalibHex.Substring(0, 2)

                                'we do the HW Calib data parameters replace, depending on the parameter.
                                'Case A: first and second argument in HW calib data commadn replace with first argument "??"
                                'Case B: every channel gets its own replace in second parameter
                                If aHWCalibReplace Is Nothing OrElse aHWCalibReplace.Length = 0 Then
                                    '1: Case A 
                                    strLoadHWCalibDataString = strADCDataConvert.Replace("?i", CStr(iChannelInt)).Replace("??", strLoadHWCalibDataString).Replace("?", strCalibHexString)
                                ElseIf aHWCalibReplace.Length = 1 Then
                                    '2: Case B - One string for all channels, only "?I" in paramter
                                    strLoadHWCalibDataString = aHWCalibReplace(0).Replace("?i", CStr(iChannelInt)).Replace("??", strLoadHWCalibDataString).Replace("?", strCalibHexString)
                                    'remove ""
                                    strLoadHWCalibDataString = strLoadHWCalibDataString.Trim(CChar(""""))
                                Else
                                    '3: Case C - One dedicated string for each channel, only "??" in paramter
                                    strLoadHWCalibDataString = aHWCalibReplace(iIndex).Replace("??", strLoadHWCalibDataString).Replace("?", strCalibHexString)
                                    'remove ""
                                    strLoadHWCalibDataString = strLoadHWCalibDataString.Trim(CChar(""""))
                                End If

                                'we also have to calculate all crc's
                                strLoadHWCalibDataString = CalcEngine.calcFormulaEngine(strLoadHWCalibDataString)

                                If strLoadHWCalibDataString Is Nothing OrElse strLoadHWCalibDataString = String.Empty Then
                                    Return enCommunicationErrors.Error_Formula_Engine
                                End If

                                'add additional debug info
                                If strCalibrateShuntValuesDebugFilePath <> "" Then
                                    oTextFileWriter.AppendLine("---------------------------------------------------------")
                                    oTextFileWriter.AppendLine("  Average: " & CStr(fAvgValue) & " A")
                                    oTextFileWriter.AppendLine("  Calculated factor is: 0x" + strCalibHex + " (" + strCalculatedValue + ") for " + strValue)
                                    oTextFileWriter.AppendLine("  New HW calib data string is: " + strLoadHWCalibDataString)
                                    oTextFileWriter.AppendLine("---------------------------------------------------------" & vbCrLf)
                                End If

                                'check for error
                                If iRetVal = enCommunicationErrors.OK Then
                                    'do nothing
                                Else
                                    ' Leaves the channel loop after the inner Finally has switched
                                    ' this channel off. The remaining channels are not calibrated,
                                    ' and the non-success result blocks the final write.
                                    Exit For
                                End If
                            End If

                        Finally
                            'deactivate channel
                            If iRetVal = enCommunicationErrors.OK Then
                                iRetVal = setRelaisAndMosfetChannelPin(False, oRelaisAndMosfetAddresses)
                            Else
                                setRelaisAndMosfetChannelPin(False, oRelaisAndMosfetAddresses)
                            End If
                        End Try

                        If iRetVal <> enCommunicationErrors.OK Then
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    ' Any exception in the loop, such as a CInt on a non-numeric channel or
                    ' formula result, ends as Error_General. The inner Finally has already tried
                    ' to switch the active channel off.
                    iRetVal = enCommunicationErrors.Error_General
                Finally
                    ' Runs on every exit path, including the Returns inside the loop. The whole
                    ' log built in memory is appended to the file in one go. Errors while writing
                    ' the file are swallowed and do not change the result.
                    If strCalibrateShuntValuesDebugFilePath <> "" Then
                        oTextFileWriter.AppendLine("---------------------------------------------------------")
                        oTextFileWriter.AppendLine("Result: " & iRetVal.ToString())
                        oTextFileWriter.AppendLine("---------------------------------------------------------")
                        oTextFileWriter.AppendLine("")

                        'write the debug text file
                        Try
                            'append the text file
                            My.Computer.FileSystem.WriteAllText(strCalibrateShuntValuesDebugFilePath, oTextFileWriter.ToString(), True)
                        Catch ex As Exception
                            'ignore the error, just the file writing
                        End Try
                    End If
                End Try

                'write the hw calib data
                If iRetVal = enCommunicationErrors.OK Then
                    ' The calib data is written once, after all channels, and only when every step
                    ' succeeded.
                    iRetVal = writeHWCalibData(FirstConnectedControlboxInfo, strLoadHWCalibDataString)
                End If
            End If

            Return iRetVal
        End Function

        ''' <summary>
        ''' Sets the relais and mosfet channel pin to the given input.
        ''' </summary>
        ''' <param name="bSet">the pin value true or false</param>
        ''' <param name="oRelaisAndMosfetAddresses"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function setRelaisAndMosfetChannelPin(ByVal bSet As Boolean, ByVal oRelaisAndMosfetAddresses As SRelaisAndMosfetAddresses) As enCommunicationErrors

            Dim iRetval As enCommunicationErrors = enCommunicationErrors.OK

            'variable declarations 
            Dim iMosfetValue As Integer
            Dim eMosfetDirection As SRelaisAndMosfetAddresses.enDrivingDirection
            Dim bMagicBoxEnableValue As Byte

            If bSet Then
                iMosfetValue = &H8000 'is handled as 4 hex digits (2 bytes)
                eMosfetDirection = SRelaisAndMosfetAddresses.enDrivingDirection.UP
                bMagicBoxEnableValue = &HFF
            Else
                iMosfetValue = &H0
                eMosfetDirection = SRelaisAndMosfetAddresses.enDrivingDirection.NONE
                bMagicBoxEnableValue = &H0
            End If

            'enable the current measurement on the CB if needed
            'THIS is NECESSARY, otherwise the FSA and ITS and HDI boxes are not able to measure the mot current in the controlbox
            iRetval = writeDataToCB(FirstConnectedControlboxInfo, Base.CB.DataTypes.EDataLocation.NONE, bMagicBoxEnableValue, oRelaisAndMosfetAddresses.EnableMotCurrentMeasurementAddress)
            ' Order is: enable current measurement, then relay direction, then PWM. Switching on
            ' sets 0xFF, UP and &H8000. Switching off writes zeros along the same path.
            If iRetval = enCommunicationErrors.OK Then
                'Relais direction
                iRetval = writeDataToCB(FirstConnectedControlboxInfo, Base.CB.DataTypes.EDataLocation.NONE, CByte(eMosfetDirection), oRelaisAndMosfetAddresses.DirectionAddress)

                'mosfet value
                If iRetval = enCommunicationErrors.OK Then
                    ' &H8000 goes out as PWM_BYTE_LENGTH (2) bytes at the PWM address.
                    iRetval = writeDataToCB(FirstConnectedControlboxInfo, Base.CB.DataTypes.EDataLocation.NONE, clsConvert.convertInteger2ByteArray(iMosfetValue, SRelaisAndMosfetAddresses.PWM_BYTE_LENGTH), oRelaisAndMosfetAddresses.PWMAddress)
                Else
                    ' If the direction write failed, the direction is reset to 0 and the PWM is
                    ' left unwritten.
                    writeDataToCB(FirstConnectedControlboxInfo, Base.CB.DataTypes.EDataLocation.NONE, CByte(0), oRelaisAndMosfetAddresses.DirectionAddress)
                End If
            Else
                ' If the enable write failed, the enable address is written with 0, and the
                ' failed enable write's result is returned.
                writeDataToCB(FirstConnectedControlboxInfo, Base.CB.DataTypes.EDataLocation.NONE, CByte(0), oRelaisAndMosfetAddresses.EnableMotCurrentMeasurementAddress)
            End If

            Return iRetval
        End Function

        ''' <summary>
        ''' Test writes one eeprom position in the controlbox.
        ''' </summary>
        ''' <param name="iEepromaddress"></param>
        ''' <param name="btData"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function testwrite(ByVal iEepromaddress As Integer, ByVal btData As Byte) As SCommunicationError
            Dim tRetVal As New SCommunicationError

            'Set the px parameters  .
            If Me.FirstConnectedControlboxInfo.IsControlboxInitialized Then
                Dim btDataOut(0) As Byte
                btDataOut(0) = btData
                ' Writes exactly one byte at the given address. When the box is not initialised,
                ' nothing is written and a freshly constructed SCommunicationError is returned.
                tRetVal = Me.FirstConnectedControlboxInfo.Controlbox.Write(btDataOut, iEepromaddress, 1)
            End If

            Return tRetVal
        End Function

        ''' <summary>
        ''' Checks if iRetVal is error code  -28666 "Communication error: Field is not set." and MB GO LL siwtch is opned
        ''' </summary>
        ''' <param name="oCB"></param>
        ''' <param name="iRetVal"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CheckErrorForLL_FieldNotSetError(ByVal oCB As GarroVik.Communication.Base.CB.ControlBox, ByVal iRetVal As GarroVik.Communication.Base.DataTypes.SCommunicationError) As Boolean

            Dim bRetVal As Boolean = False

            ' Returns True only for DEVICE_MAGIC_BOX_GSI with an error whose code is
            ' ERR_FIELD_IS_NOT_SET. Every other case returns False.
            If oCB.ControlboxVersionInfo.DeviceClass = Base.DataTypes.EDevice.DEVICE_MAGIC_BOX_GSI Then
                If iRetVal.IsError = True Then
                    If iRetVal.ErrorCode = ECommunicationError.COMLIB_LL_FIELD_NOT_SET_ERR_CMD_PKT_RECV Then
                        'LL switch is open
                        bRetVal = True
                    End If
                End If
            End If

            Return bRetVal
        End Function

    End Class

End Namespace
