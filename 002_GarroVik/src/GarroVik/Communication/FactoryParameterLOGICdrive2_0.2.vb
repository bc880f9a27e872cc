' Reads a factory-parameter EEPROM image into raw firmware values and PC values, and converts PC
' value sets from one configuration version to another. Parse and ConvertParameterImage each
' choose a path from UseThreading: either they call their Internal method directly, or they run it
' on another thread and wait. ParseInternal checks the magic number, the header's config version
' and two CRC16 values. It then walks the parameter definitions twice: once to extract raw values
' into oPayload, and once to turn those into PC values. The results of a parse are kept in the
' shared fields oPayload and oMFTHeader, so Payload and MFTHeader only mean something after a
' Parse call.
Namespace GarroVik.Communication


    Partial Public Class FactoryParameterLOGICdrive2_0

        Implements IFactoryParameter

        ''' <summary>
        ''' Takes the same arguments that ParseInternal passes to ConvertFunctionToPC. It starts
        ''' from the parameter's raw firmware value, applies a conversion for a few specific
        ''' parameter IDs, and always finishes with the generic Scaling/Multiplier overload below.
        ''' </summary>
        Private Function ScaleToPCFunction(ByVal parameter As SParameterDefinition, ByVal dictAllFWValues As Dictionary(Of Integer, Int64)) As Decimal
            ' An ID that is missing from the payload gives 0 here instead of an exception. The
            ' special cases below, however, index the dictionary directly.
            Dim PCValue As Decimal = CLng(If(dictAllFWValues.ContainsKey(parameter.ParameterID), dictAllFWValues.Item(parameter.ParameterID), 0L))
            Select Case parameter.ParameterID
                Case 7192   'ChargeCurrentA
                    ' The magnitude comes from 7192 and the sign flag from the next ID, 7193. Both
                    ' must be in the payload, otherwise a KeyNotFoundException is thrown. If no
                    ' entry in the lookup matches the pair, PCValue keeps the raw value instead of
                    ' an enum key.
                    Dim iPCchargeCurrentRawValue As Int64 = dictAllFWValues(7192)
                    Dim bPCchargeCurrentNegative As Boolean = dictAllFWValues(7193) <> 0
                    For Each kvpHardwareChargedischargeCurrent As KeyValuePair(Of EnumChargeDischargeCurrent, Tuple(Of Integer, Boolean)) In ChargeDischargeCurrentLookup
                        If kvpHardwareChargedischargeCurrent.Value.Item1 = iPCchargeCurrentRawValue AndAlso
                            kvpHardwareChargedischargeCurrent.Value.Item2 = bPCchargeCurrentNegative Then
                            PCValue = kvpHardwareChargedischargeCurrent.Key
                            Exit For
                        End If
                    Next
                Case 7194   'DischargeCurrentA
                    ' This is the same pairing as the charge current, using 7194 for the magnitude
                    ' and 7195 for the sign flag.
                    Dim iPCdischargeCurrentRawValue As Int64 = dictAllFWValues(7194)
                    Dim bPCdischargeCurrentNegative As Boolean = dictAllFWValues(7195) <> 0
                    For Each kvpHardwareChargedischargeCurrent As KeyValuePair(Of EnumChargeDischargeCurrent, Tuple(Of Integer, Boolean)) In ChargeDischargeCurrentLookup
                        If kvpHardwareChargedischargeCurrent.Value.Item1 = iPCdischargeCurrentRawValue AndAlso
                            kvpHardwareChargedischargeCurrent.Value.Item2 = bPCdischargeCurrentNegative Then
                            PCValue = kvpHardwareChargedischargeCurrent.Key
                            Exit For
                        End If
                    Next
                Case 7160 'P_QP_GainCurrentContrID_KP_16
                    '1=<12 2=12-24 3=24-48 4=48-96  --> I [A] = Value * 0.004887585532746823*100/5
                    PCValue = CDec(Math.Round(CDbl(PCValue) * 0.004887585532746823 * 100 / 5, parameter.NumericPrecision))
                Case 7157   'P_PWR_PhaseOff_31_KP_01
                    ' Example: raw 2 becomes 720, which the generic overload then scales further.
                    PCValue *= 360
                Case 7198  'P_MTR_OvrlPhaseOff_31_KP_00_720_01
                    PCValue *= 360
                Case 7204 'P_LIM_Unsigned_Err_No_Kp_700_05
                    ' Example: raw 256 becomes 2, rounded to NumericPrecision.
                    PCValue = CDec(Math.Round(CDbl(PCValue) / 128, parameter.NumericPrecision))
                Case 7213 'P_LIM_CurThresholdP10sGYR2_P05
                    ' The expression reduces to 1000 × raw − 999. For example, raw 2 gives (128000
                    ' − 64000 + 64) / 64 = 1001.
                    PCValue = CDec((CDbl(PCValue) * 64 * 1000 - (64000) + 64) / 64)
            End Select
            ' Every branch, including no match, ends here, so the special-case results are still
            ' multiplied by 2^Scaling and divided by Multiplier.
            Return ScaleToPCFunction(parameter, PCValue)
        End Function

        ''' <summary>
        ''' Scale parameter value according to firmware values
        ''' </summary>
        ''' <param name="parameter"></param>
        ''' <param name="dValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function ScaleToPCFunction(ByVal parameter As SParameterDefinition, ByVal dValue As Decimal) As Decimal
            ' The value is multiplied by 2^Scaling and then divided by Multiplier, and a zero in
            ' either field skips that step. Example: 800 with Scaling −3 and Multiplier 10 gives
            ' 800 × 0.125 = 100, then 100 / 10 = 10. The ^ operator returns Double, so the product
            ' is computed in Double before CDec turns it back into Decimal.
            Dim PCValue As Decimal = CDec(dValue)
            If parameter.Scaling <> 0 Then
                PCValue = CDec(PCValue * (2 ^ parameter.Scaling))
            End If
            If parameter.Multiplier <> 0 Then
                PCValue = CDec((PCValue / parameter.Multiplier))
            End If
            Return PCValue
        End Function

        ''' <summary>
        ''' Calculate the minimum payload size for the LogicDrive 1.x
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CalculatePayloadSize(ByVal oConfigVersion As Version, Optional ByVal slParameterList As SortedList(Of Integer, SParameterDefinition) = Nothing) As Integer

            ' With no list given, it sums the byte sizes of every top-level definition for the
            ' version. Entries that have a ParameterList are sized by recursing into their
            ' children. An unknown version gives 0.
            Dim iPSize As Integer = 0

            ' The version is normalized with GetParsedVersion(…, 3) before the lookup, as every
            ' version lookup in this class does, so the query has the same form as the dictionary
            ' keys.
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)

            If slParameterList Is Nothing Then
                If ParameterSetDefinitions.ContainsKey(oConfigVersion) Then
                    For Each kvpParameterDefinition As KeyValuePair(Of Integer, SParameterDefinition) In ParameterSetDefinitions.Item(oConfigVersion)
                        '------ If the parameter consists of other parameters
                        If kvpParameterDefinition.Value.ParameterList IsNot Nothing Then
                            ' A composite entry counts the bytes of each child separately,
                            ' rounding each one up on its own, and never counts the parent's own
                            ' Bitcount.
                            iPSize += CalculatePayloadSize(oConfigVersion, kvpParameterDefinition.Value.ParameterList)
                        Else
                            ' This is the same round-up as CalculateNumberOfBytes, written inline.
                            ' For example, Bitcount 12 gives 1 + 1 = 2 bytes.
                            iPSize += (kvpParameterDefinition.Value.Bitcount \ 8) + CInt(IIf((kvpParameterDefinition.Value.Bitcount Mod 8) > 0, 1, 0))
                        End If
                    Next
                End If
            Else
                ' When called recursively, only the given child list is sized and
                ' ParameterSetDefinitions is not consulted.
                For Each kvpParameterDefinition As KeyValuePair(Of Integer, SParameterDefinition) In slParameterList
                    ''--------------- Calculates number of bytes needed to store value depending on bit precision
                    iPSize += CalculateNumberOfBytes(kvpParameterDefinition.Value.Bitcount)
                Next
            End If

            Return iPSize

        End Function
        ''' <summary>
        ''' Calculates the required bytes of given bit count
        ''' </summary>
        ''' <param name="iBitcount"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CalculateNumberOfBytes(ByVal iBitcount As Integer) As Integer
            ' Rounds up to whole bytes: 12 bits give 1 + 1 = 2, 16 bits give 2, and 0 bits give 0.
            Return (iBitcount \ 8) + CInt(IIf((iBitcount Mod 8) > 0, 1, 0))
        End Function

        ''' <summary>
        ''' resulting payload
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property Payload() As Dictionary(Of Integer, Int64)
            Get
                ' ParseInternal replaces oPayload with a new dictionary at the start of every
                ' call, so this reflects the latest parse, including one that failed partway
                ' through.
                Return oPayload
            End Get
        End Property
        ''' <summary>
        ''' resulting MFT header
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property MFTHeader() As EpromImage.SEEPROMImageParsedElements
            Get
                ' ParseInternal resets this to an empty header at the start and stores the parsed
                ' header only after the CRC checks and both parameter passes complete.
                Return oMFTHeader
            End Get
        End Property

        ''' <summary>
        ''' Returns true if config revision is supported
        ''' </summary>
        ''' <param name="oConfigVersion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsConfigRevisionSupported(ByVal oConfigVersion As Version) As Boolean
            Get
                oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)
                ' If ParameterSetDefinitions is Nothing, this returns False rather than throwing.
                Return ParameterSetDefinitions IsNot Nothing AndAlso ParameterSetDefinitions.ContainsKey(oConfigVersion)
            End Get
        End Property

        ''' <summary>
        ''' Parse with threading
        ''' </summary>
        ''' <param name="oConfigVersion"></param>
        ''' <param name="btEEPROM"></param>
        ''' <param name="lstErrors"></param>
        ''' <param name="dictParsedPCValues"></param>
        ''' <param name="includePseudoPCParameter"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ParseThreading(ByVal oConfigVersion As Version, ByVal btEEPROM() As Byte, ByRef lstErrors As List(Of String), _
                               Optional ByRef dictParsedPCValues As Dictionary(Of Integer, Decimal) = Nothing, _
                               Optional ByVal includePseudoPCParameter As Boolean = False) As Boolean

            ' Both flags are written by the worker thread and read by this thread once the wait
            ' loop ends.
            Dim boolReturnValue As Boolean = False
            Dim boolTaskIsReady As Boolean = False

            ' The worker fills these private collections, so the caller's ByRef arguments are only
            ' touched on this thread, after Join.
            Dim lstInternalErrors As New List(Of String)
            Dim dictInternalParsedPCValues As New Dictionary(Of Integer, Decimal)

            ' A Nothing error list is replaced so that AddRange below always has a target.
            If lstErrors Is Nothing Then
                lstErrors = New List(Of String)
            End If

            ' ParseInternal runs on a dedicated thread with below-normal priority, marked as a
            ' background thread so it does not keep the process alive.
            Dim oParseTask As New System.Threading.Thread(
                 Sub()
                     boolReturnValue = ParseInternal(oConfigVersion, btEEPROM, lstInternalErrors, dictInternalParsedPCValues, includePseudoPCParameter)
                     boolTaskIsReady = True
                 End Sub)

            oParseTask.IsBackground = True
            oParseTask.Priority = System.Threading.ThreadPriority.BelowNormal
            oParseTask.Start()

            ' The calling thread pumps Windows Forms messages every 10 ms until the worker sets
            ' the flag. This keeps the UI responsive, but it also means UI event handlers can run
            ' while Parse is still in progress.
            While Not boolTaskIsReady
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While

            ' Join after the flag guarantees the thread has exited before its results are read.
            oParseTask.Join()

            ' Errors are appended to whatever the caller's list already holds, whereas the parsed
            ' dictionary is replaced outright.
            lstErrors.AddRange(lstInternalErrors)
            dictParsedPCValues = dictInternalParsedPCValues

            Return boolReturnValue

        End Function

        ''' <summary>
        ''' Convert the existing parameter image from src values to target values
        ''' </summary>
        ''' <param name="oSourceConfigVersion">Source config version</param>
        ''' <param name="dictSourcePCValues">Source PC values</param>
        ''' <param name="oTargetConfigVersion">Target config version</param>
        ''' <param name="dictParsedPCValues">Parsed PC values</param>
        ''' <param name="missingParameter">List of missing parameter (mapped by default values)</param>
        ''' <param name="lstErrors">List of errors</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ConvertParameterImage(ByVal oSourceConfigVersion As Version, ByVal dictSourcePCValues As Dictionary(Of Integer, Decimal), _
                                              ByVal oTargetConfigVersion As Version, ByRef dictParsedPCValues As Dictionary(Of Integer, Decimal), _
                                              ByRef missingParameter As List(Of Integer), _
                                              ByRef lstErrors As List(Of String)) As Boolean Implements IFactoryParameter.ConvertParameterImage

            ' An empty merge dictionary means every target value comes either from the source
            ' values or from the target's defaults.
            Return Me.ConvertParameterImage(oSourceConfigVersion,
                                            dictSourcePCValues,
                                            oTargetConfigVersion,
                                            New Dictionary(Of Integer, Decimal),
                                            dictParsedPCValues,
                                            missingParameter,
                                            lstErrors)

        End Function

        ''' <summary>
        ''' Convert the existing parameter image from src values to target values
        ''' </summary>
        ''' <param name="oSourceConfigVersion">Source config version</param>
        ''' <param name="dictSourcePCValues">Source PC values</param>
        ''' <param name="oTargetConfigVersion">Target config version</param>
        ''' <param name="dictMissingOrMergePCParameter">Dictionary of parameter which are missing</param>
        ''' <param name="dictParsedPCValues">Parsed PC values</param>
        ''' <param name="missingParameter">List of missing parameter (mapped by default values)</param>
        ''' <param name="lstErrors">List of errors</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ConvertParameterImage(ByVal oSourceConfigVersion As Version, ByVal dictSourcePCValues As Dictionary(Of Integer, Decimal), _
                                              ByVal oTargetConfigVersion As Version, ByVal dictMissingOrMergePCParameter As Dictionary(Of Integer, Decimal), _
                                              ByRef dictParsedPCValues As Dictionary(Of Integer, Decimal), _
                                              ByRef missingParameter As List(Of Integer), _
                                              ByRef lstErrors As List(Of String)) As Boolean Implements IFactoryParameter.ConvertParameterImage

            Dim returnResult As Boolean = False

            ' Neither path asks for exceeded limits to be treated as errors. Values outside their
            ' range are clamped and reported in lstErrors, but they do not make the conversion
            ' fail.
            If Me.UseThreading Then
                returnResult = Me.ConvertParameterImageTask(oSourceConfigVersion,
                                                            dictSourcePCValues,
                                                            oTargetConfigVersion,
                                                            dictMissingOrMergePCParameter,
                                                            dictParsedPCValues,
                                                            missingParameter,
                                                            lstErrors)
            Else
                returnResult = Me.ConvertParameterImageInternal(oSourceConfigVersion,
                                                                dictSourcePCValues,
                                                                oTargetConfigVersion,
                                                                dictMissingOrMergePCParameter,
                                                                dictParsedPCValues,
                                                                missingParameter,
                                                                lstErrors,
                                                                False)
            End If

            Return returnResult

        End Function

        ''' <summary>
        ''' Convert Parameter with task.wait
        ''' </summary>
        ''' <param name="oSourceConfigVersion"></param>
        ''' <param name="dictSourcePCValues"></param>
        ''' <param name="oTargetConfigVersion"></param>
        ''' <param name="dictMissingOrMergePCParameter"></param>
        ''' <param name="dictParsedPCValues"></param>
        ''' <param name="missingParameter"></param>
        ''' <param name="lstErrors"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ConvertParameterImageTask(ByVal oSourceConfigVersion As Version, ByVal dictSourcePCValues As Dictionary(Of Integer, Decimal), _
                                                   ByVal oTargetConfigVersion As Version, ByVal dictMissingOrMergePCParameter As Dictionary(Of Integer, Decimal), _
                                                   ByRef dictParsedPCValues As Dictionary(Of Integer, Decimal), _
                                                   ByRef missingParameter As List(Of Integer), _
                                                   ByRef lstErrors As List(Of String)) As Boolean

            ' The task writes into these private collections, and they are handed to the ByRef
            ' arguments only after the wait.
            Dim boolResult As Boolean = True

            Dim dictInternalParsedPCValues As New Dictionary(Of Integer, Decimal)
            Dim lstInternalmissingParameter As New List(Of Integer)
            Dim lstInternalErrors As New List(Of String)

            ''--------------- Run in Threadpool Thread
            Dim oConvertTask = System.Threading.Tasks.Task.Run(Function() ConvertParameterImageInternal(oSourceConfigVersion, dictSourcePCValues, oTargetConfigVersion, dictMissingOrMergePCParameter, dictInternalParsedPCValues, lstInternalmissingParameter, lstInternalErrors))
            ' The calling thread blocks for up to 1000 ms. A conversion still running at that
            ' point counts as a failure, and the task is not cancelled.
            If oConvertTask.Wait(TimeSpan.FromMilliseconds(1000)) = False Then
                ''--------------- If time exceeds then return false
                boolResult = False
            Else
                boolResult = oConvertTask.Result
            End If

            ' All three outputs are replaced, not merged. Unlike ParseThreading, this discards any
            ' errors the caller's list already held.
            dictParsedPCValues = dictInternalParsedPCValues
            missingParameter = lstInternalmissingParameter
            lstErrors = lstInternalErrors

            Return boolResult

        End Function

        ''' <summary>
        ''' Convert with Dictionary
        ''' </summary>
        ''' <param name="oSourceConfigVersion"></param>
        ''' <param name="dictSourcePCValues"></param>
        ''' <param name="oTargetConfigVersion"></param>
        ''' <param name="dictMissingOrMergePCParameter"></param>
        ''' <param name="dictParsedPCValues"></param>
        ''' <param name="missingParameter"></param>
        ''' <param name="lstErrors"></param>
        ''' <param name="bTreatExceededLimitsAsError"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ConvertParameterImageInternal(ByVal oSourceConfigVersion As Version, ByVal dictSourcePCValues As Dictionary(Of Integer, Decimal), _
                                                       ByVal oTargetConfigVersion As Version, ByVal dictMissingOrMergePCParameter As Dictionary(Of Integer, Decimal), _
                                                       ByRef dictParsedPCValues As Dictionary(Of Integer, Decimal), _
                                                       ByRef missingParameter As List(Of Integer), _
                                                       ByRef lstErrors As List(Of String), _
                                                       Optional ByVal bTreatExceededLimitsAsError As Boolean = False) As Boolean

            ' The definitions come from the object returned by getFactoryParameterObject, through
            ' ParameterSetDefinitionsDict, and not from this instance's ParameterSetDefinitions.
            Dim ConvertSuccessful As Boolean = True
            Dim oFactoryParameter As IFactoryParameter

            Dim dictSourceParameterDefinitions As Dictionary(Of Integer, SParameterDefinition)

            Dim dictTargetParameterDefinitions As Dictionary(Of Integer, SParameterDefinition)

            '------ Initialize parameter
            oFactoryParameter = Me.getFactoryParameterObject()
            ' Every output is reset before validation, so on any early return the caller gets
            ' empty collections plus the error entries.
            dictParsedPCValues = New Dictionary(Of Integer, Decimal)
            missingParameter = New List(Of Integer)
            oSourceConfigVersion = GetParsedVersion(oSourceConfigVersion.ToString, 3)
            oTargetConfigVersion = GetParsedVersion(oTargetConfigVersion.ToString, 3)

            lstErrors = New List(Of String)

            ShowVerboseDebugMessage("-----------------------------------------------", 0, False)
            ShowVerboseDebugMessage("DynamicMotion Factory Parameter Import: " & oSourceConfigVersion.ToString & " into: " & oTargetConfigVersion.ToString, 0, False)
            ShowVerboseDebugMessage("-----------------------------------------------", 0, False)

            '------ check ConfigVersion:
            If Not oFactoryParameter.ParameterSetDefinitionsDict.ContainsKey(oSourceConfigVersion) Then
                lstErrors.Add("Unknown Config version (source): " & oSourceConfigVersion.ToString)
                ShowVerboseDebugMessage("Unknown Config version (source): " & oSourceConfigVersion.ToString, 0, False)
                ShowVerboseDebugMessage("-----------------------------------------------", 0, False)
                Return False
            End If
            If Not oFactoryParameter.ParameterSetDefinitionsDict.ContainsKey(oTargetConfigVersion) Then
                lstErrors.Add("Unknown Config version (target): " & oTargetConfigVersion.ToString)
                ShowVerboseDebugMessage("Unknown Config version (target): " & oTargetConfigVersion.ToString, 0, False)
                ShowVerboseDebugMessage("-----------------------------------------------", 0, False)
                Return False
            End If

            dictSourceParameterDefinitions = oFactoryParameter.ParameterSetDefinitionsDict.Item(oSourceConfigVersion)
            dictTargetParameterDefinitions = oFactoryParameter.ParameterSetDefinitionsDict.Item(oTargetConfigVersion)

            '------ Step 1: check if the parameter set can be mapped to the target version
            Dim dictTargetPCValues As New Dictionary(Of Integer, Decimal)
            ' The loop iterates over the target definitions, so the result has exactly the
            ' target's non-FW parameters. Source IDs that the target lacks are dropped.
            For Each kvpTargetParameter As KeyValuePair(Of Integer, SParameterDefinition) In dictTargetParameterDefinitions
                ' For a Decimal, Nothing is 0. Every branch below that does not return assigns a
                ' value anyway.
                Dim dCurrentValue As Decimal = Nothing
                '--- Check if parameter is a pure FW parameter
                If kvpTargetParameter.Value.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER Then
                    ShowVerboseDebugMessage("Skipped FW parameter ID: " & kvpTargetParameter.Key.ToString, 0, False)
                    Continue For
                End If
                '--- First check in "merge or missing" parameters
                If dictMissingOrMergePCParameter.ContainsKey(kvpTargetParameter.Key) Then
                    '--- Use provided parameter
                    dCurrentValue = dictMissingOrMergePCParameter.Item(kvpTargetParameter.Key)
                    ShowVerboseDebugMessage("Use provided parameter value: " & dCurrentValue.ToString & " for ID: " & kvpTargetParameter.Key.ToString, 0, False)
                ElseIf dictSourceParameterDefinitions.ContainsKey(kvpTargetParameter.Key) AndAlso
                    dictSourcePCValues.ContainsKey(kvpTargetParameter.Key) Then
                    '--- Use imported value
                    dCurrentValue = dictSourcePCValues.Item(kvpTargetParameter.Key)
                    ShowVerboseDebugMessage("Use imported parameter value: " & dCurrentValue.ToString & " for ID: " & kvpTargetParameter.Key.ToString, 0, False)
                ElseIf dictTargetParameterDefinitions.ContainsKey(kvpTargetParameter.Key) Then
                    '--- Add new value
                    dCurrentValue = dictTargetParameterDefinitions.Item(kvpTargetParameter.Key).DefaultValue
                    ' Only parameters filled from target defaults are listed as missing. Provided
                    ' values are not listed.
                    missingParameter.Add(kvpTargetParameter.Key)
                    ShowVerboseDebugMessage("Missing parameter! Use targets default value: " & dCurrentValue.ToString & " for ID: " & kvpTargetParameter.Key.ToString, 0, False)
                Else
                    lstErrors.Add("Unknown ID: " & kvpTargetParameter.Key.ToString)
                    ShowVerboseDebugMessage("Something terribly went wrong with ID: " & kvpTargetParameter.Key.ToString, 0, False)
                    ShowVerboseDebugMessage("-----------------------------------------------", 0, False)
                    Return False
                End If

                ' Out-of-range values are clamped rather than rejected. Example: with Min 0 and
                ' Max 100, an input of 120 becomes 100 and adds a message, so lstErrors can
                ' contain entries while the method still returns True.
                If dCurrentValue < kvpTargetParameter.Value.Min Then
                    dCurrentValue = kvpTargetParameter.Value.Min
                    lstErrors.Add("Value exceeded limits - set to minimum " & dCurrentValue.ToString & " for Parameter ID: " & kvpTargetParameter.Key.ToString)
                    ShowVerboseDebugMessage("Value exceeded limits - set to minimum " & dCurrentValue.ToString & " for Parameter ID: " & kvpTargetParameter.Key.ToString, 0, False)
                    If bTreatExceededLimitsAsError Then
                        ConvertSuccessful = False
                    End If
                ElseIf dCurrentValue > kvpTargetParameter.Value.Max Then
                    dCurrentValue = kvpTargetParameter.Value.Max
                    lstErrors.Add("Value exceeded limits - set to maximum " & dCurrentValue.ToString & " for Parameter ID: " & kvpTargetParameter.Key.ToString)
                    ShowVerboseDebugMessage("Value exceeded limits - set to maximum " & dCurrentValue.ToString & " for Parameter ID: " & kvpTargetParameter.Key.ToString, 0, False)
                    If bTreatExceededLimitsAsError Then
                        ConvertSuccessful = False
                    End If
                End If

                ' The keys come from a dictionary, so Add cannot hit a duplicate here.
                dictTargetPCValues.Add(kvpTargetParameter.Key, dCurrentValue)
            Next

            '------ Step 2: Build new (target) image
            ShowVerboseDebugMessage("Factory Parameter Import DynamicMotion: Image Build", 0, False)
            ' Build runs only if no step so far marked the conversion as failed.
            If ConvertSuccessful Then
                Dim btEEPROM(-1) As Byte
                Dim lstBuildErrors As New List(Of String)
                ' Build's success alone decides whether the values are returned. The bytes written
                ' into btEEPROM are not handed back to the caller.
                If Not oFactoryParameter.Build(oTargetConfigVersion, btEEPROM, dictTargetPCValues, lstBuildErrors, False) Then
                    lstErrors.AddRange(lstBuildErrors)
                    ConvertSuccessful = False
                Else
                    ' If Build fails, dictParsedPCValues stays as the empty dictionary created at
                    ' the start.
                    dictParsedPCValues = dictTargetPCValues
                End If
                ShowVerboseDebugMessage("Factory Parameter Import DynamicMotion and Build finished: " & ConvertSuccessful.ToString, 0, False)
                ShowVerboseDebugMessage("-----------------------------------------------", 0, False)
            Else
                ShowVerboseDebugMessage("-----------------------------------------------", 0, False)
            End If

            Return ConvertSuccessful

        End Function

        ''' <summary>
        ''' Parst das gegebene Byte-Array auf Feuerwerte
        ''' </summary>
        ''' <param name="oConfigVersion">Configversion</param>
        ''' <param name="btEEPROM">Byte-Array</param>
        ''' <param name="lstErrors"></param>
        ''' <param name="dictParsedPCValues"></param>
        ''' <param name="includePseudoPCParameter"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Parse(ByVal oConfigVersion As Version, ByVal btEEPROM() As Byte, _
                              ByRef lstErrors As List(Of String), _
                              Optional ByRef dictParsedPCValues As Dictionary(Of Integer, Decimal) = Nothing, _
                              Optional ByVal includePseudoPCParameter As Boolean = False) As Boolean Implements IFactoryParameter.Parse

            ' The threaded path appends to the caller's error list, while ParseInternal, when
            ' called directly, uses the caller's list and creates one only if it is Nothing.
            If Me.UseThreading Then
                Return Me.ParseThreading(oConfigVersion, btEEPROM, lstErrors, dictParsedPCValues, includePseudoPCParameter)
            Else
                Return Me.ParseInternal(oConfigVersion, btEEPROM, lstErrors, dictParsedPCValues, includePseudoPCParameter)
            End If

        End Function

        ''' <summary>
        ''' Returns True only after the magic number, header version, both CRCs and both parameter
        ''' passes succeed. Any exception inside the Try becomes an "Internal Exception" error entry
        ''' and a False result.
        ''' </summary>
        Private Function ParseInternal(ByVal oConfigVersion As Version, ByVal btEEPROM() As Byte, _
                             ByRef lstErrors As List(Of String), _
                             Optional ByRef dictParsedPCValues As Dictionary(Of Integer, Decimal) = Nothing, _
                             Optional ByVal includePseudoPCParameter As Boolean = False) As Boolean

            Dim dValue As Long
            Dim dPCValue As Decimal
            Dim MFTHeader As EpromImage.SEEPROMImageParsedElements
            Dim slParameterList As SortedList(Of Integer, SParameterDefinition)

            ' The shared results are reset before any validation. A failed parse therefore leaves
            ' Payload holding whatever was extracted before the failure, and MFTHeader empty.
            oPayload = New Dictionary(Of Integer, Long)
            dictParsedPCValues = New Dictionary(Of Integer, Decimal)
            oMFTHeader = New EpromImage.SEEPROMImageParsedElements

            oConfigVersion = GetParsedVersion(oConfigVersion.ToString, 3)
            ' The normalized version is stored in oFactoryConfigVersion before the image is
            ' checked, so it is set even when parsing fails.
            oFactoryConfigVersion = oConfigVersion


            If lstErrors Is Nothing Then
                lstErrors = New List(Of String)
            End If

            ' Nothing and a zero-length array are both rejected with the same message.
            If btEEPROM Is Nothing Then
                lstErrors.Add("EEPROM image is null!")
                Return False
            End If

            If btEEPROM.Length <= 0 Then
                lstErrors.Add("EEPROM image is null!")
                Return False
            End If

            DebugSleep()

            Try
                Dim iMagicNumber As Integer

                ' Production data from an earlier parse is cleared. Only parameter 7107 fills it
                ' again.
                ReDim btarProductionData(-1)

                ' The first two bytes of the image are read as an unsigned 16-bit value and must
                ' equal the hardware's MagicNumber.
                iMagicNumber = ConvertByteArray2UInt16(btEEPROM, 0, 2, False)

                If iMagicNumber = GetHardwareInfo().MagicNumber Then

                    MFTHeader = EpromImage.LOGICdrive2_0MFTHeader.ParseMFTElements(btEEPROM)

                    ' The version in the header must equal the version the caller reported, after
                    ' normalization. A mismatch stops the parse before the CRCs are checked.
                    If oConfigVersion.CompareTo(MFTHeader.ConfigVersion) <> 0 Then
                        lstErrors.Add("Error: Incompatible firmware/Config version in MFT: " & MFTHeader.ConfigVersion.ToString & " ( Reported version: " & oConfigVersion.ToString & ")")
                        Return False
                    End If

                    Dim PointerMftCRC As Integer = MFTHeader.PointerToMftCRC

                    Dim PointerOverallCRC As Integer = MFTHeader.PointerToOverAllCRC

                    ' The pointer is range-checked before two CRC bytes are read at it. An
                    ' out-of-range pointer reaches the Else branch near the end.
                    If CheckByteLimits(btEEPROM, PointerMftCRC, 2) Then

                        Dim ReadCRC As Integer = ConvertByteArray2Int32(btEEPROM, PointerMftCRC, 2, False)

                        ' The header CRC is computed over the range bounded by offset 0 and the
                        ' header CRC pointer. A mismatch is recorded and then thrown, so the catch
                        ' adds a second, generic entry for it.
                        If ControlBoxXCP.CalculateCRC16CCITT1021(btEEPROM, 0, PointerMftCRC) <> ReadCRC Then
                            lstErrors.Add("Error: Mft CRC of the factory parameter image is not correct")
                            Throw New Exception("Error: Mft CRC of the factory parameter image is not correct")
                        End If

                        If CheckByteLimits(btEEPROM, PointerOverallCRC, 2) Then

                            Dim ReadOverAllCRC As Integer = ConvertByteArray2Int32(btEEPROM, PointerOverallCRC, 2, False)

                            ' The overall CRC range starts right after the two header CRC bytes
                            ' and is bounded by the overall CRC pointer, so the two checks cover
                            ' consecutive regions.
                            If ControlBoxXCP.CalculateCRC16CCITT1021(btEEPROM, PointerMftCRC + 2, PointerOverallCRC) <> ReadOverAllCRC Then
                                lstErrors.Add("Error: Overall CRC of the factory parameter image is not correct")
                                Throw New Exception("Error: Overall CRC of the factory parameter image is not correct")
                            End If
                            ''--------------- Liste der FW Parameter
                            slParameterList = New SortedList(Of Integer, SParameterDefinition)

                            ' This is checked only after both CRCs pass, so an image that is
                            ' intact but has an unknown version still fails here.
                            If ParameterSetDefinitions.ContainsKey(oConfigVersion) Then
                                slParameterList = ParameterSetDefinitions(oConfigVersion)
                            Else
                                lstErrors.Add("Config version unknown: " & oConfigVersion.ToString)
                                Return False
                            End If

                            ' iStartIndex is the byte offset where the payload begins, and
                            ' iFWValueIndex is the running byte offset inside it, advanced after
                            ' each top-level entry.
                            Dim iStartIndex As Integer = MFTHeader.PointerToPayloadDataStart
                            Dim iFWValueIndex As Integer = 0
                            ShowVerboseDebugMessage("-----------------------------------------------", 0, False)
                            ShowVerboseDebugMessage("Factory Parameter Image (Parse)", 0, False)
                            ShowVerboseDebugMessage("-----------------------------------------------", 0, False)
                            '------ First parse "real" FW parameters
                            For Each kvpParameterDefinition As KeyValuePair(Of Integer, SParameterDefinition) In slParameterList

                                Dim Definition As SParameterDefinition = kvpParameterDefinition.Value
                                dValue = 0

                                DebugSleep()

                                Select Case Definition.ParameterTypeEn

                                    Case EnumFWParameterType.PARAMETER

                                        ' Plain parameters are addressed by byte index, with False
                                        ' as the last argument. Complex children below pass a bit
                                        ' index with True.
                                        dValue = ExtractedFirmwareValue64(btEEPROM, Definition.SignedEn, iStartIndex + iFWValueIndex, Definition.Bitcount, False)
                                        ' ID 7107 additionally yields the production data, read
                                        ' from the same byte offset.
                                        If Definition.ParameterID = 7107 Then
                                            btarProductionData = getProductionDataFromByte(oConfigVersion, btEEPROM, iStartIndex + iFWValueIndex)
                                        End If
                                        ' A duplicate ParameterID makes Add throw, which ends the
                                        ' parse through the catch.
                                        Payload.Add(Definition.ParameterID, dValue)
                                        ShowVerboseDebugMessage("Parsed Factory" & CStr(IIf(Definition.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, "   FW-", " PCFW-")) & "Parameter: " & Definition.TextEnglish & " | " & Definition.Description & " Idx:" & iFWValueIndex.ToString & "/" & (iStartIndex + iFWValueIndex).ToString & " S=" & Definition.Scaling.ToString & " (ID: " & Definition.ParameterID & " S: " & Definition.Scaling & " M: " & Definition.Multiplier & " S/B/O/P: " & Definition.SignedEn.ToString & "/" & Definition.Bitcount & "/" & Definition.Bitoffset & "/" & Definition.NumericPrecision & ") FWValue: " & dValue & " = 0x" & Hex(dValue), 0, False)

                                    Case EnumFWParameterType.COMPLEX

                                        For Each kvpComplexParameterDefinition As KeyValuePair(Of Integer, SParameterDefinition) In Definition.ParameterList

                                            Dim bComplexDefinition As SParameterDefinition = kvpComplexParameterDefinition.Value
                                            Dim btarFWValue(Definition.Bitcount \ 8 - 1) As Byte

                                            System.Array.Copy(btEEPROM, iStartIndex + iFWValueIndex, btarFWValue, 0, btarFWValue.Length)

                                            ''--------------- Complex parameter might be non modular so we need to give startindex in bits!
                                            dValue = ExtractedFirmwareValue64(btEEPROM, bComplexDefinition.SignedEn, ((iStartIndex + iFWValueIndex) * 8) + bComplexDefinition.Bitoffset, bComplexDefinition.Bitcount, True)

                                            ' Children are stored under their own IDs, so the PC
                                            ' pass and the converters can find them by ID.
                                            Payload.Add(kvpComplexParameterDefinition.Value.ParameterID, dValue)

                                            ShowVerboseDebugMessage("Parsed Factory" & CStr(IIf(bComplexDefinition.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER, "   FW-", " PCFW-")) & "Parameter(C): " & bComplexDefinition.Description & " Idx:" & iFWValueIndex.ToString & "/" & (iStartIndex + iFWValueIndex).ToString & " S=" & bComplexDefinition.Scaling.ToString & " (ID: " & bComplexDefinition.ParameterID & " S: " & bComplexDefinition.Scaling & " M: " & bComplexDefinition.Multiplier & " S/B/O/P: " & bComplexDefinition.SignedEn.ToString & "/" & bComplexDefinition.Bitcount & "/" & bComplexDefinition.Bitoffset & "/" & bComplexDefinition.NumericPrecision & ") FWValue: " & dValue & " = 0x" & Hex(dValue), 0, False)
                                        Next

                                    ' A bit element at the top level aborts the whole parse.
                                    Case EnumFWParameterType.BITELEMENT
                                        lstErrors.Add("Wrong parameter type: " & Definition.ParameterTypeEn.ToString & " for PID: " & Definition.ParameterID.ToString)
                                        Throw New Exception("Wrong parameter type: " & Definition.ParameterTypeEn.ToString())

                                End Select

                                ' Each entry, complex entries included, advances by the parent's
                                ' Bitcount \ 8, so the children share the parent's bytes through
                                ' their bit offsets. A Bitcount such as 12 advances by only 1
                                ' byte.
                                iFWValueIndex += Definition.Bitcount \ 8

                            Next
                            '------ Process PCValues:
                            ShowVerboseDebugMessage("--------------   PC VALUES   ------------------", 0, False)
                            ' This second pass converts the values in the same definition order,
                            ' now that Payload is complete.
                            For Each kvpParameterDefinition As KeyValuePair(Of Integer, SParameterDefinition) In slParameterList

                                Dim Definition As SParameterDefinition = kvpParameterDefinition.Value
                                dPCValue = 0

                                DebugSleep()

                                Select Case Definition.ParameterTypeEn

                                    Case EnumFWParameterType.PARAMETER

                                        '' Suche in FWValueListe aktuellen Parameter und liefer Slope und  Offset zurück
                                        If Definition.ConvertFunctionToPC Is Nothing Then
                                            ' Without a converter, the raw firmware value is only
                                            ' rounded: Scaling and Multiplier are not applied.
                                            dPCValue = Math.Round(CDec(Payload(Definition.ParameterID)), Definition.NumericPrecision)
                                        Else
                                            ' The converter receives the whole Payload, so it may
                                            ' combine several raw values.
                                            dPCValue = Math.Round(CDec(Definition.ConvertFunctionToPC(Definition, Payload)), Definition.NumericPrecision)
                                        End If
                                        ' Firmware-only parameters are left out of the PC results
                                        ' unless includePseudoPCParameter is set, but they are
                                        ' still converted and logged.
                                        If Definition.ParamClassificationEn <> EnumParameterClassification.FW_PARAMETER OrElse includePseudoPCParameter Then
                                            dictParsedPCValues.Add(Definition.ParameterID, dPCValue)
                                        End If

                                        ShowVerboseDebugMessage("Parsed Factory Parameter: " & Definition.TextEnglish & " | " & Definition.Description & " (ID: " & Definition.ParameterID & ") PCValue = " & dPCValue.ToString, 0, False)

                                    Case EnumFWParameterType.COMPLEX

                                        For Each kvpComplexParameterDefinition As KeyValuePair(Of Integer, SParameterDefinition) In Definition.ParameterList

                                            Dim bComplexDefinition As SParameterDefinition = kvpComplexParameterDefinition.Value

                                            ' Each child's ConvertFunctionToPC is called with the
                                            ' child definition, and rounding uses each child's
                                            ' NumericPrecision.
                                            If bComplexDefinition.ConvertFunctionToPC Is Nothing Then
                                                dPCValue = Math.Round(CDec(Payload(bComplexDefinition.ParameterID)), bComplexDefinition.NumericPrecision)
                                            Else
                                                dPCValue = Math.Round(CDec(bComplexDefinition.ConvertFunctionToPC(bComplexDefinition, Payload)), bComplexDefinition.NumericPrecision)
                                            End If
                                            ' Unlike the conversion, inclusion is decided by the
                                            ' parent's classification, so all children of a
                                            ' complex entry are included or excluded together.
                                            If Not Definition.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER OrElse includePseudoPCParameter Then
                                                dictParsedPCValues.Add(kvpComplexParameterDefinition.Value.ParameterID, dPCValue)
                                            End If


                                            ShowVerboseDebugMessage("Parsed Factory Parameter: " & bComplexDefinition.Description & " (ID: " & bComplexDefinition.ParameterID & ") PCValue = " & dPCValue.ToString, 0, False)
                                        Next
                                End Select

                            Next
                            ShowVerboseDebugMessage("-----------------------------------------------", 0, False)

                        Else
                            lstErrors.Add("Error: Overall CRC pointer of the factory parameter image is out of range")
                            Return False
                        End If
                    Else
                        lstErrors.Add("Error: Mft CRC pointer of the factory parameter image is out of range")
                        Return False
                    End If
                    ' The parsed header becomes visible through MFTHeader only on this path, after
                    ' every check and both passes have succeeded.
                    oMFTHeader = MFTHeader
                Else
                    lstErrors.Add("Error: Invalid Magic number")
                    Return False
                End If

            Catch ex As Exception
                lstErrors.Add("Internal Exception: " & ex.ToString)
                Return False
            End Try

            ' Reaching this point means no check returned False and no exception was caught.
            Return True

        End Function

    End Class
End Namespace
