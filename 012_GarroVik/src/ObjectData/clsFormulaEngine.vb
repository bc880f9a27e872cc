Imports System.Globalization

Namespace ObjectData

    ''' <summary>
    ''' Evaluates spreadsheet-style formula text, as the parameter mappings, rules and diagnosis
    ''' patterns write it: numbers in the current culture, arguments split by the culture's list
    ''' separator (or ";"), operators = &lt;&gt; &lt; &gt; &lt;= &gt;= &amp; + - * / ^, strings in
    ''' quotes, TRUE/FALSE and the functions IF, AND, OR, NOT, MOD, INT, ABS, ROUND, TRUNC, MIN,
    ''' MAX, POWER, SQRT, TEXT. The result is text: "True"/"False", a number, a string, or a
    ''' spreadsheet error such as "#DIV/0!". Text that is no formula gives Nothing.
    ''' </summary>
    Public Class clsFormulaEngine

        ''' <summary>
        ''' Shared instance handed out by getInstance, created on the first request while oLock is
        ''' held.
        ''' </summary>
        Private Shared oInstance As clsFormulaEngine
        ''' <summary>
        ''' One shared lock guards both creating the instance and every evaluation. The parse state
        ''' lives in instance fields that a second caller would overwrite mid-parse.
        ''' </summary>
        Private Shared ReadOnly oLock As New Object

        ''' <summary>
        ''' Carries a spreadsheet error code as its message, which calcFormulaEngine returns as the
        ''' result. Syntax problems use FormatException instead and yield Nothing.
        ''' </summary>
        Private Class clsFormulaError
            Inherits Exception
            Public Sub New(ByVal strCode As String)
                MyBase.New(strCode)
            End Sub
        End Class

        ''' <summary>
        ''' Parse state for one call: the formula without its leading "=", the read position in it,
        ''' and the culture captured at the start of the call.
        ''' </summary>
        Private strText As String
        Private iPos As Integer
        Private oCulture As CultureInfo

        Public Shared Function getInstance() As clsFormulaEngine
            SyncLock oLock
                If oInstance Is Nothing Then oInstance = New clsFormulaEngine
                Return oInstance
            End SyncLock
        End Function

        ''' <summary>
        ''' Evaluation is recursive descent. parseComparison is the loosest level, and each level
        ''' calls the next tighter one. So in "1+2*3" the product 2*3 = 6 is formed before 1 is
        ''' added, giving "7". Text left over after a complete expression, as in "1 2", makes the
        ''' whole input no formula, and the result is Nothing.
        ''' </summary>
        Public Function calcFormulaEngine(ByVal strFormula As String) As String
            If strFormula Is Nothing Then Return Nothing
            SyncLock oLock
                ' The culture is read on every call, so the same text can parse and format
                ' differently after the thread's culture changes.
                oCulture = CultureInfo.CurrentCulture
                strText = strFormula.Trim()
                If strText.StartsWith("=") Then strText = strText.Substring(1)
                iPos = 0
                Try
                    Dim oValue As Object = parseComparison()
                    skipBlanks()
                    If iPos < strText.Length Then Return Nothing
                    Return formatValue(oValue)
                Catch ex As clsFormulaError
                    Return ex.Message
                Catch ex As FormatException
                    Return Nothing
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Doubles are printed with up to 15 significant digits. So 0.1+0.2 prints as "0.3" (or
        ''' "0,3" with a decimal comma) rather than its full binary value.
        ''' </summary>
        Private Function formatValue(ByVal oValue As Object) As String
            If TypeOf oValue Is Boolean Then Return If(CBool(oValue), "True", "False")
            If TypeOf oValue Is Double Then
                Dim dbl As Double = CDbl(oValue)
                ' NaN and infinities, as from POWER(-8;0.5) or 10^400, become "#NUM!".
                If Double.IsNaN(dbl) OrElse Double.IsInfinity(dbl) Then Return "#NUM!"
                Return dbl.ToString("G15", oCulture)
            End If
            Return CStr(oValue)
        End Function

#Region "Parser"
        Private Sub skipBlanks()
            While iPos < strText.Length AndAlso Char.IsWhiteSpace(strText(iPos))
                iPos += 1
            End While
        End Sub

        ''' <summary>
        ''' Consumes the token only on an exact ordinal match after blanks. On no match the position
        ''' stays on the first non-blank character.
        ''' </summary>
        Private Function accept(ByVal strToken As String) As Boolean
            skipBlanks()
            If String.Compare(strText, iPos, strToken, 0, strToken.Length, StringComparison.Ordinal) = 0 AndAlso iPos + strToken.Length <= strText.Length Then
                iPos += strToken.Length
                Return True
            End If
            Return False
        End Function

        Private Function acceptSeparator() As Boolean
            ' Both the culture's list separator and ";" are accepted, so "MAX(1;2)" works in every
            ' culture and "MAX(1,2)" works where the list separator is ",".
            Return accept(oCulture.TextInfo.ListSeparator) OrElse accept(";")
        End Function

        Private Function parseComparison() As Object
            Dim oLeft As Object = parseConcat()
            Do
                Dim strOp As String = Nothing
                ' Two-character operators must be tried first. With "<" ahead of "<=", "1<=2"
                ' would take "<" and leave "=2", which parsePrimary cannot start, and the input
                ' would give Nothing.
                For Each strCandidate As String In {"<>", "<=", ">=", "=", "<", ">"}
                    If accept(strCandidate) Then strOp = strCandidate : Exit For
                Next
                If strOp Is Nothing Then Return oLeft
                Dim oRight As Object = parseConcat()
                ' Comparisons chain left to right with the boolean as the new left side. So
                ' "1<2=TRUE" compares True with TRUE numerically and gives "True".
                Dim iCompare As Integer = compareValues(oLeft, oRight)
                Select Case strOp
                    Case "=" : oLeft = iCompare = 0
                    Case "<>" : oLeft = iCompare <> 0
                    Case "<" : oLeft = iCompare < 0
                    Case ">" : oLeft = iCompare > 0
                    Case "<=" : oLeft = iCompare <= 0
                    Case ">=" : oLeft = iCompare >= 0
                End Select
            Loop
        End Function

        ''' <summary>
        ''' "&amp;" binds looser than arithmetic but tighter than comparison. "1+2&amp;3" gives
        ''' "33", and "1&amp;2=12" compares the text "12" with the number 12 as text, giving "True".
        ''' </summary>
        Private Function parseConcat() As Object
            Dim oLeft As Object = parseAdditive()
            While accept("&")
                oLeft = toText(oLeft) & toText(parseAdditive())
            End While
            Return oLeft
        End Function

        Private Function parseAdditive() As Object
            Dim oLeft As Object = parseMultiplicative()
            Do
                If accept("+") Then
                    oLeft = toNumber(oLeft) + toNumber(parseMultiplicative())
                ElseIf accept("-") Then
                    oLeft = toNumber(oLeft) - toNumber(parseMultiplicative())
                Else
                    Return oLeft
                End If
            Loop
        End Function

        Private Function parseMultiplicative() As Object
            Dim oLeft As Object = parsePower()
            Do
                If accept("*") Then
                    oLeft = toNumber(oLeft) * toNumber(parsePower())
                ElseIf accept("/") Then
                    Dim dblDivisor As Double = toNumber(parsePower())
                    ' A zero divisor raises "#DIV/0!" before dividing, instead of yielding an
                    ' infinity.
                    If dblDivisor = 0 Then Throw New clsFormulaError("#DIV/0!")
                    oLeft = toNumber(oLeft) / dblDivisor
                Else
                    Return oLeft
                End If
            Loop
        End Function

        Private Function parsePower() As Object
            Dim oLeft As Object = parseUnary()
            ' "^" groups left to right: "2^3^2" is (2^3)^2 = 64.
            While accept("^")
                oLeft = Math.Pow(toNumber(oLeft), toNumber(parseUnary()))
            End While
            Return oLeft
        End Function

        Private Function parseUnary() As Object
            ' A sign is applied below "^". So in "-2^2" the -2 is formed first and then squared,
            ' giving 4.
            If accept("-") Then Return -toNumber(parseUnary())
            If accept("+") Then Return toNumber(parseUnary())
            Return parsePrimary()
        End Function

        ''' <summary>
        ''' Chooses by the first non-blank character: "(" for a nested expression, a quote for a
        ''' string, a digit or decimal separator for a number, a letter or "_" for a name. Anything
        ''' else, or the end of the text, is a syntax error.
        ''' </summary>
        Private Function parsePrimary() As Object
            skipBlanks()
            If iPos >= strText.Length Then Throw New FormatException()
            Dim c As Char = strText(iPos)
            If accept("(") Then
                Dim oValue As Object = parseComparison()
                If Not accept(")") Then Throw New FormatException()
                Return oValue
            End If
            If c = """"c Then Return parseString()
            ' A leading decimal separator also starts a number, so ".5" reads as 0.5 where "." is
            ' the decimal separator.
            If Char.IsDigit(c) OrElse strText.Substring(iPos).StartsWith(oCulture.NumberFormat.NumberDecimalSeparator) Then Return parseNumber()
            If Char.IsLetter(c) OrElse c = "_"c Then
                Dim iStart As Integer = iPos
                ' Names may contain letters, digits, "_" and ".", and are upper-cased, so "round("
                ' and "ROUND(" call the same function. A name without "(" must be TRUE or FALSE;
                ' any other gives "#NAME?".
                While iPos < strText.Length AndAlso (Char.IsLetterOrDigit(strText(iPos)) OrElse strText(iPos) = "_"c OrElse strText(iPos) = "."c)
                    iPos += 1
                End While
                Dim strName As String = strText.Substring(iStart, iPos - iStart).ToUpperInvariant()
                If accept("(") Then Return callFunction(strName)
                If strName = "TRUE" Then Return True
                If strName = "FALSE" Then Return False
                Throw New clsFormulaError("#NAME?")
            End If
            Throw New FormatException()
        End Function

        ''' <summary>
        ''' Starts at the opening quote. A doubled quote stands for one quote, so "say ""hi"""
        ''' yields say "hi". A missing closing quote is a syntax error.
        ''' </summary>
        Private Function parseString() As String
            Dim sb As New System.Text.StringBuilder
            iPos += 1
            Do
                If iPos >= strText.Length Then Throw New FormatException()
                If strText(iPos) = """"c Then
                    If iPos + 1 < strText.Length AndAlso strText(iPos + 1) = """"c Then
                        sb.Append(""""c) : iPos += 2
                    Else
                        iPos += 1
                        Return sb.ToString()
                    End If
                Else
                    sb.Append(strText(iPos)) : iPos += 1
                End If
            Loop
        End Function

        ''' <summary>
        ''' Takes digits, then optionally the culture's decimal separator and more digits. An
        ''' exponent is taken only when "E" is followed by a digit, or by a sign and a digit. So
        ''' "1e3" gives 1000, while in "2E" the "E" is left over and the input gives Nothing.
        ''' </summary>
        Private Function parseNumber() As Double
            Dim strDecimal As String = oCulture.NumberFormat.NumberDecimalSeparator
            Dim iStart As Integer = iPos
            While iPos < strText.Length AndAlso Char.IsDigit(strText(iPos))
                iPos += 1
            End While
            If String.Compare(strText, iPos, strDecimal, 0, strDecimal.Length, StringComparison.Ordinal) = 0 AndAlso iPos + strDecimal.Length <= strText.Length Then
                iPos += strDecimal.Length
                While iPos < strText.Length AndAlso Char.IsDigit(strText(iPos))
                    iPos += 1
                End While
            End If
            If iPos < strText.Length AndAlso (strText(iPos) = "E"c OrElse strText(iPos) = "e"c) AndAlso iPos + 1 < strText.Length AndAlso (Char.IsDigit(strText(iPos + 1)) OrElse ((strText(iPos + 1) = "-"c OrElse strText(iPos + 1) = "+"c) AndAlso iPos + 2 < strText.Length AndAlso Char.IsDigit(strText(iPos + 2)))) Then
                iPos += 2
                While iPos < strText.Length AndAlso Char.IsDigit(strText(iPos))
                    iPos += 1
                End While
            End If
            Return Double.Parse(strText.Substring(iStart, iPos - iStart), NumberStyles.Float, oCulture)
        End Function

        ''' <summary>
        ''' "()" yields an empty list. A trailing separator, as in "MAX(1;)", is a syntax error
        ''' because parsePrimary then meets ")".
        ''' </summary>
        Private Function parseArguments() As List(Of Object)
            Dim lstArgs As New List(Of Object)
            If accept(")") Then Return lstArgs
            Do
                lstArgs.Add(parseComparison())
                If accept(")") Then Return lstArgs
                If Not acceptSeparator() Then Throw New FormatException()
            Loop
        End Function
#End Region

#Region "Functions and values"
        Private Function callFunction(ByVal strName As String) As Object
            ' IF is routed before any arguments are read, because it parses its own branches.
            ' Every other function gets all its arguments evaluated first, so an error in any
            ' argument ends the call.
            If strName = "IF" Then Return callIf()
            Dim lstArgs As List(Of Object) = parseArguments()
            Select Case strName
                ' With no arguments, both AND and OR give False.
                Case "AND" : Return lstArgs.Count > 0 AndAlso lstArgs.All(Function(a) toBoolean(a))
                Case "OR" : Return lstArgs.Any(Function(a) toBoolean(a))
                Case "NOT" : checkCount(lstArgs, 1) : Return Not toBoolean(lstArgs(0))
                Case "MOD"
                    checkCount(lstArgs, 2)
                    Dim dblDivisor As Double = toNumber(lstArgs(1))
                    If dblDivisor = 0 Then Throw New clsFormulaError("#DIV/0!")
                    Dim dblValue As Double = toNumber(lstArgs(0))
                    ' Floored modulo, so the result takes the divisor's sign: MOD(-7;3) = -7 -
                    ' 3*Floor(-2.33) = -7 + 9 = 2.
                    Return dblValue - dblDivisor * Math.Floor(dblValue / dblDivisor)
                ' INT rounds toward minus infinity: INT(-2.5) is -3, while TRUNC(-2.5) is -2.
                Case "INT" : checkCount(lstArgs, 1) : Return Math.Floor(toNumber(lstArgs(0)))
                Case "ABS" : checkCount(lstArgs, 1) : Return Math.Abs(toNumber(lstArgs(0)))
                ' Midpoints round away from zero: ROUND(2.5;0) is 3 and ROUND(-2.5;0) is -3.
                Case "ROUND" : checkCount(lstArgs, 2) : Return Math.Round(toNumber(lstArgs(0)), CInt(toNumber(lstArgs(1))), MidpointRounding.AwayFromZero)
                Case "TRUNC"
                    ' TRUNC scales, cuts and scales back. TRUNC(3.789;2) uses factor 100,
                    ' truncates 378.9 to 378 and divides back to 3.78. With one argument the
                    ' factor is 1.
                    Dim dblFactor As Double = If(lstArgs.Count > 1, Math.Pow(10, toNumber(lstArgs(1))), 1)
                    Return Math.Truncate(toNumber(lstArgs(0)) * dblFactor) / dblFactor
                Case "MIN" : Return lstArgs.Min(Function(a) toNumber(a))
                Case "MAX" : Return lstArgs.Max(Function(a) toNumber(a))
                Case "POWER" : checkCount(lstArgs, 2) : Return Math.Pow(toNumber(lstArgs(0)), toNumber(lstArgs(1)))
                Case "SQRT"
                    checkCount(lstArgs, 1)
                    If toNumber(lstArgs(0)) < 0 Then Throw New clsFormulaError("#NUM!")
                    Return Math.Sqrt(toNumber(lstArgs(0)))
                ' The second argument is a .NET numeric format string applied in the current
                ' culture, e.g. TEXT(3.14159;"0.00") gives "3.14" where "." is the decimal
                ' separator.
                Case "TEXT" : checkCount(lstArgs, 2) : Return toNumber(lstArgs(0)).ToString(toText(lstArgs(1)), oCulture)
                Case "REPLACE"
                    ' REPLACE(text; start; count; new): the count characters from start (1-based) give way to new
                    checkCount(lstArgs, 4)
                    Dim strText As String = toText(lstArgs(0))
                    ' Example: REPLACE("abcdef";2;3;"X") has iStart 1. It keeps "a", inserts "X"
                    ' and resumes at index 4 with "ef", giving "aXef". A start past the end
                    ' appends the new text.
                    Dim iStart As Integer = CInt(toNumber(lstArgs(1))) - 1
                    If iStart < 0 OrElse toNumber(lstArgs(2)) < 0 Then Throw New clsFormulaError("#VALUE!")
                    iStart = Math.Min(iStart, strText.Length)
                    Return strText.Substring(0, iStart) & toText(lstArgs(3)) & strText.Substring(Math.Min(strText.Length, iStart + CInt(toNumber(lstArgs(2)))))
                Case Else : Throw New clsFormulaError("#NAME?")
            End Select
        End Function

        ''' <summary>IF evaluates both branches as the parser reads them; errors only count in the branch taken.</summary>
        Private Function callIf() As Object
            ' The condition is evaluated unprotected, so an error in it ends the evaluation. When
            ' the third argument is missing, a false condition gives False, so IF(FALSE;1) yields
            ' "False".
            Dim bCondition As Boolean = toBoolean(parseComparison())
            If Not acceptSeparator() Then Throw New FormatException()
            Dim oThen As Object = parseBranch()
            Dim oElse As Object = False
            If acceptSeparator() Then oElse = parseBranch()
            If Not accept(")") Then Throw New FormatException()
            Dim oResult As Object = If(bCondition, oThen, oElse)
            ' A branch error travels as the caught exception object and is thrown only if its
            ' branch is chosen. IF(TRUE;1;1/0) gives "1", while IF(FALSE;1;1/0) gives "#DIV/0!".
            If TypeOf oResult Is clsFormulaError Then Throw DirectCast(oResult, clsFormulaError)
            Return oResult
        End Function

        ''' <summary>
        ''' Only spreadsheet errors are caught here. A syntax error in either branch still turns the
        ''' whole result into Nothing.
        ''' </summary>
        Private Function parseBranch() As Object
            Try
                Return parseComparison()
            Catch ex As clsFormulaError
                ' The branch text must still be consumed to carry on behind it.
                skipToArgumentEnd()
                Return ex
            End Try
        End Function

        ''' <summary>
        ''' Moves from wherever the error stopped to the next separator or ")" at depth 0, ignoring
        ''' both inside quoted text. A doubled quote toggles the string state twice and so leaves it
        ''' unchanged.
        ''' </summary>
        Private Sub skipToArgumentEnd()
            Dim iDepth As Integer = 0
            Dim bInString As Boolean = False
            While iPos < strText.Length
                Dim c As Char = strText(iPos)
                If c = """"c Then bInString = Not bInString
                If Not bInString Then
                    If c = "("c Then iDepth += 1
                    If c = ")"c Then
                        If iDepth = 0 Then Return
                        iDepth -= 1
                    End If
                    If iDepth = 0 AndAlso (c = ";"c OrElse strText.Substring(iPos).StartsWith(oCulture.TextInfo.ListSeparator)) Then Return
                End If
                iPos += 1
            End While
        End Sub

        Private Shared Sub checkCount(ByVal lstArgs As List(Of Object), ByVal iCount As Integer)
            ' A wrong argument count is treated as a syntax error, so NOT(1;2) yields Nothing
            ' rather than an error code.
            If lstArgs.Count <> iCount Then Throw New FormatException()
        End Sub

        ''' <summary>
        ''' Booleans count as 1 and 0, and text is parsed in the current culture. So "5"+1 gives 6,
        ''' while "abc"+1 gives "#VALUE!".
        ''' </summary>
        Private Function toNumber(ByVal oValue As Object) As Double
            If TypeOf oValue Is Double Then Return CDbl(oValue)
            If TypeOf oValue Is Boolean Then Return If(CBool(oValue), 1, 0)
            Dim dbl As Double
            If Double.TryParse(CStr(oValue), NumberStyles.Float, oCulture, dbl) Then Return dbl
            Throw New clsFormulaError("#VALUE!")
        End Function

        ''' <summary>
        ''' Text "true"/"false" in any letter case is read as a boolean. Other values go through
        ''' toNumber, so "0" is False and "abc" raises "#VALUE!".
        ''' </summary>
        Private Function toBoolean(ByVal oValue As Object) As Boolean
            If TypeOf oValue Is Boolean Then Return CBool(oValue)
            If TypeOf oValue Is String Then
                Dim bParsed As Boolean
                If Boolean.TryParse(CStr(oValue), bParsed) Then Return bParsed
            End If
            Return toNumber(oValue) <> 0
        End Function

        Private Function toText(ByVal oValue As Object) As String
            Return formatValue(oValue)
        End Function

        ''' <summary>
        ''' If either side is text, both sides are compared as formatted text ignoring case. So
        ''' 10&lt;"9" compares "10" with "9" and gives "True". Otherwise numbers and booleans
        ''' compare numerically, with TRUE as 1.
        ''' </summary>
        Private Function compareValues(ByVal oLeft As Object, ByVal oRight As Object) As Integer
            If TypeOf oLeft Is String OrElse TypeOf oRight Is String Then
                Return String.Compare(toText(oLeft), toText(oRight), StringComparison.OrdinalIgnoreCase)
            End If
            Return toNumber(oLeft).CompareTo(toNumber(oRight))
        End Function
#End Region

    End Class

End Namespace
