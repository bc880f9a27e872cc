' Evaluates a PC-firmware mapping by handing the expression strings built by clsPCFWCalculator to
' the shared clsFormulaEngine instance. calculate resolves the formula and evaluates it, retrying
' once with culture separators when the engine returns Nothing. It then applies multiplier and
' scaling in an order that depends on direction. calculateFormula, calculateScaling and
' calculateMultiplier each evaluate just one of those steps.
Imports Garrovik.ObjectData
Imports Garrovik.Logging
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Tools
Imports Garrovik.Tools.Logging

Namespace ObjectData

    <Serializable()>
    <clsClassDescriptorAttribut(enTableNames.PCFWMapping)>
    Public Class clsPCFWCalculatorFormulaEngine
        Inherits clsPCFWCalculator

        ''' <summary>
        ''' Shared fields that carry only the foreign-key attributes tying FK_FirmwareID,
        ''' FK_Parameter_extID and FK_F_ParameterID to the ID column of their tables.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFK_Firmware As Object
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_Parameter_extID", enTableNames.PCParameterExtended, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFKParameter_ext As Object
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_F_ParameterID", enTableNames.FirmwareParameter, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFK_FWParameter As Object

        ''' <summary>
        ''' Fetched from clsFormulaEngine.getInstance on every access.
        ''' </summary>
        Private ReadOnly Property FormulaEngine As clsFormulaEngine
            Get
                Return clsFormulaEngine.getInstance
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function calculate(ByVal oFW As clsFirmware, ByVal oParamSet As clsParameterSet, Optional ByVal intIndex As Integer = 1, Optional ByVal intArrayIndex_X As Integer = 1, Optional ByVal intArrayIndex_Y As Integer = 1, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String

            Dim strResult As String = ""
            ' Only the two directions compute a value; any other leaves strResult empty and ends
            ' in the log at the bottom.
            Select Case oCalcDirectionEnum
                Case enCalcDirection.FW_FROM_PC_PARAMETERS
                    strResult = parseFormula(oFW, oParamSet, Formula, intIndex, intArrayIndex_X, intArrayIndex_Y, oCalcDirectionEnum)
                    Dim temp As String = strResult
                    ' An empty formula skips evaluation, so the raw resolved value goes straight
                    ' on to multiplier and scaling.
                    If Formula <> "" Then
                        strResult = FormulaEngine.calcFormulaEngine(strResult)
                        ' On Nothing, the unevaluated text is retried with "," replaced by the
                        ' current decimal separator and ";" by the current list separator. An
                        ' exception during the retry is swallowed and leaves strResult as Nothing.
                        If strResult Is Nothing Then
                            Dim strTemp2 As String = temp
                            strTemp2 = strTemp2.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
                            strTemp2 = strTemp2.Replace(";", System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
                            Try
                                strResult = FormulaEngine.calcFormulaEngine(strTemp2)
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    ' Going FW from PC, the multiplier comes before the scaling, the reverse of
                    ' the PC-from-FW order, so the two directions undo each other. Example for a
                    ' ONE_TO_ONE mapping with scaling 3 and multiplier 4: PC value 160 becomes
                    ' 160*4 = 640, then 640/(2^3) = 80.
                    If o.hasMultiplier Then
                        strResult = FormulaEngine.calcFormulaEngine(parseMultiplier(strResult, oCalcDirectionEnum))
                    End If
                    If o.hasScaling Then
                        strResult = FormulaEngine.calcFormulaEngine(parseScaling(strResult, oCalcDirectionEnum))
                    End If
                Case enCalcDirection.PC_FROM_FW_PARAMETERS
                    strResult = parseFormula(oFW, oParamSet, Formula, intIndex, intArrayIndex_X, intArrayIndex_Y, oCalcDirectionEnum)
                    Dim temp As String = strResult
                    If Formula <> "" Then
                        ' The formula is resolved a second time here for evaluation, while temp
                        ' keeps the first result for the retry.
                        strResult = FormulaEngine.calcFormulaEngine(parseFormula(oFW, oParamSet, Formula, intIndex, intArrayIndex_X, intArrayIndex_Y, oCalcDirectionEnum))
                        If strResult Is Nothing Then
                            Dim strTemp2 As String = temp
                            strTemp2 = strTemp2.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
                            strTemp2 = strTemp2.Replace(";", System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
                            Try
                                strResult = FormulaEngine.calcFormulaEngine(strTemp2)
                            Catch ex As Exception
                            End Try
                        End If
                    Else
                        ' Without a formula, the resolved value is used as it is.
                        strResult = parseFormula(oFW, oParamSet, Formula, intIndex, intArrayIndex_X, intArrayIndex_Y, oCalcDirectionEnum)
                    End If
                    ' Example for a ONE_TO_ONE mapping with scaling 3 and multiplier 4: firmware
                    ' value 80 becomes 80*(2^3) = 640, then 640/4 = 160.
                    If o.hasScaling Then
                        strResult = FormulaEngine.calcFormulaEngine(parseScaling(strResult, oCalcDirectionEnum))
                    End If
                    If o.hasMultiplier Then
                        strResult = FormulaEngine.calcFormulaEngine(parseMultiplier(strResult, oCalcDirectionEnum))
                    End If
                ' These call directions are rejected with a reported error, and the empty result
                ' is then logged again below.
                Case enCalcDirection.NOT_SPECIFIED, enCalcDirection.ONE_TO_ONE
                    clsHandledExceptionReport.logLog(New clsLog(enLogType.ERROR, enLogStatus.Error, "Calculation definition error", "Direction for calculation not specified", True), "", "", "", "ConfigTool has encountered a problem", Nothing, False, False, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, "")
            End Select
            ' A Nothing string compares equal to "" in VB, so a failed evaluation is logged here
            ' as well. A #DIV/0! result in any letter case becomes 0, and other results starting
            ' with # are returned unchanged.
            If strResult = "" Then
                clsHandledExceptionReport.logLog(Of clsLog)("Calculation not possible for PCFWMappingID: " & o.ID)
            ElseIf strResult.ToLower = "#DIV/0!".ToLower Then
                strResult = "0"
            ElseIf strResult.StartsWith("#") Then
            End If
            Return strResult
        End Function

        ''' <summary>
        ''' Evaluates the scaling step alone, with no retry when the engine returns Nothing.
        ''' </summary>
        Public Overrides Function calculateScaling(strValue As String, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String
            Return FormulaEngine.calcFormulaEngine(parseScaling(strValue, oCalcDirectionEnum))
        End Function

        Public Overrides Function calculateMultiplier(strValue As String, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String
            Return FormulaEngine.calcFormulaEngine(parseMultiplier(strValue, oCalcDirectionEnum))
        End Function

        ''' <summary>
        ''' Stores the resolved formula on the active object and returns the evaluated formula
        ''' alone, without multiplier, scaling or the separator retry.
        ''' </summary>
        Public Overrides Function calculateFormula(ByVal oFW As clsFirmware, ByVal oParamSet As clsParameterSet, Optional ByVal intIndex As Integer = 1, Optional ByVal intArrayIndex_X As Integer = 1, Optional ByVal intArrayIndex_Y As Integer = 1, Optional ByVal oCalcDirectionEnum As enCalcDirection = enCalcDirection.NOT_SPECIFIED) As String

            FormulaResolved = parseFormula(oFW, oParamSet, Formula, intIndex, intArrayIndex_X, intArrayIndex_Y, oCalcDirectionEnum)
            Return FormulaEngine.calcFormulaEngine(FormulaResolved)

        End Function

    End Class

End Namespace
