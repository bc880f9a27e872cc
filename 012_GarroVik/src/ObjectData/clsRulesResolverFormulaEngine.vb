' Evaluates a rule's parsed formula with the shared formula engine, either as a pass/fail verdict
' or as a value. Both solve methods first adapt the formula's separators to the current culture
' and calculate it. If that throws, they retry with the formula as written. The outcome is stored
' on the supplied result object, and successful results are appended to RulesResultList.
Imports GarroVik.SQLDBXMLStore

Namespace ObjectData
    <Serializable>
    <clsClassDescriptor(enTableNames.Rules)>
    Public Class clsRulesResolverFormulaEngine
        Inherits clsRulesResolver

        ''' <summary>
        ''' These attributes declare foreign keys from the Rules table: FK_FirmwareID points to
        ''' Firmware and UpdateParameterID points to PCParameterExtended, both matched on ID.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFK_Firmware As Object
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "UpdateParameterID", enTableNames.PCParameterExtended, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFKParameter_ext As Object

        Private ReadOnly Property FormulaEngine As clsFormulaEngine
            Get
                ' Every access returns getInstance(), so both solve methods work against the same
                ' engine.
                Return clsFormulaEngine.getInstance()
            End Get
        End Property
        Protected Overrides Function solveBoolean(ByVal oRulesResult As clsRulesResolver.clsRulesResult) As Boolean
            Dim sResult As String = ""
            Try
                sResult = Me.ParsedFormula
                ' Commas are replaced before semicolons so list separators are not turned into
                ' decimal separators. For example, "1,5;2" becomes "1.5,2" under en-US and stays
                ' "1,5;2" under de-DE.
                sResult = sResult.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString())
                sResult = sResult.Replace(";", System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString())
                sResult = FormulaEngine.calcFormulaEngine(sResult)
            Catch ex As Exception
                sResult = Nothing
            End Try

            ' If adapting or calculating failed, the formula is retried unadapted; an exception
            ' there is logged and fails the rule.
            If (sResult Is Nothing) Then
                Dim myFormula As String = Me.ParsedFormula
                Try
                    sResult = FormulaEngine.calcFormulaEngine(myFormula)
                Catch ex As Exception
                    Tools.Logging.clsHandledExceptionReport.logLog(Of Logging.clsLog)(ex, Tools.Logging.enLogType.Exception, Tools.Logging.enLogStatus.Error)
                    Me.IsFormulaValid = False
                    oRulesResult.Result = False
                    Return False
                End Try
            End If

            ' A missing or empty engine result is treated as "True", so the rule passes.
            If ((sResult Is Nothing) OrElse (sResult = "")) Then
                sResult = "True"
            End If

            Dim myboolReturn As Boolean
            Try
                ' This conversion accepts "True" or "False", or a numeric string where nonzero
                ' means true; any other text throws.
                myboolReturn = CType(sResult, Boolean)
                oRulesResult.Result = myboolReturn
            Catch ex As Exception
                Tools.Logging.clsHandledExceptionReport.logLog(Of Logging.clsLog)(ex, Tools.Logging.enLogType.Exception, Tools.Logging.enLogStatus.Error)
                Me.IsFormulaValid = False
                oRulesResult.Result = False
                Return False
            End Try

            ' A false verdict also marks the formula invalid. Only this path adds the result to
            ' RulesResultList.
            Me.IsFormulaValid = myboolReturn
            Me.RulesResultList.Add(oRulesResult)
            Return myboolReturn

        End Function

        Protected Overrides Function solveValue(ByVal oRulesResult As clsRulesResolver.clsRulesResult) As String
            Dim sResult As String = ""
            Try
                sResult = Me.ParsedFormula
                sResult = sResult.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString())
                sResult = sResult.Replace(";", System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString())
                sResult = FormulaEngine.calcFormulaEngine(sResult)
            Catch ex As Exception
                sResult = Nothing
            End Try

            If (sResult Is Nothing) Then
                Dim myFormula As String = Me.ParsedFormula
                Try
                    ' Here a failed retry is swallowed, so Nothing is stored and returned as the
                    ' value.
                    sResult = FormulaEngine.calcFormulaEngine(myFormula)
                Catch ex As Exception
                End Try
            End If

            ' ValueRuleValueReplaceList is replaced with a new empty dictionary every time a value
            ' is resolved.
            Me.ValueRuleValueReplaceList = New Dictionary(Of String, Object)
            oRulesResult.ResultValueRule = sResult
            Me.RulesResultList.Add(oRulesResult)
            Return sResult

        End Function

    End Class
End Namespace
