' Evaluates a rule's parsed formula with the shared formula engine and records the outcome on a
' rule result. solveBoolean tries the formula as written first. If that yields Nothing or throws,
' it retries with the separators rewritten for the current culture. An empty result counts as
' True. solveValue evaluates once and stores the raw string.
Imports Garrovik.Logging
Imports Garrovik.Tools.Logging
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData
<Serializable()>
<clsClassDescriptorAttribut(enTableNames.Rules)>
Public Class clsRulesResolverFormulaEngine
    Inherits clsRulesResolver

	<clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
	Private Shared oFK_Firmware As Object

	<clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "UpdateParameterID", enTableNames.PCParameterExtended, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
	Private Shared oFKParameter_ext As Object


	''' <summary>
	''' Fetches the engine from clsFormulaEngine.getInstance on every access rather than holding one
	''' per resolver.
	''' </summary>
	Private ReadOnly Property FormulaEngine As clsFormulaEngine
		Get
			Return clsFormulaEngine.getInstance()
		End Get
	End Property

	Protected Overrides Function solveBoolean(ByVal oRulesResult As clsRulesResolver.clsRulesResult) As Boolean


		Dim strResult As String = ""
		Dim bolReturn As Boolean

		Try
			strResult = FormulaEngine.calcFormulaEngine(Me.ParsedFormula)

		Catch ex As Exception
			strResult = Nothing
		End Try
		' A Nothing result or a thrown exception triggers the retry.
		If strResult Is Nothing Then
			Dim strFormulaReplaced As String
			' Commas are replaced before semicolons. In a culture such as en-US, "1,5;2" becomes
			' "1.5;2" and then "1.5,2"; the other order would turn the new commas into dots.
			strFormulaReplaced = Me.ParsedFormula.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString)
			strFormulaReplaced = strFormulaReplaced.Replace(";", System.Globalization.CultureInfo.CurrentCulture().TextInfo.ListSeparator.ToString)
			Try
				strResult = FormulaEngine.calcFormulaEngine(strFormulaReplaced)
			Catch ex As Exception
				clsHandledExceptionReport.logLog(Of clsLog)(ex, enLogType.General, enLogStatus.Error)
				Me.IsFormulaValid = False
				oRulesResult.Result = False
				Return False
			End Try
		End If
		If strResult Is Nothing OrElse strResult = "" Then 'in the context of a rule you just want empty formula to return True
			strResult = "True"
		End If
		Try
			' CBool accepts "True"/"False" and numeric strings, so "0" gives False; any other text
			' throws and is handled below.
			bolReturn = CBool(strResult)
			oRulesResult.Result = bolReturn
		Catch ex As Exception
			clsHandledExceptionReport.logLog(Of clsLog)(ex, enLogType.General, enLogStatus.Error)
			Me.IsFormulaValid = False
			oRulesResult.Result = False
			Return False
		End Try
		' A formula that evaluates to False also leaves IsFormulaValid False; only this path adds
		' the result to RulesResultList.
		Me.IsFormulaValid = bolReturn
		Me.RulesResultList.Add(oRulesResult)
		Return CBool(bolReturn)
	End Function


	Protected Overrides Function solveValue(oRulesResult As clsRulesResolver.clsRulesResult) As String

		Dim strResult As String

		' Engine exceptions propagate from here, unlike in solveBoolean, and there is no culture
		' retry.
		strResult = FormulaEngine.calcFormulaEngine(Me.ParsedFormula)
		Me.ValueRuleValueReplaceList = New Dictionary(Of String, Object)
		oRulesResult.ResultValueRule = strResult
		Me.RulesResultList.Add(oRulesResult)

		Return strResult
	End Function
End Class
End Namespace
