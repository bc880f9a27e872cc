' Holds factory parameter definitions for several configuration versions, keyed by Version, and
' converts parameter values from PC units to firmware integers. The constructor resets the version
' dictionaries and runs one builder per version. The two lazy dictionaries rebuild a single
' version on demand through the Version-keyed BuildParameterStructure overload, then read the
' backing dictionaries. SupportedVersions comes from the keys of dictFactoryImageSizes, which also
' answers GetFactoryImageSize. SetMinMaxDataTypeLimits fills missing limits from each parameter's
' bit width through ScaleToPCFunction, and ScaleToFWFunction turns a PC value into a Long, first
' deriving some parameters from other PC values and then applying Scaling and Multiplier.
Imports GarroVik.Communication
Imports GarroVik.Communication.EpromImage
Imports GarroVik.Communication.FactoryParameterOperation
Imports GarroVik.Communication.Utilities

Namespace GarroVik.Communication

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Partial Public Class FactoryParameterLOGICdrive2_0
        Implements IFactoryParameter

        ''' <summary>
        ''' Same value as the newest version that the Version-keyed BuildParameterStructure
        ''' dispatches, 1.5.0.
        ''' </summary>
        Public Const C_FACTORY_STANDARD_VERSION As String = "1.5.0"
        ''' <summary>
        ''' Source name passed with every message sent through the ShowVerboseDebugMessage and
        ''' ShowTraceMessage wrappers below.
        ''' </summary>
        Private Shared C_DEBUG_NAME As String = "LD2.0FactoryParameter"
        Private Const C_FACTORY_IMAGE_SIZE As Integer = 256

        ''' <summary>
        ''' Starts at 0.0.0; nothing in this class assigns it afterwards, so FactoryConfigVersion
        ''' returns that value unless other code sets it.
        ''' </summary>
        Private oFactoryConfigVersion As New Version(0, 0, 0)
        ''' <summary>
        ''' Maps each configuration version to its image size; its keys are the supported versions.
        ''' BuildParameterStructure replaces it with an empty dictionary before the per-version
        ''' builders run.
        ''' </summary>
        Protected dictFactoryImageSizes As New Dictionary(Of Version, Integer)
        Protected iDefaultDebugLevel As Integer = 2

#Region "Public Properties"

        Public ReadOnly Property SupportedVersions As List(Of Version) Implements IFactoryParameter.SupportedVersions
            Get
                ' ToList returns a new list on each call, so callers that change it do not change
                ' the dictionary; a Nothing dictionary gives an empty list instead of an
                ' exception.
                If dictFactoryImageSizes Is Nothing Then Return New List(Of Version) Else Return dictFactoryImageSizes.Keys.ToList
            End Get
        End Property

        '-->LazyLoading Dictionaries
        ''' <summary>
        ''' Lazy dictionary to load parameter definitions on demand. Lazy definitions are stored in the dictionaries below.
        ''' </summary>
        Private ReadOnly Property oLazyParameterSetDefinitions As LazyDictionary(Of Version, SortedList(Of Integer, SParameterDefinition))
            Get
                Return _oLazyParameterSetDefinitions
            End Get
        End Property
        ''' <summary>
        ''' The loader builds the version's definitions when the backing dictionary lacks them and
        ''' then returns that entry. The second function answers whether the version is among
        ''' SupportedVersions. Both lambdas read instance members, so they only run after
        ''' construction, when the dictionaries exist.
        ''' </summary>
        Private _oLazyParameterSetDefinitions As _
            New LazyDictionary(Of Version, SortedList(Of Integer, SParameterDefinition))(
                Function(o As Version) As SortedList(Of Integer, SParameterDefinition)
                    ' For a version the dispatcher does not know, nothing is built and the indexer
                    ' on the next line throws KeyNotFoundException.
                    If Not oParameterSetDefinitions.ContainsKey(o) Then BuildParameterStructure(o)
                    Return oParameterSetDefinitions(o)
                End Function,
                Function(o As Version) SupportedVersions.Contains(o), Nothing)
        Public ReadOnly Property ParameterSetDefinitions As LazyDictionary(Of Version, SortedList(Of Integer, SParameterDefinition)) Implements IFactoryParameter.ParameterSetDefinitions
            Get
                Return oLazyParameterSetDefinitions
            End Get
        End Property
        ''' <summary>
        ''' Backing store for the sorted definitions, indexed by parameter ID;
        ''' BuildParameterStructure(lazyLoad) replaces it with a new empty dictionary.
        ''' </summary>
        Protected oParameterSetDefinitions As New Dictionary(Of Version, SortedList(Of Integer, SParameterDefinition))

        ''' <summary>
        ''' Same pattern as the sorted lazy dictionary, but it reads oParameterSetDefinitionsDict, a
        ''' plain Dictionary keyed by parameter ID.
        ''' </summary>
        Private oLazyParameterSetDefinitionsDict As _
            New LazyDictionary(Of Version, Dictionary(Of Integer, SParameterDefinition))(
                Function(o As Version) As Dictionary(Of Integer, SParameterDefinition)
                    If Not oParameterSetDefinitionsDict.ContainsKey(o) Then BuildParameterStructure(o)
                    Return oParameterSetDefinitionsDict(o)
                End Function,
                Function(o As Version) SupportedVersions.Contains(o), Nothing)
        Public ReadOnly Property ParameterSetDefinitionsDict As LazyDictionary(Of Version, Dictionary(Of Integer, SParameterDefinition)) Implements IFactoryParameter.ParameterSetDefinitionsDict
            Get
                Return oLazyParameterSetDefinitionsDict
            End Get
        End Property
        Protected oParameterSetDefinitionsDict As New Dictionary(Of Version, Dictionary(Of Integer, SParameterDefinition))

        ''' <summary>
        ''' Reset to an empty dictionary by BuildParameterStructure(lazyLoad) before the per-version
        ''' builders run.
        ''' </summary>
        Protected Property ParameterBaseFWCalculation As Dictionary(Of Version, List(Of Integer))
        Public ReadOnly Property FactoryConfigVersion As Version Implements IFactoryParameter.FactoryConfigVersion
            Get
                Return oFactoryConfigVersion
            End Get
        End Property
        '<--LazyLoading Dictionaries

#End Region

        Public Property UseThreading As Boolean = False

        Private Sub DebugSleep()
            ' Sleep(0) only gives up the rest of the current thread's time slice; it adds no fixed
            ' delay.
            System.Threading.Thread.Sleep(0)
        End Sub

        ''' <summary>
        ''' Maps each charge/discharge current to an integer code and a flag. ScaleToFWFunction
        ''' writes Item1 into parameters 7192 and 7194 and the flag into 7193 and 7195. Each integer
        ''' from 2 to 31 appears once with False and once with True. By the member names, the True
        ''' current is exactly twice the False one: 9.90 mA is (2, False) and 19.80 mA is (2, True).
        ''' </summary>
        Private Property ChargeDischargeCurrentLookup As New Dictionary(Of EnumChargeDischargeCurrent, Tuple(Of Integer, Boolean)) From {
            {EnumChargeDischargeCurrent.Current_9_90mA, New Tuple(Of Integer, Boolean)(2, False)},
            {EnumChargeDischargeCurrent.Current_15_55mA, New Tuple(Of Integer, Boolean)(3, False)},
            {EnumChargeDischargeCurrent.Current_19_80mA, New Tuple(Of Integer, Boolean)(2, True)},
            {EnumChargeDischargeCurrent.Current_21_15mA, New Tuple(Of Integer, Boolean)(4, False)},
            {EnumChargeDischargeCurrent.Current_26_95mA, New Tuple(Of Integer, Boolean)(5, False)},
            {EnumChargeDischargeCurrent.Current_31_10mA, New Tuple(Of Integer, Boolean)(3, True)},
            {EnumChargeDischargeCurrent.Current_32_45mA, New Tuple(Of Integer, Boolean)(6, False)},
            {EnumChargeDischargeCurrent.Current_38_10mA, New Tuple(Of Integer, Boolean)(7, False)},
            {EnumChargeDischargeCurrent.Current_42_30mA, New Tuple(Of Integer, Boolean)(4, True)},
            {EnumChargeDischargeCurrent.Current_43_40mA, New Tuple(Of Integer, Boolean)(8, False)},
            {EnumChargeDischargeCurrent.Current_49_00mA, New Tuple(Of Integer, Boolean)(9, False)},
            {EnumChargeDischargeCurrent.Current_53_90mA, New Tuple(Of Integer, Boolean)(5, True)},
            {EnumChargeDischargeCurrent.Current_54_25mA, New Tuple(Of Integer, Boolean)(10, False)},
            {EnumChargeDischargeCurrent.Current_59_70mA, New Tuple(Of Integer, Boolean)(11, False)},
            {EnumChargeDischargeCurrent.Current_64_85mA, New Tuple(Of Integer, Boolean)(12, False)},
            {EnumChargeDischargeCurrent.Current_64_90mA, New Tuple(Of Integer, Boolean)(6, True)},
            {EnumChargeDischargeCurrent.Current_70_15mA, New Tuple(Of Integer, Boolean)(13, False)},
            {EnumChargeDischargeCurrent.Current_75_20mA, New Tuple(Of Integer, Boolean)(14, False)},
            {EnumChargeDischargeCurrent.Current_76_20mA, New Tuple(Of Integer, Boolean)(7, True)},
            {EnumChargeDischargeCurrent.Current_80_40mA, New Tuple(Of Integer, Boolean)(15, False)},
            {EnumChargeDischargeCurrent.Current_85_05mA, New Tuple(Of Integer, Boolean)(16, False)},
            {EnumChargeDischargeCurrent.Current_86_80mA, New Tuple(Of Integer, Boolean)(8, True)},
            {EnumChargeDischargeCurrent.Current_90_15mA, New Tuple(Of Integer, Boolean)(17, False)},
            {EnumChargeDischargeCurrent.Current_94_90mA, New Tuple(Of Integer, Boolean)(18, False)},
            {EnumChargeDischargeCurrent.Current_98_00mA, New Tuple(Of Integer, Boolean)(9, True)},
            {EnumChargeDischargeCurrent.Current_99_80mA, New Tuple(Of Integer, Boolean)(19, False)},
            {EnumChargeDischargeCurrent.Current_104_45mA, New Tuple(Of Integer, Boolean)(20, False)},
            {EnumChargeDischargeCurrent.Current_108_50mA, New Tuple(Of Integer, Boolean)(10, True)},
            {EnumChargeDischargeCurrent.Current_109_20mA, New Tuple(Of Integer, Boolean)(21, False)},
            {EnumChargeDischargeCurrent.Current_113_70mA, New Tuple(Of Integer, Boolean)(22, False)},
            {EnumChargeDischargeCurrent.Current_118_35mA, New Tuple(Of Integer, Boolean)(23, False)},
            {EnumChargeDischargeCurrent.Current_119_40mA, New Tuple(Of Integer, Boolean)(11, True)},
            {EnumChargeDischargeCurrent.Current_122_65mA, New Tuple(Of Integer, Boolean)(24, False)},
            {EnumChargeDischargeCurrent.Current_127_15mA, New Tuple(Of Integer, Boolean)(25, False)},
            {EnumChargeDischargeCurrent.Current_129_70mA, New Tuple(Of Integer, Boolean)(12, True)},
            {EnumChargeDischargeCurrent.Current_131_40mA, New Tuple(Of Integer, Boolean)(26, False)},
            {EnumChargeDischargeCurrent.Current_135_75mA, New Tuple(Of Integer, Boolean)(27, False)},
            {EnumChargeDischargeCurrent.Current_139_80mA, New Tuple(Of Integer, Boolean)(28, False)},
            {EnumChargeDischargeCurrent.Current_140_30mA, New Tuple(Of Integer, Boolean)(13, True)},
            {EnumChargeDischargeCurrent.Current_144_00mA, New Tuple(Of Integer, Boolean)(29, False)},
            {EnumChargeDischargeCurrent.Current_147_95mA, New Tuple(Of Integer, Boolean)(30, False)},
            {EnumChargeDischargeCurrent.Current_150_40mA, New Tuple(Of Integer, Boolean)(14, True)},
            {EnumChargeDischargeCurrent.Current_152_00mA, New Tuple(Of Integer, Boolean)(31, False)},
            {EnumChargeDischargeCurrent.Current_160_80mA, New Tuple(Of Integer, Boolean)(15, True)},
            {EnumChargeDischargeCurrent.Current_170_10mA, New Tuple(Of Integer, Boolean)(16, True)},
            {EnumChargeDischargeCurrent.Current_180_30mA, New Tuple(Of Integer, Boolean)(17, True)},
            {EnumChargeDischargeCurrent.Current_189_80mA, New Tuple(Of Integer, Boolean)(18, True)},
            {EnumChargeDischargeCurrent.Current_199_60mA, New Tuple(Of Integer, Boolean)(19, True)},
            {EnumChargeDischargeCurrent.Current_208_90mA, New Tuple(Of Integer, Boolean)(20, True)},
            {EnumChargeDischargeCurrent.Current_218_40mA, New Tuple(Of Integer, Boolean)(21, True)},
            {EnumChargeDischargeCurrent.Current_227_40mA, New Tuple(Of Integer, Boolean)(22, True)},
            {EnumChargeDischargeCurrent.Current_236_70mA, New Tuple(Of Integer, Boolean)(23, True)},
            {EnumChargeDischargeCurrent.Current_245_30mA, New Tuple(Of Integer, Boolean)(24, True)},
            {EnumChargeDischargeCurrent.Current_254_30mA, New Tuple(Of Integer, Boolean)(25, True)},
            {EnumChargeDischargeCurrent.Current_262_80mA, New Tuple(Of Integer, Boolean)(26, True)},
            {EnumChargeDischargeCurrent.Current_271_50mA, New Tuple(Of Integer, Boolean)(27, True)},
            {EnumChargeDischargeCurrent.Current_279_60mA, New Tuple(Of Integer, Boolean)(28, True)},
            {EnumChargeDischargeCurrent.Current_288_00mA, New Tuple(Of Integer, Boolean)(29, True)},
            {EnumChargeDischargeCurrent.Current_295_90mA, New Tuple(Of Integer, Boolean)(30, True)},
            {EnumChargeDischargeCurrent.Current_304_00mA, New Tuple(Of Integer, Boolean)(31, True)}
        }

        Private oMFTHeader As SEEPROMImageParsedElements
        Private oPayload As New Dictionary(Of Integer, Long)
        ''' <summary>
        ''' Starts as an empty array rather than Nothing.
        ''' </summary>
        Private btarProductionData As Byte() = New Byte() {}

        Public Sub New()
            ' Passes True as lazyLoad to every per-version builder, after the dictionaries are
            ' reset.
            BuildParameterStructure(True)
        End Sub

        ''' <summary>
        ''' Each wrapper below forwards to the namespace-level function of the same name and adds
        ''' C_DEBUG_NAME as the source.
        ''' </summary>
        Private Shared Sub ShowVerboseDebugMessage(s As String, iDebugLevel As Integer, Optional bTrace As Boolean = False)
            GarroVik.Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, iDebugLevel, bTrace)
        End Sub
        Private Shared Sub ShowVerboseDebugMessage(s As String, b() As Byte, iDebugLevel As Integer, Optional bTrace As Boolean = False)
            GarroVik.Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, s, b, iDebugLevel, bTrace)
        End Sub
        Private Shared Sub ShowVerboseDebugMessage(e As Exception, s As String, iDebugLevel As Integer, Optional bTrace As Boolean = False)
            GarroVik.Communication.ShowVerboseDebugMessage(C_DEBUG_NAME, e, s, iDebugLevel, bTrace)
        End Sub

        Private Shared Sub ShowTraceMessage(s As String)
            GarroVik.Communication.ShowTraceMessage(C_DEBUG_NAME, s)
        End Sub
        Private Shared Sub ShowTraceMessage(s As String, b() As Byte)
            GarroVik.Communication.ShowTraceMessage(C_DEBUG_NAME, s, b)
        End Sub
        Private Shared Sub ShowTraceMessage(e As Exception, s As String)
            GarroVik.Communication.ShowTraceMessage(C_DEBUG_NAME, e, s)
        End Sub

        ''' <summary>
        ''' Overridable so that a derived class can return an instance of its own type instead of
        ''' this one.
        ''' </summary>
        Protected Overridable Function getFactoryParameterObject() As IFactoryParameter
            Return New FactoryParameterLOGICdrive2_0
        End Function

        ''' <summary>
        ''' The reset must come first: each builder then adds its version to fresh dictionaries, so
        ''' calling this again discards all earlier results. Builders run from 0.3.0 up to 1.5.0.
        ''' </summary>
        Protected Overridable Sub BuildParameterStructure(Optional lazyLoad As Boolean = False)
            oParameterSetDefinitions = New Dictionary(Of Version, SortedList(Of Integer, SParameterDefinition))
            dictFactoryImageSizes = New Dictionary(Of Version, Integer)
            ParameterBaseFWCalculation = New Dictionary(Of Version, List(Of Integer))
            BuildParameterStructure030(lazyLoad)
            BuildParameterStructure040(lazyLoad)
            BuildParameterStructure100(lazyLoad)
            BuildParameterStructure110(lazyLoad)
            BuildParameterStructure120(lazyLoad)
            BuildParameterStructure130(lazyLoad)
            BuildParameterStructure140(lazyLoad)
            BuildParameterStructure150(lazyLoad)
        End Sub

        ''' <summary>
        ''' Builds exactly one version, chosen by CompareTo equality. A Version created with two
        ''' parts, such as 1.5, has Build = -1 and does not equal 1.5.0, so it builds nothing. Any
        ''' other unmatched version also falls through silently.
        ''' </summary>
        Protected Overridable Sub BuildParameterStructure(key As Version)
            If key.CompareTo(New Version(1, 5, 0)) = 0 Then
                BuildParameterStructure150(False)
            ElseIf key.CompareTo(New Version(1, 4, 0)) = 0 Then
                BuildParameterStructure140(False)
            ElseIf key.CompareTo(New Version(1, 3, 0)) = 0 Then
                BuildParameterStructure130(False)
            ElseIf key.CompareTo(New Version(1, 2, 0)) = 0 Then
                BuildParameterStructure120(False)
            ElseIf key.CompareTo(New Version(1, 1, 0)) = 0 Then
                BuildParameterStructure110(False)
            ElseIf key.CompareTo(New Version(1, 0, 0)) = 0 Then
                BuildParameterStructure100(False)
            ElseIf key.CompareTo(New Version(0, 3, 0)) = 0 Then
                BuildParameterStructure030(False)
            ElseIf key.CompareTo(New Version(0, 4, 0)) = 0 Then
                BuildParameterStructure040(False)
            End If
        End Sub

        ''' <summary>
        ''' Writes each top-level parameter as "ID&lt;tab&gt;Description". Sub-parameters of a
        ''' parameter follow it on lines beginning with "  =&gt;". Returns False when the key is
        ''' absent or when writing fails, for example because the folder does not exist.
        ''' </summary>
        Private Function SaveParameterList(key As Version) As Boolean
            Dim sbExport As New System.Text.StringBuilder
            ' The name carries the version and a timestamp to the second, so a second export of
            ' the same version within one second overwrites the first.
            Dim sFileName As String = "c:\LD_Logs\DMS_FactoryParameterExport_" & key.ToString & "_" & Now.ToString("yyMMdd-HHmmss") & ".log"
            If ParameterSetDefinitions.ContainsKey(key) Then
                sbExport.AppendLine("=================================================")
                sbExport.AppendLine("FactoryParameter Version: " & key.ToString)
                sbExport.AppendLine("=================================================" & vbCrLf)
                For Each kvpParameter As KeyValuePair(Of Integer, SParameterDefinition) In ParameterSetDefinitions(key)
                    sbExport.AppendLine(kvpParameter.Value.ParameterID.ToString & vbTab & kvpParameter.Value.Description)
                    ' The null-conditional gives Nothing for a Nothing ParameterList; the
                    ' comparison is then not True, so the If skips it without an exception.
                    If kvpParameter.Value.ParameterList?.Count > 0 Then
                        For Each kvpSubParameter As KeyValuePair(Of Integer, SParameterDefinition) In kvpParameter.Value.ParameterList
                            sbExport.AppendLine("  =>" & vbTab & kvpSubParameter.Value.ParameterID.ToString & vbTab & kvpSubParameter.Value.Description)
                        Next
                    End If
                Next
            Else
                Return False
            End If
            Try
                ' ASCII encoding replaces each non-ASCII character in descriptions with "?".
                System.IO.File.WriteAllText(sFileName, sbExport.ToString, System.Text.Encoding.ASCII)
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        Public Function GetFactoryImageSize(oConfigRev As Version) As Integer Implements IFactoryParameter.GetFactoryImageSize
            ' Returns -1 for a version with no registered size, so callers must check for it
            ' before using the value as a length.
            If dictFactoryImageSizes.ContainsKey(oConfigRev) Then Return dictFactoryImageSizes.Item(oConfigRev) Else Return -1
        End Function

        ''' <summary>
        ''' Derives the raw firmware range from the bit width: for 8 bits, SIGNED gives -128 to 127,
        ''' and UNSIGNED or NOT_SPECIFIED give 0 to 255. Any other SignedEn value leaves both bounds
        ''' at 0. Both bounds are then scaled to PC units by the overload below.
        ''' </summary>
        Private Sub CalcPCMinMaxOfFWDataDefinition(oParameter As SParameterDefinition, ByRef decMinValue As Decimal, ByRef decMaxValue As Decimal)
            Dim intFWMaxValue As Long
            Dim intFWMinValue As Long
            Dim iBitCount As Integer = oParameter.Bitcount
            Select Case oParameter.SignedEn
                Case EnumSigned.SIGNED
                    intFWMinValue = -(1L << (iBitCount - 1))
                    intFWMaxValue = (1L << (iBitCount - 1)) - 1
                Case EnumSigned.UNSIGNED
                    intFWMinValue = 0
                    intFWMaxValue = (1L << iBitCount) - 1
                Case EnumSigned.NOT_SPECIFIED
                    intFWMinValue = 0
                    intFWMaxValue = (1L << iBitCount) - 1
            End Select
            ' Arguments go in (max, min) order to match the overload's signature.
            CalcPCMinMaxOfFWDataDefinition(oParameter, intFWMaxValue, intFWMinValue, decMinValue, decMaxValue)
        End Sub

        ''' <summary>
        ''' Scales each bound on its own, so a failure on one leaves the other intact. A failed
        ''' bound becomes Nothing, which is 0D for a Decimal. Depending on the scaling, the scaled
        ''' max may come out below the scaled min.
        ''' </summary>
        Private Sub CalcPCMinMaxOfFWDataDefinition(oParameter As SParameterDefinition, intFWMaxValue As Long, intFWMinValue As Long, ByRef decMinValue As Decimal, ByRef decMaxValue As Decimal)
            Try
                decMaxValue = ScaleToPCFunction(oParameter, CDec(intFWMaxValue))
            Catch ex As Exception
                decMaxValue = Nothing
            End Try
            Try
                decMinValue = ScaleToPCFunction(oParameter, CDec(intFWMinValue))
            Catch ex As Exception
                decMinValue = Nothing
            End Try
        End Sub

        Private Function CalcPCValueIncrementOfFWLSB(oParameter As SParameterDefinition) As Decimal
            ' Gives the PC-unit value of one firmware step by scaling the raw value 1.
            Return ScaleToPCFunction(oParameter, 1D)
        End Function

        ''' <summary>
        ''' Returns a new list and leaves the input list unchanged. COMPLEX entries recurse into
        ''' their ParameterList, which must not be Nothing because the loop would throw. Leaf
        ''' entries whose Min and Max are both 0 get limits derived from their bit width. All other
        ''' entries are copied as they are, so explicit limits survive.
        ''' </summary>
        Protected Function SetMinMaxDataTypeLimits(slParameter As SortedList(Of Integer, SParameterDefinition), bRound As Boolean) As SortedList(Of Integer, SParameterDefinition)
            Dim slResult As New SortedList(Of Integer, SParameterDefinition)
            For Each kvpParameter As KeyValuePair(Of Integer, SParameterDefinition) In slParameter
                If kvpParameter.Value.ParameterTypeEn = EnumFWParameterType.COMPLEX Then
                    Dim oComplexParameter As SParameterDefinition = kvpParameter.Value
                    oComplexParameter.ParameterList = SetMinMaxDataTypeLimits(kvpParameter.Value.ParameterList, bRound)
                    slResult.Add(kvpParameter.Key, oComplexParameter)
                ElseIf kvpParameter.Value.Min = 0D And kvpParameter.Value.Max = 0D Then
                    Dim decMinValue As Decimal = Nothing
                    Dim decMaxValue As Decimal = Nothing
                    CalcPCMinMaxOfFWDataDefinition(kvpParameter.Value, decMinValue, decMaxValue)
                    Dim oParameter As SParameterDefinition = kvpParameter.Value
                    If bRound Then
                        Dim decRoundedMin As Decimal = decMinValue
                        Dim decRoundedMax As Decimal = decMaxValue
                        ' Min is rounded up and Max down at NumericPrecision decimals, so both stay
                        ' inside the firmware range; the math passes through Double. Example with
                        ' precision 2: min 0.0039 becomes 0.01, and max 2.5561 becomes 2.55.
                        If decMinValue >= 0D Then
                            decRoundedMin = CDec(Math.Ceiling(CDbl(decMinValue) * Math.Pow(10, kvpParameter.Value.NumericPrecision)) / Math.Pow(10, kvpParameter.Value.NumericPrecision))
                        Else
                            decRoundedMin = CDec(Math.Ceiling(CDbl(decMinValue) * Math.Pow(10, kvpParameter.Value.NumericPrecision)) / Math.Pow(10, kvpParameter.Value.NumericPrecision))
                        End If
                        If decMaxValue >= 0D Then
                            decRoundedMax = CDec(Math.Floor(CDbl(decMaxValue) * Math.Pow(10, kvpParameter.Value.NumericPrecision)) / Math.Pow(10, kvpParameter.Value.NumericPrecision))
                        Else
                            decRoundedMax = CDec(Math.Floor(CDbl(decMaxValue) * Math.Pow(10, kvpParameter.Value.NumericPrecision)) / Math.Pow(10, kvpParameter.Value.NumericPrecision))
                        End If
                        ' Max and Min are taken from both bounds because scaling can reverse them.
                        ' If the raw 0 maps to 0 and the raw 255 maps to -2.55, this gives Min
                        ' -2.55 and Max 0.
                        oParameter.Max = Math.Max(decRoundedMin, decRoundedMax)
                        oParameter.Min = Math.Min(decRoundedMin, decRoundedMax)
                    Else
                        ' Without rounding, the scaled bounds are stored as they come back, and
                        ' they are not swapped if reversed.
                        oParameter.Min = decMinValue
                        oParameter.Max = decMaxValue
                    End If
                    slResult.Add(kvpParameter.Key, oParameter)
                Else
                    slResult.Add(kvpParameter.Key, kvpParameter.Value)
                End If
            Next
            Return slResult
        End Function

        ''' <summary>
        ''' Converts one PC value to its firmware integer. FW_PARAMETER entries listed below ignore
        ''' dValue and compute their value from other PC values, so dictPCValues must hold every ID
        ''' they read; otherwise the lookup throws KeyNotFoundException. Other parameters transform
        ''' their own value. Then come Scaling, Multiplier and CLng.
        ''' </summary>
        Private Function ScaleToFWFunction(parameter As SParameterDefinition, dValue As Decimal, dictPCValues As Dictionary(Of Integer, Decimal)) As Long
            Dim decValue As Decimal = dValue
            Dim lFWValue As Long = CLng(decValue)
            If parameter.ParamClassificationEn = EnumParameterClassification.FW_PARAMETER Then
                Select Case parameter.ParameterID
                    Case 7193
                        ' The PC value of 7192 is cast to the enum, and the flag of the matching
                        ' table entry becomes the value. A number that is not in the table throws
                        ' KeyNotFoundException.
                        decValue = CDec(Int(ChargeDischargeCurrentLookup(CType(CInt(dictPCValues(7192)), EnumChargeDischargeCurrent)).Item2))
                    Case 7195
                        decValue = CDec(Int(ChargeDischargeCurrentLookup(CType(CInt(dictPCValues(7194)), EnumChargeDischargeCurrent)).Item2))
                    Case 7142
                        decValue = dictPCValues(7153) * dictPCValues(7179) * dictPCValues(7180) * dictPCValues(7181)
                    Case 7184
                        decValue = dictPCValues(7180) * dictPCValues(7181)
                    Case 7185
                        decValue = dictPCValues(7180) * dictPCValues(7182)
                    Case 7149
                        decValue = dictPCValues(7153) * dictPCValues(7151) * dictPCValues(7180) * dictPCValues(7181)
                    Case 7148
                        ' Decimal division by zero throws DivideByZeroException when the PC value
                        ' of 7139 is 0.
                        decValue = dictPCValues(7147) / dictPCValues(7139)
                    Case 7152
                        decValue = dictPCValues(7153) * dictPCValues(7183) * dictPCValues(7180) * dictPCValues(7181)
                    Case 7162
                        ' The shared factor is 10 when parameter 7161 is above 5 and 20 otherwise.
                        ' With 7161 = 10 and 7163 = 0: 1023*10*10/1000 = 102.3, 5/102.3 =
                        ' 0.048876, /1000*512 = 0.025, which rounds to 0.
                        decValue = CDec(Math.Round(5 / (1023 * CDbl(CDec(IIf(dictPCValues(7161) > 5, 10, 20))) * CDbl(dictPCValues(7161)) / 1000) * 1 / 1000 * 512 * 2 ^ CDbl(dictPCValues(7163))))
                    Case 7165
                        ' Same as 7162 without the division by 1000. With 7161 = 10 and 7166 = 0:
                        ' 0.048876*512 = 25.02, which rounds to 25.
                        decValue = CDec(Math.Round(5 / (1023 * CDbl(CDec(IIf(dictPCValues(7161) > 5, 10, 20))) * CDbl(dictPCValues(7161)) / 1000) * 512 * 2 ^ CDbl(dictPCValues(7166))))
                    Case 7168
                        ' With 7161 = 10 and 7169 = 0: 5000/102.3 = 48.876, which rounds to 49;
                        ' each step of 7169 doubles the result before rounding.
                        decValue = CDec(Math.Round(5000 / (1023 * CDbl(CDec(IIf(dictPCValues(7161) > 5, 10, 20))) * CDbl(dictPCValues(7161)) / 1000) * 2 ^ CDbl(dictPCValues(7169))))
                    Case 7171
                        ' Same as 7168 divided by the square root of 2. With 7161 = 10 and 7172 =
                        ' 0: 48.876/1.4142 = 34.56, which rounds to 35.
                        decValue = CDec(Math.Round(5000 / (1023 * CDbl(CDec(IIf(dictPCValues(7161) > 5, 10, 20))) * CDbl(dictPCValues(7161)) / 1000) * 2 ^ CDbl(dictPCValues(7172)) / Math.Sqrt(2)))
                    Case 7158
                        ' Stores the same 10-or-20 factor that the formulas above derive from
                        ' parameter 7161.
                        decValue = CDec(IIf(dictPCValues(7161) > 5, 10, 20))
                    Case 7265
                        decValue = CDec(Math.Round(5 / (1023 * CDbl(CDec(IIf(dictPCValues(7161) > 5, 10, 20))) * CDbl(dictPCValues(7161)) / 1000) * 1 / 1000 * 512 * 2 ^ CDbl(dictPCValues(7266)) * Math.Sqrt(3)))
                    Case 7267
                        ' Same as 7165 with exponent 7268 and a factor of 10. With 7161 = 10 and
                        ' 7268 = 0: 25.02*10 = 250.2, which rounds to 250.
                        decValue = CDec(Math.Round(5 / (1023 * CDbl(CDec(IIf(dictPCValues(7161) > 5, 10, 20))) * CDbl(dictPCValues(7161)) / 1000) * 512 * 2 ^ CDbl(dictPCValues(7268)) * 10))
                End Select
            Else
                Select Case parameter.ParameterID
                    Case 7192
                        ' Writes the table's integer code for the selected current. For
                        ' Current_31_10mA this is 3.
                        decValue = ChargeDischargeCurrentLookup(CType(CInt(dictPCValues(7192)), EnumChargeDischargeCurrent)).Item1
                    Case 7194
                        decValue = ChargeDischargeCurrentLookup(CType(CInt(dictPCValues(7194)), EnumChargeDischargeCurrent)).Item1
                    Case 7160
                        ' A value of 20 gives 5*20/100 = 1, and 1/0.004887585532746823 = 204.6,
                        ' which rounds to 205.
                        decValue = CDec(Math.Round(CDbl(5 * decValue / 100) / 0.004887585532746823))
                    Case 7157
                        ' 720 becomes 2.
                        decValue = decValue / 360
                    Case 7198
                        decValue = decValue / 360
                    Case 7204
                        ' 1.5 becomes 192.
                        decValue = CDec(Math.Round(CDbl(decValue) * 128))
                    Case 7213
                        ' 1 becomes (64 + 63936)/64000 = 1.
                        decValue = CDec((CDbl(decValue) * 64 + 64000 - 64) / 64000)
                End Select
            End If
            ' Divides by 2 to the power of Scaling: a value of 10 with Scaling 3 becomes 1.25. A
            ' negative Scaling multiplies instead, and a Scaling of 0 skips this step. The step
            ' goes through Double, so Decimal digits beyond Double precision are lost.
            If parameter.Scaling <> 0 Then
                decValue = CDec(CDbl(decValue) / 2 ^ CDbl(parameter.Scaling))
            End If
            ' A Multiplier of 0 means no multiplication rather than a zero result. Continuing the
            ' example above, 1.25 with Multiplier 4 becomes 5.
            If parameter.Multiplier <> 0D Then
                decValue = decValue * parameter.Multiplier
            End If
            ' CLng rounds halves to the even integer (2.5 gives 2, 3.5 gives 4) and throws
            ' OverflowException outside the Long range.
            Return CLng(decValue)
        End Function

    End Class
End Namespace
